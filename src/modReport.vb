''' <summary>
''' Profile report support: the interval combination run through CSampleInterpolatorX, the report
''' templates, the profile interval codes and the command code tables loaded from the ABUS_Cmds_*
''' resources.
''' </summary>
Module modReport

    Public Enum EnumChannelDataTypes
        Incremental
        Interpolation
        Average
        LastState
        Min
        Max
    End Enum

    ''' <summary>
    ''' Each column entry is "name:format", split at the first colon, so the format may itself hold
    ''' colons ("date/time:dd/MM/yyyy HH:mm"). An entry with no colon has no format.
    ''' </summary>
    Public Structure StructIntervalCombinationData
        Dim HeadingsAbsent As String
        Dim ColumnNamesDateTime() As String
        Dim ColumnNamesAverage() As String
        Dim ColumnNamesIncremental() As String
        Dim ColumnNamesInterpolate() As String
        Dim ColumnNamesMaintainState() As String
        Dim ColumnNamesMaintainMax() As String
        Dim ColumnNamesMaintainMin() As String
        Dim NumberOfLinks_IncrementInterpolate As Integer
        Dim DateTimeIsStartOfInterval As Boolean
        Dim DateMin As Date
    End Structure

    ''' <summary>
    ''' Compares with another entry (Array.Sort) or with a boxed number (Array.BinarySearch with the
    ''' command code), in both cases by Command.
    ''' </summary>
    Public Structure StructCommandCodeData
        Implements IComparable
        Dim Command As Integer
        Dim Name As String
        Dim Description As String

        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            If TypeOf obj Is StructCommandCodeData Then
                Return Command.CompareTo(DirectCast(obj, StructCommandCodeData).Command)
            End If
            Return Command.CompareTo(Convert.ToInt32(obj))
        End Function
    End Structure

    ''' <summary>
    ''' A template read by LoadReportTemplateData. SubstituteValues holds {"$TOKEN$", value} pairs,
    ''' as returned by ReturnReportSubstitutionValues.
    ''' </summary>
    Public Structure StructReportTemplateData
        Dim Path As String
        Dim Delimiter As String
        Dim HeaderLines() As String
        Dim RowLines() As String
        Dim FooterLines() As String
        Dim SubstituteValues(,) As String
    End Structure

    ''' <summary>
    ''' Profile interval codes. Zero and above are minutes.
    ''' </summary>
    Public Enum EnumProfileIntervalCodes
        SameAsGlobal = -2
        SameAsDevice = -1
    End Enum

    Private Const SECTION_HEADER As String = "[HEADER]"
    Private Const SECTION_ROW As String = "[ROW]"
    Private Const SECTION_FOOTER As String = "[FOOTER]"
    Private Const TOKEN_DATETIME As String = "DATETIME"

#Region "Command codes"

    ''' <summary>
    ''' Appends the entries of Text and sorts the table by command. Each line is
    ''' "NAME 0xHEX Description"; blank, comment and other lines that do not fit are skipped.
    ''' </summary>
    Public Sub LoadCommandCodeDatas(ByRef CommandCodeDatas() As StructCommandCodeData, ByVal Text As String)
        Dim regLine As New System.Text.RegularExpressions.Regex("^\s*(?<name>\S+)\s+0x(?<hex>[0-9A-Fa-f]+)\s*(?<description>.*)$")
        Dim regResult As System.Text.RegularExpressions.Match
        Dim LineNext As String

        If CommandCodeDatas Is Nothing Then CommandCodeDatas = New StructCommandCodeData(-1) {}
        For Each LineNext In Split(Replace(Text, vbCr, ""), vbLf)
            regResult = regLine.Match(LineNext)
            If regResult.Success Then
                ReDim Preserve CommandCodeDatas(CommandCodeDatas.Length)
                With CommandCodeDatas(CommandCodeDatas.Length - 1)
                    .Command = Convert.ToInt32(regResult.Groups("hex").Value, 16)
                    .Name = regResult.Groups("name").Value
                    .Description = Trim(regResult.Groups("description").Value)
                End With
            End If
        Next
        Array.Sort(CommandCodeDatas)
    End Sub

#End Region

