' Drives the alarm editing page and the screen's connection-dependent state. When alarms are
' selected, HandleEditAlarms clears the type checklist and feeds every alarm to
' UpdateAlarmEditForm. The first selected alarm sets the checks, and later ones mark any differing
' checks Indeterminate. HandleEditAlarmsUpdate refuses to save while checks are unresolved or
' conflict with 'Auto Reset', then UpdateAlarmConfig writes each selected alarm's config code, and
' for a single selection its trigger value, to numbered device files before the device alarm
' application is reloaded. RefreshAccessState keeps Static state between calls to detect
' connection changes and to block re-entry while it runs.
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography

Partial Module modGlobal

    ''' <summary>
    ''' Return code checked against DeviceFileRead and GetLiveReadings results in
    ''' RefreshAccessState, so an access-denied read shows a privilege message instead of a generic
    ''' failure.
    ''' </summary>
    Public Const RETURN_CODE_FILE_ACCESS_DENIED As Integer = -420

    ''' <summary>
    ''' Page IDs compared with CurrentPageID in RefreshAccessState; live readings are only fetched
    ''' while one of these pages or the device info page is shown.
    ''' </summary>
    Public Const PID_ALARMS As String = "ALARMS"
    Public Const PID_CALIBRATION As String = "CALIBRATEFULL"

    ''' <summary>
    ''' Does nothing unless the device link is running and the gas meter is enabled, so the edit
    ''' form keeps its previous contents otherwise.
    ''' </summary>
    Public Sub HandleEditAlarms()

        With frmMain
            If IsRunningOk() AndAlso IsGasMeterEnabled Then

                ' Starts from an all-clear checklist so the merge in UpdateAlarmEditForm begins
                ' from a known state.
                For i = 0 To .clbAlarmsType.Items.Count - 1
                    .clbAlarmsType.SetItemChecked(i, False)
                Next
                ' Tag True means no selected alarm has been applied yet; the first selected alarm
                ' overwrites the checks instead of being compared against them, and it resets Tag
                ' to False.
                .clbAlarmsType.Tag = True

                ' Every alarm is passed, but only those selected in lvAlarms change the form, so
                ' the order here decides which selected alarm counts as the first.
                With VDSDevice.Alarms
                    UpdateAlarmEditForm(.GasPressureHigh)
                    UpdateAlarmEditForm(.GasPressureLow)
                    UpdateAlarmEditForm(.GasTempHigh)
                    UpdateAlarmEditForm(.GasTempLow)
                    UpdateAlarmEditForm(.AuxPressureHigh)
                    UpdateAlarmEditForm(.AuxPressureLow)
                    UpdateAlarmEditForm(.CaseTempHigh)
                    UpdateAlarmEditForm(.CaseTempLow)
                    UpdateAlarmEditForm(.MaxHourlyQty)
                    UpdateAlarmEditForm(.MaxDailyQty)
                    UpdateAlarmEditForm(.DigitalIn1)
                    UpdateAlarmEditForm(.DigitalIn2)
                    UpdateAlarmEditForm(.DigitalIn3)
                    UpdateAlarmEditForm(.DigitalIn4)
                    UpdateAlarmEditForm(.BatteryLow)
                    UpdateAlarmEditForm(.BatteryTimeOver)
                    UpdateAlarmEditForm(.LowFreeSpace)
                End With
            End If
        End With
    End Sub
    Private Sub UpdateAlarmEditForm(ByRef alarmData As CVDS3000.VDSAlarmData)
        With frmMain
            ' IndexNo is the alarm's row in lvAlarms; alarms whose row is not selected leave the
            ' form untouched.
            If .lvAlarms.Items(alarmData.IndexNo).Selected Then

                ' True for the first applied alarm (Tag still True) or when at most one row is
                ' selected; in both cases the alarm's bits are copied straight into the checklist
                ' rather than merged.
                Dim isMultiEdit As Boolean = CBool(.clbAlarmsType.Tag) Or (.lvAlarms.SelectedItems.Count <= 1)
                Dim alarmTitle As String = alarmData.Title
                Dim alarmUnit As String = alarmData.Unit
                Dim alarmValue As String = alarmData.TriggerValue
                Dim alarmCode As Integer = alarmData.ConfigCode

                ' With exactly one row selected, the title, trigger value, limits and unit are
                ' shown; otherwise only the shared check states can be edited and the value box is
                ' disabled.
                If .lvAlarms.SelectedItems.Count = 1 Then
                    .gbAlarmsEdit.Text = "Edit Alarm: " & alarmTitle

                    'trigger value
                    If alarmData.TriggerValueFileNo = 0 Then
                        ' A trigger file number of 0 means the alarm has no trigger value on the
                        ' device, so the box is cleared and locked.
                        .txtAlarmsValue.Text = ""
                        .txtAlarmsValue.Enabled = False
                    Else
                        .txtAlarmsValue.Text = alarmValue
                        .txtAlarmsValue.Enabled = True
                    End If
                    ' Both limits at 0 means no range applies; UpdateAlarmConfig uses the same
                    ' test to skip clamping.
                    If alarmData.LowerLimit = 0 And alarmData.UpperLimit = 0 Then
                        .lblAlarmsLimit.Visible = False
                        .lblAlarmsHelperText.Visible = False
                    Else
                        .lblAlarmsLimit.Visible = True
                        .lblAlarmsHelperText.Visible = True
                        .lblAlarmsLimit.Text = "Between: " & CStr(alarmData.LowerLimit) & " and " & CStr(alarmData.UpperLimit)
                        .lblAlarmsHelperText.Text = alarmData.helpertext
                    End If
                    .lblAlarmsUnit.Text = alarmUnit
                Else
                    .gbAlarmsEdit.Text = "Multiple alarms selected"
                    .lblAlarmsLimit.Visible = False
                    .lblAlarmsLimit.Text = ""
                    .lblAlarmsHelperText.Text = ""
                    .lblAlarmsHelperText.Visible = False
                    ' Placeholder text only; UpdateAlarmConfig writes no trigger value when more
                    ' than one row is selected, so it is never sent to the device.
                    .txtAlarmsValue.Text = STR_NA
                    .txtAlarmsValue.Enabled = False
                End If

                'set alarm config codes
                For i As Integer = 0 To .clbAlarmsType.Items.Count - 1
                    ' Bit i of the config code maps to checklist item i, lowest bit first. For
                    ' code 10 (binary 1010), item 0 gets bit 0 = 0, then the shifts leave 5, 2 and
                    ' 1, so items 1 and 3 are checked.
                    Dim itemChecked As Boolean = ((alarmCode And 1) <> 0)

                    If isMultiEdit Then
                        'just apply this alarm code to all alarms
                        .clbAlarmsType.SetItemChecked(i, itemChecked)
                    Else
                        Dim currentCheckState As Boolean, newCheckState As Boolean

                        currentCheckState = .clbAlarmsType.GetItemChecked(i)
                        newCheckState = itemChecked

                        ' A differing bit turns the item Indeterminate. GetItemChecked reports
                        ' Indeterminate as checked, so an item stays Indeterminate for every later
                        ' alarm.
                        If currentCheckState Xor newCheckState Then
                            .clbAlarmsType.SetItemCheckState(i, CheckState.Indeterminate)
                        End If
                    End If

                    ' Shifts the code right so the next item reads the next bit.
                    alarmCode >>= 1

                Next

                ' From here on, further selected alarms in this pass are merged against the checks
                ' already set.
                .clbAlarmsType.Tag = False
                .gbAlarmsEdit.Enabled = True
            End If
        End With

    End Sub

    Public Sub HandleEditAlarmsUpdate()
        Dim i As Integer, j As Integer
        ' Collect, through AppendText, the names of unresolved items and of items that clash with
        ' 'Auto Reset'; each list blocks the save if it is non-empty.
        Dim indeterminateChecks() As String = {}
        Dim autoResetExcludeChecks() As String = {}
        ' Defaults to Yes so a single-row update skips the confirmation and goes straight to
        ' writing.
        Dim msgboxResult As MsgBoxResult = MsgBoxResult.Yes
        Dim celIndent As String = " - "
        If IsRunningOk() Then

            With frmMain.clbAlarmsType
                For i = 0 To .Items.Count - 1
                    Dim s As String

                    'indeterminate check
                    If .GetItemCheckState(i) = CheckState.Indeterminate Then
                        ' Collects each checklist item the user left Indeterminate after a
                        ' multi-selection merge.
                        s = (frmMain.clbAlarmsType.GetItemText(frmMain.clbAlarmsType.Items(i)))
                        AppendText(indeterminateChecks, s, True)
                    End If

                    'auto-reset check
                    If (.Items(i).ToString() = "Auto Reset") AndAlso (.GetItemCheckState(i) = CheckState.Checked) Then
                        ' When 'Auto Reset' is fully checked, scans every other item that is
                        ' checked or Indeterminate for types that may not be combined with it.
                        For j = 0 To .Items.Count - 1
                            If j <> i AndAlso .GetItemCheckState(j) <> CheckState.Unchecked Then
                                ' InStr returns a position above 0 when the item text occurs
                                ' anywhere in the pipe-separated list, compared
                                ' case-insensitively.
                                If InStr("Send SMS Warning|Send Email Warning|Log to Event Log", .Items(j).ToString(), CompareMethod.Text) <> 0 Then
                                    s = .Items(j).ToString()
                                    AppendText(autoResetExcludeChecks, s, True)
                                End If
                            End If
                        Next j
                    End If
                Next
            End With

            'check for error conditions
            If indeterminateChecks.Length > 0 Then
                ' Unresolved items are reported first, and nothing is written until they are set
                ' or cleared.
                AppMsgBox("Please set/clear the following alarm types before updating changes to " & CStr(frmMain.lvAlarms.SelectedItems.Count) & " alarms:" & vbCrLf & celIndent & Join(indeterminateChecks, vbCrLf & celIndent), MsgBoxStyle.Exclamation, "")
            ElseIf autoResetExcludeChecks.Length > 0 Then
                AppMsgBox("Cannot enable the following alarm types while 'Auto Reset' is enabled:" & vbCrLf & celIndent & Join(autoResetExcludeChecks, vbCrLf & celIndent) & vbCrLf & vbCrLf & "Clear 'Auto Reset' to use these alarm types.", MsgBoxStyle.Exclamation, "")
            Else
                ' Applying to several alarms overwrites all their type bits with the checklist, so
                ' the user must confirm, with No as the default button.
                If frmMain.lvAlarms.SelectedItems.Count > 1 Then
                    msgboxResult = AppMsgBox("Are you sure you want to apply *all* alarm types as indicated by check boxes to " & CStr(frmMain.lvAlarms.SelectedItems.Count) & " alarms?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Alarms")
                End If

                If msgboxResult = MsgBoxResult.Yes Then
                    With VDSDevice.Alarms
                        ' Stops at the first alarm that fails. Alarms already written keep their
                        ' new settings, and the reload and page refresh are skipped.
                        If Not UpdateAlarmConfig(.GasPressureHigh) Then Exit Sub
                        If Not UpdateAlarmConfig(.GasPressureLow) Then Exit Sub
                        If Not UpdateAlarmConfig(.GasTempHigh) Then Exit Sub
                        If Not UpdateAlarmConfig(.GasTempLow) Then Exit Sub
                        If Not UpdateAlarmConfig(.AuxPressureHigh) Then Exit Sub
                        If Not UpdateAlarmConfig(.AuxPressureLow) Then Exit Sub
                        If Not UpdateAlarmConfig(.CaseTempHigh) Then Exit Sub
                        If Not UpdateAlarmConfig(.CaseTempLow) Then Exit Sub
                        If Not UpdateAlarmConfig(.MaxHourlyQty) Then Exit Sub
                        If Not UpdateAlarmConfig(.MaxDailyQty) Then Exit Sub
                        If Not UpdateAlarmConfig(.DigitalIn1) Then Exit Sub
                        If Not UpdateAlarmConfig(.DigitalIn2) Then Exit Sub
                        If Not UpdateAlarmConfig(.DigitalIn3) Then Exit Sub
                        If Not UpdateAlarmConfig(.DigitalIn4) Then Exit Sub
                        If Not UpdateAlarmConfig(.BatteryLow) Then Exit Sub
                        If Not UpdateAlarmConfig(.BatteryTimeOver) Then Exit Sub
                        If Not UpdateAlarmConfig(.LowFreeSpace) Then Exit Sub
                    End With

                    ' A result of 1 means the device alarm application reloaded; any other value
                    ' means the files were written but not yet in effect.
                    If VDSDevice.ReloadApplication(CVDS3000.VDSApplications.ALARM, False) = 1 Then
                        AppMsgBox("Alarms data successfully updated", MsgBoxStyle.Information, "")
                    Else
                        AppMsgBox("Alarms data was saved, but alarm system failed to reload", MsgBoxStyle.Exclamation, "")
                    End If

                    ' Redraws the alarms page from the updated cached alarm data.
                    DisplayAlarmsPage()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns False only when the link is down or a device read or write fails; an unselected
    ''' alarm is skipped and returns True.
    ''' </summary>
    Private Function UpdateAlarmConfig(ByRef alarmData As CVDS3000.VDSAlarmData) As Boolean
        ' With several rows selected, only the config code is written and each alarm keeps its own
        ' trigger value.
        Dim multiEdit As Boolean = (frmMain.lvAlarms.SelectedItems.Count > 1)
        If IsRunningOk() Then
            If frmMain.lvAlarms.Items(alarmData.IndexNo).Selected Then
                Dim retVal As Integer
                Dim alarmValue As String
                Dim fileNoStr As String
                Dim triggerNum As Double
                retVal = 0
                With frmMain
                    alarmValue = .txtAlarmsValue.Text
                    ' Rebuilds the config code from checklist items 0 to 7 as bits 0 to 7, the
                    ' reverse of the decoding in UpdateAlarmEditForm; items 0 and 4 checked give 1
                    ' + 16 = 17.
                    If .clbAlarmsType.GetItemChecked(0) = True Then
                        retVal = retVal + 1
                    End If
                    If .clbAlarmsType.GetItemChecked(1) = True Then
                        retVal = retVal + 2
                    End If
                    If .clbAlarmsType.GetItemChecked(2) = True Then
                        retVal = retVal + 4
                    End If
                    If .clbAlarmsType.GetItemChecked(3) = True Then
                        retVal = retVal + 8
                    End If
                    If .clbAlarmsType.GetItemChecked(4) = True Then
                        retVal = retVal + 16
                    End If
                    If .clbAlarmsType.GetItemChecked(5) = True Then
                        retVal = retVal + 32
                    End If
                    If .clbAlarmsType.GetItemChecked(6) = True Then
                        retVal = retVal + 64
                    End If
                    If .clbAlarmsType.GetItemChecked(7) = True Then
                        retVal = retVal + 128
                    End If
                End With

                'write config code
                If alarmData.ConfigFileNo > 0 Then
                    ' Device files are addressed as "#" plus a three-digit number, so file 7
                    ' becomes "#007".
                    fileNoStr = "#" & Format(alarmData.ConfigFileNo, "000")
                    Dim data As String = retVal.ToString()
                    ' The link is rechecked right before each device write, because earlier steps
                    ' may take time.
                    If Not IsRunningOk() Then Return False
                    ' A write result below 1 is treated as failure.
                    If VDSDevice.DeviceFileWrite(data, fileNoStr, False, 0) < 1 Then
                        AppMsgBox("Error writing alarm config. settings for '" & alarmData.Title & "'.", MsgBoxStyle.Critical, "")
                        Return False
                    End If
                    ' The cached code is updated only after a successful write, so the in-memory
                    ' alarm matches the device.
                    alarmData.ConfigCode = retVal
                End If

                If multiEdit = False Then
                    'write trigger value
                    If alarmData.TriggerValueFileNo > 0 Then
                        ' Clamps the typed value into the alarm's range. With limits 5 to 100,
                        ' "150" becomes 100, and "abc" fails CDbl, becomes 0 and is raised to 5.
                        If alarmData.LowerLimit <> 0 Or alarmData.UpperLimit <> 0 Then
                            Try
                                triggerNum = CDbl(alarmValue)
                            Catch ex As Exception
                                triggerNum = 0
                            End Try
                            If triggerNum < alarmData.LowerLimit Then
                                triggerNum = alarmData.LowerLimit
                            End If
                            If triggerNum > alarmData.UpperLimit Then
                                triggerNum = alarmData.UpperLimit
                            End If
                            alarmValue = triggerNum.ToString()
                            ' Writes the clamped value back into the box so the user sees what was
                            ' actually saved.
                            frmMain.txtAlarmsValue.Text = alarmValue
                        End If
                        fileNoStr = "#" & Format(alarmData.TriggerValueFileNo, "000")
                        Dim data As String
                        ' A bitmask means the trigger file holds several flags. The current value
                        ' is read back and only the masked bits are changed; with file value 5 and
                        ' bitmask 4, entering 0 gives 5 And Not 4 = 1.
                        If alarmData.bitmask > 0 Then
                            'reading device registry file if it has a bitmask attached
                            data = "0"
                            If VDSDevice.DeviceFileRead(data, fileNoStr) < 1 Then
                                AppMsgBox("Error reading alarm trigger value for '" & alarmData.Title & "'.", MsgBoxStyle.Critical, "")
                                Return False
                            End If
                            If CInt(alarmValue) = 1 Then
                                data = CStr(CLng(data) Or alarmData.bitmask)
                            Else
                                data = CStr(CLng(data) And (Not alarmData.bitmask))
                            End If
                        Else
                            data = alarmValue
                        End If

                        If Not IsRunningOk() Then Return False
                        If VDSDevice.DeviceFileWrite(data, fileNoStr, False, 0) < 1 Then
                            AppMsgBox("Error writing alarm trigger value for '" & alarmData.Title & "'.", MsgBoxStyle.Critical, "")
                            Return False
                        End If
                        ' The cached trigger value is updated only after the device write
                        ' succeeds.
                        alarmData.TriggerValue = alarmValue
                    End If
                End If
            End If
        Else
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Converts a config code into a comma-separated list of the enabled types in bit order, or
    ''' "Unset" when the code is 0.
    ''' </summary>
    Private Function GetAlarmConfigString(ByVal configValue As Integer) As String
        Dim s As String = ""
        If configValue = 0 Then
            s = "Unset"
        Else
            s = ""
            If (configValue And 1) > 0 Then s = "AutoReset"
            If (configValue And 2) > 0 Then s &= ",SMS"
            If (configValue And 4) > 0 Then s &= ",Email"
            If (configValue And 8) > 0 Then s &= ",Log"
            If (configValue And 16) > 0 Then s &= ",R1"
            If (configValue And 32) > 0 Then s &= ",R2"
            If (configValue And 64) > 0 Then s &= ",R3"
            If (configValue And 128) > 0 Then s &= ",R4"

            ' A leading comma appears whenever bit 0 is clear; code 10 builds ",SMS,Log" and
            ' returns "SMS,Log".
            If s.Substring(0, 1) = "," Then s = s.Substring(1)
        End If
        Return s
    End Function

    ''' <summary>
    ''' Splits a second count into days, hours, minutes and seconds by repeated Mod and integer
    ''' division. For 90061 this gives 1 second, 1 minute, 1 hour and 1 day, so it returns "1 Days
    ''' 01:01:01"; the day part is left out when it is 0.
    ''' </summary>
    Public Function SecondsToTimeString(ByVal Seconds As Integer) As String
        Dim locSeconds, locMinutes, locHours, locDays As Integer
        Dim tempvalue As Integer = Seconds
        locSeconds = tempvalue Mod 60
        tempvalue = (tempvalue - locSeconds) \ 60
        locMinutes = tempvalue Mod 60
        tempvalue = (tempvalue - locMinutes) \ 60
        locHours = tempvalue Mod 24
        tempvalue = (tempvalue - locHours) \ 24
        locDays = tempvalue
        SecondsToTimeString = ""
        If locDays > 0 Then
            SecondsToTimeString = locDays.ToString & " Days "
        End If
        SecondsToTimeString = SecondsToTimeString & Format(locHours, "00") & ":"
        SecondsToTimeString = SecondsToTimeString & Format(locMinutes, "00") & ":"
        SecondsToTimeString = SecondsToTimeString & Format(locSeconds, "00")
    End Function

    Public Sub RefreshLinkQuality()
        Dim ZigBeeLQ As Double
        Dim lastUpdate As DateTime
        Dim showText As String = ""
        Dim sCalcErr As Boolean = False
        ' Reads link quality only when a ZigBee port exists; otherwise the value stays 0, the
        ' update time stays at its default and the label text is empty.
        If VDSDevice IsNot Nothing _
                    AndAlso VDSDevice.CommStream IsNot Nothing _
                    AndAlso VDSDevice.CommStream.ZigBeePort IsNot Nothing Then
            VDSDevice.CommStream.ZigBeePort.GetLinkQuality(ZigBeeLQ, lastUpdate)
            sCalcErr = True
            ' Link quality is a fraction, scaled to a whole-number percentage, so 0.734 is shown
            ' as "73%".
            showText = Format(ZigBeeLQ * 100, "0") & "%"
        End If

        'update progress bar
        Dim temp As Double
        ' temp is passed as the last argument and then used as the blend amount between the form
        ' background and black for the label text.
        PaintZigBeeLinkQuality(ZigBeeLQ, lastUpdate, sCalcErr, Nothing, Nothing, temp)
        frmMain.lbZigBeeLinkQuality.Text = showText
        frmMain.lbZigBeeLinkQuality.ForeColor = ReturnTransitionColor(frmMain.BackColor, Color.Black, temp)
    End Sub

    Public Sub RefreshAccessState(Optional RefreshLiveReadings As Boolean = False)
        ' Static locals keep their values between calls; isProcessing makes any call made while
        ' one is in progress return immediately.
        Static isProcessing As Boolean = False
        Static lastFileNo As Integer
        Static lData As CVDS3000.VDSLiveReadings

        If isProcessing Then Exit Sub
        isProcessing = True

        ' On Error Resume Next continues after any failing statement, so the state update and the
        ' release of isProcessing at the end are still reached.
        On Error Resume Next

        ' Starts as True so that a first call without a connection still runs the disconnected
        ' branch.
        Static prevEnabledState As Boolean = True

        ' Counts as connected only when the gas meter is both enabled and connected.
        Dim EnabledState As Boolean = False

        'configuration tab
        If IsGasMeterEnabled Then
            If GasMeter.IsConnected Then
                EnabledState = True
            End If
        End If

        Dim connString As String = ""

        With frmMain
            ' Readout controls that are enabled or disabled together; when disconnecting, any
            ' TextBoxes among them are also cleared.
            Dim allItems() As Control =
                {
                    .btnRefreshStatus _
                    , .lbDevUncorrected _
                    , .lbDevCorrected _
                    , .lbDevPressure _
                    , .lbDevPressureAux _
                    , .lbDevTemperature _
                    , .lbCaseTemperature _
                    , .lbDevPCF _
                    , .lbGasPressTitle _
                    , .lbAuxPressTitle _
                    , .lbGasTempTitle _
                    , .lbCaseTempTitle _
                    , .lbUncorrVolTitle _
                    , .lbCorrVolTitle _
                    , .lbPCFTitle _
                }

            If Not .lblConnection.Visible Then
                .lblConnection.Visible = True
            End If

            ' Runs only when the connection state has changed or a refresh was requested. Previous
            ' True with now disconnected gives True Xor False; previous False with a request gives
            ' False Xor True, and the branch still follows EnabledState.
            If prevEnabledState Xor (EnabledState Or boolRequestRefreshAccessState) Then
                boolRequestRefreshAccessState = False

                If NavTreePropertyManager IsNot Nothing Then
                    NavTreePropertyManager.updateTreeNodePropertyStates("")
                End If

                If EnabledState = False Then
                    .lblConnection.Text = "Disconnected"
                    .lblConnection.ForeColor = Color.Silver
                    .lblConnection.Visible = True
                    .btnAuthenticate.Visible = False
                    .btnSiteUpdate.Enabled = False
                    .btnDownLogDownload.Enabled = False
                    .btnDownProfDownload.Enabled = False
                    .btnDownAllDownload.Enabled = False
                    .chkDownAlarmsClearAll.Enabled = False
                    .lbDevTime.Text = ""
                    .btnAlarmsUpdate.Enabled = False
                    .btnAlarmsReset.Enabled = False
                    .btnConfGenSyncTime.Enabled = False
                    .btnConfAccUpdate.Enabled = False
                    .cbConfAccUsers.Enabled = False
                    .btnConfUpdateDisplay.Enabled = False
                    .btnConfUpdateModem.Enabled = False
                    .btnConfMsgUpdate.Enabled = False
                    .btnConfUpdateSampler.Enabled = False
                    .btnDevReboot.Enabled = False
                    .btnDownProfClearAll.Enabled = False
                    .btnDownLogClearAll.Enabled = False
                    .btnConfGenUpdate.Enabled = False
                    .btnUpgradeFirmware.Enabled = False
                    .btnDowngradeFirmware.Enabled = False
                    .btnConfMSchUpdate.Enabled = False
                    .btnConfTransCoefUpdate.Enabled = False
                    .btnConfTransUpdate.Enabled = False
                    .btnCalStartQuick.Enabled = False
                    ' Device and scheduler management stay available while disconnected, but only
                    ' when ReturnIsIdle allows it; the scheduler button mirrors the devices
                    ' button.
                    .btnManageDevices.Enabled = ReturnIsIdle()
                    .btnManageScheduler.Enabled = .btnManageDevices.Enabled

                    SetControlsEnabledState(allItems, False)

                    For Each control As Control In allItems
                        If TypeOf control Is TextBox Then
                            control.Text = ""
                        End If
                    Next

                    'exceptions
                    .cbConModem.Enabled = True
                    ' These connection settings are re-enabled after the bulk disable so the user
                    ' can set up a new connection while disconnected.
                    .cbConSerial.Enabled = True
                    .cbBaudRate.Enabled = True
                    .cbTimeout.Enabled = True
                    ' The ZigBee selector stays locked while the dongle-detection text is shown in
                    ' it.
                    .cbConZigbee.Enabled = (.cbConZigbee.Text <> STR_DETECTING_ZIGBEE_DONGLES)
                    .txtConModemInitString.Enabled = True
                    .txtConModemPhone.Enabled = True

                    'make all site info fields read-only
                    SetControlsReadOnlyState(ReturnControlsInCollection(.gbSiteInfo.Controls), True)
                    SetControlsReadOnlyState(ReturnControlsInCollection(.gbSiteInfoMeter.Controls), True)

                    'clear memory of alarms and config
                    frmMain.pageAlarms.Tag = ""
                    frmMain.pageConfiguration.Tag = ""

                    ' Sends the user back to the connect page once the connection is lost.
                    frmMain.DisplayPage("CONNECT")
                Else
                    .lblConnectMsg.Visible = False
                    frmMain.HandleDetectDialogList("", "")
                    .lblConnection.Text = "Connected"
                    .lblConnection.ForeColor = Color.DarkGreen
                    .lblConnection.Visible = True
                    .btnAuthenticate.Visible = True
                    If VDSDevice IsNot Nothing Then
                        ' Site, alarm update and alarm reset buttons follow the rights of the
                        ' device's logged-in user.
                        .btnSiteUpdate.Enabled = VDSDevice.Device.User.CanAccessFiles
                        .btnAlarmsUpdate.Enabled = VDSDevice.Device.User.CanConfigAlarms
                        .btnAlarmsReset.Enabled = VDSDevice.Device.User.CanClearAlarms
                    End If
                    .btnConfGenSyncTime.Enabled = True
                    .cbConfAccUsers.Enabled = True
                    .btnConfUpdateDisplay.Enabled = True
                    .btnConfUpdateModem.Enabled = True
                    .btnConfMsgUpdate.Enabled = True
                    .btnConfUpdateSampler.Enabled = True
                    .btnDevReboot.Enabled = True
                    .btnDownLogDownload.Enabled = GasMeter.CanDownloadEventLog
                    .btnDownLogClearAll.Enabled = GasMeter.CanClearEventLog
                    .btnDownProfDownload.Enabled = GasMeter.CanDownloadProfileData
                    ' Downloading everything needs all three download capabilities at once.
                    .btnDownAllDownload.Enabled = GasMeter.CanDownloadProfileData And GasMeter.CanDownloadEventLog And GasMeter.CanDownloadAlarms
                    .chkDownAlarmsClearAll.Enabled = GasMeter.CanClearAlarms
                    ' Unchecks the box when clearing is not allowed, so the now-disabled option
                    ' cannot stay selected.
                    If GasMeter.CanClearAlarms = False Then
                        .chkDownAlarmsClearAll.Checked = False
                    End If
                    .btnDownProfClearAll.Enabled = GasMeter.CanClearProfileData
                    .btnConfGenUpdate.Enabled = True
                    .btnUpgradeFirmware.Enabled = True
                    .btnDowngradeFirmware.Enabled = True
                    .btnConfTransCoefUpdate.Enabled = True
                    .btnConfTransUpdate.Enabled = True
                    .btnCalStartQuick.Enabled = True
                    .btnManageDevices.Enabled = False
                    .btnManageScheduler.Enabled = False

                    SetControlsEnabledState(allItems, True)

                    'make all site info fields read-write
                    SetControlsReadOnlyState(ReturnControlsInCollection(.gbSiteInfo.Controls), False)
                    SetControlsReadOnlyState(ReturnControlsInCollection(.gbSiteInfoMeter.Controls), False)
                    If VDSDevice IsNot Nothing Then
                        ' The battery date is assigned only inside the picker's allowed range,
                        ' because a DateTimePicker rejects values outside it; anything else shows
                        ' MinDate.
                        If VDSDevice.Device.BatteryDate >= .dateConfGenBatteryReplaced.MinDate And VDSDevice.Device.BatteryDate <= .dateConfGenBatteryReplaced.MaxDate Then
                            .dateConfGenBatteryReplaced.Value = VDSDevice.Device.BatteryDate
                        Else
                            .dateConfGenBatteryReplaced.Value = .dateConfGenBatteryReplaced.MinDate
                        End If
                    End If
                End If
            End If
        End With


        'device tab
        If EnabledState Then
            With frmMain
                If IsRunningOk() Then
                    If VDSDevice IsNot Nothing Then
                        If modSettings.VDSSettings.Device.Runtime > 0 Then
                            ' Run time is the stored runtime plus the whole seconds since
                            ' connecting; a stored 3600 plus 90 seconds shows "01:01:30".
                            Dim runTime As Long = (Now.Ticks - VDSDevice.ConnectTimePC.Ticks) \ TimeSpan.TicksPerSecond
                            .lbDevRunTime.Text = SecondsToTimeString(modSettings.VDSSettings.Device.Runtime + CInt(runTime))
                        End If
                    End If
                    UpdateDeviceTimeGasMeter(Nothing)

                    'live readings
                    If RefreshLiveReadings = True And (CurrentPageID = PID_DEVICE_INFO Or CurrentPageID = PID_ALARMS Or CurrentPageID = PID_CALIBRATION) Then
                        ' "(FIXED?)" stays as the suffix when the fixed-factor configuration
                        ' cannot be read.
                        Dim measCharAuxPressureFixed As String = "(FIXED?)"
                        Dim measCharPressureFixed As String = "(FIXED?)"
                        Dim measCharTemperatureFixed As String = "(FIXED?)"
                        Dim measCharCaseTemperatureFixed As String = "(FIXED?)"

                        'VDSFixedFactors
                        Dim fixedFactorStr As String = ""
                        Dim fixedArr(-1) As Integer
                        ' Each fixedArr entry indexes these flags (0 none, 1 fixed, 2 fixed if
                        ' error), in the order pressure, temperature, aux pressure, case
                        ' temperature.
                        Dim fixedArrFlags() As String = {"", "  (FIXED)", "  (FIXED IF ERROR)"}
                        lastFileNo = VDSDevice.getFixedFactorConfig(fixedArr)
                        If lastFileNo > 0 Then
                            measCharPressureFixed = fixedArrFlags(fixedArr(0))
                            measCharTemperatureFixed = fixedArrFlags(fixedArr(1))
                            measCharAuxPressureFixed = fixedArrFlags(fixedArr(2))
                            measCharCaseTemperatureFixed = fixedArrFlags(fixedArr(3))
                        End If
                        ' A positive value in file #240 marks the correction factor as fixed, so
                        ' pressure and temperature are labelled as not used. The same result also
                        ' decides whether live readings are fetched below.
                        lastFileNo = VDSDevice.DeviceFileRead(connString, "#240")
                        If lastFileNo = RETURN_CODE_FILE_ACCESS_DENIED Then
                            AppMsgBox("You do not have the required access priveleges to download live readings", MsgBoxStyle.Critical, "")
                        Else
                            If lastFileNo > 0 Then
                                If Val(connString) > 0 Then
                                    fixedFactorStr = "  (FIXED)"
                                    measCharPressureFixed = "  (NOT USED)"
                                    measCharTemperatureFixed = "  (NOT USED)"
                                End If
                            End If
                        End If
                        ' lastFileNo is reused, so live readings are requested only after the #240
                        ' read succeeded.
                        If lastFileNo > 0 Then
                            lastFileNo = VDSDevice.GetLiveReadings(lData)
                            If lastFileNo > 0 Then
                                With frmMain
                                    .lbDevUncorrected.Text = FormatVolume(lData.Uncorrected, VDSDevice.VolumeUnit, Nothing)
                                    .lbDevCorrected.Text = FormatVolume(lData.Corrected, VDSDevice.VolumeUnit, Nothing)
                                    .lbDevPressure.Text = FormatPressure(lData.Pressure, VDSDevice.PressureUnitGas(False), "", Nothing) & measCharPressureFixed
                                    .lbDevPressureAux.Text = FormatPressure(lData.AuxPressure, VDSDevice.PressureUnitGas(True), "", Nothing) & measCharAuxPressureFixed
                                    .lbDevTemperature.Text = FormatTemperature(lData.Temperature, VDSDevice.TemperatureUnit, "", Nothing) & measCharTemperatureFixed
                                    .lbCaseTemperature.Text = FormatTemperature(lData.CaseTemperature, VDSDevice.TemperatureUnit, "", Nothing) & measCharCaseTemperatureFixed
                                    .lbDevPCF.Text = Format(lData.CF, "0.0000") & fixedFactorStr

                                    ' Copies the readouts to the calibration page and flashes them
                                    ' yellow back to the background colour over 1000 ms.
                                    .lbCalLiveReadingPressAux.Text = .lbDevPressureAux.Text
                                    .lbCalLiveReadingPressGas.Text = .lbDevPressure.Text
                                    .lbCalLiveReadingTempCase.Text = .lbCaseTemperature.Text
                                    .lbCalLiveReadingTempGas.Text = .lbDevTemperature.Text

                                    HandleControlsColorTransition(New Object() {.lbCalLiveReadingPressAux, .lbCalLiveReadingPressGas, .lbCalLiveReadingTempCase, .lbCalLiveReadingTempGas}, Color.Yellow, frmMain.BackColor, 1000, False)

                                    .txtConfGenUncorrected.Text = Format(lData.Uncorrected, "0.00")
                                    .txtConfGenCorrected.Text = Format(lData.Corrected, "0.00")

                                    SetControlsEnabledState({.Label183, .Label184, .txtConfGenUncorrected, .txtConfGenCorrected}, True)
                                End With
                            Else
                                With frmMain
                                    ' Failed readings show "?"; a result of 0 shows no message,
                                    ' while negative results are reported.
                                    .lbDevUncorrected.Text = "?"
                                    .lbDevCorrected.Text = "?"
                                    .lbDevPressure.Text = "?"
                                    .lbDevPressureAux.Text = "?"
                                    .lbDevTemperature.Text = "?"
                                    .lbCaseTemperature.Text = "?"
                                    .lbDevPCF.Text = "?"
                                End With
                                If lastFileNo = RETURN_CODE_FILE_ACCESS_DENIED Then
                                    AppMsgBox("You do not have the required access priveleges to download live readings", MsgBoxStyle.Critical, "")
                                ElseIf lastFileNo < 0 Then
                                    AppMsgBox("Failed to obtain live readings", MsgBoxStyle.Critical, "")
                                End If
                            End If
                        End If
                    End If

                End If
            End With
        Else
            ' With the gas meter disabled, the connection label is hidden rather than shown as
            ' disconnected.
            If IsGasMeterEnabled = False Then
                With frmMain
                    .lblConnectMsg.Visible = False
                    .lblConnection.Text = "Disconnected"
                    .lblConnection.ForeColor = Color.Silver
                    .lblConnection.Visible = False
                End With
            End If
        End If
        ' Saves this call's state for the next call's change test and releases the re-entry guard.
        prevEnabledState = EnabledState
        isProcessing = False
    End Sub

End Module
