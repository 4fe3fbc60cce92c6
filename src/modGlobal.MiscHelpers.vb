' Collects general helpers used across the program: interval-combination presets for three profile
' report layouts, character filtering, timed pauses, file saving with fallback locations,
' navigation-tree path lookups, firmware version checks and a painted link-quality bar. A few
' helpers share state that makes call order matter. The Boolean StrIf overload stores its
' condition in StrIfCondition for the text overload to read. PaintZigBeeLinkQuality keeps its last
' value, PictureBox and Graphics in static variables between calls. The string SaveToDisk encodes
' its text and passes it to the byte SaveToDisk, which uses ReturnUniqueFilePath when it has to
' fall back to PathSafeSave.
Partial Module modGlobal
  '
  '
  ' PROFILE REPORT INTERVAL COMBINATIONDS' -----------------------------------=
Public Sub GetProfileIntervalCombinationDataPRO(ByRef ProfileIntervalCombinationData As StructIntervalCombinationData)
  '
  ProfileIntervalCombinationData.HeadingsAbsent = "SN,date/time,gastemp,gaspress,uncorrected,corrected,aux1,aux2,aux3,aux4"
  '
  ProfileIntervalCombinationData.ColumnNamesDateTime = New String() {"date/time:dd MMM yyyy HH:mm"}
  ' Each column entry is a column name and a display format joined by a colon. The field the list
  ' is assigned to decides how that column is treated when intervals are combined.
  ProfileIntervalCombinationData.ColumnNamesAverage = New String() {"gastemp:0.0", "gaspress:0.0"}
  ProfileIntervalCombinationData.ColumnNamesIncremental = New String() {"uncorr:0.0000", "corr:0.0000"}
  ProfileIntervalCombinationData.ColumnNamesMaintainState = New String() {"SN", "aux1", "aux2", "aux3", "aux4"}
  '
  ProfileIntervalCombinationData.NumberOfLinks_IncrementInterpolate = 0
  '
  ProfileIntervalCombinationData.ColumnNamesInterpolate = New String() {}
  ' Unused categories get empty arrays rather than being left as Nothing.
  ProfileIntervalCombinationData.ColumnNamesMaintainMax = New String() {}
  ProfileIntervalCombinationData.ColumnNamesMaintainMin = New String() {}
  '
  ProfileIntervalCombinationData.DateTimeIsStartOfInterval = True
  ProfileIntervalCombinationData.DateMin = #01/01/2010#
  '
End Sub
Public Sub GetProfileIntervalCombinationData3000_Profile(ByRef ProfileIntervalCombinationData As StructIntervalCombinationData)
  '
  ProfileIntervalCombinationData.ColumnNamesDateTime = New String() {"Time:HH:mm", "Date:dd/MM/yyyy"}
  ' Date and time come from two separate columns in this layout, each with its own format, unlike
  ' the single combined column in the other two presets.
  ProfileIntervalCombinationData.ColumnNamesAverage = New String() {"Temperature:0.0", "Pressure:0.0"}
  ProfileIntervalCombinationData.ColumnNamesIncremental = New String() {"Uncorr:0", "Corr:0"}
  ' No columns keep state in this layout, so the list is empty.
  ProfileIntervalCombinationData.ColumnNamesMaintainState = New String() {}
  '
  ProfileIntervalCombinationData.NumberOfLinks_IncrementInterpolate = 0
  '
  ProfileIntervalCombinationData.ColumnNamesInterpolate = New String() {}
  ProfileIntervalCombinationData.ColumnNamesMaintainMax = New String() {}
  ProfileIntervalCombinationData.ColumnNamesMaintainMin = New String() {}
  '
  ProfileIntervalCombinationData.DateTimeIsStartOfInterval = True
  ProfileIntervalCombinationData.DateMin = #01/01/2010#
  '
End Sub
Public Sub GetProfileIntervalCombinationDataLorsaDex(ByRef ProfileIntervalCombinationData As StructIntervalCombinationData)
  '
  ProfileIntervalCombinationData.ColumnNamesDateTime = New String() {"date and time:dd/MMM/yyyy HH:mm"}
  ProfileIntervalCombinationData.ColumnNamesAverage = New String() {"pressure:0.00", "temperature:0.00"}
  ' This layout has four incremental columns, two of them consumption figures alongside the two
  ' volumes.
  ProfileIntervalCombinationData.ColumnNamesIncremental = New String() {"uncorrected volume:0.00", "corrected volume:0.00", "consumption:0.00", "UAFG corrected consumption:0.00"}
  ProfileIntervalCombinationData.ColumnNamesMaintainState = New String() {"gas day", "gas hour"}
  '
  ProfileIntervalCombinationData.NumberOfLinks_IncrementInterpolate = 0
  '
  ProfileIntervalCombinationData.ColumnNamesInterpolate = New String() {}
  ' Of the three presets, only this one fills the maximum list.
  ProfileIntervalCombinationData.ColumnNamesMaintainMax = New String() {"heating value", "calculated CO2"}
  ProfileIntervalCombinationData.ColumnNamesMaintainMin = New String() {}
  '
  ProfileIntervalCombinationData.DateTimeIsStartOfInterval = True
  ProfileIntervalCombinationData.DateMin = #01/01/2010#
  '
End Sub
  '
  '
  ' UTILITY FUNCTIONS --------------------------------------------------------=
