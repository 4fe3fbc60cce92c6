''' <summary>
''' Drives a ZigBee USB dongle over a serial port with line-based text commands and presents it as
''' an IZigBee byte stream to one remote client. A listening thread reads the port and moves whole
''' CRLF-terminated lines into ZigBeeInbox. A processing thread drains that inbox, parses
''' "+HEADER=data" lines, records each header's reply in HeaderResponses and dispatches it to
''' handlers that store dongle ids, register announced devices, append received payload to
''' RecvBuffer or confirm sends. Callers block in SendZigBeeCommand until the processing thread
''' marks the expected reply header as received, so both threads must run before any command is
''' sent. Open and Initialize start the threads, query the dongle and call StartNetwork; Write
''' splits payloads into acknowledged packets, and ReadExisting drains RecvBuffer. When a client on
''' older firmware connects, the threads are stopped but the port is left open, and HandoverZigBee
''' reports true.
''' </summary>
Public Class CZigBeeV2
    Implements IZigBee

    ''' <summary>
    ''' One reply slot per response header: Received tells whether a reply has arrived since
    ''' SendZigBeeCommand last reset the slot, and Data holds the text after the "=".
    ''' </summary>
    Private Structure StructResponseData
        Dim Received As Boolean
        Dim Data As String

        Public Sub New(ByVal Received As Boolean, ByVal Data As String)
            Me.Received = Received
            Me.Data = Data
        End Sub
    End Structure

    Private Const CRC16_STANDARD_POLYNOMIAL As UShort = 32773
    Private Const CRC16_CHECKSUM_INITIALVALUE As UShort = 0
    Private Const DEFAULT_BAUDRATE As Integer = 115200
    Private Const DEFAULT_PANID As Integer = 9504
    ''' <summary>
    ''' Not a constant, because setChannel replaces it; Initialize and ResetConnection pass it to
    ''' StartNetwork, so a change only takes effect at the next network start. The default &amp;HB
    ''' is written as "0B" into the MSRR and MSTR commands.
    ''' </summary>
    Private DEFAULT_CHANNEL As Integer = &HB
    Private Const VDS_DEVICEID As String = "zth0.0"
    ''' <summary>
    ''' Evaluates to "[[zth0.0]]". It is sent to the client on connect, on every probe in
    ''' StartNetwork, and in reply to an announcement seen by HandleMDAI.
    ''' </summary>
    Private Const BROADCAST_REPLY As String = "[[" & VDS_DEVICEID & "]]"
    Private Const TIMEOUT_ZIGBEE_ACK As Single = 1.0!
    Private Const TIMEOUT_DEVICE_ACK_SHORT As Single = 0.5!
    Private Const TIMEOUT_DEVICE_ACK_LONG As Single = 1.0!
    Private Const TIMEOUT_GET_DATA As Single = 0.3!
    Private Const TIMEOUT_DONGLE_RESPONSE As Single = 1.0!
    Private Const TIMEOUT_WAIT_WRITEPACKET As Single = 2.0!
    Private Const TIMEOUT_GET_DVRC As Single = 5.0!
    Private Const MAX_LINK_QUALITY As Integer = 230
    Private Const NOMINAL_SLEEP = 0

    Private sw_remoteResponse As New Stopwatch
    Private MDACActive As Boolean = False

    Private ComPort_Name As String
    Private ComPort_Baudrate As Integer
    Public ComPort As IO.Ports.SerialPort
    Private thListen As Threading.Thread
    Private thProcessing As Threading.Thread
    Private thConnectToClient As Threading.Thread = Nothing
    Friend DeviceSerialNo As String
    Private USBDeviceId As String
    Friend OwnMACAddress As String
    Friend LocalClientAddress As String
    Private IsConnected As Boolean
    ''' <summary>
    ''' Once ConnectToClientThread sets this, the listening loop exits, CloseThreads leaves the port
    ''' open, GetData returns nothing and IsRunning keeps reporting true.
    ''' </summary>
    Private LocalHandoverZigbee As Boolean = False
    Private ReadyToBroadcastReply As Boolean = False
    ''' <summary>
    ''' Entries have the form "serial|sourceID|firmware", with at most one entry per serial number.
    ''' RegisteredClientsIndex is the read cursor of ReturnNextDiscoveredDevice and is never moved
    ''' back.
    ''' </summary>
    Private RegisteredClients() As String
    Private RegisteredClientsIndex As Integer = 0
    ''' <summary>
    ''' Serial numbers detected since the last ReturnRecentlyRegisteredDevices call, which hands
    ''' this array over and starts a new empty one.
    ''' </summary>
    Private RecentlyRegisteredClients() As String = {}
    Private LinkQualityValue As Integer = 0
    Private LinkQualityTime As Date = Date.MinValue
    Public LocalConnectToDetectedClient As Boolean = False
    Public LocalFilterDetectedSerialNumber As String = ""
    ''' <summary>
    ''' Set by GetData while it takes RecvBuffer; the listening loop skips reading the port for as
    ''' long as it is true.
    ''' </summary>
    Private HoldReception As Boolean
    ''' <summary>
    ''' Runs 1 to 250 and wraps, and is written twice into every MDAR packet.
    ''' </summary>
    Private OutPacketSeqNo As Integer
    Private InPacketSeqNo As Short
    Private LastAckResponseHeader As String = ""
    Private LastResponseHeader As String
    Private LastResponseData As String
    Private HasNewData As Boolean
    ''' <summary>
    ''' Decoded payload text from the client, waiting for ReadExisting. It is guarded by
    ''' RecvBufferLock.
    ''' </summary>
    Private RecvBuffer As String
    ''' <summary>
    ''' Complete response lines from the port, joined with CRLF and guarded by InboxLock. The
    ''' listening thread fills it and the processing thread empties it.
    ''' </summary>
    Private ZigBeeInbox As String
    Private IsInboxInCriticalSection As Boolean
    Private InboxLock As New Object
    Private RecvBufferLock As New Object
    ''' <summary>
    ''' Set by ClearBuffer so that ProcessResponse drops the remaining lines of the batch it is
    ''' working through.
    ''' </summary>
    Private IsClearBufferFlagged As Boolean = False
    Private debugBreak As Boolean = False
    ''' <summary>
    ''' Locked on itself by SetHeaderReceivedState, ReturnHeaderReceivedState and GetZigBeeResponse,
    ''' because the processing thread writes it while sending threads poll it.
    ''' </summary>
    Private HeaderResponses As New Dictionary(Of String, StructResponseData)
    ''' <summary>
    ''' Reset to 0 by New and Initialize, lowered once per handled response and clamped so it never
    ''' goes below 0.
    ''' </summary>
    Private StackCounter As Integer
    Private TimeOutZigbeeAck As Single = TIMEOUT_ZIGBEE_ACK
    ''' <summary>
    ''' Starts at the ZigBee acknowledge value; StartNetwork switches it to the short value while
    ''' probing a known client and to the long value afterwards.
    ''' </summary>
    Friend TimeOutDeviceAck As Single = TIMEOUT_ZIGBEE_ACK
    Private LocalIsRunning As Boolean
    Private LastRecvPacketId As String = ""
    Private ConnectToClientSerialNumber As String = ""
    ''' <summary>
    ''' Handshake between WritePacket and HandleMDAC. WritePacket stores the handle it obtained;
    ''' HandleMDAC clears it when a matching MDAC arrives and sets ResponseMDAC to whether that
    ''' status was "00".
    ''' </summary>
    Private ExpectedMsduHandle As String = ""
    Private ResponseMDAC As Boolean = False

    ''' <summary>
    ''' Only stores settings; nothing is opened until Open or Initialize. A Nothing serial number
    ''' becomes "", and StartNetwork treats an empty serial number as polling mode.
    ''' </summary>
    Public Sub New(ByVal ComPortName As String, ByVal DevSerialNo As String, Optional ByVal ComBaudRate As Integer = DEFAULT_BAUDRATE)
        Me.ComPort_Name = ComPortName
        Me.ComPort_Baudrate = ComBaudRate
        Me.LocalIsRunning = False
        Me.OutPacketSeqNo = 0
        Me.StackCounter = 0
        Me.IsInboxInCriticalSection = False
        Me.IsConnected = False
        Me.LastRecvPacketId = ""
        Me.RegisteredClients = {}
        Me.DeviceSerialNo = DevSerialNo
        If Me.DeviceSerialNo Is Nothing Then Me.DeviceSerialNo = ""
    End Sub

    Public Sub setChannel(ByVal channel As Integer) Implements IZigBee.setChannel
        Me.DEFAULT_CHANNEL = channel
    End Sub

    ''' <summary>
    ''' The MSTR command must go out before LocalIsRunning is cleared, because SendZigBeeCommand
    ''' returns at once when not running. The 100 ms pause lets both loops see the cleared flag
    ''' before their threads are aborted.
    ''' </summary>
    Public Sub Close() Implements IZigBee.Close
        Me.SendZigBeeCommand("+MSTR=5100", "MSTC")
        Me.LocalIsRunning = False
        Threading.Thread.Sleep(100)
        Me.CloseThreads()
    End Sub

    ''' <summary>
    ''' Each abort and close is wrapped so that one failure does not stop the rest. The port stays
    ''' open after a handover, and ComPort remains reachable through its public field.
    ''' </summary>
    Public Sub CloseThreads()
        If Me.thListen IsNot Nothing Then
            Try
                Me.thListen.Abort()
                Me.thListen = Nothing
            Catch ex As Exception

            End Try
        End If

        If Me.thProcessing IsNot Nothing Then
            Try
                Me.thProcessing.Abort()
                Me.thProcessing = Nothing
            Catch ex As Exception

            End Try
        End If

        If Not Me.LocalHandoverZigbee Then
            If Me.ComPort IsNot Nothing Then
                Try
                    Me.ComPort.Close()
                    Me.ComPort = Nothing
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restarts cleanly: a running instance is closed first, and the result is Initialize's 1 or
    ''' -1.
    ''' </summary>
    Public Function Open() As Integer Implements IZigBee.Open
        If Me.LocalIsRunning Then Me.Close()
        Return Initialize()
    End Function

    ''' <summary>
    ''' Owns the port: it opens it, reads it, and passes only whole lines to ZigBeeInbox. The loop
    ''' ends on a read error, on handover, or when LocalIsRunning is cleared.
    ''' </summary>
    Private Sub ListeningThread()
        Dim ResponseHeader As String

        Me.LocalIsRunning = False
        Try
            ' The port is opened on this thread, so a failure leaves LocalIsRunning false, and the
            ' wait loop in Initialize treats that as failure.
            Me.ComPort = New IO.Ports.SerialPort(Me.ComPort_Name, Me.ComPort_Baudrate, IO.Ports.Parity.None, 8)
            Me.ComPort.Open()
            Me.ComPort.RtsEnable = True
        Catch ex As Exception
            AppMsgBox(("Error connecting to ZigBee at ComPort: " & Me.ComPort_Name) & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, "")
            GoTo ExitSub
        End Try

        Try
            ' Discards whatever was already waiting in the port before the inbox is set up.
            ResponseHeader = Me.ComPort.ReadExisting()
        Catch ex As Exception

        End Try

        Me.LocalIsRunning = True
        Me.RecvBuffer = ""
        Dim Buffer As String = ""
        Me.HasNewData = False
        Me.HoldReception = False
        Me.ZigBeeInbox = ""
        Me.IsInboxInCriticalSection = False

        Do
            ' While GetData holds reception, the port is not read and bytes wait in the driver.
            If Not Me.HoldReception Then
                If Me.LocalHandoverZigbee Then Exit Do

                ResponseHeader = ""
                Try
                    ResponseHeader = Me.ComPort.ReadExisting()
                Catch ex As Exception
                    Exit Do
                End Try
                If ResponseHeader.Length > 0 Then Buffer &= ResponseHeader
                ' This flag is a plain Boolean shared with ReadInbox, and InboxLock keeps the two
                ' apart. While ReadInbox holds it, bytes keep collecting in Buffer and are moved
                ' on a later pass.
                If Buffer.Length > 0 And Not Me.IsInboxInCriticalSection Then
                    SyncLock Me.InboxLock
                    Me.IsInboxInCriticalSection = True
                    ' Only text up to the last CRLF moves to the inbox, and a partial line stays
                    ' in Buffer. Example: Buffer "+A=1" CR LF "+B" gives p=5 (one-based), so
                    ' "+A=1" is queued and Buffer keeps "+B".
                    Dim p As Integer = InStrRev(Buffer, vbNewLine)
                    If p > 0 Then
                        ResponseHeader = Buffer.Substring(0, p - 1)
                        Buffer = Buffer.Substring(p + 1)
                        Me.ZigBeeInbox &= IIf(Me.ZigBeeInbox.Length > 0, vbNewLine, "") & ResponseHeader
                    End If
                    Me.IsInboxInCriticalSection = False
                    End SyncLock
                End If
                Me.DebugOutLoops("ThListen", "Running...")
            End If

            If Not Me.LocalIsRunning Then Exit Do
            Threading.Thread.Sleep(NOMINAL_SLEEP)
        Loop

