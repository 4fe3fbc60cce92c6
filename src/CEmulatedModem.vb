' Emulates an AT-command modem on a serial port. Bytes arriving on the COM port are either
' buffered and parsed as AT commands or, once a dial has opened a TCP link, forwarded straight to
' the network, while network data is sent back to the COM port. Both links are CComStream objects
' whose DataReceived events drive all traffic, and ModemMode decides which path COM data takes.
' StartListen must open the COM port before any AT reply can be sent, and dialling with ATD calls
' ConnectTCP, which switches to data mode. Sending +++ and then pausing for one second returns to
' command mode through a one-shot timer, and every transfer is logged as a direction-tagged line
' that GetNewData hands out and then clears.
Option Explicit On
Option Strict On

Imports System.Timers

Public Class CEmulatedModem

    Public Const STR_DISCONNECTED As String = "Disconnected"
    Public Const STR_CONNECTED As String = "Connected"
    Private Const STR_LISTENING As String = "Listening"

    Private Const STR_DATA_TRANSFER_COM_MODEM As String = "COM => MODEM"
    Private Const STR_DATA_TRANSFER_MODEM_COM As String = "COM <= MODEM"
    Private Const STR_DATA_TRANSFER_COM_TCP As String = "COM ===> TCP"
    Private Const STR_DATA_TRANSFER_TCP_COM As String = "COM <=== TCP"

    Private Const INTERVAL_POLL_COMMS As Integer = 1

    Private Port As Integer
    Private PortBaud As Integer
    Private NetworkHost As String
    Private NetworkPort As String
    ''' <summary>
    ''' Lines logged since the last GetNewData call; it starts as an empty array (upper bound -1).
    ''' </summary>
    Private LinesOfTransferedData(-1) As String

    ''' <summary>
    ''' Status texts shown to the user; each change to them is followed by a StatusChanged event.
    ''' </summary>
    Public StatusCOM As String = STR_DISCONNECTED
    Public StatusTCP As String = STR_DISCONNECTED
    Public Wrap305Numbers As Boolean = True 'optional, so dialled numbers can also be used as plain host names

    '---------------------------- COM port list ----------------------------
    WithEvents PortCom As CComStream
    '---------------------------- TCP connection ----------------------------
    WithEvents PortTCP As CComStream
    '---------------------------- Timers ----------------------------
    Private WithEvents Timer_DataModeEscape As New System.Timers.Timer
    '---------------------------- Status Changed Events ----------------------------
    Public Event StatusChanged()
    '---------------------------- Emulated Modem Mode ----------------------------
    Public Enum EnumTransferMode
        ModeCommand = 0
        ModeData = 1
    End Enum

    Public Enum EnumDataTransferType
        unknown = -1
        com_modem = 0
        modem_com = 1
        com_tcp = 2
        tcp_com = 3
    End Enum

    Private LastDataTransferType As EnumDataTransferType

    ''' <summary>
    ''' Decides where COM data goes: command mode buffers it as AT commands and data mode forwards
    ''' it to TCP. Assign it through the Mode property when StatusChanged should fire.
    ''' </summary>
    Private ModemMode As EnumTransferMode = EnumTransferMode.ModeCommand
    '---------------------------- AT Command Details ----------------------------
    Private ATCommandTerminator As String = vbCr
    '---------------------------- Data Mode Escape Characters ----------------------------
    Private Const DATA_MODE_ESCAPE_CHAR As String = "+"
    Private Const DATA_MODE_ESCAPE_CHAR_COUNT As Integer = 3
    Private Const DATA_MODE_ESCAPE_CHAR_TIMEOUT As Integer = 1 'seconds
    ''' <summary>
    ''' Running count of trailing + characters seen in data mode. It accumulates across chunks and
    ''' resets only when a chunk not ending in + arrives or the escape completes.
    ''' </summary>
    Private CounterDataModeEscapeChar As Integer = 0
    '--------------------------------------------------------------------------------
    Public HasNewData As Boolean = False

    Public Sub New()
        RaiseEvent StatusChanged()
        '------------------- setup timers -------------------
        Timer_DataModeEscape.Stop()
        ' One-shot 1000 ms timer: with AutoReset False, Elapsed fires once per Start, which gives
        ' the guard time after +++.
        Timer_DataModeEscape.Interval = 1000 * DATA_MODE_ESCAPE_CHAR_TIMEOUT
        Timer_DataModeEscape.AutoReset = False
    End Sub

    '******************************** new com port/adapter **********************************
    Public Function StartListen(ByVal Port As Integer, ByVal Baud As Integer, Optional ByRef ErrorMessage As String = "") As Boolean
        ' Opens COM<Port> at the given baud, closing any port already open; for example, Port 3
        ' opens "COM3". Returns True when ErrorMessage is still empty.
        ErrorMessage = ""

        If PortCom IsNot Nothing Then
            PortCom.Close()
            PortCom = Nothing
        End If

        If PortCom Is Nothing Then
            PortCom = New CComStream("COM" & Port, "", "", "", "", "", 0, "", "")
            PortCom.BaudRateRS232 = Baud
            ' A positive result from Open is treated as success; the poll interval is the 1 ms
            ' constant.
            If PortCom.Open(CComStream.Channels.RS232, INTERVAL_POLL_COMMS) > 0 Then
                PortCom.SetPollInterval(INTERVAL_POLL_COMMS)
                StatusCOM = STR_LISTENING
            Else
                ErrorMessage = "Failed to open COM" & Port & ": " & PortCom.ErrorMessage
                StatusCOM = STR_DISCONNECTED
            End If
            RaiseEvent StatusChanged()
        End If

        Return ErrorMessage = ""
    End Function
    '******************************** manual TCP connection **********************************
    Public Function ConnectTCP(ByVal NetworkHost As String, ByVal NetworkPort As String, Optional ByVal ErrorMessage As String = "") As Boolean
        ' Opens the TCP link. On success both statuses read Connected and the modem goes straight
        ' to data mode, so following COM data is forwarded.
        ErrorMessage = ""

        'must disconnect first
        If PortTCP IsNot Nothing Then DisconnectTCP()
        '---------------------------- connect via TCP ----------------------------
        If PortTCP Is Nothing Then
            ' Only the host and port arguments are filled in for a network channel.
            PortTCP = New CComStream("", "", "", "", "", "", 0, NetworkHost, NetworkPort)
            If PortTCP.Open(CComStream.Channels.NETWORK, INTERVAL_POLL_COMMS) > 0 Then
                PortTCP.SetPollInterval(INTERVAL_POLL_COMMS)
                StatusCOM = STR_CONNECTED
                StatusTCP = STR_CONNECTED
                ' Set on ModemMode directly, so the Mode setter raises no event here; the
                ' StatusChanged below covers the change.
                ModemMode = EnumTransferMode.ModeData
            Else
                ErrorMessage = "Failed to connect via TCP: " & PortTCP.ErrorMessage
                StatusTCP = STR_DISCONNECTED
            End If
            RaiseEvent StatusChanged()
        End If

        Return ErrorMessage = ""
    End Function

    Public Function DisconnectTCP(Optional ByVal ErrorMessage As String = "") As Boolean
        ' Closes and drops the TCP link and falls back to command mode; with no link open it
        ' changes nothing.
        ErrorMessage = ""

        If PortTCP IsNot Nothing Then
            PortTCP.Close()
            StatusTCP = STR_DISCONNECTED
            ModemMode = EnumTransferMode.ModeCommand
            PortTCP = Nothing
            RaiseEvent StatusChanged()
        End If

        Return ErrorMessage = ""
    End Function

    '------------------- receive data from emulated modem -------------------
    Private Sub PortCom_DataReceived(ByRef Data As String, ByRef NewData As String) Handles PortCom.DataReceived
        'received this data from emulated modem. Action as AT command or pass directly through to TCP
        HandleDataReceivedLocally(NewData)
    End Sub
    '------------------- receive data from software interface -------------------
    Private Sub HandleDataReceivedLocally(ByVal NewData As String)
        ' Statics keep a partial AT command across calls, since one command can arrive split over
        ' several DataReceived chunks.
        Static ATCommand As String = ""
        Static CheckDataModeEscape As String = ""

        Dim idx As Integer

        '----- exit data mode -----
        If ModemMode = EnumTransferMode.ModeData AndAlso IsConnected = False Then ' <-- this might be changing the mode here
            ' If the TCP link has dropped while in data mode, go back to command mode first so
            ' that this chunk is parsed as AT input.
            Mode = EnumTransferMode.ModeCommand
        End If

        '----- add new data -----
        If ModemMode = EnumTransferMode.ModeCommand Then
            ' Append, then pull out every complete CR-terminated command and keep the leftover.
            ' E.g. buffer "AT" plus chunk "D305\rAT" runs ProcessATCommand("ATD305") and keeps
            ' "AT".
            ATCommand = ATCommand & NewData
            LogDataEntry(NewData, EnumDataTransferType.com_modem)
            Do
                idx = ATCommand.IndexOf(ATCommandTerminator) 'shortest delimited line

                If idx > -1 Then
                    ProcessATCommand(Left(ATCommand, idx))
                    ATCommand = ATCommand.Substring(idx + ATCommandTerminator.Length)
                Else
                    Exit Do
                End If
            Loop
        ElseIf ModemMode = EnumTransferMode.ModeData Then
            ' Escape detection adds this chunk's trailing + characters to the running counter;
            ' e.g. "+" then "++" gives 3 and starts the guard timer. The data, pluses included, is
            ' still forwarded to TCP below.
            If NewData.EndsWith(DATA_MODE_ESCAPE_CHAR) Then
                Dim idx_end As Integer = NewData.Length - 1
                For idx = idx_end To 0 Step -1
                    If NewData.Chars(idx) = DATA_MODE_ESCAPE_CHAR Then
                        CounterDataModeEscapeChar += 1
                    Else
                        'assume that the plus signs are all trailing on the string, so when we find that there are non-plus signs, we can stop looking
                        Exit For
                    End If
                Next
                If CounterDataModeEscapeChar >= DATA_MODE_ESCAPE_CHAR_COUNT Then
                    'start the countdown by disabling and re-enabling the timer
                    Debug.Print("Starting countdown to escape data mode...")
                    ' Stop then Start restarts the full one-second wait each time more pluses
                    ' arrive.
                    Timer_DataModeEscape.Stop()
                    Timer_DataModeEscape.Start()
                End If
            Else
                ' Any chunk not ending in + cancels a pending escape and clears the count, so +++
                ' only escapes when it is followed by silence.
                If Timer_DataModeEscape.Enabled Then
                    'cancel it and reset the +++ counter
                    Debug.Print("Count down cancelled...")
                    Timer_DataModeEscape.Stop()
                End If
                CounterDataModeEscapeChar = 0
            End If

            '------------- transfer data to TCP -------------
            If PortTCP IsNot Nothing AndAlso PortTCP.IsRunning() Then
                LogDataEntry(NewData, EnumDataTransferType.com_tcp)
                PortTCP.Send(NewData)
            End If
        End If
    End Sub
    Private Sub MyTimer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles Timer_DataModeEscape.Elapsed
        ' Runs on a timer thread one second after the last +++ chunk; switching through Mode
        ' raises StatusChanged, and the TCP link stays open.
        If CounterDataModeEscapeChar >= DATA_MODE_ESCAPE_CHAR_COUNT Then
            If ModemMode = EnumTransferMode.ModeData Then
                Mode = EnumTransferMode.ModeCommand
                Debug.Print("Escaping data mode, back to command mode")
            End If
            CounterDataModeEscapeChar = 0
        End If
    End Sub
    ''' <summary>
    ''' Handles one command line without its CR. Lines not starting with AT (in any case) are
    ''' ignored, and unknown AT commands get no reply.
    ''' </summary>
    Private Sub ProcessATCommand(ByVal ATCommand As String)
        Dim errorMessage As String = ""

        Dim ATResponse As String = ""

        Dim ATCodeIsolated As String
        Dim ATCodeIsolated_Upper As String = ""

        If ATCommand.StartsWith("AT", StringComparison.CurrentCultureIgnoreCase) Then
            ATCodeIsolated = ATCommand.Substring(2)
            ATCodeIsolated_Upper = ATCodeIsolated.ToUpper
            If ATCodeIsolated = "" Then
                ATResponse = "OK" 'to maintain connection (in reality, the command mode timer for exiting should be implemented instead)
            ElseIf ATCodeIsolated_Upper.StartsWith("D") Then
                'dial the number (remainder of command)
                'select a telnet address or fixed port address based on the dial data
                'numbers starting with 305 are translated to a dynamic DNS host name, ports 10000-10009
                NetworkHost = ATCodeIsolated.Substring(1)

                ' An optional :port suffix selects the port, otherwise port 10000 is used; e.g.
                ' "ATDhost:23" gives host "host" and port "23".
                Dim i_Colon As Integer = NetworkHost.IndexOf(":")
                If i_Colon > -1 Then
                    NetworkPort = NetworkHost.Substring(i_Colon + 1)
                    NetworkHost = Left(NetworkHost, i_Colon)
                Else
                    NetworkPort = "10000"
                End If
                ' E.g. "ATD3051234" with wrapping on dials unit3051234.modems.example on port
                ' 10000.
                If Wrap305Numbers And NetworkHost.StartsWith("305") Then NetworkHost = "unit" & NetworkHost & ".modems.example"
                ' On success ConnectTCP has already switched to data mode, so the reply is the
                ' last thing the modem says in command mode.
                If ConnectTCP(NetworkHost, NetworkPort, errorMessage) Then
                    ATResponse = "CONNECT"
                Else
                    ATResponse = "NO ANSWER"
                    errorMessage = "Failed to connect via TCP: " & PortTCP.ErrorMessage
                End If
            ElseIf ATCodeIsolated_Upper = "E0V1" Then 'disable echo and return OK (ATE0 disables echo, ATV1 returns OK)
                ATResponse = "OK"
            ElseIf ATCodeIsolated_Upper = "H0" Then
                'hang up
                DisconnectTCP(errorMessage)
                ATResponse = "OK"
            End If

            ' Replies are written to the COM port as bare text without a terminator and are also
            ' logged as modem-to-COM.
            If ATResponse <> "" Then
                PortCom.Send(ATResponse)
                LogDataEntry(ATResponse, EnumDataTransferType.modem_com)
            End If

            If errorMessage <> "" Then
                AppMsgBox(errorMessage, MsgBoxStyle.Critical, "")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Appends a "direction: data" line for the log, e.g. "COM ===&gt; TCP: hello", and flags new
    ''' data. The condition always holds, so every line carries its direction label.
    ''' </summary>
    Public Sub LogDataEntry(ByVal NewData As String, ByVal DataTransferType As EnumDataTransferType)
        Dim Direction As String = ""
        If DataTransferType <> LastDataTransferType Or 1 = 1 Then
            If DataTransferType = EnumDataTransferType.com_modem Then
                Direction = STR_DATA_TRANSFER_COM_MODEM
            ElseIf DataTransferType = EnumDataTransferType.modem_com Then
                Direction = STR_DATA_TRANSFER_MODEM_COM
            ElseIf DataTransferType = EnumDataTransferType.com_tcp Then
                Direction = STR_DATA_TRANSFER_COM_TCP
            ElseIf DataTransferType = EnumDataTransferType.tcp_com Then
                Direction = STR_DATA_TRANSFER_TCP_COM
            End If
        End If
        AppendElement(LinesOfTransferedData, Direction & ": " & NewData)
        HasNewData = True
    End Sub
    ''' <summary>
    ''' Hands the caller the accumulated lines and replaces the buffer with an empty array, so each
    ''' line is delivered once.
    ''' </summary>
    Public Sub GetNewData(ByRef LinesOfNewData() As String)
        LinesOfNewData = LinesOfTransferedData
        LinesOfTransferedData = New String(-1) {}
        HasNewData = False
    End Sub


    ''' <summary>
    ''' Closes both links and marks them disconnected; the stream objects and ModemMode are left as
    ''' they are.
    ''' </summary>
    Public Sub Disconnect()
        If PortCom IsNot Nothing Then PortCom.Close()
        If PortTCP IsNot Nothing Then PortTCP.Close()
        StatusCOM = STR_DISCONNECTED
        StatusTCP = STR_DISCONNECTED
        RaiseEvent StatusChanged()
    End Sub


    Private Sub PortTCP_DataReceived(ByRef Data As String, ByRef NewData As String) Handles PortTCP.DataReceived
        ' Network data reaches the COM port only in data mode and while the serial stream is
        ' running; otherwise it is dropped without being logged.
        If Mode = EnumTransferMode.ModeData Then
            If PortCom IsNot Nothing AndAlso PortCom.IsRunning() Then
                LogDataEntry(NewData, EnumDataTransferType.tcp_com)
                PortCom.Send(NewData)
            End If
        End If
    End Sub

    Public ReadOnly Property IsConnected As Boolean
        Get
            ' True only when a TCP stream exists and reports that it is running.
            Return Not PortTCP Is Nothing AndAlso PortTCP.IsRunning()
        End Get
    End Property

    Public Property Mode As EnumTransferMode
        Get
            Return ModemMode
        End Get
        Set(ByVal value As EnumTransferMode)
            ' Only real changes are applied, so StatusChanged fires once per transition.
            If value <> ModemMode Then
                If value = EnumTransferMode.ModeData Then Debug.Print("Switching to data mode") Else Debug.Print("Switching to command mode")
                ModemMode = value
                RaiseEvent StatusChanged()
            End If
        End Set
    End Property

End Class
