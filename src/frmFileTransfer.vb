' Lets the user pick a local file and a device-side filename, then sends the file's bytes over
' XModem on a background thread while a timer on the UI thread reports progress. StartUploading
' stores the destination name and bytes in fields. The worker XModemUpload passes them to
' VDSDevice.XModemTransfer, keeps its return code, and clears boolIsUploading when the call
' returns. tmrMain_Tick shows VDSDevice.ProgressXModem while that flag is set. Once the flag
' drops, the tick checks the file size on the device, reports the outcome and re-enables the
' controls. The source path and destination name are saved under PATHSRC and FILEDEST and reloaded
' when the form loads.
Imports System.IO

Public Class frmFileTransfer

    ''' <summary>
    ''' Holds the worker from StartUploading until the tick that handles the end of the transfer
    ''' clears it; while it is set, StartUploading will not begin another upload.
    ''' </summary>
    Private thUploader As Threading.Thread
    ''' <summary>
    ''' Destination name and file bytes handed to the worker; the tick reuses them afterwards to
    ''' compare against the size stored on the device.
    ''' </summary>
    Private strDestFilename As String = ""
    Private bytesBufferData() As Byte = {}
    Private boolIsFirmware As Boolean = False

    ''' <summary>
    ''' Set True before the worker starts and False by the worker once XModemTransfer returns; the
    ''' tick, FormClosing and btnCancel all read it.
    ''' </summary>
    Private boolIsUploading As Boolean = False
    ''' <summary>
    ''' The tick treats 1 as success, -3 as completed with a CRC error, and any other value as a
    ''' failed upload.
    ''' </summary>
    Private intReturnCodeXModemTransfer As Integer = 0
    ''' <summary>
    ''' Set when the user confirms closing during an upload; the tick closes the form after it has
    ''' handled the end of the transfer.
    ''' </summary>
    Private boolRequestFormClose As Boolean = False

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim result As DialogResult

        ofdMain.Multiselect = False
        result = ofdMain.ShowDialog()
        If result = DialogResult.OK Then txtPathSource.Text = ofdMain.FileName

        ' The path is saved whenever the box is non-empty, even if the dialog was cancelled.
        If txtPathSource.Text.Length > 0 Then SettingsTestsTextRecord.SetValue("PATHSRC", txtPathSource.Text, "")
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Dim strFilenameSource As String
        Dim strFilenameDest As String
        Dim Answer As MsgBoxResult

        strFilenameSource = Me.txtPathSource.Text
        strFilenameDest = Me.txtDestFilename.Text

        ' Checks run in order: device connection, then that the source file exists, then a
        ' non-empty destination; the last two failures also focus the offending box.
        If IsRunningOk() Then
            If File.Exists(strFilenameSource) Then
                If strFilenameDest.Length > 0 Then
                    Answer = MsgBox("Upload to file: " & strFilenameDest & "?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question)
                    If Answer = MsgBoxResult.Ok Then
                        ' The whole file is read into memory, and its length becomes the progress
                        ' bar's starting maximum.
                        StartUploading(strFilenameDest, File.ReadAllBytes(strFilenameSource))
                    End If
                Else
                    MsgBox("Please specify the destination filename for the device", MsgBoxStyle.Exclamation)
                    txtDestFilename.Focus()
                End If
            Else
                MsgBox("Please select a valid source file", MsgBoxStyle.Exclamation)
                txtPathSource.Focus()

            End If
        Else
            MsgBox("You must be connected to a device to upload a file", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub StartUploading(ByVal DestFilename As String, ByVal Data() As Byte, Optional ByVal IsFirmwareFile As Boolean = False)

        ' If a thread reference is still held, the call does nothing.
        If thUploader Is Nothing Then

            btnUpload.Enabled = False
            btnCancel.Enabled = True
            lbProgress.Enabled = True
            lbProgress.Text = "Starting XModem transfer..."
            pbProgress.Maximum = Data.Length
            pbProgress.Value = 0
            pbProgress.Enabled = True

            strDestFilename = DestFilename
            bytesBufferData = Data
            boolIsFirmware = IsFirmwareFile

            Try
                ' If creation throws, thUploader stays Nothing and the start step below is
                ' skipped.
                thUploader = CreateThread(AddressOf XModemUpload)
            Catch ex As Exception
                MsgBox("Error creating thread.", MsgBoxStyle.Critical)
            End Try

            If Not thUploader Is Nothing Then
                Try
                    ' The flag is set before Start so a tick that runs before the worker begins
                    ' already sees an upload in progress.
                    boolIsUploading = True
                    thUploader.Start()
                Catch ex As Exception
                    boolIsUploading = False
                    ' Clearing the reference lets a later StartUploading call try again.
                    thUploader = Nothing
                    MsgBox("Could not start an updating thread.", MsgBoxStyle.Critical)
                End Try
            End If
        End If

    End Sub

    Private Sub XModemUpload()
        boolIsUploading = True
        ' Blocks the worker until the transfer ends; the return code is stored before the flag is
        ' cleared, so the tick that sees False reads the final code.
        intReturnCodeXModemTransfer = VDSDevice.XModemTransfer(strDestFilename, bytesBufferData)
        boolIsUploading = False
    End Sub
    Private Sub tmrMain_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMain.Tick
        ' Remembers the previous tick's state; the end of a transfer is handled once, on the
        ' first tick where uploading is False while the thread reference is still set.
        Static boolWasUploading As Boolean = False
        Dim FileLength As Integer

        Dim strResultsMessage As String = "Successfully uploaded file."

        ' The timer is stopped while the handler runs, so a tick cannot re-enter while a modal
        ' MsgBox is open; it is re-enabled at the end.
        tmrMain.Enabled = False


        If boolIsUploading Then 'Uploading the file

            If Not VDSDevice Is Nothing Then
                ' Maximum is raised first so that setting Value can never exceed it, which the
                ' ProgressBar would reject with an exception.
                If pbProgress.Maximum < VDSDevice.ProgressXModem Then pbProgress.Maximum = VDSDevice.ProgressXModem
                pbProgress.Value = VDSDevice.ProgressXModem
                lbProgress.Text = "Uploading (" & VDSDevice.ProgressXModem & " of " & pbProgress.Maximum.ToString & " bytes)..."
            End If
        Else

            If boolWasUploading OrElse Not thUploader Is Nothing Then

                thUploader = Nothing

                ' Example: code -3 with the device reporting at least the buffer length shows the
                ' CRC warning and still commits the cache.
                If intReturnCodeXModemTransfer = 1 Or intReturnCodeXModemTransfer = -3 Then

                    If intReturnCodeXModemTransfer = -3 Then strResultsMessage = "Uploaded file with CRC error."
                    If IsRunningOk() Then
                        ' If the size cannot be read, no message box is shown and the label keeps
                        ' the text set above.
                        If VDSDevice.DeviceGetFileSize(strDestFilename, FileLength) = 1 Then
                            ' Example: 1000 bytes sent and the device reports 900, so the warning
                            ' reads 900/1000 and the cache is not committed.
                            If FileLength < bytesBufferData.Length Then
                                MsgBox("WARNING: Failed to upload whole file (" & FileLength & "/" & bytesBufferData.Length & " bytes)", MsgBoxStyle.Exclamation)
                                strResultsMessage = "Failed to upload whole file."
                            Else
                                If intReturnCodeXModemTransfer = -3 Then
                                    MsgBox("File uploaded, but with CRC error", MsgBoxStyle.Exclamation)
                                    strResultsMessage = "Uploaded file with CRC error."
                                Else
                                    MsgBox("File successfully uploaded!", MsgBoxStyle.Information)
                                    strResultsMessage = "Successfully uploaded file."
                                End If
                                ' The commit happens only when the device file holds at least as
                                ' many bytes as were sent.
                                VDSDevice.DeviceFileCommitCache(True, False)
                                pbProgress.Value = pbProgress.Maximum

                            End If
                        End If

                    End If
                Else

                    strResultsMessage = "Failed to upload entire file."

                End If
                lbProgress.Text = strResultsMessage
                pbProgress.Enabled = False

                btnUpload.Enabled = True
                btnCancel.Enabled = False

                ' A close requested during the upload is carried out here, after the results have
                ' been reported.
                If boolRequestFormClose Then
                    Me.Close()
                End If

            End If

        End If

        boolWasUploading = boolIsUploading

        tmrMain.Enabled = True
    End Sub

    Private Sub frmFileTransfer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If boolIsUploading Then

            If MsgBox("Closing this form will cancel the upload. Are you sure you want to cancel the upload?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Me.btnCancel.PerformClick()
                boolRequestFormClose = True
            End If
            ' The close is always refused while uploading; on Yes, it is deferred to the tick.
            e.Cancel = True

        End If

    End Sub

    Private Sub frmFileTransfer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        pbProgress.Value = 0
        lbProgress.Text = "Upload progress"
        lbProgress.Enabled = False

        txtPathSource.Text = SettingsTestsTextRecord.Value("PATHSRC", "")
        txtDestFilename.Text = SettingsTestsTextRecord.Value("FILEDEST", "")

        If IsRunningOk() Then
            ' Resets the shared counter so the first ticks of a new upload do not show a previous
            ' transfer's count.
            VDSDevice.ProgressXModem = 0
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If boolIsUploading Then
            ' Only raises a request flag on the device object; the button stays disabled until the
            ' tick handles the worker's return.
            VDSDevice.CancelXModemTransfer = True
            btnCancel.Enabled = False
        End If

    End Sub

    Private Sub txtDestFilename_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDestFilename.LostFocus
        ' Saved when the box loses focus, and only if it is non-empty, so a cleared box keeps the
        ' last saved name.
        If txtDestFilename.Text.Length > 0 Then SettingsTestsTextRecord.SetValue("FILEDEST", txtDestFilename.Text, "")
    End Sub

    Private Sub txtPathSource_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtPathSource.TextChanged
        Dim strFilenameSource As String = txtPathSource.Text
        Dim fInfo As FileInfo

        ' Updates the label on every edit, showing the size in bytes for an existing file and
        ' distinguishing a missing file from an empty box.
        If File.Exists(strFilenameSource) Then
            fInfo = New FileInfo(strFilenameSource)
            lbPathSource.Text = "Source file (Size: " & fInfo.Length & ")."
        Else
            If strFilenameSource.Length > 0 Then
                lbPathSource.Text = "Source file (not found):"
            Else
                lbPathSource.Text = "Source file:"
            End If
        End If
    End Sub

    Private Sub pbProgress_Click(sender As System.Object, e As System.EventArgs) Handles pbProgress.Click

    End Sub
End Class
