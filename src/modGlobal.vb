Option Explicit On

Imports System.Diagnostics.Stopwatch

Partial Module modGlobal

#Region "ProjectSpecific"
#End Region ' ProjectSpecific

#Region "InternalImplementation"
#End Region ' InternalImplementation

#Region "GlobalVariables"

#Region "Variables:Declarations"


#End Region ' Variables:Declarations

#End Region ' GlobalVariables

#Region "GlobalConstants"

    ''' <summary>
    ''' A Const, so it changes only by rebuilding; no setting or command-line argument can switch
    ''' it.
    ''' </summary>
    Public Const BOOL_SIMULATE_DOWNLOAD_SUCCESS As Boolean = False

    ' ------------------------------------------------------------------------------------------------------------------
    ' Application versions
    ' ------------------------------------------------------------------------------------------------------------------
    '+----------------------------------------------------------------------------
    '| Major release history
    '+------------------------------------------------------------------
    '| 1.96.4.0 :
    '|     - SQ-27     Ensure last communications column displays empty in the event of a download
    '|
    '| 1.96.5.0 :
    '|     - SQ-22     Create event log file repository path not hard coded to \VDS\events & used in 3 places
    '|     - SQ-21     Alarm History File extension not hard coded - Magic extensions.
    '|     - SQ-19     Create Variable for profile file extension so it's not hard coded -
    '|     - SQ-16     Ability to change Zigbee channel via GUI
    '|     - SQ-15     Ability to change Zigbee channel via GUI
    '|     - SQ-14     add ability to request ALGORITHM type from 846
    '|     - SQ-12     Duplicate generic sites not to be duplicated
    '|     - SQ-8      Remove duplicate code  (EMFC845.vb  CVDS3000.vb)
    '|     - SQ-4      There is a generic usage of Global flag "FlagCalCheck". This code should be used by both Multi-path
    '|                 & Flex
    '|
    '| 1.96.6.0 :
    '|     - SQ-40     Homogenise the Options.OmniDefaults(5) from Global flag "FlagCalCheck" to "CalCheck" as the osbsolete
    '|                 prefix "Flag"
    '|
    '|     - SQ-42     Backup-site-content rename automatically upon ICS switch. Whilst testing I found a site containing
    '|                 Backup-site-content. The rename-which-site-type switch should identify this and rename it also.
    '|
    '| 1.96.7.0 :
    '|     - SQ-41     Delete legacy RemoteConfigRequestOracle.txt
    '|
    '| 1.96.8.0 :
    '|     - SQ-17     Reduce LPG auto-mesaurement frequency to 2 x per week. - No code changes relevant
    '|
    '| 1.96.9.0 :
    '|     - SQ-58     Remove requirement to upgrade firmware before deploying in Bangor.
    '| 1.96.10.0 :
    '|     - Enable upgrade from 1.90.x
    '|
    '| 1.96.11.0 :
    '|     - SQ-67     Repair Pressure Drift Error
    '|     - SQ-65     Repair Pressure Drift Error
    '|
    '| 1.96.12.0 :
    '|     - OSWFM-2   Speed of Sound - Add speed of sound to the device data.
    '|     - OSWFM-55  Speed of Sound - Locally saved sitedata speed of sound values to replace the
    '|                 speed of sound value sent to us in profile data.
    '|     - OSWFM-46  Change the default LPG measurement regime in new installations to be twice per week -
    '|					samples every 52 hours per sample
    '|     - qd-heal-4 Remove Bypass Pressure Validation from VDS-3000 SW FW 1.96.14.1
    '|
    '| 1.96.13.0 :
    '|     - OSWFM-62  VMI to manage firmware files for VDS3000 NGDm & GVDS845
    '|     - qsi-176   Correct description of correct functioning
    '|
    '| 1.96.14.1 :
    '|     - qsi-166   Remove filtering of that unwanted~Contextual-hint-when-user-connects-to-VDS-3000 that interrupts
    '|                 user to see help every time the user connects to the VDS3000 device.
    '|                 If you increase (over size of screen) the size of Electrodes 1&2 - the diagnostics data is
    '|                 masked. The minimum size of the row needs to increase to allow for Electrodes up to a maximum
    '|                 size of 10,000 aF (aF = atto Farads)
    '|     - qsi-205   Lost connection on speed sensor when switching from pipe code 150 to 200
    '|     - OSWFM-65  Correct Dignostic min/max values in VDS3000
    '|
    '| 1.96.15.0 :
    '|     - OSWFM-61  Firmware build industrialisation
    ' ------------------------------------------------------------------------------------------------------------------
    '|
    '| 1.96.16.0 :
    '|     - FM-43	    Migrate readme.txt creation from Installer to FwImportExecutable to allow for manual running of
    '|                 FwImportExecutable from within VDS3000FW.
    ' ------------------------------------------------------------------------------------------------------------------
    '|
    '| 1.96.17.0 :
    '|     - FM-5   	Add Sensor serial number & install date to VDS3000
    ' ------------------------------------------------------------------------------------------------------------------
    '|
    '| 1.96.18.0 :
    '|     - FM-27   	TOC is behind the actual time by half an hour
    '|     - OSWFM-67  Stop width display zero in the Debug Table which obscures actual problem
    '|     - OSWFM-64  Refactor Dignostic Max & Min limits into a ini file
    '|     - OSWFM-53  Refactor Calibration Parameters into a ini file. Create additional Diagnostic parameters as per
    '|                 email
    ' ------------------------------------------------------------------------------------------------------------------
    '|
    '| 1.96.19.0 :
    '|     - FM-44 	Repurposing the content in the hidden image buffers in the GUI chev Package
    '|     - OSWFM-58  Add alarm severity legend to GasAlarmStatus alarm notification
    '|     - OSWFM-57  Add alarm to VDS3000 software that indicates driver side calibration failure.
    '|     - OSWFM-54  Refactor Diagnostic parameters into a data structure
    ' ------------------------------------------------------------------------------------------------------------
    '|
    '| 1.96.20.2 :
    '|     - FM-58     Modify VALRETEC to support download of SET TIME status sample.
    '|     - OSWFM-80  Remove duplicate SET TIME symbols
    ' ------------------------------------------------------------------------------------------------------------
    '|
    '| 1.97.3.0 :
    '|     - OSWFM-57  Alarms - Alg Issue arises from using 1 bit to represent multiple values.
    ' ------------------------------------------------------------------------------------------------------------
    '|
    '| 1.97.4.0 :
    '|     - OSWFM-71  1.97.3 Pressure readings are incorrect
    '|
    '| 1.97.5.0 :
    '|     - FM-57	Remove Multipath FlexVDS firmware from GasExplorer - these are being seperated into their own apps
    ' ------------------------------------------------------------------------------------------------------------------
    '|
    '+------------------------------------------------------------------
    '| Minor release history
    '+------------------------------------------------------------------
    '| 1.93.6 :
    '|     - SQ-11     add ability to read time offset from Zigbee interface (device time minus PC time).  Store this
    '|                 instead of periodically spiking the download plot with erroneous time (e.g. 2000 millis).
    '|     - SW-39     add run flag variables to GasExplorer user dialog to show if time sync and firmware auto-update is
    '|                 running.
    '|     - SQ-10     enable configurable profile.  note this needs to Units table in profile data excel file.
    '|                 Also add optional field to profile template with the units table.  Flag to enable in config file.
    '|     - SQ-28     display the state of the lastest Zigbee connect attempt:  Failed, Idle, Busy, Connected
    '+----------------------------------------------------------------------------
    ' ------------------------------------------------------------------------------------------------------------------ 
    '| 1.94.4 :
    '|     - sw-40     profile runs on channel that continues to issue errors when receiving scheduled downloads
    ' ------------------------------------------------------------------------------------------------------------------ 
    '| 1.94.6.0 :
    '|     - OSWFM-1   Speed of Sound - Add speed of sound to the protocol alogside power factor.
    '|     - OSWFM-1   Speed of Sound - Add speed of sound to the profile data (alongside power factor and average gas speed data)
    ' ------------------------------------------------------------------------------------------------------------------ 
    '+----------------------------------------------------------------------------
    '| 1.96.0.0 :  Major update. Updates
    '|     - FM Project
    '+------------------------------------------------------------------
    '| 1.95.0.0 :  Major update. Updates
    '|     - Flex project. This version isn't seen, it further progressed into v1.96.0.0. The Flex project was culled
    '|       and a FM Project was begun.
    '+------------------------------------------------------------------
    Public Const PRODUCT_NAME As String = "GasExplorer"
    Public Const PRODUCT_CODE As String = "VDS3000"
    Public Const APP_NAME As String = "GasExplorer" ' this needs to match file name of installer minus extension and version number (spaces removed)
    Public Const APP_CODE As String = "VDS3000"
    Public Const URL_PATH_AUTO_DOWNLOAD_DEFAULT As String = "http://updates.example/upd/gasexplorer/"
    ''' <summary>
    ''' Nothing until assigned; reading Major or Minor before then throws NullReferenceException.
    ''' </summary>
    Public AssemblyVersion As Version
    Public APP_VERSION As Single ' This is the full four part version number but set with major.minor as a Single data type
    ' ------------------------------------------------------------------------------------------------------------------
    Public Const IS_BETA As Boolean = False ' set this when we are in beta
    ' ------------------------------------------------------------------------------------------------------------------
    ' Embedded firmware revision
    ' ------------------------------------------------------------------------------------------------------------------
    ' IMPORTANT: all FIRMWARE_REVISION_xxx flags need to be set to correspond with the intended latest version on GasMaster
    '            before compiling.  A constant number of -1 indicates that the flags are not set, i.e. the firmware is empty.
    ' ------------------------------------------------------------------------------------------------------------------
    ' Uut5-004 Software Changelog
    ' Releases :
    ' - 1.89
    '       Increase # fields in Profile Data from 21 to 22 - include speed of sound
    '       Profile Data filename to include serial number
    '       Profile Data to run menu in separate task in order to release UI thread to handle keyboard inputs (includes protocol & checksum status information)
    '       For G:\VDS3000\FW\12\FwImportExecutable.exe, to be able to import a firmware file specified
    ' - 1.86.3
    '       Additions to GZIP to handle large AES encrypted ASCII content - Test sw version increments
    ' - 1.85
    '       Profile Data to run menu in separate task in order to release UI thread
    '       Firmware for FM26 Demo
    ' - 1.84
    '       Dynamic Profile Data onto key
    '       Add key as Flex Input/Output in the remote form in order to switch to Cal_Mode when template installed on key
    ' - 1.83
    '       Dynamoc installation of templates if Uut5-004 is uninitialised (for FM26 Demo)
    '       Long integer management in modbus


    ' Firmware Changelog
    ' ------------------------------------------------------------------------------------------------------------------
    Public Const FIRMWARE_REVISION_STRAIN_1 As Integer = -1 ' default non build state is -1, 255 = undefined (so we are greater than)
    Public Const FIRMWARE_REVISION_STRAIN_2 As Integer = 255 ' default non build state is -1, 255 = undefined (so we are greater than)
    Public Const FIRMWARE_REVISION_STRAIN_3 As Integer = 255 ' default non build state is -1, 255 = undefined (so we are greater than)
    Public Const FIRMWARE_REVISION_STRAIN_4 As Integer = 255 ' default non build state is -1, 255 = undefined (so we are greater than)
    Public Const FIRMWARE_CHANGELOG As String = "Radio signal / quality measurements now available in Modbus map." ' this one line message is translated via Excel so keep commas rather than semicolons to avoid CSV clashes
    Public Const FIRMWARE_REVISION_STRAIN_1_DOWNGRADE As Integer = -1 ' default non build state is -1, 255 = undefined (so we are greater than)
    Public Const FIRMWARE_REVISION_STRAIN_2_DOWNGRADE As Integer = 254 ' default non build state is -1, 255 = undefined (so we are greater than)
    Public Const FIRMWARE_REVISION_STRAIN_3_DOWNGRADE As Integer = 254 ' default non build state is -1, 255 = undefined (so we are greater than)
    Public Const FIRMWARE_REVISION_STRAIN_4_DOWNGRADE As Integer = 254 ' default non build state is -1, 255 = undefined (so we are greater than)

    ' ------------------------------------------------------------------------------------------------------------------

    ' future use in calibration page (maybe)
    Public Const MAX_TIME_OFFSET_NO_DOWNLOAD As Double = 300 ' seconds, given to user as a warning prior to download / upload in case clock out of sync

    ' ------------------------------------------------------------------------------------------------------------------

    ' ------------------------------------------------------------------------------------------------------------------

    ' ------------------------------------------------------------------------------------------------------------------
#If TARGET_KEY_MASTER Then
    ' this will force app to bypass accessing the registry and will loop on boolSoftwareInit being false until user
    ' quits the program (reason being the customer is actually the governor of the firmware, not EM - if it's EM
    ' accessing the key, then we must be key master aka EM Train Mode)
    Public Const FORCE_KEY_MASTER As Boolean = True
#Else
    ''' <summary>
    ''' Fixed at compile time by the TARGET_KEY_MASTER symbol; no run-time setting can change it.
    ''' </summary>
    Public Const FORCE_KEY_MASTER As Boolean = False
