' The program's resources and the forms' own resource files.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ResourceTests
    Inherits DialogWatchingFixture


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
            Connect(meter)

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
