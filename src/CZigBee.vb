Option Compare Binary
Option Explicit On
Option Strict Off

''' <summary>
''' A listening thread moves complete serial lines into ZigBeeInbox. A processing thread hands each
''' "+TAG=data" line to HandleResponse. Callers poll LastResponseHeader, ZigBeeInbox and RecvBuffer,
''' which are shared through plain flags.
''' </summary>
Public Class CZigBee
    Implements IZigBee

    '===============================================================
    ' CZigBee   - Manages communication with serial port and ZigBee interface
    '           - ZigBee actions: search for, and access registered client devices
    '           - ZigBee addresses = device serial numbers (4 digits)
    '           - Methods provided are to implement the Serial Port Communication interface
    '===============================================================


    Private thListen As System.Threading.Thread
    Private thProcessing As System.Threading.Thread
    Private Const CRC16_STANDARD_POLYNOMIAL As UShort = 32773
    Private Const CRC16_CHECKSUM_INITIALVALUE As UShort = 0
    Private Const DEFAULT_BAUDRATE As Integer = 115200
    Private Const DEFAULT_PANID As Integer = 9504
    Private DEFAULT_CHANNEL As Integer = 11
    Private Const VDS_DEVICEID As String = "zth0.0"
    Private Const BROADCAST_MSG As String = "[VDS3000"                                              ' Broadcast to ZigBee devices
    Private Const BROADCAST_REPLY As String = "[[zth0.0]]"                                          ' Reply to Zigbee BROADCAST_MSG
    Private ComPort_Name As String
    Private ComPort_Baudrate As Integer
    Private ComPort As IO.Ports.SerialPort = Nothing
    Private DeviceSerialNo As String
    Private USBDeviceId As String
    Friend OwnMACAddress As String
    Friend LocalClientAddress As String
    Private IsConnected As Boolean
    Private RegisteredClients() As String = {}
    Private RegisteredClientsIndex As Integer = 0
    Private RecentlyRegisteredClients() As String = {}
    Private LinkQualityValue As Integer = 0
    Private LinkQualityTime As DateTime = DateTime.MinValue

    Public LocalConnectToDetectedClient As Boolean = False
    Public LocalFilterDetectedSerialNumber As String = ""

    Private HoldReception As Boolean
    Private OutPacketSeqNo As Integer
    Private LastResponseHeader As String
    Private LastResponseData As String
    Private HasNewData As Boolean
    Private RecvBuffer As String
    Private ZigBeeInbox As String
    Private IsInboxInCriticalSection As Boolean
    Private ReadOnly InboxLock As New Object
    Private ReadOnly RecvBufferLock As New Object
    Private IsClearBufferFlagged As Boolean = False
    Private TimeoutCounter As Integer
    Private debugBreak As Boolean = False
    Private StackCounter As Integer
    Private TimeOutZigbeeAck As Single = 1.0
    Friend TimeOutDeviceAck As Single = 1.0
    Private LocalIsRunning As Boolean
    Private Const TIMEOUT_ZIGBEE_ACK As Single = 1                      ' Single. Time-out in secs for ZigBee Ack from Send
    Private Const TIMEOUT_DEVICE_ACK_SHORT As Single = 0.5              ' Single. Time-out in secs for VDS Device Ack from Send - MDAR command
    Private Const TIMEOUT_DEVICE_ACK_LONG As Single = 1                 ' Single. Time-out in secs for VDS Device Ack from Send - MDAR command
    Private Const MAX_PACKET_RETRIES = 5

    ''' <summary>
    ''' -1 means no packet has been received yet. Ids are two hex digits.
    ''' </summary>
    Private LastRecvPacketId As Integer = -1

    '----------------------------------------------------------------------------------------------------------
    ' Constructor - C of SPCP-connection
    '------------------------------------------------------------------------------------------------------------
    Public Sub New(ComPortName As String, DevSerialNo As String, Optional ComBaudRate As Integer = DEFAULT_BAUDRATE)

        ComPort_Name = ComPortName
        ComPort_Baudrate = ComBaudRate
        LocalIsRunning = False
        OutPacketSeqNo = 0
        StackCounter = 0
        IsInboxInCriticalSection = False
        IsConnected = False
        LastRecvPacketId = -1
        ' An empty array, so Array.IndexOf and the loops work before the first registration.
        ReDim RegisteredClients(-1)
        DeviceSerialNo = DevSerialNo
        ' An empty serial number makes StartNetwork use broadcast discovery instead of unicast.
        If DeviceSerialNo Is Nothing Then DeviceSerialNo = ""
    End Sub

    Public Sub New(ByRef ZigBeeSrc As CZigBeeV2)

        ' With the port already set, ListeningThread skips opening one, and Initialize(True) skips
        ' the dongle set-up commands.
        ComPort = ZigBeeSrc.ComPort

        Initialize(True)

        ' These fields are copied after Initialize, because Initialize clears the address, MAC and
        ' connection state.
        DeviceSerialNo = ZigBeeSrc.DeviceSerialNo
        LocalClientAddress = ZigBeeSrc.LocalClientAddress
        TimeOutDeviceAck = ZigBeeSrc.TimeOutDeviceAck
        OwnMACAddress = ZigBeeSrc.OwnMACAddress
        IsConnected = ZigBeeSrc.IsClientConnected()

    End Sub

    Public Sub setChannel(ByVal channel As Integer) Implements IZigBee.setChannel
        ' The new channel is used on the next StartNetwork, from Initialize or ResetConnection.
        DEFAULT_CHANNEL = channel    ' neu 29/8/20 alle ZigBee channels können eingestellt werden
    End Sub

    '--------------------------------------------------------------------------------------------------
    ' Close  - Closes serial connection
    '--------------------------------------------------------------------------------------------------
    Public Sub Close() Implements IZigBee.Close

        LocalIsRunning = False
        ' Gives both loops, which sleep 10 ms per pass, time to see the cleared flag before they
        ' are aborted.
        System.Threading.Thread.Sleep(100)

        If Not thListen Is Nothing Then
            Try
                thListen.Abort()
                thListen = Nothing
            Catch ex As Exception
                '... continue...
            End Try
        End If

        If Not thProcessing Is Nothing Then
            Try
                thProcessing.Abort()
                thProcessing = Nothing
            Catch ex As Exception
                '... continue...
            End Try
        End If

        If Not ComPort Is Nothing Then
            Try
                ComPort.Close()
                ComPort = Nothing
            Catch ex As Exception
                '... continue...
            End Try
        End If
    End Sub

    Public Function Open() As Integer Implements IZigBee.Open

        ' Open always starts from a closed state, so threads and port are never doubled.
        If LocalIsRunning Then Close()
        Return Initialize()

    End Function

    '-----------------------------------------------------------------------------------------------------------
    ' ListeningThread  - background thread function
    '               - constantly reads from Zigbee serial port into buffer
    '-----------------------------------------------------------------------------------------------------------
    Private Sub ListeningThread()
        Dim newRecvBuffer As String
        Dim tempRecvBuffer As String
        Dim tempIdx As Integer
        Dim tmpStr As String

        '---Initialise:---
        If ComPort Is Nothing Then
            LocalIsRunning = False
            Try
                ' No parity and 8 data bits; the stop bits keep their default.
                ComPort = New IO.Ports.SerialPort(ComPort_Name, ComPort_Baudrate, IO.Ports.Parity.None, 8)
                ComPort.Open()
                ComPort.RtsEnable = True
            Catch ex As Exception
                AppMsgBox("Error connecting to ZigBee at ComPort: " & ComPort_Name & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "")
                GoTo end_of_thread
            End Try

            Try
                ' Anything already pending at the port is discarded before the loop starts.
                newRecvBuffer = ComPort.ReadExisting()
            Catch ex As Exception
                '(Ignore)
            End Try
        End If

        LocalIsRunning = True
        RecvBuffer = ""
        tempRecvBuffer = ""
        HasNewData = False
        HoldReception = False
        TimeoutCounter = 0
        ZigBeeInbox = ""
        IsInboxInCriticalSection = False

        '---Run while:---
        While True

            If HoldReception = True Then
                '-Do nothing
            Else

                ' Read incoming data into newRecvBuffer
                '---------------------------------------
                newRecvBuffer = ""

                Try
                    newRecvBuffer = ComPort.ReadExisting()
                Catch ex As Exception
                    ' A read failure, such as a removed dongle, ends the listener and clears
                    ' LocalIsRunning.
                    Exit While
                End Try

                If newRecvBuffer.Length > 0 Then
                    tempRecvBuffer &= newRecvBuffer
                    TimeoutCounter = 0
                    DebugOut("Recv:", newRecvBuffer)
                End If

                '---Process temp buffer-------------
                If tempRecvBuffer.Length > 0 And IsInboxInCriticalSection = False Then
                    ' If ReadInbox holds the flag, nothing is moved now; the text stays in
                    ' tempRecvBuffer and is tried again on the next 10 ms pass.
                    SyncLock InboxLock
                    IsInboxInCriticalSection = True
                    ' InStrRev gives the 1-based start of the last CR LF. For "AB" & vbCrLf & "C"
                    ' it returns 3, so "AB" goes to the inbox and "C" waits in tempRecvBuffer for
                    ' the rest of its line. Only complete lines ever reach ZigBeeInbox.
                    tempIdx = InStrRev(tempRecvBuffer, vbCrLf)
                    If tempIdx > 0 Then
                        newRecvBuffer = tempRecvBuffer.Substring(0, tempIdx - 1)
                        tempRecvBuffer = tempRecvBuffer.Substring(tempIdx + 1)
                        ' Batches are joined with CR LF so that ProcessResponse can split the
                        ' inbox back into single lines.
                        ZigBeeInbox &= IIf(ZigBeeInbox.Length > 0, vbCrLf, "") & newRecvBuffer
                    End If
                    IsInboxInCriticalSection = False
                    End SyncLock
                End If

                DebugOutLoops("ThListen", "Running...")
            End If


            '---Exit condition:---
            If LocalIsRunning = False Then
                Exit While
            End If
            TimeoutCounter += 1

            System.Threading.Thread.Sleep(10)

        End While
