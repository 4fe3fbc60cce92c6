' Manages a session with a gas-meter device over RS232, ZigBee, modem or network through a
' CComStream; this part of the partial class covers setup, detection, activation and teardown. The
' constructor resets state through Cleanup, loads cache statistics, then either builds its own
' stream or adopts a shared one and raises the minimum timeout for the channel. Detect sends ESC
' until the device prompt appears and then reads the serial number with the "si" command.
' ActivateConnection starts the refresh thread once per instance. Close reloads any flagged device
' applications, ends the session with "SC", stops the thread and releases the stream.
Imports System.Threading
Imports System.Text.RegularExpressions
Imports VB = Microsoft.VisualBasic
Imports System.IO


Partial Public Class CVDS3000
    Implements IGasMeter
    Private Const CRC16_STANDARD_POLYNOMIAL As UShort = &H8005US
    Private Const CRC16_CHECKSUM_INITIALVALUE As UShort = &H0US
    Private Const STR_SESSION_END As String = "[session end]"
    Private Const STR_CONNECT_FIRST As String = "FAIL: connect first!"
    Private Const STR_DEVICETAG As String = "[VDS3000"
    Private Const STR_ACCESS_DENIED As String = "FAIL: access denied!"
    Private Const STR_FILE_NOT_EXIST As String = "FAIL: file does not exist."
    Private Const STR_FILE_ALREADY_EXISTS As String = "FAIL: file already exists!"
    Private Const STR_XMODEM_ENDED As String = "xmodem transmission ended."
    Private Const STR_XMODEM_CANCELLED As String = "xmodem transmission cancelled."
    Private Const STR_BATCH_START As String = "SUCCESS: ***** started batch execution."
    Private Const STR_BATCH_END_SUCCESS As String = "SUCCESS: ***** ended batch execution."
    Private Const STR_BATCH_END_FAIL As String = "FAIL: ***** ended batch execution."
    Private Const STR_BATCH_FILE_NOT_EXIST As String = "FAIL: batch file does not exist."
    Private Const STR_BATCH_LOCKED As String = "FAIL: batch system locked."
    Private Const STR_BATCH_NOT_ALLOWED As String = "FAIL: not allowed."
    Private Const BIT_MASK_SUBTRACT_CRC_LSB As Integer = 3
    Private Const BIT_MASK_SUBTRACT_CRC_MSB As Integer = 5
    Private Const INDEX_CRC_LSB As Integer = 0
    Private Const INDEX_CRC_MSB As Integer = 1
    Private Const INDEX_CRC_ZERO_BYTE_BITS As Integer = 2

    Public Const INPUT_SEPARATOR As String = vbCrLf
    Public Const OUTPUT_SEPARATOR As String = vbCr
    Public Const VALUE_NOT_AVAILABLE As String = "-9999"

    Private Const STR_ADMINISTRATOR As String = "ADMINISTRATOR"
    Private Const STR_USER1 As String = "USER1"
    Private Const STR_USER2 As String = "USER2"

    Public Const VDS_FILE_SITEDATA As String = "sitedata"
    Public Const VDS_FILE_FACTORYDATE As String = "factorydate"

    Private Const FN_BATCH_FILENAME As String = "BFN"
    Private Const FN_NUMBER_OF_LINES As String = "NOL"
    Private Const FN_NUMBER_OF_BYTES As String = "NOB"
    Private Const FLAG_SUPPRESS_COMMAND_CACHING As String = "SCCVP" ' controls if a command is cached/eliminated when is already in the saved configuration file

    Private Const VDS_CMD_FILE_COMMIT As String = "fc"
    Private Const VDS_CMD_FILE_GET_CRC As String = "fr"
    Private Const VDS_CMD_FILE_GET_SIZE As String = "fs"
    Private Const VDS_CMD_FILE_TRUNCATE As String = "fu"
    Private Const VDS_CMD_XMODEM_APPEND As String = "xa"
    Private Const VDS_CMD_XMODEM_UPLOAD As String = "xt"
    Private Const VDS_CMD_GET_VOLUMES As String = "iv"

    Private Const DEFAULT_BAUD_RATE As Integer = 38400
    Private Const VER_MAX_PROFILE_CRC_EOT As Integer = 253 ' hex 0xfd
    Private Const VER_MAX_PROFILE_CRC_EOL As Integer = 254 ' hex 0xfe

    Public WithEvents CommandScheduler As New CCommandScheduler(False, False)
    Private WithEvents LocalTaskScheduler As CTaskScheduler ' tasks executed by the scheduler itself
    Private Const TIMEOUT_STATUS_UPDATE As Single = 3.0!
    Private boolSuppressFileCommit As Boolean = False ' allows to send commands but prevent to save them (enable caching again)
    Private boolRequestFileCommit As Boolean = False
    Private Const FLAG_SUPPRESS_REFRESHES_EXTERNAL As String = "ESR" ' set intentionally from outside this class (external) only
    Private boolRequestCancelXModemTransfer As Boolean = False
    Private boolMaintainOpenConnection As Boolean = False
    Private boolAuthenticationRequired As Boolean = False
    Private cooldownSendSeconds As Double = 0
    Private boolPermissionsChanged As Boolean = False

    Private Const BREAK_CONNECTION As Integer = 1 ' supports data loss due to connection breaks
    Private Const BREAK_CONNECTION_SUPPRESS_MSG As Integer = 2 ' no messages support
    Private intSimulateBreakConnection As Integer = 0 'BREAK_CONNECTION or BREAK_CONNECTION_SUPPRESS_MSG

    Private thUploader As Thread = Nothing
    Public ProgressXModem As Integer
    Private FreezeTimeMinutes As Integer
    Private FreezeTimeMoment As Date = Date.MaxValue
    Private SupportsFreezeTimer As Boolean? = Nothing
    Private LocalDataStreamingEnabled As Boolean? = Nothing
    Private StatusTextProviders As StructStatusTextProviderData() = {} ' contains the slim status updates

    Private Const AlarmTypes_NotSet As Integer = &H0
    Private Const AlarmTypes_AutoResetOn As Integer = &H1
    Private Const AlarmTypes_SmsWarningOn As Integer = &H2
    Private Const AlarmTypes_EmailWarningOn As Integer = &H4
    Private Const AlarmTypes_EventLoggingOn As Integer = &H8
    Private Const AlarmTypes_SendToRelay1On As Integer = &H10
    Private Const AlarmTypes_SendToRelay2On As Integer = &H20
    Private Const AlarmTypes_SendToRelay3On As Integer = &H40
    Private Const AlarmTypes_SendToRelay4On As Integer = &H80

    Private thRefresh As Thread
    Public WithEvents objCommStream As CComStream
    Public ActiveChannel As CComStream.Channels
    Private RS232_Portname As String
    Private Zigbee_Portname As String
    Public SessionUnlocked As Boolean = False
    Private VersionNo As Single = 0.0!
    Public boolIsEnabled As Boolean
    Private boolIsConnected As Boolean
    Private Disconnecting As Boolean = False
    Private FlagsIsBusy As String
    Public IsCancelled As Boolean = False
    Private SessionCounter As Integer
    Public TimeoutConnectivity As Single = 120
    Public DoReloadAlarms, DoReloadSystem, DoReloadSampler, DoReloadProfiler, DoReloadModem, DoReloadDisplay, DoReloadZigbee As Boolean
    Private AuthUsername As String
    Private AuthPassword As String
    Private SubmitPassword As Boolean = False
    Public Device As VDSDeviceInfo
    Public Events As VDSEvents
    Public Alarms As VDSAlarms
    Public Profiles As VDSProfiles
    Private strErrorMsg As String = ""
    Private strErrorCode As String = ""
    Public PressureUnit As String = "kPaA"
    Public TemperatureUnit As String = "°C"
    Public VolumeUnit As String = "m³"
    Public dtConnectTime As Date = New Date(1999, 1, 1, 0, 0, 0)
    Private disconnectTime As Date
    Private StatusCommand As String = ""
    Private StatusDownload As String = ""
    Private intProgressOn As Integer = 0
    Private WithEvents EventProfileDataDownloader As CComStream
    Private NumberOfDownloadedLines As Integer = 0
    Private ExpectedNumberOfDownloadLines As Integer = 0
    Private boolDownloadCancelRequested As Boolean = False
    Private boolSupportBatchExecution As Boolean = False
    Private boolSupportBatchUpdate As Boolean = False
    Const TOTAL_AGA8_GROSS_FILES As Integer = 1
    Private AGA8_GROSS_FileCount As Integer = 0
    Private strLastDownloadDateText As String = ""
    Private boolRequestResetModemOnDisconnect As Boolean = False

    ''' <summary>
    ''' The success and fail end-of-batch messages are passed as one argument joined by "|", next to
    ''' the start marker and the not-allowed message.
    ''' </summary>
    Private CommandResponseCache As New CCommandResponseCache(STR_BATCH_START, STR_BATCH_END_SUCCESS & "|" & STR_BATCH_END_FAIL, STR_BATCH_NOT_ALLOWED)

    Private strLastUsedCachedCommand As String = ""
    Private FlagsSuppressCommandCaching As String = "" ' allows to set flags which suppress caching for the operation of a specific command (e.g. fr - get file crc)
    Private FlagsSuppressRefreshes As String = "" ' allows to set flags which suppress refresh actions for specific commands
    Private Const FILE_CACHE_STATS As String = "CacheStats.dat"
    Private PathCacheStats As String = AppFileInfo.DirectoryName & "\" & FILE_CACHE_STATS
    Private CacheStatRecords As CTextRecord

    ''' <summary>
    ''' Each entry is a batch outcome line followed by CRLF and the "&gt;" prompt, so a batch reply
    ''' counts as finished only once the prompt after its outcome line has arrived.
    ''' </summary>
    Private BatchResponseTerminatorStrings As String() =
        {
            STR_BATCH_END_SUCCESS & vbCrLf & ">",
            STR_BATCH_END_FAIL & vbCrLf & ">",
            STR_BATCH_FILE_NOT_EXIST & vbCrLf & ">",
            STR_ACCESS_DENIED & vbCrLf & ">",
            STR_BATCH_LOCKED & vbCrLf & ">"
        }

    Private boolAuthenticating As Boolean = False ' indicates if the authentication task is running

    Private IsCalibrating As Boolean
    Private CalibrationMode As VDSCalibTypes
    Private CalibPoinNo As Integer

    Sub New(ByVal RS232_ComPort As String, _
            ByVal ZigBee_ComPort As String, _
            ByVal ZigBee_SerialNo As String, _
            ByVal ModemPortName As String, _
            ByVal ModemDialNo As String, _
            ByVal ModemATConfigString As String, _
            ByVal Channel As CComStream.Channels, _
            ByVal LoginPassword As String, _
            ByVal zigCh As Integer, _
            Optional ByVal CommStreamShared As CComStream = Nothing, _
            Optional ByVal NetworkHost As String = "", _
            Optional ByVal NetworkPort As String = "")

        ' Cleanup runs before anything else. At this point no stream exists and ClearMemory has
        ' cleared the reload and connection flags, so the Close inside Cleanup sends nothing to
        ' the device.
        Me.Cleanup()
        dtConnectTime = Now
        ' The password to connect with (saved with the device, or -pwd) logs in once the device is identified
        If LoginPassword <> "" Then Me.Password = LoginPassword Else Me.AuthPassword = ""
        ' Cache statistics are loaded before the channel check, so even an instance built with an
        ' UNKNOWN channel has them.
        Me.CacheStatRecords = CTextRecord.LoadFile(Me.PathCacheStats, True, True, False, 0.0!, "")
        ' With an UNKNOWN channel the constructor returns early, leaving objCommStream and
        ' LocalTaskScheduler as Nothing.
        If Channel = CComStream.Channels.UNKNOWN Then Exit Sub

        If CommStreamShared Is Nothing Then
            objCommStream = New CComStream(RS232_ComPort, ZigBee_ComPort, ZigBee_SerialNo, ModemPortName, ModemDialNo, ModemATConfigString, zigCh, NetworkHost, NetworkPort)
        Else

            objCommStream = CommStreamShared
            ' A stream passed in from outside is marked as kept open, so Close drops this
            ' instance's reference without closing the stream for its other users.
            boolMaintainOpenConnection = True
        End If
        ActiveChannel = Channel

        ' Channels not listed in the Select below keep this 5-second floor.
        Dim minimumTimeoutNext As Single = 5
        Select Case Me.ActiveChannel
            Case CComStream.Channels.MODEM
                minimumTimeoutNext = 10
            Case CComStream.Channels.NETWORK
                minimumTimeoutNext = 30
                ' The network channel also sets a 2-second send cooldown in addition to its longer
                ' timeout.
                cooldownSendSeconds = 2
            Case CComStream.Channels.RS232
                minimumTimeoutNext = 4
            Case CComStream.Channels.ZIGBEE
                minimumTimeoutNext = 1.2!
        End Select

        ' MinimumTimeout can only go up here. For example, if it is already 8, a ZIGBEE channel
        ' (1.2) leaves it at 8, while a NETWORK channel raises it to 30.
        If MinimumTimeout < minimumTimeoutNext Then
            MinimumTimeout = minimumTimeoutNext
        End If

        LocalTaskScheduler = New CTaskScheduler

    End Sub

    ''' <summary>
    ''' Resets all session state to a disconnected, anonymous user with no ADC or modem, and clears
    ''' every application reload flag.
    ''' </summary>
    Private Sub ClearMemory()
        boolIsConnected = False
        boolIsEnabled = False
        FlagsIsBusy = ""
        Device = Nothing
        Events = Nothing
        Alarms = Nothing
        Profiles = Nothing
        AuthUsername = ""
        AuthPassword = ""
        DoReloadAlarms = False
        DoReloadSystem = False
        DoReloadSampler = False
        DoReloadProfiler = False
        DoReloadModem = False
        DoReloadDisplay = False
        DoReloadZigbee = False

        ' Device was set to Nothing a few lines above, so this test always passes and a fresh
        ' VDSDeviceInfo is created. Close relies on this, because it reads Device.User.
        If Device Is Nothing Then
            Device = New VDSDeviceInfo
        End If
        With Device.User
            .UserType = VDSUserTypes.UNKNOWN
            .Username = ""
            .Password = ""
        End With
        Device.HasADC = False
        Device.HasModem = False

    End Sub

    ''' <summary>
    ''' ClearMemory must run before Close, or Close would read Device.User on a Nothing Device and
    ''' could act on stale reload or connection flags.
    ''' </summary>
    Private Sub Cleanup()
        strErrorMsg = ""
        strErrorCode = ""
        ActiveChannel = CComStream.Channels.UNKNOWN
        Me.ClearMemory()
        Me.Close()
        SuppressNotRespondingDialog = False
    End Sub

    ''' <summary>
    ''' Timeout is ByRef, so any raise made by EnforceMinimumTimeout is visible to the caller. The
    ''' method returns True only once a reply ends with a backslash followed by CRLF and "&gt;".
    ''' </summary>
    Public Function Detect(ByRef Timeout As Single) As Boolean

        Dim strReply As String
        Dim boolTerminatorRecognized As Boolean = False
        Dim startTimeReceive As Long = 0

        EnforceMinimumTimeout(Timeout)

        ' The loop also stops early if the stream disappears or an abort is requested.
        Do While Not CommStream Is Nothing And Not boolTerminatorRecognized

            ' ESC is resent on every pass, and each receive waits for the CRLF ">" prompt with a
            ' limit of 5.
            objCommStream.Send("" & Chr(CHAR_ESC))
            strReply = objCommStream.Receive(True, vbCrLf & ">", 5, 0, False)
            If CheckAbortConnectionRequested(Nothing) Then
                Exit Do
            End If

            ' A reply that ends in the prompt without the preceding backslash does not count as
            ' detection, and the loop keeps trying.
            If (strReply <> "") Then boolTerminatorRecognized = strReply.EndsWith("\" & vbCrLf & ">")
            If Not boolTerminatorRecognized Then
                ' A Timeout of zero or less allows exactly one ESC attempt. Otherwise attempts
                ' repeat, 100 ms apart, until TimeoutExpired reports the limit has been reached.
                If (Timeout <= 0 OrElse TimeoutExpired(startTimeReceive, Timeout, 0)) Then Exit Do
                Thread.Sleep(100)
            End If

        Loop

        If boolTerminatorRecognized Then
            ' Once the prompt is seen, the "si" reply is read and parsed for the serial number.
            strReply = Me.SendCommand("si", False, False, True, False, False, False, vbCr, "", 0, False)
            ' Matches text such as "[VDS3000 v2.15]; SN=AB123; P=2". The protocol part is
            ' optional, and only the serialnumber group is used below.
            Dim RXRegex As New Regex("\[(?<title>[^\s]+)\s+" & "v" & "(?<version>\d+\.\d+)\];\s*" & "SN=(?<serialnumber>\w*\d+)(;\s*P=(?<protocol>\d+))?")
            Dim RXMatchCollection = RXRegex.Match(strReply)
            If RXMatchCollection.Success Then
                ' If the reply does not match, SerialNo keeps its previous value, but Detect still
                ' returns True because the prompt was recognised.
                Me.Device.SerialNo = RXMatchCollection.Groups("serialnumber").Value
            End If
        End If


        Return boolTerminatorRecognized

    End Function

    ''' <summary>
    ''' Returns 1 after starting the refresh thread, or -1 on failure. Once is a Static local, so it
    ''' is kept per instance: any second call returns -1, even if the first call failed.
    ''' </summary>
    Public Function ActivateConnection() As Integer

        Static once As Boolean = False

        If Not once Then

            once = True

            boolIsEnabled = True
            boolIsConnected = False

            Try
                thRefresh = CreateThread(AddressOf RefreshLoop)
            Catch ex As Exception
                ' On failure the instance is disabled and the channel set to UNKNOWN, so the
                ' refresh machinery is not used.
                boolIsEnabled = False
                ActiveChannel = CComStream.Channels.UNKNOWN
                Return -1
            End Try

            Try
                thRefresh.Start()
            Catch ex As Exception

                If Not thRefresh Is Nothing Then
                    Try
                        ' If Start fails, the thread is aborted as a precaution, and any error
                        ' from Abort is ignored.
                        thRefresh.Abort()
                    Catch ex2 As Exception
                        ' nothing
                    End Try
                End If

                boolIsEnabled = False
                ActiveChannel = CComStream.Channels.UNKNOWN
                Return -1

            End Try

            ' The method waits one second after the thread starts before reporting success.
            Thread.Sleep(1000)

            Return 1

        End If

        Return -1

    End Function

    Public Sub Close()

        FlagsSuppressRefreshes = "" ' enable all refreshes (required to reload)

        ' during manual operation applications are not always closed -> allow to get freshly-saved values since we reopened the application
        If Device.User.UserType = VDSUserTypes.ADMINISTRATOR _
        And ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual _
        And DidMoreThanJustDownloadProfileData Then
            DoReloadSampler = True
        End If

        ' Each flagged application is reloaded in a fixed order: ALARM, PROFILER, DISPLAY,
        ' SAMPLER, then MODEM, ZIGBEE and SYSTEM. The last three pass True as the second argument.
        If DoReloadAlarms Then ReloadApplication(VDSApplications.ALARM, False)
        If DoReloadProfiler Then ReloadApplication(VDSApplications.PROFILER, False)
        If DoReloadDisplay Then ReloadApplication(VDSApplications.DISPLAY, False)
        If DoReloadSampler Then ReloadApplication(VDSApplications.SAMPLER, False)
        If DoReloadModem Then ReloadApplication(VDSApplications.MODEM, True)
        If DoReloadZigbee Then ReloadApplication(VDSApplications.ZIGBEE, True)
        If DoReloadSystem Then ReloadApplication(VDSApplications.SYSTEM, True)
        ' The end-of-session step happens only when the instance is both connected and enabled.
        ' The Close called from Cleanup skips it, because ClearMemory has set both flags to False.
        If boolIsConnected And boolIsEnabled Then
            If Not objCommStream Is Nothing Then
                ' Waits up to 3 for pending work to finish. Disconnecting stays True until the
                ' session end has been sent.
                WaitUntilNotBusy(3)
                Disconnecting = True

                If Not CheckAbortConnectionRequested(Nothing) Then

                    ' A pending modem-reset request replaces the plain "SC" session-end command
                    ' with a modem reload. In that case the SC busy flag is never set, but it is
                    ' cleared below either way.
                    If boolRequestResetModemOnDisconnect Then
                        ReloadApplication(VDSApplications.MODEM, False)
                    Else
                        SetFlagState(FlagsIsBusy, "SC", True, False)
                        objCommStream.Send("SC" & vbCr)
                    End If


                End If

                Disconnecting = False
                ' The SC busy flag is cleared even when an abort request skipped sending "SC", so
                ' FlagsIsBusy does not stay marked.
                SetFlagState(FlagsIsBusy, "SC", False, False)
            End If
        End If

        disconnectTime = Now

        Dim Duration As Long

        ' Duration is computed only when dtConnectTime is after the year 2000. This excludes the
        ' 1999 default that dtConnectTime has before the constructor sets it, and any conversion
        ' error is ignored.
        If dtConnectTime.Year > 2000 Then
            Try

                Duration = CLng((disconnectTime.Ticks - dtConnectTime.Ticks) / TimeSpan.TicksPerSecond)

            Catch ex As Exception

            End Try
        End If

        ' The instance is marked disconnected before the refresh thread is aborted.
        boolIsConnected = False
        If Not thRefresh Is Nothing Then
            Try
                ' thRefresh is set to Nothing only if Abort does not throw. Any exception is
                ' swallowed, so a failed abort leaves the old reference in place.
                thRefresh.Abort()
                thRefresh = Nothing
            Catch

            End Try
        End If

        If Not objCommStream Is Nothing Then
            ' A stream that was passed in shared is left open. The reference is dropped below in
            ' both cases, so a later Close does not touch it again.
            If Not boolMaintainOpenConnection Then
                objCommStream.Close()
            End If
        End If

        objCommStream = Nothing

    End Sub

End Class
