' Reads alarm configuration, the event log and volume readings from a gas meter device, and can
' reboot it. LoadAlarmsInfo works as a state machine that the device command scheduler calls back
' into. A blank or REFRESH_STATES context clears the alarms, queues a bulk file read and queues
' "ar" with context START. The START reply is parsed into one scheduled "code|status" context per
' alarm, followed by FINALISE. Each per-alarm context fills one alarm entry through GetAlarmData,
' and FINALISE marks the upload done and shows the page. Static locals carry the counts and
' pressure ranges between these calls.
Option Explicit On
Imports System.Text.RegularExpressions
Imports System.Math

Partial Public Class CVDS3000
    Implements IGasMeter


    ''' <summary>
    ''' Calls GetEventsLog and, when the result is 1, -3 or -15, builds a CSV with a header row
    ''' joined by INPUT_SEPARATOR. For example, two events give three joined rows. The result code
    ''' is returned unchanged.
    ''' </summary>
    Public Function GetEventLog(ByRef rawData As String, dateSince As Date) As Integer
        Dim EventStr As String
        Dim lngCounter As Integer
        Dim rv As Integer

        ' Cleared first so that any other result code leaves the caller with an empty string.
        rawData = ""

        Dim EventLogData() As String
        ' Starts from a zero-length array so the header becomes the first entry.
        ReDim EventLogData(-1)

        rv = GetEventsLog(dateSince)

        If rv = 1 Or rv = -3 Or rv = -15 Then
            EventStr = "Date/Time,Source,EventType,Parameter"
            AppendText(EventLogData, EventStr, True)

            For lngCounter = 0 To Me.Events.Items.Length - 1
                With Events.Items(lngCounter)
                    EventStr = .TimeStr & "," _
                                & .Source & "," _
                                & .EventType & "," _
                                & .Parameter
                    AppendText(EventLogData, EventStr, True)
                End With
            Next

            rawData = Join(EventLogData, INPUT_SEPARATOR)
        End If

        GetEventLog = rv
    End Function

    ''' <summary>
    ''' Load VDS alarms data asynchronously.
    ''' </summary>
    Public Function LoadAlarmsInfo(Optional ContextID As String = "", Optional Response As String = "", Optional ReturnCode As Integer = 0, Optional Cancel As Boolean = False) As Boolean
        ' These Static values persist between calls on the same instance. AlarmsCount and
        ' AlarmsIdx drive the progress bar across the separate scheduler callbacks.
        Static AlarmsCount As Integer = 0
        Static AlarmsIdx As Integer = 0
        ' 30000 marks the range as not yet read. While it stays at that value, files #210 and #211
        ' are read again on the next call.
        Static PressureRangeMax As Integer = 30000
        Static AuxPresureRangeMax As Integer = 30000
        Static IsAlarmsCached As Boolean = False

        Dim strLines() As String
        Dim strLine As String

        Dim RegexAlarmStatus As New Regex("(?<code>\w+):\s*(?<status>.+)")
        Dim RegexAlarmStatusMatch As Match
        Dim szAlarmCode As String = ""
        Dim szAlarmStatus As String = ""
        If PressureRangeMax = 30000 Then
            Dim tmpStr As String = ""
            VDSDevice.DeviceFileRead(tmpStr, "#210")
            ' The file value is scaled by 7 and stored as an Integer. For example, "50" gives 350.
            If IsNumeric(tmpStr) Then PressureRangeMax = CDbl(tmpStr) * 7
            tmpStr = ""
            VDSDevice.DeviceFileRead(tmpStr, "#211")
            If IsNumeric(tmpStr) Then AuxPresureRangeMax = CDbl(tmpStr) * 7
        End If

        Dim commands() As String
        ' Once the alarms are cached, a call with a blank context does no device work and only
        ' reselects the ALARMS group. Callbacks always pass a non-empty context, so they still
        ' run.
        If Not IsAlarmsCached Or ContextID.Length > 0 Then
            If Not VDSDevice Is Nothing Then

                Select Case ContextID
                    Case "", "REFRESH_STATES"
                        ' Resets every alarm field before a fresh upload. The per-alarm callbacks
                        ' then fill the entries in again.
                        Alarms = Nothing
                        Alarms.IsUploaded = False
                        AlarmsCount = 0
                        AlarmsIdx = 0
                        VDSDevice.CommandScheduler.GroupID = "ALARMS"
                        CacheAlarmsData()
                        ' Reprocessing is allowed only for a REFRESH_STATES run. FINALISE turns it
                        ' off again.
                        VDSDevice.CommandScheduler.AllowReProcessing = ContextID = "REFRESH_STATES"

                        ' START, the "code|status" strings and FINALISE queued in this method are
                        ' the values the Select dispatches on when it is called back.
                        VDSDevice.CommandScheduler.ScheduleCommand(
                            "ar",
                            "START", "", "Reading alarms list...", "")
                        Exit Select

                    Case "START"
                        VDSDevice.CommandScheduler.GroupID = "ALARMS"

                        strLines = Split(Response, INPUT_SEPARATOR)
                        frmMain.UpdateAlarmStatusGroupBox(Response)

                        ' Schedule a command for each alarm defined.
                        For Each strLine In strLines
                            ' A line such as "GTH: Enabled" yields code GTH and status Enabled.
                            ' Lines that do not match are skipped and are not counted in
                            ' AlarmsCount.
                            RegexAlarmStatusMatch = RegexAlarmStatus.Match(strLine)
                            With RegexAlarmStatusMatch
                                If .Success Then
                                    szAlarmCode = .Groups("code").Value
                                    szAlarmStatus = .Groups("status").Value
                                    VDSDevice.CommandScheduler.ScheduleCommand(
                                        "", szAlarmCode & "|" & szAlarmStatus, "", "Reading data for alarm: " & szAlarmCode & "...", "")
                                    AlarmsCount = AlarmsCount + 1
                                End If
                            End With
                        Next
                        ' Queued after every per-alarm command so the page is shown only once all
                        ' of them have been handled.
                        VDSDevice.CommandScheduler.ScheduleCommand("", "FINALISE", "", "", "")
                        frmMain.prgLoadAlarms.Value = 0
                        frmMain.gbAlarmsEdit.Visible = False
                        frmMain.gbAlarmsProgress.Visible = True
                        Exit Select

                    Case "FINALISE"
                        objCommStream.ActivityCurrLine = ""
                        Alarms.UploadDate = Now()
                        Alarms.IsUploaded = True
                        frmMain.gbAlarmsEdit.Visible = True
                        frmMain.gbAlarmsProgress.Visible = False
                        DisplayAlarmsPage()
                        VDSDevice.CommandScheduler.AllowReProcessing = False
                        Exit Select

                    Case Else

                        DisplayStatus(gStatusMsg)
                        ' A context such as "GTH|Enabled" splits into two parts. A status that
                        ' itself contains "|" gives more than two parts and reaches the error
                        ' message instead.
                        commands = Split(ContextID, "|")
                        If commands.Length = 2 Then
                            szAlarmCode = commands(0)
                            szAlarmStatus = commands(1)

                            Select Case szAlarmCode
                                Case "DIN1"
                                    ' The four digital inputs share trigger file 76. The bitmask
                                    ' selects each input's bit, so each trigger becomes 0 or 1.
                                    GetAlarmData(Alarms.DigitalIn1, szAlarmStatus, 42, 76, 0, 1, AlarmTypes_SendToRelay1On, "0 = alarm when closed; 1 = alarm when open")
                                Case "DIN2"
                                    GetAlarmData(Alarms.DigitalIn2, szAlarmStatus, 43, 76, 0, 1, AlarmTypes_SendToRelay2On, "0 = alarm when closed; 1 = alarm when open")
                                Case "DIN3"
                                    GetAlarmData(Alarms.DigitalIn3, szAlarmStatus, 44, 76, 0, 1, AlarmTypes_SendToRelay3On, "0 = alarm when closed; 1 = alarm when open")
                                Case "DIN4"
                                    GetAlarmData(Alarms.DigitalIn4, szAlarmStatus, 45, 76, 0, 1, AlarmTypes_SendToRelay4On, "0 = alarm when closed; 1 = alarm when open")

                                ' Temperature alarms read a config file and a separate trigger
                                ' file, with limits of -700 to 700.
                                Case "GTH" : GetAlarmData(Alarms.GasTempHigh, szAlarmStatus, 46, 48, -700, 700)
                                Case "GTL" : GetAlarmData(Alarms.GasTempLow, szAlarmStatus, 47, 49, -700, 700)

                                Case "GPH" : GetAlarmData(Alarms.GasPressureHigh, szAlarmStatus, 54, 56, -10, PressureRangeMax)
                                Case "GPL" : GetAlarmData(Alarms.GasPressureLow, szAlarmStatus, 55, 57, -10, PressureRangeMax)

                                Case "CTH" : GetAlarmData(Alarms.CaseTempHigh, szAlarmStatus, 50, 52, -700, 700)
                                Case "CTL" : GetAlarmData(Alarms.CaseTempLow, szAlarmStatus, 51, 53, -700, 700)

                                Case "APH" : GetAlarmData(Alarms.AuxPressureHigh, szAlarmStatus, 58, 60, -10, AuxPresureRangeMax)
                                Case "APL" : GetAlarmData(Alarms.AuxPressureLow, szAlarmStatus, 59, 61, -10, AuxPresureRangeMax)

                                Case "MHQ" : GetAlarmData(Alarms.MaxHourlyQty, szAlarmStatus, 62, 64, 0, 999999999)
                                Case "MDQ" : GetAlarmData(Alarms.MaxDailyQty, szAlarmStatus, 63, 65, 0, 999999999)

                                ' A trigger file number of 0 (BL, PMC) skips the trigger read, so
                                ' TriggerValue stays VALUE_NOT_AVAILABLE.
                                Case "BH" : GetAlarmData(Alarms.BatteryTimeOver, szAlarmStatus, 66, 67, 0, 0)
                                Case "BL" : GetAlarmData(Alarms.BatteryLow, szAlarmStatus, 68, 0, 0, 0)

                                Case "PMC" : GetAlarmData(Alarms.PowerModeChanged, szAlarmStatus, 74, 0, 0, 0)

                                Case "LDS" : GetAlarmData(Alarms.LowFreeSpace, szAlarmStatus, 69, 70, 0, 50)
                                Case Else
                                    AppMsgBox("Did not get data for alarm [" & szAlarmCode & "]. Currently unhandled.", MsgBoxStyle.Exclamation, "")
                            End Select
                            ' Unhandled codes still advance the progress bar. For example, the 3rd
                            ' of 12 alarms sets the bar to 25.
                            AlarmsIdx += 1
                            frmMain.prgLoadAlarms.Value = (CSng(AlarmsIdx) / AlarmsCount) * 100

                            ' Lets the form repaint the progress bar between scheduler callbacks.
                            System.Windows.Forms.Application.DoEvents()
                        Else
                            MsgBox("Unexpected number of parts in alarm command [" & ContextID & "]", MsgBoxStyle.Critical)
                        End If
                End Select
            End If

            ' Set even when VDSDevice is Nothing, so a later blank call takes the cached path.
            IsAlarmsCached = True
        Else
            If ContextID.Length = 0 Then VDSDevice.CommandScheduler.GroupID = "ALARMS"
        End If

        LoadAlarmsInfo = True
    End Function

    ''' <summary>
    ''' Queues one scheduler command made of "ar" plus file reads for 42 to 70, 74 and 76. These
    ''' cover every config and trigger file number that LoadAlarmsInfo passes to GetAlarmData.
    ''' </summary>
    Public Sub CacheAlarmsData()

        Dim strCommand As String
        Dim commands() As String
        Dim CacheCommands() As String

        strCommand = "Reading alarms data..."
        CacheCommands = New String() {"ar"}
        commands = AppendArray(CacheCommands, ReturnCommandsFileRead(New Integer(,) {{
                 42, 70}, {74, 74}, {76, 76}}, Nothing, "ft"))

        VDSDevice.CommandScheduler.ScheduleCommand("DFE|balms|" & Join(commands), "", "", strCommand, strCommand)

    End Sub
    ''' <summary>
    ''' Resets the alarm entry to defaults, then reads its config and trigger files. A file number
    ''' of 0 skips that read.
    ''' </summary>
    Private Sub GetAlarmData(ByRef alarm As VDSAlarmData, status As String, AlarmConfigFile As Integer, AlarmTriggerValueFile As Integer, lowerLimit As Integer, _
                     UpperLimit As Integer, Optional bitmask As Integer = 0, Optional helpertext As String = "")
        Dim FileNum As String
        Dim AlarmData As String
        With alarm
            .Status = status
            .TriggerValue = VALUE_NOT_AVAILABLE
            .ConfigCode = 0
            .ConfigFileNo = AlarmConfigFile
            .TriggerValueFileNo = AlarmTriggerValueFile
            .UpperLimit = UpperLimit
            .LowerLimit = lowerLimit
            .bitmask = bitmask
            .helpertext = helpertext
        End With
        If AlarmConfigFile > 0 Then
            ' Builds a three-digit file name. For example, 46 gives "#046".
            FileNum = "#" & Format(AlarmConfigFile, "000")
            AlarmData = ""
            ' Only a positive result counts as a successful read. A value that cannot be converted
            ' to an integer leaves ConfigCode at 0.
            If DeviceFileRead(AlarmData, FileNum) > 0 Then
                Try
                    alarm.ConfigCode = CInt(AlarmData)
                Catch ex As Exception
                End Try
            End If
        End If
        If AlarmTriggerValueFile > 0 Then
            FileNum = "#" & Format(AlarmTriggerValueFile, "000")
            AlarmData = ""
            If DeviceFileRead(AlarmData, FileNum) > 0 Then
                alarm.TriggerValue = AlarmData
                'Convert to 1 and 0:
                If bitmask > 0 Then
                    ' Reduces the raw value to 1 if any masked bit is set and to 0 otherwise, so
                    ' each digital input reads as a plain flag.
                    alarm.TriggerValue = IIf((AlarmData And bitmask) > 0, 1, 0)
                End If
            End If
        End If
    End Sub

    Public Function RebootDevice() As Boolean
        ' Returns False without sending anything when there is no connection.
        If Not boolIsConnected Then Exit Function


        If SendCommand("yb", False, False, False, False, False, False, vbCr, "", 0, False).IndexOf("SUCCESS:") > -1 Then
            ' After a reply containing "SUCCESS:", the instance is marked disconnected.
            boolIsConnected = False
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Populates the readings for the corrected and uncorrected volumes.
    ''' </summary>
    Public Function GetVolumeReadings(ByRef CorrectedVolume As Double, ByRef UncorrectedVolume As Double) As Integer
        ' The result is 1 on a parsed reply, -420 on access denied and -1 otherwise. The ByRef
        ' volumes are written only when the regex matches.
        Dim RetVal As Integer = -1
        Dim ResString As String
        ' A reply such as "SUCCESS: uV:123.4 cV:120.0" gives an uncorrected volume of 123.4 and a
        ' corrected volume of 120.0.
        Dim RmcRegex As New Regex("uV:(?<uncorr>[^ ]+)\s+cV:(?<corr>[^ ]+)")
        Dim RmcMatch As Match
        ResString = SendCommand(VDS_CMD_GET_VOLUMES, False, False, True, False, True, False, vbCr, "", 0, False)
        If ResString.StartsWith("SUCCESS:") Then
            RmcMatch = RmcRegex.Match(ResString)
            If RmcMatch.Success Then
                With RmcMatch
                    CorrectedVolume = Val(.Groups("corr").Value)
                    UncorrectedVolume = Val(.Groups("uncorr").Value)
                    RetVal = 1
                End With
            End If
        ElseIf ResString.StartsWith(STR_ACCESS_DENIED) Then
            RetVal = -420
        End If
        GetVolumeReadings = RetVal
    End Function

    ''' <summary>
    ''' Adapts the single-argument GetLiveReadings overload to the IGasMeter signature. Any negative
    ''' result sets the message, and True is returned only when the message is still empty.
    ''' </summary>
    Public Function GetLiveReadings(ByRef Readings As VDSLiveReadings, ByRef ErrorMessage As String) As Boolean Implements IGasMeter.GetLiveReadings
        ErrorMessage = ""
        If GetLiveReadings(Readings) < 0 Then
            ErrorMessage = "Failed to obtain live readings"
        End If
        Return ErrorMessage = ""
    End Function
End Class
