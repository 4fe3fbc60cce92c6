Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading
Imports VALRETEC.modGlobal

''' <summary>
''' Runs a step-by-step gas meter calibration wizard on frmMain's calibration tabs and keeps the
''' whole session in the shared Calibration object. InitCalibrationForm builds a fresh session,
''' reads base pressure, base temperature, atmospheric offset and units from whichever device type
''' is connected, and fills the per-step button table. UpdateCalibForm then moves StepNo for Back,
''' Next, Skip or a tab sync, calls the handler of the step being left and of the step being
''' entered, selects the tab and applies that step's button states. The Perform* routines run the
''' live tests and device calibrations those handlers and the form's buttons start, and the
''' conversion helpers bring device readings into reference units for comparison. Once the data is
''' marked conducted the session is saved to a .cal file, and while PathCalRecovery is set a
''' recovery copy is rewritten after each navigation.
''' </summary>
Module modCalibration


#Region " Constants and variables "

    ''' <summary>
    ''' Pressure test errors are percentages. A reading may differ from the reference by up to 0.2 %
    ''' before PerformPressureTest warns and AppendPressureTestEntry colours the row coral.
    ''' </summary>
    Public Const MAX_ERR_PRESSURE As Double = 0.2
    ''' <summary>
    ''' This is compared in PerformTemperatureCalib against the plain difference between the
    ''' converted device temperature and the reference temperature, in reference degrees, not
    ''' against a percentage.
    ''' </summary>
    Public Const MAX_ERR_TEMPERATURE As Double = 0.2

    ''' <summary>
    ''' Fallback for Sensors.BasePressure when the device gives no readable value.
    ''' AppendPressureTestEntry and ConvertPressureUnits also use it as the gauge-to-absolute offset
    ''' whenever AtmPressureOffset is not positive.
    ''' </summary>
    Private Const DEFAULT_BASE_PRESSURE As Double = 101.3     '   kPa
    Private Const DEFAULT_BASE_TEMPERATURE As Double = 15     '   degrees Celsius
    ''' <summary>
    ''' Seeded into Sensors.AtmPressureOffset before the device is queried. If the device then
    ''' reports zero, InitCalibrationForm shows a warning before calibration can start.
    ''' </summary>
    Private Const DEFAULT_BASE_PRESSURE_ATMOFFSET As Double = 101.3  '   offset relative to atmospheric pressure (kPa)

    ''' <summary>
    ''' Raised around each programmatic change of tabCalibration.SelectedIndex in this module and
    ''' lowered straight after. It is therefore True only while such a change is being made.
    ''' </summary>
    Public CalibFlag As Boolean
    ''' <summary>
    ''' Set to StepNo minus one whenever UpdateCalibForm moves to a step above zero, so it tracks
    ''' the zero-based tab of the current step.
    ''' </summary>
    Public CalibTabIndex As Integer '   to store the index of the tab control that is actually being shown

    ''' <summary>
    ''' One entry per wizard step or page, index 0 to 11, filled by InitState and read by
    ''' UpdateCalibForm to show and enable Back, Next and Skip. The page routines set IsNextEnabled
    ''' once their test is done, which unlocks Next on the next redraw.
    ''' </summary>
    Private WizPages() As WizardState  '   1.4.1
    ''' <summary>
    ''' Step 0 lies before the first tab, and step n shows tab n-1. TabMap in UpdateCalibForm turns
    ''' step n into the page number that picks the handler.
    ''' </summary>
    Private StepNo As Integer '   0-based step index (across all pages)

    Private IsCalibrationActive As Boolean

    ''' <summary>
    ''' Button layout for one step. Has* decides whether a button is visible, and Is*Enabled decides
    ''' whether it can be clicked.
    ''' </summary>
    Private Structure WizardState
        Dim HasBack As Boolean, HasNext As Boolean, HasSkip As Boolean
        Dim IsBackEnabled As Boolean, IsNextEnabled As Boolean, IsSkipEnabled As Boolean
    End Structure

    ''' <summary>
    ''' Action codes for UpdateCalibForm. Back pops the step stack, Next and Skip add one to the
    ''' step, sync-to-step redraws the current step, and sync-to-tab takes the step from the tab the
    ''' user selected.
    ''' </summary>
    Public Const ACTION_CALIB_BACK As Integer = -1
    Public Const ACTION_CALIB_SYNC_TO_STEP As Integer = 0
    Public Const ACTION_CALIB_NEXT As Integer = 1
    Public Const ACTION_CALIB_SKIP As Integer = 2
    Public Const ACTION_CALIB_SYNC_TO_TAB As Integer = 3

    Public Const FORMAT_PRESSURE As String = "0.00"
    Public Const FORMAT_TEMPERATURE As String = "0.00"
    Public Const FORMAT_VOLUME As String = "0.00"

    Public Const UNIT_REFERENCE_PRESSURE As String = "kPaG"
    Public Const UNIT_REFERENCE_PRESSURE_ABS As String = "kPaA"
    Public Const UNIT_REFERENCE_TEMPERATURE As String = "°C"
    Public Const UNIT_REFERENCE_VOLUME As String = "m" & ChrW(&HB3)

    ''' <summary>
    ''' Prefix for the live-reading failure box. The device's own error text is appended after the
    ''' two line breaks.
    ''' </summary>
    Private Const STR_ERROR_LIVE_READINGS As String = "Error occurred while obtaining live readings from the device. Please check the connection and try again." & vbCrLf & vbCrLf

    ''' <summary>
    ''' Scale factors into kPa, used by GetScaleTokPa. SCALE_KPA_PER_BAR, whose value is 100, is
    ''' also reused wherever a ratio is turned into a percentage, as in the volumetric and pressure
    ''' error formulas.
    ''' </summary>
    Public Const SCALE_KPA_PER_PSI As Double = 6.894757293168361
    Public Const SCALE_KPA_PER_BAR As Double = 100

    ''' <summary>
    ''' Set True when a two-point device calibration has been started with its first point, and back
    ''' to False once the second point is accepted.
    ''' </summary>
    Private IsCalibratingTwoPoints As Boolean

    ''' <summary>
    ''' Written by each page handler on entry from its recommendFreezeTimerOn argument.
    ''' UpdateCalibForm calls frmMain.UpdateFreezeTimerControls after the handlers have run, and
    ''' HandleCalibCancel resets it.
    ''' </summary>
    Public FreezeTimerShouldBeOn As Boolean = False

    ''' <summary>
    ''' When non-empty, UpdateCalibForm rewrites the whole Calibration object to this file after
    ''' every successful navigation. The file is deleted once the final calibration is saved, and
    ''' clearing the path stops both the writes and the delete.
    ''' </summary>
    Public PathCalRecovery As String = ""

#End Region

#Region " Init and update form "

    ''' <summary>
    ''' Sentinel placed in Calibration.Data.ScaleIndexPulse before the device is asked for its input
    ''' scale factor. A failed read therefore leaves a recognisable value rather than data from an
    ''' earlier session.
    ''' </summary>
    Public NO_SCALE_INDEX_PULSE As Single = -99999                          '   1.3.1

    Public ControlStatesCalibPoints() As ControlState = {}

    ''' <summary>
    ''' Starts a new session: sizes and fills the step button table, creates a new CCalibration for
    ''' GasMeter, clears the form's inputs, then reads base conditions and units from the device.
    ''' Returns False if the CCalibration constructor throws, if IsRunningOk fails at any checkpoint
    ''' between device reads, or if the user cancels the zero-offset warning. Returns True once the
    ''' form has been redrawn on tab 0.
    ''' </summary>
    Public Function InitCalibrationForm() As Boolean
        Dim lv As ListView
        Dim objItem As ListViewItem
        Dim currentPressureStr As String = ""
        Dim baseAtmPressUnit As String = ""
        Dim replyText As String = ""
        Dim dummyValue As Double
        Dim isPressAbs As System.Nullable(Of Boolean)
        Dim contents As Integer

        ' Twelve entries, 0 to 11, which matches the InitState calls below and the highest page
        ' number TabMap can produce.
        ReDim WizPages(11)

        ' Cleared first so that an early Return does not leave a path from a previous session
        ' behind.
        CalibFilePath = "" '   do this early in case of error

        StepNo = 0
        CalibTabIndex = 0
        ' Lowered before the tab reset below, which raises it only for the duration of the
        ' SelectedIndex assignment.
        CalibFlag = False '   prevents update to pages (indexing should not change)
        IsCalibrationActive = False

        If VDSDevice Is Nothing Then 'gas meter doesn't have a DEVICE?
        End If

        ' The old object is dropped before the constructor runs. If the constructor throws,
        ' Calibration stays Nothing, and UpdateCalibForm and the page routines see no stale data.
        Calibration = Nothing '   remove the previous calibration object 

        Try
            Calibration = New CCalibration(GasMeter)
        Catch ex As Exception
            Return False
        End Try


        ' Initializing UI Elements for Calibration Processes
        With frmMain


            ' The tab control is disabled here, and this routine does not re-enable it.
            .tabCalibration.Enabled = False

            CalibFlag = True '   force change to the selected index

            ' Tab indexes are zero-based, so 0 is the first tab (step 1).
            .tabCalibration.SelectedIndex = 0 '   1.6.3 index is zero based
            CalibFlag = False

            ' The "Start" text is tested again below. The zero-offset warning only appears while
            ' the button still reads "Start", not after a finished session has changed it to
            ' "Start New".
            .btnCalStartFull.Text = "Start"

            .txtCalAmbPress.Text = ""
            .txtCalAmbTemp.Text = ""
            .txtCalArrRefPress.Text = ""
            .txtCalArrRefTemp.Text = ""
            .txtCalAuxP1.Text = ""
            .txtCalAuxP2.Text = ""
            .txtCalCaseP1.Text = ""
            .txtCalCaseP2.Text = ""
            .txtCalDepComments.Text = ""
            .txtCalDepRefPress.Text = ""
            .txtCalDepRefTemp.Text = ""
            .txtCalExaminer.Text = ""
            .txtCalIndexArrival.Text = ""
            .txtCalIndexDepart.Text = ""
            .txtCalMaxPressure.Text = ""
            .txtCalPrePressValue.Text = ""
            .txtCalPressP1.Text = ""
            .txtCalPressP2.Text = ""
            .txtCalTempDevice.Text = ""
            .txtCalTempP1.Text = ""
            .txtCalTempP2.Text = ""
            .txtCalTempRef.Text = ""
            .cbCalRefTemp.Text = ""
            .cbCalRefPressure.Text = ""


            ' Both calculate buttons stay disabled until a volumetric test has captured its
            ' baseline counters.
            .btnCalArrCalc.Enabled = False
            .btnCalDepCalc.Enabled = False
            ' The daylight saving state comes from the local machine's time zone at the moment the
            ' form is initialised.
            .chkCalSyncDaylightOn.Checked = TimeZone.CurrentTimeZone.IsDaylightSavingTime(Now)  '1.7.6
        End With

        '   initialise listview items
        For Each lv In {frmMain.lvCalArrivalSnapshot, frmMain.lvCalDepartureSnapshot}
            With lv
                For Each objItem In .Items
                    With objItem
                        ' Snapshot rows are reset to "?" on a white background. The arrival and
                        ' departure page handlers later turn the first row pink when the meter
                        ' index does not match the device volume.
                        .SubItems(1).Text = "?"
                        .BackColor = Color.White
                    End With
                Next
            End With
        Next

        ' Argument order is HasBack, HasSkip, HasNext, then IsBackEnabled, IsSkipEnabled,
        ' IsNextEnabled, which differs from the field order in WizardState. For example, entry 2
        ' shows Back and Next, both enabled, and hides Skip. Entry 3 shows all three buttons but
        ' leaves Next disabled until its test sets IsNextEnabled.
        InitState(0, False, False, False, False, False, False)  '   1.6
        InitState(1, False, False, True, False, False, False)  '   1.6
        InitState(2, True, False, True, True, False, True)   '   1.6
        InitState(3, True, True, True, True, True, False)
        InitState(4, True, True, True, True, True, True)
        InitState(5, True, True, True, True, True, True)
        InitState(6, True, True, True, True, True, True)
        InitState(7, True, True, True, True, True, True)
        InitState(8, True, True, True, True, True, True)
        InitState(9, True, True, True, True, True, False)
        ' Entry 10 shows Back and Next but only Back is enabled. Next on the departure page is
        ' unlocked through this table only where code sets IsNextEnabled for this index.
        InitState(10, True, False, True, True, False, False)  '   1.7.1
        ' Entry 11 hides every button but carries IsNextEnabled True. UpdateCalibForm reaches it
        ' when step 10 maps through TabMap to page 11.
        InitState(11, False, False, False, False, False, True)   '   1.6

        ' Arrival comments start empty in the freshly built data object.
        Calibration.Data.Arrival.Comments = ""

        ' Checked before each group of device reads, so a disconnection part-way through aborts
        ' initialisation with False.
        If Not IsRunningOk() Then Return False

        'Determine gas meter parameters
        Calibration.Data.UnitPressureReference = GetReferencePressureUnit()
        ' The reference temperature unit is fixed to °C, while the reference pressure unit comes
        ' from GetReferencePressureUnit. UpdateReferenceUnitLabels shows both on the form.
        Calibration.Data.UnitTemperatureReference = UNIT_REFERENCE_TEMPERATURE
        UpdateReferenceUnitLabels(Calibration.Data.UnitPressureReference, Calibration.Data.UnitTemperatureReference)

        Calibration.Data.ScaleIndexPulse = NO_SCALE_INDEX_PULSE  '   1.3.1

        If Not IsRunningOk() Then Return False
        ' A failed read is ignored, which leaves ScaleIndexPulse at the NO_SCALE_INDEX_PULSE
        ' sentinel.
        If Not GasMeter.GetInputScaleFactor(Calibration.Data.ScaleIndexPulse, replyText) Then
            '   keep going regardless
        End If

        With Calibration.Data.Sensors
            ' Defaults are written first so that each device read below only replaces a value it
            ' actually obtains. Gauge pressure is assumed until a device says otherwise.
            .BasePressure = DEFAULT_BASE_PRESSURE  '   base pressure used by this device 
            .BaseTemperature = DEFAULT_BASE_TEMPERATURE  '   base temperature used by this device
            .AtmPressureOffset = DEFAULT_BASE_PRESSURE_ATMOFFSET '   1.3.4
            .IsPressureAbsolute = False

            ' Only the VDS3000 branch sets this True, together with the fixed pressure and fixed
            ' temperature flags.
            Calibration.Data.FixedTempPressKnown = False

            '   initialise according to device type
            Select Case GasMeter.DeviceType

                '   determine details specific to device
                Case EnumGasMeterDeviceTypeConstants.Inline845

                    If Not IsRunningOk() Then Return False

                    ' For the 845, each GetCommandDouble call fills a value and its unit string.
                    ' The reads into dummyValue exist only to capture the live pressure and volume
                    ' unit strings.
                    Inline845.GetCommandDouble({CMD845.C_RBPRS}, .BasePressure, Calibration.Data.UnitPressureDeviceBase, replyText, True)      '   1.7

                    Inline845.GetCommandDouble({CMD845.C_RPRS}, dummyValue, Calibration.Data.UnitPressureDevice, replyText, False)  ' 1.3

                    If Not IsRunningOk() Then Return False

                    ' The base temperature unit lands in UnitTemperatureDevice, which is also the
                    ' unit used later for live temperature readings from this device.
                    Inline845.GetCommandDouble({CMD845.C_RBTMP}, .BaseTemperature, Calibration.Data.UnitTemperatureDevice, replyText, True)      ' 1.7

                    If Not IsRunningOk() Then Return False

                    ' The isPressAbs argument receives a nullable flag from the device, but
                    ' Sensors.IsPressureAbsolute keeps its False default for this device type.
                    Inline845.GetCommandDouble({CMD845.C_RGOFF}, .AtmPressureOffset, "", replyText, True, , isPressAbs)      ' 1.7

                    If Not IsRunningOk() Then Return False

                    Inline845.GetCommandDouble({CMD845.C_RUVL}, dummyValue, Calibration.Data.UnitVolumeDevice, replyText, False)      ' 1.7

                Case EnumGasMeterDeviceTypeConstants.Inline846

                    currentPressureStr = ""

                    If Not IsRunningOk() Then Return False

                    ' The 846 returns values as text. A successful read is parsed with CDbl, and a
                    ' parse failure is swallowed so the default base value stays.
                    If Inline846.GetDeviceValue(&H4053, currentPressureStr, Calibration.Data.UnitPressureDeviceBase, replyText, False, True, False) Then
                        Try
                            .BasePressure = CDbl(currentPressureStr)
                        Catch ex As Exception
                        End Try
                    End If

                    ' These two reads only capture the device's live pressure and volume unit
                    ' strings. The text they leave in currentPressureStr is discarded by the reset
                    ' below.
                    Inline846.GetDeviceValue(&H4000, currentPressureStr, Calibration.Data.UnitPressureDevice, "", False, False, False)    '   1.7.1
                    Inline846.GetDeviceValue(&H4007, currentPressureStr, Calibration.Data.UnitVolumeDevice, "", False, False, False)

                    currentPressureStr = ""

                    If Not IsRunningOk() Then Return False

                    If Inline846.GetDeviceValue(&H4054, currentPressureStr, Calibration.Data.UnitTemperatureDevice, replyText, False, True, False) Then
                        Try
                            .BaseTemperature = CDbl(currentPressureStr)
                        Catch ex As Exception
                        End Try
                    End If

                    currentPressureStr = ""

                    If Not IsRunningOk() Then Return False

                    ' The unit returned with the offset goes into the local baseAtmPressUnit and
                    ' is not kept in the calibration data.
                    If Inline846.GetDeviceValue(&H4055, currentPressureStr, baseAtmPressUnit, replyText, False, True, False) Then
                        Try
                            .AtmPressureOffset = CDbl(currentPressureStr)
                        Catch ex As Exception
                        End Try
                    End If

                    ' Absolute pressure is assumed for the 846, whatever it reports.
                    .IsPressureAbsolute = True

                Case EnumGasMeterDeviceTypeConstants.VDS3000

                    '   NOTE: In this mode, assume that the calibration is of an absolute pressure

                    If Not IsRunningOk() Then Return False

                    ' Units come from the VDS device object after LoadPressureUnit. The base
                    ' pressure unit is fixed to kPaA in this branch.
                    VDSDevice.LoadPressureUnit()      '   load "PADC" units

                    Calibration.Data.UnitPressureDevice = VDSDevice.PressureUnit
                    Calibration.Data.UnitPressureDeviceBase = UNIT_REFERENCE_PRESSURE_ABS

                    Calibration.Data.UnitTemperatureDevice = VDSDevice.TemperatureUnit
                    Calibration.Data.UnitVolumeDevice = VDSDevice.VolumeUnit

                    ' The VDS device reports whether pressure and temperature are fixed values for
                    ' the gas, so these flags are marked as known only here.
                    Calibration.Data.FixedTempPressKnown = True
                    Calibration.Data.FixedPressure = VDSDevice.IsFixedPressureGas
                    Calibration.Data.FixedTemperature = VDSDevice.IsFixedTemperatureGas

                    currentPressureStr = ""

                    If Not IsRunningOk() Then Return False
                    ' DeviceFileRead returns how much content it read. Only a positive count lets
                    ' the text replace the default, and text that CDbl cannot parse is ignored.
                    contents = VDSDevice.DeviceFileRead(currentPressureStr, "#023")     ' #023 base pressure 1.3

                    'ignore response if invalid
                    If contents > 0 Then
                        Try
                            .BasePressure = CDbl(currentPressureStr)
                        Catch ex As Exception
                        End Try
                    End If

                    currentPressureStr = ""

                    If Not IsRunningOk() Then Return False

                    contents = VDSDevice.DeviceFileRead(currentPressureStr, "#024")     ' #024 base temperature 1.3

                    'ignore response if invalid
                    If contents > 0 Then
                        Try
                            .BaseTemperature = CDbl(currentPressureStr)
                        Catch ex As Exception
                        End Try
                    End If

                    currentPressureStr = ""

                    If Not IsRunningOk() Then Return False

                    ' Same read-and-parse pattern as the base values: a zero count or unparsable
                    ' text keeps the seeded offset, which then meets the zero-offset check below
                    ' only if the device wrote zero.
                    contents = VDSDevice.DeviceFileRead(currentPressureStr, "#017")     ' #017 atm pressure offset

                    'ignore response if invalid
                    If contents > 0 Then
                        Try
                            .AtmPressureOffset = CDbl(currentPressureStr)
                        Catch ex As Exception
                        End Try
                    End If

                    currentPressureStr = ""

                    If Not IsRunningOk() Then Return False

                    contents = VDSDevice.DeviceFileRead(currentPressureStr, "#016")     ' #016 gauge/absolute

                    'ignore response if invalid
                    If contents > 0 Then
                        ' Absolute mode is set only when the returned text, lower-cased and
                        ' trimmed, is exactly "a". Any other answer keeps the gauge default.
                        If Trim(currentPressureStr.ToLower) = "a" Then .IsPressureAbsolute = True
                    End If

            End Select

            '   set/confirm default values for pressures
            If .AtmPressureOffset = 0 And (frmMain.btnCalStartFull.Text = "Start") Then
                ' With a zero offset, CalcCorrectionFactor adds nothing to the reference pressure,
                ' while the conversion helpers fall back to DEFAULT_BASE_PRESSURE. OK continues
                ' with zero; Cancel returns False and leaves the new Calibration object in place.
                If AppMsgBox("WARNING: The atmospheric pressure static offset is currently zero. Please set before calibrating." & vbCrLf & vbCrLf &
                             "It can be found on on the 'Configuration' page under the 'Transducer tab'.",
                             vbOKCancel + vbCritical + vbQuestion, "Calibration") = vbCancel Then
                    Return False
                End If
            End If
        End With


        CalibFlag = True  ' force change to the selected index
        ' Uses UpdateCalibForm's default sync action. With StepNo at 0 no page handler runs, so
        ' this mainly applies the button states of WizPages(0).
        UpdateCalibForm()

        frmMain.tabCalibration.SelectedIndex = 0 '   for force change of index at next page   1.4.9
        CalibFlag = False

        Return True

    End Function

    ''' <summary>
    ''' Copies one step's visibility and enablement flags into WizPages. iStep must be 0 to 11, or
    ''' the array access throws.
    ''' </summary>
    Private Sub InitState(ByVal iStep As Integer, ByVal HasBack As Boolean, ByVal HasSkip As Boolean, ByVal HasNext As Boolean,
                          ByVal IsBackEnabled As Boolean, ByVal IsSkipEnabled As Boolean, ByVal IsNextEnabled As Boolean)
        With WizPages(iStep)
            .HasBack = HasBack
            .HasNext = HasNext
            .HasSkip = HasSkip
            .IsBackEnabled = IsBackEnabled
            .IsNextEnabled = IsNextEnabled
            .IsSkipEnabled = IsSkipEnabled
        End With
    End Sub

#End Region

#Region " Snapshot "

    ''' <summary>
    ''' Prompts for the mechanical meter index until a number is entered or the user cancels, takes
    ''' a live snapshot, stamps it with the index and writes it in binary form to
    ''' ReturnPathSnapshot. Success depends only on ErrorMessage ending up empty: cancelling sets
    ''' "User cancelled", and a failed reading or write sets its own text.
    ''' </summary>
    Public Function SaveSnapshot(Optional ByRef ErrorMessage As String = "") As Boolean

        Dim data As New CCalibration.CalibArrivalDepartReading
        Dim responseText As String = "", retry As Boolean = True

        Dim lastMeterIndexSnapshot As Double
        Dim lastMeterIndexSnapshotText As String = ""

        Dim filePath As String
        Dim objStream As MemoryStream, objSerializer As BinaryFormatter

        ErrorMessage = ""
        If IsRunningOk() Then

            ' retry is set again only when CDbl rejects the text, so the prompt repeats for
            ' non-numeric input and ends on a valid number or on cancel.
            While retry
                retry = False

                If frmGetInput.GetInputText(responseText, "", "A snapshot of the device readings is about to be taken." & vbCrLf & vbCrLf &
                                            "Please enter the value of the mechanical meter index:", "Device readings", False) Then
                    Try
                        lastMeterIndexSnapshot = CDbl(responseText)
                        lastMeterIndexSnapshotText = responseText
                    Catch ex As Exception
                        AppMsgBox("Invalid value (" & responseText & ") entered for meter index reading.  Please enter a numeric value.",
                    vbCritical, "Arrival Readings")
                        retry = True
                    End Try
                Else
                    ErrorMessage = "User cancelled"
                End If

            End While

            ' A cancel leaves ErrorMessage non-empty, so no device reading is taken.
            If ErrorMessage = "" Then

                ' TakeSnapshot returns 1 on success and -1 on failure. Any other result is treated
                ' as failure, and its message is prefixed.
                If TakeSnapshot(data, ErrorMessage) = 1 Then

                    ErrorMessage = ""

                    ' The meter index is stored both as a number and as the exact text typed.
                    ' Leading zeros therefore survive for display and for the digit comparison in
                    ' isMeterIndexAligned.
                    data.MeterIndex = lastMeterIndexSnapshot
                    data.MeterIndexText = lastMeterIndexSnapshotText
                    data.IsSnapshotTaken = True

                    '   open stream for serialization
                    objSerializer = New BinaryFormatter
                    objStream = New MemoryStream
                    ' The whole CalibArrivalDepartReading is serialised into memory first, so
                    ' nothing reaches disk if serialisation throws.
                    objSerializer.Serialize(objStream, data)

                    filePath = ReturnPathSnapshot()
                    ' An empty path (device not running) skips the write, and because ErrorMessage
                    ' stays empty the call still reports success.
                    If filePath <> "" Then    '   1.4.4
                        Try
                            My.Computer.FileSystem.WriteAllBytes(filePath, objStream.GetBuffer, False)
                        Catch ex As Exception
                            ErrorMessage = "Failed to save snapshot data: " & ex.Message
                        End Try
                    End If

                Else

                    ErrorMessage = "Failed to obtain device readings: " & ErrorMessage

                End If

            End If

        Else

            ' Reached when IsRunningOk fails before any prompt; no snapshot file is touched.
            ErrorMessage = "Must be connected to gas meter device"

        End If

        '   ensure success/failure is based on string
        Return ErrorMessage = ""

    End Function

    ''' <summary>
    ''' Reads the day's snapshot file for the connected meter and deserialises it into SnapshotData.
    ''' SnapshotData is left untouched on any error, and the result is True only when ErrorMessage
    ''' stays empty.
    ''' </summary>
    Public Function LoadSnapshot(ByRef SnapshotData As CCalibration.CalibArrivalDepartReading, Optional ByRef ErrorMessage As String = "") As Boolean

        Dim filePath As String = ReturnPathSnapshot()
        Dim objStream As BinaryFormatter, timeImage() As Byte = {}

        If filePath <> "" Then
            '   obtain data input bytes
            Try
                timeImage = My.Computer.FileSystem.ReadAllBytes(filePath)
                objStream = New BinaryFormatter
                ' The deserialised object is assigned directly. A file that does not hold a
                ' CalibArrivalDepartReading fails here or on assignment, and the exception text
                ' becomes the message.
                SnapshotData = objStream.Deserialize(New MemoryStream(timeImage))
            Catch ex As Exception
                ErrorMessage = "Failed to load snapshot data from file:" & vbCrLf & filePath & vbCrLf & ex.Message
            End Try

        Else

            ErrorMessage = "Failed to determine path of snapshot file for this device"

        End If

        '   ensure success/failure is based on string
        Return ErrorMessage = ""

    End Function

    ''' <summary>
    ''' An empty path from ReturnPathSnapshot (not connected) makes File.Exists return False.
    ''' </summary>
    Public Function SnapshotExists() As Boolean
        Return File.Exists(ReturnPathSnapshot())
    End Function

    ''' <summary>
    ''' Builds PathTemp\&lt;serial&gt;_&lt;yyyyMMdd&gt;.snp. A snapshot is therefore found only on
    ''' the day it was taken and only for the same meter serial number. Returns "" when IsRunningOk
    ''' fails.
    ''' </summary>
    Public Function ReturnPathSnapshot() As String
        '   1.4.2 restoring C value in snapshot file
        Dim path As String = ""
        If IsRunningOk() Then
            path = PathTemp & "\" & GasMeter.SerialNumber & "_" & Format(Today, "yyyyMMdd") & ".snp"
        End If
        Return path
    End Function

    ''' <summary>
    ''' Takes a snapshot of the live readings and stores in the specified object
    ''' </summary>
    ''' <param name="obj">Object to store results of reading</param>
    ''' <remarks></remarks>
    Private Function TakeSnapshot(ByRef obj As CCalibration.CalibArrivalDepartReading,
                                  Optional ByRef ErrorMessage As String = "") As Integer

        ' Reads one set of live values into obj and derives the corrected volume from them.
        ' Returns -1 when disconnected or when live readings fail (after showing the error box),
        ' and 1 after a successful copy.
        Dim objLiveReadings As CVDS3000.VDSLiveReadings

        If Not IsRunningOk() Then Return -1

        ErrorMessage = ""

        ' ErrorMessage is cleared first, so on failure it holds only the text GetLiveReadings
        ' supplied.
        If Not GasMeter.GetLiveReadings(objLiveReadings, ErrorMessage) Then
            MsgBox(STR_ERROR_LIVE_READINGS & ErrorMessage, MsgBoxStyle.Critical)
            Return -1
        End If

        With objLiveReadings
            obj.Corrected = .Corrected
            obj.Uncorrected = .Uncorrected

            obj.Pressure = .Pressure
            obj.Temperature = .Temperature
            obj.CF = .CF

            obj.Fpv = .FPV
            obj.CF = .CF     '   1.3

            obj.fP = .fP
            obj.fT = .fT

            ' The corrected volume is recomputed here rather than taken from the device. With an
            ' FPV value it is Uncorrected × Fpv² × fT × fP; otherwise it is Uncorrected × CF. For
            ' example, Uncorrected 100, Fpv 1.01, fT 0.98 and fP 2.0 give 100 × 1.0201 × 0.98 ×
            ' 2.0 ≈ 199.94.
            obj.CorrectedVolume = Nothing
            If obj.Fpv.HasValue Then
                obj.CorrectedVolume = obj.Uncorrected * obj.Fpv.Value * obj.Fpv.Value * obj.fT * obj.fP
            Else
                obj.CorrectedVolume = obj.Uncorrected * obj.CF
            End If

            obj.IsSnapshotTaken = True
        End With

        Return 1

    End Function

#End Region

#Region " Process action "

    ''' <summary>
    ''' Handles addional form control changes when page is changing (added 1.6.10)
    ''' </summary>
    Public Sub HandleCalibCancel()

        ' Cleared before re-initialising so that the UpdateCalibForm calls below, which rewrite
        ' the recovery file whenever PathCalRecovery is set, cannot overwrite it with the reset
        ' session.
        PathCalRecovery = "" '   prevent save of in-completed calibration data

        ' The return value is ignored. If initialisation fails, Calibration may be Nothing and
        ' UpdateCalibForm below returns early.
        InitCalibrationForm()                '   1.6.10

        StepNo = 0

        ' With StepNo forced to 0, the sync runs no page handler and only applies step 0's button
        ' states.
        UpdateCalibForm(ACTION_CALIB_SYNC_TO_STEP)

        frmMain.tabCalibration.SelectedIndex = 0
        frmMain.tmrFreeze.Enabled = False

        ' Freeze-timer state is cleared in three places (timer, flag and check box) before the
        ' form refreshes its freeze controls, and the check box is then disabled.
        FreezeTimerShouldBeOn = False
        frmMain.chkFreezeTimer.Checked = False

        frmMain.UpdateFreezeTimerControls()
        '   Handle buttons available from frzTimer options                    1.6.13
        frmMain.chkFreezeTimer.Enabled = False

    End Sub

    ''' <summary>
    ''' Back, Skip and Next are thin wrappers for the form's wizard buttons; all navigation logic
    ''' lives in UpdateCalibForm.
    ''' </summary>
    Public Sub HandleCalibBack()
        UpdateCalibForm(ACTION_CALIB_BACK)
    End Sub

    Public Sub HandleCalibSkip()
        '   1.3.1
        UpdateCalibForm(ACTION_CALIB_SKIP)
    End Sub

    Public Sub HandleCalibNext()
        UpdateCalibForm(ACTION_CALIB_NEXT)

    End Sub

    ''' <summary>
    ''' Replaces the arrival reading with the one saved earlier the same day by SaveSnapshot, copies
    ''' its meter index text into the form, enables Next for step 1, then redraws. A failed load
    ''' leaves the current arrival data untouched.
    ''' </summary>
    Public Sub LoadPresavedArrivalReadings()
        Dim data As New CCalibration.CalibArrivalDepartReading, statusMsg As String = ""

        If LoadSnapshot(data, statusMsg) Then

            Calibration.Data.Arrival = data
            frmMain.txtCalIndexArrival.Text = Calibration.Data.Arrival.MeterIndexText   'just in case the underlying meter index reading is needed

            WizPages(1).IsNextEnabled = True ' 1.4
            ' A sync with an unchanged step runs only the entry handler of the current step, which
            ' redraws the loaded snapshot when step 1 is showing.
            UpdateCalibForm(ACTION_CALIB_SYNC_TO_STEP)

            AppMsgBox("Successfully loaded pre-saved arrival readings", vbInformation, "")

        Else
            AppMsgBox("Failed to load pre-saved arrival readings: " & statusMsg, vbExclamation, "Arrival Readings")
        End If


    End Sub


    ''' <summary>
    ''' Takes a fresh live arrival snapshot into Calibration.Data.Arrival, then refreshes step 1.
    ''' Forcing StepNo to 1 before a sync makes UpdateCalibForm treat the step as unchanged, so only
    ''' the arrival page's entry handler runs and redraws the snapshot list.
    ''' </summary>
    Public Sub UpdateArrivalReadings()

        Dim statusMsg As String = ""

        If Calibration Is Nothing Then Exit Sub

        StepNo = 1

        ' A failed snapshot shows its own message box. The result is not checked, so Next is
        ' enabled regardless.
        TakeSnapshot(Calibration.Data.Arrival, statusMsg)

        '   just in case....
        Try
            ' Parse failures of the typed index are swallowed. The text is stored first, so it
            ' survives even when the number does not.
            Calibration.Data.Arrival.MeterIndexText = frmMain.txtCalIndexArrival.Text
            Calibration.Data.Arrival.MeterIndex = CDbl(frmMain.txtCalIndexArrival.Text)
        Catch ex As Exception
        End Try

        WizPages(1).IsNextEnabled = True  ' 1.4

        UpdateCalibForm(ACTION_CALIB_SYNC_TO_STEP)

    End Sub

    ''' <summary>
    ''' Stores the typed departure index, snapshots the device into Calibration.Data.Departure and
    ''' enables Next for entry 10. The sync-to-tab call then leaves step 10, which TabMap sends to
    ''' page 11 where no handler runs, and enters the step of the currently selected tab.
    ''' </summary>
    Public Sub UpdateDepartureReadings()
        StepNo = 10
        Try
            Calibration.Data.Departure.MeterIndexText = frmMain.txtCalIndexDepart.Text
            Calibration.Data.Departure.MeterIndex = CDbl(frmMain.txtCalIndexDepart.Text)
        Catch ex As Exception
        End Try

        ' Called without an ErrorMessage argument, so failures surface only through TakeSnapshot's
        ' own message box.
        TakeSnapshot(Calibration.Data.Departure)

        WizPages(10).IsNextEnabled = True ' 1.4
        UpdateCalibForm(ACTION_CALIB_SYNC_TO_TAB)

    End Sub

    ''' <summary>
    ''' Fills the calibration tabs from an already populated Calibration.Data, such as one restored
    ''' from file. This covers arrival details, reference instruments and ambient values, both
    ''' volumetric tests, the pressure and temperature tests, and the departure fields. Pages whose
    ''' data are marked conducted get Next enabled, and StepNo is reset to 0 at the end.
    ''' </summary>
    Public Sub PrePopulateCalibrationCtrls()

        Dim i As Integer

        With Calibration.Data.Arrival
            If .IsConducted Then
                frmMain.txtCalExaminer.Text = Trim(.Examiner)
                frmMain.txtCalIndexArrival.Text = Trim(.MeterIndexText)
                ' Marking the snapshot as taken lets ProcessCalPage_Arrival fill the snapshot list
                ' from the stored values instead of leaving the "?" placeholders.
                .IsSnapshotTaken = True
                ProcessCalPage_Arrival(True)
                WizPages(1).IsNextEnabled = True ' 1.4
            End If
        End With

        With Calibration.Data.Calibration
            frmMain.cbCalRefPressure.Text = Trim(.PressureInstrument)
            frmMain.cbCalRefTemp.Text = Trim(.TemperatureInstrument)

            ' Ambient and maximum values are shown with plain ToString, so an ambient value
            ' defaulted to -9999 on the instruments page reappears as -9999.
            frmMain.txtCalAmbTemp.Text = .AmbientTemperature.ToString
            frmMain.txtCalAmbPress.Text = .AmbientPressure.ToString
            frmMain.txtCalMaxPressure.Text = .PressureMax.ToString

            With .Arrival
                If .IsConducted Then
                    frmMain.txtCalArrRefTemp.Text = .Ref_Temp.ToString
                    frmMain.txtCalArrRefPress.Text = .Ref_Pressure.ToString
                    ' The result rows are reset first so that DisplayVolTestData writes into rows
                    ' that have all three columns. suppressUI True keeps the success message from
                    ' appearing during the refill.
                    InitialiseCtrls_VolTest(frmMain.lvCalArrResults, frmMain.lblCalArrError)
                    DisplayVolTestData(frmMain.lvCalArrResults, Calibration.Data.Calibration.Arrival, frmMain.lblCalArrError, True)
                    WizPages(3).IsNextEnabled = True ' 1.4
                End If
            End With

            With .PressureTest
                If .IsConducted Then
                    Dim presErrGauge As Double, presErrAbsolute As Double
                    ' Absolute errors are rebuilt from scratch because AppendPressureTestEntry
                    ' recomputes them from each stored reference and device pair as the rows are
                    ' re-added. Gauge errors keep their stored values.
                    ReDim .ErrorValuesAbsolute(-1)
                    frmMain.lvCalPrePressResults.Items.Clear()
                    ' Each pair adds one list row. RefSensorReadings and DeviceReadings must have
                    ' equal length, or the DeviceReadings access throws.
                    For i = 0 To .RefSensorReadings.Length - 1
                        'Add pressure to listviewbox
                        AppendPressureTestEntry(.RefSensorReadings(i), .DeviceReadings(i), presErrGauge, presErrAbsolute)
                        'Add error to Error array
                        AppendDouble(.ErrorValuesAbsolute, presErrAbsolute)
                    Next

                End If
            End With

            With .TemperatureTest
                If .IsConducted Then
                    ' Only the first stored temperature pair is shown, which is the single pair
                    ' PerformTemperatureCalib stores.
                    frmMain.txtCalTempRef.Text = .RefSensorReadings(0).ToString
                    frmMain.txtCalTempDevice.Text = .DeviceReadings(0).ToString
                End If
            End With

            With .Departure
                If .IsConducted Then
                    frmMain.txtCalDepRefTemp.Text = .Ref_Temp.ToString
                    frmMain.txtCalDepRefPress.Text = .Ref_Pressure.ToString
                    InitialiseCtrls_VolTest(frmMain.lvCalDepResults, frmMain.lblCalDepError)
                    DisplayVolTestData(frmMain.lvCalDepResults, Calibration.Data.Calibration.Departure, frmMain.lblCalDepError, True)
                    WizPages(9).IsNextEnabled = True ' 1.4
                End If
            End With

        End With

        With Calibration.Data.Departure
            ' Departure fields are filled whether or not a departure was conducted, so empty
            ' stored text clears the boxes.
            frmMain.txtCalIndexDepart.Text = Trim(.MeterIndexText)
            frmMain.txtCalDepComments.Text = Trim(.Comments)
        End With

        StepNo = 0

    End Sub

    ''' <summary>
    ''' Updates the calibration page and labels according to the current state
    ''' </summary>
    Public Sub UpdateCalibForm(Optional ByVal ActionCode As Integer = ACTION_CALIB_SYNC_TO_STEP)

        ' Central navigator. It works out the target step from ActionCode, redirects steps the
        ' connected 845 cannot handle, runs the leave handler of the old step and the entry
        ' handler of the new one, selects the tab and applies the WizPages button states. It then
        ' saves the finished calibration once Calibration.Data.IsConducted is set, maintains a
        ' back stack and writes the recovery file. A leave handler returning False restores the
        ' previous StepNo.
        Dim i As Integer, tabIndex As Integer, pageNo As Integer
        Dim ok As Boolean, statusMsg As String = gStatusMsg, calibPath As String
        ' Step n (1-based) picks page TabMap(n-1). Steps 1 to 6 map to pages 1 to 6, step 7 to
        ' page 8, and steps 8, 9 and 10 to pages 9, 10 and 11. Page 7 is absent from the table,
        ' and page 11 falls to Case Else.
        Dim TabMap() As Integer = {1, 2, 3, 4, 5, 6, 8, 9, 10, 11}

        ' Declared Static, so it keeps the steps pushed by earlier forward moves across calls for
        ' the life of the program, including across new sessions.
        Static StepStack(-1) As Integer

        Dim objSteps() As Integer
        '   identify where we need to go
        Dim StepNoOld As Integer = StepNo

        ' With On Error Resume Next, a runtime error raised below, including one thrown from a
        ' called handler, continues with the next statement instead of leaving the routine. Only a
        ' False handler result jumps to ErrHandler.
        On Error Resume Next

        If ActionCode = ACTION_CALIB_BACK Then
            '   if stepstack is empty push back by one
            If StepStack.Length > 0 Then
                ' Back returns to the last step pushed on the stack, so a forward jump over
                ' redirected steps is undone in one move. With an empty stack it just steps back
                ' by one.
                StepNo = StepStack(StepStack.Length - 1)
            Else
                StepNo = StepNo - 1
            End If

        Else

            If ActionCode = ACTION_CALIB_NEXT Then
                ' Next and Skip move the step identically here; the only difference between them
                ' is which button the user pressed on the page.
                StepNo = StepNo + 1
            ElseIf ActionCode = ACTION_CALIB_SKIP Then
                StepNo = StepNo + 1
            ElseIf ActionCode = ACTION_CALIB_SYNC_TO_TAB Then
                ' Tabs are zero-based and steps one-based, so selected tab 3 gives step 4.
                StepNo = frmMain.tabCalibration.SelectedIndex + 1
            Else
            End If

        End If

        '   bypass pages which cannot be handled by the device 

        If (ActionCode = ACTION_CALIB_NEXT) Or (ActionCode = ACTION_CALIB_SKIP) Then
            ' Only Next and Skip are redirected. When the connected 845 reports Is909, any step
            ' from 2 to 8 becomes 9, so Next from step 1 lands on step 9. For other 845s, step 7
            ' becomes 8. Back and sync actions are never redirected.
            If Inline845 IsNot Nothing Then
                If Inline845.Is909 Then

                    If StepNo > 1 And
                       StepNo < 9 Then StepNo = 9

                Else

                    If (StepNo = 7) Then StepNo = 8

                End If

            End If

        End If

        ' StepNo has already moved at this point, even when Calibration is Nothing.
        If Calibration Is Nothing Then
            Return
        End If

        ' Element 0 is the step being left and element 1 the step being entered. The loop passes i
        ' > 0 as each handler's isEntering flag.
        ReDim objSteps(1)
        objSteps(0) = StepNoOld
        objSteps(1) = StepNo

        For i = 0 To objSteps.Length - 1
            ' When the step did not change, as with syncs, the leave handler is skipped and only
            ' the entry handler runs.
            If (i = 0) And (StepNoOld = StepNo) Then Continue For
            tabIndex = objSteps(i) - 1
            ' Step 0 and steps above 10 have no page and are skipped.
            If (tabIndex < 0) Or (tabIndex > UBound(TabMap)) Then Continue For

            pageNo = TabMap(tabIndex)
            Select Case pageNo
                '   Note that the page index is zero based, whereas the tabs are 1-based
                Case 1                                                                          '   ARRIVAL READINGS PAGE
                    ' Handlers for pages 4 to 8 are given True as recommendFreezeTimerOn and the
                    ' others False, and they copy it into FreezeTimerShouldBeOn on entry.
                    ok = ProcessCalPage_Arrival(i > 0, ActionCode, False)
                Case 2
                    ok = ProcessCalPage_RefInstruments(i > 0, ActionCode, False)                '   REFERENCE INSTRUMENTS PAGE(S)
                Case 3                                                                          '   TEST VOLUMETRIC ARRIVAL PAGE
                    ok = ProcessCalPage_TestVolumetricArrival(i > 0, ActionCode, False)
                Case 4
                    ok = ProcessCalPage_TestPressure(i > 0, ActionCode, True)                   '   TEST PRESSURE PAGE
                Case 5
                    ok = ProcessCalPage_CalibratePressure(i > 0, ActionCode, True)              '   CALIBRATE PRESSURE PAGE
                Case 6
                    ok = ProcessCalPage_CalibrateTemperature(i > 0, ActionCode, True)           '   CALIBRATE TEMPERATURE PAGE
                Case 7
                    ok = ProcessCalPage_CalibrateCaseTemperature(i > 0, ActionCode, True)       '   CALIBRATE CASE TEMPERATURE PAGE
                Case 8
                    ok = ProcessCalPage_CalibrateAuxPressure(i > 0, ActionCode, True)           '   CALIBRATE AUXILLIARY PRESSURE PAGE
                Case 9                                                                          '   TEST VOLUMETRIC DEPARTURE PAGE
                    ok = ProcessCalPage_TestVolumetricDeparture(i > 0, ActionCode, False)
                Case 10                                                                         '   DEPARTURE READINGS PAGE
                    ok = ProcessCalPage_Departure(i > 0, ActionCode, False)

                Case Else
                    ok = True   '   ignore this tab
            End Select

            ' A leave handler that rejects input, such as a missing examiner name, sends control
            ' to ErrHandler. StepNo is put back so the user stays on the current tab, and neither
            ' the tab nor the buttons change.
            If Not ok Then
                GoTo ErrHandler
            End If

        Next

        ' Called after the handlers have set FreezeTimerShouldBeOn, so the freeze controls reflect
        ' the page being entered.
        frmMain.UpdateFreezeTimerControls()

        With frmMain

            ' Step 0 leaves the tab selection untouched.
            If StepNo > 0 Then
                CalibFlag = True ' force change to the selected index
                .tabCalibration.SelectedIndex = StepNo - 1
                CalibFlag = False
                CalibTabIndex = StepNo - 1
            End If

            'Enable buttons so they can move forward/backward in form
            .btnCalBack.Visible = WizPages(pageNo).HasBack
            ' pageNo belongs to the last step the loop processed, normally the step being entered.
            ' If neither step had a page, it is still 0 and step 0's states are used. Page numbers
            ' and InitState indexes share the 0 to 11 range.
            .btnCalNext.Visible = WizPages(pageNo).HasNext
            .btnCalSkip.Visible = WizPages(pageNo).HasSkip
            .btnCalBack.Enabled = WizPages(pageNo).IsBackEnabled
            .btnCalNext.Enabled = WizPages(pageNo).IsNextEnabled
            .btnCalSkip.Enabled = WizPages(pageNo).IsSkipEnabled

        End With

        ' Set by the departure page when Next is accepted. From here the session is finished: any
        ' connected inline device is sent a zero value, the tab control is disabled and the start
        ' button becomes "Start New".
        If Calibration.Data.IsConducted Then

            '   2.2
            If Inline845 IsNot Nothing Then
                Inline845.SetCommandValue({CMD845.C_SFREZ}, 0, "")
            End If

            If Inline846 IsNot Nothing Then
                Inline846.SetDeviceValue(&H40C3, 0, "", False)
            End If

            With frmMain
                ' Index -1 clears the tab selection. CalibFlag is not raised for this change.
                .tabCalibration.SelectedIndex = -1
                .tabCalibration.Enabled = False  '   ensure cannot continue with calibration
                .btnCalStartFull.Text = "Start New"
            End With

            ' Repeats SaveCalibration until it returns a path or the user chooses Cancel on the
            ' failure box.
            Do

                '   save the user's calibration to file (1.6.2)
                calibPath = SaveCalibration()

                If calibPath <> "" Then
                    '   saved successfully: remove the recovery file
                    If (PathCalRecovery <> "") AndAlso File.Exists(PathCalRecovery) Then
                        File.Delete(PathCalRecovery)

                        If Err.Number <> 0 Then
                            Err.Clear()
                        Else
                            PathCalRecovery = ""   '   1.4.8
                        End If
                    End If

                    If MsgBox("Calibration has been completed successfully." & vbCrLf & vbCrLf &
                           "Would you like to view the calibration report now?",
                           MsgBoxStyle.Information + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                        ' Before the report opens, the progress scroll is switched off and the
                        ' status message captured on entry from gStatusMsg is shown again.
                        ProgressScrollOff("")             '   safety in case we were switching to bottom of scroll on entry to this page
                        DisplayStatus(statusMsg)
                        DisplayCalibrationReport(calibPath)
                    End If

                Else
                    '   clear the path for the recovery file (1.6.14)
                    PathCalRecovery = ""
                    ' On a failed save, the recovery path has just been cleared, so the recovery
                    ' write at the end of this routine is skipped whether the user retries or
                    ' cancels.
                    If MsgBox("Failed to save calibration data", MsgBoxStyle.Exclamation + MsgBoxStyle.RetryCancel) = MsgBoxResult.Cancel Then Exit Do
                End If

            Loop Until calibPath <> ""

        End If

        '   maintain a stack
        If ActionCode = ACTION_CALIB_BACK Then
            ' Back pops one entry. A forward move that increases the step pushes the old step, and
            ' a sync to an earlier tab pushes nothing. Example: Next from step 1 on a 909 pushes 1
            ' and lands on 9, so Back from 9 returns straight to 1.
            If StepStack.Length > 0 Then _
                    ReDim Preserve StepStack(StepStack.Length - 2)  '   ensure singe page jump
        Else
            If StepNo > StepNoOld Then
                ' The array grows by one and the step just left goes on top.
                ReDim Preserve StepStack(StepStack.Length)
                StepStack(StepStack.Length - 1) = StepNoOld
            End If
        End If

        ' Runs after every navigation that passed the handlers while a recovery path is set. The
        ' SaveToFile result is not acted on.
        If PathCalRecovery <> "" Then
            If Calibration.SaveToFile(PathCalRecovery) > 0 Then
                '   do nothing if successful    121122 implemented recovery system that deletes on success
            End If
        End If

        Exit Sub

' Restores the step as it was before this call. No tab change, button update, save, stack change
' or recovery write happens on this path.
ErrHandler:
        StepNo = StepNoOld

    End Sub

#End Region

#Region " Process pages "


    ''' <summary>
    ''' Decides whether the typed meter index matches the device's uncorrected volume. It is True
    ''' when the values differ by no more than Tolerance, or when the last nDigits digits of their
    ''' whole-number parts agree, so a register showing fewer digits than the device still matches.
    ''' Example: Num1 12345, Num2 1012345.6, nDigits 5: the difference is too large, but both give
    ''' "12345", so the result is True.
    ''' </summary>
    Private Function isMeterIndexAligned(ByVal Num1 As Double, ByVal Num2 As Double, ByVal nDigits As Integer, ByVal Tolerance As Double) As Boolean
        Dim diff = Math.Abs(Num1 - Num2)
        If diff <= Tolerance Then
            Return True
        End If

        ' A mask of nDigits zeros pads short numbers before the rightmost nDigits are compared;
        ' for example, 42 with nDigits 5 becomes "00042". With nDigits 0 both sides become empty,
        ' so any pair matches.
        Dim str0 = StrDup(nDigits, "0")
        Dim str1 = Right(Format(Math.Floor(Num1), str0), nDigits)
        Dim str2 = Right(Format(Math.Floor(Num2), str0), nDigits)

        Return str1 = str2

    End Function

    ''' <summary>
    ''' On entry, fills the arrival snapshot list from Calibration.Data.Arrival when a snapshot
    ''' exists and flags a mismatched index in pink. On leaving with Next, it requires an examiner
    ''' name, a numeric meter index and a taken snapshot before marking the arrival as conducted.
    ''' Back, Skip and syncs leave without any checks.
    ''' </summary>
    Private Function ProcessCalPage_Arrival(ByVal isEntering As Boolean, Optional ByVal action As Integer = ACTION_CALIB_SYNC_TO_STEP,
                                            Optional ByVal recommendFreezeTimerOn As Boolean = False) As Boolean
        '   ARRIVAL READINGS PAGE

        With frmMain

            If isEntering Then
                If Calibration.Data.Arrival.IsSnapshotTaken Then
                    With .lvCalArrivalSnapshot
                        .Items(0).SubItems(1).Text = Calibration.Data.Arrival.MeterIndexText
                        ' Volumes are shown in the device's volume unit, while pressure and
                        ' temperature go through the Format helpers with both device and reference
                        ' units.
                        .Items(1).SubItems(1).Text = FormatVolume(Calibration.Data.Arrival.Uncorrected, Calibration.Data.UnitVolumeDevice, Nothing)                 '1.6.4
                        .Items(2).SubItems(1).Text = FormatVolume(Calibration.Data.Arrival.Corrected, Calibration.Data.UnitVolumeDevice, Nothing)

                        .Items(3).SubItems(1).Text = FormatPressure(Calibration.Data.Arrival.Pressure,
                         Calibration.Data.UnitPressureDevice, Calibration.Data.UnitPressureReference, Nothing)
                        .Items(4).SubItems(1).Text = FormatTemperature(Calibration.Data.Arrival.Temperature,
                         Calibration.Data.UnitTemperatureDevice, Calibration.Data.UnitTemperatureReference, Nothing)

                        .Items(5).SubItems(1).Text = FormatValue(Calibration.Data.Arrival.Fpv, "0.00000")     ' 1.3 not really necessary

                        .Items(6).SubItems(1).Text = Format(Calibration.Data.Arrival.CF, "0.00000")     ' 1.3 not really necessary
                    End With

                    With Calibration.Data.Arrival
                        ' The typed index's character count and a tolerance of 2 are passed to
                        ' isMeterIndexAligned. A mismatch only turns the row pink; navigation is
                        ' not blocked.
                        frmMain.lvCalArrivalSnapshot.Items(0).BackColor =
                            IIf(isMeterIndexAligned(.MeterIndex, .Uncorrected, .MeterIndexText.Length, 2), Color.White, Color.Pink)
                    End With
                End If

                FreezeTimerShouldBeOn = recommendFreezeTimerOn

            Else
                If action = ACTION_CALIB_NEXT Then '   User has selected "Next"

                    If (.txtCalExaminer.Text.Length = 0) Then
                        MsgBox("Please enter examiner's name.", vbExclamation)
                        .txtCalExaminer.Focus() : Return False
                    End If

                    If (.txtCalIndexArrival.Text.Length = 0) Then

                        MsgBox("Meter Index is missing.", vbExclamation)
                        .txtCalIndexArrival.Focus() : Return False
                    End If

                    Calibration.Data.Arrival.Examiner = .txtCalExaminer.Text

                    Try
                        Calibration.Data.Arrival.MeterIndexText = .txtCalIndexArrival.Text
                        Calibration.Data.Arrival.MeterIndex = CDbl(Calibration.Data.Arrival.MeterIndexText)
                    Catch ex As Exception
                        MsgBox("Invalid Index Reading entered!", MsgBoxStyle.Critical)
                        .txtCalIndexArrival.Focus() : Return False
                    End Try

                    ' Returns False without a message when no snapshot was taken, which keeps the
                    ' user on the page.
                    If Not Calibration.Data.Arrival.IsSnapshotTaken Then Return False

                    Calibration.Data.Arrival.IsConducted = True

                End If

            End If

        End With

        Return True
    End Function


    ''' <summary>
    ''' On entry, reloads both instrument lists from the instruments file while keeping whatever
    ''' text each combo box holds. On Next, it fills empty fields with defaults ("N/A" for
    ''' instruments, -9999 for ambient values), asks for a transducer maximum if none is entered,
    ''' parses the three numbers and derives the pressure test points from the arrival pressure.
    ''' </summary>
    Private Function ProcessCalPage_RefInstruments(ByVal isEntering As Boolean, Optional ByVal action As Integer = ACTION_CALIB_SYNC_TO_STEP,
                                                   Optional ByVal recommendFreezeTimerOn As Boolean = False) As Boolean

        '   REFERENCE instruments (generalised)
        With frmMain

            If isEntering Then '   Get instruments

                Dim PressureInstruments() As String = {}, TemperatureInstruments() As String = {}

                GetCalRefInstruments(PressureInstruments, TemperatureInstruments)

                With .cbCalRefPressure  '1.6.2

                    ' The current text is saved into the data before Items.Clear and written back
                    ' afterwards, so a typed or restored instrument name survives the list reload.
                    Calibration.Data.Calibration.PressureInstrument = .Text

                    .Items.Clear()
                    For Each strName As String In PressureInstruments
                        .Items.Add(strName)
                    Next

                    .Text = Calibration.Data.Calibration.PressureInstrument

                End With

                With .cbCalRefTemp  '   1.6.2

                    Calibration.Data.Calibration.TemperatureInstrument = .Text

                    .Items.Clear()
                    For Each strName As String In TemperatureInstruments
                        .Items.Add(strName)
                    Next

                    .Text = Calibration.Data.Calibration.TemperatureInstrument

                End With

            Else    '   Leaving the page

                If action = ACTION_CALIB_NEXT Then  '   User has selected "Next"
                    '   Input pressure: 
                    If .cbCalRefPressure.Text.Length = 0 Then .cbCalRefPressure.Text = "N/A"

                    '   Input temperature: 
                    If .cbCalRefTemp.Text.Length = 0 Then .cbCalRefTemp.Text = "N/A"

                    Calibration.Data.Calibration.PressureInstrument = .cbCalRefPressure.Text
                    Calibration.Data.Calibration.TemperatureInstrument = .cbCalRefTemp.Text

                    '   Ambient Temperature:
                    If .txtCalAmbTemp.Text = "" Then .txtCalAmbTemp.Text = "-9999"

                    '   Ambient Pressure
                    If .txtCalAmbPress.Text = "" Then .txtCalAmbPress.Text = "-9999"

                    '   Max Pressure
                    If .txtCalMaxPressure.Text = "" Then
                        ' InputBox returns "" on Cancel, which leaves the field empty and keeps
                        ' the user on this page.
                        .txtCalMaxPressure.Text =
                           InputBox("Please enter a maximum value for the pressure transducer.", "Transducer characteristics", "1000")

                        If .txtCalMaxPressure.Text = "" Then _
                            .txtCalMaxPressure.Focus() : Return False
                    End If

                    '   1.3     
                    Try
                        Calibration.Data.Calibration.AmbientTemperature = CDbl(.txtCalAmbTemp.Text)
                    Catch ex As Exception
                        MsgBox("Invalid ambient temperature value entered!", MsgBoxStyle.Critical)
                        .txtCalAmbTemp.Focus() : Return False
                    End Try

                    Try
                        Calibration.Data.Calibration.AmbientPressure = CDbl(.txtCalAmbPress.Text)
                    Catch ex As Exception
                        MsgBox("Invalid ambient pressure value entered!", MsgBoxStyle.Critical)
                        .txtCalAmbPress.Focus() : Return False
                    End Try

                    Try
                        Calibration.Data.Calibration.PressureMax = CDbl(.txtCalMaxPressure.Text)
                    Catch ex As Exception
                        MsgBox("Invalid maximum pressure value entered for pressure transducer!", MsgBoxStyle.Critical)
                        .txtCalMaxPressure.Focus() : Return False
                    End Try

                    ' Arrival.Pressure is nullable. Without an arrival pressure reading,
                    ' PressureTestPoints keeps whatever it held before.
                    If Calibration.Data.Arrival.Pressure IsNot Nothing Then _
                        CalculatePressureTestPoints(Calibration.Data.Arrival.Pressure)  '   result stored in Calibration.Data.Calibration.PressureTestPoints

                End If


            End If

            Return True

        End With
    End Function

    ''' <summary>
    ''' Entry only: resets the arrival volumetric display by passing the "-9999" pair, which
    ''' PerformArrivalVolTest treats as view-only.
    ''' </summary>
    Private Function ProcessCalPage_TestVolumetricArrival(ByVal isEntering As Boolean, Optional ByVal action As Integer = ACTION_CALIB_SYNC_TO_STEP,
                                                          Optional ByVal recommendFreezeTimerOn As Boolean = False) As Boolean
        '   ARRIVAL: Test volumetric
        With frmMain

            If isEntering Then
                PerformArrivalVolTest("-9999", "-9999")
                FreezeTimerShouldBeOn = recommendFreezeTimerOn
            Else
                '   nothing
            End If

        End With

        Return True

    End Function


    ''' <summary>
    ''' Entry only: PerformPressureTest with "-9999" either keeps a finished test or clears the
    ''' results ready for a new run.
    ''' </summary>
    Private Function ProcessCalPage_TestPressure(ByVal isEntering As Boolean, Optional ByVal action As Integer = ACTION_CALIB_SYNC_TO_STEP,
                                                 Optional ByVal recommendFreezeTimerOn As Boolean = False) As Boolean

        With frmMain
            If isEntering Then
                PerformPressureTest("-9999", False)
                FreezeTimerShouldBeOn = recommendFreezeTimerOn
            Else
                '   nothing?
            End If

        End With

        Return True
    End Function

    ''' <summary>
    ''' Entry only: PerformPressureCalib with "-9999" prepares the set-point controls, or keeps a
    ''' finished calibration on devices other than the 845. Leaving the page does nothing.
    ''' </summary>
    Private Function ProcessCalPage_CalibratePressure(ByVal isEntering As Boolean, Optional ByVal action As Integer = ACTION_CALIB_SYNC_TO_STEP,
                                                      Optional ByVal recommendFreezeTimerOn As Boolean = False) As Boolean

        '   CALIBRATE PRESSURE PAGE

        With frmMain

            If isEntering Then
                PerformPressureCalib("-9999", True)
                FreezeTimerShouldBeOn = recommendFreezeTimerOn
            Else
                '   nothing?
            End If

        End With

        Return True
    End Function


    ''' <summary>
    ''' Entry only: prepares the temperature calibration controls without running the one-point
    ''' temperature check, since TestTemperatures is False.
    ''' </summary>
    Private Function ProcessCalPage_CalibrateTemperature(ByVal isEntering As Boolean, Optional ByVal action As Integer = ACTION_CALIB_SYNC_TO_STEP,
                                                         Optional ByVal recommendFreezeTimerOn As Boolean = False) As Boolean

        '   CALIBRATE TEMPERATURE PAGE

        With frmMain

            If isEntering Then
                PerformTemperatureCalib("-9999", True, False)
                FreezeTimerShouldBeOn = recommendFreezeTimerOn
            Else
                '   nothing?
            End If

        End With

        Return True

    End Function

    ''' <summary>
    ''' Entry only: prepares the case temperature set-point controls. TabMap never yields page 7, so
    ''' UpdateCalibForm does not reach this handler.
    ''' </summary>
    Private Function ProcessCalPage_CalibrateCaseTemperature(ByVal isEntering As Boolean, Optional ByVal action As Integer = ACTION_CALIB_SYNC_TO_STEP,
                                                             Optional ByVal recommendFreezeTimerOn As Boolean = False) As Boolean
        '   CALIBRATE CASE TEMPERATURE PAGE
        With frmMain

            If isEntering Then
                PerformCaseTemperatureCalib("-9999", True)
                FreezeTimerShouldBeOn = recommendFreezeTimerOn
            Else
                '   nothing?
            End If

        End With

        Return True

    End Function

    ''' <summary>
    ''' Entry only: prepares the auxiliary pressure set-point controls, or shows Repeat when that
    ''' calibration is already conducted.
    ''' </summary>
    Private Function ProcessCalPage_CalibrateAuxPressure(ByVal isEntering As Boolean, Optional ByVal action As Integer = ACTION_CALIB_SYNC_TO_STEP,
                                                         Optional ByVal recommendFreezeTimerOn As Boolean = False) As Boolean
        '   CALIBRATE AUXILLIARY PRESSURE PAGE
        With frmMain

            If isEntering Then
                PerformAuxPressureCalib("-9999", True)
                FreezeTimerShouldBeOn = recommendFreezeTimerOn
            Else
                '   nothing?
            End If

        End With

        Return True

    End Function

    ''' <summary>
    ''' Entry only: resets the departure volumetric display through PerformDepartureVolTest's
    ''' view-only "-9999" pair.
    ''' </summary>
    Private Function ProcessCalPage_TestVolumetricDeparture(ByVal isEntering As Boolean, Optional ByVal action As Integer = ACTION_CALIB_SYNC_TO_STEP,
                                                            Optional ByVal recommendFreezeTimerOn As Boolean = False) As Boolean
        '   DEPARTURE: Test volumetric
        With frmMain

            If isEntering Then
                PerformDepartureVolTest("-9999", "-9999")
                FreezeTimerShouldBeOn = recommendFreezeTimerOn
            Else
                '   nothing?
            End If

        End With
        Return True
    End Function

    ''' <summary>
    ''' On entry, refreshes the device clock label and the departure snapshot list and flags a
    ''' mismatched index. On leaving with Next, it requires a numeric departure index and sets
    ''' Calibration.Data.IsConducted, which makes UpdateCalibForm save the finished calibration in
    ''' the same call. Comments and index text are stored on any leave.
    ''' </summary>
    Private Function ProcessCalPage_Departure(ByVal isEntering As Boolean, Optional ByVal action As Integer = ACTION_CALIB_SYNC_TO_STEP,
                                              Optional ByVal recommendFreezeTimerOn As Boolean = False) As Boolean

        With frmMain
            If isEntering Then

                UpdateDeviceTimeGasMeter(.lbDeviceTimeCal) 'Updates the device clock labels   ' 1.3

                With .lvCalDepartureSnapshot

                    ' Rows 0 and 1 get a second column if missing. Rows 2 to 6 are expected to
                    ' have one already, or their SubItems(1) access throws.
                    If .Items(0).SubItems.Count < 2 Then .Items(0).SubItems.Add("?")
                    If .Items(1).SubItems.Count < 2 Then .Items(1).SubItems.Add("?")

                    .Items(0).SubItems(1).Text = Calibration.Data.Departure.MeterIndexText
                    .Items(1).SubItems(1).Text = FormatVolume(Calibration.Data.Departure.Uncorrected, Calibration.Data.UnitVolumeDevice, Nothing)                 '1.6.4
                    .Items(2).SubItems(1).Text = FormatVolume(Calibration.Data.Departure.Corrected, Calibration.Data.UnitVolumeDevice, Nothing)

                    .Items(3).SubItems(1).Text = FormatPressure(Calibration.Data.Departure.Pressure,
                       Calibration.Data.UnitPressureDevice, Calibration.Data.UnitPressureReference, Nothing)
                    .Items(4).SubItems(1).Text = FormatTemperature(Calibration.Data.Departure.Temperature,
                        Calibration.Data.UnitTemperatureDevice, Calibration.Data.UnitTemperatureReference, Nothing)

                    .Items(5).SubItems(1).Text = FormatValue(Calibration.Data.Departure.Fpv, "0.00000")     ' 1.3 not really necessary

                    .Items(6).SubItems(1).Text = Format(Calibration.Data.Departure.CF, "0.00000")     ' 1.3 not really necessary
                End With

                With Calibration.Data.Departure
                    frmMain.lvCalDepartureSnapshot.Items(0).BackColor =
                        IIf(isMeterIndexAligned(.MeterIndex, .Uncorrected, .MeterIndexText.Length, 2), Color.White, Color.Pink)
                End With

                FreezeTimerShouldBeOn = recommendFreezeTimerOn

            Else

                Select Case action
                    Case ACTION_CALIB_NEXT

                        Dim tmpString As String
                        tmpString = .txtCalIndexDepart.Text
                        If tmpString = "" Then
                            MsgBox("Please enter the current meter index.", vbExclamation)
                            .txtCalIndexDepart.Focus() : Return False
                        End If

                        Try
                            '   load the departure reading snapshot (with comments)
                            Calibration.Data.Departure.MeterIndex = CDbl(tmpString)
                            Calibration.Data.Departure.MeterIndexText = tmpString
                        Catch ex As Exception
                            MsgBox("Meter index reading is invalid.", vbExclamation)
                            .txtCalIndexDepart.Focus() : Return False
                        End Try

                        ' Set before UpdateCalibForm reaches its IsConducted check, so the save
                        ' runs right after this handler returns True.
                        Calibration.Data.IsConducted = True '   1.6

                End Select

                ' Line breaks in the comments become "; " so the stored comment stays on one line.
                Calibration.Data.Departure.Comments = .txtCalDepComments.Text.Replace(vbCrLf, "; ")
                ' Stored again on every leave, including Back, so the typed text is kept even when
                ' it was never validated.
                Calibration.Data.Departure.MeterIndexText = .txtCalIndexDepart.Text

            End If

        End With

        Return True

    End Function

    '   Obsolete functions for current version of calibration 
#Region " Page state subs "

    ''' <summary>
    ''' Handles the page with reference instruments
    ''' </summary>
    ''' <param name="state"></param>
    ''' <returns></returns>
    Private Function ProcPage1(ByVal state As Integer) As Boolean
        '   REFERENCE instruments
        Dim PressureInstruments() As String = {}, TemperatureInstruments() As String = {}

        ' Same list reload as ProcessCalPage_RefInstruments on entry, keeping the current combo
        ' text across the refill. The state argument is not read.
        With frmMain
            GetCalRefInstruments(PressureInstruments, TemperatureInstruments)

            With .cbCalRefPressure  '1.6.2

                Calibration.Data.Calibration.PressureInstrument = .Text

                .Items.Clear()
                For Each strName As String In PressureInstruments
                    .Items.Add(strName)
                Next

                .Text = Calibration.Data.Calibration.PressureInstrument

            End With

            With .cbCalRefTemp  '   1.6.2

                Calibration.Data.Calibration.TemperatureInstrument = .Text

                .Items.Clear()
                For Each strName As String In TemperatureInstruments
                    .Items.Add(strName)
                Next

                .Text = Calibration.Data.Calibration.TemperatureInstrument

            End With

        End With

        Return True

    End Function

    ''' <summary>
    ''' Returns False when a volumetric test is waiting for a pulse; CalculateVolTest with
    ''' RequestCancel True reports that and also flags the wait to stop. Otherwise it applies the
    ''' same defaults and parsing as the reference instrument page, then resets the arrival
    ''' volumetric test.
    ''' </summary>
    Private Function ProcPage2(ByVal state As Integer) As Boolean
        '   TEST VOLUMETRIC
        If CalculateVolTest(True, True) Then Exit Function '   cancel is ok since pulse test

        With frmMain

            '   Input pressure: 
            If .cbCalRefPressure.Text.Length = 0 Then .cbCalRefPressure.Text = "N/A"

            '   Input temperature: 
            If .cbCalRefTemp.Text.Length = 0 Then .cbCalRefTemp.Text = "N/A"

            Calibration.Data.Calibration.PressureInstrument = .cbCalRefPressure.Text
            Calibration.Data.Calibration.TemperatureInstrument = .cbCalRefTemp.Text

            '   Ambient Temperature:
            If .txtCalAmbTemp.Text = "" Then .txtCalAmbTemp.Text = "-9999"

            '   Ambient Pressure
            If .txtCalAmbPress.Text = "" Then .txtCalAmbPress.Text = "-9999"

            '   Max Pressure
            If .txtCalMaxPressure.Text = "" Then
                .txtCalMaxPressure.Text =
                   InputBox("Please enter the maximum value of the pressure transducer.", "Transducer characteristics", "1000")

                If .txtCalMaxPressure.Text = "" Then _
                    .txtCalMaxPressure.Focus() : Return False
            End If

            '   1.3  
            Try
                Calibration.Data.Calibration.AmbientTemperature = CDbl(.txtCalAmbTemp.Text)
            Catch ex As Exception
                MsgBox("Invalid ambient temperature value entered!", MsgBoxStyle.Critical)
                .txtCalAmbTemp.Focus() : Return False
            End Try

            Try
                Calibration.Data.Calibration.AmbientPressure = CDbl(.txtCalAmbPress.Text)
            Catch ex As Exception
                MsgBox("Invalid ambient pressure value entered!", MsgBoxStyle.Critical)
                .txtCalAmbPress.Focus() : Return False
            End Try

            Try
                Calibration.Data.Calibration.PressureMax = CDbl(.txtCalMaxPressure.Text)
            Catch ex As Exception
                MsgBox("Invalid maximum pressure value entered for the pressure transducer!", MsgBoxStyle.Critical)
                .txtCalMaxPressure.Focus() : Return False
            End Try

            If Calibration.Data.Arrival.Pressure IsNot Nothing Then _
                CalculatePressureTestPoints(Calibration.Data.Arrival.Pressure)  '   result stored in Calibration.Data.Calibration.PressureTestPoints

        End With


        PerformArrivalVolTest("-9999", "-9999")

        Return True

    End Function

    ''' <summary>
    ''' Starts an arrival volumetric test. With the "-9999" pair it only prepares the display, and
    ''' keeps an already finished test. Otherwise it parses the reference temperature and pressure,
    ''' records the device's current volume counters as the starting point and enables the calculate
    ''' button; CalculateVolTest then waits for the counter to move.
    ''' </summary>
    Sub PerformArrivalVolTest(ByVal refTemperature As String, ByVal refPressure As String)
        Dim objLiveReadings As CVDS3000.VDSLiveReadings
        Dim uncorrectedStr As String = ""

        Dim presRef As Double, tempRef As Double

        ' A finished test enables Next and, with the "-9999" pair, stops here so its results stay
        ' on screen. Otherwise Next is disabled until the test completes.
        If Calibration.Data.Calibration.Arrival.IsConducted Then
            frmMain.btnCalArrUpdate.Enabled = True
            WizPages(StepNo).IsNextEnabled = True ' 1.4

            If (refTemperature = "-9999") And (refPressure = "-9999") Then _
                            Exit Sub '   user must have already performed test, and just wants to re-update the volume

        Else
            frmMain.btnCalArrUpdate.Enabled = True
            WizPages(StepNo).IsNextEnabled = False '       1.5.3 1.4

        End If

        InitialiseCtrls_VolTest(frmMain.lvCalArrResults, frmMain.lblCalArrError)

        ' The "-9999" pair means there is nothing to start, so the cleared display stays.
        If (refTemperature = "-9999") And (refPressure = "-9999") Then Exit Sub '   1.3
        Try
            tempRef = CDbl(refTemperature)
            Calibration.Data.Calibration.Arrival.Ref_Temp = CDbl(refTemperature)
        Catch ex As Exception
            MsgBox("Invalid reference temperatuer value entered!") '   1.6
            Exit Sub
        End Try

        Try
            presRef = CDbl(refPressure)
            Calibration.Data.Calibration.Arrival.Ref_Pressure = CDbl(refPressure)
        Catch ex As Exception
            MsgBox("Invalid reference pressure value entered!") '   1.6
            Exit Sub
        End Try

        If Not IsRunningOk() Then Exit Sub

        If Not GasMeter.GetLiveReadings(objLiveReadings, uncorrectedStr) Then
            MsgBox(STR_ERROR_LIVE_READINGS & uncorrectedStr, MsgBoxStyle.Critical)
            Exit Sub
        End If

        With Calibration.Data.Calibration.Arrival
            ' Whole units plus remainder give the full counter reading. CalculateVolTest subtracts
            ' this baseline when the next pulse arrives.
            .InitUncorrected = objLiveReadings.Uncorrected + objLiveReadings.UncorrectedRemainder
            .InitCorrected = objLiveReadings.Corrected + objLiveReadings.CorrectedRemainder
            .Corrected = 0
            .Uncorrected = 0
            .TrueVolume = 0

            ' Cleared so the page does not treat the test as finished until CalculateVolTest sees
            ' a pulse.
            .IsConducted = False

            .FPVFactor = objLiveReadings.FPV
            .CF = objLiveReadings.CF '   1.3

            .ErrorValue = 0

            .Pressure = objLiveReadings.Pressure
            .Temperature = objLiveReadings.Temperature
        End With

        With frmMain
            ' Shown immediately with zero volumes, so the rows show the captured pressure,
            ' temperature and factors while the error label keeps "?".
            DisplayVolTestData(.lvCalArrResults, Calibration.Data.Calibration.Arrival, .lblCalArrError, False)
            .btnCalArrCalc.Enabled = True
        End With

    End Sub


    ''' <summary>
    ''' Ensures each of the six result rows has three columns and resets them. Rows 0 and 1 get a
    ''' blank reference column and "?" in the device column, rows 2 to 5 get "?" in both, and the
    ''' error label shows "?". The six rows must already exist, or the Items access throws.
    ''' </summary>
    Public Sub InitialiseCtrls_VolTest(ByVal lvResults As ListView, ByVal lbError As Label)

        With lvResults

            '   ensure we're only dealing with the expected number of sub-items
            If .Items(0).SubItems.Count = 1 Then .Items(0).SubItems.Add("") : .Items(0).SubItems.Add("")
            If .Items(1).SubItems.Count = 1 Then .Items(1).SubItems.Add("") : .Items(1).SubItems.Add("")
            If .Items(2).SubItems.Count = 1 Then .Items(2).SubItems.Add("") : .Items(2).SubItems.Add("")
            If .Items(3).SubItems.Count = 1 Then .Items(3).SubItems.Add("") : .Items(3).SubItems.Add("")
            If .Items(4).SubItems.Count = 1 Then .Items(4).SubItems.Add("") : .Items(4).SubItems.Add("")
            If .Items(5).SubItems.Count = 1 Then .Items(5).SubItems.Add("") : .Items(5).SubItems.Add("")

            With .Items(0)
                .SubItems(1).Text = ""
                .SubItems(2).Text = "?"

            End With

            With .Items(1)
                .SubItems(1).Text = ""
                .SubItems(2).Text = "?"

            End With

            With .Items(2)
                .SubItems(1).Text = "?"
                .SubItems(2).Text = "?"

            End With

            With .Items(3)
                .SubItems(1).Text = "?"
                .SubItems(2).Text = "?"

            End With

            With .Items(4)
                .SubItems(1).Text = "?"
                .SubItems(2).Text = "?"

            End With

            With .Items(5)
                .SubItems(1).Text = "?"
                .SubItems(2).Text = "?"

            End With

        End With

        lbError.Text = "?"

    End Sub

    ''' <summary>
    ''' Computes the true and device-corrected volumes for a volumetric test, shows reference
    ''' against device values row by row, and stores the percentage error in ErrorValue. The error
    ''' label and the success message are updated only once some uncorrected volume has been
    ''' measured.
    ''' </summary>
    Private Sub DisplayVolTestData(ByRef listViewBox As ListView, ByRef volTestData As CCalibration.CalibArrivalDepartVolTest, ByRef statusBox As Label, Optional ByVal suppressUI As Boolean = False)
        Dim true_cf As Nullable(Of Double) = Nothing        ' True correction factor (based on ratio of target/base temperature and pressure)

        Dim MeasuredCorrectedVolume, TrueCorrectedVolume As Double
        Dim dblError As Double
        Dim factor As Double = 1

        ' Without an FPV factor both volumes are set to zero, which the error step below treats as
        ' no error. Otherwise the true volume is CalcCorrectionFactor(...) × Uncorrected and the
        ' device-corrected volume is CF × Uncorrected.
        If volTestData.FPVFactor IsNot Nothing Then
            true_cf = CalcCorrectionFactor(volTestData.FPVFactor, volTestData.Ref_Pressure, volTestData.Ref_Temp)
            volTestData.TrueVolume = true_cf * volTestData.Uncorrected
            volTestData.Corrected = volTestData.CF * volTestData.Uncorrected
        Else
            volTestData.TrueVolume = 0
            volTestData.Corrected = 0
        End If

        With listViewBox

            With .Items(0)
                ' Row 0 shows the same uncorrected volume in both columns, since reference and
                ' device share that measurement.
                .SubItems(1).Text = FormatVolume(volTestData.Uncorrected, Calibration.Data.UnitVolumeDevice, "0.0000")
                .SubItems(2).Text = FormatVolume(volTestData.Uncorrected, Calibration.Data.UnitVolumeDevice, "0.0000")
            End With

            With .Items(1)
                .SubItems(1).Text = FormatVolume(volTestData.TrueVolume, Calibration.Data.UnitVolumeDevice, "0.0000")
                .SubItems(2).Text = FormatVolume(volTestData.Corrected, Calibration.Data.UnitVolumeDevice, "0.0000")
            End With

            With .Items(2)
                .SubItems(1).Text = FormatPressure(volTestData.Ref_Pressure, Calibration.Data.UnitPressureReference, "", Nothing)
                .SubItems(2).Text = FormatPressure(volTestData.Pressure, Calibration.Data.UnitPressureDevice, Calibration.Data.UnitPressureReference, Nothing)
            End With

            With .Items(3)
                .SubItems(1).Text = FormatTemperature(volTestData.Ref_Temp, Calibration.Data.UnitTemperatureReference, "", Nothing)
                .SubItems(2).Text = FormatTemperature(volTestData.Temperature, Calibration.Data.UnitTemperatureDevice, Calibration.Data.UnitTemperatureReference, Nothing)
            End With

            With .Items(4)
                .SubItems(1).Text = Format(volTestData.FPVFactor, "0.00000")
                .SubItems(2).Text = Format(volTestData.FPVFactor, "0.00000")
            End With

            With .Items(5)
                .SubItems(1).Text = Format(true_cf, "0.00000")
                .SubItems(2).Text = Format(volTestData.CF, "0.00000")
            End With


        End With

        'Calculate percentage error
        MeasuredCorrectedVolume = volTestData.Corrected * factor
        ' factor is fixed at 1, so the measured corrected volume is the device-corrected volume
        ' unchanged.
        TrueCorrectedVolume = volTestData.TrueVolume

        dblError = 0
        ' Only both volumes at zero counts as no error. Otherwise error = (measured − true) / true
        ' × 100; for example, measured 10.2 and true 10.0 give +2 %, labelled "Fast", and measured
        ' 9.8 gives −2 %, labelled "Slow".
        If (TrueCorrectedVolume = 0) AndAlso (MeasuredCorrectedVolume = TrueCorrectedVolume) Then
            ' Do nothing, no error
        Else
            dblError = (MeasuredCorrectedVolume - TrueCorrectedVolume) / TrueCorrectedVolume * SCALE_KPA_PER_BAR
        End If

        volTestData.ErrorValue = dblError '   1.3.3

        ' Zero uncorrected volume means no pulse has been counted yet, so the label keeps its "?"
        ' and no message appears.
        If volTestData.Uncorrected = 0 Then Exit Sub ' 1.6.7

        statusBox.Text = Format("Error: " & Format(Math.Abs(dblError), "0.000") & " %", "")
        If dblError <> 0 Then
            If dblError > 0 Then
                statusBox.Text = statusBox.Text & " (Fast)"
            Else
                statusBox.Text = statusBox.Text & " (Slow)"
            End If
        End If
        ' PrePopulateCalibrationCtrls passes True when redisplaying stored results; the live test
        ' routines pass False.
        If suppressUI = False Then '   Display MsgBox only when calculation button is pressed by user
            AppMsgBox("Succesfully performed volumetric test.", MsgBoxStyle.Information, "")
        End If


    End Sub

    ''' <summary>
    ''' Same set-up call as the test pressure page's entry handler. The state argument is not read.
    ''' </summary>
    Private Function ProcPage3(ByVal state As Integer) As Boolean
        '   TEST PRESSURE

        PerformPressureTest("-9999", False)

        Return True

    End Function

    ''' <summary>
    ''' Clears the finished flag and redraws the current step. A sync with an unchanged step only
    ''' re-enters the page, so on the test pressure page PerformPressureTest("-9999") then clears
    ''' the old results and a new run can start.
    ''' </summary>
    Public Sub RepeatPressureTest()
        Calibration.Data.Calibration.PressureTest.IsConducted = False   '   allow to repeat all tests
        frmMain.btnChooseTestPoints.Enabled = True '   allow to choose test points when repeating pressure test
        UpdateCalibForm() '   update buttons attached to this page
    End Sub

    ''' <summary>
    ''' Spreads four test points at 0, 50, 70 and 90 % of PressureMax. When the working pressure
    ''' lies above 1.75 band widths but below the midpoint of the second and third points, every
    ''' nonzero point is shifted down so the 70 % point equals the working pressure. Example:
    ''' PressureMax 1000 gives 0, 500, 700, 900, with a band of 200 and a midpoint of 600; a working
    ''' pressure of 550 (above 350, below 600) shifts the points by 150 to 0, 350, 550, 750.
    ''' </summary>
    Private Sub CalculatePressureTestPoints(ByVal WorkingPressure As Double)

        '   1.1

        '   Pressure test points linked to full-scale deflections
        Dim band1 As Double '   assume that the bands will be mostly linear

        Dim i As Integer

        With Calibration.Data.Calibration
            .PressureTestPoints = New Double() {0, 50, 70, 90}

            '   adjust pressure test points
            For i = 0 To .PressureTestPoints.Length - 1
                .PressureTestPoints(i) = .PressureTestPoints(i) / SCALE_KPA_PER_BAR * .PressureMax
            Next

            '   adjust first band (in case of nonlinearity)
            band1 = .PressureTestPoints(2) - .PressureTestPoints(1)

            Dim point1 As Double, point3 As Double

            point1 = (.PressureTestPoints(1) + .PressureTestPoints(2)) / 2
            point3 = (.PressureTestPoints(2) + .PressureTestPoints(3)) / 2

            If (WorkingPressure > 1.75 * band1) Then
                If WorkingPressure < point1 Then
                    Dim newValue As Double
                    newValue = .PressureTestPoints(2) - WorkingPressure
                    For i = 1 To .PressureTestPoints.Length - 1
                        ' Shifted points are rounded to whole units, and the zero point at index 0
                        ' is never shifted.
                        .PressureTestPoints(i) = Math.Round(.PressureTestPoints(i) - newValue)
                    Next

                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Runs the pressure transducer test one reading at a time. "-9999" prepares a new test or
    ''' keeps a finished one. A numeric reference is paired with a live device reading, appended as
    ''' a row and stored; after the row for the last test point, the largest gauge error is compared
    ''' with MAX_ERR_PRESSURE and the test is marked conducted. RepeatLast removes the most recent
    ''' reading instead.
    ''' </summary>
    Public Sub PerformPressureTest(ByVal refPressure As String, Optional ByVal RepeatLast As Boolean = False)

        Dim refPresDbl As Double, errGauge As Double, errAbs As Double, percentErrMax As Double
        Dim tmpDbl As Double, i As Integer, idx As Integer
        Dim itemCount As Integer, points As Integer

        Dim objLiveReadings As CVDS3000.VDSLiveReadings
        Dim responseText As String = "", MaxPressureTransducer As Double

        If RepeatLast Then
            '   1.4.4 repeat last test - remove last result, and reload the prefefined test data
            With frmMain.lvCalPrePressResults
                ' Removing the last row and shrinking all four arrays to itemCount-1 entries keeps
                ' the list and the arrays in step. For example, with 3 rows, 2 remain and the next
                ' suggested target is PressureTestPoints(2).
                itemCount = .Items.Count
                If itemCount > 0 Then

                    .Items.RemoveAt(itemCount - 1)

                    With Calibration.Data.Calibration.PressureTest
                        ReDim Preserve .DeviceReadings(itemCount - 2)
                        ReDim Preserve .RefSensorReadings(itemCount - 2)
                        ReDim Preserve .ErrorValuesGauge(itemCount - 2)
                        ReDim Preserve .ErrorValuesAbsolute(itemCount - 2)
                    End With

                    '   reload the next suggested pressure with the next test point
                    points = frmMain.lvCalPrePressResults.Items.Count
                    'Pressure Test Points in [0 50 70 90]

                    If (points >= 0) And (points < Calibration.Data.Calibration.PressureTestPoints.Length) Then
                        tmpDbl = Calibration.Data.Calibration.PressureTestPoints(points)
                        ' A target above the transducer maximum is replaced by 95 % of it; for
                        ' example, PressureMax 800 and a point of 900 give a suggested target of
                        ' 760.
                        If tmpDbl > Calibration.Data.Calibration.PressureMax Then
                            tmpDbl = Calibration.Data.Calibration.PressureMax * 0.95
                        End If

                        frmMain.lblCalPrePressMsg.Text = FormatPressure(tmpDbl, Calibration.Data.UnitPressureReference, "", Nothing)
                    End If

                End If

                ' Undoing a reading always reopens the test, even after the last point had
                ' completed it.
                Calibration.Data.Calibration.PressureTest.IsConducted = False

            End With    ' frmMain.lvCalPrePressResults
            frmMain.btnCalPrePressRepeatLast.Enabled = (frmMain.lvCalPrePressResults.Items.Count > 0)

            Exit Sub    '   do not require any additional user input

        End If

        frmMain.btnCalPrePressOk.Enabled = False

        ' A completed test only re-enables Next for the current step, and the stored results stay
        ' listed.
        If Calibration.Data.Calibration.PressureTest.IsConducted Then
            WizPages(StepNo).IsNextEnabled = True ' 1.4
            Exit Sub

        Else

            ' The "-9999" call resets the list, the column headings and all four result arrays, so
            ' a run starts from an empty list.
            If (refPressure = "-9999") Then
                ' not ok - initialising the controls for viewing only
                frmMain.txtCalPrePressValue.Text = ""

                frmMain.lblCalPrePressMsg.Text = FormatPressure(0, Calibration.Data.UnitPressureReference, "", Nothing)

                frmMain.btnCalPrePressOk.Enabled = True '   no repeats possible, since not yet run
                WizPages(StepNo).IsNextEnabled = False  ' 1.4
                frmMain.lvCalPrePressResults.Items.Clear()

                frmMain.lvCalPrePressResults.Columns(1).Text = "Ref. Pressure"
                frmMain.lvCalPrePressResults.Columns(2).Text = "Device Reading"
                frmMain.btnCalPrePressRepeatLast.Enabled = False   '   cannot repeat the test

                With Calibration.Data.Calibration.PressureTest
                    ReDim .DeviceReadings(-1)
                    ReDim .RefSensorReadings(-1)
                    ReDim .ErrorValuesGauge(-1)
                    ReDim .ErrorValuesAbsolute(-1)
                    .MaxError = 0
                End With

                Exit Sub

            ElseIf refPressure = "" Then
                MsgBox("Please enter the actual pressure value.", vbExclamation)
                frmMain.btnCalPrePressOk.Enabled = True
                Exit Sub

            Else
                Try
                    refPresDbl = CDbl(refPressure)
                Catch ex As Exception
                    MsgBox("Invalid pressure value entered.", vbCritical)
                    frmMain.btnCalPrePressOk.Enabled = True ' not ok
                    Exit Sub
                End Try
            End If

        End If

        ' Test points can no longer be chosen once the first reading of a run is being taken.
        frmMain.btnChooseTestPoints.Enabled = False

        '   get reading
        frmMain.txtCalPrePressValue.Text = ""

        frmMain.txtCalPrePressValue.Focus()  '   ensure cursor is here and we can press enter for next reading
        MaxPressureTransducer = Calibration.Data.Calibration.PressureMax

        If Not IsRunningOk() Then Exit Sub
        If Not GasMeter.GetLiveReadings(objLiveReadings, responseText) Then
            MsgBox(STR_ERROR_LIVE_READINGS & responseText, MsgBoxStyle.Critical)
            Exit Sub
        End If

        '   1.1
        '   update the next target pressure
        points = frmMain.lvCalPrePressResults.Items.Count + 1

        ' This reading becomes row count+1, so the suggestion moves to the test point after it.
        ' For example, with 1 row already listed this reading is the second and
        ' PressureTestPoints(2) is suggested next. No suggestion is made past the last point.
        If (points >= 0) And (points < Calibration.Data.Calibration.PressureTestPoints.Length) Then
            tmpDbl = Calibration.Data.Calibration.PressureTestPoints(points)
            If tmpDbl > Calibration.Data.Calibration.PressureMax Then
                tmpDbl = Calibration.Data.Calibration.PressureMax * 0.95
            End If

            frmMain.lblCalPrePressMsg.Text = FormatPressure(tmpDbl, Calibration.Data.UnitPressureReference, "", Nothing)
        End If

        ' The returned row count minus one is the zero-based index of this reading, which matches
        ' the index of the entry appended to each array below.
        idx = AppendPressureTestEntry(refPresDbl, objLiveReadings.Pressure, errGauge, errAbs) - 1

        '   1.1 store pressure test results
        With Calibration.Data.Calibration.PressureTest
            AppendDouble(.DeviceReadings, objLiveReadings.Pressure)
            AppendDouble(.RefSensorReadings, refPresDbl)
            AppendDouble(.ErrorValuesGauge, errGauge)
            AppendDouble(.ErrorValuesAbsolute, errAbs)
        End With

        '   if we reach the required number of points test the pressure transducer for accuracy
        If idx < Calibration.Data.Calibration.PressureTestPoints.Length - 1 Then
            frmMain.btnCalPrePressOk.Enabled = True  ' ok
            If (frmMain.lvCalPrePressResults.Items.Count > 0) Then
                frmMain.btnCalPrePressRepeatLast.Enabled = True
            Else
                frmMain.btnCalPrePressRepeatLast.Enabled = False
            End If
            Exit Sub
        End If

        '   get maximum error percentage
        With Calibration.Data.Calibration.PressureTest
            ' A zero first reference can leave the -9999 placeholder in ErrorValuesGauge(0), so
            ' the search then starts from the second reading.
            If .RefSensorReadings(0) <> 0 Then  '   ambient pressure present?
                percentErrMax = Math.Abs(.ErrorValuesGauge(0))
                i = 0
            Else
                percentErrMax = Math.Abs(.ErrorValuesGauge(1))
                i = 1
            End If

            ' The loop starts at the entry after the seed and covers every reading up to idx,
            ' comparing magnitudes only.
            For i = i + 1 To idx
                '   ignore sign
                errGauge = Math.Abs(.ErrorValuesGauge(i))

                If errGauge > percentErrMax Then
                    percentErrMax = errGauge
                End If
            Next

        End With

        '   maximum error percentage > MAX_ERR_PRESSURE
        If percentErrMax > MAX_ERR_PRESSURE Then
            MsgBox("Pressure transducer test has indicated errors with magnitude greater than " &
               Format(MAX_ERR_PRESSURE, "0.00") & "%." & vbCrLf & vbCrLf &
               "It is recommended that you calibrate this pressure transducer in the next step.", vbExclamation)
        End If

        Calibration.Data.Calibration.PressureTest.IsConducted = True
        frmMain.btnCalPrePressOk.Enabled = False
        ' Next is enabled directly on the form; WizPages is not changed here.
        frmMain.btnCalNext.Enabled = True
        frmMain.lblCalPrePressMsg.Text = "(click Next)"

    End Sub

    ''' <summary>
    ''' Appends an entry to pressure test listview
    ''' </summary>
    ''' <param name="pressRef"></param>
    ''' <param name="pressDevice"></param>
    ''' <param name="ErrGauge"></param>
    ''' <param name="ErrAbs"></param>
    ''' <remarks></remarks>
    Private Function AppendPressureTestEntry(ByVal pressRef As Double, ByVal pressDevice As Double,
                                             Optional ByRef ErrGauge As Double = 0, Optional ByRef ErrAbs As Double = 0) As Integer

        ' Computes gauge and absolute percentage errors for one reference/device pair, adds a
        ' numbered row to the pressure results list and returns the new row count, which is the
        ' 1-based position of the row. Both errors start at -9999 and keep that value when the
        ' denominator they need is zero.
        ErrGauge = CDbl("-9999") '   1.3.2
        ErrAbs = ErrGauge

        Dim isDevicePressureAbs As Boolean
        Dim presScaleOffset As Double
        Dim pressDeviceRefUnits As Double

        presScaleOffset = DEFAULT_BASE_PRESSURE
        ' Gauge and absolute conversions use the sensor offset when it is positive and
        ' DEFAULT_BASE_PRESSURE otherwise.
        If Calibration.Data.Sensors.AtmPressureOffset > 0 Then presScaleOffset = Calibration.Data.Sensors.AtmPressureOffset
        ' True when the reference unit ends in "G". It is passed by reference into
        ' ConvertPressureUnits, which rewrites it from the target unit whenever the two units
        ' differ.
        isDevicePressureAbs = UCase(Trim(Calibration.Data.UnitPressureReference)).EndsWith("G")
        ' The device reading is converted into reference units so that both sides of the error are
        ' in the same unit.
        ConvertPressureUnits(pressDevice, Calibration.Data.UnitPressureDevice, Calibration.Data.UnitPressureReference, pressDeviceRefUnits, isDevicePressureAbs, presScaleOffset)

        ' 1.3.2 Errors based on IsGauge code reviewed below
        If isDevicePressureAbs Then
            '   device pressure is reported in absolute pressure
            If pressRef <> 0 Then
                ' Example: reference 500 and converted device reading 501 give a gauge error of
                ' 1/500 × 100 = 0.2 % and an absolute error of 1/(500 + 101.3) × 100 ≈ 0.166 %.
                ErrGauge = (pressDeviceRefUnits - pressRef) / pressRef * SCALE_KPA_PER_BAR
                ErrAbs = (pressDeviceRefUnits - pressRef) / (pressRef + presScaleOffset) * SCALE_KPA_PER_BAR
            End If

        Else
            '   device pressure is reported in gauge units
            If pressRef <> 0 Then
                ErrAbs = (pressDeviceRefUnits - pressRef) / pressRef * SCALE_KPA_PER_BAR
            End If

            ' In this branch the gauge error divides by the reference minus the offset. For
            ' example, reference 601.3, reading 602.3 and offset 101.3 give 1/500 × 100 = 0.2 %.
            If (pressRef - presScaleOffset) <> 0 Then
                ErrGauge = (pressDeviceRefUnits - pressRef) / (pressRef - presScaleOffset) * SCALE_KPA_PER_BAR
            End If

        End If

        With frmMain.lvCalPrePressResults
            With .Items.Add((.Items.Count + 1).ToString)
                .SubItems.Add(FormatPressure(pressRef, Calibration.Data.UnitPressureReference, "", Nothing))
                .SubItems.Add(FormatPressure(pressDevice, Calibration.Data.UnitPressureDevice, Calibration.Data.UnitPressureReference, Nothing))

                ' The error column shows the gauge error, and is blank for a zero reference, where
                ' no gauge error is shown.
                If pressRef <> 0 Then
                    .SubItems.Add(Format(ErrGauge, "0.00") & " %")
                    '   Display errors if out of tolerance range
                    If Math.Abs(ErrGauge) > MAX_ERR_PRESSURE Then .BackColor = Color.Coral
                Else
                    .SubItems.Add("")
                End If

            End With

            AppendPressureTestEntry = .Items.Count
        End With

    End Function

    ''' <summary>
    ''' Same set-up call as the calibrate pressure page's entry handler. The state argument is not
    ''' read.
    ''' </summary>
    Private Function ProcPage4(ByVal state As Integer) As Boolean
        '   PRESSURE CALIBRATION PAGE(s)
        PerformPressureCalib("-9999", True) '1.2

        Return True

    End Function

    ''' <summary>
    ''' Drives a two-point pressure calibration through GasMeter, or on an 845 a zero and span pair
    ''' where each point takes effect on its own. "-9999" prepares the controls, and off the 845
    ''' keeps a finished calibration. A number is converted from reference to device units and sent
    ''' as the first or second set-point, and the first point also starts the device's calibration
    ''' mode. Returns True after a successful first point off the 845, and on empty or invalid
    ''' second-point input off the 845; otherwise False.
    ''' </summary>
    Public Function PerformPressureCalib(ByVal reading As String, ByVal IsPointOne As Boolean) As Boolean

        Dim value As Double
        Dim cancelOk As Boolean = False

        Dim statusMsg As String = ""

        Dim tmpStr1 As String = ""
        Dim bCalibrateFor845 As Boolean = False

        If (Inline846 IsNot Nothing) Then
            tmpStr1 = "Ensure that device displays 'Gas Pressure' before specifying set points."
        ElseIf Inline845 IsNot Nothing Then
            tmpStr1 = "Ensure that 'Gas Pressure' is displayed on device. Hold down button for 5 seconds to ""freeze"" screen."
            ' The 845 is given the transducer maximum entered on the instruments page before any
            ' set-point is sent.
            Inline845.MaxPressureTransducer = Calibration.Data.Calibration.PressureMax  '   1.3.3
            frmMain.lblPressUnit5.Text = Calibration.Data.UnitPressureDevice
            frmMain.lblPressUnit6.Text = Calibration.Data.UnitPressureDevice
            frmMain.lbPressCalibP1.Text = "Zero point"
            frmMain.lbPressCalibP2.Text = "Span-pressure"
            bCalibrateFor845 = True
        End If

        '   disable ability to perform pulse tests if finished with transducer adjustments
        '   note: the order of the if statements is significant

        With frmMain
            ' The repeat button is hidden on the 845, where the set-point controls stay usable
            ' instead.
            .btnCalPressRepeat.Visible = Not bCalibrateFor845
            With .lbMsgCalibPressure
                .Visible = (tmpStr1 <> "")
                .Text = tmpStr1
            End With
        End With

        ' Off the 845, a finished calibration locks both set-point buttons and offers Repeat. The
        ' 845 never takes this shortcut.
        If Calibration.Data.Calibration.PressureCalib.IsConducted And
            Not bCalibrateFor845 Then
            frmMain.btnCalPressP1.Enabled = bCalibrateFor845
            frmMain.btnCalPressP2.Enabled = bCalibrateFor845
            frmMain.btnCalPressRepeat.Enabled = True
            WizPages(StepNo).IsNextEnabled = True ' 1.4
            Exit Function

        ElseIf reading = "-9999" Then
            '   not ok - initialising the controls for viewing only
            With frmMain
                .lblCalPress.Visible = False
                .txtCalPressP1.Text = ""
                .txtCalPressP1.Enabled = True
                .txtCalPressP1.Focus()
                .btnCalPressP1.Enabled = True

                .txtCalPressP2.Text = ""
                .txtCalPressP2.Enabled = bCalibrateFor845 '   INIT with 2nd point shown only if 845
                .btnCalPressP2.Enabled = bCalibrateFor845

                .btnCalPressRepeat.Enabled = False ' 1.4.1 can repeat test only if already performed
            End With

            WizPages(StepNo).IsNextEnabled = False       ' 1.4
            frmMain.btnCalNext.Enabled = False

            ' Points is sized to two slots, holding the reference values of the first and second
            ' set-points.
            ReDim Calibration.Data.Calibration.PressureCalib.Points(1)
            Exit Function

        ElseIf reading = "" Then    '1.3 enter 0 if necessary
            MsgBox("Please enter the actual pressure value.", vbExclamation)
            'Can't continue unless point 1 defined
            Return (Not IsPointOne) And (Not bCalibrateFor845)

        Else
            '   validation of STRING input already performed
            Try
                value = CDbl(reading)
            Catch ex As Exception
                MsgBox("Invalid pressure value entered.", vbCritical)
                'Can't continue unless point 1 defined
                Return (Not IsPointOne) And (Not bCalibrateFor845)
            End Try

        End If

        Dim convertedReading As Double
        ' A conversion failure stops before any device command. The value stored in Points stays
        ' in reference units, while the device receives convertedReading.
        If Not ConvertPressureUnits(value, Calibration.Data.UnitPressureReference, Calibration.Data.UnitPressureDevice, convertedReading) Then
            AppMsgBox("Failed to convert reference pressure (" & FormatPressure(value, Calibration.Data.UnitPressureReference, "", Nothing) &
                      ") to device units [" & Calibration.Data.UnitPressureDevice & "]", vbOKOnly, "")
            Return (Not IsPointOne) And (Not bCalibrateFor845)
        End If

        '   Do the work
        With frmMain
            If IsPointOne Then
                If Not IsRunningOk() Then Exit Function
                ' Calibration mode is started only with the first point; the second point relies
                ' on the mode still being active.
                If Not GasMeter.CalibrationStart(CVDS3000.VDSCalibTypes.GAS_PRESSURE, statusMsg) Then
                    MsgBox("Failed to start calibration process." & vbCrLf & vbCrLf & statusMsg, vbCritical)
                    Return False
                Else
                    IsCalibratingTwoPoints = True
                    PerformPressureCalib = (Not bCalibrateFor845)
                End If
            End If

            '   2.6 check that the gas meter device is still connected
            If Not IsRunningOk() Then Return False

            '   set the point
            '   State transition: Cal -> "Calibrating", "Take First/Second Reading"
            If Not GasMeter.CalibrationSetPoint(CVDS3000.VDSCalibTypes.GAS_PRESSURE, convertedReading, IsPointOne, statusMsg) Then
                MsgBox(statusMsg, vbCritical)
                Return False
            Else
                '   If sucessful then
                If Inline845 IsNot Nothing Then
                    MsgBox("Successfully set" & IIf(IsPointOne, " zero ", " span-pressure ") & "set-point ",
                           MsgBoxStyle.Information, "Calibrate pressure")
                Else
                    ' Off the 845, the second set-point message appears only when no VDS device is
                    ' connected.
                    If IsPointOne Or (VDSDevice Is Nothing) Then
                        MsgBox("Successfully set " & IIf(IsPointOne, "first", "second") & " set-point ",
                               MsgBoxStyle.Information, "Calibrate pressure")
                    End If
                End If

                If IsPointOne Then PerformPressureCalib = (Not bCalibrateFor845)

                If IsPointOne Then  '   2.0
                    ' A one-second pause blocks the calling thread before the second-point
                    ' controls are enabled.
                    Threading.Thread.Sleep(1000)
                    ' cancelOk is never set True in this routine, so the first-point controls are
                    ' disabled unless the device is an 845.
                    .txtCalPressP1.Enabled = ((cancelOk) Or (bCalibrateFor845))
                    .btnCalPressP1.Enabled = ((cancelOk) Or (bCalibrateFor845))

                    .txtCalPressP2.Enabled = True

                    .txtCalPressP2.Focus()

                    .btnCalPressP2.Enabled = True

                    Calibration.Data.Calibration.PressureCalib.Points(0) = value

                    '   if repeating a calibration test then ensure that the user must 
                    '   enter two points now in order to perform the test
                Else
                    .txtCalPressP2.Enabled = ((cancelOk) Or (bCalibrateFor845))
                    .btnCalPressP2.Enabled = ((cancelOk) Or (bCalibrateFor845))
                    Calibration.Data.Calibration.PressureCalib.Points(1) = value
                    IsCalibratingTwoPoints = False

                End If

            End If

            ' On the 845, every accepted set-point marks the calibration conducted and enables
            ' Next, and no CalibrationEnd is sent here. For other devices this happens only after
            ' the second point, which also sends CalibrationEnd.
            If bCalibrateFor845 Then
                Calibration.Data.Calibration.IsConducted = True
                Calibration.Data.Calibration.PressureCalib.IsConducted = True
                frmMain.btnCalNext.Enabled = True  ' 1.4

            ElseIf Not IsPointOne Then
                '   Below will only be executed if point 2 is entered
                ' 2.2 Terminate calibration this command communicates with the device
                '   State transition: "Calibrating" -> Calib
                If Not IsRunningOk() Then Return False

                ' A failed end command is only reported; the calibration is still marked
                ' conducted.
                If Not GasMeter.CalibrationEnd(CVDS3000.VDSCalibTypes.GAS_PRESSURE, statusMsg) Then
                    MsgBox(statusMsg, MsgBoxStyle.Exclamation)
                End If

                '   2.1
                Calibration.Data.Calibration.IsConducted = True
                Calibration.Data.Calibration.PressureCalib.IsConducted = True
                ' 1.4 
                frmMain.btnCalNext.Enabled = True  ' 1.4

                '1.3
                frmMain.btnCalNext.Focus()
                frmMain.lblCalPress.Visible = True
                frmMain.btnCalPressRepeat.Enabled = True '   allow the test to be repeated

            End If

        End With

    End Function

    Private Function ProcPage5(ByVal state As Integer) As Boolean
        '   CALIBRATE TEMPERATURE PAGE
        PerformTemperatureCalib("-9999", True, False)
        Return True
    End Function

    ''' <summary>
    ''' Temperature calibration, optionally preceded by a one-point check. With TestTemperatures and
    ''' a reference value, it compares the live device temperature (converted to reference units)
    ''' with the reference, stores the pair as the temperature test, then falls through to prepare
    ''' the calibration controls. Otherwise it follows PerformPressureCalib: "-9999" prepares the
    ''' controls and numbers are sent as set-points. The 845 takes a single point and ends the
    ''' calibration at once; other devices need two points.
    ''' </summary>
    Public Function PerformTemperatureCalib(ByVal tempInput As String, ByVal IsPointOne As Boolean, Optional ByVal TestTemperatures As Boolean = False) As Boolean

        Dim returnedDevTemperatureDegK As Double, devTemp As Double
        Dim objLiveReadings As CVDS3000.VDSLiveReadings

        Dim statusMsg As String = "", cancelOk As Boolean = False

        Dim tmpStr As String = ""
        Dim bCalibrateFor845 As Boolean = False
        Dim tempRefDevAbs As Double = 0

        If (Inline846 IsNot Nothing) Then
            tmpStr = "Ensure that device displays 'Gas Temperature' before specifying set points."
        ElseIf Inline845 IsNot Nothing Then
            tmpStr = "Ensure that 'Gas Temperature' is displayed on device. Hold down button for 5 seconds to ""freeze"" screen."
            bCalibrateFor845 = True
        End If

        '   disable ability to perform pulse tests if finished with transducer adjustments
        '   note: the order of the if statements is significant
        With frmMain
            .btnCalTempRepeat.Visible = Not bCalibrateFor845

            '845 only requires first point, followed by a test, 846 requires 2 points to be input
            .lbTempCalibP2.Visible = Not bCalibrateFor845
            .txtCalTempP2.Visible = Not bCalibrateFor845
            .lbTempUnit6.Visible = Not bCalibrateFor845
            .btnCalTempP2.Visible = Not bCalibrateFor845
            ' The group title drops "Two-point " on the 845, matching the hidden second-point
            ' controls.
            .gbCalTemp.Text = IIf(bCalibrateFor845, "", "Two-point ") & "Temperature Calibration"

            .btnCancelCalibTemperature.Visible = Not bCalibrateFor845

            With .lbMsgCalibTemperature
                .Visible = (tmpStr <> "")
                .Text = tmpStr
            End With
        End With

        If TestTemperatures Then

            If tempInput = "-9999" Then
                ' not ok - initialising the controls for viewing only
                With frmMain
                    .lblCalTemp.Visible = False
                    ' During the check the calibration group is disabled; it is enabled again when
                    ' the calibration controls are prepared.
                    .gbCalTemp.Enabled = False

                    .txtCalTempDevice.Text = "" '   textbox for device measurement
                    .txtCalTempRef.Text = ""  '   textbox for reference instrument measurement
                    .txtCalTempRef.Focus() '   shift focus to reference textbox

                    .btnCalTempTest.Enabled = True  '   button for confirming test measurement
                End With

                Exit Function


            ElseIf tempInput.Length = 0 Then
                MsgBox("Please enter the measured gas temperature.")
                frmMain.txtCalTempRef.Focus()
                Exit Function

            Else    '   valdation already performed

                Try
                    tempRefDevAbs = CDbl(tempInput)
                Catch ex As Exception
                    MsgBox("Invalid temperature value entered.")
                    Exit Function
                End Try

                If Not IsRunningOk() Then Exit Function

                If Not GasMeter.GetLiveReadings(objLiveReadings, statusMsg) Then
                    MsgBox(STR_ERROR_LIVE_READINGS & statusMsg, MsgBoxStyle.Critical)
                    Exit Function
                End If

                devTemp = objLiveReadings.Temperature
                frmMain.txtCalTempDevice.Text = FormatTemperature(devTemp, Calibration.Data.UnitTemperatureDevice, Calibration.Data.UnitTemperatureReference, Nothing)

                '   convert temperature from device to local
                If Not ConvertTemperatureUnits(devTemp, Calibration.Data.UnitTemperatureDevice, Calibration.Data.UnitTemperatureReference, returnedDevTemperatureDegK) Then
                    '   failed to convert device temperature to local temperature
                    AppMsgBox("Failed to convert device temperature (" &
                              FormatTemperature(devTemp, Calibration.Data.UnitTemperatureDevice, "", Nothing) &
                              " to units [" & Calibration.Data.UnitTemperatureReference & "]", vbOKOnly, "")
                    Exit Function
                End If

                ' The error is in reference units. For example, a converted device reading of 20.3
                ' and a reference of 20.0 give 0.3, beyond the 0.2 limit, so the user is told to
                ' calibrate.
                Dim error1 As Double = returnedDevTemperatureDegK - tempRefDevAbs

                frmMain.lblCalTempError.Text = FormatTemperature(error1, "", "", Nothing)

                If Math.Abs(error1) > MAX_ERR_TEMPERATURE Then _
                    MsgBox("Detected gas temperature is outside the tolerance limit of " & FormatTemperature(MAX_ERR_TEMPERATURE, Calibration.Data.UnitTemperatureReference, "", Nothing) & "." & vbCrLf &
                           "Please calibrate the temperature sensor.", vbExclamation)

                ' The test keeps a single pair. The device value is stored in device units and the
                ' reference as typed.
                With Calibration.Data.Calibration.TemperatureTest
                    ReDim .DeviceReadings(0)
                    ReDim .RefSensorReadings(0)

                    .DeviceReadings(0) = objLiveReadings.Temperature
                    .RefSensorReadings(0) = tempRefDevAbs
                    .IsConducted = True

                End With

                ' Resetting the input to "-9999" makes the code below prepare the calibration
                ' controls, unless a calibration is already conducted.
                tempInput = "-9999"              '   set conditions in order to proceed to calibration

            End If

        End If

        '   USM skips this downstream
        If Calibration.Data.Calibration.TemperatureCalib.IsConducted And (Not bCalibrateFor845) Then
            ' cancelOk stays False, so off the 845 the set-point buttons are disabled once a
            ' calibration is done.
            frmMain.btnCalTempP1.Enabled = (cancelOk Or bCalibrateFor845)
            frmMain.btnCalTempP2.Enabled = (cancelOk Or bCalibrateFor845)
            frmMain.btnCalTempRepeat.Enabled = True
            WizPages(StepNo).IsNextEnabled = True ' 1.4
            Exit Function

        ElseIf tempInput = "-9999" Then
            ' not ok - initialising the controls for viewing only
            With frmMain
                .lblCalTemp.Visible = False
                .gbCalTemp.Enabled = True
                .txtCalTempP1.Text = ""
                .txtCalTempP1.Enabled = True
                .txtCalTempP1.Focus()

                .btnCalTempP1.Enabled = True
                .txtCalTempP2.Text = ""
                .txtCalTempP2.Enabled = False
                .btnCalTempP2.Enabled = False


                .btnCalTempRepeat.Enabled = False ' 1.4.1 can repeat test only if already performed
            End With

            WizPages(StepNo).IsNextEnabled = False ' 1.4
            frmMain.btnCalNext.Enabled = False

            ReDim Calibration.Data.Calibration.TemperatureCalib.Points(1)
            Exit Function

        ElseIf tempInput = "" Then    '1.3 enter 0 if necessary
            MsgBox("Please enter the actual temperature value.", vbExclamation)
            'Can't continue unless point 1 defined
            Return Not IsPointOne And Not bCalibrateFor845

        Else
            Try
                ' The entered reference value reuses returnedDevTemperatureDegK. It is converted
                ' to device units into tempRefDevAbs for the device, while the unconverted value
                ' goes into Points.
                returnedDevTemperatureDegK = CDbl(tempInput)
            Catch ex As Exception
                MsgBox("Invalid temperature value entered.", vbCritical)
                'Can't continue unless point 1 defined
                Return Not IsPointOne And Not bCalibrateFor845
            End Try

        End If

        ' A failed conversion shows a message but does not stop the set-point call below.
        If Not ConvertTemperatureUnits(returnedDevTemperatureDegK, Calibration.Data.UnitTemperatureReference, Calibration.Data.UnitTemperatureDevice, tempRefDevAbs) Then
            AppMsgBox("Failed to convert temperature (" & FormatTemperature(returnedDevTemperatureDegK, Calibration.Data.UnitTemperatureReference, "", Nothing) & " to [" & Calibration.Data.UnitTemperatureDevice & "]", vbOKOnly, "")
        End If

        '   wire up the device
        With frmMain
            If IsPointOne Then
                If Not IsRunningOk() Then Exit Function
                If Not GasMeter.CalibrationStart(CVDS3000.VDSCalibTypes.GAS_TEMPERATURE, statusMsg) Then
                    MsgBox("Failed to start calibration process." & vbCrLf & vbCrLf & statusMsg, vbCritical)
                    Return False
                Else
                    IsCalibratingTwoPoints = True
                    PerformTemperatureCalib = Not bCalibrateFor845
                End If
            End If

            '   perform calibration for Temperature 
            '   State transition: Cal -> "Calibrating", "Take First/Second Reading"
            If Not IsRunningOk() Then Exit Function
            If Not GasMeter.CalibrationSetPoint(CVDS3000.VDSCalibTypes.GAS_TEMPERATURE, tempRefDevAbs, IsPointOne, statusMsg) Then
                MsgBox(statusMsg, vbCritical)
                Return False
            Else
                If bCalibrateFor845 Then
                    MsgBox("Successfully set temperature set-point ", vbInformation, "Calibrate pressure")
                Else
                    If IsPointOne Or (VDSDevice Is Nothing) Then
                        MsgBox("Successfully set" & IIf(IsPointOne, " first ", " second ") & "temperature set-point ", vbInformation, "Calibrate pressure")
                    End If
                End If

                If IsPointOne Then PerformTemperatureCalib = Not bCalibrateFor845

                If IsPointOne Then
                    .txtCalTempP1.Enabled = (cancelOk Or bCalibrateFor845)
                    .btnCalTempP1.Enabled = (cancelOk Or bCalibrateFor845)

                    .txtCalTempP2.Enabled = True
                    .txtCalTempP2.Focus()
                    .btnCalTempP2.Enabled = True
                    Calibration.Data.Calibration.TemperatureCalib.Points(0) = returnedDevTemperatureDegK

                    '   if repeating temperature calibration (point 1) ensure 2 points are entered
                Else
                    .txtCalTempP2.Enabled = (cancelOk Or bCalibrateFor845)  '   can only cancel on second reading
                    .btnCalTempP2.Enabled = (cancelOk Or bCalibrateFor845)
                    Calibration.Data.Calibration.TemperatureCalib.Points(1) = returnedDevTemperatureDegK
                    IsCalibratingTwoPoints = False
                End If

            End If

        End With

        ' The 845 ends its calibration right after its single set-point, so an IsPointOne call
        ' both starts and ends calibration mode in the same invocation.
        If bCalibrateFor845 Then
            Calibration.Data.Calibration.IsConducted = True
            Calibration.Data.Calibration.TemperatureCalib.IsConducted = True
            '   2.1 Terminate calibration this command communicates with the device
            '   State transition: "Calibrating" -> Calib
            If Not GasMeter.CalibrationEnd(CVDS3000.VDSCalibTypes.GAS_TEMPERATURE, statusMsg) Then
                MsgBox(statusMsg, MsgBoxStyle.Exclamation)
            End If
            frmMain.btnCalNext.Enabled = True  ' 1.4

        ElseIf Not IsPointOne Then
            '   Below will only be executed if both reference points are input

            '   2.1 Terminate calibration this command communicates with the device
            '   State transition: "Calibrating" -> Calib
            If Not IsRunningOk() Then Exit Function
            If Not GasMeter.CalibrationEnd(CVDS3000.VDSCalibTypes.GAS_TEMPERATURE, statusMsg) Then
                MsgBox(statusMsg, MsgBoxStyle.Exclamation)
            End If

            '1.2
            Calibration.Data.Calibration.TemperatureCalib.IsConducted = True
            frmMain.btnCalNext.Enabled = True  ' 1.4
            frmMain.btnCalNext.Focus()
            frmMain.lblCalTemp.Visible = True
            frmMain.btnCalTempRepeat.Enabled = True
            Calibration.Data.Calibration.IsConducted = True

        End If

    End Function

    ''' <summary>
    ''' Same set-up call as the case temperature page's entry handler. The state argument is not
    ''' read.
    ''' </summary>
    Private Function ProcPage6(ByVal state As Integer) As Boolean

        PerformCaseTemperatureCalib("-9999", True)
        Return True

    End Function

    ''' <summary>
    ''' Two-point case temperature calibration. "-9999" prepares the controls or keeps a finished
    ''' calibration. The first point starts calibration mode and is sent; the second is sent, the
    ''' mode is ended and the calibration is marked conducted. The reading text is passed to
    ''' CalibrationSetPoint as typed, and the parsed value is kept in Points. Empty or unparsable
    ''' input returns True after a message.
    ''' </summary>
    Public Function PerformCaseTemperatureCalib(ByVal reading As String, ByVal IsPointOne As Boolean) As Boolean
        '   Case Temperature calibration test
        Dim value As Double
        Dim statusMsg As String = ""

        With frmMain.lbMsgCalibTemperatureCase
            If Inline846 IsNot Nothing Then
                .Visible = True
                .Text = "Ensure that device screen displays 'Case Temperature' when saving set points."
            Else
                .Visible = False
            End If
        End With

        ' Once conducted, both set-point buttons are disabled and only Repeat is offered.
        If Calibration.Data.Calibration.CaseTemperatureCalib.IsConducted Then
            frmMain.btnCalCaseP1.Enabled = False
            frmMain.btnCalCaseP2.Enabled = False
            frmMain.btnCalCaseRepeat.Enabled = True

            WizPages(StepNo).IsNextEnabled = True ' 1.4
            Exit Function

        ElseIf reading = "-9999" Then

            With frmMain
                .lblCalCase.Visible = False
                .txtCalCaseP1.Text = ""
                .txtCalCaseP1.Enabled = True
                .txtCalCaseP1.Focus()
                .btnCalCaseP1.Enabled = True
                .txtCalCaseP2.Text = ""
                .txtCalCaseP2.Enabled = False
                .btnCalCaseP2.Enabled = False
                .btnCalCaseRepeat.Enabled = False ' 1.4.1 can repeat test only if already performed
            End With

            WizPages(StepNo).IsNextEnabled = False  ' 1.4
            frmMain.btnCalNext.Enabled = False

            ReDim Calibration.Data.Calibration.CaseTemperatureCalib.Points(1)

            Exit Function

        ElseIf reading = "" Then    '1.3 enter 0 if necessary
            MsgBox("Please enter the actual temperature value.", vbExclamation)
            Return True

        Else
            Try
                value = CDbl(reading)
            Catch ex As Exception
                MsgBox("Invalid temperature value entered.", vbCritical)
                Return True
            End Try

        End If

        With frmMain
            If IsPointOne Then
                If Not IsRunningOk() Then Exit Function
                If Not GasMeter.CalibrationStart(CVDS3000.VDSCalibTypes.CASE_TEMPERATURE, statusMsg) Then
                    MsgBox("Failed to start calibration process." & vbCrLf & vbCrLf & statusMsg, vbCritical)
                    Return False
                Else
                    IsCalibratingTwoPoints = True
                End If
            End If

            If Not IsRunningOk() Then Exit Function
            If Not GasMeter.CalibrationSetPoint(CVDS3000.VDSCalibTypes.CASE_TEMPERATURE, reading, IsPointOne, statusMsg) Then
                MsgBox(statusMsg, vbCritical)
                Return False
            Else
                If IsPointOne Or (VDSDevice Is Nothing) Then
                    MsgBox("Successfully set " & IIf(IsPointOne, "first", "second") & " temperature set-point ",
                           vbInformation, "Calibrate case temperature")
                End If

                ' Only a successful first point returns True; the second point leaves the result
                ' False even on success.
                If IsPointOne Then PerformCaseTemperatureCalib = True  '   permit the repeat process

                If IsPointOne Then
                    .txtCalCaseP1.Enabled = False
                    .btnCalCaseP1.Enabled = False

                    .txtCalCaseP2.Enabled = True
                    .txtCalCaseP2.Focus()
                    .btnCalCaseP2.Enabled = True

                    Calibration.Data.Calibration.CaseTemperatureCalib.Points(0) = value

                    'ensure that both points are entered when doing a repeat of calibration
                Else
                    .txtCalCaseP2.Enabled = False
                    .btnCalCaseP2.Enabled = False
                    Calibration.Data.Calibration.CaseTemperatureCalib.Points(1) = value
                    IsCalibratingTwoPoints = False
                End If

                If Not IsPointOne Then

                    '   2.1 Terminate calibration this command communicates with the device
                    '   State transition: "Calibrating" -> Calib
                    If Not IsRunningOk() Then Exit Function

                    If Not GasMeter.CalibrationEnd(CVDS3000.VDSCalibTypes.CASE_TEMPERATURE, statusMsg) Then
                        MsgBox(statusMsg, MsgBoxStyle.Exclamation)
                    End If
                    Calibration.Data.Calibration.CaseTemperatureCalib.IsConducted = True
                    frmMain.btnCalNext.Enabled = True  ' 1.4
                    frmMain.btnCalNext.Focus()
                    frmMain.lblCalCase.Visible = True
                    frmMain.btnCalCaseRepeat.Enabled = True
                    Calibration.Data.Calibration.IsConducted = True

                End If
            End If
        End With

    End Function

    ''' <summary>
    ''' Same set-up call as the auxiliary pressure page's entry handler. The state argument is not
    ''' read.
    ''' </summary>
    Private Function ProcPage7(ByVal state As Integer) As Boolean
        '   Auxilliary pressure test page
        PerformAuxPressureCalib("-9999", True)

        Return True

    End Function

    ''' <summary>
    ''' Same flow as the case temperature routine, applied to the auxiliary pressure sensor. Empty
    ''' or unparsable input returns True only for the second point. The typed text goes to the
    ''' device unconverted, and the parsed value goes into Points.
    ''' </summary>
    Public Function PerformAuxPressureCalib(ByVal reading As String, ByVal IsPointOne As Boolean) As Boolean
        '   Auxilliary pressure calibration test
        Dim statusMsg As String = "", value As Double

        With frmMain.lbMsgCalibPressureAux  '1.2
            If Inline846 IsNot Nothing Then
                .Visible = True
                .Text = "Ensure that device displays 'Auxilliary Pressure' before specifying set points."
            Else
                .Visible = False
            End If
        End With

        If Calibration.Data.Calibration.AuxPressureCalib.IsConducted Then
            frmMain.btnCalAuxP1.Enabled = False
            frmMain.btnCalAuxP2.Enabled = False
            frmMain.btnCalAuxRepeat.Enabled = True

            WizPages(StepNo).IsNextEnabled = True ' 1.4
            Exit Function

        ElseIf reading = "-9999" Then
            '   not ok - initialising the controls for viewing only
            With frmMain
                .lblCalAux.Visible = False
                .txtCalAuxP1.Text = ""
                .txtCalAuxP1.Enabled = True
                .txtCalAuxP1.Focus()
                .btnCalAuxP1.Enabled = True
                .txtCalAuxP2.Text = ""
                .txtCalAuxP2.Enabled = False
                .btnCalAuxP2.Enabled = False

                .btnCalAuxRepeat.Enabled = False ' 1.4.1 can repeat test only if already performed
            End With

            WizPages(StepNo).IsNextEnabled = False ' 1.4
            frmMain.btnCalNext.Enabled = False

            ReDim Calibration.Data.Calibration.AuxPressureCalib.Points(1)

            Exit Function

        ElseIf reading = "" Then    '1.3 enter 0 if necessary
            MsgBox("Please enter the actual pressure value.", vbExclamation)
            Return Not IsPointOne

        Else
            Try
                value = CDbl(reading)
            Catch ex As Exception
                MsgBox("Invalid pressure value entered.", vbCritical)
                Return Not IsPointOne
            End Try

        End If

        With frmMain
            If IsPointOne Then
                If Not IsRunningOk() Then Exit Function
                If Not GasMeter.CalibrationStart(CVDS3000.VDSCalibTypes.AUX_PRESSURE, statusMsg) Then
                    MsgBox("Failed to start calibration process." & vbCrLf & vbCrLf & statusMsg, vbCritical)
                    Return False
                Else
                    IsCalibratingTwoPoints = True
                End If
            End If

            If Not IsRunningOk() Then Exit Function
            ' No unit conversion is applied, unlike the main pressure calibration, so the device
            ' receives the reading in whatever unit the user typed it.
            If Not GasMeter.CalibrationSetPoint(CVDS3000.VDSCalibTypes.AUX_PRESSURE, reading, IsPointOne, statusMsg) Then
                MsgBox(statusMsg, vbCritical)
                Return False
            Else
                If IsPointOne Or (VDSDevice Is Nothing) Then
                    MsgBox("Successfully set " & IIf(IsPointOne, "first", "second") & " auxilliary pressure set-point ",
                           vbInformation, "Calibrate auxilliary pressure")
                End If

                If IsPointOne Then PerformAuxPressureCalib = True

                If IsPointOne Then
                    .txtCalAuxP1.Enabled = False
                    .btnCalAuxP1.Enabled = False

                    .txtCalAuxP2.Enabled = True
                    .txtCalAuxP2.Focus()
                    .btnCalAuxP2.Enabled = True
                    Calibration.Data.Calibration.AuxPressureCalib.Points(0) = value
                Else
                    .txtCalAuxP2.Enabled = False
                    .btnCalAuxP2.Enabled = False
                    Calibration.Data.Calibration.AuxPressureCalib.Points(1) = value
                    IsCalibratingTwoPoints = False
                End If

                If Not IsPointOne Then
                    '   2.1 Terminate calibration this command communicates with the device
                    '   State transition: "Calibrating" -> Calib
                    If Not IsRunningOk() Then Exit Function
                    If Not GasMeter.CalibrationEnd(CVDS3000.VDSCalibTypes.AUX_PRESSURE, statusMsg) Then
                        MsgBox(statusMsg, MsgBoxStyle.Exclamation)
                    End If
                    Calibration.Data.Calibration.AuxPressureCalib.IsConducted = True
                    frmMain.btnCalNext.Enabled = True  ' 1.4
                    frmMain.btnCalNext.Focus()
                    frmMain.lblCalAux.Visible = True
                    frmMain.btnCalAuxRepeat.Enabled = True
                    Calibration.Data.Calibration.IsConducted = True

                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Resets the departure volumetric display. When moving back it also stores the departure
    ''' comments and index text, so they are kept.
    ''' </summary>
    Private Function ProcPage8(ByVal ActionCode As Integer) As Boolean
        '   TEST VOLUMETRIC
        PerformDepartureVolTest("-9999", "-9999")
        If ActionCode = ACTION_CALIB_BACK Then
            Calibration.Data.Departure.Comments = frmMain.txtCalDepComments.Text.Replace(vbCrLf, "; ")
            Calibration.Data.Departure.MeterIndexText = frmMain.txtCalIndexDepart.Text
        End If
        Return True
    End Function

    ''' <summary>
    ''' Departure counterpart of PerformArrivalVolTest. It always uses entry 9 of WizPages for the
    ''' Next state rather than indexing by StepNo.
    ''' </summary>
    Sub PerformDepartureVolTest(ByVal refTemperature As String, ByVal refPressure As String)
        Dim objLiveReadings As CVDS3000.VDSLiveReadings
        Dim uncorrectedStr As String = ""

        Dim presRef As Double, tempRef As Double

        If Calibration.Data.Calibration.Departure.IsConducted Then
            frmMain.btnCalDepUpdate.Enabled = True
            WizPages(9).IsNextEnabled = True ' 1.4
            If (refTemperature = "-9999") And (refPressure = "-9999") Then _
                            Exit Sub '   user must have already performed test, and just wants to re-update the volume

        Else
            frmMain.btnCalDepUpdate.Enabled = True
            WizPages(9).IsNextEnabled = False '       1.5.3    1.4

        End If

        InitialiseCtrls_VolTest(frmMain.lvCalDepResults, frmMain.lblCalDepError)

        If (refTemperature = "-9999") And (refPressure = "-9999") Then Exit Sub '   1.3

        Try
            tempRef = CDbl(refTemperature)
            Calibration.Data.Calibration.Departure.Ref_Temp = tempRef
        Catch ex As Exception
            MsgBox("Invalid reference temperature value entered!")
            Exit Sub
        End Try

        Try
            presRef = CDbl(refPressure)
            Calibration.Data.Calibration.Departure.Ref_Pressure = presRef
        Catch ex As Exception
            MsgBox("Invalid reference pressure value entered!")
            Exit Sub
        End Try

        If Not IsRunningOk() Then Exit Sub
        If Not GasMeter.GetLiveReadings(objLiveReadings, uncorrectedStr) Then
            MsgBox(STR_ERROR_LIVE_READINGS & uncorrectedStr, MsgBoxStyle.Critical)
            Exit Sub
        End If

        With Calibration.Data.Calibration.Departure
            .InitUncorrected = objLiveReadings.Uncorrected + objLiveReadings.UncorrectedRemainder
            ' The corrected baseline is captured alongside the uncorrected one, so both measured
            ' volumes cover the same pulse interval.
            .InitCorrected = objLiveReadings.Corrected + objLiveReadings.CorrectedRemainder
            .Corrected = 0
            .Uncorrected = 0
            .TrueVolume = 0

            .IsConducted = False

            .FPVFactor = objLiveReadings.FPV
            .CF = objLiveReadings.CF '   1.3

            .ErrorValue = 0

            .Pressure = objLiveReadings.Pressure
            .Temperature = objLiveReadings.Temperature
        End With

        With frmMain
            DisplayVolTestData(.lvCalDepResults, Calibration.Data.Calibration.Departure, .lblCalDepError, False)
            .btnCalDepCalc.Enabled = True
        End With
    End Sub

    ''' <summary>
    ''' Same snapshot display and index check as the departure page's entry handler. ActionCode is
    ''' not read.
    ''' </summary>
    Private Function ProcPage9(ByVal ActionCode As Integer) As Boolean
        '   DEPARTURE READINGS PAGE

        With frmMain.lvCalDepartureSnapshot

            If .Items(0).SubItems.Count < 2 Then .Items(0).SubItems.Add("?")
            If .Items(1).SubItems.Count < 2 Then .Items(1).SubItems.Add("?")

            .Items(0).SubItems(1).Text = Calibration.Data.Departure.MeterIndexText
            .Items(1).SubItems(1).Text = FormatVolume(Calibration.Data.Departure.Uncorrected, Calibration.Data.UnitVolumeDevice, Nothing)                 '1.6.4
            .Items(2).SubItems(1).Text = FormatVolume(Calibration.Data.Departure.Corrected, Calibration.Data.UnitVolumeDevice, Nothing)

            .Items(3).SubItems(1).Text = FormatPressure(Calibration.Data.Departure.Pressure,
             Calibration.Data.UnitPressureDevice, Calibration.Data.UnitPressureReference, Nothing)
            .Items(4).SubItems(1).Text = FormatTemperature(Calibration.Data.Departure.Temperature,
             Calibration.Data.UnitTemperatureDevice, Calibration.Data.UnitTemperatureReference, Nothing)

            .Items(5).SubItems(1).Text = FormatValue(Calibration.Data.Departure.Fpv, "0.00000")     ' 1.3 not really necessary

            .Items(6).SubItems(1).Text = Format(Calibration.Data.Departure.CF, "0.00000")     ' 1.3 not really necessary
        End With

        With Calibration.Data.Departure
            frmMain.lvCalDepartureSnapshot.Items(0).BackColor =
              IIf(isMeterIndexAligned(.MeterIndex, .Uncorrected, .MeterIndexText.Length, 2), Color.White, Color.Pink)
        End With

        Return True

    End Function

    ''' <summary>
    ''' Validates the departure index and stores the comments, then marks both the departure reading
    ''' and the whole calibration as conducted.
    ''' </summary>
    Private Function ProcPage10(ByVal state As Integer) As Boolean

        Dim tmpString As String

        With frmMain
            tmpString = .txtCalIndexDepart.Text
            If tmpString = "" Then
                MsgBox("Please enter the current meter index.", vbExclamation)
                .txtCalIndexDepart.Focus() : Return False
            End If

            Try
                '   load the departure reading snapshot (with comments)
                Calibration.Data.Departure.MeterIndex = CDbl(tmpString)
                Calibration.Data.Departure.MeterIndexText = tmpString
            Catch ex As Exception
                MsgBox("Meter index reading is invalid.", vbExclamation)
                .txtCalIndexDepart.Focus() : Return False
            End Try

            Calibration.Data.Departure.Comments = .txtCalDepComments.Text.Replace(vbCrLf, "; ")
            Calibration.Data.Departure.IsConducted = True
        End With

        Calibration.Data.IsConducted = True '   really only for convenience - points out a time the meter index is available
        Return True

    End Function
#End Region

#End Region

#Region " Subsidiary subs (save files) "

    ''' <summary>
    ''' Waits for the device's uncorrected volume counter to change from the baseline set by
    ''' PerformArrivalVolTest or PerformDepartureVolTest, polling live readings every two seconds,
    ''' then stores the measured volumes and shows the result. Called with RequestCancel True, it
    ''' only reports whether such a wait is running and flags it to stop at its next check. A normal
    ''' run returns False.
    ''' </summary>
    Public Function CalculateVolTest(ByVal IsArrivalTest As Boolean, Optional ByVal RequestCancel As Boolean = False) As Boolean
        '   VOLUME TEST CALCULATION
        '   Assume that the UI has performed all necessary validation
        Static IsCalibrationDialogOpen As Boolean = False, IsCancelRequested As Boolean = False

        Dim objLiveReadings As CVDS3000.VDSLiveReadings
        Dim uncorrectedStr As String = ""      '   obtain commands from the device
        Dim dblIndex As Integer, clickCount As Integer    '   validation

        Dim initUncorrectedVol As Double, unCorrectedVol As Double, correctedVol As Double

        ' The two Static flags persist between calls, which is how a RequestCancel call reaches a
        ' wait started by another call. The request is recorded only while a wait is marked open.
        If RequestCancel Then
            '   ensure mutual exclusion on IsCalibrationDialogOpen
            If IsCalibrationDialogOpen Then IsCancelRequested = True
            Return IsCalibrationDialogOpen

        Else
            If Not IsRunningOk() Then
                MsgBox("Device seems to be disconnected. Please check the connection and try again.", MsgBoxStyle.Critical)
                Exit Function

            Else

                If IsArrivalTest Then
                    frmMain.lblCalArrError.Text = "Detecting next pulse..."
                Else
                    frmMain.lblCalDepError.Text = "Detecting next pulse..."
                End If

                ' The open flag is raised here and lowered at CalcDone, so it covers the whole
                ' polling loop.
                dblIndex = 0 : clickCount = 0 : IsCalibrationDialogOpen = True

                If IsArrivalTest Then
                    initUncorrectedVol = Calibration.Data.Calibration.Arrival.InitUncorrected
                Else
                    initUncorrectedVol = Calibration.Data.Calibration.Departure.InitUncorrected
                End If

                Do

                    If Not IsRunningOk() Then
                        GoTo CalcCancel1

                    ElseIf Not GasMeter.GetLiveReadings(objLiveReadings, uncorrectedStr) Then
                        '   live readings, but cannot get to the data
                        MsgBox(STR_ERROR_LIVE_READINGS & uncorrectedStr, MsgBoxStyle.Critical)
                        GoTo CalcCancel1

                    End If

                    '   uncorrected    
                    unCorrectedVol = objLiveReadings.Uncorrected + objLiveReadings.UncorrectedRemainder

                    '   corrected    
                    correctedVol = objLiveReadings.Corrected + objLiveReadings.CorrectedRemainder

                    ' Any change from the baseline, in either direction, counts as the pulse.
                    If unCorrectedVol <> initUncorrectedVol Then Exit Do

                    Pause(2000, True)

                    dblIndex = dblIndex + 1
                    ' After 31 unchanged polls (roughly a minute) or a cancel request, the user
                    ' chooses whether to keep waiting. Yes restarts the count; No abandons the
                    ' test and clears the status label.
                    If (dblIndex > 30) Or IsCancelRequested Then

                        If MsgBox("No pulse has yet been detected. Would you like to continue detection?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            If IsArrivalTest Then frmMain.btnCalArrCalc.Enabled = True Else frmMain.btnCalDepCalc.Enabled = True
                            dblIndex = 0
                        Else
                            GoTo CalcCancel1

                        End If
                    End If

                Loop

                ' 1.6
                If IsArrivalTest Then
                    With Calibration.Data.Calibration.Arrival
                        ' Measured volumes are the counter readings at the pulse minus the
                        ' baseline. For example, a baseline of 1234.500 and a reading of 1234.600
                        ' give 0.100 uncorrected.
                        .Uncorrected = unCorrectedVol - .InitUncorrected
                        .Corrected = correctedVol - .InitCorrected

                        .IsConducted = True ' 1.3 worked

                        ' Pressure and temperature are refreshed from the reading at the pulse,
                        ' replacing the values captured when the test started.
                        .Pressure = objLiveReadings.Pressure ' 2.3 corrects backup
                        .Temperature = objLiveReadings.Temperature

                        With frmMain
                            DisplayVolTestData(.lvCalArrResults, Calibration.Data.Calibration.Arrival, .lblCalArrError, False)
                        End With

                        WizPages(3).IsNextEnabled = True ' 1.4.1
                    End With

                Else
                    With Calibration.Data.Calibration.Departure
                        .Uncorrected = unCorrectedVol - .InitUncorrected
                        .Corrected = correctedVol - .InitCorrected

                        .IsConducted = True ' 1.3 worked

                        .Pressure = objLiveReadings.Pressure ' 2.3 corrects backup
                        .Temperature = objLiveReadings.Temperature

                        With frmMain
                            DisplayVolTestData(.lvCalDepResults, Calibration.Data.Calibration.Departure, .lblCalDepError, False)
                        End With

                        WizPages(9).IsNextEnabled = True ' 1.4
                    End With

                End If

                '   enable the Next button
                With frmMain
                    .btnCalNext.Enabled = True ' 1.4
                End With
                GoTo CalcDone

CalcCancel1:
                If IsArrivalTest Then
                    frmMain.lblCalArrError.Text = ""
                Else
                    frmMain.lblCalDepError.Text = ""
                End If
            End If
        End If

CalcDone:
        ' Both flags are cleared on every path that reaches here, so the return value is False.
        ' The early exit on disconnection happens before the flags are touched in this call.
        IsCancelRequested = False : IsCalibrationDialogOpen = False
        Return IsCalibrationDialogOpen

    End Function

    ''' <summary>
    ''' Returns the true correction factor fpv² × ratioT × ratioP. ratioT divides the base
    ''' temperature by the measured temperature after both are shifted by DEG_C_TO_K, and ratioP
    ''' adds the atmospheric offset to the measured pressure and divides by the base pressure.
    ''' Example: fpv 1, both temperatures 15, pressure 100, and offset and base both 101.3 give
    ''' 201.3/101.3 ≈ 1.987.
    ''' </summary>
    Private Function CalcCorrectionFactor(ByVal fpv As Double, ByVal pressure As Double, ByVal temperature As Double) As Double


        'Calculates v0/v1
        Dim cf As Double = 0, ratioT As Double = 0, ratioP As Double = 0
        Dim pressure0 As Double
        Dim temperature0 As Double
        Dim offsetP As Double

        With Calibration.Data.Sensors
            temperature0 = .BaseTemperature
            pressure0 = .BasePressure
            offsetP = .AtmPressureOffset
        End With
        ratioT = (DEG_C_TO_K + temperature0) / (DEG_C_TO_K + temperature)
        ratioP = (pressure + offsetP) / pressure0
        cf = fpv * fpv * ratioT * ratioP
        CalcCorrectionFactor = cf


    End Function

    ''' <summary>
    ''' Writes the session to &lt;CalibPath&gt;\&lt;yyMMdd HHmmss&gt;.cal, plus a .visit text export
    ''' named from Calibration.Data.Time, and on success adds the .cal file to the navigation tree.
    ''' Returns the .cal path, or "" when SaveToFile reports a negative result; the text export is
    ''' attempted either way.
    ''' </summary>
    Private Function SaveCalibration() As String

        Dim path1 As String, pathVisit As String, pathSite As String

        SetupDeviceDirectory()
        pathSite = Config.CalibPath

        path1 = Path.Combine(pathSite, Format(Calibration.Data.Time, "yyMMdd HHmmss"))
        pathVisit = path1 & ".visit"
        path1 = path1 & ".cal"

        If Calibration.SaveToFile(path1) < 0 Then path1 = ""

        Calibration.ExportToTextFile(pathVisit)

        If path1 <> "" Then
            ' The tree entry is the path relative to PathSites with the .cal extension removed.
            pathSite = path1.Replace(PathSites & "\", "").Replace(".cal", "")
            InsertPathIntoTree(pathSite, 7, False)
            frmMain.tvNavigate.Refresh()
        End If

        Return path1

    End Function

#End Region

#Region " Conversion module "

    ''' <summary>
    ''' Converts through Celsius. Unit strings that are equal ignoring case return the value
    ''' unchanged; otherwise the source is brought to Celsius and then to the target. Returns False
    ''' when either unit is unrecognised, leaving ReturnedTargetTemperature unchanged.
    ''' </summary>
    Public Function ConvertTemperatureUnits(ByVal SourceTemperature As Double, ByVal SourceUnits As String, ByVal TargetUnits As String, ByRef ReturnedTargetTemperature As Double) As Boolean
        Dim degrees As Double
        If StrComp(SourceUnits, TargetUnits, CompareMethod.Text) = 0 Then
            ReturnedTargetTemperature = SourceTemperature
            Return True
        Else
            If ConvertTemperatureDegC(SourceTemperature, EnumToFrom.tfFromUnits, SourceUnits, degrees) Then
                If ConvertTemperatureDegC(degrees, EnumToFrom.tfToUnits, TargetUnits, ReturnedTargetTemperature) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Converts through kPa: multiply by the source scale, add or subtract the gauge offset when
    ''' exactly one side is gauge, then divide by the target scale. The offset is
    ''' DEFAULT_BASE_PRESSURE, or the sensor AtmPressureOffset when positive; the GaugeOffsetkPa
    ''' passed in is overwritten at the start. Example: 10 psiG to kPaA gives 10 × 6.8948 = 68.948,
    ''' plus 101.3 = 170.248. Equal unit strings return the value unchanged, and an unrecognised
    ''' unit returns False.
    ''' </summary>
    Public Function ConvertPressureUnits(ByVal SourcePressure As Double, ByVal SourceUnits As String, ByVal TargetUnits As String, ByRef ReturnedTargetPressure As Double, _
                                         Optional ByRef IsGaugeTarget As Boolean = False, Optional ByVal GaugeOffsetkPa As Double = 0) As Boolean

        Dim SourceScale As Double = 1
        Dim TargetScale As Double = 1
        Dim IsGaugeSource As Boolean = False

        GaugeOffsetkPa = DEFAULT_BASE_PRESSURE     ' sea level 1.3.5

        IsGaugeSource = False

        If StrComp(SourceUnits, TargetUnits, CompareMethod.Text) = 0 Then
            ReturnedTargetPressure = SourcePressure
            Return True
        Else
            If GetScaleTokPa(SourceUnits, SourceScale, IsGaugeSource) Then
                ' IsGaugeTarget is ByRef, so the caller's flag is rewritten with the target unit's
                ' gauge status.
                If GetScaleTokPa(TargetUnits, TargetScale, IsGaugeTarget) Then

                    Dim scaledReadingKPa As Double = SourcePressure * SourceScale

                    '   only if the source and target units are related absolute vs guage 

                    If CBool(IsGaugeSource Xor IsGaugeTarget) Then
                        ' Example with a sensor offset of 98.0: 50 kPaG becomes 148.0 kPaA, and
                        ' converting back subtracts the same 98.0.
                        If Calibration.Data.Sensors.AtmPressureOffset > 0 Then _
                            GaugeOffsetkPa = Calibration.Data.Sensors.AtmPressureOffset '   overide the ambient pressure only if it is provided   1.3.6

                        If IsGaugeSource Then
                            scaledReadingKPa = scaledReadingKPa + GaugeOffsetkPa
                        Else
                            scaledReadingKPa = scaledReadingKPa - GaugeOffsetkPa
                        End If
                    End If

                    ReturnedTargetPressure = scaledReadingKPa / TargetScale
                    Return True
                End If
            End If
        End If
        Return False
    End Function

#Region " Private conversion functions "

    ''' <summary>
    ''' Recognises units by their upper-cased ending: "C" or "IUS" for Celsius, "F" or "T" for
    ''' Fahrenheit, "K" or "VIN" for Kelvin. From-units converts into Celsius and to-units out of
    ''' it; for example, 68 with from-units Fahrenheit gives (68 − 32) × 5/9 = 20. Any other ending
    ''' returns False without setting ConvertedValue.
    ''' </summary>
    Private Function ConvertTemperatureDegC(ByVal Value As Double, ByVal ToFrom As EnumToFrom, ByVal Units As String, ByRef ConvertedValue As Double) As Boolean
        Units = Trim(UCase(Units))
        ConvertTemperatureDegC = False
        If Units.EndsWith("C") Or Units.EndsWith("IUS") Then
            ConvertedValue = Value
            ConvertTemperatureDegC = True
        ElseIf Units.EndsWith("F") Or Units.EndsWith("T") Then
            If ToFrom = EnumToFrom.tfFromUnits Then
                ConvertedValue = (Value - 32) * 5 / 9
            Else
                ConvertedValue = (Value * 9 / 5) + 32
            End If
            ConvertTemperatureDegC = True
        ElseIf Units.EndsWith("K") Or Units.EndsWith("VIN") Then
            If ToFrom = EnumToFrom.tfFromUnits Then
                ConvertedValue = (Value - DEG_C_TO_K)
            Else
                ConvertedValue = (Value + DEG_C_TO_K)
            End If
            ConvertTemperatureDegC = True
        End If
    End Function

    ''' <summary>
    ''' A unit prefix of KPA, PSI or BAR sets the factor to kPa, and a trailing "G" marks gauge; for
    ''' example, "psig" gives 6.8948 and gauge, and "kPaA" gives 1 and absolute. An unknown prefix
    ''' returns False with Scale reset to 1, although IsGauge is still set from the ending.
    ''' </summary>
    Private Function GetScaleTokPa(ByVal Units As String, ByRef Scale As Double, ByRef IsGauge As Boolean) As Boolean
        Scale = 0
        IsGauge = False
        Units = Trim(UCase(Units))
        If Units.StartsWith("KPA") Then
            Scale = 1
        ElseIf Units.StartsWith("PSI") Then
            Scale = SCALE_KPA_PER_PSI
        ElseIf Units.StartsWith("BAR") Then
            Scale = SCALE_KPA_PER_BAR
        End If
        IsGauge = Units.EndsWith("G")
        If Not (Scale = 0) Then Return True

        Scale = 1
        Return False

    End Function

    ''' <summary>
    ''' Direction flag for ConvertTemperatureDegC: tfFromUnits converts a value in the named unit
    ''' into Celsius, and tfToUnits converts Celsius into the named unit.
    ''' </summary>
    Private Enum EnumToFrom
        tfToUnits = 0       '   to temporary scale
        tfFromUnits = 1     '   from scale to temporary scale
    End Enum

#End Region

#End Region

#Region " Get auxillary list of reference instruments "

    ''' <summary>
    ''' Reads the instrument lists from PathCalRefInstruments, an INI-style file. A line starting
    ''' "[PRE" begins pressure entries, "[TEMP" begins temperature entries, any other bracket line
    ''' stops collecting, and blank lines and lines starting ";" are skipped. A missing file is
    ''' first created from the embedded CalRefInstruments resource. Entries are appended to the
    ''' arrays the caller passes in.
    ''' </summary>
    Public Sub GetCalRefInstruments(ByRef PressureInstruments() As String, ByRef TemperatureInstruments() As String)
        Const PRESSURE_INSTRUMENTS = "PRE"    'start of header for pre
        Const TEMPERATURE_INSTRUMENTS = "TEMP" 'start of header for temp

        Dim mode As String = ""
        Dim lines() As String = {}
        Dim i As Integer, strLine As String

        ' When the file is missing, both arrays are emptied and the default file written. A write
        ' failure is ignored, and the lists then stay empty.
        If Not FileExists(PathCalRefInstruments) Then
            ReDim PressureInstruments(-1)
            ReDim TemperatureInstruments(-1)

            Try
                File.WriteAllText(PathCalRefInstruments, My.Resources.CalRefInstruments)
            Catch ex As Exception

            End Try

        End If

        If FileExists(PathCalRefInstruments) Then

            Try
                ' A read failure is swallowed, leaving lines empty so nothing is added.
                lines = File.ReadAllLines(PathCalRefInstruments)
            Catch ex As Exception
            End Try

            If lines.Length > 0 Then

                For i = 0 To lines.Length - 1
                    strLine = Trim(lines(i))
                    If (strLine = "") Then Continue For
                    If strLine.StartsWith(";") Then Continue For

                    If strLine.StartsWith("[") Then
                        ' Header matching is case-insensitive because the line is upper-cased
                        ' first; for example, "[Pressure]" starts pressure mode.
                        strLine = strLine.ToUpper
                        If strLine.StartsWith("[" & PRESSURE_INSTRUMENTS) Then
                            mode = "P"
                        ElseIf strLine.StartsWith("[" & TEMPERATURE_INSTRUMENTS) Then
                            mode = "T"
                        Else
                            mode = ""
                        End If
                        Continue For
                    End If

                    If mode = "P" Then
                        AppendText(PressureInstruments, strLine, False)
                    ElseIf mode = "T" Then
                        AppendText(TemperatureInstruments, strLine, False)
                    End If
                Next
            End If
        End If
    End Sub
#End Region

#Region " Return path to calibration file based on serial number and current data if calibration recovery file"


    ''' <summary>
    ''' Names the recovery file PathRecentDownloads\CalSession_&lt;serial&gt;_&lt;yyyyMMdd&gt;.cal,
    ''' giving one file per meter per day. Returns "" when there is no GasMeter, which turns
    ''' recovery writes off when the result is assigned to PathCalRecovery.
    ''' </summary>
    Public Function ReturnPathCalibrationRecovery() As String
        If GasMeter IsNot Nothing Then
            Return String.Format(PathRecentDownloads & "\CalSession_{0}_{1}.cal", GasMeter.SerialNumber, Format(Now, "yyyyMMdd"))
        Else
            Return ""   '   do nothing, dump or save the file in the current calibration directory?
        End If
    End Function
#End Region

End Module