' Clearing LocalIsRunning here also ends ProcessingThread's loop, so a lost port stops both
' threads.
ExitSub:
        Me.LocalIsRunning = False
        Threading.Thread.CurrentThread.Abort()
    End Sub

    ''' <summary>
    ''' Waits out the listener's flag, then takes the whole inbox and empties it under InboxLock. It
    ''' returns "" rather than Nothing when nothing is queued.
    ''' </summary>
    Private Function ReadInbox() As String
        While Me.IsInboxInCriticalSection
            Threading.Thread.Sleep(NOMINAL_SLEEP)
        End While
        SyncLock Me.InboxLock
        Me.IsInboxInCriticalSection = True

        If Me.ZigBeeInbox Is Nothing Then Me.ZigBeeInbox = ""

        Dim ret As String = Me.ZigBeeInbox

        Me.ZigBeeInbox = ""
        Me.IsInboxInCriticalSection = False
        Return ret
        End SyncLock
    End Function

    ''' <summary>
    ''' Runs only while LocalIsRunning is true. With NOMINAL_SLEEP at 0, Sleep(0) just yields
    ''' between polls.
    ''' </summary>
    Private Sub ProcessingThread()
        Do While Me.LocalIsRunning
            Dim s As String = ReadInbox()
            If s.Length > 0 Then Me.ProcessResponse(s)

            Threading.Thread.Sleep(NOMINAL_SLEEP)
            Me.DebugOutLoops("ThProcess", "Running...")
        Loop

        Me.LocalIsRunning = False
        Threading.Thread.CurrentThread.Abort()
    End Sub

    ''' <summary>
    ''' Order matters. The listener must have opened the port and set LocalIsRunning before the
    ''' processor starts, and the processor must run before commands are sent, because their replies
    ''' are only recognised there. It returns 1 after StartNetwork, or -1 after Close on any
    ''' failure.
    ''' </summary>
    Public Function Initialize() As Integer
        Dim UsbDevice As String
        Dim cmd As String

        Me.ReadyToBroadcastReply = False
        Me.DebugOut("Initializing")
        If Me.thListen IsNot Nothing Then
            If Me.thListen.IsAlive Then Me.Close()
        End If

        Try
            Me.thListen = CreateThread(AddressOf Me.ListeningThread)
        Catch ex As Exception
            GoTo ExitSub
        End Try

        Try
            Me.thListen.Start()
        Catch ex As Exception
            GoTo ExitSub
        End Try

        ' After a one-second head start, this spins until the listener either sets LocalIsRunning
        ' or dies.
        Threading.Thread.Sleep(1000)

        Do
            If Not Me.thListen.IsAlive Then Exit Do
            If Me.LocalIsRunning Then Exit Do
            Me.DebugOutLoops("ThInit", "Waiting...")
        Loop

        If Not Me.LocalIsRunning Then
            AppMsgBox("Could not access Zigbee device at port: " & Me.ComPort_Name, MsgBoxStyle.Critical, "")
            GoTo ExitSub
        End If

        ' ProcessingThread's loop would exit immediately if LocalIsRunning were still false, which
        ' is why it starts only after the check above.
        Try
            Me.thProcessing = CreateThread(AddressOf Me.ProcessingThread)
        Catch ex As Exception
            GoTo ExitSub
        End Try

        Try
            Me.thProcessing.Start()
        Catch ex As Exception
            GoTo ExitSub
        End Try

        Me.USBDeviceId = ""
        Me.ClientAddress = ""
        Me.IsConnected = False
        Me.OwnMACAddress = ""
        Me.OutPacketSeqNo = 0
        Me.StackCounter = 0
        Me.LastRecvPacketId = ""

        Dim wait As Long
        ' The DVRC reply is parsed on the processing thread, where StripDeviceID fills
        ' USBDeviceId; this thread polls that field until TIMEOUT_GET_DVRC runs out.
        Me.SendZigBeeCommand("+DVRR", "DVRC")
        UsbDevice = Me.GetZigBeeResponse()
        wait = 0
        While Me.USBDeviceId = "" AndAlso Not TimeoutExpired(wait, TIMEOUT_GET_DVRC)
            Threading.Thread.Sleep(10)
        End While
        If Me.USBDeviceId = "" Then
            AppMsgBox("Failed to communicate with the zigbee USB dongle." & vbNewLine & vbNewLine & _
                      "The attached device at port '" & Me.ComPort_Name & "' is either not a ZigBee device or it has not been activated." & vbNewLine & vbNewLine & _
                      "If you are sure that a ZigBee USB dongle is connected to " & Me.ComPort_Name & " then please remove it and then insert it back into the USB port, and then try connecting again.", MsgBoxStyle.Critical, "Cannot communicate using zigbee")
            GoTo ExitSub
        End If

        ' The DGMC reply sets OwnMACAddress through StripOwnAddress; WritePacket uses it as the
        ' source address of every packet.
        cmd = "+DMCR"
        Me.SendZigBeeCommand(cmd, "DGMC")
        UsbDevice = Me.GetZigBeeResponse()

        Me.StartNetwork(Me.DEFAULT_CHANNEL, DEFAULT_PANID)

        Return 1

