' Stores key-value records as single strings of the form Chr(1)name:valueChr(1)name:valueChr(1),
' and chains records into a doubly linked list through NextRecord and PrevRecord, one record per
' line of a text file. Reads go through Value, which finds a field with GetFieldCharPositions.
' Writes go through SetValue, which rewrites the string in place and drops a field whose value is
' blank or equals a default, depending on OmitBlankFields and OmitDefaultFields. A field name may
' list alternatives separated by '|': reads try them in order, and writes rename them to the first
' name. Shared helpers load, save, search, insert into and splice whole lists. Walks such as
' ReturnAllTexts, Values and Find start at the record they are given and move forward, not from
' the head.
Imports System.IO

Public Class CTextRecord

    ''' <summary>
    ''' Holds the changed flag for one record; every instance has its own copy, so the flag is not
    ''' shared between records despite the name.
    ''' </summary>
    Private Structure StructTextRecordGlobalData
        Public Dirty As Boolean
    End Structure
    Private GlobalData As New StructTextRecordGlobalData

    ''' <summary>
    ''' Separates fields and also opens and closes the whole string; New() sets it to Chr(1), and
    ''' the Text setter and SetValue keep a non-empty record starting and ending with it.
    ''' </summary>
    Private FIELD_DELIMITER As Char
    ''' <summary>
    ''' Separates a name from its value; the search pattern includes it after the name and the value
    ''' runs to the next field delimiter, so a value may itself contain ':'.
    ''' </summary>
    Private FIELD_VALUE_DELIMITER As Char
    ''' <summary>
    ''' Separates alternative names of one field inside a FieldName argument, e.g. "Name|Title".
    ''' </summary>
    Const DELIMITER_FIELD_NAMES As Char = "|"c

    ''' <summary>
    ''' Raw record text; an empty string marks a blank record (see IsBlank), and field values must
    ''' not contain FIELD_DELIMITER, since a value ends at the next one.
    ''' </summary>
    Private sText As String
    Public NextRecord As CTextRecord
    Public PrevRecord As CTextRecord

    ''' <summary>
    ''' Used by SameValue and copied by Copy; left unset it is Binary, the enum's zero value.
    ''' </summary>
    Public CompareMethod As CompareMethod
    ''' <summary>
    ''' Read by SetValue only when a value is written; changing it later does not remove fields
    ''' already stored (OmitFields does that for blanks).
    ''' </summary>
    Public OmitBlankFields As Boolean
    Public OmitDefaultFields As Boolean

    Public Sub New()
        Me.NextRecord = Nothing
        Me.PrevRecord = Nothing
        ' Both default to True, so blank values and values equal to the default are dropped rather
        ' than stored.
        Me.OmitBlankFields = True
        Me.OmitDefaultFields = True

        sText = ""
        FIELD_DELIMITER = Chr(1)
        FIELD_VALUE_DELIMITER = ":"c
        GlobalData.Dirty = False
    End Sub

    Public Sub New(ByVal OmitBlankFields As Boolean, OmitDefaultFields As Boolean)
        Me.New()
        Me.OmitBlankFields = OmitBlankFields
        Me.OmitDefaultFields = OmitDefaultFields
    End Sub

    ''' <summary>
    ''' Text is taken as stored record text unless TextIsCommaDelimitedAssignments is set; either
    ''' way the record starts clean, because the Text setter does not touch the dirty flag.
    ''' </summary>
    Public Sub New(ByVal Text As String, Optional OmitBlankFields As Boolean = True, Optional OmitDefaultFields As Boolean = True, Optional ByVal TextIsCommaDelimitedAssignments As Boolean = False)
        Me.New()
        Me.OmitBlankFields = OmitBlankFields
        Me.OmitDefaultFields = OmitDefaultFields

        If TextIsCommaDelimitedAssignments Then
            ' Example: "a=1,b=2" becomes Chr(1)a:1Chr(1)b:2Chr(1); every comma and equals sign is
            ' replaced, including any inside values.
            Me.Text = FIELD_DELIMITER & Text.Replace(",", FIELD_DELIMITER).Replace("=", FIELD_VALUE_DELIMITER) & FIELD_DELIMITER
        Else
            Me.Text = Text
        End If
    End Sub

    ''' <summary>
    ''' Rows of name/value pairs; the values go through SetValue, so unlike the Text constructor the
    ''' new record is marked dirty when any field is stored.
    ''' </summary>
    Public Sub New(ByVal FieldNameAndValues(,) As String, Optional OmitBlankFields As Boolean = True, Optional OmitDefaultFields As Boolean = True)
        Me.New()
        Me.OmitBlankFields = OmitBlankFields
        Me.OmitDefaultFields = OmitDefaultFields
        SetValues(FieldNameAndValues)
    End Sub

    ''' <summary>
    ''' Returns the head of a new list built from the file's lines, or Nothing when the file is
    ''' missing, when the read fails without AllowBlankRecords, or when no lines remain after blank
    ''' ones are removed; errorMessage ends as "", "File not found" or the last exception message.
    ''' </summary>
    Public Shared Function LoadFile(ByVal Path As String, Optional ByVal OmitBlankFields As Boolean = True, Optional ByVal OmitDefaultFields As Boolean = True, Optional ByVal AllowBlankRecords As Boolean = False, Optional ByVal timeoutReadRetry As Single = Nothing, Optional ByRef errorMessage As String = "") As CTextRecord
        Dim Lines() As String
        Dim TextRecords As CTextRecord = Nothing
        Dim TextRecord As CTextRecord
        Dim t1 As Long = Nothing
        Dim I As Integer
        Dim J As Integer, K As Integer
        Dim readAttemptFailed As Boolean

        errorMessage = ""

        ' An omitted Single is 0, so the shared globalTimeoutReadRetry is used instead; while both
        ' are zero a failed read is tried once only.
        If timeoutReadRetry = 0 Then
            timeoutReadRetry = CTextRecord.globalTimeoutReadRetry
        End If

        If File.Exists(Path) Then
            Do

                readAttemptFailed = False

                Try
                    Lines = IO.File.ReadAllLines(Path, AscEncoding)
                Catch ex As Exception
                    errorMessage = ex.Message
                    Threading.Thread.Sleep(10)
                    ' Another attempt is made only while the timeout is positive and
                    ' TimeoutExpired(t1, ...) is false; t1 starts at 0 and is handed to
                    ' TimeoutExpired on each failure, and each failure first waits 10 ms.
                    If timeoutReadRetry > 0 AndAlso Not TimeoutExpired(t1, timeoutReadRetry) Then
                        readAttemptFailed = True
                    End If

                    ' Nothing tells the code below that every attempt failed.
                    Lines = Nothing
                End Try

            Loop While readAttemptFailed

            If Lines IsNot Nothing Then
                errorMessage = ""

                ' Compacts the array in place: J is the write index, set at the first empty line,
                ' and each later non-empty line is moved down to it. Example {"a","","b",""}: J
                ' becomes 1 at K=1, "b" moves to index 1 and J becomes 2, giving {"a","b"}.
                If Not AllowBlankRecords Then
                    J = -1
                    For K = 0 To Lines.Length - 1
                        If J < 0 Then
                            If Lines(K).Length = 0 Then
                                J = K
                            End If
                        Else
                            If Lines(K).Length > 0 Then
                                Lines(J) = Lines(K)
                                J += 1
                            End If
                        End If
                    Next

                    ' J = -1 means no empty line was found and the array stays as read; otherwise
                    ' J is the count of lines kept, so J = 0 leaves an empty array.
                    If J = 0 Then
                        ReDim Lines(-1)
                    ElseIf J > 0 Then
                        ReDim Preserve Lines(J - 1)
                    End If
                End If

                ' An empty file reaches here with no lines and yields Nothing, even with
                ' AllowBlankRecords.
                If Lines.Length > 0 Then
                    TextRecords = New CTextRecord(OmitBlankFields, OmitDefaultFields)

                    TextRecord = TextRecords
                    For I = 0 To Lines.Length - 1
                        ' The Text setter trims spaces and adds missing delimiters, so lines
                        ' written by ReturnAllTexts load back unchanged and lines of only spaces
                        ' become blank records.
                        TextRecord.Text = Lines(I)

                        ' A next record is created only between lines, so the list ends at the
                        ' last line with no trailing empty record.
                        If I < Lines.Length - 1 Then
                            If TextRecord.NextRecord Is Nothing Then
                                TextRecord.NextRecord = New CTextRecord(OmitBlankFields, OmitDefaultFields)
                                TextRecord.NextRecord.PrevRecord = TextRecord
                            End If
                        End If

                        TextRecord = TextRecord.NextRecord
                    Next
                End If
            Else
                ' A failed read with AllowBlankRecords yields one blank record instead of Nothing.
                If AllowBlankRecords Then
                    TextRecords = New CTextRecord(OmitBlankFields, OmitDefaultFields)
                End If
            End If
        Else
            errorMessage = "File not found"
        End If

        Return TextRecords
    End Function

    ''' <summary>
    ''' Outcomes: a list is written through the instance SaveFile; with no list, an empty file is
    ''' written, or, with DeleteFileIfNoRecords, an existing file is deleted. A Nothing Path, a
    ''' missing file to delete, or any caught exception gives False.
    ''' </summary>
    Public Shared Function SaveFile(ByVal Path As String, ByVal TextRecord As CTextRecord, Optional ByVal IncludeBlankRecords As Boolean = False, Optional ByVal DeleteFileIfNoRecords As Boolean = False) As Boolean
        If Path IsNot Nothing Then
            If TextRecord IsNot Nothing Then
                Return TextRecord.SaveFile(Path, IncludeBlankRecords)
            ElseIf Not DeleteFileIfNoRecords Then
                Try
                    IO.File.WriteAllText(Path, "", AscEncoding)
                    Return True
                Catch ex As Exception

                End Try
            ElseIf File.Exists(Path) Then
                Try
                    File.Delete(Path)
                    Return True
                Catch ex As Exception

                End Try
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Writes only this record and the records after it. Path must not be Nothing, since its Length
    ''' is read before the Try; an empty Path returns False without writing.
    ''' </summary>
    Public Function SaveFile(ByVal Path As String, Optional ByVal IncludeBlankRecords As Boolean = False) As Boolean
        If Path.Length > 0 Then
            Try
                IO.File.WriteAllText(Path, ReturnAllTexts(IncludeBlankRecords), AscEncoding)
                Return True
            Catch ex As Exception

            End Try
        End If

        Return False
    End Function

    ''' <summary>
    ''' Joins the Text of this record and each following record with vbNewLine. Delimiters stay in
    ''' each line, and blank records are skipped unless IncludeBlankRecords, e.g. A, blank, B gives
    ''' two lines.
    ''' </summary>
    Public Function ReturnAllTexts(Optional IncludeBlankRecords As Boolean = False) As String
        Dim Buffer() As String = {}
        Dim TextRecord As CTextRecord

        TextRecord = Me
        Do While TextRecord IsNot Nothing
            If Not TextRecord.IsBlank Or IncludeBlankRecords Then
                ' Grows the array by one slot per kept record.
                ReDim Preserve Buffer(Buffer.Length)
                Buffer(Buffer.Length - 1) = TextRecord.Text
            End If
            TextRecord = TextRecord.NextRecord
        Loop

        ReturnAllTexts = Join(Buffer, vbNewLine)
    End Function

    ''' <summary>
    ''' Writes one field, possibly under alternative names, and marks the record dirty unless an
    ''' existing value already equals FieldValue. An omitted value deletes the field; otherwise its
    ''' value is replaced or the field is appended at the end.
    ''' </summary>
    Public Sub SetValue(ByVal FieldName As String, ByVal FieldValue As String, Optional ByVal DefaultValue As String = "")
        Dim FieldNames() As String
        Dim I As Integer
        Dim FieldStartPos As Integer
        Dim ValueStartPos As Integer
        Dim FieldEndPos As Integer
        Dim FieldExists As Boolean

        Dim OmitField As Boolean
        Dim MainFieldName As String
        Dim CurrentFieldValue As String
        Dim MainFieldChanged As Boolean

        ' DefaultValue defaults to "", so with OmitDefaultFields alone a blank value is omitted
        ' too; e.g. FieldValue "5" with DefaultValue "5" removes the field.
        OmitField = (FieldValue = "" And Me.OmitBlankFields) Or (FieldValue = DefaultValue And Me.OmitDefaultFields)

        FieldNames = Split(FieldName, DELIMITER_FIELD_NAMES)

        MainFieldName = FieldNames(0)
        MainFieldChanged = True

        ' Example "Name|Title": any stored Chr(1)Title: is rewritten to Chr(1)Name:, so the value
        ' found below lives under Name and Title is no longer stored.
        If FieldNames.Length > 1 Then
            'ensure that any alternative field names are stored under the main field name
            For I = FieldNames.Length - 1 To 1 Step -1
                sText = sText.Replace(FIELD_DELIMITER & FieldNames(I) & FIELD_VALUE_DELIMITER, FIELD_DELIMITER & MainFieldName & FIELD_VALUE_DELIMITER)
            Next
        End If

        FieldExists = GetFieldCharPositions(MainFieldName, FieldStartPos, ValueStartPos, FieldEndPos)

        If FieldExists Then
            ' The cut starts at ValueStartPos - name length - 3, which is FieldStartPos - 1, and
            ' resumes at the closing delimiter, so the field's opening delimiter goes and its
            ' closing one stays. Example "|a:1|b:2|" deleting a: ValueStartPos 4, FieldEndPos 5,
            ' result "|b:2|".
            If OmitField Then
                'delete the field
                Me.sText = Left$(sText, ValueStartPos - MainFieldName.Length - 3) & Right$(sText, sText.Length - FieldEndPos + 1)
                ' Deleting the only field leaves a lone delimiter, which is turned back into the
                ' empty blank-record text.
                If sText = FIELD_DELIMITER Then sText = ""
            Else
                'over-write the existing field value
                CurrentFieldValue = Mid$(sText, ValueStartPos, FieldEndPos - ValueStartPos)
                ' Only this case keeps MainFieldChanged False, so rewriting the same value does
                ' not mark the record dirty.
                If CurrentFieldValue = FieldValue Then
                    MainFieldChanged = False
                Else
                    Me.sText = Left$(sText, ValueStartPos - 1) & FieldValue & Right$(sText, sText.Length - FieldEndPos + 1)
                End If
            End If
        Else
            If Not OmitField Then
                ' A non-empty record already ends with a delimiter, which serves as the new
                ' field's opening one.
                If sText.Length = 0 Then
                    'add the field
                    Me.sText = FIELD_DELIMITER & MainFieldName & FIELD_VALUE_DELIMITER & FieldValue & FIELD_DELIMITER
                Else
                    'add the field
                    Me.sText = sText & MainFieldName & FIELD_VALUE_DELIMITER & FieldValue & FIELD_DELIMITER
                End If
            End If
        End If

        If MainFieldChanged Then
            GlobalData.Dirty = True
        End If
    End Sub

    Public Sub SetFlag(ByVal FieldName As String, ByVal Flag As String)
        SetFlagState(FieldName, Flag, True)
    End Sub

    Public Sub ClearFlag(ByVal FieldName As String, ByVal Flag As String)
        SetFlagState(FieldName, Flag, False)
    End Sub

    ''' <summary>
    ''' Flags are space-separated words inside one field value. The value is read, edited in place
    ''' by PrivateSetFlagState, and written back with SetValue, so clearing the last flag stores ""
    ''' and the field is removed under the omit settings.
    ''' </summary>
    Public Sub SetFlagState(ByVal FieldName As String, ByVal Flag As String, ByVal State As Boolean)
        Dim s As String

        s = Value(FieldName)
        PrivateSetFlagState(s, Flag, State)
        SetValue(FieldName, s)
    End Sub

    Public Function ReturnFlagState(ByVal FieldName As String, ByVal Flag As String) As Boolean
        Dim Flags As String

        ' Padding with spaces lets a whole-word search match the first and last flag as well as
        ' middle ones, e.g. value " x y " becomes "  x y  ", which contains " x ".
        Flags = " " & Value(FieldName) & " "

        Return (Flags.IndexOf(" " & Flag & " ") > -1)
    End Function

    ''' <summary>
    ''' Edits Flags through ByRef and returns the Flag argument unchanged. A set flag is appended
    ''' after the existing trailing space, e.g. "" then x gives " x ", then y gives " x y "; a flag
    ''' already present is not added again unless AllowDuplicates.
    ''' </summary>
    Private Function PrivateSetFlagState(ByRef Flags As String, ByVal Flag As String, ByVal Value As Boolean, Optional ByVal AllowDuplicates As Boolean = False) As String
        Dim Pos As Integer

        If Flag.Length > 0 Then
            If Value Then
                If AllowDuplicates OrElse InStr(Flags, " " & Flag & " ") = 0 Then
                    If Flags = "" Then
                        Flags = " " & Flag & " "
                    Else
                        Flags = Flags & Flag & " "
                    End If
                End If
            Else
                Pos = InStr(Flags, " " & Flag & " ")
                ' InStr gives the 1-based position of the space before the flag, which is the
                ' 0-based index of the flag itself, so Remove drops the flag and its trailing
                ' space: " x y " clearing x gives " y ", and clearing y from " y " leaves " ",
                ' which becomes "".
                If Pos > 0 Then
                    'remove the flag
                    Flags = Flags.Remove(Pos, Flag.Length + 1)
                    If Flags = " " Then
                        Flags = ""
                    End If
                End If
            End If
        End If

        Return Flag
    End Function

    ''' <summary>
    ''' A field missing from the source is copied as "", so under OmitBlankFields it is deleted here
    ''' rather than kept.
    ''' </summary>
    Public Sub CopyValues(ByVal SourceTextRecord As CTextRecord, ByVal FieldNames() As String)
        Dim FieldName As String

        If SourceTextRecord IsNot Nothing Then
            For Each FieldName In FieldNames
                SetValue(FieldName, SourceTextRecord.Value(FieldName))
            Next
        End If
    End Sub

    ''' <summary>
    ''' The copy has no neighbours and starts not dirty, since its text is set through the Text
    ''' setter.
    ''' </summary>
    Public Function Copy() As CTextRecord
        Dim TextRecord As New CTextRecord(OmitBlankFields, OmitDefaultFields)

        TextRecord.CompareMethod = CompareMethod
        TextRecord.Text = sText

        Copy = TextRecord
    End Function

    ''' <summary>
    ''' Copies this record and those after it, not those before, into a new list whose head has no
    ''' PrevRecord, and returns that head.
    ''' </summary>
    Public Function CopyAll() As CTextRecord
        Dim SourceTextRecord As CTextRecord
        Dim DestinationTextRecord As CTextRecord
        Dim NewRecord As CTextRecord
        Dim FirstRecord As CTextRecord

        SourceTextRecord = NextRecord
        DestinationTextRecord = Copy()
        FirstRecord = DestinationTextRecord

        Do While SourceTextRecord IsNot Nothing
            NewRecord = SourceTextRecord.Copy
            DestinationTextRecord.NextRecord = NewRecord
            NewRecord.PrevRecord = DestinationTextRecord
            DestinationTextRecord = NewRecord

            SourceTextRecord = SourceTextRecord.NextRecord
        Loop

        CopyAll = FirstRecord
    End Function

    Public Function IncrementValueInt(ByVal FieldName As String, Optional ByVal Count As Integer = 1) As Integer
        Dim I As Integer

        ' Missing fields read as "0", and Val turns non-numeric text into 0. CInt throws if the
        ' number, or the sum below, falls outside Integer range.
        I = CInt(Val(Value(FieldName, "0")))
        I += Count
        ' "0" is passed as the default, so a result of zero removes the field under
        ' OmitDefaultFields, e.g. "3" with Count -3.
        SetValue(FieldName, I.ToString, "0")

        Return I
    End Function

    Public Function SameValue(ByVal FieldName As String, ByVal DefaultValue As String, ByVal OtherTextRecord As CTextRecord) As Boolean
        If OtherTextRecord IsNot Nothing Then
            ' Uses this record's CompareMethod; a field missing on both sides compares as
            ' DefaultValue and so matches.
            Return (StrComp(Value(FieldName, DefaultValue), OtherTextRecord.Value(FieldName, DefaultValue), CompareMethod) = 0)
        Else
            Return False
        End If
    End Function

    Public Sub SetValues(ByVal FieldNameAndValues() As String)
        Dim FieldNameAndValue As String
        Dim FieldName As String
        Dim FieldValue As String

        For Each FieldNameAndValue In FieldNameAndValues
            Dim Pos As Integer

            ' Splits at the first ':' only, so "url:a:b" stores "a:b" under url; entries without
            ' ':' are skipped.
            Pos = FieldNameAndValue.IndexOf(FIELD_VALUE_DELIMITER)
            If Pos > -1 Then
                FieldName = FieldNameAndValue.Substring(0, Pos)
                FieldValue = FieldNameAndValue.Substring(Pos + 1)
                SetValue(FieldName, FieldValue)
            End If
        Next
    End Sub

    Public Sub SetValues(ByVal FieldNameAndValues(,) As String)
        Dim I As Integer
        Dim FieldName As String
        Dim FieldValue As String

        ' Assumes two columns, so Length \ 2 is the row count, e.g. a 3×2 array gives rows 0 to 2;
        ' any exception from a row is swallowed and the loop goes on.
        For I = 0 To FieldNameAndValues.Length \ 2 - 1
            Try
                FieldName = FieldNameAndValues(I, 0)
                FieldValue = FieldNameAndValues(I, 1)
                SetValue(FieldName, FieldValue)
            Catch ex As Exception

            End Try
        Next

    End Sub

    Public Function Value(ByVal FieldName As String, Optional ByVal DefaultValue As String = "") As String
        Dim FieldNames() As String
        Dim MainFieldName As String
        Dim FieldStartPos As Integer
        Dim ValueStartPos As Integer
        Dim FieldEndPos As Integer

        FieldNames = Split(FieldName, DELIMITER_FIELD_NAMES)
        Value = DefaultValue

        ' Alternative names are tried left to right and the first present wins, e.g. "Name|Title"
        ' returns Title's value when Name is absent; nothing is renamed on read.
        For Each MainFieldName In FieldNames
            If GetFieldCharPositions(MainFieldName, FieldStartPos, ValueStartPos, FieldEndPos) Then
                Value = Mid$(sText, ValueStartPos, FieldEndPos - ValueStartPos)
                Exit For
            End If
        Next
    End Function

    Public Function GetValueWithEnable(ByVal FieldName As String, Optional ByRef ReturnedValue As String = "", Optional ByRef ReturnedEnabled As Boolean = False, Optional ByVal DefaultValueWithEnable As String = "") As String
        GetValueWithEnable = Value(FieldName, DefaultValueWithEnable)
        ' A leading "!" marks the value as disabled; TrimStart strips every leading "!", e.g. "!5"
        ' gives ReturnedEnabled False and ReturnedValue "5", while the stored form is returned.
        ReturnedEnabled = Not GetValueWithEnable.StartsWith("!")
        ReturnedValue = GetValueWithEnable.TrimStart("!"c)
    End Function

    Public Sub SetValueWithEnable(ByVal FieldName As String, ByVal Value As String, ByVal Enabled As Boolean, Optional ByVal DefaultValue As String = "", Optional ByVal DefaultEnabled As Boolean = True)
        Dim ValueToStore As String, DefaultValueToStore As String
        ' The default gets the same "!" encoding, so the field is omitted only when both value and
        ' enabled state match the defaults; e.g. "5" disabled against default "5" enabled stores
        ' "!5".
        ValueToStore = IIf(Enabled, "", "!") & Value
        DefaultValueToStore = IIf(DefaultEnabled, "", "!") & DefaultValue

        SetValue(FieldName, ValueToStore, DefaultValueToStore)
    End Sub

    ''' <summary>
    ''' Returns one entry for this record and each record after it, blank records included, using
    ''' DefaultValue where the field is missing.
    ''' </summary>
    Public Function Values(ByVal FieldName As String, Optional ByVal DefaultValue As String = "") As String()
        Dim TextRecord As CTextRecord

        Values = {}

        TextRecord = Me
        Do While TextRecord IsNot Nothing
            ReDim Preserve Values(Values.Length)
            Values.SetValue(TextRecord.Value(FieldName, DefaultValue), Values.Length - 1)
            TextRecord = TextRecord.NextRecord
        Loop
    End Function

    Public Function ValueInt(ByVal FieldName As String, Optional ByVal DefaultValue As Integer = 0) As Integer
        Return CInt(Val(Value(FieldName, DefaultValue.ToString)))
    End Function

    Public Function ValueExists(ByVal FieldName As String) As Boolean
        Dim FieldStartPos As Integer
        Dim ValueStartPos As Integer
        Dim FieldEndPos As Integer

        ' The whole FieldName is searched as one name; alternatives separated by '|' are not tried
        ' here.
        Return GetFieldCharPositions(FieldName, FieldStartPos, ValueStartPos, FieldEndPos)
    End Function

    Public Function InitialiseValue(ByVal FieldName As String, ByVal Value As String) As Boolean
        Dim FieldStartPos As Integer
        Dim ValueStartPos As Integer
        Dim FieldEndPos As Integer

        ' Only an existing field is rewritten, so this never adds a field; giving "" can still
        ' delete it under the omit settings.
        If GetFieldCharPositions(FieldName, FieldStartPos, ValueStartPos, FieldEndPos) Then
            SetValue(FieldName, Value)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Positions are 1-based, as from InStr. FieldStartPos is the opening delimiter, ValueStartPos
    ''' is the first value character and FieldEndPos is the closing delimiter. Example "|a:1|b:2|"
    ''' with name b: pattern "|b:" is found at 5, so the value starts at 8 and ends before 9, giving
    ''' "2".
    ''' </summary>
    Private Function GetFieldCharPositions(ByVal FieldName As String, Optional ByRef FieldStartPos As Integer = 0, Optional ByRef ValueStartPos As Integer = 0, Optional ByRef FieldEndPos As Integer = 0) As Boolean
        Dim Found As Boolean
        Dim Pat As String

        Found = False

        ' A blank or all-space name is never found; other names are matched as given, without
        ' trimming.
        If Trim$(FieldName) <> "" Then
            'search for the field name

            'ensure the field exists
            Pat = FIELD_DELIMITER & FieldName & FIELD_VALUE_DELIMITER
            FieldStartPos = InStr(sText, Pat)

            If FieldStartPos > 0 Then
                ValueStartPos = FieldStartPos + Pat.Length
                FieldEndPos = InStr(ValueStartPos, sText, FIELD_DELIMITER)
                Found = True
            End If
        End If

        Return Found
    End Function

    Public Shared Function FindAll(ByVal ReferenceTextRecord As CTextRecord, ByVal QueryFieldName As String, ByVal QueryValue As String, Optional ByVal CompareMethod As CompareMethod = CompareMethod.Binary) As CTextRecord()
        Dim TextRecord As CTextRecord
        Dim FoundTextRecord As CTextRecord
        Dim TextRecords() As CTextRecord = {}

        If ReferenceTextRecord IsNot Nothing Then
            ' Always searches from the head, whatever record was passed, and resumes each search
            ' after the last match, so every matching record appears once, in list order.
            TextRecord = ReferenceTextRecord.FirstRecord
            Do
                FoundTextRecord = Find(TextRecord, QueryFieldName, QueryValue, , , CompareMethod)
                If FoundTextRecord IsNot Nothing Then
                    ReDim Preserve TextRecords(TextRecords.Length)
                    TextRecords(TextRecords.Length - 1) = FoundTextRecord
                    TextRecord = FoundTextRecord.NextRecord
                End If
            Loop Until FoundTextRecord Is Nothing
        End If

        Return TextRecords
    End Function

    Public Shared Function LookUpValue(ByVal ReferenceTextRecord As CTextRecord, ByVal QueryFieldName As String, ByVal QueryFieldValue As String, ByVal LookUpFieldName As String, Optional ByVal DefaultLookUpValue As String = "", Optional ByVal CompareMethod As CompareMethod = CompareMethod.Binary) As String
        Dim ReturnValue As String
        Dim FoundTextRecord As CTextRecord

        ReturnValue = DefaultLookUpValue

        ' Searches only from ReferenceTextRecord forward and returns the first match's field, or
        ' DefaultLookUpValue when there is no match or the field is missing.
        FoundTextRecord = Find(ReferenceTextRecord, QueryFieldName, QueryFieldValue, , , CompareMethod)
        If FoundTextRecord IsNot Nothing Then
            ReturnValue = FoundTextRecord.Value(LookUpFieldName, DefaultLookUpValue)
        End If

        Return ReturnValue
    End Function

    Public Shared Function LookUpSetValue(ByRef ReferenceTextRecord As CTextRecord, ByVal QueryFieldName As String, ByVal QueryFieldValue As String, ByVal FieldNameToSet As String, Optional ByVal NewValue As String = "", Optional ByVal DefaultNewValue As String = "", Optional ByVal CompareMethod As CompareMethod = CompareMethod.Binary, Optional ByVal CreateIfNotExists As Boolean = False, Optional ByRef FoundTextRecord As CTextRecord = Nothing) As Boolean
        ' With CreateIfNotExists, Find may reuse a blank record or append one, and sets
        ' ReferenceTextRecord when it was Nothing; FoundTextRecord gives the record back to the
        ' caller.
        FoundTextRecord = Find(ReferenceTextRecord, QueryFieldName, QueryFieldValue, , CreateIfNotExists, CompareMethod)
        If FoundTextRecord IsNot Nothing Then
            FoundTextRecord.SetValue(FieldNameToSet, NewValue, DefaultNewValue)
        End If

        Return (FoundTextRecord IsNot Nothing)
    End Function

    ''' <summary>
    ''' Walks forward from ReferenceTextRecord and, if asked, backward from its previous record. A
    ''' missing field reads as "", so an empty QueryValue matches any record without that field.
    ''' </summary>
    Public Shared Function Find(ByRef ReferenceTextRecord As CTextRecord, ByVal QueryFieldName As String, ByVal QueryValue As String, Optional ByVal SearchPrevRecords As Boolean = False, Optional ByVal CreateIfNotExists As Boolean = False, Optional ByVal CompareMethod As CompareMethod = CompareMethod.Binary) As CTextRecord
        Dim TextRecord As CTextRecord
        Dim BlankTextRecord As CTextRecord

        BlankTextRecord = Nothing
        TextRecord = ReferenceTextRecord
        Do While TextRecord IsNot Nothing
            ' Remembers the first blank record passed, so a created match can reuse it instead of
            ' growing the list.
            If BlankTextRecord Is Nothing AndAlso TextRecord.IsBlank Then BlankTextRecord = TextRecord
            If StrComp(TextRecord.Value(QueryFieldName), QueryValue, CompareMethod) = 0 Then Return TextRecord

            TextRecord = TextRecord.NextRecord
        Loop

        ' A match returns at once, so TextRecord is always Nothing when control reaches this
        ' point.
        If TextRecord Is Nothing And SearchPrevRecords And ReferenceTextRecord IsNot Nothing Then
            TextRecord = ReferenceTextRecord.PrevRecord
            Do While TextRecord IsNot Nothing
                If BlankTextRecord Is Nothing AndAlso TextRecord.IsBlank Then BlankTextRecord = TextRecord
                If StrComp(TextRecord.Value(QueryFieldName), QueryValue, CompareMethod) = 0 Then Return TextRecord

                TextRecord = TextRecord.PrevRecord
            Loop
        End If

        ' The created record comes from Insert with default settings, appended at the end of the
        ' list, so it carries the default omit flags rather than the reference record's.
        If TextRecord Is Nothing And CreateIfNotExists Then
            If BlankTextRecord IsNot Nothing Then
                TextRecord = BlankTextRecord
            Else
                TextRecord = Insert(ReferenceTextRecord)
            End If

            TextRecord.SetValue(QueryFieldName, QueryValue)
            If ReferenceTextRecord Is Nothing Then
                ReferenceTextRecord = TextRecord
            End If
        End If

        Return TextRecord
    End Function

    ''' <summary>
    ''' Joins the neighbours to each other and clears this record's links. The head is read before
    ''' unlinking, so the result is the head as it stood before the call.
    ''' </summary>
    Public Function Delete() As CTextRecord
        Dim TextRecord As CTextRecord

        TextRecord = Me.FirstRecord

        If Me.PrevRecord IsNot Nothing Then Me.PrevRecord.NextRecord = Me.NextRecord
        If Me.NextRecord IsNot Nothing Then Me.NextRecord.PrevRecord = Me.PrevRecord

        Me.PrevRecord = Nothing
        Me.NextRecord = Nothing
        Delete = TextRecord
    End Function

    ''' <summary>
    ''' Any value other than itFirst, itPrevious and itLast is handled like itNext.
    ''' </summary>
    Public Enum EnumInsertionTypes
        itFirst = -2
        itPrevious = -1
        itNext = 0
        itLast = 1
    End Enum

    Public Shared Function Insert(ByRef ReferenceTextRecord As CTextRecord, Optional ByVal InsertionType As EnumInsertionTypes = EnumInsertionTypes.itLast, Optional ByRef NewTextRecord As CTextRecord = Nothing) As CTextRecord
        ' One counter for every call, since a Static local in a Shared function exists once. Only
        ' the outermost call (level 0) decides whether to move the caller's reference, so the
        ' recursive calls made for itFirst and itLast leave it alone.
        Static RecordNestingLevel As Integer = 0

        Dim IsFirstLevel As Boolean
        IsFirstLevel = False

        ' The caller's variable may move only when it was Nothing or pointed at the head.
        If RecordNestingLevel = 0 Then IsFirstLevel = (ReferenceTextRecord Is Nothing) OrElse (ReferenceTextRecord.PrevRecord Is Nothing)
        RecordNestingLevel += 1

        If NewTextRecord Is Nothing Then
            NewTextRecord = New CTextRecord()
        Else
            ' A supplied record is first unlinked from any list it is in, so it is never linked
            ' twice.
            NewTextRecord.Delete()
        End If

        If ReferenceTextRecord IsNot Nothing Then
            Select Case InsertionType
                Case EnumInsertionTypes.itFirst
                    'insert before the first record
                    NewTextRecord = Insert(ReferenceTextRecord.FirstRecord, EnumInsertionTypes.itPrevious, NewTextRecord)
                Case EnumInsertionTypes.itLast
                    'insert after the last record
                    NewTextRecord = Insert(ReferenceTextRecord.LastRecord, EnumInsertionTypes.itNext, NewTextRecord)
                Case EnumInsertionTypes.itPrevious
                    'insert before referenced record
                    NewTextRecord.PrevRecord = ReferenceTextRecord.PrevRecord
                    NewTextRecord.NextRecord = ReferenceTextRecord
                    If ReferenceTextRecord.PrevRecord IsNot Nothing Then
                        ReferenceTextRecord.PrevRecord.NextRecord = NewTextRecord
                    End If

                    ReferenceTextRecord.PrevRecord = NewTextRecord
                Case Else
                    'insert after referenced record
                    NewTextRecord.PrevRecord = ReferenceTextRecord
                    NewTextRecord.NextRecord = ReferenceTextRecord.NextRecord
                    If ReferenceTextRecord.NextRecord IsNot Nothing Then
                        ReferenceTextRecord.NextRecord.PrevRecord = NewTextRecord
                    End If

                    ReferenceTextRecord.NextRecord = NewTextRecord
            End Select
        End If

        RecordNestingLevel -= 1

        ' Example: list A-B with the reference at A; itPrevious gives N-A-B, and the reference
        ' becomes N, so a variable holding the head still holds it. For itNext and itLast the head
        ' is unchanged.
        If IsFirstLevel Then
            If ReferenceTextRecord Is Nothing Or InsertionType = EnumInsertionTypes.itFirst Or InsertionType = EnumInsertionTypes.itPrevious Then
                ReferenceTextRecord = NewTextRecord.FirstRecord
            End If
        End If

        Insert = NewTextRecord
    End Function

    Public Shared Function Append(ByVal LinkedList1 As CTextRecord, ByVal LinkedList2 As CTextRecord) As CTextRecord
        Dim FirstRecord As CTextRecord
        FirstRecord = LinkedList1

        If FirstRecord Is Nothing Then FirstRecord = LinkedList2
        ' Runs before the next line because linking first would make LinkedList1.LastRecord walk
        ' into LinkedList2 and return its end. LinkedList2 should be a head, since records before
        ' it keep their links.
        If LinkedList2 IsNot Nothing Then LinkedList2.PrevRecord = If(LinkedList1 IsNot Nothing, LinkedList1.LastRecord, Nothing)
        If LinkedList1 IsNot Nothing Then LinkedList1.LastRecord.NextRecord = LinkedList2

        Return FirstRecord
    End Function

    Public Sub SubstituteValue(ByVal FieldName As String, ByVal Substitutions(,) As String, Optional ByVal DefaultValue As String = "", Optional ByVal Compare As CompareMethod = CompareMethod.Binary)
        Dim OldValue As String
        Dim I As Integer

        ' The old value is read once, so substitutions do not chain: rows {"a","b"},{"b","c"} turn
        ' "a" into "b", and when several rows match, the last one wins.
        OldValue = Value(FieldName, DefaultValue)

        For I = 0 To Substitutions.Length \ 2 - 1
            If StrComp(OldValue, Substitutions(I, 0), Compare) = 0 Then
                ' No default is passed, so substituting "" removes the field under the omit
                ' settings.
                SetValue(FieldName, Substitutions(I, 1))
            End If
        Next
    End Sub

    Public Sub SubstituteValues(ByVal FieldNames() As String, ByVal Substitutions(,) As String, Optional ByVal Compare As CompareMethod = CompareMethod.Binary)
        Dim FieldNameAndValue As String
        Dim FieldElements() As String
        Dim FieldName As String
        Dim DefaultValue As String

        For Each FieldNameAndValue In FieldNames
            If FieldNameAndValue.Length > 0 Then
                ' Each entry is "name" or "name:default"; an entry with more than one ':' gets an
                ' empty default.
                FieldElements = Split(FieldNameAndValue, FIELD_VALUE_DELIMITER)
                FieldName = FieldElements(0)
                If FieldElements.Length = 2 Then DefaultValue = FieldElements(1) Else DefaultValue = ""

                SubstituteValue(FieldName, Substitutions, DefaultValue, Compare)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only changes how later writes behave and returns Me so calls can be chained; stored fields
    ''' are not touched.
    ''' </summary>
    Public Function SetOmitFields(ByVal OmitBlankFields As Boolean, ByVal OmitDefaultValues As Boolean) As CTextRecord
        Me.OmitBlankFields = OmitBlankFields
        Me.OmitDefaultFields = OmitDefaultValues
        Return Me
    End Function

    ''' <summary>
    ''' Drops every field whose value is empty and rebuilds the text from the rest; default values
    ''' and the omit settings are not consulted.
    ''' </summary>
    Public Sub OmitFields()
        Dim Buffer As String
        Dim R() As Integer
        Dim I As Integer, J As Integer, K As Integer

        Buffer = ""

        I = -1
        ReDim R(-1)
        Do
            ' Collects the index of every delimiter; the loop ends by storing IndexOf's -1, which
            ' then acts as the final boundary.
            I = sText.IndexOf(FIELD_DELIMITER, I + 1)
            ReDim Preserve R(R.Length)
            R(R.Length - 1) = I
        Loop While I >= 0

        For I = 0 To R.Length - 2
            J = sText.IndexOf(FIELD_VALUE_DELIMITER, R(I)) + 1
            ' J is the index just after the ':', so an empty value puts J on the next delimiter
            ' and the field is dropped; the last pair, with -1 as its end, is never kept. Example
            ' "|a:|b:2|": R = {0,3,7,-1}, giving "|b:2|".
            If J < R(I + 1) Then
                K = R(I + 1) - R(I)
                If Buffer.Length = 0 Then Buffer = FIELD_DELIMITER
                ' K spans the field and its closing delimiter, so kept pieces join correctly after
                ' the one opening delimiter.
                Buffer &= sText.Substring(R(I) + 1, K)
            End If
        Next

        sText = Buffer
    End Sub

    ''' <summary>
    ''' Walks PrevRecord links to the head, one step per record.
    ''' </summary>
    Public ReadOnly Property FirstRecord As CTextRecord
        Get
            Dim TextRecord As CTextRecord

            TextRecord = Me
            Do While TextRecord.PrevRecord IsNot Nothing
                TextRecord = TextRecord.PrevRecord
            Loop

            Return TextRecord
        End Get
    End Property

    Public ReadOnly Property LastRecord As CTextRecord
        Get
            Dim TextRecord As CTextRecord

            TextRecord = Me
            Do While TextRecord.NextRecord IsNot Nothing
                TextRecord = TextRecord.NextRecord
            Loop

            Return TextRecord
        End Get
    End Property

    ''' <summary>
    ''' Setting Text replaces the whole record and does not mark it dirty.
    ''' </summary>
    Public Property Text As String
        Get
            Return sText
        End Get

        Set(ByVal value As String)
            Dim TmpStart As String
            Dim TmpEnd As String

            TmpStart = ""
            TmpEnd = ""

            ' Trims spaces, then adds a missing opening or closing delimiter, e.g. "a:1" becomes
            ' Chr(1)a:1Chr(1); text of only spaces becomes blank.
            Me.sText = Trim$(value)   ' ensure any previous text is overwritten
            If sText.Length > 0 Then
                If Left$(sText, 1) <> FIELD_DELIMITER Then TmpStart = FIELD_DELIMITER ' add a field start marker
                If Right$(sText, 1) <> FIELD_DELIMITER Then TmpEnd = FIELD_DELIMITER ' add a field end marker

                sText = TmpStart & sText & TmpEnd
            End If
        End Set
    End Property

    ''' <summary>
    ''' Counts the records after this one, not including itself, so a lone record gives 0.
    ''' </summary>
    Public ReadOnly Property CountNext As Integer
        Get
            Dim TextRecord As CTextRecord

            TextRecord = Me
            CountNext = 0
            Do While TextRecord.NextRecord IsNot Nothing
                CountNext += 1
                TextRecord = TextRecord.NextRecord
            Loop
        End Get
    End Property

    Public ReadOnly Property CountPrev As Integer
        Get
            Dim TextRecord As CTextRecord

            TextRecord = Me
            CountPrev = 0
            Do While TextRecord.PrevRecord IsNot Nothing
                CountPrev += 1
                TextRecord = TextRecord.PrevRecord
            Loop
        End Get
    End Property

    Public ReadOnly Property IsBlank As Boolean
        Get
            Return (sText.Length = 0)
        End Get
    End Property

    Public Shared Function ReturnLinkedList(ByVal TextRecords() As CTextRecord) As CTextRecord
        Dim I As Integer

        ' Links the records in array order and clears the first one's PrevRecord; an empty array
        ' gives Nothing.
        If TextRecords.Length > 0 Then
            TextRecords(0).PrevRecord = Nothing
            For I = 1 To TextRecords.Length - 1
                TextRecords(I - 1).NextRecord = TextRecords(I)
                TextRecords(I).PrevRecord = TextRecords(I - 1)
            Next

            Return TextRecords(0)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function ReturnMaxInt(ByVal FirstTextRecord As CTextRecord, ByVal FieldName As String, Optional ByVal InitialMaxIntValue As Integer = 0) As Integer
        Dim TextRecord As CTextRecord
        Dim FieldValue As String
        Dim FieldValueInt As Integer
        Dim ReturnedMaxInt As Integer

        ReturnedMaxInt = InitialMaxIntValue
        TextRecord = FirstTextRecord
        Do While TextRecord IsNot Nothing
            FieldValue = TextRecord.Value(FieldName)

            ' Empty or missing values are skipped. Non-numeric text reads as 0, and a number too
            ' large for Integer is caught and ignored. Example: "3","x","7" from 0 gives 7.
            If FieldValue.Length > 0 Then
                Try
                    FieldValueInt = CInt(Val(FieldValue)) 'ValueInt is an instance function, so it cannot be used in this shared function

                    If FieldValueInt > ReturnedMaxInt Then
                        ReturnedMaxInt = FieldValueInt
                    End If
                Catch ex As Exception

                End Try
            End If

            TextRecord = TextRecord.NextRecord
        Loop

        Return ReturnedMaxInt
    End Function

    Public Function ToggleValue(ByVal FieldName As String, ByVal Value1 As String, ByVal Value2 As String) As String
        ToggleValue = Value(FieldName, Value1)

        ' Any value other than the two is treated as Value1, so the toggle then yields Value2.
        If ToggleValue <> Value1 And ToggleValue <> Value2 Then ToggleValue = Value1

        If ToggleValue = Value1 Then
            ToggleValue = Value2
        Else
            ToggleValue = Value1
        End If
        ' Value1 is the default, so toggling back to it removes the field under OmitDefaultFields;
        ' e.g. with "off"/"on" an absent field becomes "on", then is removed again.
        SetValue(FieldName, ToggleValue, Value1)

        Return ToggleValue
    End Function

    ''' <summary>
    ''' Becomes True through SetValue; New() leaves it False, and only this setter clears it.
    ''' </summary>
    Public Property IsDirty As Boolean
        Get
            Return GlobalData.Dirty
        End Get
        Set(ByVal Value As Boolean)
            GlobalData.Dirty = Value
        End Set
    End Property

    ''' <summary>
    ''' Used by LoadFile when its timeoutReadRetry argument is 0; while it stays zero, failed reads
    ''' are not retried.
    ''' </summary>
    Public Shared globalTimeoutReadRetry As Single = 0.0

End Class
