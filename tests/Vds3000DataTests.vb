' The VDS3000 data jobs run from the main window against the stand-in meter: profile and event-log
' downloads into the site folder, the alarms page (read, edited, cleared) and the alarm status page,
' the calibration wizard up to its .cal file and report, two-point calibration and the device clock
' sync; and the error path of a profile reply with a bad CRC, which is downloaded again. Each command
' over the Network type waits the program's 2 s cooldown, so each test keeps to one connection.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class Vds3000DataTests

    ' Message boxes that no test answered, closed by the guard so that no test hangs
    Private ReadOnly Unanswered As New List(Of String)
    Private Guard As Timer

    <TearDown>
    Public Sub TearDown()
        If Guard IsNot Nothing Then Guard.Dispose()
        Guard = Nothing
        CloseWindows()
        If Unanswered.Count > 0 Then Assert.Fail("Unanswered message: " & String.Join(" / ", Unanswered))
    End Sub

    <Test>
    Public Sub ProfileAndEventLogDownloadIntoTheSiteFolder()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            main.DisplayPage(PID_DOWNLOAD)
            ShowPageOf(main.btnDownProfDownload)
            main.txtDowProfDays.Text = "3"
            main.btnDownProfDownload.PerformClick()
            StringAssert.StartsWith("Downloaded profile data to", main.lbDownloadResult.Text)
            Dim profile As String = CStr(main.lbDownloadResult.Tag)
            ShowPageOf(main.btnDownLogDownload)
            main.txtDowLogDays.Text = "30"
            main.btnDownLogDownload.PerformClick()
            StringAssert.StartsWith("Downloaded event log data to", main.lbDownloadResult.Text)
            Dim eventLog As String = CStr(main.lbDownloadResult.Tag)

            ' Both in the device's own site folder; the 15-minute profile of three days has about
            ' 200 records, and the event log holds the meter's events as CSV rows
            Assert.AreEqual(Slashed(Config.RootPath & "\Profile"), Path.GetDirectoryName(Slashed(profile)))
            Assert.AreEqual(Slashed(Config.RootPath & "\EventLog"), Path.GetDirectoryName(Slashed(eventLog)))
            StringAssert.EndsWith("SNVC12345", Config.RootPath)
            Assert.Greater(File.ReadAllLines(profile).Length, 150)
            StringAssert.Contains("POWER,BATTERY LOW,3.41", File.ReadAllText(eventLog))
        End Using
    End Sub

    <Test>
    Public Sub AProfileReplyWithABadCrcIsDownloadedAgain()
        Using meter As New StandInMeter("vds3000", MeterDataFile(Function(lines) lines.Concat({"profile-crc-errors 1"})))
            Dim main As frmMain = Connect(meter)
            main.DisplayPage(PID_DOWNLOAD)
            ShowPageOf(main.btnDownProfDownload)
            main.txtDowProfDays.Text = "1"
            ' "Downloaded profile data is corrupt! Do you want to try again?"
            Dim asked As Boolean = False
            WhenShown(AddressOf IsMessageBox,
                      Sub(box)
                          asked = True
                          ClickButton(box, "Yes")
                      End Sub)
            main.btnDownProfDownload.PerformClick()
            Assert.IsTrue(asked, "the corrupt reply was not reported")
            StringAssert.StartsWith("Downloaded profile data to", main.lbDownloadResult.Text)
            Assert.IsTrue(File.Exists(CStr(main.lbDownloadResult.Tag)))
        End Using
    End Sub

    <Test>
    Public Sub AlarmsAreReadEditedAndCleared()
        ' A meter that reports two alarms, so that the page reads the files of two only
        Dim kept() As String = {"alarm GTH ", "alarm DIN2 "}
        Using meter As New StandInMeter("vds3000", MeterDataFile(Function(lines) lines.Where(Function(l) Not l.StartsWith("alarm ") OrElse kept.Any(Function(k) l.StartsWith(k)))))
            Dim main As frmMain = Connect(meter)
            LogInAsAdministrator(main)
            main.DisplayPage(PID_ALARMS)
            Assert.IsTrue(WaitFor(Function() VDSDevice.Alarms.IsUploaded AndAlso main.lvAlarms.Items.Count > 0, 60))
            Assert.AreEqual("40 *C", AlarmRow(main, "Gas Temperature High")(1))
            Assert.AreEqual("active", AlarmRow(main, "Digital IN 2")(2))

            ' Edited: the trigger value and an alarm type of one alarm
            main.lvAlarms.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "Gas Temperature High").Selected = True
            Pump()
            Assert.AreEqual("40", main.txtAlarmsValue.Text)
            main.txtAlarmsValue.Text = "45"
            main.clbAlarmsType.SetItemChecked(1, True)
            Dim updated As Boolean = False
            WhenShown(AddressOf IsMessageBox,
                      Sub(box)
                          updated = True
                          ClickButton(box, "OK")
                      End Sub)
            main.btnAlarmsUpdate.PerformClick()
            Assert.IsTrue(updated, "the update was not reported")
            Assert.AreEqual("45 *C", AlarmRow(main, "Gas Temperature High")(1))
            Assert.AreEqual(8 Or 2, VDSDevice.Alarms.GasTempHigh.ConfigCode)

            ' Cleared: the page reads the states again
            main.btnAlarmsReset.PerformClick()
            Assert.IsTrue(WaitFor(Function() VDSDevice.Alarms.IsUploaded AndAlso main.lvAlarms.Items.Count > 0 AndAlso AlarmRow(main, "Digital IN 2")(2) = "unset", 60))
        End Using
    End Sub

    <Test>
    Public Sub AlarmStatusPageShowsEachAlarmAndTheActiveOnes()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            main.DisplayPage(PID_ALARMSTATUS)
            StringAssert.Contains("Digital in #2:" & vbTab & vbTab & vbTab & "active", main.rtbAlarmStatus.Text)
            StringAssert.Contains("Gas temperature high:" & vbTab & "unset", main.rtbAlarmStatus.Text)
            StringAssert.DoesNotContain("ERROR READING ALARM", main.rtbAlarmStatus.Text)
            Assert.AreEqual("DIN2: active" & vbCrLf & "BL: active", main.lbAlarmStatus.Text)
        End Using
    End Sub

    <Test>
    Public Sub CalibrationWizardWritesItsCalFileAndReport()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)

            ' The snapshot the firmware update offers, taken before the visit
            Dim errorMessage As String = ""
            WhenShown(Of frmGetInput)(Sub(input)
                                          input.txtInput.Text = "12345.6"
                                          input.btnOK.PerformClick()
                                      End Sub)
            Assert.IsTrue(SaveSnapshot(errorMessage), errorMessage)

            main.DisplayPage(PID_CALIBRATION)
            main.btnCalStartFull.PerformClick()
            Assert.AreEqual(0, main.tabCalibration.SelectedIndex)

            ' 1 Arrival: the pre-saved snapshot
            WhenMessageBox("OK")
            main.btnCalArrPresaved.PerformClick()
            Assert.AreEqual("12345.6", main.txtCalIndexArrival.Text)
            main.txtCalExaminer.Text = "Tester"
            NextPage(main, main.btnCalNext, 1)

            ' 2 Reference instruments
            main.txtCalAmbTemp.Text = "20"
            main.txtCalAmbPress.Text = "101.3"
            main.txtCalMaxPressure.Text = "1000"
            NextPage(main, main.btnCalNext, 2)
            NextPage(main, main.btnCalSkip, 3)

            ' 4 Pressure test: the first point against the live reading
            main.txtCalPrePressValue.Text = "350"
            main.btnCalPrePressOk.PerformClick()
            Assert.AreEqual(1, main.lvCalPrePressResults.Items.Count)
            Assert.AreEqual(350.0, Calibration.Data.Calibration.PressureTest.DeviceReadings(0), 0.001)
            ' A second point 50 kPa under the reading: the error over 300 kPa gauge, and over 300 kPa plus the meter's 101.325 kPa base
            main.txtCalPrePressValue.Text = "300"
            main.btnCalPrePressOk.PerformClick()
            Assert.AreEqual(16.667, Calibration.Data.Calibration.PressureTest.ErrorValuesGauge(1), 0.01)
            Assert.AreEqual(12.459, Calibration.Data.Calibration.PressureTest.ErrorValuesAbsolute(1), 0.01)
            NextPage(main, main.btnCalSkip, 4)
            NextPage(main, main.btnCalSkip, 5)
            NextPage(main, main.btnCalSkip, 6)
            NextPage(main, main.btnCalNext, 7)
            NextPage(main, main.btnCalBack, 6)
            NextPage(main, main.btnCalNext, 7)
            NextPage(main, main.btnCalSkip, 8)

            ' Departure: live readings, then the end writes the .cal file and offers its report
            Assert.AreSame(main.tpCal10, main.tabCalibration.SelectedTab)
            main.btnCalDepReadings.PerformClick()
            main.txtCalIndexDepart.Text = "12346.1"
            Dim report As String = Nothing
            WhenMessageBox("Yes")
            WhenShown(Of frmReport)(Sub(form)
                                        report = form.txtReport.Text
                                        form.Close()
                                    End Sub)
            main.btnCalNext.PerformClick()

            Assert.AreEqual("Start New", main.btnCalStartFull.Text)
            Dim calFiles() As String = Directory.GetFiles(Path.Combine(Config.RootPath, "Calibration"), "*.cal")
            Assert.AreEqual(1, calFiles.Length)
            Assert.AreEqual(Slashed(calFiles(0)), Slashed(CalibFilePath))
            Assert.IsNotNull(report)
            For Each expected As String In {"Tester", "12345.6", "12346.1", "VC12345"}
                StringAssert.Contains(expected, report)
            Next
        End Using
    End Sub

    <Test>
    Public Sub TwoPointCalibrationCalibratesTheGasTemperature()
        ' A meter that samples its sensors (#015: no sensor fixed)
        Using meter As New StandInMeter("vds3000", MeterDataFile(Function(lines) lines.Select(Function(l) If(l.StartsWith("file #015 "), "file #015 0", l))))
            Dim main As frmMain = Connect(meter)
            LogInAsAdministrator(main)
            Dim started, calibrated As Boolean
            WhenShown(Of frmTwoPointCalib)(
                Sub(form)
                    form.rbSensorTemp.Checked = True
                    form.btnStartStop.PerformClick()
                    started = form.btnCalP1.Enabled
                    form.txtCalP1.Text = "10"
                    form.btnCalP1.PerformClick()
                    form.txtCalP2.Text = "30"
                    WhenShown(AddressOf IsMessageBox,
                              Sub(box)
                                  calibrated = True
                                  ClickButton(box, "OK")
                              End Sub)
                    form.btnCalP2.PerformClick()
                    form.btnClose.PerformClick()
                End Sub)
            main.miTwoPointCalib.PerformClick()
            Assert.IsTrue(started, "the calibration did not start")
            Assert.IsTrue(calibrated, "the second point was not reported")
            Dim readings As CVDS3000.VDSLiveReadings
            Dim errorMessage As String = ""
            Assert.IsTrue(GasMeter.GetLiveReadings(readings, errorMessage), errorMessage)
            Assert.AreEqual(30.0, readings.Temperature, 0.001)
        End Using
    End Sub

    <Test>
    Public Sub SyncDeviceTimeSetsTheMeterClock()
        ' A meter clock an hour ahead of the PC
        Using meter As New StandInMeter("vds3000", MeterDataFile(Function(lines) lines.Select(Function(l) If(l.StartsWith("clock-offset"), "clock-offset 3600", l))))
            Dim main As frmMain = Connect(meter)
            LogInAsAdministrator(main)
            Dim result As String = Nothing
            WhenShown(Function(f) TypeOf f Is frmSyncDeviceTime AndAlso CType(f, frmSyncDeviceTime).btnOkCancel.Text = "OK",
                      Sub(form)
                          result = CType(form, frmSyncDeviceTime).lbMain.Text
                          CType(form, frmSyncDeviceTime).btnOkCancel.PerformClick()
                      End Sub)
            main.miSyncDeviceTime.PerformClick()
            StringAssert.StartsWith("Successfully synchronised device time", result)
            VDSDevice.GetDateTime()
            Assert.Less(Math.Abs((VDSDevice.Device.CurrentDate - Now.AddSeconds(-ReturnDaylightSavingsOffset())).TotalSeconds), 10)
        End Using
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' The main window on a new data folder, connected over the Network type to the stand-in; a
    ''' message box that stays unanswered for 3 s is noted and closed.
    ''' </summary>
    Private Function Connect(meter As StandInMeter) As frmMain
        Unanswered.Clear()
        Guard = StartMessageBoxGuard(3, Unanswered)
        Return TestSupport.Connect(meter)
    End Function

    ''' <summary>
    ''' A copy of the stand-in's data file in a new folder, its lines changed by the given function.
    ''' </summary>
    Private Shared Function MeterDataFile(change As Func(Of IEnumerable(Of String), IEnumerable(Of String))) As String
        Dim source As String = Path.Combine(Path.GetDirectoryName(GetType(StandInMeter).Assembly.Location), "vds3000.txt")
        Dim copy As String = Path.Combine(NewDataFolder(), "vds3000.txt")
        File.WriteAllLines(copy, change(File.ReadAllLines(source)).ToArray())
        Return copy
    End Function

    ''' <summary>A path of the program's (which joins with backslashes) as Mono's file system names it.</summary>
    Private Shared Function Slashed(pathText As String) As String
        Return pathText.Replace("\"c, "/"c)
    End Function

    Private Shared Function AlarmRow(main As frmMain, title As String) As String()
        Dim row As ListViewItem = main.lvAlarms.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = title)
        Return row.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray()
    End Function

    ''' <summary>Clicks a wizard button and checks the page the wizard then shows.</summary>
    Private Shared Sub NextPage(main As frmMain, button As Button, expectedIndex As Integer)
        Assert.IsTrue(button.Visible AndAlso button.Enabled, button.Text & " on page " & main.tabCalibration.SelectedIndex)
        button.PerformClick()
        Assert.AreEqual(expectedIndex, main.tabCalibration.SelectedIndex)
    End Sub

    Private Shared Sub ClickButton(box As Form, buttonText As String)
        FindControls(Of Button)(box).First(Function(b) b.Text.Replace("&", "") = buttonText).PerformClick()
    End Sub

#End Region

End Class
