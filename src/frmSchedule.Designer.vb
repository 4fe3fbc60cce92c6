<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSchedule
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ListViewItem21 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"000000077", "Y", "Y", "ScheduleGroup0"}, -1)
        Dim ListViewItem22 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"ScheduleGroup0", "0", "19/03/2012 13:42"}, -1)
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSchedule))
        Me.gbScheduleDevices = New System.Windows.Forms.GroupBox()
        Me.chkEvent = New System.Windows.Forms.CheckBox()
        Me.chkProfile = New System.Windows.Forms.CheckBox()
        Me.cbDeviceGroup = New System.Windows.Forms.ComboBox()
        Me.btnApplySettingsToDevices = New System.Windows.Forms.Button()
        Me.lvScheduleDevices = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.gbSchedule = New System.Windows.Forms.GroupBox()
        Me.btnRestoreScheduleData = New System.Windows.Forms.Button()
        Me.btnSaveScheduleData = New System.Windows.Forms.Button()
        Me.chkAutoSave = New System.Windows.Forms.CheckBox()
        Me.lbScheduleSpreadTime = New System.Windows.Forms.Label()
        Me.cbScheduleSpreadTimeUnit = New System.Windows.Forms.ComboBox()
        Me.txtScheduleRepeatCount = New System.Windows.Forms.TextBox()
        Me.lbScheduleRepeat = New System.Windows.Forms.Label()
        Me.cbScheduleRepeatUnit = New System.Windows.Forms.ComboBox()
        Me.txtScheduleRepeatPeriod = New System.Windows.Forms.TextBox()
        Me.chkSchedulerRepeat = New System.Windows.Forms.CheckBox()
        Me.txtScheduleSpreadTime = New System.Windows.Forms.TextBox()
        Me.chkScheduleSpreadTime = New System.Windows.Forms.CheckBox()
        Me.txtScheduleGroupName = New System.Windows.Forms.TextBox()
        Me.lbScheduleName = New System.Windows.Forms.Label()
        Me.gbRecur = New System.Windows.Forms.GroupBox()
        Me.txtRecurQtyWeekly = New System.Windows.Forms.TextBox()
        Me.clbWeeksInMonth = New System.Windows.Forms.CheckedListBox()
        Me.lbMonths = New System.Windows.Forms.Label()
        Me.clbMonthDates = New System.Windows.Forms.CheckedListBox()
        Me.clbMonths = New System.Windows.Forms.CheckedListBox()
        Me.lbRecurType = New System.Windows.Forms.Label()
        Me.lbRecur = New System.Windows.Forms.Label()
        Me.txtRecurQtyDaily = New System.Windows.Forms.TextBox()
        Me.cbMonthType = New System.Windows.Forms.ComboBox()
        Me.clbWeekdaysInMonth = New System.Windows.Forms.CheckedListBox()
        Me.clbWeekdays = New System.Windows.Forms.CheckedListBox()
        Me.rbFreqWeekly = New System.Windows.Forms.RadioButton()
        Me.rbFreqMonthly = New System.Windows.Forms.RadioButton()
        Me.rbFreqDaily = New System.Windows.Forms.RadioButton()
        Me.rbFreqOnce = New System.Windows.Forms.RadioButton()
        Me.dtpStartTime = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpStartDate = New System.Windows.Forms.DateTimePicker()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.gbSchedules = New System.Windows.Forms.GroupBox()
        Me.btnScheduleGroupEnableDisable = New System.Windows.Forms.Button()
        Me.lbScheduleGroups = New System.Windows.Forms.Label()
        Me.btnScheduleGroupDelete = New System.Windows.Forms.Button()
        Me.btnScheduleGroupAdd = New System.Windows.Forms.Button()
        Me.lvScheduleGroups = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnShowHideSchedule = New System.Windows.Forms.Button()
        Me.btnExportToCUS = New System.Windows.Forms.Button()
        Me.gbScheduleDevices.SuspendLayout()
        Me.gbSchedule.SuspendLayout()
        Me.gbRecur.SuspendLayout()
        Me.gbSchedules.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbScheduleDevices
        '
        Me.gbScheduleDevices.Controls.Add(Me.chkEvent)
        Me.gbScheduleDevices.Controls.Add(Me.chkProfile)
        Me.gbScheduleDevices.Controls.Add(Me.cbDeviceGroup)
        Me.gbScheduleDevices.Controls.Add(Me.btnApplySettingsToDevices)
        Me.gbScheduleDevices.Controls.Add(Me.lvScheduleDevices)
        Me.gbScheduleDevices.Location = New System.Drawing.Point(297, 4)
        Me.gbScheduleDevices.Name = "gbScheduleDevices"
        Me.gbScheduleDevices.Size = New System.Drawing.Size(294, 342)
        Me.gbScheduleDevices.TabIndex = 0
        Me.gbScheduleDevices.TabStop = False
        Me.gbScheduleDevices.Text = "Devices"
        '
        'chkEvent
        '
        Me.chkEvent.AutoSize = True
        Me.chkEvent.Location = New System.Drawing.Point(139, 315)
        Me.chkEvent.Name = "chkEvent"
        Me.chkEvent.Size = New System.Drawing.Size(33, 17)
        Me.chkEvent.TabIndex = 5
        Me.chkEvent.Text = "E"
        Me.chkEvent.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.chkEvent.ThreeState = True
        Me.chkEvent.UseVisualStyleBackColor = True
        '
        'chkProfile
        '
        Me.chkProfile.AutoSize = True
        Me.chkProfile.Location = New System.Drawing.Point(97, 315)
        Me.chkProfile.Name = "chkProfile"
        Me.chkProfile.Size = New System.Drawing.Size(33, 17)
        Me.chkProfile.TabIndex = 4
        Me.chkProfile.Text = "P"
        Me.chkProfile.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.chkProfile.ThreeState = True
        Me.chkProfile.UseVisualStyleBackColor = True
        '
        'cbDeviceGroup
        '
        Me.cbDeviceGroup.FormattingEnabled = True
        Me.cbDeviceGroup.Items.AddRange(New Object() {"Show all"})
        Me.cbDeviceGroup.Location = New System.Drawing.Point(178, 311)
        Me.cbDeviceGroup.Name = "cbDeviceGroup"
        Me.cbDeviceGroup.Size = New System.Drawing.Size(110, 21)
        Me.cbDeviceGroup.TabIndex = 3
        Me.cbDeviceGroup.Text = "ScheduleGroup0"
        '
        'btnApplySettingsToDevices
        '
        Me.btnApplySettingsToDevices.Location = New System.Drawing.Point(6, 311)
        Me.btnApplySettingsToDevices.Name = "btnApplySettingsToDevices"
        Me.btnApplySettingsToDevices.Size = New System.Drawing.Size(78, 23)
        Me.btnApplySettingsToDevices.TabIndex = 1
        Me.btnApplySettingsToDevices.Text = "Apply"
        Me.btnApplySettingsToDevices.UseVisualStyleBackColor = True
        '
        'lvScheduleDevices
        '
        Me.lvScheduleDevices.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7})
        Me.lvScheduleDevices.FullRowSelect = True
        Me.lvScheduleDevices.GridLines = True
        ListViewItem21.Checked = True
        ListViewItem21.StateImageIndex = 1
        Me.lvScheduleDevices.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem21})
        Me.lvScheduleDevices.Location = New System.Drawing.Point(6, 19)
        Me.lvScheduleDevices.Name = "lvScheduleDevices"
        Me.lvScheduleDevices.Size = New System.Drawing.Size(282, 285)
        Me.lvScheduleDevices.TabIndex = 0
        Me.lvScheduleDevices.UseCompatibleStateImageBehavior = False
        Me.lvScheduleDevices.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Serial number"
        Me.ColumnHeader4.Width = 76
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Profile"
        Me.ColumnHeader5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader5.Width = 42
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Event"
        Me.ColumnHeader6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader6.Width = 41
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Group"
        Me.ColumnHeader7.Width = 95
        '
        'gbSchedule
        '
        Me.gbSchedule.Controls.Add(Me.btnRestoreScheduleData)
        Me.gbSchedule.Controls.Add(Me.btnSaveScheduleData)
        Me.gbSchedule.Controls.Add(Me.chkAutoSave)
        Me.gbSchedule.Controls.Add(Me.lbScheduleSpreadTime)
        Me.gbSchedule.Controls.Add(Me.cbScheduleSpreadTimeUnit)
        Me.gbSchedule.Controls.Add(Me.txtScheduleRepeatCount)
        Me.gbSchedule.Controls.Add(Me.lbScheduleRepeat)
        Me.gbSchedule.Controls.Add(Me.cbScheduleRepeatUnit)
        Me.gbSchedule.Controls.Add(Me.txtScheduleRepeatPeriod)
        Me.gbSchedule.Controls.Add(Me.chkSchedulerRepeat)
        Me.gbSchedule.Controls.Add(Me.txtScheduleSpreadTime)
        Me.gbSchedule.Controls.Add(Me.chkScheduleSpreadTime)
        Me.gbSchedule.Controls.Add(Me.txtScheduleGroupName)
        Me.gbSchedule.Controls.Add(Me.lbScheduleName)
        Me.gbSchedule.Controls.Add(Me.gbRecur)
        Me.gbSchedule.Controls.Add(Me.rbFreqWeekly)
        Me.gbSchedule.Controls.Add(Me.rbFreqMonthly)
        Me.gbSchedule.Controls.Add(Me.rbFreqDaily)
        Me.gbSchedule.Controls.Add(Me.rbFreqOnce)
        Me.gbSchedule.Controls.Add(Me.dtpStartTime)
        Me.gbSchedule.Controls.Add(Me.Label1)
        Me.gbSchedule.Controls.Add(Me.dtpStartDate)
        Me.gbSchedule.Controls.Add(Me.ShapeContainer1)
        Me.gbSchedule.Enabled = False
        Me.gbSchedule.Location = New System.Drawing.Point(2, 368)
        Me.gbSchedule.Name = "gbSchedule"
        Me.gbSchedule.Size = New System.Drawing.Size(589, 233)
        Me.gbSchedule.TabIndex = 1
        Me.gbSchedule.TabStop = False
        '
        'btnRestoreScheduleData
        '
        Me.btnRestoreScheduleData.Enabled = False
        Me.btnRestoreScheduleData.Location = New System.Drawing.Point(6, 160)
        Me.btnRestoreScheduleData.Name = "btnRestoreScheduleData"
        Me.btnRestoreScheduleData.Size = New System.Drawing.Size(89, 23)
        Me.btnRestoreScheduleData.TabIndex = 25
        Me.btnRestoreScheduleData.Text = "Restore"
        Me.btnRestoreScheduleData.UseVisualStyleBackColor = True
        '
        'btnSaveScheduleData
        '
        Me.btnSaveScheduleData.Enabled = False
        Me.btnSaveScheduleData.Location = New System.Drawing.Point(6, 184)
        Me.btnSaveScheduleData.Name = "btnSaveScheduleData"
        Me.btnSaveScheduleData.Size = New System.Drawing.Size(89, 23)
        Me.btnSaveScheduleData.TabIndex = 24
        Me.btnSaveScheduleData.Text = "Save"
        Me.btnSaveScheduleData.UseVisualStyleBackColor = True
        '
        'chkAutoSave
        '
        Me.chkAutoSave.AutoSize = True
        Me.chkAutoSave.Location = New System.Drawing.Point(10, 210)
        Me.chkAutoSave.Name = "chkAutoSave"
        Me.chkAutoSave.Size = New System.Drawing.Size(74, 17)
        Me.chkAutoSave.TabIndex = 23
        Me.chkAutoSave.Text = "Auto save"
        Me.chkAutoSave.UseVisualStyleBackColor = True
        '
        'lbScheduleSpreadTime
        '
        Me.lbScheduleSpreadTime.AutoSize = True
        Me.lbScheduleSpreadTime.Location = New System.Drawing.Point(447, 185)
        Me.lbScheduleSpreadTime.Name = "lbScheduleSpreadTime"
        Me.lbScheduleSpreadTime.Size = New System.Drawing.Size(34, 13)
        Me.lbScheduleSpreadTime.TabIndex = 22
        Me.lbScheduleSpreadTime.Text = "apart."
        Me.lbScheduleSpreadTime.Visible = False
        '
        'cbScheduleSpreadTimeUnit
        '
        Me.cbScheduleSpreadTimeUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbScheduleSpreadTimeUnit.FormattingEnabled = True
        Me.cbScheduleSpreadTimeUnit.Items.AddRange(New Object() {"minutes", "hours"})
        Me.cbScheduleSpreadTimeUnit.Location = New System.Drawing.Point(379, 181)
        Me.cbScheduleSpreadTimeUnit.Name = "cbScheduleSpreadTimeUnit"
        Me.cbScheduleSpreadTimeUnit.Size = New System.Drawing.Size(62, 21)
        Me.cbScheduleSpreadTimeUnit.TabIndex = 21
        Me.cbScheduleSpreadTimeUnit.Visible = False
        '
        'txtScheduleRepeatCount
        '
        Me.txtScheduleRepeatCount.Location = New System.Drawing.Point(419, 159)
        Me.txtScheduleRepeatCount.MaxLength = 3
        Me.txtScheduleRepeatCount.Name = "txtScheduleRepeatCount"
        Me.txtScheduleRepeatCount.Size = New System.Drawing.Size(39, 20)
        Me.txtScheduleRepeatCount.TabIndex = 20
        '
        'lbScheduleRepeat
        '
        Me.lbScheduleRepeat.AutoSize = True
        Me.lbScheduleRepeat.Location = New System.Drawing.Point(320, 162)
        Me.lbScheduleRepeat.Name = "lbScheduleRepeat"
        Me.lbScheduleRepeat.Size = New System.Drawing.Size(93, 13)
        Me.lbScheduleRepeat.TabIndex = 19
        Me.lbScheduleRepeat.Text = "to a total count of:"
        '
        'cbScheduleRepeatUnit
        '
        Me.cbScheduleRepeatUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbScheduleRepeatUnit.FormattingEnabled = True
        Me.cbScheduleRepeatUnit.Items.AddRange(New Object() {"minutes", "hours"})
        Me.cbScheduleRepeatUnit.Location = New System.Drawing.Point(252, 158)
        Me.cbScheduleRepeatUnit.Name = "cbScheduleRepeatUnit"
        Me.cbScheduleRepeatUnit.Size = New System.Drawing.Size(62, 21)
        Me.cbScheduleRepeatUnit.TabIndex = 18
        '
        'txtScheduleRepeatPeriod
        '
        Me.txtScheduleRepeatPeriod.Location = New System.Drawing.Point(208, 185)
        Me.txtScheduleRepeatPeriod.MaxLength = 3
        Me.txtScheduleRepeatPeriod.Name = "txtScheduleRepeatPeriod"
        Me.txtScheduleRepeatPeriod.Size = New System.Drawing.Size(38, 20)
        Me.txtScheduleRepeatPeriod.TabIndex = 17
        '
        'chkSchedulerRepeat
        '
        Me.chkSchedulerRepeat.AutoSize = True
        Me.chkSchedulerRepeat.Location = New System.Drawing.Point(115, 187)
        Me.chkSchedulerRepeat.Name = "chkSchedulerRepeat"
        Me.chkSchedulerRepeat.Size = New System.Drawing.Size(93, 17)
        Me.chkSchedulerRepeat.TabIndex = 16
        Me.chkSchedulerRepeat.Text = "Repeat every:"
        Me.chkSchedulerRepeat.UseVisualStyleBackColor = True
        '
        'txtScheduleSpreadTime
        '
        Me.txtScheduleSpreadTime.Location = New System.Drawing.Point(334, 182)
        Me.txtScheduleSpreadTime.MaxLength = 3
        Me.txtScheduleSpreadTime.Name = "txtScheduleSpreadTime"
        Me.txtScheduleSpreadTime.Size = New System.Drawing.Size(39, 20)
        Me.txtScheduleSpreadTime.TabIndex = 15
        Me.txtScheduleSpreadTime.Visible = False
        '
        'chkScheduleSpreadTime
        '
        Me.chkScheduleSpreadTime.AutoSize = True
        Me.chkScheduleSpreadTime.Location = New System.Drawing.Point(115, 184)
        Me.chkScheduleSpreadTime.Name = "chkScheduleSpreadTime"
        Me.chkScheduleSpreadTime.Size = New System.Drawing.Size(218, 17)
        Me.chkScheduleSpreadTime.TabIndex = 14
        Me.chkScheduleSpreadTime.Text = "Spread connection times to no less than:"
        Me.chkScheduleSpreadTime.UseVisualStyleBackColor = True
        Me.chkScheduleSpreadTime.Visible = False
        '
        'txtScheduleGroupName
        '
        Me.txtScheduleGroupName.Location = New System.Drawing.Point(99, 19)
        Me.txtScheduleGroupName.Name = "txtScheduleGroupName"
        Me.txtScheduleGroupName.Size = New System.Drawing.Size(117, 20)
        Me.txtScheduleGroupName.TabIndex = 13
        '
        'lbScheduleName
        '
        Me.lbScheduleName.AutoSize = True
        Me.lbScheduleName.Location = New System.Drawing.Point(14, 22)
        Me.lbScheduleName.Name = "lbScheduleName"
        Me.lbScheduleName.Size = New System.Drawing.Size(85, 13)
        Me.lbScheduleName.TabIndex = 12
        Me.lbScheduleName.Text = "Schedule group:"
        '
        'gbRecur
        '
        Me.gbRecur.Controls.Add(Me.txtRecurQtyWeekly)
        Me.gbRecur.Controls.Add(Me.clbWeeksInMonth)
        Me.gbRecur.Controls.Add(Me.lbMonths)
        Me.gbRecur.Controls.Add(Me.clbMonthDates)
        Me.gbRecur.Controls.Add(Me.clbMonths)
        Me.gbRecur.Controls.Add(Me.lbRecurType)
        Me.gbRecur.Controls.Add(Me.lbRecur)
        Me.gbRecur.Controls.Add(Me.txtRecurQtyDaily)
        Me.gbRecur.Controls.Add(Me.cbMonthType)
        Me.gbRecur.Controls.Add(Me.clbWeekdaysInMonth)
        Me.gbRecur.Controls.Add(Me.clbWeekdays)
        Me.gbRecur.Location = New System.Drawing.Point(109, 45)
        Me.gbRecur.Name = "gbRecur"
        Me.gbRecur.Size = New System.Drawing.Size(473, 132)
        Me.gbRecur.TabIndex = 11
        Me.gbRecur.TabStop = False
        '
        'txtRecurQtyWeekly
        '
        Me.txtRecurQtyWeekly.Location = New System.Drawing.Point(211, 13)
        Me.txtRecurQtyWeekly.MaxLength = 2
        Me.txtRecurQtyWeekly.Name = "txtRecurQtyWeekly"
        Me.txtRecurQtyWeekly.Size = New System.Drawing.Size(30, 20)
        Me.txtRecurQtyWeekly.TabIndex = 12
        '
        'clbWeeksInMonth
        '
        Me.clbWeeksInMonth.CheckOnClick = True
        Me.clbWeeksInMonth.FormattingEnabled = True
        Me.clbWeeksInMonth.Items.AddRange(New Object() {"First...", "Second...", "Third...", "Fourth...", "Last..."})
        Me.clbWeeksInMonth.Location = New System.Drawing.Point(214, 32)
        Me.clbWeeksInMonth.Name = "clbWeeksInMonth"
        Me.clbWeeksInMonth.Size = New System.Drawing.Size(91, 79)
        Me.clbWeeksInMonth.TabIndex = 10
        '
        'lbMonths
        '
        Me.lbMonths.AutoSize = True
        Me.lbMonths.Location = New System.Drawing.Point(3, 11)
        Me.lbMonths.Name = "lbMonths"
        Me.lbMonths.Size = New System.Drawing.Size(42, 13)
        Me.lbMonths.TabIndex = 7
        Me.lbMonths.Text = "Months"
        '
        'clbMonthDates
        '
        Me.clbMonthDates.CheckOnClick = True
        Me.clbMonthDates.ColumnWidth = 40
        Me.clbMonthDates.FormattingEnabled = True
        Me.clbMonthDates.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", _
                "31", "Last"})
        Me.clbMonthDates.Location = New System.Drawing.Point(211, 32)
        Me.clbMonthDates.MultiColumn = True
        Me.clbMonthDates.Name = "clbMonthDates"
        Me.clbMonthDates.Size = New System.Drawing.Size(260, 94)
        Me.clbMonthDates.TabIndex = 6
        '
        'clbMonths
        '
        Me.clbMonths.CheckOnClick = True
        Me.clbMonths.ColumnWidth = 90
        Me.clbMonths.FormattingEnabled = True
        Me.clbMonths.Items.AddRange(New Object() {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"})
        Me.clbMonths.Location = New System.Drawing.Point(6, 32)
        Me.clbMonths.MultiColumn = True
        Me.clbMonths.Name = "clbMonths"
        Me.clbMonths.Size = New System.Drawing.Size(196, 94)
        Me.clbMonths.TabIndex = 4
        Me.clbMonths.ThreeDCheckBoxes = True
        '
        'lbRecurType
        '
        Me.lbRecurType.AutoSize = True
        Me.lbRecurType.Location = New System.Drawing.Point(247, 16)
        Me.lbRecurType.Name = "lbRecurType"
        Me.lbRecurType.Size = New System.Drawing.Size(56, 13)
        Me.lbRecurType.TabIndex = 2
        Me.lbRecurType.Text = "weeks on:"
        '
        'lbRecur
        '
        Me.lbRecur.AutoSize = True
        Me.lbRecur.Location = New System.Drawing.Point(140, 15)
        Me.lbRecur.Name = "lbRecur"
        Me.lbRecur.Size = New System.Drawing.Size(65, 13)
        Me.lbRecur.TabIndex = 1
        Me.lbRecur.Text = "Recur every"
        '
        'txtRecurQtyDaily
        '
        Me.txtRecurQtyDaily.Location = New System.Drawing.Point(211, 13)
        Me.txtRecurQtyDaily.MaxLength = 2
        Me.txtRecurQtyDaily.Name = "txtRecurQtyDaily"
        Me.txtRecurQtyDaily.Size = New System.Drawing.Size(30, 20)
        Me.txtRecurQtyDaily.TabIndex = 0
        '
        'cbMonthType
        '
        Me.cbMonthType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMonthType.FormattingEnabled = True
        Me.cbMonthType.Items.AddRange(New Object() {"Days...", "On..."})
        Me.cbMonthType.Location = New System.Drawing.Point(214, 8)
        Me.cbMonthType.Name = "cbMonthType"
        Me.cbMonthType.Size = New System.Drawing.Size(80, 21)
        Me.cbMonthType.TabIndex = 9
        '
        'clbWeekdaysInMonth
        '
        Me.clbWeekdaysInMonth.CheckOnClick = True
        Me.clbWeekdaysInMonth.FormattingEnabled = True
        Me.clbWeekdaysInMonth.Items.AddRange(New Object() {"Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday"})
        Me.clbWeekdaysInMonth.Location = New System.Drawing.Point(307, 17)
        Me.clbWeekdaysInMonth.Name = "clbWeekdaysInMonth"
        Me.clbWeekdaysInMonth.Size = New System.Drawing.Size(87, 109)
        Me.clbWeekdaysInMonth.TabIndex = 11
        '
        'clbWeekdays
        '
        Me.clbWeekdays.CheckOnClick = True
        Me.clbWeekdays.FormattingEnabled = True
        Me.clbWeekdays.Items.AddRange(New Object() {"Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday"})
        Me.clbWeekdays.Location = New System.Drawing.Point(308, 16)
        Me.clbWeekdays.Name = "clbWeekdays"
        Me.clbWeekdays.Size = New System.Drawing.Size(87, 109)
        Me.clbWeekdays.TabIndex = 5
        '
        'rbFreqWeekly
        '
        Me.rbFreqWeekly.AutoSize = True
        Me.rbFreqWeekly.Location = New System.Drawing.Point(17, 95)
        Me.rbFreqWeekly.Name = "rbFreqWeekly"
        Me.rbFreqWeekly.Size = New System.Drawing.Size(61, 17)
        Me.rbFreqWeekly.TabIndex = 9
        Me.rbFreqWeekly.Text = "Weekly"
        Me.rbFreqWeekly.UseVisualStyleBackColor = True
        '
        'rbFreqMonthly
        '
        Me.rbFreqMonthly.AutoSize = True
        Me.rbFreqMonthly.Location = New System.Drawing.Point(17, 118)
        Me.rbFreqMonthly.Name = "rbFreqMonthly"
        Me.rbFreqMonthly.Size = New System.Drawing.Size(62, 17)
        Me.rbFreqMonthly.TabIndex = 8
        Me.rbFreqMonthly.Text = "Monthly"
        Me.rbFreqMonthly.UseVisualStyleBackColor = True
        '
        'rbFreqDaily
        '
        Me.rbFreqDaily.AutoSize = True
        Me.rbFreqDaily.Location = New System.Drawing.Point(17, 72)
        Me.rbFreqDaily.Name = "rbFreqDaily"
        Me.rbFreqDaily.Size = New System.Drawing.Size(48, 17)
        Me.rbFreqDaily.TabIndex = 7
        Me.rbFreqDaily.Text = "Daily"
        Me.rbFreqDaily.UseVisualStyleBackColor = True
        '
        'rbFreqOnce
        '
        Me.rbFreqOnce.AutoSize = True
        Me.rbFreqOnce.Checked = True
        Me.rbFreqOnce.Location = New System.Drawing.Point(17, 49)
        Me.rbFreqOnce.Name = "rbFreqOnce"
        Me.rbFreqOnce.Size = New System.Drawing.Size(67, 17)
        Me.rbFreqOnce.TabIndex = 6
        Me.rbFreqOnce.TabStop = True
        Me.rbFreqOnce.Text = "One time"
        Me.rbFreqOnce.UseVisualStyleBackColor = True
        '
        'dtpStartTime
        '
        Me.dtpStartTime.CustomFormat = ""
        Me.dtpStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpStartTime.Location = New System.Drawing.Point(416, 19)
        Me.dtpStartTime.Name = "dtpStartTime"
        Me.dtpStartTime.ShowUpDown = True
        Me.dtpStartTime.Size = New System.Drawing.Size(88, 20)
        Me.dtpStartTime.TabIndex = 5
        Me.dtpStartTime.Value = New Date(2012, 3, 14, 15, 30, 0, 0)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(282, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Start:"
        '
        'dtpStartDate
        '
        Me.dtpStartDate.CustomFormat = ""
        Me.dtpStartDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpStartDate.Location = New System.Drawing.Point(320, 19)
        Me.dtpStartDate.Name = "dtpStartDate"
        Me.dtpStartDate.Size = New System.Drawing.Size(90, 20)
        Me.dtpStartDate.TabIndex = 3
        Me.dtpStartDate.Value = New Date(2012, 3, 14, 15, 30, 0, 0)
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(583, 214)
        Me.ShapeContainer1.TabIndex = 10
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.X1 = 96
        Me.LineShape1.X2 = 96
        Me.LineShape1.Y1 = 33
        Me.LineShape1.Y2 = 210
        '
        'gbSchedules
        '
        Me.gbSchedules.Controls.Add(Me.btnExportToCUS)
        Me.gbSchedules.Controls.Add(Me.btnScheduleGroupEnableDisable)
        Me.gbSchedules.Controls.Add(Me.lbScheduleGroups)
        Me.gbSchedules.Controls.Add(Me.btnScheduleGroupDelete)
        Me.gbSchedules.Controls.Add(Me.btnScheduleGroupAdd)
        Me.gbSchedules.Controls.Add(Me.lvScheduleGroups)
        Me.gbSchedules.Location = New System.Drawing.Point(3, 4)
        Me.gbSchedules.Name = "gbSchedules"
        Me.gbSchedules.Size = New System.Drawing.Size(293, 342)
        Me.gbSchedules.TabIndex = 3
        Me.gbSchedules.TabStop = False
        Me.gbSchedules.Text = "Schedule groups"
        '
        'btnScheduleGroupEnableDisable
        '
        Me.btnScheduleGroupEnableDisable.Location = New System.Drawing.Point(87, 310)
        Me.btnScheduleGroupEnableDisable.Name = "btnScheduleGroupEnableDisable"
        Me.btnScheduleGroupEnableDisable.Size = New System.Drawing.Size(114, 23)
        Me.btnScheduleGroupEnableDisable.TabIndex = 4
        Me.btnScheduleGroupEnableDisable.Text = "Disable"
        Me.btnScheduleGroupEnableDisable.UseVisualStyleBackColor = True
        '
        'lbScheduleGroups
        '
        Me.lbScheduleGroups.ForeColor = System.Drawing.Color.Silver
        Me.lbScheduleGroups.Location = New System.Drawing.Point(64, 149)
        Me.lbScheduleGroups.Name = "lbScheduleGroups"
        Me.lbScheduleGroups.Size = New System.Drawing.Size(169, 37)
        Me.lbScheduleGroups.TabIndex = 3
        Me.lbScheduleGroups.Text = "No schedule groups exist. Click 'Add new' to create a new group"
        Me.lbScheduleGroups.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnScheduleGroupDelete
        '
        Me.btnScheduleGroupDelete.Enabled = False
        Me.btnScheduleGroupDelete.Location = New System.Drawing.Point(207, 310)
        Me.btnScheduleGroupDelete.Name = "btnScheduleGroupDelete"
        Me.btnScheduleGroupDelete.Size = New System.Drawing.Size(81, 24)
        Me.btnScheduleGroupDelete.TabIndex = 2
        Me.btnScheduleGroupDelete.Text = "Delete"
        Me.btnScheduleGroupDelete.UseVisualStyleBackColor = True
        '
        'btnScheduleGroupAdd
        '
        Me.btnScheduleGroupAdd.Location = New System.Drawing.Point(6, 310)
        Me.btnScheduleGroupAdd.Name = "btnScheduleGroupAdd"
        Me.btnScheduleGroupAdd.Size = New System.Drawing.Size(75, 24)
        Me.btnScheduleGroupAdd.TabIndex = 1
        Me.btnScheduleGroupAdd.Text = "Add new"
        Me.btnScheduleGroupAdd.UseVisualStyleBackColor = True
        '
        'lvScheduleGroups
        '
        Me.lvScheduleGroups.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvScheduleGroups.FullRowSelect = True
        Me.lvScheduleGroups.GridLines = True
        Me.lvScheduleGroups.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem22})
        Me.lvScheduleGroups.Location = New System.Drawing.Point(6, 19)
        Me.lvScheduleGroups.MultiSelect = False
        Me.lvScheduleGroups.Name = "lvScheduleGroups"
        Me.lvScheduleGroups.Size = New System.Drawing.Size(282, 285)
        Me.lvScheduleGroups.TabIndex = 0
        Me.lvScheduleGroups.UseCompatibleStateImageBehavior = False
        Me.lvScheduleGroups.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Name"
        Me.ColumnHeader1.Width = 92
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Devices"
        Me.ColumnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ColumnHeader2.Width = 51
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Next scheduled time"
        Me.ColumnHeader3.Width = 110
        '
        'btnShowHideSchedule
        '
        Me.btnShowHideSchedule.Location = New System.Drawing.Point(9, 343)
        Me.btnShowHideSchedule.Name = "btnShowHideSchedule"
        Me.btnShowHideSchedule.Size = New System.Drawing.Size(577, 25)
        Me.btnShowHideSchedule.TabIndex = 26
        Me.btnShowHideSchedule.Text = "VIEW SCHEDULE"
        Me.btnShowHideSchedule.UseVisualStyleBackColor = True
        '
        'btnExportToCUS
        '
        Me.btnExportToCUS.Enabled = False
        Me.btnExportToCUS.Location = New System.Drawing.Point(232, 280)
        Me.btnExportToCUS.Name = "btnExportToCUS"
        Me.btnExportToCUS.Size = New System.Drawing.Size(55, 24)
        Me.btnExportToCUS.TabIndex = 5
        Me.btnExportToCUS.Text = "Export..."
        Me.btnExportToCUS.UseVisualStyleBackColor = True
        '
        'frmSchedule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(594, 604)
        Me.Controls.Add(Me.btnShowHideSchedule)
        Me.Controls.Add(Me.gbScheduleDevices)
        Me.Controls.Add(Me.gbSchedules)
        Me.Controls.Add(Me.gbSchedule)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSchedule"
        Me.Text = "Schedule Manager"
        Me.gbScheduleDevices.ResumeLayout(False)
        Me.gbScheduleDevices.PerformLayout()
        Me.gbSchedule.ResumeLayout(False)
        Me.gbSchedule.PerformLayout()
        Me.gbRecur.ResumeLayout(False)
        Me.gbRecur.PerformLayout()
        Me.gbSchedules.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbScheduleDevices As System.Windows.Forms.GroupBox
    Friend WithEvents lvScheduleDevices As System.Windows.Forms.ListView
    Friend WithEvents btnApplySettingsToDevices As System.Windows.Forms.Button
    Friend WithEvents gbSchedule As System.Windows.Forms.GroupBox
    Friend WithEvents gbRecur As System.Windows.Forms.GroupBox
    Friend WithEvents clbMonthDates As System.Windows.Forms.CheckedListBox
    Friend WithEvents clbWeekdays As System.Windows.Forms.CheckedListBox
    Friend WithEvents clbMonths As System.Windows.Forms.CheckedListBox
    Friend WithEvents lbRecurType As System.Windows.Forms.Label
    Friend WithEvents lbRecur As System.Windows.Forms.Label
    Friend WithEvents txtRecurQtyDaily As System.Windows.Forms.TextBox
    Friend WithEvents rbFreqWeekly As System.Windows.Forms.RadioButton
    Friend WithEvents rbFreqMonthly As System.Windows.Forms.RadioButton
    Friend WithEvents rbFreqDaily As System.Windows.Forms.RadioButton
    Friend WithEvents rbFreqOnce As System.Windows.Forms.RadioButton
    Friend WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtpStartDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents cbMonthType As System.Windows.Forms.ComboBox
    Friend WithEvents lbMonths As System.Windows.Forms.Label
    Friend WithEvents clbWeeksInMonth As System.Windows.Forms.CheckedListBox
    Friend WithEvents txtScheduleSpreadTime As System.Windows.Forms.TextBox
    Friend WithEvents chkScheduleSpreadTime As System.Windows.Forms.CheckBox
    Friend WithEvents txtScheduleGroupName As System.Windows.Forms.TextBox
    Friend WithEvents lbScheduleName As System.Windows.Forms.Label
    Friend WithEvents txtScheduleRepeatCount As System.Windows.Forms.TextBox
    Friend WithEvents lbScheduleRepeat As System.Windows.Forms.Label
    Friend WithEvents cbScheduleRepeatUnit As System.Windows.Forms.ComboBox
    Friend WithEvents txtScheduleRepeatPeriod As System.Windows.Forms.TextBox
    Friend WithEvents chkSchedulerRepeat As System.Windows.Forms.CheckBox
    Friend WithEvents lbScheduleSpreadTime As System.Windows.Forms.Label
    Friend WithEvents cbScheduleSpreadTimeUnit As System.Windows.Forms.ComboBox
    Friend WithEvents gbSchedules As System.Windows.Forms.GroupBox
    Friend WithEvents btnScheduleGroupDelete As System.Windows.Forms.Button
    Friend WithEvents btnScheduleGroupAdd As System.Windows.Forms.Button
    Friend WithEvents lvScheduleGroups As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lbScheduleGroups As System.Windows.Forms.Label
    Friend WithEvents clbWeekdaysInMonth As System.Windows.Forms.CheckedListBox
    Friend WithEvents txtRecurQtyWeekly As System.Windows.Forms.TextBox
    Friend WithEvents chkAutoSave As System.Windows.Forms.CheckBox
    Friend WithEvents btnRestoreScheduleData As System.Windows.Forms.Button
    Friend WithEvents btnSaveScheduleData As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents cbDeviceGroup As System.Windows.Forms.ComboBox
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkProfile As System.Windows.Forms.CheckBox
    Friend WithEvents chkEvent As System.Windows.Forms.CheckBox
    Friend WithEvents btnScheduleGroupEnableDisable As System.Windows.Forms.Button
    Friend WithEvents btnShowHideSchedule As System.Windows.Forms.Button
    Friend WithEvents btnExportToCUS As System.Windows.Forms.Button
End Class
