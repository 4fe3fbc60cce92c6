' Controls the meter's modem and uploads files to the device over XModem, as part of the CVDS3000
' class. Modem queries send short text commands through SendCommand and read the SUCCESS:/FAIL:
' replies. When access is denied they can optionally log in again with the configured password.
' XModemTransfer pads the data to whole packets, starts the upload with a text command, then
' drives the packet exchange directly on objCommStream, and finally compares a CRC16 from GetCRC16
' with the one the device reports. During an upload the "XMT" busy and refresh-suppress flags are
' set and the stream's byte delay is changed; these are restored before the method returns.
#Region " Option Statements "

Option Explicit On
Option Strict On
Option Infer Off
Imports VALRETEC.CVDS3000
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Text.RegularExpressions
#End Region

Partial Public Class CVDS3000
    Implements IGasMeter


#Region " Private Constants "

#End Region

#Region " Private Variables "

#End Region

#Region " Public Variables "

#End Region

#Region " Private Constants "


#End Region

#Region " Private Variables "

    '###############################################################################

    '###############################################################################

#End Region

#Region " Properties "

    '###############################################################################
    '## Properties:
    '###############################################################################

#End Region

    ''' <summary>
    ''' Reads the modem power state with "ms"; the result is True only when ErrorMessage is still
    ''' empty at the end. An attempt that gets an empty reply moves on to the next one, and the
    ''' first non-empty reply ends the attempt loop whether it succeeded or not.
    ''' </summary>
    Public Function GetModemOnState(ByRef ReturnedModemIsOn As Boolean, Optional ByRef ErrorMessage As String = "", Optional ByVal AutoReAuthenticate As Boolean = False, Optional ByVal MaxAttempts As Integer = 3) As Boolean
        Dim strResponse As String
        Dim boolRestartLoop As Boolean = True
        Dim intLoopAuthentication As Integer = 0
        ErrorMessage = ""
        ' After a successful re-login the flag is raised again, so the whole set of attempts runs
        ' once more from attempt 1.
        While boolRestartLoop = True
            boolRestartLoop = False
            For intLoopAuthentication = 1 To MaxAttempts
                strResponse = SendCommand("ms", False, False, True, False, False, False, vbCr, "", 0.0F, False)
                If strResponse = "" Then Continue For           'Command is already being processed or all critical errors prevent processing.
                If strResponse.StartsWith("SUCCESS:") Then
                    ' Any SUCCESS reply counts as an answer; the state is On only when the text
                    ' ends in "ON.", so every other success reply reads as Off.
                    ReturnedModemIsOn = (strResponse.EndsWith("ON."))
                Else
                    If strResponse.ToLower.IndexOf("fail: access denied!") > -1 Then
                        If AutoReAuthenticate = True Then
                            ' Re-login sends "se" followed by the configured password through
                            ' VDSDevice rather than this instance; only a reply containing
                            ' SUCCESS: leads to another round of "ms".
                            strResponse = VDSDevice.SendCommand("se" & modSettings.Config.LoginPassword, False, False, True, False, False, False, vbCr, "", 0.0F, False)
                            If strResponse.IndexOf("SUCCESS:") = -1 Then
                                ErrorMessage = "Access denied. Failed to re-authenticate"
                            Else
                                'Routine was successful
                                boolRestartLoop = True
                            End If
                        Else
                            ErrorMessage = "Access denied"
                        End If
                    Else
                        ErrorMessage = "Failed to get modem state: " & strResponse
                    End If
                End If
                Exit For
            Next
            ' When every attempt returned empty, the For counter ends at MaxAttempts + 1, e.g. 4
            ' for the default 3. With MaxAttempts 0 the body is skipped and the counter is 1, so
            ' this message is also set.
            If intLoopAuthentication > MaxAttempts Then ErrorMessage = "Failed to get modem status in " & MaxAttempts & " attempts"
        End While
        Return (ErrorMessage = "")
    End Function

    ''' <summary>
    ''' Changes the modem power only when it differs from the current state, which is first read
    ''' through GetModemOnState with three attempts. The Xor is True exactly when the current and
    ''' requested states differ.
    ''' </summary>
    Public Function SetModemOnState(ByVal NewState As Boolean, Optional ByVal ErrorMessage As String = "", Optional ByVal AutoReAuthenticate As Boolean = False, Optional ByVal MaxAttempts As Integer = 2) As Boolean
        Dim intLoopAuthentication As Integer
        Dim strResponse As String
        ErrorMessage = ""
        Dim boolModemOn As Boolean
        If GetModemOnState(boolModemOn, ErrorMessage, AutoReAuthenticate, 3) = True Then

            If boolModemOn Xor NewState Then
                For intLoopAuthentication = 1 To MaxAttempts
                    ' The not-responding dialog is suppressed only for the switch command and is
                    ' turned back on before the reply is inspected.
                    SuppressNotRespondingDialog = True
                    ' "ms1" turns the modem on and "ms0" turns it off; unlike the query, the reply
                    ' only needs to contain SUCCESS: somewhere.
                    strResponse = SendCommand(If(NewState, "ms1", "ms0"), False, False, True, False, False, False, vbCr, "", 0.0F, False)
                    SuppressNotRespondingDialog = False
                    If strResponse = "" Then Continue For           'Command is already being processed or all critical errors prevent processing.
                    If strResponse.Contains("SUCCESS:") = False Then
                        ErrorMessage = "Failed to set modem state" & vbNewLine & strResponse
                    End If
                    Exit For
                Next
            End If
        End If
        Return (ErrorMessage = "")
    End Function

    ''' <summary>
    ''' Queries signal strength with "mg", allowing one attempt per pass, and follows the same
    ''' re-login and restart pattern as GetModemOnState.
    ''' </summary>
    Public Function GetModemSignalStrengthPercent(ByRef ReturnedSignalStrengthPercent As Double, Optional ByVal ErrorMessage As String = "", Optional ByVal AutoReAuthenticate As Boolean = False) As Boolean
        Dim strResponse As String
        Dim boolRestartLoop As Boolean = True
        Dim intLoopAuthentication As Integer = 0
        Dim intMaxAttempts As Integer = 1
        ' The pattern needs this literal text with an integer and a percent sign, e.g. "signal
        ' strength is 73%." gives the group value "73" and a result of 73.
        Dim regExDBM As New Regex("signal strength is (?<strength>\d+)\%\.")
        ErrorMessage = ""
        While boolRestartLoop = True
            boolRestartLoop = False
            For intLoopAuthentication = 1 To intMaxAttempts
                strResponse = SendCommand("mg", False, False, True, False, False, False, vbCr, "", 0.0F, False)
                If strResponse = "" Then Continue For           'Command is already being processed or all critical errors prevent processing.
                If strResponse.Contains("SUCCESS:") = True Then
                    Dim Match As Match = regExDBM.Match(strResponse)
                    ' A SUCCESS reply without that phrase is reported as an error and leaves the
                    ' returned value untouched.
                    If Match.Success = True Then
                        Dim SignalStrengthAsString As String = Match.Groups("strength").Value
                        ReturnedSignalStrengthPercent = CType(SignalStrengthAsString, Double)
                    Else
                        ErrorMessage = "Failed to extract signal strength from response: " & strResponse
                    End If
                Else
                    If strResponse.ToLower.IndexOf("fail: access denied!") > -1 Then
                        If AutoReAuthenticate = True Then
                            strResponse = VDSDevice.SendCommand("se" & modSettings.Config.LoginPassword, False, False, True, False, False, False, vbCr, "", 0.0F, False)
                            If strResponse.IndexOf("SUCCESS:") = -1 Then
                                ErrorMessage = "Access denied. Failed to re-authenticate"
                            Else
                                'Routine was successful
                                boolRestartLoop = True
                            End If
                        Else
                            ErrorMessage = "Access denied"
                        End If
                    Else
                        ErrorMessage = "Failed to get modem signal strength: " & strResponse
                    End If
                End If
                Exit For
            Next
            If intLoopAuthentication > intMaxAttempts Then ErrorMessage = "Failed to get modem signal strength in " & intMaxAttempts & " attempts"
        End While
        Return (ErrorMessage = "")
    End Function

    ''' <summary>
    ''' Modem status text is only available when the stream's current channel is the modem; with no
    ''' stream or another channel, an empty string is returned.
    ''' </summary>
    Public Function GetModemStatusText() As String Implements IGasMeter.GetModemStatusText
        If Not objCommStream Is Nothing Then
            If objCommStream.CurrentChannelType = CComStream.Channels.MODEM Then Return objCommStream.GetModemStatusText
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Estimates progress from elapsed time rather than bytes. A call with TargetPeriod above zero
    ''' starts a session in the Static fields, and later calls without arguments scale the target by
    ''' the elapsed fraction. For example, TargetPeriod 10 and ProgressTarget 1000 with 4 seconds
    ''' elapsed give 0.4 and ProgressXModem 400.
    ''' </summary>
    Private Sub CallBackXModemCRCProgress(Optional ByVal TargetPeriod As Single = 0.0F, Optional ByVal ProgressTarget As Integer = 0)
        Static SessionStartTicks As Long = 0
        Static SessionDurationSec As Single = 0.0F
        Static SessionProgressTarget As Integer = 0
        Dim ProgressPct As Single
        Dim ProgressCurr As Single = 0.0F
        If TargetPeriod > 0.0F Then
            SessionDurationSec = TargetPeriod
            SessionProgressTarget = ProgressTarget
            SessionStartTicks = Now.Ticks
        Else
            If SessionDurationSec > 0.0F Then
                ' DateTime ticks are 100-nanosecond units, so dividing by 10,000,000 gives
                ' seconds.
                ProgressCurr = CType((Now.Ticks - SessionStartTicks) / 10000000, Single)
                ProgressPct = ProgressCurr / SessionDurationSec
                ' Clamped so that overrunning the estimate holds progress at the target instead of
                ' going past it.
                If ProgressPct > 1.0F Then ProgressPct = 1.0F
                ProgressXModem = CInt(SessionProgressTarget * ProgressPct)
            End If
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function XModemTransfer(ByVal filename As String, ByRef Buffer As String) As Integer
        ' Converts the text to bytes with AscEncoding and hands them to the byte-array overload,
        ' which does the work.
        Dim filedata() As Byte = AscEncoding.GetBytes(Buffer)
        Return XModemTransfer(filename, filedata)
    End Function

    ' packet size is 128 unless software is version 2.45.0 and newer
    Public Function PACKET_SIZE() As Integer
        ' Older firmware takes 128-byte blocks. Revisions are compared as integers, so 245
        ' or higher selects 76-byte blocks.
        Return If(Device.SoftwareRevision >= 245, 76, 128)
    End Function

    ''' <summary>
    ''' Uploads filedata as the named file. Returns 1 when the device CRC matches, -2 when no CRC
    ''' could be read after EOT, and -3 when the CRCs disagree. Returns -10 on too many retries or a
    ''' FAIL: reply and -30 when the upload did not start or was cancelled. Returns 0 when not
    ''' connected, when given no data or when there is no stream.
    ''' </summary>
    Public Function XModemTransfer(ByVal filename As String, ByVal filedata() As Byte) As Integer
        Dim result As Integer
        Dim tmpresult As String = ""

        Dim i As Integer
        Dim j As Integer
        Dim tosend As Integer
        ' Holds one packet: three header bytes, up to 128 data bytes and a checksum, so 132 bytes
        ' at most, within the 151 allocated.
        Dim sendbuffer(150) As Byte             'assumes byte() is values from 0-255 read from file
        Dim bytessent As Integer
        Dim offset As Integer = 0
        Dim packetnumber As Byte
        Dim chksum As Integer
        Dim byteread As Byte
        Dim crcstr As String
        Dim ServerMessage As String = ""
        ' ACK, NAK and CAN joined with "|" are passed to Receive as the replies that end a read
        ' while waiting for a packet answer.
        Dim strFind As String = Join(New String() {ChrW(&H6), ChrW(&H15), ChrW(&H18)}, "|")
        Dim strReceived As String = ""
        Dim xmodemEOT As Boolean = False
        Dim xmodemCAN As Boolean = False
        Dim blnFailed As Boolean
        ' Only the dots in STR_XMODEM_ENDED are escaped; the device must follow that text with
        ' CRLF and "[CRC:n]" with n in decimal.
        Dim regExCustomCRC As New Regex(STR_XMODEM_ENDED.Replace(".", "\.") & "\r\n\[CRC:(?<crc>\d+)\]")
        Dim regExMatch As Match
        Dim strServerCustomCRC As String
        'Local CRC check
        Dim ClientCustomCRC As String = ""
        Dim strClientCustomCRC As String

        Dim remainder As String = ""
        Dim intLastPacketLength As Integer = 0
        Dim strFill As String = ""
        Dim strUploadData As String = ""
        Dim NumberOfPadsToAdd As Integer = 0

        Dim boolXModemProgressSampled As Boolean = True

        ' StatusCommand is saved here because CRC validation overwrites it; it is restored before
        ' returning.
        Dim FileDownloadCmd As String = StatusCommand

        ' Per-byte transmit delay used during the upload; the stream's previous value is kept in
        ' xmodemdelayprev and put back at Abort.
        Dim xmodemdelay As Double = 0.5
        Dim xmodemdelayprev As Double

        Dim pce As Integer      'ProgressControlEvent
        Dim tmpTicks As Long
        Dim SendDurationSec As Single
        Dim PacketsTotal As Integer
        Dim PacketsSent As Integer
        Dim PacketRetry As Integer
        ' Limit on resends of one packet, counting NAKs, timeouts, failed sends and mismatched
        ' ACKs alike.
        Const PktRetryMax As Integer = 100
        Dim ServerTimeOutRetrys As Integer
        Dim boolPacketRetryMax As Boolean

        boolRequestCancelXModemTransfer = False
        ProgressXModem = 0

        Dim intLastCode As Integer = -1
        ' Nothing is sent and the result stays at its default of 0 when not connected, when
        ' filedata is empty or when there is no stream.
        If boolIsConnected = False Or filedata.Length = 0 Or objCommStream Is Nothing Then

        Else
            'If the file is not corrected multiplied to exactly PACKET_SIZE, we must pad it with Substitude characters (ChrW(&H1A))
            'This is so the file on the remote system can be checksum-checked with the same CRC.

            intLastPacketLength = filedata.Length Mod PACKET_SIZE()
            ' Pads are only added when the length is not already a whole number of packets. E.g.
            ' 300 bytes with 128-byte packets leaves 44, so 84 pads make 384; with 76-byte packets
            ' it leaves 72, so 4 pads make 304.
            If intLastPacketLength > 0 Then
                NumberOfPadsToAdd = PACKET_SIZE() - intLastPacketLength
            End If




            ' This padded copy is only used for the local CRC. The packets themselves fill with
            ' the same byte once they run past the data, so both sides checksum the same content.
            strUploadData = New String(AscEncoding.GetChars(filedata)) & StrDup(NumberOfPadsToAdd, Chr(&H1A))


            'directory issues
            'Suppress the refresh of the file list results while the file is being transferred
            SetFlagState(FlagsSuppressRefreshes, "XMT", True, False)


            ' Stage 1 means send the upload command, 2 means the device accepted it, and 0 means
            ' give up.
            Dim intProceedStage As Integer = 1
            While intProceedStage = 1
                intProceedStage = 0
                'Start the transmission.
                tmpresult = SendCommand(VDS_CMD_XMODEM_UPLOAD & filename, False, False, False, False, False, False, vbCr, "", 0.0F, False)

                ' If the file already exists it is deleted and the command is sent again; any
                ' other reply leaves the stage at 0.
                If InStr(tmpresult, "SUCCESS:") <> 0 Then
                    intProceedStage = 2
                ElseIf InStr(tmpresult, STR_FILE_ALREADY_EXISTS) <> 0 Then

                    boolPacketRetryMax = False
                    ' Only a return of 1 from the delete retries the upload command; any other
                    ' code ends the upload with -30.
                    intLastCode = DeviceFileDelete(filename, True)
                    'Try again
                    If intLastCode = 1 Then intProceedStage = 1

                End If
            End While

            If intProceedStage = 0 Then
                'Already performed error handling
                intLastCode = -30
            ElseIf intProceedStage = 4 Then
                'Stage 4 = Modify case where the last failure was due to file already existing, and the file has been deleted.  We now set the status to HANDLED, since we want to pass TRUE to the calling method
                intLastCode = 1
            Else
                'File transfer should now be taking place
                WaitUntilNotBusy(3.0F) 'Waits up to 3 seconds for a pending DIR command to complete.

                intLastPacketLength = 0 'Can be 0 to PACKET_SIZE

                ' Marking "XMT" busy makes IsBusy True, which makes CancelDownload interrupt the
                ' pending receive rather than write directly.
                SetFlagState(FlagsIsBusy, "XMT", True, False)
                ' Reads up to the prompt for 5 seconds. If this text already contains a NAK, the
                ' receiver has asked for the first packet and sending starts at once; otherwise no
                ' packet is written until a NAK is read.
                tmpresult = objCommStream.Receive(True, vbCrLf & ">", 5.0F, 0.0F, False)
                boolXModemProgressSampled = Not tmpresult.Contains(ChrW(&H15))

                tosend = filedata.Length
                ' XModem numbers blocks from 1.
                packetnumber = 1
                PacketRetry = 0

                ' The stream is held in read/write mode for the whole exchange and released at
                ' Abort.
                objCommStream.AssertStartOfReadWriteActivity(False)
                xmodemdelayprev = objCommStream.DelayByteTransmitMilliseconds
                objCommStream.DelayByteTransmitMilliseconds = xmodemdelay

                ' One pass per packet. This loop only ends through Exit Do on -10 or -30, or
                ' through GoTo Abort after EOT, CAN or a lost connection.
                Do
                    PacketRetry = 0
                    ServerTimeOutRetrys = 0
                    DebugOut("XModem packet#", packetnumber.ToString)

                    'Reposition to the start of the previous block/packet, in the case where the device encountered a problem.
                    Dim BlockStart As Integer = offset

                    ' The reported progress is the byte offset of the packet about to be sent,
                    ' capped at the data length.
                    If offset < tosend Then ProgressXModem = offset Else ProgressXModem = tosend

                    'Repeat this packet if we get a NAK.
                    'PacketRetry - used to track how many times we have resent a single packet.
                    'ServerTimeOutRetrys - Used to track how many times the Server has not responded to this packet.
                    While True
                        'Stop transmitting packets if the user has requested we stop.
                        PacketRetry += 1
                        ' Each resend after a timeout comes back here, so a device that stays silent
                        ' ends the upload with -10 once PktRetryMax is passed. A cancel still sends CAN.
                        If PacketRetry > PktRetryMax And boolRequestCancelXModemTransfer = False Then
                            intLastCode = -10
                            Exit While
                        End If
                        'NOTE: When this routine is called, the user wants the actual address of the
                        'filedata() variable, NOT what the variable the user passed in (which is a copy)
                        'offset indicates the position in filedata() we sent last.
                        'When we resend a packet, we reset this to its original value a decrement.


                        '###########################################################################
                        'Compose the packet(s) to send
                        '###########################################################################
                        offset = BlockStart

                        chksum = 0

                        ' A cancel request takes precedence over data: a single CAN byte is sent
                        ' instead of the next packet.
                        If boolRequestCancelXModemTransfer = True Then
                            sendbuffer(0) = &H18   '   CAN '&H18
                            bytessent = 1
                            xmodemCAN = True
                        ElseIf offset >= tosend Then
                            'Let the device terminate the connection.
                            sendbuffer(0) = &H4    'EOT
                            ' Once offset reaches the data end, the next transmission is a single
                            ' EOT byte, and its reply is handled in the EOT branch below.
                            bytessent = 1
                            DebugOut("Xmodem sending EOT", "")
                            xmodemEOT = True
                        Else
                            'Other protocol caveats we must be aware of:
                            '    If the packet number isn't twos complemented, the device will reject the block
                            sendbuffer(0) = 1   '   SOH '&H1
                            'If the packet is not Packet Number, 256 - Packet Number then the block will be rejectd
                            sendbuffer(1) = packetnumber
                            ' The complement lets the receiver check the block number; e.g. packet
                            ' 1 is sent as 1 then 254.
                            sendbuffer(2) = CByte(255 - packetnumber)
                            ' The checksum starts from the three header bytes, so for packet 1 it
                            ' is 1 + 1 + 254 = 256 before any data is added.
                            chksum = CInt(sendbuffer(0)) + sendbuffer(1) + sendbuffer(2)

                            'The first Socket contains bytes 0, 1, and 2 of the outgoing byte array.
                            'We begin populating the Packet-Data bytes (3-130) by index 3:
                            For tmpIndex As Integer = 0 To PACKET_SIZE() - 1
                                Dim filechar As Byte
                                ' Past the end of the data the packet is filled with &H1A, the
                                ' same byte used for the padding in the local CRC.
                                If offset >= tosend Then
                                    filechar = &H1A
                                Else
                                    'This is where we take whatever is in the passed file data for the next byte to transmit...
                                    filechar = filedata(offset)
                                End If
                                sendbuffer(tmpIndex + 3) = filechar
                                chksum += filechar
                                offset += 1
                            Next

                            ' Only the low byte of the sum is kept, e.g. a total of 3000 gives
                            ' 184.
                            chksum = chksum Mod 256

                            ' The checksum follows the data at index PACKET_SIZE + 3, giving
                            ' PACKET_SIZE + 4 bytes to send.
                            sendbuffer(PACKET_SIZE() + 3) = CByte(chksum)

                            bytessent = PACKET_SIZE() + 4
                        End If

                        'Verify we can communicate with the device
                        If boolIsConnected = False Then
                            DebugOut("Xmodem", "Connection lost")
                            GoTo Abort
                        End If
                        If objCommStream Is Nothing Then
                            DebugOut("Xmodem", "connection stream error")
                            GoTo Abort
                        End If

                        ' Inner loop: sends the built packet and reads replies until the packet is
                        ' acknowledged or must be rebuilt.
                        Do
                            '###########################################################################
                            'Send packet      MAIN DATA TRANSMISSION OCCURS HERE
                            '###########################################################################
                            If boolXModemProgressSampled = False Then
                                ' While boolXModemProgressSampled is True no bytes are written, so
                                ' the first pass only waits for the receiver's NAK. A failed send
                                ' rebuilds the packet through the outer While and counts as a
                                ' retry.
                                If objCommStream.Send(sendbuffer, bytessent) < 1 Then Continue While
                                If offset >= tosend Then
                                    DebugOut("XModem", "Should have sent out last packet!!")
                                End If
                            End If
                            'Wait for the repsonse, whether it be Ack or Nak
