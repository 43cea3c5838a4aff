<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.GbFile = New System.Windows.Forms.GroupBox()
        Me.BtProg = New System.Windows.Forms.Button()
        Me.BtOpen = New System.Windows.Forms.Button()
        Me.TbFile = New System.Windows.Forms.TextBox()
        Me.GbPort = New System.Windows.Forms.GroupBox()
        Me.BtRefresh = New System.Windows.Forms.Button()
        Me.CombPort = New System.Windows.Forms.ComboBox()
        Me.GbString = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NudWait = New System.Windows.Forms.NumericUpDown()
        Me.CombBaud = New System.Windows.Forms.ComboBox()
        Me.CbCr = New System.Windows.Forms.CheckBox()
        Me.CbLf = New System.Windows.Forms.CheckBox()
        Me.CbPreString = New System.Windows.Forms.CheckBox()
        Me.TbString = New System.Windows.Forms.TextBox()
        Me.TbStatus = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.GbFile.SuspendLayout()
        Me.GbPort.SuspendLayout()
        Me.GbString.SuspendLayout()
        CType(Me.NudWait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GbFile
        '
        Me.GbFile.Controls.Add(Me.BtProg)
        Me.GbFile.Controls.Add(Me.BtOpen)
        Me.GbFile.Controls.Add(Me.TbFile)
        Me.GbFile.Location = New System.Drawing.Point(12, 12)
        Me.GbFile.Name = "GbFile"
        Me.GbFile.Size = New System.Drawing.Size(600, 79)
        Me.GbFile.TabIndex = 0
        Me.GbFile.TabStop = False
        Me.GbFile.Text = "File"
        '
        'BtProg
        '
        Me.BtProg.Enabled = False
        Me.BtProg.Location = New System.Drawing.Point(6, 45)
        Me.BtProg.Name = "BtProg"
        Me.BtProg.Size = New System.Drawing.Size(588, 23)
        Me.BtProg.TabIndex = 2
        Me.BtProg.Text = "program XMEGA-A1 XPLAINED"
        Me.BtProg.UseVisualStyleBackColor = True
        '
        'BtOpen
        '
        Me.BtOpen.Location = New System.Drawing.Point(534, 17)
        Me.BtOpen.Name = "BtOpen"
        Me.BtOpen.Size = New System.Drawing.Size(60, 23)
        Me.BtOpen.TabIndex = 1
        Me.BtOpen.Text = "Open"
        Me.ToolTip.SetToolTip(Me.BtOpen, "choose the hex file to program")
        Me.BtOpen.UseVisualStyleBackColor = True
        '
        'TbFile
        '
        Me.TbFile.Location = New System.Drawing.Point(6, 19)
        Me.TbFile.Name = "TbFile"
        Me.TbFile.Size = New System.Drawing.Size(522, 20)
        Me.TbFile.TabIndex = 0
        Me.ToolTip.SetToolTip(Me.TbFile, "path of the hex file to program")
        '
        'GbPort
        '
        Me.GbPort.Controls.Add(Me.BtRefresh)
        Me.GbPort.Controls.Add(Me.CombPort)
        Me.GbPort.Location = New System.Drawing.Point(12, 97)
        Me.GbPort.Name = "GbPort"
        Me.GbPort.Size = New System.Drawing.Size(134, 78)
        Me.GbPort.TabIndex = 1
        Me.GbPort.TabStop = False
        Me.GbPort.Text = "COM Port"
        '
        'BtRefresh
        '
        Me.BtRefresh.Location = New System.Drawing.Point(6, 46)
        Me.BtRefresh.Name = "BtRefresh"
        Me.BtRefresh.Size = New System.Drawing.Size(121, 23)
        Me.BtRefresh.TabIndex = 1
        Me.BtRefresh.Text = "update List"
        Me.ToolTip.SetToolTip(Me.BtRefresh, "update the list of COM Ports")
        Me.BtRefresh.UseVisualStyleBackColor = True
        '
        'CombPort
        '
        Me.CombPort.FormattingEnabled = True
        Me.CombPort.Location = New System.Drawing.Point(6, 19)
        Me.CombPort.MaxDropDownItems = 30
        Me.CombPort.Name = "CombPort"
        Me.CombPort.Size = New System.Drawing.Size(121, 21)
        Me.CombPort.TabIndex = 0
        Me.ToolTip.SetToolTip(Me.CombPort, "choose a COM Port")
        '
        'GbString
        '
        Me.GbString.Controls.Add(Me.Label3)
        Me.GbString.Controls.Add(Me.Label2)
        Me.GbString.Controls.Add(Me.Label1)
        Me.GbString.Controls.Add(Me.NudWait)
        Me.GbString.Controls.Add(Me.CombBaud)
        Me.GbString.Controls.Add(Me.CbCr)
        Me.GbString.Controls.Add(Me.CbLf)
        Me.GbString.Controls.Add(Me.CbPreString)
        Me.GbString.Controls.Add(Me.TbString)
        Me.GbString.Location = New System.Drawing.Point(152, 97)
        Me.GbString.Name = "GbString"
        Me.GbString.Size = New System.Drawing.Size(460, 78)
        Me.GbString.TabIndex = 2
        Me.GbString.TabStop = False
        Me.GbString.Text = "Pre-String"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(223, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Wait:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Baud:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(343, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(20, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "ms"
        '
        'NudWait
        '
        Me.NudWait.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NudWait.Location = New System.Drawing.Point(261, 49)
        Me.NudWait.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NudWait.Name = "NudWait"
        Me.NudWait.Size = New System.Drawing.Size(76, 20)
        Me.NudWait.TabIndex = 5
        Me.ToolTip.SetToolTip(Me.NudWait, "wait this time between the string and start of programming")
        '
        'CombBaud
        '
        Me.CombBaud.FormattingEnabled = True
        Me.CombBaud.Items.AddRange(New Object() {"1200", "2400", "4800", "9600", "14400", "19200", "28800", "38400", "57600", "115200"})
        Me.CombBaud.Location = New System.Drawing.Point(65, 48)
        Me.CombBaud.Name = "CombBaud"
        Me.CombBaud.Size = New System.Drawing.Size(121, 21)
        Me.CombBaud.TabIndex = 4
        Me.ToolTip.SetToolTip(Me.CombBaud, "The baudrate of the string. It is independent of the programming Baudrate!")
        '
        'CbCr
        '
        Me.CbCr.AutoSize = True
        Me.CbCr.Location = New System.Drawing.Point(369, 21)
        Me.CbCr.Name = "CbCr"
        Me.CbCr.Size = New System.Drawing.Size(41, 17)
        Me.CbCr.TabIndex = 2
        Me.CbCr.Text = "CR"
        Me.ToolTip.SetToolTip(Me.CbCr, "send a carrige return after the string")
        Me.CbCr.UseVisualStyleBackColor = True
        '
        'CbLf
        '
        Me.CbLf.AutoSize = True
        Me.CbLf.Location = New System.Drawing.Point(416, 21)
        Me.CbLf.Name = "CbLf"
        Me.CbLf.Size = New System.Drawing.Size(38, 17)
        Me.CbLf.TabIndex = 3
        Me.CbLf.Text = "LF"
        Me.ToolTip.SetToolTip(Me.CbLf, "send a line feed after the string")
        Me.CbLf.UseVisualStyleBackColor = True
        '
        'CbPreString
        '
        Me.CbPreString.AutoSize = True
        Me.CbPreString.Location = New System.Drawing.Point(6, 22)
        Me.CbPreString.Name = "CbPreString"
        Me.CbPreString.Size = New System.Drawing.Size(15, 14)
        Me.CbPreString.TabIndex = 0
        Me.ToolTip.SetToolTip(Me.CbPreString, "send a string before programming, to trigger the bootloader")
        Me.CbPreString.UseVisualStyleBackColor = True
        '
        'TbString
        '
        Me.TbString.Location = New System.Drawing.Point(27, 19)
        Me.TbString.Name = "TbString"
        Me.TbString.Size = New System.Drawing.Size(336, 20)
        Me.TbString.TabIndex = 1
        Me.ToolTip.SetToolTip(Me.TbString, "enter the string to send")
        '
        'TbStatus
        '
        Me.TbStatus.BackColor = System.Drawing.SystemColors.Window
        Me.TbStatus.Location = New System.Drawing.Point(12, 181)
        Me.TbStatus.MaxLength = 1000000
        Me.TbStatus.Multiline = True
        Me.TbStatus.Name = "TbStatus"
        Me.TbStatus.ReadOnly = True
        Me.TbStatus.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TbStatus.Size = New System.Drawing.Size(600, 249)
        Me.TbStatus.TabIndex = 3
        Me.TbStatus.TabStop = False
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.Filter = "Hex-File (*.hex)|*.hex|All Files (*.*)|*.*"
        Me.OpenFileDialog.InitialDirectory = """C:\"""
        '
        'FolderBrowserDialog
        '
        Me.FolderBrowserDialog.Description = "select Flip path"
        Me.FolderBrowserDialog.RootFolder = System.Environment.SpecialFolder.MyComputer
        Me.FolderBrowserDialog.ShowNewFolderButton = False
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 442)
        Me.Controls.Add(Me.TbStatus)
        Me.Controls.Add(Me.GbString)
        Me.Controls.Add(Me.GbPort)
        Me.Controls.Add(Me.GbFile)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(640, 480)
        Me.MinimumSize = New System.Drawing.Size(640, 480)
        Me.Name = "FrmMain"
        Me.Text = "XPLAINED GUI"
        Me.GbFile.ResumeLayout(False)
        Me.GbFile.PerformLayout()
        Me.GbPort.ResumeLayout(False)
        Me.GbString.ResumeLayout(False)
        Me.GbString.PerformLayout()
        CType(Me.NudWait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GbFile As System.Windows.Forms.GroupBox
    Friend WithEvents BtProg As System.Windows.Forms.Button
    Friend WithEvents BtOpen As System.Windows.Forms.Button
    Friend WithEvents TbFile As System.Windows.Forms.TextBox
    Friend WithEvents GbPort As System.Windows.Forms.GroupBox
    Friend WithEvents BtRefresh As System.Windows.Forms.Button
    Friend WithEvents CombPort As System.Windows.Forms.ComboBox
    Friend WithEvents GbString As System.Windows.Forms.GroupBox
    Friend WithEvents CbCr As System.Windows.Forms.CheckBox
    Friend WithEvents CbLf As System.Windows.Forms.CheckBox
    Friend WithEvents CbPreString As System.Windows.Forms.CheckBox
    Friend WithEvents TbString As System.Windows.Forms.TextBox
    Friend WithEvents TbStatus As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NudWait As System.Windows.Forms.NumericUpDown
    Friend WithEvents CombBaud As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip

End Class
