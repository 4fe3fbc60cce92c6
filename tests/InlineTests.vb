' The Inline 845 and 846 jobs, run from the main window against the stand-in meters
' (stubs/MeterStandIn), and the framing rules they rest on. Each test turns on the 84X feature
' itself, as an accepted authentication key would, before the main window starts.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class InlineTests

    Private WithEvents DialogWatch As Timer
    ''' <summary>The texts of the message boxes the jobs showed; each was answered OK.</summary>
    Private Dialogs As New List(Of String)
    ''' <summary>What to type (or choose) in the next input dialogs, in order.</summary>
    Private Answers As New Queue(Of String)
    Private CloseSyncResult As Boolean
    Private RunningMeter As StandInMeter

    <SetUp>
    Public Sub SetUp()
        AuthenticatedFeatures.Support84X = True
        Dialogs.Clear()
        Answers.Clear()
        CloseSyncResult = False
        DialogWatch = New Timer With {.Interval = 200, .Enabled = True}
    End Sub

    <TearDown>
    Public Sub TearDown()
        DialogWatch.Dispose()
        ' The window disconnects while the meter still answers
        CloseMainWindow()
        If RunningMeter IsNot Nothing Then RunningMeter.Dispose()
        RunningMeter = Nothing
        AuthenticatedFeatures.Support84X = False
        modSettings.Config.ExpectedDeviceType = ""
        modSettings.VDSSettings.Device.SpecialConfigString = ""
    End Sub

    ' Answers the dialogs the way a user would, so that none blocks a test: a message box is noted
    ' and answered OK (else closed), an input dialog gets the next answer, the time sync result is
    ' closed.
    Private Sub DialogWatch_Tick(sender As Object, e As EventArgs) Handles DialogWatch.Tick
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If IsMessageBox(form) Then
                Dialogs.Add(MessageText(form))
                Select Case CType(form.GetType().GetField("msgbox_buttons", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form), MessageBoxButtons)
                    Case MessageBoxButtons.OK, MessageBoxButtons.OKCancel : form.DialogResult = DialogResult.OK
                    Case Else : form.Close()
                End Select
            ElseIf TypeOf form Is frmGetInput AndAlso form.Visible AndAlso Answers.Count > 0 Then
                With CType(form, frmGetInput)
                    If .txtInput.Visible Then .txtInput.Text = Answers.Dequeue() Else .cbInput.SelectedIndex = .cbInput.FindStringExact(Answers.Dequeue())
                    .btnOK.PerformClick()
                End With
            End If
        Next
        If CloseSyncResult AndAlso Global.VALRETEC.My.MyProject.Forms.frmSyncDeviceTime.btnOkCancel.Text = "OK" Then Global.VALRETEC.My.MyProject.Forms.frmSyncDeviceTime.btnOkCancel.PerformClick()
    End Sub

    ' A stand-in meter for the test; it is stopped after the main window has closed.
    Private Function StartMeter(kind As String, Optional dataFile As String = Nothing) As StandInMeter
        RunningMeter = New StandInMeter(kind, dataFile)
        Return RunningMeter
    End Function

    ' A copy of the stand-in's own data file with lines added (a later line overrides).
    Private Shared Function DataFile(kind As String, ParamArray extraLines() As String) As String
        Dim folder As String = Path.GetDirectoryName(GetType(InlineTests).Assembly.Location)
        Dim target As String = Path.Combine(NewDataFolder(), kind & ".txt")
        File.WriteAllLines(target, File.ReadAllLines(Path.Combine(folder, kind & ".txt")).Concat(extraLines))
        Return target
    End Function

    ' Connects from the main window over the Network connection type; deviceType "" detects.
    Private Shared Function Connect(meter As StandInMeter, Optional deviceType As String = "", Optional specialConfig As String = "") As frmMain
        Dim main As frmMain = StartMainWindow(NewDataFolder())
        modSettings.VDSSettings.Device.SpecialConfigString = specialConfig
        main.tbConType.SelectedIndex = 3
        main.txtConNetworkHost.Text = "127.0.0.1"
        main.txtConNetworkPort.Text = meter.Port.ToString()
        modSettings.Config.ExpectedDeviceType = deviceType
        main.btnConnect.PerformClick()
        Assert.IsTrue(WaitFor(Function() GasMeter IsNot Nothing AndAlso GasMeter.IsConnected, 90), ConnectionFailMessage)
        WaitFor(Function() main.lblConnection.Text = "Connected", 10)
        Return main
    End Function

    ' Waits until no value of the list is still to be read and returns the rows by name.
    Private Shared Function ReadList(list As ListView) As Dictionary(Of String, ListViewItem)
        WaitFor(Function() list.Items.Count > 0 AndAlso Not list.Items.Cast(Of ListViewItem).Any(Function(i) i.SubItems(1).Text = "pending read..."), 30)
        Return list.Items.Cast(Of ListViewItem).Where(Function(i) i.Text <> "").GroupBy(Function(i) i.Text).ToDictionary(Function(g) g.Key, Function(g) g.First())
    End Function

    ' A double click on a row of the list, as the user gives it.
    Private Shared Sub DoubleClickRow(list As ListView, row As ListViewItem)
        list.SelectedItems.Clear()
        row.Selected = True
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, New Object() {EventArgs.Empty})
    End Sub

    ' The Enter key in a text box.
    Private Shared Sub PressEnter(box As TextBox)
        GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, New Object() {New KeyPressEventArgs(ControlChars.Cr)})
    End Sub