retryack:
                            ' CAN and EOT replies are read up to the prompt with a 20-second wait,
                            ' because the device then ends the transfer with text rather than a
                            ' single byte.
                            If xmodemCAN = True Or xmodemEOT = True Then
                                tmpresult = objCommStream.Receive(False, vbCrLf & ">", 20, 20, False)

                                If tmpresult.Length = 0 And boolRequestCancelXModemTransfer = False Then
                                    ServerTimeOutRetrys += 1
                                    ' After more than 10 empty reads, the single byte is rebuilt
                                    ' and sent again through the outer While, which also counts
                                    ' toward PktRetryMax.
                                    If ServerTimeOutRetrys > 10 Then Continue While
                                    GoTo retryack
                                End If


                                If xmodemCAN = True Then
                                    intLastCode = -30
                                ElseIf xmodemEOT = True Then
                                    'BLOCKEOT START xmodem end of file detected!!!!
                                    SetFlagState(FlagsIsBusy, "XMT", False, False)
                                    Dim crcmatchex As Match = regExCustomCRC.Match(tmpresult)

                                    If crcmatchex.Success = True Then

                                        'Check the return value against our own file checksum
                                        strServerCustomCRC = crcmatchex.Groups("crc").Value.ToString
                                        ' The local CRC covers the padded data, so it only matches
                                        ' when the device stored the pads as well.
                                        Dim aCRC16 As UShort = GetCRC16(strUploadData)
                                        strClientCustomCRC = aCRC16.ToString
                                        If strServerCustomCRC = strClientCustomCRC Then
                                            intLastCode = 1
                                        Else
                                            ' On a mismatch the device is asked to compute the
                                            ' stored file's CRC, and the upload still counts as
                                            ' good if that equals the local value.
                                            intLastCode = -3

                                            '#############################################################
                                            StatusCommand = vbCr & "Upload completed. Validating file data ({%})..."
                                            ' PacketsTotal holds the data length in bytes here,
                                            ' not a packet count.
                                            PacketsTotal = strUploadData.Length
                                            '#############################################################

                                            '#############################################################
                                            RegisterTextProvider(Me.StatusTextProviders, "{%}", Function() ReturnTextPercentageTime(0.0F, False), "CRC")
                                            ' The {%} placeholder in StatusCommand is filled by
                                            ' the registered provider whenever StatusMessage is
                                            ' read. This call passes the data length divided by
                                            ' ReturnSpeedCheckCRC.
                                            ReturnTextPercentageTime(PacketsTotal / ReturnSpeedCheckCRC(), True)
                                            '#############################################################

                                            If DeviceGetFileCRC16(filename, ClientCustomCRC, True) = 1 Then
                                                ' ClientCustomCRC receives the value reported by
                                                ' DeviceGetFileCRC16; a match replaces the earlier
                                                ' -3 with 1.
                                                If strClientCustomCRC = ClientCustomCRC Then
                                                    intLastCode = 1
                                                End If
                                            End If

                                            ' The provider is removed by its "CRC" key, so later
                                            ' status reads no longer substitute {%}.
                                            UnregisterTextProvider(Me.StatusTextProviders, "CRC")

                                        End If

                                    Else
                                        'We were unable to parse the CRC value returned after the transmission.
                                        intLastCode = -2
                                    End If
                                End If
                                'BLOCKEOT END
                                GoTo Abort
                            End If

                            Dim strResponse As String
                            ' Waits up to 5 seconds for ACK, NAK or CAN.
                            strResponse = objCommStream.Receive(True, strFind, 5.0F, 0.0F, False)


                            'Error handling 1:
                            'XMODEM timeout error returns empty string.
                            'Ignore this empty response and retry the xmodem block.
                            If strResponse.Length = 0 Then
                                ServerTimeOutRetrys += 1
                                If ServerTimeOutRetrys > 10 Then Continue While
                                GoTo retryack

                            ElseIf strResponse.Length = 2 Then
                                ' A two-character ACK carrying the previous block number repeats
                                ' the acknowledgement of the last packet, so it is ignored and the
                                ' read repeats.
                                If Asc(strResponse.Substring(0, 1)) = &H6 And Asc(strResponse.Substring(1, 1)) = (packetnumber - 1) Then
                                    GoTo retryack
                                End If

                            End If
                            ' The first character decides the case; anything after it is kept in
                            ' remainder, where device error text is looked for.
                            strReceived = strResponse.Substring(0, 1)
                            If strResponse.Length > 1 Then
                                remainder &= strResponse.Substring(1)
                            End If
                            Dim cmplchecksum As Integer = 0
                            ' The second character, when present, is the block number the device
                            ' acknowledges.
                            If strResponse.Length > 1 Then cmplchecksum = Asc(strResponse.Substring(1, 1))
                            Select Case strReceived

                                Case ChrW(&H6)
                                    'Error Handling:
                                    'Protocol caveats..
                                    If Device.SoftwareRevision >= 245 Then
                                        ' From revision 245 the ACK must carry the current block
                                        ' number. A mismatch counts as a retry, and after a short
                                        ' pause the Do loop sends the same packet again.
                                        If cmplchecksum <> packetnumber Then
                                            DebugOut("Incorrect ACK, device is out of sync", "")
                                            DebugOut("Xmodem respn:", Asc(strResponse.Substring(0, 1)).ToString & vbTab & strResponse)
                                            DebugOut("Xmodem retry:", PacketRetry.ToString)
                                            DebugOut("Block number:", packetnumber.ToString)
                                            System.Threading.Thread.Sleep(20)
                                            PacketRetry += 1
                                            If PacketRetry > PktRetryMax Then
                                                intLastCode = -10
                                                Exit Do
                                            End If
                                            Continue Do
                                        End If
                                    End If
                                    '#################################################################################################
                                    'Success Event Handling
                                    '#################################################################################################
                                    PacketRetry = 0
                                    ' Block numbers wrap from 255 to 0 so the byte never
                                    ' overflows; the complement byte for 0 is 255.
                                    If packetnumber = 255 Then
                                        packetnumber = 0
                                    Else
                                        packetnumber = CByte(packetnumber + 1)
                                    End If
                                    If offset >= tosend Then
                                        DebugOut("XModem", "Should have received ACK for last packet!!")
                                    End If
                                    ' Leaving the Do and then the While moves the outer loop on to
                                    ' build the next packet from the advanced offset.
                                    Exit Do

                                Case ChrW(&H15)
                                    ' A NAK means the receiver wants data, so writing is switched
                                    ' on. After a 20 ms pause the Do loop sends the same bytes
                                    ' again.
                                    boolXModemProgressSampled = False
                                    DebugOut("Xmodem respn:", Asc(strResponse.Substring(0, 1)).ToString & vbTab & strResponse)
                                    DebugOut("Xmodem retry:", PacketRetry.ToString)
                                    DebugOut("Block number:", packetnumber.ToString)
                                    System.Threading.Thread.Sleep(20)
                                    PacketRetry += 1
                                    If PacketRetry > PktRetryMax Then
                                        intLastCode = -10
                                        Exit Do
                                    End If

                                Case ChrW(&H18)
                                    '#################################################################################################
                                    'Error Handling - XModem Aborted!
                                    '#################################################################################################
                                    DebugOut("Xmodem got cancelled!", "")
                                    ' A CAN from the device ends the upload at Abort without
                                    ' setting intLastCode here.
                                    GoTo Abort

                                Case Else
                                    ' Unrecognised replies accumulate in remainder. Unless they
                                    ' contain the cancelled text or "FAIL:", the Do loop sends the
                                    ' packet again.
                                    remainder &= strResponse
                                    '#################################################################################################
                                    'Error Handling - XModem Aborted!
                                    '#################################################################################################
                                    If InStr(remainder, STR_XMODEM_CANCELLED) <> 0 Then
                                        'If the validation is being performed in another place, we should still notify the user.
                                        AppMsgBox("XModem transfer unexpectedly cancelled", MsgBoxStyle.Critical, "")
                                        intLastCode = -30
                                        Exit Do
                                    ElseIf remainder.Contains("FAIL:") Then
                                        intLastCode = -10
                                        'Immediately Fail
                                        Exit Do
                                    End If
                            End Select
                        Loop
                        Exit While
                    End While
                    ' Only -30 and -10 stop the outer loop here; any other value continues with
                    ' the next packet.
                    If intLastCode = -30 Then
                        DebugOut("Xmodem Aborted", "")
                        Exit Do
                    ElseIf intLastCode = -10 Then
                        DebugOut("XModem fail", "")
                        Exit Do
                    End If

                    PacketRetry += 1

                Loop

