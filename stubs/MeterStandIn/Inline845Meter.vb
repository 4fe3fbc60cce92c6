' Stand-in for the meter: plays one Inline 845 gas volume corrector for the program's own
' CInline845 code over the NETWORK channel (raw TCP on 127.0.0.1). It is not the device's
' firmware. Its state (values, strings, passwords, profile and event-log records, clock) is
' loaded from the data file (845.txt describes the format) and held in memory for the life
' of the process; every reply is computed from that state and the request.
'
' Frames, as the comment at the top of CInline845 gives them:
'   request  [00 ...] 02 <slave> <master> <command> <n> H1 H2 [<n data bytes> D1 D2]
'   reply    06 <master> <slave> <response code> <n> H1 H2 [<n data bytes> D1 D2]
' H1 H2 and D1 D2 bring both mod-255 running sums over the header and over the data to 0. A
' request with a bad header is passed over; one with a bad data block is answered A_CKER.
Public Class Inline845Meter

    Private Class ProfileRecord
        Public Time As Date
        Public Values() As Double
    End Class

    Private Class LogEntry
        Public Number As Integer
        Public Time As Date
        Public Status As Byte
        Public Code As Byte
        Public Value As Integer
    End Class

    ' Commands (CMD845) and responses (ABUS845) the meter handles itself.
    Private Const C_RVRS As Byte = &H0, C_RCLK As Byte = &H1, C_RPRS As Byte = &H3, C_RTMP As Byte = &H4
    Private Const C_RCVL As Byte = &H5, C_RUVL As Byte = &H6, C_RSNM As Byte = &H7, C_RTMP2 As Byte = &H38
    Private Const C_WCLK As Byte = &H41, C_WSTR As Byte = &H70, C_RSTR As Byte = &H71, C_WPWD As Byte = &H74
    Private Const C_CPRES As Byte = &H60, C_CTEMP As Byte = &H61, C_CTMP2 As Byte = &H62
    Private Const C_RCVL2 As Byte = &H7A, C_RUVL2 As Byte = &H7B, C_RMSZ As Byte = &HC1, C_RPMEM As Byte = &HC2
    Private Const C_RLOG As Byte = &HD8, C_RNLOG As Byte = &HD9
    Private Const A_UERR As Byte = &H80, A_RCLK As Byte = &H82, A_RRT1 As Byte = &H83, A_WACK As Byte = &H84
    Private Const A_CKER As Byte = &H85, A_ORNG As Byte = &H86, A_ILVL As Byte = &H87, A_RPMEM As Byte = &H89
    Private Const A_RSTR As Byte = &H8B, A_PSER As Byte = &H8C, A_RLOG As Byte = &H8F
    Private Const L_COM1 As Byte = &H4
    Private Const STRING_LENGTH As Integer = 16
    Private Const RECORDS_PER_REQUEST As Integer = 8
    ' String IDs S_PASS1 to S_PASS4 hold the passwords.
    Private Const S_PASS1 As Byte = 12, S_PASS4 As Byte = 15

    ' Profile record values, in record order: temperature, pressure, volumes, channel 2 volumes.
    Private Shared ReadOnly ProfileCommands() As Byte = {C_RTMP, C_RPRS, C_RUVL, C_RCVL, C_RUVL2, C_RCVL2}
    Private Shared ReadOnly Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    Private Shared ReadOnly Text1252 As Text.Encoding = Text.Encoding.GetEncoding(1252)

    Private Shared Meter As Inline845Meter
    Private Shared ReadOnly MeterLock As New Object

    Private Values As New Dictionary(Of Byte, Double)
    Private Decimals As New Dictionary(Of Byte, Integer)
    ''' <summary>Set command to the read command whose value it writes.</summary>
    Private Targets As New Dictionary(Of Byte, Byte)
    Private NeedsPassword As New List(Of Byte)
    Private Strings As New Dictionary(Of Byte, String)
    Private StringFormats As New Dictionary(Of Byte, Byte)
    Private Profile As New List(Of ProfileRecord)
    Private Events As New List(Of LogEntry)
    Private Refusals As New Dictionary(Of Byte, Byte)
    Private SerialNumber As String = ""
    Private Version As String = ""
    Private SlaveAddress As Byte = 1
    Private ClockOffsetSeconds As Double
    Private Authorised As Boolean
    Private CorruptReplyNumber As Integer
    Private CountReplies As Integer

    ''' <summary>
    ''' Serves one connection until the client closes it. The meter is loaded from dataFile on the
    ''' first connection and keeps its state for later ones; a password counts per connection.
    ''' </summary>
    Public Shared Sub Serve(ByVal client As System.Net.Sockets.TcpClient, ByVal dataFile As String)
        SyncLock MeterLock
            If Meter Is Nothing Then Meter = New Inline845Meter(dataFile)
            Meter.Authorised = False
        End SyncLock
        ServeFrames(client, MeterLock, AddressOf Meter.TakeRequest)
    End Sub

    Private Sub New(ByVal dataFile As String)
        Dim words() As String
        Dim command As Byte
        Dim record As ProfileRecord

        For Each line As String In IO.File.ReadAllLines(dataFile, Text.Encoding.UTF8)
            line = line.Trim()
            If line.Length = 0 OrElse line.StartsWith("#") Then Continue For
            words = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Select Case words(0).ToLowerInvariant()
                Case "serial"
                    SerialNumber = words(1)
                Case "version"
                    Version = String.Join(" ", words, 1, words.Length - 1)
                Case "slave"
                    SlaveAddress = CByte(words(1))
                Case "clock"
                    ClockOffsetSeconds = Double.Parse(words(1), Invariant)
                Case "corrupt"
                    CorruptReplyNumber = CInt(words(1))
                Case "nak"
                    Refusals(Convert.ToByte(words(1), 16)) = Convert.ToByte(words(2), 16)
                Case "read"
                    command = Convert.ToByte(words(1), 16)
                    Decimals(command) = CInt(words(2))
                    Values(command) = Double.Parse(words(3), Invariant)
                Case "set"
                    command = Convert.ToByte(words(1), 16)
                    Decimals(command) = CInt(words(2))
                    Targets(command) = Convert.ToByte(words(3), 16)
                    If words(4).ToLowerInvariant() = "pw" Then NeedsPassword.Add(command)
                Case "string"
                    Strings(CByte(words(1))) = If(words.Length > 3, String.Join(" ", words, 3, words.Length - 3), "")
                    StringFormats(CByte(words(1))) = CByte(words(2))
                Case "profile"
                    record = New ProfileRecord With {.Time = Inline846Meter.ParseTime(words(1), words(2), DeviceNow), .Values = New Double(ProfileCommands.Length - 1) {}}
                    For i As Integer = 3 To words.Length - 1
                        record.Values(i - 3) = Double.Parse(words(i), Invariant)
                    Next
                    Profile.Add(record)
                Case "event"
                    Events.Add(New LogEntry With {.Time = Inline846Meter.ParseTime(words(1), words(2), DeviceNow), .Status = CByte(words(3)), .Code = CByte(words(4)), .Value = CInt(words(5))})
                Case Else
                    Throw New IO.InvalidDataException("Unknown line in " & dataFile & ": " & line)
            End Select
        Next
        Profile.Sort(Function(a, b) a.Time.CompareTo(b.Time))
        Events.Sort(Function(a, b) a.Time.CompareTo(b.Time))
        For i As Integer = 0 To Events.Count - 1
            Events(i).Number = i + 1
        Next
    End Sub

    Private ReadOnly Property DeviceNow() As Date
        Get
            Return Now.AddSeconds(ClockOffsetSeconds)
        End Get
    End Property

    ' A value as the SDWORD of a command: scaled by 10^decimals, most significant byte first.
    Private Function PackValue(ByVal command As Byte, ByVal value As Double) As Byte()
        Dim places As Integer = 0
        Decimals.TryGetValue(command, places)
        Return Inline846Meter.BigEndian(CLng(Math.Round(value * 10 ^ places)), 4)
    End Function

    Private Function UnpackValue(ByVal command As Byte, ByVal data() As Byte, ByVal index As Integer) As Double
        Dim places As Integer = 0
        Decimals.TryGetValue(command, places)
        Return SignedValue(data, index) / 10 ^ places
    End Function

    ' The SDWORD at index, unscaled.
    Private Shared Function SignedValue(ByVal data() As Byte, ByVal index As Integer) As Integer
        Dim raw As Long = Inline846Meter.FromBigEndian(data, index, 4)
        If raw >= &H80000000L Then raw -= &H100000000L
        Return CInt(raw)
    End Function

    ' 00 ss mm hh DD MM YY, each in BCD.
    Private Shared Function PackTime(ByVal time As Date) As Byte()
        Dim parts() As Integer = {0, time.Second, time.Minute, time.Hour, time.Day, time.Month, time.Year Mod 100}
        Dim bytes(6) As Byte
        For i As Integer = 0 To 6
            bytes(i) = CByte((parts(i) \ 10) * 16 + parts(i) Mod 10)
        Next
        Return bytes
    End Function

    ' Throws when the bytes are not a date.
    Private Shared Function UnpackTime(ByVal data() As Byte) As Date
        Dim parts(6) As Integer
        For i As Integer = 0 To 6
            parts(i) = (data(i) >> 4) * 10 + (data(i) And &HF)
        Next
        Return New Date(2000 + parts(6), parts(5), parts(4), parts(3), parts(2), parts(1))
    End Function

    ' Format byte, then the text cut or padded with NULs to 16 characters.
    Private Shared Function PackString(ByVal format As Byte, ByVal text As String) As Byte()
        Dim bytes(STRING_LENGTH) As Byte
        Dim textBytes() As Byte = Text1252.GetBytes(text)
        bytes(0) = format
        Array.Copy(textBytes, 0, bytes, 1, Math.Min(textBytes.Length, STRING_LENGTH))
        Return bytes
    End Function

    ''' <summary>
    ''' Takes the first complete request from the received bytes. Returns False when none is
    ''' complete yet; otherwise removes it and sets reply (Nothing when it gets no answer).
    ''' </summary>
    Private Function TakeRequest(ByVal received As List(Of Byte), ByRef reply() As Byte) As Boolean
        Dim start As Integer = -1
        Dim length As Integer
        Dim frameLength As Integer
        Dim sum1 As Integer, sum2 As Integer

        ' A request starts with 02 and a header whose check bytes fit; other bytes are passed over.
        For i As Integer = 0 To received.Count - 7
            If received(i) = 2 Then
                Inline846Meter.RunningSums(received, i, 7, sum1, sum2)
                If sum1 = 0 And sum2 = 0 Then
                    start = i
                    Exit For
                End If
            End If
        Next
        If start < 0 Then
            If received.Count > 6 Then received.RemoveRange(0, received.Count - 6)
            Return False
        End If
        length = received(start + 4)
        frameLength = 7 + If(length > 0, length + 2, 0)
        If received.Count < start + frameLength Then Return False

        Dim frame() As Byte = received.GetRange(start, frameLength).ToArray()
        received.RemoveRange(0, start + frameLength)

        reply = Nothing
        If frame(1) <> 0 And frame(1) <> SlaveAddress Then Return True

        Dim data(length - 1) As Byte
        Dim responseCode As Byte
        Dim responseData() As Byte = {}
        Array.Copy(frame, 7, data, 0, length)
        If length > 0 Then Inline846Meter.RunningSums(frame, 7, length + 2, sum1, sum2)
        If sum1 <> 0 Or sum2 <> 0 Then
            responseCode = A_CKER
        Else
            responseData = Answer(frame(3), data, responseCode)
        End If
        reply = BuildReply(frame(2), responseCode, responseData)
        Return True
    End Function

    Private Function BuildReply(ByVal master As Byte, ByVal responseCode As Byte, ByVal data() As Byte) As Byte()
        Dim frame As New List(Of Byte) From {6, master, SlaveAddress, responseCode, CByte(data.Length)}
        Inline846Meter.AddCheckBytes(frame, 0)
        If data.Length > 0 Then
            frame.AddRange(data)
            Inline846Meter.AddCheckBytes(frame, 7)
        End If

        ' The 'corrupt N' setting spoils the last check byte of the Nth reply, once.
        CountReplies += 1
        If CountReplies = CorruptReplyNumber Then frame(frame.Count - 1) = CByte(frame(frame.Count - 1) Xor &H5A)
        Return frame.ToArray()
    End Function

    ''' <summary>
    ''' The response data for a request, with its response code.
    ''' </summary>
    Private Function Answer(ByVal command As Byte, ByVal data() As Byte, ByRef responseCode As Byte) As Byte()
        Dim text As String = Nothing
        Dim first As Integer
        Dim count As Integer
        Dim reply As New List(Of Byte)

        If Refusals.TryGetValue(command, responseCode) Then Return New Byte() {}

        responseCode = A_WACK
        Select Case command
            Case C_RSNM
                responseCode = A_RSTR
                Return PackString(0, SerialNumber)
            Case C_RVRS
                responseCode = A_RSTR
                Return PackString(0, Version)
            Case C_RSTR
                If data.Length <> 1 Then
                    responseCode = A_PSER
                ElseIf Strings.TryGetValue(data(0), text) Then
                    responseCode = A_RSTR
                    Return PackString(StringFormats(data(0)), text)
                Else
                    responseCode = A_ORNG
                End If
            Case C_WSTR
                ' String ID, format byte, 16 characters; the passwords need a password first.
                If data.Length <> STRING_LENGTH + 2 Then
                    responseCode = A_PSER
                ElseIf Not Strings.ContainsKey(data(0)) Then
                    responseCode = A_ORNG
                ElseIf data(0) >= S_PASS1 And data(0) <= S_PASS4 And Not Authorised Then
                    responseCode = A_ILVL
                Else
                    text = Text1252.GetString(data, 2, STRING_LENGTH)
                    If text.IndexOf(Chr(0)) >= 0 Then text = text.Substring(0, text.IndexOf(Chr(0)))
                    Strings(data(0)) = text.TrimEnd()
                    StringFormats(data(0)) = data(1)
                    LogEvent(command, data(0))
                End If
            Case C_WPWD
                ' Accepted when it equals one of the password strings; any other ends a login.
                text = Text1252.GetString(data)
                Authorised = False
                For id As Byte = S_PASS1 To S_PASS4
                    If Strings.ContainsKey(id) AndAlso Strings(id).Length > 0 AndAlso Strings(id) = text Then Authorised = True
                Next
                If Not Authorised Then responseCode = A_ILVL
            Case C_RCLK
                responseCode = A_RCLK
                Return PackTime(DeviceNow)
            Case C_WCLK
                If data.Length <> 7 Then
                    responseCode = A_PSER
                Else
                    Try
                        ClockOffsetSeconds = UnpackTime(data).Subtract(Now).TotalSeconds
                        LogEvent(command, 0)
                    Catch ex As ArgumentOutOfRangeException
                        responseCode = A_ORNG
                    End Try
                End If
            Case C_CPRES, C_CTEMP, C_CTMP2
                Return Calibrate(command, data, responseCode)
            Case C_RMSZ
                responseCode = A_RRT1
                Return Inline846Meter.BigEndian(Profile.Count, 4)
            Case C_RNLOG
                responseCode = A_RRT1
                Return Inline846Meter.BigEndian(Events.Count, 4)
            Case C_RPMEM
                ' SDWORD index of the first record (0 = oldest), then the count (1-8).
                If data.Length <> 5 Then
                    responseCode = A_PSER
                    Return New Byte() {}
                End If
                first = CInt(Inline846Meter.FromBigEndian(data, 0, 4))
                count = data(4)
                If count < 1 Or count > RECORDS_PER_REQUEST Or first + count > Profile.Count Then
                    responseCode = A_ORNG
                    Return New Byte() {}
                End If
                responseCode = A_RPMEM
                For i As Integer = first To first + count - 1
                    reply.AddRange(PackTime(Profile(i).Time))
                    For k As Integer = 0 To ProfileCommands.Length - 1
                        reply.AddRange(PackValue(ProfileCommands(k), Profile(i).Values(k)))
                    Next
                Next
                Return reply.ToArray()
            Case C_RLOG
                ' UNSHORT index (0 = oldest): log number, clock, status, code, SDWORD value.
                If data.Length <> 2 Then
                    responseCode = A_PSER
                    Return New Byte() {}
                End If
                first = CInt(Inline846Meter.FromBigEndian(data, 0, 2))
                If first >= Events.Count Then
                    responseCode = A_ORNG
                    Return New Byte() {}
                End If
                responseCode = A_RLOG
                With Events(first)
                    reply.AddRange(Inline846Meter.BigEndian(.Number, 2))
                    reply.AddRange(PackTime(.Time))
                    reply.Add(.Status)
                    reply.Add(.Code)
                    reply.AddRange(Inline846Meter.BigEndian(.Value, 4))
                End With
                Return reply.ToArray()
            Case Else
                Return ReadOrSet(command, data, responseCode)
        End Select
        Return New Byte() {}
    End Function

    ' A read answers the command's value as an SDWORD; a set command (parameter bytes, then the
    ' SDWORD) writes the value of its read command.
    Private Function ReadOrSet(ByVal command As Byte, ByVal data() As Byte, ByRef responseCode As Byte) As Byte()
        Dim target As Byte

        If Values.ContainsKey(command) Then
            responseCode = A_RRT1
            Return PackValue(command, Values(command))
        End If
        If Not Targets.TryGetValue(command, target) Then
            responseCode = A_UERR
        ElseIf data.Length < 4 Then
            responseCode = A_PSER
        ElseIf NeedsPassword.Contains(command) And Not Authorised Then
            responseCode = A_ILVL
        Else
            Values(target) = UnpackValue(command, data, data.Length - 4)
            LogEvent(command, SignedValue(data, data.Length - 4))
            responseCode = A_WACK
        End If
        Return New Byte() {}
    End Function

    ''' <summary>
    ''' C_CPRES: point (0 zero, 1 span), SDWORD pressure, SDWORD transducer maximum; C_CTEMP and
    ''' C_CTMP2: 0, SDWORD temperature. A point above the maximum is out of range. An accepted
    ''' point becomes the reading of its channel and is logged.
    ''' </summary>
    Private Function Calibrate(ByVal command As Byte, ByVal data() As Byte, ByRef responseCode As Byte) As Byte()
        Dim reading As Byte = New Byte() {C_RPRS, C_RTMP, C_RTMP2}(command - C_CPRES)
        Dim value As Double

        If data.Length <> If(command = C_CPRES, 9, 5) Then
            responseCode = A_PSER
        ElseIf data(0) > 1 Or (command <> C_CPRES And data(0) <> 0) Then
            responseCode = A_ORNG
        Else
            value = UnpackValue(reading, data, 1)
            If command = C_CPRES AndAlso value > UnpackValue(reading, data, 5) Then
                responseCode = A_ORNG
            Else
                Values(reading) = value
                LogEvent(command, SignedValue(data, 1))
                responseCode = A_WACK
            End If
        End If
        Return New Byte() {}
    End Function

    ' A change made through the port is logged as a Serial Communication Port 1 event.
    Private Sub LogEvent(ByVal command As Byte, ByVal value As Integer)
        Events.Add(New LogEntry With {.Number = Events.Count + 1, .Time = DeviceNow, .Status = L_COM1, .Code = command, .Value = value})
    End Sub

End Class
