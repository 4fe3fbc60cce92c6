' Loads the general settings page of the main form from a connected device. It runs in two modes:
' called with an empty ContextID, it fills the date, serial and battery controls and queues one
' device-file read per setting through ScheduleDeviceFileReads. Called again with a ContextID, it
' applies one reply to its matching control. Each applied value is also stored in the control's
' Tag, and the controls gathered for that reply are enabled. ScheduleDeviceFileReads turns a list
' of file names into "DFR|" read commands, and SetDateTimeControls colours a date title by whether
' its picker accepted the date.
Partial Module modSettings

#Region "CConfiguration Constants"

    Public Const CSG_GENERAL As String = "GENERAL"

    ''' <summary>
    ''' Read commands are this prefix plus a file name, so the general-settings read of the gas day
    ''' start file is "DFR|#025".
    ''' </summary>
    Public Const CSID_COUNTS_CORRECTED_UNCORRECTED As String = "CNT_CORR_UNCORR"
    Public Const CSCMD_DEVICE_FILE_READ As String = "DFR|"
    Public Const CSCMD_DEVICE_FILE_EXECUTE As String = "DFE|"

    'general settings
    Public Const VDS_FILE_GAS_DAY_START As String = "#025"
    Public Const VDS_FILE_MODBUS_ENABLED As String = "#141"
    Public Const VDS_FILE_MODBUS_SLAVE_ID As String = "#144"
    Public Const VDS_FILE_MODBUS_PROTOCOL As String = "#145"
    Public Const VDS_FILE_RADIO_DIALOUTSCHEDULE As String = "#146"
    Public Const VDS_FILE_RADIO_MODEMINITSTRING As String = "#147"
    ''' <summary>
    ''' Queued only when the device hardware revision is 4 or more.
    ''' </summary>
    Public Const VDS_FILE_BATTERY_TYPE As String = "#077"

    ''' <summary>
    ''' Passed to ScheduleDeviceFileReads as the cache batch file name for the general page.
    ''' </summary>
    Public Const VDS_FILE_BATCH_GENERAL As String = "bgnrl"

