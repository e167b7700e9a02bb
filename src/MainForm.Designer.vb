Partial Public Class MainForm

    ''' <summary>
    ''' Releases the components of the form, its timers, tool tip and context menu among them.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the controls of the window: the network tree and its property grid beside the
    ''' tabs, each tab's controls on it, and the form's components.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.ClientSize = New System.Drawing.Size(1020, 695)
        Me.components = New System.ComponentModel.Container()
        Me.serverBGWorker = New System.ComponentModel.BackgroundWorker()
        Me.splitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabMainForm = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.ButtonUpdateList = New System.Windows.Forms.Button()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.ListViewTmpl = New System.Windows.Forms.ListView()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.ListViewSetting = New System.Windows.Forms.ListView()
        Me.ListViewMedia = New System.Windows.Forms.ListView()
        Me.ListViewSet = New System.Windows.Forms.ListView()
        Me.ButtonConnectServer = New System.Windows.Forms.Button()
        Me.ListTasks = New System.Windows.Forms.ListBox()
        Me.txtServerIP = New System.Windows.Forms.TextBox()
        Me.ListViewLog = New System.Windows.Forms.ListView()
        Me.ListViewProcess = New System.Windows.Forms.ListView()
        Me.fraMachine = New System.Windows.Forms.GroupBox()
        Me.tabMisc = New System.Windows.Forms.TabPage()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.ButtonWriteXML = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.ButtonPushFiles = New System.Windows.Forms.Button()
        Me.ButtonDownloadFiles = New System.Windows.Forms.Button()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.SerialPort1 = New System.IO.Ports.SerialPort()
        Me.fraSerial = New System.Windows.Forms.GroupBox()
        Me.lblCommPort = New System.Windows.Forms.Label()
        Me.cboCommPorts = New System.Windows.Forms.ComboBox()
        Me.lblStopBits = New System.Windows.Forms.Label()
        Me.lblDataBits = New System.Windows.Forms.Label()
        Me.lblParity = New System.Windows.Forms.Label()
        Me.lblBaud = New System.Windows.Forms.Label()
        Me.cmdDisconnect = New System.Windows.Forms.Button()
        Me.cmdConnect = New System.Windows.Forms.Button()
        Me.txtDataRecieved = New System.Windows.Forms.RichTextBox()
        Me.lblRxData = New System.Windows.Forms.Label()
        Me.cboParity = New System.Windows.Forms.ComboBox()
        Me.cboBaudRate = New System.Windows.Forms.ComboBox()
        Me.cboStopBits = New System.Windows.Forms.ComboBox()
        Me.cboDataBits = New System.Windows.Forms.ComboBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btnEASSend = New System.Windows.Forms.Button()
        Me.lblSeconds = New System.Windows.Forms.Label()
        Me.txtDwell = New System.Windows.Forms.TextBox()
        Me.chkInfinite = New System.Windows.Forms.CheckBox()
        Me.lblDwellTime = New System.Windows.Forms.Label()
        Me.txtUDTM = New System.Windows.Forms.TextBox()
        Me.lblUDTM = New System.Windows.Forms.Label()
        Me.lstEASEvents = New System.Windows.Forms.ListBox()
        Me.lblMXEASEvent = New System.Windows.Forms.Label()
        Me.SerialTimer = New System.Windows.Forms.Timer(Me.components)
        Me.btnEASStop = New System.Windows.Forms.Button()
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.btnTextSend = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.TabEAS = New System.Windows.Forms.TabControl()
        Me.TabPage13 = New System.Windows.Forms.TabPage()
        Me.TabPage14 = New System.Windows.Forms.TabPage()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.propPlayer = New System.Windows.Forms.PropertyGrid()
        Me.lblMinutes = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.lblResponseOverdue = New System.Windows.Forms.Label()
        Me.cmdMinimize = New System.Windows.Forms.Button()
        Me.picPreview = New System.Windows.Forms.PictureBox()
        Me.picBorder = New System.Windows.Forms.PictureBox()
        Me.ctxNetwork = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.EnableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tabEmail = New System.Windows.Forms.TabPage()
        Me.lblMessageText = New System.Windows.Forms.Label()
        Me.txtBody = New System.Windows.Forms.TextBox()
        Me.lblSubject = New System.Windows.Forms.Label()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.lblToEmail = New System.Windows.Forms.Label()
        Me.txtFrom = New System.Windows.Forms.TextBox()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.lblSMTPServer = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ListViewPlayer = New System.Windows.Forms.ListView()
        Me.tabstripActivityLogs = New System.Windows.Forms.TabControl()
        Me.tabpageEditor = New System.Windows.Forms.TabPage()
        Me.tabpagePlayer = New System.Windows.Forms.TabPage()
        Me.tabpageDailyUpdate = New System.Windows.Forms.TabPage()
        Me.chkAutoSense = New System.Windows.Forms.CheckBox()
        Me.RunClock = New System.Windows.Forms.Timer(Me.components)
        Me.tabAdmin = New System.Windows.Forms.TabPage()
        Me.picUsers = New System.Windows.Forms.PictureBox()
        Me.lblUsers = New System.Windows.Forms.Label()
        Me.fraUsers = New System.Windows.Forms.GroupBox()
        Me.cmdDeleteUsers = New System.Windows.Forms.Button()
        Me.cmdDeleteUser = New System.Windows.Forms.Button()
        Me.cmdAddUser = New System.Windows.Forms.Button()
        Me.cmdUserProperties = New System.Windows.Forms.Button()
        Me.lblEmailMinutes = New System.Windows.Forms.Label()
        Me.lblUnresponsive = New System.Windows.Forms.Label()
        Me.updnEmail = New System.Windows.Forms.NumericUpDown()
        Me.picEmail = New System.Windows.Forms.PictureBox()
        Me.fraEmail = New System.Windows.Forms.GroupBox()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.fraPlayerOptions = New System.Windows.Forms.GroupBox()
        Me.chkReenable = New System.Windows.Forms.CheckBox()
        Me.lblPlayerOptions = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkAuthentication = New System.Windows.Forms.CheckBox()
        Me.cmdAuthentication = New System.Windows.Forms.Button()
        Me.picActivityLogs = New System.Windows.Forms.PictureBox()
        Me.lblActivityLogs = New System.Windows.Forms.Label()
        Me.ListViewSche = New System.Windows.Forms.ListView()
        Me.lblFileManager = New System.Windows.Forms.Label()
        Me.picFileManager = New System.Windows.Forms.PictureBox()
        Me.LblMedia = New System.Windows.Forms.Label()
        Me.LblSet = New System.Windows.Forms.Label()
        Me.LblSche = New System.Windows.Forms.Label()
        Me.LblTmpl = New System.Windows.Forms.Label()
        Me.LblSetting = New System.Windows.Forms.Label()
        Me.lblEAS = New System.Windows.Forms.Label()
        Me.picEAS = New System.Windows.Forms.PictureBox()
        Me.AddDivisionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MoveUpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveDownToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveToAnotherDivisionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtEASDwell = New System.Windows.Forms.TextBox()
        Me.tabpageInstantCrawl = New System.Windows.Forms.TabPage()
        Me.rtbInstantCrawl = New System.Windows.Forms.RichTextBox()
        Me.ToolStripInstantCrawl = New System.Windows.Forms.ToolStrip()
        Me.cmbFontName = New System.Windows.Forms.ToolStripComboBox()
        Me.cmbFontSize = New System.Windows.Forms.ToolStripComboBox()
        Me.btnBold = New System.Windows.Forms.ToolStripButton()
        Me.btnItalic = New System.Windows.Forms.ToolStripButton()
        Me.btnUnderline = New System.Windows.Forms.ToolStripButton()
        Me.cmdStopInstantCrawl = New System.Windows.Forms.Button()
        Me.lblInstantCrawlSeconds = New System.Windows.Forms.Label()
        Me.txtInstantCrawlDwell = New System.Windows.Forms.TextBox()
        Me.cmdSendInstantCrawl = New System.Windows.Forms.Button()
        Me.lblInstantCrawlDwell = New System.Windows.Forms.Label()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.chkInvert = New System.Windows.Forms.CheckBox()
        Me.lblInstantCrawlResponse = New System.Windows.Forms.Label()
        Me.tabMonitorControl = New System.Windows.Forms.TabPage()
        Me.lblMonitorControl = New System.Windows.Forms.Label()
        Me.picMonitorControl = New System.Windows.Forms.PictureBox()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.tabDefine = New System.Windows.Forms.TabPage()
        Me.tabAdvanced = New System.Windows.Forms.TabPage()
        Me.tabPublish = New System.Windows.Forms.TabPage()
        Me.lblDefineFunction = New System.Windows.Forms.Label()
        Me.cmbDefineFunction = New System.Windows.Forms.ComboBox()
        Me.lvDefineMonitors = New System.Windows.Forms.ListView()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.cmdSaveMonitor = New System.Windows.Forms.Button()
        Me.fraCommands = New System.Windows.Forms.GroupBox()
        Me.fraCommandString = New System.Windows.Forms.GroupBox()
        Me.lblCommand = New System.Windows.Forms.Label()
        Me.txtCommandString = New System.Windows.Forms.TextBox()
        Me.cmdCommand = New System.Windows.Forms.Button()
        Me.txtCommand = New System.Windows.Forms.TextBox()
        Me.cmdLineFeed = New System.Windows.Forms.Button()
        Me.lblLineFeed = New System.Windows.Forms.Label()
        Me.cmdCarriageReturn = New System.Windows.Forms.Button()
        Me.lblCarriage = New System.Windows.Forms.Label()
        Me.cmdDelay = New System.Windows.Forms.Button()
        Me.lblDelay = New System.Windows.Forms.Label()
        Me.cmdHexValue = New System.Windows.Forms.Button()
        Me.txtHexValue = New System.Windows.Forms.TextBox()
        Me.lblHex = New System.Windows.Forms.Label()
        Me.cmdDeleteMonitor = New System.Windows.Forms.Button()
        Me.updnDelay = New System.Windows.Forms.NumericUpDown()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmbValueType = New System.Windows.Forms.ComboBox()
        Me.lblValueType = New System.Windows.Forms.Label()
        Me.cmdNewMonitor = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.cmdSaveData = New System.Windows.Forms.Button()
        Me.lblAdvanced = New System.Windows.Forms.Label()
        Me.tabTest = New System.Windows.Forms.TabPage()
        Me.lblTestCommandString = New System.Windows.Forms.Label()
        Me.txtTestCommandString = New System.Windows.Forms.TextBox()
        Me.fraSerialPortMonitor = New System.Windows.Forms.GroupBox()
        Me.cmbStopBits = New System.Windows.Forms.ComboBox()
        Me.cmbDataBits = New System.Windows.Forms.ComboBox()
        Me.cmbParity = New System.Windows.Forms.ComboBox()
        Me.cmbBaudRate = New System.Windows.Forms.ComboBox()
        Me.cmdMonitorDisconnect = New System.Windows.Forms.Button()
        Me.cmdMonitorConnect = New System.Windows.Forms.Button()
        Me.cmbCommPort = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmdTestMonitor = New System.Windows.Forms.Button()
        Me.cmdImportMonitor = New System.Windows.Forms.Button()
        Me.chkPlayerFolders = New System.Windows.Forms.CheckBox()
        Me.lstUsers = New System.Windows.Forms.ListBox()
        Me.treeViewNetworkStructure = New System.Windows.Forms.TreeView()
        Me.ListViewGroups = New System.Windows.Forms.ListView()
        CType(Me.splitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBorder, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picActivityLogs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFileManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEAS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMonitorControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.updnDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.splitContainer1.Size = New System.Drawing.Size(1020, 655)
        Me.splitContainer1.SplitterDistance = 300
        Me.SplitContainer2.Size = New System.Drawing.Size(684, 436)
        Me.SplitContainer2.SplitterDistance = 320
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(700, 662)
        Me.cmdOK.Size = New System.Drawing.Size(95, 25)
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.Location = New System.Drawing.Point(805, 662)
        Me.cmdApply.Size = New System.Drawing.Size(95, 25)
        Me.cmdMinimize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMinimize.Location = New System.Drawing.Point(910, 662)
        Me.cmdMinimize.Size = New System.Drawing.Size(95, 25)
        Me.propPlayer.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.propPlayer.Location = New System.Drawing.Point(3, 306)
        Me.propPlayer.Size = New System.Drawing.Size(294, 346)
        Me.treeViewNetworkStructure.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.treeViewNetworkStructure.Location = New System.Drawing.Point(3, 3)
        Me.treeViewNetworkStructure.Size = New System.Drawing.Size(294, 300)
        Me.TabMainForm.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabMainForm.Location = New System.Drawing.Point(0, 0)
        Me.TabMainForm.Size = New System.Drawing.Size(714, 655)
        Me.picBorder.Size = New System.Drawing.Size(48, 48)
        Me.picBorder.Location = New System.Drawing.Point(10, 20)
        Me.picPreview.Size = New System.Drawing.Size(48, 48)
        Me.picPreview.Location = New System.Drawing.Point(10, 74)
        Me.fraMachine.Location = New System.Drawing.Point(10, 10)
        Me.fraMachine.Size = New System.Drawing.Size(68, 132)
        Me.ListViewGroups.Size = New System.Drawing.Size(400, 160)
        Me.ListViewGroups.Location = New System.Drawing.Point(10, 148)
        Me.lblResponseOverdue.AutoSize = True
        Me.lblResponseOverdue.Location = New System.Drawing.Point(10, 314)
        Me.NumericUpDown1.Size = New System.Drawing.Size(80, 20)
        Me.NumericUpDown1.Location = New System.Drawing.Point(10, 337)
        Me.lblMinutes.AutoSize = True
        Me.lblMinutes.Location = New System.Drawing.Point(10, 363)
        Me.picBorder.Size = New System.Drawing.Size(48, 48)
        Me.picBorder.Location = New System.Drawing.Point(10, 10)
        Me.picPreview.Size = New System.Drawing.Size(48, 48)
        Me.picPreview.Location = New System.Drawing.Point(10, 64)
        Me.picActivityLogs.Size = New System.Drawing.Size(48, 48)
        Me.picActivityLogs.Location = New System.Drawing.Point(10, 10)
        Me.lblActivityLogs.AutoSize = True
        Me.lblActivityLogs.Location = New System.Drawing.Point(10, 64)
        Me.tabstripActivityLogs.Size = New System.Drawing.Size(700, 470)
        Me.tabstripActivityLogs.Location = New System.Drawing.Point(10, 87)
        Me.ListViewProcess.Location = New System.Drawing.Point(3, 3)
        Me.ListViewProcess.Size = New System.Drawing.Size(684, 436)
        Me.ListViewPlayer.Location = New System.Drawing.Point(3, 3)
        Me.ListViewPlayer.Size = New System.Drawing.Size(684, 436)
        Me.ListViewLog.Location = New System.Drawing.Point(3, 3)
        Me.ListViewLog.Size = New System.Drawing.Size(684, 436)
        Me.picFileManager.Size = New System.Drawing.Size(48, 48)
        Me.picFileManager.Location = New System.Drawing.Point(10, 10)
        Me.lblFileManager.AutoSize = True
        Me.lblFileManager.Location = New System.Drawing.Point(10, 64)
        Me.ButtonUpdateList.Size = New System.Drawing.Size(140, 25)
        Me.ButtonUpdateList.Location = New System.Drawing.Point(10, 87)
        Me.TabControl1.Size = New System.Drawing.Size(700, 470)
        Me.TabControl1.Location = New System.Drawing.Point(230, 10)
        Me.LblMedia.AutoSize = True
        Me.LblMedia.Location = New System.Drawing.Point(10, 10)
        Me.ListViewMedia.Size = New System.Drawing.Size(640, 360)
        Me.ListViewMedia.Location = New System.Drawing.Point(10, 33)
        Me.LblSet.AutoSize = True
        Me.LblSet.Location = New System.Drawing.Point(10, 10)
        Me.ListViewSet.Size = New System.Drawing.Size(640, 360)
        Me.ListViewSet.Location = New System.Drawing.Point(10, 33)
        Me.LblSche.AutoSize = True
        Me.LblSche.Location = New System.Drawing.Point(10, 10)
        Me.ListViewSche.Size = New System.Drawing.Size(640, 360)
        Me.ListViewSche.Location = New System.Drawing.Point(10, 33)
        Me.LblTmpl.AutoSize = True
        Me.LblTmpl.Location = New System.Drawing.Point(10, 10)
        Me.ListViewTmpl.Size = New System.Drawing.Size(640, 360)
        Me.ListViewTmpl.Location = New System.Drawing.Point(10, 33)
        Me.LblSetting.AutoSize = True
        Me.LblSetting.Location = New System.Drawing.Point(10, 10)
        Me.ListViewSetting.Size = New System.Drawing.Size(640, 360)
        Me.ListViewSetting.Location = New System.Drawing.Point(10, 33)
        Me.picEAS.Size = New System.Drawing.Size(48, 48)
        Me.picEAS.Location = New System.Drawing.Point(10, 10)
        Me.lblEAS.AutoSize = True
        Me.lblEAS.Location = New System.Drawing.Point(10, 64)
        Me.TabEAS.Size = New System.Drawing.Size(700, 470)
        Me.TabEAS.Location = New System.Drawing.Point(10, 87)
        Me.lblCommPort.AutoSize = True
        Me.lblCommPort.Location = New System.Drawing.Point(10, 20)
        Me.cboCommPorts.Size = New System.Drawing.Size(160, 21)
        Me.cboCommPorts.Location = New System.Drawing.Point(10, 43)
        Me.lblBaud.AutoSize = True
        Me.lblBaud.Location = New System.Drawing.Point(10, 70)
        Me.cboBaudRate.Size = New System.Drawing.Size(160, 21)
        Me.cboBaudRate.Location = New System.Drawing.Point(10, 93)
        Me.lblParity.AutoSize = True
        Me.lblParity.Location = New System.Drawing.Point(10, 120)
        Me.cboParity.Size = New System.Drawing.Size(160, 21)
        Me.cboParity.Location = New System.Drawing.Point(10, 143)
        Me.lblDataBits.AutoSize = True
        Me.lblDataBits.Location = New System.Drawing.Point(10, 170)
        Me.cboDataBits.Size = New System.Drawing.Size(160, 21)
        Me.cboDataBits.Location = New System.Drawing.Point(10, 193)
        Me.lblStopBits.AutoSize = True
        Me.lblStopBits.Location = New System.Drawing.Point(10, 220)
        Me.cboStopBits.Size = New System.Drawing.Size(160, 21)
        Me.cboStopBits.Location = New System.Drawing.Point(10, 243)
        Me.cmdConnect.Size = New System.Drawing.Size(140, 25)
        Me.cmdConnect.Location = New System.Drawing.Point(10, 270)
        Me.cmdDisconnect.Size = New System.Drawing.Size(140, 25)
        Me.cmdDisconnect.Location = New System.Drawing.Point(10, 301)
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Location = New System.Drawing.Point(10, 332)
        Me.lblRxData.AutoSize = True
        Me.lblRxData.Location = New System.Drawing.Point(10, 355)
        Me.txtDataRecieved.Size = New System.Drawing.Size(360, 120)
        Me.txtDataRecieved.Location = New System.Drawing.Point(10, 378)
        Me.fraSerial.Location = New System.Drawing.Point(10, 10)
        Me.fraSerial.Size = New System.Drawing.Size(380, 508)
        Me.lblCommPort.AutoSize = True
        Me.lblCommPort.Location = New System.Drawing.Point(10, 10)
        Me.cboCommPorts.Size = New System.Drawing.Size(160, 21)
        Me.cboCommPorts.Location = New System.Drawing.Point(10, 33)
        Me.lblBaud.AutoSize = True
        Me.lblBaud.Location = New System.Drawing.Point(10, 60)
        Me.cboBaudRate.Size = New System.Drawing.Size(160, 21)
        Me.cboBaudRate.Location = New System.Drawing.Point(10, 83)
        Me.lblParity.AutoSize = True
        Me.lblParity.Location = New System.Drawing.Point(10, 110)
        Me.cboParity.Size = New System.Drawing.Size(160, 21)
        Me.cboParity.Location = New System.Drawing.Point(10, 133)
        Me.lblDataBits.AutoSize = True
        Me.lblDataBits.Location = New System.Drawing.Point(10, 160)
        Me.cboDataBits.Size = New System.Drawing.Size(160, 21)
        Me.cboDataBits.Location = New System.Drawing.Point(10, 183)
        Me.lblStopBits.AutoSize = True
        Me.lblStopBits.Location = New System.Drawing.Point(10, 210)
        Me.cboStopBits.Size = New System.Drawing.Size(160, 21)
        Me.cboStopBits.Location = New System.Drawing.Point(10, 233)
        Me.cmdConnect.Size = New System.Drawing.Size(140, 25)
        Me.cmdConnect.Location = New System.Drawing.Point(10, 260)
        Me.cmdDisconnect.Size = New System.Drawing.Size(140, 25)
        Me.cmdDisconnect.Location = New System.Drawing.Point(10, 291)
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Location = New System.Drawing.Point(10, 322)
        Me.lblRxData.AutoSize = True
        Me.lblRxData.Location = New System.Drawing.Point(10, 345)
        Me.txtDataRecieved.Size = New System.Drawing.Size(360, 120)
        Me.txtDataRecieved.Location = New System.Drawing.Point(10, 368)
        Me.lblMXEASEvent.AutoSize = True
        Me.lblMXEASEvent.Location = New System.Drawing.Point(10, 20)
        Me.lstEASEvents.Size = New System.Drawing.Size(260, 120)
        Me.lstEASEvents.Location = New System.Drawing.Point(10, 43)
        Me.lblUDTM.AutoSize = True
        Me.lblUDTM.Location = New System.Drawing.Point(10, 169)
        Me.txtUDTM.Size = New System.Drawing.Size(360, 60)
        Me.txtUDTM.Location = New System.Drawing.Point(10, 192)
        Me.lblDwellTime.AutoSize = True
        Me.lblDwellTime.Location = New System.Drawing.Point(10, 258)
        Me.txtDwell.Size = New System.Drawing.Size(260, 20)
        Me.txtDwell.Location = New System.Drawing.Point(10, 281)
        Me.lblSeconds.AutoSize = True
        Me.lblSeconds.Location = New System.Drawing.Point(10, 307)
        Me.chkInfinite.AutoSize = True
        Me.chkInfinite.Location = New System.Drawing.Point(10, 330)
        Me.txtEASDwell.Size = New System.Drawing.Size(260, 20)
        Me.txtEASDwell.Location = New System.Drawing.Point(10, 353)
        Me.btnEASSend.Size = New System.Drawing.Size(140, 25)
        Me.btnEASSend.Location = New System.Drawing.Point(10, 379)
        Me.btnEASStop.Size = New System.Drawing.Size(140, 25)
        Me.btnEASStop.Location = New System.Drawing.Point(10, 410)
        Me.txtMessage.Size = New System.Drawing.Size(360, 60)
        Me.txtMessage.Location = New System.Drawing.Point(10, 441)
        Me.btnTextSend.Size = New System.Drawing.Size(140, 25)
        Me.btnTextSend.Location = New System.Drawing.Point(10, 507)
        Me.btnStop.Size = New System.Drawing.Size(140, 25)
        Me.btnStop.Location = New System.Drawing.Point(10, 538)
        Me.GroupBox3.Location = New System.Drawing.Point(10, 10)
        Me.GroupBox3.Size = New System.Drawing.Size(380, 573)
        Me.lblMXEASEvent.AutoSize = True
        Me.lblMXEASEvent.Location = New System.Drawing.Point(10, 10)
        Me.lstEASEvents.Size = New System.Drawing.Size(260, 120)
        Me.lstEASEvents.Location = New System.Drawing.Point(10, 33)
        Me.lblUDTM.AutoSize = True
        Me.lblUDTM.Location = New System.Drawing.Point(10, 159)
        Me.txtUDTM.Size = New System.Drawing.Size(360, 60)
        Me.txtUDTM.Location = New System.Drawing.Point(10, 182)
        Me.lblDwellTime.AutoSize = True
        Me.lblDwellTime.Location = New System.Drawing.Point(10, 248)
        Me.txtDwell.Size = New System.Drawing.Size(260, 20)
        Me.txtDwell.Location = New System.Drawing.Point(10, 271)
        Me.lblSeconds.AutoSize = True
        Me.lblSeconds.Location = New System.Drawing.Point(10, 297)
        Me.chkInfinite.AutoSize = True
        Me.chkInfinite.Location = New System.Drawing.Point(10, 320)
        Me.txtEASDwell.Size = New System.Drawing.Size(260, 20)
        Me.txtEASDwell.Location = New System.Drawing.Point(10, 343)
        Me.btnEASSend.Size = New System.Drawing.Size(140, 25)
        Me.btnEASSend.Location = New System.Drawing.Point(10, 369)
        Me.btnEASStop.Size = New System.Drawing.Size(140, 25)
        Me.btnEASStop.Location = New System.Drawing.Point(10, 400)
        Me.txtMessage.Size = New System.Drawing.Size(360, 60)
        Me.txtMessage.Location = New System.Drawing.Point(10, 431)
        Me.btnTextSend.Size = New System.Drawing.Size(140, 25)
        Me.btnTextSend.Location = New System.Drawing.Point(10, 497)
        Me.btnStop.Size = New System.Drawing.Size(140, 25)
        Me.btnStop.Location = New System.Drawing.Point(10, 528)
        Me.rtbInstantCrawl.Size = New System.Drawing.Size(660, 200)
        Me.rtbInstantCrawl.Location = New System.Drawing.Point(10, 38)
        Me.lblInstantCrawlDwell.AutoSize = True
        Me.lblInstantCrawlDwell.Location = New System.Drawing.Point(10, 244)
        Me.txtInstantCrawlDwell.Size = New System.Drawing.Size(260, 20)
        Me.txtInstantCrawlDwell.Location = New System.Drawing.Point(10, 267)
        Me.lblInstantCrawlSeconds.AutoSize = True
        Me.lblInstantCrawlSeconds.Location = New System.Drawing.Point(10, 293)
        Me.chkInvert.AutoSize = True
        Me.chkInvert.Location = New System.Drawing.Point(10, 316)
        Me.cmdSendInstantCrawl.Size = New System.Drawing.Size(140, 25)
        Me.cmdSendInstantCrawl.Location = New System.Drawing.Point(10, 339)
        Me.cmdStopInstantCrawl.Size = New System.Drawing.Size(140, 25)
        Me.cmdStopInstantCrawl.Location = New System.Drawing.Point(10, 370)
        Me.lblInstantCrawlResponse.AutoSize = True
        Me.lblInstantCrawlResponse.Location = New System.Drawing.Point(10, 401)
        Me.ListTasks.Size = New System.Drawing.Size(200, 80)
        Me.ListTasks.Location = New System.Drawing.Point(10, 10)
        Me.txtServerIP.Size = New System.Drawing.Size(260, 20)
        Me.txtServerIP.Location = New System.Drawing.Point(10, 96)
        Me.ButtonConnectServer.Size = New System.Drawing.Size(140, 25)
        Me.ButtonConnectServer.Location = New System.Drawing.Point(10, 122)
        Me.TextBox1.Size = New System.Drawing.Size(260, 20)
        Me.TextBox1.Location = New System.Drawing.Point(10, 153)
        Me.Button1.Size = New System.Drawing.Size(140, 25)
        Me.Button1.Location = New System.Drawing.Point(10, 179)
        Me.Button2.Size = New System.Drawing.Size(140, 25)
        Me.Button2.Location = New System.Drawing.Point(10, 210)
        Me.Button3.Size = New System.Drawing.Size(140, 25)
        Me.Button3.Location = New System.Drawing.Point(10, 241)
        Me.Button4.Size = New System.Drawing.Size(140, 25)
        Me.Button4.Location = New System.Drawing.Point(10, 272)
        Me.Button5.Size = New System.Drawing.Size(140, 25)
        Me.Button5.Location = New System.Drawing.Point(10, 303)
        Me.ButtonWriteXML.Size = New System.Drawing.Size(140, 25)
        Me.ButtonWriteXML.Location = New System.Drawing.Point(10, 334)
        Me.ButtonPushFiles.Size = New System.Drawing.Size(140, 25)
        Me.ButtonPushFiles.Location = New System.Drawing.Point(10, 365)
        Me.ButtonDownloadFiles.Size = New System.Drawing.Size(140, 25)
        Me.ButtonDownloadFiles.Location = New System.Drawing.Point(10, 396)
        Me.ListBox1.Size = New System.Drawing.Size(300, 95)
        Me.ListBox1.Location = New System.Drawing.Point(10, 427)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 528)
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(330, 10)
        Me.TextBox2.Size = New System.Drawing.Size(260, 20)
        Me.TextBox2.Location = New System.Drawing.Point(330, 33)
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(330, 59)
        Me.TextBox3.Size = New System.Drawing.Size(260, 20)
        Me.TextBox3.Location = New System.Drawing.Point(330, 82)
        Me.Button6.Size = New System.Drawing.Size(140, 25)
        Me.Button6.Location = New System.Drawing.Point(330, 108)
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(330, 139)
        Me.TextBox4.Size = New System.Drawing.Size(260, 20)
        Me.TextBox4.Location = New System.Drawing.Point(330, 162)
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(330, 188)
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(330, 211)
        Me.TextBox5.Size = New System.Drawing.Size(260, 20)
        Me.TextBox5.Location = New System.Drawing.Point(330, 234)
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(330, 260)
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(330, 283)
        Me.TextBox6.Size = New System.Drawing.Size(260, 20)
        Me.TextBox6.Location = New System.Drawing.Point(330, 306)
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(330, 332)
        Me.picEmail.Size = New System.Drawing.Size(48, 48)
        Me.picEmail.Location = New System.Drawing.Point(10, 10)
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Location = New System.Drawing.Point(10, 64)
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Location = New System.Drawing.Point(10, 87)
        Me.txtFrom.Size = New System.Drawing.Size(260, 20)
        Me.txtFrom.Location = New System.Drawing.Point(10, 110)
        Me.lblToEmail.AutoSize = True
        Me.lblToEmail.Location = New System.Drawing.Point(10, 136)
        Me.txtTo.Size = New System.Drawing.Size(260, 20)
        Me.txtTo.Location = New System.Drawing.Point(10, 159)
        Me.lblSMTPServer.AutoSize = True
        Me.lblSMTPServer.Location = New System.Drawing.Point(10, 185)
        Me.txtServer.Size = New System.Drawing.Size(260, 20)
        Me.txtServer.Location = New System.Drawing.Point(10, 208)
        Me.chkAuthentication.AutoSize = True
        Me.chkAuthentication.Location = New System.Drawing.Point(10, 234)
        Me.cmdAuthentication.Size = New System.Drawing.Size(140, 25)
        Me.cmdAuthentication.Location = New System.Drawing.Point(10, 257)
        Me.lblSubject.AutoSize = True
        Me.lblSubject.Location = New System.Drawing.Point(10, 288)
        Me.txtSubject.Size = New System.Drawing.Size(260, 20)
        Me.txtSubject.Location = New System.Drawing.Point(10, 311)
        Me.lblMessageText.AutoSize = True
        Me.lblMessageText.Location = New System.Drawing.Point(10, 337)
        Me.txtBody.Size = New System.Drawing.Size(420, 120)
        Me.txtBody.Location = New System.Drawing.Point(10, 360)
        Me.btnSave.Size = New System.Drawing.Size(140, 25)
        Me.btnSave.Location = New System.Drawing.Point(10, 486)
        Me.lblUnresponsive.AutoSize = True
        Me.lblUnresponsive.Location = New System.Drawing.Point(10, 20)
        Me.updnEmail.Size = New System.Drawing.Size(80, 20)
        Me.updnEmail.Location = New System.Drawing.Point(10, 43)
        Me.lblEmailMinutes.AutoSize = True
        Me.lblEmailMinutes.Location = New System.Drawing.Point(10, 69)
        Me.fraEmail.Location = New System.Drawing.Point(450, 10)
        Me.fraEmail.Size = New System.Drawing.Size(220, 96)
        Me.lblUnresponsive.AutoSize = True
        Me.lblUnresponsive.Location = New System.Drawing.Point(10, 10)
        Me.updnEmail.Size = New System.Drawing.Size(80, 20)
        Me.updnEmail.Location = New System.Drawing.Point(10, 33)
        Me.lblEmailMinutes.AutoSize = True
        Me.lblEmailMinutes.Location = New System.Drawing.Point(10, 59)
        Me.picUsers.Size = New System.Drawing.Size(48, 48)
        Me.picUsers.Location = New System.Drawing.Point(10, 10)
        Me.lblUsers.AutoSize = True
        Me.lblUsers.Location = New System.Drawing.Point(10, 64)
        Me.lstUsers.Size = New System.Drawing.Size(280, 160)
        Me.lstUsers.Location = New System.Drawing.Point(10, 20)
        Me.cmdAddUser.Size = New System.Drawing.Size(140, 25)
        Me.cmdAddUser.Location = New System.Drawing.Point(10, 186)
        Me.cmdUserProperties.Size = New System.Drawing.Size(140, 25)
        Me.cmdUserProperties.Location = New System.Drawing.Point(10, 217)
        Me.cmdDeleteUser.Size = New System.Drawing.Size(140, 25)
        Me.cmdDeleteUser.Location = New System.Drawing.Point(10, 248)
        Me.cmdDeleteUsers.Size = New System.Drawing.Size(140, 25)
        Me.cmdDeleteUsers.Location = New System.Drawing.Point(10, 279)
        Me.fraUsers.Location = New System.Drawing.Point(10, 87)
        Me.fraUsers.Size = New System.Drawing.Size(300, 314)
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.Location = New System.Drawing.Point(10, 407)
        Me.lblPlayerOptions.AutoSize = True
        Me.lblPlayerOptions.Location = New System.Drawing.Point(10, 461)
        Me.chkAutoSense.AutoSize = True
        Me.chkAutoSense.Location = New System.Drawing.Point(10, 20)
        Me.chkReenable.AutoSize = True
        Me.chkReenable.Location = New System.Drawing.Point(10, 43)
        Me.chkPlayerFolders.AutoSize = True
        Me.chkPlayerFolders.Location = New System.Drawing.Point(10, 66)
        Me.fraPlayerOptions.Location = New System.Drawing.Point(330, 10)
        Me.fraPlayerOptions.Size = New System.Drawing.Size(220, 93)
        Me.lstUsers.Size = New System.Drawing.Size(280, 160)
        Me.lstUsers.Location = New System.Drawing.Point(10, 10)
        Me.cmdAddUser.Size = New System.Drawing.Size(140, 25)
        Me.cmdAddUser.Location = New System.Drawing.Point(10, 176)
        Me.cmdUserProperties.Size = New System.Drawing.Size(140, 25)
        Me.cmdUserProperties.Location = New System.Drawing.Point(10, 207)
        Me.cmdDeleteUser.Size = New System.Drawing.Size(140, 25)
        Me.cmdDeleteUser.Location = New System.Drawing.Point(10, 238)
        Me.cmdDeleteUsers.Size = New System.Drawing.Size(140, 25)
        Me.cmdDeleteUsers.Location = New System.Drawing.Point(10, 269)
        Me.chkAutoSense.AutoSize = True
        Me.chkAutoSense.Location = New System.Drawing.Point(10, 10)
        Me.chkReenable.AutoSize = True
        Me.chkReenable.Location = New System.Drawing.Point(10, 33)
        Me.chkPlayerFolders.AutoSize = True
        Me.chkPlayerFolders.Location = New System.Drawing.Point(10, 56)
        Me.picMonitorControl.Size = New System.Drawing.Size(48, 48)
        Me.picMonitorControl.Location = New System.Drawing.Point(10, 10)
        Me.lblMonitorControl.AutoSize = True
        Me.lblMonitorControl.Location = New System.Drawing.Point(10, 64)
        Me.TabControl2.Size = New System.Drawing.Size(700, 470)
        Me.TabControl2.Location = New System.Drawing.Point(10, 87)
        Me.SplitContainer2.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer2.Size = New System.Drawing.Size(684, 436)
        Me.lvDefineMonitors.Size = New System.Drawing.Size(300, 300)
        Me.lvDefineMonitors.Location = New System.Drawing.Point(10, 10)
        Me.cmdNewMonitor.Size = New System.Drawing.Size(140, 25)
        Me.cmdNewMonitor.Location = New System.Drawing.Point(10, 316)
        Me.cmdDeleteMonitor.Size = New System.Drawing.Size(140, 25)
        Me.cmdDeleteMonitor.Location = New System.Drawing.Point(10, 347)
        Me.cmdImportMonitor.Size = New System.Drawing.Size(140, 25)
        Me.cmdImportMonitor.Location = New System.Drawing.Point(10, 378)
        Me.lblDefineFunction.AutoSize = True
        Me.lblDefineFunction.Location = New System.Drawing.Point(10, 10)
        Me.cmbDefineFunction.Size = New System.Drawing.Size(160, 21)
        Me.cmbDefineFunction.Location = New System.Drawing.Point(10, 33)
        Me.lblCommand.AutoSize = True
        Me.lblCommand.Location = New System.Drawing.Point(10, 20)
        Me.txtCommand.Size = New System.Drawing.Size(260, 20)
        Me.txtCommand.Location = New System.Drawing.Point(10, 43)
        Me.cmdCommand.Size = New System.Drawing.Size(140, 25)
        Me.cmdCommand.Location = New System.Drawing.Point(10, 69)
        Me.lblHex.AutoSize = True
        Me.lblHex.Location = New System.Drawing.Point(10, 100)
        Me.txtHexValue.Size = New System.Drawing.Size(260, 20)
        Me.txtHexValue.Location = New System.Drawing.Point(10, 123)
        Me.cmdHexValue.Size = New System.Drawing.Size(140, 25)
        Me.cmdHexValue.Location = New System.Drawing.Point(10, 149)
        Me.lblValueType.AutoSize = True
        Me.lblValueType.Location = New System.Drawing.Point(10, 180)
        Me.cmbValueType.Size = New System.Drawing.Size(160, 21)
        Me.cmbValueType.Location = New System.Drawing.Point(10, 203)
        Me.lblDelay.AutoSize = True
        Me.lblDelay.Location = New System.Drawing.Point(10, 230)
        Me.updnDelay.Size = New System.Drawing.Size(80, 20)
        Me.updnDelay.Location = New System.Drawing.Point(10, 253)
        Me.cmdDelay.Size = New System.Drawing.Size(140, 25)
        Me.cmdDelay.Location = New System.Drawing.Point(10, 279)
        Me.lblCarriage.AutoSize = True
        Me.lblCarriage.Location = New System.Drawing.Point(10, 310)
        Me.cmdCarriageReturn.Size = New System.Drawing.Size(140, 25)
        Me.cmdCarriageReturn.Location = New System.Drawing.Point(10, 333)
        Me.lblLineFeed.AutoSize = True
        Me.lblLineFeed.Location = New System.Drawing.Point(10, 364)
        Me.cmdLineFeed.Size = New System.Drawing.Size(140, 25)
        Me.cmdLineFeed.Location = New System.Drawing.Point(10, 387)
        Me.fraCommands.Location = New System.Drawing.Point(10, 60)
        Me.fraCommands.Size = New System.Drawing.Size(280, 422)
        Me.txtCommandString.Size = New System.Drawing.Size(400, 20)
        Me.txtCommandString.Location = New System.Drawing.Point(10, 20)
        Me.cmdClear.Size = New System.Drawing.Size(140, 25)
        Me.cmdClear.Location = New System.Drawing.Point(10, 46)
        Me.fraCommandString.Location = New System.Drawing.Point(10, 488)
        Me.fraCommandString.Size = New System.Drawing.Size(420, 81)
        Me.cmdSaveMonitor.Size = New System.Drawing.Size(140, 25)
        Me.cmdSaveMonitor.Location = New System.Drawing.Point(10, 575)
        Me.lblCommand.AutoSize = True
        Me.lblCommand.Location = New System.Drawing.Point(10, 10)
        Me.txtCommand.Size = New System.Drawing.Size(260, 20)
        Me.txtCommand.Location = New System.Drawing.Point(10, 33)
        Me.cmdCommand.Size = New System.Drawing.Size(140, 25)
        Me.cmdCommand.Location = New System.Drawing.Point(10, 59)
        Me.lblHex.AutoSize = True
        Me.lblHex.Location = New System.Drawing.Point(10, 90)
        Me.txtHexValue.Size = New System.Drawing.Size(260, 20)
        Me.txtHexValue.Location = New System.Drawing.Point(10, 113)
        Me.cmdHexValue.Size = New System.Drawing.Size(140, 25)
        Me.cmdHexValue.Location = New System.Drawing.Point(10, 139)
        Me.lblValueType.AutoSize = True
        Me.lblValueType.Location = New System.Drawing.Point(10, 170)
        Me.cmbValueType.Size = New System.Drawing.Size(160, 21)
        Me.cmbValueType.Location = New System.Drawing.Point(10, 193)
        Me.lblDelay.AutoSize = True
        Me.lblDelay.Location = New System.Drawing.Point(10, 220)
        Me.updnDelay.Size = New System.Drawing.Size(80, 20)
        Me.updnDelay.Location = New System.Drawing.Point(10, 243)
        Me.cmdDelay.Size = New System.Drawing.Size(140, 25)
        Me.cmdDelay.Location = New System.Drawing.Point(10, 269)
        Me.lblCarriage.AutoSize = True
        Me.lblCarriage.Location = New System.Drawing.Point(10, 300)
        Me.cmdCarriageReturn.Size = New System.Drawing.Size(140, 25)
        Me.cmdCarriageReturn.Location = New System.Drawing.Point(10, 323)
        Me.lblLineFeed.AutoSize = True
        Me.lblLineFeed.Location = New System.Drawing.Point(10, 354)
        Me.cmdLineFeed.Size = New System.Drawing.Size(140, 25)
        Me.cmdLineFeed.Location = New System.Drawing.Point(10, 377)
        Me.txtCommandString.Size = New System.Drawing.Size(400, 20)
        Me.txtCommandString.Location = New System.Drawing.Point(10, 10)
        Me.cmdClear.Size = New System.Drawing.Size(140, 25)
        Me.cmdClear.Location = New System.Drawing.Point(10, 36)
        Me.lblAdvanced.AutoSize = True
        Me.lblAdvanced.Location = New System.Drawing.Point(10, 10)
        Me.DataGridView1.Size = New System.Drawing.Size(660, 360)
        Me.DataGridView1.Location = New System.Drawing.Point(10, 33)
        Me.cmdSaveData.Size = New System.Drawing.Size(140, 25)
        Me.cmdSaveData.Location = New System.Drawing.Point(10, 399)
        Me.lblTestCommandString.AutoSize = True
        Me.lblTestCommandString.Location = New System.Drawing.Point(10, 10)
        Me.txtTestCommandString.Size = New System.Drawing.Size(400, 20)
        Me.txtTestCommandString.Location = New System.Drawing.Point(10, 33)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 20)
        Me.cmbCommPort.Size = New System.Drawing.Size(160, 21)
        Me.cmbCommPort.Location = New System.Drawing.Point(10, 43)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 70)
        Me.cmbBaudRate.Size = New System.Drawing.Size(160, 21)
        Me.cmbBaudRate.Location = New System.Drawing.Point(10, 93)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 120)
        Me.cmbParity.Size = New System.Drawing.Size(160, 21)
        Me.cmbParity.Location = New System.Drawing.Point(10, 143)
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 170)
        Me.cmbDataBits.Size = New System.Drawing.Size(160, 21)
        Me.cmbDataBits.Location = New System.Drawing.Point(10, 193)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 220)
        Me.cmbStopBits.Size = New System.Drawing.Size(160, 21)
        Me.cmbStopBits.Location = New System.Drawing.Point(10, 243)
        Me.cmdMonitorConnect.Size = New System.Drawing.Size(140, 25)
        Me.cmdMonitorConnect.Location = New System.Drawing.Point(10, 270)
        Me.cmdMonitorDisconnect.Size = New System.Drawing.Size(140, 25)
        Me.cmdMonitorDisconnect.Location = New System.Drawing.Point(10, 301)
        Me.fraSerialPortMonitor.Location = New System.Drawing.Point(10, 59)
        Me.fraSerialPortMonitor.Size = New System.Drawing.Size(220, 336)
        Me.cmdTestMonitor.Size = New System.Drawing.Size(140, 25)
        Me.cmdTestMonitor.Location = New System.Drawing.Point(10, 401)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 10)
        Me.cmbCommPort.Size = New System.Drawing.Size(160, 21)
        Me.cmbCommPort.Location = New System.Drawing.Point(10, 33)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 60)
        Me.cmbBaudRate.Size = New System.Drawing.Size(160, 21)
        Me.cmbBaudRate.Location = New System.Drawing.Point(10, 83)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 110)
        Me.cmbParity.Size = New System.Drawing.Size(160, 21)
        Me.cmbParity.Location = New System.Drawing.Point(10, 133)
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 160)
        Me.cmbDataBits.Size = New System.Drawing.Size(160, 21)
        Me.cmbDataBits.Location = New System.Drawing.Point(10, 183)
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 210)
        Me.cmbStopBits.Size = New System.Drawing.Size(160, 21)
        Me.cmbStopBits.Location = New System.Drawing.Point(10, 233)
        Me.cmdMonitorConnect.Size = New System.Drawing.Size(140, 25)
        Me.cmdMonitorConnect.Location = New System.Drawing.Point(10, 260)
        Me.cmdMonitorDisconnect.Size = New System.Drawing.Size(140, 25)
        Me.cmdMonitorDisconnect.Location = New System.Drawing.Point(10, 291)
        Me.lvDefineMonitors.Size = New System.Drawing.Size(300, 300)
        Me.lvDefineMonitors.Location = New System.Drawing.Point(10, 10)
        Me.cmdNewMonitor.Size = New System.Drawing.Size(140, 25)
        Me.cmdNewMonitor.Location = New System.Drawing.Point(10, 316)
        Me.cmdDeleteMonitor.Size = New System.Drawing.Size(140, 25)
        Me.cmdDeleteMonitor.Location = New System.Drawing.Point(10, 347)
        Me.cmdImportMonitor.Size = New System.Drawing.Size(140, 25)
        Me.cmdImportMonitor.Location = New System.Drawing.Point(10, 378)
        Me.lblDefineFunction.AutoSize = True
        Me.lblDefineFunction.Location = New System.Drawing.Point(10, 10)
        Me.cmbDefineFunction.Size = New System.Drawing.Size(160, 21)
        Me.cmbDefineFunction.Location = New System.Drawing.Point(10, 33)
        Me.lblCommand.AutoSize = True
        Me.lblCommand.Location = New System.Drawing.Point(10, 20)
        Me.txtCommand.Size = New System.Drawing.Size(260, 20)
        Me.txtCommand.Location = New System.Drawing.Point(10, 43)
        Me.cmdCommand.Size = New System.Drawing.Size(140, 25)
        Me.cmdCommand.Location = New System.Drawing.Point(10, 69)
        Me.lblHex.AutoSize = True
        Me.lblHex.Location = New System.Drawing.Point(10, 100)
        Me.txtHexValue.Size = New System.Drawing.Size(260, 20)
        Me.txtHexValue.Location = New System.Drawing.Point(10, 123)
        Me.cmdHexValue.Size = New System.Drawing.Size(140, 25)
        Me.cmdHexValue.Location = New System.Drawing.Point(10, 149)
        Me.lblValueType.AutoSize = True
        Me.lblValueType.Location = New System.Drawing.Point(10, 180)
        Me.cmbValueType.Size = New System.Drawing.Size(160, 21)
        Me.cmbValueType.Location = New System.Drawing.Point(10, 203)
        Me.lblDelay.AutoSize = True
        Me.lblDelay.Location = New System.Drawing.Point(10, 230)
        Me.updnDelay.Size = New System.Drawing.Size(80, 20)
        Me.updnDelay.Location = New System.Drawing.Point(10, 253)
        Me.cmdDelay.Size = New System.Drawing.Size(140, 25)
        Me.cmdDelay.Location = New System.Drawing.Point(10, 279)
        Me.lblCarriage.AutoSize = True
        Me.lblCarriage.Location = New System.Drawing.Point(10, 310)
        Me.cmdCarriageReturn.Size = New System.Drawing.Size(140, 25)
        Me.cmdCarriageReturn.Location = New System.Drawing.Point(10, 333)
        Me.lblLineFeed.AutoSize = True
        Me.lblLineFeed.Location = New System.Drawing.Point(10, 364)
        Me.cmdLineFeed.Size = New System.Drawing.Size(140, 25)
        Me.cmdLineFeed.Location = New System.Drawing.Point(10, 387)
        Me.fraCommands.Location = New System.Drawing.Point(10, 60)
        Me.fraCommands.Size = New System.Drawing.Size(280, 422)
        Me.txtCommandString.Size = New System.Drawing.Size(400, 20)
        Me.txtCommandString.Location = New System.Drawing.Point(10, 20)
        Me.cmdClear.Size = New System.Drawing.Size(140, 25)
        Me.cmdClear.Location = New System.Drawing.Point(10, 46)
        Me.fraCommandString.Location = New System.Drawing.Point(10, 488)
        Me.fraCommandString.Size = New System.Drawing.Size(420, 81)
        Me.cmdSaveMonitor.Size = New System.Drawing.Size(140, 25)
        Me.cmdSaveMonitor.Location = New System.Drawing.Point(10, 575)
        Me.splitContainer1.Name = "splitContainer1"
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Text = "OK"
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Text = "Apply"
        Me.cmdMinimize.Name = "cmdMinimize"
        Me.cmdMinimize.Text = "Minimize"
        Me.Controls.Add(Me.splitContainer1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdMinimize)
        Me.propPlayer.Name = "propPlayer"
        Me.treeViewNetworkStructure.Name = "treeViewNetworkStructure"
        Me.splitContainer1.Panel1.Controls.Add(Me.propPlayer)
        Me.splitContainer1.Panel1.Controls.Add(Me.treeViewNetworkStructure)
        Me.TabMainForm.Name = "TabMainForm"
        Me.splitContainer1.Panel2.Controls.Add(Me.TabMainForm)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Text = "Network"
        Me.TabPage1.UseVisualStyleBackColor = True
        Me.TabPage1.AutoScroll = True
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Text = "Activity Logs"
        Me.TabPage2.UseVisualStyleBackColor = True
        Me.TabPage2.AutoScroll = True
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Text = "File Manager"
        Me.TabPage3.UseVisualStyleBackColor = True
        Me.TabPage3.AutoScroll = True
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Text = "EAS"
        Me.TabPage10.UseVisualStyleBackColor = True
        Me.TabPage10.AutoScroll = True
        Me.tabpageInstantCrawl.Name = "tabpageInstantCrawl"
        Me.tabpageInstantCrawl.Text = "Instant Crawl"
        Me.tabpageInstantCrawl.UseVisualStyleBackColor = True
        Me.tabpageInstantCrawl.AutoScroll = True
        Me.tabMisc.Name = "tabMisc"
        Me.tabMisc.Text = "Misc"
        Me.tabMisc.UseVisualStyleBackColor = True
        Me.tabMisc.AutoScroll = True
        Me.tabEmail.Name = "tabEmail"
        Me.tabEmail.Text = "E-mail"
        Me.tabEmail.UseVisualStyleBackColor = True
        Me.tabEmail.AutoScroll = True
        Me.tabAdmin.Name = "tabAdmin"
        Me.tabAdmin.Text = "Admin"
        Me.tabAdmin.UseVisualStyleBackColor = True
        Me.tabAdmin.AutoScroll = True
        Me.tabMonitorControl.Name = "tabMonitorControl"
        Me.tabMonitorControl.Text = "Monitor Control"
        Me.tabMonitorControl.UseVisualStyleBackColor = True
        Me.tabMonitorControl.AutoScroll = True
        Me.TabMainForm.Controls.Add(Me.TabPage1)
        Me.TabMainForm.Controls.Add(Me.TabPage2)
        Me.TabMainForm.Controls.Add(Me.TabPage3)
        Me.TabMainForm.Controls.Add(Me.TabPage10)
        Me.TabMainForm.Controls.Add(Me.tabpageInstantCrawl)
        Me.TabMainForm.Controls.Add(Me.tabMisc)
        Me.TabMainForm.Controls.Add(Me.tabEmail)
        Me.TabMainForm.Controls.Add(Me.tabAdmin)
        Me.TabMainForm.Controls.Add(Me.tabMonitorControl)
        Me.fraMachine.Name = "fraMachine"
        Me.fraMachine.Text = "Preview"
        Me.ListViewGroups.Name = "ListViewGroups"
        Me.ListViewGroups.View = System.Windows.Forms.View.Details
        Me.ListViewGroups.FullRowSelect = True
        Me.lblResponseOverdue.Name = "lblResponseOverdue"
        Me.lblResponseOverdue.Text = "Response overdue after"
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.lblMinutes.Name = "lblMinutes"
        Me.lblMinutes.Text = "minutes"
        Me.TabPage1.Controls.Add(Me.fraMachine)
        Me.TabPage1.Controls.Add(Me.ListViewGroups)
        Me.TabPage1.Controls.Add(Me.lblResponseOverdue)
        Me.TabPage1.Controls.Add(Me.NumericUpDown1)
        Me.TabPage1.Controls.Add(Me.lblMinutes)
        Me.picBorder.Name = "picBorder"
        Me.picPreview.Name = "picPreview"
        Me.fraMachine.Controls.Add(Me.picBorder)
        Me.fraMachine.Controls.Add(Me.picPreview)
        Me.picActivityLogs.Name = "picActivityLogs"
        Me.lblActivityLogs.Name = "lblActivityLogs"
        Me.lblActivityLogs.Text = "Activity Logs"
        Me.tabstripActivityLogs.Name = "tabstripActivityLogs"
        Me.TabPage2.Controls.Add(Me.picActivityLogs)
        Me.TabPage2.Controls.Add(Me.lblActivityLogs)
        Me.TabPage2.Controls.Add(Me.tabstripActivityLogs)
        Me.tabpageEditor.Name = "tabpageEditor"
        Me.tabpageEditor.Text = "Editor"
        Me.tabpageEditor.UseVisualStyleBackColor = True
        Me.tabpageEditor.AutoScroll = True
        Me.tabpagePlayer.Name = "tabpagePlayer"
        Me.tabpagePlayer.Text = "Player"
        Me.tabpagePlayer.UseVisualStyleBackColor = True
        Me.tabpagePlayer.AutoScroll = True
        Me.tabpageDailyUpdate.Name = "tabpageDailyUpdate"
        Me.tabpageDailyUpdate.Text = "Daily Update"
        Me.tabpageDailyUpdate.UseVisualStyleBackColor = True
        Me.tabpageDailyUpdate.AutoScroll = True
        Me.tabstripActivityLogs.Controls.Add(Me.tabpageEditor)
        Me.tabstripActivityLogs.Controls.Add(Me.tabpagePlayer)
        Me.tabstripActivityLogs.Controls.Add(Me.tabpageDailyUpdate)
        Me.ListViewProcess.Name = "ListViewProcess"
        Me.ListViewProcess.View = System.Windows.Forms.View.Details
        Me.ListViewProcess.FullRowSelect = True
        Me.tabpageEditor.Controls.Add(Me.ListViewProcess)
        Me.ListViewPlayer.Name = "ListViewPlayer"
        Me.ListViewPlayer.View = System.Windows.Forms.View.Details
        Me.ListViewPlayer.FullRowSelect = True
        Me.tabpagePlayer.Controls.Add(Me.ListViewPlayer)
        Me.ListViewLog.Name = "ListViewLog"
        Me.ListViewLog.View = System.Windows.Forms.View.Details
        Me.ListViewLog.FullRowSelect = True
        Me.tabpageDailyUpdate.Controls.Add(Me.ListViewLog)
        Me.picFileManager.Name = "picFileManager"
        Me.lblFileManager.Name = "lblFileManager"
        Me.lblFileManager.Text = "File Manager"
        Me.ButtonUpdateList.Name = "ButtonUpdateList"
        Me.ButtonUpdateList.Text = "Update List"
        Me.TabControl1.Name = "TabControl1"
        Me.TabPage3.Controls.Add(Me.picFileManager)
        Me.TabPage3.Controls.Add(Me.lblFileManager)
        Me.TabPage3.Controls.Add(Me.ButtonUpdateList)
        Me.TabPage3.Controls.Add(Me.TabControl1)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Text = "Media"
        Me.TabPage4.UseVisualStyleBackColor = True
        Me.TabPage4.AutoScroll = True
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Text = "Sets"
        Me.TabPage5.UseVisualStyleBackColor = True
        Me.TabPage5.AutoScroll = True
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Text = "Schedules"
        Me.TabPage6.UseVisualStyleBackColor = True
        Me.TabPage6.AutoScroll = True
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Text = "Templates"
        Me.TabPage7.UseVisualStyleBackColor = True
        Me.TabPage7.AutoScroll = True
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Text = "Settings"
        Me.TabPage8.UseVisualStyleBackColor = True
        Me.TabPage8.AutoScroll = True
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.LblMedia.Name = "LblMedia"
        Me.LblMedia.Text = "Media"
        Me.ListViewMedia.Name = "ListViewMedia"
        Me.ListViewMedia.View = System.Windows.Forms.View.Details
        Me.ListViewMedia.FullRowSelect = True
        Me.TabPage4.Controls.Add(Me.LblMedia)
        Me.TabPage4.Controls.Add(Me.ListViewMedia)
        Me.LblSet.Name = "LblSet"
        Me.LblSet.Text = "Sets"
        Me.ListViewSet.Name = "ListViewSet"
        Me.ListViewSet.View = System.Windows.Forms.View.Details
        Me.ListViewSet.FullRowSelect = True
        Me.TabPage5.Controls.Add(Me.LblSet)
        Me.TabPage5.Controls.Add(Me.ListViewSet)
        Me.LblSche.Name = "LblSche"
        Me.LblSche.Text = "Schedules"
        Me.ListViewSche.Name = "ListViewSche"
        Me.ListViewSche.View = System.Windows.Forms.View.Details
        Me.ListViewSche.FullRowSelect = True
        Me.TabPage6.Controls.Add(Me.LblSche)
        Me.TabPage6.Controls.Add(Me.ListViewSche)
        Me.LblTmpl.Name = "LblTmpl"
        Me.LblTmpl.Text = "Templates"
        Me.ListViewTmpl.Name = "ListViewTmpl"
        Me.ListViewTmpl.View = System.Windows.Forms.View.Details
        Me.ListViewTmpl.FullRowSelect = True
        Me.TabPage7.Controls.Add(Me.LblTmpl)
        Me.TabPage7.Controls.Add(Me.ListViewTmpl)
        Me.LblSetting.Name = "LblSetting"
        Me.LblSetting.Text = "Settings"
        Me.ListViewSetting.Name = "ListViewSetting"
        Me.ListViewSetting.View = System.Windows.Forms.View.Details
        Me.ListViewSetting.FullRowSelect = True
        Me.TabPage8.Controls.Add(Me.LblSetting)
        Me.TabPage8.Controls.Add(Me.ListViewSetting)
        Me.picEAS.Name = "picEAS"
        Me.lblEAS.Name = "lblEAS"
        Me.lblEAS.Text = "EAS"
        Me.TabEAS.Name = "TabEAS"
        Me.TabPage10.Controls.Add(Me.picEAS)
        Me.TabPage10.Controls.Add(Me.lblEAS)
        Me.TabPage10.Controls.Add(Me.TabEAS)
        Me.TabPage13.Name = "TabPage13"
        Me.TabPage13.Text = "Serial EAS"
        Me.TabPage13.UseVisualStyleBackColor = True
        Me.TabPage13.AutoScroll = True
        Me.TabPage14.Name = "TabPage14"
        Me.TabPage14.Text = "Instant EAS"
        Me.TabPage14.UseVisualStyleBackColor = True
        Me.TabPage14.AutoScroll = True
        Me.TabEAS.Controls.Add(Me.TabPage13)
        Me.TabEAS.Controls.Add(Me.TabPage14)
        Me.fraSerial.Name = "fraSerial"
        Me.fraSerial.Text = "Serial port"
        Me.TabPage13.Controls.Add(Me.fraSerial)
        Me.lblCommPort.Name = "lblCommPort"
        Me.lblCommPort.Text = "Port"
        Me.cboCommPorts.Name = "cboCommPorts"
        Me.cboCommPorts.Items.AddRange(New Object() {"COM1", "COM2", "COM3", "COM4"})
        Me.lblBaud.Name = "lblBaud"
        Me.lblBaud.Text = "Baud rate"
        Me.cboBaudRate.Name = "cboBaudRate"
        Me.cboBaudRate.Items.AddRange(New Object() {"110", "300", "1200", "2400", "4800", "9600", "19200", "38400", "57600", "115200"})
        Me.lblParity.Name = "lblParity"
        Me.lblParity.Text = "Parity"
        Me.cboParity.Name = "cboParity"
        Me.cboParity.Items.AddRange(New Object() {"Even", "Odd", "None", "Mark", "Space"})
        Me.lblDataBits.Name = "lblDataBits"
        Me.lblDataBits.Text = "Data bits"
        Me.cboDataBits.Name = "cboDataBits"
        Me.cboDataBits.Items.AddRange(New Object() {"5", "6", "7", "8"})
        Me.lblStopBits.Name = "lblStopBits"
        Me.lblStopBits.Text = "Stop bits"
        Me.cboStopBits.Name = "cboStopBits"
        Me.cboStopBits.Items.AddRange(New Object() {"1", "1.5", "2"})
        Me.cmdConnect.Name = "cmdConnect"
        Me.cmdConnect.Text = "Connect"
        Me.cmdDisconnect.Name = "cmdDisconnect"
        Me.cmdDisconnect.Text = "Disconnect"
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Text = ""
        Me.lblRxData.Name = "lblRxData"
        Me.lblRxData.Text = "Received data"
        Me.txtDataRecieved.Name = "txtDataRecieved"
        Me.fraSerial.Controls.Add(Me.lblCommPort)
        Me.fraSerial.Controls.Add(Me.cboCommPorts)
        Me.fraSerial.Controls.Add(Me.lblBaud)
        Me.fraSerial.Controls.Add(Me.cboBaudRate)
        Me.fraSerial.Controls.Add(Me.lblParity)
        Me.fraSerial.Controls.Add(Me.cboParity)
        Me.fraSerial.Controls.Add(Me.lblDataBits)
        Me.fraSerial.Controls.Add(Me.cboDataBits)
        Me.fraSerial.Controls.Add(Me.lblStopBits)
        Me.fraSerial.Controls.Add(Me.cboStopBits)
        Me.fraSerial.Controls.Add(Me.cmdConnect)
        Me.fraSerial.Controls.Add(Me.cmdDisconnect)
        Me.fraSerial.Controls.Add(Me.lblMessage)
        Me.fraSerial.Controls.Add(Me.lblRxData)
        Me.fraSerial.Controls.Add(Me.txtDataRecieved)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Text = "Instant EAS"
        Me.TabPage14.Controls.Add(Me.GroupBox3)
        Me.lblMXEASEvent.Name = "lblMXEASEvent"
        Me.lblMXEASEvent.Text = "EAS event"
        Me.lstEASEvents.Name = "lstEASEvents"
        Me.lblUDTM.Name = "lblUDTM"
        Me.lblUDTM.Text = "UDTM text"
        Me.txtUDTM.Name = "txtUDTM"
        Me.txtUDTM.Multiline = True
        Me.lblDwellTime.Name = "lblDwellTime"
        Me.lblDwellTime.Text = "Dwell time"
        Me.txtDwell.Name = "txtDwell"
        Me.lblSeconds.Name = "lblSeconds"
        Me.lblSeconds.Text = "seconds"
        Me.chkInfinite.Name = "chkInfinite"
        Me.chkInfinite.Text = "Infinite"
        Me.txtEASDwell.Name = "txtEASDwell"
        Me.btnEASSend.Name = "btnEASSend"
        Me.btnEASSend.Text = "Send EAS"
        Me.btnEASStop.Name = "btnEASStop"
        Me.btnEASStop.Text = "Stop EAS"
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Multiline = True
        Me.btnTextSend.Name = "btnTextSend"
        Me.btnTextSend.Text = "Send text message"
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Text = "Stop text message"
        Me.GroupBox3.Controls.Add(Me.lblMXEASEvent)
        Me.GroupBox3.Controls.Add(Me.lstEASEvents)
        Me.GroupBox3.Controls.Add(Me.lblUDTM)
        Me.GroupBox3.Controls.Add(Me.txtUDTM)
        Me.GroupBox3.Controls.Add(Me.lblDwellTime)
        Me.GroupBox3.Controls.Add(Me.txtDwell)
        Me.GroupBox3.Controls.Add(Me.lblSeconds)
        Me.GroupBox3.Controls.Add(Me.chkInfinite)
        Me.GroupBox3.Controls.Add(Me.txtEASDwell)
        Me.GroupBox3.Controls.Add(Me.btnEASSend)
        Me.GroupBox3.Controls.Add(Me.btnEASStop)
        Me.GroupBox3.Controls.Add(Me.txtMessage)
        Me.GroupBox3.Controls.Add(Me.btnTextSend)
        Me.GroupBox3.Controls.Add(Me.btnStop)
        Me.ToolStripInstantCrawl.Name = "ToolStripInstantCrawl"
        Me.rtbInstantCrawl.Name = "rtbInstantCrawl"
        Me.lblInstantCrawlDwell.Name = "lblInstantCrawlDwell"
        Me.lblInstantCrawlDwell.Text = "Dwell"
        Me.txtInstantCrawlDwell.Name = "txtInstantCrawlDwell"
        Me.lblInstantCrawlSeconds.Name = "lblInstantCrawlSeconds"
        Me.lblInstantCrawlSeconds.Text = "seconds"
        Me.chkInvert.Name = "chkInvert"
        Me.chkInvert.Text = "Invert"
        Me.cmdSendInstantCrawl.Name = "cmdSendInstantCrawl"
        Me.cmdSendInstantCrawl.Text = "Send"
        Me.cmdStopInstantCrawl.Name = "cmdStopInstantCrawl"
        Me.cmdStopInstantCrawl.Text = "Stop"
        Me.lblInstantCrawlResponse.Name = "lblInstantCrawlResponse"
        Me.lblInstantCrawlResponse.Text = ""
        Me.tabpageInstantCrawl.Controls.Add(Me.ToolStripInstantCrawl)
        Me.tabpageInstantCrawl.Controls.Add(Me.rtbInstantCrawl)
        Me.tabpageInstantCrawl.Controls.Add(Me.lblInstantCrawlDwell)
        Me.tabpageInstantCrawl.Controls.Add(Me.txtInstantCrawlDwell)
        Me.tabpageInstantCrawl.Controls.Add(Me.lblInstantCrawlSeconds)
        Me.tabpageInstantCrawl.Controls.Add(Me.chkInvert)
        Me.tabpageInstantCrawl.Controls.Add(Me.cmdSendInstantCrawl)
        Me.tabpageInstantCrawl.Controls.Add(Me.cmdStopInstantCrawl)
        Me.tabpageInstantCrawl.Controls.Add(Me.lblInstantCrawlResponse)
        Me.ListTasks.Name = "ListTasks"
        Me.ListTasks.Items.AddRange(New Object() {"Get network structure", "Get server status", "Push log message", "Get media status", "Set network structure"})
        Me.txtServerIP.Name = "txtServerIP"
        Me.ButtonConnectServer.Name = "ButtonConnectServer"
        Me.ButtonConnectServer.Text = "Send request"
        Me.TextBox1.Name = "TextBox1"
        Me.Button1.Name = "Button1"
        Me.Button1.Text = "Download file"
        Me.Button2.Name = "Button2"
        Me.Button2.Text = "Upload file"
        Me.Button3.Name = "Button3"
        Me.Button3.Text = "Write message XML"
        Me.Button4.Name = "Button4"
        Me.Button4.Text = "Button4"
        Me.Button5.Name = "Button5"
        Me.Button5.Text = "Button5"
        Me.ButtonWriteXML.Name = "ButtonWriteXML"
        Me.ButtonWriteXML.Text = "Write XML"
        Me.ButtonPushFiles.Name = "ButtonPushFiles"
        Me.ButtonPushFiles.Text = "Push files"
        Me.ButtonDownloadFiles.Name = "ButtonDownloadFiles"
        Me.ButtonDownloadFiles.Text = "Download files"
        Me.ListBox1.Name = "ListBox1"
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Label3"
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Label10"
        Me.TextBox2.Name = "TextBox2"
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "Label11"
        Me.TextBox3.Name = "TextBox3"
        Me.Button6.Name = "Button6"
        Me.Button6.Text = "Button6"
        Me.Label25.Name = "Label25"
        Me.Label25.Text = "Label25"
        Me.TextBox4.Name = "TextBox4"
        Me.Label26.Name = "Label26"
        Me.Label26.Text = "Label26"
        Me.Label27.Name = "Label27"
        Me.Label27.Text = "Label27"
        Me.TextBox5.Name = "TextBox5"
        Me.Label28.Name = "Label28"
        Me.Label28.Text = "Label28"
        Me.Label29.Name = "Label29"
        Me.Label29.Text = "Label29"
        Me.TextBox6.Name = "TextBox6"
        Me.Label30.Name = "Label30"
        Me.Label30.Text = "Label30"
        Me.tabMisc.Controls.Add(Me.ListTasks)
        Me.tabMisc.Controls.Add(Me.txtServerIP)
        Me.tabMisc.Controls.Add(Me.ButtonConnectServer)
        Me.tabMisc.Controls.Add(Me.TextBox1)
        Me.tabMisc.Controls.Add(Me.Button1)
        Me.tabMisc.Controls.Add(Me.Button2)
        Me.tabMisc.Controls.Add(Me.Button3)
        Me.tabMisc.Controls.Add(Me.Button4)
        Me.tabMisc.Controls.Add(Me.Button5)
        Me.tabMisc.Controls.Add(Me.ButtonWriteXML)
        Me.tabMisc.Controls.Add(Me.ButtonPushFiles)
        Me.tabMisc.Controls.Add(Me.ButtonDownloadFiles)
        Me.tabMisc.Controls.Add(Me.ListBox1)
        Me.tabMisc.Controls.Add(Me.Label3)
        Me.tabMisc.Controls.Add(Me.Label10)
        Me.tabMisc.Controls.Add(Me.TextBox2)
        Me.tabMisc.Controls.Add(Me.Label11)
        Me.tabMisc.Controls.Add(Me.TextBox3)
        Me.tabMisc.Controls.Add(Me.Button6)
        Me.tabMisc.Controls.Add(Me.Label25)
        Me.tabMisc.Controls.Add(Me.TextBox4)
        Me.tabMisc.Controls.Add(Me.Label26)
        Me.tabMisc.Controls.Add(Me.Label27)
        Me.tabMisc.Controls.Add(Me.TextBox5)
        Me.tabMisc.Controls.Add(Me.Label28)
        Me.tabMisc.Controls.Add(Me.Label29)
        Me.tabMisc.Controls.Add(Me.TextBox6)
        Me.tabMisc.Controls.Add(Me.Label30)
        Me.picEmail.Name = "picEmail"
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Text = "E-mail"
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Text = "From"
        Me.txtFrom.Name = "txtFrom"
        Me.lblToEmail.Name = "lblToEmail"
        Me.lblToEmail.Text = "To"
        Me.txtTo.Name = "txtTo"
        Me.lblSMTPServer.Name = "lblSMTPServer"
        Me.lblSMTPServer.Text = "SMTP server"
        Me.txtServer.Name = "txtServer"
        Me.chkAuthentication.Name = "chkAuthentication"
        Me.chkAuthentication.Text = "SMTP server requires authentication"
        Me.cmdAuthentication.Name = "cmdAuthentication"
        Me.cmdAuthentication.Text = "Settings..."
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Text = "Subject"
        Me.txtSubject.Name = "txtSubject"
        Me.lblMessageText.Name = "lblMessageText"
        Me.lblMessageText.Text = "Message"
        Me.txtBody.Name = "txtBody"
        Me.txtBody.Multiline = True
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Text = "Save"
        Me.fraEmail.Name = "fraEmail"
        Me.fraEmail.Text = "Unresponsive players"
        Me.tabEmail.Controls.Add(Me.picEmail)
        Me.tabEmail.Controls.Add(Me.lblEmail)
        Me.tabEmail.Controls.Add(Me.lblFrom)
        Me.tabEmail.Controls.Add(Me.txtFrom)
        Me.tabEmail.Controls.Add(Me.lblToEmail)
        Me.tabEmail.Controls.Add(Me.txtTo)
        Me.tabEmail.Controls.Add(Me.lblSMTPServer)
        Me.tabEmail.Controls.Add(Me.txtServer)
        Me.tabEmail.Controls.Add(Me.chkAuthentication)
        Me.tabEmail.Controls.Add(Me.cmdAuthentication)
        Me.tabEmail.Controls.Add(Me.lblSubject)
        Me.tabEmail.Controls.Add(Me.txtSubject)
        Me.tabEmail.Controls.Add(Me.lblMessageText)
        Me.tabEmail.Controls.Add(Me.txtBody)
        Me.tabEmail.Controls.Add(Me.btnSave)
        Me.tabEmail.Controls.Add(Me.fraEmail)
        Me.lblUnresponsive.Name = "lblUnresponsive"
        Me.lblUnresponsive.Text = "E-mail when a player has not checked in for"
        Me.updnEmail.Name = "updnEmail"
        Me.lblEmailMinutes.Name = "lblEmailMinutes"
        Me.lblEmailMinutes.Text = "minutes"
        Me.fraEmail.Controls.Add(Me.lblUnresponsive)
        Me.fraEmail.Controls.Add(Me.updnEmail)
        Me.fraEmail.Controls.Add(Me.lblEmailMinutes)
        Me.picUsers.Name = "picUsers"
        Me.lblUsers.Name = "lblUsers"
        Me.lblUsers.Text = "Users"
        Me.fraUsers.Name = "fraUsers"
        Me.fraUsers.Text = "Users"
        Me.PictureBox1.Name = "PictureBox1"
        Me.lblPlayerOptions.Name = "lblPlayerOptions"
        Me.lblPlayerOptions.Text = "Player options"
        Me.fraPlayerOptions.Name = "fraPlayerOptions"
        Me.fraPlayerOptions.Text = "Player options"
        Me.tabAdmin.Controls.Add(Me.picUsers)
        Me.tabAdmin.Controls.Add(Me.lblUsers)
        Me.tabAdmin.Controls.Add(Me.fraUsers)
        Me.tabAdmin.Controls.Add(Me.PictureBox1)
        Me.tabAdmin.Controls.Add(Me.lblPlayerOptions)
        Me.tabAdmin.Controls.Add(Me.fraPlayerOptions)
        Me.lstUsers.Name = "lstUsers"
        Me.cmdAddUser.Name = "cmdAddUser"
        Me.cmdAddUser.Text = "Add..."
        Me.cmdUserProperties.Name = "cmdUserProperties"
        Me.cmdUserProperties.Text = "Properties..."
        Me.cmdDeleteUser.Name = "cmdDeleteUser"
        Me.cmdDeleteUser.Text = "Delete"
        Me.cmdDeleteUsers.Name = "cmdDeleteUsers"
        Me.cmdDeleteUsers.Text = "Delete all"
        Me.fraUsers.Controls.Add(Me.lstUsers)
        Me.fraUsers.Controls.Add(Me.cmdAddUser)
        Me.fraUsers.Controls.Add(Me.cmdUserProperties)
        Me.fraUsers.Controls.Add(Me.cmdDeleteUser)
        Me.fraUsers.Controls.Add(Me.cmdDeleteUsers)
        Me.chkAutoSense.Name = "chkAutoSense"
        Me.chkAutoSense.Text = "AutoSense new players"
        Me.chkReenable.Name = "chkReenable"
        Me.chkReenable.Text = "Re-enable players"
        Me.chkPlayerFolders.Name = "chkPlayerFolders"
        Me.chkPlayerFolders.Text = "Player folders"
        Me.fraPlayerOptions.Controls.Add(Me.chkAutoSense)
        Me.fraPlayerOptions.Controls.Add(Me.chkReenable)
        Me.fraPlayerOptions.Controls.Add(Me.chkPlayerFolders)
        Me.picMonitorControl.Name = "picMonitorControl"
        Me.lblMonitorControl.Name = "lblMonitorControl"
        Me.lblMonitorControl.Text = "Monitor Control"
        Me.TabControl2.Name = "TabControl2"
        Me.tabMonitorControl.Controls.Add(Me.picMonitorControl)
        Me.tabMonitorControl.Controls.Add(Me.lblMonitorControl)
        Me.tabMonitorControl.Controls.Add(Me.TabControl2)
        Me.tabDefine.Name = "tabDefine"
        Me.tabDefine.Text = "Define"
        Me.tabDefine.UseVisualStyleBackColor = True
        Me.tabDefine.AutoScroll = True
        Me.tabAdvanced.Name = "tabAdvanced"
        Me.tabAdvanced.Text = "Advanced"
        Me.tabAdvanced.UseVisualStyleBackColor = True
        Me.tabAdvanced.AutoScroll = True
        Me.tabPublish.Name = "tabPublish"
        Me.tabPublish.Text = "Publish"
        Me.tabPublish.UseVisualStyleBackColor = True
        Me.tabPublish.AutoScroll = True
        Me.tabTest.Name = "tabTest"
        Me.tabTest.Text = "Test"
        Me.tabTest.UseVisualStyleBackColor = True
        Me.tabTest.AutoScroll = True
        Me.TabControl2.Controls.Add(Me.tabDefine)
        Me.TabControl2.Controls.Add(Me.tabAdvanced)
        Me.TabControl2.Controls.Add(Me.tabPublish)
        Me.TabControl2.Controls.Add(Me.tabTest)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.tabDefine.Controls.Add(Me.SplitContainer2)
        Me.lvDefineMonitors.Name = "lvDefineMonitors"
        Me.lvDefineMonitors.View = System.Windows.Forms.View.Details
        Me.lvDefineMonitors.FullRowSelect = True
        Me.cmdNewMonitor.Name = "cmdNewMonitor"
        Me.cmdNewMonitor.Text = "New"
        Me.cmdDeleteMonitor.Name = "cmdDeleteMonitor"
        Me.cmdDeleteMonitor.Text = "Delete"
        Me.cmdImportMonitor.Name = "cmdImportMonitor"
        Me.cmdImportMonitor.Text = "Import..."
        Me.SplitContainer2.Panel1.Controls.Add(Me.lvDefineMonitors)
        Me.SplitContainer2.Panel1.Controls.Add(Me.cmdNewMonitor)
        Me.SplitContainer2.Panel1.Controls.Add(Me.cmdDeleteMonitor)
        Me.SplitContainer2.Panel1.Controls.Add(Me.cmdImportMonitor)
        Me.lblDefineFunction.Name = "lblDefineFunction"
        Me.lblDefineFunction.Text = "Function"
        Me.cmbDefineFunction.Name = "cmbDefineFunction"
        Me.cmbDefineFunction.Items.AddRange(New Object() {"PowerOn", "PowerOff"})
        Me.fraCommands.Name = "fraCommands"
        Me.fraCommands.Text = "Commands"
        Me.fraCommandString.Name = "fraCommandString"
        Me.fraCommandString.Text = "Command string"
        Me.cmdSaveMonitor.Name = "cmdSaveMonitor"
        Me.cmdSaveMonitor.Text = "Save"
        Me.SplitContainer2.Panel2.Controls.Add(Me.lblDefineFunction)
        Me.SplitContainer2.Panel2.Controls.Add(Me.cmbDefineFunction)
        Me.SplitContainer2.Panel2.Controls.Add(Me.fraCommands)
        Me.SplitContainer2.Panel2.Controls.Add(Me.fraCommandString)
        Me.SplitContainer2.Panel2.Controls.Add(Me.cmdSaveMonitor)
        Me.lblCommand.Name = "lblCommand"
        Me.lblCommand.Text = "Command"
        Me.txtCommand.Name = "txtCommand"
        Me.cmdCommand.Name = "cmdCommand"
        Me.cmdCommand.Text = "Add command"
        Me.lblHex.Name = "lblHex"
        Me.lblHex.Text = "Hex value"
        Me.txtHexValue.Name = "txtHexValue"
        Me.cmdHexValue.Name = "cmdHexValue"
        Me.cmdHexValue.Text = "Add hex value"
        Me.lblValueType.Name = "lblValueType"
        Me.lblValueType.Text = "Value type"
        Me.cmbValueType.Name = "cmbValueType"
        Me.lblDelay.Name = "lblDelay"
        Me.lblDelay.Text = "Delay (ms)"
        Me.updnDelay.Name = "updnDelay"
        Me.cmdDelay.Name = "cmdDelay"
        Me.cmdDelay.Text = "Add delay"
        Me.lblCarriage.Name = "lblCarriage"
        Me.lblCarriage.Text = "Carriage return"
        Me.cmdCarriageReturn.Name = "cmdCarriageReturn"
        Me.cmdCarriageReturn.Text = "Add CR"
        Me.lblLineFeed.Name = "lblLineFeed"
        Me.lblLineFeed.Text = "Line feed"
        Me.cmdLineFeed.Name = "cmdLineFeed"
        Me.cmdLineFeed.Text = "Add LF"
        Me.fraCommands.Controls.Add(Me.lblCommand)
        Me.fraCommands.Controls.Add(Me.txtCommand)
        Me.fraCommands.Controls.Add(Me.cmdCommand)
        Me.fraCommands.Controls.Add(Me.lblHex)
        Me.fraCommands.Controls.Add(Me.txtHexValue)
        Me.fraCommands.Controls.Add(Me.cmdHexValue)
        Me.fraCommands.Controls.Add(Me.lblValueType)
        Me.fraCommands.Controls.Add(Me.cmbValueType)
        Me.fraCommands.Controls.Add(Me.lblDelay)
        Me.fraCommands.Controls.Add(Me.updnDelay)
        Me.fraCommands.Controls.Add(Me.cmdDelay)
        Me.fraCommands.Controls.Add(Me.lblCarriage)
        Me.fraCommands.Controls.Add(Me.cmdCarriageReturn)
        Me.fraCommands.Controls.Add(Me.lblLineFeed)
        Me.fraCommands.Controls.Add(Me.cmdLineFeed)
        Me.txtCommandString.Name = "txtCommandString"
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Text = "Clear"
        Me.fraCommandString.Controls.Add(Me.txtCommandString)
        Me.fraCommandString.Controls.Add(Me.cmdClear)
        Me.lblAdvanced.Name = "lblAdvanced"
        Me.lblAdvanced.Text = "Monitor library"
        Me.DataGridView1.Name = "DataGridView1"
        Me.cmdSaveData.Name = "cmdSaveData"
        Me.cmdSaveData.Text = "Save"
        Me.tabAdvanced.Controls.Add(Me.lblAdvanced)
        Me.tabAdvanced.Controls.Add(Me.DataGridView1)
        Me.tabAdvanced.Controls.Add(Me.cmdSaveData)
        Me.lblTestCommandString.Name = "lblTestCommandString"
        Me.lblTestCommandString.Text = "Command string"
        Me.txtTestCommandString.Name = "txtTestCommandString"
        Me.fraSerialPortMonitor.Name = "fraSerialPortMonitor"
        Me.fraSerialPortMonitor.Text = "Serial port"
        Me.cmdTestMonitor.Name = "cmdTestMonitor"
        Me.cmdTestMonitor.Text = "Test"
        Me.tabTest.Controls.Add(Me.lblTestCommandString)
        Me.tabTest.Controls.Add(Me.txtTestCommandString)
        Me.tabTest.Controls.Add(Me.fraSerialPortMonitor)
        Me.tabTest.Controls.Add(Me.cmdTestMonitor)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Port"
        Me.cmbCommPort.Name = "cmbCommPort"
        Me.cmbCommPort.Items.AddRange(New Object() {"COM1", "COM2", "COM3", "COM4"})
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Baud rate"
        Me.cmbBaudRate.Name = "cmbBaudRate"
        Me.cmbBaudRate.Items.AddRange(New Object() {"110", "300", "1200", "2400", "4800", "9600", "19200", "38400", "57600", "115200"})
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Parity"
        Me.cmbParity.Name = "cmbParity"
        Me.cmbParity.Items.AddRange(New Object() {"Even", "Odd", "None", "Mark", "Space"})
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Data bits"
        Me.cmbDataBits.Name = "cmbDataBits"
        Me.cmbDataBits.Items.AddRange(New Object() {"5", "6", "7", "8"})
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Stop bits"
        Me.cmbStopBits.Name = "cmbStopBits"
        Me.cmbStopBits.Items.AddRange(New Object() {"1", "1.5", "2"})
        Me.cmdMonitorConnect.Name = "cmdMonitorConnect"
        Me.cmdMonitorConnect.Text = "Connect"
        Me.cmdMonitorDisconnect.Name = "cmdMonitorDisconnect"
        Me.cmdMonitorDisconnect.Text = "Disconnect"
        Me.fraSerialPortMonitor.Controls.Add(Me.Label4)
        Me.fraSerialPortMonitor.Controls.Add(Me.cmbCommPort)
        Me.fraSerialPortMonitor.Controls.Add(Me.Label5)
        Me.fraSerialPortMonitor.Controls.Add(Me.cmbBaudRate)
        Me.fraSerialPortMonitor.Controls.Add(Me.Label6)
        Me.fraSerialPortMonitor.Controls.Add(Me.cmbParity)
        Me.fraSerialPortMonitor.Controls.Add(Me.Label7)
        Me.fraSerialPortMonitor.Controls.Add(Me.cmbDataBits)
        Me.fraSerialPortMonitor.Controls.Add(Me.Label8)
        Me.fraSerialPortMonitor.Controls.Add(Me.cmbStopBits)
        Me.fraSerialPortMonitor.Controls.Add(Me.cmdMonitorConnect)
        Me.fraSerialPortMonitor.Controls.Add(Me.cmdMonitorDisconnect)
        Me.treeViewNetworkStructure.HideSelection = False
        Me.serverBGWorker.WorkerReportsProgress = True
        Me.serverBGWorker.WorkerSupportsCancellation = True
        Me.SerialTimer.Interval = 1000
        Me.RunClock.Interval = 1000
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.updnEmail.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.updnDelay.Maximum = New Decimal(New Integer() {60000, 0, 0, 0})
        Me.cmbFontName.Name = "cmbFontName"
        Me.cmbFontName.Size = New System.Drawing.Size(160, 25)
        Me.cmbFontSize.Name = "cmbFontSize"
        Me.cmbFontSize.Size = New System.Drawing.Size(50, 25)
        Me.btnBold.Name = "btnBold"
        Me.btnBold.Text = "B"
        Me.btnBold.CheckOnClick = True
        Me.btnItalic.Name = "btnItalic"
        Me.btnItalic.Text = "I"
        Me.btnItalic.CheckOnClick = True
        Me.btnUnderline.Name = "btnUnderline"
        Me.btnUnderline.Text = "U"
        Me.btnUnderline.CheckOnClick = True
        Me.ToolStripInstantCrawl.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmbFontName, Me.cmbFontSize, Me.ToolStripSeparator3, Me.btnBold, Me.btnItalic, Me.btnUnderline})
        Me.ToolStripInstantCrawl.Name = "ToolStripInstantCrawl"
        Me.AddToolStripMenuItem.Name = "AddToolStripMenuItem"
        Me.AddToolStripMenuItem.Text = "Add player"
        Me.AddDivisionToolStripMenuItem.Name = "AddDivisionToolStripMenuItem"
        Me.AddDivisionToolStripMenuItem.Text = "Add division"
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Text = "Delete"
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.EnableToolStripMenuItem.Name = "EnableToolStripMenuItem"
        Me.EnableToolStripMenuItem.Text = "Enable"
        Me.DisableToolStripMenuItem.Name = "DisableToolStripMenuItem"
        Me.DisableToolStripMenuItem.Text = "Disable"
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.MoveUpToolStripMenuItem.Name = "MoveUpToolStripMenuItem"
        Me.MoveUpToolStripMenuItem.Text = "Move up"
        Me.MoveDownToolStripMenuItem.Name = "MoveDownToolStripMenuItem"
        Me.MoveDownToolStripMenuItem.Text = "Move down"
        Me.MoveToAnotherDivisionToolStripMenuItem.Name = "MoveToAnotherDivisionToolStripMenuItem"
        Me.MoveToAnotherDivisionToolStripMenuItem.Text = "Move to another division"
        Me.ctxNetwork.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddToolStripMenuItem, Me.AddDivisionToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.ToolStripSeparator1, Me.EnableToolStripMenuItem, Me.DisableToolStripMenuItem, Me.ToolStripSeparator2, Me.MoveUpToolStripMenuItem, Me.MoveDownToolStripMenuItem, Me.MoveToAnotherDivisionToolStripMenuItem})
        Me.ctxNetwork.Name = "ctxNetwork"
        Me.txtInstantCrawlDwell.Text = "10"
        Me.txtDwell.Text = "10"
        Me.Name = "MainForm"
        Me.Text = "Back end"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnDelay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMonitorControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEAS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFileManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picActivityLogs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEmail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.updnEmail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBorder, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.splitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

End Class
