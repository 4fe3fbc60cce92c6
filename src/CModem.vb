Option Explicit On
Option Strict On

Imports System.IO.Ports
Imports System.Threading
Imports System.Text.RegularExpressions

Public Class CModem
    '====================
    'Some Hayes commands
    '====================
    'AT      - Attention
    'ATA     - Answer
    'ATB0    - Communicate at 300 bps
    'ATB1    - Communicate at 1,200 bps
    'ATDt    - Dial a number Tone
    'ATEn    - Command mode local echo of keyboard input (0=off;1=on) (TE support)
    'ATFn    - Set line modulation (0=auto; 1=V.21; 2=V.22; 3=V.22bis) (FAX)
    'ATGn    - Set flow control (0=none; 1=hardware; 2=XON/XOFF)
    'ATH     - Hang up resistor this soft hangup!
    'ATHn    - Hang up
    'ATL1    - Low speaker volume
    'ATL2    - Medium speaker volume
    'ATL3    - High speaker volume
    'ATMn    - Speaker control (0=off; 1=on; 2=on until carrier detected; 3=on except during dialing - default=1)
    'ATO     - Return on-line
    'ATP     - Set pulse dialing
    'ATQ0    - Permit result codes
    'ATQ1    - Suppress result codes
    'ATRa    - Reverse mode (0=auto; 1=always)
    'ATSn=x  - Set S-register (n=register; x=value)
    'ATSn?   - Query S-register (n=register)
    'ATT     - Set tone dialing
    'ATVn    - Set result code type (0=numeric; 1=verbose)
    'ATXn    - Set connect string type (0=connect only; 1=connect plus bps;2=connect and bps plus four result codes; 4=connect and bps plus eight result codes)
    'ATZ     - Reset configuration
    '
    'Constants related to the modem
    '------------------------------
    Private Const MODEM_BAUDRATE As Integer = 9600
    ''' <summary>
    ''' Used only in the status text. The stop after the third attempt in Dial is written as its own
    ''' test, so changing this value alone changes only the message.
    ''' </summary>
    Private Const MAX_MODEM_TRIES As Integer = 3
    Private Const MODEM_NPORT_ENABLED As Boolean = False
    Private Const MODEM_NPORT_PORT As String = "COM24"
    Private Const MODEM_NPORT_NAME As String = "NPort (COM24)"
    ''' <summary>
    ''' Timeouts are in seconds, as the CONNECT timeout message in Dial shows.
    ''' </summary>
    Private Const TIMEOUT_AT_DIAL As Single = 120
    Private Const TIMEOUT_AT_COMMAND As Single = 10
    Private Const TIMEOUT_AT_NO_MORE_RESPONSE As Single = 1
    Private Const TIMEOUT_WAIT_FOR_MORE_RESPONSE As Single = 10
    Private ATConfigString As String = ""
    Private DialNumber As String           'Phone number to dial
    Private ModemMode As MODEMMODES
    Private ModemIndex As Integer            'Index into which modem has been selected (if alternate modems supported)
                                             'Possible modem types are: NPort (COM24). Controlled by vars  MODEM_NPORT_ENABLED and MODEM_NPORT_*
    Public IsRunning As Boolean                   'Set when modem is in usable state
    Private ModemPort As String                    'Modem port name

    '------------
    'ModemMode
    '-------------
    Enum MODEMMODES
        Standby = 0
        Dialing = 1
        Connected = 2
    End Enum
    Private Structure ModemList     'Modems that we can support (eventually)
        Dim ModemName As String
        Dim ModemComPort As String
    End Structure
    Private Modems() As ModemList
    Private WithEvents ComPort As SerialPort
    Private ForceATCommands As Boolean = False      'Set while modem is being initialized, so that it doesn't listen only
    Private ReceiveBuffer As String
    Private ReceiveLock As New Object
    Private LastCommand As String
    Private CurrentCommand As String
    Private IsCommandActive As Boolean
    Private boolIsConnected As Boolean
    Private IsDisposed As Boolean
    Private thListening As Thread
    Private StatusMessage As String     'Latest information about the modem's activity
    Private StatusWait As String
    Private DialAnimationFrames() As String
    Private IntervalAnimationTicks As Long
    Private IndexFrameCycle As Integer
    Private EnableAnimation As Boolean
    Public ErrorMessage As String = ""
    Private boolDialCancelled As Boolean = False


    ''' <summary>
    ''' Only stores the settings. No port is opened until Open.
    ''' </summary>
    Public Sub New(ByVal Modem_PortName As String, Optional ByVal Modem_ATConfigString As String = "")
        'Sets up member vars for subsequent invocations

        'Close the connection, if one is open
        Try
            If Not ComPort Is Nothing Then ComPort.Close()
        Catch
        End Try
        ComPort = Nothing

        'Set the member variables
        ModemPort = Modem_PortName
        ATConfigString = Modem_ATConfigString
        LastCommand = ""
        ReceiveBuffer = ""
        CurrentCommand = ""
        StatusMessage = ""
        StatusWait = ""
        IsCommandActive = False
        ModemMode = MODEMMODES.Standby
        EnableAnimation = False

        'Initialize transmit animation
        ReDim DialAnimationFrames(31)

        DialAnimationFrames(0) = "_    _"
        DialAnimationFrames(1) = "--    _"
        DialAnimationFrames(2) = "\    _"
        DialAnimationFrames(3) = "|    _"
        DialAnimationFrames(4) = "/    _"
        DialAnimationFrames(5) = "--    _"
        DialAnimationFrames(6) = "\    _"
        DialAnimationFrames(7) = "|    _"
        DialAnimationFrames(8) = "/    _"
        DialAnimationFrames(9) = "--    _"
        DialAnimationFrames(10) = "\    _"
        DialAnimationFrames(11) = "V    _"
        DialAnimationFrames(12) = "\_   _"
        DialAnimationFrames(13) = "\_.  _"
        DialAnimationFrames(14) = "\_.. _"
        DialAnimationFrames(15) = "\_..._"
        DialAnimationFrames(16) = "\_...--"
        DialAnimationFrames(17) = "\_.../"
        DialAnimationFrames(18) = "\_...|"
        DialAnimationFrames(19) = "\_...\"
        DialAnimationFrames(20) = "\_...--"
        DialAnimationFrames(21) = "\_.../"
        DialAnimationFrames(22) = "\_...|"
        DialAnimationFrames(23) = "\_...\"
        DialAnimationFrames(24) = "\_...--"
        DialAnimationFrames(25) = "\_.../"
        DialAnimationFrames(26) = "\_...V"
        DialAnimationFrames(27) = "\_..._/"
        DialAnimationFrames(28) = "\_>.._/"
        DialAnimationFrames(29) = "\_.>._/"
        DialAnimationFrames(30) = "\_..>_/"
        DialAnimationFrames(31) = "\_...._/"

        ' Spreads the 32 frames over 15 s in DateTime ticks of 100 ns: 15 / 32 = 0.46875 s, times
        ' 10,000,000 = 4,687,500 ticks per frame.
        IntervalAnimationTicks = CLng((15.0F / DialAnimationFrames.Length) * 10000000.0F)
        ' Once the last frame is shown, playback wraps to this index, so frames 28 to 31 repeat
        ' until the reply arrives.
        IndexFrameCycle = 28

    End Sub
    Private Function GetPortname(ByVal ModemName As String) As String
        'Returns the Comm Port that corresponds to the provided modem name
        Dim ix As Integer

        If Modems Is Nothing Then Return ""
        For ix = 0 To Modems.Length - 1
            If Modems(ix).ModemName = ModemName Then
                Return Modems(ix).ModemComPort
            End If
        Next

        Return ""
    End Function
    Public Sub Close()
        'Closes the modem session if it is open
        Dim ix As Integer
        Dim sResponse As String
        Dim boolEscapeMode As Boolean = False

        'Close the port if it is open
        If Not IsDisposed And IsRunning = False And IsConnected = False Then Exit Sub    'Essentially a no-op

        ' Reaching here means the modem is running or connected, or its port was disposed. A
        ' disposed port still needs the cleanup below.
        SetStatus("Hanging up modem...")

        If ModemMode = MODEMMODES.Connected Then

            'Hang up the modem
            For ix = 0 To 2
                If ComPort Is Nothing Then
                    Exit For
                Else
                    ' The escape sequence has no CR. An OK reply means the modem has left data
                    ' mode and will take ATH0.
                    ComPort.Write("+++")
                    sResponse = ATReadResponse(2, 1)
                End If
                If InStr(1, sResponse, "OK", vbBinaryCompare) > 0 Then
                    boolEscapeMode = True
                    Exit For
                End If
            Next
        End If

        If Not ModemMode = MODEMMODES.Standby Or boolEscapeMode Then
            ' Marks a hang-up that interrupts a dial, so Dial does not report the missing reply as
            ' a failure.
            boolDialCancelled = (ModemMode = MODEMMODES.Dialing)
            For ix = 0 To 2
                If ComPort Is Nothing Then
                    Exit For
                Else
                    ComPort.Write("ATH0" & vbCr)
                    Thread.Sleep(500)
                    sResponse = ATReadResponse(2, 1)
                End If
                If InStr(1, sResponse, "OK", vbBinaryCompare) > 0 Then Exit For
            Next
        End If

        SetStatus("Closing...")
        If Not ComPort Is Nothing Then
            Try
                ComPort.Close()
            Catch ex As Exception
                'Ignore any errors; We are intentionally closing the port, so don't care about errors in the process
            End Try
        End If
        ComPort = Nothing

        If Not thListening Is Nothing Then
            Try
                thListening.Abort()
            Catch ex As Exception
            End Try
        End If
        thListening = Nothing

        'Reset member vars
        ModemMode = MODEMMODES.Standby
        IsRunning = False
        LastCommand = ""
        ReceiveBuffer = ""
        CurrentCommand = ""
        IsCommandActive = False
        ' Cleared so that the next Close returns at once until the modem runs again.
        IsDisposed = False
        SetStatus("Closed")

    End Sub
    Public Function Open(Optional ByVal MaxOpenAttempts As Integer = 1) As Integer
        'Ensures the modem can be reached and initializes modem state for subsequent commands
        'Returns 1  = Success
        '       -1  = Error
        '
        '
        Dim ReceiveData As String
        Dim Response As String
        Dim retVal As Integer = -1

        Dim RetryCount As Integer
        Dim BaudRate As Integer
        Dim boolValidResponse As Boolean = True

        Close()         'Close the port if it is active
        IsRunning = False

        'Set up the baud rate
        BaudRate = MODEM_BAUDRATE

        ErrorMessage = ""
        SetStatus("Opening...")

        DebugOut("Opening port:", ModemPort & ". Baud: " & BaudRate.ToString)
        Try
            If ComPort IsNot Nothing Then Close()
            ComPort = New SerialPort(ModemPort, BaudRate, Parity.None, 8, StopBits.One)
            ComPort.Encoding = AscEncoding

            'The line below is helpful only for testing with an interface card that does not properly respond to CTS/RTS
            Dim boolIgnoreRTSDTR As Boolean = False

            With ComPort
                ' Both lines are raised before opening, because modems commonly ignore commands or
                ' drop the call while DTR is low.
                .RtsEnable = True
                .DtrEnable = True
            End With

            DebugOut("FlowControl:", "RTS: " & ComPort.RtsEnable.ToString & ". DTR: " &
                    ComPort.DtrEnable.ToString)
            ComPort.Open()
        Catch ex As Exception
            ErrorMessage = "Error opening modem: " & ex.Message
            DebugOut("Err opening modem:", ex.Message)
            SetStatus("")
            ' A port that cannot be opened returns 0, not the -1 of a silent modem, and
            ' ErrorMessage holds the exception text.
            Return 0
        End Try

        'Clear the read buffer, if desired
        Try
            ReceiveData = ComPort.ReadExisting()
        Catch
        End Try

        boolValidResponse = True

        'Communicate with modem to test if it is present.
        RetryCount = 0
        SetStatus("Checking modem ready...")
        ' Recovery below runs only after three silent AT attempts of up to 2 s each. Any reply at
        ' all, OK or not, ends this loop with RetryCount below 3.
        Do While RetryCount < 3          'Check up to three times for AT response data
            Response = ATCommandSend_Force("AT", 2, 1)
            If Response <> "" Then
                If InStr(1, Response, "OK", vbBinaryCompare) > 0 Then
                    Exit Do
                Else
                    Response = ATCommandSend_Force("ATV1", 2, 1)
                    If InStr(1, Response, "OK", vbBinaryCompare) = 0 Then
                        Exit Do
                    End If
                End If
            End If
            If InStr(1, Response, "OK", vbBinaryCompare) > 0 Then Exit Do
            RetryCount += 1
        Loop
        If RetryCount = 3 Then          'Modem did not respond to 'AT' commands
            'Port test mode was not selected, go into
            'get back to non-Command mode. If modem responds, then either it was
            'was in command mode, or possibly also in connected-to-something mode.
            '1. Disconnect if connected
            '2. Exit command-mode if it recognizes the +++ commands
            '3. Try +++ a second time??
            '4. Try sending ATH
            RetryCount = 0
            SetStatus("Attempting modem recovery (stage 1 of 2)...")
            Response = ""
            Do While RetryCount < 3
                ComPort.Write("+++")
                Thread.Sleep(500)
                Response = ATReadResponse(2, 1)
                If Response.Length > 0 Then Exit Do
                RetryCount += 1
            Loop
            ' Looks for a numeric result code, which the modem sends instead of words while V0 is
            ' in effect. ATV1 is then sent to restore verbose replies.
            If Response.IndexOf("0") > -1 Or Response.IndexOf("1") > -1 Then
                'Try sending an AT; If error, then disconnect modem
                RetryCount = 0
                Do While RetryCount < 3
                    Response = ATCommandSend_Force("ATV1", 2, 1)
                    If InStr(1, Response, "OK", vbBinaryCompare) > 0 Then Exit Do
                    RetryCount += 1
                Loop
            End If
            ' RetryCount here comes from whichever loop ran last. If +++ drew no reply at all it
            ' is 3 and Open fails. Any reply to +++, plus an OK to ATV1 when that was tried, moves
            ' on to ATH0.
            If RetryCount < 3 Then
                'Therefore, the modem is back in command mode now.
                'Let's try to send an 'ATH0' command to end the call
                RetryCount = 0
                SetStatus("Attempting modem recovery (stage 2 of 2)...")
                Do While RetryCount < 3
                    Response = ATCommandSend_Force("ATH0", 2, 1)
                    If InStr(1, Response, "OK", vbBinaryCompare) > 0 Then Exit Do
                    RetryCount += 1
                Loop
            ElseIf RetryCount = 3 Then
                'Nope; No connection. Therefore, return indicating that port is not initialized
                ErrorMessage = "" &
                        "No response from local modem"
                DebugOut("Response not received from modem", "")
                ' Skips configuration, so retVal stays -1.
                boolValidResponse = False
            End If
        End If

        'Move modem to stored configuration
        If boolValidResponse Then

            'Modem did respond to AT commands
            RetryCount = 0

            Do While RetryCount < MaxOpenAttempts

                If modGlobal.boolConnectionCancelled Then Exit Do
                ErrorMessage = ""

                If RetryCount = 0 Then
                    SetStatus("Configuring modem...")
                Else
                    SetStatus("Configuring modem (attempt " & (RetryCount + 1).ToString() & " of " & MaxOpenAttempts.ToString() & ")...")
                End If
                'NOTE:  Verbose Mode must be enabled (ATV1) so that AT+CSQ command
                'will work correctly
                Response = ATCommandSend_Force("ATE0V1", 10, 1)
                ' Exact match, which relies on echo being off and on the single CR-LF pair trimmed
                ' by ATReadResponse.
                If Response = "OK" Then
                    SetStatus("Running OK...")
                    If ATConfigString.Length > 0 Then
                        Response = ATCommandSend_Force(ATConfigString, 10, 1)
                        If Response <> "OK" Then
                            If Response = "" Then
                                ErrorMessage = "Modem did not respond to AT-String: " & ATConfigString
                            Else
                                ErrorMessage = "Error processing AT-String: " & ATConfigString
                            End If
                        End If
                    End If


                Else
                    ErrorMessage = "" &
                            "No response from local modem"
                    DebugOut("Response not received from modem", "")
                End If

                If ErrorMessage.Length = 0 Then
                    IsRunning = True
                    ErrorMessage = ""
                    retVal = 1
                    Exit Do
                Else
                    If Not modGlobal.boolConnectionCancelled Then
                        ' 1 s pause between configuration attempts, skipped once the connection is
                        ' cancelled.
                        Thread.Sleep(1000)
                    End If
                End If
                RetryCount += 1
            Loop
        End If
        Return retVal

    End Function
    ''' <summary>
    ''' Returns 1 once connected and -20 otherwise, with the reason in ErrorMessage.
    ''' </summary>
    Public Function Dial(ByVal PhoneNumber As String) As Integer
        'Dials the specified phone number, connects, and returns
        'Returns: 1 = Success
        '       -20 = Error

        Dim ReceiveData As String = ""
        Dim TryCount As Integer = 0
        Dim boolDialError As Boolean
        Dim WaitConnect As Boolean
        Dim Regex_AmbiguousMessageCarrier As New Regex("\bCARRIER\s+\d+\b", RegexOptions.IgnoreCase)
        Dim Regex_AmbiguousMessageProtocol As New Regex("\bPROTOCOL:\s*NONE\b", RegexOptions.IgnoreCase)
        Dim Regex_Connect As New Regex("\bCONNECT\s*(\d+)?\b", RegexOptions.IgnoreCase)
        Dim _startwaitconnect As Long
        Dim maxwaitfirstmsg As Single = 10
        Dim _elapsedwait As Single

        'Clear boolDialCancelled, in case retained from prior dial attempt.
        boolDialCancelled = False

        Do
            boolDialError = False
            boolDialCancelled = False

            ' Each attempt starts from a fresh Open, which first calls Close and so hangs up any
            ' earlier session.
            Open(1)
            SetStatus("Dialing number (attempt " & CStr(TryCount + 1) &
                " of " & CStr(MAX_MODEM_TRIES) & "): " & PhoneNumber & " ... ")

            Dim boolWasVerbose As Boolean = True
            ' Dialing is set before ATD so that a Close during the long wait knows to send ATH0
            ' and to set boolDialCancelled.
            ModemMode = MODEMMODES.Dialing

            EnableAnimation = True
            ' This send is not forced. If Open failed, IsRunning is False, nothing goes out and an
            ' empty reply comes back. Dialing then ends without a retry.
            ReceiveData = ATCommandSend("ATD" & PhoneNumber, TIMEOUT_AT_DIAL, 1)
            EnableAnimation = False

            WaitConnect = False
            _startwaitconnect = 0
            Do

                If WaitConnect Then
                    If TimeoutExpired(_startwaitconnect, maxwaitfirstmsg, _elapsedwait) Then
                        ErrorMessage = String.Format("Timeout waiting for CONNECT response ({0} seconds)", maxwaitfirstmsg)
                        boolDialError = True
                    Else
                        ReceiveData = ATReadResponse(TIMEOUT_AT_COMMAND, 1)
                    End If
                End If
                If ErrorMessage = "" Then
                    ' Only in Manual mode is the user asked. A Yes sets boolDialError and causes a
                    ' retry. A No, or automatic operation, ends dialing after this attempt.
                    If ReceiveData = "ERROR" Then
                        If ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual _
                                AndAlso MsgBox("Could not connect to the device over modem line." & vbCrLf & vbCrLf & StatusMessage & vbCrLf & vbCrLf &
                                         "Modem Response: " & ReceiveData.Replace(vbCr, " ").Replace(vbLf, " ") & vbCrLf & vbCrLf & "Would you like to try dialing once again?",
                                   MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes _
                                Then _
                            boolDialError = True
                    Else
                        If ReceiveData.Length > 0 Then
                            SetStatus("Connecting to " & PhoneNumber & " ...")
                            ' CONNECT is tested first. The CARRIER pattern needs digits after the
                            ' word, as in "CARRIER 28800", so "NO CARRIER" never counts as a
                            ' carrier report. "CONNECT" and "CONNECT 9600" both match
                            ' Regex_Connect.
                            If Regex_Connect.IsMatch(ReceiveData) Then
                                SetStatus("Modem connection established")
                                ModemMode = MODEMMODES.Connected
                                ErrorMessage = ""
                                Exit Do
                            ElseIf Regex_AmbiguousMessageCarrier.IsMatch(ReceiveData) Or
                                Regex_AmbiguousMessageProtocol.IsMatch(ReceiveData) Then
                                SetStatus("Modem connecting...")
                                ErrorMessage = ""
                                ' A carrier or protocol report only precedes CONNECT. The inner
                                ' loop keeps reading for up to maxwaitfirstmsg seconds.
                                WaitConnect = True
                            ElseIf InStr(ReceiveData, "NO CARRIER") <> 0 Then
                                ErrorMessage = "No carrier"
                                boolDialError = True
                            ElseIf InStr(ReceiveData, "NO ANSWER") <> 0 Then
                                ErrorMessage = "No answer"
                                boolDialError = True
                            ElseIf InStr(ReceiveData, "DELAYED") <> 0 Then
                                ErrorMessage = "Local modem is tar-pitted; in DELAYED mode"
                                boolDialError = True
                            ElseIf InStr(ReceiveData, "BUSY") <> 0 Then
                                ErrorMessage = "Line is busy"
                                boolDialError = True
                            Else
                                ' Other modem feedback
                                If InStr(ReceiveData.ToUpper, "ATD") = 0 Then
                                    ' Close resets the mode to Standby, so the second Close after
                                    ' the inner loop returns at once.
                                    Close()
                                    ErrorMessage = "MODEM ERROR: " & ReceiveData.Replace(vbCr, " ").Replace(vbLf, "")
                                    boolDialError = True
                                End If
                            End If
                            If boolDialError Then SetStatus(ErrorMessage)
                        Else
                            'ATReadResponse timed out
                            If Not boolDialCancelled Then
                                AppMsgBox("Could not obtain response from modem.", MsgBoxStyle.Critical, "")
                            End If
                        End If
                    End If
                End If
            Loop While WaitConnect And Not boolDialError
            'Following only executes when WaitConnect = FALSE or a dial error is set
            If Not (ModemMode = MODEMMODES.Connected) Then
                Close()

                If boolDialError Then
                    ' TryCount runs 0, 1, 2, so a failed call is attempted at most three times
                    ' with 2 s between attempts.
                    If TryCount >= 2 Then
                        Exit Do
                    End If
                    TryCount += 1
                    Thread.Sleep(2000)      'Wait after failed call.
                End If
            End If
        Loop While boolDialError And Not (ModemMode = MODEMMODES.Connected)

        If ModemMode <> MODEMMODES.Connected Then ModemMode = MODEMMODES.Standby

        If ModemMode = MODEMMODES.Connected Then
            Return 1
        Else
            Return -20
        End If

    End Function
    Private Function ATCommandSend_Force(ByVal atCommand As String,
            Optional ByVal TimeoutFirstResponse As Single = 10,
            Optional ByVal TimeoutNoMoreResponse As Single = 1,
            Optional ByVal TerminatingString As String = vbCrLf) As String
        ' Lets commands go out before IsRunning is set, as Open needs while it tests and
        ' configures the modem.
        ForceATCommands = True
        ATCommandSend_Force = ATCommandSend(atCommand, TimeoutFirstResponse, TimeoutNoMoreResponse, TerminatingString)
        ForceATCommands = False
    End Function
    Private Function ATCommandSend(ByVal atCommand As String,
        Optional ByVal TimeoutFirstResponse As Single = 10,
        Optional ByVal TimeoutNoMoreResponse As Single = 1,
        Optional ByVal TerminatingString As String = vbCrLf) As String
        'Sends the AT command specified, and returns the response and trims the provided terminating string from the end (if specified)
        ' Parameters:
        ' - TimeoutFirstResponse = Maximum time to wait for beginning of response
        ' - TimeoutNoMoreResponse = When response begins, the time to wait to conclude response is over
        ' - TerminatingString = CR-LF is assumed as the standard for AT commands.

        Dim boolSendError As Boolean = False
        IsCommandActive = True
        ATCommandSend = ""

        'Send the command if port is open and modem object is not a normal running modem object
        If IsRunning Or ForceATCommands Then
            DebugOut("ATOUT:", atCommand)
            ' Empties the class buffer so that earlier unsolicited text is not taken as part of
            ' this reply.
            ReadExisting()          'Clear existing receive buffer before AT command is initiated
            ' An empty command sends nothing but still waits for a reply.
            If Not atCommand = "" Then
                CurrentCommand = atCommand
                Try
                    ' AT command lines end with CR alone; replies end with CR-LF, which is the
                    ' default TerminatingString.
                    ComPort.Write(atCommand & vbCr)
                Catch ex As Exception
                    boolSendError = True
                End Try
            End If

            If Not boolSendError Then
                ATCommandSend = ATReadResponse(TimeoutFirstResponse, TimeoutNoMoreResponse,
                    TerminatingString, TerminatingString)
                'NOTE:  We assume here that both TerminatingString and Trim String are the same
            End If
        End If
        LastCommand = CurrentCommand
        CurrentCommand = ""
        IsCommandActive = False

    End Function
    Public Function Write(ByRef Data As String, Optional ByVal IsFromThread As Boolean = True) As Integer
        'Writes the data
        '1 on success
        '-1 in case of failure

        'Sends data to the modem via the Comm Port object

        Write = -1                'Assume error until verified otherwise
        If Not Data Is Nothing Then
            ' Data goes out only while connected. An empty string, or any call in Standby or
            ' Dialing, returns -1.
            If Not Data = "" And IsConnected Then
                Try
                    ComPort.Write(Data)
                    Write = 1
                Catch ex As Exception
                End Try
            End If
        End If

    End Function
    Public Function Write(ByRef Bytes() As Byte, ByVal Offset As Integer,
            ByVal Count As Integer) As Integer
        'Writes the data in the specified byte array
        '1 on success
        '-1 in case of failure
        If Bytes Is Nothing Then Return -1
        If Bytes.Length = 0 Then Return -1
        If Not IsConnected Then Return -1

        Try
            ComPort.Write(Bytes, Offset, Count)
        Catch
            Return -1
        End Try

        Return 1        'Success

    End Function
    ''' <summary>
    ''' Counts characters held in ReceiveBuffer, not bytes pending in the serial driver.
    ''' </summary>
    Public Function BytesToRead() As Integer
        'Returns the number of bytes waiting to be read
        If ReceiveBuffer Is Nothing Then
            Return 0
        Else
            Return ReceiveBuffer.Length
        End If
    End Function
    Public Function ReadExisting() As String
        'Iterates the contents of the receive buffer and returns them as text
        Dim OK As Boolean = True

        'Assume read buffer is empty; We will populate if not
        ReadExisting = ""

        'Test to make sure the receive buffer is populated
        'If it is, then return the contents, and then
        'reset it to signal that it has been cleared.
        SyncLock ReceiveLock
            If Not ReceiveBuffer Is Nothing Then
                ' Each piece of received text is returned once, because taking it empties the buffer.
                ReadExisting = ReceiveBuffer
                ReceiveBuffer = ""
            End If
        End SyncLock

    End Function

    '**Internal procedures
    Public Function ATReadResponse(Optional ByVal TimeoutFirstData As Single = 10,
            Optional ByVal TimeoutNoMoreData As Single = 1,
            Optional ByVal TerminatingString As String = vbCrLf,
            Optional ByVal TrimString As String = vbCrLf) As String
        'Returns the response to a previously-invoked ATCommand
        'Returns "" if no response is available
        Dim CandidateString As String = ""
        Dim ixLoopCount As Integer
        Dim ReceivedData As String
        Dim ixStartTrim As Integer = 0
        Dim ixTrimLength As Integer
        Dim FinalLength As Integer
        Dim boolFirstDataReceived As Boolean = True
        Dim proceedWF As Single = 0
        Dim lastTicks As Long = 0
        Dim firstDataTimeout As Single = TimeoutFirstData
        Dim CurrentTicks As Long = 0
        Dim ixAnimationFrame As Integer = 0

        BreakCandidateChar = vbTab

        ' This loop drains the class's own ReadExisting, which empties ReceiveBuffer as filled by
        ' ComPort_DataReceived on the serial port's thread. It also stops as soon as ComPort
        ' becomes Nothing, which is what happens when Close runs while DoEvents below is pumping
        ' the UI.
        Do While Not ComPort Is Nothing And Not TimeoutExpired(lastTicks, firstDataTimeout, proceedWF)
            Thread.Sleep(10)

            ReceivedData = ReadExisting()
            If Not ReceivedData = "" Then
                ' The terminator test below looks only at the end of the latest chunk. A CR-LF
                ' split across two reads does not end the loop, and the read then ends only when
                ' the no-more-data timeout runs out.
                CandidateString += ReceivedData
                'Test to see if the terminating string is contained within the data captured.
                'If so, when it is, exit function
                'If it (still) can't be matched to the terminating string, then check to see if final data is ready
                If TerminatingString.Length > 0 AndAlso Microsoft.VisualBasic.Right(ReceivedData, TerminatingString.Length) = TerminatingString Then
                    'Final response received.
                    Exit Do
                End If

                'Something was read from the buffer
                'Initialize loop counter
                lastTicks = 0
                If boolFirstDataReceived Then
                    'First data received
                    'Now set second timeout value that will be used for all
                    'subsequent loop iterations.  Once the loop endtime is reached
                    'the function ends
                    firstDataTimeout = TimeoutNoMoreData
                    boolFirstDataReceived = False
                End If
            Else
                'No data was retrieved from the read buffer
                ixLoopCount += 1
            End If
            If EnableAnimation Then
                ' Frames follow a fixed schedule from the first frame. After a stall, one late
                ' frame is shown per 10 ms pass until the schedule catches up.
                If Now.Ticks > CurrentTicks Then
                    If CurrentTicks = 0 Then CurrentTicks = Now.Ticks
                    StatusWait = DialAnimationFrames(ixAnimationFrame)
                    ixAnimationFrame += 1
                    If ixAnimationFrame >= DialAnimationFrames.Length Then ixAnimationFrame = IndexFrameCycle
                    CurrentTicks += IntervalAnimationTicks
                    DisplayStatus("")
                End If
            End If
            ' UI events, including a call to Close, can run here in the middle of a read. Close
            ' sets ComPort to Nothing, which ends the loop on its next test.
            Application.DoEvents()
        Loop
        ' GetStatus appends StatusWait, so the frame must be cleared once the wait ends.
        StatusWait = ""

        'Discard the terminating string, if desired
        If Not TrimString = "" Then
            'Test to see if the entire response is meant to be omitted
            If CandidateString = TrimString Then
                ' A reply that is nothing but the terminator counts as no reply.
                CandidateString = ""
            Else
                ' Only one leading and one trailing TrimString are removed. Example: CR LF "OK" CR
                ' LF is 6 chars, so ixStartTrim = 2, FinalLength = 2, ixTrimLength = 2, giving
                ' "OK". "OK" CR LF gives start 0 and length 2. An empty read gives "". Exact tests
                ' such as Response = "OK" in Open depend on this.
                FinalLength = TrimString.Length
                If Microsoft.VisualBasic.Left(CandidateString, FinalLength) = TrimString Then
                    ixStartTrim = FinalLength
                End If
                'Test back on the final length
                If Not (Microsoft.VisualBasic.Right(CandidateString, FinalLength) = TrimString) Then FinalLength = 0
                ixTrimLength = CandidateString.Length - ixStartTrim - FinalLength
                CandidateString = CandidateString.Substring(ixStartTrim, ixTrimLength)
            End If
        End If

        BreakCandidateChar = "|"
        Return CandidateString
    End Function
    Public Function IsClientConnected() As Boolean
        'Returns True when a client is connected
        'Returns False when a client is not connected or we are not acting as the master
        Return IsConnected
    End Function
    Private Sub SetStatus(ByVal statusMsg As String)
        ' Nothing becomes "", so GetStatus never has to handle a null.
        If statusMsg Is Nothing Then statusMsg = ""
        StatusMessage = statusMsg
        DebugOut("Status", statusMsg)
    End Sub
    Public Function GetStatus() As String
        Return (StatusMessage & StatusWait)
    End Function

    '================================================
    '
    '--Debugging output (can be turned off globally
    '--by setting 'DEBUG' to false
    '--(Also used as a model for future projects)
    '================================================
    Private Sub DebugOut(ByVal header As String, Optional ByVal msg As String = "")
        On Error Resume Next
        If header Is Nothing Then header = ""
