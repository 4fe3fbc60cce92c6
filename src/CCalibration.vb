Imports System.IO
Public Class CCalibration

    ''' <summary>
    ''' Written as the first Single of every binary calibration file. OpenFromFile compares the
    ''' first Single it reads against this value and returns -10 when they differ, so changing it
    ''' makes every existing file unreadable.
    ''' </summary>
    Private CALFILE_SIGNATURE As Single = 7.853
    ''' <summary>
    ''' Format versions, compared against the version Single read from the file. They decide which
    ''' optional fields OpenFromFile reads. A fields from A onward: Fpv/CF/fP/fT/CorrectedVolume,
    ''' the calibration CF and the unit list. B adds ScaleIndexPulse. C adds the three fixed
    ''' temperature/pressure flags. D adds MeterIndexText.
    ''' </summary>
    Private CALFILE_VER_A As Single = 1.1
    Private CALFILE_VER_B As Single = 1.2
    Private CALFILE_VER_C As Single = 1.3
    Private CALFILE_VER_D As Single = 1.4
    ''' <summary>
    ''' Version stamped into every file written by SaveToFile and ExportToTextFile. A new version
    ''' constant must be added, and this one moved to it, whenever SaveToFile gains a field, so that
    ''' OpenFromFile can still read older files.
    ''' </summary>
    Private CALFILE_VER_CURRENT As Single = CALFILE_VER_D


    ''' <summary>
    ''' Meter readings taken on arrival at, or departure from, the site. Pressure, Temperature, Fpv,
    ''' CF and CorrectedVolume are nullable. SaveToFile writes an absent value as -9999, so after a
    ''' reload these fields hold -9999 rather than Nothing.
    ''' </summary>
    <Serializable()>
    Structure CalibArrivalDepartReading
        Dim Corrected As Double
        Dim Uncorrected As Double
        Dim MeterIndex As Double
        Dim MeterIndexText As String
        Dim Pressure As Nullable(Of Double)
        Dim Temperature As Nullable(Of Double)
        Dim Examiner As String
        Dim Comments As String
        Dim IsConducted As Boolean
        '
        Dim SpecificGravity As Double
        Dim CarbonDioxide As Double
        Dim Nitrogen As Double
        '
        Dim Fpv As Nullable(Of Double)
        Dim CF As Nullable(Of Double)
        Dim fT As Double
        Dim fP As Double
        Dim CorrectedVolume As Nullable(Of Double)
        Dim IsSnapshotTaken As Boolean
    End Structure

    ''' <summary>
    ''' One volumetric test run on arrival or departure. ErrorValue's sign drives the report
    ''' wording: a positive value is shown as "Fast", a negative one as "Slow", and zero gets no
    ''' suffix.
    ''' </summary>
    Structure CalibArrivalDepartVolTest
        Dim Ref_Temp As Double
        Dim Ref_Pressure As Double
        Dim Uncorrected As Double
        Dim Corrected As Double
        Dim Temperature As Double
        Dim Pressure As Double
        Dim ErrorValue As Double
        Dim FPVFactor As Nullable(Of Double)
        Dim TrueVolume As Double
        Dim IsConducted As Boolean
        Dim CF As Nullable(Of Double)
        Dim InitCorrected As Double
        Dim InitUncorrected As Double

    End Structure


    ''' <summary>
    ''' Everything measured during the calibration visit. PressureTestPoints is not written by
    ''' SaveToFile.
    ''' </summary>
    Structure CalibCalibration
        Dim Arrival As CCalibration.CalibArrivalDepartVolTest
        Dim Departure As CCalibration.CalibArrivalDepartVolTest
        Dim PressureTest As CalibPreTest
        Dim TemperatureTest As CalibPreTest
        Dim PressureCalib As CalibPointsCalibration
        Dim TemperatureCalib As CalibPointsCalibration
        Dim AuxPressureCalib As CalibPointsCalibration
        Dim CaseTemperatureCalib As CalibPointsCalibration
        Dim IsConducted As Boolean
        Dim PressureInstrument As String
        Dim TemperatureInstrument As String
        Dim AmbientTemperature As Double
        Dim AmbientPressure As Double
        Dim PressureMax As Double
        Dim PressureTestPoints() As Double
    End Structure

    ''' <summary>
    ''' Parallel arrays: index i of DeviceReadings, RefSensorReadings, ErrorValuesGauge and
    ''' ErrorValuesAbsolute describe the same test point. A value of -9999 in an error array marks a
    ''' point with no error, which the exports print as blank. ErrorValuesAbsolute is not part of
    ''' the binary file.
    ''' </summary>
    Structure CalibPreTest
        Dim DeviceReadings() As Double
        Dim RefSensorReadings() As Double
        Dim ErrorValuesGauge() As Double
        Dim ErrorValuesAbsolute() As Double
        Dim MaxError As Double
        Dim IsConducted As Boolean
    End Structure

    ''' <summary>
    ''' SaveToFile always writes exactly two Points, padding a shorter or missing array with zeros.
    ''' OpenFromFile always rebuilds a two-element array.
    ''' </summary>
    Structure CalibPointsCalibration
        Dim Points() As Double
        Dim IsConducted As Boolean
    End Structure

    Structure CalibSensorsBase
        Dim BaseTemperature As Double
        Dim BasePressure As Double
        Dim AtmPressureOffset As Double
        Dim IsPressureAbsolute As Boolean
    End Structure

    ''' <summary>
    ''' Complete state of one calibration. The constructor fills at most one of VDS3000, Inline846
    ''' or Inline845. The Unit* strings are labels appended to values in the exports; OpenFromFile
    ''' sets them to "?"-suffixed placeholders when the file predates version A. ScaleIndexPulse
    ''' equals NO_SCALE_INDEX_PULSE when no scale factor was saved.
    ''' </summary>
    Structure CalibrationData
        Dim Time As Date
        Dim Device As CVDS3000.VDSDeviceInfo
        Dim VDS3000 As CVDS3000
        Dim Inline846 As CInline846
        Dim Inline845 As CInline845
        Dim Arrival As CalibArrivalDepartReading
        Dim Departure As CalibArrivalDepartReading
        Dim Calibration As CalibCalibration
        Dim IsConducted As Boolean
        Dim Sensors As CalibSensorsBase
        'base units
        Dim UnitPressureDevice As String
        Dim UnitPressureDeviceBase As String
        Dim UnitPressureReference As String
        Dim UnitTemperatureDevice As String
        Dim UnitTemperatureReference As String
        Dim UnitVolumeDevice As String
        Dim FixedTempPressKnown As Boolean
        Dim FixedTemperature As Boolean
        Dim FixedPressure As Boolean
        'inline
        Dim ScaleIndexPulse As Single
        Dim VolumeIsInteger As Boolean
    End Structure

    ''' <summary>
    ''' Single shared state: the constructors and OpenFromFile fill it, and SaveToFile,
    ''' ExportToTextFile and GenerateReport only read it. SaveToFile and WriteString can still alter
    ''' fields while normalising them.
    ''' </summary>
    Public Data As CalibrationData

    ''' <summary>
    ''' Builds a calibration for a live meter. It resets the record, blanks the unit labels, then
    ''' stores the meter in the field matching its DeviceType and copies the device info from
    ''' VDSSettings. A meter of any other type leaves all three device fields empty, and SaveToFile
    ''' then returns -1.
    ''' </summary>
    Friend Sub New(ByRef GM As IGasMeter)
        Call InitCalibration()
        With Data
            .UnitPressureDevice = ""
            .UnitPressureDeviceBase = ""
            .UnitPressureReference = ""
            .UnitTemperatureDevice = ""
            .UnitTemperatureReference = ""
            .UnitVolumeDevice = ""

            ' With no meter there is nothing to bind, so the instance keeps empty unit labels and
            ' no device object.
            If GM Is Nothing Then Exit Sub
            If GM.DeviceType = EnumGasMeterDeviceTypeConstants.VDS3000 Then
                .VDS3000 = GM
                .Device = VDSSettings.Device
                .VolumeIsInteger = False
            ElseIf GM.DeviceType = EnumGasMeterDeviceTypeConstants.Inline846 Then
                .Inline846 = GM
                .Device = VDSSettings.Device
                ' Inline meters also pass the device record to GetDeviceInfo after the VDSSettings
                ' copy, and they count volume in whole units (VolumeIsInteger True), unlike the
                ' VDS3000.
                .Inline846.GetDeviceInfo(.Device)
                .VolumeIsInteger = True
            ElseIf GM.DeviceType = EnumGasMeterDeviceTypeConstants.Inline845 Then
                .Inline845 = GM
                .Device = VDSSettings.Device
                .Inline845.GetDeviceInfo(.Device)
                .VolumeIsInteger = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Loads a calibration from a saved binary file. The device fields are cleared and Device is
    ''' seeded from VDSSettings before OpenFromFile overwrites the saved parts. OpenFromFile's
    ''' result is not returned. Because no device object is set, SaveToFile on this instance returns
    ''' -1.
    ''' </summary>
    Sub New(ByVal CalibrationFile As String)
        Call InitCalibration()
        With Data
            .VDS3000 = Nothing
            .Inline845 = Nothing
            .Inline846 = Nothing
            .Device = VDSSettings.Device
        End With
        Call OpenFromFile(CalibrationFile)
    End Sub

    ''' <summary>
    ''' Clears the reading and calibration blocks back to default values (all arrays Nothing, flags
    ''' False) and stamps the current time. Both constructors call it first, so every later step
    ''' starts from empty state.
    ''' </summary>
    Private Sub InitCalibration()
        With Data
            .Arrival = Nothing
            .Departure = Nothing
            .Calibration = Nothing
            .IsConducted = False
            .Time = Now()
        End With
    End Sub

    ''' <summary>
    ''' Writes a sectioned key=value text report of the current data. Each AppendText call adds one
    ''' line to tmp, and the lines are joined with CRLF and written by SaveToDisk. Returns -1 when
    ''' IsRunningOk returns False or the save fails, otherwise 1.
    ''' </summary>
    Public Function ExportToTextFile(ByVal Filename As String) As Integer

        Dim tmp() As String = {}

        If IsRunningOk() = False Then Return -1
        ' From here a failing statement is skipped and the next one runs. A bad field therefore
        ' drops only its own line, not the whole report.
        On Error Resume Next

        Dim tmpS As Date
        Dim num As Integer

        tmpS = Now()

        '------------------ file identification -----------------------
        AppendText(tmp, "[Report]", True)
        AppendText(tmp, "Type=Calibration", True)
        AppendText(tmp, "Version=" & CALFILE_VER_CURRENT, True)
        AppendText(tmp, "Date=" & Format(tmpS, "yyyy-MM-dd"), True)
        AppendText(tmp, "Time=" & Format(tmpS, "HH:mm:ss"), True)
        AppendText(tmp, "GeneratedBy=GasExplorer (" & ReturnAppVersionText("v", True, False) & ")", True)
        ' The arrival examiner stands for the whole report; the departure examiner is not
        ' exported.
        AppendText(tmp, "Examiner=" & Data.Arrival.Examiner, True)
        AppendText(tmp, "", True)

        'site section 
        Dim site As CVDS3000.VDSSiteInfo
        ' Site and meter details come from the global VDSSettings, not from Data.Device. For a
        ' file loaded from disk they can therefore differ from what was saved.
        site = VDSSettings.Device.Site
        AppendText(tmp, "[Site]", True)
        ' GetString turns a Nothing field into an empty value, so the key is still written.
        AppendText(tmp, "Client=" & GetString(site.Client), True)
        AppendText(tmp, "SiteName=" & GetString(site.SiteName), True)
        AppendText(tmp, "MIRN=" & GetString(site.SiteCode), True)
        AppendText(tmp, "Address=" & GetString(site.Street), True)
        AppendText(tmp, "State=" & GetString(site.State), True)
        AppendText(tmp, "City=" & GetString(site.City), True)
        AppendText(tmp, "Country=" & GetString(site.Country), True)
        AppendText(tmp, "InstallDate=" & Format(site.InstallationDate, "yyyy-MM-dd HH:mm:ss"), True)
        AppendText(tmp, "", True)

        'meter section
        AppendText(tmp, "[Meter]", True)
        AppendText(tmp, "Model=" & VDSSettings.Device.Title, True)
        AppendText(tmp, "SerialNumber=" & VDSSettings.Device.SerialNo, True)

        With VDSSettings.Device.Meter
            AppendText(tmp, "MeterNumber=" & .MeterNumber, True)
            AppendText(tmp, "MeterType=" & .MeterType, True)
            AppendText(tmp, "Telemetry=" & .Telemetry, True)
        End With

        'inline section
        AppendText(tmp, "IndexPulseScaleFactor=" & Data.ScaleIndexPulse, True)
        AppendText(tmp, "", True)

        AppendText(tmp, "[Operations Completed]", True)
        AppendText(tmp, "Calibration=" & IIf(Data.Calibration.IsConducted, "Yes", "No"), True)
        AppendText(tmp, "", True)

        '------------------ calibration section -----------------------
        With Data
            AppendText(tmp, "[Calibration]", True)
            AppendText(tmp, "PressureTester=" & .Calibration.PressureInstrument, True)
            AppendText(tmp, "TemperatureTester=" & .Calibration.TemperatureInstrument, True)
            AppendText(tmp, "AtmosphericPressure=" & Data.Calibration.AmbientPressure & " " & .UnitPressureReference, True)
            AppendText(tmp, "AmbientTemperature=" & Data.Calibration.AmbientTemperature & " " & .UnitTemperatureReference, True)
            AppendText(tmp, "", True)
        End With

        '------------------ arrival readings -----------------------
        AppendText(tmp, "[Arrival Readings]", True)
        AppendText(tmp, "CorrectedReading=" & Data.Arrival.Corrected.ToString & " " & Data.UnitVolumeDevice, True)
        AppendText(tmp, "UncorrectedReading=" & Data.Arrival.Uncorrected.ToString & " " & Data.UnitVolumeDevice, True)
        AppendText(tmp, "MeterIndex=" & Data.Arrival.MeterIndexText, True)
        ' When FixedTempPressKnown is set (files of version C or later, or live data), a suffix
        ' says whether pressure was entered by hand. For example, FixedPressure True gives "
        ' (MANUAL)" and False gives " (AUTO)"; with the flag unknown, no suffix is added.
        AppendText(tmp, "InstrumentPressure=" & FormatPressure(Data.Arrival.Pressure, Data.UnitPressureDevice, Data.UnitPressureReference, "0.0##") & IIf(Data.FixedTempPressKnown, " (" & IIf(Data.FixedPressure, "MANUAL", "AUTO") & ")", ""), True)
        AppendText(tmp, "InstrumentTemperature=" & FormatTemperature(Data.Arrival.Temperature, Data.UnitTemperatureDevice, "", "0.0##") & IIf(Data.FixedTempPressKnown, " (" & IIf(Data.FixedTemperature, "MANUAL", "AUTO") & ")", ""), True)
        AppendText(tmp, "CorrectionFactor=" & Format(Data.Arrival.CF, "0.0000"), True)
        AppendText(tmp, "ArrivalComments=" & Data.Arrival.Comments, True)
        AppendText(tmp, "", True)

        '------------------ arrival volumtric test -----------------------
        AppendText(tmp, "[Arrival Volumetric Test]", True)
        AppendText(tmp, "UncorrectedCounts=" & FormatVolume(Data.Calibration.Arrival.Uncorrected, Data.UnitVolumeDevice, "0.0000"), True)
        AppendText(tmp, "CorrectedCounts=" & FormatVolume(Data.Calibration.Arrival.Corrected, Data.UnitVolumeDevice, "0.0000"), True)
        AppendText(tmp, "ReferencePressure=" & FormatPressure(Data.Calibration.Arrival.Ref_Pressure, Data.UnitPressureReference, "", "0.000000"), True)
        AppendText(tmp, "ReferenceTemperature=" & FormatTemperature(Data.Calibration.Arrival.Ref_Temp, Data.UnitTemperatureReference, "", "0.000000"), True)
        AppendText(tmp, "InstrumentPressure=" & FormatPressure(Data.Calibration.Arrival.Pressure, Data.UnitPressureReference, "", "0.000000"), True)
        AppendText(tmp, "InstrumentTemperature=" & FormatTemperature(Data.Calibration.Arrival.Temperature, Data.UnitTemperatureReference, "", "0.000000"), True)
        AppendText(tmp, "FPV_Factor=" & Format(Data.Calibration.Arrival.FPVFactor, "0.0000"), True)
        AppendText(tmp, "TrueVolume=" & FormatVolume(Data.Calibration.Arrival.TrueVolume, Data.UnitVolumeDevice, "0.0000"), True)
        ' The sign is moved into a word. For example, ErrorValue -0.25 prints "Error=0.250% Slow",
        ' 1.5 prints "1.500% Fast", and 0 prints "0.000%".
        AppendText(tmp, "Error=" & Format(Math.Abs(Data.Calibration.Arrival.ErrorValue), "0.000") & "%" & If(Data.Calibration.Arrival.ErrorValue > 0, " Fast", If(Data.Calibration.Arrival.ErrorValue = 0, "", " Slow")), True)
        AppendText(tmp, "", True)

        '------------------ pressure sensor test -----------------------
        Dim TestData As CalibPreTest
        With Data.Calibration.PressureTest
            ' The section is only emitted for a conducted test whose arrays are present.
            If .IsConducted Then
                TestData = Data.Calibration.PressureTest
                If Not TestData.DeviceReadings Is Nothing Then
                    num = (TestData.DeviceReadings.Length)
                    ' The gauge-error and reference arrays must have as many entries as the device
                    ' readings. Otherwise the whole section is left out rather than indexing past
                    ' an array's end.
                    If TestData.ErrorValuesGauge.Length = num And TestData.RefSensorReadings.Length = num Then

                        AppendText(tmp, "[Pressure Transducer]", True)
                        ' Keys are numbered from 1 while the arrays start at 0. For example,
                        ' Reference_1 is RefSensorReadings(0).
                        For i As Integer = 1 To TestData.DeviceReadings.Length

                            AppendText(tmp, "Reference_" & i & "=" & FormatPressure(TestData.RefSensorReadings(i - 1), Data.UnitPressureReference, "", Nothing), True)
                            AppendText(tmp, "Instrument_" & i & "=" & FormatPressure(TestData.DeviceReadings(i - 1), Data.UnitPressureDevice, Data.UnitPressureReference, Nothing), True)
                            ' A -9999 error, the no-error marker, prints as an empty value.
                            AppendText(tmp, "ErrorGauge%_" & i & "=" & IIf(TestData.ErrorValuesGauge(i - 1).ToString = "-9999", "", Format(TestData.ErrorValuesGauge(i - 1), "0.00")), True)
                            ' ErrorValuesAbsolute is not carried by the binary file, so it can be
                            ' Nothing here; the value is then left blank.
                            AppendText(tmp, "ErrorAbsolute%_" & i & "=" & If(TestData.ErrorValuesAbsolute Is Nothing, "", IIf(TestData.ErrorValuesAbsolute(i - 1).ToString = "-9999", "", Format(TestData.ErrorValuesAbsolute(i - 1), "0.00"))), True)
                        Next
                        AppendText(tmp, "", True)

                    End If
                End If
            End If
        End With

        '------------------ temperature reversing switch test -----------------------
        With Data.Calibration.TemperatureTest
            If .IsConducted Then
                TestData = Data.Calibration.TemperatureTest
                If Not TestData.DeviceReadings Is Nothing Then
                    ' Only the first reference/instrument pair of the temperature test is
                    ' reported.
                    If TestData.DeviceReadings.Length > 0 Then
                        AppendText(tmp, "[Temperature Transducer]", True)
                        AppendText(tmp, "Reference=" & FormatTemperature(TestData.RefSensorReadings(0), Data.UnitTemperatureReference, "", Nothing), True)
                        AppendText(tmp, "Instrument=" & FormatTemperature(TestData.DeviceReadings(0), Data.UnitTemperatureDevice, Data.UnitTemperatureReference, Nothing), True)
                        AppendText(tmp, "", True)
                    End If
                End If
            End If
        End With

        AppendText(tmp, "[Departure Volumetric Test]", True)
        AppendText(tmp, "UncorrectedCounts=" & Data.Calibration.Departure.Uncorrected.ToString & " " & Data.UnitVolumeDevice, True)
        AppendText(tmp, "CorrectedCounts=" & Data.Calibration.Departure.Corrected.ToString & " " & Data.UnitVolumeDevice, True)
        AppendText(tmp, "ReferencePressure=" & FormatPressure(Data.Calibration.Departure.Ref_Pressure, Data.UnitPressureReference, "", "0.00000"), True)
        AppendText(tmp, "ReferenceTemperature=" & FormatTemperature(Data.Calibration.Departure.Ref_Temp, Data.UnitTemperatureReference, "", "0.00000"), True)
        AppendText(tmp, "InstrumentPressure=" & FormatPressure(Data.Calibration.Departure.Pressure, Data.UnitPressureReference, "", "0.00000"), True)
        AppendText(tmp, "InstrumentTemperature=" & FormatTemperature(Data.Calibration.Departure.Temperature, Data.UnitTemperatureReference, "", "0.00000"), True)
        AppendText(tmp, "FPV_Factor=" & Format(Data.Calibration.Departure.FPVFactor, "0.0000"), True)
        AppendText(tmp, "TrueVolume=" & FormatVolume(Data.Calibration.Departure.TrueVolume, Data.UnitVolumeDevice, "0.0000"), True)
        AppendText(tmp, "Error=" & Format(Math.Abs(Data.Calibration.Departure.ErrorValue), "0.000") & "%" & If(Data.Calibration.Departure.ErrorValue > 0, " Fast", If(Data.Calibration.Departure.ErrorValue = 0, "", " Slow")), True)
        AppendText(tmp, "", True)

        AppendText(tmp, "[Departure Readings]", True)
        AppendText(tmp, "CorrectedReading=" & FormatVolume(Data.Departure.Corrected, Data.UnitVolumeDevice, Nothing), True)
        AppendText(tmp, "UncorrectedReading=" & FormatVolume(Data.Departure.Uncorrected, Data.UnitVolumeDevice, Nothing), True)
        AppendText(tmp, "MeterIndex=" & Data.Departure.MeterIndexText, True)
        AppendText(tmp, "InstrumentPressure=" & FormatPressure(Data.Departure.Pressure, Data.UnitPressureDevice, Data.UnitPressureReference, "0.00000"), True)
        AppendText(tmp, "InstrumentTemperature=" & FormatTemperature(Data.Departure.Temperature, Data.UnitTemperatureDevice, Data.UnitTemperatureReference, "0.00000"), True)
        AppendText(tmp, "CorrectionFactor=" & Format(Data.Departure.CF, "0.0000"), True)
        AppendText(tmp, "DepartureComments=" & Data.Departure.Comments, True)
        AppendText(tmp, "", True)

        ' The report is written in one piece only after every line is built, so a failed save
        ' leaves no partial report from this call.
        If SaveToDisk(Filename, Join(tmp, vbCrLf), "") = False Then
            Return -1
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Serialises Data into the binary calibration format and saves it with SaveToDisk. Returns 1
    ''' on success, and -1 when no device object is bound or the save fails. The write order here
    ''' must match OpenFromFile read for read, because the file has no field tags.
    ''' </summary>
    Public Function SaveToFile(ByVal Filename As String) As Integer

        Dim ret As Integer
        Dim i As Integer
        Dim memStream As MemoryStream
        Dim bw As BinaryWriter
        Dim st As String
        Dim Corrections As String

        With Data
            ' Only an instance bound to a meter can be saved.
            If .VDS3000 Is Nothing And .Inline846 Is Nothing And .Inline845 Is Nothing Then Return -1
        End With
        ' Any failing write is skipped and writing continues, so an error produces a file with
        ' fields missing from that point rather than an exception.
        On Error Resume Next

        ' The whole file is built in memory first, so the disk is touched once with the finished
        ' buffer.
        memStream = New MemoryStream()
        ' BinaryWriter prefixes each string with its length, which is how ReadString later knows
        ' where every field ends.
        bw = New BinaryWriter(memStream, AscEncoding)

        With Data
            bw.Write(CALFILE_SIGNATURE)
            bw.Write(CALFILE_VER_CURRENT)
            ' The time is stored as text; OpenFromFile parses it back with
            ' CVDS3000.GetDateFromString.
            st = CVDS3000.ConvDateTimeToString(.Time, "/")
            bw.Write(st)
            bw.Write(.IsConducted)
            'device

            With Data.Device
                ' WriteString never writes Nothing or an empty string. An empty value is stored as
                ' a single space, so these fields reload as " ".
                WriteString(.Title, bw, "")
                WriteString(.FirmwareVersion, bw, "")
                WriteString(.SerialNo, bw, "")
            End With
            With Data.Device.Site
                ' Site name and client share one string, separated by Chr(1). OpenFromFile splits
                ' on the same character and sets Client only when a second part exists.
                st = .SiteName & Chr(1) & .Client
                WriteString(st, bw, "")
                WriteString(.SiteCode, bw, "")
                WriteString(.Street, bw, "")
                WriteString(.State, bw, "")
                WriteString(.City, bw, "")
                WriteString(.Country, bw, "")
            End With
            With Data.Device.Meter
                WriteString(.IndexType, bw, "")
                WriteString(.InlineSerial, bw, "")
                WriteString(.MeterNumber, bw, "")
                WriteString(.MeterType, bw, "")
                WriteString(.PulsesPerRev, bw, "")
                WriteString(.Telemetry, bw, "")
            End With

            '
            With Data.Arrival
                bw.Write(.IsConducted)
                WriteString(.Comments, bw, "")
                bw.Write(.Corrected)
                ' CF is written here and again in the correction group below. OpenFromFile reads
                ' both positions, and for version A or later the second read replaces the first.
                WriteDouble(.CF, bw)
                WriteString(.Examiner, bw, "")
                bw.Write(.MeterIndex)
                WriteString(.MeterIndexText, bw, "")
                ' WriteDouble stores a missing nullable as -9999, and because it takes the value
                ' ByRef, the field in Data becomes -9999 too.
                WriteDouble(.Pressure, bw)
                WriteDouble(.Temperature, bw)
                bw.Write(.Uncorrected)

                WriteDouble(.Fpv, bw)
                WriteDouble(.CF, bw)
                bw.Write(.fP)
                bw.Write(.fT)
                WriteDouble(.CorrectedVolume, bw)

            End With

            With Data.Departure
                bw.Write(.IsConducted)
                WriteString(.Comments, bw, "")
                bw.Write(.Corrected)
                WriteDouble(.CF, bw)
                WriteString(.Examiner, bw, "")
                bw.Write(.MeterIndex)
                WriteString(.MeterIndexText, bw, "")
                WriteDouble(.Pressure, bw)
                WriteDouble(.Temperature, bw)
                bw.Write(.Uncorrected)

                WriteDouble(.Fpv, bw)
                WriteDouble(.CF, bw)
                bw.Write(.fP)
                bw.Write(.fT)
                WriteDouble(.CorrectedVolume, bw)
            End With

            '
            With Data.Calibration
                ' Header of the calibration block; the ambient values and instrument names feed
                ' the exports' calibration sections.
                bw.Write(.IsConducted)
                bw.Write(.AmbientPressure)
                bw.Write(.AmbientTemperature)
                WriteString(.PressureInstrument, bw, "")
                bw.Write(.PressureMax)
                WriteString(.TemperatureInstrument, bw, "")
            End With

            With Data.Calibration.Arrival
                bw.Write(.IsConducted)
                bw.Write(.Corrected)
                bw.Write(.ErrorValue)
                WriteDouble(.FPVFactor, bw)
                bw.Write(.Pressure)
                bw.Write(.Ref_Pressure)
                bw.Write(.Ref_Temp)
                bw.Write(.Temperature)
                bw.Write(.TrueVolume)
                bw.Write(.Uncorrected)
                WriteDouble(.CF, bw)
            End With

            With Data.Calibration.Departure
                bw.Write(.IsConducted)
                bw.Write(.Corrected)
                bw.Write(.ErrorValue)
                WriteDouble(.FPVFactor, bw)
                bw.Write(.Pressure)
                bw.Write(.Ref_Pressure)
                bw.Write(.Ref_Temp)
                bw.Write(.Temperature)
                bw.Write(.TrueVolume)
                bw.Write(.Uncorrected)
                WriteDouble(.CF, bw)
            End With

            With Data.Calibration.PressureCalib
                ' Pads Points to exactly two elements so two doubles are always written, and keeps
                ' any existing values. For example, Points = {5.0} is saved as 5.0, 0.0. The
                ' padding changes Data itself.
                If .Points Is Nothing Then ReDim .Points(1)
                If .Points.Length < 2 Then ReDim Preserve .Points(1)
                bw.Write(.IsConducted)
                bw.Write(.Points(0))
                bw.Write(.Points(1))
            End With
            With Data.Calibration.TemperatureCalib
                If .Points Is Nothing Then ReDim .Points(1)
                If .Points.Length < 2 Then ReDim Preserve .Points(1)
                bw.Write(.IsConducted)
                bw.Write(.Points(0))
                bw.Write(.Points(1))
            End With
            With Data.Calibration.CaseTemperatureCalib
                If .Points Is Nothing Then ReDim .Points(1)
                If .Points.Length < 2 Then ReDim Preserve .Points(1)
                bw.Write(.IsConducted)
                bw.Write(.Points(0))
                bw.Write(.Points(1))
            End With
            With Data.Calibration.AuxPressureCalib
                If .Points Is Nothing Then ReDim .Points(1)
                If .Points.Length < 2 Then ReDim Preserve .Points(1)
                bw.Write(.IsConducted)
                bw.Write(.Points(0))
                bw.Write(.Points(1))
            End With
            With Data.Calibration.PressureTest
                ' ReDim to -1 makes an empty array, so a missing test writes a count of 0 and no
                ' rows instead of failing on Nothing.
                If .DeviceReadings Is Nothing Then ReDim .DeviceReadings(-1)
                If .RefSensorReadings Is Nothing Then ReDim .RefSensorReadings(-1)
                If .ErrorValuesGauge Is Nothing Then ReDim .ErrorValuesGauge(-1)
                bw.Write(.IsConducted)
                bw.Write(.MaxError)
                ' Count, then one row of three doubles (device, reference, gauge error) per
                ' reading. That gives 24 bytes a row, which OpenFromFile checks against the
                ' remaining file length. Reference and gauge arrays are indexed with the device
                ' array's index.
                bw.Write(.DeviceReadings.Length)
                For i = 0 To .DeviceReadings.Length - 1
                    bw.Write(.DeviceReadings(i))
                    bw.Write(.RefSensorReadings(i))
                    bw.Write(.ErrorValuesGauge(i))
                Next
            End With

            With Data.Calibration.TemperatureTest
                ' Each temperature array is padded to at least one element, and only the row at
                ' index 0 is written after the stored count.
                If .DeviceReadings Is Nothing Then ReDim .DeviceReadings(0)
                If .DeviceReadings.Length < 1 Then ReDim Preserve .DeviceReadings(0)
                If .RefSensorReadings Is Nothing Then ReDim .RefSensorReadings(0)
                If .RefSensorReadings.Length < 1 Then ReDim Preserve .RefSensorReadings(0)
                If .ErrorValuesGauge Is Nothing Then ReDim .ErrorValuesGauge(0)
                If .ErrorValuesGauge.Length < 1 Then ReDim Preserve .ErrorValuesGauge(0)
                bw.Write(.IsConducted)
                bw.Write(.MaxError)
                bw.Write(.DeviceReadings.Length)
                For i = 0 To 0
                    bw.Write(.DeviceReadings(i))
                    bw.Write(.RefSensorReadings(i))
                    bw.Write(.ErrorValuesGauge(i))
                Next
            End With

            ' Unit labels joined with "|" in a fixed order. OpenFromFile takes elements 0 to 5 in
            ' the same order, so reordering here mislabels every value on reload.
            Corrections = Join(New String() {Data.UnitPressureDevice, Data.UnitPressureDeviceBase, Data.UnitPressureReference, Data.UnitTemperatureDevice, Data.UnitTemperatureReference, Data.UnitVolumeDevice}, "|")
            bw.Write(Corrections)

            'mod 20th June 2013. save scale individual index pulse in calibration file.
            bw.Write(Data.ScaleIndexPulse)
            ' The three fixed temperature/pressure flags; OpenFromFile reads them only for version
            ' C or later.
            bw.Write(Data.FixedTempPressKnown)
            bw.Write(Data.FixedTemperature)
            bw.Write(Data.FixedPressure)

        End With
        ' SaveToDisk receives the finished byte array. The writer and stream are closed afterwards
        ' whether or not the save worked.
        If SaveToDisk(Filename, memStream.ToArray, "") = True Then
            ret = 1
        Else
            ret = -1
        End If
        bw.Close()
        memStream.Close()

        Return ret
    End Function

    ''' <summary>
    ''' Reads a binary calibration file into Data, field by field in SaveToFile's order, with
    ''' optional fields gated on the stored version. Returns 1 on success, -1 when the file is
    ''' missing, 0 when it is empty, -10 for a wrong signature or an impossible row count, and -2
    ''' when any read fails.
    ''' </summary>
    Public Function OpenFromFile(ByVal Filename As String) As Integer
        Dim tmp As Integer
        Dim i As Integer
        ' Any exception, including reading past the end of a truncated file, jumps to ReadFailed
        ' and returns -2. Fields already assigned keep their new values.
        On Error GoTo ReadFailed
        If File.Exists(Filename) = False Then Return -1

        Dim fsF As New FileStream(Filename, FileMode.Open, FileAccess.Read)
        Dim fsB As New BinaryReader(fsF, AscEncoding)

        ' An empty file returns 0 before any read; Data is left as it was.
        If fsF.Length = 0 Then fsB.Close() : Return 0

        fsF.Position = 0
        Dim st As String
        Dim ver As Single
        Dim arr() As String
        With Data
            ' Exact Single comparison against the signature. Any other leading value, such as a
            ' text file, is rejected before any field is touched.
            If fsB.ReadSingle <> CALFILE_SIGNATURE Then fsB.Close() : Return -10
            ' Every version check below uses this value. For example, ver 1.2 reads the A and B
            ' fields but not the fixed flags (C) or MeterIndexText (D).
            ver = fsB.ReadSingle

            'device info
            st = fsB.ReadString
            ' The second argument is passed as True in this parse.
            .Time = CVDS3000.GetDateFromString(st, True)
            .IsConducted = fsB.ReadBoolean

            With Data.Device
                .Title = fsB.ReadString
                .FirmwareVersion = fsB.ReadString
                .SerialNo = fsB.ReadString
            End With
            With Data.Device.Site
                ' A string with no Chr(1) gives a one-element array, so only SiteName is set and
                ' Client keeps its earlier value.
                arr = Split(fsB.ReadString, Chr(1))
                .SiteName = arr(0)
                If arr.Length > 1 Then .Client = arr(1)
                .SiteCode = fsB.ReadString
                .Street = fsB.ReadString
                .State = fsB.ReadString
                .City = fsB.ReadString
                .Country = fsB.ReadString
            End With
            With Data.Device.Meter
                .IndexType = fsB.ReadString
                .InlineSerial = fsB.ReadString
                .MeterNumber = fsB.ReadString
                .MeterType = fsB.ReadString
                .PulsesPerRev = fsB.ReadString
                .Telemetry = fsB.ReadString
            End With

            '----------------------------arrival-----------------------
            With Data.Arrival
                .IsConducted = fsB.ReadBoolean
                .Comments = fsB.ReadString
                .Corrected = fsB.ReadDouble
                ' Nullable fields come back as plain numbers: a value saved as missing reads as
                ' -9999, not Nothing.
                .CF = fsB.ReadDouble
                .Examiner = fsB.ReadString
                .MeterIndex = fsB.ReadDouble
                ' Files before version D hold no index text, so it is rebuilt from the numeric
                ' index. For example, 12345 becomes "12345".
                If ver >= CALFILE_VER_D Then
                    .MeterIndexText = fsB.ReadString
                Else
                    .MeterIndexText = .MeterIndex.ToString
                End If
                .Pressure = fsB.ReadDouble
                .Temperature = fsB.ReadDouble
                .Uncorrected = fsB.ReadDouble
                ' These five doubles exist only from version A. For older files they keep their
                ' earlier values, and CF keeps the one read just above.
                If ver >= CALFILE_VER_A Then
                    .Fpv = fsB.ReadDouble
                    .CF = fsB.ReadDouble
                    .fP = fsB.ReadDouble
                    .fT = fsB.ReadDouble
                    .CorrectedVolume = fsB.ReadDouble
                End If
            End With
            '----------------------------departure-----------------------
            With Data.Departure
                .IsConducted = fsB.ReadBoolean
                .Comments = fsB.ReadString
                .Corrected = fsB.ReadDouble
                .CF = fsB.ReadDouble
                .Examiner = fsB.ReadString
                .MeterIndex = fsB.ReadDouble
                If ver >= CALFILE_VER_D Then
                    .MeterIndexText = fsB.ReadString
                Else
                    .MeterIndexText = .MeterIndex.ToString
                End If
                .Pressure = fsB.ReadDouble
                .Temperature = fsB.ReadDouble
                .Uncorrected = fsB.ReadDouble
                If ver >= CALFILE_VER_A Then
                    .Fpv = fsB.ReadDouble
                    .CF = fsB.ReadDouble
                    .fP = fsB.ReadDouble
                    .fT = fsB.ReadDouble
                    .CorrectedVolume = fsB.ReadDouble
                End If
            End With


            With Data.Calibration
                .IsConducted = fsB.ReadBoolean
                .AmbientPressure = fsB.ReadDouble
                .AmbientTemperature = fsB.ReadDouble
                .PressureInstrument = fsB.ReadString
                .PressureMax = fsB.ReadDouble
                .TemperatureInstrument = fsB.ReadString
            End With

            With Data.Calibration.Arrival
                .IsConducted = fsB.ReadBoolean
                .Corrected = fsB.ReadDouble
                .ErrorValue = fsB.ReadDouble
                ' As with the readings, a missing FPV factor returns as -9999.
                .FPVFactor = fsB.ReadDouble
                .Pressure = fsB.ReadDouble
                .Ref_Pressure = fsB.ReadDouble
                .Ref_Temp = fsB.ReadDouble
                .Temperature = fsB.ReadDouble
                .TrueVolume = fsB.ReadDouble
                .Uncorrected = fsB.ReadDouble
                If ver >= CALFILE_VER_A Then
                    .CF = fsB.ReadDouble
                End If
            End With

            With Data.Calibration.Departure
                .IsConducted = fsB.ReadBoolean
                .Corrected = fsB.ReadDouble
                .ErrorValue = fsB.ReadDouble
                .FPVFactor = fsB.ReadDouble
                .Pressure = fsB.ReadDouble
                .Ref_Pressure = fsB.ReadDouble
                .Ref_Temp = fsB.ReadDouble
                .Temperature = fsB.ReadDouble
                .TrueVolume = fsB.ReadDouble
                .Uncorrected = fsB.ReadDouble
                If ver >= CALFILE_VER_A Then
                    .CF = fsB.ReadDouble
                End If
            End With
            With Data.Calibration.PressureCalib
                ' A fresh two-element array is allocated before the two stored points are read,
                ' matching the fixed pair SaveToFile writes.
                ReDim .Points(1)
                .IsConducted = fsB.ReadBoolean
                .Points(0) = fsB.ReadDouble
                .Points(1) = fsB.ReadDouble
            End With
            With Data.Calibration.TemperatureCalib
                ReDim .Points(1)
                .IsConducted = fsB.ReadBoolean
                .Points(0) = fsB.ReadDouble
                .Points(1) = fsB.ReadDouble
            End With
            With Data.Calibration.CaseTemperatureCalib
                ReDim .Points(1)
                .IsConducted = fsB.ReadBoolean
                .Points(0) = fsB.ReadDouble
                .Points(1) = fsB.ReadDouble
            End With
            With Data.Calibration.AuxPressureCalib
                ReDim .Points(1)
                .IsConducted = fsB.ReadBoolean
                .Points(0) = fsB.ReadDouble
                .Points(1) = fsB.ReadDouble
            End With

            With Data.Calibration.PressureTest
                .IsConducted = fsB.ReadBoolean
                .MaxError = fsB.ReadDouble
                tmp = fsB.ReadInt32
                ' Each row is three 8-byte doubles (24 bytes), so a count larger than the
                ' remaining bytes divided by 24 cannot be genuine. For example, with 100 bytes
                ' left at most 4 rows pass. This stops a corrupt count from allocating huge
                ' arrays.
                If tmp < 0 OrElse tmp > (fsF.Length - fsF.Position) \ 24 Then
                    fsB.Close()
                    Return -10
                End If
                ' A count of 0 gives ReDim to -1, which makes empty arrays, and the loop is
                ' skipped.
                ReDim .DeviceReadings(tmp - 1)
                ReDim .RefSensorReadings(tmp - 1)
                ReDim .ErrorValuesGauge(tmp - 1)
                For i = 0 To tmp - 1
                    .DeviceReadings(i) = fsB.ReadDouble
                    .RefSensorReadings(i) = fsB.ReadDouble
                    .ErrorValuesGauge(i) = fsB.ReadDouble
                Next
            End With

            With Data.Calibration.TemperatureTest
                .IsConducted = fsB.ReadBoolean
                .MaxError = fsB.ReadDouble
                tmp = fsB.ReadInt32
                If tmp < 0 OrElse tmp > (fsF.Length - fsF.Position) \ 24 Then
                    fsB.Close()
                    Return -10
                End If
                ReDim .DeviceReadings(tmp - 1)
                ReDim .RefSensorReadings(tmp - 1)
                ReDim .ErrorValuesGauge(tmp - 1)
                For i = 0 To tmp - 1
                    .DeviceReadings(i) = fsB.ReadDouble
                    .RefSensorReadings(i) = fsB.ReadDouble
                    .ErrorValuesGauge(i) = fsB.ReadDouble
                Next
            End With

            'corrections
            With Data
                ' Placeholders marked with "?" stay for files older than version A, which stored
                ' no units.
                .UnitPressureDevice = "kPaG?"
                .UnitPressureDeviceBase = "kPaA?"
                .UnitPressureReference = "kPaG?"
                .UnitTemperatureDevice = "°C?"
                .UnitTemperatureReference = "°C?"
                .UnitVolumeDevice = "m³?"
                If ver >= CALFILE_VER_A Then
                    arr = Split(fsB.ReadString, "|")
                    ' Each element is taken by position, with the placeholder passed as the
                    ' fallback argument.
                    .UnitPressureDevice = ReturnTextElement(arr, 0, .UnitPressureDevice, True, True)
                    .UnitPressureDeviceBase = ReturnTextElement(arr, 1, .UnitPressureDeviceBase, True, True)
                    .UnitPressureReference = ReturnTextElement(arr, 2, .UnitPressureReference, True, True)
                    .UnitTemperatureDevice = ReturnTextElement(arr, 3, .UnitTemperatureDevice, True, True)
                    .UnitTemperatureReference = ReturnTextElement(arr, 4, .UnitTemperatureReference, True, True)
                    .UnitVolumeDevice = ReturnTextElement(arr, 5, .UnitVolumeDevice, True, True)
                End If
                ' NO_SCALE_INDEX_PULSE marks "no factor". GenerateReport tests for it to print a
                ' blank, and it stays for files before version B.
                .ScaleIndexPulse = NO_SCALE_INDEX_PULSE
                If ver >= CALFILE_VER_B Then
                    .ScaleIndexPulse = fsB.ReadSingle
                End If
                If ver >= CALFILE_VER_C Then
                    .FixedTempPressKnown = fsB.ReadBoolean
                    .FixedTemperature = fsB.ReadBoolean
                    .FixedPressure = fsB.ReadBoolean
                Else
                    ' Older files cannot say whether temperature and pressure were fixed, so the
                    ' exports omit the MANUAL/AUTO suffix.
                    .FixedTempPressKnown = False
                End If
            End With

            ' Streams are closed on the success path; ReadFailed does the same on error.
            fsF.Close()
            fsB.Close()
            Return 1
        End With
