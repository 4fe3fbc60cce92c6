' Stand-in for a VDS3000 gas volume corrector, the meter that CVDS3000 (src/CVDS3000*.vb) talks
' to; no meter is at hand. It plays the meter's command shell on one TCP connection as CVDS3000
' sends and parses it over the Network channel (raw TCP, no echo check): ESC gives the "\" prompt,
' typed commands end with CR and are echoed, replies end with CR LF ">", ENQ gives ACK, "fw" data
' ends with ESC, and files go in by XModem. The meter's state (files, profile and event records,
' alarms, readings, clock offset) is read from the data file once and kept in memory for every
' connection of the process; each answer is worked out from that state and the request.
Public Class Vds3000Meter

    ' One character per byte on the wire, so CRCs cover exactly the bytes sent and received.
    Private Shared ReadOnly Wire As Encoding = Encoding.GetEncoding(28591)
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private Shared ReadOnly Meters As New Dictionary(Of String, State)
    Private Const DATE_FORMAT As String = "dd/MM/yy HH:mm:ss"
    Private Const ACCESS_DENIED As String = "FAIL: access denied!"
    Private Const ALL_RIGHTS As String = "reapncdfy"

    ' The access letter(s) each command needs (letters as in "sa"); other commands are open to all.
    Private Shared ReadOnly Needs As New Dictionary(Of String, String) From {
        {"ii", "r"}, {"iv", "r"}, {"ar", "r"}, {"pr", "r"}, {"er", "r"}, {"mm", "r"}, {"me", "r"}, {"mh", "r"},
        {"ft", "rf"}, {"ps", "rf"}, {"pf", "rf"}, {"fs", "rf"}, {"fr", "rf"}, {"fl", "rf"},
        {"fw", "f"}, {"fu", "f"}, {"fd", "f"}, {"fc", "f"}, {"xt", "f"}, {"fm", "f"}, {"ff", "f"}, {"fe", "f"},
        {"ds", "d"}, {"db", "d"}, {"ir", "d"}, {"ac", "a"}, {"ec", "e"}, {"pc", "p"},
        {"cp", "c"}, {"ct", "c"}, {"ca", "c"}, {"cc", "c"}, {"yr", "y"}, {"yb", "y"}}

    Private Class State
        Public Title As String = "VDS3000"
        Public Version As String = "4.251"
        Public ClockOffset As TimeSpan = TimeSpan.Zero      ' meter clock minus PC clock
        Public BatteryDate As Date = Date.Today
        Public RuntimeSeconds As Long
        Public Started As Date = Date.Now
        Public FlashKb As Integer = 1024
        Public PowerMode As Integer = 1                     ' 0 external, 1 battery ok, 2 battery low
        Public VoltsExt As Double = 12, VoltsBat As Double = 3.6
        Public ModemOn As Boolean = True
        Public Signal As Integer = 50
        Public Readings As New Dictionary(Of String, Double) From {{"GP", 0}, {"GT", 15}, {"CT", 15}, {"AP", 0}}
        Public Uncorrected As Double, Corrected As Double   ' counters at the moments below (PC time)
        Public UncorrectedSince As Date = Date.Now, CorrectedSince As Date = Date.Now
        Public Flow As Double                               ' uncorrected volume per hour
        Public ProfileStart As Date = Date.Today, ProfileMinutes As Integer = 60, ProfileClearedAt As Date = Date.MinValue
        Public Alarms As New List(Of String())              ' {code, status}
        Public Events As New List(Of KeyValuePair(Of Date, String))
        Public Files As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Uncommitted As Integer
        Public FreezeMinutes As Integer, FreezeSetAt As Date
        Public ProfileCrcErrors As Integer                  ' profile replies still to send with a wrong CRC
    End Class

    Private ReadOnly M As State
    Private ReadOnly Output As New StringBuilder
    Private ReadOnly Line As New StringBuilder
    Private User As String = "ANONYMOUS"
    Private Mode As String = ""             ' "fw": file data until ESC; "xmodem": XModem receive
    Private Pending As String = ""          ' "ds" or "db": the next line is a date
    Private Target As String = ""           ' file that fw or xt writes
    Private ReadOnly Received As New StringBuilder
    Private CalKind As String = "", CalPoint As Integer, CalFirst As Double
    Private ReadOnly Packet As New List(Of Byte), XData As New List(Of Byte)
    Private XBlock As Integer, XStarted As Boolean, XNextNak As Date, XLastData As Date

    Private Sub New(meter As State)
        M = meter
    End Sub

    ''' <summary>Serves one connection until the program closes it.</summary>
    Public Shared Sub Serve(client As TcpClient, dataFile As String)
        Try
            Dim meter As State = Nothing
            SyncLock Meters
                Dim key As String = Path.GetFullPath(dataFile)
                If Not Meters.TryGetValue(key, meter) Then
                    meter = Load(key)
                    Meters(key) = meter
                End If
            End SyncLock
            Dim session As New Vds3000Meter(meter)
            session.Run(client)
        Catch ex As Exception
            If Not TypeOf ex Is IOException AndAlso Not TypeOf ex Is ObjectDisposedException Then Console.Error.WriteLine("vds3000: " & ex.Message)
        Finally
            client.Close()
        End Try
    End Sub

    Private Sub Run(client As TcpClient)
        Dim stream As NetworkStream = client.GetStream()
        Dim buffer(4095) As Byte
        client.NoDelay = True
        Do
            If client.Client.Poll(50000, SelectMode.SelectRead) Then
                Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
                If count = 0 Then Exit Do
                SyncLock M
                    For i As Integer = 0 To count - 1
                        Feed(buffer(i))
                    Next
                End SyncLock
            End If
            If Mode = "xmodem" Then
                SyncLock M
                    XTick()
                End SyncLock
            End If
            If Output.Length > 0 Then
                ' A reply goes out in one write: CComStream tests for the prompt only when a
                ' poll brings no new data.
                Dim bytes() As Byte = Wire.GetBytes(Output.ToString())
                Output.Clear()
                stream.Write(bytes, 0, bytes.Length)
            End If
        Loop
    End Sub

    Private Sub Feed(b As Byte)
        If Mode = "xmodem" Then XFeed(b) : Return
        If Mode = "fw" Then
            If b <> 27 Then Received.Append(ChrW(b)) : Return
            Mode = ""
            M.Files(Target) = Received.ToString()
            M.Uncommitted += 1
            Output.Append(vbCrLf & "[CRC:" & Crc16(M.Files(Target)) & "]" & vbCrLf & ">")
            Return
        End If
        Select Case b
            Case 27 : Line.Clear() : Output.Append("\" & vbCrLf & ">")
            Case 5 : Output.Append(ChrW(6))
            Case 13
                Dim text As String = Line.ToString()
                Line.Clear()
                Execute(text)
            Case 10
            Case Else : Line.Append(ChrW(b))
        End Select
    End Sub

    ''' <summary>Echoes a typed line and answers it: echo CR, CR LF, reply lines, CR LF "&gt;".</summary>
    Private Sub Execute(text As String)
        Dim lower As String = text.ToLowerInvariant()
        Dim body As String
        If Pending <> "" Then
            body = SetDate(text)
        ElseIf CalKind <> "" AndAlso (text = "?" OrElse IsNumber(text)) Then
            body = CalibrationPoint(text)
        ElseIf lower = "sc" Then
            EndSession()
            Output.Append(text & vbCr & vbCrLf & ">[session end]" & vbCrLf)
            Return
        Else
            body = Reply(text)
        End If
        Output.Append(text & vbCr & If(body = "", "", vbCrLf & body) & vbCrLf & ">")
    End Sub

    Private Function Reply(text As String) As String
        Dim lower As String = text.ToLowerInvariant()
        Dim cmd As String = If(lower.Length > 2, lower.Substring(0, 2), lower)
        Dim arg As String = If(text.Length > 2, text.Substring(2), "")
        Dim data As String = Nothing
        If Needs.ContainsKey(cmd) AndAlso Not Needs(cmd).Any(Function(c) Rights().Contains(c)) Then Return ACCESS_DENIED
        Select Case cmd
            Case "" : Return ""
            Case "si" : Return "[" & M.Title & " v" & M.Version & "]; SN=" & FileLine("#001", 0).Trim()
            Case "sa" : Return "SUCCESS: current access level is " & Rights() & "."
            Case "se" : Return LogIn(arg)
            Case "ys"
                Dim used As Long = M.Files.Values.Sum(Function(f) CLng(f.Length))
                Return "SUCCESS: system status" & vbCrLf & "RT:" & (M.RuntimeSeconds + CLng((Date.Now - M.Started).TotalSeconds)) &
                       vbCrLf & "DF:" & (M.FlashKb - CLng(Math.Ceiling(used / 1024))) & "kb" & vbCrLf & "PM:" & M.PowerMode
            Case "yp" : Return "SUCCESS: ext: " & M.VoltsExt.ToString("0.00", Inv) & "V. bat:" & M.VoltsBat.ToString("0.00", Inv) & "V."
            Case "yr" : Return "SUCCESS: application '" & arg & "' reloaded."
            Case "yb"
                EndSession()
                Return "SUCCESS: rebooting."
            Case "de" : Return "SUCCESS: battery replaced = " & M.BatteryDate.ToString(DATE_FORMAT, Inv)
            Case "dg" : Return "SUCCESS: device time = " & DeviceNow().ToString(DATE_FORMAT, Inv)
            Case "ds", "db"
                Pending = cmd
                Return "Enter new " & If(cmd = "ds", "datetime", "battery replaced date") & " in format yy-mm-dd hh:mm:ss:"
            Case "cr" : Return "SUCCESS: pressure reference is " & If(IsAbsolute(), "atmospheric", "gauge") & "."
            Case "cf"
                If arg = "?" Then Return "SUCCESS: freeze timer: " & Math.Max(0, M.FreezeMinutes - CInt(Math.Floor((Date.Now - M.FreezeSetAt).TotalMinutes))) & " minutes remaining."
                If Not Rights().Contains("c") Then Return ACCESS_DENIED
                If Not Integer.TryParse(arg, M.FreezeMinutes) Then Return "FAIL: invalid value."
                M.FreezeSetAt = Date.Now
                Return "SUCCESS: freeze timer set to " & M.FreezeMinutes & " minutes."
            Case "ii"
                Dim gt As Double = M.Readings("GT")
                Return "SUCCESS: GP:" & N(M.Readings("GP")) & " GT:" & N(gt) & " CT:" & N(M.Readings("CT")) & " AP:" & N(M.Readings("AP")) &
                       " CV:" & N(CorrectedNow()) & " UV:" & N(UncorrectedNow()) & " FP:" & N(Fp()) & " FT:" & N(Ft(gt)) &
                       " FPV:" & N(FileNumber("#009", 1)) & " PCF:" & N(Pcf(gt))
            Case "iv" : Return "SUCCESS: uV:" & N(UncorrectedNow()) & " cV:" & N(CorrectedNow())
            Case "ir"
                Dim value As Double
                If lower.Length < 4 OrElse "cu".IndexOf(lower(2)) < 0 OrElse
                   Not Double.TryParse(text.Substring(3).Replace(",", "."), NumberStyles.Float, Inv, value) Then Return "FAIL: invalid value."
                If lower(2) = "c"c Then M.Corrected = value : M.CorrectedSince = Date.Now Else M.Uncorrected = value : M.UncorrectedSince = Date.Now
                AddEvent("SYSTEM", If(lower(2) = "c"c, "CORRECTED SET", "UNCORRECTED SET"), N(value))
                Return "SUCCESS: " & If(lower(2) = "c"c, "corrected", "uncorrected") & " counts set to " & N(value) & "."
            Case "ar" : Return String.Join(vbCrLf, M.Alarms.Select(Function(a) a(0) & ": " & a(1)))
            Case "ac"
                Dim cleared As Integer = M.Alarms.Where(Function(a) a(1) <> "unset").Count()
                For Each alarm As String() In M.Alarms
                    alarm(1) = "unset"
                Next
                AddEvent("ALARMS", "ALARMS CLEARED", CStr(cleared))
                Return "SUCCESS: " & cleared & " alarm(s) cleared."
            Case "pr" : Return Profile(arg)
            Case "pc"
                M.ProfileClearedAt = DeviceNow()
                AddEvent("PROFILER", "PROFILE CLEARED", User)
                Return "SUCCESS: profile data cleared."
            Case "er" : Return EventLog(arg)
            Case "ec"
                M.Events.Clear()
                AddEvent("SYSTEM", "EVENT LOG CLEARED", User)
                Return "SUCCESS: event log cleared."
            Case "ps", "pf", "ft"
                Dim name As String = If(cmd = "ps", "sitedata", If(cmd = "pf", "factorydate", arg))
                If Not M.Files.TryGetValue(name, data) Then Return "FAIL: file not found."
                ' Lines end CR in the meter and CR LF on the wire; the CRC is over the stored text.
                Return data.Replace(vbCr, vbCrLf) & vbCrLf & "[CRC:" & Crc16(data) & "]"
            Case "fw", "fu", "fd", "xt"
                Dim name As String = If(cmd = "fu" AndAlso arg.Contains(","), arg.Substring(0, arg.LastIndexOf(",")), arg)
                If name = "" Then Return "FAIL: no file name."
                If cmd = "fw" OrElse cmd = "xt" Then
                    ' From revision 245 the meter replaces an existing file itself.
                    Target = name
                    Received.Clear()
                    Mode = If(cmd = "fw", "fw", "xmodem")
                    If cmd = "fw" Then Return "writing to file " & name & ", [ESC] to end:"
                    StartXModem()
                    Return "SUCCESS: receiving file " & name & " by xmodem."
                End If
                If cmd = "fd" Then Return If(M.Files.Remove(name), "SUCCESS: file " & name & " deleted.", "FAIL: file not found.")
                Dim size As Integer
                If Not M.Files.TryGetValue(name, data) Then Return "FAIL: file does not exist."
                If Not Integer.TryParse(arg.Substring(name.Length).TrimStart(","c), size) OrElse size < 0 Then Return "FAIL: invalid size."
                M.Files(name) = data.Substring(0, Math.Min(size, data.Length))
                M.Uncommitted += 1
                Return "SUCCESS: file size is now " & M.Files(name).Length & " bytes."
            Case "fs", "fr", "fm"
                If Not M.Files.TryGetValue(arg, data) Then Return "FAIL: file does not exist."
                If cmd = "fs" Then Return "SUCCESS: file size is " & data.Length & " bytes."
                If cmd = "fr" Then Return "SUCCESS: file CRC16 is " & Crc16(data) & "."
                AddEvent("SYSTEM", "FIRMWARE UPDATE", arg & " " & data.Length & " bytes")
                Return "SUCCESS: firmware " & arg & " (" & data.Length & " bytes) accepted."
            Case "ff" : Return "SUCCESS: firmware flashed."
            Case "fc"
                Dim count As Integer = M.Uncommitted
                M.Uncommitted = 0
                Return "SUCCESS: " & count & " file(s) committed."
            Case "fl" : Return String.Join(vbCrLf, M.Files.Keys.OrderBy(Function(f) f, StringComparer.Ordinal))
            Case "fe"
                ' Batch: each command of the file, then its reply, in the layout CCommandResponseCache parses.
                If Not M.Files.TryGetValue(arg, data) Then Return "FAIL: batch file does not exist."
                Dim batch As String = "SUCCESS: ***** started batch execution."
                For Each command As String In data.Split({" "c, ChrW(13), ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
                    If Not command.ToLowerInvariant().StartsWith("fe") Then batch &= vbCrLf & ">" & command & vbCr & vbCrLf & Reply(command)
                Next
                Return batch & vbCrLf & ">SUCCESS: ***** ended batch execution."
            Case "cp", "ct", "ca", "cc"
                CalKind = cmd
                CalPoint = 1
                Return "Calibrating " & CalibrationName() & ". Enter reference value for point #1:"
            Case "mm", "me", "mh"
                If Not M.ModemOn Then Return "failed! the modem is off."
                Dim valid As Boolean = If(cmd = "mm", arg <> "" AndAlso arg.All(Function(c) Char.IsDigit(c) OrElse c = "+"c), arg.Contains("@"))
                If Not valid Then Return "failed! invalid recipient '" & arg & "'."
                Return "success! " & If(cmd = "mm", "SMS", If(cmd = "me", "e-mail", "time sync request")) & " sent to " & arg & "."
            Case "ms"
                If arg = "" Then Return "SUCCESS: modem is " & If(M.ModemOn, "ON.", "OFF.")
                If Not Rights().Contains("d") Then Return ACCESS_DENIED
                If arg <> "0" AndAlso arg <> "1" Then Return "FAIL: invalid value."
                M.ModemOn = (arg = "1")
                Return "SUCCESS: modem switched " & If(M.ModemOn, "ON.", "OFF.")
            Case "mg" : Return If(M.ModemOn, "SUCCESS: signal strength is " & M.Signal & "%.", "FAIL: the modem is off.")
        End Select
        Return "FAIL: unknown command."
    End Function

    Private Function LogIn(password As String) As String
        Dim names() As String = {"USER1", "USER2", "ADMINISTRATOR"}   ' order of the lines in #002
        Dim lines() As String = FileLines("#002")
        User = "ANONYMOUS"
        If password = "" Then Return "SUCCESS: user is now ANONYMOUS."
        For i As Integer = Math.Min(2, lines.Length - 1) To 0 Step -1
            If lines(i) = password Then
                User = names(i)
                Return "SUCCESS: user is now " & User & "."
            End If
        Next
        AddEvent("SECURITY", "LOGIN FAILED", "")
        Return "FAIL: wrong password, user is now ANONYMOUS."
    End Function

    ''' <summary>The current user's access letters: all for the administrator, else its line of #003.</summary>
    Private Function Rights() As String
        If User = "ADMINISTRATOR" Then Return ALL_RIGHTS
        Dim index As Integer = Array.IndexOf({"ANONYMOUS", "USER1", "USER2"}, User)
        Return FileLine("#003", index).Trim().ToLowerInvariant()
    End Function

    Private Sub EndSession()
        User = "ANONYMOUS"
        Pending = ""
        CalKind = ""
    End Sub

    Private Function SetDate(text As String) As String
        Dim kind As String = Pending
        Dim value As Date
        Pending = ""
        If Not ParseDate(text, True, value) Then Return "FAIL: invalid date/time."
        If kind = "db" Then
            M.BatteryDate = value
            Return "SUCCESS: battery replaced date set to " & value.ToString(DATE_FORMAT, Inv) & "."
        End If
        Dim was As Date = DeviceNow()
        M.ClockOffset = value - Date.Now
        AddEvent("SYSTEM", "CLOCK SET", "was " & was.ToString(DATE_FORMAT, Inv))
        Return "SUCCESS: device time set to " & value.ToString(DATE_FORMAT, Inv) & "."
    End Function

    Private Function CalibrationName() As String
        Return New Dictionary(Of String, String) From {{"cp", "gas pressure"}, {"ct", "gas temperature"}, {"ca", "auxiliary pressure"}, {"cc", "case temperature"}}(CalKind)
    End Function

    ''' <summary>A reference value for the running calibration; "?" cancels it.</summary>
    Private Function CalibrationPoint(text As String) As String
        Dim power As String = If(M.PowerMode = 0, "(EXT SUP)", "(BATTERY)")
        Dim value As Double
        If text = "?" Then
            CalKind = ""
            Return "calibration cancelled."
        End If
        IsNumber(text, value)
        If CalPoint = 1 Then
            CalFirst = value
            CalPoint = 2
            Return "SUCCESS: point #1 = " & N(value) & " " & power & ". Enter reference value for point #2:"
        End If
        If value = CalFirst Then Return "FAIL: both points are equal. Reapply calibration."
        Dim reading As String = New Dictionary(Of String, String) From {{"cp", "GP"}, {"ct", "GT"}, {"ca", "AP"}, {"cc", "CT"}}(CalKind)
        AddEvent("CALIBRATION", CalibrationName().ToUpperInvariant(), N(CalFirst) & " / " & N(value))
        M.Readings(reading) = value
        Dim done As String = "SUCCESS: " & CalibrationName() & " calibrated " & power & "."
        CalKind = ""
        Return done
    End Function

    Private Shared Function IsNumber(text As String, Optional ByRef value As Double = 0) As Boolean
        Return Double.TryParse(text.Replace(",", "."), NumberStyles.Float, Inv, value)
    End Function

    ''' <summary>
    ''' "pr dd/MM/yy": the records since that day, generated from the profile start and interval
    ''' up to the meter's clock; header and lines each end CR LF, then a blank line and the CRC of
    ''' them (CVDS3000.DataDownload.vb GetProfileData).
    ''' </summary>
    Private Function Profile(arg As String) As String
        Dim since As Date
        If Not ParseDate(arg, False, since) Then Return "FAIL: invalid date."
        If M.ProfileClearedAt > since Then since = M.ProfileClearedAt
        Dim interval As TimeSpan = TimeSpan.FromMinutes(M.ProfileMinutes)
        Dim s6 As Boolean = M.Version.StartsWith("4")
        Dim body As New StringBuilder("date/time,gastemp,casetemp,gaspress,auxpress,uncorr,corr" & If(s6, ",vbat,vext", "") & vbCrLf)
        Dim t As Date = M.ProfileStart
        If since > t Then t = t.AddTicks(CLng(Math.Ceiling((since - t).Ticks / interval.Ticks)) * interval.Ticks)
        Dim lines As Integer = 0
        Do While t + interval <= DeviceNow()
            Dim swing As Double = Math.Sin(2 * Math.PI * (t.TimeOfDay.TotalHours - 9) / 24)
            Dim gt As Double = M.Readings("GT") + 2 * swing
            Dim uncorrected As Double = M.Flow * M.ProfileMinutes / 60
            body.Append(t.ToString(DATE_FORMAT, Inv) & "," & N(gt) & "," & N(M.Readings("CT") + 3 * swing) & "," & N(M.Readings("GP")) & "," &
                        N(M.Readings("AP")) & "," & N(uncorrected) & "," & N(uncorrected * Pcf(gt)) &
                        If(s6, "," & M.VoltsBat.ToString("0.00", Inv) & "," & M.VoltsExt.ToString("0.00", Inv), "") & vbCrLf)
            t += interval
            lines += 1
        Loop
        If lines = 0 Then Return "SUCCESS: no profiles available to read."
        Dim crc As Integer = Crc16(body.ToString())
        If M.ProfileCrcErrors > 0 Then M.ProfileCrcErrors -= 1 : crc = crc Xor 1
        Return body.ToString() & vbCrLf & "[CRC:" & crc & "]"
    End Function

    ''' <summary>"er dd/MM/yy": header, the events since that day, then the CRC of those lines.</summary>
    Private Function EventLog(arg As String) As String
        Dim since As Date
        If Not ParseDate(arg, False, since) Then Return "FAIL: invalid date."
        Dim text As String = "DATE/TIME         | SOURCE     | EVENT TYPE           | PARAMETER"
        For Each item In M.Events.Where(Function(e) e.Key >= since).OrderBy(Function(e) e.Key)
            text &= vbCrLf & item.Key.ToString(DATE_FORMAT, Inv) & " | " & item.Value
        Next
        Return text & vbCrLf & "[CRC:" & Crc16(text) & "]"
    End Function

    Private Sub AddEvent(source As String, kind As String, parameter As String)
        M.Events.Add(New KeyValuePair(Of Date, String)(DeviceNow(), EventText(source, kind, parameter)))
    End Sub

    Private Shared Function EventText(source As String, kind As String, parameter As String) As String
        Return source.Trim().PadRight(10) & " | " & kind.Trim().PadRight(20) & " | " & parameter.Trim()
    End Function

#Region "Readings worked out from the state"

    Private Function DeviceNow() As Date
        Return Date.Now + M.ClockOffset
    End Function

    Private Function UncorrectedNow() As Double
        Return M.Uncorrected + M.Flow * (Date.Now - M.UncorrectedSince).TotalHours
    End Function

    Private Function CorrectedNow() As Double
        Return M.Corrected + M.Flow * Pcf(M.Readings("GT")) * (Date.Now - M.CorrectedSince).TotalHours
    End Function

    Private Function IsAbsolute() As Boolean
        Return FileLine("#016", 0).Trim().ToLowerInvariant() = "a"
    End Function

    ' Pressure factor: absolute gas pressure (gauge reading plus the static offset #017 on a gauge
    ' transducer) over the base pressure #023.
    Private Function Fp() As Double
        Dim basePressure As Double = FileNumber("#023", 101.325)
        If basePressure = 0 Then basePressure = 101.325
        Return (M.Readings("GP") + If(IsAbsolute(), 0, FileNumber("#017", 0))) / basePressure
    End Function

    ' Temperature factor: base temperature #024 over the gas temperature, both in kelvin.
    Private Function Ft(gasTemperature As Double) As Double
        Return (FileNumber("#024", 15) + 273.15) / (gasTemperature + 273.15)
    End Function

    ' Correction factor: the fixed factor #240 when set, else FP x FT x FPV (#009).
    Private Function Pcf(gasTemperature As Double) As Double
        Dim fixedFactor As Double = FileNumber("#240", 0)
        If fixedFactor <> 0 Then Return fixedFactor
        Return Fp() * Ft(gasTemperature) * FileNumber("#009", 1)
    End Function

    Private Function FileLines(name As String) As String()
        Dim data As String = Nothing
        If Not M.Files.TryGetValue(name, data) Then Return New String() {}
        Return data.Split(ChrW(13))
    End Function

    Private Function FileLine(name As String, index As Integer) As String
        Dim lines() As String = FileLines(name)
        Return If(index >= 0 AndAlso index < lines.Length, lines(index), "")
    End Function

    Private Function FileNumber(name As String, fallback As Double) As Double
        Dim value As Double
        Return If(IsNumber(FileLine(name, 0).Trim(), value), value, fallback)
    End Function

    Private Shared Function N(value As Double) As String
        Return value.ToString("0.0000", Inv)
    End Function

#End Region

#Region "XModem receiver (checksum, block size and ACK as CVDS3000.XModem.vb XModemTransfer sends them)"

    Private Function NumberedAck() As Boolean
        Dim revision As Integer
        Integer.TryParse(M.Version.Substring(M.Version.IndexOf(".") + 1), revision)
        Return revision >= 245
    End Function

    Private Sub StartXModem()
        Packet.Clear()
        XData.Clear()
        XBlock = 1
        XStarted = False
        XNextNak = Date.Now.AddSeconds(1)
        XLastData = Date.Now
    End Sub

    Private Sub XFeed(b As Byte)
        ' Plain XModem blocks carry 128 data bytes. Here a block holds 76 when the revision in
        ' Version (the digits after the point) is 245 or more. A frame is then SOH, block number,
        ' its complement, the data and one checksum byte, which makes size + 4 bytes.
        Dim size As Integer = If(NumberedAck(), 76, 128)
        XLastData = Date.Now
        If Packet.Count = 0 Then
            Select Case b
                Case 1 : Packet.Add(b)
                Case 4
                    Mode = ""
                    M.Files(Target) = Wire.GetString(XData.ToArray())
                    M.Uncommitted += 1
                    Output.Append(ChrW(6) & vbCrLf & "xmodem transmission ended." & vbCrLf & "[CRC:" & Crc16(M.Files(Target)) & "]" & vbCrLf & ">")
                ' ESC ends the transfer here as well as CAN, while plain XModem cancels only on
                ' CAN.
                Case &H18, 27
                    Mode = ""
                    Output.Append(vbCrLf & "xmodem transmission cancelled." & vbCrLf & ">")
            End Select
            Return
        End If
        Packet.Add(b)
        If Packet.Count < size + 4 Then Return
        Dim block As Integer = Packet(1)
        Dim sum As Integer = 0
        For i As Integer = 3 To size + 2
            sum += Packet(i)
        Next
        If block + Packet(2) <> 255 OrElse (sum And &HFF) <> Packet(size + 3) OrElse (block <> XBlock AndAlso block <> (XBlock + 255) Mod 256) Then
            Output.Append(ChrW(&H15))
        Else
            XStarted = True
            If block = XBlock Then
                XData.AddRange(Packet.GetRange(3, size))
                XBlock = (XBlock + 1) Mod 256
            End If
            ' A plain XModem receiver answers a good block with ACK alone. For revision 245 and
            ' up, this one also sends the block number after the ACK, so the answer is two bytes.
            Output.Append(ChrW(6) & If(NumberedAck(), ChrW(block), ""))
        End If
        Packet.Clear()
    End Sub

    ' Asks for the first block with NAK every 3 s, drops a packet that stops half way, and gives
    ' up after a minute without data.
    Private Sub XTick()
        If Packet.Count > 0 AndAlso (Date.Now - XLastData).TotalSeconds > 3 Then
            Packet.Clear()
            Output.Append(ChrW(&H15))
        ElseIf Not XStarted AndAlso Packet.Count = 0 AndAlso Date.Now >= XNextNak Then
            Output.Append(ChrW(&H15))
            XNextNak = Date.Now.AddSeconds(3)
        End If
        If (Date.Now - XLastData).TotalSeconds > 60 Then
            Mode = ""
            Output.Append(vbCrLf & "xmodem transmission cancelled." & vbCrLf & ">")
        End If
    End Sub

#End Region

#Region "Data file and helpers"

    ''' <summary>
    ''' Reads the data file: one "key value" per line, ";" starts a comment line. Dates are
    ''' "yyyy-MM-dd HH:mm:ss" or "-N [HH:mm:ss]" (N days before today). In file contents "\n" is a
    ''' line break. See vds3000.txt.
    ''' </summary>
    Private Shared Function Load(dataFile As String) As State
        Dim s As New State
        Dim ansi As Encoding = Encoding.GetEncoding(1252)
        For Each raw As String In File.ReadAllLines(dataFile, Encoding.UTF8)
            Dim text As String = Wire.GetString(ansi.GetBytes(raw.Trim()))
            If text = "" OrElse text.StartsWith(";") Then Continue For
            Dim cut As Integer = text.IndexOf(" "c)
            Dim key As String = If(cut < 0, text, text.Substring(0, cut)).ToLowerInvariant()
            Dim value As String = If(cut < 0, "", text.Substring(cut + 1).Trim())
            Dim words() As String = value.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Select Case key
                Case "title" : s.Title = value
                Case "version" : s.Version = value
                Case "clock-offset" : s.ClockOffset = TimeSpan.FromSeconds(Number(value))
                Case "battery-date" : s.BatteryDate = DataDate(value)
                Case "runtime" : s.RuntimeSeconds = CLng(Number(value))
                Case "flash-kb" : s.FlashKb = CInt(Number(value))
                Case "power-mode" : s.PowerMode = CInt(Number(value))
                Case "volts"
                    s.VoltsExt = Number(words(0))
                    s.VoltsBat = Number(words(1))
                Case "modem" : s.ModemOn = (value.ToLowerInvariant() = "on")
                Case "signal" : s.Signal = CInt(Number(value))
                Case "readings", "volumes"
                    For Each pair As String In words
                        Dim parts() As String = pair.Split("="c)
                        If parts(0).ToUpperInvariant() = "UV" Then
                            s.Uncorrected = Number(parts(1))
                        ElseIf parts(0).ToUpperInvariant() = "CV" Then
                            s.Corrected = Number(parts(1))
                        Else
                            s.Readings(parts(0).ToUpperInvariant()) = Number(parts(1))
                        End If
                    Next
                Case "flow" : s.Flow = Number(value)
                Case "profile-crc-errors" : s.ProfileCrcErrors = CInt(Number(value))
                Case "profile"
                    s.ProfileStart = DataDate(String.Join(" ", words, 0, words.Length - 1))
                    s.ProfileMinutes = CInt(Number(words(words.Length - 1)))
                Case "alarm" : s.Alarms.Add({words(0), value.Substring(words(0).Length).Trim()})
                Case "event"
                    Dim fields() As String = (value & "|||").Split("|"c)
                    s.Events.Add(New KeyValuePair(Of Date, String)(DataDate(fields(0)), EventText(fields(1), fields(2), fields(3))))
                Case "file" : s.Files(words(0)) = value.Substring(words(0).Length).Trim().Replace("\n", vbCr)
                Case Else : Throw New InvalidDataException(dataFile & ": unknown key '" & key & "'")
            End Select
        Next
        Return s
    End Function

    Private Shared Function Number(text As String) As Double
        Return Double.Parse(text, NumberStyles.Float, Inv)
    End Function

    Private Shared Function DataDate(text As String) As Date
        Dim value As Date
        Dim parts() As String = text.Trim().Split({" "c}, 2, StringSplitOptions.RemoveEmptyEntries)
        If parts(0).StartsWith("-") Then Return Date.Today.AddDays(Number(parts(0))) + If(parts.Length > 1, TimeSpan.Parse(parts(1), Inv), TimeSpan.Zero)
        If ParseDate(text, True, value) Then Return value
        Throw New InvalidDataException("bad date '" & text & "'")
    End Function

    ''' <summary>
    ''' Reads "dd/MM/yy[ HH:mm:ss]" or, year first, "yy-MM-dd HH:mm:ss"; any of / - space : split
    ''' the fields and a two-digit year is after 2000 (as CVDS3000.GetDateFromString).
    ''' </summary>
    Private Shared Function ParseDate(text As String, yearFirst As Boolean, ByRef value As Date) As Boolean
        Dim parts() As String = text.Trim().Split({"/"c, "-"c, " "c, ":"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim n(5) As Integer
        If parts.Length <> 3 AndAlso parts.Length <> 6 Then Return False
        For i As Integer = 0 To parts.Length - 1
            If Not Integer.TryParse(parts(i), NumberStyles.None, Inv, n(i)) Then Return False
        Next
        Dim year As Integer = If(yearFirst, n(0), n(2))
        If year < 100 Then year += 2000
        Try
            value = New Date(year, n(1), If(yearFirst, n(2), n(0)), n(3), n(4), n(5))
            Return True
        Catch ex As ArgumentOutOfRangeException
            Return False
        End Try
    End Function

    ''' <summary>CRC16 as CVDS3000.GetCRC16: register 0, bits 7 to 0 shifted in, polynomial 8005.</summary>
    Public Shared Function Crc16(data As String) As Integer
        Dim crc As Integer = 0
        For Each c As Char In data
            For j As Integer = 7 To 0 Step -1
                Dim top As Integer = crc And &H8000
                crc = ((crc << 1) And &HFFFF) Or ((AscW(c) >> j) And 1)
                If top <> 0 Then crc = crc Xor &H8005
            Next
        Next
        Return crc
    End Function

#End Region

End Class