' Every failure path ends here, so threads and the port are released before -1 is returned.
ExitSub:
        Me.Close()
        Return -1
    End Function

    ''' <summary>
    ''' Drops the current client and sequence numbering and restarts the network with the stored
    ''' channel and the default PAN id.
    ''' </summary>
    Public Sub ResetConnection()
        Me.ClientAddress = ""
        Me.IsConnected = False
        Me.OutPacketSeqNo = 0
        Me.DebugOut("Connection reset")
        Me.StartNetwork(DEFAULT_CHANNEL, DEFAULT_PANID)
    End Sub

    '+ve result = success
    '-ve result = failure
    Private Function SendZigBeeCommand(ByVal cmd As String, ByVal AckResponseHeader As String) As Integer
        ' Returns 0 when stopped or without a port (False converts to 0), -1 when the port write
        ' throws, -2 when the acknowledgement does not arrive in time, and 1 otherwise. An empty
        ' AckResponseHeader sends without waiting.
        If Not Me.LocalIsRunning Then Return False
        If Me.ComPort Is Nothing Then Return False

        Me.LastResponseHeader = ""
        Me.LastResponseData = ""
        Me.LastAckResponseHeader = AckResponseHeader
        ' Clearing the slot first keeps an older reply with the same header from satisfying the
        ' wait below.
        If AckResponseHeader <> "" Then Me.SetHeaderReceivedState(AckResponseHeader, False)

        Try
            Me.ComPort.Write(cmd & vbNewLine)
        Catch ex As Exception
            Return -1
        End Try
        If AckResponseHeader <> "" Then
            Me.DebugOutLoops("SendCmd", "Waiting...")

            Dim wait As Long = 0
            ' The flag is set by ProcessResponse on the processing thread; a call made from that
            ' same thread would wait until the timeout.
            While Not Me.ReturnHeaderReceivedState(AckResponseHeader)
                Threading.Thread.Sleep(NOMINAL_SLEEP)
                If TimeoutExpired(wait, TIMEOUT_ZIGBEE_ACK) Then
                    Return -2
                End If
            End While
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Without a header it reads the reply of the last command sent. It gives "" when the slot is
    ''' missing or not yet marked received, so callers cannot tell an empty reply from none.
    ''' </summary>
    Private Function GetZigBeeResponse(Optional ByVal Header As String = "") As String
        Dim ret As String

        If Not Me.LocalIsRunning Then Return ""
        On Error Resume Next

        ret = ""

        If Header = "" Then Header = Me.LastAckResponseHeader
        If Header <> "" Then
            Dim s As StructResponseData
            Threading.Monitor.Enter(Me.HeaderResponses)
            If Me.HeaderResponses.TryGetValue(Header, s) Then
                If s.Received Then
                    ret = s.Data
                End If
            End If
            Threading.Monitor.Exit(Me.HeaderResponses)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Accepts a batch of CRLF-separated lines. Only lines of the form "+HEADER=data" with a single
    ''' "=" count. Example: "+DGMC=0011" records header "DGMC" with data "0011" and then hands it to
    ''' HandleResponse.
    ''' </summary>
    Public Sub ProcessResponse(ByVal ResponseString As String)
        Dim s() As String
        Dim line As String
        Dim header As String
        Dim data As String
        Dim p As Integer
        Dim i As Integer

        If ResponseString Is Nothing Then Exit Sub
        If ResponseString.Length = 0 Then Exit Sub

        On Error Resume Next

        s = Split(ResponseString, vbNewLine)
        For i = 0 To s.Length - 1
            line = s(i)
            If line.Length > 0 Then
                'response headers must begin with "+", or else consider the line as invalid
                If line.Substring(0, 1) <> "+" Then Continue For
                p = line.IndexOf("=")
                If p > 0 Then
                    header = line.Substring(1, p - 1)
                    data = line.Substring(p + 1)
                    ' A second "=" in the data marks the line as malformed, and it is skipped
                    ' without being recorded.
                    If data.IndexOf("=") >= 0 Then Continue For
                    Me.SetHeaderReceivedState(header, True, data)
                    Me.HandleResponse(header, data)
                End If
            End If

            ' When a handler called ClearBuffer, the remaining lines of this batch are dropped.
            If Me.IsClearBufferFlagged Then
                Me.IsClearBufferFlagged = False
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates or overwrites the slot for the header; data defaults to "" when only the state is
    ''' being reset.
    ''' </summary>
    Private Sub SetHeaderReceivedState(ByVal Header As String, ByVal NewState As Boolean, Optional ByVal Data As String = "")
        Dim s As New StructResponseData(NewState, Data)
        SyncLock Me.HeaderResponses
        If Me.HeaderResponses.ContainsKey(Header) Then
            Me.HeaderResponses(Header) = s
        Else
            Me.HeaderResponses.Add(Header, s)
        End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' An unknown header reads as not received.
    ''' </summary>
    Private Function ReturnHeaderReceivedState(ByVal Header As String) As Boolean
        SyncLock Me.HeaderResponses
        If Me.HeaderResponses.ContainsKey(Header) Then
            Return Me.HeaderResponses(Header).Received
        Else
            Return False
        End If
        End SyncLock
    End Function

    ''' <summary>
    ''' Same rule as GetZigBeeResponse but without taking the dictionary lock.
    ''' </summary>
    Private Function ReturnHeaderReceivedData(ByVal Header As String) As String
        If Me.HeaderResponses.ContainsKey(Header) Then
            If Me.HeaderResponses(Header).Received Then
                Return Me.HeaderResponses(Header).Data
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Dispatch uses the upper-cased header, while ProcessResponse has already recorded the slot
    ''' under the header as received. MSTC and MSRC need no extra work beyond that bookkeeping.
    ''' </summary>
    Private Sub HandleResponse(ByVal header As String, ByVal data As String)
        On Error Resume Next

        header = header.ToUpper
        Me.StackCounter -= 1
        If Me.StackCounter < 0 Then Me.StackCounter = 0
        Me.LastResponseHeader = header
        Me.LastResponseData = data

        Select Case header
            Case "DVRC" 'get usb dongle (zigbee) device id
                Me.StripDeviceID(data)
            Case "DGMC" 'get own zigbee MAC
                Me.StripOwnAddress(data)
            Case "DMCC" 'get own zigbee MAC
                Me.StripOwnAddress(data)
            Case "PDAI" 'polled device received
                Me.HandlePDAI(data)
            Case "MDAI" 'message received
                Me.HandleMDAI(data)
            Case "MDAC"
                Me.HandleMDAC(data)
            Case "MSTC"

            Case "MSRC"

        End Select
    End Sub

    ''' <summary>
    ''' Keeps the text before the first space. With no space, or a space at index 0, the whole data
    ''' is kept.
    ''' </summary>
    Private Sub StripDeviceID(ByVal data As String)
        Dim p As Integer

        If data Is Nothing Then Exit Sub
        p = data.IndexOf(" ")
        If p > 0 Then data = data.Substring(0, p)
        Me.USBDeviceId = data

        Me.DebugOut("USB Device ID:", Me.USBDeviceId)
    End Sub

    Private Sub StripOwnAddress(ByVal data As String)
        If data Is Nothing Then Exit Sub
        Me.OwnMACAddress = data

        Me.DebugOut("Own MAC:", Me.OwnMACAddress)
    End Sub

    ''' <summary>
    ''' Reads a polled-device frame as hex text: 12 characters skipped, 4 of device type, 16 of
    ''' source id, then payload up to the last 4 characters. It is ignored while a client address is
    ''' set.
    ''' </summary>
    Private Sub HandlePDAI(ByVal dataparam As String)
        Dim s As String
        Dim deviceType As String
        Dim sourceID As String
        Dim zigbeeData As String
        Dim zigbeeProtocol As String

        Dim r As New Text.RegularExpressions.Regex("\[(?<title>[^\s]+)\s+v(?<version>\d+\.\d+)\];\s*SN=(?<serialnumber>\w*\d+)(;\s*P=(?<protocol>\d+))?")

        Dim data As String = dataparam 'this is the full data, which has to be parsed

        On Error Resume Next

        If Me.ClientAddress.Length > 0 Then
            'already connected to a client, so ignore the polled device in this case
            Exit Sub
        End If

        If data Is Nothing Then Exit Sub
        ' The frame must be longer than 54 characters, which also covers the 48 test.
        If data.Length < 48 Then Exit Sub
        If data.Length <= 54 Then Exit Sub

        deviceType = data.Substring(4 + 4 + 4, 4)
        sourceID = data.Substring(4 + 4 + 4 + 4, 16)
        ' Example: a 60-character frame gives a 24-character payload (12 bytes after HexToStr)
        ' taken from index 32, and the protocol pair is read from index 50.
        zigbeeData = data.Substring(4 + 4 + 4 + 4 + 16, data.Length - (4 + 4 + 4 + 4 + 16) - 4)
        zigbeeProtocol = data.Substring(data.Length - 6 - 4, 2)

        s = HexToStr(zigbeeData)

        Dim m As Text.RegularExpressions.Match = r.Match(s)
        ' For versions accepted by FirmwareSupportsNewZigBee, the decoded text is matched again
        ' without its last character, and that second match decides registration.
        If m.Success Then
            If FirmwareSupportsNewZigBee(m.Groups("version").Value) Then
                s = Left(s, s.Length - 1)
                m = r.Match(s)
            End If
        End If

        If m.Success Then
            Me.RegisterClient(m.Groups("serialnumber").Value, sourceID, m.Groups("version").Value, True)
            ' After registering a device, the rest of the inbox and of the current batch is
            ' discarded.
            Me.ClearBuffer()

        End If

    End Sub

    ''' <summary>
    ''' The entry is kept once per serial number: an identical entry is left alone, an entry with
    ''' the same serial and new address or firmware is overwritten, and otherwise a new one is
    ''' appended. Only detected devices can trigger an automatic connect.
    ''' </summary>
    Private Sub RegisterClient(ByVal SerialNumber As String, ByVal SourceID As String, ByVal FirmwareVersion As String, Optional ByVal RegisteredViaDetection As Boolean = True)
        Dim regID As String = Join({SerialNumber, SourceID, FirmwareVersion}, "|")
        If Array.IndexOf(Me.RegisteredClients, regID) = -1 Then
            Dim q As Integer
            For q = 0 To Me.RegisteredClients.Length - 1
                If Me.RegisteredClients(q).StartsWith(SerialNumber & "|") Then
                    Me.RegisteredClients(q) = regID
                    Exit For
                End If
            Next

            ' q reaches Length only when the loop found no entry with the same serial prefix.
            If q = Me.RegisteredClients.Length Then AppendText(Me.RegisteredClients, regID, True)
        End If
        If RegisteredViaDetection Then
            If Array.IndexOf(Me.RecentlyRegisteredClients, SerialNumber) = -1 Then AppendText(Me.RecentlyRegisteredClients, SerialNumber, True)
        End If

        ' With auto-connect on, an empty filter accepts any serial number and a set filter accepts
        ' only an exact match.
        If RegisteredViaDetection And Me.ConnectToDetectedClient Then
            If Me.FilterDetectedSerialNumber.Length = 0 Or Me.FilterDetectedSerialNumber = SerialNumber Then
                Me.ConnectToClient(SerialNumber)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns registered serial numbers one at a time in list order, and "" once the cursor has
    ''' passed the end. The static flag makes a second caller get "" while a call is in progress.
    ''' </summary>
    Public Function ReturnNextDiscoveredDevice() As String Implements IZigBee.ReturnNextDiscoveredDevice
        Dim RegParts() As String
        Dim SerialNumber As String = ""

        Static EntryBlock As Boolean = False
        If Not EntryBlock Then
            EntryBlock = True
            If Me.RegisteredClientsIndex < Me.RegisteredClients.Length Then
                RegParts = Split(Me.RegisteredClients(Me.RegisteredClientsIndex), "|")
                SerialNumber = RegParts(0)
                Me.RegisteredClientsIndex += 1
            End If
            EntryBlock = False
        End If

        Return SerialNumber
    End Function

    ''' <summary>
    ''' Swapping in a new array means each detected serial number is reported once.
    ''' </summary>
    Public Function ReturnRecentlyRegisteredDevices() As String() Implements IZigBee.ReturnRecentlyRegisteredDevices
        Dim ret() As String

        ret = Me.RecentlyRegisteredClients
        Me.RecentlyRegisteredClients = {}

        Return ret
    End Function

    ''' <summary>
    ''' The work runs on its own thread because it sends packets whose acknowledgements are handled
    ''' on the processing thread, where this is often called from. If a connect thread is already
    ''' running, no new one starts and True is still returned.
    ''' </summary>
    Public Function ConnectToClient(ByVal SerialNumber As String) As Boolean Implements IZigBee.ConnectToClient
        Me.ConnectToClientSerialNumber = SerialNumber

        If Me.thConnectToClient Is Nothing Then
            Try
                Me.thConnectToClient = CreateThread(AddressOf Me.ConnectToClientThread)
            Catch ex As Exception
                Me.thConnectToClient = Nothing
                Return False
            End Try

            Try
                Me.thConnectToClient.Start()
            Catch ex As Exception
                Me.thConnectToClient = Nothing
                Return False
            End Try
        End If

        Return True
    End Function

    ''' <summary>
    ''' Looks up the registered entry for the requested serial number, takes its source id as
    ''' ClientAddress, announces itself and marks the session connected. An unknown or empty serial
    ''' number leaves the state unchanged.
    ''' </summary>
    Private Sub ConnectToClientThread()
        Dim regParts() As String
        Dim regIndex As Integer
        Dim cmd As String = ""
        Dim passed As Boolean = False
        Dim SerialNumber As String = Me.ConnectToClientSerialNumber
        Dim FirmwareVersion As Double

        ' Auto-connect is switched off, so later detections do not start another connect.
        Me.ConnectToDetectedClient = False
        If SerialNumber <> "" Then
            For regIndex = 0 To Me.RegisteredClients.Length - 1
                regParts = Split(Me.RegisteredClients(regIndex), "|")
                If regParts.Length = 3 Then
                    If regParts(0) = SerialNumber Then
                        ' Remembered so that StartNetwork can register this client again after a
                        ' restart.
                        ZigBee_PrevConnectedRegisteredClient = Me.RegisteredClients(regIndex)
                        Me.ClientAddress = regParts(1)
                        FirmwareVersion = Val(regParts(2))
                        Me.DebugOut("Connected to:", Me.ClientAddress)
                        Me.Write(BROADCAST_REPLY, True)
                        Me.SendZigBeeCommand("+MSTR=5100", "MSTC")

                        'done in this block so subsequent clients that reconnect do not disturb the existing client
                        If Not FirmwareSupportsNewZigBee(FirmwareVersion.ToString) Then
                            ' For firmware that FirmwareSupportsNewZigBee rejects, the threads
                            ' stop and the open port is handed over. IsConnected is still set
                            ' below.
                            Me.LocalHandoverZigbee = True
                            Me.CloseThreads()
                        End If

                        Me.IsConnected = True
                        passed = True
                        Exit For
                    End If
                End If
            Next
        End If

        ' Clearing the reference allows the next ConnectToClient to start a new thread.
        Me.thConnectToClient = Nothing
    End Sub

    ''' <summary>
    ''' Only a 54-character report whose last two characters equal the expected handle counts. Its
    ''' first two characters, "00", mean success. A non-matching report leaves ResponseMDAC false
    ''' and the handle in place, so WritePacket keeps waiting until its timeout.
    ''' </summary>
    Private Sub HandleMDAC(ByVal Data As String)
        Dim MsduHandle As String

        If Me.ExpectedMsduHandle <> "" Then
            Me.ResponseMDAC = False
            If Data.Length = 54 Then
                MsduHandle = Data.Substring(Data.Length - 2)
                If MsduHandle = Me.ExpectedMsduHandle Then
                    Me.ResponseMDAC = (Data.Substring(0, 2) = "00")
                    Me.ExpectedMsduHandle = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads a received-message frame by fixed offsets: destination at 32 (16 chars), link quality
    ''' at 48 (2 chars), and payload from 50 with a trailing two-character packet id. Payload
    ''' addressed elsewhere, or arriving with no client set, is not buffered.
    ''' </summary>
    Private Sub HandleMDAI(ByVal data As String)
        On Error Resume Next
        Dim sourceID As String
        Dim sourceMac As String
        Dim destID As String
        Dim linkQuality As String
        Dim msgData As String

        If Me.ClientAddress = "" Then Exit Sub
        sourceID = data.Substring(4 + 4, 4 + 16 + 16)
        sourceMac = data.Substring(4 + 4 + 16, 16)

        destID = data.Substring(4 + 4 + 16 + 2 + 6, 16)

        linkQuality = data.Substring(4 + 4 + 16 + 2 + 6 + 16, 2)
        ' The two hex characters become an integer. Example: "B4" gives 180, which GetLinkQuality
        ' reports as 180/230, about 0.78.
        Me.LinkQualityValue = Val("&H" & linkQuality)
        Me.LinkQualityTime = Now

        msgData = data.Substring(4 + 4 + 16 + 2 + 6 + 16 + 2)

        If msgData.Length = 0 Then Exit Sub

        Me.LastRecvPacketId = msgData.Substring(msgData.Length - 2, 2)
        msgData = msgData.Substring(0, msgData.Length - 2)

        data = Me.HexToStr(msgData)
        If destID = Me.ClientAddress Then
            If data.Length = 0 Then Exit Sub

            Me.DebugOut("Data:", data.Replace(vbCr, "").Replace(vbLf, ""))

            Dim r As New Text.RegularExpressions.Regex("\[(?<title>[^\s]+)\s+v(?<version>\d+\.\d+)\];\s*SN=(?<serialnumber>\w*\d+)(;\s*P=(?<protocol>\d+))?")
            Dim m As Text.RegularExpressions.Match = r.Match(data)

            ' An announcement line without CR is answered instead of buffered. The reply is sent
            ' on a new thread because Write waits for an MDAC that only this processing thread can
            ' handle.
            If m.Success And data.IndexOf(vbCr) = -1 Then
                CreateThread(AddressOf Me.SendBroadcastReply).Start()
                Dim resp As String = Me.GetZigBeeResponse()
                Me.DebugOut("BROADCAST FOUND, RESETTING SESSION")
                Exit Sub
            End If

            Me.HasNewData = True

            Me.AppendRecvBuffer(data)

            If MDACActive Then
                MDACActive = False
            End If
        End If
    End Sub

    Private Sub SendBroadcastReply()
        Me.Write(BROADCAST_REPLY, True)
    End Sub

    ''' <summary>
    ''' Appends under RecvBufferLock so that TakeRecvBuffer never sees a half-updated buffer.
    ''' </summary>
    Private Sub AppendRecvBuffer(ByVal data As String)
        SyncLock Me.RecvBufferLock
            Me.RecvBuffer &= data
            Me.HasNewData = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Takes and empties the buffer in one locked step.
    ''' </summary>
    Private Function TakeRecvBuffer() As String
        SyncLock Me.RecvBufferLock
            Dim ret As String = Me.RecvBuffer
            Me.RecvBuffer = ""
            Me.HasNewData = False
            Return ret
        End SyncLock
    End Function

    ''' <summary>
    ''' Discards all queued inbox lines and flags ProcessResponse to stop its current batch.
    ''' </summary>
    Private Sub ClearBuffer()

        Me.DebugOut("Buffer cleared")

        Dim data As String = Me.ReadInbox

        Me.IsClearBufferFlagged = True
    End Sub

    ''' <summary>
    ''' Configures the dongle in a fixed order: network parameters, then channel, then either
    ''' polling mode (no serial number) or a repeated probe of the client derived from the serial
    ''' number. A previously connected client is re-registered first without triggering an
    ''' auto-connect.
    ''' </summary>
    Private Sub StartNetwork(ByVal channel As Integer, ByVal panid As Integer)
        'set own address, pan id, channel
        'set default destination address for broadcast messages

        Dim cmd As String
        Dim resp As String

        On Error Resume Next

        If ZigBee_PrevConnectedRegisteredClient.Length > 0 Then
            Dim regParts() As String = Split(ZigBee_PrevConnectedRegisteredClient, "|")
            Me.RegisterClient(regParts(0), regParts(1), regParts(2), False)
        End If

        cmd = "+MSTR=530000"
        Me.SendZigBeeCommand(cmd, "MSTC")
        resp = Me.GetZigBeeResponse()

        ' With the defaults, PAN id 9504 becomes "2520" and, byte-swapped, "2025", and channel 11
        ' becomes "0B". This command waits for no acknowledgement.
        cmd = "+MSRR=" &
            "01000000" &
            Me.FlipHexOrder(Me.IntToHex(panid, 4)) &
            Me.IntToHex(channel, 2) &
            "00000000000F0F"
        Me.SendZigBeeCommand(cmd, "")
        resp = Me.GetZigBeeResponse()

        ' With the default channel this is "+MSTR=000B".
        cmd = "+MSTR=00" & Me.IntToHex(channel, 2)
        Me.SendZigBeeCommand(cmd, "MSTC")
        resp = Me.GetZigBeeResponse()

        If Me.DeviceSerialNo.Length = 0 Then
            'go into polling mode if this instance was created with no serial number
            cmd = "+MSTR=5101"
            Me.SendZigBeeCommand(cmd, "MSTC")
            resp = Me.GetZigBeeResponse()
        Else
            'else, if serial number is known then we connect to it directly instead of going into polling mode

            Me.ClientAddress = Me.GetMacFromSerial(Me.DeviceSerialNo)

            ' The short timeout applies only during probing and is raised again once the loop
            ' ends.
            Me.TimeOutDeviceAck = TIMEOUT_DEVICE_ACK_SHORT
            If Me.ClientAddress.Length > 0 Then
                ' There is no retry limit. The loop ends only when the probe is acknowledged with
                ' data buffered, an abort is requested, the listener stops, or the port is handed over.
                Do While Me.LocalIsRunning And Not Me.HandoverZigBee
                    Dim result As Integer
                    result = Me.WritePacket(BROADCAST_REPLY, True)
                    ' Only the result of the "si" write is tested. The connection counts as made
                    ' when that packet is acknowledged and client data has already reached
                    ' RecvBuffer.
                    result = Me.WritePacket("si", True)
                    If result = 1 Then
                        If Me.BytesToRead > 0 Then
                            Me.IsConnected = True
                            Exit Do
                        End If
                    End If
                    If CheckAbortConnectionRequested(Nothing) Then Exit Do

                    Threading.Thread.Sleep(50)
                Loop
            End If

            Me.TimeOutDeviceAck = TIMEOUT_DEVICE_ACK_LONG
        End If
    End Sub

    ''' <summary>
    ''' Example: "1234" is 0x04D2 and gives "04D2", byte-swapped to "D204", so the result is
    ''' "D204004138C81500". Empty, non-numeric or unconvertible input gives "".
    ''' </summary>
    Private Function GetMacFromSerial(ByVal serialNo As String) As String
        Dim sn As Integer

        Const MAC_SUFFIX = "004138C81500"

        If serialNo Is Nothing Then Return ""
        If serialNo.Length = 0 Then Return ""

        Try
            If Not IsNumeric(serialNo) Then Return ""
        Catch ex As Exception
            Return ""
        End Try

        Try
            sn = serialNo
        Catch ex As Exception
            Return ""
        End Try

        serialNo = Me.FlipHexOrder(Me.IntToHex(sn, 4))

        Return serialNo & MAC_SUFFIX

    End Function

    ''' <summary>
    ''' Feeds the byte into the checksum most significant bit first. Each step shifts left, puts the
    ''' data bit in bit 0, and XORs the polynomial when a 1 fell out of bit 15. Example: checksum 0
    ''' with byte &amp;H80 gives &amp;H0080.
    ''' </summary>
    Private Function crc16_shiftbyte(ByVal currentchecksum As UShort, ByVal data As Byte) As UShort
        'returns new checksum based on current 'currentchecksum'

        On Error Resume Next
        Dim j As Short
        Dim bitIndex As Byte
        Dim bitFlag As Byte
        Dim BitsLost As UShort

        For j = 7 To 0 Step -1
            bitIndex = CByte(j)
            bitFlag = 1 << (bitIndex And 7)
            BitsLost = currentchecksum And &H8000 'will be 0x8000 if the MSB 1, else will be 0
            currentchecksum <<= 1

            If ((data And bitFlag) <> 0) Then
                currentchecksum = currentchecksum Or 1US
            End If

            If (BitsLost > 0) Then
                currentchecksum = currentchecksum Xor CRC16_STANDARD_POLYNOMIAL
            End If
        Next

        Return currentchecksum
    End Function

    ''' <summary>
    ''' Payloads shorter than 80 characters go out as one packet; longer ones go out in 80-character
    ''' chunks, each retried once after a second if it fails. Only the last packet's result is
    ''' returned, and an empty payload returns 0.
    ''' </summary>
    Public Function Write(ByRef PayLoad As String, Optional ByVal IgnoreParameter As Boolean = True) As Integer Implements IZigBee.Write
        Dim chunkSize As Integer = 80
        Dim chunkOffset As Integer = 0
        Dim result As Integer
        Dim PayLoadSplit As String

        On Error Resume Next

        If PayLoad Is Nothing Then Return 0
        If PayLoad.Length = 0 Then Return 0

        Do
            If PayLoad.Length < chunkSize Then
                result = Me.WritePacket(PayLoad)
                chunkOffset += PayLoad.Length
            Else
                ' Example: 200 characters are sent as chunks at 0, 80 and 160, and the last chunk
                ' shrinks to 40.
                If chunkOffset + chunkSize > PayLoad.Length Then chunkSize = PayLoad.Length - chunkOffset
                PayLoadSplit = PayLoad.Substring(chunkOffset, chunkSize)
                result = Me.WritePacket(PayLoadSplit)
                If result < 1 Then
                    Threading.Thread.Sleep(1000)
                    result = Me.WritePacket(PayLoadSplit)
                End If
                chunkOffset += chunkSize
            End If
        Loop While chunkOffset < PayLoad.Length

        Return result
    End Function

    ''' <summary>
    ''' Sends one MDAR packet and waits for its MDAC. It returns 1 when the dongle reports success
    ''' and 0 on failure or when stopped. It returns -2 if another send holds the lock past
    ''' TIMEOUT_WAIT_WRITEPACKET.
    ''' </summary>
    Private Function WritePacket(ByRef PayLoad As String, Optional ByVal IsFromThread As Boolean = True) As Integer
        Dim panid As String
        Dim sLen As String
        Dim sData As String
        Dim sParams As String
        Dim ok As Boolean
        Dim result As Integer
        Dim resp As String

        If Not Me.LocalIsRunning Then Return 0
        If PayLoad Is Nothing Then Return 0
        If PayLoad.Length = 0 Then Return 0

        On Error Resume Next

        Static exclusiveBlock As Integer = 0

        Dim wait As Long
        ' The static flag is per instance and lets only one packet be in flight; it is released at
        ' the end.
        While Threading.Interlocked.CompareExchange(exclusiveBlock, 1, 0) <> 0
            Threading.Thread.Sleep(NOMINAL_SLEEP)
            If TimeoutExpired(wait, TIMEOUT_WAIT_WRITEPACKET) Then Return -2
        End While

        Me.OutPacketSeqNo += 1
        If Me.OutPacketSeqNo > 250 Then Me.OutPacketSeqNo = 1
        panid = Me.FlipHexOrder(Me.IntToHex(DEFAULT_PANID, 4))
        'parameter

        sLen = Me.IntToHex(PayLoad.Length + 1, 2)

        'data
        sData = Me.StrToHex(PayLoad)

        ' Layout: length (payload + 1, two hex digits), fixed flags, byte-swapped PAN id,
        ' addressing mode, own then client address, PAN id, sequence number and payload hex.
        ' Example: "si" gives length "03" and data "7369".
        sParams = "+MDAR=" & sLen & _
                    "000101" & _
                            panid & _
                            "0303" & _
                            Me.OwnMACAddress & Me.ClientAddress & _
                            panid & _
                            Me.IntToHex(Me.OutPacketSeqNo, 2) & _
                            sData

        ''sync overhead needed by our dll's algorithm and timing
        sParams &= Me.IntToHex(Me.OutPacketSeqNo, 2)

        result = 0
        Me.DebugOut("Payload", "Out: [" & PayLoad.Replace(vbNewLine, "") & "]")

        ' A packet is retried only while the MDAC failed but the follow-up MSTR was acknowledged,
        ' up to five attempts in all.
        Dim attempt As Integer = 0
        Do
            ok = False
            attempt += 1
            Me.LastResponseHeader = ""

            Dim MsduAttempt As Integer
            ' Asks the dongle for a handle up to three times. A six-character reply starting
            ' "004C" supplies the handle in its last two characters.
            For MsduAttempt = 1 To 3

                Me.SendZigBeeCommand("+MGTR=4C", "MGTC")
                resp = Me.GetZigBeeResponse("MGTC")

                If resp.Length = 6 AndAlso Left(resp, 4) = "004C" Then
                    Me.ExpectedMsduHandle = Right(resp, 2)
                    ' Setting the counter to 0 before Exit For marks success; a loop that runs out
                    ' leaves it at 4.
                    MsduAttempt = 0
                    Exit For
                End If
            Next

            If MsduAttempt > 0 Then
                If APP_MODE = APPMODES.INTERNAL Then MsgBox("Failed to establish msduHandle")
                result = 0
                Exit Do

            Else
                If Me.ExpectedMsduHandle <> "" Then

                    Me.MDACActive = True
                    Me.ResponseMDAC = False

                    Me.SendZigBeeCommand(sParams, "MDAC")
                    Dim w As Long = 0
                    ' Waits until HandleMDAC on the processing thread clears the handle, or until
                    ' the acknowledge timeout passes.
                    While Me.ExpectedMsduHandle <> "" And Not TimeoutExpired(w, TIMEOUT_ZIGBEE_ACK)
                        Threading.Thread.Sleep(0)
                    End While

                    If Me.ResponseMDAC Then
                        result = 1
                    Else
                        result = 0
                        ok = True

                        Dim AckAttempt As Integer
                        ' After a failed MDAC, MSTR with the handle must be answered "004C" before
                        ' another attempt. Three unanswered tries end the send.
                        For AckAttempt = 1 To 3
                            Me.SendZigBeeCommand("+MSTR=4C" & Me.ExpectedMsduHandle, "MSTC")
                            resp = Me.GetZigBeeResponse("MSTC")
                            If resp = "004C" Then
                                AckAttempt = 0
                                Exit For
                            End If
                        Next
                        If AckAttempt > 0 Then
                            result = 0
                            Exit Do
                        End If

                    End If

                Else
                    result = 0 '' means no RF Data Reception ACK was given

                End If

            End If
        Loop While ok And attempt < 5
        ' Still being flagged for retry after the last attempt means the packet was never
        ' confirmed.
        If ok Then
            result = 0
        End If

        Threading.Interlocked.Exchange(exclusiveBlock, 0)
        Return result
    End Function

    ''' <summary>
    ''' The byte range is decoded with AscEncoding and sent through the string Write.
    ''' </summary>
    Public Function Write(ByRef Bytes() As Byte, Offset As Integer, Count As Integer) As Integer Implements IZigBee.Write
        Dim s As String

        On Error Resume Next
        s = AscEncoding.GetString(Bytes, Offset, Count)

        Return Me.Write(s, True)
    End Function

    ''' <summary>
    ''' Scales the last MDAI link-quality byte to 0..1 against 230 and caps it; for example 240
    ''' reports 1.0. Updated stays Date.MinValue until the first message.
    ''' </summary>
    Public Sub GetLinkQuality(ByRef LinkQuality As Double, ByRef Updated As DateTime) Implements IZigBee.GetLinkQuality
        LinkQuality = LinkQualityValue / MAX_LINK_QUALITY
        If LinkQuality > 1.0 Then LinkQuality = 1.0
        Updated = Me.LinkQualityTime
    End Sub

    ''' <summary>
    ''' Counts characters of decoded payload in RecvBuffer; an error gives 0.
    ''' </summary>
    Public Function BytesToRead() As Integer Implements IZigBee.BytesToRead
        On Error GoTo ExitSub

        Return Me.RecvBuffer.Length

