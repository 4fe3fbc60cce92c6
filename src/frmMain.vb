''' <summary>
''' The main window: the members the modules call, the handlers that join each control to the routine
''' that does its work, the start-up (behind the copy-protection check) and the shut-down.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Wraps a click handler so it can wait in QueueActionEvents. tmrMain_Tick replays it with
    ''' Nothing for both sender and e, so a queued handler must not read either argument.
    ''' </summary>
    Public Structure StructActionEventQueueData
        ''' <summary>
        ''' The signature matches a standard event handler, so any button's Click handler can be
        ''' passed with AddressOf and queued unchanged.
        ''' </summary>
        Public Delegate Sub DelegateClickHandler(ByVal sender As Object, ByVal e As EventArgs)
        Public ClickHandler As DelegateClickHandler
    End Structure

    ' Shared, so that the default instance the modules use and any other instance give one folder.
    Private Shared PathAppDataText As String = ""

    Public boolFileOkPressed As Boolean = False
    Public ActiveComStream As CComStream = Nothing
    Public DeviceSerialNumber As String = ""
    ''' <summary>
    ''' Seconds that EnableTimeout adds to the current time to set the connection deadline. For
    ''' example, 60 means the connection must be up within one minute.
    ''' </summary>
    Public TimeOut As Integer = 60
    Public CollapsibleGB_ConfigGE As CCollapsibleGroupBox = Nothing
    ''' <summary>
    ''' A first-in, first-out queue. ScheduleClickEventIfDeviceBusy adds to it, and tmrMain_Tick
    ''' removes and runs at most one entry per tick.
    ''' </summary>
    Public QueueActionEvents As New Queue(Of StructActionEventQueueData)

    ''' <summary>
    ''' Minutes sent with each SetFreezeTimer call. tmrFreeze sends it again once the device reports
    ''' fewer than 60 seconds left, so the freeze never runs out while the box is ticked.
    ''' </summary>
    Private Const FREEZE_TIMER_MINUTES As Integer = 10

    ''' <summary>
    ''' Date.MaxValue means no deadline is pending. EnableTimeout sets a real deadline, and
    ''' tmrTimeout_Tick puts MaxValue back once the connection is up or the deadline has fired, so
    ''' each deadline acts only once.
    ''' </summary>
    Private timeConnectionTimeout As Date = Date.MaxValue
    ''' <summary>
    ''' How far ahead the scheduled-task summary looks. It is passed to ReturnCutOffDate and
    ''' described in lbSchedulePeriod, and it starts at one week.
    ''' </summary>
    Private SchedulePeriod As EnumCutOffPeriodConstants = EnumCutOffPeriodConstants.copWeek
    ''' <summary>
    ''' The row last highlighted in lvScheduledTasks. It is reset to Nothing whenever the list is
    ''' rebuilt, because the old ListViewItem no longer belongs to the list.
    ''' </summary>
    Private PrevSelectedScheduledTask As ListViewItem = Nothing
    ''' <summary>
    ''' The date the user picked, recorded by timeConfGenDevice_ValueChanged and put back by
    ''' PopulateProposedDeviceTimeControls after the main timer has moved the picker to the device
    ''' time.
    ''' </summary>
    Private ProposedDeviceDate As Date
    Private ProposedDeviceTime As Date
    ''' <summary>
    ''' Raised while code sets the time pickers, so timeConfGenDevice_ValueChanged can tell those
    ''' changes from the user's edits and ignore them.
    ''' </summary>
    Private boolSettingDeviceTimeControls As Boolean = False
    ''' <summary>
    ''' Raised while DisplayPage selects the tab and tree node itself. The selection handlers check
    ''' it and do not call DisplayPage again, which would otherwise recurse.
    ''' </summary>
    Private boolDisplayingPage As Boolean = False
    ''' <summary>
    ''' A re-entrancy guard for the action block in tmrMain_Tick. A message box or device call
    ''' inside that block can let another tick run, and that tick then skips the block.
    ''' </summary>
    Private boolRunningActions As Boolean = False
    ''' <summary>
    ''' Set by StartAfterAuthentication. The Load handler checks it and skips the start-up when it
    ''' has already run.
    ''' </summary>
    Private boolStarted As Boolean = False

    ''' <summary>
    ''' The application data folder (Settings.dat, Sites, Templates, Logs ...). Setting it moves every
    ''' application path with it.
    ''' </summary>
    Public Property PathAppData As String
        Get
            ' The default is built lazily on first read: the user's roaming application data
            ' folder joined to the assembly name. Setting the property to "" makes the next read
            ' fall back to this default again.
            If PathAppDataText = "" Then PathAppDataText = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & My.Application.Info.AssemblyName
            Return PathAppDataText
        End Get
        Set(ByVal value As String)
            PathAppDataText = value
            ' AppFileInfo is first set in SetApplicationInfoAndPaths. Before that, a new value is
            ' only stored, and the paths are derived from it when start-up reaches
            ' SetApplicationPaths.
            If AppFileInfo IsNot Nothing Then SetApplicationPaths()
        End Set
    End Property

    Public ReadOnly Property IsModeMeterReader As Boolean
        Get
            ' AndAlso stops the field lookup while the modes record is not loaded yet, so this
            ' reads False before Settings.dat has been read instead of failing. Only the exact
            ' text "1" turns the mode on.
            Return SettingsModesTextRecord IsNot Nothing AndAlso SettingsModesTextRecord.Value(FN_MODE_METER_READER, "") = "1"
        End Get
    End Property

#Region "Start-up and shut-down"

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Started already when a test has begun behind the check
        If boolStarted Then Exit Sub
        ' Command() returns the arguments without the executable path. StartAfterAuthentication
        ' later treats any non-empty text as command-line arguments provided.
        CommandLineText = Command()
        ' Application info and paths are set up before the check below reads PathSecurity1 and
        ' PathSecurity2.
        SetApplicationInfoAndPaths()
        If Not IsSecurityFileAccepted() Then
            ' If the key dialog does not succeed, End stops the application at once, so no later
            ' start-up step and no FormClosing handler runs.
            If Not frmCopyProtection.GetAuthenticationKey("Security file not found") Then End
        End If
        ' Reached either when a security file was accepted or when the key dialog succeeded.
        StartAfterAuthentication()
    End Sub

    ''' <summary>
    ''' PathTemplate is ByRef and optional. Load calls this without it, and StartAfterAuthentication
    ''' passes its own variable so that whatever SetApplicationPaths puts there can be used later.
    ''' </summary>
    Private Sub SetApplicationInfoAndPaths(Optional ByRef PathTemplate As String = "")
        AppFileInfo = New IO.FileInfo(Application.ExecutablePath)
        AssemblyVersion = My.Application.Info.Version
        ' The version is built from major and minor only, and Val always reads "." as the decimal
        ' point, whatever the regional settings. For example, major 2 and minor 7 give "2.7", so
        ' APP_VERSION is 2.7. Note that minor 5 and minor 50 give the same value.
        APP_VERSION = CSng(Val(AssemblyVersion.Major & "." & AssemblyVersion.Minor))
        SetApplicationPaths(PathTemplate)
    End Sub

    ''' <summary>
    ''' True only when a security file (PathSecurity1, then PathSecurity2) holds the key that
    ''' frmCopyProtection's Submit would accept for this machine.
    ''' </summary>
    Public Function IsSecurityFileAccepted() As Boolean
        ' The two paths are tried in order, and the first one that exists and holds the expected
        ' key returns True. A missing file is skipped rather than treated as a failure.
        Dim PathSecurity As String
        For Each PathSecurity In New String() {PathSecurity1, PathSecurity2}
            ' AndAlso means a file that does not exist is never read. The expected key is worked
            ' out from this machine's request key each time the loop runs.
            If IO.File.Exists(PathSecurity) AndAlso ReturnSecurityFileKey(PathSecurity) = ReturnAuthenticationKey(ReturnRequestKey()) Then Return True
        Next
        ' Reached when neither file exists or neither holds the expected key.
        Return False
    End Function

    ''' <summary>
    ''' Everything the start-up does once the copy-protection check has passed. Load calls it only
    ''' after the check.
    ''' </summary>
    Public Sub StartAfterAuthentication()
        ' Filled by SetApplicationInfoAndPaths and then used by InitialiseDeviceTypeRecords.
        Dim PathTemplate As String = ""

        ' Set before any other step, so a second Load that arrives while start-up is still under
        ' way exits straight away.
        boolStarted = True
        ' Runs a second time, now collecting PathTemplate, and redoes the paths with any
        ' PathAppData set since Load.
        SetApplicationInfoAndPaths(PathTemplate)
        ' The shared open and save dialogs are created once here, for the modules to reuse.
        DialogOpenFile = New OpenFileDialog
        DialogSaveFile = New SaveFileDialog

        ' Settings.dat with its record types, and the schedule files that SaveScheduleData writes back
        SettingsTextRecords = CTextRecord.LoadFile(PathSettings)
        ' Each settings record is found by its record type in the one list loaded from
        ' Settings.dat. Later code reads and writes settings through these references, for example
        ' SettingsDebugRecord in frmAdvanced and SettingsModesTextRecord for the key dates.
        SettingsConnectTextRecord = CTextRecord.Find(SettingsTextRecords, FN_RECORD_TYPE, RECTYPE_CONNECT, False, True)
        SettingsSchedulerTextRecord = CTextRecord.Find(SettingsTextRecords, FN_RECORD_TYPE, RECTYPE_SCHEDULER, False, True)
        SettingsTestsTextRecord = CTextRecord.Find(SettingsTextRecords, FN_RECORD_TYPE, RECTYPE_TESTS, False, True)
        SettingsReportsRecord = CTextRecord.Find(SettingsTextRecords, FN_RECORD_TYPE, RECTYPE_REPORTS, False, True)
        SettingsDebugRecord = CTextRecord.Find(SettingsTextRecords, FN_RECORD_TYPE, RECTYPE_DEBUG, False, True)
        SettingsUpdaterRecord = CTextRecord.Find(SettingsTextRecords, FN_RECORD_TYPE, RECTYPE_UPDATER, False, True)
        SettingsModesTextRecord = CTextRecord.Find(SettingsTextRecords, FN_RECORD_TYPE, RECTYPE_MODES, False, True)
        SettingsUserPrefs = CTextRecord.Find(SettingsTextRecords, FN_RECORD_TYPE, RECTYPE_USERPREFS, False, True)
        ' The schedule groups, devices and failed tasks come from their own files, not from
        ' Settings.dat.
        trScheduleGroups = CTextRecord.LoadFile(PathScheduleGroups)
        trScheduleDevices = CTextRecord.LoadFile(PathScheduleDevices)
        trSchedulerFailedTasks = CTextRecord.LoadFile(PathSchedulerFailedTasks)

        ' The console logger is created before anything writes to it. The first entry records the
        ' version text.
        LogConsole = New CLogger(PathLogs, "Log_{yyyyMMdd}.txt")
        LogConsole.AddEntry("Application started (" & ReturnAppVersionText("v", True, False) & ")")

        ' Any non-empty command line counts. Whether the arguments are valid is decided later, by
        ' the PARSE_COMMAND_LINE operation.
        boolCommandLineArgumentsProvided = CommandLineText <> ""

        ' Device type records are built, using the PathTemplate returned above, before the
        ' template path controls are filled from them.
        InitialiseDeviceTypeRecords(PathTemplate)
        PopulateTemplatePathControls()

        ' Navigation is set up before the DisplayPage and ExpandNavigationNode calls below, which
        ' select pages and tree nodes by key.
        InitialiseNavigation()
        ' This needs SettingsUserPrefs, so it can only run after the settings records have been
        ' found above.
        CollapsibleGB_ConfigGE = CCollapsibleGroupBox.WrapGroupBoxes(pnlConfigGE, lbTemplateConfigGE, SettingsUserPrefs)
        txtKeyDates.Text = SettingsModesTextRecord.Value(FN_KEY_DATES, "")
        rtbHelp.Text = My.Resources.Help

        ' The automatic-operation schedule and its control variables are cleared before the
        ' command-line block below may add operations to them.
        ClearAutomaticOperationsSchedule()
        ResetAutoOperationControlVariables()
        ' Called with tmrColour here. tmrColour_Tick later calls HandleControlColorTransition
        ' without arguments and stops the timer once that returns False.
        HandleControlColorTransition(tmrColour)
        ' Registers the link-quality box, which RefreshLinkQuality paints without naming it
        PaintZigBeeLinkQuality(, , , , picZigBeeLinkQuality)

        ' The VDS connection state is initialised before the Zigbee ports are refreshed and before
        ' the connect button state is worked out from it.
        VDSInit()
        ExpandNavigationNode(KEY_NAV_SITES)
        ZigbeePortDetector.Refresh(True)

        ' Both the device list and the task list are built once before the first page is shown.
        UpdateScheduleTaskSummaryControls(True, True)
        ' The application always opens on the connection page, and the button, access and freeze
        ' controls are then set to match the state with no connection.
        DisplayPage(PID_CONNECT)
        UpdateConnectButton()
        RefreshAccessState()
        UpdateFreezeTimerControls()

        ' The command line runs through the automatic-operation queue that the main timer drains
        If boolCommandLineArgumentsProvided Then
            ' The two operations run in the order listed: the command line is parsed first, then
            ' the connection is started.
            SetModeAutomaticOperation(EnumAutoOperationModeConstants.AutoCommandLine)
            ScheduleAutomaticOperations(New AutoOperationConstants() {AutoOperationConstants.PARSE_COMMAND_LINE, AutoOperationConstants.CONNECTION_START})
        End If

        ' The timers start last, so no tick can see a half-initialised form.
        tmrMain.Enabled = True
        tmrTimeout.Enabled = True
    End Sub

    ''' <summary>
    ''' The timers are stopped first, so no tick runs while the shutdown preparation is under way.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        tmrMain.Enabled = False
        tmrTimeout.Enabled = False
        ' Closing through miExit, through the window, or at the end of btnDisconnectDownload's
        ' flow all reaches this preparation.
        PrepareForImminentShutdown()
    End Sub

#End Region

#Region "Members the modules call"

    ''' <summary>
    ''' PageID may be a top-level key or a "KEY.SUB" pair, which tabDevice_SelectedIndexChanged
    ''' builds for configuration sub-pages. The page-specific loading that follows uses
    ''' ActivePageKey().
    ''' </summary>
    Public Sub DisplayPage(ByVal PageID As String)
        ' The guard is raised only while the tab and tree node are being selected, so the handlers
        ' those selections fire do not call DisplayPage again.
        boolDisplayingPage = True
        SelectNavMapPage(PageID)
        CurrentPageID = PageID
        SelectNavigationNodeByKey(PageID)
        boolDisplayingPage = False

        ' The loading below depends on the page that ends up active, not on the PageID passed in.
        Select Case ActivePageKey()
            Case PID_DEVICE_INFO
                ' A VDS3000's status, clock and dates are read once a connection, for the labels
                If VDSDevice IsNot Nothing AndAlso pageDeviceInfo.Tag IsNot VDSDevice.Device Then
                    ' IsNot compares references, so the reads run once per Device object.
                    ' Reconnecting creates a new object, which triggers the reads again.
                    pageDeviceInfo.Tag = VDSDevice.Device
                    VDSDevice.GetDateTime()
                    VDSDevice.GetSystemInfo()
                    VDSDevice.GetBatteryReplaceDate()
                    VDSDevice.LoadFactoryData()
                End If
                ' Inline sites keep the local site info in step with the device before the info
                ' pages are drawn.
                If Inline846 IsNot Nothing Then SyncLocalSiteInfoWithInline846()
                If Inline845 IsNot Nothing Then SyncLocalSiteInfoWithInline845()
                DisplayDeviceInfoPage()
                PopulateSiteInfoPage()
            Case PID_DOWNLOAD
                DisplayDownloadPage()
            Case PID_ALARMS
                ' The alarms page is keyed by serial number. A Tag that is still Nothing gives ""
                ' through CStr, so the first visit always loads.
                If VDSDevice IsNot Nothing AndAlso CStr(pageAlarms.Tag) <> VDSDevice.Device.SerialNo Then
                    pageAlarms.Tag = VDSDevice.Device.SerialNo
                    VDSDevice.LoadAlarmsInfo()
                End If
            Case PID_CONFIGURATION
                ' Each configuration sub-page loads itself only once per device, through the flags
                ' kept by LoadConfigurationPage.
                LoadConfigurationPage(ReturnActiveConfigPageKey())
            Case PID_ALARMSTATUS
                LoadAlarmStatusPage()
        End Select
    End Sub

    ''' <summary>
    ''' The one button has three meanings: Cancel while connecting, Connect with no device, and
    ''' Disconnect otherwise.
    ''' </summary>
    Public Sub UpdateConnectButton()
        If ConnectingToDevice Then
            btnConnect.Text = "Cancel"
        ElseIf GasMeter Is Nothing Then
            btnConnect.Text = "Connect"
        Else
            btnConnect.Text = "Disconnect"
        End If
        ' Connect is greyed out only while idle with Zigbee port detection still running and the
        ' first connection-type tab selected. For example, when detecting on tab 0 with no device,
        ' it is disabled; on any other tab it is enabled.
        btnConnect.Enabled = ConnectingToDevice Or GasMeter IsNot Nothing Or Not (ZigbeePortDetector.IsDetecting And tbConType.SelectedIndex = 0)
        ' The connection type cannot be changed while connected or while a connection attempt is
        ' running.
        tbConType.Enabled = GasMeter Is Nothing And Not ConnectingToDevice
        ' The navigation tree is locked only during a connection attempt.
        tvNavigate.Enabled = Not ConnectingToDevice
    End Sub

    ''' <summary>
    ''' Lists the device types probed while connecting and marks the one being detected. "" hides the
    ''' list; "-" marks the current entry as failed.
    ''' </summary>
    Public Sub HandleDetectDialogList(ByVal DeviceTypeText As String, ByVal ExpectedDeviceType As String)
        With lbDetectDialogList
            ' Each new probe run starts from an empty, hidden list.
            If DeviceTypeText = "" Then
                .Items.Clear()
                .Visible = False
            ElseIf DeviceTypeText = "-" Then
                ' Marks the highlighted entry as failed. For example, an entry "X" becomes "X -
                ' not detected". With nothing selected, nothing changes.
                If .SelectedIndex > -1 Then .Items(.SelectedIndex) = .Items(.SelectedIndex).ToString & " - not detected"
            Else
                ' A type already in the list is not added again; it is only selected.
                If Not .Items.Contains(DeviceTypeText) Then .Items.Add(DeviceTypeText)
                .SelectedItem = DeviceTypeText
                .Visible = True
            End If
            ' Refresh repaints the list at once instead of waiting for the message loop.
            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Reset: every configuration page is read again from the device the next time it is shown.
    ''' </summary>
    Public Sub HandleConfigControlStates(ByVal Reset As Boolean)
        ' Clearing the flags makes LoadConfigurationPage treat every sub-page as not yet loaded.
        ' Passing False leaves everything as it is.
        If Reset Then
            FlagConfigPageInitialised = ""
            pageConfiguration.Tag = ""
        End If
    End Sub

    Public Sub SetDownloadResultMessage(ByVal Message As String, ByVal ResultCode As Integer, ByVal Path As String, ByVal IsError As Boolean)
        ' The label's text is built from the message and the path, with the ": " joiner between
        ' them.
        lbDownloadResult.Text = JoinText(Message, Path, ": ")
        lbDownloadResult.ForeColor = IIf(IsError, Color.Red, Color.DarkGreen)
        ' The path is kept in Tag so that double-clicking the label opens the saved file. An empty
        ' path leaves nothing to open.
        lbDownloadResult.Tag = Path
        ' An empty message hides the label, whatever the path holds.
        lbDownloadResult.Visible = Message <> ""
    End Sub

    ''' <summary>
    ''' Adds an entry's row to the Inline configuration list: its title, its value still to be
    ''' read, and blank units and fixed/auto columns.
    ''' </summary>
    Public Function AddInlineConfigRow(ByVal Title As String) As ListViewItem
        ' Each row has four columns: title, value, units and fixed/auto. Callers fill in the value
        ' later through the returned item.
        Dim Row As ListViewItem = lvInlineConfig.Items.Add(Title)
        ' Without this the grey colour of the value cell would be ignored and the row's own style
        ' used instead.
        Row.UseItemStyleForSubItems = False
        Row.SubItems.Add("pending read...").ForeColor = SystemColors.GrayText
        Row.SubItems.Add("")
        Row.SubItems.Add("")
        Return Row
    End Function

    Public Sub RefreshDownloadAllLabelMessage()
        ' The text follows both "since" pickers and the clear-alarms box. DownloadOptions_Changed
        ' calls this whenever any of them changes.
        lbDownloadAllMessage.Text = "Downloads the profile data since " & Format(dateDownProfSince.Value, "dd/MM/yyyy") &
                                    " and the event log since " & Format(dateDownLogSince.Value, "dd/MM/yyyy") &
                                    IIf(chkDownAlarmsClearAll.Checked, ", then clears the alarms", "") & "."
    End Sub

    ''' <summary>
    ''' Shows the alarms that are not "unset" in an "ar" reply (lines "CODE: status").
    ''' </summary>
    Public Sub UpdateAlarmStatusGroupBox(ByVal AlarmResponse As String)
        Dim Line As String
        Dim ActiveAlarms As String = ""
        ' Carriage returns are removed before splitting on line feeds, so replies ending lines in
        ' CRLF or in LF alone split the same way.
        For Each Line In Split(AlarmResponse.Replace(vbCr, ""), vbLf)
            ' A line without a colon is skipped. The status is the trimmed text after the first
            ' colon, and it is compared case-sensitively with "unset". For example, "A1: set" is
            ' kept and "A2: unset" is dropped.
            If Line.Contains(":") AndAlso Trim(Line.Substring(Line.IndexOf(":") + 1)) <> "unset" Then ActiveAlarms = JoinText(ActiveAlarms, Trim(Line), vbCrLf)
        Next
        ' An empty result shows a fixed message rather than a blank label.
        lbAlarmStatus.Text = IIf(ActiveAlarms = "", "No active alarms", ActiveAlarms)
    End Sub

    Public Sub UpdateFreezeTimerControls()
        ' AndAlso ensures HasFreezeTimer is read only when IsRunningOk() is True.
        chkFreezeTimer.Enabled = IsRunningOk() AndAlso GasMeter.HasFreezeTimer
        ' Changing Checked raises chkFreezeTimer_CheckedChanged, which starts or stops tmrFreeze
        ' and sends the freeze time to the device. No event fires if the value is unchanged.
        If chkFreezeTimer.Enabled Then chkFreezeTimer.Checked = FreezeTimerShouldBeOn
    End Sub

    Public Sub UpdateSamplerPageEnabledStates()
        ' The fixed value box is usable only when its combo is enabled and set to index 1. The FPV
        ' box is usable only when its combo is enabled and set to index 0.
        txtConfSampFixedPCF.Enabled = cbConfSampFixedPCF.Enabled And cbConfSampFixedPCF.SelectedIndex = 1
        txtConfSampFPV.Enabled = cbConfSampFPV.Enabled And cbConfSampFPV.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' The main timer keeps the time pickers on the device time, so the values the user picked are
    ''' put back before they are read.
    ''' </summary>
    Public Sub PopulateProposedDeviceTimeControls()
        ' The flag stops timeConfGenDevice_ValueChanged from recording these assignments as new
        ' user edits.
        boolSettingDeviceTimeControls = True
        timeConfGenDeviceDate.Value = ProposedDeviceDate
        timeConfGenDeviceTime.Value = ProposedDeviceTime
        boolSettingDeviceTimeControls = False
    End Sub

    Public Function GetProposedDeviceTimeFromControls(ByRef ProposedTime As Date) As Boolean
        ' The date comes from one picker and the time of day from the other. For example, day D at
        ' 00:00 plus a time picker at 14:30 gives day D at 14:30. The function always returns
        ' True.
        ProposedTime = timeConfGenDeviceDate.Value.Date.Add(timeConfGenDeviceTime.Value.TimeOfDay)
        Return True
    End Function

    Public Sub UpdateScheduleTaskSummaryControls(ByVal RefreshDevices As Boolean, ByVal RefreshTasks As Boolean)
        ' Devices and tasks refresh independently; the period label and the midnight refresh time
        ' are updated in every case.
        If RefreshDevices Then UpdateScheduleDevicesLinkedList()
        If RefreshTasks Then
            ' Failed tasks are copied from the current list before the next line replaces it, so
            ' they are not lost with the old list.
            CopyUniqueFailedTasks(trScheduledEvents, trSchedulerFailedTasks)
            ' The list covers the time from the scheduler clock up to the cut-off date for
            ' SchedulePeriod.
            trScheduledEvents = ReturnScheduledTasks(SchedulerClock, ReturnCutOffDate(SchedulerClock, SchedulePeriod))
            PopulateScheduleTaskSummaryListView(lvScheduledTasks, trScheduledEvents)
            PrevSelectedScheduledTask = Nothing
        End If
        lbSchedulePeriod.Text = "Scheduled tasks for the next " & ReturnScheduleSummaryPeriodDescription(SchedulePeriod)
        ' The relative day texts ("Today", "Tomorrow") are rebuilt at midnight
        SchedulerRefreshEventsTime = SchedulerClock.Date.AddDays(1)
    End Sub

    Public Sub SetSummaryScheduledTasksDirty()
        ' MinValue is earlier than any clock time, so the summary refresh counts as already due
        ' wherever this time is compared with the clock.
        SchedulerRefreshEventsTime = Date.MinValue
    End Sub

    Public Sub HandleScheduledTaskSelectionChange(ByVal EnsureVisible As Boolean)
        ' The highlight is applied through PrevSelectedScheduledTask, which
        ' SetSelectedListViewItemBackColor receives along with the list.
        SetSelectedListViewItemBackColor(lvScheduledTasks, PrevSelectedScheduledTask, colorBackgroundSelectedItem)
        ' With no previous selection there is nothing to scroll to, so EnsureVisible is skipped.
        If EnsureVisible And PrevSelectedScheduledTask IsNot Nothing Then PrevSelectedScheduledTask.EnsureVisible()
    End Sub

    ''' <summary>
    ''' While the device is busy the click is queued, and replayed by the main timer once the device
    ''' is idle; returns True when it was queued.
    ''' </summary>
    Public Function ScheduleClickEventIfDeviceBusy(ByVal ClickHandler As StructActionEventQueueData.DelegateClickHandler,
                                                   ByVal AllowDuplicates As Boolean, ByVal ShowBusyDialog As Boolean, ByVal RunImmediately As Boolean) As Boolean
        Dim QueueData As New StructActionEventQueueData
        ' Returns False, with nothing queued, when asked to run now, with no device, or when the
        ' device is idle. The caller then runs the action itself.
        If RunImmediately OrElse GasMeter Is Nothing OrElse Not GasMeter.IsBusy Then Return False
        ' Delegates compare equal when they point to the same method on the same object. Without
        ' AllowDuplicates, a second click of the same button while one is already waiting is
        ' dropped.
        If AllowDuplicates OrElse Not QueueActionEvents.Any(Function(Queued) Queued.ClickHandler.Equals(ClickHandler)) Then
            QueueData.ClickHandler = ClickHandler
            QueueActionEvents.Enqueue(QueueData)
        End If
        ' The busy dialog is modal, so this call returns only after the dialog closes.
        If ShowBusyDialog Then frmBusy.ShowDialog(Me)
        ' Returns True even when a duplicate was dropped, so the caller does not run the action
        ' itself.
        Return True
    End Function

    ''' <summary>
    ''' Called from the device thread in automatic mode; the time-out timer ends the connection if it
    ''' is not up within TimeOut seconds.
    ''' </summary>
    Public Sub EnableTimeout()
        ' For example, with TimeOut at 60 the deadline is one minute from now. tmrTimeout_Tick
        ' checks it and clears it on success.
        timeConnectionTimeout = Now.AddSeconds(TimeOut)
    End Sub

