' Saves the general-configuration page of the main form to the connected device. For most controls
' the current value is compared with the control's Tag, which holds the last value known to be on
' the device. Only changed values are written, and the Tag is moved on after each successful
' write. Writes are held while SuppressFileCommit is True and committed together near the end,
' except the serial number, which is written on its own and read back to check it. Flags set along
' the way choose which device applications are reloaded, and messages gathered in
' reloadInstructions are shown in one box at the end.
Option Explicit On
Imports System.IO

Partial Module modSettings

    ''' <summary>
    ''' Device file identifier for the serial number. It is passed to both DeviceFileWrite and
    ''' DeviceFileRead so that the written value can be read back and compared.
    ''' </summary>
    Public Const VDS_FILE_SERIAL_NUMBER As String = "#001"

    ''' <summary>
    ''' Device file identifier for the hardware flags. The value written is the code before the
    ''' colon of the chosen entry in the GetInputList prompt, one of "0" to "3".
    ''' </summary>
    Public Const VDS_FILE_FLAGS_HARDWARE As String = "#005"

    ''' <summary>
    ''' Requires IsRunningOk to pass on entry. It returns nothing, and all results reach the user
    ''' through message boxes and the status line.
    ''' </summary>
    Public Sub SaveConfigGeneralPage()


        Dim strVal As String = ""
        Dim ok As Integer
        ' Starts at No so that each retry loop below ends unless a "Try again?" prompt is answered
        ' Yes.
        Dim res As MsgBoxResult = MsgBoxResult.No
        Dim requireSerial As Boolean = False
        Dim requireZigbeeReload As Boolean = False
        Dim requireSysReload As Boolean = False
        Dim requireModemReload As Boolean = False
        Dim requireSamplerReload As Boolean = False
        Dim needReload As Boolean = False
        ' Grows through AppendText. When it is non-empty at the end, its lines are shown as a dash
        ' list in place of the plain "Data saved" message.
        Dim reloadInstructions() As String = {}
        Dim dateVal As DateTime

        Dim valDbl As Double
        ' Takes the first run of digits in the serial text box. For example, "SN 00123-4" matches
        ' "00123", and CStr(CInt(Val(...))) then gives "123", so leading zeros and any other
        ' characters are dropped.
        Dim re = New System.Text.RegularExpressions.Regex("\d+")
        Dim m As System.Text.RegularExpressions.Match
        Dim valInt As Integer
        Dim data As String = ""
        Dim oldSerialNumber As String = ""
        ' The status message at entry, restored after each temporary DisplayStatus progress
        ' message.
        Dim strMsg As String = gStatusMsg

        'Check device is connected
        If IsRunningOk() = False Then
            ' Leaves before the progress display or write suppression is switched on, so there is
            ' nothing to undo here.
            Exit Sub
        End If

        ProgressScrollOn("")
        ' From here on, DeviceFileWrite calls are held and only committed by
        ' DeviceFileCommitCacheIfRequested, either at the end or in ReportError.
        VDSDevice.SuppressFileCommit = True

        With frmMain.txtConfGenSerial
            'Need to set tag any time we update the control in the form load event
            If .Tag Is Nothing Then .Tag = ""
            ' A difference from the Tag means the user has edited the serial. An unchanged serial
            ' skips the whole block.
            If .Text <> .Tag.ToString() Then
                'Serial number changed 
                If .Tag.ToString() = "000000000" Or .Tag.ToString = "SERIAL_CHANGE_ENABLED" Then
                    ' A serial edit is acted on only when the Tag is "000000000" or the
                    ' SERIAL_CHANGE_ENABLED marker; in any other case it is ignored without a
                    ' message. resetSerial remembers the first case so that CreateBatchFiles is
                    ' called once the new serial is confirmed.
                    Dim resetSerial As Boolean = (.Tag.ToString() = "000000000")
                    m = re.Match(.Text)
                    If m.Success Then
                        data = CStr(CInt(Val(m.Value)))
                    Else
                        ' A serial with no digits restores the device's serial in the box, then
                        ' jumps to ReportError, so the user sees this message and the general
                        ' failure message as well.
                        AppMsgBox("Invalid serial number entered: '" & frmMain.txtConfGenSerial.Text & "'", MsgBoxStyle.Critical, "")
                        frmMain.txtConfGenSerial.Text = VDSDevice.Device.SerialNo
                        GoTo ReportError
                    End If

                    ' The check below wraps both the list and the value in CHR_1 delimiters, so
                    ' only a whole entry matches. For example, "12" is not found inside an entry
                    ' "123".
                    Dim changeSerial As Boolean = False

                    'Do some checks...
                    If InStr(CHR_1 & SerialNumbersInSitesList & CHR_1, CHR_1 & data & CHR_1) Then
                        'Serial number exists in current site's list
                        'Assume this is a common event
                        '1) Either assigning GMC details to a VDS device for the first time
                        '2) Re-assigning the serial number of an interchanged VDS device
                        If Trim(Replace(VDSDevice.Device.SerialNo, "0", "")) = "" Then
                            'Managed to read the serial from the device, but is invalid (all zeroes)
                            'Must be reassigning a previously interchanged device
                            changeSerial = AppMsgBox("Data for the device with serial number (" & data & ") already exists locally. Do you still want to assign the new serial number?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes
                        Else
                            'Could read the serial number of the device though existing data with this serial number
                            'present. Should NOT assign this serial number again. But may be allowed to anyway.
                            changeSerial = AppMsgBox("Serial number: " & data & " is already in use by another device. Are you sure you want to apply the new serial number?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "") = MsgBoxResult.Yes
                        End If
                    Else
                        ' A serial not found in the site's list is applied without asking.
                        changeSerial = True
                    End If

                    If changeSerial Then
                        ' Each pass resets res to No. Only a Yes to the "Try again?" prompt after
                        ' a read-back mismatch repeats the write.
                        Do
                            res = MsgBoxResult.No
                            ' Commit suppression is lifted for this one write so that it is not
                            ' held with the other writes. It is set back to True straight after,
                            ' so that later writes are held again.
                            VDSDevice.SuppressFileCommit = False
                            ok = VDSDevice.DeviceFileWrite(data, VDS_FILE_SERIAL_NUMBER, False, 0)
                            VDSDevice.SuppressFileCommit = True ' Setting this back to true
                            If ok >= 1 Then
                                'Read the serial number back from the VDS
                                VDSDevice.SuppressCommandCaching = True

                                ' Command caching is suppressed just before this read, so the
                                ' value read back comes from the device and not from an earlier
                                ' cached reply.
                                ok = VDSDevice.DeviceFileRead(strVal, VDS_FILE_SERIAL_NUMBER)
                                VDSDevice.SuppressCommandCaching = False

                                If ok >= 1 Then
                                    ' The device must return exactly the normalised digit string
                                    ' that was written. For example, writing "123" and reading
                                    ' back "00123" counts as a failure.
                                    If strVal = data Then
                                        'Successfully changed device serial number
                                        needReload = True
                                        ' requireSerial later triggers the "si" re-read and the
                                        ' renaming of the device file. The system reload is
                                        ' requested here as well.
                                        requireSerial = True
                                        requireSysReload = True
                                        frmMain.txtConfGenSerial.Text = data
                                        ' Setting the Tag equal to the Text stops a later save
                                        ' from treating the serial as changed again. Disabling the
                                        ' box blocks any further edits.
                                        frmMain.txtConfGenSerial.Tag = frmMain.txtConfGenSerial.Text
                                        frmMain.txtConfGenSerial.Enabled = False 'Disable

                                        'On loading of the new serial number it will tend to reset to no date
                                        frmMain.dateConfGenBuildDate.Value = Now

                                        'Set described hardware
                                        Do
                                            ' Retry loop for reading the hardware flags. It
                                            ' repeats only when the "Failed to read" prompt is
                                            ' answered Yes.
                                            res = MsgBoxResult.No
                                            Dim intVal As String = ""
                                            ' Only a return of exactly 1 counts as success here,
                                            ' while other writes in this method accept any value
                                            ' of 1 or more.
                                            If VDSDevice.DeviceFileRead(intVal, VDS_FILE_FLAGS_HARDWARE) = 1 Then
                                                Dim newHwRev As String = ""

GetInput_6:
                                                ' The choices are "code:label" pairs separated by
                                                ' "|", with "2" preselected. A False return means
                                                ' nothing was chosen.
                                                If Not frmGetInput.GetInputList("2:Volume corrector. No modem.|3:Volume corrector. Has modem.|0:Data logger. No modem.|1:Data logger. Has modem.", _
                                                                           newHwRev, _
                                                                           "2", _
                                                                           "Please select the device configuration", _
                                                                           "Device configuration", _
                                                                           -1) Then
                                                    ' OK returns to the prompt and Cancel leaves the
                                                    ' method at once. By this point the serial has
                                                    ' already been written and read back.
                                                    If MsgBox("A device configuration must be selected before the serial number can be written.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                                                        MsgBox("Device serial number was not saved.", MsgBoxStyle.Information)
                                                        Exit Sub
                                                    Else
                                                        GoTo GetInput_6 'Loop until user clicks 'Cancel'
                                                    End If
                                                End If

                                                ' The flags are written only when the chosen code
                                                ' differs from the one read. The modem reload is
                                                ' requested whether or not the write then succeeds.
                                                If newHwRev <> intVal Then
                                                    requireModemReload = True
                                                    Do
                                                        res = MsgBoxResult.No
                                                        ' This write is held for the final commit. Any
                                                        ' return other than 1 offers a retry, and answering
                                                        ' No keeps the old flags.
                                                        If VDSDevice.DeviceFileWrite(newHwRev, VDS_FILE_FLAGS_HARDWARE, False, 0) <> 1 Then
                                                            'Failed to write hardware flags
                                                            res = AppMsgBox("Failed to write hardware flags. Try again?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "")
                                                        End If
                                                    Loop While res = MsgBoxResult.Yes
                                                End If

                                                ' Ends the read loop after a successful read,
                                                ' whatever the outcome of the write.
                                                res = MsgBoxResult.No
                                            Else
                                                ' Yes repeats the read, while No reports the failure
                                                ' and leaves the loop.
                                                res = AppMsgBox("Failed to read hardware flags. Try again?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "")
                                                If res = MsgBoxResult.No Then
                                                    'Failed to read hardware flags
                                                    AppMsgBox("Failed to update hardware flags", MsgBoxStyle.Critical, "")
                                                End If
                                            End If
                                        Loop While res = MsgBoxResult.Yes

                                        If resetSerial Then
                                            ' Runs only when the serial was changed from the
                                            ' "000000000" Tag.
                                            VDSDevice.CreateBatchFiles("")
                                        End If
                                    Else
                                        'Failed to change device serial number
                                        res = AppMsgBox("Failed to alter serial number on device. Try again?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "")
                                    End If
                                Else
                                    ' A failed read-back of the serial goes straight to
                                    ' ReportError, with no retry offered.
                                    GoTo ReportError
                                End If
                            Else
                                ' A failed serial write (a result below 1) also goes straight to
                                ' ReportError.
                                GoTo ReportError
                            End If

                        Loop While res = MsgBoxResult.Yes
                    Else
                        'Restore the original serial number in the text box
                        frmMain.txtConfGenSerial.Text = VDSDevice.Device.SerialNo

                    End If

                End If

            End If
        End With


        With frmMain.txtConfGenUncorrected
            If .Tag Is Nothing Then .Tag = ""
            ' "?" in the box is never written, so a count shown as "?" is left unchanged on the
            ' device.
            If .Text <> .Tag.ToString And .Text <> "?" Then
                data = .Text
                Try
                    ' Text that CDbl cannot convert aborts the save through ReportError. Any
                    ' writes held before that point are still committed there.
                    valDbl = CDbl(data)
                Catch ex As Exception
                    MsgBox("Invalid value entered for uncorrected counts.", MsgBoxStyle.Critical)
                    GoTo ReportError
                End Try
                ' The connection is checked again before each device write. If the check fails,
                ' the method returns without showing the failure message.
                If Not IsRunningOk() Then Exit Sub

                ' Sends the count through its own device call rather than a file write. A result
                ' below 1 means failure.
                ok = VDSDevice.SetUncorrectedCounts(valDbl)
                If ok < 1 Then GoTo ReportError
                .Tag = .Text
                needReload = True
            End If
        End With

        With frmMain.txtConfGenCorrected
            'Need to set tag any time we update the control in the form load event
            'This is required to keep track of changes
            If .Tag Is Nothing Then .Tag = ""

            ' Same change test as the uncorrected count: the text must differ from the Tag and
            ' must not be "?".
            If .Text <> .Tag.ToString And .Text <> "?" Then
                data = .Text
                Try
                    valDbl = CDbl(data)
                Catch ex As Exception
                    MsgBox("Invalid data entered for corrected counts.", MsgBoxStyle.Critical)
                    GoTo ReportError
                End Try
                If ok < 0 Then data = "0" : .Text = data

                If Not IsRunningOk() Then Exit Sub

                ' A result below 1 from SetCorrectedCounts sends the save to ReportError.
                ok = VDSDevice.SetCorrectedCounts(valDbl)
                If ok < 1 Then GoTo ReportError
                .Tag = .Text
                needReload = True
            End If
        End With

        ' Gas Day Start
        With frmMain.numConfGenStartingHr
            'Tag takes its value from the corresponding field in saveCols collection
            If .Tag Is Nothing Then .Tag = ""

            ' The numeric value is compared as text. For example, a Value of 6 is compared with
            ' the Tag "6".
            If .Value.ToString <> .Tag.ToString Then
                data = .Value.ToString
                If Not IsRunningOk() Then Exit Sub
                ok = VDSDevice.DeviceFileWrite(data, VDS_FILE_GAS_DAY_START, False, 0)
                If ok < 1 Then GoTo ReportError
                .Tag = .Text
                needReload = True
            End If
        End With


        ' ModBus Mode Enabled
        With frmMain.cbConfGenModBusEn
            If .Tag Is Nothing Then .Tag = ""

            ' The checkbox is sent to the device as "1" or "0", and that same string is stored in
            ' the Tag.
            If .Checked Then valInt = 1 Else valInt = 0
            data = valInt.ToString

            If valInt.ToString <> .Tag.ToString() Then
                If Not IsRunningOk() Then Exit Sub
                ok = VDSDevice.DeviceFileWrite(data, VDS_FILE_MODBUS_ENABLED, False, 0)
                If ok < 1 Then GoTo ReportError
                .Tag = data
                needReload = True
                ' ModBus changes ask for a ZigBee reload, which is run or deferred further down.
                requireZigbeeReload = True
            End If
        End With

        ' ModBus Slave ID
        With frmMain.txtConfGenModBusId
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then

                ' A non-numeric ID falls back to 0 and is then clamped to 1. For example, "abc"
                ' becomes "1", "300" becomes "254" and "17" stays "17".
                data = .Text
                Try
                    valInt = CInt(data)
                Catch ex As Exception
                    valInt = 0
                End Try
                If valInt < 1 Then
                    valInt = 1
                ElseIf valInt > 254 Then
                    valInt = 254
                End If
                data = valInt.ToString
                If Not IsRunningOk() Then Exit Sub
                ok = VDSDevice.DeviceFileWrite(data, VDS_FILE_MODBUS_SLAVE_ID, False, 0)
                If ok < 1 Then GoTo ReportError
                .Tag = data
                ' The box is rewritten with the clamped value so that the display matches what the
                ' device now holds.
                .Text = data

                needReload = True
                requireZigbeeReload = True
            End If
        End With

        With frmMain.ddModbusProtocol
            If .Tag Is Nothing Then .Tag = ""
            ' The list position is sent to the device as the value, so the device setting follows
            ' the order of the drop-down items.
            valInt = .SelectedIndex
            If valInt.ToString() <> .Tag.ToString Then
                valInt = .SelectedIndex
                data = valInt.ToString
                If Not IsRunningOk() Then Exit Sub
                ok = VDSDevice.DeviceFileWrite(data, VDS_FILE_MODBUS_PROTOCOL, False, 0)
                If ok < 1 Then GoTo ReportError
                .Tag = data
                needReload = True
                requireZigbeeReload = True
            End If
        End With

        ' Modem Dial out time
        With frmMain.ddDialOutTime
            If .Tag Is Nothing Then .Tag = ""
            valInt = .SelectedIndex
            ' Same index-as-value scheme as the ModBus protocol list, written to the dial-out
            ' schedule file.
            If valInt.ToString <> .Tag.ToString Then
                valInt = .SelectedIndex
                data = valInt.ToString
                If Not IsRunningOk() Then Exit Sub
                ok = VDSDevice.DeviceFileWrite(data, VDS_FILE_RADIO_DIALOUTSCHEDULE, False, 0)
                If ok < 1 Then GoTo ReportError
                .Tag = data
                needReload = True
                requireZigbeeReload = True
            End If
        End With
        With frmMain.txtModemInitString
            'Tag takes its value from the corresponding field in saveCols collection
            If .Tag Is Nothing Then .Tag = ""

            If .Text.ToString <> .Tag.ToString Then
                ' The device receives the string with a trailing CR LF. The Tag stores the text
                ' without it, so the next comparison with .Text still matches.
                data = .Text & vbCrLf
                If Not IsRunningOk() Then Exit Sub
                ok = VDSDevice.DeviceFileWrite(data, VDS_FILE_RADIO_MODEMINITSTRING, False, 0)
                If ok < 1 Then GoTo ReportError
                .Tag = .Text
                needReload = True
                requireZigbeeReload = True
            End If
        End With

        ' The date, time and battery-type settings are handled only when a device object exists.
        If Not VDSDevice Is Nothing Then

            With frmMain.dateConfGenBatteryReplaced
                ' Compared with the cached device value instead of a Tag, and only while the
                ' control is enabled. A failure here is reported in the result list rather than
                ' through ReportError.
                If .Enabled And Not .Value.Equals(VDSDevice.Device.BatteryDate) Then
                    DisplayStatus("Updating battery install date...")
                    ' On success both the device copy and the settings copy take the new date, so
                    ' the next save finds no difference.
                    If VDSDevice.SetDeviceBatteryDate(.Value) Then
                        AppendText(reloadInstructions, "Successfully set 'battery replaced date'.", True)
                        'Successfully setting device time
                        VDSDevice.Device.BatteryDate = .Value
                        VDSSettings.Device.BatteryDate = .Value
                        requireSysReload = True
                    Else
                        AppendText(reloadInstructions, "Failed to set 'battery replaced date'.", True)
                    End If
                    ' Resets the control and its label from the device value, so a failed write
                    ' puts the old date back on screen.
                    SetDateTimeControls(frmMain.dateConfGenBatteryReplaced, VDSDevice.Device.BatteryDate, frmMain.lbBatteryReplaceDate, "Battery Replaced date:")
                    DisplayStatus(strMsg)
                End If
            End With

            With frmMain.dateConfGenBuildDate
                If .Enabled And Not .Value.Equals(VDSDevice.Device.FactoryDate) Then
                    DisplayStatus("Updating build date...")
                    ' The date is turned into text with "/" as the separator and written to the
                    ' file named "factorydate".
                    data = CVDS3000.ConvDateTimeToString(.Value, "/")
                    ok = VDSDevice.DeviceFileWrite(data, "factorydate", False, 0)
                    If ok = 1 Then
                        'Successfully setting device time
                        AppendText(reloadInstructions, "Successfully set 'build date'.", True)
                        VDSDevice.Device.FactoryDate = .Value
                        VDSSettings.Device.FactoryDate = .Value
                    Else
                        AppendText(reloadInstructions, "Failed to set 'build date'.", True)
                    End If
                    SetDateTimeControls(frmMain.dateConfGenBuildDate, VDSDevice.Device.FactoryDate, frmMain.lbBuildDate, "Build date:")
                    DisplayStatus(strMsg)
                End If
            End With

            'we are setting a .Tag value that starts its days as NOTHING
            'but must still have a value
            If frmMain.timeConfGenDeviceDate.Tag Is Nothing Then frmMain.timeConfGenDeviceDate.Tag = False
            ' These Tags are used as Boolean "changed" flags. A Nothing Tag becomes False so that
            ' CBool can read it.
            If frmMain.timeConfGenDeviceTime.Tag Is Nothing Then frmMain.timeConfGenDeviceTime.Tag = False

            With frmMain.timeConfGenDeviceTime
                ' Only the time control's flag is tested here, and both flags are cleared together
                ' after a successful set.
                If .Enabled And CBool(.Tag) Then 'date or time values have been changed
                    DisplayStatus("Updating device time...")
                    '.value contains the 'old' values at present from the 'timer tick' events. 
                    'First step is therefore to populate them with the new 'clicked' values from the mouse.
                    frmMain.PopulateProposedDeviceTimeControls()

                    ' Builds the date and time to send from the controls. A False return reports a
                    ' failure without contacting the device.
                    If frmMain.GetProposedDeviceTimeFromControls(dateVal) Then 'From .value, which is whats on the screen
                        .Value = dateVal 'use the number that we are planning to send to the device
                        If VDSDevice.SetDeviceTime(dateVal, "") Then
                            'Successfully setting device time
                            AppendText(reloadInstructions, "Successfully updated 'device time'.", True)
                            frmMain.timeConfGenDeviceDate.Tag = False
                            frmMain.timeConfGenDeviceTime.Tag = False
                        Else
                            AppendText(reloadInstructions, "Failed to update 'device time'.", True)
                        End If
                    Else
                        AppendText(reloadInstructions, "Failed to update 'device time'.", True)
                    End If
                    DisplayStatus(strMsg)
                End If
            End With

            ' The battery type is written only for hardware revision 4 or later.
            If VDSDevice.Device.HardwareRevision >= 4 Then
                With frmMain.cbBatteryType
                    ' Defaults the Tag to "-1" so that CInt can read it. With nothing selected
                    ' (index -1) no write happens.
                    If .Tag Is Nothing Then .Tag = "-1"
                    If .SelectedIndex <> CInt(.Tag) Then
                        data = CStr(.SelectedIndex)
                        If Not IsRunningOk() Then Exit Sub
                        ok = VDSDevice.DeviceFileWrite(data, VDS_FILE_BATTERY_TYPE, False, 0)
                        If ok < 1 Then GoTo ReportError
                        .Tag = CStr(.SelectedIndex)
                        needReload = True
                        ' A battery-type change asks for a sampler reload further down.
                        requireSamplerReload = True
                    End If
                End With

            End If

        End If


        If requireSerial Then
            ' Makes sure a serial change always includes a system reload.
            requireSysReload = True
        End If

        ' Commits every write held since suppression was switched on. The display application is
        ' reloaded only when the commit returns 1 and at least one setting changed.
        ok = VDSDevice.DeviceFileCommitCacheIfRequested(True)
        If ok = 1 Then
            If needReload = True Then
                VDSDevice.ReloadApplication(CVDS3000.VDSApplications.DISPLAY, False)
            End If

        Else
            AppMsgBox("Error committing general configuration data! Please make sure the device is connected and then try again. ", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "")
            ' Clearing needReload stops the "Data saved to device" message after a failed commit.
            needReload = False
        End If


        'Reload currently running module
        If Not VDSDevice Is Nothing Then
            ' Reloads run in this order: sampler, system, modem, ZigBee. Each success is added to
            ' the result list.
            If requireSamplerReload Then
                DisplayStatus("Reloading sampler...")
                ok = VDSDevice.ReloadApplication(CVDS3000.VDSApplications.SAMPLER, False)
                If ok > 0 Then AppendText(reloadInstructions, "Successfully reloaded sampler", True)
                DisplayStatus(strMsg)
            End If
            If requireSysReload Then
                DisplayStatus("Reloading system...")
                ok = VDSDevice.ReloadApplication(CVDS3000.VDSApplications.SYSTEM, False)
                If ok > 0 Then AppendText(reloadInstructions, "Successfully reset system", True)
                DisplayStatus(strMsg)
            End If

            If requireModemReload Then
                ' When the session runs over the modem, the reload is not done now. DoReloadModem
                ' is set instead, and the message says it will be applied on disconnect.
                If Config.SelectedChannel = CComStream.Channels.MODEM Then
                    VDSDevice.DoReloadModem = True
                    AppendText(reloadInstructions, "Modem settings will be applied on disconnect", True)
                Else
                    DisplayStatus("Reloading modem...")
                    ok = VDSDevice.ReloadApplication(CVDS3000.VDSApplications.MODEM, False)
                    If ok > 0 Then
                        AppendText(reloadInstructions, "Successfully applied new modem settings", True)
                    Else
                        AppendText(reloadInstructions, "Failed to apply new modem settings", True)
                    End If
                    DisplayStatus(strMsg)
                End If
            End If

            If requireZigbeeReload Then
                ' Same deferral as for the modem, using DoReloadZigbee, when the session runs over
                ' ZigBee.
                If Config.SelectedChannel = CComStream.Channels.ZIGBEE Then
                    VDSDevice.DoReloadZigbee = True
                    AppendText(reloadInstructions, "New ZigBee settings will be applied on disconnect", True)
                Else
                    DisplayStatus("Reloading ZigBee...")
                    ok = VDSDevice.ReloadApplication(CVDS3000.VDSApplications.ZIGBEE, False)
                    If ok > 0 Then AppendText(reloadInstructions, "Successfully applied new ZigBee settings", True) Else AppendText(reloadInstructions, "Failed to apply new ZigBee settings", True)
                    DisplayStatus(strMsg)
                End If
            End If
        End If


        'Ensure reload of device settings.
        If requireSerial Then
            If IsRunningOk() Then
                'Move the VDS file to be based on the serial number
                'Ensureload the device
                oldSerialNumber = VDSDevice.Device.SerialNo

                ' Asks the device for its info with "si". ExtractDeviceInfo parses the reply into
                ' VDSDevice.Device, and the box shows the serial only if that parse succeeds.
                data = VDSDevice.SendCommand("si", False, False, True, False, True, False, vbCr, "", 0.0F, True)

                If VDSDevice.ExtractDeviceInfo(data) Then
                    frmMain.txtConfGenSerial.Text = VDSDevice.Device.SerialNo
                End If

                VDSDevice.CheckZigbeeMAC(True, False, False)

                'Now that we have the new serial number driven from the device
                'Update the current files to align with the new serial number
                Try
                    ' Renames the device file to the serial in the root folder. TrimEnd stops a
                    ' doubled backslash, so a root of "C:\Data\" and serial "123" give
                    ' "C:\Data\123.dev".
                    File.Move(Config.DeviceFile, Config.RootPath.TrimEnd("\"c) & "\" & VDSDevice.Device.SerialNo & ".dev")
                    ' If File.Move throws, for example because the target file already exists,
                    ' neither the stored serial nor the device directory is updated, and the
                    ' result list says so.
                    VDSSettings.Device.SerialNo = VDSDevice.Device.SerialNo
                    SetupDeviceDirectory(False, False, True, False)
                Catch ex As Exception
                    AppendText(reloadInstructions, "Failed to update the device file for the new serial number: " & ex.Message, True)
                End Try
                requireSysReload = True
            End If
        End If

        ' Reached on every path that does not exit early or jump to ReportError.
        ProgressScrollOff("")

        ' The gathered results take priority. The plain "Data saved" message appears only when
        ' there are none and something was changed.
        If reloadInstructions.Length > 0 Then
            AppMsgBox("- " & Join(reloadInstructions, ControlChars.NewLine & "- "), MsgBoxStyle.Information, "")
        Else
            If needReload Then
                AppMsgBox("Data saved to device", MsgBoxStyle.Information, "")
            End If
        End If

        ' Keeps the normal path from falling through into ReportError.
        Exit Sub
' Every failed write jumps here. The writes held before the failure are committed, as their Tags
' have moved on.
ReportError:
        VDSDevice.DeviceFileCommitCacheIfRequested(True)
        ' The progress display is switched off before the modal failure message is shown.
        ProgressScrollOff("")
        MsgBox("Failed to update general configuration data! Please make sure the device is connected and then try again.", MsgBoxStyle.Critical)
    End Sub
End Module
