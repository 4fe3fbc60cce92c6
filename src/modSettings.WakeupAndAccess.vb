' Reads and edits the device's wakeup intervals and saves per-user access settings to the gas
' meter. The wakeup page loads in two phases: a call with no ContextID queues reads of four wakeup
' files on the device's command scheduler, and each later call with a file ID and its response
' fills and enables that file's controls on frmMain. Saving access control builds a VDSUser from
' the user combo box, password boxes and permission checklist. It then sends that user to the
' device and reloads the SYSTEM application only when the device returns 1.
Imports VALRETEC.CVDS3000

Partial Module modSettings

#Region "Wakeups"
    ''' <summary>
    ''' Command scheduler group ID set before the wakeup reads are queued; the "#..." values are the
    ''' device file IDs that later come back as ContextID.
    ''' </summary>
    Public Const CSG_WAKEUP As String = "WAKEUP"
    Public Const VDS_FILE_WAKEUP_PROFILER As String = "#010"
    Public Const VDS_FILE_WAKEUP_ZIGBEE As String = "#131"
    Public Const VDS_FILE_WAKEUP_DISPLAY As String = "#161"
    Public Const VDS_FILE_WAKEUP_MODBUS_REGISTER_REFRESH As String = "#142"
    Public Const VDS_FILE_WAKEUP_MODBUS_REGISTER_CONNECTION_RETRY As String = "#143"
    ''' <summary>
    ''' Batch identifier passed with the queued wakeup file reads.
    ''' </summary>
    Public Const VDS_FILE_BATCH_WAKEUP As String = "bwak"

    ''' <summary>
    ''' Called once with no ContextID to start reading, then again per file with that file's ID as
    ''' ContextID and its contents in Response.
    ''' </summary>
    Public Sub LoadConfigWakeupSchedulerPage(Optional ByVal ContextID As String = "", Optional ByVal Response As String = "", Optional ByRef ReturnCode As Integer = 0, Optional ByRef Cancel As Boolean = False)
        If VDSDevice Is Nothing OrElse Not IsRunningOk() Then Exit Sub

        If ContextID.Length = 0 Then
            'initiate reading of wakeup intervals
            VDSDevice.CommandScheduler.GroupID = CSG_WAKEUP
            ScheduleDeviceFileReads(
                VDSDevice.CommandScheduler, New String() _
                {VDS_FILE_WAKEUP_PROFILER, VDS_FILE_WAKEUP_DISPLAY, VDS_FILE_WAKEUP_ZIGBEE, VDS_FILE_WAKEUP_MODBUS_REGISTER_REFRESH},
                "Reading wakeup schedule intervals...", "", VDS_FILE_BATCH_WAKEUP)

        Else
            Dim Buf As String
            ' A failed read leaves Buf empty, so the controls below are filled from default values
            ' rather than stale text.
            If ReturnCode = RETURN_CODE_FILE_SUCCESS Then Buf = Response Else Buf = ""

            'Allow editing of wakeup interval values
            Dim WakeupControls() As Control = {}
            Dim Ctrl As Control
            Dim IsWakeupGroup As Boolean = False
            Dim IsVoltageGroup As Boolean = False

            ' A ContextID matching no case leaves WakeupControls empty, so nothing below is filled
            ' or enabled.
            Select Case ContextID
                Case VDS_FILE_WAKEUP_PROFILER
                    WakeupControls = New Control() {frmMain.Label249, frmMain.Label250, frmMain.Label251, frmMain.nudWakExtPwrProfiler,
                                                   frmMain.cbWakExtPwrProfiler, frmMain.nudWakBatNormProfiler, frmMain.cbWakBatNormProfiler,
                                                   frmMain.nudWakBatLowProfiler, frmMain.cbWakBatLowProfiler}
                    IsWakeupGroup = True
                Case VDS_FILE_WAKEUP_DISPLAY
                    WakeupControls = New Control() {frmMain.Label254, frmMain.Label253, frmMain.Label252, frmMain.nudWakExtPwrDisplay,
                                                   frmMain.cbWakExtPwrDisplay, frmMain.nudWakBatNormDisplay, frmMain.cbWakBatNormDisplay,
                                                   frmMain.nudWakBatLowDisplay, frmMain.cbWakBatLowDisplay}
                    IsWakeupGroup = True
                Case VDS_FILE_WAKEUP_ZIGBEE
                    WakeupControls = New Control() {frmMain.Label257, frmMain.Label256, frmMain.Label255, frmMain.nudWakExtPwrZigBee,
                                                   frmMain.cbWakExtPwrZigBee, frmMain.nudWakBatNormZigBee, frmMain.cbWakBatNormZigBee,
                                                   frmMain.nudWakBatLowZigBee, frmMain.cbWakBatLowZigBee}
                    IsWakeupGroup = True
                Case VDS_FILE_WAKEUP_MODBUS_REGISTER_REFRESH
                    WakeupControls = New Control() {frmMain.Label258, frmMain.nudWakModBusReg, frmMain.cbWakModBusReg}
                    IsVoltageGroup = True
                Case VDS_FILE_WAKEUP_MODBUS_REGISTER_CONNECTION_RETRY
                    WakeupControls = New Control() {frmMain.Label259, frmMain.nudWakModBusCon, frmMain.cbWakModBusCon}
                    IsVoltageGroup = True
            End Select

            'populate wakeup schedule values
            If IsVoltageGroup Then
                ' The last two controls of a three-control group are the NumericUpDown and
                ' ComboBox; the whole response is passed as the value, with Nothing for the volts
                ' argument.
                PopulateWakeupScheduleControlPair(
                    Buf,
                    DirectCast(WakeupControls(WakeupControls.Length - 2), NumericUpDown),
                    DirectCast(WakeupControls(WakeupControls.Length - 1), ComboBox),
                    True, Nothing)
                IsVoltageGroup = False

            ElseIf IsWakeupGroup Then
                Dim Lines() As String = Split(Buf, vbCrLf)
                ' Nine controls give 9 - 6 = 3, so the pairs sit at indices 3/4, 5/6 and 7/8, one
                ' pair per power state after the three labels.
                Dim FirstAlternatingComboBox As Integer = WakeupControls.Length - 6
                For I As Integer = 0 To 2
                    Dim J As Integer = I * 2
                    Dim VoltsPerSample As String = "0"
                    Dim SampleInterval As String = "0"
                    ' Lines come in pairs (volts, interval); with four lines, I=2 gives J=4 and 5
                    ' < 4 fails, so that pair gets "0" and "0", as does every pair when Buf is
                    ' empty.
                    If (J + 1) < Lines.Length Then
                        VoltsPerSample = Lines(J)
                        SampleInterval = Lines(J + 1)
                    End If
                    PopulateWakeupScheduleControlPair(SampleInterval,
                                                      DirectCast(WakeupControls(FirstAlternatingComboBox + (I * 2)), NumericUpDown),
                                                      DirectCast(WakeupControls(FirstAlternatingComboBox + (I * 2) + 1), ComboBox),
                                                      True, VoltsPerSample)
                Next I
                IsWakeupGroup = False

            End If

            ' Controls are enabled only after their values are filled.
            For Each Ctrl In WakeupControls
                Ctrl.Enabled = True
            Next Ctrl

        End If
    End Sub

#End Region

#Region "Access control"

    ''' <summary>
    ''' Nothing is sent unless a non-zero user is selected, the passwords match for non-anonymous
    ''' users, and the device is running.
    ''' </summary>
    Public Sub SaveConfigAccessControlPage()
        Dim Resp As Integer
        Dim UserData As New VDSUser
        ' Runs before any check, so the combo box state follows IsGasMeterEnabled even when the
        ' save exits early.
        frmMain.cbConfAccUsers.Enabled = IsGasMeterEnabled

        'check if user type = 0:none,  1:Anonymous,  2:onsite servicing,  3:remote audit,  4:administrator
        Select Case frmMain.cbConfAccUsers.SelectedIndex
            Case 1 : UserData.UserType = VDSUserTypes.ANONYMOUS
            Case 2 : UserData.UserType = VDSUserTypes.USER1
            Case 3 : UserData.UserType = VDSUserTypes.USER2
            Case 4 : UserData.UserType = VDSUserTypes.ADMINISTRATOR
            ' Index 0 (none) or no selection (-1) exits without a message.
            Case Else : Exit Sub
        End Select

        'validate passwords if user is required to have a password
        If UserData.UserType <> VDSUserTypes.ANONYMOUS Then
            With frmMain
                ' Only equality is checked, so two empty boxes pass.
                If .txtConfAccPass1.Text <> .txtConfAccPass2.Text Then
                    MsgBox("Passwords do not match. Please enter the same new password in the two password fields.", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
            End With
        End If

        'get new security settings
        With frmMain.clbConfAccPermissions
            ' Checklist item order must match these nine indices; reordering the list items
            ' silently swaps permissions.
            UserData.CanRead = IIf(.GetItemCheckState(0) = CheckState.Checked, True, False)
            UserData.CanClearLog = IIf(.GetItemCheckState(1) = CheckState.Checked, True, False)
            UserData.CanClearAlarms = IIf(.GetItemCheckState(2) = CheckState.Checked, True, False)
            UserData.CanClearProfile = IIf(.GetItemCheckState(3) = CheckState.Checked, True, False)
            UserData.CanConfigAlarms = IIf(.GetItemCheckState(4) = CheckState.Checked, True, False)
            UserData.CanCalibrate = IIf(.GetItemCheckState(5) = CheckState.Checked, True, False)
            UserData.CanConfigDate = IIf(.GetItemCheckState(6) = CheckState.Checked, True, False)
            UserData.CanAccessFiles = IIf(.GetItemCheckState(7) = CheckState.Checked, True, False)
            UserData.CanReloadApps = IIf(.GetItemCheckState(8) = CheckState.Checked, True, False)
        End With
        UserData.Password = frmMain.txtConfAccPass1.Text

        'save security settings to the gas meter
        If Not IsRunningOk() Then Exit Sub
        ' The Tag holds the last password known to the device; True is passed only when the typed
        ' password differs from it.
        If UserData.Password <> frmMain.txtConfAccPass1.Tag.ToString Then _
            Resp = VDSDevice.SetUserPermissions(UserData, True) _
            Else Resp = VDSDevice.SetUserPermissions(UserData, False)

        ' Since index 0 exits earlier, success here depends on Resp being 1.
        If frmMain.cbConfAccUsers.SelectedIndex > 0 And Resp = 1 Then
            ' Storing the saved password makes the next save with an unchanged password pass
            ' False.
            frmMain.txtConfAccPass1.Tag = UserData.Password
            ' The SYSTEM application is reloaded only after a successful update.
            VDSDevice.ReloadApplication(VDSApplications.SYSTEM, False)
            MsgBox("Security settings have been updated successfully.", MsgBoxStyle.Information)
        Else
            MsgBox("Error updating security settings for the selected user!", MsgBoxStyle.Critical)
        End If
    End Sub

#End Region

End Module
