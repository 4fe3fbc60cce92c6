Imports System.IO
Imports System.Text.RegularExpressions

Partial Module modGlobal
    'these variables are used to determine whether any command line args were provided
    Public StdOut As ConsoleTraceListener
    Public StdErr As ConsoleTraceListener


    ''' <summary>
    ''' All outputs are cleared first. An empty command returns with no error. Otherwise
    ''' ErrorMessage stays "" only when every character was consumed and at least one data type was
    ''' requested.
    ''' </summary>
    Private Sub ExtractCommandLineArgs(CommandText As String, 
                                       ByRef ModemNumber As String, ByRef ModemComPort As String, 
                                       ByRef DeviceAddress As String, ByRef ModemText As String, 
                                       ByRef SerialNumber As String, ByRef Timeout As Integer, 
                                       ByRef Password As String, ByRef DownloadDaysProfile As Integer, 
                                       ByRef DownloadDaysEventLog As Integer, ByRef NetworkHost As String, 
                                       ByRef NetworkPort As String, ByRef ProfileTemplate As String, 
                                       ByRef ErrorMessage As String)

        ' Only the first -modem is used. Only whitespace may separate the number or id from the
        ' quoted text, because the characters in that gap are not masked.
        Dim regexModem As New Regex("(?<groupname>-modem)(\s+(?<comport>com\d+))?(\s+(?<number>\+?\d+))(\s+(?<id>\d{1,4}))?([^""-]+(?<quotedtext>""(?<text>[^""]*)""))?", RegexOptions.IgnoreCase)
        Dim regexPassword As New Regex("(?<allpassword>-pwd\s+(?<password>[^\s]+))", RegexOptions.IgnoreCase)
        Dim dateparts() As String = {"(\s+(?<group>(ep|pe)(?<pedate>(?<peyear>\d\d\d\d)(?<pemonth>\d\d)(?<peday>\d\d))))?(\s+(?<group>(ep|pe)(?<pedays>\d{0,3})))?",
                                     "(\s+(?<group>p(?<pdate>(?<pyear>\d\d\d\d)(?<pmonth>\d\d)(?<pday>\d\d))))?(\s+(?<group>p(?<pdays>\d{0,3})))?",
                                     "(\s+(?<group>e(?<edate>(?<eyear>\d\d\d\d)(?<emonth>\d\d)(?<eday>\d\d))))?(\s+(?<group>e(?<edays>\d{0,3})))?"}
        ' After -dwn the parts must come in this order: pe or ep, then p, then e, then p again.
        ' Each part is an optional yyyymmdd date followed by optional days. Parts out of that
        ' order stay unmasked and are reported as unexpected text. With two p parts, the later
        ' capture supplies the value.
        Dim DownloadPattern As String = "(?<groupname>-dwn)" & String.Concat(dateparts(0), dateparts(1), dateparts(2)) & dateparts(1)
        ' Unlike the modem, network and template patterns this one is case sensitive, so "-DWN" or
        ' "P30" is left unmatched.
        Dim regexDownload As New Regex(DownloadPattern)
        ' Masking replaces processed text with periods, so only characters other than periods and
        ' whitespace count as leftovers. A period in the original input is never reported.
        Dim regexNonBlank As New Regex("[^.\s]", RegexOptions.IgnoreCase)
        Dim regexNumber As New Regex("\d")
        ' This pattern is case sensitive and the whitespace after -sn is optional, so "-sn123" is
        ' accepted.
        Dim regexSerial As New Regex("(?<groupname>-sn\s*(?<serialnumber>\d+))")
        Dim regexAutoTerminate As New Regex("(?<atc>-atc)")
        ' This matches a "?" anywhere, including inside quoted modem text or a template name, so
        ' any question mark shows usage and stops parsing.
        Dim regexUsage As New Regex("(-|/)?\?")
        ' A host may hold only letters, digits, underscores and periods. A name with a hyphen does
        ' not match and is left as unexpected text.
        Dim regexNetwork As New Regex("(?<groupname>-net)\s+(?<nethostportid>(?<nethost>[\w\d\.]+):(?<netport>\d+)(\s+(?<id>\d{1,4})?)?)", RegexOptions.IgnoreCase)
        Dim regexNonNumeric As New Regex("\D+")
        Dim regexProfileTemplate As New Regex("(?<groupname>-tmp\s*""(?<template>[^""]*)"")", RegexOptions.IgnoreCase)

        Dim Matches As Match
        ' Every pattern runs against the unchanged CommandText. This copy is masked with
        ' same-length runs, so capture indexes still line up with it.
        Dim InputCommand As String = CommandText
        Dim DataTypeText() As String = {"p|profile data", "e|event log data", "pe|profile and event log data"}
        Dim DataText() As String, DataGroupName As String
        Dim NumberOfDays(2) As Integer '(0:profile data, 1:event log data, 2:both profile and event log data)

        Dim DataTypeIndex As Integer
        Dim DateSpecified As String = "", EnteredDate As Date

        ErrorMessage = "" 'reset the error message variable

        'reset output variables to blank/zero
        ModemNumber = ""
        ModemComPort = ""
        DeviceAddress = ""
        ModemText = ""
        Password = ""
        SerialNumber = ""
        Timeout = 0
        DownloadDaysEventLog = 0
        DownloadDaysProfile = 0
        NetworkHost = ""
        NetworkPort = ""
        ProfileTemplate = ""

        If CommandText = "" Then Exit Sub 'exit without raising an error

        '-------------------------------
        'FIRSTLY check whether usage information is needed
        Matches = regexUsage.Match(CommandText)
        If Matches.Success Then
            OutputUsageToConsole(False)
            ' This message is non-empty but adds no text, so the call reports failure after the
            ' usage has been written.
            ErrorMessage = vbNewLine
            Exit Sub
        End If

        Matches = regexModem.Match(CommandText)
        If Matches.Success Then
            'the group captures are not always in the order in which they occur in the string
            ModemNumber = Matches.Groups("number").Value
            DeviceAddress = Matches.Groups("id").Value
            ModemText = Matches.Groups("text").Value
            ModemComPort = Matches.Groups("comport").Value

            'prepare to remove  the data which has just been processed
            MaskGroupCharacters(InputCommand, Matches, {"groupname", "number", "comport", "id", "quotedtext"}, "."c)

            'validate the  ModemNumber
            Dim Numbers As MatchCollection = regexNumber.Matches(ModemNumber)
            ' Only digits are counted, so a leading "+" is ignored; "+12345678" has 8 digits and
            ' passes.
            If Numbers.Count < 8 Or Numbers.Count > 12 Then
                ErrorMessage = "Invalid phone number [" & ModemNumber & "]. Must contain 8-12 digits"
                Exit Sub
            End If
        Else 'command line argument with a modem specification was NOT provided
        End If


        Matches = regexNetwork.Match(CommandText)
        If Matches.Success Then
            NetworkHost = Matches.Groups("nethost").Value
            NetworkPort = Matches.Groups("netport").Value
            ' When both -modem and -net are given, this replaces the modem id, with an empty
            ' string if -net has no id.
            DeviceAddress = Matches.Groups("id").Value

            'prepare to mask the data which has just been processed
            MaskGroupCharacters(InputCommand, Matches, {"groupname", "nethostportid", "id"}, "."c)
        Else 'command line argument with a network specification was NOT provided
        End If

        Matches = regexPassword.Match(CommandText)
        If Matches.Success Then
            Password = Matches.Groups("password").Value
            'now, prepare to mask the data which has just been processed
            MaskGroupCharacters(InputCommand, Matches, {"allpassword"}, "."c)
        End If

        Matches = regexSerial.Match(CommandText)
        If Matches.Success Then
            SerialNumber = Matches.Groups("serialnumber").Value
            'now, prepare to mask the data which has just been processed
            MaskGroupCharacters(InputCommand, Matches, {"groupname"}, "."c)
        End If

        Matches = regexProfileTemplate.Match(CommandText)
        If Matches.Success Then
            ProfileTemplate = Matches.Groups("template").Value
            'now, prepare to mask the data which has just been processed
            MaskGroupCharacters(InputCommand, Matches, {"groupname"}, "."c)
        End If

        Matches = regexDownload.Match(CommandText)
        If Matches.Success Then
            ' According to 'regexDownload', each of these groups may contain two distinct matches:
            ' are both valid: downloadpdays and downloadpdate. 
            ' The aim is to:
            ' (a) convert date into numbers of days
            ' (b) replace any 'downloaddays' value with the maximum number of downloaddays value

            Dim GroupSegment As Match
            For DataTypeIndex = 0 To UBound(DataTypeText)
                DataText = Split(DataTypeText(DataTypeIndex), "|")
                DataGroupName = DataText(0)

                'get the number of days
                NumberOfDays(DataTypeIndex) = CInt(Val(Matches.Groups(DataGroupName & "days").Value))

                'get any date value that may be specified...
                DateSpecified = Matches.Groups(DataGroupName & "date").Value
                If DateSpecified <> "" Then 'a profile date was supplied
                    'enclose the following code segment with error detection code
                    On Error Resume Next

                    ' An impossible date, such as month 13, makes the Date constructor throw. On
                    ' Error Resume Next turns that into the non-zero Err.Number tested below.
                    EnteredDate = New Date(CInt(Val(Matches.Groups(DataGroupName & "year").Value)),
                                           CInt(Val(Matches.Groups(DataGroupName & "month").Value)),
                                           CInt(Val(Matches.Groups(DataGroupName & "day").Value)))
                    If Err.Number = 0 Then 'then date is OK[ie. a valid date]
                        'calculate the difference between todays date and the date less any data processed already
                        If Now > EnteredDate Then 'entered date is in the past, as expected,
                            ' Example: a date ten days ago gives (Now - EnteredDate).Days = 10, so
                            ' 11 days. A date of today is midnight and so before Now; it passes
                            ' the test above and gives 1.
                            NumberOfDays(DataTypeIndex) = (Now - EnteredDate).Days + 1
                        Else 'the entered date is today or in the future
                            ErrorMessage = "Download date (" & EnteredDate.ToString("dd/MM/yyyy") & ") for " & DataText(1) & " must be *before* todays date (" & Now.ToString("dd/MM/yyyy") & ")"
                            Exit Sub
                        End If
                    Else 'date is NOT valid
                        Err.Clear()
                        ErrorMessage = "Invalid date [" & DateSpecified & "] passed for " & DataText(1) & ". Expected format is: yyyymmdd"
                        Exit Sub
                    End If

                    'turn error detection back on
                    On Error GoTo 0
                End If
            Next DataTypeIndex
            ' At this point 'NumberOfDays' array contains values based on the dates 
            ' selected AND (if there are multiple instances of the same 'DataType') 
            ' the last instance of that type of data
            DownloadDaysProfile = NumberOfDays(0)
            DownloadDaysEventLog = NumberOfDays(1)

            'other date groups were provided so evaluate these
            For DataTypeIndex = 2 To UBound(NumberOfDays)
                ' A combined pe or ep value above zero replaces both separate values.
                If NumberOfDays(DataTypeIndex) > 0 Then
                    DownloadDaysProfile = NumberOfDays(DataTypeIndex)
                    DownloadDaysEventLog = NumberOfDays(DataTypeIndex)
                End If
            Next

            'extract any download character sequences discovered
            Dim MatchIndex As Integer
            ' A type named without days or a date is still 0 here, so it is set to -1 to count as
            ' requested. The first non-digit run of a capture is its type, for example "p" from
            ' "p30".
            For MatchIndex = 0 To Matches.Groups("group").Captures.Count - 1
                GroupSegment = regexNonNumeric.Match(Matches.Groups("group").Captures(MatchIndex).Value)
                If GroupSegment.Success Then
                    If DownloadDaysProfile = 0 Then
                        If InStr(" p pe ep ", " " & GroupSegment.Value.ToString & " ") <> 0 Then DownloadDaysProfile = -1
                    End If
                    If DownloadDaysEventLog = 0 Then
                        If InStr(" e pe ep ", " " & GroupSegment.Value.ToString & " ") <> 0 Then DownloadDaysEventLog = -1
                    End If

                    If DownloadDaysProfile <> 0 And DownloadDaysEventLog <> 0 Then
                        'the data specifications have been satisfied
                        Exit For
                    Else
                        'need to find more data specifications
                    End If
                End If
            Next

            'Now, prepare to mask the data which has just been processed
            MaskGroupCharacters(InputCommand, Matches, {"groupname", "group"}, "."c)
        Else 'command line argument with a download specification was NOT provided
        End If

        If ErrorMessage = "" Then
            'now, check whether any unexpected text items remain
            If regexNonBlank.Match(InputCommand).Success Then
                'there is data left which was NOT processed!
                ErrorMessage = "Unexpected character sequence(s) detected:" & vbNewLine & "Original: " & CommandText & vbNewLine & "Masked:   " & InputCommand

            Else 'no characters remain from the Entry, so OK to finish
                ' A non-empty command with no -dwn part, or one requesting no data, ends here with
                ' an error even when modem or network details were valid.
                If DownloadDaysProfile = 0 And DownloadDaysEventLog = 0 Then
                    'check whether no dates were specified for downloading ANY data
                    ErrorMessage = "No dates have been specified for downloading any data"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each capture is overwritten by a run of the same length, so the string length never changes
    ''' and indexes from later captures stay valid. A group that took no part has no captures and
    ''' changes nothing.
    ''' </summary>
    Private Sub MaskGroupCharacters(ByRef Text As String, ByRef CaptureCollection As CaptureCollection, MaskCharacter As Char)
        Dim CaptureInstance As Capture, Characters As String

        'generate a series of identical characters of the same length as the capture length 
        For Each CaptureInstance In CaptureCollection
            Characters = New String(MaskCharacter, CaptureInstance.Length)
            'remove and insert characters
            Text = Text.Remove(CaptureInstance.Index, CaptureInstance.Length)
            Text = Text.Insert(CaptureInstance.Index, Characters)
        Next
        'capture object provides index and length of mask characters
    End Sub

    Private Sub MaskGroupCharacters(ByRef Text As String, ByRef Match As Match, ByRef GroupNames() As String, MaskCharacter As Char)
        Dim GroupNameIndex As Integer

        For GroupNameIndex = 0 To UBound(GroupNames)
            MaskGroupCharacters(Text, Match.Groups(GroupNames(GroupNameIndex)).Captures, MaskCharacter)
        Next
    End Sub

    ''' <summary>
    ''' Takes the first queued entry and runs it, doing nothing while an operation, a connect or a
    ''' disconnect is in progress. AutomaticOperationsSchedule must be an array, not Nothing, before
    ''' this is called.
    ''' </summary>
    Public Sub ProcessNextScheduledAutomaticOperation()

        Dim Operation As AutoOperationConstants
        Dim ErrorMessage As String = ""
        'process the next automatic operation to execute on 
        'the basis that the first item in the array is to be carried out next
        If AutomaticOperationRunning = True Then Exit Sub
        If ConnectingToDevice = True Then Exit Sub
        If DisconnectingFromDevice = True Then Exit Sub

        If AutomaticOperationsSchedule.Length > 0 Then
            Dim NextInteger As Integer
            'remove the first item from the array and reduce the index values of 
            'all other items by 1

            With AutomaticOperationsSchedule(0)
                Operation = .Operation
                ' Entries queued with the default ExitCode of 0 set the process exit code back to
                ' 0 when they run; -1 leaves it unchanged.
                If .ExitCode > -1 Then Environment.ExitCode = .ExitCode
            End With
            For NextInteger = 0 To UBound(AutomaticOperationsSchedule) - 1
                AutomaticOperationsSchedule(NextInteger) = AutomaticOperationsSchedule(NextInteger + 1)
            Next

            'remove the last entry (as its index was just reduced by 1 to duplicate the 2nd last item)
            ReDim Preserve AutomaticOperationsSchedule(AutomaticOperationsSchedule.Length - 2)
            ' This is set before the operation starts and is not cleared here, so no further entry
            ' is taken until it is reset. ClearAutomaticOperationsSchedule is one place that
            ' resets it.
            AutomaticOperationRunning = True
            ' A failure ends a command-line run at once, unless the operation has queued its own exit.
            If Not AutoExecuteOperation(Operation, "", ErrorMessage) And ModeAutomaticOperation = EnumAutoOperationModeConstants.AutoCommandLine _
                And Not AutomaticOperationsSchedule.Any(Function(Entry) Entry.Operation = AutoOperationConstants.APPLICATION_EXIT) Then
                AutoExitApplication(ErrorMessage, EXIT_CODE_FAIL)
            End If

        Else 'no more scheduled activities to process
        End If

    End Sub

    Public Sub ScheduleAutomaticOperations(Operations() As AutoOperationConstants)
        Dim Operation As AutoOperationConstants

        'queue the list of operations sequentially
        For Each Operation In Operations
            ScheduleAutomaticOperation(Operation)
        Next
    End Sub

    Public Sub ScheduleAutomaticOperation(Operation As AutoOperationConstants, Optional ExitCode As Integer = 0)
        ' The cancel flag is raised as soon as the exit is queued, before it runs.
        If Operation = AutoOperationConstants.APPLICATION_EXIT Then boolCancelRequested = True

        'add another item to the array
        ReDim Preserve AutomaticOperationsSchedule(AutomaticOperationsSchedule.Length)
        With AutomaticOperationsSchedule(AutomaticOperationsSchedule.Length - 1)
            .Operation = Operation
            .ExitCode = ExitCode
        End With
    End Sub

    Public Sub ClearAutomaticOperationsSchedule()
        ' An upper bound of -1 leaves an empty array rather than Nothing, so Length works on it.
        ReDim AutomaticOperationsSchedule(-1)
        AutomaticOperationRunning = False
    End Sub

    Public Sub AutoExitApplication(ConsoleMessage As String, ExitCode As Integer)
        ' A non-zero exit code sends the message to standard error.
        If ConsoleMessage <> "" Then OutputConsoleMessage(ConsoleMessage, ExitCode <> 0)
        ' Dropping the queue and the running flag makes the exit the only and next entry.
        ClearAutomaticOperationsSchedule()
        ScheduleAutomaticOperation(AutoOperationConstants.APPLICATION_EXIT, ExitCode)
    End Sub

    Public Sub OutputConsoleMessage(Text As String, Optional IsError As Boolean = False, Optional ShowInSchedulerMessage As Boolean = True)
        'the aim of this procedure is to capture console-style application instructions
        'as distinct from those displayed on the eng/prog/temp screens, etc

        If boolCommandLineArgumentsProvided Or ModeAutomaticOperation = EnumAutoOperationModeConstants.AutoCommandLine Then
            If Not IsAttachedToConsole Then
                ' Attaching is tried only once, because IsAttachedToConsole is set whether or not
                ' AttachConsole succeeded.
                If boolAttachToConsole Then
                    Try
                        ' A process id of -1 attaches to the console of the parent process.
                        AttachConsole(-1)
                    Catch ex As Exception
                        'ignore this exception, since attachconsole only returns success if a console 
                        'application previously called freeconsole()
                    End Try
                    'the next statement **may** be redundant
                    IsAttachedToConsole = True
                End If
            End If
            If StdOut Is Nothing Then
                StdOut = New ConsoleTraceListener
            End If
            If StdErr Is Nothing Then
                ' The True argument makes this listener write to standard error.
                StdErr = New ConsoleTraceListener(True)
            End If
        ElseIf ModeAutomaticOperation = EnumAutoOperationModeConstants.AutoScheduler Then
            ' Scheduler mode creates no console listeners, so text reaches the console only if an
            ' earlier call created them.
            If ShowInSchedulerMessage Then SchedulerMessage = Text
        End If

        If LogConsole IsNot Nothing Then
            'capture all (scheduled) connection details since this procedure was first called
            LogConsole.AddEntry(Text, IIf(IsError, "ERROR", ""))
        End If

        ' The log receives every call, even empty text, but the console gets only non-empty text.
        If Text.Length > 0 Then
            If IsError Then
                If StdErr IsNot Nothing Then StdErr.WriteLine(Text)
            Else
                If StdOut IsNot Nothing Then StdOut.WriteLine(Text)
            End If
        End If

    End Sub

    'the array to receive the return value(s)
    Public Function FindFolders(ByVal RootPath As String, ByVal FolderName As String, Optional LimitToFirstFind As Boolean = False) As String()
        ' Matches folders whose full path equals RootPath & FolderName, so RootPath must end with
        ' "\". The Static values hold results across recursion. FolderCount is the depth, and the
        ' list is reset only on the outermost call, so only one search may run at a time.
        Dim FullFolderPath As String
        Static FolderCount As Integer = 0
        Static AllFolders() As String
        Dim RootFolder As String
        Dim SubFolders As IEnumerable(Of String)
        Dim IsFirstCall As Boolean

        IsFirstCall = (FolderCount = 0)
        FolderCount = FolderCount + 1
        Try
        If IsFirstCall Then
            ReDim AllFolders(-1)
        End If
        FullFolderPath = RootPath & FolderName

        'get a collection of all folders within the specified root path
        SubFolders = ReturnDirectories(RootPath, False)
        For Each RootFolder In SubFolders
            'check whether the root folder equals the target folder name
            If StrComp(RootFolder, FullFolderPath, CompareMethod.Binary) = 0 Then 'device folder matched!
                'record the name of the folder
                ReDim Preserve AllFolders(AllFolders.Length)
                AllFolders(AllFolders.Length - 1) = FullFolderPath
                If LimitToFirstFind And AllFolders.Length > 0 Then Exit For
            End If

            'check for sub folders by recursing into this procedure
            FindFolders(RootFolder & "\", FolderName, LimitToFirstFind)

            ' AllFolders is shared by all levels, so this carries the first-find stop out through
            ' every enclosing call.
            If LimitToFirstFind And AllFolders.Length > 0 Then Exit For
        Next

        FindFolders = AllFolders

        Finally
            FolderCount = FolderCount - 1
        End Try
    End Function
    ''' <summary>
    ''' Collects directories into a Static array across recursion. Only the outermost call returns
    ''' it; nested calls return an empty array. SearchCounter is the depth and the list is reset at
    ''' depth 0. Each folder's children are appended before their subfolders are visited.
    ''' </summary>
    Public Function ReturnDirectories(ByRef RootPath As String, Optional IncludeSubDirectories As Boolean = True) As String()
        Static Directories() As String = {}
        Static SearchCounter As Integer = 0
        Dim FolderCount As Integer
        Dim NewDirectories() As String = {}

        If SearchCounter = 0 Then
            ReDim Directories(-1)
        End If

        FolderCount = Directories.Length 'index of starting point to insert the newly discovered entries into the array

        SearchCounter = SearchCounter + 1
        Try

        NewDirectories = Directory.GetDirectories(RootPath)

        'add the newly discovered directories to the array
        If NewDirectories.Length > 0 Then
            'resize the array
            Array.Resize(Directories, Directories.Length + NewDirectories.Length)
            Array.Copy(NewDirectories, 0, Directories, FolderCount, NewDirectories.Length)
        End If

        If IncludeSubDirectories Then
            For Each SubDirectory As String In NewDirectories
                ReturnDirectories(SubDirectory) 'recurse
            Next
        End If

        Finally
            SearchCounter = SearchCounter - 1
        End Try

        If SearchCounter = 0 Then
            ReturnDirectories = Directories
        Else
            ReturnDirectories = New String() {}
        End If
    End Function

    Public Function AppMsgBox(Prompt As String, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As String = "") As MsgBoxResult
        If ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual Then
            AppMsgBox = MsgBox(Prompt, Buttons, Title)
        Else
            ' Exclamation is 48, which is Critical (16) and Question (32) together, so Critical
            ' and Question prompts are also logged as errors.
            OutputConsoleMessage("MsgBox:" & Title.ToString & " [" & Prompt.Replace(vbNewLine, " ") & "]", (Buttons And MsgBoxStyle.Exclamation) <> 0)
            ' Ok is returned whatever Buttons asks for, so a caller testing for Yes or No sees
            ' neither.
            Return MsgBoxResult.Ok
        End If
    End Function

    Public Function AppListBox(Message As String, EntriesText As String, ByRef ResponseIndex As Integer, Optional Title As String = "") As Boolean
        Dim ResponseText As String = ""

        If ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual Then
            If frmGetInput.GetInputList(EntriesText, ResponseText, "", Message, Title, ResponseIndex) Then
                'the -response argument is handled in the 'GetInputList' function
                Return True
            Else
                'no response was entered (or no valid response could be matched)
                Return False
            End If

        Else
            OutputConsoleMessage("InputList:" & Title.ToString & " [" & Message.Replace(vbNewLine, " ") & "]", , True)
            ' ResponseIndex is left as passed in, so the caller's starting value stands as the
            ' answer.
            Return True
        End If
    End Function

    Public Function JoinText(ByRef Text1 As String, ByRef Text2 As String, Optional Delimiter As String = "") As String
        ' The delimiter is added only when both parts are non-empty.
        If Text1 = "" Or Text2 = "" Then Return Text1 & Text2
        Return Text1 & Delimiter & Text2
    End Function

    Public Function JoinTextArray(ByRef TextArray() As String, Optional Delimiter As String = "", Optional IgnoreBlankStrings As Boolean = True, Optional TrimElements As Boolean = True) As String
        Dim JoinedText As String = ""
        Dim TextSegment As String
        Dim Index As Integer

        For Index = 0 To UBound(TextArray)
            If TrimElements Then
                TextSegment = Trim(TextArray(Index))
            Else
                TextSegment = TextArray(Index)
            End If
            ' With IgnoreBlankStrings False, blanks before the first non-blank element add no
            ' delimiter: {"", "a"} with "," gives "a", but {"a", ""} gives "a,".
            If TextSegment.Length > 0 OrElse Not IgnoreBlankStrings Then
                If JoinedText = "" Then
                    JoinedText = TextSegment
                Else
                    JoinedText += Delimiter & TextSegment
                End If
            End If
        Next

        Return JoinedText
    End Function

    Public Function JoinElements(Of Type)(SomeArray() As Type, Optional Delimiter As String = ",") As String
        'this function performs an oposite function to the Split() function
        Dim Index As Integer
        Dim JoinedText As String = ""

        For Index = 0 To SomeArray.Length - 1
            If Index > 0 Then JoinedText += Delimiter
            ' No element may be Nothing, since ToString is called on each one.
            JoinedText += SomeArray(Index).ToString
        Next

        Return JoinedText
    End Function

    Public Sub OutputUsageToConsole(Optional ForceOutput As Boolean = False)
        Static BlockDuplicateUsageText As Boolean = False

        ' Usage is written once per run unless ForceOutput is set.
        If Not BlockDuplicateUsageText Or ForceOutput Then
            ' Setting this first lets the output attach to the console in command-line mode.
            boolAttachToConsole = True
            OutputConsoleMessage(ReturnUsageText)
            BlockDuplicateUsageText = True
        End If

    End Sub

    Public Function ReturnUsageText() As String
        Return My.Resources.UsageText
    End Function

    ''' <summary>
    ''' Flags is either "" or space-separated names with a space at each end, for example " a b ".
    ''' The changed list comes back through Flags, while the return value is Flag.
    ''' </summary>
    Public Function SetFlagState(ByRef Flags As String, Flag As String, Value As Boolean, Optional AllowDuplicates As Boolean = False) As String
        'the 'flag' variable is simple text enclosed by spaces if true, else empty text ("")
        If Flag.Length > 0 Then
            If Value Then
                'add the specified flag if not already present in string 'flags' 
                If AllowDuplicates OrElse InStr(Flags, " " & Flag & " ") = 0 Then
                    If Flags = "" Then
                        Flags = " " & Flag & " "
                    Else
                        ' Flags already ends with a space, so only the name and one space are
                        ' appended.
                        Flags = Flags & Flag & " "
                    End If
                End If
            Else
                'remove the flag from the flags variable
                Dim Index As Integer = InStr(Flags, " " & Flag & " ")
                If Index > 0 Then
                    ' InStr is 1-based and points at the leading space, which as a 0-based index
                    ' is the flag's first letter. Removing "a" from " a b " is Remove(1, 2),
                    ' giving " b ".
                    Flags = Flags.Remove(Index, Flag.Length + 1)
                    ' Removing the last flag leaves a single space, which becomes "".
                    If Flags = " " Then Flags = ""
                End If
            End If
        End If
        Return Flag
    End Function

    Public Function ReturnFlagState(ByRef Flags As String, Flag As String) As Boolean
        ' The padding lets both " a b " and "a b" work. An empty Flag searches for two spaces, so
        ' it reports True when Flags is "" or padded.
        Return (" " & Flags & " ").IndexOf(" " & Flag & " ") > -1
    End Function

    Public Sub DebugComReadWrite(IsRead As Boolean, Text As String, BracketStart As String, BracketEnd As String, Optional InstanceCounter As Integer = -1)

        Dim InstanceText As String = ""
    End Sub

    ''' <summary>
    ''' With TimeSeconds of zero or less a box is shown and the function ends with its default
    ''' False, leaving StartTicks untouched.
    ''' </summary>
    Public Function TimeoutExpired(ByRef StartTicks As Long, TimeSeconds As Single, Optional ByRef ElapsedTime As Single = 0) As Boolean
        'determines the difference in time ('TimeSeconds') between 'StartTicks' and now and returns true if the time difference
        'has expired based on the current time. In the event timeoutexpired returns FALSE, ElapsedTime returns the time (in seconds)
        'that has elapsed since the 'StartTicks' was originally set.
        'TimeSeconds is expressed as the number of seconds  (can be expressed as an integer value or a single numeric value representing a fraction of a second)
        If TimeSeconds > 0 Then
            ' A StartTicks of 0 means not started: the first call records the start and returns
            ' False. Set it back to 0 to restart.
            If StartTicks = 0 Then
                StartTicks = Now.Ticks
                ElapsedTime = 0
                Return False
            Else
                'calculate the number of elapsed seconds
                'system ticks occur 10 million times per second (10**7)

                ElapsedTime = (Now.Ticks - StartTicks) / 10000000.0F

                ' A tick is 100 ns, so 25,000,000 ticks is 2.5 seconds. SuppressTimeouts keeps the
                ' result False, but ElapsedTime is still updated, also when True is returned.
                If ElapsedTime >= TimeSeconds And Not SuppressTimeouts Then
                    'time has elapsed
                    'abort sending request to device 
                    Return True
                Else
                    Return False
                End If
            End If
        Else
            'this shouldn't happen
            MsgBox("'TimeSeconds' parameter should be greater than zero!", MsgBoxStyle.Critical)
        End If
    End Function

    ''' <summary>
    ''' Only each control's own Enabled is checked, and an empty array gives True.
    ''' </summary>
    Public Function ControlsEnabled(ParamArray Controls() As Control) As Boolean
        Dim Control As Control

        For Each Control In Controls
            If Not Control.Enabled Then
                Return False
            End If
        Next

        Return True
    End Function

    Public Function ReturnTimeoutCount(TimeoutSeconds As Single, IntervalMilliseconds As Integer) As Integer
        ' Example: 5 s at 250 ms gives 20. CInt rounds to the nearest value, halves to even.
        ' IntervalMilliseconds must not be 0, because the division gives infinity and CInt throws.
        Return CInt(TimeoutSeconds / (IntervalMilliseconds / 1000.0F))
    End Function

    Public Function ReturnControlsInCollection(ControlCollection As Control.ControlCollection) As Control()
        Dim Control As Control
        Dim Controls() As Control = {}

        ' Only direct members of the collection are checked, so controls inside containers are
        ' left out. The order is kept.
        For Each Control In ControlCollection
            If TypeOf Control Is TextBox OrElse
                    TypeOf Control Is Label OrElse
                    TypeOf Control Is ComboBox OrElse
                    TypeOf Control Is CheckBox OrElse
                    TypeOf Control Is ListView Then
                ReDim Preserve Controls(Controls.Length)
                Controls(Controls.Length - 1) = Control
            End If
        Next

        Return Controls
    End Function

    Public Function SaveControlStates(Controls As Control.ControlCollection, Optional SubContainers As Boolean = True) As ControlState()
        Dim ControlArray() As Control

        ReDim ControlArray(-1)

        ' A collection that is Nothing or empty passes an empty array on.
        If Controls IsNot Nothing AndAlso Controls.Count > 0 Then
            ReDim ControlArray(Controls.Count - 1)
            For ControlIndex As Integer = 0 To Controls.Count - 1
                'save the control visiblity/enabled state in order to 
                'restore the state after processing
                ControlArray(ControlIndex) = Controls(ControlIndex)
            Next
        End If

        Return SaveControlStates(ControlArray, SubContainers)
    End Function
End Module
