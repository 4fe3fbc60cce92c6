Option Explicit On

''' <summary>
''' Inline 845 device class, built like CInline846 on the command tables of modInline845.
''' <para>Frame (all multi-byte values big-endian):</para>
''' <para>Request: NumberOfNullsToPrepend bytes 00, then the header 02, slave address, master
''' address (hex 11), command (CMD845), data length n (0-255), H1, H2; when n &gt; 0 the data block
''' follows: n data bytes, D1, D2.</para>
''' <para>Reply: header 06, master address, slave address, response code (ABUS845), data length n,
''' H1, H2; when n &gt; 0: n data bytes, D1, D2. n must equal ResponseDataLength845 of the code
''' (any n for -1). A code with no row there (A_RALM) is an unsolicited frame and is passed over.
''' A NAK is a reply whose code is an error code (A_UERR, A_PERR, A_CKER, A_ORNG, A_ILVL, A_CLER,
''' A_PSER with n = 0; A_AJER, A_AMDM with any n); after A_CKER the master resends.</para>
''' <para>H1 H2 and D1 D2 are the zeroing bytes of CInline846.CalculateChecksum (two running
''' sums modulo 255) over the 5 header bytes and over the n data bytes; summing a block with its
''' two check bytes gives 0 and 0.</para>
''' <para>Slave address 0 addresses any device; the first reply's slave address is then kept.
''' Each packet is sent up to MaxCountBurstPacket times, IntervalSendByte ms between bytes and
''' IntervalBurst ms between copies, until reply bytes arrive; the device may answer every copy
''' (CooldownReceiveBuffer drops the extra replies).</para>
''' <para>Data: A_RRT1 = 4-byte SDWORD scaled by 10^decimals (ReturnCommandScale: 2 for
''' pressures, temperatures and C_RVC1/C_RVC2 volts, 4 for C_RFPV, C_RZCF, C_RCFC, C_RUVSF and
''' the other factors, 0 for volumes and counts); every read not named below answers A_RRT1, a
''' command it lacks A_UERR (the Supports* flags probe C_RPRS, C_RUVL2, C_RFPV, C_RZCF); A_RCLK = 00
''' ss mm hh DD MM YY in BCD (year 20YY); A_RSTR = format byte + 16 characters, NUL padded.
''' C_RSNM, C_RVRS ("model version", e.g. "845 V2.10"; a model containing 909 is Is909) and
''' C_RSTR (data: string ID) answer A_RSTR; C_RCLK answers A_RCLK; C_WSTR data = string ID, format byte, 16 characters; C_WCLK
''' data = the 7 clock bytes; C_WPWD data = the password characters; C_CPRES data = point (0 zero,
''' 1 span), SDWORD pressure, SDWORD transducer maximum; C_CTEMP data = 0, SDWORD temperature;
''' other writes = parameter bytes then SDWORD; writes answer A_WACK. C_RIMP flags: 1 psi, 2 °F,
''' 4 ft³, 8 gauge pressure.</para>
''' <para>Profile: C_RMSZ = number of records; C_RPMEM data = SDWORD first record (0 = oldest),
''' count (1-8) answers A_RPMEM with count records of 31 bytes: clock (7), temp, press, uncorr,
''' corr, CH2 uncorr, CH2 corr (SDWORD each, scaled as C_RTMP, C_RPRS, C_RUVL). Event log: C_RNLOG
''' = number of entries; C_RLOG data = UNSHORT index (0 = oldest) answers A_RLOG: UNSHORT log
''' number, clock (7), status (ELOG_STATUS_845), code, SDWORD value.</para>
''' </summary>
Public Class CInline845
    Implements IGasMeter, modGlobal.ITextValueProvider

    Private Const FORMAT_DATE_TIME_INLINE As String = "d MMM yyyy, HH:mm:ss"

    Private Const DEFAULT_MAX_COUNT_INVALID_DATA As Integer = 2
    Private Const DEFAULT_MAX_COUNT_INVALID_CRC As Integer = 5
    Private Const DEFAULT_MAX_COUNT_NO_RESPONSE As Integer = 2

    ''' <summary>
    ''' The only 845 rate in the code (the experimental RS232 branch of ConnectToDevice).
    ''' </summary>
    Private Const DEFAULT_BAUD_RATE As Integer = 2400
    Private Const CHAR_START_OF_MESSAGE_FROM_SLAVE As Byte = &H6
    Private Const CHAR_START_OF_MESSAGE_FROM_MASTER As Byte = &H2
    ''' <summary>
    ''' Start byte, two addresses, command or response code, data length and two check bytes.
    ''' </summary>
    Private Const HEADER_LENGTH As Integer = 7
    Private Const STRING_LENGTH As Integer = 16
    Private Const PROFILE_RECORD_SIZE As Integer = 31
    Private Const PROFILE_RECORDS_PER_REQUEST As Integer = 8

    Private Packer As New CPacketPacker(True)

    Public Enum EnumIntTypes
        SDWORD
        UNSHORT
        UCHAR
        SCHAR
    End Enum

    ''' <summary>
    ''' One cached reply. Commands is the key: the command followed by its parameter bytes.
    ''' </summary>
    Private Structure StructCommandResponse
        Dim Commands() As CMD845
        Dim ResponseCode As Byte
        Dim ResponseData() As Byte
        Dim ErrorMessage As String
        Dim ReturnCodeSendCommand As Integer
    End Structure

    Private Structure StructTextValueProviderEntryData
        Dim Command As CMD845
        Dim ReturnUnits As Boolean
        Dim TextValueProvider As CTextValueProvider
    End Structure

    Private Structure CInline845GlobalData
        Dim ID As String
        Dim SerialNumber As String
        Dim FirmwareVersion As String
        Dim InstrumentTypeName As String
        Dim MaintainOpenConnection As Boolean
        Dim CommStream As CComStream
        Dim CommStreamShared As CComStream
        Dim ComPort As String
        Dim CommChannel As CComStream.Channels
        Dim ModemDialin As String
        Dim ModemInitString As String
        Dim NetworkHost As String
        Dim NetworkPort As String
        Dim AddressMaster As Byte
        Dim AddressSlave As Byte
        Dim IsConnected As Boolean
        Dim PermissionsChanged As Boolean
        Dim intProgressOn As Integer
        Dim ConnectTimePC As Date
        Dim ConnectTimeDevice As Date
        ''' <summary>
        ''' The device clock minus the PC clock, in ticks.
        ''' </summary>
        Dim DeviceTimeOffset As Long
        Dim ErrorMessage As String
        Dim StatusDownload As String
        Dim TimeoutFirstResponse As Single
        Dim TimeoutNoResponse As Single
        Dim IsBusy As Boolean
        Dim EmptyData() As Byte
        Dim LastDownloadDate As Date
        Dim DownloadCancelRequested As Boolean
        Dim CommandResponseCache() As StructCommandResponse
        Dim TextValueProviderEntries() As StructTextValueProviderEntryData
        Dim AuthenticationRequired As Boolean
        Dim MaxPressureTransducer As Double

        'Burst transmission settings:
        Dim IntervalSendByte As Integer 'ms between sent bytes
        Dim IntervalBurst As Integer 'ms between copies of a packet
        Dim MaxCountBurstPacket As Integer 'copies of a packet before only waiting
        Dim NumberOfNullsToPrepend As Byte
        Dim LockIntervals As Boolean

        'Figures of the last SendCommand:
        Dim CountBurst As Integer
        Dim CountInvalidCRC As Integer
        Dim CountInvalidCRCData As Integer
        Dim CountInvalidData As Integer
        Dim CountNoResponse As Integer
        Dim CountAttemptSendCommand As Integer
        Dim CountReceivedBytesFlushed As Integer
        ''' <summary>
        ''' Set when the last command sent extra copies whose replies may still arrive.
        ''' </summary>
        Dim CooldownPending As Boolean
    End Structure

    Private GlobalData As CInline845GlobalData

    Private LocalTaskScheduler As New CTaskScheduler

    ''' <summary>
    ''' Only stores settings; nothing is opened until Connect. A CommStreamShared that is
    ''' supplied is used as it is and kept open (MaintainOpenConnection True).
    ''' </summary>
    Public Sub New(ByVal ComPortName As String, Optional ByVal ModemDialin As String = "", Optional ByVal ModemInitString As String = "", Optional ByVal CommStreamShared As CComStream = Nothing, Optional ByVal NetworkHost As String = "", Optional ByVal NetworkPort As String = "")
        With GlobalData
            .ID = ""
            .SerialNumber = ""
            .FirmwareVersion = ""
            .InstrumentTypeName = ""
            .AddressMaster = &H11
            .AddressSlave = 0 'Any device; taken from the first reply

            .ModemDialin = ModemDialin
            .ModemInitString = ModemInitString
            .NetworkHost = NetworkHost
            .NetworkPort = NetworkPort
            .CommStream = Nothing

            .MaintainOpenConnection = False
            If Not (CommStreamShared Is Nothing) Then
                .CommStream = CommStreamShared
                .CommStreamShared = CommStreamShared
                .MaintainOpenConnection = True

                .CommChannel = .CommStream.CurrentChannelType
                .ComPort = ComPortName
                If ComPortName.Length = 0 And (Not .CommStream Is Nothing) AndAlso Not (.CommStream.CommPort Is Nothing) Then .ComPort = .CommStream.CommPort.PortName
            Else
                .ComPort = ComPortName
                If .ModemDialin.Length > 0 Then
                    .CommChannel = CComStream.Channels.MODEM
                ElseIf frmMain.tbConType.SelectedTab.Text = "Network" Then
                    .CommChannel = CComStream.Channels.NETWORK
                Else
                    .CommChannel = CComStream.Channels.RS232
                End If
            End If

            'Timeouts in seconds: first byte, then silence once a reply has started
            If .CommChannel = CComStream.Channels.MODEM Then
                .TimeoutFirstResponse = 5
                .TimeoutNoResponse = 15
            ElseIf .CommChannel = CComStream.Channels.NETWORK Then
                .TimeoutFirstResponse = 5
                .TimeoutNoResponse = 5
            Else
                .TimeoutFirstResponse = 1
                .TimeoutNoResponse = 1
            End If

            ' The example of the special config string (frmDevicesSummary) gives these values.
            .IntervalSendByte = 10
            .IntervalBurst = 800
            .MaxCountBurstPacket = 10
            .NumberOfNullsToPrepend = 2
            .LockIntervals = False

            .IsConnected = False
            .PermissionsChanged = False
            .intProgressOn = 0
            .ErrorMessage = ""
            .StatusDownload = ""
            .IsBusy = False
            ReDim .EmptyData(-1)
            ReDim .CommandResponseCache(-1)
            .TextValueProviderEntries = {}
            .LastDownloadDate = #12:00:00 AM#
            .DownloadCancelRequested = False
            .AuthenticationRequired = False
        End With
    End Sub

    ''' <summary>
    ''' Return codes as CInline846.Connect: 1 connected; -1 no port or host; -2 the channel could
    ''' not be opened; -3 detection, the serial number check or the time read failed; -4 no
    ''' channel type. BareBones only detects the device and reads its serial number.
    ''' </summary>
    Public Function Connect(Optional ByVal ExpectedSerialNumber As String = "", Optional ByVal BareBones As Boolean = False) As Integer
        Dim Result As Integer
        Dim response As Integer
        Dim strErrorMessage As String = ""
        Dim ResponseCode As Byte
        Dim ResponseData() As Byte = {}
        Dim Value As Object = Nothing
        Dim TextParts() As String

        'Make sure that connection is closed
        Disconnect()

        boolAbortConnection = False
        boolCancelRequested = False

        With GlobalData
            HasError = False
            ReDim .CommandResponseCache(-1)

            If .CommChannel <> 0 Then
                If .ComPort.Length > 0 Or .NetworkHost.Length > 0 Then

                    .CommStream = .CommStreamShared
                    If (.CommStream Is Nothing) Then .CommStream = New CComStream(.ComPort, "", "", .ComPort, .ModemDialin, .ModemInitString, 0, .NetworkHost, .NetworkPort)

                    If Not .MaintainOpenConnection Then
                        .CommStream.Close()
                        .CommStream.BaudRateRS232 = DEFAULT_BAUD_RATE
                        response = .CommStream.Open(.CommChannel, 1)
                    ElseIf .CommStream.IsRunning() Then
                        response = 1
                    Else
                        response = -1
                    End If

                    If response = 1 Then
                        Result = -3

                        'Detect the device by reading its serial number:
                        If SendCommand(CMD845.C_RSNM, .EmptyData, ResponseCode, ResponseData, strErrorMessage, 2, 10, 5) = 1 AndAlso ResponseCode = ABUS845.A_RSTR Then
                            .SerialNumber = UnpackString(ResponseData)

                            If ExpectedSerialNumber.Length > 0 And ExpectedSerialNumber <> .SerialNumber And Not .SerialNumber.EndsWith(ExpectedSerialNumber) Then
                                .ErrorMessage = "Device serial number (" & .SerialNumber & ") is different from the expected serial number (" & ExpectedSerialNumber & ")"
                            ElseIf BareBones Then
                                .ID = .SerialNumber
                                .ConnectTimePC = Now
                                .IsConnected = True
                                Result = 1
                            Else
                                'Model and version, e.g. "845 V2.10":
                                If GetCommandValue({CMD845.C_RVRS}, Value, , strErrorMessage, True) Then
                                    TextParts = Split(Trim(CStr(Value)), " ", 2)
                                    .InstrumentTypeName = TextParts(0)
                                    If TextParts.Length > 1 Then .FirmwareVersion = Trim(TextParts(1))
                                End If
                                GetDeviceString(STRID845.S_METERNUM, .ID)
                                .ID = Trim(.ID)
                                If .ID.Length = 0 Then .ID = .SerialNumber

                                If QueryDeviceTime(.ConnectTimeDevice, .ConnectTimePC, strErrorMessage) Then
                                    .IsConnected = True
                                    Result = 1
                                Else
                                    .ErrorMessage = "Could not read time from device " & .SerialNumber & ". " & strErrorMessage
                                End If
                            End If
                        Else
                            .ErrorMessage = JoinText("Device (845) not detected", strErrorMessage, ": ")
                        End If
                    Else
                        .ErrorMessage = "Unable to open communications channel"
                        If Not (.CommStream Is Nothing) Then .ErrorMessage &= (vbCrLf & .CommStream.ErrorMessage)
                        Result = -2
                    End If
                Else
                    Result = -1
                End If
            Else
                Result = -4
            End If
        End With

        Return Result

    End Function

    ''' <summary>
    ''' Reads the device clock (C_RCLK) and records its difference from the PC clock, as
    ''' CInline846.QueryDeviceTime does.
    ''' </summary>
    Private Function QueryDeviceTime(Optional ByRef DeviceTime As Date = Nothing, Optional ByRef QueryTimePC As Date = Nothing, Optional ByRef ErrorMessage As String = "") As Boolean
        Dim TimePCPre As Date
        Dim TimePCPost As Date
        Dim Value As Object = Nothing

        ErrorMessage = ""
        GlobalData.DeviceTimeOffset = 0

        QueryTimePC = Now
        TimePCPre = QueryTimePC

        If GetCommandValue({CMD845.C_RCLK}, Value, , ErrorMessage, True) Then
            TimePCPost = Now
            DeviceTime = CDate(Value)
            If DeviceTime.Ticks < TimePCPre.Ticks Or DeviceTime.Ticks > TimePCPost.Ticks Then
                'Assume 'query PC time' to be mid-point between pre and post query times:
                QueryTimePC = New Date(CLng(TimePCPre.Ticks / 2 + TimePCPost.Ticks / 2))
                GlobalData.DeviceTimeOffset = DeviceTime.Ticks - QueryTimePC.Ticks
            Else
                QueryTimePC = DeviceTime
            End If
            Return True
        End If

        Return False

    End Function

    Public Sub Disconnect()
        Call Close()
    End Sub

    ''' <summary>
    ''' A kept-open stream stays open; only this object's references to it are dropped.
    ''' </summary>
    Public Sub Close()
        With GlobalData
            If Not (.MaintainOpenConnection) Then
                If Not (.CommStream Is Nothing) Then .CommStream.Close()
                .CommStreamShared = Nothing
            End If
            .CommStream = Nothing
            .IsConnected = False
        End With
    End Sub

    Public Function CheckSerialNumber(Optional ByRef [errorMessage] As String = "") As Boolean Implements IGasMeter.CheckSerialNumber
        Dim Value As Object = Nothing

        [errorMessage] = ""
        If GetCommandValue({CMD845.C_RSNM}, Value, , [errorMessage], True) Then
            If CStr(Value) <> GlobalData.SerialNumber Then
                [errorMessage] = String.Format("Serial number ({0}) of currently connected device is different from serial number ({1}) of device initially connected. Please reconnect.", CStr(Value), GlobalData.SerialNumber)
            End If
        Else
            [errorMessage] = "Failed to read serial number from device: " & [errorMessage]
        End If

        Return [errorMessage] = ""

    End Function

#Region "TRANSMISSION"

    Private Function WaitWhileBusy(Optional ByVal Timeout As Single = 30) As Boolean
        Dim TimeStartTicks As Long = 0

        With GlobalData
            While .IsBusy And Not (CheckAbortConnectionRequested(Nothing))
                System.Windows.Forms.Application.DoEvents()
                If TimeoutExpired(TimeStartTicks, Timeout) Then Exit While
            End While

            Return Not (.IsBusy) And Not (CheckAbortConnectionRequested(Nothing))
        End With

    End Function

    ''' <summary>
    ''' Sends the command and waits for its reply, resending after each failure until one retry
    ''' count reaches its limit (header and data checksum failures, and A_CKER replies, share
    ''' MaxCountInvalidCRC). Returns 1 when a valid reply arrived (a NAK included; its code is in
    ''' ResponseCode), -2 no response, -3 invalid reply, -4 bad header checksum or A_CKER, -5 bad
    ''' data checksum, -1 busy or send failure. The Count* figures describe this call. Replies to
    ''' extra copies of the previous command are flushed first, unless CooldownReceiveBuffer has
    ''' already done so.
    ''' </summary>
    Friend Function SendCommand(ByVal Command As CMD845, ByRef Data() As Byte, ByRef ResponseCode As Byte, ByRef ResponseData() As Byte, ByRef ErrorMessage As String, Optional ByVal MaxCountNoResponse As Integer = DEFAULT_MAX_COUNT_NO_RESPONSE, Optional ByVal MaxCountInvalidCRC As Integer = DEFAULT_MAX_COUNT_INVALID_CRC, Optional ByVal MaxCountInvalidData As Integer = DEFAULT_MAX_COUNT_INVALID_DATA) As Integer
        Dim PacketResponse As Integer
        Dim Buffer() As Byte

        If MaxCountNoResponse < 1 Then MaxCountNoResponse = DEFAULT_MAX_COUNT_NO_RESPONSE
        If MaxCountInvalidCRC < 1 Then MaxCountInvalidCRC = DEFAULT_MAX_COUNT_INVALID_CRC
        If MaxCountInvalidData < 1 Then MaxCountInvalidData = DEFAULT_MAX_COUNT_INVALID_DATA

        With GlobalData
            If WaitWhileBusy() Then
                .IsBusy = True
                If .CooldownPending Then CooldownReceiveBuffer()
                .CountBurst = 0
                .CountInvalidCRC = 0
                .CountInvalidCRCData = 0
                .CountInvalidData = 0
                .CountNoResponse = 0
                .CountAttemptSendCommand = 0

                Do While Not (CheckAbortConnectionRequested(Nothing)) And Not (boolCancelRequested) And
                        .CountNoResponse < MaxCountNoResponse And .CountInvalidCRC + .CountInvalidCRCData < MaxCountInvalidCRC And .CountInvalidData < MaxCountInvalidData

                    Buffer = {}
                    If SendPacket(Command, Data, Buffer) Then
                        .CountAttemptSendCommand += 1

                        PacketResponse = ReceivePacket(Buffer, ResponseCode, ResponseData)

                        Select Case PacketResponse
                            Case 1
                                If ResponseCode = ABUS845.A_CKER Then
                                    PacketResponse = -4
                                    .CountInvalidCRC += 1
                                    ErrorMessage = "Device reported a checksum error."
                                Else
                                    ErrorMessage = ""
                                    Exit Do
                                End If
                            Case -4
                                .CountInvalidCRC += 1
                                ErrorMessage = "Invalid header checksum in response."
                            Case -5
                                .CountInvalidCRCData += 1
                                ErrorMessage = "Invalid data checksum in response."
                            Case -2
                                .CountNoResponse += 1
                                ErrorMessage = "Receiving of packet timed out."
                            Case -3
                                .CountInvalidData += 1
                                ErrorMessage = "Invalid packet."
                            Case Else
                                ErrorMessage = "Unknown error receiving packet."
                                Exit Do
                        End Select
                    Else
                        PacketResponse = -1
                        ErrorMessage = "Failed to send packet"
                        Exit Do
                    End If

                    Threading.Thread.Sleep(20)
                Loop

                .CooldownPending = (.CountBurst > .CountAttemptSendCommand)
                .IsBusy = False
            Else
                ErrorMessage = "Device is busy"
                PacketResponse = -1
            End If
        End With

        Return PacketResponse

    End Function

    ''' <summary>
    ''' Drops bytes left from earlier replies, then sends the packet in a burst: up to
    ''' MaxCountBurstPacket copies, each preceded by the nulls, IntervalSendByte ms between bytes
    ''' and IntervalBurst ms between copies, stopping as soon as bytes arrive. Those bytes are
    ''' left in Buffer for ReceivePacket.
    ''' </summary>
    Private Function SendPacket(ByVal Command As CMD845, ByVal Data() As Byte, ByRef Buffer() As Byte) As Boolean
        Dim Packet() As Byte = CreatePacket(Command, Data)
        Dim Bytes(GlobalData.NumberOfNullsToPrepend + Packet.Length - 1) As Byte
        Dim CountCopy As Integer
        Dim TimeStart As Long

        Array.Copy(Packet, 0, Bytes, GlobalData.NumberOfNullsToPrepend, Packet.Length)

        With GlobalData
            If (Not (.CommStream Is Nothing)) AndAlso .CommStream.IsRunning() Then
                .CommStream.FlushReceiveBuffer(0.001)

                For CountCopy = 1 To Math.Max(1, .MaxCountBurstPacket)
                    If .IntervalSendByte > 0 Then
                        For Each ByteNext As Byte In Bytes
                            If Not .CommStream.SendBytes(New Byte() {ByteNext}) Then Return False
                            Threading.Thread.Sleep(.IntervalSendByte)
                        Next
                    ElseIf Not .CommStream.SendBytes(Bytes) Then
                        Return False
                    End If
                    .CountBurst += 1

                    'The last copy goes straight on to ReceivePacket:
                    If CountCopy >= .MaxCountBurstPacket Then Exit For
                    TimeStart = 0
                    Do
                        If .CommStream.ReceiveBytes(Buffer) > 0 Then Return True
                        If .IntervalBurst <= 0 OrElse TimeoutExpired(TimeStart, .IntervalBurst / 1000.0F) Then Exit Do
                        Threading.Thread.Sleep(5)
                    Loop
                Next
                Return True
            End If
        End With

        Return False

    End Function

    ''' <summary>
    ''' Reads from the stream until a complete reply frame (see the class comment) is in Buffer
    ''' or the wait runs out. Returns 1 on success, -4 bad header checksum, -5 bad data
    ''' checksum, -3 a data length that does not fit the response code or a timeout after partial
    ''' data, -2 a timeout with nothing received.
    ''' </summary>
    Private Function ReceivePacket(ByRef Buffer() As Byte, ByRef ResponseCode As Byte, ByRef ResponseData() As Byte) As Integer
        Dim TimeStart As Long = 0
        Dim Timeout As Single = GlobalData.TimeoutFirstResponse
        Dim ReadIndex As Integer = 0
        Dim IndexStart As Integer
        Dim IndexEnd As Integer
        Dim DataLength As Integer
        Dim ExpectedLength As Integer
        Dim ChkSum1 As Byte, ChkSum2 As Byte
        Dim ReturnCode As Integer = -2

        GlobalData.CommStream.AssertStartOfReadWriteActivity(True)
        If Buffer.Length > 0 Then Timeout = GlobalData.TimeoutNoResponse

        Do While Not (CheckAbortConnectionRequested(Nothing)) And Not (boolCancelRequested) And Not (TimeoutExpired(TimeStart, Timeout))

            'Look for a complete frame in what has arrived:
            IndexStart = Array.IndexOf(Buffer, CHAR_START_OF_MESSAGE_FROM_SLAVE, ReadIndex)
            If IndexStart > -1 AndAlso IndexStart + HEADER_LENGTH <= Buffer.Length Then
                CInline846.CalculateChecksum(Buffer, IndexStart, IndexStart + HEADER_LENGTH - 1, ChkSum1, ChkSum2)
                If ChkSum1 <> 0 Or ChkSum2 <> 0 Then
                    ReturnCode = -4
                    Exit Do
                End If
                DataLength = Buffer(IndexStart + 4)
                IndexEnd = IndexStart + HEADER_LENGTH - 1
                If DataLength > 0 Then IndexEnd += DataLength + 2

                If IndexEnd < Buffer.Length Then
                    If DataLength > 0 Then
                        CInline846.CalculateChecksum(Buffer, IndexStart + HEADER_LENGTH, IndexEnd, ChkSum1, ChkSum2)
                        If ChkSum1 <> 0 Or ChkSum2 <> 0 Then
                            ReturnCode = -5
                            Exit Do
                        End If
                    End If

                    ExpectedLength = ReturnResponseDataLength(Buffer(IndexStart + 3))
                    If ExpectedLength = -2 Then
                        'Unsolicited frame (A_RALM): pass over it
                        ReadIndex = IndexEnd + 1
                        Continue Do
                    ElseIf ExpectedLength >= 0 And ExpectedLength <> DataLength Then
                        ReturnCode = -3
                        Exit Do
                    End If

                    ResponseCode = Buffer(IndexStart + 3)
                    ReDim ResponseData(DataLength - 1)
                    If DataLength > 0 Then Array.Copy(Buffer, IndexStart + HEADER_LENGTH, ResponseData, 0, DataLength)
                    If GlobalData.AddressSlave = 0 And Buffer(IndexStart + 2) <> 0 Then GlobalData.AddressSlave = Buffer(IndexStart + 2)
                    ReturnCode = 1
                    Exit Do
                End If
            End If

            Threading.Thread.Sleep(10)
            If GlobalData.CommStream.ReceiveBytes(Buffer) > 0 Then
                'Reset the timeout clock:
                TimeStart = 0
                Timeout = GlobalData.TimeoutNoResponse
            End If
            System.Windows.Forms.Application.DoEvents()
        Loop

        If Not (GlobalData.CommStream Is Nothing) Then GlobalData.CommStream.AssertEndOfReadWriteActivity(True)

        If ReturnCode = -2 And Buffer.Length > 0 Then ReturnCode = -3

        Return ReturnCode

    End Function

    ''' <summary>
    ''' Header 02, slave, master, command, length and its check bytes, then the data block and its
    ''' check bytes when there is data. Data longer than 255 bytes makes CByte throw.
    ''' </summary>
    Private Function CreatePacket(ByVal Command As CMD845, ByVal Data() As Byte) As Byte()
        Dim Packet(HEADER_LENGTH - 1 + CInt(IIf(Data.Length > 0, Data.Length + 2, 0))) As Byte

        Packet(0) = CHAR_START_OF_MESSAGE_FROM_MASTER
        Packet(1) = GlobalData.AddressSlave
        Packet(2) = GlobalData.AddressMaster
        Packet(3) = Command
        Packet(4) = CByte(Data.Length)
        CInline846.CalculateChecksum(Packet, 0, 4, , , Packet(5), Packet(6))

        If Data.Length > 0 Then
            Array.Copy(Data, 0, Packet, HEADER_LENGTH, Data.Length)
            CInline846.CalculateChecksum(Packet, HEADER_LENGTH, HEADER_LENGTH + Data.Length - 1, , , Packet(Packet.Length - 2), Packet(Packet.Length - 1))
        End If

        Return Packet

    End Function

    ''' <summary>
    ''' The data length ResponseDataLength845 gives for the code: -1 variable, -2 no row.
    ''' </summary>
    Private Function ReturnResponseDataLength(ByVal ResponseCode As Byte) As Integer
        For Row As Integer = 0 To UBound(ResponseDataLength845, 1)
            If CInt(ResponseDataLength845(Row, 0)) = ResponseCode Then Return CInt(ResponseDataLength845(Row, 1))
        Next
        Return -2
    End Function

    ''' <summary>
    ''' The reply a command is answered with when it succeeds.
    ''' </summary>
    Private Function ReturnExpectedResponseCode(ByVal Command As CMD845) As ABUS845
        Select Case Command
            Case CMD845.C_RCLK
                Return ABUS845.A_RCLK
            Case CMD845.C_RVRS, CMD845.C_RSNM, CMD845.C_RSTR
                Return ABUS845.A_RSTR
            Case CMD845.C_RLOG
                Return ABUS845.A_RLOG
            Case CMD845.C_RPMEM
                Return ABUS845.A_RPMEM
            Case CMD845.C_SUVL2, CMD845.C_SCVL2, CMD845.C_WCLK, CMD845.C_MPRS, CMD845.C_MTMP, CMD845.C_APRS, CMD845.C_ATMP, CMD845.C_MTMP2, CMD845.C_ATMP2,
                 CMD845.C_SUVL, CMD845.C_SCVL, CMD845.C_SNUM, CMD845.C_WSTR, CMD845.C_WPWD, CMD845.C_PINIT, CMD845.C_SCFC1, CMD845.C_SCFC2, CMD845.C_SZCF,
                 CMD845.C_SFPV, CMD845.C_SICF, CMD845.C_SSG, CMD845.C_SCO2, CMD845.C_SN, CMD845.C_SBPRS, CMD845.C_SBTMP, CMD845.C_SGOFF, CMD845.C_SPFS,
                 CMD845.C_CPRES, CMD845.C_CTEMP, CMD845.C_CTMP2, CMD845.C_SFREZ, CMD845.C_E1WR
                Return ABUS845.A_WACK
            Case Else
                Return ABUS845.A_RRT1
        End Select
    End Function

    ''' <summary>
    ''' "" when ResponseCode is the expected one, else the text of the NAK.
    ''' </summary>
    Private Function ReturnResponseCodeError(ByVal ResponseCode As Byte, ByVal ExpectedResponseCode As ABUS845) As String
        If ResponseCode = ExpectedResponseCode Then Return ""
        Select Case ResponseCode
            Case ABUS845.A_UERR : Return "Unknown command"
            Case ABUS845.A_PERR : Return "Response even error"
            Case ABUS845.A_CKER : Return "Check sum error"
            Case ABUS845.A_ORNG : Return "Input value out of range"
            Case ABUS845.A_ILVL : Return "Illegal value"
            Case ABUS845.A_CLER : Return "Code length error"
            Case ABUS845.A_PSER : Return "Parameter length error"
            Case ABUS845.A_AJER : Return "Acquire/jog error"
            Case ABUS845.A_AMDM : Return "Set/acquire stopped due to mode change"
            Case Else : Return "Unexpected response (0x" & ReturnHexText(ResponseCode) & ")"
        End Select
    End Function

    ''' <summary>
    ''' Reads and discards replies that arrive late, such as answers to the extra copies of a
    ''' burst. MinTimeToWait is in seconds; 0 waits one burst interval per copy sent by the last
    ''' command, at least 0.1 s.
    ''' </summary>
    Public Function CooldownReceiveBuffer(Optional ByVal MinTimeToWait As Single = 0) As Integer
        With GlobalData
            If MinTimeToWait <= 0 Then MinTimeToWait = Math.Max(0.1F, .IntervalBurst * Math.Max(1, .CountBurst) / 1000.0F)
            .CooldownPending = False
            .CountReceivedBytesFlushed = 0
            If (Not (.CommStream Is Nothing)) AndAlso .CommStream.IsRunning() Then .CountReceivedBytesFlushed = .CommStream.FlushReceiveBuffer(MinTimeToWait)
            Return .CountReceivedBytesFlushed
        End With
    End Function

    ''' <summary>
    ''' PacketByteCount is the size of the reply frame the command is answered with; for a
    ''' variable reply it is the header alone and IsVariableLength is True.
    ''' </summary>
    Friend Function GetCommandAuxData(ByVal Command As CMD845, Optional ByRef Name As String = "", Optional ByRef IsWriteCommand As Boolean = False, Optional ByRef Description As String = "", Optional ByRef IsVariableLength As Boolean = False, Optional ByRef PacketByteCount As Integer = 0) As Boolean
        Dim ResponseCode As ABUS845 = ReturnExpectedResponseCode(Command)
        Dim DataLength As Integer = ReturnResponseDataLength(ResponseCode)

        Name = [Enum].GetName(GetType(CMD845), Command)
        IsWriteCommand = (ResponseCode = ABUS845.A_WACK)
        Description = "Response " & [Enum].GetName(GetType(ABUS845), ResponseCode)
        IsVariableLength = (DataLength < 0)
        PacketByteCount = HEADER_LENGTH
        If DataLength > 0 Then PacketByteCount += DataLength + 2

        Return Name IsNot Nothing
    End Function

    ''' <summary>
    ''' Tries combinations of byte and burst intervals with C_RVRS and keeps the fastest that got
    ''' a reply. Does nothing while LockIntervals is set.
    ''' </summary>
    Public Function AutoTuneBurstVariables(Optional ByRef ErrorMessage As String = "") As Boolean
        Dim IntervalsSendByte() As Integer = {0, 5, 10, 20}
        Dim IntervalsBurst() As Integer = {200, 400, 800}
        Dim TicksBest As Long = Long.MaxValue
        Dim Ticks As Long
        Dim ResponseCode As Byte
        Dim ResponseData() As Byte = {}
        Dim SendErrorMessage As String = ""

        ErrorMessage = ""
        With GlobalData
            If .LockIntervals Then
                ErrorMessage = "The burst settings are locked"
                Return False
            End If

            Dim IntervalSendByteBest As Integer = .IntervalSendByte
            Dim IntervalBurstBest As Integer = .IntervalBurst
            For Each IntervalSendByte As Integer In IntervalsSendByte
                For Each IntervalBurst As Integer In IntervalsBurst
                    .IntervalSendByte = IntervalSendByte
                    .IntervalBurst = IntervalBurst
                    Ticks = Now.Ticks
                    If SendCommand(CMD845.C_RVRS, .EmptyData, ResponseCode, ResponseData, SendErrorMessage, 1, 1, 1) = 1 Then
                        Ticks = Now.Ticks - Ticks
                        If Ticks < TicksBest Then
                            TicksBest = Ticks
                            IntervalSendByteBest = IntervalSendByte
                            IntervalBurstBest = IntervalBurst
                        End If
                    End If
                    CooldownReceiveBuffer()
                Next
            Next
            .IntervalSendByte = IntervalSendByteBest
            .IntervalBurst = IntervalBurstBest

            If TicksBest = Long.MaxValue Then ErrorMessage = "No combination of intervals received a response"
            'Refresh the figures with the chosen settings:
            SendCommand(CMD845.C_RVRS, .EmptyData, ResponseCode, ResponseData, SendErrorMessage)
            CooldownReceiveBuffer()
        End With

        Return ErrorMessage = ""
    End Function

#End Region

#Region "VALUES"

    ''' <summary>
    ''' Returns the cache index for Commands (the command, then its parameter bytes), sending the
    ''' command when it is not cached, when ForceRefresh is set or when it timed out last time.
    ''' </summary>
    Private Function ReturnCommandResponseCacheIndex(ByVal Commands() As CMD845, Optional ByVal ForceRefresh As Boolean = False) As Integer
        Dim Index As Integer = -1
        Dim Data(Commands.Length - 2) As Byte

        With GlobalData
            For i As Integer = 0 To .CommandResponseCache.Length - 1
                If IsArraysIdentical(.CommandResponseCache(i).Commands, Commands) Then
                    Index = i
                    If .CommandResponseCache(i).ReturnCodeSendCommand = -2 Then ForceRefresh = True
                    Exit For
                End If
            Next

            If Index = -1 Then
                Index = .CommandResponseCache.Length
                ReDim Preserve .CommandResponseCache(Index)
                ForceRefresh = True
            End If

            If ForceRefresh Then
                For i As Integer = 1 To Commands.Length - 1
                    Data(i - 1) = Commands(i)
                Next
                With .CommandResponseCache(Index)
                    .Commands = Commands
                    .ResponseData = {}
                    .ErrorMessage = ""
                    .ReturnCodeSendCommand = SendCommand(Commands(0), Data, .ResponseCode, .ResponseData, .ErrorMessage)
                    If .ReturnCodeSendCommand = 1 Then .ErrorMessage = ReturnResponseCodeError(.ResponseCode, ReturnExpectedResponseCode(Commands(0)))
                End With
            End If
        End With

        Return Index

    End Function

    ''' <summary>
    ''' Decodes the reply to Commands: a Date for A_RCLK, a String for A_RSTR and a Double for
    ''' A_RRT1 (scaled by the command's decimals). UnitText is the command's unit.
    ''' </summary>
    Private Function GetCommandValue(ByVal Commands() As CMD845, ByRef Value As Object, Optional ByRef UnitText As String = "", Optional ByRef ErrorMessage As String = "", Optional ByVal ForceRefresh As Boolean = False, Optional ByVal IntType As EnumIntTypes = EnumIntTypes.SDWORD) As Boolean
        Dim Index As Integer = ReturnCommandResponseCacheIndex(Commands, ForceRefresh)

        With GlobalData.CommandResponseCache(Index)
            ErrorMessage = .ErrorMessage
            Value = Nothing
            If ErrorMessage = "" Then
                Select Case .ResponseCode
                    Case ABUS845.A_RCLK
                        Value = UnpackDeviceTime(.ResponseData, 0)
                        If CDate(Value) = Nothing Then ErrorMessage = "Invalid date/time (" & ReturnHexText(.ResponseData, "", " ") & ")"
                    Case ABUS845.A_RSTR
                        Value = UnpackString(.ResponseData)
                    Case ABUS845.A_RRT1
                        Value = UnpackValue(.ResponseData, 0, Commands(0), IntType)
                End Select
            End If
        End With

        If ErrorMessage = "" Then UnitText = ReturnCommandUnitText(Commands(0))

        Return ErrorMessage = ""

    End Function

    ''' <summary>
    ''' IsPressureAbsolute is set for C_RGOFF only, from the gauge flag of C_RIMP.
    ''' </summary>
    Friend Function GetCommandDouble(ByVal Commands() As CMD845, ByRef Value As Double, Optional ByRef UnitText As String = "", Optional ByRef ErrorMessage As String = "", Optional ByVal ForceRefresh As Boolean = False, Optional ByVal IntType As EnumIntTypes = EnumIntTypes.SDWORD, Optional ByRef IsPressureAbsolute As System.Nullable(Of Boolean) = Nothing) As Boolean
        Dim ValueReturned As Object = Nothing

        If GetCommandValue(Commands, ValueReturned, UnitText, ErrorMessage, ForceRefresh, IntType) Then
            If TypeOf ValueReturned Is Double Then
                Value = CDbl(ValueReturned)
                If Commands(0) = CMD845.C_RGOFF Then IsPressureAbsolute = Not PressureUnit.EndsWith("G")
            Else
                ErrorMessage = "Device value is not a number"
            End If
        End If

        Return ErrorMessage = ""

    End Function

    ''' <summary>
    ''' Sends Commands with Value appended as a scaled SDWORD; success is A_WACK.
    ''' </summary>
    Friend Function SetCommandValue(ByVal Commands() As CMD845, ByVal Value As Object, Optional ByRef ErrorMessage As String = "") As Boolean
        Dim Data(Commands.Length + 2) As Byte

        For i As Integer = 1 To Commands.Length - 1
            Data(i - 1) = Commands(i)
        Next
        Try
            PackValue(Data, Commands.Length - 1, CDbl(Value), Commands(0))
        Catch ex As Exception
            ErrorMessage = "Failed to convert value '" & CStr(Value) & "' to signed 32-bit integer"
            Return False
        End Try

        Return SendWriteCommand(Commands(0), Data, ErrorMessage)

    End Function

    ''' <summary>
    ''' Sends a write; success is A_WACK. A success empties the reply cache, so later reads ask
    ''' the device again.
    ''' </summary>
    Private Function SendWriteCommand(ByVal Command As CMD845, ByVal Data() As Byte, Optional ByRef ErrorMessage As String = "", Optional ByRef ResponseCode As Byte = 0) As Boolean
        Dim ResponseData() As Byte = {}

        ErrorMessage = ""
        If SendCommand(Command, Data, ResponseCode, ResponseData, ErrorMessage) = 1 Then
            ErrorMessage = ReturnResponseCodeError(ResponseCode, ABUS845.A_WACK)
        End If
        If ErrorMessage = "" Then ReDim GlobalData.CommandResponseCache(-1)

        Return ErrorMessage = ""

    End Function

    ''' <summary>
    ''' Reads a device string (C_RSTR). FormatText is the string's format byte as decimal text,
    ''' to be handed back to SetDeviceString.
    ''' </summary>
    Friend Function GetDeviceString(ByVal StringID As STRID845, ByRef Value As String, Optional ByRef FormatText As String = "") As Boolean
        Dim Index As Integer = ReturnCommandResponseCacheIndex({CMD845.C_RSTR, CType(StringID, CMD845)}, True)

        With GlobalData.CommandResponseCache(Index)
            If .ErrorMessage = "" Then
                Value = UnpackString(.ResponseData)
                FormatText = CStr(.ResponseData(0))
            End If
            Return .ErrorMessage = ""
        End With

    End Function

    Friend Function SetDeviceString(ByVal StringID As STRID845, ByVal Value As String, Optional ByVal FormatText As String = "") As Boolean
        Dim Data(STRING_LENGTH + 1) As Byte
        Dim Text() As Byte = AscEncoding.GetBytes(Value)

        Data(0) = CByte(StringID)
        Data(1) = CByte(Val(FormatText))
        Array.Copy(Text, 0, Data, 2, Math.Min(Text.Length, STRING_LENGTH))

        Return SendWriteCommand(CMD845.C_WSTR, Data)

    End Function

    ''' <summary>
    ''' The characters after the format byte, up to the first NUL, without trailing spaces.
    ''' </summary>
    Private Function UnpackString(ByVal Data() As Byte) As String
        Dim Text As String = ""

        If Data.Length > 1 Then Text = AscEncoding.GetString(Data, 1, Data.Length - 1)
        If Text.IndexOf(Chr(0)) > -1 Then Text = Text.Substring(0, Text.IndexOf(Chr(0)))

        Return Text.TrimEnd()

    End Function

    ''' <summary>
    ''' The 7 BCD clock bytes 00 ss mm hh DD MM YY from StartIndex; Nothing when not a date.
    ''' </summary>
    Private Function UnpackDeviceTime(ByVal Data() As Byte, ByVal StartIndex As Integer) As Date
        Dim Parts(6) As Integer

        For i As Integer = 0 To 6
            Parts(i) = (Data(StartIndex + i) >> 4) * 10 + (Data(StartIndex + i) And &HF)
        Next
        Try
            Return New Date(2000 + Parts(6), Parts(5), Parts(4), Parts(3), Parts(2), Parts(1))
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Private Function PackDeviceTime(ByVal DateTime As Date) As Byte()
        Dim Parts() As Integer = {0, DateTime.Second, DateTime.Minute, DateTime.Hour, DateTime.Day, DateTime.Month, DateTime.Year Mod 100}
        Dim Data(6) As Byte

        For i As Integer = 0 To 6
            Data(i) = CByte((Parts(i) \ 10) * 16 + Parts(i) Mod 10)
        Next

        Return Data

    End Function

    ''' <summary>
    ''' The 4 value bytes from StartIndex read as IntType and divided by 10^decimals of Command.
    ''' </summary>
    Private Function UnpackValue(ByVal Data() As Byte, ByVal StartIndex As Integer, ByVal Command As CMD845, Optional ByVal IntType As EnumIntTypes = EnumIntTypes.SDWORD) As Double
        Dim Decimals As Integer
        Dim Raw As Double

        Select Case IntType
            Case EnumIntTypes.UNSHORT
                Raw = BitConverter.ToUInt16(Packer.UnpackBytesForBitConverter(Data, StartIndex + 2, 2), 0)
            Case EnumIntTypes.UCHAR
                Raw = Data(StartIndex + 3)
            Case EnumIntTypes.SCHAR
                Raw = Data(StartIndex + 3)
                If Raw > 127 Then Raw -= 256
            Case Else
                Raw = BitConverter.ToInt32(Packer.UnpackBytesForBitConverter(Data, StartIndex, 4), 0)
        End Select
        ReturnCommandScale(Command, Decimals)

        Return Raw / 10 ^ Decimals

    End Function

    Private Sub PackValue(ByVal Data() As Byte, ByVal StartIndex As Integer, ByVal Value As Double, ByVal Command As CMD845)
        Dim Decimals As Integer

        ReturnCommandScale(Command, Decimals)
        Packer.PackBytesForDevice(Data, StartIndex, BitConverter.GetBytes(CInt(Math.Round(Value * 10 ^ Decimals))))

    End Sub

    ''' <summary>
    ''' Decimals of a command's SDWORD and the kind of its unit: 1 pressure, 2 temperature,
    ''' 3 volume, 4 volts, 0 none. A set command scales as the read command whose value it sets.
    ''' </summary>
    Private Sub ReturnCommandScale(ByVal Command As CMD845, ByRef Decimals As Integer, Optional ByRef UnitKind As Integer = 0)
        Select Case Command
            Case CMD845.C_RPRS, CMD845.C_RBPRS, CMD845.C_RGOFF, CMD845.C_RPFS, CMD845.C_CPRES, CMD845.C_SBPRS, CMD845.C_SGOFF, CMD845.C_SPFS
                Decimals = 2
                UnitKind = 1
            Case CMD845.C_RTMP, CMD845.C_RTMP2, CMD845.C_RBTMP, CMD845.C_CTEMP, CMD845.C_SBTMP
                Decimals = 2
                UnitKind = 2
            Case CMD845.C_RUVL, CMD845.C_RCVL, CMD845.C_RUVL2, CMD845.C_RCVL2
                Decimals = 0
                UnitKind = 3
            Case CMD845.C_RVC1, CMD845.C_RVC2
                Decimals = 2
                UnitKind = 4
            Case CMD845.C_RFPV, CMD845.C_RZCF, CMD845.C_RCFC, CMD845.C_RCFC2, CMD845.C_RUVSF, CMD845.C_RCVSF, CMD845.C_RSG,
                 CMD845.C_SFPV, CMD845.C_SZCF, CMD845.C_SCFC1, CMD845.C_SCFC2, CMD845.C_SSG
                Decimals = 4
                UnitKind = 0
            Case Else
                Decimals = 0
                UnitKind = 0
        End Select
    End Sub

    ''' <summary>
    ''' Unit text from the C_RIMP flags; "" when the flags cannot be read.
    ''' </summary>
    Private Function ReturnCommandUnitText(ByVal Command As CMD845) As String
        Dim Decimals As Integer
        Dim UnitKind As Integer
        Dim Index As Integer
        Dim Flags As Integer

        ReturnCommandScale(Command, Decimals, UnitKind)
        If UnitKind = 4 Then Return "V"
        If UnitKind = 0 Then Return ""

        Index = ReturnCommandResponseCacheIndex({CMD845.C_RIMP})
        With GlobalData.CommandResponseCache(Index)
            If .ErrorMessage <> "" Then Return ""
            Flags = CInt(UnpackValue(.ResponseData, 0, CMD845.C_RIMP))
        End With

        Select Case UnitKind
            Case 1
                Return CStr(IIf((Flags And 1) <> 0, "psi", "kPa")) & CStr(IIf((Flags And 8) <> 0, "G", ""))
            Case 2
                Return CStr(IIf((Flags And 2) <> 0, "°F", "°C"))
            Case Else
                Return CStr(IIf((Flags And 4) <> 0, "ft³", "m³"))
        End Select

    End Function

    ''' <summary>
    ''' True when the command gets an answer that is not A_UERR (the reply is cached).
    ''' </summary>
    Private Function IsCommandSupported(ByVal Command As CMD845) As Boolean
        Dim Index As Integer = ReturnCommandResponseCacheIndex({Command})

        With GlobalData.CommandResponseCache(Index)
            Return .ReturnCodeSendCommand = 1 And .ResponseCode <> ABUS845.A_UERR
        End With
    End Function

    Public Function GetLiveReadings(ByRef Readings As CVDS3000.VDSLiveReadings, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.GetLiveReadings
        Dim Value As Double

        ErrorMessage = ""
        Readings.Corrected = 0
        Readings.Uncorrected = 0
        Readings.CaseTemperature = 0
        Readings.Pressure = 0
        Readings.Temperature = 0
        Readings.AuxPressure = 0
        Readings.FPV = Nothing
        Readings.fP = 0
        Readings.fT = 0
        Readings.CF = Nothing

        If Not GetCommandDouble({CMD845.C_RCVL}, Readings.Corrected, , ErrorMessage, True) Then Return False
        If Not GetCommandDouble({CMD845.C_RUVL}, Readings.Uncorrected, , ErrorMessage, True) Then Return False
        If SupportsTemperatureAndPressure Then
            If Not GetCommandDouble({CMD845.C_RPRS}, Readings.Pressure, , ErrorMessage, True) Then Return False
            If Not GetCommandDouble({CMD845.C_RTMP}, Readings.Temperature, , ErrorMessage, True) Then Return False
        End If
        If SupportsFPV Then
            If Not GetCommandDouble({CMD845.C_RFPV}, Value, , ErrorMessage, True) Then Return False
            Readings.FPV = Value
        End If
        If Not GetCommandDouble({CMD845.C_RCFC}, Value, , ErrorMessage, True) Then Return False
        Readings.CF = Value

        Return True

    End Function

    Public Function GetInputScaleFactor(ByRef ScaleFactor As Single, Optional ByRef ErrorMessage As String = "") As Boolean Implements IGasMeter.GetInputScaleFactor
        Dim Value As Double

        If GetCommandDouble({CMD845.C_RUVSF}, Value, , ErrorMessage, True) Then ScaleFactor = CSng(Value)

        Return ErrorMessage = ""

    End Function

    Public Function GetDeviceInfo(ByRef Device As CVDS3000.VDSDeviceInfo) As Boolean
        Dim Value As Double

        With Device
            .Title = InstrumentTypeName
            .SerialNo = SerialNumber
            .FirmwareVersion = FirmwareVersion
            .FactoryDate = Date.MaxValue
            .CurrentDate = Now
            .ConnectTime = ConnectTimePC
            .DeviceTimeOffset = GlobalData.DeviceTimeOffset
            .Runtime = 0
            .PowerMode = CVDS3000.VDSPowerModes.UNKNOWN_POWERMODE
            If GetCommandDouble({CMD845.C_RVC1}, Value) Then .VoltsBatt = CStr(Value)
            If GetCommandDouble({CMD845.C_RVC2}, Value) Then .VoltsExtern = CStr(Value)
            .FreeMemory = 0
            .BatteryDate = Date.MaxValue
            .AddressSlave = CStr(AddressSlave)
            .SpecialConfigString = ""
            .HasModem = False
            .HasADC = False
            With .Site
                .InstallationDate = Date.MaxValue
                GetDeviceString(STRID845.S_ADD1, .Street)
                GetDeviceString(STRID845.S_ADD2, .City)
            End With
        End With

        Return True

    End Function

    Public Function SetDeviceTime(ByVal NewDateTime As Date, Optional ByRef ErrorMessage As String = "") As Boolean Implements IGasMeter.SetDeviceTime
        Dim DeviceTime As Date, PCTime As Date

        If SendWriteCommand(CMD845.C_WCLK, PackDeviceTime(NewDateTime), ErrorMessage) Then
            QueryDeviceTime(DeviceTime, PCTime)
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' One provider per command and units flag; asking again updates the group name.
    ''' </summary>
    Public Function ReturnTextValueProvider(ByVal Command As Object, Optional ByVal ReturnUnits As Boolean = False, Optional ByVal GroupName As String = "") As CTextValueProvider
        Dim Index As Integer
        Dim Cmd As CMD845 = CType(Command, CMD845)

        With GlobalData
            For Index = 0 To .TextValueProviderEntries.Length - 1
                If .TextValueProviderEntries(Index).Command = Cmd And .TextValueProviderEntries(Index).ReturnUnits = ReturnUnits Then Exit For
            Next
            If Index = .TextValueProviderEntries.Length Then
                ReDim Preserve .TextValueProviderEntries(Index)
            End If

            With .TextValueProviderEntries(Index)
                .Command = Cmd
                .ReturnUnits = ReturnUnits
                If .TextValueProvider Is Nothing Then
                    .TextValueProvider = New CTextValueProvider(Me, Index, GroupName)
                Else
                    .TextValueProvider.GroupName = GroupName
                End If
                Return .TextValueProvider
            End With
        End With

    End Function

    ''' <summary>
    ''' The cached value (or its unit) as text; a read error shows in red in angle brackets.
    ''' </summary>
    Public Function GetTextForTextValueProvider(ByVal Index As Integer, ByRef ReturnedText As String, Optional ByRef ReturnedPersistUpdate As Boolean = False, Optional ByRef ReturnedColor As System.Drawing.Color = Nothing) As Boolean Implements modGlobal.ITextValueProvider.GetTextForTextValueProvider
        Dim ErrorMessage As String = ""
        Dim Value As Object = Nothing
        Dim UnitText As String = ""

        If Index > -1 And Index < GlobalData.TextValueProviderEntries.Length Then
            With GlobalData.TextValueProviderEntries(Index)
                If GetCommandValue({.Command}, Value, UnitText, ErrorMessage) Then
                    If .ReturnUnits Then
                        ReturnedText = UnitText
                    ElseIf TypeOf Value Is Date Then
                        ReturnedText = Format(CDate(Value), FORMAT_DATE_TIME_INLINE)
                    Else
                        ReturnedText = CStr(Value)
                    End If
                    ReturnedColor = Color.Black
                    ReturnedPersistUpdate = False
                Else
                    ReturnedText = "<" & ErrorMessage.TrimEnd("."c) & ">"
                    ReturnedColor = Color.Red
                    ReturnedPersistUpdate = True
                End If
            End With
            Return True
        End If

        Return False

    End Function

#End Region

#Region "DOWNLOADS"

    ''' <summary>
    ''' Profile records since DateSince as CSV with the columns GetProfileIntervalCombinationData845
    ''' reads: date,time,temp,press,uncorr,corr (plus CH2 uncorr,CH2 corr when the device has a
    ''' second channel), oldest first, heading row included. Returns 1 ok, -10 no records,
    ''' -15 cancelled (records read so far are returned), -1 failure.
    ''' </summary>
    Public Function GetProfileData(ByRef rawOutput As String, ByVal DateSince As Date, Optional ByRef ErrorMessage As String = "") As Integer
        Dim Value As Object = Nothing
        Dim Lines As New List(Of String)
        Dim HasChannel2 As Boolean = SupportsVolumeChannel2
        Dim RecordCount As Integer
        Dim IndexFirst As Integer
        Dim Count As Integer
        Dim Offset As Integer
        Dim Data(4) As Byte
        Dim ResponseCode As Byte
        Dim ResponseData() As Byte = {}
        Dim RecordTime As Date
        Dim Line As String
        Dim Done As Boolean = False
        Dim ReturnCode As Integer = -1

        rawOutput = ""
        ErrorMessage = ""
        GlobalData.DownloadCancelRequested = False

        If GetCommandValue({CMD845.C_RMSZ}, Value, , ErrorMessage, True) Then
            RecordCount = CInt(Value)
            IndexFirst = RecordCount
            ReturnCode = 1

            'Read backwards from the newest record until one is older than DateSince:
            Do While IndexFirst > 0 And Not Done
                If GlobalData.DownloadCancelRequested Or boolCancelRequested Then
                    ReturnCode = -15
                    Exit Do
                End If
                Count = Math.Min(PROFILE_RECORDS_PER_REQUEST, IndexFirst)
                IndexFirst -= Count
                Packer.PackValueForDevice(Data, 0, CUInt(IndexFirst))
                Data(4) = CByte(Count)
                GlobalData.StatusDownload = "Downloading profile data (" & (RecordCount - IndexFirst) & " of " & RecordCount & " records)..."

                If SendCommand(CMD845.C_RPMEM, Data, ResponseCode, ResponseData, ErrorMessage) = 1 Then
                    ErrorMessage = ReturnResponseCodeError(ResponseCode, ABUS845.A_RPMEM)
                    If ErrorMessage = "" And ResponseData.Length <> Count * PROFILE_RECORD_SIZE Then ErrorMessage = "Invalid profile data length (" & ResponseData.Length & ")"
                End If
                If ErrorMessage <> "" Then
                    ReturnCode = -1
                    Exit Do
                End If

                For i As Integer = Count - 1 To 0 Step -1
                    Offset = i * PROFILE_RECORD_SIZE
                    RecordTime = UnpackDeviceTime(ResponseData, Offset)
                    If RecordTime < DateSince Then
                        Done = True
                        Exit For
                    End If
                    Line = Format(RecordTime, "dd/MM/yyyy") & "," & Format(RecordTime, "HH:mm") & "," &
                           ReturnCSVNumber(UnpackValue(ResponseData, Offset + 7, CMD845.C_RTMP)) & "," &
                           ReturnCSVNumber(UnpackValue(ResponseData, Offset + 11, CMD845.C_RPRS)) & "," &
                           ReturnCSVNumber(UnpackValue(ResponseData, Offset + 15, CMD845.C_RUVL)) & "," &
                           ReturnCSVNumber(UnpackValue(ResponseData, Offset + 19, CMD845.C_RCVL))
                    If HasChannel2 Then
                        Line &= "," & ReturnCSVNumber(UnpackValue(ResponseData, Offset + 23, CMD845.C_RUVL2)) & "," &
                                ReturnCSVNumber(UnpackValue(ResponseData, Offset + 27, CMD845.C_RCVL2))
                    End If
                    Lines.Insert(0, Line)
                Next
            Loop
        End If
        GlobalData.StatusDownload = ""

        If ReturnCode <> -1 Then
            If ReturnCode = 1 And Lines.Count = 0 Then ReturnCode = -10
            If ReturnCode = 1 Then GlobalData.LastDownloadDate = Now
            Lines.Insert(0, "date,time,temp,press,uncorr,corr" & CStr(IIf(HasChannel2, ",CH2 uncorr,CH2 corr", "")))
            rawOutput = Join(Lines.ToArray(), vbCrLf)
        End If

        Return ReturnCode

    End Function

    ''' <summary>
    ''' Event log entries since StartDate as CSV (No.,Date/Time,Event,Code,Value), oldest first,
    ''' heading row included. Return codes as GetProfileData.
    ''' </summary>
    Public Function GetEventLog(ByRef rawData As String, ByVal StartDate As Date, Optional ByRef ErrorMessage As String = "") As Integer
        Dim Value As Object = Nothing
        Dim Lines As New List(Of String)
        Dim EntryCount As Integer
        Dim Index As Integer
        Dim Data(1) As Byte
        Dim ResponseCode As Byte
        Dim ResponseData() As Byte = {}
        Dim EntryTime As Date
        Dim EventName As String
        Dim ReturnCode As Integer = -1

        rawData = ""
        ErrorMessage = ""
        GlobalData.DownloadCancelRequested = False

        If GetCommandValue({CMD845.C_RNLOG}, Value, , ErrorMessage, True) Then
            EntryCount = CInt(Value)
            ReturnCode = 1

            For Index = EntryCount - 1 To 0 Step -1
                If GlobalData.DownloadCancelRequested Or boolCancelRequested Then
                    ReturnCode = -15
                    Exit For
                End If
                Packer.PackValueForDevice(Data, 0, CUShort(Index))
                GlobalData.StatusDownload = "Downloading event log (" & (EntryCount - Index) & " of " & EntryCount & " entries)..."

                If SendCommand(CMD845.C_RLOG, Data, ResponseCode, ResponseData, ErrorMessage) = 1 Then ErrorMessage = ReturnResponseCodeError(ResponseCode, ABUS845.A_RLOG)
                If ErrorMessage <> "" Then
                    ReturnCode = -1
                    Exit For
                End If

                EntryTime = UnpackDeviceTime(ResponseData, 2)
                If EntryTime < StartDate Then Exit For
                EventName = [Enum].GetName(GetType(ELOG_STATUS_845), CInt(ResponseData(9)))
                If EventName Is Nothing Then EventName = CStr(ResponseData(9))
                Lines.Insert(0, BitConverter.ToUInt16(Packer.UnpackBytesForBitConverter(ResponseData, 0, 2), 0) & "," &
                                Format(EntryTime, "dd/MM/yyyy HH:mm:ss") & "," & EventName & "," & ResponseData(10) & "," &
                                BitConverter.ToInt32(Packer.UnpackBytesForBitConverter(ResponseData, 11, 4), 0))
            Next
        End If
        GlobalData.StatusDownload = ""

        If ReturnCode <> -1 Then
            If ReturnCode = 1 And Lines.Count = 0 Then ReturnCode = -10
            If ReturnCode = 1 Then GlobalData.LastDownloadDate = Now
            Lines.Insert(0, "No.,Date/Time,Event,Code,Value")
            rawData = Join(Lines.ToArray(), vbCrLf)
        End If

        Return ReturnCode

    End Function

    Private Function ReturnCSVNumber(ByVal Value As Double) As String
        Return Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Sub GetProfileIntervalCombinationData(ByRef ProfileIntervalCombinationData As modReport.StructIntervalCombinationData) Implements IGasMeter.GetProfileIntervalCombinationData
        Call modInline845.GetProfileIntervalCombinationData845(ProfileIntervalCombinationData)
    End Sub

#End Region

#Region "CALIBRATION"

    Public ReadOnly Property CanCalibrate() As Boolean Implements IGasMeter.CanCalibrate
        Get
            Return True
        End Get
    End Property

    Public Function CalibrationStart(ByVal Mode As CVDS3000.VDSCalibTypes, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.CalibrationStart
        'No 'start' command is required:
        ErrorMessage = ""
        Return True
    End Function

    ''' <summary>
    ''' Gas pressure: point one is the zero point, point two the span (C_CPRES with the transducer
    ''' maximum); gas temperature: one point (C_CTEMP). Other modes send nothing.
    ''' </summary>
    Public Function CalibrationSetPoint(ByVal Mode As CVDS3000.VDSCalibTypes, ByVal PointValue As Object, ByVal IsPointOne As Boolean, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.CalibrationSetPoint
        Dim Data() As Byte = {}

        ErrorMessage = ""
        Select Case Mode
            Case CVDS3000.VDSCalibTypes.GAS_PRESSURE
                ReDim Data(8)
                Data(0) = CByte(IIf(IsPointOne, 0, 1))
                PackValue(Data, 1, CDbl(PointValue), CMD845.C_CPRES)
                PackValue(Data, 5, GlobalData.MaxPressureTransducer, CMD845.C_CPRES)
                SendWriteCommand(CMD845.C_CPRES, Data, ErrorMessage)
            Case CVDS3000.VDSCalibTypes.GAS_TEMPERATURE
                ReDim Data(4)
                PackValue(Data, 1, CDbl(PointValue), CMD845.C_CTEMP)
                SendWriteCommand(CMD845.C_CTEMP, Data, ErrorMessage)
        End Select

        Return ErrorMessage = ""

    End Function

    Public Function CalibrationEnd(ByVal Mode As CVDS3000.VDSCalibTypes, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.CalibrationEnd
        ErrorMessage = ""
        Return True
    End Function

    ''' <summary>
    ''' Transducer full scale, sent with the pressure calibration points.
    ''' </summary>
    Public Property MaxPressureTransducer() As Double
        Get
            Return GlobalData.MaxPressureTransducer
        End Get
        Set(ByVal value As Double)
            GlobalData.MaxPressureTransducer = value
        End Set
    End Property

    ''' <summary>
    ''' The 845 freezes its display by a 5-second button hold; it has no freeze timer.
    ''' </summary>
    Public Function SetFreezeTimer(ByVal Minutes As Integer, Optional ByRef ErrorMessage As String = "") As Boolean Implements IGasMeter.SetFreezeTimer
        ErrorMessage = "The 845 has no freeze timer"
        Return False
    End Function

    Public ReadOnly Property FreezeTimerSeconds() As Integer Implements IGasMeter.FreezeTimerSeconds
        Get
            Return -1
        End Get
    End Property

    Public ReadOnly Property HasFreezeTimer() As Boolean Implements IGasMeter.HasFreezeTimer
        Get
            Return False
        End Get
    End Property

#End Region

#Region "PROPERTIES"

    Public Property AddressSlave() As Byte
        Get
            Return GlobalData.AddressSlave
        End Get
        Set(ByVal value As Byte)
            GlobalData.AddressSlave = value
        End Set
    End Property

    Public Property IntervalSendByte() As Integer
        Get
            Return GlobalData.IntervalSendByte
        End Get
        Set(ByVal value As Integer)
            GlobalData.IntervalSendByte = value
        End Set
    End Property

    Public Property IntervalBurst() As Integer
        Get
            Return GlobalData.IntervalBurst
        End Get
        Set(ByVal value As Integer)
            GlobalData.IntervalBurst = value
        End Set
    End Property

    ''' <summary>
    ''' Values below 1 send each packet once.
    ''' </summary>
    Public Property MaxCountBurstPacket() As Integer
        Get
            Return GlobalData.MaxCountBurstPacket
        End Get
        Set(ByVal value As Integer)
            GlobalData.MaxCountBurstPacket = value
        End Set
    End Property

    Public Property NumberOfNullsToPrepend() As Byte
        Get
            Return GlobalData.NumberOfNullsToPrepend
        End Get
        Set(ByVal value As Byte)
            GlobalData.NumberOfNullsToPrepend = value
        End Set
    End Property

    ''' <summary>
    ''' When True, AutoTuneBurstVariables leaves the intervals as they are.
    ''' </summary>
    Public Property LockIntervals() As Boolean
        Get
            Return GlobalData.LockIntervals
        End Get
        Set(ByVal value As Boolean)
            GlobalData.LockIntervals = value
        End Set
    End Property

    Public ReadOnly Property CountBurst() As Integer
        Get
            Return GlobalData.CountBurst
        End Get
    End Property

    Public ReadOnly Property CountInvalidCRC() As Integer
        Get
            Return GlobalData.CountInvalidCRC
        End Get
    End Property

    Public ReadOnly Property CountInvalidCRCData() As Integer
        Get
            Return GlobalData.CountInvalidCRCData
        End Get
    End Property

    Public ReadOnly Property CountInvalidData() As Integer
        Get
            Return GlobalData.CountInvalidData
        End Get
    End Property

    Public ReadOnly Property CountNoResponse() As Integer
        Get
            Return GlobalData.CountNoResponse
        End Get
    End Property

    Public ReadOnly Property CountAttemptSendCommand() As Integer
        Get
            Return GlobalData.CountAttemptSendCommand
        End Get
    End Property

    Public ReadOnly Property CountReceivedBytesFlushed() As Integer
        Get
            Return GlobalData.CountReceivedBytesFlushed
        End Get
    End Property

    Public ReadOnly Property InstrumentTypeName() As String
        Get
            Return GlobalData.InstrumentTypeName
        End Get
    End Property

    Public ReadOnly Property FirmwareVersion() As String
        Get
            Return GlobalData.FirmwareVersion
        End Get
    End Property

    Public ReadOnly Property Is909() As Boolean
        Get
            Return InstrumentTypeName.Contains("909")
        End Get
    End Property

    Public ReadOnly Property SupportsTemperatureAndPressure() As Boolean
        Get
            Return IsCommandSupported(CMD845.C_RPRS)
        End Get
    End Property

    Public ReadOnly Property SupportsVolumeChannel2() As Boolean
        Get
            Return IsCommandSupported(CMD845.C_RUVL2)
        End Get
    End Property

    Public ReadOnly Property SupportsFPV() As Boolean
        Get
            Return IsCommandSupported(CMD845.C_RFPV)
        End Get
    End Property

    Public ReadOnly Property SupportsZCF() As Boolean
        Get
            Return IsCommandSupported(CMD845.C_RZCF)
        End Get
    End Property

    Public ReadOnly Property PressureUnit() As String
        Get
            Return ReturnCommandUnitText(CMD845.C_RPRS)
        End Get
    End Property

    Public ReadOnly Property SerialNumber() As String Implements IGasMeter.SerialNumber
        Get
            Return GlobalData.SerialNumber
        End Get
    End Property

    Public ReadOnly Property ID() As String Implements IGasMeter.ID
        Get
            Return GlobalData.ID
        End Get
    End Property

    Public ReadOnly Property IsConnected() As Boolean Implements IGasMeter.IsConnected
        Get
            Return GlobalData.IsConnected
        End Get
    End Property

    Public ReadOnly Property IsEnabled() As Boolean Implements IGasMeter.IsEnabled
        Get
            Return GlobalData.IsConnected
        End Get
    End Property

    Friend ReadOnly Property DeviceType() As modGlobal.EnumGasMeterDeviceTypeConstants Implements IGasMeter.DeviceType
        Get
            Return modGlobal.EnumGasMeterDeviceTypeConstants.Inline845
        End Get
    End Property

    Public ReadOnly Property LastDownloadDateText() As String Implements IGasMeter.LastDownloadDateText
        Get
            If GlobalData.LastDownloadDate = #12:00:00 AM# Then
                Return ""
            Else
                Return Format(GlobalData.LastDownloadDate, "dd/MM/yyyy HH:mm")
            End If
        End Get
    End Property

    Public Sub CancelDownload() Implements IGasMeter.CancelDownload
        GlobalData.DownloadCancelRequested = True
    End Sub

    Public Property PermissionChanged() As Boolean Implements IGasMeter.PermissionChanged
        Get
            Return GlobalData.PermissionsChanged
        End Get
        Set(ByVal value As Boolean)
            ' Setting True is ignored; only the Password setter raises the flag.
            If Not value Then GlobalData.PermissionsChanged = False
        End Set
    End Property

    Public ReadOnly Property RequestProgressOn() As Boolean Implements IGasMeter.RequestProgressOn
        Get
            Return GlobalData.intProgressOn > 0
        End Get
    End Property

    Public Function GetModemStatusText() As String Implements IGasMeter.GetModemStatusText
        With GlobalData
            If Not (.CommStream Is Nothing) Then
                If .CommStream.CurrentChannelType = CComStream.Channels.MODEM Then Return .CommStream.GetModemStatusText()
            End If
        End With
        Return ""
    End Function

    Public ReadOnly Property ConnectTimePC() As Date Implements IGasMeter.ConnectTimePC
        Get
            Return GlobalData.ConnectTimePC
        End Get
    End Property

    Public ReadOnly Property ConnectTimeDevice() As Date Implements IGasMeter.ConnectTimeDevice
        Get
            Return GlobalData.ConnectTimeDevice
        End Get
    End Property

    Public ReadOnly Property DeviceTime() As Date Implements IGasMeter.DeviceTime
        Get
            If GlobalData.ConnectTimeDevice <> #12:00:00 AM# Then
                Return New Date(Now.Ticks + GlobalData.DeviceTimeOffset)
            End If
        End Get
    End Property

    Public ReadOnly Property DeviceTimeOffsetSec() As Double Implements IGasMeter.DeviceTimeOffsetSec
        Get
            Return GlobalData.DeviceTimeOffset / TimeSpan.TicksPerSecond
        End Get
    End Property

    Public Property HasError() As Boolean Implements IGasMeter.HasError
        Get
            Return GlobalData.ErrorMessage.Length > 0
        End Get
        Set(ByVal value As Boolean)
            If Not value Then GlobalData.ErrorMessage = ""
        End Set
    End Property

    Public ReadOnly Property ErrorMessage() As String Implements IGasMeter.ErrorMessage
        Get
            Return GlobalData.ErrorMessage
        End Get
    End Property

    Public ReadOnly Property StatusMessage() As String Implements IGasMeter.StatusMessage
        Get
            If GlobalData.CommStream Is Nothing Then
                Return ""
            Else
                Dim statusTexts() As String = {GlobalData.CommStream.ActivityCurrLine, GlobalData.StatusDownload}
                Return JoinTextArray(statusTexts, "|", True, True)
            End If
        End Get
    End Property

    Public ReadOnly Property IsBusy() As Boolean Implements IGasMeter.IsBusy
        Get
            Return GlobalData.IsBusy
        End Get
    End Property

    ''' <summary>
    ''' Sends the password with C_WPWD while connected. A_ILVL means the device rejected it.
    ''' </summary>
    Public WriteOnly Property Password() As String Implements IGasMeter.Password
        Set(ByVal Value As String)
            Dim ErrorMessage As String = ""
            Dim ResponseCode As Byte

            With GlobalData
                If .IsConnected Then
                    If Not SendWriteCommand(CMD845.C_WPWD, AscEncoding.GetBytes(Value), ErrorMessage, ResponseCode) Then
                        .ErrorMessage = CStr(IIf(ResponseCode = ABUS845.A_ILVL, "Invalid password submitted", ErrorMessage))
                    End If
                    .PermissionsChanged = True
                End If
            End With
        End Set
    End Property

    Public Property AuthenticationRequired() As Boolean Implements IGasMeter.AuthenticationRequired
        Get
            Return GlobalData.AuthenticationRequired
        End Get
        Set(ByVal AuthReq As Boolean)
            If AuthReq = False Then GlobalData.AuthenticationRequired = AuthReq
        End Set
    End Property

    Public ReadOnly Property CanDownloadAlarms() As Boolean Implements IGasMeter.CanDownloadAlarms
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CanClearAlarms() As Boolean Implements IGasMeter.CanClearAlarms
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CanClearEventLog() As Boolean Implements IGasMeter.CanClearEventLog
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CanClearProfileData() As Boolean Implements IGasMeter.CanClearProfileData
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CanDownloadEventLog() As Boolean Implements IGasMeter.CanDownloadEventLog
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CanDownloadProfileData() As Boolean Implements IGasMeter.CanDownloadProfileData
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property CommStream() As CComStream Implements IGasMeter.CommStream
        Get
            With GlobalData
                If .CommStreamShared IsNot Nothing Then
                    Return .CommStreamShared
                Else
                    Return .CommStream
                End If
            End With
        End Get
    End Property

    Public Property MaintainOpenConnection As Boolean Implements IGasMeter.MaintainOpenConnection
        Get
            Return GlobalData.MaintainOpenConnection
        End Get
        Set(value As Boolean)
            GlobalData.MaintainOpenConnection = value
        End Set
    End Property

    Public ReadOnly Property TaskScheduler() As CTaskScheduler Implements IGasMeter.TaskScheduler
        Get
            Return LocalTaskScheduler
        End Get
    End Property

#End Region

End Class
