' Holds the data shapes a CVDS3000 gas meter driver works with: device identity, user rights, site
' and meter details, live readings, profile and event logs, and alarm settings. It also adds
' properties that read configuration values from the device. The four sensor-source properties
' each take one two-bit field from a single integer that DeviceFileRead returns for "#015".
' PressureUnitGas picks one of those sources, loads the pressure unit, and falls back to a
' placeholder. TestZigBeeLatency runs a timed ENQ/ACK loop while it holds the WAKE busy flag, and
' the permission properties read through the User record stored in Device.
Imports System.IO
Partial Public Class CVDS3000
    Implements IGasMeter

    Public Sub Increment_AGA8_FileCount()
        AGA8_GROSS_FileCount += 1
    End Sub

    ''' <summary>
    ''' This is a class, so every holder of an instance shares it by reference. Site, Meter and User
    ''' are structures held by value inside it, so reading one out gives a copy.
    ''' </summary>
    Public Class VDSDeviceInfo
        Public Title As String
        Public SerialNo As String
        Public FirmwareVersion As String
        Public HardwareRevision As Integer
        Public SoftwareRevision As Integer
        Public Protocol As String
        Public FactoryDate As Date
        Public CurrentDate As Date
        Public ConnectTime As Date
        Public DeviceTimeOffset As Long
        Public Runtime As Integer
        Public PowerMode As VDSPowerModes
        Public FreeMemory As Integer
        Public BatteryDate As Date
        Public BatteryType As String
        Public Site As VDSSiteInfo
        Public Meter As VDSMeterInfo
        Public User As VDSUser
        Private ModemNumber As String
        Private ModemInitString As String
        Public HasModem As Boolean
        Public HasADC As Boolean
        Public ProfileIntervalMinutes As Integer
        Public AddressSlave As String
        Public SpecialConfigString As String
        Public AlarmStatus As String
        Public VoltsExtern As String
        Public VoltsBatt As String
    End Class

    ''' <summary>
    ''' -1 marks a power mode that could not be determined and is kept apart from the device codes 0
    ''' to 2.
    ''' </summary>
    Public Enum VDSPowerModes
        UNKNOWN_POWERMODE = -1
        EXTERNAL_SUPPLY = 0
        BATTERY_OK = 1
        BATTERY_LOW = 2
    End Enum

    Public Enum VDSApplications
        [ALL] = 0
        SYSTEM = 1
        ALARM = 2
        SAMPLER = 3
        PROFILER = 4
        MODEM = 5
        DISPLAY = 6
        ZIGBEE = 7
        CONSOL = 8
    End Enum

    Public Enum VDSUserTypes
        UNKNOWN = 0
        ANONYMOUS = 1
        USER1 = 2
        USER2 = 3
        ADMINISTRATOR = 4
    End Enum

    ''' <summary>
    ''' VDSUser is a structure, so a copy taken from Device.User can be changed without affecting
    ''' the record stored in Device.
    ''' </summary>
    Public Structure VDSUser
        Public CanRead As Boolean
        Public CanClearLog As Boolean
        Public CanClearAlarms As Boolean
        Public CanClearProfile As Boolean
        Public CanConfigAlarms As Boolean
        Public CanCalibrate As Boolean
        Public CanConfigDate As Boolean
        Public CanReloadApps As Boolean
        Public CanAccessFiles As Boolean
        Public IsUserAdmin As Boolean
        Public IsUserGuest As Boolean
        Public Username As String
        Public Password As String
        Public UserType As VDSUserTypes
    End Structure

    Public Structure VDSSiteInfo
        Public Client As String
        Public SiteName As String
        Public SiteCode As String
        Public InstallationDate As Date
        Public Street As String
        Public State As String
        Public City As String
        Public Country As String
        Public Latitude As String
        Public Longitude As String
        Public SiteInfoPopulated As Boolean
        Public SiteInfoIsFromDevice As Boolean
    End Structure

    Public Structure VDSMeterInfo
        Public MeterNumber As String
        Public MeterType As String
        Public InlineSerial As String
        Public PulsesPerRev As String
        Public IndexType As String
        Public Telemetry As String
    End Structure

    ''' <summary>
    ''' The values 0 to 3 fill a two-bit field exactly, so every value the Profiler*SensorSource
    ''' properties extract maps to a member.
    ''' </summary>
    Public Enum VDSSensorSourceTypes
        SAMPLED = 0
        FIXED_NOT_SAMPLED = 1
        FIXED_IF_CANNOT_SAMPLE = 2
        UNKNOWN = 3
    End Enum

    Public Enum VDSCalibTypes
        GAS_PRESSURE = 0
        GAS_TEMPERATURE = 1
        AUX_PRESSURE = 2
        CASE_TEMPERATURE = 3
    End Enum

    Public Enum ReturnCodeGroupCodes
        deviceFile = 0
        download = 1
        send = 2
        openComm = 3
        connect = 4
        receivePacket = 5
    End Enum

    Public Structure VDSLiveReadings
        Public Corrected As Double
        Public CorrectedRemainder As Double
        Public Uncorrected As Double
        Public UncorrectedRemainder As Double
        Public Pressure As Double
        Public Temperature As Double
        Public CaseTemperature As Double
        Public AuxPressure As Double
        ''' <summary>
        ''' CF and FPV are nullable, so a reading can report them as absent rather than as a zero
        ''' that looks real.
        ''' </summary>
        Public CF As System.Nullable(Of Double)
        'Compressibility Factor (Z)
        Public FPV As System.Nullable(Of Double)
        'Flowing Pressure Volume (FPV)
        Public fP As Double ' Real Gas Pressure Factor
        Public fT As Double ' Real Gas Temperature Factor
    End Structure

    Public Structure VDSProfileData
        Public TimeStr As String
        Public Time As Date
        Public GasTemp As Double
        Public CaseTemp As Double
        Public GasPressure As Double
        Public AuxPressure As Double
        Public Uncorrect As Double
        Public Corrected As Double
        Public Aux1 As Double
        Public Aux2 As Double
        Public Aux3 As Double
        Public Aux4 As Double
    End Structure
    ''' <summary>
    ''' In a new instance Items is Nothing until an array is assigned, so callers must check it
    ''' before indexing or reading its length.
    ''' </summary>
    Public Structure VDSProfiles
        Public Items() As VDSProfileData
        Public UploadDate As Date
    End Structure

    Public Structure VDSEventData
        Public TimeStr As String 'could be "time-" before updating event log
        Public Time As Date
        Public Source As String
        Public EventType As String
        Public Parameter As String
    End Structure
    Public Structure VDSEvents
        Public Items() As VDSEventData
        Public UploadDate As Date
    End Structure

    ''' <summary>
    ''' Each flag is a distinct power of two, so flags combine with Or into one byte. For example,
    ''' AutoResetOn Or EventLoggingOn gives 9, and all eight flags together give 255.
    ''' </summary>
    Public Enum AlarmTypes
        'these numbers match the config files
        'they are set in bytes of the configuration code, mainly byte 4.
        'to convert them, you can't change them unless changing other code.
        NotSet = 0
        AutoResetOn = 1
        SmsWarningOn = 2
        EmailWarningOn = 4
        EventLoggingOn = 8
        SendToRelay1On = 16
        SendToRelay2On = 32
        SendToRelay3On = 64
        SendToRelay4On = 128
    End Enum

    Public Structure VDSAlarmData
        Public TriggerValue As String
        Public Status As String
        Public ConfigCode As Integer 'file contents
        Public IndexNo As Integer ' readable file No
        Public bitmask As Integer
        Public helpertext As String
        Public Title As String
        Public Unit As String
        Public ConfigFileNo As Integer
        Public TriggerValueFileNo As Integer
        Public UpperLimit As Integer
        Public LowerLimit As Integer
    End Structure

    ''' <summary>
    ''' Each alarm is a VDSAlarmData structure, so assigning one out of this record copies it, and
    ''' changes to the copy are not written back.
    ''' </summary>
    Public Structure VDSAlarms
        Public DigitalIn1 As VDSAlarmData
        Public DigitalIn2 As VDSAlarmData
        Public DigitalIn3 As VDSAlarmData
        Public DigitalIn4 As VDSAlarmData

        Public GasTempHigh As VDSAlarmData
        Public GasTempLow As VDSAlarmData
        Public GasPressureHigh As VDSAlarmData
        Public GasPressureLow As VDSAlarmData
        Public CaseTempHigh As VDSAlarmData
        Public CaseTempLow As VDSAlarmData
        Public AuxPressureHigh As VDSAlarmData
        Public AuxPressureLow As VDSAlarmData
        Public MaxHourlyQty As VDSAlarmData
        Public MaxDailyQty As VDSAlarmData
        Public BatteryTimeOver As VDSAlarmData
        Public BatteryLow As VDSAlarmData
        Public PowerModeChanged As VDSAlarmData
        Public LowFreeSpace As VDSAlarmData
        Public UploadDate As Date
        Public IsUploaded As Boolean
    End Structure

