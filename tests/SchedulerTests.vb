' The scheduler: groups and device assignments defined in the schedule manager and read back on the
' next start, and due tasks run from the main window against the VDS3000 stand-in. The helpers are
' OfflineJobTests' own.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class SchedulerTests

    <TearDown>
    Public Sub TearDown()
        ' Closes any window the test left and the main window, so the next test starts on a new
        ' default instance.
        OfflineJobTests.CloseWindows()
        ' The scheduler clock as a new process has it
        SchedulerClockOffset = TimeSpan.Zero
        ' Both are reset because the tests move the offset to make a group fall due early.
        SchedulerClock = Now
    End Sub

    <Test>
    Public Sub ScheduleManagerDefinesAGroupThatIsReadBackOnTheNextStart()
        Dim folder As String = NewDataFolder()
        WriteDevice(folder, "")
        ' The checked weekdays are tomorrow and three days from now, so no run falls on today.
        Dim firstDay As Date = Today.AddDays(1)

        ' Each list selection is handled when the window is idle, hence the steps
        WhenShown(Of frmSchedule)(
            Sub(schedule)
                ' Auto-save is checked before anything changes, so the edits below are kept for
                ' the next start.
                schedule.chkAutoSave.Checked = True
                schedule.btnScheduleGroupAdd.PerformClick()
                Later(
                    Sub()
                        ' Both pickers get 09:00 today; the expected tasks take their hour from
                        ' here.
                        schedule.dtpStartDate.Value = Today.AddHours(9)
                        schedule.dtpStartTime.Value = Today.AddHours(9)
                        schedule.rbFreqWeekly.Checked = True
                        For Each day As Date In {firstDay, firstDay.AddDays(2)}
                            ' The checked-list index follows DayOfWeek, with Sunday at 0.
                            schedule.clbWeekdays.SelectedIndex = day.DayOfWeek
                            schedule.clbWeekdays.SetItemChecked(day.DayOfWeek, True)
                        Next
                        schedule.chkSchedulerRepeat.Checked = True
                        ' A 30-minute repeat with a count of 2 gives runs at 09:00 and 09:30 on
                        ' each chosen day, four tasks in all.
                        schedule.txtScheduleRepeatPeriod.Text = "30"
                        schedule.txtScheduleRepeatCount.Text = "2"
                        schedule.btnSaveScheduleData.PerformClick()
                        ' The device selection is only handled at the next idle, hence the nested
                        ' Later before the group is assigned.
                        schedule.lvScheduleDevices.Items(0).Selected = True
                        Later(
                            Sub()
                                schedule.cbDeviceGroup.SelectedIndex = 1
                                ' With events unchecked the tasks read back with E = 0, while P
                                ' stays 1.
                                schedule.chkEvent.CheckState = CheckState.Unchecked
                                schedule.btnApplySettingsToDevices.PerformClick()
                                schedule.Close()
                            End Sub)
                    End Sub)
            End Sub)
        ' The WhenShown callback drives the schedule manager; restarting the main window
        ' afterwards means the tasks come only from the saved files.
        StartMain(folder).miSchedule.PerformClick()
        CloseMainWindow()
        StartMain(folder)

        Dim tasks As New List(Of String)
        ' The tasks form a linked list of records headed by trScheduledEvents.
        Dim task As CTextRecord = trScheduledEvents
        Do Until task Is Nothing
            ' A missing P or E field is read as 1.
            tasks.Add(String.Join(" ", task.Value("SN"), task.Value("DT"), task.Value("P", "1"), task.Value("E", "1")))
            task = task.NextRecord
        Loop
        ' Expected order is by time: the first day's 09:00 and 09:30, then the same two on the
        ' later day.
        Assert.AreEqual(Array.ConvertAll({firstDay.AddHours(9), firstDay.AddHours(9.5), firstDay.AddDays(2).AddHours(9), firstDay.AddDays(2).AddHours(9.5)},
                                         Function(time) "VC12345 " & Format(time, "dd/MM/yyyy HH:mm") & " 1 0"), tasks.ToArray())
    End Sub

    <Test>
    Public Sub WeeklyGroupFallsDueOnItsWeekdaysOfEveryNthWeek()
        ' 1 January 2025 is a Wednesday; every second week on Monday and Friday
        Dim group As New CTextRecord({{"ID", "1"}, {"DATE", "01/01/2025"}, {"TIME", "08:00"}, {"RTYPE", "W"}, {"RCW", "2"}, {"WDAYS", "Mon,Fri"}})
        ' Weeks count from the week holding 1 January: it gives only Friday 3 January because
        ' Monday 30 December lies before the start, the next week is skipped, then Monday 13 and
        ' Friday 17, another skip, then 27 and 31 January.
        Dim times As Date() = ReturnScheduleTimes(group, #1/1/2025#, #2/1/2025#)
        Assert.AreEqual({#1/3/2025 8:00:00 AM#, #1/13/2025 8:00:00 AM#, #1/17/2025 8:00:00 AM#, #1/27/2025 8:00:00 AM#, #1/31/2025 8:00:00 AM#}, times)
    End Sub

    <Test>
    Public Sub MonthlyGroupOnADayThatItsMonthsLackHasNoDates()
        Dim group As New CTextRecord({{"ID", "1"}, {"DATE", "01/01/2025"}, {"TIME", "08:00"}, {"RTYPE", "M"}, {"MTYPE", "D"}, {"MONTHS", "Apr,Jun,Sep,Nov"}, {"MDATES", "31"}})
        ' April, June, September and November have 30 days, so day 31 never occurs and the date is
        ' not moved to the 30th.
        Assert.IsEmpty(ReturnScheduleTimes(group, #1/1/2025#, #1/1/2026#))
    End Sub

    <Test>
    Public Sub DueTaskDownloadsFromTheMeterAndCompletes()
        Using meter As New StandInMeter("vds3000")
            Dim folder As String = NewDataFolder()
            Dim deviceFolder As String = WriteDevice(folder, "|NETHOST:127.0.0.1|NETPORT:" & meter.Port)
            WriteDueGroup(folder)
            Dim main As frmMain = StartMain(folder)
            ' The group falls due a minute from now; a two-minute offset puts the scheduler clock
            ' past it without waiting.
            SchedulerClockOffset = TimeSpan.FromMinutes(2)
            main.chkSchedulerEnabled.Checked = True

            ' Any non-empty status means the task ended; the status itself is checked next, with
            ' MSG as the failure text.
            Assert.IsTrue(WaitFor(Function() TaskStatus() <> "", 120), "no task ended")
            Assert.AreEqual("COMPLETED", trScheduledEvents.Value("STATUS"), trScheduledEvents.Value("MSG"))
            Assert.AreEqual("Complete", main.lvScheduledTasks.Items(0).SubItems(2).Text)
            ' Profile and event log folders both get files because the device record asks for both
            ' (P:1, E:1).
            Assert.IsNotEmpty(Directory.GetFiles(Path.Combine(deviceFolder, "Profile")))
            Assert.IsNotEmpty(Directory.GetFiles(Path.Combine(deviceFolder, "EventLog")))
        End Using
    End Sub

    <Test>
    Public Sub FailedTaskIsRetriedTheSetNumberOfTimes()
        Dim port As Integer
        Using meter As New StandInMeter("vds3000")
            port = meter.Port
        End Using
        Dim folder As String = NewDataFolder()
        WriteDevice(folder, "|NETHOST:127.0.0.1|NETPORT:" & port)
        WriteDueGroup(folder)
        ' One retry gives two attempts, hence 'of 2' below.
        WriteRecords(Path.Combine(folder, "Settings.dat"), "RECTYP:SCHEDULER|CNTRETRY:1")
        Dim main As frmMain = StartMain(folder)
        SchedulerClockOffset = TimeSpan.FromMinutes(2)
        main.chkSchedulerEnabled.Checked = True

        Assert.IsTrue(WaitFor(Function() TaskStatus() = "RETRY", 120), "first attempt did not end")
        StringAssert.StartsWith("Attempted 1 of 2", main.lvScheduledTasks.Items(0).SubItems(2).Text)
        Assert.IsTrue(WaitFor(Function() TaskStatus() = "FAIL", 120), "second attempt did not end")
        StringAssert.StartsWith("Attempted 2 of 2", main.lvScheduledTasks.Items(0).SubItems(2).Text)
        ' The scheduler is stopped so no later attempt changes the status before the failed-task
        ' file is checked.
        main.chkSchedulerEnabled.Checked = False
        ' The task list is refreshed (failed tasks noted) when the schedule manager closes
        WhenShown(Of frmSchedule)(Sub(schedule) schedule.Close())
        main.miSchedule.PerformClick()
        CloseMainWindow()

        Dim failed As CTextRecord = CTextRecord.LoadFile(Path.Combine(folder, "ScheduleFailedTasks.dat"))
        Assert.AreEqual({"VC12345", "FAIL"}, {failed.Value("SN"), failed.Value("STATUS")})
    End Sub

    ''' <summary>The status of the first task in the main window's task list ("" while it has none).</summary>
    Private Shared Function TaskStatus() As String
        Return If(trScheduledEvents Is Nothing, "", trScheduledEvents.Value("STATUS"))
    End Function

    ''' <summary>Device VC12345 (a VDS3000) in the site folder, its config.dat given the extra fields.</summary>
    Private Shared Function WriteDevice(folder As String, configFields As String) As String
        Dim deviceFolder As String = Path.Combine(folder, "Sites", "Client", "VIC", "SITE1", "SNVC12345")
        WriteRecords(Path.Combine(deviceFolder, "VC12345.dev"), "DEVTYPE:3000|SN:VC12345")
        ' Both last-download dates are midnight yesterday; configFields must begin with '|' to add
        ' fields, and an empty string adds none.
        WriteRecords(Path.Combine(deviceFolder, "config.dat"), "PWD:read|DATEPROFILE:" & Format(Today.AddDays(-1), "dd/MM/yyyy HH:mm") & "|DATEEVENT:" & Format(Today.AddDays(-1), "dd/MM/yyyy HH:mm") & configFields)
        Return deviceFolder
    End Function

    ''' <summary>A group that runs VC12345 once, a minute from now (the test moves the scheduler clock past it).</summary>
    Private Shared Sub WriteDueGroup(folder As String)
        ' Only hours and minutes are stored, so the due time is the current minute plus one.
        Dim time As Date = Now.AddMinutes(1)
        WriteRecords(Path.Combine(folder, "ScheduleGroups.dat"), "ID:1|NAME:Once|DATE:" & Format(time, "dd/MM/yyyy") & "|TIME:" & Format(time, "HH:mm") & "|RTYPE:1")
        ' GID:1 links the device to the group of ID 1 written above.
        WriteRecords(Path.Combine(folder, "ScheduleDevices.dat"), "SN:VC12345|P:1|E:1|GID:1")
    End Sub

    ''' <summary>Runs the action a moment later on the UI thread, after the window has handled its messages.</summary>
    Private Shared Sub Later(action As Action)
        Dim wait As New Timer With {.Interval = 200}
        AddHandler wait.Tick,
            Sub()
                ' Stopping and disposing before the action runs makes each Later fire once; a
                ' nested Later inside the action gets its own timer.
                wait.Stop()
                wait.Dispose()
                action()
            End Sub
        wait.Start()
    End Sub

    Private Shared Function StartMain(folder As String) As frmMain
        Return OfflineJobTests.StartMain(folder)
    End Function

    Private Shared Sub WriteRecords(filePath As String, ParamArray records As String())
        OfflineJobTests.WriteRecords(filePath, records)
    End Sub

End Class