'
Public Function StrIf(ByVal Condition As Boolean) As Boolean
  ' Stores the condition in the shared StrIfCondition so that a later call to the text overload
  ' can pick its result. The condition is also returned, so the call can be used directly inside
  ' an If.
  StrIf = Condition
  StrIfCondition = Condition
End Function
Public Function StrIf(Optional ByVal TextConditionTrue As String = "", Optional ByVal TextConditionFalse As String = "") As String
  ' Returns text chosen by whichever condition the Boolean overload stored last. For example,
  ' StrIf(n > 1) followed by StrIf("s", "") gives "s" when n = 2 and "" when n = 1.
  If StrIfCondition Then StrIf = TextConditionTrue Else StrIf = TextConditionFalse
End Function
'
Public Function QuickPause(ByVal Milliseconds As Double) As Long
  '
  ' PROBABLY NOT A SENSIBLE THING TO DO !!!!
  '
  Dim lngTimeNow As Long
  Dim lngTimeStop As Long
  Dim lngCount As Long = 0
  '
  Dim lngTimeThen As Long = 0
  Dim lngLoops As Long
  ' The target is converted from milliseconds to raw stopwatch ticks. For example, 2 ms at a
  ' frequency of 10,000,000 gives 20,000 ticks.
  Dim swPause As New Stopwatch
  '
  lngTimeStop = CLng(Milliseconds * Stopwatch.Frequency / 1000)
  '
  swPause.Start()
  ' Busy-waits without yielding the thread. lngCount rises each time the elapsed-tick reading
  ' differs from the one before, so the result counts distinct readings, including the first
  ' nonzero one.
  Do
    '
    ' GET CURRENT TIME
    lngTimeNow = swPause.ElapsedTicks
    '
    If lngTimeNow = lngTimeThen Then
      '
    Else
      '
      lngCount = lngCount + 1
      '
    End If
    '
    lngTimeThen = lngTimeNow
    '
    lngLoops += 1
    '
  Loop Until lngTimeNow >= lngTimeStop
  '
  ' RETURN RESULT
  QuickPause = lngCount
  '
End Function
Public Sub Pause(ByVal Milliseconds As Integer, Optional ByVal WithDoEvents As Boolean = True)
  ' Polls the stopwatch and pumps window messages so the UI keeps responding during the wait. This
  ' keeps the CPU busy for the whole period.
  If WithDoEvents Then
    Dim Stopwatch As New Stopwatch
    Stopwatch.Start()
    Do While Stopwatch.ElapsedMilliseconds < Milliseconds
      Application.DoEvents()
    Loop
  Else
    ' Without DoEvents the calling thread is blocked outright, and any UI on it freezes for the
    ' whole period.
    System.Threading.Thread.Sleep(Milliseconds)
  End If
End Sub
'
Public Function ReturnFolderSafeString(ByVal Text As String, Optional ByVal ExcludeExtraCharacters As String = "") As String
  Dim strChars As String
  strChars = "\/?:*<>|" & vbCrLf & ExcludeExtraCharacters
  ' The text is trimmed first, then path-invalid characters, CR, LF and any extra characters are
  ' removed. For example, " a/b:c " becomes "abc".
  ReturnFolderSafeString = RemoveCharacters(Trim(Text), "\/?:*<>|" & vbCrLf & ExcludeExtraCharacters)
End Function
Public Function RemoveCharacters(ByVal Text As String, ByVal CharactersToRemove As String) As String
  Dim strCharactersToSearch As String
  Dim strOut As String
  strCharactersToSearch = CharactersToRemove
  Dim pos As Integer
  strOut = ""
  ' Copies each character that does not appear in the removal set, since InStr returns 0 when
  ' there is no match. An empty Text gives "".
  For pos = 0 To Len(Text) - 1
    If InStr(strCharactersToSearch, Text(pos)) = 0 Then strOut = strOut & Text(pos)
  Next pos
  RemoveCharacters = strOut
End Function
Public Function KeepValidCharacters(ByVal Text As String, ByVal CharactersToKeep As String) As String
  Dim strOut As String
  Dim pos As Integer
  strOut = ""
  ' This is the inverse of RemoveCharacters: only characters found in CharactersToKeep are copied,
  ' in their original order.
  For pos = 0 To Len(Text) - 1
    If InStr(CharactersToKeep, Text(pos)) > 0 Then strOut = strOut & Text(pos)
  Next pos
  KeepValidCharacters = strOut
End Function
'
Public Function ReturnFreezeTimerSeconds(ByVal FreezeTimeMinutes As Integer, ByVal FreezeTimeMoment As Date) As Integer
  '
  Dim datNow As Date = Now
  ' Defaults to zero, so a freeze that has already run out reports no seconds left.
  Dim intDifference As Integer = 0
  Dim spnCurrentFreezeTime As TimeSpan
  '
  If FreezeTimeMoment <= datNow Then
    '
    spnCurrentFreezeTime = datNow.Subtract(FreezeTimeMoment)
    ' Returns the seconds still remaining in the freeze window. For example, a 5-minute freeze
    ' that started 2 minutes ago gives 300 - 120 = 180. A moment later than now leaves the
    ' function result at its default of zero.
    If spnCurrentFreezeTime.TotalMinutes < FreezeTimeMinutes Then
      '
      intDifference = CInt(FreezeTimeMinutes * 60 - spnCurrentFreezeTime.TotalSeconds)
      '
      If intDifference < 0 Then intDifference = 0
      '
    End If
    '
    ReturnFreezeTimerSeconds = intDifference
    '
  Else
    '
  End If
  '
