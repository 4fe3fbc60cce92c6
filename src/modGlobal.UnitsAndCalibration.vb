' Formats volume, pressure, temperature and plain numbers into display text, with a missing value
' or the -9999 value shown as modGlobal.STR_NA. It also reports the gas meter's time and the
' connected device's pressure unit, and moves pressure transducer coefficients between files and
' the main form's Z and G text boxes. Module-level state is shared throughout: GasMeter,
' VDSDevice, Inline846 and Inline845 decide what gets reported, frmMain owns the controls that are
' filled, and CalibFilePath must be set before frmReport is shown.
Imports System.IO

Partial Module modGlobal

	''' <summary>
	''' Text shown in registered controls when no gas meter time is available.
	''' </summary>
	Public Const STR_DEVICE_NAME_UNKNOWN As String = "<unknown>"

#Region "Gas Meter"

	''' <summary>
	''' Returns the actual time from either the Inline 845, Inline 846 or VDS3000
	''' </summary>
	''' <remarks>Also updates controls on rubscribed form with time (i.e. Configuration Tab on main form)</remarks>
	Public Function UpdateDeviceTimeGasMeter(Optional ByVal ControlToRegisterForPopulation As Object = Nothing) As Date
		' Despite its name, this ends up holding the device time as text, which is what the
		' registered controls display.
		Dim CurrentDeviceName As String = STR_DEVICE_NAME_UNKNOWN
		Dim CurrentDeviceTime As Date = Nothing
		' Static, so registrations last for the life of the program and every later call refreshes
		' all of them, even when called with no argument.
		Static collControlsRegistered As New List(Of Object)
		Dim ControlRegistered As Object
		
		' Comparing a Date with Nothing compares it with Date.MinValue, so a device time of
		' MinValue counts as unset and the controls show the unknown text.
		If GasMeter IsNot Nothing AndAlso GasMeter.DeviceTime <> Nothing Then
			CurrentDeviceTime = GasMeter.DeviceTime
			CurrentDeviceName = CurrentDeviceTime.ToString
		End If

        ' Register a new control for updates
        If ControlToRegisterForPopulation IsNot Nothing Then
            ' Contains prevents the same control being refreshed twice per call when a caller
            ' registers it repeatedly.
            If collControlsRegistered.Contains(ControlToRegisterForPopulation) = False Then
                collControlsRegistered.Add(ControlToRegisterForPopulation)
            End If
        End If

        ' Iterate through all registered controls and update as required
        For Each ControlRegistered In collControlsRegistered

            ' Device 2
            If TypeOf ControlRegistered Is ListViewItem Then
                ' Writes the second column, so a registered ListViewItem must already have at
                ' least two subitems.
                CType(ControlRegistered, ListViewItem).SubItems(1).Text = CurrentDeviceName
            End If

			' Device 2 Time Label
			If TypeOf ControlRegistered Is Label Then
				With CType(ControlRegistered, Label)
					' Hidden labels are skipped and keep their old text until a call made while
					' they are visible.
					If .Visible Then
						.Text = CurrentDeviceName
					End If
				End With
			End If

        Next ControlRegistered

		' Without a meter time this returns the Date default, Date.MinValue.
		Return CurrentDeviceTime
	End Function

    ''' <summary>
    ''' The -9999 test compares the text form, so -9999 and -9999.0 both give STR_NA, but -9999.5 is
    ''' formatted normally.
    ''' </summary>
    Public Function FormatVolume(ByVal counts As Double?, Optional ByVal VolumeUnit As String = "", Optional ByVal FormatOverride As Object = Nothing) As String
        If Not counts.HasValue OrElse counts.ToString = "-9999" Then
            Return modGlobal.STR_NA
        End If

        Dim NewUnit As String = VolumeUnit
        Dim OutputFormat As String = "0.00"

		If FormatOverride IsNot Nothing Then
			OutputFormat = FormatOverride.ToString
		End If

		If NewUnit = "" Then
			NewUnit = "m³"
		End If

		' With the defaults, 12.5 becomes "12.50 m³"; FormatOverride replaces only the number
		' format, not the unit.
		Return Format$(counts, OutputFormat) & " " & NewUnit
	End Function

	''' <summary>
	''' Formats the given pressure value in the specified units, optionally displaying the same pressure value in the alternative units as well
	''' </summary>
    Public Function FormatPressure(ByVal Pressure As Double?, ByVal UnitPressure As String, Optional ByVal UnitReferencePressure As String = "", Optional ByVal FormatOverride As Object = Nothing) As String
        ' Same STR_NA rule as FormatVolume; everything below runs only with a real value.
        If Not Pressure.HasValue OrElse Pressure.ToString = "-9999" Then
            Return modGlobal.STR_NA
        End If

        ' The primary value always uses "0.00"; FormatOverride affects only the converted value in
        ' brackets.
        Dim retValue As String = FormatValueWithUnits(Pressure, FormatString:="0.00", UnitText:=UnitPressure)
        Dim OutputFormat As String = "0.00"
        Dim Pressure2 As Double

        If FormatOverride IsNot Nothing Then
            OutputFormat = FormatOverride.ToString
        End If

        ' StrComp with vbTextCompare ignores case, so "kpa" against "kPa" adds no bracketed part;
        ' an empty reference unit also skips conversion.
        If Pressure.HasValue AndAlso UnitReferencePressure <> "" And StrComp(UnitPressure, UnitReferencePressure, vbTextCompare) <> 0 Then
            ' If the conversion reports failure, the result is just the primary text, for example
            ' "100.00 kPa" with no brackets.
            Dim bConverted As Boolean = modCalibration.ConvertPressureUnits(Pressure.Value, UnitPressure, UnitReferencePressure, Pressure2, False, 0.0#)
            If bConverted Then
                ' Produces text such as "100.00 kPa (<converted> kPaG)", with the converted value
                ' in OutputFormat.
                retValue &= " (" & FormatValueWithUnits(Pressure2, FormatString:=OutputFormat, UnitText:=UnitReferencePressure) & ")"
            End If
        End If
        Return retValue
    End Function

    Public Function FormatTemperature(ByVal Temperature As Double?, ByVal UnitTemperature As String, Optional ByVal UnitReferenceTemperature As String = "", Optional ByVal FormatOverride As Object = Nothing) As String
        ' Same STR_NA rule as the other formatters.
        If Not Temperature.HasValue OrElse Temperature.ToString = "-9999" Then
            Return modGlobal.STR_NA
        End If

        Dim retValue As String = FormatValueWithUnits(Temperature, FormatString:="0.00", UnitText:=UnitTemperature)
        Dim OutputFormat As String = "0.00"
        Dim Temperature2 As Double

        If FormatOverride IsNot Nothing Then
            OutputFormat = FormatOverride.ToString
        End If

        ' Works like the pressure case: case-insensitive unit comparison, no brackets when units
        ' match or no reference unit is given.
        If Temperature.HasValue AndAlso UnitReferenceTemperature <> "" And StrComp(UnitTemperature, UnitReferenceTemperature, vbTextCompare) <> 0 Then
            Dim bConverted As Boolean = modCalibration.ConvertTemperatureUnits(Temperature.Value, UnitTemperature, UnitReferenceTemperature, Temperature2)
            ' A failed conversion leaves just the primary text.
            If bConverted Then
                retValue &= " (" & FormatValueWithUnits(Temperature2, FormatString:=OutputFormat, UnitText:=UnitReferenceTemperature) & ")"
            End If
        End If

        Return retValue
    End Function

    ''' <summary>
    ''' Unlike the other formatters, -9999 is not treated as missing here, and an empty FormatString
    ''' gives Format$'s general number form.
    ''' </summary>
    Public Function FormatValue(ByVal value As Double?, Optional ByVal FormatString As String = "") As String
        If Not value.HasValue Then
            Return modGlobal.STR_NA
        End If

        Return Format$(value, FormatString)
    End Function

    ''' <summary>
    ''' Used by the pressure and temperature formatters for both the primary and the bracketed
    ''' value.
    ''' </summary>
    Public Function FormatValueWithUnits(ByVal value As Double?, Optional ByVal FormatString As String = "", Optional ByVal UnitText As String = "") As String
        If Not value.HasValue OrElse value.ToString = "-9999" Then
            Return modGlobal.STR_NA
        End If

        Dim retValue As String = Format$(value, FormatString)
        ' No trailing space is added when there is no unit.
        If UnitText <> "" Then
            retValue &= " " & UnitText
        End If

        Return retValue
    End Function
	
	''' <summary>
	''' Returns the unit of pressure that the currently connected device is using for it's pressure values.
	''' </summary>
    Public Function GetDevicePressureUnit() As String
        ' "?" is returned when the gas meter is not running or none of the three device objects
        ' exists.
        Dim retValue As String = "?"
        If IsRunningOk() Then
            ' VDSDevice is checked first, so it wins when more than one device object is set.
            If VDSDevice IsNot Nothing Then
                ' Reloads the unit from the device before reading PressureUnit, so the value is
                ' current on each call.
                VDSDevice.LoadPressureUnit()
                retValue = VDSDevice.PressureUnit
                ' A blank unit from the VDS device is reported as "kPa".
                If (retValue.Length = 0) Then
                    retValue = "kPa"
                End If
            ElseIf Inline846 IsNot Nothing Then
                ' WARNING: Most of this probably won't work.
                retValue = Inline846.PressureUnit
            ElseIf Inline845 IsNot Nothing Then
                retValue = Inline845.PressureUnit
            End If
        End If
		Return retValue
	End Function

	''' <summary>
	''' Returns the unit of pressure that this program uses for "reference" pressures, i.e. it displays pressures in this
	''' unit, and it converts the pressures of the connected device to/from this unit.
	''' </summary>
    Public Function GetReferencePressureUnit() As String
        ' kPaG = gauge pressure
        Return "kPaG"
    End Function

	''' <summary>
	''' Returns the value of a given element of a text array. If the array has empty elements 
	''' then the specified element in the defaultvalue parameter will get returned instead.
	''' Also if the index is out of bounds then the DefaultValue will also be returned.
	''' </summary>
    Public Function ReturnTextElement(ByVal TextArray() As String, ByVal Index As Integer, Optional ByVal DefaultValue As String = "", Optional ByVal UseDefaultIfElementBlank As Boolean = False, Optional ByVal UseDefaultIfElementMissing As Boolean = True) As String

        ' Example: with {"a","","c"} and DefaultValue "x", index 1 gives "x" only when
        ' UseDefaultIfElementBlank is True, and index 5 gives "x" unless
        ' UseDefaultIfElementMissing is False, in which case it gives "". TextArray must not be
        ' Nothing, since its Length is read.
        Dim retValue As String = ""

        If Index >= 0 And Index < TextArray.Length Then
            retValue = TextArray(Index)
            ' A Nothing element also compares equal to "" in VB, so it is treated as blank too.
            If retValue = "" And UseDefaultIfElementBlank = True Then
                retValue = DefaultValue
            End If
        Else
            If UseDefaultIfElementMissing Then
                retValue = DefaultValue
            End If
        End If

        Return retValue
    End Function

    ''' <summary>
    ''' Sets all nine pressure and nine temperature unit labels on the main form to the given units.
    ''' </summary>
    Public Sub UpdateReferenceUnitLabels(ByVal UnitPressure As String, ByVal UnitTemperature As String)
        With frmMain
            .lblPressUnit1.Text = UnitPressure
            .lblPressUnit2.Text = UnitPressure
            .lblPressUnit3.Text = UnitPressure
            .lblPressUnit4.Text = UnitPressure
            .lblPressUnit5.Text = UnitPressure
            .lblPressUnit6.Text = UnitPressure
            .lblPressUnit7.Text = UnitPressure
            .lblPressUnit8.Text = UnitPressure
            .lblPressUnit9.Text = UnitPressure

            .lbTempUnit1.Text = UnitTemperature
            .lbTempUnit2.Text = UnitTemperature
            .lbTempUnit3.Text = UnitTemperature
            .lbTempUnit4.Text = UnitTemperature
            .lbTempUnit5.Text = UnitTemperature
            .lbTempUnit6.Text = UnitTemperature
            .lbTempUnit7.Text = UnitTemperature
            .lbTempUnit8.Text = UnitTemperature
            .lbTempUnit9.Text = UnitTemperature
        End With
    End Sub

#End Region

#Region "Inline"

    Public Function IsRunningOk() As Boolean
        ' Stores the result in IsRunningOkPrev as a side effect on every call; true only when the
        ' gas meter is enabled and its object exists.
        IsRunningOkPrev = IsGasMeterEnabled And GasMeter IsNot Nothing
        Return IsRunningOkPrev
    End Function

    ''' <summary>
    ''' Set by DisplayCalibrationReport to the .CAL path just before frmReport opens.
    ''' </summary>
    Public CalibFilePath As String

    Public Sub LoadPressureSensorCoeffIntoControls(ByVal Path As String)
        Dim PressureRange As String = ""
        Dim SerialNumber As String = ""
        Dim Coeff(,) As String = New String(,) {}
        Dim i As Integer
        Dim j As Integer
        Dim TR1File As Boolean = False    ' indicates whether or not the selected coefficient file is for the TR1 or not
        ' Starts as Yes, so without a warning prompt the coefficients are imported directly.
        Dim Answer As MsgBoxResult = MsgBoxResult.Yes
        ' Row 0 holds the six Z boxes and row 1 the six G boxes, in the same order as Coeff's rows
        ' and columns.
        Dim myTextboxes As System.Windows.Forms.TextBox(,) = New System.Windows.Forms.TextBox(,) { _
            {frmMain.txtConfTransZ1, frmMain.txtConfTransZ2, frmMain.txtConfTransZ3, frmMain.txtConfTransZ4, frmMain.txtConfTransZ5, frmMain.txtConfTransZ6}, _
            {frmMain.txtConfTransG1, frmMain.txtConfTransG2, frmMain.txtConfTransG3, frmMain.txtConfTransG4, frmMain.txtConfTransG5, frmMain.txtConfTransG6}}

        ' LoadTransducerCoefficients fills PressureRange, SerialNumber, Coeff and TR1File through
        ' its arguments; nothing changes on the form when it returns False.
        If LoadTransducerCoefficients(Path, PressureRange, SerialNumber, Coeff, TR1File) Then
            
            ' The prompt appears only for a non-TR1 file while a VDS device exists; DefaultButton2
            ' makes No the default answer.
            If TR1File = False And Not VDSDevice Is Nothing Then
                Answer = modGlobal.AppMsgBox("WARNING: The transducer coefficients in the selected file are NOT compatible with the VDS device." & vbNewLine & vbNewLine & "Do you want to import these values anyway?", _
                    MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, _
                    "")
            End If

            If Answer = MsgBoxResult.Yes Then
                With frmMain   ' (use "With" to avoid breaking ClearCOM)
                    .txtConfTransRange.Text = PressureRange
                    .txtConfTransSerial.Text = SerialNumber

                    For i = 0 To 1
                        For j = 0 To 5
                            ' After a successful load Coeff must be at least 2 by 6, or this
                            ' indexing throws.
                            myTextboxes(i, j).Text = Coeff(i, j)
                        Next
                    Next
                End With
            End If
        End If
    End Sub

    Public Sub SavePressureSensorCoeffRaw(ByVal Path As String)
        Dim rxAllCoeff As New System.Text.RegularExpressions.Regex("(?<serial>\d+)\s+(?<range>\d+)\s*PSI", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim rxCoeffHeading As New System.Text.RegularExpressions.Regex("(?<heading_left>\w+)\s+Coef[^\s]*\s+(?<heading_right>\w+)\s+Coef", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim rxCoeffVal As New System.Text.RegularExpressions.Regex("\((?<idx_left>\d+)\)\s*=\s*(?<val_left>[^\s]+)[^=]+\((?<idx_right>\d+)\)\s*=\s*(?<val_right>[^\s]+)\s*$")

        Dim SerialNumber As String = ""
        Dim PressureRange As String = ""
        Dim Coeffs(,) As String = {{"", "", "", "", "", ""}, {"", "", "", "", "", ""}}
        Dim myTextboxes As System.Windows.Forms.TextBox(,) = New System.Windows.Forms.TextBox(,) { _
            {frmMain.txtConfTransZ1, frmMain.txtConfTransZ2, frmMain.txtConfTransZ3, frmMain.txtConfTransZ4, frmMain.txtConfTransZ5, frmMain.txtConfTransZ6}, _
            {frmMain.txtConfTransG1, frmMain.txtConfTransG2, frmMain.txtConfTransG3, frmMain.txtConfTransG4, frmMain.txtConfTransG5, frmMain.txtConfTransG6}}
        Dim RowIdx As Integer = 0
        Dim ColIdx As Integer = 0
        Dim Line As String = ""
        Dim LineTmp As String = ""

        ' Removes any earlier file so the new content replaces it rather than being appended.
        If File.Exists(Path) Then
            File.Delete(Path)
        End If

        Dim f As StreamWriter = File.CreateText(Path)

        ' First line is the serial number, a tab, then the range followed by " PSIG".
        f.WriteLine(frmMain.txtConfTransSerial.Text & vbTab & frmMain.txtConfTransRange.Text & " PSIG")
        f.WriteLine()
        f.WriteLine("   ----- Temperature Coefficients -----")
        f.WriteLine("  Null Coefficients      Span Coefficients")
        ' Writes six lines, each "X(i) = <Z value><tab>X(i) = <G value>" for i from 0 to 5, taken
        ' from the text boxes as typed.
        For ColIdx = 0 To 5
            f.WriteLine("X(" & ColIdx & ") = " & myTextboxes(0, ColIdx).Text & vbTab & "X(" & ColIdx & ") = " & myTextboxes(1, ColIdx).Text)
        Next

        f.Close()
    End Sub

    Public Sub LoadPressureSensorCoeff(ByVal filename As String)
        Dim sr As StreamReader = Nothing
        Dim line As String
        Dim ps() As Double ' pressure coefficients
        Dim pp() As Double ' pressure parts coefficients
        Dim Coeffs As Integer
        Dim Idx As Integer
        Dim CoeffStart As Integer
        Dim Coeff1 As String
        Dim Coeff2 As String

        ' A missing file gives its own message instead of the generic load error.
        If Not File.Exists(filename) Then
                modGlobal.AppMsgBox("Pressure transducer coefficient file does not exist.", MsgBoxStyle.Critical, "")
                Exit Sub
            End If
        Try
            sr = New StreamReader(filename)
        Catch ex As Exception
            GoTo LoadError
        End Try

        Dim serialnumber As String = ""

        ' Expected layout: first line with the serial number, second line with the coefficient
        ' count, then one line per coefficient holding a Z value and a G value separated by a
        ' space.
        line = sr.ReadLine()
        If line Is Nothing Then GoTo LoadError

        ' The serial number is the text before the first space, or the whole line when there is no
        ' space.
        CoeffStart = line.IndexOf(" ")
        If CoeffStart > -1 Then
            serialnumber = line.Substring(0, CoeffStart)
        Else
            serialnumber = line
        End If

        If sr.EndOfStream = True Then
            GoTo LoadError
        End If

        Try
            ' The line is implicitly converted to Integer; text that does not convert jumps to
            ' LoadError.
            Coeffs = sr.ReadLine()
        Catch ex As Exception
            GoTo LoadError   ' skip null values
        End Try

        ' A count of zero or less is rejected.
        If Coeffs < 1 Then GoTo LoadError ' no values!

        ReDim ps(Coeffs - 1)
        ReDim pp(Coeffs - 1)
        Idx = 0

        Do Until Coeffs <= 0
            line = sr.ReadLine()
            ' Running out of lines before the stated count is treated as a load error.
            If line Is Nothing Then GoTo LoadError
            line = line.Trim
            CoeffStart = line.IndexOf(" ")
            ' A line with no space is skipped but still counts, leaving 0 at that index in both
            ' arrays.
            If CoeffStart > -1 Then
                Coeff1 = line.Substring(0, CoeffStart).Trim
                Coeff2 = line.Substring(CoeffStart).Trim

                ' A value that does not convert goes to LoadError.
                Try
                    ps(Idx) = CDbl(Coeff1)
                    pp(Idx) = CDbl(Coeff2)
                Catch ex As Exception
                    GoTo LoadError
                End Try
            End If

            Idx = Idx + 1
            Coeffs -= 1
        Loop

        Try
            sr.Close()
        Catch ex As Exception
            ' ignore this for now...
        End Try

        ' Example: a count of 4 pads indexes 4 and 5 with 0.0; with more than six only the first
        ' six reach the form.
        Coeffs = ps.Length
        If Coeffs < 6 Then
            ReDim Preserve ps(5)
            ReDim Preserve pp(5)
            For Idx = Coeffs To 5
                ps(Idx) = 0.0#
                pp(Idx) = 0.0#
            Next
        End If

        With frmMain   ' (there is an on_GotFocus handler for the Datalogging tab attached to frmMain, specifically Sub PopulateDateTimeFields, which is causing a double-checked lock; so use With to avoid that)
            .txtConfTransSerial.Text = serialnumber
            .txtConfTransZ1.Text = ps(0).ToString
            .txtConfTransZ2.Text = ps(1).ToString
            .txtConfTransZ3.Text = ps(2).ToString
            .txtConfTransZ4.Text = ps(3).ToString
            .txtConfTransZ5.Text = ps(4).ToString
            .txtConfTransZ6.Text = ps(5).ToString
            .txtConfTransG1.Text = pp(0).ToString
            .txtConfTransG2.Text = pp(1).ToString
            .txtConfTransG3.Text = pp(2).ToString
            .txtConfTransG4.Text = pp(3).ToString
            .txtConfTransG5.Text = pp(4).ToString
            .txtConfTransG6.Text = pp(5).ToString
        End With
        ' Skips the error handler on success; the form is only updated once every line has parsed.
        Exit Sub

' Reached on any read or parse failure; the form's text boxes are left unchanged and the reader is
' closed if it was opened.
LoadError:
        AppMsgBox("Error loading coefficients from the following file:" & vbNewLine & vbNewLine & filename, MsgBoxStyle.Critical, "")
        If Not sr Is Nothing Then
            Try
                sr.Close()
            Catch ex As Exception
            End Try
        End If
    End Sub

	''' <summary>Displays the specified .CAL log file in the form as a text report.</summary>
    ''' <param name="CalibBinaryFile">The path of the the .CAL binary log file.</param>
	Public Sub DisplayCalibrationReport(ByVal CalibBinaryFile As String)
		' CalibFilePath must be set before ShowDialog, which blocks until the report form is
		' closed.
		CalibFilePath = CalibBinaryFile
        frmReport.ShowDialog()
	End Sub

#End Region

End Module
