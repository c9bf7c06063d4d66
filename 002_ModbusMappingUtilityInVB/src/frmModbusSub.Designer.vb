<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmModbusSub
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmModbusSub))
        Me.lblDeviceAddress = New System.Windows.Forms.Label()
        Me.lblLength = New System.Windows.Forms.Label()
        Me.lblDeviceID = New System.Windows.Forms.Label()
        Me.lblModbusPointType = New System.Windows.Forms.Label()
        Me.txtDeviceAddress = New System.Windows.Forms.TextBox()
        Me.txtLength = New System.Windows.Forms.TextBox()
        Me.txtDeviceID = New System.Windows.Forms.TextBox()
        Me.cmbModbusPointType = New System.Windows.Forms.ComboBox()
        Me.mstMenu = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisconnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRead1 = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lvShow = New System.Windows.Forms.ListView()
        Me.ID = New System.Windows.Forms.ColumnHeader()
        Me.DateAndTime = New System.Windows.Forms.ColumnHeader()
        Me.ByteNumber = New System.Windows.Forms.ColumnHeader()
        Me.ByteValue = New System.Windows.Forms.ColumnHeader()
        Me.Word12Direct = New System.Windows.Forms.ColumnHeader()
        Me.Word21 = New System.Windows.Forms.ColumnHeader()
        Me.Signed16_12 = New System.Windows.Forms.ColumnHeader()
        Me.Signed16_21 = New System.Windows.Forms.ColumnHeader()
        Me.Float_1234 = New System.Windows.Forms.ColumnHeader()
        Me.Float_2143 = New System.Windows.Forms.ColumnHeader()
        Me.Float_3412 = New System.Windows.Forms.ColumnHeader()
        Me.Float_4321 = New System.Windows.Forms.ColumnHeader()
        Me.Signed32_1234 = New System.Windows.Forms.ColumnHeader()
        Me.Signed32_2143 = New System.Windows.Forms.ColumnHeader()
        Me.Signed32_3412 = New System.Windows.Forms.ColumnHeader()
        Me.Signed32_4321 = New System.Windows.Forms.ColumnHeader()
        Me.Long1234 = New System.Windows.Forms.ColumnHeader()
        Me.Long2143 = New System.Windows.Forms.ColumnHeader()
        Me.Long_3412 = New System.Windows.Forms.ColumnHeader()
        Me.Long_4321 = New System.Windows.Forms.ColumnHeader()
        Me.Double_12345678 = New System.Windows.Forms.ColumnHeader()
        Me.Double_21436587 = New System.Windows.Forms.ColumnHeader()
        Me.Double_34127856 = New System.Windows.Forms.ColumnHeader()
        Me.Double_43218765 = New System.Windows.Forms.ColumnHeader()
        Me.Double_87654321 = New System.Windows.Forms.ColumnHeader()
        Me.Double_78563412 = New System.Windows.Forms.ColumnHeader()
        Me.Double_65872143 = New System.Windows.Forms.ColumnHeader()
        Me.Double_56781234 = New System.Windows.Forms.ColumnHeader()
        Me.Signed64_12345678 = New System.Windows.Forms.ColumnHeader()
        Me.Signed64_21436587 = New System.Windows.Forms.ColumnHeader()
        Me.Signed64_34127856 = New System.Windows.Forms.ColumnHeader()
        Me.Signed64_43218765 = New System.Windows.Forms.ColumnHeader()
        Me.Signed64_87654321 = New System.Windows.Forms.ColumnHeader()
        Me.Signed64_78563412 = New System.Windows.Forms.ColumnHeader()
        Me.Signed64_65872143 = New System.Windows.Forms.ColumnHeader()
        Me.Signed64_56781234 = New System.Windows.Forms.ColumnHeader()
        Me.UnSigned64_12345678 = New System.Windows.Forms.ColumnHeader()
        Me.UnSigned64_21436587 = New System.Windows.Forms.ColumnHeader()
        Me.UnSigned64_34127856 = New System.Windows.Forms.ColumnHeader()
        Me.UnSigned64_43218765 = New System.Windows.Forms.ColumnHeader()
        Me.UnSigned64_87654321 = New System.Windows.Forms.ColumnHeader()
        Me.UnSigned64_78563412 = New System.Windows.Forms.ColumnHeader()
        Me.UnSigned64_65872143 = New System.Windows.Forms.ColumnHeader()
        Me.UnSigned64_56781234 = New System.Windows.Forms.ColumnHeader()
        Me.mstMenu.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDeviceAddress
        '
        Me.lblDeviceAddress.AutoSize = True
        Me.lblDeviceAddress.Location = New System.Drawing.Point(21, 58)
        Me.lblDeviceAddress.Name = "lblDeviceAddress"
        Me.lblDeviceAddress.Size = New System.Drawing.Size(85, 13)
        Me.lblDeviceAddress.TabIndex = 0
        Me.lblDeviceAddress.Text = "Device Address:"
        '
        'lblLength
        '
        Me.lblLength.AutoSize = True
        Me.lblLength.Location = New System.Drawing.Point(63, 95)
        Me.lblLength.Name = "lblLength"
        Me.lblLength.Size = New System.Drawing.Size(43, 13)
        Me.lblLength.TabIndex = 1
        Me.lblLength.Text = "Length:"
        '
        'lblDeviceID
        '
        Me.lblDeviceID.AutoSize = True
        Me.lblDeviceID.Location = New System.Drawing.Point(284, 58)
        Me.lblDeviceID.Name = "lblDeviceID"
        Me.lblDeviceID.Size = New System.Drawing.Size(58, 13)
        Me.lblDeviceID.TabIndex = 2
        Me.lblDeviceID.Text = "Device ID:"
        '
        'lblModbusPointType
        '
        Me.lblModbusPointType.AutoSize = True
        Me.lblModbusPointType.Location = New System.Drawing.Point(231, 95)
        Me.lblModbusPointType.Name = "lblModbusPointType"
        Me.lblModbusPointType.Size = New System.Drawing.Size(111, 13)
        Me.lblModbusPointType.TabIndex = 3
        Me.lblModbusPointType.Text = "MODBUS Point Type:"
        '
        'txtDeviceAddress
        '
        Me.txtDeviceAddress.Location = New System.Drawing.Point(112, 55)
        Me.txtDeviceAddress.Name = "txtDeviceAddress"
        Me.txtDeviceAddress.Size = New System.Drawing.Size(100, 20)
        Me.txtDeviceAddress.TabIndex = 4
        '
        'txtLength
        '
        Me.txtLength.Location = New System.Drawing.Point(112, 92)
        Me.txtLength.Name = "txtLength"
        Me.txtLength.Size = New System.Drawing.Size(100, 20)
        Me.txtLength.TabIndex = 5
        '
        'txtDeviceID
        '
        Me.txtDeviceID.Location = New System.Drawing.Point(348, 55)
        Me.txtDeviceID.Name = "txtDeviceID"
        Me.txtDeviceID.Size = New System.Drawing.Size(146, 20)
        Me.txtDeviceID.TabIndex = 6
        '
        'cmbModbusPointType
        '
        Me.cmbModbusPointType.FormattingEnabled = True
        Me.cmbModbusPointType.Items.AddRange(New Object() {"01 : COIL STATUS", "02 : INPUT STATUS", "03 : HOLDING REGISTER", "04 : INPUT REGISTER"})
        Me.cmbModbusPointType.Location = New System.Drawing.Point(348, 89)
        Me.cmbModbusPointType.Name = "cmbModbusPointType"
        Me.cmbModbusPointType.Size = New System.Drawing.Size(146, 21)
        Me.cmbModbusPointType.TabIndex = 7
        '
        'mstMenu
        '
        Me.mstMenu.BackColor = System.Drawing.SystemColors.Control
        Me.mstMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ConnectionToolStripMenuItem})
        Me.mstMenu.Location = New System.Drawing.Point(0, 0)
        Me.mstMenu.Name = "mstMenu"
        Me.mstMenu.Size = New System.Drawing.Size(1112, 24)
        Me.mstMenu.TabIndex = 11
        Me.mstMenu.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(92, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'ConnectionToolStripMenuItem
        '
        Me.ConnectionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectToolStripMenuItem, Me.DisconnectToolStripMenuItem})
        Me.ConnectionToolStripMenuItem.Name = "ConnectionToolStripMenuItem"
        Me.ConnectionToolStripMenuItem.Size = New System.Drawing.Size(81, 20)
        Me.ConnectionToolStripMenuItem.Text = "Connection"
        '
        'ConnectToolStripMenuItem
        '
        Me.ConnectToolStripMenuItem.Name = "ConnectToolStripMenuItem"
        Me.ConnectToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.ConnectToolStripMenuItem.Text = "Connect"
        '
        'DisconnectToolStripMenuItem
        '
        Me.DisconnectToolStripMenuItem.Name = "DisconnectToolStripMenuItem"
        Me.DisconnectToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.DisconnectToolStripMenuItem.Text = "Disconnect"
        '
        'btnRead1
        '
        Me.btnRead1.Location = New System.Drawing.Point(512, 55)
        Me.btnRead1.Name = "btnRead1"
        Me.btnRead1.Size = New System.Drawing.Size(96, 23)
        Me.btnRead1.TabIndex = 12
        Me.btnRead1.Text = "Read"
        Me.btnRead1.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnRead1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.mstMenu)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblDeviceAddress)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblLength)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblDeviceID)
        Me.SplitContainer1.Panel1.Controls.Add(Me.lblModbusPointType)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.StatusStrip1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Panel1)
        Me.SplitContainer1.Size = New System.Drawing.Size(1112, 472)
        Me.SplitContainer1.SplitterDistance = 112
        Me.SplitContainer1.TabIndex = 15
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 334)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1112, 22)
        Me.StatusStrip1.TabIndex = 9
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(242, 17)
        Me.ToolStripStatusLabel1.Text = "Powered by Contoso Automation"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1112, 356)
        Me.Panel1.TabIndex = 10
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.lvShow)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1112, 356)
        Me.Panel2.TabIndex = 9
        '
        'lvShow
        '
        Me.lvShow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvShow.BackColor = System.Drawing.Color.FromArgb(CType(CType(56, Byte), Integer), CType(CType(115, Byte), Integer), CType(CType(187, Byte), Integer))
        Me.lvShow.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ID, Me.DateAndTime, Me.ByteNumber, Me.ByteValue, Me.Word12Direct, Me.Word21, Me.Signed16_12, Me.Signed16_21, Me.Float_1234, Me.Float_2143, Me.Float_3412, Me.Float_4321, Me.Signed32_1234, Me.Signed32_2143, Me.Signed32_3412, Me.Signed32_4321, Me.Long1234, Me.Long2143, Me.Long_3412, Me.Long_4321, Me.Double_12345678, Me.Double_21436587, Me.Double_34127856, Me.Double_43218765, Me.Double_87654321, Me.Double_78563412, Me.Double_65872143, Me.Double_56781234, Me.Signed64_12345678, Me.Signed64_21436587, Me.Signed64_34127856, Me.Signed64_43218765, Me.Signed64_87654321, Me.Signed64_78563412, Me.Signed64_65872143, Me.Signed64_56781234, Me.UnSigned64_12345678, Me.UnSigned64_21436587, Me.UnSigned64_34127856, Me.UnSigned64_43218765, Me.UnSigned64_87654321, Me.UnSigned64_78563412, Me.UnSigned64_65872143, Me.UnSigned64_56781234})
        Me.lvShow.ForeColor = System.Drawing.Color.White
        Me.lvShow.Location = New System.Drawing.Point(3, 3)
        Me.lvShow.Name = "lvShow"
        Me.lvShow.Size = New System.Drawing.Size(1106, 328)
        Me.lvShow.TabIndex = 8
        Me.lvShow.UseCompatibleStateImageBehavior = False
        Me.lvShow.View = System.Windows.Forms.View.Details
        '
        'ID
        '
        Me.ID.Text = "ID"
        '
        'DateAndTime
        '
        Me.DateAndTime.Text = "Date and Time"
        Me.DateAndTime.Width = 130
        '
        'ByteNumber
        '
        Me.ByteNumber.Text = "Byte Number"
        Me.ByteNumber.Width = 78
        '
        'ByteValue
        '
        Me.ByteValue.Text = "Byte Value"
        Me.ByteValue.Width = 76
        '
        'Word12Direct
        '
        Me.Word12Direct.Text = "Word12 Direct"
        Me.Word12Direct.Width = 97
        '
        'Word21
        '
        Me.Word21.Text = "Word21"
        '
        'Signed16_12
        '
        Me.Signed16_12.Text = "Signed16_12"
        Me.Signed16_12.Width = 85
        '
        'Signed16_21
        '
        Me.Signed16_21.Text = "Signed16_21"
        Me.Signed16_21.Width = 89
        '
        'Float_1234
        '
        Me.Float_1234.Text = "Float1234"
        Me.Float_1234.Width = 80
        '
        'Float_2143
        '
        Me.Float_2143.Text = "Float2143"
        Me.Float_2143.Width = 80
        '
        'Float_3412
        '
        Me.Float_3412.Text = "Float_3412"
        Me.Float_3412.Width = 80
        '
        'Float_4321
        '
        Me.Float_4321.Text = "Float_4321"
        Me.Float_4321.Width = 80
        '
        'Signed32_1234
        '
        Me.Signed32_1234.Text = "Signed32_1234"
        Me.Signed32_1234.Width = 100
        '
        'Signed32_2143
        '
        Me.Signed32_2143.Text = "Signed32_2143"
        Me.Signed32_2143.Width = 100
        '
        'Signed32_3412
        '
        Me.Signed32_3412.Text = "Signed32_3412"
        Me.Signed32_3412.Width = 100
        '
        'Signed32_4321
        '
        Me.Signed32_4321.Text = "Signed32_4321"
        Me.Signed32_4321.Width = 100
        '
        'Long1234
        '
        Me.Long1234.Text = "Long1234"
        Me.Long1234.Width = 80
        '
        'Long2143
        '
        Me.Long2143.Text = "Long2143"
        Me.Long2143.Width = 80
        '
        'Long_3412
        '
        Me.Long_3412.Text = "Long_3412"
        Me.Long_3412.Width = 80
        '
        'Long_4321
        '
        Me.Long_4321.Text = "Long_4321"
        Me.Long_4321.Width = 80
        '
        'Double_12345678
        '
        Me.Double_12345678.Text = "Double_12345678"
        Me.Double_12345678.Width = 100
        '
        'Double_21436587
        '
        Me.Double_21436587.Text = "Double_21436587"
        Me.Double_21436587.Width = 100
        '
        'Double_34127856
        '
        Me.Double_34127856.Text = "Double_34127856"
        Me.Double_34127856.Width = 100
        '
        'Double_43218765
        '
        Me.Double_43218765.Text = "Double_43218765"
        Me.Double_43218765.Width = 100
        '
        'Double_87654321
        '
        Me.Double_87654321.Text = "Double_87654321"
        Me.Double_87654321.Width = 100
        '
        'Double_78563412
        '
        Me.Double_78563412.Text = "Double_78563412"
        Me.Double_78563412.Width = 100
        '
        'Double_65872143
        '
        Me.Double_65872143.Text = "Double_65872143"
        Me.Double_65872143.Width = 100
        '
        'Double_56781234
        '
        Me.Double_56781234.Text = "Double_56781234"
        Me.Double_56781234.Width = 100
        '
        'Signed64_12345678
        '
        Me.Signed64_12345678.Text = "Signed64_12345678"
        '
        'Signed64_21436587
        '
        Me.Signed64_21436587.Text = "Signed64_21436587"
        '
        'Signed64_34127856
        '
        Me.Signed64_34127856.Text = "Signed64_34127856"
        '
        'Signed64_43218765
        '
        Me.Signed64_43218765.Text = "Signed64_43218765"
        '
        'Signed64_87654321
        '
        Me.Signed64_87654321.Text = "Signed64_87654321"
        '
        'Signed64_78563412
        '
        Me.Signed64_78563412.Text = "Signed64_78563412"
        '
        'Signed64_65872143
        '
        Me.Signed64_65872143.Text = "Signed64_65872143"
        '
        'Signed64_56781234
        '
        Me.Signed64_56781234.Text = "Signed64_56781234"
        '
        'UnSigned64_12345678
        '
        Me.UnSigned64_12345678.Text = "UnSigned64_12345678"
        '
        'UnSigned64_21436587
        '
        Me.UnSigned64_21436587.Text = "UnSigned64_21436587"
        '
        'UnSigned64_34127856
        '
        Me.UnSigned64_34127856.Text = "UnSigned64_34127856"
        '
        'UnSigned64_43218765
        '
        Me.UnSigned64_43218765.Text = "UnSigned64_43218765"
        '
        'UnSigned64_87654321
        '
        Me.UnSigned64_87654321.Text = "UnSigned64_87654321"
        '
        'UnSigned64_78563412
        '
        Me.UnSigned64_78563412.Text = "UnSigned64_78563412"
        '
        'UnSigned64_65872143
        '
        Me.UnSigned64_65872143.Text = "UnSigned64_65872143"
        '
        'UnSigned64_56781234
        '
        Me.UnSigned64_56781234.Text = "UnSigned64_56781234"
        '
        'frmModbusSub
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1112, 472)
        Me.Controls.Add(Me.cmbModbusPointType)
        Me.Controls.Add(Me.txtDeviceID)
        Me.Controls.Add(Me.txtLength)
        Me.Controls.Add(Me.txtDeviceAddress)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.mstMenu
        Me.Name = "frmModbusSub"
        Me.Text = "Modbus Mapping Style"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.mstMenu.ResumeLayout(False)
        Me.mstMenu.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDeviceAddress As System.Windows.Forms.Label
    Friend WithEvents lblLength As System.Windows.Forms.Label
    Friend WithEvents lblDeviceID As System.Windows.Forms.Label
    Friend WithEvents lblModbusPointType As System.Windows.Forms.Label
    Friend WithEvents txtDeviceAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtLength As System.Windows.Forms.TextBox
    Friend WithEvents txtDeviceID As System.Windows.Forms.TextBox
    Friend WithEvents cmbModbusPointType As System.Windows.Forms.ComboBox
    Friend WithEvents mstMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConnectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConnectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisconnectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRead1 As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents lvShow As System.Windows.Forms.ListView
    Friend WithEvents ID As System.Windows.Forms.ColumnHeader
    Friend WithEvents DateAndTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents ByteNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents ByteValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents Word12Direct As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed16_12 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Word21 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed16_21 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Float_1234 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Long1234 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed32_1234 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Float_2143 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Long2143 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed32_2143 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Float_3412 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Long_3412 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed32_3412 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Float_4321 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Long_4321 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed32_4321 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Double_12345678 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Double_21436587 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Double_34127856 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Double_43218765 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Double_87654321 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Double_78563412 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Double_65872143 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Double_56781234 As System.Windows.Forms.ColumnHeader
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Signed64_12345678 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UnSigned64_12345678 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed64_21436587 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UnSigned64_21436587 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed64_34127856 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UnSigned64_34127856 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed64_43218765 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UnSigned64_43218765 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed64_87654321 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UnSigned64_87654321 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed64_78563412 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UnSigned64_78563412 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed64_65872143 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UnSigned64_65872143 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Signed64_56781234 As System.Windows.Forms.ColumnHeader
    Friend WithEvents UnSigned64_56781234 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
End Class