#Region "Profile intervals"

    ''' <summary>
    ''' The codes in list order: -2 (global, unless excluded), -1 (same as device), then the
    ''' minute intervals that divide an hour, as CSampleInterpolatorX.ReturnSnapTime needs.
    ''' </summary>
    Public Function ReturnValidProfileIntervals(Optional ByVal ExcludeGlobal As Boolean = True) As Integer()
        Dim Intervals(-1) As Integer
        If Not ExcludeGlobal Then AppendInt(Intervals, EnumProfileIntervalCodes.SameAsGlobal)
        AppendInt(Intervals, EnumProfileIntervalCodes.SameAsDevice)
        For Each Minutes As Integer In New Integer() {1, 2, 3, 4, 5, 6, 10, 12, 15, 20, 30, 60}
            AppendInt(Intervals, Minutes)
        Next
        Return Intervals
    End Function

    ''' <summary>
    ''' Minutes are shown as "15 min", so Val of the text gives the interval back. The text holds
    ''' no ':' or '|', which frmGetInput lists split on.
    ''' </summary>
    Public Function ReturnProfileIntervalText(ByVal Interval As Integer) As String
        Select Case Interval
            Case EnumProfileIntervalCodes.SameAsGlobal
                Return "Global setting"
            Case EnumProfileIntervalCodes.SameAsDevice
                Return "Same as device"
            Case Else
                Return Interval & " " & modScheduler.UNIT_TEXT_MINUTES
        End Select
    End Function

    Public Function ReturnProfileIntervalGlobal() As Integer
        If SettingsReportsRecord Is Nothing Then Return CInt(DFV_PROFILE_INTERVAL_GLOBAL)
        Return CInt(Val(SettingsReportsRecord.Value(FN_PROFILE_INTERVAL, DFV_PROFILE_INTERVAL_GLOBAL)))
    End Function

    ''' <summary>
    ''' The device's interval; -2 passes on to its device type record, and from there to the
    ''' global setting.
    ''' </summary>
    Public Function ReturnProfileIntervalForReport() As Integer
        Dim Interval As Integer = VDSSettings.Device.ProfileIntervalMinutes
        Dim Record As CTextRecord
        If Interval = EnumProfileIntervalCodes.SameAsGlobal Then
            Record = CTextRecord.Find(DeviceTypeRecords, "ID", CInt(GasMeterDeviceType).ToString(), False, False, CompareMethod.Binary)
            If Record IsNot Nothing Then Interval = CInt(Val(Record.Value(FN_PROFILE_INTERVAL, DFV_PROFILE_INTERVAL_DEVICE_TYPE)))
        End If
        If Interval = EnumProfileIntervalCodes.SameAsGlobal Then Interval = ReturnProfileIntervalGlobal()
        Return Interval
    End Function

    ''' <summary>
    ''' Lets the user pick a code from ReturnValidProfileIntervals(False). CurrentInterval is
    ''' preselected when it is a valid code, otherwise DefaultInterval.
    ''' </summary>
    Public Function GetInputProfileInterval(ByVal DefaultInterval As EnumProfileIntervalCodes, ByVal CurrentInterval As Integer, ByRef ReturnedInterval As Integer) As Boolean
        Dim Intervals() As Integer = ReturnValidProfileIntervals(False)
        Dim Entries(-1) As String
        Dim SelectedText As String = ""
        For Each Interval As Integer In Intervals
            AppendText(Entries, Interval & ":" & ReturnProfileIntervalText(Interval), True)
        Next
        If Array.IndexOf(Intervals, CurrentInterval) < 0 Then CurrentInterval = DefaultInterval
        If frmGetInput.GetInputList(Join(Entries, "|"), SelectedText, CStr(CurrentInterval), "Select the profile report interval:", "Profile interval") Then
            ReturnedInterval = CInt(SelectedText)
            Return True
        End If
        Return False
    End Function

#End Region

