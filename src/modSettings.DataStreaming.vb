' Reads and writes device settings for three configuration pages: report column layout, alarm
' status and data streaming. The load routines work in two phases. A call with an empty ContextID
' queues device file reads on VDSDevice.CommandScheduler, and each later call carries one file's
' ID in ContextID, with Response used only when ReturnCode is 1. Report columns live in the shared
' Settings_ReportColumns array, which SyncConfigReportControls mirrors into a checked list box.
' That box's Tag holds a snapshot of the checked items, which the save routine compares against to
' decide whether anything changed. Streaming saves validate the form in stages, queue changed
' files in a static list and check the profiler intervals before streaming is switched on.
Imports System.Deployment.Application
Imports VALRETEC.modGlobal
Partial Module modSettings

#Region "  Multi-step Commands  "

#End Region


    ''' <summary>
    ''' Gives column position IndexNo to every still-disabled entry whose FieldKey matches and whose
    ''' SubKey matches case-insensitively or is empty, then enables it. An enabled entry is never
    ''' matched again, so a field code that appears twice lands on a second entry only if one
    ''' exists. An entry with an empty SubKey takes on the device's sub-code.
    ''' </summary>
    Private Sub ReportFormat_UpdateColumn(FieldCode As String, SubCode As String, IndexNo As Integer)
        Dim i As Integer
        For i = 0 To Settings_ReportColumns.Length - 1
            With Settings_ReportColumns(i)
                If .Enabled = False Then
                    If .FieldKey = FieldCode And (.SubKey.ToLower = SubCode.ToLower Or .SubKey = "") Then
                        .Index = IndexNo  '- column number
                        .Enabled = True
                        .SubKey = SubCode
                    End If
                End If
            End With
        Next
    End Sub

    Public Const VDS_FILE_HTTP_TRANSMIT_CALCATRON_PASSKEY = "#231"

    ''' <summary>
    ''' When ContextID is empty, queues the reads. Each later callback passes its scheduled ID in
    ''' ContextID, and ReturnCode 1 marks a successful read. Otherwise Data is treated as empty, so
    ''' a failed read parses as the default ",w" with no columns.
    ''' </summary>
    Public Sub LoadConfigReportFormatPage(Optional ContextID As String = "", Optional Response As String = "", Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)
        If IsRunningOk() Then
            Dim Data As String
            Dim Index As Integer
            Dim FileData, Separator, LineEnd, FieldCode, SubCode As String
            Dim ColumnNo As Integer
            If ContextID.Length = 0 Then
                ' The initialise step is queued ahead of the file read, so its callback, which
                ' runs ReportFormat_Init, is scheduled before the parsing case below.
                VDSDevice.CommandScheduler.GroupID = CSG_REPORT
                VDSDevice.CommandScheduler.ScheduleCommand("", CSID_INITIALISE, "", "", "")
                ScheduleDeviceFileReads(VDSDevice.CommandScheduler, New String() {VDS_FILE_REPORT_FORMAT}, "Reading report settings...", "", VDS_FILE_BATCH_REPORT)
            Else
                If ReturnCode = 1 Then
                    Data = Response
                Else
                    Data = ""
                End If
                Select Case ContextID
                    Case CSID_INITIALISE
                        ReportFormat_Init()
                    Case VDS_FILE_REPORT_FORMAT
                        FileData = Data
                        If FileData Is Nothing Then FileData = ""
                        ' Layout: character 0 is the separator, character 1 is the line-end flag
                        ' ('w' gives CRLF, anything else gives CR), and then come field/sub-code
                        ' pairs. Missing or one-character data becomes ",w", so the loop below
                        ' runs zero times.
                        If FileData.Length < 2 Then FileData = ",w"
                        Separator = FileData.Substring(0, 1)
                        LineEnd = FileData.Substring(1, 1)
                        If LineEnd.ToLower = "w" Then
                            LineEnd = vbCrLf
                        Else
                            LineEnd = vbCr
                        End If
                        ColumnNo = 0
                        ' Reads two characters per step from index 2. For ",wAbCd" (length 6),
                        ' Index is 2 and then 4, giving pair (A,b) as column 0 and (C,d) as column
                        ' 1. With an odd length, the final lone character is ignored because the
                        ' upper bound is Length-2.
                        For Index = 2 To FileData.Length - 2 Step 2
                            FieldCode = FileData.Substring(Index, 1)
                            SubCode = FileData.Substring(Index + 1, 1)
                            ReportFormat_UpdateColumn(FieldCode, SubCode, ColumnNo)
                            ColumnNo = ColumnNo + 1
                        Next
                        ' The group box is enabled only after the file data has been parsed and
                        ' shown.
                        SyncConfigReportControls()
                        My.Forms.frmMain.gbConfigReportFormat.Enabled = True
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the checked list in column order from Settings_ReportColumns, with each item's
    ''' check state taken from Enabled. For indices {1, -1, 0}, ColumnCount becomes 2. The index-0
    ''' and index-1 entries are added first, and the -1 entry is appended and given Index 2.
    ''' </summary>
    Private Sub SyncConfigReportControls()
        Dim Row, Col As Integer
        Dim ItemCount As Integer = 0
        Dim ColumnCount As Integer = 0
        Dim Total As Integer
        With My.Forms.frmMain.cbConfReportColumns
            Total = Settings_ReportColumns.Length
            .Items.Clear()
            For Row = 0 To Total - 1
                ' Keeps a running maximum, so ColumnCount ends as the highest Index plus 1.
                ' Entries with Index -1 leave it unchanged.
                If Not (Settings_ReportColumns(Row).Index < ColumnCount) Then ColumnCount = Settings_ReportColumns(Row).Index + 1
            Next
            For Row = 0 To ColumnCount - 1
                For Col = 0 To Total - 1
                    If Settings_ReportColumns(Col).Index = Row Then
                        .Items.Add(Settings_ReportColumns(Col).Title, Settings_ReportColumns(Col).Enabled)
                        ItemCount = ItemCount + 1
                    End If
                Next
            Next
            ' Entries that have no column yet go at the end, and each is given the next list
            ' position as its Index. When indices run from 0 with no gaps, list position then
            ' equals Index, which SaveConfigReportFormatPage relies on when it maps checked items
            ' back to entries.
            For Col = 0 To Total - 1
                If Settings_ReportColumns(Col).Index = -1 Then
                    .Items.Add(Settings_ReportColumns(Col).Title, Settings_ReportColumns(Col).Enabled)
                    Settings_ReportColumns(Col).Index = ItemCount
                    ItemCount = ItemCount + 1
                End If
            Next
            ' Snapshot of the checked titles as comma-joined text. The save routine compares the
            ' live list against it to detect edits.
            .Tag = ReturnText_CheckedListBoxCheckedItems(My.Forms.frmMain.cbConfReportColumns, ",", 0, "")
        End With
    End Sub

    ''' <summary>
    ''' Does nothing, with no message, unless the checked set differs from the Tag snapshot. The
    ''' checked items, in list order, decide the device's column order. For example, if items 0 and
    ''' 2 are checked with keys A/b and C/d, the format becomes ",wAbCd" and the headers become
    ''' "TitleA,TitleC".
    ''' </summary>
    Public Sub SaveConfigReportFormatPage()
        If Not IsRunningOk() Then Exit Sub
        If IsRunningOk() Then
            If CStr(My.Forms.frmMain.cbConfReportColumns.Tag) <> ReturnText_CheckedListBoxCheckedItems(My.Forms.frmMain.cbConfReportColumns, ",", 0, "") Then
                Dim Result, Item, Col As Integer
                Dim FormatText As String = ",w"
                Dim HeaderText As String = ""
                For Col = 0 To Settings_ReportColumns.Length - 1
                    ' All entries are disabled first, so that only the checked items end up
                    ' enabled.
                    Settings_ReportColumns(Col).Enabled = False
                Next
                With My.Forms.frmMain.cbConfReportColumns
                    For Item = 0 To .Items.Count - 1
                        If .GetItemChecked(Item) Then
                            For Col = 0 To Settings_ReportColumns.Length - 1
                                With Settings_ReportColumns(Col)
                                    ' Finds the entry whose Index equals the list position. Exit
                                    ' For stops at the first match.
                                    If .Index = Item Then
                                        FormatText = FormatText & .FieldKey & .SubKey
                                        HeaderText = HeaderText & .Title & ","
                                        .Enabled = True
                                        Exit For
                                    End If
                                End With
                            Next
                        End If
                    Next
                End With
                ' Drops the trailing comma. If nothing is checked, the header is empty and the
                ' format is ",w", which the load routine reads as no columns.
                If HeaderText.EndsWith(",") Then HeaderText = HeaderText.TrimEnd(","c)
                ' Headers are written before the format file. A result below 1 from either write
                ' jumps to SaveFailed, skipping the resync and the Tag refresh.
                Result = VDSDevice.DeviceFileWrite(HeaderText, VDS_FILE_REPORT_HEADERS, False, 0)
                If Result < 1 Then GoTo SaveFailed
                Result = VDSDevice.DeviceFileWrite(FormatText, VDS_FILE_REPORT_FORMAT, False, 0)
                If Result < 1 Then GoTo SaveFailed
                ' Rebuilding from the updated Enabled flags and then refreshing the Tag makes a
                ' repeated save with no edits a no-op.
                SyncConfigReportControls()
                My.Forms.frmMain.cbConfReportColumns.Tag = ReturnText_CheckedListBoxCheckedItems(My.Forms.frmMain.cbConfReportColumns, ",", 0, "")
                AppMsgBox("Successfully saved report format data", MsgBoxStyle.Information, "")
            End If
        End If
        Exit Sub
