Module modInline845
    ''' <summary>
    ''' This is a value type. Copying an entry out of Entries() copies its fields, and changes to
    ''' the copy do not reach the array. lvItem is a reference, so every copy points at the same
    ''' ListViewItem.
    ''' </summary>
    Structure StructConfigEntry845
        Dim Title As String
        Dim CommandsRead() As CMD845
        Dim CommandsWrite() As CMD845
        Dim ReadIntType As CInline845.EnumIntTypes
        Dim UnitText As String
        Dim ValueText As String
        Dim ErrorMessage As String
        Dim CommandsManualAuto() As CMD845
        Dim IsManual As Boolean
        Dim Color As Color
        Dim Bold As Boolean
        'Listview item
        Dim lvItem As ListViewItem
        Dim Supported As Boolean
        Dim RemoveIfNotSupported As Boolean
        
        ''' <summary>
        ''' This defaults to Date.MinValue until it is assigned.
        ''' </summary>
        Dim DelayUntil As Date
    End Structure

    Structure StructConfiguration845
        Dim Initialised As Boolean
        Dim Entries() As StructConfigEntry845
    End Structure

    ''' <summary>
    ''' PW_CTL0 is the highest value, &amp;H34, and follows PW_CTL3, so name order and numeric order
    ''' differ.
    ''' </summary>
    Enum PW845
        PW_TIME = &H30 '0x30 same function as RCLK 0x82
        PW_CTL1 = &H31
        PW_CTL2 = &H32
        PW_CTL3 = &H33
        PW_CTL0 = &H34
    End Enum

    ''' <summary>
    ''' The enum is As Byte, so every value must stay within &amp;H00 to &amp;HFF. A member's value
    ''' is its own code. The hex in the trailing comments is a separate numbering and does not match
    ''' it, for example C_RRMN is &amp;H31, not &amp;H0B.
    ''' </summary>
    Enum CMD845 As Byte
        C_RVRS = &H0    ' 0x80 ((SDWORD)(UNSHORT)7th char)<<16
    ' 0x81 ((SDWORD)(UNSHORT)8th, 9th char)<<8 10th char
        C_RCLK = &H1    ' 0x82 BCD 00sssmmhhDDMMYY
        C_RRTL = &H2    ' 0x83 (SDWORD)(UCHAR2*UCHAR3)
        C_RPRS = &H3    ' 0x84 (SDWORD)(UCHAR7, UCHAR8, UCHAR9)
        C_RTMP = &H4    ' 0x85 (SDWORD)(UCHAR4, UCHAR5, UCHAR6)
        C_RCVL = &H5    ' 0x86 (SDWORD)(UCHAR17, UCHAR18, UCHAR19)
    ' 0x87 (SDWORD)(SCHAR10, UCHAR11, UCHAR38)
    ' 0x88 (SDWORD)(UNSHORT18)
        C_RUVL = &H6    ' 0x89 (SDWORD)(UNSHORT20)
        C_RDIV = &HC    ' 0x8B (SDWORD)(USHORT2)
        C_RUVL2 = &H7B  ' 0x8C (SDWORD)(UNSHORT20)
        C_RCVL2 = &H7A  ' 0x8D (SDWORD)(UNSHORT20)
        C_SUVL2 = &HCB  ' 0x8E
        C_SCVL2 = &HCA  ' 0x8F
        C_RSNM = &H7    ' 0x90 (CString)6 bytes
        C_RIMP = &H22   ' 0x91 (UNSHORT)779, 790, 801, 812
        C_RVC1 = &H28   ' 0x92 SMUnsigned large num and contier code
                  ' 0x93 SMUnsigned large den and machine id
                  ' 0x94 UNSHORT + UNSHORT dry, wet sig trc, chk sum
                  ' 0x95 (CString)7
                  ' 0x96 UNSHORT port num + 5 bytes MB ID
                  ' 0x97 UNSHORT port num + 5 bytes MB ID
    ' 0x98 SMSigned2(SMSigned2ro00/DP 18 bits, 11 bits)
        C_RVC2 = &H29   ' 0x9A UNSHORT + UCHAR
                  ' 0x9B (SDWORD)(SMUnsigned small num/den)
                  ' 0x9C UNSHORT 8 bits, 5 bits, 1 bit
                  ' 0x9D SMUnsigned large num and contier code
                  ' 0x9E SMUnsigned large den and machine id
                  ' 0x9F (SDWORD)(SMUnsigned small num/den)
      ' 0xA0 UNSHORT + UNSHORT dry, wet sig trc, chk sum
        C_RVC3 = &H2A   ' 0xA1(CString)7
        C_RVC4 = &H2B   ' 0xA2 UCHAR + UCHAR
                  ' 0xA3 UNSHORT
                  ' 0xA4 UNSHORT + UNSHORT dry, wet sig trc, chk sum
                  ' 0xA5 SMyyResponse2str
                  ' 0xA6 UNSHORT + UNSHORT + SMyyResponse2str + UNSHORT chk sum,
      ' 0xA7 Value 0: OK, 1: In alarm
        C_RVC5 = &H2C   ' 0xA8 SMUnsigned5 5 bytes low capacity asma
                  ' 0xA9 UNSHORT+1 byte+UNSHORT+1 byte?
      ' 0xAA 4 bytes 8 bits, 1 byte
      ' 0xAB UNSHORT 4 bits, 5 bits, 3 bits
      ' 0xAC UNSHORT 5 bits, 3 bits, 5 bits, 3 bits
      ' 0xAD UNSHORT 5 bits, 3 bits, 1 bit, 7 bits
        C_RVC6 = &H2D   ' 0xAE UNSHORT + UNSHORT dry, wet sig trc, chk sum
        C_RVC7 = &H2E   ' 0xAF RICF
        C_RVC8 = &H2F   ' 0xB0 UNSHORT 5 bits, 3 bits, 1 bit, 7 bits
    ' 0xB1 2 bytes chk sum, receive dry, receive wet signal trace
    ' 0xB2 2 bytes 8 bits, 8 bits
    ' 0xB3 2 bytes 8 bits, 8 bits
        C_RTMP2 = &H38  ' 0xB5
        C_RCVSF = &H3B  ' 0xB7
        C_RUVSF = &H3C  ' 0xB8
        C_WCLK = &H41   ' 0xBF
        C_MPRS = &H42   ' 0x00 Manual for 0x84 Set pressure.
        C_MTMP = &H43   ' 0x01 Manual for 0x85 Set temperature.
        C_APRS = &H44   ' 0x02 Auto for 0x84 Set pressure.
        C_ATMP = &H45   ' 0x03 Auto for 0x85 Set temperature.
        C_MTMP2 = &H66  ' 0x20 Manual for B5,  Set temperature 2
        C_ATMP2 = &H67  ' 0x21 Auto for B5,    Set temperature 2
        C_SUVL = &H46   ' 0x05 Set uncorrected volume.
        C_SCVL = &H47   ' 0x06 Set corrected volume.
        C_SNUM = &H48   ' 0x07 Set Meter Number.
        C_WSTR = &H70   ' 0x08 Set strings
        C_RSTR = &H71   ' 0x09 Read strings
        C_RRMN = &H31   ' 0x0B  Get meter number.
        C_WPWD = &H74   ' 0x0C
        C_RPVRN = &HC0  ' 0x0D
        C_RMSZ = &HC1   ' 0x0E
        C_RPMEM = &HC2  ' 0x0F
        C_PINIT = &HD0  ' 0x10 Cold Start.
        C_RCFC = &HE    ' 0x11 Read continuous frequency counter
        C_RCFC2 = &H7D  ' 0x14 Read continuous frequency counter
        C_RZCF = &HB    ' 0x15 Read Zero Crossing Frequency
        C_RFPV = &H24   ' 0x18 Read floating point variables
        C_RICF = &H32   ' 0x19 Read Interval counter flow
        C_SCFC1 = &H5F  ' 0x1A Set Continuous frequency counter
        C_SCFC2 = &HCD  ' 0x1D Set Continuous frequency counter
        C_SZCF = &H4E   ' 0x1B Set zero crossing frequency
        C_SFPV = &H5D   ' 0x1C Set floating point variables
        C_SICF = &H5A   ' 0x1E Set interval counter flow
        C_RSG = &H19    ' 0x20 Read specific gravity
        C_RCO2 = &H1A   ' 0x21 Read CO2 percentage
        C_RN = &H1B     ' 0x22 Read N2 percentage
        C_SSG = &H50    ' 0x23
        C_SCO2 = &H51   ' 0x24
        C_SN = &H52     ' 0x25
        C_RBPRS = &H1C  ' 0x26 reads barometric pressure
        C_RBTMP = &H1D  ' 0x27 reads barometric temperature
        C_RGOFF = &H1E  ' 0x28 reads member station gauge pressure offset
        C_SBPRS = &H53  ' 0x29 sets barometric pressure
        C_SBTMP = &H54  ' 0x2A sets barometric temperature
        C_SGOFF = &H55  ' 0x2B sets gauge pressure
        C_RMTR = &HF    ' 0x2C Read Set Meter Modules
        C_RPFS = &HA    ' 0x2D Read Pressure Full Scale
        C_SPFS = &H4D   ' 0x2E Set Pressure Full Scale
        C_CPRES = &H60  ' 0x2F Read Pressure
        C_CTEMP = &H61  ' 0x30 Read Temperature 1
        C_CTMP2 = &H62  ' 0x31 Read Temperature 2
        C_SFREZ = &HBA  ' 0x32 Freeze Correct (Writes 1 to the Freeze (S) Flag).
        C_RFREZ = &HAE  ' 0x33 Get Freeze Flag.
        C_RLOG = &HD8   ' 0x34 Read event log.
        C_RNLOG = &HD9  ' 0x35 Read number of logs.
    ' 0x36 not used
    ' 0x37 not used
        C_E1WR = &HE8   ' 0x38
        C_E1RD = &HE9   ' 0x39
        C_RDAL = &HEA   ' 0x3A Read Delta Alarm limit.
        C_RSTAL = &HEB  ' 0x3B  Set and Read    Set and Read Static Temperature
                    'Alarm limit.
    'PULSER
        C_BLIFE = &H1
        C_BTNEW = &H2
        C_BTALM = &H3
        C_BRTMR = &H4
        C_LOBAT = &H5

    End Enum

    Enum ELOG_STATUS_845
        L_NOTHING = &H0
        L_RESET = &H1          ' If error is cleared by a reset.
        L_ALM_SET = &H2        ' Alarm is set.
        L_ALM_CLR = &H3        ' Alarm is cleared.
        L_COM1 = &H4           ' Serial Communication Port 1.
        L_COM2 = &H5           ' Serial Communication Port 2.
        L_COM3 = &H6           ' Serial Communication Port 3.
        L_FAILURE = &H7        ' Major failure.
        L_POWERON = &H8        ' Power-on Reset, Abnormal Reset (2 times), Initialize by user.
        L_BATTLOW = &H9        ' Battery supply stopped.
        L_DVOL = &HA           ' Low power supply voltage.
        L_EXTPWR = &HB         ' External power stopped.
    End Enum

    Enum STRID845
        S_INITIAL = 0
        S_DIAL = 1
        S_ANSWER = 2
        S_HANGUP = 3
        S_PHONE1 = 4
        S_PHONE2 = 5
        S_PHONE3 = 6
        ''' <summary>
        ''' No member has the value 7, so converting 7 to a name gives "7".
        ''' </summary>
        S_AMETEK = 8
        S_METERNUM = 9
        S_ADD1 = 10
        S_ADD2 = 11
        S_PASS1 = 12
        S_PASS2 = 13
        S_PASS3 = 14
        S_PASS4 = 15
    End Enum

    ' The size of the response
    ' These are the values for the 845.
    ' These are corrected from the 8700.
    ' Note that the family unit's response sizes are equivalent to the Mini 8000.
    Public ResponseDataLength845(,) As Object = {{ABUS845.A_UERR, 0}, _
                                                 {ABUS845.A_PERR, 0}, _
                                                 {ABUS845.A_RCLK, 7}, _
                                                 {ABUS845.A_RRT1, 4}, _
                                                 {ABUS845.A_WACK, 0}, _
                                                 {ABUS845.A_CKER, 0}, _
                                                 {ABUS845.A_ORNG, 0}, _
                                                 {ABUS845.A_ILVL, 0}, _
                                                 {ABUS845.A_RALL, 57}, _
                                                 {ABUS845.A_RPMEM, -1}, _
                                                 {ABUS845.A_CLER, 0}, _
                                                 {ABUS845.A_RSTR, 17}, _
                                                 {ABUS845.A_PSER, 0}, _
                                                 {ABUS845.A_AJER, -1}, _
                                                 {ABUS845.A_AMDM, -1}, _
                                                 {ABUS845.A_RLOG, 15}}

    ''' <summary>
    ''' A_RALM has no row in ResponseDataLength845, so a length lookup for &amp;H90 finds nothing in
    ''' that table.
    ''' </summary>
    Enum ABUS845 As Integer
        A_UERR = &H80           '      Unknown command/
        A_PERR = &H81          '      Response even err/
        A_RCLK = &H82          '      Read Date/Time
        A_RRT1 = &H83          '      Read Routine/
        A_WACK = &H84          '      Acknowledge/
        A_CKER = &H85          '      Check sum error/
        A_ORNG = &H86          '      Input Value Out of Range/
        A_ILVL = &H87          '      Illegal Value
        A_RALL = &H88          '      Read ALL
        A_RPMEM = &H89          '     Read Program memory/
        A_CLER = &H8A           '     Code length error/
        A_RSTR = &H8B           '     Read strings
        A_PSER = &H8C          '      Parameter length error/
        A_AJER = &H8D           '     Acquire/Jog Error
        A_AMDM = &H8E           '     Set/acquire stopped due to mode change
        A_RLOG = &H8F           '     Error Log
        A_RALM = &H90           '     Alarm Notify
        ''' <summary>
        ''' INDEX_FIRST has the same value as A_UERR, so converting &amp;H80 to a name may return
        ''' either one.
        ''' </summary>
        INDEX_FIRST = &H80
    End Enum

    Public Inline845 As CInline845 = Nothing
    ''' <summary>
    ''' Assigning Nothing to a structure gives it default values: Initialised is False and Entries
    ''' is Nothing until the array is allocated.
    ''' </summary>
    Public ConfigurationInline845 As StructConfiguration845 = Nothing

    Private ID As Long

    ''' <summary>
    ''' Fills lvInlineConfig with the configuration entries of the connected 845; each value and
    ''' its unit are read through the 845's text value providers.
    ''' </summary>
    Public Sub LoadConfigInline845()
        Dim Table(,) As Object = {{"Uncorrected volume", CMD845.C_RUVL, CMD845.C_SUVL}, {"Corrected volume", CMD845.C_RCVL, CMD845.C_SCVL},
                                  {"Pressure full scale", CMD845.C_RPFS, CMD845.C_SPFS}, {"Specific gravity", CMD845.C_RSG, CMD845.C_SSG},
                                  {"Base pressure", CMD845.C_RBPRS, CMD845.C_SBPRS}, {"Base temperature", CMD845.C_RBTMP, CMD845.C_SBTMP},
                                  {"Gauge pressure offset", CMD845.C_RGOFF, CMD845.C_SGOFF}}

        frmMain.lvInlineConfig.Items.Clear()
        ReDim ConfigurationInline845.Entries(Table.GetLength(0) - 1)
        For Index As Integer = 0 To Table.GetLength(0) - 1
            With ConfigurationInline845.Entries(Index)
                .Title = CStr(Table(Index, 0))
                .CommandsRead = {CType(Table(Index, 1), CMD845)}
                .CommandsWrite = {CType(Table(Index, 2), CMD845)}
                .Supported = True
                .lvItem = frmMain.AddInlineConfigRow(.Title)
                HandleControlPopulationQueue(.lvItem.SubItems(1), Inline845.ReturnTextValueProvider(.CommandsRead(0), False, PID_CONFIGURATION))
                HandleControlPopulationQueue(.lvItem.SubItems(2), Inline845.ReturnTextValueProvider(.CommandsRead(0), True, PID_CONFIGURATION))
            End With
        Next
        HandleControlPopulationQueue(Nothing, Nothing, PID_CONFIGURATION)
        ConfigurationInline845.Initialised = True
        frmMain.gbInlineConfig.Visible = True
    End Sub

    ''' <summary>
    ''' Asks for a new value of the entry shown by Item, writes it with the entry's write command
    ''' and has the value read again.
    ''' </summary>
    Public Sub EditConfigInline845(ByVal Item As ListViewItem)
        Dim ValueText As String
        Dim ErrorMessage As String = ""

        For Each Entry As StructConfigEntry845 In ConfigurationInline845.Entries
            If Entry.lvItem Is Item Then
                ValueText = Item.SubItems(1).Text
                If frmGetInput.GetInputText(ValueText, ValueText, "New value of " & Entry.Title & ":", "Inline configuration") Then
                    If Inline845.SetCommandValue(Entry.CommandsWrite, ValueText, ErrorMessage) Then
                        HandleControlPopulationQueue(Item.SubItems(1), Inline845.ReturnTextValueProvider(Entry.CommandsRead(0), False, PID_CONFIGURATION))
                    Else
                        AppMsgBox("Failed to set " & Entry.Title & ": " & ErrorMessage, MsgBoxStyle.Exclamation, "")
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The structure is passed ByRef, so the caller's copy receives these settings. Fields not
    ''' assigned here keep their earlier values.
    ''' </summary>
    Sub GetProfileIntervalCombinationData845(ByRef ProfileIntervalCombinationData As modReport.StructIntervalCombinationData)
        ' Each entry has the form name, colon, .NET format string. For example, "time:HH:mm"
        ' splits at the first colon into the name time and the format HH:mm.
        ProfileIntervalCombinationData.ColumnNamesDateTime = {"date:dd/MM/yyyy", "time:HH:mm"}
        ' With "0.#", an average of 12.34 shows as "12.3" and an average of 12.0 shows as "12".
        ProfileIntervalCombinationData.ColumnNamesAverage = {"temp:0.#", "press:0.#"}
        ' With "0", a count of 1234.6 is rounded to "1235". The CH2 columns repeat the uncorrected
        ' and corrected pair for a second channel.
        ProfileIntervalCombinationData.ColumnNamesIncremental = {"uncorr:0", "corr:0", "CH2 uncorr:0", "CH2 corr:0"}
        ProfileIntervalCombinationData.NumberOfLinks_IncrementInterpolate = 0
        ' These are empty arrays rather than Nothing, so each of these lists holds zero columns.
        ProfileIntervalCombinationData.ColumnNamesInterpolate = {}
        ProfileIntervalCombinationData.ColumnNamesMaintainState = {}
        ProfileIntervalCombinationData.ColumnNamesMaintainMax = {}
        ProfileIntervalCombinationData.ColumnNamesMaintainMin = {}
        ' False means a row's date and time are not taken as the start of its interval.
        ProfileIntervalCombinationData.DateTimeIsStartOfInterval = False
        ' Assigning Nothing gives DateMin the default value of its type.
        ProfileIntervalCombinationData.DateMin = Nothing
    End Sub

End Module
