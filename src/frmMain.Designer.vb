<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdExit As System.Windows.Forms.Button
    Public WithEvents btnClose As System.Windows.Forms.Button
    Public WithEvents btnGetVersion As System.Windows.Forms.Button
    Public WithEvents btnOpen As System.Windows.Forms.Button
    Public WithEvents labCaptions As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.cmdExit = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnGetVersion = New System.Windows.Forms.Button
        Me.btnOpen = New System.Windows.Forms.Button
        Me.labCaptions = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(components)
        Me.SerialPort1 = New System.IO.Ports.SerialPort(components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnLSBFirst = New System.Windows.Forms.Button
        Me.btnMSBFirst = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnSetBaudrate = New System.Windows.Forms.Button
        Me.cboBaudrate = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboSettings = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnRS232 = New System.Windows.Forms.Button
        Me.btnOneWire = New System.Windows.Forms.Button
        Me.cboPort = New System.Windows.Forms.ComboBox
        Me._labCaptions_0 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageMessage = New System.Windows.Forms.TabPage
        Me.txtView2 = New System.Windows.Forms.TextBox
        Me.TabPageMonitor = New System.Windows.Forms.TabPage
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.txtView = New System.Windows.Forms.TextBox
        Me._labCaptions_2 = New System.Windows.Forms.Label
        Me.txtMonitor = New System.Windows.Forms.TextBox
        Me._labCaptions_4 = New System.Windows.Forms.Label
        Me.TimerOnTagID = New System.Windows.Forms.Timer(Me.components)
        CType(Me.labCaptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageMessage.SuspendLayout()
        Me.TabPageMonitor.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdExit
        '
        Me.cmdExit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdExit.Location = New System.Drawing.Point(616, 70)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdExit.Size = New System.Drawing.Size(99, 26)
        Me.cmdExit.TabIndex = 10
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.SystemColors.Control
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnClose.Location = New System.Drawing.Point(276, 70)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnClose.Size = New System.Drawing.Size(75, 27)
        Me.btnClose.TabIndex = 9
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'btnGetVersion
        '
        Me.btnGetVersion.BackColor = System.Drawing.SystemColors.Control
        Me.btnGetVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnGetVersion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnGetVersion.Location = New System.Drawing.Point(516, 70)
        Me.btnGetVersion.Name = "btnGetVersion"
        Me.btnGetVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnGetVersion.Size = New System.Drawing.Size(99, 26)
        Me.btnGetVersion.TabIndex = 4
        Me.btnGetVersion.Text = "Version"
        Me.btnGetVersion.UseVisualStyleBackColor = False
        '
        'btnOpen
        '
        Me.btnOpen.BackColor = System.Drawing.SystemColors.Control
        Me.btnOpen.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOpen.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOpen.Location = New System.Drawing.Point(276, 70)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOpen.Size = New System.Drawing.Size(75, 27)
        Me.btnOpen.TabIndex = 1
        Me.btnOpen.Text = "Open"
        Me.btnOpen.UseVisualStyleBackColor = False
        '
        'SerialPort1
        '
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnLSBFirst)
        Me.Panel1.Controls.Add(Me.btnMSBFirst)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.btnSetBaudrate)
        Me.Panel1.Controls.Add(Me.cboBaudrate)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.cboSettings)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.btnRS232)
        Me.Panel1.Controls.Add(Me.btnOneWire)
        Me.Panel1.Controls.Add(Me.cboPort)
        Me.Panel1.Controls.Add(Me._labCaptions_0)
        Me.Panel1.Controls.Add(Me.cmdExit)
        Me.Panel1.Controls.Add(Me.btnGetVersion)
        Me.Panel1.Controls.Add(Me.btnOpen)
        Me.Panel1.Controls.Add(Me.btnClose)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 317)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(719, 100)
        Me.Panel1.TabIndex = 12
        '
        'btnLSBFirst
        '
        Me.btnLSBFirst.BackColor = System.Drawing.SystemColors.Control
        Me.btnLSBFirst.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnLSBFirst.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnLSBFirst.Location = New System.Drawing.Point(252, 38)
        Me.btnLSBFirst.Name = "btnLSBFirst"
        Me.btnLSBFirst.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnLSBFirst.Size = New System.Drawing.Size(99, 26)
        Me.btnLSBFirst.TabIndex = 20
        Me.btnLSBFirst.Text = "LSB First"
        Me.btnLSBFirst.UseVisualStyleBackColor = False
        '
        'btnMSBFirst
        '
        Me.btnMSBFirst.BackColor = System.Drawing.SystemColors.Control
        Me.btnMSBFirst.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnMSBFirst.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnMSBFirst.Location = New System.Drawing.Point(150, 39)
        Me.btnMSBFirst.Name = "btnMSBFirst"
        Me.btnMSBFirst.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnMSBFirst.Size = New System.Drawing.Size(99, 26)
        Me.btnMSBFirst.TabIndex = 19
        Me.btnMSBFirst.Text = "MSB First"
        Me.btnMSBFirst.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(7, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(135, 26)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Output Order"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSetBaudrate
        '
        Me.btnSetBaudrate.BackColor = System.Drawing.SystemColors.Control
        Me.btnSetBaudrate.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnSetBaudrate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSetBaudrate.Location = New System.Drawing.Point(617, 8)
        Me.btnSetBaudrate.Name = "btnSetBaudrate"
        Me.btnSetBaudrate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnSetBaudrate.Size = New System.Drawing.Size(99, 26)
        Me.btnSetBaudrate.TabIndex = 16
        Me.btnSetBaudrate.Text = "Set"
        Me.btnSetBaudrate.UseVisualStyleBackColor = False
        '
        'cboBaudrate
        '
        Me.cboBaudrate.BackColor = System.Drawing.SystemColors.Window
        Me.cboBaudrate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboBaudrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBaudrate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboBaudrate.Location = New System.Drawing.Point(505, 8)
        Me.cboBaudrate.Name = "cboBaudrate"
        Me.cboBaudrate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboBaudrate.Size = New System.Drawing.Size(110, 26)
        Me.cboBaudrate.TabIndex = 15
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(367, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(135, 26)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Baudrate"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboSettings
        '
        Me.cboSettings.BackColor = System.Drawing.SystemColors.Window
        Me.cboSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboSettings.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSettings.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboSettings.Location = New System.Drawing.Point(165, 71)
        Me.cboSettings.Name = "cboSettings"
        Me.cboSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboSettings.Size = New System.Drawing.Size(107, 26)
        Me.cboSettings.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(7, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(135, 26)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Output Interface"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnRS232
        '
        Me.btnRS232.BackColor = System.Drawing.SystemColors.Control
        Me.btnRS232.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnRS232.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRS232.Location = New System.Drawing.Point(150, 8)
        Me.btnRS232.Name = "btnRS232"
        Me.btnRS232.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnRS232.Size = New System.Drawing.Size(99, 26)
        Me.btnRS232.TabIndex = 2
        Me.btnRS232.Text = "RS232"
        Me.btnRS232.UseVisualStyleBackColor = False
        '
        'btnOneWire
        '
        Me.btnOneWire.BackColor = System.Drawing.SystemColors.Control
        Me.btnOneWire.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOneWire.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOneWire.Location = New System.Drawing.Point(252, 8)
        Me.btnOneWire.Name = "btnOneWire"
        Me.btnOneWire.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOneWire.Size = New System.Drawing.Size(99, 26)
        Me.btnOneWire.TabIndex = 3
        Me.btnOneWire.Text = "1-Wire"
        Me.btnOneWire.UseVisualStyleBackColor = False
        '
        'cboPort
        '
        Me.cboPort.BackColor = System.Drawing.SystemColors.Window
        Me.cboPort.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPort.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboPort.Location = New System.Drawing.Point(76, 71)
        Me.cboPort.Name = "cboPort"
        Me.cboPort.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboPort.Size = New System.Drawing.Size(88, 26)
        Me.cboPort.TabIndex = 0
        '
        '_labCaptions_0
        '
        Me._labCaptions_0.BackColor = System.Drawing.SystemColors.Control
        Me._labCaptions_0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._labCaptions_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._labCaptions_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._labCaptions_0.Location = New System.Drawing.Point(7, 70)
        Me._labCaptions_0.Name = "_labCaptions_0"
        Me._labCaptions_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._labCaptions_0.Size = New System.Drawing.Size(63, 26)
        Me._labCaptions_0.TabIndex = 11
        Me._labCaptions_0.Text = "Port"
        Me._labCaptions_0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(276, 70)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCancel.Size = New System.Drawing.Size(75, 27)
        Me.btnCancel.TabIndex = 17
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        Me.btnCancel.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageMessage)
        Me.TabControl1.Controls.Add(Me.TabPageMonitor)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(719, 317)
        Me.TabControl1.TabIndex = 5
        '
        'TabPageMessage
        '
        Me.TabPageMessage.Controls.Add(Me.txtView2)
        Me.TabPageMessage.Location = New System.Drawing.Point(4, 27)
        Me.TabPageMessage.Name = "TabPageMessage"
        Me.TabPageMessage.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageMessage.Size = New System.Drawing.Size(711, 286)
        Me.TabPageMessage.TabIndex = 0
        Me.TabPageMessage.Text = "Message"
        Me.TabPageMessage.UseVisualStyleBackColor = True
        '
        'txtView2
        '
        Me.txtView2.AcceptsReturn = True
        Me.txtView2.BackColor = System.Drawing.SystemColors.Window
        Me.txtView2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtView2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtView2.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtView2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtView2.Location = New System.Drawing.Point(3, 3)
        Me.txtView2.MaxLength = 0
        Me.txtView2.Multiline = True
        Me.txtView2.Name = "txtView2"
        Me.txtView2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtView2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtView2.Size = New System.Drawing.Size(705, 280)
        Me.txtView2.TabIndex = 11
        Me.txtView2.WordWrap = False
        '
        'TabPageMonitor
        '
        Me.TabPageMonitor.Controls.Add(Me.SplitContainer1)
        Me.TabPageMonitor.Location = New System.Drawing.Point(4, 27)
        Me.TabPageMonitor.Name = "TabPageMonitor"
        Me.TabPageMonitor.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageMonitor.Size = New System.Drawing.Size(711, 286)
        Me.TabPageMonitor.TabIndex = 1
        Me.TabPageMonitor.Text = "Monitor"
        Me.TabPageMonitor.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtView)
        Me.SplitContainer1.Panel1.Controls.Add(Me._labCaptions_2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.txtMonitor)
        Me.SplitContainer1.Panel2.Controls.Add(Me._labCaptions_4)
        Me.SplitContainer1.Size = New System.Drawing.Size(705, 280)
        Me.SplitContainer1.SplitterDistance = 155
        Me.SplitContainer1.TabIndex = 16
        '
        'txtView
        '
        Me.txtView.AcceptsReturn = True
        Me.txtView.BackColor = System.Drawing.SystemColors.Window
        Me.txtView.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtView.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtView.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtView.Location = New System.Drawing.Point(0, 22)
        Me.txtView.MaxLength = 0
        Me.txtView.Multiline = True
        Me.txtView.Name = "txtView"
        Me.txtView.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtView.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtView.Size = New System.Drawing.Size(705, 133)
        Me.txtView.TabIndex = 10
        Me.txtView.WordWrap = False
        '
        '_labCaptions_2
        '
        Me._labCaptions_2.BackColor = System.Drawing.SystemColors.Control
        Me._labCaptions_2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._labCaptions_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._labCaptions_2.Dock = System.Windows.Forms.DockStyle.Top
        Me._labCaptions_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._labCaptions_2.Location = New System.Drawing.Point(0, 0)
        Me._labCaptions_2.Name = "_labCaptions_2"
        Me._labCaptions_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._labCaptions_2.Size = New System.Drawing.Size(705, 22)
        Me._labCaptions_2.TabIndex = 9
        Me._labCaptions_2.Text = "Message"
        Me._labCaptions_2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'txtMonitor
        '
        Me.txtMonitor.AcceptsReturn = True
        Me.txtMonitor.BackColor = System.Drawing.SystemColors.Window
        Me.txtMonitor.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMonitor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtMonitor.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMonitor.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMonitor.Location = New System.Drawing.Point(0, 19)
        Me.txtMonitor.MaxLength = 0
        Me.txtMonitor.Multiline = True
        Me.txtMonitor.Name = "txtMonitor"
        Me.txtMonitor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMonitor.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMonitor.Size = New System.Drawing.Size(705, 102)
        Me.txtMonitor.TabIndex = 15
        Me.txtMonitor.WordWrap = False
        '
        '_labCaptions_4
        '
        Me._labCaptions_4.BackColor = System.Drawing.SystemColors.Control
        Me._labCaptions_4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._labCaptions_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._labCaptions_4.Dock = System.Windows.Forms.DockStyle.Top
        Me._labCaptions_4.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._labCaptions_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me._labCaptions_4.Location = New System.Drawing.Point(0, 0)
        Me._labCaptions_4.Name = "_labCaptions_4"
        Me._labCaptions_4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._labCaptions_4.Size = New System.Drawing.Size(705, 19)
        Me._labCaptions_4.TabIndex = 16
        Me._labCaptions_4.Text = "=IO=  00 01 02 03 04 05 06 07 08 09 0A 0B 0C 0D 0E 0F  ASCII"
        '
        'TimerOnTagID
        '
        Me.TimerOnTagID.Interval = 200
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(719, 417)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(3, 70)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "1-Wire Reader Configure"
        CType(Me.labCaptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageMessage.ResumeLayout(False)
        Me.TabPageMessage.PerformLayout()
        Me.TabPageMonitor.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Public WithEvents btnOneWire As System.Windows.Forms.Button
    Public WithEvents cboPort As System.Windows.Forms.ComboBox
    Public WithEvents _labCaptions_0 As System.Windows.Forms.Label
    Public WithEvents btnRS232 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageMessage As System.Windows.Forms.TabPage
    Friend WithEvents TabPageMonitor As System.Windows.Forms.TabPage
    Public WithEvents _labCaptions_4 As System.Windows.Forms.Label
    Public WithEvents txtMonitor As System.Windows.Forms.TextBox
    Public WithEvents _labCaptions_2 As System.Windows.Forms.Label
    Public WithEvents txtView As System.Windows.Forms.TextBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Public WithEvents txtView2 As System.Windows.Forms.TextBox
    Friend WithEvents TimerOnTagID As System.Windows.Forms.Timer
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents cboSettings As System.Windows.Forms.ComboBox
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents btnSetBaudrate As System.Windows.Forms.Button
    Public WithEvents cboBaudrate As System.Windows.Forms.ComboBox
    Public WithEvents btnCancel As System.Windows.Forms.Button
    Public WithEvents btnLSBFirst As System.Windows.Forms.Button
    Public WithEvents btnMSBFirst As System.Windows.Forms.Button
    Public WithEvents Label3 As System.Windows.Forms.Label
#End Region
End Class