#End Region

#Region "Timers"

    Private Sub tmrMain_Tick(sender As Object, e As EventArgs) Handles tmrMain.Tick
        Dim QueueData As StructActionEventQueueData
        Dim ErrorText As String

        ' The connected page states follow the device's identity and access rights, so they wait
        ' until the device has been identified
        If IsRunningOk() AndAlso Not ConnectedDeviceIdentified AndAlso GasMeter.IsConnected AndAlso Not GasMeter.RequestProgressOn Then
            ' A device that is not a VDS counts as identified straight away. A VDS counts only
            ' once its Device title has been read.
            ConnectedDeviceIdentified = VDSDevice Is Nothing OrElse VDSDevice.Device.Title IsNot Nothing
            ' The device record that the site folder, calibration and reports use is the connected one
            If ConnectedDeviceIdentified Then UpdateDeviceInfo() : DisplayStatus()
        End If
        ' A log-in changes the user's rights after the connected states were set
        If IsRunningOk() AndAlso ConnectedDeviceIdentified AndAlso VDSDevice IsNot Nothing AndAlso GasMeter.PermissionChanged Then
            ' The flag is cleared before the buttons are updated, so a later change of rights is
            ' seen on a following tick.
            GasMeter.PermissionChanged = False
            btnSiteUpdate.Enabled = VDSDevice.Device.User.CanAccessFiles
            btnAlarmsUpdate.Enabled = VDSDevice.Device.User.CanConfigAlarms
            btnAlarmsReset.Enabled = VDSDevice.Device.User.CanClearAlarms
        End If
        ' The progress indicator under the key "DEVICE" follows the device's request flag on every
        ' tick.
        ProgressScrollOnOff(GasMeter IsNot Nothing AndAlso GasMeter.RequestProgressOn, "DEVICE")

        ' Device operations can pump messages, so the actions below never run nested
        If Not boolRunningActions Then
            ' Everything up to the reset below runs with the guard raised.
            boolRunningActions = True

            If GasMeter IsNot Nothing AndAlso GasMeter.HasError Then
                ' The message is copied and the flag cleared before the box is shown, so the same
                ' error is not shown again after the user closes it.
                ErrorText = GasMeter.ErrorMessage
                GasMeter.HasError = False
                AppMsgBox(ErrorText, MsgBoxStyle.Exclamation, "")
            End If
            ' Connection failures are reported here on the next tick, one message per failure,
            ' because the text is cleared before it is shown.
            If ConnectionFailMessage <> "" Then
                ErrorText = ConnectionFailMessage
                ConnectionFailMessage = ""
                AppMsgBox(ErrorText, MsgBoxStyle.Exclamation, "")
            End If

            ProcessNextScheduledAutomaticOperation()

            With AutoOperationControlVariables
                ' The automatic downloads start once per connection. The state becomes Completed
                ' before scheduling, and only after the device is identified, idle and not
                ' authenticating. btnConnect_Click is what sets ReadyToStart.
                If .ScheduleDownloads = EnumAutoOperationControlStates.ReadyToStart AndAlso IsRunningOk() AndAlso ConnectedDeviceIdentified AndAlso Not GasMeter.IsBusy AndAlso Not (VDSDevice IsNot Nothing AndAlso VDSDevice.Authenticating) Then
                    .ScheduleDownloads = EnumAutoOperationControlStates.Completed
                    ScheduleAutomaticOperation(AutoOperationConstants.DOWNLOAD_SCHEDULE_START)
                End If
            End With

            ' The scheduler runs on the real time shifted by SchedulerClockOffset, and all
            ' scheduler calls this tick use that value.
            SchedulerClock = Now.Add(SchedulerClockOffset)
            HandleScheduler(chkSchedulerEnabled.Checked)
            ' HandleSchedulerTaskEnd runs once per ended task, because the flag is cleared first.
            If boolScheduledTaskEnded Then
                boolScheduledTaskEnded = False
                HandleSchedulerTaskEnd()
            End If

            ' At most one queued click runs per tick, and only after timeoutRunActionQueue has
            ' passed and while the device is not busy. Later entries wait for later ticks.
            If QueueActionEvents.Count > 0 AndAlso Now >= timeoutRunActionQueue AndAlso Not (GasMeter IsNot Nothing AndAlso GasMeter.IsBusy) Then
                QueueData = QueueActionEvents.Dequeue()
                QueueData.ClickHandler.Invoke(Nothing, Nothing)
            End If

            ' The command and task schedulers each take one step per tick, when they exist.
            If CommandScheduler3000 IsNot Nothing Then CommandScheduler3000.ExecuteScheduledCommand()
            If TaskScheduler IsNot Nothing Then TaskScheduler.ExecuteNextTask()

            ' The guard is lowered only at the end of the block.
            boolRunningActions = False
        End If

        ' Access state is not refreshed between connecting and identification, to avoid showing
        ' rights that are not known yet.
        If GasMeter Is Nothing OrElse ConnectedDeviceIdentified Then RefreshAccessState()
        RefreshLinkQuality()
        ' The Zigbee controls update while detection runs and once more when it has recently
        ' finished.
        If ZigbeePortDetector.IsDetecting Or ZigbeePortDetector.RecentlyUpdated Then UpdateZigbeeControls()
        HandleSelectControl()
        HandleControlPopulationQueue()
        UpdateDeviceTimeGasMeter()
        ' The pickers follow the device time until the user edits them, which sets their Tag to
        ' True. Only the time picker's Tag is checked, because both are set together. The lower
        ' limit check avoids assigning a value below the picker's minimum, which would throw.
        If GasMeter IsNot Nothing AndAlso GasMeter.DeviceTime > DateTimePicker.MinimumDateTime AndAlso Not CBool(IIf(timeConfGenDeviceTime.Tag Is Nothing, False, timeConfGenDeviceTime.Tag)) Then
            ' The flag stops these assignments from counting as user edits.
            boolSettingDeviceTimeControls = True
            timeConfGenDeviceDate.Value = GasMeter.DeviceTime
            timeConfGenDeviceTime.Value = GasMeter.DeviceTime
            boolSettingDeviceTimeControls = False
        End If
        DisplayStatus(gStatusMsg)
        ' Only the first line of the global status text is shown in the label.
        lbStatusText.Text = ReturnMultilineText(GlobalStatusText, 1)
    End Sub

    Private Sub tmrTimeout_Tick(sender As Object, e As EventArgs) Handles tmrTimeout.Tick
        ' MaxValue means no deadline is pending, so nothing is checked.
        If timeConnectionTimeout <> Date.MaxValue Then
            If IsRunningOk() AndAlso GasMeter.IsConnected Then
                ' A connection that is up in time cancels the deadline.
                timeConnectionTimeout = Date.MaxValue
            ElseIf Now > timeConnectionTimeout Then
                timeConnectionTimeout = Date.MaxValue
                ' A deadline that has passed fires once: it is cleared first and then reported as
                ' CONNECTION_TIMED_OUT.
                AutoExecuteOperation(AutoOperationConstants.CONNECTION_TIMED_OUT)
            End If
        End If
    End Sub

    Private Sub tmrColour_Tick(sender As Object, e As EventArgs) Handles tmrColour.Tick
        ' The colour timer runs until the transition reports it has nothing more to do.
        If Not HandleControlColorTransition() Then tmrColour.Enabled = False
    End Sub

    ''' <summary>
    ''' This keeps renewing the freeze whenever the device reports fewer than 60 seconds left.
    ''' </summary>
    Private Sub tmrFreeze_Tick(sender As Object, e As EventArgs) Handles tmrFreeze.Tick
        ' Keeps the device display frozen while the calibration needs it
        If IsRunningOk() AndAlso GasMeter.FreezeTimerSeconds < 60 Then GasMeter.SetFreezeTimer(FREEZE_TIMER_MINUTES)
    End Sub

    Private Sub chkFreezeTimer_CheckedChanged(sender As Object, e As EventArgs) Handles chkFreezeTimer.CheckedChanged
        ' Unticking stops the renewals and sends 0 minutes to the device. Ticking sends the full
        ' period at once.
        tmrFreeze.Enabled = chkFreezeTimer.Checked
        If IsRunningOk() Then GasMeter.SetFreezeTimer(IIf(chkFreezeTimer.Checked, FREEZE_TIMER_MINUTES, 0))
    End Sub

#End Region

#Region "Navigation"

    ''' <summary>
    ''' NavMapCtrls mirrors tabDevice (and the configuration sub-tabs) page for page; the tree nodes
    ''' carry the lower-case keys and the rules that grey them out.
    ''' </summary>
    Private Sub InitialiseNavigation()
        ' The keys must match tabDevice's pages in order, because the map is indexed by tab
        ' position. The configuration entry is then replaced by a sub-map whose keys must match
        ' tabConfiguration's pages in order, because ReturnActiveConfigPageKey indexes it by
        ' SelectedIndex.
        NavMapCtrls = ReturnNavMapPageData("", tabDevice, New String() {PID_CONNECT, PID_DEVICE_INFO, PID_DOWNLOAD, PID_ALARMS, PID_CALIBRATION, PID_CONFIGURATION, PID_ALARMSTATUS, PID_CONFIGGASEXPLORER, PID_HELP})
        NavMapCtrls.Pages(ReturnNavMapPageIndex(PID_CONFIGURATION)) = ReturnNavMapPageData(PID_CONFIGURATION, tabConfiguration, New String() {"GENERAL", "ACCESS", "DISPLAY", "MODEM", "MESSAGES", "SAMPLER", "PULSEOUTPUT", "TRANSDUCER", "EMAILSCHEDULE", "WAKEUP", "DATASTREAMING", "REPORTFORMAT", "INLINE"})

        ' Each registered node gets a rule string that the navigation tree manager evaluates to
        ' grey it out or enable it. Nodes that are not registered are left as they are.
        NavTreePropertyManager = New CNavigationTree(tvNavigate)
        RegisterNavigationNode(PID_DEVICE_INFO, "enabled:CONNECTED")
        RegisterNavigationNode(PID_DOWNLOAD, "enabled:CONNECTED")
        RegisterNavigationNode(PID_ALARMS, "enabled:CONNECTED*HAS_ALARMS")
        RegisterNavigationNode(PID_CALIBRATION, "enabled:CONNECTED*CAN_CALIBRATE")
        RegisterNavigationNode(PID_CONFIGURATION, "enabled:CONNECTED")
        ' Configuration child nodes named with the ".inline" ending get the INLINE rule; every
        ' other child gets the VDS rule.
        For Each Node As TreeNode In ReturnTreeNodeByKey(tvNavigate.Nodes, PID_CONFIGURATION).Nodes
            RegisterNavigationNode(Node.Name, IIf(Node.Name.EndsWith(".inline"), "enabled:CONNECTED*INLINE", "enabled:CONNECTED*VDS"))
        Next
        RegisterNavigationNode(PID_ALARMSTATUS, "enabled:CONNECTED*VDS")
        ' The rules are applied once after registration, so the tree starts in the correct state.
        NavTreePropertyManager.updateTreeNodePropertyStates()
    End Sub

    Private Function ReturnNavMapPageData(ByVal Key As String, ByVal TabControl As TabControl, ByVal PageKeys() As String) As ClassNavMapPageData
        Dim PageData As New ClassNavMapPageData
        Dim Index As Integer
        PageData.Key = Key
        PageData.tabControl = TabControl
        ' An empty key list gives ReDim with -1, which is a zero-length array, not an error.
        ReDim PageData.Pages(PageKeys.Length - 1)
        For Index = 0 To PageKeys.Length - 1
            ' Child entries hold only their key; only the top-level entry carries a tab control.
            PageData.Pages(Index) = New ClassNavMapPageData
            PageData.Pages(Index).Key = PageKeys(Index)
        Next
        Return PageData
    End Function

    Private Sub RegisterNavigationNode(ByVal Key As String, ByVal Rules As String)
        Dim Node As TreeNode = ReturnTreeNodeByKey(tvNavigate.Nodes, Key)
        ' A key with no matching tree node is skipped without an error.
        If Node IsNot Nothing Then NavTreePropertyManager.registerTreeNodeWithProperties(Node, Rules)
    End Sub

    Private Function ReturnActiveConfigPageKey() As String
        ' Looks up the configuration entry in the top-level map, then the sub-page at
        ' tabConfiguration's selected position.
        Return NavMapCtrls.Pages(ReturnNavMapPageIndex(PID_CONFIGURATION)).Pages(tabConfiguration.SelectedIndex).Key
    End Function

    ''' <summary>
    ''' The first showing of a configuration page for a device schedules its reads; the replies come
    ''' back through the command scheduler to the same loader.
    ''' </summary>
    Private Sub LoadConfigurationPage(ByVal SubKey As String)
        ' Nothing loads while the device is not running. The flag is not set in that case, so the
        ' next showing tries again. Once set, the page is not read again until
        ' HandleConfigControlStates(True) clears the flags.
        If Not IsRunningOk() OrElse ReturnFlagState(FlagConfigPageInitialised, SubKey) Then Exit Sub
        SetFlagState(FlagConfigPageInitialised, SubKey, True)
        Select Case SubKey
            Case "GENERAL" : LoadConfigGeneralPage()
            Case "DISPLAY" : LoadConfigDisplayPage()
            Case "MODEM" : LoadConfigModemPage()
            Case "MESSAGES" : LoadConfigMessagesPage()
            Case "SAMPLER" : LoadConfigSamplerPage()
            Case "PULSEOUTPUT" : LoadConfigPulseOutputPage()
            Case "TRANSDUCER" : LoadConfigTransducerPage()
            Case "EMAILSCHEDULE" : LoadConfigModemSchedulePage()
            Case "WAKEUP" : LoadConfigWakeupSchedulerPage()
            Case "DATASTREAMING" : LoadConfigDataStreamingPage()
            Case "REPORTFORMAT" : LoadConfigReportFormatPage()
            ' Inline846 takes precedence; Inline845 is loaded only when no Inline846 exists.
            Case "INLINE" : If Inline846 IsNot Nothing Then LoadConfigInline846() Else If Inline845 IsNot Nothing Then LoadConfigInline845()
        End Select
    End Sub

    Private Sub tabDevice_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabDevice.SelectedIndexChanged, tabConfiguration.SelectedIndexChanged
        ' A change on tabConfiguration builds a key made of the active page key, a dot and the
        ' sub-page key. During DisplayPage's own selection the guard suppresses this.
        If Not boolDisplayingPage Then DisplayPage(ActivePageKey() & IIf(sender Is tabConfiguration, "." & ReturnActiveConfigPageKey(), ""))
    End Sub

    Private Sub tvNavigate_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvNavigate.AfterSelect
        ' A programmatic selection made inside DisplayPage is ignored here.
        If boolDisplayingPage Or e.Node Is Nothing Then Exit Sub
        If IsSiteNode(e.Node) Then
            ' For site nodes the image index decides the action: 6 shows that equipment's info
            ' page, and 9 or 10 load their children on first selection and expand. Any other index
            ' does nothing on selection.
            Select Case e.Node.ImageIndex
                Case 6
                    DisplayEquipment(e.Node.Name)
                    DisplayPage(PID_DEVICE_INFO)
                Case 9, 10
                    If e.Node.Nodes.Count = 0 Then DeviceFileNodeManager.LoadChildNodes(e.Node, 1)
                    e.Node.Expand()
            End Select
        ElseIf e.Node.ForeColor <> SystemColors.GrayText AndAlso ReturnNavMapPageIndex(Split(e.Node.Name, ".")(0)) > -1 Then
            ' The comparison ignores case and skips redisplaying the current page. The key is
            ' upper-cased to match the page keys.
            If StrComp(e.Node.Name, CurrentPageID, CompareMethod.Text) <> 0 Then DisplayPage(e.Node.Name.ToUpper)
        End If
    End Sub

    ''' <summary>
    ''' Site nodes with image index 7 or above open as CSV, except index 10.
    ''' </summary>
    Private Sub tvNavigate_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvNavigate.NodeMouseDoubleClick
        ' Downloaded data files open in their application
        If IsSiteNode(e.Node) AndAlso e.Node.ImageIndex >= 7 AndAlso e.Node.ImageIndex <> 10 Then OpenCSV(ReturnExplorerPathFromTreeNode(e.Node, True))
    End Sub

