Option Strict On
Option Explicit On

''' <summary>
''' A class used to to store a multiple number of command response pairs in order to provide fast access for these. 
''' It also parses a text for valid command response pairs so that the saved cache of command responses can be refreshed fully. 
''' An application can in turn request the cached response to any command so that the responses received will allow the application to behave as 
''' a terminal emulator program for testing or graphical simulation purposes.
''' </summary>
Public Class CCommandResponseCache
    ''' <summary>
    ''' Deleted entries stay in the array as free slots for Add. Updated marks entries written by
    ''' Add since ClearUpdatedFlags.
    ''' </summary>
    Private Structure StructCommandResponse
        Dim Command As String
        Dim Response As String
        Dim Deleted As Boolean
        Dim Updated As Boolean
    End Structure
    Dim strBatchStart As String = ""
    Dim strBatchEnds() As String = {}
    Dim strResponseIgnoreCommand As String = ""
    Private Enum ParseStateConstants
        BATCH_START               'Command pair and batches start with "Batch Start" text followed by CR LF characters
        CHECK_COMMAND_END         'Each command must be preceded by a ">" CR characters at the beginning of text or batch end text. In the latter, a "Batch End" name should follow the ">" before the CR LF pair.
        COMMAND                   'Once infront of a command, the prompt should be preceded by one or more alphanumericals before the CR (without line feed) character. The following line feed should end the command text.
        RESPONSE                  'The response follows the commad and directly a CR character that is inserted into the response
        BATCH_END                 'The batch end should be preceded by a ">" character with the name of the batch, closed by valid CR LF characters. 
    End Enum
    Dim ParseState As ParseStateConstants = ParseStateConstants.BATCH_START
    Dim TotalText As String = ""
    Dim strParseMessage As String = ""
    Dim CommandResponses() As StructCommandResponse
    Sub New(BatchStart As String, BatchEnd As String, ResponseIgnoreCommand As String)
        strBatchStart = BatchStart
        ' Several alternative batch end texts can be given separated by "|". Example: "A|B" gives
        ' two end markers.
        strBatchEnds = Split(BatchEnd, "|")
        strResponseIgnoreCommand = ResponseIgnoreCommand
        ReDim CommandResponses(-1)
    End Sub
    ''' <summary>
    ''' If a response with the same command exists in the cache then the function will provide a concatenated string that includes the command, 
    ''' a carriage return, a line feed, the response text, CR, LF, > character if the same is not already in the response text before last 
    ''' command prompt
    ''' </summary>
    ''' <param name="Command">The command to respond to</param>
    ''' <param name="Response">String contains the Command,lf,cr,carriage return and the response to the command concatenated as one string</param>
    ''' <param name="IsolateResponseCharacters">Set to true and no command, carriage, return and command prompt text will be appended to the response string</param>
    ''' <returns>True if the cache contained a rspone to the command. Response is Null or empty otherwise</returns>
    Function GetResponse(ByRef Command As String, ByRef Response As String, Optional IsolateResponseCharacters As Boolean = False) As Boolean
        Dim i As Integer
        If GetCommandResponseIndex(Command, i) Then
            With CommandResponses(i)
                ' A False argument falls back to the instance setting, so the argument can only
                ' switch isolation on.
                If Not IsolateResponseCharacters Then IsolateResponseCharacters = Me.IsolateResponseCharacters
                If IsolateResponseCharacters Then
                    Response = .Response
                Else
                    ' Rebuilds the terminal echo the parser expects. Example: command "A" with
                    ' response "1" gives "A", CR, CR LF, "1", CR LF, ">".
                    Response = Command & vbCr & vbNewLine & .Response & vbNewLine & ">"
                End If
            End With
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Get the index of the response in the command response cache
    ''' </summary>
    Private Function GetCommandResponseIndex(ByRef Command As String, _
                                             ByRef ReturnedIndex As Integer) As Boolean
        ReturnedIndex = ReturnCommandReponseIndex(Command)
        Return (ReturnedIndex > -1)
    End Function
    ''' <summary>
    ''' Find the index for the command response in the cached array
    ''' </summary>
    Private Function ReturnCommandReponseIndex(ByRef Command As String) As Integer
        Dim i As Integer
        For i = 0 To CommandResponses.Length - 1
            If Not CommandResponses(i).Deleted Then
                ' Matching ignores case, and deleted slots are skipped.
                If StrComp(CommandResponses(i).Command, Command, CompareMethod.Text) = 0 Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Specifies if the response returned by GetResponse should be without the command and carriage return before the command, linefeed and response text, without >
    ''' </summary>
    Public IsolateResponseCharacters As Boolean = False
    ''' <summary>
    ''' Add a command response to the cache. If it already exist then it is updated
    ''' </summary>
    Function Add(Command As String, Response As String) As Boolean
        Dim i As Integer = -1
        ' An existing entry for the command is overwritten in place. Otherwise the first deleted
        ' slot is reused, and only then does the array grow.
        If Not GetCommandResponseIndex(Command, i) Then
            For i = 0 To CommandResponses.Length - 1
                If CommandResponses(i).Deleted Then
                    Exit For
                End If
            Next 'See if there are any deleted entries and then use the index for these in order to resue the entry
            ' The For loop leaves i equal to Length when no deleted slot exists, so growing by one
            ' makes i the new last index.
            If i = CommandResponses.Length Then
                ReDim Preserve CommandResponses(CommandResponses.Length)
            End If
        End If
        If i > -1 Then
            With CommandResponses(i)
                ' Add sets Updated only for a new entry or a response that differs from the cached one.
                .Updated = .Updated Or .Deleted Or .Command Is Nothing Or .Response <> Response
                .Command = Command
                .Response = Response
                .Deleted = False
            End With
        End If
    End Function

    ''' <summary>
    ''' Clears all cached command resposes
    ''' </summary>
    Sub Clear()
        ' Also discards deleted slots. Unlike InitParser, this does not touch buffered parser
        ' text.
        ReDim CommandResponses(-1)
    End Sub

    ''' <summary>
    ''' To reinitialize the cache parser, call this before sending any commands in order to parse a multitude of
    ''' responses into this cache. Use ParseCommandResponses to parse responses
    ''' </summary>
    Sub InitParser()
        ' Drops any partially received text. Cached responses are kept.
        TotalText = ""
        ParseState = ParseStateConstants.BATCH_START
    End Sub
    ''' <summary>
    ''' The command response prasing process on caches this class make all all cached command responses 
    ''' updated by command responses parsed. In order to check for a change or an update of the response to 
    ''' a command that was already cached, call this subroutine just after calling InitParser and before 
    ''' parsing command responses from a terminal. This would reset all updates flags so that only commands
    ''' with updated responses from give may be returned if compared to command responses previously added
    ''' </summary>
    Sub ClearUpdatedFlags()
        Dim i As Integer
        For i = 0 To CommandResponses.Length - 1
            CommandResponses(i).Updated = False
        Next
    End Sub
    ''' <summary>
    ''' Returns a string array of all commands that is returned from the terminal and parsed since the last
    ''' cached responses were reinitiated (Calling Clear clears the cache) or updates flags cleared. The array 
    ''' contains all commands which either did not exists in the cache before they were added since the cache
    ''' or updates flags were cleared. The array also includes any commands that got a different response than
    ''' the one previously cached. See the ClearUpdatedFlags Sub for more
    ''' </summary>
    Function ReturnUpdatedCommands() As String()
        Dim CommandsUpdated() As String = {}
        Dim i As Integer
        For i = 0 To CommandResponses.Length - 1
            With CommandResponses(i)
                If .Updated And Not .Deleted Then
                    AppendText(CommandsUpdated, .Command, True)
                End If
            End With
        Next
        Return CommandsUpdated
    End Function
    ''' <summary>
    ''' Deletes a command from the command response cache
    ''' </summary>
    Sub Delete(Command As String)
        Dim i As Integer
        If GetCommandResponseIndex(Command, i) Then
            ' The slot is only marked, so the array never shrinks here.
            CommandResponses(i).Deleted = True
        End If
    End Sub

    ''' <summary>
    ''' Parses the contents of a text string for valid command response pairs
    ''' </summary>
    Function ParseCommandResponses(Text As String) As Boolean
        Dim StrCommand As String = ""
        Dim StrResponse As String = ""
        Dim intIndexFound As Integer
        ' Text is appended to TotalText and consumed state by state, so a pair split across calls
        ' is completed when the rest arrives. The loop stops once a state needs more text.
        Dim ParseStateCurrent As ParseStateConstants = ParseState
        ' A Static local keeps its value per instance between calls, so a command parsed in one
        ' call is paired with a response arriving in a later call.
        Static Command As String = ""
        Dim i As Integer
        strParseMessage = ""
        TotalText &= Text
        Do
            ParseState = ParseStateCurrent
            Select Case ParseState
                Case ParseStateConstants.BATCH_START
                    'text should start with the batch start text as specified specified in the constructor of the object
                    'The batch start should be followed by a CR LF text and the  prompr start with the comand responses follow;
                    StrCommand = strBatchStart & vbNewLine
                    intIndexFound = InStr(TotalText, StrCommand, CompareMethod.Binary)
                    If intIndexFound > 0 Then
                        ' Drops everything up to and including the start marker. Example: "abS" CR
                        ' LF ">" with marker "S" CR LF found at 3 gives Substring(5), which starts
                        ' at ">".
                        TotalText = TotalText.Substring(intIndexFound + StrCommand.Length - 1)
                        ParseStateCurrent = ParseStateConstants.CHECK_COMMAND_END
                    End If
                    Command = ""
                Case ParseStateConstants.CHECK_COMMAND_END
                    'After the batch start the command response follows. A ">" prompt char start and if infront, then the start prompt should be preceded by a CR character or by the comand response region
                    'the batch end
                    If TotalText.Length > 0 Then
                        ' An empty buffer just waits for more text. Any first character other than
                        ' ">" stops parsing with an error message.
                        If TotalText(0) = ">" Then
                            'Continue with finding the end of the command and the response
                            ParseStateCurrent = ParseStateConstants.COMMAND
                            'Check if batch end instead
                            For i = 0 To strBatchEnds.Length - 1
                                StrCommand = strBatchEnds(i) & vbNewLine
                                intIndexFound = InStr(TotalText, StrCommand, CompareMethod.Binary)
                                ' Position 2 means the end marker follows the ">" directly, not
                                ' somewhere later in the buffer.
                                If intIndexFound = 2 Then
                                    ParseStateCurrent = ParseStateConstants.BATCH_END
                                    Exit For
                                End If
                            Next
                            If InStr(TotalText, vbNewLine, CompareMethod.Binary) = 0 Then ParseStateCurrent = ParseStateConstants.CHECK_COMMAND_END
                        Else
                            strParseMessage = "Expected '>' for next command or batch end"
                        End If
                    End If
                Case ParseStateConstants.COMMAND
                    'Find the lines to be appended to response text buffer
                    Dim regx As New System.Text.RegularExpressions.Regex(">(?<command>[^\s\r\n\t]+)\r?\r\n")
                    Dim match As System.Text.RegularExpressions.Match = regx.Match(TotalText)
                    If match.Success Then
                        Command = match.Groups("command").Value
                        TotalText = TotalText.Substring(match.Index + match.Length)
                        ParseStateCurrent = ParseStateConstants.RESPONSE
                    End If
                Case ParseStateConstants.RESPONSE
                    StrCommand = vbNewLine & ">" 'Is perceded by a line feed
                    ' The response runs up to the first CR LF followed by ">".
                    intIndexFound = InStr(TotalText, StrCommand, CompareMethod.Binary)
                    If intIndexFound > 0 Then
                        'Check if the response should be ignored
                        StrResponse = Left(TotalText, intIndexFound - 1)
                        ' A response equal to the ignore text is consumed but not cached.
                        If StrResponse <> strResponseIgnoreCommand Then
                            'No, it is not so store it
                            Add(Command, StrResponse)
                        End If
                        Command = ""
                        StrResponse = ""
                        ' Example: "12" CR LF ">" found at 3 gives Substring(4), which keeps the
                        ' ">" for CHECK_COMMAND_END.
                        TotalText = TotalText.Substring(intIndexFound + StrCommand.Length - 2)
                        ParseStateCurrent = ParseStateConstants.CHECK_COMMAND_END
                    End If
                Case ParseStateConstants.BATCH_END
                    For i = 0 To strBatchEnds.Length - 1
                        StrCommand = ">" & strBatchEnds(i) & vbNewLine
                        intIndexFound = InStr(TotalText, StrCommand, CompareMethod.Binary)
                        ' The end marker must start the buffer. Text after it stays in TotalText
                        ' for the next batch.
                        If intIndexFound = 1 Then
                            If TotalText.Length > StrCommand.Length Then
                                TotalText = TotalText.Substring(StrCommand.Length)
                            Else
                                TotalText = ""
                            End If
                            ' ParseState is set directly and Exit Do skips the state-change check,
                            ' so the next call starts at BATCH_START.
                            ParseState = ParseStateConstants.BATCH_START
                            Command = ""
                            Exit Do
                        End If
                    Next
                    ' Reached only when no end marker is at the start of the buffer.
                    strParseMessage = "Serious error! Expected batch end text [" & StrCommand & "]"
            End Select
            ' Stops when a state made no progress or an error occurred. After an error, ParseState
            ' stays put, so the next call retries from the same state.
            If ParseStateCurrent = ParseState Or strParseMessage.Length > 0 Then Exit Do
        Loop
        Return (strParseMessage.Length = 0)
    End Function

    ReadOnly Property ErrorMessage As String
        Get
            Return strParseMessage
        End Get
    End Property
End Class