#End Region

    ''' <summary>
    ''' An empty ContextID starts a load. Any other ContextID is one reply, with Response holding
    ''' its text and ReturnCode its status.
    ''' </summary>
    Public Sub LoadConfigGeneralPage(Optional ByVal ContextID As String = "", Optional ByVal Response As String = "", Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)
        Dim strTemp As String
        Dim objTextBox As TextBox = Nothing
        Dim DisableControls() As Control = {}

        If Not IsRunningOk() Then
            Exit Sub
        End If

        ' Load mode: the firmware buttons stay disabled until the modem init string reply enables
        ' them.
        If ContextID.Length = 0 Then

            With frmMain
                .btnUpgradeFirmware.Enabled = False
                .btnDowngradeFirmware.Enabled = False
            End With

            UpdateDeviceTimeGasMeter(frmMain.lbDeviceTimeConfGen)

            ' Without a device, only the device time label is updated.
            If (VDSDevice Is Nothing) Then Exit Sub
            VDSDevice.GetBatteryReplaceDate()
            VDSDevice.LoadFactoryData()
            SetDateTimeControls(frmMain.dateConfGenBatteryReplaced, VDSDevice.Device.BatteryDate, frmMain.lbBatteryReplaceDate, "Batt. replaced:")
            SetDateTimeControls(frmMain.dateConfGenBuildDate, VDSDevice.Device.FactoryDate, frmMain.lbBuildDate, "Build date:")

            With frmMain.txtConfGenSerial
                .Text = VDSDevice.Device.SerialNo
                ' The serial box is editable only when the serial is blank or all zeros after
                ' trimming. "000000" becomes "" and enables the box, while "001234" becomes "1234"
                ' and leaves it locked.
                .Enabled = (Trim(Replace(.Text, "0", "")) = "")
                .Tag = .Text
            End With


            ' The group is set before scheduling, so the reads below are queued under the GENERAL
            ' group.
            VDSDevice.CommandScheduler.GroupID = CSG_GENERAL
            Dim filenames As String() = {VDS_FILE_GAS_DAY_START,
                VDS_FILE_MODBUS_ENABLED,
                VDS_FILE_MODBUS_SLAVE_ID,
                VDS_FILE_MODBUS_PROTOCOL,
                VDS_FILE_RADIO_DIALOUTSCHEDULE,
                VDS_FILE_RADIO_MODEMINITSTRING}

            ' The battery group is shown, and its file read, only on hardware revision 4 or later.
            If VDSDevice.Device.HardwareRevision >= 4 Then
                frmMain.gbBattery.Visible = True
                AppendElement(filenames, VDS_FILE_BATTERY_TYPE)
            Else
                frmMain.gbBattery.Visible = False
            End If

            ' StatusProcess is left out, so each reply shows the same status text as its query.
            ScheduleDeviceFileReads(VDSDevice.CommandScheduler, filenames, "Reading general settings...", , VDS_FILE_BATCH_GENERAL)

        Else
            If ReturnCode = RETURN_CODE_FILE_SUCCESS Then
                strTemp = Response
            Else
                strTemp = ""
            End If

            ' A failed or empty reply becomes "0" before the case-by-case bounding.
            If strTemp = "" Then strTemp = "0"

            Select Case ContextID
                Case CSID_COUNTS_CORRECTED_UNCORRECTED

                    If Not frmMain.txtConfGenUncorrected.Enabled Then
                        PopulateTextControl(frmMain.txtConfGenUncorrected, "?", "?", True)
                    End If
                    If Not frmMain.txtConfGenCorrected.Enabled Then
                        PopulateTextControl(frmMain.txtConfGenCorrected, "?", "?", True)
                    End If

                    ' For the counts reply, the count boxes show "?" unless they are already
                    ' enabled.
                    DisableControls = New Control() {frmMain.Label183, frmMain.Label184, frmMain.Label119, frmMain.Label120}

                Case VDS_FILE_GAS_DAY_START

                    ' The hour is bounded with limits 0 and 23, and Tag keeps the value as read
                    ' from the device.
                    strTemp = ReturnBoundedValue(Val(strTemp), 0, 23).ToString()

                    With frmMain.numConfGenStartingHr
                        .Value = strTemp
                        .Tag = strTemp
                        .Enabled = True
                    End With

                    DisableControls = New Control() {frmMain.Label136}

                Case VDS_FILE_MODBUS_ENABLED

                    strTemp = ReturnBoundedValue(Val(strTemp), 0, 1).ToString()

                    ' Checked is set while the box is disabled, and the box is enabled only
                    ' afterwards.
                    With frmMain.cbConfGenModBusEn
                        .Enabled = False
                        .Checked = (strTemp = "1")
                        .Tag = strTemp
                        .Enabled = True
                    End With

                Case VDS_FILE_MODBUS_SLAVE_ID

                    ' The slave ID is bounded with limits 0 and 254.
                    strTemp = ReturnBoundedValue(Val(strTemp), 0, 254).ToString()
                    PopulateTextControl(frmMain.txtConfGenModBusId, strTemp, strTemp, True)

                Case VDS_FILE_MODBUS_PROTOCOL

                    strTemp = ReturnBoundedValue(Val(strTemp), 0, 1).ToString()
                    frmMain.ddModbusProtocol.SelectedIndex = strTemp
                    frmMain.ddModbusProtocol.Tag = strTemp
                    ' The protocol, slave ID and label follow the ModBus checkbox, which the
                    ' MODBUS_ENABLED reply sets; that file is scheduled ahead of this one.
                    frmMain.ddModbusProtocol.Enabled = frmMain.cbConfGenModBusEn.Checked
                    frmMain.txtConfGenModBusId.Enabled = frmMain.cbConfGenModBusEn.Checked
                    frmMain.Label172.Enabled = frmMain.cbConfGenModBusEn.Checked

                Case VDS_FILE_RADIO_DIALOUTSCHEDULE
                    strTemp = ReturnBoundedValue(Val(strTemp), 0, 144).ToString()

                    ' A failed read selects index 144, the same as the upper bound, and leaves Tag
                    ' unchanged.
                    If ReturnCode = RETURN_CODE_FILE_SUCCESS Then
                        frmMain.ddDialOutTime.SelectedIndex = strTemp
                        frmMain.ddDialOutTime.Tag = strTemp
                    Else
                        frmMain.ddDialOutTime.SelectedIndex = 144
                    End If

                    frmMain.ddDialOutTime.Enabled = True
                Case VDS_FILE_RADIO_MODEMINITSTRING
                    frmMain.txtModemInitString.Text = strTemp
                    frmMain.txtModemInitString.Tag = strTemp
                    frmMain.txtModemInitString.Enabled = True
                    ' The telemetry test is enabled only when a dial-out time other than index 144
                    ' is selected. After a failed dial-out read, that index is 144, so the test
                    ' stays disabled.
                    frmMain.dialOutTelemetryTest.Enabled = (frmMain.ddDialOutTime.SelectedIndex <> 144)
                    ' This is the last of the base six files, so the firmware buttons disabled at
                    ' load start are enabled here.
                    DisableControls = New Control() {frmMain.Label274, frmMain.Label275, frmMain.btnUpgradeFirmware, frmMain.btnDowngradeFirmware}

                Case VDS_FILE_BATTERY_TYPE
                    'VDS device file 77 can only be read/written to when the device is in service mode!
                    If ReturnCode = RETURN_CODE_FILE_SUCCESS Then
                        frmMain.cbBatteryType.SelectedIndex = ReturnBoundedValue(Val(strTemp), 0, 1)
                        frmMain.cbBatteryType.Tag = frmMain.cbBatteryType.SelectedIndex
                        DisableControls = New Control() {frmMain.Label64, frmMain.cbBatteryType, frmMain.btnBatteryReplaceMode}
                    End If
            End Select

            ' Every control gathered for this reply is enabled, despite the array's name.
            For Each ctlTemp As Control In DisableControls
                ctlTemp.Enabled = True
            Next

        End If


    End Sub

    ''' <summary>
    ''' Whether the picker accepted NewDate decides the title text. An accepted date keeps the given
    ''' title in black; otherwise "Build date:" becomes "Set Build date:" in red.
    ''' </summary>
    Private Sub SetDateTimeControls(ByVal DateTimePicker As DateTimePicker, ByVal NewDate As DateTime, ByVal TitleLabel As Label, ByVal TitleText As String)

        If SetDateTimePickerValue(DateTimePicker, NewDate, Nothing) Then
            TitleLabel.Text = TitleText
            TitleLabel.ForeColor = Color.Black
        Else
            TitleLabel.Text = "Set " & TitleText
            TitleLabel.ForeColor = Color.Red
        End If

    End Sub

    'Parameters:
    '  CommandScheduler - Reference to the VDSDevice command scheduler
    '  DeviceFileNames - Array of file names to read from device
    '  StatusExecute - Status description for the query commands
    '  StatusProcess - Status description for the reply commands
    '  CacheBatchFilename - When not empty, file names are copied to the file cache file memory buffer
    Private Sub ScheduleDeviceFileReads(ByVal CommandScheduler As CCommandScheduler,
        ByVal DeviceFileNames() As String,
        Optional ByVal StatusExecute As String = "",
        Optional ByVal StatusProcess As String = "",
        Optional ByVal CacheBatchFilename As String = "")

        Dim strDeviceFileName As String
        Dim strStatusQuery As String
        Dim strStatusReply As String
        Dim strParts() As String
        Dim strTemp() As String = {}
        Dim strStatusReadCache As String

        CacheBatchFilename = ""


        If CommandScheduler Is Nothing Then
            Exit Sub
        End If

        'add the commands to read the files from cache first
        If CacheBatchFilename.Length > 0 Then

            For Each strDeviceFileName In DeviceFileNames
                If strDeviceFileName.IndexOf("|") > -1 Then
                    strParts = Split(strDeviceFileName, "|")
                    If strParts.Length = 2 Then
                        strDeviceFileName = strParts(0)
                        StatusExecute = strParts(1)
                    End If
                End If
                AppendText(strTemp, "ft" & strDeviceFileName, True)
            Next

            strStatusReadCache = StatusExecute.Replace("Downloading", "Reading")

            If strTemp.Length > 0 Then
                CommandScheduler.ScheduleCommand(CSCMD_DEVICE_FILE_EXECUTE & CacheBatchFilename & "|" & Join(strTemp, " "), "", "", strStatusReadCache, strStatusReadCache)
            End If

        End If

        'add file commands
        For Each strDeviceFileName In DeviceFileNames

            ' An entry may take the form "name|status"; only a two-part split changes the file
            ' name or status.
            strStatusQuery = StatusExecute
            If StatusProcess.Length > 0 Then strStatusReply = StatusProcess Else strStatusReply = strStatusQuery
            If strDeviceFileName.IndexOf("|") > -1 Then
                strParts = Split(strDeviceFileName, "|")
                If strParts.Length = 2 Then
                    strDeviceFileName = strParts(0)
                    StatusExecute = strParts(1)
                    If strStatusReply.Length = 0 Then strStatusReply = StatusExecute
                End If
            End If


            ' The bare file name is passed as the second argument. It is the same string that
            ' LoadConfigGeneralPage's Select Case compares ContextID against, so "#025" is queued
            ' as "DFR|#025".
            CommandScheduler.ScheduleCommand(CSCMD_DEVICE_FILE_READ & strDeviceFileName, strDeviceFileName, "", strStatusQuery, strStatusReply)
        Next

    End Sub

End Module
