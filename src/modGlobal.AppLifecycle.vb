' Gathers application-wide helpers: status text (a countdown and a spinner kept in Static locals,
' plus a registry of text providers that reuses slots), device clock synchronisation, shutdown and
' an inactivity watchdog, and building GasExplorer command lines from dial-list files or CUS
' entries. The watchdog thread and the not-responding dialog thread work with the rest of the
' program only through shared module-level flags and thread fields, such as boolAbortConnection,
' boolRequestShowNotRespondingDialog and thNotRespondingDialog. PrepareForImminentShutdown saves
' dirty data before it stops the watchdog. The remaining members set debugger-break flags or are
' small string helpers.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports VALRETEC.modGlobal
Imports VALRETEC.modReport

Partial Module modGlobal
    ''' <summary>
    ''' Works in two phases. A call with a positive InitialiseTimePeriod stamps the start and stores
    ''' the period; later calls with the default 0 return the seconds left, formatted. Example:
    ''' started with 30 and called again 12.4 s later with format "0", Remainder is 17.6 and the
    ''' text is "18". Before any start, or once the period has passed, the result is "0". The state
    ''' lives in Static locals shared by every caller, so only one countdown runs at a time.
    ''' </summary>
    Public Function ReturnTextCountdown( _
                                        Optional ByVal InitialiseTimePeriod As Single = 0, _
                                        Optional ByVal OutputFormat As String = "0" _
                                   ) As String

        Static DateStart As Long = 0
        Static SecondsRemaining As Single = 0
        Static RteFormat As String = ""
        Dim Duration As Single
        Dim Remainder As Single
        Dim RteText As String

        ' OutputFormat defaults to "0", so every call that omits it resets the stored format to
        ' "0". Only an explicit empty string, which VB compares equal to Nothing, keeps the format
        ' stored earlier.
        RteText = ""
        'Set the string format
        If OutputFormat <> Nothing Then _
            RteFormat = OutputFormat
        'Initialise or return the time remaining
        If InitialiseTimePeriod > 0 Then
            'Initialise
            DateStart = Now.Ticks
            SecondsRemaining = InitialiseTimePeriod
        Else
            RteText = "0"
            If SecondsRemaining > 0 Then
                'Return a formatted time remaining
                Duration = (Now.Ticks - DateStart) / TimeSpan.TicksPerSecond
                ' Duration is the elapsed seconds taken from the tick difference. A zero or
                ' negative remainder leaves the text at "0".
                Remainder = SecondsRemaining - Duration
                If Remainder > 0 Then _
                    RteText = Format(Remainder, RteFormat)
            End If
        End If
        ReturnTextCountdown = RteText

    End Function

    ''' <summary>
    ''' Adds or replaces the entry for Key in the caller's provider array. It prefers an existing
    ''' entry with the same Key, then the first entry marked Deleted, and otherwise appends one
    ''' element. A Nothing TextProvider leaves the array untouched.
    ''' </summary>
    Public Sub RegisterTextProvider( _
                                ByRef StatusTextProvidersData() As StructStatusTextProviderData, _
                                ByVal Pattern As String, _
                                ByVal TextProvider As FuncTextProvider, _
                                ByVal Key As String)

        Dim i As Integer
        Dim FirstFound As Integer
        Dim FirstDeleted As Integer
        Dim FirstInactive As Integer
        Dim FirstVisible As Integer
        Dim iDim As Integer

        FirstDeleted = -1
        FirstFound = -1
        FirstInactive = -1
        FirstVisible = -1
        If Not TextProvider Is Nothing Then
            'Check if already registered
            iDim = StatusTextProvidersData.Length - 1
            ' If the loop runs to the end without Exit For, i is left at iDim + 1, which equals
            ' the array length. When neither a match nor a deleted slot was found, that value
            ' reaches the expansion step and ReDim Preserve adds exactly one element. An empty
            ' array skips the loop with i = 0 and gets its first element the same way.
            For i = 0 To iDim
                With StatusTextProvidersData(i)
                    ' The scan stops early only once both a Key match and a deleted slot have been
                    ' seen; otherwise it runs to the end of the array.
                    If (.Key = Key) Or .Deleted Then
                        If (FirstFound = -1) And (.Key = Key) Then _
                            FirstFound = i
                        If (FirstInactive = -1) And .Deleted Then _
                            FirstInactive = i
                        If (FirstFound > -1) And (FirstInactive > -1) Then Exit For
                    End If
                End With
            Next

            'Decide on index to use
            If FirstFound > -1 Then
                'Re-register previously registered text provider
                i = FirstFound
            ElseIf FirstInactive > -1 Then
                'Use unutilisedTextProvider array element
                i = FirstInactive
            End If
            'Expand array if necessary
            If i = StatusTextProvidersData.Length Then _
                ReDim Preserve StatusTextProvidersData(i)

            'Register TextProvider
            With StatusTextProvidersData(i)
                .Key = Key
                .Pattern = Pattern
                .TextProvider = TextProvider
                ' Clearing Deleted revives a reused slot, so UnregisterTextProvider's all-removed
                ' check counts it again.
                .Deleted = False
            End With
        End If

    End Sub

    ''' <summary>
    ''' Marks every entry whose Key matches as Deleted instead of removing it, so other entries keep
    ''' their indexes and RegisterTextProvider can reuse the slot. If every entry is deleted after
    ''' this pass, the array is reset to zero length. An unknown Key changes nothing, apart from
    ''' that reset when all entries were already deleted.
    ''' </summary>
    Public Sub UnregisterTextProvider( _
                                ByRef StatusTextProvidersData() As StructStatusTextProviderData, _
                                ByVal Key As String)

        Dim i As Integer
        Dim RemoveAll As Boolean
        Dim iDim As Integer

        RemoveAll = True
        iDim = StatusTextProvidersData.Length - 1
        For i = 0 To iDim
            With StatusTextProvidersData(i)
                'Identify the text provider
                If .Key = Key Then _
                    .Deleted = True

                If Not .Deleted Then _
                    RemoveAll = False
            End With
        Next

        'No text providers remain. Reset the array
        If RemoveAll And (StatusTextProvidersData.Length > 0) Then
            ' ReDim to -1 gives an empty array rather than Nothing, so later .Length reads still
            ' work.
            ReDim StatusTextProvidersData(-1)
        End If

    End Sub

    ''' <summary>
    ''' Returns a new six-element array of the template file-title constants, in the order assigned.
    ''' </summary>
    Public Function ReturnTemplatePaths( _
                            Optional ByVal ReturnRelativePaths As Boolean = True, _
                            Optional ByVal PathSource As String = "" _
                   ) As String()

        Dim arr(5) As String

        arr(0) = FILE_TITLE_TEMPLATE_GASEXPLORER_FORMAT
        arr(1) = FILE_TITLE_TEMPLATE_GMTALKDOS_FORMAT
        arr(2) = FILE_TITLE_TEMPLATE_GMTALKWIN_FORMAT_909CH2
        arr(3) = FILE_TITLE_TEMPLATE_GMTALKWIN_FORMAT
        arr(4) = FILE_TITLE_TEMPLATE_PRO_FORMAT_CH2
        arr(5) = FILE_TITLE_TEMPLATE_PRO_FORMAT

        ReturnTemplatePaths = arr

    End Function

    ''' <summary>
    ''' Cuts at the last dot. "data.v2.csv" becomes "data.v2", a name with no dot comes back
    ''' unchanged, and ".cfg" becomes "".
    ''' </summary>
    Public Function TrimFileExtension(ByVal Filename As String) As String

        Dim Pos As Integer

        TrimFileExtension = Filename
        'Trim extension
        Pos = InStrRev(Filename, ".", , CompareMethod.Binary)
        If Pos > 0 Then _
            TrimFileExtension = Left(Filename, Pos - 1)

    End Function

    ''' <summary>
    ''' Write access is judged by actually creating and then deleting an empty file. Probe names run
    ''' DeleteMeTempFile0.tmp, DeleteMeTempFile1.tmp and so on, and the first name that does not
    ''' exist is taken, so no existing file is overwritten. The result reflects only whether
    ''' creation succeeded; a failed delete is ignored, and a missing directory gives False.
    ''' </summary>
    Public Function CanWriteToPath(ByVal Path As String) As Boolean

        Dim bCanWrite As Boolean
        Dim Filename As String
        Dim i As Integer
        Dim TempFileID As String

        i = 0
        ' TrimEnd lets Path be given with or without a trailing backslash.
        TempFileID = Path.TrimEnd("\") & "\DeleteMeTempFile"

        bCanWrite = False
        If Directory.Exists(Path) Then
            Do
                'Look for non-existing filename
                Filename = TempFileID & i & ".tmp"
                i += 1
            Loop While File.Exists(Filename)

            'Create test file
            Try
                Call File.WriteAllText(Filename, "", AscEncoding)
                bCanWrite = True
            Catch ex As Exception

            End Try

            'Delete test file
            Try
                Call File.Delete(Filename)
            Catch ex As Exception

            End Try
        End If

        CanWriteToPath = bCanWrite

    End Function

    ''' <summary>
    ''' Creates the illusion of a "spinning" feature, to encourage the user to wait for completed operations.
    ''' </summary>
    ''' <remarks>Irrelevant to web or console applications.</remarks>
    Public Function ReturnTextNextSpinFrame() As String

        ' The first call moves SpinState from -1 to 0. Frames therefore run "|", "/", "-", "\" and
        ' wrap back to "|" on the fifth call.
        Static SpinSymbols() As String = {"|", "/", "-", "\"}
        Static SpinState As Integer = -1

        SpinState = SpinState + 1
        If SpinState = SpinSymbols.Length Then _
            SpinState = 0

        ReturnTextNextSpinFrame = SpinSymbols(SpinState)

    End Function

    ''' <summary>
    ''' Returns SECONDS_PER_HOUR while the local zone is observing daylight saving now, and 0
    ''' otherwise. The ByRef text becomes " non-daylight-savings " in that case and a single space
    ''' otherwise, ready to sit between "local" and "time." in result messages.
    ''' </summary>
    Public Function ReturnDaylightSavingsOffset( _
                            Optional ByRef NonDaylightSavingsText As String = "" _
                          ) As Double

        ReturnDaylightSavingsOffset = IIf(System.TimeZone.CurrentTimeZone.IsDaylightSavingTime(Now), SECONDS_PER_HOUR, 0)
        NonDaylightSavingsText = IIf(ReturnDaylightSavingsOffset > 0, " non-daylight-savings ", " ")

    End Function

    ''' <summary>
    ''' Overload for the module-level GasMeter. It clears the cancel flag, delegates to the
    ''' IGasMeter overload with its own error text, and can show ResultMessage as an information box
    ''' on success or an exclamation box on failure. The inner overload adds error details to
    ''' ResultMessage on failure, so the user still sees them.
    ''' </summary>
    Public Function SyncDeviceTime( _
                                ByVal MaxSecondsDifference As Single, _
                                Optional ByVal ShowMessages As Boolean = True, _
                                Optional ByRef ResultMessage As String = "", _
                                Optional ByRef ReturnedOriginalAdjustedTimeOffset As Double = 0, _
                                Optional ByRef ReturnedNewAdjustedTimeOffset As Double = 0 _
                         ) As Boolean

        Dim ResultCode As Boolean
        Dim ErrorMessage As String

        ErrorMessage = ""
        Dim DaylightSavingsOffset As Double = ReturnDaylightSavingsOffset()
        boolCancelRequested = False

        ResultCode = SyncDeviceTime(GasMeter, MaxSecondsDifference, ErrorMessage, _
                                    ResultMessage, ReturnedOriginalAdjustedTimeOffset, _
                                    ReturnedNewAdjustedTimeOffset)

        'Display message
        If ShowMessages Then _
            AppMsgBox(ResultMessage, IIf(ResultCode, MsgBoxStyle.Information, MsgBoxStyle.Exclamation), "")

        SyncDeviceTime = ResultCode

    End Function

    ''' <summary>
    ''' Sets the device clock repeatedly until its offset from the PC is within
    ''' MaxSecondsDifference, for up to ITERATIONS_MAX attempts. It stops early if a set fails or a
    ''' cancel is requested. PCTime is Now minus the daylight-saving offset, so the device is set to
    ''' local standard time, and each read of DeviceTimeOffsetSec gets that offset added back before
    ''' comparison. Returns True only when no set failed, the final offset is within range and no
    ''' cancel occurred.
    ''' </summary>
    Public Function SyncDeviceTime( _
                                ByVal GasMeter As IGasMeter, _
                                Optional ByVal MaxSecondsDifference As Double = 0, _
                                Optional ByRef ErrorMessage As String = "", _
                                Optional ByRef ResultMessage As String = "", _
                                Optional ByRef ReturnedOriginalAdjustedTimeOffset As Double = 0, _
                                Optional ByRef ReturnedNewAdjustedTimeOffset As Double = 0 _
                         ) As Boolean

        Const ITERATIONS_MAX As Integer = 10

        Dim AcknowledgeBytes() As Byte
        Dim Acknowledged As Boolean
        Dim Attempt As Integer
        Dim ExecCode As Boolean
        Dim PCTime As Date
        Dim RelativeTime As New TimeSpan(0)
        Dim TempErrorMessage As String
        Dim NonDaylightSavingsText As String
        Dim ResultStatus As String
        Dim StartTicks As Long
        Dim StatusMessagesArray() As String
        Dim TextMessage As String
        Dim TimeOffset As Double
        Dim TotalTimeOffset As Double
        Dim DaylightSavingsOffset As Double
        Dim OriginalTimeOffset As Double
        Dim UpdatedTimeOffset As Double

        ReDim AcknowledgeBytes(-1)
        Acknowledged = False
        TempErrorMessage = ""
        ' The current status text is saved so it can be restored once the loop ends.
        ResultStatus = gStatusMsg
        TextMessage = ""
        StartTicks = 0
        ReDim StatusMessagesArray(-1)
        TotalTimeOffset = 0
        NonDaylightSavingsText = ""
        DaylightSavingsOffset = ReturnDaylightSavingsOffset(NonDaylightSavingsText)
        OriginalTimeOffset = 0
        UpdatedTimeOffset = 0
        boolCancelRequested = False

        If Not (VDSDevice Is Nothing) Then
            'Sync time with VDS-3000
        End If

        'Initialise vars
        OriginalTimeOffset = GasMeter.DeviceTimeOffsetSec + DaylightSavingsOffset
        ' Captured before any change, this is the offset reported as the original difference.
        ReturnedOriginalAdjustedTimeOffset = OriginalTimeOffset

        'Set time to nearest second
        DisplayStatus("Synchronising device time...")

        'Try up to x times, until within a couple of seconds are difference
        TotalTimeOffset = 0
        ' The first pass always runs, because Attempt and TimeOffset start at 0. Later passes run
        ' only while the offset still exceeds the tolerance, fewer than ITERATIONS_MAX attempts
        ' have been made, and boolCancelRequested, re-read on each pass, is False.
        Do While (Attempt < ITERATIONS_MAX) And ((Attempt = 0) Or (Math.Abs(TimeOffset) > MaxSecondsDifference)) And Not boolCancelRequested
            If Attempt > 0 Then _
                DisplayStatus("Synchronising device time (attempt " & Attempt + 1 & " of " & ITERATIONS_MAX + 1 & ")...")
            ' TotalTimeOffset accumulates corrections. Example: if the first set leaves the device
            ' 1.5 s ahead, TotalTimeOffset becomes -1.5 and the next attempt sends a time 1.5 s
            ' earlier. If that leaves it 0.3 s behind (-0.3), the total becomes -1.2.
            PCTime = Now.AddSeconds(-DaylightSavingsOffset + TotalTimeOffset)

            'Set VDS-3000 time
            If GasMeter.SetDeviceTime(PCTime, ErrorMessage) Then
                TimeOffset = GasMeter.DeviceTimeOffsetSec + DaylightSavingsOffset
                TotalTimeOffset = TotalTimeOffset - TimeOffset

                'Record result
                AppendText(StatusMessagesArray, "Iteration: " & Attempt & ". " & _
                                                "Time offset=" & Format(TimeOffset, "0.0") & _
                                                ", AccumulatedTimeOffset=" & Format(TotalTimeOffset, "0.0") & _
                                                " seconds", True)
            Else
                ' The first failed set ends the loop, and the non-empty ErrorMessage alone makes
                ' the overall result False.
                ErrorMessage = "Failed to set device time: " & ErrorMessage
                Exit Do
            End If
            Attempt = Attempt + 1
        Loop

        DisplayStatus(ResultStatus)

        ' The offset is read again after the loop, so the verdict and message reflect the device's
        ' final state, including when the loop ended on a failure.
        TimeOffset = GasMeter.DeviceTimeOffsetSec + DaylightSavingsOffset

        'Determine if operation was successful
        ExecCode = (ErrorMessage.Length = 0) And (Math.Abs(TimeOffset) <= MaxSecondsDifference)

        'Create result message
        ResultStatus = StrIf(ExecCode)
        ' Cancellation overrides any success and leaves ReturnedNewAdjustedTimeOffset unchanged.
        If boolCancelRequested Then
            'Time sync cancelled
            ResultMessage = "Time synchronisation cancelled."
            ExecCode = False
        Else
            'Time sync completed
            ResultMessage = StrIf("Successfully synchronised", "Failed to synchronise") & _
                            " device time to within " & "±" & Math.Round(MaxSecondsDifference, 1) & " seconds of local" & NonDaylightSavingsText & "time."
            ReturnedNewAdjustedTimeOffset = TimeOffset
        End If

        'Add details
        If ExecCode Then _
            ResultMessage = ResultMessage & _
                            " Time difference (DEV-PC) was " & Math.Round(OriginalTimeOffset, 1).ToString & " seconds."
        ResultMessage = ResultMessage & _
                        " Time difference is " & StrIf("now", "currently") & " " & Math.Round(TimeOffset, 1).ToString & " seconds."

        ' Error details are appended only to an unsuccessful or cancelled result.
        If Not ExecCode Then _
            ResultMessage = ResultMessage & _
                            "  ErrorMessage: " & ErrorMessage

        'Notify console
        If InStr(SettingsTextRecords.Value("TIMETOLNOTIFY", "!60"), "L") Then _
            OutputConsoleMessage(ResultMessage, CBool(ExecCode = 0), True)

        ' The summary above goes to the console only when the TIMETOLNOTIFY setting text contains
        ' "L". The default "!60" does not contain it, so console output stays off unless
        ' configured.
        LastDeviceTimeSyncMessage = ResultMessage

        SyncDeviceTime = ExecCode

    End Function

    ''' <summary>
    ''' Runs shutdown steps in a fixed order. It writes the closing log entry, releases resources,
    ''' saves device types and settings only when their dirty flags are set, and saves schedule data
    ''' unless Environment.ExitCode is EXIT_CODE_FAIL. It then saves the console log if needed,
    ''' stops the watchdog and detaches the console.
    ''' </summary>
    Public Sub PrepareForImminentShutdown( _
                                Optional ByVal ExcludeWatchDog As Boolean = False _
                         )


        ' The closing entry is skipped in command-line automatic mode.
        If Not ModeAutomaticOperation = EnumAutoOperationModeConstants.AutoCommandLine Then _
            If Not (LogConsole Is Nothing) Then LogConsole.AddEntry("Application closing (" & ReturnAppVersionText("v", True, False) & ")", "GasExplorer")

        'Close all ports, files and registry resources
        Call CloseAllResources()

        ' Each dirty flag is cleared after its save, so a second call does not save again.
        If boolSaveDeviceTypes Then Call DeviceTypeRecords.SaveFile(PathDeviceTypes, False)
        boolSaveDeviceTypes = False
        If boolSaveSettings Then Call SaveSettingsToFile()
        boolSaveSettings = False
        'Save data
        If Not (Environment.ExitCode = EXIT_CODE_FAIL) Then Call SaveScheduleData()
        'Update/save console file
        If Not (LogConsole Is Nothing) Then If LogConsole.RequiresSaving Then LogConsole.SaveFile()
        'Exit watchdog
        If Not ExcludeWatchDog Then
            ' The watchdog is aborted only after all the saving above. WatchDogInactivity passes
            ' ExcludeWatchDog True because aborting the current thread raises ThreadAbortException
            ' and would stop the rest of this shutdown.
            If Not (thWatchdogInactivity Is Nothing) Then thWatchdogInactivity.Abort()
        End If
        'Do not use LogConsole after this event
        'Free console so that it is removed
        If IsAttachedToConsole Then
            Try
                ' FreeConsole errors are swallowed. The flag is cleared either way, so a repeated
                ' call skips this step.
                FreeConsole()
            Catch ex As Exception

            End Try
            IsAttachedToConsole = False
        End If

        frmMain.CollapsibleGB_ConfigGE = Nothing

    End Sub
    ''' <summary>
    ''' Returns the largest value of val1 and val 2
    ''' </summary>
    Public Function Max(ByVal Val1 As Double, ByVal Val2 As Double) As Double
        ' On a tie, Val1 is returned.
        If Val1 >= Val2 Then
            Return Val1
        Else
            Return Val2
        End If
    End Function

    ''' <summary>
    ''' Body of the watchdog thread. In automatic modes it checks once per second whether the time
    ''' since TicksWatchDogLastActivity exceeds the timeout; on expiry it sets boolAbortConnection
    ''' and runs the CONNECTION_ABORTED_BY_WATCHDOG operation. In other automatic modes the thread
    ''' then ends. In command-line mode it keeps watching and forces shutdown if the process is
    ''' still running 60 s after that request. In Manual mode it only sleeps.
    ''' </summary>
    Public Sub WatchDogInactivity()

        Const DEFAULT_CLOSE_TERMINAL_TIMEOUT As Single = 120
        Const APPLICATION_FORCE_CLOSE_LIMIT As Double = 60

        Dim PreviousRequestInactivityDisconnectTime As Date
        Dim Duration As Double
        Dim TimeoutPeriod As Double
        Dim DurationPast As Double

        PreviousRequestInactivityDisconnectTime = Nothing
        DurationPast = 0

        TimeoutPeriod = 120

        'Check for inactivity
        If TimeoutPeriod > 0 Then
            'Initialise the terminal activity tracker
            TicksWatchDogLastActivity = Now.Ticks
            ' The activity stamp is reset when the thread starts, so inactivity is measured from
            ' launch until TicksWatchDogLastActivity is next updated.
            Do While TimeoutPeriod > 0
                If Not (ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual) Then
                    'If we're not in the process of closing down from a previous request, or within a dialog (which will have a timeout of their own) then..
                    If PreviousRequestInactivityDisconnectTime = Nothing Then
                        'Duration of inactivity
                        Duration = (Now.Ticks - TicksWatchDogLastActivity) / TimeSpan.TicksPerSecond
                        ' Recomputed on every pass, so a changed MinimumTimeout takes effect.
                        ' Example: MinimumTimeout 50 gives max(150, 120) = 150 s, while 30 gives
                        ' 120 s.
                        TimeoutPeriod = Max(3 * MinimumTimeout, DEFAULT_CLOSE_TERMINAL_TIMEOUT)

                        If Not (TimeoutPeriod = DurationPast) Then _
                            DurationPast = TimeoutPeriod

                        If Duration > TimeoutPeriod Then
                            'WatchDog reached timeout. Auto disconnect device
                            boolAbortConnection = True
                            Call AutoExecuteOperation(AutoOperationConstants.CONNECTION_ABORTED_BY_WATCHDOG, Format(Duration, "0"), "")
                            ' Recording the request time sends later passes to the force-close
                            ' branch instead of repeating the abort request.
                            PreviousRequestInactivityDisconnectTime = Now
                            If Not (ModeAutomaticOperation = EnumAutoOperationModeConstants.AutoCommandLine) Then Exit Do
                        End If
                    ElseIf ModeAutomaticOperation = EnumAutoOperationModeConstants.AutoCommandLine Then
                        'Check that auto-disconnect request has not yet timed out from being in the process of being requested
                        Duration = Now.Subtract(PreviousRequestInactivityDisconnectTime).TotalSeconds
                        ' Example: if the request was made at t and the process is still running
                        ' at t + 61 s, it is ended here.
                        If Duration > APPLICATION_FORCE_CLOSE_LIMIT Then
                            'Auto disconnect request has timed out
                            OutputConsoleMessage("Application forcefully terminated by watchdog. Previous requests to disconnect, due to inactivity, timed out (" & APPLICATION_FORCE_CLOSE_LIMIT & " seconds).", True, True)
                            ' Passing True keeps this watchdog thread from aborting itself during
                            ' shutdown. End then terminates the process at once.
                            PrepareForImminentShutdown(True)
                            End
                        End If
                    End If
                End If
                'Sleep for a second
                Threading.Thread.Sleep(1000)
            Loop
        Else
            MsgBox("Watch dog inactivity timeout is set to zero!", MsgBoxStyle.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' Reads a dial-list text file and builds one GasExplorer command line per quoted record. If
    ''' the file exists it returns True with CommandLines filled; otherwise it shows a critical
    ''' message box and returns False with an empty array. Each quoted line must supply at least
    ''' nine comma-separated fields, of which the code uses 0 (serial), 1 (dial number), 3
    ''' (address), 4 (command string), 5 (password) and 8 (download value).
    ''' </summary>
    Public Function GetDialListCommandLines( _
                                        ByVal PathDialInText As String, _
                                        ByRef CommandLines() As String, _
                                        Optional ByVal ModemComPort As String = "COM1" _
                    ) As Boolean


        Dim DialLines() As String
        Dim DialParts As String()
        Dim i, n As Integer
        Dim CAV As CTextRecord = Nothing
        Dim CommandLine As String
        Dim RteString As String
        Dim SplitInfo() As String
        Dim DialInfo()() As String = New String(-1)() {}
        Dim ri As Integer
        Dim DialNumbers() As String = {}
        Dim Text As String
        Dim CmdSub As String
        Dim Pass As String

        Dim SuccessCode As Boolean

        SuccessCode = False

        CommandLine = ""
        Text = ""
        CmdSub = ""
        Pass = ""

        'Initialise CommandLine to empty array (failure if we return not having filled it)
        ReDim CommandLines(-1)

        'Split dialin file contents into array, where each element is a dial line 
        If File.Exists(PathDialInText) Then

            'Read dialin.txt, split into text lines
            DialLines = File.ReadAllLines(PathDialInText)

            'Convert DialLines to 2d array
            Dim iDim As Integer = DialLines.Length - 1
            For i = 0 To iDim
                ' Only lines starting with a double quote are treated as records. Fields are split
                ' at every comma and only then stripped of surrounding quotes, so a quoted field
                ' cannot contain a comma.
                If DialLines(i).StartsWith(Chr(34)) Then
                    SplitInfo = Split(DialLines(i), ",")
                    Dim jDim As Integer = SplitInfo.Length - 1
                    For n = 0 To jDim
                        'Trim quotation marks
                        SplitInfo(n) = SplitInfo(n).TrimStart(CChar(Chr(34))).TrimEnd(CChar(Chr(34)))
                    Next
                    ri = DialInfo.Length
                    ReDim Preserve DialInfo(ri)
                    DialInfo(ri) = SplitInfo
                    ' DialNumbers mirrors DialInfo index by index, so it can serve as the sort key
                    ' for Array.Sort.
                    AppendText(DialNumbers, SplitInfo(1), True)
                End If
            Next

            'Sort array so that format is sorted by dial number
            Array.Sort(DialNumbers, DialInfo)

            'Files which have a common phone number and DialExactly set to no, should cause the next dialnum file (which is dialexactly yes) to be ignored
            Dim iDimB As Integer = DialInfo.Length - 1
            ' Sorting by dial number puts records for the same number next to each other, and this
            ' neighbour pass relies on that. Address "2" becomes "200", and an adjacent record
            ' with the same number and address "1" becomes "100". Example: two records for one
            ' number with addresses "1" and "2" end up as "100" and "200".
            For i = 0 To iDimB
                If DialInfo(i)(3) = "2" Then
                    DialInfo(i)(3) = "200"
                    If i > 0 Then
                        If DialInfo(i - 1)(1) = DialInfo(i)(1) Then
                            If DialInfo(i - 1)(3) = "1" Then _
                                DialInfo(i - 1)(3) = "100"
                        End If
                    End If
                    If i < DialInfo.Length - 1 Then
                        If DialInfo(i + 1)(1) = DialInfo(i)(1) Then
                            If DialInfo(i + 1)(3) = "1" Then _
                                DialInfo(i + 1)(3) = "100"
                        End If
                    End If
                End If
            Next

            Dim iDimD As Integer = DialInfo.Length - 1
            ' Any "1" still left had no "2" partner, so its address is blanked.
            For i = 0 To iDimD
                If DialInfo(i)(3) = "1" Then
                    DialInfo(i)(3) = ""
                End If
            Next

            'Construct command-lines
            Dim iDimC As Integer = DialInfo.Length - 1
            For i = 0 To iDimC
                ' "E1V0" is removed from the command string, and a non-empty remainder is wrapped
                ' in double quotes so it passes as a single argument.
                RteString = Trim(DialInfo(i)(4).Replace("E1V0", ""))
                If RteString.Length > 0 Then _
                    RteString = Chr(34) & RteString & Chr(34)
                CmdSub = RteString
                'Get password
                Pass = Trim(DialInfo(i)(5))
                ' A blank password adds no -pwd option.
                If Pass.Length > 0 Then _
                    Pass = "-pwd " & Pass

                'Command line
                CommandLine = JoinTextArray(New String() {"GasExplorer.exe ", "-sn" & DialInfo(i)(0), _
                                "-modem", ModemComPort, _
                                DialInfo(i)(1), DialInfo(i)(3), CmdSub, Pass, "-dwn", "p" & DialInfo(i)(8)}, " ", True, True)
                ' Each line holds -sn with the serial, -modem with the port, dial number, address,
                ' quoted command, optional password, and -dwn with "p" followed by field 8.
                AppendText(CommandLines, CommandLine, True)
            Next

            SuccessCode = True
        Else
            'Missing dialin.txt file
            AppMsgBox("File not found: " & PathDialInText, MsgBoxStyle.Critical, "")
        End If

        GetDialListCommandLines = SuccessCode

    End Function

    ''' <summary>
    ''' Builds GasExplorer command-line arguments from one CUS entry, which is comma-separated,
    ''' quote-trimmed and needs at least nine fields. Returns True with ReturnedCommandLineString
    ''' filled. If the entry is too short or the dial number fits neither pattern, it returns False,
    ''' clears the string and sets ErrorMessage.
    ''' </summary>
    Public Function GetCommandLineArgsFromCUS( _
                                    ByVal TextCUS As String, _
                                    ByRef ReturnedCommandLineString As String, _
                                    Optional ByVal ModemComPort As String = "COM1", _
                                    Optional ByVal IncludeDeviceAddress As Boolean = True, _
                                    Optional ByVal ExcludeAppNameExe As Boolean = False, _
                                    Optional ByRef ErrorMessage As String = "" _
                     ) As Boolean

        Dim i As Integer
        Dim parts() As String
        Dim sRte As String = ""
        Dim sCmd As String = ""
        Dim sPass As String = ""
        Dim sApp As String = ""
        Dim sComPort As String = ""
        Dim sAddress As String = ""
        ' netnumber matches name-like text, then ":" or "*", then digits, such as "host1*4001".
        ' modemnumber matches a run of eight or more digits. The network alternative is tried
        ' first at each position, so text that matches both takes the network form.
        Dim rxDialNumberPattern As New Regex("(?<netnumber>[\w\d\.]+(:|\*)\d+)|(?<modemnumber>\d{8,})")
        Dim rxMatch As Match
        Dim sTmpPath As String = ""
        Dim Cav As New CTextRecord
        Dim ParameterSum() As String

        ErrorMessage = ""
        ' An empty port falls back to "COM1"; a COM key in field 6 can still override it later.
        If ModemComPort = "" Then _
            ModemComPort = "COM1"
        'Split CUS entry into parts, trimming quotation marks
        parts = Split(Trim(TextCUS), ",")
        Dim iDim As Integer = parts.Length - 1
        For i = 0 To iDim
            parts(i) = Trim(parts(i)).TrimStart(CChar(Chr(34))).TrimEnd(CChar(Chr(34)))
        Next
        If parts.Length > 8 Then
            'PartTexts have expected length
            'Get parts
            If IncludeDeviceAddress Then
                sAddress = parts(3)
                ' The address is kept only for the 845 type derived from the serial. There, "1"
                ' and "2" expand to "100" and "200" and other values pass through; other types get
                ' no address.
                Select Case ReturnDerivedDeviceTypeFromSerial(parts(0))
                    Case STR_DEVICE_TYPE_845
                        'Remove the 1/2 here for a 845-basestation
                        If sAddress = "1" Then
                            sAddress = "100"
                        ElseIf sAddress = "2" Then
                            sAddress = "200"
                        End If

                    Case Else
                        sAddress = ""
                End Select
            End If

            sRte = parts(4)
            sRte = sRte.Replace("E1V0", "")

            If sRte.Length > 0 Then _
                sRte = Chr(34) & sRte & Chr(34)
            sCmd = sRte

            ' By default the first argument is the running executable's file name;
            ' ExcludeAppNameExe leaves it empty.
            If Not ExcludeAppNameExe Then _
                sApp = System.IO.Path.GetFileName(System.Windows.Forms.Application.ExecutablePath)
            'Construct command line
            ParameterSum = New String() {sApp, "-sn" + parts(0)}

            ' Field 6 is parsed as a text record. Its TMP value becomes a quoted -tmp option, and
            ' a non-empty COM value sets the port to "COM" followed by that value.
            Cav.Text = parts(6)
            'Set directory path for DWN file and working database
            sTmpPath = Cav.Value("TMP", "")

            If Cav.Value("COM", "") <> "" Then _
                ModemComPort = "COM" & Cav.Value("COM", "")

            rxMatch = rxDialNumberPattern.Match(parts(1))
            If rxMatch.Success Then
                If Not (rxMatch.Groups("modemnumber").Value = "") Then
                    ' Modem numbers produce "-modem port number address command". Network strings
                    ' produce "-net" with "*" turned into ":" (for example "host1*4001" becomes
                    ' "host1:4001") and carry no command string.
                    AppendElements(ParameterSum, New String() {"-modem", ModemComPort, parts(1), sAddress, sCmd})
                Else
                    AppendElements(ParameterSum, New String() {"-net", parts(1).Replace("*", ":"), sAddress})
                End If
            Else
                ErrorMessage = "Number provided does not resemble a network connection string or number for dialling a modem"
            End If

            AppendElements(ParameterSum, New String() { _
                                            IIf(parts(5).Length > 0, "-pwd " & parts(5), ""), _
                                            "-dwn", "p" & parts(8), _
                                            IIf(Not sTmpPath = "", "-tmp " & Chr(34) & sTmpPath & Chr(34), "")})

            ReturnedCommandLineString = Trim(JoinTextArray(ParameterSum, " ", True, True))
        Else
            'Expected length of array not reached
            ErrorMessage = "Number of parameters in CUS string is lower than expected"
        End If
        'Clear the command line on error
        If Not (ErrorMessage = "") Then _
            ReturnedCommandLineString = ""

        ' After a pattern mismatch the arguments are still assembled, but the clearing step above
        ' discards them.
        GetCommandLineArgsFromCUS = (ErrorMessage.Length = 0)

    End Function

    ''' <summary>
    ''' In Manual mode, unless SuppressNotRespondingDialog is set, it starts the dialog thread on
    ''' first use and then raises the request flag that thread polls. Failures to create or start
    ''' the thread are swallowed, and the flag is raised even then.
    ''' </summary>
    Public Sub LaunchNotResponding()

        If Not SuppressNotRespondingDialog Then
            If ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual Then
                If thNotRespondingDialog Is Nothing Then
                    Try
                        thNotRespondingDialog = CreateThread(AddressOf Main_ShowNotRespondingDialog)
                    Catch ex As Exception

                    End Try
                    If Not thNotRespondingDialog Is Nothing Then
                        Try
                            thNotRespondingDialog.Start()
                        Catch ex As Exception

                        End Try
                    End If
                End If
                'Request the not responding dialog, which is shown on a seperate thread
                boolRequestShowNotRespondingDialog = True
            End If

        Else

        End If

    End Sub


    ''' <summary>
    ''' Loop of the dialog thread. It polls every 100 ms and, when a request is pending, shows
    ''' frmNotResponding modally over frmMain unless boolAbortConnection is set. The flag is cleared
    ''' only after the dialog closes, so requests made while it is open are absorbed. The loop ends
    ''' once thNotRespondingDialog is set to Nothing.
    ''' </summary>
    Public Sub Main_ShowNotRespondingDialog()

        Do Until thNotRespondingDialog Is Nothing
            Threading.Thread.Sleep(100)
            If boolRequestShowNotRespondingDialog Then
                If Not boolAbortConnection Then _
                    frmNotResponding.ShowDialog(frmMain)
                boolRequestShowNotRespondingDialog = False
            End If
        Loop

    End Sub


    ''' <summary>
    ''' Returns an unstarted thread whose CurrentCulture comes from CULTURE_NAME_EN_AU, so number
    ''' and date formatting on it follows that culture rather than the machine's. The caller must
    ''' call Start.
    ''' </summary>
    Public Function CreateThread(ByVal threadSubroutine As Threading.ThreadStart) As Threading.Thread

        Dim NewThread As Threading.Thread


        NewThread = New Threading.Thread(threadSubroutine)

        'Use the application culture on the new thread
        NewThread.CurrentCulture = New CultureInfo(CULTURE_NAME_EN_AU)
        Return NewThread

    End Function

    ''' <summary>
    ''' Breaks on caps lock indicators in status bar
    ''' </summary>
    Public Sub BreakOnCapsLock()
        ' Has an effect only when APP_MODE is APPMODES.INTERNAL.
        If APP_MODE = APPMODES.INTERNAL Then
            If Control.IsKeyLocked(Keys.CapsLock) Then _
                Debugger.Break()
        End If
        Return
    End Sub

    ''' <summary>
    ''' Sets the supplied flag for the next break
    ''' </summary>
    ''' <remarks>The flag can be listed more than once</remarks>
    Public Sub SetBreakFlag(ByVal Flag As String)
        ' BreakFlags is a shared flag string read and written through SetFlagState and
        ' ReturnFlagState.
        SetFlagState(BreakFlags, Flag, True, False)
        Return
    End Sub

    ''' <summary>
    ''' Clears the supplied flag
    ''' </summary>
    Public Sub ClearBreakFlag(ByVal Flag As String)
        SetFlagState(BreakFlags, Flag, False, False)
        Return
    End Sub

    ''' <summary>
    ''' Clears all break flags
    ''' </summary>
    Public Sub ClearBreakFlags()
        BreakFlags = ""
        Return
    End Sub

    ''' <summary>
    ''' Breaks if the supplied flag has been set, or if no flag has been set and not flag is specified in the call to this function
    ''' </summary>
    Public Sub BreakOnFlag(Optional ByVal Flag As String = "")

        Dim Break As Boolean

        Break = False
        ' With no Flag, any set flag triggers a break; with a Flag, only that flag does. Outside
        ' internal mode nothing happens.
        If APP_MODE = APPMODES.INTERNAL Then
            If Flag = "" AndAlso BreakFlags <> "" Then
                Break = True
            ElseIf Not Flag = "" Then
                If ReturnFlagState(BreakFlags, Flag) Then _
                    Break = True
            End If
            If Break Then _
                Debugger.Break()
        End If

    End Sub

    ''' <summary>
    ''' Only ASCII A–Z and a–z count, so accented or other letters return False.
    ''' </summary>
    Public Function IsAlpha(ByVal C As Char) As Boolean
        ' Returns True if C is a letter 
        IsAlpha = ((C >= "A"c AndAlso C <= "Z"c) OrElse (C >= "a"c AndAlso C <= "z"c))
    End Function

    Public Function SafeJoin(ByVal Array() As String, ByVal Delimiter As String) As String
        ' Callers always receive a String instance, never Nothing.
        SafeJoin = Join(Array, Delimiter)
        If SafeJoin Is Nothing Then SafeJoin = ""
    End Function

    Public Function MySplit(ByVal Text As String, ByVal Delimiter As String) As String()
        ' VB string equality treats Nothing as "", so both give an empty array, whereas Split on
        ' "" would return one empty element. Splitting is case-sensitive.
        If Text = "" Then
            Return New String() {}
        Else
            Return Split(Text, Delimiter, , CompareMethod.Binary)
        End If
    End Function

    ''' <summary>
    ''' Ensures we are only dealing with empty strings (not those set to nothing)
    ''' </summary>
    Public Function SafeStr(ByVal Text As String) As String
        ' Because VB equality treats Nothing as "", this maps Nothing to "" and returns every
        ' other string as it is.
        If Text = vbNullString Then Return ""
        Return Text
    End Function

    ''' <summary>
    ''' Fills the interval-combination settings for the 3000 profile layout. Each column entry pairs
    ''' a name with a format after the colon, such as "gastemp:0.0000". Columns go into the average,
    ''' incremental and maintain-state lists; the interpolate, max and min lists are empty and the
    ''' interpolation link count is zero.
    ''' </summary>
    Public Sub GetProfileIntervalCombinationData3000(ByRef ProfileIntervalCombinationData As StructIntervalCombinationData)

        ProfileIntervalCombinationData.ColumnNamesDateTime = New String() _
                                                            {"date/time:dd/MM/yy HH:mm:ss"}
        ProfileIntervalCombinationData.ColumnNamesAverage = New String() _
                                                            {"gastemp:0.0000", "casetemp:0.0000", "gaspress:0.0000", "auxpress:0.0000"}
        ProfileIntervalCombinationData.ColumnNamesIncremental = New String() _
                                                            {"uncorr:0.0000", "corr:0.0000"}
        ProfileIntervalCombinationData.ColumnNamesMaintainState = New String() _
                                                            {"aux1", "aux2", "aux3", "aux4"}
        ProfileIntervalCombinationData.NumberOfLinks_IncrementInterpolate = 0
        ProfileIntervalCombinationData.ColumnNamesInterpolate = New String() _
                                                            {}
        ProfileIntervalCombinationData.ColumnNamesMaintainMax = New String() _
                                                            {}
        ProfileIntervalCombinationData.ColumnNamesMaintainMin = New String() _
                                                            {}
        ' Timestamps are treated as the start of each interval, and DateMin sets a lower date
        ' bound.
        ProfileIntervalCombinationData.DateTimeIsStartOfInterval = True
        ProfileIntervalCombinationData.DateMin = #1/1/2010#

    End Sub

End Module
