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
    ''' Connects the main window (started on a new data folder when none is given) over the Network
    ''' connection type to the stand-in, and waits until the device is identified.
    ''' </summary>
    Public Function Connect(meter As StandInMeter, Optional main As frmMain = Nothing) As frmMain
        ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual
        If main Is Nothing Then main = StartMainWindow(NewDataFolder())
        main.tbConType.SelectedIndex = 3
        main.txtConNetworkHost.Text = "127.0.0.1"
        main.txtConNetworkPort.Text = meter.Port.ToString()
        main.btnConnect.PerformClick()
        Assert.IsTrue(WaitFor(Function() GasMeter IsNot Nothing AndAlso GasMeter.IsConnected AndAlso ConnectedDeviceIdentified, 90), ConnectionFailMessage)
        Return main
    End Function

    ''' <summary>Gives the password to the connection page's Authenticate button.</summary>
    Public Sub Authenticate(main As frmMain, password As String)
        main.DisplayPage(PID_CONNECT)
        WhenShown(Of frmGetInput)(Sub(input)
                                      input.txtInput.Text = password
                                      input.btnOK.PerformClick()
                                  End Sub)
        main.btnAuthenticate.PerformClick()
    End Sub

    ''' <summary>Logs in with the administrator's password through the connection page's Authenticate button.</summary>
    Public Sub LogInAsAdministrator(main As frmMain)
        Authenticate(main, "admin")
        ' The main window takes up the new rights on its next tick
        Assert.IsTrue(WaitFor(Function() VDSDevice.Device.User.IsUserAdmin AndAlso Not GasMeter.PermissionChanged, 30))
    End Sub

    ''' <summary>
    ''' Runs the answer on the UI thread as soon as a form of the given type is shown (also while a
    ''' modal dialog of the program waits), once.
    ''' </summary>
    Public Sub WhenShown(Of T As Form)(answer As Action(Of T))
        WhenShown(Function(f) TypeOf f Is T, Sub(f) answer(DirectCast(f, T)))
    End Sub

    Public Sub WhenShown(isWanted As Func(Of Form, Boolean), answer As Action(Of Form))
        Dim poll As New Timer With {.Interval = 50}
        AddHandler poll.Tick,
            Sub()
                Dim shown As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso isWanted(f))
                If shown Is Nothing Then Exit Sub
                poll.Stop()
                poll.Dispose()
                answer(shown)
            End Sub
        poll.Start()
    End Sub

    ''' <summary>Presses the button of the next message box that has a button of the given text (without "&amp;").</summary>
    Public Sub WhenMessageBox(buttonText As String)
        Dim button As Func(Of Form, Button) = Function(box) FindControls(Of Button)(box).FirstOrDefault(Function(b) b.Text.Replace("&", "") = buttonText)
        WhenShown(Function(f) IsMessageBox(f) AndAlso button(f) IsNot Nothing, Sub(box) button(box).PerformClick())
    End Sub

    Public Function IsMessageBox(form As Form) As Boolean
        Return form.GetType().Name = "MessageBoxForm"
    End Function

    ''' <summary>The text of a message box (Mono's MessageBoxForm).</summary>
    Public Function MessageText(box As Form) As String
        Dim text As Reflection.FieldInfo = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(text Is Nothing, box.Text, CStr(text.GetValue(box)))
    End Function

    ''' <summary>
    ''' A guard against a message box that no test answers, which would hold the test for ever: one
    ''' that stays up longer than the given time is noted in the list and answered with its first button.
    ''' </summary>
    Public Function StartMessageBoxGuard(seconds As Integer, unanswered As List(Of String)) As Timer
        Dim shownSince As New Dictionary(Of Form, Date)
        Dim guard As New Timer With {.Interval = 250}
        AddHandler guard.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso IsMessageBox(f)).ToArray()
                    If Not shownSince.ContainsKey(box) Then shownSince(box) = Now
                    If (Now - shownSince(box)).TotalSeconds > seconds Then
                        unanswered.Add(MessageText(box))
                        FindControls(Of Button)(box).First().PerformClick()
                    End If
                Next
            End Sub
        guard.Start()
        Return guard
    End Function

    Public Function FindControls(Of T As Control)(parent As Control) As IEnumerable(Of T)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) If(TypeOf c Is T, {DirectCast(c, T)}, {}).Concat(FindControls(Of T)(c)))
    End Function

    ''' <summary>Brings the tab page that holds the control to the front, so that it can be clicked.</summary>
    Public Sub ShowPageOf(control As Control)
        Dim page As Control = control
        Do Until TypeOf page Is TabPage
            page = page.Parent
        Loop
        CType(page.Parent, TabControl).SelectedTab = CType(page, TabPage)
        Pump()
    End Sub

    ''' <summary>Closes the windows the test left open, then the main window.</summary>
    Public Sub CloseWindows()
        For Each window As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is frmMain).ToArray()
            window.Close()
        Next
        CloseMainWindow()
    End Sub

    ''' <summary>
    ''' The base of the fixtures whose jobs may show a message box: each is noted in Dialogs and
    ''' closed, so that it cannot block the test.
    ''' </summary>
    Public MustInherit Class DialogWatchingFixture
        Private WithEvents DialogWatch As Timer
        Protected Dialogs As New List(Of String)

        <SetUp>
        Public Sub WatchDialogs()
            Dialogs.Clear()
            DialogWatch = New Timer With {.Interval = 200, .Enabled = True}
        End Sub

        Private Sub DialogWatch_Tick(sender As Object, e As EventArgs) Handles DialogWatch.Tick
            For Each form As Form In Application.OpenForms.Cast(Of Form)().Where(AddressOf IsMessageBox).ToArray()
                Dialogs.Add(MessageText(form))
                form.Close()
            Next
        End Sub

        <TearDown>
        Public Sub StopWatchingDialogs()
            DialogWatch.Dispose()
            CloseMainWindow()
        End Sub
    End Class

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