End Function
'
'
Public Function FileExists(ByVal Path As String) As Boolean
  '---------------------------------------------------------------------------=
  ' Function. Checks for the existence of a file on the disk.
  '---------------------------------------------------------------------------=
  '
  Dim fFileExists As Boolean = False
  ' Any exception from the check is swallowed, so the function reports False instead of raising.
  Try
    fFileExists = IO.File.Exists(Path)
  Catch err As Exception
  End Try
  FileExists = fFileExists
  '
End Function
'
Public Function MaxDate(ByVal Date1 As Date, ByVal Date2 As Date) As Date
  ' When the two dates are equal, Date1 is returned.
  If Date1 >= Date2 Then MaxDate = Date1 Else MaxDate = Date2
End Function
Public Function OpenEmail(ByVal EmailAddress As String, Optional ByVal Subject As String = "", Optional ByVal Body As String = "") As Boolean
  '
  OpenEmail = True
  '
  Dim strURL As String
  strURL = EmailAddress
  ' The mailto: prefix is added only if it is missing; the check ignores case.
  If LCase(Left(strURL, 7)) <> "mailto:" Then strURL = "mailto:" & strURL
  ' The subject starts the query string. The body then joins with '?' if there is no subject, or
  ' '&' if there is one, and each CRLF in the body becomes %0A.
  If Subject <> "" Then strURL = strURL & "?subject=" & Subject
  If Body <> "" Then
    strURL &= IIf(Subject = "", "?", "&")
    strURL = strURL & "body=" & Replace(Body, vbCrLf, "%0A")
  End If
  '
  Try
    ' The URL is handed to the shell's default mail handler. Any failure to start it turns into a
    ' False result instead of an exception.
    Process.Start(strURL)
  Catch
    OpenEmail = False
  End Try
  '
End Function
Public Sub CopyTextToClipboard(ByVal Text As String)
  ' Clearing first removes any other formats, so only the plain-text version of Text is left on
  ' the clipboard.
  Clipboard.Clear()
  Clipboard.SetData(DataFormats.Text, Text)
End Sub
Public Function CountSubStrings(ByVal Text As String, ByVal TextToMatch As String, Optional ByVal Compare As CompareMethod = vbBinaryCompare) As Integer
  ' THIS FUNCTION COUNTS THE NUMBER OF OCCURANCES OF TEXTTOMATCH IN TEXT, AND RETURNS THAT AS THE RESULT
  Dim intMatches As Integer = 0
  ' intPosition counts loop passes, and intMatches holds the position the next search starts from.
  ' The final pass finds nothing, which is why the count starts at -1.
  Dim intPosition As Integer = -1
  Dim intLen As Integer = Len(TextToMatch)
  '
  ' TEST ORIGINAL NAME PATTERN, AND GET ALL MATCHES
  Do
    '
    intPosition = intPosition + 1
    ' Searches from just past the previous match, so matches do not overlap. For "aXaXa" and "a",
    ' hits at 0, 2 and 4 are followed by a miss, giving 3; for "aaa" and "aa" the result is 1.
    intMatches = Text.IndexOf(TextToMatch, intMatches)
    '
    If intMatches >= 0 Then
      '
      intMatches = intMatches + intLen
      '
    End If
    '
  Loop Until intMatches < 0
  '
  ' RETURN RESULT
  CountSubStrings = intPosition
  '
End Function
Public Function SetDateTimePickerValue(ByVal DTP As DateTimePicker, ByVal Value As Date, Optional ByVal DefaultValue As Date? = Nothing) As Boolean
  '
  ' ATTEMPT TO SET DATE
  Dim datValue As Date
  ' Step 0 tries Value, step 1 tries DefaultValue, and if that also falls outside the picker's
  ' range it is clamped to the nearer bound.
  Dim intStep As Integer
  datValue = Value
  '
  Try
    '
    For intStep = 0 To Integer.MaxValue
      '
      ' CHECK RESULT
      If datValue >= DTP.MinDate And datValue <= DTP.MaxDate Then
        '
        ' OK - SET TYPE
        DTP.Value = datValue
        ' True is returned only when a requested value, not a clamped one, was accepted.
        Return True
        '
      ElseIf intStep = 0 Then
        '
        ' ATTEMPT TO SET DEFAULT VALUE (IF SPECIFIED)
        If DefaultValue.HasValue Then
          datValue = DefaultValue.Value
        Else
          ' If no default is given and Value is out of range, the picker is left unchanged and the
          ' result is False.
          Exit For
        End If
        '
      ElseIf intStep = 1 Then
        '
        ' SET BOUNDARY VALUE
        If datValue < DTP.MinDate Then DTP.Value = DTP.MinDate
        ' By this step datValue holds the default. The picker is set to the nearer limit, but the
        ' function still returns False to show the requested value was not used.
        If datValue > DTP.MaxDate Then DTP.Value = DTP.MaxDate
        Exit For
        '
      End If
      '
    Next intStep
    '
  Catch err As Exception
    '
  End Try
  '
  ' FAILED
  Return False
  '
