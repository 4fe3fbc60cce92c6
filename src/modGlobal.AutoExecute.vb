' Runs the program unattended, either from a command line or under a scheduler.
' AutoExecuteOperation is one dispatcher that is called with an operation code at each stage:
' parsing arguments or a connect record, starting the connection, queuing and starting downloads,
' reporting each download's outcome, and exiting. Connection parameters and day counts are kept in
' Static locals between calls, so a parse case must run before CONNECTION_START, and the day
' counts it stores drive DOWNLOAD_SCHEDULE_START. Downloads are queued through
' ScheduleAutomaticOperation, and their outcomes come back into the dispatcher. When the schedule
' is empty after an outcome, APPLICATION_EXIT is queued. Two helpers work out a device type from a
' serial-number prefix and count calendar days since the last download.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Collections.Generic
Imports System.Threading

Partial Module modGlobal

    '----------------------------------------------------------------------------------------------------------------------------------------------
    'Public Declarations
    '----------------------------------------------------------------------------------------------------------------------------------------------

    '----------------------------------------------------------------------------------------------------------------------------------------------
    'Constants
    '----------------------------------------------------------------------------------------------------------------------------------------------
    Public Const DESC_PROFILE As String = "profile data"
    ''' <summary>
    ''' Each download case stores one of these descriptions in CommandExposedData, so the outcome
    ''' messages that follow say which download was running.
    ''' </summary>
    Public Const DESC_EVENT As String = "event log data"

    ''' <summary>
    ''' Keys passed to CTextRecord.Value to read the connect record, the device file and the config
    ''' file. The same key is used in every source that holds the value.
    ''' </summary>
    Public Const FN_SERIAL_NUMBER = "SN|SERIALNUM"
    Public Const FN_MODEM_NUMBER = "MODEMNUM"
    Public Const FN_MODEM_INIT_STRING = "MODEMINIT"
    Public Const FN_ADDR_SLAVE = "ADDRSLV"
    Public Const FN_DEV_TYPE = "DEVTYPE|TYPE"
    Public Const FN_COM_PORT_SERIAL = "COMSER"
    Public Const FN_COM_PORT_MODEM = "COMMOD"
    Public Const FN_PASSWORD = "PWD"
    Public Const FN_NET_HOST = "NETHOST"
    Public Const FN_NET_PORT = "NETPORT"
    Public Const FN_DATE_EVENT = "DATEEVENT"
    Public Const FN_DATE_PROFILE = "DATEPROFILE"
    Public Const FN_DAYS_EVENT = "DAYSE"
    Public Const FN_DAYS_PROFILE = "DAYSP"
    ''' <summary>
    ''' CONNECTION_START compares its Text argument with these values to pick command-line or
    ''' scheduler mode. Any other Text leaves the current mode unchanged.
    ''' </summary>
    Public Const STR_MODE_AUTO_COMMAND = "MODE_AUTO_CMD"
    Public Const STR_MODE_AUTO_SCHEDULER = "MODE_AUTO_SCHEDULER"


    '----------------------------------------------------------------------------------------------------------------------------------------------
    'Public Variables
    '----------------------------------------------------------------------------------------------------------------------------------------------

    Public SettingsTextRecords As CTextRecord
    ''' <summary>
    ''' Handed to ExtractCommandLineArgs by PARSE_COMMAND_LINE. SettingsTextRecords above is read in
    ''' CONNECTION_START for the DEVTYPEFROMSER flag.
    ''' </summary>
    Public CommandLineText As String
    '----------------------------------------------------------------------------------------------------------------------------------------------
    'Functions
    '----------------------------------------------------------------------------------------------------------------------------------------------
    Public Function AutoExecuteOperation(Operation As AutoOperationConstants,
                                         Optional Text As String = "",
                                         Optional ByRef ErrorMessage As String = "") As Boolean

        ' Static locals keep their values from one call to the next. This is how values parsed in
        ' one call reach CONNECTION_START and the download cases later. Nothing here resets them,
        ' so a value from an earlier parse stays until a later case overwrites it.
        Static CommandConnectionTimeOutSec As Integer = 0
        ' Set only by the two DOWNLOAD_START cases. It is read by the outcome and failure
        ' messages, so before any download starts it adds nothing to a message.
        Static CommandExposedData As String
        ' Day counts: above 0 means download that many days, below 0 means work it out from the
        ' last download date, and 0 means skip that download.
        Static AutoDaysFromLastDownload As Integer
        Static AutoDaysFromLastLog As Integer

        Dim FullPathAndFileName As String
        Dim FileDeviceSettings As CTextRecord
        Dim FilePath As String
        Dim FileSettings As CTextRecord
        Dim FileType As CTextRecord
        Dim AutoDeviceType As String
        Dim AutoSlaveAddress As String

        ' An empty string means "not provided". CONNECTION_START fills only the empty ones from
        ' the device's stored files, so values given on the command line or in the connect record
        ' win.
        Static CommandPassword As String = ""
        Static CommandSerialNumber As String = ""
        Static CommandSerialPort As String = ""
        Static CommandModemPort As String = ""
        Static CommandModemNumber As String = ""
        Static CommandModemInitString As String = ""
        Static CommandAddressSlave As String = ""
        Static CommandNetworkHost As String = ""
        Static CommandNetworkPort As String = ""


        AutoDeviceType = ""
        AutoSlaveAddress = ""

        ' Cleared on every call, so the return value reflects only this call. Callers may inspect
        ' the message through ByRef.
        ErrorMessage = ""
        AutomaticOperationRunning = False

        Select Case Operation
            '------------------------------------------------------------------------------------------------------------------------------------------
            'Check to see if the program was launched from the command line & parse the filename with path and any parameters
            '------------------------------------------------------------------------------------------------------------------------------------------
            Case AutoOperationConstants.PARSE_COMMAND_LINE

                ' The Static locals are passed in so that later cases can read what was parsed. A
                ' non-empty ErrorMessage afterwards means the arguments were rejected.
                ExtractCommandLineArgs(CommandLineText, CommandModemNumber, CommandModemPort, CommandAddressSlave,
                                       CommandModemInitString, CommandSerialNumber, CommandConnectionTimeOutSec,
                                       CommandPassword, AutoDaysFromLastDownload, AutoDaysFromLastLog, CommandNetworkHost,
                                       CommandNetworkPort, FilenameTemplateOverride, ErrorMessage)

                If ErrorMessage = "" Then
                    ' A timeout of 0 (the initial value) leaves frmMain's own timeout in place.
                    If CommandConnectionTimeOutSec > 0 Then
                        frmMain.TimeOut = CommandConnectionTimeOutSec
                    End If
                    frmMain.DeviceSerialNumber = CommandSerialNumber
                Else
                    'Exit
                    AutoExitApplication(ErrorMessage, EXIT_CODE_FAIL)
                    OutputUsageToConsole()
                End If

            ' Text holds a connect record. Unlike the command-line path, this case overwrites
            ' every field it reads, even with an empty value, but it leaves the serial and modem
            ' port names and the timeout as they were.
            Case AutoOperationConstants.PARSE_CONNECT_TEXT_RECORD

                FileDeviceSettings = New CTextRecord(Text, True, True)

                CommandSerialNumber = FileDeviceSettings.Value(FN_SERIAL_NUMBER, "")
                CommandModemNumber = FileDeviceSettings.Value(FN_MODEM_NUMBER, "")
                CommandModemInitString = FileDeviceSettings.Value(FN_MODEM_INIT_STRING, "")
                CommandPassword = FileDeviceSettings.Value(FN_PASSWORD, "")
                ' Val turns a missing or non-numeric field into 0, which makes the matching
                ' download be skipped.
                AutoDaysFromLastDownload = Val(FileDeviceSettings.Value(FN_DAYS_PROFILE, ""))
                AutoDaysFromLastLog = Val(FileDeviceSettings.Value(FN_DAYS_EVENT, ""))
                CommandAddressSlave = FileDeviceSettings.Value(FN_ADDR_SLAVE, "")

                CommandNetworkHost = FileDeviceSettings.Value(FN_NET_HOST, "")
                CommandNetworkPort = FileDeviceSettings.Value(FN_NET_PORT, "")

                ' The record is accepted if it has a modem number, or both host and port. For
                ' example, a host with an empty port and no modem number fails.
                If CommandModemNumber.Length = 0 And (CommandNetworkHost.Length = 0 Or CommandNetworkPort.Length = 0) Then
                    ErrorMessage = "No modem dial number, or network host & port, stored for device"
                End If

            Case AutoOperationConstants.CONNECTION_START

                ' With a serial number, the device's folder is found and its stored settings fill
                ' the gaps. An empty path or a failed LoadSettings skips all of the file reads.
                If CommandSerialNumber.Length > 0 Then

                    FullPathAndFileName = ReturnDevicePath(CommandSerialNumber)

                    If FullPathAndFileName.Length > 0 Then
                        FilePath = System.IO.Path.GetDirectoryName(FullPathAndFileName)
                        If LoadSettings(FilePath, CommandSerialNumber) Then

                            ' The device file gives the device type, and the slave address only
                            ' when none was supplied.
                            FileType = CTextRecord.LoadFile(Config.DeviceFile)
                            If Not FileType Is Nothing Then
                                AutoDeviceType = FileType.Value(FN_DEV_TYPE, "")
                                If CommandAddressSlave.Length = 0 Then
                                    CommandAddressSlave = FileType.Value(FN_ADDR_SLAVE, "")
                                End If
                            End If

                            ' The config file fills the modem number, init string, both port
                            ' names, host and port, but only where each is still empty.
                            FileSettings = CTextRecord.LoadFile(Config.ConfigFile)
                            If Not FileSettings Is Nothing Then
                                If CommandModemNumber.Length = 0 Then
                                    CommandModemNumber = FileSettings.Value(FN_MODEM_NUMBER)
                                End If
                                If CommandModemInitString.Length = 0 Then
                                    CommandModemInitString = FileSettings.Value(FN_MODEM_INIT_STRING)
                                End If
                                If CommandSerialPort.Length = 0 Then
                                    CommandSerialPort = FileSettings.Value(FN_COM_PORT_SERIAL)
                                End If
                                If CommandModemPort.Length = 0 Then
                                    CommandModemPort = FileSettings.Value(FN_COM_PORT_MODEM)
                                End If


                                If CommandNetworkHost.Length = 0 Then
                                    CommandNetworkHost = FileSettings.Value(FN_NET_HOST)
                                End If
                                If CommandNetworkPort.Length = 0 Then
                                    CommandNetworkPort = FileSettings.Value(FN_NET_PORT)
                                End If
                            End If

                        End If
                    End If

                    ' Checked after the file fallbacks, so the device's stored settings can supply
                    ' a connection route the caller left out.
                    If CommandModemNumber.Length = 0 And (CommandNetworkHost.Length = 0 Or CommandNetworkPort.Length = 0) Then
                        ErrorMessage = "No modem number, or network host & port, could be established for device: " & CommandSerialNumber
                    End If

                Else
                    ' Without a serial number the stored device serial is cleared. A modem number
                    ' or a host and port must then be enough on its own.
                    VDSSettings.Device.SerialNo = ""

                    If CommandModemNumber.Length = 0 And (CommandNetworkHost.Length = 0 Or CommandNetworkPort.Length = 0) Then
                        ErrorMessage = "No modem number, network host & port, or serial number provided to connect to device"
                    End If

                End If

                ' The form and Config are touched only when the connection parameters passed their
                ' check, so a failed start returns False without changing anything.
                If ErrorMessage.Length = 0 Then
                    Select Case Text
                        Case STR_MODE_AUTO_COMMAND
                            SetModeAutomaticOperation(EnumAutoOperationModeConstants.AutoCommandLine)
                        Case STR_MODE_AUTO_SCHEDULER
                            SetModeAutomaticOperation(EnumAutoOperationModeConstants.AutoScheduler)
                    End Select

                    'Load the connection page controls with the values provided by the command line parameters
                    'since the form will not be loaded (not unless processeing command line flags)
                    boolLoadingConnectionData = True
                    ' The connection page is shown and its controls are filled while
                    ' boolLoadingConnectionData is True. It is set back to False before the
                    ' connect click.
                    SelectNavMapPage("CONNECT")

                    frmMain.txtConModemPhone.Text = CommandModemNumber
                    frmMain.txtConModemInitString.Text = CommandModemInitString

                    frmMain.txtConNetworkHost.Text = CommandNetworkHost
                    frmMain.txtConNetworkPort.Text = CommandNetworkPort

                    ' When both host and port are set, index 3 is chosen over index 2. So a
                    ' network route takes priority even if a modem number is also present.
                    If CommandNetworkHost.Length > 0 And CommandNetworkPort.Length > 0 Then
                        frmMain.tbConType.SelectedIndex = 3
                    Else
                        frmMain.tbConType.SelectedIndex = 2
                    End If
                    ' Port names are upper-cased before they are put in the combo boxes. An empty
                    ' name leaves the combo box's current text.
                    If CommandSerialPort.Length > 0 Then
                        frmMain.cbConSerial.Text = UCase(CommandSerialPort)
                    End If
                    If CommandModemPort.Length > 0 Then
                        frmMain.cbConModem.Text = UCase(CommandModemPort)
                    End If

                    ' The password and expected serial number are always assigned, even when
                    ' empty. The later Config fields change only when a value exists.
                    Config.LoginPassword = CommandPassword

                    Config.ExpectedSerialNo = CommandSerialNumber

                    'Check if a Device Type was entered
                    If Config.ExpectedDeviceType.Length = 0 And AutoDeviceType.Length = 0 And CommandSerialNumber.Length > 0 Then
                        ' A device type is guessed from the serial only when neither Config nor
                        ' the device file gave one. The DEVTYPEFROMSER setting must also be "1",
                        ' and a missing setting counts as "1".
                        If SettingsTextRecords.Value("DEVTYPEFROMSER", "1") = "1" Then
                            AutoDeviceType = ReturnDerivedDeviceTypeFromSerial(CommandSerialNumber)
                        End If
                    End If

                    ' Each of these assignments is skipped for an empty value, so the Config value
                    ' already there is kept.
                    If AutoDeviceType.Length > 0 Then
                        Config.ExpectedDeviceType = AutoDeviceType
                    End If

                    If CommandModemNumber.Length > 0 Then
                        Config.ModemDialinNumber = CommandModemNumber
                    End If

                    If CommandModemInitString.Length > 0 Then
                        Config.ModemInitString = CommandModemInitString
                    End If

                    If CommandAddressSlave.Length > 0 Then
                        VDSSettings.Device.AddressSlave = CommandAddressSlave
                    End If

                    If CommandNetworkHost.Length > 0 Then
                        Config.NetworkHost = CommandNetworkHost
                    End If
                    If CommandNetworkPort.Length > 0 Then
                        Config.NetworkPort = CommandNetworkPort
                    End If

                    boolLoadingConnectionData = False

                    'Connect
                    frmMain.btnConnect_Click(Nothing, Nothing)

                    ' Checked after the connect click handler returns. A cancelled connection
                    ' drops back to manual mode and makes this call return False.
                    If boolConnectionCancelled Then
                        SetModeAutomaticOperation(EnumAutoOperationModeConstants.Manual)
                        ErrorMessage = "Connection cancelled"
                    End If

                End If

            ' Connection problems exit with EXIT_CODE_RETRY. Text replaces the default message
            ' when it is given.
            Case AutoOperationConstants.CONNECTION_FAILED
                AutoExitApplication(IIf(Text = "", "Connection failed", Text), EXIT_CODE_RETRY)

            Case AutoOperationConstants.CONNECTION_DISCONNECTED
                AutoExitApplication(IIf(Text = "", "Connection disconnected", Text), EXIT_CODE_RETRY)

            Case AutoOperationConstants.CONNECTION_CANCELLED
                AutoExitApplication(IIf(Text = "", "Connection cancelled", Text), EXIT_CODE_RETRY)

            Case AutoOperationConstants.CONNECTION_TIMED_OUT
                AutoExitApplication(IIf(Text = "", "Connection timed out", Text), EXIT_CODE_RETRY)

            ' Disconnecting goes through the same connect button handler that CONNECTION_START
            ' calls, after selecting the connection tab.
            Case AutoOperationConstants.CONNECTION_DISCONNECT
                frmMain.tabDevice.SelectTab("pageConnection")
                frmMain.btnConnect_Click(Nothing, Nothing)

            Case AutoOperationConstants.DOWNLOAD_SCHEDULE_START
                ' A negative count becomes the calendar days since the last download plus one. For
                ' example, a last profile download three days ago gives 3 + 1 = 4 days, and one
                ' today gives 0 + 1 = 1. Because ReturnDaysSinceLastDownload never returns a
                ' negative number, a negative setting always leads to a scheduled download.
                If AutoDaysFromLastDownload < 0 Then
                    AutoDaysFromLastDownload = ReturnDaysSinceLastDownload(FN_DATE_PROFILE) + 1
                End If

                If AutoDaysFromLastLog < 0 Then
                    AutoDaysFromLastLog = ReturnDaysSinceLastDownload(FN_DATE_EVENT) + 1
                End If

                'Schedule a profile download
                If AutoDaysFromLastDownload > 0 Then
                    ' The profile download is queued before the event-log download, and each is
                    ' queued only when its count is above 0.
                    ScheduleAutomaticOperation(AutoOperationConstants.DOWNLOAD_START_PROFILE, 0)
                End If

                'Schedule a profile log download
                If AutoDaysFromLastLog > 0 Then
                    ScheduleAutomaticOperation(AutoOperationConstants.DOWNLOAD_START_EVENT, 0)
                End If

            Case AutoOperationConstants.DOWNLOAD_START_PROFILE
                ' Both day boxes are filled whichever download runs. If the download button is
                ' disabled, DOWNLOAD_ACCESS_DENIED is queued, and that exits with EXIT_CODE_FAIL.
                If AutoDaysFromLastDownload > 0 Then
                    frmMain.tabDevice.SelectTab("pageDownload")

                    If AutoDaysFromLastLog > 0 Then
                        frmMain.txtDowLogDays.Text = AutoDaysFromLastLog
                    End If

                    ' Set before the click so that any outcome reported for this download names
                    ' profile data.
                    CommandExposedData = DESC_PROFILE
                    frmMain.txtDowProfDays.Text = AutoDaysFromLastDownload
                    If frmMain.btnDownProfDownload.Enabled Then
                        frmMain.btnDownProfDownload_Click(Nothing, Nothing)
                    Else
                        ScheduleAutomaticOperation(AutoOperationConstants.DOWNLOAD_ACCESS_DENIED, 0)
                    End If

                End If

            Case AutoOperationConstants.DOWNLOAD_START_EVENT
                If AutoDaysFromLastLog > 0 Then
                    frmMain.tabDevice.SelectTab("pageDownload")
                    If AutoDaysFromLastDownload > 0 Then
                        frmMain.txtDowProfDays.Text = AutoDaysFromLastDownload
                    End If

                    ' Set before the click so that any outcome reported for this download names
                    ' event log data.
                    CommandExposedData = DESC_EVENT
                    frmMain.txtDowLogDays.Text = AutoDaysFromLastLog
                    If frmMain.btnDownLogDownload.Enabled Then
                        frmMain.btnDownLogDownload_Click(Nothing, Nothing)
                    Else
                        ScheduleAutomaticOperation(AutoOperationConstants.DOWNLOAD_ACCESS_DENIED, 0)
                    End If
                End If

            ' These three outcomes only log a message and then share the exit check. Text is the
            ' saved file path in the completed and interrupted messages.
            Case AutoOperationConstants.DOWNLOAD_COMPLETED, AutoOperationConstants.DOWNLOAD_COMPLETED_WITH_CRC_ERROR, AutoOperationConstants.DOWNLOAD_INTERRUPTED
                Select Case Operation
                    Case AutoOperationConstants.DOWNLOAD_COMPLETED
                        OutputConsoleMessage("Successfully downloaded " & CommandExposedData & " to [" & Text & "]")
                    Case AutoOperationConstants.DOWNLOAD_COMPLETED_WITH_CRC_ERROR
                        OutputConsoleMessage("Did not download " & CommandExposedData & " due to CRC error")
                    Case AutoOperationConstants.DOWNLOAD_INTERRUPTED
                        OutputConsoleMessage("Download of " & CommandExposedData & " interrupted. Data saved to [" & Text & "]")
                End Select

                ' Exit is queued only when nothing else is waiting. So after the profile download
                ' finishes, an event-log download already queued still runs before the application
                ' exits.
                If AutomaticOperationsSchedule.Length = 0 Then
                    'No more downloads to schedule in the queue
                    ScheduleAutomaticOperation(AutoOperationConstants.APPLICATION_EXIT, 0)
                End If

            ' The no-data, insufficient-data and cancelled outcomes also leave the exit code alone
            ' and only queue an exit when the schedule is empty.
            Case AutoOperationConstants.DOWNLOAD_NO_DATA
                OutputConsoleMessage("No data available for downloading " & CommandExposedData)
                If AutomaticOperationsSchedule.Length = 0 Then
                    'No more downloads to schedule in the queue
                    ScheduleAutomaticOperation(AutoOperationConstants.APPLICATION_EXIT, 0)
                End If

            Case AutoOperationConstants.DOWNLOAD_INSUFFICIENT_DATA
                OutputConsoleMessage(IIf(Text = "", "Insufficient " & CommandExposedData & " downloaded", Text))
                If AutomaticOperationsSchedule.Length = 0 Then
                    'No more downloads to schedule in the queue
                    ScheduleAutomaticOperation(AutoOperationConstants.APPLICATION_EXIT, 0)
                End If

            ' Unlike the other outcomes, this one queues the exit with 2 rather than 0 as the
            ' second argument.
            Case AutoOperationConstants.DOWNLOAD_NO_DATA_FAIL
                OutputConsoleMessage("Empty response returned from " & CommandExposedData & " data")
                If AutomaticOperationsSchedule.Length = 0 Then
                    'No more downloads to schedule in the queue
                    ScheduleAutomaticOperation(AutoOperationConstants.APPLICATION_EXIT, 2)
                End If

            Case AutoOperationConstants.DOWNLOAD_CANCELLED
                OutputConsoleMessage("Download cancelled for " & CommandExposedData)
                If AutomaticOperationsSchedule.Length = 0 Then
                    'No more downloads to schedule in the queue
                    ScheduleAutomaticOperation(AutoOperationConstants.APPLICATION_EXIT, 0)
                End If

            ' Password and access problems exit with EXIT_CODE_FAIL. Authentication, time-sync,
            ' download and watchdog failures exit with EXIT_CODE_RETRY.
            Case AutoOperationConstants.DOWNLOAD_REQUIRES_PASSWORD
                AutoExitApplication("Password required to download data. None provided.", EXIT_CODE_FAIL)

            Case AutoOperationConstants.FAILED_TO_AUTHENTICATE
                ' Text carries the number of attempts made.
                AutoExitApplication("Authentication failed (" & Text & " attempts)", EXIT_CODE_RETRY)

            Case AutoOperationConstants.PASSWORD_INVALID
                AutoExitApplication("Password invalid", EXIT_CODE_FAIL)

            Case AutoOperationConstants.TIME_SYNC_FAILED
                AutoExitApplication("Time sync failed.", EXIT_CODE_RETRY)

            Case AutoOperationConstants.DOWNLOAD_ACCESS_DENIED
                AutoExitApplication("Access denied for downloading " & CommandExposedData, EXIT_CODE_FAIL)

            Case AutoOperationConstants.DOWNLOAD_RESTRICTED_PRIVILEGES
                AutoExitApplication("Cannot download data due to restricted access priviledges", EXIT_CODE_FAIL)

            Case AutoOperationConstants.DOWNLOAD_FAILED
                ' JoinText adds the detail in Text after the base message.
                AutoExitApplication(JoinText("Failed to download " & CommandExposedData, Text, ". "), EXIT_CODE_RETRY)

            Case AutoOperationConstants.CONNECTION_ABORTED_BY_WATCHDOG
                ' Text carries the number of idle seconds.
                AutoExitApplication("Connection aborted by watchdog timer (inactive for " & Text & " sec)", EXIT_CODE_RETRY)

            Case AutoOperationConstants.APPLICATION_EXIT
                ' Command-line mode closes the main form. Scheduler mode records a status and
                ' disconnects. Manual mode does nothing here.
                If ModeAutomaticOperation = EnumAutoOperationModeConstants.AutoCommandLine Then
                    'Exit application if running only a single automatic command
                    frmMain.Close()
                ElseIf ModeAutomaticOperation = EnumAutoOperationModeConstants.AutoScheduler Then
                    ' The scheduler status comes from Environment.ExitCode as already set, so the
                    ' exit helpers must have set it before this case runs.
                    If Environment.ExitCode = EXIT_CODE_SUCCESS Then
                        SchedulerStatus = "COMPLETED"
                    ElseIf Environment.ExitCode = EXIT_CODE_RETRY Then
                        SchedulerStatus = "RETRY"
                    Else
                        SchedulerStatus = "FAIL"
                    End If
                    boolScheduledTaskEnded = True
                    'Disconnect (exit will be at the disconnect() function
                    Disconnect()
                End If

            ' An unknown code shows a message box, and because ErrorMessage stays empty the call
            ' still returns True.
            Case Else
                AppMsgBox("Unhandled operation (" & Operation & ")", MsgBoxStyle.OkOnly)

        End Select

        ' Only the parse cases and CONNECTION_START fill ErrorMessage here, so most other cases
        ' return True.
        Return (ErrorMessage.Length = 0)

    End Function

    ''' <summary>
    ''' The serial is upper-cased and its prefix tested in a fixed order, and the first match wins.
    ''' A serial starting with "dl" therefore gives the 3000 type unless it matched an earlier
    ''' prefix. A five-character serial starting with 3 or 4 also gives 3000, but at six characters
    ''' it matches none of the 3000 tests. Anything unmatched returns an empty string, and
    ''' CONNECTION_START then leaves Config.ExpectedDeviceType unchanged.
    ''' </summary>
    Public Function ReturnDerivedDeviceTypeFromSerial(SerialNumber As String) As String
        'Return model number which is determined by serial:
        'if DL or VC then 3000
        'If 909, 1MNNNNN then 845
        'If 846NNNN then 846
        Dim strSerNo As String
        Dim strType As String

        strType = ""
        strSerNo = SerialNumber.ToUpper

        If strSerNo.StartsWith(STR_DEVICE_TYPE_846) Then
            strType = STR_DEVICE_TYPE_846
        ElseIf strSerNo.StartsWith(STR_DEVICE_TYPE_845) Or strSerNo.StartsWith("909") Or strSerNo.StartsWith("1") Then
            strType = STR_DEVICE_TYPE_845
        ElseIf strSerNo.StartsWith("DL") Or strSerNo.StartsWith("VC") Or ((strSerNo.StartsWith("4") Or strSerNo.StartsWith("3")) And strSerNo.Length = 5) Then
            strType = STR_DEVICE_TYPE_3000
        Else
            strType = ""
        End If

        Return strType

    End Function

    ''' <summary>
    ''' Counts whole calendar days, because both dates are cut to midnight before subtracting. A
    ''' download at 23:00 yesterday, checked at 01:00 today, gives 1, not 0.
    ''' </summary>
    Public Function ReturnDaysSinceLastDownload(FieldName As String) As Integer
        'Calculates and returns the number of days from now to the last download based
        'on the profile or event log
        '@returns <integer> Number of days since last download date
        '@returns 0 if last download was today

        Dim dteNow As DateTime
        Dim dteLastDownload As DateTime

        dteNow = Now
        ' If FieldName matches neither date key, the start value equals now, so the comparison
        ' below is not negative and the function returns its preset 0.
        dteLastDownload = dteNow
        ReturnDaysSinceLastDownload = 0

        Select Case FieldName
            Case FN_DATE_PROFILE
                dteLastDownload = Config.LastDownloadDateProfile
            Case FN_DATE_EVENT
                dteLastDownload = Config.LastDownloadDateEvent
        End Select

        ' A last download date equal to now or in the future also returns 0, so the result is
        ' never negative.
        If DateTime.Compare(dteLastDownload, dteNow) < 0 Then
            Return dteNow.Date.Subtract(dteLastDownload.Date).Days
        End If

    End Function

End Module
