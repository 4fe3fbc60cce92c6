' Downloads data from the connected meter and writes settings back to it, over one shared command
' stream: user permissions and passwords in device files #003 and #002, application reloads, the
' device clock, system status, the event log, profile data and alarm statuses. Most public methods
' first check boolIsConnected. They then use SendCommand or one of two packet-by-packet download
' loops, and fill Device, Events or an output string. The firmware or software revision, compared
' with VER_MAX_PROFILE_CRC_EOT and VER_MAX_PROFILE_CRC_EOL, picks the download protocol. Long
' transfers are bracketed by AssertStartOfReadWriteActivity/AssertEndOfReadWriteActivity and a
' FlagsIsBusy entry, and results come back as integer codes where 1 means success.
Imports System.Text.RegularExpressions
Partial Public Class CVDS3000
    Implements IGasMeter


    ''' <summary>
    ''' Returns -1 with no device, 0 for UNKNOWN and 1 on success. It returns -3 if #003 cannot be
    ''' read or written or #002 cannot be read, -4 if #002 has fewer than three lines, and -5 if #002 cannot
    ''' be written.
    ''' </summary>
    Public Function SetUserPermissions(ByRef userObj As VDSUser, Optional UpdatePassAsWell As Boolean = False) As Integer
        ' The connection is checked before anything else, so -1 means nothing was read or written.
        If Not boolIsConnected Then Return -1 'no device
        If userObj.UserType = VDSUserTypes.UNKNOWN Then Return 0 'not applicable
        ' Anonymous has no slot in #002, so the password step is switched off for it whatever the
        ' caller passed.
        If userObj.UserType = VDSUserTypes.ANONYMOUS Then UpdatePassAsWell = False
        ' Permissions in #003 exist only for anonymous, USER1 and USER2, one line each in that
        ' order. If the read gets no valid reply, -3 is returned and nothing is written. If the
        ' file is missing, fails its CRC or has fewer than three lines, all three lines start
        ' blank, so other users' permissions are cleared on write.
        If userObj.UserType <> VDSUserTypes.ADMINISTRATOR Then
            Dim lines() As String, result As Integer
            Dim strOutput As String = ""
            result = DeviceFileRead(strOutput, "#003")
            If result < 1 Then
                If result <> RETURN_CODE_FILE_NOT_FOUND And result <> RETURN_CODE_FILE_CRC_ERROR Then Return -3 'could not read device file
                lines = {"", "", ""}
            Else
                ' Lines past the third are kept and written back unchanged; only the line for this
                ' user's type is replaced.
                lines = Split(strOutput, INPUT_SEPARATOR)
                If lines.Length < 3 Then lines = {"", "", ""}
            End If
            ' Letters are appended in a fixed order, so a user allowed to read, calibrate and
            ' access files gets the line "rcf", and a user with no rights gets an empty line.
            Dim strLine As String = ""
            If userObj.CanRead Then strLine &= "r"
            If userObj.CanClearLog Then strLine &= "e"
            If userObj.CanClearAlarms Then strLine &= "a"
            If userObj.CanClearProfile Then strLine &= "p"
            If userObj.CanConfigAlarms Then strLine &= "n"
            If userObj.CanCalibrate Then strLine &= "c"
            If userObj.CanConfigDate Then strLine &= "d"
            If userObj.CanAccessFiles Then strLine &= "f"
            If userObj.CanReloadApps Then strLine &= "y"
            ' UNKNOWN has already returned and ADMINISTRATOR skips this block, so exactly one of
            ' these three assignments applies.
            If userObj.UserType = VDSUserTypes.ANONYMOUS Then lines(0) = strLine
            If userObj.UserType = VDSUserTypes.USER1 Then lines(1) = strLine
            If userObj.UserType = VDSUserTypes.USER2 Then lines(2) = strLine
            ' The lines were split on INPUT_SEPARATOR but are rejoined with vbCr before writing.
            strOutput = Join(lines, vbCr)
            result = DeviceFileWrite(strOutput, "#003", False, 0)
            If result < 1 Then Return -3 'Error writing device file

        End If
        ' Without the password flag, success is reported after the permission write alone; for an
        ' administrator this returns 1 without any device I/O.
        If Not UpdatePassAsWell Then Return 1 'ok
        If userObj.UserType = VDSUserTypes.ANONYMOUS Or userObj.UserType = VDSUserTypes.UNKNOWN Then Return 1 'ok
        Dim lines2() As String, result2 As Integer
        Dim strOutput2 As String = ""
        ' #002 holds the passwords of USER1, USER2 and ADMINISTRATOR in its first three lines.
        ' Unlike #003, any failed read here, including a missing file, aborts with -3.
        result2 = DeviceFileRead(strOutput2, "#002")
        If result2 < 1 Then Return -3 'could not read a simple file?
        lines2 = Split(strOutput2, INPUT_SEPARATOR)
        If lines2.Length < 3 Then
            Return -4 'unexpected format?
        Else
            If userObj.UserType = VDSUserTypes.USER1 Then lines2(0) = userObj.Password
            If userObj.UserType = VDSUserTypes.USER2 Then lines2(1) = userObj.Password
            If userObj.UserType = VDSUserTypes.ADMINISTRATOR Then lines2(2) = userObj.Password
            ' As with #003, extra lines are preserved and the file is rejoined with vbCr.
            strOutput2 = Join(lines2, vbCr)


            result2 = DeviceFileWrite(strOutput2, "#002", False, 0)
            If result2 < 1 Then Return -5 'Error writing device file
            Return 1 'ok
        End If
    End Function


    Public Function GetUsername() As String
        Return AuthUsername
    End Function



    ''' <summary>
    ''' Sends "yr" followed by a letter for the chosen application. It returns 1 when the reply
    ''' contains "SUCCESS:" or when waiting for the reply was suppressed, and -1 otherwise.
    ''' </summary>
    Public Function ReloadApplication(app As VDSApplications, Optional SuppressWaitForResponseMessage As Boolean = False) As Integer
        If Not boolIsConnected Then Return -1 'no device
        Dim strOut As String = ""
        ' Command caching is suppressed under the "RA" flag for the reload only, and the flag is
        ' cleared after the Select whichever case ran.
        SetFlagState(FlagsSuppressCommandCaching, "RA", True, False)
        Select Case app
            Case VDSApplications.ALL
                ' Only ALL, SYSTEM, MODEM and ZIGBEE pass SuppressWaitForResponseMessage on to
                ' SendCommand; the other applications always wait for the reply.
                strOut = SendCommand("yr*", False, False, False, False, False, SuppressWaitForResponseMessage, vbCr, "", 0, False)
            Case VDSApplications.ALARM
                strOut = SendCommand("yra", False, False, False, False, False, False, vbCr, "", 0, False)
            Case VDSApplications.SYSTEM
                strOut = SendCommand("yry", False, False, False, False, False, SuppressWaitForResponseMessage, vbCr, "", 0, False)
            Case VDSApplications.SAMPLER
                strOut = SendCommand("yrs", False, False, False, False, False, False, vbCr, "", 0, False)
            Case VDSApplications.PROFILER
                strOut = SendCommand("yrp", False, False, False, False, False, False, vbCr, "", 0, False)
            Case VDSApplications.MODEM
                ' Over a modem channel, the reset is deferred through
                ' RequestModemResetOnDisconnect and a synthetic "SUCCESS:" is set, so "yrm" is not
                ' sent and the result check passes.
                If Not CommStream Is Nothing Then
                    If CommStream.CurrentChannelType = CComStream.Channels.MODEM Then
                        RequestModemResetOnDisconnect()
                        strOut = "SUCCESS:"
                    End If
                End If
                If strOut = "" Then strOut = SendCommand("yrm", False, False, False, False, False, SuppressWaitForResponseMessage, vbCr, "", 0, False)
            Case VDSApplications.DISPLAY
                strOut = SendCommand("yrd", False, False, False, False, False, False, vbCr, "", 0, False)
            Case VDSApplications.ZIGBEE
                ' ZIGBEE differs from the other cases only in passing True as the fifth
                ' SendCommand argument.
                strOut = SendCommand("yrz", False, False, False, True, False, SuppressWaitForResponseMessage, vbCr, "", 0, False)
        End Select

        SetFlagState(FlagsSuppressCommandCaching, "RA", False, False)
        ' With the wait suppressed, 1 is returned even for an empty reply. Without it, an
        ' application matching no case leaves strOut empty and yields -1.
        If Not SuppressWaitForResponseMessage Then
            If Not strOut.IndexOf("SUCCESS:") > -1 Then
                Return -1
            End If
        End If
        Return 1
    End Function

    ''' <summary>
    ''' Reads the device clock with "dg" and records the PC time just before and after the send, to
    ''' judge whether the device clock agrees with the PC. It returns True only when the reply
    ''' contains "=", and it fills DeviceTime, QueryTimePC and Device.DeviceTimeOffset through ByRef
    ''' arguments and the shared Device.
    ''' </summary>
    Private Function QueryDeviceTime(Optional ByRef DeviceTime As DateTime = Nothing, Optional ByRef QueryTimePC As DateTime = Nothing, Optional ByRef ErrorMessage As String = "") As Boolean
        Dim strResp As String = ""
        Dim datePCPre As DateTime = Now
        Dim datePCPost As DateTime

        ErrorMessage = ""
        ' QueryTimePC and datePCPre both hold the PC time taken before the command is sent.
        QueryTimePC = Now() 'save PC time in case that becomes useful for the calling function
        datePCPre = QueryTimePC
        strResp = SendCommand("dg", False, False, False, False, True, False, vbCr, "", 0, False)
        datePCPost = Now

        ' The offset is reset first, so a reply without "=" returns False with the offset at 0 and
        ' DeviceTime untouched.
        Device.DeviceTimeOffset = 0
        Dim pos As Integer = strResp.IndexOf("=")
        If pos > -1 Then
            ' The timestamp is the trimmed text between "=" and the next CR, or the end of the
            ' reply if there is no CR.
            Dim pos2 As Integer = strResp.IndexOf(vbCr, pos)
            If pos2 = -1 Then pos2 = strResp.Length
            Dim timestamp As String = strResp.Substring(pos + 1, pos2 - pos - 1).Trim()

            With Device
                DeviceTime = GetDateFromString(timestamp, False)
                .DeviceTimeOffset = 0
                'We test only if CurrentDate has previously been retrieved
                If Not .CurrentDate = Date.MinValue Then
                    ' Worked example: the PC reads 10:00:00 before the send and 10:00:02 after,
                    ' and the device reports 10:00:05. That is outside the window, so QueryTimePC
                    ' becomes the midpoint 10:00:01 and the offset is 4 seconds, or 40,000,000
                    ' ticks.
                    If DeviceTime.Ticks >= datePCPre.Ticks And DeviceTime.Ticks <= datePCPost.Ticks Then
                        'good (assume test is within the same hour)
                        QueryTimePC = DeviceTime
                    Else
                        'not good (out of band)
                        'Use time in between datePCPre and datePCPost
                        QueryTimePC = New Date((datePCPre.Ticks / 2) + (datePCPost.Ticks / 2))
                        ' A positive offset means the device clock is ahead of the PC, measured in
                        ' ticks.
                        .DeviceTimeOffset = DeviceTime.Ticks - QueryTimePC.Ticks
                    End If
                End If

                ' If the timestamp could not be parsed into a date, the PC query time stands in as
                ' the device time.
                If DeviceTime = Date.MinValue Then DeviceTime = QueryTimePC
            End With
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Clears the dates held in Device and both time offsets, then refills CurrentDate from the
    ''' device clock through QueryDeviceTime. BatteryDate and FactoryDate stay at Date.MinValue
    ''' here.
    ''' </summary>
    Public Sub GetDateTime()
        If Not boolIsConnected Then Exit Sub
        Dim timePC As Date

        With Device
            .BatteryDate = Date.MinValue
            .ConnectTime = Date.MinValue
            .CurrentDate = Date.MinValue
            .FactoryDate = Date.MinValue
            .DeviceTimeOffset = 0
            ProposedDeviceTimeOffset = 0
            ' ErrorMessage is passed ByRef and QueryDeviceTime clears it to "".
            QueryDeviceTime(.CurrentDate, timePC, ErrorMessage)
            ' ConnectTime was just reset above and QueryDeviceTime does not touch it, so it always
            ' takes the newly read CurrentDate.
            If .ConnectTime = Date.MinValue Then .ConnectTime = .CurrentDate

        End With
    End Sub



    ''' <summary>
    ''' Issues "ys" and, on hardware revision 4 or later, "yp" and a read of file #077. The replies
    ''' are parsed into Device.Runtime, FreeMemory, PowerMode, VoltsExtern, VoltsBatt and
    ''' BatteryType.
    ''' </summary>
    Public Sub GetSystemInfo() 'calls a bunch of commands to get various readings (fw rev, free memory, etc)
        ' Matches text such as "ext: 12.34V. bat:3.60V", capturing vext "12.34" and vbat "3.60",
        ' without regard to case.
        Dim rgxVoltageStatus As New Regex("ext:\s*(?<vext>\d+\.\d+)V\.\s+bat:(?<vbat>\d+\.\d+)V", RegexOptions.IgnoreCase)
        If Not boolIsConnected Then Exit Sub
        With Device
            ' These sentinel values are set before querying, so a field missing from the reply
            ' stays recognisably unset.
            .Runtime = -1
            .PowerMode = VDSPowerModes.UNKNOWN_POWERMODE
            .FreeMemory = -1

        End With
        Dim strOut As String
        strOut = SendCommand("ys", False, False, False, False, False, False, vbCr, "", 0, False)
        ' A reply without the ">" prompt is treated as incomplete. The method exits with the
        ' sentinels set and the voltage fields not yet cleared.
        If strOut.Length = 0 OrElse Not strOut.IndexOf(">") > -1 Then Exit Sub
        Dim pos As Integer = strOut.IndexOf("RT:")
        Dim pos2 As Integer
        If pos > -1 Then
            pos2 = strOut.IndexOf(vbCr, pos)
            If pos2 = -1 Then pos2 = strOut.Length
            ' Each tagged value runs from after its three-character tag to the next CR, or to the
            ' end of the reply; the string is assigned to Runtime by implicit conversion.
            Dim str As String = strOut.Substring(pos + 3, pos2 - pos - 3).Trim()
            Device.Runtime = str

        End If
        pos = strOut.IndexOf("DF:")
        If pos > -1 Then
            ' The DF value ends at "kb" or, failing that, at the next space, so "DF: 512kb" gives
            ' "512". If neither is found, FreeMemory stays -1.
            pos2 = strOut.IndexOf("kb", pos)
            If pos2 = -1 Then pos2 = strOut.IndexOf(" ", pos)
            If pos2 > -1 Then
                Dim strTemp = strOut.Substring(pos + 3, pos2 - pos - 3).Trim()
                Device.FreeMemory = strTemp
            End If
        End If
        pos = strOut.IndexOf("PM:")
        If pos > -1 Then
            pos2 = strOut.IndexOf(vbCr, pos)
            If pos2 = -1 Then pos2 = strOut.Length
            Dim str As String = strOut.Substring(pos + 3, pos2 - pos - 3).Trim()
            ' Only the codes 0, 1 and 2 map to a power mode; any other text leaves
            ' UNKNOWN_POWERMODE.
            If str = "0" Then
                Device.PowerMode = VDSPowerModes.EXTERNAL_SUPPLY
            ElseIf str = "1" Then
                Device.PowerMode = VDSPowerModes.BATTERY_OK
            ElseIf str = "2" Then
                Device.PowerMode = VDSPowerModes.BATTERY_LOW
            End If
        End If

        'Also retrieve voltages
        Device.VoltsExtern = ""
        Device.VoltsBatt = ""
        Device.BatteryType = ""
        ' Revisions below 4 skip the voltage and battery queries, so those fields stay "".
        If Device.HardwareRevision < 4 Then
            'No S6
        Else
            strOut = SendCommand("yp", False, False, False, False, False, False, vbCr, "", 0, False)
            ' Exiting here leaves the voltages and the battery type as "".
            If strOut.Length = 0 OrElse Not strOut.IndexOf(">") > -1 Then Exit Sub
            Dim matched As Match = rgxVoltageStatus.Match(strOut)
            If matched.Success Then
                Device.VoltsExtern = matched.Groups("vext").Value
                Device.VoltsBatt = matched.Groups("vbat").Value
            End If

            'Also retrieve type of battery
            If VDSDevice.DeviceFileRead(strOut, "#077") > 0 Then
                ' "0" and "1" map to a battery type; any other content is kept with "?" appended,
                ' so "2" becomes "2?".
                If strOut = "0" Then Device.BatteryType = "non-rechargeable" Else If strOut = "1" Then Device.BatteryType = "rechargeable" Else Device.BatteryType = strOut & "?"

            End If
        End If
    End Sub


    ''' <summary>
    ''' Downloads the events since dateSince and splits each " | " separated line into Events.Items.
    ''' It returns 1 when all is well, -3 on a CRC mismatch, -15 if cancelled, -30 on access denied,
    ''' -2 on an incomplete reply and -1 when not connected.
    ''' </summary>
    Public Function GetEventsLog(dateSince As DateTime) As Integer
        Dim cmdResp As String, strTemp As String
        Dim rawBlockCrc16s As String, rawData As String, headerCrc16 As String
        Dim pos As Integer, pos2 As Integer
        Dim lines() As String, fields() As String

        Dim probeCount As Integer
        Dim originalStatusCommand As String = StatusCommand

        Dim lineA As String

        Dim returnCode As Integer

        Dim isOldFirmware As Boolean = False

        If Not boolIsConnected Then Return -1
        ' The list is emptied first, so an early exit leaves no stale events.
        ReDim Events.Items(-1)
        probeCount = 0
        headerCrc16 = ""
        rawData = ""
        rawBlockCrc16s = ""

        ' The date is sent as dd/MM/yy with the century removed; 5 March 2024 gives the command
        ' "er05/03/24".
        strTemp = Format(dateSince.Day, "00") & "/" & Format(dateSince.Month, "00") & "/" & Format(dateSince.Year - 2000, "00")
        ExpectedNumberOfDownloadLines = 0

        NumberOfDownloadedLines = 0
        ' The stream is exposed as the active downloader only while the transfer runs, and cleared
        ' right after.
        EventProfileDataDownloader = objCommStream

        objCommStream.AssertStartOfReadWriteActivity(True)
        Dim fullCommand As String = "er" & strTemp

        ' The numeric part of FirmwareVersion from its third character on picks the protocol.
        ' Versions up to VER_MAX_PROFILE_CRC_EOT send a plain command, and the reply is later
        ' checked against a trailing [CRC:...] line. Later versions use the ACK/NAK loop, which
        ' checks a CRC for each packet.
        If CInt(Val(Mid(Device.FirmwareVersion, 3))) <= VER_MAX_PROFILE_CRC_EOT Then
            cmdResp = SendCommand(fullCommand, False, False, False, False, True, False, vbCr, "", 0, False)
        Else
            ' The column header passed here seeds the result as its first line, and the parse
            ' below skips that line.
            cmdResp = DownloadData_ACK_NAK(fullCommand, New String() {"DATE/TIME         | SOURCE     | EVENT TYPE           | PARAMETER"})
            isOldFirmware = True
        End If

        objCommStream.AssertEndOfReadWriteActivity(True)
        EventProfileDataDownloader = Nothing
        StatusDownload = ""
        WaitUntilNotBusy(30)

        If Not boolDownloadCancelRequested Then
            If Not isOldFirmware Then
                'wait until CRC line comes in
                SetFlagState(FlagsIsBusy, "ELOG", True, False)
                ' Received text is appended until "[CRC:" appears. probeCount counts consecutive
                ' empty receives, resets whenever data arrives, and sends the method to the -2
                ' exit once it passes three.
                Do
                    ' Access denial is checked against the whole accumulated reply on every pass
                    ' and sets boolAuthenticationRequired.
                    If Not cmdResp.IndexOf(STR_ACCESS_DENIED) = -1 Then
                        SetFlagState(FlagsIsBusy, "ELOG", False, False)
                        boolAuthenticationRequired = True
                        Return -30
                    End If

                    pos = cmdResp.IndexOf("[CRC:")
                    If pos <> -1 Then
                        Exit Do

                    End If
                    If probeCount > 3 Then GoTo exitGetEvents
                    If objCommStream Is Nothing Then GoTo exitGetEvents
                    If probeCount = 0 Then StatusCommand = "Collecting more data..."
                    strTemp = objCommStream.Receive(False, vbCrLf & ">", MinimumTimeout, MinimumTimeout, False)
                    If strTemp.Length > 0 Then
                        cmdResp &= strTemp
                        probeCount = 0
                    Else
                        probeCount += 1
                    End If
                    If probeCount > 0 Then StatusCommand = "Receive retry " & probeCount & " of " & 3
                Loop
                SetFlagState(FlagsIsBusy, "ELOG", False, False)
                'append checking of embedded CRC for the entire data set
                pos2 = cmdResp.IndexOf("]", pos + 1)
                If pos2 = -1 Then
                    GoTo exitGetEvents
                End If
                ' The expected CRC is the text between "[CRC:" and the next "]". It is compared as
                ' a string with the decimal ToString of GetCRC16.
                rawBlockCrc16s = cmdResp.Substring(pos + 5, pos2 - pos - 5)
                'make sure we only use data after the column header
                pos = cmdResp.IndexOf(vbCrLf)
                If pos = -1 Then
                    GoTo exitGetEvents
                End If
                pos += 2
                'find the beginning of the last CRC line before the ">" prompt
                pos2 = InStrRev(cmdResp, vbCrLf & "[")
                If pos2 < 1 Then
                    GoTo exitGetEvents
                End If
                Try
                    ' A CRC line that comes before the data start gives a negative length, and the
                    ' catch turns that into -2.
                    rawData = cmdResp.Substring(pos, pos2 - pos - 1)
                Catch ex As Exception
                    Return -2
                End Try
                headerCrc16 = GetCRC16(rawData).ToString()
                If headerCrc16 = rawBlockCrc16s Then

                    returnCode = 1
                Else
                    returnCode = -3
                End If

            Else
                'old firmware case
                If cmdResp.Length = 0 Then GoTo exitGetEvents
                ' The ACK/NAK result has already been CRC-checked packet by packet, so it is used
                ' as is.
                rawData = cmdResp
                returnCode = 1
            End If
        Else
            'download cancelled...we still need to return something
            boolDownloadCancelRequested = False
            ' On cancel, the text from the first CRLF onward, or the whole reply if there is none,
            ' is still parsed, and -15 is returned.
            pos = cmdResp.IndexOf(vbCrLf)
            If pos < 0 Then pos = 0
            rawData = cmdResp.Substring(pos)
            returnCode = -15
        End If

        lines = Split(rawData, vbCrLf)
        ReDim Events.Items(lines.Length - 2)
        For pos = 1 To lines.Length - 1
            lineA = lines(pos)
            fields = Split(lineA, " | ")

            If fields.Length > 3 Then
                With Events.Items(pos - 1)
                    .TimeStr = fields(0).Trim()
                    .Source = fields(1).Trim()
                    .EventType = fields(2).Trim()
                    .Parameter = fields(3).Trim()
                End With
            End If
        Next
        Events.UploadDate = Now()
        pos = Events.Items.Length
        StatusCommand = originalStatusCommand
        Return returnCode
