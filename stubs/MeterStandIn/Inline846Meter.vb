' Stand-in for the meter: plays one Inline 846 gas volume corrector for the program's own
' CInline846 code over the NETWORK channel (raw TCP on 127.0.0.1). It is not the device's
' firmware. Its state (registers, password, profile and event-log records, clock) is loaded
' from the data file (846.txt describes the format) and held in memory for the life of the
' process; every reply is computed from that state and the request.
'
' Frames, as CInline846.CreatePacket builds and ReceivePacket parses them:
'   request  FF FF FF FF 02 <slave> <master> <seq> <cmdHi> <cmdLo> <lenHi> <lenLo> <data> <z1> <z2>
'   reply    FF FF FF FF 06 <master> <slave> <seq> <codeHi> <codeLo> <lenHi> <lenLo> <data> <z1> <z2>
' z1 z2 bring both mod-255 running sums over 02/06 ... z2 to 0. A request with a bad checksum,
' or for another slave address, gets no reply.
Public Class Inline846Meter

    Private Class Register
        Public Command As UShort
        Public TypeCode As Byte
        Public Decimals As Byte
        Public Units As Byte
        ''' <summary>ro = read only (write answers &amp;H1014), pw = write needs the password, rw.</summary>
        Public Access As String
        ''' <summary>Value as text; for LOOKUP the option index, for HEX and BITF hex digits,
        ''' for the register whose value is 'clock' the device clock.</summary>
        Public Value As String
        Public Options() As String = {}
    End Class

    Private Class LogRecord
        Public Time As Date
        Public Payload() As Byte
    End Class

    Private Const EVENT_RECORD_SIZE As Integer = 32
    Private Const LOG_CAPACITY As Integer = 10000

    ' Type names as the N_ constants of modInline846; the index times 16 is the type code.
    Private Shared ReadOnly TypeNames() As String = {"BYTE", "INT", "UINT", "LONG", "FLOAT", "TIME", "BOOL", "STR", "HEX", "INT3", "DATA", "ALM16", "ALARM", "LOOKUP", "BITF"}
    Private Shared ReadOnly Invariant As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    Private Shared ReadOnly Text1252 As Text.Encoding = Text.Encoding.GetEncoding(1252)

    Private Shared Meter As Inline846Meter
    Private Shared ReadOnly MeterLock As New Object

    Private Registers As New Dictionary(Of UShort, Register)
    Private ProfileFields As New List(Of Register)
    Private Profile As New List(Of LogRecord)
    Private Events As New List(Of LogRecord)
    Private Refusals As New Dictionary(Of UShort, UShort)
    Private ClockOffsetSeconds As Double
    Private Password As String = ""
    Private Authorised As Boolean
    Private CorruptReplyNumber As Integer
    Private CountReplies As Integer

    ''' <summary>
    ''' Serves one connection until the client closes it. The meter is loaded from dataFile on the
    ''' first connection and keeps its state for later ones; a password counts per connection.
    ''' </summary>
    Public Shared Sub Serve(ByVal client As System.Net.Sockets.TcpClient, ByVal dataFile As String)
        SyncLock MeterLock
            If Meter Is Nothing Then Meter = New Inline846Meter(dataFile)
            Meter.Authorised = False
        End SyncLock
        ServeFrames(client, MeterLock, AddressOf Meter.TakeRequest)
    End Sub

    Private Sub New(ByVal dataFile As String)
        Dim words() As String
        Dim reg As Register

        For Each line As String In IO.File.ReadAllLines(dataFile, Text.Encoding.UTF8)
            line = line.Trim()
            If line.Length = 0 OrElse line.StartsWith("#") Then Continue For
            words = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Select Case words(0).ToLowerInvariant()
                Case "clock"
                    ClockOffsetSeconds = Double.Parse(words(1), Invariant)
                Case "password"
                    Password = If(words.Length > 1, words(1), "")
                Case "corrupt"
                    CorruptReplyNumber = CInt(words(1))
                Case "nak"
                    Refusals(Convert.ToUInt16(words(1), 16)) = Convert.ToUInt16(words(2), 16)
                Case "reg"
                    reg = NewRegister(words, 2)
                    reg.Command = Convert.ToUInt16(words(1), 16)
                    reg.Access = words(5).ToLowerInvariant()
                    SetValueText(reg, RestOfLine(line, 6))
                    Registers(reg.Command) = reg
                Case "pfield"
                    reg = NewRegister(words, 1)
                    reg.Value = RestOfLine(line, 4)
                    ProfileFields.Add(reg)
                Case "profile"
                    Profile.Add(NewProfileRecord(words))
                Case "event"
                    Events.Add(NewEventRecord(words))
                Case Else
                    Throw New IO.InvalidDataException("Unknown line in " & dataFile & ": " & line)
            End Select
        Next
        Profile.Sort(Function(a, b) a.Time.CompareTo(b.Time))
        Events.Sort(Function(a, b) a.Time.CompareTo(b.Time))
    End Sub

    ' words(first) is the type name, then decimals and units (hex).
    Private Shared Function NewRegister(ByVal words() As String, ByVal first As Integer) As Register
        Dim reg As New Register
        reg.TypeCode = CByte(Array.IndexOf(TypeNames, words(first).ToUpperInvariant()) * 16)
        reg.Decimals = CByte(words(first + 1))
        reg.Units = Convert.ToByte(words(first + 2), 16)
        Return reg
    End Function

    ' The text after the first 'skip' words of a line, spaces kept.
    Private Shared Function RestOfLine(ByVal line As String, ByVal skip As Integer) As String
        Dim parts() As String = Text.RegularExpressions.Regex.Split(line, "\s+")
        If parts.Length <= skip Then Return ""
        Return Text.RegularExpressions.Regex.Replace(line, "^(\S+\s+){" & skip & "}", "")
    End Function

    ' LOOKUP and BITF values carry their option texts after '|'.
    Private Shared Sub SetValueText(ByVal reg As Register, ByVal text As String)
        Dim parts() As String = text.Split("|"c)
        reg.Value = parts(0)
        If parts.Length > 1 Then
            reg.Options = New String(parts.Length - 2) {}
            Array.Copy(parts, 1, reg.Options, 0, parts.Length - 1)
        End If
    End Sub

    Private ReadOnly Property DeviceNow() As Date
        Get
            Return Now.AddSeconds(ClockOffsetSeconds)
        End Get
    End Property

    ' Record times are 'yyyy-MM-dd HH:mm:ss', or 'today-N HH:mm:ss' counted from the device clock.
    Friend Shared Function ParseTime(ByVal dayText As String, ByVal timeText As String, ByVal deviceNow As Date) As Date
        Dim day As Date
        If dayText.StartsWith("today", StringComparison.OrdinalIgnoreCase) Then
            day = deviceNow.Date.AddDays(If(dayText.Length > 5, CInt(dayText.Substring(5)), 0))
        Else
            day = Date.ParseExact(dayText, "yyyy-MM-dd", Invariant)
        End If
        Return day.Add(TimeSpan.Parse(timeText, Invariant))
    End Function

    ' profile <day> <time> <value of each pfield>
    Private Function NewProfileRecord(ByVal words() As String) As LogRecord
        Dim record As New LogRecord
        Dim payload As New List(Of Byte)
        record.Time = ParseTime(words(1), words(2), DeviceNow)
        For i As Integer = 0 To ProfileFields.Count - 1
            payload.AddRange(EncodeValue(ProfileFields(i), words(3 + i)))
        Next
        record.Payload = payload.ToArray()
        Return record
    End Function

    ' event <day> <time> <function> <code hex> [<type> <decimals> <units hex> <value>]
    Private Function NewEventRecord(ByVal words() As String) As LogRecord
        Dim value() As Byte = {}
        Dim reg As Register
        If words.Length > 5 Then
            reg = NewRegister(words, 5)
            value = TypedValue(reg, String.Join(" ", words, 8, words.Length - 8))
        End If
        Return NewEvent(ParseTime(words(1), words(2), DeviceNow), CByte(words(3)), Convert.ToUInt16(words(4), 16), value)
    End Function

    ' Event record: time, function, code, length of the typed value, typed value, zero padding.
    Private Function NewEvent(ByVal time As Date, ByVal eventFunction As Byte, ByVal code As UShort, ByVal value() As Byte) As LogRecord
        Dim record As New LogRecord
        Dim length As Integer = Math.Min(value.Length, EVENT_RECORD_SIZE - 8)
        record.Time = time
        record.Payload = New Byte(EVENT_RECORD_SIZE - 5) {}
        record.Payload(0) = eventFunction
        record.Payload(1) = CByte(code >> 8)
        record.Payload(2) = CByte(code And &HFF)
        record.Payload(3) = CByte(length)
        Array.Copy(value, 0, record.Payload, 4, length)
        Return record
    End Function

    Private Sub LogEvent(ByVal eventFunction As Byte, ByVal code As UShort, ByVal value() As Byte)
        Events.Add(NewEvent(DeviceNow, eventFunction, code, value))
        If Events.Count > LOG_CAPACITY Then Events.RemoveAt(0)
    End Sub

    Friend Shared Function BigEndian(ByVal value As Long, ByVal count As Integer) As Byte()
        Dim bytes(count - 1) As Byte
        For i As Integer = count - 1 To 0 Step -1
            bytes(i) = CByte(value And &HFF)
            value >>= 8
        Next
        Return bytes
    End Function

    Friend Shared Function FromBigEndian(ByVal bytes() As Byte, ByVal index As Integer, ByVal count As Integer) As Long
        Dim value As Long = 0
        For i As Integer = index To index + count - 1
            value = (value << 8) Or bytes(i)
        Next
        Return value
    End Function

    Private Shared Function Seconds1970(ByVal time As Date) As Long
        Return CLng(Math.Floor(time.Subtract(#1/1/1970#).TotalSeconds))
    End Function

    Private Shared Function HexBytes(ByVal text As String) As Byte()
        Dim bytes(text.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(text.Substring(i * 2, 2), 16)
        Next
        Return bytes
    End Function

    ' Integer types and their sizes on the wire; LONG goes out as 4 bytes, INT3 as 3.
    Private Shared Function IntegerSize(ByVal typeCode As Byte) As Integer
        Select Case typeCode
            Case &H0, &H60 : Return 1
            Case &H10, &H20 : Return 2
            Case &H90 : Return 3
            Case Else : Return 4
        End Select
    End Function

    ''' <summary>
    ''' The data bytes of a value (without the type and units bytes), most significant first.
    ''' </summary>
    Private Function EncodeValue(ByVal reg As Register, ByVal value As String) As Byte()
        Dim bytes() As Byte
        Dim list As New List(Of Byte)
        Select Case reg.TypeCode
            Case &H0, &H10, &H20, &H30, &H90
                Return BigEndian(CLng(Math.Round(Double.Parse(value, Invariant) * 10 ^ reg.Decimals)), IntegerSize(reg.TypeCode))
            Case &H40
                bytes = BitConverter.GetBytes(Single.Parse(value, Invariant))
                If BitConverter.IsLittleEndian Then Array.Reverse(bytes)
                Return bytes
            Case &H50
                If value = "clock" Then Return BigEndian(Seconds1970(DeviceNow), 4)
                Return BigEndian(Seconds1970(Date.ParseExact(value, "yyyy-MM-dd HH:mm:ss", Invariant)), 4)
            Case &H60
                Return New Byte() {CByte(If(Double.Parse(value, Invariant) <> 0, 1, 0))}
            Case &H70
                Return Text1252.GetBytes(value)
            Case &HD0
                list.Add(CByte(value))
            Case Else
                list.AddRange(HexBytes(value))
        End Select
        ' LOOKUP and BITF: the option texts follow, each ending in a zero byte.
        For Each optionText As String In reg.Options
            list.AddRange(Text1252.GetBytes(optionText))
            list.Add(0)
        Next
        Return list.ToArray()
    End Function

    ' Type-and-decimals byte, units byte, data: the layout of a read reply and of an event value.
    Private Function TypedValue(ByVal reg As Register, ByVal value As String) As Byte()
        Dim list As New List(Of Byte) From {CByte(reg.TypeCode Or reg.Decimals), reg.Units}
        list.AddRange(EncodeValue(reg, value))
        Return list.ToArray()
    End Function

    ''' <summary>
    ''' The value text for the data bytes of a write; throws on data that does not fit the type.
    ''' </summary>
    Private Shared Function DecodeValue(ByVal reg As Register, ByVal data() As Byte) As String
        Dim size As Integer = IntegerSize(reg.TypeCode)
        Dim raw As Long
        Dim bytes() As Byte
        Select Case reg.TypeCode
            Case &H0, &H10, &H20, &H30, &H90
                raw = FromBigEndian(data, 2, size)
                ' Signed types: extend the sign of the most significant byte.
                If reg.TypeCode <> &H0 And reg.TypeCode <> &H20 AndAlso (data(2) And &H80) <> 0 Then raw -= 1L << (8 * size)
                Return (raw / 10 ^ reg.Decimals).ToString(Invariant)
            Case &H40
                bytes = New Byte(3) {}
                Array.Copy(data, 2, bytes, 0, 4)
                If BitConverter.IsLittleEndian Then Array.Reverse(bytes)
                Return BitConverter.ToSingle(bytes, 0).ToString("R", Invariant)
            Case &H50
                Return #1/1/1970#.AddSeconds(FromBigEndian(data, 2, 4)).ToString("yyyy-MM-dd HH:mm:ss", Invariant)
            Case &H60
                Return If(data(2) <> 0, "1", "0")
            Case &H70
                ' Text up to a closing zero, if one was sent.
                Dim length As Integer = Array.IndexOf(data, CByte(0), 2)
                If length < 0 Then length = data.Length
                Return Text1252.GetString(data, 2, length - 2)
            Case &HD0
                If data(2) >= reg.Options.Length Then Throw New ArgumentOutOfRangeException("index")
                Return data(2).ToString()
            Case Else
                size = If(reg.TypeCode = &HE0, reg.Decimals, data.Length - 2)
                Return BitConverter.ToString(data, 2, size).Replace("-", "")
        End Select
    End Function

    ''' <summary>
    ''' Takes the first complete request from the received bytes. Returns False when none is
    ''' complete yet; otherwise removes it and sets reply (Nothing when it gets no answer).
    ''' </summary>
    Private Function TakeRequest(ByVal received As List(Of Byte), ByRef reply() As Byte) As Boolean
        Dim start As Integer = -1
        Dim length As Integer
        Dim packet() As Byte
        Dim sum1 As Integer, sum2 As Integer

        For i As Integer = 1 To received.Count - 1
            If received(i) = 2 AndAlso received(i - 1) = &HFF Then
                start = i
                Exit For
            End If
        Next
        If start < 0 Then
            If received.Count > 1 Then received.RemoveRange(0, received.Count - 1)
            Return False
        End If
        If received.Count < start + 8 Then Return False
        length = (CInt(received(start + 6)) << 8) Or received(start + 7)
        If received.Count < start + 10 + length Then Return False

        packet = received.GetRange(start, 10 + length).ToArray()
        received.RemoveRange(0, start + 10 + length)

        reply = Nothing
        RunningSums(packet, 0, packet.Length, sum1, sum2)
        If sum1 <> 0 Or sum2 <> 0 Then Return True
        If packet(1) <> 0 And packet(1) <> SlaveAddress Then Return True

        Dim data(length - 1) As Byte
        Array.Copy(packet, 8, data, 0, length)
        Dim responseCode As UShort
        Dim responseData() As Byte = Answer(CUShort((CInt(packet(4)) << 8) Or packet(5)), data, responseCode)
        reply = BuildReply(packet(2), packet(3), responseCode, responseData)
        Return True
    End Function

    Private ReadOnly Property SlaveAddress() As Byte
        Get
            Dim reg As Register = Nothing
            If Registers.TryGetValue(&H430US, reg) Then Return CByte(Double.Parse(reg.Value, Invariant))
            Return 1
        End Get
    End Property

    ' Running sums modulo 255 of CInline846.CalculateChecksum over count bytes from start.
    Friend Shared Sub RunningSums(ByVal bytes As IList(Of Byte), ByVal start As Integer, ByVal count As Integer, ByRef sum1 As Integer, ByRef sum2 As Integer)
        sum1 = 0
        sum2 = 0
        For i As Integer = start To start + count - 1
            sum1 += bytes(i)
            If sum1 >= 255 Then sum1 -= 255
            sum2 += sum1
            If sum2 >= 255 Then sum2 -= 255
        Next
    End Sub

    ' Appends the two bytes that bring both running sums over packet(start ..) to 0.
    Friend Shared Sub AddCheckBytes(ByVal packet As List(Of Byte), ByVal start As Integer)
        Dim sum1 As Integer, sum2 As Integer, zero1 As Integer, check As Integer
        RunningSums(packet, start, packet.Count - start, sum1, sum2)
        check = sum1 + sum2
        If check >= 255 Then check -= 255
        zero1 = 255 - check
        check = sum1 + zero1
        If check >= 255 Then check -= 255
        packet.Add(CByte(zero1))
        packet.Add(CByte(255 - check))
    End Sub

    Private Function BuildReply(ByVal master As Byte, ByVal sequence As Byte, ByVal responseCode As UShort, ByVal data() As Byte) As Byte()
        Dim packet As New List(Of Byte) From {6, master, SlaveAddress, sequence, CByte(responseCode >> 8), CByte(responseCode And &HFF), CByte(data.Length >> 8), CByte(data.Length And &HFF)}
        packet.AddRange(data)
        AddCheckBytes(packet, 0)
        packet.InsertRange(0, New Byte() {&HFF, &HFF, &HFF, &HFF})

        ' The 'corrupt N' setting spoils the checksum of the Nth reply, once.
        CountReplies += 1
        If CountReplies = CorruptReplyNumber Then packet(packet.Count - 1) = CByte(packet(packet.Count - 1) Xor &H5A)
        Return packet.ToArray()
    End Function

    ''' <summary>
    ''' The response data for a request, with its response code.
    ''' </summary>
    Private Function Answer(ByVal command As UShort, ByVal data() As Byte, ByRef responseCode As UShort) As Byte()
        Dim reg As Register = Nothing
        Dim registerCommand As UShort = CUShort(command And &H7FFF)

        If Refusals.TryGetValue(command, responseCode) Then Return New Byte() {}

        Select Case command
            Case &H8420US
                ' Password: type, units, text, zero. A wrong one also ends an earlier login.
                Authorised = (DecodeValue(New Register With {.TypeCode = &H70}, data) = Password)
                responseCode = If(Authorised, &H1004US, &H1006US)
                Return New Byte() {}
            Case &H500US
                responseCode = &H1012
                Return ProfileFormat()
            Case &H520US
                responseCode = &H1012
                Return New Byte() {0, EVENT_RECORD_SIZE, 0, 0, CByte(LOG_CAPACITY >> 8), CByte(LOG_CAPACITY And &HFF), 0}
            Case &H501US, &H502US
                Return LogRecords(Profile, command, data, responseCode)
            Case &H521US, &H522US
                Return LogRecords(Events, command, data, responseCode)
        End Select

        If Not Registers.TryGetValue(registerCommand, reg) Then
            responseCode = &H1000
            Return New Byte() {}
        End If

        If command = registerCommand Then
            responseCode = If(reg.Access = "ro", &H1015US, &H1001US)
            Return TypedValue(reg, reg.Value)
        End If

        responseCode = WriteRegister(reg, data)
        Return New Byte() {}
    End Function

    Private Function WriteRegister(ByVal reg As Register, ByVal data() As Byte) As UShort
        Dim value As String
        Dim fixedAuto As Register = Nothing

        If reg.Access = "ro" Then Return &H1014
        If reg.Access = "pw" And Not Authorised Then Return &H1007
        If data.Length < 2 OrElse (data(0) And &HF8) <> reg.TypeCode Then Return &H1009
        If data(1) <> reg.Units Then Return &H1008
        Try
            value = DecodeValue(reg, data)
        Catch ex As Exception
            Return &H1006
        End Try

        ' Calibration points (&H408D-&H4094, two per channel) are refused while the channel's
        ' fixed/auto register (&H409A pressure, &H409E aux pressure, &H409B temperature, &H409C
        ' case temperature) selects Fixed; an accepted point is logged as event 21 or 22.
        If reg.Command >= &H408D And reg.Command <= &H4094 Then
            Dim channel As Integer = (reg.Command - &H408D) \ 2
            If Registers.TryGetValue(New UShort() {&H409A, &H409E, &H409B, &H409C}(channel), fixedAuto) AndAlso fixedAuto.Options(CInt(fixedAuto.Value)).IndexOf("Fixed", StringComparison.OrdinalIgnoreCase) >= 0 Then Return &H1005
            LogEvent(CByte(21 + (reg.Command - &H408D) Mod 2), CUShort(channel + 1), EventValue(reg, value))
        Else
            ' Value set via com port 1, with the command as code.
            LogEvent(33, reg.Command, EventValue(reg, value))
        End If

        If reg.Value = "clock" Then
            ClockOffsetSeconds = Date.ParseExact(value, "yyyy-MM-dd HH:mm:ss", Invariant).Subtract(Now).TotalSeconds
        Else
            reg.Value = value
        End If
        Return &H1004
    End Function

    ' The typed value an event logs; an option list logs only the option chosen.
    Private Function EventValue(ByVal reg As Register, ByVal value As String) As Byte()
        If reg.TypeCode <> &HD0 Then Return TypedValue(reg, value)
        Return TypedValue(New Register With {.TypeCode = &HD0, .Options = {reg.Options(CInt(value))}}, "0")
    End Function

    Private Function ProfileRecordSize() As Integer
        Dim size As Integer = 4
        For Each field As Register In ProfileFields
            size += IntegerSize(field.TypeCode)
        Next
        Return size
    End Function

    ' Format frame version 0: record size, capacity, field count, per field (type and decimals,
    ' units, position in the record, field type 0), then the names each ending in a zero byte.
    Private Function ProfileFormat() As Byte()
        Dim frame As New List(Of Byte) From {0, CByte(ProfileRecordSize())}
        Dim position As Integer = 4
        frame.AddRange(BigEndian(LOG_CAPACITY, 4))
        frame.Add(CByte(ProfileFields.Count))
        For Each field As Register In ProfileFields
            frame.AddRange(New Byte() {CByte(field.TypeCode Or field.Decimals), field.Units, CByte(position), 0})
            position += IntegerSize(field.TypeCode)
        Next
        For Each field As Register In ProfileFields
            frame.AddRange(Text1252.GetBytes(field.Value))
            frame.Add(0)
        Next
        Return frame.ToArray()
    End Function

    ''' <summary>
    ''' &amp;H501/&amp;H521: [start u32][count u16][layer status][layer] asks for records after
    ''' the start time; &amp;H502/&amp;H522: [count u16][layer status][layer][pointer u32] goes on
    ''' from a pointer. The reply is [records from here to the end u32][records][pointer u32],
    ''' with &amp;H1017 and the pointer (position + 1) while records remain, else &amp;H1002 and 0.
    ''' </summary>
    Private Function LogRecords(ByVal log As List(Of LogRecord), ByVal command As UShort, ByVal data() As Byte, ByRef responseCode As UShort) As Byte()
        Dim first As Integer
        Dim count As Integer
        Dim reply As New List(Of Byte)

        If data.Length < 8 Then
            responseCode = &H1006
            Return New Byte() {}
        End If
        If (command And &HF) = 1 Then
            first = log.FindIndex(Function(r) Seconds1970(r.Time) > FromBigEndian(data, 0, 4))
            If first < 0 Then first = log.Count
            count = CInt(FromBigEndian(data, 4, 2))
        Else
            count = CInt(FromBigEndian(data, 0, 2))
            first = Math.Min(CInt(FromBigEndian(data, 4, 4)) - 1, log.Count)
        End If
        If first < 0 Then
            responseCode = &H1006
            Return New Byte() {}
        End If
        count = Math.Min(count, log.Count - first)

        reply.AddRange(BigEndian(log.Count - first, 4))
        For i As Integer = first To first + count - 1
            reply.AddRange(BigEndian(Seconds1970(log(i).Time), 4))
            reply.AddRange(log(i).Payload)
        Next
        If first + count < log.Count Then
            responseCode = &H1017
            reply.AddRange(BigEndian(first + count + 1, 4))
        Else
            responseCode = &H1002
            reply.AddRange(BigEndian(0, 4))
        End If
        Return reply.ToArray()
    End Function

End Class