End Function
Public Function CheckDeviceHasReports(ByVal Path As String) As Boolean
  '
  Dim strPathOnDevice As String = IO.Path.GetDirectoryName(Path)
  ' Checks the folder that contains Path, not Path itself.
  If IO.Directory.Exists(strPathOnDevice) Then
    '
    ' CHECK IF DEVICE HAS NEW PLATFORM ACCESSIBLE FILES
    If IO.Directory.Exists(strPathOnDevice & "\EventLog") AndAlso IO.Directory.GetFiles(strPathOnDevice & "\EventLog", "*.*").Length > 0 Then Return True
    ' A single file of any type in either the EventLog or the Profile subfolder is enough to
    ' return True.
    If IO.Directory.Exists(strPathOnDevice & "\Profile") AndAlso IO.Directory.GetFiles(strPathOnDevice & "\Profile", "*.*").Length > 0 Then Return True
    '
  End If
  '
  Return False
  '
End Function
Private Function ExtractHardwareStrainAndVersionNumber(ByVal FirmwareVersion As String, ByRef HardwareStrain As Double, ByRef VersionNumber As Double) As Boolean
  ' Expects exactly two dot-separated parts. For example, "2.241" gives strain 2 and version 241,
  ' while "2.241.1" or a string with no dot returns False. Val turns non-numeric parts into 0.
  Dim strBits() As String = Split(FirmwareVersion, ".")
  If strBits.Length = 2 Then
    HardwareStrain = Val(strBits(0))
    VersionNumber = Val(strBits(1))
    Return True
  Else
    Return False
  End If
End Function
Public Function FirmwareSupportsFixedFPV(ByVal FirmwareVersion As String) As Boolean
  Dim sngHardwareStrain, sngVersionNumber As Double
  If ExtractHardwareStrainAndVersionNumber(FirmwareVersion, sngHardwareStrain, sngVersionNumber) Then
    ' Both parts must meet the threshold. For example, "3.250" passes, while "1.300" and "2.240"
    ' fail.
    If sngHardwareStrain >= 2 And sngVersionNumber >= 241 Then Return True
  End If
  Return False
End Function
Public Function FirmwareSupportsNewZigBee(ByVal FirmwareVersion As String) As Boolean
  Dim sngHardwareStrain, sngVersionNumber As Double
  If ExtractHardwareStrainAndVersionNumber(FirmwareVersion, sngHardwareStrain, sngVersionNumber) Then
    ' Uses the same thresholds as FirmwareSupportsFixedFPV.
    If sngHardwareStrain >= 2 And sngVersionNumber >= 241 Then Return True
  End If
  Return False
End Function
Public Function FirmwareRequiresPressureUnitsCheck(ByVal FirmwareVersion As String) As Boolean
  Dim sngHardwareStrain, sngVersionNumber As Double
  If ExtractHardwareStrainAndVersionNumber(FirmwareVersion, sngHardwareStrain, sngVersionNumber) Then
    ' Only the version part is compared, so the hardware strain has no effect here.
    If sngVersionNumber <= VERSION_NUMBER_CHECK_PRESSURE_UNITS Then Return True
  End If
  Return False