#Region "sensor sources"

    ''' <summary>
    ''' Reads configuration file "#015" and treats only a DeviceFileRead result of exactly 1 as
    ''' success. Val turns non-numeric text into 0. On failure, -1 is returned, which has all bits
    ''' set, so every two-bit source field derived from it becomes 3, which is UNKNOWN.
    ''' </summary>
    Public ReadOnly Property ProfilerSensorReadingSources As Integer
        Get
            Dim readValue As String = ""
            If DeviceFileRead(readValue, "#015") = 1 Then
                Return CInt(Val(readValue))
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' IsAux chooses between the aux and the gas pressure sensor source. Each of those getters
    ''' reads "#015" from the device again.
    ''' </summary>
    Public ReadOnly Property PressureUnitGas(Optional IsAux As Boolean = False) As String
        Get
            Dim source As VDSSensorSourceTypes
            If IsAux Then
                source = ProfilerAuxPressureSensorSource
            Else
                source = ProfilerGasPressureSensorSource
            End If
            ' Runs before PressureUnit is read, so the unit returned comes from this load.
            LoadPressureUnit()
            Dim unit As String = PressureUnit
            If FirmwareRequiresPressureUnitsCheck(Device.FirmwareVersion) Then
                If Not (source = VDSSensorSourceTypes.UNKNOWN) Then
                End If
            End If
            ' A blank unit is replaced by "kPa?", so callers get marked text instead of an empty
            ' string.
            If unit.Length = 0 Then unit = "kPa?"
            Return unit
        End Get
    End Property

    Public ReadOnly Property ProfilerGasPressureSensorSource As VDSSensorSourceTypes
        Get
            ' Bits 0 and 1 hold the gas pressure source. For a sources value of 54 (binary
            ' 110110), this gives 2, FIXED_IF_CANNOT_SAMPLE. Each call reads the device file
            ' again.
            Return CType(ProfilerSensorReadingSources And 3, VDSSensorSourceTypes)
        End Get
    End Property

    Public ReadOnly Property ProfilerGasTemperatureSensorSource As VDSSensorSourceTypes
        Get
            ' Bits 2 and 3 hold the gas temperature source. For 54, shifting right by 2 gives 13,
            ' and 13 And 3 gives 1, FIXED_NOT_SAMPLED.
            Return CType((ProfilerSensorReadingSources >> 2) And 3, VDSSensorSourceTypes)
        End Get
    End Property

    Public ReadOnly Property ProfilerAuxPressureSensorSource As VDSSensorSourceTypes
        Get
            ' Bits 4 and 5 hold the aux pressure source. For 54, shifting right by 4 gives 3,
            ' UNKNOWN.
            Return CType((ProfilerSensorReadingSources >> 4) And 3, VDSSensorSourceTypes)
        End Get
    End Property

    Public ReadOnly Property ProfilerCaseTemperatureSensorSource As VDSSensorSourceTypes
        Get
            ' Bits 6 and 7 hold the case temperature source. For 54, shifting right by 6 gives 0,
            ' SAMPLED.
            Return CType((ProfilerSensorReadingSources >> 6) And 3, VDSSensorSourceTypes)
        End Get
    End Property

    ''' <summary>
    ''' Reads file "#023" and accepts any positive DeviceFileRead result as success, which is looser
    ''' than the exact 1 that ProfilerSensorReadingSources requires. On failure it returns the
    ''' numeric value of VALUE_NOT_AVAILABLE, parsed by Val.
    ''' </summary>
    Public ReadOnly Property BasePressure As Double
        Get
            Dim result As Integer
            Dim valueText As String = ""
            result = DeviceFileRead(valueText, "#023")
            If result > 0 Then
                Return Val(valueText)
            Else
                Return Val(VALUE_NOT_AVAILABLE)
            End If
        End Get
    End Property

