' Drives the main form's pages: it finds navigation tabs by dotted page keys, selects them, and
' fills the device info, site info and download pages from the current device settings. For
' VDS3000 devices the device info values go straight into labels. For inline meters, rows are
' built in a list view, and every value that needs a device read starts as "pending read..." and
' is queued. HandleControlPopulationQueue keeps that queue in static state across calls and fills
' one cell per pass, but only for entries whose group matches the active group.
' DisplayDownloadPage must run once without its flag before a call with the flag, because the
' flagged call indexes an array filled only by the unflagged one.
Option Strict On
Option Explicit On
Option Infer Off

Partial Module modGlobal

    ''' <summary>
    ''' User preference key that DisplayDownloadPage compares with "1" to decide which download tab
    ''' opens first.
    ''' </summary>
    Public Const FN_FIRST_DOWNLOAD_CONTEXT As String = "CTXDWN1"
    Public Const STR_NA As String = "N/A"
    ''' <summary>
    ''' Prefix matched case-insensitively against the device title in PopulateSiteInfoPage; a title
    ''' starting with it counts as a VDS device.
    ''' </summary>
    Public Const TITLE_VDS_BETA As String = "BETA"
    ''' <summary>
    ''' Group name given to every text value provider made for the device info page;
    ''' HandleControlPopulationQueue processes only entries of the active group.
    ''' </summary>
    Public Const PID_DEVICE_INFO As String = "DEVICEINFO"

    ''' <summary>
    ''' User preference record; DisplayDownloadPage reads it with "-1" as the default when the key
    ''' is absent.
    ''' </summary>
    Public SettingsUserPrefs As CTextRecord

    ''' <summary>
    ''' Turns a dotted key such as "A.B" into one tab index per level, walking down from
    ''' NavMapCtrls. If A is page 2 at the top and B is page 0 under it, the result is {2, 0}.
    ''' Matching stops at the first unknown segment, so only the matched prefix comes back, and an
    ''' empty key gives an empty array.
    ''' </summary>
    Public Function ReturnPageKeyIndexes(ByVal PageKey As String) As Integer()
        Dim Indexes() As Integer = New Integer() {}
        Dim PageIndex As Integer
        Dim PageData As ClassNavMapPageData = NavMapCtrls
        If PageKey <> "" Then
            Dim KeyIndex As Integer
            Dim Keys() As String = Split(PageKey, ".")
            For KeyIndex = 0 To Keys.Length - 1
                ' Each segment is looked up only among the children of the page matched at the
                ' previous level.
                PageIndex = ReturnNavMapPageIndex(Keys(KeyIndex), PageData)
                If PageIndex > -1 Then
                    PageData = PageData.Pages(PageIndex)
                    AppendInt(Indexes, PageIndex)
                Else
                    Exit For
                End If
            Next
        End If
        Return Indexes
    End Function

    ''' <summary>
    ''' Returns the position of the child page whose Key equals PageKey, ignoring case, or -1 for a
    ''' Nothing parent, an empty key or no match.
    ''' </summary>
    Public Function ReturnNavMapPageIndex(ByVal PageKey As String, ByVal PageIDs As ClassNavMapPageData) As Integer
        If PageIDs IsNot Nothing AndAlso PageKey <> "" Then
            Dim PageIndex As Integer
            For PageIndex = 0 To PageIDs.Pages.Length - 1
                If StrComp(PageKey, PageIDs.Pages(PageIndex).Key, CompareMethod.Text) = 0 Then Return PageIndex
            Next
        End If
        Return -1
    End Function

    Public Function ReturnNavMapPageIndex(ByVal PageKey As String) As Integer
        Return ReturnNavMapPageIndex(PageKey, NavMapCtrls)
    End Function

    ''' <summary>
    ''' Selects the tab at each level of the key's path and returns the deepest page data reached.
    ''' That page belongs to the last matched segment, so a partly unknown key returns an ancestor.
    ''' An unknown first segment returns Nothing and leaves every tab as it was.
    ''' </summary>
    Public Function ReturnNavMapPageData(ByVal PageKey As String) As ClassNavMapPageData
        Dim Result As ClassNavMapPageData = Nothing
        Dim Indexes() As Integer = ReturnPageKeyIndexes(PageKey)
        Dim PageIndex, Counter As Integer
        Dim PageData As ClassNavMapPageData = NavMapCtrls
        If Indexes.Length > 0 Then
            For Counter = 0 To Indexes.Length - 1
                PageIndex = Indexes(Counter)
                ' Selection can be refused by the tab control, so the scroll reset below happens
                ' only when the tab really became selected; the walk goes on either way.
                PageData.tabControl.SelectedIndex = PageIndex
                If PageData.tabControl.SelectedIndex = PageIndex Then
                    With PageData.tabControl.SelectedTab
                        If .VerticalScroll.Visible Then .VerticalScroll.Value = 0
                    End With
                End If
                PageData = PageData.Pages(PageIndex)
            Next
            Result = PageData
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Selects the tabs along the key's path and reports the text of the last tab that ended up
    ''' selected through SelectedPageKey. The return value compares the whole PageKey, dots
    ''' included, with that text, ignoring case. With no matching segment it only reads the
    ''' currently selected top tab.
    ''' </summary>
    Public Function SelectNavMapPage(ByVal PageKey As String, Optional ByRef SelectedPageKey As String = "") As Boolean
        Dim Indexes() As Integer = ReturnPageKeyIndexes(PageKey)
        Dim PageIndex, Counter As Integer
        Dim PageData As ClassNavMapPageData = NavMapCtrls
        SelectedPageKey = ""
        If Indexes.Length > 0 Then
            For Counter = 0 To Indexes.Length - 1
                PageIndex = Indexes(Counter)
                With PageData.tabControl.TabPages(PageIndex)
                    ' Scroll is reset on the target tab before it is selected, whether or not the
                    ' selection succeeds.
                    .VerticalScroll.Value = 0
                End With
                PageData.tabControl.SelectedIndex = PageIndex
                SelectedPageKey = PageData.tabControl.SelectedTab.Text
                ' If the control kept another tab selected, the walk stops here; SelectedPageKey
                ' then holds that tab's text and the result is False unless it happens to equal
                ' PageKey.
                If PageData.tabControl.SelectedIndex <> PageIndex Then Exit For
                PageData = PageData.Pages(PageIndex)
            Next
        Else
            SelectedPageKey = PageData.tabControl.SelectedTab.Text
        End If
        Return PageKey.ToLower() = SelectedPageKey.ToLower()
    End Function

    Public Sub SelectNavigationNodeByKey(ByVal Key As String)
        ' While SuppressNavNodeSyncToPage is set, page changes do not move the tree selection. An
        ' unknown key also leaves the selection as it is.
        If Not SuppressNavNodeSyncToPage Then
            Dim TreeView As TreeView = My.Forms.frmMain.tvNavigate
            Dim Node As TreeNode = ReturnTreeNodeByKey(TreeView.Nodes, Key)
            If Node IsNot Nothing Then TreeView.SelectedNode = Node
        End If
    End Sub

    ''' <summary>
    ''' Shows either the VDS3000 group boxes filled from VDSSettings or the inline group box with
    ''' its list view, depending on GasMeterDeviceType. The inline list is built only while it is
    ''' empty, so later calls only reactivate the device info queue group. Rows then refresh through
    ''' HandleControlPopulationQueue.
    ''' </summary>
    Public Sub DisplayDeviceInfoPage()
        Dim ListView As ListView = My.Forms.frmMain.lvDeviceInfoInline
        My.Forms.frmMain.pageDeviceInfo.VerticalScroll.Value = 0
        Dim NameCommandPairs As Object()()
        With My.Forms.frmMain.gbDeviceInfoInline
            .Visible = GasMeterDeviceType = EnumGasMeterDeviceTypeConstants.Inline846 Or GasMeterDeviceType = EnumGasMeterDeviceTypeConstants.Inline845
            If .Visible Then
                ' The inline box takes the VDS box's place and stretches down to the bottom of the
                ' device files box.
                .Location = My.Forms.frmMain.gbDeviceInfoVDS.Location
                .Height = My.Forms.frmMain.gbDeviceFiles.Bottom - .Top
                ' Leaves a bottom margin of half the list's top offset: with a client height of
                ' 400 and Top 20, the list gets 400 - 30 = 370.
                My.Forms.frmMain.lvDeviceInfoInline.Height = .ClientSize.Height - CInt(My.Forms.frmMain.lvDeviceInfoInline.Top * 1.5)
            End If
        End With
        My.Forms.frmMain.gbDeviceInfoVDS.Visible = GasMeterDeviceType = EnumGasMeterDeviceTypeConstants.VDS3000
        My.Forms.frmMain.gbDeviceLiveReadingsVDS.Visible = GasMeterDeviceType = EnumGasMeterDeviceTypeConstants.VDS3000
        My.Forms.frmMain.gbDeviceFiles.Visible = False
        PopulateDeviceNodeControls()
        If GasMeterDeviceType = EnumGasMeterDeviceTypeConstants.VDS3000 Then
            With My.Forms.frmMain
                UpdateDeviceTimeGasMeter(.lbDevTime)
                .lbDevModel.Text = VDSSettings.Device.Title
                .lbDevSerial.Text = VDSSettings.Device.SerialNo
                .lbDeviceVersion.Text = VDSSettings.Device.FirmwareVersion
                .lbDevBuildDate.Text = VDSSettings.Device.FactoryDate.ToShortDateString()
                .lbDevUser.Text = VDSSettings.Device.User.Username
                If VDSSettings.Device.PowerMode = CVDS3000.VDSPowerModes.EXTERNAL_SUPPLY Then
                    ' Hardware revision 4 and later gets the shorter label without "OK".
                    .lbDevPower.Text = CStr(IIf(VDSSettings.Device.HardwareRevision >= 4, "External Power", "External Power OK"))
                ElseIf VDSSettings.Device.PowerMode = CVDS3000.VDSPowerModes.BATTERY_OK Then
                    .lbDevPower.Text = CStr(IIf(VDSSettings.Device.HardwareRevision >= 4, "Battery", "Battery OK"))
                ElseIf VDSSettings.Device.PowerMode = CVDS3000.VDSPowerModes.BATTERY_LOW Then
                    .lbDevPower.Text = "Battery LOW!"
                Else
                    .lbDevPower.Text = STR_NA
                End If
                ' Both voltages must be non-empty; otherwise the label shows N/A rather than a
                ' half-filled string.
                If VDSSettings.Device.VoltsBatt <> "" And VDSSettings.Device.VoltsExtern <> "" Then
                    .lbDevVoltage.Text = String.Format("Ext:{0}V; Batt:{1}V ({2})", VDSSettings.Device.VoltsExtern, VDSSettings.Device.VoltsBatt, VDSSettings.Device.BatteryType)
                Else
                    .lbDevVoltage.Text = STR_NA
                End If
                If VDSSettings.Device.FreeMemory = 0 Then
                    .lbDevStorage.Text = STR_NA
                Else
                    ' "0,0" adds thousands separators, and the "%" format multiplies by 100:
                    ' FreeMemory 4222 gives 4222 / 8444.444444 ≈ 0.49997, shown as "50.0%".
                    .lbDevStorage.Text = Format(VDSSettings.Device.FreeMemory, "0,0") & " KB (" & Format(VDSSettings.Device.FreeMemory / 8444.444444, "0.0%") & ") Available"
                End If
                ' A runtime under one second counts as unknown and shows N/A.
                If VDSSettings.Device.Runtime < 1 Then
                    .lbDevRunTime.Text = STR_NA
                Else
                    .lbDevRunTime.Text = SecondsToTimeString(VDSSettings.Device.Runtime)
                End If
                .lbDevBatteryDate.Text = VDSSettings.Device.BatteryDate.ToShortDateString()
            End With
        ElseIf GasMeter IsNot Nothing And IsPageActive(PID_DEVICE_INFO) Then
            My.Forms.frmMain.gbDeviceInfoInline.Text = GasMeter.ID
            ' Makes the device info group active so that queued cells of this page are processed
            ' on later queue passes.
            HandleControlPopulationQueue(Nothing, Nothing, PID_DEVICE_INFO)
            If ListView.Items.Count = 0 Then
                If GasMeterDeviceType = EnumGasMeterDeviceTypeConstants.Inline846 Then
                    ' Each row is {name, value, unit}. Nothing as the value marks a bold heading,
                    ' and an empty name with Nothing gives a spacer row. A UShort value or unit is
                    ' queued for a device read, while a string is shown as it is.
                    PopulateListViewForInline(ListView, New Object()() {
                        New Object() {"Device", Nothing, ""},
                        New Object() {"Meter ID", CUShort(1029), ""},
                        New Object() {"Serial number", CUShort(1028), ""},
                        New Object() {"Instrument ID", CUShort(1024), ""},
                        New Object() {"Model", CUShort(1025), ""},
                        New Object() {"Software version", CUShort(1027), ""},
                        New Object() {"Protocol", CUShort(1026), ""},
                        New Object() {"Slave address", CUShort(1072), ""},
                        New Object() {"Device time", CUShort(1088), ""},
                        New Object() {"Time zone", CUShort(1091), ""},
                        New Object() {"", Nothing, ""},
                        New Object() {"Status", Nothing, ""},
                        New Object() {"External power status", CUShort(16561), ""},
                        New Object() {"External power voltage", CUShort(16491), "V"},
                        New Object() {"Battery status", CUShort(16560), ""},
                        New Object() {"Battery voltage", CUShort(16490), "V"},
                        New Object() {"Battery expiry", CUShort(17001), ""},
                        New Object() {"", Nothing, ""},
                        New Object() {"Gas Pressure", CUShort(16384), CUShort(16480)},
                        New Object() {"Gas Temperature", CUShort(16386), CUShort(16481)},
                        New Object() {"Uncorrected volume", CUShort(16391), CUShort(16482)},
                        New Object() {"Corrected volume", CUShort(16389), CUShort(16482)},
                        New Object() {"PCF", CUShort(16417), ""},
                        New Object() {"TCF", CUShort(16418), ""},
                        New Object() {"CF", CUShort(16436), ""}})
                ElseIf GasMeterDeviceType = EnumGasMeterDeviceTypeConstants.Inline845 Then
                    ' Values already known locally are given as strings and appear at once. CMD845
                    ' entries are queued as device reads, and optional rows are added below
                    ' according to what the meter supports.
                    NameCommandPairs = New Object()() {
                        New Object() {"Device", Nothing, ""},
                        New Object() {"Meter ID", GasMeter.ID, ""},
                        New Object() {"Serial number", GasMeter.SerialNumber, ""},
                        New Object() {"Model", Inline845.InstrumentTypeName, ""},
                        New Object() {"Software version", Inline845.FirmwareVersion, ""},
                        New Object() {"Slave address", Inline845.AddressSlave.ToString(), ""},
                        New Object() {"Device time", CMD845.C_RCLK, ""},
                        New Object() {"", Nothing, ""},
                        New Object() {"Battery", CMD845.C_RVC1, "V"},
                        New Object() {"External supply", CMD845.C_RVC2, "V"},
                        New Object() {"", Nothing, ""}}
                    If Inline845.SupportsTemperatureAndPressure Then
                        ' The same command goes in as both value and unit;
                        ' PopulateListViewForInline queues it twice, with the unit flag False for
                        ' the value cell and True for the unit cell.
                        AppendNameCommandPair(NameCommandPairs, "Gas Pressure", CMD845.C_RPRS, CMD845.C_RPRS)
                        AppendNameCommandPair(NameCommandPairs, "Gas Temperature", CMD845.C_RTMP, CMD845.C_RTMP)
                    End If
                    AppendNameCommandPair(NameCommandPairs, "Uncorrected volume", CMD845.C_RUVL, CMD845.C_RUVL)
                    AppendNameCommandPair(NameCommandPairs, "Corrected volume", CMD845.C_RCVL, CMD845.C_RCVL)
                    If Inline845.SupportsVolumeChannel2 Then
                        AppendNameCommandPair(NameCommandPairs, "Uncorrected volume CH2", CMD845.C_RUVL2, CMD845.C_RUVL2)
                        AppendNameCommandPair(NameCommandPairs, "Corrected volume CH2", CMD845.C_RCVL2, CMD845.C_RCVL2)
                    End If
                    AppendNameCommandPair(NameCommandPairs, "", Nothing, Nothing)
                    If Inline845.SupportsFPV Then
                        AppendNameCommandPair(NameCommandPairs, "FPV", CMD845.C_RFPV, CMD845.C_RFPV)
                    ElseIf Inline845.SupportsZCF Then
                        AppendNameCommandPair(NameCommandPairs, "FPV", CMD845.C_RZCF, CMD845.C_RZCF)
                    End If
                    AppendNameCommandPair(NameCommandPairs, "PCF", CMD845.C_RCFC, CMD845.C_RCFC)
                    PopulateListViewForInline(ListView, NameCommandPairs)
                End If
                ' If no row is named exactly "Device time", Nothing is passed.
                UpdateDeviceTimeGasMeter(ReturnListViewItem(My.Forms.frmMain.lvDeviceInfoInline, "Device time"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Grows the array by one slot per call with ReDim Preserve; ByRef is what lets the caller see
    ''' the new, longer array.
    ''' </summary>
    Private Sub AppendNameCommandPair(ByRef NameValuePairs As Object()(), ByVal Text As String, Optional ByVal Command1 As Object = Nothing, Optional ByVal Command2 As Object = Nothing)
        Dim NewIndex As Integer = NameValuePairs.Length
        ReDim Preserve NameValuePairs(NewIndex)
        NameValuePairs(NewIndex) = New Object() {Text, Command1, Command2}
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch, one row per entry. A non-string value or unit gets a text
    ''' value provider queued against its subitem in the device info group. When both meters exist,
    ''' Inline846 is used. For Inline846, only UShort units are queued, and any other non-string
    ''' unit stays blank.
    ''' </summary>
    Public Sub PopulateListViewForInline(ByVal ListView As ListView, ByVal NameCommandPairs As Object()())
        Dim Index As Integer
        Dim ItemName As String
        Dim ValueCommand, UnitCommand As Object
        Dim UnitText As String
        Dim Item As ListViewItem
        Dim ValueSubItem, UnitSubItem As ListViewItem.ListViewSubItem
        Dim ValueText As String
        Dim ValueColor As Color = Color.Black
        If ListView IsNot Nothing Then
            ListView.Items.Clear()
            For Index = 0 To NameCommandPairs.Length - 1
                ItemName = CStr(NameCommandPairs(Index)(0))
                ValueCommand = NameCommandPairs(Index)(1)
                UnitCommand = NameCommandPairs(Index)(2)
                ' Defaults are reset for every row so that one row's pending color cannot carry
                ' into the next.
                ValueText = ""
                ValueColor = Color.Black
                If ValueCommand IsNot Nothing Then
                    If TypeOf ValueCommand Is String Then
                        ValueText = CStr(ValueCommand)
                    Else
                        ValueText = "pending read..."
                        ValueColor = SystemColors.GrayText
                    End If
                End If
                UnitText = ""
                If UnitCommand IsNot Nothing Then
                    If TypeOf UnitCommand Is String Then UnitText = CStr(UnitCommand)
                End If
                Item = ListView.Items.Add(ItemName)
                ' Without this, subitems would use the row's style, and the grey pending color and
                ' later provider colors would not show.
                Item.UseItemStyleForSubItems = False
                ValueSubItem = Item.SubItems.Add(ValueText)
                ValueSubItem.ForeColor = ValueColor
                UnitSubItem = Item.SubItems.Add(UnitText)
                ' Rows without a value command are section headings and are drawn bold.
                If ValueCommand Is Nothing Then Item.Font = New Font(Item.Font, FontStyle.Bold)
                If ValueCommand IsNot Nothing AndAlso Not TypeOf ValueCommand Is String Then
                    If Inline846 IsNot Nothing Then
                        HandleControlPopulationQueue(ValueSubItem, Inline846.ReturnTextValueProvider(CUShort(ValueCommand), PID_DEVICE_INFO), Nothing)
                    ElseIf Inline845 IsNot Nothing Then
                        HandleControlPopulationQueue(ValueSubItem, Inline845.ReturnTextValueProvider(ValueCommand, False, PID_DEVICE_INFO), Nothing)
                    End If
                End If
                If UnitCommand IsNot Nothing AndAlso Not TypeOf UnitCommand Is String Then
                    If Inline846 IsNot Nothing Then
                        If TypeOf UnitCommand Is UShort Then HandleControlPopulationQueue(UnitSubItem, Inline846.ReturnTextValueProvider(CUShort(UnitCommand), PID_DEVICE_INFO), Nothing)
                    ElseIf Inline845 IsNot Nothing Then
                        HandleControlPopulationQueue(UnitSubItem, Inline845.ReturnTextValueProvider(UnitCommand, True, PID_DEVICE_INFO), Nothing)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Has three modes picked by its arguments. A group name only switches the active group. A
    ''' control registers, replaces or stops its queued provider. No arguments runs one processing
    ''' pass. The queue, active group and resume position persist in static variables across calls.
    ''' The return value tells whether anything is still queued.
    ''' </summary>
    Public Function HandleControlPopulationQueue(Optional ByVal ControlToPopulate As Object = Nothing, Optional ByVal TextValueProvider As CTextValueProvider = Nothing, Optional ByVal NewActiveGroup As String = Nothing) As Boolean
        Static ControlQueue() As StructControlToPopulateData = New StructControlToPopulateData() {}
        Static ActiveGroup As String = ""
        Static LastIndex As Integer = -1
        Dim QueueIndex, Index As Integer
        Dim SubItem As ListViewItem.ListViewSubItem
        Dim Done, HasPending As Boolean
        Dim Text As String
        Dim IsPending As Boolean
        Dim TextColor As Color
        Done = False
        HasPending = False
        Text = ""
        IsPending = False
        TextColor = Color.Black
        ' For a String, <> Nothing is the same as <> "", so passing an empty group name does not
        ' change the active group.
        If NewActiveGroup <> Nothing Then
            ActiveGroup = NewActiveGroup
        ElseIf ControlToPopulate IsNot Nothing Then
            For QueueIndex = 0 To ControlQueue.Length - 1
                If ControlQueue(QueueIndex).Control Is ControlToPopulate Then Exit For
            Next
            ' An unknown control with no provider has nothing to register or stop, so the queue is
            ' left as it is.
            If QueueIndex = ControlQueue.Length And TextValueProvider Is Nothing Then Return ControlQueue.Length > 0
            If QueueIndex = ControlQueue.Length And TextValueProvider IsNot Nothing Then ReDim Preserve ControlQueue(QueueIndex)
            With ControlQueue(QueueIndex)
                .Control = ControlToPopulate
                .TextValueProvider = TextValueProvider
                .PrevText = Nothing
                ' A known control with a Nothing provider is marked processed, so passes skip it
                ' from then on, but its slot stays in the queue.
                .Processed = .TextValueProvider Is Nothing
            End With
        ElseIf ControlQueue.Length > 0 Then
            ' The scan resumes after the last updated entry and wraps to the start once. It ends
            ' when one entry gets a final, non-pending value, or when a full scan from index 0
            ' finds no changed text. A pending change is written but not marked processed, and the
            ' scan restarts from 0.
            Do While Not Done
                For Index = LastIndex + 1 To ControlQueue.Length - 1
                    With ControlQueue(Index)
                        If Not .Processed Then
                            If .TextValueProvider.GroupName = ActiveGroup Then
                                .TextValueProvider.GetPopulationData(Text, IsPending, TextColor)
                                ' PrevText of Nothing or "" both compare equal to Nothing, so an
                                ' entry whose last text was empty is written again on each read.
                                If .PrevText = Nothing OrElse Text <> .PrevText Then
                                    .PrevText = Text
                                    If TypeOf .Control Is ListViewItem.ListViewSubItem Then
                                        SubItem = CType(.Control, ListViewItem.ListViewSubItem)
                                        SubItem.Text = Text
                                        SubItem.ForeColor = TextColor
                                    End If
                                    LastIndex = Index
                                    Done = Not IsPending
                                    .Processed = Done
                                    Exit For
                                End If
                            End If
                            ' IsPending holds the latest provider read made during this call.
                            ' Entries of another group also keep the queue, so they are not lost.
                            If IsPending Or .TextValueProvider.GroupName <> ActiveGroup Then HasPending = True
                        End If
                    End With
                Next
                If Not Done Then
                    ' LastIndex is -1 only after a scan that began at index 0 changed nothing, so
                    ' there is nothing left to do on this pass.
                    If LastIndex = -1 Then Exit Do
                    LastIndex = -1
                End If
            Loop
            ' With no final update, no pending read and no entry of another group left, every
            ' entry is finished, so the queue is emptied and the resume position reset.
            If Not Done And Not HasPending Then
                ControlQueue = New StructControlToPopulateData() {}
                LastIndex = -1
            End If
        End If
        Return ControlQueue.Length > 0
    End Function

    ''' <summary>
    ''' Returns the first row whose Text matches exactly, case-sensitive, or Nothing.
    ''' </summary>
    Public Function ReturnListViewItem(ByVal ListView As ListView, ByVal Text As String) As ListViewItem
        Dim Item As ListViewItem
        For Each Item In ListView.Items
            If Item.Text = Text Then Return Item
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends one row from a text record's NAME, VAL and UNIT fields, each defaulting to "".
    ''' Unlike PopulateListViewForInline it does not clear the list. A row with a name but no value
    ''' and no unit is shown bold, as a heading.
    ''' </summary>
    Public Sub AppendListViewItem_ValuesInline846(ByVal ListView As ListView, ByVal TextRecord As CTextRecord)
        Dim Item As ListViewItem
        Dim ItemName As String = TextRecord.Value("NAME", "")
        Dim ItemValue As String = TextRecord.Value("VAL", "")
        Dim ItemUnit As String = TextRecord.Value("UNIT", "")
        If ListView IsNot Nothing Then
            Item = ListView.Items.Add(ItemName)
            Item.SubItems.Add(ItemValue)
            Item.SubItems.Add(ItemUnit)
            If ItemName.Length > 0 And ItemValue.Length = 0 And ItemUnit.Length = 0 Then Item.Font = New Font(Item.Font, FontStyle.Bold)
        End If
    End Sub

    ''' <summary>
    ''' Decides whether the device is a VDS3000, downloads its site info only in that case, and
    ''' copies the site and meter fields from VDSSettings into the form.
    ''' </summary>
    Public Sub PopulateSiteInfoPage(Optional ByVal ForceRefresh As Boolean = False)
        Dim IsVDS As Boolean = False
        ' An empty title falls back to the device type; otherwise a title containing "VDS3000" in
        ' any case, or starting with the beta prefix, counts as VDS.
        If VDSSettings.Device.Title = "" Then
            IsVDS = GasMeterDeviceType = EnumGasMeterDeviceTypeConstants.VDS3000
        Else
            IsVDS = InStr(VDSSettings.Device.Title, "VDS3000", CompareMethod.Text) <> 0 Or VDSSettings.Device.Title.StartsWith(TITLE_VDS_BETA, StringComparison.CurrentCultureIgnoreCase)
        End If
        If IsVDS Then DownloadSiteInfoVDS3000(ForceRefresh)
        With My.Forms.frmMain
            .lbMarkerSiteName.Visible = Not IsVDS
            .lbMarkerStreet.Visible = Not IsVDS
            .lbMarkerCity.Visible = Not IsVDS
            .lbMarkerLegend.Visible = Not IsVDS
            .lbMarkerText.Visible = Not IsVDS
            ' Device type 0 hides both site boxes and, below, the update button.
            .gbSiteInfo.Visible = GasMeterDeviceType <> 0
            .gbSiteInfoMeter.Visible = GasMeterDeviceType <> 0
            .txtSiteClient.Text = VDSSettings.Device.Site.Client
            .txtSiteState.Text = VDSSettings.Device.Site.State
            .txtSiteCountry.Text = VDSSettings.Device.Site.Country
            ' Now is passed as the third argument, next to the stored installation date.
            SetDateTimePickerValue(.dateSiteInstall, VDSSettings.Device.Site.InstallationDate, Now)
            .txtSiteCity.Text = VDSSettings.Device.Site.City
            .txtSiteCode.Text = VDSSettings.Device.Site.SiteCode
            .txtSiteName.Text = VDSSettings.Device.Site.SiteName
            .txtSiteStreet.Text = VDSSettings.Device.Site.Street
            .txtSiteLatitude.Text = VDSSettings.Device.Site.Latitude
            .txtSiteLongitude.Text = VDSSettings.Device.Site.Longitude
            .txtSiteIndexType.Text = VDSSettings.Device.Meter.IndexType
            .txtSiteInlineSerial.Text = VDSSettings.Device.Meter.InlineSerial
            .txtSiteMeterNumber.Text = VDSSettings.Device.Meter.MeterNumber
            .txtSiteMeterType.Text = VDSSettings.Device.Meter.MeterType
            .txtSiteMeterPulses.Text = VDSSettings.Device.Meter.PulsesPerRev
            ' Only exactly "YES" selects the first telemetry entry; any other value, including a
            ' lower-case "yes", selects the second.
            If VDSSettings.Device.Meter.Telemetry = "YES" Then
                .cbSiteTelemetry.SelectedIndex = 0
            Else
                .cbSiteTelemetry.SelectedIndex = 1
            End If
            If IsPageActive(PID_DEVICE_INFO) Then My.Forms.frmMain.lbNoSiteInfoMessage.Visible = boolNotifySiteInfoNotExistOnDevice
            My.Forms.frmMain.btnSiteUpdate.Visible = GasMeterDeviceType <> 0
        End With
    End Sub

    ''' <summary>
    ''' Without the flag it sets up the page: download-since dates, the interval list and combo box,
    ''' and which tab and button get focus. With the flag it saves the interval picked in the combo
    ''' box. The label refresh at the end runs in both modes.
    ''' </summary>
    Public Sub DisplayDownloadPage(Optional ByVal HandleProfileIntervalChanged As Boolean = False)
        ' Filled only in the setup branch and kept between calls. Both it and the combo box come
        ' from ReturnValidProfileIntervals(False), so a combo index lines up with an array index.
        Static ValidProfileIntervals() As Integer
        Dim ProfileInterval, SelectedIndex As Integer
        With My.Forms.frmMain
            If HandleProfileIntervalChanged Then
                SelectedIndex = .cbProfileInterval.SelectedIndex
                If SelectedIndex > -1 Then
                    ProfileInterval = ValidProfileIntervals(.cbProfileInterval.SelectedIndex)
                    ' Config is saved only when the interval really changed, so picking the same
                    ' entry again writes nothing.
                    If Not VDSSettings.Device.ProfileIntervalMinutes = ProfileInterval Then
                        VDSSettings.Device.ProfileIntervalMinutes = ProfileInterval
                        SaveConfigData()
                    End If
                End If
            Else
                .dateDownProfSince.Value = ChooseSmartDownloadDate(Config.LastDownloadDateProfile)
                .dateDownLogSince.Value = ChooseSmartDownloadDate(Config.LastDownloadDateEvent)
                ValidProfileIntervals = modReport.ReturnValidProfileIntervals(False)
                PopulateProfileIntervalComboBox(.cbProfileInterval, VDSSettings.Device.ProfileIntervalMinutes, False)
                If GasMeter IsNot Nothing Then
                    With GasMeter
                        ' The profile tab opens first when profile data can be downloaded and
                        ' either event log or alarm download is unavailable, or the preference is
                        ' "1". Otherwise focus goes to download-all.
                        If .CanDownloadProfileData And (Not .CanDownloadEventLog Or Not .CanDownloadAlarms Or SettingsUserPrefs.Value(FN_FIRST_DOWNLOAD_CONTEXT, "-1") = CStr(1)) Then
                            My.Forms.frmMain.tabDownloadContext.SelectedIndex = 1
                            My.Forms.frmMain.btnDownProfDownload.Select()
                        Else
                            My.Forms.frmMain.btnDownAllDownload.Select()
                        End If
                    End With
                End If
                My.Forms.frmMain.RefreshDownloadAllLabelMessage()
                My.Forms.frmMain.btnDisconnectDownload.Visible = My.Forms.frmMain.IsModeMeterReader
            End If
            .lbProfileInterval.Text = modReport.ReturnProfileIntervalForReport().ToString()
        End With
    End Sub

    ''' <summary>
    ''' Lists the valid intervals with their texts and stores each value in a ComboBoxItem. Item
    ''' index matches array index. The entry equal to DefaultProfileInterval is selected, and none
    ''' is selected if no entry matches.
    ''' </summary>
    Public Sub PopulateProfileIntervalComboBox(ByVal ComboBox As ComboBox, ByVal DefaultProfileInterval As Integer, Optional ByVal ExcludeGlobal As Boolean = True)
        Dim GlobalInterval As Integer = modReport.ReturnProfileIntervalGlobal()
        Dim ReportInterval As Integer = modReport.ReturnProfileIntervalForReport()
        Dim ValidIntervals() As Integer = modReport.ReturnValidProfileIntervals(ExcludeGlobal)
        ComboBox.Items.Clear()
        ' Reset explicitly so that no old selection remains when the default is not among the new
        ' intervals.
        ComboBox.SelectedIndex = -1
        Dim Interval, Index As Integer
        Dim IntervalText As String
        For Index = 0 To ValidIntervals.Length - 1
            Interval = ValidIntervals(Index)
            IntervalText = modReport.ReturnProfileIntervalText(Interval)
            If Not ExcludeGlobal Then
                ' When the global entry is included, its text also shows the current global
                ' interval, as "<global text> <interval text>".
                If Interval = -2 Then IntervalText &= " " & modReport.ReturnProfileIntervalText(GlobalInterval)
            End If
            ComboBox.Items.Add(New ComboBoxItem(IntervalText, Interval))
            If Interval = DefaultProfileInterval Then ComboBox.SelectedIndex = Index
        Next
    End Sub

    'updates DeviceInfo variables from their connected device
    Public Sub UpdateDeviceInfo()
        If VDSDevice IsNot Nothing AndAlso VDSDevice.IsConnected Then
            ' The interval chosen in settings is written into the connected device's data before
            ' it replaces VDSSettings.Device, so the swap keeps that interval.
            VDSDevice.Device.ProfileIntervalMinutes = VDSSettings.Device.ProfileIntervalMinutes
            VDSSettings.Device = VDSDevice.Device
        Else
            ' Without a connected VDS, only the serial number and slave address are taken from an
            ' inline meter, with Inline846 preferred; if neither meter exists, nothing changes.
            If Inline846 IsNot Nothing Then
                VDSSettings.Device.SerialNo = Inline846.SerialNumber
                VDSSettings.Device.AddressSlave = Inline846.AddressSlave.ToString()
            ElseIf Inline845 IsNot Nothing Then
                VDSSettings.Device.SerialNo = Inline845.SerialNumber
                VDSSettings.Device.AddressSlave = Inline845.AddressSlave.ToString()
            End If
        End If

    End Sub


End Module