End Function
'
' *** CALL WITHOUT PARAMETERS
Public Sub PaintZigBeeLinkQuality(Optional ByVal Value As Double = -1, Optional ByVal ValueTime As Date = Nothing, _
                                  Optional ByVal Applicable As Boolean = False, _
                                  Optional ByVal GraphicObj As Graphics = Nothing, Optional ByVal PictureBox As PictureBox = Nothing, _
                                  Optional ByRef ReturnedOpacity As Double = 0)
  '
  Static fInitialized As Boolean = False
  ' These statics keep their values across calls. After one call with a PictureBox and a value, a
  ' call with no arguments repaints the last value, faded by the time elapsed since it was
  ' recorded.
  Static sngOpacity As Double = 1.0
  '
  Static fApplicable As Boolean
  Static sngValue As Double
  Static datValueTime As Date
  '
  Static picPictureBox As PictureBox
  Static grfGraphicObj As Graphics
  Static intWidth, intHeight As Integer
  '
  If Not fInitialized Then
    fApplicable = False
    fInitialized = True
  End If
  '
  Dim grfPainter As Graphics = Nothing
  '
  If PictureBox IsNot Nothing Then
    ' One is subtracted so the boundary rectangle drawn at width and height stays inside the
    ' client area.
    intWidth = PictureBox.ClientSize.Width - 1
    intHeight = PictureBox.ClientSize.Height - 1
    picPictureBox = PictureBox
  ElseIf picPictureBox Is Nothing Then
    ' With no PictureBox passed and none stored from an earlier call, the routine leaves at this
    ' point when a debugger is attached.
    If Debugger.IsAttached Then Exit Sub
  End If
  '
  If GraphicObj IsNot Nothing Then
    grfPainter = GraphicObj
  Else
    '
    ' WORKAROUND FOR PAINTING UNDER WIN7 AND ABOVE, WHEN USING PICBOX.GRAPHICS WITHOUT AN EVENT HANDLER
    If grfGraphicObj Is Nothing Then grfGraphicObj = picPictureBox.CreateGraphics
    '
  End If
  ' A Graphics passed in by the caller, such as one from a Paint event, is used for this call
  ' only. Otherwise a cached Graphics created from the stored PictureBox is used.
  If grfPainter Is Nothing Then grfPainter = grfGraphicObj
  '
  With grfPainter
    .PageUnit = GraphicsUnit.Pixel
    .PageScale = 1.0!
  End With
  '
  Dim colBackground As Color = Color.White
  Dim colBorder As Color = Color.LightGray
  Dim Colors() As Color = {Color.Red, Color.Yellow, Color.Green}
  Dim x() As Integer = {3, 8, 15}
  Dim intMaximum As Integer = x(x.Length - 1)
  ' The bar is split into 15 equal segments. For example, a client width of 151 gives intWidth 150
  ' and segments 10 pixels wide.
  Dim sngWidthBar As Single = intWidth / intMaximum
  Dim Pen As New Pen(Color.Black, 1)
  Dim pt1 As New Point(0, 0)
  Dim pt2 As New Point(intWidth, intHeight)
  Dim rect1 As New Rectangle
  '
  On Error Resume Next
  '@@@-QUALITY
  '
  ' ARE WE DEALING WITH A NEW VALUE?
  If Value >= 0 Then
    '
    ' RECORD LINK QUALITY DATA
    sngValue = Value
    datValueTime = ValueTime
    fApplicable = Applicable
    '
    ' CALCULATE OPACITY SCALE BASED ON AMOUNT OF TIME SINCE LAST VALID RECORDING
    Dim sngSecondsElapsed As Double = Now.Subtract(datValueTime).TotalSeconds
    ' Opacity fades linearly from 1 to 0 over ten seconds after ValueTime. For example, a reading
    ' 4 seconds old gives 0.6, and one 10 or more seconds old gives 0.
    sngOpacity = 1 + (sngSecondsElapsed / 10 * -1)
    If sngOpacity < 0 Then sngOpacity = 0
    '
  End If
  '
  ' DRAW
  Dim intCount As Integer
  Dim intXNew, intXPrevious As Integer
  '
  pt1.Y = 1
  pt2.Y = intHeight - 1
  intXPrevious = 0
  '
  Dim clr As Color = Colors(0)
  Dim bsh As Brush = New SolidBrush(clr)
  '
  ' PAINT BOUNDARY
  grfPainter.DrawRectangle(Pen, New Rectangle(0, 0, intWidth, intHeight))
  '
  ' GET MARKER INDEX
  Dim intMarker As Integer = sngValue * intMaximum
  ' The value is scaled to a segment count and clamped to 0..15. For example, a value of 0.4 gives
  ' 6 filled segments.
  If intMarker > intMaximum Then intMarker = intMaximum
  If intMarker < 0 Then intMarker = 0
  '
  For intCount = 0 To intMaximum - 1
    '
    ' GET CLR
    If fApplicable Then
      '
      If intCount < intMarker Then
        ' x holds the upper segment bound of each colour band. Segments 0-2 are red, 3-7 yellow
        ' and 8-14 green, each blended from the border colour by the current opacity.
        For i As Integer = 0 To x.Length - 1
          If intCount < x(i) Then
            clr = ReturnTransitionColor(colBorder, Colors(i), sngOpacity)
            Exit For
          End If
        Next
      Else
        ' Segments at or beyond the marker are painted as empty background.
        clr = colBackground
      End If
      '
    Else
      '
      clr = colBorder
      '
    End If
    '
    If clr <> Colors(0) Then bsh.Dispose() : bsh = New SolidBrush(clr)
    '
    intXNew = CInt(sngWidthBar * (intCount + 1))
    ' Each segment's right edge is a rounded multiple of the segment width. With 10-pixel
    ' segments, segment 0 is filled from x=1 to x=9 and its divider is drawn at x=10.
    pt1.X = intXNew
    pt2.X = intXNew
    '
    ' PAINT BORDER
    grfPainter.DrawLine(Pen, pt1, pt2)
    '
    ' GET FILL RECTANGLE AREA
    rect1 = New Rectangle(intXPrevious + 1, 1, intXNew - intXPrevious - 1, intHeight - 1)
    '
    ' PAINT BACKGROUND
    grfPainter.FillRectangle(bsh, rect1)
    '
    intXPrevious = intXNew
    '
  Next
  '
  bsh.Dispose()
  Pen.Dispose()
  ' Hands the computed fade back to the caller. When no new value was given, this is the opacity
  ' from the last call.
  ReturnedOpacity = sngOpacity
  '
  On Error GoTo 0
  '@@@+QUALITY
  '
End Sub
'
'
Public Function DuplicationEnabled(Optional ByRef PathFolderDuplication As String = "") As Boolean
  Dim strValue As String
  ' A leading "!" in the stored folder marks duplication as switched off while keeping the folder
  ' path.
  strValue = SettingsSchedulerTextRecord.Value(FN_PATH_DUPLICATE_PROFILE, "")
  ' For example, "!D:\Copy" sets PathFolderDuplication to "D:\Copy" and returns False. An empty
  ' setting counts as enabled, but the result is still False because no folder is set.
  DuplicationEnabled = Not strValue.StartsWith("!")
  If Not DuplicationEnabled Then strValue = strValue.Substring(1)
  PathFolderDuplication = strValue
  '
  Return DuplicationEnabled And strValue <> ""
  '
