' Issue 7: the program's resources and the forms' own resource files.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ResourceTests

    Private WithEvents DialogWatch As Timer
    Private Dialogs As New List(Of String)

    <SetUp>
    Public Sub SetUp()
        Dialogs.Clear()
        DialogWatch = New Timer With {.Interval = 200, .Enabled = True}
    End Sub

    ' A message box that a job shows is noted and closed, so that it cannot block the test.
    Private Sub DialogWatch_Tick(sender As Object, e As EventArgs) Handles DialogWatch.Tick
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If form.GetType().Name = "MessageBoxForm" Then
                Dialogs.Add(CStr(form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)))
                form.Close()
            End If
        Next
    End Sub

    <TearDown>
    Public Sub TearDown()
        DialogWatch.Dispose()
        CloseMainWindow()
    End Sub

    <Test>
    Public Sub QuestionMarkOnTheCommandLinePrintsTheUsageAndExits()
        Dim console As New StringWriter
        Dim consoleBefore As TextWriter = System.Console.Out
        Try
            System.Console.SetOut(console)
            StdOut = Nothing
            CommandLineText = "?"
            Dim main As frmMain = StartMainWindow(NewDataFolder())
            ' The main window's timer runs the command line: usage, then exit with code 1
            Assert.IsTrue(WaitFor(Function() main.IsDisposed, 20), String.Join(" | ", Dialogs))
            Assert.AreEqual(1, Environment.ExitCode)
            Dim output As String = console.ToString()
            ' It describes the switches that the command line parser takes
            For Each switch As String In {"-sn", "-modem", "-net", "-pwd", "-tmp", "-dwn", "pe<yyyymmdd>", "?"}
                StringAssert.Contains(switch, output)
            Next
        Finally
            System.Console.SetOut(consoleBefore)
            StdOut = Nothing
            Environment.ExitCode = 0
            CommandLineText = ""
            SetModeAutomaticOperation(EnumAutoOperationModeConstants.Manual)
        End Try
    End Sub

    <Test>
    Public Sub CalibrationReportFromACalFileHasNoTokenLeft()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = StartMainWindow(NewDataFolder())
            main.tbConType.SelectedIndex = 3
            main.txtConNetworkHost.Text = "127.0.0.1"
            main.txtConNetworkPort.Text = meter.Port.ToString()
            main.btnConnect.PerformClick()
            Assert.IsTrue(WaitFor(Function() GasMeter IsNot Nothing AndAlso GasMeter.IsConnected AndAlso ConnectedDeviceIdentified, 90), ConnectionFailMessage)

            ' The calibration record of the connected meter, saved as a .cal file
            Dim path As String = IO.Path.Combine(NewDataFolder(), "visit.cal")
            Assert.Greater(New CCalibration(GasMeter).SaveToFile(path), 0)

            ' The report window builds its text from the .cal file
            CalibFilePath = path
            Using report As New frmReport
                report.Show()
                Dim reportText As String = report.txtReport.Text
                StringAssert.Contains(VDSSettings.Device.SerialNo, reportText)
                StringAssert.DoesNotMatch("\$[A-Z_]+\$", reportText)
            End Using
        End Using
    End Sub

    <Test>
    Public Sub FormsWithTheirOwnResourcesOpen()
        Dim forms() As Func(Of Form) = {
            Function() New frmAdvanced, Function() New frmCopyProtection, Function() New frmDevicesSummary,
            Function() New frmFileTransfer, Function() New frmGetInput, Function() New frmImportExportConfg,
            Function() New frmLog, Function() New frmSchedule, Function() New frmTemplateReportManager,
            Function() New frmTuneInline845, Function() New frmTwoPointCalib, Function() New frmNotResponding,
            Function() New frmUploaderFirmware}
        For Each create As Func(Of Form) In forms
            Using form As Form = create()
                Assert.IsNotNull(form.Icon, form.Name)
            End Using
        Next
    End Sub

End Class
