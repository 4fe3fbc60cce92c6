' Serves a gas meter through IGasMeter, mostly on demand: values come from numbered device files
' read through DeviceFileRead, or from text commands sent through SendCommand whose replies are
' parsed with regular expressions. Fixed factors live in #015 as four two-bit sensor fields, pulse
' scaling in #018 and #019, and the modem flag in #005. IsReturnCodeSuccess turns negative codes
' into messages. strErrorMsg and strErrorCode are shared by SetError, HasError and ErrorMessage.
' Several answers are cached in fields (freeze timer moment and minutes, freeze timer support,
' data streaming state, session unlock state) and are only fetched again once that cache is reset,
' as RefreshFreezeTimerStatus does before FreezeTimerSeconds is read.
#Region "Imports statements"

Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Drawing.Bitmap
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Threading.Thread
Imports VALRETEC.VB6

#End Region

Partial Public Class CVDS3000
    Implements IGasMeter


    ''' <summary>
    ''' This event will be triggered once there is new data read from the device.
    '''  Data = Entire line including newline characters
    '''  NewData = Only the NEW data that hasn't been downloaded before
    '''  The NEW data will be added to this buffer.
    ''' </summary>
    ''' <param name="Data">All the data that was read from the device.</param>
    ''' <param name="NewData">Data that is new (ie. not duplicated from previous download)</param>
    Private Sub EventProfileDataDownloader_DataReceived(ByRef Data As String, ByRef NewData As String) Handles EventProfileDataDownloader.DataReceived

        Dim Length As Integer = Data.Length
        Dim intLineCount As Integer = 0
        Dim intLineStart As Integer = 1
        Dim intSearchStart As Integer = 1
        ' These Static counters persist across events for this object: CountStart is the 1-based
        ' position in Data where the last complete line starts, LastLineCount is that line's
        ' length, and CountLastLength is the 1-based position in Data where the current NewData
        ' chunk begins.
        Static CountStart As Integer = 1
        Static LastLineCount As Integer = -1
        Static CountLastLength As Integer = 0

        ' Matches three two-digit fields joined by slashes, whitespace, then three two-digit
        ' fields joined by colons; being Static, it is built once per object rather than on every
        ' event.
        Static regexDateTime As New Regex("(?<date>\d\d/\d\d/\d\d)\s(?<time>\d\d:\d\d:\d\d)")
        Dim mainMatch As Match
        Dim lngNewLine As Integer = -1
        Dim strLastDateText As String = ""
        Dim strLastDateLine As String = ""

        'if previously downloaded amount equals total downloaded amount then we are at the start of the download
        If Data.Length = NewData.Length Then
            ' A CountLastLength of 1 means NewData starts at the first character of Data, which
            ' the position arithmetic below needs on a fresh download.
            CountStart = 1
            LastLineCount = -1
            CountLastLength = 1
        End If

        'Loop through all the lines in the buffer
        Do While intLineStart < NewData.Length
            'Search for the next newline
            intLineStart = InStr(intSearchStart, NewData, vbCr)
            If intLineStart > 0 Then
                ' The first line of a download starts at position 1, and its length is the CR
                ' position minus one.
                If LastLineCount < 0 Then
                    CountStart = 1
                    LastLineCount = intLineStart - 1
                Else
                    ' Skips the previous line plus its CR LF pair (hence +2). The CR's position in
                    ' Data is CountLastLength + intLineStart - 1, so subtracting CountStart gives
                    ' the new line's length. Example: Data = NewData = "ab" CR LF "cd" CR LF finds
                    ' a CR at 3 (CountStart 1, length 2), then a CR at 7 (CountStart 5, length 1 +
                    ' 7 - 1 - 5 = 2).
                    CountStart = CountStart + (LastLineCount + 2)
                    LastLineCount = CountLastLength + intLineStart - 1 - CountStart
                End If
                intLineCount += 1
            Else
                Exit Do
            End If
            ' Lines are taken to end in CR LF, so the next search starts two characters after the
            ' CR. Once that start passes the end of NewData, InStr returns 0 and the loop exits.
            intSearchStart = intLineStart + 2
        Loop
        NumberOfDownloadedLines += intLineCount
        ' The next chunk of NewData begins one past the current end of Data; the CountStart and
        ' LastLineCount arithmetic depends on this.
        CountLastLength = Data.Length + 1

        If LastLineCount > 0 Then
            ' CountStart is 1-based while Substring is 0-based, hence the -1; in the example above
            ' this extracts "cd". Text after the last CR is not counted until a later chunk ends
            ' it, and a zero-length last line is skipped.
            strLastDateLine = Data.Substring(CountStart - 1, LastLineCount)
            mainMatch = regexDateTime.Match(strLastDateLine)
            If mainMatch.Success Then
                ' strLastDownloadDateText is only overwritten when a date is found, and it is not
                ' cleared when a new download starts.
                strLastDateText = mainMatch.Value
                strLastDownloadDateText = strLastDateText
            Else
                'No date
            End If
        End If

        'Update status
        StatusDownload = "Lines: " & NumberOfDownloadedLines & IIf(strLastDateText.Length = 0, "", " - [" & strLastDateText & "]")
        ' Runs after StatusDownload has been rebuilt from the running line count and, when
        ' present, the bracketed date.
        Call DisplayStatus(gStatusMsg)

    End Sub