End Function
Public Function SaveToDisk(ByVal Path As String, ByVal Data() As Byte, Optional ByRef ReturnedActualPath As String = "") As Boolean
  '
  ' THIS FUNCTION IS A SPECIAL VERSION OF SAVING DATA, THAT ATTEMPTS TO SAVE A FILE,
  ' AND IF FAILS BY POSSIBLY CREATING THE SPECIFIED DIRECTORY, OFFERS THE USER A CHANCE
  ' TO SAVE THE FILE ANYWHERE.
  '
  Dim strFilename As String
  Dim strPath As String
  Dim strFilenameSave As String
  Dim strPathSave As String
  Dim strFullPath As String = ""
  '
  Dim fDirectoryOK As Boolean
  Dim fDirectoryReady As Boolean = False
  Dim fError As Boolean = False
  Dim strError As String = ""
  Dim fErrorOnSave As Boolean = False
  Dim fSuccessOnSave As Boolean = False
  Dim fSafeSaveTried As Boolean = False
  '
  strFilename = IO.Path.GetFileName(Path)
  strPath = IO.Path.GetDirectoryName(Path)
  strFilenameSave = strFilename
  strPathSave = strPath
  ReturnedActualPath = ""
  '
  fDirectoryOK = True
  '
  Do
    ' Each pass first ensures the target directory exists, then writes the file. Success needs
    ' both no exception and the file being present afterwards.
    fSuccessOnSave = False
    strError = ""
    fDirectoryReady = True
    '
    ' CHECK PATH EXISTS; IF NOT CREATE
    If Not IO.Directory.Exists(strPath) Then
      Try
        IO.Directory.CreateDirectory(strPath)
      Catch ex As Exception
        strError = ex.Message.Trim({vbCr(0), vbLf(0)})
      End Try
    End If
    ' Directory creation can fail silently, so the directory's existence is checked again rather
    ' than relying only on the absence of an exception.
    fDirectoryReady = strError = "" And IO.Directory.Exists(strPath)
    If Not fDirectoryReady And strError = "" Then strError = "Directory not created for unknown reason"
    '
    If fDirectoryReady Then
      '
      ' GET FULL PATH
      Dim strPathFile As String = IO.Path.Combine(strPath, strFilename)
      '
      Try
        IO.File.WriteAllBytes(strPathFile, Data)
      Catch ex As Exception
        strError = ex.Message.Trim({vbCr(0), vbLf(0)})
      End Try
      fSuccessOnSave = strError = "" And IO.File.Exists(strPathFile)
      If Not fSuccessOnSave And strError = "" Then strError = "File not written for unknown reason"
      '
    End If
    '
    ' DETERMINE
    If Not fSuccessOnSave Then
      fError = True
      fErrorOnSave = True
      If ModeAutomaticOperation = EnumAutoOperationModeConstants.Manual Then
        MsgBox("Failed to save file: " & strFilename & vbCrLf & "to directory: " & strPath & vbCrLf & vbCrLf & strError & vbCrLf & vbCrLf & "Please choose a different location to try again", MsgBoxStyle.Exclamation)
        ' In manual mode the user is asked for a new location. If they pick one, the next pass
        ' retries there; if they cancel, the PathSafeSave fallback below is used.
        If GetFileForSaving(strFullPath, Path, "Save: " & strFilename) Then
          strFilename = IO.Path.GetFileName(strFullPath)
          strPath = IO.Path.GetDirectoryName(strFullPath)
          fErrorOnSave = False
        End If
      End If
      If fErrorOnSave Then
        ' Outside manual mode, one attempt in PathSafeSave is allowed, and a second failure ends
        ' the loop with False. In manual mode the loop continues until a save succeeds.
        If fSafeSaveTried AndAlso ModeAutomaticOperation <> EnumAutoOperationModeConstants.Manual Then Exit Do
        fSafeSaveTried = True
        strPath = PathSafeSave
        ' strFilename is passed by reference and receives a unique name, such as "data (1).csv",
        ' so an existing file in the fallback folder is not overwritten.
        strFullPath = ReturnUniqueFilePath(IO.Path.Combine(strPath, strFilenameSave), strFilename)
      End If
    Else
      ' Only a save that succeeded after an earlier failure is logged and reported to the user,
      ' because the file ended up somewhere other than where the caller asked.
      If fError Then
        Dim strLogEntry As String = "Saved file: [" & strFilenameSave & "] as: [" & strFilename & "] to: [" & strPath & "]"
        LogConsole.AddEntry(strLogEntry, "")
        AppMsgBox(strLogEntry & "." & vbCrLf & vbCrLf & "This message has been recorded into the log file. To view it later, select: [View->Console log] from the main menu.", MsgBoxStyle.Information, "")
      End If
    End If
    '
  Loop Until fSuccessOnSave
  '
  If fSuccessOnSave Then ReturnedActualPath = IO.Path.Combine(strPath, strFilename)
  Return fSuccessOnSave
  '
End Function
Public Function SaveRawDataToDisk(ByVal Filename As String) As Boolean
  '
End Function
Public Function SaveToDisk(ByVal Path As String, ByVal Data As String, Optional ByRef ReturnedActualPath As String = "") As Boolean
  '
  ' THIS FUNCTION IS A SPECIAL VERSION OF SAVING DATA, THAT ATTEMPTS TO SAVE A FILE,
  ' AND IF FAILS BY POSSIBLY CREATING THE SPECIFIED DIRECTORY, OFFERS THE USER A CHANCE
  ' TO SAVE THE FILE ANYWHERE.
  '
  ' CONVERT DATA TO BYTE ARRAY
  Dim byteData() As Byte = AscEncoding.GetBytes(Data)
  ' The text is encoded with AscEncoding and then handled by the byte overload, so both overloads
  ' share the same retry and fallback behaviour.
  Return SaveToDisk(Path, byteData, ReturnedActualPath)
  '
