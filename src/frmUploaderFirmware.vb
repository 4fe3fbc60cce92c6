' Uploads new firmware to a connected device over XModem on a background thread, then tells the
' device to run its bootloader on the uploaded file. StartUpdating resets state through Cleanup
' and launches FirmwareUpdaterProc. The worker thread posts its outcome through shared flags and a
' locked message string and color. tmrRefresh_Tick reads these on the UI thread and updates the
' labels, progress bar and buttons. btnUpdate acts as Update, Cancel or Finish, depending on those
' flags.
Imports System.Threading
Public Class frmUploaderFirmware

    ''' <summary>
    ''' The same name is passed to XModemTransfer and RunBootloader, so the bootloader is pointed at
    ''' the file that was just uploaded.
    ''' </summary>
    Const STR_FIRMWARE_FILE = "newfirmware"

    Dim thUpdater As Thread
    ''' <summary>
    ''' Set only after the thread starts successfully, and cleared by the thread near its end; the
    ''' timer uses it to pick the Cancel label and the percentage display.
    ''' </summary>
    Dim IsUpdaterRunning As Boolean = False
    Dim UpdateMessageString As String
    Dim UpdateMessageColor As Color = Color.Yellow
    Dim StatusMessageString As String
    ''' <summary>
    ''' Set by the worker when the bootloader succeeds; the timer consumes it once and sets Finished
    ''' instead.
    ''' </summary>
    Dim IsUpdateFinish As Boolean
    ''' <summary>
    ''' Stays True after a successful install, so btnUpdate only closes the form and frmMain's
    ''' update button stays hidden.
    ''' </summary>
    Dim Finished As Boolean
    Dim UpdateFailed As Boolean
    Dim UpdateCancelled As Boolean
    Dim UpdateResponseMessage As String
    ''' <summary>
    ''' Guards UpdateMessageString and UpdateMessageColor so the timer reads the text and its color
    ''' as a pair.
    ''' </summary>
    Private ReadOnly UpdateMessageLock As New Object
    Private Sub StartUpdating()

        ' Aborts any earlier worker and resets every result flag, so a previous attempt's outcome
        ' is not shown again.
        Cleanup()

        Try
            thUpdater = CreateThread(AddressOf FirmwareUpdaterProc)
        Catch ex As System.Exception
            DisplayError("Error creating thread.")
            GoTo EndSub
        End Try

        Try
            thUpdater.Start()
        Catch ex As System.Exception
            DisplayError("Could not start an updating thread.")
            GoTo EndSub
        End Try

        ' Skipped by both GoTo paths, so IsUpdaterRunning stays False when the thread could not be
        ' created or started.
        StatusMessageString = "Uploading firmware...."
        IsUpdaterRunning = True

EndSub:
        ' Runs on success and on error; the timer later relabels btnUpdate as Cancel and disables
        ' btnUpdateCancel once it sees IsUpdaterRunning.
        btnUpdate.Enabled = True
        btnUpdateCancel.Enabled = True

    End Sub

    Private Sub Cleanup()
        If thUpdater IsNot Nothing Then
            Try
                ' If Abort throws, the exception is swallowed and the reference is not cleared.
                thUpdater.Abort()
                thUpdater = Nothing
            Catch ex As System.Exception
            End Try
        End If

        IsUpdaterRunning = False
        IsUpdateFinish = False
        UpdateResponseMessage = ""

        Finished = False
        UpdateFailed = False
        UpdateCancelled = False

    End Sub
    Private Sub frmUploader_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' With no firmware loaded the form closes itself, and Return keeps the later uses of
        ' NewFirmwareData.Length from running.
        If NewFirmwareData Is Nothing Then
            Try
                Me.Close()
            Catch ex As System.Exception
            End Try
            Return
        End If

        If Not IsRunningOk() Then Return

        ' Resets the transfer counter so the timer does not show a count left over from an earlier
        ' transfer.
        VDSDevice.ProgressXModem = 0
        ' Val parses the leading numeric part; btnUpdate_Click compares this value against the 2
        ' to 2.227 range.
        CurrentFirmware_Version = Val(VDSDevice.Device.FirmwareVersion)
        lblNewVersion.Text = "v" & Format(NewFirmware_Version, "0.000")
        lblOldVersion.Text = "v" & Format(CurrentFirmware_Version, "0.000")
        lblSerialNo.Text = VDSDevice.Device.SerialNo
        lblStatus.Text = ""

        ' The range is the image length, and the timer clamps ProgressXModem to it; for example, a
        ' 65536-long image gives Maximum 65536.
        pbProgress.Maximum = NewFirmwareData.Length
        pbProgress.Minimum = 0
        pbProgress.Value = 0

        StatusMessageString = ""

        Me.Visible = True

    End Sub

    Private Sub frmUploader_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' The main form's update button stays visible unless the install succeeded, whether the
        ' timer has consumed IsUpdateFinish yet or not.
        frmMain.btnUpdateFirmware.Visible = Not (IsUpdateFinish Or Finished)


        '' Abort the uploading of a file.
        Cleanup()

    End Sub

    Private Sub FirmwareUpdaterProc()

        Dim rslt As Integer
        StatusMessageString = "Uploading firmware..."

        SetUpdateMessage(StatusMessageString, Color.Yellow)

        '' Upload the new firmware.
        If Not IsRunningOk() Then GoTo EndProc

        If Not NewFirmwareData Is Nothing Then

            ' Result codes: -30 means cancelled, any other value below 1 is a failure (with -3
            ' adding a CRC message), and 1 or more moves on to installing.
            rslt = VDSDevice.XModemTransfer(STR_FIRMWARE_FILE, NewFirmwareData)


            ' For example, -3 fails the -30 test, passes rslt < 1, sets the CRC message and sets
            ' UpdateFailed; 0 sets UpdateFailed with an empty message.
            If rslt = -30 Then

                '' Update was cancelled.
                UpdateCancelled = True


            ElseIf rslt < 1 Then

                '' There was an error during the transfer, either FS error or CRC error.
                If rslt = -3 Then UpdateResponseMessage = "Firmware file uploaded with CRC errors."

                UpdateFailed = True


            Else   '' Update was successful
                StatusMessageString = "Installing firmware..."
                SetUpdateMessage(StatusMessageString, Color.Yellow)

                rslt = VDSDevice.RunBootloader(STR_FIRMWARE_FILE)

                ' Any bootloader result below 1 is a failure; otherwise IsUpdateFinish tells the
                ' timer to show success.
                If rslt < 1 Then

                    UpdateFailed = True

                Else

                    IsUpdateFinish = True
                End If
            End If
        End If
