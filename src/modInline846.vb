' Defines the numeric command codes, field type codes and unit codes used with an 846 device
' through the shared Inline846 object, and keeps a module-wide list of configuration entries for
' the configuration grid. LoadConfigInline846 rebuilds that list from a fixed table, adds one list
' view row per entry and queues a TASK_POPULATE_CONFIG_ENTRY task for each entry index.
' EditConfigInline846 later finds an entry by its row, writes a new value to the device and queues
' the same task again so the row is refreshed. Both methods need Inline846 to hold an instance,
' and both rely on the entry index being the link between an entry, its row and its queued task.
' GetProfileIntervalCombinationData846 separately fills a caller's structure with the column
' layout of profile interval data.
Option Strict Off
Option Explicit On


Module modInline846

    '///////////////////////////////////////////////////////////////////////////////
    '	Module 'modInline846'
    '
    '	Module containing data structures and methods for Instromet Inline 846
    '//////////////////////////////////////////////////////////////////////////////   	

#Region "Constants"

    ' Power Up structure
    Public Const C_INSTR As UShort = &H400S
    Public Const C_MODEL As UShort = &H401S
    Public Const C_PROTO As UShort = &H402S
    Public Const C_VER As UShort = &H403S
    Public Const C_SERL As UShort = &H404S
    Public Const C_METERID As UShort = &H405S
    Public Const C_SVNVER As UShort = &H406S
    Public Const C_SVNCOM As UShort = &H407S
    Public Const C_PLUGIN As UShort = &H408S
    Public Const C_OPTION As UShort = &H409S

    ' Meter Identification structure
    Public Const C_NAME As UShort = &H410S
    Public Const C_ADDR1 As UShort = &H411S
    Public Const C_ADDR2 As UShort = &H412S

    ' Password Access 
    Public Const C_PSWD As UShort = &H420S
    Public Const C_PASS1 As UShort = &H421S
    Public Const C_PASS2 As UShort = &H422S
    Public Const C_PASS3 As UShort = &H423S
    Public Const C_PASS4 As UShort = &H424S
    Public Const C_UADDR As UShort = &H430S

    ' Comms Port data commands
    Public Const C_BAUD As UShort = &H431S
    Public Const C_BAUD2 As UShort = &H432S
    Public Const C_BAUD3 As UShort = &H433S

    ' System Sleep/Wake
    Public Const C_WAKE As UShort = &H439S
    Public Const C_SLEEP As UShort = &H43AS

    ' dynamic RTC commands
    Public Const C_TIME As UShort = &H440S           ' Y:Y:Y:Y:M:M:D:D-H:H:M:M:S:S::::
    Public Const C_TIMEZ As UShort = &H443S

    ' Static RTC adjustments
    Public Const C_RTC_TRIM As UShort = &H449S
    Public Const C_RTC_CLEN As UShort = &H44AS
    Public Const C_LAST_TIME As UShort = &H44CS

    ' LCD
    Public Const C_CONTRAST As UShort = &H450S

    ' Processor Part Numbers   
    Public Const C_CPU_FAMILY As UShort = &H460S
    Public Const C_CPU_DEVICE As UShort = &H461S
    Public Const C_CPU_MASKSET As UShort = &H462S
    Public Const C_CPU_PARTID As UShort = &H463S

    ' Boot Version
    Public Const C_BOOT_TBL_VER As UShort = &H470S
    Public Const C_BOOT_VERSION As UShort = &H471S
    Public Const C_BOOT_SVN As UShort = &H472S
    Public Const C_BOOT_SERIAL As UShort = &H473S
    Public Const C_BOOT_PCB_NAME As UShort = &H474S
    Public Const C_BOOT_PCB_ID As UShort = &H475S
    Public Const C_BOOT_SOFTWARE_ID As UShort = &H476S
    Public Const C_BOOT_SOFTWARE_MASK As UShort = &H477S
    Public Const C_BOOT_OSC_FREQ As UShort = &H478S

    ' Application Version
    Public Const C_PCB_ID As UShort = &H47AS
    Public Const C_SOFTWARE_ID As UShort = &H47BS
    Public Const C_SOFTWARE_MASK As UShort = &H47CS
    Public Const C_REQ_BOOT_VER As UShort = &H47DS
    Public Const C_OSC_FREQ As UShort = &H47ES
    Public Const C_BUS_FREQ As UShort = &H47FS

    'EEProm and Flash
    Public Const C_FF_READ As UShort = &H480S
    Public Const C_FF_SIZE As UShort = &H481S
    Public Const C_FF_WSIZE As UShort = &H482S
    Public Const C_FF_ALIGN As UShort = &H483S
    Public Const C_FF_ERASE As UShort = &H484S
    Public Const C_FF_BASE As UShort = &H485S
    Public Const C_FF_TYPE As UShort = &H486S
    Public Const C_FF_END_ADDR As UShort = &H487S
    Public Const C_FF_PROG As UShort = &H488S
    Public Const C_FF_VERIFY As UShort = &H489S

    Public Const C_EEP_READ As UShort = &H490S
    Public Const C_EEP_WSIZE As UShort = &H492S
    Public Const C_EEP_ALIGN As UShort = &H493S
    Public Const C_EEP_BASE As UShort = &H495S
    Public Const C_EEP_TYPE As UShort = &H496S
    Public Const C_EEP_DEV As UShort = &H497S
    Public Const C_EEP_VER1 As UShort = &H498S
    Public Const C_EEP_SIZE1 As UShort = &H499S
    Public Const C_EEP_VER2 As UShort = &H49AS
    Public Const C_EEP_SIZE2 As UShort = &H49BS
    Public Const C_EEP_SIZE As UShort = &H49CS


    ' Datalog Configuration  
    ' debug data log
    Public Const C_DLFMT As UShort = &H500S
    Public Const C_DLOG As UShort = &H501S
    Public Const C_NDLOG As UShort = &H502S
    Public Const C_RDLOG As UShort = &H503S
    Public Const C_UPDLOG As UShort = &H504S
    Public Const C_UPD_SEC As UShort = &H508S

    ' exception data log 
    Public Const C_ELFMT As UShort = &H520S
    Public Const C_ELOG As UShort = &H521S
    Public Const C_NELOG As UShort = &H522S
    Public Const C_RELOG As UShort = &H523S

    ' standing alarm log structure
    Public Const C_ALFMT As UShort = &H540S
    Public Const C_ALOG As UShort = &H541S
    Public Const C_NALOG As UShort = &H542S
    Public Const C_RALOG As UShort = &H543S
    Public Const C_UPALOG As UShort = &H544S
    Public Const C_ALNAME As UShort = &H545S
    Public Const C_A_UPD_SEC As UShort = &H548S

    ' multiple command structure
    Public Const C_RMULTI As UShort = &H610S
    Public Const C_MLT_CNT As UShort = &H611S
    Public Const C_GETCMDS As UShort = &H612S
    Public Const C_CMDINFO As UShort = &H613S
    Public Const C_RMEM As UShort = &H621S
    Public Const C_RSFLASH As UShort = &H622S
    Public Const C_RFRAM As UShort = &H623S

    ' Periodic Readings Priority - None Alm
    Public Const C_PRI_1 As UShort = &H800S
    Public Const C_PRI_2 As UShort = &H801S
    Public Const C_PRI_3 As UShort = &H802S
    Public Const C_PRI_4 As UShort = &H803S
    Public Const C_PRI_5 As UShort = &H804S
    Public Const C_PRI_6 As UShort = &H805S

    ' Periodic Readings Priority - None Alm
    Public Const C_PR_N_1 As UShort = &H900S
    Public Const C_PR_N_2 As UShort = &H901S
    Public Const C_PR_N_3 As UShort = &H902S
    Public Const C_PR_N_4 As UShort = &H903S
    Public Const C_PR_N_5 As UShort = &H904S
    Public Const C_PR_N_6 As UShort = &H905S

    ' Modem Commands
    Public Const C_M_INIT As UShort = &H2004S     ' M:I::::::::::::::::
    Public Const C_M_DIAL As UShort = &H2005S     ' M:D:N:U::::::::::::
    Public Const C_M_HUP As UShort = &H2006S      ' M:H::::::::::::::::
    Public Const C_PHONE_1 As UShort = &H2007S

    ' Instantaneous Data Structure
    Public Const C_PRES As UShort = &H4000S
    Public Const C_AUXPRS As UShort = &H4001S
    Public Const C_TEMP As UShort = &H4002S
    Public Const C_CASETMP As UShort = &H4003S
    Public Const C_CVOL As UShort = &H4005S
    Public Const C_UVOL As UShort = &H4007S
    Public Const C_CVOLREM As UShort = &H4009S
    Public Const C_UVOLREM As UShort = &H400BS

    Public Const C_WTIME As UShort = &H4010S
    Public Const C_STIME As UShort = &H4011S
    Public Const C_WPLSE As UShort = &H4012S
    Public Const C_WPPCT As UShort = &H4013S

    Public Const C_FPV As UShort = &H4020S
    Public Const C_PFCTR As UShort = &H4021S
    Public Const C_TFCTR As UShort = &H4022S
    Public Const C_FPVTYPE As UShort = &H4023S

    Public Const C_IMULT As UShort = &H4030S
    Public Const C_IDIVD As UShort = &H4032S
    Public Const C_CFCTR As UShort = &H4034S

    Public Const C_MHDV As UShort = &H4040S
    Public Const C_PHDV As UShort = &H4041S
    Public Const C_MDDV As UShort = &H4042S
    Public Const C_PDDV As UShort = &H4043S
    Public Const C_MHDT As UShort = &H4044S
    Public Const C_PHDT As UShort = &H4045S
    Public Const C_MDDT As UShort = &H4046S
    Public Const C_PDDT As UShort = &H4047S
    Public Const C_CHOUR As UShort = &H4048S
    Public Const C_CDAY As UShort = &H4049S
    Public Const C_DAYHR As UShort = &H404AS
    Public Const C_FLOWRATE As UShort = &H404BS
    Public Const C_FLOWTIME As UShort = &H404CS
    Public Const C_PWRFAIL As UShort = &H404DS

    ' Calculation Factor Results
    Public Const C_SG As UShort = &H4050S
    Public Const C_CO2 As UShort = &H4051S
    Public Const C_N As UShort = &H4052S


    'Calcuate FPV Operating Condition
    Public Const C_BPRES As UShort = &H4053S
    Public Const C_BTEMP As UShort = &H4054S
    Public Const C_GAUGE As UShort = &H4055S

    Public Const C_PUNITS As UShort = &H4060S
    Public Const C_TUNITS As UShort = &H4061S
    Public Const C_VUNITS As UShort = &H4062S
    Public Const C_UVSCALE As UShort = &H4063S
    Public Const C_CVSCALE As UShort = &H4064S
    Public Const C_DFLT_DSP As UShort = &H4065S
    Public Const C_DSP_SEQ As UShort = &H4066S

    Public Const C_BATV As UShort = &H406AS
    Public Const C_EXTV As UShort = &H406BS
    Public Const C_IOT As UShort = &H406CS
    Public Const C_COP As UShort = &H406DS
    Public Const C_RSTMDM As UShort = &H4070S
    ' delta volume
    Public Const C_DLY_UVOL As UShort = &H4072S
    Public Const C_DLY_CVOL As UShort = &H4073S
    Public Const C_DLY_TIME As UShort = &H4076S

    ' Transducer Compensation Factors
    Public Const C_P_COMP As UShort = &H407FS
    Public Const C_PSERNUM As UShort = &H4080S
    Public Const C_PGAIN_0 As UShort = &H4081S
    Public Const C_PGAIN_1 As UShort = &H4082S
    Public Const C_PGAIN_2 As UShort = &H4083S
    Public Const C_PGAIN_3 As UShort = &H4084S
    Public Const C_PGAIN_4 As UShort = &H4085S
    Public Const C_PGAIN_5 As UShort = &H4086S
    Public Const C_PZERO_0 As UShort = &H4087S
    Public Const C_PZERO_1 As UShort = &H4088S
    Public Const C_PZERO_2 As UShort = &H4089S
    Public Const C_PZERO_3 As UShort = &H408AS
    Public Const C_PZERO_4 As UShort = &H408BS
    Public Const C_PZERO_5 As UShort = &H408CS

    ' Calibration Constants
    Public Const C_CAL_PRS1 As UShort = &H408DS
    Public Const C_CAL_PRS2 As UShort = &H408ES
    Public Const C_CAL_AUX1 As UShort = &H408FS
    Public Const C_CAL_AUX2 As UShort = &H4090S
    Public Const C_CAL_TMP1 As UShort = &H4091S
    Public Const C_CAL_TMP2 As UShort = &H4092S
    Public Const C_CAL_AMB1 As UShort = &H4093S
    Public Const C_CAL_AMB2 As UShort = &H4094S

    ' Alarm Monitoring
    Public Const C_M_PRES As UShort = &H4095S
    Public Const C_M_TEMP As UShort = &H4096S
    Public Const C_M_CASE As UShort = &H4097S
    Public Const C_M_FPV As UShort = &H4098S
    Public Const C_M_AUXPRES As UShort = &H4099S

    Public Const C_A_PRES As UShort = &H409AS
    Public Const C_A_TEMP As UShort = &H409BS
    Public Const C_A_CASE As UShort = &H409CS
    Public Const C_A_FPV As UShort = &H409DS
    Public Const C_A_AUXPRES As UShort = &H409ES

    Public Const C_PLSRTE As UShort = &H40AAS

    ' ADC offset calibration
    Public Const C_CVOSF As UShort = &H40ABS
    Public Const C_UVOSF As UShort = &H40ACS
    Public Const C_PVOSF As UShort = &H40ADS

    Public Const C_BATSTS As UShort = &H40B0S
    Public Const C_EXTPWR As UShort = &H40B1S

    ' Premier Comms
    Public Const C_PH_ENABLE As UShort = &H40BCS
    Public Const C_PH_LATCH As UShort = &H40BDS
    Public Const C_PH_STATE As UShort = &H40BES
    Public Const C_PH_STS As UShort = &H40C0S
    Public Const C_PH_COUNT As UShort = &H40C1S
    Public Const C_PH_TIME As UShort = &H40C2S
    Public Const C_FREZ_TMR As UShort = &H40C3S
    Public Const C_UV_RESLN As UShort = &H40C4S
    Public Const C_CV_RESLN As UShort = &H40C5S
    Public Const C_PH_PORT As UShort = &H40C6S
    Public Const C_PH_RTRY_CNT As UShort = &H40C7S
    Public Const C_PH_RTRY_DLY As UShort = &H40C8S
    Public Const C_PH_TEST As UShort = &H40C9S
    Public Const C_PH_RESET As UShort = &H40CAS

    ' Live Analog Inputs
    Public Const AV_HPRES As UShort = &H4200S
    Public Const AV_LPRES As UShort = &H4201S
    Public Const AV_HTEMP As UShort = &H4202S
    Public Const AV_LTEMP As UShort = &H4203S
    Public Const AV_HTMP2 As UShort = &H4204S
    Public Const AV_LTMP2 As UShort = &H4205S
    Public Const AV_HFLOW As UShort = &H4206S
    Public Const AV_LFLOW As UShort = &H4207S
    Public Const AV_BAT_TMR As UShort = &H4208S
    Public Const AV_BAT_LOW As UShort = &H420AS
    Public Const AV_HPRS2 As UShort = &H420BS
    Public Const AV_LPRS2 As UShort = &H420CS

    ' Current
    Public Const AC_HPRES As UShort = &H4220S
    Public Const AC_LPRES As UShort = &H4221S
    Public Const AC_HTEMP As UShort = &H4222S
    Public Const AC_LTEMP As UShort = &H4223S
    Public Const AC_HTMP2 As UShort = &H4224S
    Public Const AC_LTMP2 As UShort = &H4225S
    Public Const AC_HFLOW As UShort = &H4226S
    Public Const AC_LFLOW As UShort = &H4227S
    Public Const AC_BAT_TMR As UShort = &H4228S
    Public Const AC_BAT_EXP As UShort = &H4229S
    Public Const AC_BAT_LOW As UShort = &H422AS
    Public Const AC_HPRS2 As UShort = &H422BS
    Public Const AC_LPRS2 As UShort = &H422CS

    ' Standing Alarms
    Public Const AS_HPRES As UShort = &H4240S
    Public Const AS_LPRES As UShort = &H4241S
    Public Const AS_HTEMP As UShort = &H4242S
    Public Const AS_LTEMP As UShort = &H4243S
    Public Const AS_HTMP2 As UShort = &H4244S
    Public Const AS_LTMP2 As UShort = &H4245S
    Public Const AS_HFLOW As UShort = &H4246S
    Public Const AS_LFLOW As UShort = &H4247S
    Public Const AS_BAT_TMR As UShort = &H4248S
    Public Const AS_BAT_EXP As UShort = &H4249S
    Public Const AS_BAT_LOW As UShort = &H424AS
    Public Const AS_HPRS2 As UShort = &H424BS
    Public Const AS_LPRS2 As UShort = &H424CS

    ' Total
    Public Const AT_HPRES As UShort = &H4260S
    Public Const AT_LPRES As UShort = &H4261S
    Public Const AT_HTEMP As UShort = &H4262S
    Public Const AT_LTEMP As UShort = &H4263S
    Public Const AT_HTMP2 As UShort = &H4264S
    Public Const AT_LTMP2 As UShort = &H4265S
    Public Const AT_HFLOW As UShort = &H4266S
    Public Const AT_LFLOW As UShort = &H4267S
    Public Const AT_BAT_TMR As UShort = &H4268S
    Public Const AT_BAT_EXP As UShort = &H4269S
    Public Const AT_BAT_LOW As UShort = &H426AS
    Public Const AT_HPRS2 As UShort = &H426BS
    Public Const AT_LPRS2 As UShort = &H426CS
    ' Battery and Power Control
    Public Const C_ALMRST As UShort = &H4280S
    Public Const C_BAT_CHG As UShort = &H4281S
    Public Const C_BAT_USE As UShort = &H4283S
    Public Const C_PWCTL1 As UShort = &H4290S
    Public Const C_PWCTL2 As UShort = &H4291S
    Public Const C_PWCTL3 As UShort = &H4292S
    Public Const C_PWCTL4 As UShort = &H4293S

    ' Analog/Analogue Input Calibration 
    Public Const C_P1_GAIN As UShort = &H42A0S
    Public Const C_P1_ZERO As UShort = &H42A1S
    Public Const C_P1_G_ADC As UShort = &H42A2S
    Public Const C_P1_Z_ADC As UShort = &H42A3S
    Public Const C_P2_GAIN As UShort = &H42A4S
    Public Const C_P2_ZERO As UShort = &H42A5S
    Public Const C_P2_G_ADC As UShort = &H42A6S
    Public Const C_P2_Z_ADC As UShort = &H42A7S
    Public Const C_T1_GAIN As UShort = &H42B0S
    Public Const C_T1_ZERO As UShort = &H42B1S
    Public Const C_T1_G_ADC As UShort = &H42B2S
    Public Const C_T1_Z_ADC As UShort = &H42B3S
    Public Const C_T1L_GAIN As UShort = &H42B4S
    Public Const C_T1L_ZERO As UShort = &H42B5S
    Public Const C_T1L_G_ADC As UShort = &H42B6S
    Public Const C_T1L_Z_ADC As UShort = &H42B7S
    Public Const C_T2_GAIN As UShort = &H42C0S
    Public Const C_T2_ZERO As UShort = &H42C1S
    Public Const C_T2_G_ADC As UShort = &H42C2S
    Public Const C_T2_Z_ADC As UShort = &H42C3S

    Public Const C_TEMPTYPE As UShort = &H4300S

    ' Pressure
    Public Const C_P1_DP As UShort = &H4301S
    Public Const C_P2_DP As UShort = &H4302S

    ' Wake up 
    Public Const C_RTC_WAKE_TIME As UShort = &H4480S
    Public Const C_PB1_WAKE_TIME As UShort = &H4481S
    Public Const C_PB2_WAKE_TIME As UShort = &H4482S
    Public Const C_COM1_WAKE_TIME As UShort = &H4483S
    Public Const C_COM2_WAKE_TIME As UShort = &H4484S
    Public Const C_COM3_WAKE_TIME As UShort = &H4485S
    Public Const C_DIN_1_WAKE_TIME As UShort = &H4486S
    Public Const C_DIN_2_WAKE_TIME As UShort = &H4487S
    Public Const C_DIN_3_WAKE_TIME As UShort = &H4488S
    Public Const C_DIN_4_WAKE_TIME As UShort = &H4489S

    Public Const C_RTC_WAKE_CNT As UShort = &H4490S
    Public Const C_PB1_WAKE_CNT As UShort = &H4491S
    Public Const C_PB2_WAKE_CNT As UShort = &H4492S
    Public Const C_COM1_WAKE_CNT As UShort = &H4493S
    Public Const C_COM2_WAKE_CNT As UShort = &H4494S
    Public Const C_COM3_WAKE_CNT As UShort = &H4495S
    Public Const C_DIN_1_WAKE_CNT As UShort = &H4496S
    Public Const C_DIN_2_WAKE_CNT As UShort = &H4497S
    Public Const C_DIN_3_WAKE_CNT As UShort = &H4498S
    Public Const C_DIN_4_WAKE_CNT As UShort = &H4499S


    Public Const C_DIN_1_STS As UShort = &H44A0S
    Public Const C_DIN_2_STS As UShort = &H44A1S
    Public Const C_DIN_3_STS As UShort = &H44A2S
    Public Const C_DIN_4_STS As UShort = &H44A3S

    Public Const C_DIN_1_PUP As UShort = &H44A8S
    Public Const C_DIN_2_PUP As UShort = &H44A9S
    Public Const C_DIN_3_PUP As UShort = &H44AAS
    Public Const C_DIN_4_PUP As UShort = &H44ABS

    Public Const C_RESET_WAKE As UShort = &H44C0S
    Public Const C_IN1_REED As UShort = &H44C1S
    Public Const C_IN2_REED As UShort = &H44C2S
    Public Const C_DEBOUNCE As UShort = &H44C3S

    Public Const C_DIN_3_NAME As UShort = &H4502S
    Public Const C_DIN_4_NAME As UShort = &H4503S

    Public Const C_DIN_3_OPEN As UShort = &H450AS
    Public Const C_DIN_4_OPEN As UShort = &H450BS

    Public Const C_DIN_3_CLOSED As UShort = &H4512S
    Public Const C_DIN_4_CLOSED As UShort = &H4513S

    Public Const C_DIN_3_ENABLED As UShort = &H451AS
    Public Const C_DIN_4_ENABLED As UShort = &H451BS

    Public Const C_DIN_3_ACTIVE As UShort = &H4522S
    Public Const C_DIN_4_ACTIVE As UShort = &H4523S

    Public Const C_DIN_3_P_HOME As UShort = &H452AS
    Public Const C_DIN_4_P_HOME As UShort = &H452BS


    Public Const C_DIN_3_WAKEUP As UShort = &H4542S
    Public Const C_DIN_4_WAKEUP As UShort = &H4543S

    Public Const C_DIN_3_OPEN_TIME As UShort = &H454AS
    Public Const C_DIN_4_OPEN_TIME As UShort = &H454BS

    Public Const C_DIN_3_CLOSE_TIME As UShort = &H4552S
    Public Const C_DIN_4_CLOSE_TIME As UShort = &H4553S

    Public Const C_DIN_3_STATE As UShort = &H455AS
    Public Const C_DIN_4_STATE As UShort = &H455BS

    Public Const C_PB_1_STS As UShort = &H4560S
    Public Const C_PB_2_STS As UShort = &H4561S

    Public Const C_RLY1_COUNT As UShort = &H4800S
    Public Const C_RLY2_COUNT As UShort = &H4801S
    Public Const C_RLY3_COUNT As UShort = &H4802S

    Public Const C_RLY_BD_ID As UShort = &H4810S
    Public Const C_RLY_BD_PRESENT As UShort = &H4811S
    Public Const C_RLY_BD_ID_STS As UShort = &H4812S
    Public Const C_RLY_BD_WAIT As UShort = &H4813S
    Public Const C_MAX_HOUR As UShort = &H4820S
    Public Const C_MAX_DAY As UShort = &H4821S
    Public Const C_MAX_MONTH As UShort = &H4822S
    Public Const C_MAX_MONTH_D As UShort = &H4823S
    Public Const C_MAX_FORCE As UShort = &H4824S

    'new aga8 const
    Public Const C_AGA8_RESET_ERR As UShort = &H4900S
    Public Const C_AGA8_ERR As UShort = &H4901S
    Public Const C_AGA8_Z As UShort = &H4902S
    Public Const C_AGA8_D As UShort = &H4903S
    Public Const C_AGA8_X_0 As UShort = &H4904S
    Public Const C_AGA8_X_1 As UShort = &H4905S
    Public Const C_AGA8_X_2 As UShort = &H4906S
    Public Const C_AGA8_RD As UShort = &H4907S
    Public Const C_AGA8_MW_EH As UShort = &H4908S
    Public Const C_AGA8_XX_0 As UShort = &H4909S
    Public Const C_AGA8_XX_1 As UShort = &H490AS
    Public Const C_AGA8_XX_2 As UShort = &H490BS
    Public Const C_AGA8_B0_1_1 As UShort = &H490CS
    Public Const C_AGA8_B1_1_1 As UShort = &H490DS
    Public Const C_AGA8_B2_1_1 As UShort = &H490ES
    Public Const C_AGA8_C0_1_1 As UShort = &H490FS
    Public Const C_AGA8_C1_1_1 As UShort = &H4910S
    Public Const C_AGA8_C2_1_1 As UShort = &H4911S
    Public Const C_AGA8_TOLD As UShort = &H4912S
    Public Const C_AGA8_BBMIX As UShort = &H4913S
    Public Const C_AGA8_CCMIX As UShort = &H4914S
    Public Const C_AGA8_I_RDEN As UShort = &H4915S
    Public Const C_AGA8_I_CO2 As UShort = &H4916S
    Public Const C_AGA8_I_N2 As UShort = &H4917S
    Public Const C_AGA8_I_P As UShort = &H4918S
    Public Const C_AGA8_I_T As UShort = &H4919S

    ' Acknowledge and Error Returns
    Public Const A_UERR As UShort = &H1000S
    Public Const A_RNUM As UShort = &H1001S
    Public Const A_RLOG As UShort = &H1002S
    Public Const A_ULOG As UShort = &H1003S
    Public Const A_ACK As UShort = &H1004S
    Public Const A_CSET As UShort = &H1005S
    Public Const A_ILVL As UShort = &H1006S
    Public Const A_PSWD As UShort = &H1007S
    Public Const A_BADU As UShort = &H1008S
    Public Const A_BADN As UShort = &H1009S
    Public Const A_CTST As UShort = &H100AS
    Public Const A_RSTS As UShort = &H1010S
    Public Const A_CRLOG As UShort = &H1011S
    Public Const A_FRMAT As UShort = &H1012S
    Public Const A_DATA As UShort = &H1013S
    Public Const A_WPERR As UShort = &H1014S
    Public Const A_RONUM As UShort = &H1015S
    Public Const A_DISABLED As UShort = &H1016S
    Public Const A_RNLOG As UShort = &H1017S
    Public Const A_CRNLOG As UShort = &H1018S

    Public Const A_WAIT As UShort = &H1019S

    ' Field Types
    Public Const N_BYTE As Byte = &H0
    Public Const N_INT As Byte = &H10
    Public Const N_UINT As Byte = &H20
    Public Const N_LONG As Byte = &H30
    Public Const N_FLOAT As Byte = &H40
    Public Const N_TIME As Byte = &H50
    Public Const N_BOOL As Byte = &H60
    Public Const N_STR As Byte = &H70
    Public Const N_HEX As Byte = &H80
    Public Const N_INT3 As Byte = &H90
    Public Const N_DATA As Byte = &HA0
    Public Const N_ALM16 As Byte = &HB0
    Public Const N_ALARM As Byte = &HC0
    Public Const N_LOOKUP As Byte = &HD0
    Public Const N_BITF As Byte = &HE0

    ' Units of Measure
    Private Const U_NONE As UShort = &H0S
    Private Const U_PSI As UShort = &H1S
    Private Const U_KPA As UShort = &H2S
    Private Const U_ATM As UShort = &H3S
    Private Const U_MPA As UShort = &H4S
    Private Const U_BAR As UShort = &H5S
    Private Const U_DEGC As UShort = &H10S
    Private Const U_DEGF As UShort = &H11S
    Private Const U_DEGR As UShort = &H12S
    Private Const U_DEGK As UShort = &H13S
    Private Const U_PERCENT As UShort = &H18S
    Private Const U_LM As UShort = &H1CS
    Private Const U_PPS As UShort = &H1DS
    Private Const U_MPAS As UShort = &H1ES
    Private Const U_MAMP As UShort = &H21S
    Private Const U_AMP As UShort = &H22S
    Private Const U_MVPV As UShort = &H24S
    Private Const U_VOLT As UShort = &H25S
    Private Const U_MV As UShort = &H26S
    Private Const U_WATT As UShort = &H27S
    Private Const U_KW As UShort = &H28S
    Private Const U_SEC As UShort = &H30S
    Private Const U_MIN As UShort = &H31S
    Private Const U_HRS As UShort = &H32S
    Private Const U_DAY As UShort = &H33S
    Private Const U_HZ As UShort = &H34S
    Private Const U_SPSEC As UShort = &H35S
    Private Const U_TICK As UShort = &H36S
    Private Const U_MONTH As UShort = &H37S
    Private Const U_YEAR As UShort = &H38S
    Private Const U_KHZ As UShort = &H39S
    Private Const U_MHZ As UShort = &H3AS
    Private Const U_G As UShort = &H3CS
    Private Const U_KG As UShort = &H3DS
    Private Const U_T As UShort = &H3ES
    Private Const U_LB As UShort = &H3FS
    Private Const U_MM As UShort = &H46S
    Private Const U_M As UShort = &H47S
    Private Const U_KM As UShort = &H48S
    Private Const U_INCH As UShort = &H49S
    Private Const U_FEET As UShort = &H4AS
    Private Const U_YARD As UShort = &H4BS
    Private Const U_MILE As UShort = &H4CS
    Private Const U_MTR_SEC As UShort = &H52S
    Private Const U_RPM As UShort = &H5AS


