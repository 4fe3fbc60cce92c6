' Turns schedule-group records into concrete event dates, expands them into per-device task
' records, and then picks and runs due tasks one at a time and records how each one ends.
' ReturnScheduleTimes expands one group's recurrence rules, plus any repeat period, into a date
' array. ReturnScheduledTasks merges the arrays of all groups in time order into one linked list
' with one record per device, placing pending re-attempt records first. ReturnNextScheduledEvent
' and HandleScheduler scan trScheduledEvents for the next due task and start a connection for it,
' and HandleSchedulerTaskEnd later writes SchedulerStatus and SchedulerMessage back into that
' record. The module fields are the shared state. While ScheduledEventTextRecord is set, no other
' task is picked, so either the failure path in HandleScheduler or HandleSchedulerTaskEnd must
' clear it.
Imports System.Text.RegularExpressions


Module modScheduler

    ''' <summary>
    ''' Field-name keys passed to CTextRecord Value, SetValue, FindAll and CopyValues;
    ''' schedule-group, scheduled-device and task records all store their values under these keys.
    ''' </summary>
    Public Const FN_ID As String = "ID"
    Public Const FN_NAME As String = "NAME"
    Public Const FN_DEVICE_COUNT As String = "DEVCNT"
    Public Const FN_DATE As String = "DATE"
    Public Const FN_TIME As String = "TIME"
    ''' <summary>
    ''' ReturnScheduleTimes picks its expansion branch from this value; any value other than the
    ''' four RT_ constants shows an error box and yields no base dates.
    ''' </summary>
    Public Const FN_RECUR_TYPE As String = "RTYPE" ' 1=once; D=daily; W=weekly; M=monthly
    Public Const FN_RECUR_COUNT_DAY As String = "RCD"
    Public Const FN_RECUR_COUNT_WEEK As String = "RCW"
    ''' <summary>
    ''' ReturnDayInWeekIndexes matches three-letter names SUN to SAT, separated by commas, in either
    ''' case.
    ''' </summary>
    Public Const FN_WEEKLY_DAYS As String = "WDAYS" ' SU/MO/TU/WE/TH/FR/SA
    Public Const FN_MONTHS As String = "MONTHS"
    Public Const FN_MONTH_TYPE As String = "MTYPE" '  D=dates in month, W=weeks in month
    ''' <summary>
    ''' ReturnDayInMonthIndexes maps entries 1 to 31 onto indexes 0 to 30 and LAST onto index 31.
    ''' </summary>
    Public Const FN_MONTH_DATES As String = "MDATES" '1-31,LAST
    ''' <summary>
    ''' Read through ReturnWeekInMonthIndexes against MAP_ITEMS_WEEKS_IN_MONTH, so the last week is
    ''' selected by the entry L.
    ''' </summary>
    Public Const FN_MONTH_WEEKS As String = "MWKS" '1-4,LAST
    Public Const FN_MONTH_WEEK_DAYS As String = "MWDAYS" ' SU/MO/TU/WE/TH/FR/SA
    ''' <summary>
    ''' Period text such as 10min or 2hr, split by GetTimePeriodComponents; a leading ! marks the
    ''' repeat as disabled.
    ''' </summary>
    Public Const FN_REPEAT_PERIOD As String = "RPTP"
    ''' <summary>
    ''' Total occurrences per scheduled date, including the first; ReturnScheduleTimes adds repeats
    ''' only when this is above 1.
    ''' </summary>
    Public Const FN_REPEAT_COUNT As String = "RPTCNT"
    Public Const FN_CONNECTION_PERIOD_MIN As String = "CONPM"
    Public Const FN_FIELD_NAME As String = "FIELDNAME"
    Public Const FN_COLUMN_WIDTH As String = "COLWDTH"
    Public Const FN_FLAGS As String = "FLAGS"
    Public Const FN_EDIT_LIST As String = "EDITLST"

    Public Const FN_SCHEDULE_EVENT As String = "E" ' 1=true, 0=false; binary flag; if 1 then item is part of the scheduled calibration event
    Public Const FN_SCHEDULE_PROFILE As String = "P" ' 1=true, 0=false; binary flag; if 1 then item is part of the scheduled profile event
    Public Const FN_SCHEDULE_GROUP_ID As String = "GID" ' record in _scheduleDevice.csv will have a matching GID value to the ID value of a record in _schedulGroup.csv
    Public Const FN_DATE_TIME As String = "DT" ' scheduled profile date and time in format dd/mm/yyyy hh:mm (24hr time)
    ''' <summary>
    ''' Holds ReturnRelativeDateText output for display; CopyUniqueFailedTasks overwrites it with
    ''' the raw DT text in failed-task records.
    ''' </summary>
    Public Const FN_DATE_TIME_DRESSED As String = "DTD"
    Public Const FN_ENABLED As String = "ENBLD" ' 1=schedule is enabled; 0=schedule is disabled
    Public Const FN_STATUS As String = "STATUS" ' text reflects the most recent schedule status (not attempted=null, completed, failed, retry)
    Public Const FN_MESSAGE As String = "MSG" ' text from devices worth displaying and/or logging
    Public Const FN_MESSAGE_EDIT As String = "MSGEDIT" ' temporary field used while editing schedule groups
    ''' <summary>
    ''' On task records this counts retries already taken and is raised by ReturnNextScheduledEvent;
    ''' in the scheduler settings record the same key holds MaxRetryCount.
    ''' </summary>
    Public Const FN_COUNT_RETRY As String = "CNTRETRY"
    Public Const FN_VALUE As String = "VAL"
    Public Const FN_UNIT As String = "UNIT"
    Public Const FN_CODE As String = "CODE"
    Public Const FN_DETECT_ON_CONNECT As String = "DETECTONCONNECT"
    Public Const FN_TIME_TOLERANCE_NOTIFY As String = "TIMETOLNOTIFY"
    Public Const FN_TIME_TOLERANCE_AUTO As String = "TIMETOLAUTO"

    Public Const FN_ASSUME_DEVICE_TYPE_FROM_SERIAL As String = "DEVTYPEFROMSER" ' 1=assume based on serial number

    Public Const MONTH_TYPE_DAYS_IN_MONTH As String = "D" '  D=dates in month, W=weeks in month
    Public Const MONTH_TYPE_WEEKS_IN_MONTH As String = "W" '  D=dates in month, W=weeks in month

    ''' <summary>
    ''' Flags are stored and compared as the strings "1" and "0", never parsed as numbers.
    ''' </summary>
    Public Const FV_TRUE As String = "1"
    Public Const FV_FALSE As String = "0"

    ''' <summary>
    ''' An empty FN_STATUS means not yet attempted; ReturnNextScheduledEvent skips COMPLETED and
    ''' FAIL records and only re-offers RETRY records while their retry count allows.
    ''' </summary>
    Public Const FV_STATUS_COMPLETED As String = "COMPLETED"
    Public Const FV_STATUS_FAIL As String = "FAIL"
    Public Const FV_STATUS_RETRY As String = "RETRY"

    Public Const DFV_RECUR_TYPE As String = "1"
    Public Const DFV_COUNT_RECUR As String = "1"
    Public Const DFV_COUNT_REPEAT As String = "1"
    Public Const DFV_CONNECTION_PERIOD_MIN As String = "!1min"
    ''' <summary>
    ''' Because of the leading !, GetTimePeriodComponents parses this default as 10 min with
    ''' ReturnedEnabled False, so by default no repeats are added.
    ''' </summary>
    Public Const DFV_REPEAT_PERIOD As String = "!10min"
    Public Const DFV_REPEAT_COUNT As String = "1"
    Public Const DFV_MONTH_TYPE As String = "D"
    Public Const DFV_SCHEDULE_PROFILE As String = "1"
    Public Const DFV_SCHEDULE_EVENT As String = "1"
    Public Const DFV_ENABLED As String = FV_TRUE
    Public Const DFV_DEVICE_COUNT As String = "0"
    ''' <summary>
    ''' ReturnNextScheduledEvent and HandleSchedulerTaskEnd read this as MaxRetryCount and number
    ''' attempts 1 to MaxRetryCount+1, which is 4 attempts with this default.
    ''' </summary>
    Public Const DFV_SCHEDULER_COUNT_RETRY As String = "3" ' total count to attempt to run task (2 = once + 1 retry)
    Public Const DFV_DETECT_ON_CONNECT As String = "1" ' 1=true, 0=false
    ''' <summary>
    ''' These three are variables rather than constants, so other code can change them at run time.
    ''' </summary>
    Public DFV_PROFILE_INTERVAL_GLOBAL As String = "60"
    Public DFV_PROFILE_INTERVAL_DEVICE_TYPE As String = CStr(-2)
    Public DFV_PROFILE_INTERVAL_DEVICE As String = CStr(-2)
    Public Const DFV_TIME_TOLERANCE_NOTIFY As String = "!60" ' seconds; if current device clock and pc clock are more than this value apart at connection, alarm is sent
    Public Const DFV_TIME_TOLERANCE_AUTO As String = "!2" ' seconds; if current pc clock and device clock  are more than this value apart at connection, set device clock to pc time
    Public Const DFV_ASSUME_DEVICE_TYPE_FROM_SERIAL As String = FV_TRUE
    Public Const DFV_PATH_DUPLICATE_RAW As String = ""
    Public Const UNIT_TEXT_HOURS As String = "hr"
    Public Const UNIT_TEXT_MINUTES As String = "min"
    Public Const MONTH_TYPES As String = "DW"
    ''' <summary>
    ''' The position in this list is the week index. L sits at index 4, which
    ''' ReturnValidDayInMonthIndexes sends to its last-week branch.
    ''' </summary>
    Public Const MAP_ITEMS_WEEKS_IN_MONTH As String = "1,2,3,4,L"
    ''' <summary>
    ''' Matches the three-letter entries of the weekday and month tables used by
    ''' ReturnDayInWeekIndexes and ReturnMonthInYearIndexes.
    ''' </summary>
    Public Const LENGTH_ITEM_DAYS As Integer = 3
    Public Const LENGTH_ITEM_MONTHS As Integer = 3
    Public Const RT_ONCE As String = "1"
    Public Const RT_DAILY As String = "D"
    Public Const RT_WEEKLY As String = "W"
    Public Const RT_MONTH As String = "M"

    Public Const FORMAT_DATE_KEY_DATE As String = "d-MMM-yy"
    Public Const FORMAT_DATE As String = "dd/MM/yyyy"
    Public Const FORMAT_TIME As String = "HH:mm"
    ''' <summary>
    ''' DT values are written in this 24-hour form, and ReturnNextScheduledEvent reads them back
    ''' through DateParse.
    ''' </summary>
    Public Const FORMAT_DATE_TIME As String = FORMAT_DATE & " " & FORMAT_TIME
    ''' <summary>
    ''' 12-hour time with AM/PM appended and no space, e.g. 14:30 becomes 02:30PM.
    ''' </summary>
    Public Const FORMAT_TIME_DRESSED As String = "hh:mmtt"
    Public Const FORMAT_DATE_TIME_DRESSED As String = "dd/MM/yyyy hh:mmtt"
    Public Const FORMAT_SERIAL_NUMBER As String = "000000000"
    Public Const FORMAT_PROGRESS_DATA_DOWNLOAD As String = "0"
    Public Const FORMAT_TIME_OFFSET As String = "0.0"
    Public Const FORMAT_ELAPSED_SECONDS As String = "0"
    Public Const FORMAT_FULL_SCALE_THRESHOLD As String = "0.0"
    Public Const FORMAT_QTY_PACKETS As String = "0.0"

    ''' <summary>
    ''' Caps the base dates ReturnScheduleTimes returns per group and is the default task limit;
    ''' ReturnNextScheduledTaskTimeForAllDevices also uses it as a number of years for its cut-off.
    ''' </summary>
    Public Const MAX_SCHEDULE_ENTRIES As Integer = 100
    Public Const DAYS_IN_WEEK As Integer = 7
    ''' <summary>
    ''' Equals the index that LAST receives from ReturnDayInMonthIndexes;
    ''' ReturnValidDayInMonthIndexes tests the literal 31 for the same value.
    ''' </summary>
    Private Const INDEX_LAST_DAY_OF_MONTH As Integer = 31
    ''' <summary>
    ''' Equals the index of L in MAP_ITEMS_WEEKS_IN_MONTH; the week-based
    ''' ReturnValidDayInMonthIndexes tests WeekInMonthIndex &lt; 4 for the same split.
    ''' </summary>
    Private Const INDEX_LAST_WEEK_OF_MONTH As Integer = 4

    Public Const FLAG_MARKED As String = "MRK"
    Public Const FLAG_LOG_NOTIFICATIONS As String = "L"
    Public Const DELIMITER_CHECKEDLIST As String = ","

    ''' <summary>
    ''' Per-group cursor used by ReturnScheduledTasks to merge the date lists of all groups in time
    ''' order.
    ''' </summary>
    Private Structure StructScheduleGroupDates
        ''' <summary>
        ''' Dates hold the output of ReturnScheduleTimes for the group, and Index is the next date
        ''' not yet turned into tasks.
        ''' </summary>
        Public Dates() As Date
        Public Index As Integer
        Public ScheduleGroup As CTextRecord
    End Structure

    Public trScheduleGroups As CTextRecord '= tr file contents for schedule groups
    Public trScheduleDevices As CTextRecord '= tr file contents for scheduled devices
    ''' <summary>
    ''' Failed-task list, grown by CopyUniqueFailedTasks, pruned by HandleSchedulerTaskEnd on
    ''' success, and written by SaveScheduleData.
    ''' </summary>
    Public trSchedulerFailedTasks As CTextRecord
    ''' <summary>
    ''' When set, ReturnScheduledTasks takes this list as the head of its result and clears the
    ''' field, so each re-attempt list is handed out once.
    ''' </summary>
    Public trScheduledEventsReAttempt As CTextRecord
    ''' <summary>
    ''' ReturnNextScheduledEvent rescans this list from its head on every pass.
    ''' </summary>
    Public trScheduledEvents As CTextRecord '= calculated events, merged
    ''' <summary>
    ''' In manual mode HandleScheduler refreshes the task summary controls once SchedulerClock
    ''' reaches this time.
    ''' </summary>
    Public SchedulerRefreshEventsTime As DateTime
    Public boolOnlyProcessScheduleReAttempts As Boolean = False '= true then only access re-attempts records.  No normal event timing checks are done
    Public boolScheduledTaskEnded As Boolean = False
    ''' <summary>
    ''' HandleScheduler uses this in place of Now for due checks, and ReturnRelativeDateText gets it
    ''' as the reference for Today and Tomorrow.
    ''' </summary>
    Public SchedulerClock As DateTime = Now
    Public SchedulerClockOffset As New TimeSpan(0L)
    ''' <summary>
    ''' Set through ByRef by ReturnNextScheduledEvent; PopulateScheduleTaskSummaryListView resets it
    ''' to DateTime.MaxValue.
    ''' </summary>
    Public ScheduledEventTime As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Task currently in progress. While it is Nothing, HandleScheduler asks
    ''' ReturnNextScheduledEvent for a new task; the failure path in HandleScheduler and
    ''' HandleSchedulerTaskEnd clear it.
    ''' </summary>
    Public ScheduledEventTextRecord As CTextRecord = Nothing
    ''' <summary>
    ''' Last record returned by ReturnNextScheduledEvent; the list-row lookup and the failure
    ''' marking in HandleScheduler use this field.
    ''' </summary>
    Public trScheduledEvent As CTextRecord = Nothing
    ''' <summary>
    ''' ReturnNextScheduledEvent resets these to empty and RETRY before each pick, and
    ''' HandleSchedulerTaskEnd copies both into the task, so a run that never sets them counts as a
    ''' retry with no message.
    ''' </summary>
    Public SchedulerMessage As String = ""
    Public SchedulerStatus As String = ""

    ''' <summary>
    ''' Chooses the look-ahead span in ReturnCutOffDate and its wording in
    ''' ReturnScheduleSummaryPeriodDescription.
    ''' </summary>
    Public Enum EnumCutOffPeriodConstants
        copDay = 0
        copWeek = 1
        copMonth = 2
        copYear = 3
    End Enum

    ''' <summary>
    ''' Returns event dates for one group that are not before ReferenceDate and before CutOffDate,
    ''' at most MaxScheduleDates base dates, ascending except where month-day lists give
    ''' out-of-order indexes, then merges in repeat occurrences. A disabled group yields no base
    ''' dates.
    ''' </summary>
    Public Function ReturnScheduleTimes(ByVal ScheduleGroupTextRecord As CTextRecord, ByVal ReferenceDate As Date, _
                                            ByVal CutOffDate As Date, _
                                            Optional ByVal MaxScheduleDates As Integer = MAX_SCHEDULE_ENTRIES) As Date()
        Dim ReturnedDates(-1) As Date '= return array containing schedule dates
        Dim i As CTextRecord '= schedule record pointer
        Dim RecurType As String '= recur type code
        Dim MonthType As String '= day or week in month designator
        Dim AnchorDate As Date
        Dim StartDate As Date
        Dim StartDateText As String
        Dim StartTimeText As String
        Dim RecurCountDay As Integer '= number of days between recurrences (daily or monthly recur type)
        Dim RecurCountWeek As Integer '= number of weeks between recurrences (weekly recur type)
        Dim DaysAdded As Integer = 0 '= quantity of days from repeat start date
        Dim WeekOffset As Integer = 0
        Dim RawEventDate As Date '= unadjusted date
        Dim FirstDayOfWeek As Date
        Dim FirstDayOfMonth As Date
        Dim MonthInYearIndex As Integer
        Dim CurrentMonthInYearIndex As Integer
        Dim DayInWeekIndexes(-1) As Integer
        Dim MonthsInYear(-1) As Integer
        Dim DatesInMonth(-1) As Integer
        Dim EventIndexesInMonth(-1) As Integer
        Dim WeekInMonthEventIndexes(-1) As Integer
        Dim WeekDaysText As String = ""
        Dim TargetMonth As Date 'the first day of the month in which to generate records
        Dim RepeatDates() As Date
        Dim ItemIndex As Integer
        Dim ReturnedRepeatEnabled As Boolean = False
        Dim ReturnedRepeatPeriod As String = ""
        Dim ReturnedRepeatUnit As String = ""
        ' Val followed by CInt turns text that is missing or not numeric into 0, which, like 1,
        ' adds no repeats.
        Dim RepeatCount As Integer = CInt(Val(ScheduleGroupTextRecord.Value(ModScheduler.FN_REPEAT_COUNT, ModScheduler.DFV_REPEAT_COUNT)))
        Dim floatRepeatPeriod As Single
        Dim arrayAllDates(-1) As Date
        Dim IteratorNumber As Integer
        ' The requested count is passed through ReturnBoundedValue with the limits 1 and
        ' MAX_SCHEDULE_ENTRIES before any loop compares against it.
        MaxScheduleDates = ReturnBoundedValue(MaxScheduleDates, 1, ModScheduler.MAX_SCHEDULE_ENTRIES)
        i = ScheduleGroupTextRecord
        If (Not i Is Nothing) Then
            'extract common values
            If (i.Value(ModScheduler.FN_ENABLED, ModScheduler.DFV_ENABLED) = ModScheduler.FV_TRUE) Then
                ' A missing DATE or TIME falls back to the current date or time; DateParse returns
                ' DateTime.MinValue for text it cannot read.
                StartDateText = i.Value(ModScheduler.FN_DATE, Format(Now, ModScheduler.FORMAT_DATE))
                StartTimeText = i.Value(ModScheduler.FN_TIME, Format(Now, ModScheduler.FORMAT_TIME))
                StartDate = modGlobal.DateParse(StartDateText & " " & StartTimeText, DateTime.MinValue)
                RecurType = i.Value(ModScheduler.FN_RECUR_TYPE, ModScheduler.DFV_RECUR_TYPE)
                ' Every later date is derived from AnchorDate with AddDays or AddMonths, so the
                ' time of day from TIME carries into every generated date.
                AnchorDate = StartDate
                RawEventDate = AnchorDate
                Select Case RecurType
                    Case ModScheduler.RT_ONCE
                        ' A one-off date is returned whenever it is not before ReferenceDate,
                        ' without checking CutOffDate or the cap.
                        If (ReferenceDate <= RawEventDate) Then ReturnedDates = {RawEventDate}
                    Case ModScheduler.RT_DAILY
                        ' Example: anchor 1st at 09:00, RCD 2, reference the 4th at 00:00: the 1st
                        ' and 3rd are skipped but still stepped over, then the 5th, 7th and so on
                        ' are returned until the cut-off or the cap.
                        RecurCountDay = CInt(i.Value(ModScheduler.FN_RECUR_COUNT_DAY, ModScheduler.DFV_COUNT_RECUR))
                        While ((RawEventDate < CutOffDate) And (ReturnedDates.Length < MaxScheduleDates))
                            If (Not (RawEventDate < ReferenceDate)) Then AppendDate(ReturnedDates, RawEventDate)
                            DaysAdded = DaysAdded + RecurCountDay
                            RawEventDate = AnchorDate.AddDays(DaysAdded)
                        End While
                    Case ModScheduler.RT_WEEKLY
                        RecurCountWeek = CInt(i.Value(ModScheduler.FN_RECUR_COUNT_WEEK, ModScheduler.DFV_COUNT_RECUR))
                        WeekDaysText = i.Value(ModScheduler.FN_WEEKLY_DAYS, "")
                        DayInWeekIndexes = ReturnDayInWeekIndexes(WeekDaysText, ModScheduler.DELIMITER_CHECKEDLIST)
                        ' With no weekdays selected, the date repeats on the anchor's own weekday
                        ' every RecurCountWeek weeks.
                        If (DayInWeekIndexes.Length = 0) Then
                            While ((RawEventDate < CutOffDate) And (ReturnedDates.Length < MaxScheduleDates))
                                If (Not (RawEventDate < ReferenceDate)) Then AppendDate(ReturnedDates, RawEventDate)
                                DaysAdded = DaysAdded + RecurCountWeek * ModScheduler.DAYS_IN_WEEK
                                RawEventDate = AnchorDate.AddDays(DaysAdded)
                            End While
                        Else
                            ' Weekday offsets count from the Sunday of the anchor's week, because
                            ' DayOfWeek is 0 for Sunday. A selected day earlier in that week than
                            ' the anchor is still returned if it is not before ReferenceDate.
                            FirstDayOfWeek = AnchorDate.AddDays(-CInt(AnchorDate.DayOfWeek))
                            While True
                                ' The indexes are ascending. A date before ReferenceDate is
                                ' skipped without ending the loop, but the first later date that
                                ' passes the cut-off or exceeds the cap ends the whole expansion.
                                ' Example: MON,FRI with RCW 2 gives Monday and Friday of the
                                ' anchor week, then of the week two weeks later.
                                For ItemIndex = 0 To DayInWeekIndexes.Length - 1
                                    RawEventDate = FirstDayOfWeek.AddDays(DaysAdded + DayInWeekIndexes(ItemIndex))
                                    If (Not (RawEventDate < ReferenceDate)) Then
                                        If ((RawEventDate < CutOffDate) And (ReturnedDates.Length < MaxScheduleDates)) Then
                                            modGlobal.AppendDate(ReturnedDates, RawEventDate)
                                        Else
                                            Exit While
                                        End If
                                    End If
                                Next
                                DaysAdded = DaysAdded + RecurCountWeek * ModScheduler.DAYS_IN_WEEK
                            End While
                        End If
                    Case ModScheduler.RT_MONTH
                        ' Month indexes are zero-based (JAN is 0); an empty MONTHS value selects
                        ' every month.
                        MonthsInYear = ReturnMonthInYearIndexes(i.Value(ModScheduler.FN_MONTHS, ""))
                        If (MonthsInYear.Length = 0) Then MonthsInYear = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11}
                        ' Moves back to day 1 of the anchor month while keeping the anchor's time
                        ' of day.
                        FirstDayOfMonth = AnchorDate.AddDays(-(AnchorDate.Day - 1)) 'Now the first day of the anchor month
                        CurrentMonthInYearIndex = FirstDayOfMonth.Month - 1

                        ' Finds the first selected month not before the anchor month. If there is
                        ' none, the index ends at MonthsInYear.Length and the first loop pass
                        ' wraps into the next year.
                        For MonthInYearIndex = 0 To MonthsInYear.Length - 1
                            If Not (MonthsInYear(MonthInYearIndex) < CurrentMonthInYearIndex) Then Exit For
                        Next
                        ' Each empty list falls back to a value taken from the anchor: its day of
                        ' month, its weekday, or its week index, e.g. an anchor on the 17th gives
                        ' week index 2.
                        MonthType = i.Value(ModScheduler.FN_MONTH_TYPE, ModScheduler.DFV_MONTH_TYPE)
                        DatesInMonth = ReturnDayInMonthIndexes(i.Value(ModScheduler.FN_MONTH_DATES, ""))
                        If (DatesInMonth.Length = 0) Then DatesInMonth = {AnchorDate.Day - 1}
                        DayInWeekIndexes = ReturnDayInWeekIndexes(i.Value(ModScheduler.FN_MONTH_WEEK_DAYS, ""))
                        If (DayInWeekIndexes.Length = 0) Then DayInWeekIndexes = {CInt(AnchorDate.DayOfWeek)}
                        WeekInMonthEventIndexes = ReturnWeekInMonthIndexes(i.Value(ModScheduler.FN_MONTH_WEEKS, ""))
                        If (WeekInMonthEventIndexes.Length = 0) Then WeekInMonthEventIndexes = {(AnchorDate.Day - 1) \ 7}
                        'Next, loop once per target month
                        CurrentMonthInYearIndex = FirstDayOfMonth.Month - 1
                        ' WeekOffset here counts the months added to FirstDayOfMonth.
                        WeekOffset = 0 '= reset month counter
                        While True
                            'month iterator
                            If (MonthInYearIndex < MonthsInYear.Length) Then
                                ' Example: anchor in May (index 4), MONTHS MAR,SEP gives {2,8}
                                ' with the start index at 1. The first pass adds 8-4=4
                                ' (September); the next pass wraps and adds 12+2-8=6, reaching
                                ' March of the next year, with the index set back to 1.
                                WeekOffset = WeekOffset + (MonthsInYear(MonthInYearIndex) - CurrentMonthInYearIndex)
                                MonthInYearIndex = MonthInYearIndex + 1
                            Else
                                WeekOffset = WeekOffset + (12 + MonthsInYear(0) - CurrentMonthInYearIndex)
                                MonthInYearIndex = 1
                            End If
                            TargetMonth = FirstDayOfMonth.AddMonths(WeekOffset) 'the first day of the month in which to generate records
                            ' Every date in the target month is on or after TargetMonth, so no later month can
                            ' add a date once the cut-off is reached.
                            If Not (TargetMonth < CutOffDate) Then Exit While
                            ' Keeps the month just reached so that the next difference is measured
                            ' from it.
                            CurrentMonthInYearIndex = TargetMonth.Month - 1
                            Select Case MonthType
                                Case ModScheduler.MONTH_TYPE_DAYS_IN_MONTH
                                    ' D type clamps day indexes to the month's length, and W type
                                    ' turns week and weekday pairs into day indexes. Any other
                                    ' MTYPE leaves the index list empty, so months pass without
                                    ' dates until the cut-off.
                                    EventIndexesInMonth = ReturnValidDayInMonthIndexes(TargetMonth, DatesInMonth)
                                Case ModScheduler.MONTH_TYPE_WEEKS_IN_MONTH
                                    EventIndexesInMonth = ReturnValidDayInMonthIndexes(TargetMonth, WeekInMonthEventIndexes, DayInWeekIndexes)
                            End Select
                            ' Then through each day in the target month to check if current event is set.
                            For ItemIndex = 0 To EventIndexesInMonth.Length - 1
                                ' TargetMonth still carries the anchor's time, so each event falls
                                ' on that time of day.
                                RawEventDate = TargetMonth.AddDays(EventIndexesInMonth(ItemIndex)) '= iterate through days in month
                                If (Not (RawEventDate < ReferenceDate)) Then
                                    'a valid event date is on or after reference date
                                    If ((RawEventDate < CutOffDate) And (ReturnedDates.Length < MaxScheduleDates)) Then
                                        modGlobal.AppendDate(ReturnedDates, RawEventDate)
                                    Else
                                        Exit While
                                    End If
                                End If
                            Next
                        End While
                    Case Else
                        MsgBox("Unhandled recur type (" & RecurType & ")", MsgBoxStyle.Critical)
                End Select

            End If

        End If
        ' Repeats apply to every base date, whatever the recur type, and are not checked against
        ' CutOffDate or MaxScheduleDates, so the result can hold up to MaxScheduleDates ×
        ' RepeatCount dates.
        If RepeatCount > 1 Then
            If GetTimePeriodComponents(ScheduleGroupTextRecord.Value(ModScheduler.FN_REPEAT_PERIOD, ""), _
                                                 ReturnedRepeatEnabled, ReturnedRepeatPeriod, ReturnedRepeatUnit) Then
                If ReturnedRepeatEnabled Then
                    floatRepeatPeriod = Val(ReturnedRepeatPeriod)
                    If (floatRepeatPeriod > 0) Then
                        For Each RawEventDate In ReturnedDates
                            ' For each base date the array grows by one plus the repeat count: the
                            ' base date goes in first, followed by its repeats.
                            RepeatDates = ModScheduler.ReturnRepeatDates(RawEventDate, floatRepeatPeriod, ReturnedRepeatUnit, RepeatCount)
                            IteratorNumber = arrayAllDates.Length
                            ReDim Preserve arrayAllDates(arrayAllDates.Length + RepeatDates.Length)
                            arrayAllDates(IteratorNumber) = RawEventDate
                            Array.Copy(RepeatDates, 0, arrayAllDates, IteratorNumber + 1, RepeatDates.Length)
                        Next
                        ' Repeats of one date can fall after the next base date, so the merged
                        ' list is sorted to restore time order.
                        Array.Sort(arrayAllDates)
                        ReturnedDates = arrayAllDates
                    End If
                End If
            End If
        End If
        Return ReturnedDates
    End Function

    ''' <summary>
    ''' Returns RepeatCount-1 dates after StartDate at multiples of RepeatPeriod in hr or min; a
    ''' count of 1 or less gives an empty array.
    ''' </summary>
    Public Function ReturnRepeatDates(ByVal StartDate As Date, ByVal RepeatPeriod As Single, ByVal RepeatUnits As String, ByVal RepeatCount As Integer) As Date()
        Dim ReturnDates(-1) As Date
        Dim drt As Integer = 0
        Dim NewDate As Date
        If RepeatCount > 1 Then
            ' Example: start 09:00, period 10, min, count 3 gives 09:10 and 09:20; the base date
            ' itself is not included.
            For drt = 1 To RepeatCount - 1
                'Iterate through number of repeats.
                Select Case RepeatUnits
                    Case modScheduler.UNIT_TEXT_HOURS
                        NewDate = StartDate.AddHours(RepeatPeriod * drt)
                    Case modScheduler.UNIT_TEXT_MINUTES
                        NewDate = StartDate.AddMinutes(RepeatPeriod * drt)
                    Case Else
                        ' Switching RepeatUnits to min means the error box appears only once per
                        ' call; later repeats go straight to the minute branch.
                        MsgBox("Unhandled repeat unit [" & RepeatUnits & "]. Using min instead", MsgBoxStyle.Critical)
                        NewDate = StartDate.AddMinutes(RepeatPeriod * drt)
                        RepeatUnits = modScheduler.UNIT_TEXT_MINUTES
                End Select
                ReDim Preserve ReturnDates(ReturnDates.Length)
                ReturnDates(ReturnDates.Length - 1) = NewDate
            Next
        End If
        Return ReturnDates

    End Function

    ''' <summary>
    ''' Returns False when the text holds no number followed by a unit, in which case the outputs
    ''' stay False, "0" and min. Example: "!10min" gives False, "10", "min", and "2hr" gives True,
    ''' "2", "hr".
    ''' </summary>
    Public Function GetTimePeriodComponents(ByVal Text As String, _
                                            ByRef ReturnedEnabled As Boolean, _
                                            ByRef ReturnedPeriod As String, _
                                            ByRef ReturnedUnit As String) As Boolean
        'Splits a period text such as "!10min" into enabled flag, period value and unit
        Dim PeriodRegex As New Regex("(?<enabled>!)?(?<value>\d+(.\d+)?)(?<unit>\w+)")
        Dim PeriodMatch As Match
        ReturnedEnabled = False
        ReturnedPeriod = "0"
        ReturnedUnit = modScheduler.UNIT_TEXT_MINUTES
        PeriodMatch = PeriodRegex.Match(Text)
        If PeriodMatch.Success Then
            ' The period counts as enabled only when no leading ! was matched.
            ReturnedEnabled = (PeriodMatch.Groups("enabled").Value = "")
            ReturnedPeriod = PeriodMatch.Groups("value").Value
            ReturnedUnit = PeriodMatch.Groups("unit").Value
            ' Any unit other than min or hr is replaced by min, so ReturnRepeatDates only sees the
            ' two units it handles.
            If InStr(",min,hr,", "," & ReturnedUnit & ",") = 0 Then ReturnedUnit = modScheduler.UNIT_TEXT_MINUTES
        End If
        Return PeriodMatch.Success
    End Function

    ''' <summary>
    ''' Returns the positions in MnemonicsToCheck of the entries found in the text, in table order,
    ''' with each position at most once whatever the input order or repeats. Example: "wed,mon"
    ''' against the weekday table gives {1,3}.
    ''' </summary>
    Public Function ReturnMnemonicIndexes(ByVal MnemonicsText As String, _
                                           ByVal MnemonicsToCheck() As String, _
                                           Optional ByVal Delimiter As String = ",") As Integer()
        Dim ReturnIndexes(-1) As Integer
        Dim CheckIndex As Integer
        ' Wrapping the text in delimiters and upper-casing it lets the first and last entries
        ' match like the middle ones, and makes matching case-insensitive.
        MnemonicsText = String.Concat(Delimiter, MnemonicsText, Delimiter).ToUpper
        For CheckIndex = 0 To MnemonicsToCheck.Length - 1
            ' Each candidate is looked for between commas, so the entries must be separated by
            ' commas with no spaces around them.
            If InStr(MnemonicsText, "," & MnemonicsToCheck(CheckIndex) & ",") <> 0 Then
                modGlobal.AppendInt(ReturnIndexes, CheckIndex)
            End If
        Next
        Return ReturnIndexes
    End Function
    ''' <summary>
    ''' The weekday table starts at SUN, so the indexes line up with DayOfWeek values (Sunday 0).
    ''' </summary>
    Public Function ReturnDayInWeekIndexes(ByVal Weekdays As String, _
                                           Optional ByVal Delimiter As String = ",") As Integer()
        Return ReturnMnemonicIndexes(Weekdays, {"SUN", "MON", "TUE", "WED", "THU", "FRI", "SAT"}, Delimiter)
    End Function
    Public Function ReturnMonthInYearIndexes(ByVal Months As String, _
                                           Optional ByVal Delimiter As String = ",") As Integer()
        Return ReturnMnemonicIndexes(Months, {"JAN", "FEB", "MAR", "APR", "MAY", "JUN", "JUL", "AUG", "SEP", "OCT", "NOV", "DEC"}, Delimiter)
    End Function
    ''' <summary>
    ''' Matches against 1,2,3,4,L, giving week indexes 0 to 3 plus 4 for L; the delimiter argument
    ''' is not used.
    ''' </summary>
    Public Function ReturnWeekInMonthIndexes(ByVal WeeksInMonth As String, _
                                           Optional ByVal Delimeter As String = ",") As Integer()
        Return ReturnMnemonicIndexes(WeeksInMonth, Split(MAP_ITEMS_WEEKS_IN_MONTH, ","), ",")
    End Function
    ''' <summary>
    ''' Day entries 1 to 31 give indexes 0 to 30, and LAST gives 31.
    ''' </summary>
    Public Function ReturnDayInMonthIndexes(ByVal DaysInMonth As String, _
                                           Optional ByVal Delimiter As String = ",") As Integer()

        Return ReturnMnemonicIndexes(DaysInMonth, {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", _
                                                    "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", _
                                                    "31", "LAST"}, Delimiter)
    End Function

    ''' <summary>
    ''' Example for a 30-day month: MaxDayIndex is 29, so the entry "31" (index 30) is dropped while
    ''' LAST (index 31) becomes 29, the 30th. In February of a non-leap year LAST becomes 27 and
    ''' "30" is dropped.
    ''' </summary>
    Public Function ReturnValidDayInMonthIndexes(ByVal TargetMonth As Date, _
                                                  ByVal DayInMonthIndexes() As Integer) As Integer()
        'Receives target month and list of days in month.  Returns days in month (index values) that fit (ignore last if not).
        Dim ReturnIndexes(-1) As Integer
        Dim MaxDayIndex As Integer = System.DateTime.DaysInMonth(TargetMonth.Year, TargetMonth.Month) - 1
        Dim ItemIsValid As Boolean
        Dim DayInMonthIndex As Integer
        For Each DayInMonthIndex In DayInMonthIndexes
            ItemIsValid = False
            If DayInMonthIndex <= MaxDayIndex Then
                ItemIsValid = True
            Else
                If DayInMonthIndex = 31 Then
                    ItemIsValid = True
                    DayInMonthIndex = MaxDayIndex
                End If
            End If
            If ItemIsValid Then modGlobal.AppendInt(ReturnIndexes, DayInMonthIndex)
        Next
        Return ReturnIndexes
    End Function

    ''' <summary>
    ''' Produces day indexes for week/weekday pairs such as second Monday or last Friday, ascending
    ''' and without duplicates.
    ''' </summary>
    Public Function ReturnValidDayInMonthIndexes(ByVal TargetMonth As Date,
                                                  ByVal WeekInMonthIndexes() As Integer, _
                                                  ByVal DayInWeekIndexes() As Integer) As Integer()
        'Receives target month, list of weeks in month and list of days in week.  Returns days in month (index values) that fit (last day of month only if included).
        Dim ReturnIndexes(-1) As Integer
        Dim MonthStartWeekDayIndex As Integer
        Dim DaysInMonth As Integer
        Dim MonthEndWeekDayIndex As Integer
        Dim WeekDayIndex As Integer
        Dim WeekInMonthIndex As Integer
        Dim DayInMonth As Integer
        Dim LastDayOfMonthOffset As Integer
        Dim ValidIndexesMask() As Boolean
        Dim ItemIndex As Integer
        MonthStartWeekDayIndex = TargetMonth.DayOfWeek
        DaysInMonth = Date.DaysInMonth(TargetMonth.Year, TargetMonth.Month)
        ' Weekday of the month's last day. Example: a 31-day month starting on Wednesday (3) gives
        ' (3+3-1) Mod 7 = 5, Friday.
        MonthEndWeekDayIndex = (MonthStartWeekDayIndex + (DaysInMonth Mod 7) - 1) Mod 7
        ReDim ValidIndexesMask(DaysInMonth - 1) '= those month indexes that are valid
        'First iterate through each week in month
        For Each WeekInMonthIndex In WeekInMonthIndexes
            'Then iterate through each valid day in week
            If WeekInMonthIndex < 4 Then
                For Each WeekDayIndex In DayInWeekIndexes
                    DayInMonth = ReturnDayInMonthIndex(MonthStartWeekDayIndex, DaysInMonth, WeekDayIndex, WeekInMonthIndex)
                    If DayInMonth > -1 Then ValidIndexesMask(DayInMonth) = True
                Next
            Else
                For Each WeekDayIndex In DayInWeekIndexes
                    ' Steps back from the last day to the wanted weekday. Example: month ending
                    ' Friday (5), Monday (1): 1-5 = -4, so the index is 30-4 = 26, the 27th.
                    LastDayOfMonthOffset = WeekDayIndex - MonthEndWeekDayIndex
                    If LastDayOfMonthOffset > 0 Then LastDayOfMonthOffset = LastDayOfMonthOffset - 7
                    DayInMonth = DaysInMonth - 1 + LastDayOfMonthOffset
                    ValidIndexesMask(DayInMonth) = True
                Next
            End If
        Next
        ' Reading the mask in order gives ascending indexes and merges pairs that land on the same
        ' day.
        For ItemIndex = 0 To ValidIndexesMask.Length - 1
            If ValidIndexesMask(ItemIndex) Then modGlobal.AppendInt(ReturnIndexes, ItemIndex)
        Next
        Return ReturnIndexes
    End Function
    ''' <summary>
    ''' Returns the zero-based day of the given weekday occurrence, or -1 if that lands past the
    ''' month's end. Example: month starting Wednesday (3), Monday (1), week 1: (1-3)+7 = 5, then +7
    ''' because 1 &lt; 3, giving 12, the 13th.
    ''' </summary>
    Private Function ReturnDayInMonthIndex(ByVal FirstWeekDayInMonthIndex As Integer, _
                                           ByVal MaxDaysInMonth As Integer,
                                          ByVal DayInWeekIndex As Integer, _
                                          ByVal WeekInMonthIndex As Integer) As Integer
        Dim DayInMonthIndex As Integer
        DayInMonthIndex = (DayInWeekIndex - FirstWeekDayInMonthIndex) + (WeekInMonthIndex * 7)
        If DayInWeekIndex < FirstWeekDayInMonthIndex Then DayInMonthIndex = DayInMonthIndex + 7
        If DayInMonthIndex >= MaxDaysInMonth Then DayInMonthIndex = -1
        Return DayInMonthIndex
    End Function
    ''' <summary>
    ''' Returns (Day-1)\7, the same week-row rule ReturnScheduleTimes uses for its default week,
    ''' e.g. day 15 gives row 2.
    ''' </summary>
    Private Function ReturnWeekInMonthIndex(ByVal TargetMonth As Date, _
                                            ByVal Day As Integer) As Integer
        'receives target month and corresponding day value.  Returns the week of month row index
        Dim FirstDayInMonthWeekDayIndex As Integer '= The index of the first week day of the month
        FirstDayInMonthWeekDayIndex = CType(TargetMonth.DayOfWeek, Integer)
        Return (Day - 1) \ 7
    End Function

    ''' <summary>
    ''' Builds one record per scheduled device holding its group's next date, as a linked list
    ''' sorted by time and then by serial number text, with groups that have no date last.
    ''' </summary>
    Public Function ReturnNextScheduledTaskTimeForAllDevices() As CTextRecord
        Dim ScheduleGroupTextRecord As CTextRecord = trScheduleGroups
        Dim ReferenceDate As Date = Now
        ' Looks MAX_SCHEDULE_ENTRIES years ahead, so a group only counts as never when it has no
        ' date at all in that span.
        Dim CutOffDate As Date = ReferenceDate.AddYears(ModScheduler.MAX_SCHEDULE_ENTRIES)
        Dim NextScheduleTimes() As Date
        Dim RawDateTimeText As String
        Dim DateTimeText As String
        Dim DateTimeDressedText As String
        Dim ScheduleGroupIDText As String
        Dim ScheduledDeviceTextRecords() As CTextRecord
        Dim ScheduledDeviceTextRecord As CTextRecord
        Dim SerialNumberText As String
        Dim ReturnTextRecords(-1) As CTextRecord
        Dim returnSortKeys(-1) As String
        Dim ItemCount As Integer = 0
        Dim ItemIndex As Integer
        Dim SortKey As String
        Dim ScheduleTexts() As String = {}
        Dim ScheduleParts() As String
        Dim ScheduleText As String
        While Not (ScheduleGroupTextRecord Is Nothing)
            ' Asks for a single date, the earliest, per group.
            NextScheduleTimes = ReturnScheduleTimes(ScheduleGroupTextRecord, ReferenceDate, CutOffDate, 1)
            If NextScheduleTimes.Length > 0 Then
                ' The yyyyMMddHHmmss text sorts as text in the same order as the dates, which is
                ' what the sort keys rely on.
                RawDateTimeText = Format(NextScheduleTimes(0), "yyyyMMddHHmmss")
                DateTimeText = Format(NextScheduleTimes(0), ModScheduler.FORMAT_DATE_TIME)
                DateTimeDressedText = ReturnRelativeDateText(NextScheduleTimes(0), SchedulerClock)
            Else
                ' All nines sort after any real timestamp, putting groups with no upcoming date at
                ' the end.
                RawDateTimeText = "99999999999999"
                DateTimeText = ""
                DateTimeDressedText = "<never>"
            End If
            ScheduleGroupIDText = ScheduleGroupTextRecord.Value(ModScheduler.FN_ID, "")
            ' The fields are joined with pipes and split back further down, so a group ID
            ' containing a pipe would shift the fields.
            ScheduleText = Join({RawDateTimeText, DateTimeText, ScheduleGroupIDText, DateTimeDressedText}, "|")
            modGlobal.AppendText(ScheduleTexts, ScheduleText, True)
            ScheduleGroupTextRecord = ScheduleGroupTextRecord.NextRecord
        End While
        'Add a bogus 'never' record for comparison later
        ScheduleText = "99999999999999|||<never>"
        ' Its empty group ID goes to FindAll like any other, so any device records it returns are
        ' listed as <never>.
        modGlobal.AppendText(ScheduleTexts, ScheduleText, True)
        'Now loop through schedule texts and build sorted array of devices
        For ItemIndex = 0 To ScheduleTexts.Length - 1
            ScheduleParts = Split(ScheduleTexts(ItemIndex), "|")
            RawDateTimeText = ScheduleParts(0)
            DateTimeText = ScheduleParts(1)
            ScheduleGroupIDText = ScheduleParts(2)
            DateTimeDressedText = ScheduleParts(3)
            ' Every device whose GID equals the group ID gets a record, so a group with no devices
            ' adds nothing.
            ScheduledDeviceTextRecords = CTextRecord.FindAll(ModScheduler.trScheduleDevices, ModScheduler.FN_SCHEDULE_GROUP_ID, ScheduleGroupIDText, CompareMethod.Binary)
            'Then loop through device schedules records that match the schedule ID
            For Each ScheduledDeviceTextRecord In ScheduledDeviceTextRecords
                'Grab the string that reflects the device serial number
                ReDim Preserve ReturnTextRecords(ItemCount)
                ReDim Preserve returnSortKeys(ItemCount)
                SerialNumberText = ScheduledDeviceTextRecord.Value("SN|SERIALNUM", "")
                ' The new record carries the serial number and both the formatted and the relative
                ' date, and then takes the P and E flags from the device record.
                ReturnTextRecords(ItemCount) = New CTextRecord({{"SN|SERIALNUM", SerialNumberText}, {ModScheduler.FN_DATE_TIME, DateTimeText}, {ModScheduler.FN_DATE_TIME_DRESSED, DateTimeDressedText}}, True, True)
                ReturnTextRecords(ItemCount).CopyValues(ScheduledDeviceTextRecord, {ModScheduler.FN_SCHEDULE_PROFILE, ModScheduler.FN_SCHEDULE_EVENT})
                ' Timestamp followed by serial number orders devices by time and breaks ties by
                ' serial text.
                returnSortKeys(ItemCount) = String.Concat(RawDateTimeText, SerialNumberText)
                ItemCount = ItemCount + 1
            Next
        Next
        ' This overload of Array.Sort reorders the records in step with their keys.
        Array.Sort(returnSortKeys, ReturnTextRecords)
        ReturnNextScheduledTaskTimeForAllDevices = CTextRecord.ReturnLinkedList(ReturnTextRecords)
    End Function

    ''' <summary>
    ''' Returns pending re-attempt records first, then device task records for every group date in
    ''' time order. Each group contributes at most MaximumTasks dates, and each date yields one
    ''' record per device in the group.
    ''' </summary>
    Public Function ReturnScheduledTasks(ByVal ReferenceDate As Date, _
                                            ByVal CutOffDate As Date, _
                                            Optional ByVal MaximumTasks As Integer = MAX_SCHEDULE_ENTRIES) As CTextRecord
        Dim ScheduleGroupTextRecord As CTextRecord = trScheduleGroups
        Dim GroupCount As Integer = 0
        Dim StructDates(-1) As StructScheduleGroupDates
        Dim ItemCount As Integer = 0
        Dim ItemDate As Date
        Dim GroupIndex As Integer
        Dim GroupID As String = ""
        Dim GroupFound As Boolean = False
        Dim TargetGroupIndex As Integer
        Dim ScheduledDeviceTextRecords() As CTextRecord
        Dim ScheduledDeviceTextRecord As CTextRecord = Nothing
        Dim ReturnTextRecord As CTextRecord = Nothing
        Dim previousReturnedTask As CTextRecord = Nothing

        'Check to see if there are re-attempt records that require processing
        If Not (trScheduledEventsReAttempt Is Nothing) Then
            'yes, so save current record and erase tr file
            previousReturnedTask = trScheduledEventsReAttempt
            trScheduledEventsReAttempt = Nothing
        End If

        ' With MaximumTasks at 0 or below, only the re-attempt records taken above are returned.
        If MaximumTasks > 0 Then
            'First populate struct with plan ...
            GroupCount = 0
            While Not (ScheduleGroupTextRecord Is Nothing)
                ReDim Preserve StructDates(GroupCount)
                With StructDates(GroupCount)
                    ' Each group's dates are computed once up front; the merge below only advances
                    ' Index.
                    .Dates = ReturnScheduleTimes(ScheduleGroupTextRecord, ReferenceDate, CutOffDate, MaximumTasks)
                    .ScheduleGroup = ScheduleGroupTextRecord
                    .Index = 0
                End With
                ScheduleGroupTextRecord = ScheduleGroupTextRecord.NextRecord
                GroupCount = GroupCount + 1
            End While
            ' Each pass takes the earliest unconsumed date across all groups; the loop stops when
            ' no group has a date left.
            While ItemCount < MaximumTasks
                'Then iterate through schedule groups until MaximumTasks met or no more entries
                GroupFound = False
                'Determine which is lowest
                For GroupIndex = 0 To StructDates.Length - 1
                    With StructDates(GroupIndex)
                        If .Index < .Dates.Length Then
                            ' The strict comparison lets the lower group index win ties, so groups
                            ' that share a time keep their list order.
                            If Not GroupFound Or (.Dates(.Index) < ItemDate) Then
                                ItemDate = .Dates(.Index)
                                TargetGroupIndex = GroupIndex
                                GroupFound = True
                                GroupID = .ScheduleGroup.Value(ModScheduler.FN_ID, "")
                            End If
                        End If
                    End With
                Next
                If GroupFound Then
                    'Found a group time
                    StructDates(TargetGroupIndex).Index = StructDates(TargetGroupIndex).Index + 1  'Remember to execute schedule entry by increasing index value
                    ' Device records are looked up by the group ID saved with the winning date.
                    ScheduledDeviceTextRecords = CTextRecord.FindAll(ModScheduler.trScheduleDevices, ModScheduler.FN_SCHEDULE_GROUP_ID, GroupID, CompareMethod.Binary)
                    For Each ScheduledDeviceTextRecord In ScheduledDeviceTextRecords
                        ' Each task is appended at the end of the list, so the output follows
                        ' merge order after the re-attempts.
                        ReturnTextRecord = CTextRecord.Insert(previousReturnedTask, CTextRecord.EnumInsertionTypes.itLast, Nothing).SetOmitFields(True, True)
                        ReturnTextRecord.CopyValues(ScheduledDeviceTextRecord, {"SN|SERIALNUM", ModScheduler.FN_SCHEDULE_PROFILE, ModScheduler.FN_SCHEDULE_EVENT})
                        ' DT is stored in FORMAT_DATE_TIME so that ReturnNextScheduledEvent can
                        ' parse it back; DTD is relative to SchedulerClock for display.
                        ReturnTextRecord.SetValue(ModScheduler.FN_DATE_TIME, Format(ItemDate, ModScheduler.FORMAT_DATE_TIME), "")
                        ReturnTextRecord.SetValue(ModScheduler.FN_DATE_TIME_DRESSED, ReturnRelativeDateText(ItemDate, SchedulerClock), "")
                    Next
                Else
                    Exit While
                End If
            End While
        End If
        Return previousReturnedTask

    End Function
    ''' <summary>
    ''' Copies each task that was attempted and did not complete into FailedTasks, or refreshes the
    ''' existing failed copy for the same device and P/E flags. Returns only the number of newly
    ''' added records.
    ''' </summary>
    Public Function CopyUniqueFailedTasks(ByRef ScheduledTasks As CTextRecord, ByRef FailedTasks As CTextRecord) As Integer
        Dim ScheduledTaskRecord As CTextRecord = ScheduledTasks
        Dim StatusText As String
        Dim MatchingRecord As CTextRecord
        Dim FailedTaskCount As Integer = 0
        While Not (ScheduledTaskRecord Is Nothing)
            StatusText = ScheduledTaskRecord.Value(ModScheduler.FN_STATUS, "")
            ' Empty status means not attempted and is skipped; FAIL, RETRY and any other
            ' non-COMPLETED value count as failed.
            If StatusText.Length > 0 AndAlso (StatusText <> ModScheduler.FV_STATUS_COMPLETED) Then
                'Registered attempt and didn't complete. Need to copy to failed task file if not already there
                MatchingRecord = ModScheduler.ReturnMatchingTask(ScheduledTaskRecord, FailedTasks)
                If MatchingRecord Is Nothing Then
                    'Make a copy of the record and append it to failed task file
                    ScheduledTaskRecord.SetValue(FN_DATE_TIME_DRESSED, ScheduledTaskRecord.Value(FN_DATE_TIME, ""), "")
                    CTextRecord.Insert(FailedTasks, CTextRecord.EnumInsertionTypes.itLast, ScheduledTaskRecord.Copy)
                    FailedTaskCount = FailedTaskCount + 1
                Else
                    'Need to update failed task record with current info
                    MatchingRecord.Text = ScheduledTaskRecord.Text

                    MatchingRecord.SetValue(FN_DATE_TIME_DRESSED, MatchingRecord.Value(FN_DATE_TIME, ""), "")
                End If
            End If
            ScheduledTaskRecord = ScheduledTaskRecord.NextRecord
        End While
        Return FailedTaskCount
    End Function
    ''' <summary>
    ''' A failed task matches when its serial number equals that of the scheduled task and SameValue
    ''' agrees on both the P and E fields, with FV_TRUE as the default. The first such record wins,
    ''' and Nothing for either argument gives Nothing.
    ''' </summary>
    Public Function ReturnMatchingTask(ByVal ScheduledTask As CTextRecord, ByVal FailedTasks As CTextRecord) As CTextRecord
        'Searches the failed schedule record structure for a schedule record that matches the currently selected task
        Dim MatchingTasks() As CTextRecord
        Dim MatchingTask As CTextRecord = Nothing
        Dim ReturnRecord As CTextRecord = Nothing
        Dim MatchFound As Boolean = False
        If (Not ScheduledTask Is Nothing) And (Not FailedTasks Is Nothing) Then
            ' Narrowing by serial number first means SameValue only runs on that device's records.
            MatchingTasks = CTextRecord.FindAll(FailedTasks, "SN|SERIALNUM", ScheduledTask.Value("SN|SERIALNUM", ""), CompareMethod.Binary)
            For Each MatchingTask In MatchingTasks
                If ScheduledTask.SameValue("P", FV_TRUE, MatchingTask) AndAlso _
                        ScheduledTask.SameValue("E", FV_TRUE, MatchingTask) Then
                    ReturnRecord = MatchingTask
                    Exit For
                End If
            Next
        End If
        Return ReturnRecord
    End Function
    ''' <summary>
    ''' Fills the list with one row per task: serial number, a P/E flag column, and a status column.
    ''' Returns the row count.
    ''' </summary>
    Public Function PopulateScheduleTaskSummaryListView(ByVal ListView As ListView, ByRef ScheduledTaskRecords As CTextRecord) As Integer
        Dim i As CTextRecord = ScheduledTaskRecords
        Dim MatchingTask As CTextRecord = i
        Dim ListViewItem As ListViewItem
        Dim FullDeviceText As String
        Dim boolEvent As Boolean
        Dim boolProfile As Boolean
        Dim serialNumber As String
        Dim StatusText As String
        Dim DateTimeText As String
        Dim MessageText As String
        Dim HasMessage As Boolean = False
        Dim MessageColour As System.Drawing.Color = System.Drawing.Color.Black
        ' Clearing the current event makes the next HandleScheduler call pick a task again from
        ' the new list.
        ModScheduler.ScheduledEventTextRecord = Nothing
        ModScheduler.ScheduledEventTime = DateTime.MaxValue

        ListView.Items.Clear()
        ListView.Enabled = True
        While Not (MatchingTask Is Nothing)
            'Display status
            serialNumber = MatchingTask.Value("SN|SERIALNUM", "")
            StatusText = MatchingTask.Value(ModScheduler.FN_STATUS, "")
            DateTimeText = MatchingTask.Value(ModScheduler.FN_DATE_TIME_DRESSED, "")
            MessageText = MatchingTask.Value(ModScheduler.FN_MESSAGE, "")
            boolEvent = (MatchingTask.Value(ModScheduler.FN_SCHEDULE_EVENT, ModScheduler.DFV_SCHEDULE_EVENT) = ModScheduler.FV_TRUE)
            boolProfile = (MatchingTask.Value(ModScheduler.FN_SCHEDULE_PROFILE, ModScheduler.DFV_SCHEDULE_PROFILE) = ModScheduler.FV_TRUE)
            ' Example: message "No response" and DTD "Today 09:00AM" give "No response (Today
            ' 09:00AM)"; a COMPLETED status overrides both with "Complete".
            FullDeviceText = IIf(MessageText.Length = 0, DateTimeText, MessageText & " (" & DateTimeText & ")")
            If StatusText = ModScheduler.FV_STATUS_COMPLETED Then FullDeviceText = "Complete"
            ListViewItem = ListView.Items.Add(serialNumber)
            ListViewItem.SubItems.Add(IIf(boolProfile, "P", "") & IIf(boolEvent, "E", ""))
            ListViewItem.SubItems.Add(FullDeviceText)
            ' Tasks flagged MRK in FLAGS are drawn in grey text.
            If MatchingTask.ReturnFlagState(ModScheduler.FN_FLAGS, ModScheduler.FLAG_MARKED) Then
                MessageColour = System.Drawing.SystemColors.GrayText
            Else
                MessageColour = System.Drawing.SystemColors.ControlText
            End If

            ListViewItem.ForeColor = MessageColour
            ' The tag keeps the record with its row, and HandleScheduler and
            ' HandleSchedulerTaskEnd write status into the third column of that row.
            ListViewItem.Tag = MatchingTask
            MatchingTask = MatchingTask.NextRecord
        End While
        Return ListView.Items.Count
    End Function
    ''' <summary>
    ''' Example: copMonth from 31 January gives 28 or 29 February, because AddMonths clamps to the
    ''' month's end. An unhandled type shows a message and returns the default Date value.
    ''' </summary>
    Public Function ReturnCutOffDate(ByVal ReferenceDate As Date, ByVal CutOffPeriodType As EnumCutOffPeriodConstants) As Date
        Dim CutOffDate As Date
        'Returns the cut off date required for a next few events
        Select Case CutOffPeriodType
            Case EnumCutOffPeriodConstants.copDay
                CutOffDate = ReferenceDate.AddDays(1)
            Case EnumCutOffPeriodConstants.copWeek
                CutOffDate = ReferenceDate.AddDays(7)
            Case EnumCutOffPeriodConstants.copMonth
                CutOffDate = ReferenceDate.AddMonths(1)
            Case EnumCutOffPeriodConstants.copYear
                CutOffDate = ReferenceDate.AddYears(1)
            Case Else
                AppMsgBox("Unhandled cutoff period type: (" & CutOffPeriodType & ")", MsgBoxStyle.Critical, "")
        End Select
        Return CutOffDate
    End Function
    Public Function ReturnScheduleSummaryPeriodDescription(ByVal CutOffPeriodType As EnumCutOffPeriodConstants) As String
        Dim ReturnString As String = ""
        Select Case CutOffPeriodType
            Case EnumCutOffPeriodConstants.copDay
                ReturnString = "day"
            Case EnumCutOffPeriodConstants.copWeek
                ReturnString = "week"
            Case EnumCutOffPeriodConstants.copMonth
                ReturnString = "month"
            Case EnumCutOffPeriodConstants.copYear
                ReturnString = "year"
            Case Else
                MsgBox("Unhandled CutOffPeriodType received (" & CutOffPeriodType & ")", MsgBoxStyle.Critical)
        End Select
        Return ReturnString
    End Function
    ''' <summary>
    ''' Example with RelativeTo on a Monday at 10:00: later that Monday gives Today, Tuesday gives
    ''' Tomorrow, Thursday 08:00 gives "Thursday 08:00AM", and anything earlier than Monday or a
    ''' week or more ahead gives the full date.
    ''' </summary>
    Public Function ReturnRelativeDateText(ByVal TargetDate As Date, Optional ByVal RelativeTo As Date = Nothing) As String
        'Returns text in format "dd/mm/yyyy h:m(tt)m" or "Today h:m(tt)" or "Tomorrow h:m(tt)" or dayname h:m(tt) if < 7 days away'
        Dim ReturnedDateText As String = Format(TargetDate, modScheduler.FORMAT_TIME_DRESSED)
        Dim DateText As String = Format(TargetDate, ModScheduler.FORMAT_DATE) & " " & ReturnedDateText
        Static DayText() As String = {"Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday"}
        Dim ReferenceDate As Date
        Dim TomorrowDate As Date
        Dim ts As TimeSpan
        Dim UsableDateText As Boolean = False
        ' An omitted RelativeTo compares equal to Nothing, so today's date at midnight is used
        ' instead.
        If RelativeTo = Nothing Then RelativeTo = modGlobal.DateParse(Format(Now, ModScheduler.FORMAT_DATE), DateTime.MinValue)
        ReferenceDate = New Date(RelativeTo.Year, RelativeTo.Month, RelativeTo.Day)
        TomorrowDate = ReferenceDate.AddDays(1)
        ' Today and Tomorrow compare against midnight of RelativeTo, but the weekday test measures
        ' from RelativeTo itself, time included.
        ts = TargetDate.Subtract(RelativeTo)
        UsableDateText = True
        If (TargetDate >= ReferenceDate) And (TargetDate < TomorrowDate) Then
            DateText = "Today " & ReturnedDateText
        ElseIf (TargetDate >= TomorrowDate) And (TargetDate < TomorrowDate.AddDays(1)) Then
            DateText = "Tomorrow " & ReturnedDateText
        ElseIf (ts.Ticks >= 0) And (ts.Days < 7) Then
            DateText = DayText(TargetDate.DayOfWeek) & " " & ReturnedDateText
        End If
        Return DateText
    End Function


    '*********************************************
    ' SCHEDULE CONTROLS
    '*********************************************
    Public Function ReturnSchedulerDefaultPassword() As String
        ' Reads PWD from the scheduler settings record, giving an empty string when it is absent.
        Return modGlobal.SettingsSchedulerTextRecord.Value("PWD", "")
    End Function

    ''' <summary>
    ''' Nothing is written unless the settings records are loaded; the three schedule lists are
    ''' written first and the settings last.
    ''' </summary>
    Public Sub SaveScheduleData()
        If Not (SettingsTextRecords Is Nothing) Then
            CTextRecord.SaveFile(PathScheduleGroups, trScheduleGroups, False, False)
            CTextRecord.SaveFile(PathScheduleDevices, trScheduleDevices, False, False)
            CTextRecord.SaveFile(PathSchedulerFailedTasks, trSchedulerFailedTasks, False, False)
            modGlobal.SaveSettingsToFile()
        End If
    End Sub

    ''' <summary>
    ''' Scans trScheduledEvents in up to MaxRetryCount+1 passes. Pass 0 returns the first due task
    ''' that is not a retry, and pass n also accepts a due RETRY task whose retry count is below n.
    ''' When nothing is returned, ReturnedScheduleEventDate gets the earliest time not yet due, or
    ''' DateTime.MaxValue.
    ''' </summary>
    Public Function ReturnNextScheduledEvent(ByVal ReferenceTime As DateTime, _
                                             ByRef ReturnedScheduleEventDate As DateTime, _
                                             Optional ByVal IgnoreReferenceTime As Boolean = False) As CTextRecord
        'returns the first CTextRecord that has a schedule time matching or following the current time
        'If rollover occurs then the record pointer in the list is rewound so it starts at the beginning

        Dim i As CTextRecord = Nothing
        Dim EventTime As DateTime
        Dim EventStatus As String
        ' Example with MaxRetryCount 3: a RETRY task with CNTRETRY 1 is passed over in passes 0
        ' and 1, then returned in pass 2 with its count raised to 2.
        Dim MaxRetryCount As Integer = modGlobal.SettingsSchedulerTextRecord.ValueInt(FN_COUNT_RETRY, DFV_SCHEDULER_COUNT_RETRY)  '= (max attempts)-1
        Dim ScheduleIsDue As Boolean = False '= set when the examined scheduled item is due for processing.  Can be generic or for a re-attempt
        Dim EventRetryCount As Integer ' Retry count of the item in the timing list
        Dim TimeIterator As Integer
        Dim DateIsFound As Boolean = False
        Dim LastScheduleTime As DateTime = DateTime.MaxValue
        ' Each pass restarts at the head of the list, so earlier records win within a pass.
        For TimeIterator = 0 To MaxRetryCount
            'loop to initially display item to processing for a generic item (iteration 0) or all available events (iteration of 1 <= rt count)
            ScheduleIsDue = False
            i = trScheduledEvents
            While Not (i Is Nothing)
                EventTime = modGlobal.DateParse(i.Value(ModScheduler.FN_DATE_TIME, ""), DateTime.MinValue)
                If EventTime <> DateTime.MinValue Then
                    EventStatus = i.Value(ModScheduler.FN_STATUS, "")
                    If (EventStatus <> modScheduler.FV_STATUS_COMPLETED) And (EventStatus <> modScheduler.FV_STATUS_FAIL) Then
                        'Item is a valid event for processing
                        If (ReferenceTime >= EventTime) Or (IgnoreReferenceTime) Then
                            'Item has a date/time value that is now so it merits processing
                            DateIsFound = True
                            ' Records with an unparsable DT or a COMPLETED or FAIL status never
                            ' reach this point.
                            If EventStatus = modScheduler.FV_STATUS_RETRY Then
                                EventRetryCount = i.ValueInt(ModScheduler.FN_COUNT_RETRY, 0)
                                ScheduleIsDue = (EventRetryCount < MaxRetryCount)
                                ' Raising the count before returning means every retry offered
                                ' uses up one of MaxRetryCount retries.
                                If EventRetryCount < TimeIterator Then
                                    'Retrieved record is a candidate for processing. Increase retry count by one and return the record
                                    i.IncrementValueInt(ModScheduler.FN_COUNT_RETRY, 1)
                                    LastScheduleTime = EventTime
                                    Exit While
                                End If
                            Else
                                'Retrieved record is a candidate for processing.
                                LastScheduleTime = EventTime
                                Exit While
                            End If
                        Else
                            ' Records not yet due only shape the fallback date, which tells the
                            ' caller when to check again.
                            If EventTime < LastScheduleTime Then LastScheduleTime = EventTime
                        End If
                    End If

                End If
                i = i.NextRecord
            End While
            ' Stops after a pass that found a record, or once no record has been due in any pass
            ' so far, because later passes could only offer the same records again.
            If (Not (i Is Nothing)) Or (Not DateIsFound) Then
                'No items can be found so exit loop
                Exit For
            End If
        Next
        ' When no record is found, the fallback date is the earliest upcoming time or
        ' DateTime.MaxValue.
        If Not (i Is Nothing) Then
            'an item was found so return item and event date

            ReturnedScheduleEventDate = EventTime
        Else
            ReturnedScheduleEventDate = LastScheduleTime
        End If
        ' Resetting the outcome fields means a task that ends without reporting is recorded by
        ' HandleSchedulerTaskEnd as a retry.
        SchedulerMessage = ""
        SchedulerStatus = ModScheduler.FV_STATUS_RETRY
        Return i  '= return schedule record text and associated next schedule date
    End Function

    ''' <summary>
    ''' Looks up the frmMain.lvScheduledTasks row for the record; HandleScheduler and
    ''' HandleSchedulerTaskEnd treat a Nothing result as no visible row.
    ''' </summary>
    Public Function ReturnScheduleTaskSummaryListViewItem(ByVal ScheduleTaskRecord As CTextRecord) As ListViewItem
        Return modGlobal.ReturnListViewItemFromTextRecord(VALRETEC.frmMain.lvScheduledTasks, ScheduleTaskRecord)
    End Function

    ''' <summary>
    ''' Acts only in manual mode: picks the next due task if none is current, selects its row, and
    ''' starts a connection when it is due and SchedulerEnabled is True. Returns the picked task's
    ''' date, or DateTime.MaxValue when this call picked no new task.
    ''' </summary>
    Public Function HandleScheduler(ByVal SchedulerEnabled As Boolean) As DateTime
        'For auto mode = activate GUI components (update buttons, switch to summary view etc) 
        'For manual mode = scroll, select and highlight altered next scheduled event.
        Dim SerialNumber As String
        Dim boolProfileEnabled As Boolean
        Dim boolEventEnabled As Boolean
        Dim IsRetry As Boolean
        Dim retryCount As Integer
        Dim DefaultPassword As String
        Dim SerialNumberNode As TreeNode
        Dim ConnectionTextResponse As CTextRecord
        Dim ListView As ListView
        Dim ListViewItem As ListViewItem
        Dim TimeStamp As DateTime = SchedulerClock
        Dim ReturnEventDate As DateTime = DateTime.MaxValue
        Static SchedulerExecuting As Integer = 0
        Dim ErrorDescription As String = ""
        ' The static counter tracks nesting, so the recursive call below happens only from the
        ' outermost call and goes at most one level deep.
        SchedulerExecuting = SchedulerExecuting + 1
        If ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual Then
            'Update UI timers. Means user can change schedule event order and updated configured UI to reflect changes
            If TimeStamp >= SchedulerRefreshEventsTime Then frmMain.UpdateScheduleTaskSummaryControls(True, True)
            If Not (trScheduledEvents Is Nothing) Then
                If ScheduledEventTextRecord Is Nothing Then
                    ' A task stays current across calls until it is cleared, so the scheduler
                    ' works on one task at a time.
                    trScheduledEvent = ReturnNextScheduledEvent(TimeStamp, ScheduledEventTime)
                    If trScheduledEvent IsNot Nothing Then ReturnEventDate = ScheduledEventTime
                    ScheduledEventTextRecord = trScheduledEvent
                End If
                If Not (ScheduledEventTextRecord Is Nothing) Then
                    ListViewItem = ReturnScheduleTaskSummaryListViewItem(trScheduledEvent)
                    If Not (ListViewItem Is Nothing) Then
                        ListView = ListViewItem.ListView
                        UnselectAllListViewItems(ListView)
                        ListView.MultiSelect = False
                        ListViewItem.Selected = True
                        frmMain.HandleScheduledTaskSelectionChange(True)
                    End If
                    ' The task runs only once SchedulerClock reaches its scheduled time; before
                    ' that the call only keeps its row selected.
                    If TimeStamp >= ScheduledEventTime Then
                        If SchedulerEnabled Then
                            'Process earliest schedule
                            SerialNumber = ScheduledEventTextRecord.Value("SN|SERIALNUM", "")
                            boolProfileEnabled = (ScheduledEventTextRecord.Value(ModScheduler.FN_SCHEDULE_PROFILE, ModScheduler.DFV_SCHEDULE_PROFILE) = ModScheduler.FV_TRUE)
                            boolEventEnabled = (ScheduledEventTextRecord.Value(ModScheduler.FN_SCHEDULE_EVENT, ModScheduler.DFV_SCHEDULE_EVENT) = ModScheduler.FV_TRUE)
                            DefaultPassword = modScheduler.ReturnSchedulerDefaultPassword()
                            SerialNumberNode = modGlobal.ReturnSiteNode.Nodes("SN" & SerialNumber)
                            ' A Nothing result means the device's connection record could not be
                            ' built, and is reported as missing device files.
                            ConnectionTextResponse = modGlobal.ReturnDeviceConnectionTextRecord(SerialNumber, _
                                                                                                boolProfileEnabled, _
                                                                                                boolEventEnabled, _
                                                                                                DefaultPassword)
                            If Not (ConnectionTextResponse Is Nothing) Then
                                'both parse and connect successful so set up remember info etc.

                                If modGlobal.AutoExecuteOperation(modGlobal.AutoOperationConstants.PARSE_CONNECT_TEXT_RECORD, ConnectionTextResponse.Text, ErrorDescription) Then
                                    ' The text MODE_AUTO_SCHEDULER goes to CONNECTION_START. The
                                    ' mode test below decides success or failure, not the return
                                    ' values of these calls.
                                    If modGlobal.AutoExecuteOperation(modGlobal.AutoOperationConstants.CONNECTION_START, "MODE_AUTO_SCHEDULER", ErrorDescription) Then
                                    End If
                                End If
                            Else
                                ErrorDescription = "Device files not found"
                            End If
                            ' If the mode did not switch to AutoScheduler, the run did not start,
                            ' so the task is failed at once and cleared. Otherwise
                            ' HandleSchedulerTaskEnd records the outcome later.
                            If ModeAutomaticOperation <> EnumAutoOperationModeConstants.AutoScheduler Then
                                ScheduledEventTextRecord = Nothing
                                If ErrorDescription.Length > 0 Then
                                    trScheduledEvent.SetValue(ModScheduler.FN_MESSAGE, ErrorDescription, "")
                                Else
                                    ErrorDescription = trScheduledEvent.Value(ModScheduler.FN_MESSAGE, "")
                                End If
                                ' FAIL is final: ReturnNextScheduledEvent skips FAIL records, so
                                ' this task is not retried.
                                trScheduledEvent.SetValue(ModScheduler.FN_STATUS, FV_STATUS_FAIL, "")
                                If Not (ListViewItem Is Nothing) Then
                                    ListViewItem.ForeColor = Color.Red
                                    ListViewItem.SubItems(2).Text = "Failed: " & ErrorDescription
                                End If
                            End If

                        Else
                            'Scheduler disabled so update controls
                            frmMain.UpdateScheduleTaskSummaryControls(True, True)
                            ' After the controls refresh the events may have changed, so the
                            ' outermost call runs the scheduler once more with the updated list.
                            If SchedulerExecuting = 1 Then HandleScheduler(SchedulerEnabled)
                        End If

                    End If
                End If
            End If

        Else
        End If
        ' The counter is lowered on every path, so the outermost call always finds it at 1.
        SchedulerExecuting = SchedulerExecuting - 1
        Return ReturnEventDate
    End Function

    ''' <summary>
    ''' Writes SchedulerStatus and SchedulerMessage into the current task, updates its row and the
    ''' console log, and clears the current task. It always returns the mode to Manual, so
    ''' HandleScheduler can pick again.
    ''' </summary>
    Public Sub HandleSchedulerTaskEnd()
        Dim ListViewItem As ListViewItem
        Dim RetryCount As Integer
        Dim CompareTextRecord As CTextRecord
        'Add log entry to console. Will add parts of SchedulerMessage when available.
        Dim MaxRetryCount As Integer = modGlobal.SettingsSchedulerTextRecord.ValueInt(FN_COUNT_RETRY, DFV_SCHEDULER_COUNT_RETRY)  '= (max attempts)-1
        If Not (ScheduledEventTextRecord Is Nothing) Then
            'Process response 
            ScheduledEventTextRecord.SetValue(ModScheduler.FN_STATUS, SchedulerStatus, "")
            ScheduledEventTextRecord.SetValue(ModScheduler.FN_MESSAGE, SchedulerMessage, "")
            RetryCount = ScheduledEventTextRecord.ValueInt(FN_COUNT_RETRY, 0)
            ListViewItem = ReturnScheduleTaskSummaryListViewItem(trScheduledEvent)
            ' A task whose row is no longer listed is recorded on a row that is not shown.
            If ListViewItem Is Nothing Then ListViewItem = New ListViewItem({"", "", ""})
            If SchedulerStatus = FV_STATUS_COMPLETED Then
                LogConsole.AddEntry("Completed successfully!", "")
                LogConsole.SaveFile()
                ListViewItem.ForeColor = System.Drawing.SystemColors.GrayText
                ListViewItem.SubItems(2).Text = "Complete"
                'Check to see if the event was a previously failed event
                CompareTextRecord = ReturnMatchingTask(ScheduledEventTextRecord, trSchedulerFailedTasks)
                ' Delete's return value becomes the head of the failed-task list, so the success
                ' also clears the stored failure for that device and P/E pair.
                If Not (CompareTextRecord Is Nothing) Then trSchedulerFailedTasks = CompareTextRecord.Delete
            Else
                ' RetryCount is the number of retries already taken, so attempt numbers run from 1
                ' to MaxRetryCount+1.
                LogConsole.AddEntry("Did not complete successfully: " & CStr(RetryCount + 1) & " of " & CStr(MaxRetryCount + 1), "")
                LogConsole.SaveFile()
                ListViewItem.ForeColor = System.Drawing.Color.Red
                If SchedulerStatus = FV_STATUS_RETRY Then
                    Dim MsgText As String = "Attempted " & CStr(RetryCount + 1) & " of " & CStr(MaxRetryCount + 1)
                    ' Example with MaxRetryCount 3: CNTRETRY 3 shows "Attempted 4 of 4" and
                    ' changes the status to FAIL, ending the retries.
                    If RetryCount >= MaxRetryCount Then ScheduledEventTextRecord.SetValue(ModScheduler.FN_STATUS, ModScheduler.FV_STATUS_FAIL, "")
                    MsgText = modGlobal.JoinText(MsgText, SchedulerMessage, ": ")
                    ListViewItem.SubItems(2).Text = MsgText
                Else
                    If SchedulerMessage.Length > 0 Then
                        ListViewItem.SubItems(2).Text = SchedulerMessage
                    End If
                End If
            End If

            ' Clearing the current task and resetting the outcome fields lets the next
            ' HandleScheduler call pick a new task.
            ScheduledEventTextRecord = Nothing
            SchedulerMessage = ""
            SchedulerStatus = FV_STATUS_RETRY

        End If
        ' Runs even when no task was current, so the scheduler always returns to manual mode here.
        SetModeAutomaticOperation(EnumAutoOperationModeConstants.Manual)
    End Sub

End Module