exitGetEvents:
        ' Every jump to this label clears the busy flag, restores the status text and returns -2.
        SetFlagState(FlagsIsBusy, "ELOG", False, False)
        StatusCommand = originalStatusCommand

        Return -2

    End Function

    ''' <summary>
    ''' On success rawOutput holds the profile text with the echoed command removed; on a cancel it
    ''' holds whatever arrived before the interruption.
    ''' </summary>
    Public Function GetProfileData(ByRef rawOutput As String, DateSince As Date, Optional MaxRetriesBadCRC As Integer = 0) As Integer 'returns the raw profile data

        'Returns:
        '   -30: need to authenticate
        '   -15: download interrupted
        '   -10: 0 new logs
        '    -3: CRC error (after retries repeat)
        '    -1: no device, no command response, or retries exhausted
        '     1: ok
        Dim cmdresp As String
        Dim rawCrc16 As String = ""
        Dim rawBlockCrc As String
        Dim pos As Integer = -1, pos2 As Integer = -1
        Dim rawData As String
        Dim posend As Integer = -1
        Dim headerOffset As Integer = -1
        Dim tempResult As Integer
        Dim doRetry As Boolean = False   'if data downloaded has invalid CRC, retry pre-determined number of times
        Dim numTries As Integer = 0      'number of times downloading profile data resulted in invalid CRC
        Dim isOldFirmware As Boolean = False
        Dim commandHeader As String = "date/time,gastemp,casetemp,gaspress,auxpress,uncorr,corr"
        'Add S6 voltage fields to the profiler column
        'Extract these fields only if S6
        If Device.HardwareRevision = 4 Then commandHeader &= ",vbat,vext"
        rawOutput = ""

        ' Uses the same dd/MM/yy date format as the event log; 5 March 2024 gives "pr05/03/24".
        Dim strDate As String = Format(DateSince.Day, "00") & "/" & Format(DateSince.Month, "00") & "/" & Format(DateSince.Year - 2000, "00")
        Dim cmd As String = "pr" & strDate

        Do
            'at the bottom of loop only, multiple Dows indicate a bad CRC
            doRetry = False
            ' Each pass starts at -1, so a disconnect or an empty reply ends the loop with -1.
            tempResult = -1
            If Not boolIsConnected Then GoTo resturn
            NumberOfDownloadedLines = 0
            EventProfileDataDownloader = objCommStream

            objCommStream.AssertStartOfReadWriteActivity(True)

            ' Revisions up to EOT use a plain command followed by a trailing CRC line. Revisions
            ' up to EOL use the ACK/NAK loop, and later ones the compressed ACKn/NAKn loop. Both
            ' loops set isOldFirmware, so the whole-block CRC check below is skipped.
            If Device.SoftwareRevision <= VER_MAX_PROFILE_CRC_EOT Then
                cmdresp = SendCommand(cmd, False, False, False, False, True, False, vbCr, "", 0, False)
            ElseIf Device.SoftwareRevision <= VER_MAX_PROFILE_CRC_EOL Then
                cmdresp = DownloadData_ACK_NAK(cmd, New String() {commandHeader})
                isOldFirmware = True
            Else
                cmdresp = DownloadData_ACKn_NAKn_Compression(cmd, New String() {commandHeader})
                isOldFirmware = True
            End If

            objCommStream.AssertEndOfReadWriteActivity(True)
            EventProfileDataDownloader = Nothing
            StatusDownload = ""

            ' For the plain command, the data starts after the echoed command and three more
            ' characters: "pr05/03/24" is 10 characters, so the offset is 13.
            If isOldFirmware Then headerOffset = 0 Else headerOffset = cmd.Length + 1 + 2

            If boolDownloadCancelRequested Then
                boolDownloadCancelRequested = False
                ' If "[INTERRUPTED]" is not found, IndexOf gives -1 and pos2 becomes -2, which
                ' falls back to the end of the reply. If the offset lies past pos2, rawOutput
                ' stays "".
                pos2 = cmdresp.IndexOf(vbCrLf & "[INTERRUPTED]") - 1
                If pos2 < 0 Then pos2 = cmdresp.Length - 1

                If pos2 >= headerOffset Then
                    rawOutput = cmdresp.Substring(headerOffset, pos2 - headerOffset + 1)
                End If

                tempResult = -15
            Else
                If cmdresp.Length > 0 Then
                    If Not cmdresp.IndexOf(vbCrLf & "SUCCESS: no profiles available to read") = -1 Then
                        tempResult = -10 'indicating 0 new logs
                    ElseIf Not cmdresp.IndexOf(STR_ACCESS_DENIED) = -1 Then
                        tempResult = -30
                        boolAuthenticationRequired = True
                    Else

                        If isOldFirmware Then
                            rawData = cmdresp
                            tempResult = 1 'default to return ok
                            GoTo afterCRCcheck
                        End If
                        ' The +2 turns "not found" into 1, hence the test pos > 1. When found, pos
                        ' is the index of "[", and the data ends at pos-5, leaving out the CRLF
                        ' and the two characters before it.
                        pos = cmdresp.IndexOf(vbCrLf & "[CRC:") + 2
                        If pos > 1 Then
                            posend = pos - 5
                            pos2 = cmdresp.IndexOf("]", pos + 1)
                            If pos2 > -1 Then rawCrc16 = cmdresp.Substring(pos + 5, pos2 - pos - 5)
                        Else
                            ' Without a CRC line, rawCrc16 stays empty and the result is -3.
                            posend = cmdresp.Length - 1
                        End If
                        If headerOffset <= posend Then
                            rawData = cmdresp.Substring(headerOffset, posend - headerOffset + 1)
                            If rawCrc16.Length > 0 Then
                                ' The CRC is computed over the extracted data with INPUT_SEPARATOR
                                ' appended, and compared as a decimal string.
                                rawBlockCrc = GetCRC16(rawData & INPUT_SEPARATOR).ToString

                                If rawCrc16 = rawBlockCrc Then
                                    tempResult = 1
                                Else
                                    tempResult = -3
                                End If
                            Else
                                tempResult = -3
                            End If
                        Else
                            ' When the offset lies beyond the data end, the whole reply is passed
                            ' out and marked -3.
                            rawData = cmdresp
                            tempResult = -3
                        End If