end_of_thread:
        LocalIsRunning = False
        System.Threading.Thread.CurrentThread.Abort()

    End Sub

    '---------------------------------------------------------------------------
    Private Function ReadInbox() As String
        ' Waits while the listening loop is appending, then takes the whole inbox and leaves it
        ' empty.
        While IsInboxInCriticalSection = True
            System.Threading.Thread.Sleep(10)
        End While
        Dim Result As String
        SyncLock InboxLock
        IsInboxInCriticalSection = True
        If ZigBeeInbox Is Nothing Then ZigBeeInbox = ""
        Result = ZigBeeInbox
        ZigBeeInbox = ""
        IsInboxInCriticalSection = False
        End SyncLock

        Return Result

    End Function

    '-----------------------------------------------------------------------------------------------------------
    ' ProcessingThread  - background thread function
    '               - constantly checks zigbee inbox for any responses, processes incoming data
    '-----------------------------------------------------------------------------------------------------------
    Private Sub ProcessingThread()
        Dim DataFromInbox As String
        Dim cnt As Integer
        '---Run while:---

        While True

            If LocalIsRunning = False Then
                Exit While
            End If

            ' Read incoming data from zigBeeInbox
            '-------------------------------------

            DataFromInbox = ReadInbox()
            If DataFromInbox.Length > 0 Then
                ProcessResponse(DataFromInbox)
            End If

            System.Threading.Thread.Sleep(10)
            cnt += 1
            DebugOutLoops("ThProcess", "Running...")
        End While

        LocalIsRunning = False
        System.Threading.Thread.CurrentThread.Abort()

    End Sub

    '-----------------------------------------------------------------------------------------------------------
    ' Initialize &
    ' ListeningThread  - background thread function
    '               - constantly reads from Zigbee serial port into buffer
    '-----------------------------------------------------------------------------------------------------------

    Public Function Initialize(Optional ByVal DongleAlreadyInitialised As Boolean = False) As Integer

        DebugOut("Initializing")

        If Not thListen Is Nothing Then
            If thListen.IsAlive = True Then
                Close()
            End If
        End If

        Try
            thListen = CreateThread(AddressOf ListeningThread)
        Catch ex As Exception
            GoTo end_of_init
        End Try

        Try
            thListen.Start()
        Catch ex As Exception
            GoTo end_of_init
        End Try

        System.Threading.Thread.Sleep(1000)

        '<<< here we have to wait untill backgound running >>>
        While thListen.IsAlive = True
            ' The listener sets LocalIsRunning only after the port is open. If it dies first, the
            ' flag stays False and the test below fails.
            If LocalIsRunning = True Then Exit While
            DebugOutLoops("ThInit", "Waiting...")
        End While

        If LocalIsRunning = False Then
            AppMsgBox("Could not access Zigbee device at port: " & ComPort_Name, MsgBoxStyle.Critical, "")
            GoTo end_of_init
        End If

        ' The processing thread starts only now, because it exits as soon as it sees
        ' LocalIsRunning False.
        Try
            thProcessing = CreateThread(AddressOf ProcessingThread)
        Catch ex As Exception
            GoTo end_of_init
        End Try

        Try
            thProcessing.Start()
        Catch ex As Exception
            GoTo end_of_init
        End Try

        Dim dummy As String
        ' Reset after the threads are up and before the first command, so a stale state is never
        ' read.
        USBDeviceId = ""
        LocalClientAddress = ""                         ' neu 29/8/20
        IsConnected = False
        OwnMACAddress = ""
        OutPacketSeqNo = 0
        StackCounter = 0
        LastRecvPacketId = -1

        ' True only from the CZigBeeV2 constructor, where the dongle and network are already set
        ' up.
        If DongleAlreadyInitialised = False Then

            '+++ Get device address from USB dongle to check responsetag +++
            ' http://www.cooking-hacks.com/zigbit-802-15-4-development-module-datasheet

            SendZigBeeCommand("+DVRR", "DVRC")
            dummy = GetZigBeeResponse()

            ' USBDeviceId is only set by a DVRC response. If it is still empty, the dongle did not
            ' answer.
            If USBDeviceId = "" Then
                AppMsgBox("Failed to communicate with the zigbee USB dongle." & vbCrLf & vbCrLf & "The attached device at port '" & ComPort_Name & "' is either not a ZigBee device or it has not been activated." & vbCrLf & vbCrLf & "If you are sure that a ZigBee USB dongle is connected to " & ComPort_Name & " then please remove it and then insert it back into the USB port, and then try connecting again.", MsgBoxStyle.Critical, "Cannot communicate using zigbee")
                GoTo end_of_init
            End If

            '(add more initialization commands to initialize network here)

            SendZigBeeCommand("+DMCR", "")
            dummy = GetZigBeeResponse()

            StartNetwork(DEFAULT_CHANNEL, DEFAULT_PANID)

        End If

        Return 1

