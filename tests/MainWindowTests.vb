' The main window's own jobs: the start behind the check, the connection, the navigation tree and
' its rules, the Tools menu entries that nothing else opens, the connection settings of a device,
' the scheduler summary and what the main timers drive.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class MainWindowTests

    ''' <summary>
    ''' Each step undoes a shared setting that some test below changes (the 84X flag and expected
    ''' device type in the 845 test, the automatic mode and exit code in the time-out test), so the
    ''' order the tests run in does not matter.
    ''' </summary>
    <TearDown>
    Public Sub TearDown()
        CloseWindows()
        AuthenticatedFeatures.Support84X = False
        Config.ExpectedDeviceType = ""
        SetModeAutomaticOperation(EnumAutoOperationModeConstants.Manual)
        Environment.ExitCode = 0
    End Sub

    <Test>
    Public Sub StartsBehindTheCheckOnTheConnectionPage()
        ' A new data folder starts the window with no sites or device from an earlier test, yet
        ' the root node for site files is still present.
        Dim main As frmMain = StartMainWindow(NewDataFolder())
        Assert.AreEqual("Connect", main.btnConnect.Text)
        Assert.AreEqual("Site files", main.tvNavigate.Nodes(KEY_NAV_SITES).Text)
    End Sub

    <Test>
    Public Sub ConnectsOverTheNetworkToTheVds3000StandIn()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = StartMainWindow(NewDataFolder())
            ' Index 3 of the connection-type tabs is the one whose host and port boxes are filled
            ' next; the settings test below expects COMCHN:4 in config.dat to select this same
            ' index.
            main.tbConType.SelectedIndex = 3
            main.txtConNetworkHost.Text = "127.0.0.1"
            ' The StandInMeter listens on its own port, so the port is read from it rather than
            ' fixed.
            main.txtConNetworkPort.Text = meter.Port.ToString()
            main.btnConnect.PerformClick()
            ' AndAlso short-circuits, so IsConnected is read only once GasMeter is set; the wait
            ' is capped at 90.
            Assert.IsTrue(WaitFor(Function() GasMeter IsNot Nothing AndAlso GasMeter.IsConnected, 90), ConnectionFailMessage)
            ' Only the change away from Connect is checked, not the new caption.
            Assert.AreNotEqual("Connect", main.btnConnect.Text)
        End Using
    End Sub

    <Test>
    Public Sub TreeNodeShowsItsPageAndFollowsTheTabs()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)

            ' Selecting a node must switch both the active page and the configuration tab,
            ' compared together as one array.
            main.tvNavigate.SelectedNode = Node(main, "config.display")
            Assert.AreEqual({PID_CONFIGURATION, "Display"}, {ActivePageKey(), main.tabConfiguration.SelectedTab.Text})
            ' The link also runs the other way: changing the tab moves the tree selection, and tab
            ' 3 maps to config.modem.
            main.tabConfiguration.SelectedIndex = 3
            Assert.AreEqual("config.modem", main.tvNavigate.SelectedNode.Name)
            ' The tab index comes from ReturnNavMapPageIndex, so the test uses the same page map
            ' as the window.
            main.tabDevice.SelectedIndex = ReturnNavMapPageIndex(PID_DOWNLOAD)
            Assert.AreEqual("download", main.tvNavigate.SelectedNode.Name)
            ' A greyed node (the Inline page, with a VDS3000) does not open its page
            main.tvNavigate.SelectedNode = Node(main, "config.inline")
            Assert.AreEqual(PID_DOWNLOAD, ActivePageKey())
        End Using
    End Sub

    <Test>
    Public Sub TreeNodesAreGreyedByTheConnectionState()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = StartMainWindow(NewDataFolder())
            ' The expected arrays below follow this key order: device pages, two configuration
            ' pages, alarms, then help.
            Dim keys() As String = {"deviceinfo", "download", "config.general", "config.inline", "alarmstatus", "help"}
            ' Before any connection, every device-related node is grey and only help is usable.
            Assert.AreEqual({True, True, True, True, True, False}, Greyed(main, keys))

            Connect(meter, main)
            ' The colour change is awaited, for up to 10, on one node before the whole set is
            ' compared.
            Assert.IsTrue(WaitFor(Function() Not Node(main, "deviceinfo").ForeColor.Equals(Drawing.SystemColors.GrayText), 10))
            ' With a VDS3000 connected, every node except config.inline is usable; the Inline page
            ' stays grey for this device type.
            Assert.AreEqual({False, False, False, True, False, False}, Greyed(main, keys))

            ' A second click on the same button disconnects, and the nodes return to the first
            ' pattern.
            main.btnConnect.PerformClick()
            Assert.IsTrue(WaitFor(Function() Node(main, "deviceinfo").ForeColor.Equals(Drawing.SystemColors.GrayText), 10))
            Assert.AreEqual({True, True, True, True, True, False}, Greyed(main, keys))
        End Using
    End Sub

    <Test>
    Public Sub MainTimerEnablesTheDeviceButtonsWhileConnected()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            ' The last button, btnManageDevices, is expected to behave the opposite way to the
            ' other four.
            Dim buttons() As Control = {main.btnDownProfDownload, main.btnDownLogDownload, main.btnConfGenUpdate, main.btnCalStartQuick, main.btnManageDevices}
            ' Waiting on the label text gives the window time to refresh the buttons before they
            ' are read.
            Assert.IsTrue(WaitFor(Function() main.lblConnection.Text = "Connected", 10))
            Assert.AreEqual({True, True, True, True, False}, buttons.Select(Function(b) b.Enabled).ToArray())

            main.btnConnect.PerformClick()
            Assert.IsTrue(WaitFor(Function() main.lblConnection.Text = "Disconnected", 10))
            ' Once disconnected, the pattern flips: the four device actions go off and device
            ' management comes on.
            Assert.AreEqual({False, False, False, False, True}, buttons.Select(Function(b) b.Enabled).ToArray())
        End Using
    End Sub

    <Test>
    Public Sub ToolsMenuOpensTheTwoPointCalibrationAndModemTestDialogs()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            Dim shown As New List(Of String)
            ' The watcher is armed before the click because WhenShown polls from a timer, so it
            ' still answers while PerformClick is blocked by the dialog.
            WhenShown(Of frmTwoPointCalib)(Sub(f)
                                               shown.Add(f.Text)
                                               f.Close()
                                           End Sub)
            main.miTwoPointCalib.PerformClick()
            ' This watcher is armed only after the first dialog has closed and its click has
            ' returned, so each watcher meets its own form type.
            WhenShown(Of frmTestModem)(Sub(f)
                                           shown.Add(f.Text)
                                           f.Close()
                                       End Sub)
            main.miTestModem.PerformClick()

            ' The order of the list shows that both dialogs opened, one after the other, with
            ' these titles.
            Assert.AreEqual({"Two Point Calibration", "Modem Communication Program"}, shown.ToArray())
        End Using
    End Sub

    <Test>
    Public Sub TuneInline845EntryIsOfferedOnlyWhileAn845IsConnected()
        Using meter As New StandInMeter("845")
            ' The 845 entry depends on this feature flag; TearDown sets it back to False.
            AuthenticatedFeatures.Support84X = True
            Dim main As frmMain = StartMainWindow(NewDataFolder())
            ' Enabled is read while the Tools menu is dropped down, as a user would see it.
            main.miTools.ShowDropDown()
            Assert.IsFalse(main.miTuneInline845.Enabled)
            main.miTools.HideDropDown()

            ' The expected device type is set before connecting to the 845 meter.
            Config.ExpectedDeviceType = STR_DEVICE_TYPE_845
            Connect(meter, main)
            main.miTools.ShowDropDown()
            Assert.IsTrue(main.miTuneInline845.Enabled)
            main.miTuneInline845.PerformClick()
            ' Pump lets the form opened by the click be shown before OpenForms is searched.
            Pump()
            Assert.IsTrue(Application.OpenForms.OfType(Of frmTuneInline845)().Any(Function(f) f.Visible))
        End Using
    End Sub

    <Test>
    Public Sub ConnectionSettingsSavedForADeviceAreReadBackOnTheNextStart()
        Dim folder As String = NewDataFolder()
        ' The device folder is named SN plus the serial, and holds the .dev record and a
        ' config.dat with the network settings to be read back.
        Dim deviceFolder As String = Path.Combine(folder, "Sites", "SNVC12345")
        Directory.CreateDirectory(deviceFolder)
        File.WriteAllText(Path.Combine(deviceFolder, "VC12345.dev"), Chr(1) & "DEVTYPE:3000" & Chr(1) & "SN:VC12345" & Chr(1))
        File.WriteAllText(Path.Combine(deviceFolder, "config.dat"), Chr(1) & "COMCHN:4" & Chr(1) & "NETHOST:127.0.0.1" & Chr(1) & "NETPORT:5000" & Chr(1))

        Dim main As frmMain = StartMainWindow(folder)
        ' Selecting the device loads its saved connection settings into the connection page.
        SelectDevice(main)
        ' COMCHN:4 shows as tab index 3, while host and port come straight from NETHOST and
        ' NETPORT.
        Assert.AreEqual({"3", "127.0.0.1", "5000"}, {main.tbConType.SelectedIndex.ToString(), main.txtConNetworkHost.Text, main.txtConNetworkPort.Text})
        main.tvNavigate.SelectedNode = Node(main, "connect")
        main.txtConNetworkPort.Focus()
        main.txtConNetworkPort.Text = "5001"
        ' The save button must be visible after the port is edited; this is checked before
        ' clicking it.
        Assert.IsTrue(main.btnSaveConnectionData.Visible)
        main.btnSaveConnectionData.PerformClick()
        ' The window is closed and started again on the same folder, which shows the change was
        ' written to disk.
        CloseMainWindow()

        main = StartMainWindow(folder)
        ' A new start shows no port until a device is selected, so the 5001 read next comes from
        ' the device's file.
        Assert.AreEqual("", main.txtConNetworkPort.Text)
        SelectDevice(main)
        Assert.AreEqual({"3", "127.0.0.1", "5001"}, {main.tbConType.SelectedIndex.ToString(), main.txtConNetworkHost.Text, main.txtConNetworkPort.Text})
    End Sub

    <Test>
    Public Sub SchedulerSummaryListsTheScheduledTasks()
        Dim folder As String = NewDataFolder()
        ' Tomorrow at 09:00, so the task lies in the future whatever time the test runs.
        Dim time As Date = Today.AddDays(1).AddHours(9)
        ' Group 1, named Once, carries that date as dd/MM/yyyy and the time 09:00.
        File.WriteAllText(Path.Combine(folder, "ScheduleGroups.dat"), Chr(1) & "ID:1" & Chr(1) & "NAME:Once" & Chr(1) & "DATE:" & Format(time, "dd/MM/yyyy") & Chr(1) & "TIME:09:00" & Chr(1) & "RTYPE:1" & Chr(1))
        ' GID:1 ties serial VC12345 to the group; P:1 is expected to show as P in the list.
        File.WriteAllText(Path.Combine(folder, "ScheduleDevices.dat"), Chr(1) & "SN:VC12345" & Chr(1) & "P:1" & Chr(1) & "E:0" & Chr(1) & "GID:1" & Chr(1))

        Dim main As frmMain = StartMainWindow(folder)
        ' One device in one group gives exactly one row.
        Assert.AreEqual(1, main.lvScheduledTasks.Items.Count)
        Dim task As ListViewItem = main.lvScheduledTasks.Items(0)
        Assert.AreEqual({"VC12345", "P"}, {task.Text, task.SubItems(1).Text})
        ' Only the time is checked in this column, since the date part depends on Today.
        StringAssert.Contains("09:00", task.SubItems(2).Text)
    End Sub

    <Test>
    Public Sub ConnectionTimeOutEndsTheAutomaticRunWithCode2()
        ' Connected within the time: the run goes on
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            SetModeAutomaticOperation(EnumAutoOperationModeConstants.AutoCommandLine)
            ' With the connection already up, a TimeOut of 1 under AutoCommandLine must leave the
            ' window open; Pump(2000) gives the time-out room to fire.
            main.TimeOut = 1
            main.EnableTimeout()
            Pump(2000)
            Assert.IsTrue(main.Visible AndAlso GasMeter IsNot Nothing AndAlso GasMeter.IsConnected)
        End Using
        ' The first window is closed and the mode reset, so the second case starts from Manual
        ' like a normal start.
        CloseMainWindow()
        SetModeAutomaticOperation(EnumAutoOperationModeConstants.Manual)

        ' Not connected within the time: the command-line run ends with code 2
        Dim started As frmMain = StartMainWindow(NewDataFolder())
        SetModeAutomaticOperation(EnumAutoOperationModeConstants.AutoCommandLine)
        started.TimeOut = 1
        started.EnableTimeout()
        ' Closing and hiding both count as the end of the run; exit code 2 marks the time-out.
        Assert.IsTrue(WaitFor(Function() started.IsDisposed OrElse Not started.Visible, 10))
        Assert.AreEqual(2, Environment.ExitCode)
    End Sub

#Region "Helpers"

    Private Shared Function Node(main As frmMain, key As String) As TreeNode
        ' Find searches every level, and Single fails the test if a key is missing or appears
        ' twice.
        Return main.tvNavigate.Nodes.Find(key, True).Single()
    End Function

    Private Shared Function Greyed(main As frmMain, keys() As String) As Boolean()
        ' A node counts as greyed only when its ForeColor equals SystemColors.GrayText; the result
        ' keeps the order of the keys.
        Return keys.Select(Function(key) Node(main, key).ForeColor.Equals(Drawing.SystemColors.GrayText)).ToArray()
    End Function

    ''' <summary>Opens the site folder node, then selects the device VC12345 in it.</summary>
    Private Shared Sub SelectDevice(main As frmMain)
        main.tvNavigate.SelectedNode = Node(main, "SNVC12345")
        main.tvNavigate.SelectedNode = Node(main, "SNVC12345\VC12345")
        ' Pump lets the window finish acting on the selection before the caller reads the
        ' connection boxes.
        Pump()
    End Sub

    ''' <summary>
    ''' Runs the answer on the UI thread once a form of the given type is shown (also while a modal
    ''' dialog of the program waits); it stops watching after 30 s.
    ''' </summary>
    Private Shared Sub WhenShown(Of T As Form)(answer As Action(Of T))
        Dim until As Date = Now.AddSeconds(30)
        ' A Windows Forms timer ticks through the message loop, which keeps running inside a modal
        ' dialog, so forms opened by a blocking PerformClick can still be answered.
        Dim poll As New Timer With {.Interval = 50}
        AddHandler poll.Tick,
            Sub()
                Dim shown As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                ' Polling goes on while no visible form of T is found and the 30 s have not yet
                ' passed.
                If shown Is Nothing And Now < until Then Exit Sub
                ' The timer stops before the answer runs, so the answer fires at most once, even
                ' if it opens further forms of T.
                poll.Stop()
                poll.Dispose()
                ' On time-out with no form found, nothing runs, and the test is left to fail on
                ' its own asserts.
                If shown IsNot Nothing Then answer(shown)
            End Sub
        poll.Start()
    End Sub

#End Region

End Class
