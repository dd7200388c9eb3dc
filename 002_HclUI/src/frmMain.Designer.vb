Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.systemTrayMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.systemTrayMenuOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.systemTrayMenuStartStop = New System.Windows.Forms.ToolStripMenuItem()
        Me.systemTrayMenuRestart = New System.Windows.Forms.ToolStripMenuItem()
        Me.systemTrayMenuShowReport = New System.Windows.Forms.ToolStripMenuItem()
        Me.systemTrayMenuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtDebugWindow = New System.Windows.Forms.TextBox()
        Me.checkBoxMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.listboxMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenFileMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.openDefaultProgram = New System.Windows.Forms.ToolStripMenuItem()
        Me.openAnalysis = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.checkBoxMenuSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.checkBoxMenuRead = New System.Windows.Forms.ToolStripMenuItem()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.timerKermit = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabSettings = New System.Windows.Forms.TabPage()
        Me.chkErase = New System.Windows.Forms.CheckBox()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.tabFiles = New System.Windows.Forms.TabPage()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.TabCaliper = New System.Windows.Forms.TabPage()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.txtCaliperApplicationFolder = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.TabSimulator = New System.Windows.Forms.TabPage()
        Me.chkAutoStart = New System.Windows.Forms.CheckBox()
        Me.TabControl3 = New System.Windows.Forms.TabControl()
        Me.SimulatorM2 = New System.Windows.Forms.TabPage()
        Me.gbLength = New System.Windows.Forms.GroupBox()
        Me.NumericUpDown4 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown3 = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.gbDiameter = New System.Windows.Forms.GroupBox()
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SimulatorM3 = New System.Windows.Forms.TabPage()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.NumericUpDown7 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown8 = New System.Windows.Forms.NumericUpDown()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.ComboBox5 = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.NumericUpDown5 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown6 = New System.Windows.Forms.NumericUpDown()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ComboBox4 = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.chkSimulatorM2 = New System.Windows.Forms.CheckBox()
        Me.chkSimulatorM3 = New System.Windows.Forms.CheckBox()
        Me.TabAdaptiivinen = New System.Windows.Forms.TabPage()
        Me.chkEnableAdaptiivinen = New System.Windows.Forms.CheckBox()
        Me.chkShowDebugWindow = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.tabHCL = New System.Windows.Forms.TabPage()
        Me.btnSaveLogData = New System.Windows.Forms.Button()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnPtlLista = New System.Windows.Forms.Button()
        Me.btnInitializeEngine = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.btnBrowseWriteFolderAuditor = New System.Windows.Forms.Button()
        Me.btnBrowseReadFolderAuditor = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtPathWriteToAuditor = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtPathReadFromAuditor = New System.Windows.Forms.TextBox()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnBrowseWriteFolder = New System.Windows.Forms.Button()
        Me.txtPathWriteTo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnBrowseReadFolder = New System.Windows.Forms.Button()
        Me.txtPathReadFrom = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cmbCaliperPort = New System.Windows.Forms.ComboBox()
        Me.txtError = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ManualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tcOffice = New System.Windows.Forms.TabControl()
        Me.tcOffice_Caliper = New System.Windows.Forms.TabPage()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.tcOffice_Loader = New System.Windows.Forms.TabPage()
        Me.btnHex = New System.Windows.Forms.Button()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.cmbSerialPort = New System.Windows.Forms.ComboBox()
        Me.lblHexLataus = New System.Windows.Forms.Label()
        Me.cmdAsenna = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cmdPolku = New System.Windows.Forms.ComboBox()
        Me.tcOffice_Settings = New System.Windows.Forms.TabPage()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.cmbAdaptiiviset = New System.Windows.Forms.ComboBox()
        Me.SerialPort2 = New System.IO.Ports.SerialPort(Me.components)
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.systemTrayMenu.SuspendLayout()
        Me.listboxMenu.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.tabSettings.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.tabFiles.SuspendLayout()
        Me.TabCaliper.SuspendLayout()
        Me.TabSimulator.SuspendLayout()
        Me.TabControl3.SuspendLayout()
        Me.SimulatorM2.SuspendLayout()
        Me.gbLength.SuspendLayout()
        CType(Me.NumericUpDown4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDiameter.SuspendLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SimulatorM3.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        CType(Me.NumericUpDown7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox7.SuspendLayout()
        CType(Me.NumericUpDown5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabAdaptiivinen.SuspendLayout()
        Me.tabHCL.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.tcOffice.SuspendLayout()
        Me.tcOffice_Caliper.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcOffice_Loader.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.tcOffice_Settings.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.NotifyIcon1.ContextMenuStrip = Me.systemTrayMenu
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "HCL"
        '
        'systemTrayMenu
        '
        Me.systemTrayMenu.BackColor = System.Drawing.SystemColors.Control
        Me.systemTrayMenu.ImageScalingSize = New System.Drawing.Size(MAXOHJE, MAXOHJE)
        Me.systemTrayMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.systemTrayMenuOpen, Me.systemTrayMenuStartStop, Me.systemTrayMenuRestart, Me.systemTrayMenuShowReport, Me.systemTrayMenuExit})
        Me.systemTrayMenu.Name = "systemTrayMenu"
        Me.systemTrayMenu.Size = New System.Drawing.Size(130, 124)
        '
        'systemTrayMenuOpen
        '
        Me.systemTrayMenuOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.systemTrayMenuOpen.Name = "systemTrayMenuOpen"
        Me.systemTrayMenuOpen.Size = New System.Drawing.Size(129, 24)
        Me.systemTrayMenuOpen.Text = "Open"
        '
        'systemTrayMenuStartStop
        '
        Me.systemTrayMenuStartStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.systemTrayMenuStartStop.Name = "systemTrayMenuStartStop"
        Me.systemTrayMenuStartStop.Size = New System.Drawing.Size(129, 24)
        Me.systemTrayMenuStartStop.Tag = "0"
        Me.systemTrayMenuStartStop.Text = "Stop"
        '
        'systemTrayMenuRestart
        '
        Me.systemTrayMenuRestart.Name = "systemTrayMenuRestart"
        Me.systemTrayMenuRestart.Size = New System.Drawing.Size(129, 24)
        Me.systemTrayMenuRestart.Text = "Restart"
        Me.systemTrayMenuRestart.Visible = False
        '
        'systemTrayMenuShowReport
        '
        Me.systemTrayMenuShowReport.Name = "systemTrayMenuShowReport"
        Me.systemTrayMenuShowReport.Size = New System.Drawing.Size(129, 24)
        Me.systemTrayMenuShowReport.Text = "Reports"
        '
        'systemTrayMenuExit
        '
        Me.systemTrayMenuExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.systemTrayMenuExit.Name = "systemTrayMenuExit"
        Me.systemTrayMenuExit.Size = New System.Drawing.Size(129, 24)
        Me.systemTrayMenuExit.Text = "Exit"
        '
        'txtDebugWindow
        '
        Me.txtDebugWindow.Location = New System.Drawing.Point(17, 473)
        Me.txtDebugWindow.Multiline = True
        Me.txtDebugWindow.Name = "txtDebugWindow"
        Me.txtDebugWindow.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDebugWindow.Size = New System.Drawing.Size(124, 57)
        Me.txtDebugWindow.TabIndex = 16
        '
        'checkBoxMenu
        '
        Me.checkBoxMenu.ImageScalingSize = New System.Drawing.Size(MAXOHJE, MAXOHJE)
        Me.checkBoxMenu.Name = "checkBoxMenu"
        Me.checkBoxMenu.Size = New System.Drawing.Size(61, 4)
        '
        'listboxMenu
        '
        Me.listboxMenu.ImageScalingSize = New System.Drawing.Size(MAXOHJE, MAXOHJE)
        Me.listboxMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenFileMenuItem, Me.AddMenuItem, Me.DeleteMenuItem})
        Me.listboxMenu.Name = "listboxMenu"
        Me.listboxMenu.Size = New System.Drawing.Size(207, 76)
        '
        'OpenFileMenuItem
        '
        Me.OpenFileMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.openDefaultProgram, Me.openAnalysis})
        Me.OpenFileMenuItem.Name = "OpenFileMenuItem"
        Me.OpenFileMenuItem.Size = New System.Drawing.Size(206, 24)
        Me.OpenFileMenuItem.Text = "Open file"
        '
        'openDefaultProgram
        '
        Me.openDefaultProgram.Name = "openDefaultProgram"
        Me.openDefaultProgram.Size = New System.Drawing.Size(203, 26)
        Me.openDefaultProgram.Text = "Default program"
        '
        'openAnalysis
        '
        Me.openAnalysis.Name = "openAnalysis"
        Me.openAnalysis.Size = New System.Drawing.Size(203, 26)
        Me.openAnalysis.Text = "Analysis"
        '
        'AddMenuItem
        '
        Me.AddMenuItem.Name = "AddMenuItem"
        Me.AddMenuItem.Size = New System.Drawing.Size(206, 24)
        Me.AddMenuItem.Text = "Add file to list"
        '
        'DeleteMenuItem
        '
        Me.DeleteMenuItem.Name = "DeleteMenuItem"
        Me.DeleteMenuItem.Size = New System.Drawing.Size(206, 24)
        Me.DeleteMenuItem.Text = "Delete file from list"
        '
        'checkBoxMenuSave
        '
        Me.checkBoxMenuSave.Name = "checkBoxMenuSave"
        Me.checkBoxMenuSave.Size = New System.Drawing.Size(32, 19)
        '
        'checkBoxMenuRead
        '
        Me.checkBoxMenuRead.Name = "checkBoxMenuRead"
        Me.checkBoxMenuRead.Size = New System.Drawing.Size(32, 19)
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(MAXOHJE, MAXOHJE)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 793)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(522, 25)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 17
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.AutoSize = False
        Me.ToolStripStatusLabel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(120, 19)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.AutoSize = False
        Me.ToolStripStatusLabel2.BorderStyle = System.Windows.Forms.Border3DStyle.Raised
        Me.ToolStripStatusLabel2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(124, 19)
        Me.ToolStripStatusLabel2.Text = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'tabSettings
        '
        Me.tabSettings.BackColor = System.Drawing.SystemColors.Control
        Me.tabSettings.ContextMenuStrip = Me.checkBoxMenu
        Me.tabSettings.Controls.Add(Me.chkErase)
        Me.tabSettings.Controls.Add(Me.TabControl2)
        Me.tabSettings.Controls.Add(Me.chkShowDebugWindow)
        Me.tabSettings.Controls.Add(Me.CheckBox5)
        Me.tabSettings.Controls.Add(Me.CheckBox2)
        Me.tabSettings.Location = New System.Drawing.Point(4, 29)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSettings.Size = New System.Drawing.Size(502, 420)
        Me.tabSettings.TabIndex = 1
        Me.tabSettings.Text = "Settings"
        '
        'chkErase
        '
        Me.chkErase.AutoSize = True
        Me.chkErase.Location = New System.Drawing.Point(199, 36)
        Me.chkErase.Name = "chkErase"
        Me.chkErase.Size = New System.Drawing.Size(116, 24)
        Me.chkErase.TabIndex = 108
        Me.chkErase.Text = "Start Erase"
        Me.chkErase.UseVisualStyleBackColor = True
        Me.chkErase.Visible = False
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.tabFiles)
        Me.TabControl2.Controls.Add(Me.TabCaliper)
        Me.TabControl2.Controls.Add(Me.TabSimulator)
        Me.TabControl2.Controls.Add(Me.TabAdaptiivinen)
        Me.TabControl2.Location = New System.Drawing.Point(6, 66)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(437, 348)
        Me.TabControl2.TabIndex = 106
        '
        'tabFiles
        '
        Me.tabFiles.BackColor = System.Drawing.SystemColors.Control
        Me.tabFiles.Controls.Add(Me.CheckBox1)
        Me.tabFiles.Controls.Add(Me.CheckBox6)
        Me.tabFiles.Controls.Add(Me.Button2)
        Me.tabFiles.Controls.Add(Me.ListBox1)
        Me.tabFiles.Controls.Add(Me.Button11)
        Me.tabFiles.Location = New System.Drawing.Point(4, 29)
        Me.tabFiles.Name = "tabFiles"
        Me.tabFiles.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFiles.Size = New System.Drawing.Size(429, 315)
        Me.tabFiles.TabIndex = 0
        Me.tabFiles.Text = "Files"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(231, 28)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(146, 24)
        Me.CheckBox1.TabIndex = 102
        Me.CheckBox1.Text = "ToimintaTapa 1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox6
        '
        Me.CheckBox6.AutoSize = True
        Me.CheckBox6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox6.Location = New System.Drawing.Point(231, 8)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(200, 21)
        Me.CheckBox6.TabIndex = 101
        Me.CheckBox6.Text = "Open hqc file after transfer"
        Me.CheckBox6.UseVisualStyleBackColor = True
        Me.CheckBox6.Visible = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(6, 6)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(114, 46)
        Me.Button2.TabIndex = 98
        Me.Button2.Text = "Delete Files"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.ContextMenuStrip = Me.listboxMenu
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = MAXOHJE
        Me.ListBox1.Location = New System.Drawing.Point(6, 58)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(417, 204)
        Me.ListBox1.TabIndex = 100
        '
        'Button11
        '
        Me.Button11.Location = New System.Drawing.Point(126, 6)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(95, 46)
        Me.Button11.TabIndex = 99
        Me.Button11.Text = "List Files"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'TabCaliper
        '
        Me.TabCaliper.BackColor = System.Drawing.SystemColors.Control
        Me.TabCaliper.Controls.Add(Me.Label6)
        Me.TabCaliper.Controls.Add(Me.Button12)
        Me.TabCaliper.Controls.Add(Me.Button5)
        Me.TabCaliper.Controls.Add(Me.Button6)
        Me.TabCaliper.Controls.Add(Me.txtCaliperApplicationFolder)
        Me.TabCaliper.Controls.Add(Me.Label5)
        Me.TabCaliper.Controls.Add(Me.Button4)
        Me.TabCaliper.Controls.Add(Me.Button1)
        Me.TabCaliper.Controls.Add(Me.Button3)
        Me.TabCaliper.Location = New System.Drawing.Point(4, 29)
        Me.TabCaliper.Name = "TabCaliper"
        Me.TabCaliper.Padding = New System.Windows.Forms.Padding(3)
        Me.TabCaliper.Size = New System.Drawing.Size(429, 315)
        Me.TabCaliper.TabIndex = 1
        Me.TabCaliper.Text = "Caliper"
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Location = New System.Drawing.Point(165, 145)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(247, 25)
        Me.Label6.TabIndex = 106
        Me.Label6.Text = "caliper application status"
        '
        'Button12
        '
        Me.Button12.Enabled = False
        Me.Button12.Location = New System.Drawing.Point(10, 191)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(149, 61)
        Me.Button12.TabIndex = 105
        Me.Button12.Text = "Erase Caliper Memory"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(8, 127)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(151, 58)
        Me.Button5.TabIndex = 95
        Me.Button5.Text = "Caliper Version"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(246, 10)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(155, 50)
        Me.Button6.TabIndex = 94
        Me.Button6.Text = "Update Caliper application"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'txtCaliperApplicationFolder
        '
        Me.txtCaliperApplicationFolder.Location = New System.Drawing.Point(7, 95)
        Me.txtCaliperApplicationFolder.Name = "txtCaliperApplicationFolder"
        Me.txtCaliperApplicationFolder.Size = New System.Drawing.Size(363, 26)
        Me.txtCaliperApplicationFolder.TabIndex = 91
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 76)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(218, MAXOHJE)
        Me.Label5.TabIndex = 92
        Me.Label5.Text = "Caliper application (hex-file)"
        '
        'Button4
        '
        Me.Button4.Image = My.Resources.Resources.Folder
        Me.Button4.Location = New System.Drawing.Point(377, 92)
        Me.Button4.Margin = New System.Windows.Forms.Padding(4)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(39, 32)
        Me.Button4.TabIndex = 93
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(6, 10)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(114, 50)
        Me.Button1.TabIndex = 81
        Me.Button1.Text = "Send settings to caliper"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(126, 10)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(114, 50)
        Me.Button3.TabIndex = 82
        Me.Button3.Text = "Read settings from caliper"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'TabSimulator
        '
        Me.TabSimulator.BackColor = System.Drawing.SystemColors.Control
        Me.TabSimulator.Controls.Add(Me.chkAutoStart)
        Me.TabSimulator.Controls.Add(Me.TabControl3)
        Me.TabSimulator.Controls.Add(Me.chkSimulatorM2)
        Me.TabSimulator.Controls.Add(Me.chkSimulatorM3)
        Me.TabSimulator.Location = New System.Drawing.Point(4, 29)
        Me.TabSimulator.Name = "TabSimulator"
        Me.TabSimulator.Padding = New System.Windows.Forms.Padding(3)
        Me.TabSimulator.Size = New System.Drawing.Size(429, 315)
        Me.TabSimulator.TabIndex = 3
        Me.TabSimulator.Text = "Simulator"
        '
        'chkAutoStart
        '
        Me.chkAutoStart.AutoSize = True
        Me.chkAutoStart.Location = New System.Drawing.Point(279, 6)
        Me.chkAutoStart.Name = "chkAutoStart"
        Me.chkAutoStart.Size = New System.Drawing.Size(106, 24)
        Me.chkAutoStart.TabIndex = 109
        Me.chkAutoStart.Text = "Auto Start"
        Me.chkAutoStart.UseVisualStyleBackColor = True
        '
        'TabControl3
        '
        Me.TabControl3.Controls.Add(Me.SimulatorM2)
        Me.TabControl3.Controls.Add(Me.SimulatorM3)
        Me.TabControl3.Location = New System.Drawing.Point(3, 33)
        Me.TabControl3.Name = "TabControl3"
        Me.TabControl3.SelectedIndex = 0
        Me.TabControl3.Size = New System.Drawing.Size(420, 276)
        Me.TabControl3.TabIndex = 108
        '
        'SimulatorM2
        '
        Me.SimulatorM2.BackColor = System.Drawing.SystemColors.Control
        Me.SimulatorM2.Controls.Add(Me.gbLength)
        Me.SimulatorM2.Controls.Add(Me.gbDiameter)
        Me.SimulatorM2.Location = New System.Drawing.Point(4, 29)
        Me.SimulatorM2.Name = "SimulatorM2"
        Me.SimulatorM2.Padding = New System.Windows.Forms.Padding(3)
        Me.SimulatorM2.Size = New System.Drawing.Size(412, 243)
        Me.SimulatorM2.TabIndex = 0
        Me.SimulatorM2.Text = "Simulator M2"
        '
        'gbLength
        '
        Me.gbLength.Controls.Add(Me.NumericUpDown4)
        Me.gbLength.Controls.Add(Me.NumericUpDown3)
        Me.gbLength.Controls.Add(Me.Label11)
        Me.gbLength.Controls.Add(Me.ComboBox2)
        Me.gbLength.Controls.Add(Me.Label4)
        Me.gbLength.Location = New System.Drawing.Point(6, 122)
        Me.gbLength.Name = "gbLength"
        Me.gbLength.Size = New System.Drawing.Size(393, 110)
        Me.gbLength.TabIndex = 104
        Me.gbLength.TabStop = False
        Me.gbLength.Text = "Length"
        '
        'NumericUpDown4
        '
        Me.NumericUpDown4.Location = New System.Drawing.Point(183, 66)
        Me.NumericUpDown4.Name = "NumericUpDown4"
        Me.NumericUpDown4.Size = New System.Drawing.Size(41, 26)
        Me.NumericUpDown4.TabIndex = 6
        '
        'NumericUpDown3
        '
        Me.NumericUpDown3.Location = New System.Drawing.Point(116, 66)
        Me.NumericUpDown3.Name = "NumericUpDown3"
        Me.NumericUpDown3.Size = New System.Drawing.Size(41, 26)
        Me.NumericUpDown3.TabIndex = 5
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 68)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(104, MAXOHJE)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "Value Range"
        '
        'ComboBox2
        '
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Items.AddRange(New Object() {"Harvester diameter +/- solid value", "Harvester diameter +/- random value"})
        Me.ComboBox2.Location = New System.Drawing.Point(78, 29)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(314, 28)
        Me.ComboBox2.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 32)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, MAXOHJE)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Method"
        '
        'gbDiameter
        '
        Me.gbDiameter.Controls.Add(Me.NumericUpDown2)
        Me.gbDiameter.Controls.Add(Me.NumericUpDown1)
        Me.gbDiameter.Controls.Add(Me.Label10)
        Me.gbDiameter.Controls.Add(Me.ComboBox1)
        Me.gbDiameter.Controls.Add(Me.Label3)
        Me.gbDiameter.Location = New System.Drawing.Point(6, 6)
        Me.gbDiameter.Name = "gbDiameter"
        Me.gbDiameter.Size = New System.Drawing.Size(396, 110)
        Me.gbDiameter.TabIndex = 103
        Me.gbDiameter.TabStop = False
        Me.gbDiameter.Text = "Diameter"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.Location = New System.Drawing.Point(183, 66)
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(41, 26)
        Me.NumericUpDown2.TabIndex = 4
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(116, 66)
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(41, 26)
        Me.NumericUpDown1.TabIndex = 3
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 68)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(104, MAXOHJE)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Value Range"
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"Harvester diameter +/- solid value", "Harvester diameter +/- random value"})
        Me.ComboBox1.Location = New System.Drawing.Point(78, 29)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(314, 28)
        Me.ComboBox1.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, MAXOHJE)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Method"
        '
        'SimulatorM3
        '
        Me.SimulatorM3.BackColor = System.Drawing.SystemColors.Control
        Me.SimulatorM3.Controls.Add(Me.GroupBox8)
        Me.SimulatorM3.Controls.Add(Me.GroupBox7)
        Me.SimulatorM3.Location = New System.Drawing.Point(4, 29)
        Me.SimulatorM3.Name = "SimulatorM3"
        Me.SimulatorM3.Padding = New System.Windows.Forms.Padding(3)
        Me.SimulatorM3.Size = New System.Drawing.Size(412, 243)
        Me.SimulatorM3.TabIndex = 1
        Me.SimulatorM3.Text = "Simulator M3"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.NumericUpDown7)
        Me.GroupBox8.Controls.Add(Me.NumericUpDown8)
        Me.GroupBox8.Controls.Add(Me.Label17)
        Me.GroupBox8.Controls.Add(Me.ComboBox5)
        Me.GroupBox8.Controls.Add(Me.Label18)
        Me.GroupBox8.Location = New System.Drawing.Point(6, 122)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(393, 110)
        Me.GroupBox8.TabIndex = 105
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Length"
        '
        'NumericUpDown7
        '
        Me.NumericUpDown7.Location = New System.Drawing.Point(116, 66)
        Me.NumericUpDown7.Name = "NumericUpDown7"
        Me.NumericUpDown7.Size = New System.Drawing.Size(41, 26)
        Me.NumericUpDown7.TabIndex = 6
        '
        'NumericUpDown8
        '
        Me.NumericUpDown8.Location = New System.Drawing.Point(183, 66)
        Me.NumericUpDown8.Name = "NumericUpDown8"
        Me.NumericUpDown8.Size = New System.Drawing.Size(41, 26)
        Me.NumericUpDown8.TabIndex = 5
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 68)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(104, MAXOHJE)
        Me.Label17.TabIndex = 3
        Me.Label17.Text = "Value Range"
        '
        'ComboBox5
        '
        Me.ComboBox5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox5.FormattingEnabled = True
        Me.ComboBox5.Items.AddRange(New Object() {"Harvester diameter +/- solid value", "Harvester diameter +/- random value"})
        Me.ComboBox5.Location = New System.Drawing.Point(78, 29)
        Me.ComboBox5.Name = "ComboBox5"
        Me.ComboBox5.Size = New System.Drawing.Size(314, 28)
        Me.ComboBox5.TabIndex = 2
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 32)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(64, MAXOHJE)
        Me.Label18.TabIndex = 1
        Me.Label18.Text = "Method"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.NumericUpDown5)
        Me.GroupBox7.Controls.Add(Me.NumericUpDown6)
        Me.GroupBox7.Controls.Add(Me.Label13)
        Me.GroupBox7.Controls.Add(Me.ComboBox4)
        Me.GroupBox7.Controls.Add(Me.Label14)
        Me.GroupBox7.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(396, 110)
        Me.GroupBox7.TabIndex = 104
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Diameter"
        '
        'NumericUpDown5
        '
        Me.NumericUpDown5.Location = New System.Drawing.Point(116, 66)
        Me.NumericUpDown5.Name = "NumericUpDown5"
        Me.NumericUpDown5.Size = New System.Drawing.Size(41, 26)
        Me.NumericUpDown5.TabIndex = 4
        '
        'NumericUpDown6
        '
        Me.NumericUpDown6.Location = New System.Drawing.Point(183, 66)
        Me.NumericUpDown6.Name = "NumericUpDown6"
        Me.NumericUpDown6.Size = New System.Drawing.Size(41, 26)
        Me.NumericUpDown6.TabIndex = 3
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 68)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(104, MAXOHJE)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Value Range"
        '
        'ComboBox4
        '
        Me.ComboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox4.FormattingEnabled = True
        Me.ComboBox4.Items.AddRange(New Object() {"Harvester diameter +/- solid value", "Harvester diameter +/- random value"})
        Me.ComboBox4.Location = New System.Drawing.Point(78, 29)
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Size = New System.Drawing.Size(314, 28)
        Me.ComboBox4.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 32)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(64, MAXOHJE)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Method"
        '
        'chkSimulatorM2
        '
        Me.chkSimulatorM2.AutoSize = True
        Me.chkSimulatorM2.Location = New System.Drawing.Point(13, 6)
        Me.chkSimulatorM2.Name = "chkSimulatorM2"
        Me.chkSimulatorM2.Size = New System.Drawing.Size(130, 24)
        Me.chkSimulatorM2.TabIndex = 107
        Me.chkSimulatorM2.Text = "Simulator M2"
        Me.chkSimulatorM2.UseVisualStyleBackColor = True
        '
        'chkSimulatorM3
        '
        Me.chkSimulatorM3.AutoSize = True
        Me.chkSimulatorM3.Location = New System.Drawing.Point(149, 6)
        Me.chkSimulatorM3.Name = "chkSimulatorM3"
        Me.chkSimulatorM3.Size = New System.Drawing.Size(130, 24)
        Me.chkSimulatorM3.TabIndex = 106
        Me.chkSimulatorM3.Text = "Simulator M3"
        Me.chkSimulatorM3.UseVisualStyleBackColor = True
        '
        'TabAdaptiivinen
        '
        Me.TabAdaptiivinen.BackColor = System.Drawing.SystemColors.Control
        Me.TabAdaptiivinen.Controls.Add(Me.chkEnableAdaptiivinen)
        Me.TabAdaptiivinen.Location = New System.Drawing.Point(4, 29)
        Me.TabAdaptiivinen.Name = "TabAdaptiivinen"
        Me.TabAdaptiivinen.Padding = New System.Windows.Forms.Padding(3)
        Me.TabAdaptiivinen.Size = New System.Drawing.Size(429, 315)
        Me.TabAdaptiivinen.TabIndex = 4
        Me.TabAdaptiivinen.Text = "Adaptiivinen"
        '
        'chkEnableAdaptiivinen
        '
        Me.chkEnableAdaptiivinen.AutoSize = True
        Me.chkEnableAdaptiivinen.Location = New System.Drawing.Point(22, 16)
        Me.chkEnableAdaptiivinen.Name = "chkEnableAdaptiivinen"
        Me.chkEnableAdaptiivinen.Size = New System.Drawing.Size(252, 24)
        Me.chkEnableAdaptiivinen.TabIndex = 4
        Me.chkEnableAdaptiivinen.Text = "Adaptiivinen mittaus käytössä"
        Me.chkEnableAdaptiivinen.UseVisualStyleBackColor = True
        '
        'chkShowDebugWindow
        '
        Me.chkShowDebugWindow.AutoSize = True
        Me.chkShowDebugWindow.Location = New System.Drawing.Point(7, 6)
        Me.chkShowDebugWindow.Name = "chkShowDebugWindow"
        Me.chkShowDebugWindow.Size = New System.Drawing.Size(190, 24)
        Me.chkShowDebugWindow.TabIndex = 88
        Me.chkShowDebugWindow.Text = "Show Debug Window"
        Me.chkShowDebugWindow.UseVisualStyleBackColor = True
        '
        'CheckBox5
        '
        Me.CheckBox5.AutoSize = True
        Me.CheckBox5.Location = New System.Drawing.Point(7, 36)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(206, 24)
        Me.CheckBox5.TabIndex = 105
        Me.CheckBox5.Text = "Disable Schema Check"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(199, 6)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(124, 24)
        Me.CheckBox2.TabIndex = 93
        Me.CheckBox2.Text = "Stay On Top"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'tabHCL
        '
        Me.tabHCL.BackColor = System.Drawing.SystemColors.Control
        Me.tabHCL.Controls.Add(Me.btnSaveLogData)
        Me.tabHCL.Controls.Add(Me.lblWarning)
        Me.tabHCL.Controls.Add(Me.btnReset)
        Me.tabHCL.Controls.Add(Me.btnPtlLista)
        Me.tabHCL.Controls.Add(Me.btnInitializeEngine)
        Me.tabHCL.Controls.Add(Me.GroupBox5)
        Me.tabHCL.Controls.Add(Me.btnStart)
        Me.tabHCL.Controls.Add(Me.GroupBox1)
        Me.tabHCL.Controls.Add(Me.GroupBox3)
        Me.tabHCL.Controls.Add(Me.txtError)
        Me.tabHCL.Location = New System.Drawing.Point(4, 29)
        Me.tabHCL.Margin = New System.Windows.Forms.Padding(4)
        Me.tabHCL.Name = "tabHCL"
        Me.tabHCL.Padding = New System.Windows.Forms.Padding(4)
        Me.tabHCL.Size = New System.Drawing.Size(502, 420)
        Me.tabHCL.TabIndex = 0
        Me.tabHCL.Text = "Harvester Calibration Loader"
        '
        'btnSaveLogData
        '
        Me.btnSaveLogData.Location = New System.Drawing.Point(275, 347)
        Me.btnSaveLogData.Name = "btnSaveLogData"
        Me.btnSaveLogData.Size = New System.Drawing.Size(100, 56)
        Me.btnSaveLogData.TabIndex = 23
        Me.btnSaveLogData.Text = "Save log-file"
        Me.btnSaveLogData.UseVisualStyleBackColor = True
        Me.btnSaveLogData.Visible = False
        '
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.Location = New System.Drawing.Point(21, 21)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(0, MAXOHJE)
        Me.lblWarning.TabIndex = 22
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(221, 381)
        Me.btnReset.Margin = New System.Windows.Forms.Padding(4)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(100, 52)
        Me.btnReset.TabIndex = 21
        Me.btnReset.Text = "Erase Caliper Memory"
        Me.btnReset.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnPtlLista
        '
        Me.btnPtlLista.Location = New System.Drawing.Point(221, 320)
        Me.btnPtlLista.Name = "btnPtlLista"
        Me.btnPtlLista.Size = New System.Drawing.Size(100, 54)
        Me.btnPtlLista.TabIndex = MAXOHJE
        Me.btnPtlLista.Text = "PTL-lista"
        Me.btnPtlLista.UseVisualStyleBackColor = True
        '
        'btnInitializeEngine
        '
        Me.btnInitializeEngine.Location = New System.Drawing.Point(341, 383)
        Me.btnInitializeEngine.Margin = New System.Windows.Forms.Padding(4)
        Me.btnInitializeEngine.Name = "btnInitializeEngine"
        Me.btnInitializeEngine.Size = New System.Drawing.Size(100, 52)
        Me.btnInitializeEngine.TabIndex = 19
        Me.btnInitializeEngine.Text = "Initialize"
        Me.btnInitializeEngine.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnInitializeEngine.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.btnBrowseWriteFolderAuditor)
        Me.GroupBox5.Controls.Add(Me.btnBrowseReadFolderAuditor)
        Me.GroupBox5.Controls.Add(Me.Label9)
        Me.GroupBox5.Controls.Add(Me.txtPathWriteToAuditor)
        Me.GroupBox5.Controls.Add(Me.Label8)
        Me.GroupBox5.Controls.Add(Me.txtPathReadFromAuditor)
        Me.GroupBox5.Location = New System.Drawing.Point(8, 179)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(446, 136)
        Me.GroupBox5.TabIndex = 18
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "GroupBox5"
        '
        'btnBrowseWriteFolderAuditor
        '
        Me.btnBrowseWriteFolderAuditor.Image = My.Resources.Resources.Folder
        Me.btnBrowseWriteFolderAuditor.Location = New System.Drawing.Point(388, 93)
        Me.btnBrowseWriteFolderAuditor.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBrowseWriteFolderAuditor.Name = "btnBrowseWriteFolderAuditor"
        Me.btnBrowseWriteFolderAuditor.Size = New System.Drawing.Size(39, 31)
        Me.btnBrowseWriteFolderAuditor.TabIndex = 15
        Me.btnBrowseWriteFolderAuditor.UseVisualStyleBackColor = True
        '
        'btnBrowseReadFolderAuditor
        '
        Me.btnBrowseReadFolderAuditor.Image = My.Resources.Resources.Folder
        Me.btnBrowseReadFolderAuditor.Location = New System.Drawing.Point(388, 46)
        Me.btnBrowseReadFolderAuditor.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBrowseReadFolderAuditor.Name = "btnBrowseReadFolderAuditor"
        Me.btnBrowseReadFolderAuditor.Size = New System.Drawing.Size(39, 32)
        Me.btnBrowseReadFolderAuditor.TabIndex = 14
        Me.btnBrowseReadFolderAuditor.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(14, 77)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(142, MAXOHJE)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Write file to folder"
        '
        'txtPathWriteToAuditor
        '
        Me.txtPathWriteToAuditor.Location = New System.Drawing.Point(17, 97)
        Me.txtPathWriteToAuditor.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPathWriteToAuditor.Name = "txtPathWriteToAuditor"
        Me.txtPathWriteToAuditor.Size = New System.Drawing.Size(363, 26)
        Me.txtPathWriteToAuditor.TabIndex = 11
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(14, 31)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(161, MAXOHJE)
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "Read file from folder"
        '
        'txtPathReadFromAuditor
        '
        Me.txtPathReadFromAuditor.Location = New System.Drawing.Point(17, 51)
        Me.txtPathReadFromAuditor.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPathReadFromAuditor.Name = "txtPathReadFromAuditor"
        Me.txtPathReadFromAuditor.Size = New System.Drawing.Size(363, 26)
        Me.txtPathReadFromAuditor.TabIndex = 10
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(341, 322)
        Me.btnStart.Margin = New System.Windows.Forms.Padding(4)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(100, 52)
        Me.btnStart.TabIndex = 15
        Me.btnStart.Text = "Start"
        Me.btnStart.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnBrowseWriteFolder)
        Me.GroupBox1.Controls.Add(Me.txtPathWriteTo)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.btnBrowseReadFolder)
        Me.GroupBox1.Controls.Add(Me.txtPathReadFrom)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 14)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(446, 158)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Connection type"
        '
        'btnBrowseWriteFolder
        '
        Me.btnBrowseWriteFolder.Image = My.Resources.Resources.Folder
        Me.btnBrowseWriteFolder.Location = New System.Drawing.Point(388, 109)
        Me.btnBrowseWriteFolder.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBrowseWriteFolder.Name = "btnBrowseWriteFolder"
        Me.btnBrowseWriteFolder.Size = New System.Drawing.Size(39, 31)
        Me.btnBrowseWriteFolder.TabIndex = 9
        Me.btnBrowseWriteFolder.UseVisualStyleBackColor = True
        '
        'txtPathWriteTo
        '
        Me.txtPathWriteTo.Location = New System.Drawing.Point(17, 113)
        Me.txtPathWriteTo.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPathWriteTo.Name = "txtPathWriteTo"
        Me.txtPathWriteTo.Size = New System.Drawing.Size(363, 26)
        Me.txtPathWriteTo.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 93)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(142, MAXOHJE)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Write file to folder"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 47)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(161, MAXOHJE)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Read file from folder"
        '
        'btnBrowseReadFolder
        '
        Me.btnBrowseReadFolder.Image = My.Resources.Resources.Folder
        Me.btnBrowseReadFolder.Location = New System.Drawing.Point(388, 62)
        Me.btnBrowseReadFolder.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBrowseReadFolder.Name = "btnBrowseReadFolder"
        Me.btnBrowseReadFolder.Size = New System.Drawing.Size(39, 32)
        Me.btnBrowseReadFolder.TabIndex = 2
        Me.btnBrowseReadFolder.UseVisualStyleBackColor = True
        '
        'txtPathReadFrom
        '
        Me.txtPathReadFrom.Location = New System.Drawing.Point(17, 67)
        Me.txtPathReadFrom.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPathReadFrom.Name = "txtPathReadFrom"
        Me.txtPathReadFrom.Size = New System.Drawing.Size(363, 26)
        Me.txtPathReadFrom.TabIndex = 1
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmbCaliperPort)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 322)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox3.Size = New System.Drawing.Size(190, 94)
        Me.GroupBox3.TabIndex = 14
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Caliper Serial Port"
        '
        'cmbCaliperPort
        '
        Me.cmbCaliperPort.BackColor = System.Drawing.SystemColors.Window
        Me.cmbCaliperPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCaliperPort.FormattingEnabled = True
        Me.cmbCaliperPort.Location = New System.Drawing.Point(8, 25)
        Me.cmbCaliperPort.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbCaliperPort.Name = "cmbCaliperPort"
        Me.cmbCaliperPort.Size = New System.Drawing.Size(171, 28)
        Me.cmbCaliperPort.TabIndex = 10
        '
        'txtError
        '
        Me.txtError.Location = New System.Drawing.Point(210, 324)
        Me.txtError.Multiline = True
        Me.txtError.Name = "txtError"
        Me.txtError.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtError.Size = New System.Drawing.Size(146, 78)
        Me.txtError.TabIndex = 24
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.Laptop
        Me.PictureBox1.Location = New System.Drawing.Point(284, 52)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(207, 107)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 25
        Me.PictureBox1.TabStop = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabHCL)
        Me.TabControl1.Controls.Add(Me.tabSettings)
        Me.TabControl1.Location = New System.Drawing.Point(13, 13)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(510, 453)
        Me.TabControl1.TabIndex = 15
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(MAXOHJE, MAXOHJE)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(522, 28)
        Me.MenuStrip1.TabIndex = 18
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(158, 24)
        Me.ToolStripMenuItem1.Text = "ToolStripMenuItem1"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(158, 24)
        Me.ToolStripMenuItem2.Text = "ToolStripMenuItem2"
        '
        'ManualToolStripMenuItem
        '
        Me.ManualToolStripMenuItem.Name = "ManualToolStripMenuItem"
        Me.ManualToolStripMenuItem.Size = New System.Drawing.Size(76, 24)
        Me.ManualToolStripMenuItem.Text = "Manuals"
        '
        'tcOffice
        '
        Me.tcOffice.Controls.Add(Me.tcOffice_Caliper)
        Me.tcOffice.Controls.Add(Me.tcOffice_Loader)
        Me.tcOffice.Controls.Add(Me.tcOffice_Settings)
        Me.tcOffice.Location = New System.Drawing.Point(MAXOHJE, 552)
        Me.tcOffice.Name = "tcOffice"
        Me.tcOffice.SelectedIndex = 0
        Me.tcOffice.Size = New System.Drawing.Size(499, 252)
        Me.tcOffice.TabIndex = 19
        '
        'tcOffice_Caliper
        '
        Me.tcOffice_Caliper.BackColor = System.Drawing.SystemColors.Control
        Me.tcOffice_Caliper.Controls.Add(Me.Label12)
        Me.tcOffice_Caliper.Controls.Add(Me.Button7)
        Me.tcOffice_Caliper.Controls.Add(Me.PictureBox3)
        Me.tcOffice_Caliper.Controls.Add(Me.PictureBox2)
        Me.tcOffice_Caliper.Controls.Add(Me.PictureBox1)
        Me.tcOffice_Caliper.Location = New System.Drawing.Point(4, 29)
        Me.tcOffice_Caliper.Name = "tcOffice_Caliper"
        Me.tcOffice_Caliper.Padding = New System.Windows.Forms.Padding(3)
        Me.tcOffice_Caliper.Size = New System.Drawing.Size(491, 219)
        Me.tcOffice_Caliper.TabIndex = 0
        Me.tcOffice_Caliper.Text = "Siirto mittasaksista"
        '
        'Label12
        '
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label12.Location = New System.Drawing.Point(205, 141)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(260, 57)
        Me.Label12.TabIndex = 29
        Me.Label12.Visible = False
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(3, 149)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(197, 46)
        Me.Button7.TabIndex = 28
        Me.Button7.Text = "Kopio tiedosto"
        Me.Button7.UseVisualStyleBackColor = True
        Me.Button7.Visible = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Location = New System.Drawing.Point(167, 52)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(147, 107)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 27
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.Lantevan_Excaliper_II_näyttö_Small
        Me.PictureBox2.Location = New System.Drawing.Point(5, 52)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(203, 107)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 26
        Me.PictureBox2.TabStop = False
        '
        'tcOffice_Loader
        '
        Me.tcOffice_Loader.BackColor = System.Drawing.SystemColors.Control
        Me.tcOffice_Loader.Controls.Add(Me.btnHex)
        Me.tcOffice_Loader.Controls.Add(Me.Frame3)
        Me.tcOffice_Loader.Controls.Add(Me.lblHexLataus)
        Me.tcOffice_Loader.Controls.Add(Me.cmdAsenna)
        Me.tcOffice_Loader.Controls.Add(Me.ProgressBar1)
        Me.tcOffice_Loader.Controls.Add(Me.Label15)
        Me.tcOffice_Loader.Controls.Add(Me.cmdPolku)
        Me.tcOffice_Loader.Location = New System.Drawing.Point(4, 29)
        Me.tcOffice_Loader.Name = "tcOffice_Loader"
        Me.tcOffice_Loader.Size = New System.Drawing.Size(491, 219)
        Me.tcOffice_Loader.TabIndex = 2
        Me.tcOffice_Loader.Text = "Loader"
        '
        'btnHex
        '
        Me.btnHex.Image = My.Resources.Resources.Folder
        Me.btnHex.Location = New System.Drawing.Point(420, 25)
        Me.btnHex.Margin = New System.Windows.Forms.Padding(4)
        Me.btnHex.Name = "btnHex"
        Me.btnHex.Size = New System.Drawing.Size(39, 32)
        Me.btnHex.TabIndex = 28
        Me.btnHex.UseVisualStyleBackColor = True
        '
        'Frame3
        '
        Me.Frame3.Controls.Add(Me.cmbSerialPort)
        Me.Frame3.Location = New System.Drawing.Point(19, 63)
        Me.Frame3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Frame3.Size = New System.Drawing.Size(330, 86)
        Me.Frame3.TabIndex = 26
        Me.Frame3.TabStop = False
        Me.Frame3.Text = "Port"
        '
        'cmbSerialPort
        '
        Me.cmbSerialPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSerialPort.FormattingEnabled = True
        Me.cmbSerialPort.Location = New System.Drawing.Point(9, 22)
        Me.cmbSerialPort.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbSerialPort.Name = "cmbSerialPort"
        Me.cmbSerialPort.Size = New System.Drawing.Size(314, 28)
        Me.cmbSerialPort.TabIndex = 0
        '
        'lblHexLataus
        '
        Me.lblHexLataus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHexLataus.Location = New System.Drawing.Point(381, 155)
        Me.lblHexLataus.Name = "lblHexLataus"
        Me.lblHexLataus.Size = New System.Drawing.Size(78, 25)
        Me.lblHexLataus.TabIndex = 23
        Me.lblHexLataus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdAsenna
        '
        Me.cmdAsenna.Location = New System.Drawing.Point(359, 72)
        Me.cmdAsenna.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdAsenna.Name = "cmdAsenna"
        Me.cmdAsenna.Size = New System.Drawing.Size(100, 52)
        Me.cmdAsenna.TabIndex = MAXOHJE
        Me.cmdAsenna.Tag = "Load"
        Me.cmdAsenna.Text = "Load"
        Me.cmdAsenna.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.ForeColor = System.Drawing.Color.SteelBlue
        Me.ProgressBar1.Location = New System.Drawing.Point(19, 155)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressBar1.MarqueeAnimationSpeed = 0
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(355, 27)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 19
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(14, 11)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(131, MAXOHJE)
        Me.Label15.TabIndex = 18
        Me.Label15.Text = "Caliper software"
        '
        'cmdPolku
        '
        Me.cmdPolku.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmdPolku.FormattingEnabled = True
        Me.cmdPolku.Location = New System.Drawing.Point(19, 29)
        Me.cmdPolku.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPolku.Name = "cmdPolku"
        Me.cmdPolku.Size = New System.Drawing.Size(393, 28)
        Me.cmdPolku.TabIndex = 17
        '
        'tcOffice_Settings
        '
        Me.tcOffice_Settings.BackColor = System.Drawing.SystemColors.Control
        Me.tcOffice_Settings.Controls.Add(Me.Button8)
        Me.tcOffice_Settings.Controls.Add(Me.TextBox2)
        Me.tcOffice_Settings.Controls.Add(Me.Label7)
        Me.tcOffice_Settings.Controls.Add(Me.Label16)
        Me.tcOffice_Settings.Controls.Add(Me.cmbAdaptiiviset)
        Me.tcOffice_Settings.Location = New System.Drawing.Point(4, 29)
        Me.tcOffice_Settings.Name = "tcOffice_Settings"
        Me.tcOffice_Settings.Padding = New System.Windows.Forms.Padding(3)
        Me.tcOffice_Settings.Size = New System.Drawing.Size(491, 219)
        Me.tcOffice_Settings.TabIndex = 1
        Me.tcOffice_Settings.Text = "Asetukset"
        '
        'Button8
        '
        Me.Button8.Image = My.Resources.Resources.Folder
        Me.Button8.Location = New System.Drawing.Point(432, 70)
        Me.Button8.Margin = New System.Windows.Forms.Padding(4)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(39, 31)
        Me.Button8.TabIndex = 16
        Me.Button8.UseVisualStyleBackColor = True
        Me.Button8.Visible = False
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(108, 109)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(363, 26)
        Me.TextBox2.TabIndex = 14
        Me.TextBox2.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(264, 148)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(276, MAXOHJE)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Lue 5G HQC-tiedosto hakemistosta"
        Me.Label7.Visible = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(15, 148)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(236, MAXOHJE)
        Me.Label16.TabIndex = 1
        Me.Label16.Text = "Saksilla mitattavat mittakohdat"
        '
        'cmbAdaptiiviset
        '
        Me.cmbAdaptiiviset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAdaptiiviset.FormattingEnabled = True
        Me.cmbAdaptiiviset.Items.AddRange(New Object() {"Normaalit mittakohdat", "Mittakohdat 10cm välein", "Adaptiiviset mittakohdat"})
        Me.cmbAdaptiiviset.Location = New System.Drawing.Point(18, 171)
        Me.cmbAdaptiiviset.Name = "cmbAdaptiiviset"
        Me.cmbAdaptiiviset.Size = New System.Drawing.Size(358, 28)
        Me.cmbAdaptiiviset.TabIndex = 0
        Me.cmbAdaptiiviset.Visible = False
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.FileName = "OpenFileDialog1"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(23, 23)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(522, 818)
        Me.Controls.Add(Me.tcOffice)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.txtDebugWindow)
        Me.Controls.Add(Me.TabControl1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.systemTrayMenu.ResumeLayout(False)
        Me.listboxMenu.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.tabSettings.ResumeLayout(False)
        Me.tabSettings.PerformLayout()
        Me.TabControl2.ResumeLayout(False)
        Me.tabFiles.ResumeLayout(False)
        Me.tabFiles.PerformLayout()
        Me.TabCaliper.ResumeLayout(False)
        Me.TabCaliper.PerformLayout()
        Me.TabSimulator.ResumeLayout(False)
        Me.TabSimulator.PerformLayout()
        Me.TabControl3.ResumeLayout(False)
        Me.SimulatorM2.ResumeLayout(False)
        Me.gbLength.ResumeLayout(False)
        Me.gbLength.PerformLayout()
        CType(Me.NumericUpDown4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDiameter.ResumeLayout(False)
        Me.gbDiameter.PerformLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SimulatorM3.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        CType(Me.NumericUpDown7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        CType(Me.NumericUpDown5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabAdaptiivinen.ResumeLayout(False)
        Me.TabAdaptiivinen.PerformLayout()
        Me.tabHCL.ResumeLayout(False)
        Me.tabHCL.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.tcOffice.ResumeLayout(False)
        Me.tcOffice_Caliper.ResumeLayout(False)
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcOffice_Loader.ResumeLayout(False)
        Me.tcOffice_Loader.PerformLayout()
        Me.Frame3.ResumeLayout(False)
        Me.tcOffice_Settings.ResumeLayout(False)
        Me.tcOffice_Settings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
