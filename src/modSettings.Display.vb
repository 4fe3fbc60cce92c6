' Moves display settings, and the sampler's pulse-output and gas-divisor settings, between
' controls on frmMain and device files addressed by the "#…" identifiers below. Loading is split
' across calls: a first call with no ContextID schedules reads of the five display files and
' returns, and each later call carries one file's ContextID and Response, which fill the matching
' controls. Each control's Tag holds the value last loaded from or written to the device, and the
' save methods compare against it to skip most unchanged fields. Both save methods write through
' DeviceFileWrite, then call DeviceFileCommitCacheIfRequested and reload the device applications
' only if that commit returns 1.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.PowerPacks
Partial Module modSettings

    ''' <summary>
    ''' Assigned to CommandScheduler.GroupID before the display reads are scheduled, so that batch
    ''' carries this group ID.
    ''' </summary>
    Public Const CSG_DISPLAY As String = "DISPLAY"
    ''' <summary>
    ''' Device file identifiers. They are read in LoadConfigDisplayPage, come back as its ContextID
    ''' to pick a Select Case branch, and are written by SaveConfigDisplayPage.
    ''' </summary>
    Public Const VDS_FILE_LCD_MODE As String = "#160"
    Public Const VDS_FILE_LCD_LIST_ORDER As String = "#165"
    Public Const VDS_FILE_LCD_BTN_TIMEOUT As String = "#162"
    Public Const VDS_FILE_LCD_EXT_BTN_HOLD_ACTION_TIME As String = "#163"
    Public Const VDS_FILE_LCD_EXT_BTN_TIMEOUT As String = "#164"
    ''' <summary>
    ''' Passed as the final argument to ScheduleDeviceFileReads together with the five display file
    ''' identifiers.
    ''' </summary>
    Public Const VDS_FILE_BATCH_DISPLAY As String = "blcd"

    ''' <summary>
    ''' Writes the aux pulse width and the two packed divisor values, each only when its controls
    ''' differ from their Tags. Any failed write, or unparsable divisor text, jumps to FAIL, which
    ''' skips the commit and the reloads; otherwise the commit runs even when nothing was written.
    ''' </summary>
    Public Sub SaveConfigPulseOutputPage()
        'save data from sampler pulse output page to device
        If Not IsRunningOk() Then Exit Sub
        Dim return_value As Integer = 0
        Dim temp_value As Integer = 0
        Dim temp_value2 As Integer = 0
        Dim temp_string As String
        Dim data_updated As Boolean
        Dim temp_double As Double
        Dim temp_boolean As Boolean = False
        Dim temp_double2 As Double = 0
        Dim temp_double3 As Double = 0
        Dim indirect_read As Boolean = False
        Dim indirect_files() As String = {}

        If Not IsRunningOk() Then Exit Sub

        With frmMain.txtConfSampAuxOutPulse
            If .Tag Is Nothing Then .Tag = ""

            If Not .Text = .Tag.ToString Then
                temp_string = .Text
                Try
                    ' Option Strict Off lets the text convert implicitly. Non-numeric text throws
                    ' and becomes 0, so "abc" is saved as 1 and "25000" as 10000 after the clamps
                    ' below.
                    temp_double = temp_string
                Catch ex As Exception
                    temp_double = 0
                End Try

                If temp_double < 1 Then temp_double = 1
                If temp_double > 10000 Then temp_double = 10000

                temp_string = temp_double.ToString
                ' The box is rewritten with the clamped value so that the Tag set after a
                ' successful write matches what the device holds.
                .Text = temp_string

                'update data source
                If Not IsRunningOk() Then Exit Sub
                return_value = VDSDevice.DeviceFileWrite(temp_string, VDS_FILE_SAMPLER_AUX_OUTPUT_PW, False, 0)

                ' DeviceFileWrite results of 1 or more count as success throughout this module.
                If return_value >= 1 Then
                    .Tag = .Text
                    data_updated = True
                Else
                    GoTo FAIL
                End If
            End If
        End With

        'handle corrected gas divisor
        If ControlsEnabled(frmMain.txtConfSampCorrDiv, frmMain.cbConfSampCorrRelay, frmMain.cbConfSampCorrRelay) Then
            ' -1 is the sentinel for "nothing to write" in the divisor handling that follows.
            return_value = -1
            With frmMain.txtConfSampCorrDiv
                If .Tag Is Nothing Then .Tag = ""

                Try
                    ' Empty or non-numeric text throws here, which shows a message and abandons
                    ' the whole save through FAIL.
                    return_value = .Text
                Catch ex As Exception
                    return_value = -1
                    MsgBox("Invalid data entered for Corrected Gas Volume field.", MsgBoxStyle.Critical)
                    GoTo FAIL
                End Try


                ' An unchanged divisor is reset to the sentinel, so only a changed relay selection
                ' can still cause a write.
                If .Text = .Tag.ToString Then return_value = -1
            End With

            ' When only the relay combo changed, the current divisor text is reparsed so the
            ' packed value can be rebuilt; a parse failure here just skips the write silently.
            If return_value = -1 Then
                With frmMain.cbConfSampCorrRelay
                    If .Tag Is Nothing Then .Tag = ""

                    temp_value = .SelectedIndex
                    If Not temp_value.ToString = .Tag.ToString Then
                        Try
                            return_value = frmMain.txtConfSampCorrDiv.Text
                        Catch ex As Exception
                            return_value = -1
                        End Try
                    End If
                End With
            End If
            'end of relay checks

            If return_value >= 0 Then
                'valid information - update datasource
                With frmMain.cbConfSampCorrRelay
                    ' Packs the relay index above a 14-bit divisor: index 1 with divisor 500 gives
                    ' 1<<14 = 16384, Or 500 = 16884. Capping at 16383 keeps the divisor from
                    ' spilling into the relay bit.
                    temp_value = .SelectedIndex 'get relay output type (NC/NO)
                    temp_value <<= 14 'shift left 14 bits
                    temp_value = temp_value Or Math.Min(return_value, 16383) 'set divisor
                    temp_string = temp_value.ToString

                    If Not IsRunningOk() Then Exit Sub
                    return_value = VDSDevice.DeviceFileWrite(temp_string, VDS_FILE_SAMPLER_LOAD_CORR_GAS_DIVISOR, False, 0)

                    If return_value >= 1 Then
                        ' The Tag becomes an Integer, while the checks above compare Tag.ToString
                        ' with SelectedIndex.ToString, so the two still match on the next save.
                        .Tag = .SelectedIndex
                        With frmMain.txtConfSampCorrDiv
                            .Tag = .Text
                        End With
                        data_updated = True
                    Else
                        GoTo FAIL
                    End If
                End With
            End If
        End If

        'handle uncorrected gas divisor
        If ControlsEnabled(frmMain.txtConfSampUCorrDiv, frmMain.cbConfSampUCorrRelay, frmMain.cbConfSampUCorrRelay) Then
            ' Same sentinel, parse and relay-change logic as the corrected divisor, applied to the
            ' uncorrected controls and device file.
            return_value = -1
            With frmMain.txtConfSampUCorrDiv
                If .Tag Is Nothing Then .Tag = ""

                Try
                    return_value = .Text
                Catch ex As Exception
                    return_value = -1
                    MsgBox("Invalid data entered for Uncorrected Gas Volume field.", MsgBoxStyle.Critical)
                    GoTo FAIL
                End Try

                If .Text = .Tag.ToString Then return_value = -1
            End With

            If return_value = -1 Then
                With frmMain.cbConfSampUCorrRelay
                    If .Tag Is Nothing Then .Tag = ""

                    temp_value = .SelectedIndex
                    If Not temp_value.ToString = .Tag.ToString Then
                        Try
                            return_value = frmMain.txtConfSampUCorrDiv.Text
                        Catch ex As Exception
                            return_value = -1
                        End Try
                    End If
                End With
            End If
            'end of relay checks

            If return_value >= 0 Then
                'valid information - update datasource
                With frmMain.cbConfSampUCorrRelay
                    ' Same packing as the corrected divisor, for example index 0 with divisor 1200
                    ' gives 1200.
                    temp_value = .SelectedIndex 'get relay output type (NC/NO)
                    temp_value <<= 14 'shift left 14 bits
                    temp_value = temp_value Or Math.Min(return_value, 16383) 'set divisor
                    temp_string = temp_value.ToString

                    If Not IsRunningOk() Then Exit Sub
                    return_value = VDSDevice.DeviceFileWrite(temp_string, VDS_FILE_SAMPLER_LOAD_UNCORR_GAS_DIVISOR, False, 0)

                    If return_value >= 1 Then
                        .Tag = .SelectedIndex
                        With frmMain.txtConfSampUCorrDiv
                            .Tag = .Text
                        End With
                        data_updated = True
                    Else
                        GoTo FAIL
                    End If
                End With
            End If
        End If

        'try to commit change
        If Not IsRunningOk() Then Exit Sub
        ' The display application is reloaded only after a commit that returns 1. A failed commit
        ' clears data_updated, so neither the sampler reload nor the success message follows.
        If VDSDevice.DeviceFileCommitCacheIfRequested(True) = 1 Then
            VDSDevice.ReloadApplication(CVDS3000.VDSApplications.DISPLAY, False)
        Else
            AppMsgBox("Error committing sampler configuration data! Please make sure the device is connected and then try again. ", MsgBoxStyle.Critical, "")
            data_updated = False
        End If

        'reload sampler if required
        If data_updated Then
            VDSDevice.ReloadApplication(CVDS3000.VDSApplications.SAMPLER, False)
            ' indirect_files is created empty and never filled in this method, so the message
            ' shows whenever data_updated is still set.
            If indirect_files.Length = 0 Then AppMsgBox("Data successfully saved to device. " & "Sampler reloading.", MsgBoxStyle.Information, "")
        End If
        Exit Sub

' Reached after a divisor parse error or any failed write, and the commit is skipped.
FAIL:
        MsgBox("Failed to update pulse output configuration data! Please make sure the device is connected and then try again.", MsgBoxStyle.Critical)
    End Sub

    ''' <summary>
    ''' Called once with no ContextID to start the reads, then once per file with its response. Both
    ''' Static variables keep their values between these calls. The mode callback stores the
    ''' selected mode code that the list-order callback uses to reselect its row, and display_order
    ''' is the fallback list when the order read fails.
    ''' </summary>
    Public Sub LoadConfigDisplayPage(Optional ByVal ContextID As String = "", Optional ByVal Response As String = "", Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)
        Static display_order As String
        Static lb_conf_display_modes_selected_index As Integer

        'load display config info from the device
        Dim temp_string As String
        Dim temp_value As Integer
        Dim temp_value2 As Integer
        Dim temp_value3 As Integer
        Dim temp_value4 As Integer
        Dim temp_value5 As Integer
        Dim temp_value6 As Integer
        Dim enabled_components_delegate() As Control = {}
        Dim ctl As Control
        Dim indirect_files() As String
        Dim textcontrol As TextBox = Nothing

        If Not IsRunningOk() Then Exit Sub

        ' No ContextID means the initial call: prepare the list, schedule the reads and return.
        If ContextID.Length = 0 Then
            'set up indirect file list
            If settings_display_sortorder.Length = 0 Then
                'define display modes
                ReDim settings_display_sortorder(settings_display_title.Length - 1)

                ' Runs only while settings_display_sortorder is still empty. It builds the
                ' identity order 0..n-1, lists the titles in that order and builds display_order
                ' such as "0,1,2,", whose trailing comma yields an empty last Split entry that the
                ' parser skips.
                With frmMain.lbConfDisplayModes
                    .Items.Clear()
                    display_order = ""

                    For temp_value = 0 To settings_display_title.Length - 1
                        settings_display_sortorder(temp_value) = temp_value
                        .Items.Add(settings_display_title(temp_value))
                        display_order = display_order & temp_value.ToString & ","
                    Next
                End With
            End If


            ' The group ID must be set before the reads are scheduled so they are queued under the
            ' display group.
            VDSDevice.CommandScheduler.GroupID = CSG_DISPLAY
            ScheduleDeviceFileReads(VDSDevice.CommandScheduler, _
                                    {VDS_FILE_LCD_MODE, VDS_FILE_LCD_LIST_ORDER, VDS_FILE_LCD_BTN_TIMEOUT, VDS_FILE_LCD_EXT_BTN_HOLD_ACTION_TIME, VDS_FILE_LCD_EXT_BTN_TIMEOUT}, _
                                    "Reading display settings...", "", _
                                    VDS_FILE_BATCH_DISPLAY)
            ' Nothing is loaded yet; the values arrive in later calls that pass ContextID.
            Exit Sub
        End If

        ' Only ReturnCode 1 counts as a successful read. Otherwise the response is ignored and an
        ' empty string is used.
        If ReturnCode = 1 Then
            temp_string = Response
        Else
            temp_string = ""
        End If

        ' Val reads the leading number and gives 0 for an empty string, so a failed read selects
        ' the first mode and leaves 0 in temp_value.
        temp_value = Val(temp_string)

        Select Case ContextID
            Case VDS_FILE_LCD_MODE '0-5
                With frmMain.lbConfDisplayModes
                    .Enabled = True
                    ' Only values that are too high are clamped: with six items, 9 becomes 5.
                    If temp_value >= .Items.Count Then temp_value = .Items.Count - 1
                    .SelectedIndex = temp_value
                    .Tag = temp_value
                    lb_conf_display_modes_selected_index = temp_value
                End With
                ' These companion controls are enabled by the loop at the end of the method.
                enabled_components_delegate = {frmMain.Label140, frmMain.btnConfDisplayModesUp, frmMain.btnConfDisplayModesDown}

            Case VDS_FILE_LCD_LIST_ORDER '0-5
                ' A failed read falls back to the order built at initialisation.
                If Not ReturnCode = 1 Then
                    temp_string = display_order
                End If

                ' Entries are copied in sequence into settings_display_sortorder, and temp_value5
                ' counts how many were accepted. Blank entries are skipped, and non-numeric ones
                ' jump to NextOption.
                indirect_files = Split(temp_string, ",")
                temp_value5 = 0

                For temp_value4 = 0 To indirect_files.Length - 1
                    temp_string = indirect_files(temp_value4).Trim

                    If temp_string.Length > 0 Then
                        Try
                            temp_value = temp_string
                        Catch ex As Exception
                            GoTo NextOption
                        End Try

                        settings_display_sortorder(temp_value5) = temp_value
                        temp_value5 += 1
                    End If
NextOption:
                Next

                'look for missing entries..
                temp_value2 = temp_value5
                ' Any mode code absent from the accepted entries is appended after them. With four
                ' modes and a response of "2,0", the order becomes 2,0,1,3.
                For temp_value = 0 To settings_display_sortorder.Length - 1
                    temp_value3 = -1
                    For temp_value4 = 0 To temp_value5 - 1
                        If settings_display_sortorder(temp_value4) = temp_value Then
                            temp_value3 = temp_value
                        End If
                    Next

                    If temp_value3 = -1 Then
                        If temp_value2 < settings_display_sortorder.Length Then
                            settings_display_sortorder(temp_value2) = temp_value
                            temp_value2 += 1
                        End If
                    End If
                Next

                'populate listbox
                With frmMain.lbConfDisplayModes
                    .Enabled = True
                    ' The list is rebuilt in device order, and the row whose mode code equals the
                    ' stored mode index is selected, so the selection follows the mode rather than
                    ' the row position.
                    .Items.Clear()

                    For temp_value = 0 To settings_display_sortorder.Length - 1
                        .Items.Add(settings_display_title(settings_display_sortorder(temp_value)))

                        If settings_display_sortorder(temp_value) = lb_conf_display_modes_selected_index Then
                            .SelectedIndex = temp_value
                        End If
                    Next
                End With

            ' The three text-box settings only choose their control here, and PopulateTextControl
            ' fills it after the Select.
            Case VDS_FILE_LCD_BTN_TIMEOUT '5-300 default 30s
                textcontrol = frmMain.txtConfDisplayTimeout
                enabled_components_delegate = {frmMain.Label141, frmMain.Label169}

            Case VDS_FILE_LCD_EXT_BTN_HOLD_ACTION_TIME '0-99 default 0s
                textcontrol = frmMain.txtConfDisplayExtentedHold
                enabled_components_delegate = {frmMain.Label142, frmMain.Label170}

            Case VDS_FILE_LCD_EXT_BTN_TIMEOUT '2-63 default 4, setting 0 disables
                'bits 0-5: Button negative offset (2-63)
                'bits 6-7: Button boost active time divisor
                ' 00 = 4.0s
                ' 01 = 6.7s
                ' 10 = 13.3s
                ' 11 = 26.6s
                temp_value2 = 0
                temp_value3 = 0

                If ReturnCode = 1 Then
                    'read time and index
                    Try
                        temp_value = temp_string
                        ' Splits the packed byte: 70 gives (70 And 192) >> 6 = 1 for the combo
                        ' index and 70 And 63 = 6 for the slider. A parse failure leaves both at
                        ' 0.
                        temp_value2 = (temp_value And 192) >> 6
                        temp_value3 = temp_value And 63
                    Catch ex As Exception

                    End Try
                End If

                'set value on slider bar
                With frmMain.sbConfDisplayExtentedTimeout
                    ' The Tags record the loaded values so the save method can compare against
                    ' them.
                    .Tag = temp_value3
                    .Value = temp_value3
                    .Enabled = True
                End With

                'set index on the combo box
                With frmMain.cbConfDisplayExtentedTimeout
                    .Tag = temp_value2
                    .SelectedIndex = temp_value2
                    .Enabled = True
                End With

                'set control pawn
                enabled_components_delegate = {frmMain.lblConfDisplayExtentedTimeout}
        End Select

        ' After a failed read, temp_string is empty here and is passed on as the value.
        If Not textcontrol Is Nothing Then
            PopulateTextControl(textcontrol, temp_string, temp_string, True)
        End If

        ' Runs for every ContextID; the array stays empty for the list-order branch.
        For Each ctl In enabled_components_delegate
            ctl.Enabled = True
        Next

    End Sub

    ''' <summary>
    ''' Sets SuppressFileCommit before any write and commits once at the end with
    ''' DeviceFileCommitCacheIfRequested. A failed write shows its own message but does not stop the
    ''' remaining fields.
    ''' </summary>
    Public Sub SaveConfigDisplayPage()
        'save values from controls on conf info page to the device
        Dim temp_string As String
        Dim temp_value As Integer
        Dim temp_value2 As Integer
        Dim temp_value3 As Integer
        Dim temp_boolean As Boolean = False
        Dim display_code_string As String

        If Not IsRunningOk() Then Exit Sub

        'start cache....
        VDSDevice.SuppressFileCommit = True

        If frmMain.lbConfDisplayModes.Enabled Then
            'build display update thing..
            display_code_string = ""
            ' Joins the current order without a trailing comma: 2,0,1,3 becomes "2,0,1,3".
            temp_value = settings_display_sortorder.Length

            For temp_value2 = 0 To temp_value - 1
                display_code_string &= settings_display_sortorder(temp_value2)

                If temp_value2 < temp_value - 1 Then display_code_string &= ","
            Next

            'set default display code..
            With frmMain.lbConfDisplayModes
                If .Tag Is Nothing Then .Tag = 0
                ' The value written is the mode code at the selected row, not the row index. Row 0
                ' of order 2,0,1,3 writes "2", which matches how the load reselects by code.
                temp_string = settings_display_sortorder(.SelectedIndex).ToString

                MsgBox("Default display code is: " & temp_string, MsgBoxStyle.OkOnly)
                If Not IsRunningOk() Then Exit Sub
                temp_value = VDSDevice.DeviceFileWrite(temp_string, VDS_FILE_LCD_MODE, False, 0)

                If temp_value < 1 Then
                    MsgBox("Could not update display mode!", MsgBoxStyle.Critical)
                Else
                    .Tag = .SelectedIndex
                    temp_boolean = True
                End If
            End With

            'set the list order
            temp_string = display_code_string
            If Not IsRunningOk() Then Exit Sub
            ' The order is written whenever the list is enabled, changed or not. Its success does
            ' not set temp_boolean.
            temp_value = VDSDevice.DeviceFileWrite(temp_string, VDS_FILE_LCD_LIST_ORDER, False, 0)

            If temp_value < 1 Then
                MsgBox("Could not update display mode order!", MsgBoxStyle.Critical)
            End If
        End If

        'set timeout setting
        With frmMain.txtConfDisplayTimeout
            If .Tag Is Nothing Then .Tag = ""
            ' Only changed text is written, with no range check, and empty text is sent as "0".
            If Not .Text = .Tag.ToString Then
                temp_string = .Text
                If temp_string = "" Then temp_string = "0"

                If Not IsRunningOk() Then Exit Sub
                temp_value = VDSDevice.DeviceFileWrite(temp_string, VDS_FILE_LCD_BTN_TIMEOUT, False, 0)

                If temp_value < 1 Then
                    MsgBox("Could not update button timeout!", MsgBoxStyle.Critical)
                Else
                    .Tag = .Text
                    temp_boolean = True
                End If
            End If
        End With

        'set extended hold
        With frmMain.txtConfDisplayExtentedHold
            If .Tag Is Nothing Then .Tag = ""
            ' Same change test and empty-text rule as the button timeout.
            If Not .Text = .Tag.ToString Then
                'enabled
                temp_string = .Text
                If temp_string = "" Then temp_string = "0"

                If Not IsRunningOk() Then Exit Sub
                temp_value = VDSDevice.DeviceFileWrite(temp_string, VDS_FILE_LCD_EXT_BTN_HOLD_ACTION_TIME, False, 0)

                If temp_value < 1 Then
                    MsgBox("Could not update extended button hold action time!", MsgBoxStyle.Critical)
                Else
                    .Tag = .Text
                    temp_boolean = True
                End If
            End If
        End With

        ' The packed value is written whenever both controls are enabled. The Tag comparison below
        ' only computes settings_changed.
        If ControlsEnabled(frmMain.sbConfDisplayExtentedTimeout, _
                           frmMain.cbConfDisplayExtentedTimeout) Then
            'set extended timeout
            temp_value2 = frmMain.cbConfDisplayExtentedTimeout.SelectedIndex 'boost active time divisor (bits 6-7)
            ' No combo selection (-1) is treated as index 0.
            If temp_value2 < 0 Then temp_value2 = 0

            temp_value3 = frmMain.sbConfDisplayExtentedTimeout.Value 'button negative offset (bits 0-5)
            If temp_value3 > 63 Then temp_value3 = 63
            If temp_value3 < 0 Then temp_value3 = 0

            temp_value = 0 'no changes
            With frmMain.sbConfDisplayExtentedTimeout
                If .Tag Is Nothing Then .Tag = -1
                If Not CInt(.Tag) = temp_value3 Then temp_value = 1
            End With
            With frmMain.cbConfDisplayExtentedTimeout
                If .Tag Is Nothing Then .Tag = -1
                If Not CInt(.Tag) = temp_value2 Then temp_value = 1
            End With
            Dim settings_changed As Boolean = temp_value > 0
            ' Shift binds tighter than Or, so offset 6 with index 1 gives 6 Or 64 = 70, the same
            ' layout the load unpacks.
            temp_value = temp_value3 Or temp_value2 << 6
            temp_string = temp_value.ToString

            If Not IsRunningOk() Then Exit Sub
            temp_value = VDSDevice.DeviceFileWrite(temp_string, VDS_FILE_LCD_EXT_BTN_TIMEOUT, False, 0)

            If temp_value < 1 Then
                MsgBox("Could not update extended button timeout!", MsgBoxStyle.Critical)
            Else
                ' Tags are updated only after a successful write, keeping them equal to the device
                ' values.
                frmMain.sbConfDisplayExtentedTimeout.Tag = temp_value3
                frmMain.cbConfDisplayExtentedTimeout.Tag = temp_value2
                temp_boolean = True
            End If
        End If

        'refresh display
        If Not IsRunningOk() Then Exit Sub
        ' Commit, then reload the display application. A failed commit clears temp_boolean and
        ' suppresses the success message.
        If VDSDevice.DeviceFileCommitCacheIfRequested(True) = 1 Then
            VDSDevice.ReloadApplication(CVDS3000.VDSApplications.DISPLAY, False)
        Else
            AppMsgBox("Error committing configuration settings for display. Please make sure the device is connected and then try again. ", MsgBoxStyle.Critical, "")
            temp_boolean = False
        End If

        ' Shown only if at least one of the mode, button timeout, extended hold or extended
        ' timeout writes succeeded and the commit returned 1.
        If temp_boolean Then MsgBox("Config data successfully saved to device", MsgBoxStyle.Information)
    End Sub

End Module
