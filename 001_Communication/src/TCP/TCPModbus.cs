/*
 * Builds Modbus TCP request frames, writes them to a TcpClient's stream that the caller supplies,
 * and reads the reply back. It also has helpers that open and close that client. Each request
 * method takes the same path: it converts the caller's address, fills the 7-byte MBAP header and
 * the PDU high byte first, writes the frame, then polls for a reply of a precomputed length for
 * about 5 seconds. The class holds no fields, so the connection and the transaction ID belong to
 * the caller. The client must already be connected, for example by OpenTCPPort, because GetStream
 * throws on a client that is not connected. A reply whose transaction ID or unit byte differs from
 * the request yields null, and every exception is passed on to the caller.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Net.Sockets;
using System.IO.Ports;
using Microsoft.VisualBasic;

namespace Communication.TCP
{
    /// <summary>
    /// TCPModbus class for Modbus connection over TCP/IP
    /// </summary>
    public class TCPModbus
    {
        /// <summary>
        /// To close the TCP/IP connection
        /// </summary>
        public bool CloseTCPPort(ref TcpClient pobjTCPClient)
        {
            // A null client makes the property access throw, which is caught, so the method
            // returns false without doing anything else.
            try
            {
                // A client whose connection dropped or never opened is closed too, so its socket
                // is released. Only a client already released is left as it is.
                if(pobjTCPClient.Client != null)
                {
                    pobjTCPClient.Close();
                }
            }
            catch(Exception)
            {
                // False means Close threw. In either outcome the caller's reference still points
                // at the same object.
                return false;
            }
            return true;
        }

        /// <summary>
        /// To open the TCP/IP connection
        /// </summary>
        public bool OpenTCPPort(ref TcpClient pobjTCPClient, string pstrIPAddress, int pintPortNumber)
        {
            // If the caller passes null, the first Close throws NullReferenceException. The catch
            // then has nothing to close through the null-conditional call, and false comes back
            // with the reference still null.
            try
            {
                // A TcpClient cannot be connected again once closed, so the old one, connected or
                // not, is closed and replaced. The parameter is passed by ref so the caller ends
                // up holding the new instance.
                pobjTCPClient.Close();
                pobjTCPClient = new TcpClient();
                // Connect blocks until the connection is made or fails. The host string may be an
                // IP address or a name that DNS resolves.
                pobjTCPClient.Connect(pstrIPAddress, pintPortNumber);
            }
            catch(Exception)
            {
                // A client that failed to connect is closed as well.
                pobjTCPClient?.Close();
                // After a failed Connect the caller holds the new, closed instance, so a retry
                // must go through this method again to get a fresh client.
                return false;
            }
            return true;
        }

        /// <summary>
        /// To request to read Registers and Coils
        /// </summary>
        public byte [] ReadRegisterAndCoils(TcpClient pobjTCPClient, UInt16 pushortTranscationID, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, UInt16 pushortNoOfRegister, int	pintResponseTimeout)
        {
            // Every read request is a fixed 12 bytes: the 7 MBAP bytes (transaction ID, protocol
            // ID, length, unit), then the function code, the start address and the quantity, each
            // of the last two in two bytes high first.
            byte [] bytSendArray = new byte[12];
            int intBytes;
            int intReadBytes = 0;
            byte [] bytReceivedBytes = null;
            long lngStartTime = 0;
            int intRecBufLength = 0;

            int intFunctionCode;
            Int32 intProtocolId = 0;
            // The length field counts the bytes that follow it: the unit byte, the function code,
            // two address bytes and two quantity bytes, which makes 6.
            Int32 intLength = 6;
            NetworkStream objNetStreamToSend = null;

                
            try
            {
                // GetStream throws if the client is not connected. The catch below passes that
                // exception on unchanged.
                objNetStreamToSend = pobjTCPClient.GetStream();
                // ReadTimeout limits each single Read call, in milliseconds. A Read that gets
                // nothing within that time throws IOException, which is then rethrown.
                objNetStreamToSend.ReadTimeout = pintResponseTimeout;
                // Together with the 10 ms pause before reading, each request spends at least 110
                // ms in fixed sleeps before any reply is read.
                System.Threading.Thread.Sleep(100);

                // The address range chooses the function code. Up to 9999 gives 1 (read coils),
                // 10000 to 19999 gives 2 (read discrete inputs), 20000 to 39999 gives 4 (read
                // input registers), and 40000 or more gives 3 (read holding registers).
                if(pushortStartingAddress <= 9999)
                    intFunctionCode = 1;
                else if(pushortStartingAddress <= 19999)
                    intFunctionCode = 2;
                else if(pushortStartingAddress <= 39999)
                    intFunctionCode = 4;
                else
                    intFunctionCode = 3;

                // Above 10000 the first decimal digit is dropped and one is subtracted, so 40001
                // becomes offset 0 and 30010 becomes 9. Up to 10000 only one is subtracted, so 5
                // becomes 4 and 10000 becomes 9999. An address of 0 gives -1, which makes
                // Convert.ToUInt16 throw OverflowException.
                if(pushortStartingAddress > 10000)
                {
                    // Strings.Mid counts from 1, so starting at position 2 keeps every character
                    // after the first.
                    pushortStartingAddress = Convert.ToUInt16( Convert.ToUInt16(Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                // The transaction ID goes high byte first, so 0x1234 is sent as 0x12 then 0x34.
                // These two bytes are compared against the reply further down.
                bytSendArray[0] = Convert.ToByte(pushortTranscationID >> 8);
                bytSendArray[1] = Convert.ToByte(pushortTranscationID % 256);
                
                // The protocol ID is zero for Modbus, so bytes 2 and 3 are both 0.
                bytSendArray[2] = Convert.ToByte(intProtocolId >> 8);
                bytSendArray[3] = Convert.ToByte(intProtocolId % 256);
                
                bytSendArray[4] = Convert.ToByte(intLength >> 8);
                bytSendArray[5] = Convert.ToByte(intLength % 256);
                
                // The unit byte is echoed by the slave and is the third field compared in the
                // reply check.
                bytSendArray[6] = pbyteSlaveAddress;

                bytSendArray[7] = Convert.ToByte(intFunctionCode);

                bytSendArray[8] = Convert.ToByte(pushortStartingAddress >> 8);
                bytSendArray[9] = Convert.ToByte(pushortStartingAddress % 256);

                bytSendArray[10] = Convert.ToByte(pushortNoOfRegister >> 8);
                bytSendArray[11] = Convert.ToByte(pushortNoOfRegister % 256);

                // The whole frame is handed to the stream in one Write call.
                objNetStreamToSend.Write(bytSendArray, 0, bytSendArray.Length);

                // The expected reply has 9 fixed bytes: 7 header bytes, the function code and a
                // byte count. Registers add two bytes each, while coils and discrete inputs are
                // packed eight per byte. So 10 registers expect 29 bytes, and 10 coils expect 9 +
                // 2 = 11.
                switch (intFunctionCode)
                {
                    case 3:
                    case 4:
                        intRecBufLength = (pushortNoOfRegister * 2) + 9;
                        break;

                    case 1:
                    case 2:
                        intRecBufLength = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(pushortNoOfRegister)/ 8 )) + 9;
                        break;

                    default:
                        intRecBufLength = (pushortNoOfRegister * 2) + 9;
                        break;
                }

                // The buffer is exactly the expected reply length, so no Read takes more than
                // that. Any extra bytes the slave sends stay unread in the stream for the next
                // call on this client.
                bytReceivedBytes = new byte[intRecBufLength];
             
                intReadBytes = 0;
                // TickCount is in milliseconds and marks the start of the 5000 ms reply window.
                lngStartTime = Environment.TickCount;
                System.Threading.Thread.Sleep(10);
            
                // The loop checks the deadline only before each Read. A Read started just before
                // 5000 ms can still wait up to ReadTimeout, so the total time can exceed 5000 ms
                // by one timeout. A Read returning 0 bytes, as after the peer closes, adds
                // nothing, so the loop keeps sleeping until the window ends.
                while(((Environment.TickCount - lngStartTime) < 5000) && (intReadBytes < intRecBufLength))
                {
                    // Each Read writes from the current fill position and asks only for the bytes
                    // still missing, so a reply split across TCP segments is joined in order.
                    intBytes = objNetStreamToSend.Read(bytReceivedBytes, intReadBytes, intRecBufLength - intReadBytes);
                    intReadBytes = intReadBytes + intBytes;
                    if (intReadBytes >= intRecBufLength)
                    {
                      // All received
                      break;
                    }
                    else
                    {
                      // A partial reply waits 200 ms before the next Read, giving the rest of the
                      // frame time to arrive.
                      System.Threading.Thread.Sleep(200);
                    }
                }
                // Only the two transaction ID bytes and the unit byte are compared. If the window
                // ran out first, the unfilled tail of the buffer is still zero and is compared as
                // zero. The non-short-circuit operator evaluates all three comparisons.
                if ((bytReceivedBytes[0]  != bytSendArray[0]) | (bytReceivedBytes[1]  != bytSendArray[1]) | (bytReceivedBytes[6]  != bytSendArray[6]))
                {
                    return null;
                }
            }
            catch(Exception)
            {
                // The bare throw passes the exception on unchanged, so callers see Convert,
                // GetStream and Read failures as exceptions rather than as null.
                throw;
            }

            // The caller gets the whole reply including the 7-byte header. For reads the data
            // starts at index 9, after the function code at 7 and the byte count at 8.
            return bytReceivedBytes;
        }

        /// <summary>
        /// To request to Write Single Registers
        /// </summary>
        public byte[] WriteSingleRegister(TcpClient pobjTCPClient, UInt16 pushortTranscationID, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, UInt16 pushortWriteData, int pintResponseTimeout)
        {
            byte[] bytSendArray = new byte[12];
            int intBytes;
            int intReadBytes = 0;
            byte[] bytReceivedBytes = null;
            long lngStartTime = 0;
            int intRecBufLength = 0;

            // Function code 6 writes one register. The frame has the same 12-byte layout as a
            // read, with the value in place of the quantity.
            int intFunctionCode = 6;
            Int32 intProtocolId = 0;
            Int32 intLength = 6;
            NetworkStream objNetStreamToSend = null;

            try
            {
                objNetStreamToSend = pobjTCPClient.GetStream();
                objNetStreamToSend.ReadTimeout = pintResponseTimeout;

                System.Threading.Thread.Sleep(100);

                // This is the same address conversion as for reads, but no range picks a function
                // code here. So both 40001 and 1 end up as register offset 0, and 0 throws
                // OverflowException.
                if (pushortStartingAddress > 10000)
                {
                    pushortStartingAddress = Convert.ToUInt16(Convert.ToUInt16(Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                bytSendArray[0] = Convert.ToByte(pushortTranscationID >> 8);
                bytSendArray[1] = Convert.ToByte(pushortTranscationID % 256);
                
                bytSendArray[2] = Convert.ToByte(intProtocolId >> 8);
                bytSendArray[3] = Convert.ToByte(intProtocolId % 256);
                
                bytSendArray[4] = Convert.ToByte(intLength >> 8);
                bytSendArray[5] = Convert.ToByte(intLength % 256);
                
                bytSendArray[6] = pbyteSlaveAddress;

                bytSendArray[7] = Convert.ToByte(intFunctionCode);

                bytSendArray[8] = Convert.ToByte(pushortStartingAddress >> 8);
                bytSendArray[9] = Convert.ToByte(pushortStartingAddress % 256);

                // The value goes high byte first, so 500 (0x01F4) is sent as 0x01, 0xF4.
                bytSendArray[10] = Convert.ToByte(pushortWriteData >> 8);
                bytSendArray[11] = Convert.ToByte(pushortWriteData % 256);

                objNetStreamToSend.Write(bytSendArray, 0, bytSendArray.Length);

                // The buffer stays 12 bytes even if fewer arrive within 5000 ms. In that case the
                // unfilled bytes remain zero.
                intRecBufLength = 12; // query and response are identical for this function

                bytReceivedBytes = new byte[intRecBufLength];

                intReadBytes = 0;
                lngStartTime = Environment.TickCount;
                System.Threading.Thread.Sleep(10);
                // This is the same polling as for reads: it fills the 12 bytes or stops after 5000
                // ms, with 200 ms waits between partial reads.
                while (((Environment.TickCount - lngStartTime) < 5000) && (intReadBytes < intRecBufLength))
                {
                    intBytes = objNetStreamToSend.Read(bytReceivedBytes, intReadBytes, intRecBufLength - intReadBytes);
                    intReadBytes = intReadBytes + intBytes;
                    if (intReadBytes >= intRecBufLength)
                    {
                        // All received
                        break;
                    }
                    else
                    {
                        System.Threading.Thread.Sleep(200);
                    }
                }

                // Check for errors
                if ((bytReceivedBytes[0] != bytSendArray[0]) | (bytReceivedBytes[1] != bytSendArray[1]) | (bytReceivedBytes[6] != bytSendArray[6]))
                {
                    // If the peer closed and every Read returned 0, the buffer is all zero. This
                    // check then returns null unless the request's transaction ID and unit byte
                    // were also zero.
                    return null;
                }
            }
            catch (Exception)
            {
                // Read timeouts and conversion errors reach the caller unchanged from here.
                throw;
            }

            // On success this is the slave's 12-byte echo of the request.
            return bytReceivedBytes;
        }

        /// <summary>
        /// To request to Write Single Coils
        /// </summary>
        public byte[] WriteSingleCoils(TcpClient pobjTCPClient, UInt16 pushortTranscationID, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, bool pboolWriteData, int pintResponseTimeout)
        {
            byte[] bytSendArray = new byte[12];
            int intBytes;
            int intReadBytes = 0;
            byte[] bytReceivedBytes = null;
            long lngStartTime = 0;
            int intRecBufLength = 0;

            // Function code 5 writes a single coil, again in a 12-byte frame with a 12-byte echoed
            // reply.
            int intFunctionCode = 5;
            Int32 intProtocolId = 0;
            Int32 intLength = 6;
            NetworkStream objNetStreamToSend = null;

            try
            {
                objNetStreamToSend = pobjTCPClient.GetStream();
                objNetStreamToSend.ReadTimeout = pintResponseTimeout;
                System.Threading.Thread.Sleep(100);

                // The address conversion is shared with the other methods: above 10000 the first
                // digit is dropped, then one is subtracted.
                if (pushortStartingAddress > 10000)
                {
                    pushortStartingAddress = Convert.ToUInt16(Convert.ToUInt16(Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                bytSendArray[0] = Convert.ToByte(pushortTranscationID >> 8);
                bytSendArray[1] = Convert.ToByte(pushortTranscationID % 256);

                bytSendArray[2] = Convert.ToByte(intProtocolId >> 8);
                bytSendArray[3] = Convert.ToByte(intProtocolId % 256);

                bytSendArray[4] = Convert.ToByte(intLength >> 8);
                bytSendArray[5] = Convert.ToByte(intLength % 256);

                bytSendArray[6] = pbyteSlaveAddress;

                bytSendArray[7] = Convert.ToByte(intFunctionCode);

                bytSendArray[8] = Convert.ToByte(pushortStartingAddress >> 8);
                bytSendArray[9] = Convert.ToByte(pushortStartingAddress % 256);

                // Modbus requires "FF00" for "True" and "0000" for "False" in this field
                bytSendArray[10] = Convert.ToByte(pboolWriteData ? 0xFF : 0x00);
                // The low byte is always zero, so the field sent is 0xFF00 or 0x0000 and no other
                // value.
                bytSendArray[11] = 0x00;

                objNetStreamToSend.Write(bytSendArray, 0, bytSendArray.Length);

                intRecBufLength = 12; // query and response are identical for this function

                bytReceivedBytes = new byte[intRecBufLength];

                intReadBytes = 0;
                lngStartTime = Environment.TickCount;
                System.Threading.Thread.Sleep(10);
                // The polling ends when all 12 bytes are in or 5000 ms have passed.
                while (((Environment.TickCount - lngStartTime) < 5000) && (intReadBytes < intRecBufLength))
                {
                    intBytes = objNetStreamToSend.Read(bytReceivedBytes, intReadBytes, intRecBufLength - intReadBytes);
                    intReadBytes = intReadBytes + intBytes;
                    if (intReadBytes >= intRecBufLength)
                    {
                        // All received
                        break;
                    }
                    else
                    {
                        System.Threading.Thread.Sleep(200);
                    }
                }

                // Check for errors
                if ((bytReceivedBytes[0] != bytSendArray[0]) | (bytReceivedBytes[1] != bytSendArray[1]) | (bytReceivedBytes[6] != bytSendArray[6]))
                {
                    // Null here means the echoed transaction ID or unit byte did not match the
                    // request.
                    return null;
                }
            }
            catch (Exception)
            {
                throw;
            }

            return bytReceivedBytes;
        }

        /// <summary>
        /// To request to write Multiple Registers
        /// </summary>
        public byte[] WriteMultipleRegister(TcpClient pobjTCPClient, UInt16 pushortTranscationID, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, UInt16 pushortNoOfRegister, byte pbyteByteCount, UInt16[] parrUshortWriteData, int pintResponseTimeout)
        {
            // The frame is 13 fixed bytes (7 header, function code, two address, two quantity,
            // byte count) plus two per value. Three values make a 19-byte frame.
            byte[] bytSendArray = new byte[13 + (parrUshortWriteData.Length * 2)];
            int intBytes;
            int intReadBytes = 0;
            byte[] bytReceivedBytes = null;
            long lngStartTime = 0;
            int intRecBufLength = 0;

            // Function code 16 writes a block of holding registers.
            int intFunctionCode = 16;
            Int32 intProtocolId = 0;
            // The length counts from the unit byte on: unit, function code, two address bytes, two
            // quantity bytes and the byte count make 7, plus the data. Three values give 13.
            Int32 intLength = 7 + (parrUshortWriteData.Length * 2);
            NetworkStream objNetStreamToSend = null;


            try
            {
                objNetStreamToSend = pobjTCPClient.GetStream();
                objNetStreamToSend.ReadTimeout = pintResponseTimeout;
                System.Threading.Thread.Sleep(100);

                if (pushortStartingAddress > 10000)
                {
                    pushortStartingAddress = Convert.ToUInt16(Convert.ToUInt16(Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                bytSendArray[0] = Convert.ToByte(pushortTranscationID >> 8);
                bytSendArray[1] = Convert.ToByte(pushortTranscationID % 256);
                
                bytSendArray[2] = Convert.ToByte(intProtocolId >> 8);
                bytSendArray[3] = Convert.ToByte(intProtocolId % 256);
                
                bytSendArray[4] = Convert.ToByte(intLength >> 8);
                bytSendArray[5] = Convert.ToByte(intLength % 256);
                
                bytSendArray[6] = pbyteSlaveAddress;

                bytSendArray[7] = Convert.ToByte(intFunctionCode);

                bytSendArray[8] = Convert.ToByte(pushortStartingAddress >> 8);
                bytSendArray[9] = Convert.ToByte(pushortStartingAddress % 256);

                // The quantity and the byte count are copied from the caller, not derived from the
                // array. For n values the slave is told n registers and 2n bytes only if the
                // caller passes those numbers.
                bytSendArray[10] = Convert.ToByte(pushortNoOfRegister >> 8);
                bytSendArray[11] = Convert.ToByte(pushortNoOfRegister % 256);

                bytSendArray[12] = pbyteByteCount;

                // Value i takes bytes 13 + 2i and 14 + 2i, high byte first. An empty array sends
                // just the 13 fixed bytes.
                for (int i = 0; i < parrUshortWriteData.Length; i ++)
                {
                    bytSendArray[13 + (2 * i)] = Convert.ToByte(parrUshortWriteData[i] >> 8);
                    bytSendArray[14 + (2 * i)] = Convert.ToByte(parrUshortWriteData[i] % 256);
                }

                objNetStreamToSend.Write(bytSendArray, 0, bytSendArray.Length);

                // The reply to function code 16 carries the header, function code, start address
                // and quantity, which makes 12 bytes, with no data.
                intRecBufLength = 12;

                bytReceivedBytes = new byte[intRecBufLength];

                intReadBytes = 0;
                lngStartTime = Environment.TickCount;
                System.Threading.Thread.Sleep(10);
                while (((Environment.TickCount - lngStartTime) < 5000) && (intReadBytes < intRecBufLength))
                {
                    intBytes = objNetStreamToSend.Read(bytReceivedBytes, intReadBytes, intRecBufLength - intReadBytes);
                    intReadBytes = intReadBytes + intBytes;
                    if (intReadBytes >= intRecBufLength)
                    {
                        // All received
                        break;
                    }
                    else
                    {
                        System.Threading.Thread.Sleep(200);
                    }
                }

                // Check for errors
                if ((bytReceivedBytes[0] != bytSendArray[0]) | (bytReceivedBytes[1] != bytSendArray[1]) | (bytReceivedBytes[6] != bytSendArray[6]))
                {
                    return null;
                }
            }
            catch (Exception)
            {
                throw;
            }

            // The returned array holds the 12 reply bytes, or null from the header check above.
            return bytReceivedBytes;
        }

        /// <summary>
        /// To request to write Multiple Registers
        /// </summary>
        public byte[] WriteMultipleRegister(TcpClient pobjTCPClient, UInt16 pushortTranscationID, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, UInt16 pushortNoOfRegister, byte pbyteByteCount, float[] parrFloatWriteData, int pintResponseTimeout)
        {
            // Each float takes four bytes, which is two registers. Two floats make a 21-byte frame
            // and a length field of 15.
            byte[] bytSendArray = new byte[13 + (parrFloatWriteData.Length * 4)];
            int intBytes;
            int intReadBytes = 0;
            byte[] bytReceivedBytes = null;
            long lngStartTime = 0;
            int intRecBufLength = 0;

            int intFunctionCode = 16;
            Int32 intProtocolId = 0;
            Int32 intLength = 7 + (parrFloatWriteData.Length * 4);
            NetworkStream objNetStreamToSend = null;


            try
            {
                objNetStreamToSend = pobjTCPClient.GetStream();
                objNetStreamToSend.ReadTimeout = pintResponseTimeout;
                System.Threading.Thread.Sleep(100);

                if (pushortStartingAddress > 10000)
                {
                    pushortStartingAddress = Convert.ToUInt16(Convert.ToUInt16(Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                bytSendArray[0] = Convert.ToByte(pushortTranscationID >> 8);
                bytSendArray[1] = Convert.ToByte(pushortTranscationID % 256);
                
                bytSendArray[2] = Convert.ToByte(intProtocolId >> 8);
                bytSendArray[3] = Convert.ToByte(intProtocolId % 256);
                
                bytSendArray[4] = Convert.ToByte(intLength >> 8);
                bytSendArray[5] = Convert.ToByte(intLength % 256);
                
                bytSendArray[6] = pbyteSlaveAddress;

                bytSendArray[7] = Convert.ToByte(intFunctionCode);

                bytSendArray[8] = Convert.ToByte(pushortStartingAddress >> 8);
                bytSendArray[9] = Convert.ToByte(pushortStartingAddress % 256);

                bytSendArray[10] = Convert.ToByte(pushortNoOfRegister >> 8);
                bytSendArray[11] = Convert.ToByte(pushortNoOfRegister % 256);

                // The byte count is sent as given. For n floats the frame itself carries 2n
                // registers and 4n data bytes.
                bytSendArray[12] = pbyteByteCount;

                for (int i = 0; i < parrFloatWriteData.Length; i ++)
                {
                    // BitConverter.GetBytes follows host byte order. On a little-endian host,
                    // index 0 is the lowest byte, so the order 1, 0, 3, 2 sends the low 16-bit
                    // word first, then the high word, each high byte first. For example 1.0f is
                    // 0x3F800000, stored as 00 00 80 3F and sent as 00 00 3F 80.
                    Byte[] bytFloat = BitConverter.GetBytes(parrFloatWriteData[i]);
                    bytSendArray[13 + (4 * i)] = bytFloat[1];
                    bytSendArray[14 + (4 * i)] = bytFloat[0];
                    bytSendArray[15 + (4 * i)] = bytFloat[3];
                    bytSendArray[16 + (4 * i)] = bytFloat[2];
                }

                objNetStreamToSend.Write(bytSendArray, 0, bytSendArray.Length);

                // This is the same 12-byte function code 16 reply as in the ushort overload.
                intRecBufLength = 12;

                bytReceivedBytes = new byte[intRecBufLength];

                intReadBytes = 0;
                lngStartTime = Environment.TickCount;
                System.Threading.Thread.Sleep(10);
                while (((Environment.TickCount - lngStartTime) < 5000) && (intReadBytes < intRecBufLength))
                {
                    intBytes = objNetStreamToSend.Read(bytReceivedBytes, intReadBytes, intRecBufLength - intReadBytes);
                    intReadBytes = intReadBytes + intBytes;
                    if (intReadBytes >= intRecBufLength)
                    {
                        // All received
                        break;
                    }
                    else
                    {
                        System.Threading.Thread.Sleep(200);
                    }
                }

                // Check for errors
                if ((bytReceivedBytes[0] != bytSendArray[0]) | (bytReceivedBytes[1] != bytSendArray[1]) | (bytReceivedBytes[6] != bytSendArray[6]))
                {
                    return null;
                }
            }
            catch (Exception)
            {
                throw;
            }

            // The caller gets the 12-byte reply or null, and exceptions pass through as in the
            // other methods.
            return bytReceivedBytes;
        }

        /// <summary>
        /// To request to write Multiple Coils
        /// </summary>
        public byte[] WriteMultipleCoils(TcpClient pobjTCPClient, UInt16 pushortTranscationID, byte pbyteSlaveAddress, UInt16 pushortStartingAddress, UInt16 pushortNoOfRegister, byte pbyteByteCount, bool[] parrboolWriteData, int pintResponseTimeout)
        {
            // The number of data bytes comes from the quantity, not the array length. For example,
            // 10 coils give ceil(10 / 8) = 2 bytes, a 15-byte frame and a length field of 9.
            Int32 intNoOfByteForCoils = Convert.ToInt32(Math.Ceiling(Convert.ToDouble(pushortNoOfRegister) / 8));
            byte[] bytSendArray = new byte[13 + intNoOfByteForCoils]; 
            int intBytes;
            int intReadBytes = 0;
            byte[] bytReceivedBytes = null;
            long lngStartTime = 0;
            int intRecBufLength = 0;

            // Function code 15 writes a block of coils.
            int intFunctionCode = 15;
            Int32 intProtocolId = 0;
            Int32 intLength = 7 + intNoOfByteForCoils;
            NetworkStream objNetStreamToSend = null;

            try
            {
                objNetStreamToSend = pobjTCPClient.GetStream();
                objNetStreamToSend.ReadTimeout = pintResponseTimeout;
                System.Threading.Thread.Sleep(100);

                if (pushortStartingAddress > 10000)
                {
                    pushortStartingAddress = Convert.ToUInt16(Convert.ToUInt16(Strings.Mid(Convert.ToString(pushortStartingAddress), 2)) - 1);
                }
                else
                {
                    pushortStartingAddress = Convert.ToUInt16(pushortStartingAddress - 1);
                }

                bytSendArray[0] = Convert.ToByte(pushortTranscationID >> 8);
                bytSendArray[1] = Convert.ToByte(pushortTranscationID % 256);
                
                bytSendArray[2] = Convert.ToByte(intProtocolId >> 8);
                bytSendArray[3] = Convert.ToByte(intProtocolId % 256);
                
                bytSendArray[4] = Convert.ToByte(intLength >> 8);
                bytSendArray[5] = Convert.ToByte(intLength % 256);
                
                bytSendArray[6] = pbyteSlaveAddress;
                bytSendArray[7] = Convert.ToByte(intFunctionCode);
                bytSendArray[8] = Convert.ToByte(pushortStartingAddress >> 8);
                bytSendArray[9] = Convert.ToByte(pushortStartingAddress % 256);
                bytSendArray[10] = Convert.ToByte(pushortNoOfRegister >> 8);
                bytSendArray[11] = Convert.ToByte(pushortNoOfRegister % 256);
                // The caller's byte count is sent as given, even if it differs from the count
                // computed from the quantity.
                bytSendArray[12] = pbyteByteCount;

                // BitArray puts element 0 in the lowest bit of the first byte, which matches the
                // Modbus coil order. For example, true, false, true packs to 0x05.
                System.Collections.BitArray objCoilsBitArray = new System.Collections.BitArray(parrboolWriteData);
                // CopyTo writes ceil(array length / 8) bytes from index 13. If the array implies
                // more bytes than the quantity does, such as 17 values with a quantity of 16,
                // those bytes do not fit and CopyTo throws ArgumentException, which is rethrown. A
                // shorter array leaves the remaining bytes zero.
                objCoilsBitArray.CopyTo(bytSendArray, 13);

                objNetStreamToSend.Write(bytSendArray, 0, bytSendArray.Length);

                // The reply to function code 15 has the same 12-byte shape as the reply to
                // function code 16.
                intRecBufLength = 12;

                bytReceivedBytes = new byte[intRecBufLength];

                intReadBytes = 0;
                lngStartTime = Environment.TickCount;
                System.Threading.Thread.Sleep(10);
                // This is the same 5000 ms polling with 200 ms waits between partial reads.
                while (((Environment.TickCount - lngStartTime) < 5000) && (intReadBytes < intRecBufLength))
                {
                    intBytes = objNetStreamToSend.Read(bytReceivedBytes, intReadBytes, intRecBufLength - intReadBytes);
                    intReadBytes = intReadBytes + intBytes;
                    if (intReadBytes >= intRecBufLength)
                    {
                        // All received
                        break;
                    }
                    else
                    {
                        System.Threading.Thread.Sleep(200);
                    }
                }

                // Check for errors
                if ((bytReceivedBytes[0] != bytSendArray[0]) | (bytReceivedBytes[1] != bytSendArray[1]) | (bytReceivedBytes[6] != bytSendArray[6]))
                {
                    return null;
                }
            }
            catch (Exception)
            {
                throw;
            }

            // The returned array is the slave's 12-byte confirmation of the start address and
            // quantity.
            return bytReceivedBytes;
        }
    }
}
