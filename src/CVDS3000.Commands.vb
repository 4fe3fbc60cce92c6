Imports System.Text.RegularExpressions

Partial Public Class CVDS3000
    Implements IGasMeter

    ' File Constants

    ' Commands

    'Flags to suppress reads / responses / refreshes

    Public Function DeviceFileWrite(ByRef FileData As String, ByVal Filename As String, Optional ByVal UseXModemProtocol As Boolean = False, Optional ByRef WriteAttempts As Integer = 0) As Integer

        Dim i As Integer
        Dim strCRC As String = ""

        Dim regexCRC As New Regex("\r\n\[CRC:(?<crc>\d+)\]")
        Dim matchCRC As Match
        Dim intAttempt As Integer, intAttempts As Integer
        Dim intResult As Integer
        Dim strCacheResult As String = ""

        ' This stays -1 when not connected or when FileData is Nothing. That result still falls
        ' through and deletes the cache entry.
        intResult = -1

        If boolIsConnected And FileData IsNot Nothing Then

            SetFlagState(FlagsSuppressCommandCaching, "DFW", True, False)

            ' FileData is ByRef, so the caller's text now has bare CR line ends. The CRC is taken
            ' over exactly the bytes sent, which is what the device's reported CRC is compared
            ' against.
            FileData = Replace(FileData, INPUT_SEPARATOR, vbCr)
            strCRC = GetCRC16(FileData).ToString


            If UseXModemProtocol Then
                i = XModemTransfer(Filename, FileData)
                If 1 = i Then
                    intResult = DeviceFileCommitCache(False, False)
                Else
                    MsgBox("XMODEM failed! Timed out")
                End If
            Else
                DebugOut("FileWrite", Filename)

                SetFlagState(FlagsSuppressRefreshes, "DFW", True, False)

                WriteAttempts = 0
                intAttempts = 0
                Do While boolIsConnected And intAttempts < 3 '^Let's allow upto 3 tries

                    i = DeviceFileDelete(Filename, True)
                    ' -408 from the delete does not stop the write; the fw command is still tried.
                    If 1 = i Or -408 = i Then
                        Dim strResponse As String

                        strResponse = SendCommand("fw" & Filename)
                        If -1 < strResponse.IndexOf("writing to file") Then
                            strResponse = ""
                            WriteAttempts += 1
                            If 1 = objCommStream.Send(FileData & Chr(27)) Then
                                ' Replies are appended across up to six 5-second receives, so a
                                ' CRC line split over two reads still matches the regex.
                                For intAttempt = 1 To 6
                                    SetFlagState(FlagsIsBusy, "DFW", True, False)

                                    strResponse &= objCommStream.Receive(False, vbCrLf & ">", 5, 0, False)
                                    SetFlagState(FlagsIsBusy, "DFW", False, False)
                                    matchCRC = regexCRC.Match(strResponse)

                                    If matchCRC.Success Then
                                        'Check the CRC on the file stored in the device memory against the CRC we generated based on the text we were handed to write to the file
                                        If matchCRC.Groups.Item("crc").Value = strCRC Then
                                            intResult = DeviceFileCommitCache(False, False)
                                            Exit Do
                                        Else
                                            ' On a CRC mismatch, the stored file is read back into
                                            ' TextDebug for inspection. Exit For then lets the
                                            ' outer loop delete and rewrite the file. After three
                                            ' mismatches the result stays -3.
                                            intResult = -3
                                            DeviceFileRead(TextDebug, Filename)
                                            StackDebug.Push(TextDebug)
                                        End If
                                        Exit For
                                    ElseIf strResponse.Length = 0 Then
                                        If Not 1 = objCommStream.Send(Chr(27)) Then
                                            intResult = -1
                                            Exit Do
                                        End If
                                    Else
                                        intResult = -1
                                        Exit For
                                    End If
                                Next
                            Else
                                intResult = -1
                            End If
                        Else
                            ' The loop does not exit on -420, so the remaining attempts still run.
                            ' Each one repeats the delete and the fw command.
                            If -1 < strResponse.IndexOf(STR_ACCESS_DENIED) Then
                                If Me.Device.User.CanAccessFiles Then
                                    'Something weird has happened. Go back to login
                                    ConnectionFailMessage = "Session got reset"
                                    Me.Close()
                                    intResult = -1
                                    Exit Do
                                Else
                                    intResult = -420
                                    Me.boolAuthenticationRequired = True
                                End If
                            End If

                        End If
                    Else
                        intResult = i
                        Exit Do
                    End If

                    intAttempts += 1
                Loop
            End If

            SetFlagState(FlagsSuppressCommandCaching, "DFW", False, False)
        End If


        SetFlagState(FlagsSuppressRefreshes, "DFW", False, False)

        'If session closed ... return immediately, otherwise process result
        If -408 = intResult Then                        'session closed
            'do nothing = return result
        ElseIf -420 = intResult Then                    'access denied
            'do nothing = return result
        Else
            Dim strCacheFile As String = ""

            ' The cache key is the read command that returns this file, so a later read of the
            ' same file is answered from the cache. For example, "sitedata" maps to "ps" and
            ' "log1" maps to "ftlog1".
            Select Case Filename
                Case VDS_FILE_SITEDATA
                    strCacheFile = "ps"
                Case VDS_FILE_FACTORYDATE
                    strCacheFile = "pf"
                Case Else
                    strCacheFile = "ft" & Filename
            End Select


            If 1 = intResult Then
                ' The text is rebuilt in the device's read format: CRLF line ends, then
                ' "\r\n[CRC:n]". A CR that was already in the caller's text before the first
                ' Replace also becomes CRLF here.
                strCacheResult = Replace(FileData, vbCr, INPUT_SEPARATOR) & vbCrLf & "[CRC:" & strCRC & "]"

                'For the session cache, add the file, WITH the CRC code
                CommandResponseCache.Add(strCacheFile, strCacheResult)
            Else
                'Delete it from the session cache
                CommandResponseCache.Delete(strCacheFile)
            End If
        End If

        DeviceFileWrite = intResult
    End Function

    Public Function DeviceFileExecute(ByVal FileName As String, Optional ByVal ExpectedCommands As String = "", Optional ByVal StatusMessage As String = "", Optional ByVal ForceBatchExecution As Boolean = False) As Integer
        Return -4 'file execution (batch or menu) not supported with the VDS3000
    End Function


    ''' <summary>
    ''' Returns the response to the most recent command
    ''' </summary>
    ''' <param name="Cmd">The command to send to the device</param>
    ''' <param name="NoRetries">Boolean: set to true to bypass all retries</param>
    ''' <param name="FastRecv">In: passed on to the channel when receiving the response</param>
    ''' <param name="SuppressCheckEcho">In: When set, the SendCommand function does not wait for everything to be echoed before dealing with the response</param>
    ''' <param name="CommandConfirmationCharacter">In: The character sent after the command; set it to CHR(27) (Esc) to cancel transfers</param>
    ''' <param name="ResponseTerminatorStringOverride">In: Can be used to override the terminator string that ends the response</param>
    Public Function SendCommand(ByVal Cmd As String, _
                                Optional ByVal NoRetries As Boolean = False, _
                                Optional ByVal FastRecv As Boolean = False, _
                                Optional ByVal IsolateResponseChars As Boolean = False, _
                                Optional ByVal SuppressCheckEcho As Boolean = False, _
                                Optional ByVal SuppressCaching As Boolean = False, _
                                Optional ByVal SuppressWaitingForResponseMessage As Boolean = False, _
                                Optional ByVal CommandConfirmationCharacter As String = vbCr, _
                                Optional ByVal ResponseTerminatorStringOverride As String = "", _
                                Optional ByVal ExtraTimeoutNoResponse As Single = 0, _
                                Optional ByVal StartingConnection As Boolean = False) _
                        As String

        ' In VB a Static local is kept between calls on the same instance. After each non-empty
        ' response it is set to Now plus cooldownSendSeconds, and the wait loop below holds the
        ' next send until that time.
        Static dtmWaitTime As Date = #12:00:00 AM#
        Dim tmpResponse As String = ""
        Dim intResponseAttempt As Integer = 1
        Dim intSendAttempt As Integer = 1
        Dim IsExpected_nResponses As Boolean = False

        Dim strStatusMessage As String = StatusCommand
        Dim strResponseTerminatorString As String = vbCrLf & ">"

        Dim intResponseAttempts As Integer
        Dim intSendAttempts As Integer

        'These are the variables that control how the send/receive methods in the channels behave
        Dim sngNotListed_PreResponseTimeoutSeconds As Single = 0
        Dim sngKnown_PreResponseTimeoutSeconds As Single = 0
        Dim sngKnownNoPromptResponse_PreResponseTimeoutSeconds As Single = 0
        Dim sngMinimumResponseSeconds As Single = MinimumTimeout
        Dim sngIdleTimeout As Single = sngMinimumResponseSeconds
        Dim sngPreResponseTimeoutSeconds As Single = sngMinimumResponseSeconds       'set by: sngMinimumResponseSeconds + sngNotListed_PreResponseTimeoutSeconds
        Dim sngFullResponseTimeout As Single = sngMinimumResponseSeconds

        'These are the values that are used to stringsearch the incoming character stream
        Dim BatchCommandList As String = Cmd & vbCr & vbCrLf
        Dim BatchTerminatorString As String = vbCrLf & ">"

        Dim strPreviousStatusCommand As String = StatusCommand
        Dim boolUsedCachedResponse As Boolean = False

        Static boolInSendCommand As Boolean = False


        ' A runtime error in this function skips to the next statement instead of raising. Callers
        ' receive whatever tmpResponse holds at that point.
        On Error Resume Next

        If Cmd Is Nothing Then Return ""
        If Cmd.Length = 0 Then Return ""

        If CheckAbortConnectionRequested(Nothing) Then Return ""
        boolInSendCommand = True

        'Just double check on some caching issues:
        If Not SuppressCaching Then
            'Assign the correct cache mode
            If 0 < InStr(" sc se sa  er ec  ar ac  pr pc ps  ct cp cc ca cr  ds dg db  xt xa xr  fw fm fl fd ff fo fc fs fu fr fe  yr* yry yra yrs yrp yrm yrd yrz yrc ys yp yb  ls0 ls1  mr mm mp mg  ii iv in ir ", " " & LCase(Cmd) & " ") Then
                SuppressCaching = True
            End If

            If Cmd.StartsWith("lp") Then SuppressCaching = True
            If Cmd.StartsWith("mt") Then SuppressCaching = True

            If Cmd.StartsWith("cf") Then SuppressCaching = True
            If Cmd.StartsWith("ms") Then SuppressCaching = True

        End If

        'If no caching prohibitions are set, let's check if we have the response for this command stored
        If 0 = FlagsSuppressCommandCaching.Length And Not SuppressCaching Then
            ' StrComp returns 0 only when the strings are equal, so the cache is read only when
            ' Cmd differs from the last command stored in the cache. Sending that same command
            ' again straight away deletes its entry, so the device is asked afresh.
            If StrComp(Cmd, strLastUsedCachedCommand) Then
                If CommandResponseCache.GetResponse(Cmd, tmpResponse, IsolateResponseChars) Then
                    'Yes! Use this response, don't get the device to send anything back
                    Debug.Print("Using cached response from command '" & Cmd & "' [" & tmpResponse & "]")
                    strLastUsedCachedCommand = Cmd
                    boolUsedCachedResponse = True

                Else
                    'not there, we will need to manually send it, and add one once we have it
                End If
            Else
                CommandResponseCache.Delete(Cmd)
            End If
        End If

        ' This is cleared on every call, so only the value set after a fresh device response is
        ' cached below lasts into the next call.
        strLastUsedCachedCommand = ""

        SetFlagState(FlagsSuppressRefreshes, "SNDCMD", True, False)

        'If there is a cooling off period, wait for the time to expire
        WaitUntilNotBusy(30)

        SessionCounter = 0

        If SuppressCheckEcho Then strResponseTerminatorString = ""


        SetFlagState(FlagsIsBusy, "SNDCMD", True, False)

        Do While Now < dtmWaitTime
            Application.DoEvents()
        Loop

        intResponseAttempts = 1
        intSendAttempts = 1

        If Not objCommStream Is Nothing Then

            ' On a network channel, retries are turned off. Pending input is read and discarded,
            ' with 3-second timeouts, before the command goes out.
            If objCommStream.CurrentChannelType = CComStream.Channels.NETWORK Then
                NoRetries = True
                intResponseAttempts = 1
                intSendAttempts = 1
                objCommStream.Receive(True, "", 3, 3, True)
            End If

            If NoRetries Then
                'do nothing

            ElseIf 0 < Cmd.Length And IsNumeric(Cmd.Substring(0, 1)) Then
                'Use the slower speed (as it may have cal data) and expect the "1:[CH4]\r\n2:200.0%vol\r" type of response from a multi-input VDS
                IsExpected_nResponses = True
                intResponseAttempts = 5
                intSendAttempts = 6
                strResponseTerminatorString = vbCrLf & ">"

            ElseIf 2 <= Cmd.Length Then
                'Chcek if this looks like one of those 6 part commands: <X>r<same X ("pr")>\r\n<do stuff>\r\n> (not pr, tr, er)
                Select Case Cmd.ToLower.Substring(0, 2)

                    Case "yr" 'yr<yra|yrc|yrd|yrm|yrp|yrs|yrz>
                        intResponseAttempts = 4
                        intSendAttempts = 3
                        sngKnown_PreResponseTimeoutSeconds = 25

                    Case "pr"
                        intSendAttempts = 6 '^The pr can take nearly 6 seconds ...
                        intResponseAttempts = 4
                        sngKnown_PreResponseTimeoutSeconds = 55

                    Case "er"
                        intResponseAttempts = 2
                        intSendAttempts = 6

                        sngKnown_PreResponseTimeoutSeconds = 55

                    Case "ii"                       '^For the Init command, use these options ...
                        intSendAttempts = 2
                        intResponseAttempts = 1
                        sngNotListed_PreResponseTimeoutSeconds = 55

                        sngKnown_PreResponseTimeoutSeconds = 55

                    Case VDS_CMD_GET_VOLUMES
                        BatchCommandList = Cmd & INPUT_SEPARATOR

                    Case VDS_CMD_XMODEM_UPLOAD, "fw"
                        sngNotListed_PreResponseTimeoutSeconds = 5
                        sngKnown_PreResponseTimeoutSeconds = 10
                        ' "|" separates alternative terminators. The reply to fw may end at either
                        ' the plain prompt or the "[ESC] to end:" prompt.
                        strResponseTerminatorString &= "|[ESC] to end:" & BatchTerminatorString

                    Case "sc"
                        strResponseTerminatorString = "[session end]" & vbCrLf

                    Case "fe"
                        sngKnown_PreResponseTimeoutSeconds = 25

                        strResponseTerminatorString = Join(BatchResponseTerminatorStrings, "|")

                    Case "mm", "me", "mh"
                        intSendAttempts = 1
                        intResponseAttempts = 3
                        sngNotListed_PreResponseTimeoutSeconds = 5
                        sngKnown_PreResponseTimeoutSeconds = 175


                    Case VDS_CMD_FILE_GET_CRC, VDS_CMD_XMODEM_APPEND
                        intSendAttempts = 1
                        intResponseAttempts = 1

                        sngNotListed_PreResponseTimeoutSeconds = 600 '10 minutes
                        sngKnown_PreResponseTimeoutSeconds = 600     '10 minutes

                    Case "so"
                        intSendAttempts = 6
                        intResponseAttempts = 4

                    Case "mg"
                        sngKnown_PreResponseTimeoutSeconds = 35
                        strResponseTerminatorString = vbCrLf & ">"
                        sngKnownNoPromptResponse_PreResponseTimeoutSeconds = sngKnown_PreResponseTimeoutSeconds

                    Case "ms"
                        If (Cmd.ToLower = "ms0") Or (Cmd.ToLower = "ms1") Then
                            sngKnown_PreResponseTimeoutSeconds = 35
                            strResponseTerminatorString = vbCrLf & ">"
                            sngKnownNoPromptResponse_PreResponseTimeoutSeconds = sngKnown_PreResponseTimeoutSeconds
                        End If
                End Select

            End If

            'Calculate the timeouts for the "PreResponse" period
            sngPreResponseTimeoutSeconds += sngNotListed_PreResponseTimeoutSeconds
            sngFullResponseTimeout += sngKnown_PreResponseTimeoutSeconds + ExtraTimeoutNoResponse
            sngIdleTimeout += sngKnownNoPromptResponse_PreResponseTimeoutSeconds

            ' An Esc confirmation resets the terminator to the plain prompt and drops any
            ' per-command alternatives set above. SuppressCheckEcho keeps it empty.
            If CommandConfirmationCharacter = Chr(27) Then
                If Not SuppressCheckEcho Then
                    strResponseTerminatorString = vbCrLf & ">"
                End If
            End If

            ' The override replaces every terminator chosen above, including the empty one set by
            ' SuppressCheckEcho.
            If ResponseTerminatorStringOverride <> "" Then
                strResponseTerminatorString = ResponseTerminatorStringOverride
            End If

            If Not boolUsedCachedResponse Then
                'Repeat the process if something goes wrong
                Do While Not (objCommStream Is Nothing) And intSendAttempt <= intSendAttempts And Not CheckAbortConnectionRequested(Nothing)

                    Application.DoEvents()

                    'send a series of things in this order: 
                    '       1. a carriage return, to the end of characters already sent (hopefully terminating them, and then getting a fresh prompt), in case there was a problem before
                    '       2. the actual string, with repeated attempts, to cater for bad reception or transmission
                    '       3. wait for a response
                    '       4. receive characters that indicate the end of the response, and collect these characters before passing them to the caller
                    '       4.1 IF the EchoCheck was suppressed during the send, then
                    '       4.2 IF the command is to execute a batch file, expect more than just a single "echo" when checking for a repeated ">" on the line to indicate that the session is "waiting for input"
                    tmpResponse = ""
                    If intSendAttempt > 1 Then
                        strStatusMessage = "Send attempt " & intSendAttempt & " of " & intSendAttempts
                    End If

                    StatusCommand = strStatusMessage

                    If objCommStream.SendCommand(Cmd, SuppressCheckEcho, CommandConfirmationCharacter, sngIdleTimeout) = 1 Then

                        If objCommStream Is Nothing Then Exit Do
                        For intResponseAttempt = 1 To intResponseAttempts
                            If objCommStream Is Nothing Then Exit For

                            If 1 < intResponseAttempt Then
                                StatusCommand = JoinText(strStatusMessage, "Receive attempt " & intResponseAttempt & " of " & intResponseAttempts, " - ")
                            End If

                            tmpResponse = objCommStream.Receive(FastRecv, strResponseTerminatorString, sngPreResponseTimeoutSeconds, sngFullResponseTimeout, SuppressWaitingForResponseMessage)
                            ' The first non-empty reply ends every remaining receive and send
                            ' attempt. The reply is not checked for errors here.
                            If tmpResponse.Length > 0 Then
                                dtmWaitTime = Now.AddSeconds(cooldownSendSeconds)
                                Exit Do
                            End If
                            If IsExpected_nResponses AndAlso tmpResponse.IndexOf(":") > -1 Then
                                Exit Do
                            End If
                        Next

                    Else
                        'Failed to send. Will retry
                    End If

                    intSendAttempt += 1
                Loop

                ' Only non-empty replies are cached. While any flag is set in
                ' FlagsSuppressCommandCaching, such as "DFW" during a file write, nothing is
                ' added.
                If 0 = Me.FlagsSuppressCommandCaching.Length And Not SuppressCaching And 0 < tmpResponse.Length Then
                    'Add the command and the response to the Cache List
                    CommandResponseCache.Add(Cmd, tmpResponse)
                    strLastUsedCachedCommand = Cmd
                End If
            End If

            StatusCommand = strPreviousStatusCommand

        End If


        ' Example: "ps" replying "ps\r\r\nA\r\nB\r\n>" gives "A\r\nB". The echo is matched
        ' case-insensitively and the last prompt is cut off. If either part is missing, the text
        ' is left as it is.
        If IsolateResponseChars Then
            Dim intOffset As Integer

            'Search the incoming characters for the outgoing text, and if it is found, then push the intOffset pointer to the next character
            'after where the command conirmation string on the end of the command is
            intOffset = InStr(tmpResponse, BatchCommandList, CompareMethod.Text)
            If 0 < intOffset Then
                tmpResponse = Mid(tmpResponse, intOffset + BatchCommandList.Length)
            End If

            'Look for the last instance of the response terminator string (the ">" most likely)
            intOffset = InStrRev(tmpResponse, BatchTerminatorString, , vbBinaryCompare)
            If 0 < intOffset Then
                tmpResponse = tmpResponse.Remove(intOffset - 1)
            End If
        End If

        SetFlagState(FlagsIsBusy, "SNDCMD", False, False)
        SetFlagState(FlagsSuppressRefreshes, "SNDCMD", False, False)

        'Check for error response
        DebugOut("CmdIn [", tmpResponse.Replace(vbCr, " ").Replace(vbLf, " ") & "]")

        If IsConnected Then
            ' "FAIL: connect first!" means the device has no session. While starting a connection,
            ' one more receive replaces the response. Otherwise the user is told and the
            ' connection is flagged to abort.
            If -1 < tmpResponse.IndexOf(vbCrLf & "FAIL: connect first!" & vbCrLf & ">") Then

                If StartingConnection Then
                    tmpResponse = objCommStream.Receive(FastRecv, strResponseTerminatorString, sngPreResponseTimeoutSeconds, sngFullResponseTimeout, SuppressWaitingForResponseMessage)

                    If IsolateResponseChars Then
                        Dim intOffset As Integer

                        'Search the incoming characters for the outgoing text, and if it is found, then push the intOffset pointer to the next character
                        'after where the command conirmation string on the end of the command is
                        intOffset = InStr(tmpResponse, BatchCommandList, CompareMethod.Text)
                        If 0 < intOffset Then
                            tmpResponse = Mid(tmpResponse, intOffset + BatchCommandList.Length)
                        End If

                        'Look for the last instance of the response terminator string (the ">" most likely)
                        intOffset = InStrRev(tmpResponse, BatchTerminatorString, , vbBinaryCompare)
                        If 0 < intOffset Then
                            tmpResponse = tmpResponse.Remove(intOffset - 1)
                        End If

                    End If

                Else
                    AppMsgBox("The device session has unexpectedly closed", _
                              MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, _
                              "")
                    boolAbortConnection = True
                End If

            End If
        End If

        boolInSendCommand = False
        Return tmpResponse

    End Function


#Region "Calibration"

    Public Function CalibrationStart(ByVal Mode As VDSCalibTypes, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.CalibrationStart

        ErrorMessage = ""
        ' A mode with no command returns 0 from the overload, which is not below 0, so it is
        ' reported as success.
        If CalibrationStart(Mode) < 0 Then
            ErrorMessage = "Failed to start calibration"
        End If

        CalibrationStart = (ErrorMessage = "")
    End Function

    Public Function CalibrationStart(ByVal mode As VDSCalibTypes) As Integer
        Dim i As Integer
        Dim tmpResult As String = ""
        Dim cmdStr As String

        i = 0

        cmdStr = ""
        Select Case mode
            Case VDSCalibTypes.AUX_PRESSURE
                cmdStr = "ca"
            Case VDSCalibTypes.CASE_TEMPERATURE
                cmdStr = "cc"
            Case VDSCalibTypes.GAS_PRESSURE
                cmdStr = "cp"
            Case VDSCalibTypes.GAS_TEMPERATURE
                cmdStr = "ct"
        End Select

        If cmdStr = "" Then Return 0

        i = 0
        ' Up to 10 sends, each without internal retries, until a reply arrives that has no
        ' "FAIL:".
        Do While i < 10 And IsRunningOk() And (tmpResult = "" Or tmpResult.IndexOf("FAIL:") > -1)
            i += 1
            tmpResult = SendCommand(cmdStr, True, False, False, True, True, False, vbCr, vbCrLf & ">")
        Loop

        ' Calibration counts as started only when the device prompts with "point #".
        If IsRunningOk() And -1 < tmpResult.IndexOf("point #") Then
            IsCalibrating = True
            CalibrationMode = mode
            CalibPoinNo = 0
            DebugOut("calib_start OK:", "CMD:" & cmdStr & "    RESP:" & tmpResult.Replace(INPUT_SEPARATOR, " "))
            Return 1
        Else
            IsCalibrating = False
            DebugOut("calib_start FAIL:", "CMD:" & cmdStr & "    RESP:" & tmpResult.Replace(INPUT_SEPARATOR, " "))
            Return -1
        End If
    End Function

    Public Function CalibrationSetPoint(ByVal Mode As VDSCalibTypes, ByVal PointValue As Object, ByVal IsPointOne As Boolean, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.CalibrationSetPoint
        ErrorMessage = ""

        Dim tmpCalibratableItem As String = ""
        Dim tmpPowerMode As String = ""
        Dim tmpErrorMessage As String = ""

        If CalibratePoint(CStr(PointValue), tmpCalibratableItem, tmpPowerMode, tmpErrorMessage) < 0 Then
            ErrorMessage = JoinTextArray(New String() {"Failed to set calibration point", tmpErrorMessage}, ": ", True, True)
        Else
            ' The success message is shown only after the second point.
            If IsPointOne = False Then
                AppMsgBox("Successfully calibrated " & tmpCalibratableItem & IIf(CanCalWithOnePowerModeOnly, "", " on " & tmpPowerMode.ToUpper & " power"), MsgBoxStyle.Information, "")
            End If
        End If

        CalibrationSetPoint = (ErrorMessage = "")

    End Function

    Public Sub TestCalibrate()
        Dim tmpResponse As String

        tmpResponse = SendCommand("ct", False, False, False, False, False)

        MsgBox(tmpResponse)

        tmpResponse = SendCommand("0", False, False, False, True, True)

        MsgBox(tmpResponse)

        tmpResponse = SendCommand("0", False, False, False, True, True)
        MsgBox(tmpResponse)


    End Sub

    Public Function CalibratePoint(ByVal pointData As String,
                               Optional ByRef ReturnedCalibrationMode As String = "",
                               Optional ByRef ReturnedPowerMode As String = "",
                               Optional ByRef ErrorMessage As String = "") As Integer

        Dim tmpResult As String
        ' This keeps the last accepted point across calls. It is what lets a "Reapply calibration"
        ' reply be reported as a repeated reference point.
        Static strLastCalData As String = ""
        Dim tmpCalData As String

        'make sure we resolve decimal places and strings here:
        tmpCalData = Math.Round(Val(pointData), 4).ToString

        ErrorMessage = ""

        tmpResult = SendCommand(pointData, False, False, False, True, True, False, vbCr, vbCrLf & ">", 30)

        ' Exactly one "SUCCESS:" is required; no match or several matches count as a failure.
        If CountSubStrings(tmpResult, "SUCCESS:", CompareMethod.Binary) = 1 Then
            DebugOut("calib_point OK:", "CMD:" & pointData & "    RESP:" & tmpResult.Replace(INPUT_SEPARATOR, " "))

            strLastCalData = tmpCalData

            ' Two successful points finish a calibration. After the second one, the counter and
            ' IsCalibrating reset.
            CalibPoinNo += 1
            If 1 < CalibPoinNo Then
                CalibPoinNo = 0
                IsCalibrating = False
            End If

            If 0 < InStr(tmpResult, "(BATTERY)", CompareMethod.Text) Then
                ReturnedPowerMode = "Battery"
            ElseIf 0 < InStr(tmpResult, "(EXT SUP)", CompareMethod.Text) Then
                ReturnedPowerMode = "External"
            Else
                ReturnedPowerMode = "Unknown"
            End If

            ReturnedCalibrationMode = ReturnCalibrationModeText(CalibrationMode)

            Return 1

        Else
            If tmpResult.Contains("Reapply calibration") Then
                If tmpCalData = strLastCalData Then
                    ErrorMessage = "Calibration failed because both reference points were the same (" & pointData & ")"
                Else
                    ErrorMessage = "Calibration failed. Check transducer is plugged into the correct port; or that it is wired correctly"
                End If

            End If

            DebugOut("calib_point FAIL:", "CMD:" & pointData & "    RESP:" & tmpResult.Replace(INPUT_SEPARATOR, " "))
            Return -1
        End If

    End Function

    Public Function CalibrationEnd(ByVal Mode As VDSCalibTypes, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.CalibrationEnd
        ErrorMessage = ""
        If CalibrationEnd() < 0 Then
            ErrorMessage = "Failed to end calibration"
        End If

        CalibrationEnd = (ErrorMessage = "")
    End Function

    Public Function CalibrationEnd() As Integer

        If IsCalibrating Then
            Dim tmpResult As String = ""
            Dim tmpMode As String = ""
            Dim tmpPowerMode As String = ""

            ' Each "?" goes through CalibratePoint as a point entry, and both results are ignored.
            ' State is reset and 1 is returned whatever the device replied.
            CalibratePoint("?", tmpMode, tmpPowerMode, tmpResult)
            CalibratePoint("?", tmpMode, tmpPowerMode, tmpResult)
        End If

        IsCalibrating = False
        CalibPoinNo = 0
        Return 1
    End Function

#End Region

    Private Function CalculateZigbeeMAC(ByRef MacText As String) As Boolean
        Dim tmpSerialNo As String
        Dim tmp16Number As Integer

        Dim MacMask() As String = {"0", "16640", "51256", "21"}

        ' The match is unanchored and the prefix is optional, so the first run of digits in the
        ' serial number is used.
        Dim objRegEx As New Regex("(VC|DL)?(\d+)")
        Dim objMatch As Match = objRegEx.Match(Me.Device.SerialNo)

        MacText = ""

        If objMatch.Success Then
            tmpSerialNo = objMatch.Groups(2).Value
            Try
                ' Only the low 16 bits of the number go into the first field. Example: serial
                ' "VC70000" gives 70000 Mod 65536 = 4464, so MacText is "4464\r16640\r51256\r21".
                ' Digits too large for Integer throw, MacText stays empty, and False is returned.
                tmp16Number = CInt(tmpSerialNo) Mod 65536

                MacMask(0) = tmp16Number.ToString
                MacText = Join(MacMask, vbCr)
            Catch ex As Exception

            End Try
        End If

        Return (MacText <> "")
    End Function

    Public Function CheckZigbeeMAC(Optional ByVal AutoCorrect As Boolean = False, Optional ByRef IsCorrect As Boolean = False, Optional ByRef WasCorrected As Boolean = False) As Boolean
        Dim tmpMACText As String = ""
        Dim intResponse As Integer
        Dim tmpData As String = ""

        WasCorrected = False

        ' If no MAC can be calculated from the serial number, the function ends here and returns
        ' its default False.
        If CalculateZigbeeMAC(tmpMACText) Then
            If IsRunningOk() Then

                intResponse = DeviceFileRead(tmpData, "#133")
                ' A -408 read is still compared. Without a correction, that code then makes the
                ' function return False.
                If 0 < intResponse Or intResponse = -408 Then

                    ' The file text is converted to CR line ends because the expected text is
                    ' joined with CR.
                    IsCorrect = (Replace(tmpData, INPUT_SEPARATOR, vbCr) = tmpMACText)

                    If Not IsCorrect And AutoCorrect Then
                        ' IsCorrect and WasCorrected are set only when the write succeeds. The
                        ' return value below follows the write result.
                        intResponse = DeviceFileWrite(tmpMACText, "#133")
                        If 0 < intResponse Then
                            IsCorrect = True
                            WasCorrected = True
                        End If
                    End If

                    If 0 < intResponse Then
                        CheckZigbeeMAC = True
                    Else
                        Return False
                    End If

                Else
                    Return False
                End If

            Else
                Return False
            End If
        End If
    End Function

End Class
