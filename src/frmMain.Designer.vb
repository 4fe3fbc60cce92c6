<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Connection", 0, 0)
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Device info", 0, 0)
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Download", 0, 0)
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Alarms", 0, 0)
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Calibration", 0, 0)
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("General", 1, 1)
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Access control", 1, 1)
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Display", 1, 1)
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Modem", 1, 1)
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Messages", 1, 1)
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Sampler", 1, 1)
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Pulse output", 1, 1)
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Transducer", 1, 1)
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("E-mail-out schedule", 1, 1)
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Wake-up schedule", 1, 1)
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Data streaming", 1, 1)
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Report format", 1, 1)
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Inline config", 1, 1)
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Configuration", 0, 0, New System.Windows.Forms.TreeNode() {TreeNode6, TreeNode7, TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13, TreeNode14, TreeNode15, TreeNode16, TreeNode17, TreeNode18})
        Dim TreeNode20 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Alarm status", 0, 0)
        Dim TreeNode21 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Program settings", 0, 0)
        Dim TreeNode22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Help", 0, 0)
        Dim TreeNode23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Site files", 9, 9)
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Meter index", "?"}, -1)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Uncorrected volume", "?"}, -1)
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Corrected volume", "?"}, -1)
        Dim ListViewItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Pressure", "?"}, -1)
        Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Temperature", "?"}, -1)
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"FPV", "?"}, -1)
        Dim ListViewItem7 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Correction factor", "?"}, -1)
        Dim ListViewItem8 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Uncorrected volume", "", "?"}, -1)
        Dim ListViewItem9 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Corrected volume", "", "?"}, -1)
        Dim ListViewItem10 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Pressure", "?", "?"}, -1)
        Dim ListViewItem11 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Temperature", "?", "?"}, -1)
        Dim ListViewItem12 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"FPV", "?", "?"}, -1)
        Dim ListViewItem13 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Correction factor", "?", "?"}, -1)
        Dim ListViewItem14 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Uncorrected volume", "", "?"}, -1)
        Dim ListViewItem15 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Corrected volume", "", "?"}, -1)
        Dim ListViewItem16 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Pressure", "?", "?"}, -1)
        Dim ListViewItem17 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Temperature", "?", "?"}, -1)
        Dim ListViewItem18 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"FPV", "?", "?"}, -1)
        Dim ListViewItem19 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Correction factor", "?", "?"}, -1)
        Dim ListViewItem20 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Meter index", "?"}, -1)
        Dim ListViewItem21 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Uncorrected volume", "?"}, -1)
        Dim ListViewItem22 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Corrected volume", "?"}, -1)
        Dim ListViewItem23 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Pressure", "?"}, -1)
        Dim ListViewItem24 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Temperature", "?"}, -1)
        Dim ListViewItem25 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"FPV", "?"}, -1)
        Dim ListViewItem26 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Correction factor", "?"}, -1)
        Me.msMain = New System.Windows.Forms.MenuStrip()
        Me.miFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.miExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.miTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDevicesSummary = New System.Windows.Forms.ToolStripMenuItem()
        Me.miSchedule = New System.Windows.Forms.ToolStripMenuItem()
        Me.miTwoPointCalib = New System.Windows.Forms.ToolStripMenuItem()
        Me.miSyncDeviceTime = New System.Windows.Forms.ToolStripMenuItem()
        Me.miTestEmailSMS = New System.Windows.Forms.ToolStripMenuItem()
        Me.miTestModem = New System.Windows.Forms.ToolStripMenuItem()
        Me.miImportExportConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.miTemplateReportManager = New System.Windows.Forms.ToolStripMenuItem()
        Me.miTuneInline845 = New System.Windows.Forms.ToolStripMenuItem()
        Me.miLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.miAdvanced = New System.Windows.Forms.ToolStripMenuItem()
        Me.ssMain = New System.Windows.Forms.StatusStrip()
        Me.lbStatusText = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lbAutomaticOperations1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.pnlNavigation = New System.Windows.Forms.Panel()
        Me.tvNavigate = New System.Windows.Forms.TreeView()
        Me.gbScheduler = New System.Windows.Forms.GroupBox()
        Me.chkSchedulerEnabled = New System.Windows.Forms.CheckBox()
        Me.lbAutomaticOperations2 = New System.Windows.Forms.Label()
        Me.btnManageDevices = New System.Windows.Forms.Button()
        Me.btnManageScheduler = New System.Windows.Forms.Button()
        Me.lbSchedulePeriod = New System.Windows.Forms.Label()
        Me.lvScheduledTasks = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.tabDevice = New System.Windows.Forms.TabControl()
        Me.pageConnection = New System.Windows.Forms.TabPage()
        Me.Label310 = New System.Windows.Forms.Label()
        Me.tbConType = New System.Windows.Forms.TabControl()
        Me.tpConZigBee = New System.Windows.Forms.TabPage()
        Me.Label300 = New System.Windows.Forms.Label()
        Me.cbConZigbee = New System.Windows.Forms.ComboBox()
        Me.Label301 = New System.Windows.Forms.Label()
        Me.txtZigbeeChannel = New System.Windows.Forms.TextBox()
        Me.Label302 = New System.Windows.Forms.Label()
        Me.picZigBeeLinkQuality = New System.Windows.Forms.PictureBox()
        Me.lbZigBeeLinkQuality = New System.Windows.Forms.Label()
        Me.tpConRS232 = New System.Windows.Forms.TabPage()
        Me.Label303 = New System.Windows.Forms.Label()
        Me.cbConSerial = New System.Windows.Forms.ComboBox()
        Me.Label304 = New System.Windows.Forms.Label()
        Me.cbBaudRate = New System.Windows.Forms.ComboBox()
        Me.tpConModem = New System.Windows.Forms.TabPage()
        Me.Label305 = New System.Windows.Forms.Label()
        Me.cbConModem = New System.Windows.Forms.ComboBox()
        Me.Label306 = New System.Windows.Forms.Label()
        Me.txtConModemPhone = New System.Windows.Forms.TextBox()
        Me.Label307 = New System.Windows.Forms.Label()
        Me.txtConModemInitString = New System.Windows.Forms.TextBox()
        Me.tpConNetwork = New System.Windows.Forms.TabPage()
        Me.Label308 = New System.Windows.Forms.Label()
        Me.txtConNetworkHost = New System.Windows.Forms.TextBox()
        Me.Label309 = New System.Windows.Forms.Label()
        Me.txtConNetworkPort = New System.Windows.Forms.TextBox()
        Me.Label311 = New System.Windows.Forms.Label()
        Me.cbTimeout = New System.Windows.Forms.ComboBox()
        Me.btnSaveConnectionData = New System.Windows.Forms.Button()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.btnAuthenticate = New System.Windows.Forms.Button()
        Me.lblConnection = New System.Windows.Forms.Label()
        Me.lblConnectMsg = New System.Windows.Forms.Label()
        Me.lbDetectDialogList = New System.Windows.Forms.ListBox()
        Me.pageDeviceInfo = New System.Windows.Forms.TabPage()
        Me.gbDeviceInfoVDS = New System.Windows.Forms.GroupBox()
        Me.Label312 = New System.Windows.Forms.Label()
        Me.lbDevModel = New System.Windows.Forms.Label()
        Me.Label313 = New System.Windows.Forms.Label()
        Me.lbDevSerial = New System.Windows.Forms.Label()
        Me.Label314 = New System.Windows.Forms.Label()
        Me.lbDeviceVersion = New System.Windows.Forms.Label()
        Me.Label315 = New System.Windows.Forms.Label()
        Me.lbDevBuildDate = New System.Windows.Forms.Label()
        Me.Label316 = New System.Windows.Forms.Label()
        Me.lbDevBatteryDate = New System.Windows.Forms.Label()
        Me.Label317 = New System.Windows.Forms.Label()
        Me.lbDevUser = New System.Windows.Forms.Label()
        Me.Label318 = New System.Windows.Forms.Label()
        Me.lbDevPower = New System.Windows.Forms.Label()
        Me.Label319 = New System.Windows.Forms.Label()
        Me.lbDevVoltage = New System.Windows.Forms.Label()
        Me.Label320 = New System.Windows.Forms.Label()
        Me.lbDevStorage = New System.Windows.Forms.Label()
        Me.Label321 = New System.Windows.Forms.Label()
        Me.lbDevRunTime = New System.Windows.Forms.Label()
        Me.Label322 = New System.Windows.Forms.Label()
        Me.lbDevTime = New System.Windows.Forms.Label()
        Me.gbDeviceLiveReadingsVDS = New System.Windows.Forms.GroupBox()
        Me.lbUncorrVolTitle = New System.Windows.Forms.Label()
        Me.lbDevUncorrected = New System.Windows.Forms.Label()
        Me.lbCorrVolTitle = New System.Windows.Forms.Label()
        Me.lbDevCorrected = New System.Windows.Forms.Label()
        Me.lbGasPressTitle = New System.Windows.Forms.Label()
        Me.lbDevPressure = New System.Windows.Forms.Label()
        Me.lbAuxPressTitle = New System.Windows.Forms.Label()
        Me.lbDevPressureAux = New System.Windows.Forms.Label()
        Me.lbGasTempTitle = New System.Windows.Forms.Label()
        Me.lbDevTemperature = New System.Windows.Forms.Label()
        Me.lbCaseTempTitle = New System.Windows.Forms.Label()
        Me.lbCaseTemperature = New System.Windows.Forms.Label()
        Me.lbPCFTitle = New System.Windows.Forms.Label()
        Me.lbDevPCF = New System.Windows.Forms.Label()
        Me.btnRefreshStatus = New System.Windows.Forms.Button()
        Me.gbDeviceFiles = New System.Windows.Forms.GroupBox()
        Me.Label323 = New System.Windows.Forms.Label()
        Me.txtPathDeviceNode = New System.Windows.Forms.TextBox()
        Me.gbDeviceInfoInline = New System.Windows.Forms.GroupBox()
        Me.lvDeviceInfoInline = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.gbSiteInfo = New System.Windows.Forms.GroupBox()
        Me.Label324 = New System.Windows.Forms.Label()
        Me.txtSiteName = New System.Windows.Forms.TextBox()
        Me.lbMarkerSiteName = New System.Windows.Forms.Label()
        Me.Label325 = New System.Windows.Forms.Label()
        Me.txtSiteStreet = New System.Windows.Forms.TextBox()
        Me.lbMarkerStreet = New System.Windows.Forms.Label()
        Me.Label326 = New System.Windows.Forms.Label()
        Me.txtSiteCity = New System.Windows.Forms.TextBox()
        Me.lbMarkerCity = New System.Windows.Forms.Label()
        Me.Label327 = New System.Windows.Forms.Label()
        Me.txtSiteState = New System.Windows.Forms.TextBox()
        Me.Label328 = New System.Windows.Forms.Label()
        Me.txtSiteCountry = New System.Windows.Forms.TextBox()
        Me.Label329 = New System.Windows.Forms.Label()
        Me.txtSiteCode = New System.Windows.Forms.TextBox()
        Me.Label330 = New System.Windows.Forms.Label()
        Me.txtSiteClient = New System.Windows.Forms.TextBox()
        Me.Label331 = New System.Windows.Forms.Label()
        Me.txtSiteLatitude = New System.Windows.Forms.TextBox()
        Me.Label332 = New System.Windows.Forms.Label()
        Me.txtSiteLongitude = New System.Windows.Forms.TextBox()
        Me.Label333 = New System.Windows.Forms.Label()
        Me.dateSiteInstall = New System.Windows.Forms.DateTimePicker()
        Me.lbMarkerLegend = New System.Windows.Forms.Label()
        Me.lbMarkerText = New System.Windows.Forms.Label()
        Me.gbSiteInfoMeter = New System.Windows.Forms.GroupBox()
        Me.Label334 = New System.Windows.Forms.Label()
        Me.txtSiteMeterNumber = New System.Windows.Forms.TextBox()
        Me.Label335 = New System.Windows.Forms.Label()
        Me.txtSiteMeterType = New System.Windows.Forms.TextBox()
        Me.Label336 = New System.Windows.Forms.Label()
        Me.txtSiteMeterPulses = New System.Windows.Forms.TextBox()
        Me.Label337 = New System.Windows.Forms.Label()
        Me.txtSiteIndexType = New System.Windows.Forms.TextBox()
        Me.Label338 = New System.Windows.Forms.Label()
        Me.txtSiteInlineSerial = New System.Windows.Forms.TextBox()
        Me.Label339 = New System.Windows.Forms.Label()
        Me.cbSiteTelemetry = New System.Windows.Forms.ComboBox()
        Me.btnSiteUpdate = New System.Windows.Forms.Button()
        Me.lbNoSiteInfoMessage = New System.Windows.Forms.Label()
        Me.pageDownload = New System.Windows.Forms.TabPage()
        Me.tabDownloadContext = New System.Windows.Forms.TabControl()
        Me.tpDownAll = New System.Windows.Forms.TabPage()
        Me.lbDownloadAllMessage = New System.Windows.Forms.Label()
        Me.chkDownAlarmsClearAll = New System.Windows.Forms.CheckBox()
        Me.btnDownAllDownload = New System.Windows.Forms.Button()
        Me.tpDownProfile = New System.Windows.Forms.TabPage()
        Me.Label340 = New System.Windows.Forms.Label()
        Me.txtDowProfDays = New System.Windows.Forms.TextBox()
        Me.Label341 = New System.Windows.Forms.Label()
        Me.dateDownProfSince = New System.Windows.Forms.DateTimePicker()
        Me.Label342 = New System.Windows.Forms.Label()
        Me.cbProfileInterval = New System.Windows.Forms.ComboBox()
        Me.Label343 = New System.Windows.Forms.Label()
        Me.lbProfileInterval = New System.Windows.Forms.Label()
        Me.btnDownProfDownload = New System.Windows.Forms.Button()
        Me.btnDownProfClearAll = New System.Windows.Forms.Button()
        Me.tpDownEventLog = New System.Windows.Forms.TabPage()
        Me.Label344 = New System.Windows.Forms.Label()
        Me.txtDowLogDays = New System.Windows.Forms.TextBox()
        Me.Label345 = New System.Windows.Forms.Label()
        Me.dateDownLogSince = New System.Windows.Forms.DateTimePicker()
        Me.btnDownLogDownload = New System.Windows.Forms.Button()
        Me.btnDownLogClearAll = New System.Windows.Forms.Button()
        Me.btnDisconnectDownload = New System.Windows.Forms.Button()
        Me.lbDownloadResult = New System.Windows.Forms.Label()
        Me.pageAlarms = New System.Windows.Forms.TabPage()
        Me.lvAlarms = New System.Windows.Forms.ListView()
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.gbAlarmsEdit = New System.Windows.Forms.GroupBox()
        Me.Label346 = New System.Windows.Forms.Label()
        Me.txtAlarmsValue = New System.Windows.Forms.TextBox()
        Me.lblAlarmsUnit = New System.Windows.Forms.Label()
        Me.lblAlarmsLimit = New System.Windows.Forms.Label()
        Me.lblAlarmsHelperText = New System.Windows.Forms.Label()
        Me.clbAlarmsType = New System.Windows.Forms.CheckedListBox()
        Me.btnAlarmsUpdate = New System.Windows.Forms.Button()
        Me.gbAlarmStatus = New System.Windows.Forms.GroupBox()
        Me.lbAlarmStatus = New System.Windows.Forms.Label()
        Me.gbAlarmsProgress = New System.Windows.Forms.GroupBox()
        Me.prgLoadAlarms = New System.Windows.Forms.ProgressBar()
        Me.btnAlarmsReset = New System.Windows.Forms.Button()
        Me.pageCalibration = New System.Windows.Forms.TabPage()
        Me.btnCalStartFull = New System.Windows.Forms.Button()
        Me.btnCalStartQuick = New System.Windows.Forms.Button()
        Me.chkFreezeTimer = New System.Windows.Forms.CheckBox()
        Me.chkCalSyncDaylightOn = New System.Windows.Forms.CheckBox()
        Me.tabCalibration = New System.Windows.Forms.TabControl()
        Me.tpCal1 = New System.Windows.Forms.TabPage()
        Me.Label347 = New System.Windows.Forms.Label()
        Me.txtCalExaminer = New System.Windows.Forms.TextBox()
        Me.Label348 = New System.Windows.Forms.Label()
        Me.txtCalIndexArrival = New System.Windows.Forms.TextBox()
        Me.btnCalArrReadings = New System.Windows.Forms.Button()
        Me.btnCalArrPresaved = New System.Windows.Forms.Button()
        Me.lvCalArrivalSnapshot = New System.Windows.Forms.ListView()
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader12 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.tpCal2 = New System.Windows.Forms.TabPage()
        Me.Label349 = New System.Windows.Forms.Label()
        Me.cbCalRefPressure = New System.Windows.Forms.ComboBox()
        Me.Label350 = New System.Windows.Forms.Label()
        Me.cbCalRefTemp = New System.Windows.Forms.ComboBox()
        Me.Label351 = New System.Windows.Forms.Label()
        Me.txtCalAmbPress = New System.Windows.Forms.TextBox()
        Me.lblPressUnit1 = New System.Windows.Forms.Label()
        Me.Label352 = New System.Windows.Forms.Label()
        Me.txtCalAmbTemp = New System.Windows.Forms.TextBox()
        Me.lbTempUnit1 = New System.Windows.Forms.Label()
        Me.Label353 = New System.Windows.Forms.Label()
        Me.txtCalMaxPressure = New System.Windows.Forms.TextBox()
        Me.lblPressUnit2 = New System.Windows.Forms.Label()
        Me.tpCal3 = New System.Windows.Forms.TabPage()
        Me.Label354 = New System.Windows.Forms.Label()
        Me.txtCalArrRefTemp = New System.Windows.Forms.TextBox()
        Me.lbTempUnit2 = New System.Windows.Forms.Label()
        Me.Label355 = New System.Windows.Forms.Label()
        Me.txtCalArrRefPress = New System.Windows.Forms.TextBox()
        Me.lblPressUnit3 = New System.Windows.Forms.Label()
        Me.btnCalArrUpdate = New System.Windows.Forms.Button()
        Me.btnCalArrCalc = New System.Windows.Forms.Button()
        Me.lvCalArrResults = New System.Windows.Forms.ListView()
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader14 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader15 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblCalArrError = New System.Windows.Forms.Label()
        Me.tpCal4 = New System.Windows.Forms.TabPage()
        Me.Label356 = New System.Windows.Forms.Label()
        Me.lblCalPrePressMsg = New System.Windows.Forms.Label()
        Me.Label357 = New System.Windows.Forms.Label()
        Me.txtCalPrePressValue = New System.Windows.Forms.TextBox()
        Me.lblPressUnit4 = New System.Windows.Forms.Label()
        Me.btnCalPrePressOk = New System.Windows.Forms.Button()
        Me.btnCalPrePressRepeatLast = New System.Windows.Forms.Button()
        Me.btnCalRepeatPressureTest = New System.Windows.Forms.Button()
        Me.btnChooseTestPoints = New System.Windows.Forms.Button()
        Me.lvCalPrePressResults = New System.Windows.Forms.ListView()
        Me.ColumnHeader16 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader17 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader18 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader19 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.tpCal5 = New System.Windows.Forms.TabPage()
        Me.lbPressCalibP1 = New System.Windows.Forms.Label()
        Me.txtCalPressP1 = New System.Windows.Forms.TextBox()
        Me.lblPressUnit5 = New System.Windows.Forms.Label()
        Me.btnCalPressP1 = New System.Windows.Forms.Button()
        Me.lbPressCalibP2 = New System.Windows.Forms.Label()
        Me.txtCalPressP2 = New System.Windows.Forms.TextBox()
        Me.lblPressUnit6 = New System.Windows.Forms.Label()
        Me.btnCalPressP2 = New System.Windows.Forms.Button()
        Me.btnCalPressRepeat = New System.Windows.Forms.Button()
        Me.Label358 = New System.Windows.Forms.Label()
        Me.lbCalLiveReadingPressGas = New System.Windows.Forms.Label()
        Me.lbMsgCalibPressure = New System.Windows.Forms.Label()
        Me.lblCalPress = New System.Windows.Forms.Label()
        Me.tpCal6 = New System.Windows.Forms.TabPage()
        Me.gbCalTemp = New System.Windows.Forms.GroupBox()
        Me.Label359 = New System.Windows.Forms.Label()
        Me.txtCalTempP1 = New System.Windows.Forms.TextBox()
        Me.lbTempUnit5 = New System.Windows.Forms.Label()
        Me.btnCalTempP1 = New System.Windows.Forms.Button()
        Me.lbTempCalibP2 = New System.Windows.Forms.Label()
        Me.txtCalTempP2 = New System.Windows.Forms.TextBox()
        Me.lbTempUnit6 = New System.Windows.Forms.Label()
        Me.btnCalTempP2 = New System.Windows.Forms.Button()
        Me.btnCalTempRepeat = New System.Windows.Forms.Button()
        Me.btnCancelCalibTemperature = New System.Windows.Forms.Button()
        Me.Label360 = New System.Windows.Forms.Label()
        Me.txtCalTempRef = New System.Windows.Forms.TextBox()
        Me.lbTempUnit3 = New System.Windows.Forms.Label()
        Me.Label361 = New System.Windows.Forms.Label()
        Me.txtCalTempDevice = New System.Windows.Forms.TextBox()
        Me.lbTempUnit4 = New System.Windows.Forms.Label()
        Me.btnCalTempTest = New System.Windows.Forms.Button()
        Me.Label362 = New System.Windows.Forms.Label()
        Me.lblCalTempError = New System.Windows.Forms.Label()
        Me.Label363 = New System.Windows.Forms.Label()
        Me.lbCalLiveReadingTempGas = New System.Windows.Forms.Label()
        Me.lbMsgCalibTemperature = New System.Windows.Forms.Label()
        Me.lblCalTemp = New System.Windows.Forms.Label()
        Me.tpCal7 = New System.Windows.Forms.TabPage()
        Me.Label364 = New System.Windows.Forms.Label()
        Me.txtCalCaseP1 = New System.Windows.Forms.TextBox()
        Me.lbTempUnit7 = New System.Windows.Forms.Label()
        Me.btnCalCaseP1 = New System.Windows.Forms.Button()
        Me.Label365 = New System.Windows.Forms.Label()
        Me.txtCalCaseP2 = New System.Windows.Forms.TextBox()
        Me.lbTempUnit8 = New System.Windows.Forms.Label()
        Me.btnCalCaseP2 = New System.Windows.Forms.Button()
        Me.btnCalCaseRepeat = New System.Windows.Forms.Button()
        Me.Label366 = New System.Windows.Forms.Label()
        Me.lbCalLiveReadingTempCase = New System.Windows.Forms.Label()
        Me.lbMsgCalibTemperatureCase = New System.Windows.Forms.Label()
        Me.lblCalCase = New System.Windows.Forms.Label()
        Me.tpCal8 = New System.Windows.Forms.TabPage()
        Me.Label367 = New System.Windows.Forms.Label()
        Me.txtCalAuxP1 = New System.Windows.Forms.TextBox()
        Me.lblPressUnit7 = New System.Windows.Forms.Label()
        Me.btnCalAuxP1 = New System.Windows.Forms.Button()
        Me.Label368 = New System.Windows.Forms.Label()
        Me.txtCalAuxP2 = New System.Windows.Forms.TextBox()
        Me.lblPressUnit8 = New System.Windows.Forms.Label()
        Me.btnCalAuxP2 = New System.Windows.Forms.Button()
        Me.btnCalAuxRepeat = New System.Windows.Forms.Button()
        Me.Label369 = New System.Windows.Forms.Label()
        Me.lbCalLiveReadingPressAux = New System.Windows.Forms.Label()
        Me.lbMsgCalibPressureAux = New System.Windows.Forms.Label()
        Me.lblCalAux = New System.Windows.Forms.Label()
        Me.tpCal9 = New System.Windows.Forms.TabPage()
        Me.Label370 = New System.Windows.Forms.Label()
        Me.txtCalDepRefTemp = New System.Windows.Forms.TextBox()
        Me.lbTempUnit9 = New System.Windows.Forms.Label()
        Me.Label371 = New System.Windows.Forms.Label()
        Me.txtCalDepRefPress = New System.Windows.Forms.TextBox()
        Me.lblPressUnit9 = New System.Windows.Forms.Label()
        Me.btnCalDepUpdate = New System.Windows.Forms.Button()
        Me.btnCalDepCalc = New System.Windows.Forms.Button()
        Me.lvCalDepResults = New System.Windows.Forms.ListView()
        Me.ColumnHeader20 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader21 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader22 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblCalDepError = New System.Windows.Forms.Label()
        Me.tpCal10 = New System.Windows.Forms.TabPage()
        Me.Label372 = New System.Windows.Forms.Label()
        Me.txtCalIndexDepart = New System.Windows.Forms.TextBox()
        Me.btnCalDepReadings = New System.Windows.Forms.Button()
        Me.Label373 = New System.Windows.Forms.Label()
        Me.lbDeviceTimeCal = New System.Windows.Forms.Label()
        Me.lvCalDepartureSnapshot = New System.Windows.Forms.ListView()
        Me.ColumnHeader23 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader24 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label374 = New System.Windows.Forms.Label()
        Me.txtCalDepComments = New System.Windows.Forms.TextBox()
        Me.btnCalBack = New System.Windows.Forms.Button()
        Me.btnCalNext = New System.Windows.Forms.Button()
        Me.btnCalSkip = New System.Windows.Forms.Button()
        Me.pageConfiguration = New System.Windows.Forms.TabPage()
        Me.tabConfiguration = New System.Windows.Forms.TabControl()
        Me.tpConfGeneral = New System.Windows.Forms.TabPage()
        Me.gbConfGenDevice = New System.Windows.Forms.GroupBox()
        Me.Label375 = New System.Windows.Forms.Label()
        Me.txtConfGenSerial = New System.Windows.Forms.TextBox()
        Me.btnEnableSerialChange = New System.Windows.Forms.Button()
        Me.Label183 = New System.Windows.Forms.Label()
        Me.txtConfGenUncorrected = New System.Windows.Forms.TextBox()
        Me.Label119 = New System.Windows.Forms.Label()
        Me.Label184 = New System.Windows.Forms.Label()
        Me.txtConfGenCorrected = New System.Windows.Forms.TextBox()
        Me.Label120 = New System.Windows.Forms.Label()
        Me.Label136 = New System.Windows.Forms.Label()
        Me.numConfGenStartingHr = New System.Windows.Forms.NumericUpDown()
        Me.lbBuildDate = New System.Windows.Forms.Label()
        Me.dateConfGenBuildDate = New System.Windows.Forms.DateTimePicker()
        Me.lbBatteryReplaceDate = New System.Windows.Forms.Label()
        Me.dateConfGenBatteryReplaced = New System.Windows.Forms.DateTimePicker()
        Me.gbConfGenTime = New System.Windows.Forms.GroupBox()
        Me.lbDeviceTimeConfGen = New System.Windows.Forms.Label()
        Me.Label376 = New System.Windows.Forms.Label()
        Me.timeConfGenDeviceDate = New System.Windows.Forms.DateTimePicker()
        Me.Label377 = New System.Windows.Forms.Label()
        Me.timeConfGenDeviceTime = New System.Windows.Forms.DateTimePicker()
        Me.btnConfGenSyncTime = New System.Windows.Forms.Button()
        Me.gbConfGenModbus = New System.Windows.Forms.GroupBox()
        Me.cbConfGenModBusEn = New System.Windows.Forms.CheckBox()
        Me.Label378 = New System.Windows.Forms.Label()
        Me.ddModbusProtocol = New System.Windows.Forms.ComboBox()
        Me.Label172 = New System.Windows.Forms.Label()
        Me.txtConfGenModBusId = New System.Windows.Forms.TextBox()
        Me.gbConfGenDialOut = New System.Windows.Forms.GroupBox()
        Me.Label274 = New System.Windows.Forms.Label()
        Me.ddDialOutTime = New System.Windows.Forms.ComboBox()
        Me.dialOutTelemetryTest = New System.Windows.Forms.Button()
        Me.Label275 = New System.Windows.Forms.Label()
        Me.txtModemInitString = New System.Windows.Forms.TextBox()
        Me.gbBattery = New System.Windows.Forms.GroupBox()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.cbBatteryType = New System.Windows.Forms.ComboBox()
        Me.btnBatteryReplaceMode = New System.Windows.Forms.Button()
        Me.gbConfGenFirmware = New System.Windows.Forms.GroupBox()
        Me.btnUpgradeFirmware = New System.Windows.Forms.Button()
        Me.btnDowngradeFirmware = New System.Windows.Forms.Button()
        Me.btnUpdateFirmware = New System.Windows.Forms.Button()
        Me.btnDevReboot = New System.Windows.Forms.Button()
        Me.btnConfGenUpdate = New System.Windows.Forms.Button()
        Me.tpConfAccess = New System.Windows.Forms.TabPage()
        Me.Label379 = New System.Windows.Forms.Label()
        Me.cbConfAccUsers = New System.Windows.Forms.ComboBox()
        Me.Label380 = New System.Windows.Forms.Label()
        Me.txtConfAccPass1 = New System.Windows.Forms.TextBox()
        Me.Label381 = New System.Windows.Forms.Label()
        Me.txtConfAccPass2 = New System.Windows.Forms.TextBox()
        Me.Label382 = New System.Windows.Forms.Label()
        Me.clbConfAccPermissions = New System.Windows.Forms.CheckedListBox()
        Me.btnConfAccUpdate = New System.Windows.Forms.Button()
        Me.tpConfDisplay = New System.Windows.Forms.TabPage()
        Me.Label140 = New System.Windows.Forms.Label()
        Me.lbConfDisplayModes = New System.Windows.Forms.ListBox()
        Me.btnConfDisplayModesUp = New System.Windows.Forms.Button()
        Me.btnConfDisplayModesDown = New System.Windows.Forms.Button()
        Me.Label141 = New System.Windows.Forms.Label()
        Me.txtConfDisplayTimeout = New System.Windows.Forms.TextBox()
        Me.Label169 = New System.Windows.Forms.Label()
        Me.Label142 = New System.Windows.Forms.Label()
        Me.txtConfDisplayExtentedHold = New System.Windows.Forms.TextBox()
        Me.Label170 = New System.Windows.Forms.Label()
        Me.Label383 = New System.Windows.Forms.Label()
        Me.sbConfDisplayExtentedTimeout = New System.Windows.Forms.HScrollBar()
        Me.lblConfDisplayExtentedTimeout = New System.Windows.Forms.Label()
        Me.Label384 = New System.Windows.Forms.Label()
        Me.cbConfDisplayExtentedTimeout = New System.Windows.Forms.ComboBox()
        Me.btnConfUpdateDisplay = New System.Windows.Forms.Button()
        Me.tpConfModem = New System.Windows.Forms.TabPage()
        Me.Label143 = New System.Windows.Forms.Label()
        Me.txtConfModEmailSender = New System.Windows.Forms.TextBox()
        Me.Label144 = New System.Windows.Forms.Label()
        Me.txtConfModSMTP = New System.Windows.Forms.TextBox()
        Me.Label94 = New System.Windows.Forms.Label()
        Me.txtConfModSMTPUser = New System.Windows.Forms.TextBox()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.txtConfModSMTPPass = New System.Windows.Forms.TextBox()
        Me.Label145 = New System.Windows.Forms.Label()
        Me.txtConfModRetries = New System.Windows.Forms.TextBox()
        Me.Label147 = New System.Windows.Forms.Label()
        Me.txtConfModInactivityTimeout = New System.Windows.Forms.TextBox()
        Me.Label148 = New System.Windows.Forms.Label()
        Me.txtConfModAPN = New System.Windows.Forms.TextBox()
        Me.Label146 = New System.Windows.Forms.Label()
        Me.txtConfModEmailProfileRecipient = New System.Windows.Forms.TextBox()
        Me.Label152 = New System.Windows.Forms.Label()
        Me.txtConfModEmailListAlarms = New System.Windows.Forms.TextBox()
        Me.lbTestResultEmail = New System.Windows.Forms.Label()
        Me.Label150 = New System.Windows.Forms.Label()
        Me.txtConfModSMSList = New System.Windows.Forms.TextBox()
        Me.lbTestResultSMS = New System.Windows.Forms.Label()
        Me.btnModemTestEmailSMS = New System.Windows.Forms.Button()
        Me.Label173 = New System.Windows.Forms.Label()
        Me.lbEmailRetryDelayPwrExt = New System.Windows.Forms.Label()
        Me.nudEmailRetryDelayPwrExt = New System.Windows.Forms.NumericUpDown()
        Me.cbUnitsEmailRetryDelayPwrExt = New System.Windows.Forms.ComboBox()
        Me.lbEmailRetryDelayPwrBatt = New System.Windows.Forms.Label()
        Me.nudEmailRetryDelayPwrBatt = New System.Windows.Forms.NumericUpDown()
        Me.cbUnitsEmailRetryDelayPwrBatt = New System.Windows.Forms.ComboBox()
        Me.lbEmailRetryDelayPwrBattLow = New System.Windows.Forms.Label()
        Me.nudEmailRetryDelayPwrBattLow = New System.Windows.Forms.NumericUpDown()
        Me.cbUnitsEmailRetryDelayPwrBattLow = New System.Windows.Forms.ComboBox()
        Me.chkConfModDialin = New System.Windows.Forms.CheckBox()
        Me.btnConfUpdateModem = New System.Windows.Forms.Button()
        Me.tpConfMessages = New System.Windows.Forms.TabPage()
        Me.Label153 = New System.Windows.Forms.Label()
        Me.txtConfMsgDIN1 = New System.Windows.Forms.TextBox()
        Me.Label154 = New System.Windows.Forms.Label()
        Me.txtConfMsgDIN2 = New System.Windows.Forms.TextBox()
        Me.Label155 = New System.Windows.Forms.Label()
        Me.txtConfMsgDIN3 = New System.Windows.Forms.TextBox()
        Me.Label156 = New System.Windows.Forms.Label()
        Me.txtConfMsgDIN4 = New System.Windows.Forms.TextBox()
        Me.Label157 = New System.Windows.Forms.Label()
        Me.txtConfMsgGTH = New System.Windows.Forms.TextBox()
        Me.Label158 = New System.Windows.Forms.Label()
        Me.txtConfMsgGTL = New System.Windows.Forms.TextBox()
        Me.Label159 = New System.Windows.Forms.Label()
        Me.txtConfMsgGPH = New System.Windows.Forms.TextBox()
        Me.Label160 = New System.Windows.Forms.Label()
        Me.txtConfMsgGPL = New System.Windows.Forms.TextBox()
        Me.Label161 = New System.Windows.Forms.Label()
        Me.txtConfMsgCTH = New System.Windows.Forms.TextBox()
        Me.Label162 = New System.Windows.Forms.Label()
        Me.txtConfMsgCTL = New System.Windows.Forms.TextBox()
        Me.Label163 = New System.Windows.Forms.Label()
        Me.txtConfMsgAPH = New System.Windows.Forms.TextBox()
        Me.Label164 = New System.Windows.Forms.Label()
        Me.txtConfMsgAPL = New System.Windows.Forms.TextBox()
        Me.Label166 = New System.Windows.Forms.Label()
        Me.txtConfMsgLowBattery = New System.Windows.Forms.TextBox()
        Me.Label165 = New System.Windows.Forms.Label()
        Me.txtConfMsgExpiredBattery = New System.Windows.Forms.TextBox()
        Me.Label167 = New System.Windows.Forms.Label()
        Me.txtConfMsgLowSpace = New System.Windows.Forms.TextBox()
        Me.Label217 = New System.Windows.Forms.Label()
        Me.txtConfMsgPowerMode = New System.Windows.Forms.TextBox()
        Me.btnConfMsgUpdate = New System.Windows.Forms.Button()
        Me.tpConfSampler = New System.Windows.Forms.TabPage()
        Me.gbConfSampSampling = New System.Windows.Forms.GroupBox()
        Me.Label125 = New System.Windows.Forms.Label()
        Me.cbConfSampGasPress = New System.Windows.Forms.ComboBox()
        Me.txtConfSampGasPress = New System.Windows.Forms.TextBox()
        Me.lbUnitsPressureFixed = New System.Windows.Forms.Label()
        Me.Label126 = New System.Windows.Forms.Label()
        Me.cbConfSampGasTemp = New System.Windows.Forms.ComboBox()
        Me.txtConfSampGasTemp = New System.Windows.Forms.TextBox()
        Me.Label385 = New System.Windows.Forms.Label()
        Me.Label127 = New System.Windows.Forms.Label()
        Me.cbConfSampAuxPress = New System.Windows.Forms.ComboBox()
        Me.txtConfSampAuxPress = New System.Windows.Forms.TextBox()
        Me.lbUnitsPressureFixedAux = New System.Windows.Forms.Label()
        Me.Label128 = New System.Windows.Forms.Label()
        Me.cbConfSampCaseTemp = New System.Windows.Forms.ComboBox()
        Me.txtConfSampCaseTemp = New System.Windows.Forms.TextBox()
        Me.Label386 = New System.Windows.Forms.Label()
        Me.Label171 = New System.Windows.Forms.Label()
        Me.cbConfSampFixedPCF = New System.Windows.Forms.ComboBox()
        Me.txtConfSampFixedPCF = New System.Windows.Forms.TextBox()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.cbConfSampFPV = New System.Windows.Forms.ComboBox()
        Me.txtConfSampFPV = New System.Windows.Forms.TextBox()
        Me.gbConfSampGas = New System.Windows.Forms.GroupBox()
        Me.Label131 = New System.Windows.Forms.Label()
        Me.txtConfSampSpecG = New System.Windows.Forms.TextBox()
        Me.Label132 = New System.Windows.Forms.Label()
        Me.txtConfSampCO2 = New System.Windows.Forms.TextBox()
        Me.Label178 = New System.Windows.Forms.Label()
        Me.Label133 = New System.Windows.Forms.Label()
        Me.txtConfSampNitrogen = New System.Windows.Forms.TextBox()
        Me.Label179 = New System.Windows.Forms.Label()
        Me.Label115 = New System.Windows.Forms.Label()
        Me.txtConfSampGrossHeatingValue = New System.Windows.Forms.TextBox()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.gbConfSampVolume = New System.Windows.Forms.GroupBox()
        Me.Label129 = New System.Windows.Forms.Label()
        Me.txtConfSampVolMult = New System.Windows.Forms.TextBox()
        Me.Label130 = New System.Windows.Forms.Label()
        Me.txtConfSampVolDiv = New System.Windows.Forms.TextBox()
        Me.Label276 = New System.Windows.Forms.Label()
        Me.txtConfSampDebounce = New System.Windows.Forms.TextBox()
        Me.cbDualReed = New System.Windows.Forms.CheckBox()
        Me.gbConfSampTransducer = New System.Windows.Forms.GroupBox()
        Me.Label180 = New System.Windows.Forms.Label()
        Me.cbConfTransPressType = New System.Windows.Forms.ComboBox()
        Me.Label196 = New System.Windows.Forms.Label()
        Me.Label228 = New System.Windows.Forms.Label()
        Me.Label181 = New System.Windows.Forms.Label()
        Me.txtConfTransAtmPressOffset = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label134 = New System.Windows.Forms.Label()
        Me.txtConfTransBasePress = New System.Windows.Forms.TextBox()
        Me.Label121 = New System.Windows.Forms.Label()
        Me.Label135 = New System.Windows.Forms.Label()
        Me.txtConfTransBasetemp = New System.Windows.Forms.TextBox()
        Me.Label122 = New System.Windows.Forms.Label()
        Me.btnConfTransUpdate = New System.Windows.Forms.Button()
        Me.btnConfUpdateSampler = New System.Windows.Forms.Button()
        Me.tpConfPulseOutput = New System.Windows.Forms.TabPage()
        Me.Label137 = New System.Windows.Forms.Label()
        Me.Label211 = New System.Windows.Forms.Label()
        Me.txtConfSampCorrDiv = New System.Windows.Forms.TextBox()
        Me.Label213 = New System.Windows.Forms.Label()
        Me.cbConfSampCorrRelay = New System.Windows.Forms.ComboBox()
        Me.Label138 = New System.Windows.Forms.Label()
        Me.Label212 = New System.Windows.Forms.Label()
        Me.txtConfSampUCorrDiv = New System.Windows.Forms.TextBox()
        Me.Label214 = New System.Windows.Forms.Label()
        Me.cbConfSampUCorrRelay = New System.Windows.Forms.ComboBox()
        Me.Label176 = New System.Windows.Forms.Label()
        Me.txtConfSampAuxOutPulse = New System.Windows.Forms.TextBox()
        Me.Label177 = New System.Windows.Forms.Label()
        Me.btnConfUpdatePulseOutput = New System.Windows.Forms.Button()
        Me.tpConfTransducer = New System.Windows.Forms.TabPage()
        Me.Label387 = New System.Windows.Forms.Label()
        Me.cbConfTransType = New System.Windows.Forms.ComboBox()
        Me.Label185 = New System.Windows.Forms.Label()
        Me.txtConfTransSerial = New System.Windows.Forms.TextBox()
        Me.Label197 = New System.Windows.Forms.Label()
        Me.txtConfTransRange = New System.Windows.Forms.TextBox()
        Me.Label260 = New System.Windows.Forms.Label()
        Me.Label388 = New System.Windows.Forms.Label()
        Me.Label389 = New System.Windows.Forms.Label()
        Me.Label186 = New System.Windows.Forms.Label()
        Me.txtConfTransZ1 = New System.Windows.Forms.TextBox()
        Me.Label191 = New System.Windows.Forms.Label()
        Me.txtConfTransG1 = New System.Windows.Forms.TextBox()
        Me.Label187 = New System.Windows.Forms.Label()
        Me.txtConfTransZ2 = New System.Windows.Forms.TextBox()
        Me.Label192 = New System.Windows.Forms.Label()
        Me.txtConfTransG2 = New System.Windows.Forms.TextBox()
        Me.Label188 = New System.Windows.Forms.Label()
        Me.txtConfTransZ3 = New System.Windows.Forms.TextBox()
        Me.Label193 = New System.Windows.Forms.Label()
        Me.txtConfTransG3 = New System.Windows.Forms.TextBox()
        Me.Label189 = New System.Windows.Forms.Label()
        Me.txtConfTransZ4 = New System.Windows.Forms.TextBox()
        Me.Label194 = New System.Windows.Forms.Label()
        Me.txtConfTransG4 = New System.Windows.Forms.TextBox()
        Me.Label190 = New System.Windows.Forms.Label()
        Me.txtConfTransZ5 = New System.Windows.Forms.TextBox()
        Me.Label195 = New System.Windows.Forms.Label()
        Me.txtConfTransG5 = New System.Windows.Forms.TextBox()
        Me.Label235 = New System.Windows.Forms.Label()
        Me.txtConfTransZ6 = New System.Windows.Forms.TextBox()
        Me.Label234 = New System.Windows.Forms.Label()
        Me.txtConfTransG6 = New System.Windows.Forms.TextBox()
        Me.btnConfTransCoefUpdate = New System.Windows.Forms.Button()
        Me.btnConfTransCoefLoad = New System.Windows.Forms.Button()
        Me.btnConfTransCoefSave = New System.Windows.Forms.Button()
        Me.tpConfEmailSchedule = New System.Windows.Forms.TabPage()
        Me.lbNotSupportedEmailOut = New System.Windows.Forms.Label()
        Me.Label206 = New System.Windows.Forms.Label()
        Me.cblConfMSchW1 = New System.Windows.Forms.CheckedListBox()
        Me.btnToggleAllWeekDays = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.cbEmailMonthlyDate1 = New System.Windows.Forms.ComboBox()
        Me.Label201 = New System.Windows.Forms.Label()
        Me.cbEmailMonthlyDate2 = New System.Windows.Forms.ComboBox()
        Me.Label124 = New System.Windows.Forms.Label()
        Me.numConfMSchHr = New System.Windows.Forms.NumericUpDown()
        Me.Label203 = New System.Windows.Forms.Label()
        Me.numConfMSchMin = New System.Windows.Forms.NumericUpDown()
        Me.Label151 = New System.Windows.Forms.Label()
        Me.Label175 = New System.Windows.Forms.Label()
        Me.cbEmailReportContent = New System.Windows.Forms.ComboBox()
        Me.Label149 = New System.Windows.Forms.Label()
        Me.nudEmailReportDays = New System.Windows.Forms.NumericUpDown()
        Me.Label207 = New System.Windows.Forms.Label()
        Me.lbMsgDataStreaming = New System.Windows.Forms.Label()
        Me.btnConfMSchUpdate = New System.Windows.Forms.Button()
        Me.tpConfWakeup = New System.Windows.Forms.TabPage()
        Me.gbWakProfiler = New System.Windows.Forms.GroupBox()
        Me.Label249 = New System.Windows.Forms.Label()
        Me.nudWakExtPwrProfiler = New System.Windows.Forms.NumericUpDown()
        Me.cbWakExtPwrProfiler = New System.Windows.Forms.ComboBox()
        Me.Label250 = New System.Windows.Forms.Label()
        Me.nudWakBatNormProfiler = New System.Windows.Forms.NumericUpDown()
        Me.cbWakBatNormProfiler = New System.Windows.Forms.ComboBox()
        Me.Label251 = New System.Windows.Forms.Label()
        Me.nudWakBatLowProfiler = New System.Windows.Forms.NumericUpDown()
        Me.cbWakBatLowProfiler = New System.Windows.Forms.ComboBox()
        Me.gbWakDisplay = New System.Windows.Forms.GroupBox()
        Me.Label254 = New System.Windows.Forms.Label()
        Me.nudWakExtPwrDisplay = New System.Windows.Forms.NumericUpDown()
        Me.cbWakExtPwrDisplay = New System.Windows.Forms.ComboBox()
        Me.Label253 = New System.Windows.Forms.Label()
        Me.nudWakBatNormDisplay = New System.Windows.Forms.NumericUpDown()
        Me.cbWakBatNormDisplay = New System.Windows.Forms.ComboBox()
        Me.Label252 = New System.Windows.Forms.Label()
        Me.nudWakBatLowDisplay = New System.Windows.Forms.NumericUpDown()
        Me.cbWakBatLowDisplay = New System.Windows.Forms.ComboBox()
        Me.gbWakZigBee = New System.Windows.Forms.GroupBox()
        Me.Label257 = New System.Windows.Forms.Label()
        Me.nudWakExtPwrZigBee = New System.Windows.Forms.NumericUpDown()
        Me.cbWakExtPwrZigBee = New System.Windows.Forms.ComboBox()
        Me.Label256 = New System.Windows.Forms.Label()
        Me.nudWakBatNormZigBee = New System.Windows.Forms.NumericUpDown()
        Me.cbWakBatNormZigBee = New System.Windows.Forms.ComboBox()
        Me.Label255 = New System.Windows.Forms.Label()
        Me.nudWakBatLowZigBee = New System.Windows.Forms.NumericUpDown()
        Me.cbWakBatLowZigBee = New System.Windows.Forms.ComboBox()
        Me.gbWakModbus = New System.Windows.Forms.GroupBox()
        Me.Label258 = New System.Windows.Forms.Label()
        Me.nudWakModBusReg = New System.Windows.Forms.NumericUpDown()
        Me.cbWakModBusReg = New System.Windows.Forms.ComboBox()
        Me.Label259 = New System.Windows.Forms.Label()
        Me.nudWakModBusCon = New System.Windows.Forms.NumericUpDown()
        Me.cbWakModBusCon = New System.Windows.Forms.ComboBox()
        Me.tpConfStreaming = New System.Windows.Forms.TabPage()
        Me.lbNotSupportedDataStreaming = New System.Windows.Forms.Label()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.txtStreamPwd = New System.Windows.Forms.TextBox()
        Me.Label95 = New System.Windows.Forms.Label()
        Me.txtStreamPwdAgain = New System.Windows.Forms.TextBox()
        Me.Label390 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.nudStreamPwrExt = New System.Windows.Forms.NumericUpDown()
        Me.cbStreamPwrExt = New System.Windows.Forms.ComboBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.nudStreamPwrBat = New System.Windows.Forms.NumericUpDown()
        Me.cbStreamPwrBat = New System.Windows.Forms.ComboBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.nudStreamPwrBatLow = New System.Windows.Forms.NumericUpDown()
        Me.cbStreamPwrBatLow = New System.Windows.Forms.ComboBox()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.txtStreamMaxRetries = New System.Windows.Forms.TextBox()
        Me.btnStreamSave = New System.Windows.Forms.Button()
        Me.tpConfReportFormat = New System.Windows.Forms.TabPage()
        Me.gbConfigReportFormat = New System.Windows.Forms.GroupBox()
        Me.cbConfReportColumns = New System.Windows.Forms.CheckedListBox()
        Me.btnConfReportSave = New System.Windows.Forms.Button()
        Me.tpConfInline = New System.Windows.Forms.TabPage()
        Me.gbInlineConfig = New System.Windows.Forms.GroupBox()
        Me.lvInlineConfig = New System.Windows.Forms.ListView()
        Me.ColumnHeader25 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader26 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader27 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader28 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pageAlarmStatus = New System.Windows.Forms.TabPage()
        Me.rtbAlarmStatus = New System.Windows.Forms.RichTextBox()
        Me.pageConfigApp = New System.Windows.Forms.TabPage()
        Me.pnlConfigGE = New System.Windows.Forms.Panel()
        Me.lbTemplateConfigGE = New System.Windows.Forms.Label()
        Me.gbConfigGETemplates = New System.Windows.Forms.GroupBox()
        Me.lbProfileTemplate845 = New System.Windows.Forms.Label()
        Me.cbProfileFormat845 = New System.Windows.Forms.ComboBox()
        Me.lbProfileTemplate846 = New System.Windows.Forms.Label()
        Me.cbProfileFormat846 = New System.Windows.Forms.ComboBox()
        Me.lbProfileTemplate3000 = New System.Windows.Forms.Label()
        Me.cbProfileFormat3000 = New System.Windows.Forms.ComboBox()
        Me.gbConfigGEKeyDates = New System.Windows.Forms.GroupBox()
        Me.Label391 = New System.Windows.Forms.Label()
        Me.txtKeyDates = New System.Windows.Forms.TextBox()
        Me.pageHelp = New System.Windows.Forms.TabPage()
        Me.rtbHelp = New System.Windows.Forms.RichTextBox()
        Me.imgNavigate = New System.Windows.Forms.ImageList(Me.components)
        Me.imgCollapsible = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrMain = New System.Windows.Forms.Timer(Me.components)
        Me.tmrColour = New System.Windows.Forms.Timer(Me.components)
        Me.tmrTimeout = New System.Windows.Forms.Timer(Me.components)
        Me.tmrFreeze = New System.Windows.Forms.Timer(Me.components)
        Me.msMain.SuspendLayout()
        Me.ssMain.SuspendLayout()
        Me.pnlNavigation.SuspendLayout()
        Me.gbScheduler.SuspendLayout()
        Me.tabDevice.SuspendLayout()
        Me.pageConnection.SuspendLayout()
        Me.tbConType.SuspendLayout()
        Me.tpConZigBee.SuspendLayout()
        CType(Me.picZigBeeLinkQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpConRS232.SuspendLayout()
        Me.tpConModem.SuspendLayout()
        Me.tpConNetwork.SuspendLayout()
        Me.pageDeviceInfo.SuspendLayout()
        Me.gbDeviceInfoVDS.SuspendLayout()
        Me.gbDeviceLiveReadingsVDS.SuspendLayout()
        Me.gbDeviceFiles.SuspendLayout()
        Me.gbDeviceInfoInline.SuspendLayout()
        Me.gbSiteInfo.SuspendLayout()
        Me.gbSiteInfoMeter.SuspendLayout()
        Me.pageDownload.SuspendLayout()
        Me.tabDownloadContext.SuspendLayout()
        Me.tpDownAll.SuspendLayout()
        Me.tpDownProfile.SuspendLayout()
        Me.tpDownEventLog.SuspendLayout()
        Me.pageAlarms.SuspendLayout()
        Me.gbAlarmsEdit.SuspendLayout()
        Me.gbAlarmStatus.SuspendLayout()
        Me.gbAlarmsProgress.SuspendLayout()
        Me.pageCalibration.SuspendLayout()
        Me.tabCalibration.SuspendLayout()
        Me.tpCal1.SuspendLayout()
        Me.tpCal2.SuspendLayout()
        Me.tpCal3.SuspendLayout()
        Me.tpCal4.SuspendLayout()
        Me.tpCal5.SuspendLayout()
        Me.tpCal6.SuspendLayout()
        Me.gbCalTemp.SuspendLayout()
        Me.tpCal7.SuspendLayout()
        Me.tpCal8.SuspendLayout()
        Me.tpCal9.SuspendLayout()
        Me.tpCal10.SuspendLayout()
        Me.pageConfiguration.SuspendLayout()
        Me.tabConfiguration.SuspendLayout()
        Me.tpConfGeneral.SuspendLayout()
        Me.gbConfGenDevice.SuspendLayout()
        CType(Me.numConfGenStartingHr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbConfGenTime.SuspendLayout()
        Me.gbConfGenModbus.SuspendLayout()
        Me.gbConfGenDialOut.SuspendLayout()
        Me.gbBattery.SuspendLayout()
        Me.gbConfGenFirmware.SuspendLayout()
        Me.tpConfAccess.SuspendLayout()
        Me.tpConfDisplay.SuspendLayout()
        Me.tpConfModem.SuspendLayout()
        CType(Me.nudEmailRetryDelayPwrExt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudEmailRetryDelayPwrBatt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudEmailRetryDelayPwrBattLow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpConfMessages.SuspendLayout()
        Me.tpConfSampler.SuspendLayout()
        Me.gbConfSampSampling.SuspendLayout()
        Me.gbConfSampGas.SuspendLayout()
        Me.gbConfSampVolume.SuspendLayout()
        Me.gbConfSampTransducer.SuspendLayout()
        Me.tpConfPulseOutput.SuspendLayout()
        Me.tpConfTransducer.SuspendLayout()
        Me.tpConfEmailSchedule.SuspendLayout()
        CType(Me.numConfMSchHr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numConfMSchMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudEmailReportDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpConfWakeup.SuspendLayout()
        Me.gbWakProfiler.SuspendLayout()
        CType(Me.nudWakExtPwrProfiler, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWakBatNormProfiler, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWakBatLowProfiler, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbWakDisplay.SuspendLayout()
        CType(Me.nudWakExtPwrDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWakBatNormDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWakBatLowDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbWakZigBee.SuspendLayout()
        CType(Me.nudWakExtPwrZigBee, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWakBatNormZigBee, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWakBatLowZigBee, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbWakModbus.SuspendLayout()
        CType(Me.nudWakModBusReg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWakModBusCon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpConfStreaming.SuspendLayout()
        CType(Me.nudStreamPwrExt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudStreamPwrBat, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudStreamPwrBatLow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpConfReportFormat.SuspendLayout()
        Me.gbConfigReportFormat.SuspendLayout()
        Me.tpConfInline.SuspendLayout()
        Me.gbInlineConfig.SuspendLayout()
        Me.pageAlarmStatus.SuspendLayout()
        Me.pageConfigApp.SuspendLayout()
        Me.pnlConfigGE.SuspendLayout()
        Me.gbConfigGETemplates.SuspendLayout()
        Me.gbConfigGEKeyDates.SuspendLayout()
        Me.pageHelp.SuspendLayout()
        Me.SuspendLayout()
        TreeNode1.Name = "connect"
        TreeNode2.Name = "deviceinfo"
        TreeNode3.Name = "download"
        TreeNode4.Name = "alarms"
        TreeNode5.Name = "calibratefull"
        TreeNode6.Name = "config.general"
        TreeNode7.Name = "config.access"
        TreeNode8.Name = "config.display"
        TreeNode9.Name = "config.modem"
        TreeNode10.Name = "config.messages"
        TreeNode11.Name = "config.sampler"
        TreeNode12.Name = "config.pulseoutput"
        TreeNode13.Name = "config.transducer"
        TreeNode14.Name = "config.emailschedule"
        TreeNode15.Name = "config.wakeup"
        TreeNode16.Name = "config.datastreaming"
        TreeNode17.Name = "config.reportformat"
        TreeNode18.Name = "config.inline"
        TreeNode19.Name = "config"
        TreeNode20.Name = "alarmstatus"
        TreeNode21.Name = "configgasexplorer"
        TreeNode22.Name = "help"
        TreeNode23.Name = "sites"
        '
        'msMain
        '
        Me.msMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miFile, Me.miTools})
        Me.msMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.msMain.Name = "msMain"
        Me.msMain.Size = New System.Drawing.Size(1180, 24)
        Me.msMain.TabIndex = 0
        '
        'miFile
        '
        Me.miFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miExit})
        Me.miFile.Name = "miFile"
        Me.miFile.Size = New System.Drawing.Size(200, 22)
        Me.miFile.Text = "&File"
        '
        'miExit
        '
        Me.miExit.Name = "miExit"
        Me.miExit.Size = New System.Drawing.Size(200, 22)
        Me.miExit.Text = "E&xit"
        '
        'miTools
        '
        Me.miTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miDevicesSummary, Me.miSchedule, Me.miTwoPointCalib, Me.miSyncDeviceTime, Me.miTestEmailSMS, Me.miTestModem, Me.miImportExportConfig, Me.miTemplateReportManager, Me.miTuneInline845, Me.miLog, Me.miAdvanced})
        Me.miTools.Name = "miTools"
        Me.miTools.Size = New System.Drawing.Size(200, 22)
        Me.miTools.Text = "&Tools"
        '
        'miDevicesSummary
        '
        Me.miDevicesSummary.Name = "miDevicesSummary"
        Me.miDevicesSummary.Size = New System.Drawing.Size(200, 22)
        Me.miDevicesSummary.Text = "Devices summary..."
        '
        'miSchedule
        '
        Me.miSchedule.Name = "miSchedule"
        Me.miSchedule.Size = New System.Drawing.Size(200, 22)
        Me.miSchedule.Text = "Scheduler..."
        '
        'miTwoPointCalib
        '
        Me.miTwoPointCalib.Name = "miTwoPointCalib"
        Me.miTwoPointCalib.Size = New System.Drawing.Size(200, 22)
        Me.miTwoPointCalib.Text = "Two-point calibration..."
        '
        'miSyncDeviceTime
        '
        Me.miSyncDeviceTime.Name = "miSyncDeviceTime"
        Me.miSyncDeviceTime.Size = New System.Drawing.Size(200, 22)
        Me.miSyncDeviceTime.Text = "Synchronise device time..."
        '
        'miTestEmailSMS
        '
        Me.miTestEmailSMS.Name = "miTestEmailSMS"
        Me.miTestEmailSMS.Size = New System.Drawing.Size(200, 22)
        Me.miTestEmailSMS.Text = "Test e-mail / SMS..."
        '
        'miTestModem
        '
        Me.miTestModem.Name = "miTestModem"
        Me.miTestModem.Size = New System.Drawing.Size(200, 22)
        Me.miTestModem.Text = "Test modem..."
        '
        'miImportExportConfig
        '
        Me.miImportExportConfig.Name = "miImportExportConfig"
        Me.miImportExportConfig.Size = New System.Drawing.Size(200, 22)
        Me.miImportExportConfig.Text = "Import / export configuration..."
        '
        'miTemplateReportManager
        '
        Me.miTemplateReportManager.Name = "miTemplateReportManager"
        Me.miTemplateReportManager.Size = New System.Drawing.Size(200, 22)
        Me.miTemplateReportManager.Text = "Report templates..."
        '
        'miTuneInline845
        '
        Me.miTuneInline845.Name = "miTuneInline845"
        Me.miTuneInline845.Size = New System.Drawing.Size(200, 22)
        Me.miTuneInline845.Text = "Tune 845..."
        '
        'miLog
        '
        Me.miLog.Name = "miLog"
        Me.miLog.Size = New System.Drawing.Size(200, 22)
        Me.miLog.Text = "Log..."
        '
        'miAdvanced
        '
        Me.miAdvanced.Name = "miAdvanced"
        Me.miAdvanced.Size = New System.Drawing.Size(200, 22)
        Me.miAdvanced.Text = "Advanced..."
        '
        'ssMain
        '
        Me.ssMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lbStatusText, Me.lbAutomaticOperations1, Me.StatusProgress})
        Me.ssMain.Name = "ssMain"
        Me.ssMain.Size = New System.Drawing.Size(1180, 22)
        Me.ssMain.TabIndex = 1
        '
        'lbStatusText
        '
        Me.lbStatusText.Spring = True
        Me.lbStatusText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbStatusText.Name = "lbStatusText"
        Me.lbStatusText.Size = New System.Drawing.Size(700, 17)
        Me.lbStatusText.Text = ""
        '
        'lbAutomaticOperations1
        '
        Me.lbAutomaticOperations1.Visible = False
        Me.lbAutomaticOperations1.Name = "lbAutomaticOperations1"
        Me.lbAutomaticOperations1.Size = New System.Drawing.Size(120, 17)
        Me.lbAutomaticOperations1.Text = "Automatic operation"
        '
        'StatusProgress
        '
        Me.StatusProgress.Visible = False
        Me.StatusProgress.Name = "StatusProgress"
        Me.StatusProgress.Size = New System.Drawing.Size(150, 16)
        '
        'pnlNavigation
        '
        Me.pnlNavigation.Controls.Add(Me.tvNavigate)
        Me.pnlNavigation.Controls.Add(Me.gbScheduler)
        Me.pnlNavigation.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlNavigation.Name = "pnlNavigation"
        Me.pnlNavigation.Size = New System.Drawing.Size(270, 734)
        Me.pnlNavigation.TabIndex = 2
        '
        'tvNavigate
        '
        Me.tvNavigate.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode19, TreeNode20, TreeNode21, TreeNode22, TreeNode23})
        Me.tvNavigate.Location = New System.Drawing.Point(0, 0)
        Me.tvNavigate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvNavigate.HideSelection = False
        Me.tvNavigate.ImageIndex = 0
        Me.tvNavigate.ImageList = Me.imgNavigate
        Me.tvNavigate.SelectedImageIndex = 0
        Me.tvNavigate.Name = "tvNavigate"
        Me.tvNavigate.Size = New System.Drawing.Size(270, 450)
        Me.tvNavigate.TabIndex = 0
        '
        'gbScheduler
        '
        Me.gbScheduler.Controls.Add(Me.chkSchedulerEnabled)
        Me.gbScheduler.Controls.Add(Me.lbAutomaticOperations2)
        Me.gbScheduler.Controls.Add(Me.btnManageDevices)
        Me.gbScheduler.Controls.Add(Me.btnManageScheduler)
        Me.gbScheduler.Controls.Add(Me.lbSchedulePeriod)
        Me.gbScheduler.Controls.Add(Me.lvScheduledTasks)
        Me.gbScheduler.Location = New System.Drawing.Point(0, 450)
        Me.gbScheduler.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.gbScheduler.Name = "gbScheduler"
        Me.gbScheduler.Size = New System.Drawing.Size(274, 263)
        Me.gbScheduler.TabIndex = 1
        Me.gbScheduler.Text = "Scheduled tasks"
        '
        'chkSchedulerEnabled
        '
        Me.chkSchedulerEnabled.Location = New System.Drawing.Point(8, 20)
        Me.chkSchedulerEnabled.Name = "chkSchedulerEnabled"
        Me.chkSchedulerEnabled.Size = New System.Drawing.Size(130, 21)
        Me.chkSchedulerEnabled.TabIndex = 0
        Me.chkSchedulerEnabled.Text = "Scheduler enabled"
        Me.chkSchedulerEnabled.UseVisualStyleBackColor = True
        '
        'lbAutomaticOperations2
        '
        Me.lbAutomaticOperations2.Location = New System.Drawing.Point(144, 20)
        Me.lbAutomaticOperations2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbAutomaticOperations2.Visible = False
        Me.lbAutomaticOperations2.Name = "lbAutomaticOperations2"
        Me.lbAutomaticOperations2.Size = New System.Drawing.Size(120, 21)
        Me.lbAutomaticOperations2.TabIndex = 1
        Me.lbAutomaticOperations2.Text = "Automatic operation"
        '
        'btnManageDevices
        '
        Me.btnManageDevices.Location = New System.Drawing.Point(8, 47)
        Me.btnManageDevices.Name = "btnManageDevices"
        Me.btnManageDevices.Size = New System.Drawing.Size(120, 23)
        Me.btnManageDevices.TabIndex = 2
        Me.btnManageDevices.Text = "Devices..."
        Me.btnManageDevices.UseVisualStyleBackColor = True
        '
        'btnManageScheduler
        '
        Me.btnManageScheduler.Location = New System.Drawing.Point(134, 47)
        Me.btnManageScheduler.Name = "btnManageScheduler"
        Me.btnManageScheduler.Size = New System.Drawing.Size(120, 23)
        Me.btnManageScheduler.TabIndex = 3
        Me.btnManageScheduler.Text = "Schedule..."
        Me.btnManageScheduler.UseVisualStyleBackColor = True
        '
        'lbSchedulePeriod
        '
        Me.lbSchedulePeriod.Location = New System.Drawing.Point(8, 76)
        Me.lbSchedulePeriod.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSchedulePeriod.Name = "lbSchedulePeriod"
        Me.lbSchedulePeriod.Size = New System.Drawing.Size(254, 21)
        Me.lbSchedulePeriod.TabIndex = 4
        Me.lbSchedulePeriod.Text = "Scheduled tasks"
        '
        'lvScheduledTasks
        '
        Me.lvScheduledTasks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvScheduledTasks.Location = New System.Drawing.Point(8, 103)
        Me.lvScheduledTasks.FullRowSelect = True
        Me.lvScheduledTasks.HideSelection = False
        Me.lvScheduledTasks.UseCompatibleStateImageBehavior = False
        Me.lvScheduledTasks.View = System.Windows.Forms.View.Details
        Me.lvScheduledTasks.Name = "lvScheduledTasks"
        Me.lvScheduledTasks.Size = New System.Drawing.Size(254, 150)
        Me.lvScheduledTasks.TabIndex = 5
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Serial no."
        Me.ColumnHeader1.Width = 80
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "P/E"
        Me.ColumnHeader2.Width = 35
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Next run / status"
        Me.ColumnHeader3.Width = 130
        '
        'tabDevice
        '
        Me.tabDevice.Controls.Add(Me.pageConnection)
        Me.tabDevice.Controls.Add(Me.pageDeviceInfo)
        Me.tabDevice.Controls.Add(Me.pageDownload)
        Me.tabDevice.Controls.Add(Me.pageAlarms)
        Me.tabDevice.Controls.Add(Me.pageCalibration)
        Me.tabDevice.Controls.Add(Me.pageConfiguration)
        Me.tabDevice.Controls.Add(Me.pageAlarmStatus)
        Me.tabDevice.Controls.Add(Me.pageConfigApp)
        Me.tabDevice.Controls.Add(Me.pageHelp)
        Me.tabDevice.Location = New System.Drawing.Point(270, 24)
        Me.tabDevice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabDevice.Name = "tabDevice"
        Me.tabDevice.Size = New System.Drawing.Size(910, 734)
        Me.tabDevice.TabIndex = 3
        '
        'pageConnection
        '
        Me.pageConnection.Controls.Add(Me.Label310)
        Me.pageConnection.Controls.Add(Me.tbConType)
        Me.pageConnection.Controls.Add(Me.Label311)
        Me.pageConnection.Controls.Add(Me.cbTimeout)
        Me.pageConnection.Controls.Add(Me.btnSaveConnectionData)
        Me.pageConnection.Controls.Add(Me.btnConnect)
        Me.pageConnection.Controls.Add(Me.btnAuthenticate)
        Me.pageConnection.Controls.Add(Me.lblConnection)
        Me.pageConnection.Controls.Add(Me.lblConnectMsg)
        Me.pageConnection.Controls.Add(Me.lbDetectDialogList)
        Me.pageConnection.Location = New System.Drawing.Point(4, 22)
        Me.pageConnection.AutoScroll = True
        Me.pageConnection.Padding = New System.Windows.Forms.Padding(3)
        Me.pageConnection.UseVisualStyleBackColor = True
        Me.pageConnection.Name = "pageConnection"
        Me.pageConnection.Size = New System.Drawing.Size(902, 708)
        Me.pageConnection.TabIndex = 0
        Me.pageConnection.Text = "Connection"
        '
        'Label310
        '
        Me.Label310.Location = New System.Drawing.Point(10, 10)
        Me.Label310.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label310.Name = "Label310"
        Me.Label310.Size = New System.Drawing.Size(200, 21)
        Me.Label310.TabIndex = 0
        Me.Label310.Text = "Connection type:"
        '
        'tbConType
        '
        Me.tbConType.Controls.Add(Me.tpConZigBee)
        Me.tbConType.Controls.Add(Me.tpConRS232)
        Me.tbConType.Controls.Add(Me.tpConModem)
        Me.tbConType.Controls.Add(Me.tpConNetwork)
        Me.tbConType.Location = New System.Drawing.Point(10, 37)
        Me.tbConType.Name = "tbConType"
        Me.tbConType.Size = New System.Drawing.Size(440, 150)
        Me.tbConType.TabIndex = 1
        '
        'tpConZigBee
        '
        Me.tpConZigBee.Controls.Add(Me.Label300)
        Me.tpConZigBee.Controls.Add(Me.cbConZigbee)
        Me.tpConZigBee.Controls.Add(Me.Label301)
        Me.tpConZigBee.Controls.Add(Me.txtZigbeeChannel)
        Me.tpConZigBee.Controls.Add(Me.Label302)
        Me.tpConZigBee.Controls.Add(Me.picZigBeeLinkQuality)
        Me.tpConZigBee.Controls.Add(Me.lbZigBeeLinkQuality)
        Me.tpConZigBee.Location = New System.Drawing.Point(4, 22)
        Me.tpConZigBee.AutoScroll = True
        Me.tpConZigBee.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConZigBee.UseVisualStyleBackColor = True
        Me.tpConZigBee.Name = "tpConZigBee"
        Me.tpConZigBee.Size = New System.Drawing.Size(432, 124)
        Me.tpConZigBee.TabIndex = 0
        Me.tpConZigBee.Text = "ZigBee"
        '
        'Label300
        '
        Me.Label300.Location = New System.Drawing.Point(8, 10)
        Me.Label300.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label300.Name = "Label300"
        Me.Label300.Size = New System.Drawing.Size(100, 21)
        Me.Label300.TabIndex = 0
        Me.Label300.Text = "Port:"
        '
        'cbConZigbee
        '
        Me.cbConZigbee.Location = New System.Drawing.Point(114, 10)
        Me.cbConZigbee.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConZigbee.FormattingEnabled = True
        Me.cbConZigbee.Name = "cbConZigbee"
        Me.cbConZigbee.Size = New System.Drawing.Size(200, 21)
        Me.cbConZigbee.TabIndex = 1
        '
        'Label301
        '
        Me.Label301.Location = New System.Drawing.Point(8, 37)
        Me.Label301.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label301.Name = "Label301"
        Me.Label301.Size = New System.Drawing.Size(100, 21)
        Me.Label301.TabIndex = 2
        Me.Label301.Text = "Channel:"
        '
        'txtZigbeeChannel
        '
        Me.txtZigbeeChannel.Location = New System.Drawing.Point(114, 37)
        Me.txtZigbeeChannel.Name = "txtZigbeeChannel"
        Me.txtZigbeeChannel.Size = New System.Drawing.Size(60, 20)
        Me.txtZigbeeChannel.TabIndex = 3
        '
        'Label302
        '
        Me.Label302.Location = New System.Drawing.Point(8, 64)
        Me.Label302.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label302.Name = "Label302"
        Me.Label302.Size = New System.Drawing.Size(100, 21)
        Me.Label302.TabIndex = 4
        Me.Label302.Text = "Link quality:"
        '
        'picZigBeeLinkQuality
        '
        Me.picZigBeeLinkQuality.Location = New System.Drawing.Point(114, 64)
        Me.picZigBeeLinkQuality.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picZigBeeLinkQuality.Name = "picZigBeeLinkQuality"
        Me.picZigBeeLinkQuality.Size = New System.Drawing.Size(120, 18)
        Me.picZigBeeLinkQuality.TabIndex = 5
        '
        'lbZigBeeLinkQuality
        '
        Me.lbZigBeeLinkQuality.Location = New System.Drawing.Point(240, 64)
        Me.lbZigBeeLinkQuality.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbZigBeeLinkQuality.Name = "lbZigBeeLinkQuality"
        Me.lbZigBeeLinkQuality.Size = New System.Drawing.Size(60, 21)
        Me.lbZigBeeLinkQuality.TabIndex = 6
        Me.lbZigBeeLinkQuality.Text = ""
        '
        'tpConRS232
        '
        Me.tpConRS232.Controls.Add(Me.Label303)
        Me.tpConRS232.Controls.Add(Me.cbConSerial)
        Me.tpConRS232.Controls.Add(Me.Label304)
        Me.tpConRS232.Controls.Add(Me.cbBaudRate)
        Me.tpConRS232.Location = New System.Drawing.Point(4, 22)
        Me.tpConRS232.AutoScroll = True
        Me.tpConRS232.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConRS232.UseVisualStyleBackColor = True
        Me.tpConRS232.Name = "tpConRS232"
        Me.tpConRS232.Size = New System.Drawing.Size(432, 124)
        Me.tpConRS232.TabIndex = 1
        Me.tpConRS232.Text = "RS232"
        '
        'Label303
        '
        Me.Label303.Location = New System.Drawing.Point(8, 10)
        Me.Label303.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label303.Name = "Label303"
        Me.Label303.Size = New System.Drawing.Size(100, 21)
        Me.Label303.TabIndex = 0
        Me.Label303.Text = "Port:"
        '
        'cbConSerial
        '
        Me.cbConSerial.Location = New System.Drawing.Point(114, 10)
        Me.cbConSerial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConSerial.FormattingEnabled = True
        Me.cbConSerial.Name = "cbConSerial"
        Me.cbConSerial.Size = New System.Drawing.Size(120, 21)
        Me.cbConSerial.TabIndex = 1
        '
        'Label304
        '
        Me.Label304.Location = New System.Drawing.Point(8, 37)
        Me.Label304.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label304.Name = "Label304"
        Me.Label304.Size = New System.Drawing.Size(100, 21)
        Me.Label304.TabIndex = 2
        Me.Label304.Text = "Baud rate:"
        '
        'cbBaudRate
        '
        Me.cbBaudRate.Items.AddRange(New Object() {"9600", "19200", "38400", "57600", "115200"})
        Me.cbBaudRate.Location = New System.Drawing.Point(114, 37)
        Me.cbBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbBaudRate.FormattingEnabled = True
        Me.cbBaudRate.Name = "cbBaudRate"
        Me.cbBaudRate.Size = New System.Drawing.Size(120, 21)
        Me.cbBaudRate.TabIndex = 3
        '
        'tpConModem
        '
        Me.tpConModem.Controls.Add(Me.Label305)
        Me.tpConModem.Controls.Add(Me.cbConModem)
        Me.tpConModem.Controls.Add(Me.Label306)
        Me.tpConModem.Controls.Add(Me.txtConModemPhone)
        Me.tpConModem.Controls.Add(Me.Label307)
        Me.tpConModem.Controls.Add(Me.txtConModemInitString)
        Me.tpConModem.Location = New System.Drawing.Point(4, 22)
        Me.tpConModem.AutoScroll = True
        Me.tpConModem.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConModem.UseVisualStyleBackColor = True
        Me.tpConModem.Name = "tpConModem"
        Me.tpConModem.Size = New System.Drawing.Size(432, 124)
        Me.tpConModem.TabIndex = 2
        Me.tpConModem.Text = "Modem"
        '
        'Label305
        '
        Me.Label305.Location = New System.Drawing.Point(8, 10)
        Me.Label305.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label305.Name = "Label305"
        Me.Label305.Size = New System.Drawing.Size(100, 21)
        Me.Label305.TabIndex = 0
        Me.Label305.Text = "Port:"
        '
        'cbConModem
        '
        Me.cbConModem.Location = New System.Drawing.Point(114, 10)
        Me.cbConModem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConModem.FormattingEnabled = True
        Me.cbConModem.Name = "cbConModem"
        Me.cbConModem.Size = New System.Drawing.Size(120, 21)
        Me.cbConModem.TabIndex = 1
        '
        'Label306
        '
        Me.Label306.Location = New System.Drawing.Point(8, 37)
        Me.Label306.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label306.Name = "Label306"
        Me.Label306.Size = New System.Drawing.Size(100, 21)
        Me.Label306.TabIndex = 2
        Me.Label306.Text = "Phone number:"
        '
        'txtConModemPhone
        '
        Me.txtConModemPhone.Location = New System.Drawing.Point(114, 37)
        Me.txtConModemPhone.Name = "txtConModemPhone"
        Me.txtConModemPhone.Size = New System.Drawing.Size(200, 20)
        Me.txtConModemPhone.TabIndex = 3
        '
        'Label307
        '
        Me.Label307.Location = New System.Drawing.Point(8, 64)
        Me.Label307.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label307.Name = "Label307"
        Me.Label307.Size = New System.Drawing.Size(100, 21)
        Me.Label307.TabIndex = 4
        Me.Label307.Text = "Init string:"
        '
        'txtConModemInitString
        '
        Me.txtConModemInitString.Location = New System.Drawing.Point(114, 64)
        Me.txtConModemInitString.Name = "txtConModemInitString"
        Me.txtConModemInitString.Size = New System.Drawing.Size(200, 20)
        Me.txtConModemInitString.TabIndex = 5
        '
        'tpConNetwork
        '
        Me.tpConNetwork.Controls.Add(Me.Label308)
        Me.tpConNetwork.Controls.Add(Me.txtConNetworkHost)
        Me.tpConNetwork.Controls.Add(Me.Label309)
        Me.tpConNetwork.Controls.Add(Me.txtConNetworkPort)
        Me.tpConNetwork.Location = New System.Drawing.Point(4, 22)
        Me.tpConNetwork.AutoScroll = True
        Me.tpConNetwork.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConNetwork.UseVisualStyleBackColor = True
        Me.tpConNetwork.Name = "tpConNetwork"
        Me.tpConNetwork.Size = New System.Drawing.Size(432, 124)
        Me.tpConNetwork.TabIndex = 3
        Me.tpConNetwork.Text = "Network"
        '
        'Label308
        '
        Me.Label308.Location = New System.Drawing.Point(8, 10)
        Me.Label308.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label308.Name = "Label308"
        Me.Label308.Size = New System.Drawing.Size(100, 21)
        Me.Label308.TabIndex = 0
        Me.Label308.Text = "Host:"
        '
        'txtConNetworkHost
        '
        Me.txtConNetworkHost.Location = New System.Drawing.Point(114, 10)
        Me.txtConNetworkHost.Name = "txtConNetworkHost"
        Me.txtConNetworkHost.Size = New System.Drawing.Size(200, 20)
        Me.txtConNetworkHost.TabIndex = 1
        '
        'Label309
        '
        Me.Label309.Location = New System.Drawing.Point(8, 37)
        Me.Label309.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label309.Name = "Label309"
        Me.Label309.Size = New System.Drawing.Size(100, 21)
        Me.Label309.TabIndex = 2
        Me.Label309.Text = "Port:"
        '
        'txtConNetworkPort
        '
        Me.txtConNetworkPort.Location = New System.Drawing.Point(114, 37)
        Me.txtConNetworkPort.Name = "txtConNetworkPort"
        Me.txtConNetworkPort.Size = New System.Drawing.Size(80, 20)
        Me.txtConNetworkPort.TabIndex = 3
        '
        'Label311
        '
        Me.Label311.Location = New System.Drawing.Point(10, 193)
        Me.Label311.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label311.Name = "Label311"
        Me.Label311.Size = New System.Drawing.Size(100, 21)
        Me.Label311.TabIndex = 2
        Me.Label311.Text = "Time-out (s):"
        '
        'cbTimeout
        '
        Me.cbTimeout.Items.AddRange(New Object() {"5", "10", "20", "30", "60", "120"})
        Me.cbTimeout.Location = New System.Drawing.Point(116, 193)
        Me.cbTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTimeout.FormattingEnabled = True
        Me.cbTimeout.Name = "cbTimeout"
        Me.cbTimeout.Size = New System.Drawing.Size(80, 21)
        Me.cbTimeout.TabIndex = 3
        '
        'btnSaveConnectionData
        '
        Me.btnSaveConnectionData.Location = New System.Drawing.Point(202, 193)
        Me.btnSaveConnectionData.Visible = False
        Me.btnSaveConnectionData.Name = "btnSaveConnectionData"
        Me.btnSaveConnectionData.Size = New System.Drawing.Size(110, 23)
        Me.btnSaveConnectionData.TabIndex = 4
        Me.btnSaveConnectionData.Text = "Save settings"
        Me.btnSaveConnectionData.UseVisualStyleBackColor = True
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(10, 222)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(120, 30)
        Me.btnConnect.TabIndex = 5
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'btnAuthenticate
        '
        Me.btnAuthenticate.Location = New System.Drawing.Point(136, 222)
        Me.btnAuthenticate.Visible = False
        Me.btnAuthenticate.Name = "btnAuthenticate"
        Me.btnAuthenticate.Size = New System.Drawing.Size(110, 30)
        Me.btnAuthenticate.TabIndex = 6
        Me.btnAuthenticate.Text = "Log in..."
        Me.btnAuthenticate.UseVisualStyleBackColor = True
        '
        'lblConnection
        '
        Me.lblConnection.Location = New System.Drawing.Point(252, 222)
        Me.lblConnection.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConnection.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblConnection.ForeColor = System.Drawing.Color.Silver
        Me.lblConnection.Name = "lblConnection"
        Me.lblConnection.Size = New System.Drawing.Size(160, 30)
        Me.lblConnection.TabIndex = 7
        Me.lblConnection.Text = "Disconnected"
        '
        'lblConnectMsg
        '
        Me.lblConnectMsg.Location = New System.Drawing.Point(10, 258)
        Me.lblConnectMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConnectMsg.Visible = False
        Me.lblConnectMsg.Name = "lblConnectMsg"
        Me.lblConnectMsg.Size = New System.Drawing.Size(440, 21)
        Me.lblConnectMsg.TabIndex = 8
        Me.lblConnectMsg.Text = "Connecting..."
        '
        'lbDetectDialogList
        '
        Me.lbDetectDialogList.Location = New System.Drawing.Point(10, 285)
        Me.lbDetectDialogList.FormattingEnabled = True
        Me.lbDetectDialogList.Visible = False
        Me.lbDetectDialogList.Name = "lbDetectDialogList"
        Me.lbDetectDialogList.Size = New System.Drawing.Size(200, 80)
        Me.lbDetectDialogList.TabIndex = 9
        '
        'pageDeviceInfo
        '
        Me.pageDeviceInfo.Controls.Add(Me.gbDeviceInfoVDS)
        Me.pageDeviceInfo.Controls.Add(Me.gbDeviceLiveReadingsVDS)
        Me.pageDeviceInfo.Controls.Add(Me.gbDeviceFiles)
        Me.pageDeviceInfo.Controls.Add(Me.gbDeviceInfoInline)
        Me.pageDeviceInfo.Controls.Add(Me.gbSiteInfo)
        Me.pageDeviceInfo.Controls.Add(Me.gbSiteInfoMeter)
        Me.pageDeviceInfo.Controls.Add(Me.btnSiteUpdate)
        Me.pageDeviceInfo.Controls.Add(Me.lbNoSiteInfoMessage)
        Me.pageDeviceInfo.Location = New System.Drawing.Point(4, 22)
        Me.pageDeviceInfo.AutoScroll = True
        Me.pageDeviceInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.pageDeviceInfo.UseVisualStyleBackColor = True
        Me.pageDeviceInfo.Name = "pageDeviceInfo"
        Me.pageDeviceInfo.Size = New System.Drawing.Size(902, 708)
        Me.pageDeviceInfo.TabIndex = 1
        Me.pageDeviceInfo.Text = "Device info"
        '
        'gbDeviceInfoVDS
        '
        Me.gbDeviceInfoVDS.Controls.Add(Me.Label312)
        Me.gbDeviceInfoVDS.Controls.Add(Me.lbDevModel)
        Me.gbDeviceInfoVDS.Controls.Add(Me.Label313)
        Me.gbDeviceInfoVDS.Controls.Add(Me.lbDevSerial)
        Me.gbDeviceInfoVDS.Controls.Add(Me.Label314)
        Me.gbDeviceInfoVDS.Controls.Add(Me.lbDeviceVersion)
        Me.gbDeviceInfoVDS.Controls.Add(Me.Label315)
        Me.gbDeviceInfoVDS.Controls.Add(Me.lbDevBuildDate)
        Me.gbDeviceInfoVDS.Controls.Add(Me.Label316)
        Me.gbDeviceInfoVDS.Controls.Add(Me.lbDevBatteryDate)
        Me.gbDeviceInfoVDS.Controls.Add(Me.Label317)
        Me.gbDeviceInfoVDS.Controls.Add(Me.lbDevUser)
        Me.gbDeviceInfoVDS.Controls.Add(Me.Label318)
        Me.gbDeviceInfoVDS.Controls.Add(Me.lbDevPower)
        Me.gbDeviceInfoVDS.Controls.Add(Me.Label319)
        Me.gbDeviceInfoVDS.Controls.Add(Me.lbDevVoltage)
        Me.gbDeviceInfoVDS.Controls.Add(Me.Label320)
        Me.gbDeviceInfoVDS.Controls.Add(Me.lbDevStorage)
        Me.gbDeviceInfoVDS.Controls.Add(Me.Label321)
        Me.gbDeviceInfoVDS.Controls.Add(Me.lbDevRunTime)
        Me.gbDeviceInfoVDS.Controls.Add(Me.Label322)
        Me.gbDeviceInfoVDS.Controls.Add(Me.lbDevTime)
        Me.gbDeviceInfoVDS.Location = New System.Drawing.Point(10, 10)
        Me.gbDeviceInfoVDS.Name = "gbDeviceInfoVDS"
        Me.gbDeviceInfoVDS.Size = New System.Drawing.Size(404, 277)
        Me.gbDeviceInfoVDS.TabIndex = 0
        Me.gbDeviceInfoVDS.Text = "Device"
        '
        'Label312
        '
        Me.Label312.Location = New System.Drawing.Point(8, 20)
        Me.Label312.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label312.Name = "Label312"
        Me.Label312.Size = New System.Drawing.Size(120, 21)
        Me.Label312.TabIndex = 0
        Me.Label312.Text = "Model:"
        '
        'lbDevModel
        '
        Me.lbDevModel.Location = New System.Drawing.Point(134, 20)
        Me.lbDevModel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevModel.Name = "lbDevModel"
        Me.lbDevModel.Size = New System.Drawing.Size(260, 21)
        Me.lbDevModel.TabIndex = 1
        Me.lbDevModel.Text = ""
        '
        'Label313
        '
        Me.Label313.Location = New System.Drawing.Point(8, 43)
        Me.Label313.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label313.Name = "Label313"
        Me.Label313.Size = New System.Drawing.Size(120, 21)
        Me.Label313.TabIndex = 2
        Me.Label313.Text = "Serial number:"
        '
        'lbDevSerial
        '
        Me.lbDevSerial.Location = New System.Drawing.Point(134, 43)
        Me.lbDevSerial.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevSerial.Name = "lbDevSerial"
        Me.lbDevSerial.Size = New System.Drawing.Size(260, 21)
        Me.lbDevSerial.TabIndex = 3
        Me.lbDevSerial.Text = ""
        '
        'Label314
        '
        Me.Label314.Location = New System.Drawing.Point(8, 66)
        Me.Label314.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label314.Name = "Label314"
        Me.Label314.Size = New System.Drawing.Size(120, 21)
        Me.Label314.TabIndex = 4
        Me.Label314.Text = "Firmware version:"
        '
        'lbDeviceVersion
        '
        Me.lbDeviceVersion.Location = New System.Drawing.Point(134, 66)
        Me.lbDeviceVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDeviceVersion.Name = "lbDeviceVersion"
        Me.lbDeviceVersion.Size = New System.Drawing.Size(260, 21)
        Me.lbDeviceVersion.TabIndex = 5
        Me.lbDeviceVersion.Text = ""
        '
        'Label315
        '
        Me.Label315.Location = New System.Drawing.Point(8, 89)
        Me.Label315.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label315.Name = "Label315"
        Me.Label315.Size = New System.Drawing.Size(120, 21)
        Me.Label315.TabIndex = 6
        Me.Label315.Text = "Build date:"
        '
        'lbDevBuildDate
        '
        Me.lbDevBuildDate.Location = New System.Drawing.Point(134, 89)
        Me.lbDevBuildDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevBuildDate.Name = "lbDevBuildDate"
        Me.lbDevBuildDate.Size = New System.Drawing.Size(260, 21)
        Me.lbDevBuildDate.TabIndex = 7
        Me.lbDevBuildDate.Text = ""
        '
        'Label316
        '
        Me.Label316.Location = New System.Drawing.Point(8, 112)
        Me.Label316.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label316.Name = "Label316"
        Me.Label316.Size = New System.Drawing.Size(120, 21)
        Me.Label316.TabIndex = 8
        Me.Label316.Text = "Battery replaced:"
        '
        'lbDevBatteryDate
        '
        Me.lbDevBatteryDate.Location = New System.Drawing.Point(134, 112)
        Me.lbDevBatteryDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevBatteryDate.Name = "lbDevBatteryDate"
        Me.lbDevBatteryDate.Size = New System.Drawing.Size(260, 21)
        Me.lbDevBatteryDate.TabIndex = 9
        Me.lbDevBatteryDate.Text = ""
        '
        'Label317
        '
        Me.Label317.Location = New System.Drawing.Point(8, 135)
        Me.Label317.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label317.Name = "Label317"
        Me.Label317.Size = New System.Drawing.Size(120, 21)
        Me.Label317.TabIndex = 10
        Me.Label317.Text = "User:"
        '
        'lbDevUser
        '
        Me.lbDevUser.Location = New System.Drawing.Point(134, 135)
        Me.lbDevUser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevUser.Name = "lbDevUser"
        Me.lbDevUser.Size = New System.Drawing.Size(260, 21)
        Me.lbDevUser.TabIndex = 11
        Me.lbDevUser.Text = ""
        '
        'Label318
        '
        Me.Label318.Location = New System.Drawing.Point(8, 158)
        Me.Label318.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label318.Name = "Label318"
        Me.Label318.Size = New System.Drawing.Size(120, 21)
        Me.Label318.TabIndex = 12
        Me.Label318.Text = "Power:"
        '
        'lbDevPower
        '
        Me.lbDevPower.Location = New System.Drawing.Point(134, 158)
        Me.lbDevPower.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevPower.Name = "lbDevPower"
        Me.lbDevPower.Size = New System.Drawing.Size(260, 21)
        Me.lbDevPower.TabIndex = 13
        Me.lbDevPower.Text = ""
        '
        'Label319
        '
        Me.Label319.Location = New System.Drawing.Point(8, 181)
        Me.Label319.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label319.Name = "Label319"
        Me.Label319.Size = New System.Drawing.Size(120, 21)
        Me.Label319.TabIndex = 14
        Me.Label319.Text = "Voltage:"
        '
        'lbDevVoltage
        '
        Me.lbDevVoltage.Location = New System.Drawing.Point(134, 181)
        Me.lbDevVoltage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevVoltage.Name = "lbDevVoltage"
        Me.lbDevVoltage.Size = New System.Drawing.Size(260, 21)
        Me.lbDevVoltage.TabIndex = 15
        Me.lbDevVoltage.Text = ""
        '
        'Label320
        '
        Me.Label320.Location = New System.Drawing.Point(8, 204)
        Me.Label320.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label320.Name = "Label320"
        Me.Label320.Size = New System.Drawing.Size(120, 21)
        Me.Label320.TabIndex = 16
        Me.Label320.Text = "Storage:"
        '
        'lbDevStorage
        '
        Me.lbDevStorage.Location = New System.Drawing.Point(134, 204)
        Me.lbDevStorage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevStorage.Name = "lbDevStorage"
        Me.lbDevStorage.Size = New System.Drawing.Size(260, 21)
        Me.lbDevStorage.TabIndex = 17
        Me.lbDevStorage.Text = ""
        '
        'Label321
        '
        Me.Label321.Location = New System.Drawing.Point(8, 227)
        Me.Label321.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label321.Name = "Label321"
        Me.Label321.Size = New System.Drawing.Size(120, 21)
        Me.Label321.TabIndex = 18
        Me.Label321.Text = "Run time:"
        '
        'lbDevRunTime
        '
        Me.lbDevRunTime.Location = New System.Drawing.Point(134, 227)
        Me.lbDevRunTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevRunTime.Name = "lbDevRunTime"
        Me.lbDevRunTime.Size = New System.Drawing.Size(260, 21)
        Me.lbDevRunTime.TabIndex = 19
        Me.lbDevRunTime.Text = ""
        '
        'Label322
        '
        Me.Label322.Location = New System.Drawing.Point(8, 250)
        Me.Label322.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label322.Name = "Label322"
        Me.Label322.Size = New System.Drawing.Size(120, 21)
        Me.Label322.TabIndex = 20
        Me.Label322.Text = "Device time:"
        '
        'lbDevTime
        '
        Me.lbDevTime.Location = New System.Drawing.Point(134, 250)
        Me.lbDevTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevTime.Name = "lbDevTime"
        Me.lbDevTime.Size = New System.Drawing.Size(260, 21)
        Me.lbDevTime.TabIndex = 21
        Me.lbDevTime.Text = ""
        '
        'gbDeviceLiveReadingsVDS
        '
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbUncorrVolTitle)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbDevUncorrected)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbCorrVolTitle)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbDevCorrected)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbGasPressTitle)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbDevPressure)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbAuxPressTitle)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbDevPressureAux)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbGasTempTitle)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbDevTemperature)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbCaseTempTitle)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbCaseTemperature)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbPCFTitle)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.lbDevPCF)
        Me.gbDeviceLiveReadingsVDS.Controls.Add(Me.btnRefreshStatus)
        Me.gbDeviceLiveReadingsVDS.Location = New System.Drawing.Point(420, 10)
        Me.gbDeviceLiveReadingsVDS.Name = "gbDeviceLiveReadingsVDS"
        Me.gbDeviceLiveReadingsVDS.Size = New System.Drawing.Size(344, 214)
        Me.gbDeviceLiveReadingsVDS.TabIndex = 1
        Me.gbDeviceLiveReadingsVDS.Text = "Live readings"
        '
        'lbUncorrVolTitle
        '
        Me.lbUncorrVolTitle.Location = New System.Drawing.Point(8, 20)
        Me.lbUncorrVolTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbUncorrVolTitle.Name = "lbUncorrVolTitle"
        Me.lbUncorrVolTitle.Size = New System.Drawing.Size(120, 21)
        Me.lbUncorrVolTitle.TabIndex = 0
        Me.lbUncorrVolTitle.Text = "Uncorrected volume:"
        '
        'lbDevUncorrected
        '
        Me.lbDevUncorrected.Location = New System.Drawing.Point(134, 20)
        Me.lbDevUncorrected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevUncorrected.Name = "lbDevUncorrected"
        Me.lbDevUncorrected.Size = New System.Drawing.Size(200, 21)
        Me.lbDevUncorrected.TabIndex = 1
        Me.lbDevUncorrected.Text = ""
        '
        'lbCorrVolTitle
        '
        Me.lbCorrVolTitle.Location = New System.Drawing.Point(8, 43)
        Me.lbCorrVolTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbCorrVolTitle.Name = "lbCorrVolTitle"
        Me.lbCorrVolTitle.Size = New System.Drawing.Size(120, 21)
        Me.lbCorrVolTitle.TabIndex = 2
        Me.lbCorrVolTitle.Text = "Corrected volume:"
        '
        'lbDevCorrected
        '
        Me.lbDevCorrected.Location = New System.Drawing.Point(134, 43)
        Me.lbDevCorrected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevCorrected.Name = "lbDevCorrected"
        Me.lbDevCorrected.Size = New System.Drawing.Size(200, 21)
        Me.lbDevCorrected.TabIndex = 3
        Me.lbDevCorrected.Text = ""
        '
        'lbGasPressTitle
        '
        Me.lbGasPressTitle.Location = New System.Drawing.Point(8, 66)
        Me.lbGasPressTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbGasPressTitle.Name = "lbGasPressTitle"
        Me.lbGasPressTitle.Size = New System.Drawing.Size(120, 21)
        Me.lbGasPressTitle.TabIndex = 4
        Me.lbGasPressTitle.Text = "Gas pressure:"
        '
        'lbDevPressure
        '
        Me.lbDevPressure.Location = New System.Drawing.Point(134, 66)
        Me.lbDevPressure.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevPressure.Name = "lbDevPressure"
        Me.lbDevPressure.Size = New System.Drawing.Size(200, 21)
        Me.lbDevPressure.TabIndex = 5
        Me.lbDevPressure.Text = ""
        '
        'lbAuxPressTitle
        '
        Me.lbAuxPressTitle.Location = New System.Drawing.Point(8, 89)
        Me.lbAuxPressTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbAuxPressTitle.Name = "lbAuxPressTitle"
        Me.lbAuxPressTitle.Size = New System.Drawing.Size(120, 21)
        Me.lbAuxPressTitle.TabIndex = 6
        Me.lbAuxPressTitle.Text = "Aux pressure:"
        '
        'lbDevPressureAux
        '
        Me.lbDevPressureAux.Location = New System.Drawing.Point(134, 89)
        Me.lbDevPressureAux.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevPressureAux.Name = "lbDevPressureAux"
        Me.lbDevPressureAux.Size = New System.Drawing.Size(200, 21)
        Me.lbDevPressureAux.TabIndex = 7
        Me.lbDevPressureAux.Text = ""
        '
        'lbGasTempTitle
        '
        Me.lbGasTempTitle.Location = New System.Drawing.Point(8, 112)
        Me.lbGasTempTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbGasTempTitle.Name = "lbGasTempTitle"
        Me.lbGasTempTitle.Size = New System.Drawing.Size(120, 21)
        Me.lbGasTempTitle.TabIndex = 8
        Me.lbGasTempTitle.Text = "Gas temperature:"
        '
        'lbDevTemperature
        '
        Me.lbDevTemperature.Location = New System.Drawing.Point(134, 112)
        Me.lbDevTemperature.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevTemperature.Name = "lbDevTemperature"
        Me.lbDevTemperature.Size = New System.Drawing.Size(200, 21)
        Me.lbDevTemperature.TabIndex = 9
        Me.lbDevTemperature.Text = ""
        '
        'lbCaseTempTitle
        '
        Me.lbCaseTempTitle.Location = New System.Drawing.Point(8, 135)
        Me.lbCaseTempTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbCaseTempTitle.Name = "lbCaseTempTitle"
        Me.lbCaseTempTitle.Size = New System.Drawing.Size(120, 21)
        Me.lbCaseTempTitle.TabIndex = 10
        Me.lbCaseTempTitle.Text = "Case temperature:"
        '
        'lbCaseTemperature
        '
        Me.lbCaseTemperature.Location = New System.Drawing.Point(134, 135)
        Me.lbCaseTemperature.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbCaseTemperature.Name = "lbCaseTemperature"
        Me.lbCaseTemperature.Size = New System.Drawing.Size(200, 21)
        Me.lbCaseTemperature.TabIndex = 11
        Me.lbCaseTemperature.Text = ""
        '
        'lbPCFTitle
        '
        Me.lbPCFTitle.Location = New System.Drawing.Point(8, 158)
        Me.lbPCFTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbPCFTitle.Name = "lbPCFTitle"
        Me.lbPCFTitle.Size = New System.Drawing.Size(120, 21)
        Me.lbPCFTitle.TabIndex = 12
        Me.lbPCFTitle.Text = "PCF:"
        '
        'lbDevPCF
        '
        Me.lbDevPCF.Location = New System.Drawing.Point(134, 158)
        Me.lbDevPCF.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDevPCF.Name = "lbDevPCF"
        Me.lbDevPCF.Size = New System.Drawing.Size(200, 21)
        Me.lbDevPCF.TabIndex = 13
        Me.lbDevPCF.Text = ""
        '
        'btnRefreshStatus
        '
        Me.btnRefreshStatus.Location = New System.Drawing.Point(8, 181)
        Me.btnRefreshStatus.Name = "btnRefreshStatus"
        Me.btnRefreshStatus.Size = New System.Drawing.Size(100, 23)
        Me.btnRefreshStatus.TabIndex = 14
        Me.btnRefreshStatus.Text = "Refresh"
        Me.btnRefreshStatus.UseVisualStyleBackColor = True
        '
        'gbDeviceFiles
        '
        Me.gbDeviceFiles.Controls.Add(Me.Label323)
        Me.gbDeviceFiles.Controls.Add(Me.txtPathDeviceNode)
        Me.gbDeviceFiles.Location = New System.Drawing.Point(10, 293)
        Me.gbDeviceFiles.Name = "gbDeviceFiles"
        Me.gbDeviceFiles.Size = New System.Drawing.Size(764, 51)
        Me.gbDeviceFiles.TabIndex = 2
        Me.gbDeviceFiles.Text = "Device files"
        '
        'Label323
        '
        Me.Label323.Location = New System.Drawing.Point(8, 20)
        Me.Label323.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label323.Name = "Label323"
        Me.Label323.Size = New System.Drawing.Size(60, 21)
        Me.Label323.TabIndex = 0
        Me.Label323.Text = "Folder:"
        '
        'txtPathDeviceNode
        '
        Me.txtPathDeviceNode.Location = New System.Drawing.Point(74, 20)
        Me.txtPathDeviceNode.ReadOnly = True
        Me.txtPathDeviceNode.Name = "txtPathDeviceNode"
        Me.txtPathDeviceNode.Size = New System.Drawing.Size(680, 20)
        Me.txtPathDeviceNode.TabIndex = 1
        '
        'gbDeviceInfoInline
        '
        Me.gbDeviceInfoInline.Controls.Add(Me.lvDeviceInfoInline)
        Me.gbDeviceInfoInline.Location = New System.Drawing.Point(10, 10)
        Me.gbDeviceInfoInline.Visible = False
        Me.gbDeviceInfoInline.Name = "gbDeviceInfoInline"
        Me.gbDeviceInfoInline.Size = New System.Drawing.Size(406, 200)
        Me.gbDeviceInfoInline.TabIndex = 3
        Me.gbDeviceInfoInline.Text = "Device"
        '
        'lvDeviceInfoInline
        '
        Me.lvDeviceInfoInline.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6})
        Me.lvDeviceInfoInline.Location = New System.Drawing.Point(8, 20)
        Me.lvDeviceInfoInline.FullRowSelect = True
        Me.lvDeviceInfoInline.HideSelection = False
        Me.lvDeviceInfoInline.UseCompatibleStateImageBehavior = False
        Me.lvDeviceInfoInline.View = System.Windows.Forms.View.Details
        Me.lvDeviceInfoInline.Name = "lvDeviceInfoInline"
        Me.lvDeviceInfoInline.Size = New System.Drawing.Size(388, 170)
        Me.lvDeviceInfoInline.TabIndex = 0
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Name"
        Me.ColumnHeader4.Width = 180
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Value"
        Me.ColumnHeader5.Width = 180
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Unit"
        Me.ColumnHeader6.Width = 60
        '
        'gbSiteInfo
        '
        Me.gbSiteInfo.Controls.Add(Me.Label324)
        Me.gbSiteInfo.Controls.Add(Me.txtSiteName)
        Me.gbSiteInfo.Controls.Add(Me.lbMarkerSiteName)
        Me.gbSiteInfo.Controls.Add(Me.Label325)
        Me.gbSiteInfo.Controls.Add(Me.txtSiteStreet)
        Me.gbSiteInfo.Controls.Add(Me.lbMarkerStreet)
        Me.gbSiteInfo.Controls.Add(Me.Label326)
        Me.gbSiteInfo.Controls.Add(Me.txtSiteCity)
        Me.gbSiteInfo.Controls.Add(Me.lbMarkerCity)
        Me.gbSiteInfo.Controls.Add(Me.Label327)
        Me.gbSiteInfo.Controls.Add(Me.txtSiteState)
        Me.gbSiteInfo.Controls.Add(Me.Label328)
        Me.gbSiteInfo.Controls.Add(Me.txtSiteCountry)
        Me.gbSiteInfo.Controls.Add(Me.Label329)
        Me.gbSiteInfo.Controls.Add(Me.txtSiteCode)
        Me.gbSiteInfo.Controls.Add(Me.Label330)
        Me.gbSiteInfo.Controls.Add(Me.txtSiteClient)
        Me.gbSiteInfo.Controls.Add(Me.Label331)
        Me.gbSiteInfo.Controls.Add(Me.txtSiteLatitude)
        Me.gbSiteInfo.Controls.Add(Me.Label332)
        Me.gbSiteInfo.Controls.Add(Me.txtSiteLongitude)
        Me.gbSiteInfo.Controls.Add(Me.Label333)
        Me.gbSiteInfo.Controls.Add(Me.dateSiteInstall)
        Me.gbSiteInfo.Controls.Add(Me.lbMarkerLegend)
        Me.gbSiteInfo.Controls.Add(Me.lbMarkerText)
        Me.gbSiteInfo.Location = New System.Drawing.Point(10, 350)
        Me.gbSiteInfo.Name = "gbSiteInfo"
        Me.gbSiteInfo.Size = New System.Drawing.Size(344, 303)
        Me.gbSiteInfo.TabIndex = 4
        Me.gbSiteInfo.Text = "Site"
        '
        'Label324
        '
        Me.Label324.Location = New System.Drawing.Point(8, 20)
        Me.Label324.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label324.Name = "Label324"
        Me.Label324.Size = New System.Drawing.Size(100, 21)
        Me.Label324.TabIndex = 0
        Me.Label324.Text = "Site name:"
        '
        'txtSiteName
        '
        Me.txtSiteName.Location = New System.Drawing.Point(114, 20)
        Me.txtSiteName.ReadOnly = True
        Me.txtSiteName.Name = "txtSiteName"
        Me.txtSiteName.Size = New System.Drawing.Size(200, 20)
        Me.txtSiteName.TabIndex = 1
        '
        'lbMarkerSiteName
        '
        Me.lbMarkerSiteName.Location = New System.Drawing.Point(320, 20)
        Me.lbMarkerSiteName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMarkerSiteName.Name = "lbMarkerSiteName"
        Me.lbMarkerSiteName.Size = New System.Drawing.Size(14, 21)
        Me.lbMarkerSiteName.TabIndex = 2
        Me.lbMarkerSiteName.Text = "*"
        '
        'Label325
        '
        Me.Label325.Location = New System.Drawing.Point(8, 45)
        Me.Label325.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label325.Name = "Label325"
        Me.Label325.Size = New System.Drawing.Size(100, 21)
        Me.Label325.TabIndex = 3
        Me.Label325.Text = "Street:"
        '
        'txtSiteStreet
        '
        Me.txtSiteStreet.Location = New System.Drawing.Point(114, 45)
        Me.txtSiteStreet.ReadOnly = True
        Me.txtSiteStreet.Name = "txtSiteStreet"
        Me.txtSiteStreet.Size = New System.Drawing.Size(200, 20)
        Me.txtSiteStreet.TabIndex = 4
        '
        'lbMarkerStreet
        '
        Me.lbMarkerStreet.Location = New System.Drawing.Point(320, 45)
        Me.lbMarkerStreet.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMarkerStreet.Name = "lbMarkerStreet"
        Me.lbMarkerStreet.Size = New System.Drawing.Size(14, 21)
        Me.lbMarkerStreet.TabIndex = 5
        Me.lbMarkerStreet.Text = "*"
        '
        'Label326
        '
        Me.Label326.Location = New System.Drawing.Point(8, 70)
        Me.Label326.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label326.Name = "Label326"
        Me.Label326.Size = New System.Drawing.Size(100, 21)
        Me.Label326.TabIndex = 6
        Me.Label326.Text = "City:"
        '
        'txtSiteCity
        '
        Me.txtSiteCity.Location = New System.Drawing.Point(114, 70)
        Me.txtSiteCity.ReadOnly = True
        Me.txtSiteCity.Name = "txtSiteCity"
        Me.txtSiteCity.Size = New System.Drawing.Size(200, 20)
        Me.txtSiteCity.TabIndex = 7
        '
        'lbMarkerCity
        '
        Me.lbMarkerCity.Location = New System.Drawing.Point(320, 70)
        Me.lbMarkerCity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMarkerCity.Name = "lbMarkerCity"
        Me.lbMarkerCity.Size = New System.Drawing.Size(14, 21)
        Me.lbMarkerCity.TabIndex = 8
        Me.lbMarkerCity.Text = "*"
        '
        'Label327
        '
        Me.Label327.Location = New System.Drawing.Point(8, 95)
        Me.Label327.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label327.Name = "Label327"
        Me.Label327.Size = New System.Drawing.Size(100, 21)
        Me.Label327.TabIndex = 9
        Me.Label327.Text = "State:"
        '
        'txtSiteState
        '
        Me.txtSiteState.Location = New System.Drawing.Point(114, 95)
        Me.txtSiteState.ReadOnly = True
        Me.txtSiteState.Name = "txtSiteState"
        Me.txtSiteState.Size = New System.Drawing.Size(200, 20)
        Me.txtSiteState.TabIndex = 10
        '
        'Label328
        '
        Me.Label328.Location = New System.Drawing.Point(8, 120)
        Me.Label328.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label328.Name = "Label328"
        Me.Label328.Size = New System.Drawing.Size(100, 21)
        Me.Label328.TabIndex = 11
        Me.Label328.Text = "Country:"
        '
        'txtSiteCountry
        '
        Me.txtSiteCountry.Location = New System.Drawing.Point(114, 120)
        Me.txtSiteCountry.ReadOnly = True
        Me.txtSiteCountry.Name = "txtSiteCountry"
        Me.txtSiteCountry.Size = New System.Drawing.Size(200, 20)
        Me.txtSiteCountry.TabIndex = 12
        '
        'Label329
        '
        Me.Label329.Location = New System.Drawing.Point(8, 145)
        Me.Label329.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label329.Name = "Label329"
        Me.Label329.Size = New System.Drawing.Size(100, 21)
        Me.Label329.TabIndex = 13
        Me.Label329.Text = "Site code:"
        '
        'txtSiteCode
        '
        Me.txtSiteCode.Location = New System.Drawing.Point(114, 145)
        Me.txtSiteCode.ReadOnly = True
        Me.txtSiteCode.Name = "txtSiteCode"
        Me.txtSiteCode.Size = New System.Drawing.Size(200, 20)
        Me.txtSiteCode.TabIndex = 14
        '
        'Label330
        '
        Me.Label330.Location = New System.Drawing.Point(8, 170)
        Me.Label330.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label330.Name = "Label330"
        Me.Label330.Size = New System.Drawing.Size(100, 21)
        Me.Label330.TabIndex = 15
        Me.Label330.Text = "Client:"
        '
        'txtSiteClient
        '
        Me.txtSiteClient.Location = New System.Drawing.Point(114, 170)
        Me.txtSiteClient.ReadOnly = True
        Me.txtSiteClient.Name = "txtSiteClient"
        Me.txtSiteClient.Size = New System.Drawing.Size(200, 20)
        Me.txtSiteClient.TabIndex = 16
        '
        'Label331
        '
        Me.Label331.Location = New System.Drawing.Point(8, 195)
        Me.Label331.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label331.Name = "Label331"
        Me.Label331.Size = New System.Drawing.Size(100, 21)
        Me.Label331.TabIndex = 17
        Me.Label331.Text = "Latitude:"
        '
        'txtSiteLatitude
        '
        Me.txtSiteLatitude.Location = New System.Drawing.Point(114, 195)
        Me.txtSiteLatitude.ReadOnly = True
        Me.txtSiteLatitude.Name = "txtSiteLatitude"
        Me.txtSiteLatitude.Size = New System.Drawing.Size(200, 20)
        Me.txtSiteLatitude.TabIndex = 18
        '
        'Label332
        '
        Me.Label332.Location = New System.Drawing.Point(8, 220)
        Me.Label332.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label332.Name = "Label332"
        Me.Label332.Size = New System.Drawing.Size(100, 21)
        Me.Label332.TabIndex = 19
        Me.Label332.Text = "Longitude:"
        '
        'txtSiteLongitude
        '
        Me.txtSiteLongitude.Location = New System.Drawing.Point(114, 220)
        Me.txtSiteLongitude.ReadOnly = True
        Me.txtSiteLongitude.Name = "txtSiteLongitude"
        Me.txtSiteLongitude.Size = New System.Drawing.Size(200, 20)
        Me.txtSiteLongitude.TabIndex = 20
        '
        'Label333
        '
        Me.Label333.Location = New System.Drawing.Point(8, 245)
        Me.Label333.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label333.Name = "Label333"
        Me.Label333.Size = New System.Drawing.Size(100, 21)
        Me.Label333.TabIndex = 21
        Me.Label333.Text = "Installed:"
        '
        'dateSiteInstall
        '
        Me.dateSiteInstall.Location = New System.Drawing.Point(114, 245)
        Me.dateSiteInstall.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dateSiteInstall.Name = "dateSiteInstall"
        Me.dateSiteInstall.Size = New System.Drawing.Size(110, 20)
        Me.dateSiteInstall.TabIndex = 22
        '
        'lbMarkerLegend
        '
        Me.lbMarkerLegend.Location = New System.Drawing.Point(8, 272)
        Me.lbMarkerLegend.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMarkerLegend.Name = "lbMarkerLegend"
        Me.lbMarkerLegend.Size = New System.Drawing.Size(14, 21)
        Me.lbMarkerLegend.TabIndex = 23
        Me.lbMarkerLegend.Text = "*"
        '
        'lbMarkerText
        '
        Me.lbMarkerText.Location = New System.Drawing.Point(28, 272)
        Me.lbMarkerText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMarkerText.Name = "lbMarkerText"
        Me.lbMarkerText.Size = New System.Drawing.Size(200, 21)
        Me.lbMarkerText.TabIndex = 24
        Me.lbMarkerText.Text = "stored on the device"
        '
        'gbSiteInfoMeter
        '
        Me.gbSiteInfoMeter.Controls.Add(Me.Label334)
        Me.gbSiteInfoMeter.Controls.Add(Me.txtSiteMeterNumber)
        Me.gbSiteInfoMeter.Controls.Add(Me.Label335)
        Me.gbSiteInfoMeter.Controls.Add(Me.txtSiteMeterType)
        Me.gbSiteInfoMeter.Controls.Add(Me.Label336)
        Me.gbSiteInfoMeter.Controls.Add(Me.txtSiteMeterPulses)
        Me.gbSiteInfoMeter.Controls.Add(Me.Label337)
        Me.gbSiteInfoMeter.Controls.Add(Me.txtSiteIndexType)
        Me.gbSiteInfoMeter.Controls.Add(Me.Label338)
        Me.gbSiteInfoMeter.Controls.Add(Me.txtSiteInlineSerial)
        Me.gbSiteInfoMeter.Controls.Add(Me.Label339)
        Me.gbSiteInfoMeter.Controls.Add(Me.cbSiteTelemetry)
        Me.gbSiteInfoMeter.Location = New System.Drawing.Point(360, 350)
        Me.gbSiteInfoMeter.Name = "gbSiteInfoMeter"
        Me.gbSiteInfoMeter.Size = New System.Drawing.Size(284, 176)
        Me.gbSiteInfoMeter.TabIndex = 5
        Me.gbSiteInfoMeter.Text = "Meter"
        '
        'Label334
        '
        Me.Label334.Location = New System.Drawing.Point(8, 20)
        Me.Label334.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label334.Name = "Label334"
        Me.Label334.Size = New System.Drawing.Size(100, 21)
        Me.Label334.TabIndex = 0
        Me.Label334.Text = "Meter number:"
        '
        'txtSiteMeterNumber
        '
        Me.txtSiteMeterNumber.Location = New System.Drawing.Point(114, 20)
        Me.txtSiteMeterNumber.ReadOnly = True
        Me.txtSiteMeterNumber.Name = "txtSiteMeterNumber"
        Me.txtSiteMeterNumber.Size = New System.Drawing.Size(160, 20)
        Me.txtSiteMeterNumber.TabIndex = 1
        '
        'Label335
        '
        Me.Label335.Location = New System.Drawing.Point(8, 45)
        Me.Label335.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label335.Name = "Label335"
        Me.Label335.Size = New System.Drawing.Size(100, 21)
        Me.Label335.TabIndex = 2
        Me.Label335.Text = "Meter type:"
        '
        'txtSiteMeterType
        '
        Me.txtSiteMeterType.Location = New System.Drawing.Point(114, 45)
        Me.txtSiteMeterType.ReadOnly = True
        Me.txtSiteMeterType.Name = "txtSiteMeterType"
        Me.txtSiteMeterType.Size = New System.Drawing.Size(160, 20)
        Me.txtSiteMeterType.TabIndex = 3
        '
        'Label336
        '
        Me.Label336.Location = New System.Drawing.Point(8, 70)
        Me.Label336.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label336.Name = "Label336"
        Me.Label336.Size = New System.Drawing.Size(100, 21)
        Me.Label336.TabIndex = 4
        Me.Label336.Text = "Pulses per rev.:"
        '
        'txtSiteMeterPulses
        '
        Me.txtSiteMeterPulses.Location = New System.Drawing.Point(114, 70)
        Me.txtSiteMeterPulses.ReadOnly = True
        Me.txtSiteMeterPulses.Name = "txtSiteMeterPulses"
        Me.txtSiteMeterPulses.Size = New System.Drawing.Size(160, 20)
        Me.txtSiteMeterPulses.TabIndex = 5
        '
        'Label337
        '
        Me.Label337.Location = New System.Drawing.Point(8, 95)
        Me.Label337.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label337.Name = "Label337"
        Me.Label337.Size = New System.Drawing.Size(100, 21)
        Me.Label337.TabIndex = 6
        Me.Label337.Text = "Index type:"
        '
        'txtSiteIndexType
        '
        Me.txtSiteIndexType.Location = New System.Drawing.Point(114, 95)
        Me.txtSiteIndexType.ReadOnly = True
        Me.txtSiteIndexType.Name = "txtSiteIndexType"
        Me.txtSiteIndexType.Size = New System.Drawing.Size(160, 20)
        Me.txtSiteIndexType.TabIndex = 7
        '
        'Label338
        '
        Me.Label338.Location = New System.Drawing.Point(8, 120)
        Me.Label338.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label338.Name = "Label338"
        Me.Label338.Size = New System.Drawing.Size(100, 21)
        Me.Label338.TabIndex = 8
        Me.Label338.Text = "Inline serial:"
        '
        'txtSiteInlineSerial
        '
        Me.txtSiteInlineSerial.Location = New System.Drawing.Point(114, 120)
        Me.txtSiteInlineSerial.ReadOnly = True
        Me.txtSiteInlineSerial.Name = "txtSiteInlineSerial"
        Me.txtSiteInlineSerial.Size = New System.Drawing.Size(160, 20)
        Me.txtSiteInlineSerial.TabIndex = 9
        '
        'Label339
        '
        Me.Label339.Location = New System.Drawing.Point(8, 145)
        Me.Label339.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label339.Name = "Label339"
        Me.Label339.Size = New System.Drawing.Size(100, 21)
        Me.Label339.TabIndex = 10
        Me.Label339.Text = "Telemetry:"
        '
        'cbSiteTelemetry
        '
        Me.cbSiteTelemetry.Items.AddRange(New Object() {"YES", "NO"})
        Me.cbSiteTelemetry.Location = New System.Drawing.Point(114, 145)
        Me.cbSiteTelemetry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSiteTelemetry.FormattingEnabled = True
        Me.cbSiteTelemetry.Name = "cbSiteTelemetry"
        Me.cbSiteTelemetry.Size = New System.Drawing.Size(80, 21)
        Me.cbSiteTelemetry.TabIndex = 11
        '
        'btnSiteUpdate
        '
        Me.btnSiteUpdate.Location = New System.Drawing.Point(10, 659)
        Me.btnSiteUpdate.Name = "btnSiteUpdate"
        Me.btnSiteUpdate.Size = New System.Drawing.Size(130, 23)
        Me.btnSiteUpdate.TabIndex = 6
        Me.btnSiteUpdate.Text = "Update site info"
        Me.btnSiteUpdate.UseVisualStyleBackColor = True
        '
        'lbNoSiteInfoMessage
        '
        Me.lbNoSiteInfoMessage.Location = New System.Drawing.Point(146, 659)
        Me.lbNoSiteInfoMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbNoSiteInfoMessage.ForeColor = System.Drawing.Color.Red
        Me.lbNoSiteInfoMessage.Visible = False
        Me.lbNoSiteInfoMessage.Name = "lbNoSiteInfoMessage"
        Me.lbNoSiteInfoMessage.Size = New System.Drawing.Size(300, 21)
        Me.lbNoSiteInfoMessage.TabIndex = 7
        Me.lbNoSiteInfoMessage.Text = "No site information is stored on the device."
        '
        'pageDownload
        '
        Me.pageDownload.Controls.Add(Me.tabDownloadContext)
        Me.pageDownload.Controls.Add(Me.btnDisconnectDownload)
        Me.pageDownload.Controls.Add(Me.lbDownloadResult)
        Me.pageDownload.Location = New System.Drawing.Point(4, 22)
        Me.pageDownload.AutoScroll = True
        Me.pageDownload.Padding = New System.Windows.Forms.Padding(3)
        Me.pageDownload.UseVisualStyleBackColor = True
        Me.pageDownload.Name = "pageDownload"
        Me.pageDownload.Size = New System.Drawing.Size(902, 708)
        Me.pageDownload.TabIndex = 2
        Me.pageDownload.Text = "Download"
        '
        'tabDownloadContext
        '
        Me.tabDownloadContext.Controls.Add(Me.tpDownAll)
        Me.tabDownloadContext.Controls.Add(Me.tpDownProfile)
        Me.tabDownloadContext.Controls.Add(Me.tpDownEventLog)
        Me.tabDownloadContext.Location = New System.Drawing.Point(10, 10)
        Me.tabDownloadContext.Name = "tabDownloadContext"
        Me.tabDownloadContext.Size = New System.Drawing.Size(640, 230)
        Me.tabDownloadContext.TabIndex = 0
        '
        'tpDownAll
        '
        Me.tpDownAll.Controls.Add(Me.lbDownloadAllMessage)
        Me.tpDownAll.Controls.Add(Me.chkDownAlarmsClearAll)
        Me.tpDownAll.Controls.Add(Me.btnDownAllDownload)
        Me.tpDownAll.Location = New System.Drawing.Point(4, 22)
        Me.tpDownAll.AutoScroll = True
        Me.tpDownAll.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDownAll.UseVisualStyleBackColor = True
        Me.tpDownAll.Name = "tpDownAll"
        Me.tpDownAll.Size = New System.Drawing.Size(632, 204)
        Me.tpDownAll.TabIndex = 0
        Me.tpDownAll.Text = "Download all"
        '
        'lbDownloadAllMessage
        '
        Me.lbDownloadAllMessage.Location = New System.Drawing.Point(8, 10)
        Me.lbDownloadAllMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDownloadAllMessage.Name = "lbDownloadAllMessage"
        Me.lbDownloadAllMessage.Size = New System.Drawing.Size(600, 50)
        Me.lbDownloadAllMessage.TabIndex = 0
        Me.lbDownloadAllMessage.Text = "Downloads the profile data, the event log and the alarms."
        '
        'chkDownAlarmsClearAll
        '
        Me.chkDownAlarmsClearAll.Location = New System.Drawing.Point(8, 66)
        Me.chkDownAlarmsClearAll.Name = "chkDownAlarmsClearAll"
        Me.chkDownAlarmsClearAll.Size = New System.Drawing.Size(220, 21)
        Me.chkDownAlarmsClearAll.TabIndex = 1
        Me.chkDownAlarmsClearAll.Text = "Clear alarms after download"
        Me.chkDownAlarmsClearAll.UseVisualStyleBackColor = True
        '
        'btnDownAllDownload
        '
        Me.btnDownAllDownload.Location = New System.Drawing.Point(8, 93)
        Me.btnDownAllDownload.Name = "btnDownAllDownload"
        Me.btnDownAllDownload.Size = New System.Drawing.Size(130, 23)
        Me.btnDownAllDownload.TabIndex = 2
        Me.btnDownAllDownload.Text = "Download all"
        Me.btnDownAllDownload.UseVisualStyleBackColor = True
        '
        'tpDownProfile
        '
        Me.tpDownProfile.Controls.Add(Me.Label340)
        Me.tpDownProfile.Controls.Add(Me.txtDowProfDays)
        Me.tpDownProfile.Controls.Add(Me.Label341)
        Me.tpDownProfile.Controls.Add(Me.dateDownProfSince)
        Me.tpDownProfile.Controls.Add(Me.Label342)
        Me.tpDownProfile.Controls.Add(Me.cbProfileInterval)
        Me.tpDownProfile.Controls.Add(Me.Label343)
        Me.tpDownProfile.Controls.Add(Me.lbProfileInterval)
        Me.tpDownProfile.Controls.Add(Me.btnDownProfDownload)
        Me.tpDownProfile.Controls.Add(Me.btnDownProfClearAll)
        Me.tpDownProfile.Location = New System.Drawing.Point(4, 22)
        Me.tpDownProfile.AutoScroll = True
        Me.tpDownProfile.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDownProfile.UseVisualStyleBackColor = True
        Me.tpDownProfile.Name = "tpDownProfile"
        Me.tpDownProfile.Size = New System.Drawing.Size(632, 204)
        Me.tpDownProfile.TabIndex = 1
        Me.tpDownProfile.Text = "Profile"
        '
        'Label340
        '
        Me.Label340.Location = New System.Drawing.Point(8, 10)
        Me.Label340.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label340.Name = "Label340"
        Me.Label340.Size = New System.Drawing.Size(130, 21)
        Me.Label340.TabIndex = 0
        Me.Label340.Text = "Days to download:"
        '
        'txtDowProfDays
        '
        Me.txtDowProfDays.Location = New System.Drawing.Point(144, 10)
        Me.txtDowProfDays.Name = "txtDowProfDays"
        Me.txtDowProfDays.Size = New System.Drawing.Size(60, 20)
        Me.txtDowProfDays.TabIndex = 1
        '
        'Label341
        '
        Me.Label341.Location = New System.Drawing.Point(8, 37)
        Me.Label341.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label341.Name = "Label341"
        Me.Label341.Size = New System.Drawing.Size(130, 21)
        Me.Label341.TabIndex = 2
        Me.Label341.Text = "Since:"
        '
        'dateDownProfSince
        '
        Me.dateDownProfSince.Location = New System.Drawing.Point(144, 37)
        Me.dateDownProfSince.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dateDownProfSince.Name = "dateDownProfSince"
        Me.dateDownProfSince.Size = New System.Drawing.Size(110, 20)
        Me.dateDownProfSince.TabIndex = 3
        '
        'Label342
        '
        Me.Label342.Location = New System.Drawing.Point(8, 64)
        Me.Label342.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label342.Name = "Label342"
        Me.Label342.Size = New System.Drawing.Size(130, 21)
        Me.Label342.TabIndex = 4
        Me.Label342.Text = "Profile interval:"
        '
        'cbProfileInterval
        '
        Me.cbProfileInterval.Location = New System.Drawing.Point(144, 64)
        Me.cbProfileInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbProfileInterval.FormattingEnabled = True
        Me.cbProfileInterval.Name = "cbProfileInterval"
        Me.cbProfileInterval.Size = New System.Drawing.Size(160, 21)
        Me.cbProfileInterval.TabIndex = 5
        '
        'Label343
        '
        Me.Label343.Location = New System.Drawing.Point(8, 91)
        Me.Label343.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label343.Name = "Label343"
        Me.Label343.Size = New System.Drawing.Size(130, 21)
        Me.Label343.TabIndex = 6
        Me.Label343.Text = "Report interval (min):"
        '
        'lbProfileInterval
        '
        Me.lbProfileInterval.Location = New System.Drawing.Point(144, 91)
        Me.lbProfileInterval.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbProfileInterval.Name = "lbProfileInterval"
        Me.lbProfileInterval.Size = New System.Drawing.Size(100, 21)
        Me.lbProfileInterval.TabIndex = 7
        Me.lbProfileInterval.Text = ""
        '
        'btnDownProfDownload
        '
        Me.btnDownProfDownload.Location = New System.Drawing.Point(8, 118)
        Me.btnDownProfDownload.Name = "btnDownProfDownload"
        Me.btnDownProfDownload.Size = New System.Drawing.Size(130, 23)
        Me.btnDownProfDownload.TabIndex = 8
        Me.btnDownProfDownload.Text = "Download profile"
        Me.btnDownProfDownload.UseVisualStyleBackColor = True
        '
        'btnDownProfClearAll
        '
        Me.btnDownProfClearAll.Location = New System.Drawing.Point(144, 118)
        Me.btnDownProfClearAll.Name = "btnDownProfClearAll"
        Me.btnDownProfClearAll.Size = New System.Drawing.Size(130, 23)
        Me.btnDownProfClearAll.TabIndex = 9
        Me.btnDownProfClearAll.Text = "Clear profile"
        Me.btnDownProfClearAll.UseVisualStyleBackColor = True
        '
        'tpDownEventLog
        '
        Me.tpDownEventLog.Controls.Add(Me.Label344)
        Me.tpDownEventLog.Controls.Add(Me.txtDowLogDays)
        Me.tpDownEventLog.Controls.Add(Me.Label345)
        Me.tpDownEventLog.Controls.Add(Me.dateDownLogSince)
        Me.tpDownEventLog.Controls.Add(Me.btnDownLogDownload)
        Me.tpDownEventLog.Controls.Add(Me.btnDownLogClearAll)
        Me.tpDownEventLog.Location = New System.Drawing.Point(4, 22)
        Me.tpDownEventLog.AutoScroll = True
        Me.tpDownEventLog.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDownEventLog.UseVisualStyleBackColor = True
        Me.tpDownEventLog.Name = "tpDownEventLog"
        Me.tpDownEventLog.Size = New System.Drawing.Size(632, 204)
        Me.tpDownEventLog.TabIndex = 2
        Me.tpDownEventLog.Text = "Event log"
        '
        'Label344
        '
        Me.Label344.Location = New System.Drawing.Point(8, 10)
        Me.Label344.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label344.Name = "Label344"
        Me.Label344.Size = New System.Drawing.Size(130, 21)
        Me.Label344.TabIndex = 0
        Me.Label344.Text = "Days to download:"
        '
        'txtDowLogDays
        '
        Me.txtDowLogDays.Location = New System.Drawing.Point(144, 10)
        Me.txtDowLogDays.Name = "txtDowLogDays"
        Me.txtDowLogDays.Size = New System.Drawing.Size(60, 20)
        Me.txtDowLogDays.TabIndex = 1
        '
        'Label345
        '
        Me.Label345.Location = New System.Drawing.Point(8, 37)
        Me.Label345.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label345.Name = "Label345"
        Me.Label345.Size = New System.Drawing.Size(130, 21)
        Me.Label345.TabIndex = 2
        Me.Label345.Text = "Since:"
        '
        'dateDownLogSince
        '
        Me.dateDownLogSince.Location = New System.Drawing.Point(144, 37)
        Me.dateDownLogSince.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dateDownLogSince.Name = "dateDownLogSince"
        Me.dateDownLogSince.Size = New System.Drawing.Size(110, 20)
        Me.dateDownLogSince.TabIndex = 3
        '
        'btnDownLogDownload
        '
        Me.btnDownLogDownload.Location = New System.Drawing.Point(8, 64)
        Me.btnDownLogDownload.Name = "btnDownLogDownload"
        Me.btnDownLogDownload.Size = New System.Drawing.Size(130, 23)
        Me.btnDownLogDownload.TabIndex = 4
        Me.btnDownLogDownload.Text = "Download event log"
        Me.btnDownLogDownload.UseVisualStyleBackColor = True
        '
        'btnDownLogClearAll
        '
        Me.btnDownLogClearAll.Location = New System.Drawing.Point(144, 64)
        Me.btnDownLogClearAll.Name = "btnDownLogClearAll"
        Me.btnDownLogClearAll.Size = New System.Drawing.Size(130, 23)
        Me.btnDownLogClearAll.TabIndex = 5
        Me.btnDownLogClearAll.Text = "Clear event log"
        Me.btnDownLogClearAll.UseVisualStyleBackColor = True
        '
        'btnDisconnectDownload
        '
        Me.btnDisconnectDownload.Location = New System.Drawing.Point(10, 246)
        Me.btnDisconnectDownload.Visible = False
        Me.btnDisconnectDownload.Name = "btnDisconnectDownload"
        Me.btnDisconnectDownload.Size = New System.Drawing.Size(130, 23)
        Me.btnDisconnectDownload.TabIndex = 1
        Me.btnDisconnectDownload.Text = "Disconnect"
        Me.btnDisconnectDownload.UseVisualStyleBackColor = True
        '
        'lbDownloadResult
        '
        Me.lbDownloadResult.Location = New System.Drawing.Point(10, 275)
        Me.lbDownloadResult.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDownloadResult.Name = "lbDownloadResult"
        Me.lbDownloadResult.Size = New System.Drawing.Size(640, 60)
        Me.lbDownloadResult.TabIndex = 2
        Me.lbDownloadResult.Text = ""
        '
        'pageAlarms
        '
        Me.pageAlarms.Controls.Add(Me.lvAlarms)
        Me.pageAlarms.Controls.Add(Me.gbAlarmsEdit)
        Me.pageAlarms.Controls.Add(Me.gbAlarmStatus)
        Me.pageAlarms.Controls.Add(Me.gbAlarmsProgress)
        Me.pageAlarms.Controls.Add(Me.btnAlarmsReset)
        Me.pageAlarms.Location = New System.Drawing.Point(4, 22)
        Me.pageAlarms.AutoScroll = True
        Me.pageAlarms.Padding = New System.Windows.Forms.Padding(3)
        Me.pageAlarms.UseVisualStyleBackColor = True
        Me.pageAlarms.Name = "pageAlarms"
        Me.pageAlarms.Size = New System.Drawing.Size(902, 708)
        Me.pageAlarms.TabIndex = 3
        Me.pageAlarms.Text = "Alarms"
        '
        'lvAlarms
        '
        Me.lvAlarms.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader7, Me.ColumnHeader8, Me.ColumnHeader9, Me.ColumnHeader10})
        Me.lvAlarms.Location = New System.Drawing.Point(10, 10)
        Me.lvAlarms.FullRowSelect = True
        Me.lvAlarms.HideSelection = False
        Me.lvAlarms.UseCompatibleStateImageBehavior = False
        Me.lvAlarms.View = System.Windows.Forms.View.Details
        Me.lvAlarms.Name = "lvAlarms"
        Me.lvAlarms.Size = New System.Drawing.Size(660, 300)
        Me.lvAlarms.TabIndex = 0
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Alarm"
        Me.ColumnHeader7.Width = 200
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Trigger value"
        Me.ColumnHeader8.Width = 120
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "Status"
        Me.ColumnHeader9.Width = 100
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.Text = "Configuration"
        Me.ColumnHeader10.Width = 220
        '
        'gbAlarmsEdit
        '
        Me.gbAlarmsEdit.Controls.Add(Me.Label346)
        Me.gbAlarmsEdit.Controls.Add(Me.txtAlarmsValue)
        Me.gbAlarmsEdit.Controls.Add(Me.lblAlarmsUnit)
        Me.gbAlarmsEdit.Controls.Add(Me.lblAlarmsLimit)
        Me.gbAlarmsEdit.Controls.Add(Me.lblAlarmsHelperText)
        Me.gbAlarmsEdit.Controls.Add(Me.clbAlarmsType)
        Me.gbAlarmsEdit.Controls.Add(Me.btnAlarmsUpdate)
        Me.gbAlarmsEdit.Location = New System.Drawing.Point(10, 316)
        Me.gbAlarmsEdit.Enabled = False
        Me.gbAlarmsEdit.Name = "gbAlarmsEdit"
        Me.gbAlarmsEdit.Size = New System.Drawing.Size(330, 270)
        Me.gbAlarmsEdit.TabIndex = 1
        Me.gbAlarmsEdit.Text = "Edit Alarm: Not Selected"
        '
        'Label346
        '
        Me.Label346.Location = New System.Drawing.Point(8, 20)
        Me.Label346.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label346.Name = "Label346"
        Me.Label346.Size = New System.Drawing.Size(100, 21)
        Me.Label346.TabIndex = 0
        Me.Label346.Text = "Trigger value:"
        '
        'txtAlarmsValue
        '
        Me.txtAlarmsValue.Location = New System.Drawing.Point(114, 20)
        Me.txtAlarmsValue.Name = "txtAlarmsValue"
        Me.txtAlarmsValue.Size = New System.Drawing.Size(100, 20)
        Me.txtAlarmsValue.TabIndex = 1
        '
        'lblAlarmsUnit
        '
        Me.lblAlarmsUnit.Location = New System.Drawing.Point(220, 20)
        Me.lblAlarmsUnit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAlarmsUnit.Name = "lblAlarmsUnit"
        Me.lblAlarmsUnit.Size = New System.Drawing.Size(60, 21)
        Me.lblAlarmsUnit.TabIndex = 2
        Me.lblAlarmsUnit.Text = ""
        '
        'lblAlarmsLimit
        '
        Me.lblAlarmsLimit.Location = New System.Drawing.Point(8, 47)
        Me.lblAlarmsLimit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAlarmsLimit.Name = "lblAlarmsLimit"
        Me.lblAlarmsLimit.Size = New System.Drawing.Size(300, 21)
        Me.lblAlarmsLimit.TabIndex = 3
        Me.lblAlarmsLimit.Text = ""
        '
        'lblAlarmsHelperText
        '
        Me.lblAlarmsHelperText.Location = New System.Drawing.Point(8, 74)
        Me.lblAlarmsHelperText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAlarmsHelperText.Name = "lblAlarmsHelperText"
        Me.lblAlarmsHelperText.Size = New System.Drawing.Size(300, 21)
        Me.lblAlarmsHelperText.TabIndex = 4
        Me.lblAlarmsHelperText.Text = ""
        '
        'clbAlarmsType
        '
        Me.clbAlarmsType.Items.AddRange(New Object() {"Auto Reset", "Send SMS Warning", "Send Email Warning", "Log to Event Log", "Send To Relay 1 On", "Send To Relay 2 On", "Send To Relay 3 On", "Send To Relay 4 On"})
        Me.clbAlarmsType.Location = New System.Drawing.Point(8, 101)
        Me.clbAlarmsType.CheckOnClick = True
        Me.clbAlarmsType.FormattingEnabled = True
        Me.clbAlarmsType.Name = "clbAlarmsType"
        Me.clbAlarmsType.Size = New System.Drawing.Size(250, 130)
        Me.clbAlarmsType.TabIndex = 5
        '
        'btnAlarmsUpdate
        '
        Me.btnAlarmsUpdate.Location = New System.Drawing.Point(8, 237)
        Me.btnAlarmsUpdate.Name = "btnAlarmsUpdate"
        Me.btnAlarmsUpdate.Size = New System.Drawing.Size(100, 23)
        Me.btnAlarmsUpdate.TabIndex = 6
        Me.btnAlarmsUpdate.Text = "Update"
        Me.btnAlarmsUpdate.UseVisualStyleBackColor = True
        '
        'gbAlarmStatus
        '
        Me.gbAlarmStatus.Controls.Add(Me.lbAlarmStatus)
        Me.gbAlarmStatus.Location = New System.Drawing.Point(346, 316)
        Me.gbAlarmStatus.Name = "gbAlarmStatus"
        Me.gbAlarmStatus.Size = New System.Drawing.Size(298, 230)
        Me.gbAlarmStatus.TabIndex = 2
        Me.gbAlarmStatus.Text = "Active alarms"
        '
        'lbAlarmStatus
        '
        Me.lbAlarmStatus.Location = New System.Drawing.Point(8, 20)
        Me.lbAlarmStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbAlarmStatus.Name = "lbAlarmStatus"
        Me.lbAlarmStatus.Size = New System.Drawing.Size(280, 200)
        Me.lbAlarmStatus.TabIndex = 0
        Me.lbAlarmStatus.Text = ""
        '
        'gbAlarmsProgress
        '
        Me.gbAlarmsProgress.Controls.Add(Me.prgLoadAlarms)
        Me.gbAlarmsProgress.Location = New System.Drawing.Point(10, 316)
        Me.gbAlarmsProgress.Visible = False
        Me.gbAlarmsProgress.Name = "gbAlarmsProgress"
        Me.gbAlarmsProgress.Size = New System.Drawing.Size(330, 60)
        Me.gbAlarmsProgress.TabIndex = 3
        Me.gbAlarmsProgress.Text = "Loading alarms..."
        '
        'prgLoadAlarms
        '
        Me.prgLoadAlarms.Location = New System.Drawing.Point(8, 24)
        Me.prgLoadAlarms.Name = "prgLoadAlarms"
        Me.prgLoadAlarms.Size = New System.Drawing.Size(310, 20)
        Me.prgLoadAlarms.TabIndex = 0
        '
        'btnAlarmsReset
        '
        Me.btnAlarmsReset.Location = New System.Drawing.Point(10, 592)
        Me.btnAlarmsReset.Name = "btnAlarmsReset"
        Me.btnAlarmsReset.Size = New System.Drawing.Size(120, 23)
        Me.btnAlarmsReset.TabIndex = 4
        Me.btnAlarmsReset.Text = "Reset alarms"
        Me.btnAlarmsReset.UseVisualStyleBackColor = True
        '
        'pageCalibration
        '
        Me.pageCalibration.Controls.Add(Me.btnCalStartFull)
        Me.pageCalibration.Controls.Add(Me.btnCalStartQuick)
        Me.pageCalibration.Controls.Add(Me.chkFreezeTimer)
        Me.pageCalibration.Controls.Add(Me.chkCalSyncDaylightOn)
        Me.pageCalibration.Controls.Add(Me.tabCalibration)
        Me.pageCalibration.Controls.Add(Me.btnCalBack)
        Me.pageCalibration.Controls.Add(Me.btnCalNext)
        Me.pageCalibration.Controls.Add(Me.btnCalSkip)
        Me.pageCalibration.Location = New System.Drawing.Point(4, 22)
        Me.pageCalibration.AutoScroll = True
        Me.pageCalibration.Padding = New System.Windows.Forms.Padding(3)
        Me.pageCalibration.UseVisualStyleBackColor = True
        Me.pageCalibration.Name = "pageCalibration"
        Me.pageCalibration.Size = New System.Drawing.Size(902, 708)
        Me.pageCalibration.TabIndex = 4
        Me.pageCalibration.Text = "Calibration"
        '
        'btnCalStartFull
        '
        Me.btnCalStartFull.Location = New System.Drawing.Point(10, 10)
        Me.btnCalStartFull.Name = "btnCalStartFull"
        Me.btnCalStartFull.Size = New System.Drawing.Size(100, 23)
        Me.btnCalStartFull.TabIndex = 0
        Me.btnCalStartFull.Text = "Start"
        Me.btnCalStartFull.UseVisualStyleBackColor = True
        '
        'btnCalStartQuick
        '
        Me.btnCalStartQuick.Location = New System.Drawing.Point(116, 10)
        Me.btnCalStartQuick.Name = "btnCalStartQuick"
        Me.btnCalStartQuick.Size = New System.Drawing.Size(170, 23)
        Me.btnCalStartQuick.TabIndex = 1
        Me.btnCalStartQuick.Text = "Two-point calibration..."
        Me.btnCalStartQuick.UseVisualStyleBackColor = True
        '
        'chkFreezeTimer
        '
        Me.chkFreezeTimer.Location = New System.Drawing.Point(292, 10)
        Me.chkFreezeTimer.Enabled = False
        Me.chkFreezeTimer.Name = "chkFreezeTimer"
        Me.chkFreezeTimer.Size = New System.Drawing.Size(120, 21)
        Me.chkFreezeTimer.TabIndex = 2
        Me.chkFreezeTimer.Text = "Freeze display"
        Me.chkFreezeTimer.UseVisualStyleBackColor = True
        '
        'chkCalSyncDaylightOn
        '
        Me.chkCalSyncDaylightOn.Location = New System.Drawing.Point(418, 10)
        Me.chkCalSyncDaylightOn.Name = "chkCalSyncDaylightOn"
        Me.chkCalSyncDaylightOn.Size = New System.Drawing.Size(150, 21)
        Me.chkCalSyncDaylightOn.TabIndex = 3
        Me.chkCalSyncDaylightOn.Text = "Daylight saving on"
        Me.chkCalSyncDaylightOn.UseVisualStyleBackColor = True
        '
        'tabCalibration
        '
        Me.tabCalibration.Controls.Add(Me.tpCal1)
        Me.tabCalibration.Controls.Add(Me.tpCal2)
        Me.tabCalibration.Controls.Add(Me.tpCal3)
        Me.tabCalibration.Controls.Add(Me.tpCal4)
        Me.tabCalibration.Controls.Add(Me.tpCal5)
        Me.tabCalibration.Controls.Add(Me.tpCal6)
        Me.tabCalibration.Controls.Add(Me.tpCal8)
        Me.tabCalibration.Controls.Add(Me.tpCal9)
        Me.tabCalibration.Controls.Add(Me.tpCal10)
        Me.tabCalibration.Controls.Add(Me.tpCal7)
        Me.tabCalibration.Location = New System.Drawing.Point(10, 39)
        Me.tabCalibration.Enabled = False
        Me.tabCalibration.Name = "tabCalibration"
        Me.tabCalibration.Size = New System.Drawing.Size(660, 420)
        Me.tabCalibration.TabIndex = 4
        '
        'tpCal1
        '
        Me.tpCal1.Controls.Add(Me.Label347)
        Me.tpCal1.Controls.Add(Me.txtCalExaminer)
        Me.tpCal1.Controls.Add(Me.Label348)
        Me.tpCal1.Controls.Add(Me.txtCalIndexArrival)
        Me.tpCal1.Controls.Add(Me.btnCalArrReadings)
        Me.tpCal1.Controls.Add(Me.btnCalArrPresaved)
        Me.tpCal1.Controls.Add(Me.lvCalArrivalSnapshot)
        Me.tpCal1.Location = New System.Drawing.Point(4, 22)
        Me.tpCal1.AutoScroll = True
        Me.tpCal1.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCal1.UseVisualStyleBackColor = True
        Me.tpCal1.Name = "tpCal1"
        Me.tpCal1.Size = New System.Drawing.Size(652, 394)
        Me.tpCal1.TabIndex = 0
        Me.tpCal1.Text = "1 Arrival"
        '
        'Label347
        '
        Me.Label347.Location = New System.Drawing.Point(8, 10)
        Me.Label347.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label347.Name = "Label347"
        Me.Label347.Size = New System.Drawing.Size(120, 21)
        Me.Label347.TabIndex = 0
        Me.Label347.Text = "Examiner:"
        '
        'txtCalExaminer
        '
        Me.txtCalExaminer.Location = New System.Drawing.Point(134, 10)
        Me.txtCalExaminer.Name = "txtCalExaminer"
        Me.txtCalExaminer.Size = New System.Drawing.Size(200, 20)
        Me.txtCalExaminer.TabIndex = 1
        '
        'Label348
        '
        Me.Label348.Location = New System.Drawing.Point(8, 37)
        Me.Label348.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label348.Name = "Label348"
        Me.Label348.Size = New System.Drawing.Size(120, 21)
        Me.Label348.TabIndex = 2
        Me.Label348.Text = "Meter index:"
        '
        'txtCalIndexArrival
        '
        Me.txtCalIndexArrival.Location = New System.Drawing.Point(134, 37)
        Me.txtCalIndexArrival.Name = "txtCalIndexArrival"
        Me.txtCalIndexArrival.Size = New System.Drawing.Size(160, 20)
        Me.txtCalIndexArrival.TabIndex = 3
        '
        'btnCalArrReadings
        '
        Me.btnCalArrReadings.Location = New System.Drawing.Point(300, 37)
        Me.btnCalArrReadings.Name = "btnCalArrReadings"
        Me.btnCalArrReadings.Size = New System.Drawing.Size(120, 23)
        Me.btnCalArrReadings.TabIndex = 4
        Me.btnCalArrReadings.Text = "Take readings"
        Me.btnCalArrReadings.UseVisualStyleBackColor = True
        '
        'btnCalArrPresaved
        '
        Me.btnCalArrPresaved.Location = New System.Drawing.Point(426, 37)
        Me.btnCalArrPresaved.Name = "btnCalArrPresaved"
        Me.btnCalArrPresaved.Size = New System.Drawing.Size(140, 23)
        Me.btnCalArrPresaved.TabIndex = 5
        Me.btnCalArrPresaved.Text = "Load saved readings"
        Me.btnCalArrPresaved.UseVisualStyleBackColor = True
        '
        'lvCalArrivalSnapshot
        '
        Me.lvCalArrivalSnapshot.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader11, Me.ColumnHeader12})
        Me.lvCalArrivalSnapshot.Location = New System.Drawing.Point(8, 66)
        Me.lvCalArrivalSnapshot.FullRowSelect = True
        Me.lvCalArrivalSnapshot.HideSelection = False
        Me.lvCalArrivalSnapshot.UseCompatibleStateImageBehavior = False
        Me.lvCalArrivalSnapshot.View = System.Windows.Forms.View.Details
        Me.lvCalArrivalSnapshot.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3, ListViewItem4, ListViewItem5, ListViewItem6, ListViewItem7})
        Me.lvCalArrivalSnapshot.Name = "lvCalArrivalSnapshot"
        Me.lvCalArrivalSnapshot.Size = New System.Drawing.Size(440, 200)
        Me.lvCalArrivalSnapshot.TabIndex = 6
        '
        'ColumnHeader11
        '
        Me.ColumnHeader11.Text = "Reading"
        Me.ColumnHeader11.Width = 200
        '
        'ColumnHeader12
        '
        Me.ColumnHeader12.Text = "Value"
        Me.ColumnHeader12.Width = 200
        '
        'tpCal2
        '
        Me.tpCal2.Controls.Add(Me.Label349)
        Me.tpCal2.Controls.Add(Me.cbCalRefPressure)
        Me.tpCal2.Controls.Add(Me.Label350)
        Me.tpCal2.Controls.Add(Me.cbCalRefTemp)
        Me.tpCal2.Controls.Add(Me.Label351)
        Me.tpCal2.Controls.Add(Me.txtCalAmbPress)
        Me.tpCal2.Controls.Add(Me.lblPressUnit1)
        Me.tpCal2.Controls.Add(Me.Label352)
        Me.tpCal2.Controls.Add(Me.txtCalAmbTemp)
        Me.tpCal2.Controls.Add(Me.lbTempUnit1)
        Me.tpCal2.Controls.Add(Me.Label353)
        Me.tpCal2.Controls.Add(Me.txtCalMaxPressure)
        Me.tpCal2.Controls.Add(Me.lblPressUnit2)
        Me.tpCal2.Location = New System.Drawing.Point(4, 22)
        Me.tpCal2.AutoScroll = True
        Me.tpCal2.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCal2.UseVisualStyleBackColor = True
        Me.tpCal2.Name = "tpCal2"
        Me.tpCal2.Size = New System.Drawing.Size(652, 394)
        Me.tpCal2.TabIndex = 1
        Me.tpCal2.Text = "2 Reference"
        '
        'Label349
        '
        Me.Label349.Location = New System.Drawing.Point(8, 10)
        Me.Label349.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label349.Name = "Label349"
        Me.Label349.Size = New System.Drawing.Size(150, 21)
        Me.Label349.TabIndex = 0
        Me.Label349.Text = "Pressure instrument:"
        '
        'cbCalRefPressure
        '
        Me.cbCalRefPressure.Location = New System.Drawing.Point(164, 10)
        Me.cbCalRefPressure.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cbCalRefPressure.FormattingEnabled = True
        Me.cbCalRefPressure.Name = "cbCalRefPressure"
        Me.cbCalRefPressure.Size = New System.Drawing.Size(250, 21)
        Me.cbCalRefPressure.TabIndex = 1
        '
        'Label350
        '
        Me.Label350.Location = New System.Drawing.Point(8, 37)
        Me.Label350.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label350.Name = "Label350"
        Me.Label350.Size = New System.Drawing.Size(150, 21)
        Me.Label350.TabIndex = 2
        Me.Label350.Text = "Temperature instrument:"
        '
        'cbCalRefTemp
        '
        Me.cbCalRefTemp.Location = New System.Drawing.Point(164, 37)
        Me.cbCalRefTemp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cbCalRefTemp.FormattingEnabled = True
        Me.cbCalRefTemp.Name = "cbCalRefTemp"
        Me.cbCalRefTemp.Size = New System.Drawing.Size(250, 21)
        Me.cbCalRefTemp.TabIndex = 3
        '
        'Label351
        '
        Me.Label351.Location = New System.Drawing.Point(8, 64)
        Me.Label351.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label351.Name = "Label351"
        Me.Label351.Size = New System.Drawing.Size(150, 21)
        Me.Label351.TabIndex = 4
        Me.Label351.Text = "Ambient pressure:"
        '
        'txtCalAmbPress
        '
        Me.txtCalAmbPress.Location = New System.Drawing.Point(164, 64)
        Me.txtCalAmbPress.Name = "txtCalAmbPress"
        Me.txtCalAmbPress.Size = New System.Drawing.Size(100, 20)
        Me.txtCalAmbPress.TabIndex = 5
        '
        'lblPressUnit1
        '
        Me.lblPressUnit1.Location = New System.Drawing.Point(270, 64)
        Me.lblPressUnit1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPressUnit1.Name = "lblPressUnit1"
        Me.lblPressUnit1.Size = New System.Drawing.Size(60, 21)
        Me.lblPressUnit1.TabIndex = 6
        Me.lblPressUnit1.Text = ""
        '
        'Label352
        '
        Me.Label352.Location = New System.Drawing.Point(8, 91)
        Me.Label352.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label352.Name = "Label352"
        Me.Label352.Size = New System.Drawing.Size(150, 21)
        Me.Label352.TabIndex = 7
        Me.Label352.Text = "Ambient temperature:"
        '
        'txtCalAmbTemp
        '
        Me.txtCalAmbTemp.Location = New System.Drawing.Point(164, 91)
        Me.txtCalAmbTemp.Name = "txtCalAmbTemp"
        Me.txtCalAmbTemp.Size = New System.Drawing.Size(100, 20)
        Me.txtCalAmbTemp.TabIndex = 8
        '
        'lbTempUnit1
        '
        Me.lbTempUnit1.Location = New System.Drawing.Point(270, 91)
        Me.lbTempUnit1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTempUnit1.Name = "lbTempUnit1"
        Me.lbTempUnit1.Size = New System.Drawing.Size(60, 21)
        Me.lbTempUnit1.TabIndex = 9
        Me.lbTempUnit1.Text = ""
        '
        'Label353
        '
        Me.Label353.Location = New System.Drawing.Point(8, 118)
        Me.Label353.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label353.Name = "Label353"
        Me.Label353.Size = New System.Drawing.Size(150, 21)
        Me.Label353.TabIndex = 10
        Me.Label353.Text = "Maximum pressure:"
        '
        'txtCalMaxPressure
        '
        Me.txtCalMaxPressure.Location = New System.Drawing.Point(164, 118)
        Me.txtCalMaxPressure.Name = "txtCalMaxPressure"
        Me.txtCalMaxPressure.Size = New System.Drawing.Size(100, 20)
        Me.txtCalMaxPressure.TabIndex = 11
        '
        'lblPressUnit2
        '
        Me.lblPressUnit2.Location = New System.Drawing.Point(270, 118)
        Me.lblPressUnit2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPressUnit2.Name = "lblPressUnit2"
        Me.lblPressUnit2.Size = New System.Drawing.Size(60, 21)
        Me.lblPressUnit2.TabIndex = 12
        Me.lblPressUnit2.Text = ""
        '
        'tpCal3
        '
        Me.tpCal3.Controls.Add(Me.Label354)
        Me.tpCal3.Controls.Add(Me.txtCalArrRefTemp)
        Me.tpCal3.Controls.Add(Me.lbTempUnit2)
        Me.tpCal3.Controls.Add(Me.Label355)
        Me.tpCal3.Controls.Add(Me.txtCalArrRefPress)
        Me.tpCal3.Controls.Add(Me.lblPressUnit3)
        Me.tpCal3.Controls.Add(Me.btnCalArrUpdate)
        Me.tpCal3.Controls.Add(Me.btnCalArrCalc)
        Me.tpCal3.Controls.Add(Me.lvCalArrResults)
        Me.tpCal3.Controls.Add(Me.lblCalArrError)
        Me.tpCal3.Location = New System.Drawing.Point(4, 22)
        Me.tpCal3.AutoScroll = True
        Me.tpCal3.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCal3.UseVisualStyleBackColor = True
        Me.tpCal3.Name = "tpCal3"
        Me.tpCal3.Size = New System.Drawing.Size(652, 394)
        Me.tpCal3.TabIndex = 2
        Me.tpCal3.Text = "3 Volume test"
        '
        'Label354
        '
        Me.Label354.Location = New System.Drawing.Point(8, 10)
        Me.Label354.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label354.Name = "Label354"
        Me.Label354.Size = New System.Drawing.Size(150, 21)
        Me.Label354.TabIndex = 0
        Me.Label354.Text = "Reference temperature:"
        '
        'txtCalArrRefTemp
        '
        Me.txtCalArrRefTemp.Location = New System.Drawing.Point(164, 10)
        Me.txtCalArrRefTemp.Name = "txtCalArrRefTemp"
        Me.txtCalArrRefTemp.Size = New System.Drawing.Size(100, 20)
        Me.txtCalArrRefTemp.TabIndex = 1
        '
        'lbTempUnit2
        '
        Me.lbTempUnit2.Location = New System.Drawing.Point(270, 10)
        Me.lbTempUnit2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTempUnit2.Name = "lbTempUnit2"
        Me.lbTempUnit2.Size = New System.Drawing.Size(60, 21)
        Me.lbTempUnit2.TabIndex = 2
        Me.lbTempUnit2.Text = ""
        '
        'Label355
        '
        Me.Label355.Location = New System.Drawing.Point(8, 37)
        Me.Label355.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label355.Name = "Label355"
        Me.Label355.Size = New System.Drawing.Size(150, 21)
        Me.Label355.TabIndex = 3
        Me.Label355.Text = "Reference pressure:"
        '
        'txtCalArrRefPress
        '
        Me.txtCalArrRefPress.Location = New System.Drawing.Point(164, 37)
        Me.txtCalArrRefPress.Name = "txtCalArrRefPress"
        Me.txtCalArrRefPress.Size = New System.Drawing.Size(100, 20)
        Me.txtCalArrRefPress.TabIndex = 4
        '
        'lblPressUnit3
        '
        Me.lblPressUnit3.Location = New System.Drawing.Point(270, 37)
        Me.lblPressUnit3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPressUnit3.Name = "lblPressUnit3"
        Me.lblPressUnit3.Size = New System.Drawing.Size(60, 21)
        Me.lblPressUnit3.TabIndex = 5
        Me.lblPressUnit3.Text = ""
        '
        'btnCalArrUpdate
        '
        Me.btnCalArrUpdate.Location = New System.Drawing.Point(8, 64)
        Me.btnCalArrUpdate.Name = "btnCalArrUpdate"
        Me.btnCalArrUpdate.Size = New System.Drawing.Size(100, 23)
        Me.btnCalArrUpdate.TabIndex = 6
        Me.btnCalArrUpdate.Text = "Update"
        Me.btnCalArrUpdate.UseVisualStyleBackColor = True
        '
        'btnCalArrCalc
        '
        Me.btnCalArrCalc.Location = New System.Drawing.Point(114, 64)
        Me.btnCalArrCalc.Name = "btnCalArrCalc"
        Me.btnCalArrCalc.Size = New System.Drawing.Size(100, 23)
        Me.btnCalArrCalc.TabIndex = 7
        Me.btnCalArrCalc.Text = "Calculate"
        Me.btnCalArrCalc.UseVisualStyleBackColor = True
        '
        'lvCalArrResults
        '
        Me.lvCalArrResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader13, Me.ColumnHeader14, Me.ColumnHeader15})
        Me.lvCalArrResults.Location = New System.Drawing.Point(8, 93)
        Me.lvCalArrResults.FullRowSelect = True
        Me.lvCalArrResults.HideSelection = False
        Me.lvCalArrResults.UseCompatibleStateImageBehavior = False
        Me.lvCalArrResults.View = System.Windows.Forms.View.Details
        Me.lvCalArrResults.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem8, ListViewItem9, ListViewItem10, ListViewItem11, ListViewItem12, ListViewItem13})
        Me.lvCalArrResults.Name = "lvCalArrResults"
        Me.lvCalArrResults.Size = New System.Drawing.Size(460, 160)
        Me.lvCalArrResults.TabIndex = 8
        '
        'ColumnHeader13
        '
        Me.ColumnHeader13.Text = ""
        Me.ColumnHeader13.Width = 160
        '
        'ColumnHeader14
        '
        Me.ColumnHeader14.Text = "Reference"
        Me.ColumnHeader14.Width = 140
        '
        'ColumnHeader15
        '
        Me.ColumnHeader15.Text = "Device"
        Me.ColumnHeader15.Width = 140
        '
        'lblCalArrError
        '
        Me.lblCalArrError.Location = New System.Drawing.Point(8, 259)
        Me.lblCalArrError.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCalArrError.Name = "lblCalArrError"
        Me.lblCalArrError.Size = New System.Drawing.Size(300, 21)
        Me.lblCalArrError.TabIndex = 9
        Me.lblCalArrError.Text = "?"
        '
        'tpCal4
        '
        Me.tpCal4.Controls.Add(Me.Label356)
        Me.tpCal4.Controls.Add(Me.lblCalPrePressMsg)
        Me.tpCal4.Controls.Add(Me.Label357)
        Me.tpCal4.Controls.Add(Me.txtCalPrePressValue)
        Me.tpCal4.Controls.Add(Me.lblPressUnit4)
        Me.tpCal4.Controls.Add(Me.btnCalPrePressOk)
        Me.tpCal4.Controls.Add(Me.btnCalPrePressRepeatLast)
        Me.tpCal4.Controls.Add(Me.btnCalRepeatPressureTest)
        Me.tpCal4.Controls.Add(Me.btnChooseTestPoints)
        Me.tpCal4.Controls.Add(Me.lvCalPrePressResults)
        Me.tpCal4.Location = New System.Drawing.Point(4, 22)
        Me.tpCal4.AutoScroll = True
        Me.tpCal4.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCal4.UseVisualStyleBackColor = True
        Me.tpCal4.Name = "tpCal4"
        Me.tpCal4.Size = New System.Drawing.Size(652, 394)
        Me.tpCal4.TabIndex = 3
        Me.tpCal4.Text = "4 Pressure test"
        '
        'Label356
        '
        Me.Label356.Location = New System.Drawing.Point(8, 10)
        Me.Label356.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label356.Name = "Label356"
        Me.Label356.Size = New System.Drawing.Size(150, 21)
        Me.Label356.TabIndex = 0
        Me.Label356.Text = "Apply pressure:"
        '
        'lblCalPrePressMsg
        '
        Me.lblCalPrePressMsg.Location = New System.Drawing.Point(164, 10)
        Me.lblCalPrePressMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCalPrePressMsg.Name = "lblCalPrePressMsg"
        Me.lblCalPrePressMsg.Size = New System.Drawing.Size(200, 21)
        Me.lblCalPrePressMsg.TabIndex = 1
        Me.lblCalPrePressMsg.Text = ""
        '
        'Label357
        '
        Me.Label357.Location = New System.Drawing.Point(8, 37)
        Me.Label357.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label357.Name = "Label357"
        Me.Label357.Size = New System.Drawing.Size(150, 21)
        Me.Label357.TabIndex = 2
        Me.Label357.Text = "Reference reading:"
        '
        'txtCalPrePressValue
        '
        Me.txtCalPrePressValue.Location = New System.Drawing.Point(164, 37)
        Me.txtCalPrePressValue.Name = "txtCalPrePressValue"
        Me.txtCalPrePressValue.Size = New System.Drawing.Size(100, 20)
        Me.txtCalPrePressValue.TabIndex = 3
        '
        'lblPressUnit4
        '
        Me.lblPressUnit4.Location = New System.Drawing.Point(270, 37)
        Me.lblPressUnit4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPressUnit4.Name = "lblPressUnit4"
        Me.lblPressUnit4.Size = New System.Drawing.Size(60, 21)
        Me.lblPressUnit4.TabIndex = 4
        Me.lblPressUnit4.Text = ""
        '
        'btnCalPrePressOk
        '
        Me.btnCalPrePressOk.Location = New System.Drawing.Point(336, 37)
        Me.btnCalPrePressOk.Name = "btnCalPrePressOk"
        Me.btnCalPrePressOk.Size = New System.Drawing.Size(80, 23)
        Me.btnCalPrePressOk.TabIndex = 5
        Me.btnCalPrePressOk.Text = "OK"
        Me.btnCalPrePressOk.UseVisualStyleBackColor = True
        '
        'btnCalPrePressRepeatLast
        '
        Me.btnCalPrePressRepeatLast.Location = New System.Drawing.Point(8, 66)
        Me.btnCalPrePressRepeatLast.Name = "btnCalPrePressRepeatLast"
        Me.btnCalPrePressRepeatLast.Size = New System.Drawing.Size(100, 23)
        Me.btnCalPrePressRepeatLast.TabIndex = 6
        Me.btnCalPrePressRepeatLast.Text = "Repeat last"
        Me.btnCalPrePressRepeatLast.UseVisualStyleBackColor = True
        '
        'btnCalRepeatPressureTest
        '
        Me.btnCalRepeatPressureTest.Location = New System.Drawing.Point(114, 66)
        Me.btnCalRepeatPressureTest.Name = "btnCalRepeatPressureTest"
        Me.btnCalRepeatPressureTest.Size = New System.Drawing.Size(100, 23)
        Me.btnCalRepeatPressureTest.TabIndex = 7
        Me.btnCalRepeatPressureTest.Text = "Repeat test"
        Me.btnCalRepeatPressureTest.UseVisualStyleBackColor = True
        '
        'btnChooseTestPoints
        '
        Me.btnChooseTestPoints.Location = New System.Drawing.Point(220, 66)
        Me.btnChooseTestPoints.Name = "btnChooseTestPoints"
        Me.btnChooseTestPoints.Size = New System.Drawing.Size(100, 23)
        Me.btnChooseTestPoints.TabIndex = 8
        Me.btnChooseTestPoints.Text = "Test points..."
        Me.btnChooseTestPoints.UseVisualStyleBackColor = True
        '
        'lvCalPrePressResults
        '
        Me.lvCalPrePressResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader16, Me.ColumnHeader17, Me.ColumnHeader18, Me.ColumnHeader19})
        Me.lvCalPrePressResults.Location = New System.Drawing.Point(8, 95)
        Me.lvCalPrePressResults.FullRowSelect = True
        Me.lvCalPrePressResults.HideSelection = False
        Me.lvCalPrePressResults.UseCompatibleStateImageBehavior = False
        Me.lvCalPrePressResults.View = System.Windows.Forms.View.Details
        Me.lvCalPrePressResults.Name = "lvCalPrePressResults"
        Me.lvCalPrePressResults.Size = New System.Drawing.Size(460, 180)
        Me.lvCalPrePressResults.TabIndex = 9
        '
        'ColumnHeader16
        '
        Me.ColumnHeader16.Text = "#"
        Me.ColumnHeader16.Width = 40
        '
        'ColumnHeader17
        '
        Me.ColumnHeader17.Text = "Ref. Pressure"
        Me.ColumnHeader17.Width = 140
        '
        'ColumnHeader18
        '
        Me.ColumnHeader18.Text = "Device Reading"
        Me.ColumnHeader18.Width = 140
        '
        'ColumnHeader19
        '
        Me.ColumnHeader19.Text = "Error"
        Me.ColumnHeader19.Width = 100
        '
        'tpCal5
        '
        Me.tpCal5.Controls.Add(Me.lbPressCalibP1)
        Me.tpCal5.Controls.Add(Me.txtCalPressP1)
        Me.tpCal5.Controls.Add(Me.lblPressUnit5)
        Me.tpCal5.Controls.Add(Me.btnCalPressP1)
        Me.tpCal5.Controls.Add(Me.lbPressCalibP2)
        Me.tpCal5.Controls.Add(Me.txtCalPressP2)
        Me.tpCal5.Controls.Add(Me.lblPressUnit6)
        Me.tpCal5.Controls.Add(Me.btnCalPressP2)
        Me.tpCal5.Controls.Add(Me.btnCalPressRepeat)
        Me.tpCal5.Controls.Add(Me.Label358)
        Me.tpCal5.Controls.Add(Me.lbCalLiveReadingPressGas)
        Me.tpCal5.Controls.Add(Me.lbMsgCalibPressure)
        Me.tpCal5.Controls.Add(Me.lblCalPress)
        Me.tpCal5.Location = New System.Drawing.Point(4, 22)
        Me.tpCal5.AutoScroll = True
        Me.tpCal5.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCal5.UseVisualStyleBackColor = True
        Me.tpCal5.Name = "tpCal5"
        Me.tpCal5.Size = New System.Drawing.Size(652, 394)
        Me.tpCal5.TabIndex = 4
        Me.tpCal5.Text = "5 Pressure"
        '
        'lbPressCalibP1
        '
        Me.lbPressCalibP1.Location = New System.Drawing.Point(8, 10)
        Me.lbPressCalibP1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbPressCalibP1.Name = "lbPressCalibP1"
        Me.lbPressCalibP1.Size = New System.Drawing.Size(120, 21)
        Me.lbPressCalibP1.TabIndex = 0
        Me.lbPressCalibP1.Text = "Point 1"
        '
        'txtCalPressP1
        '
        Me.txtCalPressP1.Location = New System.Drawing.Point(134, 10)
        Me.txtCalPressP1.Name = "txtCalPressP1"
        Me.txtCalPressP1.Size = New System.Drawing.Size(100, 20)
        Me.txtCalPressP1.TabIndex = 1
        '
        'lblPressUnit5
        '
        Me.lblPressUnit5.Location = New System.Drawing.Point(240, 10)
        Me.lblPressUnit5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPressUnit5.Name = "lblPressUnit5"
        Me.lblPressUnit5.Size = New System.Drawing.Size(60, 21)
        Me.lblPressUnit5.TabIndex = 2
        Me.lblPressUnit5.Text = ""
        '
        'btnCalPressP1
        '
        Me.btnCalPressP1.Location = New System.Drawing.Point(306, 10)
        Me.btnCalPressP1.Name = "btnCalPressP1"
        Me.btnCalPressP1.Size = New System.Drawing.Size(100, 23)
        Me.btnCalPressP1.TabIndex = 3
        Me.btnCalPressP1.Text = "Set point 1"
        Me.btnCalPressP1.UseVisualStyleBackColor = True
        '
        'lbPressCalibP2
        '
        Me.lbPressCalibP2.Location = New System.Drawing.Point(8, 39)
        Me.lbPressCalibP2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbPressCalibP2.Name = "lbPressCalibP2"
        Me.lbPressCalibP2.Size = New System.Drawing.Size(120, 21)
        Me.lbPressCalibP2.TabIndex = 4
        Me.lbPressCalibP2.Text = "Point 2"
        '
        'txtCalPressP2
        '
        Me.txtCalPressP2.Location = New System.Drawing.Point(134, 39)
        Me.txtCalPressP2.Name = "txtCalPressP2"
        Me.txtCalPressP2.Size = New System.Drawing.Size(100, 20)
        Me.txtCalPressP2.TabIndex = 5
        '
        'lblPressUnit6
        '
        Me.lblPressUnit6.Location = New System.Drawing.Point(240, 39)
        Me.lblPressUnit6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPressUnit6.Name = "lblPressUnit6"
        Me.lblPressUnit6.Size = New System.Drawing.Size(60, 21)
        Me.lblPressUnit6.TabIndex = 6
        Me.lblPressUnit6.Text = ""
        '
        'btnCalPressP2
        '
        Me.btnCalPressP2.Location = New System.Drawing.Point(306, 39)
        Me.btnCalPressP2.Name = "btnCalPressP2"
        Me.btnCalPressP2.Size = New System.Drawing.Size(100, 23)
        Me.btnCalPressP2.TabIndex = 7
        Me.btnCalPressP2.Text = "Set point 2"
        Me.btnCalPressP2.UseVisualStyleBackColor = True
        '
        'btnCalPressRepeat
        '
        Me.btnCalPressRepeat.Location = New System.Drawing.Point(8, 68)
        Me.btnCalPressRepeat.Name = "btnCalPressRepeat"
        Me.btnCalPressRepeat.Size = New System.Drawing.Size(100, 23)
        Me.btnCalPressRepeat.TabIndex = 8
        Me.btnCalPressRepeat.Text = "Repeat"
        Me.btnCalPressRepeat.UseVisualStyleBackColor = True
        '
        'Label358
        '
        Me.Label358.Location = New System.Drawing.Point(8, 97)
        Me.Label358.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label358.Name = "Label358"
        Me.Label358.Size = New System.Drawing.Size(120, 21)
        Me.Label358.TabIndex = 9
        Me.Label358.Text = "Live gas pressure:"
        '
        'lbCalLiveReadingPressGas
        '
        Me.lbCalLiveReadingPressGas.Location = New System.Drawing.Point(134, 97)
        Me.lbCalLiveReadingPressGas.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbCalLiveReadingPressGas.Name = "lbCalLiveReadingPressGas"
        Me.lbCalLiveReadingPressGas.Size = New System.Drawing.Size(250, 21)
        Me.lbCalLiveReadingPressGas.TabIndex = 10
        Me.lbCalLiveReadingPressGas.Text = ""
        '
        'lbMsgCalibPressure
        '
        Me.lbMsgCalibPressure.Location = New System.Drawing.Point(8, 124)
        Me.lbMsgCalibPressure.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMsgCalibPressure.Name = "lbMsgCalibPressure"
        Me.lbMsgCalibPressure.Size = New System.Drawing.Size(600, 60)
        Me.lbMsgCalibPressure.TabIndex = 11
        Me.lbMsgCalibPressure.Text = ""
        '
        'lblCalPress
        '
        Me.lblCalPress.Location = New System.Drawing.Point(8, 190)
        Me.lblCalPress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCalPress.Visible = False
        Me.lblCalPress.Name = "lblCalPress"
        Me.lblCalPress.Size = New System.Drawing.Size(300, 21)
        Me.lblCalPress.TabIndex = 12
        Me.lblCalPress.Text = "Pressure calibration complete."
        '
        'tpCal6
        '
        Me.tpCal6.Controls.Add(Me.gbCalTemp)
        Me.tpCal6.Controls.Add(Me.Label360)
        Me.tpCal6.Controls.Add(Me.txtCalTempRef)
        Me.tpCal6.Controls.Add(Me.lbTempUnit3)
        Me.tpCal6.Controls.Add(Me.Label361)
        Me.tpCal6.Controls.Add(Me.txtCalTempDevice)
        Me.tpCal6.Controls.Add(Me.lbTempUnit4)
        Me.tpCal6.Controls.Add(Me.btnCalTempTest)
        Me.tpCal6.Controls.Add(Me.Label362)
        Me.tpCal6.Controls.Add(Me.lblCalTempError)
        Me.tpCal6.Controls.Add(Me.Label363)
        Me.tpCal6.Controls.Add(Me.lbCalLiveReadingTempGas)
        Me.tpCal6.Controls.Add(Me.lbMsgCalibTemperature)
        Me.tpCal6.Controls.Add(Me.lblCalTemp)
        Me.tpCal6.Location = New System.Drawing.Point(4, 22)
        Me.tpCal6.AutoScroll = True
        Me.tpCal6.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCal6.UseVisualStyleBackColor = True
        Me.tpCal6.Name = "tpCal6"
        Me.tpCal6.Size = New System.Drawing.Size(652, 394)
        Me.tpCal6.TabIndex = 5
        Me.tpCal6.Text = "6 Temperature"
        '
        'gbCalTemp
        '
        Me.gbCalTemp.Controls.Add(Me.Label359)
        Me.gbCalTemp.Controls.Add(Me.txtCalTempP1)
        Me.gbCalTemp.Controls.Add(Me.lbTempUnit5)
        Me.gbCalTemp.Controls.Add(Me.btnCalTempP1)
        Me.gbCalTemp.Controls.Add(Me.lbTempCalibP2)
        Me.gbCalTemp.Controls.Add(Me.txtCalTempP2)
        Me.gbCalTemp.Controls.Add(Me.lbTempUnit6)
        Me.gbCalTemp.Controls.Add(Me.btnCalTempP2)
        Me.gbCalTemp.Controls.Add(Me.btnCalTempRepeat)
        Me.gbCalTemp.Controls.Add(Me.btnCancelCalibTemperature)
        Me.gbCalTemp.Location = New System.Drawing.Point(8, 10)
        Me.gbCalTemp.Name = "gbCalTemp"
        Me.gbCalTemp.Size = New System.Drawing.Size(396, 111)
        Me.gbCalTemp.TabIndex = 0
        Me.gbCalTemp.Text = "Temperature Calibration"
        '
        'Label359
        '
        Me.Label359.Location = New System.Drawing.Point(8, 20)
        Me.Label359.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label359.Name = "Label359"
        Me.Label359.Size = New System.Drawing.Size(100, 21)
        Me.Label359.TabIndex = 0
        Me.Label359.Text = "Point 1:"
        '
        'txtCalTempP1
        '
        Me.txtCalTempP1.Location = New System.Drawing.Point(114, 20)
        Me.txtCalTempP1.Name = "txtCalTempP1"
        Me.txtCalTempP1.Size = New System.Drawing.Size(100, 20)
        Me.txtCalTempP1.TabIndex = 1
        '
        'lbTempUnit5
        '
        Me.lbTempUnit5.Location = New System.Drawing.Point(220, 20)
        Me.lbTempUnit5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTempUnit5.Name = "lbTempUnit5"
        Me.lbTempUnit5.Size = New System.Drawing.Size(60, 21)
        Me.lbTempUnit5.TabIndex = 2
        Me.lbTempUnit5.Text = ""
        '
        'btnCalTempP1
        '
        Me.btnCalTempP1.Location = New System.Drawing.Point(286, 20)
        Me.btnCalTempP1.Name = "btnCalTempP1"
        Me.btnCalTempP1.Size = New System.Drawing.Size(100, 23)
        Me.btnCalTempP1.TabIndex = 3
        Me.btnCalTempP1.Text = "Set point 1"
        Me.btnCalTempP1.UseVisualStyleBackColor = True
        '
        'lbTempCalibP2
        '
        Me.lbTempCalibP2.Location = New System.Drawing.Point(8, 49)
        Me.lbTempCalibP2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTempCalibP2.Name = "lbTempCalibP2"
        Me.lbTempCalibP2.Size = New System.Drawing.Size(100, 21)
        Me.lbTempCalibP2.TabIndex = 4
        Me.lbTempCalibP2.Text = "Point 2:"
        '
        'txtCalTempP2
        '
        Me.txtCalTempP2.Location = New System.Drawing.Point(114, 49)
        Me.txtCalTempP2.Name = "txtCalTempP2"
        Me.txtCalTempP2.Size = New System.Drawing.Size(100, 20)
        Me.txtCalTempP2.TabIndex = 5
        '
        'lbTempUnit6
        '
        Me.lbTempUnit6.Location = New System.Drawing.Point(220, 49)
        Me.lbTempUnit6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTempUnit6.Name = "lbTempUnit6"
        Me.lbTempUnit6.Size = New System.Drawing.Size(60, 21)
        Me.lbTempUnit6.TabIndex = 6
        Me.lbTempUnit6.Text = ""
        '
        'btnCalTempP2
        '
        Me.btnCalTempP2.Location = New System.Drawing.Point(286, 49)
        Me.btnCalTempP2.Name = "btnCalTempP2"
        Me.btnCalTempP2.Size = New System.Drawing.Size(100, 23)
        Me.btnCalTempP2.TabIndex = 7
        Me.btnCalTempP2.Text = "Set point 2"
        Me.btnCalTempP2.UseVisualStyleBackColor = True
        '
        'btnCalTempRepeat
        '
        Me.btnCalTempRepeat.Location = New System.Drawing.Point(8, 78)
        Me.btnCalTempRepeat.Name = "btnCalTempRepeat"
        Me.btnCalTempRepeat.Size = New System.Drawing.Size(100, 23)
        Me.btnCalTempRepeat.TabIndex = 8
        Me.btnCalTempRepeat.Text = "Repeat"
        Me.btnCalTempRepeat.UseVisualStyleBackColor = True
        '
        'btnCancelCalibTemperature
        '
        Me.btnCancelCalibTemperature.Location = New System.Drawing.Point(114, 78)
        Me.btnCancelCalibTemperature.Name = "btnCancelCalibTemperature"
        Me.btnCancelCalibTemperature.Size = New System.Drawing.Size(100, 23)
        Me.btnCancelCalibTemperature.TabIndex = 9
        Me.btnCancelCalibTemperature.Text = "Cancel"
        Me.btnCancelCalibTemperature.UseVisualStyleBackColor = True
        '
        'Label360
        '
        Me.Label360.Location = New System.Drawing.Point(8, 127)
        Me.Label360.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label360.Name = "Label360"
        Me.Label360.Size = New System.Drawing.Size(100, 21)
        Me.Label360.TabIndex = 1
        Me.Label360.Text = "Reference:"
        '
        'txtCalTempRef
        '
        Me.txtCalTempRef.Location = New System.Drawing.Point(114, 127)
        Me.txtCalTempRef.Name = "txtCalTempRef"
        Me.txtCalTempRef.Size = New System.Drawing.Size(100, 20)
        Me.txtCalTempRef.TabIndex = 2
        '
        'lbTempUnit3
        '
        Me.lbTempUnit3.Location = New System.Drawing.Point(220, 127)
        Me.lbTempUnit3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTempUnit3.Name = "lbTempUnit3"
        Me.lbTempUnit3.Size = New System.Drawing.Size(60, 21)
        Me.lbTempUnit3.TabIndex = 3
        Me.lbTempUnit3.Text = ""
        '
        'Label361
        '
        Me.Label361.Location = New System.Drawing.Point(8, 154)
        Me.Label361.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label361.Name = "Label361"
        Me.Label361.Size = New System.Drawing.Size(100, 21)
        Me.Label361.TabIndex = 4
        Me.Label361.Text = "Device:"
        '
        'txtCalTempDevice
        '
        Me.txtCalTempDevice.Location = New System.Drawing.Point(114, 154)
        Me.txtCalTempDevice.Name = "txtCalTempDevice"
        Me.txtCalTempDevice.Size = New System.Drawing.Size(100, 20)
        Me.txtCalTempDevice.TabIndex = 5
        '
        'lbTempUnit4
        '
        Me.lbTempUnit4.Location = New System.Drawing.Point(220, 154)
        Me.lbTempUnit4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTempUnit4.Name = "lbTempUnit4"
        Me.lbTempUnit4.Size = New System.Drawing.Size(60, 21)
        Me.lbTempUnit4.TabIndex = 6
        Me.lbTempUnit4.Text = ""
        '
        'btnCalTempTest
        '
        Me.btnCalTempTest.Location = New System.Drawing.Point(286, 154)
        Me.btnCalTempTest.Name = "btnCalTempTest"
        Me.btnCalTempTest.Size = New System.Drawing.Size(100, 23)
        Me.btnCalTempTest.TabIndex = 7
        Me.btnCalTempTest.Text = "Test"
        Me.btnCalTempTest.UseVisualStyleBackColor = True
        '
        'Label362
        '
        Me.Label362.Location = New System.Drawing.Point(8, 183)
        Me.Label362.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label362.Name = "Label362"
        Me.Label362.Size = New System.Drawing.Size(100, 21)
        Me.Label362.TabIndex = 8
        Me.Label362.Text = "Error:"
        '
        'lblCalTempError
        '
        Me.lblCalTempError.Location = New System.Drawing.Point(114, 183)
        Me.lblCalTempError.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCalTempError.Name = "lblCalTempError"
        Me.lblCalTempError.Size = New System.Drawing.Size(200, 21)
        Me.lblCalTempError.TabIndex = 9
        Me.lblCalTempError.Text = ""
        '
        'Label363
        '
        Me.Label363.Location = New System.Drawing.Point(8, 210)
        Me.Label363.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label363.Name = "Label363"
        Me.Label363.Size = New System.Drawing.Size(130, 21)
        Me.Label363.TabIndex = 10
        Me.Label363.Text = "Live gas temperature:"
        '
        'lbCalLiveReadingTempGas
        '
        Me.lbCalLiveReadingTempGas.Location = New System.Drawing.Point(144, 210)
        Me.lbCalLiveReadingTempGas.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbCalLiveReadingTempGas.Name = "lbCalLiveReadingTempGas"
        Me.lbCalLiveReadingTempGas.Size = New System.Drawing.Size(250, 21)
        Me.lbCalLiveReadingTempGas.TabIndex = 11
        Me.lbCalLiveReadingTempGas.Text = ""
        '
        'lbMsgCalibTemperature
        '
        Me.lbMsgCalibTemperature.Location = New System.Drawing.Point(8, 237)
        Me.lbMsgCalibTemperature.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMsgCalibTemperature.Name = "lbMsgCalibTemperature"
        Me.lbMsgCalibTemperature.Size = New System.Drawing.Size(600, 60)
        Me.lbMsgCalibTemperature.TabIndex = 12
        Me.lbMsgCalibTemperature.Text = ""
        '
        'lblCalTemp
        '
        Me.lblCalTemp.Location = New System.Drawing.Point(8, 303)
        Me.lblCalTemp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCalTemp.Visible = False
        Me.lblCalTemp.Name = "lblCalTemp"
        Me.lblCalTemp.Size = New System.Drawing.Size(300, 21)
        Me.lblCalTemp.TabIndex = 13
        Me.lblCalTemp.Text = "Temperature calibration complete."
        '
        'tpCal7
        '
        Me.tpCal7.Controls.Add(Me.Label364)
        Me.tpCal7.Controls.Add(Me.txtCalCaseP1)
        Me.tpCal7.Controls.Add(Me.lbTempUnit7)
        Me.tpCal7.Controls.Add(Me.btnCalCaseP1)
        Me.tpCal7.Controls.Add(Me.Label365)
        Me.tpCal7.Controls.Add(Me.txtCalCaseP2)
        Me.tpCal7.Controls.Add(Me.lbTempUnit8)
        Me.tpCal7.Controls.Add(Me.btnCalCaseP2)
        Me.tpCal7.Controls.Add(Me.btnCalCaseRepeat)
        Me.tpCal7.Controls.Add(Me.Label366)
        Me.tpCal7.Controls.Add(Me.lbCalLiveReadingTempCase)
        Me.tpCal7.Controls.Add(Me.lbMsgCalibTemperatureCase)
        Me.tpCal7.Controls.Add(Me.lblCalCase)
        Me.tpCal7.Location = New System.Drawing.Point(4, 22)
        Me.tpCal7.AutoScroll = True
        Me.tpCal7.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCal7.UseVisualStyleBackColor = True
        Me.tpCal7.Name = "tpCal7"
        Me.tpCal7.Size = New System.Drawing.Size(652, 394)
        Me.tpCal7.TabIndex = 6
        Me.tpCal7.Text = "7 Case temp."
        '
        'Label364
        '
        Me.Label364.Location = New System.Drawing.Point(8, 10)
        Me.Label364.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label364.Name = "Label364"
        Me.Label364.Size = New System.Drawing.Size(100, 21)
        Me.Label364.TabIndex = 0
        Me.Label364.Text = "Point 1:"
        '
        'txtCalCaseP1
        '
        Me.txtCalCaseP1.Location = New System.Drawing.Point(114, 10)
        Me.txtCalCaseP1.Name = "txtCalCaseP1"
        Me.txtCalCaseP1.Size = New System.Drawing.Size(100, 20)
        Me.txtCalCaseP1.TabIndex = 1
        '
        'lbTempUnit7
        '
        Me.lbTempUnit7.Location = New System.Drawing.Point(220, 10)
        Me.lbTempUnit7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTempUnit7.Name = "lbTempUnit7"
        Me.lbTempUnit7.Size = New System.Drawing.Size(60, 21)
        Me.lbTempUnit7.TabIndex = 2
        Me.lbTempUnit7.Text = ""
        '
        'btnCalCaseP1
        '
        Me.btnCalCaseP1.Location = New System.Drawing.Point(286, 10)
        Me.btnCalCaseP1.Name = "btnCalCaseP1"
        Me.btnCalCaseP1.Size = New System.Drawing.Size(100, 23)
        Me.btnCalCaseP1.TabIndex = 3
        Me.btnCalCaseP1.Text = "Set point 1"
        Me.btnCalCaseP1.UseVisualStyleBackColor = True
        '
        'Label365
        '
        Me.Label365.Location = New System.Drawing.Point(8, 39)
        Me.Label365.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label365.Name = "Label365"
        Me.Label365.Size = New System.Drawing.Size(100, 21)
        Me.Label365.TabIndex = 4
        Me.Label365.Text = "Point 2:"
        '
        'txtCalCaseP2
        '
        Me.txtCalCaseP2.Location = New System.Drawing.Point(114, 39)
        Me.txtCalCaseP2.Name = "txtCalCaseP2"
        Me.txtCalCaseP2.Size = New System.Drawing.Size(100, 20)
        Me.txtCalCaseP2.TabIndex = 5
        '
        'lbTempUnit8
        '
        Me.lbTempUnit8.Location = New System.Drawing.Point(220, 39)
        Me.lbTempUnit8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTempUnit8.Name = "lbTempUnit8"
        Me.lbTempUnit8.Size = New System.Drawing.Size(60, 21)
        Me.lbTempUnit8.TabIndex = 6
        Me.lbTempUnit8.Text = ""
        '
        'btnCalCaseP2
        '
        Me.btnCalCaseP2.Location = New System.Drawing.Point(286, 39)
        Me.btnCalCaseP2.Name = "btnCalCaseP2"
        Me.btnCalCaseP2.Size = New System.Drawing.Size(100, 23)
        Me.btnCalCaseP2.TabIndex = 7
        Me.btnCalCaseP2.Text = "Set point 2"
        Me.btnCalCaseP2.UseVisualStyleBackColor = True
        '
        'btnCalCaseRepeat
        '
        Me.btnCalCaseRepeat.Location = New System.Drawing.Point(8, 68)
        Me.btnCalCaseRepeat.Name = "btnCalCaseRepeat"
        Me.btnCalCaseRepeat.Size = New System.Drawing.Size(100, 23)
        Me.btnCalCaseRepeat.TabIndex = 8
        Me.btnCalCaseRepeat.Text = "Repeat"
        Me.btnCalCaseRepeat.UseVisualStyleBackColor = True
        '
        'Label366
        '
        Me.Label366.Location = New System.Drawing.Point(8, 97)
        Me.Label366.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label366.Name = "Label366"
        Me.Label366.Size = New System.Drawing.Size(140, 21)
        Me.Label366.TabIndex = 9
        Me.Label366.Text = "Live case temperature:"
        '
        'lbCalLiveReadingTempCase
        '
        Me.lbCalLiveReadingTempCase.Location = New System.Drawing.Point(154, 97)
        Me.lbCalLiveReadingTempCase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbCalLiveReadingTempCase.Name = "lbCalLiveReadingTempCase"
        Me.lbCalLiveReadingTempCase.Size = New System.Drawing.Size(250, 21)
        Me.lbCalLiveReadingTempCase.TabIndex = 10
        Me.lbCalLiveReadingTempCase.Text = ""
        '
        'lbMsgCalibTemperatureCase
        '
        Me.lbMsgCalibTemperatureCase.Location = New System.Drawing.Point(8, 124)
        Me.lbMsgCalibTemperatureCase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMsgCalibTemperatureCase.Name = "lbMsgCalibTemperatureCase"
        Me.lbMsgCalibTemperatureCase.Size = New System.Drawing.Size(600, 60)
        Me.lbMsgCalibTemperatureCase.TabIndex = 11
        Me.lbMsgCalibTemperatureCase.Text = ""
        '
        'lblCalCase
        '
        Me.lblCalCase.Location = New System.Drawing.Point(8, 190)
        Me.lblCalCase.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCalCase.Visible = False
        Me.lblCalCase.Name = "lblCalCase"
        Me.lblCalCase.Size = New System.Drawing.Size(300, 21)
        Me.lblCalCase.TabIndex = 12
        Me.lblCalCase.Text = "Case temperature calibration complete."
        '
        'tpCal8
        '
        Me.tpCal8.Controls.Add(Me.Label367)
        Me.tpCal8.Controls.Add(Me.txtCalAuxP1)
        Me.tpCal8.Controls.Add(Me.lblPressUnit7)
        Me.tpCal8.Controls.Add(Me.btnCalAuxP1)
        Me.tpCal8.Controls.Add(Me.Label368)
        Me.tpCal8.Controls.Add(Me.txtCalAuxP2)
        Me.tpCal8.Controls.Add(Me.lblPressUnit8)
        Me.tpCal8.Controls.Add(Me.btnCalAuxP2)
        Me.tpCal8.Controls.Add(Me.btnCalAuxRepeat)
        Me.tpCal8.Controls.Add(Me.Label369)
        Me.tpCal8.Controls.Add(Me.lbCalLiveReadingPressAux)
        Me.tpCal8.Controls.Add(Me.lbMsgCalibPressureAux)
        Me.tpCal8.Controls.Add(Me.lblCalAux)
        Me.tpCal8.Location = New System.Drawing.Point(4, 22)
        Me.tpCal8.AutoScroll = True
        Me.tpCal8.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCal8.UseVisualStyleBackColor = True
        Me.tpCal8.Name = "tpCal8"
        Me.tpCal8.Size = New System.Drawing.Size(652, 394)
        Me.tpCal8.TabIndex = 7
        Me.tpCal8.Text = "8 Aux pressure"
        '
        'Label367
        '
        Me.Label367.Location = New System.Drawing.Point(8, 10)
        Me.Label367.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label367.Name = "Label367"
        Me.Label367.Size = New System.Drawing.Size(100, 21)
        Me.Label367.TabIndex = 0
        Me.Label367.Text = "Point 1:"
        '
        'txtCalAuxP1
        '
        Me.txtCalAuxP1.Location = New System.Drawing.Point(114, 10)
        Me.txtCalAuxP1.Name = "txtCalAuxP1"
        Me.txtCalAuxP1.Size = New System.Drawing.Size(100, 20)
        Me.txtCalAuxP1.TabIndex = 1
        '
        'lblPressUnit7
        '
        Me.lblPressUnit7.Location = New System.Drawing.Point(220, 10)
        Me.lblPressUnit7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPressUnit7.Name = "lblPressUnit7"
        Me.lblPressUnit7.Size = New System.Drawing.Size(60, 21)
        Me.lblPressUnit7.TabIndex = 2
        Me.lblPressUnit7.Text = ""
        '
        'btnCalAuxP1
        '
        Me.btnCalAuxP1.Location = New System.Drawing.Point(286, 10)
        Me.btnCalAuxP1.Name = "btnCalAuxP1"
        Me.btnCalAuxP1.Size = New System.Drawing.Size(100, 23)
        Me.btnCalAuxP1.TabIndex = 3
        Me.btnCalAuxP1.Text = "Set point 1"
        Me.btnCalAuxP1.UseVisualStyleBackColor = True
        '
        'Label368
        '
        Me.Label368.Location = New System.Drawing.Point(8, 39)
        Me.Label368.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label368.Name = "Label368"
        Me.Label368.Size = New System.Drawing.Size(100, 21)
        Me.Label368.TabIndex = 4
        Me.Label368.Text = "Point 2:"
        '
        'txtCalAuxP2
        '
        Me.txtCalAuxP2.Location = New System.Drawing.Point(114, 39)
        Me.txtCalAuxP2.Name = "txtCalAuxP2"
        Me.txtCalAuxP2.Size = New System.Drawing.Size(100, 20)
        Me.txtCalAuxP2.TabIndex = 5
        '
        'lblPressUnit8
        '
        Me.lblPressUnit8.Location = New System.Drawing.Point(220, 39)
        Me.lblPressUnit8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPressUnit8.Name = "lblPressUnit8"
        Me.lblPressUnit8.Size = New System.Drawing.Size(60, 21)
        Me.lblPressUnit8.TabIndex = 6
        Me.lblPressUnit8.Text = ""
        '
        'btnCalAuxP2
        '
        Me.btnCalAuxP2.Location = New System.Drawing.Point(286, 39)
        Me.btnCalAuxP2.Name = "btnCalAuxP2"
        Me.btnCalAuxP2.Size = New System.Drawing.Size(100, 23)
        Me.btnCalAuxP2.TabIndex = 7
        Me.btnCalAuxP2.Text = "Set point 2"
        Me.btnCalAuxP2.UseVisualStyleBackColor = True
        '
        'btnCalAuxRepeat
        '
        Me.btnCalAuxRepeat.Location = New System.Drawing.Point(8, 68)
        Me.btnCalAuxRepeat.Name = "btnCalAuxRepeat"
        Me.btnCalAuxRepeat.Size = New System.Drawing.Size(100, 23)
        Me.btnCalAuxRepeat.TabIndex = 8
        Me.btnCalAuxRepeat.Text = "Repeat"
        Me.btnCalAuxRepeat.UseVisualStyleBackColor = True
        '
        'Label369
        '
        Me.Label369.Location = New System.Drawing.Point(8, 97)
        Me.Label369.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label369.Name = "Label369"
        Me.Label369.Size = New System.Drawing.Size(140, 21)
        Me.Label369.TabIndex = 9
        Me.Label369.Text = "Live aux pressure:"
        '
        'lbCalLiveReadingPressAux
        '
        Me.lbCalLiveReadingPressAux.Location = New System.Drawing.Point(154, 97)
        Me.lbCalLiveReadingPressAux.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbCalLiveReadingPressAux.Name = "lbCalLiveReadingPressAux"
        Me.lbCalLiveReadingPressAux.Size = New System.Drawing.Size(250, 21)
        Me.lbCalLiveReadingPressAux.TabIndex = 10
        Me.lbCalLiveReadingPressAux.Text = ""
        '
        'lbMsgCalibPressureAux
        '
        Me.lbMsgCalibPressureAux.Location = New System.Drawing.Point(8, 124)
        Me.lbMsgCalibPressureAux.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMsgCalibPressureAux.Name = "lbMsgCalibPressureAux"
        Me.lbMsgCalibPressureAux.Size = New System.Drawing.Size(600, 60)
        Me.lbMsgCalibPressureAux.TabIndex = 11
        Me.lbMsgCalibPressureAux.Text = ""
        '
        'lblCalAux
        '
        Me.lblCalAux.Location = New System.Drawing.Point(8, 190)
        Me.lblCalAux.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCalAux.Visible = False
        Me.lblCalAux.Name = "lblCalAux"
        Me.lblCalAux.Size = New System.Drawing.Size(300, 21)
        Me.lblCalAux.TabIndex = 12
        Me.lblCalAux.Text = "Aux pressure calibration complete."
        '
        'tpCal9
        '
        Me.tpCal9.Controls.Add(Me.Label370)
        Me.tpCal9.Controls.Add(Me.txtCalDepRefTemp)
        Me.tpCal9.Controls.Add(Me.lbTempUnit9)
        Me.tpCal9.Controls.Add(Me.Label371)
        Me.tpCal9.Controls.Add(Me.txtCalDepRefPress)
        Me.tpCal9.Controls.Add(Me.lblPressUnit9)
        Me.tpCal9.Controls.Add(Me.btnCalDepUpdate)
        Me.tpCal9.Controls.Add(Me.btnCalDepCalc)
        Me.tpCal9.Controls.Add(Me.lvCalDepResults)
        Me.tpCal9.Controls.Add(Me.lblCalDepError)
        Me.tpCal9.Location = New System.Drawing.Point(4, 22)
        Me.tpCal9.AutoScroll = True
        Me.tpCal9.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCal9.UseVisualStyleBackColor = True
        Me.tpCal9.Name = "tpCal9"
        Me.tpCal9.Size = New System.Drawing.Size(652, 394)
        Me.tpCal9.TabIndex = 8
        Me.tpCal9.Text = "9 Volume test"
        '
        'Label370
        '
        Me.Label370.Location = New System.Drawing.Point(8, 10)
        Me.Label370.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label370.Name = "Label370"
        Me.Label370.Size = New System.Drawing.Size(150, 21)
        Me.Label370.TabIndex = 0
        Me.Label370.Text = "Reference temperature:"
        '
        'txtCalDepRefTemp
        '
        Me.txtCalDepRefTemp.Location = New System.Drawing.Point(164, 10)
        Me.txtCalDepRefTemp.Name = "txtCalDepRefTemp"
        Me.txtCalDepRefTemp.Size = New System.Drawing.Size(100, 20)
        Me.txtCalDepRefTemp.TabIndex = 1
        '
        'lbTempUnit9
        '
        Me.lbTempUnit9.Location = New System.Drawing.Point(270, 10)
        Me.lbTempUnit9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTempUnit9.Name = "lbTempUnit9"
        Me.lbTempUnit9.Size = New System.Drawing.Size(60, 21)
        Me.lbTempUnit9.TabIndex = 2
        Me.lbTempUnit9.Text = ""
        '
        'Label371
        '
        Me.Label371.Location = New System.Drawing.Point(8, 37)
        Me.Label371.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label371.Name = "Label371"
        Me.Label371.Size = New System.Drawing.Size(150, 21)
        Me.Label371.TabIndex = 3
        Me.Label371.Text = "Reference pressure:"
        '
        'txtCalDepRefPress
        '
        Me.txtCalDepRefPress.Location = New System.Drawing.Point(164, 37)
        Me.txtCalDepRefPress.Name = "txtCalDepRefPress"
        Me.txtCalDepRefPress.Size = New System.Drawing.Size(100, 20)
        Me.txtCalDepRefPress.TabIndex = 4
        '
        'lblPressUnit9
        '
        Me.lblPressUnit9.Location = New System.Drawing.Point(270, 37)
        Me.lblPressUnit9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPressUnit9.Name = "lblPressUnit9"
        Me.lblPressUnit9.Size = New System.Drawing.Size(60, 21)
        Me.lblPressUnit9.TabIndex = 5
        Me.lblPressUnit9.Text = ""
        '
        'btnCalDepUpdate
        '
        Me.btnCalDepUpdate.Location = New System.Drawing.Point(8, 64)
        Me.btnCalDepUpdate.Name = "btnCalDepUpdate"
        Me.btnCalDepUpdate.Size = New System.Drawing.Size(100, 23)
        Me.btnCalDepUpdate.TabIndex = 6
        Me.btnCalDepUpdate.Text = "Update"
        Me.btnCalDepUpdate.UseVisualStyleBackColor = True
        '
        'btnCalDepCalc
        '
        Me.btnCalDepCalc.Location = New System.Drawing.Point(114, 64)
        Me.btnCalDepCalc.Name = "btnCalDepCalc"
        Me.btnCalDepCalc.Size = New System.Drawing.Size(100, 23)
        Me.btnCalDepCalc.TabIndex = 7
        Me.btnCalDepCalc.Text = "Calculate"
        Me.btnCalDepCalc.UseVisualStyleBackColor = True
        '
        'lvCalDepResults
        '
        Me.lvCalDepResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader20, Me.ColumnHeader21, Me.ColumnHeader22})
        Me.lvCalDepResults.Location = New System.Drawing.Point(8, 93)
        Me.lvCalDepResults.FullRowSelect = True
        Me.lvCalDepResults.HideSelection = False
        Me.lvCalDepResults.UseCompatibleStateImageBehavior = False
        Me.lvCalDepResults.View = System.Windows.Forms.View.Details
        Me.lvCalDepResults.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem14, ListViewItem15, ListViewItem16, ListViewItem17, ListViewItem18, ListViewItem19})
        Me.lvCalDepResults.Name = "lvCalDepResults"
        Me.lvCalDepResults.Size = New System.Drawing.Size(460, 160)
        Me.lvCalDepResults.TabIndex = 8
        '
        'ColumnHeader20
        '
        Me.ColumnHeader20.Text = ""
        Me.ColumnHeader20.Width = 160
        '
        'ColumnHeader21
        '
        Me.ColumnHeader21.Text = "Reference"
        Me.ColumnHeader21.Width = 140
        '
        'ColumnHeader22
        '
        Me.ColumnHeader22.Text = "Device"
        Me.ColumnHeader22.Width = 140
        '
        'lblCalDepError
        '
        Me.lblCalDepError.Location = New System.Drawing.Point(8, 259)
        Me.lblCalDepError.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblCalDepError.Name = "lblCalDepError"
        Me.lblCalDepError.Size = New System.Drawing.Size(300, 21)
        Me.lblCalDepError.TabIndex = 9
        Me.lblCalDepError.Text = "?"
        '
        'tpCal10
        '
        Me.tpCal10.Controls.Add(Me.Label372)
        Me.tpCal10.Controls.Add(Me.txtCalIndexDepart)
        Me.tpCal10.Controls.Add(Me.btnCalDepReadings)
        Me.tpCal10.Controls.Add(Me.Label373)
        Me.tpCal10.Controls.Add(Me.lbDeviceTimeCal)
        Me.tpCal10.Controls.Add(Me.lvCalDepartureSnapshot)
        Me.tpCal10.Controls.Add(Me.Label374)
        Me.tpCal10.Controls.Add(Me.txtCalDepComments)
        Me.tpCal10.Location = New System.Drawing.Point(4, 22)
        Me.tpCal10.AutoScroll = True
        Me.tpCal10.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCal10.UseVisualStyleBackColor = True
        Me.tpCal10.Name = "tpCal10"
        Me.tpCal10.Size = New System.Drawing.Size(652, 394)
        Me.tpCal10.TabIndex = 9
        Me.tpCal10.Text = "10 Departure"
        '
        'Label372
        '
        Me.Label372.Location = New System.Drawing.Point(8, 10)
        Me.Label372.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label372.Name = "Label372"
        Me.Label372.Size = New System.Drawing.Size(120, 21)
        Me.Label372.TabIndex = 0
        Me.Label372.Text = "Meter index:"
        '
        'txtCalIndexDepart
        '
        Me.txtCalIndexDepart.Location = New System.Drawing.Point(134, 10)
        Me.txtCalIndexDepart.Name = "txtCalIndexDepart"
        Me.txtCalIndexDepart.Size = New System.Drawing.Size(160, 20)
        Me.txtCalIndexDepart.TabIndex = 1
        '
        'btnCalDepReadings
        '
        Me.btnCalDepReadings.Location = New System.Drawing.Point(300, 10)
        Me.btnCalDepReadings.Name = "btnCalDepReadings"
        Me.btnCalDepReadings.Size = New System.Drawing.Size(120, 23)
        Me.btnCalDepReadings.TabIndex = 2
        Me.btnCalDepReadings.Text = "Take readings"
        Me.btnCalDepReadings.UseVisualStyleBackColor = True
        '
        'Label373
        '
        Me.Label373.Location = New System.Drawing.Point(8, 39)
        Me.Label373.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label373.Name = "Label373"
        Me.Label373.Size = New System.Drawing.Size(120, 21)
        Me.Label373.TabIndex = 3
        Me.Label373.Text = "Device time:"
        '
        'lbDeviceTimeCal
        '
        Me.lbDeviceTimeCal.Location = New System.Drawing.Point(134, 39)
        Me.lbDeviceTimeCal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDeviceTimeCal.Name = "lbDeviceTimeCal"
        Me.lbDeviceTimeCal.Size = New System.Drawing.Size(250, 21)
        Me.lbDeviceTimeCal.TabIndex = 4
        Me.lbDeviceTimeCal.Text = ""
        '
        'lvCalDepartureSnapshot
        '
        Me.lvCalDepartureSnapshot.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader23, Me.ColumnHeader24})
        Me.lvCalDepartureSnapshot.Location = New System.Drawing.Point(8, 66)
        Me.lvCalDepartureSnapshot.FullRowSelect = True
        Me.lvCalDepartureSnapshot.HideSelection = False
        Me.lvCalDepartureSnapshot.UseCompatibleStateImageBehavior = False
        Me.lvCalDepartureSnapshot.View = System.Windows.Forms.View.Details
        Me.lvCalDepartureSnapshot.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem20, ListViewItem21, ListViewItem22, ListViewItem23, ListViewItem24, ListViewItem25, ListViewItem26})
        Me.lvCalDepartureSnapshot.Name = "lvCalDepartureSnapshot"
        Me.lvCalDepartureSnapshot.Size = New System.Drawing.Size(440, 180)
        Me.lvCalDepartureSnapshot.TabIndex = 5
        '
        'ColumnHeader23
        '
        Me.ColumnHeader23.Text = "Reading"
        Me.ColumnHeader23.Width = 200
        '
        'ColumnHeader24
        '
        Me.ColumnHeader24.Text = "Value"
        Me.ColumnHeader24.Width = 200
        '
        'Label374
        '
        Me.Label374.Location = New System.Drawing.Point(8, 252)
        Me.Label374.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label374.Name = "Label374"
        Me.Label374.Size = New System.Drawing.Size(120, 21)
        Me.Label374.TabIndex = 6
        Me.Label374.Text = "Comments:"
        '
        'txtCalDepComments
        '
        Me.txtCalDepComments.Location = New System.Drawing.Point(8, 279)
        Me.txtCalDepComments.Multiline = True
        Me.txtCalDepComments.Name = "txtCalDepComments"
        Me.txtCalDepComments.Size = New System.Drawing.Size(440, 60)
        Me.txtCalDepComments.TabIndex = 7
        '
        'btnCalBack
        '
        Me.btnCalBack.Location = New System.Drawing.Point(10, 465)
        Me.btnCalBack.Name = "btnCalBack"
        Me.btnCalBack.Size = New System.Drawing.Size(100, 23)
        Me.btnCalBack.TabIndex = 5
        Me.btnCalBack.Text = "< Back"
        Me.btnCalBack.UseVisualStyleBackColor = True
        '
        'btnCalNext
        '
        Me.btnCalNext.Location = New System.Drawing.Point(116, 465)
        Me.btnCalNext.Name = "btnCalNext"
        Me.btnCalNext.Size = New System.Drawing.Size(100, 23)
        Me.btnCalNext.TabIndex = 6
        Me.btnCalNext.Text = "Next >"
        Me.btnCalNext.UseVisualStyleBackColor = True
        '
        'btnCalSkip
        '
        Me.btnCalSkip.Location = New System.Drawing.Point(222, 465)
        Me.btnCalSkip.Name = "btnCalSkip"
        Me.btnCalSkip.Size = New System.Drawing.Size(100, 23)
        Me.btnCalSkip.TabIndex = 7
        Me.btnCalSkip.Text = "Skip"
        Me.btnCalSkip.UseVisualStyleBackColor = True
        '
        'pageConfiguration
        '
        Me.pageConfiguration.Controls.Add(Me.tabConfiguration)
        Me.pageConfiguration.Location = New System.Drawing.Point(4, 22)
        Me.pageConfiguration.AutoScroll = True
        Me.pageConfiguration.Padding = New System.Windows.Forms.Padding(3)
        Me.pageConfiguration.UseVisualStyleBackColor = True
        Me.pageConfiguration.Name = "pageConfiguration"
        Me.pageConfiguration.Size = New System.Drawing.Size(902, 708)
        Me.pageConfiguration.TabIndex = 5
        Me.pageConfiguration.Text = "Configuration"
        '
        'tabConfiguration
        '
        Me.tabConfiguration.Controls.Add(Me.tpConfGeneral)
        Me.tabConfiguration.Controls.Add(Me.tpConfAccess)
        Me.tabConfiguration.Controls.Add(Me.tpConfDisplay)
        Me.tabConfiguration.Controls.Add(Me.tpConfModem)
        Me.tabConfiguration.Controls.Add(Me.tpConfMessages)
        Me.tabConfiguration.Controls.Add(Me.tpConfSampler)
        Me.tabConfiguration.Controls.Add(Me.tpConfPulseOutput)
        Me.tabConfiguration.Controls.Add(Me.tpConfTransducer)
        Me.tabConfiguration.Controls.Add(Me.tpConfEmailSchedule)
        Me.tabConfiguration.Controls.Add(Me.tpConfWakeup)
        Me.tabConfiguration.Controls.Add(Me.tpConfStreaming)
        Me.tabConfiguration.Controls.Add(Me.tpConfReportFormat)
        Me.tabConfiguration.Controls.Add(Me.tpConfInline)
        Me.tabConfiguration.Location = New System.Drawing.Point(3, 3)
        Me.tabConfiguration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabConfiguration.Name = "tabConfiguration"
        Me.tabConfiguration.Size = New System.Drawing.Size(896, 702)
        Me.tabConfiguration.TabIndex = 0
        '
        'tpConfGeneral
        '
        Me.tpConfGeneral.Controls.Add(Me.gbConfGenDevice)
        Me.tpConfGeneral.Controls.Add(Me.gbConfGenTime)
        Me.tpConfGeneral.Controls.Add(Me.gbConfGenModbus)
        Me.tpConfGeneral.Controls.Add(Me.gbConfGenDialOut)
        Me.tpConfGeneral.Controls.Add(Me.gbBattery)
        Me.tpConfGeneral.Controls.Add(Me.gbConfGenFirmware)
        Me.tpConfGeneral.Controls.Add(Me.btnConfGenUpdate)
        Me.tpConfGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tpConfGeneral.AutoScroll = True
        Me.tpConfGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfGeneral.UseVisualStyleBackColor = True
        Me.tpConfGeneral.Name = "tpConfGeneral"
        Me.tpConfGeneral.Size = New System.Drawing.Size(888, 676)
        Me.tpConfGeneral.TabIndex = 0
        Me.tpConfGeneral.Text = "General"
        '
        'gbConfGenDevice
        '
        Me.gbConfGenDevice.Controls.Add(Me.Label375)
        Me.gbConfGenDevice.Controls.Add(Me.txtConfGenSerial)
        Me.gbConfGenDevice.Controls.Add(Me.btnEnableSerialChange)
        Me.gbConfGenDevice.Controls.Add(Me.Label183)
        Me.gbConfGenDevice.Controls.Add(Me.txtConfGenUncorrected)
        Me.gbConfGenDevice.Controls.Add(Me.Label119)
        Me.gbConfGenDevice.Controls.Add(Me.Label184)
        Me.gbConfGenDevice.Controls.Add(Me.txtConfGenCorrected)
        Me.gbConfGenDevice.Controls.Add(Me.Label120)
        Me.gbConfGenDevice.Controls.Add(Me.Label136)
        Me.gbConfGenDevice.Controls.Add(Me.numConfGenStartingHr)
        Me.gbConfGenDevice.Controls.Add(Me.lbBuildDate)
        Me.gbConfGenDevice.Controls.Add(Me.dateConfGenBuildDate)
        Me.gbConfGenDevice.Controls.Add(Me.lbBatteryReplaceDate)
        Me.gbConfGenDevice.Controls.Add(Me.dateConfGenBatteryReplaced)
        Me.gbConfGenDevice.Location = New System.Drawing.Point(8, 8)
        Me.gbConfGenDevice.Name = "gbConfGenDevice"
        Me.gbConfGenDevice.Size = New System.Drawing.Size(350, 188)
        Me.gbConfGenDevice.TabIndex = 0
        Me.gbConfGenDevice.Text = "Device"
        '
        'Label375
        '
        Me.Label375.Location = New System.Drawing.Point(8, 20)
        Me.Label375.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label375.Name = "Label375"
        Me.Label375.Size = New System.Drawing.Size(130, 21)
        Me.Label375.TabIndex = 0
        Me.Label375.Text = "Serial number:"
        '
        'txtConfGenSerial
        '
        Me.txtConfGenSerial.Location = New System.Drawing.Point(144, 20)
        Me.txtConfGenSerial.Enabled = False
        Me.txtConfGenSerial.Name = "txtConfGenSerial"
        Me.txtConfGenSerial.Size = New System.Drawing.Size(120, 20)
        Me.txtConfGenSerial.TabIndex = 1
        '
        'btnEnableSerialChange
        '
        Me.btnEnableSerialChange.Location = New System.Drawing.Point(270, 20)
        Me.btnEnableSerialChange.Visible = False
        Me.btnEnableSerialChange.Name = "btnEnableSerialChange"
        Me.btnEnableSerialChange.Size = New System.Drawing.Size(70, 23)
        Me.btnEnableSerialChange.TabIndex = 2
        Me.btnEnableSerialChange.Text = "Change"
        Me.btnEnableSerialChange.UseVisualStyleBackColor = True
        '
        'Label183
        '
        Me.Label183.Location = New System.Drawing.Point(8, 49)
        Me.Label183.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label183.Enabled = False
        Me.Label183.Name = "Label183"
        Me.Label183.Size = New System.Drawing.Size(130, 21)
        Me.Label183.TabIndex = 3
        Me.Label183.Text = "Uncorrected volume:"
        '
        'txtConfGenUncorrected
        '
        Me.txtConfGenUncorrected.Location = New System.Drawing.Point(144, 49)
        Me.txtConfGenUncorrected.Enabled = False
        Me.txtConfGenUncorrected.Name = "txtConfGenUncorrected"
        Me.txtConfGenUncorrected.Size = New System.Drawing.Size(120, 20)
        Me.txtConfGenUncorrected.TabIndex = 4
        '
        'Label119
        '
        Me.Label119.Location = New System.Drawing.Point(270, 49)
        Me.Label119.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label119.Enabled = False
        Me.Label119.Name = "Label119"
        Me.Label119.Size = New System.Drawing.Size(40, 21)
        Me.Label119.TabIndex = 5
        Me.Label119.Text = "m3"
        '
        'Label184
        '
        Me.Label184.Location = New System.Drawing.Point(8, 76)
        Me.Label184.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label184.Enabled = False
        Me.Label184.Name = "Label184"
        Me.Label184.Size = New System.Drawing.Size(130, 21)
        Me.Label184.TabIndex = 6
        Me.Label184.Text = "Corrected volume:"
        '
        'txtConfGenCorrected
        '
        Me.txtConfGenCorrected.Location = New System.Drawing.Point(144, 76)
        Me.txtConfGenCorrected.Enabled = False
        Me.txtConfGenCorrected.Name = "txtConfGenCorrected"
        Me.txtConfGenCorrected.Size = New System.Drawing.Size(120, 20)
        Me.txtConfGenCorrected.TabIndex = 7
        '
        'Label120
        '
        Me.Label120.Location = New System.Drawing.Point(270, 76)
        Me.Label120.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label120.Enabled = False
        Me.Label120.Name = "Label120"
        Me.Label120.Size = New System.Drawing.Size(40, 21)
        Me.Label120.TabIndex = 8
        Me.Label120.Text = "m3"
        '
        'Label136
        '
        Me.Label136.Location = New System.Drawing.Point(8, 103)
        Me.Label136.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label136.Enabled = False
        Me.Label136.Name = "Label136"
        Me.Label136.Size = New System.Drawing.Size(130, 21)
        Me.Label136.TabIndex = 9
        Me.Label136.Text = "Gas day start hour:"
        '
        'numConfGenStartingHr
        '
        Me.numConfGenStartingHr.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.numConfGenStartingHr.Location = New System.Drawing.Point(144, 103)
        Me.numConfGenStartingHr.Enabled = False
        Me.numConfGenStartingHr.Name = "numConfGenStartingHr"
        Me.numConfGenStartingHr.Size = New System.Drawing.Size(60, 20)
        Me.numConfGenStartingHr.TabIndex = 10
        '
        'lbBuildDate
        '
        Me.lbBuildDate.Location = New System.Drawing.Point(8, 130)
        Me.lbBuildDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbBuildDate.Name = "lbBuildDate"
        Me.lbBuildDate.Size = New System.Drawing.Size(130, 21)
        Me.lbBuildDate.TabIndex = 11
        Me.lbBuildDate.Text = "Build date:"
        '
        'dateConfGenBuildDate
        '
        Me.dateConfGenBuildDate.Location = New System.Drawing.Point(144, 130)
        Me.dateConfGenBuildDate.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dateConfGenBuildDate.Name = "dateConfGenBuildDate"
        Me.dateConfGenBuildDate.Size = New System.Drawing.Size(110, 20)
        Me.dateConfGenBuildDate.TabIndex = 12
        '
        'lbBatteryReplaceDate
        '
        Me.lbBatteryReplaceDate.Location = New System.Drawing.Point(8, 157)
        Me.lbBatteryReplaceDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbBatteryReplaceDate.Name = "lbBatteryReplaceDate"
        Me.lbBatteryReplaceDate.Size = New System.Drawing.Size(130, 21)
        Me.lbBatteryReplaceDate.TabIndex = 13
        Me.lbBatteryReplaceDate.Text = "Batt. replaced:"
        '
        'dateConfGenBatteryReplaced
        '
        Me.dateConfGenBatteryReplaced.Location = New System.Drawing.Point(144, 157)
        Me.dateConfGenBatteryReplaced.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dateConfGenBatteryReplaced.Name = "dateConfGenBatteryReplaced"
        Me.dateConfGenBatteryReplaced.Size = New System.Drawing.Size(110, 20)
        Me.dateConfGenBatteryReplaced.TabIndex = 14
        '
        'gbConfGenTime
        '
        Me.gbConfGenTime.Controls.Add(Me.lbDeviceTimeConfGen)
        Me.gbConfGenTime.Controls.Add(Me.Label376)
        Me.gbConfGenTime.Controls.Add(Me.timeConfGenDeviceDate)
        Me.gbConfGenTime.Controls.Add(Me.Label377)
        Me.gbConfGenTime.Controls.Add(Me.timeConfGenDeviceTime)
        Me.gbConfGenTime.Controls.Add(Me.btnConfGenSyncTime)
        Me.gbConfGenTime.Location = New System.Drawing.Point(364, 8)
        Me.gbConfGenTime.Name = "gbConfGenTime"
        Me.gbConfGenTime.Size = New System.Drawing.Size(268, 134)
        Me.gbConfGenTime.TabIndex = 1
        Me.gbConfGenTime.Text = "Device time"
        '
        'lbDeviceTimeConfGen
        '
        Me.lbDeviceTimeConfGen.Location = New System.Drawing.Point(8, 20)
        Me.lbDeviceTimeConfGen.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbDeviceTimeConfGen.Name = "lbDeviceTimeConfGen"
        Me.lbDeviceTimeConfGen.Size = New System.Drawing.Size(250, 21)
        Me.lbDeviceTimeConfGen.TabIndex = 0
        Me.lbDeviceTimeConfGen.Text = ""
        '
        'Label376
        '
        Me.Label376.Location = New System.Drawing.Point(8, 47)
        Me.Label376.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label376.Name = "Label376"
        Me.Label376.Size = New System.Drawing.Size(60, 21)
        Me.Label376.TabIndex = 1
        Me.Label376.Text = "Date:"
        '
        'timeConfGenDeviceDate
        '
        Me.timeConfGenDeviceDate.Location = New System.Drawing.Point(74, 47)
        Me.timeConfGenDeviceDate.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.timeConfGenDeviceDate.Name = "timeConfGenDeviceDate"
        Me.timeConfGenDeviceDate.Size = New System.Drawing.Size(110, 20)
        Me.timeConfGenDeviceDate.TabIndex = 2
        '
        'Label377
        '
        Me.Label377.Location = New System.Drawing.Point(8, 74)
        Me.Label377.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label377.Name = "Label377"
        Me.Label377.Size = New System.Drawing.Size(60, 21)
        Me.Label377.TabIndex = 3
        Me.Label377.Text = "Time:"
        '
        'timeConfGenDeviceTime
        '
        Me.timeConfGenDeviceTime.Location = New System.Drawing.Point(74, 74)
        Me.timeConfGenDeviceTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.timeConfGenDeviceTime.ShowUpDown = True
        Me.timeConfGenDeviceTime.Name = "timeConfGenDeviceTime"
        Me.timeConfGenDeviceTime.Size = New System.Drawing.Size(110, 20)
        Me.timeConfGenDeviceTime.TabIndex = 4
        '
        'btnConfGenSyncTime
        '
        Me.btnConfGenSyncTime.Location = New System.Drawing.Point(8, 101)
        Me.btnConfGenSyncTime.Enabled = False
        Me.btnConfGenSyncTime.Name = "btnConfGenSyncTime"
        Me.btnConfGenSyncTime.Size = New System.Drawing.Size(110, 23)
        Me.btnConfGenSyncTime.TabIndex = 5
        Me.btnConfGenSyncTime.Text = "Synchronise..."
        Me.btnConfGenSyncTime.UseVisualStyleBackColor = True
        '
        'gbConfGenModbus
        '
        Me.gbConfGenModbus.Controls.Add(Me.cbConfGenModBusEn)
        Me.gbConfGenModbus.Controls.Add(Me.Label378)
        Me.gbConfGenModbus.Controls.Add(Me.ddModbusProtocol)
        Me.gbConfGenModbus.Controls.Add(Me.Label172)
        Me.gbConfGenModbus.Controls.Add(Me.txtConfGenModBusId)
        Me.gbConfGenModbus.Location = New System.Drawing.Point(8, 202)
        Me.gbConfGenModbus.Name = "gbConfGenModbus"
        Me.gbConfGenModbus.Size = New System.Drawing.Size(254, 105)
        Me.gbConfGenModbus.TabIndex = 2
        Me.gbConfGenModbus.Text = "Modbus"
        '
        'cbConfGenModBusEn
        '
        Me.cbConfGenModBusEn.Location = New System.Drawing.Point(8, 20)
        Me.cbConfGenModBusEn.Enabled = False
        Me.cbConfGenModBusEn.Name = "cbConfGenModBusEn"
        Me.cbConfGenModBusEn.Size = New System.Drawing.Size(150, 21)
        Me.cbConfGenModBusEn.TabIndex = 0
        Me.cbConfGenModBusEn.Text = "Modbus enabled"
        Me.cbConfGenModBusEn.UseVisualStyleBackColor = True
        '
        'Label378
        '
        Me.Label378.Location = New System.Drawing.Point(8, 47)
        Me.Label378.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label378.Name = "Label378"
        Me.Label378.Size = New System.Drawing.Size(130, 21)
        Me.Label378.TabIndex = 1
        Me.Label378.Text = "Protocol:"
        '
        'ddModbusProtocol
        '
        Me.ddModbusProtocol.Items.AddRange(New Object() {"RTU", "ASCII"})
        Me.ddModbusProtocol.Location = New System.Drawing.Point(144, 47)
        Me.ddModbusProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddModbusProtocol.FormattingEnabled = True
        Me.ddModbusProtocol.Enabled = False
        Me.ddModbusProtocol.Name = "ddModbusProtocol"
        Me.ddModbusProtocol.Size = New System.Drawing.Size(100, 21)
        Me.ddModbusProtocol.TabIndex = 2
        '
        'Label172
        '
        Me.Label172.Location = New System.Drawing.Point(8, 74)
        Me.Label172.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label172.Enabled = False
        Me.Label172.Name = "Label172"
        Me.Label172.Size = New System.Drawing.Size(130, 21)
        Me.Label172.TabIndex = 3
        Me.Label172.Text = "Slave ID:"
        '
        'txtConfGenModBusId
        '
        Me.txtConfGenModBusId.Location = New System.Drawing.Point(144, 74)
        Me.txtConfGenModBusId.Enabled = False
        Me.txtConfGenModBusId.Name = "txtConfGenModBusId"
        Me.txtConfGenModBusId.Size = New System.Drawing.Size(60, 20)
        Me.txtConfGenModBusId.TabIndex = 4
        '
        'gbConfGenDialOut
        '
        Me.gbConfGenDialOut.Controls.Add(Me.Label274)
        Me.gbConfGenDialOut.Controls.Add(Me.ddDialOutTime)
        Me.gbConfGenDialOut.Controls.Add(Me.dialOutTelemetryTest)
        Me.gbConfGenDialOut.Controls.Add(Me.Label275)
        Me.gbConfGenDialOut.Controls.Add(Me.txtModemInitString)
        Me.gbConfGenDialOut.Location = New System.Drawing.Point(268, 202)
        Me.gbConfGenDialOut.Name = "gbConfGenDialOut"
        Me.gbConfGenDialOut.Size = New System.Drawing.Size(344, 80)
        Me.gbConfGenDialOut.TabIndex = 3
        Me.gbConfGenDialOut.Text = "Dial-out"
        '
        'Label274
        '
        Me.Label274.Location = New System.Drawing.Point(8, 20)
        Me.Label274.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label274.Enabled = False
        Me.Label274.Name = "Label274"
        Me.Label274.Size = New System.Drawing.Size(120, 21)
        Me.Label274.TabIndex = 0
        Me.Label274.Text = "Dial-out time:"
        '
        'ddDialOutTime
        '
        Me.ddDialOutTime.Items.AddRange(New Object() {"00:00", "00:10", "00:20", "00:30", "00:40", "00:50", "01:00", "01:10", "01:20", "01:30", "01:40", "01:50", "02:00", "02:10", "02:20", "02:30", "02:40", "02:50", "03:00", "03:10", "03:20", "03:30", "03:40", "03:50", "04:00", "04:10", "04:20", "04:30", "04:40", "04:50", "05:00", "05:10", "05:20", "05:30", "05:40", "05:50", "06:00", "06:10", "06:20", "06:30", "06:40", "06:50", "07:00", "07:10", "07:20", "07:30", "07:40", "07:50", "08:00", "08:10", "08:20", "08:30", "08:40", "08:50", "09:00", "09:10", "09:20", "09:30", "09:40", "09:50", "10:00", "10:10", "10:20", "10:30", "10:40", "10:50", "11:00", "11:10", "11:20", "11:30", "11:40", "11:50", "12:00", "12:10", "12:20", "12:30", "12:40", "12:50", "13:00", "13:10", "13:20", "13:30", "13:40", "13:50", "14:00", "14:10", "14:20", "14:30", "14:40", "14:50", "15:00", "15:10", "15:20", "15:30", "15:40", "15:50", "16:00", "16:10", "16:20", "16:30", "16:40", "16:50", "17:00", "17:10", "17:20", "17:30", "17:40", "17:50", "18:00", "18:10", "18:20", "18:30", "18:40", "18:50", "19:00", "19:10", "19:20", "19:30", "19:40", "19:50", "20:00", "20:10", "20:20", "20:30", "20:40", "20:50", "21:00", "21:10", "21:20", "21:30", "21:40", "21:50", "22:00", "22:10", "22:20", "22:30", "22:40", "22:50", "23:00", "23:10", "23:20", "23:30", "23:40", "23:50", "Off"})
        Me.ddDialOutTime.Location = New System.Drawing.Point(134, 20)
        Me.ddDialOutTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddDialOutTime.FormattingEnabled = True
        Me.ddDialOutTime.Enabled = False
        Me.ddDialOutTime.Name = "ddDialOutTime"
        Me.ddDialOutTime.Size = New System.Drawing.Size(80, 21)
        Me.ddDialOutTime.TabIndex = 1
        '
        'dialOutTelemetryTest
        '
        Me.dialOutTelemetryTest.Location = New System.Drawing.Point(220, 20)
        Me.dialOutTelemetryTest.Enabled = False
        Me.dialOutTelemetryTest.Name = "dialOutTelemetryTest"
        Me.dialOutTelemetryTest.Size = New System.Drawing.Size(110, 23)
        Me.dialOutTelemetryTest.TabIndex = 2
        Me.dialOutTelemetryTest.Text = "Test telemetry"
        Me.dialOutTelemetryTest.UseVisualStyleBackColor = True
        '
        'Label275
        '
        Me.Label275.Location = New System.Drawing.Point(8, 49)
        Me.Label275.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label275.Enabled = False
        Me.Label275.Name = "Label275"
        Me.Label275.Size = New System.Drawing.Size(120, 21)
        Me.Label275.TabIndex = 3
        Me.Label275.Text = "Modem init string:"
        '
        'txtModemInitString
        '
        Me.txtModemInitString.Location = New System.Drawing.Point(134, 49)
        Me.txtModemInitString.Enabled = False
        Me.txtModemInitString.Name = "txtModemInitString"
        Me.txtModemInitString.Size = New System.Drawing.Size(200, 20)
        Me.txtModemInitString.TabIndex = 4
        '
        'gbBattery
        '
        Me.gbBattery.Controls.Add(Me.Label64)
        Me.gbBattery.Controls.Add(Me.cbBatteryType)
        Me.gbBattery.Controls.Add(Me.btnBatteryReplaceMode)
        Me.gbBattery.Location = New System.Drawing.Point(8, 313)
        Me.gbBattery.Name = "gbBattery"
        Me.gbBattery.Size = New System.Drawing.Size(380, 53)
        Me.gbBattery.TabIndex = 4
        Me.gbBattery.Text = "Battery"
        '
        'Label64
        '
        Me.Label64.Location = New System.Drawing.Point(8, 20)
        Me.Label64.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label64.Enabled = False
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(100, 21)
        Me.Label64.TabIndex = 0
        Me.Label64.Text = "Battery type:"
        '
        'cbBatteryType
        '
        Me.cbBatteryType.Items.AddRange(New Object() {"Type 0", "Type 1"})
        Me.cbBatteryType.Location = New System.Drawing.Point(114, 20)
        Me.cbBatteryType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbBatteryType.FormattingEnabled = True
        Me.cbBatteryType.Enabled = False
        Me.cbBatteryType.Name = "cbBatteryType"
        Me.cbBatteryType.Size = New System.Drawing.Size(100, 21)
        Me.cbBatteryType.TabIndex = 1
        '
        'btnBatteryReplaceMode
        '
        Me.btnBatteryReplaceMode.Location = New System.Drawing.Point(220, 20)
        Me.btnBatteryReplaceMode.Enabled = False
        Me.btnBatteryReplaceMode.Name = "btnBatteryReplaceMode"
        Me.btnBatteryReplaceMode.Size = New System.Drawing.Size(150, 23)
        Me.btnBatteryReplaceMode.TabIndex = 2
        Me.btnBatteryReplaceMode.Text = "Battery replace mode"
        Me.btnBatteryReplaceMode.UseVisualStyleBackColor = True
        '
        'gbConfGenFirmware
        '
        Me.gbConfGenFirmware.Controls.Add(Me.btnUpgradeFirmware)
        Me.gbConfGenFirmware.Controls.Add(Me.btnDowngradeFirmware)
        Me.gbConfGenFirmware.Controls.Add(Me.btnUpdateFirmware)
        Me.gbConfGenFirmware.Controls.Add(Me.btnDevReboot)
        Me.gbConfGenFirmware.Location = New System.Drawing.Point(394, 313)
        Me.gbConfGenFirmware.Name = "gbConfGenFirmware"
        Me.gbConfGenFirmware.Size = New System.Drawing.Size(446, 53)
        Me.gbConfGenFirmware.TabIndex = 5
        Me.gbConfGenFirmware.Text = "Firmware"
        '
        'btnUpgradeFirmware
        '
        Me.btnUpgradeFirmware.Location = New System.Drawing.Point(8, 20)
        Me.btnUpgradeFirmware.Enabled = False
        Me.btnUpgradeFirmware.Name = "btnUpgradeFirmware"
        Me.btnUpgradeFirmware.Size = New System.Drawing.Size(100, 23)
        Me.btnUpgradeFirmware.TabIndex = 0
        Me.btnUpgradeFirmware.Text = "Upgrade..."
        Me.btnUpgradeFirmware.UseVisualStyleBackColor = True
        '
        'btnDowngradeFirmware
        '
        Me.btnDowngradeFirmware.Location = New System.Drawing.Point(114, 20)
        Me.btnDowngradeFirmware.Enabled = False
        Me.btnDowngradeFirmware.Name = "btnDowngradeFirmware"
        Me.btnDowngradeFirmware.Size = New System.Drawing.Size(100, 23)
        Me.btnDowngradeFirmware.TabIndex = 1
        Me.btnDowngradeFirmware.Text = "Downgrade..."
        Me.btnDowngradeFirmware.UseVisualStyleBackColor = True
        '
        'btnUpdateFirmware
        '
        Me.btnUpdateFirmware.Location = New System.Drawing.Point(220, 20)
        Me.btnUpdateFirmware.Name = "btnUpdateFirmware"
        Me.btnUpdateFirmware.Size = New System.Drawing.Size(110, 23)
        Me.btnUpdateFirmware.TabIndex = 2
        Me.btnUpdateFirmware.Text = "Update firmware"
        Me.btnUpdateFirmware.UseVisualStyleBackColor = True
        '
        'btnDevReboot
        '
        Me.btnDevReboot.Location = New System.Drawing.Point(336, 20)
        Me.btnDevReboot.Enabled = False
        Me.btnDevReboot.Name = "btnDevReboot"
        Me.btnDevReboot.Size = New System.Drawing.Size(100, 23)
        Me.btnDevReboot.TabIndex = 3
        Me.btnDevReboot.Text = "Reboot device"
        Me.btnDevReboot.UseVisualStyleBackColor = True
        '
        'btnConfGenUpdate
        '
        Me.btnConfGenUpdate.Location = New System.Drawing.Point(8, 372)
        Me.btnConfGenUpdate.Enabled = False
        Me.btnConfGenUpdate.Name = "btnConfGenUpdate"
        Me.btnConfGenUpdate.Size = New System.Drawing.Size(100, 23)
        Me.btnConfGenUpdate.TabIndex = 6
        Me.btnConfGenUpdate.Text = "Update"
        Me.btnConfGenUpdate.UseVisualStyleBackColor = True
        '
        'tpConfAccess
        '
        Me.tpConfAccess.Controls.Add(Me.Label379)
        Me.tpConfAccess.Controls.Add(Me.cbConfAccUsers)
        Me.tpConfAccess.Controls.Add(Me.Label380)
        Me.tpConfAccess.Controls.Add(Me.txtConfAccPass1)
        Me.tpConfAccess.Controls.Add(Me.Label381)
        Me.tpConfAccess.Controls.Add(Me.txtConfAccPass2)
        Me.tpConfAccess.Controls.Add(Me.Label382)
        Me.tpConfAccess.Controls.Add(Me.clbConfAccPermissions)
        Me.tpConfAccess.Controls.Add(Me.btnConfAccUpdate)
        Me.tpConfAccess.Location = New System.Drawing.Point(4, 22)
        Me.tpConfAccess.AutoScroll = True
        Me.tpConfAccess.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfAccess.UseVisualStyleBackColor = True
        Me.tpConfAccess.Name = "tpConfAccess"
        Me.tpConfAccess.Size = New System.Drawing.Size(888, 676)
        Me.tpConfAccess.TabIndex = 1
        Me.tpConfAccess.Text = "Access control"
        '
        'Label379
        '
        Me.Label379.Location = New System.Drawing.Point(8, 8)
        Me.Label379.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label379.Name = "Label379"
        Me.Label379.Size = New System.Drawing.Size(130, 21)
        Me.Label379.TabIndex = 0
        Me.Label379.Text = "User:"
        '
        'cbConfAccUsers
        '
        Me.cbConfAccUsers.Items.AddRange(New Object() {"(none)", "Anonymous", "User 1 (on-site servicing)", "User 2 (remote audit)", "Administrator"})
        Me.cbConfAccUsers.Location = New System.Drawing.Point(144, 8)
        Me.cbConfAccUsers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfAccUsers.FormattingEnabled = True
        Me.cbConfAccUsers.Enabled = False
        Me.cbConfAccUsers.Name = "cbConfAccUsers"
        Me.cbConfAccUsers.Size = New System.Drawing.Size(200, 21)
        Me.cbConfAccUsers.TabIndex = 1
        '
        'Label380
        '
        Me.Label380.Location = New System.Drawing.Point(8, 35)
        Me.Label380.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label380.Name = "Label380"
        Me.Label380.Size = New System.Drawing.Size(130, 21)
        Me.Label380.TabIndex = 2
        Me.Label380.Text = "Password:"
        '
        'txtConfAccPass1
        '
        Me.txtConfAccPass1.Location = New System.Drawing.Point(144, 35)
        Me.txtConfAccPass1.Tag = ""
        Me.txtConfAccPass1.UseSystemPasswordChar = True
        Me.txtConfAccPass1.Name = "txtConfAccPass1"
        Me.txtConfAccPass1.Size = New System.Drawing.Size(160, 20)
        Me.txtConfAccPass1.TabIndex = 3
        '
        'Label381
        '
        Me.Label381.Location = New System.Drawing.Point(8, 62)
        Me.Label381.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label381.Name = "Label381"
        Me.Label381.Size = New System.Drawing.Size(130, 21)
        Me.Label381.TabIndex = 4
        Me.Label381.Text = "Confirm password:"
        '
        'txtConfAccPass2
        '
        Me.txtConfAccPass2.Location = New System.Drawing.Point(144, 62)
        Me.txtConfAccPass2.UseSystemPasswordChar = True
        Me.txtConfAccPass2.Name = "txtConfAccPass2"
        Me.txtConfAccPass2.Size = New System.Drawing.Size(160, 20)
        Me.txtConfAccPass2.TabIndex = 5
        '
        'Label382
        '
        Me.Label382.Location = New System.Drawing.Point(8, 89)
        Me.Label382.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label382.Name = "Label382"
        Me.Label382.Size = New System.Drawing.Size(130, 21)
        Me.Label382.TabIndex = 6
        Me.Label382.Text = "Permissions:"
        '
        'clbConfAccPermissions
        '
        Me.clbConfAccPermissions.Items.AddRange(New Object() {"Read", "Clear event log", "Clear alarms", "Clear profile", "Configure alarms", "Calibrate", "Configure date/time", "Access files", "Reload applications"})
        Me.clbConfAccPermissions.Location = New System.Drawing.Point(144, 89)
        Me.clbConfAccPermissions.CheckOnClick = True
        Me.clbConfAccPermissions.FormattingEnabled = True
        Me.clbConfAccPermissions.Name = "clbConfAccPermissions"
        Me.clbConfAccPermissions.Size = New System.Drawing.Size(220, 150)
        Me.clbConfAccPermissions.TabIndex = 7
        '
        'btnConfAccUpdate
        '
        Me.btnConfAccUpdate.Location = New System.Drawing.Point(8, 245)
        Me.btnConfAccUpdate.Enabled = False
        Me.btnConfAccUpdate.Name = "btnConfAccUpdate"
        Me.btnConfAccUpdate.Size = New System.Drawing.Size(100, 23)
        Me.btnConfAccUpdate.TabIndex = 8
        Me.btnConfAccUpdate.Text = "Update"
        Me.btnConfAccUpdate.UseVisualStyleBackColor = True
        '
        'tpConfDisplay
        '
        Me.tpConfDisplay.Controls.Add(Me.Label140)
        Me.tpConfDisplay.Controls.Add(Me.lbConfDisplayModes)
        Me.tpConfDisplay.Controls.Add(Me.btnConfDisplayModesUp)
        Me.tpConfDisplay.Controls.Add(Me.btnConfDisplayModesDown)
        Me.tpConfDisplay.Controls.Add(Me.Label141)
        Me.tpConfDisplay.Controls.Add(Me.txtConfDisplayTimeout)
        Me.tpConfDisplay.Controls.Add(Me.Label169)
        Me.tpConfDisplay.Controls.Add(Me.Label142)
        Me.tpConfDisplay.Controls.Add(Me.txtConfDisplayExtentedHold)
        Me.tpConfDisplay.Controls.Add(Me.Label170)
        Me.tpConfDisplay.Controls.Add(Me.Label383)
        Me.tpConfDisplay.Controls.Add(Me.sbConfDisplayExtentedTimeout)
        Me.tpConfDisplay.Controls.Add(Me.lblConfDisplayExtentedTimeout)
        Me.tpConfDisplay.Controls.Add(Me.Label384)
        Me.tpConfDisplay.Controls.Add(Me.cbConfDisplayExtentedTimeout)
        Me.tpConfDisplay.Controls.Add(Me.btnConfUpdateDisplay)
        Me.tpConfDisplay.Location = New System.Drawing.Point(4, 22)
        Me.tpConfDisplay.AutoScroll = True
        Me.tpConfDisplay.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfDisplay.UseVisualStyleBackColor = True
        Me.tpConfDisplay.Name = "tpConfDisplay"
        Me.tpConfDisplay.Size = New System.Drawing.Size(888, 676)
        Me.tpConfDisplay.TabIndex = 2
        Me.tpConfDisplay.Text = "Display"
        '
        'Label140
        '
        Me.Label140.Location = New System.Drawing.Point(8, 8)
        Me.Label140.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label140.Enabled = False
        Me.Label140.Name = "Label140"
        Me.Label140.Size = New System.Drawing.Size(220, 21)
        Me.Label140.TabIndex = 0
        Me.Label140.Text = "Display modes (default is selected):"
        '
        'lbConfDisplayModes
        '
        Me.lbConfDisplayModes.Location = New System.Drawing.Point(8, 35)
        Me.lbConfDisplayModes.FormattingEnabled = True
        Me.lbConfDisplayModes.Enabled = False
        Me.lbConfDisplayModes.Name = "lbConfDisplayModes"
        Me.lbConfDisplayModes.Size = New System.Drawing.Size(200, 100)
        Me.lbConfDisplayModes.TabIndex = 1
        '
        'btnConfDisplayModesUp
        '
        Me.btnConfDisplayModesUp.Location = New System.Drawing.Point(214, 35)
        Me.btnConfDisplayModesUp.Enabled = False
        Me.btnConfDisplayModesUp.Name = "btnConfDisplayModesUp"
        Me.btnConfDisplayModesUp.Size = New System.Drawing.Size(70, 23)
        Me.btnConfDisplayModesUp.TabIndex = 2
        Me.btnConfDisplayModesUp.Text = "Up"
        Me.btnConfDisplayModesUp.UseVisualStyleBackColor = True
        '
        'btnConfDisplayModesDown
        '
        Me.btnConfDisplayModesDown.Location = New System.Drawing.Point(290, 35)
        Me.btnConfDisplayModesDown.Enabled = False
        Me.btnConfDisplayModesDown.Name = "btnConfDisplayModesDown"
        Me.btnConfDisplayModesDown.Size = New System.Drawing.Size(70, 23)
        Me.btnConfDisplayModesDown.TabIndex = 3
        Me.btnConfDisplayModesDown.Text = "Down"
        Me.btnConfDisplayModesDown.UseVisualStyleBackColor = True
        '
        'Label141
        '
        Me.Label141.Location = New System.Drawing.Point(8, 141)
        Me.Label141.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label141.Enabled = False
        Me.Label141.Name = "Label141"
        Me.Label141.Size = New System.Drawing.Size(180, 21)
        Me.Label141.TabIndex = 4
        Me.Label141.Text = "Button time-out:"
        '
        'txtConfDisplayTimeout
        '
        Me.txtConfDisplayTimeout.Location = New System.Drawing.Point(194, 141)
        Me.txtConfDisplayTimeout.Enabled = False
        Me.txtConfDisplayTimeout.Name = "txtConfDisplayTimeout"
        Me.txtConfDisplayTimeout.Size = New System.Drawing.Size(60, 20)
        Me.txtConfDisplayTimeout.TabIndex = 5
        '
        'Label169
        '
        Me.Label169.Location = New System.Drawing.Point(260, 141)
        Me.Label169.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label169.Enabled = False
        Me.Label169.Name = "Label169"
        Me.Label169.Size = New System.Drawing.Size(30, 21)
        Me.Label169.TabIndex = 6
        Me.Label169.Text = "s"
        '
        'Label142
        '
        Me.Label142.Location = New System.Drawing.Point(8, 168)
        Me.Label142.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label142.Enabled = False
        Me.Label142.Name = "Label142"
        Me.Label142.Size = New System.Drawing.Size(180, 21)
        Me.Label142.TabIndex = 7
        Me.Label142.Text = "Extended button hold action time:"
        '
        'txtConfDisplayExtentedHold
        '
        Me.txtConfDisplayExtentedHold.Location = New System.Drawing.Point(194, 168)
        Me.txtConfDisplayExtentedHold.Enabled = False
        Me.txtConfDisplayExtentedHold.Name = "txtConfDisplayExtentedHold"
        Me.txtConfDisplayExtentedHold.Size = New System.Drawing.Size(60, 20)
        Me.txtConfDisplayExtentedHold.TabIndex = 8
        '
        'Label170
        '
        Me.Label170.Location = New System.Drawing.Point(260, 168)
        Me.Label170.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label170.Enabled = False
        Me.Label170.Name = "Label170"
        Me.Label170.Size = New System.Drawing.Size(30, 21)
        Me.Label170.TabIndex = 9
        Me.Label170.Text = "s"
        '
        'Label383
        '
        Me.Label383.Location = New System.Drawing.Point(8, 195)
        Me.Label383.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label383.Name = "Label383"
        Me.Label383.Size = New System.Drawing.Size(180, 21)
        Me.Label383.TabIndex = 10
        Me.Label383.Text = "Extended button time-out:"
        '
        'sbConfDisplayExtentedTimeout
        '
        Me.sbConfDisplayExtentedTimeout.Location = New System.Drawing.Point(194, 195)
        Me.sbConfDisplayExtentedTimeout.LargeChange = 10
        Me.sbConfDisplayExtentedTimeout.Maximum = 72
        Me.sbConfDisplayExtentedTimeout.Enabled = False
        Me.sbConfDisplayExtentedTimeout.Name = "sbConfDisplayExtentedTimeout"
        Me.sbConfDisplayExtentedTimeout.Size = New System.Drawing.Size(200, 17)
        Me.sbConfDisplayExtentedTimeout.TabIndex = 11
        '
        'lblConfDisplayExtentedTimeout
        '
        Me.lblConfDisplayExtentedTimeout.Location = New System.Drawing.Point(400, 195)
        Me.lblConfDisplayExtentedTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblConfDisplayExtentedTimeout.Enabled = False
        Me.lblConfDisplayExtentedTimeout.Name = "lblConfDisplayExtentedTimeout"
        Me.lblConfDisplayExtentedTimeout.Size = New System.Drawing.Size(40, 21)
        Me.lblConfDisplayExtentedTimeout.TabIndex = 12
        Me.lblConfDisplayExtentedTimeout.Text = "0"
        '
        'Label384
        '
        Me.Label384.Location = New System.Drawing.Point(8, 222)
        Me.Label384.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label384.Name = "Label384"
        Me.Label384.Size = New System.Drawing.Size(180, 21)
        Me.Label384.TabIndex = 13
        Me.Label384.Text = "Boost active time:"
        '
        'cbConfDisplayExtentedTimeout
        '
        Me.cbConfDisplayExtentedTimeout.Items.AddRange(New Object() {"4.0 s", "6.7 s", "13.3 s", "26.6 s"})
        Me.cbConfDisplayExtentedTimeout.Location = New System.Drawing.Point(194, 222)
        Me.cbConfDisplayExtentedTimeout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfDisplayExtentedTimeout.FormattingEnabled = True
        Me.cbConfDisplayExtentedTimeout.Enabled = False
        Me.cbConfDisplayExtentedTimeout.Name = "cbConfDisplayExtentedTimeout"
        Me.cbConfDisplayExtentedTimeout.Size = New System.Drawing.Size(80, 21)
        Me.cbConfDisplayExtentedTimeout.TabIndex = 14
        '
        'btnConfUpdateDisplay
        '
        Me.btnConfUpdateDisplay.Location = New System.Drawing.Point(8, 249)
        Me.btnConfUpdateDisplay.Enabled = False
        Me.btnConfUpdateDisplay.Name = "btnConfUpdateDisplay"
        Me.btnConfUpdateDisplay.Size = New System.Drawing.Size(100, 23)
        Me.btnConfUpdateDisplay.TabIndex = 15
        Me.btnConfUpdateDisplay.Text = "Update"
        Me.btnConfUpdateDisplay.UseVisualStyleBackColor = True
        '
        'tpConfModem
        '
        Me.tpConfModem.Controls.Add(Me.Label143)
        Me.tpConfModem.Controls.Add(Me.txtConfModEmailSender)
        Me.tpConfModem.Controls.Add(Me.Label144)
        Me.tpConfModem.Controls.Add(Me.txtConfModSMTP)
        Me.tpConfModem.Controls.Add(Me.Label94)
        Me.tpConfModem.Controls.Add(Me.txtConfModSMTPUser)
        Me.tpConfModem.Controls.Add(Me.Label103)
        Me.tpConfModem.Controls.Add(Me.txtConfModSMTPPass)
        Me.tpConfModem.Controls.Add(Me.Label145)
        Me.tpConfModem.Controls.Add(Me.txtConfModRetries)
        Me.tpConfModem.Controls.Add(Me.Label147)
        Me.tpConfModem.Controls.Add(Me.txtConfModInactivityTimeout)
        Me.tpConfModem.Controls.Add(Me.Label148)
        Me.tpConfModem.Controls.Add(Me.txtConfModAPN)
        Me.tpConfModem.Controls.Add(Me.Label146)
        Me.tpConfModem.Controls.Add(Me.txtConfModEmailProfileRecipient)
        Me.tpConfModem.Controls.Add(Me.Label152)
        Me.tpConfModem.Controls.Add(Me.txtConfModEmailListAlarms)
        Me.tpConfModem.Controls.Add(Me.lbTestResultEmail)
        Me.tpConfModem.Controls.Add(Me.Label150)
        Me.tpConfModem.Controls.Add(Me.txtConfModSMSList)
        Me.tpConfModem.Controls.Add(Me.lbTestResultSMS)
        Me.tpConfModem.Controls.Add(Me.btnModemTestEmailSMS)
        Me.tpConfModem.Controls.Add(Me.Label173)
        Me.tpConfModem.Controls.Add(Me.lbEmailRetryDelayPwrExt)
        Me.tpConfModem.Controls.Add(Me.nudEmailRetryDelayPwrExt)
        Me.tpConfModem.Controls.Add(Me.cbUnitsEmailRetryDelayPwrExt)
        Me.tpConfModem.Controls.Add(Me.lbEmailRetryDelayPwrBatt)
        Me.tpConfModem.Controls.Add(Me.nudEmailRetryDelayPwrBatt)
        Me.tpConfModem.Controls.Add(Me.cbUnitsEmailRetryDelayPwrBatt)
        Me.tpConfModem.Controls.Add(Me.lbEmailRetryDelayPwrBattLow)
        Me.tpConfModem.Controls.Add(Me.nudEmailRetryDelayPwrBattLow)
        Me.tpConfModem.Controls.Add(Me.cbUnitsEmailRetryDelayPwrBattLow)
        Me.tpConfModem.Controls.Add(Me.chkConfModDialin)
        Me.tpConfModem.Controls.Add(Me.btnConfUpdateModem)
        Me.tpConfModem.Location = New System.Drawing.Point(4, 22)
        Me.tpConfModem.AutoScroll = True
        Me.tpConfModem.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfModem.UseVisualStyleBackColor = True
        Me.tpConfModem.Name = "tpConfModem"
        Me.tpConfModem.Size = New System.Drawing.Size(888, 676)
        Me.tpConfModem.TabIndex = 3
        Me.tpConfModem.Text = "Modem"
        '
        'Label143
        '
        Me.Label143.Location = New System.Drawing.Point(8, 8)
        Me.Label143.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label143.Enabled = False
        Me.Label143.Name = "Label143"
        Me.Label143.Size = New System.Drawing.Size(180, 21)
        Me.Label143.TabIndex = 0
        Me.Label143.Text = "E-mail sender:"
        '
        'txtConfModEmailSender
        '
        Me.txtConfModEmailSender.Location = New System.Drawing.Point(194, 8)
        Me.txtConfModEmailSender.Enabled = False
        Me.txtConfModEmailSender.Name = "txtConfModEmailSender"
        Me.txtConfModEmailSender.Size = New System.Drawing.Size(260, 20)
        Me.txtConfModEmailSender.TabIndex = 1
        '
        'Label144
        '
        Me.Label144.Location = New System.Drawing.Point(8, 33)
        Me.Label144.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label144.Enabled = False
        Me.Label144.Name = "Label144"
        Me.Label144.Size = New System.Drawing.Size(180, 21)
        Me.Label144.TabIndex = 2
        Me.Label144.Text = "SMTP server:"
        '
        'txtConfModSMTP
        '
        Me.txtConfModSMTP.Location = New System.Drawing.Point(194, 33)
        Me.txtConfModSMTP.Enabled = False
        Me.txtConfModSMTP.Name = "txtConfModSMTP"
        Me.txtConfModSMTP.Size = New System.Drawing.Size(260, 20)
        Me.txtConfModSMTP.TabIndex = 3
        '
        'Label94
        '
        Me.Label94.Location = New System.Drawing.Point(8, 58)
        Me.Label94.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label94.Enabled = False
        Me.Label94.Name = "Label94"
        Me.Label94.Size = New System.Drawing.Size(180, 21)
        Me.Label94.TabIndex = 4
        Me.Label94.Text = "SMTP user name:"
        '
        'txtConfModSMTPUser
        '
        Me.txtConfModSMTPUser.Location = New System.Drawing.Point(194, 58)
        Me.txtConfModSMTPUser.Enabled = False
        Me.txtConfModSMTPUser.Name = "txtConfModSMTPUser"
        Me.txtConfModSMTPUser.Size = New System.Drawing.Size(260, 20)
        Me.txtConfModSMTPUser.TabIndex = 5
        '
        'Label103
        '
        Me.Label103.Location = New System.Drawing.Point(8, 83)
        Me.Label103.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label103.Enabled = False
        Me.Label103.Name = "Label103"
        Me.Label103.Size = New System.Drawing.Size(180, 21)
        Me.Label103.TabIndex = 6
        Me.Label103.Text = "SMTP password:"
        '
        'txtConfModSMTPPass
        '
        Me.txtConfModSMTPPass.Location = New System.Drawing.Point(194, 83)
        Me.txtConfModSMTPPass.Enabled = False
        Me.txtConfModSMTPPass.Name = "txtConfModSMTPPass"
        Me.txtConfModSMTPPass.Size = New System.Drawing.Size(260, 20)
        Me.txtConfModSMTPPass.TabIndex = 7
        '
        'Label145
        '
        Me.Label145.Location = New System.Drawing.Point(8, 108)
        Me.Label145.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label145.Enabled = False
        Me.Label145.Name = "Label145"
        Me.Label145.Size = New System.Drawing.Size(180, 21)
        Me.Label145.TabIndex = 8
        Me.Label145.Text = "Alert max. retries:"
        '
        'txtConfModRetries
        '
        Me.txtConfModRetries.Location = New System.Drawing.Point(194, 108)
        Me.txtConfModRetries.Enabled = False
        Me.txtConfModRetries.Name = "txtConfModRetries"
        Me.txtConfModRetries.Size = New System.Drawing.Size(260, 20)
        Me.txtConfModRetries.TabIndex = 9
        '
        'Label147
        '
        Me.Label147.Location = New System.Drawing.Point(8, 133)
        Me.Label147.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label147.Enabled = False
        Me.Label147.Name = "Label147"
        Me.Label147.Size = New System.Drawing.Size(180, 21)
        Me.Label147.TabIndex = 10
        Me.Label147.Text = "Session inactivity time-out (s):"
        '
        'txtConfModInactivityTimeout
        '
        Me.txtConfModInactivityTimeout.Location = New System.Drawing.Point(194, 133)
        Me.txtConfModInactivityTimeout.Enabled = False
        Me.txtConfModInactivityTimeout.Name = "txtConfModInactivityTimeout"
        Me.txtConfModInactivityTimeout.Size = New System.Drawing.Size(260, 20)
        Me.txtConfModInactivityTimeout.TabIndex = 11
        '
        'Label148
        '
        Me.Label148.Location = New System.Drawing.Point(8, 158)
        Me.Label148.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label148.Enabled = False
        Me.Label148.Name = "Label148"
        Me.Label148.Size = New System.Drawing.Size(180, 21)
        Me.Label148.TabIndex = 12
        Me.Label148.Text = "Mobile APN:"
        '
        'txtConfModAPN
        '
        Me.txtConfModAPN.Location = New System.Drawing.Point(194, 158)
        Me.txtConfModAPN.Enabled = False
        Me.txtConfModAPN.Name = "txtConfModAPN"
        Me.txtConfModAPN.Size = New System.Drawing.Size(260, 20)
        Me.txtConfModAPN.TabIndex = 13
        '
        'Label146
        '
        Me.Label146.Location = New System.Drawing.Point(8, 183)
        Me.Label146.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label146.Enabled = False
        Me.Label146.Name = "Label146"
        Me.Label146.Size = New System.Drawing.Size(180, 21)
        Me.Label146.TabIndex = 14
        Me.Label146.Text = "Profile e-mail recipient:"
        '
        'txtConfModEmailProfileRecipient
        '
        Me.txtConfModEmailProfileRecipient.Location = New System.Drawing.Point(194, 183)
        Me.txtConfModEmailProfileRecipient.Enabled = False
        Me.txtConfModEmailProfileRecipient.Name = "txtConfModEmailProfileRecipient"
        Me.txtConfModEmailProfileRecipient.Size = New System.Drawing.Size(260, 20)
        Me.txtConfModEmailProfileRecipient.TabIndex = 15
        '
        'Label152
        '
        Me.Label152.Location = New System.Drawing.Point(8, 208)
        Me.Label152.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label152.Enabled = False
        Me.Label152.Name = "Label152"
        Me.Label152.Size = New System.Drawing.Size(180, 21)
        Me.Label152.TabIndex = 16
        Me.Label152.Text = "Alarm e-mail recipients:"
        '
        'txtConfModEmailListAlarms
        '
        Me.txtConfModEmailListAlarms.Location = New System.Drawing.Point(194, 208)
        Me.txtConfModEmailListAlarms.Multiline = True
        Me.txtConfModEmailListAlarms.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtConfModEmailListAlarms.Enabled = False
        Me.txtConfModEmailListAlarms.Name = "txtConfModEmailListAlarms"
        Me.txtConfModEmailListAlarms.Size = New System.Drawing.Size(260, 50)
        Me.txtConfModEmailListAlarms.TabIndex = 17
        '
        'lbTestResultEmail
        '
        Me.lbTestResultEmail.Location = New System.Drawing.Point(460, 208)
        Me.lbTestResultEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTestResultEmail.Enabled = False
        Me.lbTestResultEmail.Name = "lbTestResultEmail"
        Me.lbTestResultEmail.Size = New System.Drawing.Size(150, 21)
        Me.lbTestResultEmail.TabIndex = 18
        Me.lbTestResultEmail.Text = ""
        '
        'Label150
        '
        Me.Label150.Location = New System.Drawing.Point(8, 264)
        Me.Label150.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label150.Enabled = False
        Me.Label150.Name = "Label150"
        Me.Label150.Size = New System.Drawing.Size(180, 21)
        Me.Label150.TabIndex = 19
        Me.Label150.Text = "Alarm SMS recipients:"
        '
        'txtConfModSMSList
        '
        Me.txtConfModSMSList.Location = New System.Drawing.Point(194, 264)
        Me.txtConfModSMSList.Multiline = True
        Me.txtConfModSMSList.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtConfModSMSList.Enabled = False
        Me.txtConfModSMSList.Name = "txtConfModSMSList"
        Me.txtConfModSMSList.Size = New System.Drawing.Size(260, 50)
        Me.txtConfModSMSList.TabIndex = 20
        '
        'lbTestResultSMS
        '
        Me.lbTestResultSMS.Location = New System.Drawing.Point(460, 264)
        Me.lbTestResultSMS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTestResultSMS.Enabled = False
        Me.lbTestResultSMS.Name = "lbTestResultSMS"
        Me.lbTestResultSMS.Size = New System.Drawing.Size(150, 21)
        Me.lbTestResultSMS.TabIndex = 21
        Me.lbTestResultSMS.Text = ""
        '
        'btnModemTestEmailSMS
        '
        Me.btnModemTestEmailSMS.Location = New System.Drawing.Point(8, 320)
        Me.btnModemTestEmailSMS.Enabled = False
        Me.btnModemTestEmailSMS.Name = "btnModemTestEmailSMS"
        Me.btnModemTestEmailSMS.Size = New System.Drawing.Size(150, 23)
        Me.btnModemTestEmailSMS.TabIndex = 22
        Me.btnModemTestEmailSMS.Text = "Test e-mail / SMS..."
        Me.btnModemTestEmailSMS.UseVisualStyleBackColor = True
        '
        'Label173
        '
        Me.Label173.Location = New System.Drawing.Point(8, 349)
        Me.Label173.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label173.Enabled = False
        Me.Label173.Name = "Label173"
        Me.Label173.Size = New System.Drawing.Size(180, 21)
        Me.Label173.TabIndex = 23
        Me.Label173.Text = "Call / e-mail retry delay:"
        '
        'lbEmailRetryDelayPwrExt
        '
        Me.lbEmailRetryDelayPwrExt.Location = New System.Drawing.Point(8, 376)
        Me.lbEmailRetryDelayPwrExt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEmailRetryDelayPwrExt.Enabled = False
        Me.lbEmailRetryDelayPwrExt.Name = "lbEmailRetryDelayPwrExt"
        Me.lbEmailRetryDelayPwrExt.Size = New System.Drawing.Size(180, 21)
        Me.lbEmailRetryDelayPwrExt.TabIndex = 24
        Me.lbEmailRetryDelayPwrExt.Text = "External power:"
        '
        'nudEmailRetryDelayPwrExt
        '
        Me.nudEmailRetryDelayPwrExt.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudEmailRetryDelayPwrExt.Location = New System.Drawing.Point(194, 376)
        Me.nudEmailRetryDelayPwrExt.Enabled = False
        Me.nudEmailRetryDelayPwrExt.Name = "nudEmailRetryDelayPwrExt"
        Me.nudEmailRetryDelayPwrExt.Size = New System.Drawing.Size(60, 20)
        Me.nudEmailRetryDelayPwrExt.TabIndex = 25
        '
        'cbUnitsEmailRetryDelayPwrExt
        '
        Me.cbUnitsEmailRetryDelayPwrExt.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbUnitsEmailRetryDelayPwrExt.Location = New System.Drawing.Point(260, 376)
        Me.cbUnitsEmailRetryDelayPwrExt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbUnitsEmailRetryDelayPwrExt.FormattingEnabled = True
        Me.cbUnitsEmailRetryDelayPwrExt.Enabled = False
        Me.cbUnitsEmailRetryDelayPwrExt.Name = "cbUnitsEmailRetryDelayPwrExt"
        Me.cbUnitsEmailRetryDelayPwrExt.Size = New System.Drawing.Size(90, 21)
        Me.cbUnitsEmailRetryDelayPwrExt.TabIndex = 26
        '
        'lbEmailRetryDelayPwrBatt
        '
        Me.lbEmailRetryDelayPwrBatt.Location = New System.Drawing.Point(8, 401)
        Me.lbEmailRetryDelayPwrBatt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEmailRetryDelayPwrBatt.Enabled = False
        Me.lbEmailRetryDelayPwrBatt.Name = "lbEmailRetryDelayPwrBatt"
        Me.lbEmailRetryDelayPwrBatt.Size = New System.Drawing.Size(180, 21)
        Me.lbEmailRetryDelayPwrBatt.TabIndex = 27
        Me.lbEmailRetryDelayPwrBatt.Text = "Battery:"
        '
        'nudEmailRetryDelayPwrBatt
        '
        Me.nudEmailRetryDelayPwrBatt.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudEmailRetryDelayPwrBatt.Location = New System.Drawing.Point(194, 401)
        Me.nudEmailRetryDelayPwrBatt.Enabled = False
        Me.nudEmailRetryDelayPwrBatt.Name = "nudEmailRetryDelayPwrBatt"
        Me.nudEmailRetryDelayPwrBatt.Size = New System.Drawing.Size(60, 20)
        Me.nudEmailRetryDelayPwrBatt.TabIndex = 28
        '
        'cbUnitsEmailRetryDelayPwrBatt
        '
        Me.cbUnitsEmailRetryDelayPwrBatt.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbUnitsEmailRetryDelayPwrBatt.Location = New System.Drawing.Point(260, 401)
        Me.cbUnitsEmailRetryDelayPwrBatt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbUnitsEmailRetryDelayPwrBatt.FormattingEnabled = True
        Me.cbUnitsEmailRetryDelayPwrBatt.Enabled = False
        Me.cbUnitsEmailRetryDelayPwrBatt.Name = "cbUnitsEmailRetryDelayPwrBatt"
        Me.cbUnitsEmailRetryDelayPwrBatt.Size = New System.Drawing.Size(90, 21)
        Me.cbUnitsEmailRetryDelayPwrBatt.TabIndex = 29
        '
        'lbEmailRetryDelayPwrBattLow
        '
        Me.lbEmailRetryDelayPwrBattLow.Location = New System.Drawing.Point(8, 426)
        Me.lbEmailRetryDelayPwrBattLow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEmailRetryDelayPwrBattLow.Enabled = False
        Me.lbEmailRetryDelayPwrBattLow.Name = "lbEmailRetryDelayPwrBattLow"
        Me.lbEmailRetryDelayPwrBattLow.Size = New System.Drawing.Size(180, 21)
        Me.lbEmailRetryDelayPwrBattLow.TabIndex = 30
        Me.lbEmailRetryDelayPwrBattLow.Text = "Battery low:"
        '
        'nudEmailRetryDelayPwrBattLow
        '
        Me.nudEmailRetryDelayPwrBattLow.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudEmailRetryDelayPwrBattLow.Location = New System.Drawing.Point(194, 426)
        Me.nudEmailRetryDelayPwrBattLow.Enabled = False
        Me.nudEmailRetryDelayPwrBattLow.Name = "nudEmailRetryDelayPwrBattLow"
        Me.nudEmailRetryDelayPwrBattLow.Size = New System.Drawing.Size(60, 20)
        Me.nudEmailRetryDelayPwrBattLow.TabIndex = 31
        '
        'cbUnitsEmailRetryDelayPwrBattLow
        '
        Me.cbUnitsEmailRetryDelayPwrBattLow.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbUnitsEmailRetryDelayPwrBattLow.Location = New System.Drawing.Point(260, 426)
        Me.cbUnitsEmailRetryDelayPwrBattLow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbUnitsEmailRetryDelayPwrBattLow.FormattingEnabled = True
        Me.cbUnitsEmailRetryDelayPwrBattLow.Enabled = False
        Me.cbUnitsEmailRetryDelayPwrBattLow.Name = "cbUnitsEmailRetryDelayPwrBattLow"
        Me.cbUnitsEmailRetryDelayPwrBattLow.Size = New System.Drawing.Size(90, 21)
        Me.cbUnitsEmailRetryDelayPwrBattLow.TabIndex = 32
        '
        'chkConfModDialin
        '
        Me.chkConfModDialin.Location = New System.Drawing.Point(8, 451)
        Me.chkConfModDialin.Enabled = False
        Me.chkConfModDialin.Name = "chkConfModDialin"
        Me.chkConfModDialin.Size = New System.Drawing.Size(150, 21)
        Me.chkConfModDialin.TabIndex = 33
        Me.chkConfModDialin.Text = "Dial-in enabled"
        Me.chkConfModDialin.UseVisualStyleBackColor = True
        '
        'btnConfUpdateModem
        '
        Me.btnConfUpdateModem.Location = New System.Drawing.Point(8, 478)
        Me.btnConfUpdateModem.Enabled = False
        Me.btnConfUpdateModem.Name = "btnConfUpdateModem"
        Me.btnConfUpdateModem.Size = New System.Drawing.Size(100, 23)
        Me.btnConfUpdateModem.TabIndex = 34
        Me.btnConfUpdateModem.Text = "Update"
        Me.btnConfUpdateModem.UseVisualStyleBackColor = True
        '
        'tpConfMessages
        '
        Me.tpConfMessages.Controls.Add(Me.Label153)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgDIN1)
        Me.tpConfMessages.Controls.Add(Me.Label154)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgDIN2)
        Me.tpConfMessages.Controls.Add(Me.Label155)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgDIN3)
        Me.tpConfMessages.Controls.Add(Me.Label156)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgDIN4)
        Me.tpConfMessages.Controls.Add(Me.Label157)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgGTH)
        Me.tpConfMessages.Controls.Add(Me.Label158)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgGTL)
        Me.tpConfMessages.Controls.Add(Me.Label159)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgGPH)
        Me.tpConfMessages.Controls.Add(Me.Label160)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgGPL)
        Me.tpConfMessages.Controls.Add(Me.Label161)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgCTH)
        Me.tpConfMessages.Controls.Add(Me.Label162)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgCTL)
        Me.tpConfMessages.Controls.Add(Me.Label163)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgAPH)
        Me.tpConfMessages.Controls.Add(Me.Label164)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgAPL)
        Me.tpConfMessages.Controls.Add(Me.Label166)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgLowBattery)
        Me.tpConfMessages.Controls.Add(Me.Label165)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgExpiredBattery)
        Me.tpConfMessages.Controls.Add(Me.Label167)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgLowSpace)
        Me.tpConfMessages.Controls.Add(Me.Label217)
        Me.tpConfMessages.Controls.Add(Me.txtConfMsgPowerMode)
        Me.tpConfMessages.Controls.Add(Me.btnConfMsgUpdate)
        Me.tpConfMessages.Location = New System.Drawing.Point(4, 22)
        Me.tpConfMessages.AutoScroll = True
        Me.tpConfMessages.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfMessages.UseVisualStyleBackColor = True
        Me.tpConfMessages.Name = "tpConfMessages"
        Me.tpConfMessages.Size = New System.Drawing.Size(888, 676)
        Me.tpConfMessages.TabIndex = 4
        Me.tpConfMessages.Text = "Messages"
        '
        'Label153
        '
        Me.Label153.Location = New System.Drawing.Point(8, 8)
        Me.Label153.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label153.Enabled = False
        Me.Label153.Name = "Label153"
        Me.Label153.Size = New System.Drawing.Size(160, 21)
        Me.Label153.TabIndex = 0
        Me.Label153.Text = "Digital input 1:"
        '
        'txtConfMsgDIN1
        '
        Me.txtConfMsgDIN1.Location = New System.Drawing.Point(174, 8)
        Me.txtConfMsgDIN1.Enabled = False
        Me.txtConfMsgDIN1.Name = "txtConfMsgDIN1"
        Me.txtConfMsgDIN1.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgDIN1.TabIndex = 1
        '
        'Label154
        '
        Me.Label154.Location = New System.Drawing.Point(8, 33)
        Me.Label154.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label154.Enabled = False
        Me.Label154.Name = "Label154"
        Me.Label154.Size = New System.Drawing.Size(160, 21)
        Me.Label154.TabIndex = 2
        Me.Label154.Text = "Digital input 2:"
        '
        'txtConfMsgDIN2
        '
        Me.txtConfMsgDIN2.Location = New System.Drawing.Point(174, 33)
        Me.txtConfMsgDIN2.Enabled = False
        Me.txtConfMsgDIN2.Name = "txtConfMsgDIN2"
        Me.txtConfMsgDIN2.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgDIN2.TabIndex = 3
        '
        'Label155
        '
        Me.Label155.Location = New System.Drawing.Point(8, 58)
        Me.Label155.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label155.Enabled = False
        Me.Label155.Name = "Label155"
        Me.Label155.Size = New System.Drawing.Size(160, 21)
        Me.Label155.TabIndex = 4
        Me.Label155.Text = "Digital input 3:"
        '
        'txtConfMsgDIN3
        '
        Me.txtConfMsgDIN3.Location = New System.Drawing.Point(174, 58)
        Me.txtConfMsgDIN3.Enabled = False
        Me.txtConfMsgDIN3.Name = "txtConfMsgDIN3"
        Me.txtConfMsgDIN3.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgDIN3.TabIndex = 5
        '
        'Label156
        '
        Me.Label156.Location = New System.Drawing.Point(8, 83)
        Me.Label156.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label156.Enabled = False
        Me.Label156.Name = "Label156"
        Me.Label156.Size = New System.Drawing.Size(160, 21)
        Me.Label156.TabIndex = 6
        Me.Label156.Text = "Digital input 4:"
        '
        'txtConfMsgDIN4
        '
        Me.txtConfMsgDIN4.Location = New System.Drawing.Point(174, 83)
        Me.txtConfMsgDIN4.Enabled = False
        Me.txtConfMsgDIN4.Name = "txtConfMsgDIN4"
        Me.txtConfMsgDIN4.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgDIN4.TabIndex = 7
        '
        'Label157
        '
        Me.Label157.Location = New System.Drawing.Point(8, 108)
        Me.Label157.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label157.Enabled = False
        Me.Label157.Name = "Label157"
        Me.Label157.Size = New System.Drawing.Size(160, 21)
        Me.Label157.TabIndex = 8
        Me.Label157.Text = "Gas temperature high:"
        '
        'txtConfMsgGTH
        '
        Me.txtConfMsgGTH.Location = New System.Drawing.Point(174, 108)
        Me.txtConfMsgGTH.Enabled = False
        Me.txtConfMsgGTH.Name = "txtConfMsgGTH"
        Me.txtConfMsgGTH.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgGTH.TabIndex = 9
        '
        'Label158
        '
        Me.Label158.Location = New System.Drawing.Point(8, 133)
        Me.Label158.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label158.Enabled = False
        Me.Label158.Name = "Label158"
        Me.Label158.Size = New System.Drawing.Size(160, 21)
        Me.Label158.TabIndex = 10
        Me.Label158.Text = "Gas temperature low:"
        '
        'txtConfMsgGTL
        '
        Me.txtConfMsgGTL.Location = New System.Drawing.Point(174, 133)
        Me.txtConfMsgGTL.Enabled = False
        Me.txtConfMsgGTL.Name = "txtConfMsgGTL"
        Me.txtConfMsgGTL.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgGTL.TabIndex = 11
        '
        'Label159
        '
        Me.Label159.Location = New System.Drawing.Point(8, 158)
        Me.Label159.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label159.Enabled = False
        Me.Label159.Name = "Label159"
        Me.Label159.Size = New System.Drawing.Size(160, 21)
        Me.Label159.TabIndex = 12
        Me.Label159.Text = "Gas pressure high:"
        '
        'txtConfMsgGPH
        '
        Me.txtConfMsgGPH.Location = New System.Drawing.Point(174, 158)
        Me.txtConfMsgGPH.Enabled = False
        Me.txtConfMsgGPH.Name = "txtConfMsgGPH"
        Me.txtConfMsgGPH.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgGPH.TabIndex = 13
        '
        'Label160
        '
        Me.Label160.Location = New System.Drawing.Point(8, 183)
        Me.Label160.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label160.Enabled = False
        Me.Label160.Name = "Label160"
        Me.Label160.Size = New System.Drawing.Size(160, 21)
        Me.Label160.TabIndex = 14
        Me.Label160.Text = "Gas pressure low:"
        '
        'txtConfMsgGPL
        '
        Me.txtConfMsgGPL.Location = New System.Drawing.Point(174, 183)
        Me.txtConfMsgGPL.Enabled = False
        Me.txtConfMsgGPL.Name = "txtConfMsgGPL"
        Me.txtConfMsgGPL.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgGPL.TabIndex = 15
        '
        'Label161
        '
        Me.Label161.Location = New System.Drawing.Point(8, 208)
        Me.Label161.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label161.Enabled = False
        Me.Label161.Name = "Label161"
        Me.Label161.Size = New System.Drawing.Size(160, 21)
        Me.Label161.TabIndex = 16
        Me.Label161.Text = "Case temperature high:"
        '
        'txtConfMsgCTH
        '
        Me.txtConfMsgCTH.Location = New System.Drawing.Point(174, 208)
        Me.txtConfMsgCTH.Enabled = False
        Me.txtConfMsgCTH.Name = "txtConfMsgCTH"
        Me.txtConfMsgCTH.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgCTH.TabIndex = 17
        '
        'Label162
        '
        Me.Label162.Location = New System.Drawing.Point(8, 233)
        Me.Label162.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label162.Enabled = False
        Me.Label162.Name = "Label162"
        Me.Label162.Size = New System.Drawing.Size(160, 21)
        Me.Label162.TabIndex = 18
        Me.Label162.Text = "Case temperature low:"
        '
        'txtConfMsgCTL
        '
        Me.txtConfMsgCTL.Location = New System.Drawing.Point(174, 233)
        Me.txtConfMsgCTL.Enabled = False
        Me.txtConfMsgCTL.Name = "txtConfMsgCTL"
        Me.txtConfMsgCTL.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgCTL.TabIndex = 19
        '
        'Label163
        '
        Me.Label163.Location = New System.Drawing.Point(8, 258)
        Me.Label163.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label163.Enabled = False
        Me.Label163.Name = "Label163"
        Me.Label163.Size = New System.Drawing.Size(160, 21)
        Me.Label163.TabIndex = 20
        Me.Label163.Text = "Aux pressure high:"
        '
        'txtConfMsgAPH
        '
        Me.txtConfMsgAPH.Location = New System.Drawing.Point(174, 258)
        Me.txtConfMsgAPH.Enabled = False
        Me.txtConfMsgAPH.Name = "txtConfMsgAPH"
        Me.txtConfMsgAPH.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgAPH.TabIndex = 21
        '
        'Label164
        '
        Me.Label164.Location = New System.Drawing.Point(8, 283)
        Me.Label164.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label164.Enabled = False
        Me.Label164.Name = "Label164"
        Me.Label164.Size = New System.Drawing.Size(160, 21)
        Me.Label164.TabIndex = 22
        Me.Label164.Text = "Aux pressure low:"
        '
        'txtConfMsgAPL
        '
        Me.txtConfMsgAPL.Location = New System.Drawing.Point(174, 283)
        Me.txtConfMsgAPL.Enabled = False
        Me.txtConfMsgAPL.Name = "txtConfMsgAPL"
        Me.txtConfMsgAPL.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgAPL.TabIndex = 23
        '
        'Label166
        '
        Me.Label166.Location = New System.Drawing.Point(8, 308)
        Me.Label166.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label166.Enabled = False
        Me.Label166.Name = "Label166"
        Me.Label166.Size = New System.Drawing.Size(160, 21)
        Me.Label166.TabIndex = 24
        Me.Label166.Text = "Low battery:"
        '
        'txtConfMsgLowBattery
        '
        Me.txtConfMsgLowBattery.Location = New System.Drawing.Point(174, 308)
        Me.txtConfMsgLowBattery.Enabled = False
        Me.txtConfMsgLowBattery.Name = "txtConfMsgLowBattery"
        Me.txtConfMsgLowBattery.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgLowBattery.TabIndex = 25
        '
        'Label165
        '
        Me.Label165.Location = New System.Drawing.Point(8, 333)
        Me.Label165.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label165.Enabled = False
        Me.Label165.Name = "Label165"
        Me.Label165.Size = New System.Drawing.Size(160, 21)
        Me.Label165.TabIndex = 26
        Me.Label165.Text = "Expired battery:"
        '
        'txtConfMsgExpiredBattery
        '
        Me.txtConfMsgExpiredBattery.Location = New System.Drawing.Point(174, 333)
        Me.txtConfMsgExpiredBattery.Enabled = False
        Me.txtConfMsgExpiredBattery.Name = "txtConfMsgExpiredBattery"
        Me.txtConfMsgExpiredBattery.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgExpiredBattery.TabIndex = 27
        '
        'Label167
        '
        Me.Label167.Location = New System.Drawing.Point(8, 358)
        Me.Label167.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label167.Enabled = False
        Me.Label167.Name = "Label167"
        Me.Label167.Size = New System.Drawing.Size(160, 21)
        Me.Label167.TabIndex = 28
        Me.Label167.Text = "Low storage space:"
        '
        'txtConfMsgLowSpace
        '
        Me.txtConfMsgLowSpace.Location = New System.Drawing.Point(174, 358)
        Me.txtConfMsgLowSpace.Enabled = False
        Me.txtConfMsgLowSpace.Name = "txtConfMsgLowSpace"
        Me.txtConfMsgLowSpace.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgLowSpace.TabIndex = 29
        '
        'Label217
        '
        Me.Label217.Location = New System.Drawing.Point(8, 383)
        Me.Label217.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label217.Enabled = False
        Me.Label217.Name = "Label217"
        Me.Label217.Size = New System.Drawing.Size(160, 21)
        Me.Label217.TabIndex = 30
        Me.Label217.Text = "Power mode changed:"
        '
        'txtConfMsgPowerMode
        '
        Me.txtConfMsgPowerMode.Location = New System.Drawing.Point(174, 383)
        Me.txtConfMsgPowerMode.Enabled = False
        Me.txtConfMsgPowerMode.Name = "txtConfMsgPowerMode"
        Me.txtConfMsgPowerMode.Size = New System.Drawing.Size(400, 20)
        Me.txtConfMsgPowerMode.TabIndex = 31
        '
        'btnConfMsgUpdate
        '
        Me.btnConfMsgUpdate.Location = New System.Drawing.Point(8, 408)
        Me.btnConfMsgUpdate.Enabled = False
        Me.btnConfMsgUpdate.Name = "btnConfMsgUpdate"
        Me.btnConfMsgUpdate.Size = New System.Drawing.Size(100, 23)
        Me.btnConfMsgUpdate.TabIndex = 32
        Me.btnConfMsgUpdate.Text = "Update"
        Me.btnConfMsgUpdate.UseVisualStyleBackColor = True
        '
        'tpConfSampler
        '
        Me.tpConfSampler.Controls.Add(Me.gbConfSampSampling)
        Me.tpConfSampler.Controls.Add(Me.gbConfSampGas)
        Me.tpConfSampler.Controls.Add(Me.gbConfSampVolume)
        Me.tpConfSampler.Controls.Add(Me.gbConfSampTransducer)
        Me.tpConfSampler.Controls.Add(Me.btnConfUpdateSampler)
        Me.tpConfSampler.Location = New System.Drawing.Point(4, 22)
        Me.tpConfSampler.AutoScroll = True
        Me.tpConfSampler.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfSampler.UseVisualStyleBackColor = True
        Me.tpConfSampler.Name = "tpConfSampler"
        Me.tpConfSampler.Size = New System.Drawing.Size(888, 676)
        Me.tpConfSampler.TabIndex = 5
        Me.tpConfSampler.Text = "Sampler"
        '
        'gbConfSampSampling
        '
        Me.gbConfSampSampling.Controls.Add(Me.Label125)
        Me.gbConfSampSampling.Controls.Add(Me.cbConfSampGasPress)
        Me.gbConfSampSampling.Controls.Add(Me.txtConfSampGasPress)
        Me.gbConfSampSampling.Controls.Add(Me.lbUnitsPressureFixed)
        Me.gbConfSampSampling.Controls.Add(Me.Label126)
        Me.gbConfSampSampling.Controls.Add(Me.cbConfSampGasTemp)
        Me.gbConfSampSampling.Controls.Add(Me.txtConfSampGasTemp)
        Me.gbConfSampSampling.Controls.Add(Me.Label385)
        Me.gbConfSampSampling.Controls.Add(Me.Label127)
        Me.gbConfSampSampling.Controls.Add(Me.cbConfSampAuxPress)
        Me.gbConfSampSampling.Controls.Add(Me.txtConfSampAuxPress)
        Me.gbConfSampSampling.Controls.Add(Me.lbUnitsPressureFixedAux)
        Me.gbConfSampSampling.Controls.Add(Me.Label128)
        Me.gbConfSampSampling.Controls.Add(Me.cbConfSampCaseTemp)
        Me.gbConfSampSampling.Controls.Add(Me.txtConfSampCaseTemp)
        Me.gbConfSampSampling.Controls.Add(Me.Label386)
        Me.gbConfSampSampling.Controls.Add(Me.Label171)
        Me.gbConfSampSampling.Controls.Add(Me.cbConfSampFixedPCF)
        Me.gbConfSampSampling.Controls.Add(Me.txtConfSampFixedPCF)
        Me.gbConfSampSampling.Controls.Add(Me.Label105)
        Me.gbConfSampSampling.Controls.Add(Me.cbConfSampFPV)
        Me.gbConfSampSampling.Controls.Add(Me.txtConfSampFPV)
        Me.gbConfSampSampling.Location = New System.Drawing.Point(8, 8)
        Me.gbConfSampSampling.Name = "gbConfSampSampling"
        Me.gbConfSampSampling.Size = New System.Drawing.Size(436, 176)
        Me.gbConfSampSampling.TabIndex = 0
        Me.gbConfSampSampling.Text = "Sampling / fixed values"
        '
        'Label125
        '
        Me.Label125.Location = New System.Drawing.Point(8, 20)
        Me.Label125.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label125.Enabled = False
        Me.Label125.Name = "Label125"
        Me.Label125.Size = New System.Drawing.Size(120, 21)
        Me.Label125.TabIndex = 0
        Me.Label125.Text = "Gas pressure:"
        '
        'cbConfSampGasPress
        '
        Me.cbConfSampGasPress.Items.AddRange(New Object() {"No sampling", "Sample on average", "Sample on rise"})
        Me.cbConfSampGasPress.Location = New System.Drawing.Point(134, 20)
        Me.cbConfSampGasPress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfSampGasPress.FormattingEnabled = True
        Me.cbConfSampGasPress.Enabled = False
        Me.cbConfSampGasPress.Name = "cbConfSampGasPress"
        Me.cbConfSampGasPress.Size = New System.Drawing.Size(140, 21)
        Me.cbConfSampGasPress.TabIndex = 1
        '
        'txtConfSampGasPress
        '
        Me.txtConfSampGasPress.Location = New System.Drawing.Point(280, 20)
        Me.txtConfSampGasPress.Enabled = False
        Me.txtConfSampGasPress.Name = "txtConfSampGasPress"
        Me.txtConfSampGasPress.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampGasPress.TabIndex = 2
        '
        'lbUnitsPressureFixed
        '
        Me.lbUnitsPressureFixed.Location = New System.Drawing.Point(376, 20)
        Me.lbUnitsPressureFixed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbUnitsPressureFixed.Name = "lbUnitsPressureFixed"
        Me.lbUnitsPressureFixed.Size = New System.Drawing.Size(50, 21)
        Me.lbUnitsPressureFixed.TabIndex = 3
        Me.lbUnitsPressureFixed.Text = "kPa"
        '
        'Label126
        '
        Me.Label126.Location = New System.Drawing.Point(8, 45)
        Me.Label126.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label126.Enabled = False
        Me.Label126.Name = "Label126"
        Me.Label126.Size = New System.Drawing.Size(120, 21)
        Me.Label126.TabIndex = 4
        Me.Label126.Text = "Gas temperature:"
        '
        'cbConfSampGasTemp
        '
        Me.cbConfSampGasTemp.Items.AddRange(New Object() {"No sampling", "Sample on average", "Sample on rise"})
        Me.cbConfSampGasTemp.Location = New System.Drawing.Point(134, 45)
        Me.cbConfSampGasTemp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfSampGasTemp.FormattingEnabled = True
        Me.cbConfSampGasTemp.Enabled = False
        Me.cbConfSampGasTemp.Name = "cbConfSampGasTemp"
        Me.cbConfSampGasTemp.Size = New System.Drawing.Size(140, 21)
        Me.cbConfSampGasTemp.TabIndex = 5
        '
        'txtConfSampGasTemp
        '
        Me.txtConfSampGasTemp.Location = New System.Drawing.Point(280, 45)
        Me.txtConfSampGasTemp.Enabled = False
        Me.txtConfSampGasTemp.Name = "txtConfSampGasTemp"
        Me.txtConfSampGasTemp.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampGasTemp.TabIndex = 6
        '
        'Label385
        '
        Me.Label385.Location = New System.Drawing.Point(376, 45)
        Me.Label385.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label385.Name = "Label385"
        Me.Label385.Size = New System.Drawing.Size(50, 21)
        Me.Label385.TabIndex = 7
        Me.Label385.Text = "degC"
        '
        'Label127
        '
        Me.Label127.Location = New System.Drawing.Point(8, 70)
        Me.Label127.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label127.Enabled = False
        Me.Label127.Name = "Label127"
        Me.Label127.Size = New System.Drawing.Size(120, 21)
        Me.Label127.TabIndex = 8
        Me.Label127.Text = "Aux pressure:"
        '
        'cbConfSampAuxPress
        '
        Me.cbConfSampAuxPress.Items.AddRange(New Object() {"No sampling", "Sample on average", "Sample on rise"})
        Me.cbConfSampAuxPress.Location = New System.Drawing.Point(134, 70)
        Me.cbConfSampAuxPress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfSampAuxPress.FormattingEnabled = True
        Me.cbConfSampAuxPress.Enabled = False
        Me.cbConfSampAuxPress.Name = "cbConfSampAuxPress"
        Me.cbConfSampAuxPress.Size = New System.Drawing.Size(140, 21)
        Me.cbConfSampAuxPress.TabIndex = 9
        '
        'txtConfSampAuxPress
        '
        Me.txtConfSampAuxPress.Location = New System.Drawing.Point(280, 70)
        Me.txtConfSampAuxPress.Enabled = False
        Me.txtConfSampAuxPress.Name = "txtConfSampAuxPress"
        Me.txtConfSampAuxPress.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampAuxPress.TabIndex = 10
        '
        'lbUnitsPressureFixedAux
        '
        Me.lbUnitsPressureFixedAux.Location = New System.Drawing.Point(376, 70)
        Me.lbUnitsPressureFixedAux.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbUnitsPressureFixedAux.Name = "lbUnitsPressureFixedAux"
        Me.lbUnitsPressureFixedAux.Size = New System.Drawing.Size(50, 21)
        Me.lbUnitsPressureFixedAux.TabIndex = 11
        Me.lbUnitsPressureFixedAux.Text = "kPa"
        '
        'Label128
        '
        Me.Label128.Location = New System.Drawing.Point(8, 95)
        Me.Label128.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label128.Enabled = False
        Me.Label128.Name = "Label128"
        Me.Label128.Size = New System.Drawing.Size(120, 21)
        Me.Label128.TabIndex = 12
        Me.Label128.Text = "Case temperature:"
        '
        'cbConfSampCaseTemp
        '
        Me.cbConfSampCaseTemp.Items.AddRange(New Object() {"No sampling", "Sample on average", "Sample on rise"})
        Me.cbConfSampCaseTemp.Location = New System.Drawing.Point(134, 95)
        Me.cbConfSampCaseTemp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfSampCaseTemp.FormattingEnabled = True
        Me.cbConfSampCaseTemp.Enabled = False
        Me.cbConfSampCaseTemp.Name = "cbConfSampCaseTemp"
        Me.cbConfSampCaseTemp.Size = New System.Drawing.Size(140, 21)
        Me.cbConfSampCaseTemp.TabIndex = 13
        '
        'txtConfSampCaseTemp
        '
        Me.txtConfSampCaseTemp.Location = New System.Drawing.Point(280, 95)
        Me.txtConfSampCaseTemp.Enabled = False
        Me.txtConfSampCaseTemp.Name = "txtConfSampCaseTemp"
        Me.txtConfSampCaseTemp.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampCaseTemp.TabIndex = 14
        '
        'Label386
        '
        Me.Label386.Location = New System.Drawing.Point(376, 95)
        Me.Label386.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label386.Name = "Label386"
        Me.Label386.Size = New System.Drawing.Size(50, 21)
        Me.Label386.TabIndex = 15
        Me.Label386.Text = "degC"
        '
        'Label171
        '
        Me.Label171.Location = New System.Drawing.Point(8, 120)
        Me.Label171.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label171.Enabled = False
        Me.Label171.Name = "Label171"
        Me.Label171.Size = New System.Drawing.Size(120, 21)
        Me.Label171.TabIndex = 16
        Me.Label171.Text = "PCF:"
        '
        'cbConfSampFixedPCF
        '
        Me.cbConfSampFixedPCF.Items.AddRange(New Object() {"Calculated", "Fixed"})
        Me.cbConfSampFixedPCF.Location = New System.Drawing.Point(134, 120)
        Me.cbConfSampFixedPCF.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfSampFixedPCF.FormattingEnabled = True
        Me.cbConfSampFixedPCF.Enabled = False
        Me.cbConfSampFixedPCF.Name = "cbConfSampFixedPCF"
        Me.cbConfSampFixedPCF.Size = New System.Drawing.Size(140, 21)
        Me.cbConfSampFixedPCF.TabIndex = 17
        '
        'txtConfSampFixedPCF
        '
        Me.txtConfSampFixedPCF.Location = New System.Drawing.Point(280, 120)
        Me.txtConfSampFixedPCF.Enabled = False
        Me.txtConfSampFixedPCF.Name = "txtConfSampFixedPCF"
        Me.txtConfSampFixedPCF.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampFixedPCF.TabIndex = 18
        '
        'Label105
        '
        Me.Label105.Location = New System.Drawing.Point(8, 145)
        Me.Label105.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label105.Enabled = False
        Me.Label105.Name = "Label105"
        Me.Label105.Size = New System.Drawing.Size(120, 21)
        Me.Label105.TabIndex = 19
        Me.Label105.Text = "FPV:"
        '
        'cbConfSampFPV
        '
        Me.cbConfSampFPV.Items.AddRange(New Object() {"Fixed value", "None", "AGA8 (gross method 1)", "AGA8 (gross method 2)"})
        Me.cbConfSampFPV.Location = New System.Drawing.Point(134, 145)
        Me.cbConfSampFPV.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfSampFPV.FormattingEnabled = True
        Me.cbConfSampFPV.Enabled = False
        Me.cbConfSampFPV.Name = "cbConfSampFPV"
        Me.cbConfSampFPV.Size = New System.Drawing.Size(140, 21)
        Me.cbConfSampFPV.TabIndex = 20
        '
        'txtConfSampFPV
        '
        Me.txtConfSampFPV.Location = New System.Drawing.Point(280, 145)
        Me.txtConfSampFPV.Enabled = False
        Me.txtConfSampFPV.Name = "txtConfSampFPV"
        Me.txtConfSampFPV.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampFPV.TabIndex = 21
        '
        'gbConfSampGas
        '
        Me.gbConfSampGas.Controls.Add(Me.Label131)
        Me.gbConfSampGas.Controls.Add(Me.txtConfSampSpecG)
        Me.gbConfSampGas.Controls.Add(Me.Label132)
        Me.gbConfSampGas.Controls.Add(Me.txtConfSampCO2)
        Me.gbConfSampGas.Controls.Add(Me.Label178)
        Me.gbConfSampGas.Controls.Add(Me.Label133)
        Me.gbConfSampGas.Controls.Add(Me.txtConfSampNitrogen)
        Me.gbConfSampGas.Controls.Add(Me.Label179)
        Me.gbConfSampGas.Controls.Add(Me.Label115)
        Me.gbConfSampGas.Controls.Add(Me.txtConfSampGrossHeatingValue)
        Me.gbConfSampGas.Controls.Add(Me.Label111)
        Me.gbConfSampGas.Location = New System.Drawing.Point(450, 8)
        Me.gbConfSampGas.Name = "gbConfSampGas"
        Me.gbConfSampGas.Size = New System.Drawing.Size(300, 126)
        Me.gbConfSampGas.TabIndex = 1
        Me.gbConfSampGas.Text = "Gas composition"
        '
        'Label131
        '
        Me.Label131.Location = New System.Drawing.Point(8, 20)
        Me.Label131.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label131.Enabled = False
        Me.Label131.Name = "Label131"
        Me.Label131.Size = New System.Drawing.Size(130, 21)
        Me.Label131.TabIndex = 0
        Me.Label131.Text = "Specific gravity:"
        '
        'txtConfSampSpecG
        '
        Me.txtConfSampSpecG.Location = New System.Drawing.Point(144, 20)
        Me.txtConfSampSpecG.Enabled = False
        Me.txtConfSampSpecG.Name = "txtConfSampSpecG"
        Me.txtConfSampSpecG.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampSpecG.TabIndex = 1
        '
        'Label132
        '
        Me.Label132.Location = New System.Drawing.Point(8, 45)
        Me.Label132.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label132.Enabled = False
        Me.Label132.Name = "Label132"
        Me.Label132.Size = New System.Drawing.Size(130, 21)
        Me.Label132.TabIndex = 2
        Me.Label132.Text = "Carbon dioxide:"
        '
        'txtConfSampCO2
        '
        Me.txtConfSampCO2.Location = New System.Drawing.Point(144, 45)
        Me.txtConfSampCO2.Enabled = False
        Me.txtConfSampCO2.Name = "txtConfSampCO2"
        Me.txtConfSampCO2.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampCO2.TabIndex = 3
        '
        'Label178
        '
        Me.Label178.Location = New System.Drawing.Point(240, 45)
        Me.Label178.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label178.Enabled = False
        Me.Label178.Name = "Label178"
        Me.Label178.Size = New System.Drawing.Size(30, 21)
        Me.Label178.TabIndex = 4
        Me.Label178.Text = "%"
        '
        'Label133
        '
        Me.Label133.Location = New System.Drawing.Point(8, 70)
        Me.Label133.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label133.Enabled = False
        Me.Label133.Name = "Label133"
        Me.Label133.Size = New System.Drawing.Size(130, 21)
        Me.Label133.TabIndex = 5
        Me.Label133.Text = "Nitrogen:"
        '
        'txtConfSampNitrogen
        '
        Me.txtConfSampNitrogen.Location = New System.Drawing.Point(144, 70)
        Me.txtConfSampNitrogen.Enabled = False
        Me.txtConfSampNitrogen.Name = "txtConfSampNitrogen"
        Me.txtConfSampNitrogen.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampNitrogen.TabIndex = 6
        '
        'Label179
        '
        Me.Label179.Location = New System.Drawing.Point(240, 70)
        Me.Label179.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label179.Enabled = False
        Me.Label179.Name = "Label179"
        Me.Label179.Size = New System.Drawing.Size(30, 21)
        Me.Label179.TabIndex = 7
        Me.Label179.Text = "%"
        '
        'Label115
        '
        Me.Label115.Location = New System.Drawing.Point(8, 95)
        Me.Label115.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label115.Enabled = False
        Me.Label115.Name = "Label115"
        Me.Label115.Size = New System.Drawing.Size(130, 21)
        Me.Label115.TabIndex = 8
        Me.Label115.Text = "Gross heating value:"
        '
        'txtConfSampGrossHeatingValue
        '
        Me.txtConfSampGrossHeatingValue.Location = New System.Drawing.Point(144, 95)
        Me.txtConfSampGrossHeatingValue.Enabled = False
        Me.txtConfSampGrossHeatingValue.Name = "txtConfSampGrossHeatingValue"
        Me.txtConfSampGrossHeatingValue.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampGrossHeatingValue.TabIndex = 9
        '
        'Label111
        '
        Me.Label111.Location = New System.Drawing.Point(240, 95)
        Me.Label111.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label111.Enabled = False
        Me.Label111.Name = "Label111"
        Me.Label111.Size = New System.Drawing.Size(50, 21)
        Me.Label111.TabIndex = 10
        Me.Label111.Text = "MJ/m3"
        '
        'gbConfSampVolume
        '
        Me.gbConfSampVolume.Controls.Add(Me.Label129)
        Me.gbConfSampVolume.Controls.Add(Me.txtConfSampVolMult)
        Me.gbConfSampVolume.Controls.Add(Me.Label130)
        Me.gbConfSampVolume.Controls.Add(Me.txtConfSampVolDiv)
        Me.gbConfSampVolume.Controls.Add(Me.Label276)
        Me.gbConfSampVolume.Controls.Add(Me.txtConfSampDebounce)
        Me.gbConfSampVolume.Controls.Add(Me.cbDualReed)
        Me.gbConfSampVolume.Location = New System.Drawing.Point(8, 190)
        Me.gbConfSampVolume.Name = "gbConfSampVolume"
        Me.gbConfSampVolume.Size = New System.Drawing.Size(244, 126)
        Me.gbConfSampVolume.TabIndex = 2
        Me.gbConfSampVolume.Text = "Volume"
        '
        'Label129
        '
        Me.Label129.Location = New System.Drawing.Point(8, 20)
        Me.Label129.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label129.Enabled = False
        Me.Label129.Name = "Label129"
        Me.Label129.Size = New System.Drawing.Size(130, 21)
        Me.Label129.TabIndex = 0
        Me.Label129.Text = "Volume multiplier:"
        '
        'txtConfSampVolMult
        '
        Me.txtConfSampVolMult.Location = New System.Drawing.Point(144, 20)
        Me.txtConfSampVolMult.Enabled = False
        Me.txtConfSampVolMult.Name = "txtConfSampVolMult"
        Me.txtConfSampVolMult.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampVolMult.TabIndex = 1
        '
        'Label130
        '
        Me.Label130.Location = New System.Drawing.Point(8, 45)
        Me.Label130.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label130.Enabled = False
        Me.Label130.Name = "Label130"
        Me.Label130.Size = New System.Drawing.Size(130, 21)
        Me.Label130.TabIndex = 2
        Me.Label130.Text = "Volume divisor:"
        '
        'txtConfSampVolDiv
        '
        Me.txtConfSampVolDiv.Location = New System.Drawing.Point(144, 45)
        Me.txtConfSampVolDiv.Enabled = False
        Me.txtConfSampVolDiv.Name = "txtConfSampVolDiv"
        Me.txtConfSampVolDiv.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampVolDiv.TabIndex = 3
        '
        'Label276
        '
        Me.Label276.Location = New System.Drawing.Point(8, 70)
        Me.Label276.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label276.Enabled = False
        Me.Label276.Name = "Label276"
        Me.Label276.Size = New System.Drawing.Size(130, 21)
        Me.Label276.TabIndex = 4
        Me.Label276.Text = "Debounce (ms):"
        '
        'txtConfSampDebounce
        '
        Me.txtConfSampDebounce.Location = New System.Drawing.Point(144, 70)
        Me.txtConfSampDebounce.Enabled = False
        Me.txtConfSampDebounce.Name = "txtConfSampDebounce"
        Me.txtConfSampDebounce.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampDebounce.TabIndex = 5
        '
        'cbDualReed
        '
        Me.cbDualReed.Location = New System.Drawing.Point(8, 95)
        Me.cbDualReed.Enabled = False
        Me.cbDualReed.Name = "cbDualReed"
        Me.cbDualReed.Size = New System.Drawing.Size(120, 21)
        Me.cbDualReed.TabIndex = 6
        Me.cbDualReed.Text = "Dual reed"
        Me.cbDualReed.UseVisualStyleBackColor = True
        '
        'gbConfSampTransducer
        '
        Me.gbConfSampTransducer.Controls.Add(Me.Label180)
        Me.gbConfSampTransducer.Controls.Add(Me.cbConfTransPressType)
        Me.gbConfSampTransducer.Controls.Add(Me.Label196)
        Me.gbConfSampTransducer.Controls.Add(Me.Label228)
        Me.gbConfSampTransducer.Controls.Add(Me.Label181)
        Me.gbConfSampTransducer.Controls.Add(Me.txtConfTransAtmPressOffset)
        Me.gbConfSampTransducer.Controls.Add(Me.Label18)
        Me.gbConfSampTransducer.Controls.Add(Me.Label134)
        Me.gbConfSampTransducer.Controls.Add(Me.txtConfTransBasePress)
        Me.gbConfSampTransducer.Controls.Add(Me.Label121)
        Me.gbConfSampTransducer.Controls.Add(Me.Label135)
        Me.gbConfSampTransducer.Controls.Add(Me.txtConfTransBasetemp)
        Me.gbConfSampTransducer.Controls.Add(Me.Label122)
        Me.gbConfSampTransducer.Controls.Add(Me.btnConfTransUpdate)
        Me.gbConfSampTransducer.Location = New System.Drawing.Point(258, 190)
        Me.gbConfSampTransducer.Name = "gbConfSampTransducer"
        Me.gbConfSampTransducer.Size = New System.Drawing.Size(290, 178)
        Me.gbConfSampTransducer.TabIndex = 3
        Me.gbConfSampTransducer.Text = "Transducer / base conditions"
        '
        'Label180
        '
        Me.Label180.Location = New System.Drawing.Point(8, 20)
        Me.Label180.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label180.Enabled = False
        Me.Label180.Name = "Label180"
        Me.Label180.Size = New System.Drawing.Size(130, 21)
        Me.Label180.TabIndex = 0
        Me.Label180.Text = "Pressure type:"
        '
        'cbConfTransPressType
        '
        Me.cbConfTransPressType.Items.AddRange(New Object() {"Absolute", "Gauge"})
        Me.cbConfTransPressType.Location = New System.Drawing.Point(144, 20)
        Me.cbConfTransPressType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfTransPressType.FormattingEnabled = True
        Me.cbConfTransPressType.Enabled = False
        Me.cbConfTransPressType.Name = "cbConfTransPressType"
        Me.cbConfTransPressType.Size = New System.Drawing.Size(90, 21)
        Me.cbConfTransPressType.TabIndex = 1
        '
        'Label196
        '
        Me.Label196.Location = New System.Drawing.Point(8, 45)
        Me.Label196.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label196.Enabled = False
        Me.Label196.Name = "Label196"
        Me.Label196.Size = New System.Drawing.Size(130, 21)
        Me.Label196.TabIndex = 2
        Me.Label196.Text = "Absolute: kPaA"
        '
        'Label228
        '
        Me.Label228.Location = New System.Drawing.Point(144, 45)
        Me.Label228.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label228.Enabled = False
        Me.Label228.Name = "Label228"
        Me.Label228.Size = New System.Drawing.Size(100, 21)
        Me.Label228.TabIndex = 3
        Me.Label228.Text = "Gauge: kPaG"
        '
        'Label181
        '
        Me.Label181.Location = New System.Drawing.Point(8, 70)
        Me.Label181.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label181.Enabled = False
        Me.Label181.Name = "Label181"
        Me.Label181.Size = New System.Drawing.Size(130, 21)
        Me.Label181.TabIndex = 4
        Me.Label181.Text = "Atm. pressure offset:"
        '
        'txtConfTransAtmPressOffset
        '
        Me.txtConfTransAtmPressOffset.Location = New System.Drawing.Point(144, 70)
        Me.txtConfTransAtmPressOffset.Enabled = False
        Me.txtConfTransAtmPressOffset.Name = "txtConfTransAtmPressOffset"
        Me.txtConfTransAtmPressOffset.Size = New System.Drawing.Size(90, 20)
        Me.txtConfTransAtmPressOffset.TabIndex = 5
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(240, 70)
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label18.Enabled = False
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(40, 21)
        Me.Label18.TabIndex = 6
        Me.Label18.Text = "kPa"
        '
        'Label134
        '
        Me.Label134.Location = New System.Drawing.Point(8, 95)
        Me.Label134.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label134.Enabled = False
        Me.Label134.Name = "Label134"
        Me.Label134.Size = New System.Drawing.Size(130, 21)
        Me.Label134.TabIndex = 7
        Me.Label134.Text = "Base pressure:"
        '
        'txtConfTransBasePress
        '
        Me.txtConfTransBasePress.Location = New System.Drawing.Point(144, 95)
        Me.txtConfTransBasePress.Enabled = False
        Me.txtConfTransBasePress.Name = "txtConfTransBasePress"
        Me.txtConfTransBasePress.Size = New System.Drawing.Size(90, 20)
        Me.txtConfTransBasePress.TabIndex = 8
        '
        'Label121
        '
        Me.Label121.Location = New System.Drawing.Point(240, 95)
        Me.Label121.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label121.Enabled = False
        Me.Label121.Name = "Label121"
        Me.Label121.Size = New System.Drawing.Size(40, 21)
        Me.Label121.TabIndex = 9
        Me.Label121.Text = "kPa"
        '
        'Label135
        '
        Me.Label135.Location = New System.Drawing.Point(8, 120)
        Me.Label135.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label135.Enabled = False
        Me.Label135.Name = "Label135"
        Me.Label135.Size = New System.Drawing.Size(130, 21)
        Me.Label135.TabIndex = 10
        Me.Label135.Text = "Base temperature:"
        '
        'txtConfTransBasetemp
        '
        Me.txtConfTransBasetemp.Location = New System.Drawing.Point(144, 120)
        Me.txtConfTransBasetemp.Enabled = False
        Me.txtConfTransBasetemp.Name = "txtConfTransBasetemp"
        Me.txtConfTransBasetemp.Size = New System.Drawing.Size(90, 20)
        Me.txtConfTransBasetemp.TabIndex = 11
        '
        'Label122
        '
        Me.Label122.Location = New System.Drawing.Point(240, 120)
        Me.Label122.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label122.Enabled = False
        Me.Label122.Name = "Label122"
        Me.Label122.Size = New System.Drawing.Size(40, 21)
        Me.Label122.TabIndex = 12
        Me.Label122.Text = "degC"
        '
        'btnConfTransUpdate
        '
        Me.btnConfTransUpdate.Location = New System.Drawing.Point(8, 145)
        Me.btnConfTransUpdate.Enabled = False
        Me.btnConfTransUpdate.Name = "btnConfTransUpdate"
        Me.btnConfTransUpdate.Size = New System.Drawing.Size(140, 23)
        Me.btnConfTransUpdate.TabIndex = 13
        Me.btnConfTransUpdate.Text = "Update type / offset"
        Me.btnConfTransUpdate.UseVisualStyleBackColor = True
        '
        'btnConfUpdateSampler
        '
        Me.btnConfUpdateSampler.Location = New System.Drawing.Point(8, 374)
        Me.btnConfUpdateSampler.Enabled = False
        Me.btnConfUpdateSampler.Name = "btnConfUpdateSampler"
        Me.btnConfUpdateSampler.Size = New System.Drawing.Size(100, 23)
        Me.btnConfUpdateSampler.TabIndex = 4
        Me.btnConfUpdateSampler.Text = "Update"
        Me.btnConfUpdateSampler.UseVisualStyleBackColor = True
        '
        'tpConfPulseOutput
        '
        Me.tpConfPulseOutput.Controls.Add(Me.Label137)
        Me.tpConfPulseOutput.Controls.Add(Me.Label211)
        Me.tpConfPulseOutput.Controls.Add(Me.txtConfSampCorrDiv)
        Me.tpConfPulseOutput.Controls.Add(Me.Label213)
        Me.tpConfPulseOutput.Controls.Add(Me.cbConfSampCorrRelay)
        Me.tpConfPulseOutput.Controls.Add(Me.Label138)
        Me.tpConfPulseOutput.Controls.Add(Me.Label212)
        Me.tpConfPulseOutput.Controls.Add(Me.txtConfSampUCorrDiv)
        Me.tpConfPulseOutput.Controls.Add(Me.Label214)
        Me.tpConfPulseOutput.Controls.Add(Me.cbConfSampUCorrRelay)
        Me.tpConfPulseOutput.Controls.Add(Me.Label176)
        Me.tpConfPulseOutput.Controls.Add(Me.txtConfSampAuxOutPulse)
        Me.tpConfPulseOutput.Controls.Add(Me.Label177)
        Me.tpConfPulseOutput.Controls.Add(Me.btnConfUpdatePulseOutput)
        Me.tpConfPulseOutput.Location = New System.Drawing.Point(4, 22)
        Me.tpConfPulseOutput.AutoScroll = True
        Me.tpConfPulseOutput.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfPulseOutput.UseVisualStyleBackColor = True
        Me.tpConfPulseOutput.Name = "tpConfPulseOutput"
        Me.tpConfPulseOutput.Size = New System.Drawing.Size(888, 676)
        Me.tpConfPulseOutput.TabIndex = 6
        Me.tpConfPulseOutput.Text = "Pulse output"
        '
        'Label137
        '
        Me.Label137.Location = New System.Drawing.Point(8, 8)
        Me.Label137.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label137.Enabled = False
        Me.Label137.Name = "Label137"
        Me.Label137.Size = New System.Drawing.Size(200, 21)
        Me.Label137.TabIndex = 0
        Me.Label137.Text = "Corrected volume output"
        '
        'Label211
        '
        Me.Label211.Location = New System.Drawing.Point(8, 35)
        Me.Label211.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label211.Enabled = False
        Me.Label211.Name = "Label211"
        Me.Label211.Size = New System.Drawing.Size(100, 21)
        Me.Label211.TabIndex = 1
        Me.Label211.Text = "Divisor:"
        '
        'txtConfSampCorrDiv
        '
        Me.txtConfSampCorrDiv.Location = New System.Drawing.Point(114, 35)
        Me.txtConfSampCorrDiv.Enabled = False
        Me.txtConfSampCorrDiv.Name = "txtConfSampCorrDiv"
        Me.txtConfSampCorrDiv.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampCorrDiv.TabIndex = 2
        '
        'Label213
        '
        Me.Label213.Location = New System.Drawing.Point(210, 35)
        Me.Label213.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label213.Enabled = False
        Me.Label213.Name = "Label213"
        Me.Label213.Size = New System.Drawing.Size(50, 21)
        Me.Label213.TabIndex = 3
        Me.Label213.Text = "Relay:"
        '
        'cbConfSampCorrRelay
        '
        Me.cbConfSampCorrRelay.Items.AddRange(New Object() {"Normally open", "Normally closed"})
        Me.cbConfSampCorrRelay.Location = New System.Drawing.Point(266, 35)
        Me.cbConfSampCorrRelay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfSampCorrRelay.FormattingEnabled = True
        Me.cbConfSampCorrRelay.Enabled = False
        Me.cbConfSampCorrRelay.Name = "cbConfSampCorrRelay"
        Me.cbConfSampCorrRelay.Size = New System.Drawing.Size(130, 21)
        Me.cbConfSampCorrRelay.TabIndex = 4
        '
        'Label138
        '
        Me.Label138.Location = New System.Drawing.Point(8, 62)
        Me.Label138.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label138.Enabled = False
        Me.Label138.Name = "Label138"
        Me.Label138.Size = New System.Drawing.Size(200, 21)
        Me.Label138.TabIndex = 5
        Me.Label138.Text = "Uncorrected volume output"
        '
        'Label212
        '
        Me.Label212.Location = New System.Drawing.Point(8, 89)
        Me.Label212.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label212.Enabled = False
        Me.Label212.Name = "Label212"
        Me.Label212.Size = New System.Drawing.Size(100, 21)
        Me.Label212.TabIndex = 6
        Me.Label212.Text = "Divisor:"
        '
        'txtConfSampUCorrDiv
        '
        Me.txtConfSampUCorrDiv.Location = New System.Drawing.Point(114, 89)
        Me.txtConfSampUCorrDiv.Enabled = False
        Me.txtConfSampUCorrDiv.Name = "txtConfSampUCorrDiv"
        Me.txtConfSampUCorrDiv.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampUCorrDiv.TabIndex = 7
        '
        'Label214
        '
        Me.Label214.Location = New System.Drawing.Point(210, 89)
        Me.Label214.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label214.Enabled = False
        Me.Label214.Name = "Label214"
        Me.Label214.Size = New System.Drawing.Size(50, 21)
        Me.Label214.TabIndex = 8
        Me.Label214.Text = "Relay:"
        '
        'cbConfSampUCorrRelay
        '
        Me.cbConfSampUCorrRelay.Items.AddRange(New Object() {"Normally open", "Normally closed"})
        Me.cbConfSampUCorrRelay.Location = New System.Drawing.Point(266, 89)
        Me.cbConfSampUCorrRelay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfSampUCorrRelay.FormattingEnabled = True
        Me.cbConfSampUCorrRelay.Enabled = False
        Me.cbConfSampUCorrRelay.Name = "cbConfSampUCorrRelay"
        Me.cbConfSampUCorrRelay.Size = New System.Drawing.Size(130, 21)
        Me.cbConfSampUCorrRelay.TabIndex = 9
        '
        'Label176
        '
        Me.Label176.Location = New System.Drawing.Point(8, 116)
        Me.Label176.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label176.Enabled = False
        Me.Label176.Name = "Label176"
        Me.Label176.Size = New System.Drawing.Size(150, 21)
        Me.Label176.TabIndex = 10
        Me.Label176.Text = "Aux output pulse width:"
        '
        'txtConfSampAuxOutPulse
        '
        Me.txtConfSampAuxOutPulse.Location = New System.Drawing.Point(164, 116)
        Me.txtConfSampAuxOutPulse.Enabled = False
        Me.txtConfSampAuxOutPulse.Name = "txtConfSampAuxOutPulse"
        Me.txtConfSampAuxOutPulse.Size = New System.Drawing.Size(90, 20)
        Me.txtConfSampAuxOutPulse.TabIndex = 11
        '
        'Label177
        '
        Me.Label177.Location = New System.Drawing.Point(260, 116)
        Me.Label177.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label177.Enabled = False
        Me.Label177.Name = "Label177"
        Me.Label177.Size = New System.Drawing.Size(30, 21)
        Me.Label177.TabIndex = 12
        Me.Label177.Text = "ms"
        '
        'btnConfUpdatePulseOutput
        '
        Me.btnConfUpdatePulseOutput.Location = New System.Drawing.Point(8, 143)
        Me.btnConfUpdatePulseOutput.Name = "btnConfUpdatePulseOutput"
        Me.btnConfUpdatePulseOutput.Size = New System.Drawing.Size(100, 23)
        Me.btnConfUpdatePulseOutput.TabIndex = 13
        Me.btnConfUpdatePulseOutput.Text = "Update"
        Me.btnConfUpdatePulseOutput.UseVisualStyleBackColor = True
        '
        'tpConfTransducer
        '
        Me.tpConfTransducer.Controls.Add(Me.Label387)
        Me.tpConfTransducer.Controls.Add(Me.cbConfTransType)
        Me.tpConfTransducer.Controls.Add(Me.Label185)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransSerial)
        Me.tpConfTransducer.Controls.Add(Me.Label197)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransRange)
        Me.tpConfTransducer.Controls.Add(Me.Label260)
        Me.tpConfTransducer.Controls.Add(Me.Label388)
        Me.tpConfTransducer.Controls.Add(Me.Label389)
        Me.tpConfTransducer.Controls.Add(Me.Label186)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransZ1)
        Me.tpConfTransducer.Controls.Add(Me.Label191)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransG1)
        Me.tpConfTransducer.Controls.Add(Me.Label187)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransZ2)
        Me.tpConfTransducer.Controls.Add(Me.Label192)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransG2)
        Me.tpConfTransducer.Controls.Add(Me.Label188)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransZ3)
        Me.tpConfTransducer.Controls.Add(Me.Label193)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransG3)
        Me.tpConfTransducer.Controls.Add(Me.Label189)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransZ4)
        Me.tpConfTransducer.Controls.Add(Me.Label194)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransG4)
        Me.tpConfTransducer.Controls.Add(Me.Label190)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransZ5)
        Me.tpConfTransducer.Controls.Add(Me.Label195)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransG5)
        Me.tpConfTransducer.Controls.Add(Me.Label235)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransZ6)
        Me.tpConfTransducer.Controls.Add(Me.Label234)
        Me.tpConfTransducer.Controls.Add(Me.txtConfTransG6)
        Me.tpConfTransducer.Controls.Add(Me.btnConfTransCoefUpdate)
        Me.tpConfTransducer.Controls.Add(Me.btnConfTransCoefLoad)
        Me.tpConfTransducer.Controls.Add(Me.btnConfTransCoefSave)
        Me.tpConfTransducer.Location = New System.Drawing.Point(4, 22)
        Me.tpConfTransducer.AutoScroll = True
        Me.tpConfTransducer.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfTransducer.UseVisualStyleBackColor = True
        Me.tpConfTransducer.Name = "tpConfTransducer"
        Me.tpConfTransducer.Size = New System.Drawing.Size(888, 676)
        Me.tpConfTransducer.TabIndex = 7
        Me.tpConfTransducer.Text = "Transducer"
        '
        'Label387
        '
        Me.Label387.Location = New System.Drawing.Point(8, 8)
        Me.Label387.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label387.Name = "Label387"
        Me.Label387.Size = New System.Drawing.Size(100, 21)
        Me.Label387.TabIndex = 0
        Me.Label387.Text = "Transducer:"
        '
        'cbConfTransType
        '
        Me.cbConfTransType.Items.AddRange(New Object() {"Gas pressure transducer", "Aux pressure transducer"})
        Me.cbConfTransType.Location = New System.Drawing.Point(114, 8)
        Me.cbConfTransType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbConfTransType.FormattingEnabled = True
        Me.cbConfTransType.Enabled = False
        Me.cbConfTransType.Name = "cbConfTransType"
        Me.cbConfTransType.Size = New System.Drawing.Size(200, 21)
        Me.cbConfTransType.TabIndex = 1
        '
        'Label185
        '
        Me.Label185.Location = New System.Drawing.Point(8, 35)
        Me.Label185.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label185.Enabled = False
        Me.Label185.Name = "Label185"
        Me.Label185.Size = New System.Drawing.Size(100, 21)
        Me.Label185.TabIndex = 2
        Me.Label185.Text = "Serial number:"
        '
        'txtConfTransSerial
        '
        Me.txtConfTransSerial.Location = New System.Drawing.Point(114, 35)
        Me.txtConfTransSerial.Enabled = False
        Me.txtConfTransSerial.Name = "txtConfTransSerial"
        Me.txtConfTransSerial.Size = New System.Drawing.Size(120, 20)
        Me.txtConfTransSerial.TabIndex = 3
        '
        'Label197
        '
        Me.Label197.Location = New System.Drawing.Point(8, 62)
        Me.Label197.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label197.Enabled = False
        Me.Label197.Name = "Label197"
        Me.Label197.Size = New System.Drawing.Size(100, 21)
        Me.Label197.TabIndex = 4
        Me.Label197.Text = "Range:"
        '
        'txtConfTransRange
        '
        Me.txtConfTransRange.Location = New System.Drawing.Point(114, 62)
        Me.txtConfTransRange.Enabled = False
        Me.txtConfTransRange.Name = "txtConfTransRange"
        Me.txtConfTransRange.Size = New System.Drawing.Size(120, 20)
        Me.txtConfTransRange.TabIndex = 5
        '
        'Label260
        '
        Me.Label260.Location = New System.Drawing.Point(240, 62)
        Me.Label260.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label260.Enabled = False
        Me.Label260.Name = "Label260"
        Me.Label260.Size = New System.Drawing.Size(40, 21)
        Me.Label260.TabIndex = 6
        Me.Label260.Text = "kPa"
        '
        'Label388
        '
        Me.Label388.Location = New System.Drawing.Point(8, 89)
        Me.Label388.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label388.Name = "Label388"
        Me.Label388.Size = New System.Drawing.Size(200, 21)
        Me.Label388.TabIndex = 7
        Me.Label388.Text = "Zero coefficients"
        '
        'Label389
        '
        Me.Label389.Location = New System.Drawing.Point(344, 89)
        Me.Label389.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label389.Name = "Label389"
        Me.Label389.Size = New System.Drawing.Size(200, 21)
        Me.Label389.TabIndex = 8
        Me.Label389.Text = "Gain coefficients"
        '
        'Label186
        '
        Me.Label186.Location = New System.Drawing.Point(8, 116)
        Me.Label186.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label186.Enabled = False
        Me.Label186.Name = "Label186"
        Me.Label186.Size = New System.Drawing.Size(40, 21)
        Me.Label186.TabIndex = 9
        Me.Label186.Text = "Z1:"
        '
        'txtConfTransZ1
        '
        Me.txtConfTransZ1.Location = New System.Drawing.Point(54, 116)
        Me.txtConfTransZ1.Enabled = False
        Me.txtConfTransZ1.Name = "txtConfTransZ1"
        Me.txtConfTransZ1.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransZ1.TabIndex = 10
        '
        'Label191
        '
        Me.Label191.Location = New System.Drawing.Point(350, 116)
        Me.Label191.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label191.Enabled = False
        Me.Label191.Name = "Label191"
        Me.Label191.Size = New System.Drawing.Size(40, 21)
        Me.Label191.TabIndex = 11
        Me.Label191.Text = "G1:"
        '
        'txtConfTransG1
        '
        Me.txtConfTransG1.Location = New System.Drawing.Point(396, 116)
        Me.txtConfTransG1.Enabled = False
        Me.txtConfTransG1.Name = "txtConfTransG1"
        Me.txtConfTransG1.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransG1.TabIndex = 12
        '
        'Label187
        '
        Me.Label187.Location = New System.Drawing.Point(8, 141)
        Me.Label187.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label187.Enabled = False
        Me.Label187.Name = "Label187"
        Me.Label187.Size = New System.Drawing.Size(40, 21)
        Me.Label187.TabIndex = 13
        Me.Label187.Text = "Z2:"
        '
        'txtConfTransZ2
        '
        Me.txtConfTransZ2.Location = New System.Drawing.Point(54, 141)
        Me.txtConfTransZ2.Enabled = False
        Me.txtConfTransZ2.Name = "txtConfTransZ2"
        Me.txtConfTransZ2.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransZ2.TabIndex = 14
        '
        'Label192
        '
        Me.Label192.Location = New System.Drawing.Point(350, 141)
        Me.Label192.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label192.Enabled = False
        Me.Label192.Name = "Label192"
        Me.Label192.Size = New System.Drawing.Size(40, 21)
        Me.Label192.TabIndex = 15
        Me.Label192.Text = "G2:"
        '
        'txtConfTransG2
        '
        Me.txtConfTransG2.Location = New System.Drawing.Point(396, 141)
        Me.txtConfTransG2.Enabled = False
        Me.txtConfTransG2.Name = "txtConfTransG2"
        Me.txtConfTransG2.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransG2.TabIndex = 16
        '
        'Label188
        '
        Me.Label188.Location = New System.Drawing.Point(8, 166)
        Me.Label188.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label188.Enabled = False
        Me.Label188.Name = "Label188"
        Me.Label188.Size = New System.Drawing.Size(40, 21)
        Me.Label188.TabIndex = 17
        Me.Label188.Text = "Z3:"
        '
        'txtConfTransZ3
        '
        Me.txtConfTransZ3.Location = New System.Drawing.Point(54, 166)
        Me.txtConfTransZ3.Enabled = False
        Me.txtConfTransZ3.Name = "txtConfTransZ3"
        Me.txtConfTransZ3.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransZ3.TabIndex = 18
        '
        'Label193
        '
        Me.Label193.Location = New System.Drawing.Point(350, 166)
        Me.Label193.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label193.Enabled = False
        Me.Label193.Name = "Label193"
        Me.Label193.Size = New System.Drawing.Size(40, 21)
        Me.Label193.TabIndex = 19
        Me.Label193.Text = "G3:"
        '
        'txtConfTransG3
        '
        Me.txtConfTransG3.Location = New System.Drawing.Point(396, 166)
        Me.txtConfTransG3.Enabled = False
        Me.txtConfTransG3.Name = "txtConfTransG3"
        Me.txtConfTransG3.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransG3.TabIndex = 20
        '
        'Label189
        '
        Me.Label189.Location = New System.Drawing.Point(8, 191)
        Me.Label189.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label189.Enabled = False
        Me.Label189.Name = "Label189"
        Me.Label189.Size = New System.Drawing.Size(40, 21)
        Me.Label189.TabIndex = 21
        Me.Label189.Text = "Z4:"
        '
        'txtConfTransZ4
        '
        Me.txtConfTransZ4.Location = New System.Drawing.Point(54, 191)
        Me.txtConfTransZ4.Enabled = False
        Me.txtConfTransZ4.Name = "txtConfTransZ4"
        Me.txtConfTransZ4.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransZ4.TabIndex = 22
        '
        'Label194
        '
        Me.Label194.Location = New System.Drawing.Point(350, 191)
        Me.Label194.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label194.Enabled = False
        Me.Label194.Name = "Label194"
        Me.Label194.Size = New System.Drawing.Size(40, 21)
        Me.Label194.TabIndex = 23
        Me.Label194.Text = "G4:"
        '
        'txtConfTransG4
        '
        Me.txtConfTransG4.Location = New System.Drawing.Point(396, 191)
        Me.txtConfTransG4.Enabled = False
        Me.txtConfTransG4.Name = "txtConfTransG4"
        Me.txtConfTransG4.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransG4.TabIndex = 24
        '
        'Label190
        '
        Me.Label190.Location = New System.Drawing.Point(8, 216)
        Me.Label190.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label190.Enabled = False
        Me.Label190.Name = "Label190"
        Me.Label190.Size = New System.Drawing.Size(40, 21)
        Me.Label190.TabIndex = 25
        Me.Label190.Text = "Z5:"
        '
        'txtConfTransZ5
        '
        Me.txtConfTransZ5.Location = New System.Drawing.Point(54, 216)
        Me.txtConfTransZ5.Enabled = False
        Me.txtConfTransZ5.Name = "txtConfTransZ5"
        Me.txtConfTransZ5.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransZ5.TabIndex = 26
        '
        'Label195
        '
        Me.Label195.Location = New System.Drawing.Point(350, 216)
        Me.Label195.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label195.Enabled = False
        Me.Label195.Name = "Label195"
        Me.Label195.Size = New System.Drawing.Size(40, 21)
        Me.Label195.TabIndex = 27
        Me.Label195.Text = "G5:"
        '
        'txtConfTransG5
        '
        Me.txtConfTransG5.Location = New System.Drawing.Point(396, 216)
        Me.txtConfTransG5.Enabled = False
        Me.txtConfTransG5.Name = "txtConfTransG5"
        Me.txtConfTransG5.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransG5.TabIndex = 28
        '
        'Label235
        '
        Me.Label235.Location = New System.Drawing.Point(8, 241)
        Me.Label235.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label235.Enabled = False
        Me.Label235.Name = "Label235"
        Me.Label235.Size = New System.Drawing.Size(40, 21)
        Me.Label235.TabIndex = 29
        Me.Label235.Text = "Z6:"
        '
        'txtConfTransZ6
        '
        Me.txtConfTransZ6.Location = New System.Drawing.Point(54, 241)
        Me.txtConfTransZ6.Enabled = False
        Me.txtConfTransZ6.Name = "txtConfTransZ6"
        Me.txtConfTransZ6.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransZ6.TabIndex = 30
        '
        'Label234
        '
        Me.Label234.Location = New System.Drawing.Point(350, 241)
        Me.Label234.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label234.Enabled = False
        Me.Label234.Name = "Label234"
        Me.Label234.Size = New System.Drawing.Size(40, 21)
        Me.Label234.TabIndex = 31
        Me.Label234.Text = "G6:"
        '
        'txtConfTransG6
        '
        Me.txtConfTransG6.Location = New System.Drawing.Point(396, 241)
        Me.txtConfTransG6.Enabled = False
        Me.txtConfTransG6.Name = "txtConfTransG6"
        Me.txtConfTransG6.Size = New System.Drawing.Size(150, 20)
        Me.txtConfTransG6.TabIndex = 32
        '
        'btnConfTransCoefUpdate
        '
        Me.btnConfTransCoefUpdate.Location = New System.Drawing.Point(8, 266)
        Me.btnConfTransCoefUpdate.Enabled = False
        Me.btnConfTransCoefUpdate.Name = "btnConfTransCoefUpdate"
        Me.btnConfTransCoefUpdate.Size = New System.Drawing.Size(140, 23)
        Me.btnConfTransCoefUpdate.TabIndex = 33
        Me.btnConfTransCoefUpdate.Text = "Update coefficients"
        Me.btnConfTransCoefUpdate.UseVisualStyleBackColor = True
        '
        'btnConfTransCoefLoad
        '
        Me.btnConfTransCoefLoad.Location = New System.Drawing.Point(154, 266)
        Me.btnConfTransCoefLoad.Name = "btnConfTransCoefLoad"
        Me.btnConfTransCoefLoad.Size = New System.Drawing.Size(120, 23)
        Me.btnConfTransCoefLoad.TabIndex = 34
        Me.btnConfTransCoefLoad.Text = "Load from file..."
        Me.btnConfTransCoefLoad.UseVisualStyleBackColor = True
        '
        'btnConfTransCoefSave
        '
        Me.btnConfTransCoefSave.Location = New System.Drawing.Point(280, 266)
        Me.btnConfTransCoefSave.Name = "btnConfTransCoefSave"
        Me.btnConfTransCoefSave.Size = New System.Drawing.Size(120, 23)
        Me.btnConfTransCoefSave.TabIndex = 35
        Me.btnConfTransCoefSave.Text = "Save to file..."
        Me.btnConfTransCoefSave.UseVisualStyleBackColor = True
        '
        'tpConfEmailSchedule
        '
        Me.tpConfEmailSchedule.Controls.Add(Me.lbNotSupportedEmailOut)
        Me.tpConfEmailSchedule.Controls.Add(Me.Label206)
        Me.tpConfEmailSchedule.Controls.Add(Me.cblConfMSchW1)
        Me.tpConfEmailSchedule.Controls.Add(Me.btnToggleAllWeekDays)
        Me.tpConfEmailSchedule.Controls.Add(Me.Label25)
        Me.tpConfEmailSchedule.Controls.Add(Me.cbEmailMonthlyDate1)
        Me.tpConfEmailSchedule.Controls.Add(Me.Label201)
        Me.tpConfEmailSchedule.Controls.Add(Me.cbEmailMonthlyDate2)
        Me.tpConfEmailSchedule.Controls.Add(Me.Label124)
        Me.tpConfEmailSchedule.Controls.Add(Me.numConfMSchHr)
        Me.tpConfEmailSchedule.Controls.Add(Me.Label203)
        Me.tpConfEmailSchedule.Controls.Add(Me.numConfMSchMin)
        Me.tpConfEmailSchedule.Controls.Add(Me.Label151)
        Me.tpConfEmailSchedule.Controls.Add(Me.Label175)
        Me.tpConfEmailSchedule.Controls.Add(Me.cbEmailReportContent)
        Me.tpConfEmailSchedule.Controls.Add(Me.Label149)
        Me.tpConfEmailSchedule.Controls.Add(Me.nudEmailReportDays)
        Me.tpConfEmailSchedule.Controls.Add(Me.Label207)
        Me.tpConfEmailSchedule.Controls.Add(Me.lbMsgDataStreaming)
        Me.tpConfEmailSchedule.Controls.Add(Me.btnConfMSchUpdate)
        Me.tpConfEmailSchedule.Location = New System.Drawing.Point(4, 22)
        Me.tpConfEmailSchedule.AutoScroll = True
        Me.tpConfEmailSchedule.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfEmailSchedule.UseVisualStyleBackColor = True
        Me.tpConfEmailSchedule.Name = "tpConfEmailSchedule"
        Me.tpConfEmailSchedule.Size = New System.Drawing.Size(888, 676)
        Me.tpConfEmailSchedule.TabIndex = 8
        Me.tpConfEmailSchedule.Text = "E-mail-out schedule"
        '
        'lbNotSupportedEmailOut
        '
        Me.lbNotSupportedEmailOut.Location = New System.Drawing.Point(8, 8)
        Me.lbNotSupportedEmailOut.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbNotSupportedEmailOut.ForeColor = System.Drawing.Color.Red
        Me.lbNotSupportedEmailOut.Visible = False
        Me.lbNotSupportedEmailOut.Name = "lbNotSupportedEmailOut"
        Me.lbNotSupportedEmailOut.Size = New System.Drawing.Size(400, 21)
        Me.lbNotSupportedEmailOut.TabIndex = 0
        Me.lbNotSupportedEmailOut.Text = "E-mail-out scheduling is not supported by this device."
        '
        'Label206
        '
        Me.Label206.Location = New System.Drawing.Point(8, 35)
        Me.Label206.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label206.Enabled = False
        Me.Label206.Name = "Label206"
        Me.Label206.Size = New System.Drawing.Size(120, 21)
        Me.Label206.TabIndex = 1
        Me.Label206.Text = "Week days:"
        '
        'cblConfMSchW1
        '
        Me.cblConfMSchW1.Items.AddRange(New Object() {"Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday", "Sunday"})
        Me.cblConfMSchW1.Location = New System.Drawing.Point(134, 35)
        Me.cblConfMSchW1.CheckOnClick = True
        Me.cblConfMSchW1.FormattingEnabled = True
        Me.cblConfMSchW1.Enabled = False
        Me.cblConfMSchW1.Name = "cblConfMSchW1"
        Me.cblConfMSchW1.Size = New System.Drawing.Size(150, 120)
        Me.cblConfMSchW1.TabIndex = 2
        '
        'btnToggleAllWeekDays
        '
        Me.btnToggleAllWeekDays.Location = New System.Drawing.Point(290, 35)
        Me.btnToggleAllWeekDays.Enabled = False
        Me.btnToggleAllWeekDays.Name = "btnToggleAllWeekDays"
        Me.btnToggleAllWeekDays.Size = New System.Drawing.Size(90, 23)
        Me.btnToggleAllWeekDays.TabIndex = 3
        Me.btnToggleAllWeekDays.Text = "All / none"
        Me.btnToggleAllWeekDays.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(8, 161)
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label25.Enabled = False
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(120, 21)
        Me.Label25.TabIndex = 4
        Me.Label25.Text = "Monthly date 1:"
        '
        'cbEmailMonthlyDate1
        '
        Me.cbEmailMonthlyDate1.Items.AddRange(New Object() {"None", "01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31"})
        Me.cbEmailMonthlyDate1.Location = New System.Drawing.Point(134, 161)
        Me.cbEmailMonthlyDate1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEmailMonthlyDate1.FormattingEnabled = True
        Me.cbEmailMonthlyDate1.Enabled = False
        Me.cbEmailMonthlyDate1.Name = "cbEmailMonthlyDate1"
        Me.cbEmailMonthlyDate1.Size = New System.Drawing.Size(70, 21)
        Me.cbEmailMonthlyDate1.TabIndex = 5
        '
        'Label201
        '
        Me.Label201.Location = New System.Drawing.Point(8, 188)
        Me.Label201.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label201.Enabled = False
        Me.Label201.Name = "Label201"
        Me.Label201.Size = New System.Drawing.Size(120, 21)
        Me.Label201.TabIndex = 6
        Me.Label201.Text = "Monthly date 2:"
        '
        'cbEmailMonthlyDate2
        '
        Me.cbEmailMonthlyDate2.Items.AddRange(New Object() {"None", "01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31"})
        Me.cbEmailMonthlyDate2.Location = New System.Drawing.Point(134, 188)
        Me.cbEmailMonthlyDate2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEmailMonthlyDate2.FormattingEnabled = True
        Me.cbEmailMonthlyDate2.Enabled = False
        Me.cbEmailMonthlyDate2.Name = "cbEmailMonthlyDate2"
        Me.cbEmailMonthlyDate2.Size = New System.Drawing.Size(70, 21)
        Me.cbEmailMonthlyDate2.TabIndex = 7
        '
        'Label124
        '
        Me.Label124.Location = New System.Drawing.Point(8, 215)
        Me.Label124.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label124.Enabled = False
        Me.Label124.Name = "Label124"
        Me.Label124.Size = New System.Drawing.Size(120, 21)
        Me.Label124.TabIndex = 8
        Me.Label124.Text = "Time:"
        '
        'numConfMSchHr
        '
        Me.numConfMSchHr.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.numConfMSchHr.Location = New System.Drawing.Point(134, 215)
        Me.numConfMSchHr.Enabled = False
        Me.numConfMSchHr.Name = "numConfMSchHr"
        Me.numConfMSchHr.Size = New System.Drawing.Size(50, 20)
        Me.numConfMSchHr.TabIndex = 9
        '
        'Label203
        '
        Me.Label203.Location = New System.Drawing.Point(190, 215)
        Me.Label203.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label203.Enabled = False
        Me.Label203.Name = "Label203"
        Me.Label203.Size = New System.Drawing.Size(10, 21)
        Me.Label203.TabIndex = 10
        Me.Label203.Text = ":"
        '
        'numConfMSchMin
        '
        Me.numConfMSchMin.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.numConfMSchMin.Location = New System.Drawing.Point(206, 215)
        Me.numConfMSchMin.Enabled = False
        Me.numConfMSchMin.Name = "numConfMSchMin"
        Me.numConfMSchMin.Size = New System.Drawing.Size(50, 20)
        Me.numConfMSchMin.TabIndex = 11
        '
        'Label151
        '
        Me.Label151.Location = New System.Drawing.Point(262, 215)
        Me.Label151.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label151.Enabled = False
        Me.Label151.Name = "Label151"
        Me.Label151.Size = New System.Drawing.Size(60, 21)
        Me.Label151.TabIndex = 12
        Me.Label151.Text = "(hh:mm)"
        '
        'Label175
        '
        Me.Label175.Location = New System.Drawing.Point(8, 242)
        Me.Label175.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label175.Enabled = False
        Me.Label175.Name = "Label175"
        Me.Label175.Size = New System.Drawing.Size(120, 21)
        Me.Label175.TabIndex = 13
        Me.Label175.Text = "Report content:"
        '
        'cbEmailReportContent
        '
        Me.cbEmailReportContent.Items.AddRange(New Object() {"Profile", "Event log", "Both"})
        Me.cbEmailReportContent.Location = New System.Drawing.Point(134, 242)
        Me.cbEmailReportContent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEmailReportContent.FormattingEnabled = True
        Me.cbEmailReportContent.Enabled = False
        Me.cbEmailReportContent.Name = "cbEmailReportContent"
        Me.cbEmailReportContent.Size = New System.Drawing.Size(120, 21)
        Me.cbEmailReportContent.TabIndex = 14
        '
        'Label149
        '
        Me.Label149.Location = New System.Drawing.Point(8, 269)
        Me.Label149.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label149.Enabled = False
        Me.Label149.Name = "Label149"
        Me.Label149.Size = New System.Drawing.Size(120, 21)
        Me.Label149.TabIndex = 15
        Me.Label149.Text = "Report period:"
        '
        'nudEmailReportDays
        '
        Me.nudEmailReportDays.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.nudEmailReportDays.Location = New System.Drawing.Point(134, 269)
        Me.nudEmailReportDays.Enabled = False
        Me.nudEmailReportDays.Name = "nudEmailReportDays"
        Me.nudEmailReportDays.Size = New System.Drawing.Size(60, 20)
        Me.nudEmailReportDays.TabIndex = 16
        '
        'Label207
        '
        Me.Label207.Location = New System.Drawing.Point(200, 269)
        Me.Label207.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label207.Enabled = False
        Me.Label207.Name = "Label207"
        Me.Label207.Size = New System.Drawing.Size(40, 21)
        Me.Label207.TabIndex = 17
        Me.Label207.Text = "days"
        '
        'lbMsgDataStreaming
        '
        Me.lbMsgDataStreaming.Location = New System.Drawing.Point(8, 296)
        Me.lbMsgDataStreaming.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMsgDataStreaming.Visible = False
        Me.lbMsgDataStreaming.Name = "lbMsgDataStreaming"
        Me.lbMsgDataStreaming.Size = New System.Drawing.Size(400, 21)
        Me.lbMsgDataStreaming.TabIndex = 18
        Me.lbMsgDataStreaming.Text = "Data streaming settings are on the Data streaming page."
        '
        'btnConfMSchUpdate
        '
        Me.btnConfMSchUpdate.Location = New System.Drawing.Point(8, 323)
        Me.btnConfMSchUpdate.Enabled = False
        Me.btnConfMSchUpdate.Name = "btnConfMSchUpdate"
        Me.btnConfMSchUpdate.Size = New System.Drawing.Size(100, 23)
        Me.btnConfMSchUpdate.TabIndex = 19
        Me.btnConfMSchUpdate.Text = "Update"
        Me.btnConfMSchUpdate.UseVisualStyleBackColor = True
        '
        'tpConfWakeup
        '
        Me.tpConfWakeup.Controls.Add(Me.gbWakProfiler)
        Me.tpConfWakeup.Controls.Add(Me.gbWakDisplay)
        Me.tpConfWakeup.Controls.Add(Me.gbWakZigBee)
        Me.tpConfWakeup.Controls.Add(Me.gbWakModbus)
        Me.tpConfWakeup.Location = New System.Drawing.Point(4, 22)
        Me.tpConfWakeup.AutoScroll = True
        Me.tpConfWakeup.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfWakeup.UseVisualStyleBackColor = True
        Me.tpConfWakeup.Name = "tpConfWakeup"
        Me.tpConfWakeup.Size = New System.Drawing.Size(888, 676)
        Me.tpConfWakeup.TabIndex = 9
        Me.tpConfWakeup.Text = "Wake-up schedule"
        '
        'gbWakProfiler
        '
        Me.gbWakProfiler.Controls.Add(Me.Label249)
        Me.gbWakProfiler.Controls.Add(Me.nudWakExtPwrProfiler)
        Me.gbWakProfiler.Controls.Add(Me.cbWakExtPwrProfiler)
        Me.gbWakProfiler.Controls.Add(Me.Label250)
        Me.gbWakProfiler.Controls.Add(Me.nudWakBatNormProfiler)
        Me.gbWakProfiler.Controls.Add(Me.cbWakBatNormProfiler)
        Me.gbWakProfiler.Controls.Add(Me.Label251)
        Me.gbWakProfiler.Controls.Add(Me.nudWakBatLowProfiler)
        Me.gbWakProfiler.Controls.Add(Me.cbWakBatLowProfiler)
        Me.gbWakProfiler.Location = New System.Drawing.Point(8, 8)
        Me.gbWakProfiler.Name = "gbWakProfiler"
        Me.gbWakProfiler.Size = New System.Drawing.Size(280, 99)
        Me.gbWakProfiler.TabIndex = 0
        Me.gbWakProfiler.Text = "Profiler"
        '
        'Label249
        '
        Me.Label249.Location = New System.Drawing.Point(8, 20)
        Me.Label249.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label249.Enabled = False
        Me.Label249.Name = "Label249"
        Me.Label249.Size = New System.Drawing.Size(100, 21)
        Me.Label249.TabIndex = 0
        Me.Label249.Text = "External power:"
        '
        'nudWakExtPwrProfiler
        '
        Me.nudWakExtPwrProfiler.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudWakExtPwrProfiler.Location = New System.Drawing.Point(114, 20)
        Me.nudWakExtPwrProfiler.Enabled = False
        Me.nudWakExtPwrProfiler.Name = "nudWakExtPwrProfiler"
        Me.nudWakExtPwrProfiler.Size = New System.Drawing.Size(60, 20)
        Me.nudWakExtPwrProfiler.TabIndex = 1
        '
        'cbWakExtPwrProfiler
        '
        Me.cbWakExtPwrProfiler.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbWakExtPwrProfiler.Location = New System.Drawing.Point(180, 20)
        Me.cbWakExtPwrProfiler.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWakExtPwrProfiler.FormattingEnabled = True
        Me.cbWakExtPwrProfiler.Enabled = False
        Me.cbWakExtPwrProfiler.Name = "cbWakExtPwrProfiler"
        Me.cbWakExtPwrProfiler.Size = New System.Drawing.Size(90, 21)
        Me.cbWakExtPwrProfiler.TabIndex = 2
        '
        'Label250
        '
        Me.Label250.Location = New System.Drawing.Point(8, 45)
        Me.Label250.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label250.Enabled = False
        Me.Label250.Name = "Label250"
        Me.Label250.Size = New System.Drawing.Size(100, 21)
        Me.Label250.TabIndex = 3
        Me.Label250.Text = "Battery normal:"
        '
        'nudWakBatNormProfiler
        '
        Me.nudWakBatNormProfiler.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudWakBatNormProfiler.Location = New System.Drawing.Point(114, 45)
        Me.nudWakBatNormProfiler.Enabled = False
        Me.nudWakBatNormProfiler.Name = "nudWakBatNormProfiler"
        Me.nudWakBatNormProfiler.Size = New System.Drawing.Size(60, 20)
        Me.nudWakBatNormProfiler.TabIndex = 4
        '
        'cbWakBatNormProfiler
        '
        Me.cbWakBatNormProfiler.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbWakBatNormProfiler.Location = New System.Drawing.Point(180, 45)
        Me.cbWakBatNormProfiler.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWakBatNormProfiler.FormattingEnabled = True
        Me.cbWakBatNormProfiler.Enabled = False
        Me.cbWakBatNormProfiler.Name = "cbWakBatNormProfiler"
        Me.cbWakBatNormProfiler.Size = New System.Drawing.Size(90, 21)
        Me.cbWakBatNormProfiler.TabIndex = 5
        '
        'Label251
        '
        Me.Label251.Location = New System.Drawing.Point(8, 70)
        Me.Label251.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label251.Enabled = False
        Me.Label251.Name = "Label251"
        Me.Label251.Size = New System.Drawing.Size(100, 21)
        Me.Label251.TabIndex = 6
        Me.Label251.Text = "Battery low:"
        '
        'nudWakBatLowProfiler
        '
        Me.nudWakBatLowProfiler.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudWakBatLowProfiler.Location = New System.Drawing.Point(114, 70)
        Me.nudWakBatLowProfiler.Enabled = False
        Me.nudWakBatLowProfiler.Name = "nudWakBatLowProfiler"
        Me.nudWakBatLowProfiler.Size = New System.Drawing.Size(60, 20)
        Me.nudWakBatLowProfiler.TabIndex = 7
        '
        'cbWakBatLowProfiler
        '
        Me.cbWakBatLowProfiler.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbWakBatLowProfiler.Location = New System.Drawing.Point(180, 70)
        Me.cbWakBatLowProfiler.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWakBatLowProfiler.FormattingEnabled = True
        Me.cbWakBatLowProfiler.Enabled = False
        Me.cbWakBatLowProfiler.Name = "cbWakBatLowProfiler"
        Me.cbWakBatLowProfiler.Size = New System.Drawing.Size(90, 21)
        Me.cbWakBatLowProfiler.TabIndex = 8
        '
        'gbWakDisplay
        '
        Me.gbWakDisplay.Controls.Add(Me.Label254)
        Me.gbWakDisplay.Controls.Add(Me.nudWakExtPwrDisplay)
        Me.gbWakDisplay.Controls.Add(Me.cbWakExtPwrDisplay)
        Me.gbWakDisplay.Controls.Add(Me.Label253)
        Me.gbWakDisplay.Controls.Add(Me.nudWakBatNormDisplay)
        Me.gbWakDisplay.Controls.Add(Me.cbWakBatNormDisplay)
        Me.gbWakDisplay.Controls.Add(Me.Label252)
        Me.gbWakDisplay.Controls.Add(Me.nudWakBatLowDisplay)
        Me.gbWakDisplay.Controls.Add(Me.cbWakBatLowDisplay)
        Me.gbWakDisplay.Location = New System.Drawing.Point(294, 8)
        Me.gbWakDisplay.Name = "gbWakDisplay"
        Me.gbWakDisplay.Size = New System.Drawing.Size(280, 99)
        Me.gbWakDisplay.TabIndex = 1
        Me.gbWakDisplay.Text = "Display"
        '
        'Label254
        '
        Me.Label254.Location = New System.Drawing.Point(8, 20)
        Me.Label254.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label254.Enabled = False
        Me.Label254.Name = "Label254"
        Me.Label254.Size = New System.Drawing.Size(100, 21)
        Me.Label254.TabIndex = 0
        Me.Label254.Text = "External power:"
        '
        'nudWakExtPwrDisplay
        '
        Me.nudWakExtPwrDisplay.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudWakExtPwrDisplay.Location = New System.Drawing.Point(114, 20)
        Me.nudWakExtPwrDisplay.Enabled = False
        Me.nudWakExtPwrDisplay.Name = "nudWakExtPwrDisplay"
        Me.nudWakExtPwrDisplay.Size = New System.Drawing.Size(60, 20)
        Me.nudWakExtPwrDisplay.TabIndex = 1
        '
        'cbWakExtPwrDisplay
        '
        Me.cbWakExtPwrDisplay.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbWakExtPwrDisplay.Location = New System.Drawing.Point(180, 20)
        Me.cbWakExtPwrDisplay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWakExtPwrDisplay.FormattingEnabled = True
        Me.cbWakExtPwrDisplay.Enabled = False
        Me.cbWakExtPwrDisplay.Name = "cbWakExtPwrDisplay"
        Me.cbWakExtPwrDisplay.Size = New System.Drawing.Size(90, 21)
        Me.cbWakExtPwrDisplay.TabIndex = 2
        '
        'Label253
        '
        Me.Label253.Location = New System.Drawing.Point(8, 45)
        Me.Label253.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label253.Enabled = False
        Me.Label253.Name = "Label253"
        Me.Label253.Size = New System.Drawing.Size(100, 21)
        Me.Label253.TabIndex = 3
        Me.Label253.Text = "Battery normal:"
        '
        'nudWakBatNormDisplay
        '
        Me.nudWakBatNormDisplay.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudWakBatNormDisplay.Location = New System.Drawing.Point(114, 45)
        Me.nudWakBatNormDisplay.Enabled = False
        Me.nudWakBatNormDisplay.Name = "nudWakBatNormDisplay"
        Me.nudWakBatNormDisplay.Size = New System.Drawing.Size(60, 20)
        Me.nudWakBatNormDisplay.TabIndex = 4
        '
        'cbWakBatNormDisplay
        '
        Me.cbWakBatNormDisplay.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbWakBatNormDisplay.Location = New System.Drawing.Point(180, 45)
        Me.cbWakBatNormDisplay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWakBatNormDisplay.FormattingEnabled = True
        Me.cbWakBatNormDisplay.Enabled = False
        Me.cbWakBatNormDisplay.Name = "cbWakBatNormDisplay"
        Me.cbWakBatNormDisplay.Size = New System.Drawing.Size(90, 21)
        Me.cbWakBatNormDisplay.TabIndex = 5
        '
        'Label252
        '
        Me.Label252.Location = New System.Drawing.Point(8, 70)
        Me.Label252.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label252.Enabled = False
        Me.Label252.Name = "Label252"
        Me.Label252.Size = New System.Drawing.Size(100, 21)
        Me.Label252.TabIndex = 6
        Me.Label252.Text = "Battery low:"
        '
        'nudWakBatLowDisplay
        '
        Me.nudWakBatLowDisplay.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudWakBatLowDisplay.Location = New System.Drawing.Point(114, 70)
        Me.nudWakBatLowDisplay.Enabled = False
        Me.nudWakBatLowDisplay.Name = "nudWakBatLowDisplay"
        Me.nudWakBatLowDisplay.Size = New System.Drawing.Size(60, 20)
        Me.nudWakBatLowDisplay.TabIndex = 7
        '
        'cbWakBatLowDisplay
        '
        Me.cbWakBatLowDisplay.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbWakBatLowDisplay.Location = New System.Drawing.Point(180, 70)
        Me.cbWakBatLowDisplay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWakBatLowDisplay.FormattingEnabled = True
        Me.cbWakBatLowDisplay.Enabled = False
        Me.cbWakBatLowDisplay.Name = "cbWakBatLowDisplay"
        Me.cbWakBatLowDisplay.Size = New System.Drawing.Size(90, 21)
        Me.cbWakBatLowDisplay.TabIndex = 8
        '
        'gbWakZigBee
        '
        Me.gbWakZigBee.Controls.Add(Me.Label257)
        Me.gbWakZigBee.Controls.Add(Me.nudWakExtPwrZigBee)
        Me.gbWakZigBee.Controls.Add(Me.cbWakExtPwrZigBee)
        Me.gbWakZigBee.Controls.Add(Me.Label256)
        Me.gbWakZigBee.Controls.Add(Me.nudWakBatNormZigBee)
        Me.gbWakZigBee.Controls.Add(Me.cbWakBatNormZigBee)
        Me.gbWakZigBee.Controls.Add(Me.Label255)
        Me.gbWakZigBee.Controls.Add(Me.nudWakBatLowZigBee)
        Me.gbWakZigBee.Controls.Add(Me.cbWakBatLowZigBee)
        Me.gbWakZigBee.Location = New System.Drawing.Point(8, 113)
        Me.gbWakZigBee.Name = "gbWakZigBee"
        Me.gbWakZigBee.Size = New System.Drawing.Size(280, 99)
        Me.gbWakZigBee.TabIndex = 2
        Me.gbWakZigBee.Text = "ZigBee"
        '
        'Label257
        '
        Me.Label257.Location = New System.Drawing.Point(8, 20)
        Me.Label257.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label257.Enabled = False
        Me.Label257.Name = "Label257"
        Me.Label257.Size = New System.Drawing.Size(100, 21)
        Me.Label257.TabIndex = 0
        Me.Label257.Text = "External power:"
        '
        'nudWakExtPwrZigBee
        '
        Me.nudWakExtPwrZigBee.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudWakExtPwrZigBee.Location = New System.Drawing.Point(114, 20)
        Me.nudWakExtPwrZigBee.Enabled = False
        Me.nudWakExtPwrZigBee.Name = "nudWakExtPwrZigBee"
        Me.nudWakExtPwrZigBee.Size = New System.Drawing.Size(60, 20)
        Me.nudWakExtPwrZigBee.TabIndex = 1
        '
        'cbWakExtPwrZigBee
        '
        Me.cbWakExtPwrZigBee.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbWakExtPwrZigBee.Location = New System.Drawing.Point(180, 20)
        Me.cbWakExtPwrZigBee.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWakExtPwrZigBee.FormattingEnabled = True
        Me.cbWakExtPwrZigBee.Enabled = False
        Me.cbWakExtPwrZigBee.Name = "cbWakExtPwrZigBee"
        Me.cbWakExtPwrZigBee.Size = New System.Drawing.Size(90, 21)
        Me.cbWakExtPwrZigBee.TabIndex = 2
        '
        'Label256
        '
        Me.Label256.Location = New System.Drawing.Point(8, 45)
        Me.Label256.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label256.Enabled = False
        Me.Label256.Name = "Label256"
        Me.Label256.Size = New System.Drawing.Size(100, 21)
        Me.Label256.TabIndex = 3
        Me.Label256.Text = "Battery normal:"
        '
        'nudWakBatNormZigBee
        '
        Me.nudWakBatNormZigBee.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudWakBatNormZigBee.Location = New System.Drawing.Point(114, 45)
        Me.nudWakBatNormZigBee.Enabled = False
        Me.nudWakBatNormZigBee.Name = "nudWakBatNormZigBee"
        Me.nudWakBatNormZigBee.Size = New System.Drawing.Size(60, 20)
        Me.nudWakBatNormZigBee.TabIndex = 4
        '
        'cbWakBatNormZigBee
        '
        Me.cbWakBatNormZigBee.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbWakBatNormZigBee.Location = New System.Drawing.Point(180, 45)
        Me.cbWakBatNormZigBee.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWakBatNormZigBee.FormattingEnabled = True
        Me.cbWakBatNormZigBee.Enabled = False
        Me.cbWakBatNormZigBee.Name = "cbWakBatNormZigBee"
        Me.cbWakBatNormZigBee.Size = New System.Drawing.Size(90, 21)
        Me.cbWakBatNormZigBee.TabIndex = 5
        '
        'Label255
        '
        Me.Label255.Location = New System.Drawing.Point(8, 70)
        Me.Label255.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label255.Enabled = False
        Me.Label255.Name = "Label255"
        Me.Label255.Size = New System.Drawing.Size(100, 21)
        Me.Label255.TabIndex = 6
        Me.Label255.Text = "Battery low:"
        '
        'nudWakBatLowZigBee
        '
        Me.nudWakBatLowZigBee.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudWakBatLowZigBee.Location = New System.Drawing.Point(114, 70)
        Me.nudWakBatLowZigBee.Enabled = False
        Me.nudWakBatLowZigBee.Name = "nudWakBatLowZigBee"
        Me.nudWakBatLowZigBee.Size = New System.Drawing.Size(60, 20)
        Me.nudWakBatLowZigBee.TabIndex = 7
        '
        'cbWakBatLowZigBee
        '
        Me.cbWakBatLowZigBee.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbWakBatLowZigBee.Location = New System.Drawing.Point(180, 70)
        Me.cbWakBatLowZigBee.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWakBatLowZigBee.FormattingEnabled = True
        Me.cbWakBatLowZigBee.Enabled = False
        Me.cbWakBatLowZigBee.Name = "cbWakBatLowZigBee"
        Me.cbWakBatLowZigBee.Size = New System.Drawing.Size(90, 21)
        Me.cbWakBatLowZigBee.TabIndex = 8
        '
        'gbWakModbus
        '
        Me.gbWakModbus.Controls.Add(Me.Label258)
        Me.gbWakModbus.Controls.Add(Me.nudWakModBusReg)
        Me.gbWakModbus.Controls.Add(Me.cbWakModBusReg)
        Me.gbWakModbus.Controls.Add(Me.Label259)
        Me.gbWakModbus.Controls.Add(Me.nudWakModBusCon)
        Me.gbWakModbus.Controls.Add(Me.cbWakModBusCon)
        Me.gbWakModbus.Location = New System.Drawing.Point(294, 113)
        Me.gbWakModbus.Name = "gbWakModbus"
        Me.gbWakModbus.Size = New System.Drawing.Size(290, 76)
        Me.gbWakModbus.TabIndex = 3
        Me.gbWakModbus.Text = "Modbus"
        '
        'Label258
        '
        Me.Label258.Location = New System.Drawing.Point(8, 20)
        Me.Label258.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label258.Enabled = False
        Me.Label258.Name = "Label258"
        Me.Label258.Size = New System.Drawing.Size(110, 21)
        Me.Label258.TabIndex = 0
        Me.Label258.Text = "Register refresh:"
        '
        'nudWakModBusReg
        '
        Me.nudWakModBusReg.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudWakModBusReg.Location = New System.Drawing.Point(124, 20)
        Me.nudWakModBusReg.Enabled = False
        Me.nudWakModBusReg.Name = "nudWakModBusReg"
        Me.nudWakModBusReg.Size = New System.Drawing.Size(60, 20)
        Me.nudWakModBusReg.TabIndex = 1
        '
        'cbWakModBusReg
        '
        Me.cbWakModBusReg.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbWakModBusReg.Location = New System.Drawing.Point(190, 20)
        Me.cbWakModBusReg.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWakModBusReg.FormattingEnabled = True
        Me.cbWakModBusReg.Enabled = False
        Me.cbWakModBusReg.Name = "cbWakModBusReg"
        Me.cbWakModBusReg.Size = New System.Drawing.Size(90, 21)
        Me.cbWakModBusReg.TabIndex = 2
        '
        'Label259
        '
        Me.Label259.Location = New System.Drawing.Point(8, 45)
        Me.Label259.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label259.Enabled = False
        Me.Label259.Name = "Label259"
        Me.Label259.Size = New System.Drawing.Size(110, 21)
        Me.Label259.TabIndex = 3
        Me.Label259.Text = "Connection retry:"
        '
        'nudWakModBusCon
        '
        Me.nudWakModBusCon.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudWakModBusCon.Location = New System.Drawing.Point(124, 45)
        Me.nudWakModBusCon.Enabled = False
        Me.nudWakModBusCon.Name = "nudWakModBusCon"
        Me.nudWakModBusCon.Size = New System.Drawing.Size(60, 20)
        Me.nudWakModBusCon.TabIndex = 4
        '
        'cbWakModBusCon
        '
        Me.cbWakModBusCon.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbWakModBusCon.Location = New System.Drawing.Point(190, 45)
        Me.cbWakModBusCon.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWakModBusCon.FormattingEnabled = True
        Me.cbWakModBusCon.Enabled = False
        Me.cbWakModBusCon.Name = "cbWakModBusCon"
        Me.cbWakModBusCon.Size = New System.Drawing.Size(90, 21)
        Me.cbWakModBusCon.TabIndex = 5
        '
        'tpConfStreaming
        '
        Me.tpConfStreaming.Controls.Add(Me.lbNotSupportedDataStreaming)
        Me.tpConfStreaming.Controls.Add(Me.Label78)
        Me.tpConfStreaming.Controls.Add(Me.txtStreamPwd)
        Me.tpConfStreaming.Controls.Add(Me.Label95)
        Me.tpConfStreaming.Controls.Add(Me.txtStreamPwdAgain)
        Me.tpConfStreaming.Controls.Add(Me.Label390)
        Me.tpConfStreaming.Controls.Add(Me.Label41)
        Me.tpConfStreaming.Controls.Add(Me.nudStreamPwrExt)
        Me.tpConfStreaming.Controls.Add(Me.cbStreamPwrExt)
        Me.tpConfStreaming.Controls.Add(Me.Label33)
        Me.tpConfStreaming.Controls.Add(Me.nudStreamPwrBat)
        Me.tpConfStreaming.Controls.Add(Me.cbStreamPwrBat)
        Me.tpConfStreaming.Controls.Add(Me.Label19)
        Me.tpConfStreaming.Controls.Add(Me.nudStreamPwrBatLow)
        Me.tpConfStreaming.Controls.Add(Me.cbStreamPwrBatLow)
        Me.tpConfStreaming.Controls.Add(Me.Label76)
        Me.tpConfStreaming.Controls.Add(Me.txtStreamMaxRetries)
        Me.tpConfStreaming.Controls.Add(Me.btnStreamSave)
        Me.tpConfStreaming.Location = New System.Drawing.Point(4, 22)
        Me.tpConfStreaming.AutoScroll = True
        Me.tpConfStreaming.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfStreaming.UseVisualStyleBackColor = True
        Me.tpConfStreaming.Name = "tpConfStreaming"
        Me.tpConfStreaming.Size = New System.Drawing.Size(888, 676)
        Me.tpConfStreaming.TabIndex = 10
        Me.tpConfStreaming.Text = "Data streaming"
        '
        'lbNotSupportedDataStreaming
        '
        Me.lbNotSupportedDataStreaming.Location = New System.Drawing.Point(8, 8)
        Me.lbNotSupportedDataStreaming.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbNotSupportedDataStreaming.ForeColor = System.Drawing.Color.Red
        Me.lbNotSupportedDataStreaming.Visible = False
        Me.lbNotSupportedDataStreaming.Name = "lbNotSupportedDataStreaming"
        Me.lbNotSupportedDataStreaming.Size = New System.Drawing.Size(400, 21)
        Me.lbNotSupportedDataStreaming.TabIndex = 0
        Me.lbNotSupportedDataStreaming.Text = "Data streaming is not supported by this device."
        '
        'Label78
        '
        Me.Label78.Location = New System.Drawing.Point(8, 35)
        Me.Label78.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label78.Enabled = False
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(140, 21)
        Me.Label78.TabIndex = 1
        Me.Label78.Text = "Passkey:"
        '
        'txtStreamPwd
        '
        Me.txtStreamPwd.Location = New System.Drawing.Point(154, 35)
        Me.txtStreamPwd.UseSystemPasswordChar = True
        Me.txtStreamPwd.Enabled = False
        Me.txtStreamPwd.Name = "txtStreamPwd"
        Me.txtStreamPwd.Size = New System.Drawing.Size(160, 20)
        Me.txtStreamPwd.TabIndex = 2
        '
        'Label95
        '
        Me.Label95.Location = New System.Drawing.Point(8, 62)
        Me.Label95.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label95.Enabled = False
        Me.Label95.Name = "Label95"
        Me.Label95.Size = New System.Drawing.Size(140, 21)
        Me.Label95.TabIndex = 3
        Me.Label95.Text = "Confirm passkey:"
        '
        'txtStreamPwdAgain
        '
        Me.txtStreamPwdAgain.Location = New System.Drawing.Point(154, 62)
        Me.txtStreamPwdAgain.UseSystemPasswordChar = True
        Me.txtStreamPwdAgain.Enabled = False
        Me.txtStreamPwdAgain.Name = "txtStreamPwdAgain"
        Me.txtStreamPwdAgain.Size = New System.Drawing.Size(160, 20)
        Me.txtStreamPwdAgain.TabIndex = 4
        '
        'Label390
        '
        Me.Label390.Location = New System.Drawing.Point(8, 89)
        Me.Label390.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label390.Name = "Label390"
        Me.Label390.Size = New System.Drawing.Size(200, 21)
        Me.Label390.TabIndex = 5
        Me.Label390.Text = "Send interval"
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(8, 116)
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label41.Enabled = False
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(140, 21)
        Me.Label41.TabIndex = 6
        Me.Label41.Text = "External power:"
        '
        'nudStreamPwrExt
        '
        Me.nudStreamPwrExt.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudStreamPwrExt.Location = New System.Drawing.Point(154, 116)
        Me.nudStreamPwrExt.Enabled = False
        Me.nudStreamPwrExt.Name = "nudStreamPwrExt"
        Me.nudStreamPwrExt.Size = New System.Drawing.Size(60, 20)
        Me.nudStreamPwrExt.TabIndex = 7
        '
        'cbStreamPwrExt
        '
        Me.cbStreamPwrExt.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbStreamPwrExt.Location = New System.Drawing.Point(220, 116)
        Me.cbStreamPwrExt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStreamPwrExt.FormattingEnabled = True
        Me.cbStreamPwrExt.Enabled = False
        Me.cbStreamPwrExt.Name = "cbStreamPwrExt"
        Me.cbStreamPwrExt.Size = New System.Drawing.Size(90, 21)
        Me.cbStreamPwrExt.TabIndex = 8
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(8, 141)
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label33.Enabled = False
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(140, 21)
        Me.Label33.TabIndex = 9
        Me.Label33.Text = "Battery OK:"
        '
        'nudStreamPwrBat
        '
        Me.nudStreamPwrBat.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudStreamPwrBat.Location = New System.Drawing.Point(154, 141)
        Me.nudStreamPwrBat.Enabled = False
        Me.nudStreamPwrBat.Name = "nudStreamPwrBat"
        Me.nudStreamPwrBat.Size = New System.Drawing.Size(60, 20)
        Me.nudStreamPwrBat.TabIndex = 10
        '
        'cbStreamPwrBat
        '
        Me.cbStreamPwrBat.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbStreamPwrBat.Location = New System.Drawing.Point(220, 141)
        Me.cbStreamPwrBat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStreamPwrBat.FormattingEnabled = True
        Me.cbStreamPwrBat.Enabled = False
        Me.cbStreamPwrBat.Name = "cbStreamPwrBat"
        Me.cbStreamPwrBat.Size = New System.Drawing.Size(90, 21)
        Me.cbStreamPwrBat.TabIndex = 11
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(8, 166)
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label19.Enabled = False
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(140, 21)
        Me.Label19.TabIndex = 12
        Me.Label19.Text = "Battery low:"
        '
        'nudStreamPwrBatLow
        '
        Me.nudStreamPwrBatLow.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.nudStreamPwrBatLow.Location = New System.Drawing.Point(154, 166)
        Me.nudStreamPwrBatLow.Enabled = False
        Me.nudStreamPwrBatLow.Name = "nudStreamPwrBatLow"
        Me.nudStreamPwrBatLow.Size = New System.Drawing.Size(60, 20)
        Me.nudStreamPwrBatLow.TabIndex = 13
        '
        'cbStreamPwrBatLow
        '
        Me.cbStreamPwrBatLow.Items.AddRange(New Object() {"seconds", "minutes", "hours", "days"})
        Me.cbStreamPwrBatLow.Location = New System.Drawing.Point(220, 166)
        Me.cbStreamPwrBatLow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbStreamPwrBatLow.FormattingEnabled = True
        Me.cbStreamPwrBatLow.Enabled = False
        Me.cbStreamPwrBatLow.Name = "cbStreamPwrBatLow"
        Me.cbStreamPwrBatLow.Size = New System.Drawing.Size(90, 21)
        Me.cbStreamPwrBatLow.TabIndex = 14
        '
        'Label76
        '
        Me.Label76.Location = New System.Drawing.Point(8, 191)
        Me.Label76.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label76.Enabled = False
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(140, 21)
        Me.Label76.TabIndex = 15
        Me.Label76.Text = "Max. retries:"
        '
        'txtStreamMaxRetries
        '
        Me.txtStreamMaxRetries.Location = New System.Drawing.Point(154, 191)
        Me.txtStreamMaxRetries.Enabled = False
        Me.txtStreamMaxRetries.Name = "txtStreamMaxRetries"
        Me.txtStreamMaxRetries.Size = New System.Drawing.Size(60, 20)
        Me.txtStreamMaxRetries.TabIndex = 16
        '
        'btnStreamSave
        '
        Me.btnStreamSave.Location = New System.Drawing.Point(8, 218)
        Me.btnStreamSave.Enabled = False
        Me.btnStreamSave.Name = "btnStreamSave"
        Me.btnStreamSave.Size = New System.Drawing.Size(100, 23)
        Me.btnStreamSave.TabIndex = 17
        Me.btnStreamSave.Text = "Update"
        Me.btnStreamSave.UseVisualStyleBackColor = True
        '
        'tpConfReportFormat
        '
        Me.tpConfReportFormat.Controls.Add(Me.gbConfigReportFormat)
        Me.tpConfReportFormat.Location = New System.Drawing.Point(4, 22)
        Me.tpConfReportFormat.AutoScroll = True
        Me.tpConfReportFormat.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfReportFormat.UseVisualStyleBackColor = True
        Me.tpConfReportFormat.Name = "tpConfReportFormat"
        Me.tpConfReportFormat.Size = New System.Drawing.Size(888, 676)
        Me.tpConfReportFormat.TabIndex = 11
        Me.tpConfReportFormat.Text = "Report format"
        '
        'gbConfigReportFormat
        '
        Me.gbConfigReportFormat.Controls.Add(Me.cbConfReportColumns)
        Me.gbConfigReportFormat.Controls.Add(Me.btnConfReportSave)
        Me.gbConfigReportFormat.Location = New System.Drawing.Point(8, 8)
        Me.gbConfigReportFormat.Enabled = False
        Me.gbConfigReportFormat.Name = "gbConfigReportFormat"
        Me.gbConfigReportFormat.Size = New System.Drawing.Size(318, 309)
        Me.gbConfigReportFormat.TabIndex = 0
        Me.gbConfigReportFormat.Text = "Report columns"
        '
        'cbConfReportColumns
        '
        Me.cbConfReportColumns.Location = New System.Drawing.Point(8, 20)
        Me.cbConfReportColumns.CheckOnClick = True
        Me.cbConfReportColumns.FormattingEnabled = True
        Me.cbConfReportColumns.Name = "cbConfReportColumns"
        Me.cbConfReportColumns.Size = New System.Drawing.Size(300, 250)
        Me.cbConfReportColumns.TabIndex = 0
        '
        'btnConfReportSave
        '
        Me.btnConfReportSave.Location = New System.Drawing.Point(8, 276)
        Me.btnConfReportSave.Name = "btnConfReportSave"
        Me.btnConfReportSave.Size = New System.Drawing.Size(100, 23)
        Me.btnConfReportSave.TabIndex = 1
        Me.btnConfReportSave.Text = "Update"
        Me.btnConfReportSave.UseVisualStyleBackColor = True
        '
        'tpConfInline
        '
        Me.tpConfInline.Controls.Add(Me.gbInlineConfig)
        Me.tpConfInline.Location = New System.Drawing.Point(4, 22)
        Me.tpConfInline.AutoScroll = True
        Me.tpConfInline.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfInline.UseVisualStyleBackColor = True
        Me.tpConfInline.Name = "tpConfInline"
        Me.tpConfInline.Size = New System.Drawing.Size(888, 676)
        Me.tpConfInline.TabIndex = 12
        Me.tpConfInline.Text = "Inline config"
        '
        'gbInlineConfig
        '
        Me.gbInlineConfig.Controls.Add(Me.lvInlineConfig)
        Me.gbInlineConfig.Location = New System.Drawing.Point(8, 8)
        Me.gbInlineConfig.Name = "gbInlineConfig"
        Me.gbInlineConfig.Size = New System.Drawing.Size(618, 430)
        Me.gbInlineConfig.TabIndex = 0
        Me.gbInlineConfig.Text = "Inline configuration"
        '
        'lvInlineConfig
        '
        Me.lvInlineConfig.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader25, Me.ColumnHeader26, Me.ColumnHeader27, Me.ColumnHeader28})
        Me.lvInlineConfig.Location = New System.Drawing.Point(8, 20)
        Me.lvInlineConfig.FullRowSelect = True
        Me.lvInlineConfig.HideSelection = False
        Me.lvInlineConfig.UseCompatibleStateImageBehavior = False
        Me.lvInlineConfig.View = System.Windows.Forms.View.Details
        Me.lvInlineConfig.Name = "lvInlineConfig"
        Me.lvInlineConfig.Size = New System.Drawing.Size(600, 400)
        Me.lvInlineConfig.TabIndex = 0
        '
        'ColumnHeader25
        '
        Me.ColumnHeader25.Text = "Name"
        Me.ColumnHeader25.Width = 220
        '
        'ColumnHeader26
        '
        Me.ColumnHeader26.Text = "Value"
        Me.ColumnHeader26.Width = 160
        '
        'ColumnHeader27
        '
        Me.ColumnHeader27.Text = "Units"
        Me.ColumnHeader27.Width = 80
        '
        'ColumnHeader28
        '
        Me.ColumnHeader28.Text = "Fixed/Auto"
        Me.ColumnHeader28.Width = 90
        '
        'pageAlarmStatus
        '
        Me.pageAlarmStatus.Controls.Add(Me.rtbAlarmStatus)
        Me.pageAlarmStatus.Location = New System.Drawing.Point(4, 22)
        Me.pageAlarmStatus.AutoScroll = True
        Me.pageAlarmStatus.Padding = New System.Windows.Forms.Padding(3)
        Me.pageAlarmStatus.UseVisualStyleBackColor = True
        Me.pageAlarmStatus.Name = "pageAlarmStatus"
        Me.pageAlarmStatus.Size = New System.Drawing.Size(902, 708)
        Me.pageAlarmStatus.TabIndex = 6
        Me.pageAlarmStatus.Text = "Alarm status"
        '
        'rtbAlarmStatus
        '
        Me.rtbAlarmStatus.Location = New System.Drawing.Point(3, 3)
        Me.rtbAlarmStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbAlarmStatus.ReadOnly = True
        Me.rtbAlarmStatus.Name = "rtbAlarmStatus"
        Me.rtbAlarmStatus.Size = New System.Drawing.Size(896, 702)
        Me.rtbAlarmStatus.TabIndex = 0
        Me.rtbAlarmStatus.Text = ""
        '
        'pageConfigApp
        '
        Me.pageConfigApp.Controls.Add(Me.pnlConfigGE)
        Me.pageConfigApp.Location = New System.Drawing.Point(4, 22)
        Me.pageConfigApp.AutoScroll = True
        Me.pageConfigApp.Padding = New System.Windows.Forms.Padding(3)
        Me.pageConfigApp.UseVisualStyleBackColor = True
        Me.pageConfigApp.Name = "pageConfigApp"
        Me.pageConfigApp.Size = New System.Drawing.Size(902, 708)
        Me.pageConfigApp.TabIndex = 7
        Me.pageConfigApp.Text = "Program settings"
        '
        'pnlConfigGE
        '
        Me.pnlConfigGE.Controls.Add(Me.lbTemplateConfigGE)
        Me.pnlConfigGE.Controls.Add(Me.gbConfigGETemplates)
        Me.pnlConfigGE.Controls.Add(Me.gbConfigGEKeyDates)
        Me.pnlConfigGE.Location = New System.Drawing.Point(3, 3)
        Me.pnlConfigGE.AutoScroll = True
        Me.pnlConfigGE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlConfigGE.Name = "pnlConfigGE"
        Me.pnlConfigGE.Size = New System.Drawing.Size(896, 702)
        Me.pnlConfigGE.TabIndex = 0
        '
        'lbTemplateConfigGE
        '
        Me.lbTemplateConfigGE.Location = New System.Drawing.Point(10, 10)
        Me.lbTemplateConfigGE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbTemplateConfigGE.BackColor = System.Drawing.Color.SteelBlue
        Me.lbTemplateConfigGE.ForeColor = System.Drawing.Color.White
        Me.lbTemplateConfigGE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbTemplateConfigGE.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbTemplateConfigGE.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbTemplateConfigGE.ImageList = Me.imgCollapsible
        Me.lbTemplateConfigGE.Visible = False
        Me.lbTemplateConfigGE.Name = "lbTemplateConfigGE"
        Me.lbTemplateConfigGE.Size = New System.Drawing.Size(500, 22)
        Me.lbTemplateConfigGE.TabIndex = 0
        Me.lbTemplateConfigGE.Text = "Template"
        '
        'gbConfigGETemplates
        '
        Me.gbConfigGETemplates.Controls.Add(Me.lbProfileTemplate845)
        Me.gbConfigGETemplates.Controls.Add(Me.cbProfileFormat845)
        Me.gbConfigGETemplates.Controls.Add(Me.lbProfileTemplate846)
        Me.gbConfigGETemplates.Controls.Add(Me.cbProfileFormat846)
        Me.gbConfigGETemplates.Controls.Add(Me.lbProfileTemplate3000)
        Me.gbConfigGETemplates.Controls.Add(Me.cbProfileFormat3000)
        Me.gbConfigGETemplates.Location = New System.Drawing.Point(10, 38)
        Me.gbConfigGETemplates.Name = "gbConfigGETemplates"
        Me.gbConfigGETemplates.Size = New System.Drawing.Size(500, 105)
        Me.gbConfigGETemplates.TabIndex = 1
        Me.gbConfigGETemplates.Text = "Report templates"
        '
        'lbProfileTemplate845
        '
        Me.lbProfileTemplate845.Location = New System.Drawing.Point(8, 20)
        Me.lbProfileTemplate845.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbProfileTemplate845.Enabled = False
        Me.lbProfileTemplate845.Name = "lbProfileTemplate845"
        Me.lbProfileTemplate845.Size = New System.Drawing.Size(150, 21)
        Me.lbProfileTemplate845.TabIndex = 0
        Me.lbProfileTemplate845.Text = "845 profile template:"
        '
        'cbProfileFormat845
        '
        Me.cbProfileFormat845.Location = New System.Drawing.Point(164, 20)
        Me.cbProfileFormat845.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbProfileFormat845.FormattingEnabled = True
        Me.cbProfileFormat845.Name = "cbProfileFormat845"
        Me.cbProfileFormat845.Size = New System.Drawing.Size(250, 21)
        Me.cbProfileFormat845.TabIndex = 1
        '
        'lbProfileTemplate846
        '
        Me.lbProfileTemplate846.Location = New System.Drawing.Point(8, 47)
        Me.lbProfileTemplate846.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbProfileTemplate846.Enabled = False
        Me.lbProfileTemplate846.Name = "lbProfileTemplate846"
        Me.lbProfileTemplate846.Size = New System.Drawing.Size(150, 21)
        Me.lbProfileTemplate846.TabIndex = 2
        Me.lbProfileTemplate846.Text = "846 profile template:"
        '
        'cbProfileFormat846
        '
        Me.cbProfileFormat846.Location = New System.Drawing.Point(164, 47)
        Me.cbProfileFormat846.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbProfileFormat846.FormattingEnabled = True
        Me.cbProfileFormat846.Name = "cbProfileFormat846"
        Me.cbProfileFormat846.Size = New System.Drawing.Size(250, 21)
        Me.cbProfileFormat846.TabIndex = 3
        '
        'lbProfileTemplate3000
        '
        Me.lbProfileTemplate3000.Location = New System.Drawing.Point(8, 74)
        Me.lbProfileTemplate3000.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbProfileTemplate3000.Enabled = False
        Me.lbProfileTemplate3000.Name = "lbProfileTemplate3000"
        Me.lbProfileTemplate3000.Size = New System.Drawing.Size(150, 21)
        Me.lbProfileTemplate3000.TabIndex = 4
        Me.lbProfileTemplate3000.Text = "3000 profile template:"
        '
        'cbProfileFormat3000
        '
        Me.cbProfileFormat3000.Location = New System.Drawing.Point(164, 74)
        Me.cbProfileFormat3000.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbProfileFormat3000.FormattingEnabled = True
        Me.cbProfileFormat3000.Name = "cbProfileFormat3000"
        Me.cbProfileFormat3000.Size = New System.Drawing.Size(250, 21)
        Me.cbProfileFormat3000.TabIndex = 5
        '
        'gbConfigGEKeyDates
        '
        Me.gbConfigGEKeyDates.Controls.Add(Me.Label391)
        Me.gbConfigGEKeyDates.Controls.Add(Me.txtKeyDates)
        Me.gbConfigGEKeyDates.Location = New System.Drawing.Point(10, 149)
        Me.gbConfigGEKeyDates.Name = "gbConfigGEKeyDates"
        Me.gbConfigGEKeyDates.Size = New System.Drawing.Size(500, 110)
        Me.gbConfigGEKeyDates.TabIndex = 2
        Me.gbConfigGEKeyDates.Text = "Key dates"
        '
        'Label391
        '
        Me.Label391.Location = New System.Drawing.Point(8, 20)
        Me.Label391.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label391.Name = "Label391"
        Me.Label391.Size = New System.Drawing.Size(130, 21)
        Me.Label391.TabIndex = 0
        Me.Label391.Text = "One date per line:"
        '
        'txtKeyDates
        '
        Me.txtKeyDates.Location = New System.Drawing.Point(144, 20)
        Me.txtKeyDates.Multiline = True
        Me.txtKeyDates.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtKeyDates.Name = "txtKeyDates"
        Me.txtKeyDates.Size = New System.Drawing.Size(300, 80)
        Me.txtKeyDates.TabIndex = 1
        '
        'pageHelp
        '
        Me.pageHelp.Controls.Add(Me.rtbHelp)
        Me.pageHelp.Location = New System.Drawing.Point(4, 22)
        Me.pageHelp.AutoScroll = True
        Me.pageHelp.Padding = New System.Windows.Forms.Padding(3)
        Me.pageHelp.UseVisualStyleBackColor = True
        Me.pageHelp.Name = "pageHelp"
        Me.pageHelp.Size = New System.Drawing.Size(902, 708)
        Me.pageHelp.TabIndex = 8
        Me.pageHelp.Text = "Help"
        '
        'rtbHelp
        '
        Me.rtbHelp.Location = New System.Drawing.Point(3, 3)
        Me.rtbHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbHelp.ReadOnly = True
        Me.rtbHelp.Name = "rtbHelp"
        Me.rtbHelp.Size = New System.Drawing.Size(896, 702)
        Me.rtbHelp.TabIndex = 0
        Me.rtbHelp.Text = ""
        '
        'imgNavigate
        '
        Me.imgNavigate.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imgNavigate.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgNavigate.TransparentColor = System.Drawing.Color.Transparent
        'blank placeholders for the tree images 0-11
        For ImageIndex As Integer = 0 To 11
            Me.imgNavigate.Images.Add(New System.Drawing.Bitmap(16, 16))
        Next
        '
        'imgCollapsible
        '
        Me.imgCollapsible.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imgCollapsible.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgCollapsible.TransparentColor = System.Drawing.Color.Transparent
        'blank placeholders for the caption images
        Me.imgCollapsible.Images.Add("collapse", New System.Drawing.Bitmap(16, 16))
        Me.imgCollapsible.Images.Add("expand", New System.Drawing.Bitmap(16, 16))
        '
        'tmrMain
        '
        Me.tmrMain.Interval = 250
        '
        'tmrColour
        '
        Me.tmrColour.Interval = 50
        '
        'tmrTimeout
        '
        Me.tmrTimeout.Interval = 1000
        '
        'tmrFreeze
        '
        Me.tmrFreeze.Interval = 20000
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 780)
        Me.Controls.Add(Me.tabDevice)
        Me.Controls.Add(Me.pnlNavigation)
        Me.Controls.Add(Me.ssMain)
        Me.Controls.Add(Me.msMain)
        Me.MainMenuStrip = Me.msMain
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VALRETEC"
        Me.pageHelp.ResumeLayout(False)
        Me.pageHelp.PerformLayout()
        Me.gbConfigGEKeyDates.ResumeLayout(False)
        Me.gbConfigGEKeyDates.PerformLayout()
        Me.gbConfigGETemplates.ResumeLayout(False)
        Me.gbConfigGETemplates.PerformLayout()
        Me.pnlConfigGE.ResumeLayout(False)
        Me.pnlConfigGE.PerformLayout()
        Me.pageConfigApp.ResumeLayout(False)
        Me.pageConfigApp.PerformLayout()
        Me.pageAlarmStatus.ResumeLayout(False)
        Me.pageAlarmStatus.PerformLayout()
        Me.gbInlineConfig.ResumeLayout(False)
        Me.gbInlineConfig.PerformLayout()
        Me.tpConfInline.ResumeLayout(False)
        Me.tpConfInline.PerformLayout()
        Me.gbConfigReportFormat.ResumeLayout(False)
        Me.gbConfigReportFormat.PerformLayout()
        Me.tpConfReportFormat.ResumeLayout(False)
        Me.tpConfReportFormat.PerformLayout()
        CType(Me.nudStreamPwrBatLow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudStreamPwrBat, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudStreamPwrExt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpConfStreaming.ResumeLayout(False)
        Me.tpConfStreaming.PerformLayout()
        CType(Me.nudWakModBusCon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWakModBusReg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbWakModbus.ResumeLayout(False)
        Me.gbWakModbus.PerformLayout()
        CType(Me.nudWakBatLowZigBee, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWakBatNormZigBee, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWakExtPwrZigBee, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbWakZigBee.ResumeLayout(False)
        Me.gbWakZigBee.PerformLayout()
        CType(Me.nudWakBatLowDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWakBatNormDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWakExtPwrDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbWakDisplay.ResumeLayout(False)
        Me.gbWakDisplay.PerformLayout()
        CType(Me.nudWakBatLowProfiler, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWakBatNormProfiler, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWakExtPwrProfiler, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbWakProfiler.ResumeLayout(False)
        Me.gbWakProfiler.PerformLayout()
        Me.tpConfWakeup.ResumeLayout(False)
        Me.tpConfWakeup.PerformLayout()
        CType(Me.nudEmailReportDays, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numConfMSchMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numConfMSchHr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpConfEmailSchedule.ResumeLayout(False)
        Me.tpConfEmailSchedule.PerformLayout()
        Me.tpConfTransducer.ResumeLayout(False)
        Me.tpConfTransducer.PerformLayout()
        Me.tpConfPulseOutput.ResumeLayout(False)
        Me.tpConfPulseOutput.PerformLayout()
        Me.gbConfSampTransducer.ResumeLayout(False)
        Me.gbConfSampTransducer.PerformLayout()
        Me.gbConfSampVolume.ResumeLayout(False)
        Me.gbConfSampVolume.PerformLayout()
        Me.gbConfSampGas.ResumeLayout(False)
        Me.gbConfSampGas.PerformLayout()
        Me.gbConfSampSampling.ResumeLayout(False)
        Me.gbConfSampSampling.PerformLayout()
        Me.tpConfSampler.ResumeLayout(False)
        Me.tpConfSampler.PerformLayout()
        Me.tpConfMessages.ResumeLayout(False)
        Me.tpConfMessages.PerformLayout()
        CType(Me.nudEmailRetryDelayPwrBattLow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudEmailRetryDelayPwrBatt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudEmailRetryDelayPwrExt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpConfModem.ResumeLayout(False)
        Me.tpConfModem.PerformLayout()
        Me.tpConfDisplay.ResumeLayout(False)
        Me.tpConfDisplay.PerformLayout()
        Me.tpConfAccess.ResumeLayout(False)
        Me.tpConfAccess.PerformLayout()
        Me.gbConfGenFirmware.ResumeLayout(False)
        Me.gbConfGenFirmware.PerformLayout()
        Me.gbBattery.ResumeLayout(False)
        Me.gbBattery.PerformLayout()
        Me.gbConfGenDialOut.ResumeLayout(False)
        Me.gbConfGenDialOut.PerformLayout()
        Me.gbConfGenModbus.ResumeLayout(False)
        Me.gbConfGenModbus.PerformLayout()
        Me.gbConfGenTime.ResumeLayout(False)
        Me.gbConfGenTime.PerformLayout()
        CType(Me.numConfGenStartingHr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbConfGenDevice.ResumeLayout(False)
        Me.gbConfGenDevice.PerformLayout()
        Me.tpConfGeneral.ResumeLayout(False)
        Me.tpConfGeneral.PerformLayout()
        Me.tabConfiguration.ResumeLayout(False)
        Me.pageConfiguration.ResumeLayout(False)
        Me.pageConfiguration.PerformLayout()
        Me.tpCal10.ResumeLayout(False)
        Me.tpCal10.PerformLayout()
        Me.tpCal9.ResumeLayout(False)
        Me.tpCal9.PerformLayout()
        Me.tpCal8.ResumeLayout(False)
        Me.tpCal8.PerformLayout()
        Me.tpCal7.ResumeLayout(False)
        Me.tpCal7.PerformLayout()
        Me.gbCalTemp.ResumeLayout(False)
        Me.gbCalTemp.PerformLayout()
        Me.tpCal6.ResumeLayout(False)
        Me.tpCal6.PerformLayout()
        Me.tpCal5.ResumeLayout(False)
        Me.tpCal5.PerformLayout()
        Me.tpCal4.ResumeLayout(False)
        Me.tpCal4.PerformLayout()
        Me.tpCal3.ResumeLayout(False)
        Me.tpCal3.PerformLayout()
        Me.tpCal2.ResumeLayout(False)
        Me.tpCal2.PerformLayout()
        Me.tpCal1.ResumeLayout(False)
        Me.tpCal1.PerformLayout()
        Me.tabCalibration.ResumeLayout(False)
        Me.pageCalibration.ResumeLayout(False)
        Me.pageCalibration.PerformLayout()
        Me.gbAlarmsProgress.ResumeLayout(False)
        Me.gbAlarmsProgress.PerformLayout()
        Me.gbAlarmStatus.ResumeLayout(False)
        Me.gbAlarmStatus.PerformLayout()
        Me.gbAlarmsEdit.ResumeLayout(False)
        Me.gbAlarmsEdit.PerformLayout()
        Me.pageAlarms.ResumeLayout(False)
        Me.pageAlarms.PerformLayout()
        Me.tpDownEventLog.ResumeLayout(False)
        Me.tpDownEventLog.PerformLayout()
        Me.tpDownProfile.ResumeLayout(False)
        Me.tpDownProfile.PerformLayout()
        Me.tpDownAll.ResumeLayout(False)
        Me.tpDownAll.PerformLayout()
        Me.tabDownloadContext.ResumeLayout(False)
        Me.pageDownload.ResumeLayout(False)
        Me.pageDownload.PerformLayout()
        Me.gbSiteInfoMeter.ResumeLayout(False)
        Me.gbSiteInfoMeter.PerformLayout()
        Me.gbSiteInfo.ResumeLayout(False)
        Me.gbSiteInfo.PerformLayout()
        Me.gbDeviceInfoInline.ResumeLayout(False)
        Me.gbDeviceInfoInline.PerformLayout()
        Me.gbDeviceFiles.ResumeLayout(False)
        Me.gbDeviceFiles.PerformLayout()
        Me.gbDeviceLiveReadingsVDS.ResumeLayout(False)
        Me.gbDeviceLiveReadingsVDS.PerformLayout()
        Me.gbDeviceInfoVDS.ResumeLayout(False)
        Me.gbDeviceInfoVDS.PerformLayout()
        Me.pageDeviceInfo.ResumeLayout(False)
        Me.pageDeviceInfo.PerformLayout()
        Me.tpConNetwork.ResumeLayout(False)
        Me.tpConNetwork.PerformLayout()
        Me.tpConModem.ResumeLayout(False)
        Me.tpConModem.PerformLayout()
        Me.tpConRS232.ResumeLayout(False)
        Me.tpConRS232.PerformLayout()
        CType(Me.picZigBeeLinkQuality, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpConZigBee.ResumeLayout(False)
        Me.tpConZigBee.PerformLayout()
        Me.tbConType.ResumeLayout(False)
        Me.pageConnection.ResumeLayout(False)
        Me.pageConnection.PerformLayout()
        Me.tabDevice.ResumeLayout(False)
        Me.gbScheduler.ResumeLayout(False)
        Me.gbScheduler.PerformLayout()
        Me.pnlNavigation.ResumeLayout(False)
        Me.pnlNavigation.PerformLayout()
        Me.ssMain.ResumeLayout(False)
        Me.ssMain.PerformLayout()
        Me.msMain.ResumeLayout(False)
        Me.msMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents msMain As System.Windows.Forms.MenuStrip
    Friend WithEvents miFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDevicesSummary As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSchedule As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miTwoPointCalib As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miSyncDeviceTime As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miTestEmailSMS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miTestModem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miImportExportConfig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miTemplateReportManager As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miTuneInline845 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miAdvanced As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ssMain As System.Windows.Forms.StatusStrip
    Friend WithEvents lbStatusText As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbAutomaticOperations1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents pnlNavigation As System.Windows.Forms.Panel
    Friend WithEvents tvNavigate As System.Windows.Forms.TreeView
    Friend WithEvents gbScheduler As System.Windows.Forms.GroupBox
    Friend WithEvents chkSchedulerEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents lbAutomaticOperations2 As System.Windows.Forms.Label
    Friend WithEvents btnManageDevices As System.Windows.Forms.Button
    Friend WithEvents btnManageScheduler As System.Windows.Forms.Button
    Friend WithEvents lbSchedulePeriod As System.Windows.Forms.Label
    Friend WithEvents lvScheduledTasks As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents tabDevice As System.Windows.Forms.TabControl
    Friend WithEvents pageConnection As System.Windows.Forms.TabPage
    Friend WithEvents Label310 As System.Windows.Forms.Label
    Friend WithEvents tbConType As System.Windows.Forms.TabControl
    Friend WithEvents tpConZigBee As System.Windows.Forms.TabPage
    Friend WithEvents Label300 As System.Windows.Forms.Label
    Friend WithEvents cbConZigbee As System.Windows.Forms.ComboBox
    Friend WithEvents Label301 As System.Windows.Forms.Label
    Friend WithEvents txtZigbeeChannel As System.Windows.Forms.TextBox
    Friend WithEvents Label302 As System.Windows.Forms.Label
    Friend WithEvents picZigBeeLinkQuality As System.Windows.Forms.PictureBox
    Friend WithEvents lbZigBeeLinkQuality As System.Windows.Forms.Label
    Friend WithEvents tpConRS232 As System.Windows.Forms.TabPage
    Friend WithEvents Label303 As System.Windows.Forms.Label
    Friend WithEvents cbConSerial As System.Windows.Forms.ComboBox
    Friend WithEvents Label304 As System.Windows.Forms.Label
    Friend WithEvents cbBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents tpConModem As System.Windows.Forms.TabPage
    Friend WithEvents Label305 As System.Windows.Forms.Label
    Friend WithEvents cbConModem As System.Windows.Forms.ComboBox
    Friend WithEvents Label306 As System.Windows.Forms.Label
    Friend WithEvents txtConModemPhone As System.Windows.Forms.TextBox
    Friend WithEvents Label307 As System.Windows.Forms.Label
    Friend WithEvents txtConModemInitString As System.Windows.Forms.TextBox
    Friend WithEvents tpConNetwork As System.Windows.Forms.TabPage
    Friend WithEvents Label308 As System.Windows.Forms.Label
    Friend WithEvents txtConNetworkHost As System.Windows.Forms.TextBox
    Friend WithEvents Label309 As System.Windows.Forms.Label
    Friend WithEvents txtConNetworkPort As System.Windows.Forms.TextBox
    Friend WithEvents Label311 As System.Windows.Forms.Label
    Friend WithEvents cbTimeout As System.Windows.Forms.ComboBox
    Friend WithEvents btnSaveConnectionData As System.Windows.Forms.Button
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnAuthenticate As System.Windows.Forms.Button
    Friend WithEvents lblConnection As System.Windows.Forms.Label
    Friend WithEvents lblConnectMsg As System.Windows.Forms.Label
    Friend WithEvents lbDetectDialogList As System.Windows.Forms.ListBox
    Friend WithEvents pageDeviceInfo As System.Windows.Forms.TabPage
    Friend WithEvents gbDeviceInfoVDS As System.Windows.Forms.GroupBox
    Friend WithEvents Label312 As System.Windows.Forms.Label
    Friend WithEvents lbDevModel As System.Windows.Forms.Label
    Friend WithEvents Label313 As System.Windows.Forms.Label
    Friend WithEvents lbDevSerial As System.Windows.Forms.Label
    Friend WithEvents Label314 As System.Windows.Forms.Label
    Friend WithEvents lbDeviceVersion As System.Windows.Forms.Label
    Friend WithEvents Label315 As System.Windows.Forms.Label
    Friend WithEvents lbDevBuildDate As System.Windows.Forms.Label
    Friend WithEvents Label316 As System.Windows.Forms.Label
    Friend WithEvents lbDevBatteryDate As System.Windows.Forms.Label
    Friend WithEvents Label317 As System.Windows.Forms.Label
    Friend WithEvents lbDevUser As System.Windows.Forms.Label
    Friend WithEvents Label318 As System.Windows.Forms.Label
    Friend WithEvents lbDevPower As System.Windows.Forms.Label
    Friend WithEvents Label319 As System.Windows.Forms.Label
    Friend WithEvents lbDevVoltage As System.Windows.Forms.Label
    Friend WithEvents Label320 As System.Windows.Forms.Label
    Friend WithEvents lbDevStorage As System.Windows.Forms.Label
    Friend WithEvents Label321 As System.Windows.Forms.Label
    Friend WithEvents lbDevRunTime As System.Windows.Forms.Label
    Friend WithEvents Label322 As System.Windows.Forms.Label
    Friend WithEvents lbDevTime As System.Windows.Forms.Label
    Friend WithEvents gbDeviceLiveReadingsVDS As System.Windows.Forms.GroupBox
    Friend WithEvents lbUncorrVolTitle As System.Windows.Forms.Label
    Friend WithEvents lbDevUncorrected As System.Windows.Forms.Label
    Friend WithEvents lbCorrVolTitle As System.Windows.Forms.Label
    Friend WithEvents lbDevCorrected As System.Windows.Forms.Label
    Friend WithEvents lbGasPressTitle As System.Windows.Forms.Label
    Friend WithEvents lbDevPressure As System.Windows.Forms.Label
    Friend WithEvents lbAuxPressTitle As System.Windows.Forms.Label
    Friend WithEvents lbDevPressureAux As System.Windows.Forms.Label
    Friend WithEvents lbGasTempTitle As System.Windows.Forms.Label
    Friend WithEvents lbDevTemperature As System.Windows.Forms.Label
    Friend WithEvents lbCaseTempTitle As System.Windows.Forms.Label
    Friend WithEvents lbCaseTemperature As System.Windows.Forms.Label
    Friend WithEvents lbPCFTitle As System.Windows.Forms.Label
    Friend WithEvents lbDevPCF As System.Windows.Forms.Label
    Friend WithEvents btnRefreshStatus As System.Windows.Forms.Button
    Friend WithEvents gbDeviceFiles As System.Windows.Forms.GroupBox
    Friend WithEvents Label323 As System.Windows.Forms.Label
    Friend WithEvents txtPathDeviceNode As System.Windows.Forms.TextBox
    Friend WithEvents gbDeviceInfoInline As System.Windows.Forms.GroupBox
    Friend WithEvents lvDeviceInfoInline As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents gbSiteInfo As System.Windows.Forms.GroupBox
    Friend WithEvents Label324 As System.Windows.Forms.Label
    Friend WithEvents txtSiteName As System.Windows.Forms.TextBox
    Friend WithEvents lbMarkerSiteName As System.Windows.Forms.Label
    Friend WithEvents Label325 As System.Windows.Forms.Label
    Friend WithEvents txtSiteStreet As System.Windows.Forms.TextBox
    Friend WithEvents lbMarkerStreet As System.Windows.Forms.Label
    Friend WithEvents Label326 As System.Windows.Forms.Label
    Friend WithEvents txtSiteCity As System.Windows.Forms.TextBox
    Friend WithEvents lbMarkerCity As System.Windows.Forms.Label
    Friend WithEvents Label327 As System.Windows.Forms.Label
    Friend WithEvents txtSiteState As System.Windows.Forms.TextBox
    Friend WithEvents Label328 As System.Windows.Forms.Label
    Friend WithEvents txtSiteCountry As System.Windows.Forms.TextBox
    Friend WithEvents Label329 As System.Windows.Forms.Label
    Friend WithEvents txtSiteCode As System.Windows.Forms.TextBox
    Friend WithEvents Label330 As System.Windows.Forms.Label
    Friend WithEvents txtSiteClient As System.Windows.Forms.TextBox
    Friend WithEvents Label331 As System.Windows.Forms.Label
    Friend WithEvents txtSiteLatitude As System.Windows.Forms.TextBox
    Friend WithEvents Label332 As System.Windows.Forms.Label
    Friend WithEvents txtSiteLongitude As System.Windows.Forms.TextBox
    Friend WithEvents Label333 As System.Windows.Forms.Label
    Friend WithEvents dateSiteInstall As System.Windows.Forms.DateTimePicker
    Friend WithEvents lbMarkerLegend As System.Windows.Forms.Label
    Friend WithEvents lbMarkerText As System.Windows.Forms.Label
    Friend WithEvents gbSiteInfoMeter As System.Windows.Forms.GroupBox
    Friend WithEvents Label334 As System.Windows.Forms.Label
    Friend WithEvents txtSiteMeterNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label335 As System.Windows.Forms.Label
    Friend WithEvents txtSiteMeterType As System.Windows.Forms.TextBox
    Friend WithEvents Label336 As System.Windows.Forms.Label
    Friend WithEvents txtSiteMeterPulses As System.Windows.Forms.TextBox
    Friend WithEvents Label337 As System.Windows.Forms.Label
    Friend WithEvents txtSiteIndexType As System.Windows.Forms.TextBox
    Friend WithEvents Label338 As System.Windows.Forms.Label
    Friend WithEvents txtSiteInlineSerial As System.Windows.Forms.TextBox
    Friend WithEvents Label339 As System.Windows.Forms.Label
    Friend WithEvents cbSiteTelemetry As System.Windows.Forms.ComboBox
    Friend WithEvents btnSiteUpdate As System.Windows.Forms.Button
    Friend WithEvents lbNoSiteInfoMessage As System.Windows.Forms.Label
    Friend WithEvents pageDownload As System.Windows.Forms.TabPage
    Friend WithEvents tabDownloadContext As System.Windows.Forms.TabControl
    Friend WithEvents tpDownAll As System.Windows.Forms.TabPage
    Friend WithEvents lbDownloadAllMessage As System.Windows.Forms.Label
    Friend WithEvents chkDownAlarmsClearAll As System.Windows.Forms.CheckBox
    Friend WithEvents btnDownAllDownload As System.Windows.Forms.Button
    Friend WithEvents tpDownProfile As System.Windows.Forms.TabPage
    Friend WithEvents Label340 As System.Windows.Forms.Label
    Friend WithEvents txtDowProfDays As System.Windows.Forms.TextBox
    Friend WithEvents Label341 As System.Windows.Forms.Label
    Friend WithEvents dateDownProfSince As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label342 As System.Windows.Forms.Label
    Friend WithEvents cbProfileInterval As System.Windows.Forms.ComboBox
    Friend WithEvents Label343 As System.Windows.Forms.Label
    Friend WithEvents lbProfileInterval As System.Windows.Forms.Label
    Friend WithEvents btnDownProfDownload As System.Windows.Forms.Button
    Friend WithEvents btnDownProfClearAll As System.Windows.Forms.Button
    Friend WithEvents tpDownEventLog As System.Windows.Forms.TabPage
    Friend WithEvents Label344 As System.Windows.Forms.Label
    Friend WithEvents txtDowLogDays As System.Windows.Forms.TextBox
    Friend WithEvents Label345 As System.Windows.Forms.Label
    Friend WithEvents dateDownLogSince As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnDownLogDownload As System.Windows.Forms.Button
    Friend WithEvents btnDownLogClearAll As System.Windows.Forms.Button
    Friend WithEvents btnDisconnectDownload As System.Windows.Forms.Button
    Friend WithEvents lbDownloadResult As System.Windows.Forms.Label
    Friend WithEvents pageAlarms As System.Windows.Forms.TabPage
    Friend WithEvents lvAlarms As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents gbAlarmsEdit As System.Windows.Forms.GroupBox
    Friend WithEvents Label346 As System.Windows.Forms.Label
    Friend WithEvents txtAlarmsValue As System.Windows.Forms.TextBox
    Friend WithEvents lblAlarmsUnit As System.Windows.Forms.Label
    Friend WithEvents lblAlarmsLimit As System.Windows.Forms.Label
    Friend WithEvents lblAlarmsHelperText As System.Windows.Forms.Label
    Friend WithEvents clbAlarmsType As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnAlarmsUpdate As System.Windows.Forms.Button
    Friend WithEvents gbAlarmStatus As System.Windows.Forms.GroupBox
    Friend WithEvents lbAlarmStatus As System.Windows.Forms.Label
    Friend WithEvents gbAlarmsProgress As System.Windows.Forms.GroupBox
    Friend WithEvents prgLoadAlarms As System.Windows.Forms.ProgressBar
    Friend WithEvents btnAlarmsReset As System.Windows.Forms.Button
    Friend WithEvents pageCalibration As System.Windows.Forms.TabPage
    Friend WithEvents btnCalStartFull As System.Windows.Forms.Button
    Friend WithEvents btnCalStartQuick As System.Windows.Forms.Button
    Friend WithEvents chkFreezeTimer As System.Windows.Forms.CheckBox
    Friend WithEvents chkCalSyncDaylightOn As System.Windows.Forms.CheckBox
    Friend WithEvents tabCalibration As System.Windows.Forms.TabControl
    Friend WithEvents tpCal1 As System.Windows.Forms.TabPage
    Friend WithEvents Label347 As System.Windows.Forms.Label
    Friend WithEvents txtCalExaminer As System.Windows.Forms.TextBox
    Friend WithEvents Label348 As System.Windows.Forms.Label
    Friend WithEvents txtCalIndexArrival As System.Windows.Forms.TextBox
    Friend WithEvents btnCalArrReadings As System.Windows.Forms.Button
    Friend WithEvents btnCalArrPresaved As System.Windows.Forms.Button
    Friend WithEvents lvCalArrivalSnapshot As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader12 As System.Windows.Forms.ColumnHeader
    Friend WithEvents tpCal2 As System.Windows.Forms.TabPage
    Friend WithEvents Label349 As System.Windows.Forms.Label
    Friend WithEvents cbCalRefPressure As System.Windows.Forms.ComboBox
    Friend WithEvents Label350 As System.Windows.Forms.Label
    Friend WithEvents cbCalRefTemp As System.Windows.Forms.ComboBox
    Friend WithEvents Label351 As System.Windows.Forms.Label
    Friend WithEvents txtCalAmbPress As System.Windows.Forms.TextBox
    Friend WithEvents lblPressUnit1 As System.Windows.Forms.Label
    Friend WithEvents Label352 As System.Windows.Forms.Label
    Friend WithEvents txtCalAmbTemp As System.Windows.Forms.TextBox
    Friend WithEvents lbTempUnit1 As System.Windows.Forms.Label
    Friend WithEvents Label353 As System.Windows.Forms.Label
    Friend WithEvents txtCalMaxPressure As System.Windows.Forms.TextBox
    Friend WithEvents lblPressUnit2 As System.Windows.Forms.Label
    Friend WithEvents tpCal3 As System.Windows.Forms.TabPage
    Friend WithEvents Label354 As System.Windows.Forms.Label
    Friend WithEvents txtCalArrRefTemp As System.Windows.Forms.TextBox
    Friend WithEvents lbTempUnit2 As System.Windows.Forms.Label
    Friend WithEvents Label355 As System.Windows.Forms.Label
    Friend WithEvents txtCalArrRefPress As System.Windows.Forms.TextBox
    Friend WithEvents lblPressUnit3 As System.Windows.Forms.Label
    Friend WithEvents btnCalArrUpdate As System.Windows.Forms.Button
    Friend WithEvents btnCalArrCalc As System.Windows.Forms.Button
    Friend WithEvents lvCalArrResults As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader13 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader14 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader15 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblCalArrError As System.Windows.Forms.Label
    Friend WithEvents tpCal4 As System.Windows.Forms.TabPage
    Friend WithEvents Label356 As System.Windows.Forms.Label
    Friend WithEvents lblCalPrePressMsg As System.Windows.Forms.Label
    Friend WithEvents Label357 As System.Windows.Forms.Label
    Friend WithEvents txtCalPrePressValue As System.Windows.Forms.TextBox
    Friend WithEvents lblPressUnit4 As System.Windows.Forms.Label
    Friend WithEvents btnCalPrePressOk As System.Windows.Forms.Button
    Friend WithEvents btnCalPrePressRepeatLast As System.Windows.Forms.Button
    Friend WithEvents btnCalRepeatPressureTest As System.Windows.Forms.Button
    Friend WithEvents btnChooseTestPoints As System.Windows.Forms.Button
    Friend WithEvents lvCalPrePressResults As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader16 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader17 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader18 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader19 As System.Windows.Forms.ColumnHeader
    Friend WithEvents tpCal5 As System.Windows.Forms.TabPage
    Friend WithEvents lbPressCalibP1 As System.Windows.Forms.Label
    Friend WithEvents txtCalPressP1 As System.Windows.Forms.TextBox
    Friend WithEvents lblPressUnit5 As System.Windows.Forms.Label
    Friend WithEvents btnCalPressP1 As System.Windows.Forms.Button
    Friend WithEvents lbPressCalibP2 As System.Windows.Forms.Label
    Friend WithEvents txtCalPressP2 As System.Windows.Forms.TextBox
    Friend WithEvents lblPressUnit6 As System.Windows.Forms.Label
    Friend WithEvents btnCalPressP2 As System.Windows.Forms.Button
    Friend WithEvents btnCalPressRepeat As System.Windows.Forms.Button
    Friend WithEvents Label358 As System.Windows.Forms.Label
    Friend WithEvents lbCalLiveReadingPressGas As System.Windows.Forms.Label
    Friend WithEvents lbMsgCalibPressure As System.Windows.Forms.Label
    Friend WithEvents lblCalPress As System.Windows.Forms.Label
    Friend WithEvents tpCal6 As System.Windows.Forms.TabPage
    Friend WithEvents gbCalTemp As System.Windows.Forms.GroupBox
    Friend WithEvents Label359 As System.Windows.Forms.Label
    Friend WithEvents txtCalTempP1 As System.Windows.Forms.TextBox
    Friend WithEvents lbTempUnit5 As System.Windows.Forms.Label
    Friend WithEvents btnCalTempP1 As System.Windows.Forms.Button
    Friend WithEvents lbTempCalibP2 As System.Windows.Forms.Label
    Friend WithEvents txtCalTempP2 As System.Windows.Forms.TextBox
    Friend WithEvents lbTempUnit6 As System.Windows.Forms.Label
    Friend WithEvents btnCalTempP2 As System.Windows.Forms.Button
    Friend WithEvents btnCalTempRepeat As System.Windows.Forms.Button
    Friend WithEvents btnCancelCalibTemperature As System.Windows.Forms.Button
    Friend WithEvents Label360 As System.Windows.Forms.Label
    Friend WithEvents txtCalTempRef As System.Windows.Forms.TextBox
    Friend WithEvents lbTempUnit3 As System.Windows.Forms.Label
    Friend WithEvents Label361 As System.Windows.Forms.Label
    Friend WithEvents txtCalTempDevice As System.Windows.Forms.TextBox
    Friend WithEvents lbTempUnit4 As System.Windows.Forms.Label
    Friend WithEvents btnCalTempTest As System.Windows.Forms.Button
    Friend WithEvents Label362 As System.Windows.Forms.Label
    Friend WithEvents lblCalTempError As System.Windows.Forms.Label
    Friend WithEvents Label363 As System.Windows.Forms.Label
    Friend WithEvents lbCalLiveReadingTempGas As System.Windows.Forms.Label
    Friend WithEvents lbMsgCalibTemperature As System.Windows.Forms.Label
    Friend WithEvents lblCalTemp As System.Windows.Forms.Label
    Friend WithEvents tpCal7 As System.Windows.Forms.TabPage
    Friend WithEvents Label364 As System.Windows.Forms.Label
    Friend WithEvents txtCalCaseP1 As System.Windows.Forms.TextBox
    Friend WithEvents lbTempUnit7 As System.Windows.Forms.Label
    Friend WithEvents btnCalCaseP1 As System.Windows.Forms.Button
    Friend WithEvents Label365 As System.Windows.Forms.Label
    Friend WithEvents txtCalCaseP2 As System.Windows.Forms.TextBox
    Friend WithEvents lbTempUnit8 As System.Windows.Forms.Label
    Friend WithEvents btnCalCaseP2 As System.Windows.Forms.Button
    Friend WithEvents btnCalCaseRepeat As System.Windows.Forms.Button
    Friend WithEvents Label366 As System.Windows.Forms.Label
    Friend WithEvents lbCalLiveReadingTempCase As System.Windows.Forms.Label
    Friend WithEvents lbMsgCalibTemperatureCase As System.Windows.Forms.Label
    Friend WithEvents lblCalCase As System.Windows.Forms.Label
    Friend WithEvents tpCal8 As System.Windows.Forms.TabPage
    Friend WithEvents Label367 As System.Windows.Forms.Label
    Friend WithEvents txtCalAuxP1 As System.Windows.Forms.TextBox
    Friend WithEvents lblPressUnit7 As System.Windows.Forms.Label
    Friend WithEvents btnCalAuxP1 As System.Windows.Forms.Button
    Friend WithEvents Label368 As System.Windows.Forms.Label
    Friend WithEvents txtCalAuxP2 As System.Windows.Forms.TextBox
    Friend WithEvents lblPressUnit8 As System.Windows.Forms.Label
    Friend WithEvents btnCalAuxP2 As System.Windows.Forms.Button
    Friend WithEvents btnCalAuxRepeat As System.Windows.Forms.Button
    Friend WithEvents Label369 As System.Windows.Forms.Label
    Friend WithEvents lbCalLiveReadingPressAux As System.Windows.Forms.Label
    Friend WithEvents lbMsgCalibPressureAux As System.Windows.Forms.Label
    Friend WithEvents lblCalAux As System.Windows.Forms.Label
    Friend WithEvents tpCal9 As System.Windows.Forms.TabPage
    Friend WithEvents Label370 As System.Windows.Forms.Label
    Friend WithEvents txtCalDepRefTemp As System.Windows.Forms.TextBox
    Friend WithEvents lbTempUnit9 As System.Windows.Forms.Label
    Friend WithEvents Label371 As System.Windows.Forms.Label
    Friend WithEvents txtCalDepRefPress As System.Windows.Forms.TextBox
    Friend WithEvents lblPressUnit9 As System.Windows.Forms.Label
    Friend WithEvents btnCalDepUpdate As System.Windows.Forms.Button
    Friend WithEvents btnCalDepCalc As System.Windows.Forms.Button
    Friend WithEvents lvCalDepResults As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader20 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader21 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader22 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblCalDepError As System.Windows.Forms.Label
    Friend WithEvents tpCal10 As System.Windows.Forms.TabPage
    Friend WithEvents Label372 As System.Windows.Forms.Label
    Friend WithEvents txtCalIndexDepart As System.Windows.Forms.TextBox
    Friend WithEvents btnCalDepReadings As System.Windows.Forms.Button
    Friend WithEvents Label373 As System.Windows.Forms.Label
    Friend WithEvents lbDeviceTimeCal As System.Windows.Forms.Label
    Friend WithEvents lvCalDepartureSnapshot As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader23 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader24 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label374 As System.Windows.Forms.Label
    Friend WithEvents txtCalDepComments As System.Windows.Forms.TextBox
    Friend WithEvents btnCalBack As System.Windows.Forms.Button
    Friend WithEvents btnCalNext As System.Windows.Forms.Button
    Friend WithEvents btnCalSkip As System.Windows.Forms.Button
    Friend WithEvents pageConfiguration As System.Windows.Forms.TabPage
    Friend WithEvents tabConfiguration As System.Windows.Forms.TabControl
    Friend WithEvents tpConfGeneral As System.Windows.Forms.TabPage
    Friend WithEvents gbConfGenDevice As System.Windows.Forms.GroupBox
    Friend WithEvents Label375 As System.Windows.Forms.Label
    Friend WithEvents txtConfGenSerial As System.Windows.Forms.TextBox
    Friend WithEvents btnEnableSerialChange As System.Windows.Forms.Button
    Friend WithEvents Label183 As System.Windows.Forms.Label
    Friend WithEvents txtConfGenUncorrected As System.Windows.Forms.TextBox
    Friend WithEvents Label119 As System.Windows.Forms.Label
    Friend WithEvents Label184 As System.Windows.Forms.Label
    Friend WithEvents txtConfGenCorrected As System.Windows.Forms.TextBox
    Friend WithEvents Label120 As System.Windows.Forms.Label
    Friend WithEvents Label136 As System.Windows.Forms.Label
    Friend WithEvents numConfGenStartingHr As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbBuildDate As System.Windows.Forms.Label
    Friend WithEvents dateConfGenBuildDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lbBatteryReplaceDate As System.Windows.Forms.Label
    Friend WithEvents dateConfGenBatteryReplaced As System.Windows.Forms.DateTimePicker
    Friend WithEvents gbConfGenTime As System.Windows.Forms.GroupBox
    Friend WithEvents lbDeviceTimeConfGen As System.Windows.Forms.Label
    Friend WithEvents Label376 As System.Windows.Forms.Label
    Friend WithEvents timeConfGenDeviceDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label377 As System.Windows.Forms.Label
    Friend WithEvents timeConfGenDeviceTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnConfGenSyncTime As System.Windows.Forms.Button
    Friend WithEvents gbConfGenModbus As System.Windows.Forms.GroupBox
    Friend WithEvents cbConfGenModBusEn As System.Windows.Forms.CheckBox
    Friend WithEvents Label378 As System.Windows.Forms.Label
    Friend WithEvents ddModbusProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents Label172 As System.Windows.Forms.Label
    Friend WithEvents txtConfGenModBusId As System.Windows.Forms.TextBox
    Friend WithEvents gbConfGenDialOut As System.Windows.Forms.GroupBox
    Friend WithEvents Label274 As System.Windows.Forms.Label
    Friend WithEvents ddDialOutTime As System.Windows.Forms.ComboBox
    Friend WithEvents dialOutTelemetryTest As System.Windows.Forms.Button
    Friend WithEvents Label275 As System.Windows.Forms.Label
    Friend WithEvents txtModemInitString As System.Windows.Forms.TextBox
    Friend WithEvents gbBattery As System.Windows.Forms.GroupBox
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents cbBatteryType As System.Windows.Forms.ComboBox
    Friend WithEvents btnBatteryReplaceMode As System.Windows.Forms.Button
    Friend WithEvents gbConfGenFirmware As System.Windows.Forms.GroupBox
    Friend WithEvents btnUpgradeFirmware As System.Windows.Forms.Button
    Friend WithEvents btnDowngradeFirmware As System.Windows.Forms.Button
    Friend WithEvents btnUpdateFirmware As System.Windows.Forms.Button
    Friend WithEvents btnDevReboot As System.Windows.Forms.Button
    Friend WithEvents btnConfGenUpdate As System.Windows.Forms.Button
    Friend WithEvents tpConfAccess As System.Windows.Forms.TabPage
    Friend WithEvents Label379 As System.Windows.Forms.Label
    Friend WithEvents cbConfAccUsers As System.Windows.Forms.ComboBox
    Friend WithEvents Label380 As System.Windows.Forms.Label
    Friend WithEvents txtConfAccPass1 As System.Windows.Forms.TextBox
    Friend WithEvents Label381 As System.Windows.Forms.Label
    Friend WithEvents txtConfAccPass2 As System.Windows.Forms.TextBox
    Friend WithEvents Label382 As System.Windows.Forms.Label
    Friend WithEvents clbConfAccPermissions As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnConfAccUpdate As System.Windows.Forms.Button
    Friend WithEvents tpConfDisplay As System.Windows.Forms.TabPage
    Friend WithEvents Label140 As System.Windows.Forms.Label
    Friend WithEvents lbConfDisplayModes As System.Windows.Forms.ListBox
    Friend WithEvents btnConfDisplayModesUp As System.Windows.Forms.Button
    Friend WithEvents btnConfDisplayModesDown As System.Windows.Forms.Button
    Friend WithEvents Label141 As System.Windows.Forms.Label
    Friend WithEvents txtConfDisplayTimeout As System.Windows.Forms.TextBox
    Friend WithEvents Label169 As System.Windows.Forms.Label
    Friend WithEvents Label142 As System.Windows.Forms.Label
    Friend WithEvents txtConfDisplayExtentedHold As System.Windows.Forms.TextBox
    Friend WithEvents Label170 As System.Windows.Forms.Label
    Friend WithEvents Label383 As System.Windows.Forms.Label
    Friend WithEvents sbConfDisplayExtentedTimeout As System.Windows.Forms.HScrollBar
    Friend WithEvents lblConfDisplayExtentedTimeout As System.Windows.Forms.Label
    Friend WithEvents Label384 As System.Windows.Forms.Label
    Friend WithEvents cbConfDisplayExtentedTimeout As System.Windows.Forms.ComboBox
    Friend WithEvents btnConfUpdateDisplay As System.Windows.Forms.Button
    Friend WithEvents tpConfModem As System.Windows.Forms.TabPage
    Friend WithEvents Label143 As System.Windows.Forms.Label
    Friend WithEvents txtConfModEmailSender As System.Windows.Forms.TextBox
    Friend WithEvents Label144 As System.Windows.Forms.Label
    Friend WithEvents txtConfModSMTP As System.Windows.Forms.TextBox
    Friend WithEvents Label94 As System.Windows.Forms.Label
    Friend WithEvents txtConfModSMTPUser As System.Windows.Forms.TextBox
    Friend WithEvents Label103 As System.Windows.Forms.Label
    Friend WithEvents txtConfModSMTPPass As System.Windows.Forms.TextBox
    Friend WithEvents Label145 As System.Windows.Forms.Label
    Friend WithEvents txtConfModRetries As System.Windows.Forms.TextBox
    Friend WithEvents Label147 As System.Windows.Forms.Label
    Friend WithEvents txtConfModInactivityTimeout As System.Windows.Forms.TextBox
    Friend WithEvents Label148 As System.Windows.Forms.Label
    Friend WithEvents txtConfModAPN As System.Windows.Forms.TextBox
    Friend WithEvents Label146 As System.Windows.Forms.Label
    Friend WithEvents txtConfModEmailProfileRecipient As System.Windows.Forms.TextBox
    Friend WithEvents Label152 As System.Windows.Forms.Label
    Friend WithEvents txtConfModEmailListAlarms As System.Windows.Forms.TextBox
    Friend WithEvents lbTestResultEmail As System.Windows.Forms.Label
    Friend WithEvents Label150 As System.Windows.Forms.Label
    Friend WithEvents txtConfModSMSList As System.Windows.Forms.TextBox
    Friend WithEvents lbTestResultSMS As System.Windows.Forms.Label
    Friend WithEvents btnModemTestEmailSMS As System.Windows.Forms.Button
    Friend WithEvents Label173 As System.Windows.Forms.Label
    Friend WithEvents lbEmailRetryDelayPwrExt As System.Windows.Forms.Label
    Friend WithEvents nudEmailRetryDelayPwrExt As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbUnitsEmailRetryDelayPwrExt As System.Windows.Forms.ComboBox
    Friend WithEvents lbEmailRetryDelayPwrBatt As System.Windows.Forms.Label
    Friend WithEvents nudEmailRetryDelayPwrBatt As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbUnitsEmailRetryDelayPwrBatt As System.Windows.Forms.ComboBox
    Friend WithEvents lbEmailRetryDelayPwrBattLow As System.Windows.Forms.Label
    Friend WithEvents nudEmailRetryDelayPwrBattLow As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbUnitsEmailRetryDelayPwrBattLow As System.Windows.Forms.ComboBox
    Friend WithEvents chkConfModDialin As System.Windows.Forms.CheckBox
    Friend WithEvents btnConfUpdateModem As System.Windows.Forms.Button
    Friend WithEvents tpConfMessages As System.Windows.Forms.TabPage
    Friend WithEvents Label153 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgDIN1 As System.Windows.Forms.TextBox
    Friend WithEvents Label154 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgDIN2 As System.Windows.Forms.TextBox
    Friend WithEvents Label155 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgDIN3 As System.Windows.Forms.TextBox
    Friend WithEvents Label156 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgDIN4 As System.Windows.Forms.TextBox
    Friend WithEvents Label157 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgGTH As System.Windows.Forms.TextBox
    Friend WithEvents Label158 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgGTL As System.Windows.Forms.TextBox
    Friend WithEvents Label159 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgGPH As System.Windows.Forms.TextBox
    Friend WithEvents Label160 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgGPL As System.Windows.Forms.TextBox
    Friend WithEvents Label161 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgCTH As System.Windows.Forms.TextBox
    Friend WithEvents Label162 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgCTL As System.Windows.Forms.TextBox
    Friend WithEvents Label163 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgAPH As System.Windows.Forms.TextBox
    Friend WithEvents Label164 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgAPL As System.Windows.Forms.TextBox
    Friend WithEvents Label166 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgLowBattery As System.Windows.Forms.TextBox
    Friend WithEvents Label165 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgExpiredBattery As System.Windows.Forms.TextBox
    Friend WithEvents Label167 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgLowSpace As System.Windows.Forms.TextBox
    Friend WithEvents Label217 As System.Windows.Forms.Label
    Friend WithEvents txtConfMsgPowerMode As System.Windows.Forms.TextBox
    Friend WithEvents btnConfMsgUpdate As System.Windows.Forms.Button
    Friend WithEvents tpConfSampler As System.Windows.Forms.TabPage
    Friend WithEvents gbConfSampSampling As System.Windows.Forms.GroupBox
    Friend WithEvents Label125 As System.Windows.Forms.Label
    Friend WithEvents cbConfSampGasPress As System.Windows.Forms.ComboBox
    Friend WithEvents txtConfSampGasPress As System.Windows.Forms.TextBox
    Friend WithEvents lbUnitsPressureFixed As System.Windows.Forms.Label
    Friend WithEvents Label126 As System.Windows.Forms.Label
    Friend WithEvents cbConfSampGasTemp As System.Windows.Forms.ComboBox
    Friend WithEvents txtConfSampGasTemp As System.Windows.Forms.TextBox
    Friend WithEvents Label385 As System.Windows.Forms.Label
    Friend WithEvents Label127 As System.Windows.Forms.Label
    Friend WithEvents cbConfSampAuxPress As System.Windows.Forms.ComboBox
    Friend WithEvents txtConfSampAuxPress As System.Windows.Forms.TextBox
    Friend WithEvents lbUnitsPressureFixedAux As System.Windows.Forms.Label
    Friend WithEvents Label128 As System.Windows.Forms.Label
    Friend WithEvents cbConfSampCaseTemp As System.Windows.Forms.ComboBox
    Friend WithEvents txtConfSampCaseTemp As System.Windows.Forms.TextBox
    Friend WithEvents Label386 As System.Windows.Forms.Label
    Friend WithEvents Label171 As System.Windows.Forms.Label
    Friend WithEvents cbConfSampFixedPCF As System.Windows.Forms.ComboBox
    Friend WithEvents txtConfSampFixedPCF As System.Windows.Forms.TextBox
    Friend WithEvents Label105 As System.Windows.Forms.Label
    Friend WithEvents cbConfSampFPV As System.Windows.Forms.ComboBox
    Friend WithEvents txtConfSampFPV As System.Windows.Forms.TextBox
    Friend WithEvents gbConfSampGas As System.Windows.Forms.GroupBox
    Friend WithEvents Label131 As System.Windows.Forms.Label
    Friend WithEvents txtConfSampSpecG As System.Windows.Forms.TextBox
    Friend WithEvents Label132 As System.Windows.Forms.Label
    Friend WithEvents txtConfSampCO2 As System.Windows.Forms.TextBox
    Friend WithEvents Label178 As System.Windows.Forms.Label
    Friend WithEvents Label133 As System.Windows.Forms.Label
    Friend WithEvents txtConfSampNitrogen As System.Windows.Forms.TextBox
    Friend WithEvents Label179 As System.Windows.Forms.Label
    Friend WithEvents Label115 As System.Windows.Forms.Label
    Friend WithEvents txtConfSampGrossHeatingValue As System.Windows.Forms.TextBox
    Friend WithEvents Label111 As System.Windows.Forms.Label
    Friend WithEvents gbConfSampVolume As System.Windows.Forms.GroupBox
    Friend WithEvents Label129 As System.Windows.Forms.Label
    Friend WithEvents txtConfSampVolMult As System.Windows.Forms.TextBox
    Friend WithEvents Label130 As System.Windows.Forms.Label
    Friend WithEvents txtConfSampVolDiv As System.Windows.Forms.TextBox
    Friend WithEvents Label276 As System.Windows.Forms.Label
    Friend WithEvents txtConfSampDebounce As System.Windows.Forms.TextBox
    Friend WithEvents cbDualReed As System.Windows.Forms.CheckBox
    Friend WithEvents gbConfSampTransducer As System.Windows.Forms.GroupBox
    Friend WithEvents Label180 As System.Windows.Forms.Label
    Friend WithEvents cbConfTransPressType As System.Windows.Forms.ComboBox
    Friend WithEvents Label196 As System.Windows.Forms.Label
    Friend WithEvents Label228 As System.Windows.Forms.Label
    Friend WithEvents Label181 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransAtmPressOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label134 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransBasePress As System.Windows.Forms.TextBox
    Friend WithEvents Label121 As System.Windows.Forms.Label
    Friend WithEvents Label135 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransBasetemp As System.Windows.Forms.TextBox
    Friend WithEvents Label122 As System.Windows.Forms.Label
    Friend WithEvents btnConfTransUpdate As System.Windows.Forms.Button
    Friend WithEvents btnConfUpdateSampler As System.Windows.Forms.Button
    Friend WithEvents tpConfPulseOutput As System.Windows.Forms.TabPage
    Friend WithEvents Label137 As System.Windows.Forms.Label
    Friend WithEvents Label211 As System.Windows.Forms.Label
    Friend WithEvents txtConfSampCorrDiv As System.Windows.Forms.TextBox
    Friend WithEvents Label213 As System.Windows.Forms.Label
    Friend WithEvents cbConfSampCorrRelay As System.Windows.Forms.ComboBox
    Friend WithEvents Label138 As System.Windows.Forms.Label
    Friend WithEvents Label212 As System.Windows.Forms.Label
    Friend WithEvents txtConfSampUCorrDiv As System.Windows.Forms.TextBox
    Friend WithEvents Label214 As System.Windows.Forms.Label
    Friend WithEvents cbConfSampUCorrRelay As System.Windows.Forms.ComboBox
    Friend WithEvents Label176 As System.Windows.Forms.Label
    Friend WithEvents txtConfSampAuxOutPulse As System.Windows.Forms.TextBox
    Friend WithEvents Label177 As System.Windows.Forms.Label
    Friend WithEvents btnConfUpdatePulseOutput As System.Windows.Forms.Button
    Friend WithEvents tpConfTransducer As System.Windows.Forms.TabPage
    Friend WithEvents Label387 As System.Windows.Forms.Label
    Friend WithEvents cbConfTransType As System.Windows.Forms.ComboBox
    Friend WithEvents Label185 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransSerial As System.Windows.Forms.TextBox
    Friend WithEvents Label197 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransRange As System.Windows.Forms.TextBox
    Friend WithEvents Label260 As System.Windows.Forms.Label
    Friend WithEvents Label388 As System.Windows.Forms.Label
    Friend WithEvents Label389 As System.Windows.Forms.Label
    Friend WithEvents Label186 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransZ1 As System.Windows.Forms.TextBox
    Friend WithEvents Label191 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransG1 As System.Windows.Forms.TextBox
    Friend WithEvents Label187 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransZ2 As System.Windows.Forms.TextBox
    Friend WithEvents Label192 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransG2 As System.Windows.Forms.TextBox
    Friend WithEvents Label188 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransZ3 As System.Windows.Forms.TextBox
    Friend WithEvents Label193 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransG3 As System.Windows.Forms.TextBox
    Friend WithEvents Label189 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransZ4 As System.Windows.Forms.TextBox
    Friend WithEvents Label194 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransG4 As System.Windows.Forms.TextBox
    Friend WithEvents Label190 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransZ5 As System.Windows.Forms.TextBox
    Friend WithEvents Label195 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransG5 As System.Windows.Forms.TextBox
    Friend WithEvents Label235 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransZ6 As System.Windows.Forms.TextBox
    Friend WithEvents Label234 As System.Windows.Forms.Label
    Friend WithEvents txtConfTransG6 As System.Windows.Forms.TextBox
    Friend WithEvents btnConfTransCoefUpdate As System.Windows.Forms.Button
    Friend WithEvents btnConfTransCoefLoad As System.Windows.Forms.Button
    Friend WithEvents btnConfTransCoefSave As System.Windows.Forms.Button
    Friend WithEvents tpConfEmailSchedule As System.Windows.Forms.TabPage
    Friend WithEvents lbNotSupportedEmailOut As System.Windows.Forms.Label
    Friend WithEvents Label206 As System.Windows.Forms.Label
    Friend WithEvents cblConfMSchW1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnToggleAllWeekDays As System.Windows.Forms.Button
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents cbEmailMonthlyDate1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label201 As System.Windows.Forms.Label
    Friend WithEvents cbEmailMonthlyDate2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label124 As System.Windows.Forms.Label
    Friend WithEvents numConfMSchHr As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label203 As System.Windows.Forms.Label
    Friend WithEvents numConfMSchMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label151 As System.Windows.Forms.Label
    Friend WithEvents Label175 As System.Windows.Forms.Label
    Friend WithEvents cbEmailReportContent As System.Windows.Forms.ComboBox
    Friend WithEvents Label149 As System.Windows.Forms.Label
    Friend WithEvents nudEmailReportDays As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label207 As System.Windows.Forms.Label
    Friend WithEvents lbMsgDataStreaming As System.Windows.Forms.Label
    Friend WithEvents btnConfMSchUpdate As System.Windows.Forms.Button
    Friend WithEvents tpConfWakeup As System.Windows.Forms.TabPage
    Friend WithEvents gbWakProfiler As System.Windows.Forms.GroupBox
    Friend WithEvents Label249 As System.Windows.Forms.Label
    Friend WithEvents nudWakExtPwrProfiler As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWakExtPwrProfiler As System.Windows.Forms.ComboBox
    Friend WithEvents Label250 As System.Windows.Forms.Label
    Friend WithEvents nudWakBatNormProfiler As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWakBatNormProfiler As System.Windows.Forms.ComboBox
    Friend WithEvents Label251 As System.Windows.Forms.Label
    Friend WithEvents nudWakBatLowProfiler As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWakBatLowProfiler As System.Windows.Forms.ComboBox
    Friend WithEvents gbWakDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents Label254 As System.Windows.Forms.Label
    Friend WithEvents nudWakExtPwrDisplay As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWakExtPwrDisplay As System.Windows.Forms.ComboBox
    Friend WithEvents Label253 As System.Windows.Forms.Label
    Friend WithEvents nudWakBatNormDisplay As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWakBatNormDisplay As System.Windows.Forms.ComboBox
    Friend WithEvents Label252 As System.Windows.Forms.Label
    Friend WithEvents nudWakBatLowDisplay As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWakBatLowDisplay As System.Windows.Forms.ComboBox
    Friend WithEvents gbWakZigBee As System.Windows.Forms.GroupBox
    Friend WithEvents Label257 As System.Windows.Forms.Label
    Friend WithEvents nudWakExtPwrZigBee As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWakExtPwrZigBee As System.Windows.Forms.ComboBox
    Friend WithEvents Label256 As System.Windows.Forms.Label
    Friend WithEvents nudWakBatNormZigBee As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWakBatNormZigBee As System.Windows.Forms.ComboBox
    Friend WithEvents Label255 As System.Windows.Forms.Label
    Friend WithEvents nudWakBatLowZigBee As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWakBatLowZigBee As System.Windows.Forms.ComboBox
    Friend WithEvents gbWakModbus As System.Windows.Forms.GroupBox
    Friend WithEvents Label258 As System.Windows.Forms.Label
    Friend WithEvents nudWakModBusReg As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWakModBusReg As System.Windows.Forms.ComboBox
    Friend WithEvents Label259 As System.Windows.Forms.Label
    Friend WithEvents nudWakModBusCon As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbWakModBusCon As System.Windows.Forms.ComboBox
    Friend WithEvents tpConfStreaming As System.Windows.Forms.TabPage
    Friend WithEvents lbNotSupportedDataStreaming As System.Windows.Forms.Label
    Friend WithEvents Label78 As System.Windows.Forms.Label
    Friend WithEvents txtStreamPwd As System.Windows.Forms.TextBox
    Friend WithEvents Label95 As System.Windows.Forms.Label
    Friend WithEvents txtStreamPwdAgain As System.Windows.Forms.TextBox
    Friend WithEvents Label390 As System.Windows.Forms.Label
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents nudStreamPwrExt As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbStreamPwrExt As System.Windows.Forms.ComboBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents nudStreamPwrBat As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbStreamPwrBat As System.Windows.Forms.ComboBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents nudStreamPwrBatLow As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbStreamPwrBatLow As System.Windows.Forms.ComboBox
    Friend WithEvents Label76 As System.Windows.Forms.Label
    Friend WithEvents txtStreamMaxRetries As System.Windows.Forms.TextBox
    Friend WithEvents btnStreamSave As System.Windows.Forms.Button
    Friend WithEvents tpConfReportFormat As System.Windows.Forms.TabPage
    Friend WithEvents gbConfigReportFormat As System.Windows.Forms.GroupBox
    Friend WithEvents cbConfReportColumns As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnConfReportSave As System.Windows.Forms.Button
    Friend WithEvents tpConfInline As System.Windows.Forms.TabPage
    Friend WithEvents gbInlineConfig As System.Windows.Forms.GroupBox
    Friend WithEvents lvInlineConfig As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader25 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader26 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader27 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader28 As System.Windows.Forms.ColumnHeader
    Friend WithEvents pageAlarmStatus As System.Windows.Forms.TabPage
    Friend WithEvents rtbAlarmStatus As System.Windows.Forms.RichTextBox
    Friend WithEvents pageConfigApp As System.Windows.Forms.TabPage
    Friend WithEvents pnlConfigGE As System.Windows.Forms.Panel
    Friend WithEvents lbTemplateConfigGE As System.Windows.Forms.Label
    Friend WithEvents gbConfigGETemplates As System.Windows.Forms.GroupBox
    Friend WithEvents lbProfileTemplate845 As System.Windows.Forms.Label
    Friend WithEvents cbProfileFormat845 As System.Windows.Forms.ComboBox
    Friend WithEvents lbProfileTemplate846 As System.Windows.Forms.Label
    Friend WithEvents cbProfileFormat846 As System.Windows.Forms.ComboBox
    Friend WithEvents lbProfileTemplate3000 As System.Windows.Forms.Label
    Friend WithEvents cbProfileFormat3000 As System.Windows.Forms.ComboBox
    Friend WithEvents gbConfigGEKeyDates As System.Windows.Forms.GroupBox
    Friend WithEvents Label391 As System.Windows.Forms.Label
    Friend WithEvents txtKeyDates As System.Windows.Forms.TextBox
    Friend WithEvents pageHelp As System.Windows.Forms.TabPage
    Friend WithEvents rtbHelp As System.Windows.Forms.RichTextBox
    Friend WithEvents imgNavigate As System.Windows.Forms.ImageList
    Friend WithEvents imgCollapsible As System.Windows.Forms.ImageList
    Friend WithEvents tmrMain As System.Windows.Forms.Timer
    Friend WithEvents tmrColour As System.Windows.Forms.Timer
    Friend WithEvents tmrTimeout As System.Windows.Forms.Timer
    Friend WithEvents tmrFreeze As System.Windows.Forms.Timer
End Class
