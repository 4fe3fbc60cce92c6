' Runs the background worker that opens the device port, holds a session and tears it down, along
' with helpers that parse the device's identity, battery and factory data and rebuild user
' permissions. RefreshLoop polls every 50 ms, and each pass takes one step chosen in a fixed
' order: get the session prompt, identify the device with "si" and unlock, answer a pending
' password submission, or send a keep-alive. Shared state such as Device, Me.boolIsConnected,
' SubmitPassword, AuthPassword and the busy and suppress flags links the loop to callers on other
' threads. Permissions come from LoadPermissions, which resets the flags and then lets
' GetUserPermissions rebuild them from a string of letters.
Option Explicit On
Imports System.Text.RegularExpressions
Partial Public Class CVDS3000
    Implements IGasMeter



    'this is the communication port object (could be serial, modem or network)



#Region "THREAD WORKER LOOP"

    ''' <summary>
    ''' This procedure defines the main loop that establishes the serial connection and maintains the 'session'.
    ''' Includes keep alive, password submit and recover from sleep/error status.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshLoop()

        Dim boolWasConnected As Boolean = False
        Dim boolIsConnected As Boolean = False
        Dim strDevResp As String = ""
        Dim intLoginFailCount As Integer = 0
        Dim intSessionFailCount As Integer = 0
        Dim strErr As String
        Dim lngTimeoutTimer As Long = 0
        Dim strUnlockErr As String = ""
        ' Static, so the pattern is built once and reused. With no Multiline option, ^ and $
        ' anchor to the whole response: "SUCCESS:" or "FAIL:" must open it and "is now <name>."
        ' must close it, giving two matches.
        Static rgxResultAndNewUserSearch As New Regex("^(?<result>SUCCESS|FAIL):|is now (?<username>\w+)\.$")
        Dim objMatch As Match
        Dim objMatches As MatchCollection
        Dim strConnType As String
        Dim strFullDevResponse As String = ""

        intSimulateBreakConnection = 0 'build with a value larger than 0 to simulate a broken connection just to ensure connection reopens... Do Not leave on release control!

        ' With no stream, none of the session work runs, but the teardown after the outer If still
        ' runs.
        If Not objCommStream Is Nothing Then
            strConnType = objCommStream.DescriptionConnectionType(ActiveChannel)
            If Not objCommStream.IsRunning Then
                objCommStream.BaudRateRS232 = CurrBaudRate
                ' The port is opened only if it is not already running, using the current baud
                ' rate. A result of -1 keeps the stream's error text, and the IsRunning test below
                ' then picks the failure branch.
                If objCommStream.Open(ActiveChannel, 1) = -1 Then
                    ConnectionFailMessage = objCommStream.ErrorMessage
                End If
            End If
            If objCommStream.IsRunning Then
                DisplayStatus("Establishing session....")
                ' In any mode other than Manual, the main form's timeout is armed so an unattended
                ' run cannot hang here.
                If ModeAutomaticOperation <> EnumAutoOperationModeConstants.Manual Then
                    frmMain.EnableTimeout()
                End If

                boolIsEnabled = True
                SessionCounter = 0
                intLoginFailCount = 0
                intSessionFailCount = 0
                'From this point on, no function on this line should run on UI thread
                While True
                    If objCommStream Is Nothing Then Exit While
                    boolIsEnabled = objCommStream.IsRunning
                    If Not boolIsEnabled Then Exit While
                    ' While any suppress flag is set, the pass does nothing but sleep, so other
                    ' code can use the port without the loop sending to it.
                    If FlagsSuppressRefreshes.Length = 0 Then
                        ' This local flag reports only that a client is attached to the port.
                        ' Me.boolIsConnected is the session state that this loop sets once the
                        ' device prompt is seen.
                        boolIsConnected = objCommStream.IsClientConnected()
                        If boolIsConnected Then
                            ' No traffic is sent while another operation holds the port. The loop
                            ' simply tries again on a later pass.
                            If Not IsBusy Then
                                If Not Me.boolIsConnected Then
                                    WaitUntilNotBusy(30)
                                    ' On ZigBee, the session counts as up without a prompt
                                    ' exchange, after the port is handed over if a handover is
                                    ' pending.
                                    If objCommStream.CurrentChannelType = CComStream.Channels.ZIGBEE Then
                                        If objCommStream.ZigBeePort.HandoverZigBee = True Then
                                            objCommStream.HandoverZigBeePort("")
                                        End If
                                        Me.boolIsConnected = True
                                    Else
                                        ' An ESC is sent, and replies are read in 5-second waits
                                        ' until text arrives or MinimumTimeout seconds pass. The
                                        ' session is up only if the reply ends with a backslash, a
                                        ' new line and ">".
                                        objCommStream.Send(Chr(27))
                                        Dim dtmStart As Date = Now()
                                        strDevResp = ""
                                        Do While strDevResp = "" And (DateDiff("s", dtmStart, Now) < MinimumTimeout)
                                            strDevResp = objCommStream.Receive(True, vbNewLine & ">", 5.0F, 0.0F, False)
                                        Loop
                                        Me.boolIsConnected = strDevResp.EndsWith("\" & vbNewLine & ">")
                                        ' The channel part of this test always holds, so only a
                                        ' positive TimeoutConnectivity decides whether
                                        ' TimeoutExpired is checked against lngTimeoutTimer.
                                        If Me.TimeoutConnectivity > 0 And (objCommStream.CurrentChannelType = CComStream.Channels.MODEM Or 1 = 1) Then
                                            If TimeoutExpired(lngTimeoutTimer, Me.TimeoutConnectivity) Then
                                                'after x attempts of no response to the break command, the connection is considered broken...
                                                Me.boolIsConnected = False
                                                ConnectionFailMessage = "No response from device"
                                                Me.boolAuthenticationRequired = True
                                                Exit While
                                            End If
                                        End If
                                    End If
                                Else
                                    If intSimulateBreakConnection > 0 Then
                                        If intSimulateBreakConnection = 1 Then
                                            ConnectionFailMessage = "Connection broken (simulated)"
                                        End If
                                        objCommStream.Close()
                                    End If
                                    ' Identification runs before login or keep-alive whenever any
                                    ' of the three fields is still Nothing. ExtractDeviceInfo sets
                                    ' them only on a successful parse, so an unparsable "si" reply
                                    ' makes the next pass send "si" again.
                                    If Device.Title Is Nothing Or Device.SerialNo Is Nothing Or Device.FirmwareVersion Is Nothing Then
                                        StatusCommand = vbCr & "Identifying device..."
                                        intProgressOn += 1
                                        strDevResp = SendCommand("si", False, False, False, False, False, False, vbCr, "", 0.0F, True)
                                        If strDevResp.Length > 0 Then
                                            ' On ZigBee, the serial number parsed from the reply
                                            ' must equal Config.ExpectedSerialNo before the
                                            ' transceiver is bound to that client.
                                            If objCommStream.CurrentChannelType = CComStream.Channels.ZIGBEE Then
                                                'ZigBee mode, this means that we are communicating through a TICZ25 tranceiver, 
                                                'I need to tell him what device (device serial number) I want to talk to in order
                                                'to stablish an association (binding).
                                                objMatch = New Regex("\[(?<title>[^\s]+)\s+v(?<version>\d+\.\d+)\];\s*SN=(?<serialnumber>\w*\d+)(;\s*P=(?<protocol>\d+))?").Match(strDevResp)
                                                If objMatch.Success AndAlso objMatch.Groups("serialnumber").Value = Config.ExpectedSerialNo Then
                                                    objCommStream.ZigBeePort.ConnectToClient(Config.ExpectedSerialNo)
                                                ElseIf Not objCommStream Is Nothing Then
                                                    If objCommStream.CurrentChannelType = CComStream.Channels.MODEM Then
                                                        If strDevResp.IndexOf("AT+") > -1 Or strDevResp.IndexOf("?") > -1 Then
                                                            SetError("Modem Connection drop error.", "0x630")
                                                            Exit While
                                                        End If
                                                    End If
                                                End If
                                            ElseIf Not objCommStream Is Nothing Then
                                                ' On a modem channel, a reply containing "AT+" or
                                                ' "?" is taken as the modem answering instead of the
                                                ' device, and the loop ends with an error.
                                                If objCommStream.CurrentChannelType = CComStream.Channels.MODEM Then
                                                    If strDevResp.IndexOf("AT+") > -1 Or strDevResp.IndexOf("?") > -1 Then
                                                        SetError("Modem Connection drop error.", "0x630")
                                                        Exit While
                                                    End If
                                                End If
                                            End If
                                            If ExtractDeviceInfo(strDevResp) = True Then
                                                If Config.ExpectedSerialNo.Length > 0 Then
                                                    ' A suffix match is accepted. For example, an
                                                    ' expected "001234" passes for a device serial of
                                                    ' "AB001234", while "1235" would stop the loop with
                                                    ' error 0x001.
                                                    If Config.ExpectedSerialNo <> Device.SerialNo And Not Device.SerialNo.EndsWith(Config.ExpectedSerialNo) Then
                                                        SetError("Device serial number (" & Device.SerialNo & ") is different from the expected serial number (" & Config.ExpectedSerialNo & ")", "0x001")
                                                        Exit While
                                                    End If
                                                End If
                                                If Device.Protocol <> "" Then 'I need the protocol to know in which format I should send unlocking commands
                                                    ' An empty protocol skips unlocking altogether. On
                                                    ' failure, the error text becomes "Failed to unlock
                                                    ' session." or "Failed to unlock session: <reason>",
                                                    ' depending on whether UnlockSession gave a reason.
                                                    If Not UnlockSession(strUnlockErr) Then
                                                        If strUnlockErr = "" Then
                                                            strUnlockErr = "."
                                                        Else
                                                            strUnlockErr = ": " & strUnlockErr
                                                        End If
                                                        SetError("Failed to unlock session" & strUnlockErr, "0x002")
                                                        Exit While
                                                    End If
                                                End If
                                                ' Permissions are rebuilt for the current user after
                                                ' every successful identification, whether or not
                                                ' unlocking was needed.
                                                LoadPermissions()
                                            End If
                                        End If
                                        intProgressOn -= 1
                                        StatusCommand = ""
                                    ElseIf SubmitPassword = True Then
                                        ' SubmitPassword is a one-shot request set by other code
                                        ' and cleared here before the attempt, so each submission
                                        ' is tried only once.
                                        SubmitPassword = False
                                        StatusCommand = vbCr & "Authenticating..."
                                        intProgressOn += 1

                                        ' Cached command responses are dropped before the login
                                        ' can change the user's access.
                                        CommandResponseCache.Clear()

                                        strDevResp = SendCommand("se" & AuthPassword, False, False, True, False, True, False, vbCr, "", 0.0F, False)
                                        If strDevResp.Length > 0 Then
                                            objMatches = rgxResultAndNewUserSearch.Matches(strDevResp)
                                            ' A parsed reply needs exactly two matches. For
                                            ' example, "SUCCESS: level is now admin." makes
                                            ' AuthUsername "admin". A refused password with an
                                            ' empty AuthPassword raises no error.
                                            If objMatches.Count = 2 Then
                                                If objMatches(0).Groups("result").Value = "SUCCESS" Then
                                                    AuthUsername = objMatches(1).Groups("username").Value
                                                    Device.User.Username = AuthUsername
                                                ElseIf AuthPassword.Length > 0 Then
                                                    SetError("Password not recognised. Please check password and try again. Passwords are case sensitive.", "0x300")
                                                    AuthPassword = ""
                                                    intLoginFailCount = 0
                                                    ' An automatic run (command line or scheduler) ends on the refused password
                                                    If ModeAutomaticOperation <> EnumAutoOperationModeConstants.Manual Then ScheduleAutomaticOperation(AutoOperationConstants.PASSWORD_INVALID)
                                                End If
                                            Else
                                                ' A reply that does not match counts as a failed
                                                ' attempt. On the fourth such attempt the password
                                                ' is cleared and the counter reset.
                                                intLoginFailCount += 1
                                                If intLoginFailCount > 3 Then
                                                    SetError("Failed to log in. Please check password and try again. Passwords are case sensitive.", "0x300")
                                                    AuthPassword = ""
                                                    intLoginFailCount = 0
                                                End If
                                            End If

                                            ' This runs after any reply, accepted or refused, so
                                            ' the flags follow whatever user the device now
                                            ' reports.
                                            LoadPermissions()
                                            boolAuthenticating = False
                                        Else
                                            boolAuthenticating = False
                                            If objCommStream Is Nothing Then Exit While
                                            ' An empty reply on a modem is counted too, and the
                                            ' fourth one in a row ends the loop without setting an
                                            ' error.
                                            If objCommStream.CurrentChannelType = CComStream.Channels.MODEM Then
                                                intLoginFailCount += 1
                                                If intLoginFailCount > 3 Then
                                                    Exit While
                                                End If
                                            End If
                                        End If
                                        intProgressOn -= 1
                                        StatusCommand = ""

                                        ' Configuration is saved after every authentication
                                        ' attempt, whatever the outcome.
                                        SaveConfigData()

                                        If APP_MODE = APPMODES.INTERNAL Then
                                            ' In INTERNAL mode only, device file #131 is read
                                            ' after login. Any failure while parsing it is
                                            ' swallowed by the empty Catch, so the session carries
                                            ' on.
                                            strDevResp = SendCommand("ft#131", False, False, False, False, False, False, vbCr, "", 0.0F, False)
                                            Try
                                                If strDevResp.IndexOf("[CRC:") > -1 Then
                                                    Dim arrf2 As String()
                                                    Dim intfArr As Integer
                                                    Dim intflb As Integer
                                                    Dim intfHi As Integer
                                                    Dim strFileData As String

                                                    ' The reply is split on CR, and each part is trimmed
                                                    ' and has its LF removed, so a blank line becomes ""
                                                    ' and the prompt becomes ">".
                                                    arrf2 = strDevResp.Split(vbCr)
                                                    intflb = LBound(arrf2)
                                                    intfHi = UBound(arrf2)
                                                    For intfArr = intflb To intfHi
                                                        arrf2(intfArr) = Replace(Replace(Trim(arrf2(intfArr)), vbCr, ""), vbLf, "")
                                                    Next

                                                    ' Two shapes are accepted: ten parts with the CRC
                                                    ' line at index 8 and ">" at 9, or eleven parts with
                                                    ' a blank at 8, the CRC line at 9 and ">" at 10.
                                                    ' Values sit at indexes 2 to 7.
                                                    If (arrf2.Length = 10 And arrf2(9) = ">" And arrf2(8).IndexOf("[CRC:") = 0) OrElse (arrf2.Length = 11 And arrf2(10) = ">" And arrf2(9).IndexOf("[CRC:") = 0 And arrf2(8) = "") Then
                                                        If arrf2(3) <> "0" Or arrf2(5) <> "0" Or arrf2(7) <> "0" Then
                                                            If AppMsgBox("WARNING!  Zigbee wakeup is configured; this is not recommended!  Disable?", MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
                                                                ' The six values are written back in the same order,
                                                                ' with those at indexes 3, 5 and 7 forced to "0" and
                                                                ' the others unchanged. "yrz" is then sent.
                                                                strFileData = arrf2(2) & vbCr & "0" & vbCr & arrf2(4) & vbCr & "0" & vbCr & arrf2(6) & vbCr & "0"
                                                                DeviceFileWrite(strFileData, "#131", False, 0)
                                                                SendCommand("yrz", False, False, False, False, False, False, vbCr, "", 0.0F, False)
                                                            End If
                                                        End If
                                                    End If

                                                End If


                                            Catch
                                            End Try


                                        End If

                                    Else
                                        ' SessionCounter counts idle passes of at least 50 ms
                                        ' each, so the keep-alive fires after about 101 passes,
                                        ' roughly five seconds or more.
                                        SessionCounter += 1
                                        If SessionCounter > 100 Then
                                            'Every few seconds... if no activity is done, then refresh the connection. Used to detect break connection
                                            '  and more important, to keep the remote server alive.
                                            SessionCounter = 0
                                            WaitUntilNotBusy(30)
                                            ' The port is marked busy under "WAKE" for the ENQ/ACK
                                            ' exchange, with up to one second allowed for the ACK.
                                            SetFlagState(FlagsIsBusy, "WAKE", True, False)
                                            objCommStream.Send(Chr(5))
                                            strDevResp = objCommStream.Receive(False, Chr(6), 1.0F, 0.0F, False)
                                            SetFlagState(FlagsIsBusy, "WAKE", False, False)
                                            If strDevResp Is Nothing Then strDevResp = ""
                                            If strDevResp.Length = 0 Then
                                                ' The "Device not responding" text appears from the
                                                ' third missed reply in a row, and the fourth miss
                                                ' ends the loop as a broken connection.
                                                If intSessionFailCount > 1 Then
                                                    objCommStream.ActivityCurrLine = " Device not responding "
                                                End If
                                                intSessionFailCount += 1
                                                If intSessionFailCount > 3 Then
                                                    'the device is either slower than the others or is not answering; after 3 failed attempts, the connection will be considered broken
                                                    Me.boolIsConnected = False
                                                    ConnectionFailMessage = "Connection broken. Device not responding."
                                                    intSessionFailCount = 0
                                                    Exit While
                                                End If
                                                SessionCounter = 0
                                            Else
                                                ' Any reply clears the miss count. After that, a
                                                ' leading ACK, the session-end text or the
                                                ' access-denied text decides what happens, and other
                                                ' replies are ignored.
                                                intSessionFailCount = 0
                                                SessionCounter = 0
                                                If Asc(strDevResp(0)) = CHAR_ACK Then
                                                    StatusCommand = ""
                                                ElseIf strDevResp.IndexOf(STR_SESSION_END) > -1 Then
                                                    ConnectionFailMessage = "Connection broken due to ended session."
                                                    boolAbortConnection = True
                                                    Exit While
                                                ElseIf strDevResp.IndexOf(STR_ACCESS_DENIED) > -1 Then
                                                    Me.boolIsConnected = False
                                                    ConnectionFailMessage = "Connection broken. Access denied."
                                                    Me.boolAuthenticationRequired = True
                                                    Exit While
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' With no client attached, the keep-alive count starts again from
                            ' zero.
                            SessionCounter = 0
                        End If

                        boolWasConnected = boolIsConnected
                    End If
                    System.Threading.Thread.Sleep(50)
                End While

                ' Credentials are cleared whenever the loop ends, so a new session must
                ' authenticate again.
                AuthPassword = ""
                AuthUsername = ""

            Else
                ' The stream's own error text is preferred and then cleared. Otherwise the message
                ' is built from the connection type read earlier.
                If objCommStream.ErrorMessage.Length > 0 Then
                    strErr = objCommStream.ErrorMessage
                    objCommStream.ErrorMessage = ""
                Else
                    strErr = "Could not open " & strConnType.ToLower & " connection."
                End If
                ' Unattended runs report the failure through AutoExecuteOperation. Manual runs
                ' leave it in ConnectionFailMessage for the caller to show.
                If ModeAutomaticOperation <> EnumAutoOperationModeConstants.Manual Then
                    AutoExecuteOperation(AutoOperationConstants.CONNECTION_FAILED, strErr, "")
                Else
                    ConnectionFailMessage = strErr
                End If
                Cleanup()
                ActiveChannel = CComStream.Channels.UNKNOWN

            End If
        End If
        ' This teardown runs on every path, including a stream that was missing from the start.
        ' The session flag and boolIsEnabled are reset before the worker thread asks to be
        ' aborted, and any exception from that request is swallowed.
        AutoElevateAttempted = False
        If Me.boolIsConnected Then Me.boolIsConnected = False
        ClearMemory()
        boolIsEnabled = False
        Try
            System.Threading.Thread.CurrentThread.Abort()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' extracts device serial number, title, fw version, hw version, and protocol
    ''' </summary>
    ''' <param name="ResponseCommandSI">the response string from command 'si'</param>
    ''' <returns>True if encoding of this info has succeeded</returns>
    ''' <remarks></remarks>
    Public Function ExtractDeviceInfo(ByVal ResponseCommandSI As String) As Boolean
        ' Static, so the pattern is built once and reused. The protocol group is optional, and
        ' when it is absent Device.Protocol becomes an empty string, which makes RefreshLoop skip
        ' UnlockSession.
        Static rgxSI As New Regex("\[(?<title>[^\s]+)\s+v(?<version>\d+\.\d+)\];\s*SN=(?<serialnumber>\w*\d+)(;\s*P=(?<protocol>\d+))?")
        Dim objMatch As Match

        objMatch = rgxSI.Match(ResponseCommandSI)
        ' On no match, nothing is changed and the function returns its default of False. For
        ' example, "[ABC v2.15]; SN=X1234; P=3" gives title ABC, version 2.15, serial X1234,
        ' protocol 3, HardwareRevision 2, SoftwareRevision 15 and VersionNo 2.15.
        If objMatch.Success Then
            Device.Title = objMatch.Groups("title").Value
            Device.FirmwareVersion = objMatch.Groups("version").Value
            Device.SerialNo = objMatch.Groups("serialnumber").Value
            Device.Protocol = objMatch.Groups("protocol").Value
            If Not Integer.TryParse(Device.FirmwareVersion.Substring(0, 1), Device.HardwareRevision) Then
                'can't extract hw version
                Device.HardwareRevision = -1
            End If
            If Not Integer.TryParse(Device.FirmwareVersion.Substring(2), Device.SoftwareRevision) Then
                Device.SoftwareRevision = -1
            End If
            Try
                ' A conversion failure is swallowed, and VersionNo keeps its earlier value.
                VersionNo = CType(Device.FirmwareVersion, Single)
            Catch ex As Exception
            End Try
            ExtractDeviceInfo = True
        End If

    End Function


    ''' <summary>
    ''' Returns the next ever reported ZigBee serial number in the list, otherwise empty string is returned
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ZigBee_ReturnNextDiscoveredDevice() As String
        Dim strResult As String = ""
        ' On any channel other than ZigBee, the result is an empty string.
        If objCommStream.CurrentChannelType = CComStream.Channels.ZIGBEE Then
            strResult = objCommStream.ZigBeePort.ReturnNextDiscoveredDevice
        End If
        Return strResult
    End Function

    ''' <summary>
    ''' Returns list of recently registered devices (in memory)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ZigBee_ReturnRecentlyRegisteredDevices() As String()
        Dim strResult As String = ""
        If objCommStream.CurrentChannelType = CComStream.Channels.ZIGBEE Then
            Return objCommStream.ZigBeePort.ReturnRecentlyRegisteredDevices
        End If
        ' On any channel other than ZigBee, an empty array is returned instead of Nothing.
        Return New String() {}
    End Function

    ''' <summary>
    ''' selects a (registered) wireless device to connect to. device is identified with its serial number as if it were an 
    ''' 8-digit ID number
    ''' </summary>
    ''' <param name="SerialNumber">8-digit serial number</param>
    ''' <param name="ForceConnection">A true value here will disconnect whatever device is currently being connected. A false
    ''' value will automatically connect to the specified device whenever it is detected and the current device connected
    ''' loses its connection</param>
    ''' <returns>Whether the specified device is correctly selected</returns>
    ''' <remarks></remarks>
    Public Function ZigBee_SelectDevice(ByVal SerialNumber As String, Optional ForceConnection As Boolean = False) As Boolean
        If objCommStream.CurrentChannelType = CComStream.Channels.ZIGBEE Then
            ' A forced selection reports what ConnectToClient returns. Without force, only the
            ' detection filter is set, and True is returned before any device has connected.
            If ForceConnection Then
                Return objCommStream.ZigBeePort.ConnectToClient(SerialNumber)
            Else
                objCommStream.ZigBeePort.ConnectToDetectedClient = True
                objCommStream.ZigBeePort.FilterDetectedSerialNumber = SerialNumber
                Return True
            End If
        End If
        Return False
    End Function


    Public Sub GetBatteryReplaceDate()
        Dim strResponse As String

        ' Nothing changes unless the reply contains "SUCCESS:". The date is the trimmed text
        ' between the first "=" and the next CR, or the end of the reply if there is no CR.
        strResponse = SendCommand("de", False, False, False, False, False, False, vbCr, "", 0.0F, False)

        If strResponse.Length = 0 Then
            Return
        End If
        If strResponse.IndexOf("SUCCESS:") = -1 Then
            Return
        End If
        Dim ind1 As Integer = strResponse.IndexOf("=")
        If ind1 > -1 Then
            Dim ind2 As Integer = strResponse.IndexOf(vbCr, ind1)
            If ind2 = -1 Then ind2 = strResponse.Length
            Dim tmpDate As String = strResponse.Substring((ind1 + 1), (ind2 - ind1 - 1)).Trim
            Device.BatteryDate = GetDateFromString(tmpDate, False)
        End If
    End Sub

    Public Sub LoadFactoryData()
        Dim tmp As String
        Dim intERR As Integer
        ' This reads the class field, not a local, so it does nothing until RefreshLoop has marked
        ' the session up.
        If boolIsConnected = False Then
            Exit Sub
        End If

        tmp = ""
        'first, load the factory date
        intERR = DeviceFileRead(tmp, VDS_FILE_FACTORYDATE)
        ' A positive result from DeviceFileRead is taken as a successful read. A date that fails
        ' to convert is ignored, and FactoryDate keeps its value.
        If intERR > 0 Then
            If tmp.Length > 0 Then
                Try
                    Device.FactoryDate = GetDateFromString(tmp, True)
                Catch ex As Exception
                End Try
            End If
        End If
        'next, load modem module information if any
        tmp = ""
        intERR = DeviceFileRead(tmp, "#005")
        ' Both flags are cleared before the read, so a failed read or a non-numeric value leaves
        ' them False. File #005 is a bit mask: 1 means modem and 2 means ADC, so "3" sets both.
        Device.HasModem = False
        Device.HasADC = False
        If intERR > 0 Then
            Try
                intERR = CType(tmp, Integer)
                If intERR And 1 Then Device.HasModem = True
                If intERR And 2 Then Device.HasADC = True
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub LoadPermissions()
        ' Every flag is cleared and the user type is set from the username before
        ' GetUserPermissions runs. Any name not matched falls to ANONYMOUS and guest, and a failed
        ' permission query leaves everything False.
        With Device.User
            .CanCalibrate = False
            .CanClearAlarms = False
            .CanClearLog = False
            .CanClearProfile = False
            .CanConfigAlarms = False
            .CanConfigDate = False
            .CanAccessFiles = False
            .CanRead = False
            .CanReloadApps = False
            .IsUserAdmin = False
            .IsUserGuest = False
            Select Case .Username
                Case Is = STR_ADMINISTRATOR
                    .UserType = VDSUserTypes.ADMINISTRATOR
                Case Is = STR_USER1
                    .UserType = VDSUserTypes.USER1
                Case Is = STR_USER2
                    .UserType = VDSUserTypes.USER2
                Case Else
                    .UserType = VDSUserTypes.ANONYMOUS
                    .IsUserGuest = True
            End Select
            GetUserPermissions(Device.User)


        End With
        ' This is raised after every rebuild, even when the permissions came out the same.
        boolPermissionsChanged = True
    End Sub

    ''' <summary>
    ''' Returns 1 on success, 0 for an UNKNOWN user, -1 if the "sa" reply can't be parsed, -3 if the
    ''' password file can't be read, and -4 if it has fewer than three fields.
    ''' </summary>
    Public Function GetUserPermissions(ByRef userObj As VDSUser, Optional ByVal LoadPassAsWell As Boolean = False) As Integer
        Dim strfc As String
        Dim arrf() As String
        Dim strpw As String
        Dim intf As Integer
        Dim intprgs As Integer
        Dim strc As String
        Dim intCHRA As Integer
        Dim b1 As Boolean = False
        Dim arrpa() As String
        Dim intPAErr As Integer

        If userObj.UserType = VDSUserTypes.UNKNOWN Then
            GetUserPermissions = 0
            Exit Function
        End If
        If userObj.UserType = VDSUserTypes.ADMINISTRATOR Then
            userObj.CanCalibrate = True
            userObj.CanClearAlarms = True
            userObj.CanClearLog = True
            userObj.CanClearProfile = True
            userObj.CanConfigAlarms = True
            userObj.CanConfigDate = True
            userObj.CanAccessFiles = True
            userObj.CanRead = True
            userObj.CanReloadApps = True
            userObj.IsUserAdmin = True
            userObj.IsUserGuest = False
        ElseIf Not userObj.UserType = VDSUserTypes.ADMINISTRATOR Then
            userObj.CanCalibrate = False
            userObj.CanClearAlarms = False
            userObj.CanClearLog = False
            userObj.CanClearProfile = False
            userObj.CanConfigAlarms = False
            userObj.CanConfigDate = False
            userObj.CanAccessFiles = False
            userObj.CanRead = False
            userObj.CanReloadApps = False
            userObj.IsUserAdmin = False
            strpw = ""
            ' For the logged-in user, the letters come live from "sa". For example, "SUCCESS:
            ' current access level is rea." gives "rea", which sets CanRead, CanClearLog and
            ' CanClearAlarms.
            If userObj.Username = Device.User.Username Then 'load current permissions
                strc = SendCommand("sa", False, False, False, False, False, False, vbCr, "", 0.0F, False)
                intCHRA = strc.IndexOf("SUCCESS: current access level is ")
                If intCHRA = -1 Then
                    GetUserPermissions = -1
                    Exit Function
                End If
                intCHRA = intCHRA + "SUCCESS: current access level is ".Length
                intf = strc.IndexOf(".", intCHRA)
                If intf = -1 Then
                    GetUserPermissions = -1
                    Exit Function
                End If
                strpw = strc.Substring(intCHRA, intf - intCHRA)
            Else 'load stored settings
                'next, load the list of user's permissions
                strfc = ""
                ' For other users, the letters come from file #003, whose first three fields
                ' belong to ANONYMOUS, USER1 and USER2 in that order. A read failure or fewer than
                ' three fields shows the warning and grants nothing.
                b1 = (DeviceFileRead(strfc, "#003") < 1)

                If b1 = False Then
                    'try to split
                    arrf = Split(strfc, INPUT_SEPARATOR)
                    b1 = (arrf.Length < 3)
                    strpw = ""
                    If b1 = False Then
                        If userObj.UserType = VDSUserTypes.ANONYMOUS Then strpw = arrf(0)
                        If userObj.UserType = VDSUserTypes.USER1 Then strpw = arrf(1)
                        If userObj.UserType = VDSUserTypes.USER2 Then strpw = arrf(2)
                    End If
                End If
                If b1 = True Then
                    'the file is corrupt! let user know so that they can return to the Eth Comm Config dialog and change the user's permissions or save again
                    'so that the file can be uncorrupted (restored to default values)
                    AppMsgBox("The permissions file is corrupt. All user permissions have been reset." & vbCrLf & vbCrLf & "Please reassign user permissions and save changes to fix the file.", MsgBoxStyle.Exclamation, "Corrupted permissions file")
                End If
            End If
            ' Each letter is read without regard to case. Letters with empty cases, such as x, l,
            ' m, i and s, are accepted but grant no flag, and unknown letters are ignored.
            intprgs = strpw.Length - 1
            For intf = 0 To intprgs
                strc = strpw.Substring(intf, 1)
                Select Case strc.ToLower
                    Case Is = "r" 'device can be monitored
                        userObj.CanRead = True
                    Case Is = "e" 'event can be cleared
                        userObj.CanClearLog = True
                    Case Is = "a" 'alarms can be cleared
                        userObj.CanClearAlarms = True
                    Case Is = "p" 'profile be cleared
                        userObj.CanClearProfile = True
                    Case Is = "n" 'alarms can be programmed
                        userObj.CanConfigAlarms = True
                    Case Is = "c" 'device can calibrate
                        userObj.CanCalibrate = True
                    Case Is = "d" 'device can be reconfigured
                        userObj.CanConfigDate = True
                    Case Is = "f" 'device can access files (read/write/erase)
                        userObj.CanAccessFiles = True
                    Case Is = "x" 'device can halt and be reset (reset=stop processes and then restart)
                    Case Is = "y" 'device can reload device applications
                        userObj.CanReloadApps = True
                    Case Is = "l" 'device can change language
                    Case Is = "m" 'device can change unit of measure
                    Case Is = "i" 'device can display internals
                    Case Is = "s" 'sensor mode (read only)
                End Select
            Next
        End If
        'finally, load the current password for this user
        userObj.Password = ""

        ' The password is cleared even when it is not loaded, so callers never see a stale value.
        If LoadPassAsWell = False Then
            GetUserPermissions = 1
            Exit Function
        End If
        If userObj.UserType = VDSUserTypes.ANONYMOUS Or userObj.UserType = VDSUserTypes.UNKNOWN Then
            GetUserPermissions = 1
            Exit Function
        End If
        'load each user's assigned password (#002 holds the user passwords separated by INPUT_SEPARATOR)
        strpw = ""
        intPAErr = DeviceFileRead(strpw, "#002")
        If intPAErr < 1 Then
            GetUserPermissions = -3
            Exit Function
        End If
        ' File #002 orders its fields USER1, USER2 and ADMINISTRATOR, which differs from the order
        ' of the fields in #003.
        arrpa = Split(strpw, INPUT_SEPARATOR)
        If arrpa.Length < 3 Then
            GetUserPermissions = -4
            Exit Function
        End If
        If userObj.UserType = VDSUserTypes.USER1 Then userObj.Password = arrpa(0)
        If userObj.UserType = VDSUserTypes.USER2 Then userObj.Password = arrpa(1)
        If userObj.UserType = VDSUserTypes.ADMINISTRATOR Then userObj.Password = arrpa(2)
        GetUserPermissions = 1
    End Function

#End Region

End Class
