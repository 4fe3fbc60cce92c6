''' <summary>
''' Measures time intervals inside a code cycle that runs many times. The first cycle, between
''' MarkStartCycle and MarkEndCycle, only defines profile points: each MarkTime call with an id of 0
''' appends a definition and writes its index back into the caller's variable. MarkEndCycle then
''' leaves configuring mode and restarts the stopwatch. In later cycles each MarkTime call records
''' the time since its reference point was last hit. ReturnReport summarises each point's intervals
''' as count, minimum, trimmed average and maximum, and adds a whole-cycle total measured from the
''' start point to the end point.
''' </summary>
Public Class CProfiler
    ''' <summary>
    ''' One entry per defined point, indexed by the id that MarkTime hands back; the cycle start
    ''' point gets index 0 when MarkStartCycle is called before any other MarkTime.
    ''' </summary>
    Private Class CProfilePointDefinition
        Public description As String    ' Description of the profile point ("" means ignore)
        ''' <summary>
        ''' Stored already resolved: a negative argument to MarkTime is added to the new point's
        ''' index, so with the default of -1 only point 0 ends up at -1, and such points collect no
        ''' intervals.
        ''' </summary>
        Public idRelativeTo As Integer  ' id of relative profile point (0 = start point, -1 = previous profile point)

        ''' <summary>
        ''' Set after any interval has been appended, so the time MarkTime spends on its own
        ''' bookkeeping is left out of intervals later measured from this point.
        ''' </summary>
        Public lastElapsedTime As Double ' The elapsed time this profile point was last hit (used in calculating intervals)

        Public Intervals() As Double    ' Array of collected intervals used for averaging (ignored for point 0)
        Public Sub New()
            Intervals = {}
        End Sub
    End Class

    Private profilePointDefinitions() As CProfilePointDefinition = {}
    Private timeSpans() As TimeSpan = {}
    Private numCycles As Integer
    Private maxCycles As Integer
    ''' <summary>
    ''' True from Initialise until the first MarkEndCycle; while it is set, MarkTime defines points
    ''' instead of timing them.
    ''' </summary>
    Private configuring As Boolean = True
    ''' <summary>
    ''' Not started until the first cycle ends, so the time read during the configuring pass is
    ''' never used.
    ''' </summary>
    Private sw As New System.Diagnostics.Stopwatch
    Private lastElapsedTime As Double
    ''' <summary>
    ''' Both start at 0 so that the first MarkStartCycle and MarkEndCycle calls define their points;
    ''' MarkTime then writes the real indexes into them by reference.
    ''' </summary>
    Private idCycleStart As Integer
    Private idCycleEnd As Integer
    Private descriptionCycle As String
    Private Const DEFAULT_MAX_CYCLES = 1000

    Public Sub New()

    End Sub

    Public Sub New(ByVal descriptionCycle As String, Optional ByVal maxCycles As Integer = DEFAULT_MAX_CYCLES)
        Me.Initialise(descriptionCycle, maxCycles)
    End Sub

    ''' <summary>
    ''' Discards all definitions and returns to configuring mode; a non-positive NewMaxCycles keeps
    ''' the previous limit, or the default if no limit was set before.
    ''' </summary>
    Public Sub Initialise(ByVal descriptionCycle As String, Optional ByVal NewMaxCycles As Integer = DEFAULT_MAX_CYCLES)
        profilePointDefinitions = {}
        timeSpans = {}
        Me.descriptionCycle = descriptionCycle
        numCycles = 0
        idCycleStart = 0
        idCycleEnd = 0

        If NewMaxCycles > 0 Then
            maxCycles = NewMaxCycles
        ElseIf Not maxCycles > 0 Then
            maxCycles = DEFAULT_MAX_CYCLES
        End If

        configuring = True
    End Sub

    Public Sub MarkStartCycle()
        ' Set up new start cycle profile point (new profile points cannot be defined after this point)

        If configuring Then
            ' The start point has to be defined first so that it receives index 0, the index
            ' ReturnReport leaves out of the per-point rows.
            If profilePointDefinitions.Length > 0 Then
                Debug.Print("ERRROR: Cycle start must occur when there are no mark points defined!")

            End If
        End If

        MarkTime(idCycleStart, descriptionCycle & " START")
    End Sub


    ''' <summary>
    ''' Averages a centred run of the sorted values and drops the extremes. For 10 values and 0.9
    ''' the subset is 9, idxMin = (10 - 9 + 1) \ 2 = 1 and idxMax = 9, so only the smallest value is
    ''' dropped; for 20 values indexes 1 to 18 are kept. Array.Sort reorders the caller's array in
    ''' place. Returns 0 when the subset is not smaller than the whole set, which covers an empty
    ''' array, a single value and a proportion of 1.
    ''' </summary>
    Public Function ReturnMiddleAverage(ByVal Values() As Double, ByVal ProportionSubset As Double) As Double
        Dim i As Integer
        Dim idxMin As Integer
        Dim idxMax As Integer

        With Values
            Dim CountPoints As Integer = .Length
            ' Assigning the product to an Integer rounds it, and a result of 0 is raised to 1
            ' below.
            Dim CountSubset As Integer = CountPoints * ProportionSubset
            Dim Sum As Double

            ' Get rid of the extremes
            If CountSubset = 0 Then CountSubset = 1

            If CountSubset < CountPoints Then
                idxMin = (CountPoints - CountSubset + 1) \ 2
                idxMax = idxMin + CountSubset - 1
                Array.Sort(Values)
                For i = idxMin To idxMax
                    Sum += Values(i)
                Next i

                Return Sum / CountSubset
            Else
                Return 0
            End If
        End With

    End Function


    ''' <summary>
    ''' While configuring, an id of 0 means the point is not yet defined: a new definition is
    ''' appended and its index is written back through id. A non-zero id is left alone, so hitting a
    ''' point twice on the first pass does not redefine it. After configuring, a valid id appends
    ''' the time since its reference point's last hit; a hit at 2.5 s against a reference hit at 2.1
    ''' s records 0.4 s.
    ''' </summary>
    Public Sub MarkTime(ByRef id As Integer, Optional ByRef description As String = "", Optional ByVal idRelativeTo As Integer = -1)

        ' Add point if first iteration (otherwise ignore)

        ' Mark or set up new profile point
        Dim tm As Double = sw.Elapsed.TotalSeconds
        Dim profilePointDefinition As CProfilePointDefinition
        Dim SelectedProfilePointID As Integer

        If configuring Then
            If id = 0 Then
                profilePointDefinition = New CProfilePointDefinition()
                SelectedProfilePointID = AppendElement(profilePointDefinitions, profilePointDefinition) - 1
                With profilePointDefinition
                    .description = description

                    ' Work out the relative profile point for this one, if specified
                    If idRelativeTo < 0 Then
                        ' Relative to previous profile point if not specified (or invalid)
                        .idRelativeTo = SelectedProfilePointID + idRelativeTo
                    Else
                        ' Explicitly specified
                        .idRelativeTo = idRelativeTo
                    End If
                End With
                ' Later cycles find this point through the index written back here, so the caller
                ' must keep the variable between cycles.
                id = SelectedProfilePointID
            End If
        Else
            If id >= 0 And id < profilePointDefinitions.Length Then
                ' Intervals stop being collected once numCycles passes maxCycles, which bounds the
                ' memory used by each point.
                If numCycles <= maxCycles Then
                    With profilePointDefinitions(id)
                        ' Points with a negative reference, such as the start point, only record
                        ' when they were hit.
                        If .idRelativeTo > -1 Then
                            AppendElement(.Intervals, tm - profilePointDefinitions(.idRelativeTo).lastElapsedTime)
                        End If

                        .lastElapsedTime = sw.Elapsed.TotalSeconds
                    End With
                End If
            Else
                Debug.Print(String.Format("Invalid profile id ({0})", id))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Called once per cycle after MarkStartCycle. The end point is measured from the start point,
    ''' so its intervals are whole-cycle durations, and the report shows them as its total row.
    ''' </summary>
    Public Sub MarkEndCycle()
        ' Mark end of cycle and setup span array on the second pass
        MarkTime(idCycleEnd, descriptionCycle & " END", idCycleStart)

        If configuring Then
            ' End of the first cycle (initialisation);  set up the TimeSpans buffer ready for subsequent cycles
            ReDim timeSpans(profilePointDefinitions.Length * maxCycles - 1)

            ' Exit configuring mode
            configuring = False
            ' The stopwatch is restarted here so that the first timed cycle begins near zero.
            sw.Stop()
            sw.Reset()
            sw.Start()
        Else
            ' Only cycles completed after configuring are counted, so the setup cycle never adds
            ' to numCycles.
            numCycles += 1
        End If

    End Sub

    ''' <summary>
    ''' TimeScaler multiplies every seconds value (1000 gives milliseconds), and TimeFormat is
    ''' passed to Format$ for each number.
    ''' </summary>
    Public Function ReturnReport(Optional ByVal TimeScaler As Double = 1, Optional ByVal TimeFormat As String = "") As String
        ' ---------------------------------------------
        ' Generate summary report 
        ' ---------------------------------------------
        Dim ReportText As String = ""
        Dim LinesForReport() As String = {}
        Dim id As Integer
        Const DEFAULT_TEXT_COL_SPACING As Char = " "
        Const DEFAULT_MAX_CHARS_NUMBER As Integer = 6
        Dim ColWidths() As Integer = {DEFAULT_MAX_CHARS_NUMBER + 2, DEFAULT_MAX_CHARS_NUMBER + 2, DEFAULT_MAX_CHARS_NUMBER + 3, DEFAULT_MAX_CHARS_NUMBER + 2}
        Const ProportionAverage = 0.9

        AppendElement(LinesForReport, String.Format("Profile report for:""{0}"";  Cycles:{1}", descriptionCycle, numCycles))
        AppendElement(LinesForReport, "------------------------------------------------------")
        AppendElement(LinesForReport, ReturnTabulatedTexts({"Count", "Min.", "Avg(" & Format(ProportionAverage * 100, "0") & "%)", "Max.", "Description"}, ColWidths))

        ' Indexes 0 and Length - 1 are skipped; with the usual call order these are the cycle
        ' start and end points, and the end point is reported separately as the total row.
        For id = 1 To profilePointDefinitions.Length - 2
            With profilePointDefinitions(id)
                ' Points that refer to themselves, have a negative reference or have an empty
                ' description are left out of the report.
                If .idRelativeTo >= 0 And .idRelativeTo <> id And .description <> "" Then
                    AppendElement(LinesForReport, ReturnTabulatedTexts(ReturnIntervalTexts(id, "", TimeScaler, TimeFormat, ProportionAverage), ColWidths))
                End If
            End With
        Next

        AppendElement(LinesForReport, ReturnTabulatedTexts(ReturnIntervalTexts(idCycleEnd, "Cycle TOTAL", TimeScaler, TimeFormat, ProportionAverage), ColWidths))

        ReportText = Join(LinesForReport, vbCrLf)

        Return ReportText
    End Function

    ''' <summary>
    ''' Pads each text with spaces to its column width and does not cut longer texts. Texts past the
    ''' last width, such as the description column, are appended unpadded. The passed array is
    ''' changed in place.
    ''' </summary>
    Public Function ReturnTabulatedTexts(ByVal Texts() As String, ByVal ColWidths() As Integer) As String
        Dim i As Integer = 0

        While i < ColWidths.Length And i < Texts.Length
            Texts(i) = Texts(i).PadRight(ColWidths(i), " ")
            i += 1
        End While

        Return Join(Texts, "")

    End Function

    Private Function ReturnIntervalTexts(ByVal id As Integer,
                                         ByVal description As String,
                                         ByVal TimeScaler As Double,
                                         ByVal TimeFormat As String,
                                         Optional ByVal ProportionAvg As Double = 1) As String()
        Dim IntervalSummary As String = description & ": " & "???"
        Dim minInterval As Double
        Dim maxInterval As Double
        Dim avgInterval As Double
        Dim Cols() As String
        Const DEFAULT_TEXT_COL_SPACING As Char = " "
        Const DEFAULT_MAX_CHARS_NUMBER As Integer = 6

        ' An empty description falls back to the point's own description, which is how the
        ' per-point rows are labelled; the total row passes its own label.
        If description = "" And isValidProfilePointID(id) Then description = profilePointDefinitions(id).description
        If CalcIntervalStats(id, minInterval, maxInterval, avgInterval, ProportionAvg) Then
            minInterval *= TimeScaler
            maxInterval *= TimeScaler
            avgInterval *= TimeScaler

            Cols = {profilePointDefinitions(id).Intervals.Length.ToString,
                        Format$(minInterval, TimeFormat),
                        Format$(avgInterval, TimeFormat),
                        Format$(maxInterval, TimeFormat),
                        description}
        Else
            ' Placeholders are used when no intervals exist yet, which keeps the row at five
            ' columns.
            Cols = {"?", "?", "?", "???", description}
        End If

        Return Cols

    End Function

    Private Function CalcIntervalStats(ByVal id As Integer, ByRef min As Double, ByRef max As Double, ByRef average As Double, Optional ByVal ProportionAvg As Double = 1) As Boolean
        Dim i As Integer
        Dim interval As Double

        ' No statistics are produced until at least one cycle has completed after configuring.
        If isValidProfilePointID(id) And numCycles > 0 Then
            With profilePointDefinitions(id)
                If .Intervals.Length > 0 Then
                    For i = 0 To .Intervals.Length - 1
                        interval = .Intervals(i)

                        ' At i = 0 the first interval seeds min and max, because the ByRef
                        ' arguments may arrive holding any value.
                        If i = 0 Or interval < min Then min = interval
                        If i = 0 Or interval > max Then max = interval
                    Next i
                    ' This call also sorts the point's Intervals array in place.
                    average = ReturnMiddleAverage(.Intervals, ProportionAvg)
                    Return True
                End If
            End With
        End If

        Return False
    End Function

    Private Function isValidProfilePointID(ByVal id As Integer) As Boolean
        Return (id >= 0 And id < profilePointDefinitions.Length)
    End Function
End Class
