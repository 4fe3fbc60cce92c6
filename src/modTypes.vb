''' <summary>
''' Buffers timestamped log entries in memory and appends them to files whose names can carry the
''' date, alongside a small wrapper that pulls display text from a source object. AddEntry stores
''' each entry as unsaved and may call SaveFile. SaveFile walks the unsaved entries in order, groups
''' them by calendar day, formats them with repeated timestamps blanked out and appends each group
''' to that day's file, retrying on failure. ConfirmLogFileName builds the file name from the
''' template and sets the midnight cutoff that SaveFile uses to split days. CTextValueProvider
''' forwards a stored index to its source's GetTextForTextValueProvider.
''' </summary>
Public Class CLogger
    ''' <summary>
    ''' One entry: its text split into lines, the combined context label, when it was added, and
    ''' whether it has been written to the log file.
    ''' </summary>
    Private Structure StructLogEntryData
        Dim Context As String
        Dim LinesOfText() As String
        Dim TimeStamp As Date
        Dim Saved As Boolean
    End Structure

    ''' <summary>
    ''' All mutable logger state; TimeStampDayCutoff is the midnight after the day the current
    ''' LogFileName was built for, and TextPrevTimeStamp is the last stamp actually written.
    ''' </summary>
    Private Structure StructLoggerGlobalData
        Dim Entries() As StructLogEntryData
        Dim MaxLinesOfText As Integer
        Dim RequiresSaving As Boolean
        Dim LogFileNameTemplate As String
        Dim LogFileName As String
        Dim LogFileNameConfirmed As Boolean
        Dim TimeStampDayCutoff As Date
        Dim PathLogDirectory As String
        Dim PathLogSession As String
        Dim DelimiterNewLine As String
        Dim InstancePrefix As String
        Dim AllowBlankEntries As Boolean
        Dim FormatTimeStamp As String
        Dim TextPrevTimeStamp As String
        Dim re_datefilename As System.Text.RegularExpressions.Regex
        Dim DeviceIdentifier As String
        Dim AutoSave As Boolean
        Dim MaxAttemptsSaveLog As Integer
    End Structure

    Private Const DEFAULT_MAX_ATTEMPTS_SAVE_LOG As Integer = 10
    Private Const INTERVAL_SAVE_LOG_MS As Integer = 10

    Private GlobalData As StructLoggerGlobalData
    Private BlankLogEntry As StructLogEntryData

    Public Sub New(Optional ByVal PathLogDirectory As String = "", Optional ByVal LogFileNameTemplate As String = "")
        With BlankLogEntry
            .Context = ""
            ' ReDim to -1 gives a zero-length array rather than Nothing, so Length checks work on
            ' it.
            ReDim .LinesOfText(-1)
            .TimeStamp = Now.Date
            .Saved = False
        End With

        With GlobalData
            ReDim .Entries(-1)
            .MaxLinesOfText = 500
            .DelimiterNewLine = ControlChars.CrLf
            .PathLogDirectory = PathLogDirectory
            .LogFileNameTemplate = LogFileNameTemplate

            ' The first {...} section of the template holds a date format; for example
            ' log_{yyyyMM}.txt becomes log_ followed by the six-digit year and month.
            .re_datefilename = New System.Text.RegularExpressions.Regex("{(?<timestampformat>[^}]+)}")
            Dim m As System.Text.RegularExpressions.Match = .re_datefilename.Match(LogFileNameTemplate)
            ' Without a placeholder the name never changes, so it is fixed now; with one it waits
            ' for the first entry's timestamp.
            .LogFileNameConfirmed = Not m.Success
            If Not m.Success Then .LogFileName = LogFileNameTemplate

            .FormatTimeStamp = "yyyyMMdd HH:mm:ss.fff"
            .TextPrevTimeStamp = ""
            .RequiresSaving = False
            .AllowBlankEntries = True
            .DeviceIdentifier = ""
            .MaxAttemptsSaveLog = DEFAULT_MAX_ATTEMPTS_SAVE_LOG
        End With
    End Sub

    Public Function AddEntry(ByVal Text As String, Optional ByVal Context As String = "") As String
        ' Captured once so the stored entry and any file name it resolves use the same moment.
        Dim TimeStamp As Date = Now

        Dim Term As String
        With GlobalData
            Term = Trim(Context)
            ' Prepends the device identifier, with a colon only when a context is given:
            ' identifier dev with context net gives dev:net, and an empty context gives dev.
            If DeviceIdentifier <> "" Then Term = DeviceIdentifier & IIf(Trim(Context).Length > 0, ":", "") & Term
            If (Text.Length > 0) Or .AllowBlankEntries Then
                ' Grows the array by one element per call; ReDim Preserve keeps the existing
                ' entries.
                ReDim Preserve .Entries(.Entries.Length)
                With .Entries(.Entries.Length - 1)
                    .Context = Term
                    ' Split on an empty string yields one empty line, so a blank entry still
                    ' produces an output line in SaveFile.
                    .LinesOfText = Split(Text, GlobalData.DelimiterNewLine)
                    .TimeStamp = TimeStamp
                    .Saved = False
                End With

                If Not .LogFileNameConfirmed Then Call ConfirmLogFileName(TimeStamp)

                .RequiresSaving = True
            End If

            ' With AutoSave on, every call writes pending entries, even when this call added none.
            If .AutoSave Then Call SaveFile()
        End With

        ' Returns the text unchanged so the call can be used inline.
        Return Text
    End Function

    Public Property AutoSave() As Boolean
        Get
            Return GlobalData.AutoSave
        End Get
        Set(value As Boolean)
            GlobalData.AutoSave = value
        End Set
    End Property

    ''' <summary>
    ''' Writes every entry from the first unsaved one onward and returns whether the last day-group
    ''' written succeeded; returns False when nothing is pending or the log directory is missing.
    ''' </summary>
    Public Function SaveFile() As Boolean
        Const INTERVAL_RETRY_MS As Integer = 10


        Dim PathSaveMS As String = ""
        Dim Index_Save As Integer = -1
        Dim n As Integer, m As Integer
        Dim TextTimeStamp As String = ""
        Dim Text As String = ""
        Dim Term As String = ""

        Dim AddedNewLine As Boolean = False
        Dim TextPrefix As String = ""
        Dim TextSubsequentPrefix As String = ""
        Dim Lines() As String
        Dim List_indexOfIdentifiedEntriesForSaving() As Integer
        Dim Saved As Boolean = False
        Dim ContextName As String = ""
        Dim TextWithoutContext As String = ""
        Dim TextPrevTimeStamp As String

        With GlobalData
            TextPrevTimeStamp = .TextPrevTimeStamp
            For n = 0 To .Entries.Length - 1
                If Not .Entries(n).Saved Then
                    Index_Save = n
                    Exit For
                End If
            Next

            If Index_Save > -1 Then
                If Not .LogFileNameConfirmed Then Call ConfirmLogFileName(.Entries(Index_Save).TimeStamp)

                ' If the directory is missing nothing is written and all entries stay unsaved for
                ' a later call.
                If System.IO.Directory.Exists(.PathLogDirectory) Then
                    n = Index_Save
                    Do Until n >= .Entries.Length

                        ' Recomputes the file name whenever the next entry falls on or after the
                        ' cutoff, so entries spanning midnight go to separate files; with a fixed
                        ' name only the cutoff moves.
                        If Not .LogFileNameConfirmed Or (.Entries(n).TimeStamp >= .TimeStampDayCutoff) Then Call ConfirmLogFileName(.Entries(n).TimeStamp)

                        PathSaveMS = .PathLogDirectory & "\" & .LogFileName

                        TextSubsequentPrefix = ""
                        ReDim Lines(-1)
                        ReDim List_indexOfIdentifiedEntriesForSaving(-1)
                        ' Takes entries up to the cutoff as one batch for the current file; the
                        ' cutoff was just set from entry n's date, so each pass takes at least one
                        ' entry.
                        Do While (n < .Entries.Length) AndAlso (.Entries(n).TimeStamp < .TimeStampDayCutoff)
                            ContextName = ""
                            If .Entries(n).LinesOfText.Length > 0 Then
                                Text = ""
                                If .Entries(n).Context.Length > 0 Then
                                    ContextName = "<" & .Entries(n).Context & "> "
                                End If
                                ' With the default format the stamp field is 25 characters wide:
                                ' 21 for the date and time plus the opening bracket, closing
                                ' bracket, colon and space.
                                TextTimeStamp = "[" & Format(.Entries(n).TimeStamp, .FormatTimeStamp) & "]: "

                                ' Consecutive entries with the same stamp show it only once; later
                                ' ones are indented by the same number of spaces so the text lines
                                ' up.
                                If TextPrevTimeStamp <> TextTimeStamp Then
                                    Text = TextTimeStamp
                                    TextPrevTimeStamp = TextTimeStamp

                                    If TextSubsequentPrefix.Length <> TextPrevTimeStamp.Length Then TextSubsequentPrefix = StrDup(TextPrevTimeStamp.Length, " ")
                                Else
                                    Text = TextSubsequentPrefix
                                End If
                                If .Entries(n).LinesOfText.Length > 0 Then
                                    ' Each continuation line of a multi-line entry gets the blank
                                    ' indent and repeats the context label.
                                    TextWithoutContext = Join(.Entries(n).LinesOfText, ControlChars.CrLf & TextSubsequentPrefix & ContextName)
                                Else
                                    TextWithoutContext = ""
                                End If
                                Text &= ContextName & TextWithoutContext
                                Call AppendText(Lines, Text, True)
                                Call AppendElement(Of Integer)(List_indexOfIdentifiedEntriesForSaving, n)
                            End If
                            n += 1
                        Loop

                        If Lines.Length > 0 Then
                            Dim TextPrefixDevice As String = ""
                            ' The instance prefix goes before each entry in the main log only, not
                            ' in the session log.
                            If .InstancePrefix <> "" Then TextPrefixDevice = .InstancePrefix & ":"
                            Saved = False
                            ' Tries the append up to MaxAttemptsSaveLog times, sleeping 10 ms
                            ' after each failure.
                            For m = 1 To .MaxAttemptsSaveLog
                                Try
                                    System.IO.File.AppendAllText(PathSaveMS, TextPrefixDevice & Join(Lines, ControlChars.NewLine & TextPrefixDevice) & ControlChars.NewLine)
                                    .RequiresSaving = False
                                    Saved = True
                                Catch ex As Exception
                                    System.Threading.Thread.Sleep(INTERVAL_RETRY_MS) ' sleep to allow update before another save attempt
                                    Continue For
                                End Try
                                Exit For
                            Next

                            If Saved Then
                                ' Entries are marked saved only after a successful write, so a
                                ' failed batch is written again on the next SaveFile call.
                                For m = 0 To List_indexOfIdentifiedEntriesForSaving.Length - 1
                                    .Entries(List_indexOfIdentifiedEntriesForSaving(m)).Saved = True
                                Next

                                If .PathLogSession <> "" Then
                                    Try
                                        ' The session log receives a copy of the batch; failures
                                        ' there are ignored and do not change the result.
                                        System.IO.File.AppendAllText(.PathLogSession, Join(Lines, ControlChars.NewLine) & ControlChars.NewLine)
                                    Catch ex As Exception
                                        ' DO NOTHING
                                    End Try
                                End If

                                ' The last stamp is committed only on success, so a batch that
                                ' failed to write does not stop the next write from showing its
                                ' stamp.
                                .TextPrevTimeStamp = TextPrevTimeStamp
                            End If

                        End If

                    Loop

                End If
            End If

            Return Saved
        End With
    End Function

    ''' <summary>
    ''' Sets the file name for TimeStamp's day and moves the cutoff to the following midnight; a
    ''' default Date leaves the state untouched.
    ''' </summary>
    Private Sub ConfirmLogFileName(ByVal TimeStamp As Date)
        With GlobalData
            If (TimeStamp <> Nothing) Then
                Dim m As System.Text.RegularExpressions.Match = .re_datefilename.Match(.LogFileNameTemplate)
                If m.Success Then
                    Dim TimeStampFormatDateFilename As String = m.Groups("timestampformat").Value
                    Dim DateFilename As String = Format(TimeStamp, TimeStampFormatDateFilename)
                    ' Replace swaps every occurrence of the matched placeholder text for the
                    ' formatted date.
                    .LogFileName = .LogFileNameTemplate.Replace(m.Value, DateFilename)
                    .TimeStampDayCutoff = TimeStamp.Date.AddDays(1)
                    .LogFileNameConfirmed = True
                Else
                    .LogFileName = .LogFileNameTemplate
                    .TimeStampDayCutoff = TimeStamp.Date.AddDays(1)
                    .LogFileNameConfirmed = True
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Drops all entries, saved or not, and clears the last stamp so the next written line carries
    ''' a full timestamp; the file name and cutoff are kept.
    ''' </summary>
    Public Sub Clear()
        With GlobalData
            ReDim .Entries(-1)
            .RequiresSaving = False
            .TextPrevTimeStamp = ""
        End With
    End Sub

    ''' <summary>
    ''' Points the session log at a file in the executable's folder; when the path changes and the
    ''' file exists, the file is deleted so the session starts empty. Returns False if the delete
    ''' fails, though the new path stays set.
    ''' </summary>
    Public Function InitialiseSessionLog(ByVal Filename As String) As Boolean
        With GlobalData
            Dim PathSessionLog As String = PathFolderEXE & "\" & Filename

            If PathSessionLog = GlobalData.PathLogSession Then
                ' DO NOTHING
            Else
                .PathLogSession = PathFolderEXE & "\" & Filename
                If System.IO.File.Exists(.PathLogSession) Then
                    Try
                        System.IO.File.Delete(.PathLogSession)
                        Return True
                    Catch ex As Exception
                        Call OutputConsoleMessage("Failed to delete old session log file: " & .PathLogSession & ControlChars.CrLf & ex.Message, True, True)
                        Return False
                    End Try
                End If
            End If
            Return True
        End With
    End Function

    Public ReadOnly Property RequiresSaving As Boolean
        Get
            Return GlobalData.RequiresSaving
        End Get
    End Property

    Public ReadOnly Property NumberOfEntries As Integer
        Get
            Return GlobalData.Entries.Length
        End Get
    End Property

    ''' <summary>
    ''' Empty until a file name has been resolved, which for a templated name happens with the first
    ''' entry.
    ''' </summary>
    Public ReadOnly Property PathLog() As String
        Get
            With GlobalData
                If .LogFileNameConfirmed Then
                    Return .PathLogDirectory & "\" & .LogFileName
                Else
                    Return ""
                End If
            End With
        End Get
    End Property

    Public Property InstancePrefix() As String
        Get
            Return GlobalData.InstancePrefix
        End Get
        Set(value As String)
            GlobalData.InstancePrefix = value
        End Set
    End Property

    Public Property DeviceIdentifier() As String
        Get
            Return GlobalData.DeviceIdentifier
        End Get
        Set(value As String)
            GlobalData.DeviceIdentifier = value
        End Set
    End Property
