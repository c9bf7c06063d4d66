' Builds a Modbus read request from the address, device ID, length and point type the user enters
' and sends it over a serial port (RTU framing with CRC) or a TCP stream (MBAP header). It then
' waits for a reply of a precomputed size and turns every data byte of the reply into a
' Cls_Mapping record holding its 16-, 32- and 64-bit interpretations in each byte order. The
' transport is chosen by gstrConnectionType, and the handler uses the port objects objSerialPort,
' _LobjTCPPort and _LObjNetworkStream directly, so a read depends on the connection dialog opened
' from Connect having set them up. Records flow from the receive buffer into m_objList, then into
' the list view, and the list is emptied after each read. Read is enabled only while Disconnect is
' enabled, and Disconnect closes whichever transport is open and restores the defaults set on
' load.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System
Imports System.Threading
Imports Communication.Serial
Imports System.Text
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

Public Class frmModbusSub

    ''' <summary>
    ''' Serial branch only: the number of bytes received so far for the current poll. The branch
    ''' resets it, and intTotalRead below, to zero before every request so an earlier reply never
    ''' counts toward the next one.
    ''' </summary>
    Private intBytesRead As Int32 = 0
    ''' <summary>
    ''' Serial branch only: the count returned by the last SerialPort.Read call, added into
    ''' intBytesRead.
    ''' </summary>
    Private intTotalRead As Int32 = 0
    Private InputByte As Byte()
    ''' <summary>
    ''' Tick count taken when the serial poll is sent and used for its 1000 ms wait. The TCP branch
    ''' declares a local of the same name, which hides this field there.
    ''' </summary>
    Private lngTickCount As Long   'in Milliseconds
    ''' <summary>
    ''' Point-type digit joined in front of the four-digit address and converted to an integer. For
    ''' example, holding register 3901 gives 43901. The start-address calculation strips the digit
    ''' off again.
    ''' </summary>
    Private Tag1 As Int32
    ''' <summary>
    ''' Function code of the last selected point type. If the combo text matches none of the four
    ''' choices it keeps the value from the previous read, or the default of 0.
    ''' </summary>
    Private mintMBSFunCode As Integer
    Private mintMBSStartAdd As Integer
    ''' <summary>
    ''' Zero-based start address sent in the serial request, one less than the address the user
    ''' typed.
    ''' </summary>
    Private lintStartAdd As Integer
    Private Deviceid As Integer
    Private NofRegister As Integer
    ''' <summary>
    ''' Eight-byte serial request in this order: device ID, function code, start address high and
    ''' low, count high and low, then the two CRC bytes.
    ''' </summary>
    Private mbytArrPollRepeateRecord(7) As Byte ''For 8 bytes
    ''' <summary>
    ''' Computes the request CRC. clsCRC below checks the reply, so each calculation has its own
    ''' instance.
    ''' </summary>
    Private mobjCRC As New Communication.CRC
    ''' <summary>
    ''' Exact length of the reply expected for the current request, framing included. Each branch
    ''' sets it before the receive buffer is sized from it, and it is also returned by ByteToRead.
    ''' </summary>
    Private mintByteToRead As Integer
    Private mBlnParseError As Boolean
    ''' <summary>
    ''' Receive buffer, sized again to the expected reply length before each read. The parsers walk
    ''' its data bytes at fixed offsets, so its length decides how many rows appear and which wide
    ''' values each row gets.
    ''' </summary>
    Private _OBJRXBYTES() As Byte
    Private clsCRC As New Communication.CRC
    ''' <summary>
    ''' Comma-separated text builders. The parsers append column names to m_SbCSVLinetemp, and the
    ''' TCP branch appends values to m_SbCSVLine1. On the serial branch's first data row the names
    ''' are moved into m_SbCSVLineHeader.
    ''' </summary>
    Dim m_SbCSVLine As New StringBuilder
    Dim m_SbCSVLine2 As New StringBuilder
    Dim m_SbCSVLinetemp As New StringBuilder
    Dim m_SbCSVLine1 As New StringBuilder
    Dim m_SbCSVLineHeader As New StringBuilder
    Dim objModbus As New Modbus
    Private mintProtocolID As Integer
    ''' <summary>
    ''' Twelve-byte TCP request: transaction ID, protocol ID, length, unit ID, function code, start
    ''' address and count. Each two-byte field is written high byte first.
    ''' </summary>
    Private mbytArrPollRepeateRecordTCP(11) As Byte
    Private mintMBSNoRegister As Integer
    ''' <summary>
    ''' Value of the TCP length field, which counts the bytes after it: unit ID, function code and
    ''' the four address and count bytes, 1 + 1 + 4 = 6.
    ''' </summary>
    Private mintDataLength As Integer = 6
    Private mintDeviceAddress As Integer
    ''' <summary>
    ''' Transaction ID for the next TCP request. It persists across reads, is raised after each
    ''' request frame is built and wraps from 65535 back to 1.
    ''' </summary>
    Private lIntTransactionId As Integer = 1

    ''' <summary>
    ''' Records parsed from one reply. The read handler fills it, copies it into the list view and
    ''' then empties it, so rows never carry over from one read to the next.
    ''' </summary>
    Public m_objList As New List(Of Cls_Mapping)
    Public objCls_Mapping As Cls_Mapping
    ''' <summary>
    ''' Puts the form in its disconnected state. Only Connect is usable and Read is disabled. The
    ''' inputs get their defaults: address 3901, length 10, device 1 and the third entry of the
    ''' point-type list.
    ''' </summary>
    Private Sub frmModbusSub_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ConnectToolStripMenuItem.Enabled = True
        DisconnectToolStripMenuItem.Enabled = False

        lvShow.Show()
        txtDeviceAddress.Text = "3901"
        txtLength.Text = "10"
        txtDeviceID.Text = "1"
        cmbModbusPointType.Text = cmbModbusPointType.Items(2).ToString
        btnRead1.Enabled = False
    End Sub
    ''' <summary>
    ''' Expected reply length for the last request built. It is the same value the TCP read loop
    ''' compares against to decide that the reply is complete.
    ''' </summary>
    Public ReadOnly Property ByteToRead() As Integer
        Get
            ByteToRead = mintByteToRead
        End Get
    End Property

    ''' <summary>
    ''' Ends the whole application, not just this form.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Read is enabled before the connection dialog opens. A dialog that is closed or fails to
    ''' connect offers Connect again, and Read then ends disabled with it.
    ''' </summary>
    Private Sub ConnectToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConnectToolStripMenuItem.Click
        ConnectToolStripMenuItem.Enabled = False
        DisconnectToolStripMenuItem.Enabled = True
        btnRead1.Enabled = True
        Dim lfrmModbusMain As New frmModbusMain
        ' ShowDialog blocks here until the dialog is hidden or closed. Only after that are the
        ' form and the Read button state restored.
        lfrmModbusMain.ShowDialog()
        ' The dialog ends hidden, not closed, and Mono gives back the windows that a dialog
        ' disabled only when it closes.
        Me.Enabled = True
        btnRead1.Enabled = DisconnectToolStripMenuItem.Enabled
    End Sub

    ''' <summary>
    ''' Closes whichever transport is open, checking serial and TCP separately and showing a message
    ''' for each one it closes. Read is then disabled, and the inputs and list go back to the state
    ''' set on load.
    ''' </summary>
    Private Sub DisconnectToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DisconnectToolStripMenuItem.Click
        DisconnectToolStripMenuItem.Enabled = False
        ConnectToolStripMenuItem.Enabled = True
        If objSerialPort.IsOpen Then
            objSerialPort.Close()
            MessageBox.Show("Serial Port Connection Close", "Serial Port", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        If _LobjTCPPort.Connected Then
            ' The network stream is closed before the TCP client that owns it.
            _LObjNetworkStream.Close()
            _LobjTCPPort.Close()
            MessageBox.Show("TCP Connection Close", "TCP", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        btnRead1.Enabled = False
        txtDeviceAddress.Clear()
        txtDeviceID.Clear()
        txtLength.Clear()
        ' Removes the rows of the last read, so nothing from the old connection stays on screen.
        lvShow.Items.Clear()
        txtDeviceAddress.Text = "3901"
        txtLength.Text = "10"
        txtDeviceID.Text = "1"

    End Sub

    ''' <summary>
    ''' Validates the inputs and builds a read request for the selected point type. It sends the
    ''' request over the transport named by gstrConnectionType, waits for a reply of the expected
    ''' size and turns each data byte into a record of every interpretation, which is then shown in
    ''' the list view. An exception while building, sending or reading is caught and shown as a
    ''' message. A short reply, or a serial reply with a bad CRC, shows its own message and lists
    ''' nothing.
    ''' </summary>
    Private Sub btnRead1_Click(sender As Object, e As EventArgs) Handles btnRead1.Click

        ' The address must be exactly four digits, 0000 to 9999. The device ID and length patterns
        ' only require the first character to be a digit. Any non-numeric remainder is caught
        ' later, when the text is converted to an integer and raises an exception that the branch
        ' shows.
        Dim reg As Regex = New Regex("^([0-9]{4})$")
        Dim Regdeviceid As Regex = New Regex("^[0-9]")
        Dim RegLen As Regex = New Regex("^[0-9]")

        ' The checks run in order and stop at the first failure, so each click shows at most one
        ' validation message.
        If txtDeviceAddress.Text = "" Then
            System.Windows.Forms.MessageBox.Show("Device Address cant be blank", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf reg.IsMatch(txtDeviceAddress.Text) = False Then
            System.Windows.Forms.MessageBox.Show("The Device Address is not in correct format", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf txtDeviceID.Text = "" Then
            System.Windows.Forms.MessageBox.Show("Device ID cant be blank", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf Regdeviceid.IsMatch(txtDeviceID.Text) = False Then
            System.Windows.Forms.MessageBox.Show("The Device ID is not in correct format", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf txtLength.Text = "" Then
            System.Windows.Forms.MessageBox.Show("Length cant be blank", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf RegLen.IsMatch(txtLength.Text) = False Then
            System.Windows.Forms.MessageBox.Show("The Length is not in correct format", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else

            Try
                ' The digit joined in front follows the Modbus reference-number prefixes: 4 for
                ' holding registers, 3 for input registers, 1 for input status and 0 for coils.
                ' Address 3901 as a holding register gives the string 43901 and the integer 43901.
                ' As a coil it gives 03901, which becomes 3901 because the integer conversion
                ' drops the leading zero.
                If cmbModbusPointType.Text = "03 : HOLDING REGISTER" Then
                    Tag1 = "4" & txtDeviceAddress.Text
                    mintMBSFunCode = Modbus.enmMbsFunCode.Read_Holding_Reg
                ElseIf cmbModbusPointType.Text = "04 : INPUT REGISTER" Then
                    Tag1 = "3" & txtDeviceAddress.Text
                    mintMBSFunCode = Modbus.enmMbsFunCode.Read_Input_Reg
                ElseIf cmbModbusPointType.Text = "02 : INPUT STATUS" Then
                    Tag1 = "1" & txtDeviceAddress.Text
                    mintMBSFunCode = Modbus.enmMbsFunCode.Read_Input_Status
                ElseIf cmbModbusPointType.Text = "01 : COIL STATUS" Then
                    Tag1 = "0" & txtDeviceAddress.Text
                    mintMBSFunCode = Modbus.enmMbsFunCode.Read_Coil_Status
                End If

                ' Chooses the transport by the lower-cased connection type. Any other value shows
                ' a warning, and the list view is then rebuilt from the empty record list.
                Select Case gstrConnectionType.ToLower ' Using switch case for Connection type
                    Case "serial"
                        Try
                            'Write the start address and the no of register and to pack it to send over serial port 

                            If Tag1.ToString.Length > 4 Then
                                lintStartAdd = CDbl(Mid(Convert.ToString(Tag1), 2)) - 1
                            Else
                                lintStartAdd = Tag1 - 1
                            End If
                            'initialize variable 
                            'pack tag1, function code, Pay load data register in byte array to send on serial port

                            Deviceid = txtDeviceID.Text 'address
                            ' These text-to-integer conversions raise an exception for text that
                            ' is not a whole number. The Catch of this branch shows it.
                            NofRegister = txtLength.Text
                            ' Each field goes high byte first. For start address 3900, 3900 >> 8 =
                            ' 15 and 3900 Mod 256 = 60. For 10 registers the count bytes are 0 and
                            ' 10. Convert.ToByte overflows for a device ID above 255 or a count
                            ' above 65535.
                            mbytArrPollRepeateRecord(0) = Convert.ToByte(Deviceid) 'Device id 
                            mbytArrPollRepeateRecord(1) = Convert.ToByte(mintMBSFunCode)
                            mbytArrPollRepeateRecord(2) = Convert.ToByte(lintStartAdd >> 8)
                            mbytArrPollRepeateRecord(3) = Convert.ToByte(lintStartAdd Mod 256)
                            mbytArrPollRepeateRecord(4) = Convert.ToByte(NofRegister >> 8)
                            mbytArrPollRepeateRecord(5) = Convert.ToByte(NofRegister Mod 256)
                            ' The CRC is computed over the first six bytes, and bytes 6 and 7 are
                            ' passed to receive it, which completes the eight-byte frame written
                            ' below.
                            mobjCRC.mbus_CalcCRCBytes(mbytArrPollRepeateRecord, 6, mbytArrPollRepeateRecord(6), mbytArrPollRepeateRecord(7))
                            'check Calculation for resource in total no of byte need to read 

                            Select Case mintMBSFunCode
                                Case Modbus.enmMbsFunCode.Read_Holding_Reg, Modbus.enmMbsFunCode.Read_Input_Reg
                                    mintByteToRead = NofRegister * 2 + 5
                                Case Modbus.enmMbsFunCode.Read_Coil_Status, Modbus.enmMbsFunCode.Read_Input_Status
                                    mintByteToRead = Math.Ceiling(NofRegister / 8) + 5
                                Case Else
                                    mintByteToRead = NofRegister * 2 + 5
                            End Select

                            'Clear buffer and send 8 byte data on serial port for poll the device 
                            objSerialPort.DiscardInBuffer()
                            objSerialPort.DiscardOutBuffer()
                            objSerialPort.Write(mbytArrPollRepeateRecord, 0, 8)

                            'reset byte read and totarlread initialize byte array is receive byte from serial port event 
                            intBytesRead = 0 : intTotalRead = 0 : _OBJRXBYTES = Nothing
                            'define Byte array for set byte received size 
                            ReDim _OBJRXBYTES(mintByteToRead - 1)
                            ' ReDim above creates a zero-filled array of exactly the expected
                            ' reply size. If the reply never completes, the check below reports it
                            ' instead of parsing these zeros.
                            lngTickCount = Environment.TickCount 'get current tick count
                            Thread.Sleep(10)
                            ' Waits up to 1000 ms, checking every 200 ms, until the port holds the
                            ' whole reply, then reads it in one call. A negative tick difference,
                            ' which happens when Environment.TickCount wraps past its maximum,
                            ' ends the wait early. A reply that only partly arrives is never read,
                            ' so intBytesRead stays 0 and the check after the loop reports it.
                            While (Environment.TickCount - lngTickCount) < 1000 And intBytesRead < mintByteToRead
                                If (Environment.TickCount - lngTickCount) < 0 Then
                                    Exit While
                                End If
                                'check byte available in serial port if available read serial port and move lot of the data to receive byte from the serail port
                                If objSerialPort.BytesToRead >= mintByteToRead Then
                                    ' The full expected count is requested starting at
                                    ' intBytesRead, which is still 0 here, so the reply lands at
                                    ' the start of the buffer.
                                    intTotalRead = objSerialPort.Read(_OBJRXBYTES, intBytesRead, mintByteToRead)
                                    intBytesRead += intTotalRead
                                    Exit While
                                End If
                                Thread.Sleep(200)
                            End While

                            mBlnParseError = True

                            'process Data in Byte array 
                            Try

                                Dim lbytCRCLow As Byte
                                Dim lbytCRCHigh As Byte
                                ' The CRC is calculated over everything but the last two bytes and
                                ' compared with them below. On a short reply the buffer is still
                                ' all zeros, so the length test is made before the CRC comparison.
                                clsCRC.mbus_CalcCRCBytes(_OBJRXBYTES, _OBJRXBYTES.Length - 2, lbytCRCLow, lbytCRCHigh)
                                ' A reply that did not come in full within the wait, or whose last
                                ' two bytes are not its CRC, is reported and nothing is listed.
                                If intBytesRead < mintByteToRead Then
                                    System.Windows.Forms.MessageBox.Show("No complete reply from the device", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Try
                                ElseIf lbytCRCLow <> _OBJRXBYTES(_OBJRXBYTES.Length - 2) Or lbytCRCHigh <> _OBJRXBYTES(_OBJRXBYTES.Length - 1) Then
                                    System.Windows.Forms.MessageBox.Show("The reply failed its CRC check", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Try
                                End If
                                ' One timestamp is taken per reply, so every row from the same
                                ' reply shows the same time.
                                Dim dt As DateTime = Now
                                ' Scratch arrays, one per byte order, reused on every row. The
                                ' digits in each name give the storage order: digit d at position
                                ' p means element p holds reply byte i + d - 1. BitConverter reads
                                ' the arrays in the machine's byte order, little-endian on common
                                ' hardware, so in 1234 byte i is the least significant.
                                Dim lByte_1234(3) As Byte
                                Dim lByte_2143(3) As Byte
                                Dim lByte_3412(3) As Byte
                                Dim lByte_4321(3) As Byte

                                Dim lByte_12(1) As Byte
                                Dim lByte_21(1) As Byte

                                Dim lByte_12345678(7) As Byte
                                Dim lByte_21436587(7) As Byte
                                Dim lByte_34127856(7) As Byte
                                Dim lByte_43218765(7) As Byte
                                Dim lByte_87654321(7) As Byte
                                Dim lByte_78563412(7) As Byte
                                Dim lByte_65872143(7) As Byte
                                Dim lByte_56781234(7) As Byte

                                'parse data 
                                For i = 3 To _OBJRXBYTES.Length - 3    ' data start after 3 byte in receive ote

                                    ' A new record is created for each byte. Fields that the width
                                    ' tests below do not reach keep whatever values Cls_Mapping
                                    ' starts with.
                                    Dim objCsvRecord = New Cls_Mapping()
                                    ' Column names are appended for every row, in the same order
                                    ' the record's fields are set. They are moved into the header
                                    ' builder only after the first row.
                                    m_SbCSVLinetemp.Append("ID")
                                    m_SbCSVLinetemp.Append(",DateTime")
                                    objCsvRecord.DateAndTime = (dt.ToString("dd-MMM-yyyy HH:mm:ss"))
                                    m_SbCSVLinetemp.Append(",ByteNumber")
                                    objCsvRecord.ByteNumber = i
                                    m_SbCSVLinetemp.Append(",ByteValue")
                                    objCsvRecord.ByteValue = _OBJRXBYTES(i)
                                    If i < _OBJRXBYTES.Length - 3 Then
                                        'parse 16 bit data 
                                        lByte_12(0) = _OBJRXBYTES(i)
                                        lByte_12(1) = _OBJRXBYTES(i + 1)
                                        m_SbCSVLinetemp.Append(",Word12 Direct")
                                        objCsvRecord.Word12Direct = BitConverter.ToUInt16(lByte_12, 0)
                                        lByte_21(0) = _OBJRXBYTES(i + 1)
                                        lByte_21(1) = _OBJRXBYTES(i)
                                        m_SbCSVLinetemp.Append(",Word21")
                                        objCsvRecord.Word21 = BitConverter.ToUInt16(lByte_21, 0)
                                        m_SbCSVLinetemp.Append(",Signed16_12")
                                        objCsvRecord.Signed16_12 = BitConverter.ToInt16(lByte_12, 0)
                                        m_SbCSVLinetemp.Append(",Signed16_21")
                                        objCsvRecord.Signed16_21 = BitConverter.ToInt16(lByte_21, 0)
                                    End If

                                    'parse 32 bit data 
                                    If i < _OBJRXBYTES.Length - 5 Then
                                        ' The same four bytes are read as a Single, an unsigned
                                        ' and a signed 32-bit integer. 1234 keeps reply order, so
                                        ' byte i is least significant, and 4321 reverses it,
                                        ' making byte i most significant. For bytes 00 00 00 01,
                                        ' Long1234 is 0x01000000 = 16777216 and Long4321 is 1.
                                        lByte_1234(0) = _OBJRXBYTES(i)
                                        lByte_1234(1) = _OBJRXBYTES(i + 1)
                                        lByte_1234(2) = _OBJRXBYTES(i + 2)
                                        lByte_1234(3) = _OBJRXBYTES(i + 3)
                                        m_SbCSVLinetemp.Append(",Float1234")
                                        objCsvRecord.Float1234 = BitConverter.ToSingle(lByte_1234, 0)
                                        m_SbCSVLinetemp.Append(",Long1234")
                                        objCsvRecord.Long1234 = BitConverter.ToUInt32(lByte_1234, 0)
                                        m_SbCSVLinetemp.Append(",Signed32_1234")
                                        objCsvRecord.Signed32_1234 = BitConverter.ToInt32(lByte_1234, 0)
                                        ' next value 
                                        lByte_2143(0) = _OBJRXBYTES(i + 1)
                                        lByte_2143(1) = _OBJRXBYTES(i)
                                        lByte_2143(2) = _OBJRXBYTES(i + 3)
                                        lByte_2143(3) = _OBJRXBYTES(i + 2)

                                        m_SbCSVLinetemp.Append(",Float2143")
                                        objCsvRecord.Float2143 = BitConverter.ToSingle(lByte_2143, 0)
                                        m_SbCSVLinetemp.Append(",Long_2143")
                                        objCsvRecord.Long2143 = BitConverter.ToUInt32(lByte_2143, 0)
                                        m_SbCSVLinetemp.Append(",Signed32_2143")
                                        objCsvRecord.Signed32_2143 = BitConverter.ToInt32(lByte_2143, 0)

                                        ' next value 
                                        lByte_3412(0) = _OBJRXBYTES(i + 2)
                                        lByte_3412(1) = _OBJRXBYTES(i + 3)
                                        lByte_3412(2) = _OBJRXBYTES(i)
                                        lByte_3412(3) = _OBJRXBYTES(i + 1)
                                        m_SbCSVLinetemp.Append(",Float_3412")
                                        objCsvRecord.Float3412 = BitConverter.ToSingle(lByte_3412, 0)
                                        m_SbCSVLinetemp.Append(",Long_3412")
                                        objCsvRecord.Long3412 = BitConverter.ToUInt32(lByte_3412, 0)
                                        m_SbCSVLinetemp.Append(",Signed32_3412")
                                        objCsvRecord.Signed32_3412 = BitConverter.ToInt32(lByte_3412, 0)

                                        ' next value 
                                        lByte_4321(0) = _OBJRXBYTES(i + 3)
                                        lByte_4321(1) = _OBJRXBYTES(i + 2)
                                        lByte_4321(2) = _OBJRXBYTES(i + 1)
                                        lByte_4321(3) = _OBJRXBYTES(i)
                                        m_SbCSVLinetemp.Append(",Float_4321")
                                        objCsvRecord.Float4321 = BitConverter.ToSingle(lByte_4321, 0)
                                        m_SbCSVLinetemp.Append(",Long_4321")
                                        objCsvRecord.Long4321 = BitConverter.ToUInt32(lByte_4321, 0)
                                        m_SbCSVLinetemp.Append(",Signed32_4321")
                                        objCsvRecord.Signed32_4321 = BitConverter.ToInt32(lByte_4321, 0)

                                    End If

                                    'parse 64 bit data 
                                    If i < _OBJRXBYTES.Length - 9 Then

                                        ' Eight bytes are read as a Double, a signed and an
                                        ' unsigned 64-bit integer in eight orders, named as for
                                        ' the 32-bit values. For seven zero bytes followed by 01,
                                        ' Signed64_12345678 is 2^56 = 72057594037927936, while
                                        ' Signed64_87654321, which reverses all eight bytes, is 1.
                                        lByte_12345678(0) = _OBJRXBYTES(i)
                                        lByte_12345678(1) = _OBJRXBYTES(i + 1)
                                        lByte_12345678(2) = _OBJRXBYTES(i + 2)
                                        lByte_12345678(3) = _OBJRXBYTES(i + 3)
                                        lByte_12345678(4) = _OBJRXBYTES(i + 4)
                                        lByte_12345678(5) = _OBJRXBYTES(i + 5)
                                        lByte_12345678(6) = _OBJRXBYTES(i + 6)
                                        lByte_12345678(7) = _OBJRXBYTES(i + 7)

                                        m_SbCSVLinetemp.Append(",Double_12345678")
                                        objCsvRecord.Double_12345678 = BitConverter.ToDouble(lByte_12345678, 0)

                                        m_SbCSVLinetemp.Append(",Signed64_12345678")
                                        objCsvRecord.Signed64_12345678 = BitConverter.ToInt64(lByte_12345678, 0)

                                        m_SbCSVLinetemp.Append(",UnSigned64_12345678")
                                        objCsvRecord.UnSigned64_12345678 = BitConverter.ToUInt64(lByte_12345678, 0)

                                        'next value 
                                        lByte_21436587(0) = _OBJRXBYTES(i + 1)
                                        lByte_21436587(1) = _OBJRXBYTES(i)
                                        lByte_21436587(2) = _OBJRXBYTES(i + 3)
                                        lByte_21436587(3) = _OBJRXBYTES(i + 2)
                                        lByte_21436587(4) = _OBJRXBYTES(i + 5)
                                        lByte_21436587(5) = _OBJRXBYTES(i + 4)
                                        lByte_21436587(6) = _OBJRXBYTES(i + 7)
                                        lByte_21436587(7) = _OBJRXBYTES(i + 6)

                                        m_SbCSVLinetemp.Append(",Double_21436587")
                                        objCsvRecord.Double_21436587 = BitConverter.ToDouble(lByte_21436587, 0)

                                        m_SbCSVLinetemp.Append(",Signed64_21436587")
                                        objCsvRecord.Signed64_21436587 = BitConverter.ToInt64(lByte_21436587, 0)

                                        m_SbCSVLinetemp.Append(",UnSigned64_21436587")
                                        objCsvRecord.UnSigned64_21436587 = BitConverter.ToUInt64(lByte_21436587, 0)

                                        'next value 

                                        lByte_34127856(0) = _OBJRXBYTES(i + 2)
                                        lByte_34127856(1) = _OBJRXBYTES(i + 3)
                                        lByte_34127856(2) = _OBJRXBYTES(i)
                                        lByte_34127856(3) = _OBJRXBYTES(i + 1)
                                        lByte_34127856(4) = _OBJRXBYTES(i + 6)
                                        lByte_34127856(5) = _OBJRXBYTES(i + 7)
                                        lByte_34127856(6) = _OBJRXBYTES(i + 4)
                                        lByte_34127856(7) = _OBJRXBYTES(i + 5)

                                        m_SbCSVLinetemp.Append(",Double_34127856")
                                        objCsvRecord.Double_34127856 = BitConverter.ToDouble(lByte_34127856, 0)

                                        m_SbCSVLinetemp.Append(",Signed64_34127856")
                                        objCsvRecord.Signed64_34127856 = BitConverter.ToInt64(lByte_34127856, 0)

                                        m_SbCSVLinetemp.Append(",UnSigned64_34127856")
                                        objCsvRecord.UnSigned64_34127856 = BitConverter.ToUInt64(lByte_34127856, 0)


                                        'next value 
                                        lByte_43218765(0) = _OBJRXBYTES(i + 3)
                                        lByte_43218765(1) = _OBJRXBYTES(i + 2)
                                        lByte_43218765(2) = _OBJRXBYTES(i + 1)
                                        lByte_43218765(3) = _OBJRXBYTES(i)
                                        lByte_43218765(4) = _OBJRXBYTES(i + 7)
                                        lByte_43218765(5) = _OBJRXBYTES(i + 6)
                                        lByte_43218765(6) = _OBJRXBYTES(i + 5)
                                        lByte_43218765(7) = _OBJRXBYTES(i + 4)

                                        m_SbCSVLinetemp.Append(",Double_43218765")
                                        objCsvRecord.Double_43218765 = BitConverter.ToDouble(lByte_43218765, 0)

                                        m_SbCSVLinetemp.Append(",Signed64_43218765")
                                        objCsvRecord.Signed64_43218765 = BitConverter.ToInt64(lByte_43218765, 0)

                                        m_SbCSVLinetemp.Append(",UnSigned64_43218765")
                                        objCsvRecord.UnSigned64_43218765 = BitConverter.ToUInt64(lByte_43218765, 0)

                                        'next value 

                                        lByte_87654321(0) = _OBJRXBYTES(i + 7)
                                        lByte_87654321(1) = _OBJRXBYTES(i + 6)
                                        lByte_87654321(2) = _OBJRXBYTES(i + 5)
                                        lByte_87654321(3) = _OBJRXBYTES(i + 4)
                                        lByte_87654321(4) = _OBJRXBYTES(i + 3)
                                        lByte_87654321(5) = _OBJRXBYTES(i + 2)
                                        lByte_87654321(6) = _OBJRXBYTES(i + 1)
                                        lByte_87654321(7) = _OBJRXBYTES(i)

                                        m_SbCSVLinetemp.Append(",Double_87654321")
                                        objCsvRecord.Double_87654321 = BitConverter.ToDouble(lByte_87654321, 0)

                                        m_SbCSVLinetemp.Append(",Signed64_87654321")
                                        objCsvRecord.Signed64_87654321 = BitConverter.ToInt64(lByte_87654321, 0)

                                        m_SbCSVLinetemp.Append(",UnSigned64_87654321")
                                        objCsvRecord.UnSigned64_87654321 = BitConverter.ToUInt64(lByte_87654321, 0)

                                        'next value 
                                        lByte_78563412(0) = _OBJRXBYTES(i + 6)
                                        lByte_78563412(1) = _OBJRXBYTES(i + 7)
                                        lByte_78563412(2) = _OBJRXBYTES(i + 4)
                                        lByte_78563412(3) = _OBJRXBYTES(i + 5)
                                        lByte_78563412(4) = _OBJRXBYTES(i + 2)
                                        lByte_78563412(5) = _OBJRXBYTES(i + 3)
                                        lByte_78563412(6) = _OBJRXBYTES(i)
                                        lByte_78563412(7) = _OBJRXBYTES(i + 1)

                                        m_SbCSVLinetemp.Append(",Double_78563412")
                                        objCsvRecord.Double_78563412 = BitConverter.ToDouble(lByte_78563412, 0)

                                        m_SbCSVLinetemp.Append(",Signed64_78563412")
                                        objCsvRecord.Signed64_78563412 = BitConverter.ToInt64(lByte_78563412, 0)

                                        m_SbCSVLinetemp.Append(",UnSigned64_78563412")
                                        objCsvRecord.UnSigned64_78563412 = BitConverter.ToUInt64(lByte_78563412, 0)

                                        'next value 

                                        lByte_65872143(0) = _OBJRXBYTES(i + 5)
                                        lByte_65872143(1) = _OBJRXBYTES(i + 4)
                                        lByte_65872143(2) = _OBJRXBYTES(i + 7)
                                        lByte_65872143(3) = _OBJRXBYTES(i + 6)
                                        lByte_65872143(4) = _OBJRXBYTES(i + 1)
                                        lByte_65872143(5) = _OBJRXBYTES(i)
                                        lByte_65872143(6) = _OBJRXBYTES(i + 3)
                                        lByte_65872143(7) = _OBJRXBYTES(i + 2)

                                        m_SbCSVLinetemp.Append(",Double_65872143")
                                        objCsvRecord.Double_65872143 = BitConverter.ToDouble(lByte_65872143, 0)

                                        m_SbCSVLinetemp.Append(",Signed64_65872143")
                                        objCsvRecord.Signed64_65872143 = BitConverter.ToInt64(lByte_65872143, 0)

                                        m_SbCSVLinetemp.Append(",UnSigned64_65872143")
                                        objCsvRecord.UnSigned64_65872143 = BitConverter.ToUInt64(lByte_65872143, 0)

                                        'next value 
                                        lByte_56781234(0) = _OBJRXBYTES(i + 4)
                                        lByte_56781234(1) = _OBJRXBYTES(i + 5)
                                        lByte_56781234(2) = _OBJRXBYTES(i + 6)
                                        lByte_56781234(3) = _OBJRXBYTES(i + 7)
                                        lByte_56781234(4) = _OBJRXBYTES(i)
                                        lByte_56781234(5) = _OBJRXBYTES(i + 1)
                                        lByte_56781234(6) = _OBJRXBYTES(i + 2)
                                        lByte_56781234(7) = _OBJRXBYTES(i + 3)

                                        m_SbCSVLinetemp.Append(",Double_56781234")
                                        objCsvRecord.Double_56781234 = BitConverter.ToDouble(lByte_56781234, 0)

                                        m_SbCSVLinetemp.Append(",Signed64_56781234")
                                        objCsvRecord.Signed64_56781234 = BitConverter.ToInt64(lByte_56781234, 0)

                                        m_SbCSVLinetemp.Append(",UnSigned64_56781234")
                                        objCsvRecord.UnSigned64_56781234 = BitConverter.ToUInt64(lByte_56781234, 0)

                                    End If

                                    ' In the serial branch the value builder only receives a line
                                    ' break per row. The values themselves go only into the
                                    ' record.
                                    m_SbCSVLine1.Append(vbCrLf)
                                    ' After the first row the collected column names are moved
                                    ' into the header builder, and the temporary builder is
                                    ' emptied.
                                    If i = 3 Then
                                        m_SbCSVLineHeader.Append(m_SbCSVLinetemp)
                                        m_SbCSVLinetemp.Clear()
                                    End If
                                    ' The record is added only after every width that fits at this
                                    ' offset has been filled.
                                    m_objList.Add(objCsvRecord)


                                Next

                            Catch ex As Exception
                                ' A failure while parsing ends the loop without a message. Records
                                ' already added stay in the list and are shown.
                                mBlnParseError = True
                            End Try
                        Catch ex As Exception
                            ' Exceptions from building, sending or reading the serial request end
                            ' up here, for example a failed text conversion or an overflow in
                            ' Convert.ToByte. The list view is still rebuilt afterwards.
                            System.Windows.Forms.MessageBox.Show("Error:" & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    Case "tcp"
                        Try

                            ' Same prefix stripping and zero-based adjustment as the serial
                            ' branch, so 43901 gives 3900 here too.
                            Dim lintTCPStartAdd As Integer
                            If Tag1.ToString.Length > 4 Then
                                lintTCPStartAdd = CDbl(Mid(Convert.ToString(Tag1), 2)) - 1
                            Else
                                lintTCPStartAdd = Tag1 - 1
                            End If
                            'initialize variable 

                            mintDeviceAddress = txtDeviceID.Text 'address
                            mintMBSNoRegister = txtLength.Text
                            ' The protocol ID field is 0 for Modbus over TCP.
                            mintProtocolID = 0
                            ' Every two-byte field goes high byte first. With transaction ID 1,
                            ' device 1, a start of 3900 and 10 registers, the frame is 0, 1, 0, 0,
                            ' 0, 6, 1, then the function code, then 15, 60, 0, 10. Convert.ToByte
                            ' overflows for a device ID above 255.
                            mbytArrPollRepeateRecordTCP(0) = Convert.ToByte(lIntTransactionId >> 8)
                            mbytArrPollRepeateRecordTCP(1) = Convert.ToByte(lIntTransactionId Mod 256)
                            mbytArrPollRepeateRecordTCP(2) = Convert.ToByte(mintProtocolID >> 8)
                            mbytArrPollRepeateRecordTCP(3) = Convert.ToByte(mintProtocolID Mod 256)
                            mbytArrPollRepeateRecordTCP(4) = Convert.ToByte(mintDataLength >> 8)
                            mbytArrPollRepeateRecordTCP(5) = Convert.ToByte(mintDataLength Mod 256)
                            mbytArrPollRepeateRecordTCP(6) = Convert.ToByte(mintDeviceAddress)
                            mbytArrPollRepeateRecordTCP(7) = Convert.ToByte(mintMBSFunCode)
                            mbytArrPollRepeateRecordTCP(8) = Convert.ToByte(lintTCPStartAdd >> 8)
                            mbytArrPollRepeateRecordTCP(9) = Convert.ToByte(lintTCPStartAdd Mod 256)
                            mbytArrPollRepeateRecordTCP(10) = Convert.ToByte(mintMBSNoRegister >> 8)
                            mbytArrPollRepeateRecordTCP(11) = Convert.ToByte(mintMBSNoRegister Mod 256)

                            ' The reply is a 7-byte header (transaction, protocol, length, unit
                            ' ID), then the function code, the byte count and two bytes per
                            ' register, with no CRC. For example, 10 registers give 7 + 2 + 20 =
                            ' 29 bytes. Coil and status reads pack eight points per byte, rounded
                            ' up, so 10 points give 7 + 2 + 2 = 11 bytes.
                            mintByteToRead = (mintMBSNoRegister * 2) + 9
                            If mintMBSFunCode = Modbus.enmMbsFunCode.Read_Coil_Status Or mintMBSFunCode = Modbus.enmMbsFunCode.Read_Input_Status Then
                                mintByteToRead = Math.Ceiling(mintMBSNoRegister / 8) + 9
                            End If
                            ' The ID is raised after the frame is built, so this request carries
                            ' the old value and the next request carries the new one.
                            lIntTransactionId += 1
                            If lIntTransactionId > 65535 Then
                                lIntTransactionId = 1
                            End If
                            ' The whole 12-byte frame is written to the stream in one call.
                            _LObjNetworkStream.Write(mbytArrPollRepeateRecordTCP, 0, mbytArrPollRepeateRecordTCP.Length)

                            ' Locals for this read. The tick count hides the field of the same
                            ' name, and intTotalByteRead counts how much of the buffer has been
                            ' filled.
                            Dim lngTickCount As Long = 0
                            Dim intTotalByteRead As Integer = 0
                            Dim intLoopReadByte As Integer = 0

                            ' A zero-filled buffer of exactly the expected reply size. The loop
                            ' below fills it from the front.
                            _OBJRXBYTES = Nothing : ReDim _OBJRXBYTES(mintByteToRead - 1)
                            lngTickCount = Environment.TickCount
                            ' This waits up to 500 ms for the full reply, and no single read
                            ' blocks longer than that.
                            _LObjNetworkStream.ReadTimeout = 500
                            While (Environment.TickCount - lngTickCount) < 500 And intTotalByteRead < mintByteToRead
                                Try
                                    ' Each read asks only for the bytes still missing, after those
                                    ' already in the buffer.
                                    intLoopReadByte = _LObjNetworkStream.Read(_OBJRXBYTES, intTotalByteRead, mintByteToRead - intTotalByteRead)
                                    intTotalByteRead += intLoopReadByte

                                    ' ByteToRead returns mintByteToRead, so this is the same
                                    ' target as the loop condition.
                                    If intTotalByteRead >= ByteToRead Then
                                        Exit While
                                    Else
                                        ' A reply can come in several pieces, so the loop reads on
                                        ' while the socket is connected. A socket that is no longer
                                        ' connected has its stream and socket closed, and the
                                        ' handler is left with nothing parsed.
                                        If Not _LobjTCPPort.Connected Then
                                            Try
                                                _LObjNetworkStream.Close()
                                                _LobjTCPPort.Close()
                                            Catch ex As Exception
                                            End Try
                                            Return
                                        Else
                                            ' A short pause before asking the stream again for the
                                            ' rest of the reply.
                                            Thread.Sleep(30)
                                        End If
                                    End If

                                Catch ex As Exception
                                    ' A failed read, such as a dropped connection, goes to the
                                    ' Catch of this branch, which shows it.
                                    Throw
                                End Try
                            End While


                            mBlnParseError = True

                            'process Data in Byte array 
                            Try
                                ' A reply that did not come in full within the wait is reported and
                                ' nothing is listed.
                                If intTotalByteRead < mintByteToRead Then
                                    System.Windows.Forms.MessageBox.Show("No complete reply from the device", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Try
                                End If
                                ' One timestamp is taken per reply and shared by every row.
                                Dim dt As DateTime = Now
                                Dim lByte_1234(3) As Byte
                                Dim lByte_2143(3) As Byte
                                Dim lByte_3412(3) As Byte
                                Dim lByte_4321(3) As Byte

                                Dim lByte_12(1) As Byte
                                Dim lByte_21(1) As Byte

                                Dim lByte_12345678(7) As Byte
                                Dim lByte_21436587(7) As Byte
                                Dim lByte_34127856(7) As Byte
                                Dim lByte_43218765(7) As Byte
                                Dim lByte_87654321(7) As Byte
                                Dim lByte_78563412(7) As Byte
                                Dim lByte_65872143(7) As Byte
                                Dim lByte_56781234(7) As Byte

                                ' Each value is held in this Double for both the comma-separated
                                ' line and the record.
                                Dim lfloatDouble As Double

                                'parse data 
                                For i = 9 To _OBJRXBYTES.Length - 1    ' data start after 9 byte in receive note

                                    ' A TCP reply has a 9-byte head and no CRC, so its data bytes are
                                    ' 9 to Length - 1. There is a row for each, with 16-,
                                    ' 32- and 64-bit values only where i + 1, i + 3 or i + 7 stay
                                    ' at or below Length - 1. For a 29-byte reply that is i = 9 to
                                    ' 28.
                                    Dim objCsvRecord = New Cls_Mapping()
                                    ' Column names go to the temporary builder and values, each
                                    ' led by a comma, go to m_SbCSVLine1, in the same order. This
                                    ' branch leaves the names in the temporary builder.
                                    m_SbCSVLinetemp.Append("ID")
                                    m_SbCSVLinetemp.Append(",DateTime")
                                    m_SbCSVLine1.Append("," & dt.ToString("dd-MMM-yyyy HH:mm:ss"))
                                    ' The time is formatted to whole seconds and parsed back with
                                    ' CDate, so the record's time carries no milliseconds.
                                    objCsvRecord.DateAndTime = CDate(dt.ToString("dd-MMM-yyyy HH:mm:ss"))
                                    m_SbCSVLinetemp.Append(",ByteNumber")
                                    m_SbCSVLine1.Append("," & i)
                                    objCsvRecord.ByteNumber = i
                                    m_SbCSVLinetemp.Append(",ByteValue")
                                    m_SbCSVLine1.Append("," & _OBJRXBYTES(i))
                                    objCsvRecord.ByteValue = _OBJRXBYTES(i)
                                    If i < _OBJRXBYTES.Length - 1 Then
                                        'parse 16 bit data 
                                        lByte_12(0) = _OBJRXBYTES(i)
                                        lByte_12(1) = _OBJRXBYTES(i + 1)
                                        lfloatDouble = BitConverter.ToUInt16(lByte_12, 0)
                                        m_SbCSVLinetemp.Append(",Word12 Direct")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Word12Direct = lfloatDouble
                                        lByte_21(0) = _OBJRXBYTES(i + 1)
                                        lByte_21(1) = _OBJRXBYTES(i)
                                        lfloatDouble = BitConverter.ToUInt16(lByte_21, 0)
                                        m_SbCSVLinetemp.Append(",Word21")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Word21 = lfloatDouble
                                        lfloatDouble = BitConverter.ToInt16(lByte_12, 0)
                                        m_SbCSVLinetemp.Append(",Signed16_12")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed16_12 = lfloatDouble
                                        lfloatDouble = BitConverter.ToInt16(lByte_21, 0)
                                        m_SbCSVLinetemp.Append(",Signed16_21")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed16_21 = lfloatDouble
                                    End If

                                    'parse 32 bit data 
                                    If i < _OBJRXBYTES.Length - 3 Then
                                        ' 32-bit values go up to i = Length - 4, which is 25 for a
                                        ' 29-byte reply. Bytes 0x3F 0x80 0x00 0x00 in reply order
                                        ' give Float4321 = 1.0, because 4321 stores them reversed
                                        ' and the Single then reads 0x3F800000.
                                        lByte_1234(0) = _OBJRXBYTES(i)
                                        lByte_1234(1) = _OBJRXBYTES(i + 1)
                                        lByte_1234(2) = _OBJRXBYTES(i + 2)
                                        lByte_1234(3) = _OBJRXBYTES(i + 3)
                                        lfloatDouble = BitConverter.ToSingle(lByte_1234, 0)
                                        m_SbCSVLinetemp.Append(",Float1234")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Float1234 = lfloatDouble
                                        lfloatDouble = BitConverter.ToUInt32(lByte_1234, 0)
                                        m_SbCSVLinetemp.Append(",Long1234")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Long1234 = lfloatDouble
                                        lfloatDouble = BitConverter.ToInt32(lByte_1234, 0)
                                        m_SbCSVLinetemp.Append(",Signed32_1234")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed32_1234 = lfloatDouble

                                        ' next value 
                                        lByte_2143(0) = _OBJRXBYTES(i + 1)
                                        lByte_2143(1) = _OBJRXBYTES(i)
                                        lByte_2143(2) = _OBJRXBYTES(i + 3)
                                        lByte_2143(3) = _OBJRXBYTES(i + 2)
                                        lfloatDouble = BitConverter.ToSingle(lByte_2143, 0)
                                        m_SbCSVLinetemp.Append(",Float2143")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Float2143 = lfloatDouble
                                        lfloatDouble = BitConverter.ToUInt32(lByte_2143, 0)
                                        m_SbCSVLinetemp.Append(",Long_2143")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Long2143 = lfloatDouble
                                        lfloatDouble = BitConverter.ToInt32(lByte_2143, 0)
                                        m_SbCSVLinetemp.Append(",Signed32_2143")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed32_2143 = lfloatDouble

                                        ' next value 
                                        lByte_3412(0) = _OBJRXBYTES(i + 2)
                                        lByte_3412(1) = _OBJRXBYTES(i + 3)
                                        lByte_3412(2) = _OBJRXBYTES(i)
                                        lByte_3412(3) = _OBJRXBYTES(i + 1)
                                        lfloatDouble = BitConverter.ToSingle(lByte_3412, 0)
                                        m_SbCSVLinetemp.Append(",Float_3412")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Float3412 = lfloatDouble
                                        lfloatDouble = BitConverter.ToUInt32(lByte_3412, 0)
                                        m_SbCSVLinetemp.Append(",Long_3412")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Long3412 = lfloatDouble
                                        lfloatDouble = BitConverter.ToInt32(lByte_3412, 0)
                                        m_SbCSVLinetemp.Append(",Signed32_3412")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed32_3412 = lfloatDouble

                                        ' next value 
                                        lByte_4321(0) = _OBJRXBYTES(i + 3)
                                        lByte_4321(1) = _OBJRXBYTES(i + 2)
                                        lByte_4321(2) = _OBJRXBYTES(i + 1)
                                        lByte_4321(3) = _OBJRXBYTES(i)
                                        lfloatDouble = BitConverter.ToSingle(lByte_4321, 0)
                                        m_SbCSVLinetemp.Append(",Float_4321")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Float4321 = lfloatDouble
                                        lfloatDouble = BitConverter.ToUInt32(lByte_4321, 0)
                                        m_SbCSVLinetemp.Append(",Long_4321")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Long4321 = lfloatDouble
                                        lfloatDouble = BitConverter.ToInt32(lByte_4321, 0)
                                        m_SbCSVLinetemp.Append(",Signed32_4321")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed32_4321 = lfloatDouble
                                    End If

                                    'parse 64 bit data 
                                    If i < _OBJRXBYTES.Length - 7 Then

                                        ' 64-bit values go up to i = Length - 8, which is 21 for a
                                        ' 29-byte reply. Byte 0x3F, then 0xF0, then six zero bytes
                                        ' give Double_87654321 = 1.0, because the full reversal
                                        ' stores 0x3FF0000000000000.
                                        lByte_12345678(0) = _OBJRXBYTES(i)
                                        lByte_12345678(1) = _OBJRXBYTES(i + 1)
                                        lByte_12345678(2) = _OBJRXBYTES(i + 2)
                                        lByte_12345678(3) = _OBJRXBYTES(i + 3)
                                        lByte_12345678(4) = _OBJRXBYTES(i + 4)
                                        lByte_12345678(5) = _OBJRXBYTES(i + 5)
                                        lByte_12345678(6) = _OBJRXBYTES(i + 6)
                                        lByte_12345678(7) = _OBJRXBYTES(i + 7)

                                        lfloatDouble = BitConverter.ToDouble(lByte_12345678, 0)
                                        m_SbCSVLinetemp.Append(",Double_12345678")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Double_12345678 = lfloatDouble

                                        lfloatDouble = BitConverter.ToInt64(lByte_12345678, 0)
                                        m_SbCSVLinetemp.Append(",Signed64_12345678")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed64_12345678 = lfloatDouble

                                        lfloatDouble = BitConverter.ToUInt64(lByte_12345678, 0)
                                        m_SbCSVLinetemp.Append(",UnSigned64_12345678")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.UnSigned64_12345678 = lfloatDouble

                                        'next value 
                                        lByte_21436587(0) = _OBJRXBYTES(i + 1)
                                        lByte_21436587(1) = _OBJRXBYTES(i)
                                        lByte_21436587(2) = _OBJRXBYTES(i + 3)
                                        lByte_21436587(3) = _OBJRXBYTES(i + 2)
                                        lByte_21436587(4) = _OBJRXBYTES(i + 5)
                                        lByte_21436587(5) = _OBJRXBYTES(i + 4)
                                        lByte_21436587(6) = _OBJRXBYTES(i + 7)
                                        lByte_21436587(7) = _OBJRXBYTES(i + 6)

                                        lfloatDouble = BitConverter.ToDouble(lByte_21436587, 0)
                                        m_SbCSVLinetemp.Append(",Double_21436587")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Double_21436587 = lfloatDouble

                                        lfloatDouble = BitConverter.ToInt64(lByte_21436587, 0)
                                        m_SbCSVLinetemp.Append(",Signed64_21436587")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed64_21436587 = lfloatDouble

                                        lfloatDouble = BitConverter.ToUInt64(lByte_21436587, 0)
                                        m_SbCSVLinetemp.Append(",UnSigned64_21436587")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.UnSigned64_21436587 = lfloatDouble

                                        'next value 

                                        lByte_34127856(0) = _OBJRXBYTES(i + 2)
                                        lByte_34127856(1) = _OBJRXBYTES(i + 3)
                                        lByte_34127856(2) = _OBJRXBYTES(i)
                                        lByte_34127856(3) = _OBJRXBYTES(i + 1)
                                        lByte_34127856(4) = _OBJRXBYTES(i + 6)
                                        lByte_34127856(5) = _OBJRXBYTES(i + 7)
                                        lByte_34127856(6) = _OBJRXBYTES(i + 4)
                                        lByte_34127856(7) = _OBJRXBYTES(i + 5)

                                        lfloatDouble = BitConverter.ToDouble(lByte_34127856, 0)
                                        m_SbCSVLinetemp.Append(",Double_34127856")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Double_34127856 = lfloatDouble

                                        lfloatDouble = BitConverter.ToInt64(lByte_34127856, 0)
                                        m_SbCSVLinetemp.Append(",Signed64_34127856")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed64_34127856 = lfloatDouble

                                        lfloatDouble = BitConverter.ToUInt64(lByte_34127856, 0)
                                        m_SbCSVLinetemp.Append(",UnSigned64_34127856")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.UnSigned64_34127856 = lfloatDouble


                                        'next value 
                                        lByte_43218765(0) = _OBJRXBYTES(i + 3)
                                        lByte_43218765(1) = _OBJRXBYTES(i + 2)
                                        lByte_43218765(2) = _OBJRXBYTES(i + 1)
                                        lByte_43218765(3) = _OBJRXBYTES(i)
                                        lByte_43218765(4) = _OBJRXBYTES(i + 7)
                                        lByte_43218765(5) = _OBJRXBYTES(i + 6)
                                        lByte_43218765(6) = _OBJRXBYTES(i + 5)
                                        lByte_43218765(7) = _OBJRXBYTES(i + 4)

                                        lfloatDouble = BitConverter.ToDouble(lByte_43218765, 0)
                                        m_SbCSVLinetemp.Append(",Double_43218765")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Double_43218765 = lfloatDouble

                                        lfloatDouble = BitConverter.ToInt64(lByte_43218765, 0)
                                        m_SbCSVLinetemp.Append(",Signed64_43218765")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed64_43218765 = lfloatDouble

                                        lfloatDouble = BitConverter.ToUInt64(lByte_43218765, 0)
                                        m_SbCSVLinetemp.Append(",UnSigned64_43218765")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.UnSigned64_43218765 = lfloatDouble

                                        'next value 

                                        lByte_87654321(0) = _OBJRXBYTES(i + 7)
                                        lByte_87654321(1) = _OBJRXBYTES(i + 6)
                                        lByte_87654321(2) = _OBJRXBYTES(i + 5)
                                        lByte_87654321(3) = _OBJRXBYTES(i + 4)
                                        lByte_87654321(4) = _OBJRXBYTES(i + 3)
                                        lByte_87654321(5) = _OBJRXBYTES(i + 2)
                                        lByte_87654321(6) = _OBJRXBYTES(i + 1)
                                        lByte_87654321(7) = _OBJRXBYTES(i)

                                        lfloatDouble = BitConverter.ToDouble(lByte_87654321, 0)
                                        m_SbCSVLinetemp.Append(",Double_87654321")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Double_87654321 = lfloatDouble

                                        lfloatDouble = BitConverter.ToInt64(lByte_87654321, 0)
                                        m_SbCSVLinetemp.Append(",Signed64_87654321")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed64_87654321 = lfloatDouble

                                        lfloatDouble = BitConverter.ToUInt64(lByte_87654321, 0)
                                        m_SbCSVLinetemp.Append(",UnSigned64_87654321")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.UnSigned64_87654321 = lfloatDouble


                                        'nextvalue 
                                        lByte_78563412(0) = _OBJRXBYTES(i + 6)
                                        lByte_78563412(1) = _OBJRXBYTES(i + 7)
                                        lByte_78563412(2) = _OBJRXBYTES(i + 4)
                                        lByte_78563412(3) = _OBJRXBYTES(i + 5)
                                        lByte_78563412(4) = _OBJRXBYTES(i + 2)
                                        lByte_78563412(5) = _OBJRXBYTES(i + 3)
                                        lByte_78563412(6) = _OBJRXBYTES(i)
                                        lByte_78563412(7) = _OBJRXBYTES(i + 1)

                                        lfloatDouble = BitConverter.ToDouble(lByte_78563412, 0)
                                        m_SbCSVLinetemp.Append(",Double_78563412")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Double_78563412 = lfloatDouble

                                        lfloatDouble = BitConverter.ToInt64(lByte_78563412, 0)
                                        m_SbCSVLinetemp.Append(",Signed64_78563412")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed64_78563412 = lfloatDouble

                                        lfloatDouble = BitConverter.ToUInt64(lByte_78563412, 0)
                                        m_SbCSVLinetemp.Append(",UnSigned64_78563412")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.UnSigned64_78563412 = lfloatDouble

                                        'nextvalue 
                                        lByte_65872143(0) = _OBJRXBYTES(i + 5)
                                        lByte_65872143(1) = _OBJRXBYTES(i + 4)
                                        lByte_65872143(2) = _OBJRXBYTES(i + 7)
                                        lByte_65872143(3) = _OBJRXBYTES(i + 6)
                                        lByte_65872143(4) = _OBJRXBYTES(i + 1)
                                        lByte_65872143(5) = _OBJRXBYTES(i)
                                        lByte_65872143(6) = _OBJRXBYTES(i + 3)
                                        lByte_65872143(7) = _OBJRXBYTES(i + 2)

                                        lfloatDouble = BitConverter.ToDouble(lByte_65872143, 0)
                                        m_SbCSVLinetemp.Append(",Double_65872143")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Double_65872143 = lfloatDouble

                                        lfloatDouble = BitConverter.ToInt64(lByte_65872143, 0)
                                        m_SbCSVLinetemp.Append(",Signed64_65872143")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed64_65872143 = lfloatDouble

                                        lfloatDouble = BitConverter.ToUInt64(lByte_65872143, 0)
                                        m_SbCSVLinetemp.Append(",UnSigned64_65872143")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.UnSigned64_65872143 = lfloatDouble

                                        'nextvalue 
                                        lByte_56781234(0) = _OBJRXBYTES(i + 4)
                                        lByte_56781234(1) = _OBJRXBYTES(i + 5)
                                        lByte_56781234(2) = _OBJRXBYTES(i + 6)
                                        lByte_56781234(3) = _OBJRXBYTES(i + 7)
                                        lByte_56781234(4) = _OBJRXBYTES(i)
                                        lByte_56781234(5) = _OBJRXBYTES(i + 1)
                                        lByte_56781234(6) = _OBJRXBYTES(i + 2)
                                        lByte_56781234(7) = _OBJRXBYTES(i + 3)

                                        lfloatDouble = BitConverter.ToDouble(lByte_56781234, 0)
                                        m_SbCSVLinetemp.Append(",Double_56781234")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Double_56781234 = lfloatDouble

                                        lfloatDouble = BitConverter.ToInt64(lByte_56781234, 0)
                                        m_SbCSVLinetemp.Append(",Signed64_56781234")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.Signed64_56781234 = lfloatDouble

                                        lfloatDouble = BitConverter.ToUInt64(lByte_56781234, 0)
                                        m_SbCSVLinetemp.Append(",UnSigned64_56781234")
                                        m_SbCSVLine1.Append("," & lfloatDouble)
                                        objCsvRecord.UnSigned64_56781234 = lfloatDouble
                                    End If
                                    ' Each data byte from index 9 onward yields one record, so a
                                    ' 29-byte reply gives 20 rows.
                                    m_objList.Add(objCsvRecord)
                                Next


                            Catch ex As Exception
                                ' A failure while parsing is swallowed here without a message.
                                ' Records added before it remain and are shown.
                                mBlnParseError = True
                            End Try
                        Catch ex As Exception
                            ' Failures while building, sending or reading the TCP request show
                            ' their message here, including those rethrown from the read loop.
                            System.Windows.Forms.MessageBox.Show("Error:" & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    Case Else
                        System.Windows.Forms.MessageBox.Show("Invalid Connection Type", "Invalid Connection", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                End Select
                ' Rebuilds the list view from this read's records. The view is cleared first, and
                ' each record becomes a row whose first column is a counter starting at 1.
                Try
                    lvShow.Items.Clear()
                    Dim c As Integer = 1
                    For Each res As Cls_Mapping In m_objList
                        Dim lviItem As ListViewItem = lvShow.Items.Add(c)
                        c += 1
                        ' The order of the sub-items decides which column each value lands in. It
                        ' groups the values by type (words, signed 16, Single, signed 32, unsigned
                        ' 32, Double, signed 64, unsigned 64) rather than following the order in
                        ' which the parsers fill them.
                        lviItem.SubItems.Add(res.DateAndTime)
                        lviItem.SubItems.Add(res.ByteNumber)
                        lviItem.SubItems.Add(res.ByteValue)
                        lviItem.SubItems.Add(res.Word12Direct)
                        lviItem.SubItems.Add(res.Word21)
                        lviItem.SubItems.Add(res.Signed16_12)
                        lviItem.SubItems.Add(res.Signed16_21)
                        lviItem.SubItems.Add(res.Float1234)
                        lviItem.SubItems.Add(res.Float2143)
                        lviItem.SubItems.Add(res.Float3412)
                        lviItem.SubItems.Add(res.Float4321)
                        lviItem.SubItems.Add(res.Signed32_1234)
                        lviItem.SubItems.Add(res.Signed32_2143)
                        lviItem.SubItems.Add(res.Signed32_3412)
                        lviItem.SubItems.Add(res.Signed32_4321)
                        lviItem.SubItems.Add(res.Long1234)
                        lviItem.SubItems.Add(res.Long2143)
                        lviItem.SubItems.Add(res.Long3412)
                        lviItem.SubItems.Add(res.Long4321)
                        lviItem.SubItems.Add(res.Double_12345678)
                        lviItem.SubItems.Add(res.Double_21436587)
                        lviItem.SubItems.Add(res.Double_34127856)
                        lviItem.SubItems.Add(res.Double_43218765)
                        lviItem.SubItems.Add(res.Double_87654321)
                        lviItem.SubItems.Add(res.Double_78563412)
                        lviItem.SubItems.Add(res.Double_65872143)
                        lviItem.SubItems.Add(res.Double_56781234)
                        lviItem.SubItems.Add(res.Signed64_12345678)
                        lviItem.SubItems.Add(res.Signed64_21436587)
                        lviItem.SubItems.Add(res.Signed64_34127856)
                        lviItem.SubItems.Add(res.Signed64_43218765)
                        lviItem.SubItems.Add(res.Signed64_87654321)
                        lviItem.SubItems.Add(res.Signed64_78563412)
                        lviItem.SubItems.Add(res.Signed64_65872143)
                        lviItem.SubItems.Add(res.Signed64_56781234)
                        lviItem.SubItems.Add(res.UnSigned64_12345678)
                        lviItem.SubItems.Add(res.UnSigned64_21436587)
                        lviItem.SubItems.Add(res.UnSigned64_34127856)
                        lviItem.SubItems.Add(res.UnSigned64_43218765)
                        lviItem.SubItems.Add(res.UnSigned64_87654321)
                        lviItem.SubItems.Add(res.UnSigned64_78563412)
                        lviItem.SubItems.Add(res.UnSigned64_65872143)
                        lviItem.SubItems.Add(res.UnSigned64_56781234)
                        ' Column widths are refitted to the headers after each row is added.
                        lvShow.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

                    Next
                Catch ex As Exception
                    MessageBox.Show("Error:" & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                End Try

                lvShow.EndUpdate()
                lvShow.Refresh()
                ' Emptying the record list here keeps the next read from listing this reply's rows
                ' again.
                m_objList.Clear()
                ' Processes pending window messages before the handler returns.
                Application.DoEvents()
            Catch ex As Exception
                ' Catches any exception not handled inside the transport branches or the display
                ' loop and shows its message.
                System.Windows.Forms.MessageBox.Show("Error:" & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

End Class