end_of_init:
        Call Close()
        Return -1

    End Function

    Public Sub ResetConnection()
        LocalClientAddress = ""
        IsConnected = False
        OutPacketSeqNo = 0
        DebugOut("Connection reset")
        ' The sequence number starts over and the client address is cleared before the network
        ' restarts.
        StartNetwork(DEFAULT_CHANNEL, DEFAULT_PANID)
    End Sub


    '------------------------------------------------------------------------------------------------------------
    ' SendZigBeeCommand - sends a command to ZigBee serial port
    '       - cmd           : Command
    '       - ResponseTag   : Response to wait for
    '       - ProcessCmd    : True = place command in response-buffer for processing on return
    '------------------------------------------------------------------------------------------------------------
    Private Function SendZigBeeCommand(ByVal cmd As String, ByVal AckResponseTag As String, Optional ByVal ProcessCmd As Boolean = False) As Integer
        Dim InboxLen As Integer
        Dim TmrCounter As Integer
        Dim SendCnt As Integer

        If LocalIsRunning = False Then Return 0
        If ComPort Is Nothing Then
            Exit Function
        End If

        InboxLen = ZigBeeInbox.Length
        ' TmrCounter is not reset on a resend, so the 400 ticks of 5 ms (about 2 s) are shared
        ' across all attempts.
        TmrCounter = 0
        LastResponseHeader = ""
        SendCnt = 0

        While True

            SendCnt += 1
            LastResponseHeader = ""
            LastResponseData = ""

            DebugOut("Sent:", cmd)

            Try
                ComPort.Write(cmd & vbCrLf)
            Catch ex As Exception
                Return -1
            End Try

            ' response detection with 2 seconds timeout: 
            ' Execute Do... Loop Until of while condition is True
            ' False: change possible only through BG-receiving data
            ' True:  return  from SendZigBeeCommand(..)
            While (InboxLen = ZigBeeInbox.Length)
                ' The wait ends as soon as the inbox length changes or any response has been
                ' handled, not necessarily the expected one. The tag check below decides whether
                ' it was the right one.
                If LastResponseHeader <> "" Then Exit While
                TmrCounter += 1
                If TmrCounter > 400 Then Exit While
                System.Threading.Thread.Sleep(5)
                DebugOutLoops("SendCmd", "Waiting...")
            End While

            If AckResponseTag.Length > 0 Then
                '---Wait until we actually received the response:---
                If WaitUntilReceived(AckResponseTag) = False Then
                    ' At most four sends are made. LaunchNotResponding runs after the second and
                    ' third failed waits, and the loop also stops when
                    ' CheckAbortConnectionRequested returns True.
                    If SendCnt < 4 Then
                        If SendCnt > 1 Then
                            LaunchNotResponding()
                        End If
                        If CheckAbortConnectionRequested(Nothing) Then
                            Exit While
                        End If
                    Else
                        Exit While                    ' return from function if maximum connection attempts exceeded
                    End If
                Else
                    Exit While
                End If
            Else
                Exit While
            End If

        End While

        ' Returns -2 once the fourth send was reached, -1 if writing to the port failed, and 0
        ' when not running or without a port.
        If SendCnt >= 4 Then
            Return -2
        End If

        Return 1

    End Function

    '-------------------------------------------------------------------------------------------------------------
    ' ProcessResponse - interpret incoming serial port data
    '-------------------------------------------------------------------------------------------------------------
    Public Sub ProcessResponse(ByVal ResponseString As String)

        On Error Resume Next

        ' - interpret every ResponseString-line starting with +
        ' - hand over in Response header (command) and  Response data (parameters)

        Dim crlfIdx As Integer

        If ResponseString Is Nothing Then Exit Sub
        If ResponseString.Length = 0 Then Exit Sub

        ' split responsestring to multiple lines
        '----------------------------------------
        Dim rsLines() As String
        rsLines = Split(ResponseString, vbCrLf)

        Dim rsLine As String
        Dim rsHeader As String
        Dim rsData As String
        Dim loopIdx As Integer
        Dim paramIdx As Integer

        For loopIdx = 0 To rsLines.Length - 1

            rsLine = rsLines(loopIdx)

            If rsLine.Length > 0 Then
                If rsLine.Substring(0, 1) = "+" Then
                    ' invoke handle_response for single line:
                    ' ---------------------------------------
                    DebugOut("Proc:", rsLine)
                    ' paramIdx must be greater than 0, so a line like "+=x" is ignored. The header
                    ' excludes the "+": "+DVRC=12 AB" gives header "DVRC" and data "12 AB".
                    paramIdx = rsLine.IndexOf("=")  ' substr upto =
                    If paramIdx > 0 Then
                        rsHeader = rsLine.Substring(1, paramIdx - 1)
                        rsData = rsLine.Substring(paramIdx + 1)
                        ' 1st '=': search for 2nd '=' to see if multiple tags are sent in 1 line
                        If rsData.IndexOf("=") >= 0 Then
                            ' A line whose data contains a second "=" is skipped entirely rather
                            ' than split.
                            Continue For
                        Else
                            HandleResponse(rsHeader, rsData)
                        End If

                    End If
                End If
            End If

            ' HandlePDAI sets this through ClearBuffer after a registration; the remaining lines
            ' of this batch are then dropped.
            If IsClearBufferFlagged = True Then
                IsClearBufferFlagged = False
                Exit For            ' IsClearbuffer detects buffer clearance by a search function, and
                ' no continued processing of data is needed ...
            End If

        Next
    End Sub


    '--- Handle response contents by tag:

    Private Sub HandleResponse(ByVal header As String, ByVal data As String)
        On Error Resume Next

        header = header.ToUpper
        ' StackCounter never goes below 0.
        StackCounter -= 1
        If StackCounter < 0 Then StackCounter = 0
        ' SendZigBeeCommand, WaitUntilReceived and GetZigBeeResponse poll LastResponseHeader, so
        ' every handled line signals that a response arrived, whatever its tag.
        LastResponseHeader = header
        LastResponseData = data

        Select Case header

            Case "DVRC" : StripDeviceID(data)
            Case "DGMC" : StripOwnAddress(data)
            Case "DMCC" : StripOwnAddress(data)
            Case "PDAI" : HandlePDAI(data)          ' unknown network data    ??
            Case "MDAI" : HandleMDAI(data)          ' unknown network data    ??
            Case "MDAC" :                           ' Network acknowledge code
            Case "MSTC" :
            Case "MSRC" :                           ' neu 29/8/20
                ' OK
            Case Else : DebugOut("? " & header, data)
        End Select
    End Sub

    Private Sub StripDeviceID(ByVal data As String)
        If data Is Nothing Then Exit Sub

        Dim spaceIdx As Integer
        spaceIdx = data.IndexOf(" ")
        ' Keeps the text before the first space, so "12AB 3" becomes "12AB". A leading space keeps
        ' the whole text.
        If spaceIdx > 0 Then data = data.Substring(0, spaceIdx)

        USBDeviceId = data
        DebugOut("USB Device ID:", USBDeviceId)

    End Sub

    Private Sub StripOwnAddress(ByVal data As String)
        If data Is Nothing Then Exit Sub
        OwnMACAddress = data
        DebugOut("Own MAC:", OwnMACAddress)
    End Sub

    Private Sub HandlePDAI(ByVal data As String)
        ' VDS3000 broadcasts received after sending "+MDAR=.." BroadcastMsg are stripped and processed here

        ' ///VDS3000>|> + PDAI=0000 DCB202 0013A2004138C815 56430D5B5641313031303030315D3B53
        ' ///ZigBee<|< + PDAI=0000 DCB202 0013A2004138C813 0D5D

        ' PDAI head length = 36/20 (sep. with: using ROC type.[]...)
        ' PDAI aligned format length = 52 (whole line)
        ' ex.:    + PDAI=0000 DCB2     02 00 00 00000000  5B5B30345D2E5B5D3B5D3D30 xxxxx 0D5D
        ' Tail /following data: 0D5D = stop param. /unknown/ params

        Dim tempText As String
        Dim SerialNumber As String
        Dim SourceID As String
        Dim DestinationID As String
        Dim PayLoadHex As String
        Dim PayLoadASC As String
        Dim CScolumn As String
        Dim broadcastMsgASC As String
        Dim CRC16nibbles As String
        ' For example, "[ABC v1.2]; SN=1234; P=2" matches with serialnumber "1234". The "; P="
        ' part is optional and the version must be digits, a dot and digits.
        Dim reg_expr As New Text.RegularExpressions.Regex("\[(?<title>[^\s]+)\s+v(?<version>\d+\.\d+)\];\s*SN=(?<serialnumber>\w*\d+)(;\s*P=(?<protocol>\d+))?")
        ' wgl.: http://www.codeproject.com/Articles/9099/The-Minimum-You-Need-to-Know-About-Regular-Expres

        On Error Resume Next

        ' Broadcasts are only evaluated while no client address is set; during a connection they
        ' are ignored.
        If LocalClientAddress.Length > 0 Then
            Exit Sub ' neu 29/8/20  LocalClientAddress ist jetzt immer leerer String

        Else
            ' Get: 4 ret. Spaces for - Broadcastmessage
            '-------------------------------------------

            If data Is Nothing Then Exit Sub
            ' Shorter lines cannot hold the fixed fields read below.
            If data.Length < 48 Then Exit Sub

            tempText = data.Substring(8, 4)             ' Blocks:       0000
            SerialNumber = data.Substring(12, 16)       ' Serial Number:    
            SourceID = data.Substring(28, 16)           ' Source ID/MAC:
            ' The CS column runs from offset 44 to 10 characters before the end. With 100
            ' characters of data that is characters 44 to 89, which is 46 hex digits.
            CScolumn = data.Substring(44, data.Length - 44 - 4 - 4 - 2) ' CS column 32, Tail 4, Last 2  (Controlstring column of incoming broadcast message)
            broadcastMsgASC = data.Substring(data.Length - 6 - 4, 2) ' neu 29/8/20 CRC16-nibbles of incoming broadcast CS column

            PayLoadASC = HexToStr(CScolumn)

            DebugOut("Payload", "In: [" & PayLoadASC & "]")

            ' Handle V1/V2 Segment - neu 29/08/20
            '----------------------------------------
            Dim matchUnit As Text.RegularExpressions.Match
            matchUnit = reg_expr.Match(PayLoadASC)

            If matchUnit.Success Then
                ' neu 29/08/20
                RegisterClient(matchUnit.Groups.Item("serialnumber").Value, SourceID)
                ' Discards all unread inbox text and stops ProcessResponse from handling the rest
                ' of the current batch.
                ClearBuffer()

            End If

        End If

    End Sub

    Private Sub RegisterClient(ByVal SerialNumber As String, ByVal SourceID As String, Optional ByVal RegisteredViaDetection As Boolean = True)

        Dim tempText As String
        Dim clientUnit As Integer
        Dim i As Integer

        ' Entries are stored as "serial|sourceID", and ConnectToClient relies on exactly one "|".
        tempText = SerialNumber & "|" & SourceID    ' try to find previously saved Zigbit with Serial and sourceID
        clientUnit = Array.IndexOf(RegisteredClients, tempText)

        If clientUnit = -1 Then

            ' search for previously saved Zigbit with same Serial
            For i = 0 To RegisteredClients.Length - 1
                ' The first entry starting with the serial number gets the new source ID, so a
                ' device keeps one entry when its radio address changes.
                If RegisteredClients(i).StartsWith(SerialNumber) Then
                    RegisteredClients(i) = tempText         ' update Zigbit ID on resave 
                    Exit For
                End If
            Next

            ' Without a match the loop ends with i = Length (also for an empty array), and only
            ' then is a new entry added.
            If i = RegisteredClients.Length Then
                AppendText(RegisteredClients, tempText, True)    '(add to registered client list) - save Zigbit 1st time
            End If

        End If

        '-Also, keep track of all 'recently' registered clients for discovery purposes:
        If RegisteredViaDetection = True Then
            ' RecentlyRegisteredClients keeps each serial number once until
            ' ReturnRecentlyRegisteredDevices takes the list.
            clientUnit = Array.IndexOf(RecentlyRegisteredClients, SerialNumber)
            If clientUnit = -1 Then
                AppendText(RecentlyRegisteredClients, SerialNumber, True)
            End If
        End If

        ' Auto-connect happens only for detected devices. An empty filter accepts any serial
        ' number.
        If (RegisteredViaDetection And LocalConnectToDetectedClient = True) Then
            If LocalFilterDetectedSerialNumber.Length = 0 Or LocalFilterDetectedSerialNumber = SerialNumber Then
                ConnectToClient(SerialNumber)           ' automatically connect to registered client during open()
            End If
        End If

    End Sub

    Public Function ReturnNextDiscoveredDevice() As String Implements IZigBee.ReturnNextDiscoveredDevice
        ' 12/07/16: added in new support for client network discovery

        Static activeDetection As Boolean = False
        Dim newDevice As String = ""
        Dim device() As String

        ' The Static flag returns "" for a call that overlaps one already inside this method.
        If activeDetection = True Then
            Return ""
        Else
            activeDetection = True
            ' Each registered entry is returned once, in list order. After the end, "" is
            ' returned.
            If RegisteredClientsIndex < RegisteredClients.Length Then
                device = Split(RegisteredClients(RegisteredClientsIndex), "|")
                newDevice = device(0)
                RegisteredClientsIndex += 1
            End If

            activeDetection = False
        End If
        Return newDevice
    End Function

    Public Function ReturnRecentlyRegisteredDevices() As String() Implements IZigBee.ReturnRecentlyRegisteredDevices
        ' 12/07/16: added in new support for client network discovery

        Dim devices() As String = RecentlyRegisteredClients
        ' The list is handed over and replaced by an empty array, so each detection is reported
        ' once.
        ReDim RecentlyRegisteredClients(-1)

        Return devices

    End Function

    Public Function ConnectToClient(ByVal SerialNumber As String) As Boolean Implements IZigBee.ConnectToClient

        'this function will search for the specified serial number and connect:
        Dim device() As String
        Dim i As Integer
        Dim ret As Integer
        Dim clientRegistered As Boolean = False
        Dim reply As String

        ' Cleared first so that the auto-connect in RegisterClient fires only once.
        LocalConnectToDetectedClient = False

        For i = 0 To RegisteredClients.Length - 1
            device = Split(RegisteredClients(i), "|")
            ' Entries without exactly one "|" are skipped.
            If device.Length = 2 Then
                If device(0) = SerialNumber Then
                    ' StartNetwork re-registers this entry, so the client survives a network
                    ' restart.
                    ZigBee_PrevConnectedRegisteredClient = RegisteredClients(i)
                    LocalClientAddress = device(1)

                    ' neu 29/8/20
                    SendZigBeeCommand("+MSTR=5100", "MSTC")

                    DebugOut("Connected to:", LocalClientAddress)

                    reply = BROADCAST_REPLY
                    Write(reply)

                    ' Set after the MSTR command and the reply write without checking their
                    ' results.
                    IsConnected = True
                    clientRegistered = True
                    Exit For
                End If
            End If
        Next
        Return clientRegistered
    End Function

    Private Function WaitUntilReceived(ByVal strFind As String) As Boolean
        Dim tmrCount As Integer
        Dim TmrFinalCount As Integer 'ok only for div IntervalTimer = 20 ms:
        Dim originalInterval As Double = 0.01 '(s)
        Dim errFlag As Boolean = False
        Dim dataFound As Boolean

        On Error Resume Next

        If strFind = "MDAI" Then
            If TimeOutDeviceAck = 0 Then
                TmrFinalCount = 0
            Else
                If originalInterval = 0 Then originalInterval = 0.02
                ' Number of 10 ms polls: 1.0 s gives 100 and 0.5 s gives 50. With a time-out of 0,
                ' the strings are checked exactly once.
                TmrFinalCount = CInt(TimeOutDeviceAck / originalInterval)
            End If
        Else
            If TimeOutZigbeeAck = 0 Then
                TmrFinalCount = 0
            Else
                If originalInterval = 0 Then originalInterval = 0.02
                TmrFinalCount = CInt(TimeOutZigbeeAck / originalInterval)
            End If
        End If

        tmrCount = 0
        dataFound = False

        While True
            DebugOutLoops("WaitUntilReceived", "Running...")
            ' Both the raw inbox and LastResponseHeader are checked, because the processing thread
            ' may already have taken the line out of the inbox.
            If Not ZigBeeInbox Is Nothing Then
                If ZigBeeInbox.Length > 0 Then
                    If (ZigBeeInbox.IndexOf(strFind) >= 0) Then
                        dataFound = True
                        Exit While
                    End If
                End If
            End If

            If LastResponseHeader = strFind Then
                dataFound = True
                Exit While
            End If

            '-Check counter (timeout):
            tmrCount += 1

            If tmrCount > TmrFinalCount Or CheckAbortConnectionRequested(Nothing) Then
                Exit While
            End If
            System.Threading.Thread.Sleep(CInt(originalInterval * 1000))

        End While

        Return dataFound

    End Function

    Private Sub HandleMDAI(ByVal data As String)
        ' VDS3000 broadcasts received after sending "+MDAR=.." BroadcastMsg are stripped and processed here

        ' ///VDS3000>|> + MDAI=0000 9504 004138C81500 1414 0D5D5B475B302E505D3B0000 xxxxx 0D5D
        ' ///ZigBee<|< + MDAI=0000 9504 004138C81500 1414 0D5D

        ' MDAI head length = 52/16 (sep. with: using ROC type.[]...)
        ' MDAI aligned format length = 64 (whole line)

        On Error Resume Next

        ' Without a client address every data frame is ignored, including its acknowledgement.
        If LocalClientAddress = "" Then Exit Sub

        Dim tempText As String
        Dim panID As String
        Dim destinationId As String
        Dim sourceId As String
        Dim TypeID As String
        Dim dataLen As String
        Dim PayLoadHex As String
        Dim PayLoadASC As String
        Dim linkQuality As String
        Dim infoASC As String
        Dim crc16nibbles As String
        Dim crc16bytes As UShort
        Dim crc16string As String

        panID = data.Substring(8, 4)
        destinationId = data.Substring(16, 16)
        sourceId = data.Substring(32, 16)
        TypeID = data.Substring(48, 4)                          ' Not used....
        ' Two hex digits give 0..255. GetLinkQuality divides by 255, so "C8" (200) reports about
        ' 0.78.
        linkQuality = data.Substring(54, 2)
        LinkQualityValue = CInt("&H" & linkQuality)
        LinkQualityTime = Now
        infoASC = data.Substring(56)
        ' MDAR=len 03 0001  00 4138 C8150000 0303 00000000000F0F 

        ' neu 29/8/20
        '------------
        If infoASC.Length > 5 Then
            ' The last six characters of infoASC are two hex digits (crc16nibbles) followed by
            ' four (dataLen). For "4142" & "07" & "1A2B", the id is 7, dataLen is "1A2B" and the
            ' payload hex is "4142", which is "AB".
            crc16nibbles = infoASC.Substring(infoASC.Length - 6, 2)
            dataLen = infoASC.Substring(infoASC.Length - 4, 4)
            infoASC = infoASC.Substring(0, infoASC.Length - 6)
        Else
            Exit Sub
        End If

        PayLoadASC = HexToStr(infoASC)

        If PayLoadASC.Length > 0 Then
            Dim PrevPackID As Integer = -1
            PrevPackID = CInt("&H" & crc16nibbles)
            ' A frame with the same id as the last accepted one is acknowledged again but not
            ' appended to RecvBuffer twice. The check only runs for a non-empty payload.
            If LastRecvPacketId = PrevPackID Then
                DebugOut("Detected duplicate packet: " & CStr(PrevPackID))
                ' Acknowledge received packet and exit 
                SendAck(Convert.ToByte(crc16nibbles, 16), dataLen)         ' neu 29/8/20
                Exit Sub
            End If

        End If

        ' The CRC is computed over the decoded text, not the hex, and compared as four upper-case
        ' hex digits with dataLen.
        crc16bytes = GetCRC16(PayLoadASC)
        crc16string = IntToHex(crc16bytes, 4)

        ' Only the data is dropped for another destination; the acknowledgement below is still
        ' sent. A CRC mismatch returns before that point, so no acknowledgement is sent for it.
        If destinationId = LocalClientAddress Then                                   ' neu 29/8/20

            '----- Bad Data: Payload does not match stated CRC16-nibbles ----
            If crc16string <> dataLen Then
                ' Not acknowledged: Do NOT send ack
                If PayLoadASC.Length > 0 Then DebugOut("CRC ERR", dataLen & " != " & crc16string)
                Exit Sub
            End If

            If PayLoadASC.Length = 0 Then Exit Sub  ' string empty - nothing to handle

            LastRecvPacketId = CInt("&H" & crc16nibbles)

            DebugOut("Data:", PayLoadASC.Replace(vbCr, "").Replace(vbLf, ""))

            Threading.Monitor.Enter(RecvBufferLock)
            HasNewData = True
            RecvBuffer &= PayLoadASC
            Threading.Monitor.Exit(RecvBufferLock)

        End If

        '---Acknowledge received packet
        SendAck(Convert.ToByte(crc16nibbles, 16), dataLen)

    End Sub

    Private Sub ClearBuffer()
        DebugOut("Buffer cleared")

        Dim discardData As String = ReadInbox()
        IsClearBufferFlagged = True

    End Sub

    Private Sub StartNetwork(ByVal channel As Integer, ByVal panid As Integer)
        On Error Resume Next
        Dim Cmd As String
        Dim response As String
        Dim result As Integer

        '------------------------------------------------------------------------------------------------------------------------
        ' Zigbee ATMEL AT86RF230 (Hardware)
        ' API Zigbee    (http://www.digi.com/support/kbase/kbaseresultdetl?id=1902)

        ' Cmd:  "+MSRR=" -       PID  AChannel  FID  PAN ID  RA   RSS
        ' Head: "+MSRR="  -  01000000  0F   0000000000000000  1414 0D0D = ID + Channel + Filtb.ID
        ' aligned format length = 40

        ' RA LSu 2 bytes reserved address (0x0F 0x0F = no reserved)
        ' RSS 2 bytes False Positive Rate Maximum Acceptable (allowing max. false positive detection)
        '------------------------------------------------------------------------------------------------------------------------

        '+++ Save the current client +++
        If ZigBee_PrevConnectedRegisteredClient.Length > 0 Then
            ' RegisteredViaDetection False keeps the saved client out of the recent list and away
            ' from auto-connect.
            Dim device() As String = Split(ZigBee_PrevConnectedRegisteredClient, "|")
            RegisterClient(device(0), device(1), False)
        End If

        Cmd = "+MSTR=530000"
        SendZigBeeCommand(Cmd, "MSTC")
        response = GetZigBeeResponse()

        ' The PAN ID goes little-endian: 9504 is "2520", flipped to "2025". Channel 11 gives "0B",
        ' so the command becomes "+MSRR=01000000" & "2025" & "0B" & "00000000000F0F".
        Cmd = "+MSRR=01000000" & FlipHexOrder(IntToHex(panid, 4)) & IntToHex(channel, 2) & "00000000000F0F"

        ' ====> Set PANID and CHANNEL
        SendZigBeeCommand(Cmd, "")
        response = GetZigBeeResponse()

        Cmd = "+MSTR=00" & IntToHex(channel, 2)
        SendZigBeeCommand(Cmd, "MSTC")
        response = GetZigBeeResponse()

        If DeviceSerialNo.Length = 0 Then
            ' ----> Broadcast! (receive any response) (discovery mode)
            Cmd = "+MSTR=5101"
            SendZigBeeCommand(Cmd, "MSTC")
            response = GetZigBeeResponse()

        Else
            ' ----> Unicast and verify communication!

            LocalClientAddress = GetMacFromSerial(DeviceSerialNo)
            ' The short device time-out makes each probe fail fast; the long one is restored after
            ' the loop.
            TimeOutDeviceAck = TIMEOUT_DEVICE_ACK_SHORT

            If LocalClientAddress.Length > 0 Then

                ' This loop has no attempt limit. It ends only when reply data has arrived, an
                ' abort is requested or LocalIsRunning turns False.
                While LocalIsRunning

                    result = WritePacket(BROADCAST_REPLY)
                    If result = 1 Then

                        '+++ Make VDS3000 echo a simple password for connection verification +++
                        '(164 represents the active too; 82 represents Passive tool)

                        result = WritePacket("si")
                        If result = 1 Then

                            ' Only text that has reached RecvBuffer counts as a reply.
                            If BytesToRead() > 0 Then
                                IsConnected = True
                                Exit While
                            End If
                        End If

                    End If

                    If CheckAbortConnectionRequested(Nothing) Then Exit While

                    Threading.Thread.Sleep(50)

                End While
                TimeOutDeviceAck = TIMEOUT_DEVICE_ACK_LONG

            End If

        End If

    End Sub

    Private Function GetMacFromSerial(ByVal serialNo As String) As String
        If serialNo Is Nothing Then Return ""
        If serialNo.Length = 0 Then Return ""
        Dim i As Integer
        ' A non-numeric serial number gives "", which leaves StartNetwork without a unicast
        ' address.
        Try : If Not IsNumeric(serialNo) Then Return ""
        Catch ex As Exception : Return "" : End Try
        Try : i = CInt(serialNo)
        Catch ex As Exception : Return "" : End Try
        ' "1234" is 1234 = &H4D2, so IntToHex gives "04D2" and the flip gives "D204". The result
        ' is "D204004138C81500".
        serialNo = FlipHexOrder(IntToHex(i, 4))
        Return serialNo & "004138C81500"
    End Function

    '-------------------------------------------------------------------------------------------------------------------
    ' CalculateCRC 
    '-------------------------------------------------------------------------------------------------------------------
    Private Function crc16_shiftbyte(ByVal currentchecksum As UShort, ByVal data As Byte) As UShort
        On Error Resume Next

        Dim bitnum As Int16
        Dim msb As UShort
        Dim datamask As Byte

        For bitnum = 7 To 0 Step -1

            ' The top bit is captured before the shift, because the shift discards it. VB shifts
            ' do not raise overflow.
            msb = currentchecksum And &H8000         ' Isolate most significant bit
            currentchecksum <<= 1                    ' Shift left

            ' Data bits are fed most significant first into the low end of the register.
            datamask = CByte(1 << (bitnum And 7))   ' Set bit mask

            If (data And datamask) <> 0 Then
                currentchecksum = currentchecksum Or &H1US      ' If new bit is nonzero, set LSB
            End If

            If msb <> 0 Then
                ' &H8005, applied whenever a 1 was shifted out.
                currentchecksum = currentchecksum Xor CRC16_STANDARD_POLYNOMIAL    ' If msb is nonzero, performn XOR
            End If

        Next bitnum

        Return currentchecksum

    End Function

    Private Function GetCRC16(ByVal PayLoad As String) As UShort
        On Error Resume Next
        Dim PayLoadV() As Byte    'Byte array for Payload
        Dim CheckSum As UShort
        Dim i As Integer
        Dim j As Integer

        ' With an initial value of 0 this call still returns 0. An empty payload therefore yields
        ' 0, which is "0000".
        CheckSum = crc16_shiftbyte(CRC16_CHECKSUM_INITIALVALUE, 0)
        PayLoadV = AscEncoding.GetBytes(PayLoad)

        '-Do a checksum (CRC) calc. over the entire packet
        For i = 0 To PayLoadV.Length - 1
            CheckSum = crc16_shiftbyte(CheckSum, PayLoadV(i))
        Next i

        '-return checksumresult 
        Return CheckSum

    End Function

    '-------------------------------------------------------------------------------------------------------------
    ' Write - generic function to send data of length < 80
    '-------------------------------------------------------------------------------------------------------------
    Public Function Write(ByRef PayLoad As String, Optional ByVal IsFromThread As Boolean = True) As Integer Implements IZigBee.Write
        On Error Resume Next
        Dim idx As Integer
        '/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-//-/-/-/-/-/-/-/-/-/-/-/-/-/
        '/
        ' ---  Wrapper Function write string data smaller > packet size hence data needs to be device into smaller peices of size < 80
        ' ---  neu 29/8/20
        '/
        '/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/-/.-/-/-
        ' no packet data to write
        If PayLoad Is Nothing Then Return 0
        If PayLoad.Length = 0 Then Return 0

        ' send each data smaller than packet size independantly
        '------------------------------------------------------
        Dim chunkSize = 80 ' size of packet
        Dim chunk As String
        Dim dataLen As Integer = 0
        Dim bytesSent As Integer
        ' Chunks are taken at offsets 0, 80, 160 and so on. For 200 characters the chunks are 80,
        ' 80 and 40, where the last one is shortened by the check below. A payload of exactly 80
        ' characters goes through the chunk branch as a single chunk.
        Do
            If PayLoad.Length < chunkSize Then
                bytesSent = WritePacket(PayLoad, IsFromThread)
                dataLen += PayLoad.Length
            Else
                If (dataLen + chunkSize) > PayLoad.Length Then
                    chunkSize = PayLoad.Length - dataLen
                End If
                chunk = PayLoad.Substring(dataLen, chunkSize)
                bytesSent = WritePacket(chunk, IsFromThread)
                ' A chunk is retried once here, on top of WritePacket's own retries.
                If bytesSent < 1 Then                           'neu 5.3.20
                    bytesSent = WritePacket(chunk, IsFromThread)
                End If
                dataLen += chunkSize
            End If
        Loop Until dataLen >= PayLoad.Length
        ' Only the result of the last chunk is returned.
        Return bytesSent
    End Function

    '-------------------------------------------------------------------------------------------------------------
    ' GetLinkQuality - link quality (0..1) of the last received frame and the time it was received
    '-------------------------------------------------------------------------------------------------------------
    Public Sub GetLinkQuality(ByRef LinkQuality As Double, ByRef Updated As DateTime) Implements IZigBee.GetLinkQuality
        ' Until the first MDAI frame this reports 0, with a time of DateTime.MinValue.
        LinkQuality = LinkQualityValue / 255
        Updated = LinkQualityTime
    End Sub


    '-------------------------------------------------------------------------------------------------------------------
    ' ------------------ WritePacket - function to send data of length < 80 -----------------------------------------
    '-------------------------------------------------------------------------------------------------------------------
    Private Function WritePacket(ByRef PayLoad As String, Optional ByVal IsFromThread As Boolean = True) As Integer
        If LocalIsRunning = False Then Return 0
        If PayLoad Is Nothing Then Return 0
        If PayLoad.Length = 0 Then Return 0
        On Error Resume Next

        Dim Cmd As String
        Dim destAddress As String
        Dim CRC16b As UShort
        Dim CRC16a As String
        Dim PayLoadHex As String
        Static IsSending As Boolean = False
        Dim OutRetryNo As Integer

        WritePacket = 0

        ' No packet data, should not happen.
        If PayLoad.Length = 0 Then
            WritePacket = WritePacket
        End If
        ' calculate crc for data of small enough length to be processed whole packet
        IsSending = True

        '+++ Calculate the crc16 nibbles value using original message +++
        CRC16b = GetCRC16(PayLoad)

        If PayLoad.Length > 80 Then
            CRC16b = CRC16b
        End If

        '+++ Note: 250 is max, as only one byte is available, must loop back
        OutPacketSeqNo += 1
        ' Keeps the number in 1..250, so it always fits two hex digits (250 = "FA").
        If OutPacketSeqNo > 250 Then OutPacketSeqNo = 1

        destAddress = FlipHexOrder(IntToHex(DEFAULT_PANID, 4))        ' neu FlipHexOrder adjusts Endianess
        CRC16a = IntToHex(CRC16b, 4)

        Cmd = "+MDAR="                                          ' Head copy 19
        ' The length byte is the payload length plus 3; a full 80-character chunk gives "53" and
        ' "si" gives "05". IntToHex does not truncate, so a payload over 252 characters would
        ' widen this field.
        Cmd &= IntToHex(PayLoad.Length + 3, 2)                  ' Length = Data message length + 3
        Cmd &= "000100"                                         ' Unknown(2) + Direct transmission(2)
        Cmd &= destAddress                                      ' Destination ID (replace by PDAI Source ID -  16 2s)
        Cmd &= "0303"                                           '0E 4201 41 89 4138 151D00 1414 95AC= KOMPLEM-Frame
        Cmd &= OwnMACAddress                                  ' Source ID (replace by PDAI Destination ID -  16 1s)
        Cmd &= LocalClientAddress
        Cmd &= destAddress                                      ' PANID (same m-order as Serial No)
        ' The sequence number appears both before and after the payload hex.
        Cmd &= IntToHex(OutPacketSeqNo, 2)

        ' Note simple command: 300D00 43550D5B475B302E505D3B5D3D30 3030330D

        ' Note advanced command: 540D00| 01000000 FF 0000000000000000 1414 0D0D|0401145 5645315F
        '    63757272616E745F63616C69627261755F312E6D63365F56445333335A 2E6C6620320D0D206B3  4|4851
        ' From VDS = 540D00 43550D5B475B302E505D3B0000075D3D30 3030330D  5 6445  315F
        '          = 540D00 4352    /5B4D43445D0D5B475B302E505D3B0000075D3D  3030382E3630312E303030375D0D5D

        ' Independent from GetFromZigBeeInbox
        Cmd &= StrToHex(PayLoad)
        Cmd &= IntToHex(OutPacketSeqNo, 2)

        ' Checksum at end of the command
        Cmd &= CRC16a

        ' Cmd is built once before this loop, so every resend carries the same sequence number and
        ' CRC. This is what lets the receiving side treat a repeat as a duplicate.
        OutRetryNo = 0

        While (True)

            DebugOut("Payload", "Out: [" & PayLoad.Replace(vbCrLf, "") & "]")

            LastResponseHeader = ""

            '---Send the message
            SendZigBeeCommand(Cmd, "MDAC")

            ' SendZigBeeCommand only waits for the dongle's MDAC. Delivery counts only once an
            ' MDAI frame has arrived.
            If WaitUntilReceived("MDAI") = False Then

                If CheckAbortConnectionRequested(Nothing) = True Then
                    Return 0
                End If

                OutRetryNo += 1
                ' With MAX_PACKET_RETRIES = 5, the packet is sent at most six times: the first
                ' send plus five retries.
                If OutRetryNo <= MAX_PACKET_RETRIES Then
                    DebugOut("OutRetryNo:", OutRetryNo.ToString)
                Else
                    Exit While
                End If

            Else
                GoTo ProcessWrite_End
            End If

        End While

        LaunchNotResponding()
        IsSending = False
        Return 0