End Class

''' <summary>
''' Pairs a source object with one text value index and an optional group name.
''' </summary>
Public Class CTextValueProvider
    Private Structure StructTextValueProviderGlobalData
        Dim SourceObject As ITextValueProvider
        Dim TextValueIndex As Integer
        Dim GroupName As String
    End Structure

    Private GlobalData As StructTextValueProviderGlobalData

    Friend Sub New(ByVal SourceObject As ITextValueProvider, Optional ByVal TextValueIndex As Integer = -1, Optional ByVal GroupName As String = "")
        GlobalData = New StructTextValueProviderGlobalData
        With GlobalData
            .SourceObject = SourceObject
            .TextValueIndex = TextValueIndex
            .GroupName = GroupName
        End With
    End Sub

    Public Property GroupName() As String
        Get
            Return GlobalData.GroupName
        End Get
        Set(value As String)
            GlobalData.GroupName = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the source with the stored index and returns its text, persist flag and color
    ''' through the ByRef arguments; with no source or a negative index it returns False and leaves
    ''' them unchanged.
    ''' </summary>
    Public Function GetPopulationData(ByRef ReturnedText As String, Optional ByRef ReturnedPersistUpdate As Boolean = False, Optional ByRef ReturnedColor As System.Drawing.Color = Nothing) As Boolean
        With GlobalData
            If (.SourceObject IsNot Nothing) And (.TextValueIndex > -1) Then
                Return .SourceObject.GetTextForTextValueProvider(.TextValueIndex, ReturnedText, ReturnedPersistUpdate, ReturnedColor)
            End If
        End With
    End Function
End Class
