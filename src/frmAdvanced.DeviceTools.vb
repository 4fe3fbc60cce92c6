' Adds the device tools to an advanced form: a command console, a list of the device's files that
' can be edited and written back, a receive monitor, firmware install, batch-file save and
' restore, file upload, and a converter that resamples profile data files to 60-minute intervals.
' Settings are read from SettingsDebugRecord on load, and the receive-log settings are written
' back on close. A single timer, enabled on load, drives all periodic work. It polls the monitored
' comm stream or the emulated modem, depending on which tab is showing. The receive event handler
' only fills a text buffer and raises MonitoredDataReceived, and the timer later copies that
' buffer into the textbox. SendText turns the timer off while a command is in flight, so the two
' never touch the device at the same time.
Partial Public Class frmAdvanced
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets this form's Handles clauses subscribe to the modem's events; the timer reads
    ''' its new rows while tab 7 is selected.
    ''' </summary>
    Private WithEvents EmulatedModem As CEmulatedModem
    Private WithEvents SiteFolderCleaner As CSiteFolderCleaner

#Region "    Form  "

    Private Sub frmAdvanced_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The timer is stopped first so that no tick touches the device or controls while the form
        ' is torn down. Setting the cancel flag stops a file-list load that is still running.
        tmrRefresh.Enabled = False
        IsFileExplorerCancelled = True
        ' An empty string stands for unchecked; Load treats only "1" as checked.
        SettingsDebugRecord.SetValue("LOGRX", IIf(chkLogRX.Checked, "1", ""), "")
        SettingsDebugRecord.SetValue("PATHLOGRX", txtPathLogRX.Text, "")
        CloseLogFileRX()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Restores the saved settings into each tab's controls, each with a default for when nothing
    ''' is stored, and opens on tab 3, which the timer treats as the receive monitor.
    ''' </summary>
    Private Sub frmAdvanced_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.tmrRefresh.Enabled = True
        Me.txtCommand.Text = ""
        Me.txtConsole.Text = ""
        Me.lvFiles.Items.Clear()
        Me.Tabs.SelectedIndex = 3
        Me.txtPathLogRX.Text = SettingsDebugRecord.Value("PATHLOGRX", "")
        Me.chkLogRX.Checked = SettingsDebugRecord.Value("LOGRX", "") = "1"
        If Me.txtPathSiteFolder.Text = "" Then Me.txtPathSiteFolder.Text = PathSites

        'VDS3000 Conformity rules
        Me.txtPathIntervalConform.Text = ""
        Me.txtPathIntervalConform.AllowDrop = True
        RefreshConformityRulesList()

        'Path to Site files folder clean
        Me.txtPathSiteFolder.Text = SettingsDebugRecord.Value("PATHSITECLEAN", "")
        Me.txtPathSiteFolderWorkspace.Text = SettingsDebugRecord.Value("PATHSITECLEANWORKSPACE", "")
        ' The order of this array is the order in which the site-clean task checkboxes are listed
        ' for whatever code walks taskCheckBoxes.
        taskCheckBoxes = {chkSiteCleanRefreshSubfolders,
                         chkSiteCleanDerivedDetect,
                         chkSiteCleanDerivedArchive,
                         chkSiteCleanDerivedDelete,
                         chkSiteCleanDevicesRefresh,
                         chkSiteCleanDevicesRemoveMalformed,
                         chkSiteCleanDevicesMisplacedInactiveDetect,
                         chkSiteCleanDevicesInactiveArchive,
                         chkSiteCleanDevicesMisplacedArchive,
                         chkSiteCleanDevicesMisplacedRelocate,
                         chkSiteCleanRelocateMisplacedData,
                         chkSiteCleanRelocateMisplacedCalibration,
                         chkSiteCleanRemoveBakFiles,
                         chkSiteCleanDeleteEmptyFolders}

        'EMODEM
        txtFakeModemPortNumber.Text = SettingsDebugRecord.Value("PORTEMMODEM", "91")
        ' The stored value is a list index, not a baud rate; by default the third entry is
        ' selected.
        cmbFakeModemBaud.SelectedIndex = CInt(SettingsDebugRecord.Value("BAUDEMMODEM", "2"))

        'GENERATE SITES
        txtPathDevicesList.Text = SettingsDebugRecord.Value("GSPATHDEVICESLIST", "")
        txtPathFolderAppData.Text = SettingsDebugRecord.Value("GSPATHAPPDATA", "")
        txtGenSiteGroupID.Text = SettingsDebugRecord.Value("GSGID", "1")
        txtGenSiteModemCOM.Text = SettingsDebugRecord.Value("GSCOMMODEM", "COM90")
        ' If the stored date text cannot be parsed by CDate, the picker falls back to today rather
        ' than failing the load.
        Try
            dtpGenSiteDate.Value = CDate(SettingsDebugRecord.Value("GSDATEPRF", Format(Date.Today, "dd/MM/yyyy")))
        Catch ex As Exception
            dtpGenSiteDate.Value = Date.Today
        End Try
        txtPathFolderExcludeDevices.Text = SettingsDebugRecord.Value("GSPATHEXDEV", "")
        cmbGenSitesTargetVer.SelectedIndex = 0
        cmbGenSitesFilter.SelectedIndex = 0

    End Sub

