' Wraps the device's text command protocol for live readings, counter and clock settings, log
' clearing and file operations. Each method sends a command through SendCommand and inspects the
' reply text for "SUCCESS:", access-denied or file-not-found markers, turning them into integer
' codes (1 success, -420 access denied, -408 missing file, other negatives for format errors) or
' Booleans. Busy state is shared through FlagsIsBusy: SetFlagState adds or removes a tag such as
' "GLR" or "DFR", and WaitUntilNotBusy polls until the flags are empty. File commits can be
' deferred: DeviceFileCommitCache only records a request in boolRequestFileCommit while
' suppressed, and DeviceFileCommitCacheIfRequested later performs it.
Option Explicit On

Imports System.IO
Imports System.Text.RegularExpressions
Imports VB = Microsoft.VisualBasic

Partial Public Class CVDS3000
	Implements IGasMeter
	' Site/device parameters/commands

	' Currently stored status

	' Device FileCommandsArray:

	''' <summary>
	''' Read live readings from the device
	''' </summary>
	Public Function GetLiveReadings(ByRef outReading As VDSLiveReadings) As Integer
		Dim Position As Integer
		Dim ErrorFlag As Integer
		Dim Result As String

		Dim TUncorrected As Double = 0
		Dim TCorrected As Double = 0

		Dim TPressure As Double = 0
		Dim lppFlag As Double = 0

		Dim TTemperature As Double = 0
		Dim TCaseTemperature As Double = 0
		Dim TAuxPressure As Double = 0

		Dim flow_temperature As Double = 0
		Dim flow_pressure As Double = 0
		Dim output_CF As Double = 0
		Dim output_FPV As Double = 0

		Dim SplitText As String
		Dim Inputs1(), Inputs() As String

		Dim n As Integer
		Dim LoopCounter As Integer = 0

		' Outputs are zeroed before the connection check, so every error return leaves them at
		' zero; CaseTemperature is not reset here and keeps whatever the caller passed in.
		outReading.Corrected = 0
		outReading.CorrectedRemainder = 0
		outReading.Uncorrected = 0
		outReading.UncorrectedRemainder = 0
		outReading.Pressure = 0
		outReading.Temperature = 0
		outReading.AuxPressure = 0
		outReading.fP = 0
		outReading.fT = 0
		outReading.CF = 0
		outReading.FPV = 0

		If Not boolIsConnected Then
			ErrorFlag = -1
			' Not connected to device
			Return ErrorFlag
		End If

		' The first chunk of the reply comes back from SendCommand; the rest is collected below
		' under the "GLR" busy tag, after any earlier busy operation has finished.
		Result = SendCommand("ii", False, False, False, False, False, False, vbCr, "", 0, False)
		WaitUntilNotBusy()

		SetFlagState(FlagsIsBusy, "GLR", True, False)

		' Appends received text until the ">" prompt appears, giving up after 500 passes of 20 ms
		' sleep plus receive time, or at once if the stream has been closed; a partial reply then
		' falls through to the checks below.
		Do
			' Read result until terminator >
			If Result.IndexOf(">") <> -1 Then
				Exit Do
			End If
			LoopCounter += 1
			If LoopCounter > 500 Then
				' Prevent endless loop
				Exit Do
			End If
			If objCommStream Is Nothing Then
				' Connection closed
				Exit Do
			End If

			' Wait 20mS
			Threading.Thread.Sleep(20)
			Result &= objCommStream.Receive(False, vbCrLf & ">", 5, 0, False)
		Loop

		SetFlagState(FlagsIsBusy, "GLR", False, False)

		If Result Is Nothing Then Result = ""

		' The access-denied check comes first, so a reply containing both markers yields -420
		' rather than being parsed.
		If Result.Contains(STR_ACCESS_DENIED) Then
			ErrorFlag = -420
			Return ErrorFlag

		ElseIf Result.IndexOf("SUCCESS:") < 0 Then
			' Check whether command has been successful:
			ErrorFlag = -1
			' Unknown command result
			Return ErrorFlag
		End If


		' Found command starting character, search for space after it:
		Position = Result.IndexOf(" ", Position)
		' Position was never assigned, so it is 0 and the search finds the first space anywhere in
		' the reply; the readings start after it.
		If Position = -1 Then
			ErrorFlag = -2
			' Indicates data not found
			Return ErrorFlag
		End If

		' Find last new line char:
		n = InStrRev(Result, INPUT_SEPARATOR)
		' InStrRev is 1-based, so the last separator starts at 0-based index n-1.
		If n < 1 Then
			' Data expected before result text
			ErrorFlag = -3
			Return ErrorFlag
		End If

		' With the first space at index 10 and the last separator at 1-based 30, the length is
		' 30-10-2 = 18, covering indices 11 to 28, which stops just before the separator at 29; a
		' negative length means the separator comes before the space.
		If n - Position - 2 < 0 Then
			ErrorFlag = -4
			Return ErrorFlag
		End If

		' Get returned values in text format:
		Try
			SplitText = Result.Substring(Position + 1, n - Position - 2)
		Catch ex As Exception
			' Position error
			ErrorFlag = -3
			Return ErrorFlag
		End Try

		' Split text into separate readings
		Try
			' Splitting on single spaces yields empty tokens for runs of spaces, which the loop
			' skips.
			Inputs = Split(SplitText, " ")
		Catch ex As Exception
			ErrorFlag = -4
			Return ErrorFlag
		End Try

		lppFlag = 0

		For Position = 0 To Inputs.Length - 1
			If Inputs(Position).Length = 0 Then Continue For

			' Each token is KEY:value. Keys are matched case-insensitively, unknown keys and
			' tokens without a colon are ignored, and a value CDbl cannot parse under the current
			' culture becomes 0 rather than failing the whole read.
			Inputs1 = Split(Inputs(Position), ":")
			If Inputs1.Length > 1 Then
				Select Case Inputs1(0).ToUpper()
					Case "GP"
						Try
							TPressure = CDbl(Inputs1(1))
						Catch ex As Exception
							TPressure = 0
						End Try
					Case "GT"
						Try
							TTemperature = CDbl(Inputs1(1))
						Catch ex As Exception
							TTemperature = 0
						End Try
					Case "CT"
						Try
							TCaseTemperature = CDbl(Inputs1(1))
						Catch ex As Exception
							TCaseTemperature = 0
						End Try
					Case "AP"
						Try
							TAuxPressure = CDbl(Inputs1(1))
						Catch ex As Exception
							TAuxPressure = 0
						End Try
					Case "CV"
						Try
							TCorrected = CDbl(Inputs1(1))
						Catch ex As Exception
							TCorrected = 0
						End Try
					Case "UV"
						Try
							TUncorrected = CDbl(Inputs1(1))
						Catch ex As Exception
							TUncorrected = 0
						End Try
					Case "FP"
						Try
							flow_pressure = CDbl(Inputs1(1))
						Catch ex As Exception
							flow_pressure = 0
						End Try
					Case "FT"
						Try
							flow_temperature = CDbl(Inputs1(1))
						Catch ex As Exception
							flow_temperature = 0
						End Try
					Case "FPV"
						Try
							output_FPV = CDbl(Inputs1(1))
						Catch ex As Exception
							output_FPV = 0
						End Try
					Case "PCF"
						Try
							output_CF = CDbl(Inputs1(1))
						Catch ex As Exception
							output_CF = 0
						End Try
				End Select
			End If
		Next

		' Any key missing from the reply leaves its field at 0 while the method still returns 1.
		outReading.Corrected = TCorrected
		outReading.Uncorrected = TUncorrected
		outReading.Pressure = TPressure
		outReading.Temperature = TTemperature
		outReading.CaseTemperature = TCaseTemperature
		outReading.AuxPressure = TAuxPressure
		outReading.fP = flow_pressure
		outReading.fT = flow_temperature
		outReading.CF = output_CF
		outReading.FPV = output_FPV

		ErrorFlag = 1
		Return ErrorFlag
	End Function

	Public Function SetCorrectedCounts(ByVal NewCounts As Double) As Integer
		' The value is formatted with at least two integer digits and up to two decimals, so 5
		' becomes "05" and 1234.567 becomes "1234.57", then appended directly to "irc".
		Dim strNewCounts As String = Format(NewCounts, "00.##")
		Dim Result As String

		If boolIsConnected = False Then
			' Not connected to device
			Return -1
		End If

		DebugOut("SetCorrected:", strNewCounts)
		Result = SendCommand("irc" & strNewCounts, False, False, False, False, True, False, vbCr, "", 0, False)

		' Success is any reply containing "SUCCESS:"; there is no distinct code for access denied.
		If Result.IndexOf("SUCCESS:") > -1 Then
			Return 1
		Else
			Return -1
		End If
	End Function

	Public Function SetUncorrectedCounts(ByVal NewCounts As Double) As Integer
		' Same formatting and success rule as SetCorrectedCounts, but with the "iru" command.
		Dim strNewCounts As String = Format(NewCounts, "00.##")
		Dim Result As String

		If boolIsConnected = False Then
			' Not connected to device
			Return -1
		End If

		DebugOut("SetUnCorrected:", strNewCounts)
		Result = SendCommand("iru" & strNewCounts, False, False, False, False, True, False, vbCr, "", 0, False)

		If Result.IndexOf("SUCCESS:") > -1 Then
			Return 1
		Else
			Return -1
		End If
	End Function

	Public Function ClearEventLog() As Boolean
		Dim Result As String

		If Not boolIsConnected Then
			' Not connected to device
			Return False
		End If

		' The command clears the event log, and the result is True only when the reply contains
		' "SUCCESS:".
		Result = SendCommand("ec", False, False, False, False, True, False, vbCr, "", 0, False)

		If Result.IndexOf("SUCCESS:") > -1 Then
			Return True
		Else
			Return False
		End If
	End Function

	Public Function ClearProfiles() As Boolean
		Dim Result As String

		If Not boolIsConnected Then
			' Not connected to device
			Return False
		End If

		' The command clears profiles, and the result is True only when the reply contains
		' "SUCCESS:".
		Result = SendCommand("pc", False, False, False, False, True, False, vbCr, "", 0, False)

		If Result.IndexOf("SUCCESS:") > -1 Then
			Return True
		Else
			Return False
		End If
	End Function

	Public Function ClearAlarms() As Boolean
		Dim Result As String

		If Not boolIsConnected Then
			' Not connected to device
			Return False
		End If

		' The command clears alarms, and the result is True only when the reply contains
		' "SUCCESS:".
		Result = SendCommand("ac", False, False, False, False, True, False, vbCr, "", 0, False)

		If Result.IndexOf("SUCCESS:") > -1 Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Set new date/time in the device
	''' </summary>
	Public Function SetDeviceTime(ByVal NewDate As Date, Optional ByRef ErrorMessage As String = "") As Boolean Implements IGasMeter.SetDeviceTime
		Dim strNewDate As String
		Dim Result As String, QueriedDeviceTime As Date = Nothing, QueriedPCTime As Date = Nothing, QueryMessage As String = ""

		If Not boolIsConnected Then
			' Not connected to device
			Return False
		End If

		' Set device date
		strNewDate = ConvDateTimeToString(NewDate, "-")

		' Setting the time is a two-step exchange: "ds" must first produce the date-format prompt,
		' and only then is the date string sent.
		Result = SendCommand("ds", False, False, False, False, True, False, vbCr, "", 0, False)

		' InStr returns a position, and any nonzero value counts as True; without the prompt the
		' method returns False and leaves ErrorMessage untouched.
		If InStr(Result, "Enter new datetime in format") Then


			Result = SendCommand(strNewDate, False, False, True, False, True, False, vbCr, "", 0, False)
			If Result.IndexOf("SUCCESS:") > -1 Then

				' After success the device time is queried again, but its outputs are not used
				' here and do not change the True result.
				QueryDeviceTime(QueriedDeviceTime, QueriedPCTime, QueryMessage)
				Return True

			Else

				' The raw device reply is handed back as the error text.
				ErrorMessage = Result

			End If
		End If

		Return False
	End Function

	Public Function SetDeviceBatteryDate(ByVal NewBatteryDate As Date) As Boolean
		Dim strNewDate As String
		Dim Result As String
		Dim Result2 As String

		If Not boolIsConnected Then
			' Not connected to device
			Return False
		End If

		' Set device date
		strNewDate = ConvDateTimeToString(NewBatteryDate, "-")

		' Any non-empty reply to "db" is taken as the prompt.
		Result = SendCommand("db", False, False, False, False, True, False, vbCr, "", 0, False)
		If Result.Length > 0 Then
			Result2 = SendCommand(strNewDate, False, False, False, True, True, False, vbCr, "", 0, False)
			' Success is judged by the device echoing the date string back, not by a "SUCCESS:"
			' marker.
			If Result2.IndexOf(strNewDate) > -1 Then
				Return True
			End If
		End If
		Return False
	End Function

	Public Function DeviceFileDelete(ByVal filename As String, Optional ByVal SuppressFileCommit As Boolean = False) As Integer
		Dim Result As String
		Dim Counter As Integer
		Dim Response As Integer

		' From revision 245 upward no command is sent, and the result is 1 for every name; from
		' 242 the same applies except for "newfirmware".
		If Device.SoftwareRevision >= 245 Then
			'Because firmware version 245 and greater automatically deletes and commits any nonexistent temporary files.
			'No need to delete temporary files or commit changes for 245+
			Response = 1

		ElseIf Device.SoftwareRevision >= 242 And filename <> "newfirmware" Then

			'Because these devices run a different operating system version that automatically deletes non-existent tmp files
			Response = 1

		Else
			' Stays -1 when not connected, when filename is Nothing, or after three replies that
			' match none of the markers below.
			Response = -1

			If boolIsConnected And filename IsNot Nothing Then
				Do While Counter < 3
					Result = SendCommand("fd" & filename, False, False, False, False, True, False, vbCr, "", 0, False)

					If Result.IndexOf("SUCCESS:") > -1 Then
						' For any name other than "#001", a successful delete returns the commit
						' result directly, so the cached "ft" reply below is not removed on that
						' path.
						If filename <> "#001" Then
							Return DeviceFileCommitCache(False, SuppressFileCommit)
						End If
						Response = 1
						Exit Do
					End If

					If Result.IndexOf(STR_ACCESS_DENIED) > -1 Then
						Response = -420
						boolAuthenticationRequired = True
						Exit Do
					End If

					' A missing file ends the retries at once, since repeating the delete cannot
					' succeed.
					If Result.IndexOf("file not found") > -1 Then
						Response = -408
						Exit Do
					End If

					Counter += 1
				Loop
			End If
		End If

		If Response = 1 Then
			' The key matches the "ft" read command built in DeviceFileRead, so a later read will
			' not reuse the cached reply for the deleted file.
			CommandResponseCache.Delete("ft" & filename)
		End If

		Return Response
	End Function

	Public Function DeviceFileCommitCacheIfRequested(Optional ByVal Unsuppress As Boolean = True) As Integer
		' Only a commit that DeviceFileCommitCache deferred is sent here.
		If boolRequestFileCommit = True Then
			' Do commit
			Return DeviceFileCommitCache(Unsuppress)
		Else
			If Unsuppress = True Then
				' With no pending commit, passing Unsuppress still lifts suppression so later
				' commits go out immediately.
				SuppressFileCommit = False
			End If
			Return 1
		End If
	End Function
	Public Function DeviceFileCommitCache(Optional ByVal Unsuppress As Boolean = False, Optional ByVal Suppress As Boolean = False) As Integer
		Dim Result As String
		Dim ErrorFlag As Integer = -1

		If boolIsConnected Then
			' While suppressed and not overridden, no command is sent; the deferral is recorded
			' and reported as success.
			If (boolSuppressFileCommit Or Suppress) And Not Unsuppress Then
				ErrorFlag = 1
				boolRequestFileCommit = True
			Else
				Result = SendCommand(VDS_CMD_FILE_COMMIT, False, False, False, False, False, False, vbCr, "", 0, False)
				If Result.IndexOf("SUCCESS:") > -1 Then
					ErrorFlag = 1
				End If
				' Both flags are cleared whether or not the device confirmed the commit, so a
				' failed commit is not retried automatically.
				boolSuppressFileCommit = False
				boolRequestFileCommit = False
			End If
		End If
		' Stays -1 when not connected, and neither flag changes in that case.
		Return ErrorFlag
	End Function
	Public Function DeviceFileTruncate(ByVal FileName As String, ByVal NewFileSize As Integer) As Integer
		Dim Result As String
		Dim RegExp As Regex
		Dim RegMatch As Match
		Dim ErrorFlag As Integer = -1

		RegExp = New Regex("file size is now (?<size>\d+) bytes.")

		' A size of zero or less returns -1 without contacting the device.
		If NewFileSize > 0 Then
			Result = SendCommand(VDS_CMD_FILE_TRUNCATE & FileName & "," & NewFileSize, False, False, True, False, True, False, vbCr, "", 0, False)

			If Result.StartsWith("SUCCESS:") Then

				RegMatch = RegExp.Match(Result)
				' Success needs both the "SUCCESS:" prefix and the size confirmation text.
				If RegMatch.Success = True Then
					ErrorFlag = 1
				End If
			Else
				' Error replies must equal the constants exactly, so a reply with extra text
				' around them falls through and stays -1.
				Select Case Result
					Case STR_ACCESS_DENIED
						ErrorFlag = -420
						boolAuthenticationRequired = True
					Case STR_FILE_NOT_EXIST
						ErrorFlag = -408
				End Select
			End If
		End If
		Return ErrorFlag
	End Function

	Public Function DeviceGetFileSize(ByVal FileName As String, ByRef ReturnedFileSize As Integer) As Integer
		Dim Result As String
		Dim RegExp As Regex
		Dim RegMatch As Match
		Dim ErrorFlag As Integer = -1

		RegExp = New Regex("file size is (?<size>\d+)")

		Result = SendCommand(VDS_CMD_FILE_GET_SIZE & FileName, False, False, True, False, True, False, vbCr, "", 0, False)

		If Result.StartsWith("SUCCESS:") Then

			RegMatch = RegExp.Match(Result)
			If RegMatch.Success = True Then
				' ReturnedFileSize is written only on success, and otherwise keeps the caller's
				' value.
				ReturnedFileSize = CInt(Val(RegMatch.Groups.Item("size").Value))
				ErrorFlag = 1
			End If
		Else
			Select Case Result
				Case STR_ACCESS_DENIED
					ErrorFlag = -420
					boolAuthenticationRequired = True
				Case STR_FILE_NOT_EXIST
					ErrorFlag = -408
			End Select
		End If

		Return ErrorFlag
	End Function

	Public Function DeviceGetFileCRC16(ByVal FileName As String, ByRef ReturnedCRC16 As String, Optional ByVal SuppressWaitingForResponseStatusMessage As Boolean = True) As Integer
		Dim Result As String
		Dim RegExp As Regex
		Dim RegMatch As Match
		Dim ErrorFlag As Integer = -1

		RegExp = New Regex("file CRC16 is (?<crc>\d+)")

		Result = SendCommand(VDS_CMD_FILE_GET_CRC & FileName, False, False, True, False, True, SuppressWaitingForResponseStatusMessage, vbCr, "", 0, False)

		If Result.StartsWith("SUCCESS:") Then

			RegMatch = RegExp.Match(Result)
			If RegMatch.Success = True Then
				' The CRC is returned as the device's decimal digit string, unconverted.
				ReturnedCRC16 = RegMatch.Groups.Item("crc").Value
				ErrorFlag = 1
			End If
		Else
			Select Case Result
				Case STR_ACCESS_DENIED
					ErrorFlag = -420
					boolAuthenticationRequired = True
				Case STR_FILE_NOT_EXIST
					ErrorFlag = -408
			End Select
		End If

		Return ErrorFlag
	End Function
	Public Function DeviceFileList() As String()
		Dim Result As String
		Dim Position As Integer
		Dim SplitText As String
		Dim ResultList As String()

		If boolIsConnected = False Then
			' Not connected to device
			Return Nothing
		End If

		Result = SendCommand("fl", False, False, False, False, False, False, vbCr, "", 0, False)

		' Without the ">" prompt the reply is treated as incomplete and Nothing is returned.
		If Result.IndexOf(">") > -1 Then
			' Finished

			Position = Result.IndexOf(INPUT_SEPARATOR)
			If Position = -1 Then
				Return Nothing
			End If

			Dim n As Integer

			' Find last new line char:
			n = InStrRev(Result, INPUT_SEPARATOR)
			If n < 1 Then
				Return Nothing
			End If

			' Get returned vale in text format:
			Try
				' The list lies between the first and last separators: with the first at index 5
				' and the last at 1-based 40, the substring starts at 7 with length 32, ending at
				' 38, just before index 39; a reply with one separator gives a negative length,
				' which is caught and returns Nothing.
				SplitText = Result.Substring(Position + 2, n - Position - 3)
			Catch ex As Exception

				' Position error
				' Just pass error, do not throw application errors
				Return Nothing
			End Try

			'  Split text array into string array
			Try
				ResultList = Split(SplitText, INPUT_SEPARATOR)
			Catch ex As Exception

				Return Nothing
			End Try

			Return ResultList
		End If


		Return Nothing
	End Function

	Private Function WaitUntilNotBusy(Optional ByVal Timeout As Single = 30) As Boolean
		Dim TimeoutCounter As Single
		Dim TimeAtStart As Long
		Dim TimeoutOccurred As Boolean

		TimeAtStart = 0
		TimeoutOccurred = False

		' Waiting for device to respond (s/b not busy anymore or continue)
		While CheckAbortConnectionRequested(Nothing) = False And FlagsIsBusy.Length > 0 And boolIsConnected
			If TimeoutExpired(TimeAtStart, Timeout, TimeoutCounter) = True Then
				TimeoutOccurred = True
				Exit While
			End If
			' Processing pending window messages between 20 ms sleeps lets other work clear its
			' busy tag while this loop waits.
			Application.DoEvents()
			Threading.Thread.Sleep(20)
		End While

		Return Not TimeoutOccurred
	End Function


	Private Function EnsureDeviceResponds(Optional ByVal TimeoutResponse As Single = 20) As Boolean
		Dim Result As String
		Dim i As Integer
		Dim Responded As Boolean = False
		Dim TimeoutCounter As Single = 0

		Dim TimeAtStart As Long
		Dim Timeout As Single = TimeoutResponse

		TimeAtStart = 0
		i = 5

		SetFlagState(FlagsIsBusy, "CHKRSP", True, False)

		While Not TimeoutExpired(TimeAtStart, Timeout, TimeoutCounter)
			If TimeoutCounter > 3 Then StatusCommand = "Waiting for device to respond (" & Format(TimeoutCounter, "0") & " of " & Format(Timeout, "0") & " seconds)..."

			' Sends ASCII ENQ and waits for ACK, repeating until an ACK arrives or the timeout
			' expires; after three seconds a progress message is posted to StatusCommand.
			objCommStream.Send(Chr(5))
			Result = objCommStream.Receive(False, Chr(6), 1, 0, False)
			If Result.EndsWith(Chr(6)) Then
				Responded = True
				Exit While
			End If
		End While

		SetFlagState(FlagsIsBusy, "CHKRSP", False, False)

		Return Responded
	End Function

	Public Sub ClearReceiveBuffer()
		Dim Result As String

		StatusCommand = "Clearing receive buffer..."

		' Keeps reading until a receive returns nothing or the stream is gone, discarding all
		' stale input before a new exchange.
		While Not (objCommStream Is Nothing)
			Result = objCommStream.Receive(True, "", 5, 0, False)
			If Result.Length = 0 Then Exit While
		End While

		StatusCommand = ""
	End Sub

	Public Function DeviceFileRead(ByRef outData As String, ByVal Filename As String) As Integer
		Dim Result As String
		Dim ErrorFlag As Integer = 0
		Dim Attempt As Integer = 0
		Dim RegExp As New Regex("\r\n\[CRC:(?<crc>\d+)\]$")
		Dim RegMatch As Match
		Dim command As String, CalculatedCRC As String
		Static Counter As Integer = 0

		outData = ""
		Counter += 1

		If boolIsConnected = False Then
			' A disconnected device is reported with the access-denied code -420, not -1.
			ErrorFlag = -420
		Else
			DebugOut("FileRead", Filename)

			While Attempt < 2
				outData = ""

				' The lowercased name is compared, so the constants can match only when written in
				' lowercase; site and factory data use their own commands, and every other name is
				' read with "ft".
				Select Case Filename.ToLower()
					Case VDS_FILE_SITEDATA
						command = "ps"
					Case VDS_FILE_FACTORYDATE
						command = "pf"
					Case Else
						command = "ft" & Filename
				End Select

				Result = SendCommand(command, False, False, True, False, False, False, vbCr, "", 0, False)
				SetFlagState(FlagsIsBusy, "DFR", True, False)

				If Result.Length > 0 Then
					If Result.IndexOf(STR_ACCESS_DENIED) > -1 Then
						' A user with file access rights gets the connection closed and moves to
						' the next attempt without an error code being set.
						If Device.User.CanAccessFiles Then
							Close()
						Else
							ErrorFlag = -420
							boolAuthenticationRequired = True
							Exit While
						End If
					Else
						If Result.EndsWith("not found.") Then
							ErrorFlag = -408
							Exit While
						End If

						RegMatch = RegExp.Match(Result)
						' The reply must end with CRLF followed by "[CRC:digits]"; the data before
						' that trailer is checked by computing its CRC16 with separators replaced
						' by CR and comparing the decimal strings.
						If RegMatch.Success Then
							outData = Left(Result, RegMatch.Index)
							CalculatedCRC = GetCRC16(outData.Replace(INPUT_SEPARATOR, vbCr)).ToString()
							If CalculatedCRC = RegMatch.Groups("crc").Value Then
								ErrorFlag = 1
								Exit While
							End If
							' A CRC mismatch (-3) or a missing trailer (-2) leads to one more
							' attempt, and the second attempt's outcome is the one returned.
							ErrorFlag = -3
						Else
							ErrorFlag = -2
						End If
					End If
				End If

				SetFlagState(FlagsIsBusy, "DFR", False, False)
				Attempt += 1
				WaitUntilNotBusy()
			End While
		End If

		SetFlagState(FlagsIsBusy, "DFR", False, False)

		' Every ASCII SUB character (code 26) is stripped from the returned data, even after a
		' failed read.
		If outData.IndexOf(Chr(26)) > -1 Then
			outData = Replace(outData, Chr(26), "")
		End If

		Counter -= 1

		Return ErrorFlag
	End Function


End Class