ExitSub:
    End Function

    ''' <summary>
    ''' Returns "" when stopped, after a handover, or when nothing new has arrived.
    ''' </summary>
    Private Function GetData() As String
        Dim ret As String = ""

        On Error GoTo ExitSub
        If Not Me.LocalIsRunning Or Me.HandoverZigBee Then Return ""

        If Me.HasNewData Then
            ' The listener pauses reading the port while the buffer is taken.
            Me.HoldReception = True
            If Me.RecvBuffer.Length > 0 Then
                ret = Me.TakeRecvBuffer()
            End If
            Me.HoldReception = False
        End If

ExitSub:
        Return ret
    End Function

    Public Function ReadExisting() As String Implements IZigBee.ReadExisting
        Return Me.GetData()
    End Function

    Public Function GetOwnAddress() As String
        'mac address
        Return Me.OwnMACAddress
    End Function

    Public Function GetClientAddress() As String
        Return Me.ClientAddress
    End Function

    Public Function IsClientConnected() As Boolean Implements IZigBee.IsClientConnected
        Return Me.IsConnected
    End Function

    Private Sub DebugOutLoops(ByVal header As String, Optional ByVal msg As String = "")
    End Sub

    ''' <summary>
    ''' Writes one tab-separated line to the debug output, with CR and LF in the message turned into
    ''' spaces.
    ''' </summary>
    Private Sub DebugOut(ByVal header As String, Optional ByVal msg As String = "")
        On Error Resume Next
        If header Is Nothing Then header = ""
        msg = msg.Replace(vbLf, " ").Replace(vbCr, " ")
        msg = "CZigBee" & vbTab & header & vbTab & msg
        Debug.WriteLine(msg)
    End Sub

#Region "tools"

    ''' <summary>
    ''' minLen below 0 becomes 2 and above 9 becomes 8. Example: IntToHex(11, 2) gives "0B", and
    ''' IntToHex(9504, 4) gives "2520".
    ''' </summary>
    Private Function IntToHex(ByVal value As Integer, Optional ByVal minLen As Integer = 2) As String
        Dim ret As String
        If minLen < 0 Then minLen = 2
        If minLen > 9 Then minLen = 8
        Try
            ret = Format(value, "X" & minLen)
        Catch ex As Exception
            ret = ""
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Encodes with AscEncoding, two upper-case hex digits per byte; "si" gives "7369".
    ''' </summary>
    Private Function StrToHex(ByVal str As String) As String
        Dim i As Integer
        Dim b() As Byte
        Dim ret As String

        On Error Resume Next
        ret = ""
        b = AscEncoding.GetBytes(str)
        For i = 0 To b.Length - 1
            ret &= Format(b(i), "X2")
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Reads whole pairs only, so an odd trailing digit is ignored and input shorter than 2 gives
    ''' "".
    ''' </summary>
    Private Function HexToStr(ByVal hexString As String) As String
        Dim i As Integer
        Dim b() As Byte

        On Error Resume Next
        If hexString.Length < 2 Then Return ""

        i = (hexString.Length \ 2) - 1
        If i < -1 Then Return ""        'hex string is invalid

        ReDim b(i)
        For i = 0 To b.Length - 1
            b(i) = Convert.ToByte(hexString.Substring(i * 2, 2), 16)        'convert base 16 string into byte
        Next

        Return AscEncoding.GetString(b)
    End Function

    ''' <summary>
    ''' Reverses the order of the two-character pairs, for example "2520" into "2025", which turns a
    ''' hex number into little-endian byte order.
    ''' </summary>
    Private Function FlipHexOrder(ByVal data As String) As String
        Dim i As Integer
        Dim j As Integer
        Dim ret As String

        On Error Resume Next
        ret = ""
        j = data.Length - 2
        For i = 0 To data.Length - 1 Step 2
            ret &= data.Substring(j - i, 2)
        Next

        Return ret
    End Function