ProcessWrite_End:
        IsSending = False
        WritePacket = 1

    End Function

    Public Function Write(ByRef Bytes() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Integer Implements IZigBee.Write
        On Error Resume Next
        Dim PayLoad As String = AscEncoding.GetString(Bytes, Offset, Count)
        Return Write(PayLoad, False)
    End Function

    Private Sub SendAck(ByVal PackID As Integer, ByVal crc16Value As String)
        On Error Resume Next

        Dim cmd As String
        Dim destAddress As String

        ' Activate sending of Acknowledgement  for sent frames (previously 0x01)
        '-----------------------------------------------------------------------
        destAddress = FlipHexOrder(IntToHex(DEFAULT_PANID, 4))
        ' An acknowledgement is a frame with an empty payload (length byte 03) that repeats the
        ' packet id and echoes the received dataLen in place of a CRC.
        cmd = "+MDAR=" & "03000100" & destAddress & "0303" & OwnMACAddress & LocalClientAddress & destAddress & IntToHex(PackID, 2)
        cmd &= IntToHex(PackID, 2) & crc16Value
        SendZigBeeCommand(cmd, "")

    End Sub

    Private Function GetZigBeeResponse() As String

        If LocalIsRunning = False Then Return ""

        On Error Resume Next
        Dim tmr As Single
        Dim ret As String
        Dim value As String
        tmr = 0
        ret = ""
        value = ""
        LastResponseHeader = ""
        LastResponseData = ""

        ' Waits up to about 50 × 10 ms (0.5 s). Since LastResponseHeader is cleared above, a
        ' response handled before this call is not returned.
        Do
            If LastResponseHeader <> "" Then
                Return LastResponseData
            Else
                tmr += 1
                System.Threading.Thread.Sleep(10)
                DebugOutLoops("GetResponse", "Running...")
            End If
        Loop Until tmr > 50
        Return ""

    End Function

    Public Function BytesToRead() As Integer Implements IZigBee.BytesToRead
        On Error Resume Next
        If RecvBuffer Is Nothing Then Return 0
        ' Counts characters of received payload text that have not been delivered yet, not bytes
        ' waiting at the port.
        Return RecvBuffer.Length
    End Function

    Private Function GetData() As String

        On Error Resume Next

        If LocalIsRunning = False Then Return ""

        Dim value As String
        Dim tmr As Single
        value = ""
        tmr = 0
        ' Waits up to about 60 × 5 ms for data, then hands over the whole RecvBuffer at once and
        ' empties it.
        Do
            If HasNewData Then

                ' Pauses the serial reads of the listening loop while the buffer is taken.
                HoldReception = True

                If RecvBuffer.Length > 0 Then
                    Threading.Monitor.Enter(RecvBufferLock)
                    value = RecvBuffer
                    RecvBuffer = ""
                    HasNewData = False
                    Threading.Monitor.Exit(RecvBufferLock)
                    HoldReception = False
                    Exit Do
                Else
                    HoldReception = False
                End If

            End If

            tmr += 1      ' Time in 5s/1000ms (using 2 bytes = [before "connected" stage])
            System.Threading.Thread.Sleep(5)
            DebugOutLoops("GetData", "Running...")
        Loop Until tmr > 60

        Return value

    End Function

    Public Function ReadExisting() As String Implements IZigBee.ReadExisting
        Return GetData()
    End Function

    Public Function GetOwnAddress() As String
        Return OwnMACAddress
    End Function

    Public Function GetClientAddress() As String
        Return LocalClientAddress

    End Function

    Public Function IsClientConnected() As Boolean Implements IZigBee.IsClientConnected
        Return IsConnected
    End Function


    '-------------------------------------------------------------------------------------------------------------------
    ' Output functions -  to debug and system message on second monitor during development
    '-----------------------------------------------------------------------------------------------------
    Private Sub DebugOutLoops(ByVal header As String, Optional ByVal msg As String = "")
    End Sub

    Private Sub DebugOut(ByVal header As String, Optional ByVal msg As String = "")
        On Error Resume Next
        If header Is Nothing Then header = ""
        msg = msg.Replace(vbLf, " ").Replace(vbCr, " ")
        msg = "CZigBee" & vbTab & header & vbTab & msg
        Debug.WriteLine(msg)
    End Sub

    ' ----------------------------------------------------------------------------------------------
    ' Data conversion functions: To/From Hexadecimal
    ' ---------------------------------------------------------------------------------------------
    ' Radix conversion: Hex to Dec and vice versa
    '  -                 Byte Array to HexString, HexString to Byte Array,  ASCII to Byte ...
    ' ---------------------------------------------------------------------------------------------

    Private Function IntToHex(ByVal value As Integer, Optional ByVal minLen As Integer = 2) As String
        ' A minLen of 9 is kept and values above 9 become 8. Longer values are never cut: 300 with
        ' "X2" gives "12C".
        If minLen < 0 Then minLen = 2
        If minLen > 9 Then minLen = 8
        Try : Return Format(value, "X" & minLen)
        Catch ex As Exception : Return "" : End Try
    End Function

    Private Function StrToHex(ByVal str As String) As String
        On Error Resume Next

        Dim i As Integer
        Dim ret As String
        Dim enc() As Byte
        ret = ""

        ' Each byte becomes two upper-case hex digits, so "AB" becomes "4142".
        enc = AscEncoding.GetBytes(str)
        For i = 0 To enc.Length - 1
            ret &= Format((enc(i)), "X2")
        Next i

        Return ret

    End Function

    Private Function HexToStr(ByVal hexString As String) As String
        On Error Resume Next

        If hexString.Length < 2 Then Return ""
        ' With an odd length the last hex digit is ignored, so "414" gives "A".
        Dim l As Integer = (hexString.Length \ 2) - 1
        If l < -1 Then Return ""

        Dim asc(l) As Byte
        Dim i As Integer

        For i = 0 To asc.Length - 1
            asc(i) = Convert.ToByte(hexString.Substring(i * 2, 2), 16)
        Next

        Return AscEncoding.GetString(asc)

    End Function

    Private Function FlipHexOrder(ByVal data As String) As String
        On Error Resume Next
        Dim i As Integer
        Dim ret As String = ""
        Dim l As Integer
        ' The byte pairs are reversed, so "04D2" becomes "D204". Input is expected to have an even
        ' length.
        l = data.Length - 2
        For i = 0 To data.Length - 1 Step 2
            ret &= data.Substring(l - i, 2)
        Next
        Return ret
    End Function

    ' -------------------------------------------------------------------------------------------------
    ' Properties - for public variables defined in interface 
    '-------------------------------------------------------------------------------------------------

    '--------------------------------------------------------------------------------------- Own and Client Address read access
    Public Property ClientAddress As String Implements IZigBee.ClientAddress
        Get
            Return LocalClientAddress
        End Get
        Set(ByVal Value As String)
            ' Setting this to "" makes HandlePDAI accept broadcasts and HandleMDAI ignore data
            ' frames.
            LocalClientAddress = Value
        End Set
    End Property

    Public Property ConnectToDetectedClient As Boolean Implements IZigBee.ConnectToDetectedClient
        Get
            Return LocalConnectToDetectedClient
        End Get
        Set(ByVal Value As Boolean)
            LocalConnectToDetectedClient = Value
        End Set
    End Property

    Public Property FilterDetectedSerialNumber As String Implements IZigBee.FilterDetectedSerialNumber
        Get
            Return LocalFilterDetectedSerialNumber
        End Get
        Set(ByVal Value As String)
            LocalFilterDetectedSerialNumber = Value
        End Set
    End Property

    Public Property IsRunning As Boolean Implements IZigBee.IsRunning
        Get
            Return LocalIsRunning
        End Get
        Set(ByVal Value As Boolean)
            ' Setting False ends both background loops.
            LocalIsRunning = Value
        End Set
    End Property

    Public ReadOnly Property HandoverZigBee As Boolean Implements IZigBee.HandoverZigBee
        Get
            ' As CZigBee is the embodiment of the older ZigBee protocols, the object cannot be handedover to the new
            ' class CZigBeeV2 which is used for the latest VDS devices...
            Return False
        End Get
    End Property

End Class