afterCRCcheck:
                        rawOutput = rawData
                    End If
                Else
                    'no response
                End If
            End If
            ' With MaxRetriesBadCRC above 0, the output is cleared and the download repeats up to
            ' that many times, then gives -1. With 0, a manual-mode user is asked whether to
            ' retry; automatic mode returns -3 with the data left in rawOutput.
            If tempResult = -3 Then
                If MaxRetriesBadCRC > 0 Then
                    rawOutput = ""
                    If numTries < MaxRetriesBadCRC Then
                        doRetry = True
                        numTries += 1
                        OutputConsoleMessage("Rejected profile data with invalid CRC. Retrying download (" & numTries & " of " & MaxRetriesBadCRC & ")", False, True)
                    Else
                        tempResult = -1
                    End If
                Else
                    If ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual Then
                        If AppMsgBox("Downloaded profile data is corrupt!" & vbCrLf & vbCrLf & _
                                    "Do you want to try again?", _
                                    MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "") = MsgBoxResult.Yes Then
                            numTries += 1
                            doRetry = True
                        End If
                    Else
                        'do nothing
                    End If

                End If
            End If

        Loop While doRetry

resturn:
        ' Every exit, including the early jump on disconnect, clears the status text and
        ' redisplays the status.
        StatusCommand = ""
        DisplayStatus(gStatusMsg)
        Return tempResult

    End Function

    ''' <summary>
    ''' Sends the command, then receives packets of payload, four hex CRC digits and an EOT. Each
    ''' verified packet is decompressed line by line with GetUncompressedLine and appended after
    ''' FirstLinesOfText. Each packet is answered with NAK or ACK followed by one byte, cI, which
    ''' the loop raises or lowers between 1 and 128. The text collected is returned joined with
    ''' CRLF.
    ''' </summary>
    Private Function DownloadData_ACKn_NAKn_Compression(Command As String, FirstLinesOfText() As String) As String
        Dim strRetData As String
        Dim strTest As String = ""
        Dim bRetVal As Boolean
        Dim strThisLineOfText As String

        Dim intReadTimeoutSeconds As Single = MinimumTimeout
        Dim intWriteTimeoutSeconds As Single = MinimumTimeout

        Dim ComEndOfTextSequence As String = Chr(CHAR_EOT) & "|>"
        Dim iPassCount As Integer = 0
        Dim iErrCount As Integer = 0
        Dim sDataToAppend() As String = {}
        Dim sTempData() As String = {}
        Dim bFirstPacket As Boolean = True
        Dim tempLine As String = ""
        Dim uncompressedLine As String = ""
        Dim rawLine As String = ""
        Dim rawCRC16 As String = ""
        Dim tempCRC16 As UInt16
        Dim goodRawLine As Boolean
        Dim iLineNumber As Integer, pos As Integer, pos2 As Integer
        Dim tempUncompressedData() As String = {}
        ' cu holds the minimum, starting and maximum values of cI, so the exchange starts at 64.
        Dim cu As Integer() = {1, 64, 128}
        Dim cI As Integer = cu(1), sI As Integer = 0, cIf As Integer = cI
        ' Static, so the regex is built once and shared across calls; each matching line updates
        ' strLastDownloadDateText, for example with "05/03/24 10:15:00".
        Static regexDateTime As New Regex("(?<date>\d\d/\d\d/\d\d)\s(?<time>\d\d:\d\d:\d\d)")
        Dim matched As Match
        Dim foundPrompt As Boolean = False
        strRetData = ""
        ' If the busy state does not clear, "" is returned without sending anything.
        If Not WaitUntilNotBusy(30) Then 'make sure we reset the flags prior to downloading
            GoTo exitBeforeDownload
        End If
        SetFlagState(FlagsIsBusy, "DWNDATACKnNAKn", True, False)
        AppendElements(sDataToAppend, FirstLinesOfText)



        objCommStream.Send(Command & vbCr)

        Do While Not CheckAbortConnectionRequested(objCommStream)

            '   Receive data - header lines terminate in a 0x0d,
            '                  the data ends with an Eot, 0x04
            bRetVal = True
            goodRawLine = False
            strThisLineOfText = objCommStream.Receive(False, ComEndOfTextSequence, intReadTimeoutSeconds, intWriteTimeoutSeconds, False)

            If strThisLineOfText.Length > 0 Then
                '   Nominal receive.
                foundPrompt = strThisLineOfText.Contains(">")
                If foundPrompt Then
                    'do not exit yet; the remaining line still has to be processed
                End If

                Dim lineEndingIndex As Integer = strThisLineOfText.IndexOf(Chr(CHAR_EOT))
                ' Packet layout: if EOT is at index 20, the payload is indices 0 to 15 and the CRC
                ' is indices 16 to 19.
                If lineEndingIndex >= 4 Then
                    rawLine = Left(strThisLineOfText, lineEndingIndex - 4)
                    rawCRC16 = strThisLineOfText.Substring(lineEndingIndex - 4, 4)

                    '   Response was an EOT....CRC compare the data.
                    If rawLine.StartsWith("pr", StringComparison.CurrentCultureIgnoreCase) Then
                        pos = rawLine.IndexOf(vbCr)
                        If pos > -1 Then
                            pos2 = rawLine.IndexOf(vbCrLf, pos + 1)
                            If pos2 > -1 Then
                                rawLine = rawLine.Substring(pos2 + 2)
                            Else
                                'error??
                            End If
                        Else
                            'error??
                        End If
                    End If
                    Try
                        ' CRC text that is not hex throws; the catch leaves the packet marked bad,
                        ' so it is NAKed.
                        tempCRC16 = Convert.ToUInt16(rawCRC16, 16)
                        If GetCRC16(rawLine) = tempCRC16 Then
                            goodRawLine = True
                        End If
                    Catch ex As Exception
                    End Try
                Else
                    ' Text with a prompt but no complete packet ends the download.
                    If foundPrompt Then Exit Do
                End If
            Else
                'no data received from the meter
                iPassCount += 1
                ' Empty receives are counted since the last good packet, which resets the count. The
                ' second one ends the loop, and whatever was decoded so far is returned.
                If iPassCount >= 2 Then Exit Do
            End If
            'we should have the raw data and the crc16 by now
            If goodRawLine Then
                ReDim tempUncompressedData(-1)
                sTempData = Split(rawLine, vbCrLf)
                For iLineNumber = 0 To sTempData.Length - 1
                    tempLine = sTempData(iLineNumber)
                    If Not tempLine = "" Then
                        ' bFirstPacket is True for the first line at the start and after any NAK,
                        ' and False after that.
                        If GetUncompressedLine(tempLine, uncompressedLine, bFirstPacket) Then
                            AppendElement(tempUncompressedData, uncompressedLine)
                            matched = regexDateTime.Match(uncompressedLine)
                            If matched.Success Then
                                strLastDownloadDateText = matched.Value
                            End If
                        Else
                            Exit For
                        End If
                        bFirstPacket = False
                    End If
                Next
                ' The loop variable equals Length only if no line failed to decompress. Otherwise
                ' the whole packet is discarded and NAKed.
                If iLineNumber = sTempData.Length Then
                    'decompression successful
                    sDataToAppend = AppendArray(sDataToAppend, tempUncompressedData)
                    bRetVal = False
                End If


            End If


            ' Worked NAK sequence from 64: the first two NAKs send 64, the third 63, the fourth 31
            ' and the fifth 15, never below 1. Each NAK also restarts the ACK streak.
            If bRetVal Then
                If iErrCount > 2 Then
                    cI = cI \ 2
                ElseIf iErrCount > 1 Then
                    cI -= 1
                End If
                If cI < cu(0) Then cI = cu(0)
                objCommStream.Send(Chr(CHAR_NAK) & Chr(cI))
                iErrCount += 1
                sI = 0
                bFirstPacket = True
            Else
                ' A good packet ending at the prompt ends the download without an ACK.
                If strThisLineOfText.Contains(vbCrLf & Chr(62)) Then Exit Do
                ' cI grows by one only from the third ACK in a row onward, so it sends 64, 64, 65,
                ' 66 and so on, capped at 128. An ACK also clears the error and empty-receive
                ' counts.
                If sI > 1 Then cI += 1
                If cI > cu(2) Then cI = cu(2)
                objCommStream.Send(Chr(CHAR_ACK) & Chr(cI))
                iErrCount = 0
                iPassCount = 0
                sI += 1
            End If
            cIf = cI


        Loop
        SetFlagState(FlagsIsBusy, "DWNDATACKnNAKn", False, False)
        ' An abort request, a prompt or the second empty receive leaves the loop, and whatever has
        ' been collected is returned.
        strTest = Join(sDataToAppend, vbCrLf)
        strRetData = strTest
exitBeforeDownload:
        Return strRetData

    End Function

    ''' <summary>
    ''' Sends the command and accepts one data line per packet. Each packet's trailer holds two
    ''' binary CRC bytes (low byte first), a flag byte and an EOT. It answers ACK for a verified
    ''' packet and NAK otherwise, and returns the collected lines after FirstLinesOfText, or ""
    ''' unless the prompt was reached.
    ''' </summary>
    Private Function DownloadData_ACK_NAK(Command As String, FirstLinesOfText() As String) As String
        Dim sDataToAppend() As String = {}

        Dim strRetData As String
        Dim iPassCount As Integer
        Dim bRetVal As Boolean
        Dim sDataCollection As String
        Dim strCheckHeader As String
        Dim sTempData() As String = {}
        Dim l_StrReceived As String

        Dim intReadTimeoutSeconds As Single = MinimumTimeout
        Dim intWriteTimeoutSeconds As Single = MinimumTimeout

        Dim ComEndOfTextSequence As String = Chr(CHAR_EOT) & "|>"
        Dim boolGoodResponse As Boolean
        Dim boolCommandPromptReached As Boolean = False

        ' Unlike the compressed loop, the download goes ahead even if the busy wait times out.
        WaitUntilNotBusy(30)
        SetFlagState(FlagsIsBusy, "DWNDATACKNAK", True, False)
        AppendElements(sDataToAppend, FirstLinesOfText)
        objCommStream.Send(Command & vbCr)
        iPassCount = 0
        Do While Not CheckAbortConnectionRequested(objCommStream)
            '   Receive data - header lines terminate in a 0x0d,
            '                  the data ends with an Eot, 0x04
            bRetVal = True
            sDataCollection = objCommStream.Receive(False, ComEndOfTextSequence, intReadTimeoutSeconds, intWriteTimeoutSeconds, False)
            If sDataCollection.Length > 0 Then
                '   Nominal receive.
                sTempData = Split(sDataCollection, vbCrLf)
                '   Check for ending character (Eot)
                l_StrReceived = Right(sDataCollection, 1)
                If l_StrReceived = Chr(CHAR_EOT) Then
                    If sTempData.Length > 1 Then
                        strCheckHeader = sTempData(sTempData.Length - 2)
                        strRetData = sTempData(sTempData.Length - 1)
                        ' If the CRC bytes are themselves CR and LF, Split yields an empty element
                        ' and a two-character tail. The CRLF is restored and the data line is
                        ' taken from one element further back.
                        If strRetData.Length = 2 And sTempData(sTempData.Length - 2) = "" And sTempData.Length > 2 Then
                            '   Watch for having to slide back an index to get previous line and new CRC line.
                            strCheckHeader = sTempData(sTempData.Length - 3)
                            strRetData = vbCrLf & strRetData
                        End If
                        If strRetData.Length = 4 Then
                            '   Response was an EOT....CRC compare the data.
                            boolGoodResponse = False

                            Dim tmp() As Integer = {Asc(Mid(strRetData, 1, 1)), Asc(Mid(strRetData, 2, 1)), Asc(Mid(strRetData, 3, 1))}
                            ' It was found that the 103 protocol compression scheme was stripping out valid characters from the 
                            ' CRC, leaving a character with all bits set to zero. This caused a failure in the data integrity 
                            ' sends of data.  This checks for this and does an airbrush if this occurs.
                            If (tmp(2) And &H3) = &H3 Then ' Set bits to zero
                                ' When both bits of mask 3 are set, a low CRC byte of 1 is read as
                                ' 0; any other value marks the packet bad, so it is NAKed. Mask 5
                                ' applies the same rule to the high byte.
                                If (tmp(0) = 1) Then tmp(0) = 0 Else boolGoodResponse = True
                            End If

                            If (tmp(2) And &H5) = &H5 Then
                                If (tmp(1) = 1) Then tmp(1) = 0 Else boolGoodResponse = True
                            End If

                            If boolGoodResponse = False Then
                                Dim l_Crc16 As UInt16
                                ' The CRC covers the data line plus CRLF; trailer bytes 0x34 and
                                ' 0x12 give the value 0x1234.
                                l_Crc16 = GetCRC16(strCheckHeader & vbCrLf)
                                Dim l_UInt16 As UInt16
                                l_UInt16 = 256 * tmp(1) + tmp(0)
                                If l_Crc16 = l_UInt16 Then
                                    ' Response was EOT and CRC good.
                                    AppendElement(sDataToAppend, strCheckHeader)
                                    bRetVal = False
                                    iPassCount = 0
                                Else
                                    ' CRC Failed.
                                End If
                            End If
                        Else
                            ' No header, or no data
                        End If
                    Else
                        '
                    End If
                ElseIf l_StrReceived = Chr(62) Then
                    ' A prompt as the last character is the only exit that returns data.
                    boolCommandPromptReached = True
                    Exit Do
                Else
                    ' Unknown response.

                End If

            Else
                '   No reaction to the request.
                iPassCount += 1
                ' Two consecutive empty receives end the loop, and "" is returned because the
                ' prompt was never reached.
                If iPassCount >= 2 Then Exit Do
            End If

            ' Send a response.
            If bRetVal = True Then
                ' No data, Bad CRC - Send a NAK.
                objCommStream.Send(Chr(CHAR_NAK))
            Else
                ' Received data with a good CRC, send an ACK.
                objCommStream.Send(Chr(CHAR_ACK))
            End If

        Loop

        SetFlagState(FlagsIsBusy, "DWNDATACKNAK", False, False)
        If boolCommandPromptReached Then
            l_StrReceived = Join(sDataToAppend, vbCrLf)
        Else
            l_StrReceived = "" 'abort?
        End If
        Return l_StrReceived
    End Function


    ''' <summary>
    ''' Sends "ar" and saves the raw reply to FilePath. It returns -420 on access denied, -1 with a
    ''' message box if the file cannot be written, and 1 otherwise.
    ''' </summary>
    Public Function ExportAlarmStatuses(ByRef FilePath As String) As Integer
        Dim resp As String = ""
        resp = SendCommand("ar", False, False, True, False, True, False, vbCr, "", 0, False)
        If resp.Contains(STR_ACCESS_DENIED) Then Return -420
        If Not SaveToDisk(FilePath, resp, FilePath) Then
            AppMsgBox("Could not write alarms status to the following path:" & vbCrLf & FilePath & vbCrLf & "Make sure you have write-access to this directory.", MsgBoxStyle.Critical, "")
            Return -1
        End If
        Return 1

    End Function

End Class