#Region "Connect and identify"

    <Test>
    Public Sub DetectsAnInline845First()
        Connect(StartMeter("845"))
        Assert.IsInstanceOf(Of CInline845)(GasMeter)
        Assert.AreEqual("845123", GasMeter.SerialNumber)
        Assert.AreEqual("MTR-0845", GasMeter.ID)
        Assert.AreEqual("845", modInline845.Inline845.InstrumentTypeName)
        Assert.AreEqual("V2.10", modInline845.Inline845.FirmwareVersion)
    End Sub

    <Test>
    Public Sub DetectsAnInline846WhenNo845Answers()
        Dim meter As StandInMeter = StartMeter("846")
        ' The site's special config string shortens the 845 attempt that comes first.
        Connect(meter, "", "INTBYTE=0,INTBRST=100,CNTBRST=1")
        Assert.IsInstanceOf(Of CInline846)(GasMeter)
        Assert.IsNull(modInline845.Inline845)
        Assert.AreEqual("846001", GasMeter.SerialNumber)
        Assert.AreEqual("MTR-0001", GasMeter.ID)
    End Sub

#End Region

#Region "Device info"

    <Test>
    Public Sub ListsTheInline846DeviceInfo()
        Dim meter As StandInMeter = StartMeter("846")
        Dim main As frmMain = Connect(meter, "846")
        main.DisplayPage(PID_DEVICE_INFO)
        Dim rows As Dictionary(Of String, ListViewItem) = ReadList(main.lvDeviceInfoInline)
        Assert.AreEqual("846001", rows("Serial number").SubItems(1).Text)
        Assert.AreEqual("Battery OK", rows("Battery status").SubItems(1).Text)
        Assert.AreEqual("101.32", rows("Gas Pressure").SubItems(1).Text)
        Assert.AreEqual("kPa", rows("Gas Pressure").SubItems(2).Text)
        Assert.AreEqual("12345", rows("Corrected volume").SubItems(1).Text)
    End Sub

    <Test>
    Public Sub ListsTheInline845DeviceInfo()
        Dim meter As StandInMeter = StartMeter("845")
        Dim main As frmMain = Connect(meter, "845")
        main.DisplayPage(PID_DEVICE_INFO)
        Dim rows As Dictionary(Of String, ListViewItem) = ReadList(main.lvDeviceInfoInline)
        Assert.AreEqual("845123", rows("Serial number").SubItems(1).Text)
        Assert.AreEqual("3.6", rows("Battery").SubItems(1).Text)
        Assert.AreEqual("101.32", rows("Gas Pressure").SubItems(1).Text)
        Assert.AreEqual("kPa", rows("Gas Pressure").SubItems(2).Text)
        Assert.AreEqual("12000", rows("Uncorrected volume").SubItems(1).Text)
    End Sub

