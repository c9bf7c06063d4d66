<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmModbusMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmModbusMain))
        Me.cmbConnectionType = New System.Windows.Forms.ComboBox()
        Me.grbSerialConnection = New System.Windows.Forms.GroupBox()
        Me.lblSelectPort = New System.Windows.Forms.Label()
        Me.cmbStopBits = New System.Windows.Forms.ComboBox()
        Me.lblStopBits = New System.Windows.Forms.Label()
        Me.cmbParity = New System.Windows.Forms.ComboBox()
        Me.lblParity = New System.Windows.Forms.Label()
        Me.cmbDataBits = New System.Windows.Forms.ComboBox()
        Me.lblDataBits = New System.Windows.Forms.Label()
        Me.cmbBaudRate = New System.Windows.Forms.ComboBox()
        Me.lblBaudRate = New System.Windows.Forms.Label()
        Me.cmbSelectPort = New System.Windows.Forms.ComboBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.port = New System.IO.Ports.SerialPort(Me.components)
        Me.grbTCP = New System.Windows.Forms.GroupBox()
        Me.txtServicePort = New System.Windows.Forms.TextBox()
        Me.txtIPAddress = New System.Windows.Forms.TextBox()
        Me.lblServicePort = New System.Windows.Forms.Label()
        Me.lblIpAddress = New System.Windows.Forms.Label()
        Me.lblConnectUsing = New System.Windows.Forms.Label()
        Me.grbSerialConnection.SuspendLayout()
        Me.grbTCP.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbConnectionType
        '
        Me.cmbConnectionType.FormattingEnabled = True
        Me.cmbConnectionType.Items.AddRange(New Object() {resources.GetString("cmbConnectionType.Items"), resources.GetString("cmbConnectionType.Items1")})
        resources.ApplyResources(Me.cmbConnectionType, "cmbConnectionType")
        Me.cmbConnectionType.Name = "cmbConnectionType"
        '
        'grbSerialConnection
        '
        Me.grbSerialConnection.BackColor = System.Drawing.SystemColors.Control
        Me.grbSerialConnection.Controls.Add(Me.lblSelectPort)
        Me.grbSerialConnection.Controls.Add(Me.cmbStopBits)
        Me.grbSerialConnection.Controls.Add(Me.lblStopBits)
        Me.grbSerialConnection.Controls.Add(Me.cmbParity)
        Me.grbSerialConnection.Controls.Add(Me.lblParity)
        Me.grbSerialConnection.Controls.Add(Me.cmbDataBits)
        Me.grbSerialConnection.Controls.Add(Me.lblDataBits)
        Me.grbSerialConnection.Controls.Add(Me.cmbBaudRate)
        Me.grbSerialConnection.Controls.Add(Me.lblBaudRate)
        Me.grbSerialConnection.Controls.Add(Me.cmbSelectPort)
        resources.ApplyResources(Me.grbSerialConnection, "grbSerialConnection")
        Me.grbSerialConnection.Name = "grbSerialConnection"
        Me.grbSerialConnection.TabStop = False
        '
        'lblSelectPort
        '
        resources.ApplyResources(Me.lblSelectPort, "lblSelectPort")
        Me.lblSelectPort.Name = "lblSelectPort"
        '
        'cmbStopBits
        '
        Me.cmbStopBits.FormattingEnabled = True
        Me.cmbStopBits.Items.AddRange(New Object() {resources.GetString("cmbStopBits.Items"), resources.GetString("cmbStopBits.Items1")})
        resources.ApplyResources(Me.cmbStopBits, "cmbStopBits")
        Me.cmbStopBits.Name = "cmbStopBits"
        '
        'lblStopBits
        '
        resources.ApplyResources(Me.lblStopBits, "lblStopBits")
        Me.lblStopBits.Name = "lblStopBits"
        '
        'cmbParity
        '
        Me.cmbParity.FormattingEnabled = True
        Me.cmbParity.Items.AddRange(New Object() {resources.GetString("cmbParity.Items"), resources.GetString("cmbParity.Items1"), resources.GetString("cmbParity.Items2")})
        resources.ApplyResources(Me.cmbParity, "cmbParity")
        Me.cmbParity.Name = "cmbParity"
        '
        'lblParity
        '
        resources.ApplyResources(Me.lblParity, "lblParity")
        Me.lblParity.Name = "lblParity"
        '
        'cmbDataBits
        '
        Me.cmbDataBits.FormattingEnabled = True
        Me.cmbDataBits.Items.AddRange(New Object() {resources.GetString("cmbDataBits.Items"), resources.GetString("cmbDataBits.Items1")})
        resources.ApplyResources(Me.cmbDataBits, "cmbDataBits")
        Me.cmbDataBits.Name = "cmbDataBits"
        '
        'lblDataBits
        '
        resources.ApplyResources(Me.lblDataBits, "lblDataBits")
        Me.lblDataBits.Name = "lblDataBits"
        '
        'cmbBaudRate
        '
        Me.cmbBaudRate.FormattingEnabled = True
        Me.cmbBaudRate.Items.AddRange(New Object() {resources.GetString("cmbBaudRate.Items"), resources.GetString("cmbBaudRate.Items1"), resources.GetString("cmbBaudRate.Items2"), resources.GetString("cmbBaudRate.Items3"), resources.GetString("cmbBaudRate.Items4"), resources.GetString("cmbBaudRate.Items5"), resources.GetString("cmbBaudRate.Items6"), resources.GetString("cmbBaudRate.Items7"), resources.GetString("cmbBaudRate.Items8"), resources.GetString("cmbBaudRate.Items9"), resources.GetString("cmbBaudRate.Items10"), resources.GetString("cmbBaudRate.Items11"), resources.GetString("cmbBaudRate.Items12"), resources.GetString("cmbBaudRate.Items13"), resources.GetString("cmbBaudRate.Items14")})
        resources.ApplyResources(Me.cmbBaudRate, "cmbBaudRate")
        Me.cmbBaudRate.Name = "cmbBaudRate"
        '
        'lblBaudRate
        '
        resources.ApplyResources(Me.lblBaudRate, "lblBaudRate")
        Me.lblBaudRate.Name = "lblBaudRate"
        '
        'cmbSelectPort
        '
        Me.cmbSelectPort.FormattingEnabled = True
        resources.ApplyResources(Me.cmbSelectPort, "cmbSelectPort")
        Me.cmbSelectPort.Name = "cmbSelectPort"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnConnect
        '
        resources.ApplyResources(Me.btnConnect, "btnConnect")
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'grbTCP
        '
        Me.grbTCP.Controls.Add(Me.txtServicePort)
        Me.grbTCP.Controls.Add(Me.txtIPAddress)
        Me.grbTCP.Controls.Add(Me.lblServicePort)
        Me.grbTCP.Controls.Add(Me.lblIpAddress)
        resources.ApplyResources(Me.grbTCP, "grbTCP")
        Me.grbTCP.Name = "grbTCP"
        Me.grbTCP.TabStop = False
        '
        'txtServicePort
        '
        resources.ApplyResources(Me.txtServicePort, "txtServicePort")
        Me.txtServicePort.Name = "txtServicePort"
        '
        'txtIPAddress
        '
        resources.ApplyResources(Me.txtIPAddress, "txtIPAddress")
        Me.txtIPAddress.Name = "txtIPAddress"
        '
        'lblServicePort
        '
        resources.ApplyResources(Me.lblServicePort, "lblServicePort")
        Me.lblServicePort.Name = "lblServicePort"
        '
        'lblIpAddress
        '
        resources.ApplyResources(Me.lblIpAddress, "lblIpAddress")
        Me.lblIpAddress.Name = "lblIpAddress"
        '
        'lblConnectUsing
        '
        resources.ApplyResources(Me.lblConnectUsing, "lblConnectUsing")
        Me.lblConnectUsing.Name = "lblConnectUsing"
        '
        'frmModbusMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.lblConnectUsing)
        Me.Controls.Add(Me.grbTCP)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.grbSerialConnection)
        Me.Controls.Add(Me.cmbConnectionType)
        Me.MaximizeBox = False
        Me.Name = "frmModbusMain"
        Me.ShowIcon = False
        Me.grbSerialConnection.ResumeLayout(False)
        Me.grbSerialConnection.PerformLayout()
        Me.grbTCP.ResumeLayout(False)
        Me.grbTCP.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grbSerialConnection As System.Windows.Forms.GroupBox
    Friend WithEvents cmbSelectPort As System.Windows.Forms.ComboBox
    Friend WithEvents cmbParity As System.Windows.Forms.ComboBox
    Friend WithEvents lblParity As System.Windows.Forms.Label
    Friend WithEvents cmbDataBits As System.Windows.Forms.ComboBox
    Friend WithEvents lblDataBits As System.Windows.Forms.Label
    Friend WithEvents cmbBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents cmbStopBits As System.Windows.Forms.ComboBox
    Friend WithEvents lblStopBits As System.Windows.Forms.Label
    Friend WithEvents port As System.IO.Ports.SerialPort
    Friend WithEvents grbTCP As System.Windows.Forms.GroupBox
    Friend WithEvents txtServicePort As System.Windows.Forms.TextBox
    Friend WithEvents txtIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblServicePort As System.Windows.Forms.Label
    Friend WithEvents lblIpAddress As System.Windows.Forms.Label
    Friend WithEvents lblConnectUsing As System.Windows.Forms.Label
    Friend WithEvents lblSelectPort As System.Windows.Forms.Label
    Public WithEvents cmbConnectionType As System.Windows.Forms.ComboBox
End Class
