''' <summary>
''' Interpolates/calculates values between and beyond sample time points
''' </summary>
''' <remarks> Time instances are always represented as seconds after start time</remarks>
Public Class CSampleInterpolator

#Region "nested class CChannel"

    ''' <summary>
    ''' One stored sample. HasError marks a sample whose ValueText holds the raw error text instead
    ''' of a number; for LastState channels ValueText also carries the state text alongside
    ''' ValueDouble.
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
    End Structure

    ''' <summary>
    ''' Per-channel settings plus one sample per time instance: Samples(k) is the channel's value at
    ''' TimeInstances(k). The list is a reference type, so copies of this structure returned by the
    ''' Channels list still add to and overwrite the same samples.
    ''' </summary>
    Private Structure StructChannelData

        Dim ID As Integer
        Dim DataType As EnumChannelDataTypes
        Dim FractionalDigits As Integer
        Dim Samples As List(Of StructSampleData)
        Dim IndexDecimalPoint As Integer

        ''' <summary>
        ''' FormatText is a number pattern such as "0" or "0.00"; only the count of characters after
        ''' its last period is kept. That count sets the rounding used when splitting incremental
        ''' samples.
        ''' </summary>
        Sub New(ID As Integer, DataType As EnumChannelDataTypes, Optional FormatText As String = "")

            Me.ID = ID
            Me.DataType = DataType
            If FormatText.Length > 0 Then
                IndexDecimalPoint = FormatText.LastIndexOf(".")
                ' "0.00": LastIndexOf gives 1, so 4 - 1 - 1 = 2 digits; "0" has no period, giving
                ' 0 digits. IndexDecimalPoint keeps its default 0 when FormatText is empty.
                FractionalDigits = IIf((IndexDecimalPoint > -1), FormatText.Length - IndexDecimalPoint - 1, 0)
            Else
                ' -1 means no format was given, and InsertTimeInstance then skips rounding for
                ' this channel.
                FractionalDigits = -1
            End If
            Samples = New List(Of StructSampleData)

        End Sub
    End Structure

#End Region

#Region "structure CSampleInterpolatorGlobalData"

    ''' <summary>
    ''' TimeInstances is kept in strictly ascending order by AppendTimeInstance and
    ''' InsertTimeInstance. Each channel's Samples list is kept the same length as TimeInstances, as
    ''' long as channels are registered before time instances are added, because registration starts
    ''' a channel with an empty sample list.
    ''' </summary>
    Private Structure StructCSampleInterpolatorGlobalData
        Dim TimeInstances As List(Of Int64)
        Dim Channels As List(Of StructChannelData)
    End Structure

    Private GlobalData As StructCSampleInterpolatorGlobalData

#End Region