#End Region

#Region "Configuration table"

    <Test>
    Public Sub ReadsEditsAndWritesTheInline846Configuration()
        Dim meter As StandInMeter = StartMeter("846")
        Dim main As frmMain = Connect(meter, "846")
        main.DisplayPage(PID_CONFIGURATION & ".INLINE")
        Dim rows As Dictionary(Of String, ListViewItem) = ReadList(main.lvInlineConfig)
        Assert.AreEqual("0.6", rows("Specific Gravity of Gas").SubItems(1).Text)
        Assert.AreEqual("Auto", rows("Pressure").SubItems(3).Text)
        Assert.AreEqual("kPa", rows("Pressure units").SubItems(1).Text)

        Answers.Enqueue("0.65")
        Answers.Enqueue("bar")
        DoubleClickRow(main.lvInlineConfig, rows("Specific Gravity of Gas"))
        DoubleClickRow(main.lvInlineConfig, rows("Pressure units"))
        Assert.IsTrue(WaitFor(Function() rows("Specific Gravity of Gas").SubItems(1).Text = "0.65" AndAlso rows("Pressure units").SubItems(1).Text = "bar", 20), String.Join("; ", Dialogs))
    End Sub

    <Test>
    Public Sub ReadsEditsAndWritesTheInline845Configuration()
        Dim meter As StandInMeter = StartMeter("845")
        Dim main As frmMain = Connect(meter, "845")
        main.DisplayPage(PID_CONFIGURATION & ".INLINE")
        Dim rows As Dictionary(Of String, ListViewItem) = ReadList(main.lvInlineConfig)
        Assert.AreEqual("101.32", rows("Base pressure").SubItems(1).Text)
        Assert.AreEqual("kPa", rows("Base pressure").SubItems(2).Text)

        ' The device takes the password, then the new base pressure with its two decimals.
        Answers.Enqueue("1234")
        main.DisplayPage(PID_CONNECT)
        main.btnAuthenticate.PerformClick()
        main.DisplayPage(PID_CONFIGURATION & ".INLINE")
        Answers.Enqueue("101.45")
        DoubleClickRow(main.lvInlineConfig, rows("Base pressure"))
        Assert.IsTrue(WaitFor(Function() rows("Base pressure").SubItems(1).Text = "101.45", 20), rows("Base pressure").SubItems(1).Text & " " & String.Join("; ", Dialogs))

        ' A value that is not a number is refused with a message, and the old value stays
        Answers.Enqueue("0.6x")
        DoubleClickRow(main.lvInlineConfig, rows("Base pressure"))
        Assert.IsTrue(WaitFor(Function() Dialogs.Contains("Failed to set Base pressure: Failed to convert value '0.6x' to signed 32-bit integer"), 20), String.Join("; ", Dialogs))
        Assert.AreEqual("101.45", rows("Base pressure").SubItems(1).Text)
    End Sub

#End Region

