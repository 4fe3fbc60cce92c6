''' <summary>
''' Runs a two-point sensor calibration on the connected device by enabling only the controls valid
''' for the current step. The user picks one of four sensors and presses Start. RunNewCalibration
''' ends any running calibration, refuses a sensor whose factor is fixed, and starts the device
''' calibration. Point 1 and then point 2 are sent through CalibratePoint, and each success unlocks
''' only the next input. IsCalibrating is shared by all handlers: it decides what Start/Stop does
''' and whether Cleanup must end the device calibration. Each button handler first passes itself to
''' frmMain.ScheduleClickEventIfDeviceBusy and returns at once when that call returns True.
''' </summary>
Public Class frmTwoPointCalib

    ''' <summary>
    ''' True from a successful CalibrationStart until point 2 succeeds, ResetForm runs, or
    ''' RunNewCalibration ends the previous run.
    ''' </summary>
    Private IsCalibrating As Boolean = False
    ''' <summary>
    ''' Lets RunNewCalibration do nothing until Load has set the initial control state.
    ''' </summary>
    Private IsFormLoaded As Boolean = False

    ''' <summary>
    ''' Close does not end this method, so the device calibration is still ended after the form
    ''' closes.
    ''' </summary>
    Private Sub Cleanup()
        ' This form has a new instance for each open. We don't need to keep them hidden in the background... 
        Me.Close()

        ' Stop an existing calibration and unset calibration flag
        If IsCalibrating Then VDSDevice.CalibrationEnd()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' When the device is busy, this handler is given to frmMain as a delegate and the click
        ' does nothing now. Every handler in this form passes the same three flags.
        If frmMain.ScheduleClickEventIfDeviceBusy(New frmMain.StructActionEventQueueData.DelegateClickHandler(AddressOf btnClose_Click), False, True, False) Then Return

        Cleanup()
    End Sub

    Private Sub frmTwoPointCalib_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Cleared while the controls are set up, so RunNewCalibration ignores calls during setup.
        IsFormLoaded = False

        ' Do not allow calibration if the device is not connected
        If Not IsRunningOk() Then
            ' This only warns and the form still opens. Later actions check IsRunningOk again
            ' before using the device.
            MsgBox("VDS3000 device is not connected!", vbExclamation)
        End If

        ' Initial state
        gbCalibration.Enabled = False
        rbSensorAux.Checked = False
        rbSensorCaseTemp.Checked = False
        rbSensorTemp.Checked = False
        ' All four radio buttons are set explicitly so that only pressure is selected at start.
        rbSensorPress.Checked = True

        IsCalibrating = False
        btnStartStop.Text = "Start"

        IsFormLoaded = True
    End Sub

    Public Sub RunNewCalibration()

        ' Returns silently if the form is not ready, the device is not running, or there is no
        ' device object. No controls are changed in that case.
        If Not IsFormLoaded Then Return
        If Not IsRunningOk() Then Return
        If VDSDevice Is Nothing Then Return

        ' Stop an existing calibration and unset calibration flag
        If IsCalibrating Then
            ' The previous run must be ended before a new CalibrationStart. The flag is cleared so
            ' a failed start does not leave it set.
            VDSDevice.CalibrationEnd()
            IsCalibrating = False
        End If

        ' Inhibit calibration of variables that are fixed
        Dim ret As Integer
        Dim objBoolPressFixed As Boolean, _
            objBoolTempFixed As Boolean, _
            objBoolAuxPressFixed As Boolean, _
            objBoolCaseTempFixed As Boolean
        Dim XX As String = ""

        ' The four fixed-factor flags come back through the ByRef arguments. On failure it returns
        ' before any control is disabled.
        If Not VDSDevice.GetFixedFactorStates(objBoolPressFixed, objBoolTempFixed, objBoolAuxPressFixed, objBoolCaseTempFixed, XX) Then
            AppMsgBox("Failed to obtain fixed factor states: " & XX, vbCritical, "")
            Return
        End If

        Dim errMsg As String = ""
        ' Every input is locked while the start is attempted. Only gbSensors is re-enabled
        ' unconditionally afterwards.
        IsCalibrating = False
        gbCalibration.Enabled = False
        gbSensors.Enabled = False
        txtCalP2.Enabled = False
        btnCalP2.Enabled = False
        btnCalRepeat.Enabled = False

        ' Check if selected calibration type is fixed
        If rbSensorPress.Checked And objBoolPressFixed Then
            errMsg = "Cannot calibrate pressure sensor " & _
                "when value is set to 'fixed'.  First set " & _
                "value to 'sampled' in configuration"
        ElseIf rbSensorTemp.Checked And objBoolTempFixed Then
            errMsg = "Cannot calibrate temperature sensor " & _
                    "when value is set to 'fixed'.  First set " & _
                    "value to 'sampled' in configuration"
        ElseIf rbSensorAux.Checked And objBoolAuxPressFixed Then
            errMsg = "Cannot calibrate auxilliary pressure sensor " & _
                    "when value is set to 'fixed'.  First set " & _
                    "value to 'sampled' in configuration"
        ElseIf rbSensorCaseTemp.Checked And objBoolCaseTempFixed Then
            errMsg = "Cannot calibrate case temperature sensor " & _
                    "when value is set to 'fixed'.  First set " & _
                    "value to 'sampled' in configuration"
        End If

        ' ret stays 0 when a check failed or no sensor is checked. The errMsg test below runs
        ' first, so such a case is not reported as a start failure.
        If errMsg = "" Then

            ' Start new calibration - Only if all checks passed
            If rbSensorPress.Checked Then
                ret = VDSDevice.CalibrationStart(CVDS3000.VDSCalibTypes.GAS_PRESSURE)
            ElseIf rbSensorTemp.Checked Then
                ret = VDSDevice.CalibrationStart(CVDS3000.VDSCalibTypes.GAS_TEMPERATURE)
            ElseIf rbSensorAux.Checked Then
                ret = VDSDevice.CalibrationStart(CVDS3000.VDSCalibTypes.AUX_PRESSURE)
            ElseIf rbSensorCaseTemp.Checked Then
                ret = VDSDevice.CalibrationStart(CVDS3000.VDSCalibTypes.CASE_TEMPERATURE)
            End If

        End If

        gbSensors.Enabled = True
        If Not errMsg = "" Then
            AppMsgBox(errMsg, vbExclamation, "")
        ElseIf ret < 1 Then
            AppMsgBox("Could not start two-point calibration!" & vbCrLf & vbCrLf & _
                    "Normally this would happen when the device is about to record a new sample reading. Please try again in a few seconds.", vbCritical, "")

            btnStartStop.Text = "Start" ' Restore button text
        Else
            ' On success only the point 1 input is enabled. Point 2 stays disabled until point 1
            ' succeeds.
            gbCalibration.Enabled = True
            btnStartStop.Text = "Stop" ' Update button text

            txtCalP1.Enabled = True
            btnCalP1.Enabled = True
            txtCalP1.Focus()

            IsCalibrating = True
        End If
        Return
    End Sub

    Private Sub rbSensorPress_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSensorPress.CheckedChanged
        If rbSensorPress.Checked Then
        End If
    End Sub

    Private Sub rbSensorTemp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSensorTemp.CheckedChanged
        If rbSensorTemp.Checked Then
        End If
    End Sub

    Private Sub rbSensorAux_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSensorAux.CheckedChanged
        If rbSensorAux.Checked Then
        End If
    End Sub

    Private Sub rbSensorCaseTemp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSensorCaseTemp.CheckedChanged
        If rbSensorCaseTemp.Checked Then
        End If
    End Sub

    Private Sub btnStartStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartStop.Click
        If frmMain.ScheduleClickEventIfDeviceBusy(New frmMain.StructActionEventQueueData.DelegateClickHandler(AddressOf btnStartStop_Click), False, True, False) Then Return

        ' When idle this starts a calibration; otherwise ResetForm stops it and ends the device
        ' calibration.
        If Not IsCalibrating Then
            RunNewCalibration()
        Else
            ResetForm()
        End If

        ' The text is taken from IsCalibrating after either branch, because RunNewCalibration may
        ' fail and leave the form idle.
        If IsCalibrating Then
            btnStartStop.Text = "Stop"
        Else
            btnStartStop.Text = "Start"
        End If
    End Sub

    Private Sub btnCalP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalP1.Click
        If frmMain.ScheduleClickEventIfDeviceBusy(New frmMain.StructActionEventQueueData.DelegateClickHandler(AddressOf btnCalP1_Click), False, True, False) Then Return

        Dim ret As Integer
        Dim XX As String = ""

        ' If the device is no longer running, the form returns to idle instead of calling the
        ' device.
        If Not IsRunningOk() Then ResetForm() : Return
        btnCalP1.Enabled = False
        ' For point 1, empty strings go in the description and power-mode arguments. Only XX is
        ' read back as the error text.
        ret = VDSDevice.CalibratePoint(txtCalP1.Text, "", "", XX)
        btnCalP1.Enabled = True

        If ret < 1 Then ' Error
            ' The prefix and the device message are joined with ". " before the form is reset,
            ' which also ends the device calibration.
            AppMsgBox(JoinTextArray({"An error occured while calibrating point 1", XX}, ". ", True, True), vbCritical, "")
            ResetForm()
        Else
            ' Point 1 is accepted: its inputs are locked and point 2 becomes the only active step.
            btnCalP1.Enabled = False
            btnCalP2.Enabled = True
            txtCalP1.Enabled = False
            txtCalP2.Enabled = True
            txtCalP2.Focus()
        End If
    End Sub

    Private Sub btnCalP2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalP2.Click
        If frmMain.ScheduleClickEventIfDeviceBusy(New frmMain.StructActionEventQueueData.DelegateClickHandler(AddressOf btnCalP2_Click), False, True, False) Then Return

        Dim ret As Integer
        Dim objStrPowerMode As String = ""
        Dim objStrDescr As String = ""
        Dim objStrMsg As String = ""

        If Not IsRunningOk() Then ResetForm() : Return
        btnCalP2.Enabled = False
        ' For point 2, objStrDescr and objStrPowerMode are filled and used in the success message.
        ret = VDSDevice.CalibratePoint(txtCalP2.Text, objStrDescr, objStrPowerMode, objStrMsg)
        btnCalP2.Enabled = True

        If ret < 1 Then ' Error
            AppMsgBox(JoinTextArray({"An error occured while calibrating point 2", objStrMsg}, ". ", True, True), vbCritical, "")
            ResetForm()
        Else
            ' With description D and power mode "low", the message reads "Successfully calibrated
            ' D on LOW power". When CanCalWithOnePowerModeOnly is True, the power part is left
            ' out.
            If ret > 0 Then AppMsgBox("Successfully calibrated " & objStrDescr & CStr(IIf(VDSDevice.CanCalWithOnePowerModeOnly, "", " on " & objStrPowerMode.ToUpper & " power")), vbInformation, "")

            btnCalP1.Enabled = False
            btnCalP2.Enabled = False
            txtCalP1.Enabled = False
            txtCalP2.Enabled = False
            btnCalRepeat.Enabled = True
            ' The run is complete here, so a later Stop or Close does not call CalibrationEnd.
            ' Repeat becomes available.
            IsCalibrating = False
            btnStartStop.Text = "Start" ' Restore button text
        End If
    End Sub

    Private Sub btnCalRepeat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalRepeat.Click
        If frmMain.ScheduleClickEventIfDeviceBusy(New frmMain.StructActionEventQueueData.DelegateClickHandler(AddressOf btnCalRepeat_Click), False, True, False) Then Return

        ' Starts a fresh calibration for whichever sensor is currently selected.
        RunNewCalibration()
    End Sub

    Public Sub ResetForm()
        ' The device calibration is ended only when the device is running, but the controls always
        ' return to idle. The text boxes stay usable only through gbCalibration, which is disabled
        ' here.
        If IsRunningOk() Then VDSDevice.CalibrationEnd()
        gbCalibration.Enabled = False
        IsCalibrating = False
        btnStartStop.Text = "Start"
        btnCalP1.Enabled = False
        btnCalP2.Enabled = False
        btnCalRepeat.Enabled = False
    End Sub
End Class