#Region "constructor"

    ''' <summary> Creates and initializes new instance </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' Both lists are created here, so no method has to test them for Nothing.
        With GlobalData
            .TimeInstances = New List(Of Int64)
            .Channels = New List(Of StructChannelData)
        End With

    End Sub

#End Region

#Region "public methods"

    ''' <summary>
    ''' Appends <paramref name="Seconds"></paramref> to collection of time instances and
    ''' appends a new (empty) sample to every channel's sample collection
    ''' </summary>
    ''' <param name="Seconds"></param>
    ''' <returns>Index of new time instance that is occupied by <paramref name="Seconds"></paramref>,
    ''' or Index of last time instance when <paramref name="Seconds"></paramref> is not 
    ''' after last time instance</returns>
    ''' <remarks>Returns -1 when <paramref name="Seconds"></paramref> is not appended</remarks>
    Public Function AppendTimeInstance(Seconds As Int64) As Integer
        ' Returns -1 when Seconds is equal to or earlier than the last instance. Equal times are
        ' rejected, which keeps the interval lengths used as divisors in InsertTimeInstance and in
        ' the Average calculation above zero.
        With GlobalData
            If (.TimeInstances.Count = 0) OrElse (Seconds > .TimeInstances(.TimeInstances.Count - 1)) Then
                .TimeInstances.Add(Seconds)
                For Each chan As StructChannelData In .Channels
                    ' chan is a copy of the structure, but it shares the Samples list, so the
                    ' placeholder sample reaches the stored channel. Each placeholder is 0.0 with
                    ' no error until SetSampleValue overwrites it.
                    chan.Samples.Add(New StructSampleData(0.0, "", False))
                Next
            Else
                Return -1
            End If
            Return .TimeInstances.Count - 1
        End With
    End Function

    ''' <summary>
    ''' Splits the interval that contains InstanceSeconds and returns the new index. An existing
    ''' equal time returns its own index, and fewer than two instances or a time outside the
    ''' first-to-last range returns -1. Each channel gets a new sample that divides or copies the
    ''' later sample according to the channel's data type.
    ''' </summary>
    Public Function InsertTimeInstance(ByVal InstanceSeconds As Int64) As Integer

        Dim i As Integer, k As Integer
        Dim type As EnumChannelDataTypes
        Dim formatDigits As Integer
        Dim IndexNewInstance As Integer = -1
        Dim IntervalSamplesValueDouble As Double = 0.0
        Dim IntervalSamplesValueText As String = ""
        Dim Sample1ValueDouble As Double
        Dim Sample2ValueDouble As Double
        Dim Sample2NewValueDouble As Double = 0.0
        Dim timeIns1ToIns2 As Double
        Dim timeins1ToNewIns As Double
        Dim IntervalSampleHasErrorValue As Boolean = False

        With GlobalData
            If .TimeInstances.Count > 1 Then
                ' Only times between the first and last instance can be inserted.
                ' AppendTimeInstance adds later times, and there is no way to add earlier ones.
                If (InstanceSeconds >= .TimeInstances(0)) And (InstanceSeconds <= .TimeInstances(.TimeInstances.Count - 1)) Then
                    If InstanceSeconds = .TimeInstances(0) Then
                        Return 0
                    ElseIf InstanceSeconds = .TimeInstances(.TimeInstances.Count - 1) Then
                        Return .TimeInstances.Count - 1
                    End If
                    'find index of time instance closest to, but before InstanceSeconds
                    For k = 1 To .TimeInstances.Count - 1
                        If InstanceSeconds = .TimeInstances(k) Then
                            Return k
                        ElseIf InstanceSeconds < .TimeInstances(k) Then
                            IndexNewInstance = k - 1
                            Exit For
                        End If
                    Next
                    If IndexNewInstance > -1 Then
                        For i = 0 To .Channels.Count - 1
                            type = .Channels(i).DataType
                            formatDigits = .Channels(i).FractionalDigits
                            IntervalSampleHasErrorValue = False
                            ' The later sample k covers the interval being split. When it carries
                            ' an error, the new sample inherits the same error text, and sample k
                            ' is left unchanged.
                            If Not .Channels(i).Samples(k).HasError Then
                                Sample1ValueDouble = .Channels(i).Samples(IndexNewInstance).ValueDouble
                                Sample2ValueDouble = .Channels(i).Samples(k).ValueDouble
                                Sample2NewValueDouble = Sample2ValueDouble
                                IntervalSamplesValueText = ""
                                ' Both spans are positive because times strictly ascend and
                                ' InstanceSeconds lies strictly between the two neighbours, so the
                                ' ratio is between 0 and 1.
                                timeIns1ToIns2 = .TimeInstances(k) - .TimeInstances(IndexNewInstance)
                                timeins1ToNewIns = InstanceSeconds - .TimeInstances(IndexNewInstance)
                                If type = EnumChannelDataTypes.Incremental Then
                                    ' Sample k holds the amount gathered over the whole interval,
                                    ' so it is shared in proportion to time. Example: times 0 and
                                    ' 100, sample 50, new time 40 gives 50 * 0.4 = 20 for the new
                                    ' sample and 30 for the remainder. The sum stays 50, so
                                    ' interval sums from GetIntervalSampleValue do not change.
                                    Sample2NewValueDouble = Sample2ValueDouble * (timeins1ToNewIns / timeIns1ToIns2)
                                    If formatDigits > -1 Then
                                        Sample2NewValueDouble = Math.Round(Sample2NewValueDouble, formatDigits)
                                    End If
                                    ' The remainder is taken from the already rounded share, so
                                    ' both parts still add back to the original value after
                                    ' rounding.
                                    IntervalSamplesValueDouble = Sample2ValueDouble - Sample2NewValueDouble
                                    If formatDigits > -1 Then
                                        IntervalSamplesValueDouble = Math.Round(IntervalSamplesValueDouble, formatDigits)
                                    End If
                                    ' Overwrites sample k with the remainder before the Insert
                                    ' below pushes it to k + 1. This works through the copy from
                                    ' Channels(i) because Samples is a shared list.
                                    .Channels(i).Samples(k) = New StructSampleData(IntervalSamplesValueDouble, "", False)
                                ElseIf type = EnumChannelDataTypes.Interpolation Then
                                    If .Channels(i).Samples(IndexNewInstance).HasError Then
                                        Sample2NewValueDouble = 0.0
                                        IntervalSamplesValueText = .Channels(i).Samples(IndexNewInstance).ValueText
                                        IntervalSampleHasErrorValue = True
                                    Else
                                        ' Linear interpolation between the two neighbours.
                                        ' Example: values 10 and 30 at times 0 and 100, new time
                                        ' 40 gives 10 + 20 * 0.4 = 18. If the earlier neighbour
                                        ' has an error, the new sample inherits its text.
                                        Sample2NewValueDouble = Sample1ValueDouble + ((Sample2ValueDouble - Sample1ValueDouble) * (timeins1ToNewIns / timeIns1ToIns2))
                                    End If
                                ElseIf type = EnumChannelDataTypes.Average Then

                                Else  '.Min/.Max/.LastState
                                    ' Min, Max and LastState samples, and Average samples (whose
                                    ' branch above is empty), get a copy of the later sample's
                                    ' value from the assignment before the branches. An Average
                                    ' value repeated over both parts of the split keeps the
                                    ' time-weighted average of the interval unchanged. Only Min,
                                    ' Max and LastState samples also copy ValueText.
                                    IntervalSamplesValueText = .Channels(i).Samples(k).ValueText
                                End If
                            Else
                                Sample2NewValueDouble = 0.0
                                IntervalSamplesValueText = .Channels(i).Samples(k).ValueText
                                IntervalSampleHasErrorValue = True
                            End If
                            ' Every channel gets its new sample before the time itself is
                            ' inserted, so sample indexes stay aligned with TimeInstances.
                            .Channels(i).Samples.Insert(k, New StructSampleData(Sample2NewValueDouble, IntervalSamplesValueText, IntervalSampleHasErrorValue))
                        Next
                        .TimeInstances.Insert(k, InstanceSeconds)
                        Return k

                    End If
                End If
            End If
            Return -1
        End With

    End Function

    ''' <summary>
    ''' Returns value of a particular sample in an interval according to the type and format of the containing channel
    ''' </summary>
    ''' <param name="ReturnedSampleValueDouble"></param>
    ''' <param name="ReturnedSampleValueText"></param>
    ''' <param name="ErrorMessage"></param>
    ''' <param name="ChannelID"></param>
    ''' <param name="IndexTimeInstance1">index of first time instance at start of interval</param>
    ''' <param name="IndexTimeInstance2">index of last time instance at end of interval</param>
    ''' <param name="IntervalHasError">falg that indicates error in interval or solution out of user specified error margin (cannot calculate)</param>
    ''' <returns>True on success, false on error</returns>
    ''' <remarks>
    ''' 1) Error if IndexTimeInstance1 > IndexTimeInstance2
    ''' 2) IndexTimeInstance1 >= 0
    ''' 3) IndexTimeInstance1 < ReportEngine.ReportSampleTimeInstances.Count
    ''' 4) IndexTimeInstance2 >= 0
    ''' 5) IndexTimeInstance2 < ReportEngine.ReportSampleTimeInstances.Count
    ''' </remarks>
    Public Function GetIntervalSampleValue(ByVal ChannelID As Integer, ByVal IndexTimeInstance1 As Integer, ByVal IndexTimeInstance2 As Integer, _
                                           Optional ByRef ReturnedSampleValueDouble As Double = 0.0, Optional ByRef ReturnedSampleValueText As String = "", _
                                           Optional ByRef ErrorMessage As String = "", Optional ByRef IntervalHasError As Boolean = False) As Boolean

        ' The value is found by a linear search of Channels by ID, not through the GetIndexChannel
        ' cache. The result is True whenever no ErrorMessage was set, even if IntervalHasError is
        ' True, so callers must check both.
        Dim type As EnumChannelDataTypes
        Dim i As Integer, k As Integer
        Dim timeInsK1ToPreviousSample As Double
        Dim sumValueDouble As Double, sampleValueDouble As Double, timeInsK1ToInsK As Double
        ReturnedSampleValueText = ""
        ReturnedSampleValueDouble = 0.0
        IntervalHasError = False
        ErrorMessage = ""

        With GlobalData
            If (IndexTimeInstance1 >= 0) _
                            AndAlso (IndexTimeInstance1 <= IndexTimeInstance2) _
                            AndAlso (IndexTimeInstance2 < .TimeInstances.Count) Then
                ' When no channel matches, the loop ends with i equal to Channels.Count, which the
                ' next test uses as the not-found signal. With duplicate IDs, the first registered
                ' channel wins.
                For i = 0 To .Channels.Count - 1
                    If .Channels(i).ID = ChannelID Then
                        Exit For
                    End If
                Next
                If i < .Channels.Count Then
                    type = .Channels(i).DataType

                    ' Incremental: each sample k holds the amount accumulated since instance k -
                    ' 1, so the interval value is the sum of samples k1 + 1 through k2. Example:
                    ' samples 5 and 7 at k1 + 1 and k2 give 12. When k1 = k2 there is nothing to
                    ' sum, and an error message is set.
                    If type = EnumChannelDataTypes.Incremental Then
                        If IndexTimeInstance1 < IndexTimeInstance2 Then
                            'return sum of sample values of instances k > k1 to and with k = k2 (result OK when k1 = k2)
                            For k = IndexTimeInstance1 + 1 To IndexTimeInstance2
                                With .Channels(i).Samples(k)
                                    ' The first sample with an error stops the scan. Its text is
                                    ' returned, and ReturnedSampleValueDouble keeps the partial
                                    ' sum reached so far.
                                    If .HasError Then
                                        ReturnedSampleValueText = .ValueText
                                        IntervalHasError = True
                                        Exit For
                                    Else
                                        ReturnedSampleValueDouble += .ValueDouble
                                    End If
                                End With
                            Next

                        Else
                            ErrorMessage = "Could not calculate incremental sample value."
                        End If

                    ElseIf type = EnumChannelDataTypes.Interpolation Then
                        If IndexTimeInstance2 >= IndexTimeInstance2 Then
                            ' Interpolated channels hold point values, so the interval result is
                            ' simply the value at its end instance k2.
                            With .Channels(i).Samples(IndexTimeInstance2)
                                If .HasError Then
                                    ReturnedSampleValueText = .ValueText
                                    IntervalHasError = True
                                Else
                                    ReturnedSampleValueDouble = .ValueDouble
                                End If
                            End With
                        Else
                            ErrorMessage = "Could not calculate interpolated value sample value."
                        End If

                    ElseIf type = EnumChannelDataTypes.Average Then
                        ' Time-weighted mean: each sample is weighted by the length of the
                        ' sub-interval it closes. Example: times 0, 10 and 30 with samples 4 and 7
                        ' give (4 * 10 + 7 * 20) / 30 = 6. k1 = k2 would divide by zero, so it is
                        ' reported as an error.
                        If IndexTimeInstance2 > IndexTimeInstance1 Then
                            sumValueDouble = 0.0
                            timeInsK1ToPreviousSample = GlobalData.TimeInstances(IndexTimeInstance2) - GlobalData.TimeInstances(IndexTimeInstance1)
                            For k = IndexTimeInstance1 + 1 To IndexTimeInstance2
                                With .Channels(i).Samples(k)
                                    If .HasError Then
                                        ReturnedSampleValueText = .ValueText
                                        IntervalHasError = True
                                        Exit For
                                    Else
                                        sampleValueDouble = .ValueDouble
                                        timeInsK1ToInsK = GlobalData.TimeInstances(k) - GlobalData.TimeInstances(k - 1)
                                        sumValueDouble += sampleValueDouble * timeInsK1ToInsK
                                    End If
                                End With
                            Next
                            ' When an error stopped the loop, this still divides the partial sum
                            ' by the full interval length. The numeric result then only has
                            ' meaning together with IntervalHasError.
                            ReturnedSampleValueDouble = sumValueDouble / timeInsK1ToPreviousSample
                        Else
                            ErrorMessage = "Could not calculate average value."
                        End If

                    ElseIf type = EnumChannelDataTypes.LastState Then
                        ' LastState returns the state sample at the end of the interval, with both
                        ' its number and its text.
                        If IndexTimeInstance2 >= IndexTimeInstance1 Then
                            With .Channels(i).Samples(IndexTimeInstance2)
                                If .HasError Then
                                    ReturnedSampleValueText = .ValueText
                                    IntervalHasError = True
                                Else
                                    ReturnedSampleValueDouble = .ValueDouble
                                    ReturnedSampleValueText = .ValueText
                                End If
                            End With
                        Else
                            ErrorMessage = "Could not calculate 'state' value."
                        End If

                    ElseIf (type = EnumChannelDataTypes.Min) Or (type = EnumChannelDataTypes.Max) Then
                        If IndexTimeInstance1 < IndexTimeInstance2 Then
                            ' The scan starts from the value at k2 and walks back to k1 + 1,
                            ' keeping the largest or smallest value. Example for Max: samples 3, 9
                            ' and 4 give 9. Sample k1 is excluded because it belongs to the
                            ' preceding interval.
                            ReturnedSampleValueDouble = .Channels(i).Samples(IndexTimeInstance2).ValueDouble
                            For k = IndexTimeInstance2 To IndexTimeInstance1 + 1 Step -1
                                With .Channels(i).Samples(k)
                                    If .HasError Then
                                        ReturnedSampleValueText = .ValueText
                                        IntervalHasError = True
                                        Exit For
                                    Else
                                        sampleValueDouble = .ValueDouble
                                        If (type = EnumChannelDataTypes.Max) AndAlso (sampleValueDouble > ReturnedSampleValueDouble) Then
                                            ReturnedSampleValueDouble = sampleValueDouble
                                        ElseIf (type = EnumChannelDataTypes.Min) AndAlso (sampleValueDouble < ReturnedSampleValueDouble) Then
                                            ReturnedSampleValueDouble = sampleValueDouble
                                        End If
                                    End If
                                End With
                            Next
                        Else
                            ErrorMessage = "Could not calculate " & CStr(IIf(type = EnumChannelDataTypes.Min, "minimum", "maximum")) & " value."
                        End If
                    End If
                    If ErrorMessage.Length > 0 Then
                        ' The index range is prefixed only to messages from the type-specific
                        ' branches. The not-found and invalid-range messages below carry their own
                        ' context.
                        ErrorMessage = "Time instance index range [" & CStr(IndexTimeInstance1) & "," & CStr(IndexTimeInstance2) & "]: " & ErrorMessage
                    End If
                Else
                    ErrorMessage = "Channel ID " & CStr(ChannelID) & " not found."
                End If
            Else
                ErrorMessage = "Time instance index range [" & CStr(IndexTimeInstance1) & "," & CStr(IndexTimeInstance2) & "]: invalid index range."
            End If
            ' A data type matching none of the branches leaves ErrorMessage empty and returns True
            ' with a value of 0.
            Return ErrorMessage.Length = 0
        End With

    End Function

    ''' <summary>
    ''' Returns index of last registered channel
    ''' </summary>
    ''' <param name="ID">VDS Channel ID</param>
    ''' <param name="DataType"></param>
    ''' <param name="FormatText">channel ascii value format i.e. "0", "0.00"</param>
    ''' <returns>index of channel in <b>GlobalData.Channels</b> after successful registration of channel. Otherwise: -1</returns>
    ''' <remarks></remarks>
    Friend Function RegisterChannel(ByVal ID As Integer, ByVal DataType As EnumChannelDataTypes, Optional ByVal FormatText As String = "") As Integer
        ' There is no duplicate-ID check. The returned index is the new channel's position, which
        ' stays valid because channels are only ever appended.
        With GlobalData
            .Channels.Add(New StructChannelData(ID, DataType, FormatText))
            Return .Channels.Count - 1
        End With
    End Function

    ''' <summary> Register channel with associated value formatting + data type </summary>
    ''' <param name="IDs">array with VDS channel table indexes (2nd dimension) </param>
    ''' <param name="DataType">channel samples data type</param>
    ''' <param name="Formats">array with channel format strings (0, 0.00, ...)</param>
    ''' <remarks></remarks>
    Friend Sub RegisterChannels(ByVal IDs() As Integer, ByVal DataType As EnumChannelDataTypes, Optional ByVal Formats() As String = Nothing)

        ' With no Formats array, every channel gets an empty format. Missing trailing formats are
        ' filled the same way, so those channels get FractionalDigits -1 and no rounding.
        If Formats Is Nothing Then ReDim Formats(-1)
        For i As Integer = 0 To UBound(IDs)
            Dim format As String
            If i <= UBound(Formats) Then
                format = Formats(i)
            Else
                format = ""
            End If
            GlobalData.Channels.Add(New StructChannelData(IDs(i), DataType, format))
        Next

    End Sub

    ''' <summary>
    ''' Returns sample values in ASCII format for representation (text field)
    ''' </summary>
    ''' <param name="IndexTimeInstance1">defines first time instance of interval</param>
    ''' <param name="IndexTimeInstance2">defines last time instance of interval</param>
    ''' <returns>String with sample values (subsequent samples separated by comma), empty string on error</returns>
    ''' <remarks>
    ''' Error condition:
    ''' 1) ChannelID not found]
    ''' 1A) IndexTimeInstance1 < 0
    ''' 1B) IndexTimeInstance1 >= m_Instances.Count
    ''' 2A) IndexTimeInstance2 < 0
    ''' 2B) IndexTimeInstance2 >= m_Instances.Count
    ''' </remarks>
    Public Function ReturnSampleValues(ByVal ChannelID As Integer, Optional ByVal IndexTimeInstance1 As Integer = -1, Optional ByVal IndexTimeInstance2 As Integer = -1) As String

        Dim k As Integer
        Dim type As EnumChannelDataTypes
        Dim IndexChannel As Integer = -1
        Dim value() As String = {}

        With GlobalData
            ' Negative defaults select the whole range: from the first instance to the last. Other
            ' indexes are used as given, without range checks.
            If IndexTimeInstance1 < 0 Then
                IndexTimeInstance1 = 0
            End If
            If IndexTimeInstance2 < 0 Then
                IndexTimeInstance2 = .TimeInstances.Count - 1
            End If
            ' An unknown channel leaves value empty, so the result is an empty string. Average
            ' channels also produce an empty string because no branch handles them.
            If GetIndexChannel(ChannelID, IndexChannel, type) Then
                'Incremental: returns difference with previous sample for times t=[rt1+1,rt2]
                'Interpolation: returns interpolated value for times t=[rt1,rt2]
                'LastState: returns samples s=[rt1+1,rt2]
                'Average: Skip
                'Max/Min: returns samples s=[rt1+1,rt2]
                If type = EnumChannelDataTypes.Incremental Then
                    Dim strValue As String
                    For k = IndexTimeInstance1 + 1 To IndexTimeInstance2
                        ' The Double is converted to text implicitly, using the current culture's
                        ' number format.
                        strValue = .Channels(IndexChannel).Samples(k).ValueDouble
                        AppendText(value, strValue, True)
                    Next
                ElseIf type = EnumChannelDataTypes.Interpolation Then
                    Dim strValue As String
                    For k = IndexTimeInstance1 To IndexTimeInstance2
                        strValue = .Channels(IndexChannel).Samples(k).ValueDouble
                        AppendText(value, strValue, True)
                    Next
                ElseIf type = EnumChannelDataTypes.LastState Or type = EnumChannelDataTypes.Min Or type = EnumChannelDataTypes.Max Then
                    Dim strValue As String
                    ' These types store interval results at the closing instance, so they start at
                    ' k1 + 1. Interpolation starts at k1 because its samples are point values.
                    For k = IndexTimeInstance1 + 1 To IndexTimeInstance2
                        If type = EnumChannelDataTypes.LastState Then
                            strValue = .Channels(IndexChannel).Samples(k).ValueText
                        Else
                            strValue = .Channels(IndexChannel).Samples(k).ValueDouble
                        End If
                        AppendText(value, strValue, True)
                    Next
                End If
            End If
            ' Join separates the collected entries with commas. An empty array yields an empty
            ' string.
            Return Join(value, ",")
        End With

    End Function

    ''' <summary> Returns channeldata for specified channelID</summary>
    ''' <param name="IndexChannel">index in Channels collection</param>
    ''' <param name="DataType">channel sample data type: .Last/.Interpolate ...</param>
    ''' <returns>True on success, false on error</returns>
    ''' <remarks>Optimized for subsequent calls by caching chan.ID=chan.Index</remarks>
    Friend Function GetIndexChannel(ByVal ChannelID As Integer, Optional ByRef IndexChannel As Integer = -1, Optional ByRef DataType As EnumChannelDataTypes = EnumChannelDataTypes.Interpolation) As Boolean

        Dim k As Integer
        ' Static locals in an instance method are kept per instance. They remember the last
        ' successful lookup, so repeated calls for the same channel skip the linear search.
        ' Because channels are only appended, a cached index keeps pointing at the same channel.
        Static CachedID As Integer = -1
        Static CachedIndexChannel As Integer = -1
        With GlobalData
            If ChannelID = CachedID Then
                IndexChannel = CachedIndexChannel
                ' The DataType is read fresh from the channel even on a cache hit. Only the
                ' position is cached.
                DataType = .Channels(IndexChannel).DataType
                Return True
            Else
                For k = 0 To .Channels.Count - 1
                    If .Channels(k).ID = ChannelID Then
                        IndexChannel = k
                        DataType = .Channels(k).DataType
                        CachedID = ChannelID
                        CachedIndexChannel = IndexChannel
                        Return True
                    End If
                Next
                ' A failed lookup leaves the cache and the ByRef outputs unchanged.
                Return False
            End If
        End With

    End Function

    ''' <summary> Updates or appends channel sample at instance </summary>
    ''' <param name="ChannelID">ID of Channel to update</param>
    ''' <param name="IndexTimeInstance">define instance by index</param>
    ''' <param name="ValueText">sample value(s)</param>
    ''' <returns>True on success, false on error</returns>
    ''' <remarks>
    ''' Error conditions
    ''' 1) ChannelID not listed in Channels
    ''' </remarks>
    Public Function SetSampleValue(ByVal ChannelID As Integer, ByVal IndexTimeInstance As Integer, ByVal ValueText As String) As Boolean

        Dim sampleValueDouble As Double = 0.0
        Dim sampleValueText As String = ""
        Dim sampleHasError As Boolean = False
        Dim strValue As String = ValueText
        Dim cID As Integer = ChannelID
        Dim Type As EnumChannelDataTypes
        Dim iChan As Integer = -1

        ' Text input is classified before storing. If the first character passes IsAlpha, the
        ' whole text is kept as an error sample. Otherwise, LastState channels keep the text, and
        ' other types parse a number.
        If GetIndexChannel(cID, iChan, Type) Then
            sampleHasError = ((ValueText.Length > 0) AndAlso (IsAlpha(ValueText(0))))
            If (Type = EnumChannelDataTypes.LastState) Or sampleHasError Then
                sampleValueText = ValueText
            Else
                ' Val reads the leading numeric part with a period as the decimal separator,
                ' independent of culture. For example, "12.5abc" gives 12.5, and an empty string
                ' gives 0.
                sampleValueDouble = Val(ValueText)
            End If
            Return SetSampleValue(ChannelID, IndexTimeInstance, sampleValueDouble, sampleValueText, sampleHasError)
        End If
        Return False

    End Function

    ''' <summary> Updates or appends channel sample at instance </summary>
    ''' <param name="ChannelID">ID of Channel to update</param>
    ''' <param name="IndexTimeInstance">define instance by index</param>
    ''' <param name="SampleValueDouble"></param>
    ''' <param name="SampleValueText">numerical or string sample value</param>
    ''' <returns>True on success, false on error</returns>
    ''' <remarks>
    ''' Additional error conditions
    ''' 1) IndexTimeInstance out of range of channel samples
    ''' 2) ChannelID not listed in Channels()
    ''' </remarks>
    Public Function SetSampleValue(ByVal ChannelID As Integer, ByVal IndexTimeInstance As Integer, Optional ByVal SampleValueDouble As Double = 0.0, Optional ByVal SampleValueText As String = "", _
                             Optional ByVal SampleHasError As Boolean = False) As Boolean

        ' Only an existing sample slot is replaced. An index outside 0 to Samples.Count - 1
        ' returns False and nothing is appended, so AppendTimeInstance or InsertTimeInstance must
        ' create the slot first.
        Dim iChan As Integer
        Dim userError As Boolean = False
        Dim validDataType As Boolean = False
        Dim Type As EnumChannelDataTypes

        With GlobalData
            If Me.GetIndexChannel(ChannelID, iChan, Type) Then
                Dim chan As StructChannelData = .Channels(iChan)
                Type = chan.DataType
                If (IndexTimeInstance >= 0) And (IndexTimeInstance < chan.Samples.Count) Then
                    If chan.DataType = EnumChannelDataTypes.Incremental Then
                        ' Incremental, Max and Min samples describe the interval ending at their
                        ' instance. Index 0 closes no interval, so writing there is refused.
                        If IndexTimeInstance > 0 Then
                            validDataType = True
                        End If

                    ElseIf chan.DataType = EnumChannelDataTypes.Max Or chan.DataType = EnumChannelDataTypes.Min Then
                        If IndexTimeInstance > 0 Then
                            validDataType = True
                        End If

                    ElseIf chan.DataType = EnumChannelDataTypes.Interpolation Or chan.DataType = EnumChannelDataTypes.Average Then
                        validDataType = True

                    ElseIf chan.DataType = EnumChannelDataTypes.LastState Then
                        validDataType = True
                    End If
                    ' The replacement sample takes all three fields from the arguments. Assigning
                    ' through Channels(iChan) reaches the stored data because the Samples list is
                    ' shared.
                    If validDataType Then .Channels(iChan).Samples(IndexTimeInstance) = New StructSampleData(SampleValueDouble, SampleValueText, SampleHasError)
                End If
            End If
            ' The result is False for an unknown channel, an out-of-range index, a refused index
            ' 0, or a data type not listed above.
            Return validDataType
        End With

    End Function

#End Region

#Region "read only properties"

    ''' <summary>
    ''' Counts time instances. Each channel holds this many samples once it has been registered
    ''' before the time instances were added.
    ''' </summary>
    Public ReadOnly Property NumberOfSamples As Integer
        Get
            Return GlobalData.TimeInstances.Count
        End Get
    End Property

    ''' <summary>
    ''' Gives the latest time instance, or 0 when none exist, so an empty interpolator and one
    ''' ending at time 0 give the same result.
    ''' </summary>
    Public ReadOnly Property MaxSeconds As Int64
        Get
            With GlobalData
                If .TimeInstances.Count > 0 Then
                    Return .TimeInstances(.TimeInstances.Count - 1)
                Else
                    Return 0
                End If
            End With
        End Get
    End Property
#End Region

End Class
