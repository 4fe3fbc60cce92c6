' The VDS3000 jobs of the main window run against the stand-in meter over the Network type: log-in,
' the device info page, every configuration page read from the meter, edited and written back, the
' site info update and the end of a session. What the program wrote is read back from the meter
' through the program's own file read, with its response cache off.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class Vds3000ConfigTests

    ''' <summary>The texts of the message boxes the program showed, each answered with its first button.</summary>
    Private ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Created in SetUp and disposed in TearDown for each test.
    ''' </summary>
    Private MessageBoxAnswerer As Timer

    <SetUp>
    Public Sub SetUp()
        Messages.Clear()
        ' Every 100 ms the open boxes are recorded in Messages and answered, so a modal box shown
        ' during a button click does not block the test; the click returns only after the box is
        ' answered, so Messages can be checked right after it.
        MessageBoxAnswerer = New Timer With {.Interval = 100}
        AddHandler MessageBoxAnswerer.Tick, AddressOf AnswerMessageBoxes
        MessageBoxAnswerer.Start()
    End Sub

    <TearDown>
    Public Sub TearDown()
        ' Message boxes are left to the answerer, which still runs at this point.
        For Each window As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is frmMain AndAlso f.GetType().Name <> "MessageBoxForm").ToArray()
            window.Close()
        Next
        ' The main window closes before the answerer stops, so a box shown while closing is still
        ' answered.
        CloseMainWindow()
        MessageBoxAnswerer.Dispose()
    End Sub

    <Test>
    Public Sub ConnectsOverTheNetworkAndLogsInWithTheDevicePassword()
        Using meter As New StandInMeter("vds3000")
            ' The 'oper' password logs in as USER2, a user without administrator rights.
            Dim main As frmMain = Connect(meter, "oper")
            Assert.AreEqual("USER2", VDSDevice.Device.User.Username)
            ' The rights follow the log-in with one more command ("sa")
            Assert.IsTrue(WaitFor(Function() VDSDevice.Device.User.CanAccessFiles, 30))
            Assert.IsFalse(VDSDevice.Device.User.IsUserAdmin)
            Assert.AreEqual("Connected", main.lblConnection.Text)
            Assert.AreEqual("Disconnect", main.btnConnect.Text)
        End Using
    End Sub

    <Test>
    Public Sub AWrongPasswordIsRefused()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            Authenticate(main, "guess")
            ' The refusal comes as a message box after a round trip to the meter, so the test
            ' waits on Messages.
            Assert.IsTrue(WaitFor(Function() Messages.Any(Function(m) m.StartsWith("Password not recognised")), 30), String.Join(" | ", Messages))
            Assert.IsFalse(VDSDevice.Device.User.CanAccessFiles)
            Assert.IsFalse(VDSDevice.Device.User.IsUserAdmin)
        End Using
    End Sub

    <Test>
    Public Sub DeviceInfoPageShowsWhatTheDeviceReports()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter, "admin")
            ' ShowPage waits until every read the page scheduled is done, so the labels hold the
            ' device's values.
            ShowPage(main, "deviceinfo")
            Assert.AreEqual(PID_DEVICE_INFO, CurrentPageID)
            Assert.AreEqual("VDS3000", main.lbDevModel.Text)
            Assert.AreEqual("VC12345", main.lbDevSerial.Text)
            Assert.AreEqual("4.251", main.lbDeviceVersion.Text)
            Assert.AreEqual("ADMINISTRATOR", main.lbDevUser.Text)
            Assert.AreEqual("Battery", main.lbDevPower.Text)
            Assert.AreEqual("Ext:12.05V; Batt:3.61V (non-rechargeable)", main.lbDevVoltage.Text)
            ' Dates are compared in the current culture's short format, as the labels show them.
            Assert.AreEqual(New Date(2026, 1, 15).ToShortDateString(), main.lbDevBatteryDate.Text)
            Assert.AreEqual(New Date(2024, 3, 15).ToShortDateString(), main.lbDevBuildDate.Text)
            StringAssert.StartsWith("100 Days", main.lbDevRunTime.Text)
            StringAssert.EndsWith(") Available", main.lbDevStorage.Text)
            ' The meter holds no site data yet
            Assert.IsTrue(main.lbNoSiteInfoMessage.Visible)
        End Using
    End Sub

    <Test>
    Public Sub SiteInfoUpdateWritesTheSiteFile()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter, "admin")
            ShowPage(main, "deviceinfo")
            ' The update button may not be enabled at once, so the test waits up to ten seconds.
            Assert.IsTrue(WaitFor(Function() main.btnSiteUpdate.Enabled, 10))
            main.txtSiteName.Text = "Pump station 4"
            main.txtSiteCity.Text = "Riverton"
            main.btnSiteUpdate.PerformClick()
            Assert.Contains("Site data has been stored successfully.", Messages)
            Assert.IsFalse(main.lbNoSiteInfoMessage.Visible)
            ' Read back from the meter, not the form, so this shows the write reached the device.
            Dim siteData As String = DeviceFile("sitedata")
            StringAssert.Contains("Pump station 4", siteData)
            StringAssert.Contains("Riverton", siteData)
        End Using
    End Sub

    <Test>
    Public Sub GeneralAccessAndDisplayPagesAreReadEditedAndWrittenBack()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter, "admin")

            ShowPage(main, "config.general")
            Assert.AreEqual(6, main.numConfGenStartingHr.Value)
            Assert.AreEqual("AT&F", main.txtModemInitString.Text)
            ' The starting hour goes from 6 to 9, and the meter's #025 file must then hold just
            ' '9'.
            main.numConfGenStartingHr.Value = 9
            main.btnConfGenUpdate.PerformClick()
            Assert.AreEqual("9", DeviceFile("#025"))

            ShowPage(main, "config.access")
            ' Index 2 selects the user whose password is 'read' and who holds the first three
            ' permissions.
            main.cbConfAccUsers.SelectedIndex = 2
            Assert.AreEqual("read", main.txtConfAccPass1.Text)
            CollectionAssert.AreEqual({0, 1, 2}, main.clbConfAccPermissions.CheckedIndices.Cast(Of Integer)())
            main.clbConfAccPermissions.SetItemChecked(3, True)
            main.txtConfAccPass1.Text = "read2"
            main.txtConfAccPass2.Text = "read2"
            main.btnConfAccUpdate.PerformClick()
            ' After the fourth permission is checked and the password changed, #003's second line
            ' and #002's first line must show the new values.
            Assert.AreEqual("reap", Split(DeviceFile("#003"), vbCrLf)(1))
            Assert.AreEqual("read2", Split(DeviceFile("#002"), vbCrLf)(0))

            ShowPage(main, "config.display")
            Assert.AreEqual("30", main.txtConfDisplayTimeout.Text)
            Assert.AreEqual(settings_display_title(0), main.lbConfDisplayModes.SelectedItem)
            main.txtConfDisplayTimeout.Text = "45"
            ' Moving the second mode down swaps it with the third, so the stored order starts
            ' 0,2,1,3.
            main.lbConfDisplayModes.SelectedIndex = 1
            main.btnConfDisplayModesDown.PerformClick()
            main.btnConfUpdateDisplay.PerformClick()
            Assert.AreEqual("45", DeviceFile("#162"))
            StringAssert.StartsWith("0,2,1,3,", DeviceFile("#165"))
            ' A message starting with 'Failed' or 'Could not' would mean one of the three updates
            ' did not go through.
            Assert.IsFalse(Messages.Any(Function(m) m.StartsWith("Failed") OrElse m.StartsWith("Could not")), String.Join(" | ", Messages))
        End Using
    End Sub

    <Test>
    Public Sub ARefusedWriteEndsTheGeneralSaveWithoutHoldingBackLaterWrites()
        Using meter As New StandInMeter("vds3000")
            ' This user may read files but not write them
            Dim main As frmMain = Connect(meter, "read")
            ShowPage(main, "config.general")
            main.numConfGenStartingHr.Value = 9
            ' The meter refuses this user's write, which must end the save with the failure
            ' message.
            main.btnConfGenUpdate.PerformClick()
            Assert.IsTrue(Messages.Any(Function(m) m.StartsWith("Failed to update general configuration data!")), String.Join(" | ", Messages))
            ' The flag must be False again after the failure; otherwise later writes would stay
            ' held back.
            Assert.IsFalse(VDSDevice.SuppressFileCommit)
        End Using
    End Sub

    <Test>
    Public Sub ModemAndMessagesPagesAreReadEditedAndWrittenBack()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter, "admin")

            ShowPage(main, "config.modem")
            Assert.AreEqual("internet", main.txtConfModAPN.Text)
            Assert.AreEqual("0400000000", main.txtConfModSMSList.Text)
            main.txtConfModAPN.Text = "apn.example"
            main.btnConfUpdateModem.PerformClick()
            Assert.AreEqual("apn.example", DeviceFile("#204"))

            ShowPage(main, "config.messages")
            Assert.AreEqual("Digital input 1 alarm", main.txtConfMsgDIN1.Text)
            main.txtConfMsgDIN1.Text = "Door opened"
            main.btnConfMsgUpdate.PerformClick()
            Assert.AreEqual("Door opened", DeviceFile("#184"))
            ' Exactly these two messages, in this order, means neither page showed a failure or an
            ' extra prompt.
            CollectionAssert.AreEqual({"Modem data successfully saved to device", "Alert messages successfully saved to device"}, Messages)
        End Using
    End Sub

    <Test>
    Public Sub SamplerPulseOutputAndTransducerPagesAreReadEditedAndWrittenBack()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter, "admin")

            ShowPage(main, "config.sampler")
            Assert.AreEqual("0.6", main.txtConfSampSpecG.Text)
            ' The sampler page also shows the base pressure, read in the same pass.
            Assert.AreEqual("101.325", main.txtConfTransBasePress.Text)
            main.txtConfSampSpecG.Text = "0.65"
            main.btnConfUpdateSampler.PerformClick()
            Assert.AreEqual("0.65", DeviceFile("#020"))

            ShowPage(main, "config.pulseoutput")
            Assert.AreEqual("1", main.txtConfSampCorrDiv.Text)
            main.txtConfSampCorrDiv.Text = "50"
            main.btnConfUpdatePulseOutput.PerformClick()
            Assert.AreEqual("50", DeviceFile("#040"))

            ShowPage(main, "config.transducer")
            Assert.AreEqual("GP20468", main.txtConfTransSerial.Text)
            Assert.AreEqual("-25.1", main.txtConfTransZ1.Text)
            main.txtConfTransZ1.Text = "-20.5"
            main.btnConfTransCoefUpdate.PerformClick()
            ' #036 holds the six coefficients joined by colons with Z1 first, so only that field
            ' changes.
            Assert.AreEqual("-20.5:0.062:0:0:0:0", DeviceFile("#036"))
            Assert.IsFalse(Messages.Any(Function(m) m.StartsWith("Failed") OrElse m.StartsWith("Error")), String.Join(" | ", Messages))
            ' A blank coefficient is refused, not written
            main.txtConfTransZ2.Text = ""
            ' With Z2 blank the update is refused before writing: #036 keeps its value and a
            ' format message is shown.
            main.btnConfTransCoefUpdate.PerformClick()
            Assert.AreEqual("-20.5:0.062:0:0:0:0", DeviceFile("#036"))
            Assert.IsTrue(Messages.Any(Function(m) m.Contains("not in acceptable format")), String.Join(" | ", Messages))
        End Using
    End Sub

    <Test>
    Public Sub EmailScheduleWakeUpStreamingAndReportPagesAreReadAndWrittenBack()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter, "admin")

            ShowPage(main, "config.emailschedule")
            Assert.AreEqual(8, main.numConfMSchHr.Value)
            Assert.AreEqual(30, main.numConfMSchMin.Value)
            CollectionAssert.AreEqual({0, 1, 2, 3, 4}, main.cblConfMSchW1.CheckedIndices.Cast(Of Integer)())
            main.numConfMSchHr.Value = 9
            main.btnConfMSchUpdate.PerformClick()
            ' The whole record is compared, so a wrong hour or a change to any other field packed
            ' into it fails the test.
            Assert.AreEqual("093011111000115", DeviceFile("#206"))

            ' The program reads the wake-up schedules but has no way to write them
            ShowPage(main, "config.wakeup")
            ' These values are only read back, never changed.
            Assert.AreEqual(15, main.nudWakExtPwrProfiler.Value)
            Assert.AreEqual(1, main.cbWakExtPwrProfiler.SelectedIndex)
            Assert.AreEqual(30, main.nudWakBatLowProfiler.Value)

            ShowPage(main, "config.datastreaming")
            Assert.AreEqual("3", main.txtStreamMaxRetries.Text)
            Assert.AreEqual(0, main.nudStreamPwrExt.Value)
            main.nudStreamPwrExt.Value = 10
            main.cbStreamPwrExt.SelectedIndex = 1
            main.btnStreamSave.PerformClick()
            ' The expected value is packed with the program's own PackWakeScheduleTime from period
            ' 10 and unit index 1, so the test does not restate the packing.
            Assert.AreEqual(CStr(PackWakeScheduleTime(10, 1)), DeviceFile("#224"))

            ShowPage(main, "config.reportformat")
            ' The column is found by its text, so the test does not rest on the list's order.
            Dim auxPressure As Integer = main.cbConfReportColumns.Items.IndexOf("Aux Pressure")
            Assert.IsTrue(main.cbConfReportColumns.GetItemChecked(auxPressure))
            main.cbConfReportColumns.SetItemChecked(auxPressure, False)
            main.btnConfReportSave.PerformClick()
            Assert.AreEqual(",wDAg4c4p4v4V4", DeviceFile("#093"))
        End Using
    End Sub

    <Test>
    Public Sub DisconnectEndsTheSession()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            ' While connected the button reads 'Disconnect', so a second click ends the session.
            main.btnConnect.PerformClick()
            Assert.IsTrue(WaitFor(Function() GasMeter Is Nothing AndAlso main.lblConnection.Text = "Disconnected", 30))
            Assert.AreEqual("Connect", main.btnConnect.Text)
            ' A clean disconnect shows no message box.
            Assert.IsEmpty(Messages)
        End Using
    End Sub

    <Test>
    Public Sub ALostConnectionEndsTheJobWithTheMessageTheCodeGives()
        Dim main As frmMain
        Using meter As New StandInMeter("vds3000")
            main = Connect(meter, "admin")
            ShowPage(main, "config.reportformat")
        End Using
        main.cbConfReportColumns.SetItemChecked(main.cbConfReportColumns.Items.IndexOf("Aux Pressure"), False)
        ' The save runs against the lost connection and must end with exactly the one failure
        ' message.
        main.btnConfReportSave.PerformClick()
        CollectionAssert.AreEqual({"Failed to update report formation configuration data! Please make sure the device is connected and then try again."}, Messages)
        ' The connection label follows later, so the test waits for it instead of checking at
        ' once.
        Assert.IsTrue(WaitFor(Function() main.lblConnection.Text = "Disconnected", 60))
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' The main window on a new data folder, connected over the Network type to the stand-in. A
    ''' password is the one saved with the device's settings, which the connection logs in with.
    ''' </summary>
    Private Shared Function Connect(meter As StandInMeter, Optional password As String = "") As frmMain
        ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual
        Dim main As frmMain = StartMainWindow(NewDataFolder())
        ' The password is put in Config before connecting, since the connection logs in with it.
        Config.LoginPassword = password
        TestSupport.Connect(meter, main)
        ' An empty password skips the wait for a log-in.
        If password <> "" Then Assert.IsTrue(WaitFor(Function() VDSDevice.Device.User.Username <> "", 30), "not logged in")
        Return main
    End Function

    ''' <summary>Selects the page's node in the navigation tree and waits until its reads are done.</summary>
    Private Shared Sub ShowPage(main As frmMain, key As String)
        ' Find searches the whole tree; Single fails the test when the key matches no node or more
        ' than one.
        main.tvNavigate.SelectedNode = main.tvNavigate.Nodes.Find(key, True).Single()
        ' The page is ready once the command scheduler has nothing queued and nothing running; up
        ' to 120 s are allowed.
        Assert.IsTrue(WaitFor(Function() CommandScheduler3000.NumberOfScheduledCommands = 0 AndAlso Not CommandScheduler3000.ExecutingCommand, 120))
        ' The page ID, lowercased, must equal the node key, showing the selection reached the
        ' intended page.
        Assert.AreEqual(key, CurrentPageID.ToLower())
    End Sub

    ''' <summary>A device file as the meter holds it, read through the program with its response cache off.</summary>
    Private Shared Function DeviceFile(name As String) As String
        Dim data As String = ""
        ' With the cache on, the read could return the value the program held from before the
        ' write.
        VDSDevice.SuppressCommandCaching = True
        Try
            ' A return of 1 is success; the file name goes into the failure text.
            Assert.AreEqual(1, VDSDevice.DeviceFileRead(data, name), "reading " & name)
        Finally
            ' Restored in Finally so a failed assertion does not leave caching off for the rest of
            ' the test.
            VDSDevice.SuppressCommandCaching = False
        End Try
        Return data
    End Function

    Private Sub AnswerMessageBoxes(sender As Object, e As EventArgs)
        ' ToArray takes a snapshot because answering a box closes it and changes OpenForms.
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso IsMessageBox(f)).ToArray()
            Messages.Add(MessageText(box))
            ' Every box is answered with its first button, whatever its text.
            FindControls(Of Button)(box).First().PerformClick()
        Next
    End Sub

#End Region

End Class
