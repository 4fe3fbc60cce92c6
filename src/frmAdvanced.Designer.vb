Partial Class frmAdvanced
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAdvanced))
        Me.Tabs = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtCommand = New System.Windows.Forms.TextBox()
        Me.txtConsole = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFileData = New System.Windows.Forms.TextBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.lvFiles = New System.Windows.Forms.ListView()
        Me.colFileName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colContent = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.btnFMInstall = New System.Windows.Forms.Button()
        Me.btnFMBrowse = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtFMFile = New System.Windows.Forms.TextBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.chkLogRX = New System.Windows.Forms.CheckBox()
        Me.btnBrowseLogRX = New System.Windows.Forms.Button()
        Me.txtPathLogRX = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtConsoleInput = New System.Windows.Forms.TextBox()
        Me.btnClearReceivedData = New System.Windows.Forms.Button()
        Me.txtReceivedData = New System.Windows.Forms.TextBox()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.btnOpenFolderEXE = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnSessionUnlock = New System.Windows.Forms.Button()
        Me.gbFileTransfer = New System.Windows.Forms.GroupBox()
        Me.btnLoadUploader = New System.Windows.Forms.Button()
        Me.gbCRC = New System.Windows.Forms.GroupBox()
        Me.btnRefreshCRC = New System.Windows.Forms.Button()
        Me.chkUseClipboardForCRC = New System.Windows.Forms.CheckBox()
        Me.chkPadSUBChar = New System.Windows.Forms.CheckBox()
        Me.chkUseLinuxEOL = New System.Windows.Forms.CheckBox()
        Me.txtCRC = New System.Windows.Forms.TextBox()
        Me.gbFile = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDestFileName = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.txtSrcFileName = New System.Windows.Forms.TextBox()
        Me.btnFileUpload = New System.Windows.Forms.Button()
        Me.gbBatchFiles = New System.Windows.Forms.GroupBox()
        Me.btnCreateAllBatchFiles = New System.Windows.Forms.Button()
        Me.btnSaveBatchFiles = New System.Windows.Forms.Button()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtConformMessages = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnConformProfileIntervalFiles = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cbRulesConformity = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.btnBrowsePathInterval = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPathIntervalConform = New System.Windows.Forms.TextBox()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.gbSiteCleaningTasks = New System.Windows.Forms.GroupBox()
        Me.chkSiteCleanRelocateMisplacedData = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanRelocateMisplacedCalibration = New System.Windows.Forms.CheckBox()
        Me.btnSiteCleanToggleAllChecks = New System.Windows.Forms.Button()
        Me.chkSiteCleanDevicesRemoveMalformed = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanRemoveBakFiles = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanDevicesMisplacedRelocate = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanDeleteEmptyFolders = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanDevicesMisplacedInactiveDetect = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanDevicesInactiveArchive = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanDevicesMisplacedArchive = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanDevicesRefresh = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanDerivedArchive = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanDerivedDelete = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanDerivedDetect = New System.Windows.Forms.CheckBox()
        Me.chkSiteCleanRefreshSubfolders = New System.Windows.Forms.CheckBox()
        Me.btnGoCleanSiteFolder = New System.Windows.Forms.Button()
        Me.txtPathSiteFolderWorkspace = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.gbProgCleanSiteFolder = New System.Windows.Forms.GroupBox()
        Me.btnCancelCleanSiteFolder = New System.Windows.Forms.Button()
        Me.lbProgCleanSiteFolder = New System.Windows.Forms.Label()
        Me.pbProgCleanSiteFolder = New System.Windows.Forms.ProgressBar()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.btnBrowseSiteFolder = New System.Windows.Forms.Button()
        Me.txtPathSiteFolder = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtMessageCleanSiteFolder = New System.Windows.Forms.TextBox()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.chkWrap305Numbers = New System.Windows.Forms.CheckBox()
        Me.cmbFakeModemBaud = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lbModemMode = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtFakeModemDataTransfer = New System.Windows.Forms.TextBox()
        Me.lbFakeModemStatusTCP = New System.Windows.Forms.Label()
        Me.lbFakeModemStatusCOM = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.btnFakeModemStartStop = New System.Windows.Forms.Button()
        Me.txtFakeModemPortNumber = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.cmbGenSitesFilter = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.cmbGenSitesTargetVer = New System.Windows.Forms.ComboBox()
        Me.txtPathFolderExcludeDevices = New System.Windows.Forms.TextBox()
        Me.btnGenMissingDialList = New System.Windows.Forms.Button()
        Me.dtpGenSiteDate = New System.Windows.Forms.DateTimePicker()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.txtGenSiteGroupID = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtGenSiteModemCOM = New System.Windows.Forms.TextBox()
        Me.txtGenSiteFilesOutput = New System.Windows.Forms.TextBox()
        Me.btnGenerateSiteFiles = New System.Windows.Forms.Button()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtPathFolderAppData = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtPathDevicesList = New System.Windows.Forms.TextBox()
        Me.btnTestAutodialler = New System.Windows.Forms.Button()
        Me.tmrRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFMFile = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.Tabs.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbFileTransfer.SuspendLayout()
        Me.gbCRC.SuspendLayout()
        Me.gbFile.SuspendLayout()
        Me.gbBatchFiles.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.gbSiteCleaningTasks.SuspendLayout()
        Me.gbProgCleanSiteFolder.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tabs
        '
        Me.Tabs.Controls.Add(Me.TabPage1)
        Me.Tabs.Controls.Add(Me.TabPage2)
        Me.Tabs.Controls.Add(Me.TabPage3)
        Me.Tabs.Controls.Add(Me.TabPage4)
        Me.Tabs.Controls.Add(Me.TabPage5)
        Me.Tabs.Controls.Add(Me.TabPage6)
        Me.Tabs.Controls.Add(Me.TabPage7)
        Me.Tabs.Controls.Add(Me.TabPage8)
        Me.Tabs.Controls.Add(Me.TabPage9)
        Me.Tabs.Location = New System.Drawing.Point(8, 12)
        Me.Tabs.Name = "Tabs"
        Me.Tabs.SelectedIndex = 0
        Me.Tabs.Size = New System.Drawing.Size(578, 494)
        Me.Tabs.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtCommand)
        Me.TabPage1.Controls.Add(Me.txtConsole)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(570, 468)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Console"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'txtCommand
        '
        Me.txtCommand.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCommand.Location = New System.Drawing.Point(8, 368)
        Me.txtCommand.Name = "txtCommand"
        Me.txtCommand.Size = New System.Drawing.Size(536, 20)
        Me.txtCommand.TabIndex = 1
        '
        'txtConsole
        '
        Me.txtConsole.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtConsole.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtConsole.Location = New System.Drawing.Point(8, 8)
        Me.txtConsole.Multiline = True
        Me.txtConsole.Name = "txtConsole"
        Me.txtConsole.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtConsole.Size = New System.Drawing.Size(548, 352)
        Me.txtConsole.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.btnCancel)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.txtFileData)
        Me.TabPage2.Controls.Add(Me.btnRefresh)
        Me.TabPage2.Controls.Add(Me.lvFiles)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(570, 468)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "File Explorer"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(480, 12)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Selected File Data"
        '
        'txtFileData
        '
        Me.txtFileData.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFileData.Location = New System.Drawing.Point(8, 44)
        Me.txtFileData.Name = "txtFileData"
        Me.txtFileData.Size = New System.Drawing.Size(452, 22)
        Me.txtFileData.TabIndex = 6
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(480, 40)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(75, 27)
        Me.btnRefresh.TabIndex = 5
        Me.btnRefresh.Text = "Refresh List"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'lvFiles
        '
        Me.lvFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFileName, Me.colContent})
        Me.lvFiles.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvFiles.FullRowSelect = True
        Me.lvFiles.GridLines = True
        Me.lvFiles.HideSelection = False
        Me.lvFiles.Location = New System.Drawing.Point(8, 72)
        Me.lvFiles.MultiSelect = False
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.Size = New System.Drawing.Size(548, 316)
        Me.lvFiles.TabIndex = 4
        Me.lvFiles.UseCompatibleStateImageBehavior = False
        Me.lvFiles.View = System.Windows.Forms.View.Details
        '
        'colFileName
        '
        Me.colFileName.Text = "File"
        Me.colFileName.Width = 111
        '
        'colContent
        '
        Me.colContent.Text = "Content"
        Me.colContent.Width = 342
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnFMInstall)
        Me.TabPage3.Controls.Add(Me.btnFMBrowse)
        Me.TabPage3.Controls.Add(Me.Label2)
        Me.TabPage3.Controls.Add(Me.txtFMFile)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(570, 468)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Firmware Install"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnFMInstall
        '
        Me.btnFMInstall.Location = New System.Drawing.Point(212, 192)
        Me.btnFMInstall.Name = "btnFMInstall"
        Me.btnFMInstall.Size = New System.Drawing.Size(120, 36)
        Me.btnFMInstall.TabIndex = 3
        Me.btnFMInstall.Text = "Install"
        Me.btnFMInstall.UseVisualStyleBackColor = True
        '
        'btnFMBrowse
        '
        Me.btnFMBrowse.Location = New System.Drawing.Point(476, 100)
        Me.btnFMBrowse.Name = "btnFMBrowse"
        Me.btnFMBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnFMBrowse.TabIndex = 2
        Me.btnFMBrowse.Text = "Browse"
        Me.btnFMBrowse.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(101, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Select Firmware file:"
        '
        'txtFMFile
        '
        Me.txtFMFile.Location = New System.Drawing.Point(16, 36)
        Me.txtFMFile.Multiline = True
        Me.txtFMFile.Name = "txtFMFile"
        Me.txtFMFile.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtFMFile.Size = New System.Drawing.Size(536, 56)
        Me.txtFMFile.TabIndex = 0
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.btnTest)
        Me.TabPage4.Controls.Add(Me.chkLogRX)
        Me.TabPage4.Controls.Add(Me.btnBrowseLogRX)
        Me.TabPage4.Controls.Add(Me.txtPathLogRX)
        Me.TabPage4.Controls.Add(Me.Label4)
        Me.TabPage4.Controls.Add(Me.txtConsoleInput)
        Me.TabPage4.Controls.Add(Me.btnClearReceivedData)
        Me.TabPage4.Controls.Add(Me.txtReceivedData)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(570, 468)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Received data"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(316, 351)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(101, 33)
        Me.btnTest.TabIndex = 8
        Me.btnTest.Text = "TEST"
        Me.btnTest.UseVisualStyleBackColor = True
        Me.btnTest.Visible = False
        '
        'chkLogRX
        '
        Me.chkLogRX.AutoSize = True
        Me.chkLogRX.Location = New System.Drawing.Point(6, 420)
        Me.chkLogRX.Name = "chkLogRX"
        Me.chkLogRX.Size = New System.Drawing.Size(72, 17)
        Me.chkLogRX.TabIndex = 7
        Me.chkLogRX.Text = "Log to file"
        Me.chkLogRX.UseVisualStyleBackColor = True
        '
        'btnBrowseLogRX
        '
        Me.btnBrowseLogRX.Location = New System.Drawing.Point(500, 437)
        Me.btnBrowseLogRX.Name = "btnBrowseLogRX"
        Me.btnBrowseLogRX.Size = New System.Drawing.Size(65, 26)
        Me.btnBrowseLogRX.TabIndex = 6
        Me.btnBrowseLogRX.Text = "Browse..."
        Me.btnBrowseLogRX.UseVisualStyleBackColor = True
        '
        'txtPathLogRX
        '
        Me.txtPathLogRX.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPathLogRX.Location = New System.Drawing.Point(6, 437)
        Me.txtPathLogRX.Name = "txtPathLogRX"
        Me.txtPathLogRX.Size = New System.Drawing.Size(488, 26)
        Me.txtPathLogRX.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 372)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(225, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Use area below to send keypresses to device:"
        '
        'txtConsoleInput
        '
        Me.txtConsoleInput.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtConsoleInput.Location = New System.Drawing.Point(6, 388)
        Me.txtConsoleInput.Name = "txtConsoleInput"
        Me.txtConsoleInput.Size = New System.Drawing.Size(559, 26)
        Me.txtConsoleInput.TabIndex = 2
        '
        'btnClearReceivedData
        '
        Me.btnClearReceivedData.Location = New System.Drawing.Point(433, 352)
        Me.btnClearReceivedData.Name = "btnClearReceivedData"
        Me.btnClearReceivedData.Size = New System.Drawing.Size(115, 33)
        Me.btnClearReceivedData.TabIndex = 1
        Me.btnClearReceivedData.Text = "Clear"
        Me.btnClearReceivedData.UseVisualStyleBackColor = True
        '
        'txtReceivedData
        '
        Me.txtReceivedData.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtReceivedData.Location = New System.Drawing.Point(0, 3)
        Me.txtReceivedData.Multiline = True
        Me.txtReceivedData.Name = "txtReceivedData"
        Me.txtReceivedData.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtReceivedData.Size = New System.Drawing.Size(565, 343)
        Me.txtReceivedData.TabIndex = 0
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.btnOpenFolderEXE)
        Me.TabPage5.Controls.Add(Me.GroupBox1)
        Me.TabPage5.Controls.Add(Me.gbFileTransfer)
        Me.TabPage5.Controls.Add(Me.gbCRC)
        Me.TabPage5.Controls.Add(Me.gbFile)
        Me.TabPage5.Controls.Add(Me.gbBatchFiles)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(570, 468)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Miscellaneous"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'btnOpenFolderEXE
        '
        Me.btnOpenFolderEXE.Location = New System.Drawing.Point(295, 17)
        Me.btnOpenFolderEXE.Name = "btnOpenFolderEXE"
        Me.btnOpenFolderEXE.Size = New System.Drawing.Size(135, 69)
        Me.btnOpenFolderEXE.TabIndex = 13
        Me.btnOpenFolderEXE.Text = "Open EXE folder"
        Me.btnOpenFolderEXE.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnSessionUnlock)
        Me.GroupBox1.Location = New System.Drawing.Point(179, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(110, 91)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Session"
        '
        'btnSessionUnlock
        '
        Me.btnSessionUnlock.Location = New System.Drawing.Point(6, 14)
        Me.btnSessionUnlock.Name = "btnSessionUnlock"
        Me.btnSessionUnlock.Size = New System.Drawing.Size(98, 28)
        Me.btnSessionUnlock.TabIndex = 11
        Me.btnSessionUnlock.Text = "Unlock"
        Me.btnSessionUnlock.UseVisualStyleBackColor = True
        '
        'gbFileTransfer
        '
        Me.gbFileTransfer.Controls.Add(Me.btnLoadUploader)
        Me.gbFileTransfer.Location = New System.Drawing.Point(436, 3)
        Me.gbFileTransfer.Name = "gbFileTransfer"
        Me.gbFileTransfer.Size = New System.Drawing.Size(124, 91)
        Me.gbFileTransfer.TabIndex = 10
        Me.gbFileTransfer.TabStop = False
        Me.gbFileTransfer.Text = "File transfer"
        '
        'btnLoadUploader
        '
        Me.btnLoadUploader.Location = New System.Drawing.Point(11, 19)
        Me.btnLoadUploader.Name = "btnLoadUploader"
        Me.btnLoadUploader.Size = New System.Drawing.Size(99, 23)
        Me.btnLoadUploader.TabIndex = 9
        Me.btnLoadUploader.Text = "Upload..."
        Me.btnLoadUploader.UseVisualStyleBackColor = True
        '
        'gbCRC
        '
        Me.gbCRC.Controls.Add(Me.btnRefreshCRC)
        Me.gbCRC.Controls.Add(Me.chkUseClipboardForCRC)
        Me.gbCRC.Controls.Add(Me.chkPadSUBChar)
        Me.gbCRC.Controls.Add(Me.chkUseLinuxEOL)
        Me.gbCRC.Controls.Add(Me.txtCRC)
        Me.gbCRC.Location = New System.Drawing.Point(3, 100)
        Me.gbCRC.Name = "gbCRC"
        Me.gbCRC.Size = New System.Drawing.Size(557, 152)
        Me.gbCRC.TabIndex = 4
        Me.gbCRC.TabStop = False
        Me.gbCRC.Text = "CRC Tests"
        '
        'btnRefreshCRC
        '
        Me.btnRefreshCRC.Location = New System.Drawing.Point(484, 124)
        Me.btnRefreshCRC.Name = "btnRefreshCRC"
        Me.btnRefreshCRC.Size = New System.Drawing.Size(73, 23)
        Me.btnRefreshCRC.TabIndex = 8
        Me.btnRefreshCRC.Text = "Refresh"
        Me.btnRefreshCRC.UseVisualStyleBackColor = True
        '
        'chkUseClipboardForCRC
        '
        Me.chkUseClipboardForCRC.AutoSize = True
        Me.chkUseClipboardForCRC.Location = New System.Drawing.Point(405, 0)
        Me.chkUseClipboardForCRC.Name = "chkUseClipboardForCRC"
        Me.chkUseClipboardForCRC.Size = New System.Drawing.Size(146, 17)
        Me.chkUseClipboardForCRC.TabIndex = 7
        Me.chkUseClipboardForCRC.Text = "Use contents in clipboard"
        Me.chkUseClipboardForCRC.UseVisualStyleBackColor = True
        '
        'chkPadSUBChar
        '
        Me.chkPadSUBChar.AutoSize = True
        Me.chkPadSUBChar.Location = New System.Drawing.Point(167, 129)
        Me.chkPadSUBChar.Name = "chkPadSUBChar"
        Me.chkPadSUBChar.Size = New System.Drawing.Size(154, 17)
        Me.chkPadSUBChar.TabIndex = 6
        Me.chkPadSUBChar.Text = "Pad SUB char for XModem"
        Me.chkPadSUBChar.UseVisualStyleBackColor = True
        '
        'chkUseLinuxEOL
        '
        Me.chkUseLinuxEOL.AutoSize = True
        Me.chkUseLinuxEOL.Location = New System.Drawing.Point(1, 130)
        Me.chkUseLinuxEOL.Name = "chkUseLinuxEOL"
        Me.chkUseLinuxEOL.Size = New System.Drawing.Size(135, 17)
        Me.chkUseLinuxEOL.TabIndex = 5
        Me.chkUseLinuxEOL.Text = "Use '\r' instead of '\r\n'"
        Me.chkUseLinuxEOL.UseVisualStyleBackColor = True
        '
        'txtCRC
        '
        Me.txtCRC.Location = New System.Drawing.Point(6, 23)
        Me.txtCRC.Multiline = True
        Me.txtCRC.Name = "txtCRC"
        Me.txtCRC.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtCRC.Size = New System.Drawing.Size(545, 101)
        Me.txtCRC.TabIndex = 0
        '
        'gbFile
        '
        Me.gbFile.Controls.Add(Me.Label3)
        Me.gbFile.Controls.Add(Me.txtDestFileName)
        Me.gbFile.Controls.Add(Me.btnBrowse)
        Me.gbFile.Controls.Add(Me.txtSrcFileName)
        Me.gbFile.Controls.Add(Me.btnFileUpload)
        Me.gbFile.Location = New System.Drawing.Point(6, 253)
        Me.gbFile.Name = "gbFile"
        Me.gbFile.Size = New System.Drawing.Size(562, 122)
        Me.gbFile.TabIndex = 3
        Me.gbFile.TabStop = False
        Me.gbFile.Text = "Files"
        Me.gbFile.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Source file"
        '
        'txtDestFileName
        '
        Me.txtDestFileName.Location = New System.Drawing.Point(100, 87)
        Me.txtDestFileName.Name = "txtDestFileName"
        Me.txtDestFileName.Size = New System.Drawing.Size(100, 20)
        Me.txtDestFileName.TabIndex = 7
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(481, 84)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowse.TabIndex = 6
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'txtSrcFileName
        '
        Me.txtSrcFileName.Location = New System.Drawing.Point(6, 32)
        Me.txtSrcFileName.Multiline = True
        Me.txtSrcFileName.Name = "txtSrcFileName"
        Me.txtSrcFileName.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSrcFileName.Size = New System.Drawing.Size(550, 46)
        Me.txtSrcFileName.TabIndex = 5
        '
        'btnFileUpload
        '
        Me.btnFileUpload.Location = New System.Drawing.Point(9, 84)
        Me.btnFileUpload.Name = "btnFileUpload"
        Me.btnFileUpload.Size = New System.Drawing.Size(88, 23)
        Me.btnFileUpload.TabIndex = 4
        Me.btnFileUpload.Text = "Upload to file:"
        Me.btnFileUpload.UseVisualStyleBackColor = True
        '
        'gbBatchFiles
        '
        Me.gbBatchFiles.Controls.Add(Me.btnCreateAllBatchFiles)
        Me.gbBatchFiles.Controls.Add(Me.btnSaveBatchFiles)
        Me.gbBatchFiles.Location = New System.Drawing.Point(3, 3)
        Me.gbBatchFiles.Name = "gbBatchFiles"
        Me.gbBatchFiles.Size = New System.Drawing.Size(169, 91)
        Me.gbBatchFiles.TabIndex = 2
        Me.gbBatchFiles.TabStop = False
        Me.gbBatchFiles.Text = "Batch files"
        '
        'btnCreateAllBatchFiles
        '
        Me.btnCreateAllBatchFiles.Location = New System.Drawing.Point(6, 54)
        Me.btnCreateAllBatchFiles.Name = "btnCreateAllBatchFiles"
        Me.btnCreateAllBatchFiles.Size = New System.Drawing.Size(157, 29)
        Me.btnCreateAllBatchFiles.TabIndex = 3
        Me.btnCreateAllBatchFiles.Text = "Create all batch files"
        Me.btnCreateAllBatchFiles.UseVisualStyleBackColor = True
        '
        'btnSaveBatchFiles
        '
        Me.btnSaveBatchFiles.Location = New System.Drawing.Point(6, 19)
        Me.btnSaveBatchFiles.Name = "btnSaveBatchFiles"
        Me.btnSaveBatchFiles.Size = New System.Drawing.Size(158, 29)
        Me.btnSaveBatchFiles.TabIndex = 2
        Me.btnSaveBatchFiles.Text = "Download all batch files"
        Me.btnSaveBatchFiles.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.GroupBox2)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(570, 468)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Interval conformer"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.txtConformMessages)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.btnConformProfileIntervalFiles)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.cbRulesConformity)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.TextBox1)
        Me.GroupBox2.Controls.Add(Me.btnBrowsePathInterval)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.txtPathIntervalConform)
        Me.GroupBox2.Location = New System.Drawing.Point(10, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(539, 450)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Interval conformer"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 171)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(55, 13)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Messages"
        '
        'txtConformMessages
        '
        Me.txtConformMessages.BackColor = System.Drawing.Color.Black
        Me.txtConformMessages.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtConformMessages.ForeColor = System.Drawing.Color.Lime
        Me.txtConformMessages.Location = New System.Drawing.Point(6, 187)
        Me.txtConformMessages.Multiline = True
        Me.txtConformMessages.Name = "txtConformMessages"
        Me.txtConformMessages.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtConformMessages.Size = New System.Drawing.Size(527, 213)
        Me.txtConformMessages.TabIndex = 9
        Me.txtConformMessages.Text = "Specify one or more files and click 'Conform files' to start"
        Me.txtConformMessages.WordWrap = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(288, 138)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(24, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "into"
        '
        'btnConformProfileIntervalFiles
        '
        Me.btnConformProfileIntervalFiles.Location = New System.Drawing.Point(384, 409)
        Me.btnConformProfileIntervalFiles.Name = "btnConformProfileIntervalFiles"
        Me.btnConformProfileIntervalFiles.Size = New System.Drawing.Size(149, 35)
        Me.btnConformProfileIntervalFiles.TabIndex = 7
        Me.btnConformProfileIntervalFiles.Text = "Conform files"
        Me.btnConformProfileIntervalFiles.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 138)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(111, 13)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Conform file(s) of type:"
        '
        'cbRulesConformity
        '
        Me.cbRulesConformity.FormattingEnabled = True
        Me.cbRulesConformity.Location = New System.Drawing.Point(120, 135)
        Me.cbRulesConformity.Name = "cbRulesConformity"
        Me.cbRulesConformity.Size = New System.Drawing.Size(164, 21)
        Me.cbRulesConformity.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(352, 138)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 13)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "minute intervals"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(313, 135)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(36, 20)
        Me.TextBox1.TabIndex = 3
        Me.TextBox1.Text = "60"
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnBrowsePathInterval
        '
        Me.btnBrowsePathInterval.Location = New System.Drawing.Point(454, 132)
        Me.btnBrowsePathInterval.Name = "btnBrowsePathInterval"
        Me.btnBrowsePathInterval.Size = New System.Drawing.Size(79, 24)
        Me.btnBrowsePathInterval.TabIndex = 2
        Me.btnBrowsePathInterval.Text = "Browse..."
        Me.btnBrowsePathInterval.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(288, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "File(s) to conform - separate multiple paths with semicolon (;)"
        '
        'txtPathIntervalConform
        '
        Me.txtPathIntervalConform.AllowDrop = True
        Me.txtPathIntervalConform.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtPathIntervalConform.Location = New System.Drawing.Point(6, 36)
        Me.txtPathIntervalConform.Multiline = True
        Me.txtPathIntervalConform.Name = "txtPathIntervalConform"
        Me.txtPathIntervalConform.Size = New System.Drawing.Size(527, 90)
        Me.txtPathIntervalConform.TabIndex = 0
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.gbSiteCleaningTasks)
        Me.TabPage7.Controls.Add(Me.txtPathSiteFolderWorkspace)
        Me.TabPage7.Controls.Add(Me.Label12)
        Me.TabPage7.Controls.Add(Me.gbProgCleanSiteFolder)
        Me.TabPage7.Controls.Add(Me.Label11)
        Me.TabPage7.Controls.Add(Me.btnBrowseSiteFolder)
        Me.TabPage7.Controls.Add(Me.txtPathSiteFolder)
        Me.TabPage7.Controls.Add(Me.Label10)
        Me.TabPage7.Controls.Add(Me.txtMessageCleanSiteFolder)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(570, 468)
        Me.TabPage7.TabIndex = 6
        Me.TabPage7.Text = "Clean site folder"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'gbSiteCleaningTasks
        '
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanRelocateMisplacedData)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanRelocateMisplacedCalibration)
        Me.gbSiteCleaningTasks.Controls.Add(Me.btnSiteCleanToggleAllChecks)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanDevicesRemoveMalformed)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanRemoveBakFiles)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanDevicesMisplacedRelocate)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanDeleteEmptyFolders)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanDevicesMisplacedInactiveDetect)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanDevicesInactiveArchive)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanDevicesMisplacedArchive)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanDevicesRefresh)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanDerivedArchive)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanDerivedDelete)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanDerivedDetect)
        Me.gbSiteCleaningTasks.Controls.Add(Me.chkSiteCleanRefreshSubfolders)
        Me.gbSiteCleaningTasks.Controls.Add(Me.btnGoCleanSiteFolder)
        Me.gbSiteCleaningTasks.Location = New System.Drawing.Point(9, 141)
        Me.gbSiteCleaningTasks.Name = "gbSiteCleaningTasks"
        Me.gbSiteCleaningTasks.Size = New System.Drawing.Size(547, 188)
        Me.gbSiteCleaningTasks.TabIndex = 10
        Me.gbSiteCleaningTasks.TabStop = False
        Me.gbSiteCleaningTasks.Text = "Site cleaning tasks"
        '
        'chkSiteCleanRelocateMisplacedData
        '
        Me.chkSiteCleanRelocateMisplacedData.AutoSize = True
        Me.chkSiteCleanRelocateMisplacedData.Location = New System.Drawing.Point(197, 111)
        Me.chkSiteCleanRelocateMisplacedData.Name = "chkSiteCleanRelocateMisplacedData"
        Me.chkSiteCleanRelocateMisplacedData.Size = New System.Drawing.Size(263, 17)
        Me.chkSiteCleanRelocateMisplacedData.TabIndex = 14
        Me.chkSiteCleanRelocateMisplacedData.Text = "Relocate misplaced data files (profile/event/alarm)"
        Me.chkSiteCleanRelocateMisplacedData.UseVisualStyleBackColor = True
        '
        'chkSiteCleanRelocateMisplacedCalibration
        '
        Me.chkSiteCleanRelocateMisplacedCalibration.AutoSize = True
        Me.chkSiteCleanRelocateMisplacedCalibration.Location = New System.Drawing.Point(197, 134)
        Me.chkSiteCleanRelocateMisplacedCalibration.Name = "chkSiteCleanRelocateMisplacedCalibration"
        Me.chkSiteCleanRelocateMisplacedCalibration.Size = New System.Drawing.Size(191, 17)
        Me.chkSiteCleanRelocateMisplacedCalibration.TabIndex = 13
        Me.chkSiteCleanRelocateMisplacedCalibration.Text = "Relocate misplaced calibration files"
        Me.chkSiteCleanRelocateMisplacedCalibration.UseVisualStyleBackColor = True
        '
        'btnSiteCleanToggleAllChecks
        '
        Me.btnSiteCleanToggleAllChecks.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSiteCleanToggleAllChecks.Location = New System.Drawing.Point(364, 153)
        Me.btnSiteCleanToggleAllChecks.Name = "btnSiteCleanToggleAllChecks"
        Me.btnSiteCleanToggleAllChecks.Size = New System.Drawing.Size(81, 29)
        Me.btnSiteCleanToggleAllChecks.TabIndex = 12
        Me.btnSiteCleanToggleAllChecks.Text = "Toggle All"
        Me.btnSiteCleanToggleAllChecks.UseVisualStyleBackColor = True
        '
        'chkSiteCleanDevicesRemoveMalformed
        '
        Me.chkSiteCleanDevicesRemoveMalformed.AutoSize = True
        Me.chkSiteCleanDevicesRemoveMalformed.Location = New System.Drawing.Point(9, 134)
        Me.chkSiteCleanDevicesRemoveMalformed.Name = "chkSiteCleanDevicesRemoveMalformed"
        Me.chkSiteCleanDevicesRemoveMalformed.Size = New System.Drawing.Size(152, 17)
        Me.chkSiteCleanDevicesRemoveMalformed.TabIndex = 11
        Me.chkSiteCleanDevicesRemoveMalformed.Text = "Remove 'no serial' devices"
        Me.chkSiteCleanDevicesRemoveMalformed.UseVisualStyleBackColor = True
        '
        'chkSiteCleanRemoveBakFiles
        '
        Me.chkSiteCleanRemoveBakFiles.AutoSize = True
        Me.chkSiteCleanRemoveBakFiles.Location = New System.Drawing.Point(419, 20)
        Me.chkSiteCleanRemoveBakFiles.Name = "chkSiteCleanRemoveBakFiles"
        Me.chkSiteCleanRemoveBakFiles.Size = New System.Drawing.Size(115, 17)
        Me.chkSiteCleanRemoveBakFiles.TabIndex = 10
        Me.chkSiteCleanRemoveBakFiles.Text = "Remove '.bak' files"
        Me.chkSiteCleanRemoveBakFiles.UseVisualStyleBackColor = True
        '
        'chkSiteCleanDevicesMisplacedRelocate
        '
        Me.chkSiteCleanDevicesMisplacedRelocate.AutoSize = True
        Me.chkSiteCleanDevicesMisplacedRelocate.Location = New System.Drawing.Point(206, 89)
        Me.chkSiteCleanDevicesMisplacedRelocate.Name = "chkSiteCleanDevicesMisplacedRelocate"
        Me.chkSiteCleanDevicesMisplacedRelocate.Size = New System.Drawing.Size(192, 17)
        Me.chkSiteCleanDevicesMisplacedRelocate.TabIndex = 9
        Me.chkSiteCleanDevicesMisplacedRelocate.Text = "Relocate misplaced files (with data)"
        Me.chkSiteCleanDevicesMisplacedRelocate.UseVisualStyleBackColor = True
        '
        'chkSiteCleanDeleteEmptyFolders
        '
        Me.chkSiteCleanDeleteEmptyFolders.AutoSize = True
        Me.chkSiteCleanDeleteEmptyFolders.Location = New System.Drawing.Point(419, 43)
        Me.chkSiteCleanDeleteEmptyFolders.Name = "chkSiteCleanDeleteEmptyFolders"
        Me.chkSiteCleanDeleteEmptyFolders.Size = New System.Drawing.Size(122, 17)
        Me.chkSiteCleanDeleteEmptyFolders.TabIndex = 8
        Me.chkSiteCleanDeleteEmptyFolders.Text = "Delete empty folders"
        Me.chkSiteCleanDeleteEmptyFolders.UseVisualStyleBackColor = True
        '
        'chkSiteCleanDevicesMisplacedInactiveDetect
        '
        Me.chkSiteCleanDevicesMisplacedInactiveDetect.AutoSize = True
        Me.chkSiteCleanDevicesMisplacedInactiveDetect.Location = New System.Drawing.Point(197, 20)
        Me.chkSiteCleanDevicesMisplacedInactiveDetect.Name = "chkSiteCleanDevicesMisplacedInactiveDetect"
        Me.chkSiteCleanDevicesMisplacedInactiveDetect.Size = New System.Drawing.Size(190, 17)
        Me.chkSiteCleanDevicesMisplacedInactiveDetect.TabIndex = 7
        Me.chkSiteCleanDevicesMisplacedInactiveDetect.Text = "Detect misplaced/inactive devices"
        Me.chkSiteCleanDevicesMisplacedInactiveDetect.UseVisualStyleBackColor = True
        '
        'chkSiteCleanDevicesInactiveArchive
        '
        Me.chkSiteCleanDevicesInactiveArchive.AutoSize = True
        Me.chkSiteCleanDevicesInactiveArchive.Location = New System.Drawing.Point(206, 43)
        Me.chkSiteCleanDevicesInactiveArchive.Name = "chkSiteCleanDevicesInactiveArchive"
        Me.chkSiteCleanDevicesInactiveArchive.Size = New System.Drawing.Size(158, 17)
        Me.chkSiteCleanDevicesInactiveArchive.TabIndex = 6
        Me.chkSiteCleanDevicesInactiveArchive.Text = "Archive inactive device files"
        Me.chkSiteCleanDevicesInactiveArchive.UseVisualStyleBackColor = True
        '
        'chkSiteCleanDevicesMisplacedArchive
        '
        Me.chkSiteCleanDevicesMisplacedArchive.AutoSize = True
        Me.chkSiteCleanDevicesMisplacedArchive.Location = New System.Drawing.Point(206, 66)
        Me.chkSiteCleanDevicesMisplacedArchive.Name = "chkSiteCleanDevicesMisplacedArchive"
        Me.chkSiteCleanDevicesMisplacedArchive.Size = New System.Drawing.Size(200, 17)
        Me.chkSiteCleanDevicesMisplacedArchive.TabIndex = 5
        Me.chkSiteCleanDevicesMisplacedArchive.Text = "Archive misplaced files (without data)"
        Me.chkSiteCleanDevicesMisplacedArchive.UseVisualStyleBackColor = True
        '
        'chkSiteCleanDevicesRefresh
        '
        Me.chkSiteCleanDevicesRefresh.AutoSize = True
        Me.chkSiteCleanDevicesRefresh.BackColor = System.Drawing.Color.Transparent
        Me.chkSiteCleanDevicesRefresh.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSiteCleanDevicesRefresh.Location = New System.Drawing.Point(9, 111)
        Me.chkSiteCleanDevicesRefresh.Name = "chkSiteCleanDevicesRefresh"
        Me.chkSiteCleanDevicesRefresh.Size = New System.Drawing.Size(159, 17)
        Me.chkSiteCleanDevicesRefresh.TabIndex = 4
        Me.chkSiteCleanDevicesRefresh.Text = "Refresh list of all device files"
        Me.chkSiteCleanDevicesRefresh.UseVisualStyleBackColor = False
        '
        'chkSiteCleanDerivedArchive
        '
        Me.chkSiteCleanDerivedArchive.AutoSize = True
        Me.chkSiteCleanDerivedArchive.Location = New System.Drawing.Point(18, 65)
        Me.chkSiteCleanDerivedArchive.Name = "chkSiteCleanDerivedArchive"
        Me.chkSiteCleanDerivedArchive.Size = New System.Drawing.Size(121, 17)
        Me.chkSiteCleanDerivedArchive.TabIndex = 3
        Me.chkSiteCleanDerivedArchive.Text = "Archive derived files"
        Me.chkSiteCleanDerivedArchive.UseVisualStyleBackColor = True
        '
        'chkSiteCleanDerivedDelete
        '
        Me.chkSiteCleanDerivedDelete.AutoSize = True
        Me.chkSiteCleanDerivedDelete.Location = New System.Drawing.Point(18, 88)
        Me.chkSiteCleanDerivedDelete.Name = "chkSiteCleanDerivedDelete"
        Me.chkSiteCleanDerivedDelete.Size = New System.Drawing.Size(162, 17)
        Me.chkSiteCleanDerivedDelete.TabIndex = 2
        Me.chkSiteCleanDerivedDelete.Text = "Delete duplicate derived files"
        Me.chkSiteCleanDerivedDelete.UseVisualStyleBackColor = True
        '
        'chkSiteCleanDerivedDetect
        '
        Me.chkSiteCleanDerivedDetect.AutoSize = True
        Me.chkSiteCleanDerivedDetect.Location = New System.Drawing.Point(9, 43)
        Me.chkSiteCleanDerivedDetect.Name = "chkSiteCleanDerivedDetect"
        Me.chkSiteCleanDerivedDetect.Size = New System.Drawing.Size(178, 17)
        Me.chkSiteCleanDerivedDetect.TabIndex = 1
        Me.chkSiteCleanDerivedDetect.Text = "Detect derived files - (username)"
        Me.chkSiteCleanDerivedDetect.UseVisualStyleBackColor = True
        '
        'chkSiteCleanRefreshSubfolders
        '
        Me.chkSiteCleanRefreshSubfolders.AutoSize = True
        Me.chkSiteCleanRefreshSubfolders.Location = New System.Drawing.Point(9, 20)
        Me.chkSiteCleanRefreshSubfolders.Name = "chkSiteCleanRefreshSubfolders"
        Me.chkSiteCleanRefreshSubfolders.Size = New System.Drawing.Size(144, 17)
        Me.chkSiteCleanRefreshSubfolders.TabIndex = 0
        Me.chkSiteCleanRefreshSubfolders.Text = "Refresh list of sub-folders"
        Me.chkSiteCleanRefreshSubfolders.UseVisualStyleBackColor = True
        '
        'btnGoCleanSiteFolder
        '
        Me.btnGoCleanSiteFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGoCleanSiteFolder.Location = New System.Drawing.Point(451, 153)
        Me.btnGoCleanSiteFolder.Name = "btnGoCleanSiteFolder"
        Me.btnGoCleanSiteFolder.Size = New System.Drawing.Size(93, 29)
        Me.btnGoCleanSiteFolder.TabIndex = 0
        Me.btnGoCleanSiteFolder.Text = "Start..."
        Me.btnGoCleanSiteFolder.UseVisualStyleBackColor = True
        '
        'txtPathSiteFolderWorkspace
        '
        Me.txtPathSiteFolderWorkspace.Location = New System.Drawing.Point(9, 93)
        Me.txtPathSiteFolderWorkspace.Multiline = True
        Me.txtPathSiteFolderWorkspace.Name = "txtPathSiteFolderWorkspace"
        Me.txtPathSiteFolderWorkspace.Size = New System.Drawing.Size(472, 42)
        Me.txtPathSiteFolderWorkspace.TabIndex = 9
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 77)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(242, 13)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "Workspace folder - (logs, cache, recycle bin, etc.)"
        '
        'gbProgCleanSiteFolder
        '
        Me.gbProgCleanSiteFolder.Controls.Add(Me.btnCancelCleanSiteFolder)
        Me.gbProgCleanSiteFolder.Controls.Add(Me.lbProgCleanSiteFolder)
        Me.gbProgCleanSiteFolder.Controls.Add(Me.pbProgCleanSiteFolder)
        Me.gbProgCleanSiteFolder.Location = New System.Drawing.Point(7, 389)
        Me.gbProgCleanSiteFolder.Name = "gbProgCleanSiteFolder"
        Me.gbProgCleanSiteFolder.Size = New System.Drawing.Size(553, 70)
        Me.gbProgCleanSiteFolder.TabIndex = 7
        Me.gbProgCleanSiteFolder.TabStop = False
        Me.gbProgCleanSiteFolder.Text = "Progress"
        Me.gbProgCleanSiteFolder.Visible = False
        '
        'btnCancelCleanSiteFolder
        '
        Me.btnCancelCleanSiteFolder.Location = New System.Drawing.Point(495, 20)
        Me.btnCancelCleanSiteFolder.Name = "btnCancelCleanSiteFolder"
        Me.btnCancelCleanSiteFolder.Size = New System.Drawing.Size(52, 23)
        Me.btnCancelCleanSiteFolder.TabIndex = 8
        Me.btnCancelCleanSiteFolder.Text = "Cancel"
        Me.btnCancelCleanSiteFolder.UseVisualStyleBackColor = True
        '
        'lbProgCleanSiteFolder
        '
        Me.lbProgCleanSiteFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbProgCleanSiteFolder.Location = New System.Drawing.Point(6, 46)
        Me.lbProgCleanSiteFolder.Name = "lbProgCleanSiteFolder"
        Me.lbProgCleanSiteFolder.Size = New System.Drawing.Size(541, 21)
        Me.lbProgCleanSiteFolder.TabIndex = 7
        Me.lbProgCleanSiteFolder.Text = "Progress indication message"
        Me.lbProgCleanSiteFolder.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbProgCleanSiteFolder
        '
        Me.pbProgCleanSiteFolder.Location = New System.Drawing.Point(6, 19)
        Me.pbProgCleanSiteFolder.Name = "pbProgCleanSiteFolder"
        Me.pbProgCleanSiteFolder.Size = New System.Drawing.Size(483, 24)
        Me.pbProgCleanSiteFolder.TabIndex = 6
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(3, 332)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(55, 13)
        Me.Label11.TabIndex = 5
        Me.Label11.Text = "Messages"
        '
        'btnBrowseSiteFolder
        '
        Me.btnBrowseSiteFolder.Location = New System.Drawing.Point(487, 27)
        Me.btnBrowseSiteFolder.Name = "btnBrowseSiteFolder"
        Me.btnBrowseSiteFolder.Size = New System.Drawing.Size(75, 30)
        Me.btnBrowseSiteFolder.TabIndex = 4
        Me.btnBrowseSiteFolder.Text = "Browse..."
        Me.btnBrowseSiteFolder.UseVisualStyleBackColor = True
        '
        'txtPathSiteFolder
        '
        Me.txtPathSiteFolder.Location = New System.Drawing.Point(9, 30)
        Me.txtPathSiteFolder.Multiline = True
        Me.txtPathSiteFolder.Name = "txtPathSiteFolder"
        Me.txtPathSiteFolder.Size = New System.Drawing.Size(472, 44)
        Me.txtPathSiteFolder.TabIndex = 3
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 14)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(54, 13)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Site folder"
        '
        'txtMessageCleanSiteFolder
        '
        Me.txtMessageCleanSiteFolder.Location = New System.Drawing.Point(6, 348)
        Me.txtMessageCleanSiteFolder.Multiline = True
        Me.txtMessageCleanSiteFolder.Name = "txtMessageCleanSiteFolder"
        Me.txtMessageCleanSiteFolder.ReadOnly = True
        Me.txtMessageCleanSiteFolder.Size = New System.Drawing.Size(553, 37)
        Me.txtMessageCleanSiteFolder.TabIndex = 1
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.chkWrap305Numbers)
        Me.TabPage8.Controls.Add(Me.cmbFakeModemBaud)
        Me.TabPage8.Controls.Add(Me.Label18)
        Me.TabPage8.Controls.Add(Me.GroupBox3)
        Me.TabPage8.Controls.Add(Me.btnFakeModemStartStop)
        Me.TabPage8.Controls.Add(Me.txtFakeModemPortNumber)
        Me.TabPage8.Controls.Add(Me.Label15)
        Me.TabPage8.Controls.Add(Me.Label14)
        Me.TabPage8.Controls.Add(Me.Label13)
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(570, 468)
        Me.TabPage8.TabIndex = 7
        Me.TabPage8.Text = "Emulated modem"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'chkWrap305Numbers
        '
        Me.chkWrap305Numbers.AutoSize = True
        Me.chkWrap305Numbers.Checked = True
        Me.chkWrap305Numbers.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWrap305Numbers.Location = New System.Drawing.Point(101, 274)
        Me.chkWrap305Numbers.Name = "chkWrap305Numbers"
        Me.chkWrap305Numbers.Size = New System.Drawing.Size(125, 17)
        Me.chkWrap305Numbers.TabIndex = 11
        Me.chkWrap305Numbers.Text = "Wrap 305... numbers"
        Me.chkWrap305Numbers.UseVisualStyleBackColor = True
        '
        'cmbFakeModemBaud
        '
        Me.cmbFakeModemBaud.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFakeModemBaud.FormattingEnabled = True
        Me.cmbFakeModemBaud.Items.AddRange(New Object() {"2400", "4800", "9600", "19200", "38400", "115200"})
        Me.cmbFakeModemBaud.Location = New System.Drawing.Point(191, 247)
        Me.cmbFakeModemBaud.Name = "cmbFakeModemBaud"
        Me.cmbFakeModemBaud.Size = New System.Drawing.Size(107, 21)
        Me.cmbFakeModemBaud.TabIndex = 10
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(146, 251)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(46, 13)
        Me.Label18.TabIndex = 9
        Me.Label18.Text = "at baud:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lbModemMode)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.txtFakeModemDataTransfer)
        Me.GroupBox3.Controls.Add(Me.lbFakeModemStatusTCP)
        Me.GroupBox3.Controls.Add(Me.lbFakeModemStatusCOM)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Location = New System.Drawing.Point(9, 291)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(544, 172)
        Me.GroupBox3.TabIndex = 8
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Status"
        '
        'lbModemMode
        '
        Me.lbModemMode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbModemMode.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbModemMode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbModemMode.Location = New System.Drawing.Point(422, 22)
        Me.lbModemMode.Name = "lbModemMode"
        Me.lbModemMode.Size = New System.Drawing.Size(98, 22)
        Me.lbModemMode.TabIndex = 6
        Me.lbModemMode.Text = "Mode: Command"
        Me.lbModemMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(11, 74)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(66, 22)
        Me.Label17.TabIndex = 5
        Me.Label17.Text = "Data:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFakeModemDataTransfer
        '
        Me.txtFakeModemDataTransfer.Location = New System.Drawing.Point(78, 74)
        Me.txtFakeModemDataTransfer.Multiline = True
        Me.txtFakeModemDataTransfer.Name = "txtFakeModemDataTransfer"
        Me.txtFakeModemDataTransfer.ReadOnly = True
        Me.txtFakeModemDataTransfer.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtFakeModemDataTransfer.Size = New System.Drawing.Size(442, 85)
        Me.txtFakeModemDataTransfer.TabIndex = 4
        '
        'lbFakeModemStatusTCP
        '
        Me.lbFakeModemStatusTCP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbFakeModemStatusTCP.Location = New System.Drawing.Point(77, 49)
        Me.lbFakeModemStatusTCP.Name = "lbFakeModemStatusTCP"
        Me.lbFakeModemStatusTCP.Size = New System.Drawing.Size(443, 22)
        Me.lbFakeModemStatusTCP.TabIndex = 3
        Me.lbFakeModemStatusTCP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbFakeModemStatusCOM
        '
        Me.lbFakeModemStatusCOM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbFakeModemStatusCOM.Location = New System.Drawing.Point(77, 22)
        Me.lbFakeModemStatusCOM.Name = "lbFakeModemStatusCOM"
        Me.lbFakeModemStatusCOM.Size = New System.Drawing.Size(308, 22)
        Me.lbFakeModemStatusCOM.TabIndex = 2
        Me.lbFakeModemStatusCOM.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(11, 49)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(66, 22)
        Me.Label16.TabIndex = 1
        Me.Label16.Text = "TCP socket:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(6, 22)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(71, 22)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "COM port:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnFakeModemStartStop
        '
        Me.btnFakeModemStartStop.Location = New System.Drawing.Point(431, 248)
        Me.btnFakeModemStartStop.Name = "btnFakeModemStartStop"
        Me.btnFakeModemStartStop.Size = New System.Drawing.Size(122, 38)
        Me.btnFakeModemStartStop.TabIndex = 7
        Me.btnFakeModemStartStop.Text = STR_FAKE_MODEM_START
        Me.btnFakeModemStartStop.UseVisualStyleBackColor = True
        '
        'txtFakeModemPortNumber
        '
        Me.txtFakeModemPortNumber.Location = New System.Drawing.Point(101, 248)
        Me.txtFakeModemPortNumber.Name = "txtFakeModemPortNumber"
        Me.txtFakeModemPortNumber.Size = New System.Drawing.Size(39, 20)
        Me.txtFakeModemPortNumber.TabIndex = 6
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(20, 251)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(77, 13)
        Me.Label15.TabIndex = 5
        Me.Label15.Text = "Listen on COM"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(4, 3)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(192, 25)
        Me.Label14.TabIndex = 4
        Me.Label14.Text = "Emulated modem"
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label13.Location = New System.Drawing.Point(3, 28)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(562, 193)
        Me.Label13.TabIndex = 3
        Me.Label13.Text = resources.GetString("Label13.Text")
        '
        'TabPage9
        '
        Me.TabPage9.Controls.Add(Me.cmbGenSitesFilter)
        Me.TabPage9.Controls.Add(Me.Label25)
        Me.TabPage9.Controls.Add(Me.cmbGenSitesTargetVer)
        Me.TabPage9.Controls.Add(Me.txtPathFolderExcludeDevices)
        Me.TabPage9.Controls.Add(Me.btnGenMissingDialList)
        Me.TabPage9.Controls.Add(Me.dtpGenSiteDate)
        Me.TabPage9.Controls.Add(Me.Label24)
        Me.TabPage9.Controls.Add(Me.Label23)
        Me.TabPage9.Controls.Add(Me.txtGenSiteGroupID)
        Me.TabPage9.Controls.Add(Me.Label22)
        Me.TabPage9.Controls.Add(Me.txtGenSiteModemCOM)
        Me.TabPage9.Controls.Add(Me.txtGenSiteFilesOutput)
        Me.TabPage9.Controls.Add(Me.btnGenerateSiteFiles)
        Me.TabPage9.Controls.Add(Me.Label21)
        Me.TabPage9.Controls.Add(Me.txtPathFolderAppData)
        Me.TabPage9.Controls.Add(Me.Label20)
        Me.TabPage9.Controls.Add(Me.txtPathDevicesList)
        Me.TabPage9.Controls.Add(Me.btnTestAutodialler)
        Me.TabPage9.Location = New System.Drawing.Point(4, 22)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Size = New System.Drawing.Size(570, 468)
        Me.TabPage9.TabIndex = 0
        Me.TabPage9.Text = "Auto-dialler"
        '
        'cmbGenSitesFilter
        '
        Me.cmbGenSitesFilter.FormattingEnabled = True
        Me.cmbGenSitesFilter.Items.AddRange(New Object() {"Include ALL serial numbers", "Exclude downloaded serial numbers", "Only include downloaded serial numbers"})
        Me.cmbGenSitesFilter.Location = New System.Drawing.Point(17, 190)
        Me.cmbGenSitesFilter.Name = "cmbGenSitesFilter"
        Me.cmbGenSitesFilter.Size = New System.Drawing.Size(293, 21)
        Me.cmbGenSitesFilter.TabIndex = 19
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(317, 241)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(93, 13)
        Me.Label25.TabIndex = 18
        Me.Label25.Text = "Target GE version"
        '
        'cmbGenSitesTargetVer
        '
        Me.cmbGenSitesTargetVer.FormattingEnabled = True
        Me.cmbGenSitesTargetVer.Items.AddRange(New Object() {"1.67", "1.95"})
        Me.cmbGenSitesTargetVer.Location = New System.Drawing.Point(316, 262)
        Me.cmbGenSitesTargetVer.Name = "cmbGenSitesTargetVer"
        Me.cmbGenSitesTargetVer.Size = New System.Drawing.Size(76, 21)
        Me.cmbGenSitesTargetVer.TabIndex = 17
        '
        'txtPathFolderExcludeDevices
        '
        Me.txtPathFolderExcludeDevices.Location = New System.Drawing.Point(17, 215)
        Me.txtPathFolderExcludeDevices.Name = "txtPathFolderExcludeDevices"
        Me.txtPathFolderExcludeDevices.Size = New System.Drawing.Size(536, 20)
        Me.txtPathFolderExcludeDevices.TabIndex = 16
        '
        'btnGenMissingDialList
        '
        Me.btnGenMissingDialList.Location = New System.Drawing.Point(409, 95)
        Me.btnGenMissingDialList.Name = "btnGenMissingDialList"
        Me.btnGenMissingDialList.Size = New System.Drawing.Size(144, 22)
        Me.btnGenMissingDialList.TabIndex = 14
        Me.btnGenMissingDialList.Text = "Gen missing dial list"
        Me.btnGenMissingDialList.UseVisualStyleBackColor = True
        '
        'dtpGenSiteDate
        '
        Me.dtpGenSiteDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpGenSiteDate.Location = New System.Drawing.Point(95, 70)
        Me.dtpGenSiteDate.Name = "dtpGenSiteDate"
        Me.dtpGenSiteDate.Size = New System.Drawing.Size(108, 20)
        Me.dtpGenSiteDate.TabIndex = 13
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(59, 76)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(30, 13)
        Me.Label24.TabIndex = 12
        Me.Label24.Text = "Date"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(42, 50)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(47, 13)
        Me.Label23.TabIndex = 10
        Me.Label23.Text = "GroupID"
        '
        'txtGenSiteGroupID
        '
        Me.txtGenSiteGroupID.Location = New System.Drawing.Point(95, 47)
        Me.txtGenSiteGroupID.Name = "txtGenSiteGroupID"
        Me.txtGenSiteGroupID.Size = New System.Drawing.Size(62, 20)
        Me.txtGenSiteGroupID.TabIndex = 9
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(20, 24)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(69, 13)
        Me.Label22.TabIndex = 8
        Me.Label22.Text = "Modem COM"
        '
        'txtGenSiteModemCOM
        '
        Me.txtGenSiteModemCOM.Location = New System.Drawing.Point(95, 21)
        Me.txtGenSiteModemCOM.Name = "txtGenSiteModemCOM"
        Me.txtGenSiteModemCOM.Size = New System.Drawing.Size(62, 20)
        Me.txtGenSiteModemCOM.TabIndex = 7
        '
        'txtGenSiteFilesOutput
        '
        Me.txtGenSiteFilesOutput.Location = New System.Drawing.Point(20, 294)
        Me.txtGenSiteFilesOutput.Multiline = True
        Me.txtGenSiteFilesOutput.Name = "txtGenSiteFilesOutput"
        Me.txtGenSiteFilesOutput.Size = New System.Drawing.Size(532, 173)
        Me.txtGenSiteFilesOutput.TabIndex = 6
        '
        'btnGenerateSiteFiles
        '
        Me.btnGenerateSiteFiles.Location = New System.Drawing.Point(17, 241)
        Me.btnGenerateSiteFiles.Name = "btnGenerateSiteFiles"
        Me.btnGenerateSiteFiles.Size = New System.Drawing.Size(293, 42)
        Me.btnGenerateSiteFiles.TabIndex = 5
        Me.btnGenerateSiteFiles.Text = "Generate site files"
        Me.btnGenerateSiteFiles.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(14, 148)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(149, 13)
        Me.Label21.TabIndex = 4
        Me.Label21.Text = "Path folder generated site files"
        '
        'txtPathFolderAppData
        '
        Me.txtPathFolderAppData.Location = New System.Drawing.Point(17, 164)
        Me.txtPathFolderAppData.Name = "txtPathFolderAppData"
        Me.txtPathFolderAppData.Size = New System.Drawing.Size(536, 20)
        Me.txtPathFolderAppData.TabIndex = 3
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(14, 107)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(226, 13)
        Me.Label20.TabIndex = 2
        Me.Label20.Text = "Path of device list (Serial Hostname Password)"
        '
        'txtPathDevicesList
        '
        Me.txtPathDevicesList.Location = New System.Drawing.Point(17, 123)
        Me.txtPathDevicesList.Name = "txtPathDevicesList"
        Me.txtPathDevicesList.Size = New System.Drawing.Size(536, 20)
        Me.txtPathDevicesList.TabIndex = 1
        '
        'btnTestAutodialler
        '
        Me.btnTestAutodialler.Location = New System.Drawing.Point(409, 17)
        Me.btnTestAutodialler.Name = "btnTestAutodialler"
        Me.btnTestAutodialler.Size = New System.Drawing.Size(144, 54)
        Me.btnTestAutodialler.TabIndex = 0
        Me.btnTestAutodialler.Text = "Test autodialler"
        Me.btnTestAutodialler.UseVisualStyleBackColor = True
        '
        'tmrRefresh
        '
        Me.tmrRefresh.Interval = 10
        '
        'OpenFMFile
        '
        Me.OpenFMFile.FileName = "OpenFileDialog1"
        Me.OpenFMFile.Filter = """Hex Files|*.hex|All files|*.*"
        '
        'frmAdvanced
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(588, 509)
        Me.Controls.Add(Me.Tabs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAdvanced"
        Me.Text = STR_CAPTION
        Me.Tabs.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.gbFileTransfer.ResumeLayout(False)
        Me.gbCRC.ResumeLayout(False)
        Me.gbCRC.PerformLayout()
        Me.gbFile.ResumeLayout(False)
        Me.gbFile.PerformLayout()
        Me.gbBatchFiles.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        Me.gbSiteCleaningTasks.ResumeLayout(False)
        Me.gbSiteCleaningTasks.PerformLayout()
        Me.gbProgCleanSiteFolder.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage9.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
