' Reads and writes a device's email-out schedule, email report settings and pressure transducer
' settings, and builds the default report column table. Each Load routine that takes a ContextID
' is called once with an empty ContextID to queue device file reads on VDSDevice.CommandScheduler,
' then called again for each response with that file's name as ContextID. The form controls' Tag
' properties hold the last loaded or saved values, and the Save routines compare each control
' against its Tag to decide which device files to write. The coefficient routines instead read and
' write the device directly, one file at a time.
Imports System.Text.RegularExpressions

Partial Module modSettings

    ''' <summary>
    ''' Group ID given to the command scheduler when the email-out schedule reads are queued.
    ''' </summary>
    Public Const CSG_SCHEDULER As String = "SCHEDULER"
    ''' <summary>
    ''' Context ID of the first command queued by LoadConfigModemSchedulePage; its callback resets
    ''' the schedule controls before any file data arrives.
    ''' </summary>
    Public Const CSID_INITIALISE As String = "INITIALISE"
    ''' <summary>
    ''' Batch identifier passed to ScheduleDeviceFileReads for the transducer page reads.
    ''' </summary>
    Public Const VDS_FILE_BATCH_TRANSDUCER As String = "btrns"
    ''' <summary>
    ''' Batch identifier passed to ScheduleDeviceFileReads for the email-out schedule reads.
    ''' </summary>
    Public Const VDS_FILE_BATCH_EMAIL_OUT_SCHEDULER As String = "beos"

    ' > Email Schedule
    Public Const VDS_FILE_EMAIL_OUT_SCHEDULE As String = "#206"
    ''' <summary>
    ''' Acts both as the starter and as the response handler: an empty ContextID queues the reads,
    ''' and any other ContextID handles one queued reply. The device schedule string is four HHMM
    ''' digits, then one 0/1 flag per weekday, then two 2-digit day-of-month values. For example,
    ''' "083011111000115" gives 08:30, flags "1111100" and days 01 and 15.
    ''' </summary>
    Public Sub LoadConfigModemSchedulePage(Optional ByVal ContextID As String = "", Optional ByVal Response As String = "", Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)
        ' Static, so it keeps its value between the callback for the schedule file and the later
        ' callback for "#209", which is only handled when the first callback found data.
        Static EmailSchedulePlatformSupported As Boolean = False
        Dim w, i As Integer
        Dim datVal, dayStr1, dayStr2, hhmm, wd, chkVal As String
        Dim d1, d2, hr, mm, cidx As Integer

        ' Responses that arrive after the device has gone away or stopped running are dropped
        ' without touching the form.
        If (VDSDevice Is Nothing) OrElse (Not IsRunningOk()) Then Exit Sub

        ' The INITIALISE command is queued before the file reads, so its callback clears the
        ' controls before the schedule data is applied.
        If ContextID.Length = 0 Then
            VDSDevice.CommandScheduler.GroupID = CSG_SCHEDULER
            VDSDevice.CommandScheduler.ScheduleCommand("", CSID_INITIALISE, "", "", "")
            ScheduleDeviceFileReads(VDSDevice.CommandScheduler, New String() {VDS_FILE_EMAIL_OUT_SCHEDULE, "#209"}, "Reading email-out scheduler data...", "", VDS_FILE_BATCH_EMAIL_OUT_SCHEDULER)
        Else
            If ReturnCode = 1 Then datVal = Response Else datVal = "" ' If things didn't go to plan we will set datval to empty as it will be checked to toggle logic paths
            Select Case ContextID
                Case CSID_INITIALISE
                    ' Reset the controls
                    With frmMain
                        .cbEmailMonthlyDate1.SelectedIndex = 0
                        .cbEmailMonthlyDate2.SelectedIndex = 0
                        .numConfMSchHr.Value = 0
                        .numConfMSchMin.Value = 0

                        For w = 0 To 6
                            .cblConfMSchW1.SetItemChecked(w, False)
                        Next w
                    End With

                Case VDS_FILE_EMAIL_OUT_SCHEDULE
                    ' An empty reply, or any failed reply, marks the feature as unsupported and
                    ' shows the not-supported label instead of loading the controls.
                    EmailSchedulePlatformSupported = datVal <> ""
                    If EmailSchedulePlatformSupported Then
                        frmMain.btnConfMSchUpdate.Enabled = True
                        ' The schedule string is split from both ends: the first four characters
                        ' are HHMM, the last four are the two day values, and everything in
                        ' between is the weekday flags. Fewer than eight characters will throw
                        ' here, because these calls are outside the Try blocks.
                        hhmm = datVal.Substring(0, 4)
                        dayStr1 = datVal.Substring(datVal.Length - 4, 2)
                        dayStr2 = datVal.Substring(datVal.Length - 2, 2)
                        wd = datVal.Substring(4, datVal.Length - 8)

                        Try
                            ' The two-character string is converted to Integer by implicit
                            ' conversion. A non-numeric value throws and falls back to 0, or to 1
                            ' for the minutes.
                            d1 = dayStr1.Substring(0, 2)
                        Catch ex As Exception
                            d1 = 0
                        End Try
                        Try
                            d2 = dayStr2.Substring(0, 2)
                        Catch ex As Exception
                            d2 = 0
                        End Try
                        Try
                            hr = hhmm.Substring(0, 2)
                        Catch ex As Exception
                            hr = 0
                        End Try
                        Try
                            mm = hhmm.Substring(2, 2)
                        Catch ex As Exception
                            mm = 1
                        End Try

                        ' Monthly updates from device
                        With frmMain
                            .cbEmailMonthlyDate1.SelectedIndex = d1
                            ' Each Tag is set to the value just loaded, so
                            ' SaveConfigModemSchedulePage can detect edits by comparing against
                            ' it.
                            .cbEmailMonthlyDate1.Tag = d1
                            .cbEmailMonthlyDate2.SelectedIndex = d2
                            .cbEmailMonthlyDate2.Tag = d2
                            With .numConfMSchHr
                                .Value = hr
                                .Tag = hr
                            End With
                            With .numConfMSchMin
                                .Value = mm
                                .Tag = mm
                            End With

                            ' cidx counts 7-flag groups and w is the weekday within the current
                            ' group. Only flags in the first group are applied to the list. Later
                            ' groups only advance cidx.
                            cidx = 1
                            w = 0
                            For i = 0 To wd.Length - 1
                                chkVal = wd.Substring(i, 1)
                                If chkVal = "1" Then
                                    ' When selecting 'two', the data returned will be "1111110111110", if there is a second ‘1’ we know that two has been selected.
                                    If cidx = 1 Then .cblConfMSchW1.SetItemChecked(w, True)
                                End If
                                ' After every seventh flag, w wraps back to 0 and the group
                                ' counter moves on. For the 13-flag example in the comment above,
                                ' flags 0 to 6 set the weekdays and flags 7 to 12 are ignored.
                                w = w + 1
                                If w >= 7 Then
                                    cidx = cidx + 1
                                    w = 0
                                End If
                            Next i

                            ' Save the Tag to determine change
                            .cblConfMSchW1.Tag = ReturnText_CheckedListBoxCheckedItems(.cblConfMSchW1, ",", 3, "")
                            ' The schedule controls are only enabled once valid data has been
                            ' applied, so the user cannot edit values that were never loaded.
                            SetControlsEnabledState(New Windows.Forms.Control() {.Label206, _
                                                                                  .btnToggleAllWeekDays, _
                                                                                  .cblConfMSchW1, _
                                                                                  .Label25, .cbEmailMonthlyDate1, .Label201, .cbEmailMonthlyDate2, _
                                                                                  .Label124, .numConfMSchHr, .Label203, .Label151, .numConfMSchMin}, True)
                        End With
                        frmMain.lbMsgDataStreaming.Visible = True
                    Else
                        frmMain.lbNotSupportedEmailOut.Visible = True
                    End If

                ' Handles the email report setting: the first character selects the report
                ' content, and the rest is a number of days.
                Case "#209"
                    If EmailSchedulePlatformSupported Then
                        ' A missing reply falls back to "b7", which selects content index 2 and 7
                        ' days.
                        If datVal = "" Then datVal = "b7"

                        ' The content letter is looked up by its position in "peb", so "e14" gives
                        ' index 1 and 14 days. An unknown letter gives -1, which is then clamped
                        ' to index 0.
                        Dim emailContentIndex As Integer = "peb".IndexOf(Left$(datVal, 1).ToLower)
                        If emailContentIndex < 0 Then emailContentIndex = 0
                        ' Val parses leading digits and stops at the first non-numeric character,
                        ' so "p12x" gives 12 and "p" alone gives 0.
                        Dim emailContentDays As Integer = CInt(Val(Right$(datVal, datVal.Length - 1)))

                        With frmMain
                            .cbEmailReportContent.SelectedIndex = emailContentIndex
                            .cbEmailReportContent.Tag = .cbEmailReportContent.SelectedIndex
                            .nudEmailReportDays.Value = emailContentDays
                            .nudEmailReportDays.Tag = .nudEmailReportDays.Value
                            SetControlsEnabledState(New Windows.Forms.Control() {.Label175, .cbEmailReportContent, .Label149, .nudEmailReportDays, .Label207}, True)
                        End With
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Writes only the device files whose controls differ from their Tags. The first failed write
    ''' jumps to the error message and skips any remaining write. The modem application is reloaded
    ''' only if at least one write succeeded.
    ''' </summary>
    Public Sub SaveConfigModemSchedulePage()
        ' These letters must stay in the same order as the "peb" lookup in
        ' LoadConfigModemSchedulePage, because the combo box index is used in both directions.
        Const wm As String = "p"
        Const wh As String = "e"
        Const wb As String = "b"
        Dim retCode, i As Integer
        Dim sendData, date1, date2, hhmm, wds, retStr As String
        Dim m, r, defaultHasChanges As Boolean

        If Not IsRunningOk() Then Exit Sub
        Dim defaultEmailReportString() As String = {wm, wh, wb}
        m = False
        r = False
        defaultHasChanges = False
        With frmMain
            ' m is True when any schedule control differs from the Tag set at load or at the last
            ' save. The weekday list is compared as a comma-joined text of its checked items.
            m = CStr(.cblConfMSchW1.Tag) <> ReturnText_CheckedListBoxCheckedItems(.cblConfMSchW1, ",", 3, "") Or _
                     CInt(.cbEmailMonthlyDate1.Tag) <> .cbEmailMonthlyDate1.SelectedIndex Or CInt(.cbEmailMonthlyDate2.Tag) <> .cbEmailMonthlyDate2.SelectedIndex Or _
                     CDec(.numConfMSchHr.Tag) <> .numConfMSchHr.Value Or CDec(.numConfMSchMin.Tag) <> .numConfMSchMin.Value
            ' r covers the report content and days controls, which are written to "#209"
            ' separately from the schedule file.
            r = CInt(.cbEmailReportContent.Tag) <> .cbEmailReportContent.SelectedIndex Or _
                     CDec(.nudEmailReportDays.Tag) <> .nudEmailReportDays.Value

            If Not IsRunningOk() Then Exit Sub
            ' Check if any of schedule paramters have been changed
            If m Then
                ' Collate controls' data into  VDS value
                date1 = Format(.cbEmailMonthlyDate1.SelectedIndex, "00")
                ' The values are formatted as two digits, to match the fixed positions that
                ' LoadConfigModemSchedulePage reads back: for example, 8 becomes "08".
                date2 = Format(.cbEmailMonthlyDate2.SelectedIndex, "00")
                hhmm = Format(.numConfMSchHr.Value, "00") & Format(.numConfMSchMin.Value, "00")
                wds = String.Empty
                For i = 0 To .cblConfMSchW1.Items.Count - 1
                    If .cblConfMSchW1.GetItemChecked(i) Then wds &= "1" Else wds &= "0"
                Next
                ' Mirrors the load layout: HHMM, one flag per list item, then both days. For
                ' example, 08:30 with Monday to Friday checked and days 1 and 15 gives
                ' "083011111000115".
                sendData = hhmm & wds & date1 & date2

                ' Update the device with new values
                retCode = VDSDevice.DeviceFileWrite(sendData, VDS_FILE_EMAIL_OUT_SCHEDULE, False, 0)

                ' A return code of 1 or higher counts as success. Only then are the Tags moved to
                ' the new values, so after a failure the next save retries the same changes.
                If retCode >= 1 Then
                    ' Update the tags
                    .cbEmailMonthlyDate1.Tag = .cbEmailMonthlyDate1.SelectedIndex
                    .cbEmailMonthlyDate2.Tag = .cbEmailMonthlyDate2.SelectedIndex
                    .cblConfMSchW1.Tag = ReturnText_CheckedListBoxCheckedItems(.cblConfMSchW1, ",", 3, "")
                    .numConfMSchHr.Tag = .numConfMSchHr.Value
                    .numConfMSchMin.Tag = .numConfMSchMin.Value
                    ' Records that the device was changed, so the modem application is reloaded
                    ' and the success message is shown after both sections.
                    defaultHasChanges = True
                Else
                    ' Fall over
                    GoTo AU_FORMAT_ERROR
                End If
            End If
            If r Then
                ' The string is built as letter plus whole days: for example, content index 2 and
                ' 30 days gives "b30".
                retStr = defaultEmailReportString(.cbEmailReportContent.SelectedIndex) & Convert.ToInt32(.nudEmailReportDays.Value).ToString()

                ' Update the device with new values
                retCode = VDSDevice.DeviceFileWrite(retStr, "#209", False, 0)
                If retCode >= 1 Then
                    ' Update the tags
                    .cbEmailReportContent.Tag = .cbEmailReportContent.SelectedIndex
                    .nudEmailReportDays.Tag = .nudEmailReportDays.Value
                    defaultHasChanges = True
                Else
                    ' Fall over
                    GoTo AU_FORMAT_ERROR
                End If
            End If
        End With
        If defaultHasChanges = True Then
            ' Reloading the modem application after a write is skipped when nothing was written.
            If VDSDevice IsNot Nothing Then VDSDevice.ReloadApplication(CVDS3000.VDSApplications.MODEM, False)
            AppMsgBox("Successfully saved modem email-out data", MsgBoxStyle.Information, "")
        End If
        Exit Sub

