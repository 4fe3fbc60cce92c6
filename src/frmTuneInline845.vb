''' <summary>
''' Provides a test form for sending single commands to a connected Inline845 device and tuning its
''' transmission timing. Load fills the command list from the Commands table and uses
''' FormInputManager to build editable timing fields and read-only counters, and HandleValueTransfer
''' moves their values to and from Inline845. btnSendCommand_Click records the start time and
''' command in GlobalData, which tmrMain_Tick reads to show elapsed time. Connecting is passed on to
''' the main form's button, and tmrControls_Tick polls that button and Inline845 to keep this form's
''' state in step.
''' </summary>
Public Class frmTuneInline845

    Private Structure StructTuneInlineGlobalData
        Public ID As Integer
        Public FormInputManager As CFormInputManager

        Public TicksCommandStart As Long
        Public Command As Byte
        Public SendingCommand As Boolean

    End Structure

    Private GlobalData As StructTuneInlineGlobalData

    Private Const KEY_MAP_INTERVAL_SEND_BYTE As String = "INTERVAL_SEND_BYTE"
    Private Const KEY_MAP_INTERVAL_BURST As String = "INTERVAL_BURST"
    Private Const KEY_MAP_MAX_BURST_COUNT As String = "MAX_BURST_COUNT"
    Private Const KEY_MAP_NUM_NULLS_PREPEND As String = "NUM_NULLS_PREPEND"
    Private Const KEY_MAP_COUNT_BURST As String = "COUNT_BURST"
    Private Const KEY_MAP_COUNT_CRC As String = "COUNT_CRC"
    Private Const KEY_MAP_COUNT_CRC_DATA As String = "COUNT_CRC_DATA"
    Private Const KEY_MAP_COUNT_INVALID_DATA As String = "COUNT_INVALID_DATA"
    Private Const KEY_MAP_COUNT_NO_RESPONSE As String = "COUNT_NO_RESPONSE"
    Private Const KEY_MAP_COUNT_SEND_COMMAND As String = "COUNT_SEND_COMMAND"

    Private Const GROUP_CONTROLS As String = "CONTROLS"
    Private Const GROUP_PERFORMANCE As String = "PERFORMANCE"

    ''' <summary>
    ''' Each row holds the command code, its short name and a description. The combo box index
    ''' matches the row index, which is how btnSendCommand_Click gets the code back.
    ''' </summary>
    Dim Commands(,) As Object = {
        {CMD845.C_RVRS, "C_RVRS", "Read version"},
        {CMD845.C_RCLK, "C_RCLK", "Read real time clock"},
        {CMD845.C_RPRS, "C_RPRS", "Read pressure"},
        {CMD845.C_RTMP, "C_RTMP", "Read temperature"},
        {CMD845.C_RCVL, "C_RCVL", "Read corrected volume"},
        {CMD845.C_RUVL, "C_RUVL", "Read uncorrected volume"},
        {CMD845.C_RSNM, "C_RSNM", "Read serial number"},
        {CMD845.C_RIMP, "C_RIMP", "Read status of imperial flags"},
        {CMD845.C_RCVSF, "C_RCVSF", "Read corrected volumne scale factor"},
        {CMD845.C_RUVSF, "C_RUVSF", "Read uncorrected volumne scale factor"},
        {CMD845.C_RPVRN, "C_RPVRN", "Read profiler version number"},
        {CMD845.C_RMSZ, "C_RMSZ", "Read profiler memory size"},
        {CMD845.C_RCFC, "C_RCFC", "Read correction factor"}
        }

    Public Delegate Sub SubTextInputHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private WithEvents FormInputManager As New CFormInputManager(gbTransmission, 20, 20)

    Private Sub frmTuneInline845_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Dim Index As Integer
        Dim CommandCount As Integer

        'Default the height:
        Dim DefaultFormHeightNonClientArea As Integer = Me.Height - Me.ClientRectangle.Height
        Dim DefaultGroupBoxHeightNonClientArea As Integer = gbTransmission.Height - gbTransmission.ClientRectangle.Height
        Dim DefaultLeft As Integer = gbTransmission.Left

        With cbCommands
            .Items.Clear()
            ' Length counts every element of the two-dimensional array, so 13 rows of 3 columns
            ' give 39, and 39 \ 3 - 1 = 12 is the last row.
            For Index = 0 To Me.Commands.Length \ 3 - 1
                .Items.Add(Me.Commands(Index, 1) & " - " & Me.Commands(Index, 2))
            Next
            .SelectedIndex = 0
        End With

        'Set up the controls:
        With FormInputManager
            ' Parent and GroupName are set before each batch of controls, so the first four
            ' controls go into gbTransmission and the six counters into gbPerformance.
            .Parent = gbTransmission
            .GroupName = GROUP_CONTROLS
            .CreateInputTextControls("Interval byte", KEY_MAP_INTERVAL_SEND_BYTE, 0, Nothing)
            .CreateInputTextControls("Interval burst", KEY_MAP_INTERVAL_BURST, 0, Nothing)
            .CreateInputTextControls("Max burst count", KEY_MAP_MAX_BURST_COUNT, 0, Nothing)
            .CreateInputTextControls("Nulls to prepend", KEY_MAP_NUM_NULLS_PREPEND, 0, Nothing)
            ' ControlCursorY is read as the bottom of the last control created, so the group box
            ' grows or shrinks to fit exactly what was added.
            gbTransmission.Height = FormInputManager.ControlCursorY + DefaultGroupBoxHeightNonClientArea

            .Parent = gbPerformance
            .GroupName = GROUP_PERFORMANCE
            .CreateOutputLabel("Burst count: ", KEY_MAP_COUNT_BURST, 0, "")
            .CreateOutputLabel("CRC errors: ", KEY_MAP_COUNT_CRC, 0, "")
            .CreateOutputLabel("CRC errors (data): ", KEY_MAP_COUNT_CRC_DATA, 0, "")
            .CreateOutputLabel("Invalid data: ", KEY_MAP_COUNT_INVALID_DATA, 0, "")
            .CreateOutputLabel("No response: ", KEY_MAP_COUNT_NO_RESPONSE, 0, "")
            .CreateOutputLabel("Total send attempts: ", KEY_MAP_COUNT_SEND_COMMAND, 0, "")
            gbPerformance.Height = FormInputManager.ControlCursorY + DefaultGroupBoxHeightNonClientArea
        End With

        ' The horizontal margin DefaultLeft is reused as the vertical gap, stacking transmission,
        ' performance and status boxes top to bottom before the form height is set to fit them.
        gbPerformance.Top = gbTransmission.Top + gbTransmission.Height + DefaultLeft
        gbStatus.Top = gbPerformance.Top + gbPerformance.Height + DefaultLeft
        With gbStatus
            Me.Height = .Top + .Height + DefaultLeft + DefaultFormHeightNonClientArea
        End With

    End Sub

    Private Sub FormInputManager_HandleValueTransfer(ByVal Key As String, ByVal IsWritingToVariable As Boolean, ByRef Value As Object, ByRef Cancel As Boolean) Handles FormInputManager.HandleValueTransfer
        ' Cancelling while disconnected stops the manager from reading or writing any value.
        If Inline845 Is Nothing Then
            'If not connected -> cancel.
            Cancel = True
            Return
        End If
        If IsWritingToVariable Then
            ' A value that cannot be converted, such as text or 300 for the byte-sized nulls
            ' count, throws in CInt or CByte and is reported back as Cancel. A write to a counter
            ' key matches no case and is silently ignored.
            Try
                Select Case Key

                        'Input: 
                    Case KEY_MAP_INTERVAL_BURST
                        Inline845.IntervalBurst = CInt(Value)

                    Case KEY_MAP_INTERVAL_SEND_BYTE
                        Inline845.IntervalSendByte = CInt(Value)

                    Case KEY_MAP_MAX_BURST_COUNT
                        Inline845.MaxCountBurstPacket = CInt(Value)

                    Case KEY_MAP_NUM_NULLS_PREPEND
                        Inline845.NumberOfNullsToPrepend = CByte(Value)

                End Select
            Catch ex As Exception
                Cancel = True
            End Try
        Else
            'Reading variables:
            Select Case Key

                    'Input: 
                Case KEY_MAP_INTERVAL_BURST
                    Value = Inline845.IntervalBurst

                Case KEY_MAP_INTERVAL_SEND_BYTE
                    Value = Inline845.IntervalSendByte

                Case KEY_MAP_MAX_BURST_COUNT
                    Value = Inline845.MaxCountBurstPacket

                Case KEY_MAP_NUM_NULLS_PREPEND
                    Value = Inline845.NumberOfNullsToPrepend

                    'Read: 
                Case KEY_MAP_COUNT_BURST
                    Value = Inline845.CountBurst

                Case KEY_MAP_COUNT_CRC
                    Value = Inline845.CountInvalidCRC

                Case KEY_MAP_COUNT_CRC_DATA
                    Value = Inline845.CountInvalidCRCData

                Case KEY_MAP_COUNT_INVALID_DATA
                    Value = Inline845.CountInvalidData

                Case KEY_MAP_COUNT_NO_RESPONSE
                    Value = Inline845.CountNoResponse

                Case KEY_MAP_COUNT_SEND_COMMAND
                    Value = Inline845.CountAttemptSendCommand

                ' An unknown key is shown as "?" instead of failing.
                Case Else
                    Value = "?"
            End Select
        End If
    End Sub

    Private Sub btnSendCommand_Click(sender As System.Object, e As System.EventArgs) Handles btnSendCommand.Click
        If Inline845 Is Nothing Then
            Return
        End If
        If Inline845.IsBusy Then
            Return
        End If
        ' The stored code is an Object, so it is converted to Byte before becoming a CMD845 value.
        Dim CommandID As CMD845 = CByte(Me.Commands(Me.cbCommands.SelectedIndex, 0))

        Dim ReturnCode As Byte
        Dim ResponseData(-1) As Byte
        Dim ErrorMessage As String = ""

        Dim DisableControls() As control = {Me.txtResponseCode, Me.txtResponseData, Me.lbResponse, Me.btnSendCommand}

        ' The response controls and the send button stay disabled while the call runs, so a second
        ' send cannot start.
        SetControlsEnabledState(DisableControls, False)

        Me.lbErrorMessage.Text = "Sending command 0x" & ReturnHexText(CByte(CommandID))
        Me.lbErrorMessage.ForeColor = Color.Blue

        ' tmrMain is enabled for the duration of the send so its Tick handler can report elapsed
        ' time using the start ticks and command stored here.
        Me.tmrMain.Enabled = True
        GlobalData.TicksCommandStart = Now.Ticks
        GlobalData.Command = CommandID

        ' The call is synchronous: the return code, response bytes and error text come back
        ' through the ByRef arguments.
        Inline845.SendCommand(CommandID, New Byte() {}, ReturnCode, ResponseData, ErrorMessage, 2, 5, 2)

        ' The end time is taken before the receive-buffer cooldown and the aux-data lookup, so the
        ' reported time covers only the send.
        Dim Ticks2 As Long = Now.Ticks

        Inline845.CooldownReceiveBuffer()

        'Get the number of bytes per packet:
        Dim PacketByteCount As Integer
        Inline845.GetCommandAuxData(CommandID, "", False, "", False, PacketByteCount)

        Me.tmrMain.Enabled = False

        ' Ticks are 100 ns units, so dividing by 10,000,000 gives seconds. For example, 32,000,000
        ' ticks becomes 3.2 and is shown as "3 sec.".
        Dim TickDelta As Double = (Ticks2 - GlobalData.TicksCommandStart) / 10000000

        Dim ResponseString As String = "Response - " & Format(TickDelta, "0") & " sec."

        Dim CountBytesFlushed As Integer = Inline845.CountReceivedBytesFlushed

        If (CountBytesFlushed > 0) Then
            ' For example, 30 flushed bytes with a 12-byte packet gives 2.5 packets. This is a
            ' floating-point division, so a packet size of 0 gives infinity instead of an
            ' exception.
            Dim PacketCount As Single = CountBytesFlushed / PacketByteCount
            ResponseString &= " Bytes flushed=" & CountBytesFlushed & " (" & Format(PacketCount, "0.0") & " packets)"
        End If

        SetControlsEnabledState(DisableControls, True)

        Me.lbResponse.Text = ResponseString
        Me.txtResponseCode.Text = "0x" & ReturnHexText(ReturnCode)
        Me.txtResponseData.Text = ReturnHexText(ResponseData, "", " ", False)
        Me.lbErrorMessage.Text = ErrorMessage
        Me.lbErrorMessage.ForeColor = Color.Red

        ' Only the performance group is refreshed, so the counters show what this send changed.
        FormInputManager.RefreshControls(gbPerformance)

    End Sub

    Private Sub tmrMain_Tick(sender As System.Object, e As System.EventArgs) Handles tmrMain.Tick
        'Make sure an error description is visible:
        Dim TickDelta As Single = (Now.Ticks - GlobalData.TicksCommandStart) / 10000000
        Dim Text As String = "Sending command 0x" & ReturnHexText(GlobalData.Command) & " (elapsed time: " & Format(TickDelta, "0") & " sec)"
        Me.lbErrorMessage.Text = Text
    End Sub

    Private Sub tmrControls_Tick(sender As System.Object, e As System.EventArgs) Handles tmrControls.Tick
        With GlobalData
            ' Mirrors the main form's button caption, so this button reads the same as the main
            ' form's connect state.
            Me.btnConnect.Text = frmMain.btnConnect.Text
            If Not Inline845 Is Nothing Then
                Me.btnSendCommand.Enabled = (Not .SendingCommand) AndAlso (Not Inline845.IsBusy)
                Me.lbStatus.Text = "Connected"
            ElseIf frmMain.btnConnect.Text = "Connect" Then
                'Not connected:
                Me.btnSendCommand.Enabled = False
                Me.lbStatus.Text = "Disconnected"
                Me.tmrControls.Enabled = False
            End If
        End With
    End Sub

    Private Sub btnConnect_Click(sender As System.Object, e As System.EventArgs) Handles btnConnect.Click
        'Why this code?
        'Because the form will disappear once connected.

        If Inline845 Is Nothing Then
            ' The expected serial number is asked for only when connecting, with the current
            ' device setting as the default. tmrControls is started so this form sees when the
            ' connection appears.
            Config.ExpectedSerialNo = InputBox("Enter expected serial number:", "Expected serial number", VDSSettings.Device.SerialNo, -1, -1)
            Me.tmrControls.Enabled = True
            BareBonesConnection = True
        Else
            BareBonesConnection = False
        End If
        ' The actual connect or disconnect is done by the main form's button, with
        ' BareBonesConnection set first so that code can read it.
        frmMain.btnConnect.PerformClick()
    End Sub

    Private Sub btnAutoTune_Click(sender As System.Object, e As System.EventArgs) Handles btnAutoTune.Click
        If Inline845 Is Nothing Then
            Exit Sub
        End If
        If Inline845.IsBusy Then
            Exit Sub
        End If
        ' The button is disabled during the synchronous auto-tune, and the performance counters
        ' are refreshed afterwards to show its results.
        Me.btnAutoTune.Enabled = False
        Inline845.AutoTuneBurstVariables("")
        FormInputManager.RefreshControls(gbPerformance)
        Me.btnAutoTune.Enabled = True
    End Sub

End Class