#If DEBUG Then
        Debug.WriteLine("CModem" & vbTab & vbTab & header & vbTab &
        msg.Replace(vbCr, " ").Replace(vbLf, " "))
#End If
    End Sub
    '=======================
    '
    '--Modem's Events
    '-----------------------
    '
    '------------------------------------------
    '
    '--Event to process received modem data
    '------------------------------------------
    '
    Private Sub ComPort_DataReceived(sender As Object, e As SerialDataReceivedEventArgs) Handles ComPort.DataReceived
        Static LastTimeReceived As Long
        Dim CurrentTime As Long
        Dim sReceive As String
        Dim timespan As String

        timespan = ""

        Try
            CurrentTime = Now.Ticks
            If LastTimeReceived > 0 Then
                ' Ticks are 100 ns, so 2,500,000 ticks between events is reported as 250 msec.
                timespan = ". Time since last receive " & Format((CurrentTime - LastTimeReceived) / 10000000.0 * 1000, "0") & " msec."
            End If
            LastTimeReceived = CurrentTime

            'Allow code to complete before accepting more to help prevent miscodes
            sReceive = ComPort.ReadExisting()
            SyncLock ReceiveLock
                ReceiveBuffer &= sReceive
            End SyncLock
            DebugOut("AT IN: [", sReceive.Replace(vbCr, "").Replace(vbLf, "") & "]" & timespan)

        Catch
        End Try

        If IsConnected Then

            If ReceiveBuffer Is Nothing Then Return
            If ReceiveBuffer.Length = 0 Then Return

            ' IndexOf > 0 needs at least one character before the text, such as the CR-LF ahead of
            ' a verbose result. Close then runs on the serial port's event thread.
            If ReceiveBuffer.IndexOf("NO CARRIER") > 0 Then
                Close()
                Return
            End If
            If ReceiveBuffer.IndexOf("AT+CSQ") > 0 Then
                Return
            End If
        End If
    End Sub

    Private Sub ComPort_Disposed(sender As Object, e As EventArgs) Handles ComPort.Disposed
        DebugOut("Disposed", "")

        ' Marking the port disposed makes the next Close do its full cleanup instead of returning
        ' early.
        ModemMode = MODEMMODES.Standby
        IsRunning = False
        IsDisposed = True
    End Sub

    Private Sub ComPort_ErrorReceived(sender As Object, e As SerialErrorReceivedEventArgs) Handles ComPort.ErrorReceived
        'Set module var to signify error reception
        DebugOut("ErrorReceived", "")

    End Sub

    '-------------------------------
    '
    '--Comport's events
    '-------------------------------
    '
    '------------------------------------------------
    '
    '--Port's event to recognize pins on serial port
    '-------------------------------------------------
    '
    Private Sub ComPort_PinChanged(sender As Object, e As SerialPinChangedEventArgs) Handles ComPort.PinChanged
        DebugOut("PinChanged", "")

    End Sub

    Public ReadOnly Property IsConnected As Boolean
        Get
            ' Connected status comes only from ModemMode, so Close and the Dial results are what
            ' change it.
            Return (ModemMode = MODEMMODES.Connected)
        End Get
    End Property
End Class
