Option Strict On
Option Explicit On

''' <summary>
''' A class for scheduling and executing/processing commands synchronously in background threads
''' </summary>
Public Class CCommandScheduler
    Structure StructCommand
        Dim ID As String
        Dim Command As String
        Dim Response As String
        Dim Executed As Boolean
        Dim CachedExecution As Boolean
        Dim ReturnCode As Integer
        Dim Processed As Boolean
        Dim GroupID As String
        Dim StatusExecute As String
        Dim StatusProcess As String
    End Structure

    ''' <summary>
    ''' Group this instance runs first. Commands of other groups run only when no unexecuted command
    ''' of this group is left.
    ''' </summary>
    Public GroupID As String = ""
    Public RaiseProcessEvent As Boolean = True
    Dim boolAllowReExecution As Boolean
    Dim boolAllowReProcessing As Boolean
    ''' <summary>
    ''' Grows by one element per new command and only shrinks through Clear.
    ''' </summary>
    Dim Commands() As StructCommand = {}
    Dim intNumberOfScheduledCommands As Integer = 0
    Dim intNumberOfProcessedCommands As Integer = 0
    Dim intNumberOfExecutedCommands As Integer = 0
    Dim boolExecutingCommand As Boolean = False
    Dim CounterError As Long = 0
    Dim SuppressErrorNotifications As Boolean = False
    Public Status As String = ""

    ''' <summary>
    ''' Duplicate detection in ScheduleCommand and the auto-clear in ExecuteScheduledCommand both
    ''' depend on these two flags.
    ''' </summary>
    Sub New(Optional AllowReExecution As Boolean = True, Optional AllowReProcessing As Boolean = True)
        GroupID = ""
        boolAllowReExecution = AllowReExecution
        boolAllowReProcessing = AllowReProcessing
    End Sub

    ''' <summary>
    ''' A handler's Response and ReturnCode are written straight into the command entry. Setting
    ''' Cancel leaves the command unexecuted so it is picked again on the next call.
    ''' </summary>
    Public Event ExecuteCommand(Command As String, ByRef Response As String, ByRef ReturnCode As Integer, ByRef Cancel As Boolean)
    ''' <summary>
    ''' Response is passed by value here, so a handler cannot alter the stored response.
    ''' </summary>
    Public Event ProcessCommand(EntryID As String, GroupID As String, Response As String, ByRef ReturnCode As Integer, ByRef Cancel As Boolean)

    ''' <summary>
    ''' Places a command into the schedule for synchronous execution in a background thread
    ''' and processing by the calling thread
    ''' The ID command and GroupID group can be used to specify the grouping of commands
    ''' by the calling subroutine/function for executing internal logic
    ''' </summary>
    Function ScheduleCommand(Command As String, ID As String,
                                      Optional ByRef GroupID As String = "",
                                      Optional ByRef StatusExecute As String = "",
                                      Optional ByRef StatusProcess As String = "") As Boolean
        Dim i As Integer
        Dim boolFound As Boolean
        ' An empty GroupID means the command belongs to this instance's own group.
        Dim GroupIDToAdd As String = GroupID
        If GroupIDToAdd.Length = 0 Then
            GroupIDToAdd = Me.GroupID
        End If
        boolFound = False
        ' The lookup for an existing entry runs only when both re-execution and re-processing are
        ' off. A match on Command, ID and group is then not added a second time.
        If Not (boolAllowReExecution Or boolAllowReProcessing) Then
            'Look for matching command in the list and reschedule it if already present
            For i = 0 To Commands.Length - 1
                With Commands(i)
                    If .Command = Command Then
                        If .ID = ID Then
                            If .GroupID = GroupIDToAdd Then
                                If .Executed And boolAllowReProcessing Then
                                    'We previously executed and processed the command but wish to re-schedule and re-execute the command
                                    .Executed = False
                                    intNumberOfScheduledCommands += 1
                                    intNumberOfExecutedCommands -= 1  '(this counter variable is used by this class to schedule at the class level)
                                    .CachedExecution = Not boolAllowReExecution
                                    If .Processed And boolAllowReProcessing Then
                                        'We previously executed and processed the command but wish to re-schedule and re-process the command
                                        .Processed = False
                                        intNumberOfProcessedCommands -= 1
                                    End If
                                End If
                                'Determonistically we always schedule only once for the same command and ID until processed
                                boolFound = True
                                Exit For
                            End If
                        End If
                    End If
                End With
            Next
        End If

        'If the command and ID is not found only then we queue the command
        'Otherwise we use the previous command already in place in the internal command array
        If Not boolFound Then
            'Add new command
            ReDim Preserve Commands(Commands.Length)
            ' The array grows by one with every new command, so each addition copies the whole
            ' array.
            With Commands(Commands.Length - 1)
                .ID = ID
                .Command = Command
                .Response = ""
                .Executed = False
                .Processed = False
                .CachedExecution = False
                .ReturnCode = 0
                .GroupID = GroupIDToAdd
                .StatusExecute = StatusExecute
                ' Without its own processing status, the execute status is shown while processing
                ' too.
                If StatusProcess.Length > 0 Then
                    .StatusProcess = StatusProcess
                Else
                    .StatusProcess = StatusExecute
                End If
            End With
            intNumberOfScheduledCommands += 1
        End If
    End Function

    ''' <summary>
    ''' When called, this function works out if there are any scheduled commands
    ''' for the current thread and executes them
    ''' It raises the ProcessCommand event after the background response is received
    ''' </summary>
    ''' <param name="MaxMultipleCachedCommands">Specifies the maximum number of cached command responses that will be re-used to allow the calling function to process any number of requests it may have received at the same time. Defaults to 1 if a value less than 1 is specified</param>
    ''' <returns>Boolean - True if a command was processed, otherwise false</returns>
    Function ExecuteScheduledCommand(Optional MaxMultipleCachedCommands As Integer = 1) As Boolean
        Dim i As Integer = -1
        Dim j As Integer = -1
        Dim Cancel As Boolean = False
        Dim ReturnCode As Integer = 0
        Dim boolCommandProcessed As Boolean = False
        Dim intCounterCachedReturns As Integer = 0
        Dim StrResponse As String = ""

        ' Values below 1 become 1, so at least one command is looked at per call.
        If MaxMultipleCachedCommands < 1 Then
            MaxMultipleCachedCommands = 1
        End If

        'First we check if the calling thread is already executing a command
        'If it is, then we send back false as no commands were processed
        If boolExecutingCommand = False Then
            boolExecutingCommand = True

            'Find first unexcuted command - even if last command has already been processed
            'The processing of the command could be internally rescheduled
            Do While intCounterCachedReturns < MaxMultipleCachedCommands
                If Commands.Length > 0 Then
                    ' Takes the first unexecuted command of this instance's group. Failing that,
                    ' it takes the first unexecuted command of any other group, remembered in j.
                    For i = 0 To Commands.Length - 1
                        With Commands(i)
                            If Not .Executed Then
                                'The command has not been executed
                                If .GroupID = GroupID Then
                                    'Action the command execution immediately since it corresponds with this class instance's set group ID
                                    Exit For
                                Else
                                    'The GroupID of the command should be left to another thread that owns the group
                                    'While for now we shall cache the index for potential execution
                                    If j < 0 Then
                                        'First available command for potential execution has not yet been identified
                                        'Cache the command index for any exceptional execution for later use
                                        j = i
                                    End If
                                    'Since we have located the first oustanding command beyond this thread's scope of
                                    'authority we shall continue to look for a command whose group matches this thread's scope/itsGroupID
                                End If
                            End If
                        End With
                    Next
                    ' The For loop ends with i equal to Commands.Length only when no own-group
                    ' command caused an Exit For.
                    If i = Commands.Length Then
                        'Not found
                        'If a general command that is not group-restricted is available then we execute it
                        'otherwise ignore
                        If j > -1 Then
                            'We found a general command and will execute this since no specific group command could be found
                            'If this specific command that the thread is processing is already executed and is being re-processed later then it should
                            'still be made execution free
                            i = j
                        Else
                            i = -1
                        End If
                    End If

                    If i > -1 Then
                        With Commands(i)
                            ' Entries already executed once reuse their stored Response and only
                            ' count towards MaxMultipleCachedCommands. A real execution ends the
                            ' loop, so one call runs the device at most once.
                            If .CachedExecution Then
                                intCounterCachedReturns += 1
                            Else
                                ' An empty command text raises no event, but the entry is still
                                ' marked executed below.
                                If .Command.Length > 0 Then
                                    Try
                                        Status = .StatusExecute
                                        RaiseEvent ExecuteCommand(.Command, .Response, .ReturnCode, Cancel)
                                    Catch ex As Exception
                                        NotifySchedulerError(Join({"Error encountered while executing scheduled command:", """" & ex.Message & """", "", "Command: " & .Command, _
                                                  "Response: [" & .Response & "]", _
                                                  "Returncode: " & .ReturnCode}, vbNewLine))
                                    End Try
                                End If
                                'Assume that any DoEvents exit is a cancel for this batch of commands also
                                intCounterCachedReturns = MaxMultipleCachedCommands
                            End If
                            ' An exception in the ExecuteCommand handler is reported but leaves
                            ' Cancel False, so the command still counts as executed.
                            If Not Cancel Then
                                'Only mark the command as "executed" if process was not cancelled via the ExecuteCommand event
                                .Executed = True
                                ' If this entry is later found unexecuted again, its stored
                                ' Response is reused instead of raising ExecuteCommand.
                                .CachedExecution = True
                                'Decrease command scheduling counter
                                intNumberOfScheduledCommands -= 1
                                'Increase command execuion count
                                intNumberOfExecutedCommands += 1
                                'Assume that a command was processed regardless of whether it was processed later or not
                                boolCommandProcessed = True
                                'Next we only execute the command processing function if the process command event is not cancelled
                                'Otherwise we leave the command for processing at a later time
                                If RaiseProcessEvent Then
                                    ' Cancel is shared with ExecuteCommand and must be reset
                                    ' before ProcessCommand can set it.
                                    Cancel = False
                                    Try
                                        If .StatusProcess.Length > 0 Then
                                            Status = .StatusProcess
                                        End If
                                        RaiseEvent ProcessCommand(.ID, .GroupID, .Response, .ReturnCode, Cancel)
                                    Catch ex As Exception
                                        NotifySchedulerError(Join({"Error encountered while processing scheduled command:", """" & ex.Message & """", "", "Command: " & .Command, _
                                                  "Response: [" & .Response & "]", "Returncode: " & .ReturnCode}, vbNewLine))
                                    End Try
                                    ' A cancelled or failed-to-cancel processing leaves Processed
                                    ' False while Executed stays True. This method then only
                                    ' selects the entry again once it is marked unexecuted.
                                    If Not Cancel Then
                                        'We only increase the number of processed commands if the process command event of this class is never cancelled
                                        'When cancelled it is intended that the command be processed again at a later time
                                        'This decison is natural when the process command is used to re-schedule the same command again. In that case
                                        'The command object will be identified as a command already executed and scheduled for processing as it would have
                                        'been set back to an unprocessed state before the process event is raised
                                        intNumberOfProcessedCommands += 1
                                        'This thread processed the scheduled command successfully so we start setting the processed flag for the command
                                        .Processed = True
                                    End If
                                End If
                            End If
                        End With
                    Else
                        'Ensure that command responses are not cached beyond the available number of available commands (already executed/serviced commands)
                        intCounterCachedReturns = MaxMultipleCachedCommands
                    End If

                    'Moved here in order to ensure that a scheduled command processing result is used to re-schedule a command does not
                    'result in the commands being cleared (and hence a failed reprocessing of a command that has not been received yet but requeued)
                    If boolAllowReExecution Then
                        'Then that means commands in this class is inteded to be persistent to be serviced by calling threads/functions as they
                        'are executed with results. Therefore we shall clear the command response array whenever all scheduled commands are 
                        'already executed and processed
                        If intNumberOfScheduledCommands = 0 And intNumberOfProcessedCommands = Commands.Length Then
                            ' Example: 3 commands, none still scheduled and all 3 processed, so
                            ' the array is emptied. One cancelled processing keeps all 3 entries.
                            Clear()
                        End If
                    End If
                Else
                    'No commands are available so there is nothing left to execute
                    intCounterCachedReturns = MaxMultipleCachedCommands
                End If
            Loop
            ' The status is cleared and the re-entry guard released only on the path that took the
            ' guard.
            Status = ""
            boolExecutingCommand = False
        End If
        ' True when any command was marked executed in this call, even if its processing was
        ' cancelled or disabled.
        Return boolCommandProcessed
    End Function

    ''' <summary>
    ''' Every error is written to the console. Pop-ups appear only in manual mode: the first error
    ''' gets a plain box, and later ones ask whether to suppress. Answering Yes moves the counter to
    ''' 2 and stops pop-ups; No asks again on the next error.
    ''' </summary>
    Private Sub NotifySchedulerError(Message As String)
        OutputConsoleMessage(Message, True, True)
        If ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual Then
            If CounterError = 0 Then
                'Notify first instance of error
                AppMsgBox(Message, vbCritical Or vbOKOnly, "")
                CounterError += 1
            ElseIf CounterError = 1 Then
                'Notify second instance of error
                If AppMsgBox(Message & vbNewLine & vbNewLine & _
                             "All notifications are recorded in the console log. " & _
                             "Would you like to suppress future pop-up notifications?", vbCritical Or vbYesNo Or vbDefaultButton2, "") = vbYes Then
                    'Only show this message once per session
                    CounterError += 1
                End If
            End If
        End If

    End Sub

    Sub Clear()
        ' ReDim to -1 leaves an empty array with Length 0, not Nothing, so later loops over
        ' Commands.Length stay valid.
        ReDim Commands(-1)
        intNumberOfExecutedCommands = 0
        intNumberOfProcessedCommands = 0
        intNumberOfScheduledCommands = 0
    End Sub

    ReadOnly Property NumberOfScheduledCommands() As Integer
        Get
            Return intNumberOfScheduledCommands
        End Get
    End Property
    ReadOnly Property NumberOfProcessedCommands() As Integer
        Get
            Return intNumberOfProcessedCommands
        End Get
    End Property

    ReadOnly Property NumberOfExecutedCommands() As Integer
        Get
            Return intNumberOfExecutedCommands
        End Get
    End Property
    ReadOnly Property ExecutingCommand() As Boolean
        Get
            Return boolExecutingCommand
        End Get
    End Property
    ReadOnly Property CommandReadyToExecute() As Boolean
        Get
            ' False while a call is executing, even if commands are waiting.
            Return (boolExecutingCommand = False And intNumberOfScheduledCommands > 0)
        End Get
    End Property
    ReadOnly Property CommandReadyToProcess() As Boolean
        Get
            ' Executed and processed counts only differ by commands whose processing was cancelled
            ' or not raised.
            Return intNumberOfProcessedCommands < intNumberOfExecutedCommands
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value of the private member variable that specifies whether the scheduler will allow for any command's scheduling to be repeated after processing
    ''' </summary>
    Property AllowReExecution() As Boolean
        Get
            Return boolAllowReExecution
        End Get
        Set(value As Boolean)
            ' Takes effect at the next ScheduleCommand lookup and the next auto-clear check.
            boolAllowReExecution = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of the private member variable that specifies whether the scheduler will allow a group command to be reprocessed after the command has already been processed
    ''' </summary>
    Property AllowReProcessing() As Boolean
        Get
            Return boolAllowReProcessing
        End Get
        Set(value As Boolean)
            boolAllowReProcessing = value
        End Set
    End Property

End Class