#End Region

#Region "Connection page"

    Public Sub btnConnect_Click(sender As Object, e As EventArgs) Handles btnConnect.Click
        If ConnectingToDevice Then
            ' Both flags are raised; the connection code is left to stop at its next check of
            ' them.
            boolConnectionCancelled = True
            boolAbortConnection = True
        ElseIf GasMeter Is Nothing Then
            ' A new attempt clears the previous cancel and resets the automatic-operation state
            ' before connecting.
            boolConnectionCancelled = False
            ResetAutoOperationControlVariables()
            ConnectToDevice()
            ' In automatic mode the downloads are scheduled once the device session is up
            If GasMeter IsNot Nothing And ModeAutomaticOperation <> EnumAutoOperationModeConstants.Manual Then AutoOperationControlVariables.ScheduleDownloads = EnumAutoOperationControlStates.ReadyToStart
        Else
            Disconnect()
        End If
        ' The button is refreshed after any of the three branches, since each changes the
        ' connection state.
        UpdateConnectButton()
    End Sub

    Private Sub ConnectionData_TextChanged(sender As Object, e As EventArgs) Handles txtConModemPhone.TextChanged, txtConModemInitString.TextChanged, txtConNetworkHost.TextChanged, txtConNetworkPort.TextChanged, cbConSerial.SelectedIndexChanged, cbConModem.SelectedIndexChanged, tbConType.SelectedIndexChanged
        ' Only the user's edits, not the values loaded into the fields
        If Not boolLoadingConnectionData And CType(sender, Control).Focused Then btnSaveConnectionData.Visible = True
        ' Switching the connection type can change whether Connect is allowed while Zigbee
        ' detection runs.
        If sender Is tbConType Then UpdateConnectButton()
    End Sub

    ''' <summary>
    ''' Only the fields on this page are copied into Config before it is saved; other Config values
    ''' stay as they are.
    ''' </summary>
    Private Sub btnSaveConnectionData_Click(sender As Object, e As EventArgs) Handles btnSaveConnectionData.Click
        ' SaveConfigData writes Config, so the fields the user edited go there first
        Config.SelectedChannel = ReturnSelectedChannel()
        Config.SerialPortName = cbConSerial.Text
        Config.ModemPortName = cbConModem.Text
        Config.ModemDialinNumber = txtConModemPhone.Text
        Config.ModemInitString = txtConModemInitString.Text
        Config.NetworkHost = txtConNetworkHost.Text
        Config.NetworkPort = txtConNetworkPort.Text
        SaveConfigData()
    End Sub

    Private Sub cbConZigbee_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbConZigbee.SelectedIndexChanged
        ' Choosing the detect entry in the Zigbee list starts a fresh port detection.
        If cbConZigbee.Text = STR_DETECT_ZIGBEE_DONGLES Then ZigbeePortDetector.Refresh(True)
    End Sub

    Private Sub btnAuthenticate_Click(sender As Object, e As EventArgs) Handles btnAuthenticate.Click
        Dim Password As String = ""
        ' The password is assigned only when a device exists and the input dialog was confirmed.
        If GasMeter IsNot Nothing AndAlso frmGetInput.GetInputText(Password, "", "Enter the device password:", "Authenticate", True) Then GasMeter.Password = Password
    End Sub

    Private Sub picZigBeeLinkQuality_Paint(sender As Object, e As PaintEventArgs) Handles picZigBeeLinkQuality.Paint
        ' The paint handler passes this paint's Graphics along with the same box that was
        ' registered at start-up.
        PaintZigBeeLinkQuality(, , , e.Graphics, picZigBeeLinkQuality)
    End Sub