' Reached by either failed write. Tags for the failed section are left unchanged.
AU_FORMAT_ERROR:
        MsgBox("Failed to update modem schedule configuration data! Please make sure the device is connected and then try again.", MsgBoxStyle.Critical)

    End Sub

    ' > Transducer Config
    Public Const VDS_FILE_TRANS_PRESS_AUX_COEFF_ZERO As String = "#034"
    ''' <summary>
    ''' The zero and gain coefficient files, the serial files and the range files come as gas/aux
    ''' pairs. The coefficient routines choose one of each pair from their IsGasTransducer argument.
    ''' </summary>
    Public Const VDS_FILE_TRANS_PRESS_AUX_COEFF_GAIN As String = "#035"
    Public Const VDS_FILE_TRANS_PRESS_GAS_COEFF_ZERO As String = "#036"
    Public Const VDS_FILE_TRANS_PRESS_GAS_COEFF_GAIN As String = "#037"
    Public Const VDS_FILE_TRANS_PRESS_SERIAL_AUX As String = "#038"
    Public Const VDS_FILE_TRANS_PRESS_SERIAL_GAS As String = "#039"
    Public Const VDS_FILE_TRANSDUCER_PRESSURE_GAS As String = "#210"
    Public Const VDS_FILE_TRANSDUCER_PRESSURE_AUX As String = "#211"
    ''' <summary>
    ''' Scheduler group ID used while the transducer page reads are queued.
    ''' </summary>
    Public Const CSG_TRANSDUCER As String = "TRANSDUCER"
    ''' <summary>
    ''' Uses the same two-phase pattern as LoadConfigModemSchedulePage. The first call queues the
    ''' reads produced by ReturnCommandsFileRead for the given range, and later calls handle each
    ''' reply by its file name.
    ''' </summary>
    Public Sub LoadConfigTransducerPage(Optional ByVal ContextID As String = "", Optional ByVal Response As String = "", Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)
        Dim bv, I, v As String
        Dim fField As TextBox = Nothing
        Dim sCtrls() As Control = {}

        If (VDSDevice Is Nothing) OrElse (Not IsRunningOk()) Then Exit Sub

        If ContextID.Length = 0 Then
            Dim cmdFiles1(), cmdFiles2(), cmdFiles() As String
            ReDim cmdFiles1(-1)

            ' Pressure Gas Transducer
            cmdFiles2 = ReturnCommandsFileRead(New Integer(,) {{&H22, &H27}}, Nothing, "")
            ' The scheduled list is the concatenation of an empty array and the range commands, so
            ' only the range reads are queued.
            cmdFiles = AppendArray(cmdFiles1, cmdFiles2)

            ' Schedule
            VDSDevice.CommandScheduler.GroupID = CSG_TRANSDUCER
            ScheduleDeviceFileReads(VDSDevice.CommandScheduler, cmdFiles, "Reading transducer settings...", "", VDS_FILE_BATCH_TRANSDUCER)

        Else
            If ReturnCode = 1 Then v = Response Else v = ""

            ' An empty successful reply is treated as "0". Failed replies skip all handling below.
            If v = "" Then v = "0"
            If ReturnCode = 1 Then
                Select Case ContextID
                    Case VDS_FILE_TRANS_PRESS_SERIAL_GAS
                        ' Serial no | Enable gas transducer cal | Type | Min limit | Max limit
                        With frmMain.cbConfTransType
                            ' Moving the selection to -1 and then to 0 makes the selection really
                            ' change, so the combo box's change handling runs even if index 0 was
                            ' already selected.
                            .Enabled = True
                            .SelectedIndex = -1
                            .SelectedIndex = 0
                        End With
                End Select

                If Not fField Is Nothing Then PopulateTextControl(fField, v, v, True)

                ' Enable selected Controls
                For Each t As Control In sCtrls
                    t.Enabled = True
                Next t
            End If
        End If
    End Sub
    ''' <summary>
    ''' Saves the pressure type and the static offset, each only if it differs from its Tag. A
    ''' failed type write jumps to the error message before the offset is considered.
    ''' </summary>
    Public Sub SaveConfigTransducerPage()
        Dim v, aV As String
        Dim valIsDouble As Double
        Dim err, tI As Integer
        Dim somethingChanged As Boolean = False
        Const ATM_PRESS_OFFSET_MIN As Double = -7000
        Const ATM_PRESS_OFFSET_MAX As Double = 7000

        ' Save controls data to device and update tags if data saved

        If Not IsRunningOk() Then Exit Sub

        ' Transducer type
        With frmMain.cbConfTransPressType
            ' Initialise new controls with their tags
            If .Tag Is Nothing Then .Tag = ""
            ' Index 0 maps to "a" and any other index to "g". The device's pressure unit becomes
            ' "kPaA" or "kPaG" after a successful write.
            If .SelectedIndex = 0 Then v = "a" Else v = "g"

            ' A Tag of "" never matches "a" or "g", so the type is always written on the first
            ' save after the Tag is initialised.
            If v <> .Tag.ToString Then
                If Not IsRunningOk() Then Exit Sub
                err = VDSDevice.DeviceFileWrite(v, VDS_FILE_TRANSDUCER_TYPE_ABSOLUTE, False, 0)
                If err < 1 Then GoTo AU_FORMAT_ERROR
                .Tag = v
                ' The unit is only changed after the device accepted the new type, so the
                ' displayed unit and the device setting do not disagree after a failed write.
                VDSDevice.PressureUnit = "kPa" & v.ToUpper

                ' These values may need updating
                UpdateFixedPressureUnitControls(v)
                somethingChanged = True
            End If
        End With

        ' Static offset
        With frmMain.txtConfTransAtmPressOffset
            If .Tag Is Nothing Then .Tag = ""
            ' Only runs when the text differs from the Tag, so saving an unedited offset causes no
            ' write.
            If .Text <> .Tag.ToString Then
                v = .Text
                Try
                    valIsDouble = CDbl(v)
                Catch ex As Exception
                    ' Text that cannot be parsed is saved as 0 rather than rejected.
                    valIsDouble = 0
                End Try

                ' Bound max values as limited by 16-bit (2-byte) value transmission, can use negative value up to half bit depth
                If valIsDouble < ATM_PRESS_OFFSET_MIN Then valIsDouble = ATM_PRESS_OFFSET_MIN
                ' Values are clamped, not rejected. "9000" is saved as 7000, and "-8000" is saved
                ' as -7000.
                If valIsDouble > ATM_PRESS_OFFSET_MAX Then valIsDouble = ATM_PRESS_OFFSET_MAX

                v = valIsDouble.ToString
                ' Reflect length bounded data in textbox
                .Text = v

                If Not IsRunningOk() Then Exit Sub
                err = VDSDevice.DeviceFileWrite(v, VDS_FILE_TRANSDUCER_STATIC_OFFSET, False, 0)
                If err < 1 Then GoTo AU_FORMAT_ERROR
                ' The Tag is taken from the rewritten text, so a clamped value counts as saved and
                ' will not be written again.
                .Tag = .Text
                somethingChanged = True
            End If
        End With

        ' Only display a message box
        If somethingChanged Then AppMsgBox("Successfully saved pressure transducer settings", MsgBoxStyle.Information, "")

        Exit Sub

