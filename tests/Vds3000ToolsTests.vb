' The VDS3000 tools run against the stand-in meter: the test e-mail/SMS form, the Advanced window's
' console, device-file backup and restore, batch-file download, file transfer and firmware upload,
' and the command-line download through the program's own automatic-operation queue.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class Vds3000ToolsTests

    ' A message box that nobody answers would hold the test for ever: the guard closes one that
    ' stays up for 10 s, and the test fails with its text.
    Private Guard As Timer
    Private Unanswered As List(Of String)

    <SetUp>
    Public Sub SetUp()
        Unanswered = New List(Of String)
        Guard = StartMessageBoxGuard(10, Unanswered)
    End Sub

    <TearDown>
    Public Sub TearDown()
        Guard.Dispose()
        For Each window As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is frmMain).ToArray()
            window.Close()
        Next
        ' The command line leaves the program in its automatic mode and sets the process exit code
        CommandLineText = Nothing
        SetModeAutomaticOperation(EnumAutoOperationModeConstants.Manual)
        Environment.ExitCode = 0
        CloseMainWindow()
        If Unanswered.Count > 0 Then Assert.Fail("Message box left unanswered: " & String.Join(" / ", Unanswered))
    End Sub

    <Test>
    Public Sub TestEmailSmsFormSendsEachTestThroughTheMeter()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            Dim refused As String = Nothing, results() As String = Nothing
            WhenShown(Of frmTestEmailSMS)(
                Sub(form)
                    ' The meter refuses the number: its reason is shown
                    form.txtMobileNumber.Text = "04OO"
                    form.btnTestSMS.PerformClick()
                    refused = form.lbTestResultSMS.Text
                    form.txtMobileNumber.Text = "0400111222"
                    form.txtEmailAddress.Text = "operator@example.com"
                    form.btnTestAll.PerformClick()
                    results = {form.lbTestResultSMS.Text, form.lbTestResultEmail.Text, form.lbTestResultSync.Text}
                    form.Close()
                End Sub)
            main.miTestEmailSMS.PerformClick()
            Assert.AreEqual("Failed: invalid recipient '04OO'.", refused)
            CollectionAssert.AreEqual({"Successfully sent SMS.", "Successfully sent EMAIL.", "Successfully sent RTS."}, results)
            Assert.AreEqual("Successfully sent.", main.lbTestResultSMS.Text)
            Assert.AreEqual("0400111222", SettingsTestsTextRecord.Value("TSTSMS", ""))
        End Using
    End Sub

    <Test>
    Public Sub ConsoleSendsACommandAndShowsTheReply()
        Using meter As New StandInMeter("vds3000")
            Dim advanced As frmAdvanced = OpenAdvanced(Connect(meter))
            ShowPageOf(advanced.txtCommand)
            advanced.txtCommand.Text = "si"
            PressKey(advanced.txtCommand, Keys.Enter)
            StringAssert.Contains("[SENT]", advanced.txtConsole.Text)
            StringAssert.Contains("[VDS3000 v4.251]; SN=VC12345", advanced.txtConsole.Text)
        End Using
    End Sub

    <Test>
    Public Sub FileExplorerBacksUpDeviceFilesAndRestoresOne()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            LogInAsAdministrator(main)
            Dim advanced As frmAdvanced = OpenAdvanced(main)
            ShowPageOf(advanced.lvFiles)
            ' The list reads every file of the meter; more than 17 (where Mono's list once stopped) are enough here
            Dim cancel As New Timer With {.Interval = 50}
            AddHandler cancel.Tick, Sub() If advanced.lvFiles.Items.Count >= 18 Then cancel.Stop() : advanced.btnCancel.PerformClick()
            cancel.Start()
            advanced.btnRefresh.PerformClick()
            cancel.Dispose()
            Assert.GreaterOrEqual(advanced.lvFiles.Items.Count, 18)
            Dim item As ListViewItem = advanced.lvFiles.Items(3)
            Dim name As String = item.Text, backup As String = item.SubItems(1).Text.Replace("\r", vbCr).Replace("\n", vbLf)

            Assert.AreEqual(1, VDSDevice.DeviceFileWrite("changed", name))
            item.Selected = True
            WhenMessageBox("OK")
            PressKey(advanced.txtFileData, Keys.Enter)
            StringAssert.StartsWith(backup & vbCrLf & "[CRC:", VDSDevice.SendCommand("ft" & name, IsolateResponseChars:=True, SuppressCaching:=True))
        End Using
    End Sub

    <Test>
    Public Sub BatchFilesDownloadToTheDataFolder()
        Using meter As New StandInMeter("vds3000")
            Dim advanced As frmAdvanced = OpenAdvanced(Connect(meter))
            ShowPageOf(advanced.btnSaveBatchFiles)
            WhenMessageBox("Yes")
            Dim message As String = Nothing
            WhenShown(Function(f) IsMessageBox(f) AndAlso Not MessageText(f).StartsWith("Are you sure"),
                      Sub(box)
                          message = MessageText(box)
                          FindControls(Of Button)(box).First().PerformClick()
                      End Sub)
            advanced.btnSaveBatchFiles.PerformClick()
            Assert.AreEqual("Batch files successfully saved to:" & vbNewLine & PathBatchFiles, message)
            Assert.IsTrue(File.Exists(PathBatchFiles))
            Dim lines() As String = File.ReadAllLines(PathBatchFiles, Text.Encoding.GetEncoding(1252))
            Assert.AreEqual(12, lines.Length)
            CollectionAssert.Contains(lines, "bstrt|si sa ys")
        End Using
    End Sub

    <Test>
    Public Sub FileTransferUploadsAFileByXModem()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            LogInAsAdministrator(main)
            Dim source As String = Path.Combine(NewDataFolder(), "notes.txt")
            ' 152 bytes: two whole 76-byte blocks, so no padding is sent or counted in the CRC
            Dim text As String = String.Join(vbCr, Enumerable.Range(1, 20).Select(Function(i) "line " & i)) & vbCr & "."
            File.WriteAllText(source, text)
            Dim advanced As frmAdvanced = OpenAdvanced(main)
            ShowPageOf(advanced.btnLoadUploader)
            Dim result As String = Nothing
            WhenShown(Of frmFileTransfer)(
                Sub(transfer)
                    transfer.txtPathSource.Text = source
                    transfer.txtDestFilename.Text = "notes"
                    WhenMessageBox("OK")
                    transfer.btnUpload.PerformClick()
                    WhenMessageBox("OK")
                    WaitFor(Function() transfer.btnUpload.Enabled, 60)
                    result = transfer.lbProgress.Text
                    transfer.Close()
                End Sub)
            advanced.btnLoadUploader.PerformClick()
            Assert.AreEqual("Successfully uploaded file.", result)
            Dim content As String = ""
            Assert.AreEqual(1, VDSDevice.DeviceFileRead(content, "notes"))
            Assert.AreEqual(text, content.Replace(vbCrLf, vbCr))
        End Using
    End Sub

    <Test>
    Public Sub FirmwareUploadInstallsTheFileFromTheAdvancedWindow()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            LogInAsAdministrator(main)
            Dim firmware As String = Path.Combine(NewDataFolder(), "firmware.bin")
            File.WriteAllBytes(firmware, Enumerable.Range(0, 300).Select(Function(i) CByte(i Mod 256)).ToArray())
            Dim advanced As frmAdvanced = OpenAdvanced(main)
            ShowPageOf(advanced.txtFMFile)
            advanced.txtFMFile.Text = firmware
            Dim message As String = Nothing
            WhenShown(Of frmUploaderFirmware)(
                Sub(uploader)
                    ' No snapshot of the readings
                    WhenMessageBox("No")
                    uploader.btnUpdate.PerformClick()
                    WaitFor(Function() uploader.btnUpdate.Text = "Finish", 60)
                    message = uploader.lbUpdateMessage.Text
                    uploader.btnUpdate.PerformClick()
                End Sub)
            advanced.btnFMInstall.PerformClick()
            StringAssert.StartsWith("New firmware has been successfully installed!", message)
        End Using
    End Sub

    <Test>
    Public Sub CommandLineDownloadsProfileAndEventLogAndExitsWithCode0()
        Using meter As New StandInMeter("vds3000")
            Dim folder As String = NewDataFolder()
            Dim output As String = RunCommandLine(folder, "-net 127.0.0.1:" & meter.Port & " -dwn p e", 120)
            Assert.AreEqual(0, Environment.ExitCode, output)
            StringAssert.Contains("Successfully downloaded profile data to [", output)
            StringAssert.Contains("Successfully downloaded event log data to [", output)
            Dim saved() As String = Directory.GetFiles(Path.Combine(folder, "Sites"), "*.*", SearchOption.AllDirectories)
            Assert.IsTrue(saved.Any(Function(f) f.Contains("VC12345") AndAlso f.EndsWith(EXT_PROFILE)), String.Join(", ", saved))
            Assert.IsTrue(saved.Any(Function(f) f.Contains("VC12345") AndAlso f.EndsWith(EXT_EVENTLOG)), String.Join(", ", saved))

            ' A password the meter refuses ends the run before any download
            folder = NewDataFolder()
            output = RunCommandLine(folder, "-net 127.0.0.1:" & meter.Port & " -pwd wrongpw -dwn p1 e2", 120)
            Assert.AreEqual(1, Environment.ExitCode, output)
            StringAssert.Contains("Password invalid", output)
            ' ReturnDevicePath remembers the first run's device folder for the life of the process, so
            ' a download here would be saved there: the run's own report shows that none was made
            StringAssert.DoesNotContain("Successfully downloaded", output)
        End Using
    End Sub

    <Test>
    Public Sub CommandLineWithABadArgumentPrintsTheUsageAndExitsWithCode1()
        Dim usage As String = ReturnUsageText().Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)(0)
        ' A switch the program does not know
        Dim output As String = RunCommandLine(NewDataFolder(), "-net 127.0.0.1:1 -dwn p -retry 3", 30)
        Assert.AreEqual(1, Environment.ExitCode, output)
        StringAssert.Contains("Unexpected character sequence(s) detected:", output)
        StringAssert.Contains(usage, output)

        ' A device that no site file knows: the run ends at once, without waiting for the watchdog
        output = RunCommandLine(NewDataFolder(), "-sn999 -dwn p1", 30)
        Assert.AreEqual(1, Environment.ExitCode, output)
        StringAssert.Contains("No modem number, or network host & port, could be established for device: 999", output)
    End Sub