#End Region

#Region "XLOGGER Create Profile/Interval data in required format"

    ''' <summary>
    ''' The item positions fix the index numbers that ConformProfileIntervalDataFile switches on.
    ''' Index 0 is a placeholder and is rejected there, so reordering these entries changes which
    ''' conversion runs.
    ''' </summary>
    Public Sub RefreshConformityRulesList()
        Me.cbRulesConformity.Items.Clear()
        Me.cbRulesConformity.Items.Add("- select profile format -")
        Me.cbRulesConformity.Items.Add("VDS3000 (raw)")
        Me.cbRulesConformity.Items.Add("VDS3000 (FLOW PROFILER)")
        Me.cbRulesConformity.Items.Add("Inline 845 (raw)")
        Me.cbRulesConformity.Items.Add("Inline 846 (raw)")
        Me.cbRulesConformity.Items.Add("Nova power (raw)")
        Me.cbRulesConformity.Items.Add("PRO format")
        Me.cbRulesConformity.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Returns True only if the file was read, a known format was chosen, and the output was
    ''' written. ErrorMessage holds the first failure, and each later step runs only while it is
    ''' still empty. The output goes beside the source file with "_int60" inserted before the first
    ''' dot, so "site.csv" becomes "site_int60.csv" and "a.b.csv" becomes "a_int60.b.csv".
    ''' </summary>
    Friend Function ConformProfileIntervalDataFile(ByVal Path As String, ByVal selectedIndexConformRulesComboBox As Integer, Optional ByRef ConversionMessages As String = "", Optional ByRef ErrorMessage As String = "") As Boolean
        Dim targetInterval As Integer = 60 'in minutes
        Dim sourceProfieData() As String = {}
        Dim sourceRulesData() As String = {}
        Dim intervalCombinationData() As String = {}
        Dim dataLine As String = ""
        Dim idxReplace As Integer
        Dim combinedDataDir As String = ""
        Dim combinedDataFileName As String = "_int" & targetInterval
        Dim combinedDataPath As String = ""
        'create single interval conversion table (tuple of data items) based on available interval combinations
        Dim sid As StructIntervalCombinationData
        ErrorMessage = ""
        ConversionMessages = ""

        If IO.File.Exists(Path) Then
            combinedDataDir = IO.Path.GetDirectoryName(Path)
            Dim srcFileNAme As String = IO.Path.GetFileName(Path)
            Dim idxDOT As Integer = srcFileNAme.IndexOf(".")
            combinedDataPath = combinedDataDir & "\" & srcFileNAme.Insert(idxDOT, combinedDataFileName)
            sourceProfieData = IO.File.ReadAllLines(Path)
            ' An empty file is reported as an error, so none of the steps below runs on zero
            ' lines.
            If sourceProfieData.Length < 1 Then ErrorMessage = "No data found in file: " & Path
        Else
            ErrorMessage = "Could not locate file: " & Path
        End If

        If ErrorMessage = "" Then
            ' Keeps an untouched copy of the lines, because case 2 rewrites sourceProfieData in
            ' place and needs the original six leading lines again when it writes the output.
            Array.Resize(sourceRulesData, sourceProfieData.Length)
            Array.Copy(sourceProfieData, sourceRulesData, sourceProfieData.Length)

            Select Case selectedIndexConformRulesComboBox
                Case 1 'VDS3000 raw data
                    ' Each case fills sid with the interval combination rules for its format; that
                    ' rule set is then passed to the combining step.
                    GetProfileIntervalCombinationData3000(sid)
                Case 2 'VDS3000 user friendly format
                    GetProfileIntervalCombinationData3000_Profile(sid)
                    'remove spaces
                    sourceProfieData(0) = sourceProfieData(3).Replace(" ", "")
                    For idxReplace = 6 To sourceProfieData.Length - 1
                        sourceProfieData(idxReplace - 5) = sourceProfieData(idxReplace).Replace(" ", "")
                    Next
                    ReDim Preserve sourceProfieData(sourceProfieData.Length - 6)

                Case 3 'Inline 845
                    Call GetProfileIntervalCombinationData845(sid)

                Case 4 'Inline 846
                    GetProfileIntervalCombinationData846(sid)

                Case 5 'Inline nova power
                    Call GetProfileIntervalCombinationDataLorsaDex(sid)
                Case 6 'PRO
                    Call GetProfileIntervalCombinationDataPRO(sid)
                ' Index 0, the "select profile format" entry, also ends up here, so the converter
                ' refuses to run until a real format is chosen.
                Case Else
                    ErrorMessage = "Unhandled 'selectedIndex' (" & selectedIndexConformRulesComboBox & ") in frmAdvanded.PrepareProfileIntervalCombinationData"
                    Exit Select
            End Select
        End If

        If ErrorMessage = "" Then
            ' Combines the working rows to the 60-minute target using the rules in sid. The array
            ' it is handed is what is written to disk afterwards.
            CombineProfileIntervalsX(sourceProfieData, targetInterval, sid, intervalCombinationData, ConversionMessages)
        End If

        If ErrorMessage = "" Then
            ' For the friendly format, this puts back the six leading lines that were removed
            ' before combining. Combined rows from index 1 move up by five; for example, 3 rows
            ' are resized to 8, and rows 1 and 2 land at 6 and 7. Slots 0 to 5 are then
            ' overwritten with the original lines, so combined row 0 is replaced and the first
            ' original line gets the interval note.
            If selectedIndexConformRulesComboBox = 2 Then
                Array.Resize(intervalCombinationData, intervalCombinationData.Length + 5)
                For idxReplace = intervalCombinationData.Length - 1 To 6 Step -1
                    intervalCombinationData(idxReplace) = intervalCombinationData(idxReplace - 5)
                Next
                For idxReplace = 0 To 5
                    intervalCombinationData(idxReplace) = sourceRulesData(idxReplace)
                    If idxReplace = 0 Then intervalCombinationData(idxReplace) &= " - interval conformed to " & targetInterval & " minutes"
                Next

            End If
        End If


        If ErrorMessage = "" Then
            ' A write failure, such as a locked file or a missing folder, is turned into
            ' ErrorMessage, so the caller receives False instead of an exception.
            Try
                ' Save combined profile data
                IO.File.WriteAllLines(combinedDataPath, intervalCombinationData)
            Catch ex As Exception
                ErrorMessage = "Failed to save combined data: " & ex.Message
            End Try
        End If


        Return ErrorMessage = ""
    End Function

#End Region

#Region "    Extras  "

    ''' <summary>
    ''' Sizes the tabs, console, command box and file list from their own Left and Top margins. For
    ''' example, with Tabs.Left at 8, the tab control is the form width minus 24. Minimized windows
    ''' are skipped, and On Error Resume Next drops any size the controls reject.
    ''' </summary>
    Private Sub frmAdvanced_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        On Error Resume Next
        With Me.Tabs
            .Width = Me.Width - (.Left * 3)
            .Height = Me.Height - (.Top * 2) - (.Left * 4)
        End With
        With Me.txtConsole
            .Width = Me.Tabs.Width - (.Left * 2)
            .Height = Me.Tabs.Height - (.Left * 2) - (.Top * 4) - Me.txtCommand.Height
        End With
        With Me.txtCommand
            .Width = Me.txtConsole.Width
            .Top = Me.txtConsole.Top + Me.txtConsole.Height
        End With
        With Me.lvFiles
            .Width = Me.Tabs.Width - (.Left * 2)
            .Height = Me.Tabs.Height - .Top - (.Left * 4)
        End With
    End Sub

    Private Sub txtCommand_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCommand.KeyUp
        If e.KeyCode = Keys.Enter Then
            Me.SendText(Me.txtCommand.Text)
            Me.txtCommand.Focus()
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape sends the typed text followed by the ESC character instead of a carriage
            ' return.
            Me.SendText(Me.txtCommand.Text, Chr(27))
            Me.txtCommand.Focus()
        End If
    End Sub

    ''' <summary>
    ''' CLR and CLS clear the console locally and never reach the device, so they work without a
    ''' connection. Both are three characters long, which is why the length test is greater than 2.
    ''' </summary>
    Private Sub SendText(ByVal txtCmd As String, Optional ByVal CommandConfirmationCharacter As String = vbCr)

        If txtCmd.Length > 2 Then
            If txtCmd.ToUpper = "CLR" Or txtCmd.ToUpper = "CLS" Then
                Me.txtCommand.Text = ""
                Me.txtConsole.Text = ""
                Me.txtCommand.Focus()
                Exit Sub
            End If
        End If

        If Not IsRunningOk() Then Exit Sub

        If txtCmd <> "" Then

            ' The timer and input box are turned off while the command is in flight, so the timer
            ' cannot poll the comm stream during the send, and the user cannot start a second
            ' command.
            Me.tmrRefresh.Enabled = False
            Me.txtCommand.Enabled = False
            Me.txtCommand.Text = "Please wait..."
            Dim ret As String
            ' The two calls differ only in the second argument and in the string passed after the
            ' confirmation character. The ESC path passes an empty string, and the Enter path
            ' passes a newline followed by ">".
            If CommandConfirmationCharacter = Chr(27) Then
                ret = VDSDevice.SendCommand(txtCmd, True, False, False, True, True, False, CommandConfirmationCharacter, "", 0.0F, False)
            Else
                ret = VDSDevice.SendCommand(txtCmd, False, False, False, True, True, False, CommandConfirmationCharacter, vbNewLine & ">", 0.0F, False)

            End If
            Me.txtCommand.Text = ""
            Me.AppendConsole("SENT", ret)
            Me.txtCommand.Enabled = True
            Me.tmrRefresh.Enabled = True
        Else

        End If

    End Sub

    ''' <summary>
    ''' With a header, the data goes on its own lines under a bracketed label. Without one, raw data
    ''' is appended as is, and empty data adds nothing. The caret is then moved to the end and
    ''' scrolled to, so the newest output stays in view.
    ''' </summary>
    Private Sub AppendConsole(ByVal header As String, ByVal data As String)
        If header.Length > 0 Then
            Me.txtConsole.Text &= vbNewLine & "[" & header & "]" & vbNewLine & data
        Else
            If data.Length > 0 Then Me.txtConsole.Text &= data
        End If
        Me.txtConsole.Focus()
        Me.txtConsole.SelectionLength = 0
        Me.txtConsole.SelectionStart = Me.txtConsole.Text.Length
        Me.txtConsole.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Reads every device file into the list, one device call per file. The cancel flag is checked
    ''' on every pass and is set by the Cancel button or by closing the form.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Me.lvFiles.Items.Clear()
        IsFileExplorerCancelled = False

        If Not IsRunningOk() Then Exit Sub

        Me.btnRefresh.Enabled = False
        Me.btnCancel.Enabled = True
        Me.Text = "Loading files list..."
        Dim ls() As String = VDSDevice.DeviceFileList()
        ' Sorting makes the list order independent of the order the device returns names in.
        Array.Sort(ls)
        Dim i, n As Integer
        Dim curr As String
        Dim contents As String
        Dim lvi As ListViewItem

        For i = 0 To ls.Length - 1
            If IsFileExplorerCancelled Then Exit For
            curr = ls(i)
            If curr.Length > 0 Then
                ' Names starting with "^" or "@" are skipped, as are names that contain "--".
                ' Names containing "firmware" are also skipped, but only past the first character,
                ' because IndexOf > 0 lets a name that starts with "firmware" through.
                If curr.Substring(0, 1) = "^" Then Continue For
                If curr.Substring(0, 1) = "@" Then Continue For
                If curr.IndexOf("firmware") > 0 Then Continue For
                If curr.IndexOf("--") >= 0 Then Continue For
                ' The progress uses the one-based position: the 5th of 10 names shows "50.0%".
                Me.Text = "Loading File: " & curr & " (" & Format((i + 1) / ls.Length, "0.0%") & ")"
                If Not IsRunningOk() Then Exit For
                contents = ""
                n = VDSDevice.DeviceFileRead(contents, curr)
                If n < 1 Then contents = "!!! READ ERRROR !!!"
                ' CR and LF are stored as the literal text \r and \n, so each file fits on one
                ' list row. txtFileData_KeyUp reverses this before writing the file back.
                contents = contents.Replace(vbCr, "\r").Replace(vbLf, "\n")
                lvi = New ListViewItem(curr)
                lvi.SubItems.Add(contents)
                Me.lvFiles.Items.Add(lvi)
                lvi.Selected = True
                Me.lvFiles.Refresh()
            End If
        Next
        Me.btnRefresh.Enabled = True
        Me.btnCancel.Enabled = False
        Me.Text = STR_CAPTION
    End Sub

    ''' <summary>
    ''' The timer is off for the whole tick and re-enabled at the end, so ticks never overlap
    ''' however long the device calls take.
    ''' </summary>
    Private Sub tmrRefresh_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrRefresh.Tick
        Dim bDataReceived(-1) As Byte
        Me.tmrRefresh.Enabled = False

        Dim receivedRows(-1) As String

        If Me.Tabs.SelectedIndex = 3 And Me.Visible Then
            ' On the monitor tab, the text is copied from the buffer only after the receive
            ' handler has flagged new data. This keeps the textbox from being rewritten on every
            ' tick.
            If Me.MonitoredDataReceived Then
                Me.txtReceivedData.Text = Me.MonitoredDataText
                Me.txtReceivedData.SelectionStart = Me.MonitoredDataText.Length
                Me.txtReceivedData.SelectionLength = 0
                Me.txtReceivedData.ScrollToCaret()
                Me.MonitoredDataReceived = False
                Me.ExpectingData = False
            Else
                If Not VDSDevice Is Nothing Then
                    ' On the first tick with a device, the form binds to its comm stream and
                    ' speeds polling up to 10 ms. Bytes are only pulled while a reply is expected
                    ' and the device is not busy with its own command.
                    If Me.MonitoredCommStream Is Nothing Then
                        Me.MonitoredCommStream = VDSDevice.CommStream
                        Me.tmrRefresh.Interval = 10
                    End If
                    If Not Me.MonitoredCommStream Is Nothing Then
                        If Me.ExpectingData Then
                            If Not VDSDevice.IsBusy Then
                                Me.MonitoredCommStream.ReceiveBytes(bDataReceived)
                            End If
                        End If
                    End If
                Else
                    Me.MonitoredDataText = "No device connected"
                    ' The message is flagged for display only if the textbox does not already show
                    ' it, so the idle state does not repaint on each tick. The interval drops back
                    ' to 1000 ms only if it had been raised to 10.
                    Me.MonitoredDataReceived = Not (Me.txtReceivedData.Text = Me.MonitoredDataText)
                    Me.MonitoredCommStream = Nothing
                    If Me.tmrRefresh.Interval = 10 Then Me.tmrRefresh.Interval = 1000
                End If
            End If
        ElseIf Me.Tabs.SelectedIndex = 7 Then
            If Not Me.EmulatedModem Is Nothing Then
                If Me.EmulatedModem.HasNewData Then
                    Me.EmulatedModem.GetNewData(receivedRows)
                    With Me.txtFakeModemDataTransfer
                        .Text &= Join(receivedRows, vbNewLine) & vbNewLine
                        .SelectionStart = .Text.Length
                        .SelectionLength = 0
                        .ScrollToCaret()
                    End With
                End If
            End If
            ' Status changes from the emulated modem arrive as a flag that is cleared here before
            ' the display is updated.
            If EmulatedModemStatusChanged Then
                EmulatedModemStatusChanged = False
                UpdateEmulatedModemStatus()
            End If
        End If

        Me.tmrRefresh.Enabled = True
    End Sub

    Private Sub btnFMBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFMBrowse.Click
        OpenFMFile.Multiselect = False
        If OpenFMFile.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Me.txtFMFile.Text = OpenFMFile.FileName
        End If
    End Sub

    ''' <summary>
    ''' The firmware bytes are placed in NewFirmwareData for the uploader dialog to read. They are
    ''' cleared to an empty array once the dialog closes, so the file contents are not kept.
    ''' </summary>
    Private Sub btnFMInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFMInstall.Click
        If Me.txtFMFile.Text = "" Then
            MsgBox("Please select a firmware file for VDS3000.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If Not IO.File.Exists(Me.txtFMFile.Text) Then
            MsgBox("Could not file the following file:" & vbNewLine & Me.txtFMFile.Text, MsgBoxStyle.Critical)
            Exit Sub
        End If

        Try
            NewFirmwareData = IO.File.ReadAllBytes(Me.txtFMFile.Text)
        Catch ex As Exception
            MsgBox("Could not read the following file:" & vbNewLine & Me.txtFMFile.Text, MsgBoxStyle.Critical)
            Exit Sub
        End Try

        Call frmUploaderFirmware.ShowDialog(Me)

        Try
            ' Errors from disposing the dialog are ignored, so the firmware data is still cleared
            ' afterwards.
            frmUploaderFirmware.Dispose()
        Catch ex As Exception

        End Try
        NewFirmwareData = {}
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        IsFileExplorerCancelled = True
    End Sub

    Private Sub lvFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvFiles.SelectedIndexChanged
        ' SelectedItems(0) throws when the selection becomes empty, which also raises this event;
        ' the error is skipped and the text is left as it was.
        On Error Resume Next
        Me.txtFileData.Text = Me.lvFiles.SelectedItems(0).SubItems(1).Text
    End Sub

    ''' <summary>
    ''' On Enter, the device file is overwritten with the text held in the selected list row's
    ''' second column, after \r and \n are turned back into CR and LF.
    ''' </summary>
    Private Sub txtFileData_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFileData.KeyUp
        If e.KeyCode = Keys.Enter Then

            ' If no row is selected, the failed assignments are skipped and filename stays
            ' Nothing, so no write happens and the box is re-enabled.
            On Error Resume Next
            If Not IsRunningOk() Then Exit Sub
            Me.txtFileData.Enabled = False
            Dim filename As String = Me.lvFiles.SelectedItems(0).Text
            Dim filedata As String = Me.lvFiles.SelectedItems(0).SubItems(1).Text
            filedata = filedata.Replace("\r", vbCr).Replace("\n", vbLf)
            If Not filename Is Nothing Then
                If Not filedata Is Nothing Then
                    If VDSDevice.DeviceFileWrite(filedata, filename) < 1 Then
                        MsgBox("Error saving file data for file: " & filename, MsgBoxStyle.Critical)
                    Else
                        MsgBox("Saved data!")
                    End If
                End If
            End If
            Me.txtFileData.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Null characters are replaced with Chr(1) in the display buffer only. The log file gets the
    ''' data exactly as received.
    ''' </summary>
    Private Sub MonitoredCommStream_ActivityRecv(ByVal BytesRecv As Integer, ByRef Data As String) Handles MonitoredCommStream.ActivityRecv
        Me.MonitoredDataText &= Replace(Data, vbNullChar, Chr(1))
        If Not fsLogRX Is Nothing Then
            Me.DataLogged = True
            Me.fsLogRX.Write(Data)
        End If
        ' Keeps only the newest MaxLogBufferLength characters. With a limit of 1000 and 1200
        ' buffered, the oldest 200 are dropped.
        If Me.MonitoredDataText.Length > Me.MonitoredCommStream.MaxLogBufferLength Then
            Me.MonitoredDataText = Microsoft.VisualBasic.Right(MonitoredDataText, MonitoredCommStream.MaxLogBufferLength)
        End If
        ' Only sets the flag; the timer does the textbox update on its own thread.
        Me.MonitoredDataReceived = True
    End Sub

    Private Sub btnClearReceivedData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClearReceivedData.Click
        Me.txtReceivedData.Text = ""
        Me.MonitoredDataText = ""
        ' Raising the flag makes the next tick copy the now-empty buffer, so the monitor stays
        ' cleared.
        Me.MonitoredDataReceived = True
        Me.txtConsoleInput.Focus()
    End Sub

    Private Sub btnSaveBatchFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveBatchFiles.Click
        If Not VDSDevice Is Nothing Then
            If MsgBox("Are you sure you want to save all batch files from device onto local storage?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                If VDSDevice.SaveBatchFiles(PathBatchFiles) Then
                    MsgBox("Batch files successfully saved to:" & vbNewLine & PathBatchFiles)
                Else
                    MsgBox("Could not save batch files.", MsgBoxStyle.Critical)
                End If
            End If
        Else
            AppMsgBox("Connect to device first.", MsgBoxStyle.Exclamation, "")
        End If
        Exit Sub

    End Sub

    Private Sub btnCreateAllBatchFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCreateAllBatchFiles.Click

        If Not VDSDevice Is Nothing Then
            ' Creating batch files requires the file at PathBatchFiles, which the Save batch files
            ' button writes from the device.
            If IO.File.Exists(PathBatchFiles) Then
                If MsgBox("Are you sure you want to create all batch files on device from information stored locally?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    If VDSDevice.CreateBatchFiles(PathBatchFiles) Then
                        MsgBox("Batch files successfully created.")
                    Else
                        MsgBox("Could not create batch files.", MsgBoxStyle.Critical)
                    End If
                End If
            Else
                MsgBox("File containing batch files information was not found: " & vbNewLine & PathBatchFiles & vbNewLine & vbNewLine & "This file may be generated from the device by clicking 'Save batch files' button.")
            End If
        Else
            AppMsgBox("Connect to device first.", MsgBoxStyle.Exclamation, "")
        End If
        Exit Sub

    End Sub

    Private Sub btnFileUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFileUpload.Click
        Dim srcFileName As String = txtSrcFileName.Text
        Dim destFileName As String = txtDestFileName.Text
        ' Checks are made in a fixed order: device connected, source named, destination named,
        ' source file present, then user confirmation. Only the first failing check is reported.
        If Not VDSDevice Is Nothing Then
            If srcFileName.Length > 0 Then
                If destFileName.Length > 0 Then
                    If IO.File.Exists(srcFileName) Then
                        If AppMsgBox("Are you sure you want to upload file?" & vbNewLine & "Source: " & srcFileName & vbNewLine & "Destination: " & destFileName, MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes Then
                            VDSDevice.UploadFile(srcFileName, destFileName, ProgressUploader)
                        End If
                    Else
                        AppMsgBox("Source file not found.", MsgBoxStyle.Critical, "")
                    End If
                Else
                    AppMsgBox("Please specify name for destination file.", MsgBoxStyle.Exclamation, "")
                    txtDestFileName.Focus()
                End If
            Else
                AppMsgBox("Please specify source file", MsgBoxStyle.Exclamation, "")
                btnBrowse.Focus()
            End If
        Else
            AppMsgBox("Device must first be connected!", MsgBoxStyle.Critical, "")
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The CRC is recomputed whenever either its text or the line-ending choice changes, so the
    ''' result always reflects both inputs.
    ''' </summary>
    Private Sub txtCRC_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCRC.TextChanged
        RecalcCRC()
    End Sub

    Private Sub chkUseLinuxEOL_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseLinuxEOL.CheckedChanged
        RecalcCRC()
    End Sub
End Class
