' Edits schedule groups and the assignment of devices to them, working on the trScheduleGroups and
' trScheduleDevices record chains walked through NextRecord. On load, the device count of each
' group is recomputed into its DEVCNT field, the group and device list views and the device-group
' combo box are filled, and each row's Tag holds its record so that edits write straight to it.
' Selecting a group copies its record into the schedule controls. User edits then register their
' control in ChangedScheduleGroupControls, which drives the save and restore buttons and the save
' prompt shown before switching group, adding a group or closing. Selection changes in both lists
' are deferred to Application.Idle, and device edits are written to every selected device, with
' group counts adjusted by signed tallies.
Imports VALRETEC.CTextRecord

Public Class frmSchedule

    ''' <summary>
    ''' Shown in the device group combo when the selected devices belong to different groups. It
    ''' also serves as the "leave the group alone" ID in
    ''' ApplyScheduleDeviceControlStatesToSelectedDevices.
    ''' </summary>
    Const GROUPS_MIXED = "<multiple>"
    ''' <summary>
    ''' Shown for a device whose group ID is empty, and held as combo item 0, whose ID in
    ''' strComboBoxGroupIDs is "".
    ''' </summary>
    Const GROUPS_NONE = "<not assigned>"
    ''' <summary>
    ''' Shown when a device has a group ID but no group record carries that ID.
    ''' </summary>
    Const GROUPS_UNKNOWN = "<unknown>"

    ''' <summary>
    ''' Record whose values are loaded into the schedule controls. While it is Nothing,
    ''' ScheduleDataControlChanged ignores edits, so nothing can be marked as pending.
    ''' </summary>
    Private trSelectedScheduleGroup As CTextRecord = Nothing

    ''' <summary>
    ''' Controls edited since the record was last loaded or saved; a non-empty array means there are
    ''' unsaved edits. The name and the checked-list fields are written back only when their control
    ''' is in here, so lists the user never touched keep their stored text.
    ''' </summary>
    Private ChangedScheduleGroupControls() As Control = {}

    ''' <summary>
    ''' True while controls are being filled from a record, so that the change events this raises
    ''' are not counted as user edits.
    ''' </summary>
    Private boolSynchronisingScheduleDataControls As Boolean = False
    ''' <summary>
    ''' These two flags show that an Application.Idle handler is already attached for that list, so
    ''' a burst of SelectedIndexChanged events attaches it only once.
    ''' </summary>
    Private boolSelectionChangedlvScheduleGroupsHandlerSet As Boolean = False
    Private boolSelectionChangedlvScheduleDevicesHandlerSet As Boolean = False
    ''' <summary>
    ''' Parallel to cbDeviceGroup.Items: index i holds the group ID for combo item i. Index 0 is ""
    ''' for GROUPS_NONE.
    ''' </summary>
    Private strComboBoxGroupIDs() As String = {}

    Private SchedulerSettingsTextRecord As CTextRecord
    ''' <summary>
    ''' Whether the gbSchedule detail panel is shown; RefreshForm sizes the form from it.
    ''' </summary>
    Private boolScheduleControlsVisible As Boolean = False
    ''' <summary>
    ''' Lets the first group selection open the detail panel automatically; it is cleared once that
    ''' has happened.
    ''' </summary>
    Private boolAutoShowScheduleControls As Boolean = True
    Private IndexDeviceColumn As Integer = -1

    ''' <summary>
    ''' Each value is a distinct bit, so UpdateScheduleDataControls can test a type against several
    ''' at once with And. Records store the type as the codes "1", "D", "W" and "M" instead.
    ''' </summary>
    Private Enum EnumRecurType As Integer
        eruOnce = 1
        eruDaily = 2
        eruWeekly = 4
        eruMonthly = 8
    End Enum

    ''' <summary>
    ''' Changing the frequency raises two events, one for the button that was unchecked and one for
    ''' the button that was checked, and each refreshes the visibility of the recurrence controls.
    ''' </summary>
    Private Sub rbFreqOnce_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbFreqOnce.CheckedChanged, rbFreqDaily.CheckedChanged, rbFreqWeekly.CheckedChanged, rbFreqMonthly.CheckedChanged
        UpdateScheduleDataControls()
    End Sub

    ''' <summary>
    ''' Derives which recurrence controls are shown or enabled from the radio buttons, the
    ''' month-type combo and the two check boxes, and enables save and restore only while edits are
    ''' pending. The static guard stops re-entry, because setting cbMonthType.SelectedIndex below
    ''' raises cbMonthType_SelectedIndexChanged, which calls back into this method.
    ''' </summary>
    Private Sub UpdateScheduleDataControls()
        Static boolUpdatingControls As Boolean = False
        Dim RecurType As EnumRecurType = EnumRecurType.eruOnce

        If Not boolUpdatingControls Then
            boolUpdatingControls = True
            ' The buttons are tested in order, and if none is checked the type stays at once.
            If rbFreqDaily.Checked Then
                RecurType = EnumRecurType.eruDaily
            ElseIf rbFreqWeekly.Checked Then
                RecurType = EnumRecurType.eruWeekly
            ElseIf rbFreqMonthly.Checked Then
                RecurType = EnumRecurType.eruMonthly
            End If
            gbRecur.Visible = RecurType <> EnumRecurType.eruOnce
            If RecurType And EnumRecurType.eruDaily Then
                lbRecurType.Text = "days"
            ElseIf RecurType And EnumRecurType.eruWeekly Then
                lbRecurType.Text = "weeks on:"
            End If
            ' The mask 2 Or 4 = 6 shows this label for daily and weekly. Monthly gives 8 And 6 =
            ' 0, so the label is hidden.
            lbRecur.Visible = RecurType And (EnumRecurType.eruDaily Or EnumRecurType.eruWeekly)
            txtRecurQtyDaily.Visible = RecurType And EnumRecurType.eruDaily
            txtRecurQtyWeekly.Visible = RecurType And EnumRecurType.eruWeekly
            lbRecurType.Visible = lbRecur.Visible
            clbWeekdays.Visible = RecurType = EnumRecurType.eruWeekly
            ' The weekday-in-month list needs monthly recurrence and month type 1, the "W"
            ' position of the "DW" code string used when loading and saving.
            clbWeekdaysInMonth.Visible = RecurType = EnumRecurType.eruMonthly And cbMonthType.SelectedIndex = 1
            lbMonths.Visible = RecurType And EnumRecurType.eruMonthly
            clbMonths.Visible = lbMonths.Visible
            cbMonthType.Visible = lbMonths.Visible
            ' When the month controls appear with no month type chosen, the first entry is
            ' selected so that exactly one of the dates list or the weeks list below becomes
            ' visible.
            If cbMonthType.Visible Then If cbMonthType.SelectedIndex = -1 Then cbMonthType.SelectedIndex = 0
            clbMonthDates.Visible = clbMonths.Visible And cbMonthType.SelectedIndex = 0
            clbWeeksInMonth.Visible = clbMonths.Visible And cbMonthType.SelectedIndex = 1
            ' A unit combo gets a default only when it holds exactly two entries and nothing is
            ' chosen. The same rule is applied to the spread-time unit below.
            If cbScheduleRepeatUnit.Items.Count = 2 And cbScheduleRepeatUnit.SelectedIndex < 0 Then cbScheduleRepeatUnit.SelectedIndex = 0
            txtScheduleRepeatPeriod.Enabled = chkSchedulerRepeat.Checked
            cbScheduleRepeatUnit.Enabled = chkSchedulerRepeat.Checked
            lbScheduleRepeat.Enabled = chkSchedulerRepeat.Checked
            txtScheduleRepeatCount.Enabled = chkSchedulerRepeat.Checked
            If cbScheduleSpreadTimeUnit.Items.Count = 2 And cbScheduleSpreadTimeUnit.SelectedIndex < 0 Then cbScheduleSpreadTimeUnit.SelectedIndex = 0
            txtScheduleSpreadTime.Enabled = chkScheduleSpreadTime.Checked
            cbScheduleSpreadTimeUnit.Enabled = chkScheduleSpreadTime.Checked
            lbScheduleSpreadTime.Enabled = chkScheduleSpreadTime.Checked
            ' The placeholder label appears only while the group list is empty.
            lbScheduleGroups.Visible = lvScheduleGroups.Items.Count = 0
            btnSaveScheduleData.Enabled = ChangedScheduleGroupControls.Length > 0
            btnRestoreScheduleData.Enabled = btnSaveScheduleData.Enabled
            boolUpdatingControls = False
        End If
    End Sub

    ''' <summary>
    ''' Counts the devices in each group by walking the device chain and keying on GID. Devices with
    ''' an empty GID are skipped, and groups without devices are absent from the result. For
    ''' example, GIDs "1", "1", "" and "3" give {"1": 2, "3": 1}.
    ''' </summary>
    Public Function ReturnTallyScheduledDevicesInGroup() As Dictionary(Of String, Integer)
        Dim trScheduleDevice As CTextRecord
        Dim strGroupID As String
        Dim ScheduledDevicesTally As New Dictionary(Of String, Integer)

        trScheduleDevice = trScheduleDevices
        Do Until trScheduleDevice Is Nothing
            strGroupID = trScheduleDevice.Value("GID")
            If strGroupID.Length > 0 Then
                With ScheduledDevicesTally
                    If Not (.ContainsKey(strGroupID)) Then .Item(strGroupID) = 0
                    .Item(strGroupID) += 1
                End With
            End If
            trScheduleDevice = trScheduleDevice.NextRecord
        Loop
        Return ScheduledDevicesTally
    End Function

    ''' <summary>
    ''' In absolute mode, DEVCNT becomes the tally, or "0" for a group missing from the tallies. In
    ''' relative mode, each tally is a signed delta added with IncrementValueInt, and absent groups
    ''' are left untouched. For example, relative {"2": -1, "5": 1} moves group 2 from 3 to 2 and
    ''' group 5 from 0 to 1. Tally keys with no matching group ID are ignored.
    ''' </summary>
    Private Sub ApplyDeviceTalliesToScheduleGroups(ByVal DeviceTallies As Dictionary(Of String, Integer), Optional ByVal TalliesAreAbsolute As Boolean = True)
        Dim trScheduleGroup As CTextRecord
        Dim strGroupID As String
        Dim intTally As Integer

        trScheduleGroup = trScheduleGroups
        Do Until trScheduleGroup Is Nothing
            strGroupID = trScheduleGroup.Value("ID")
            If DeviceTallies.TryGetValue(strGroupID, intTally) Then
                If TalliesAreAbsolute Then
                    trScheduleGroup.SetValue("DEVCNT", intTally.ToString)
                Else
                    trScheduleGroup.IncrementValueInt("DEVCNT", intTally)
                End If
            Else
                If TalliesAreAbsolute Then trScheduleGroup.SetValue("DEVCNT", "0", "0")
            End If
            trScheduleGroup = trScheduleGroup.NextRecord
        Loop
    End Sub

    ''' <summary>
    ''' Copies each group's DEVCNT into column 1 of its row, using the record held in the row's Tag.
    ''' It is run after relative tallies change the counts.
    ''' </summary>
    Private Sub SynchroniseScheduleGroupDeviceCounts()
        Dim ListViewItem As ListViewItem
        Dim trScheduleGroup As CTextRecord

        With lvScheduleGroups
            For Each ListViewItem In .Items
                trScheduleGroup = ListViewItem.Tag
                ListViewItem.SubItems(1).Text = trScheduleGroup.Value("DEVCNT", "0")
            Next
        End With
    End Sub

    ''' <summary>
    ''' Adds a device row with four columns in this order: serial, P as Y/N, E as Y/N, and group
    ''' name. Other code writes to SubItems 1 to 3 by these positions. A missing P or E field counts
    ''' as "1", so it shows Y. A Nothing record adds no row.
    ''' </summary>
    Private Sub ScheduleDevicesListViewAppend(ByVal ListView As ListView, ByVal TextRecord As CTextRecord)
        Dim ListViewItem As ListViewItem
        Dim strGroup As String

        If TextRecord IsNot Nothing Then
            ListViewItem = ListView.Items.Add(TextRecord.Value("SN|SERIALNUM"))
            ListViewItem.SubItems.Add(IIf(TextRecord.Value("P", "1") = "1", "Y", "N"))
            ListViewItem.SubItems.Add(IIf(TextRecord.Value("E", "1") = "1", "Y", "N"))
            strGroup = ReturnScheduleGroupName(TextRecord.Value("GID"))
            ListViewItem.SubItems.Add(strGroup)
            ListViewItem.Tag = TextRecord
        End If
    End Sub

    ''' <summary>
    ''' Resolves a group ID for display in three ways. An empty ID gives GROUPS_NONE, an ID with no
    ''' matching group gives GROUPS_UNKNOWN, and a match gives that group's NAME. For example, "7"
    ''' with no group 7 gives GROUPS_UNKNOWN.
    ''' </summary>
    Private Function ReturnScheduleGroupName(ByVal ScheduleGroupID As String) As String
        Dim trScheduleGroup As CTextRecord
        Dim strScheduleGroupName As String

        strScheduleGroupName = GROUPS_NONE

        If ScheduleGroupID <> Nothing AndAlso ScheduleGroupID.Length > 0 Then

            strScheduleGroupName = GROUPS_UNKNOWN

            If trScheduleGroups IsNot Nothing Then
                trScheduleGroup = Find(trScheduleGroups, "ID", ScheduleGroupID)
                If trScheduleGroup IsNot Nothing Then strScheduleGroupName = trScheduleGroup.Value("NAME")
            End If

        End If

        Return strScheduleGroupName
    End Function

    ''' <summary>
    ''' Adds a row with three blank columns, tags it, and fills it through
    ''' SynchroniseScheduleGroupListViewItem, passing the row so that no search is needed. With
    ''' FocusOnRecentlyAppended, the new row becomes the only selection, is highlighted and scrolled
    ''' into view. That raises SelectedIndexChanged, which schedules the idle selection handler.
    ''' </summary>
    Private Sub ScheduleGroupListViewAppend(ByVal ListView As ListView, ByVal TextRecord As CTextRecord, Optional ByVal FocusOnRecentlyAppended As Boolean = False)
        Dim ListViewItem As ListViewItem

        If TextRecord IsNot Nothing Then
            ListViewItem = ListView.Items.Add("")
            ListViewItem.SubItems.Add("")
            ListViewItem.SubItems.Add("")
            ListViewItem.Tag = TextRecord
            SynchroniseScheduleGroupListViewItem(TextRecord, ListViewItem)
            If FocusOnRecentlyAppended Then
                ListView.SelectedItems.Clear()
                ListViewItem.Selected = True
                ListViewItem.BackColor = colorBackgroundSelectedItem
                ListViewItem.Focused = True
                ListViewItem.EnsureVisible()
            End If
        End If
    End Sub

    Private Sub cbMonthType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbMonthType.SelectedIndexChanged
        UpdateScheduleDataControls()
    End Sub

    ''' <summary>
    ''' Once the form has closed, the main form's schedule summary controls are refreshed.
    ''' </summary>
    Private Sub frmSchedule_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        frmMain.UpdateScheduleTaskSummaryControls(False, True)
    End Sub

    ''' <summary>
    ''' Cancel in the save prompt keeps the form open. When no edits are pending,
    ''' CheckScheduleRequiresSaving returns its default Yes, so SaveScheduleData runs on every close
    ''' that is not cancelled.
    ''' </summary>
    Private Sub frmSchedule_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Response As MsgBoxResult = CheckScheduleRequiresSaving()

        If Response = vbCancel Then
            e.Cancel = True
        ElseIf Response = vbYes Then
            SaveScheduleData()
        End If
    End Sub

    ''' <summary>
    ''' The order matters. Device counts are recomputed before the lists are filled so that the
    ''' count column is right. The combo follows the group list, and the sorters are attached before
    ''' any column click can reach HandleColumnClick. The detail panel is then collapsed.
    ''' </summary>
    Private Sub frmSchedule_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim ScheduledDevicesTally As Dictionary(Of String, Integer)

        ScheduledDevicesTally = ReturnTallyScheduledDevicesInGroup()
        ' Absolute mode replaces any stored DEVCNT with the count taken from the device chain.
        ApplyDeviceTalliesToScheduleGroups(ScheduledDevicesTally, True)

        PopulateListViewFromTextRecords(lvScheduleGroups, trScheduleGroups, AddressOf ScheduleGroupListViewAppend)
        PopulateListViewFromTextRecords(lvScheduleDevices, trScheduleDevices, AddressOf ScheduleDevicesListViewAppend)
        PopulateScheduleGroupsComboBox()

        UpdateScheduleDataControls()

        ' HandleColumnClick casts ListViewItemSorter to CComparerListView, so both lists need a
        ' sorter of that type.
        lvScheduleGroups.ListViewItemSorter = New CComparerListView(lvScheduleGroups.Columns.Count)
        lvScheduleDevices.ListViewItemSorter = New CComparerListView(lvScheduleDevices.Columns.Count)

        ' In internal mode, the export button sits on the delete button's row, and the
        ' enable/disable and delete buttons share the remaining width. For example, Add.Right 100,
        ' Enable.Left 106 and Export.Left 306 give a gap of 6, a total of 194 and a width of 188.
        ' Each button becomes 94 wide, and delete is placed at 206, ending 6 short of the export
        ' button.
        If APP_MODE = APPMODES.INTERNAL Then
            btnExportToCUS.Visible = True
            btnExportToCUS.Top = btnScheduleGroupDelete.Top
            Dim intGapToFill As Integer = btnScheduleGroupEnableDisable.Left - btnScheduleGroupAdd.Right
            Dim intGapTotal As Integer = btnExportToCUS.Left - btnScheduleGroupEnableDisable.Left - intGapToFill
            Dim intButtonWidth As Integer = intGapTotal - intGapToFill
            btnScheduleGroupEnableDisable.Width = intButtonWidth \ 2
            btnScheduleGroupDelete.Width = btnScheduleGroupEnableDisable.Width
            btnScheduleGroupDelete.Left = btnScheduleGroupEnableDisable.Right + intGapToFill
        End If

        ' ForceUpdate makes RefreshForm run even though the panel flag is already False, so the
        ' form starts collapsed.
        SetScheduleDetailsVisibleState(False, True)
    End Sub

    ''' <summary>
    ''' Rebuilds the combo items and the parallel ID array from the group chain. Each Items.Add is
    ''' paired with one AppendText so that indexes stay aligned, starting with GROUPS_NONE at index
    ''' 0. Afterwards the device check boxes are resynchronised, which sets the combo text for the
    ''' current device selection.
    ''' </summary>
    Private Sub PopulateScheduleGroupsComboBox()
        Dim trScheduleGroup As CTextRecord
        Dim strSelectedGroupName As String

        trScheduleGroup = trScheduleGroups

        With cbDeviceGroup
            strSelectedGroupName = ""
            If .SelectedIndex > -1 Then strSelectedGroupName = .Text
            If strSelectedGroupName = "" Then strSelectedGroupName = GROUPS_NONE

            ReDim strComboBoxGroupIDs(-1)
            .Items.Clear()
            .Items.Add(GROUPS_NONE)
            AppendText(strComboBoxGroupIDs, "", True)
            Do Until trScheduleGroup Is Nothing
                .Items.Add(trScheduleGroup.Value("NAME"))
                AppendText(strComboBoxGroupIDs, trScheduleGroup.Value("ID"), True)
                trScheduleGroup = trScheduleGroup.NextRecord
            Loop
        End With

        SynchroniseScheduleDeviceCheckBoxControls()
    End Sub

    ''' <summary>
    ''' Each check box enables or disables its own value and unit controls through
    ''' UpdateScheduleDataControls.
    ''' </summary>
    Private Sub chkSchedulerRepeat_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkSchedulerRepeat.CheckedChanged, chkScheduleSpreadTime.CheckedChanged
        UpdateScheduleDataControls()
    End Sub

    ''' <summary>
    ''' The prompt comes first, so Cancel aborts before any group is created.
    ''' trSelectedScheduleGroup is set directly, so when the deferred selection handler later sees
    ''' the new row selected, it finds the same record and does not prompt again.
    ''' </summary>
    Private Sub btnScheduleGroupAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnScheduleGroupAdd.Click
        If CheckScheduleRequiresSaving() = vbCancel Then Exit Sub
        trSelectedScheduleGroup = AddNewScheduleGroup()
        ScheduleGroupListViewAppend(lvScheduleGroups, trSelectedScheduleGroup, True)
        PopulateScheduleGroupsComboBox()
        SynchroniseScheduleGroupFormControls(trSelectedScheduleGroup)
    End Sub

    ''' <summary>
    ''' Appends a group with a new ID, a default name such as "ScheduleGroup4" for ID "4", RTYPE "1"
    ''' (once) and blank repeat fields. When the chain was empty, its head is set from the new
    ''' record's FirstRecord.
    ''' </summary>
    Public Function AddNewScheduleGroup() As CTextRecord
        Dim strID As String, strName As String

        strID = ReturnUniqueScheduleGroupID()
        AddNewScheduleGroup = Insert(trScheduleGroups, EnumInsertionTypes.itLast)
        AddNewScheduleGroup.SetOmitFields(True, True)
        If trScheduleGroups Is Nothing Then trScheduleGroups = AddNewScheduleGroup.FirstRecord
        strName = "ScheduleGroup" & strID
        AddNewScheduleGroup.SetValues(New String(,) {{"ID", strID}, {"NAME", strName}, {"RTYPE", "1"}, {"RCD", ""}, {"RCW", ""}, {"RPTP", ""}, {"RPTCNT", ""}, {"CONPM", ""}})
    End Function

    ''' <summary>
    ''' -1 means the counter has not been set yet. The first call seeds it from the largest existing
    ''' ID plus one, and later calls only increment it, so IDs freed by deletion are not reused
    ''' while the form lives. For example, existing IDs 1, 2 and 5 give "6" and then "7".
    ''' </summary>
    Private intUniqueScheduleGroupID As Integer = -1
    Public Function ReturnUniqueScheduleGroupID() As String

        If intUniqueScheduleGroupID = -1 Then
            intUniqueScheduleGroupID = ReturnMaxInt(trScheduleGroups, "ID", intUniqueScheduleGroupID) + 1
        Else
            intUniqueScheduleGroupID += 1
        End If

        Return intUniqueScheduleGroupID.ToString
    End Function

    ''' <summary>
    ''' After a rename, this updates column 3 of every device row whose record carries the group's
    ''' ID.
    ''' </summary>
    Public Sub SynchroniseScheduleDevicesGroupNames(ByVal ScheduleGroupTextRecord As CTextRecord)
        Dim ListViewItem As ListViewItem
        Dim trSchedulerDevice As CTextRecord
        Dim strGroupID As String, strGroupName As String

        If ScheduleGroupTextRecord IsNot Nothing Then
            strGroupID = ScheduleGroupTextRecord.Value("ID")
            strGroupName = ScheduleGroupTextRecord.Value("NAME")

            With lvScheduleDevices
                For Each ListViewItem In .Items
                    trSchedulerDevice = ListViewItem.Tag
                    If trSchedulerDevice.Value("GID") = strGroupID Then ListViewItem.SubItems(3).Text = strGroupName
                Next
            End With
        End If
    End Sub
    ''' <summary>
    ''' Finds the combo entry through the parallel ID array and replaces its text with the group's
    ''' current name. A record whose ID is not in the array changes nothing.
    ''' </summary>
    Public Sub SynchroniseScheduleGroupComboBoxItem(ByVal ScheduleGroupTextRecord As CTextRecord)
        Dim i As Integer
        Dim strGroupID As String = ""

        With cbDeviceGroup
            If ScheduleGroupTextRecord IsNot Nothing Then
                strGroupID = ScheduleGroupTextRecord.Value("ID")
                For i = 0 To strComboBoxGroupIDs.Length - 1
                    If strComboBoxGroupIDs(i) = strGroupID Then
                        .Items(i) = ScheduleGroupTextRecord.Value("NAME")
                        Exit For
                    End If
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Either the record or the row may be given. A missing record is taken from the row's Tag, and
    ''' a missing row is found by comparing each Tag with the record by reference. The row then gets
    ''' the name, the device count and the next run time. Only the first date returned for the
    ''' window from now to 100 years ahead is shown, or "&lt;never&gt;" if none is returned.
    ''' </summary>
    Private Sub SynchroniseScheduleGroupListViewItem(ByVal ScheduleGroupTextRecord As CTextRecord, Optional ByVal ListViewItem As ListViewItem = Nothing)
        Dim i As Integer, trScheduleGroup As CTextRecord
        Dim strNextScheduledDate As String = ""

        If ListViewItem IsNot Nothing And ScheduleGroupTextRecord Is Nothing Then ScheduleGroupTextRecord = ListViewItem.Tag

        If ScheduleGroupTextRecord IsNot Nothing Then
            If ListViewItem Is Nothing Then
                With lvScheduleGroups
                    For i = 0 To .Items.Count - 1
                        trScheduleGroup = .Items(i).Tag
                        If trScheduleGroup Is ScheduleGroupTextRecord Then
                            ListViewItem = .Items(i)
                            Exit For
                        End If
                    Next
                End With
            End If
            If ListViewItem IsNot Nothing Then
                With ListViewItem
                    .SubItems(0).Text = ScheduleGroupTextRecord.Value("NAME")
                    .SubItems(1).Text = ScheduleGroupTextRecord.Value("DEVCNT", "0")
                    ' A group with no ENBLD field counts as enabled.
                    If ScheduleGroupTextRecord.Value("ENBLD", "1") = "1" Then
                        Dim NextDates() As Date = ReturnScheduleTimes(ScheduleGroupTextRecord, Now, Now.AddYears(100), 1)
                        If NextDates.Length > 0 Then
                            strNextScheduledDate = ReturnRelativeDateText(NextDates(0))
                        Else
                            strNextScheduledDate = "<never>"
                        End If
                    Else
                        strNextScheduledDate = "<DISABLED>"
                    End If
                    .SubItems(2).Text = strNextScheduledDate
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads a record into the schedule controls with the synchronising flag set, so the resulting
    ''' change events are not registered as edits. It then empties ChangedScheduleGroupControls,
    ''' which means that loading or restoring discards any pending edits. With a Nothing record, the
    ''' controls keep their values, but pending edits are still cleared.
    ''' </summary>
    Private Sub SynchroniseScheduleGroupFormControls(ByVal TextRecord As CTextRecord, Optional ByVal AutoUpdateControls As Boolean = True)
        Dim RecurType As EnumRecurType = EnumRecurType.eruOnce
        Dim strDate As String = ""
        Dim strTime As String = ""

        If Not boolSynchronisingScheduleDataControls Then

            boolSynchronisingScheduleDataControls = True

            If TextRecord IsNot Nothing Then
                ' Missing date and time default to now, formatted as dd/MM/yyyy and HH:mm, the
                ' same forms SynchroniseScheduleGroupTextRecord writes, and the two parts are
                ' joined with a space before parsing.
                strDate = TextRecord.Value("DATE", Format(Now, "dd/MM/yyyy"))
                strTime = TextRecord.Value("TIME", Format(Now, "HH:mm"))
                Dim dtmDate As Date = DateParse(strDate & " " & strTime)
                dtpStartDate.Value = dtmDate
                dtpStartTime.Value = dtmDate
                ' An unrecognised RTYPE code leaves the radio buttons as they were.
                Select Case TextRecord.Value("RTYPE", "1")
                    Case "1" : RecurType = EnumRecurType.eruOnce : rbFreqOnce.Checked = True
                    Case "D" : RecurType = EnumRecurType.eruDaily : rbFreqDaily.Checked = True
                    Case "W" : RecurType = EnumRecurType.eruWeekly : rbFreqWeekly.Checked = True
                    Case "M" : RecurType = EnumRecurType.eruMonthly : rbFreqMonthly.Checked = True
                End Select
                txtScheduleGroupName.Text = TextRecord.Value("NAME")
                txtRecurQtyDaily.Text = TextRecord.Value("RCD", "1")
                txtRecurQtyWeekly.Text = TextRecord.Value("RCW", "1")
                ' Weekday and month lists are stored as comma-separated text and matched on the
                ' first three characters of each item. For example, an item "Monday" would match a
                ' stored "Mon".
                PopulateCheckedListBoxFromStringItems(clbWeekdays, TextRecord.Value("WDAYS"), , 3)
                ' "DW".IndexOf maps "D" to 0 (dates) and "W" to 1 (weekdays). Any other single
                ' letter gives -1, which clears the selection.
                cbMonthType.SelectedIndex = "DW".IndexOf(TextRecord.Value("MTYPE", "D"))
                PopulateCheckedListBoxFromStringItems(clbMonths, TextRecord.Value("MONTHS"), , 3)
                PopulateCheckedListBoxFromStringItems(clbMonthDates, TextRecord.Value("MDATES"))
                ' Weeks-in-month items are matched by position against the codes "1,2,3,4,L", so
                ' the fifth item stores "L" whatever its display text is.
                PopulateCheckedListBoxFromStringItems(clbWeeksInMonth, TextRecord.Value("MWKS"), , , "1,2,3,4,L")
                PopulateCheckedListBoxFromStringItems(clbWeekdaysInMonth, TextRecord.Value("MWDAYS"), , 3)
                Dim boolTempState As Boolean
                ' A leading "!" in the stored period means the option is off. For example, the
                ' default "!10min" shows 10 minutes, unchecked. The returned flag sets the enabled
                ' state straight away.
                boolTempState = PopulateControls_Check_Value_Unit(chkSchedulerRepeat, txtScheduleRepeatPeriod, cbScheduleRepeatUnit, TextRecord.Value("RPTP", "!10min"))
                txtScheduleRepeatCount.Text = TextRecord.Value("RPTCNT", "1")
                SetControlsEnabledState(New Control() {txtScheduleRepeatPeriod, cbScheduleRepeatUnit, lbScheduleRepeat, txtScheduleRepeatCount}, boolTempState)
                boolTempState = PopulateControls_Check_Value_Unit(chkScheduleSpreadTime, txtScheduleSpreadTime, cbScheduleSpreadTimeUnit, TextRecord.Value("CONPM", "!1min"))
                SetControlsEnabledState(New Control() {txtScheduleSpreadTime, cbScheduleSpreadTimeUnit, lbScheduleSpreadTime}, boolTempState)
            End If
            ' Clearing here, after every control has been set, drops any edit that was registered
            ' during loading.
            ReDim ChangedScheduleGroupControls(-1)
            If AutoUpdateControls Then UpdateScheduleDataControls()

            boolSynchronisingScheduleDataControls = False

        End If

    End Sub

    ''' <summary>
    ''' Writes the controls back into the record. Dates, times, recurrence type, counts, repeat,
    ''' spread and month type are always written, while the name and the checked lists are written
    ''' only if their control was edited. A rename also updates the group row, the combo entry and
    ''' the device rows. With AutoUpdateChangedState, pending edits are cleared and the save and
    ''' restore buttons are disabled.
    ''' </summary>
    Public Sub SynchroniseScheduleGroupTextRecord(ByVal TextRecord As CTextRecord, Optional ByVal AutoUpdateChangedState As Boolean = True)
        Dim RecurType As String = "1"

        If TextRecord IsNot Nothing Then
            If rbFreqOnce.Checked Then
                RecurType = "1"
            ElseIf rbFreqDaily.Checked Then
                RecurType = "D"
            ElseIf rbFreqWeekly.Checked Then
                RecurType = "W"
            ElseIf rbFreqMonthly.Checked Then
                RecurType = "M"
            End If
            ' ChangedScheduleGroupControls is only filled while a group is selected, so a name
            ' edit registered there belongs to the record being saved.
            If Array.IndexOf(ChangedScheduleGroupControls, txtScheduleGroupName) > -1 Then
                TextRecord.SetValue("NAME", txtScheduleGroupName.Text)
                SynchroniseScheduleGroupListViewItem(TextRecord)
                SynchroniseScheduleGroupComboBoxItem(TextRecord)
                SynchroniseScheduleDevicesGroupNames(TextRecord)
            End If
            TextRecord.SetValue("DATE", Format(dtpStartDate.Value, "dd/MM/yyyy"))
            TextRecord.SetValue("TIME", Format(dtpStartTime.Value, "HH:mm"))
            TextRecord.SetValue("RTYPE", RecurType)
            ' Val turns non-numeric text into 0 before ReturnBoundedValue is applied with 1.
            TextRecord.SetValue("RCD", ReturnBoundedValue(Val(txtRecurQtyDaily.Text), 1))
            TextRecord.SetValue("RCW", ReturnBoundedValue(Val(txtRecurQtyWeekly.Text), 1))
            If Array.IndexOf(ChangedScheduleGroupControls, clbWeekdays) > -1 Then TextRecord.SetValue("WDAYS", ReturnText_CheckedListBoxCheckedItems(clbWeekdays, , 3))
            If Array.IndexOf(ChangedScheduleGroupControls, clbWeekdaysInMonth) > -1 Then TextRecord.SetValue("MWDAYS", ReturnText_CheckedListBoxCheckedItems(clbWeekdaysInMonth, , 3))
            TextRecord.SetValue("RPTP", ReturnText_Enabled_Value_Unit(chkSchedulerRepeat, txtScheduleRepeatPeriod, cbScheduleRepeatUnit))
            TextRecord.SetValue("RPTCNT", ReturnBoundedValue(Val(txtScheduleRepeatCount.Text), 1))
            TextRecord.SetValue("CONPM", ReturnText_Enabled_Value_Unit(chkScheduleSpreadTime, txtScheduleSpreadTime, cbScheduleSpreadTimeUnit))
            ' GetChar is 1-based, so index 0 stores "D" and index 1 stores "W". This needs a
            ' selection in cbMonthType, because an index of -1 would pass 0.
            TextRecord.SetValue("MTYPE", GetChar("DW", cbMonthType.SelectedIndex + 1))
            If Array.IndexOf(ChangedScheduleGroupControls, clbMonths) > -1 Then TextRecord.SetValue("MONTHS", ReturnText_CheckedListBoxCheckedItems(clbMonths, , 3))
            ' Month dates are stored with their full item text, with no three-character cut.
            If Array.IndexOf(ChangedScheduleGroupControls, clbMonthDates) > -1 Then TextRecord.SetValue("MDATES", ReturnText_CheckedListBoxCheckedItems(clbMonthDates, , 0))
            If Array.IndexOf(ChangedScheduleGroupControls, clbWeeksInMonth) > -1 Then TextRecord.SetValue("MWKS", ReturnText_CheckedListBoxCheckedItems(clbWeeksInMonth, , 0, "1,2,3,4,L"))
        End If

        If AutoUpdateChangedState Then
            btnSaveScheduleData.Enabled = False
            btnRestoreScheduleData.Enabled = False
            ReDim ChangedScheduleGroupControls(-1)
        End If

    End Sub

    ''' <summary>
    ''' Builds the stored period text: "!" when the check box is off, then the value text, then a
    ''' unit code. For example, unchecked, "10" and "minutes" give "!10min", and checked, "2" and
    ''' "hours" give "2hr". Any other unit text adds no suffix.
    ''' </summary>
    Private Function ReturnText_Enabled_Value_Unit(ByVal EnabledCheckBox As CheckBox, ByVal ValueTextBox As TextBox, ByVal UnitComboBox As ComboBox) As String
        Dim Enabled As Boolean = False
        Dim strUnit As String = ""

        Select Case UnitComboBox.Text
            Case "hours" : strUnit = "hr"
            Case "minutes" : strUnit = "min"
        End Select
        If Not (EnabledCheckBox Is Nothing) Then Enabled = EnabledCheckBox.Checked
        Return IIf(Enabled, "", "!") & ValueTextBox.Text & strUnit
    End Function

    ''' <summary>
    ''' Checks each item whose text, or its mapped code, appears as a whole token in the delimited
    ''' string. Wrapping the string in delimiters, as in ",1,L,", stops "1" from matching inside
    ''' "11". If the map has a different number of entries than the list has items, a message is
    ''' shown and the item text is used instead.
    ''' </summary>
    Private Sub PopulateCheckedListBoxFromStringItems(ByVal CheckedListBox As CheckedListBox, ByVal StringItems As String, Optional ByVal Delimiter As String = ",", Optional ByVal MaxItemTextLength As Integer = 0, Optional ByVal ItemsMapText As String = "")
        Dim i As Integer, strCurrentText As String
        Dim arrMapItems As String() = Split(ItemsMapText, Delimiter)
        Dim boolIsMapped As Boolean = False

        If ItemsMapText.Length > 0 Then
            If arrMapItems.Length = CheckedListBox.Items.Count Then
                boolIsMapped = True
            Else
                MsgBox("Number of mapped items [" & ItemsMapText & "] must equal number of items in checked list box (" & CheckedListBox.Items.Count & ")", MsgBoxStyle.Critical)
            End If
        End If

        StringItems = Delimiter & StringItems & Delimiter
        For i = 0 To CheckedListBox.Items.Count - 1
            If boolIsMapped Then
                strCurrentText = arrMapItems(i)
            Else
                strCurrentText = CheckedListBox.GetItemText(CheckedListBox.Items(i))
            End If
            ' Truncation is applied to both item text and mapped codes, to match how the values
            ' were stored.
            If MaxItemTextLength > 0 Then strCurrentText = Strings.Left(strCurrentText, MaxItemTextLength)
            CheckedListBox.SetItemChecked(i, (InStr(StringItems, Delimiter & strCurrentText & Delimiter) <> 0))
        Next

    End Sub

    ''' <summary>
    ''' Splits stored period text into an enabled flag, a value and a unit, and spreads them over
    ''' the three controls, any of which may be Nothing. "min" or an empty unit becomes "minutes",
    ''' and "hr" becomes "hours". The enabled flag is returned so that the caller can enable the
    ''' related controls.
    ''' </summary>
    Private Function PopulateControls_Check_Value_Unit(ByVal EnabledCheckBox As CheckBox, ByVal ValueTextBox As TextBox, ByVal UnitComboBox As ComboBox, ByVal Text As String) As Boolean
        Dim Enabled As Boolean = False
        Dim strUnit As String = "", strValue As String = ""

        GetTimePeriodComponents(Text, Enabled, strValue, strUnit)
        If ValueTextBox IsNot Nothing Then ValueTextBox.Text = strValue
        If EnabledCheckBox IsNot Nothing Then EnabledCheckBox.Checked = Enabled

        If UnitComboBox IsNot Nothing Then
            If strUnit = "" Or strUnit = "min" Then strUnit = "minutes"
            If strUnit = "hr" Then strUnit = "hours"
            ' If assigning the unit text raises an exception, it is ignored and the combo keeps
            ' its previous text.
            Try
                UnitComboBox.Text = strUnit
            Catch ex As Exception
            End Try
        End If

        Return Enabled
    End Function

    ''' <summary>
    ''' Makes the clicked column the highest sort priority in the list's comparer and re-sorts the
    ''' list. It relies on Load having installed a CComparerListView.
    ''' </summary>
    Private Sub HandleColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvScheduleGroups.ColumnClick, lvScheduleDevices.ColumnClick
        Dim ListView As ListView = sender
        Dim comparer As CComparerListView

        comparer = CType(ListView.ListViewItemSorter, CComparerListView)
        comparer.SetHighestSortPriority(e.Column)
        ListView.Sort()
    End Sub

    ''' <summary>
    ''' Deselecting one row and selecting another raises several events. Deferring the work to
    ''' Application.Idle handles them in a single pass once the selection has settled.
    ''' </summary>
    Private Sub lvScheduleGroups_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lvScheduleGroups.SelectedIndexChanged
        If Not boolSelectionChangedlvScheduleGroupsHandlerSet Then
            boolSelectionChangedlvScheduleGroupsHandlerSet = True
            AddHandler Application.Idle, AddressOf lvScheduleGroups_SelectionChanged
        End If
    End Sub

    '
    ' Artificially delay processing of the selection change of the schedule groups listview so that UI selection events are batched up
    '
    Private Sub lvScheduleGroups_SelectionChanged(sender As System.Object, e As System.EventArgs)
        ' Detaches itself first, so it runs once per batch of events. The static row remembers
        ' which row was last highlighted so that its colour can be reset, and the static guard
        ' stops re-entry while a prompt or a reselection raises more events. For a newly selected
        ' group, the user may save pending edits or cancel the switch. The group's devices are
        ' then selected in the device list.
        Static SelectedListViewItem As ListViewItem = Nothing
        Static intSelectedIndex As Integer = -1
        Dim ListViewItem As ListViewItem = Nothing
        Dim SelectedScheduleGroupTextRecord As CTextRecord, response As MsgBoxResult = MsgBoxResult.Yes
        Dim intSelectedItemIndex As Integer = -1
        Dim strDeviceScheduleGroupIDs() As String = {}
        Dim SelectedTextRecord As CTextRecord, strExportGroupID As String
        Static boolIsProcessingStaticScope As Boolean = False

        boolSelectionChangedlvScheduleGroupsHandlerSet = False
        RemoveHandler Application.Idle, AddressOf lvScheduleGroups_SelectionChanged

        If Not boolIsProcessingStaticScope Then
            boolIsProcessingStaticScope = True
            With lvScheduleGroups
                If .SelectedItems.Count > 0 Then
                    ListViewItem = .SelectedItems(0)
                    intSelectedItemIndex = ListViewItem.Index
                    SelectedScheduleGroupTextRecord = ListViewItem.Tag
                    If Not (trSelectedScheduleGroup Is SelectedScheduleGroupTextRecord) Then
                        response = CheckScheduleRequiresSaving()
                        If response = vbCancel Then
                            ' Reselecting the previous group's row raises SelectedIndexChanged
                            ' again, so the list settles on the group that is still loaded in the
                            ' controls.
                            SelectScheduleGroupListViewItem(trSelectedScheduleGroup)
                        Else
                            trSelectedScheduleGroup = SelectedScheduleGroupTextRecord
                            SynchroniseScheduleGroupFormControls(trSelectedScheduleGroup)
                            ListViewItem.BackColor = colorBackgroundSelectedItem
                        End If
                        If SelectedScheduleGroupTextRecord IsNot Nothing Then strExportGroupID = SelectedScheduleGroupTextRecord.Value("ID")
                        SelectedTextRecord = trScheduleDevices
                        If SelectedScheduleGroupTextRecord IsNot Nothing Then
                            ' This runs whether or not the switch was cancelled, and it selects
                            ' every device whose GID equals the clicked group's ID.
                            strDeviceScheduleGroupIDs = ReturnScheduleGroupDeviceSerialNumbers(SelectedScheduleGroupTextRecord.Value("ID"))
                            SelectDevices(strDeviceScheduleGroupIDs)
                        End If
                    End If
                End If
                ' The previously highlighted row goes back to the list colour unless it is still
                ' the selected row. With nothing selected, ListViewItem stays Nothing, so the old
                ' highlight is cleared.
                If SelectedListViewItem IsNot Nothing Then
                    If Not (SelectedListViewItem Is ListViewItem) Then SelectedListViewItem.BackColor = lvScheduleGroups.BackColor
                End If
                SelectedListViewItem = ListViewItem
                intSelectedIndex = intSelectedItemIndex
            End With

            SynchroniseScheduleGroupEnableButton(trSelectedScheduleGroup)

            btnScheduleGroupDelete.Enabled = intSelectedItemIndex > -1
            btnExportToCUS.Enabled = btnScheduleGroupDelete.Enabled

            gbSchedule.Enabled = intSelectedItemIndex > -1
            ' The detail panel opens by itself only on the first selection, and later the user
            ' toggles it.
            If intSelectedItemIndex > -1 And boolAutoShowScheduleControls Then
                SetScheduleDetailsVisibleState(True)
                boolAutoShowScheduleControls = False
            End If
            btnShowHideSchedule.Enabled = intSelectedItemIndex > -1 Or boolScheduleControlsVisible

            boolIsProcessingStaticScope = False
        End If


    End Sub

    ''' <summary>
    ''' With no pending edits, this returns DefaultResponse without asking. With auto-save checked,
    ''' the dialog is skipped and DefaultResponse decides. Yes writes the controls into the selected
    ''' record and refreshes its row. No leaves both the record and the pending set untouched.
    ''' </summary>
    Public Function CheckScheduleRequiresSaving(Optional ByVal DefaultResponse As MsgBoxResult = MsgBoxResult.Yes) As MsgBoxResult
        Dim Response As MsgBoxResult = DefaultResponse

        If ChangedScheduleGroupControls.Length > 0 Then
            If Not chkAutoSave.Checked Then Response = MsgBox("Do you want to save the changes made to schedule group '" & trSelectedScheduleGroup.Value("NAME") & "'?", MsgBoxStyle.YesNoCancel)
            If Response = vbYes Then
                SynchroniseScheduleGroupTextRecord(trSelectedScheduleGroup)
                SynchroniseScheduleGroupListViewItem(trSelectedScheduleGroup)
            End If
        End If

        Return Response
    End Function

    ''' <summary>
    ''' Collects the serial numbers of all devices whose GID matches, in chain order, growing the
    ''' array one slot at a time. It returns an empty array when no device matches.
    ''' </summary>
    Private Function ReturnScheduleGroupDeviceSerialNumbers(ByVal GroupID As String) As String()
        Dim trMatchingDevices() As CTextRecord = FindAll(trScheduleDevices, "GID", GroupID)
        Dim trScheduleDevice As CTextRecord
        Dim strDeviceScheduleGroupIDs() As String = {}

        For Each trScheduleDevice In trMatchingDevices
            ReDim Preserve strDeviceScheduleGroupIDs(strDeviceScheduleGroupIDs.Length)
            strDeviceScheduleGroupIDs(strDeviceScheduleGroupIDs.Length - 1) = trScheduleDevice.Value("SN|SERIALNUM")
        Next

        Return strDeviceScheduleGroupIDs
    End Function

    ''' <summary>
    ''' A blank or whitespace-only name is put back to the stored name when the box is left, so a
    ''' group cannot be saved without a name.
    ''' </summary>
    Private Sub txtScheduleGroupName_Validated(sender As System.Object, e As System.EventArgs) Handles txtScheduleGroupName.Validated
        Dim txtControl As TextBox = sender

        If Trim(txtControl.Text).Length = 0 And trSelectedScheduleGroup IsNot Nothing Then
            txtControl.Text = trSelectedScheduleGroup.Value("NAME")
        End If
    End Sub

    ''' <summary>
    ''' Shared by the change events of every editable schedule control. It registers the sender as
    ''' edited and enables save and restore. Text boxes use Validated, which fires whenever focus
    ''' leaves the box, so tabbing through a field registers it even if its value is unchanged.
    ''' </summary>
    Private Sub ScheduleDataControlChanged(sender As System.Object, e As System.EventArgs) Handles txtScheduleGroupName.Validated, dtpStartDate.Validated, dtpStartTime.Validated, txtRecurQtyDaily.Validated, txtRecurQtyWeekly.Validated, clbWeekdays.SelectedIndexChanged, clbWeekdaysInMonth.SelectedIndexChanged, txtScheduleRepeatPeriod.Validated, cbScheduleRepeatUnit.SelectedIndexChanged, txtScheduleRepeatCount.Validated, txtScheduleSpreadTime.Validated, cbScheduleSpreadTimeUnit.SelectedIndexChanged, cbMonthType.SelectedIndexChanged, clbMonths.SelectedIndexChanged, clbMonthDates.SelectedIndexChanged, clbWeeksInMonth.SelectedIndexChanged, chkSchedulerRepeat.CheckedChanged, chkScheduleSpreadTime.CheckedChanged, rbFreqOnce.CheckedChanged, rbFreqDaily.CheckedChanged, rbFreqWeekly.CheckedChanged, rbFreqMonthly.CheckedChanged
        If Not boolSynchronisingScheduleDataControls And trSelectedScheduleGroup IsNot Nothing Then
            RegisterControl(ChangedScheduleGroupControls, sender)
            btnSaveScheduleData.Enabled = True
            btnRestoreScheduleData.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Writes the edits into the in-memory record, refreshes the row, and marks the main form's
    ''' summary as needing an update. Writing to file is left to SaveScheduleData.
    ''' </summary>
    Private Sub btnSaveScheduleData_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveScheduleData.Click
        SynchroniseScheduleGroupTextRecord(trSelectedScheduleGroup)
        SynchroniseScheduleGroupListViewItem(trSelectedScheduleGroup)
        frmMain.SetSummaryScheduledTasksDirty()
    End Sub

    ''' <summary>
    ''' After confirmation, the controls are reloaded from the record, which also drops the pending
    ''' edits.
    ''' </summary>
    Private Sub btnRestoreScheduleData_Click(sender As System.Object, e As System.EventArgs) Handles btnRestoreScheduleData.Click
        If trSelectedScheduleGroup IsNot Nothing Then
            If vbYes = MsgBox("Are you sure you want to restore the schedule data for '" & trSelectedScheduleGroup.Value("NAME") & "'?", MsgBoxStyle.YesNo) Then
                SynchroniseScheduleGroupFormControls(trSelectedScheduleGroup)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a group with a DEVCNT of 0 can be deleted, and the tallies keep that count current. The
    ''' neighbouring record, next or else previous, is taken before deleting so it can be selected
    ''' afterwards. The value returned by Delete becomes the chain head.
    ''' </summary>
    Private Sub btnScheduleGroupDelete_Click(sender As System.Object, e As System.EventArgs) Handles btnScheduleGroupDelete.Click
        Dim intDeviceCount As Integer
        Dim NewTextRecord As CTextRecord

        If trSelectedScheduleGroup IsNot Nothing Then
            intDeviceCount = Val(trSelectedScheduleGroup.Value("DEVCNT", "0"))
            If intDeviceCount = 0 Then
                If vbYes = MsgBox("Are you sure you want to delete schedule group '" & trSelectedScheduleGroup.Value("NAME") & "'?", MsgBoxStyle.YesNo) Then
                    NewTextRecord = trSelectedScheduleGroup.NextRecord
                    If NewTextRecord Is Nothing Then NewTextRecord = trSelectedScheduleGroup.PrevRecord
                    ' Removes the first selected row, which is the row of trSelectedScheduleGroup.
                    lvScheduleGroups.Items.Remove(lvScheduleGroups.SelectedItems(0))
                    trScheduleGroups = trSelectedScheduleGroup.Delete()
                    ' Clearing the selection and the pending edits first means the deferred
                    ' handler loads the neighbour without a save prompt.
                    trSelectedScheduleGroup = Nothing
                    ReDim ChangedScheduleGroupControls(-1)
                    UpdateScheduleDataControls()
                    SelectScheduleGroupListViewItem(NewTextRecord)
                    lbScheduleGroups.Visible = lvScheduleGroups.Items.Count = 0
                    PopulateScheduleGroupsComboBox()
                End If
            Else
                MsgBox("There are currently " & intDeviceCount & " devices associated with this schedule group. You must assign them to a different group before you can delete it.", MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects the row whose Tag is this exact record. No match, such as Nothing after the last
    ''' group is deleted, leaves the selection unchanged.
    ''' </summary>
    Private Sub SelectScheduleGroupListViewItem(ByVal ScheduleTextRecord As CTextRecord)
        Dim i As Integer

        With lvScheduleGroups
            For i = 0 To .Items.Count - 1
                If CType(.Items(i).Tag, CTextRecord) Is ScheduleTextRecord Then
                    .Items(i).Selected = True
                    Exit For
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' While the list has focus, the normal selection highlight shows, so the custom colour is
    ''' removed. When focus leaves, selected rows are painted with colorBackgroundSelectedItem so
    ''' the selection stays visible.
    ''' </summary>
    Private Sub lvScheduleDevices_GotFocus(sender As Object, e As System.EventArgs) Handles lvScheduleDevices.GotFocus
        Dim listview As ListView = sender
        SetListViewSelectedItemsBackcolor(listview, listview.BackColor)
    End Sub

    Private Sub lvScheduleDevices_LostFocus(sender As Object, e As System.EventArgs) Handles lvScheduleDevices.LostFocus
        Dim listview As ListView = sender
        SetListViewSelectedItemsBackcolor(listview, colorBackgroundSelectedItem)
    End Sub

    ''' <summary>
    ''' A double-click on column 1 toggles P and on column 2 toggles E, both between "1" and "0",
    ''' straight in the device record. The hit test uses the screen position of the mouse. Other
    ''' columns give an empty value, so the row is not changed.
    ''' </summary>
    Private Sub lvScheduleDevices_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvScheduleDevices.MouseDoubleClick
        Dim ListViewItem As ListViewItem = Nothing, ListViewSubItem As ListViewItem.ListViewSubItem = Nothing
        Dim intColumnIndex As Integer = ReturnListViewHitColumnIndex(lvScheduleDevices, MousePosition, ListViewItem, ListViewSubItem)
        Dim TextRecord As CTextRecord, strNewValue As String = ""

        If intColumnIndex > -1 Then
            TextRecord = ListViewItem.Tag
            With TextRecord
                Select Case intColumnIndex
                    Case 1 : strNewValue = .ToggleValue("P", "1", "0")
                    Case 2 : strNewValue = .ToggleValue("E", "1", "0")
                End Select
            End With

            If strNewValue.Length > 0 Then ListViewSubItem.Text = IIf(strNewValue = "1", "Y", "N")
        End If
    End Sub

    ''' <summary>
    ''' Deferred to Application.Idle for the same reason as the group list, so selecting a range of
    ''' devices updates the check boxes once.
    ''' </summary>
    Private Sub lvScheduleDevices_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lvScheduleDevices.SelectedIndexChanged
        If Not boolSelectionChangedlvScheduleDevicesHandlerSet Then
            boolSelectionChangedlvScheduleDevicesHandlerSet = True
            AddHandler Application.Idle, AddressOf lvScheduleDevices_SelectionChanged
        End If
    End Sub

    '
    ' Artificially delay processing of the selection change of the devices listview so that UI selection events are batched up
    '
    Private Sub lvScheduleDevices_SelectionChanged(sender As System.Object, e As System.EventArgs)
        RemoveHandler Application.Idle, AddressOf lvScheduleDevices_SelectionChanged
        boolSelectionChangedlvScheduleDevicesHandlerSet = False

        SynchroniseScheduleDeviceCheckBoxControls()
    End Sub

    ''' <summary>
    ''' Merges the selected devices into tri-state check boxes and a group text. Each state starts
    ''' at -1, meaning no device has been seen yet, which differs from Unchecked (0), Checked (1)
    ''' and Indeterminate (2). For example, devices with P=1, E=1 and P=0, E=1 give Profile -1, then
    ''' Checked, then Indeterminate, while Event stays Checked. The loop ends early once both fields
    ''' are indeterminate and the groups are mixed.
    ''' </summary>
    Public Sub SynchroniseScheduleDeviceCheckBoxControls()
        Dim intTBValue() As CheckState = {-1, -1}, i As Integer
        Dim ProfileFields() As String = {"P", "E"}, DefaultValues() As String = {"1", "1"}, SelectedTextRecord As CTextRecord, strFieldValue As String, ListViewItem As ListViewItem
        Dim intValuesDiscovered As Integer = 0, strGroupID As String = "", lastGroupID As String = Nothing
        Dim boolMultipleGroups As Boolean = False, strGroupText As String = ""
        Dim boolControlsState As Boolean = False


        With lvScheduleDevices
            If .SelectedItems.Count > 0 Then
                boolControlsState = True
                For Each ListViewItem In .SelectedItems
                    SelectedTextRecord = ListViewItem.Tag
                    If SelectedTextRecord IsNot Nothing Then
                        If intValuesDiscovered < 2 Then
                            For i = 0 To UBound(intTBValue)
                                If intTBValue(i) <> CheckState.Indeterminate Then
                                    strFieldValue = SelectedTextRecord.Value(ProfileFields(i), DefaultValues(i))
                                    If strFieldValue = "1" Then
                                        ' -1 and 1 both count as True, so a "1" keeps or sets
                                        ' Checked. An earlier Unchecked (0) is False, so a "1"
                                        ' after a "0" gives Indeterminate.
                                        intTBValue(i) = IIf(intTBValue(i), CheckState.Checked, CheckState.Indeterminate)
                                    Else
                                        intTBValue(i) = IIf(intTBValue(i) <> CheckState.Checked, CheckState.Unchecked, CheckState.Indeterminate)
                                    End If
                                    ' A field counts as discovered once it is indeterminate, and
                                    ' after that it is skipped. When both fields are discovered,
                                    ' no more field values are read.
                                    If intTBValue(i) = CheckState.Indeterminate Then
                                        intValuesDiscovered += 1
                                    End If
                                End If
                            Next
                        End If
                        If Not boolMultipleGroups Then
                            strGroupID = SelectedTextRecord.Value("GID")
                            ' The first device sets the group to compare against, and any
                            ' different GID marks the selection as mixed.
                            If lastGroupID Is Nothing Then
                                lastGroupID = strGroupID
                            Else
                                If strGroupID <> lastGroupID Then
                                    strGroupID = Nothing
                                    boolMultipleGroups = True
                                End If
                            End If
                        End If
                    End If
                    If boolMultipleGroups And intValuesDiscovered = 2 Then Exit For
                Next
                chkProfile.CheckState = intTBValue(0)
                chkEvent.CheckState = intTBValue(1)
                ' Mixed groups clear the combo selection, and
                ' ApplyScheduleDeviceControlStatesToSelectedDevices treats a cleared selection as
                ' "don't change group".
                If boolMultipleGroups Then
                    strGroupText = GROUPS_MIXED
                    cbDeviceGroup.SelectedIndex = -1
                    cbDeviceGroup.Text = strGroupText
                Else
                    strGroupText = ReturnScheduleGroupName(strGroupID)
                    cbDeviceGroup.Text = strGroupText
                End If
            End If
        End With

        ' With no device selected, both boxes show indeterminate and the device controls are
        ' disabled.
        If Not boolControlsState Then
            chkProfile.CheckState = CheckState.Indeterminate
            chkEvent.CheckState = CheckState.Indeterminate
        End If

        SetControlsEnabledState(New Control() {btnApplySettingsToDevices, chkProfile, chkEvent, cbDeviceGroup}, boolControlsState)

    End Sub

    ''' <summary>
    ''' Applies the check boxes and the group combo to every selected device. An empty check-box
    ''' result skips that field, and a group is applied only when a combo item is selected; item 0
    ''' gives "" and unassigns. Each device moved to another group adds -1 for the old group and +1
    ''' for the new one, so moving two devices from "2" to "5" gives {"2": -2, "5": 2}. The counts
    ''' are then adjusted relatively.
    ''' </summary>
    Public Sub ApplyScheduleDeviceControlStatesToSelectedDevices(Optional ByVal AutoUpdateListView As Boolean = True)
        Dim intProfileEnabled As String, intEventsEnabled As String, ListViewItem As ListViewItem, SelectedTextRecord As CTextRecord
        Dim strGroupIDToApply As String = GROUPS_MIXED, boolApplyGroup As Boolean
        Dim boolApplyEnabled As Boolean, boolApplyProfile As Boolean
        Dim strGroupIDDevice As String, strGroupNameToApply As String
        Dim SelectedDevicesTally As New Dictionary(Of String, Integer)

        With lvScheduleDevices

            intEventsEnabled = ReturnText_CheckBox(chkEvent, "1", "0")
            intProfileEnabled = ReturnText_CheckBox(chkProfile, "1", "0")
            If cbDeviceGroup.SelectedIndex > -1 Then strGroupIDToApply = strComboBoxGroupIDs(cbDeviceGroup.SelectedIndex)

            boolApplyGroup = strGroupIDToApply <> GROUPS_MIXED
            boolApplyEnabled = intEventsEnabled.Length > 0
            boolApplyProfile = intProfileEnabled.Length > 0
            strGroupNameToApply = ReturnScheduleGroupName(strGroupIDToApply)

            ' The main form's summary is marked for update only when at least one field is being
            ' applied.
            If boolApplyGroup Or boolApplyEnabled Or boolApplyProfile Then
                For Each ListViewItem In .SelectedItems
                    SelectedTextRecord = ListViewItem.Tag
                    If SelectedTextRecord IsNot Nothing Then
                        If boolApplyProfile Then SelectedTextRecord.SetValue("P", intProfileEnabled, "1")
                        If boolApplyEnabled Then SelectedTextRecord.SetValue("E", intEventsEnabled, "1")
                        If boolApplyGroup Then
                            strGroupIDDevice = SelectedTextRecord.Value("GID")
                            ' Devices already in the target group count for neither group, so
                            ' their group's count stays the same.
                            If strGroupIDDevice <> strGroupIDToApply Then
                                With SelectedDevicesTally
                                    If strGroupIDDevice.Length > 0 Then
                                        If Not (.ContainsKey(strGroupIDDevice)) Then .Item(strGroupIDDevice) = 0
                                        .Item(strGroupIDDevice) -= 1
                                    End If
                                    If strGroupIDToApply.Length > 0 Then
                                        If Not (.ContainsKey(strGroupIDToApply)) Then .Item(strGroupIDToApply) = 0
                                        .Item(strGroupIDToApply) += 1
                                    End If
                                End With
                            End If
                            SelectedTextRecord.SetValue("GID", strGroupIDToApply)
                        End If
                    End If
                    If AutoUpdateListView Then
                        If boolApplyProfile Then ListViewItem.SubItems(1).Text = IIf(intProfileEnabled = "1", "Y", "N")
                        If boolApplyEnabled Then ListViewItem.SubItems(2).Text = IIf(intEventsEnabled = "1", "Y", "N")
                        If boolApplyGroup Then ListViewItem.SubItems(3).Text = strGroupNameToApply
                    End If
                Next
                frmMain.SetSummaryScheduledTasksDirty()
            End If

            ' This runs even when nothing was applied, and an empty tally changes no count.
            ApplyDeviceTalliesToScheduleGroups(SelectedDevicesTally, False)
            SynchroniseScheduleGroupDeviceCounts()

        End With

    End Sub

    Private Sub btnApplySettingsToDevices_Click(sender As System.Object, e As System.EventArgs) Handles btnApplySettingsToDevices.Click
        ApplyScheduleDeviceControlStatesToSelectedDevices()
    End Sub

    ''' <summary>
    ''' Toggles ENBLD between "1" and "0" for the selected group, then refreshes its row, where the
    ''' next-run column shows "&lt;DISABLED&gt;" when it is off, and the button caption.
    ''' </summary>
    Private Sub btnScheduleGroupEnableDisable_Click(sender As System.Object, e As System.EventArgs) Handles btnScheduleGroupEnableDisable.Click
        Dim ListViewItem As ListViewItem, TextRecord As CTextRecord, strNewValue As String

        With lvScheduleGroups
            If .SelectedItems.Count > 0 Then
                ListViewItem = .SelectedItems(0)
                TextRecord = ListViewItem.Tag
                strNewValue = TextRecord.ToggleValue("ENBLD", "1", "0")
                SynchroniseScheduleGroupListViewItem(TextRecord, ListViewItem)
                SynchroniseScheduleGroupEnableButton(TextRecord)
                frmMain.SetSummaryScheduledTasksDirty()
            End If
        End With

    End Sub

    ''' <summary>
    ''' The caption names the action the button will take. With no group, the button is disabled.
    ''' </summary>
    Private Sub SynchroniseScheduleGroupEnableButton(ByVal ScheduleGroupTextRecord As CTextRecord)
        With btnScheduleGroupEnableDisable
            If ScheduleGroupTextRecord IsNot Nothing Then
                If ScheduleGroupTextRecord.Value("ENBLD", "1") = "1" Then
                    .Text = "Disable"
                Else
                    .Text = "Enable"
                End If
                .Enabled = True
            Else
                .Enabled = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Writes the schedule data through SaveScheduleData and confirms it to the user.
    ''' </summary>
    Private Sub miFileSave_Click(sender As System.Object, e As System.EventArgs)
        SaveScheduleData()
        MsgBox("Schedule data saved.", MsgBoxStyle.Information)
    End Sub

    Private Sub miFileExit_Click(sender As System.Object, e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stores the new default password under PWD only when GetInputText returns True.
    ''' </summary>
    Private Sub miDefaultPassword_Click(sender As System.Object, e As System.EventArgs)
        Dim strNewPassword As String = ""

        If frmGetInput.GetInputText(strNewPassword, ReturnSchedulerDefaultPassword, , , True) Then SettingsSchedulerTextRecord.SetValue("PWD", strNewPassword)
    End Sub

    ''' <summary>
    ''' An empty entry, which includes cancelling the InputBox, changes nothing. Val reads the
    ''' leading number, so "5x" stores 5 and "abc" stores 0. Negative values are refused with a
    ''' message.
    ''' </summary>
    Private Sub miMaxConnectionRetries_Click(sender As System.Object, e As System.EventArgs)
        Dim strNewRetries As String = ""
        Dim intNewRetries As Integer = 0
        Dim strDefaultRetries As String

        strDefaultRetries = SettingsSchedulerTextRecord.Value("CNTRETRY", "3")
        strNewRetries = InputBox("Please enter the maximum number of connection retries:", "Scheduler", strDefaultRetries)
        If strNewRetries.Length > 0 Then
            intNewRetries = Val(strNewRetries)
            If intNewRetries > -1 Then
                SettingsSchedulerTextRecord.SetValue("CNTRETRY", intNewRetries.ToString, "3")
                UpdateScheduleDataControls()
            Else
                AppMsgBox("Maximum number of retries must be greater than or equal to zero!", MsgBoxStyle.OkOnly)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects exactly the rows whose serial is in the list and deselects all others. Padding the
    ''' space-joined list with spaces makes matches whole serials. For example, {"A1", "B22"}
    ''' becomes " A1 B22 ", so a row "B2" is not matched.
    ''' </summary>
    Public Sub SelectDevices(ByVal SerialNumbers() As String)
        Dim ListViewItem As ListViewItem, strSerialNumberList As String
        Dim boolSelected As Boolean
        Dim listView As ListView = lvScheduleDevices
        Dim colorDeselected As Color = listView.BackColor

        strSerialNumberList = " " & Join(SerialNumbers) & " "
        With listView
            For Each ListViewItem In .Items
                boolSelected = InStr(strSerialNumberList, " " & ListViewItem.Text & " ") <> 0
                ListViewItem.Selected = boolSelected
                ListViewItem.BackColor = IIf(boolSelected, colorBackgroundSelectedItem, colorDeselected)
            Next
        End With
    End Sub

    Private Sub btnHideScheduleDetails_Click(sender As System.Object, e As System.EventArgs)
        SetScheduleDetailsVisibleState(False)
    End Sub

    ''' <summary>
    ''' The first call records the form's design-time size as its full size. When collapsed, the
    ''' form is shortened by the distance from the bottom of the show/hide button to the bottom of
    ''' gbSchedule. For example, a panel bottom of 500 and a button bottom of 180 take 320 off the
    ''' height. The width is reset to full each time.
    ''' </summary>
    Private Sub RefreshForm()
        Static intFullHeight As Integer = 0, intFullWidth As Integer = 0

        If intFullWidth = 0 Then intFullWidth = Me.Width
        If intFullHeight = 0 Then intFullHeight = Me.Height

        Me.Width = intFullWidth
        gbSchedule.Visible = boolScheduleControlsVisible

        With btnShowHideSchedule
            If boolScheduleControlsVisible Then
                Me.Height = intFullHeight
                .Text = "HIDE SCHEDULE"
                .Enabled = True
            Else
                Me.Height = intFullHeight - ((gbSchedule.Top + gbSchedule.Height) - (.Top + .Height))
                .Text = "SHOW SCHEDULE"
                .Enabled = lvScheduleGroups.SelectedItems.Count > 0
            End If
        End With

    End Sub

    ''' <summary>
    ''' The Xor refreshes the form when the state changes, or when ForceUpdate is set while the
    ''' panel is hidden. If the panel is visible with State False and ForceUpdate True, the test is
    ''' True Xor True = False, so nothing changes.
    ''' </summary>
    Private Sub SetScheduleDetailsVisibleState(ByVal State As Boolean, Optional ByVal ForceUpdate As Boolean = False)

        If boolScheduleControlsVisible Xor (State Or ForceUpdate) Then
            boolScheduleControlsVisible = State
            RefreshForm()
        End If

    End Sub

    Private Sub btnShowHideSchedule_Click(sender As System.Object, e As System.EventArgs) Handles btnShowHideSchedule.Click
        SetScheduleDetailsVisibleState(Not boolScheduleControlsVisible)
    End Sub

    ''' <summary>
    ''' Builds text lines for the selected group: a ";" header, then one line of nine
    ''' comma-separated fields per device, copied to the clipboard. For each serial, the device file
    ''' and a Config.dat in the same folder are loaded, and if either is missing a ";" note line is
    ''' added instead. A network host gives host*port and a fixed literal; otherwise the modem
    ''' number, "9600" and the modem init string are used. Fields 6 and 7 stay empty.
    ''' </summary>
    Private Sub btnExportToCUS_Click(sender As System.Object, e As System.EventArgs) Handles btnExportToCUS.Click
        Dim CUSData() As String = {}, ExportRecord As CTextRecord
        Dim trDeviceRecords() As CTextRecord = {}
        Dim strDeviceSerialNumberExport() As String = {}, strGroupID As String, strDeviceSerialNumber As String
        Dim strDevicePath As String, strDeviceFolder As String
        Dim strConfigPath As String, DeviceConfig As CTextRecord
        Dim strElement As String, intLoop2 As Integer, strDevice As String
        Dim ExportRecordTarget As CTextRecord
        Dim CUSStrings() As String = {"", "", "", "", "", "", "", "", ""}

        If lvScheduleGroups.SelectedItems.Count > 0 Then
            ExportRecord = lvScheduleGroups.SelectedItems(0).Tag()
            If ExportRecord IsNot Nothing Then
                strDeviceSerialNumberExport = ReturnScheduleGroupDeviceSerialNumbers(ExportRecord.Value("ID"))
                If strDeviceSerialNumberExport.Length > 0 Then
                    AppendElement(CUSData, "; CUS entries for scheduler group: " & ExportRecord.Value("NAME"))
                    For Each strDeviceSerialNumber In strDeviceSerialNumberExport
                        ' The array is reset for each device so that no field carries over from
                        ' the previous one.
                        CUSStrings = New String() {"", "", "", "", "", "", "", "", ""}
                        strDevicePath = ReturnDevicePath(strDeviceSerialNumber)
                        strDeviceFolder = IO.Path.GetDirectoryName(strDevicePath)
                        ExportRecordTarget = LoadFile(strDevicePath)
                        strConfigPath = strDeviceFolder & "\Config.dat"
                        DeviceConfig = LoadFile(strConfigPath)
                        If ExportRecordTarget IsNot Nothing Then
                            If DeviceConfig IsNot Nothing Then
                                CUSStrings(0) = strDeviceSerialNumber
                                strDevice = DeviceConfig.Value("NETHOST", "")
                                If strDevice <> "" Then
                                    CUSStrings(1) = strDevice & "*" & DeviceConfig.Value("NETPORT", "")
                                    CUSStrings(2) = "GASEXPLORER"
                                Else
                                    CUSStrings(1) = DeviceConfig.Value("MODEMNUM", "")
                                    CUSStrings(2) = "9600"
                                    CUSStrings(4) = DeviceConfig.Value("MODEMINIT", "")
                                End If
                                CUSStrings(3) = DeviceConfig.Value("ADDRSLV", "")
                                CUSStrings(5) = DeviceConfig.Value("PWD", "")
                                CUSStrings(8) = Format(Now, "yyyyMMdd")
                                ' Fields 0 to 7 are wrapped in double quotes, and the last field,
                                ' the yyyyMMdd export date, is left bare.
                                For intLoop2 = 0 To CUSStrings.Length - 2
                                    CUSStrings(intLoop2) = Chr(34) & CUSStrings(intLoop2) & Chr(34)
                                Next
                                strElement = Join(CUSStrings, ",")
                                AppendElement(CUSData, strElement)
                            Else
                                AppendElement(CUSData, "; Config file not found for " & strDeviceSerialNumber)
                            End If
                        Else
                            AppendElement(CUSData, "; Device file not found for " & strDeviceSerialNumber)
                        End If
                    Next
                Else
                    AppendElement(CUSData, "; No devices associated with scheduler group: " & ExportRecord.Value("NAME"))
                End If
                ' The lines are joined with vbNewLine. A group without devices still copies its
                ' single note line.
                Clipboard.SetData(DataFormats.Text, Join(CUSData, vbNewLine))
                MsgBox("Export data (" & CUSData.Length & " lines) has been copied to the clipboard")
            Else
                MsgBox("No devices associated with this group")
            End If
        End If

    End Sub

End Class
