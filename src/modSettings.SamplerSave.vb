' Sends the sampler configuration page's edited values to the connected device.
' SaveConfigSamplerPage walks the page's controls in a fixed order, and uses each control's Tag as
' the last value saved, so only changed fields are written. Each text entry is parsed, clamped and
' written back into its box before DeviceFileWrite sends it, and the Tag is advanced only after a
' successful write. File commits are suppressed during the writes and done once at the end, after
' which the display and sampler applications are reloaded. IsRunningOk is rechecked before every
' write, and any failed write jumps to a shared error path that still commits.
Partial Module modSettings

    Public Sub SaveConfigSamplerPage()

        If Not IsRunningOk() Then Exit Sub

        Dim s As String
        Dim dBaseTempF, dBasePressF As Double
        Dim i, iComboBoxIndex As Integer
        Dim iRet, iSel As Integer
        ' bChanged records whether any write succeeded and decides whether the sampler application
        ' is reloaded and the success message shown at the end.
        Dim bChanged As Boolean = False
        Dim dVal, dTemp, dTemp2 As Double
        Dim bUpdateFixedDisplayUnit As Boolean = False
        Dim sControlValues() As String = {}
        Dim iTabPage As Integer = 0
        Dim bIsVDS5000 As Boolean = False, bIsCommitOK As Boolean = False

        ' Repeats the guard at the top, so a stopped device leaves before the reload and commit
        ' flags below are set.
        If Not IsRunningOk() Then Exit Sub

        ' True only for devices that report AGA8 gross support; it enables the gross FPV choices
        ' and the gross heating value field further down.
        bIsVDS5000 = VDSDevice IsNot Nothing AndAlso VDSDevice.SupportAGA8_GROSS

        VDSDevice.DoReloadSampler = True
        ' SuppressFileCommit is raised before the first DeviceFileWrite and pairs with the single
        ' DeviceFileCommitCacheIfRequested call made at commit_file or at save_config_err.
        VDSDevice.SuppressFileCommit = True


        '  Multiple server blocks must be sent sequentially, or synchronisation may occur and 
        '  server blocks may appear out of order (particularly with fw protosss). This 
        '  causes creation of data items before the data blocks that reference them, or vice versa
        '  Serial port testing has shown lost continuity bytes, so without full protocol analysis 
        '  this is important

        'Sampler config tab
        With frmMain.txtConfTransBasePress
            ' The Tag holds the text last saved; a Nothing Tag becomes an empty string so ToString
            ' can be called, and any non-empty text then counts as changed.
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                s = .Text
                Try
                    ' CDbl follows the current culture; text it cannot convert, such as "abc" or
                    ' an empty box, becomes 0 instead of aborting the save.
                    dBasePressF = CDbl(s)
                Catch ex As Exception
                    dBasePressF = 0
                End Try
                ' Pressures are clamped to plus or minus 7000, so "9000" is written as 7000 and
                ' "-7500" as -7000.
                If dBasePressF < -7000 Then dBasePressF = -7000
                If dBasePressF > 7000 Then dBasePressF = 7000

                s = dBasePressF.ToString
                ' The normalised value goes back into the box so the text, the written string and
                ' the Tag all match; "1.50" becomes "1.5", and the next save sees no change.
                .Text = s

                ' If the device stops running mid-save, the sub exits here without committing or
                ' showing any message.
                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_TRANSDUCER_BASE_PRESSURE, False, 0)
                ' A DeviceFileWrite result below 1 counts as failure; the Tag is left unchanged,
                ' so this field still reads as changed on the next attempt.
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                ' The Tag is advanced only after a successful write, making this value the
                ' baseline for the next comparison.
                .Tag = .Text

                bIsCommitOK = True

                bChanged = True
            End If
        End With
        ' Temperatures follow the same pattern with a plus or minus 700 clamp, so "-800" is
        ' written as -700.
        With frmMain.txtConfTransBasetemp
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                s = .Text
                Try
                    dBaseTempF = CDbl(s)
                Catch ex As Exception
                    dBaseTempF = 0
                End Try
                If dBaseTempF < -700 Then dBaseTempF = -700
                If dBaseTempF > 700 Then dBaseTempF = 700

                s = dBaseTempF.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_TRANSDUCER_BASE_TEMPERATURE, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With
        With frmMain.cbConfTransPressType
            If .Tag Is Nothing Then .Tag = ""
            ' Index 0 maps to absolute ("a") and every other index, including -1 for no selection,
            ' maps to gauge ("g"); the Tag stores the letter rather than the index.
            If .SelectedIndex = 0 Then s = "a" Else s = "g"
            If s <> .Tag.ToString Then
                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_TRANSDUCER_TYPE_ABSOLUTE, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = s

                ' PressureUnit becomes "kPaA" or "kPaG", and the fixed-unit controls are
                ' relabelled with the same letter.
                VDSDevice.PressureUnit = "kPa" & s.ToUpper

                'Update the text prefix that indicates the fixed unit type tag
                UpdateFixedPressureUnitControls(s)

                bChanged = True
            End If
        End With

        ' The static offset reuses dBasePressF and the same plus or minus 7000 clamp as base
        ' pressure.
        With frmMain.txtConfTransAtmPressOffset
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                s = .Text
                Try
                    dBasePressF = CDbl(s)
                Catch ex As Exception
                    dBasePressF = 0
                End Try
                If dBasePressF < -7000 Then dBasePressF = -7000
                If dBasePressF > 7000 Then dBasePressF = 7000

                s = dBasePressF.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_TRANSDUCER_STATIC_OFFSET, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With
        With frmMain.txtConfSampGasPress
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                Try
                    ' Parses .Text directly; s is assigned only after the clamp.
                    dBasePressF = CDbl(.Text)
                Catch ex As Exception
                    dBasePressF = 0
                End Try
                If dBasePressF < -7000 Then dBasePressF = -7000
                If dBasePressF > 7000 Then dBasePressF = 7000

                s = dBasePressF.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_GPFF, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With
        With frmMain.txtConfSampGasTemp
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                s = .Text
                Try
                    dBaseTempF = CDbl(s)
                Catch ex As Exception
                    dBaseTempF = 0
                End Try
                If dBaseTempF < -700 Then dBaseTempF = -700
                If dBaseTempF > 700 Then dBaseTempF = 700

                s = dBaseTempF.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_GTFF, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With
        ' Aux pressure follows the gas pressure pattern, including parsing .Text directly.
        With frmMain.txtConfSampAuxPress
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                Try
                    dBasePressF = CDbl(.Text)
                Catch ex As Exception
                    dBasePressF = 0
                End Try
                If dBasePressF < -7000 Then dBasePressF = -7000
                If dBasePressF > 7000 Then dBasePressF = 7000

                s = dBasePressF.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_GAPFF, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With
        ' Case temperature uses the plus or minus 700 temperature clamp.
        With frmMain.txtConfSampCaseTemp
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                s = .Text
                Try
                    dBaseTempF = CDbl(s)
                Catch ex As Exception
                    dBaseTempF = 0
                End Try
                If dBaseTempF < -700 Then dBaseTempF = -700
                If dBaseTempF > 700 Then dBaseTempF = 700

                s = dBaseTempF.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_CTFF, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With
        With frmMain
            ' Packs the four source selections into one number, two bits each: gas pressure in
            ' bits 0-1, gas temperature in bits 2-3, aux pressure in bits 4-5 and case temperature
            ' in bits 6-7. For example, indices 1, 2, 0, 3 give 1 Or 8 Or 0 Or 192 = 201, which is
            ' written as "201".
            iSel = .cbConfSampGasPress.SelectedIndex
            iRet = iSel
            iSel = .cbConfSampGasTemp.SelectedIndex
            iRet = iRet Or (iSel << 2)
            iSel = .cbConfSampAuxPress.SelectedIndex
            iRet = iRet Or (iSel << 4)
            iSel = .cbConfSampCaseTemp.SelectedIndex
            iRet = iRet Or (iSel << 6)

            s = iRet.ToString
            ' This value is written on every save, whether or not a selection changed. A failed
            ' write here jumps to the error path like the other fields.
            If Not IsRunningOk() Then Exit Sub
            ' iRet served as the bit accumulator until here and now receives the write result.
            iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_FFC, False, 0)
            If iRet < 1 Then GoTo save_config_err
            ' This write happens on every save, so bChanged is True once it succeeds, and a
            ' successful commit therefore leads to the sampler reload and success message.
            bChanged = True
        End With

        'pcf fixed
        With frmMain.txtConfSampFixedPCF
            ' Fixed PCF has only a lower bound: negatives become 0, and large values pass through
            ' unchanged.
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                s = .Text
                Try
                    dVal = CDbl(s)
                Catch ex As Exception
                    dVal = 0
                End Try
                If dVal < 0 Then dVal = 0
                s = dVal.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_LF_PCF, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With

        ' Debounce and dual reed are written only for hardware revision 4 or later; on earlier
        ' revisions this save leaves them untouched.
        If VDSDevice.Device.HardwareRevision >= 4 Then
            'Debounce millis
            With frmMain.txtConfSampDebounce
                If .Tag Is Nothing Then .Tag = ""
                If .Text <> .Tag.ToString Then
                    s = .Text
                    Try
                        dVal = CDbl(s)
                    Catch ex As Exception
                        dVal = 0
                    End Try
                    If dVal < 0 Then dVal = 0
                    ' Clamped to 0-255, so "300" becomes 255. Fractions are not rounded, so "12.5"
                    ' is written as 12.5.
                    If dVal > 255 Then dVal = 255
                    s = dVal.ToString
                    .Text = s

                    If Not IsRunningOk() Then Exit Sub
                    iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_DEBOUNCEMILLIS, False, 0)
                    If iRet < 1 Then
                        GoTo save_config_err
                    End If
                    .Tag = .Text

                    bChanged = True
                End If
            End With
            ' The dual reed checkbox has no change check and is written as "1" or "0" on every
            ' save for these revisions.
            With frmMain.cbDualReed
                s = "0"
                If .Checked Then s = "1"

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_DUALREED, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = s

                bChanged = True
            End With
        End If


        'vcm
        With frmMain.txtConfSampVolMult
            ' The volume multiplier, volume divisor, specific gravity, CO2 and nitrogen fields all
            ' use the plus or minus 7000 clamp and are written only when their text differs from
            ' the Tag.
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                s = .Text
                Try
                    dBasePressF = CDbl(s)
                Catch ex As Exception
                    dBasePressF = 0
                End Try
                If dBasePressF < -7000 Then dBasePressF = -7000
                If dBasePressF > 7000 Then dBasePressF = 7000
                s = dBasePressF.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_VCM, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With
        'vcd
        With frmMain.txtConfSampVolDiv
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                s = .Text
                Try
                    dBasePressF = CDbl(s)
                Catch ex As Exception
                    dBasePressF = 0
                End Try
                If dBasePressF < -7000 Then dBasePressF = -7000
                If dBasePressF > 7000 Then dBasePressF = 7000
                s = dBasePressF.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_VCD, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With
        'specific gravity
        With frmMain.txtConfSampSpecG
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                s = .Text
                Try
                    dBasePressF = CDbl(s)
                Catch ex As Exception
                    dBasePressF = 0
                End Try
                If dBasePressF < -7000 Then dBasePressF = -7000
                If dBasePressF > 7000 Then dBasePressF = 7000
                s = dBasePressF.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_SPECIFIC_GRAVITY, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With
        'CO2
        With frmMain.txtConfSampCO2
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                s = .Text
                Try
                    dBasePressF = CDbl(s)
                Catch ex As Exception
                    dBasePressF = 0
                End Try
                If dBasePressF < -7000 Then dBasePressF = -7000
                If dBasePressF > 7000 Then dBasePressF = 7000
                s = dBasePressF.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_CARBON_DIOXIDE, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With
        'nitrogen
        With frmMain.txtConfSampNitrogen
            If .Tag Is Nothing Then .Tag = ""
            If .Text <> .Tag.ToString Then
                s = .Text
                Try
                    dBasePressF = CDbl(s)
                Catch ex As Exception
                    dBasePressF = 0
                End Try
                If dBasePressF < -7000 Then dBasePressF = -7000
                If dBasePressF > 7000 Then dBasePressF = 7000
                s = dBasePressF.ToString
                .Text = s

                If Not IsRunningOk() Then Exit Sub
                iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_NITROGEN, False, 0)
                If iRet < 1 Then
                    GoTo save_config_err
                End If
                .Tag = .Text

                bChanged = True
            End If
        End With

        'FPV
        With frmMain.txtConfSampFPV
            ' FPV is handled only when the firmware version supports a fixed FPV. s stays empty
            ' unless a value must be written, and an empty s skips the write.
            If FirmwareSupportsFixedFPV(VDSSettings.Device.FirmwareVersion) Then

                s = ""
                If .Tag Is Nothing Then .Tag = ""

                iComboBoxIndex = frmMain.cbConfSampFPV.SelectedIndex

                ' Index 0 is the fixed-value mode, written when either the text or the selected
                ' mode has changed; the previously saved mode index is kept in cbConfSampFPV.Tag.
                If iComboBoxIndex = 0 Then
                    If .Text <> .Tag.ToString OrElse iComboBoxIndex <> CInt(frmMain.cbConfSampFPV.Tag) Then
                        ' Val reads the leading number and ignores trailing text, so "12kPa" gives
                        ' 12 and "abc" gives 0; the result is then bounded to 0-7000.
                        s = ReturnBoundedValue(Val(.Text), 0, 7000).ToString
                        .Text = s
                    End If
                Else
                    ' On gross-capable devices, index 2 writes -1 and index 3 writes -2. Index 1,
                    ' or any non-zero index on other devices, writes 0. Any other index on a
                    ' gross-capable device leaves s empty, so nothing is written.
                    If iComboBoxIndex <> CInt(frmMain.cbConfSampFPV.Tag) Then

                        If bIsVDS5000 And iComboBoxIndex = 2 Then
                            s = "-1"    'gross method 1
                        ElseIf bIsVDS5000 And iComboBoxIndex = 3 Then
                            s = "-2"    'gross method 2
                        ElseIf Not bIsVDS5000 Or iComboBoxIndex = 1 Then
                            s = "0" 'none of our business (well, except for table)
                        End If

                    End If
                End If

                If s <> "" Then
                    If Not IsRunningOk() Then Exit Sub
                    iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_FPV, False, 0)
                    If iRet < 1 Then
                        GoTo save_config_err
                    End If
                    ' The mode index is stored only after a successful write, so a failed write is
                    ' retried on the next save.
                    frmMain.cbConfSampFPV.Tag = iComboBoxIndex

                    bChanged = True
                End If

            End If

        End With

        'gross heating value
        If bIsVDS5000 Then
            ' Gross heating value exists only on gross-capable devices and is bounded to 0-7000,
            ' the same way as the fixed FPV.
            With frmMain.txtConfSampGrossHeatingValue
                If .Tag Is Nothing Then .Tag = ""

                If .Text <> .Tag.ToString Then
                    s = ReturnBoundedValue(Val(.Text), 0, 7000).ToString
                    .Text = s

                    If Not IsRunningOk() Then Exit Sub
                    iRet = VDSDevice.DeviceFileWrite(s, VDS_FILE_SAMPLER_AGA8_HV, False, 0)
                    If iRet < 1 Then
                        GoTo save_config_err
                    End If
                    .Tag = .Text

                    bChanged = True
                End If

            End With
        End If


