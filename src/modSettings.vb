' Holds the shared configuration state for one device (the Config structure and the device info
' reached through VDSSettings.Device) and moves it between memory, files under a per-device root
' folder, and the connection fields on frmMain. LoadSettings first resets Config to defaults, then
' calls UpdatePathNames to build every file path from the root and device number, and reads the
' device, site and config files that exist. SaveConfigData writes Config back to the config file
' built by UpdatePathNames. A root path must therefore be loaded before saving.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports VALRETEC.CVDS3000
Imports VALRETEC.CComStream
Imports System.Windows.Forms
Imports System.Diagnostics

Partial Module modSettings
    Public Const CSG_MODEM = "MODEM" ' VDS group
    Public Const CSG_REPORT = "REPORT" ' VDS group
    Public Const CSG_ALARMS = "ALARMS" ' VDS group
    Public Const CSG_STREAMING = "STREAMING" ' VDS group
    Public Const CSG_ALARMSTATUS = "ALARMSTATUS" ' VDS group
    Public Const CPG_DEVICEINFO = "DEVICEINFO" ' VDS group

    Public Const CSCMD_POPULATE_CONFIG_FIELD_845 = "PCF845"

    Public Const VDS_FILE_SUPPRESS_FIRMWARE_UPDATE = "supfrmupdt"
    Public Const VDS_FILE_REPORT_HEADERS = "#092"
    Public Const VDS_FILE_REPORT_FORMAT = "#093"
    Public Const VDS_FILE_EMAIL_REPORT_DAYS = "#209"
    Public Const VDS_FILE_EMAIL_REPORT_CONTENT = "#209"

    Public Const VDS_FILE_ZIGBEE_MAC = "#133"

    Public Const VDS_FILE_ALARM_STATUS = "#072"
    Public Const VDS_FILE_PERMISSIONS = "#003"

    Public Const VDS_FILE_BATCH_TEMP = "btmp"
    Public Const VDS_FILE_BATCH_PERMISSIONS = "bprm"
    Public Const VDS_FILE_BATCH_STARTUP = "bstrt"
    Public Const VDS_FILE_BATCH_ALARMS = "balms"
    Public Const VDS_FILE_BATCH_REPORT = "brpt"
    Public Const VDS_FILE_BATCH_STREAMING = "bstrm"

    Public Const VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_POWER_EXTERNAL = "#224"
    Public Const VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_BATTERY_OK = "#225"
    Public Const VDS_FILE_HTTP_TRANSMIT_WAKE_SCHEDULE_BATTERY_LOW = "#226"
    Public Const VDS_FILE_HTTP_TRANSMIT_CHANNELS = "#227"
    Public Const VDS_FILE_HTTP_TRANSMIT_URL = "#228"
    Public Const VDS_FILE_HTTP_TRANSMIT_MAX_RETRIES = "#229"
    Public Const VDS_FILE_HTTP_TRANSMIT_MAX_DAYS_EVENT_LOG = "#230"
    Public Const VDS_FILE_HTTP_TRANSMIT_ZALLAVEL_PASSKEY = "#231"


    ''' <summary>
    ''' Consecutive indexes 0 to 3, one per FPV method option.
    ''' </summary>
    Public Const SEL_INDEX_FPV_FIXED = 0
    Public Const SEL_INDEX_FPV_NX19 = 1
    Public Const SEL_INDEX_FPV_AGA8_GROSS_1 = 2
    Public Const SEL_INDEX_FPV_AGA8_GROSS_2 = 3

#Region "Public Declarations"
    Public WithEvents CommandScheduler3000 As CCommandScheduler
    Public WithEvents TaskScheduler As CTaskScheduler
    ''' <summary>
    ''' Starts empty.
    ''' </summary>
    Public settings_display_sortorder() As Integer = {}
    ''' <summary>
    ''' Nineteen display titles; index 0 is the "show all in sequence" choice and the rest name
    ''' single display items.
    ''' </summary>
    Public settings_display_title() As String = {"Show all in sequence", "Logo/Version",
        "Meter Serial No", "Date/Time", "Uncorrected Vol.", "Corrected Vol.", "Gas Pressure",
        "Gas Temperature", "Case Temperature", "Aux Pressure", "Aux Alarms", "Curr. Hourly Value",
        "Curr. Daily Value", "Max. Hourly Value", "Max. Daily Value", "Power Status", "System Status",
        "Modem Status", "Volume Multiplier"}

    Public Settings_ReportColumns() As VDSReportColumn
    Public Config As VDSSettings


    ''' <summary>
    ''' Joined at compile time into one pipe-delimited string, so splitting on "|" yields twelve
    ''' batch file names; the temp and streaming batch names above are not in this list.
    ''' </summary>
    Public Const VDS_FILES_BATCH = VDS_FILE_BATCH_GENERAL & "|" & VDS_FILE_BATCH_PERMISSIONS & "|" &
            VDS_FILE_BATCH_MODEM & "|" & VDS_FILE_BATCH_STARTUP & "|" & VDS_FILE_BATCH_ALARMS &
            "|" & VDS_FILE_BATCH_ALERT_MSG & "|" & VDS_FILE_BATCH_SAMPLER & "|" & VDS_FILE_BATCH_DISPLAY & "|" &
            VDS_FILE_BATCH_TRANSDUCER & "|" & VDS_FILE_BATCH_REPORT & "|" & VDS_FILE_BATCH_EMAIL_OUT_SCHEDULER _
            & "|" & VDS_FILE_BATCH_WAKEUP
    Private SupportAGA8 As Boolean = False