' Reached from any failed read. Both streams are closed if they were opened, and -2 is returned.
ReadFailed:
        If fsB IsNot Nothing Then fsB.Close()
        If fsF IsNot Nothing Then fsF.Close()
        Return -2
    End Function

    ''' <summary>
    ''' Builds the HTML calibration report by loading the CalibrationReportTemplate resource and
    ''' replacing each $TOKEN$ with a formatted value from Data. Sections whose test was not
    ''' conducted get "N/A". The caller receives the filled text, and the overload below saves it.
    ''' </summary>
    Public Function GenerateReport() As String

        ' A failing Replace is skipped, which leaves its token visible in the output and lets the
        ' remaining replacements run.
        On Error Resume Next
        Dim tmpErr As String
        Dim buf As String
        Dim cust As String
        Dim i As Integer

        With Data
            '
            cust = Trim(Data.Device.Site.SiteName)
            If cust = "" Then cust = Trim(Data.Device.Site.Client)

            buf = My.Resources.CalibrationReportTemplate

            'replace tokens
            buf = buf.Replace("$MIRN$", GetString(Data.Device.Site.SiteCode))
            buf = buf.Replace("$EXAMINER$", GetString(Data.Arrival.Examiner))
            buf = buf.Replace("$DATE$", Data.Time.ToShortDateString)
            buf = buf.Replace("$CUSTOMER$", cust)
            buf = buf.Replace("$ADDRESS$", GetString(Data.Device.Site.Street))
            buf = buf.Replace("$CITY$", GetString(Data.Device.Site.City))
            buf = buf.Replace("$TELE$", GetString(Data.Device.Meter.Telemetry))
            buf = buf.Replace("$METER$", GetString(Data.Device.Meter.MeterNumber))
            buf = buf.Replace("$METERTYPE$", GetString(Data.Device.Meter.MeterType))
            buf = buf.Replace("$MODEL$", GetString(Data.Device.Title))
            buf = buf.Replace("$SERIAL$", GetString(Data.Device.SerialNo))
            ' The NO_SCALE_INDEX_PULSE marker prints as empty. Otherwise the factor is rounded to
            ' three decimals; for example, 0.12345 becomes 0.123.
            If Data.ScaleIndexPulse = NO_SCALE_INDEX_PULSE Then
                buf = buf.Replace("$IPSF$", "")
            Else
                buf = buf.Replace("$IPSF$", Math.Round(Data.ScaleIndexPulse, 3).ToString)
            End If

            buf = buf.Replace("$ARRCORR$", FormatVolume(.Arrival.Corrected, .UnitVolumeDevice, Nothing))
            buf = buf.Replace("$ARRUCORR$", FormatVolume(.Arrival.Uncorrected, .UnitVolumeDevice, Nothing))
            buf = buf.Replace("$ARRINDX$", Data.Arrival.MeterIndexText)


            ' Same MANUAL/AUTO suffix rule as ExportToTextFile, shown only when the fixed flags
            ' are known.
            buf = buf.Replace("$ARRPRESS$", FormatPressure(.Arrival.Pressure, .UnitPressureDevice, .UnitPressureReference, Nothing) & IIf(.FixedTempPressKnown, " (" & IIf(.FixedPressure, "MANUAL", "AUTO") & ")", ""))
            buf = buf.Replace("$ARRTEMP$", FormatTemperature(.Arrival.Temperature, .UnitTemperatureDevice, .UnitTemperatureReference, Nothing) & IIf(.FixedTempPressKnown, " (" & IIf(.FixedTemperature, "MANUAL", "AUTO") & ")", ""))

            buf = buf.Replace("$ARRPCF$", GetString(Format(Data.Arrival.CF, "0.0000")))

            With Data.Calibration
                ' Instrument and ambient fields depend on the overall calibration flag; the
                ' volumetric sections below check their own flags.
                If .IsConducted Then
                    buf = buf.Replace("$PRESS_TESTER$", .PressureInstrument)
                    buf = buf.Replace("$TEMP_TESTER$", .TemperatureInstrument)
                    buf = buf.Replace("$PRESS_ATM$", FormatPressure(.AmbientPressure, Data.UnitPressureReference, "", Nothing))
                    buf = buf.Replace("$TEMP_ATM$", FormatTemperature(.AmbientTemperature, Data.UnitTemperatureReference, "", Nothing))
                Else
                    buf = buf.Replace("$PRESS_TESTER$", "N/A")
                    buf = buf.Replace("$TEMP_TESTER$", "N/A")
                    buf = buf.Replace("$PRESS_ATM$", "N/A")
                    buf = buf.Replace("$TEMP_ATM$", "N/A")
                End If
            End With
            With Data.Calibration.Arrival
                If .IsConducted Then
                    buf = buf.Replace("$ARR_UCORR$", FormatVolume(.Uncorrected, Data.UnitVolumeDevice, "0.0000"))
                    buf = buf.Replace("$ARR_CORR$", FormatVolume(.Corrected, Data.UnitVolumeDevice, "0.0000"))
                    buf = buf.Replace("$ARR_PRESS$", FormatPressure(.Pressure, Data.UnitPressureDevice, Data.UnitPressureReference, Nothing))
                    buf = buf.Replace("$ARR_TEMP$", FormatTemperature(.Temperature, Data.UnitTemperatureDevice, Data.UnitTemperatureReference, Nothing))
                    buf = buf.Replace("$ARR_FPV$", Format(.FPVFactor, "0.0000"))
                    buf = buf.Replace("$ARR_TRUE_VOL$", FormatVolume(.TrueVolume, Data.UnitVolumeDevice, "0.0000"))
                    ' Zero error gets no word, negative reads "Slow" and positive "Fast". For
                    ' example, -0.42 becomes "0.420% Slow".
                    If .ErrorValue = 0 Then
                        tmpErr = ""
                    ElseIf .ErrorValue < 0 Then
                        tmpErr = "Slow"
                    Else
                        tmpErr = "Fast"
                    End If
                    buf = buf.Replace("$ARR_ERR$", Format(Math.Abs(.ErrorValue), "0.000") & "% " & tmpErr)
                Else
                    buf = buf.Replace("$ARR_UCORR$", "N/A")
                    buf = buf.Replace("$ARR_CORR$", "N/A")
                    buf = buf.Replace("$ARR_PRESS$", "N/A")
                    buf = buf.Replace("$ARR_TEMP$", "N/A")
                    buf = buf.Replace("$ARR_FPV$", "N/A")
                    buf = buf.Replace("$ARR_TRUE_VOL$", "N/A")
                    buf = buf.Replace("$ARR_ERR$", "N/A")
                End If

            End With
            '
            Dim readfromdevice As String = "N/A"
            Dim Readfromreference As String = "N/A"
            Dim Gaugereadings As String = "N/A"
            Dim Absolutereadings As String = "N/A"
            With Data.Calibration.PressureTest
                If .IsConducted Then
                    If Not .DeviceReadings Is Nothing Then
                        readfromdevice = ""
                        Readfromreference = ""
                        Gaugereadings = ""
                        Absolutereadings = ""

                        ' Each column is one string with one "<br>" line per reading, so the
                        ' columns line up row for row in the HTML. The reference and gauge arrays
                        ' are read with the device array's index.
                        For i = 0 To .DeviceReadings.Length - 1
                            Readfromreference = Readfromreference & FormatPressure(.RefSensorReadings(i), Data.UnitPressureReference, "", Nothing) & "<br>" & vbCrLf

                            readfromdevice = readfromdevice & FormatPressure(.DeviceReadings(i), Data.UnitPressureDevice, Data.UnitPressureReference, Nothing) & "<br>" & vbCrLf

                            ' The no-error marker -9999 gives an empty line, which keeps later
                            ' rows aligned.
                            If .ErrorValuesGauge(i) <> "-9999" Then
                                Gaugereadings = Gaugereadings & Format(.ErrorValuesGauge(i), "0.000") & " %<br>" & vbCrLf
                            Else
                                Gaugereadings = Gaugereadings & "<br>" & vbCrLf
                            End If
                            ' The absolute-error column gets only a line break per reading, so it
                            ' has the same number of rows as the others.
                            Absolutereadings = Absolutereadings & "<br>" & vbCrLf

                        Next
                    End If
                End If
            End With
            buf = buf.Replace("$PT_REF_READS$", Readfromreference)
            buf = buf.Replace("$PT_READS$", readfromdevice)
            buf = buf.Replace("$PT_ERRS$", Gaugereadings)

            buf = buf.Replace("$PT_EFF_ERRS$", Absolutereadings)

            'temperature
            readfromdevice = "N/A"
            Readfromreference = "N/A"
            With Data.Calibration.TemperatureTest
                If .IsConducted Then
                    If Not .DeviceReadings Is Nothing Then
                        If .DeviceReadings.Length > 0 Then
                            ' Only the first temperature pair is shown.
                            Readfromreference = FormatTemperature(.RefSensorReadings(0), Data.UnitTemperatureReference, "", Nothing)
                            readfromdevice = FormatTemperature(.DeviceReadings(0), Data.UnitTemperatureDevice, "", Nothing)
                        End If
                    End If
                End If
            End With
            buf = buf.Replace("$TT_REF$", Readfromreference)
            buf = buf.Replace("$TT_DEVICE$", readfromdevice)

            '
            With Data.Calibration.Departure
                If .IsConducted Then
                    buf = buf.Replace("$DEP_UCORR$", FormatVolume(.Uncorrected, Data.UnitVolumeDevice, "0.0000"))
                    buf = buf.Replace("$DEP_CORR$", FormatVolume(.Corrected, Data.UnitVolumeDevice, "0.0000"))
                    buf = buf.Replace("$DEP_PRESS$", FormatPressure(.Pressure, Data.UnitPressureDevice, Data.UnitPressureReference, Nothing))
                    buf = buf.Replace("$DEP_TEMP$", FormatTemperature(.Temperature, Data.UnitTemperatureDevice, Data.UnitTemperatureReference, Nothing))
                    buf = buf.Replace("$DEP_FPV$", Format(.FPVFactor, "0.0000"))
                    buf = buf.Replace("$DEP_TRUE_VOL$", FormatVolume(.TrueVolume, Data.UnitVolumeDevice, "0.0000"))
                    If .ErrorValue = 0 Then
                        tmpErr = ""
                    ElseIf .ErrorValue < 0 Then
                        tmpErr = "Slow"
                    Else
                        tmpErr = "Fast"
                    End If
                    buf = buf.Replace("$DEP_ERR$", Format(Math.Abs(.ErrorValue), "0.000") & "% " & tmpErr)
                Else
                    buf = buf.Replace("$DEP_UCORR$", "N/A")
                    buf = buf.Replace("$DEP_CORR$", "N/A")
                    buf = buf.Replace("$DEP_PRESS$", "N/A")
                    buf = buf.Replace("$DEP_TEMP$", "N/A")
                    buf = buf.Replace("$DEP_FPV$", "N/A")
                    buf = buf.Replace("$DEP_TRUE_VOL$", "N/A")
                    buf = buf.Replace("$DEP_ERR$", "N/A")
                End If
            End With

            ' Departure meter readings and comments are filled whether or not any test was
            ' conducted.
            With Data
                buf = buf.Replace("$DEPCORR$", FormatVolume(.Departure.Corrected, .UnitVolumeDevice, Nothing))
                buf = buf.Replace("$DEPUCORR$", FormatVolume(.Departure.Uncorrected, .UnitVolumeDevice, Nothing))
                buf = buf.Replace("$DEPINDX$", Data.Departure.MeterIndexText)
                buf = buf.Replace("$DEPCOMMENTS$", Data.Departure.Comments)
            End With

            Return buf
        End With
    End Function

    ''' <summary>
    ''' Writes the generated HTML to destHtmlFile. Returns 1 on success; on failure it shows a
    ''' critical message box and returns -1.
    ''' </summary>
    Public Function GenerateReport(ByVal destHtmlFile As String) As Integer
        Dim tmp As String

        tmp = GenerateReport()

        If SaveToDisk(destHtmlFile, tmp, "") = False Then
            MsgBox("Could not save calibration report file.", MsgBoxStyle.Critical)
            Return -1
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Compares the formatted text with "-9999" so the no-value marker becomes "N/A"; any other
    ''' value is formatted with style.
    ''' </summary>
    Private Function GetValue(ByVal d As Double, Optional ByVal style As String = "0.00") As String
        If d.ToString = "-9999" Then Return "N/A"
        Return Format(d, style)
    End Function

    Private Function ReturnPressureText(pressure As Nullable(Of Double), UnitsPressure As String) As String
        ' Both a missing value and the -9999 marker give "N/A". Otherwise the value is printed
        ' with two decimals and the given unit.
        If pressure Is Nothing OrElse pressure.ToString = "-9999" Then Return "N/A"

        Return Format(pressure, "0.00") & " " & UnitsPressure
    End Function

    ''' <summary>
    ''' Same rule as ReturnPressureText, with a fixed °C label.
    ''' </summary>
    Private Function GetTemperatureValue(ByVal temperature As Nullable(Of Double)) As String
        If temperature Is Nothing OrElse temperature.ToString = "-9999" Then Return "N/A"
        Return Format(temperature, "0.00") & " °C"
    End Function

    ''' <summary>
    ''' Maps Nothing to an empty string so concatenation and Replace get text.
    ''' </summary>
    Private Function GetString(ByRef str As String) As String
        If str Is Nothing Then Return ""
        Return str
    End Function

    ''' <summary>
    ''' Writes str with BinaryWriter's length prefix. Nothing or empty input takes DefaultIfNothing,
    ''' and a still-empty result becomes a single space. Because str is ByRef, the caller's field
    ''' also receives the substitute. With no writer, only that substitution happens.
    ''' </summary>
    Private Sub WriteString(ByRef str As String, ByRef bs As BinaryWriter, Optional ByVal DefaultIfNothing As String = "")
        If str Is Nothing Then str = DefaultIfNothing
        If str = vbNullString Then str = DefaultIfNothing
        If str = "" Then str = " "

        If bs Is Nothing Then Exit Sub
        bs.Write(str)
    End Sub


    ''' <summary>
    ''' Writes a nullable double, storing -9999 when it has no value. Because value is ByRef, the
    ''' caller's field becomes -9999 too, which is what the N/A checks elsewhere test for.
    ''' </summary>
    Private Sub WriteDouble(ByRef value As Nullable(Of Double), ByRef bs As BinaryWriter)
        If value Is Nothing Then value = Val("-9999")
        If bs Is Nothing Then Exit Sub
        bs.Write(value.Value)
    End Sub

End Class