#End If

    Public Const FILE_SITEINFO As String = "siteinfo.dat"
    Public Const FILE_CONFIG As String = "config.dat"

    ' file extensions
    Public Const EXT_CALIBRATION_BIN As String = ".cal"
    Public Const EXT_CALIBRATION_INI As String = ".visit"
    Public Const EXT_TEMPLATE As String = ".txt"
    Public Const EXT_CUSTOMER As String = ".cus"

    ' file names
    Public Const FILE_CACHE_STATS As String = "CacheStats.dat"
    ''' <summary>
    ''' Only a file name; PathAbortRequest holds the full path used at run time.
    ''' </summary>
    Public Const FILE_ABORT_CONNECTION As String = "AbortConn.flg"
    Public Const FILE_SETTINGS As String = "Settings.dat"
    Public Const FILE_BATCH_FILES As String = "BatchFiles.dat"
    Public Const FILE_SCHEDULE_DEVICES As String = "ScheduleDevices.dat"
    Public Const FILE_SCHEDULE_GROUPS As String = "ScheduleGroups.dat"
    Public Const FILE_SCHEDULE_FAILED_TASKS As String = "ScheduleFailedTasks.dat"
    Public Const FILE_DEVICE_TYPES As String = "DeviceTypes.dat"
    Public Const FILE_SECURITY As String = "Security.dat"
    Public Const FILE_EXAMPLE_REPORT_TEMPLATE As String = "Example format.txt"
    Public Const FILE_TEST_CRC As String = "TestCRCEvent.txt"
    Public Const FILE_CAL_REF_INSTRUMENTS As String = "CalRefInstruments.txt"

    ' 817 auto time setter
    Public Const FILE_AUTOTIME_LOG As String = "AUTOTIME.LOG"
    Public Const FILE_AUTOTELE_CONFIG As String = "AUTOTELE.CFG"
    Public Const FILE_AUTOTELE_LOG As String = "AUTOTELE.LOG"

    ' firmware files
    Public Const FILE_TEMPLATE_GAS_EXPLORER As String = "GasExplorer format.txt"

    ' modem alertTemplates string definitions
    Public Const LIMIT_MODEM_ALERT_RETRY_COUNT_MIN As Integer = 0
    Public Const LIMIT_MODEM_ALERT_RETRY_COUNT_MAX As Integer = 500
    Public Const LIMIT_MODEM_ALERT_RETRY_DELAY_MIN As Integer = 0
    Public Const LIMIT_MODEM_ALERT_RETRY_DELAY_MAX As Integer = 500

    ' modem String definitions
    Public Const LIMIT_MODEM_INACTIVITY_TIMEOUT_MIN As Integer = 5
    Public Const LIMIT_MODEM_INACTIVITY_TIMEOUT_MAX As Integer = 600
    Public Const LIMIT_MODEM_CALL_RETRY_DELAY_MIN As Integer = 0
    Public Const LIMIT_MODEM_CALL_RETRY_DELAY_MAX As Integer = 500

    ' sampler string definitions
    Public Const LIMIT_SAMPLER_PRESSURE_FACTOR_MIN As Double = -7000.0
    Public Const LIMIT_SAMPLER_PRESSURE_FACTOR_MAX As Double = +7000.0
    Public Const LIMIT_SAMPLER_TEMP_FACTOR_MIN As Double = -700.0
    Public Const LIMIT_SAMPLER_TEMP_FACTOR_MAX As Double = +700.0
    Public Const LIMIT_SAMPLER_AUX_OUT_PULSE_MIN As Double = 1.0
    Public Const LIMIT_SAMPLER_AUX_OUT_PULSE_MAX As Double = 10000.0

    ' version numbers
    Public Const VERSION_NUMBER_SUPPORT_FPV As Double = 241.0
    Public Const VERSION_NUMBER_SUPPORT_NEW_ZIGBEE As Double = 241.0
    Public Const VERSION_NUMBER_CHECK_PRESSURE_UNITS As Double = 999.0 ' this version does not exist, hence will not check for pressure units mbar

    ' device type characters (received from VDS when connected in Master mode)
    ' NOTE: needs to exist before VDS3000 is instantiated
    Public Const ID_PROFILE As Char = "P"c
    Public Const ID_EVENT As Char = "E"c

    ' device type strings (management and code readability)

    ' exit code constants (used for batch files)
    Public Const EXIT_CODE_SUCCESS As Integer = 0
    Public Const EXIT_CODE_FAIL As Integer = 1
    Public Const EXIT_CODE_RETRY As Integer = 2

    ' default timeout for Modem communications
    Public Const DEFAULT_TIMEOUT_MODEM As Integer = 120

    ' constants for conversion to ticks (100 nanosecond units)
    Public Const TICKS_PER_SECOND As Integer = 10000000
    Public Const TICKS_PER_MILLISECOND As Integer = 10000

    ' File operation return codes + XModem
    Public Const RETURN_CODE_FILE_SUCCESS As Integer = +1
    Public Const RETURN_CODE_FILE_FAIL As Integer = -1
    Public Const RETURN_CODE_FILE_INVALID_DATA As Integer = -2
    Public Const RETURN_CODE_FILE_CRC_ERROR As Integer = -3
    Public Const RETURN_CODE_NOT_SUPPORTED As Integer = -4
    Public Const RETURN_CODE_XMODEM_FAIL As Integer = -10
    Public Const RETURN_CODE_XMODEM_ABORTED As Integer = -30
    Public Const RETURN_CODE_FILE_NOT_FOUND As Integer = -408

    ' Download return codes (moved from CVDS3000.vb)
    Public Const RETURN_CODE_DOWNLOAD_SUCCESS As Integer = +1
    Public Const RETURN_CODE_DOWNLOAD_FAILED As Integer = -1
    Public Const RETURN_CODE_DOWNLOAD_INVALID_CRC As Integer = -3
    Public Const RETURN_CODE_DOWNLOAD_NO_DATA As Integer = -10
    Public Const RETURN_CODE_DOWNLOAD_NO_DATA_FAIL As Integer = -11
    Public Const RETURN_CODE_DOWNLOAD_INSUFFICIENT_DATA As Integer = -12
    Public Const RETURN_CODE_DOWNLOAD_CANCELLED As Integer = -15
    Public Const RETURN_CODE_DOWNLOAD_ACCESS_DENIED As Integer = -30

    ' send command
    Public Const RETURN_CODE_SEND_SUCCESS As Integer = +1
    Public Const RETURN_CODE_SEND_FAILED As Integer = -1

    ' open comms channel
    Public Const RETURN_CODE_OPEN_COM_CHANNEL_SUCCESS As Integer = +1
    Public Const RETURN_CODE_OPEN_COM_CHANNEL_FAIL As Integer = -1

    ' ComStream return codes (generic for composite classes that call CComStream's methods)
    Public Const RETURN_CODE_COMM_SUCCESS As Integer = +1
    Public Const RETURN_CODE_COMM_FAIL As Integer = -1

    ' connection return codes
    Public Const RETURN_CODE_CONNECT_SUCCESS As Integer = +1
    ''' <summary>
    ''' Connect codes -1 to -4 differ from the other groups; -1 here means invalid port, not generic
    ''' failure.
    ''' </summary>
    Public Const RETURN_CODE_CONNECT_INVALID_PORT As Integer = -1
    Public Const RETURN_CODE_CONNECT_OPEN_COM_FAIL As Integer = -2
    Public Const RETURN_CODE_CONNECT_DEVICE_NOT_FOUND As Integer = -3
    Public Const RETURN_CODE_CONNECT_INVALID_CHANNEL As Integer = -4

    ' packet error return codes
    Public Const RETURN_CODE_RECEIVE_PACKET_SUCCESS As Integer = +1
    ''' <summary>
    ''' Receive-packet codes start at -2; -1 has no meaning in this group.
    ''' </summary>
    Public Const RETURN_CODE_RECEIVE_PACKET_TIMEOUT As Integer = -2
    Public Const RETURN_CODE_RECEIVE_PACKET_INVALID_DATA As Integer = -3
    Public Const RETURN_CODE_RECEIVE_PACKET_INVALID_CRC As Integer = -4

    ' ------------------------------------------------------------------------------------------------------------------
    ' following are the global constants used to reference their corresponding settings
    ' ------------------------------------------------------------------------------------------------------------------

    ' record types
    Public Const RECTYPE_CONNECT As String = "CONNECT"
    Public Const RECTYPE_SCHEDULER As String = "SCHEDULER"
    Public Const RECTYPE_TESTS As String = "TESTS"
    Public Const RECTYPE_REPORTS As String = "REPORTS"
    Public Const RECTYPE_DEBUG As String = "DEBUG"
    'in settings to store and read  to config.dat on first use
    Public Const RECTYPE_UPDATER As String = "UPDATER"
    Public Const RECTYPE_MODES As String = "MODES"
    Public Const RECTYPE_USERPREFS As String = "USERPREFS"

    ' field names
    Public Const FN_RECORD_TYPE As String = "RECTYP"
    ' site related: we use a dual naming standard so that future storage based on these attributes can match.
    '               this will avoid a lot of headaches when refactorng site file into XML (version 2... in time
    '               after this is deployed in GE030 project).
    Public Const FN_CLIENT As String = "CLIENT"
    Public Const FN_SITE_CODE As String = "SITECODE"
    Public Const FN_SITE_NAME As String = "SITENAME"
    Public Const FN_STATE As String = "STATE"
    Public Const FN_STREET As String = "STREET"
    Public Const FN_CITY As String = "CITY"
    Public Const FN_COUNTRY As String = "COUNTRY"
    Public Const FN_DATE_INSTALLATION As String = "DATEINST"

    Public Const FN_URL_UPDATER As String = "UPDAUTO"

    ' initialisation....
    Public Const FN_INIT As String = "INIT"
    Public Const FN_METER_NUMBER As String = "METERNUM"
    Public Const FN_METER_TYPE As String = "METERTYPE"
    Public Const FN_INDEX_TYPE As String = "INDEXTYPE"
    Public Const FN_INLINE_SERIAL As String = "INLINESERIAL"
    Public Const FN_PULSES_PER_REV As String = "PPR"
    Public Const FN_TELEMETRY As String = "TLMTRY"
    Public Const FN_TIME_NOW As String = "TIMENOW"
    Public Const FN_GPS_LATITUDE As String = "GPSLAT"
    Public Const FN_GPS_LONGITUDE As String = "GPSLNG"
    Public Const FN_TITLE As String = "TITLE"
    Public Const FN_FIRMWARE_VERSION As String = "FIRMVER"
    Public Const FN_DATE_BATTERY As String = "DATEBAT"
    Public Const FN_DATE_FACTORY As String = "DATEFCTRY"
    Public Const FN_DATE_NOW As String = "DATENOW"
    Public Const FN_WIDTH As String = "WIDTH"

    ' field names for devices

    ' field names for gensites and sites
    Public Const FN_PORT_EM_MODEM As String = "PORTEMMODEM"
    Public Const FN_BAUD_EM_MODEM As String = "BAUDEMMODEM"


    Public Const FN_GENSITE_PATH_DEVICES_LIST As String = "GSPATHDEVICESLIST"
    Public Const FN_GENSITE_PATH_APPDATA As String = "GSPATHAPPDATA"

    Public Const FN_GENSITE_COM_MODEM As String = "GSCOMMODEM"
    Public Const FN_GENSITE_GROUP_ID As String = "GSGID"
    Public Const FN_GENSITE_PROFILE_DATE As String = "GSDATEPRF"
    Public Const FN_GENSITE_PATH_EXCLUDE_DEVICES As String = "GSPATHEXDEV"

    ' field names in connectRS232
    Public Const FN_CONNECTION_CHANNEL As String = "CHANNEL"
    Public Const FN_COM_PORT_ZIGBEE As String = "COMZIG"
    Public Const FN_COM_CHANNEL As String = "COMCHN"
    Public Const FN_ZIG_CHANNEL As String = "ZIGCHN"
    Public Const FN_SELECT_DEVICE_AUTOMATICALLY As String = "SELDEVAUTO"

    ' field names in zigbee retry connection
    Public Const FN_ZIGBEE_PREV_CONNECT_DATE As String = "ZIGPREVCNCTDATE"
    Public Const FN_ZIG_PREV_CONNECT As String = "ZIGPREVCNCT"
    Public Const FN_ZIG_PREV_PORTS As String = "ZIGPREVPORTS"


    ' field names for report
    Public Const FN_TEST As String = "TST"
    Public Const FN_AUTO_CLOSE As String = "AUTOCLOSE"
    Public Const FN_PATH_SOURCE As String = "PATHSRC"
    Public Const FN_FILE_NAME_DEST As String = "FILEDEST"
    Public Const FN_PATH_ROOT As String = "PATHROOT"
    Public Const FN_PATH As String = "PATH"

    Public Const FN_CHK_LOG_RX As String = "LOGRX"
    Public Const FN_PATH_LOG_RX As String = "PATHLOGRX"
    Public Const FN_PATH_SITE_CLEAN As String = "PATHSITECLEAN"
    Public Const FN_PATH_SITE_CLEAN_WORKSPACE As String = "PATHSITECLEANWORKSPACE"

    ' new settings for associating device profile data with a report
    Public Const FN_REPORT_ASSOCIATIONS_PROFILE_DATA As String = "ASSOCRPTPRF"

    ' new setting to handle axis name modification per template so statistical analysis and graphs are more relevant to the profile data in question
    Public Const FN_PATH_TEMPLATE_EVENT As String = "PATHTMPLTEVENT"

    ' variables for the package exported for tests (legacy format)
    Public Const FN_PATH_REPORT_TEST_SOURCE_DATA As String = "PATHTSTSRCDATA"
    Public Const FN_PATH_REPORT_TEST_TEMPLATE As String = "PATHTSTTEMPLATE"

    ' new setting to save profile data to specific destination to feed the webherence tool easily.
    Public Const FN_PATH_DUPLICATE_PROFILE As String = "PATHDUPPROFILE"

    ' new setting to save the data as raw as possible (no header/footer/repair) to feed other webherence tools pre-preparation of production data.
    Public Const FN_PATH_DUPLICATE_RAW As String = "PATHDUPRAW"


    Public Const FN_AUTO_REFRESH As String = "AUTOREFRESH"

    ' specific config fields for a device
    Public Const FN_PROFILE_INTERVAL As String = "PROFINT"


    Public Const FN_SPECIAL_CONFIG_STRING As String = "SPCFG"

    Public Const FN_MODE_METER_READER As String = "METERREAD"


    '-----------------------------------------------------------------
    ' web site reporting
    '-----------------------------------------------------------------
    ' the fields below control how a site and its device are reported and provide
    ' the necessary field names used in report templates. These field names form a
    ' XML element (tag and value). 
    Public Const FILE_TITLE_TEMPLATE_PRO_FORMAT As String = "PRO format"
    Public Const FILE_TITLE_TEMPLATE_PRO_FORMAT_CH2 As String = "PRO format 909 CH2" ' for LPG display, when primary measurand is flow
    Public Const FILE_TITLE_TEMPLATE_GASEXPLORER_FORMAT As String = "GasExplorer format"
    Public Const FILE_TITLE_TEMPLATE_GMTALKDOS_FORMAT As String = "GMTalkDOS format"
    Public Const FILE_TITLE_TEMPLATE_GMTALKWIN_FORMAT As String = "GMTalkWin format"
    Public Const FILE_TITLE_TEMPLATE_GMTALKWIN_FORMAT_909CH2 As String = "GMTalkWin format 909 CH2"

    ' ------------------------------------------------------------------------------------------------------------------
    ' timeout values
    Public Const TIMEOUT_ECHO_CARRIAGE_RETURN As Single = 3.0!
    Public Const TIMEOUT_FIRST_RESPONSE As Single = 5.0! ' assume communication channel inactive... target is responsive on busy communications stream
    Public Const TIMEOUT_NO_RESPONSE As Single = 10.0! ' no response from target, could be the program target during firmware update windows
    Public Const TIMEOUT_DEVICE_RESPONSE As Single = 20.0! ' firmware in the psi is very busy and flushing only one line at all hours of the day... just never stop...
    Public Const TIMEOUT_DEVICE_BUSY As Single = 30.0! ' VDS needs to repetively process scheduler task data e.g. compressing profile (the latter is designed to speed up the generation of reports that are updated with each powered-up transmission)
    Public Const MIN_TIMEOUT_WATCHDOG_INACTIVITY As Single = 120.0! ' set for a device that is super super slow...

    ' ------------------------------------------------------------------------------------------------------------------
    ' timing details
    Public Const TIMEOUT_WATCHDOG_ABORT As Double = 60.0 ' this is how long the watchdog gives the program to abort and run other commands before rebooting the machine on freeze

    ' ------------------------------------------------------------------------------------------------------------------
    ' baud rate setting management

    ' ------------------------------------------------------------------------------------------------------------------
    ' constants for communication end points
    Public Const CMD_DELIMITER As String = "|"      ' used for INI files and search strings
    Public Const RSP_DELIMITER As String = "|"
    Public Const STR_BETA As String = " (beta)" ' this set against the drivers title

    ' constants for text
    ' - VDS3000 input / output
    Public Const STR_EOT As String = Chr(CHAR_EOT) ' used to break up a response packet in VDS3000 (abnormal device behaviour)
    Public Const STR_PROMPT As String = ">" ' this doesnt use a CHR_ char character because it's ACII and we have our own termination char CHR_PROMPT_MASTER or _SLAVE
    ''' <summary>
    ''' Three characters: CR, LF and "&gt;". A "&gt;" inside a line does not match; only one that
    ''' follows a line break does.
    ''' </summary>
    Public Const STR_RESPONSE_END As String = vbCrLf & STR_PROMPT ' not a prompt, but a flag to indicated the end of a response from a device

    ' - status report codes
    Public Const STR_SUCCESS As String = "SUCCESS:"
    ''' <summary>
    ''' The colon is part of the prefix, so "SUCCESS" alone does not match.
    ''' </summary>
    Public Const STR_FAIL As String = "FAIL:"

    ' - text on buttons that requires to be translated in interface class so it's accordingly toggled when a task is running
    Public Const STR_BTN_CONNECT As String = "Connect"
    Public Const STR_BTN_DISCONNECT As String = "Disconnect"
    Public Const STR_BTN_CANCEL As String = "Cancel"

    ' - connection channel strings
    Public Const STR_CONCHN_RS232 As String = "RS232"
    Public Const STR_CONCHN_MODEM As String = "MODEM"
    Public Const STR_CONCHN_ZIGBEE As String = "ZIGBEE"

    ''' <summary>
    ''' Same character as STR_NOT, so a leading "!" test for one also matches the other.
    ''' </summary>
    Public Const STR_DISABLE As String = "!" ' used to comment variables in config file -- ensure it doesnt see light of day in SandiaCommand() or else it can never be disabled
    Public Const STR_NONE As String = "<none>" ' this must remain displayable in the combo box on RS232 tab
    ''' <summary>
    ''' Record lookups ignore case, so "&lt;DEFAULT&gt;" is treated the same as this value.
    ''' </summary>
    Public Const STR_DEFAULT As String = "<default>" ' default NOTE: This is often referred in record handling data structure which is NOT CASE SENSITIVE

    ' - serial change enable flag
    Public Const STR_DEVICE_FORMAT As String = "Device format" ' moved into constants because it needed to be checked against whilst loading a FTX template (CFileStructDownloadText class) and I created this class to be usable autonomously (outside of modGlobal) so it could be repurposed.
    Public Const STR_SERIAL_CHANGE_ENABLED As String = "SERIAL_CHANGE_ENABLED" ' Lists the serial numbers that association with a site could be changed, because some people change their devices regularly.

    ' - flag prefixes
    Public Const STR_NOT As String = "!" ' remember to reference STR_NOT as a CHR_STX in TextProtocal element level flag char value

    ' - constants for text
    Public Const CHR_PLUS_MINUS As Char = "±"c ' ALT 0177

    ' - Automatic operations

    ' - initialisation
    Public Const STR_INITIALISING As String = "INITIALISING"

    ' - return info
    Public Const STR_CANCEL_DOWNLOAD As String = "CANCEL_DOWNLOAD"
    Public Const STR_COMPLETE As String = "Complete"

    ' ------------------------------------------------------------------------------------------------------------------
    ' treeview Site File Node & Child Node text
    Public Const STR_NODE_NAME_SITES As String = "Site files" ' shown to the user in the Navigation Window, each user can customise this

    ' ------------------------------------------------------------------------------------------------------------------
    ' tree view keys
    Public Const KEY_NAV_CONNECT As String = "connect"

    ' ------------------------------------------------------------------------------------------------------------------
    ' combo box zigbee donglename to detect with still in progress (so the call to SerialPort.GetPortNames doesn't hang)

    ' combo box zigbee dongle to detect when none has been detected

    ' combo box zigbee donglename to detect (once completed)

    ' ------------------------------------------------------------------------------------------------------------------
    ' tab control constants
    Public Const TAB_INDEX_CON_ZIGBEE As Integer = 0
    Public Const TAB_INDEX_CON_RS232 As Integer = 1
    Public Const TAB_INDEX_CON_MODEM As Integer = 2
    Public Const TAB_INDEX_CON_NETWORK As Integer = 3

    ' tab control constants
    Public Const TAB_INDEX_FILES As Integer = 0
    Public Const TAB_INDEX_SCHEDULER As Integer = 1

    ' first tab of these sets of tabs is reserved for download all
    Public Const TAB_INDEX_DOWNLOAD_ALL As Integer = 0
    Public Const TAB_INDEX_DOWNLOAD_PROFILE As Integer = 1
    Public Const TAB_INDEX_DOWNLOAD_EVENT_LOG As Integer = 2
    Public Const TAB_INDEX_DOWNLOAD_ALARMS_STATUS As Integer = 3

    ' ------------------------------------------------------------------------------------------------------------------
    ' navitagion window image indexing
    Public Const INDEX_NAV_IMG_CONTAINER As Integer = 0
    Public Const INDEX_NAV_IMG_PAGE As Integer = 1
    Public Const INDEX_NAV_IMG_WINDOW As Integer = 2
    Public Const INDEX_NAV_IMG_ACTION As Integer = 3
    Public Const INDEX_NAV_IMG_CHKBOX_FALSE As Integer = 4
    Public Const INDEX_NAV_IMG_CHKBOX_TRUE As Integer = 5
    Public Const INDEX_NAV_IMG_DEVICE As Integer = 6
    Public Const INDEX_NAV_IMG_REPORT As Integer = 7
    Public Const INDEX_NAV_IMG_REPORT_PRF As Integer = 8
    Public Const INDEX_NAV_IMG_REPORTS As Integer = 9
    Public Const INDEX_NAV_IMG_FOLDER As Integer = 10
    Public Const INDEX_NAV_IMG_ALARM As Integer = 11

    ' ------------------------------------------------------------------------------------------------------------------
    ' context indices to choose correct field pointers for download & upload context command combo box filling before we have a device object
    Public Const CONTEXT_DOWNLOAD_ALL As Integer = 0
    Public Const CONTEXT_DOWNLOAD_PROFILE As Integer = 1
    Public Const CONTEXT_DOWNLOAD_EVENT As Integer = 2
    Public Const CONTEXT_DOWNLOAD_ALARM_STATUS As Integer = 3

    ' ------------------------------------------------------------------------------------------------------------------
    ' ascii management
    Public Const CHAR_NULL As Byte = 0
    Public Const CHAR_SOH As Byte = 1
    Public Const CHAR_SUB As Byte = 26
    ''' <summary>
    ''' Same value as CHAR_SUB (26), so a test against one also matches the other.
    ''' </summary>
    Public Const CHAR_PAD As Byte = 26  ' used as a padding character (if needed) after the data bytes and before the crc
    Public Const CHAR_EOT As Byte = 4
    Public Const CHAR_ESC As Byte = 27
    Public Const CHAR_CAN As Byte = 24
    Public Const CHAR_ENQ As Byte = 5
    Public Const CHAR_ACK As Byte = 6
    Public Const CHAR_NAK As Byte = 21
    Public Const CHAR_DEG As Byte = 248
    Public Const CHAR_PREAMBLE As Byte = 255

    ' ------------------------------------------------------------------------------------------------------------------
    ' a special date used to indicate a date variable is initialised with an default invalidated date

    ' ------------------------------------------------------------------------------------------------------------------
    ' regx pattern definitions for VDS.