commit_file:
        ' Reached by falling through after the last field; a stopped device exits here without
        ' committing.
        If Not IsRunningOk() Then Exit Sub
        ' A return of 1 counts as success and reloads the display application. Any other result
        ' reports the failure and clears bChanged, so the sampler is not reloaded.
        If VDSDevice.DeviceFileCommitCacheIfRequested(True) = 1 Then
            'reload applications with new type flags
            VDSDevice.ReloadApplication(CVDS3000.VDSApplications.DISPLAY, False)
        Else
            AppMsgBox("Error committing sampler configuration data! Please make sure the device is connected and then try again. ", MsgBoxStyle.Critical, "")
            bChanged = False
        End If

        If bChanged = True Then
            VDSDevice.ReloadApplication(CVDS3000.VDSApplications.SAMPLER, False)
            If sControlValues.Length = 0 Then
                AppMsgBox("Data successfully saved to device. Sampler reloading.", MsgBoxStyle.Information, "")
            End If
        End If

        ' Leaving here keeps the success path from falling into save_config_err.
        Exit Sub

' This path skips the sampler reload. Values already written before the failure keep their
' updated Tags and are committed.
save_config_err:
        ' The commit result is ignored on this path, and the failure message below is shown either
        ' way.
        VDSDevice.DeviceFileCommitCacheIfRequested(True)

        MsgBox("Failed to update sampler configuration data! Please make sure the device is connected and then try again.", MsgBoxStyle.Critical)
        Exit Sub

    End Sub

End Module