AU_FORMAT_ERROR:
        MsgBox("Failed to update transducer configuration data! Please make sure the device is connected and then try again.", MsgBoxStyle.Critical)

    End Sub
    ''' <summary>
    ''' Reads the serial number, range, zero coefficients and gain coefficients for one transducer,
    ''' in that order, each with its own device read. The controls are enabled only if all four
    ''' reads succeed.
    ''' </summary>
    Public Sub LoadConfigTransducerCoeff(IsGasTransducer As Boolean)

        Dim eV, bV, cV, pV, seV, rpV As String
        Dim aV() As String
        Dim w, i As Integer
        Dim sCtrls() As Control = {}

        ' First retrieve various pressure transducer settings

        If Not IsRunningOk() Then Exit Sub

        ' Setup the correct file reference for the Gas or Aux Pressure Transducer
        Select Case IsGasTransducer
            Case True
                ' Gas and aux differ only in which files are read. Everything after this point is
                ' shared.
                bV = VDS_FILE_TRANS_PRESS_GAS_COEFF_ZERO
                cV = VDS_FILE_TRANS_PRESS_GAS_COEFF_GAIN
                seV = VDS_FILE_TRANS_PRESS_SERIAL_GAS
                rpV = VDS_FILE_TRANSDUCER_PRESSURE_GAS
            Case Else
                bV = VDS_FILE_TRANS_PRESS_AUX_COEFF_ZERO
                cV = VDS_FILE_TRANS_PRESS_AUX_COEFF_GAIN
                seV = VDS_FILE_TRANS_PRESS_SERIAL_AUX
                rpV = VDS_FILE_TRANSDUCER_PRESSURE_AUX
        End Select

        ' Serial no
        eV = ""
        If Not IsRunningOk() Then Exit Sub
        i = VDSDevice.DeviceFileRead(eV, seV)
        ' A failed serial or range read exits quietly. Fields already filled by earlier reads keep
        ' their new text.
        If i < 1 Then Exit Sub
        frmMain.txtConfTransSerial.Text = eV

        ' Range
        eV = ""
        If Not IsRunningOk() Then Exit Sub
        i = VDSDevice.DeviceFileRead(eV, rpV)
        If i < 1 Then Exit Sub
        frmMain.txtConfTransRange.Text = eV

        ' Base pressure Coefficents Z1..6
        eV = ""
        If Not IsRunningOk() Then Exit Sub
        i = VDSDevice.DeviceFileRead(eV, bV)
        If i < 1 Then GoTo AU_FORMAT_ERROR
        With frmMain
            ' The coefficients arrive as colon-separated text such as "1.0:2:3:4:5:6". At least
            ' six parts are required, and any extra parts are ignored.
            aV = Split(eV, ":")
            If aV.Length < 6 Then GoTo AU_FORMAT_ERROR
            .txtConfTransZ1.Text = aV(0)
            .txtConfTransZ2.Text = aV(1)
            .txtConfTransZ3.Text = aV(2)
            .txtConfTransZ4.Text = aV(3)
            .txtConfTransZ5.Text = aV(4)
            .txtConfTransZ6.Text = aV(5)

            ' Gain Coefficents Z1..6
            eV = ""
            If Not IsRunningOk() Then Exit Sub
            i = VDSDevice.DeviceFileRead(eV, cV)
            If i < 1 Then GoTo AU_FORMAT_ERROR

            aV = Split(eV, ":")
            If aV.Length < 6 Then GoTo AU_FORMAT_ERROR
            .txtConfTransG1.Text = aV(0)
            .txtConfTransG2.Text = aV(1)
            .txtConfTransG3.Text = aV(2)
            .txtConfTransG4.Text = aV(3)
            .txtConfTransG5.Text = aV(4)
            .txtConfTransG6.Text = aV(5)

            ' Enabling happens only at the end, so a read failure at any step leaves the
            ' coefficient controls disabled.
            sCtrls = New Windows.Forms.Control() {.Label185, _
                                                   .txtConfTransSerial, _
                                                   .Label197, _
                                                   .txtConfTransRange, _
                                                   .Label260, _
                                                   .Label186, .Label187, .Label188, _
                                                   .Label189, .Label190, _
                                                   .Label235, _
                                                   .txtConfTransZ1, .txtConfTransZ2, _
                                                   .txtConfTransZ3, .txtConfTransZ4, _
                                                   .txtConfTransZ5, .txtConfTransZ6, _
                                                   .Label191, .Label192, _
                                                   .Label193, .Label194, .Label195, _
                                                   .Label234, _
                                                   .txtConfTransG1, .txtConfTransG2, _
                                                   .txtConfTransG3, .txtConfTransG4, _
                                                   .txtConfTransG5, .txtConfTransG6}
        End With

        ' Enable selected Controls
        For Each t As Control In sCtrls
            t.Enabled = True
        Next t

        Exit Sub

' Failed or malformed coefficient reads end here without a message. The controls keep whatever
' text had already been set and stay disabled.
AU_FORMAT_ERROR:

    End Sub
    ''' <summary>
    ''' Validates the range and all twelve coefficients first, then writes the serial, range, zero
    ''' and gain files. All four writes are attempted even if earlier ones fail. Unlike the page
    ''' save, it does not compare against Tags, so every field is written on each save.
    ''' </summary>
    Public Sub SaveConfigTransducerCoeff(IsGasTransducer As Boolean)

        Dim rangeVal As Integer
        If Not IsRunningOk() Then Exit Sub

        Dim rP, fL, tS As String
        Dim bV, cV, seV, rpV As String
        Dim ePos, eB, i As Integer
        ' Starts True and is cleared by any failed write, so the success message appears only when
        ' all four writes returned 1 or higher.
        Dim somethingChanged As Boolean = True

        ' Define as regular expression        
        Dim rV As New Regex("^(-|\+)?(\d+(\.\d*)?|\.\d+)((D|E)(-|\+)?\d*)?$", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim tV As Match
        Dim tC As TextBox = Nothing
        Dim gs(1) As String
        ' Row 0 holds the zero coefficient boxes and row 1 holds the gain boxes, matching gs(0)
        ' and gs(1) and the two coefficient files.
        Dim sC(1, 5) As TextBox
        gs(0) = ""
        gs(1) = ""

        sC(0, 0) = frmMain.txtConfTransZ1
        sC(0, 1) = frmMain.txtConfTransZ2
        sC(0, 2) = frmMain.txtConfTransZ3
        sC(0, 3) = frmMain.txtConfTransZ4
        sC(0, 4) = frmMain.txtConfTransZ5
        sC(0, 5) = frmMain.txtConfTransZ6
        sC(1, 0) = frmMain.txtConfTransG1
        sC(1, 1) = frmMain.txtConfTransG2
        sC(1, 2) = frmMain.txtConfTransG3
        sC(1, 3) = frmMain.txtConfTransG4
        sC(1, 4) = frmMain.txtConfTransG5
        sC(1, 5) = frmMain.txtConfTransG6

        ' Initialise the control
        rP = ""

        ' check range for valid value (1-29999)
        Try
            rangeVal = CInt(frmMain.txtConfTransRange.Text)
            ' The range must be a whole number from 1 to 29999. Text that CInt cannot convert is
            ' reported together with the exception message.
            If rangeVal < 1 Or rangeVal > 29999 Then rP = "Invalid range value (" & rangeVal & "). Value must be 1-29999"
        Catch ex As Exception
            rP = "Invalid range value (" & frmMain.txtConfTransRange.Text & ")" & vbCrLf & ex.Message
        End Try
        If rP = "" Then
            ' Base/Gain controls for loop
            For eB = 0 To 1
                ' Save Zx Coefficents into CSV string
                fL = ""
                ' Each row's six values are joined with ":" in the same layout that
                ' LoadConfigTransducerCoeff splits. For example, the boxes 1, 2, 3, 4, 5 and 6
                ' give "1:2:3:4:5:6".
                For ePos = 0 To UBound(sC, 2)
                    ' Validate the controls data
                    tS = Trim(sC(eB, ePos).Text)
                    tV = rV.Match(tS)
                    If tV.Success Then
                        ' Accept value
                        If ePos > 0 Then fL &= ":"
                        fL &= tS
                    Else
                        rP = "Value (" & tS & ") of transducer coefficient is not in acceptable format." & vbCrLf & vbCrLf & _
                             "Data *not* saved"
                        ' The offending box is remembered so it can get focus after the error
                        ' message. The jump leaves both loops at once, so no rows are saved.
                        tC = sC(eB, ePos)
                        GoTo DV_FAILED
                    End If
                Next ePos
                ' save the complied string
                gs(eB) = fL
            Next eB
' Reached either by the jump on invalid input or by falling through after both rows are built.
DV_FAILED:
        End If

        If rP = "" Then
            Select Case IsGasTransducer
                Case True
                    bV = VDS_FILE_TRANS_PRESS_GAS_COEFF_ZERO
                    cV = VDS_FILE_TRANS_PRESS_GAS_COEFF_GAIN
                    seV = VDS_FILE_TRANS_PRESS_SERIAL_GAS
                    rpV = VDS_FILE_TRANSDUCER_PRESSURE_GAS
                Case Else
                    bV = VDS_FILE_TRANS_PRESS_AUX_COEFF_ZERO
                    cV = VDS_FILE_TRANS_PRESS_AUX_COEFF_GAIN
                    seV = VDS_FILE_TRANS_PRESS_SERIAL_AUX
                    rpV = VDS_FILE_TRANSDUCER_PRESSURE_AUX
            End Select

            ' update device
            fL = frmMain.txtConfTransSerial.Text
            If Not IsRunningOk() Then Exit Sub
            ' The serial text is written as entered, with no validation.
            i = VDSDevice.DeviceFileWrite(fL, seV, False, 0)
            If i < 1 Then
                MsgBox("Error occurred while writing transducer serial no.", MsgBoxStyle.Critical)
                somethingChanged = False
            End If
            If Not IsRunningOk() Then Exit Sub
            i = VDSDevice.DeviceFileWrite(rangeVal.ToString, rpV, False, 0)
            If i < 1 Then
                MsgBox("Error occurred while writing range value.", MsgBoxStyle.Critical)
                somethingChanged = False
            End If
            If Not IsRunningOk() Then Exit Sub
            i = VDSDevice.DeviceFileWrite(gs(0), bV, False, 0)
            If i < 1 Then
                MsgBox("Error occurred while writing zero coefficients.", MsgBoxStyle.Critical)
                somethingChanged = False
            End If
            If Not IsRunningOk() Then Exit Sub
            i = VDSDevice.DeviceFileWrite(gs(1), cV, False, 0)
            If i < 1 Then
                MsgBox("Error occurred while writing gain coefficients.", MsgBoxStyle.Critical)
                somethingChanged = False
            End If
            If Not (somethingChanged = False) Then AppMsgBox("Successfully saved pressure transducer coefficients", MsgBoxStyle.Information, "")
        End If
        ' Shown only for validation errors. Write errors have already shown their own message
        ' boxes.
        If rP <> "" Then
            AppMsgBox(rP, MsgBoxStyle.Critical, "")
            If tC IsNot Nothing Then tC.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Settings_ReportColumns is reallocated with indexes 0 to 13, so every entry is rebuilt and
    ''' any earlier enabled state or index is lost.
    ''' </summary>
    Public Sub ReportFormat_Init()
        ' Order added determines default. Also determins display order of data rows
        ReDim Settings_ReportColumns(13) ' 14 total report columns (0-13)
        ReportFormat_AddColumn(0, "Date/Time", "DA", -1)
        ReportFormat_AddColumn(1, "Epoch", "e", -1)
        ReportFormat_AddColumn(2, "Date", "dA", -1)
        ReportFormat_AddColumn(3, "Time", "t", -1)
        ReportFormat_AddColumn(4, "Gas Temperature", "g", 4)
        ReportFormat_AddColumn(5, "Case Temperature", "c", 4)
        ReportFormat_AddColumn(6, "Gas Pressure", "p", 4)
        ReportFormat_AddColumn(7, "Aux Pressure", "a", 4)
        ReportFormat_AddColumn(8, "Uncorrected Volume", "v", 4)
        ReportFormat_AddColumn(9, "Corrected Volume", "V", 4)
        ReportFormat_AddColumn(10, "Aux Alarm 1", "1", -1)
        ReportFormat_AddColumn(11, "Aux Alarm 2", "2", -1)
        ReportFormat_AddColumn(12, "Aux Alarm 3", "3", -1)
        ReportFormat_AddColumn(13, "Aux Alarm 4", "4", -1)
    End Sub
    ''' <summary>
    ''' A two-character FieldKey is split into the key and a subkey: "DA" becomes key "D" with
    ''' subkey "A". For a single-character key, the subkey is the first digit of decimalPoints, so 4
    ''' gives "4", or "b" when decimalPoints is -1.
    ''' </summary>
    Private Sub ReportFormat_AddColumn(id As Integer, Title As String, FieldKey As String, decimalPoints As Integer)
        Dim tk As String

        If FieldKey.Length > 1 Then
            tk = FieldKey.Substring(1, 1)
            FieldKey = FieldKey.Substring(0, 1)
        Else
            ' Only the first character of the number is kept, so a value of 12 would give subkey
            ' "1".
            If decimalPoints > -1 Then tk = decimalPoints.ToString.Substring(0, 1) Else tk = "b"
        End If
        With Settings_ReportColumns(id)
            ' Every column starts disabled with Index -1, whatever its position in the table.
            .Index = -1
            .Title = Title
            .FieldKey = FieldKey
            .SubKey = tk
            .Enabled = False
        End With
    End Sub

End Module