End Function
'
Public Function ReturnUniqueFilePath(ByVal PathFile As String, Optional ByRef UniqueFilename As String = "") As String
  '
  Dim strWorkingFilename As String
  Dim strWorkingExtension As String
  Dim strWorkingPath As String
  Dim strWorkingPathFile As String = ""
  ' Numbering starts at 1, and the unchanged path is tried before any numbered name.
  Dim intAttempt As Long = 1
  '
  strWorkingFilename = IO.Path.GetFileNameWithoutExtension(PathFile)
  strWorkingExtension = IO.Path.GetExtension(PathFile)
  strWorkingPath = IO.Path.GetDirectoryName(PathFile)
  UniqueFilename = IO.Path.GetFileName(PathFile)
  '
  '
  Do
    ' The first pass tests PathFile as given. Later passes add " (n)" before the extension. For
    ' example, if "log.txt" exists, "log (1).txt" and then "log (2).txt" are tried until a free
    ' name is found.
    If strWorkingPathFile = "" Then
      strWorkingPathFile = PathFile
    Else
      UniqueFilename = strWorkingFilename & " (" & intAttempt & ")" & strWorkingExtension
      strWorkingPathFile = IO.Path.Combine(strWorkingPath, UniqueFilename)
      intAttempt += 1
    End If
  Loop Until Not IO.File.Exists(strWorkingPathFile)
  '
  Return strWorkingPathFile
  '
End Function
'
Public Function IsSiteNode(ByVal n As TreeNode) As Boolean
  ' Walks up through the ancestors, so a node counts as a site node if it or any parent has the
  ' sites key as its name, ignoring case.
  Do Until n Is Nothing
    If n.Name.ToLower = KEY_NAV_SITES Then Return True
    n = n.Parent
  Loop
  Return False
End Function
Public Function ReturnSitePath(ByVal Node As TreeNode, Optional ReturnRelativePath As Boolean = False) As String
  '
  Dim strPath As String = ""
  Try
    ' A Nothing node leaves strPath empty, and an empty path takes the Return "" branch below.
    strPath = Node.FullPath
  Catch
  End Try
  '
  ' GET ROOT OF PATH
  If strPath = STR_NODE_NAME_SITES Then
    ' The sites root itself maps to an empty relative path, or to PathSites followed by a
    ' backslash.
    strPath = ""
  ElseIf strPath.StartsWith(STR_NODE_NAME_SITES) Then
    ' The root name and the separator after it are removed. For example, a full path of the root
    ' name followed by \North\Unit1 becomes North\Unit1.
    strPath = strPath.Substring(STR_NODE_NAME_SITES.Length + 1)
  Else
    ' Nodes outside the sites branch give an empty string.
    Return ""
  End If
  '
  ' GET FULL PATH
  If Not ReturnRelativePath Then strPath = PathSites & "\" & strPath
  '
  Return strPath
  '
  '
End Function
Public Function SplitStrict(ByVal Text As String, Optional ByVal Delimiter As String = ",") As String()
  Dim lstBreak() As String = {}
  ' Split of an empty string gives one empty element, so Nothing or "" is handled separately and
  ' returns a zero-length array.
  If Text IsNot Nothing AndAlso Text <> "" Then lstBreak = Split(Text, Delimiter)
  Return lstBreak
End Function
'
Public Sub ExpandNavigationNode(ByVal KeyNavigation As String)
  Dim n As TreeNode = ReturnTreeNodeByKey(frmMain.tvNavigate.Nodes, KeyNavigation)
  n.Expand()
End Sub
Public Sub Ding()
  Beep()
End Sub
Public Function ReturnEnabledTraceback(ByVal firstControl As Control) As String
  Dim ctl As Control = firstControl
  Dim lstText() As String = {}
  '
  On Error Resume Next
  '
  While ctl IsNot Nothing
    ' Each entry takes the form Name[True] or Name[False]. Controls without a name are shown by
    ' their type name in angle brackets.
    Dim strName As String = ctl.Name
    If strName = "" Then strName = "<" & TypeName(ctl) & ">"
    strName = strName & "[" & ctl.Enabled & "]"
    ' If reading a control's properties fails under Resume Next, the walk stops, and the entries
    ' gathered so far are returned.
    If Err.Number <> 0 Then
      Err.Clear()
      Exit While
    End If
    AppendText(lstText, strName, True)
    ' The trace runs from the starting control up through its parents to the top-level container,
    ' and the entries are joined with commas.
    ctl = ctl.Parent
  End While
  '
  On Error GoTo 0
  '
  Return Join(lstText, ",")
  '
End Function
Public Sub EnforceMinimumTimeout(ByRef Timeout As Single)
  ' Raises the timeout to MinimumTimeout if it is below it; values already at or above it are left
  ' unchanged.
  If Timeout < MinimumTimeout Then Timeout = MinimumTimeout
End Sub
Public Sub EnforceMinimumTimeout(ByRef Timeout As Double)
  If Timeout < MinimumTimeout Then Timeout = MinimumTimeout
