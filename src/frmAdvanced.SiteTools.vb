' Provides the site-tools side of the advanced form. It covers a CRC16 calculator for pasted or
' clipboard text, a console that sends raw keys to the connected device, the receive log file,
' batch conforming of profile interval files, site folder cleaning, an emulated modem, and site
' file generation. Most handlers read form controls, call a helper or device object, and write the
' result back into labels or text boxes. Many settings are saved to SettingsDebugRecord as they
' change. Shared state includes VDSDevice, fsLogRX with DataLogged, SiteFolderCleaner with the
' cancel button's Tag, and EmulatedModem with its status flag.
Imports System.IO
Imports VALRETEC.CSiteFolderCleaner
Partial Public Class frmAdvanced
    Inherits System.Windows.Forms.Form

    '-------- logging of all communications -------------------------


    Private Sub RecalcCRC()
        ' Computes the CRC16 of the clipboard text or the text box, after the optional end-of-line
        ' and padding changes, and shows it in the group box caption. The three handlers below
        ' call it whenever an option changes or refresh is pressed.
        Dim strPad As String = ""
        Dim txt As String
        Dim PadCount As Integer = 0

        Select Case chkUseClipboardForCRC.Checked
            Case True : txt = Clipboard.GetText()
            Case Else : txt = txtCRC.Text
        End Select

        If chkUseLinuxEOL.Checked Then
            ' Each CR LF pair becomes a lone CR, so two lines of 5 and 3 characters go from 10 to
            ' 9 characters before the CRC is taken.
            txt = txt.Replace(vbCrLf, vbCr)
        End If

        If chkPadSUBChar.Checked Then
            ' Pads with SUB characters (Chr 26) up to a whole number of packets. If PACKET_SIZE
            ' returned 128, a 300-character text gives 300 Mod 128 = 44, so 84 characters are
            ' added to reach 384. A length already on a boundary gets no padding.
            PadCount = txt.Length Mod VDSDevice.PACKET_SIZE()
            If PadCount > 0 Then
                'pad to packet boundary
                strPad = StrDup(VDSDevice.PACKET_SIZE() - PadCount, Chr(26))
            End If
            txt = txt & strPad
        End If

        ' An empty text, including an empty clipboard, shows a prompt instead of a CRC.
        If txt.Length > 0 Then
            gbCRC.Text = "CRC: " & CVDS3000.GetCRC16(txt).ToString
        Else
            gbCRC.Text = "Paste text into text box to calculate CRC16"
        End If
    End Sub

    Private Sub btnLoadUploader_Click(sender As Object, e As EventArgs) Handles btnLoadUploader.Click
        Tabs.SelectedIndex = 3
        frmFileTransfer.ShowDialog(Me)
    End Sub

    Private Sub chkPadSUBChar_CheckedChanged(sender As Object, e As EventArgs) Handles chkPadSUBChar.CheckedChanged
        RecalcCRC()
    End Sub

    Private Sub chkUseClipboard_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseClipboardForCRC.CheckedChanged
        ' The text box is greyed out while the clipboard is the CRC source, since its content is
        ' ignored then.
        txtCRC.Enabled = Not chkUseClipboardForCRC.Checked
        RecalcCRC()
    End Sub

    Private Sub btnRefreshCRC_Click(sender As Object, e As EventArgs) Handles btnRefreshCRC.Click
        RecalcCRC()
    End Sub

    Private Sub txtConsoleInput_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtConsoleInput.KeyPress
        ' With no device object, keys are neither sent nor marked handled, so they simply appear
        ' in the box.
        If VDSDevice Is Nothing Then
            'do nothing
        Else
            If IsRunningOk() Then
                If e.KeyChar = vbCr Then
                    ' Enter checks what the box holds, which is whatever was typed since it was
                    ' last cleared. An ft prefix opens a read/write activity period and marks
                    ' reading; an fw prefix turns the device refresh off.
                    If txtConsoleInput.Text.StartsWith("ft") Then
                        'expecting a lot of stuff back
                        VDSDevice.objCommStream.AssertStartOfReadWriteActivity(True)
                        ExpectingData = True
                        IsReading = True
                    End If
                    If txtConsoleInput.Text.StartsWith("fw") Then
                        'disable refresh
                        VDSDevice.RefreshEnabled = False
                    End If
                    ' Clearing the box and handling the key keeps Enter out of the box, so the
                    ' next command starts from empty.
                    txtConsoleInput.Text = ""
                    e.Handled = True
                ElseIf e.KeyChar = Chr(27) Then
                    ' Escape only undoes an fw command, turning refresh back on and clearing the
                    ' box; with refresh already on it is just swallowed.
                    If VDSDevice.RefreshEnabled = False Then
                        'enable refresh
                        VDSDevice.RefreshEnabled = True
                        txtConsoleInput.Text = ""
                    End If
                    e.Handled = True
                Else
                    'reading has started but no linefeed has been sent so far - then is probably a period of read silence
                    If IsReading Then
                        ' This pairs with the AssertStartOfReadWriteActivity call made on Enter,
                        ' so each ft period is closed at most once, by the next ordinary key.
                        VDSDevice.objCommStream.AssertEndOfReadWriteActivity(True)
                        IsReading = False
                    End If
                End If
                ' Every key is sent as one byte, including Enter and Escape, even though e.Handled
                ' stops them reaching the box. A character above U+00FF does not fit in a byte
                ' and is not sent.
                If AscW(e.KeyChar) <= 255 Then
                    VDSDevice.CommStream.SendBytes({CByte(AscW(e.KeyChar))})
                    ExpectingData = True
                End If
            End If
        End If
    End Sub

    Private Sub btnSessionUnlock_Click(sender As Object, e As EventArgs) Handles btnSessionUnlock.Click
        ' UnlockSession reports failure text through where, which is shown only when it returns
        ' False.
        Dim where As String = ""
        If VDSDevice IsNot Nothing Then
            If Not VDSDevice.UnlockSession(where) Then
                MsgBox("Failed to unlock session: " & where, MsgBoxStyle.Critical, "Unlock session")
            Else
                MsgBox("Session unlocked!", MsgBoxStyle.Information)
            End If
        Else
            MsgBox("Connect to VDS3000 first", MsgBoxStyle.Exclamation)
        End If
    End Sub


    Public Sub btnBrowseLogRX_Click(sender As Object, e As EventArgs) Handles btnBrowseLogRX.Click
        ' Suggests LogRX.log in the debug folder; when the dialog succeeds, the box is filled from
        ' PathAutoTime.
        Dim path As String = PathDebug & "\LogRX.log"
        If GetFileForSaving(PathAutoTime, path, "Select file for logging received data") = True Then
            txtPathLogRX.Text = PathAutoTime
        End If
    End Sub

    Private Sub chkLogRX_CheckedChanged(sender As Object, e As EventArgs) Handles chkLogRX.CheckedChanged
        HandleCheckChanged()
    End Sub

    Private Sub HandleCheckChanged()
        ' Checking opens the log and unchecking closes it; a failed open only shows a message and
        ' leaves the box checked.
        If chkLogRX.Checked Then
            If OpenLogFileRX() = False Then MsgBox("Failed to open log file for appending")
        Else
            CloseLogFileRX()
        End If
    End Sub

    ''' <summary>
    ''' Opens the receive log for appending, with a marker line. The loop ends once the box
    ''' holds a path; cancelling the browse dialog with the box still empty returns False.
    ''' </summary>
    Public Function OpenLogFileRX() As Boolean
        Dim path As String = ""

        ' DataLogged starts False on each open, so CloseLogFileRX adds no blank line before its
        ' marker when nothing was logged.
        DataLogged = False
        Do
            path = txtPathLogRX.Text
            If path = "" Then
                ' The browse handler is called directly. If the box is still empty afterwards, the
                ' function returns False; otherwise the next pass picks up the new path.
                btnBrowseLogRX_Click(Nothing, Nothing)
                If txtPathLogRX.Text = "" Then Return False
            Else
                Exit Do
            End If
        Loop

        Try
            ' True opens in append mode so earlier sessions stay in the file; AutoFlush writes
            ' each line out at once.
            fsLogRX = New StreamWriter(path, True)
            fsLogRX.AutoFlush = True
            fsLogRX.Write("-------- OPENED AT " & Format(Now, "yyyyMMdd HH:mm:ss") & " ---------------" & vbCrLf)
            ' The path box stays read-only while the writer is open; CloseLogFileRX unlocks it
            ' again.
            txtPathLogRX.ReadOnly = True
            SettingsDebugRecord.SetValue("PATHLOGRX", txtPathLogRX.Text, "")
            Return True
        Catch ex As Exception
            ' Any failure to open or write the marker returns False, and HandleCheckChanged shows
            ' the message.
            Return False
        End Try
    End Function
    Public Function CloseLogFileRX() As Boolean
        If Not fsLogRX Is Nothing Then
            ' The box is skipped once it has been disposed, while the writer is still closed.
            If Not txtPathLogRX.IsDisposed Then
                txtPathLogRX.ReadOnly = False
            End If
            ' A CR LF goes before the closing marker only when DataLogged shows data was written,
            ' so the marker starts its own line.
            fsLogRX.Write(IIf(DataLogged, vbCrLf, "") & "-------- CLOSED AT " & Format(Now, "yyyyMMdd HH:mm:ss") & " ---------------" & vbCrLf)
            fsLogRX.Close()
            fsLogRX = Nothing
        End If
        ' Returns True whether or not a log was open.
        Return True
    End Function

    Private Sub btnBrowsePathInterval_Click(sender As Object, e As EventArgs) Handles btnBrowsePathInterval.Click
        ' Several files may be picked; they are kept as one ;-separated list, the same form the
        ' drag-drop and conform code use.
        OpenFMFile.Multiselect = True
        If OpenFMFile.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            txtPathIntervalConform.Text = SafeJoin(OpenFMFile.FileNames, ";")
        End If
    End Sub
    Private Sub txtPathIntervalConform_DragEnter(sender As Object, e As DragEventArgs) Handles txtPathIntervalConform.DragEnter
        ' Only file drops are accepted; other data keeps the default no-drop effect.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub
    '  Handle the dropping of files.
    Private Sub txtPathIntervalConform_DragDrop(sender As Object, e As DragEventArgs) Handles txtPathIntervalConform.DragDrop
        Dim files() As String
        files = e.Data.GetData(DataFormats.FileDrop)

        ' A drop replaces the box content rather than adding to it, and TextChanged then rechecks
        ' the conform button.
        txtPathIntervalConform.Text = Join(files, ";")
    End Sub

    Private Sub txtPathIntervalConform_TextChanged(sender As Object, e As EventArgs) Handles txtPathIntervalConform.TextChanged
        UpdateConformButtonState()
    End Sub

    Private Sub btnConformProfileIntervalFiles_Click(sender As Object, e As EventArgs) Handles btnConformProfileIntervalFiles.Click
        Dim files() As String
        Dim i As Integer
        Dim pathList As String = Trim(txtPathIntervalConform.Text)
        Dim Output As String = ""
        Dim Outputs As String()
        Dim ErrMsg As String = ""
        Dim msg As String

        Outputs = {}
        If pathList = "" Then
            AppendConformProfileMessage("No files specified")
        Else
            ' The list is split on ; without trimming the parts, so spaces around a separator stay
            ' in the paths.
            files = Split(pathList, ";")
            For i = 0 To files.Length - 1
                ' The first file's message clears the box (ClearMessages is i = 0) and later ones
                ' append, so with three files the box starts with 'Processing file (1 of 3)'.
                AppendConformProfileMessage("Processing file (" & i + 1 & " of " & files.Length & "): " & Path.GetFileName(files(i)), i = 0)
                '----- now we have a list of files get diagnostics

                ConformProfileIntervalDataFile(files(i), cbRulesConformity.SelectedIndex, Output, ErrMsg)
                ' ConformProfileIntervalDataFile uses the selected rules index and returns
                ' messages in Output and a failure in ErrMsg; an error takes precedence over any
                ' output.
                If ErrMsg <> "" Then
                    msg = "ERROR: " & ErrMsg
                Else
                    If Output = "" Then
                        msg = "Success"
                    Else
                        ' The message count is the number of CR LF-separated parts, so two lines
                        ' joined by one CR LF count as 2.
                        Outputs = Split(Output, vbCrLf)
                        msg = "Success - " & Outputs.Length & " messages generated" & vbCrLf & Output
                    End If
                End If
                AppendConformProfileMessage(msg & vbCrLf)
            Next

        End If
    End Sub
    Public Sub AppendConformProfileMessage(Text As String, Optional ClearMessages As Boolean = False, Optional ByVal ForeColor As Color = Nothing)
        ' Color is a structure, so the Nothing default arrives as an empty color and is replaced
        ' by light green. The colour applies to the whole box, so the last call sets it for all
        ' the text.
        If ForeColor = Nothing Then ForeColor = Color.LightGreen
        If ClearMessages Then
            txtConformMessages.Text = Text & vbCrLf
        Else
            txtConformMessages.Text &= Text & vbCrLf
        End If
        txtConformMessages.ForeColor = ForeColor
    End Sub
    Public Sub UpdateConformButtonState()
        ' The button is enabled only when there is at least one path and a rules type other than
        ' index 0 is chosen. Each branch replaces the message box text with a prompt.
        Dim path() As String = MySplit(Trim(txtPathIntervalConform.Text), ";")
        Dim res As Boolean = False

        If path.Length = 0 Then
            AppendConformProfileMessage("Drag file(s) to conform from file explorer window into yellow box above", True, Color.Red)
        Else
            If cbRulesConformity.SelectedIndex = 0 Then
                AppendConformProfileMessage("Select type of source files", True, Color.Orange)
            Else
                AppendConformProfileMessage(path.Length & " files specified. Press 'Conform files' to being processing", True)
                res = True
            End If
        End If
        btnConformProfileIntervalFiles.Enabled = res
    End Sub
    Private Sub cbRulesConformity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbRulesConformity.SelectedIndexChanged
        UpdateConformButtonState()
    End Sub


    Private Sub btnOpenFolderEXE_Click(sender As Object, e As EventArgs) Handles btnOpenFolderEXE.Click
        OpenFileExplorer(Application.ExecutablePath, True)
    End Sub

    Private Sub btnBrowseSiteFolder_Click(sender As Object, e As EventArgs) Handles btnBrowseSiteFolder.Click
        With FolderBrowserDialog
            ' The dialog opens at PathSites unless the box already holds a folder.
            .SelectedPath = PathSites
            If txtPathSiteFolder.Text <> "" Then .SelectedPath = txtPathSiteFolder.Text
            .ShowNewFolderButton = False
            .Description = "Select site folder..."
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                txtPathSiteFolder.Text = FolderBrowserDialog.SelectedPath
            End If
        End With
    End Sub

    Private Sub btnGoCleanSiteFolder_Click(sender As Object, e As EventArgs) Handles btnGoCleanSiteFolder.Click
        Dim msg As String = ""
        Dim MaintenenceFolderPath As String = txtPathSiteFolder.Text

        ' The cancel button's Tag carries the cancel request: it is cleared here before a run and
        ' set True by btnCancelCleanSiteFolder_Click.
        btnCancelCleanSiteFolder.Tag = False

        ' Both paths are saved before the scan, so they are kept even if the scan fails.
        SettingsDebugRecord.SetValue("PATHSITECLEAN", txtPathSiteFolder.Text, "")
        SettingsDebugRecord.SetValue("PATHSITECLEANWORKSPACE", txtPathSiteFolderWorkspace.Text, "")

        gbProgCleanSiteFolder.Visible = True
        ' Each run creates a new cleaner, which receives the progress label, bar and cancel button
        ' through CProgNode.
        SiteFolderCleaner = New CSiteFolderCleaner(txtPathSiteFolder.Text, txtPathSiteFolderWorkspace.Text, New CProgNode(lbProgCleanSiteFolder, pbProgCleanSiteFolder, btnCancelCleanSiteFolder))
        SiteFolderCleaner.ScanSiteFolder(msg)
        ' Scan text is shown only when non-empty; otherwise the earlier message stays.
        If msg <> "" Then txtMessageCleanSiteFolder.Text = msg
    End Sub


    Private Sub btnCancelCleanSiteFolder_Click(sender As Object, e As EventArgs) Handles btnCancelCleanSiteFolder.Click
        btnCancelCleanSiteFolder.Tag = True
    End Sub

    Private Sub SiteFolderCleaner_RequestTaskStart(Task As SiteCleaningTasks, ByRef TaskMayStart As Boolean, SuppressUI As Boolean) Handles SiteFolderCleaner.RequestTaskStart
        ' The task value is used directly as an index into taskCheckBoxes. TaskMayStart is only
        ' ever set True here, when that task's box is checked, so otherwise the caller's value
        ' stands.
        Dim taskIndex As Integer = Task
        Dim isTaskEnabled As Boolean

        For i As Integer = 0 To taskCheckBoxes.Length - 1
            isTaskEnabled = False
            With taskCheckBoxes(i)
                If i = taskIndex Then
                    If .Checked Then
                        isTaskEnabled = True
                        TaskMayStart = True
                    End If
                End If
                ' Unless SuppressUI is set, the box of the task that may start turns bold and
                ' every other box returns to regular.
                If Not SuppressUI Then .Font = New Font(.Font, IIf(isTaskEnabled, FontStyle.Bold, FontStyle.Regular))
            End With
        Next

        ' And binds tighter than Or, so a negative index always warns, while an index past the end
        ' warns only when the task is not noTask.
        If taskIndex < 0 Or taskIndex >= taskCheckBoxes.Length And Task <> SiteCleaningTasks.noTask Then MsgBox("Warning: unhandled task (" & CInt(Task) & ")", MsgBoxStyle.Exclamation)
    End Sub

    Private Sub btnSiteCleanToggleAllChecks_Click(sender As Object, e As EventArgs) Handles btnSiteCleanToggleAllChecks.Click
        Dim box As CheckBox

        ' Each box is inverted on its own, so a mix of checked and unchecked boxes stays mixed,
        ' just swapped.
        For Each box In taskCheckBoxes
            box.Checked = Not (box.Checked)
        Next
    End Sub

    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        Dim txt As String
        Dim lines As String()

        txt = "Hello there" & vbCrLf & "A" & Chr(0) & Chr(4)
        txt += vbCrLf & "Another line " & vbCrLf & "A" & Chr(1) & Chr(4)

        lines = Split(txt, vbCrLf)

        ' NUL characters are shown as Chr(1) in the received-data box.
        txtReceivedData.Text = Replace(txt, Chr(0), Chr(1))
    End Sub
    Private Sub btnFakeModemStartStop_Click(sender As Object, e As EventArgs) Handles btnFakeModemStartStop.Click
        Dim where As String = ""
        ' The button toggles: with no modem it creates and starts one, otherwise it disconnects
        ' and drops it.
        If EmulatedModem Is Nothing Then
            EmulatedModem = New CEmulatedModem
            ' The wrap option is copied before listening; later changes reach the running modem
            ' through chkWrap305Numbers_CheckedChanged.
            EmulatedModem.Wrap305Numbers = chkWrap305Numbers.Checked
            ' CInt throws if the port or baud text isn't numeric; the start then counts as failed.
            Try
                If EmulatedModem.StartListen(CInt(txtFakeModemPortNumber.Text), CInt(cmbFakeModemBaud.Text), where) Then
                Else
                    ' A False start leaves its reason in where, shown below, and the modem is
                    ' discarded so the next click tries again.
                    EmulatedModem = Nothing
                End If
            Catch ex As Exception
                EmulatedModem = Nothing
                where = ex.Message
            End Try
        Else
            EmulatedModem.Disconnect()
            EmulatedModem = Nothing
        End If
        If where <> "" Then
            MsgBox(where, MsgBoxStyle.Critical)
        End If
    End Sub
    Private Sub FakeModem_StatusChanged() Handles EmulatedModem.StatusChanged
        ' Only sets a flag; the labels are refreshed by UpdateEmulatedModemStatus, which reads the
        ' modem's status strings.
        EmulatedModemStatusChanged = True
    End Sub
    Public Sub UpdateEmulatedModemStatus()
        If Not EmulatedModem Is Nothing Then
            With EmulatedModem
                ' The button offers Start only when both the COM and TCP sides report
                ' Disconnected; if either side is in any other state, it offers Stop.
                btnFakeModemStartStop.Text = IIf((.StatusCOM = "Disconnected") And (.StatusTCP = "Disconnected"), STR_FAKE_MODEM_START, STR_FAKE_MODEM_STOP)
                lbFakeModemStatusCOM.Text = .StatusCOM
                lbFakeModemStatusTCP.Text = .StatusTCP
                lbModemMode.Text = "Mode: " & IIf(.Mode = CEmulatedModem.EnumTransferMode.ModeCommand, "Command", "Data")
            End With
        Else
            btnFakeModemStartStop.Text = STR_FAKE_MODEM_START
        End If
    End Sub

    Private Sub lbModemMode_Click(sender As Object, e As EventArgs) Handles lbModemMode.Click
        If EmulatedModem Is Nothing Then Exit Sub
        ' Clicking the mode label flips between command and data mode and refreshes the labels at
        ' once.
        If EmulatedModem.Mode = CEmulatedModem.EnumTransferMode.ModeCommand Then
            EmulatedModem.Mode = CEmulatedModem.EnumTransferMode.ModeData
        Else
            EmulatedModem.Mode = CEmulatedModem.EnumTransferMode.ModeCommand
        End If
        UpdateEmulatedModemStatus()
    End Sub

    Private Sub txtFakeModemPortNumber_TextChanged(sender As Object, e As EventArgs) Handles txtFakeModemPortNumber.TextChanged
        ' The port is saved on every keystroke, while the baud setting stores the list index
        ' rather than the rate text.
        SettingsDebugRecord.SetValue("PORTEMMODEM", txtFakeModemPortNumber.Text, "")
    End Sub

    Private Sub cmbFakeModemBaud_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFakeModemBaud.SelectedIndexChanged
        SettingsDebugRecord.SetValue("BAUDEMMODEM", cmbFakeModemBaud.SelectedIndex.ToString, "")
    End Sub
    Public Sub Test()
        Dim msg As String = "C:\Program Files (x86)\Example Software\GasExplorer1.67\GasExplorer.exe"
        ' ShellProcess is passed to StartShellProcess, and its Exited handler below reports the
        ' exit code.
        If StartShellProcess(msg, "", ShellProcess) = True Then
            MsgBox("Started")
        Else
            MsgBox("Failed to start")
        End If

    End Sub

    Private Sub chkWrap305Numbers_CheckedChanged(sender As Object, e As EventArgs) Handles chkWrap305Numbers.CheckedChanged
        If Not EmulatedModem Is Nothing Then
            EmulatedModem.Wrap305Numbers = chkWrap305Numbers.Checked
        End If
    End Sub

    Private Sub ShellProcess_Exited(sender As Object, e As EventArgs) Handles ShellProcess.Exited
        MsgBox("Shell process exited with code " & ShellProcess.ExitCode)
    End Sub

    Private Sub txtPathDevicesList_LostFocus(sender As Object, e As EventArgs) Handles txtPathDevicesList.LostFocus
        ' Each of these fields is saved and written to the settings file as soon as its control
        ' loses focus.
        SettingsDebugRecord.SetValue("GSPATHDEVICESLIST", txtPathDevicesList.Text, "")
        SaveSettingsToFile()
    End Sub

    Private Sub txtPathFolderAppData_LostFocus(sender As Object, e As EventArgs) Handles txtPathFolderAppData.LostFocus
        SettingsDebugRecord.SetValue("GSPATHAPPDATA", txtPathFolderAppData.Text, "")
        SaveSettingsToFile()
    End Sub

    Private Sub txtGenSiteModemCOM_LostFocus(sender As Object, e As EventArgs) Handles txtGenSiteModemCOM.LostFocus
        SettingsDebugRecord.SetValue("GSCOMMODEM", txtGenSiteModemCOM.Text, "")
        SaveSettingsToFile()
    End Sub

    Private Sub txtGenSiteGroupID_LostFocus(sender As Object, e As EventArgs) Handles txtGenSiteGroupID.LostFocus
        SettingsDebugRecord.SetValue("GSGID", txtGenSiteGroupID.Text, "")
        SaveSettingsToFile()
    End Sub

    Private Sub dtpGenSiteDate_LostFocus(sender As Object, e As EventArgs) Handles dtpGenSiteDate.LostFocus
        ' The date is stored as day/month/year text.
        SettingsDebugRecord.SetValue("GSDATEPRF", Format(dtpGenSiteDate.Value, "dd/MM/yyyy"), "")
        SaveSettingsToFile()
    End Sub

    Private Sub txtPathFolderExcludeDevices_LostFocus(sender As Object, e As EventArgs) Handles txtPathFolderExcludeDevices.LostFocus
        SettingsDebugRecord.SetValue("GSPATHEXDEV", txtPathFolderExcludeDevices.Text, "")
        SaveSettingsToFile()
    End Sub

    Private Sub btnTestAutodialler_Click(sender As Object, e As EventArgs) Handles btnTestAutodialler.Click
        MsgBox("Doesn't do much")
    End Sub

    Private Sub btnGenerateSiteFiles_Click(sender As Object, e As EventArgs) Handles btnGenerateSiteFiles.Click
        Dim siteFiles As New CSiteFileGenerator
        Dim where As String = ""
        Dim warningMessages() As String = {}
        Dim Output As String = ""
        Dim Success As Boolean

        txtGenSiteFilesOutput.Text = ""

        ' A new generator is built on each click, so every input is copied from the form fields
        ' each time.
        siteFiles.PathDevicesList = txtPathDevicesList.Text
        siteFiles.PathFolderAppData = txtPathFolderAppData.Text
        siteFiles.GroupID = txtGenSiteGroupID.Text
        siteFiles.ComModem = txtGenSiteModemCOM.Text
        siteFiles.DateProfile = dtpGenSiteDate.Value
        siteFiles.PathFolderExcludeDevices = txtPathFolderExcludeDevices.Text
        ' Val reads only the leading number, so '3.2 beta' gives 3.2 and non-numeric text gives 0.
        siteFiles.TargetVersion = Val(cmbGenSitesTargetVer.Text)
        ' The filter list index is used directly as the filter mode value.
        siteFiles.FilterSerialNumbers = cmbGenSitesFilter.SelectedIndex

        ' GenerateFiles is also given the output box, which was cleared above; where holds the
        ' reason on failure.
        Success = siteFiles.GenerateFiles(where, warningMessages, False, txtGenSiteFilesOutput)

        If Success Then
            Output = "Successfully generated files for " & siteFiles.DeviceDatas.Length & " devices"
            Dim lclOutputC As Color
            ' Warnings switch the summary to the warning colour and follow it one per line.
            If warningMessages.Length > 0 Then
                Output &= " with " & warningMessages.Length & " warnings:" & vbCrLf & vbCrLf & Join(warningMessages, vbCrLf)
                lclOutputC = siteFiles.COLOR_WARNING
            Else
                lclOutputC = siteFiles.COLOR_OK
            End If
            If siteFiles.CountDevicesExcluded > 0 Then
                ' The note says 'already downloaded' in the exclude-downloaded mode and 'NOT
                ' already downloaded' in any other, so 4 exclusions in that mode give 'Excluded 4
                ' devices that were already downloaded'.
                Output &= vbCrLf & vbCrLf & "Excluded " & siteFiles.CountDevicesExcluded & " devices that were " & IIf(siteFiles.FilterSerialNumbers = CSiteFileGenerator.EnumFilterSerialNumbers.excludeDownloadedSerialNumbers, "", "NOT ") & "already downloaded"
            End If
            siteFiles.OutputMessage(Output, lclOutputC)
        Else
            siteFiles.OutputMessage("Failed to generate all files" & vbCrLf & vbCrLf & where, siteFiles.COLOR_ERROR)
        End If
    End Sub


End Class