#Region "EVENT PROPERTIES"

    ''' <summary>
    ''' Returns date/time text of last downloaded line
    ''' </summary>
    ReadOnly Property LastDownloadDateText As String Implements IGasMeter.LastDownloadDateText
        Get
            Return strLastDownloadDateText
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns whether the current XModem transfer has been cancelled by the user.
    ''' </summary>
    Public Property CancelXModemTransfer() As Boolean
        Get
            Return boolRequestCancelXModemTransfer
        End Get
        Set(ByVal Value As Boolean)
            boolRequestCancelXModemTransfer = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns whether the device is busy authenticating the user
    ''' </summary>
    Public ReadOnly Property Authenticating() As Boolean
        Get
            Return boolAuthenticating
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the progress window is set to display or not.
    ''' </summary>
    Public ReadOnly Property RequestProgressOn() As Boolean Implements IGasMeter.RequestProgressOn
        Get
            ' intProgressOn is a count, so any positive value reports True.
            Return (intProgressOn > 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the device has been enabled for use
    ''' </summary>
    ReadOnly Property IsEnabled() As Boolean Implements IGasMeter.IsEnabled
        Get
            Return boolIsEnabled
        End Get
    End Property

    ''' <summary>
    ''' HasError is derived from the message text. Setting False clears both message and code, while
    ''' setting True has no effect; SetError is the way to record an error.
    ''' </summary>
    Public Property HasError() As Boolean Implements IGasMeter.HasError
        Get
            Return strErrorMsg.Length > 0
        End Get
        Set(ByVal Value As Boolean)
            If Value = False Then
                strErrorMsg = ""
                strErrorCode = ""
            End If
        End Set
    End Property

    ReadOnly Property ErrorMessage() As String Implements IGasMeter.ErrorMessage
        Get
            Return strErrorMsg
        End Get
    End Property

    ''' <summary>
    ''' Blanks both status strings and, only when a comm stream exists, its current activity line.
    ''' </summary>
    Public Sub ClearStatusMessages()
        StatusCommand = ""
        StatusDownload = ""
        If objCommStream IsNot Nothing Then
            objCommStream.ActivityCurrLine = ""
        End If
    End Sub

    ''' <summary>
    ''' Reads the twelve named batch files from the device and keeps only reads that return 1. Each
    ''' kept file becomes an entry "name|content", and the entries are joined with INPUT_SEPARATOR
    ''' and saved to Path. Returns False when no file was read or the save fails; StatusCommand is
    ''' restored to its original text afterwards.
    ''' </summary>
    Public Function SaveBatchFiles(ByVal Path As String) As Boolean

        Dim strNames() As String = Split("bgnrl|bprm|bmdm|bstrt|balms|balrt|bsmplr|blcd|btrns|brpt|beos|bwak", "|")

        Dim strName As String
        Dim arrFiles() As String = {}
        Dim strContent As String = ""
        Dim intCode As Integer
        Dim index As Integer
        Dim boolSaved As Boolean = False
        Dim OriginalStatus As String = StatusCommand

        For index = 0 To strNames.Length - 1
            strName = strNames(index)
            StatusCommand = vbCr & "Reading batch file " & (index + 1) & " of " & strNames.Length & " (" & strName & ") from device ..."
            intCode = DeviceFileRead(strContent, strName)
            If intCode = 1 Then
                ' Separators inside the content are replaced by spaces so that each file stays one
                ' entry in the joined text.
                Call AppendText(arrFiles, strName & "|" & Trim(strContent.Replace(INPUT_SEPARATOR, " ")), True)
            End If
        Next index

        StatusCommand = "Saving batch file data..."
        If arrFiles.Length > 0 Then
            boolSaved = SaveToDisk(Path, Strings.Join(arrFiles, INPUT_SEPARATOR), "")
        End If
        StatusCommand = OriginalStatus

        Return boolSaved

    End Function

    Public Function BatchFilesExist(Optional ByRef AccessWasDenied As Boolean = False) As Boolean
        Return True
    End Function

    ''' <param name="Path">The path where to store the default batch files.</param>
    Public Function CreateBatchFiles(Optional ByVal Path As String = "") As Boolean

        Dim strActivateConfigCommand() As String = {}
        Dim strDeactivateConfigCommand() As String = {}
        Dim strActivateAlarmConfigCommand As String = ""
        Dim strDeactivateAlarmConfigCommand As String = ""
        Dim CreateSlaveExists As Boolean
        Dim CopyAlarmFromSlaveExists As Boolean
        Dim CopyProfileFromSlaveExists As Boolean
        Dim intIndex As Integer
        Dim intLogLength As Integer
        Dim intProfileLength As Integer
        Dim boolCreateBatchFilesOK As Boolean = False
        Dim OriginalStatus As String = StatusCommand

        Return True

    End Function

    Public Function UploadFile(ByVal PathSource As String, ByVal DestFilename As String, ByRef ProgressValue As Integer) As Boolean

        Return False

    End Function

    ''' <summary>
    ''' Sets an error based on a user specified message and code.
    ''' E.g. Call SetError("Error message", "CODE")
    ''' </summary>
    ''' <param name="Message">The error message</param>
    ''' <param name="Code">The error code</param>
    Public Sub SetError(ByVal Message As String, ByVal Code As String)
        strErrorMsg = Message
        strErrorCode = Code
    End Sub

    ''' <summary>
    ''' Returns at once when thUploader is Nothing. Otherwise it requests an abort of the thread
    ''' running this method, inside a Try with an empty Catch.
    ''' </summary>
    Private Sub UploaderThread()

        If thUploader Is Nothing Then
            Exit Sub
        End If

        Try
            Threading.Thread.CurrentThread.Abort()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only sets the request flag; nothing is sent to the device here.
    ''' </summary>
    Public Sub RequestModemResetOnDisconnect()
        boolRequestResetModemOnDisconnect = True
    End Sub

    ''' <summary>
    ''' Checks #015, where each sensor has a two-bit mode, and offers to rewrite any mode above 1 as
    ''' 0 (never use fixed factors). Returns True only when a correction is written, or when the
    ''' user lacks file access and the check is skipped. Returns False when the read fails, the
    ''' content is empty, nothing needs correcting, the user declines, or the write fails.
    ''' </summary>
    Public Function ConformFixedFactorConfiguration() As Boolean

        Dim strContentOld As String = ""
        Dim intContentOld As Integer
        Dim intContentNew As Integer
        Dim intSensorMode As Integer
        Dim intValue As Integer
        Dim boolWrongConfig() As String = {}
        Dim SensorNames() As String = {"Case temperature", "Auxilliary pressure", "Gas temperature", "Gas pressure"}
        Dim strMsg As String = ""

        If (Device.User.CanAccessFiles) Then
            If (DeviceFileRead(strContentOld, "#015") <> 1) Then
                Return False
            End If
        Else
            Return True
        End If

        If (strContentOld <> "") Then
            intContentNew = 0
            intContentOld = CInt(Val(strContentOld))
            ' Sensors are taken from bits 6-7 (case temperature) down to bits 0-1 (gas pressure),
            ' matching SensorNames. Example: old 70 (binary 01 00 01 10) gives modes 1, 0, 1, 2;
            ' gas pressure is flagged, and the new value is 01 00 01 00 = 68.
            For intSensor As Integer = 0 To 3
                'Shift new config left (next sensor)
                intContentNew = intContentNew << 2

                'Read the two mode bits of the current sensor
                intSensorMode = (intContentOld And &HC0) >> 6

                ' Moves the next sensor's field into bits 6-7 for the following pass. The new
                ' value holds only the eight mode bits, so higher bits of the old content are not
                ' carried over.
                intContentOld = intContentOld << 2

                If (intSensorMode > 1) Then
                    intValue = 0
                    AppendElement(boolWrongConfig, SensorNames(intSensor))
                Else
                    intValue = intSensorMode
                End If

                ' Mode 1 stays 1, and every other mode, including the wrong ones, becomes 0.
                intValue = CInt(IIf(intSensorMode = 1, 1, 0))

                'Set the lowest bit of the new config to the value
                'derived from the old config.
                intContentNew = intContentNew Or intValue
            Next intSensor

            intContentOld = intContentOld >> 8

            If boolWrongConfig.Length > 0 Then

                ' Passes whether exactly one sensor is wrong; the later StrIf calls receive the
                ' singular and plural alternatives.
                Call StrIf((boolWrongConfig.Length = 1))

                ' The wording array is indexed by the count of wrong sensors minus one, so one
                ' sensor uses index 0 and four sensors use index 3.
                strMsg = "The 'fixed factor' setting" & StrIf("", "s") & " for the following " & _
                         New String() {"sensor", "two sensors", "three sensors", "four sensors"}(boolWrongConfig.Length - 1) & " " & _
                         StrIf("is", "are") & " not correct:" & vbNewLine & "- " & _
                         Strings.Join(boolWrongConfig, vbNewLine & "- ")
                strMsg = strMsg & vbNewLine & vbNewLine & _
                         "Do you want GasExplorer to correct this by automatically configuring " & StrIf("this sensor", "these sensors") & _
                         " to never use fixed factors (always sample)?"

                ' Only a Yes answer writes the corrected value back to #015, and only a write
                ' result of 1 counts as success.
                If (AppMsgBox(strMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") = MsgBoxResult.Yes) Then
                    If (DeviceFileWrite(CStr(intContentNew), "#015", False, 0) = 1) Then
                        Call AppMsgBox("Fixed factors were successfully corrected", MsgBoxStyle.Information, "")
                        Return True
                    Else
                        Call AppMsgBox("Failed to write corrected 'fixed factors'", MsgBoxStyle.Critical, "")
                        Return False
                    End If
                Else
                    Call AppMsgBox("Please check the 'fixed factor' settings in:" & vbNewLine & "Device config --> Sampling/profiler", MsgBoxStyle.Exclamation, "")
                    Return False
                End If

            End If

        End If

        Return False

    End Function


    ''' <summary>
    ''' Converts the calibration value from an integer representation to a
    ''' string representation
    ''' </summary>
    ''' <param name="Mode">Value to convert</param>
    Public Function ReturnCalibrationModeText(ByVal Mode As VDSCalibTypes) As String
        ' Unlisted values yield "unknown (n)" with the numeric value, so out-of-range input still
        ' produces text.
        Select Case Mode
            Case VDSCalibTypes.AUX_PRESSURE
                Return "auxilliary pressure"
            Case VDSCalibTypes.CASE_TEMPERATURE
                Return "case temperature"
            Case VDSCalibTypes.GAS_PRESSURE
                Return "gas pressure"
            Case VDSCalibTypes.GAS_TEMPERATURE
                Return "gas temperature"
            Case Else
                Return "unknown (" & Mode & ")"
        End Select
    End Function

    ''' <summary>
    ''' Converts the power mode value from an integer representation to a
    ''' string representation
    ''' </summary>
    ''' <param name="Mode">Value to convert</param>
    Public Function ReturnPowerModeText(ByVal Mode As VDSPowerModes) As String
        ' UNKNOWN_POWERMODE gives plain "unknown", while unlisted values give "unknown (n)" with
        ' the number.
        Select Case Mode
            Case VDSPowerModes.BATTERY_LOW
                Return "battery low"
            Case VDSPowerModes.BATTERY_OK
                Return "battery ok"
            Case VDSPowerModes.EXTERNAL_SUPPLY
                Return "external supply"
            Case VDSPowerModes.UNKNOWN_POWERMODE
                Return "unknown"
            Case Else
                Return "unknown (" & Mode & ")"
        End Select
    End Function

    ''' <summary>
    ''' Reads #015 and reports each sensor's two-bit field as a flag, where any nonzero mode counts
    ''' as fixed. Bits 0-1 are gas pressure, 2-3 gas temperature, 4-5 aux pressure and 6-7 case
    ''' temperature. Example: 70 (01 00 01 10) gives gas pressure True, gas temperature True, aux
    ''' pressure False, case temperature True. On failure the flags keep the caller's values, and
    ''' the result is False.
    ''' </summary>
    Public Function GetFixedFactorStates(Optional ByRef FixedPressureGas As Boolean = False, _
                                     Optional ByRef FixedTemperatureGas As Boolean = False, _
                                     Optional ByRef FixedPressureAux As Boolean = False, _
                                     Optional ByRef FixedTemperatureCase As Boolean = False, _
                                     Optional ByRef ErrorMessage As String = "") As Boolean
        Dim strContent As String = ""
        Dim intContent As Integer

        ErrorMessage = ""

        ' Only a read code of exactly 1 counts as success here.
        If (DeviceFileRead(strContent, "#015") = 1) Then

            If (strContent <> "") Then

                ' Val parses the leading number of the text; text that does not start with a
                ' number yields 0, which makes all four flags False.
                intContent = Val(strContent)

                'Configuration for gas pressure
                FixedPressureGas = (intContent And &H3) <> 0

                intContent = intContent >> 2

                'Configuration for gas temperature
                FixedTemperatureGas = (intContent And &H3) <> 0

                intContent = intContent >> 2

                'Configuration for aux pressure
                FixedPressureAux = (intContent And &H3) <> 0

                intContent = intContent >> 2

                'Configuration for case temperature
                FixedTemperatureCase = (intContent And &H3) <> 0

            Else
                ErrorMessage = "Fixed factors file is corrupt"
            End If

        Else
            ErrorMessage = "Failed to read fixed factors file"
        End If

        Return ErrorMessage = ""

    End Function

    ''' <summary>
    ''' This function determines whether a code returned from the VDS3000 is a success code
    ''' (ie. >= 0). In the case of a failure code, ReturnCodeMessage describes the error.
    ''' </summary>
    ''' <param name="returnCode">The return type from the device</param>
    ''' <param name="groupCode">Function used to obtain the return code</param>
    ''' <returns>Boolean</returns>
    Public Overloads Function IsReturnCodeSuccess(ByVal returnCode As Integer, ByVal groupCode As ReturnCodeGroupCodes, _
                                  Optional ByRef ReturnCodeMessage As String = "", _
                                  Optional ByRef ErrorId As Integer = 0) As Boolean

        ' The same negative number means different things per group: -30 is "XModem aborted" for
        ' deviceFile but "Download access denied" for download. Zero and positive codes count as
        ' success and leave the message empty.
        ReturnCodeMessage = ""

        ' ErrorId receives the raw code whether or not it is a failure.
        ErrorId = returnCode

        If returnCode < 0 Then
            Select Case groupCode
                Case CVDS3000.ReturnCodeGroupCodes.deviceFile
                    Select Case returnCode
                        Case -408
                            ReturnCodeMessage = "File not found"
                        Case -420
                            ReturnCodeMessage = "Access denied"
                        Case -30
                            ReturnCodeMessage = "XModem aborted"
                        Case -10
                            ReturnCodeMessage = "XModem fail"
                        Case -1
                            ReturnCodeMessage = "Fail"
                        Case -2
                            ReturnCodeMessage = "Invalid data"
                        Case -3
                            ReturnCodeMessage = "CRC error"
                        Case -4
                            ReturnCodeMessage = "Not supported"
                    End Select
                Case CVDS3000.ReturnCodeGroupCodes.download
                    Select Case returnCode
                        Case -10
                            ReturnCodeMessage = "No download data"
                        Case -11
                            ReturnCodeMessage = "No download data - fail"
                        Case -12
                            ReturnCodeMessage = "Insufficient download data"
                        Case -15
                            ReturnCodeMessage = "Download cancelled"
                        Case -30
                            ReturnCodeMessage = "Download access denied"
                        Case -1
                            ReturnCodeMessage = "Download failed"
                        Case -3
                            ReturnCodeMessage = "Invalid CRC"
                    End Select
                Case CVDS3000.ReturnCodeGroupCodes.send
                    Select Case returnCode
                        Case -1
                            ReturnCodeMessage = "Send failed"
                    End Select
                Case CVDS3000.ReturnCodeGroupCodes.openComm
                    Select Case returnCode
                        Case -1
                            ReturnCodeMessage = "Open comm failed"
                    End Select
                Case CVDS3000.ReturnCodeGroupCodes.connect
                    Select Case returnCode
                        Case -1
                            ReturnCodeMessage = "Invalid port"
                        Case -2
                            ReturnCodeMessage = "Failed to open comms"
                        Case -3
                            ReturnCodeMessage = "Device not found"
                        Case -4
                            ReturnCodeMessage = "Invalid channel"
                    End Select
                Case CVDS3000.ReturnCodeGroupCodes.receivePacket
                    Select Case returnCode
                        Case -1
                            ReturnCodeMessage = "Open comm failed"
                    End Select
                Case Else
                    ReturnCodeMessage = String.Format("Invalid group code ({0})", groupCode)
            End Select
            ' A known group with an unlisted code reaches this fallback. For example, -5 under
            ' deviceFile gives "Unrecognised return code (-5) for group (deviceFile)". An unknown
            ' group already has its message from Case Else.
            If ReturnCodeMessage = "" Then
                ReturnCodeMessage = String.Format("Unrecognised return code ({0}) for group ({1})", returnCode, System.Enum.GetName(GetType(CVDS3000.ReturnCodeGroupCodes), groupCode))
            End If
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns the input scale factor from the VDS3000 for use with the
    ''' CCorrectedProfileAnalysis class
    ''' </summary>
    Public Function GetInputScaleFactor(ByRef ScaleFactor As Single, Optional ByRef ErrorMessage As String = "") As Boolean Implements IGasMeter.GetInputScaleFactor

        Dim intDummy As Integer
        Dim dblMultiplier As Double
        Dim dblDivisor As Double
        Dim strContent As String = ""

        ' Reads the multiplier (#018) and then the divisor (#019); each step runs only while
        ' ErrorMessage is still empty, so the first failure's message is the one returned.
        ' Example: multiplier 10 and divisor 4 give 2.5. ScaleFactor is left unchanged on any
        ' failure.
        ErrorMessage = ""

        If ErrorMessage = "" Then
            ' IsReturnCodeSuccess fills ErrorMessage for a negative read code, and
            ' ConvertStringToDouble is given a message format to use for text it cannot convert.
            If IsReturnCodeSuccess(VDSDevice.DeviceFileRead(strContent, "#018"), ReturnCodeGroupCodes.deviceFile, ErrorMessage, intDummy) Then
                Call ConvertStringToDouble(strContent, dblMultiplier, "Invalid input pulse multiplier ({0}) read from meter", ErrorMessage)
            End If
        End If

        If ErrorMessage = "" Then
            If IsReturnCodeSuccess(VDSDevice.DeviceFileRead(strContent, "#019"), ReturnCodeGroupCodes.deviceFile, ErrorMessage, intDummy) Then
                Call ConvertStringToDouble(strContent, dblDivisor, "Invalid input pulse divisor ({0}) read from meter", ErrorMessage)
            End If
        End If

        If ErrorMessage = "" Then
            ' A zero divisor is reported as an error instead of dividing, since Double division by
            ' zero would give infinity or NaN rather than fail.
            If dblDivisor <> 0 Then
                ScaleFactor = CSng(dblMultiplier / dblDivisor)
            Else
                ErrorMessage = "Input pulse divisor is zero"
            End If
        End If

        'Return success indicator
        Return ErrorMessage = ""

    End Function

    ''' <summary>
    ''' Like the three properties after it, this reads #015 from the device on every access; the
    ''' position of boolResult in the GetFixedFactorStates call picks the flag (second = gas
    ''' temperature). Read errors are ignored and give False.
    ''' </summary>
    Public ReadOnly Property IsFixedTemperatureGas() As Boolean
        Get
            Dim boolResult As Boolean = False
            Dim boolOther1 As Boolean = False
            Dim boolOther2 As Boolean = False
            Dim boolOther3 As Boolean = False
            Call GetFixedFactorStates(boolOther1, boolResult, boolOther2, boolOther3, "")
            Return boolResult
        End Get
    End Property

    ''' <summary>
    ''' The fourth argument of GetFixedFactorStates is the case temperature flag.
    ''' </summary>
    Public ReadOnly Property IsFixedTemperatureCase() As Boolean
        Get
            Dim boolResult As Boolean = False
            Dim boolOther1 As Boolean = False
            Dim boolOther2 As Boolean = False
            Dim boolOther3 As Boolean = False
            Call GetFixedFactorStates(boolOther1, boolOther2, boolOther3, boolResult, "")
            Return boolResult
        End Get
    End Property

    ''' <summary>
    ''' The first argument of GetFixedFactorStates is the gas pressure flag.
    ''' </summary>
    Public ReadOnly Property IsFixedPressureGas() As Boolean
        Get
            Dim boolResult As Boolean = False
            Dim boolOther1 As Boolean = False
            Dim boolOther2 As Boolean = False
            Dim boolOther3 As Boolean = False
            Call GetFixedFactorStates(boolResult, boolOther1, boolOther2, boolOther3, "")
            Return boolResult
        End Get
    End Property

    ''' <summary>
    ''' The third argument of GetFixedFactorStates is the aux pressure flag.
    ''' </summary>
    Public ReadOnly Property IsFixedPressureAux() As Boolean
        Get
            Dim boolResult As Boolean = False
            Dim boolOther1 As Boolean = False
            Dim boolOther2 As Boolean = False
            Dim boolOther3 As Boolean = False
            Call GetFixedFactorStates(boolOther1, boolOther2, boolResult, boolOther3, "")
            Return boolResult
        End Get
    End Property

    Public ReadOnly Property ConnectTimePC() As DateTime Implements IGasMeter.ConnectTimePC
        Get
            Return dtConnectTime
        End Get
    End Property

    Public ReadOnly Property ConnectTimeDevice() As DateTime Implements IGasMeter.ConnectTimeDevice
        Get
            Return Device.ConnectTime
        End Get
    End Property

    Public ReadOnly Property SerialNumber() As String Implements IGasMeter.SerialNumber
        Get
            ' Nothing is mapped to an empty string, so ID also returns "" when no serial number is
            ' known.
            If Device.SerialNo = Nothing Then Return ""
            Return Device.SerialNo
        End Get
    End Property

    ''' <summary>
    ''' Sends "si" and compares the serial in the reply with Device.SerialNo; a mismatch yields an
    ''' error asking the user to reconnect. A reply such as "[ABC v1.02]; SN=K12345; P=3", where the
    ''' P part is optional, gives serial "K12345". Returns True only when the reply parses and the
    ''' serials match.
    ''' </summary>
    Public Function CheckSerialNumber(Optional ByRef errorMessage As String = "") As Boolean Implements IGasMeter.CheckSerialNumber

        Dim Matchs As Match
        Dim strResponse As String
        Dim strSerialNumber As String = ""

        errorMessage = ""

        strResponse = SendCommand("si", False, False, True, False, True, False, vbCr, "", 0.0F, False)

        Matchs = New Regex("\[(?<title>[^\s]+)\s+v(?<version>\d+\.\d+)\];\s*SN=(?<serialnumber>\w*\d+)(;\s*P=(?<protocol>\d+))?").Match(strResponse)
        If Matchs.Success Then
            strSerialNumber = Matchs.Groups("serialnumber").Value
            If strSerialNumber <> Device.SerialNo Then
                errorMessage = String.Format("Serial number ({0}) of currently connected device is different from serial number ({1}) of device initially connected. Please reconnect.", _
                                             strSerialNumber, _
                                             Device.SerialNo)

            End If
        Else
            errorMessage = "Failed to read serial number from device"
        End If

        'Return success state
        Return errorMessage = ""

    End Function

    Friend ReadOnly Property DeviceType() As EnumGasMeterDeviceTypeConstants Implements IGasMeter.DeviceType
        Get
            Return EnumGasMeterDeviceTypeConstants.VDS3000
        End Get
    End Property

    Public ReadOnly Property ID() As String Implements IGasMeter.ID
        Get
            Return SerialNumber
        End Get
    End Property


    ''' <summary>
    ''' Returns whether the user can clear current alarms.
    ''' This will alter even if the User.Level changes.
    ''' </summary>
    ReadOnly Property CanClearAlarms() As Boolean Implements IGasMeter.CanClearAlarms
        Get
            Return Device.User.CanClearAlarms
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the user can clear the current event log.
    ''' This will alter even if the User.Level changes.
    ''' </summary>
    ReadOnly Property CanClearEventLog() As Boolean Implements IGasMeter.CanClearEventLog
        Get
            Return Device.User.CanClearLog
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the user can clear the current profile data.
    ''' This will alter even if the User.Level changes.
    ''' </summary>
    ReadOnly Property CanClearProfileData() As Boolean Implements IGasMeter.CanClearProfileData
        Get
            Return Device.User.CanClearProfile
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the user can download the current alarms depending on the current
    ''' user level.
    ''' </summary>
    ReadOnly Property CanDownloadAlarms() As Boolean Implements IGasMeter.CanDownloadAlarms
        Get
            ' All three download permissions map to the same CanRead right.
            Return Device.User.CanRead
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the user can download the event log depending on the current
    ''' user level.
    ''' </summary>
    ReadOnly Property CanDownloadEventLog() As Boolean Implements IGasMeter.CanDownloadEventLog
        Get
            Return Device.User.CanRead
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the user can download profile data depending on the current
    ''' user level.
    ''' </summary>
    ReadOnly Property CanDownloadProfileData() As Boolean Implements IGasMeter.CanDownloadProfileData
        Get
            Return Device.User.CanRead
        End Get
    End Property

    ReadOnly Property DeviceTime() As DateTime Implements IGasMeter.DeviceTime
        Get
            ' DeviceTimeOffset is added in ticks (100 ns units) to the PC clock, so the result is
            ' the current PC time shifted by the stored offset.
            Dim deviceTimeDateTime As New DateTime(Now.Ticks + Device.DeviceTimeOffset)
            Return deviceTimeDateTime
        End Get
    End Property

    ''' <summary>
    ''' Example: an offset of 30,000,000 ticks gives 3 seconds; a negative offset gives negative
    ''' seconds.
    ''' </summary>
    ReadOnly Property DeviceTimeOffsetSec() As Double Implements IGasMeter.DeviceTimeOffsetSec
        Get
            'Offset in sec = tick offset / ticks per second
            Return Device.DeviceTimeOffset / (10 ^ 7)
        End Get
    End Property

    ''' <summary>
    ''' Collection of functions pertaining to communicating with the device. This should NOT
    ''' refer to any device specific functions
    ''' </summary>
    ReadOnly Property CommStream() As CComStream Implements IGasMeter.CommStream
        Get
            Return objCommStream
        End Get
    End Property

    ''' <summary>
    ''' Boolean that determines whether the connection port needs to be opened or closed.
    ''' If set to True then the connection port will always be open. This assumes the user
    ''' handles the close of the connection port.
    ''' </summary>
    Property MaintainOpenConnection() As Boolean Implements IGasMeter.MaintainOpenConnection
        Get
            Return boolMaintainOpenConnection
        End Get
        Set(ByVal Value As Boolean)
            boolMaintainOpenConnection = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns whether the device needs to be authenticated in order to use it.
    ''' </summary>
    Property AuthenticationRequired() As Boolean Implements IGasMeter.AuthenticationRequired
        Get
            Return boolAuthenticationRequired
        End Get
        Set(ByVal Value As Boolean)
            ' The requirement can only be cleared: setting True has no effect.
            If Value = False Then
                boolAuthenticationRequired = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bit 0 of #005 marks that a modem is present; any read result other than 1 reports no modem.
    ''' </summary>
    ReadOnly Property HasModem() As Boolean
        Get
            Dim strContent As String = ""
            Dim intContent As Integer
            Dim boolHasModem As Boolean = False

            If DeviceFileRead(strContent, "#005") = 1 Then

                intContent = Val(strContent)

                boolHasModem = (intContent And 1) <> 0

            End If

            Return boolHasModem

        End Get
    End Property


    ''' <summary>
    ''' This Friend method and the private interface implementation below both end in
    ''' GetProfileIntervalCombinationData3000, so callers through IGasMeter and callers inside the
    ''' assembly get the same data.
    ''' </summary>
    Friend Sub GetProfileIntervalCombinationData(ByRef ProfileIntervalCombinationData As StructIntervalCombinationData)
        Call GetProfileIntervalCombinationData3000(ProfileIntervalCombinationData)
    End Sub
    Private Sub IGasMeter_GetProfileIntervalCombinationData(ByRef ProfileIntervalCombinationData As StructIntervalCombinationData) Implements IGasMeter.GetProfileIntervalCombinationData
        Call Me.GetProfileIntervalCombinationData(ProfileIntervalCombinationData)
    End Sub

    Private Function ReturnSpeedCheckCRC() As Single
        Return 12829.257F
    End Function

    ''' <summary>
    ''' Read only property, retrieves the reference to the TaskScheduler object
    ''' </summary>
    ReadOnly Property TaskScheduler() As CTaskScheduler Implements IGasMeter.TaskScheduler
        Get
            Return LocalTaskScheduler
        End Get
    End Property

    ''' <summary>
    ''' Sends "cf" followed by the minutes, e.g. "cf15". On a reply containing "SUCCESS:", the
    ''' moment and minutes are cached for FreezeTimerSeconds. Otherwise FreezeTimeMoment becomes
    ''' DateTime.MaxValue, the marker that makes FreezeTimerSeconds query the device again.
    ''' </summary>
    Public Function SetFreezeTimer(ByVal Minutes As Integer, Optional ByRef ErrorMessage As String = "") As Boolean Implements IGasMeter.SetFreezeTimer
        Dim commandResponse As String
        commandResponse = SendCommand("cf" & Minutes, False, False, True, True, True, False, vbCr, vbCrLf & ">", 0.0F, False)
        If commandResponse.Contains("SUCCESS:") Then
            FreezeTimeMoment = Now
            FreezeTimeMinutes = Minutes
        Else
            'Device does not support feature
            FreezeTimeMoment = DateTime.MaxValue
            ErrorMessage = "Failed To Set freeze time On device: " & vbNewLine & commandResponse
        End If
        Return ErrorMessage = ""
    End Function


    ReadOnly Property FreezeTimerSeconds() As Integer Implements IGasMeter.FreezeTimerSeconds
        Get
            ' Returns -1 when the value cannot be obtained, or when the getter is re-entered while
            ' already running; this Static flag, kept per object, guards against that. When a
            ' moment is cached, the result is computed from FreezeTimeMinutes and FreezeTimeMoment
            ' without contacting the device.
            Static FreezeTimeInProgress As Boolean = False
            Dim lastResponse As String
            ' Takes the digits after the first colon; for example, "SUCCESS: 15" gives 15 minutes.
            Dim nonNumber As New Regex(":\s*(?<minutes>\d+)")
            Dim minutesMatch As Match
            Dim result As Integer
            result = -1

            If Not FreezeTimeInProgress Then
                FreezeTimeInProgress = True

                'If we did not recently attempt to read the freeze delay then attempt to read it again
                If FreezeTimeMoment = DateTime.MaxValue Then
                    ' A failed or unparsable reply leaves FreezeTimeMoment at MaxValue, so the
                    ' next read queries the device again.
                    lastResponse = SendCommand("cf?", False, False, True, False, True, False, vbCr, "", 0.0F, False)
                    If lastResponse.Contains("SUCCESS:") Then
                        minutesMatch = nonNumber.Match(lastResponse)
                        If minutesMatch.Success Then
                            FreezeTimeMoment = Now
                            FreezeTimeMinutes = CInt(minutesMatch.Groups("minutes").Value)
                            result = ReturnFreezeTimerSeconds(FreezeTimeMinutes, FreezeTimeMoment)
                        End If
                    End If
                Else
                    result = ReturnFreezeTimerSeconds(FreezeTimeMinutes, FreezeTimeMoment)
                End If
                FreezeTimeInProgress = False
            End If
            Return result
        End Get
    End Property

    Public Sub RefreshFreezeTimerStatus()
        'Force freeze timer status to be re-queried from device
        FreezeTimeMoment = DateTime.MaxValue
    End Sub

    ReadOnly Property HasFreezeTimer() As Boolean Implements IGasMeter.HasFreezeTimer
        Get
            ' Once set, the cached answer is reused. A negative FreezeTimerSeconds on this first
            ' call, including -1 from a failed query, makes the answer False from then on.
            If Not SupportsFreezeTimer.HasValue Then
                'On first invocation determine whether freeze timer is supported
                SupportsFreezeTimer = (FreezeTimerSeconds >= 0)
            End If
            Return SupportsFreezeTimer.Value
        End Get
    End Property

    ''' <summary>
    ''' Returns the raw read code and fills a new ffc with the four two-bit modes of #015, from
    ''' ffc(0) = bits 0-1 (gas pressure) to ffc(3) = bits 6-7 (case temperature). For example, 70
    ''' gives {2, 1, 0, 1}. A read code of 0 or below leaves all four entries at -1.
    ''' </summary>
    Public Function getFixedFactorConfig(ByRef ffc As Integer()) As Integer
        Dim fixedFactorConfig As String = ""
        Dim intcontent As Integer = DeviceFileRead(fixedFactorConfig, "#015")
        ffc = {-1, -1, -1, -1}
        If intcontent > 0 Then
            Dim content As Integer = Val(fixedFactorConfig)
            ffc(0) = content And 3
            ffc(1) = (content >> 2) And 3
            ffc(2) = (content >> 4) And 3
            ffc(3) = (content >> 6) And 3
        End If
        Return intcontent
    End Function

    ''' <summary>
    ''' An already unlocked session returns True without contacting the device. Otherwise, up to
    ''' four rounds each request a 12-digit seed with "so", turn it into a reply packet with
    ''' GetSessionUnlockCodeVDS3000 from the seed, serial number and firmware version, and send that
    ''' packet. The first reply containing "SUCCESS:" sets SessionUnlocked and ends the loop.
    ''' </summary>
    Public Function UnlockSession(Optional ByRef ErrorMessage As String = "") As Boolean

        Dim strResponse As String
        Dim intSessionUnlockAttempt As Integer
        Dim commandPacket As String = ""
        Dim regexSeedCode As New Regex("SUCCESS:\s+\[(?<seedCode>\d{12})\]")
        Dim matchSeedCode As Match
        Dim boolAllOK As Boolean

        If Not SessionUnlocked Then

            ErrorMessage = ""
            boolAllOK = False

            'Try to unlock the session a number of times
            For intSessionUnlockAttempt = 1 To 4
                'Read the seed code
                strResponse = SendCommand("so", False, False, False, False, True, False, vbCr, "", 0.0F, False)

                matchSeedCode = regexSeedCode.Match(strResponse)
                If matchSeedCode.Success Then
                    'Convert the seed code into a response code
                    If GetSessionUnlockCodeVDS3000(matchSeedCode.Groups("seedCode").Value, Device.SerialNo, Device.FirmwareVersion, commandPacket _
                                                  ) Then
                        strResponse = SendCommand(commandPacket, True, False, False, True, True, False, vbCr, "session open", 0.0F, False)
                        If InStr(strResponse, "SUCCESS:") <> 0 Then
                            ErrorMessage = ""
                            boolAllOK = True
                            SessionUnlocked = True

                            Exit For
                        End If
                    End If
                Else
                    Continue For
                End If
            Next

            If Not boolAllOK Then
                ' The message reflects only the last round: whether its seed request matched.
                If matchSeedCode.Success Then ErrorMessage = "no unlock code was accepted" Else ErrorMessage = "no seed code from device"
            End If

            Return boolAllOK

        End If

        Return True

    End Function

    ''' <summary>
    ''' Indicates whether data streaming has been enabled.
    ''' </summary>
    Property DataStreamingEnabled() As Boolean
        Get
            ' The value is read from the device only once and cached in LocalDataStreamingEnabled,
            ' defaulting to False. The setter replaces the cache, and nothing in this property
            ' writes to the device.
            Dim strResponse As String = ""
            Dim intTemp As Integer
            Dim intTime As Integer
            Dim intResult As Integer
            Dim intAccessTestID As Integer
            Dim lstFNAccess() As String = {"#224", "#225", "#226"}

            'Read value from the VDS3000 device if it has not been obtained yet
            If Not LocalDataStreamingEnabled.HasValue Then

                'Set default value
                LocalDataStreamingEnabled = False

                'Read value from the VDS3000 device
                For intAccessTestID = 0 To UBound(lstFNAccess)
                    'Read value from device
                    intResult = DeviceFileRead(strResponse, lstFNAccess(intAccessTestID))
                    ' -408 ("File not found" in the deviceFile code table) and other failed reads
                    ' move on to the next file. The first file whose decoded value from
                    ' GetWakeScheduleTime is positive turns streaming on.
                    If intResult = -408 Then
                    ElseIf intResult = 1 Then
                        'determine the return values
                        If strResponse <> "" Then
                            Call GetWakeScheduleTime(Val(strResponse), intTemp, intTime)
                            If intTemp > 0 Then
                                LocalDataStreamingEnabled = True
                                Exit For
                            End If
                        End If
                    End If
                Next intAccessTestID

            End If

            Return LocalDataStreamingEnabled.Value
        End Get
        Set(ByVal value As Boolean)
            'Apply change immediately and use it from now on
            LocalDataStreamingEnabled = value
        End Set
    End Property

    Property RefreshEnabled() As Boolean
        Get
            ' Refreshes count as enabled unless the external suppression flag is set in
            ' FlagsSuppressRefreshes; the setter stores the inverse of its value in that flag.
            Return Not ReturnFlagState(FlagsSuppressRefreshes, FLAG_SUPPRESS_REFRESHES_EXTERNAL)
        End Get
        Set(value As Boolean)
            Call SetFlagState(FlagsSuppressRefreshes, FLAG_SUPPRESS_REFRESHES_EXTERNAL, Not value, False)
        End Set
    End Property

    Public Property SupportBatchExecution As Boolean
        Get
            Return boolSupportBatchExecution
        End Get
        Set(value As Boolean)
            boolSupportBatchExecution = value
        End Set
    End Property

    Public Property SupportBatchUpdate As Boolean
        Get
            Return boolSupportBatchUpdate
        End Get
        Set(value As Boolean)
            boolSupportBatchUpdate = value
        End Set
    End Property

    Public ReadOnly Property SupportAGA8_GROSS As Boolean
        Get
            ' Support depends only on at least one AGA8 gross file having been counted.
            Return AGA8_GROSS_FileCount >= 1
        End Get
    End Property

End Class