#End Region

#Region "Device info page"

    Private Sub btnRefreshStatus_Click(sender As Object, e As EventArgs) Handles btnRefreshStatus.Click
        ' The refresh is requested with True, unlike the plain per-tick refresh in tmrMain_Tick.
        RefreshAccessState(True)
    End Sub

    Private Sub SiteData_Changed(sender As Object, e As EventArgs) Handles txtSiteClient.TextChanged, txtSiteState.TextChanged, txtSiteCountry.TextChanged, txtSiteCity.TextChanged, txtSiteCode.TextChanged, txtSiteName.TextChanged, txtSiteStreet.TextChanged, txtSiteLatitude.TextChanged, txtSiteLongitude.TextChanged, txtSiteIndexType.TextChanged, txtSiteInlineSerial.TextChanged, txtSiteMeterNumber.TextChanged, txtSiteMeterType.TextChanged, txtSiteMeterPulses.TextChanged, cbSiteTelemetry.SelectedIndexChanged, dateSiteInstall.ValueChanged
        ' Site details the user edits are saved with the device files
        If CType(sender, Control).Focused Then boolSaveDeviceSiteData = True
    End Sub

    Private Sub btnSiteUpdate_Click(sender As Object, e As EventArgs) Handles btnSiteUpdate.Click
        ' The upload routine follows the connected device type; any other type does nothing.
        Select Case GasMeterDeviceType
            Case EnumGasMeterDeviceTypeConstants.VDS3000 : UploadSiteInfoVDS3000()
            Case EnumGasMeterDeviceTypeConstants.Inline846 : UploadSiteInfo846()
            Case EnumGasMeterDeviceTypeConstants.Inline845 : UploadSiteInfo845()
        End Select
    End Sub