#End Region


    ''' <summary>
    ''' Nothing in this module assigns this variable. LoadConfigInline846 and EditConfigInline846
    ''' both call through it, so it must hold an instance before either of them runs.
    ''' </summary>
    Public Inline846 As CInline846

    '//////////////////////////////////////////////////////////////////////////////////////
    Public Structure StructConfigEntry846
        Dim Title As String                     'parameter name
        Dim Command As UShort                   'parameter ID to be read or written
        Dim CommandFixedValue As UShort         'gas composition read/write command
        Dim UnitText As String                  'units for this parameter
        Dim ValueText As String                 'current value of this parameter
        Dim ErrorMessage As String              'error message if value invalid
        Dim CommandFixedAuto As UShort          'fixed auto command
        ''' <summary>
        ''' EditConfigInline846 writes to CommandFixedValue instead of Command only when this is
        ''' True and CommandFixedValue is non-zero.
        ''' </summary>
        Dim IsFixed As Boolean                  'True is fixed
        Dim CommandUnits As UShort              'unit command for this parameter(entry)
        Dim IsReadOnly As Boolean               'True if this parameter is read only
        Dim Color As Color                      'show parameter text in this color
        Dim Bold As Boolean                     'show parameter text in bold 
        ''' <summary>
        ''' EditConfigInline846 finds an entry by comparing this reference with the clicked row
        ''' using Is. Each entry must therefore keep the exact row object it was given by
        ''' AddInlineConfigRow, not just a row with the same text.
        ''' </summary>
        Dim lvItem As ListViewItem
        Dim Supported As Boolean                'True if this parameter supported by this device and firmware version
        Dim RemoveIfNotSupported As Boolean     'True if this parameter should be removed if it is not supported
        Dim ValueType As Byte                   'One of the field type constants above
        Dim DelayUntil As Date                  'if set to a value, don't read this parameter until this time
    End Structure
    ''' <summary>
    ''' Entries stays Nothing until LoadConfigInline846 ReDims it. Initialised becomes True only
    ''' after every entry has been filled and queued.
    ''' </summary>
    Public Structure StructConfiguration846
        Public Initialised As Boolean
        Public Entries() As StructConfigEntry846
    End Structure
    ''' <summary>
    ''' Declaring a structure As New leaves Initialised False and Entries Nothing.
    ''' EditConfigInline846 reads Entries.Length, so LoadConfigInline846 must have run before any
    ''' edit.
    ''' </summary>
    Public ConfigurationInline846 As New StructConfiguration846

    ''' <summary>
    ''' Fills lvInlineConfig with the configuration entries of the connected 846 and has its task
    ''' scheduler read each one (TASK_POPULATE_CONFIG_ENTRY). The units, fixed/auto and fixed value
    ''' commands of an entry are the device's command specs.
    ''' </summary>
    Public Sub LoadConfigInline846()
        ' Each row holds a title and a command code. The array is Object because the rows mix
        ' String and UShort, and the loop converts them back with CStr and CUShort. The table has
        ' 24 rows, and a row's position becomes both the entry index and the grid row order, so
        ' inserting a row shifts the index of every later entry.
        Dim Table(,) As Object = {{"Pressure", &H4000US}, {"Auxilliary pressure", &H4001US}, {"Temperature", &H4002US}, {"Case temperature", &H4003US},
                                  {"Super compressibility factor (FPV)", &H4020US}, {"Pressure correction factor", &H4021US}, {"Temperature correction factor", &H4022US},
                                  {"Correction factor", &H4034US}, {"Specific Gravity of Gas", &H4050US}, {"Percentage CO₂ of Gas", &H4051US}, {"Percentage Nitrogen of Gas", &H4052US},
                                  {"Fixed pressure", &H4095US}, {"Fixed auxilliary pressure", &H4099US}, {"Fixed temperature", &H4096US}, {"Fixed case temperature", &H4097US},
                                  {"Fixed FPV", &H4098US}, {"Base temperature", &H4054US}, {"Base pressure", &H4053US}, {"Gauge offset (zone pressure)", &H4055US},
                                  {"Pressure units", &H4060US}, {"Temperature units", &H4061US}, {"Volumetric units", &H4062US}, {"Vol Scale Factor", &H4063US}, {"FPV Type", &H4023US}}

        ' The grid is cleared before the entries are rebuilt, so calling this method again does
        ' not leave rows from the earlier load behind.
        frmMain.lvInlineConfig.Items.Clear()
        ' ReDim without Preserve sets the upper bound to 23 for the 24 table rows and creates
        ' fresh default entries. IsFixed, IsReadOnly and Bold start False and ValueType starts 0,
        ' and earlier entries, together with their row references, are discarded.
        ReDim ConfigurationInline846.Entries(Table.GetLength(0) - 1)
        For Index As Integer = 0 To Table.GetLength(0) - 1
            ' With on the array element works on the stored entry itself, so every assignment
            ' inside the block lands in ConfigurationInline846.
            With ConfigurationInline846.Entries(Index)
                .Title = CStr(Table(Index, 0))
                .Command = CUShort(Table(Index, 1))
                ' GetCommandSpecs is given the entry's units, fixed/auto and fixed value fields
                ' after its command. CommandFixedValue later decides where EditConfigInline846
                ' writes a value for a fixed entry.
                Inline846.GetCommandSpecs(.Command, .CommandUnits, .CommandFixedAuto, .CommandFixedValue)
                ' Value and error text start empty, and Supported starts True, until the populate
                ' task has read the entry from the device.
                .ValueText = ""
                .ErrorMessage = ""
                .Supported = True
                ' The returned row is stored so that EditConfigInline846 can map a clicked row
                ' back to this entry.
                .lvItem = frmMain.AddInlineConfigRow(.Title)
            End With
            ' The entry is complete, including its row, before its index is queued, so the task
            ' always finds a filled entry at that index.
            Inline846.TaskScheduler.RegisterTask(TASK_POPULATE_CONFIG_ENTRY, Index)
        Next
        ' Set only after the loop, once all 24 entries exist and each has a queued read.
        ConfigurationInline846.Initialised = True
        ' The configuration group box is shown only after its rows have been added.
        frmMain.gbInlineConfig.Visible = True
    End Sub

    ''' <summary>
    ''' Asks for a new value of the entry shown by Item (an option list for a lookup value) and
    ''' writes it to the 846: to the fixed value command while the entry is fixed, else to its own
    ''' command. The entry is then read again.
    ''' </summary>
    Public Sub EditConfigInline846(ByVal Item As ListViewItem)
        Dim ValueText As String
        ' Starts as an empty array rather than Nothing, so Options always refers to an array even
        ' when no lookup list is requested.
        Dim Options() As String = {}
        Dim ErrorMessage As String = ""
        Dim Accepted As Boolean

        ' The loop does not stop at the first match. It checks every entry and handles each one
        ' whose row is Item.
        For Index As Integer = 0 To ConfigurationInline846.Entries.Length - 1
            With ConfigurationInline846.Entries(Index)
                If .lvItem Is Item Then
                    ' Starts from the value last shown, so the dialog opens with the current value
                    ' filled in.
                    ValueText = .ValueText
                    ' AndAlso asks the device for option texts only for lookup entries. If
                    ' GetDeviceTextEntries returns False, the entry falls back to free text input
                    ' below.
                    If .ValueType = N_LOOKUP AndAlso Inline846.GetDeviceTextEntries(.Command, Options) Then
                        ' Each option is prefixed with its index from the Select overload, then
                        ' the options are joined with bars. For example, options {"Off","On"}
                        ' become "0:Off|1:On".
                        Accepted = frmGetInput.GetInputList(Join(Options.Select(Function(Text, i) i & ":" & Text).ToArray(), "|"), ValueText, "", "New value of " & .Title & ":", "Inline configuration")
                    Else
                        ' Used for every entry that is not a lookup, and for a lookup whose option
                        ' list could not be obtained. The current value is passed both as the text
                        ' to edit and as a separate argument.
                        Accepted = frmGetInput.GetInputText(ValueText, .ValueText, "New value of " & .Title & ":", "Inline configuration")
                    End If
                    ' When the dialog is not accepted, nothing is written and the entry is not
                    ' read again.
                    If Accepted Then
                        ' The comparison binds before And, so the test is IsFixed And
                        ' (CommandFixedValue > 0). IIf evaluates both branches and returns Object,
                        ' which is why CUShort wraps it. Example: IsFixed True with
                        ' CommandFixedValue &H4095 writes to &H4095; IsFixed True with
                        ' CommandFixedValue 0 writes to .Command.
                        If Inline846.SetDeviceValue(CUShort(IIf(.IsFixed And .CommandFixedValue > 0, .CommandFixedValue, .Command)), ValueText, ErrorMessage) Then
                            ' The same index is queued again, so the row shows the value read back
                            ' from the device rather than the text that was typed.
                            Inline846.TaskScheduler.RegisterTask(TASK_POPULATE_CONFIG_ENTRY, Index)
                        Else
                            ' On failure the entry is not queued again, so its row keeps the
                            ' previous value. The message shows whatever text SetDeviceValue
                            ' placed in ErrorMessage.
                            AppMsgBox("Failed to set " & .Title & ": " & ErrorMessage, MsgBoxStyle.Exclamation, "")
                        End If
                    End If
                End If
            End With
        Next
    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////
    Public Sub GetProfileIntervalCombinationData846(ByRef ProfileIntervalCombinationData As StructIntervalCombinationData)

        ' The caller's structure is changed in place. Each ReDim without Preserve replaces an
        ' array, and its upper bound must match the highest index assigned below: 1 date/time
        ' name, 4 average, 2 incremental, 3 interpolated, 4 max and 3 min names. ReDim to -1 gives
        ' the state list a zero-length array rather than Nothing. Adding a column means raising
        ' the matching bound, or the assignment fails with an index error.
        With ProfileIntervalCombinationData
            ' Setup data
            ReDim .ColumnNamesDateTime(0)

            ' Average data
            ReDim .ColumnNamesAverage(3)

            ' Incremental data
            ReDim .ColumnNamesIncremental(1)

            ' Instantaneous data
            ReDim .ColumnNamesInterpolate(2)
            ' The interpolated array holds three names, two accumulated volumes followed by
            ' battery voltage, while this count is set to 2.
            .NumberOfLinks_IncrementInterpolate = 2  ' when interpolating, override the number of links for counters

            ' Max data
            ReDim .ColumnNamesMaintainMax(3)

            ' Min data
            ReDim .ColumnNamesMaintainMin(2)

            ' No state data
            ReDim .ColumnNamesMaintainState(-1)

            ' False marks each timestamp as not being the start of its interval.
            .DateTimeIsStartOfInterval = False
            ' Date.MinValue is the earliest date the type can hold, so no record date falls below
            ' this bound.
            .DateMin = Date.MinValue
            ' Data supplied
            .ColumnNamesDateTime(0) = "date/time:dd/MM/yyyy HH:mm"
            ' Average columns: pressure and auxiliary pressure use one decimal place, while both
            ' temperatures use "0.#", which shows the decimal only when it is non-zero.
            .ColumnNamesAverage(0) = "press:0.0"
            .ColumnNamesAverage(1) = "temp:0.#"
            .ColumnNamesAverage(2) = "ambient temp:0.#"
            .ColumnNamesAverage(3) = "aux press:0.0"
            ' Incremental columns are the uncorrected and corrected volumes, shown as whole
            ' numbers.
            .ColumnNamesIncremental(0) = "uncorr:0"
            .ColumnNamesIncremental(1) = "corr:0"
            ' Interpolated columns are the two accumulated volumes as whole numbers, then battery
            ' voltage with two decimals.
            .ColumnNamesInterpolate(0) = "acc uncorr:0"
            .ColumnNamesInterpolate(1) = "acc corr:0"
            .ColumnNamesInterpolate(2) = "battery volt:0.00"
            ' Max columns are peak flow plus the interval highs of pressure, temperature and
            ' auxiliary pressure, using the same formats as the average columns.
            .ColumnNamesMaintainMax(0) = "peak flow:0"
            .ColumnNamesMaintainMax(1) = "interval high press:0.0"
            .ColumnNamesMaintainMax(2) = "interval high temp:0.#"
            .ColumnNamesMaintainMax(3) = "interval high aux press:0.0"
            ' Min columns are the interval lows of the same three readings, with no flow column,
            ' which is why the min array is one shorter than the max array.
            .ColumnNamesMaintainMin(0) = "interval low press:0.0"
            .ColumnNamesMaintainMin(1) = "interval low temp:0.#"
            .ColumnNamesMaintainMin(2) = "interval low aux press:0.0"
        End With
    End Sub

End Module
