''' <summary>
''' Turns irregularly timed samples of several channels into values over fixed, clock-aligned
''' intervals. Callers register channels, append strictly increasing time instances and set each
''' channel's sample for each instance. InitialiseConformedIntervals then turns the times into
''' sample spans and cuts those spans at every IntervalSize grid point, sharing incremental values
''' by time and re-estimating readings at each cut. It groups the pieces into intervals that pass
''' the IntervalCutoff coverage test. ReturnNextConformedInterval moves a shared cursor through
''' those intervals, and GetIntervalSampleValue aggregates one channel over the current interval
''' according to its data type. A separate counter tallies observed interval lengths to suggest a
''' common length.
''' </summary>
Public Class CSampleInterpolatorX
    ''' <summary>
    ''' Holds one channel's value at one time instance: a number for numeric channels, text for
    ''' last-state channels, or error text with HasError set.
    ''' </summary>
    Private Structure StructSampleData
        Dim ValueDouble As Double
        Dim ValueText As String
        Dim HasError As Boolean
        Sub New(ValueDouble As Double, ValueText As String, Optional HasError As Boolean = False)
            Me.ValueDouble = ValueDouble
            Me.ValueText = ValueText
            Me.HasError = HasError
        End Sub
        ''' <summary>
        ''' Copy constructor that SplitSpan uses to start both halves of a cut from the original
        ''' sample before adjusting them.
        ''' </summary>
        Sub New(Source As StructSampleData)
            With Source
                Me.ValueDouble = .ValueDouble
                Me.ValueText = .ValueText
                Me.HasError = .HasError
            End With
        End Sub
    End Structure
    ''' <summary>
    ''' A stretch of time, measured in minutes from SpanStart, that one set of channel samples
    ''' covers; IndexTimeInstance is the originating time instance, or -1 for pieces made by
    ''' SplitSpan.
    ''' </summary>
    Private Structure StructSampleSpanData
        Dim SpanStart As Date
        ReadOnly Property SpanEnd As Date
            Get
                Return SpanStart.AddMinutes(SpanLength)
            End Get
        End Property
        Dim SpanLength As Double
        Dim IndexTimeInstance As Integer
        Dim Remainder As Double
        Dim RemainderInitialised As Boolean
        ''' <summary>
        ''' Holds one sample per registered channel in the same order as Channels, so SplitSpan and
        ''' GetIntervalSampleValue can address a channel by its list index.
        ''' </summary>
        Dim SampleChannels As List(Of StructSampleData)
        Sub New(IndexTimeInstance As Integer, SpanStart As Date, SpanLength As Double)
            Me.IndexTimeInstance = IndexTimeInstance
            Me.SpanStart = SpanStart
            Me.SpanLength = SpanLength
            Me.RemainderInitialised = False
            Me.Remainder = 0
            Me.SampleChannels = New List(Of StructSampleData)
        End Sub
    End Structure
    ''' <summary>
    ''' A channel's registration together with its samples, one sample per appended time instance.
    ''' </summary>
    Private Structure StructChannelData
        Dim ID As Integer
        Dim DataType As EnumChannelDataTypes
        ''' <summary>
        ''' Count of digits after the last '.' in the format text, used to round split values; -1
        ''' when no format was given, which turns rounding off.
        ''' </summary>
        Dim FractionalDigits As Integer
        Dim Samples As List(Of StructSampleData)
        Dim IndexDecimalPoint As Integer
        ''' <summary>
        ''' ID of an incremental channel whose split shares are used to back-calculate this
        ''' interpolation channel's reading at a cut; -1 means no link.
        ''' </summary>
        Dim LinkedChannelID As Integer
        Sub New(ID As Integer, DataType As EnumChannelDataTypes, Optional FormatText As String = "")
            Me.ID = ID
            Me.DataType = DataType
            Me.LinkedChannelID = -1
            ' Example: format "0.00" puts the last '.' at index 1, giving 4 - 1 - 1 = 2 fractional
            ' digits, while "0" gives 0.
            If FormatText.Length > 0 Then
                Me.IndexDecimalPoint = FormatText.LastIndexOf(".")
                Me.FractionalDigits = IIf(Me.IndexDecimalPoint > -1, FormatText.Length - Me.IndexDecimalPoint - 1, 0)
            Else
                Me.FractionalDigits = -1
            End If
            Me.Samples = New List(Of StructSampleData)
        End Sub
    End Structure
    ''' <summary>
    ''' One conformed interval: its start on the IntervalSize grid and the inclusive range of
    ''' SplitSpans indices that lie inside it.
    ''' </summary>
    Public Structure StructIntervalData
        Dim SnapStart As Date
        Dim IndexSplitSpanFirst As Integer
        Dim IndexSplitSpanLast As Integer
        Sub New(SnapStart As Date, IndexSplitSpanFirst As Integer, Optional IndexSplitSpanLast As Integer = -1)
            Me.SnapStart = SnapStart
            Me.IndexSplitSpanFirst = IndexSplitSpanFirst
            ' A negative or omitted last index makes a single-span interval.
            If IndexSplitSpanLast < 0 Then
                Me.IndexSplitSpanLast = Me.IndexSplitSpanFirst
            Else
                Me.IndexSplitSpanLast = IndexSplitSpanLast
            End If
        End Sub
    End Structure
    ''' <summary>
    ''' One distinct interval length and the number of times CountIntervalLength has seen it.
    ''' </summary>
    Public Structure StructIntervalLengthData
        Dim IntervalLength As Double
        Dim Count As Integer
        Sub New(IntervalLength As Double, Count As Integer)
            Me.IntervalLength = IntervalLength
            Me.Count = Count
        End Sub
    End Structure
    Private Structure StructCSampleInterpolatorXGlobalData
        Dim TimeInstances As List(Of Date)
        Dim Channels As List(Of StructChannelData)
        ''' <summary>
        ''' SampleSpans holds one span per time instance, or one fewer in start-time mode;
        ''' SplitSpans holds those spans cut at IntervalSize grid points, in time order.
        ''' </summary>
        Dim SampleSpans As List(Of StructSampleSpanData)
        Dim SplitSpans As List(Of StructSampleSpanData)
        Dim Intervals As List(Of StructIntervalData)
        ''' <summary>
        ''' Cursor into Intervals; it is -1 before the first call to ReturnNextConformedInterval.
        ''' </summary>
        Dim IndexInterval As Integer
        ''' <summary>
        ''' True when each time instance marks the start of its sample period, False when it marks
        ''' the end.
        ''' </summary>
        Dim TimesMarkStartOfInterval As Boolean
        ''' <summary>
        ''' Both lengths are in minutes: IntervalSize is the output interval, and IntervalCutoff is
        ''' the window used when building spans and checking interval coverage.
        ''' </summary>
        Dim IntervalSize As Double
        Dim IntervalCutoff As Double
        Dim SnapIntervalStart As Date
        Dim SnapIntervalEnd As Date
        Dim IndexSpanIntervalFirst As Integer
        Dim IndexSpanIntervalLast As Integer
        Dim IntervalValid As Boolean
        ''' <summary>
        ''' Kept sorted by ascending length by CountIntervalLength.
        ''' </summary>
        Dim CountIntervalLengths As List(Of StructIntervalLengthData)
    End Structure
    Private GlobalData As StructCSampleInterpolatorXGlobalData
    ''' <summary>
    ''' Defaults both lengths to 60 minutes; Intervals and SplitSpans stay unset until
    ''' SplitSpansAndPrepareIntervals runs.
    ''' </summary>
    Sub New()
        With Me.GlobalData
            .TimeInstances = New List(Of Date)
            .Channels = New List(Of StructChannelData)
            .SampleSpans = New List(Of StructSampleSpanData)
            .CountIntervalLengths = New List(Of StructIntervalLengthData)
            .IntervalSize = 60
            .IntervalCutoff = 60
        End With
    End Sub
    ''' <summary>
    ''' Drops all time instances, spans and channel samples but keeps channel registrations, links
    ''' and interval settings, so a new batch can be loaded into the same channels.
    ''' </summary>
    Public Sub ClearSamples()
        Dim Index As Integer
        With Me.GlobalData
            .TimeInstances.Clear()
            .SampleSpans.Clear()
            For Index = 0 To .Channels.Count - 1 Step 1
                .Channels(Index).Samples.Clear()
            Next Index
        End With
    End Sub
    ''' <summary>
    ''' Accepts only a time later than the last one, returning the new index, or -1 for an earlier
    ''' or duplicate time. Each accepted time gives every registered channel a placeholder sample
    ''' (0, "") so the sample lists stay aligned with TimeInstances.
    ''' </summary>
    Public Function AppendTimeInstance(TimeInstance As Date) As Integer
        With Me.GlobalData
            If .TimeInstances.Count = 0 OrElse TimeInstance > .TimeInstances(.TimeInstances.Count - 1) Then
                .TimeInstances.Add(TimeInstance)
                ' Channel is a copy of the structure, but Samples is a list reference, so the Add
                ' reaches the stored channel.
                For Each Channel As StructChannelData In .Channels
                    Channel.Samples.Add(New StructSampleData(0, ""))
                Next Channel
            Else
                Return -1
            End If
            Return .TimeInstances.Count - 1
        End With
    End Function
    ''' <summary>
    ''' Adds one channel per ID, pairing it with the format at the same position; IDs past the end
    ''' of Formats get no format and so no rounding.
    ''' </summary>
    Friend Sub RegisterChannels(IDs() As Integer, DataType As EnumChannelDataTypes, Optional Formats() As String = Nothing)
        Dim Index As Integer
        Dim FormatText As String
        ' An empty array makes UBound return -1, so every ID takes the empty-format branch.
        If Formats Is Nothing Then Formats = New String(-1) {}
        For Index = 0 To UBound(IDs) Step 1
            If Index <= UBound(Formats) Then
                FormatText = Formats(Index)
            Else
                FormatText = ""
            End If
            Me.GlobalData.Channels.Add(New StructChannelData(IDs(Index), DataType, FormatText))
        Next
    End Sub
    ''' <summary>
    ''' Finds a channel's list position and data type by ID, leaving the ByRef outputs unchanged
    ''' when it returns False. Negative IDs, including the -1 of an unlinked channel, always fail,
    ''' and with duplicate IDs the first registered wins.
    ''' </summary>
    Friend Function GetIndexChannel(ChannelID As Integer, Optional ByRef IndexChannel As Integer = -1, Optional ByRef DataType As EnumChannelDataTypes = EnumChannelDataTypes.Interpolation) As Boolean
        ' Static locals remember the last successful lookup, so repeated calls for the same
        ' channel skip the linear search.
        Static StoredID As Integer = -1
        Static StoredIndexChannel As Integer = -1
        Dim Index As Integer

        With Me.GlobalData
            If ChannelID > -1 Then
                If StoredID = ChannelID Then
                    IndexChannel = StoredIndexChannel
                    DataType = .Channels(IndexChannel).DataType
                    Return True
                Else
                    For Index = 0 To .Channels.Count - 1 Step 1
                        If .Channels(Index).ID = ChannelID Then
                            IndexChannel = Index
                            DataType = .Channels(Index).DataType
                            StoredID = ChannelID
                            StoredIndexChannel = IndexChannel
                            Return True
                        End If
                    Next Index
                End If
            End If
            Return False
        End With
    End Function
    ''' <summary>
    ''' Parses text into a sample: text whose first character IsAlpha accepts is stored as error
    ''' text, last-state channels keep the text as is, and other channels take Val of it, so
    ''' "12.5kg" stores 12.5 and an empty string stores 0.
    ''' </summary>
    Public Function SetSampleValue(ChannelID As Integer, IndexTimeInstance As Integer, ValueText As String) As Boolean
        Dim ValueDouble As Double = 0
        Dim ValueText1 As String = ""
        Dim SampleHasError As Boolean = False
        Dim x As String = ValueText
        Dim IndexChannel As Integer = -1
        Dim DataType As EnumChannelDataTypes
        If GetIndexChannel(ChannelID, IndexChannel, DataType) Then
            SampleHasError = (ValueText.Length > 0 AndAlso IsAlpha(ValueText(0)))
            ' Error text is kept even on numeric channels, and then no number is parsed.
            If DataType = EnumChannelDataTypes.LastState Or SampleHasError Then
                ValueText1 = ValueText
            Else
                ValueDouble = Val(ValueText)
            End If
            Return Me.SetSampleValue(ChannelID, IndexTimeInstance, ValueDouble, ValueText1, SampleHasError)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Replaces one channel's sample at a time-instance index; returns False for an unknown channel
    ''' or for an index outside the samples appended so far.
    ''' </summary>
    Public Function SetSampleValue(ChannelID As Integer, IndexTimeInstance As Integer, Optional ByVal SampleValueDouble As Double = 0, Optional ByVal SampleValueText As String = "", Optional ByVal SampleHasError As Boolean = False) As Boolean
        Dim IndexChannel As Integer
        Dim DataType As EnumChannelDataTypes = EnumChannelDataTypes.Interpolation
        Dim Result As Boolean = False
        Dim Channel As StructChannelData
        With Me.GlobalData
            If Me.GetIndexChannel(ChannelID, IndexChannel, DataType) Then
                Channel = .Channels(IndexChannel)
                If IndexTimeInstance >= 0 And IndexTimeInstance < Channel.Samples.Count Then
                    ' Assigns a whole new StructSampleData because elements of a list of
                    ' structures are returned as copies.
                    Me.GlobalData.Channels(IndexChannel).Samples(IndexTimeInstance) = New StructSampleData(SampleValueDouble, SampleValueText, SampleHasError)
                    Result = True
                End If
                Channel = Nothing
            End If
            Return Result
        End With
    End Function
    ''' <summary>
    ''' Returns the first point at or after ReferenceTime on a grid that starts at the top of
    ''' ReferenceTime's hour and steps by IntervalSize minutes; with EnsureAfterReferenceTime, a
    ''' time already on the grid moves to the next point. Example with 15: 10:37 gives 10:45, and
    ''' 10:30 gives 10:30, or 10:45 when forced after.
    ''' </summary>
    Public Function ReturnSnapTime(ReferenceTime As Date, IntervalSize As Double, Optional EnsureAfterReferenceTime As Boolean = False) As Date
        Dim Result As Date
        Dim IntervalStart As Date
        IntervalStart = New Date(ReferenceTime.Year, ReferenceTime.Month, ReferenceTime.Day, ReferenceTime.Hour, 0, 0)
        Result = IntervalStart
        ' The loop ends only for a positive IntervalSize, and the property setters accept only
        ' positive lengths. The grid restarts each hour, so with 90 minutes 10:20 gives 11:30.
        Do While Result < ReferenceTime
            Result = Result.AddMinutes(IntervalSize)
        Loop
        If EnsureAfterReferenceTime Then
            If Result = ReferenceTime Then
                Result = Result.AddMinutes(IntervalSize)
            End If
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Builds one SampleSpans entry per time instance, each starting or ending at that time and
    ''' never reaching across an IntervalCutoff grid boundary.
    ''' </summary>
    Private Sub CalculateSampleSpanLengths()
        Dim Index As Integer
        Dim SampleTimeStart As Date
        Dim IntervalSize As Double
        Dim NextTimeEnd As Date
        Dim SnapTimeStart As Date
        Dim SnapTimeEnd As Date
        Dim SpanLength As Double
        With Me.GlobalData
            .SampleSpans.Clear()
            If .TimeInstances.Count > 0 Then
                ' Start-time mode: a span runs from its time to the next time instance, clipped at
                ' the end of the cutoff window that holds its start, and the last time gets no
                ' span. Example with 60: times 10:15, 10:30 and 11:40 give spans 10:15-10:30 and
                ' 10:30-11:00.
                If .TimesMarkStartOfInterval Then
                    SnapTimeEnd = Me.ReturnSnapTime(.TimeInstances(0), .IntervalCutoff, False)
                    For Index = 0 To .TimeInstances.Count - 1 Step 1
                        SnapTimeStart = SnapTimeEnd
                        SnapTimeEnd = SnapTimeStart.AddMinutes(.IntervalCutoff)
                        If Index = 0 Then
                            SampleTimeStart = .TimeInstances(Index)
                        Else
                            SampleTimeStart = NextTimeEnd
                        End If
                        If Index < .TimeInstances.Count - 1 Then
                            NextTimeEnd = .TimeInstances(Index + 1)
                        Else
                            ' The default Date value stands for no following time and is tested
                            ' below.
                            NextTimeEnd = Nothing
                        End If
                        ' Re-aligns the window when the start lies outside the carried-forward
                        ' one; a start exactly on a grid point belongs to the window that begins
                        ' there, hence the extra step.
                        If (SampleTimeStart >= SnapTimeStart And SampleTimeStart < SnapTimeEnd) = False Then
                            SnapTimeEnd = Me.ReturnSnapTime(SampleTimeStart, .IntervalCutoff, False)
                            If SnapTimeEnd = SampleTimeStart Then SnapTimeEnd = SnapTimeEnd.AddMinutes(.IntervalCutoff)
                            SnapTimeStart = SnapTimeEnd.AddMinutes(-.IntervalCutoff)
                        End If
                        If NextTimeEnd <> Nothing Then
                            SpanLength = SnapTimeEnd.Subtract(SampleTimeStart).TotalMinutes
                            IntervalSize = NextTimeEnd.Subtract(SampleTimeStart).TotalMinutes
                            If IntervalSize > SpanLength Then IntervalSize = SpanLength
                            .SampleSpans.Add(New StructSampleSpanData(Index, SampleTimeStart, IntervalSize))
                        End If
                    Next Index
                Else
                    ' End-time mode: each time closes a span that begins at the previous time when
                    ' that time lies in the same cutoff window, and otherwise at the window start.
                    ' Example with 60: 10:15, 10:30 and 11:10 give 10:00-10:15, 10:15-10:30 and
                    ' 11:00-11:10.
                    For Index = 0 To .TimeInstances.Count - 1 Step 1
                        ' A time exactly on the window end stays in the current window, so 11:00
                        ' after 10:15 yields the span 10:15-11:00.
                        If Index = 0 OrElse .TimeInstances(Index) > SnapTimeEnd Then
                            SnapTimeEnd = Me.ReturnSnapTime(.TimeInstances(Index), .IntervalCutoff, False)
                            SnapTimeStart = SnapTimeEnd.AddMinutes(-.IntervalCutoff)
                        End If
                        SpanLength = .TimeInstances(Index).Subtract(SnapTimeStart).TotalMinutes
                        If Index > 0 AndAlso .TimeInstances(Index - 1) >= SnapTimeStart Then
                            IntervalSize = .TimeInstances(Index).Subtract(.TimeInstances(Index - 1)).TotalMinutes
                        Else
                            IntervalSize = SpanLength
                        End If
                        .SampleSpans.Add(New StructSampleSpanData(Index, .TimeInstances(Index).AddMinutes(-IntervalSize), IntervalSize))
                    Next Index
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Sets the lengths when they are non-zero, then rebuilds spans, split spans and intervals from
    ''' the current samples; with no time instances nothing is rebuilt. Spans must be rebuilt first
    ''' because SplitSpansAndPrepareIntervals appends channel samples into each span.
    ''' </summary>
    Public Sub InitialiseConformedIntervals(Optional ByVal IntervalSize As Double = 0, Optional ByVal IntervalCutoff As Double = 0)
        With Me.GlobalData
            ' Comparing a Double with Nothing tests for zero, and the property setters also ignore
            ' negative values.
            If IntervalSize <> Nothing Then Me.IntervalSize = IntervalSize
            If IntervalCutoff <> Nothing Then Me.IntervalCutoff = IntervalCutoff
            If .TimeInstances.Count > 0 Then
                Me.CalculateSampleSpanLengths()
                Me.SplitSpansAndPrepareIntervals()
                .IntervalValid = False
            End If
        End With
    End Sub
    ''' <summary>
    ''' Advances the shared interval cursor and returns that interval's start and end. Once the
    ''' cursor is past the last interval it returns False, and it keeps moving, so further calls
    ''' keep failing until the intervals are rebuilt.
    ''' </summary>
    Public Function ReturnNextConformedInterval(ByRef SnapTimeStart As Date, ByRef SnapTimeEnd As Date) As Boolean
        Dim Interval As StructIntervalData
        With Me.GlobalData
            .IndexInterval += 1
            If .IndexInterval >= 0 And .IndexInterval < .Intervals.Count Then
                Interval = .Intervals(.IndexInterval)
                SnapTimeStart = Interval.SnapStart
                SnapTimeEnd = SnapTimeStart.AddMinutes(Me.GlobalData.IntervalSize)
                Return True
            End If
        End With
        Return False
    End Function
    ''' <summary>
    ''' Copies each channel's sample into its span, cuts the spans at IntervalSize grid points,
    ''' groups the pieces into conformed intervals and resets the cursor; it returns True on every
    ''' path.
    ''' </summary>
    Public Function SplitSpansAndPrepareIntervals() As Boolean
        Dim IndexSpan As Integer
        Dim IndexChannel As Integer
        Dim IntervalStart As Date
        Dim SpanStart As Date
        Dim SpanEnd As Date
        Dim SpanSplit As New StructSampleSpanData
        Dim SplitRemainder As StructSampleSpanData
        Dim SnapIntervalStart As Date
        Dim SnapIntervalEnd As Date
        Dim IndexSpanStart As Integer
        Dim IndexSpanEnd As Integer
        Dim IntervalHasData As Boolean
        Dim IntCounter As Integer
        Dim IntervalLogStart As Date
        Dim IntervalLogEnd As Date
        Dim ConformedIntervalEnd As Date
        With Me.GlobalData
            .Intervals = New List(Of StructIntervalData)
            If .SampleSpans.Count > 0 Then
                ' Span index equals time-instance index in both span modes, so sample IndexSpan of
                ' each channel belongs to span IndexSpan, and SampleChannels ends up in Channels
                ' order.
                For IndexSpan = 0 To .SampleSpans.Count - 1 Step 1
                    For IndexChannel = 0 To .Channels.Count - 1 Step 1
                        .SampleSpans(IndexSpan).SampleChannels.Add(.Channels(IndexChannel).Samples(IndexSpan))
                    Next IndexChannel
                Next IndexSpan
                .SplitSpans = New List(Of StructSampleSpanData)
                For IndexSpan = 0 To .SampleSpans.Count - 1 Step 1
                    ' Grid points strictly inside the span cut it; the piece before each cut is
                    ' stored, cutting continues on the remainder, and the remainder is stored
                    ' last.
                    IntervalStart = Me.ReturnSnapTime(.SampleSpans(IndexSpan).SpanStart, .IntervalSize, False)
                    SplitRemainder = .SampleSpans(IndexSpan)
                    SpanStart = SplitRemainder.SpanStart
                    SpanEnd = SplitRemainder.SpanEnd
                    Do While IntervalStart < SpanEnd
                        If IntervalStart > SpanStart Then
                            ' Each piece is stored before the next cut, so SplitSpan can
                            ' interpolate from the piece that ends where the new one starts.
                            If Me.SplitSpan(SplitRemainder, IntervalStart, SpanSplit, SplitRemainder) Then
                                .SplitSpans.Add(SpanSplit)
                            End If
                        End If
                        IntervalStart = IntervalStart.AddMinutes(Me.GlobalData.IntervalSize)
                    Loop
                    .SplitSpans.Add(SplitRemainder)
                Next IndexSpan
                ' The first candidate interval begins at a cutoff-grid point at or after the first
                ' piece, moved one cutoff later in end-time mode, then aligned up to the
                ' IntervalSize grid.
                SnapIntervalStart = Me.ReturnSnapTime(.SplitSpans(0).SpanStart, .IntervalCutoff, False)
                SnapIntervalEnd = SnapIntervalStart.AddMinutes(.IntervalCutoff)
                If .TimesMarkStartOfInterval Then
                    If .SplitSpans(0).SpanStart > SnapIntervalStart Then
                        SnapIntervalStart = SnapIntervalEnd
                    End If
                Else
                    SnapIntervalStart = SnapIntervalEnd
                End If
                SnapIntervalStart = Me.ReturnSnapTime(SnapIntervalStart, .IntervalSize, False)
                SnapIntervalEnd = SnapIntervalStart.AddMinutes(.IntervalSize)
                ' Latest allowed interval end: the grid point strictly after the last piece's
                ' start, stepped back one interval when the last piece stops short of it, so no
                ' interval extends past the data.
                ConformedIntervalEnd = Me.ReturnSnapTime(.SplitSpans(.SplitSpans.Count - 1).SpanStart, .IntervalSize, True)
                If .SplitSpans(.SplitSpans.Count - 1).SpanEnd < ConformedIntervalEnd Then ConformedIntervalEnd = ConformedIntervalEnd.AddMinutes(-.IntervalSize)
                IndexSpan = 0
                Do While IndexSpan < .SplitSpans.Count And SnapIntervalEnd <= ConformedIntervalEnd
                    SpanStart = .SplitSpans(IndexSpan).SpanStart
                    ' After a gap in the data, jumps to the interval that contains this piece's
                    ' start.
                    If SpanStart >= SnapIntervalEnd Then
                        SnapIntervalEnd = Me.ReturnSnapTime(.SplitSpans(IndexSpan).SpanStart, .IntervalSize, True)
                        SnapIntervalStart = SnapIntervalEnd.AddMinutes(-.IntervalSize)
                    End If
                    If SnapIntervalEnd <= ConformedIntervalEnd Then
                        ' Pieces that begin before the current interval start are skipped by the
                        ' Else branch.
                        If SpanStart >= SnapIntervalStart Then
                            IndexSpanStart = IndexSpan
                            IndexSpanEnd = IndexSpan
                            ' Collects the consecutive pieces that end within the interval as its
                            ' inclusive index range.
                            Do While IndexSpan < .SplitSpans.Count AndAlso .SplitSpans(IndexSpan).SpanEnd <= SnapIntervalEnd
                                IndexSpanEnd = IndexSpan
                                IndexSpan += 1
                            Loop
                            ' With a cutoff shorter than the interval, each cutoff-long sub-window
                            ' must contain a piece start, or the interval is dropped. Example with
                            ' 60 and 15: 10:00-11:00 needs pieces starting in each of 10:00-10:15,
                            ' 10:15-10:30, 10:30-10:45 and 10:45-11:00.
                            If .IntervalCutoff < .IntervalSize Then
                                IntervalHasData = False
                                IntervalLogStart = SnapIntervalStart
                                IntervalLogEnd = IntervalLogStart.AddMinutes(.IntervalCutoff)
                                IntCounter = IndexSpanStart
                                Do While IntervalLogEnd <= SnapIntervalEnd
                                    IntervalHasData = False
                                    Do While IntCounter <= IndexSpanEnd
                                        If .SplitSpans(IntCounter).SpanStart >= IntervalLogStart AndAlso .SplitSpans(IntCounter).SpanStart < IntervalLogEnd Then
                                            IntervalHasData = True
                                            Exit Do
                                        End If
                                        IntCounter += 1
                                    Loop
                                    If IntervalHasData = False Then Exit Do
                                    IntervalLogStart = IntervalLogEnd
                                    IntervalLogEnd = IntervalLogStart.AddMinutes(.IntervalCutoff)
                                Loop
                            Else
                                IntervalHasData = True
                            End If
                            If IntervalHasData Then .Intervals.Add(New StructIntervalData(SnapIntervalStart, IndexSpanStart, IndexSpanEnd))
                            SnapIntervalStart = SnapIntervalEnd
                            SnapIntervalEnd = SnapIntervalStart.AddMinutes(.IntervalSize)
                        Else
                            IndexSpan += 1
                        End If
                    End If
                Loop
            End If
            ' Puts the cursor before the first interval, so the first ReturnNextConformedInterval
            ' call yields index 0.
            .IndexInterval = -1
            Return True
        End With
    End Function
    ''' <summary>
    ''' Formats each split span as a "start - end" line, passes it to AppendText and joins the items
    ''' with CRLF.
    ''' </summary>
    Public Function ReturnSplitSpansText() As String
        Dim IndexSplitSpan As Integer
        Dim Text As String
        Dim TextItems(-1) As String
        With Me.GlobalData
            For IndexSplitSpan = 0 To .SplitSpans.Count - 1 Step 1
                Dim Span As StructSampleSpanData = .SplitSpans(IndexSplitSpan)
                Text = Format(Span.SpanStart, "dd/MM/yyyy HH:mm") & " - " & Format(Span.SpanEnd, "dd/MM/yyyy HH:mm")
                AppendText(TextItems, Text, True)
                Span = Nothing
            Next IndexSplitSpan
            Return Join(TextItems, vbCrLf)
        End With
    End Function
    ''' <summary>
    ''' Uses the same layout for the conformed intervals, ending each at its start plus
    ''' IntervalSize.
    ''' </summary>
    Public Function ReturnIntervalsText() As String
        Dim IndexInterval As Integer
        Dim Text As String
        Dim TextItems(-1) As String
        With Me.GlobalData
            For IndexInterval = 0 To .Intervals.Count - 1 Step 1
                Dim Interval As StructIntervalData = .Intervals(IndexInterval)
                Text = Format(Interval.SnapStart, "dd/MM/yyyy HH:mm") & " - " & Format(Interval.SnapStart.AddMinutes(Me.GlobalData.IntervalSize), "dd/MM/yyyy HH:mm")
                AppendText(TextItems, Text, True)
            Next IndexInterval
            Return Join(TextItems, vbCrLf)
        End With
    End Function
    ''' <summary>
    ''' Records on an interpolation channel which incremental channel's split shares back-calculate
    ''' its readings. It warns and returns False when either channel has the wrong type, and returns
    ''' False silently when either ID is unknown.
    ''' </summary>
    Public Function LinkIncrementalChannelToInterpolated(ChannelIDIncremental As Integer, ChannelIDInterpolated As Integer) As Boolean
        Dim IndexChannelInterpolated As Integer = -1
        Dim IndexChannelIncremental As Integer = -1
        Dim Channel As StructChannelData
        Dim DataType As EnumChannelDataTypes
        If Me.GetIndexChannel(ChannelIDInterpolated, IndexChannelInterpolated, DataType) Then
            If DataType = EnumChannelDataTypes.Interpolation Then
                If Me.GetIndexChannel(ChannelIDIncremental, IndexChannelIncremental, DataType) Then
                    If DataType = EnumChannelDataTypes.Incremental Then
                        With Me.GlobalData
                            ' Copies, changes and writes back, since elements of a list of
                            ' structures are returned as copies.
                            Channel = .Channels(IndexChannelInterpolated)
                            Channel.LinkedChannelID = ChannelIDIncremental
                            .Channels(IndexChannelInterpolated) = Channel
                            Return True
                        End With
                    Else
                        AppMsgBox("Attempting to link non-incremental channel", MsgBoxStyle.Exclamation, "")
                    End If
                End If
            Else
                AppMsgBox("Attempting to link non-interpolated channel", MsgBoxStyle.Exclamation, "")
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Cuts a span at TimeInstance into two fresh spans, sharing incremental values in proportion
    ''' to time and re-estimating interpolation readings at the cut. It returns False without
    ''' touching the outputs when TimeInstance is not strictly inside the span.
    ''' </summary>
    Private Function SplitSpan(SpanToSplit As StructSampleSpanData, TimeInstance As Date, ByRef SpanBefore As StructSampleSpanData, ByRef SpanAfter As StructSampleSpanData) As Boolean

        ' Take any actions necessary when a span is split

        Dim LengthFirst As Double
        Dim LengthSecond As Double
        Dim DataType As EnumChannelDataTypes
        Dim IndexDecimalPoint As Integer
        Dim SampleBefore As New StructSampleData
        Dim SampleAfter As StructSampleData
        Dim RatioBeforeToTotal As Double
        Dim IndexCounter As Integer
        Dim IndexChannelLinked As Integer = 0
        Dim DataTypeLinked As EnumChannelDataTypes
        If TimeInstance > SpanToSplit.SpanStart And TimeInstance < SpanToSplit.SpanEnd Then
            LengthFirst = TimeInstance.Subtract(SpanToSplit.SpanStart).TotalMinutes
            LengthSecond = SpanToSplit.SpanLength - LengthFirst
            SpanBefore = New StructSampleSpanData(-1, SpanToSplit.SpanStart, LengthFirst)
            SpanAfter = New StructSampleSpanData(-1, TimeInstance, LengthSecond)
            ' Example: a 20-minute span cut 5 minutes in gives a ratio of 0.25, so an incremental
            ' value of 30 becomes 7.5 and 22.5.
            RatioBeforeToTotal = LengthFirst / SpanToSplit.SpanLength
            For IndexCounter = 0 To SpanToSplit.SampleChannels.Count - 1
                SampleBefore = New StructSampleData(SpanToSplit.SampleChannels(IndexCounter))
                SampleAfter = New StructSampleData(SpanToSplit.SampleChannels(IndexCounter))
                If SpanToSplit.SampleChannels(IndexCounter).HasError = False Then
                    With Me.GlobalData.Channels(IndexCounter)
                        DataType = .DataType
                        IndexDecimalPoint = .FractionalDigits
                    End With
                    With SpanToSplit.SampleChannels(IndexCounter)
                        Select Case DataType
                            Case EnumChannelDataTypes.Incremental
                                SampleBefore.ValueDouble = .ValueDouble * RatioBeforeToTotal
                                ' The after share is the total minus the rounded before share, so
                                ' the two still sum exactly to the original.
                                If IndexDecimalPoint > -1 Then SampleBefore.ValueDouble = Math.Round(SampleBefore.ValueDouble, IndexDecimalPoint)
                                SampleAfter.ValueDouble = .ValueDouble - SampleBefore.ValueDouble
                        End Select
                    End With
                End If
                SpanBefore.SampleChannels.Add(SampleBefore)
                SpanAfter.SampleChannels.Add(SampleAfter)
            Next IndexCounter
            ' Second pass: an interpolation sample is a reading at its span's end, so the after
            ' piece keeps it and the before piece needs the reading at the cut.
            For IndexCounter = 0 To SpanToSplit.SampleChannels.Count - 1
                If SpanToSplit.SampleChannels(IndexCounter).HasError = False Then
                    If Me.GlobalData.Channels(IndexCounter).DataType = EnumChannelDataTypes.Interpolation Then
                        Dim SampleChangeDone As Boolean = False
                        If Me.GetIndexChannel(Me.GlobalData.Channels(IndexCounter).LinkedChannelID, IndexChannelLinked, DataTypeLinked) Then
                            If DataTypeLinked = EnumChannelDataTypes.Incremental Then
                                SampleBefore = SpanBefore.SampleChannels(IndexCounter)
                                ' Linked case: the reading at the cut is the end reading minus the
                                ' linked incremental channel's share in the after piece, so 110
                                ' minus 4 gives 106.
                                SampleBefore.ValueDouble = SpanAfter.SampleChannels(IndexCounter).ValueDouble - SpanAfter.SampleChannels(IndexChannelLinked).ValueDouble
                                SampleChangeDone = True
                            End If
                        Else
                            ' Unlinked case: interpolates linearly from the previous stored piece,
                            ' but only when it ends exactly at this span's start and has no error.
                            ' Example: 100 before and 110 at the end with a ratio of 0.25 gives
                            ' 102.5.
                            If Me.GlobalData.SplitSpans.Count > 0 Then
                                Dim SpanLast As StructSampleSpanData = Me.GlobalData.SplitSpans(Me.GlobalData.SplitSpans.Count - 1)
                                If SpanLast.SpanEnd = SpanBefore.SpanStart And SpanLast.SampleChannels(IndexCounter).HasError = False Then
                                    SampleBefore = SpanBefore.SampleChannels(IndexCounter)
                                    Dim IncrementDifference As Double = SampleBefore.ValueDouble - SpanLast.SampleChannels(IndexCounter).ValueDouble
                                    SampleBefore.ValueDouble = SpanLast.SampleChannels(IndexCounter).ValueDouble + IncrementDifference * RatioBeforeToTotal
                                    SampleChangeDone = True
                                End If
                                SpanLast = Nothing
                            End If
                        End If
                        ' Without a change, the before piece keeps the end reading.
                        If SampleChangeDone Then
                            IndexDecimalPoint = Me.GlobalData.Channels(IndexCounter).FractionalDigits
                            If IndexDecimalPoint > -1 Then SampleBefore.ValueDouble = Math.Round(SampleBefore.ValueDouble, IndexDecimalPoint)
                            SpanBefore.SampleChannels(IndexCounter) = SampleBefore
                        End If
                    End If
                End If
            Next IndexCounter
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Aggregates one channel over the current interval's split spans according to its data type;
    ''' any error sample, searched from the last span back, makes the result that sample's error
    ''' text with IntervalHasError set. It returns True on every path because ErrorMessage is
    ''' emptied on entry, and an unknown channel or no current interval leaves the outputs at their
    ''' cleared values.
    ''' </summary>
    Public Function GetIntervalSampleValue(ChannelID As Integer, Optional ByRef ReturnedSampleValueDouble As Double = 0, Optional ByRef ReturnedSampleValueText As String = "", Optional ByRef IntervalHasError As Boolean = False, Optional ErrorMessage As String = "") As Boolean
        Dim DataType As EnumChannelDataTypes
        Dim IndexChannel As Integer
        Dim IndexSpanStart As Integer
        Dim IndexSpanEnd As Integer
        Dim IndexCounter As Integer
        Dim ValueDbl As Double
        Dim ValueFirst As Double
        Dim Sample As StructSampleData
        Dim Count As Double
        Dim Interval As StructIntervalData
        Dim SampleDbl As Double
        ErrorMessage = ""
        ReturnedSampleValueDouble = 0
        ReturnedSampleValueText = ""
        IntervalHasError = False
        With Me.GlobalData
            ' Needs a prior successful ReturnNextConformedInterval call to select the interval.
            If .IndexInterval >= 0 And .IndexInterval < .Intervals.Count Then
                If Me.GetIndexChannel(ChannelID, IndexChannel, DataType) Then
                    Interval = .Intervals(.IndexInterval)
                    IndexSpanStart = Interval.IndexSplitSpanFirst
                    IndexSpanEnd = Interval.IndexSplitSpanLast
                    For IndexCounter = IndexSpanEnd To IndexSpanStart Step -1
                        Sample = .SplitSpans(IndexCounter).SampleChannels(IndexChannel)
                        If Sample.HasError Then
                            IntervalHasError = True
                            ReturnedSampleValueText = Sample.ValueText
                            Exit For
                        End If
                        Sample = Nothing
                    Next IndexCounter
                    If IntervalHasError = False Then
                        Select Case DataType
                            ' Time-weighted mean: a 15-minute span at 10 and a 45-minute span at
                            ' 20 give (150 + 900) / 60 = 17.5.
                            Case EnumChannelDataTypes.Average
                                SampleDbl = 0
                                Count = 0
                                For IndexCounter = IndexSpanStart To IndexSpanEnd Step 1
                                    SampleDbl += .SplitSpans(IndexCounter).SampleChannels(IndexChannel).ValueDouble * .SplitSpans(IndexCounter).SpanLength
                                    Count += .SplitSpans(IndexCounter).SpanLength
                                Next IndexCounter
                                If Count > 0 Then
                                    SampleDbl /= Count
                                Else
                                    SampleDbl = 0
                                End If
                                ReturnedSampleValueDouble = SampleDbl
                            ' Incremental shares are already split at interval boundaries, so
                            ' their sum is the interval total.
                            Case EnumChannelDataTypes.Incremental
                                SampleDbl = 0
                                For IndexCounter = IndexSpanStart To IndexSpanEnd Step 1
                                    SampleDbl += .SplitSpans(IndexCounter).SampleChannels(IndexChannel).ValueDouble
                                Next IndexCounter
                                ReturnedSampleValueDouble = SampleDbl
                            ' The last span ends at the interval end, so its reading is the value
                            ' at that moment.
                            Case EnumChannelDataTypes.Interpolation
                                ReturnedSampleValueDouble = .SplitSpans(IndexSpanEnd).SampleChannels(IndexChannel).ValueDouble
                            Case EnumChannelDataTypes.LastState
                                ReturnedSampleValueText = .SplitSpans(IndexSpanEnd).SampleChannels(IndexChannel).ValueText
                            Case EnumChannelDataTypes.Min
                                For IndexCounter = IndexSpanStart To IndexSpanEnd Step 1
                                    ValueDbl = .SplitSpans(IndexCounter).SampleChannels(IndexChannel).ValueDouble
                                    ' The first span seeds the running minimum, and the same
                                    ' pattern is used for the maximum below.
                                    If IndexCounter = IndexSpanStart Or ValueDbl < ValueFirst Then
                                        ValueFirst = ValueDbl
                                    End If
                                Next IndexCounter
                                ReturnedSampleValueDouble = ValueFirst
                            Case EnumChannelDataTypes.Max
                                For IndexCounter = IndexSpanStart To IndexSpanEnd Step 1
                                    ValueDbl = .SplitSpans(IndexCounter).SampleChannels(IndexChannel).ValueDouble
                                    If IndexCounter = IndexSpanStart Or ValueDbl > ValueFirst Then
                                        ValueFirst = ValueDbl
                                    End If
                                Next IndexCounter
                                ReturnedSampleValueDouble = ValueFirst
                        End Select
                    End If
                End If
            End If
            Return (ErrorMessage = "")
        End With
    End Function
    ''' <summary>
    ''' Walks the shared cursor from its current position to the end, so it consumes intervals that
    ''' GetIntervalSampleValue would otherwise read.
    ''' </summary>
    Public Function ReturnConformedIntervals() As String
        Dim IntervalStart As Date
        Dim IntervalEnd As Date
        Dim Text As String
        Dim TextItems(-1) As String
        Do While Me.ReturnNextConformedInterval(IntervalStart, IntervalEnd)
            Text = Format(IntervalStart, "dd/MM/yyyy HH:mm") & " - " & Format(IntervalEnd, "dd/MM/yyyy HH:mm")
            AppendText(TextItems, Text, True)
        Loop
        Return Join(TextItems, vbCrLf)
    End Function
    Public Sub ClearIntervalLengthCounters()
        Me.GlobalData.CountIntervalLengths.Clear()
    End Sub
    ''' <summary>
    ''' Keeps a list sorted by length with a count per distinct length: FindIndex finds the first
    ''' length that is not smaller, and the count is raised on an exact match or a new entry is
    ''' inserted before it. Example: with 5 and 15 stored, 10 goes between them, and another 15
    ''' raises its count to 2.
    ''' </summary>
    Public Sub CountIntervalLength(IntervalLength As Double)
        With Me.GlobalData.CountIntervalLengths
            Dim IndexCounter As Integer = .FindIndex(Function(x As StructIntervalLengthData) x.IntervalLength >= IntervalLength)
            If IndexCounter > -1 Then
                If .Item(IndexCounter).IntervalLength = IntervalLength Then
                    .Item(IndexCounter) = New StructIntervalLengthData(.Item(IndexCounter).IntervalLength, .Item(IndexCounter).Count + 1)
                Else
                    .Insert(IndexCounter, New StructIntervalLengthData(IntervalLength, 1))
                End If
            Else
                .Add(New StructIntervalLengthData(IntervalLength, 1))
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns the most frequent counted length, with ties going to the shorter one, or 60 when
    ''' nothing was counted; it is optionally snapped to a nearby value in IdealIntervals.
    ''' </summary>
    Public Function ReturnCommonIntervalLength(Optional ByVal ConformToIdealLength As Boolean = True) As Double

        Dim MaxIndexArray As Integer = -1
        Dim MaxCount As Integer = 0
        Dim MaxLength As Double = 60
        Dim IndexCounter As Integer
        Dim IntervalDiff As Double
        Dim IntervalDiffPrev As Double = 0
        Dim IdealInterval As Double
        Dim IdealIntervals() As Double = {1, 2, 3, 4, 5, 6, 10, 12, 15, 20, 30, 60, 90, 120, 150, 180}
        With Me.GlobalData
            For IndexCounter = 0 To .CountIntervalLengths.Count - 1 Step 1
                With .CountIntervalLengths(IndexCounter)
                    If .Count > MaxCount Then
                        MaxCount = .Count
                        MaxIndexArray = IndexCounter
                    End If
                End With
            Next IndexCounter
            If MaxIndexArray > -1 Then
                MaxLength = .CountIntervalLengths(MaxIndexArray).IntervalLength
                If ConformToIdealLength Then
                    ' Walks the ascending list while the distance keeps falling, stopping at an
                    ' exact match or when the distance stops falling, so equal distances keep the
                    ' earlier value. Example: 14 gives 15, and 8 gives 6.
                    For IndexCounter = 0 To IdealIntervals.Length - 1 Step 1
                        IntervalDiff = Math.Abs(MaxLength - IdealIntervals(IndexCounter))
                        If IndexCounter = 0 OrElse IntervalDiff < IntervalDiffPrev Then
                            IdealInterval = IdealIntervals(IndexCounter)
                            If IntervalDiff = Nothing Then Exit For
                        Else
                            Exit For
                        End If
                        IntervalDiffPrev = IntervalDiff
                    Next IndexCounter
                    ' The loop runs out only when the distance is still falling at 180; then the
                    ' length is rounded to a 30-minute step from 60, so 200 gives 60 + 5 * 30 =
                    ' 210. Math.Round sends halves to the even value here.
                    If IndexCounter = IdealIntervals.Length Then
                        IdealInterval = 60 + (Math.Round((MaxLength - 60) / 30, 0)) * 30
                    End If
                    MaxLength = IdealInterval
                End If
            End If
            Return MaxLength
        End With
    End Function
    ''' <summary>
    ''' Produces one "length: count" line per distinct counted length, in ascending order of length.
    ''' </summary>
    Public Function ReturnCountIntervalText() As String
        Dim IndexCounter As Integer
        Dim Text As String
        Dim TextItems(-1) As String
        With Me.GlobalData
            For IndexCounter = 0 To Me.GlobalData.CountIntervalLengths.Count - 1
                Dim IntervalData As StructIntervalLengthData = .CountIntervalLengths(IndexCounter)
                Text = IntervalData.IntervalLength & ": " & IntervalData.Count
                AppendText(TextItems, Text, True)
            Next IndexCounter
            Return Join(TextItems, vbCrLf)
        End With
    End Function
    Public ReadOnly Property NumberOfSamples() As Integer
        Get
            With Me.GlobalData
                Return .TimeInstances.Count
            End With
        End Get
    End Property
    ''' <summary>
    ''' A change of mode takes effect at the next InitialiseConformedIntervals call.
    ''' </summary>
    Public Property TimesMarkStartOfInterval() As Boolean
        Set(Value As Boolean)
            With Me.GlobalData
                .TimesMarkStartOfInterval = Value
            End With
        End Set
        Get
            With Me.GlobalData
                Return .TimesMarkStartOfInterval
            End With
        End Get
    End Property
    Public Property IntervalSize() As Double
        Get
            With Me.GlobalData
                Return .IntervalSize
            End With
        End Get
        Set(Size As Double)
            ' Non-positive sizes are ignored, which keeps ReturnSnapTime's stepping loop finite;
            ' the cutoff setter below does the same.
            If Size > 0 Then Me.GlobalData.IntervalSize = Size
        End Set
    End Property
    Public Property IntervalCutoff() As Double
        Get
            With Me.GlobalData
                Return .IntervalCutoff
            End With
        End Get
        Set(Cutoff As Double)
            If Cutoff > 0 Then Me.GlobalData.IntervalCutoff = Cutoff
        End Set
    End Property
End Class
