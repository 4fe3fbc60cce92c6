''' <summary>
''' Lists every device found as a .dev file under PathSites in an editable grid, lets the user
''' change fields cell by cell and add devices, and writes the pending edits back to each device's
''' .dev and config.dat files and to the shared schedule records. On load, a linked list of heading
''' records defines each column's caption, field key, width and editing rules, and
''' PopulateDevicesSummaryTable builds one merged record per device from its files and schedule
''' entry. Double-click edits go through HandleItemEdit, which updates the merged record, paints the
''' cell red and appends a change-log entry via RegisterChange. SaveAllChanges later replays that
''' log per device, saves only files that changed and turns red cells blue; a non-empty log also
''' drives the close prompt and the Save menu item. The heading list, the list view columns and each
''' row's subitems are walked in step by index, so their order must match.
''' </summary>
Public Class frmDevicesSummary

    ''' <summary>
    ''' Form-wide state; each list member is a chain of CTextRecord reached through NextRecord, or
    ''' Nothing when empty.
    ''' </summary>
    Private GlobalData As StructDevicesSummaryGlobalData
    Private Structure StructDevicesSummaryGlobalData
        ''' <summary>
        ''' Column definitions, read by key: NAME (caption), FIELDNAME (key into the merged device
        ''' record), COLWDTH (pixels), FLAGS (space-separated edit flags), EDITLST (pipe-separated
        ''' pick list) and MSGEDIT (edit prompt). The N-th record here is the N-th column and the
        ''' N-th subitem of every row.
        ''' </summary>
        Dim HeadingTextRecords As CTextRecord
        ''' <summary>
        ''' One merged record per listed device, also held in its row's Tag, so an edit through
        ''' either path changes the same object; SaveAllChanges reads PATHROOT from it to find the
        ''' device's files.
        ''' </summary>
        Dim DeviceAllDataTextRecords As CTextRecord
        ''' <summary>
        ''' Pending edits, one entry per accepted change holding serial, field and new value;
        ''' Nothing means there is nothing to save, which the close prompt and the Save menu item
        ''' test.
        ''' </summary>
        Dim ChangeLogTextRecords As CTextRecord
        ''' <summary>
        ''' Set once a device folder is created so that FormClosed refreshes the sites list and the
        ''' main form's schedule summary.
        ''' </summary>
        Dim NewDeviceCreated As Boolean
    End Structure

    ''' <summary>
    ''' Cell colour for an edit that is logged but not yet written; HandleItemEdit also reads it
    ''' back to detect a cell that already holds a pending change.
    ''' </summary>
    Private COLOR_CHANGED As Color = Color.Red
    ''' <summary>
    ''' Colour that saved cells and a new device's serial cell take, so written values stay
    ''' distinguishable from untouched ones for the rest of the session.
    ''' </summary>
    Private COLOR_COMMITTED As Color = Color.Blue

    ''' <summary>
    ''' Flag tokens placed in a heading's FLAGS value, several joined by spaces, e.g. "INT +
    ''' &lt;&gt;0". HandleItemEdit picks the editor from the first matching flag; "+" and
    ''' "&lt;&gt;0" are only tested in the numeric branch.
    ''' </summary>
    Private Const FLAG_EDIT_TEXT As String = "ET"
    Private Const FLAG_EDIT_PASSWORD As String = "PWD"
    Private Const FLAG_EDIT_FLOAT As String = "FLOAT"
    Private Const FLAG_EDIT_INT As String = "INT"
    Private Const FLAG_EDIT_POSITIVE As String = "+"
    Private Const FLAG_EDIT_NON_ZERO As String = "<>0"
    Private Const FLAG_EDIT_PATH_TEMPLATE As String = "EPT"
    Private Const FLAG_EDIT_PROFILE_INTERVAL As String = "EPI"
    ''' <summary>
    ''' Display text for an empty profile template value; HandleItemEdit maps it back to "" before
    ''' editing.
    ''' </summary>
    Private Const STR_GLOBAL_FORMAT As String = "<Use global setting>"

    ''' <summary>
    ''' Builds the heading list first, then fills the grid; PopulateDevicesSummaryTable and every
    ''' row fill walk the headings, so this order is required.
    ''' </summary>
    Private Sub frmDevicesSummary_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim aCommPorts() As String
        ' Names of the serial ports currently present; when there are none, the Com port column
        ' falls back to free text instead of an empty pick list.
        aCommPorts = System.IO.Ports.SerialPort.GetPortNames


        Dim sDeviceTypes As String = ""
        Dim txtrecDeviceTypes As CTextRecord


        With GlobalData
            .HeadingTextRecords = Nothing
            .ChangeLogTextRecords = Nothing
            ' Keeps the form no wider than the primary screen's working area.
            If Me.Width > Screen.PrimaryScreen.WorkingArea.Width Then Me.Width = Screen.PrimaryScreen.WorkingArea.Width
            If .HeadingTextRecords Is Nothing Then
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Serial number"}, _
                     {"FIELDNAME", "SN|SERIALNUM"}, _
                     {"COLWDTH", "85"}} _
                )
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Modem number"}, _
                     {"FIELDNAME", "MODEMNUM"}, _
                     {"COLWDTH", "90"}, _
                     {"FLAGS", FLAG_EDIT_TEXT}} _
                )
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Modem init. string"}, _
                     {"FIELDNAME", "MODEMINIT"}, _
                     {"COLWDTH", "95"}, _
                     {"FLAGS", FLAG_EDIT_TEXT}} _
                )
                ' With ports COM1 and COM3 present, EDITLST becomes "COM1|COM3".
                If aCommPorts.Length > 0 Then
                    CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                        {{"NAME", "Com port"}, _
                         {"FIELDNAME", "COMMOD"}, _
                         {"COLWDTH", "60"}, _
                         {"EDITLST", Join(aCommPorts, "|")}} _
                    )
                Else
                    CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                        {{"NAME", "Com port"}, _
                         {"FIELDNAME", "COMMOD"}, _
                         {"COLWDTH", "60"}, _
                         {"FLAGS", FLAG_EDIT_TEXT}} _
                    )
                End If
                ' Builds the Device type pick list as "CODE:NAME" entries joined by "|" from
                ' DeviceTypeRecords; two records give e.g. "A:First|B:Second", and a record
                ' missing a key contributes an empty part.
                txtrecDeviceTypes = DeviceTypeRecords.NextRecord
                Do Until txtrecDeviceTypes Is Nothing
                    If sDeviceTypes.Length > 0 Then sDeviceTypes &= "|"
                    sDeviceTypes &= txtrecDeviceTypes.Value("CODE", "") & ":" & txtrecDeviceTypes.Value("NAME", "")
                    txtrecDeviceTypes = txtrecDeviceTypes.NextRecord
                Loop
                ' The field key here is the same "PWD" string used as a flag, and SaveAllChanges
                ' routes it to config.dat under that key. FLAGS "ET PWD" makes the column
                ' text-edited and masked.
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Password"}, _
                     {"FIELDNAME", FLAG_EDIT_PASSWORD}, _
                     {"COLWDTH", "70"}, _
                     {"FLAGS", "ET PWD"}} _
                )
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Schedule Profile"}, _
                     {"FIELDNAME", "P"}, _
                     {"COLWDTH", "90"}, _
                     {"EDITLST", "Y|N"}} _
                )
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Schedule Event"}, _
                     {"FIELDNAME", "E"}, _
                     {"COLWDTH", "90"}, _
                     {"EDITLST", "Y|N"}} _
                )
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Device type"}, _
                     {"FIELDNAME", "DEVTYPE|TYPE"}, _
                     {"COLWDTH", "70"}, _
                     {"EDITLST", sDeviceTypes}} _
                )
                ' The joined flags read "INT +", so the address must be a whole number of zero or
                ' more.
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Address"}, _
                     {"FIELDNAME", "ADDRSLV"}, _
                     {"COLWDTH", "55"}, _
                     {"FLAGS", Join(New String() {FLAG_EDIT_INT, "+"}, " ")}} _
                )
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Profile report template"}, _
                     {"FIELDNAME", "PATHTMPLTPROFILE"}, _
                     {"COLWDTH", "150"}, _
                     {"FLAGS", FLAG_EDIT_PATH_TEMPLATE}} _
                )
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Profile interval"}, _
                     {"FIELDNAME", "PROFINT"}, _
                     {"COLWDTH", "100"}, _
                     {"FLAGS", FLAG_EDIT_PROFILE_INTERVAL}} _
                )
                ' Profile days is not stored as such; it is computed from DATEPROFILE on load and
                ' converted back to a date on save.
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Profile days"}, _
                     {"FIELDNAME", "DAYSP"}, _
                     {"COLWDTH", "70"}, _
                     {"FLAGS", Join(New String() {FLAG_EDIT_INT, "+", FLAG_EDIT_NON_ZERO}, " ")}} _
                )
                ' MSGEDIT replaces the default "Enter new <name>" prompt shown when this column is
                ' edited.
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Special config (845's only)"}, _
                     {"FIELDNAME", "SPCFG"}, _
                     {"COLWDTH", "150"}, _
                     {"FLAGS", FLAG_EDIT_TEXT}, _
                     {"MSGEDIT", "Enter special config string (845's only)." & vbCrLf & _
                                 "(eg. INTBYTE=10,INTBRST=800,CNTBRST=10" & vbCrLf & vbCrLf & _
                                 "Valid identifiers: " & vbCrLf & _
                                 Join(New String() {"INTBYTE: Interval between each sent byte [ms]", _
                                                    "INTBRST: Interval between each sent packet when bursting [ms]", _
                                                    "CNTBRST: Max. times to send same packet before waiting for response" _
                                                   }, vbCrLf)}} _
                )
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Network hostname"}, _
                     {"FIELDNAME", "NETHOST"}, _
                     {"COLWDTH", "170"}, _
                     {"FLAGS", Join(New String() {FLAG_EDIT_TEXT}, " ")}} _
                )
                CTextRecord.Insert(.HeadingTextRecords).SetValues( _
                    {{"NAME", "Network port"}, _
                     {"FIELDNAME", "NETPORT"}, _
                     {"COLWDTH", "80"}, _
                     {"FLAGS", Join(New String() {FLAG_EDIT_INT, "+", FLAG_EDIT_NON_ZERO}, " ")}} _
                )
            End If
            ' Reset on each load so only devices added in this session trigger the refresh in
            ' FormClosed.
            .NewDeviceCreated = False
        End With

        'NOTE: Minimise data load by only loading deployed related data. 
        '(Any/All other data can be retrieved only if/when device is selected)
        Call PopulateDevicesSummaryTable()

    End Sub

    ''' <summary>
    ''' Asks about unsaved edits only when the change log holds entries; a Yes answer writes them
    ''' through SaveAllChanges, and setting e.Cancel keeps the form open with its edits intact.
    ''' </summary>
    Private Sub frmDevicesSummary_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If GlobalData.ChangeLogTextRecords IsNot Nothing Then
            Dim iMsgBoxResult As MsgBoxResult = AppMsgBox("Would you like to save all changes?", MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore, "")
            If iMsgBoxResult = MsgBoxResult.Yes Then
                Call SaveAllChanges()
            ElseIf iMsgBoxResult = MsgBoxResult.Cancel Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drops the heading and change lists; when a device was added, the sites list is reloaded and
    ''' the main form's schedule summary controls refreshed so the new device appears there too.
    ''' </summary>
    Private Sub frmDevicesSummary_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        With GlobalData
            .ChangeLogTextRecords = Nothing
            .HeadingTextRecords = Nothing
            If .NewDeviceCreated Then
                Call LoadSitesList()
                frmMain.UpdateScheduleTaskSummaryControls(True, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from disk: discards the merged records, clears columns and rows, recreates
    ''' columns from the heading list, then scans for devices. The change log is left as it is.
    ''' </summary>
    Public Sub PopulateDevicesSummaryTable()
        With lvDevices
            Dim txtrecHeading As CTextRecord
            Dim ch As ColumnHeader
            Dim iHeadingWdth As Integer = 200
            Dim sDeviceNumber As String
            Dim saDeviceFileNames() As String
            Dim sDeviceFile As String
            Dim sSerialNumber As String
            Dim sParentPath As String
            Dim sConfigFile As String
            Dim txtrecDev As CTextRecord
            Dim txtrecCfg As CTextRecord
            Dim txtrecAll As CTextRecord
            Dim txtrecSch As CTextRecord
            Dim dSiteDeployedDate As Date
            Dim iNumDaysProfile As Integer
            Dim ts As TimeSpan

            GlobalData.DeviceAllDataTextRecords = Nothing
            .Clear()

            txtrecHeading = GlobalData.HeadingTextRecords
            Do Until txtrecHeading Is Nothing
                ' The column's Name is the field key and its width comes from COLWDTH through Val,
                ' defaulting to 200 when the key is missing; Tag keeps the heading record.
                ch = .Columns.Add(txtrecHeading.Value("NAME", ""))
                ch.Name = txtrecHeading.Value("FIELDNAME", "")
                ch.Width = Val(txtrecHeading.Value("COLWDTH", iHeadingWdth.ToString))
                ch.Tag = txtrecHeading
                txtrecHeading = txtrecHeading.NextRecord
            Loop

            ' Every .dev file in any subfolder counts as a device; its folder is taken as the
            ' device root and must also hold config.dat.
            saDeviceFileNames = IO.Directory.GetFiles(PathSites, "*.dev", IO.SearchOption.AllDirectories)
            For Each sDeviceFile In saDeviceFileNames
                sParentPath = IO.Path.GetDirectoryName(sDeviceFile)
                sConfigFile = sParentPath & "\config.dat"
                txtrecDev = CTextRecord.LoadFile(sDeviceFile, True, True, False)
                ' A device is listed only when its .dev file loads with a non-blank serial and the
                ' sibling config.dat loads too; anything else is skipped without a message.
                If txtrecDev IsNot Nothing Then sSerialNumber = Trim(txtrecDev.Value("SN|SERIALNUM", "")) Else sSerialNumber = ""
                If sSerialNumber.Length > 0 Then
                    If txtrecDev IsNot Nothing Then
                        txtrecCfg = CTextRecord.LoadFile(sConfigFile, True, True, False)
                        If txtrecCfg IsNot Nothing Then
                            txtrecAll = New CTextRecord(True, True)
                            sDeviceNumber = txtrecDev.Value("SN|SERIALNUM", "")
                            'NOTE: Only _RELEVANT_ fieldnames are copied across
                            txtrecAll.CopyValues(txtrecDev, {"SN|SERIALNUM", "DEVTYPE|TYPE", "ADDRSLV"})
                            txtrecAll.CopyValues(txtrecCfg, {"MODEMNUM", "MODEMINIT", "COMMOD", FLAG_EDIT_PASSWORD, "PATHTMPLTPROFILE", "SPCFG", "PROFINT", "NETHOST", "NETPORT"})
                            ' PATHROOT is not a column; SaveAllChanges uses it to rebuild the .dev
                            ' and config.dat paths.
                            txtrecAll.SetValue("PATHROOT", sParentPath, "")

                            'NOTE: 13/04/2012 Schedule data now stored in LIVE data ONLY
                            txtrecSch = CTextRecord.Find(trScheduleDevices, "SN|SERIALNUM", sDeviceNumber)
                            ' Schedule flags come from the in-memory trScheduleDevices list
                            ' matched by serial, not from the device files.
                            txtrecAll.CopyValues(txtrecSch, {"P", "E"})
                            ' P and E are passed with the pairs 1 to Y and 0 to N, the form the
                            ' Y|N pick lists show and that SaveAllChanges turns back into 1 or 0.
                            txtrecAll.SubstituteValues({"P:1", "E:1"}, {{"1", "Y"}, {"0", "N"}})

                            ' Days of profile data, counted inclusively from the DATEPROFILE date
                            ' (a fixed default when missing) to today: a date 10 days ago gives
                            ' TotalDays 10 and a value of 11; today gives 1; a future date gives 0
                            ' or less and is raised to 1.
                            dSiteDeployedDate = DateParse(txtrecCfg.Value("DATEPROFILE", "01/01/2000"), Nothing)
                            ts = Now.Date.Subtract(dSiteDeployedDate.Date)
                            iNumDaysProfile = CInt(ts.TotalDays + 1)
                            If iNumDaysProfile < 1 Then iNumDaysProfile = 1
                            txtrecAll.SetValue("DAYSP", iNumDaysProfile.ToString, "")

                            ' Appended to the merged list and tied to a new row, so before
                            ' sorting, row order matches scan order.
                            CTextRecord.Insert(GlobalData.DeviceAllDataTextRecords, CTextRecord.EnumInsertionTypes.itLast, txtrecAll)
                            PopulateListViewItemWithAllDeviceData(.Items.Add(""), txtrecAll)
                        End If
                    End If
                End If
            Next
            ' The comparer is sized to the column count; header clicks later change which column
            ' it sorts by first.
            .ListViewItemSorter = New CComparerListView(.Columns.Count)
            .Sort()
        End With
    End Sub

    ''' <summary>
    ''' Fills one row's cells from a merged record in heading order. Fields named in
    ''' ChangedFieldNames are painted red, which AddNewDevice uses for values copied from another
    ''' device. Returns the same item so callers can keep working on it.
    ''' </summary>
    Private Function PopulateListViewItemWithAllDeviceData(ByVal ListViewItem As ListViewItem, ByVal DeviceAllDataTextRecord As CTextRecord, Optional ByVal ChangedFieldNames() As String = Nothing) As ListViewItem
        ' An empty array lets the IndexOf test below run without a null check.
        If ChangedFieldNames Is Nothing Then ReDim ChangedFieldNames(-1)
        Dim iColIndex As Integer
        Dim txtrecHead As CTextRecord

        iColIndex = 0
        With ListViewItem
            ' Without this, per-cell ForeColor would be ignored and the red and blue markers would
            ' not show.
            .UseItemStyleForSubItems = False
            ' HandleItemEdit reads this Tag back to find the record to update.
            .Tag = DeviceAllDataTextRecord
            txtrecHead = GlobalData.HeadingTextRecords
            Do Until txtrecHead Is Nothing
                ' A new item starts with one subitem, so each later column adds one blank subitem
                ' before its text is set.
                Do Until iColIndex < .SubItems.Count
                    .SubItems.Add("")
                Loop
                Dim aFieldName As String = txtrecHead.Value("FIELDNAME", "")
                Dim aFlags As String = txtrecHead.Value("FLAGS", "")
                With .SubItems(iColIndex)
                    .Text = ReturnDisplayTextFromFieldValue(aFieldName, DeviceAllDataTextRecord.Value(aFieldName, ""))
                    ' Masks by length, so a five-character password shows as "*****"; the real
                    ' value stays in the record.
                    If ReturnFlagState(aFlags, FLAG_EDIT_PASSWORD) Then .Text = StrDup(.Text.Length, "*")
                    If Array.IndexOf(ChangedFieldNames, aFieldName) > -1 Then
                        .ForeColor = COLOR_CHANGED
                    End If
                End With
                txtrecHead = txtrecHead.NextRecord
                iColIndex += 1
            Loop
        End With
        Return ListViewItem
    End Function

    ''' <summary>
    ''' Converts a stored field value to the text shown in its cell; fields other than the two below
    ''' pass through unchanged. IsPassword masks the result the same way the row fill does.
    ''' </summary>
    Private Function ReturnDisplayTextFromFieldValue(ByVal FieldName As String, ByVal FieldValue As String, Optional ByVal IsPassword As Boolean = False) As String
        Dim sReturnText = FieldValue
        Select Case FieldName
            ' Stored "" means the global setting and "0" means the device's own format; any other
            ' value is a template path shown through TrimFileExtension.
            Case "PATHTMPLTPROFILE"
                If FieldValue = "" Then
                    sReturnText = STR_GLOBAL_FORMAT
                ElseIf FieldValue = "0" Then
                    sReturnText = "Device format"
                Else
                    sReturnText = TrimFileExtension(FieldValue)
                End If
            Case "PROFINT"
                ' An empty interval is shown as DFV_PROFILE_INTERVAL_DEVICE; Val then CInt turn
                ' the text into the number ReturnProfileIntervalText describes.
                If FieldValue = "" Then FieldValue = DFV_PROFILE_INTERVAL_DEVICE
                sReturnText = ReturnProfileIntervalText(CInt(Val(FieldValue)))
        End Select
        If IsPassword Then
            sReturnText = StrDup(sReturnText.Length, "*")
        End If

        Return sReturnText
    End Function

    ''' <summary>
    ''' Pins the help label to the bottom edge and lets the list take the full width and all the
    ''' height above it.
    ''' </summary>
    Private Sub frmDevicesSummary_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        With lbHelp
            .Left = 0
            .Top = Me.ClientRectangle.Height - .Height
        End With
        With lvDevices
            .Left = 0
            .Width = Me.ClientRectangle.Width - .Left
            .Height = Me.ClientRectangle.Height - .Top - lbHelp.Height
        End With
    End Sub

    ''' <summary>
    ''' Copies one line per column, e.g. "Serial number=85", to the clipboard, in the same caption
    ''' and width pairs as the heading definitions.
    ''' </summary>
    Private Sub miDebugExportColumnWidths_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDebugExportColumnWidths.Click
        Dim ch As ColumnHeader
        Dim saClipboardText(-1) As String
        Dim sLine As String
        With lvDevices
            For Each ch In .Columns
                sLine = ch.Text & "=" & ch.Width.ToString
                AppendText(saClipboardText, sLine)
            Next
        End With
        Clipboard.Clear()
        Clipboard.SetText(Join(saClipboardText, vbCrLf))
    End Sub

    Private Sub lvDevices_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvDevices.ColumnClick
        With CType(sender, ListView)
            ' Makes the clicked column the top sort key and re-sorts; relies on the sorter
            ' installed by PopulateDevicesSummaryTable.
            CType(.ListViewItemSorter, CComparerListView).SetHighestSortPriority(e.Column)
            .Sort()
        End With
    End Sub

    Private Sub lvDevices_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvDevices.MouseDoubleClick
        Call HandleItemEdit()
    End Sub
    ''' <summary>
    ''' Edits the cell under the mouse. The hit column index is matched to a heading record by
    ''' walking the list, the heading's EDITLST and FLAGS choose the editor, and an accepted value
    ''' updates the cell, the merged record and the change log. Columns with neither EDITLST nor
    ''' FLAGS, such as Serial number, cannot be edited.
    ''' </summary>
    Private Sub HandleItemEdit()
        Dim liItem As ListViewItem = Nothing
        Dim lsItem As ListViewItem.ListViewSubItem = Nothing
        ' Uses the current mouse position, so it must run while the pointer is still over the
        ' double-clicked cell; -1 means no cell was hit.
        Dim iHitColIdx As Integer = ReturnListViewHitColumnIndex(lvDevices, MousePosition, liItem, lsItem)
        Dim sFlags As String = ""

        If iHitColIdx > -1 Then
            Dim txtrecHead As CTextRecord = GlobalData.HeadingTextRecords
            Dim iColIdx = 0
            ' Walks to the heading at the hit index; txtrecHead ends as Nothing if the index runs
            ' past the list.
            Do Until txtrecHead Is Nothing
                If iColIdx = iHitColIdx Then Exit Do
                txtrecHead = txtrecHead.NextRecord
                iColIdx += 1
            Loop
            Dim sFieldName As String
            If txtrecHead IsNot Nothing Then
                Dim txtrecAll As CTextRecord = liItem.Tag
                If txtrecAll IsNot Nothing Then
                    sFlags = txtrecHead.Value("FLAGS", "")
                    Dim sPromptList As String = txtrecHead.Value("EDITLST", "")
                    Dim sHeadInfTxt As String = txtrecHead.Value("NAME", "")
                    Dim sFieldVal As String
                    Dim bIsPassword As Boolean
                    If sFlags.Length > 0 Or sPromptList.Length > 0 Then
                        sFieldName = txtrecHead.Value("FIELDNAME", "")
                        bIsPassword = ReturnFlagState(sFlags, FLAG_EDIT_PASSWORD)
                        ' A password cell shows asterisks, so its current value is taken from the
                        ' record; other fields start from the cell's display text.
                        If bIsPassword Then
                            sFieldVal = txtrecAll.Value(sFieldName, "")
                        Else
                            sFieldVal = lsItem.Text
                        End If
                        Dim iMeterType As EnumGasMeterDeviceTypeConstants = ReturnDeviceTypeFromText(txtrecAll.Value("DEVTYPE|TYPE", ""))
                        Dim sSerialNumber As String = txtrecAll.Value("SN|SERIALNUM", "")
                        Dim sNewInt As Integer
                        Dim dNewNum As Double
                        Dim sNewVal As String = ""
                        Dim bChangeHasBeenMade As Boolean = False
                        Dim sEditMessage As String = txtrecHead.Value("MSGEDIT", "Enter new " & sHeadInfTxt)
                        ' The first true case wins, so a pick list takes priority over any flags;
                        ' flags matching no case leave bChangeHasBeenMade False.
                        Select Case True
                            Case sPromptList.Length > 0
                                bChangeHasBeenMade = frmGetInput.GetInputList(sPromptList, sNewVal, sFieldVal, sEditMessage, sHeadInfTxt)
                            Case ReturnFlagState(sFlags, FLAG_EDIT_TEXT)
                                bChangeHasBeenMade = frmGetInput.GetInputText(sNewVal, sFieldVal, sEditMessage, sHeadInfTxt, bIsPassword)
                            ' Numeric entry: Val reads the leading number, INT rounds it with
                            ' CInt, then "+" rejects negatives and "<>0" rejects zero. E.g. "12.6"
                            ' becomes 13 and is stored as "13"; "-4" with "+", or "0" with "<>0",
                            ' is dropped without a message.
                            Case ReturnFlagState(sFlags, FLAG_EDIT_FLOAT) OrElse ReturnFlagState(sFlags, FLAG_EDIT_INT)
                                If frmGetInput.GetInputText(sNewVal, sFieldVal, sEditMessage, sHeadInfTxt) Then
                                    bChangeHasBeenMade = True
                                    Try
                                        dNewNum = Val(sNewVal)
                                    Catch ex As Exception
                                        bChangeHasBeenMade = False
                                    End Try
                                    If bChangeHasBeenMade Then
                                        If ReturnFlagState(sFlags, FLAG_EDIT_INT) Then
                                            Try
                                                dNewNum = CInt(dNewNum)
                                            Catch ex As Exception
                                                bChangeHasBeenMade = False
                                            End Try
                                        End If
                                        'Special case: Check for positive/negative number if set
                                        If bChangeHasBeenMade Then
                                            If ReturnFlagState(sFlags, FLAG_EDIT_POSITIVE) AndAlso dNewNum < 0 Then bChangeHasBeenMade = False
                                            If ReturnFlagState(sFlags, FLAG_EDIT_NON_ZERO) AndAlso dNewNum = 0 Then bChangeHasBeenMade = False
                                        End If
                                        If bChangeHasBeenMade Then sNewVal = CStr(dNewNum)
                                    End If
                                End If
                            Case ReturnFlagState(sFlags, FLAG_EDIT_PATH_TEMPLATE)
                                ' Display text is mapped back to the stored values "0" and "" so
                                ' the list can preselect the current option.
                                If sFieldVal = "Device format" Then sFieldVal = "0"
                                If sFieldVal = STR_GLOBAL_FORMAT Then sFieldVal = ""
                                bChangeHasBeenMade = GetInputReportTemplateFile(sNewVal, sFieldVal, "Select profile data template file for device " & sSerialNumber, iMeterType)

                            Case ReturnFlagState(sFlags, FLAG_EDIT_PROFILE_INTERVAL)
                                If GetInputProfileInterval(EnumProfileIntervalCodes.SameAsDevice, CInt(Val(sFieldVal)), sNewInt) Then
                                    sNewVal = sNewInt.ToString
                                    bChangeHasBeenMade = True
                                End If
                        End Select
                        ' Applies the value when it differs, or when the cell is already red; in
                        ' the second case a new entry is logged too, and since SaveAllChanges
                        ' applies entries in log order, the later one wins.
                        If bChangeHasBeenMade And (sNewVal <> sFieldVal Or lsItem.ForeColor = COLOR_CHANGED) Then
                            lsItem.Text = ReturnDisplayTextFromFieldValue(sFieldName, sNewVal, bIsPassword)
                            lsItem.ForeColor = COLOR_CHANGED
                            txtrecAll.SetValue(sFieldName, sNewVal, "")
                            Call RegisterChange(sSerialNumber, sFieldName, sNewVal)
                            ' The Save menu item is enabled whenever the log holds entries.
                            miFileSaveAllChanges.Enabled = GlobalData.ChangeLogTextRecords IsNot Nothing
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Offers the global setting, the device format and each template path, each option as "stored
    ''' value:label", where a path's label is TrimFileExtension of that path. On acceptance NewText
    ''' receives the chosen stored value and True is returned.
    ''' </summary>
    Private Function GetInputReportTemplateFile(ByRef NewText As String, ByVal OriginalText As String, ByVal Message As String, ByVal DeviceType As EnumGasMeterDeviceTypeConstants) As Boolean
        Dim sTitle As String = ""
        Dim sErrorMessage As String = ""
        Dim sReportFilePath As String = ""
        Dim bChangeWasMade As Boolean = False
        Dim sOriginalText As String = OriginalText

        Dim saOptions() As String = {":" & STR_GLOBAL_FORMAT, _
                                     "0:Device format"}
        Dim saTemplatePaths() As String = ReturnTemplatePaths(True)
        Dim sPath As String
        Dim sText As String

        For Each sPath In saTemplatePaths
            sText = sPath & ":" & TrimFileExtension(sPath)
            AppendText(saOptions, sText, True)
        Next

        If frmGetInput.GetInputList(Join(saOptions, "|"), sReportFilePath, sOriginalText, "Select report template type for Profile data:") Then
            NewText = sReportFilePath
            bChangeWasMade = True
        End If

        Return bChangeWasMade
    End Function

    ''' <summary>
    ''' Adds one change-log entry; nothing reaches disk until SaveAllChanges, and repeated edits of
    ''' a field each keep their own entry.
    ''' </summary>
    Private Sub RegisterChange(ByVal DeviceSerialNumber As String, ByVal FieldName As String, ByVal NewFieldValue As String)
        Dim txtrec As New CTextRecord(True, True)
        txtrec.SetValues({{"SN|SERIALNUM", DeviceSerialNumber}, _
                          {"FIELDNAME", FieldName}, _
                          {"VAL", NewFieldValue}} _
        )
        ' itLast keeps entries in edit order, which SaveAllChanges relies on so that later values
        ' overwrite earlier ones.
        CTextRecord.Insert(GlobalData.ChangeLogTextRecords, CTextRecord.EnumInsertionTypes.itLast, txtrec)
    End Sub

    ''' <summary>
    ''' Writes the change log one device at a time. At the first unflagged entry for a serial it
    ''' gathers every entry for that serial, loads the .dev and config.dat once, applies the entries
    ''' in log order and flags each "Y" so later entries for that serial are skipped. Returns True
    ''' when no error text was gathered.
    ''' </summary>
    Private Function SaveAllChanges(Optional ByVal ErrorMessage As String = "") As Boolean
        Dim txtrecChange As CTextRecord = GlobalData.ChangeLogTextRecords
        Dim atxtrecDeviceChanges() As CTextRecord
        Dim txtrecDeviceChange As CTextRecord
        Dim sSerialNumber As String
        Dim iIndex As Integer
        Dim sCompletedFlagState As String = "Y"
        Dim sParentPath As String
        Dim sDeviceFile As String
        Dim sConfgFile As String
        Dim txtrecDevice As CTextRecord
        Dim txtrecConfig As CTextRecord
        Dim saErrorMessages(-1) As String
        Dim txtrecSchd As CTextRecord
        Dim txtrecAll As CTextRecord
        Dim sFieldName As String
        Dim sFieldVal As String
        Dim sMessage As String
        Dim txtrecLVItem As ListViewItem
        Dim txtrecLVSubItm As ListViewItem.ListViewSubItem
        Dim dNewProfDate As Date

        ErrorMessage = ""
        Do Until txtrecChange Is Nothing
            If txtrecChange.Value("FLAGS", "") <> sCompletedFlagState Then
                sSerialNumber = txtrecChange.Value("SN|SERIALNUM", "")
                atxtrecDeviceChanges = CTextRecord.FindAll(GlobalData.ChangeLogTextRecords, "SN|SERIALNUM", sSerialNumber)
                txtrecAll = CTextRecord.Find(GlobalData.DeviceAllDataTextRecords, "SN|SERIALNUM", sSerialNumber)
                ' The folder comes from the merged record's PATHROOT, while the .dev name is
                ' rebuilt as the serial plus ".dev".
                sParentPath = txtrecAll.Value("PATHROOT", "")
                sDeviceFile = sParentPath & "\" & sSerialNumber & ".dev"
                sConfgFile = sParentPath & "\config.dat"
                txtrecDevice = CTextRecord.LoadFile(sDeviceFile, False, False, False)
                If txtrecDevice IsNot Nothing Then
                    ' Clearing IsDirty here lets the tests after the loop save a file only when an
                    ' entry actually set one of its values.
                    txtrecDevice.IsDirty = False
                    txtrecConfig = CTextRecord.LoadFile(sConfgFile, False, False, False)
                    If txtrecConfig IsNot Nothing Then
                        txtrecConfig.IsDirty = False
                        For iIndex = 0 To atxtrecDeviceChanges.Length - 1

                            txtrecDeviceChange = atxtrecDeviceChanges(iIndex)
                            sFieldName = txtrecDeviceChange.Value("FIELDNAME", "")
                            sFieldVal = txtrecDeviceChange.Value("VAL", "")
                            sMessage = ""
                            ' Routes each field to the file it was read from in
                            ' PopulateDevicesSummaryTable; P and E go to the schedule record and
                            ' DAYSP to DATEPROFILE, and any other field is reported instead of
                            ' saved.
                            Select Case sFieldName
                                Case "SN|SERIALNUM", "DEVTYPE|TYPE", "ADDRSLV"
                                    txtrecDevice.SetValue(sFieldName, sFieldVal, sMessage)
                                Case "MODEMNUM", "MODEMINIT", "COMMOD", FLAG_EDIT_PASSWORD, "PATHTMPLTPROFILE", "PATHTMPLTEVENT", "SPCFG", "PROFINT", "NETHOST", "NETPORT"
                                    txtrecConfig.SetValue(sFieldName, sFieldVal, sMessage)
                                Case "P", "E"
                                    'NOTE:
                                    '   13/04/2012 Schedule data now stored in LIVE data ONLY
                                    txtrecSchd = CTextRecord.Find(trScheduleDevices, "SN|SERIALNUM", sSerialNumber, , True)

                                    ' Reverses the load-time mapping: "Y" stores "1" and any other
                                    ' value "0".
                                    If sFieldVal = "Y" Then
                                        sFieldVal = "1"
                                    Else
                                        sFieldVal = "0"
                                    End If
                                    If sFieldName = "P" Then sMessage = "1"
                                    If sFieldName = "E" Then sMessage = "1"
                                    txtrecSchd.SetValue(sFieldName, sFieldVal, sMessage)
                                Case "DAYSP"
                                    ' Inverse of the load calculation: 11 days gives today minus
                                    ' 10 days, written as DATEPROFILE; 1 day gives today.
                                    dNewProfDate = Now.Date.AddDays(1 - CInt(Val(sFieldVal)))
                                    sFieldVal = ReturnDateTimeText(dNewProfDate, "dd/MM/yyyy HH:mm", "<unknown>")
                                    txtrecConfig.SetValue("DATEPROFILE", sFieldVal, "")
                                Case Else
                                    sMessage = "Saving of field [" & sFieldName & "] not handled."
                                    AppendText(saErrorMessages, sMessage)
                            End Select
                            ' Flagged even when the field was not handled, so the outer loop does
                            ' not visit it again.
                            txtrecDeviceChange.SetValue("FLAGS", sCompletedFlagState, "")
                        Next
                        If txtrecDevice.IsDirty Then txtrecDevice.SaveFile(sDeviceFile)
                        If txtrecConfig.IsDirty Then txtrecConfig.SaveFile(sConfgFile)
                    Else
                        sMessage = "Config file could not be loaded for device: " & sSerialNumber
                        AppendText(saErrorMessages, sMessage)
                    End If
                Else
                    sMessage = "Device file could not be loaded for device: " & sSerialNumber
                    AppendText(saErrorMessages, sMessage)
                End If
            End If
            txtrecChange = txtrecChange.NextRecord
        Loop

        'NOTE: Make sure all DevicesTable items have default ForeColors
        For Each txtrecLVItem In lvDevices.Items
            For Each txtrecLVSubItm In txtrecLVItem.SubItems
                ' Only red cells change, so the blue marks saved values and untouched cells keep
                ' their colour.
                If txtrecLVSubItm.ForeColor = COLOR_CHANGED Then txtrecLVSubItm.ForeColor = COLOR_COMMITTED
            Next
        Next

        ' Clearing the log turns off the close prompt; failures for devices whose files did not
        ' load are listed in the message shown below.
        GlobalData.ChangeLogTextRecords = Nothing

        If saErrorMessages.Length > 0 Then ErrorMessage = Join(saErrorMessages, vbCrLf)
        If ErrorMessage.Length > 0 Then
            Call AppMsgBox(ErrorMessage, MsgBoxStyle.Critical)
        End If

        miFileSaveAllChanges.Enabled = False
        Return ErrorMessage.Length = 0
    End Function

    Private Sub miFileSaveAllChanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFileSaveAllChanges.Click
        Dim sErrorMessage As String = ""
        If GlobalData.ChangeLogTextRecords IsNot Nothing Then
            If MsgBox("Are you sure you want to save all changes?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' Confirms before saving; SaveAllChanges shows any error text itself.
                Call SaveAllChanges(sErrorMessage)
            End If
        End If
    End Sub

    Private Sub miFileClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miFileClose.Click
        Me.Close()
    End Sub

    Private Sub miDevicesAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDevicesAddNew.Click
        Call AddNewDevice()
    End Sub
    ''' <summary>
    ''' Creates a device folder named "SN" plus the serial under PathSites, holding a .dev file with
    ''' the serial and an empty type, a config.dat with empty port and modem fields and an empty
    ''' siteinfo.dat, then adds a row. Values from the selected device are copied in as pending
    ''' changes.
    ''' </summary>
    Private Sub AddNewDevice()
        Dim txtrecNew As CTextRecord
        Dim sParentPath As String = ""
        Dim sDeviceFolder As String = ""
        ' Static, so the entered serial survives between calls: after a failure the next call
        ' offers it again, and it is cleared only on success.
        Static sSerialNumber As String = ""
        Dim sDeviceFile As String
        Dim sConfgFile As String
        Dim sInfoFile As String
        Dim iMsgBoxResult As MsgBoxResult
        Dim sErrorMessage As String = ""
        Dim txtrecSave As CTextRecord
        Dim txtrecCfgs As CTextRecord
        Dim lvMain As ListView = lvDevices
        Dim liNew As ListViewItem
        Dim txtrecSelected As CTextRecord = Nothing
        Dim saCopiedValues(-1) As String

        With lvMain
            If .SelectedItems.Count > 0 Then
                txtrecSelected = .SelectedItems(0).Tag
                If txtrecSelected IsNot Nothing Then
                    ' With no remembered serial, the selected device's serial is the starting
                    ' text.
                    If sSerialNumber.Length = 0 Then sSerialNumber = txtrecSelected.Value("SN|SERIALNUM", "")
                End If
            End If
            ' Repeats while the user confirms input and the serial already belongs to a listed
            ' device; the loop ends after one attempt with an unused serial, or when input is
            ' cancelled.
            Do While frmGetInput.GetInputText(sSerialNumber, sSerialNumber, "Enter serial number for new device:", "New device", False)
                txtrecNew = CTextRecord.Find(GlobalData.DeviceAllDataTextRecords, "SN|SERIALNUM", Trim(sSerialNumber))
                If txtrecNew Is Nothing Then
                    iMsgBoxResult = MsgBoxResult.No
                    If iMsgBoxResult <> MsgBoxResult.Cancel Then
                        If iMsgBoxResult = MsgBoxResult.Yes Then
                            If Not frmSelectPath.SelectPath(PathSites, sParentPath, "Select parent path for device folder:") Then
                                iMsgBoxResult = MsgBoxResult.Cancel
                            End If
                        Else
                            ' The parent path becomes PathSites and the result is set to Yes so
                            ' the steps below run.
                            sParentPath = PathSites
                            iMsgBoxResult = MsgBoxResult.Yes
                        End If
                        If iMsgBoxResult = MsgBoxResult.Yes Then
                            If IO.Directory.Exists(sParentPath) Then
                                ' Serial 1234 gives folder "SN1234" holding "1234.dev",
                                ' "config.dat" and "siteinfo.dat".
                                sDeviceFolder = sParentPath & "\SN" & sSerialNumber
                                sDeviceFile = sDeviceFolder & "\" & sSerialNumber & ".dev"
                                sConfgFile = sDeviceFolder & "\config.dat"
                                sInfoFile = sDeviceFolder & "\siteinfo.dat"
                                Try
                                    Call IO.Directory.CreateDirectory(sDeviceFolder)
                                Catch ex As Exception
                                    sErrorMessage = "Failed to create device folder:" & vbCrLf & _
                                                    sDeviceFolder
                                    iMsgBoxResult = MsgBoxResult.Cancel
                                End Try

                                ' Files are created in the order device, config, siteinfo; each
                                ' failure deletes what earlier steps made, ignoring delete errors,
                                ' so the next scan finds no partial device.
                                If iMsgBoxResult = MsgBoxResult.Yes Then
                                    txtrecSave = New CTextRecord(False, False)
                                    txtrecSave.SetValues({{"DEVTYPE|TYPE", ""}, {"SN|SERIALNUM", sSerialNumber}})
                                    If txtrecSave.SaveFile(sDeviceFile) Then
                                        txtrecCfgs = New CTextRecord(False, False)
                                        txtrecCfgs.SetValues({{"COMMOD", ""}, {"MODEMNUM", ""}, {"MODEMINIT", ""}})
                                        If txtrecCfgs.SaveFile(sConfgFile) Then
                                            'NOTE: Finish with siteinfo file
                                            Try
                                                Call IO.File.WriteAllText(sInfoFile, "", AscEncoding)
                                            Catch ex As Exception
                                                sErrorMessage = "Failed to create siteinfo file:" & vbCrLf & _
                                                                sInfoFile
                                            End Try
                                            If sErrorMessage.Length = 0 Then
                                                txtrecNew = New CTextRecord
                                                ' Both schedule flags start as Y; with a selected
                                                ' device, its port, type, P, E, modem init, address,
                                                ' password and days are copied, and each differing
                                                ' value is logged through RegisterChange and painted
                                                ' red.
                                                txtrecNew.SetValues({{"SN|SERIALNUM", sSerialNumber}, {"PATHROOT", sDeviceFolder}, {"P", "Y"}, {"E", "Y"}})
                                                If txtrecSelected IsNot Nothing Then saCopiedValues = CopyDeviceDataValues(sSerialNumber, txtrecNew, txtrecSelected, {"COMMOD", "DEVTYPE|TYPE", "P", "E", "MODEMINIT", "ADDRSLV", FLAG_EDIT_PASSWORD, "DAYSP"})
                                                CTextRecord.Insert(GlobalData.DeviceAllDataTextRecords, CTextRecord.EnumInsertionTypes.itLast, txtrecNew)
                                                liNew = PopulateListViewItemWithAllDeviceData(.Items.Add(""), txtrecNew, saCopiedValues)
                                                With liNew
                                                    ' The serial cell is blue because the folder and
                                                    ' files already exist on disk.
                                                    .SubItems(0).ForeColor = COLOR_COMMITTED
                                                    .Selected = True
                                                    .EnsureVisible()
                                                End With
                                                sSerialNumber = ""
                                                GlobalData.NewDeviceCreated = True
                                            Else
                                                Try
                                                    IO.File.Delete(sDeviceFile)
                                                    IO.File.Delete(sConfgFile)
                                                    IO.Directory.Delete(sDeviceFolder)
                                                Catch ex As Exception

                                                End Try
                                            End If
                                        Else
                                            Try
                                                IO.File.Delete(sDeviceFile)
                                                IO.Directory.Delete(sDeviceFolder)
                                            Catch ex As Exception

                                            End Try
                                            sErrorMessage = "Could not save config data to file:" & vbCrLf & _
                                                            sConfgFile
                                        End If
                                    Else
                                        Try
                                            IO.Directory.Delete(sDeviceFolder)
                                        Catch ex As Exception

                                        End Try
                                        sErrorMessage = "Could not save device data to file:" & vbCrLf & _
                                                        sDeviceFile
                                    End If
                                End If
                            Else
                                sErrorMessage = "Folder not found:" & vbCrLf & _
                                                 sParentPath
                            End If
                        End If
                    End If
                    Exit Do
                Else
                    MsgBox("Serial number " & sSerialNumber & " is already used by another device.", MsgBoxStyle.Exclamation)
                End If
            Loop
        End With
        If sErrorMessage.Length > 0 Then Call AppMsgBox(sErrorMessage & vbCrLf & vbCrLf & "Failed to create new device", MsgBoxStyle.Critical)
    End Sub
    ''' <summary>
    ''' Copies each listed field from source to destination when the values differ, logs each copy
    ''' as a change for the serial and returns the copied field names. E.g. source COMMOD "COM3" and
    ''' an empty destination value give one change and return {"COMMOD"}; equal values are skipped.
    ''' Does nothing when either record is Nothing.
    ''' </summary>
    Private Function CopyDeviceDataValues(ByVal DeviceSerialNumber As String, ByVal DestinationTextRecord As CTextRecord, ByVal SourceTextRecord As CTextRecord, ByVal FieldNamesToCopy() As String) As String()
        Dim saChangesApplied(-1) As String
        Dim sFieldName As String
        Dim sSourceVal As String
        Dim sDestnVal As String
        If DestinationTextRecord IsNot Nothing And SourceTextRecord IsNot Nothing Then
            For Each sFieldName In FieldNamesToCopy
                sDestnVal = DestinationTextRecord.Value(sFieldName, "")
                sSourceVal = SourceTextRecord.Value(sFieldName, "")
                If sSourceVal <> sDestnVal Then
                    DestinationTextRecord.SetValue(sFieldName, sSourceVal, "")
                    RegisterChange(DeviceSerialNumber, sFieldName, sSourceVal)
                    AppendText(saChangesApplied, sFieldName)
                End If
            Next
        End If
        Return saChangesApplied
    End Function

    Private Sub miDevicesDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDevicesDelete.Click
        With lvDevices
            MsgBox("You must manually delete the device folder for it not to appear in Gas Explorer")
            If .SelectedItems.Count > 0 Then
                Call AppMsgBox("You want me to delete device: " & .SelectedItems(0).Text)
            Else
                Call AppMsgBox("Select a device to delete first", MsgBoxStyle.Exclamation)
            End If
        End With
    End Sub
End Class