#Region "Helpers"

    Private Shared Function OpenAdvanced(main As frmMain) As frmAdvanced
        main.miAdvanced.PerformClick()
        Pump()
        Return Application.OpenForms.OfType(Of frmAdvanced)().Single()
    End Function

    ''' <summary>The key as the box gets it from the keyboard (its KeyUp event).</summary>
    Private Shared Sub PressKey(box As Control, key As Keys)
        GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New KeyEventArgs(key)})
    End Sub

    ''' <summary>
    ''' Starts the program as its start-up does with the command line (behind the check), lets the
    ''' main timer drain the automatic-operation queue until the program closes its main window, and
    ''' returns what it wrote to standard output and error. The exit code is Environment.ExitCode.
    ''' </summary>
    Private Shared Function RunCommandLine(folder As String, commandLine As String, seconds As Integer) As String
        Dim written As New StringWriter
        Dim stdOutWas As TextWriter = Console.Out, stdErrWas As TextWriter = Console.Error
        Console.SetOut(written)
        Console.SetError(written)
        StdOut = Nothing
        StdErr = Nothing
        Try
            CommandLineText = commandLine
            Dim main As frmMain = StartMainWindow(folder)
            Assert.IsTrue(WaitFor(Function() main.IsDisposed OrElse Not main.Visible, seconds), written.ToString())
        Finally
            Console.SetOut(stdOutWas)
            Console.SetError(stdErrWas)
            StdOut = Nothing
            StdErr = Nothing
        End Try
        Return written.ToString()
    End Function

#End Region

End Class
