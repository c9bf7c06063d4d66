' A connection dialog for a Modbus utility that lets the user pick serial or TCP settings, checks
' the TCP address and port, and then opens or closes the chosen link. The connection type combo
' box controls which settings group is enabled. The connect handler configures and opens
' objSerialPort, or builds a new _LobjTCPPort client and keeps its stream in _LObjNetworkStream.
' Closing the dialog or failing to connect re-enables the Connect menu item on frmModbusSub and
' disables Disconnect there.
Imports System
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading.Thread
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Public Class frmModbusMain
#Region "Variable Declaration"

    Dim intBytesRead As Integer = 0
    Dim intTotalRead As Integer = 0
    Dim InputByte As Byte()
    Dim lngTickCount As Long
    'poll vbl
    Dim Tag1 As Integer
    Dim mintMBSFunCode As Integer
    Dim mintMBSStartAdd As Integer
    Dim lintStartAdd As Integer
    Dim Deviceid As Integer
    Dim NofRegister As Integer
    Dim mbytArrPollRepeateRecord(7) As Byte
    Dim mobjCRC As New Communication.CRC
    Dim mintByteToRead As Integer
    Dim mBlnParseError As Boolean
    Dim _OBJRXBYTES() As Byte
    Dim clsCRC As New Communication.CRC
    Dim m_SbCSVLine As New System.Text.StringBuilder
    Dim m_SbCSVLine2 As New System.Text.StringBuilder
    Dim m_SbCSVLinetemp As New System.Text.StringBuilder
    Dim m_SbCSVLine1 As New System.Text.StringBuilder
    Dim m_SbCSVLineHeader As New System.Text.StringBuilder
    Dim objModbus As New Communication.Serial.Modbus
    Public m_intPortNo As Integer
    Public m_strIPAddress As String
#End Region

