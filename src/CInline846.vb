Option Explicit On

Public Class CInline846
    Implements IGasMeter, modGlobal.ITextValueProvider

    Private Const FORMAT_DATE_TIME_INLINE As String = "d MMM yyyy, HH:mm:ss"
    Private Const FORMAT_TIME_INLINE As String = "HH:mm:ss"
    Private Const FORMAT_DATE_INLINE As String = "d MMM yyyy"
    ''' <summary>
    ''' The bit that turns a command into a write; SetDeviceValue ORs &amp;H8000 into the
    ''' command and LookupCommand strips it.
    ''' </summary>
    Private Const MASK_WRITE_BIT As UInt16 = &H8000

    ''' <summary>
    ''' Per-kind retry limits for SendCommand. Values below 1 passed by callers fall back to
    ''' these.
    ''' </summary>
    Private Const DEFAULT_MAX_COUNT_INVALID_DATA As Integer = 2
    Private Const DEFAULT_MAX_COUNT_INVALID_CRC As Integer = 5
    Private Const DEFAULT_MAX_COUNT_NO_RESPONSE As Integer = 2

    Private Const STR_UNKNOWN_COMMAND As String = "Unknown command"

    Private WithEvents objCommStream As CComStream

    Private Const DEFAULT_BAUD_RATE As Integer = 9600
    ''' <summary>
    ''' 255 also serves as the byte mask, the FF preamble and start-marker byte, and the
    ''' checksum modulus.
    ''' </summary>
    Private Const MAX_SEQUENCE_NUMBER As Integer = 255
    ''' <summary>
    ''' Replies begin with 06 after an FF byte; requests built by CreatePacket begin with 02.
    ''' </summary>
    Private Const CHAR_START_OF_MESSAGE_FROM_SLAVE As Byte = &H6
    Private Const CHAR_START_OF_MESSAGE_FROM_MASTER As Byte = &H2

    Private Packer As New CPacketPacker(True)

    ''' <summary>
    ''' One command reply and its decoded value. Command is the cache key. ResponseData keeps
    ''' the raw reply, so it can be decoded again or reused as the header of a write.
    ''' </summary>
    Private Structure StructCommandResponse
        Dim Command As UInt16
        Dim ResponseCode As UInt16
        Dim ResponseData() As Byte
        ''' <summary>
        ''' The upper five bits of the first reply byte.
        ''' </summary>
        Dim ValueType As Byte
        ''' <summary>
        ''' The low three bits of the first reply byte. For &amp;HE0 values it is a byte count
        ''' instead of a number of decimals.
        ''' </summary>
        Dim DecimalPosition As Byte
        Dim Units As Byte
        Dim UnitsText As String 'Provides the symbol for the units (if any)
        Dim DataLength As Integer
        Dim Value As Object
        Dim ValueString As String
        Dim EntriesLookup() As String
        Dim IndexLookup As Integer
        Dim IsReadOnly As Boolean
        Dim ProcessCorruptData As Boolean 'Determines whether or not to process data with invalid checksum or incomplete information
        Dim CorruptData As Boolean 'Whether or not the data was flagged as 'corrupt' during processing
        Dim TimedOut As Boolean
        Dim RefreshRequired As Boolean 'Flag that indicates whether or not a device refresh operation is required
        Dim ErrorMessage As String
        Dim TimeInstanceInvalidPassword As Decimal 'Time stamp to monitor command access failure due to invalid / expired password
        Dim ReturnCodeSendCommand As Integer
    End Structure

    ''' <summary>
    ''' Only stores settings; nothing is opened until Connect. A CommStreamShared that is
    ''' supplied is used as it is and kept open (MaintainOpenConnection True). Connect then
    ''' neither reopens it nor changes its baud rate.
    ''' </summary>
    Public Sub New(ByVal ComPortName As String, Optional ByVal ModemDialin As String = "", Optional ByVal ModemInitString As String = "", Optional ByVal CommStreamShared As CComStream = Nothing, Optional ByVal NetworkHost As String = "", Optional ByVal NetworkPort As String = "")
        '============================================================
        'This class presumes that the calling routine has populated the 'com port'
        'array with valid COM ports containing devices
        '------------------------------------------------------------

        With GlobalData
            .ID = ""
            ' Starting at 255 makes the first packet's sequence number 0 once SendPacket wraps
            ' it.
            .SequenceNumber = MAX_SEQUENCE_NUMBER
            .AddressMaster = &H11
            ' A value of 0 lets ReceivePacket take the slave address from the first reply that
            ' carries one.
            .AddressSlave = 0 'Ignore address by default

            .ModemDialin = ModemDialin
            .ModemInitString = ModemInitString
            .NetworkHost = NetworkHost
            .NetworkPort = NetworkPort
            .CommStream = Nothing

            .MaintainOpenConnection = False 'Default setting
            If Not (CommStreamShared Is Nothing) Then
                .CommStream = CommStreamShared
                .CommStreamShared = CommStreamShared
                .MaintainOpenConnection = True

                .CommChannel = .CommStream.CurrentChannelType
                .ComPort = ComPortName
                ' With no port name given, the shared stream's own port name is used.
                If ComPortName.Length = 0 And (Not .CommStream Is Nothing) AndAlso Not (.CommStream.CommPort Is Nothing) Then .ComPort = .CommStream.CommPort.PortName

                .BaudRates = New Integer() {DEFAULT_BAUD_RATE}
            Else
                'Use the currently selected connection type to determine the communications channel
                'when creating a new instance of the CInline846 class.
                .ComPort = ComPortName
                If .ModemDialin.Length > 0 Then
                    .CommChannel = CComStream.Channels.MODEM
                ElseIf frmMain.tbConType.SelectedTab.Text = "Network" Then
                    ' The channel follows the caption of the selected tab on frmMain, so
                    ' network connections depend on that caption reading 'Network'.
                    .CommChannel = CComStream.Channels.NETWORK
                Else
                    .CommChannel = CComStream.Channels.RS232
                End If
                .BaudRates = New Integer() {DEFAULT_BAUD_RATE}
            End If
            objCommStream = .CommStream

            ' Timeouts are in seconds: the wait for the first byte, then the allowed silence
            ' once a reply has started. Modem and network links wait 5 s for the first byte,
            ' and a modem allows 15 s of silence during a reply.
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

            .IsConnected = False
            .PermissionsChanged = False
            .intProgressOn = 0
            .ErrorMessage = ""
            .ErrorCode = ""
            .StatusMessage = ""
            .IsBusy = False
            .Password = ""
            .TimeInstancePasswordSet = -1
            .TicksAuthenticationNext = 0
            ' 3,000,000,000 ticks of 100 ns is 300 seconds between automatic password resends.
            .TicksAuthenticationInterval = 3000000000L

            ' ReDim to -1 gives an empty array, so Length is 0 and loops over it do nothing.
            ReDim .CommandResponseCache(-1)
            ReDim .EmptyData(-1)
            .LastDownloadDate = #12:00:00 AM#
            .DownloadCancelRequested = False

            .StatusCommand = ""
            .StatusDownload = ""

            ' DeviceUnits must be filled before any reply is processed, because every decode
            ' looks up its units byte there.
            DefineDeviceUnits()

            ' Template copied into new cache entries and into locally decoded data. Its arrays
            ' are empty rather than Nothing, so Length checks on a fresh entry do not throw.
            With .BlankCommandResponseCacheEntry
                .Command = Nothing
                .ResponseCode = Nothing
                ReDim .ResponseData(-1)
                .DecimalPosition = Nothing
                .Units = 0
                .ValueType = Nothing
                .Value = Nothing
                .ValueString = ""
                .DataLength = Nothing
                ReDim .EntriesLookup(-1)
                .IndexLookup = -1
                .IsReadOnly = False
                .ErrorMessage = ""
                .ProcessCorruptData = False
                .CorruptData = False
                .TimedOut = False
                .RefreshRequired = False
                .TimeInstanceInvalidPassword = Nothing
                .ReturnCodeSendCommand = Nothing
            End With

            .AuthenticationRequired = False

            .ReceivingProfileData = False

            .TextValueProviderEntries = {}

            .IndexDataMostRecentlyReceivedPacket = -1

            LocalTaskScheduler = New CTaskScheduler

            ' Date.MaxValue marks the freeze timer as not yet read, and FreezeTimerSeconds
            ' queries the device while it holds.
            .FreezeTimeMoment = Date.MaxValue
            .FreezeTimeMinutes = Nothing

            ' Information obtained from the ABB Modbus command documentation:

            ReDim .CommandSpecs(-1)

            ' Each entry gives a description and the command that reads the value. It then
            ' gives the commands for its units, its fixed/auto status and its fixed value,
            ' with 0 where there is none. Lookups go by the value command.
            DefineCommandSpecs("Uncorrected volume", &H4007, &H4062)
            DefineCommandSpecs("Corrected volume", &H4005, &H4062)
            DefineCommandSpecs("Corrected volume remainder", &H4009, &H4062)
            DefineCommandSpecs("Uncorrected volume remainder", &H400B, &H4062)

            ' For example, pressure is read with &H4000, its units with &H4060, its fixed/auto
            ' status with &H409A and its fixed value with &H4095. &H4095 is also listed below
            ' as a value command of its own.
            DefineCommandSpecs("Pressure", &H4000, &H4060, &H409A, &H4095)
            DefineCommandSpecs("Auxilliary pressure", &H4001, &H4060, &H409E, &H4099)
            DefineCommandSpecs("Temperature", &H4002, &H4061, &H409B, &H4096)
            DefineCommandSpecs("Case temperature", &H4003, &H4061, &H409C, &H4097)
            DefineCommandSpecs("Pressure correction factor", &H4021)
            DefineCommandSpecs("Temperature correction factor", &H4022)
            DefineCommandSpecs("Correction factor", &H4034)
            DefineCommandSpecs("Specific Gravity of Gas", &H4050)
            DefineCommandSpecs("Percentage CO₂ of Gas", &H4051)
            DefineCommandSpecs("Percentage Nitrogen of Gas", &H4052)
            DefineCommandSpecs("Super compressibility factor (FPV)", &H4020, 0, &H409D, &H4098)

            DefineCommandSpecs("Fixed pressure", &H4095, &H4060)
            DefineCommandSpecs("Fixed auxilliary pressure", &H4099, &H4060)
            DefineCommandSpecs("Fixed temperature", &H4096, &H4061)
            DefineCommandSpecs("Fixed case temperature", &H4097, &H4061)
            DefineCommandSpecs("Fixed FPV", &H4098)

            DefineCommandSpecs("Base temperature", &H4054, &H4061)
            DefineCommandSpecs("Base pressure", &H4053)
            DefineCommandSpecs("Gauge offset (zone pressure)", &H4055)

            DefineCommandSpecs("Pressure units", &H4060)
            DefineCommandSpecs("Temperature units", &H4061)
            DefineCommandSpecs("Volumetric units", &H4062)

            'To return result in same units (and to the same number of decimal places) as used by Unc. and Cor. Vol.
            DefineCommandSpecs("Uncorrected Vol Scale Factor", &H4063)
            ' Both scale factor entries use &H4063. GetCommandSpecs returns the first match,
            ' so two entries with one command must carry the same specs.
            DefineCommandSpecs("Corrected Vol Scale Factor", &H4063)

            DefineCommandSpecs("FPV Type", &H4023)

        End With

    End Sub

    ''' <summary>
    ''' Appends one spec, growing the array by one element per call.
    ''' </summary>
    Private Sub DefineCommandSpecs(ByVal [Description] As String, ByVal Command As UInt16, Optional ByVal CommandUnits As UInt16 = 0, Optional ByVal CommandFixedAutoStatus As UInt16 = 0, Optional ByVal CommandFixedValue As UInt16 = 0)
        '============================================================
        'Add new command specifications
        '------------------------------------------------------------
        With GlobalData
            ReDim Preserve .CommandSpecs(.CommandSpecs.Length)
            With .CommandSpecs(.CommandSpecs.Length - 1)
                .Description = Description
                .Command = Command
                .CommandUnits = CommandUnits
                .CommandFixedAutoStatus = CommandFixedAutoStatus
                .CommandFixedValue = CommandFixedValue
            End With
        End With
    End Sub

    ''' <summary>
    ''' Finds the first spec whose value command equals CommandReference and copies out its
    ''' three related commands, with 0 meaning none. Returns False and leaves the ByRef values
    ''' as passed when no spec matches.
    ''' </summary>
    Friend Function GetCommandSpecs(ByVal CommandReference As UInt16, Optional ByRef CommandUnits As UInt16 = 0, Optional ByRef CommandFixedAutoStatus As UInt16 = 0, Optional ByRef CommandFixedValue As UInt16 = 0) As Boolean
        '============================================================
        'Retrieves the 'command specs' associated with 'CommandReference'
        '------------------------------------------------------------

        Dim i As Integer

        ' Find the position for 'CommandReference':
        For i = 0 To GlobalData.CommandSpecs.Length - 1
            With GlobalData.CommandSpecs(i)
                If CommandReference = .Command Then
                    CommandUnits = .CommandUnits
                    CommandFixedAutoStatus = .CommandFixedAutoStatus
                    CommandFixedValue = .CommandFixedValue
                    Return True
                End If
            End With
        Next

        'No command specs found if reached here:
        Return False

    End Function

    ''' <summary>
    ''' Fills all 256 slots, so any units byte from the device can index DeviceUnits without a
    ''' range check. Slot 0 is an empty symbol for 'no units'.
    ''' </summary>
    Private Sub DefineDeviceUnits()
        '============================================================
        'Defines 'device units'
        '------------------------------------------------------------

        Dim i As Integer

        With GlobalData
            ReDim .DeviceUnits(255)

            .DeviceUnits(0) = {"", "No Units"}
            .DeviceUnits(1) = {"PSI", "Pounds per square Inch"}
            .DeviceUnits(2) = {"kPa", "Kilopascals"}
            .DeviceUnits(3) = {"atm", "Atmospheres"}
            .DeviceUnits(4) = {"Mpa", "Megapascals"}
            .DeviceUnits(5) = {"bar", "Bar"}
            .DeviceUnits(16) = {"°C", "Degrees Celsius"}
            .DeviceUnits(17) = {"°F", "Degrees Fahrenheit"}
            .DeviceUnits(18) = {"°R", "Degrees Rankine"}
            .DeviceUnits(19) = {"°K", "Kelvin"}
            .DeviceUnits(24) = {"%", "Percent"}
            .DeviceUnits(28) = {"l/m", "Litres / Minute"}
            .DeviceUnits(29) = {"%/s", "Percent / Second"}
            .DeviceUnits(30) = {"MPa/s", "MPa / Second"}
            .DeviceUnits(33) = {"mA", "Milliamps"}
            .DeviceUnits(34) = {"A", "Amps"}
            .DeviceUnits(36) = {"mV/V", "Millivolts / Volt"}
            .DeviceUnits(37) = {"V", "Volts"}
            .DeviceUnits(38) = {"mV", "Millivolts"}
            .DeviceUnits(39) = {"W", "Watts"}
            .DeviceUnits(40) = {"kW", "Kilowatts"}
            .DeviceUnits(48) = {"secs", "Seconds"}
            .DeviceUnits(49) = {"mins", "Minutes"}
            .DeviceUnits(50) = {"hrs", "Hours"}
            .DeviceUnits(51) = {"days", "Days"}
            .DeviceUnits(52) = {"Hz", "Hertz"}
            .DeviceUnits(53) = {"S/sec", "Samples / Second"}
            .DeviceUnits(54) = {"ticks", "Timer Ticks"} 'probably not used
            .DeviceUnits(55) = {"months", "Months"} 'probably not used
            .DeviceUnits(56) = {"yrs", "Years"} 'probably not used
            .DeviceUnits(57) = {"kHz", "Kilohertz"}
            .DeviceUnits(58) = {"MHz", "Megahertz"}
            .DeviceUnits(60) = {"g", "Grams"}
            .DeviceUnits(61) = {"kg", "Kilograms"}
            .DeviceUnits(62) = {"t", "Tonnes"}
            .DeviceUnits(63) = {"lb", "Pounds"}
            .DeviceUnits(70) = {"mm", "Millimetres"}
            .DeviceUnits(71) = {"m", "Metres"}
            .DeviceUnits(72) = {"km", "Kilometres"}
            .DeviceUnits(73) = {Chr(34), "Inches"}
            .DeviceUnits(74) = {"ft", "Feet"}
            .DeviceUnits(75) = {"yrd", "Yard"}
            .DeviceUnits(76) = {"miles", "Mile"}
            .DeviceUnits(82) = {"m/s", "Metres / Second"}
            .DeviceUnits(90) = {"rpm", "Revolutions / Minute"}

            ' Include some of the 'additional' units:
            .DeviceUnits(&HC0) = {"mol%", "Molar percentage"} 'Units: Molar percentage
            .DeviceUnits(&HC1) = {"m³", "Cubic metres"} 'Volume units: Cubic metres
            .DeviceUnits(&HC2) = {"m³x10", "Cubic metres x 10"} 'Volume units:   Cubic metres x 10
            .DeviceUnits(&HC3) = {"m³x100", "Cubic metres x 100"} 'Volume units:   Cubic metres x 100
            .DeviceUnits(&HC4) = {"m³x1000", "Cubic metres x 1000"} ' Volume units:   Cubic metres x 1000
            .DeviceUnits(&HC5) = {"m³x10000", "Cubic metres x 10000"} ' Volume units:   Cubic metres x 10000
            .DeviceUnits(&HC6) = {"ft³", "Cubic feet"} ' Volume units:   Cubic feet
            .DeviceUnits(&HC7) = {"ft³x10", "Cubic feet x 10"} ' Volume units:   Cubic feet x 10
            .DeviceUnits(&HC8) = {"ft³x100", "Cubic feet x 100"} ' Volume units:   Cubic feet x 100
            .DeviceUnits(&HC9) = {"ft³x1000", "Cubic feet x 1000"} ' Volume units:   Cubic feet x 1000
            .DeviceUnits(&HCA) = {"ft³x10000", "Cubic feet x 10000"} ' Volume units:   Cubic feet x 10000
            .DeviceUnits(&HCB) = {"kPaG", "Kilopascals Guage"} ' Units:Kilopascals Gauge
            .DeviceUnits(&HCC) = {"PSIG", "Pounds per square inch Guage"} ' Units:Pounds per square inch gauge

            ' Codes not listed get their own number as the symbol, so units byte 7 shows as
            ' '7'.
            For i = 0 To UBound(.DeviceUnits)
                If .DeviceUnits(i) Is Nothing Then .DeviceUnits(i) = {CStr(i), "<undefined>"}
            Next
        End With

    End Sub

    ''' <summary>
    ''' Detection succeeds when a well-formed reply with the right sequence number comes back
    ''' for &amp;H405. The reply's response code and content are not checked.
    ''' </summary>
    Public Function DetectDevice() As Boolean

        Dim Result As Boolean

        Dim Data(-1) As Byte
        Dim Index As Integer

        ' Forced read in corrupt-data mode, allowing up to 2 timeouts, 10 bad checksums and 5
        ' invalid packets.
        Index = ReturnCommandResponseCacheIndex(&H405, Data, True, True, True, True, 2, 10, 5)
        Result = False
        With GlobalData.CommandResponseCache(Index)
            Result = (.ReturnCodeSendCommand = 1)
        End With

        'Return success or failure:
        Return Result

    End Function

    ''' <summary>
    ''' Compares a fresh read of &amp;H404 with the serial number stored by Connect. Returns
    ''' True only when errorMessage stays empty; a failed read and a different number both fill
    ''' it.
    ''' </summary>
    Public Function CheckSerialNumber(Optional ByRef [errorMessage] As String = "") As Boolean Implements IGasMeter.CheckSerialNumber
        '============================================================
        'Checks the serial number of the currently connected device
        'and ascertains that it matches the serial number originally connected
        '------------------------------------------------------------
        Dim SerialNumberReturned As String
        Dim Command As UInt16
        Dim DeviceUnits As String

        [errorMessage] = ""

        SerialNumberReturned = ""
        Command = &H404
        DeviceUnits = ""
        If GetDeviceValue(Command, SerialNumberReturned, DeviceUnits, [errorMessage], False, True) Then
            If SerialNumberReturned <> GlobalData.SerialNumber Then
                [errorMessage] = String.Format("Serial number ({0}) of currently connected device is different from serial number ({1}) of device initially connected. Please reconnect.", SerialNumberReturned, GlobalData.SerialNumber)
            End If
        Else
            [errorMessage] = "Failed to read serial number from device: " & [errorMessage]
        End If

        'Return success / failure:
        Return [errorMessage] = ""

    End Function

    ''' <summary>
    ''' Return codes: 1 connected; -1 no port or host; -2 the channel could not be opened, or a
    ''' kept-open stream was not running; -3 the channel opened but detection, the identity read
    ''' or the time read failed; -4 no channel type. IsConnected becomes True only after the
    ''' device time has been read.
    ''' </summary>
    Public Function Connect() As Integer
        '============================================================
        'Connects to the device using the configured channel
        'Returns 1 for success, a negative value for failure
        '------------------------------------------------------------
        Dim Result As Integer
        Dim response As Integer
        Dim vDeviceVal As Object = Nothing
        Dim strErrorMessage As String = "" 'The error message if fails to communicate
        Dim BaudRate As Integer
        Dim ChannelUsed As CComStream.Channels = CComStream.Channels.UNKNOWN
        Dim tmpConnected As Boolean = False

        'Make sure that connection is closed
        Disconnect()

        boolAbortConnection = False 'This variable can be set by another thread
        boolCancelRequested = False 'This variable can be set by another thread

        With GlobalData

            'Flag that can be set by control in a separate thread:
            HasError = False

            If .CommChannel <> 0 Then

                'Either a com port or a network host is required, with interpretation left to the Comm Stream class
                If .ComPort.Length > 0 Or .NetworkHost.Length > 0 Then

                    'Set the active CommStream:
                    .CommStream = .CommStreamShared
                    ' A new stream is created only when there is no shared one. objCommStream
                    ' is rebound either way, so DataReceived events come from the active
                    ' stream.
                    If (.CommStream Is Nothing) Then .CommStream = New CComStream(.ComPort, "", "", .ComPort, .ModemDialin, .ModemInitString, 0, .NetworkHost, .NetworkPort)
                    objCommStream = .CommStream

                    ' Every path through the loop body ends in Exit For, so only the first
                    ' entry of BaudRates is ever tried.
                    For Each BaudRate In .BaudRates

                        ' A kept-open stream is neither closed nor reconfigured here; it must
                        ' already be running.
                        If Not .MaintainOpenConnection Then

                            'Close comm stream if already open:
                            .CommStream.Close()

                            'Set baud rate:
                            .CommStream.BaudRateRS232 = BaudRate

                            'Open the channel:
                            response = .CommStream.Open(.CommChannel, 1)

                        Else
                            If .CommStream.IsRunning() Then
                                response = 1
                            Else
                                response = -1
                            End If

                        End If

                        'Only continue connecting if port successfully opened:
                        If response = 1 Then
                            Result = -3

                            If DetectDevice() Then
                                ' DetectDevice cached &H405 with ProcessCorruptData True. The
                                ' read below asks with False, and that difference makes the
                                ' cache send the command again.
                                Dim DeviceUnits As String = ""

                                'Read the identity of the connected device:
                                If GetDeviceValue(&H405US, vDeviceVal, DeviceUnits, strErrorMessage, False, True) Then

                                    tmpConnected = True
                                    .ID = Trim(CStr(vDeviceVal))

                                    ' Read in corrupt-data mode; a failed read leaves an empty
                                    ' string instead of stopping the connection.
                                    .SerialNumber = ReturnDeviceValueText(&H404)
                                    .FirmwareVersion = ReturnDeviceValueText(&H403)

                                    ' With a blank identity, the serial number just read is
                                    ' used as ID.
                                    If .ID.Length = 0 Then .ID = SerialNumber

                                    'Query the device's time:
                                    If QueryDeviceTime(.ConnectTimeDevice, .ConnectTimePC, strErrorMessage) Then
                                        .IsConnected = True
                                        Result = 1
                                    Else
                                        .ErrorMessage = "Could not read time from device " & .SerialNumber & ". " & strErrorMessage
                                    End If

                                End If

                                'Device Not Connected
                                If Not tmpConnected And .ErrorMessage.Length = 0 Then
                                    ' Reached when the identity read failed without any
                                    ' earlier error text.
                                    .ErrorMessage = "Could not communicate with device."
                                    Disconnect()
                                End If

                            Else
                                .ErrorMessage = "Device (846) not detected"
                            End If

                            Exit For

                            'Failed to open the com port (using this connection)
                        Else
                            .ErrorMessage = "Unable to open communications channel"
                            If Not (.CommStream Is Nothing) Then .ErrorMessage &= (vbCrLf & .CommStream.ErrorMessage)
                            Result = -2
                            Exit For
                        End If

                    Next BaudRate

                Else
                    'No com port or network host specified:
                    Result = -1
                End If

            Else

                'The direct connection was not created with a CommChannel indicated:
                Result = -4
            End If

        End With

        Return Result

    End Function

    ''' <summary>
    ''' Reads the device clock (&amp;H440) and records its difference from the PC clock in
    ''' DeviceTimeOffset. A device time that falls between the PC times taken just before and
    ''' just after the query counts as no offset. Otherwise the offset is the device time minus
    ''' the midpoint of those two PC times. With PC times of 10:00:00 and 10:00:02 and a device
    ''' time of 10:05:01, the midpoint is 10:00:01 and the offset is 5 minutes, or 3,000,000,000
    ''' ticks. Returns False when the read fails or the value is not a date.
    ''' </summary>
    Private Function QueryDeviceTime(Optional ByRef DeviceTime As Date = Nothing, Optional ByRef QueryTimePC As Date = Nothing, Optional ByRef ErrorMessage As String = "") As Boolean
        '============================================================
        'Queries the time from the device and returns it in 'DeviceTime'
        'Populates 'QueryTimePC' to assume the mid point between
        ' the pre- and post-query times in the PC clock
        '------------------------------------------------------------
        Const FN As String = "QueryDeviceTime"

        Dim DeviceUnits As String = ""
        Dim TimePCPre As Date
        Dim TimePCPost As Date
        Dim vField As Object = Nothing

        ErrorMessage = ""
        ' Reset first, so a failed query leaves 0 rather than an older offset.
        GlobalData.DeviceTimeOffset = 0

        QueryTimePC = Now 'Record the time that the query was submitted
        TimePCPre = QueryTimePC

        'Avoid a cast exception when the date/time had been saved with an invalid DST hour
        If GetDeviceValue(&H440US, vField, "", ErrorMessage, False, True) Then
            TimePCPost = Now

            'Assign the date/time to 'returned value':
            Try
                DeviceTime = CDate(vField)
            Catch ex As Exception
                ' The default Date marks a value that could not be converted, and the check
                ' below treats it as a failed read.
                DeviceTime = #12:00:00 AM#
            End Try
            If DeviceTime <> #12:00:00 AM# Then
                'If the calculated device time fell outside the 'window' of querying it
                'from the pc, then record the offset from the PC's time
                If DeviceTime.Ticks < TimePCPre.Ticks Or DeviceTime.Ticks > TimePCPost.Ticks Then
                    'Assume 'query PC time' to be mid-point between pre and post query times:
                    QueryTimePC = New Date(CLng(TimePCPre.Ticks / 2 + TimePCPost.Ticks / 2))
                    GlobalData.DeviceTimeOffset = DeviceTime.Ticks - QueryTimePC.Ticks
                Else
                    'Assume 'query PC time' to be time returned from device:
                    QueryTimePC = DeviceTime
                End If
                Return True

            End If
        End If

        'Return failure:
        Return False

    End Function

    Public Sub Disconnect()
        '============================================================
        'Closes the connection
        '------------------------------------------------------------
        Call Close()
    End Sub

    ''' <summary>
    ''' When connected to a running stream, a password is sent before closing and its reply is
    ''' ignored. A kept-open stream stays open; only this object's references to it are dropped.
    ''' After this, the CommStream property still returns CommStreamShared when one was kept.
    ''' </summary>
    Public Sub Close() 'Closes the current connection to the device
        '============================================================
        '
        '------------------------------------------------------------
        With GlobalData
            If .IsConnected And (Not CommStream Is Nothing) AndAlso CommStream.IsRunning() Then
                SendPassword("DUMMYPWD", "", 1, False)
            End If
            If Not (.MaintainOpenConnection) Then
                If Not (.CommStream Is Nothing) Then .CommStream.Close()
                .CommStreamShared = Nothing
            End If
            .CommStream = Nothing
            objCommStream = Nothing
            .IsConnected = False
        End With
    End Sub

    ''' <summary>
    ''' Turns lines of the form 'name 0xHEX comment' into VB constant declarations, copies them
    ''' to the clipboard and returns how many were made, or 0 for a missing file. For 'Pressure
    ''' 0x4000 Live pressure 12' the result is a tab, 'Private Const Pressure As UInt16 =
    ''' &amp;H4000', two tabs and the comment "' Live pressure ". Spaces in a name become
    ''' underscores, and two digits at the end of a line are taken as a page number and removed.
    ''' </summary>
    Public Shared Function ProcessCommandsFromPDF(ByVal PathSource As String) As Integer
        '============================================================
        'Takes a copy of the values presented in the ABB template documents
        'and returns a set of 'constant definitions' for program reference
        '------------------------------------------------------------
        Dim objLines() As String
        Dim LineNext As String
        Dim entriesList() As String
        Dim entryNext As String

        entriesList = {}

        Dim regValue As New System.Text.RegularExpressions.Regex("(?<varname>[\w\d\s]+)\s0x(?<hexvalue>[0-9A-F]+)\s+(?<comment>.+)")
        Dim regPage As New System.Text.RegularExpressions.Regex("(?<page>\d\d)$")

        Dim regResult As System.Text.RegularExpressions.Match

        If IO.File.Exists(PathSource) Then
            objLines = IO.File.ReadAllLines(PathSource, modGlobal.AscEncoding)

            For Each LineNext In objLines
                If LineNext.Length > 0 Then
                    regResult = regValue.Match(LineNext)
                    If regResult.Success Then

                        'Create the entry from the variables:
                        entryNext = vbTab & "Private Const " & regResult.Groups("varname").Value.Replace(" ", "_") & " As UInt16 = &H" & regResult.Groups("hexvalue").Value & vbTab & vbTab & "' " & Trim(regResult.Groups("comment").Value)

                        'Check if the entry contains a 'page' reference, and remove it if so:
                        regResult = regPage.Match(entryNext)
                        If regResult.Success Then
                            entryNext = Left(entryNext, entryNext.Length - regResult.Groups("page").Value.Length)
                        End If
                        Call AppendText(entriesList, entryNext, True)

                    End If
                End If
            Next

            If entriesList.Length > 0 Then
                System.Windows.Forms.Clipboard.Clear()
                System.Windows.Forms.Clipboard.SetText(Join(entriesList, vbCrLf))
                MsgBox("Copied " & entriesList.Length & " lines to the clipboard")
            End If
        End If

        Return entriesList.Length

    End Function

    ''' <summary>
    ''' Works like ProcessCommandsFromPDF on lines of the form 'name number text symbol'. Each
    ''' line gives a constant and a DeviceUnits assignment, with the last word as the symbol and
    ''' the rest as the description. The count returned includes 2 for the blank lines between
    ''' the two blocks, so a missing file still returns 2.
    ''' </summary>
    Public Shared Function ProcessUnitsFromPDF(ByVal PathSource As String) As Integer
        '============================================================
        'Takes a copy of the values presented in the ABB template documents
        'and returns a set of 'constant definitions' for program reference
        '------------------------------------------------------------
        Dim objLines() As String
        Dim LineNext As String
        Dim entriesList() As String
        Dim unitsList() As String
        Dim arrayName As String
        Dim entryNext As String

        entriesList = {}
        unitsList = {}
        arrayName = ".DeviceUnits"

        Dim regValue As New System.Text.RegularExpressions.Regex("(?<varname>[\w\s]+)\s(?<value>\d+)\s+(?<tailtext>.+)")
        ' RightToLeft makes the match start from the end, so abbr is the final run of
        ' non-space characters.
        Dim regUnits As New System.Text.RegularExpressions.Regex("(?<comment>.*)(?<abbr>[^\s]+)$", System.Text.RegularExpressions.RegexOptions.RightToLeft)

        Dim regResult As System.Text.RegularExpressions.Match

        Dim keyNext As String = ""
        Dim valueNext As String = ""
        Dim commentText As String = ""
        Dim abbrText As String = ""

        If IO.File.Exists(PathSource) Then
            objLines = IO.File.ReadAllLines(PathSource, modGlobal.AscEncoding)

            For Each LineNext In objLines
                If LineNext.Length > 0 Then
                    regResult = regValue.Match(LineNext)
                    If regResult.Success Then
                        keyNext = regResult.Groups("varname").Value.Replace(" ", "_")
                        valueNext = regResult.Groups("value").Value
                        regResult = regUnits.Match(regResult.Groups("tailtext").Value)
                        If regResult.Success Then
                            commentText = Trim(regResult.Groups("comment").Value)
                            abbrText = Trim(regResult.Groups("abbr").Value)

                            'Create units entry:
                            entryNext = arrayName & "(" & valueNext & ")={""" & abbrText & """,""" & commentText & """}"
                            Call AppendText(unitsList, entryNext, True)

                        End If

                        'Create the entry from the variables:
                        entryNext = vbTab & "Private Const " & keyNext & " As UInt16 = " & valueNext & vbTab & vbTab & "' " & Trim(commentText)
                        Call AppendText(entriesList, entryNext, True)

                    End If
                End If
            Next

            If entriesList.Length > 0 Then
                System.Windows.Forms.Clipboard.Clear()
                System.Windows.Forms.Clipboard.SetText(Join(entriesList, vbCrLf) & vbCrLf & vbCrLf & Join(unitsList, vbCrLf))
                MsgBox("Copied " & (entriesList.Length + unitsList.Length + 2) & " lines to the clipboard")
            End If
        End If

        Return (entriesList.Length + unitsList.Length + 2)

    End Function

    ''' <summary>
    ''' NameCommandPairs has one row per field and three columns: display name, command, and
    ''' units. The units are given either as text or as a UInt16 command whose value is the
    ''' units text. A command that cannot be read as UInt16 becomes UInt16.MaxValue and the row
    ''' is skipped, so &amp;HFFFF itself cannot be requested. Command 0 gives a labelled row
    ''' with an empty value. A failed read still adds a row, with the error in angle brackets. A
    ''' successful read that returns Nothing adds no row, and neither does an empty value with
    ''' an empty name.
    ''' </summary>
    Public Function ReturnDeviceValueRecords(ByVal NameCommandPairs(,) As Object) As CTextRecord
        '============================================================
        'Returns a record containing name / value / units entries for the
        'commands specified in 'NameCommandPairs'
        '------------------------------------------------------------
        Dim strName As String = ""
        Dim objCommand As UInt16
        Dim objDetailRecord As CTextRecord = Nothing
        Dim objDisplayRecord As CTextRecord
        Dim objValueAsString As Object = Nothing
        Dim strUnitText As String = ""
        Dim strOptionalUnitText As String = ""
        Dim strErrorMesasge As String = ""
        Dim intIndex As Integer
        Dim objOptionalCommand As UInt16
        Dim objOptionalValueNext As Object = Nothing
        Dim OptionalErrorMessage As String = ""
        Dim PopulateRecord As Boolean = False

        ' Length of a two-dimensional array counts every element, so Length \ 3 is the row
        ' count: 4 rows of 3 columns are 12 elements.
        For intIndex = 0 To (NameCommandPairs.Length \ 3) - 1

            strName = NameCommandPairs(intIndex, 0)
            Try
                objCommand = NameCommandPairs(intIndex, 1)
            Catch savEx As Exception
                objCommand = UInt16.MaxValue
            End Try
            'Ensure that unit text is retrieved and displayed next to the value
            'when device value cannot be validated or retrieved
            Try
                If TypeOf (NameCommandPairs(intIndex, 2)) Is String Then
                    strOptionalUnitText = NameCommandPairs(intIndex, 2)
                ElseIf TypeOf (NameCommandPairs(intIndex, 2)) Is UInt16 Then
                    'Try to retrieve the units from the Command, if valid
                    objOptionalCommand = NameCommandPairs(intIndex, 2)
                    If GetDeviceValue(objOptionalCommand, objOptionalValueNext, strOptionalUnitText, OptionalErrorMessage, False, False, False) Then
                        strOptionalUnitText = objOptionalValueNext
                    Else
                        strOptionalUnitText = "ERROR: " & OptionalErrorMessage
                    End If
                End If
            Catch savEx As Exception
                strOptionalUnitText = "" 'Nothing' value supplied for 'units'
            End Try

            If objCommand <> UInt16.MaxValue Then
                PopulateRecord = True

                If objCommand = 0 Then
                    'This is simply a defined field:
                    objValueAsString = ""
                Else
                    If GetDeviceValue(objCommand, objValueAsString, strUnitText, strErrorMesasge, True, False, False, False) Then
                        PopulateRecord = True
                        If objValueAsString Is Nothing OrElse (CStr(objValueAsString).Length = 0 And strName.Length = 0) Then PopulateRecord = False
                    Else
                        'Return the error message as it occurred:
                        objValueAsString = "<" & strErrorMesasge & ">"
                    End If

                    If PopulateRecord Then
                        ' Units from the device replace the supplied units only when the
                        ' device returns some.
                        If strUnitText.Length > 0 Then strOptionalUnitText = strUnitText
                    End If
                End If

                'If going to populate the record, add the defined fields:
                If PopulateRecord Then
                    objDisplayRecord = CTextRecord.Insert(objDetailRecord, CTextRecord.EnumInsertionTypes.itLast, New CTextRecord(True, True))
                    objDisplayRecord.SetValues(New String(,) {{"NAME", strName}, {"VAL", CStr(objValueAsString)}, {"UNIT", strOptionalUnitText}})
                End If
            End If

        Next

        Return objDetailRecord

    End Function

    ''' <summary>
    ''' Returns True only when IsBusy is clear and no abort is requested. DoEvents keeps the UI
    ''' responsive while another command finishes. Timeout is in seconds.
    ''' </summary>
    Private Function WaitWhileBusy(Optional ByVal Timeout As Single = 30) As Boolean
        '============================================================
        'Waits while the device is busy, confirming whether or not the device cannot be activated
        '------------------------------------------------------------
        Dim TimeStart As Single = 0
        Dim TimeStartTicks As Long = 0
        'boolAbortConnection global variable specifies whether or not communication should be aborted

        With GlobalData

            While .IsBusy And Not (CheckAbortConnectionRequested(Nothing))
                System.Windows.Forms.Application.DoEvents()
                If TimeoutExpired(TimeStartTicks, Timeout) Then Exit While
            End While

            'Return success or failure:
            Return Not (.IsBusy) And Not (CheckAbortConnectionRequested(Nothing))

        End With

    End Function

    ''' <summary>
    ''' Sends the command and waits for its reply, resending after each failure until one retry
    ''' count reaches its limit. Each failure kind is counted separately: with the defaults, two
    ''' timeouts, five bad checksums or two invalid packets end the attempts. A failed send or
    ''' an unrecognised receive result stops at once. Returns the last ReceivePacket code, which
    ''' is 1 on success. Returns -1 when the device stays busy or the send fails. Returns 0 when
    ''' an abort or cancel was already pending, because the loop then never runs. ErrorMessage
    ''' holds the text of the last failure.
    ''' </summary>
    Private Function SendCommand(ByVal Command As UInt16, ByRef Data() As Byte, ByRef ResponseCode As UInt16, ByRef ResponseData() As Byte, ByRef ErrorMessage As String, Optional ByVal MaxCountNoResponse As Integer = DEFAULT_MAX_COUNT_NO_RESPONSE, Optional ByVal MaxCountInvalidCRC As Integer = DEFAULT_MAX_COUNT_INVALID_CRC, Optional ByVal MaxCountInvalidData As Integer = DEFAULT_MAX_COUNT_INVALID_DATA) As Integer
        '============================================================
        'Sends a 'command' to the device and receives a response
        '------------------------------------------------------------
        'Parameters:
        'MaxCountNoResponse: Specifies the maximum number of times to attempt resend the command in the event
        '                    that no response was received
        'MaxCountInvalidCRC: Specifies the maximum number of times to re-request the command in the event
        '                    that an invalid CRC was returned
        'MaxCountInvalidData: Specifies the maximum number of times to re-request the command in the event
        '                     that invalid / insufficient data was returned
        '------------------------------------------------------------
        Dim CountNoResponse As Integer = 0
        Dim CountInvalidCRC As Integer = 0
        Dim CountInvalidData As Integer = 0
        Dim PacketResponse As Integer

        'Assign defaults for transmission attempts if values not assigned or if out of range:
        If MaxCountNoResponse < 1 Then MaxCountNoResponse = DEFAULT_MAX_COUNT_NO_RESPONSE
        If MaxCountInvalidCRC < 1 Then MaxCountInvalidCRC = DEFAULT_MAX_COUNT_INVALID_CRC
        If MaxCountInvalidData < 1 Then MaxCountInvalidData = DEFAULT_MAX_COUNT_INVALID_DATA

        With GlobalData
            ' IsBusy is the lock between commands. A second caller reached through DoEvents
            ' waits in WaitWhileBusy until the lock clears or its timeout passes.
            If WaitWhileBusy() Then
                .IsBusy = True
                ' Counts every packet sent for this command.
                ' UpdateProgressReceivingDownloadData takes a change in this count as a sign
                ' that the request was resent.
                .CountAttemptSendCommand = 0

                Do While Not (CheckAbortConnectionRequested(Nothing)) And Not (boolCancelRequested) And
                        CountNoResponse < MaxCountNoResponse And CountInvalidCRC < MaxCountInvalidCRC And CountInvalidData < MaxCountInvalidData

                    If SendPacket(Command, Data) Then
                        .CountAttemptSendCommand += 1

                        PacketResponse = ReceivePacket(ResponseCode, ResponseData, 0, 0, 0, .TimeoutFirstResponse, .TimeoutNoResponse)

                        Select Case PacketResponse
                            Case 1
                                ErrorMessage = ""
                                Exit Do
                            Case -4 'Invalid checksum in response
                                CountInvalidCRC += 1
                                ErrorMessage = "Invalid checksum in response."
                            Case -2 'Timeout - communication timeout occurred
                                CountNoResponse += 1
                                ErrorMessage = "Receiving of packet timed out."
                            Case -3 'Invalid packet received
                                CountInvalidData += 1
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

                ' Cleared on every way out of the loop, the Exit Do paths included.
                .IsBusy = False
            Else
                ErrorMessage = "Device is busy"
                PacketResponse = -1
            End If

        End With

        'Return success or failure:
        Return PacketResponse

    End Function

    ''' <summary>
    ''' Processed data from the source buffer beginning at specified 'Index',
    ''' IF there was enough data to fill the data
    ''' </summary>
    ''' <param name="Buffer"></param>
    ''' <param name="Index"></param>
    ''' <param name="MaxDataLength"></param>
    ''' <param name="ProcessedData"></param>
    ''' <remarks></remarks>
    Private Sub ProcessNTypeData(ByVal Buffer() As Byte, ByVal Index As Integer, ByVal MaxDataLength As Integer, ByRef ProcessedData As StructCommandResponse)

        ' Decodes MaxDataLength bytes of Buffer from Index as if they were a device reply: a
        ' type and decimals byte, a units byte, then data. No transmission takes place.
        ' Response code &H1015 together with ProcessCorruptData means over-long integers and
        ' out-of-range option indexes give '?' values instead of errors. A MaxDataLength of 0
        ' or less returns the blank entry.
        ProcessedData = GlobalData.BlankCommandResponseCacheEntry

        If MaxDataLength > 0 Then

            With ProcessedData
                .ResponseCode = &H1015
                ReDim .ResponseData(-1)
                ReDim .ResponseData(0 To MaxDataLength - 1)
                .ProcessCorruptData = True

                ' The copy is clipped to the bytes present and the rest stays 0. Index 10,
                ' MaxDataLength 6 and a 12-byte Buffer copy 2 bytes and leave 4 zeros.
                If Index + MaxDataLength > Buffer.Length Then MaxDataLength = Math.Max(Buffer.Length - Index, 0)
                If MaxDataLength > 0 And Index >= 0 Then Array.Copy(Buffer, Index, .ResponseData, 0, MaxDataLength)
            End With

            ProcessResponseData(ProcessedData)

        End If

    End Sub

    ''' <summary>
    ''' Errors are appended to any ErrorMessage already in the entry, so callers clear it first.
    ''' Only response codes &amp;H1001 and &amp;H1015 carry a value. &amp;H1015 is also the code
    ''' ProcessNTypeData and GetDownloadData give to data decoded locally. Decimals scale the
    ''' raw integer: a first byte of &amp;H32 is value type &amp;H30 with 2 decimals, so a raw
    ''' 12345 reads as 123.45.
    ''' </summary>
    Private Sub ProcessResponseData(ByRef CommandResponseData As StructCommandResponse)
        '============================================================
        'Processes 'CommandResponseData' and populates the 'value' fields with appropriate values
        '------------------------------------------------------------
        'BYTE 1: Value type (bits 7-3) and decimal position (bits 2-0)
        'BYTE 2: Units
        'BYTES 3-n: Data, dependant upon the value type. Multi-byte values
        '           are transmitted with the most significant byte first.
        '------------------------------------------------------------

        Dim DateSecs As UInt32
        Dim timeFormat As String
        Dim tsTotal As TimeSpan, tsRemainder As TimeSpan
        Dim i As Integer
        Dim BlankResponseData() As Byte = {}
        Dim intByteCount As Integer = 0
        Dim decFactor As Single = 1
        Dim indexArr As Integer = 0
        Dim NewValue As Byte = Nothing
        Dim strMessage As String = ""
        Dim caputureText() As String = {}
        Dim IndexLookup As Integer = -1
        Dim errorText As String = ""
        Dim notEnoughData As Boolean = False
        Dim alteredData() As Byte = {}

        'Empty the value fields in 'CommandResponseData':
        'We do not set the 'ResponseData' to an empty array so that it may be re-used if necessary
        CommandResponseData.CorruptData = False
        ' Only the decoded fields are reset. ResponseData, Command and ErrorMessage keep their
        ' contents.
        CommandResponseData.Value = Nothing
        CommandResponseData.ValueString = ""
        CommandResponseData.RefreshRequired = False
        CommandResponseData.IndexLookup = -1
        CommandResponseData.EntriesLookup = {}
        CommandResponseData.TimeInstanceInvalidPassword = 0 'Default 'blank' value
        CommandResponseData.UnitsText = ""

        With CommandResponseData
            Select Case .ResponseCode

                Case &H1000
                    ' The text must keep starting with STR_UNKNOWN_COMMAND, because the
                    ' configuration task matches that prefix to mark an entry as not
                    ' supported.
                    errorText = "Unknown command (0x" & ReturnHexText(.Command) & ")"

                ' Sets neither a value nor error text, so GetDeviceValue reports success with
                ' a value of Nothing.
                Case &H1004
                    ' Ignore for now

                Case &H1006
                    errorText = "Data not written. Illegal value  / Out of range."

                Case &H1008
                    errorText = "Data not written. Invalid units."

                Case &H1009
                    errorText = "Data not written. Invalid value type."

                Case &H1014
                    errorText = "Data not written. Device is write protected."

                Case &H1016
                    errorText = "Command is currently unavailable."

                Case &H1019
                    errorText = "Command running. Please wait..."

                Case &H1005
                    errorText = "Calibration error"

                Case &H1007
                    ' The time stamp makes ReturnCommandResponseCacheIndex send the command
                    ' again once a password has been sent after this refusal.
                    errorText = "Requires valid password."
                    .TimeInstanceInvalidPassword = ReturnTimeInstance()
                    GlobalData.AuthenticationRequired = True

                Case &H1001, &H1015
                    ' The type and units bytes are needed first. A reply of 0 or 1 bytes
                    ' leaves no value and no error text.
                    If .ResponseData.Length > 1 Then

                        'The first byte of the output value contains the Value Type and the decimal position:
                        .ValueType = .ResponseData(0) And &HF8
                        .DecimalPosition = .ResponseData(0) And &H7
                        .Units = .ResponseData(1)
                        ' DeviceUnits has an entry for every byte value, so any units byte
                        ' indexes it safely.
                        .UnitsText = GlobalData.DeviceUnits(.Units)(0)

                        'Store the remaining data:
                        intByteCount = .ResponseData.Length - 2
                        Array.Resize(BlankResponseData, intByteCount)
                        Array.Copy(.ResponseData, 2, BlankResponseData, 0, intByteCount)

                        Select Case .ValueType
                            ' Integer, float and date types. A decimal position above 0 sets
                            ' decFactor to 10^-decimals, for example 0.01 for 2 decimals.
                            ' Without decimals the value keeps its integer type.
                            Case &H0, &H10, &H20, &H30, &H40, &H50, &H90
                                'Numeric values with and without decimals
                                If .DecimalPosition > 0 Then decFactor = 10 ^ -.DecimalPosition
                                indexArr = 0
                                'If system is little endian then reverse because the most significant byte is received first.
                                If intByteCount > 1 And System.BitConverter.IsLittleEndian Then
                                    ' The device sends the most significant byte first. After
                                    ' reversing, BitConverter reads from offset 0, and
                                    ' indexArr points at the byte that arrived first, the most
                                    ' significant one.
                                    Array.Reverse(BlankResponseData)
                                    indexArr = intByteCount - 1
                                End If

                                Select Case .ValueType
                                    Case &H0 'Single byte
                                        If intByteCount >= 1 Then
                                            If .DecimalPosition = 0 Then
                                                .Value = BlankResponseData(0)
                                            Else
                                                .Value = BlankResponseData(0) * decFactor
                                            End If
                                            .ValueString = CStr(.Value)
                                        Else
                                            notEnoughData = True
                                        End If

                                    Case &H10 'Signed 2 bytes
                                        If intByteCount >= 2 Then
                                            If .DecimalPosition = 0 Then
                                                .Value = BitConverter.ToInt16(BlankResponseData, 0)
                                            Else
                                                .Value = BitConverter.ToInt16(BlankResponseData, 0) * decFactor
                                            End If
                                            .ValueString = CStr(.Value)
                                        Else
                                            notEnoughData = True
                                        End If

                                    Case &H20 'Unsigned 2 bytes
                                        If intByteCount >= 2 Then
                                            If .DecimalPosition = 0 Then
                                                .Value = BitConverter.ToUInt16(BlankResponseData, 0)
                                            Else
                                                .Value = BitConverter.ToUInt16(BlankResponseData, 0) * decFactor
                                            End If
                                            .ValueString = CStr(.Value)
                                        Else
                                            notEnoughData = True
                                        End If

                                    Case &H30, &H90 '3 or 4 bytes
                                        ' Three bytes are sign-extended to four. The extension
                                        ' byte is FF (MAX_SEQUENCE_NUMBER) when the top bit of
                                        ' the most significant byte is set, otherwise 00. So
                                        ' FF FF FE reads as -2 and 00 01 00 reads as 256.
                                        If intByteCount = 3 Then
                                            Array.Resize(BlankResponseData, intByteCount + 1)
                                            If (BlankResponseData(indexArr) And &H80) <> 0 Then NewValue = MAX_SEQUENCE_NUMBER Else NewValue = 0
                                            ' On a big-endian machine nothing was reversed, so
                                            ' the bytes move up one place and the extension byte
                                            ' goes in front.
                                            If indexArr = 0 Then
                                                For i = BlankResponseData.Length - 1 To 1 Step -1
                                                    BlankResponseData(i) = BlankResponseData(i - 1)
                                                Next
                                                BlankResponseData(indexArr) = NewValue
                                            Else
                                                BlankResponseData(indexArr + 1) = NewValue
                                            End If

                                            intByteCount = 4
                                        ElseIf intByteCount = 4 Then
                                            'Nothing to adjust
                                        ElseIf intByteCount > 4 And .ProcessCorruptData Then
                                            ' After the reversal, the last four bytes are the
                                            ' first four received, in reverse. Only the first
                                            ' four bytes of the reply are decoded.
                                            If System.BitConverter.IsLittleEndian Then
                                                For i = 0 To 3
                                                    BlankResponseData(i) = BlankResponseData(intByteCount - 4 + i)
                                                Next
                                            End If
                                            Array.Resize(BlankResponseData, 4)
                                            intByteCount = 4
                                        Else
                                            ' Any other length gives a '?' value in corrupt-data
                                            ' mode and an error otherwise.
                                            If .ProcessCorruptData Then
                                                .Value = "?"
                                                .ValueString = "?"
                                                .CorruptData = True
                                            Else
                                                If .ValueType = &H90 Then
                                                    errorText = "Unexpected number of bytes (" & intByteCount & ") received for 3 byte integer"
                                                Else
                                                    errorText = "Unexpected number of bytes (" & intByteCount & ") received for integer"
                                                End If
                                            End If
                                        End If

                                        If Not .CorruptData Then
                                            If intByteCount >= 4 Then
                                                If .DecimalPosition = 0 Then
                                                    .Value = BitConverter.ToInt32(BlankResponseData, 0)
                                                Else
                                                    .Value = BitConverter.ToInt32(BlankResponseData, 0) * decFactor
                                                End If
                                                .ValueString = CStr(.Value)
                                            Else
                                                notEnoughData = True
                                            End If
                                        End If

                                    Case &H40 'Single precision 32-bit float
                                        ' Any length other than 4 leaves Value as Nothing, so
                                        ' ValueString becomes empty.
                                        If intByteCount = 4 Then
                                            .Value = BitConverter.ToSingle(BlankResponseData, 0)
                                        Else
                                            errorText = "Unexpected number of bytes detected for single precision float"
                                        End If

                                        .ValueString = CStr(.Value)

                                    Case &H50 'Date / time (seconds)
                                        If intByteCount = 4 Then
                                            DateSecs = BitConverter.ToUInt32(BlankResponseData, 0)

                                            ' The decimal position selects the form: 0 date and
                                            ' time, 1 time only, 2 date only. At 3 or above, the
                                            ' seconds are shown as a duration in hours, minutes
                                            ' and seconds.
                                            If .DecimalPosition < 3 Then
                                                Select Case .DecimalPosition
                                                    Case 1
                                                        timeFormat = FORMAT_TIME_INLINE
                                                    Case 2
                                                        timeFormat = FORMAT_DATE_INLINE
                                                    Case Else
                                                        timeFormat = FORMAT_DATE_TIME_INLINE
                                                End Select
                                                ' The value counts seconds from
                                                ' Packer.StartDateJulian; ReturnJulianDateTimeValue
                                                ' performs the reverse conversion.
                                                .Value = Packer.StartDateJulian.AddSeconds(DateSecs)
                                                .ValueString = Format(.Value, timeFormat)
                                            Else
                                                ' One second is 10,000,000 ticks.
                                                tsTotal = New TimeSpan(DateSecs * 10000000L)
                                                tsRemainder = tsTotal.Subtract(New TimeSpan(CLng(tsTotal.TotalHours) * TimeSpan.TicksPerHour))
                                                .ValueString = tsTotal.TotalHours & ":" & Format(tsTotal.Minutes, "00") & ":" & Format(tsTotal.Seconds, "00")
                                                .Value = tsTotal
                                            End If
                                        Else
                                            errorText = "Unexpected number of data bytes encountered for data time value"
                                        End If
                                End Select

                            Case &H70 'Text value
                                .ValueString = ""
                                ' Each byte becomes one character through Chr, zero bytes
                                ' included.
                                For i = 0 To intByteCount - 1
                                    .ValueString &= Chr(BlankResponseData(i))
                                Next
                                .Value = .ValueString

                            Case &H60 'Binary (0 or 1)
                                If intByteCount > 0 Then
                                    ' The decimal position only picks the wording: 0 gives
                                    ' On/Off, 1 gives Yes/No, anything else True/False.
                                    If .DecimalPosition = 0 Then
                                        .ValueString = IIf(BlankResponseData(0) <> 0, "On", "Off")
                                    ElseIf .DecimalPosition = 1 Then
                                        .ValueString = IIf(BlankResponseData(0) <> 0, "Yes", "No")
                                    Else
                                        .ValueString = IIf(BlankResponseData(0) <> 0, "True", "False")
                                    End If
                                    .Value = .ValueString
                                Else
                                    notEnoughData = True
                                End If

                            Case &H80
                                .ValueString = ReturnHexText(BlankResponseData, "", "", False)
                                .Value = .ValueString

                            Case &HD0 'Option list with selected index
                                If intByteCount > 0 Then
                                    ' Layout: the selected index byte, then option texts, each
                                    ' ending in a zero byte. Repeated zeros are skipped, and
                                    ' text with no zero after it is not taken as an option.
                                    ' With index 1 and 'Off', 0, 'On', 0 the value is 'On'.
                                    IndexLookup = BlankResponseData(0)
                                    strMessage = ""

                                    For i = 1 To intByteCount - 1
                                        If BlankResponseData(i) > 0 Then
                                            strMessage &= Chr(BlankResponseData(i))
                                        ElseIf strMessage.Length > 0 Then
                                            'End of text option has been detected
                                            AppendText(caputureText, strMessage, True)
                                            strMessage = ""
                                        End If
                                    Next

                                    .EntriesLookup = caputureText
                                    .IndexLookup = IndexLookup

                                    ' An out-of-range index yields an error listing the
                                    ' options. In corrupt-data mode it yields the first option
                                    ' with '?' appended instead, or just '?' when there are no
                                    ' options.
                                    If IndexLookup < caputureText.Length Then
                                        .ValueString = caputureText(IndexLookup)
                                        .Value = .ValueString
                                    ElseIf .ProcessCorruptData Then 'Processing 'corrupt' data if flagged to do so:
                                        If caputureText.Length > 0 Then
                                            .ValueString = caputureText(0)
                                        ElseIf caputureText.Length > 1 Then
                                            'multiple messages could be returned:
                                            .ValueString = "[" & Join(caputureText, "|") & "]"
                                        End If

                                        .ValueString &= "?"
                                        .Value = .ValueString
                                        'Flag 'corrupt data':
                                        .CorruptData = True
                                    Else
                                        errorText = "Invalid text index (" & IndexLookup & ") for read values [" & Join(caputureText, ",") & "]"
                                    End If

                                Else
                                    notEnoughData = True
                                End If

                            ' Layout: DecimalPosition raw bytes, then zero-terminated texts.
                            ' The raw bytes are reversed on a little-endian machine, so Value
                            ' holds them least significant first. SetDeviceValue expects the
                            ' same order and reverses it again when writing. A DecimalPosition
                            ' of 0 decodes nothing and raises no error.
                            Case &HE0 'Binary string of length 'DecimalPosition' followed by texts
                                If .DecimalPosition > 0 Then
                                    If intByteCount >= .DecimalPosition Then

                                        ReDim alteredData(.DecimalPosition - 1)
                                        Array.Copy(BlankResponseData, alteredData, alteredData.Length)

                                        If System.BitConverter.IsLittleEndian Then
                                            Array.Reverse(alteredData)
                                        End If

                                        strMessage = ""
                                        caputureText = {}
                                        For i = .DecimalPosition To intByteCount - 1

                                            If BlankResponseData(i) > 0 Then
                                                strMessage &= Chr(BlankResponseData(i))
                                            ElseIf strMessage.Length > 0 Then
                                                'End of text option has been detected:
                                                AppendText(caputureText, strMessage, True)
                                                strMessage = ""
                                            End If

                                        Next

                                        .EntriesLookup = caputureText
                                        .Value = alteredData
                                        .ValueString = "0x" & ReturnHexText(alteredData, "", "", True)
                                    Else
                                        notEnoughData = True
                                    End If
                                End If

                            Case Else
                                errorText = "Unhandled ValueType (" & .ValueType & ")"
                                ' An unknown value type also shows a message box in addition
                                ' to the error text.
                                AppMsgBox(errorText, MsgBoxStyle.Critical, "")
                        End Select

                        ' A specific error set above takes precedence over the generic one.
                        If errorText = "" And notEnoughData Then errorText = "Not enough data"

                    End If

                Case Else
                    ' Any response code not listed counts as a failure, so GetDeviceValue and
                    ' SetDeviceValue report it as an error.
                    errorText = "Unhandled response code: (0x" & ReturnHexText(.ResponseCode) & ")"
            End Select
        End With

        'Append any new text to the existing error message:
        CommandResponseData.ErrorMessage = JoinText(CommandResponseData.ErrorMessage, errorText, vbCrLf)

    End Sub './ProcessResponseData

    'If in global array, then return index in global array
    'If not in global array of Command response data, add it, request the data and return index
    'If ForceRefresh then request the data again and return index
    Private Function ReturnCommandResponseCacheIndex(ByVal Command As UInt16, ByRef Data() As Byte, Optional ByVal ForceRefresh As Boolean = False, Optional ByVal CreateEntryIfNotExist As Boolean = True, Optional ByVal ProcessCorruptData As Boolean = False, Optional ByVal ClearErrorMessage As Boolean = True, Optional ByVal MaxCountNoResponse As Integer = -1, Optional ByVal MaxCountInvalidCRC As Integer = -1, Optional ByVal MaxCountInvalidData As Integer = -1) As Integer
        '============================================================
        'Returns the index of the 'command response' in the 'command response cache'
        'If not found, creates a new entry in the command response cache and sends the command,
        '  retaining the response received in the associated structure
        'Parameters:
        'ForceRefresh -> Specifies whether or not to force refresh the command's value
        'CreateEntryIfNotExist -> Specifies whether or not to automatically request and insert the
        '					command's value if not already contained in the cache
        'ProcessCorruptData -> Specifies whether or not to process corrupt data
        'ClearErrorMessage -> Provides option for NOT clearing error message
        '------------------------------------------------------------
        Const FN As String = "ReturnCommandResponseCacheIndex846"

        ' There is one cache entry per command code. A write, which is the command with &H8000
        ' set, has its own entry apart from the read. An existing entry is sent again in these
        ' cases: when asked to; when flagged RefreshRequired after a write; when it was
        ' refused for lack of a password and a password has been sent since; when it timed out
        ' last time; or when it was cached with the other ProcessCorruptData setting. Returns
        ' -1 only when the command is not cached and CreateEntryIfNotExist is False.
        Dim i As Integer, Index As Integer = -1

        With GlobalData
            'See if the command is currently in the cache:
            For i = 0 To .CommandResponseCache.Length - 1
                If .CommandResponseCache(i).Command = Command Then
                    With .CommandResponseCache(i)
                        If .RefreshRequired Or (.TimeInstanceInvalidPassword > 0 And GlobalData.TimeInstancePasswordSet > .TimeInstanceInvalidPassword) Or .TimedOut OrElse (ProcessCorruptData Xor .ProcessCorruptData) Then
                            ForceRefresh = True
                        End If
                    End With
                    Index = i
                    Exit For
                End If
            Next

            'If not found in cache, create a new entry:
            If ForceRefresh Or (Index = -1 And CreateEntryIfNotExist) Then

                'If did not find existing entry to use, create a new one:
                If Index = -1 Then
                    ' New entries are only appended, so an index handed out earlier keeps
                    ' pointing at the same command.
                    Index = .CommandResponseCache.Length
                    ReDim Preserve .CommandResponseCache(Index)
                    .CommandResponseCache(Index) = .BlankCommandResponseCacheEntry
                End If

                'Assign the command to the cache entry and request the information from the device
                With .CommandResponseCache(Index)
                    .Command = Command
                    ' The setting is stored so that a later request with the other setting
                    ' forces a resend.
                    .ProcessCorruptData = ProcessCorruptData
                    .CorruptData = False
                    .TimedOut = False
                    .RefreshRequired = False
                    .ErrorMessage = ""
                    If ClearErrorMessage Then .ErrorMessage = ""
                    ' Fields of the array element are passed ByRef, so the reply is written
                    ' straight into the cached entry.
                    .ReturnCodeSendCommand = SendCommand(.Command, Data, .ResponseCode, .ResponseData, .ErrorMessage, MaxCountNoResponse, MaxCountInvalidCRC, MaxCountInvalidData)

                    'Process the response data:
                    If .ReturnCodeSendCommand = 1 Then
                        ' The array element itself is passed, so decoding updates the cache
                        ' and not a copy of the structure.
                        ProcessResponseData(GlobalData.CommandResponseCache(Index))
                    ' Only a timeout marks the entry for a resend on the next lookup. Other
                    ' failures stay cached with their error text until a refresh is forced.
                    ElseIf .ReturnCodeSendCommand = -2 Then
                        .TimedOut = True
                    End If

                End With

            End If

            'Store the encountered index for maintenance purposes
            GlobalData.IndexCommandResponse = Index

            'Return the index of the command in the global cache:
            Return Index

        End With

    End Function './ReturnCommandResponseCacheIndex

    'Returns an array of values for the specified commands
    'Omits values that could not be retrieved and populates a corresponding string array of units
    Public Function ReturnDeviceValues(ByVal Commands() As UInt16, Optional ByVal SucceedOnCorruptData As Boolean = False, Optional ByVal ForceRefresh As Boolean = False, Optional ByRef UnitsTexts() As String = Nothing, Optional ByVal ReturnValuesAsText As Boolean = False) As Object()
        '============================================================
        '
        '------------------------------------------------------------
        Dim ReturnedValues() As Object = {}
        ' ReturnedValues has one slot per command, holding Nothing where a read failed.
        ' UnitsTexts only gets an entry for a successful read, so after any failure its
        ' positions no longer line up with Commands.
        Dim ReturnedUnitsTexts() As String = {}
        Dim DeviceUnits As String = ""
        Dim Command As UInt16 = Nothing
        Dim i As Integer = 0

        If Commands.Length > 0 Then
            ReDim ReturnedValues(0 To (Commands.Length - 1))
            For Each Command In Commands
                ' The error text is passed as a literal and discarded.
                If GetDeviceValue(Command, ReturnedValues(i), DeviceUnits, "", SucceedOnCorruptData, ForceRefresh, ReturnValuesAsText) Then
                    AppendText(ReturnedUnitsTexts, DeviceUnits, True)
                Else
                    ReturnedValues(i) = Nothing
                End If
                i += 1
            Next
        End If

        'Assign the 'optional units':
        UnitsTexts = ReturnedUnitsTexts

        'Return the retrieved values:
        Return ReturnedValues

    End Function

    'Gets the associated device value as text
    Public Function ReturnDeviceValueText(ByVal Command As UInt16, Optional ByVal ForceRefresh As Boolean = False) As String

        ' Reads as text in corrupt-data mode. A failure gives an empty string, which looks the
        ' same as an empty device value.
        Dim ReturnedValue As String = ""
        Dim DeviceUnits As String = ""
        Dim ReturnedValueNext As Object = vbNullString

        If GetDeviceValue(Command, ReturnedValueNext, DeviceUnits, "", True, ForceRefresh, True) Then
            ReturnedValue = CStr(ReturnedValueNext)
        End If

        'Return the value from the command:
        Return ReturnedValue

    End Function

    'Gets the associated device values (depending on ForceRefresh option)
    Public Function ReturnDeviceValueTexts(ByVal Commands() As UInt16, Optional ByVal ForceRefresh As Boolean = False) As String()

        Dim unitsText() As String = Nothing
        ' Values are requested as text, so every entry that is not Nothing is already a
        ' string.
        Dim valueTexts() As Object = ReturnDeviceValues(Commands, True, ForceRefresh, unitsText, True)
        Dim returnValues() As String = {}

        If Commands.Length > 0 Then
            ReDim returnValues(0 To (Commands.Length - 1))
            For i As Integer = 0 To Commands.Length - 1
                If valueTexts(i) Is Nothing Then
                    returnValues(i) = ""
                Else
                    returnValues(i) = valueTexts(i)
                End If
            Next
        End If

        'Return the retrieved values:
        Return returnValues

    End Function

    ''' <summary>
    ''' Succeeds only when the text value converts to a number. A '?' from corrupt-data
    ''' processing, or an option text, fails with a 'not a number' message. ReturnedValue keeps
    ''' its old contents on failure.
    ''' </summary>
    Public Function GetDeviceValueDouble(ByVal Command As UInt16, ByRef ReturnedValue As Double, Optional ByRef ReturnedUnits As String = "", Optional ByRef ReturnedErrorMessage As String = "", Optional ByVal ProcessCorruptData As Boolean = False, Optional ByVal ForceRefresh As Boolean = False, Optional ByVal UseRecommendedPrecision As Boolean = False) As Boolean

        Dim valueReturned As Object = Nothing

        'Return the result of the parent function:
        If GetDeviceValue(Command, valueReturned, ReturnedUnits, ReturnedErrorMessage, ProcessCorruptData, ForceRefresh, True) Then

            'Convert the contents of 'valueReturned' into a numeric value:
            Try
                ' Assigning a String to a Double converts it and throws for text that is not a
                ' number.
                ReturnedValue = CStr(valueReturned)
            Catch ex As Exception
                ReturnedErrorMessage = "Device value '" & CStr(valueReturned) & "' is not a number"
            End Try

        End If

        Return (ReturnedErrorMessage = "")

    End Function

    Public Function GetDeviceValue(ByVal Command As UInt16, ByRef ReturnedText As String, Optional ByRef ReturnedUnits As String = "", Optional ByRef ReturnedErrorMessage As String = "", Optional ByVal ProcessCorruptData As Boolean = False, Optional ByVal ForceRefresh As Boolean = False, Optional ByVal UseRecommendedPrecision As Boolean = False) As Boolean
        '============================================================
        'Retrieves a device value for 'Command' and attempts to
        'return the value as a text string
        '------------------------------------------------------------
        Dim valueReturned As Object = Nothing
        Dim success As Boolean

        'Return the result of the parent function:
        success = GetDeviceValue(Command, valueReturned, ReturnedUnits, ReturnedErrorMessage, ProcessCorruptData, ForceRefresh, True, UseRecommendedPrecision)
        ' CStr(Nothing) is an empty string, so after a failed read ReturnedText is empty
        ' rather than Nothing.
        ReturnedText = CStr(valueReturned)
        Return success

    End Function

    ''' <summary>
    ''' Success means the cached entry holds no error text, and the value may still be Nothing,
    ''' for example after a reply with response code &amp;H1004. ReturnedUnits is the units
    ''' symbol from the reply, or an empty string for no units.
    ''' </summary>
    Public Function GetDeviceValue(ByVal Command As UInt16, ByRef ReturnedValue As Object, Optional ByRef ReturnedUnits As String = "", Optional ByRef ReturnedErrorMessage As String = "", Optional ByVal ProcessCorruptData As Boolean = False, Optional ByVal ForceRefresh As Boolean = False, Optional ByVal ReturnValueAsText As Boolean = False, Optional ByVal UseRecommendedPrecision As Boolean = False) As Boolean
        'Returns the value of the command response from the cache
        'Returns FALSE if the value is invalid

        Dim Index As Integer

        Index = ReturnCommandResponseCacheIndex(Command, GlobalData.EmptyData, ForceRefresh, True, ProcessCorruptData)
        ReturnedErrorMessage = ""

        If Index > -1 Then
            GlobalData.IndexCommandResponse = Index
            With GlobalData.CommandResponseCache(Index)

                ' A float with a decimal position is rounded inside the cache: 101.32499 with
                ' 2 decimals becomes 101.32. ValueString is not rounded, so a text read keeps
                ' the full figure.
                If .ValueType = &H40 And .DecimalPosition > 0 Then .Value = CSng(Math.Round(CDbl(.Value), .DecimalPosition))
                If ReturnValueAsText Then
                    ReturnedValue = .ValueString
                Else
                    ReturnedValue = .Value
                End If

                ReturnedErrorMessage = .ErrorMessage
                ReturnedUnits = GlobalData.DeviceUnits(.Units)(0)
            End With

        End If

        'Return success or failure
        Return (ReturnedErrorMessage.Length = 0)

    End Function

    ''' <summary>
    ''' Returns the option texts of an option list (&amp;HD0) or a binary value with texts
    ''' (&amp;HE0). Other types fail and leave TextEntries as passed. A device error message
    ''' replaces the type message.
    ''' </summary>
    Public Function GetDeviceTextEntries(ByVal Command As UInt16, ByRef TextEntries() As String, Optional ByRef ReturnedErrorMessage As String = "", Optional ByVal ProcessCorruptData As Boolean = False, Optional ByVal ForceRefresh As Boolean = False) As Boolean
        '============================================================
        'Queries the device for the nominated Command and receives a list of
        'values allowed for the command
        '------------------------------------------------------------
        Dim Index As Integer

        Index = ReturnCommandResponseCacheIndex(Command, GlobalData.EmptyData, ForceRefresh, True, ProcessCorruptData, True)
        ReturnedErrorMessage = ""

        If Index > -1 Then
            With GlobalData.CommandResponseCache(Index)
                If .ValueType = &HD0 Or .ValueType = &HE0 Then
                    TextEntries = .EntriesLookup
                Else
                    ReturnedErrorMessage = "Response from command (0x" & ReturnHexText(Command) & ") does not contain multiple text entries"
                End If

                If .ErrorMessage <> "" Then ReturnedErrorMessage = .ErrorMessage
            End With
        End If

        'Return success or failure
        Return (ReturnedErrorMessage.Length = 0)

    End Function

    ''' <summary>
    ''' Writes the password with command &amp;H8420, which has the write bit set, as a text
    ''' value: &amp;H70, units 0, the encoded text and a closing zero, so a 3-character password
    ''' goes out as 6 bytes. Stops at the first success, or at an explicit rejection (response
    ''' &amp;H1006, which also sets PasswordRejected), and tries at most MaxAttempts times. An
    ''' empty password can be sent, but the function then always returns False.
    ''' </summary>
    Public Function SendPassword(ByVal Password As String, Optional ByRef ErrorMessage As String = "", Optional ByVal MaxAttempts As Integer = 1, Optional ByRef PasswordRejected As Boolean = False) As Boolean
        '============================================================
        'Attempts to send the password to the device
        '------------------------------------------------------------
        Dim Data() As Byte = {}
        Dim Response As StructCommandResponse = GlobalData.BlankCommandResponseCacheEntry
        Dim CountAttempt As Integer = 0

        ErrorMessage = ""
        PasswordRejected = False

        'Set up the initial command parameters:
        ReDim Data(0 To Password.Length + 2)
        Data(0) = &H70
        Data(1) = &H0
        ' Copies Password.Length bytes, one per character.
        Array.Copy(AscEncoding.GetBytes(Password), 0, Data, 2, Password.Length)
        Data(Data.Length - 1) = 0
        Response.Command = &H8420

        Do While CountAttempt < MaxAttempts
            Response.ErrorMessage = ""

            SendCommand(Response.Command, Data, Response.ResponseCode, Response.ResponseData, Response.ErrorMessage)
            ProcessResponseData(Response)

            'Set flag to 'True' if the password was explicitly rejected by the device:
            PasswordRejected = (Response.ResponseCode = &H1006)

            If PasswordRejected Or Response.ErrorMessage.Length = 0 Then Exit Do
            CountAttempt += 1

        Loop

        'Record the moment that the password was set and the time of the next authentication:
        GlobalData.TimeInstancePasswordSet = ReturnTimeInstance()
        ' After a failed send the next authentication time becomes 0, and
        ' MaintainAuthentication then stops until a password is accepted. After a success the
        ' next resend falls due TicksAuthenticationInterval later, 300 seconds by default.
        GlobalData.TicksAuthenticationNext = IIf(Response.ErrorMessage.Length = 0, Now.Ticks + GlobalData.TicksAuthenticationInterval, 0)

        'Assign a message
        ErrorMessage = JoinText(ErrorMessage, Response.ErrorMessage, vbCrLf)

        ' Set after every attempt, successful or not; the PermissionChanged property can only
        ' clear it.
        GlobalData.PermissionsChanged = True

        Return (Password <> "" And ErrorMessage.Length = 0)

    End Function

    ''' <summary>
    ''' Writes a value by sending its command with bit &amp;H8000 set. Unless SendAsString is
    ''' used, the command is read first, from the cache or from the device when not cached. The
    ''' read supplies the value type, the decimal position and the type and units header, and
    ''' the value is encoded to match. 16-bit and 3- or 4-byte integers are scaled by
    ''' 10^decimals, so 12.34 with 2 decimals goes out as 1234. On success the read entry is
    ''' flagged RefreshRequired, so the next read asks the device again. Returns True only when
    ''' no error text remains.
    ''' </summary>
    Public Function SetDeviceValue(ByVal Command As UInt16, ByVal Value As Object, Optional ByRef ErrorMessage As String = "", Optional ByVal SendAsString As Boolean = False) As Boolean
        '============================================================
        'Sends a request to change meter configuration value
        '------------------------------------------------------------
        Dim Data() As Byte = {}
        Dim ValueString As String = ""
        Dim i As Integer, setResponseCacheIndex As Integer
        Dim CommandWithMask As UInt16
        Dim responseCacheIndex As Integer
        Dim valueSingle As Single
        Dim valueByte As Byte
        Dim valueUShort As UInt16
        Dim valueShort As Short
        Dim valueInteger As Integer
        Dim bytesArr() As Byte
        Dim valueDecFactor As Double = 1

        If SendAsString Then
            ValueString = CStr(Value)
            ReDim Data(0 To ValueString.Length + 2)
            ' String form: type byte &H71, units 0, the text and a closing zero. No read is
            ' made first, so the read-only and value type checks do not apply.
            Data(0) = &H71
            Data(1) = &H0
            Array.Copy(AscEncoding.GetBytes(ValueString), 0, Data, 2, ValueString.Length)
            Data(Data.Length - 1) = 0
        Else

            'Identify the response to the command:
            responseCacheIndex = ReturnCommandResponseCacheIndex(Command, GlobalData.EmptyData)
            With GlobalData.CommandResponseCache(responseCacheIndex)

                If Not (.IsReadOnly) Then
                    valueDecFactor = 10 ^ .DecimalPosition

                    Select Case .ValueType
                        Case &H70 'Text value
                            ValueString = CStr(Value)
                            ReDim Data(0 To ValueString.Length + 1)
                            ' The first two bytes of the read reply, type and decimals then
                            ' units, are reused as the header of the write.
                            Array.Copy(.ResponseData, 0, Data, 0, 2)

                            For i = 0 To ValueString.Length - 1
                                Data(i + 2) = Asc(ValueString(i))
                            Next

                        Case &HE0 'Binary string of length 'DecimalPosition'
                            ReDim Data(0 To .DecimalPosition + 1)
                            Array.Copy(.ResponseData, 0, Data, 0, 2)
                            'Populate the data of length 'DecimalPosition', beginning at index '2'
                            If .DecimalPosition > 0 Then

                                If TypeOf (Value) Is Byte() Then
                                    ' Value must be a Byte array of at least DecimalPosition
                                    ' bytes, least significant first. It is reversed into the
                                    ' device's most-significant-first order.
                                    Array.Copy(DirectCast(Value, Byte()), 0, Data, 2, .DecimalPosition)
                                    Array.Reverse(Data, 2, .DecimalPosition)
                                Else
                                    ErrorMessage = "Data must be provided as a array of bytes (Little Endian)"
                                End If

                            End If

                        Case &H50
                            ' Assigning an array shares it rather than copying it, so Data and
                            ' the cached reply are the same array.
                            Data = .ResponseData
                            If Value IsNot Nothing AndAlso TypeOf (Value) Is Date Then
                                ' The date becomes seconds since Packer.StartDateJulian. A
                                ' date before that start does not fit in UInt32, and the
                                ' conversion throws outside any Try block.
                                Packer.PackBytesForDevice(Data, 2, BitConverter.GetBytes(ReturnJulianDateTimeValue(CDate(Value))))
                            Else
                                ErrorMessage = "Value must be valid date"
                            End If

                        Case &HD0 'Single byte (option index)
                            Try

                                ' Assigning to a Byte throws for values outside 0 to 255 and
                                ' for text that is not a number; the Catch turns that into the
                                ' error text.
                                valueByte = Value
                                Data = .ResponseData
                                Data(2) = CByte(Value)
                                ' An option write carries only the two header bytes and the
                                ' index byte.
                                ReDim Preserve Data(0 To 2)

                            Catch savEx As Exception
                                ErrorMessage = "Value must be 'byte' compatible"
                            End Try

                        Case &H0 'Unsigned 8-bit integer
                            Try

                                valueByte = CDbl(Value) * valueDecFactor
                                Data = .ResponseData
                                Data(2) = CByte(Value)

                            Catch savEx As Exception
                                ErrorMessage = "Value must be 'byte' compatible"
                            End Try

                        Case &H10 'Signed integer
                            Try

                                ' Converting to Short throws when the scaled value falls
                                ' outside -32768 to 32767. With 2 decimals, 400 becomes 40000
                                ' and fails here.
                                valueShort = CDbl(Value) * valueDecFactor
                                Data = .ResponseData
                                Call Packer.PackBytesForDevice(Data, 2, BitConverter.GetBytes(valueShort))
                            Catch savEx As Exception
                                ErrorMessage = "Failed to convert value '" & CStr(Value) & "' to signed 16-bit integer"
                            End Try

                        Case &H20 'Unsigned integer, 2 bytes
                            Try

                                ' After scaling, the value must fit 0 to 65535; a negative
                                ' value fails.
                                valueUShort = CDbl(Value) * valueDecFactor
                                Data = .ResponseData
                                Call Packer.PackBytesForDevice(Data, 2, BitConverter.GetBytes(valueUShort))
                            Catch savEx As Exception
                                ErrorMessage = "Failed to convert value '" & CStr(Value) & "' to unsigned 16-bit integer"
                            End Try

                        Case &H90 '3 bytes, signed
                            Try

                                valueInteger = CDbl(Value) * valueDecFactor

                                If valueInteger >= -8388608 And valueInteger < 8388607 Then
                                    Data = .ResponseData

                                    MsgBox("Untested code... might want to check it out", MsgBoxStyle.Information)
                                    ' Keeps the three least significant bytes, in the
                                    ' machine's own byte order.
                                    bytesArr = BitConverter.GetBytes(valueInteger)
                                    If BitConverter.IsLittleEndian Then
                                        ReDim Preserve bytesArr(2)
                                    Else
                                        Array.Reverse(bytesArr)
                                        ReDim Preserve bytesArr(2)
                                        Array.Reverse(bytesArr)
                                    End If

                                    Packer.PackBytesForDevice(Data, 2, bytesArr)

                                Else
                                    ErrorMessage = "Value '" & CStr(Value) & "' is out of range for signed 24-bit integer"
                                End If

                            Catch savEx As Exception
                                ErrorMessage = "Failed to convert value '" & CStr(Value) & "' to signed 24-bit integer"
                            End Try

                        Case &H30 '4 bytes signed integer
                            Try
                                valueInteger = CDbl(Value) * valueDecFactor
                                Data = .ResponseData
                                Call Packer.PackBytesForDevice(Data, 2, BitConverter.GetBytes(valueInteger))
                            Catch savEx As Exception
                                ErrorMessage = "Failed to convert value '" & CStr(Value) & "' to signed 32-bit integer"
                            End Try

                        ' Floats are sent unscaled. The decimal position only affects rounding
                        ' on read.
                        Case &H40 '4 bytes single precision float
                            Try
                                valueSingle = CSng(Value)
                                Data = .ResponseData
                                Call Packer.PackBytesForDevice(Data, 2, BitConverter.GetBytes(valueSingle))
                            Catch savEx As Exception
                                ErrorMessage = "Failed to convert value '" & CStr(Value) & "' to 32-bit float"
                            End Try

                        Case Else
                            ErrorMessage = "Writing data of value type (" & .ValueType & ") is not yet supported"
                    End Select
                Else
                    ErrorMessage = "Value is ReadOnly and cannot be changed on device"
                End If
            End With
        End If

        If ErrorMessage.Length = 0 Then
            'Send the command (with the write bit set) with the data just processed
            CommandWithMask = &H8000 Or Command
            ' ForceRefresh is True, so the write is sent every time even though earlier writes
            ' left a cache entry for it.
            setResponseCacheIndex = ReturnCommandResponseCacheIndex(CommandWithMask, Data, True)

            If setResponseCacheIndex > -1 Then
                ' The device's reply to the write decides success; a refusal such as 'Device
                ' is write protected' arrives here.
                ErrorMessage = GlobalData.CommandResponseCache(setResponseCacheIndex).ErrorMessage
                If ErrorMessage.Length = 0 Then
                    'Force the update of the command
                    GlobalData.CommandResponseCache(responseCacheIndex).RefreshRequired = True
                Else
                    'Not successfully updated
                End If
            Else
                ErrorMessage = "Failed to obtain response to command (0x" & ReturnHexText(CommandWithMask) & ")"
            End If
        Else
            ' Encoding failures happen before anything is sent and get the command prefixed.
            ErrorMessage = "Failed to send command (0x" & ReturnHexText(Command) & "): " & ErrorMessage
        End If

        'Return success or failure:
        Return (ErrorMessage.Length = 0)

    End Function

    Public Function SendPacket(ByVal Command As UInt16) As Boolean
        '============================================================
        '
        '------------------------------------------------------------
        Return SendPacket(Command, {})
    End Function

    ''' <summary>
    ''' SequenceNumber advances only when SendBytes succeeds. A failed send therefore reuses the
    ''' number, and ReceivePacket always matches replies against the last packet actually sent.
    ''' Returns False without sending when there is no stream or it is not running.
    ''' </summary>
    Public Function SendPacket(ByVal Command As UInt16, ByVal Data() As Byte) As Boolean
        '============================================================
        'Sends a packet to the device
        '------------------------------------------------------------
        Dim Packet() As Byte
        Dim IsSuccess As Boolean = False
        Dim NextSequenceNumber As Integer = GlobalData.SequenceNumber + 1

        With GlobalData
            If (Not (.CommStream Is Nothing)) AndAlso .CommStream.IsRunning() Then
                .CommStream.AssertStartOfReadWriteActivity(False)
                ' Sequence numbers run 0 to 255 and wrap: 255 + 1 becomes 0.
                If NextSequenceNumber > MAX_SEQUENCE_NUMBER Then NextSequenceNumber -= 256
                Packet = CreatePacket(Command, Data, CByte(NextSequenceNumber))
                If .CommStream.SendBytes(Packet) Then
                    .SequenceNumber = CByte(NextSequenceNumber)
                    IsSuccess = True
                End If
                .CommStream.AssertEndOfReadWriteActivity(False)
            End If
        End With

        'Return success or failure:
        Return IsSuccess
    End Function

    ''' <summary>
    ''' Success depends on the write alone. The follow-up query only refreshes DeviceTimeOffset,
    ''' and its result is not checked.
    ''' </summary>
    Public Function SetDeviceTime(ByVal NewDateTime As Date, Optional ByRef ErrorMessage As String = "") As Boolean Implements IGasMeter.SetDeviceTime
        '============================================================
        'Sets the device time in the device
        '------------------------------------------------------------
        Dim IsSuccess As Boolean = False
        Dim DeviceTime As Date, PCTime As Date

        If SetDeviceValue(&H440, NewDateTime, ErrorMessage, False) Then
            QueryDeviceTime(DeviceTime, PCTime)
            IsSuccess = True
        End If

        'Return success or failure:
        Return IsSuccess

    End Function

    ''' <summary>
    ''' Reads from the stream until one of three things happens: a reply packet arrives whose
    ''' sequence number matches the last packet sent, a checksum fails, or the wait runs out.
    ''' Reply layout from the 06 start byte: master address, slave address, sequence number,
    ''' response code high and low byte, data length high and low byte, data, two checksum
    ''' bytes. Returns 1 on success and -4 on a checksum failure. A timeout returns -2 when
    ''' nothing arrived and -3 when some bytes arrived. TimeoutFirstResponse applies until the
    ''' first bytes arrive, and TimeoutNoResponse after that. Requires an open connection,
    ''' because Close sets GlobalData.CommStream to Nothing.
    ''' </summary>
    Public Function ReceivePacket(ByRef ReturnedCommand As UInt16, ByRef ReturnedData() As Byte, Optional ByRef ReturnedSequenceNumber As Byte = 0, Optional ByRef ReturnedAddressMaster As Byte = 0, Optional ByRef ReturnedAddressSlave As Byte = 0, Optional ByVal TimeoutFirstResponse As Single = 5, Optional ByVal TimeoutNoResponse As Single = 10) As Integer
        '============================================================
        'Retrieves a complete packet, receiving data from the stream until
        'a complete packet has been received or the timeout has expired
        '------------------------------------------------------------
        Const FN As String = "ReceivePacket846"

        Dim TimeoutUnitOfTime As Single = 5
        Dim TimeAtProgressStart As Long = 0
        Dim TimeSinceProgressStart As Single = 0
        Dim CheckInterval As Integer = 10
        Dim ActivityCurr As Boolean = False
        Dim RelaxedTimeout As Boolean = False
        Dim CountReceived As Integer = 0
        Dim Buffer() As Byte = {}
        Dim ReadIndex As Integer = 0
        Dim SequenceFoundIndex As Integer = -1
        Dim SequenceEndIndex As Integer = -1 'Index of the data length
        Dim SequenceEscapeIndex As Integer = -1 'Index of the end of the packet
        Dim DataFoundIndex As Integer = -1
        Dim IsProcessingData As Boolean = False 'Whether or not a start-of-message has been found
        Dim DataLength As UInt16
        Dim ChkSum1 As Byte, ChkSum2 As Byte
        Dim ReturnCode As Integer = -2
        'ReturnCodes:
        '1: Success
        '-1: Failure
        '-2: Timeout failure
        '-3: Corrupt data
        '-4: Corrupt checksum
        Dim Loop_temp_Status As String = gStatusMsg
        ' Guards against re-entry through DoEvents. A nested call skips the receive loop, and
        ' because its own Buffer is empty it returns -2.
        Static IsBusy As Boolean = False

        If Not (IsBusy) Then
            IsBusy = True

            'Set 'Buffer' to have a length of 0:
            If Buffer.Length > 0 Then Array.Resize(Buffer, 0)
            GlobalData.IndexDataMostRecentlyReceivedPacket = -1

            'So that calling forms can be responsive during transmission / receiving of data:
            GlobalData.CommStream.AssertStartOfReadWriteActivity(True)

            TimeoutUnitOfTime = TimeoutFirstResponse

            'CheckAbortConnectionRequested is a function that checks and raises 'abort connection'
            'boolCancelRequested is a global variable that specifies whether or not to cancel at the next opportunity

            Do While Not (CheckAbortConnectionRequested(Nothing)) And Not (TimeoutExpired(TimeAtProgressStart, TimeoutUnitOfTime, TimeSinceProgressStart)) And
                    (Not (GlobalData.CommStream Is Nothing)) And Not (boolCancelRequested)
                ActivityCurr = True

                System.Threading.Thread.Sleep(CheckInterval)

                CountReceived = GlobalData.CommStream.ReceiveBytes(Buffer)

                If CountReceived > 0 Then

                    'Search through the Buffer in order to find the first 'start-of-message' indicator:
                    If SequenceFoundIndex = -1 Then
                        Do While SequenceFoundIndex = -1 And ReadIndex < Buffer.Length
                            SequenceFoundIndex = Array.IndexOf(Buffer, CHAR_START_OF_MESSAGE_FROM_SLAVE, ReadIndex)

                            'The 'start-of-message' marker must be preceded by the 0xFF character:
                            If SequenceFoundIndex > 1 Then If Buffer(SequenceFoundIndex - 1) = MAX_SEQUENCE_NUMBER Then IsProcessingData = True

                            ' Without a preceding FF, a 06 byte is passed over and the search
                            ' continues just after it.
                            If Not IsProcessingData And SequenceFoundIndex > -1 Then
                                ReadIndex = SequenceFoundIndex + 1
                                SequenceFoundIndex = -1
                                SequenceEscapeIndex = -1
                            Else
                                Exit Do
                            End If
                        Loop

                        'Set 'data found' variables if a sequence was found:
                        If IsProcessingData Then
                            ' Offsets from the 06 byte: +1 master address, +2 slave address,
                            ' +3 sequence number, +4 and +5 response code, +6 and +7 data
                            ' length, +8 first data byte.
                            SequenceEndIndex = SequenceFoundIndex + 6
                            DataFoundIndex = SequenceFoundIndex + 8
                            GlobalData.IndexDataMostRecentlyReceivedPacket = DataFoundIndex
                        End If

                    End If

                    'If a start-of-marker has been found, process the data:
                    If IsProcessingData Then

                        'Acquire the message length if the end of the packet has not yet been determined:
                        If SequenceEscapeIndex = -1 Then
                            ' Both length bytes must be in the buffer before the length is
                            ' read. Until then the loop keeps waiting for more bytes.
                            If SequenceEndIndex < Buffer.Length - 1 Then
                                DataLength = (CUShort(Buffer(SequenceEndIndex)) << 8) Or Buffer(SequenceEndIndex + 1)
                                ' SequenceEscapeIndex is the first checksum byte. A 06 at
                                ' index 5 with a length of 3 puts the length bytes at 11 and
                                ' 12, the data at 13 to 15 and the checksum bytes at 16 and
                                ' 17.
                                SequenceEscapeIndex = SequenceEndIndex + 2 + DataLength
                            End If
                        End If

                        ' Waits until the second checksum byte, at SequenceEscapeIndex + 1, is
                        ' in the buffer.
                        If SequenceEscapeIndex > -1 And SequenceEscapeIndex < Buffer.Length - 1 Then
                            'Calculate Checksum (checksum bytes are the last two)
                            Call CalculateChecksum(Buffer, SequenceFoundIndex, SequenceEscapeIndex + 1, ChkSum1, ChkSum2)

                            ' Both sums over the whole packet, checksum bytes included, are 0
                            ' for an intact packet.
                            If ChkSum1 = 0 And ChkSum2 = 0 Then
                                ReturnedAddressMaster = Buffer(SequenceFoundIndex + 1)
                                ReturnedAddressSlave = Buffer(SequenceFoundIndex + 2)
                                ReturnedSequenceNumber = Buffer(SequenceFoundIndex + 3)

                                ' A reply carrying an older sequence number, such as a late
                                ' answer to an earlier resend, is skipped. The search then
                                ' resumes just after its checksum.
                                If ReturnedSequenceNumber = GlobalData.SequenceNumber Then
                                    'Data Read successfully

                                    ReturnedCommand = (CUShort(Buffer(SequenceFoundIndex + 4)) << 8) Or Buffer(SequenceFoundIndex + 4 + 1)

                                    'Add array data - specify the data length:
                                    Array.Resize(ReturnedData, DataLength)
                                    If DataLength > 0 Then Array.Copy(Buffer, DataFoundIndex, ReturnedData, 0, DataLength)
                                    ReturnCode = 1

                                    'Assign the AddressSlave if not already assigned:
                                    If GlobalData.AddressSlave = 0 And ReturnedAddressSlave <> 0 Then
                                        ' From here on, requests are addressed to the slave
                                        ' address taken from this reply.
                                        GlobalData.AddressSlave = ReturnedAddressSlave
                                    End If

                                    Exit Do

                                End If

                                'Reset the 'sequence position' and 'data found' information:
                                ReadIndex = SequenceEscapeIndex + 2
                                SequenceFoundIndex = -1
                                SequenceEscapeIndex = -1
                                IsProcessingData = False

                            Else
                                ' A bad checksum ends the wait at once instead of looking for
                                ' a later packet.
                                ReturnCode = -4
                                Exit Do
                            End If
                        End If

                    End If

                    'Reset the timeout clock:
                    TimeAtProgressStart = 0

                    'Clear the 'waiting for information' message:
                    If StatusMessage.Length > 0 Then
                        GlobalData.StatusMessage = ""
                        DisplayStatus(gStatusMsg)
                    End If

                    If Not (RelaxedTimeout) Then
                        ' Once any bytes arrive, the limit switches to TimeoutNoResponse and
                        ' stays there for the rest of this packet.
                        TimeoutUnitOfTime = TimeoutNoResponse
                        RelaxedTimeout = True
                    End If

                Else

                    'Display a message 'biding the user's time':
                    If TimeSinceProgressStart > 3 Then
                        ' The waiting message only appears after more than 3 seconds without
                        ' data.
                        GlobalData.StatusDownload = "Waiting for data (" & Format(TimeSinceProgressStart, "0") & " of " & Format(TimeoutUnitOfTime, "0") & " sec)..."
                        DisplayStatus("")
                        ActivityCurr = False
                    End If
                End If

                If ActivityCurr Then
                    'Clear the 'waiting for information' message:
                    If GlobalData.StatusDownload.Length > 0 Then
                        GlobalData.StatusDownload = ""
                        DisplayStatus(Loop_temp_Status)
                    End If
                End If

                System.Windows.Forms.Application.DoEvents()

            Loop

            'Clear the 'waiting for information' message:
            GlobalData.StatusDownload = ""
            DisplayStatus(Loop_temp_Status)
            GlobalData.IndexDataMostRecentlyReceivedPacket = -1

            'completed receiving bytes from the device:
            If Not (GlobalData.CommStream Is Nothing) Then GlobalData.CommStream.AssertEndOfReadWriteActivity(True)

            IsBusy = False

        End If

        GlobalData.StatusDownload = ""

        ' A timeout after partial data is reported as corrupt data, so SendCommand counts it
        ' against MaxCountInvalidData rather than MaxCountNoResponse.
        If ReturnCode = -2 And Buffer.Length > 0 Then
            'There was a timeout but there was some data returned before timing out:
            ReturnCode = -3
        End If

        'Return success or failure:
        Return ReturnCode

    End Function

    ''' <summary>
    ''' Packet layout: four FF bytes, start byte 02, slave address, master address, sequence
    ''' number, command high and low byte, data length high and low byte, the data, then two
    ''' checksum bytes. The checksum covers the 02 byte through the last data byte. The two
    ''' bytes stored are the zeroing bytes from CalculateChecksum, so the receiver's sums over
    ''' the whole packet come out 0. A command with no data gives a 14-byte packet. Data longer
    ''' than 65535 bytes makes CByte throw on the length high byte.
    ''' </summary>
    Public Function CreatePacket(ByVal Command As UInt16, ByVal Data() As Byte, ByVal SequenceNumber As Byte) As Byte()
        '============================================================
        'Creates a packet for sending to the device
        '------------------------------------------------------------
        Dim LSBCommand As Byte = CByte(Command And MAX_SEQUENCE_NUMBER)
        Dim MSBCommand As Byte = CByte(Command >> 8)
        Dim intDataLength As Integer = Data.Length
        Dim lsbDataLength As Byte = CByte(intDataLength And MAX_SEQUENCE_NUMBER)
        Dim msbDataLength As Byte = CByte(intDataLength >> 8)
        Dim CheckSum1 As Byte, CheckSum2 As Byte
        ' The two trailing zeros reserve the checksum slots. Data is copied in front of them,
        ' and the slots end up as the last two bytes.
        Dim PacketSendBytes() As Byte = {MAX_SEQUENCE_NUMBER, MAX_SEQUENCE_NUMBER, MAX_SEQUENCE_NUMBER, MAX_SEQUENCE_NUMBER, 2, GlobalData.AddressSlave, GlobalData.AddressMaster, SequenceNumber, MSBCommand, LSBCommand, msbDataLength, lsbDataLength, 0, 0}
        Dim intLastDataEntryPos As Integer

        'Append to array if data is supplied:
        If Data.Length > 0 Then
            ' Index 12 is the first checksum slot. After the resize the data overwrites the
            ' old slots, and the new last two bytes stay 0 until the checksum is written.
            intLastDataEntryPos = PacketSendBytes.Length - 2
            Array.Resize(PacketSendBytes, PacketSendBytes.Length + Data.Length)
            Array.Copy(Data, 0, PacketSendBytes, intLastDataEntryPos, Data.Length)
        End If

        'Calculate checksum:
        CalculateChecksum(PacketSendBytes, 4, PacketSendBytes.Length - 3, 0, 0, CheckSum1, CheckSum2)

        'Assign the complete Data Packet with checksum values:
        PacketSendBytes(PacketSendBytes.Length - 2) = CheckSum1
        PacketSendBytes(PacketSendBytes.Length - 1) = CheckSum2

        'Return the packet for sending:
        Return PacketSendBytes

    End Function

    ''' <summary>
    ''' Two running sums modulo 255 over Data(StartIndex) to Data(EndIndex), each kept in 0 to
    ''' 254 by subtracting 255 once it reaches 255. ReturnedChkSum1 and ReturnedChkSum2 are the
    ''' two sums. A received packet checked over its full span, checksum bytes included, is
    ''' intact when both come out 0. ReturnedChkSumZeroer1 and ReturnedChkSumZeroer2 are the two
    ''' bytes that, placed after EndIndex, bring both sums to 0. For the single byte 02 the sums
    ''' are 2 and 2 and the zeroing bytes are 251 (FB) and 2. Summing 02 FB 02 gives 2, 253, 0
    ''' for the first sum and 2, 0, 0 for the second.
    ''' </summary>
    Friend Shared Sub CalculateChecksum(ByVal Data() As Byte, ByVal StartIndex As Integer, ByVal EndIndex As Integer, Optional ByRef ReturnedChkSum1 As Byte = 0, Optional ByRef ReturnedChkSum2 As Byte = 0, Optional ByRef ReturnedChkSumZeroer1 As Byte = 0, Optional ByRef ReturnedChkSumZeroer2 As Byte = 0)
        '============================================================
        'Calculates the Checksum values and the byte values that would
        'need to be appended to bring the Checksum to zero
        '------------------------------------------------------------
        Dim i As Integer
        Dim chkSum1 As Integer = 0
        Dim chkSum2 As Integer = 0
        Dim chkSumTemp As Integer = 0
        Dim ChkSumZeroer1 As Integer = 0
        Dim ChkSumZeroer2 As Integer = 2
        Dim CheckedSum As Integer = 0

        For i = StartIndex To EndIndex
            chkSumTemp = chkSumTemp + Data(i)
            ' MAX_SEQUENCE_NUMBER (255) acts as the modulus here, so a data byte of FF adds
            ' nothing and weighs the same as 00.
            If chkSumTemp >= MAX_SEQUENCE_NUMBER Then chkSumTemp -= 255
            chkSum2 = chkSum2 + chkSumTemp
            If chkSum2 >= MAX_SEQUENCE_NUMBER Then chkSum2 -= 255
        Next

        CheckedSum = chkSumTemp + chkSum2
        If CheckedSum >= 255 Then CheckedSum = CheckedSum - 255

        ' With s1 and s2 the two sums, Zeroer1 = 255 - ((s1 + s2) mod 255) makes the second
        ' sum land on 0 after both extra bytes. Zeroer2 = 255 - ((s1 + Zeroer1) mod 255) then
        ' brings the first sum to 0. A result of 255 counts as 0 modulo 255.
        ChkSumZeroer1 = 255 - CheckedSum
        CheckedSum = chkSumTemp + ChkSumZeroer1
        If CheckedSum >= 255 Then CheckedSum = CheckedSum - 255
        ChkSumZeroer2 = 255 - CheckedSum

        'Output the Checksum values
        ReturnedChkSum1 = CByte(chkSumTemp)
        ReturnedChkSum2 = CByte(chkSum2)

        ReturnedChkSumZeroer1 = CByte(ChkSumZeroer1)
        ReturnedChkSumZeroer2 = CByte(ChkSumZeroer2)
    End Sub

    ''' <summary>
    ''' Reads twelve values, each forced from the device in corrupt-data mode, and stops at the
    ''' first failure. Fields read before the failure are filled. Later fields keep the 0 or
    ''' Nothing set at the start, and ErrorMessage holds the failing read's error. Units are
    ''' read but not returned.
    ''' </summary>
    Public Function GetLiveReadings(ByRef Readings As CVDS3000.VDSLiveReadings, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.GetLiveReadings

        Dim f_Value As Double
        Dim ok As Boolean
        Dim d_fCF As String = ""
        Dim s_Units As String = ""

        ErrorMessage = ""

        ok = False

        Readings.Corrected = 0
        Readings.Uncorrected = 0
        Readings.CaseTemperature = 0
        Readings.Pressure = 0
        Readings.Temperature = 0
        Readings.AuxPressure = 0
        ' FPV and CF stay Nothing unless read; the other readings start at 0.
        Readings.FPV = Nothing
        Readings.fP = 0
        Readings.fT = 0
        Readings.CF = Nothing

        'CORRECTED VOLUME
        If Not GetDeviceValueDouble(&H4005, Readings.Corrected, s_Units, ErrorMessage, True, True) Then GoTo Bail

        'CORRECTED REMAINDER
        If Not GetDeviceValueDouble(&H4009, Readings.CorrectedRemainder, s_Units, ErrorMessage, True, True) Then GoTo Bail

        'UNCORRECTED VOLUME
        If Not GetDeviceValueDouble(&H4007, Readings.Uncorrected, s_Units, ErrorMessage, True, True) Then GoTo Bail

        'UNCORRECTED REMAINDER
        If Not GetDeviceValueDouble(&H400B, Readings.UncorrectedRemainder, s_Units, ErrorMessage, True, True) Then GoTo Bail

        'CASE TEMPERATURE
        If Not GetDeviceValueDouble(&H4003, Readings.CaseTemperature, s_Units, ErrorMessage, True, True) Then GoTo Bail

        'PRESSURE
        If Not GetDeviceValueDouble(&H4000, Readings.Pressure, s_Units, ErrorMessage, True, True) Then GoTo Bail

        'TEMPERATURE
        If Not GetDeviceValueDouble(&H4002, Readings.Temperature, s_Units, ErrorMessage, True, True) Then GoTo Bail

        'AUXILLIARY PRESSURE
        If Not GetDeviceValueDouble(&H4001, Readings.AuxPressure, s_Units, ErrorMessage, True, True) Then GoTo Bail

        'FPV
        If GetDeviceValueDouble(&H4020, f_Value, s_Units, ErrorMessage, True, True) Then
            Readings.FPV = f_Value
        Else
            GoTo Bail
        End If

        'PCF
        If Not GetDeviceValueDouble(&H4021, Readings.fP, s_Units, ErrorMessage, True, True) Then GoTo Bail

        'TCF
        If Not GetDeviceValueDouble(&H4022, Readings.fT, s_Units, ErrorMessage, True, True) Then GoTo Bail

        'CF
        If GetDeviceValueDouble(&H4034, f_Value, s_Units, ErrorMessage, True, True) Then
            Readings.CF = f_Value
        Else
            GoTo Bail
        End If

        ok = True

Bail:
        Return ok

    End Function

    ''' <summary>
    ''' Returns GetDownloadData's code. The CSV text, header row included, is returned on
    ''' success and also on a cancel (-15), so a cancelled download gives partial data.
    ''' headerLine receives GetDownloadData's error message.
    ''' </summary>
    Public Function GetEventLog(ByRef rawData As String, ByVal StartDate As Date) As Integer
        '============================================================
        'rawData returns the downloaded data as one long CSV string with lines seperated
        'by vbCrLf (i.E. what would be in the downloaded *.csv file)
        '------------------------------------------------------------
        Dim linesOutput() As String = {}
        Dim headerLine As String = ""
        Dim ImportExportReturnCode As Integer

        rawData = ""
        ImportExportReturnCode = GetDownloadData(DownloadDataType.eventData, StartDate, linesOutput, headerLine)
        If ImportExportReturnCode = 1 Or ImportExportReturnCode = -3 Or ImportExportReturnCode = -15 Then rawData = Join(linesOutput, vbCrLf)

        Return ImportExportReturnCode
    End Function

    ''' <summary>
    ''' Retrieves the format of the data returned for event data or profile data, depending on command
    ''' </summary>
    ''' <param name="Cmd"></param>
    ''' <param name="DataDownloadFormatFrame"></param>
    ''' <param name="ErrorMessage"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Supported commands:
    ''' Data download format = &amp;H500
    ''' Event download format = &amp;H520
    ''' </remarks>
    Private Function GetFormatData(ByVal Cmd As UInt16, ByRef DataDownloadFormatFrame As StructDownloadDataFormatFrame, Optional ByRef ErrorMessage As String = "") As Boolean

        ' Parses the format reply (&H1012) into the frame. Version 1 adds a timezone byte
        ' after the version. Its low 6 bits give the offset in half hours counted from 32: 36
        ' gives +120 minutes, 30 gives -60, and 0 means no offset. Each field definition is 4
        ' bytes: value type, units, position in the record and field type. The names follow as
        ' zero-terminated texts in the same order. A field's DataLength is the gap to the next
        ' field's position, and the last field runs to RecordSize. Positions 4, 8 and 10 in a
        ' 14-byte record give lengths 4, 2 and 4. Positions must not decrease and must not
        ' exceed RecordSize.
        Const FN As String = "GetFormatData"

        Dim ResponseCode As UInt16 = 0
        Dim ResponseData() As Byte = {}
        Dim i As Integer
        Dim ResponseCount As Integer = 0
        Dim SubStartIndex As Integer 'Offset of the field data (depends on version)
        Dim SubIndex As Integer 'Index of the next field definition
        Dim FieldEndPointer As Integer 'Index of the next field name
        Dim TempData() As Byte = {}

        ErrorMessage = ""

        If Cmd = &H500 Or Cmd = &H520 Then

            ' Allows up to 3 timeouts, 5 bad checksums and 5 invalid packets.
            If SendCommand(Cmd, TempData, ResponseCode, ResponseData, ErrorMessage, 3, 5, 5) = 1 Then

                If ResponseCode = &H1012 Then

                    With DataDownloadFormatFrame
                        .Timezone = 0
                        .TimeOffsetMinutes = 0
                        ReDim .FieldDefinitions(-1)
                        If ResponseData.Length > 0 Then .Version = ResponseData(0)

                        ' The reply must be at least 7 bytes for version 0 and 8 bytes for
                        ' version 1.
                        If (.Version = 0 Or .Version = 1) And ResponseData.Length >= 7 + .Version Then
                            SubStartIndex = 0
                            If .Version > 0 Then
                                .Timezone = ResponseData(1) And &H3F
                                If .Timezone > 0 Then .TimeOffsetMinutes = (.Timezone - 32) * 30
                                SubStartIndex = 1
                            End If

                            .RecordSize = ResponseData(1 + SubStartIndex)
                            .MaxRecords = BitConverter.ToUInt32(Packer.UnpackBytesForBitConverter(ResponseData, 2 + SubStartIndex, 4), 0)
                            .FieldCount = ResponseData(6 + SubStartIndex)
                            ' The names start right after the last field definition.
                            FieldEndPointer = 7 + SubStartIndex + .FieldCount * 4

                            If ResponseData.Length < FieldEndPointer Then
                                ErrorMessage = "Incomplete field definitions in response to request for data format"
                            ElseIf .FieldCount > 0 Then
                                ReDim .FieldDefinitions(0 To .FieldCount - 1)
                                For i = 0 To .FieldCount - 1
                                    SubIndex = 7 + SubStartIndex + i * 4
                                    With .FieldDefinitions(i)
                                        .Name = UnpackString(ResponseData, FieldEndPointer, 0)
                                        .ValueType = ResponseData(SubIndex)
                                        .Units = ResponseData(SubIndex + 1)
                                        .PositionIndex = ResponseData(SubIndex + 2)
                                        If .PositionIndex > DataDownloadFormatFrame.RecordSize OrElse (i > 0 AndAlso .PositionIndex < DataDownloadFormatFrame.FieldDefinitions(i - 1).PositionIndex) Then
                                            ErrorMessage = "Invalid field position in response to request for data format"
                                            Exit For
                                        End If
                                        .FieldType = ResponseData(SubIndex + 3)
                                        .NameAndUnits = .Name
                                        .UnitText = GlobalData.DeviceUnits(.Units)(0)
                                        If .UnitText.Length > 0 Then
                                            .NameAndUnits &= " [" & .UnitText & "]"
                                        End If
                                        If i > 0 Then
                                            DataDownloadFormatFrame.FieldDefinitions(i - 1).DataLength = .PositionIndex - DataDownloadFormatFrame.FieldDefinitions(i - 1).PositionIndex
                                        End If
                                        ' Moves past the name and its terminating zero.
                                        FieldEndPointer += .Name.Length + 1
                                    End With
                                Next
                                ' After the loop i equals FieldCount, so i - 1 is the last
                                ' field.
                                If ErrorMessage = "" Then .FieldDefinitions(i - 1).DataLength = .RecordSize - .FieldDefinitions(i - 1).PositionIndex
                            End If
                        ElseIf .Version = 0 Or .Version = 1 Then
                            ErrorMessage = "Incomplete response to request for data format"
                        Else
                            ErrorMessage = String.Format("Cannot decode version {0} of download-format-response", .Version)
                        End If
                    End With

                Else
                    ErrorMessage = "Unhandled response (0x" & ReturnHexText(ResponseCode) & ") to request for data format"
                End If
            End If

        Else
            ErrorMessage = "GetFormatFrame not implemented for command: " & CStr(Cmd)
        End If

        'Return any error message that may have been encountered:
        Return (ErrorMessage = "")

    End Function

    ''' <summary>
    ''' Requests records in batches and appends one CSV line per record after a header line. The
    ''' first request sends the start time, the record count, a layer status byte and the layer
    ''' number. The start time is StartDate less one second, in seconds since
    ''' Packer.StartDateJulian. Later requests send the count, the layer bytes and the pointer
    ''' the device returned. Until the first reply with records gives the total available, one
    ''' record is requested at a time; after that, up to 200. The download ends when one of
    ''' these happens: the device returns no further pointer, one reply holds all the records,
    ''' the user cancels (-15), or an error occurs (-1).
    ''' </summary>
    Public Function GetDownloadData(ByVal DataType As DownloadDataType, ByVal StartDate As Date, ByRef DataCSV() As String, Optional ByRef ErrorMessage As String = "") As Integer
        '----------------------------------------------------------
        'Downloads the profile data or event log data from the device,
        'returning the records as lines of CSV text in 'DataCSV'
        'Returns 1 for success, -15 if cancelled and -1 on failure
        '----------------------------------------------------------
        Const FN As String = "GetDownloadData"

        Dim dataPointerNext As UInt32 'Pointer returned by the device for the next request (0 = no more data)
        Dim responseCodeInline846 As UInt16 = 0
        Dim responseData() As Byte = {}
        Dim CommandSend As UInt16
        Dim dataDownloadFormatFrame As New StructDownloadDataFormatFrame
        Dim layerNumberPosition As Integer, FieldIndex As Integer
        Dim DefaultData() As Byte = {}
        Dim availableRecords As UInt16
        Dim totalRecordsAvailable As UInt32
        Dim remainingRecords As Integer, intIndex As Integer
        Dim DefaultLayerPlace As Byte = 1
        Dim UTCDate As Date = StartDate
        Dim intTotalRecordsReturned As Integer = 0
        Dim everyIterationEmptyBuffer As Integer = 0 'Total number of records received
        Dim DefaultRecord As Integer = -1 'Total number of records available (-1 = not yet known)
        Dim indexdataStart As Integer
        Dim responseCacheEntry As StructCommandResponse
        Dim linesCSV() As String = {}
        Dim headerLine As String = ""
        Dim strFields() As String = {}
        Dim CSVString As String = ""
        Dim LayerStatus As Byte = 0
        Dim tmspInterval As TimeSpan = New TimeSpan(0, 1, 0) 'Default value = 1 min
        Dim vDeviceVal As Object = Nothing
        ' The profile interval text is expected to hold minutes as digits followed by M, for
        ' example '15M' for 15 minutes.
        Dim regTime As New System.Text.RegularExpressions.Regex("(?<min>\d+)M")
        Dim mtchTime As System.Text.RegularExpressions.Match
        Dim intBytesReceived As Integer = 1
        Dim sendResult As Integer
        Dim strDateText As String = ""
        Dim strTimeText As String = ""
        Dim OriginalProgressStatusMessage As String = modGlobal.gStatusMsg
        Dim CommandQuery As UInt16 = 0
        Dim CommandResponse As UInt16 = 0
        Dim CommandResponseIfSet As UInt16 = 0
        Dim DataTypeDescription As String = ""
        Dim LastTimeDataDate As Date

        If DataType = DownloadDataType.profileData Then
            CommandQuery = &H500
            CommandResponse = &H501
            CommandResponseIfSet = &H502
            DataTypeDescription = "profile data"
        ElseIf DataType = DownloadDataType.eventData Then
            CommandQuery = &H520
            CommandResponse = &H521
            CommandResponseIfSet = &H522
            DataTypeDescription = "event log data"
            'Assign the global event log reporting data:
            If EventLogReportData Is Nothing Then
                ' Created here because event decoding looks up command names in it.
                EventLogReportData = New CEventLogReportData
            End If
        Else
            ErrorMessage = "Unhandled DataType (" & DataType & ")"
        End If

        With GlobalData
            .DownloadCancelRequested = False
            .LastDownloadDate = #12:00:00 AM#
        End With

        If DataType = DownloadDataType.profileData Then
            'Retrieve the interval with which data is logged:
            If GetDeviceValue(&H504US, vDeviceVal, "", ErrorMessage, True, True) Then

                mtchTime = regTime.Match(CStr(vDeviceVal))
                If mtchTime.Success Then
                    tmspInterval = New TimeSpan(0, Val(mtchTime.Groups("min").Value), 0)
                Else
                    'Log the failure to 'recognise' the logging interval
                    ErrorMessage = "Unable to determine time between samples from [" & CStr(vDeviceVal) & "]"
                End If

            Else
                ErrorMessage = JoinText("Unable to retrieve profile data update interval:", ErrorMessage, vbCrLf)
            End If
        End If

        ' A failure to read or parse the profile interval stops the download before the format
        ' request.
        If (ErrorMessage = "") Then

            If GetFormatData(CommandQuery, dataDownloadFormatFrame, ErrorMessage) Then

                ' An event log whose format frame lists no fields uses fixed column names and
                ' is decoded by PopulateFieldValueTextsWithEventLog.
                If dataDownloadFormatFrame.FieldCount = 0 And DataType = DownloadDataType.eventData Then

                    'Populate the field names for the event log:
                    strFields = {"Date/Time", "Function", "Code", "Data", "Note"}
                Else

                    'Populate the field names from the format frame:
                    strFields = {"Date/Time"}
                    For FieldIndex = 0 To dataDownloadFormatFrame.FieldCount - 1
                        AppendElement(strFields, dataDownloadFormatFrame.FieldDefinitions(FieldIndex).NameAndUnits)
                    Next
                End If

                AppendText(linesCSV, Join(strFields, ","), True)

                DisplayStatus(gStatusMsg)

                CommStream.AssertStartOfReadWriteActivity(True)
                ' While this flag is set, every DataReceived event feeds the progress display.
                ' Every Exit Do below lands before the flag is cleared, so it never stays set
                ' after the download.
                GlobalData.ReceivingProfileData = True

                ' DefaultRecord is -1 until the device reports the total, so the loop runs at
                ' least once.
                Do While everyIterationEmptyBuffer < DefaultRecord Or DefaultRecord < 0
                    'Work out the number of records that should be requested:
                    If DefaultRecord > -1 Then
                        remainingRecords = DefaultRecord - everyIterationEmptyBuffer
                        If remainingRecords > 200 Then
                            availableRecords = 200
                        Else
                            availableRecords = CUShort(remainingRecords)
                        End If
                    Else
                        ' A single record is requested until the total is known.
                        availableRecords = 1
                    End If

                    While availableRecords > 0
                        If GlobalData.DownloadCancelRequested Then
                            intBytesReceived = -15
                            Exit Do
                        End If

                        ' A pointer of 0 means no continuation pointer has been received yet,
                        ' so the start-time request is used.
                        If dataPointerNext = 0 Then
                            'Create and send the request for the first data record:
                            ReDim DefaultData(0 To 7)
                            ' Layout: 4-byte start time, 2-byte count, layer status, layer
                            ' number.
                            Packer.PackValueForDevice(DefaultData, 0, ReturnJulianDateTimeValue(StartDate.AddSeconds(-1)))
                            Packer.PackValueForDevice(DefaultData, 4, availableRecords)
                            DefaultData(6) = LayerStatus
                            DefaultData(7) = DefaultLayerPlace

                            CommandSend = CommandResponse
                            ' Passing the record size resets the progress state for a new
                            ' request.
                            UpdateProgressReceivingDownloadData("", dataDownloadFormatFrame.RecordSize, everyIterationEmptyBuffer, DefaultRecord)
                        Else
                            'Continue from the pointer returned with the last records retrieved:
                            ReDim DefaultData(0 To 7)
                            ' Layout: 2-byte count, layer status, layer number, 4-byte
                            ' pointer.
                            Packer.PackValueForDevice(DefaultData, 0, availableRecords)
                            DefaultData(2) = LayerStatus
                            DefaultData(3) = DefaultLayerPlace
                            Packer.PackValueForDevice(DefaultData, 4, dataPointerNext)

                            CommandSend = CommandResponseIfSet
                            UpdateProgressReceivingDownloadData("", 0, everyIterationEmptyBuffer, DefaultRecord)
                        End If

                        ' Allows 2 timeouts, 3 bad checksums and 3 invalid packets per batch.
                        sendResult = SendCommand(CommandSend, DefaultData, responseCodeInline846, responseData, ErrorMessage, 2, 3, 3)

                        If sendResult = 1 Then
                            ' &H1017 means more data follows, and the reply ends with the next
                            ' pointer. &H1002 ends the download.
                            If responseCodeInline846 = &H1002 Or responseCodeInline846 = &H1017 Then

                                'Length of the record data:
                                intIndex = responseData.Length - (4 + (4 * DefaultLayerPlace))

                                ' The reply holds a 4-byte total, then the records, then 4
                                ' bytes per layer at the end (4 bytes with one layer). A
                                ' 44-byte reply with a 12-byte record size leaves 36 bytes,
                                ' which is three records.
                                If intIndex >= 0 AndAlso dataDownloadFormatFrame.RecordSize > 0 AndAlso intIndex Mod dataDownloadFormatFrame.RecordSize = 0 Then

                                    'Total number of records available:
                                    totalRecordsAvailable = System.BitConverter.ToUInt32(Packer.UnpackBytesForBitConverter(responseData, 0, 4), 0)

                                    If responseCodeInline846 = &H1017 Then
                                        'The last 4 bytes contain the pointer for the next request
                                        dataPointerNext = System.BitConverter.ToUInt32(Packer.UnpackBytesForBitConverter(responseData, responseData.Length - 4, 4), 0)
                                    Else
                                        dataPointerNext = 0
                                    End If

                                    intTotalRecordsReturned = intIndex \ dataDownloadFormatFrame.RecordSize

                                    For layerNumberPosition = 0 To intTotalRecordsReturned - 1

                                        ' Records start after the 4-byte total, and each
                                        ' record begins with its time stamp.
                                        indexdataStart = 4 + (layerNumberPosition * dataDownloadFormatFrame.RecordSize)

                                        'Extract the time stamp of the record:
                                        LastTimeDataDate = Packer.UnpackJulianDate(responseData, indexdataStart)
                                        ' The frame's timezone offset is added to each time
                                        ' stamp, and seconds are left out of the CSV text.
                                        UTCDate = LastTimeDataDate.AddMinutes(dataDownloadFormatFrame.TimeOffsetMinutes)

                                        strDateText = Format(UTCDate, "dd/MM/yyyy")
                                        strTimeText = Format(UTCDate, "HH:mm")
                                        strFields(0) = strDateText & " " & strTimeText

                                        'Process the data record:
                                        For FieldIndex = 0 To dataDownloadFormatFrame.FieldCount - 1
                                            responseCacheEntry = GlobalData.BlankCommandResponseCacheEntry
                                            responseCacheEntry.ResponseCode = &H1015
                                            ' The field's whole ValueType byte becomes the type
                                            ' and decimals header byte, so its low three bits
                                            ' act as the decimal position.
                                            responseCacheEntry.ResponseData = New Byte() {dataDownloadFormatFrame.FieldDefinitions(FieldIndex).ValueType, dataDownloadFormatFrame.FieldDefinitions(FieldIndex).Units}
                                            responseCacheEntry.ProcessCorruptData = True
                                            ' ResponseData becomes 2 header bytes followed by
                                            ' DataLength bytes of field data.
                                            ReDim Preserve responseCacheEntry.ResponseData(dataDownloadFormatFrame.FieldDefinitions(FieldIndex).DataLength + 1)
                                            Array.Copy(responseData, indexdataStart + dataDownloadFormatFrame.FieldDefinitions(FieldIndex).PositionIndex, responseCacheEntry.ResponseData, 2, dataDownloadFormatFrame.FieldDefinitions(FieldIndex).DataLength)

                                            'Process the data 'field':
                                            ProcessResponseData(responseCacheEntry)

                                            ' Uses CStr of Value rather than ValueString, so
                                            ' dates appear in the default Date text instead of
                                            ' the device formats.
                                            strFields(FieldIndex + 1) = CStr(responseCacheEntry.Value)
                                        Next FieldIndex

                                        'Populate the field values with the event log (if required)
                                        If dataDownloadFormatFrame.FieldCount = 0 And DataType = DownloadDataType.eventData Then
                                            PopulateFieldValueTextsWithEventLog(strFields, responseData, indexdataStart, dataDownloadFormatFrame.RecordSize)
                                        End If

                                        'Store in CSV format:
                                        AppendText(linesCSV, Join(strFields, ","), True)

                                        'Track the moment at which this sample was last received:
                                        GlobalData.LastDownloadDate = UTCDate

                                    Next

                                    ' Running count of the records received across all
                                    ' batches.
                                    everyIterationEmptyBuffer += intTotalRecordsReturned

                                Else
                                    AppMsgBox("Length of data for all records (" & intIndex & ") is not a multiple of the record size (" & dataDownloadFormatFrame.RecordSize & ")", MsgBoxStyle.Critical, "")
                                    Exit Do
                                End If

                                If intTotalRecordsReturned > 0 Then
                                    ' The total is taken from the first reply that contains
                                    ' records and then stays fixed for the download.
                                    If DefaultRecord < 0 Then DefaultRecord = CInt(totalRecordsAvailable)
                                End If

                                System.Windows.Forms.Application.DoEvents()

                                ' All records arrived in one reply, so no further request is
                                ' needed.
                                If totalRecordsAvailable = intTotalRecordsReturned Then Exit Do

                            Else
                                'Inform user that there was a problem and relay message
                                AppMsgBox("Unexpected response code (0x" & ReturnHexText(responseCodeInline846) & ") to request for " & DataTypeDescription, MsgBoxStyle.OkOnly, "")
                                Exit Do
                            End If

                            ' A complete reply ends this batch; the outer loop decides whether
                            ' to request more.
                            Exit While
                        End If

                        ' On corrupt data the batch size is halved and the request retried:
                        ' 200, 100, 50 and so on. The first request asks for 1 record, which
                        ' halves to 0 and ends the batch without data.
                        If sendResult = -3 Or sendResult = -4 Then
                            'Halve the number of records requested on corrupt data:
                            availableRecords = CUShort(availableRecords \ 2)
                        Else
                            ErrorMessage = "Failed to acquire " & DataTypeDescription & ": " & ErrorMessage
                            Exit Do
                        End If

                    End While

                    'Exit from the loop if all data has been retrieved:
                    If dataPointerNext = 0 Then Exit Do

                Loop

                'Closes the channel
                GlobalData.ReceivingProfileData = False
                CommStream.AssertEndOfReadWriteActivity(True)
            End If
        End If

        'Return the CSV text:
        DataCSV = linesCSV

        ClearStatusMessage()
        DisplayStatus(OriginalProgressStatusMessage)

        ' Only a code still at 1 becomes -1, so a cancel keeps -15 even when an error text is
        ' present.
        If ErrorMessage.Length > 0 And intBytesReceived = 1 Then intBytesReceived = -1

        'Return the appropriate return code:
        Return intBytesReceived

    End Function

    ''' <summary>
    ''' Record layout: a 4-byte time stamp, the function byte at +4, a 2-byte code at +5, the
    ''' data length at +7 and the data from +8. The data length is limited to what fits in the
    ''' record. The data starts with its own type and decimals byte and units byte, and is
    ''' decoded like a device reply. A record shorter than 8 bytes, or one that does not fit in
    ''' RecordBuffer, decodes as function 0. FieldValueTexts keeps only its first element, the
    ''' date and time, and gets the function text, the note and the decoded data appended.
    ''' </summary>
    Public Sub PopulateFieldValueTextsWithEventLog(ByRef FieldValueTexts() As String, ByVal RecordBuffer() As Byte, ByVal IndexBufferRecord As Integer, ByVal RecordSize As Integer)
        '============================================================
        'Populates a 'field value text' array with the contents of each record of the available
        'event log data returned from the device.
        'RecordSize describes the amount of information to be extracted from the buffer for this event
        '------------------------------------------------------------
        Dim EventFunction As Byte
        Dim EventCode As UInt16
        Dim ValueDataLength As Byte
        Dim IndexBufferFieldData As Integer
        Dim EventFunctionText As String
        Dim EventFunctionNote As String = ""
        Dim extendedText() As String = {}
        Dim setEntry As Boolean = False
        Dim strCommand As String = ""
        Dim strValue As String = ""
        Dim hasData As Boolean = False
        Dim responseCacheEntry As New StructCommandResponse
        Dim extraData As String

        'Decodes the event in the event log

        If IndexBufferRecord >= 0 And RecordSize >= 8 And IndexBufferRecord + RecordSize <= RecordBuffer.Length Then
            EventFunction = RecordBuffer(IndexBufferRecord + 4)
            EventCode = BitConverter.ToUInt16(Packer.UnpackBytesForBitConverter(RecordBuffer, IndexBufferRecord + 5, 2), 0)
            ValueDataLength = RecordBuffer(IndexBufferRecord + 7)
            ' A length byte larger than the record allows is cut to the space left; a
            ' RecordSize of 12 allows at most 4 data bytes.
            If ValueDataLength > RecordSize - 8 Then ValueDataLength = CByte(RecordSize - 8)
        End If
        IndexBufferFieldData = IndexBufferRecord + 8

        'Display the value in the same format in which it was submitted to the device with its associated units
        If ValueDataLength > 0 Then
            ProcessNTypeData(RecordBuffer, IndexBufferFieldData, ValueDataLength, responseCacheEntry)

            AppendElement(extendedText, responseCacheEntry.ValueString)

            'Include the units if available:
            If responseCacheEntry.UnitsText <> "" Then AppendElement(extendedText, " [" & responseCacheEntry.UnitsText & "]")

        End If

        Select Case EventFunction
            Case 0
                EventFunctionText = "No event logged"
            Case 1
                EventFunctionText = "Error Fail"
                EventFunctionNote = "0x" & Hex(EventCode)
            Case 2
                EventFunctionText = "Microprocessor Configuration Failure"
            Case 3
                EventFunctionText = "Bad Interrupt"
                EventFunctionNote = "0x" & Hex(EventCode)
            Case 4
                EventFunctionText = "EEPROM Reset"
            Case 5
                EventFunctionText = "Logger Reset"
                EventFunctionNote = ReturnElement(EventCode, {"Data logger", "Event logger", "Auxiliary logger"}, "? - " & CStr(EventCode))
            Case 16
                EventFunctionText = "Power On"
                ' A code of 123 gives 'Ver 1.23'.
                If EventCode <> 0 Then EventFunctionNote = "Ver " & (EventCode / 100)
                ' For a power-on event the logged value is labelled as the power-off value.
                If extendedText.Length > 0 Then extendedText(0) = "Power off: " & extendedText(0)
            Case 18
                EventFunctionText = "General Message"
                EventFunctionNote = "Index: " & EventCode
            Case 21
                EventFunctionText = "Calibration Set Pt1"
                EventFunctionNote = "Channel: " & EventCode
            Case 22
                EventFunctionText = "Calibration Set Pt2"
                EventFunctionNote = "Channel: " & EventCode
            Case 23
                EventFunctionText = "Alarm Set"
                EventFunctionNote = "Alarm: " & EventCode
            Case 24
                EventFunctionText = "Alarm Reset"
                EventFunctionNote = "Alarm: " & EventCode
            Case 25
                EventFunctionText = "Alarm Acknowledged"
                EventFunctionNote = "Alarm: " & EventCode
            Case 26
                EventFunctionText = "Phone Home"
                EventFunctionNote = ReturnElement(EventCode, {"24hr Retry", "Not defined", "Phone Attempt", "Max Retry Reached"}, "? - " & EventCode)
            Case 31
                EventFunctionText = "Log current value with time stamp"
                ' For value-set events the code is a command, and its description from the
                ' command list becomes the note.
                setEntry = True
            Case 32
                EventFunctionText = "Value set via local interface"
                setEntry = True
            Case 33
                EventFunctionText = "Value set via com port 1"
                setEntry = True
            Case 34
                EventFunctionText = "Value set via com port 2"
                setEntry = True
            Case 35
                EventFunctionText = "Value set via com port 3"
                setEntry = True
            Case Else
                EventFunctionText = "Unknown function (" & CStr(EventFunction) & ")"
        End Select

        If setEntry Then
            If EventLogReportData Is Nothing Then EventLogReportData = New CEventLogReportData
            If EventLogReportData.LookupCommand(EventCode, strCommand, strValue, hasData) Then
                EventFunctionNote = strValue
            End If
        End If

        'Assign the 'Function' and 'Code' details
        ReDim Preserve FieldValueTexts(0 To 0)
        ' Everything after the first element was dropped just above, so these become elements
        ' 1 to 3.
        AppendElement(FieldValueTexts, EventFunctionText)
        AppendElement(FieldValueTexts, EventFunctionNote)
        extraData = Join(extendedText, ",")
        AppendElement(FieldValueTexts, extraData)

    End Sub

    ''' <summary>
    ''' Shows download progress from raw bytes as they arrive, before ReceivePacket has a
    ''' complete packet. State lives in Static variables and carries over between calls and
    ''' between downloads. A call with empty NewData clears the buffer, and a record size clears
    ''' the count. OverrideTotalRecordsReceived sets the count and forces a reset when the next
    ''' data arrives.
    ''' </summary>
    Private Sub UpdateProgressReceivingDownloadData(Optional ByRef NewData As String = "", Optional ByVal InitialiseRecordSize As Integer = 0, Optional ByVal OverrideTotalRecordsReceived As Integer = -1, Optional ByVal InitialiseTotalRecordsExpected As Integer = -1)
        '============================================================
        'Updates the progress sent to the user, reading profile records
        'This process assumes that the device responded to the data
        'request in a satisfactory manner, ensuring that the packet length
        'was an exact multiple of the record size and was not corrupted
        '-------------------------------------------------------------
        Static RecordSize As Integer = 0
        Static TemporaryBuffer As String = ""
        Static CountRecordsRecievedOnTransmissionAttempt As Integer = 0 'Total records received when the transmission started
        Static TotalRecordsReceived As Integer = 0
        Static TotalRecordsExpected As Integer = 0
        Static TemporaryBufferProcessPointer As Integer = -1
        Static ReturnCodeSendPacketTransmissionIndex As Integer = 0 'Used to distinguish between different transmission attempts

        Dim NewRecordsReceived As Integer = 0
        Dim ProcessPointerNext As Integer = 0
        Dim bytesArrDateTime() As Byte = New Byte(0 To 3) {}
        Dim DateTimeNext As Date
        Dim downloadProgressLogMessage As String = ""
        Dim strStatus As String = gStatusMsg

        'Record the length of the records:
        If InitialiseRecordSize > 0 Then
            RecordSize = InitialiseRecordSize
            TotalRecordsReceived = 0
        End If

        'Update the 'total records expected':
        If InitialiseTotalRecordsExpected > -1 Then TotalRecordsExpected = InitialiseTotalRecordsExpected

        If OverrideTotalRecordsReceived > -1 Then
            'A value is returned to 'override the number of records received':
            ReturnCodeSendPacketTransmissionIndex = -1
            CountRecordsRecievedOnTransmissionAttempt = OverrideTotalRecordsReceived
            TotalRecordsReceived = OverrideTotalRecordsReceived
        End If

        ' Within one request, a change in CountAttemptSendCommand means the request was
        ' resent. The count then goes back to its value at the start of the request instead of
        ' adding the records of the failed attempt.
        If NewData.Length > 0 Then
            'Check whether or not a new packet has been requested:
            If ReturnCodeSendPacketTransmissionIndex <> GlobalData.CountAttemptSendCommand Then

                'If the number of attempts made to send the last request has changed,
                'then reset the total records added on the latest transmission attempt:
                ReturnCodeSendPacketTransmissionIndex = GlobalData.CountAttemptSendCommand

                'Reset the count in order to avoid a 'jump' from a 'total records received'
                'on a failed transmission attempt to a much larger one on a successful one.
                TotalRecordsReceived = CountRecordsRecievedOnTransmissionAttempt

            End If

            TemporaryBuffer &= NewData

            'Set the 'TemporaryBuffer' starting position if not already set:
            If TemporaryBufferProcessPointer < 0 And GlobalData.IndexDataMostRecentlyReceivedPacket > -1 Then
                ' The first record starts 4 bytes after the data start, past the 4-byte total.
                ' Character positions in TemporaryBuffer are treated as byte positions of the
                ' reply.
                TemporaryBufferProcessPointer = GlobalData.IndexDataMostRecentlyReceivedPacket + 4
            End If

            If TemporaryBufferProcessPointer > -1 Then
                If TemporaryBuffer.Length >= TemporaryBufferProcessPointer + RecordSize Then

                    'Retrieve the new number of records:
                    NewRecordsReceived = (TemporaryBuffer.Length - TemporaryBufferProcessPointer) \ RecordSize

                    'Proceed with the record processing if new records were detected:
                    If NewRecordsReceived > 0 Then

                        ' With a pointer of 12, a record size of 16 and 60 characters
                        ' buffered, (60 - 12) \ 16 = 3 records. The last one starts at 12 + 2
                        ' × 16 = 44, and the buffer is cut up to 60.
                        TotalRecordsReceived += NewRecordsReceived
                        ProcessPointerNext = TemporaryBufferProcessPointer + ((NewRecordsReceived - 1) * RecordSize)

                        'Retrieve the date from the last available record in the set:
                        AscEncoding.GetBytes(TemporaryBuffer, ProcessPointerNext, 4, bytesArrDateTime, 0)
                        ' The time stamp is the first 4 bytes of the last complete record;
                        ' this holds only if each received byte became one character of the
                        ' buffer.
                        DateTimeNext = Packer.UnpackJulianDate(bytesArrDateTime, 0)

                        If TotalRecordsExpected > 0 Then
                            ' For example, 150 of 600 records shows 25%.
                            downloadProgressLogMessage = "Records: " & TotalRecordsReceived & " of " & TotalRecordsExpected & "|(" & Format((TotalRecordsReceived / TotalRecordsExpected) * 100, "0") & "%) - [" & Format(DateTimeNext, "dd/MM/yyyy HH:mm") & "]"
                        Else
                            downloadProgressLogMessage = "Records: " & TotalRecordsReceived & " - [" & Format(DateTimeNext, "dd/MM/yyyy HH:mm") & "]"
                        End If

                        'Pop the buffer to the current point:
                        TemporaryBuffer = TemporaryBuffer.Remove(0, ProcessPointerNext + RecordSize)

                        'Create a 'reference pointer' to the start of the buffer:
                        TemporaryBufferProcessPointer = 0

                        'Update the progress status:
                        GlobalData.StatusCommand = vbCr & downloadProgressLogMessage
                        DisplayStatus("")

                    End If
                End If
            End If
        Else
            'Reset the 'processing pointer' and 'Temporary Buffer'
            'when a new 'start processing' command has been issued with no data:
            TemporaryBuffer = ""
            TemporaryBufferProcessPointer = -1
        End If

    End Sub

    ''' <summary>
    ''' Reads from StartIndex up to the terminator byte, which is not included; without a
    ''' terminator it reads to the end. A StartIndex at or past the end gives an empty string.
    ''' </summary>
    Private Function UnpackString(ByVal Data() As Byte, ByVal StartIndex As Integer, Optional ByVal TerminatorCode As Byte = 0) As String
        '============================================================
        'Returns the string from the start index to the terminator
        '------------------------------------------------------------
        Dim Value As String = ""
        Dim Index As Integer
        For Index = StartIndex To Data.Length - 1
            If Data(Index) <> TerminatorCode Then
                Value &= Chr(Data(Index))
            Else
                Exit For
            End If
        Next
        Return Value
    End Function

    ''' <summary>
    ''' Copies Count bytes from StartIndex and reverses them when InputBigEndian equals
    ''' OutputLittleEndian, which is when the two byte orders differ. A Count of 0 or less
    ''' returns an empty array. A range past the end also returns an empty array and shows a
    ''' message box.
    ''' </summary>
    Private Function ReturnValueBytes(ByVal Data() As Byte, ByVal StartIndex As Integer, ByVal Count As Integer, Optional ByVal InputBigEndian As Boolean = True, Optional ByVal OutputLittleEndian As Boolean = True) As Byte()
        '============================================================
        'Initially written to prepare values read in BIG ENDIAN to be prepared to
        'be returned in LITTLE ENDIAN
        'Note: can be used to copy a range from one array to another of a
        'non-standard length
        '------------------------------------------------------------
        Dim ReturnedBytes() As Byte = {}

        If (Count > 0) Then
            If (StartIndex + Count - 1 < Data.Length) Then
                ReDim ReturnedBytes(0 To Count - 1)

                'Copies the values from DATA (from STARTINDEX base 0 to a length of COUNT)
                'into the new array, commencing at index 0:
                Array.Copy(Data, StartIndex, ReturnedBytes, 0, Count)

                'Reverse the array's elements only if the input type and the output type differ in endianness
                If InputBigEndian = OutputLittleEndian Then
                    Array.Reverse(ReturnedBytes)
                End If
            Else
                MsgBox("Invalid (StartIndex=" & StartIndex & ", Count=" & Count & ") combination for reading bytes from source array of length " & Data.Length, MsgBoxStyle.Critical)
            End If
        End If

        'Return the bytes with value range from STARTINDEX to COUNT
        Return ReturnedBytes

    End Function

    ''' <summary>
    ''' Fills only the fields this device reports: title, serial number, firmware, power mode
    ''' and the site's street and city. The other fields get fixed placeholders such as
    ''' Date.MaxValue.
    ''' </summary>
    Public Function GetDeviceInfo(ByRef Device As CVDS3000.VDSDeviceInfo) As Boolean
        '============================================================
        'Reads the relevant device (all available) information from the device
        'and populates appropriate data in 'Device'
        '------------------------------------------------------------
        Dim strMode As String = ""

        With Device
            .Title = ReturnDeviceValueText(&H401)
            ' The serial number stored by Connect, not a fresh read.
            .SerialNo = SerialNumber

            .FirmwareVersion = ReturnDeviceValueText(&H403)

            .FactoryDate = Date.MaxValue
            .CurrentDate = Now
            .ConnectTime = modInline846.Inline846.ConnectTimePC
            .DeviceTimeOffset = GlobalData.DeviceTimeOffset 'Difference between PC and Device clock
            .Runtime = 0

            'Retrieve the power mode
            .PowerMode = CVDS3000.VDSPowerModes.UNKNOWN_POWERMODE

            ' External power is reported when the &H40B1 text contains 'ON', ignoring case.
            ' Otherwise the &H40B0 text decides, with 'OK' meaning a good battery. A failed
            ' read leaves the mode at UNKNOWN_POWERMODE.
            If GetDeviceValue(&H40B1, strMode, "", "", False, True) Then
                If InStr(strMode, "ON", CompareMethod.Text) <> 0 Then
                    .PowerMode = CVDS3000.VDSPowerModes.EXTERNAL_SUPPLY
                Else
                    'External power status not reported.
                    'Check the power status to ascertain whether or not the battery is OK:
                    If GetDeviceValue(&H40B0, strMode, "", "", False, True) Then
                        If InStr(strMode, "OK", CompareMethod.Text) <> 0 Then
                            .PowerMode = CVDS3000.VDSPowerModes.BATTERY_OK
                        Else
                            .PowerMode = CVDS3000.VDSPowerModes.BATTERY_LOW
                        End If
                    End If
                End If
            End If

            .FreeMemory = 0
            .BatteryDate = Date.MaxValue
            .AddressSlave = CStr(AddressSlave)
            .SpecialConfigString = ""
            .HasModem = False
            .HasADC = False
            With .Site
                .InstallationDate = Date.MaxValue
                .Street = ReturnDeviceValueText(&H411)
                .City = ReturnDeviceValueText(&H412)
            End With
        End With

    End Function

    ''' <summary>
    ''' Scale factor = multiplier (&amp;H4030) / divisor (&amp;H4032), so 10 and 4 give 2.5. A
    ''' divisor of 0 is an error and leaves ScaleFactor unchanged.
    ''' </summary>
    Public Function GetInputScaleFactor(ByRef ScaleFactor As Single, Optional ByRef ErrorMessage As String = "") As Boolean Implements IGasMeter.GetInputScaleFactor
        '============================================================
        'Determines the scale factor associated with the input channel
        '------------------------------------------------------------

        ErrorMessage = ""

        Dim ValueString As String = ""
        Dim DeviceUnits As String = ""
        Dim resolutionNum As Double = 0 'Number of counts per quantum
        Dim resolutionDen As Double = 0

        If GetDeviceValue(&H4030, ValueString, DeviceUnits, ErrorMessage, True, True) Then
            modGlobal.ConvertStringToDouble(ValueString, resolutionNum, "Invalid input pulse multipler ({0}) read from device", ErrorMessage)
        End If

        If ErrorMessage = "" Then
            If GetDeviceValue(&H4032, ValueString, DeviceUnits, ErrorMessage, True, True) Then
                modGlobal.ConvertStringToDouble(ValueString, resolutionDen, "Invalid input pulse divisor ({0}) read from device", ErrorMessage)
            End If
        End If

        If ErrorMessage = "" Then
            If resolutionDen <> 0 Then
                ScaleFactor = resolutionNum / resolutionDen
            Else
                ErrorMessage = "Input pulse divisor is zero"
            End If
        End If

        Return ErrorMessage = ""

    End Function

    ''' <summary>
    ''' One day after the start date gives 86400. A date before the start gives a negative count
    ''' that does not fit in UInt32, and the conversion throws.
    ''' </summary>
    Private Function ReturnJulianDateTimeValue(ByVal DateTime As Date) As UInt32
        'Returns the number of seconds since the device's start date
        Return DateTime.Subtract(Packer.StartDateJulian).TotalSeconds
    End Function

    Public Property AddressSlave() As Byte
        Get
            Return GlobalData.AddressSlave
        End Get
        Set(ByVal value As Byte)
            GlobalData.AddressSlave = value
        End Set
    End Property

    Public Property Address() As Byte
        Get
            Return GlobalData.AddressMaster
        End Get
        Set(ByVal value As Byte)
            GlobalData.AddressMaster = value
        End Set
    End Property

    ''' <summary>
    ''' Requires a current stream, because Close sets GlobalData.CommStream to Nothing.
    ''' </summary>
    Public ReadOnly Property IsRunning() As Boolean
        Get
            Return GlobalData.CommStream.IsRunning()
        End Get
    End Property

    Public ReadOnly Property LastDownloadDateText() As String Implements IGasMeter.LastDownloadDateText
        Get
            ' The default Date means nothing has been downloaded yet.
            If GlobalData.LastDownloadDate = #12:00:00 AM# Then
                Return ""
            Else
                Return Format(GlobalData.LastDownloadDate, "dd/MM/yyyy HH:mm")
            End If
        End Get
    End Property

    Public ReadOnly Property FirmwareVersion() As String
        Get
            Return GlobalData.FirmwareVersion
        End Get
    End Property

    Public Sub CancelDownload() Implements IGasMeter.CancelDownload
        GlobalData.DownloadCancelRequested = True
    End Sub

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

    Public Property PermissionChanged() As Boolean Implements IGasMeter.PermissionChanged
        Get
            Return GlobalData.PermissionsChanged
        End Get
        Set(ByVal value As Boolean)
            ' Setting True is ignored; only SendPassword raises the flag.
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

    Public Property HasError() As Boolean Implements IGasMeter.HasError
        Get
            Return GlobalData.ErrorMessage.Length > 0
        End Get
        Set(ByVal value As Boolean)
            ' Assigning True does nothing; assigning False clears both the message and the
            ' code.
            If Not value Then
                GlobalData.ErrorMessage = ""
                GlobalData.ErrorCode = ""
            End If
        End Set
    End Property

    Public ReadOnly Property ErrorMessage() As String Implements IGasMeter.ErrorMessage
        Get
            Return GlobalData.ErrorMessage
        End Get
    End Property

    Public ReadOnly Property StatusMessage() As String Implements IGasMeter.StatusMessage
        Get
            If objCommStream Is Nothing Then
                Return ""
            Else
                ' Joined with '|' in a fixed order: general status, command status, current
                ' stream activity, download status.
                Dim statusTexts() As String = {GlobalData.StatusMessage, GlobalData.StatusCommand, objCommStream.ActivityCurrLine, GlobalData.StatusDownload}
                Return JoinTextArray(statusTexts, "|", True, True)
            End If
        End Get
    End Property

    Public Sub ClearStatusMessage()
        With GlobalData
            .StatusMessage = ""
            .StatusCommand = ""
            .StatusDownload = ""
        End With
    End Sub

    Public ReadOnly Property IsBusy() As Boolean Implements IGasMeter.IsBusy
        Get
            Return GlobalData.IsBusy
        End Get
    End Property

    Friend ReadOnly Property DeviceType() As modGlobal.EnumGasMeterDeviceTypeConstants Implements IGasMeter.DeviceType
        Get
            Return modGlobal.EnumGasMeterDeviceTypeConstants.Inline846
        End Get
    End Property

    'Holds a record of the command-code and the associated commands used to retrieve
    'its units, fixed/auto status and fixed value.

    Private Structure StructCommandSpecs846
        'COMMON FIELD DEFINITION FOR A QUERY
        Dim Description As String
        Dim Command As UInt16 'Command to retrieve data
        Dim CommandUnits As UInt16 'Command to retrieve units (0 = none defined)
        Dim CommandFixedAutoStatus As UInt16 'Command to retrieve fixed/automatic status (0 = none defined)
        Dim CommandFixedValue As UInt16 'Command to retrieve fixed value (0 = none defined)
    End Structure

    ''' <summary>
    ''' All per-instance state lives in this one structure field. With GlobalData blocks change
    ''' the field in place, but assigning it to a local variable would copy the structure.
    ''' </summary>
    Private GlobalData As CInline846GlobalData

    'Global variables:

    Private Structure CInline846GlobalData
        Dim ID As String
        Dim SerialNumber As String
        Dim FirmwareVersion As String
        Dim MaintainOpenConnection As Boolean
        Dim CommStream As CComStream
        Dim CommStreamShared As CComStream
        Dim ComPort As String
        Dim CommChannel As CComStream.Channels
        Dim ModemDialin As String 'Dialin information acquired on-the-fly
        Dim ModemInitString As String 'Modem string used to initialise radio/connection
        Dim NetworkHost As String
        Dim NetworkPort As String
        Dim AddressMaster As Byte   'Master address used
        Dim AddressSlave As Byte  'Address used when communicating in multi-drop mode
        Dim SequenceNumber As Byte   'The next sequence number to be allocated
        Dim IsConnected As Boolean   'Flags whether or not the class is connected
        Dim PermissionsChanged As Boolean   'Flag to determine if the permission set change
        Dim intProgressOn As Integer
        Dim ConnectTimePC As Date   'Time at which the device was connected
        Dim ConnectTimeDevice As Date   'Time retrieved from the device on connection
        ''' <summary>
        ''' The device clock minus the PC clock, in ticks.
        ''' </summary>
        Dim DeviceTimeOffset As Long
        Dim ErrorMessage As String
        Dim ErrorCode As String
        Dim TimeoutFirstResponse As Single 'Seconds to wait for the device to respond
        Dim TimeoutNoResponse As Single
        Dim IsBusy As Boolean 'Flag to tell if it is currently communicating with the device
        Dim Password As String 'Current password (if any)
        ''' <summary>
        ''' Compared with a cache entry's TimeInstanceInvalidPassword to decide when a refused
        ''' read is retried; -1 until a password is sent.
        ''' </summary>
        Dim TimeInstancePasswordSet As Decimal
        ''' <summary>
        ''' A value of 0 turns off the automatic password resends.
        ''' </summary>
        Dim TicksAuthenticationNext As Long
        Dim TicksAuthenticationInterval As Long 'Time between authentications
        Dim BaudRates() As Integer
        Dim EmptyData() As Byte
        Dim DeviceUnits()() As String
        Dim LastDownloadDate As Date
        Dim DownloadCancelRequested As Boolean
        Dim CommandResponseCache() As StructCommandResponse
        Dim BlankCommandResponseCacheEntry As StructCommandResponse
        Dim CountAttemptSendCommand As Integer
        Dim StatusMessage As String 'General status message
        Dim StatusCommand As String 'Command status message
        Dim StatusDownload As String 'Downloading status message
        Dim ReceivingProfileData As Boolean 'Specifies whether or not the device is currently receiving profile data

        ''' <summary>
        ''' Index of the first data byte of the packet being received, or -1; the progress
        ''' display reads it.
        ''' </summary>
        Dim IndexDataMostRecentlyReceivedPacket As Integer

        Dim TextValueProviderEntries() As StructTextValueProviderEntryData

        Dim AuthenticationRequired As Boolean

        Dim CommandSpecs() As StructCommandSpecs846

        ''' <summary>
        ''' Cache index of the most recent lookup, valid only until the next read.
        ''' </summary>
        Dim IndexCommandResponse As Integer

        Dim FreezeTimeMoment As Date 'Time at which frozen reading was copied
        Dim FreezeTimeMinutes As Integer

    End Structure

    Private Structure StructTextValueProviderEntryData
        Dim Command As UInt16
        Dim TextValueProvider As CTextValueProvider
    End Structure

    'Header format frame:
    '[Version] (1 byte)
    '[Timezone] (1 byte, version 1 and above)
    '[RecordSize] number of bytes in each record (1 byte)
    '[MaxRecords] 4 bytes
    '[FieldCount] 1 byte
    '[Field definitions] 4 bytes per field
    '[Field names] null terminated

    Private Structure StructDownloadDataFormatFrame
        Dim Version As Byte
        Dim Timezone As Byte
        Dim RecordSize As Integer
        Dim MaxRecords As UInt32
        Dim FieldCount As Integer
        Dim FieldDefinitions() As StructFieldDefinition
        ''' <summary>
        ''' Minutes added to each record's time stamp; 0 when no timezone is given.
        ''' </summary>
        Dim TimeOffsetMinutes As Integer
    End Structure

    Private Structure StructFieldDefinition
        Dim Name As String ' ([variable] Null Terminated)
        Dim ValueType As Byte
        Dim Units As Byte
        ''' <summary>
        ''' Offset of the field from the start of its record; the record's time stamp is at
        ''' offset 0.
        ''' </summary>
        Dim PositionIndex As Byte
        Dim FieldType As Byte
        ''' <summary>
        ''' The gap to the next field's position; for the last field, the gap to RecordSize.
        ''' </summary>
        Dim DataLength As Byte
        Dim UnitText As String
        Dim NameAndUnits As String
    End Structure

    Public Enum DownloadDataType As Integer
        profileData = 0
        eventData = 1
    End Enum

    Public Sub Test()
        Dim unitsArr() As String = {}
        Dim idx As Integer

        For idx = &H10 To &H13
            AppendText(unitsArr, "[" & GlobalData.DeviceUnits(idx)(0) & "]", True)
        Next
        MsgBox("Device units:" & vbCrLf & Join(unitsArr, vbCrLf))

        Clipboard.Clear()
        Clipboard.SetText(GlobalData.DeviceUnits(&H12)(0))

    End Sub

    ''' <summary>
    ''' Active only while GetDownloadData has ReceivingProfileData set, for both profile and
    ''' event log downloads.
    ''' </summary>
    Private Sub objCommStream_DataReceived(ByRef Data As String, ByRef NewData As String) Handles objCommStream.DataReceived
        'Update the progress any time data is received while receiving profile data
        If GlobalData.ReceivingProfileData Then UpdateProgressReceivingDownloadData(NewData)
    End Sub

    ''' <summary>
    ''' There is one provider per command, and asking again for a command updates the existing
    ''' provider's group name. Providers hold their index into TextValueProviderEntries, which
    ''' stays valid because entries are only appended.
    ''' </summary>
    Public Function ReturnTextValueProvider(ByVal Command As UInt16, Optional ByVal GroupName As String = "") As CTextValueProvider
        '============================================================
        '
        '------------------------------------------------------------
        Dim Index As Integer
        Dim TextValueProvider As CTextValueProvider = Nothing

        With GlobalData
            For Index = 0 To .TextValueProviderEntries.Length - 1
                If .TextValueProviderEntries(Index).Command = Command Then Exit For
            Next
            ' The loop leaves Index equal to Length for a new command, which is the slot the
            ' resize adds.
            If Index = .TextValueProviderEntries.Length Then
                ReDim Preserve .TextValueProviderEntries(Index)
            End If

            With .TextValueProviderEntries(Index)
                .Command = Command
                If .TextValueProvider Is Nothing Then
                    .TextValueProvider = New CTextValueProvider(Me, Index, GroupName)
                Else
                    .TextValueProvider.GroupName = GroupName
                End If
                TextValueProvider = .TextValueProvider
            End With

            Return TextValueProvider

        End With

    End Function

    ''' <summary>
    ''' Reads the cached value, refreshing only when the cache requires it. A read error shows
    ''' as the message in angle brackets with any final full stop removed, for example
    ''' '&lt;Device is busy&gt;'. It is shown in red and the caller is asked to persist the
    ''' update. Returns False for an index outside the entries.
    ''' </summary>
    Public Function GetTextForTextValueProvider(ByVal Index As Integer, ByRef ReturnedText As String, Optional ByRef ReturnedPersistUpdate As Boolean = False, Optional ByRef ReturnedColor As System.Drawing.Color = Nothing) As Boolean Implements modGlobal.ITextValueProvider.GetTextForTextValueProvider
        '============================================================
        '
        '------------------------------------------------------------
        Dim ErrorMessage As String = ""

        With GlobalData
            If Index > -1 And Index < .TextValueProviderEntries.Length Then
                With .TextValueProviderEntries(Index)
                    If GetDeviceValue(.Command, ReturnedText, , ErrorMessage, True, False) Then
                        ReturnedColor = System.Drawing.Color.Black
                        ReturnedPersistUpdate = False
                    Else
                        ReturnedText = "<" & ErrorMessage.TrimEnd("."c) & ">"
                        ReturnedColor = Color.Red
                        ReturnedPersistUpdate = True
                    End If
                End With
                Return True
            Else
                Return False
            End If
        End With
    End Function

    ''' <summary>
    ''' Resends a password to the device immediately before the the password 'expires' - timeout effect.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MaintainAuthentication()
        '============================================================
        'Resends a password to the device immediately before the the password 'expires'
        '------------------------------------------------------------
        Dim Attempts As Integer = 0

        ' Does nothing while a command is running, when no password is kept, or when the next
        ' due time is 0 after a failed send. Once the time is due, it makes up to 3 attempts.
        ' Each attempt sets the next due time, so a final failure leaves it at 0 and resends
        ' stop.
        With GlobalData

            If Not (.IsBusy) And .Password.Length > 0 And .TicksAuthenticationNext > 0 Then
                'Take no action if the interval count is supressed (zero)
                If Now.Ticks >= .TicksAuthenticationNext Then
                    Do While Attempts < 3
                        Attempts += 1
                        If SendPassword(.Password) Then Exit Do
                    Loop
                End If
            End If

        End With

    End Sub

    Public Property AuthenticationRequired() As Boolean Implements IGasMeter.AuthenticationRequired
        '============================================================
        'Flag that determines whether or not the device requires authentication
        '------------------------------------------------------------
        Get
            ' Raised by any reply with response code &H1007.
            Return GlobalData.AuthenticationRequired
        End Get
        Set(AuthReq As Boolean)
            'Only allow the flag to be cleared:
            If AuthReq = False Then GlobalData.AuthenticationRequired = AuthReq
        End Set
    End Property

    Friend Sub GetProfileIntervalCombinationData(ByRef ProfileIntervalCombinationData As modReport.StructIntervalCombinationData) Implements IGasMeter.GetProfileIntervalCombinationData
        Call modInline846.GetProfileIntervalCombinationData846(ProfileIntervalCombinationData)
    End Sub

    Public Property AuthenticationUpdateInterval() As Integer
        '============================================================
        'Sets the period, in seconds, that authentication is required to be re-sent in order
        'to 'maintain the session'
        '------------------------------------------------------------
        Get
            ' Stored in ticks: 300 seconds is 3,000,000,000 ticks.
            Return GlobalData.TicksAuthenticationInterval / TimeSpan.TicksPerSecond
        End Get
        Set(ByVal Seconds As Integer)
            GlobalData.TicksAuthenticationInterval = Seconds * TimeSpan.TicksPerSecond
        End Set
    End Property

    Public ReadOnly Property CanCalibrate() As Boolean Implements IGasMeter.CanCalibrate
        '============================================================
        'Test to see if the device is capable of being 'calibrated'
        'This is done by reading the configuration parameter
        'and setting its value to its existing state. ('no change')
        '------------------------------------------------------------
        Get
            Dim ErrorMessage As String = ""
            Dim ValstringOnly As String = ""

            ' Reading this property sends a write: &H40C3, the freeze timer command, is read
            ' and written back unchanged. The device accepting the write counts as able to
            ' calibrate.
            If GetDeviceValue(&H40C3, ValstringOnly, "", ErrorMessage, False, True) Then
                If SetDeviceValue(&H40C3, ValstringOnly, ErrorMessage) Then Return True
            End If

            Return False

        End Get
    End Property

    Public Function CalibrationStart(ByVal Mode As CVDS3000.VDSCalibTypes, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.CalibrationStart

        ' No device command is sent, so this always succeeds.
        ErrorMessage = ""

        'Currently no 'start' command is required:
        Return (ErrorMessage = "")

    End Function

    'PointValue is displayed in current app units and supplied in
    'current app units
    Public Function CalibrationSetPoint(ByVal Mode As CVDS3000.VDSCalibTypes, ByVal PointValue As Object, ByVal IsPointOne As Boolean, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.CalibrationSetPoint
        '============================================================
        'Pushes the value 'PointValue' to the device
        '------------------------------------------------------------
        ErrorMessage = ""

        ' Each calibration type has one command for point one and one for point two, and
        ' PointValue is encoded by that command's cached value type. An unknown Mode sends
        ' nothing and returns True.
        Dim value_command_sender As UInt16 = 0
        Dim ItemName As String = ""

        'Select the calibration parameter to be interrogated:
        Select Case Mode
            Case CVDS3000.VDSCalibTypes.GAS_PRESSURE
                ItemName = "Gas Pressure"
                value_command_sender = IIf(IsPointOne, &H408D, &H408E)
            Case CVDS3000.VDSCalibTypes.AUX_PRESSURE
                ItemName = "Auxilliary Pressure"
                value_command_sender = IIf(IsPointOne, &H408F, &H4090)
            Case CVDS3000.VDSCalibTypes.GAS_TEMPERATURE
                ItemName = "Gas Temperature"
                value_command_sender = IIf(IsPointOne, &H4091, &H4092)
            Case CVDS3000.VDSCalibTypes.CASE_TEMPERATURE
                ItemName = "Case Temperature"
                value_command_sender = IIf(IsPointOne, &H4093, &H4094)
            Case Else
        End Select

        'Send the calibration point
        If Not value_command_sender = Nothing Then

            SetDeviceValue(value_command_sender, PointValue, ErrorMessage)

            ' The device's 'Calibration error' reply (response &H1005) is replaced by guidance
            ' for the user; the comparison ignores case.
            If InStr(ErrorMessage, "calibration error", vbTextCompare) Then
                ErrorMessage = "Device is not in correct state for calibration. Please ensure that '" & ItemName & "' is displayed on the screen and that it is set to Auto."
            End If

        End If

        Return ErrorMessage = ""

    End Function

    Public Function CalibrationEnd(ByVal Mode As CVDS3000.VDSCalibTypes, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.CalibrationEnd
        '============================================================
        '
        '------------------------------------------------------------
        ErrorMessage = ""

        Return ErrorMessage = ""

    End Function

#Region "LOCAL TASK SCHEDULER"

    Dim WithEvents LocalTaskScheduler As New CTaskScheduler

    Public ReadOnly Property TaskScheduler() As CTaskScheduler Implements IGasMeter.TaskScheduler
        Get
            Return LocalTaskScheduler
        End Get
    End Property

    ''' <summary>
    ''' Handles TASK_POPULATE_CONFIG_ENTRY only. It reads one configuration entry, whose index
    ''' is AuxData, and writes the value, units and fixed/auto text into its ListView row. Is
    ''' compares string references, so ID must be the same string instance, such as the same
    ''' literal.
    ''' </summary>
    Private Sub LocalTaskScheduler_StartTask(ByVal ID As Object, ByVal AuxData As Object, ByRef Completed As Boolean) Handles LocalTaskScheduler.StartTask
        '============================================================
        'Starts a task
        '------------------------------------------------------------
        Dim i As Integer
        Dim vDevice As Double
        Dim ConfigInline846 As ListView = frmMain.lvInlineConfig
        Dim strValue As String = ""
        Dim subitemValueNext As String = ""
        Dim autoFixedText As String = ""
        Dim DevVal As Object = Nothing
        Dim DevValColor As System.Drawing.Color = Color.Black
        Dim ErrorMessage As String = ""
        Dim corruptData As System.Nullable(Of Boolean) = Nothing
        Dim fixedTested As Boolean = False
        Dim DevName As String = ""

        If ID Is "TASK_POPULATE_CONFIG_ENTRY" Then

            i = AuxData 'Index of the ConfigEntry to be populated

            With ConfigurationInline846.Entries(i)
                If Not (.lvItem Is Nothing) Then

                    ' A numeric read is tried first. For a value that is not a number, the
                    ' text read below takes over, and its error text replaces the numeric one
                    ' because GetDeviceValue clears ReturnedErrorMessage before reading.
                    If GetDeviceValueDouble(.Command, vDevice, strValue, ErrorMessage, True, True, True) Then
                        subitemValueNext = CStr(vDevice)
                        ' IndexCommandResponse points at the entry from the most recent cache
                        ' lookup, so ValueType must be taken before any other read.
                        .ValueType = GlobalData.CommandResponseCache(GlobalData.IndexCommandResponse).ValueType
                        If .CommandFixedAuto > 0 Then
                            If GetDeviceValue(.CommandFixedAuto, autoFixedText, "", ErrorMessage) Then
                                If autoFixedText <> "" Then
                                    fixedTested = InStr(autoFixedText, "Auto", CompareMethod.Text) <> 0
                                    .IsFixed = Not fixedTested
                                Else
                                    ErrorMessage = "Auto/Fixed state is blank"
                                End If
                            Else
                                ErrorMessage = "Failed to obtain fixed/auto status for command (0x" & Hex(.Command) & "): " & ErrorMessage
                            End If
                        End If

                    ElseIf GetDeviceValue(.Command, DevVal, strValue, ErrorMessage, True, , True) Then
                        subitemValueNext = CStr(DevVal)
                        .ValueType = GlobalData.CommandResponseCache(GlobalData.IndexCommandResponse).ValueType
                    End If

                    If ErrorMessage = "" Then
                        'Return the value to the user
                        .ValueText = subitemValueNext

                        'Set the text colour to 'gray' if the command is read-only or its status is 'fixed'
                        If .IsReadOnly Or fixedTested Then
                            DevValColor = SystemColors.GrayText
                        End If
                    Else
                        .ErrorMessage = ErrorMessage
                        ' Matches the text ProcessResponseData gives for response code &H1000.
                        If .ErrorMessage.StartsWith(STR_UNKNOWN_COMMAND) Then
                            subitemValueNext = "<not supported>"
                            DevValColor = SystemColors.GrayText
                            .Supported = False
                            If .RemoveIfNotSupported Then .lvItem.Remove()
                        Else
                            subitemValueNext = ErrorMessage
                            DevValColor = Color.Red
                        End If
                    End If

                    'Populate the data based on the command and fixed/auto status of the command
                    With .lvItem.SubItems(1) : .Text = subitemValueNext : If .ForeColor = SystemColors.GrayText Then .ForeColor = DevValColor
                    End With 'Value
                    With .lvItem.SubItems(2) : .Text = strValue : End With 'Units
                    With .lvItem.SubItems(3) : .Text = autoFixedText : End With 'fixed / auto status

                End If
            End With

            Completed = True

        End If
    End Sub

#End Region

    Public ReadOnly Property PressureUnit() As String
        '============================================================
        'Returns the units of pressure
        '------------------------------------------------------------
        Get
            Dim strValue As String = ""
            Dim strDeviceUnits As String = ""

            GetDeviceValue(&H4000, strValue, strDeviceUnits)
            Return strDeviceUnits
        End Get
    End Property

    ''' <summary>
    ''' Writes the minutes to &amp;H40C3 and, on success, records them together with the current
    ''' time for FreezeTimerSeconds.
    ''' </summary>
    Public Function SetFreezeTimer(ByVal Minutes As Integer, Optional ByRef ErrorMessage As String = "") As Boolean Implements IGasMeter.SetFreezeTimer
        'Turns the freeze timer ON or OFF
        If SetDeviceValue(&H40C3, Minutes, ErrorMessage, False) Then
            With GlobalData
                .FreezeTimeMoment = Now
                .FreezeTimeMinutes = Minutes
            End With
        End If

        Return ErrorMessage = ""

    End Function

    Public ReadOnly Property FreezeTimerSeconds() As Integer Implements IGasMeter.FreezeTimerSeconds
        '============================================================
        'Returns the time remaining on the 'freeze timer' in seconds
        'Returns  -1 if no freeze timer is set
        '------------------------------------------------------------
        Get
            Dim Secs As Integer = -1

            With GlobalData
                If .FreezeTimeMoment = Date.MaxValue Then

                    'Obtains the freeze timer duration if has yet not been retrieved and updates the
                    'freeze time moment
                    Dim Value As String = ""

                    ' Until a moment is recorded, the device's &H40C3 value is read and
                    ' returned as the seconds figure, and the current time is then recorded as
                    ' the moment.
                    If GetDeviceValue(&H40C3, Value, "", ErrorMessage, False, True) Then
                        Try
                            ' A reply that is not an integer leaves -1 and does not record a
                            ' moment, so the next call reads the device again.
                            Secs = CInt(Value)
                            .FreezeTimeMoment = Now
                        Catch ex As Exception
                        End Try
                    End If
                Else
                    Secs = ReturnFreezeTimerSeconds(.FreezeTimeMinutes, .FreezeTimeMoment)
                End If
            End With

            Return Secs

        End Get
    End Property

    Public ReadOnly Property HasFreezeTimer() As Boolean Implements IGasMeter.HasFreezeTimer
        '============================================================
        '
        '------------------------------------------------------------
        Get
            Return True
        End Get
    End Property

    Private Function ReturnUnitsText(ByVal Units As Byte, Optional ByVal EncloseInSquareBrackets As Boolean = False) As String
        '============================================================
        'Returns the text for the value 'Units'
        '------------------------------------------------------------
        Dim UnitsDescription As String

        ' DeviceUnits covers 0 to 255, so any byte value is valid.
        UnitsDescription = GlobalData.DeviceUnits(Units)(0)
        If EncloseInSquareBrackets Then
            UnitsDescription = "[" & UnitsDescription & "]"
        End If

        Return UnitsDescription

    End Function

    ''' <summary>
    ''' Command list loaded from an embedded resource, used to name the command in value-set
    ''' events.
    ''' </summary>
    Private Class CEventLogReportData

        Private CommandCodeDatas() As modReport.StructCommandCodeData

        Public Sub New()
            '============================================================
            '
            '------------------------------------------------------------
            ReDim CommandCodeDatas(-1)
            modReport.LoadCommandCodeDatas(CommandCodeDatas, My.Resources.ABUS_Cmds_846)
        End Sub

        ''' <summary>
        ''' The write bit (&amp;H8000) is reported in IsSet and removed before the search.
        ''' Array.BinarySearch needs CommandCodeDatas sorted by command. Name and Description
        ''' are left as passed when the command is not found.
        ''' </summary>
        Public Function LookupCommand(ByVal Command As UInt16, ByRef Name As String, ByRef Description As String, ByRef IsSet As Boolean) As Boolean
            '============================================================
            'Populates the name and description corresponding with
            'the command specified in COMMAND.
            'Returns True if command is found in the list.
            '------------------------------------------------------------
            Dim Index As Integer
            IsSet = (Command And &H8000) <> 0
            Index = Array.BinarySearch(CommandCodeDatas, Command And &H7FFF)

            If Index > -1 Then
                With CommandCodeDatas(Index)
                    Name = .Name
                    Description = .Description
                End With
            End If

            Return Index > -1

        End Function
    End Class

    Private EventLogReportData As CEventLogReportData

    'Sends the password to authenticate / de-authenticate the device
    Public WriteOnly Property Password() As String Implements IGasMeter.Password
        Set(ByVal Value As String)
            Dim ErrorMessage As String = ""
            Dim PasswordRejected As Boolean = False

            ' Ignored while not connected, and makes up to 3 attempts. The password is kept
            ' for MaintainAuthentication unless the device rejected it, so one that failed for
            ' another reason, such as a timeout, is still resent later. Sending an empty
            ' password clears the kept one, stops the automatic resends and sets no error
            ' message.
            With GlobalData
                'Attempt to send the password by calling the lower-level subroutine:
                If .IsConnected Then
                    SendPassword(Value, ErrorMessage, 3, PasswordRejected)
                    If Value <> "" Then
                        If PasswordRejected Then
                            .ErrorMessage = "Invalid password submitted"
                        Else
                            .ErrorMessage = ErrorMessage
                        End If
                    End If
                    If Not PasswordRejected Then .Password = Value
                End If
            End With
        End Set
    End Property

    Public ReadOnly Property CanDownloadAlarms() As Boolean Implements IGasMeter.CanDownloadAlarms
        '============================================================
        'Determines whether or not this device is able to download alarm data
        '------------------------------------------------------------
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CanClearAlarms() As Boolean Implements IGasMeter.CanClearAlarms
        '============================================================
        'Determines whether or not this device is able to clear alarm data
        '------------------------------------------------------------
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

    Public ReadOnly Property DeviceTime() As Date Implements IGasMeter.DeviceTime
        Get
            ' Until a device time is recorded at connection, the getter falls through and
            ' returns the default Date. After that it is the PC clock plus the offset from the
            ' last time query: with an offset of +5 minutes, 10:00:00 on the PC gives
            ' 10:05:00.
            If GlobalData.ConnectTimeDevice <> #12:00:00 AM# Then
                'Return the 'device time' based on the offset between the PC and the device
                'determined when last connected:
                Return New Date(Now.Ticks + GlobalData.DeviceTimeOffset)
            End If
        End Get
    End Property

    Public ReadOnly Property DeviceTimeOffsetSec() As Double Implements IGasMeter.DeviceTimeOffsetSec
        Get
            ' At 10,000,000 ticks per second, 3,000,000,000 ticks is 300 s.
            Return GlobalData.DeviceTimeOffset / TimeSpan.TicksPerSecond
        End Get
    End Property

    Public Property ActiveChannel() As CComStream.Channels
        '============================================================
        'Returns the active channel used by the instrument
        '------------------------------------------------------------
        Get
            Return GlobalData.CommChannel
        End Get
        Set(value As CComStream.Channels)
            ' Other channel values are ignored.
            If value = CComStream.Channels.RS232 Or value = CComStream.Channels.MODEM Or value = CComStream.Channels.NETWORK Then
                GlobalData.CommChannel = value
            End If
        End Set
    End Property

    Public ReadOnly Property CommStream() As CComStream Implements IGasMeter.CommStream
        Get
            With GlobalData
                ' The shared stream takes precedence and is still returned after Close.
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
            ' Read by Connect and Close: when True, Connect expects an already running stream
            ' and Close leaves it open.
            GlobalData.MaintainOpenConnection = value
        End Set

    End Property

End Class