' Every exit from the packet exchange passes here, so the stream's activity state and byte delay
' are always restored.
Abort:  'Loop ends here
                If objCommStream Is Nothing = False Then
                    objCommStream.AssertEndOfReadWriteActivity(False)
                    objCommStream.DelayByteTransmitMilliseconds = xmodemdelayprev
                End If

                If offset < tosend Then ProgressXModem = offset Else ProgressXModem = tosend

            End If

            ' Restores the status text that CRC validation may have replaced.
            StatusCommand = FileDownloadCmd

            'directory issues
            'Resume refreshes of the file list results after the file has completed transferrring
            SetFlagState(FlagsSuppressRefreshes, "XMT", False, False)
            ' Both "XMT" flags are cleared on every path that got past the initial checks,
            ' failures included.
            SetFlagState(FlagsIsBusy, "XMT", False, False)

            result = intLastCode
        End If

        Return result


    End Function

    '----------------------------------------------------------------------------------------------------------------------------------------------------------

    Public Function RunBootloader(ByVal firmwareFile As String) As Integer

        ' The firmware file is named in the "fm" command. Revisions below 245 need a second "ff"
        ' command before the result is 1; any reply without SUCCESS: returns -1.
        Dim response As String = SendCommand("fm" & firmwareFile, True, False, False, False, False, False, vbCr, "", 0.0F, False)
        If response.IndexOf("SUCCESS:") = -1 Then
            'failure
            Return -1
        End If

        If Device.SoftwareRevision < 245 Then
            response = SendCommand("ff", True, False, False, False, False, False, vbCr, "", 0.0F, False)
            If response.IndexOf("SUCCESS:") = -1 Then
                'failure
                Return -1
            End If
        End If

        Return 1

    End Function

    ''' <summary>
    ''' Starts with the placeholder "kPa?" and replaces it only after a SUCCESS reply to "cr". When
    ''' both words appear, "atmospheric" wins because it is checked last.
    ''' </summary>
    Public Sub LoadPressureUnit()
        PressureUnit = "kPa?"
        Dim cmdresponse As String = ""
        cmdresponse = SendCommand("cr", False, False, False, False, True, False, vbCr, "", 0.0F, False)
        If cmdresponse.IndexOf("SUCCESS:") > -1 Then
            If InStr(cmdresponse, "gauge") <> 0 Then PressureUnit = "kPaG"
            If InStr(cmdresponse, "atmospheric") <> 0 Then PressureUnit = "kPaA"
        End If
    End Sub


    ''' <summary>
    ''' Writes a tab-separated trace line. CR and LF in msg become spaces so each entry stays on one
    ''' line, and On Error Resume Next keeps logging from raising errors.
    ''' </summary>
    Private Sub DebugOut(ByVal header As String, Optional ByVal msg As String = "")
        On Error Resume Next
        If header Is Nothing Then header = ""
        msg = msg.Replace(vbCr, " ").Replace(vbLf, " ")
        Trace.WriteLine("CVDS3000" & vbTab & header & vbTab & msg)
    End Sub

    ''' <summary>
    ''' Splits on "/", space, "-" and ":" and needs at least six fields. Year-first input reads
    ''' year, month, day, hour, minute, second; otherwise the order is day, month, year. The year
    ''' field is two-digit and is added to 2000.
    ''' </summary>
    Public Shared Function GetDateFromString(ByVal DateStr As String, ByVal IsYearFirst As Boolean) As Date
        Dim array() As String
        array = Split(DateStr.Replace("/", ":").Replace(" ", ":").Replace("-", ":"), ":")

        Dim year As Short
        Dim month As Short
        Dim day As Short
        Dim hour As Short
        Dim minute As Short
        Dim second As Short

        If array.Length > 5 Then
            Try
                If IsYearFirst = True Then
                    year = CType(array(0), Short)
                    day = CType(array(2), Short)

                Else
                    day = CType(array(0), Short)
                    year = CType(array(2), Short)
                End If
                month = CType(array(1), Short)
                hour = CType(array(3), Short)
                minute = CType(array(4), Short)
                second = CType(array(5), Short)

                Return New Date(year + 2000, month, day, hour, minute, second)
            Catch
            End Try
        End If
        ' Fewer than six fields, a field that fails conversion or values that form no valid date
        ' all return Nothing, which for Date is its default value.
        Return Nothing
    End Function

    ''' <summary>
    ''' Nothing or empty text counts as 0 and succeeds. Otherwise CDbl parses with the current
    ''' culture, and a failure leaves 0 and returns False.
    ''' </summary>
    Private Function ConvToDbl(ByRef dblObject As Double, ByVal str As String) As Boolean
        If str Is Nothing Then
            dblObject = 0
            Return True
        ElseIf str.Length = 0 Then
            dblObject = 0
            Return True
        End If

        dblObject = 0
        Try
            dblObject = CDbl(str)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Produces two-digit fields as year, month and day joined by DateSeparator, then a space and
    ''' hours:minutes:seconds. Years before 2000 clamp to 00.
    ''' </summary>
    Public Shared Function ConvDateTimeToString(ByVal dateObj As Date, ByVal DateSeparator As String) As String
        On Error Resume Next

        Dim year1 As Integer = dateObj.Year - 2000
        Dim month1 As Integer = dateObj.Month
        Dim day1 As Integer = dateObj.Day
        Dim hour1 As Integer = dateObj.Hour
        Dim minute1 As Integer = dateObj.Minute
        Dim second1 As Integer = dateObj.Second


        If year1 < 0 Then year1 = 0

        Dim rv As String = Format(year1, "00") & DateSeparator & Format(month1, "00") & DateSeparator &
            Format(day1, "00") & " " & Format(hour1, "00") & ":" & Format(minute1, "00") & ":" & Format(second1, "00")
        Return rv
    End Function

    ''' <summary>
    ''' Returns the info object to an empty state, with the user as a guest with no rights, clearing
    ''' the User, Site and Meter sections in place on the passed object.
    ''' </summary>
    Public Shared Sub ResetDeviceInfoObject(ByVal devInfo As VDSDeviceInfo)
        'This function is designed to set ALL properties to default values.

        With devInfo.User
            .CanCalibrate = False
            .CanClearAlarms = False
            .CanClearLog = False
            .CanClearProfile = False
            .CanConfigAlarms = False
            .CanConfigDate = False
            .CanRead = False
            .CanReloadApps = False
            .IsUserAdmin = False
            .IsUserGuest = True
        End With

        With devInfo
            .Title = ""
            .FirmwareVersion = ""
            .SerialNo = ""
            .User.Username = ""
            .BatteryDate = Nothing
            .ConnectTime = Nothing
            .CurrentDate = Nothing
            .FactoryDate = Nothing
            .FreeMemory = 0
            .PowerMode = VDSPowerModes.UNKNOWN_POWERMODE
            .Runtime = 0
            .SpecialConfigString = ""
            .AddressSlave = ""
            .ProfileIntervalMinutes = 0
        End With


        With devInfo.Site
            .Client = ""
            .SiteName = ""
            .SiteCode = ""
            .Street = ""
            .City = ""
            .InstallationDate = Nothing
            .State = ""
            .Country = ""
        End With

        With devInfo.Meter
            .IndexType = ""
            .InlineSerial = ""
            .MeterNumber = ""
            .MeterType = ""
            .PulsesPerRev = ""
            .Telemetry = ""
        End With

    End Sub
    '------------------------------------------------------------------------------------

    '###############################################################################
    '## VDS Serial Communication Routine:
    '###############################################################################

    Public Shared Function crc16_shiftbyte(ByVal currentchecksum As UShort, ByVal data As Byte) As UShort
        ' Shifts the eight data bits into the register, most significant bit first, and XORs with
        ' &H8005 whenever a 1 bit falls off the top. E.g. register 0 with data 1 gives 1, and
        ' register &H8000 with data 0 becomes &H8005 after the first bit.
        Dim j As Short
        On Error Resume Next
        For j = 7 To 0 Step -1
            Dim flg1, flg2 As UShort
            flg1 = CType(currentchecksum And &H8000, UShort)
            currentchecksum <<= 1
            ' j And 7 is just j here, so the mask picks bit 7 first and bit 0 last.
            flg2 = CType(1 << (j And &H7), UShort)
            If (data And flg2) <> 0 Then currentchecksum = CType(currentchecksum Or &H1, UShort)
            If flg1 > 0 Then currentchecksum = CType(currentchecksum Xor &H8005, UShort)
        Next

        Return currentchecksum

    End Function

    Public Sub BreakConnection(Optional ByVal SuppressMessages As Boolean = False)
        ' Stores 2 when messages are to be suppressed and 1 otherwise; nothing is closed here.
        intSimulateBreakConnection = CInt(IIf(SuppressMessages, 2, 1))
    End Sub

    Public Shared Function GetCRC16(ByVal PayLoad As String) As UShort
        On Error Resume Next
        Dim bytechecksum As UShort
        Dim v() As Byte
        ' Starts from crc16_shiftbyte(0, 0), which is 0 because shifting zero bits into a zero
        ' register changes nothing.
        bytechecksum = crc16_shiftbyte(0, 0)

        ' Bytes come from AscEncoding, the same encoding used to build the upload text, so the CRC
        ' covers the byte values that were sent.
        v = AscEncoding.GetBytes(PayLoad)

        Dim i As Integer

        For i = 0 To v.Length - 1
            bytechecksum = crc16_shiftbyte(bytechecksum, v(i))
        Next
        Return bytechecksum
    End Function

    Public ReadOnly Property IsBusy() As Boolean Implements IGasMeter.IsBusy
        Get
            ' Busy while any busy flag is set, such as "XMT" during an upload.
            Return FlagsIsBusy.Length > 0
        End Get
    End Property

    Public ReadOnly Property StatusMessage() As String Implements IGasMeter.StatusMessage
        Get
            If objCommStream Is Nothing = True Then Return ""
            ' Joins the command text, the stream's current activity line and the download status.
            ' Each provider's pattern, such as {%} during CRC validation, is then replaced with
            ' that provider's current text.
            Dim tmpMessage As String = JoinTextArray(New String() {StatusCommand, objCommStream.ActivityCurrLine, StatusDownload}, " ", True, True)
            For Each aStatusTextProvider As StructStatusTextProviderData In StatusTextProviders
                If aStatusTextProvider.TextProvider Is Nothing = False Then
                    tmpMessage = tmpMessage.Replace(aStatusTextProvider.Pattern, aStatusTextProvider.TextProvider.Invoke())
                End If
            Next
            Return tmpMessage
        End Get
    End Property

    Public WriteOnly Property Password() As String Implements IGasMeter.Password
        Set(ByVal Value As String)
            ' Setting a password clears the current username and raises SubmitPassword and
            ' boolAuthenticating, with the new value stored; nothing is sent from this setter.
            Device.User.Username = ""
            AuthUsername = ""
            SubmitPassword = True
            boolAuthenticating = True
            AuthPassword = Value
        End Set
    End Property

    Public Property PermissionChanged() As Boolean Implements IGasMeter.PermissionChanged
        Get
            Return boolPermissionsChanged
        End Get
        Set(ByVal value As Boolean)
            ' Only clearing is allowed; assigning True has no effect.
            If value = False Then boolPermissionsChanged = False
            '###############################################################################
            'Prevents unnecessary overwriting of the variable
            '###############################################################################
        End Set
    End Property

    '###############################################################################
    '## Various Command Properties
    '###############################################################################

    Public Property SuppressFileCommit() As Boolean
        Get
            Return boolSuppressFileCommit
        End Get
        Set(ByVal value As Boolean)
            ' Writes only when the value changes, so the end state is the same as a plain
            ' assignment.
            If CBool(value Xor boolSuppressFileCommit) = True Then
                boolSuppressFileCommit = value
            End If
        End Set
    End Property

    Public Property SuppressCommandCaching() As Boolean
        Get
            Return ReturnFlagState(FlagsSuppressCommandCaching, FLAG_SUPPRESS_COMMAND_CACHING)
        End Get
        Set(ByVal value As Boolean)
            ' Kept as a named flag in FlagsSuppressCommandCaching rather than in a field.
            SetFlagState(FlagsSuppressCommandCaching, FLAG_SUPPRESS_COMMAND_CACHING, value, False)
        End Set
    End Property

    '###############################################################################
    '## Handle Communication Stream events
    '###############################################################################
    Private Sub objCommStream_SessionEnded() Handles objCommStream.SessionEnded
        ' Only an unexpected end, while connected and not disconnecting, sets the failure message
        ' and marks the connection as down.
        If boolIsConnected = True And Disconnecting = False Then
            'User has not disconnected in the proper way.
            ConnectionFailMessage = "Session ended unexpectedly"
            boolIsConnected = False
        End If
    End Sub

    '###############################################################################
    '## Command Scheduler Handlers:
    '###############################################################################
    Private Sub CommandScheduler_ExecuteCommand(ByVal Command As String, ByRef Response As String, ByRef ReturnCode As Integer, ByRef Cancel As Boolean) Handles CommandScheduler.ExecuteCommand
        ' Scheduled commands are split on "|": "DFR|file" reads a file, "DFE|file|params" runs a
        ' file, and text without "|" is sent as a raw command with ReturnCode 0. Other two-part
        ' prefixes show an error box, while other three-part prefixes and longer strings do
        ' nothing.
        Response = ""
        If boolIsConnected = False Then Exit Sub
        DisplayStatus(CommandScheduler.Status)
        Dim tmpArray() As String = Split(Command, "|")
        Dim tmpCommand As String
        If tmpArray.Length = 2 Then
            tmpCommand = tmpArray(0) & "|"
            Select Case tmpCommand
                Case "DFR|"
                    Dim filename As String = tmpArray(1)

                    ReturnCode = DeviceFileRead(Response, filename)

                Case Else
                    MsgBox("Unhandled scheduled command; [" & tmpCommand & "]", MsgBoxStyle.Critical)
            End Select
        ElseIf tmpArray.Length = 1 Then
            If Command.Length > 0 Then
                Response = SendCommand(Command, False, False, False, False, False, False, vbCr, "", 0.0F, False)
            Else : Response = ""
            End If
            ReturnCode = 0
        ElseIf tmpArray.Length = 3 Then
            tmpCommand = tmpArray(0) & "|"
            Select Case tmpCommand
                Case "DFE|"
                    Dim filename As String = tmpArray(1)
                    Dim params As String = tmpArray(2)
                    ReturnCode = DeviceFileExecute(filename, params, "", False)
            End Select
        End If
    End Sub
    Public Sub CancelDownload() Implements IGasMeter.CancelDownload
        ' While busy, the escape byte is queued to interrupt the receive in progress rather than
        ' being written into the middle of an exchange; otherwise it is sent straight away. The
        ' request flag is set in both cases.
        If Me.IsBusy = True Then
            objCommStream.SendBytesToInterruptReceive = New Byte() {CByte(&H1B)}
        Else
            objCommStream.Send(ChrW(&H1B).ToString)
        End If
        boolDownloadCancelRequested = True
    End Sub
    Public ReadOnly Property DownloadCancelRequested() As Boolean
        Get
            Return boolDownloadCancelRequested
        End Get
    End Property

    Public ReadOnly Property IsConnected() As Boolean Implements IGasMeter.IsConnected
        Get
            Return boolIsConnected
        End Get
    End Property

End Class