#End Region

#Region "Download page"

    Public Sub btnDownProfDownload_Click(sender As Object, e As EventArgs) Handles btnDownProfDownload.Click
        DownloadData(True)
    End Sub

    Public Sub btnDownLogDownload_Click(sender As Object, e As EventArgs) Handles btnDownLogDownload.Click
        DownloadData(False)
    End Sub

    Private Sub btnDownAllDownload_Click(sender As Object, e As EventArgs) Handles btnDownAllDownload.Click
        ' And does not short-circuit, so both downloads always run, even if the first saves
        ' nothing. The alarms are cleared only when both return True, the box is ticked and the
        ' device is a VDS.
        If DownloadData(True) And DownloadData(False) And chkDownAlarmsClearAll.Checked And VDSDevice IsNot Nothing Then
            If Not VDSDevice.ClearAlarms() Then AppMsgBox("Failed to clear the alarms", MsgBoxStyle.Exclamation, "")
        End If
    End Sub

    Private Sub btnDisconnectDownload_Click(sender As Object, e As EventArgs) Handles btnDisconnectDownload.Click
        ' Runs the Download all handler, then disconnects whether or not anything was saved.
        btnDownAllDownload.PerformClick()
        If GasMeter IsNot Nothing Then Disconnect()
    End Sub

    ''' <summary>
    ''' Downloads the profile data or the event log since the date chosen on the page into the
    ''' device's Profile or EventLog folder, shows the result and, in automatic mode, reports it to
    ''' the automatic operations. Returns True when data was saved.
    ''' </summary>
    Private Function DownloadData(ByVal IsProfile As Boolean) As Boolean
        Dim RawData As String = ""
        Dim Lines() As String = {}
        Dim ErrorMessage As String = ""
        ' Stays -1, and so counts as a failure, when no device object matches below.
        Dim Result As Integer = -1
        ' Only the date part of the chosen "since" value is used.
        Dim Since As Date = IIf(IsProfile, dateDownProfSince.Value.Date, dateDownLogSince.Value.Date)
        Dim Description As String = IIf(IsProfile, DESC_PROFILE, DESC_EVENT)
        Dim PathSaved As String = ""
        Dim Operation As AutoOperationConstants

        ' With no running device, nothing is shown, reported or saved.
        If Not IsRunningOk() Then Return False

        ProgressScrollOn("DOWNLOAD")
        DisplayStatus("Downloading " & Description & "...")
        ' Device objects are tried in a fixed order, VDS then Inline846 then Inline845, and only
        ' the first that exists is used.
        If VDSDevice IsNot Nothing And IsProfile Then
            Result = VDSDevice.GetProfileData(RawData, Since)
        ElseIf VDSDevice IsNot Nothing Then
            Result = VDSDevice.GetEventLog(RawData, Since)
        ElseIf Inline846 IsNot Nothing And IsProfile Then
            ' This call returns lines, which are joined with CRLF so that RawData has the same
            ' shape as the other download calls produce.
            Result = Inline846.GetDownloadData(CInline846.DownloadDataType.profileData, Since, Lines, ErrorMessage)
            RawData = Join(Lines, vbCrLf)
        ElseIf Inline846 IsNot Nothing Then
            Result = Inline846.GetEventLog(RawData, Since)
        ElseIf Inline845 IsNot Nothing And IsProfile Then
            Result = Inline845.GetProfileData(RawData, Since)
        ElseIf Inline845 IsNot Nothing Then
            Result = Inline845.GetEventLog(RawData, Since)
        End If
        ProgressScrollOff("DOWNLOAD")
        DisplayStatus()

        ' Data is saved on success (1) and also on interruption (-15), so partial data is kept. No
        ' other result saves anything, whatever it returned.
        If (Result = 1 Or Result = -15) And RawData <> "" Then
            SetupDeviceDirectory()
            If IsProfile Then
                ' The profile is combined to the report interval and written through the chosen
                ' template: the command line's, else the device's, else its device type's ("0" or
                ' none keeps the device's own format)
                Dim CombinationData As New StructIntervalCombinationData
                Dim TemplateData As New StructReportTemplateData
                Dim PathTemplate As String = FilenameTemplateOverride
                ' Carriage returns are removed before splitting on line feeds. When the
                ' combination fails, the raw data is kept unchanged.
                GasMeter.GetProfileIntervalCombinationData(CombinationData)
                If CombineProfileIntervalsX(Split(Replace(RawData, vbCr, ""), vbLf), ReturnProfileIntervalForReport(), CombinationData, Lines) Then RawData = Join(Lines, vbCrLf)
                If PathTemplate = "" Then PathTemplate = Config.PathTemplateReportProfile
                If PathTemplate = "" Then PathTemplate = CTextRecord.LookUpValue(DeviceTypeRecords, "ID", CInt(GasMeterDeviceType).ToString(), FN_PATH_TEMPLATE_PROFILE)
                ' "0" means no template. A name without an extension gets EXT_TEMPLATE added and
                ' is resolved against PathTemplates. If the template fails to load, the data is
                ' saved without it.
                If PathTemplate <> "" And PathTemplate <> "0" AndAlso LoadReportTemplateData(ReturnPathAbsolute(PathTemplates, PathTemplate & IIf(IO.Path.HasExtension(PathTemplate), "", EXT_TEMPLATE)), TemplateData) Then
                    TemplateData.SubstituteValues = ReturnReportSubstitutionValues()
                    ' RawData is passed as both the source and the destination, so the report text
                    ' replaces the data.
                    GetReportText(RawData, RawData, TemplateData)
                End If
            End If
            ' The file name is the serial number followed by a timestamp, in the profile or
            ' event-log folder with the matching extension.
            PathSaved = IIf(IsProfile, Config.ProfilePath, Config.EventLogPath) & "\" & VDSSettings.Device.SerialNo & "_" & Format(Now, "yyyyMMdd_HHmmss") & IIf(IsProfile, EXT_PROFILE, EXT_EVENTLOG)
            If SaveToDisk(PathSaved, RawData, PathSaved) Then
                ' Only a successful save updates the last-download path and date, saves Config and
                ' reloads the sites list.
                pathLastDownloadData = PathSaved
                If IsProfile Then Config.LastDownloadDateProfile = Now Else Config.LastDownloadDateEvent = Now
                SaveConfigData()
                LoadSitesList()
            Else
                ' A failed save turns any result into a failure for the message and the report
                ' below.
                Result = -1
            End If
        End If

        ' Result codes map to operations: 1 is completed, or no data when RawData is empty; -3 is
        ' a CRC error; -10 is no data; -15 is interrupted; -30 needs a password; anything else
        ' failed.
        Select Case Result
            Case 1
                Operation = IIf(RawData = "", AutoOperationConstants.DOWNLOAD_NO_DATA, AutoOperationConstants.DOWNLOAD_COMPLETED)
            Case -3
                Operation = AutoOperationConstants.DOWNLOAD_COMPLETED_WITH_CRC_ERROR
            Case -10
                Operation = AutoOperationConstants.DOWNLOAD_NO_DATA
            Case -15
                Operation = AutoOperationConstants.DOWNLOAD_INTERRUPTED
            Case -30
                Operation = AutoOperationConstants.DOWNLOAD_REQUIRES_PASSWORD
            Case Else
                Operation = AutoOperationConstants.DOWNLOAD_FAILED
        End Select

        ' Only completed and interrupted pass the saved path to the label, so only those can be
        ' opened by double-clicking it.
        Select Case Operation
            Case AutoOperationConstants.DOWNLOAD_COMPLETED : SetDownloadResultMessage("Downloaded " & Description & " to", Result, PathSaved, False)
            Case AutoOperationConstants.DOWNLOAD_INTERRUPTED : SetDownloadResultMessage("Download interrupted, " & Description & " saved to", Result, PathSaved, True)
            Case AutoOperationConstants.DOWNLOAD_NO_DATA : SetDownloadResultMessage("No new " & Description, Result, "", False)
            Case AutoOperationConstants.DOWNLOAD_REQUIRES_PASSWORD : SetDownloadResultMessage("A password is required to download " & Description, Result, "", True)
            Case AutoOperationConstants.DOWNLOAD_COMPLETED_WITH_CRC_ERROR : SetDownloadResultMessage("CRC error downloading " & Description, Result, "", True)
            Case Else : SetDownloadResultMessage(JoinText("Failed to download " & Description, ErrorMessage, ". "), Result, "", True)
        End Select

        ' Manual mode shows the result but does not report it as an automatic operation.
        If ModeAutomaticOperation <> EnumAutoOperationModeConstants.Manual Then AutoExecuteOperation(Operation, PathSaved)
        ' PathSaved is non-empty only when the data reached the save step.
        Return PathSaved <> ""
    End Function

    Private Sub btnDownProfClearAll_Click(sender As Object, e As EventArgs) Handles btnDownProfClearAll.Click
        ' A confirmation is asked only for a VDS. For other devices the click does nothing.
        If VDSDevice IsNot Nothing AndAlso AppMsgBox("Clear all profile data stored on the device?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
            If Not VDSDevice.ClearProfiles() Then AppMsgBox("Failed to clear the profile data", MsgBoxStyle.Exclamation, "")
        End If
    End Sub

    Private Sub btnDownLogClearAll_Click(sender As Object, e As EventArgs) Handles btnDownLogClearAll.Click
        If VDSDevice IsNot Nothing AndAlso AppMsgBox("Clear the event log stored on the device?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
            If Not VDSDevice.ClearEventLog() Then AppMsgBox("Failed to clear the event log", MsgBoxStyle.Exclamation, "")
        End If
    End Sub

    Private Sub cbProfileInterval_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbProfileInterval.SelectedIndexChanged
        ' Only the user's own change of interval redraws the page, not changes made in code.
        If cbProfileInterval.Focused Then DisplayDownloadPage(True)
    End Sub

    Private Sub txtDowDays_TextChanged(sender As Object, e As EventArgs) Handles txtDowProfDays.TextChanged, txtDowLogDays.TextChanged
        ' A number of days (today counts as one) sets the matching "since" date
        If Val(CType(sender, TextBox).Text) > 0 Then
            If sender Is txtDowProfDays Then dateDownProfSince.Value = Today.AddDays(1 - Val(txtDowProfDays.Text))
            If sender Is txtDowLogDays Then dateDownLogSince.Value = Today.AddDays(1 - Val(txtDowLogDays.Text))
        End If
    End Sub

    Private Sub DownloadOptions_Changed(sender As Object, e As EventArgs) Handles dateDownProfSince.ValueChanged, dateDownLogSince.ValueChanged, chkDownAlarmsClearAll.CheckedChanged
        RefreshDownloadAllLabelMessage()
    End Sub

    Private Sub tabDownloadContext_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabDownloadContext.SelectedIndexChanged
        ' Only a tab change the user makes is stored as a preference.
        If tabDownloadContext.Focused Then ManageDownloadContextPreference(tabDownloadContext.SelectedIndex)
    End Sub

    Private Sub lbDownloadResult_DoubleClick(sender As Object, e As EventArgs) Handles lbDownloadResult.DoubleClick
        ' An empty Tag means no file was saved, so a double-click does nothing.
        If CStr(lbDownloadResult.Tag) <> "" Then OpenCSV(CStr(lbDownloadResult.Tag))
    End Sub

#End Region

#Region "Alarms and alarm status pages"

    Private Sub lvAlarms_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvAlarms.SelectedIndexChanged
        HandleEditAlarms()
    End Sub

    Private Sub btnAlarmsUpdate_Click(sender As Object, e As EventArgs) Handles btnAlarmsUpdate.Click
        HandleEditAlarmsUpdate()
    End Sub

    Private Sub btnAlarmsReset_Click(sender As Object, e As EventArgs) Handles btnAlarmsReset.Click
        If VDSDevice Is Nothing Then Exit Sub
        If Not VDSDevice.ClearAlarms() Then AppMsgBox("Failed to reset the alarms", MsgBoxStyle.Exclamation, "")
        ' The alarm states are reloaded whether or not the reset succeeded.
        VDSDevice.LoadAlarmsInfo("REFRESH_STATES")
    End Sub

#End Region

#Region "Calibration page"

    ''' <summary>
    ''' Selecting fires for changes made in code too, so a page change goes through only while
    ''' CalibFlag is True.
    ''' </summary>
    Private Sub tabCalibration_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles tabCalibration.Selecting
        ' The wizard moves between its pages itself
        e.Cancel = Not CalibFlag
    End Sub

    Private Sub btnCalStartFull_Click(sender As Object, e As EventArgs) Handles btnCalStartFull.Click
        ' The recovery path is set and the tab control enabled only when the calibration form
        ' set-up succeeds; then the first step runs.
        If InitCalibrationForm() Then
            PathCalRecovery = ReturnPathCalibrationRecovery()
            tabCalibration.Enabled = True
            HandleCalibNext()
        End If
    End Sub

    Private Sub btnCalStartQuick_Click(sender As Object, e As EventArgs) Handles btnCalStartQuick.Click, miTwoPointCalib.Click
        frmTwoPointCalib.ShowDialog(Me)
    End Sub

    Private Sub btnCalNext_Click(sender As Object, e As EventArgs) Handles btnCalNext.Click
        HandleCalibNext()
    End Sub

    Private Sub btnCalBack_Click(sender As Object, e As EventArgs) Handles btnCalBack.Click
        HandleCalibBack()
    End Sub

    Private Sub btnCalSkip_Click(sender As Object, e As EventArgs) Handles btnCalSkip.Click
        HandleCalibSkip()
    End Sub

    Private Sub btnCalArrReadings_Click(sender As Object, e As EventArgs) Handles btnCalArrReadings.Click
        UpdateArrivalReadings()
    End Sub

    Private Sub btnCalArrPresaved_Click(sender As Object, e As EventArgs) Handles btnCalArrPresaved.Click
        LoadPresavedArrivalReadings()
    End Sub

    Private Sub btnCalDepReadings_Click(sender As Object, e As EventArgs) Handles btnCalDepReadings.Click
        UpdateDepartureReadings()
    End Sub

    Private Sub btnCalArrUpdate_Click(sender As Object, e As EventArgs) Handles btnCalArrUpdate.Click
        PerformArrivalVolTest(txtCalArrRefTemp.Text, txtCalArrRefPress.Text)
    End Sub

    Private Sub btnCalArrCalc_Click(sender As Object, e As EventArgs) Handles btnCalArrCalc.Click
        CalculateVolTest(True)
    End Sub

    Private Sub btnCalDepUpdate_Click(sender As Object, e As EventArgs) Handles btnCalDepUpdate.Click
        PerformDepartureVolTest(txtCalDepRefTemp.Text, txtCalDepRefPress.Text)
    End Sub

    Private Sub btnCalDepCalc_Click(sender As Object, e As EventArgs) Handles btnCalDepCalc.Click
        CalculateVolTest(False)
    End Sub

    Private Sub btnCalPrePressOk_Click(sender As Object, e As EventArgs) Handles btnCalPrePressOk.Click
        PerformPressureTest(txtCalPrePressValue.Text)
    End Sub

    Private Sub btnCalPrePressRepeatLast_Click(sender As Object, e As EventArgs) Handles btnCalPrePressRepeatLast.Click
        PerformPressureTest(txtCalPrePressValue.Text, True)
    End Sub

    Private Sub btnCalRepeatPressureTest_Click(sender As Object, e As EventArgs) Handles btnCalRepeatPressureTest.Click
        RepeatPressureTest()
    End Sub

    Private Sub btnChooseTestPoints_Click(sender As Object, e As EventArgs) Handles btnChooseTestPoints.Click
        PerformPressureTest("-9999")
    End Sub

    Private Sub btnCalPressP1_Click(sender As Object, e As EventArgs) Handles btnCalPressP1.Click
        PerformPressureCalib(txtCalPressP1.Text, True)
    End Sub

    Private Sub btnCalPressP2_Click(sender As Object, e As EventArgs) Handles btnCalPressP2.Click
        PerformPressureCalib(txtCalPressP2.Text, False)
    End Sub

    Private Sub btnCalPressRepeat_Click(sender As Object, e As EventArgs) Handles btnCalPressRepeat.Click
        ' The pressure calibration is marked as not done before the repeat call, so it runs again
        ' from the start.
        Calibration.Data.Calibration.PressureCalib.IsConducted = False
        PerformPressureCalib("-9999", True)
    End Sub

    Private Sub btnCalTempP1_Click(sender As Object, e As EventArgs) Handles btnCalTempP1.Click
        PerformTemperatureCalib(txtCalTempP1.Text, True)
    End Sub

    Private Sub btnCalTempP2_Click(sender As Object, e As EventArgs) Handles btnCalTempP2.Click
        PerformTemperatureCalib(txtCalTempP2.Text, False)
    End Sub

    Private Sub btnCalTempTest_Click(sender As Object, e As EventArgs) Handles btnCalTempTest.Click
        PerformTemperatureCalib(txtCalTempRef.Text, True, True)
    End Sub

    Private Sub btnCalTempRepeat_Click(sender As Object, e As EventArgs) Handles btnCalTempRepeat.Click, btnCancelCalibTemperature.Click
        Dim ErrorMessage As String = ""
        ' Cancelling also ends the gas temperature calibration on the device before the local
        ' state is reset. Any error text returned is not shown.
        If sender Is btnCancelCalibTemperature AndAlso IsRunningOk() Then GasMeter.CalibrationEnd(CVDS3000.VDSCalibTypes.GAS_TEMPERATURE, ErrorMessage)
        Calibration.Data.Calibration.TemperatureCalib.IsConducted = False
        PerformTemperatureCalib("-9999", True)
    End Sub

    Private Sub btnCalCaseP1_Click(sender As Object, e As EventArgs) Handles btnCalCaseP1.Click
        PerformCaseTemperatureCalib(txtCalCaseP1.Text, True)
    End Sub

    Private Sub btnCalCaseP2_Click(sender As Object, e As EventArgs) Handles btnCalCaseP2.Click
        PerformCaseTemperatureCalib(txtCalCaseP2.Text, False)
    End Sub

    Private Sub btnCalCaseRepeat_Click(sender As Object, e As EventArgs) Handles btnCalCaseRepeat.Click
        Calibration.Data.Calibration.CaseTemperatureCalib.IsConducted = False
        PerformCaseTemperatureCalib("-9999", True)
    End Sub

    Private Sub btnCalAuxP1_Click(sender As Object, e As EventArgs) Handles btnCalAuxP1.Click
        PerformAuxPressureCalib(txtCalAuxP1.Text, True)
    End Sub

    Private Sub btnCalAuxP2_Click(sender As Object, e As EventArgs) Handles btnCalAuxP2.Click
        PerformAuxPressureCalib(txtCalAuxP2.Text, False)
    End Sub

    Private Sub btnCalAuxRepeat_Click(sender As Object, e As EventArgs) Handles btnCalAuxRepeat.Click
        Calibration.Data.Calibration.AuxPressureCalib.IsConducted = False
        PerformAuxPressureCalib("-9999", True)
    End Sub

#End Region

#Region "Configuration pages"

    Private Sub btnConfGenUpdate_Click(sender As Object, e As EventArgs) Handles btnConfGenUpdate.Click
        SaveConfigGeneralPage()
    End Sub

    Private Sub lvInlineConfig_DoubleClick(sender As Object, e As EventArgs) Handles lvInlineConfig.DoubleClick
        If lvInlineConfig.SelectedItems.Count = 0 Then Exit Sub
        ' Inline846 takes precedence for editing the selected row; with no selection the
        ' double-click does nothing.
        If Inline846 IsNot Nothing Then EditConfigInline846(lvInlineConfig.SelectedItems(0)) Else If Inline845 IsNot Nothing Then EditConfigInline845(lvInlineConfig.SelectedItems(0))
    End Sub

    Private Sub btnDevReboot_Click(sender As Object, e As EventArgs) Handles btnDevReboot.Click
        If VDSDevice IsNot Nothing AndAlso AppMsgBox("Reboot the device?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
            ' A successful reboot is followed by a disconnect; a failure leaves the connection as
            ' it is and shows a message.
            If VDSDevice.RebootDevice() Then Disconnect() Else AppMsgBox("Failed to reboot the device", MsgBoxStyle.Exclamation, "")
        End If
    End Sub

    Private Sub btnConfGenSyncTime_Click(sender As Object, e As EventArgs) Handles btnConfGenSyncTime.Click, miSyncDeviceTime.Click
        frmSyncDeviceTime.SyncDeviceTime(1, True)
    End Sub

    Private Sub btnEnableSerialChange_Click(sender As Object, e As EventArgs) Handles btnEnableSerialChange.Click
        ' The Tag marker records that the serial field was unlocked through this button.
        txtConfGenSerial.Enabled = True
        txtConfGenSerial.Tag = "SERIAL_CHANGE_ENABLED"
    End Sub

    Private Sub cbConfGenModBusEn_CheckedChanged(sender As Object, e As EventArgs) Handles cbConfGenModBusEn.CheckedChanged
        ' The ModBus fields are usable only when the check box is both enabled and ticked.
        ddModbusProtocol.Enabled = cbConfGenModBusEn.Enabled And cbConfGenModBusEn.Checked
        txtConfGenModBusId.Enabled = ddModbusProtocol.Enabled
        Label172.Enabled = ddModbusProtocol.Enabled
    End Sub

    Private Sub timeConfGenDevice_ValueChanged(sender As Object, e As EventArgs) Handles timeConfGenDeviceDate.ValueChanged, timeConfGenDeviceTime.ValueChanged
        ' Changes made by the timer or by PopulateProposedDeviceTimeControls stop here.
        If boolSettingDeviceTimeControls Then Exit Sub
        ' Edited by the user: the timer stops following the device time until the page is saved
        timeConfGenDeviceDate.Tag = True
        timeConfGenDeviceTime.Tag = True
        ' The values the user picked are kept for PopulateProposedDeviceTimeControls to restore.
        ProposedDeviceDate = timeConfGenDeviceDate.Value
        ProposedDeviceTime = timeConfGenDeviceTime.Value
    End Sub

    Private Sub btnConfAccUpdate_Click(sender As Object, e As EventArgs) Handles btnConfAccUpdate.Click
        SaveConfigAccessControlPage()
    End Sub

    ''' <summary>
    ''' The chosen user's rights and password are read from the device into the page, in the order
    ''' SaveConfigAccessControlPage writes them back (the box's index 1-4 is the user type).
    ''' </summary>
    Private Sub cbConfAccUsers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbConfAccUsers.SelectedIndexChanged
        Dim UserData As New CVDS3000.VDSUser
        Dim Index As Integer = 0
        ' Index 0 is not a user type, so it loads nothing. Nothing loads without a running VDS
        ' either.
        If cbConfAccUsers.SelectedIndex < 1 OrElse Not IsRunningOk() OrElse VDSDevice Is Nothing Then Exit Sub
        UserData.UserType = CType(cbConfAccUsers.SelectedIndex, CVDS3000.VDSUserTypes)
        ' A result below 1 leaves the page as it was, and the update button stays as it was.
        If VDSDevice.GetUserPermissions(UserData, True) < 1 Then Exit Sub
        With UserData
            ' The nine permissions are written to the check list in this order, so the list's
            ' items must be in the same order.
            For Each Granted As Boolean In New Boolean() {.CanRead, .CanClearLog, .CanClearAlarms, .CanClearProfile, .CanConfigAlarms, .CanCalibrate, .CanConfigDate, .CanAccessFiles, .CanReloadApps}
                clbConfAccPermissions.SetItemChecked(Index, Granted)
                Index += 1
            Next
            txtConfAccPass1.Text = .Password
            txtConfAccPass2.Text = .Password
            ' A copy of the password as read is kept in Tag alongside the two entry boxes.
            txtConfAccPass1.Tag = .Password
        End With
        btnConfAccUpdate.Enabled = True
    End Sub

    Private Sub btnConfUpdateDisplay_Click(sender As Object, e As EventArgs) Handles btnConfUpdateDisplay.Click
        SaveConfigDisplayPage()
    End Sub

    Private Sub btnConfDisplayModesUpDown_Click(sender As Object, e As EventArgs) Handles btnConfDisplayModesUp.Click, btnConfDisplayModesDown.Click
        Dim Index As Integer = lbConfDisplayModes.SelectedIndex
        ' Up moves the entry one place toward the top and Down one place toward the bottom. For
        ' example, index 2 with Up gives 1.
        Dim NewIndex As Integer = Index + IIf(sender Is btnConfDisplayModesUp, -1, 1)
        Dim Item As Object
        ' No selection, or a move past either end, does nothing.
        If Index < 0 Or NewIndex < 0 Or NewIndex >= lbConfDisplayModes.Items.Count Then Exit Sub
        Item = lbConfDisplayModes.Items(Index)
        lbConfDisplayModes.Items.RemoveAt(Index)
        lbConfDisplayModes.Items.Insert(NewIndex, Item)
        lbConfDisplayModes.SelectedIndex = NewIndex
        ' The order SaveConfigDisplayPage writes follows the list
        Item = settings_display_sortorder(Index)
        settings_display_sortorder(Index) = settings_display_sortorder(NewIndex)
        settings_display_sortorder(NewIndex) = Item
    End Sub

    Private Sub sbConfDisplayExtentedTimeout_ValueChanged(sender As Object, e As EventArgs) Handles sbConfDisplayExtentedTimeout.ValueChanged
        lblConfDisplayExtentedTimeout.Text = sbConfDisplayExtentedTimeout.Value.ToString
    End Sub

    Private Sub btnConfUpdateModem_Click(sender As Object, e As EventArgs) Handles btnConfUpdateModem.Click
        SaveConfigModemPage()
    End Sub

    Private Sub btnModemTestEmailSMS_Click(sender As Object, e As EventArgs) Handles btnModemTestEmailSMS.Click, miTestEmailSMS.Click
        frmTestEmailSMS.GetTestResults(txtConfModSMSList.Text, txtConfModEmailListAlarms.Text, lbTestResultSMS, lbTestResultEmail)
    End Sub

    Private Sub btnConfMsgUpdate_Click(sender As Object, e As EventArgs) Handles btnConfMsgUpdate.Click
        SaveConfigMessagesPage()
    End Sub

    Private Sub btnConfUpdateSampler_Click(sender As Object, e As EventArgs) Handles btnConfUpdateSampler.Click
        SaveConfigSamplerPage()
    End Sub

    Private Sub btnConfUpdatePulseOutput_Click(sender As Object, e As EventArgs) Handles btnConfUpdatePulseOutput.Click
        SaveConfigPulseOutputPage()
    End Sub

    Private Sub cbConfSamp_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbConfSampFixedPCF.SelectedIndexChanged, cbConfSampFPV.SelectedIndexChanged
        UpdateSamplerPageEnabledStates()
    End Sub

    Private Sub btnConfTransUpdate_Click(sender As Object, e As EventArgs) Handles btnConfTransUpdate.Click
        SaveConfigTransducerPage()
    End Sub

    Private Sub btnConfTransCoefUpdate_Click(sender As Object, e As EventArgs) Handles btnConfTransCoefUpdate.Click
        ' The boolean sent with the coefficients is True only for the first transducer type.
        SaveConfigTransducerCoeff(cbConfTransType.SelectedIndex = 0)
    End Sub

    Private Sub cbConfTransType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbConfTransType.SelectedIndexChanged
        ' Coefficients are read from the device only for a real selection while the device is
        ' running.
        If cbConfTransType.SelectedIndex > -1 And IsRunningOk() Then LoadConfigTransducerCoeff(cbConfTransType.SelectedIndex = 0)
    End Sub

    Private Sub btnConfTransCoefLoad_Click(sender As Object, e As EventArgs) Handles btnConfTransCoefLoad.Click
        Dim PathFile As String = ""
        If GetFileForLoading(PathFile, "", "Load transducer coefficients") Then LoadPressureSensorCoeffIntoControls(PathFile)
    End Sub

    Private Sub btnConfTransCoefSave_Click(sender As Object, e As EventArgs) Handles btnConfTransCoefSave.Click
        Dim PathFile As String = ""
        If GetFileForSaving(PathFile, "", "Save transducer coefficients") Then SavePressureSensorCoeffRaw(PathFile)
    End Sub

    Private Sub btnConfMSchUpdate_Click(sender As Object, e As EventArgs) Handles btnConfMSchUpdate.Click
        SaveConfigModemSchedulePage()
    End Sub

    Private Sub btnToggleAllWeekDays_Click(sender As Object, e As EventArgs) Handles btnToggleAllWeekDays.Click
        Dim Index As Integer
        ' If any day is unticked, all are ticked; if all are ticked, all are cleared. For example,
        ' 5 of 7 ticked gives all 7 ticked.
        Dim NewState As Boolean = cblConfMSchW1.CheckedItems.Count < cblConfMSchW1.Items.Count
        For Index = 0 To cblConfMSchW1.Items.Count - 1
            cblConfMSchW1.SetItemChecked(Index, NewState)
        Next
    End Sub

    Private Sub btnStreamSave_Click(sender As Object, e As EventArgs) Handles btnStreamSave.Click
        SaveConfigDataStreamingPage()
    End Sub

    Private Sub btnConfReportSave_Click(sender As Object, e As EventArgs) Handles btnConfReportSave.Click
        SaveConfigReportFormatPage()
    End Sub

    Private Sub txtKeyDates_Validated(sender As Object, e As EventArgs) Handles txtKeyDates.Validated
        ' The text is normalised by ValidateKeyDates before it is stored. boolSaveSettings marks
        ' the settings for saving.
        txtKeyDates.Text = ValidateKeyDates(txtKeyDates.Text)
        SettingsModesTextRecord.SetValue(FN_KEY_DATES, txtKeyDates.Text, "")
        boolSaveSettings = True
    End Sub

#End Region

#Region "Scheduler summary"

    Private Sub lvScheduledTasks_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvScheduledTasks.SelectedIndexChanged
        HandleScheduledTaskSelectionChange(False)
    End Sub

    Private Sub btnManageDevices_Click(sender As Object, e As EventArgs) Handles btnManageDevices.Click, miDevicesSummary.Click
        frmDevicesSummary.ShowDialog(Me)
    End Sub

    Private Sub btnManageScheduler_Click(sender As Object, e As EventArgs) Handles btnManageScheduler.Click, miSchedule.Click
        frmSchedule.ShowDialog(Me)
    End Sub

#End Region

#Region "Menu"

    Private Sub miAdvanced_Click(sender As Object, e As EventArgs) Handles miAdvanced.Click
        ' Shown without blocking, as the default instance, so a second click reuses the same
        ' window.
        frmAdvanced.Show()
    End Sub

    Private Sub miTools_DropDownOpening(sender As Object, e As EventArgs) Handles miTools.DropDownOpening
        ' The menu items follow the state of their matching buttons each time the menu opens.
        miDevicesSummary.Enabled = btnManageDevices.Enabled
        miSchedule.Enabled = btnManageScheduler.Enabled
        miTuneInline845.Enabled = Inline845 IsNot Nothing
    End Sub

    Private Sub miTestModem_Click(sender As Object, e As EventArgs) Handles miTestModem.Click
        Dim PortNames() As String = IO.Ports.SerialPort.GetPortNames

        ' The sort is by text, so "COM10" comes before "COM2". Both combos get the same sorted
        ' list.
        Array.Sort(PortNames)
        For Each Modems As ComboBox In {frmTestModem.cbSrcModems, frmTestModem.cbDestModems}
            Modems.Items.Clear()
            Modems.Items.AddRange(PortNames)
        Next
        frmTestModem.ShowDialog(Me)
    End Sub

    Private Sub miImportExportConfig_Click(sender As Object, e As EventArgs) Handles miImportExportConfig.Click
        Dim Choice As Integer = 0
        ' The form backs up, or (export_config_mode) restores, the device settings
        If Not AppListBox("Back up the device settings to a file, or restore them from one:", "Back up...|Restore...", Choice, "Device settings") Then Exit Sub
        ' export_config_mode is True only when Choice is 1.
        export_config_mode = (Choice = 1)
        frmImportExportConfg.ShowDialog(Me)
        ' Shown runs only on a form's first showing, so each operation gets a new form.
        frmImportExportConfg.Dispose()
    End Sub

    Private Sub miTemplateReportManager_Click(sender As Object, e As EventArgs) Handles miTemplateReportManager.Click
        frmTemplateReportManager.ShowDialog(Me)
    End Sub

    Private Sub miTuneInline845_Click(sender As Object, e As EventArgs) Handles miTuneInline845.Click
        frmTuneInline845.Show()
    End Sub

    Private Sub miLog_Click(sender As Object, e As EventArgs) Handles miLog.Click
        frmLog.Show()
    End Sub

    Private Sub miExit_Click(sender As Object, e As EventArgs) Handles miExit.Click
        ' Close raises FormClosing, which stops the timers and runs the shutdown preparation.
        Me.Close()
    End Sub

#End Region

End Class