#Region "Report templates"

    ''' <summary>
    ''' Reads a template: lines up to [ROW] (or under [HEADER]) are written once at the top, [ROW]
    ''' lines once per source data row, [FOOTER] lines once at the end. Lines starting with
    ''' CommentPrefix are skipped. Delimiter splits the source rows ("" = comma).
    ''' </summary>
    Public Function LoadReportTemplateData(ByVal Path As String, ByRef TemplateData As StructReportTemplateData, Optional ByRef ErrorMessage As String = "", Optional ByVal CommentPrefix As String = ";", Optional ByVal Delimiter As String = "") As Boolean
        Dim Lines() As String
        Dim Section As String = SECTION_HEADER

        ErrorMessage = ""
        TemplateData = New StructReportTemplateData
        With TemplateData
            .Path = Path
            .Delimiter = IIf(Delimiter = "", ",", Delimiter)
            .HeaderLines = New String(-1) {}
            .RowLines = New String(-1) {}
            .FooterLines = New String(-1) {}
            Try
                Lines = IO.File.ReadAllLines(Path, AscEncoding)
            Catch ex As Exception
                ErrorMessage = "Could not read template file: " & Path & vbCrLf & ex.Message
                Return False
            End Try
            For Each LineNext As String In Lines
                If CommentPrefix <> "" AndAlso LineNext.StartsWith(CommentPrefix) Then Continue For
                Select Case UCase(Trim(LineNext))
                    Case SECTION_HEADER, SECTION_ROW, SECTION_FOOTER
                        Section = UCase(Trim(LineNext))
                    Case Else
                        Select Case Section
                            Case SECTION_HEADER : AppendText(.HeaderLines, LineNext, True)
                            Case SECTION_ROW : AppendText(.RowLines, LineNext, True)
                            Case SECTION_FOOTER : AppendText(.FooterLines, LineNext, True)
                        End Select
                End Select
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' The {"$TOKEN$", value} pairs of the current device. Mode 1 (preview) shows a blank value
    ''' as its token name.
    ''' </summary>
    Public Function ReturnReportSubstitutionValues(Optional ByVal Mode As Integer = 0) As String(,)
        Dim Values(,) As String
        Dim Index As Integer
        With VDSSettings.Device
            Values = New String(,) {{"$SERIAL$", .SerialNo}, _
                                    {"$MODEL$", .Title}, _
                                    {"$CLIENT$", .Site.Client}, _
                                    {"$SITENAME$", .Site.SiteName}, _
                                    {"$SITECODE$", .Site.SiteCode}, _
                                    {"$STREET$", .Site.Street}, _
                                    {"$CITY$", .Site.City}, _
                                    {"$METER$", .Meter.MeterNumber}, _
                                    {"$INTERVAL$", ReturnProfileIntervalText(ReturnProfileIntervalForReport())}, _
                                    {"$DATE$", Format(Now, "dd/MM/yyyy")}}
        End With
        For Index = 0 To Values.GetUpperBound(0)
            Values(Index, 1) = SafeStr(Values(Index, 1))
            If Mode = 1 And Values(Index, 1) = "" Then Values(Index, 1) = "<" & Values(Index, 0).Trim("$"c) & ">"
        Next
        Return Values
    End Function

    ''' <summary>
    ''' Writes SourceData (delimited lines, the first possibly a heading row) through the template.
    ''' In any line, $TOKEN$ takes its value from TemplateData.SubstituteValues. In [ROW] lines,
    ''' $DATETIME$ is the row's date and time, $n$ source column n, and $name$ the column with that
    ''' heading (case ignored, a " [unit]" dropped, alternatives separated by ';', a trailing '?'
    ''' gives a blank when none is found). "|format" after the column reformats a number or date,
    ''' e.g. $DATETIME|dd MMM yyyy HH:mm$. Problems are returned in ErrorMessage.
    ''' </summary>
    Public Sub GetReportText(ByRef ReportText As String, ByVal SourceData As String, ByVal TemplateData As StructReportTemplateData, Optional ByRef ErrorMessage As String = "")
        Dim Lines() As String
        Dim Headings() As String = Nothing
        Dim Fields() As String
        Dim Output(-1) As String
        Dim Errors As New List(Of String)
        Dim IndexFirst As Integer = 0
        Dim LineNext As String

        ReportText = ""
        ErrorMessage = ""
        With TemplateData
            If .RowLines Is Nothing OrElse .RowLines.Length = 0 Then
                ErrorMessage = "The template has no " & SECTION_ROW & " section."
                Return
            End If
            Lines = Split(Replace(SafeStr(SourceData), vbCr, ""), vbLf)
            ' A first line with no numeric field is the heading row.
            Fields = Split(Lines(0), .Delimiter)
            If Array.FindIndex(Fields, Function(x As String) IsNumeric(x)) < 0 Then
                Headings = Fields
                IndexFirst = 1
            End If
            If Lines.Length <= IndexFirst OrElse Lines(IndexFirst).Trim = "" Then
                ErrorMessage = "There are no source data rows."
                Return
            End If
            If .HeaderLines IsNot Nothing Then
                For Each LineNext In .HeaderLines
                    AppendText(Output, ReplaceReportTokens(LineNext, Nothing, Headings, .SubstituteValues, Errors), True)
                Next
            End If
            For Index As Integer = IndexFirst To Lines.Length - 1
                If Lines(Index).Trim <> "" Then
                    Fields = Split(Lines(Index), .Delimiter)
                    For Each LineNext In .RowLines
                        AppendText(Output, ReplaceReportTokens(LineNext, Fields, Headings, .SubstituteValues, Errors), True)
                    Next
                End If
            Next
            If .FooterLines IsNot Nothing Then
                For Each LineNext In .FooterLines
                    AppendText(Output, ReplaceReportTokens(LineNext, Nothing, Headings, .SubstituteValues, Errors), True)
                Next
            End If
        End With
        ErrorMessage = String.Join(vbCrLf, Errors)
        ReportText = Join(Output, vbCrLf)
    End Sub

    ''' <summary>
    ''' Fields is Nothing outside [ROW] lines. Each problem is added once to Errors.
    ''' </summary>
    Private Function ReplaceReportTokens(ByVal Text As String, ByVal Fields() As String, ByVal Headings() As String, ByVal SubstituteValues(,) As String, ByVal Errors As List(Of String)) As String
        Dim regToken As New System.Text.RegularExpressions.Regex("\$(?<token>[^$]+)\$")
        Return regToken.Replace(Text, Function(m As System.Text.RegularExpressions.Match) ReturnReportTokenValue(m.Groups("token").Value, Fields, Headings, SubstituteValues, Errors))
    End Function

    Private Sub AddReportError(ByVal Errors As List(Of String), ByVal Message As String)
        If Not Errors.Contains(Message) Then Errors.Add(Message)
    End Sub

    Private Function ReturnReportTokenValue(ByVal Token As String, ByVal Fields() As String, ByVal Headings() As String, ByVal SubstituteValues(,) As String, ByVal Errors As List(Of String)) As String
        Dim ColumnText As String = Token
        Dim FormatText As String = ""
        Dim IsOptional As Boolean
        Dim Value As String = Nothing
        Dim IndexColumn As Integer
        Dim IndexTime As Integer
        Dim ValueDate As Date

        If SubstituteValues IsNot Nothing Then
            For Index As Integer = 0 To SubstituteValues.GetUpperBound(0)
                If StrComp(SubstituteValues(Index, 0), "$" & Token & "$", CompareMethod.Text) = 0 Then Return SubstituteValues(Index, 1)
            Next
        End If
        If Fields Is Nothing Then
            AddReportError(Errors, "Unknown token $" & Token & "$ (data columns are only known in " & SECTION_ROW & " lines).")
            Return ""
        End If
        If Token.Contains("|") Then
            ColumnText = Token.Substring(0, Token.IndexOf("|"))
            FormatText = Token.Substring(Token.IndexOf("|") + 1)
        End If
        IsOptional = ColumnText.EndsWith("?")
        ColumnText = ColumnText.TrimEnd("?"c)

        If StrComp(ColumnText, TOKEN_DATETIME, CompareMethod.Text) = 0 Then
            ' "date/time" or "date and time", or "date" and "time" columns; without headings the
            ' first field that reads as a date.
            IndexColumn = ReturnColumnIndex(Headings, "date")
            If IndexColumn > -1 And IndexColumn < Fields.Length Then
                Value = Fields(IndexColumn).Trim
                IndexTime = ReturnColumnIndex(Headings, "time")
                If IndexTime > -1 And IndexTime <> IndexColumn And IndexTime < Fields.Length Then Value &= " " & Fields(IndexTime).Trim
            ElseIf Headings Is Nothing Then
                Value = Array.Find(Fields, Function(x As String) Not IsNumeric(x) AndAlso DateParse(x.Trim) <> Nothing)
            End If
        Else
            For Each Name As String In Split(ColumnText, ";")
                If IsNumeric(Name) Then IndexColumn = CInt(Name) - 1 Else IndexColumn = ReturnColumnIndex(Headings, Name)
                If IndexColumn > -1 And IndexColumn < Fields.Length Then
                    Value = Fields(IndexColumn).Trim
                    Exit For
                End If
            Next
        End If

        If Value Is Nothing Then
            If Not IsOptional Then AddReportError(Errors, "Column for $" & Token & "$ not found in the source data.")
            Return ""
        End If
        If FormatText <> "" Then
            If IsNumeric(Value) Then
                Value = Val(Value).ToString(FormatText, Globalization.CultureInfo.InvariantCulture)
            Else
                ValueDate = DateParse(Value)
                If ValueDate <> Nothing Then Value = ValueDate.ToString(FormatText, Globalization.CultureInfo.InvariantCulture)
            End If
        End If
        Return Value
    End Function

#End Region

#Region "Interval combination"

    ''' <summary>
    ''' The index of the heading that equals Name, or else starts with it (PRO "uncorrected" for
    ''' "uncorr"). Case is ignored and a trailing " [unit]" is dropped ("press [kPa]" is "press").
    ''' -1 if there is none or no headings.
    ''' </summary>
    Private Function ReturnColumnIndex(ByVal Headings() As String, ByVal Name As String) As Integer
        Dim regUnit As New System.Text.RegularExpressions.Regex("\s*\[[^\]]*\]\s*$")
        Dim Names() As String
        Dim Index As Integer
        If Headings Is Nothing Then Return -1
        Name = Name.Trim.ToLower
        If Name = "" Then Return -1
        Names = Array.ConvertAll(Headings, Function(x As String) regUnit.Replace(x, "").Trim.ToLower)
        Index = Array.IndexOf(Names, Name)
        If Index < 0 Then Index = Array.FindIndex(Names, Function(x As String) x.StartsWith(Name))
        Return Index
    End Function

    Private Sub SplitColumnEntry(ByVal Entry As String, ByRef Name As String, ByRef FormatText As String)
        Dim IndexColon As Integer = Entry.IndexOf(":")
        If IndexColon < 0 Then
            Name = Entry
            FormatText = ""
        Else
            Name = Entry.Substring(0, IndexColon)
            FormatText = Entry.Substring(IndexColon + 1)
        End If
    End Sub

    ''' <summary>
    ''' Combines the profile rows of SourceLines to TargetIntervalMinutes (0 or less keeps the
    ''' source's own interval) by the column rules of CombinationData. ResultLines gets the
    ''' heading row (when the source has one) and one row per conformed interval, with the known
    ''' columns in source order. ConversionMessages reports what was done, skipped or missing.
    ''' </summary>
    Public Function CombineProfileIntervalsX(ByVal SourceLines() As String, ByVal TargetIntervalMinutes As Integer, ByVal CombinationData As StructIntervalCombinationData, ByRef ResultLines() As String, Optional ByRef ConversionMessages As String = "") As Boolean
        Dim Interpolator As New CSampleInterpolatorX
        Dim Messages(-1) As String
        Dim Headings() As String
        Dim IndexHeading As Integer = -1
        Dim Name As String = ""
        Dim FormatText As String = ""
        Dim IndexColumn As Integer
        Dim IndexList As Integer
        Dim Index As Integer
        Dim DateColumns(-1) As Integer
        Dim DateFormats(-1) As String
        Dim ChannelColumns(-1) As Integer
        Dim ColumnFormats() As String
        Dim ColumnUsed() As Boolean
        Dim ColumnTypes() As EnumChannelDataTypes
        Dim MaxColumn As Integer = -1
        Dim Fields() As String
        Dim TimeInstance As Date
        Dim TimePrevious As Date = Nothing
        Dim IndexTime As Integer
        Dim CountRows, CountUnreadable, CountEarly, CountOutOfOrder As Integer
        Dim IntervalSource As Double
        Dim SnapStart, SnapEnd As Date
        Dim LineParts() As String
        Dim ValueDouble As Double
        Dim ValueText As String = ""
        Dim HasError As Boolean

        ResultLines = New String(-1) {}
        ConversionMessages = ""
        With CombinationData
            If .ColumnNamesDateTime Is Nothing OrElse .ColumnNamesDateTime.Length = 0 Then
                ConversionMessages = "No date/time column is defined."
                Return False
            End If

            ' Heading row: the first line holding the first date/time column; else HeadingsAbsent.
            SplitColumnEntry(.ColumnNamesDateTime(0), Name, FormatText)
            For Index = 0 To SourceLines.Length - 1
                If ReturnColumnIndex(Split(SourceLines(Index), ","), Name) > -1 Then
                    IndexHeading = Index
                    Exit For
                End If
            Next
            If IndexHeading > -1 Then
                Headings = Split(SourceLines(IndexHeading), ",")
            ElseIf Not String.IsNullOrEmpty(.HeadingsAbsent) Then
                Headings = Split(.HeadingsAbsent, ",")
            Else
                ConversionMessages = "No heading row with the column '" & Name & "' was found."
                Return False
            End If
            ReDim ColumnFormats(Headings.Length - 1)
            ReDim ColumnUsed(Headings.Length - 1)
            ReDim ColumnTypes(Headings.Length - 1)

            For Each Entry As String In .ColumnNamesDateTime
                SplitColumnEntry(Entry, Name, FormatText)
                IndexColumn = ReturnColumnIndex(Headings, Name)
                If IndexColumn < 0 Then
                    ConversionMessages = "The date/time column '" & Name & "' was not found."
                    Return False
                End If
                AppendInt(DateColumns, IndexColumn)
                AppendText(DateFormats, FormatText, True)
                ColumnFormats(IndexColumn) = FormatText
                ColumnUsed(IndexColumn) = True
                MaxColumn = Math.Max(MaxColumn, IndexColumn)
            Next

            ' Channels are registered before any time is appended. The column index is the ID.
            Dim Lists()() As String = {.ColumnNamesIncremental, .ColumnNamesInterpolate, .ColumnNamesAverage, .ColumnNamesMaintainState, .ColumnNamesMaintainMax, .ColumnNamesMaintainMin}
            Dim ListTypes() As EnumChannelDataTypes = {EnumChannelDataTypes.Incremental, EnumChannelDataTypes.Interpolation, EnumChannelDataTypes.Average, EnumChannelDataTypes.LastState, EnumChannelDataTypes.Max, EnumChannelDataTypes.Min}
            Dim ListIDs(Lists.Length - 1)() As Integer
            For IndexList = 0 To Lists.Length - 1
                Dim IDs(-1) As Integer
                Dim Formats(-1) As String
                ListIDs(IndexList) = New Integer(-1) {}
                If Lists(IndexList) IsNot Nothing Then
                    For Each Entry As String In Lists(IndexList)
                        SplitColumnEntry(Entry, Name, FormatText)
                        IndexColumn = ReturnColumnIndex(Headings, Name)
                        AppendInt(ListIDs(IndexList), IndexColumn)
                        If IndexColumn < 0 Then
                            AppendText(Messages, "Column not found: " & Name, True)
                        ElseIf Not ColumnUsed(IndexColumn) Then
                            AppendInt(IDs, IndexColumn)
                            AppendText(Formats, FormatText, True)
                            AppendInt(ChannelColumns, IndexColumn)
                            ColumnFormats(IndexColumn) = FormatText
                            ColumnUsed(IndexColumn) = True
                            ColumnTypes(IndexColumn) = ListTypes(IndexList)
                            MaxColumn = Math.Max(MaxColumn, IndexColumn)
                        End If
                    Next
                    Interpolator.RegisterChannels(IDs, ListTypes(IndexList), Formats)
                End If
            Next
            For Index = 0 To .NumberOfLinks_IncrementInterpolate - 1
                If Index < ListIDs(0).Length And Index < ListIDs(1).Length Then
                    If ListIDs(0)(Index) > -1 And ListIDs(1)(Index) > -1 Then Interpolator.LinkIncrementalChannelToInterpolated(ListIDs(0)(Index), ListIDs(1)(Index))
                End If
            Next
            Interpolator.TimesMarkStartOfInterval = .DateTimeIsStartOfInterval

            For Index = IndexHeading + 1 To SourceLines.Length - 1
                If Trim(SourceLines(Index)) = "" Then Continue For
                Fields = Split(SourceLines(Index), ",")
                If Fields.Length <= MaxColumn OrElse Not Date.TryParseExact( _
                        Join(Array.ConvertAll(DateColumns, Function(x As Integer) Fields(x).Trim), " "), _
                        Join(DateFormats, " "), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, TimeInstance) Then
                    CountUnreadable += 1
                    Continue For
                End If
                If TimeInstance < .DateMin Then
                    CountEarly += 1
                    Continue For
                End If
                IndexTime = Interpolator.AppendTimeInstance(TimeInstance)
                If IndexTime < 0 Then
                    CountOutOfOrder += 1
                    Continue For
                End If
                CountRows += 1
                If IndexTime > 0 Then Interpolator.CountIntervalLength(TimeInstance.Subtract(TimePrevious).TotalMinutes)
                TimePrevious = TimeInstance
                For Each IndexColumn In ChannelColumns
                    Interpolator.SetSampleValue(IndexColumn, IndexTime, Fields(IndexColumn).Trim)
                Next
            Next
            If CountUnreadable > 0 Then AppendText(Messages, "Rows skipped (no readable date/time): " & CountUnreadable, True)
            If CountEarly > 0 Then AppendText(Messages, "Rows skipped (dated before " & Format(.DateMin, "dd/MM/yyyy") & "): " & CountEarly, True)
            If CountOutOfOrder > 0 Then AppendText(Messages, "Rows skipped (not later than the row before): " & CountOutOfOrder, True)
            If CountRows = 0 Then
                AppendText(Messages, "No profile rows to combine.", True)
                ConversionMessages = Join(Messages, vbCrLf)
                Return False
            End If

            IntervalSource = Interpolator.ReturnCommonIntervalLength()
            If TargetIntervalMinutes <= 0 Then TargetIntervalMinutes = CInt(IntervalSource)
            Interpolator.InitialiseConformedIntervals(TargetIntervalMinutes, IntervalSource)

            If IndexHeading > -1 Then
                LineParts = New String(-1) {}
                For Index = 0 To Headings.Length - 1
                    If ColumnUsed(Index) Then AppendText(LineParts, Headings(Index), True)
                Next
                AppendText(ResultLines, Join(LineParts, ","), True)
            End If
            Do While Interpolator.ReturnNextConformedInterval(SnapStart, SnapEnd)
                TimeInstance = IIf(.DateTimeIsStartOfInterval, SnapStart, SnapEnd)
                LineParts = New String(-1) {}
                For Index = 0 To Headings.Length - 1
                    If ColumnUsed(Index) Then
                        If Array.IndexOf(DateColumns, Index) > -1 Then
                            ValueText = TimeInstance.ToString(ColumnFormats(Index), Globalization.CultureInfo.InvariantCulture)
                        Else
                            Interpolator.GetIntervalSampleValue(Index, ValueDouble, ValueText, HasError)
                            If Not (HasError Or ColumnTypes(Index) = EnumChannelDataTypes.LastState) Then
                                ValueText = ValueDouble.ToString(ColumnFormats(Index), Globalization.CultureInfo.InvariantCulture)
                            End If
                        End If
                        AppendText(LineParts, ValueText, True)
                    End If
                Next
                AppendText(ResultLines, Join(LineParts, ","), True)
            Loop
        End With

        AppendText(Messages, "Rows read: " & CountRows & ", source interval: " & IntervalSource & " min, target interval: " & TargetIntervalMinutes & " min", True)
        AppendText(Messages, "Intervals written: " & (ResultLines.Length - IIf(IndexHeading > -1, 1, 0)), True)
        ConversionMessages = Join(Messages, vbCrLf)
        Return True
    End Function

#End Region

End Module