#End Region

    Public Property ConnectToDetectedClient As Boolean Implements IZigBee.ConnectToDetectedClient
        Get
            Return LocalConnectToDetectedClient
        End Get
        Set
            LocalConnectToDetectedClient = Value
        End Set
    End Property

    Public Property FilterDetectedSerialNumber As String Implements IZigBee.FilterDetectedSerialNumber
        Get
            Return LocalFilterDetectedSerialNumber
        End Get
        Set
            LocalFilterDetectedSerialNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty address means no client. HandlePDAI then accepts new devices and HandleMDAI drops
    ''' incoming messages.
    ''' </summary>
    Public Property ClientAddress As String Implements IZigBee.ClientAddress
        Get
            Return LocalClientAddress
        End Get
        Set
            LocalClientAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads true after a handover even though the threads have stopped. Setting it writes
    ''' LocalIsRunning directly, so false stops both loops.
    ''' </summary>
    Public Property IsRunning As Boolean Implements IZigBee.IsRunning
        Get
            Return (LocalIsRunning Or HandoverZigBee)
        End Get
        Set
            LocalIsRunning = Value
        End Set
    End Property

    Public ReadOnly Property HandoverZigBee() As Boolean Implements IZigBee.HandoverZigBee
        Get
            Return Me.LocalHandoverZigbee
        End Get
    End Property


End Class
