/*
 * Builds Modbus RTU request frames, sends them over a caller-owned SerialPort and waits for
 * fixed-length replies. OpenPort configures and opens the port from loose parameters, and
 * ClosePort closes it; the read and write methods then take that open port. Each request method
 * turns the address into a zero-based offset and writes slave address, function code and
 * big-endian fields. It lets the shared CRC object fill the two trailing bytes, clears both port
 * buffers, sends the frame, then polls until the expected byte count arrives or the timeout
 * passes. Replies come back raw with their checksum, or as a zero-filled array on timeout; request
 * methods let exceptions through, while the port methods return false instead.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;
using System.IO.Ports;
using System.Windows.Forms;
using System.Data;
using System.Collections;

namespace Communication.Serial
{
    /// <summary>
    /// Holds no port of its own; every method takes the port from the caller, so one instance can
    /// drive several ports while all of them share the single CRC helper below.
    /// </summary>
    public class Modbus
    {
        /// <summary>
        /// The function codes of the four reads.
        /// </summary>
        public enum enmMbsFunCode
        {
            /// <summary>
            /// These values equal the codes ReadRegisterAndCoils picks from the address range: 1 up
            /// to 9999, 2 up to 19999, 4 up to 39999 and 3 above that.
            /// </summary>
            Read_Coil_Status = 1,
            Read_Input_Status = 2,
            Read_Holding_Reg = 3,
            Read_Input_Reg = 4
        }

        /// <summary>
        /// Each request method hands this instance its frame and the count of bytes to cover, and
        /// the two checksum bytes come back through the ref arguments into the frame's last two
        /// slots.
        /// </summary>
        CRC mobjCRC = new CRC();
        /// <summary>
        /// Closes only when the port is open, so closing an already closed port also returns true;
        /// any exception from Close is dropped and reported as false.
        /// </summary>
        public bool ClosePort(ref System.IO.Ports.SerialPort pobjSerialPort)
        {

            try
            {
                //port close func body.
                if (pobjSerialPort.IsOpen)
                {
                    pobjSerialPort.Close();
                }
            }
            catch (Exception ex)
            {
                
                return false;
            }
            return true;
        }


        /// <summary>
        /// Every setting is applied before Open, so a value the port rejects leaves it closed. Any
        /// exception, whether from a bad setting, a missing or busy port, or Open itself, is
        /// dropped and turns into false.
        /// </summary>
        public bool OpenPort(ref System.IO.Ports.SerialPort pobjSerialPort, string pstrPortName, int pintBaudRate, string pstrParity, int pintDataBits, float psnglStopBits, int pintHandshaking, bool pblnRTSEnable, bool pblnDTREnable, int pintReadBufferSize, int pintWriteBufferSize, int pintReadTimeOut)    
        {
            try
            {
                //port open func body.
                if (pobjSerialPort.IsOpen)
                {
                    // SerialPort throws if PortName is set while open, so the port is closed first
                    // and the settings below take effect on the fresh open.
                    pobjSerialPort.Close();
                }

                pobjSerialPort.PortName = pstrPortName;

                pobjSerialPort.BaudRate = pintBaudRate;
                // Matching ignores case; any other text, including an empty string, falls to Even
                // parity, while a null string throws at ToLower and the method returns false.
                switch (pstrParity.ToLower())
                {
                    case "even":
	                {
		                pobjSerialPort.Parity = System.IO.Ports.Parity.Even;
                        break;
	                }
                    case "odd":
	                {
                        pobjSerialPort.Parity = System.IO.Ports.Parity.Odd;
		                break;
	                }
                    case "none":
                    {
                        pobjSerialPort.Parity = System.IO.Ports.Parity.None;
		                 break;
                    }
                    case "mark":
                    {
                        pobjSerialPort.Parity = System.IO.Ports.Parity.Mark;
		                 break;
                    }
                    case "space":
                    {
                        pobjSerialPort.Parity = System.IO.Ports.Parity.Space;
		                 break;
                    }    
	                default:
	                {
		                pobjSerialPort.Parity = System.IO.Ports.Parity.Even;
                        break;
	                }
                }
                pobjSerialPort.DataBits = pintDataBits;
                // The invariant culture gives "1.5" on every system, also where the decimal
                // separator is a comma.
                switch (psnglStopBits.ToString(System.Globalization.CultureInfo.InvariantCulture))
                {
                    case "1":
                        {
                            pobjSerialPort.StopBits = System.IO.Ports.StopBits.One;
                            break;
                        }
                    case "1.5":
                        {
                            pobjSerialPort.StopBits = System.IO.Ports.StopBits.OnePointFive;
                            break;
                        }
                    case "2":
                        {
                            pobjSerialPort.StopBits = System.IO.Ports.StopBits.Two;
                            break;
                        }
                    // Any other value, such as 0 or 2.5, falls back to one stop bit.
                    default:
                        {
                            pobjSerialPort.StopBits = System.IO.Ports.StopBits.One;
                            break;
                        }
                }
                // The integer is turned into text and parsed back as a Handshake, so 0 gives None,
                // 1 XOnXOff, 2 RequestToSend and 3 RequestToSendXOnXOff; another number parses but
                // the Handshake setter throws, and the method returns false.
                pobjSerialPort.Handshake = (System.IO.Ports.Handshake)System.Enum.Parse(typeof(System.IO.Ports.Handshake), pintHandshaking.ToString());
                pobjSerialPort.RtsEnable = pblnRTSEnable;
                pobjSerialPort.DtrEnable = pblnDTREnable;
                pobjSerialPort.ReadBufferSize = pintReadBufferSize;
                pobjSerialPort.WriteBufferSize = pintWriteBufferSize;
                // ReadTimeout governs blocking reads only; the request methods below poll
                // BytesToRead and use their own timeout argument instead.
                pobjSerialPort.ReadTimeout = pintReadTimeOut;
                //open port
                pobjSerialPort.Open();
            }
            catch (Exception ex)
            {
                //Error when open port.
                return false;

            }
            return true;

        }

        /// <summary>
        /// Sends one read request and returns the raw reply from address byte through checksum. The
        /// reply length is fixed from the count before sending; if that many bytes do not arrive in
        /// time, the array holds zeros and the caller can tell only by inspecting it.
        /// </summary>
        public byte[] ReadRegisterAndCoils(System.IO.Ports.SerialPort pobjSerialPort, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, UInt16 pushortNoOfRegister, int pintResponseTimeout)
        {

            byte[] arrbyteSendData = new byte[8];
            int intRecChar = 0;
            int intBytesRead = 0;
            byte[] arrbyteData = null;
            long tcount;
            int intExpLength = 0;
            try
            {
                int iSlaveFunctionCode;
                // The address range picks the function code: up to 9999 reads coils (1), 10000 to
                // 19999 discrete inputs (2), 20000 to 39999 input registers (4), and 40000 and up
                // holding registers (3). For example, 40010 gives code 3.
                if (pushortStartingAddress <= 9999)
                {
                    iSlaveFunctionCode = 1;
                }
                else if (pushortStartingAddress <= 19999)
                {
                    iSlaveFunctionCode = 2;
                }
                else if (pushortStartingAddress <= 39999)
                {
                    iSlaveFunctionCode = 4;
                }
                else
                {
                    iSlaveFunctionCode = 3;
                }

                // Above 10000 the leading digit is cut from the decimal text and one is
                // subtracted, giving the zero-based offset: 40010 becomes "0010", then 10, then 9.
                // Otherwise only one is subtracted; 0 would give -1, which Convert.ToUInt16
                // rejects with an OverflowException that reaches the caller.
                if (pushortStartingAddress > 10000)
                {
                    pushortStartingAddress = Convert.ToUInt16(Convert.ToUInt16(Microsoft.VisualBasic.Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                // The request is eight bytes: slave address, function code, offset high then low,
                // count high then low, then two checksum bytes; offset 9 goes out as 00 09.
                arrbyteSendData[0] = pbyteSlaveAddress;
                arrbyteSendData[1] = Convert.ToByte(iSlaveFunctionCode);
                arrbyteSendData[2] = Convert.ToByte(pushortStartingAddress >> 8);
                arrbyteSendData[3] = Convert.ToByte(pushortStartingAddress % 256);


                arrbyteSendData[4] = Convert.ToByte(pushortNoOfRegister >> 8);
                arrbyteSendData[5] = Convert.ToByte(pushortNoOfRegister % 256);

                // Covers bytes 0 to 5 and writes its result into slots 6 and 7 in place.
                mobjCRC.mbus_CalcCRCBytes(arrbyteSendData, 6, ref arrbyteSendData[6], ref arrbyteSendData[7]);

                //discard In Buffer
                pobjSerialPort.DiscardInBuffer();
                //discard Out Buffer
                pobjSerialPort.DiscardOutBuffer();

                // Both buffers are cleared just before the write, so leftover bytes from an
                // earlier exchange cannot count toward this reply's length.
                pobjSerialPort.Write(arrbyteSendData, 0, 8);

                // Register replies carry two bytes per register, and coil or input replies one bit
                // per item rounded up to whole bytes, plus five bytes for address, function code,
                // byte count and checksum. Ten registers expect 25 bytes; ten coils expect
                // ceil(10/8)+5 = 7.
                switch (iSlaveFunctionCode)
                {
                    case 3:
                    case 4:
                        intExpLength = pushortNoOfRegister * 2 + 5;
                        break;
                    case 1:
                    case 2:
                        intExpLength = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(pushortNoOfRegister) / 8)) + 5;
                        break;
                    default:
                        intExpLength = pushortNoOfRegister * 2 + 5;
                        break;
                }
                arrbyteData = new byte[intExpLength];

                intRecChar = 0;


                // After a first 10 ms wait the loop checks every 200 ms, so the timeout is only
                // tested at those steps. It reads only once the whole expected length is buffered;
                // a shorter reply, such as a five-byte Modbus exception reply, never meets the
                // count, and the zeroed buffer is returned after the timeout.
                tcount = Environment.TickCount;
                Thread.Sleep(10);
                while (Environment.TickCount - tcount < pintResponseTimeout & intRecChar < intExpLength)
                {
                    if (pobjSerialPort.BytesToRead >= intExpLength)
                    {
                        // With intRecChar still zero, the reply fills the buffer from its start,
                        // and the loop ends right after this single read.
                        intBytesRead = pobjSerialPort.Read(arrbyteData, intRecChar, intExpLength);
                        intRecChar = intRecChar + intBytesRead;
                        break;
                    }
                    Thread.Sleep(200);
                }

            }
            catch (Exception ex)
            {
                // Port errors and address conversion overflows reach the caller unchanged.
                throw;
            }
            return arrbyteData;


        }

        /// <summary>
        /// Writes one 16-bit value with function code 6, whatever range the address lies in, and
        /// returns the eight-byte reply, which for this function repeats the request. A zeroed
        /// array means nothing complete arrived before the timeout.
        /// </summary>
        public byte[] WriteSingleRegister(System.IO.Ports.SerialPort pobjSerialPort, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, UInt16 pushortWriteData, int pintResponseTimeout)
        {

            byte[] arrbyteSendData = new byte[8];
            int intRecChar = 0;
            int intBytesRead = 0;
            byte[] arrbyteData = null;
            long tcount;
            int intExpLength = 0;
            int iSlaveFunctionCode = 6;
            try
            {
                if (pushortStartingAddress > 10000)
                {
                    pushortStartingAddress = Convert.ToUInt16(Convert.ToUInt16(Microsoft.VisualBasic.Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                arrbyteSendData[0] = pbyteSlaveAddress;
                arrbyteSendData[1] = Convert.ToByte(iSlaveFunctionCode);
                arrbyteSendData[2] = Convert.ToByte(pushortStartingAddress >> 8);
                arrbyteSendData[3] = Convert.ToByte(pushortStartingAddress % 256);
                // The value goes out big-endian: 1000 (0x03E8) is sent as 03 E8.
                arrbyteSendData[4] = Convert.ToByte(pushortWriteData >> 8);
                arrbyteSendData[5] = Convert.ToByte(pushortWriteData % 256);

                mobjCRC.mbus_CalcCRCBytes(arrbyteSendData, 6, ref arrbyteSendData[6], ref arrbyteSendData[7]);

                //discard In Buffer
                pobjSerialPort.DiscardInBuffer();
                //discard Out Buffer
                pobjSerialPort.DiscardOutBuffer();

                pobjSerialPort.Write(arrbyteSendData, 0, 8);


                // A function 6 reply is address, function code, offset, value and checksum: eight
                // bytes.
                intExpLength = 8;
                arrbyteData = new byte[intExpLength];

                intRecChar = 0;

                tcount = Environment.TickCount;
                Thread.Sleep(10);
                while (Environment.TickCount - tcount < pintResponseTimeout & intRecChar < intExpLength)
                {
                    if (pobjSerialPort.BytesToRead >= intExpLength)
                    {
                        intBytesRead = pobjSerialPort.Read(arrbyteData, intRecChar, intExpLength);
                        intRecChar = intRecChar + intBytesRead;
                        break;
                    }
                    Thread.Sleep(200);
                }

            }
            catch (Exception ex)
            {
                throw;
            }
            return arrbyteData;


        }

        /// <summary>
        /// Sets one coil with function code 5, using the same address conversion and the same
        /// zero-filled result on timeout as the methods above.
        /// </summary>
        public byte[] WriteSingleCoils(System.IO.Ports.SerialPort pobjSerialPort, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, bool pboolWriteData, int pintResponseTimeout)
        {

            byte[] arrbyteSendData = new byte[8];
            int intRecChar = 0;
            int intBytesRead = 0;
            byte[] arrbyteData = null;
            long tcount;
            int intExpLength = 0;
            int iSlaveFunctionCode = 5;
            try
            {
                if (pushortStartingAddress > 10000)
                {
                    pushortStartingAddress = Convert.ToUInt16(Convert.ToUInt16(Microsoft.VisualBasic.Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                arrbyteSendData[0] = pbyteSlaveAddress;
                arrbyteSendData[1] = Convert.ToByte(iSlaveFunctionCode);
                arrbyteSendData[2] = Convert.ToByte(pushortStartingAddress >> 8);
                arrbyteSendData[3] = Convert.ToByte(pushortStartingAddress % 256);
                // Modbus takes FF 00 for ON and 00 00 for OFF in bytes 4 and 5.
                arrbyteSendData[4] = Convert.ToByte(pboolWriteData ? 0xFF : 0x00);
                // The low byte stays zero in both states.
                arrbyteSendData[5] = 0;

                mobjCRC.mbus_CalcCRCBytes(arrbyteSendData, 6, ref arrbyteSendData[6], ref arrbyteSendData[7]);

                //discard In Buffer
                pobjSerialPort.DiscardInBuffer();
                //discard Out Buffer
                pobjSerialPort.DiscardOutBuffer();

                pobjSerialPort.Write(arrbyteSendData, 0, 8);


                // The reply echoes the request, so eight bytes are expected.
                intExpLength = 8;
                arrbyteData = new byte[intExpLength];

                intRecChar = 0;

                tcount = Environment.TickCount;
                Thread.Sleep(10);
                while (Environment.TickCount - tcount < pintResponseTimeout & intRecChar < intExpLength)
                {
                    if (pobjSerialPort.BytesToRead >= intExpLength)
                    {
                        intBytesRead = pobjSerialPort.Read(arrbyteData, intRecChar, intExpLength);
                        intRecChar = intRecChar + intBytesRead;
                        break;
                    }
                    Thread.Sleep(200);
                }

            }
            catch (Exception ex)
            {
                throw;
            }
            return arrbyteData;


        }
        /// <summary>
        /// Writes a block of 16-bit registers with function code 16. The frame holds seven header
        /// bytes, two bytes per value and two checksum bytes, so two values make 13 bytes. The
        /// count and byte count go out exactly as passed and are not derived from the array; count
        /// 2 with byte count 4 describes two values.
        /// </summary>
        public byte[] WriteMultipleRegister(System.IO.Ports.SerialPort pobjSerialPort, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, UInt16 pushortNoOfRegister, byte pbyteByteCount, UInt16[] parrUshortWriteData, int pintResponseTimeout)
        {

            byte[] arrbyteSendData = new byte[9 + parrUshortWriteData.Length * 2];
            int intRecChar = 0;
            int intBytesRead = 0;
            byte[] arrbyteData = null;
            long tcount;
            int intExpLength = 0;
            int iSlaveFunctionCode = 16;
            try
            {
                if (pushortStartingAddress > 10000)
                {
                    pushortStartingAddress = Convert.ToUInt16(Convert.ToUInt16(Microsoft.VisualBasic.Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                arrbyteSendData[0] = pbyteSlaveAddress;
                arrbyteSendData[1] = Convert.ToByte(iSlaveFunctionCode);
                arrbyteSendData[2] = Convert.ToByte(pushortStartingAddress >> 8);
                arrbyteSendData[3] = Convert.ToByte(pushortStartingAddress % 256);
                arrbyteSendData[4] = Convert.ToByte(pushortNoOfRegister >> 8);
                arrbyteSendData[5] = Convert.ToByte(pushortNoOfRegister % 256);

                arrbyteSendData[6] = pbyteByteCount;

                // Each value goes high byte first from index 7, so values 1 and 0x1234 are sent as
                // 00 01 12 34.
                for (int i = 0; i < parrUshortWriteData.Length; i++)
                {
                    arrbyteSendData[7 + 2 * i] = Convert.ToByte(parrUshortWriteData[i] >> 8);
                    arrbyteSendData[8 + 2 * i] = Convert.ToByte(parrUshortWriteData[i] % 256);
                }

                // The checksum covers the 7 + 2n bytes before it and fills the last two slots;
                // with two values it covers bytes 0 to 10 and lands in 11 and 12.
                mobjCRC.mbus_CalcCRCBytes(arrbyteSendData, 7 + parrUshortWriteData.Length * 2, ref arrbyteSendData[7 + parrUshortWriteData.Length * 2], ref arrbyteSendData[8 + parrUshortWriteData.Length * 2]);

                //discard In Buffer
                pobjSerialPort.DiscardInBuffer();
                //discard Out Buffer
                pobjSerialPort.DiscardOutBuffer();

                pobjSerialPort.Write(arrbyteSendData, 0, arrbyteSendData.Length);


                // A function 16 reply is address, function code, start offset, count and checksum:
                // eight bytes, however many values were written.
                intExpLength = 8;
                arrbyteData = new byte[intExpLength];

                intRecChar = 0;

                tcount = Environment.TickCount;
                Thread.Sleep(10);
                while (Environment.TickCount - tcount < pintResponseTimeout & intRecChar < intExpLength)
                {
                    if (pobjSerialPort.BytesToRead >= intExpLength)
                    {
                        intBytesRead = pobjSerialPort.Read(arrbyteData, intRecChar, intExpLength);
                        intRecChar = intRecChar + intBytesRead;
                        break;
                    }
                    Thread.Sleep(200);
                }

            }
            catch (Exception ex)
            {
                throw;
            }
            return arrbyteData;


        }
        /// <summary>
        /// Builds the same request as the ushort overload, but each float fills two registers, so
        /// the frame grows by four bytes per value. As there, count and byte count are sent as
        /// passed; one float matches count 2 and byte count 4.
        /// </summary>
        public byte[] WriteMultipleRegister(System.IO.Ports.SerialPort pobjSerialPort, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, UInt16 pushortNoOfRegister, byte pbyteByteCount, float[] parrFloatWriteData, int pintResponseTimeout)
        {

            byte[] arrbyteSendData = new byte[9 + parrFloatWriteData.Length * 4];
            int intRecChar = 0;
            int intBytesRead = 0;
            byte[] arrbyteData = null;
            long tcount;
            int intExpLength = 0;
            int iSlaveFunctionCode = 16;
            try
            {
                if (pushortStartingAddress > 10000)
                {
                    pushortStartingAddress = Convert.ToUInt16(Convert.ToUInt16(Microsoft.VisualBasic.Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                arrbyteSendData[0] = pbyteSlaveAddress;
                arrbyteSendData[1] = Convert.ToByte(iSlaveFunctionCode);
                arrbyteSendData[2] = Convert.ToByte(pushortStartingAddress >> 8);
                arrbyteSendData[3] = Convert.ToByte(pushortStartingAddress % 256);
                arrbyteSendData[4] = Convert.ToByte(pushortNoOfRegister >> 8);
                arrbyteSendData[5] = Convert.ToByte(pushortNoOfRegister % 256);

                arrbyteSendData[6] = pbyteByteCount;

                for (int i = 0; i < parrFloatWriteData.Length; i++)
                {
                    // BitConverter returns bytes in host order, least significant first on a
                    // little-endian host, and the swap below sends the low 16-bit word first with
                    // each word high byte first. For example, 1.0f is 0x3F800000, with host bytes
                    // 00 00 80 3F sent as 00 00 3F 80.
                    byte[] _data = BitConverter.GetBytes(parrFloatWriteData[i]);
                    arrbyteSendData[7 + 4 * i] = _data[1];
                    arrbyteSendData[8 + 4 * i] = _data[0];
                    arrbyteSendData[9 + 4 * i] = _data[3];
                    arrbyteSendData[10 + 4 * i] = _data[2];
                }

                // The checksum covers the 7 + 4n bytes before it and lands in the final two slots.
                mobjCRC.mbus_CalcCRCBytes(arrbyteSendData, 7 + parrFloatWriteData.Length * 4, ref arrbyteSendData[7 + parrFloatWriteData.Length * 4], ref arrbyteSendData[8 + parrFloatWriteData.Length * 4]);

                //discard In Buffer
                pobjSerialPort.DiscardInBuffer();
                //discard Out Buffer
                pobjSerialPort.DiscardOutBuffer();

                pobjSerialPort.Write(arrbyteSendData, 0, arrbyteSendData.Length);


                intExpLength = 8;
                arrbyteData = new byte[intExpLength];

                intRecChar = 0;

                tcount = Environment.TickCount;
                Thread.Sleep(10);
                while (Environment.TickCount - tcount < pintResponseTimeout & intRecChar < intExpLength)
                {
                    if (pobjSerialPort.BytesToRead >= intExpLength)
                    {
                        intBytesRead = pobjSerialPort.Read(arrbyteData, intRecChar, intExpLength);
                        intRecChar = intRecChar + intBytesRead;
                        break;
                    }
                    Thread.Sleep(200);
                }

            }
            catch (Exception ex)
            {
                throw;
            }
            return arrbyteData;


        }

        /// <summary>
        /// Writes a block of coils with function code 15, with one bit per coil packed into whole
        /// bytes, and returns the eight-byte echo of offset and count, or zeros on timeout.
        /// </summary>
        public byte[] WriteMultipleCoils(System.IO.Ports.SerialPort pobjSerialPort, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, UInt16 pushortNoOfRegister, byte pbyteByteCount, bool[] parrboolWriteData, int pintResponseTimeout)
        {
            
            // The data size comes from the count, not from the bool array: ten coils give two data
            // bytes and an 11-byte frame.
            int dataLength = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(pushortNoOfRegister) / 8));

            byte[] arrbyteSendData = new byte[9 + dataLength];
            int intRecChar = 0;
            int intBytesRead = 0;
            byte[] arrbyteData = null;
            long tcount;
            int intExpLength = 0;
            int iSlaveFunctionCode = 15;
            try
            {
                if (pushortStartingAddress > 10000)
                {
                    pushortStartingAddress = Convert.ToUInt16(Convert.ToUInt16(Microsoft.VisualBasic.Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                arrbyteSendData[0] = pbyteSlaveAddress;
                arrbyteSendData[1] = Convert.ToByte(iSlaveFunctionCode);
                arrbyteSendData[2] = Convert.ToByte(pushortStartingAddress >> 8);
                arrbyteSendData[3] = Convert.ToByte(pushortStartingAddress % 256);
                arrbyteSendData[4] = Convert.ToByte(pushortNoOfRegister >> 8);
                arrbyteSendData[5] = Convert.ToByte(pushortNoOfRegister % 256);
                arrbyteSendData[6] = pbyteByteCount;

                // BitArray puts element i into bit i%8 of byte i/8, lowest bit first, the coil
                // order the frame uses, so {true,false,true} packs to 0x05. CopyTo writes from
                // index 7 as many bytes as the bool array spans, and unused high bits of the last
                // byte stay zero.
                BitArray _ba = new BitArray(parrboolWriteData);
                _ba.CopyTo(arrbyteSendData, 7);

                // The checksum covers the seven header bytes plus dataLength and fills the two
                // slots after them.
                mobjCRC.mbus_CalcCRCBytes(arrbyteSendData, 7 + dataLength, ref arrbyteSendData[7 + dataLength], ref arrbyteSendData[8 + dataLength]);

                //discard In Buffer
                pobjSerialPort.DiscardInBuffer();
                //discard Out Buffer
                pobjSerialPort.DiscardOutBuffer();

                pobjSerialPort.Write(arrbyteSendData, 0, arrbyteSendData.Length);

                intExpLength = 8;
                arrbyteData = new byte[intExpLength];

                intRecChar = 0;

                tcount = Environment.TickCount;
                Thread.Sleep(10);
                while (Environment.TickCount - tcount < pintResponseTimeout & intRecChar < intExpLength)
                {
                    if (pobjSerialPort.BytesToRead >= intExpLength)
                    {
                        intBytesRead = pobjSerialPort.Read(arrbyteData, intRecChar, intExpLength);
                        intRecChar = intRecChar + intBytesRead;
                        break;
                    }
                    Thread.Sleep(200);
                }

            }
            catch (Exception ex)
            {
                throw;
            }
            return arrbyteData;


        }

    }
}