#Region "Downloads"

    ' Downloads the profile and the event log since two days ago into the site folder.
    Private Shared Function Download(main As frmMain) As String()
        main.DisplayPage(PID_DOWNLOAD)
        main.dateDownProfSince.Value = Today.AddDays(-2)
        main.dateDownLogSince.Value = Today.AddDays(-2)
        main.tabDownloadContext.SelectedTab = main.tpDownProfile
        main.btnDownProfDownload.PerformClick()
        Dim profile As String = CStr(main.lbDownloadResult.Tag)
        main.tabDownloadContext.SelectedTab = main.tpDownEventLog
        main.btnDownLogDownload.PerformClick()
        Dim eventLog As String = CStr(main.lbDownloadResult.Tag)
        Assert.That(profile.Replace("\", "/"), Does.StartWith(modSettings.Config.ProfilePath.Replace("\", "/")))
        Assert.That(eventLog.Replace("\", "/"), Does.StartWith(modSettings.Config.EventLogPath.Replace("\", "/")))
        Return New String() {File.ReadAllText(profile), File.ReadAllText(eventLog)}
    End Function

    <Test>
    Public Sub DownloadsTheInline846ProfileAndEventLogIntoTheSiteFolder()
        Dim meter As StandInMeter = StartMeter("846")
        Dim texts() As String = Download(Connect(meter, "846"))
        Assert.That(texts(0), Does.Contain("846001").And.Contains("12345"))
        ' The value set event names the command from the ABUS_Cmds_846 table.
        Assert.That(texts(1), Does.Contain("Base pressure"))
    End Sub

    <Test>
    Public Sub DownloadsTheInline845ProfileAndEventLogIntoTheSiteFolder()
        Dim meter As StandInMeter = StartMeter("845")
        Dim texts() As String = Download(Connect(meter, "845"))
        Assert.That(texts(0), Does.Contain("845123").And.Contains("12345"))
        Assert.That(texts(1), Does.Contain("L_ALM_SET"))
    End Sub

#End Region

#Region "Device time"

    ' Reads the device clock on connecting, then synchronises it from the menu.
    Private Sub ReadAndSyncDeviceTime(kind As String)
        Dim meter As StandInMeter = StartMeter(kind, DataFile(kind, "clock 300"))
        Dim main As frmMain = Connect(meter, kind)
        Assert.AreEqual(300, GasMeter.DeviceTimeOffsetSec, 2)
        CloseSyncResult = True
        main.miSyncDeviceTime.PerformClick()
        Assert.AreEqual(0, GasMeter.DeviceTimeOffsetSec, 2)
        Assert.That(LastDeviceTimeSyncMessage, Does.Contain("Time difference"))
    End Sub

    <Test>
    Public Sub ReadsAndSynchronisesTheInline846Clock()
        ReadAndSyncDeviceTime("846")
    End Sub

    <Test>
    Public Sub ReadsAndSynchronisesTheInline845Clock()
        ReadAndSyncDeviceTime("845")
    End Sub

#End Region

#Region "Calibration"

    ' Goes through the calibration wizard to its pressure calibration page and sets the first point.
    Private Sub CalibratePressurePointOne(main As frmMain, point As String)
        main.DisplayPage(PID_CALIBRATION)
        main.btnCalStartFull.PerformClick()
        main.txtCalExaminer.Text = "Tester"
        main.txtCalIndexArrival.Text = "12000"
        main.btnCalArrReadings.PerformClick()
        main.btnCalNext.PerformClick()
        main.txtCalMaxPressure.Text = "700"
        main.btnCalNext.PerformClick()
        main.btnCalSkip.PerformClick()
        main.btnCalSkip.PerformClick()
        Assert.AreEqual(4, main.tabCalibration.SelectedIndex, "pressure calibration page: " & String.Join("; ", Dialogs))
        main.txtCalPressP1.Text = point
        main.btnCalPressP1.PerformClick()
    End Sub

    <Test>
    Public Sub SetsAnInline846PressureCalibrationPoint()
        Dim meter As StandInMeter = StartMeter("846")
        CalibratePressurePointOne(Connect(meter, "846"), "101.5")
        Assert.That(Dialogs, Has.Some.Contains("Successfully set first set-point"), String.Join("; ", Dialogs))
    End Sub

    <Test>
    Public Sub SetsAnInline845PressureZeroPoint()
        Dim meter As StandInMeter = StartMeter("845")
        CalibratePressurePointOne(Connect(meter, "845"), "0")
        Assert.That(Dialogs, Has.Some.Contains("Successfully set zero set-point"), String.Join("; ", Dialogs))
    End Sub

#End Region

#Region "Tuning the 845"

    ' The tuning window, opened from the Tools menu.
    Private Shared Function OpenTuning(main As frmMain) As frmTuneInline845
        main.miTuneInline845.PerformClick()
        Pump()
        Return Global.VALRETEC.My.MyProject.Forms.frmTuneInline845
    End Function

    ' The input box of the tuning window beside the given label.
    Private Shared Function TuningBox(tune As frmTuneInline845, labelText As String) As TextBox
        Dim label As Control = tune.gbTransmission.Controls.Cast(Of Control).First(Function(c) c.Text = labelText)
        Return tune.gbTransmission.Controls.OfType(Of TextBox).First(Function(c) c.Top <= label.Top + label.Height AndAlso c.Top + c.Height >= label.Top)
    End Function

    <Test>
    Public Sub TunesTheInline845AndSendsACommand()
        Dim meter As StandInMeter = StartMeter("845")
        Dim main As frmMain = Connect(meter, "845")
        Dim tune As frmTuneInline845 = OpenTuning(main)
        Dim box As TextBox = TuningBox(tune, "Interval burst")
        box.Text = "50"
        PressEnter(box)
        Assert.AreEqual(50, modInline845.Inline845.IntervalBurst)

        tune.cbCommands.SelectedIndex = 6   ' C_RSNM
        tune.btnSendCommand.PerformClick()
        Assert.AreEqual("0x8B", tune.txtResponseCode.Text)
        Assert.That(tune.txtResponseData.Text.Replace(" ", ""), Does.StartWith("00383435313233"))
        tune.Close()
    End Sub

    <Test>
    Public Sub AutoTunesTheInline845()
        Dim meter As StandInMeter = StartMeter("845")
        Dim main As frmMain = Connect(meter, "845")
        Dim tune As frmTuneInline845 = OpenTuning(main)
        modInline845.Inline845.IntervalSendByte = 20
        tune.btnAutoTune.PerformClick()
        ' Sending whole packets at once is the fastest that the stand-in answers.
        Assert.AreEqual(0, modInline845.Inline845.IntervalSendByte)
        Assert.AreEqual(1, modInline845.Inline845.CountAttemptSendCommand)
        tune.Close()
    End Sub

#End Region

#Region "Framing rules"

    <Test>
    Public Sub RefusesAnInline846ReplyWithABadChecksumAndRetries()
        Dim code As UShort
        Dim data() As Byte = {}
        Dim value As String = ""
        StartMainWindow(NewDataFolder()).tbConType.SelectedIndex = 3
        ' The sixth reply, the first after connecting, is spoilt: the packet is refused.
        Using meter As New StandInMeter("846", DataFile("846", "corrupt 6"))
            Dim device As New CInline846("", "", "", Nothing, "127.0.0.1", meter.Port.ToString())
            Assert.AreEqual(1, device.Connect())
            Assert.IsTrue(device.SendPacket(&H404US))
            Assert.AreEqual(-4, device.ReceivePacket(code, data))
            Assert.IsTrue(device.GetDeviceValue(&H404US, value, , , , True))
            Assert.AreEqual("846001", value)
            device.Close()
        End Using
        ' A spoilt reply while connecting is asked for again.
        Using meter As New StandInMeter("846", DataFile("846", "corrupt 1"))
            Dim device As New CInline846("", "", "", Nothing, "127.0.0.1", meter.Port.ToString())
            Assert.AreEqual(1, device.Connect())
            Assert.AreEqual("MTR-0001", device.ID)
            device.Close()
        End Using
    End Sub

    ' Connects the device class to an 845 stand-in whose fifth reply (the first after the four
    ' of connecting) is spoilt, and sends the command.
    Private Shared Function SendWithFifthReplySpoilt(command As modInline845.CMD845, data() As Byte) As CInline845
        Dim responseCode As Byte
        Dim responseData() As Byte = {}
        Dim errorMessage As String = ""
        Using meter As New StandInMeter("845", DataFile("845", "corrupt 5"))
            Dim device As New CInline845("", "", "", Nothing, "127.0.0.1", meter.Port.ToString())
            Assert.AreEqual(1, device.Connect())
            Assert.AreEqual(1, device.SendCommand(command, data, responseCode, responseData, errorMessage))
            device.Close()
            Return device
        End Using
    End Function

    <Test>
    Public Sub CountsAndRetriesInline845RepliesWithABadHeaderOrDataCrc()
        StartMainWindow(NewDataFolder()).tbConType.SelectedIndex = 3
        ' A reply with data (the serial number): its data check bytes are spoilt.
        Dim device As CInline845 = SendWithFifthReplySpoilt(modInline845.CMD845.C_RSNM, {})
        Assert.AreEqual(1, device.CountInvalidCRCData)
        Assert.AreEqual(0, device.CountInvalidCRC)
        Assert.AreEqual(2, device.CountAttemptSendCommand)
        ' A reply without data (a write acknowledged): its header check bytes are spoilt.
        device = SendWithFifthReplySpoilt(modInline845.CMD845.C_SFREZ, {0, 0, 0, 0})
        Assert.AreEqual(1, device.CountInvalidCRC)
        Assert.AreEqual(0, device.CountInvalidCRCData)
        Assert.AreEqual(2, device.CountAttemptSendCommand)
    End Sub

    <Test>
    Public Sub ReportsTheResponseCodeOfANakdInline846Command()
        Dim meter As StandInMeter = StartMeter("846", DataFile("846", "nak 0443 1016"))
        Dim main As frmMain = Connect(meter, "846")
        main.DisplayPage(PID_DEVICE_INFO)
        Dim row As ListViewItem = ReturnListViewItem(main.lvDeviceInfoInline, "Time zone")
        Assert.IsTrue(WaitFor(Function() row.SubItems(1).Text = "<Command is currently unavailable>", 10), row.SubItems(1).Text)
    End Sub

    <Test>
    Public Sub ReportsTheResponseCodeOfANakdInline845Command()
        Dim meter As StandInMeter = StartMeter("845", DataFile("845", "nak C1 87"))
        Dim tune As frmTuneInline845 = OpenTuning(Connect(meter, "845"))
        tune.cbCommands.SelectedIndex = 11  ' C_RMSZ
        tune.btnSendCommand.PerformClick()
        Assert.AreEqual("0x87", tune.txtResponseCode.Text)
        tune.Close()
    End Sub

    <Test>
    Public Sub SendsAnInline845BurstWithTheLeadingNullsOfTheTuningSettings()
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Dim reply() As Byte = {6, &H11, 1, modInline845.ABUS845.A_UERR, 0, 0, 0}
        Dim packet() As Byte = {0, 0, 0, 2, 0, &H11, modInline845.CMD845.C_RSNM, 0, 0, 0}
        StartMainWindow(NewDataFolder()).tbConType.SelectedIndex = 3
        CInline846.CalculateChecksum(reply, 0, 4, , , reply(5), reply(6))
        CInline846.CalculateChecksum(packet, 3, 7, , , packet(8), packet(9))
        listener.Start()
        ' Takes the copies of the packet that arrive before it answers, as a slow device would.
        Dim receiving As Threading.Tasks.Task(Of Byte()) = Threading.Tasks.Task.Run(
            Function()
                Dim received As New List(Of Byte)
                Dim buffer(255) As Byte
                Dim count As Integer
                Using client As Net.Sockets.TcpClient = listener.AcceptTcpClient()
                    Do While received.Count < 2 * packet.Length
                        count = client.GetStream().Read(buffer, 0, buffer.Length)
                        If count = 0 Then Exit Do
                        received.AddRange(buffer.Take(count))
                    Loop
                    client.GetStream().Write(reply, 0, reply.Length)
                    Threading.Thread.Sleep(300)
                End Using
                Return received.ToArray()
            End Function)
        Try
            Dim device As New CInline845("", "", "", Nothing, "127.0.0.1", CType(listener.LocalEndpoint, Net.IPEndPoint).Port.ToString())
            device.NumberOfNullsToPrepend = 3
            device.MaxCountBurstPacket = 2
            device.IntervalBurst = 100
            device.IntervalSendByte = 1
            device.Connect("", True)
            device.Close()
            Assert.AreEqual(packet.Concat(packet).ToArray(), receiving.Result)
            Assert.AreEqual(2, device.CountBurst)
        Finally
            listener.Stop()
        End Try
    End Sub

#End Region

End Class
