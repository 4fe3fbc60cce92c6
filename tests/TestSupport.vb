' Shared by the tests: a data folder of its own for each test, the main window started behind the
' copy-protection check, and a stand-in meter (stubs/MeterStandIn) on a free port of 127.0.0.1.
Public Module TestSupport

    ''' <summary>A new empty folder under the system's temporary folder.</summary>
    Public Function NewDataFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "valretec-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' The program's main window (its default instance, which the modules use), started behind the
    ''' copy-protection check on the given data folder and shown. A test that drives the command line
    ''' sets CommandLineText before it calls this.
    ''' </summary>
    Public Function StartMainWindow(dataFolder As String) As frmMain
        Dim main As frmMain = Global.VALRETEC.My.MyProject.Forms.frmMain
        main.PathAppData = dataFolder
        ' The test host's own arguments are not the program's command line
        If CommandLineText Is Nothing Then CommandLineText = ""
        main.StartAfterAuthentication()
        main.Show()
        Pump()
        Return main
    End Function

    ''' <summary>Closes the main window so that the next test gets a new default instance.</summary>
    Public Sub CloseMainWindow()
        If Global.VALRETEC.My.MyProject.Forms.frmMain IsNot Nothing Then Global.VALRETEC.My.MyProject.Forms.frmMain.Close()
        Global.VALRETEC.My.MyProject.Forms.frmMain = Nothing
        CommandLineText = Nothing
        Pump()
    End Sub

    ''' <summary>Lets the window handle its messages and timers for the given time.</summary>
    Public Sub Pump(Optional milliseconds As Integer = 50)
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Now < until
    End Sub

    ''' <summary>Pumps messages until the condition holds or the time runs out; returns the condition.</summary>
    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 60) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do Until condition() OrElse Now > until
            Pump()
        Loop
        Return condition()
    End Function

    ''' <summary>
    ''' A stand-in meter (stubs/MeterStandIn) started as its own process on a free port of 127.0.0.1,
    ''' playing kind "vds3000", "846" or "845" from its data file (its default one when none is given).
    ''' </summary>
    Public Class StandInMeter
        Implements IDisposable

        Public ReadOnly Port As Integer
        Private ReadOnly Meter As Process

        Public Sub New(kind As String, Optional dataFile As String = Nothing)
            Dim folder As String = Path.GetDirectoryName(GetType(StandInMeter).Assembly.Location)
            If dataFile Is Nothing Then dataFile = Path.Combine(folder, kind & ".txt")
            Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" {1} 0 ""{2}""", Path.Combine(folder, "MeterStandIn.exe"), kind, dataFile))
            info.UseShellExecute = False
            info.RedirectStandardOutput = True
            Meter = Process.Start(info)
            Dim line As String = Meter.StandardOutput.ReadLine()
            Port = CInt(line.Substring(line.LastIndexOf(":"c) + 1))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not Meter.HasExited Then Meter.Kill()
            Meter.Dispose()
        End Sub
    End Class

End Module