' Reached only by GoTo. The Exit Sub above keeps the success path out of it.
SaveFailed:
        MsgBox("Failed to update report formation configuration data! Please make sure the device is connected and then try again.", MsgBoxStyle.Critical)
    End Sub

    ''' <summary>
    ''' Appends desc in regular font, then looks up "id:" in the response. The value is the text
    ''' after the colon, cut at the first CR or LF found past position 0 and then trimmed. For "GTH:
    ''' unset" followed by CRLF, the value is "unset", which stays in regular font; any other value
    ''' is bold. Returns False and writes a bold error line when the id is absent.
    ''' </summary>
    Public Function AddAlarmText(rtb As RichTextBox, id As String, desc As String, instring As String) As Boolean
        rtb.SelectionFont = New Font("Microsoft Sans Serif", 12, FontStyle.Regular)
        rtb.AppendText(desc)
        If instring.IndexOf(id & ":") < 0 Then
            rtb.SelectionFont = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
            rtb.AppendText("ERROR READING ALARM" & vbCrLf)
            Return False
        Else
            Dim Value As String = instring.Substring(instring.IndexOf(id & ":") + Len(id) + 1)
            If Value.IndexOf(vbCr) > 0 Then Value = Value.Substring(0, Value.IndexOf(vbCr))
            If Value.IndexOf(vbLf) > 0 Then Value = Value.Substring(0, Value.IndexOf(vbLf))
            Value = Trim(Value)
            ' When the value is "unset", SelectionFont keeps the regular font set at the top of
            ' the function.
            If Value <> "unset" Then rtb.SelectionFont = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
            rtb.AppendText(Value & vbCrLf)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sends "ar" up to three times. An empty response ends the routine at once and leaves the
    ''' "refreshing..." text in place.
    ''' </summary>
    Public Sub RefreshAlarmStatus()
        Dim rtb As RichTextBox = My.Forms.frmMain.rtbAlarmStatus
        rtb.Text = "refreshing..."
        ' Lets the placeholder text paint before the blocking device command.
        Application.DoEvents()
        For Attempt As Integer = 1 To 3
            Dim AlarmResponse As String = VDSDevice.SendCommand("ar", False, False, False, False, False, False, vbCr, "", 0, False)
            If AlarmResponse.Length = 0 Then Exit Sub
            My.Forms.frmMain.UpdateAlarmStatusGroupBox(AlarmResponse)
            rtb.Text = ""
            ' VB's And does not short-circuit, so all seventeen lines are written even when one id
            ' is missing. The routine exits only if every lookup succeeded. Otherwise the next
            ' attempt clears the box and redraws it, and after the third attempt the last output
            ' stays.
            If AddAlarmText(rtb, "DIN1", "Digital in #1:" & vbTab & vbTab & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "DIN2", "Digital in #2:" & vbTab & vbTab & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "DIN3", "Digital in #3:" & vbTab & vbTab & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "DIN4", "Digital in #4:" & vbTab & vbTab & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "GTH", "Gas temperature high:" & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "GTL", "Gas temperature low:" & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "GPH", "Gas pressure high:" & vbTab & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "GPL", "Gas pressure low:" & vbTab & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "APH", "Auxilliary pressure high:" & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "APL", "Auxilliary pressure low:" & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "CTH", "Case temperature high:" & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "CTL", "Case temperature low:" & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "MHQ", "MHQ exceeded:" & vbTab & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "MDQ", "MDQ exceeded:" & vbTab & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "BH", "Battery life exceeded:" & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "BL", "Battery low:" & vbTab & vbTab & vbTab, AlarmResponse) And
               AddAlarmText(rtb, "LDS", "Low disk space:" & vbTab & vbTab, AlarmResponse) Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Only the initial call, with an empty ContextID, does anything. This page schedules no file
    ''' reads, so no callbacks follow.
    ''' </summary>
    Public Sub LoadAlarmStatusPage(Optional ContextID As String = "", Optional Response As String = "", Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)
        If IsRunningOk() Then
            If ContextID.Length = 0 Then RefreshAlarmStatus()
        End If
    End Sub

    ''' <summary>
    ''' The initial call queues the reads for the three wake-schedule files and the max-retries
    ''' file. Each callback picks the controls to enable for its file. For schedule files, the last
    ''' two controls in Ctrls must be the NumericUpDown and the ComboBox, because they are passed on
    ''' by position. The initialise callback matches no case, so Ctrls stays empty and nothing
    ''' changes.
    ''' </summary>
    Public Sub LoadConfigDataStreamingPage(Optional ContextID As String = "", Optional Response As String = "", Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)
        Dim Data As String
        Dim Ctrls() As Control = New Control() {}
        Dim PopulatePair As Boolean = False
        Static Loading As Boolean = False
        If VDSDevice IsNot Nothing AndAlso IsRunningOk() Then
            If ContextID.Length = 0 Then
                VDSDevice.CommandScheduler.GroupID = CSG_STREAMING
                VDSDevice.CommandScheduler.ScheduleCommand("", CSID_INITIALISE, "", "", "")
                ScheduleDeviceFileReads(VDSDevice.CommandScheduler, New String() {VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_POWER_EXTERNAL, VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_BATTERY_OK, VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_BATTERY_LOW, VDS_FILE_HTTP_TRANSMIT_MAX_RETRIES}, "Loading data streaming configuration...", "", VDS_FILE_BATCH_STREAMING)
            Else
                If ReturnCode = 1 Then
                    Data = Response
                Else
                    Data = ""
                End If
                Select Case ContextID
                    Case VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_POWER_EXTERNAL
                        ' An empty external-power file shows the not-supported label and leaves
                        ' these controls, including the passkey fields, disabled.
                        If Data <> "" Then
                            Ctrls = New Control() {My.Forms.frmMain.Label78, My.Forms.frmMain.txtStreamPwd, My.Forms.frmMain.Label95, My.Forms.frmMain.txtStreamPwdAgain, My.Forms.frmMain.Label41, My.Forms.frmMain.nudStreamPwrExt, My.Forms.frmMain.cbStreamPwrExt}
                            PopulatePair = True
                        Else
                            My.Forms.frmMain.lbNotSupportedDataStreaming.Visible = True
                        End If
                    Case VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_BATTERY_OK
                        If Data <> "" Then
                            Ctrls = New Control() {My.Forms.frmMain.Label33, My.Forms.frmMain.nudStreamPwrBat, My.Forms.frmMain.cbStreamPwrBat}
                            PopulatePair = True
                        End If
                    Case VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_BATTERY_LOW
                        If Data <> "" Then
                            Ctrls = New Control() {My.Forms.frmMain.Label19, My.Forms.frmMain.nudStreamPwrBatLow, My.Forms.frmMain.cbStreamPwrBatLow}
                            PopulatePair = True
                        End If
                    Case VDS_FILE_HTTP_TRANSMIT_MAX_RETRIES
                        If Data <> "" Then
                            ' The save button is enabled only once max-retries data has been read.
                            Ctrls = New Control() {My.Forms.frmMain.Label76, My.Forms.frmMain.txtStreamMaxRetries, My.Forms.frmMain.btnStreamSave}
                            My.Forms.frmMain.txtStreamMaxRetries.Text = Data
                        End If
                End Select
                If PopulatePair Then
                    PopulateWakeupScheduleControlPair(Data, CType(Ctrls(Ctrls.Length - 2), NumericUpDown), CType(Ctrls(Ctrls.Length - 1), ComboBox), True, Nothing)
                End If
                If Ctrls.Length > 0 Then SetControlsEnabledState(Ctrls, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' FileChanges is Static, so it keeps its queued entries across calls, and RemoveSavedEntries
    ''' is applied to it first. The checks run in order: passkey, interval ranges, max retries,
    ''' schedule changes, profiler safety. Each stage runs only while ErrorText is still empty.
    ''' </summary>
    Public Sub SaveConfigDataStreamingPage()
        If Not IsRunningOk() Then Exit Sub
        Dim NewValue As String = ""
        Dim OriginalValue As String = ""
        Static FileChanges() As StructFileChangeData = New StructFileChangeData() {}
        Dim ErrorText As String = ""
        Dim Seconds As Double = 0
        Dim nudControls() As NumericUpDown = New NumericUpDown() {}
        Dim cbControls() As ComboBox = New ComboBox() {}
        Dim UnsafeProfilers() As String = New String() {}
        Dim Index As Integer
        Dim WasStreamingDisabled As Boolean = True
        Dim StreamingEnabled As Boolean = False
        Dim OriginalSeconds As Double = 0
        Dim NewSeconds As Double = 0
        If IsRunningOk() Then
            RemoveSavedEntries(FileChanges)
            With My.Forms.frmMain
                ' Fields that are blank after trimming are skipped. Otherwise both entries must be
                ' non-empty and identical, and the fields are cleared as soon as the passkey is
                ' queued.
                If Trim(.txtStreamPwd.Text) <> "" Or Trim(.txtStreamPwdAgain.Text) <> "" Then
                    If .txtStreamPwd.Text <> "" And .txtStreamPwd.Text = .txtStreamPwdAgain.Text Then
                        AddFileChangeData(FileChanges, New StructFileChangeData(VDS_FILE_HTTP_TRANSMIT_CALCATRON_PASSKEY, .txtStreamPwd.Text, "HTTP calcatron passkey"))
                        .txtStreamPwd.Text = ""
                        .txtStreamPwdAgain.Text = ""
                    Else
                        ErrorText = "Passkeys are not identical"
                    End If
                End If

                If ErrorText = "" Then
                    nudControls = New NumericUpDown() {.nudStreamPwrExt, .nudStreamPwrBat, .nudStreamPwrBatLow}
                    cbControls = New ComboBox() {.cbStreamPwrExt, .cbStreamPwrBat, .cbStreamPwrBatLow}
                    For Index = 0 To nudControls.Length - 1
                        If GetWakeupScheduleTotalSeconds(nudControls(Index), cbControls(Index), Seconds) Then
                            ' A total of 0 seconds is allowed and counts as the interval being
                            ' off. Only non-zero values outside the MIN/MAX constants are
                            ' rejected, and the first offending control gets focus.
                            If Seconds > 0 And Seconds < MIN_TOTAL_SECONDS_DATA_STREAMING_INTERVAL Then
                                ErrorText = "Interval cannot be less than " & CStr(2.0) & " minutes"
                                nudControls(Index).Focus()
                                Exit For
                            End If
                            If Seconds > MAX_TOTAL_SECONDS_DATA_STREAMING_INTERVAL Then
                                ErrorText = "Interval cannot be greater than 1 day"
                                nudControls(Index).Focus()
                                Exit For
                            End If
                        End If
                    Next
                End If

                If ErrorText = "" Then
                    ' The text is queued only when it differs from the Tag, and the Tag is updated
                    ' once a value has been accepted.
                    If CStr(.txtStreamMaxRetries.Tag) <> .txtStreamMaxRetries.Text Then
                        If .txtStreamMaxRetries.Text <> "" And IsNumeric(.txtStreamMaxRetries.Text) Then
                            If Val(.txtStreamMaxRetries.Text) > 0 Then
                                AddFileChangeData(FileChanges, New StructFileChangeData(VDS_FILE_HTTP_TRANSMIT_MAX_RETRIES, .txtStreamMaxRetries.Text, "Max retries"))
                                .txtStreamMaxRetries.Tag = .txtStreamMaxRetries.Text
                            Else
                                ErrorText = "Max number of retries must be greater than zero!"
                            End If
                        Else
                            ErrorText = "Max number of retries must be a numeric value"
                        End If
                    End If
                End If

                If ErrorText = "" Then
                    ' One row per schedule: the NumericUpDown, the ComboBox, the device file ID
                    ' and a label. The casts below depend on this column order.
                    Dim Schedules As Object()() = New Object()() {
                        New Object() {.nudStreamPwrExt, .cbStreamPwrExt, VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_POWER_EXTERNAL, "external power"},
                        New Object() {.nudStreamPwrBat, .cbStreamPwrBat, VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_BATTERY_OK, "battery OK"},
                        New Object() {.nudStreamPwrBatLow, .cbStreamPwrBatLow, VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_BATTERY_LOW, "battery LOW"}}
                    For Index = 0 To UBound(Schedules)
                        ' WakeupScheduleValueChanged overwrites each control's Tag with the new
                        ' packed value here, before any file is saved.
                        If WakeupScheduleValueChanged(CType(Schedules(Index)(0), NumericUpDown), CType(Schedules(Index)(1), ComboBox), NewValue, OriginalValue) Then AddFileChangeData(FileChanges, New StructFileChangeData(CStr(Schedules(Index)(2)), NewValue, "HTTP wakeup scheduler (" & CStr(Schedules(Index)(3)) & ")"))
                        ' Val of an empty original gives 0, which is treated as disabled.
                        ' WasStreamingDisabled stays True only if all three original intervals are
                        ' 0, and StreamingEnabled becomes True if any new one is non-zero. For
                        ' example, originals 0/0/0 and a new external-power interval of 600 s make
                        ' both True.
                        OriginalSeconds = ReturnWakeupScheduleTotalSeconds(CInt(Val(OriginalValue)))
                        NewSeconds = ReturnWakeupScheduleTotalSeconds(CInt(Val(NewValue)))
                        If WasStreamingDisabled AndAlso OriginalSeconds > 0 Then WasStreamingDisabled = False
                        If Not StreamingEnabled AndAlso NewSeconds > 0 Then StreamingEnabled = True
                    Next
                End If

                ' Runs only when all three intervals were 0 before and at least one is being set
                ' now. A failed profiler read also blocks the save.
                If ErrorText = "" And WasStreamingDisabled And StreamingEnabled Then
                    ' The function also returns False after a failed or malformed profiler read,
                    ' and in that case it has already shown its own message box.
                    If Not ProfilerIntervalsSafeForDataStreaming(UnsafeProfilers) Then ErrorText = "Cannot activate data streaming if a profile interval is less than " & CStr(2.0) & " minutes. Ensure that all profile intervals are set to " & CStr(2.0) & " minutes or greater in the 'Wakeup Schedule' tab."
                End If

                If ErrorText = "" Then
                    ' An empty queue means nothing was edited, so no device write is attempted.
                    If FileChanges.Length > 0 Then
                        ' On failure, SaveFileChanges fills ErrorText with the items that failed,
                        ' and that text is shown below.
                        If SaveFileChanges(FileChanges, ErrorText) Then
                            If VDSDevice IsNot Nothing Then
                                ' The device flag follows whether any new interval is non-zero,
                                ' and the device is then asked to reload the MODEM application.
                                VDSDevice.DataStreamingEnabled = StreamingEnabled
                                VDSDevice.ReloadApplication(CVDS3000.VDSApplications.MODEM, False)
                                AppMsgBox("Successfully saved configuration for data streaming", MsgBoxStyle.Information, "")
                            Else
                                AppMsgBox("Settings not saved. Not connected to device!", MsgBoxStyle.Critical, "")
                            End If
                        Else
                            AppMsgBox("Failed to save the following configuration items for streaming data:" & vbCrLf & ErrorText, MsgBoxStyle.Exclamation, "")
                        End If
                    Else
                        AppMsgBox("No changes were made", MsgBoxStyle.Information, "")
                    End If
                Else
                    AppMsgBox(ErrorText, MsgBoxStyle.Critical, "")
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the profiler file reads successfully, has six lines, and none of its
    ''' three intervals is non-zero and below the minimum. Every other path, including having no
    ''' device, returns False.
    ''' </summary>
    Public Function ProfilerIntervalsSafeForDataStreaming(Optional ByRef UnsafeProfilerDescriptions As String() = Nothing) As Boolean
        Dim Result As Boolean
        Dim FileText As String = ""
        Dim ReadResult As Integer
        Dim Lines() As String = New String() {}
        Dim LineNo As Integer
        Dim Seconds As Double = 0
        Dim Descriptions() As String = New String() {"External power", "Battery (normal)", "Battery (LOW)"}
        Result = False
        UnsafeProfilerDescriptions = New String() {}
        If VDSDevice IsNot Nothing Then
            ReadResult = VDSDevice.DeviceFileRead(FileText, VDS_FILE_WAKEUP_PROFILER)
            If ReadResult = 1 Then
                Lines = Split(FileText, vbCrLf)
                ' A final CRLF produces an empty seventh element, which is dropped so that a
                ' well-formed file counts as six lines.
                If Lines.Length = 7 AndAlso Lines(6) = "" Then ReDim Preserve Lines(5)
                If Lines.Length = 6 Then
                    For LineNo = 1 To 5 Step 2
                        ' This overload converts the packed value read from the file. A total of 0
                        ' means the profile is off and passes.
                        If GetWakeupScheduleTotalSeconds(CInt(Val(Lines(LineNo))), Seconds) Then
                            If Seconds > 0 And Seconds < MIN_TOTAL_SECONDS_PROFILER_DATA_STREAMING Then AppendText(UnsafeProfilerDescriptions, Descriptions((LineNo - 1) \ 2), True)
                        End If
                    Next
                    Return UnsafeProfilerDescriptions.Length = 0
                End If
                AppMsgBox("Profile intervals file may be corrupt. It contains " & CStr(Lines.Length) & " lines when 6 were expected", MsgBoxStyle.Critical, "")
            Else
                AppMsgBox("Failed to acquire profile settings from device", MsgBoxStyle.Critical, "")
            End If
            Result = False
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Takes the previous packed value from the control's Tag, packs the current number and unit
    ''' index, stores that back into the Tag and compares the two as strings. Because the Tag is
    ''' always overwritten, a second call with unchanged controls returns False.
    ''' </summary>
    Public Function WakeupScheduleValueChanged(nudControl As NumericUpDown, cbControl As ComboBox, ByRef NewWakeupScheduleValue As String, Optional ByRef OriginalWakeupScheduleValue As String = "") As Boolean
        OriginalWakeupScheduleValue = CStr(nudControl.Tag)
        NewWakeupScheduleValue = CStr(PackWakeScheduleTime(Convert.ToInt32(nudControl.Value), cbControl.SelectedIndex))
        nudControl.Tag = NewWakeupScheduleValue
        Return NewWakeupScheduleValue <> OriginalWakeupScheduleValue
    End Function

End Module