#If DEBUG Then
    '  this is the same as the VB6 version
    Public Const VDS_PATTERN_DEVICE_INFO As String = "\[(?<title>[^\s]+)\s+v(?<version>\d+\.\d+)\];\s*SN=(?<serialnumber>\w*\d+)(;\s*P=(?<protocol>\d+))?"
#Else

    ''' <summary>
    ''' Named groups: title is a run of non-space characters, version is digits, a dot and digits,
    ''' serialnumber is word characters ending in a digit, and the "; P=&lt;digits&gt;" protocol
    ''' part is optional. For example, "[ABC v1.23]; SN=X45; P=2" gives title "ABC", version "1.23",
    ''' serialnumber "X45" and protocol "2". Without the P part the protocol group is empty but the
    ''' match still succeeds. The DEBUG and release branches hold identical text, so a change must
    ''' be made in both.
    ''' </summary>
    Public Const VDS_PATTERN_DEVICE_INFO As String = "\[(?<title>[^\s]+)\s+v(?<version>\d+\.\d+)\];\s*SN=(?<serialnumber>\w*\d+)(;\s*P=(?<protocol>\d+))?"
#End If

    ' ------------------------------------------------------------------------------------------------------------------
    ' test constants
    Public Const TEST_CODE_EMAIL As String = "EMAIL"
    Public Const TEST_CODE_SMS As String = "SMS"
    Public Const TEST_CODE_RTS As String = "RTS"

    ' ------------------------------------------------------------------------------------------------------------------
    ' treeview device file image constants
    Public Const IMAGE_INDEX_FOLDER As Integer = 10
    Public Const IMAGE_INDEX_FOLDER_DATA As Integer = 9
    Public Const IMAGE_INDEX_DEVICE As Integer = 6
    Public Const IMAGE_INDEX_PROFILE_DATA As Integer = 8
    Public Const IMAGE_INDEX_EVENT_LOG As Integer = 7
    ''' <summary>
    ''' Shares image 7 with IMAGE_INDEX_EVENT_LOG, so calibration and event log nodes show the same
    ''' icon. The values in this group repeat the INDEX_NAV_IMG_* numbers: folder 10, data folder 9,
    ''' device 6, profile 8, event log 7, alarm 11. Both sets must follow the order of the same
    ''' image list.
    ''' </summary>
    Public Const IMAGE_INDEX_CALIBRATION As Integer = 7
    Public Const IMAGE_INDEX_ALARM As Integer = 11

    ' ------------------------------------------------------------------------------------------------------------------
    ' Windows 1252 encoding
    ' https://en.wikipedia.org/wiki/Windows-1252
    ' Used in Device data for the 0-4 & 7-9 fields
    ' String containing device name & model// has breaks "|" has to be split off the uses break chrs as the first char +
    ' the set of break chars is any char less than 32 (minus 32). Note: field 5 may be empty
    Public Const BREAK_CHAR As String = "|"

    ' ------------------------------------------------------------------------------------------------------------------
    ' device types and names
    Public Const STR_DEVICE_TYPE_UNKNOWN As String = "?"
    Public Const STR_DEVICE_NAME_3000 As String = "VDS3000"

    ' time conversions
    Public Const SECONDS_PER_MINUTE As Double = 60
    Public Const SECONDS_PER_HOUR As Double = 3600

    ' device titles
    Public Const TITLE_DEVICE_VDS3000 As String = "VDS3000"
    Public Const TITLE_DEVICE_GVDS_846 As String = "GVDS846"
    Public Const TITLE_DEVICE_GVDS_845 As String = "GVDS845"

    Public Const TASK_POPULATE_CONFIG_ENTRY As String = "TASK_POPULATE_CONFIG_ENTRY"
    ''' <summary>
    ''' 69 characters: 26 lower-case and 26 upper-case letters, 10 digits, and ". _ [ ( space ) ]".
    ''' "-" and "/" are not in the set, so "VDS 3000 [A1]" uses only listed characters while
    ''' "VDS-3000" does not.
    ''' </summary>
    Public Const VALID_DEVICE_CHARACTERS As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789._[( )]"

    ' data streaming limits (seconds)
    Public Const MIN_TOTAL_SECONDS_PROFILER_DATA_STREAMING As Double = 120
    Public Const MIN_TOTAL_SECONDS_DATA_STREAMING_INTERVAL As Double = 120
    Public Const MAX_TOTAL_SECONDS_DATA_STREAMING_INTERVAL As Double = 86400

    ' temperature conversion
    Public Const DEG_C_TO_K As Double = 273.15

#End Region ' GlobalConstants

#Region "GlobalAPIs"

    ' ------------------------------------------------------------------------------------------------------------------
    Public Declare Function AttachConsole Lib "kernel32.dll" (ByVal dwProcessId As Integer) As Boolean

    ' ------------------------------------------------------------------------------------------------------------------
    Public Declare Function FreeConsole Lib "kernel32.dll" () As Boolean

    ' ------------------------------------------------------------------------------------------------------------------
    Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As IntPtr) As Integer

    ' ------------------------------------------------------------------------------------------------------------------
    Public Declare Function ShowWindow Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal flags As ShowWindowEnum) As Integer

#End Region ' GlobalApis

#Region "GlobalVariables"

#Region "Variables:Declarations"

    ' ------------------------------------------------------------------------------------------------------------------
    ' Application flag to tell if first time initialisation fails, and in fact show the application's home page

    ' ------------------------------------------------------------------------------------------------------------------
    ' command line flag configuration

    ' ------------------------------------------------------------------------------------------------------------------
    ' interface colour text schemes


    ' ------------------------------------------------------------------------------------------------------------------
    ' variables used for global type information

    ' ------------------------------------------------------------------------------------------------------------------
    ' ascii encoding object used when writing or reading

    ' ------------------------------------------------------------------------------------------------------------------
    ' log console public object creation

    ' ------------------------------------------------------------------------------------------------------------------
    ' watchdog inactivity thread

    ' String.CMP call needs to be called separately as the VB IF statement evaluates all elements on IF STATEMENT instead of just the required
    ' until the command is invalidated

    ' ------------------------------------------------------------------------------------------------------------------

    ' QaAlert digital supervision

    ' navigation tree property manager used as global to capture all events avoiding the shift focus from textboxes

#Region "Variables---ProjectSpecific"

    ' ------------------------------------------------------------------------------------------------------------------

#End Region ' Variables---ProjectSpecific


    ' ------------------------------------------------------------------------------------------------------------------
    ' page identifiers
    Public Const PID_CONNECT As String = "CONNECT"
    Public Const PID_DOWNLOAD As String = "DOWNLOAD"
    Public Const PID_CONFIGURATION As String = "CONFIG"
    Public Const PID_ALARMSTATUS As String = "ALARMSTATUS"
    Public Const PID_CONFIGGASEXPLORER As String = "CONFIGGASEXPLORER"
    Public Const PID_HELP As String = "HELP"
    Public Const PID_DEBUG As String = "_Debug"

    ' ------------------------------------------------------------------------------------------------------------------
    ' modem attempts
    Public Const MAX_ATTEMPTS_GET_MODEM_STATE As Integer = 3
    Public Const MAX_ATTEMPTS_SET_MODEM_STATE As Integer = 2
    Public Const MAX_ATTEMPTS_GET_MODEM_SIGNAL_STRENGTH As Integer = 1

    ' ------------------------------------------------------------------------------------------------------------------
    ' paths
    Public PathDefaultTemplate As String

    ' ------------------------------------------------------------------------------------------------------------------
    ' settings records
    Public SettingsConnectTextRecord As CTextRecord
    Public SettingsTestsTextRecord As CTextRecord
    Public SettingsReportsRecord As CTextRecord
    Public SettingsDebugRecord As CTextRecord
    Public SettingsUpdaterRecord As CTextRecord


    ' ------------------------------------------------------------------------------------------------------------------
    ' device objects
    Public Calibration As CCalibration

    ' ------------------------------------------------------------------------------------------------------------------
    ' file dialogs

    ' ------------------------------------------------------------------------------------------------------------------
    ' status messages

    ' ------------------------------------------------------------------------------------------------------------------
    ' configuration export
    Public export_config_mode As Boolean

    ' ------------------------------------------------------------------------------------------------------------------
    ' automatic operations

    ' ------------------------------------------------------------------------------------------------------------------
    ' console output

    ' ------------------------------------------------------------------------------------------------------------------
    ' communication debug logs

    ' ------------------------------------------------------------------------------------------------------------------
    ' state flags


    ' ------------------------------------------------------------------------------------------------------------------
    ' watchdog and not responding dialog


    ' ------------------------------------------------------------------------------------------------------------------
    ' profiler
    Public globalProfiler As CProfiler
    ''' <summary>
    ''' Integer fields start at 0, so every PROFID_* holds the same id until assigned.
    ''' </summary>
    Public PROFID_WAIT_OTHER_THREADS As Integer
    Public PROFID_SEND_OVERALL_START As Integer
    Public PROFID_SEND_OVERALL_END As Integer
    Public PROFID_SEND As Integer
    Public PROFID_SEND_END As Integer
    Public PROFID_ZIGBEE_START_1 As Integer
    Public PROFID_ZIGBEE_SEND_1 As Integer
    Public PROFID_ZIGBEE_RESPONSE_1 As Integer
    Public PROFID_ZIGBEE_START_2 As Integer
    Public PROFID_ZIGBEE_SEND_2 As Integer
    Public PROFID_ZIGBEE_RESPONSE_2 As Integer
    Public PROFID_ZIGBEE_START_3 As Integer
    Public PROFID_ZIGBEE_SEND_3 As Integer
    Public PROFID_ZIGBEE_RESPONSE_3 As Integer


#End Region ' Variables:Declarations

#End Region ' GlobalVariables

End Module