#End Region

#Region "system time profiling "

    ''' <summary>
    ''' Replaces globalProfiler with a fresh profiler and zeroes the shared PROFID counters, so the
    ''' final report holds only what happened during this test.
    ''' </summary>
    Public Sub TestZigBeeLatency()
        ' Identify ack latency on mod within usb
        Dim LatencyProfiler As New CProfiler
        Dim Send_Start As Integer, Send_ENQ As Integer, Get_ACK As Integer
        Dim watch As New Stopwatch
        Dim rtn As String
        ' Set up profiling for this test
        globalProfiler = New CProfiler("TestZigBeeLatency", 1000)
        PROFID_WAIT_OTHER_THREADS = 0
        PROFID_SEND_OVERALL_START = 0
        PROFID_SEND_OVERALL_END = 0
        PROFID_SEND = 0
        PROFID_SEND_END = 0
        PROFID_ZIGBEE_START_1 = 0
        PROFID_ZIGBEE_SEND_1 = 0
        PROFID_ZIGBEE_RESPONSE_1 = 0
        PROFID_ZIGBEE_START_2 = 0
        PROFID_ZIGBEE_SEND_2 = 0
        PROFID_ZIGBEE_RESPONSE_2 = 0
        PROFID_ZIGBEE_START_3 = 0
        PROFID_ZIGBEE_SEND_3 = 0
        PROFID_ZIGBEE_RESPONSE_3 = 0

        LatencyProfiler.Initialise("Ack latency test", 1000)
        ' Waits for other activity to finish before the WAKE flag is set. The flag is cleared
        ' after all cycles have run, or when a cycle fails.
        WaitUntilNotBusy(30.0F)
        ' The flag is taken only after WaitUntilNotBusy returns, so the ENQ/ACK traffic below does
        ' not overlap other users of the busy flags.
        SetFlagState(FlagsIsBusy, "WAKE", True, False)
        Try
        ' Runs 21 cycles (0 To 20). Each cycle sends one ENQ and waits for an ACK, and each is
        ' marked as its own profiler cycle.
        For i As Integer = 0 To 20
            LatencyProfiler.MarkStartCycle()
            LatencyProfiler.MarkTime(Send_Start, "", -1)
            Me.objCommStream.Send("" & Chr(CHAR_ENQ))
            Debug.Print("++++ End of send")
            LatencyProfiler.MarkTime(Send_ENQ, "Send ENQ", -1)
            ' The stopwatch is reset before each Receive, so the printed time covers only that
            ' cycle's wait for ACK.
            watch.Reset()
            watch.Start()
            rtn = Me.objCommStream.Receive(True, "" & Chr(CHAR_ACK), 1.0F, 0.0F, False)
            Debug.Print(String.Format(">>>> Receive time ACK: {0} ms", watch.ElapsedMilliseconds))
            Debug.Print("++++ End of Receive")
            LatencyProfiler.MarkTime(Get_ACK, "Get ACK", -1)
            ' A missing ACK leaves rtn empty, and the loop simply continues, so one silent cycle
            ' does not end the test.
            If rtn.Length > 0 Then
                Debug.Print("++++ Got response")
            Else
                Debug.Print("Didn't get response")
            End If
            LatencyProfiler.MarkEndCycle()
        Next
        Finally
        SetFlagState(FlagsIsBusy, "WAKE", False, False)
        End Try
        ' Both reports are printed after the flag is released, so printing them does not hold up
        ' other device traffic.
        Debug.Print(LatencyProfiler.ReturnReport(1000.0, "0"))
        Debug.Print(globalProfiler.ReturnReport(1000.0, "0"))

    End Sub

#End Region

#Region "VDS properties"

    ''' <summary>
    ''' The result comes from the User record currently stored in Device, so it changes only when
    ''' that record is replaced.
    ''' </summary>
    Public ReadOnly Property CanCalibrate As Boolean Implements IGasMeter.CanCalibrate
        Get
            Return Device.User.CanCalibrate
        End Get
    End Property

    Public ReadOnly Property CanAccessFiles As Boolean
        Get
            Return Device.User.CanAccessFiles
        End Get
    End Property


    ''' <summary>
    ''' Always True for this class.
    ''' </summary>
    Public ReadOnly Property is3000 As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Hardware revision 4 and later return True, so a device at revision 3 returns False.
    ''' </summary>
    Public ReadOnly Property CanCalWithOnePowerModeOnly As Boolean
        Get
            Return Device.HardwareRevision >= 4
        End Get
    End Property


#End Region


End Class
