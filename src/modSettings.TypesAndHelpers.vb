' Holds the settings types and helper routines shared by the configuration pages. It routes
' scheduler responses to the page loaders for each command group, clamps numeric values, and packs
' wakeup schedule bytes, unpacks them and converts them into seconds. It keeps a pending list of
' device file writes: AddFileChangeData builds it keyed by filename, SaveFileChanges writes the
' unsaved entries to the device and flags them Saved, and RemoveSavedEntries then drops the
' flagged ones. It also parses transducer coefficient text files into a 2x6 table.
Imports System.IO
Imports System.Text.RegularExpressions

Partial Module modSettings

    '--General Settings Variables--#################################################################
    '''<summary>VDS Communication Settings</summary>
    Public Structure VDSSettings
        Dim NetworkHost As String
        Dim NetworkPort As String
        Dim SerialPortName As String
        Dim ZigBeePortName As String
        Dim ModemPortName As String
        Dim ModemDialinNumber As String
        Dim ModemInitString As String
        Dim SelectedChannel As CComStream.Channels
        Dim LoginPassword As String
        Dim SavePassword As Boolean
        Dim LastDownloadDateProfile As Date
        Dim LastDownloadDateEvent As Date
        Dim ExpectedSerialNo As String
        Dim ExpectedDeviceType As String
        Dim PathTemplateReportProfile As String
        Dim PathTemplateReportEvent As String
        Dim RootPath As String
        Dim ConfigFile As String
        Dim DeviceFile As String
        Dim SiteDataFile As String
        Dim ProfilePath As String
        Dim EventLogPath As String
        Dim AlarmStatusesPath As String
        Dim CalibPath As String
        ''' <summary>
        ''' Shared, so every VDSSettings value sees this one device info object, created once rather
        ''' than per copy of the structure.
        ''' </summary>
        Public Shared Device As New CVDS3000.VDSDeviceInfo
    End Structure

    ''' <summary>
    ''' Routes each response by its group to the loader for that page, passing ReturnCode and Cancel
    ''' ByRef so the loader's result reaches the scheduler. A group matching no case leaves both
    ''' values as the scheduler set them.
    ''' </summary>
    Private Sub VDSCommandScheduler_ProcessCommand(ByVal EntryID As String, ByVal GroupID As String, ByVal Response As String, ByRef ReturnCode As Integer, ByRef Cancel As Boolean) Handles CommandScheduler3000.ProcessCommand
        Select Case GroupID
            Case CSG_GENERAL : LoadConfigGeneralPage(EntryID, Response, ReturnCode, Cancel)
            Case CSG_SAMPLER : LoadConfigSamplerPage(EntryID, Response, ReturnCode, Cancel)
            Case CSG_PULSE_OUTPUT : LoadConfigPulseOutputPage(EntryID, Response, ReturnCode, Cancel)
            Case CSG_MESSAGES : LoadConfigMessagesPage(EntryID, Response, ReturnCode, Cancel)
            Case CSG_MODEM : LoadConfigModemPage(EntryID, Response, ReturnCode, Cancel)
            Case CSG_DISPLAY : LoadConfigDisplayPage(EntryID, Response, ReturnCode, Cancel)
            Case CSG_WAKEUP : LoadConfigWakeupSchedulerPage(EntryID, Response, ReturnCode, Cancel)
            Case CSG_TRANSDUCER : LoadConfigTransducerPage(EntryID, Response, ReturnCode, Cancel)
            Case CSG_SCHEDULER : LoadConfigModemSchedulePage(EntryID, Response, ReturnCode, Cancel)
            Case CSG_REPORT : LoadConfigReportFormatPage(EntryID, Response, ReturnCode, Cancel)
            Case CSG_STREAMING : LoadConfigDataStreamingPage(EntryID, Response, ReturnCode, Cancel)
            Case CSG_ALARMS : VDSDevice.LoadAlarmsInfo(EntryID, Response, ReturnCode, Cancel)
            Case CSG_ALARMSTATUS : LoadAlarmStatusPage(EntryID, Response, ReturnCode, Cancel)
        End Select
    End Sub
    Public Structure VDSReportColumn
        Public Title As String
        Public Index As Int32
        Public FieldKey As String
        Public SubKey As String
        Public Enabled As Boolean
    End Structure

    ''' <summary>
    ''' One pending device file write; Saved starts False and only SaveFileChanges sets it, after a
    ''' successful write.
    ''' </summary>
    Public Structure StructFileChangeData
        Public Sub New(ByVal Filename As String, Value As String, Optional Description As String = "")
            Me.Filename = Filename 'Filename to write to
            Me.Value = Value 'Data to write to file
            Me.Description = Description ' Plain text description of field edited, used to display failure(if writing fails)
            Me.Saved = False ' was the save successful?
        End Sub
        Public Description As String
        Public Filename, Value As String
        Public Saved As Boolean
    End Structure

    'returnd the value if it is between the min and max values(if specified), otherwise it returns either the min or max values,depending on which was passed through
    Public Function ReturnBoundedValue(ByVal Value As Integer, Optional ByVal MinValue As Integer = 0, Optional ByVal MaxValue As Integer = 0) As Integer
        ' A bound of 0 means no bound, so ReturnBoundedValue(-5, 0, 10) returns -5 while
        ' ReturnBoundedValue(15, 1, 10) returns 10. The maximum is applied last, so with Min 8 and
        ' Max 6 a value of 5 becomes 8 and then 6.
        If MinValue <> 0 Then
            If Value < MinValue Then Value = MinValue
        End If
        If MaxValue <> 0 Then
            If Value > MaxValue Then Value = MaxValue
        End If
        Return Value
    End Function

    'returnd the value if it is between the min and max values(if specified), otherwise it returns either the min or max values,depending on which was passed through
    Public Function ReturnBoundedValue(ByVal Value As Double, Optional ByVal MinValue As Double = 0, Optional ByVal MaxValue As Double = 0) As Double
        ' Same rules as the Integer version: a zero bound is skipped and the maximum is applied
        ' after the minimum.
        If MinValue <> 0 Then
            If Value < MinValue Then Value = MinValue
        End If
        If MaxValue <> 0 Then
            If Value > MaxValue Then Value = MaxValue
        End If
        Return Value
    End Function

    ''' <summary>
    ''' A missing control is ignored, and a Tag or Enabled left as Nothing keeps the control's
    ''' current value.
    ''' </summary>
    Public Sub PopulateTextControl(TextControl As TextBox, ByVal Text As String, Optional ByVal Tag As Object = Nothing, Optional ByVal Enabled As Boolean? = Nothing)
        If TextControl Is Nothing Then Exit Sub
        With TextControl
            .Text = Text
            If Tag IsNot Nothing Then .Tag = Tag
            If Enabled IsNot Nothing Then .Enabled = Enabled
        End With
    End Sub
    ''' <summary>
    ''' Val takes the leading number of the string (non-numeric text gives 0) before unpacking. The
    ''' spinner's range must cover 0-63 and the combo needs an item at the unit index (0-3), or
    ''' assigning them throws. The combo is hidden when the duration is 0 and hiding is requested.
    ''' The raw string is kept in the spinner's Tag, and an empty or missing trigger text leaves the
    ''' combo's Tag alone. Always returns True.
    ''' </summary>
    Public Function PopulateWakeupScheduleControlPair(ByVal WakeupScheduleValue As String, nudControl As NumericUpDown, cbControl As ComboBox, Optional HideComboBoxOnDisable As Boolean = True, Optional WakeupTriggerText As String = Nothing) As Boolean
        Dim Duration, UnitIndex As Integer
        GetWakeScheduleTime(CInt(Val(WakeupScheduleValue)), Duration, UnitIndex)
        nudControl.Value = Duration
        cbControl.SelectedIndex = UnitIndex
        cbControl.Visible = Not (HideComboBoxOnDisable And (Duration = 0))
        nudControl.Tag = WakeupScheduleValue
        If WakeupTriggerText <> Nothing Then cbControl.Tag = WakeupTriggerText
        Return True
    End Function
    ''' <summary>
    ''' Bits 0-5 hold the duration (0-63) and bits 6-7 the unit index (0-3); higher bits are
    ''' ignored. For example 133 (&amp;H85) gives duration 5 and unit index 2.
    ''' </summary>
    Public Sub GetWakeScheduleTime(ByVal WakeScheduleValue As Integer, ByRef ReturnedDuration As Integer, ByRef ReturnedUnitIndex As Integer)
        ReturnedDuration = WakeScheduleValue And &H3F
        ReturnedUnitIndex = (WakeScheduleValue And &HC0) >> 6
    End Sub
    ''' <summary>
    ''' Out-of-range inputs are clamped rather than rejected, so duration 70 with unit 1 becomes 63
    ''' and 1, packed as 64 Or 63 = 127.
    ''' </summary>
    Public Function PackWakeScheduleTime(ByVal Duration As Integer, ByVal UnitIndex As Integer) As Integer
        Duration = Math.Min(Math.Max(Duration, 0), 63)
        UnitIndex = Math.Min(Math.Max(UnitIndex, 0), 3)
        Return (UnitIndex << 6) Or Duration
    End Function
    ''' <summary>
    ''' Packing first clamps the control values, so a spinner above 63 counts as 63 and a combo with
    ''' no selection (-1) counts as unit 0.
    ''' </summary>
    Public Function GetWakeupScheduleTotalSeconds(ByVal nudValue As NumericUpDown, ByVal cbUnits As ComboBox, ByRef ReturnedTotalSeconds As Double) As Boolean
        Return GetWakeupScheduleTotalSeconds(PackWakeScheduleTime(CInt(nudValue.Value), cbUnits.SelectedIndex), ReturnedTotalSeconds)
    End Function
    ''' <summary>
    ''' Gives -1 when the conversion reports failure, so callers test for a negative result instead
    ''' of a flag.
    ''' </summary>
    Public Function ReturnWakeupScheduleTotalSeconds(ByVal WakeScheduleValue As Integer) As Double
        Dim ReturnedTotalSeconds As Double = 0
        If GetWakeupScheduleTotalSeconds(WakeScheduleValue, ReturnedTotalSeconds) Then
            Return ReturnedTotalSeconds
        Else
            Return -1
        End If
    End Function
    Public Function GetWakeupScheduleTotalSeconds(ByVal WakeScheduleValue As Integer, ByRef ReturnedTotalSeconds As Double) As Boolean
        Dim FunctionReturnValue As Boolean = True
        Dim Duration, UnitIndex As Integer
        GetWakeScheduleTime(WakeScheduleValue, Duration, UnitIndex)
        ReturnedTotalSeconds = Duration
        ' Unit 0 is seconds, 1 minutes, 2 hours and 3 days; for example 133 unpacks to 5 hours,
        ' giving 5 * 3600 = 18000 seconds.
        Select Case UnitIndex
            Case 0 : ReturnedTotalSeconds = Duration
            Case 1 : ReturnedTotalSeconds = Duration * 60
            Case 2 : ReturnedTotalSeconds = Duration * 60 * 60
            Case 3 : ReturnedTotalSeconds = Duration * 60 * 60 * 24
            Case Else : ReturnedTotalSeconds = 0 : FunctionReturnValue = False
        End Select
        Return FunctionReturnValue
    End Function
    ''' <summary>
    ''' The array must exist (an empty array, not Nothing), since its Length is read. A matching
    ''' filename stops the loop early and that entry, including its Saved flag, is replaced.
    ''' Otherwise Index ends equal to Length and the array grows by one for the new entry. For
    ''' example, adding b.txt to {a.txt, b.txt} keeps the count at 2, while adding c.txt makes it 3.
    ''' </summary>
    Public Function AddFileChangeData(ByRef FileChanges() As StructFileChangeData, FileChangeData As StructFileChangeData) As Integer
        Dim Index As Integer
        For Index = 0 To FileChanges.Length - 1
            If FileChanges(Index).Filename = FileChangeData.Filename Then Exit For
        Next
        If Index = FileChanges.Length Then ReDim Preserve FileChanges(0 To Index)
        FileChanges(Index) = FileChangeData
        Return FileChanges.Length
    End Function
    ''' <summary>
    ''' The first loop only checks whether any entry is saved; when none is, the caller's array is
    ''' left untouched. Otherwise the unsaved entries are copied in their original order into a new
    ''' array that replaces the caller's reference.
    ''' </summary>
    Public Sub RemoveSavedEntries(ByRef FileChanges() As StructFileChangeData)
        Dim NewStorage(-1) As StructFileChangeData
        Dim Index As Integer
        For Index = 0 To FileChanges.Length - 1
            If FileChanges(Index).Saved Then Exit For
        Next
        If Index < FileChanges.Length Then
            For Index = 0 To FileChanges.Length - 1
                If Not FileChanges(Index).Saved Then
                    ReDim Preserve NewStorage(0 To NewStorage.Length)
                    NewStorage(NewStorage.Length - 1) = FileChanges(Index)
                End If
            Next
            FileChanges = NewStorage
        End If
    End Sub
    ''' <summary>
    ''' The array is passed ByVal, but arrays are reference types, so the Saved flags set here are
    ''' seen by the caller and can then be pruned with RemoveSavedEntries. Entries already saved are
    ''' skipped, so a retry writes only the earlier failures. Only return code 1 counts as success.
    ''' Each failure's description is collected and the list is joined with CRLF into ErrorMessage.
    ''' The result is True only when ErrorMessage stays empty, including the not-connected case,
    ''' which sets a message and writes nothing.
    ''' </summary>
    Public Function SaveFileChanges(ByVal FileChanges() As StructFileChangeData, Optional ByRef ErrorMessage As String = "") As Boolean
        Dim Index, FileWriteReturnCode As Integer
        Dim FailureDescOnFirstFail() As String = {}
        ErrorMessage = ""
        If IsRunningOk() AndAlso VDSDevice IsNot Nothing Then
            For Index = 0 To FileChanges.Length - 1
                With FileChanges(Index)
                    If Not .Saved Then
                        FileWriteReturnCode = VDSDevice.DeviceFileWrite(.Value, .Filename, False, 0)
                        If FileWriteReturnCode = 1 Then
                            FileChanges(Index).Saved = True
                        Else
                            AppendText(FailureDescOnFirstFail, .Description, True)
                        End If
                    End If
                End With
            Next
            If FailureDescOnFirstFail.Length > 0 Then ErrorMessage = Join(FailureDescOnFirstFail, vbCrLf)
        Else
            ErrorMessage = "Not connected to VDS3000"
        End If
        Return ErrorMessage = ""
    End Function

    ''' <summary>
    ''' Each trimmed, non-empty line is tried as a column heading, a serial/range line, or a raw
    ''' indexed coefficient pair, stopping at the first match. Every line is then also tried as a
    ''' plain two-column coefficient row. Returns True when at least one coefficient line was
    ''' parsed, and False when the file is missing or none were found.
    ''' </summary>
    Public Function LoadTransducerCoefficients(ByVal Path As String, ByRef Range As String, ByRef Serial As String, ByRef ZeroGains As String(,), ByRef isRawFormat As Boolean) As Boolean
        Dim ReProductDetails As New Regex("(?<serial>\d+)\s+(?<range>\d+(\.\d+)?)\s*PSI", RegexOptions.IgnoreCase)
        Dim ReHeading As New Regex("(?<heading_left>\w+)\s+Coef[^\s]*\s+(?<heading_right>\w+)\s+Coef", RegexOptions.IgnoreCase)
        Dim ReRawCoef As New Regex("\((?<idx_left>\d+)\)\s*=\s*(?<val_left>[^\s]+)[^(]+\((?<idx_right>\d+)\)\s*=\s*(?<val_right>[^\s]+)\s*$")
        Dim ReCoefficent As New Regex("^\s*(?<val_left>[^\s]+)\s+(?<val_right>[^\s]+)\s*$")

        Dim FunctionReturnValue As Boolean
        Dim Index As Int32
        Dim Content As String()
        Dim Line As String
        Dim Match As Match
        Dim LeftIndex, RightIndex As Int32
        Dim LeftHeading As String = ""
        Dim RightHeading As String = ""
        Dim CoefCount As Int32 = 0
        Dim ParsedLineOk As Boolean = False
        Dim RawCounter As Int32 = 0

        Serial = ""
        Range = ""
        ' Outputs are reset first so a missing file or a partial parse never leaves earlier caller
        ' values behind.
        ZeroGains = {{"", "", "", "", "", ""}, {"", "", "", "", "", ""}}
        isRawFormat = False

        If File.Exists(Path) Then
            Content = File.ReadAllLines(Path)
            For Each Line In Content

                Line = Trim(Line)

                If Line.Length > 0 Then

                    'attempt to parse the coefficient table headings e.g.,   Null Coef= vs Span Coeff=
                    Match = ReHeading.Match(Line)
                    ' Index picks the ZeroGains row that the left raw column fills. It becomes 0
                    ' when the left heading is null or the right is span, and 1 when the left is
                    ' span or the right is null. Otherwise it keeps its previous value, which
                    ' starts at 0, and it carries over to later lines.
                    If Match.Success Then
                        LeftHeading = LCase(Match.Groups("heading_left").Value)
                        RightHeading = LCase(Match.Groups("heading_right").Value)
                        If LeftHeading = "null" Or RightHeading = "span" Then
                            Index = 0
                        ElseIf LeftHeading = "span" Or RightHeading = "null" Then
                            Index = 1
                        End If
                        RawCounter += 1 'two of these indicate raw format TXC file
                    End If

                    'attempt to parse the transducer model/serial/range line
                    If Not Match.Success Then
                        Match = ReProductDetails.Match(Line)
                        If Match.Success Then
                            Serial = Match.Groups("serial").Value
                            Range = Match.Groups("range").Value
                        End If
                    End If

                    'attempt to parse the raw coefficients e.g.,  (7)= 012E (7)= 0C8B
                    If Not Match.Success Then
                        ' For a line like "(3)= 012E (3)= 0C8B", the left value goes to row Index
                        ' at column 3 and the right to the other row. An index outside 0-5 is
                        ' dropped without error.
                        Match = ReRawCoef.Match(Line)
                        If Match.Success Then
                            LeftIndex = CInt(Match.Groups("idx_left").Value)
                            If LeftIndex >= 0 And LeftIndex <= 5 Then
                                ZeroGains(Index, LeftIndex) = Match.Groups("val_left").Value
                            End If
                            RightIndex = CInt(Match.Groups("idx_right").Value)
                            If RightIndex >= 0 And RightIndex <= 5 Then
                                ZeroGains(1 - Index, RightIndex) = Match.Groups("val_right").Value
                            End If
                            RawCounter += 1
                            ParsedLineOk = True
                        End If
                    End If

                    'Finally, attempt to parse out the coefficient values (after the table headings were found)
                    Match = ReCoefficent.Match(Line)
                    If Match.Success Then
                        If CoefCount <= 5 Then
                            ZeroGains(0, CoefCount) = Match.Groups("val_left").Value
                            ZeroGains(1, CoefCount) = Match.Groups("val_right").Value
                            CoefCount += 1
                            RawCounter -= 1
                            ParsedLineOk = True
                        End If
                    End If

                End If
            Next

            ' Headings and raw lines add to the counter and plain rows subtract. For example, two
            ' headings and six raw lines give 8, so the format is raw, while one heading and six
            ' plain rows give -5, so it is not.
            isRawFormat = (RawCounter > 0)
            Return ParsedLineOk

        End If
        ' Reached only when the file does not exist, returning the default False.
        Return FunctionReturnValue
    End Function

End Module
