' Gives the application one link to a device over a serial port, a ZigBee interface, a dial-up
' modem or a TCP socket. Open picks the transport and Close releases it, and every read and write
' method switches on CurrentChannel. Send, SendBytes and SendCommand write; Receive, PeekEcho,
' ReceiveBytes and FlushReceiveBuffer poll in sleep loops bounded by first-response and
' no-response timeouts. PeekEcho keeps what it read in PeekedDataBuffer, and the next Receive puts
' that text in front of its own data, so a reply that arrives with a command echo is not lost. All
' traffic passes through LogCommReadWrite, which feeds the trimmed logs, byte counters and
' activity events, while AssertStart/AssertEnd calls bracket each operation and reset the running
' counters when the outermost one ends.
Imports System.Threading
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

Public Class CComStream

    ''' <summary>
    ''' Raised by LogCommReadWrite with the running received count and the new text. It is also
    ''' raised with the count and an empty string when the outermost read bracket ends.
    ''' </summary>
    Public Event ActivityRecv(ByVal BytesRecv As Integer, ByRef Data As String)
    Public Event ActivitySent(ByVal BytesSent As Integer, ByRef Data As String)
    ''' <summary>
    ''' The first argument holds all text gathered so far by the current Receive call, or the static
    ''' buffer of ReceiveBytes. The second argument holds only the fragment that just arrived.
    ''' </summary>
    Public Event DataReceived(ByRef Data As String, ByRef NewData As String)
    '[evo-1102] AO feature - refine removal of AO session from GasExplorer
    Public Event SessionEnded() ' fired when calc receives a session end marker
#Region " Constants "
    ''' <summary>
    ''' Receive uses these as the first-response wait when its caller passes zero or less. Its
    ''' waiting message formats them as seconds.
    ''' </summary>
    Public Const RS232_RECV_TIMEOUT As Single = 4.0
    Public Const ZIGBEE_RECV_TIMEOUT As Single = 1.2
    Public Const MODEM_RECV_TIMEOUT As Single = 10.0
    Public Const NETWORK_RECV_TIMEOUT As Single = 30.0
    '[/1102]

    Private Const CHAR_ESC As Byte = 27
    ''' <summary>
    ''' InitRS232 opens the port at this speed unless BaudRateRS232 was changed while the port was
    ''' closed.
    ''' </summary>
    Private Const RS232_DEFAULT_BAUDRATE As Integer = 38400

#End Region

#Region " Enumerations "

    ''' <summary>
    ''' UNKNOWN means no link. Open sets the chosen value. Close and every failure path in Open put
    ''' it back to UNKNOWN, so read and write calls then match no transport case.
    ''' </summary>
    Public Enum Channels
        UNKNOWN = 0
        RS232
        ZIGBEE
        MODEM
        NETWORK
    End Enum

#End Region