#Region "Local Procedures"

    ''' <summary>
    ''' Each system port name is added to the port list, and the shown text ends on the first entry.
    ''' With no ports the loop body never runs, so Items(0) is not read. The fixed indexes below
    ''' pick defaults by the order of the designer lists, which must hold at least seven baud rates,
    ''' two data bits, two parities and one stop bits entry.
    ''' </summary>
    Private Sub frmConnection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'get all port name available in system
        For Each sp As String In SerialPort.GetPortNames()
            cmbSelectPort.Items.Add(sp)
            cmbSelectPort.Text = sp
            cmbSelectPort.Text = cmbSelectPort.Items(0).ToString
        Next
        grbSerialConnection.Enabled = False
        grbTCP.Enabled = False
        cmbConnectionType.Text = cmbConnectionType.Items(0).ToString
        cmbBaudRate.Text = cmbBaudRate.Items(6).ToString
        cmbDataBits.Text = cmbDataBits.Items(1).ToString
        cmbParity.Text = cmbParity.Items(1).ToString
        cmbStopBits.Text = cmbStopBits.Items(0).ToString
    End Sub


    Private Sub cmbConnectionType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbConnectionType.SelectedIndexChanged
        ' Index 0 is serial and index 1 is TCP. Index 2 disables both groups, and any other index
        ' leaves them as they were.
        If (cmbConnectionType.SelectedIndex = 0) Then
            grbSerialConnection.Enabled = True
            grbTCP.Enabled = False
        ElseIf (cmbConnectionType.SelectedIndex = 1) Then
            grbSerialConnection.Enabled = False
            grbTCP.Enabled = True
        ElseIf (cmbConnectionType.SelectedIndex = 2) Then
            grbSerialConnection.Enabled = False
            grbTCP.Enabled = False
        End If
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        Dim regexIPAddress As New Regex("^(?:(?:25[0-5]|2[0-4]\d|[01]\d\d|\d?\d)(?(?=\.?\d)\.)){4}$")
        ' The port takes one to five digits, so "80", "502" and "5020" all pass.
        Dim regexPort As New Regex("^([0-9]{1,5})$")
        ' These checks run for a TCP connect only; a serial connect leaves the IP address and
        ' port blank.
        If cmbConnectionType.SelectedIndex = 1 AndAlso txtIPAddress.Text = "" Then
            MessageBox.Show("IP address cant be blank", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf cmbConnectionType.SelectedIndex = 1 AndAlso Not regexIPAddress.IsMatch(txtIPAddress.Text) Then
            MessageBox.Show("The IP address is not in correct format", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf cmbConnectionType.SelectedIndex = 1 AndAlso txtServicePort.Text = "" Then
            MessageBox.Show("Port cant be blank", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf cmbConnectionType.SelectedIndex = 1 AndAlso Not regexPort.IsMatch(txtServicePort.Text) Then
            MessageBox.Show("The Port is not in correct format", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            Try
                ' The type is recorded before any open is tried, so it is set even when the
                ' connection then fails.
                gstrConnectionType = cmbConnectionType.SelectedItem
                If cmbConnectionType.SelectedIndex = 0 Then
                    btnConnect.Enabled = False
                    btnClose.Enabled = True
                    ' These SelectedItem values are converted implicitly. If the conversion fails,
                    ' or nothing is selected, the outer Catch reports it and the form still hides.
                    objSerialPort.PortName = cmbSelectPort.SelectedItem

                    objSerialPort.BaudRate = cmbBaudRate.SelectedItem
                    objSerialPort.DataBits = cmbDataBits.SelectedItem

                    Dim p As String
                    p = cmbParity.SelectedItem
                    ' Any other parity text leaves the port's current parity unchanged.
                    If (p = "Odd") Then
                        objSerialPort.Parity = Parity.Odd
                    ElseIf (p = "Even") Then
                        objSerialPort.Parity = Parity.Even
                    ElseIf (p = "None") Then
                        objSerialPort.Parity = Parity.None
                    End If
                    objSerialPort.StopBits = cmbStopBits.SelectedItem

                    Try
                        ' The same button toggles the port. A second click while it is open closes
                        ' it instead of reopening it.
                        If Not (objSerialPort.IsOpen()) Then
                            objSerialPort.Open()
                            MessageBox.Show(" Serial Port Connection Open", "Serial Port", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            If objSerialPort.IsOpen() Then
                                objSerialPort.Close()
                                MessageBox.Show("Serial Port Connection Close", "Serial Port", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show(("Connection Error: " + ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' On failure the sub form's menu goes back to the Connect state so the
                        ' user can try again.
                        frmModbusSub.ConnectToolStripMenuItem.Enabled = True
                        frmModbusSub.DisconnectToolStripMenuItem.Enabled = False
                    End Try
                ElseIf cmbConnectionType.SelectedIndex = 1 Then
                    m_strIPAddress = txtIPAddress.Text
                    ' The port text is converted implicitly to Integer. The regex accepts up to
                    ' 99999, but Connect throws for values above 65535, and that error is reported
                    ' by the Catch below.
                    m_intPortNo = txtServicePort.Text
                    Try
                        ' The stream is closed before the client on disconnect. A closed
                        ' client cannot connect again, so each connect takes a fresh one.
                        If Not (_LobjTCPPort.Connected) Then
                            _LobjTCPPort = New TcpClient
                            _LobjTCPPort.Connect(m_strIPAddress, m_intPortNo)
                            _LObjNetworkStream = _LobjTCPPort.GetStream()
                            MessageBox.Show(" TCP Connection Open", "TCP", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            If _LobjTCPPort.Connected Then
                                _LObjNetworkStream.Close()
                                _LobjTCPPort.Close()
                                MessageBox.Show("TCP Connection Close", "TCP", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("TCP Connection Error:" + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        frmModbusSub.ConnectToolStripMenuItem.Enabled = True
                        frmModbusSub.DisconnectToolStripMenuItem.Enabled = False
                    End Try
                End If
            Catch ex As Exception
                MessageBox.Show("Error:" + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            ' The dialog is hidden, not closed, after every attempt, whether it succeeded or not.
            ' The form instance and its fields stay alive.
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Blanks the shown text of the serial combo boxes. Their item lists stay intact, so values can
    ''' be picked again.
    ''' </summary>
    Public Sub clear()
        Me.cmbSelectPort.Text = ""
        Me.cmbBaudRate.Text = ""
        Me.cmbDataBits.Text = ""
        Me.cmbParity.Text = ""
        Me.cmbStopBits.Text = ""
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Close raises FormClosed, which sets the same menu states, so the two lines after it
        ' repeat that work.
        Me.Close()
        frmModbusSub.ConnectToolStripMenuItem.Enabled = True
        frmModbusSub.DisconnectToolStripMenuItem.Enabled = False
    End Sub


    Private Sub frmModbusMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' This runs however the form is closed, including from the title bar. The sub form's menu
        ' is returned to the Connect state without touching the port or client.
        frmModbusSub.ConnectToolStripMenuItem.Enabled = True
        frmModbusSub.DisconnectToolStripMenuItem.Enabled = False
    End Sub
#End Region

End Class
