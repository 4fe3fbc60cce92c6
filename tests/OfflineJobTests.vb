' The jobs that need no meter (and the configuration backup, which needs one), each run from its
' entry in the main window's Tools menu on a data folder the test makes.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class OfflineJobTests

    ''' <summary>
    ''' One timer shared by every test in the fixture; it is created on the first StartMain and
    ''' restarted by each later one.
    ''' </summary>
    Private Shared Rescue As Timer

    <TearDown>
    Public Sub TearDown()
        ' This calls the class's own CloseWindows, which stops Rescue before the shared cleanup.
        CloseWindows()
    End Sub

    <Test>
    Public Sub DevicesSummaryEditsADeviceAndAddsOne()
        Dim folder As String = NewDataFolder()
        ' The nested client, state and site path makes the summary find devices several folder
        ' levels down.
        Dim siteFolder As String = Path.Combine(folder, "Sites", "Client", "VIC", "SITE1", "SNVC12345")
        WriteRecords(Path.Combine(siteFolder, "VC12345.dev"), "DEVTYPE:3000|SN:VC12345")
        ' PROFINT starts at -1, so reading 15 afterwards shows the edit was saved.
        WriteRecords(Path.Combine(siteFolder, "config.dat"), "MODEMNUM:0400111222|PROFINT:-1")
        Dim main As frmMain = StartMain(folder)
        Dim listed As String = ""

        ' All work inside the summary window is driven from this handler, which is armed before
        ' the menu click; the asserts after the click read what it collected.
        WhenShown(Of frmDevicesSummary)(
            Sub(summary)
                listed = summary.lvDevices.Items(0).Text
                ' Each input watcher is armed before the action that opens the input dialog, and
                ' answers it with the given list entry.
                WhenShown(Of frmGetInput)(Sub(input) ChooseAndConfirm(input, "15 min"))
                ' Columns are found by key, so the test does not depend on their order.
                DoubleClickCell(summary.lvDevices, summary.lvDevices.Items(0), summary.lvDevices.Columns.IndexOfKey("PROFINT"))
                WhenShown(Of frmGetInput)(Sub(input) ChooseAndConfirm(input, "PRO format"))
                DoubleClickCell(summary.lvDevices, summary.lvDevices.Items(0), summary.lvDevices.Columns.IndexOfKey("PATHTMPLTPROFILE"))
                WhenShown(Of frmGetInput)(Sub(input) TypeAndConfirm(input, "VC22222"))
                ' The add-new command asks for a serial, which the watcher above types as VC22222.
                summary.miDevicesAddNew.PerformClick()
                ' Armed before the save, so the question it raises is answered Yes.
                WhenMessageBox("Yes")
                summary.miFileSaveAllChanges.PerformClick()
                summary.Close()
            End Sub)
        main.miDevicesSummary.PerformClick()

        Assert.AreEqual("VC12345", listed)
        Dim config As CTextRecord = ReadRecord(Path.Combine(siteFolder, "config.dat"))
        ' Choosing 15 min stores 15 in PROFINT, and the template name is stored as chosen.
        Assert.AreEqual({"15", "PRO format"}, {config.Value("PROFINT"), config.Value("PATHTMPLTPROFILE")})
        ' The added device gets its own SNVC22222 folder directly under Sites, not inside the
        ' client tree.
        Assert.AreEqual("VC22222", ReadRecord(Path.Combine(folder, "Sites", "SNVC22222", "VC22222.dev")).Value("SN|SERIALNUM"))
    End Sub

    <Test>
    Public Sub LogWindowShowsWhatTheLoggerWrote()
        Dim main As frmMain = StartMain(NewDataFolder())
        main.miLog.PerformClick()
        ' Pump lets the log window appear; Single fails if none, or more than one, is open.
        Pump()
        Dim log As frmLog = Application.OpenForms.OfType(Of frmLog)().Single()
        ' The startup line written by the logger must already be in the list when the window
        ' opens.
        Assert.IsTrue(log.lbLog.Items.Cast(Of String)().Any(Function(line) line.Contains("Application started")))
    End Sub

    <Test>
    Public Sub CrcCalculatorShowsTheCrc16OfTheText()
        Dim advanced As frmAdvanced = OpenAdvanced(NewDataFolder())
        ' The caption of the group box changes as the text changes, with no button pressed.
        advanced.Tabs.SelectedTab = advanced.TabPage5
        advanced.txtCRC.Text = "123456789"
        Assert.AreEqual("CRC: 54574", advanced.gbCRC.Text)
    End Sub

    <Test>
    Public Sub IntervalConformerCombinesFifteenMinuteRowsToHours()
        Dim folder As String = NewDataFolder()
        Dim source As String = WriteProfile(folder)
        Dim advanced As frmAdvanced = OpenAdvanced(folder)
        advanced.Tabs.SelectedTab = advanced.TabPage6
        ' The profile holds nine 15-minute rows, from 00:00 to 02:00.
        advanced.txtPathIntervalConform.Text = source
        ' Rule index 1 is the one expected to build 60-minute intervals, as the _int60 file name
        ' below shows.
        advanced.cbRulesConformity.SelectedIndex = 1
        advanced.btnConformProfileIntervalFiles.PerformClick()

        ' The output goes next to the source, with _int60 inserted before .prf.csv.
        Dim result As String() = File.ReadAllLines(Path.Combine(folder, "Profile", "VC12345 20250101_int60.prf.csv"))
        StringAssert.Contains("Success", advanced.txtConformMessages.Text)
        ' The four rows from 00:00 to 00:45 each have uncorr 1 and corr 2, so the 00:00 hour sums
        ' to 4 and 8, and likewise for 01:00; the single 02:00 row gives no third line, and
        ' temperatures and pressures keep their values.
        Assert.AreEqual({"date/time,gastemp,casetemp,gaspress,auxpress,uncorr,corr,aux1,aux2,aux3,aux4",
                         "01/01/25 00:00:00,15.0000,18.0000,350.0000,0.0000,4.0000,8.0000,0,0,0,0",
                         "01/01/25 01:00:00,15.0000,18.0000,350.0000,0.0000,4.0000,8.0000,0,0,0,0"}, result)
    End Sub

    <Test>
    Public Sub TemplateReportManagerPreviewsAProfileThroughAChosenTemplate()
        Dim folder As String = NewDataFolder()
        Dim profile As String = WriteProfile(folder)
        Dim main As frmMain = StartMain(folder)
        Dim template As String = Path.Combine(folder, "Templates", "Hourly check.txt")
        ' The expected report begins with the header line, so the leading ; line does not appear
        ' in it.
        File.WriteAllLines(template, {"; a test template", "[HEADER]", "Serial $SERIAL$", "[ROW]", "$DATETIME|HH:mm$=$uncorr|0.0$"})
        Dim report As String = ""

        WhenShown(Of frmTemplateReportManager)(
            Sub(manager)
                ' Each file-dialog watcher is armed just before the browse button that opens it,
                ' so the profile path and then the template path reach the right dialog.
                WhenFileDialog(profile)
                manager.btnBrowseSourceData.PerformClick()
                WhenFileDialog(template)
                manager.btnBrowseTemplate.PerformClick()
                ' Ticking the full-report box fills the output box that is read on the next line.
                manager.chkFullReport.Checked = True
                report = manager.txtReportOutput.Text
                manager.Close()
            End Sub)
        main.miTemplateReportManager.PerformClick()

        ' Rows 00:00 and 00:15 show uncorr 1 as 1.0; only the start of the report is checked.
        StringAssert.StartsWith("Serial <SERIAL>" & vbCrLf & "00:00=1.0" & vbCrLf & "00:15=1.0" & vbCrLf, report)
    End Sub

    <Test>
    Public Sub SiteFolderCleanerRunsOnlyTheTickedTasks()
        Dim folder As String = NewDataFolder()
        Dim deviceFolder As String = Path.Combine(folder, "Sites", "Client", "VIC", "SITE1", "SNVC12345")
        WriteRecords(Path.Combine(deviceFolder, "VC12345.dev"), "DEVTYPE:3000|SN:VC12345")
        ' The .bak file is there to show that this run leaves it alone, because its removal box is
        ' not ticked.
        WriteRecords(Path.Combine(deviceFolder, "VC12345.dev.bak"), "DEVTYPE:3000|SN:VC12345|ADDRSLV:2")
        ' SITE2 holds only an empty Profile folder, so the empty-folder task is expected to remove
        ' SITE2 as a whole.
        Directory.CreateDirectory(Path.Combine(folder, "Sites", "Client", "VIC", "SITE2", "Profile"))
        Dim advanced As frmAdvanced = OpenAdvanced(folder)
        advanced.Tabs.SelectedTab = advanced.TabPage7
        advanced.txtPathSiteFolder.Text = Path.Combine(folder, "Sites")
        advanced.txtPathSiteFolderWorkspace.Text = Path.Combine(folder, "Workspace")
        advanced.chkSiteCleanDeleteEmptyFolders.Checked = True
        advanced.btnGoCleanSiteFolder.PerformClick()

        ' SITE2 being gone shows the ticked task ran; the .bak still being present shows the
        ' unticked one did not.
        Assert.IsFalse(Directory.Exists(Path.Combine(folder, "Sites", "Client", "VIC", "SITE2")))
        Assert.IsTrue(File.Exists(Path.Combine(deviceFolder, "VC12345.dev.bak")))

        ' A site folder that does not exist is reported in the window
        advanced.txtPathSiteFolder.Text = Path.Combine(folder, "Elsewhere")
        ' The same window runs again with only the root path changed.
        advanced.btnGoCleanSiteFolder.PerformClick()
        StringAssert.StartsWith("Site folder not found: ", advanced.txtMessageCleanSiteFolder.Text)
    End Sub

    <Test>
    Public Sub SiteFolderCleanerMovesAFileToTheRecycleBinAndLogsIt()
        Dim folder As String = NewDataFolder()
        Dim deviceFolder As String = Path.Combine(folder, "Sites", "Client", "VIC", "SITE1", "SNVC12345")
        WriteRecords(Path.Combine(deviceFolder, "VC12345.dev"), "DEVTYPE:3000|SN:VC12345")
        WriteRecords(Path.Combine(deviceFolder, "VC12345.dev.bak"), "DEVTYPE:3000|SN:VC12345|ADDRSLV:2")
        Dim advanced As frmAdvanced = OpenAdvanced(folder)
        advanced.Tabs.SelectedTab = advanced.TabPage7
        advanced.txtPathSiteFolder.Text = Path.Combine(folder, "Sites")
        advanced.txtPathSiteFolderWorkspace.Text = Path.Combine(folder, "Workspace")
        ' Only the .bak removal task is ticked.
        advanced.chkSiteCleanRemoveBakFiles.Checked = True
        advanced.btnGoCleanSiteFolder.PerformClick()

        Assert.IsFalse(File.Exists(Path.Combine(deviceFolder, "VC12345.dev.bak")))
        ' The file keeps, under Workspace\Recycle bin, the same relative path it had below Sites.
        Assert.IsTrue(File.Exists(Path.Combine(folder, "Workspace", "Recycle bin", "Client", "VIC", "SITE1", "SNVC12345", "VC12345.dev.bak")))
        ' Single fails unless exactly one log file exists in Workspace\Log.
        Dim log As String = File.ReadAllText(Directory.GetFiles(Path.Combine(folder, "Workspace", "Log")).Single())
        ' The log names the file's original full path in brackets after Archived.
        StringAssert.Contains("Archived [" & Path.Combine(deviceFolder, "VC12345.dev.bak") & "]", log)
    End Sub

    <Test>
    Public Sub SiteFolderCleanerRelocatesAMisplacedDeviceFileWithItsData()
        Dim folder As String = NewDataFolder()
        Dim site As String = Path.Combine(folder, "Sites", "Client", "VIC", "SITE1")
        ' The well-placed file comes first, so the misplaced one of the same serial number is chained behind it
        WriteRecords(Path.Combine(site, "SNVC12345", "VC12345.dev"), "DEVTYPE:3000|SN:VC12345")
        ' The same serial sits in a folder named for another serial; X:1 makes the two records
        ' differ.
        WriteRecords(Path.Combine(site, "SNVC99999", "VC12345.dev"), "DEVTYPE:3000|SN:VC12345|X:1")
        ' A profile file next to the misplaced device file, expected to move along with it.
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(site, "SNVC99999", "Profile")).FullName, "VC12345 a.prf.csv"), "x")
        Dim advanced As frmAdvanced = OpenAdvanced(folder)
        advanced.Tabs.SelectedTab = advanced.TabPage7
        advanced.txtPathSiteFolder.Text = Path.Combine(folder, "Sites")
        advanced.txtPathSiteFolderWorkspace.Text = Path.Combine(folder, "Workspace")
        ' Both detection and relocation must be ticked for the misplaced device's data to move.
        advanced.chkSiteCleanDevicesMisplacedInactiveDetect.Checked = True
        advanced.chkSiteCleanDevicesMisplacedRelocate.Checked = True
        advanced.btnGoCleanSiteFolder.PerformClick()

        ' The profile is now under the correctly named device folder.
        Assert.IsTrue(File.Exists(Path.Combine(site, "SNVC12345", "Profile", "VC12345 a.prf.csv")))
    End Sub

    <Test>
    Public Sub ProgressBarFollowsProgressUnderAMessageWithoutPercent()
        Dim bar As New ProgressBar
        ' CProgNode gets its own label, bar and button, so no window is needed.
        Dim progress As New CProgNode(New Label, bar, New Button)
        ' The first message has a {0} and no percent; the later call with progress 0.5 and an
        ' empty message must still set the bar to 50.
        progress.Update(0, "Collecting list of all subfolders in site folder: {0}")
        progress.Update(0.5, "")
        Assert.AreEqual(50, bar.Value)
    End Sub

    <Test>
    Public Sub FileDataBoxStaysEditableAfterEnterWithNoDevice()
        Dim advanced As frmAdvanced = OpenAdvanced(NewDataFolder())
        ' OnKeyUp is protected, so it is called by reflection to raise a key-up of Enter in the
        ' box with no device connected.
        GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(advanced.txtFileData, {New KeyEventArgs(Keys.Enter)})
        Assert.IsTrue(advanced.txtFileData.Enabled)
    End Sub

    <Test>
    Public Sub SiteFileGeneratorWritesTheSiteFilesOfAList()
        Dim folder As String = NewDataFolder()
        Dim target As String = Path.Combine(folder, "Generated")
        Directory.CreateDirectory(target)
        Dim list As String = Path.Combine(folder, "devices.txt")
        ' One tab-separated line gives the serial, the host and the password.
        File.WriteAllLines(list, {"VC111" & vbTab & "meter111.example.org" & vbTab & "pw111"})
        Dim advanced As frmAdvanced = OpenAdvanced(folder)
        advanced.Tabs.SelectedTab = advanced.TabPage9
        advanced.txtPathDevicesList.Text = list
        advanced.txtPathFolderAppData.Text = target
        ' Target version index 1 is chosen here; the refusal test below keeps the default
        ' selection.
        advanced.cmbGenSitesTargetVer.SelectedIndex = 1
        ' Armed before the click, so the generator's question is answered Yes.
        WhenMessageBox("Yes")
        advanced.btnGenerateSiteFiles.PerformClick()

        ' The count in the message matches the single line of the list.
        StringAssert.StartsWith("Successfully generated files for 1 devices", advanced.txtGenSiteFilesOutput.Text)
        Assert.AreEqual("VC111", ReadRecord(Path.Combine(target, "Sites", "SNVC111", "VC111.dev")).Value("SN"))
        Dim config As CTextRecord = ReadRecord(Path.Combine(target, "Sites", "SNVC111", "config.dat"))
        ' Host and password come from the list; the port, which the list does not give, is filled
        ' in as 10000.
        Assert.AreEqual({"meter111.example.org", "10000", "pw111"}, {config.Value("NETHOST"), config.Value("NETPORT"), config.Value("PWD")})
        Dim scheduled As CTextRecord = ReadRecord(Path.Combine(target, "ScheduleDevices.dat"))
        ' The device is also added to the schedule, in group 1.
        Assert.AreEqual({"VC111", "1"}, {scheduled.Value("SN"), scheduled.Value("GID")})
    End Sub

    <Test>
    Public Sub SiteFileGeneratorRefusesALineItCannotParse()
        Dim folder As String = NewDataFolder()
        Dim list As String = Path.Combine(folder, "devices.txt")
        ' Same shape as the line in the test above, but the generator refuses this host, as its
        ' output states.
        File.WriteAllLines(list, {"VC222" & vbTab & "meter222.example.com" & vbTab & "pw222"})
        Dim advanced As frmAdvanced = OpenAdvanced(folder)
        advanced.Tabs.SelectedTab = advanced.TabPage9
        advanced.txtPathDevicesList.Text = list
        advanced.txtPathFolderAppData.Text = folder
        WhenMessageBox("Yes")
        advanced.btnGenerateSiteFiles.PerformClick()

        StringAssert.Contains("Invalid host name: meter222.example.com for device VC222", advanced.txtGenSiteFilesOutput.Text)
        ' Nothing is written for the refused device.
        Assert.IsFalse(Directory.Exists(Path.Combine(folder, "Sites", "SNVC222")))
    End Sub

    <Test>
    Public Sub ConfigurationIsBackedUpToAFileAndRestoredFromIt()
        Dim folder As String = NewDataFolder()
        ' The stand-in's data file with only a few device files, as each file takes the backup a while
        Dim meterFile As String = Path.Combine(folder, "vds3000.txt")
        ' Lines starting with file # are kept only when their second space-separated word is in
        ' the list; for example, file #181 splits to #181 and is kept, and every other line is
        ' kept as it is.
        File.WriteAllLines(meterFile, File.ReadAllLines(Path.Combine(TestContext.CurrentContext.TestDirectory, "vds3000.txt")).Where(
            Function(line) Not line.StartsWith("file #") OrElse {"#001", "#002", "#003", "#005", "#133", "#181"}.Contains(line.Split(" "c)(1))))
        ' The StandInMeter is given the trimmed file in place of its default one.
        Using meter As New StandInMeter("vds3000", meterFile)
            Dim backup As String = Path.Combine(folder, "VC12345 settings.vdsbk")
            Dim main As frmMain = Connect(meter, StartMain(folder))
            LogInAsAdministrator(main)

            ' Both watchers are armed before the menu click: the choice of Back up..., then the
            ' path for the save dialog.
            WhenShown(Of frmGetInput)(Sub(input) ChooseAndConfirm(input, "Back up..."))
            WhenFileDialog(backup)
            main.miImportExportConfig.PerformClick()
            Dim lines As String() = File.ReadAllLines(backup)
            Assert.AreEqual("VDS3000 BACKUP FILE", lines(0))
            ' In the backup, the line after #181 holds that file's content.
            Assert.AreEqual("meter@example.com", lines(Array.IndexOf(lines, "#181") + 1))

            ' The value is changed in the backup so the restore can be seen writing it to the
            ' meter.
            lines(Array.IndexOf(lines, "#181") + 1) = "restored@example.com"
            File.WriteAllLines(backup, lines)
            WhenShown(Of frmGetInput)(Sub(input) ChooseAndConfirm(input, "Restore..."))
            WhenFileDialog(backup)
            main.miImportExportConfig.PerformClick()
            Dim content As String = ""
            ' Reading #181 back from the meter shows that the edited value was sent; Trim allows
            ' for whitespace around it.
            VDSDevice.DeviceFileRead(content, "#181")
            Assert.AreEqual("restored@example.com", content.Trim())
        End Using
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' The main window started as in a new process with no command line: the test host's own
    ''' arguments are not the program's, and an earlier test's shut-down may have left an automatic
    ''' mode behind and dropped the shared file dialogs.
    ''' </summary>
    Friend Shared Function StartMain(folder As String) As frmMain
        ' These globals are set before StartMainWindow, so the window starts with an empty command
        ' line and in Manual mode.
        CommandLineText = ""
        ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual
        ' New dialogs replace shared ones that an earlier shut-down may have dropped, so
        ' WhenFileDialog has a dialog to answer.
        DialogOpenFile = New OpenFileDialog
        DialogSaveFile = New SaveFileDialog
        ' A dialog left open when a job breaks is closed after a while, so that the test fails instead of hanging
        If Rescue Is Nothing Then
            ' 90000 ms, far longer than a job in these tests, so only a dialog that is stuck gets
            ' closed.
            Rescue = New Timer With {.Interval = 90000}
            ' ToArray copies the modal forms first, because closing a form changes OpenForms while
            ' it is being walked.
            AddHandler Rescue.Tick, Sub() Array.ForEach(Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToArray(), Sub(f) f.Close())
        End If
        ' Stop then Start restarts the 90 s count from this test's start.
        Rescue.Stop()
        Rescue.Start()
        Return StartMainWindow(folder)
    End Function

    ''' <summary>Closes the test's windows, the main window last.</summary>
    Friend Shared Sub CloseWindows()
        ' Stopping Rescue first keeps it from firing between tests.
        If Rescue IsNot Nothing Then Rescue.Stop()
        ' The qualified name calls the shared helper rather than this method of the same name,
        ' which would call itself.
        TestSupport.CloseWindows()
    End Sub

    ''' <summary>The main window started on the folder, with its Advanced tools window opened from the menu.</summary>
    Private Shared Function OpenAdvanced(folder As String) As frmAdvanced
        ' Pump lets the Advanced window open; Single fails if it did not open, or opened twice.
        StartMain(folder).miAdvanced.PerformClick()
        Pump()
        Return Application.OpenForms.OfType(Of frmAdvanced)().Single()
    End Function

    ''' <summary>A VDS3000 raw profile under folder\Profile: nine 15-minute rows (two hours), 1 uncorrected and 2 corrected each.</summary>
    Private Shared Function WriteProfile(folder As String) As String
        Dim profile As String = Path.Combine(folder, "Profile", "VC12345 20250101.prf.csv")
        Directory.CreateDirectory(Path.GetDirectoryName(profile))
        ' For i from 0 to 8, the hour is i \ 4 and the minute is (i Mod 4)*15, so i=5 gives 01:15
        ' and i=8 gives 02:00.
        File.WriteAllLines(profile, {"date/time,gastemp,casetemp,gaspress,auxpress,uncorr,corr,aux1,aux2,aux3,aux4"}.Concat(
            Enumerable.Range(0, 9).Select(Function(i) String.Format("01/01/25 {0:00}:{1:00}:00,15.0,18.0,350.0,0.0,1.0,2.0,0,0,0,0", i \ 4, (i Mod 4) * 15))))
        Return profile
    End Function

    ''' <summary>Writes a CTextRecord file: one record a line, fields given as "NAME:value|NAME:value".</summary>
    Friend Shared Sub WriteRecords(filePath As String, ParamArray records As String())
        Directory.CreateDirectory(Path.GetDirectoryName(filePath))
        ' Each record becomes one line in which Chr(1) replaces each | and also opens and closes
        ' the line, so A:1|B:2 becomes Chr(1)A:1Chr(1)B:2Chr(1).
        File.WriteAllLines(filePath, records.Select(Function(r) Chr(1) & r.Replace("|", Chr(1)) & Chr(1)))
    End Sub

    Private Shared Function ReadRecord(filePath As String) As CTextRecord
        Return CTextRecord.LoadFile(filePath)
    End Function

    ''' <summary>Answers the next file dialog (Mono's own dialog form) with the given full path.</summary>
    Private Shared Sub WhenFileDialog(filePath As String)
        ' The dialog form is recognised by its full type name, which covers open and save dialogs
        ' alike.
        WhenShown(Function(f) f.GetType().FullName = "System.Windows.Forms.CommonDialog+DialogForm",
            Sub(dialog)
                ' The file-name box is taken as the first ComboBox of exactly that type that
                ' allows typed text, and the full path is put there.
                FindControls(Of ComboBox)(dialog).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = filePath
                ' Either caption is accepted, since the same helper answers both open and save
                ' dialogs.
                FindControls(Of Button)(dialog).First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
            End Sub)
    End Sub

    Private Shared Sub ChooseAndConfirm(input As frmGetInput, itemText As String)
        ' IndexOf gives -1 for text not in the list, which leaves nothing selected when OK is
        ' pressed.
        input.cbInput.SelectedIndex = input.cbInput.Items.IndexOf(itemText)
        input.btnOK.PerformClick()
    End Sub

    Private Shared Sub TypeAndConfirm(input As frmGetInput, text As String)
        input.txtInput.Text = text
        input.btnOK.PerformClick()
    End Sub

    ''' <summary>Puts the mouse on the cell and double-clicks it (the list reads the mouse position).</summary>
    Private Shared Sub DoubleClickCell(list As ListView, item As ListViewItem, column As Integer)
        Dim cell As System.Drawing.Rectangle = item.SubItems(column).Bounds
        ' The centre of the cell in the list's client coordinates; for example, a cell at left 100
        ' and width 80 gives x 140.
        Dim point As New System.Drawing.Point(cell.Left + cell.Width \ 2, cell.Top + cell.Height \ 2)
        ' PointToScreen turns the point into the screen coordinates that Cursor.Position takes.
        Cursor.Position = list.PointToScreen(point)
        ' Pump lets the cursor move be processed before the double-click is raised.
        Pump()
        ' OnMouseDoubleClick is protected, so reflection raises a left-button event with a click
        ' count of 2 at the same point.
        GetType(Control).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(list, {New MouseEventArgs(MouseButtons.Left, 2, point.X, point.Y, 0)})
    End Sub

#End Region

End Class