#Region " Class Vars & Types "

    ''' <summary>
    ''' The constructor creates this timer stopped. Only SetPollInterval starts it, and Close stops
    ''' it. Its Elapsed handler runs on a worker thread by default, so a poll can overlap foreground
    ''' reads.
    ''' </summary>
    Private WithEvents TimerPoll As New System.Timers.Timer

    Private SerialPortName As String
    Private ZigBeePortName As String
    Private ZigBeeSerialNo As String
    '----------------------------------------------------
    '----------------------------------------------------
    Private NetworkHost As String
    ''' <summary>
    ''' Kept as text and converted to a port number when the TcpClient is constructed.
    ''' </summary>
    Private NetworkPort As String
    Private NetworkSocket As TcpClient
    ''' <summary>
    ''' The stream of NetworkSocket. Every network read and write goes through it, and InitNetwork
    ''' replaces it on each connect.
    ''' </summary>
    Private NetworkPortStream As NetworkStream
    '----------------------------------------------------
    '----------------------------------------------------
    Private ModemDialNo As String
    Private ModemATConfigString As String
    Private ModemName As String
    '-----------------------------------------------
    '-----------------------------------------------

    Private ComPort As System.IO.Ports.SerialPort
    '[evo-043] change zigbee port to point to interface (in case it is zigbeev2)
    Private ZigPort As IZigBee
    Private Modem As CModem

    ''' <summary>
    ''' Selects the transport for every Send, Receive and status call. Set by Open, reset by Close.
    ''' </summary>
    Private CurrentChannel As Channels
    Private intBaudRate As Integer = RS232_DEFAULT_BAUDRATE
    ''' <summary>
    ''' Nesting depth of AssertStart/AssertEnd calls for reads. The running counters are reset only
    ''' when this returns to zero.
    ''' </summary>
    Private intCounterAssertRecvActivity As Integer = 0
    Private intCounterAssertSendActivity As Integer = 0
    ''' <summary>
    ''' Bytes counted inside the current outermost send or receive bracket. AssertEnd zeroes them
    ''' when the bracket closes.
    ''' </summary>
    Private intBytesSend As Integer = 0
    Private intBytesRecv As Integer = 0
    ''' <summary>
    ''' Totals that outlive the bracket, so BytesSent/BytesRecv can report the size of the last
    ''' operation after it has ended.
    ''' </summary>
    Private intAssertedBytesSent As Integer = 0
    Private intAssertedBytesReceived As Integer = 0
    ''' <summary>
    ''' Tick values that ReturnTransferRate uses to work out bytes per second. The start ticks are
    ''' zeroed when the bracket closes.
    ''' </summary>
    Private lngSendStartTick As Long = 0
    Private lngSendNowTick As Long = 0
    Private lngRecvStartTick As Long = 0
    Private lngRecvNowTick As Long = 0

    ''' <summary>
    ''' Pause before each byte on RS232, passed to QuickPause. At zero or below, the whole buffer is
    ''' written in one call.
    ''' </summary>
    Public DelayByteTransmitMilliseconds As Double = 0.5

    '[ev-0200][sf-0033] Display session activity
    Public ActivityCurrLine As String

    Private xDateFirst As DateTime
    Private HasDateFirst As Boolean

    '[evo-133] New Networking Port Behaviour
    Private PeekedDataBuffer As String = ""
    ''' <summary>
    ''' True only while PeekEcho is polling. Receive checks it at the end to decide whether to keep
    ''' or empty PeekedDataBuffer.
    ''' </summary>
    Private PeekData As Boolean = False

    ''' <summary>
    ''' If this is non-empty, Receive sends it once during its next poll pass and then empties it.
    ''' </summary>
    Public SendBytesToInterruptReceive As Byte() = {}

    ''' <summary>
    ''' Open sets this to True for RS232, ZigBee and modem links and to False for network links. It
    ''' decides whether SendCommand waits for the command echo.
    ''' </summary>
    Private DetectEchoedCommandStrings As Boolean = False

    ''' <summary>
    ''' Offset in LogReadBuffer where Receive starts looking for the session-end marker. It moves
    ''' past each marker found and shifts down when the buffer is trimmed.
    ''' </summary>
    Public StartIndexLogReadBuffer As Integer = 0 '[0400]
    ''' <summary>
    ''' The read and write logs keep only the newest MaxLogBufferLength characters.
    ''' </summary>
    Public LogReadBuffer As String = ""
    Public LogWriteBuffer As String = ""
    Public MaxLogBufferLength As Integer = 10000

    ''' <summary>
    ''' Set by failing opens and cleared by a successful Open.
    ''' </summary>
    Public ErrorMessage As String = ""

    ''' <summary>
    ''' Passed to the ZigBee port through setChannel before that port is opened.
    ''' </summary>
    Public zigchannel As Integer   '[ev-0105] Move to last since 0 is a valid selection

    '[aol-1415] Asset time for read/write comms to measure duration/data transfer rate
    Public TimeAssertEndRead As DateTime = Nothing
    ''' <summary>
    ''' These are set by AssertStart and AssertEnd, and the TimeRecent values by the read and write
    ''' paths. Callers can time an exchange from them.
    ''' </summary>
    Public TimeAssertEndWrite As DateTime = Nothing
    Public TimeAssertStartRead As DateTime = Nothing
    Public TimeAssertStartWrite As DateTime = Nothing


    Public TimeRecentRead As DateTime = Nothing
    Public TimeRecentWrite As DateTime = Nothing
    '[/1415]

#End Region

    ''' <summary>
    ''' Alignment codes for PeekEcho. Negative means the echo must start the received text, positive
    ''' means it must end it, and zero means it may appear anywhere.
    ''' </summary>
    Private Const ALIGNMENT_RIGHT = 1
    Private Const ALIGNMENT_LEFT = -1
    Private Const ALIGNMENT_NONE = 0

#Region " Methods "

    ''' <summary>
    ''' Stores the connection settings only. Nothing is opened until Open is called, so settings may
    ''' be given for every channel and one chosen later.
    ''' </summary>
    Public Sub New(Optional ByVal RS232_ComPort As String = "",
                   Optional ByVal ZigBee_ComPort As String = "",
                   Optional ByVal ZigBee_SerialNo As String = "",
                   Optional ByVal Modem_ComPort As String = "",
                   Optional ByVal Modem_Dialout_no As String = "",
                   Optional ByVal Modem_ATConfigString As String = "",
                   Optional ByVal zigch As Integer = 0,
                   Optional NetHost As String = "",
                   Optional NetPort As String = "")
        ' The timer stays stopped so that background polling begins only through SetPollInterval.
        Me.TimerPoll.Stop()
        Me.TimerPoll.Interval = 100
        Me.TimerPoll.AutoReset = True

        Me.SerialPortName = RS232_ComPort
        Me.ZigBeePortName = ZigBee_ComPort
        Me.ZigBeeSerialNo = ""
        Me.ModemName = Modem_ComPort
        Me.ModemDialNo = Modem_Dialout_no
        Me.ModemATConfigString = Modem_ATConfigString
        Me.NetworkHost = NetHost
        Me.NetworkPort = NetPort

        Me.intBytesSend = 0
        Me.intBytesRecv = 0
        Me.intAssertedBytesSent = 0
        Me.intAssertedBytesReceived = 0

        Me.ActivityCurrLine = ""
        Me.HasDateFirst = False

        Me.CurrentChannel = Channels.UNKNOWN

        Me.DetectEchoedCommandStrings = False
        Me.zigchannel = zigch

        '[aol-014]
        ReDim LogReadWrite(-1)

    End Sub

    ''' <summary>
    ''' Called only from Open after it has closed the link. The TcpClient constructor connects right
    ''' away and throws on failure, and Open turns that exception into a readable message.
    ''' </summary>
    Private Sub InitNetwork()
        If (Me.NetworkPort IsNot Nothing) Then Me.Close()

        Me.NetworkSocket = New TcpClient(Me.NetworkHost, Me.NetworkPort)
        Me.NetworkPortStream = Me.NetworkSocket.GetStream

        ' Peeked text belonged to the previous connection, so it is dropped.
        Me.PeekedDataBuffer = ""
        Me.PeekData = False
    End Sub

    ''' <summary>
    ''' Creates the serial port object but does not open it. Open calls ComPort.Open right after
    ''' this. A failure to construct the port is recorded in ErrorMessage.
    ''' </summary>
    Private Sub InitRS232()

        If (Me.ComPort IsNot Nothing) Then
            Me.Close()
        End If


        Try
            ' Frame settings are 8 data bits, no parity, one stop bit, at the current intBaudRate.
            Me.ComPort = New System.IO.Ports.SerialPort(Me.SerialPortName, Me.intBaudRate, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One)
            ComPort.Encoding = AscEncoding
            '[asf-0111] rugged meter RTS needs to be enabled
            Me.ComPort.RtsEnable = True

        Catch ex As Exception

            Me.ErrorMessage = "Could not open serial port: " & Me.SerialPortName & vbCrLf & vbCrLf & ex.Message
            '[aof-508] app friendly error messages
            Exit Sub
        End Try


        Me.PeekedDataBuffer = ""
        Me.PeekData = False
    End Sub

    ''' <summary>
    ''' Builds the ZigBee interface at 115200 baud. Exceptions are swallowed, and Open detects
    ''' failure by finding ZigPort still Nothing or by its Open result.
    ''' </summary>
    Private Sub InitZigbee()
        If (ZigPort Is Nothing = False) Then
            Me.Close()
        End If

        Try
            '[aof-0508] tuned to be more friendly errors
            ZigPort = New CZigBeeV2(ZigBeePortName, ZigBeeSerialNo, 115200)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Closes only an existing modem before creating a new one. Constructor exceptions are
    ''' swallowed, and Open detects failure through a Nothing Modem.
    ''' </summary>
    Private Sub InitModem()

        If (Modem Is Nothing = False) Then
            Me.Modem.Close()
            Me.Modem = Nothing  '[asf-1115]
        End If

        '[aof-0508] tuned to be more friendly errors
        Try
            Modem = New CModem(ModemName, ModemATConfigString)

        Catch ex As Exception

        End Try

    End Sub

    ' [asf-0030] Modified Connection Setup for VDS3000 V1.8 
    Public Function Open(ByVal Channel As Channels, Optional ByVal MaxOpenAttempts As Integer = 1) As Integer

        ' Returns 1 on success. Returns -1 after setting ErrorMessage and resetting CurrentChannel
        ' to UNKNOWN. MaxOpenAttempts is used only by the modem channel. Any earlier link is
        ' always closed first.
        Dim strAnyMsg As String = ""


        ' [asf-0138] Connection attempt failed + No connection failed messages
        'object telnet session request 
        Dim regFAIL1 As New Regex("^A connection attempt failed.+because connected host has failed to respond (?<ip>.+)$", RegexOptions.IgnoreCase)

        ' rc telnet session request 
        Dim regFAIL2 As New Regex("^No connection could be made.+actively refused it (?<ip>.+)$", RegexOptions.IgnoreCase)

        ' No such host is known.
        Dim regFAIL3 As New Regex("^No such host is known$", RegexOptions.IgnoreCase)
        Dim m As Match

        ' When the connect error is not recognised, the host is pinged at most twice, one second
        ' apart.
        Dim intNoOfPingAttempts As Integer = 2
        Dim blnFailureIdentified As Boolean = False

        ' Releases whatever transport was open and resets the byte counters, whichever channel is
        ' being opened.
        Me.Close()

        ' Set before the attempt so the Init routines run with the new channel. Each failure path
        ' below sets it back to UNKNOWN.
        Me.CurrentChannel = Channel
        Me.DetectEchoedCommandStrings = False

        Select Case Channel
            Case Channels.NETWORK

                Dim intCounter As Integer

                strAnyMsg = ""

                Try
                    ' Reset Watchdog
                    TicksWatchDogLastActivity = Now.Ticks
                    ' The watchdog tick is refreshed just above, because the TcpClient connect can
                    ' block for some time.
                    Me.InitNetwork()
                Catch ex As Exception

                    ' The exception text is tried against the three patterns in order. The first
                    ' match replaces it with a short message and skips the ping check. For
                    ' example, "No such host is known" becomes "Failed to resolve host [name]".
                    strAnyMsg = ex.Message

                    ' FAIL 1
                    m = regFAIL1.Match(strAnyMsg)
                    If m.Success Then
                        strAnyMsg = "Device ignored telnet session request [" & m.Groups("ip").Value & "]"
                        blnFailureIdentified = True
                        Exit Try
                    End If

                    ' FAIL 2
                    m = regFAIL2.Match(strAnyMsg)
                    If m.Success Then
                        strAnyMsg = "Device refused telnet session request [" & m.Groups("ip").Value & "]"
                        blnFailureIdentified = True
                        Exit Try
                    End If

                    ' FAIL 3
                    If regFAIL3.IsMatch(strAnyMsg) Then
                        strAnyMsg = "Failed to resolve host [" & Me.NetworkHost & "]"
                        blnFailureIdentified = True
                        Exit Try
                    End If


                End Try

                ' An unrecognised connect error, such as a timeout with different wording, is
                ' followed by a reachability check.
                If (strAnyMsg <> "") And Not blnFailureIdentified Then


                    ' A successful ping leaves the loop at once with intCounter at 1. Two pings
                    ' that return False end the loop with intCounter at 3. A ping that throws
                    ' replaces the message and leaves with the current counter value.
                    For intCounter = 1 To intNoOfPingAttempts
                        If intCounter > 1 Then Thread.Sleep(1000)

                        Try
                            If My.Computer.Network.Ping(Me.NetworkHost) = True Then
                                Exit For

                            End If
                        Catch ex As Exception
                            strAnyMsg = "Failed to ping [" & Me.NetworkHost & "]"

                            Exit For

                        End Try

                    Next


                    ' intCounter is at most 2 only when the loop left through Exit For, either a
                    ' successful ping or a ping exception. After two False pings it is 3, and the
                    ' message stays unprefixed.
                    If intCounter <= intNoOfPingAttempts Then
                        strAnyMsg = "Could ping but: " & strAnyMsg
                    End If

                End If

                ' Any message still present means the connect failed, whatever the ping result.
                If (strAnyMsg <> "") Then
                    Me.ErrorMessage = "Failed network connection." & vbCrLf & vbCrLf & strAnyMsg
                    Me.CurrentChannel = Channels.UNKNOWN
                    Return -1
                End If

                Me.DetectEchoedCommandStrings = False

            ' The port is opened here, because InitRS232 only constructs it. ReadExisting discards
            ' bytes already waiting, so the first reply is not mixed with stale input.
            Case Channels.RS232

                Try
                    Me.InitRS232()
                    Me.ComPort.Open()

                    Me.ComPort.ReadExisting()

                Catch ex As Exception
                    Me.ErrorMessage = "Failed to open serial port:" & vbCrLf & vbCrLf & ex.Message
                    Me.CurrentChannel = Channels.UNKNOWN
                    Return -1
                End Try

                ' Serial devices echo commands, so SendCommand will wait for the echo on this
                ' channel.
                Me.DetectEchoedCommandStrings = True

            Case Channels.ZIGBEE

                ' The channel number must be set before Open. An Open result below 1 counts as
                ' failure, as does a ZigPort left Nothing.
                Me.InitZigbee()
                If (Me.ZigPort IsNot Nothing) Then ZigPort.setChannel(Me.zigchannel)
                If (Me.ZigPort Is Nothing) OrElse (Me.ZigPort.Open < 1) Then
                    Me.ErrorMessage = "Failed to open ZigBee port" '[aof-0508] app friendly messages
                    Me.CurrentChannel = Channels.UNKNOWN
                    Me.DetectEchoedCommandStrings = False
                    Return -1
                End If

                Me.DetectEchoedCommandStrings = True

            Case Channels.MODEM

                ' The modem's own ErrorMessage is passed on when one exists; otherwise a generic
                ' text is used.
                Me.InitModem()
                If (Me.Modem Is Nothing) OrElse (Me.Modem.Open(MaxOpenAttempts) < 1) Then
                    If Me.Modem IsNot Nothing Then 'evo-1701
                        Me.ErrorMessage = Me.Modem.ErrorMessage
                    Else
                        Me.ErrorMessage = "Error communicating with modem"  ''[asf-1115] Evo-1701 exception
                    End If
                    Me.CurrentChannel = Channels.UNKNOWN
                    Return -1
                End If


                Dim strResponse As String

                ' With no dial number the modem is opened but not dialled, and Open still
                ' succeeds.
                If (Me.ModemDialNo.Length > 0) Then


                    If (Me.Modem Is Nothing = False) Then

                        If (Me.Modem.Dial(Me.ModemDialNo) < 1) Then
                            If (Me.Modem Is Nothing = False) Then
                                Me.ErrorMessage = Me.Modem.ErrorMessage
                            End If


                            Me.CurrentChannel = Channels.UNKNOWN
                            Return -1
                        End If

                        ' Whatever the modem has pending after dialling is read off, so it does
                        ' not appear in the first Receive.
                        strResponse = modem.ReadExisting

                    End If


                End If

                Me.DetectEchoedCommandStrings = True

            ' An UNKNOWN channel selects no transport yet still reaches the success return below.
            Case Else


        End Select

        ' Reached only on success, so the chosen channel is recorded and any old error text is
        ' cleared.
        Me.CurrentChannel = Channel

        Me.ErrorMessage = ""

        Return 1

    End Function

    ''' <summary>
    ''' Releases every transport object, not just the current one. Each close has its own Try, so
    ''' one failure does not stop the others; if a close throws, that field keeps its reference.
    ''' </summary>
    Public Sub Close()

        Me.TimerPoll.Stop()

        Me.CurrentChannel = Channels.UNKNOWN


        If Me.NetworkSocket IsNot Nothing Then
            Try
                Me.NetworkSocket.Close()
                Me.PeekData = False
                Me.PeekedDataBuffer = ""

                Me.NetworkSocket = Nothing
            Catch ex As Exception

            End Try



        End If

        If Me.ComPort IsNot Nothing Then
            Try
                Me.ComPort.Close()
                Me.PeekData = False
                Me.PeekedDataBuffer = ""

                Me.ComPort = Nothing
            Catch ex As Exception

            End Try

        End If

        If (Me.ZigPort Is Nothing = False) Then
            Try
                Me.ZigPort.Close()
                Me.ZigPort = Nothing
            Catch ex As Exception

            End Try
        End If

        If (Me.Modem Is Nothing = False) Then
            Try
                Me.Modem.Close()
                Me.Modem = Nothing
            Catch ex As Exception

            End Try
        End If

        ' Clearing these makes the next AssertStart treat its call as the start of a fresh
        ' operation.
        Me.intBytesRecv = 0
        Me.intBytesSend = 0
        Me.intAssertedBytesSent = 0
        Me.intAssertedBytesReceived = 0
        Me.HasDateFirst = False


    End Sub

    ''' <summary>
    ''' Returns 1 on success and -1 when a network or serial write throws. ZigBee and modem results
    ''' come straight from their Write calls. An empty string returns 1 without logging or activity
    ''' bracketing.
    ''' </summary>
    Public Function Send(ByRef Str As String) As Integer

        Dim intRetVal As Integer = 1
        Dim b() As Byte
        Dim intCounter As Integer

        Dim intLen As Integer = Len(Str)

        Me.HasDateFirst = False

        '[sf-0004][asf-0106] Don't log empty writes ----------------------------
        If intLen <= 0 Then Return 1
        '------------------------------------------------------------------------

        Call Me.AssertStartOfReadWriteActivity(False)

        Select Case Me.CurrentChannel
            Case Channels.NETWORK

                ' Network text is encoded with AscEncoding here. The serial port was given the
                ' same encoding in InitRS232.
                b = AscEncoding.GetBytes(Str)

                Try
                    Me.NetworkPortStream.Write(b, 0, b.Length)
                Catch ex As Exception
                    intRetVal = -1
                    Exit Try
                End Try

            Case Channels.RS232


                ' Paced mode writes one character at a time with a QuickPause before each. At the
                ' default 0.5, a 10-character command takes 10 writes and 10 pauses. The first
                ' failed write stops the loop.
                If (Me.DelayByteTransmitMilliseconds > 0.0) Then
                    For intCounter = 0 To intLen - 1

                        Try
                            QuickPause(Me.DelayByteTransmitMilliseconds)

                            ' Str(intCounter) is a Char and goes through the String overload of
                            ' Write.
                            Me.ComPort.Write(Str(intCounter))

                        Catch ex As Exception
                            intRetVal = -1
                            Exit For
                        End Try

                    Next
                Else
                    Try
                        Me.ComPort.Write(Str)

                    Catch ex As Exception
                        intRetVal = -1
                    End Try
                End If

            Case Channels.ZIGBEE

                If (Me.ZigPort Is Nothing = False) Then
                    ' The True argument is passed on to the ZigBee driver, and its return value
                    ' becomes the result of Send.
                    intRetVal = Me.ZigPort.Write(Str, True)
                End If

            Case Channels.MODEM

                If (Me.Modem Is Nothing = False) Then
                    ' After each modem write the thread sleeps for 50 ms.
                    intRetVal = Me.Modem.Write(Str, False)
                    System.Threading.Thread.Sleep(50)
                End If


        End Select

        ' Logging, the write timestamp and the end of the activity bracket happen whether or not
        ' the write succeeded.
        Me.LogCommReadWrite(False, Str)
        DebugComReadWrite(False, Str, "{", "}", -1)

        Me.TimeRecentWrite = Now

        Call Me.AssertEndOfReadWriteActivity(False)

        Return intRetVal

    End Function

    ''' <summary>
    ''' Writes the first Count bytes on the current channel and returns -1 when no channel is open.
    ''' The activity bracket opens and closes only for a non-empty array.
    ''' </summary>
    Public Function Send(ByRef bytes() As Byte, ByVal Count As Integer) As Integer

        Me.HasDateFirst = False


        Dim strData As String

        Dim intCounter As Integer
        Dim intRetVal As Integer = 1

        If bytes.Length > 0 Then
            Call Me.AssertStartOfReadWriteActivity(False)
        End If

        Select Case Me.CurrentChannel
            Case Channels.NETWORK

                Try
                    Me.NetworkPortStream.Write(bytes, 0, Count)
                Catch ex As Exception
                    intRetVal = -1
                End Try

            Case Channels.RS232

                If (Me.DelayByteTransmitMilliseconds > 0.0) Then

                    ' Paced RS232 output writes one byte per call with a QuickPause before each.
                    ' The first exception stops the loop with -1.
                    For intCounter = 0 To Count - 1
                        Try
                            QuickPause(Me.DelayByteTransmitMilliseconds)
                            Me.ComPort.Write(bytes, intCounter, 1)
                        Catch ex As Exception
                            intRetVal = -1
                            Exit For
                        End Try
                    Next
                Else
                    Try
                        Me.ComPort.Write(bytes, 0, Count)
                    Catch ex As Exception
                        intRetVal = -1
                    End Try
                End If

            Case Channels.ZIGBEE
                If (Me.ZigPort Is Nothing = False) Then
                    intRetVal = Me.ZigPort.Write(bytes, 0, Count)
                End If

            Case Channels.MODEM
                If (Me.Modem Is Nothing = False) Then
                    intRetVal = Me.Modem.Write(bytes, 0, Count)

                    ' The modem path sleeps 200 ms after a byte write, longer than the 50 ms used
                    ' for string writes.
                    System.Threading.Thread.Sleep(200)

                End If

            Case Else
                intRetVal = -1

        End Select

        ' The log text is decoded from the byte array with the same AscEncoding used for writes.
        strData = AscEncoding.GetString(bytes)
        Me.LogCommReadWrite(False, strData)
        DebugComReadWrite(False, strData, "{", "}", -1)


        If bytes.Length > 0 Then
            Me.TimeRecentWrite = Now
            Call Me.AssertEndOfReadWriteActivity(False)
        End If

        Return intRetVal

    End Function

    ''' <summary>
    ''' With echo detection on and not suppressed, the command is sent as ESC + Cmd + confirmation
    ''' char. It is then re-sent up to intRetries times until PeekEcho sees the echo. Returns 1 once
    ''' the echo is found and -1 otherwise. Without echo checking, Cmd + confirmation char is sent
    ''' once and the result of Send is returned.
    ''' </summary>
    Public Function SendCommand(ByRef Cmd As String, Optional ByVal SuppressCheckEcho As Boolean = False, Optional ByVal CommandConfirmationChar As String = vbCr, Optional ByVal TimeoutEchoCommandConfirmation As Single = 0.0) As Integer
        Dim intRetVal As Integer = 1

        Dim ReceivedEchoString As String = ""
        Dim strMessage As String = ""

        Dim intRetries As Integer = 5
        Dim intNoEcho As Integer = 1
        Dim intAttemptCount As Integer = 0
        Dim intBuffer As Integer = 0
        Dim intNotRespondingRetryCount As Integer = 0
        Dim intNotRespondingAttempts As Integer = 0

        '[asf-0004]
        If Me.CurrentChannel = Channels.NETWORK Then intRetries = 1
        '[/0004]

        Dim strDefaultTerminator As String = "\" & vbCrLf + ">"

        ' The status text is saved here and restored at the end, because retries overwrite it with
        ' "Retrying command" messages.
        Dim strStatus As String = gStatusMsg

        ' A zero confirmation timeout is replaced with MinimumTimeout before being passed to
        ' PeekEcho.
        If TimeoutEchoCommandConfirmation = 0.0 Then
            TimeoutEchoCommandConfirmation = MinimumTimeout
        End If

        If IsFuncBusy = True Then
            DebugOut("Overload Sending:" & Cmd)
        End If

        DebugOut("CmdOut", Cmd.Replace(vbCr, " ").Replace(vbLf, " "))
        ' Starts as failure, so leaving the retry loop without seeing the echo returns -1.
        intRetVal = -1


        ' An abort that is already pending means nothing is sent at all.
        If CheckAbortConnectionRequested(Nothing) = True Then
            Return -1  'evo-1175
        End If


        If (Me.DetectEchoedCommandStrings = True) And (SuppressCheckEcho = False) Then

            ' Stops after intRetries attempts or as soon as IsRunning reports False. IsRunning
            ' also checks for an abort request.
            While (intAttemptCount < intRetries) And IsRunning()

                ' Retries show "Retrying command (1 of 4)..." and so on. From the third attempt
                ' on, LaunchNotResponding is called on every attempt.
                If (intAttemptCount > 0) Then


                    DisplayStatus("Retrying command (" & intAttemptCount & " of " & intRetries - 1 & ")...")

                    If intAttemptCount > 1 Then LaunchNotResponding()
                End If

                ' A failed Send ends the loop at once with -1 and no further retries.
                If (Me.Send(ChrW(CHAR_ESC) & Cmd & CommandConfirmationChar) = 1) Then

                    Dim blnNotRespondingNewData As Boolean = False

                    ' The expected echo is the prompt terminator followed by Cmd and the
                    ' confirmation char, searched anywhere in the data. The ESC byte sent in front
                    ' is not part of it.
                    If (Me.PeekEcho(strDefaultTerminator + Cmd & CommandConfirmationChar, ReceivedEchoString, ALIGNMENT_NONE, , TimeoutEchoCommandConfirmation) = True) Then

                        ' Trims PeekedDataBuffer so it starts at the echoed command. With buffer
                        ' "x\<CR><LF>>RD<CR>data", InStr gives 2 and Mid starts at 6, leaving
                        ' "RD<CR>data" for the next Receive.
                        Me.PeekedDataBuffer = Mid(Me.PeekedDataBuffer, InStr(Me.PeekedDataBuffer, strDefaultTerminator + Cmd & CommandConfirmationChar) + Len(strDefaultTerminator))

                        intRetVal = 1

                        Exit While

                    Else

                        ' A session-end marker in the partial echo sets the global abort flag. The
                        ' attempt is still counted.
                        If ReceivedEchoString.Contains("[session end]") Then

                            boolAbortConnection = True

                        Else

                            ' intNoEcho is 1, so every attempt that brought back no data calls
                            ' LaunchNotResponding and resets the counter. Any data at all resets
                            ' the counter instead.
                            If ReceivedEchoString = "" Then  'No New Data

                                intNotRespondingRetryCount = intNotRespondingRetryCount + 1

                                If (intNotRespondingRetryCount >= intNoEcho) Then

                                    LaunchNotResponding()

                                    intNotRespondingRetryCount = 0

                                End If
                            Else
                                ' Reset no response counter due to response
                                intNotRespondingRetryCount = 0
                            End If

                            blnNotRespondingNewData = True

                        End If

                    End If

                    intAttemptCount = intAttemptCount + 1

                Else

                    Exit While


                End If


            End While


        Else

            ' No ESC prefix is sent on this path, and no echo is awaited.
            intRetVal = Me.Send(Cmd + CommandConfirmationChar)

        End If

        ' Puts back the status line saved at the start.
        DisplayStatus(strStatus)

        Return intRetVal


    End Function


    ' [asf-0155] Updated Wait for Echo command string ( CALIBON ) from VDS3000     V1.8
    Private Function PeekEcho(ByVal SentText As String, Optional ByRef ReceivedData As String = "", Optional ByVal Alignment As Integer = ALIGNMENT_LEFT, Optional ByVal TimeoutFirstResponse As Single = 0.0, Optional ByVal TimeoutNoResponse As Single = 0.0) As Boolean

        ' Polls the current channel until SentText appears in the accumulated data under
        ' Alignment, the timeout runs out, or an abort is requested. Returns True if the text was
        ' found, or straight away when SentText is empty. All text read is logged and appended to
        ' PeekedDataBuffer for the next Receive.
        Dim blnFirstNewDataReceived As Boolean = True

        Dim strData As String

        Dim boolIllogicalData As Boolean = False
        Dim Found As Boolean = False

        ' Both timeouts pass through EnforceMinimumTimeout before the wait begins.
        EnforceMinimumTimeout(TimeoutFirstResponse)
        EnforceMinimumTimeout(TimeoutNoResponse)

        ' The wait starts with TimeoutFirstResponse and switches to TimeoutNoResponse once the
        ' first data arrives.
        Dim tmeoutActual As Single = TimeoutFirstResponse
        Dim tmeoutCurrent As Single = 0.0

        Dim lngStartTicks As Long = 0

        ' A Static local keeps its value across calls on this instance. It tags the debug output
        ' of each peek.
        Static intPeekCount As Integer = 0


        ReceivedData = ""


        If SentText.Length > 0 Then


            ' Tells Receive that peeking is in progress.
            PeekData = True ' Signal Peeking on receive

            If TimeoutFirstResponse < 0.0 Then
                TimeoutFirstResponse = 0.0
            End If

            Call Me.AssertStartOfReadWriteActivity(True)

            While (TimeoutExpired(lngStartTicks, tmeoutActual, tmeoutCurrent) = False) And (CheckAbortConnectionRequested(Nothing) = False)

                Thread.Sleep(20)

                Select Case Me.CurrentChannel
                    Case Channels.RS232
                        ' RS232 reads only when bytes are already waiting, so the 20 ms sleep sets
                        ' the poll rate.
                        If (Me.ComPort.BytesToRead > 0) Then
                            strData = Me.ComPort.ReadExisting()

                        Else
                            strData = ""
                        End If

                    Case Channels.NETWORK

                        ' A 257-element array, read at most 256 bytes at a time until the stream
                        ' reports nothing more available.
                        Dim bytes(256) As Byte

                        strData = ""

                        While Me.NetworkPortStream.DataAvailable

                            Dim intBytesRead As Integer = Me.NetworkPortStream.Read(bytes, 0, 256)
                            If intBytesRead > 0 Then
                                strData = strData + AscEncoding.GetString(bytes, 0, intBytesRead)
                            End If

                        End While

                    Case Channels.ZIGBEE

                        strData = ZigPort.ReadExisting()

                        If strData <> "" Then DebugOut("Zigbee Data:", strData)

                    Case Channels.MODEM

                        strData = Me.Modem.ReadExisting


                    Case Else
                        ' With no transport open the wait ends at once with a message box, and the
                        ' method returns False.
                        MsgBox("Channel not supported!", MsgBoxStyle.Critical, "PeekEcho")
                        Exit While

                End Select


                If strData.Length > 0 Then

                    ' Log ALL Incoming Data
                    LogCommReadWrite(True, strData)
                    DebugComReadWrite(True, strData, "{", "}", intPeekCount)


                    ReceivedData = ReceivedData + strData

                    ' In left-aligned mode, once the received text stops being a prefix of
                    ' SentText, matching is abandoned for the rest of the call. For SentText "ABC"
                    ' and received "AX", the flag is set, yet reading goes on until the timeout.
                    If Not boolIllogicalData Then
                        ' Matching is tried only when at least as many characters have arrived as
                        ' SentText holds. Shorter data can only be checked for the prefix case.
                        If Not ReceivedData.Length < SentText.Length Then

                            If Alignment < 0 Then
                                Found = ReceivedData.StartsWith(SentText)
                            ElseIf Alignment > 0 Then
                                Found = ReceivedData.EndsWith(SentText)
                            Else
                                Found = ReceivedData.Contains(SentText)

                            End If

                            If Found Then
                                '[0108]
                                Exit While
                            End If
                        Else

                            If (Alignment < 0) And (ReceivedData.Length < SentText.Length) Then


                                If Not SentText.StartsWith(ReceivedData) Then
                                    boolIllogicalData = True
                                End If

                            End If

                        End If

                    End If


                    ' lngStartTicks goes back to 0 on every arrival, the same start value the loop
                    ' began with.
                    lngStartTicks = 0

                    If blnFirstNewDataReceived = True Then
                        tmeoutActual = TimeoutNoResponse
                        blnFirstNewDataReceived = False
                    End If
                Else


                End If

            End While

            If tmeoutCurrent > tmeoutActual Then
                ' Not found
            End If

            '[0405]
            ' Cache Received Data for next PeekEcho
            PeekedDataBuffer += ReceivedData


            ' Peeking ends after the received text has been added to PeekedDataBuffer, so a
            ' Receive that follows sees it.
            PeekData = False


            intPeekCount = intPeekCount + 1

        Else
            ' Empty SentText counts as found without reading. The AssertEnd below is still
            ' reached, and its counter never drops below zero.
            Found = True

        End If

        Call Me.AssertEndOfReadWriteActivity(True)

        Return Found


    End Function

    ''' <summary>
    ''' Reads only what is available right now, without waiting. New text is appended as bytes to
    ''' the end of ReceiveBuffer, which grows, and the number of characters read is returned.
    ''' DataReceived carries the running text and the new fragment.
    ''' </summary>
    Public Function ReceiveBytes(ByRef ReceiveBuffer() As Byte) As Integer

        Dim bytRecv() As Byte
        Dim intBytesReceived As Integer

        Dim IntValue As Integer

        Dim ReceiveBufferSize As Integer = ReceiveBuffer.Length

        Dim strData As String = ""

        Dim intOldLen As Integer = 0

        ' A Static local persists across calls on this instance. It mirrors the caller's buffer as
        ' text so DataReceived can report all text so far.
        Static strBuffered As String = ""

        ' An empty array restarts the mirror. The poll timer passes a new empty array on each
        ' tick, so each tick's DataReceived carries only that tick's data.
        If ReceiveBuffer.Length = 0 Then

            strBuffered = ""

        Else

            ' When the caller's array no longer matches the mirror length, the mirror is rebuilt
            ' from the array contents.
            If ReceiveBuffer.Length <> strBuffered.Length Then
                strBuffered = New String(AscEncoding.GetChars(ReceiveBuffer))
            End If

        End If


        Select Case Me.CurrentChannel

            Case Channels.NETWORK
                Dim bytBuffer(256) As Byte

                strData = ""

                While Me.NetworkPortStream.DataAvailable
                    intBytesReceived = Me.NetworkPortStream.Read(bytBuffer, 0, 256)
                    strData = strData & AscEncoding.GetString(bytBuffer, 0, intBytesReceived)

                End While

            Case Channels.RS232

                strData = Me.ComPort.ReadExisting

            Case Channels.ZIGBEE

                strData = Me.ZigPort.ReadExisting

            Case Channels.MODEM

                strData = Me.Modem.ReadExisting

        End Select


        ' Extract data String or return 0 buffer if no data exists
        If strData.Length > 0 Then

            ' Reads here are logged and counted but not bracketed by AssertStart/AssertEnd.
            LogCommReadWrite(True, strData)

            strBuffered += strData

            RaiseEvent DataReceived(strBuffered, strData)

            bytRecv = AscEncoding.GetBytes(strData)

            ' Assign the existing size
            IntValue = ReceiveBuffer.Length

            ' Resize the array
            ReDim Preserve ReceiveBuffer(CInt(ReceiveBuffer.Length + bytRecv.Length - 1))

            ' Copy new data into the array
            Array.Copy(bytRecv, 0, ReceiveBuffer, IntValue, bytRecv.Length)

            ' TimeRecentRead changes only when data actually arrived.
            TimeRecentRead = Now

        End If

        ' Returns zero when nothing was waiting, which FlushReceiveBuffer uses to tell when the
        ' line has gone quiet.
        Return strData.Length

    End Function

    ''' <summary>
    ''' Writes the whole array and returns True once the write is attempted. The connectivity test
    ''' accepts any open transport object, and the write then goes by CurrentChannel. Write
    ''' exceptions are not caught here. An empty array returns False with no activity bracket.
    ''' </summary>
    Public Function SendBytes(ByRef Data() As Byte) As Boolean

        Dim boolRetVal As Boolean = False

        Dim IntCounter As Integer = 0

        If Data.Length > 0 Then

            Call Me.AssertStartOfReadWriteActivity(False)


            If (Me.ComPort IsNot Nothing AndAlso Me.ComPort.IsOpen) Or (Me.NetworkSocket IsNot Nothing AndAlso Me.NetworkSocket.Connected) Or (Me.Modem IsNot Nothing AndAlso Me.Modem.IsClientConnected) Or (Me.ZigPort IsNot Nothing AndAlso Me.ZigPort.IsClientConnected()) Then

                Select Case Me.CurrentChannel

                    Case Channels.NETWORK

                        Me.NetworkPortStream.Write(Data, 0, Data.Length)


                    Case Channels.RS232

                        ' Paced mode writes one byte at a time with a QuickPause before each, as
                        ' in Send.
                        If (Me.DelayByteTransmitMilliseconds > 0.0) Then
                            IntCounter = 0

                            While IntCounter < Data.Length
                                QuickPause(Me.DelayByteTransmitMilliseconds)

                                Me.ComPort.Write(Data, IntCounter, 1)
                                IntCounter = IntCounter + 1

                            End While

                        Else
                            Me.ComPort.Write(Data, 0, Data.Length)
                        End If

                    Case Channels.ZIGBEE

                        Me.ZigPort.Write(Data, 0, Data.Length)

                    Case Channels.MODEM

                        Me.Modem.Write(Data, 0, Data.Length)

                End Select

                ' Log Buffer
                LogCommReadWrite(False, AscEncoding.GetChars(Data))


                ' True means only that some link reported itself open and the write was issued.
                boolRetVal = True

            End If

            TimeRecentWrite = Now

            Call Me.AssertEndOfReadWriteActivity(False)

        End If

        Return boolRetVal

    End Function

    ''' <summary>
    ''' Recurses Depth times, then spins on Application.DoEvents until Caps Lock is on, blocking the
    ''' caller until then while the UI stays responsive.
    ''' </summary>
    Public Sub TestLockUpDepth(Optional ByVal Depth As Integer = 0)

        If Depth > 0 Then
            TestLockUpDepth(Depth - 1)
        Else
            While Not Control.IsKeyLocked(Keys.Capital)
                Application.DoEvents()
            End While
        End If

    End Sub

    ' [asf-0156]terminator match type   V1.8
    Public Function Receive(Optional ByVal FastRead As Boolean = False, Optional ByRef TerminatorString As String = vbCrLf & ">", Optional ByVal TimeoutFirstResponse As Single = 5.0, Optional ByVal TimeoutNoResponse As Single = 0.0, Optional ByVal SuppressWaitingForResponseMessage As Boolean = False) As String

        ' Polls the current channel and returns all text gathered. It stops on timeout or abort.
        ' With FastRead it stops as soon as a terminator appears; otherwise it stops on a quiet
        ' pass after a terminator is already in the data. TerminatorString may hold several
        ' alternatives separated by "|". Text left by PeekEcho is put in front of the first
        ' fragment.
        Dim strDataRaw As String = ""
        Dim strFragment As String = ""

        ' Seconds of waiting before the "Waiting for data" status text is shown.
        Dim singStartTimeout As Single = 3.0

        Dim arrTerminators() As String = {}
        Dim strTerm As String

        Dim lngStartTick As Long = 0

        Dim singTimeout As Single
        Dim singTimeoutPeriodPrintStatus As Single = 0.0

        Dim boolIllogicalData As Boolean = False

        Dim boolRead As Boolean = False


        Dim FirstPass As Boolean = False

        ' The loop sleeps 20 ms per pass; on ZigBee it does not sleep at all.
        Dim BufferCount As Integer = 20

        If (Me.CurrentChannel = Channels.ZIGBEE) Then BufferCount = 0


        ' "OK|ERR" becomes {"OK", "ERR"}, and the data needs to contain only one of them.
        arrTerminators = Split(TerminatorString, "|")

        ' Application.DoEvents inside the loop can run other handlers that call Receive again.
        ' This flag makes such a nested call return an empty string at once.
        If IsFuncBusy = False Then
            IsFuncBusy = True

            ActivityCurrLine = ""

            EnforceMinimumTimeout(TimeoutFirstResponse)
            EnforceMinimumTimeout(TimeoutNoResponse)

            singTimeout = 2.0

            ' 0 TimeoutFirstResponse Implies default timeout

            If TimeoutFirstResponse <= 0.0 Then
                ' A caller value of zero or less picks the default for the channel. The UNKNOWN
                ' channel gets -1, which leads to the message box below.
                Select Case Me.CurrentChannel
                    Case Channels.NETWORK
                        TimeoutFirstResponse = NETWORK_RECV_TIMEOUT

                    Case Channels.RS232
                        TimeoutFirstResponse = RS232_RECV_TIMEOUT

                    Case Channels.ZIGBEE
                        TimeoutFirstResponse = ZIGBEE_RECV_TIMEOUT

                    Case Channels.MODEM
                        TimeoutFirstResponse = MODEM_RECV_TIMEOUT

                    Case Else
                        TimeoutFirstResponse = -1.0

                End Select
            End If

            If (TimeoutFirstResponse > 0.0) Then

                Call Me.AssertStartOfReadWriteActivity(True)

                ' Starts as the first-response timeout and becomes TimeoutNoResponse after the
                ' first pass that brings no data.
                Dim singDynamicTimeout As Single = TimeoutFirstResponse  ' Dynamic Timeout based on length of time of polling procedure

                While ((TimeoutExpired(lngStartTick, singDynamicTimeout, singTimeoutPeriodPrintStatus) = False) And (CheckAbortConnectionRequested(Nothing) = False))

                    Thread.Sleep(BufferCount)  '[0400] Replacement for Application.DoEvents()

                    Select Case Me.CurrentChannel
                        Case Channels.NETWORK

                            ' A missing socket, stream or port ends the wait with whatever text
                            ' was gathered.
                            If (NetworkSocket Is Nothing = False) Then
                                If (NetworkPortStream Is Nothing = False) Then

                                    Dim bytes(256) As Byte

                                    strFragment = ""

                                    While Me.NetworkPortStream.DataAvailable
                                        Dim intBytesRead As Integer = Me.NetworkPortStream.Read(bytes, 0, 256)
                                        If intBytesRead > 0 Then
                                            strFragment = strFragment + AscEncoding.GetString(bytes, 0, intBytesRead)
                                        End If

                                    End While

                                Else
                                    Exit While

                                End If
                            Else
                                Exit While
                            End If

                        Case Channels.RS232


                            If ComPort IsNot Nothing Then

                                strFragment = ComPort.ReadExisting()

                            Else
                                Exit While
                            End If

                        Case Channels.ZIGBEE


                            If (ZigPort Is Nothing = False) Then

                                strFragment = ZigPort.ReadExisting()

                            Else
                                Exit While
                            End If

                        Case Channels.MODEM

                            If (Modem Is Nothing = False) Then
                                strFragment = Me.Modem.ReadExisting()
                            Else
                                Exit While
                            End If


                        Case Else
                            Exit While

                    End Select

                    ' Bytes queued by another caller are sent once, mid-wait, and the queue is
                    ' emptied so they are not sent again.
                    If (Me.SendBytesToInterruptReceive.Length > 0) Then

                        Me.SendBytes(Me.SendBytesToInterruptReceive)
                        ReDim Me.SendBytesToInterruptReceive(-1)

                    End If

                    If strFragment.Length > 0 Then
                        ' Only text freshly read from the transport is logged. Peeked text was
                        ' already logged by PeekEcho, so it is added after this point.
                        Me.LogCommReadWrite(True, strFragment)

                    End If

                    ' Happens on the first pass only, so peeked text is added exactly once, ahead
                    ' of anything new.
                    If boolRead = False Then ' Peeked Data Present?
                        strFragment = PeekedDataBuffer + strFragment
                        boolRead = True
                    End If

                    If (strFragment.Length > 0) Then

                        Me.TimeRecentRead = Now

                        strDataRaw = strDataRaw + strFragment

                        ' Listeners get the whole reply so far and the latest fragment.
                        RaiseEvent DataReceived(strDataRaw, strFragment)

                        ' Do the terminators exist in the data?
                        ' <esc><command><terminator>\<cr><lf><command_terminator>
                        If FastRead = True And arrTerminators.Length > 0 Then
                            ' FastRead returns as soon as any terminator appears, without waiting
                            ' for a quiet pass.
                            For Each strTerm In arrTerminators

                                If strDataRaw.Contains(strTerm) Then

                                    Exit While

                                End If
                            Next

                        End If

                        ' lngStartTick goes back to 0 on every arrival, the same start value the
                        ' loop begins with.
                        lngStartTick = 0

                        If ActivityCurrLine.Length > 0 Then
                            ActivityCurrLine = ""
                            DisplayStatus(gStatusMsg)
                        End If

                    Else

                        ' FastRead also gives up on a quiet pass once the duration TimeoutExpired
                        ' writes into singTimeoutPeriodPrintStatus passes 1.0.
                        If FastRead And singTimeoutPeriodPrintStatus > 1.0 Then
                            Exit While
                        End If

                        ' In normal mode the terminator check runs only on a pass with no new
                        ' data, so a finished reply returns after one quiet poll.
                        If arrTerminators.Length > 0 Then


                            For Each strTerm In arrTerminators


                                If strDataRaw.Contains(strTerm) Then
                                    Exit While
                                End If
                            Next


                        End If

                        ' Past singStartTimeout a status like "Waiting for data (4 of 30 sec)..."
                        ' is shown, unless the caller suppressed it.
                        If singTimeoutPeriodPrintStatus > singStartTimeout And SuppressWaitingForResponseMessage = False Then


                            ActivityCurrLine = "Waiting for data (" & Format(singTimeoutPeriodPrintStatus, "0") & " of " & Format(singDynamicTimeout, "0") & " sec)..."

                            DisplayStatus(gStatusMsg)


                        End If
                        ' The timeout switches only once, on the first quiet pass, and stays at
                        ' TimeoutNoResponse from then on.
                        If Not FirstPass Then
                            singDynamicTimeout = TimeoutNoResponse
                            FirstPass = True
                        End If
                    End If

                    Application.DoEvents()
                End While


            Else
                MsgBox("Timeout must be greater than zero!", MsgBoxStyle.Critical, "CComStream.Receive")
            End If

            ActivityCurrLine = ""
            DisplayStatus(gStatusMsg)

            ' Stateless Disconnect Handling
            Dim intSessionEndedMarkerPos As Integer = LogReadBuffer.IndexOf(vbCrLf & ">[session end]" & vbCrLf, StartIndexLogReadBuffer)
            ' The marker is searched from StartIndexLogReadBuffer and the index is moved past it,
            ' so each marker raises SessionEnded once. A marker at 100 moves the index to 118,
            ' because CR LF + ">[session end]" + CR LF is 18 characters.
            If intSessionEndedMarkerPos > -1 Then

                StartIndexLogReadBuffer = intSessionEndedMarkerPos + (vbCrLf & ">[session end]" & vbCrLf).Length

                RaiseEvent SessionEnded()
            End If

            ' Receive runs with PeekData False in the flow shown, so the peeked text it has just
            ' used is dropped here.
            If PeekData = True Then
                PeekedDataBuffer = strDataRaw
            Else
                PeekedDataBuffer = ""
            End If

            Call Me.AssertEndOfReadWriteActivity(True)
            IsFuncBusy = False

        End If

        Return strDataRaw

    End Function

    ''' <summary>
    ''' Returns 0 for no link and -1 if any call errors. The network case counts only 1 for "some
    ''' data available", not the byte count. Every case adds the peeked characters still held.
    ''' </summary>
    Public Function GetBytesToRead() As Integer

        On Error GoTo TRAPERROR


        Select Case Me.CurrentChannel
            Case Channels.NETWORK
                If Me.NetworkPortStream IsNot Nothing Then
                    Return CInt(IIf(Me.NetworkPortStream.DataAvailable, 1, 0)) + Me.PeekedDataBuffer.Length
                End If


            Case Channels.RS232
                If Me.ComPort IsNot Nothing Then
                    Return Me.ComPort.BytesToRead + Me.PeekedDataBuffer.Length
                End If


            Case Channels.ZIGBEE
                If Me.ZigPort IsNot Nothing Then
                    Return Me.ZigPort.BytesToRead() + Me.PeekedDataBuffer.Length
                End If


            Case Channels.MODEM
                ' The modem case pumps UI messages before asking the modem for its count.
                System.Windows.Forms.Application.DoEvents()
                If Me.Modem IsNot Nothing Then
                    Return Me.Modem.BytesToRead + Me.PeekedDataBuffer.Length
                End If


            Case Channels.UNKNOWN

                Return 0

        End Select

        Return 0

