' Backs up device settings to a text file and restores them from one, with the direction read from
' export_config_mode when the form is shown. The Shown handler runs ImportConfigurations, which
' reads selected device files into a single tagged file, or ExportConfigurations, which parses
' such a file and writes each entry back to the device. Both loops pump messages so that btnCancel
' can set CancelFlag. is_import_export_busy blocks closing until the work ends, and then the form
' closes itself.
Imports System.IO

Public Class frmImportExportConfg
    ''' <summary>
    ''' Markers that stand in for CR and LF inside file contents, so that each device file's content
    ''' fits on one line of the backup and can be turned back into CR and LF on restore.
    ''' </summary>
    Private Const CR_REPLACEMENT = "[<^<$>>]"
    Private Const LF_REPLACEMENT = "[<*<@>>]"
    ''' <summary>
    ''' Written as the first line of a backup; restore rejects any file whose first line differs.
    ''' </summary>
    Private Const VDS300_BACKUP_FILE_TAG = "VDS3000 BACKUP FILE"
    Private Const VDS300_BACKUP_FILE_VERSION = "1.0"

    Private IsExporting As Boolean
    Private CancelFlag As Boolean
    ''' <summary>
    ''' True for the whole run of the Shown handler, and FormClosing refuses to close while it is
    ''' set.
    ''' </summary>
    Private is_import_export_busy As Boolean
    ''' <summary>
    ''' Set only by the save dialog's FileOk event. It tells a confirmed save apart from a cancel,
    ''' because the pre-filled FileName would otherwise look like a choice.
    ''' </summary>
    Dim boolOkButtonPressed As Boolean = False

    Private Sub frmImportExportConfg_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If is_import_export_busy = True Then
            e.Cancel = True
        End If
    End Sub

    Private Sub frmImportExportConfg_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown

        is_import_export_busy = True

        ' True means reading a file and writing it to the device; false means reading the device
        ' and writing a file.
        IsExporting = export_config_mode
        CancelFlag = False

        btnCancel.Enabled = True

        If IsExporting Then
            Me.Text = "Restore - Upload device settings"
            lblStatus.Text = "Uploading settings to device..."
            ExportConfigurations()
        Else
            Me.Text = "Backup - Download device settings"
            lblStatus.Text = "Downloading settings from device..."
            ImportConfigurations()
        End If

        ' Cleared before Me.Close, otherwise FormClosing would cancel the close.
        is_import_export_busy = False

        Me.Close()
    End Sub

    Private Sub ImportConfigurations()

        Dim file_list() As String
        Dim file_name As String
        Dim msg As String = ""
        Dim backupPath As String = ""

        If Not IsRunningOk() Then Exit Sub
        If Not VDSDevice.Device.User.IsUserAdmin Then
            MsgBox("This feature is only available for device administrators.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        boolOkButtonPressed = False

        SaveFileDialog1.InitialDirectory = Path.GetDirectoryName(PathSettings)
        ' Proposes a name made from the serial number and the current time in yyyyMMdd_HHmm form.
        SaveFileDialog1.FileName = "System_" & VDSDevice.SerialNumber & "_" & Format(Now, "yyyyMMdd_HHmm")
        SaveFileDialog1.ShowDialog()
        If boolOkButtonPressed And SaveFileDialog1.FileName <> "" Then
            backupPath = SaveFileDialog1.FileName
        Else
            Exit Sub
        End If

        lblStatus.Text = "Preparing list..."
        file_list = VDSDevice.DeviceFileList()

        If file_list Is Nothing Then
            MsgBox("Could not obtain configuration list from the connected device!", MsgBoxStyle.Critical, "Export Failed")
            Exit Sub
        End If

        ' Sorted so that entries appear in name order in the backup.
        Array.Sort(file_list)


        lblStatus.Text = "Importing settings..."
        ' Sized for every listed name; only the first inext_filtered slots get filled, packed in
        ' reading order.
        Dim file_content(file_list.Length - 1) As String
        Dim file_name_filtered(file_list.Length - 1) As String
        pbMain.Maximum = file_list.Length
        pbMain.Minimum = 0
        pbMain.Value = 0
        Dim failed_list As String = ""
        Dim inext As Integer = 0

        Dim inext_filtered As Integer = 0

        For inext = 0 To file_list.Length - 1
            pbMain.Value = inext

            ' Lets a Cancel click run; a cancel leaves before anything is saved.
            Application.DoEvents()
            If CancelFlag Then Exit Sub

            file_name = file_list(inext).ToLower.Trim
            Dim bl_file As Boolean
            If file_name.Length = 0 Then Continue For
            ' Only sitedata and names starting with # go on. For a list {"#net", "log",
            ' "sitedata"}, the loop reads #net and sitedata and skips log.
            If file_name = "sitedata" Then
            ElseIf file_name.Substring(0, 1) = "#" Then
            Else
                Continue For
            End If

            bl_file = False
            For i As Integer = 0 To export_config_blacklist.Length - 1
                If file_name = export_config_blacklist(i).ToLower Then
                    bl_file = True
                    Exit For
                End If
            Next

            If bl_file = False Then
                If Not IsRunningOk() Then
                    GoTo ErrorExit
                End If

                Dim filecontent As String = ""
                lblCurrentFile.Text = file_name
                lblFileNo.Text = inext_filtered.ToString

                ' A result below 1 counts as a failed read. The name is noted for the final
                ' message and no slot is used, so the arrays stay packed.
                Dim result As Integer = VDSDevice.DeviceFileRead(filecontent, file_name)
                If result < 1 Then
                    failed_list &= file_name & ","
                    Continue For
                End If
                file_content(inext_filtered) = filecontent
                file_name_filtered(inext_filtered) = file_name
                inext_filtered += 1

            End If

        Next


        Dim content_temp As String
        Dim Content() As String = New String(-1) {}

        Dim NW As Integer

        ' Layout: tag line, version line, entry count, then one name line and one content line per
        ' entry, all joined with CRLF.
        modGlobal.AppendText(Content, VDS300_BACKUP_FILE_TAG, True)
        modGlobal.AppendText(Content, VDS300_BACKUP_FILE_VERSION, True)
        modGlobal.AppendText(Content, inext_filtered.ToString, True)

        For NW = 0 To inext_filtered - 1
            ' CR and LF are stripped from the name so that it cannot break the one-line-per-field
            ' layout.
            content_temp = file_name_filtered(NW).Replace(vbCr, "").Replace(vbLf, "")
            modGlobal.AppendText(Content, content_temp, True)

            content_temp = file_content(NW)
            ' Empty content still writes a line, which keeps name and content lines paired.
            If content_temp = Nothing Then content_temp = ""
            content_temp = Replace(content_temp, vbCr, CR_REPLACEMENT)
            content_temp = Replace(content_temp, vbLf, LF_REPLACEMENT)
            modGlobal.AppendText(Content, content_temp, True)

        Next

        If modGlobal.SaveToDisk(backupPath, Join(Content, vbCrLf), msg) Then OutputConsoleMessage("Downloaded (backed up) device settings to: " & msg, False, False)

        If failed_list.Length > 0 Then
            MsgBox("Failed to read the following files:" & vbCrLf & failed_list, MsgBoxStyle.Critical)
        End If
        Return
ErrorExit:
        MsgBox("Connection to the device is lost. Please reconnect and try again.", MsgBoxStyle.Critical)
    End Sub


    Private Sub ExportConfigurations()
        Dim importFile As String

        If Not IsRunningOk() Then Exit Sub
        If Not VDSDevice.Device.User.IsUserAdmin Then
            MsgBox("This feature is only available for device administrators.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        'opening a file dialog for selecting the file
        OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(PathSettings)
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()

        ' FileName was cleared above, so an empty name means no file was chosen.
        If OpenFileDialog1.FileName <> "" Then
            importFile = OpenFileDialog1.FileName
        Else
            Exit Sub
        End If

        Dim sr As StreamReader
        Try
            sr = New StreamReader(importFile)
        Catch ex As Exception
            MsgBox("Could not open the following source file:" & vbCrLf & importFile & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Error Opening recovery file")
            Exit Sub
        End Try

        Dim tag As String
        Dim revision As String
        Dim count As Integer
        Dim filename As String
        Dim content As String
        Dim failed_list As String = ""
        Dim result As Integer
        Dim x As Integer
        Dim isx As Boolean
        Dim inext As Integer


        Try
            tag = sr.ReadLine
        Catch ex As Exception
            GoTo ErrorExit1
        End Try

        ' A first line other than the tag, or a read error on any header or entry line, goes to
        ' ErrorExit1 with the invalid-file message.
        If tag = VDS300_BACKUP_FILE_TAG Then
            Try
                revision = sr.ReadLine
            Catch ex As Exception
                GoTo ErrorExit1
            End Try
            Try
                ' A count line that CInt cannot convert gives zero, so the loop writes nothing.
                count = CInt(sr.ReadLine)
            Catch ex As Exception
                count = 0
            End Try

            pbMain.Maximum = count
            pbMain.Minimum = 0
            pbMain.Value = 0
            lblStatus.Text = "Restoring settings..."
            For inext = 0 To count - 1
                Application.DoEvents()
                ' Cancel closes the reader and leaves; entries already written stay on the device.
                If CancelFlag Then
                    sr.Close()
                    Exit Sub
                End If
                ' Checked before each entry; a lost connection goes to ErrorExit.
                If Not IsRunningOk() Then GoTo ErrorExit

                pbMain.Value = inext

                Try
                    filename = sr.ReadLine
                Catch ex As Exception
                    GoTo ErrorExit1
                End Try
                lblCurrentFile.Text = filename
                lblFileNo.Text = inext.ToString

                Try
                    content = sr.ReadLine
                Catch ex As Exception
                    GoTo ErrorExit1
                End Try
                ' ReadLine returns Nothing past the end of the file, and that becomes empty
                ' content.
                If content Is Nothing Then content = ""
                ' Reverses the marker substitution made by the backup.
                content = Replace(content, CR_REPLACEMENT, vbCr)
                content = Replace(content, LF_REPLACEMENT, vbLf)

                isx = False
                For x = 0 To export_config_blacklist.Length - 1
                    ' Blacklisted entries are still read and only their write is skipped, so the
                    ' reader stays aligned on name and content pairs.
                    If export_config_blacklist(x).ToLower = filename Then
                        isx = True
                        Exit For
                    End If
                Next

                If isx = False Then

                    result = VDSDevice.DeviceFileWrite(content, filename, False, 0)
                    ' Write failures are collected and reported together after the loop.
                    If result < 1 Then failed_list &= filename & ","

                End If
            Next

            If failed_list.Length > 0 Then
                MsgBox("Failed to update the following files:" & vbCrLf & failed_list, MsgBoxStyle.Critical)
            End If
            sr.Close()
            OutputConsoleMessage("Uploaded (restored) device settings from: " & importFile, False, False)
            Return
        Else
            GoTo ErrorExit1
        End If
' Both error exits close the reader before showing their message.
ErrorExit:
        sr.Close()
        MsgBox("Connection to the device is lost. Please reconnect and try again.", MsgBoxStyle.Critical)
        Exit Sub
ErrorExit1:
        sr.Close()

        MsgBox("The following file does not seem to be a valid VDS3000 backup file:" & vbCrLf & vbCrLf & importFile, MsgBoxStyle.Critical)
    End Sub
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        ' Only raises the flag; the running loop acts on it at its next DoEvents check.
        CancelFlag = True
        btnCancel.Enabled = False
    End Sub

    Private Sub SaveFileDialog1_FileOk(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        boolOkButtonPressed = True
    End Sub

End Class
