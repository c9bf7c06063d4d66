Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports Communication.TCP
Imports ModbusMappingUtilityInVB
Imports ModbusMappingUtilityInVB.My
Imports Xunit

''' <summary>
''' The program's jobs through its forms, joined as the program joins them: the main window is
''' My.Forms' default instance and the connection dialog opens from its menu. Reads run against the
''' device stand-in (stubs/devices). Each modal window that an action opens, the dialog or a
''' message, goes to an answer given beforehand, from a timer of the same thread.
''' </summary>
Public Class MappingUtilityTests
    Implements IDisposable

    ' Sub-items of a listed row.
    Private Const ByteNumber As Integer = 2
    Private Const ByteValue As Integer = 3
    Private Const Word21 As Integer = 5
    Private Const Long4321 As Integer = 19

    Private ReadOnly main As frmModbusSub = MyProject.Forms.frmModbusSub
    Private ReadOnly messages As New List(Of String)
    Private ReadOnly handled As New HashSet(Of Form)
    Private ReadOnly answers As New Queue(Of Action(Of Form))
    Private watcher As Timer

    Public Sub New()
        Watch()
        main.Show()
    End Sub

    ''' <summary>
    ''' Puts the connection back as the program starts with it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        watcher.Dispose()
        objSerialPort.Close()
        _LobjTCPPort.Close()
        _LobjTCPPort = New TcpClient
        main.Close()
    End Sub

    ''' <summary>
    ''' Gives each modal window that opens, newest first, to the next answer; a window that no
    ''' answer waits for is dismissed, so that a test fails on what it finds instead of waiting.
    ''' </summary>
    Private Sub Watch()
        Dim timer As New Timer With {.Interval = 50}
        watcher = timer
        AddHandler timer.Tick,
            Sub()
                Dim window = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not handled.Contains(f))
                If window Is Nothing Then Return
                timer.Dispose()
                handled.Add(window)
                Watch()
                If answers.Count = 0 Then Dismiss(window) Else answers.Dequeue()(window)
            End Sub
        timer.Start()
    End Sub

    Private Sub Answer(ParamArray handlers() As Action(Of Form))
        For Each handler In handlers
            answers.Enqueue(handler)
        Next
    End Sub

    ''' <summary>
    ''' Notes the text of a message box (Mono's keeps it in msgbox_text) and closes it.
    ''' </summary>
    Private Sub Dismiss(box As Form)
        Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        messages.Add(If(text Is Nothing, box.Text, CStr(text.GetValue(box))).Trim())
        box.Close()
    End Sub

    ''' <summary>
    ''' Connection > Connect; in the dialog the connection type, the device's port, for TCP its
    ''' address and port, and Connect; the message that answers is dismissed.
    ''' </summary>
    Private Sub Connect(connectionType As String, Optional port As String = "502")
        Answer(Sub(window)
                   Dim dialog = DirectCast(window, frmModbusMain)
                   dialog.cmbConnectionType.SelectedItem = connectionType
                   dialog.cmbSelectPort.SelectedItem = "/dev/ttyUSB0"
                   If connectionType = "TCP" Then
                       dialog.txtIPAddress.Text = "127.0.0.1"
                       dialog.txtServicePort.Text = port
                   End If
                   dialog.btnConnect.PerformClick()
                   ' A refused connect leaves the dialog open; the test then fails instead of waiting.
                   dialog.Hide()
               End Sub, AddressOf Dismiss)
        main.ConnectToolStripMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' Writes on the device stand-in, over a connection of the test's own.
    ''' </summary>
    Private Sub WriteOnDevice(write As Action(Of TCPModbus, TcpClient))
        Dim modbus As New TCPModbus
        Dim client As New TcpClient
        Assert.True(modbus.OpenTCPPort(client, "127.0.0.1", 502))
        write(modbus, client)
        modbus.CloseTCPPort(client)
    End Sub

    ''' <summary>
    ''' A device of the test's own on a free port of this machine: it takes one request, hands the
    ''' connection to serve, then closes it. Returns the port.
    ''' </summary>
    Private Function DeviceOnAFreePort(serve As Action(Of TcpClient)) As String
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Task.Run(Sub()
                     Using client = listener.AcceptTcpClient()
                         client.GetStream().Read(New Byte(11) {}, 0, 12)
                         serve(client)
                     End Using
                     listener.Stop()
                 End Sub)
        Return DirectCast(listener.LocalEndpoint, IPEndPoint).Port.ToString()
    End Function

    Private Function Read(pointType As String) As ListViewItem()
        main.cmbModbusPointType.Text = pointType
        main.btnRead1.PerformClick()
        Return main.lvShow.Items.Cast(Of ListViewItem)().ToArray()
    End Function

    <Fact>
    Public Sub SerialReadListsEachDataByteInEveryByteOrderThenDisconnects()
        WriteOnDevice(Sub(modbus, client) modbus.WriteMultipleRegister(client, 1, 1, 43901, 2, 4, New UShort() {&H1234, &H5678}, 1000))
        Connect("Serial")

        Dim rows = Read("03 : HOLDING REGISTER")

        ' An RTU reply to 10 registers holds 20 data bytes, bytes 3 to 22.
        Assert.Equal(Enumerable.Range(3, 20).Select(Function(i) i.ToString()), rows.Select(Function(row) row.SubItems(ByteNumber).Text))
        Assert.Equal("4660", rows(0).SubItems(Word21).Text)
        Assert.Equal("305419896", rows(0).SubItems(Long4321).Text)

        Answer(AddressOf Dismiss)
        main.DisconnectToolStripMenuItem.PerformClick()
        Assert.Equal({"Serial Port Connection Open", "Serial Port Connection Close"}, messages)
        Assert.False(objSerialPort.IsOpen)
    End Sub

    <Fact>
    Public Sub SerialReadReportsAnIncompleteReply()
        Connect("Serial")
        ' The device has no register past 9999, so it answers with a short exception reply.
        main.txtDeviceAddress.Text = "9999"

        Assert.Empty(Read("03 : HOLDING REGISTER"))
        Assert.Equal({"Serial Port Connection Open", "No complete reply from the device"}, messages)
    End Sub

    <Fact>
    Public Sub TcpReadListsEachDataByteInEveryByteOrder()
        WriteOnDevice(Sub(modbus, client) modbus.WriteMultipleRegister(client, 1, 1, 43901, 10, 20, New UShort() {&H1234, &H5678, 0, 0, 0, 0, 0, 0, 0, &HABCD}, 1000))
        Connect("TCP")

        Dim rows = Read("03 : HOLDING REGISTER")

        ' A TCP reply to 10 registers has a 9-byte head and no CRC: data bytes 9 to 28.
        Assert.Equal(Enumerable.Range(9, 20).Select(Function(i) i.ToString()), rows.Select(Function(row) row.SubItems(ByteNumber).Text))
        Assert.Equal("4660", rows(0).SubItems(Word21).Text)
        Assert.Equal("305419896", rows(0).SubItems(Long4321).Text)
        Assert.Equal("43981", rows(18).SubItems(Word21).Text)
    End Sub

    <Fact>
    Public Sub TcpReadJoinsAReplyThatComesInPieces()
        ' One register, 0x1234: the head of the reply comes first, its data a moment later.
        Dim port = DeviceOnAFreePort(Sub(client)
                                         client.GetStream().Write(New Byte() {0, 1, 0, 0, 0, 5, 1, 3, 2}, 0, 9)
                                         System.Threading.Thread.Sleep(100)
                                         client.GetStream().Write(New Byte() {&H12, &H34}, 0, 2)
                                     End Sub)
        Connect("TCP", port)
        main.txtLength.Text = "1"

        Dim rows = Read("03 : HOLDING REGISTER")

        Assert.Equal({"TCP Connection Open"}, messages)
        Assert.Equal({"18", "52"}, rows.Select(Function(row) row.SubItems(ByteValue).Text))
    End Sub

    <Fact>
    Public Sub TcpReadReportsAConnectionThatEndsWithoutAReply()
        ' The first device closes the connection without an answer, the second resets it.
        Dim closes As Action(Of TcpClient) = Sub(client) client.Close()
        Dim resets As Action(Of TcpClient) = Sub(client)
                                                 client.LingerState = New LingerOption(True, 0)
                                                 client.Client.Close()
                                             End Sub
        For Each device In {closes, resets}
            Connect("TCP", DeviceOnAFreePort(device))
            Assert.Empty(Read("03 : HOLDING REGISTER"))
            Answer(AddressOf Dismiss)
            main.DisconnectToolStripMenuItem.PerformClick()
        Next

        Assert.Equal("No complete reply from the device", messages(1))
        Assert.StartsWith("Error:", messages(4))
    End Sub

    <Fact>
    Public Sub TcpCoilReadListsTheCoilBytes()
        WriteOnDevice(Sub(modbus, client) modbus.WriteMultipleCoils(client, 1, 1, 3901, 10, 2, {True, False, True, False, False, False, False, False, False, True}, 1000))
        Connect("TCP")

        ' Ten coils pack into two bytes.
        Assert.Equal({"5", "2"}, Read("01 : COIL STATUS").Select(Function(row) row.SubItems(ByteValue).Text))
    End Sub

    <Fact>
    Public Sub TcpConnectsAgainAfterADisconnect()
        Connect("TCP")
        Answer(AddressOf Dismiss)
        main.DisconnectToolStripMenuItem.PerformClick()
        Assert.Equal("3901", main.txtDeviceAddress.Text)
        Assert.False(main.btnRead1.Enabled)

        Connect("TCP")

        Assert.Equal({"TCP Connection Open", "TCP Connection Close", "TCP Connection Open"}, messages)
        Assert.True(_LobjTCPPort.Connected)
    End Sub

    <Fact>
    Public Sub ConnectionDialogChecksTheAddressAndPort()
        Answer(Sub(window)
                   Dim dialog = DirectCast(window, frmModbusMain)
                   dialog.cmbConnectionType.SelectedItem = "TCP"
                   For Each entry In {({"", "502"}), ({"127.0.0.300", "502"}), ({"127.0.0.1", ""}), ({"127.0.0.1", "502000"})}
                       dialog.txtIPAddress.Text = entry(0)
                       dialog.txtServicePort.Text = entry(1)
                       dialog.btnConnect.PerformClick()
                   Next
                   dialog.btnClose.PerformClick()
               End Sub, AddressOf Dismiss, AddressOf Dismiss, AddressOf Dismiss, AddressOf Dismiss)
        main.ConnectToolStripMenuItem.PerformClick()

        Assert.Equal({"IP address cant be blank", "The IP address is not in correct format", "Port cant be blank", "The Port is not in correct format"}, messages)
        Assert.True(main.ConnectToolStripMenuItem.Enabled)
        Assert.False(_LobjTCPPort.Connected)
    End Sub

    <Fact>
    Public Sub ReadChecksTheAddressDeviceIdAndLength()
        Connect("TCP")
        Answer(AddressOf Dismiss, AddressOf Dismiss, AddressOf Dismiss, AddressOf Dismiss, AddressOf Dismiss, AddressOf Dismiss)

        For Each entry In {({"", "1", "10"}), ({"39011", "1", "10"}), ({"3901", "", "10"}), ({"3901", "x", "10"}), ({"3901", "1", ""}), ({"3901", "1", "x"})}
            main.txtDeviceAddress.Text = entry(0)
            main.txtDeviceID.Text = entry(1)
            main.txtLength.Text = entry(2)
            main.btnRead1.PerformClick()
        Next

        Assert.Equal({"TCP Connection Open", "Device Address cant be blank", "The Device Address is not in correct format", "Device ID cant be blank",
                      "The Device ID is not in correct format", "Length cant be blank", "The Length is not in correct format"}, messages)
    End Sub

End Class