#End Region


    ''' <summary>
    ''' Returns True only when a device number is given and its .dev file exists and is read; a
    ''' missing site or config file does not change the result.
    ''' </summary>
    Public Function LoadSettings(Optional rootpath As String = "", Optional DeviceNumber As String = "") As Boolean
        Dim tempStr = ""

        ' Stays False for every exit path except a successfully read device file.
        LoadSettings = False

        ' Defaults are written before any argument check, so even an early return leaves Config
        ' cleared rather than holding the previous device's values.
        With Config ' Continue to store default values  of variables for settings tingz
            .SerialPortName = ""
            .ZigBeePortName = ""
            .ModemDialinNumber = ""
            .ModemInitString = ""
            .LoginPassword = ""
            .SelectedChannel = Channels.RS232

            .RootPath = ""
            .CalibPath = ""
            .ProfilePath = ""
            .EventLogPath = ""
            .AlarmStatusesPath = ""

            .SavePassword = False
            .ExpectedSerialNo = ""
            .ExpectedDeviceType = ""
            .PathTemplateReportProfile = ""
            .PathTemplateReportEvent = ""
            ' Both last-download dates reset to 1 January 2010 as a baseline.
            .LastDownloadDateEvent = New Date(2010, 1, 1)
            .LastDownloadDateProfile = New Date(2010, 1, 1)

            .NetworkHost = ""
            .NetworkPort = ""
        End With

        ' Device info is reset alongside Config so nothing from a previously loaded device
        ' survives.
        ResetDeviceInfoObject(VDSSettings.Device)

        ' With no root path, no file paths can be built, so only the reset happens.
        If rootpath Is Nothing OrElse rootpath.Length = 0 Then
            Return False
        End If

        ' An empty device number also skips all file loading, leaving the defaults in place and
        ' returning False.
        If DeviceNumber.Length > 0 Then
            ' Must run before the File.Exists checks, which test the paths it sets.
            UpdatePathNames(rootpath, DeviceNumber)
            If File.Exists(Config.DeviceFile) Then
                tempStr = File.ReadAllText(Config.DeviceFile, AscEncoding)
                SetDeviceDataFromString(tempStr)
                LoadSettings = True
            Else
                ' With no .dev file the device gets only its serial number, marking it as selected
                ' for SaveConfigData.
                VDSSettings.Device.SerialNo = DeviceNumber
            End If

            '// Read SiteInfo ini file data if it exists
            If File.Exists(Config.SiteDataFile) Then
                tempStr = File.ReadAllText(Config.SiteDataFile, AscEncoding)
                SetSiteDataFromString(tempStr, False)
            End If
            If File.Exists(Config.ConfigFile) Then
                tempStr = File.ReadAllText(Config.ConfigFile, AscEncoding)
                SetConfigDataFromString(tempStr)
            End If

            '// Populate/assign setup stuff now
            boolLoadingConnectionData = True ' Need to turn On to stop event procedures from doing their thing
            With Config
                ' Overwrites the serial number with the requested device number even if the device
                ' file held a different one.
                .Device.SerialNo = DeviceNumber
            End With
            With frmMain
                ' Each connection box is filled only when empty, so text already typed there is
                ' kept over the stored value.
                If .txtConModemPhone.Text = "" Then .txtConModemPhone.Text = Config.ModemDialinNumber
                If .txtConModemInitString.Text = "" Then .txtConModemInitString.Text = Config.ModemInitString
                If .txtConNetworkHost.Text = "" Then .txtConNetworkHost.Text = Config.NetworkHost
                If .txtConNetworkPort.Text = "" Then .txtConNetworkPort.Text = Config.NetworkPort
            End With
            boolLoadingConnectionData = False
        End If

    End Function

    ''' <summary>
    ''' Builds all paths by plain concatenation; for rootpath "C:\Data" and device "123" the device
    ''' file is "C:\Data\123.dev" while config.dat and siteinfo.dat are shared by the root.
    ''' </summary>
    Public Sub UpdatePathNames(rootpath As String, deviceNumber As String)
        Config.RootPath = rootpath
        Config.ConfigFile = rootpath & "\config.dat"
        Config.DeviceFile = rootpath & "\" & deviceNumber & ".dev"
        Config.SiteDataFile = rootpath & "\siteinfo.dat"
        Config.ProfilePath = rootpath & "\Profile"
        Config.EventLogPath = rootpath & "\EventLog"
        Config.AlarmStatusesPath = rootpath & "\Alarms"
        Config.CalibPath = rootpath & "\Calibration"
    End Sub

    ''' <summary>
    ''' Does nothing until a device serial number is set, because the paths come from loading that
    ''' device.
    ''' </summary>
    Public Sub SaveConfigData()
        Dim buffer As String
        Dim tempStr = ""

        ' Make sure a meter has been selected before we try anything
        If VDSSettings.Device.SerialNo.Length > 0 Then

            '// Files should already exists, but check again in case it somehow got deleted. We don't want to end up with no files.
            If Not File.Exists(Config.DeviceFile) Then
                ' Recreates the device directory and files when the .dev file has gone missing,
                ' before anything is written.
                SetupDeviceDirectory(True, False, True, True)
            End If

            If Config.RootPath <> "" Then
                '// Check that we have a device directory. If not then don't save anything
                If Directory.Exists(Config.RootPath) Then
                    ' Serializes the whole of Config into one text buffer.
                    buffer = ConfigDataToStr()
                    ' An empty tempStr afterwards means the write succeeded; any exception message
                    ' marks failure.
                    Try
                        File.WriteAllText(Config.ConfigFile, buffer, AscEncoding)
                    Catch ex As Exception
                        tempStr = ex.Message
                    End Try
                    ' On failure the user sees a critical message box and the save button stays
                    ' visible.
                    If tempStr <> "" Then AppMsgBox("Failed to save configuration data.  " & tempStr, vbCritical, "")
                    ' The button is hidden only when the write succeeded.
                    If tempStr = "" Then frmMain.btnSaveConnectionData.Visible = False
                End If
            End If
        End If
    End Sub

End Module