End Sub
Public Function TrimEndChars(ByVal Text As String, ByVal NumChars As Integer) As String
  ' For example, ("abcdef", 2) gives "abcd". If NumChars is equal to or greater than the length,
  ' the result is "".
  If NumChars < Text.Length Then Return Left(Text, Text.Length - NumChars) Else Return ""
End Function

Public Sub DumpStackTrace(Optional ByVal Path As String = "")
  '---------------------------------------------------------------------------=
  ' View details about a crash in the environment (usually a crash handler)
  ' and write to file and console.
  '---------------------------------------------------------------------------=
  '
  If Path = "" Then
    ' By default the file goes next to the executable, with a timestamped name so that repeated
    ' dumps do not overwrite each other.
    Path = IO.Path.GetDirectoryName(Application.ExecutablePath) & "\" & _
           "StackTrace_" & Format(Now, "yyyyMMdd_HHmmss") & EXT_TEMPLATE
  End If
  '
  Dim strStackTraceText As String
  Try
    ' Passing True asks for file and line details where debug symbols are available.
    Dim st As StackTrace = New StackTrace(True)
    strStackTraceText = st.ToString  ' v.long!
  Catch ex As Exception
    strStackTraceText = "Failed to get stack trace"
  End Try
  '
  Try
    ' Writing is attempted even when the trace failed, so the fallback message is saved instead.
    ' Success or failure is reported to the console.
    IO.File.WriteAllText(Path, strStackTraceText)
    OutputConsoleMessage("Stack trace saved to file: " & Path, False, True)
  Catch ex As Exception
    OutputConsoleMessage("Failed to create stack trace to: " & Path, False, True)
  End Try
  '
End Sub
Public Function ContainsFiles(ByVal PathFolder As String, Optional ByVal CheckSubFolders As Boolean = False) As Boolean
  Dim fFilesFound As Boolean = False
  If IO.Directory.Exists(PathFolder) Then
    ' Files directly in the folder are checked first. Subfolders are searched only when there are
    ' none and CheckSubFolders is set.
    If IO.Directory.GetFiles(PathFolder).Length > 0 Then
      fFilesFound = True
    ElseIf CheckSubFolders Then
      For Each PathFolderSub As String In IO.Directory.GetDirectories(PathFolder)
        ' The recursion passes True, so nested folders at any depth are searched, and the search
        ' stops at the first folder that holds a file.
        If ContainsFiles(PathFolderSub, True) Then
          fFilesFound = True
          Exit For
        End If
      Next
    End If
  End If
  Return fFilesFound
End Function
Public Function ReturnElement(Of T)(ByVal Index As Integer, ByVal SomeArray() As T, ByVal InvalidIndexValue As T) As T
  ' Any index outside 0 to Length - 1, including a negative one, returns the caller's fallback
  ' value instead of throwing.
  If Index >= 0 And Index < SomeArray.Length Then Return SomeArray(Index) Else Return InvalidIndexValue
End Function
Public Function ReturnAppVersionText(Optional ByVal prefix As String = "v", Optional ByVal IncludeBuild As Boolean = True, Optional ByVal IncludeRevision As Boolean = False) As String
  ' For example, an APP_VERSION of 1.5 formats as "1.50", giving "v1.50" plus ".build" when
  ' IncludeBuild is set. The revision is added only when the build is also included.
  Dim strText As String = prefix & Format(APP_VERSION, "0.00#") & IIf(IncludeBuild, "." & AssemblyVersion.Build, "")
  If IncludeBuild And IncludeRevision Then strText &= "." & AssemblyVersion.Revision
  Return strText
End Function
Public Function ReturnFirmwareVersionText() As String
  Return "v" & 255.ToString
End Function
'
Public Function IsArraysIdentical(ByRef SomeArray1() As CMD845, ByRef SomeArray2() As CMD845) As Boolean
  ' The arrays are converted to Byte arrays and compared by the byte overload.
  Return IsArraysIdentical(CType(SomeArray1, Byte()), CType(SomeArray2, Byte()))
End Function
Public Function IsArraysIdentical(ByRef SomeArray1() As Byte, ByRef SomeArray2() As Byte) As Boolean
  ' Arrays of different lengths are never identical. Equal-length arrays are compared element by
  ' element, stopping at the first difference.
  If SomeArray1.Length = SomeArray2.Length Then
    For pos As Integer = 0 To SomeArray1.Length - 1
      If SomeArray1(pos) <> SomeArray2(pos) Then Return False
    Next
    Return True
  Else
    Return False
  End If
End Function
Public Function ConvertStringToDouble(ByVal text As String, ByRef value As Double, Optional ByVal ErrorMessageTemplate As String = "", Optional ByRef ErrorMessage As String = "") As Boolean
  Try
    ' CDbl follows the current culture's number format. On success any earlier ErrorMessage is
    ' cleared.
    value = CDbl(text)
    ErrorMessage = ""
    Return True
  Catch ex As Exception
    ' The template's {0} is replaced with the text that failed to convert. Without a template, a
    ' default message is used.
    If ErrorMessageTemplate <> "" Then ErrorMessage = String.Format(ErrorMessageTemplate, text) Else ErrorMessage = String.Format("Value '{0}' cannot be converted to a double", text)
  End Try
  Return False
End Function
End Module