TRAPERROR:

        Return -1


    End Function

    ''' <summary>
    ''' Set and cleared by Receive around its loop to turn away re-entrant calls.
    ''' </summary>
    Private IsFuncBusy As Boolean = False

    ''' <summary>
    ''' When True, each logged chunk is also stored in LogReadWrite with a timestamp and direction.
    ''' The array grows by one element per chunk.
    ''' </summary>
    Public LogReadWrites As Boolean = False

    Structure StructLogReadWrite
        Dim TimeStamp As DateTime
        Dim Text As String
        Dim IsRead As Boolean
    End Structure

    Public LogReadWrite() As StructLogReadWrite


    ''' <summary>
    ''' Every read and write is routed through here. It updates the trimmed text logs, the running
    ''' and asserted byte counts, and the last-activity ticks, then raises the activity event.
    ''' </summary>
    Private Sub LogCommReadWrite(ByVal IsRead As Boolean, ByVal Data As String)
        Dim intIndex As Integer

        ' Maintain log within the maxlog buffer length

        If IsRead = True Then
            Me.LogReadBuffer += Data

            '[0400] - Calculate index offset so that display doesn't get reloaded

            If LogReadBuffer.Length > MaxLogBufferLength Then

                ' Trimming shifts the marker index by the number of characters cut. With a limit
                ' of 10000, a buffer of 10050 and an index of 5000, the index becomes 4950 and
                ' still points at the same text.
                StartIndexLogReadBuffer -= LogReadBuffer.Length - MaxLogBufferLength
                If StartIndexLogReadBuffer < 0 Then StartIndexLogReadBuffer = 0
                LogReadBuffer = Right(LogReadBuffer, MaxLogBufferLength)

            End If


            Me.intBytesRecv = Me.intBytesRecv + Data.Length


            Me.intAssertedBytesReceived = Me.intAssertedBytesReceived + Data.Length


            Me.lngRecvNowTick = Now.Ticks


            RaiseEvent ActivityRecv(Me.intBytesRecv, Data)


        Else

            Me.LogWriteBuffer += Data

            If LogWriteBuffer.Length > MaxLogBufferLength Then
                LogWriteBuffer = Right(LogWriteBuffer, MaxLogBufferLength)
            End If

            Me.lngSendNowTick = Now.Ticks

            Me.intBytesSend = Me.intBytesSend + Data.Length

            Me.intAssertedBytesSent += Data.Length


            RaiseEvent ActivitySent(Me.intBytesSend, Data)

        End If

        If Me.LogReadWrites Then

            ' ReDim Preserve to the old Length adds one slot at the end. The constructor empties
            ' the array so Length is defined on the first call.
            ReDim Preserve LogReadWrite(LogReadWrite.Length)

            With LogReadWrite(LogReadWrite.Length - 1)
                .Text = Data
                .TimeStamp = Now
                .IsRead = IsRead

            End With

        End If

    End Sub


    ''' <summary>
    ''' Writes one line per stored chunk as "yyyyMMdd HH:mm:ss,IN|OUT,text", with any further lines
    ''' prefixed by ",,". The filters choose reads, writes or both. Returns False if the file cannot
    ''' be written.
    ''' </summary>
    Public Function SaveReadWritesLog(ByVal Path As String, Optional ByVal IncludeReads As Boolean = True, Optional ByVal IncludeWrites As Boolean = True) As Boolean
        Dim intRead As Integer = 0
        Dim intSubLine As Integer

        Dim strAryOut() As String = {}

        Dim boolRetVal As Boolean = False

        Dim strLine As String

        Dim strAryDataLines() As String = {}

        For intRead = 0 To LogReadWrite.Length - 1

            With LogReadWrite(intRead)

                If (.IsRead = True And IncludeReads = True) Or (.IsRead = False And IncludeWrites = True) Then

                    'Refine display of Nonvisible bytes
                    .Text = _
                        .Text.Replace(vbCrLf, "{\r\n}").Replace(vbCr, "{\r}").Replace(vbLf, "{\n}").Replace(vbTab, "{\t}").Replace(ChrW(CHAR_ESC), "{ESC}").Replace(ChrW(6), "{ACK}").Replace(ChrW(1), "{SOH}").Replace(ChrW(5), "{ENQ}")


                    'Split long txt lines into multiple lines
                    strAryDataLines = Split(.Text, vbCrLf)
                    If strAryDataLines Is Nothing Then strAryDataLines = {.Text}

                    ' Control characters are escaped just above, so CR LF shows as "{\r\n}" and
                    ' ESC as "{ESC}" in the file.
                    strLine = Format(.TimeStamp, "yyyyMMdd HH:mm:ss") & "," & IIf(.IsRead = True, "IN", "OUT") & "," & strAryDataLines(0)

                    AppendText(strAryOut, strLine, True)

                    For intSubLine = 1 To UBound(strAryDataLines)

                        strLine = ",," & strAryDataLines(intSubLine)
                        AppendText(strAryOut, strLine, True)

                    Next

                End If


            End With

        Next

        Try
            IO.File.WriteAllLines(Path, strAryOut, AscEncoding)
            boolRetVal = True
        Catch ex As Exception

        End Try


        Return boolRetVal


    End Function


    ''' <summary>
    ''' The default of -1 means "describe the current channel". Values outside the enum give
    ''' "Unknown".
    ''' </summary>
    Public Function DescriptionConnectionType(Optional ByVal Channel As Channels = -1) As String

        Dim outMessage As String = "Unknown"

        If Channel < 0 Then Channel = Me.CurrentChannel

        Select Case Channel
            Case Channels.NETWORK
                outMessage = "Network"
            Case Channels.RS232
                outMessage = "Serial"
            Case Channels.ZIGBEE
                outMessage = "Zigbee"
            Case Channels.MODEM
                outMessage = "Modem"
        End Select

        Return outMessage

    End Function

    ''' <summary>
    ''' Returns an empty string when no modem exists and "&lt;?&gt;" when its status query throws.
    ''' </summary>
    Public Function GetModemStatusText() As String
        If Me.Modem Is Nothing = True Then
            Return ""
        End If

        Try
            Return Me.Modem.GetStatus
        Catch ex As Exception

        End Try

        Return "<?>"


    End Function


    ''' <summary>
    ''' Returns False when the channel is UNKNOWN, its object is Nothing, or the check raises an
    ''' error.
    ''' </summary>
    Public Function IsClientConnected() As Boolean
        On Error GoTo TRAPERROR

        Select Case Me.CurrentChannel
            Case Channels.NETWORK
                If Me.NetworkSocket IsNot Nothing Then Return Me.NetworkSocket.Connected

            Case Channels.RS232
                If Me.ComPort IsNot Nothing Then Return Me.ComPort.IsOpen

            Case Channels.ZIGBEE
                If Me.ZigPort IsNot Nothing Then Return Me.ZigPort.IsClientConnected

            Case Channels.MODEM
                If Me.Modem IsNot Nothing Then Return Me.Modem.IsClientConnected

        End Select


TRAPERROR:

        Return False

    End Function

    ''' <summary>
    ''' The abort check runs first, so an abort request makes this False even with the link up.
    ''' SendCommand's retry loop and the poll timer both depend on this.
    ''' </summary>
    Public Function IsRunning() As Boolean
        On Error GoTo TRAPERROR

        ' CHECK WATCHDOG BEFORE ANYTHING

        If CheckAbortConnectionRequested(Nothing) = True Then
            Return False
        End If

        Select Case Me.CurrentChannel
            Case Channels.NETWORK
                If Me.NetworkSocket IsNot Nothing Then Return Me.NetworkSocket.Connected

            Case Channels.RS232
                If Me.ComPort IsNot Nothing Then Return Me.ComPort.IsOpen

            Case Channels.ZIGBEE
                If Me.ZigPort IsNot Nothing Then Return Me.ZigPort.IsRunning

            Case Channels.MODEM
                If Me.Modem IsNot Nothing Then Return Me.Modem.IsRunning

        End Select


TRAPERROR:

        Return False

    End Function

    ''' <summary>
    ''' Returns the bytes sent by the last operation. The total is cleared after reading only when
    ''' no send bracket is open, so a read mid-operation does not lose the count.
    ''' </summary>
    Public ReadOnly Property BytesSent As Integer
        Get
            Dim intTmp As Integer = Me.intAssertedBytesSent


            If Me.intBytesSend = 0 Then
                Me.intAssertedBytesSent = 0
            End If

            Return intTmp

        End Get
    End Property

    Public ReadOnly Property BytesRecv As Integer
        Get
            Dim intTmp As Integer = Me.intAssertedBytesReceived

            If Me.intBytesRecv = 0 Then
                Me.intAssertedBytesReceived = 0
            End If

            Return intTmp

        End Get
    End Property

    ''' <summary>
    ''' Opens a read or write bracket. On the outermost start with no bytes yet counted, the
    ''' asserted total is cleared. While the running count is zero, the start tick is recorded for
    ''' ReturnTransferRate.
    ''' </summary>
    Friend Sub AssertStartOfReadWriteActivity(ByVal IsRead As Boolean)

        Dim datTmp As DateTime = Now()

        If IsRead = True Then

            If Me.intBytesRecv = 0 Then

                If Me.intCounterAssertRecvActivity = 0 Then
                    Me.intAssertedBytesReceived = 0
                End If

                Me.lngRecvStartTick = datTmp.Ticks
            End If

            Me.intCounterAssertRecvActivity += 1

            TimeAssertStartRead = datTmp

        Else

            If Me.intBytesSend = 0 Then

                If Me.intCounterAssertSendActivity = 0 Then
                    Me.intAssertedBytesSent = 0
                End If

                Me.lngSendStartTick = datTmp.Ticks
            End If

            Me.intCounterAssertSendActivity += 1

            TimeAssertStartWrite = datTmp

        End If

    End Sub

    ''' <summary>
    ''' Closes a bracket, never letting the counter go below zero. When it reaches zero, the running
    ''' count and start tick are cleared and the activity event is raised with an empty string to
    ''' mark the end.
    ''' </summary>
    Friend Function AssertEndOfReadWriteActivity(ByVal IsRead As Boolean) As Boolean

        Dim datTmp As DateTime = Now()

        If IsRead = True Then

            If Me.intCounterAssertRecvActivity > 0 Then
                Me.intCounterAssertRecvActivity -= 1
            End If

            If Me.intCounterAssertRecvActivity = 0 Then
                If (Me.intBytesRecv > 0) Then
                    Me.intBytesRecv = 0
                    Me.lngRecvStartTick = 0
                End If

                RaiseEvent ActivityRecv(intBytesRecv, "")
            End If

            TimeAssertEndRead = datTmp

        Else
            If Me.intCounterAssertSendActivity > 0 Then
                Me.intCounterAssertSendActivity -= 1
            End If

            If Me.intCounterAssertSendActivity = 0 Then
                If (Me.intBytesSend > 0) Then
                    Me.intBytesSend = 0
                    Me.lngSendStartTick = 0
                End If
                RaiseEvent ActivitySent(intBytesSend, "")
            End If

            TimeAssertEndWrite = datTmp

        End If

        Return True

    End Function

    ''' <summary>
    ''' Line breaks in the message become spaces, so each entry stays on one debug line.
    ''' </summary>
    Private Sub DebugOut(ByVal header As String, Optional ByVal msg As String = "")
        On Error Resume Next

        If header Is Nothing Then header = ""

        msg = msg.Replace(vbLf, " ").Replace(vbCr, " ")

        Debug.WriteLine("CCommStream" & vbTab & header & vbTab & msg)

    End Sub


    ''' <summary>
    ''' Bytes per second within the current bracket, using 10,000,000 ticks per second. For example,
    ''' 2000 bytes over 5,000,000 ticks (0.5 s) gives 4000. Returns 0 once AssertEnd has cleared the
    ''' count and the start tick.
    ''' </summary>
    Public Function ReturnTransferRate(ByVal IsRead As Boolean) As Single

        Dim singTmp As Single = 0.0

        If IsRead = True Then

            If Me.intBytesRecv > 0 And Me.lngRecvStartTick > 0 And Me.lngRecvNowTick > Me.lngRecvStartTick Then

                singTmp = Me.intBytesRecv / CSng((Me.lngRecvNowTick - Me.lngRecvStartTick) / 10000000.0)

            End If

        Else
            If Me.intBytesSend > 0 And Me.lngSendStartTick > 0 And Me.lngSendNowTick > Me.lngSendStartTick Then
                singTmp = Me.intBytesSend / CSng((Me.lngSendNowTick - Me.lngSendStartTick) / 10000000.0)
            End If
        End If

        Return singTmp

    End Function


    ReadOnly Property ZigBeePort As IZigBee
        Get
            Return Me.ZigPort
        End Get
    End Property


    ''' <summary>
    ''' Casts the current ZigBee port to CZigBeeV2 and wraps it in a CZigBee, which then becomes
    ''' ZigPort. A failed cast shows a message and returns False.
    ''' </summary>
    Public Function HandoverZigBeePort(Optional ByVal ErrorMessage As String = "") As Boolean


        Dim zigbee2 As CZigBeeV2
        Dim zigbee1 As CZigBee

        Try
            zigbee2 = Me.ZigPort

        Catch ex As Exception
            ErrorMessage = "Failed to establish reference to original zigbee driver"
            AppMsgBox(ErrorMessage, MsgBoxStyle.OkOnly, "")
            Return False
        End Try

        zigbee1 = New CZigBee(zigbee2)
        Me.ZigPort = zigbee1

        Return True

    End Function

    ''' <summary>
    ''' Changes are accepted only while the serial port is closed. They take effect on the next
    ''' Open, through InitRS232.
    ''' </summary>
    Public Property BaudRateRS232 As Integer
        Get
            Return Me.intBaudRate
        End Get
        Set(ByVal value As Integer)
            If (Me.ComPort Is Nothing = True) OrElse (Me.ComPort.IsOpen = False) Then
                Me.intBaudRate = value
                Exit Property
            End If
        End Set
    End Property

    Public ReadOnly Property CommPort As System.IO.Ports.SerialPort
        Get
            Return Me.ComPort
        End Get
    End Property

    Public ReadOnly Property CurrentChannelType As Channels
        Get
            Return Me.CurrentChannel
        End Get
    End Property

#End Region

    '[evo-1101] Introduce poll mode
    '[2012-08-28] Pollable connection

    Public Sub SetPollInterval(ByVal Interval As Integer)

        ' The interval is in milliseconds. A positive value starts repeated polling; zero or less
        ' stops it.
        If Interval > 0 Then
            Me.TimerPoll.Interval = Interval
            Me.TimerPoll.AutoReset = True
            Me.TimerPoll.Start()

        Else
            Me.TimerPoll.Stop()

        End If
    End Sub

    Private Sub TimerPoll_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerPoll.Elapsed

        ' Each tick reads with a new empty array, so received data reaches callers only through
        ' DataReceived and the logs.
        If Me.IsRunning() = True Then
            Dim bytData() As Byte = {}
            Me.ReceiveBytes(bytData)
        End If
    End Sub


    ''' <summary>
    ''' Dedicated function to flush receive buffer of any remaining data. Allows minimum wait time to minimise propagation of previous data
    ''' </summary>
    Public Function FlushReceiveBuffer(Optional ByVal MinTimeToWait As Single = 0.001) As Integer

        ' Keeps reading until MinTimeToWait has passed and the latest read returned nothing, so a
        ' steady stream keeps it going. Returns the total number of characters discarded.
        Dim intNoReceived As Integer
        Dim intTotalRecv As Integer
        Dim intRetryInterval As Integer
        Dim lngStartMinWaitTick As Long = 0
        Dim singCurrentDuration As Single = 0

        Dim bytData() As Byte = {}

        ' Loop Immediately on first read
        Dim blnFirstLoop As Boolean = False

        ' Zero or negative waits are raised to 0.001 so the timing below stays positive.
        If MinTimeToWait <= 0.0 Then
            MinTimeToWait = 0.001
        End If

        intRetryInterval = 1000

        ' The poll pause is half the minimum wait in milliseconds, with a floor of 10. A wait of
        ' 0.5 gives CInt(500) \ 2 = 250 ms, and 0.001 gives 0, raised to 10.
        If intRetryInterval > MinTimeToWait Then
            intRetryInterval = CInt(MinTimeToWait * 1000.0F) \ 2
        End If

        If intRetryInterval < 10 Then
            intRetryInterval = 10
        End If

        While (CheckAbortConnectionRequested(Me) = False) AndAlso ((TimeoutExpired(lngStartMinWaitTick, MinTimeToWait, singCurrentDuration) = False) Or (intNoReceived > 0))
            intNoReceived = Me.ReceiveBytes(bytData)
            If intNoReceived > 0 Then
                intTotalRecv += intNoReceived

                Application.DoEvents()

                ' Once the minimum wait has passed, pauses drop to 10 ms for as long as data keeps
                ' arriving.
                If blnFirstLoop = False AndAlso singCurrentDuration > MinTimeToWait Then
                    intRetryInterval = 10
                    blnFirstLoop = True
                End If

                If blnFirstLoop = False Then

                    If singCurrentDuration + intRetryInterval > MinTimeToWait Then
                        intRetryInterval = CInt((MinTimeToWait - singCurrentDuration) * 1000.0F)

                        If intRetryInterval < 10 Then
                            intRetryInterval = 10
                        End If

                    End If
                End If

                ' The sleep happens only after a read that returned data. Empty reads loop
                ' straight back.
                Thread.Sleep(intRetryInterval)

            End If


        End While

        Return intTotalRecv


    End Function

End Class