EndProc:
        ' Also reached when IsRunningOk fails; no result flag is set then, so the timer only
        ' reverts the button to Update.
        StatusMessageString = "Please Wait."

        If UpdateFailed Then

            '' Break the VDS connection.
            CloseAllResources()
        End If

        ' Keeps IsUpdaterRunning True for one more second, so the timer keeps showing Cancel and
        ' the percentage until then.
        Thread.Sleep(1000)

        '' Make sure that the calling timer knows this function is finished.
        IsUpdaterRunning = False
        StatusMessageString = ""

        '' Kill this thread
        Try
            ' The thread aborts itself, and the resulting exception is swallowed.
            Thread.CurrentThread.Abort()
        Catch ex As System.Exception
        End Try

    End Sub

    Private Sub DisplayError(ByVal msg As String)

        MsgBox(msg, MsgBoxStyle.Critical)

    End Sub

    Private Sub btnUpdate_Click(sender As System.Object, e As EventArgs) Handles btnUpdate.Click

        Dim ErrorMessage As String = ""

        If Finished Then
            Me.Close()
            Exit Sub
        End If

        ' Starts an update only when idle; otherwise the same button acts as Cancel.
        If Not IsUpdaterRunning And Not IsUpdateFinish And Not Finished Then

            If AppMsgBox("WARNING: While the firmware is being updated, the device will become unresponsive and may miss pulses generated by ongoing gas flow." & vbCrLf & vbCrLf &
                         "Would you like to take a snapshot of the device readings now?" & vbCrLf & vbCrLf &
                         "These may be used later in the 'Arrival readings' section of the calibration report.",
                         MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then

                ' A failed snapshot stops the update, while declining the snapshot lets it
                ' proceed.
                If SaveSnapshot(ErrorMessage) Then
                    AppMsgBox("Successfully saved device readings", MsgBoxStyle.Information, "")

                Else
                    AppMsgBox("Failed to save device readings: " & ErrorMessage, MsgBoxStyle.Critical, "")
                    Exit Sub

                End If

            End If

            '' Start the updating here.

            btnUpdate.Enabled = False
            btnUpdateCancel.Enabled = False

            Dim Ok As Boolean = True

            ' For example, version 2.1 prompts, while 2.0 or 2.227 do not; Cancel re-enables the
            ' buttons and returns, and OK falls through to StartUpdating.
            If CurrentFirmware_Version > 2 And CurrentFirmware_Version < 2.227 Then
                If (MsgBox("WARNING: This firmware update will require ALL transducers to be recalibrated",
                         MsgBoxStyle.OkCancel + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Firmware update") <> MsgBoxResult.Cancel) Then
                Else
                    btnUpdate.Enabled = True
                    btnUpdateCancel.Enabled = True
                    Exit Sub

                End If

            End If

            StartUpdating()

        Else

            '' Stop the updating from continuing.
            If Not VDSDevice Is Nothing Then
                ' Only sets the device's cancel flag; the worker treats an XModemTransfer result
                ' of -30 as a cancellation.
                VDSDevice.CancelXModemTransfer = True

                btnUpdate.Enabled = False
                btnUpdateCancel.Enabled = False

            End If

        End If

    End Sub

    Private Sub tmrRefresh_Tick(ByVal sender As System.Object, ByVal e As EventArgs) Handles tmrRefresh.Tick

        Dim StringTheStatus As String
        Dim Progress As Integer
        ' Falls back to the full length when there is no device.
        Progress = NewFirmwareData.Length

        StringTheStatus = gStatusMsg

        ' The timer is stopped while the handler runs and restarted at the end, except after a
        ' success.
        tmrRefresh.Enabled = False

        If Not VDSDevice Is Nothing Then
            Progress = VDSDevice.ProgressXModem
        End If

        ' The clamp keeps the value within pbProgress.Maximum.
        If Progress > NewFirmwareData.Length Then Progress = NewFirmwareData.Length

        '' Display the messages from the update thread.
        SyncLock UpdateMessageLock
        If UpdateMessageString <> "" Then
            lbUpdateMessage.BackColor = UpdateMessageColor
            lbUpdateMessage.Text = UpdateMessageString

            ' Cleared so that each posted message is applied only once.
            UpdateMessageString = ""
        End If
        End SyncLock

        If IsUpdaterRunning Then

            ' The relabel happens only on a change, so the buttons are re-enabled once per
            ' transition rather than on every tick.
            If btnUpdate.Text <> "Cancel" Then
                btnUpdate.Text = "Cancel"

                btnUpdate.Enabled = True
                btnUpdateCancel.Enabled = False
            End If

        Else
            If Not Finished Then
                If StatusMessageString <> "" Then
                    StatusMessageString = ""
                End If

                If btnUpdate.Text <> "Update" Then
                    btnUpdate.Text = "Update"

                    btnUpdate.Enabled = True
                    btnUpdateCancel.Enabled = True
                    pbProgress.Value = 0
                End If

            End If
        End If

        If IsUpdaterRunning Then
            ' The "0.0%" format multiplies by 100; for example, 32768 of 65536 shows "50.0%".
            lblPercent.Text = Format(CDbl(Progress / NewFirmwareData.Length), "0.0%")

        ElseIf Finished Then

            lblPercent.Text = "100.0%"
        Else

            lblPercent.Text = ""
        End If


        lblStatus.Text = StatusMessageString
        '' Set the progress bar.
        Try
            ' Setting Value outside Minimum to Maximum throws, so any error here is ignored.
            pbProgress.Value = Progress

        Catch

        End Try

        '' If the updating thread sends us a message to say that the update was successful,
        '' we display this here to the user.
        If IsUpdateFinish Then
            ' Consumed so that this branch runs once, while Finished keeps the success state.
            IsUpdateFinish = False

            lbUpdateMessage.BackColor = Color.LightGreen
            lbUpdateMessage.Text = ("New firmware has been successfully installed!" &
                            vbCrLf & vbCrLf & "Please reconnect after the device has finished rebooting.")

            OutputConsoleMessage("Upgraded device firmware to " & lblNewVersion.Text & " (from " & lblOldVersion.Text & ")", False, False)
            Finished = True
            If Not VDSDevice Is Nothing Then
                ' The connection is dropped because the device reboots into the new firmware.
                VDSDevice.BreakConnection(True)
            End If

            btnUpdate.Text = "Finish"
            btnUpdate.Enabled = True
            btnUpdateCancel.Enabled = False

            btnUpdate.Refresh()

            tmrRefresh.Enabled = False


        Else

            ' Both flags are reset after the message is shown, so it is not redrawn on every tick.
            If UpdateCancelled Or UpdateFailed Then

                If Not VDSDevice Is Nothing Then VDSDevice.ProgressXModem = 0

                pbProgress.Value = 0

                If UpdateCancelled Then

                    lbUpdateMessage.BackColor = Color.Yellow
                    lbUpdateMessage.Text = "Firmware update cancelled"
                ElseIf UpdateFailed Then

                    lbUpdateMessage.BackColor = Color.Red
                    ' The worker's response text, such as the CRC message, is included only when
                    ' it is non-empty.
                    lbUpdateMessage.Text = ("An error occured while updating the new firmware:" &
                               vbCrLf & CStr(IIf(UpdateResponseMessage <> Nothing AndAlso UpdateResponseMessage.Length > 0, UpdateResponseMessage & vbCrLf, "")) & vbCrLf &
                               "Please check the connection and try again.")
                End If

                UpdateFailed = False
                UpdateCancelled = False

            End If

            DisplayStatus(StringTheStatus)
            tmrRefresh.Enabled = True

        End If

    End Sub

    Private Sub btnUpdateCancel_Click(sender As System.Object, e As EventArgs) Handles btnUpdateCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Called from the worker thread; it only stores the values, and the timer applies them to the
    ''' controls on the UI thread.
    ''' </summary>
    Private Sub SetUpdateMessage(ByVal Message As String, ByVal Color As Color)

        SyncLock UpdateMessageLock
            UpdateMessageString = Message
            UpdateMessageColor = Color
        End SyncLock

    End Sub

    Public Sub TestMessage()

    End Sub

End Class
