' Previews a report by applying a chosen template file to data extracted from a chosen source data
' file. Load restores both paths from settings, then UpdateControls checks that both files exist
' and sets control visibility and the timer, ResizeControls lays out the form, and
' UpdateFilesToCheckForModification lists the existing files for the timer to watch. On each tick,
' the last-write times of those files are compared and GenerateReportPreview is rerun when one has
' changed. ExtractSourceData keeps the longest run of consecutive lines with equal comma counts as
' the data block. GlobalData holds the flags shared by these handlers, and FormClosing writes
' pending settings.
Imports System.IO
Imports VALRETEC.modGlobal
Imports VALRETEC.modReport

Public Class frmTemplateReportManager
  ''' <summary>
  ''' A watched file and the write time last seen for it; DateLastModified = Nothing means not yet
  ''' seen, so the next tick counts the file as modified.
  ''' </summary>
  Structure StructFileChangeData
    Dim Path As String
    Dim DateLastModified As Date
  End Structure

  Structure StructSourceDataLine
    Dim CountCommas As Int32
  End Structure

  Structure StructTemplateFileControls
    Dim Label As Label
    Dim ComboBox As ComboBox
  End Structure

  Structure StructTemplateReportManagerGlobalData
    Dim FilesToCheckForModification() As StructFileChangeData
    ''' <summary>
    ''' Toggled by btnPreviewShowHide_Click; ResizeControls only lays out controls while this is
    ''' True.
    ''' </summary>
    Dim PreviewVisible As Boolean
    Dim MinSizeSet As Boolean
    Dim PreviewSourceDataFileSelected As Boolean
    Dim PreviewTemplateFileSelected As Boolean
    ''' <summary>
    ''' Set by UpdateControls, True only when both the source data file and the template file exist.
    ''' </summary>
    Dim PreviewSetup As Boolean
    Dim TemplateFileControls() As StructTemplateFileControls
    Dim SaveTemplateSettings As Boolean
    ''' <summary>
    ''' Form height restored when the preview is shown again; btnPreviewShowHide_Click captures it
    ''' before hiding.
    ''' </summary>
    Dim PrevPreviewFormHeight As Int32
    ''' <summary>
    ''' Set at the start of FormClosing so that later handlers never re-enable tmrMain.
    ''' </summary>
    Dim Closing As Boolean
  End Structure


  Private GlobalData As New StructTemplateReportManagerGlobalData

  ''' <summary>
  ''' Evaluated at field initialisation, before Load; half the difference between outer and client
  ''' width gives one side border.
  ''' </summary>
  Dim MARGIN_FORM As Int32 = (Me.Width - Me.ClientRectangle.Width) \ 2   'Border thickness only
  Dim VDIFF_FORM_TO_CLIENT_RECT As Int32 = (Me.Height - Me.ClientRectangle.Height)   'Taskbar and border thickness height only
  Dim VDIFF_FORM_REPORT_PREVIEW As Int32 'Used to separate preview height from list box height
  Dim MIN_FORM_WIDTH_PREVIEW_HIDDEN As Int32
  Dim MIN_FORM_WIDTH_PREVIEW_VISIBLE As Int32
  Dim MIN_FORM_HEIGHT As Int32

  Private Sub frmTemplateReportManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    VDIFF_FORM_REPORT_PREVIEW = Me.Height - gbReportPreview.Height

    ' Group box width plus its left offset and the border on each side, e.g. width 600, left 10,
    ' margin 8 gives 636.
    MIN_FORM_WIDTH_PREVIEW_VISIBLE = gbReportPreview.Width + 2 * (gbReportPreview.Left + MARGIN_FORM)
    ' Reaches down to the bottom of the help label inside the group box, then adds the borders and
    ' the non-client height.
    MIN_FORM_HEIGHT = gbReportPreview.Top + lbHelpPreview.Top + lbHelpPreview.Height + 2 * MARGIN_FORM + VDIFF_FORM_TO_CLIENT_RECT + 1

    With GlobalData
      .Closing = False
      ' ReDim to -1 gives empty arrays, so Length is 0 and the loops over them run zero times
      ' instead of failing on Nothing.
      ReDim .FilesToCheckForModification(-1)
      .PreviewVisible = True
      .MinSizeSet = False
      .PrevPreviewFormHeight = MIN_FORM_HEIGHT + 150
      .SaveTemplateSettings = True
      ReDim .TemplateFileControls(-1)
    End With


    Dim Path As String
    ' Setting Text raises TextChanged, which already rebuilds the watched file list; the Tag holds
    ' the same base folder GenerateReportPreview uses to resolve this path.
    txtPathSourceData.Text = SettingsTextRecords.Value("PATHTSTSRCDATA", "")
    txtPathSourceData.Tag = frmMain.PathAppData

    txtPathTemplate.Text = SettingsTextRecords.Value("PATHTSTTEMPLATE", "")
    txtPathTemplate.Tag = PathTemplates
    ' AUTOREFRESH defaults to "1"; if this changes the box's state, chkAutoRefresh_CheckedChanged
    ' runs and marks the settings to be saved.
    chkAutoRefresh.Checked = (SettingsTextRecords.Value("AUTOREFRESH", "1") = "1")
    ' UpdateControls must run first because ResizeControls picks the form height from
    ' PreviewSetup.
    UpdateControls()
    ResizeControls()
    UpdateFilesToCheckForModification()

    Path = Trim(SettingsSchedulerTextRecord.Value("PATHDUPPROFILE", ""))
  End Sub


  Private Sub txtReportOutput_DoubleClick(sender As Object, e As EventArgs) Handles txtReportOutput.DoubleClick
    GenerateReportPreview()
  End Sub

  ''' <summary>
  ''' Any failure leaves an editable red message in the output box; success shows the report in
  ''' black and makes the box read-only.
  ''' </summary>
  Public Sub GenerateReportPreview()
    Dim PathSourceData As String = ReturnPathAbsolute(frmMain.PathAppData, txtPathSourceData.Text)
    Dim PathTemplate As String = ReturnPathAbsolute(PathTemplates, txtPathTemplate.Text)
    Dim SourceData As String = ""

    Dim TemplateData As New StructReportTemplateData
    Dim ErrorMessage As String = ""

    Dim ReportText As String = ""
    Dim ErrorFound As Boolean = True
    Dim MaxLines As Int32 = 100

    ' A MaxLines of 0 removes the line limit in ExtractSourceData.
    If chkFullReport.Checked Then MaxLines = 0
    If ExtractSourceData(PathSourceData, SourceData, ErrorMessage, MaxLines) Then
      If IO.File.Exists(PathTemplate) Then
        If LoadReportTemplateData(PathTemplate, TemplateData, ErrorMessage, ";", "") Then
          TemplateData.SubstituteValues = ReturnReportSubstitutionValues(1)
          GetReportText(ReportText, SourceData, TemplateData, ErrorMessage)
          ' Failure from GetReportText is detected only through ErrorMessage, not a return value.
          If ErrorMessage.Length > 0 Then
            ReportText = "ERROR: While generating report:" & vbCrLf & ErrorMessage
          Else
            ErrorFound = False
          End If
        Else
          ReportText = "ERROR: While loading report template:" & vbCrLf & ErrorMessage
        End If
      Else
        ReportText = "ATTENTION: Please select a valid template file."
        txtPathTemplate.Focus()
      End If
    Else
      ReportText = "ERROR: Could not establish source data:" & vbCrLf & ErrorMessage
      txtPathSourceData.Focus()
    End If
    txtReportOutput.ReadOnly = Not ErrorFound
    txtReportOutput.ForeColor = IIf(ErrorFound, Color.Red, Color.Black)
    txtReportOutput.Text = ReportText
  End Sub

  Public Function ExtractSourceData(Path As String, ByRef SourceData As String, Optional ByRef ErrorMessage As String = "", Optional MaxLines As Int32 = 100) As Boolean
    'On input, Path: Full or relative path to source data file
    'On output, SourceData: lines of most probably relevant source data (with most significant commas)
    '           Function result: True if success, False if error.
    Dim Contents(-1) As String
    Dim LineData(-1) As Int32
    Dim Index As Int32
    Dim CountLastCommas As Int32 = 0
    Dim CountSameCommas As Int32 = 0
    Dim IndexMaxCount As Int32 = 0
    Dim MaxCount As Int32 = 0
    Dim IndexStart As Int32 'Not checked with Index.  Used so we can include if needed additional metadata lines before actual history data.
    Dim IndexEnd As Int32 'Needs to be checked with index - will always be higher than IndexStart by at least one line.

    ErrorMessage = ""
    SourceData = ""
    If File.Exists(Path) Then
      Try
        ' If reading fails, Contents stays empty and only ErrorMessage is set, so no extraction is
        ' attempted.
        Contents = File.ReadAllLines(Path, AscEncoding)
      Catch ex As Exception
        ErrorMessage = "Could not open source file:" & Path & vbCrLf & "Make sure file is not opened by another application"
      End Try
      If Contents.Length > 0 And ErrorMessage.Length = 0 Then
        ' Only the first MaxLines lines are considered, so the chosen block can come from that
        ' part alone.
        If Contents.Length > MaxLines And MaxLines > 0 Then ReDim Preserve Contents(MaxLines - 1)
        ReDim Preserve LineData(Contents.Length - 1)

        For Index = 0 To Contents.Length - 1
          LineData(Index) = ReturnNumberOfOccurrencesInText(Contents(Index), ",")
        Next

        For Index = 0 To LineData.Length - 1
          If LineData(Index) = CountLastCommas Then
            CountSameCommas += 1
          Else
            CountSameCommas = 1
            CountLastCommas = LineData(Index)
          End If
          ' Strict greater-than means a later run of equal length does not replace an earlier one.
          If CountSameCommas > MaxCount Then
            MaxCount = CountSameCommas
            IndexMaxCount = Index
          End If
        Next

        IndexEnd = IndexMaxCount
        ' First line of the run, e.g. IndexEnd 4 with MaxCount 3 gives 2.
        IndexStart = IndexEnd - (MaxCount - 1)
        If IndexStart > -1 And IndexEnd < Contents.Length Then
          SourceData = Contents(IndexStart)
          For Index = IndexStart + 1 To IndexEnd
            SourceData &= vbCrLf & Contents(Index)
          Next
        End If
      End If
    Else
      ErrorMessage = "File not found [" & Path & "]"
    End If
    ' Blank lines around the block are dropped; a block of only whitespace becomes empty and is
    ' reported as "No data found."
    SourceData = Trim(SourceData)
    If SourceData.Length = 0 And ErrorMessage.Length = 0 Then
      ErrorMessage = "No data found."
    End If
    ExtractSourceData = (ErrorMessage.Length = 0)
  End Function


  ''' <summary>
  ''' Counts non-overlapping matches by resuming the search just past each match, e.g. "a,,b," with
  ''' "," gives 3; empty Text gives 0.
  ''' </summary>
  Private Function ReturnNumberOfOccurrencesInText(Text As String, SoughtText As String) As Int32
    Dim CountOccurences As Int32 = 0
    Dim IndexStart As Int32 = 0
    Dim IndexOccurrence As Int32
    While IndexStart < Text.Length
      IndexOccurrence = Text.IndexOf(SoughtText, IndexStart)
      If IndexOccurrence > -1 Then
        CountOccurences += 1
        IndexStart = IndexOccurrence + SoughtText.Length
      Else
        Exit While
      End If
    End While
    Return CountOccurences
  End Function

  ''' <summary>
  ''' Uses the default 100-line limit and shows the path relative to PathRoot in the title.
  ''' </summary>
  Private Sub btnPreviewSourceData_Click(sender As Object, e As EventArgs) Handles btnPreviewSourceData.Click
    Dim SourceData As String = ""
    Dim ErrorMessage As String = ""
    Dim PathAbsoluteSourceData As String = ReturnPathAbsolute(PathRoot, txtPathSourceData.Text)
    Dim PathRelativeSourceData As String = ReturnPathRelative(PathRoot, txtPathSourceData.Text)
    If ExtractSourceData(PathAbsoluteSourceData, SourceData, ErrorMessage) Then
      MsgBox(SourceData, , "Data extracted from: [" & PathRelativeSourceData & "]")
    Else
      AppMsgBox("Could not preview source data:" & vbCrLf & ErrorMessage, MsgBoxStyle.Critical, "")
    End If

  End Sub

  Private Sub btnBrowseSourceData_Click(sender As Object, e As EventArgs) Handles btnBrowseSourceData.Click
    ' On a confirmed choice the path is stored in settings, the controls and layout are refreshed,
    ' and boolSaveSettings makes FormClosing write the settings file.
    If BrowseFilesForTextBox(txtPathSourceData, "Select file for extracting source data:") Then
      SettingsTextRecords.SetValue("PATHTSTSRCDATA", txtPathSourceData.Text, "")
      UpdateControls(True)
      boolSaveSettings = True
    End If
  End Sub

  Private Sub btnBrowseTemplate_Click(sender As Object, e As EventArgs) Handles btnBrowseTemplate.Click
    If BrowseFilesForTextBox(txtPathTemplate, "Select file for report template:") Then
      SettingsTextRecords.SetValue("PATHTSTTEMPLATE", txtPathTemplate.Text, "")
      UpdateControls(True)
      boolSaveSettings = True
    End If
  End Sub

  ''' <summary>
  ''' Closing is set first so no handler re-enables the timer while the form shuts down.
  ''' </summary>
  Private Sub frmTemplateReportManager_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

    Dim Index As Int32
    Dim Ctext As CTextRecord
    Dim TemplatePath As String
    With GlobalData
      .Closing = True
      If .SaveTemplateSettings Then
        For Index = 0 To .TemplateFileControls.Length - 1
          TemplatePath = .TemplateFileControls(Index).ComboBox.Text
          If TemplatePath = "<none>" Then
            TemplatePath = ""
          Else
            TemplatePath &= ".txt"
          End If
          Ctext = .TemplateFileControls(Index).ComboBox.Tag
          Ctext.SetValue("PATHTMPLTPROFILE", TemplatePath, "")
          ' Device types are rewritten only if storing the path actually changed a record.
          If Ctext.IsDirty Then boolSaveDeviceTypes = True
        Next
      End If
    End With
    If boolSaveSettings Then SaveSettingsToFile()
    If boolSaveDeviceTypes Then DeviceTypeRecords.SaveFile(PathDeviceTypes, False)

  End Sub

  Private Sub btnOpenTemplate_Click(sender As Object, e As EventArgs) Handles btnOpenTemplate.Click
    Dim Path As String = ReturnPathTextBox(txtPathTemplate, True)
    ' A False result from OpenTextEditor is reported as the file not being found.
    If Not OpenTextEditor(Path, False) Then
      AppMsgBox("Template file not found: " & vbCrLf & Path, MsgBoxStyle.Exclamation, "")
      txtPathTemplate.Focus()
    End If
  End Sub

  Private Sub btnOpenSourceData_Click(sender As Object, e As EventArgs) Handles btnOpenSourceData.Click
    Dim Path As String = ReturnPathTextBox(txtPathSourceData, True)
    If Not OpenTextEditor(Path, False) Then
      AppMsgBox("Source data file not found: " & vbCrLf & Path, MsgBoxStyle.Exclamation, "")
      txtPathSourceData.Focus()
    End If


  End Sub

  ''' <summary>
  ''' Rebuilds the list from scratch with existing files only; each entry starts with no write time,
  ''' so the next tick regenerates the preview for a newly chosen path.
  ''' </summary>
  Private Sub UpdateFilesToCheckForModification()
    Dim Path As String
    Dim Paths() As String = {ReturnPathTextBox(txtPathSourceData, True), ReturnPathTextBox(txtPathTemplate, True)}

    With GlobalData
      ReDim .FilesToCheckForModification(-1)

      For Each Path In Paths
        If File.Exists(Path) Then
          ' Grows the array by one slot, keeping the existing entries.
          ReDim Preserve .FilesToCheckForModification(.FilesToCheckForModification.Length)
          With .FilesToCheckForModification(.FilesToCheckForModification.Length - 1)
            .Path = Path
            .DateLastModified = Nothing
          End With
        End If
      Next
    End With
  End Sub

  Public ReadOnly Property PathRoot As String
    Get
      Return frmMain.PathAppData
    End Get
  End Property

  Private Sub chkAutoRefresh_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoRefresh.CheckedChanged
    SettingsTextRecords.SetValue("AUTOREFRESH", IIf(chkAutoRefresh.Checked, "1", "0"), "")
    ' Unlike UpdateControls, this does not check PreviewSetup.
    tmrMain.Enabled = (chkAutoRefresh.Checked And Not GlobalData.Closing)
    lbPreviewOutput.Text = IIf(chkAutoRefresh.Checked, "Output", "Output - double click inside window to refresh")
    boolSaveSettings = True
  End Sub

  ''' <summary>
  ''' The static Busy flag keeps a tick from running while a previous one is still generating the
  ''' preview.
  ''' </summary>
  Private Sub tmrMain_Tick(sender As Object, e As EventArgs) Handles tmrMain.Tick
    Static Busy As Boolean = False
    Dim Index As Int32
    Dim TimeModified As DateTime
    Dim Modified As Boolean = False

    If Not Busy Then
      Busy = True
      ' Polling pauses while either path box has focus, so a half-typed path does not trigger a
      ' refresh.
      If Not (txtPathSourceData.Focused Or txtPathTemplate.Focused) Then
        With GlobalData
          For Index = 0 To .FilesToCheckForModification.Length - 1
            With .FilesToCheckForModification(Index)
              Try
                TimeModified = File.GetLastWriteTime(.Path)
                ' Once one file is found modified, the remaining files are still visited so their
                ' stored times are updated and the next tick does not fire again.
                If Not Modified Then
                  ' For a Date, Nothing compares as the minimum date, so this tests whether the
                  ' file has been seen before.
                  If .DateLastModified <> Nothing Then
                    Modified = (TimeModified > .DateLastModified)
                  Else
                    Modified = True
                  End If
                End If
                .DateLastModified = TimeModified
              Catch ex As Exception
                'Ignore
              End Try
            End With
          Next
        End With
      End If


      If Modified Then
        GenerateReportPreview()
      End If
      Busy = False
    End If

  End Sub

  ''' <summary>
  ''' Handles both path boxes, revalidating them after manual typing.
  ''' </summary>
  Private Sub txtPathSourceData_LostFocus(sender As Object, e As EventArgs) Handles txtPathSourceData.LostFocus, txtPathTemplate.LostFocus
    UpdateControls(True)
  End Sub

  ''' <summary>
  ''' Each keystroke resets the watched list; the focus check in tmrMain_Tick delays the refresh
  ''' until the box is left.
  ''' </summary>
  Private Sub txtPathSourceData_TextChanged(sender As Object, e As EventArgs) Handles txtPathSourceData.TextChanged
    UpdateFilesToCheckForModification()
  End Sub

  Private Sub txtPathTemplate_TextChanged(sender As Object, e As EventArgs) Handles txtPathTemplate.TextChanged
    UpdateFilesToCheckForModification()
  End Sub

  Private Sub frmTemplateReportManager_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    ResizeControls()
  End Sub


  ''' <summary>
  ''' Does nothing while the preview is hidden. Without PreviewSetup the form collapses to
  ''' MIN_FORM_HEIGHT; with it the height is the requested one, or the current one if larger, but at
  ''' least MIN_FORM_HEIGHT + 100. E.g. minimum 300 and current 350 give 400; current 500 stays 500.
  ''' </summary>
  Public Sub ResizeControls(Optional RequestedFormHeight As Int32 = 0)
    Static Busy As Boolean = False
    Dim NewWidth As Int32
    Dim NewHeight As Int32
    Dim TempHeight As Int32
    NewWidth = Me.Width
    NewHeight = Me.Height
    TempHeight = MIN_FORM_HEIGHT + 100

    ' Setting Width and Height raises Resize, which calls back here; Busy stops that recursion.
    If Not Busy Then
      Busy = True

      'New height
      If NewHeight < MIN_FORM_HEIGHT Then NewHeight = MIN_FORM_HEIGHT

      With GlobalData
        If .PreviewVisible Then
          If Not .MinSizeSet Then
            'Set minimum
            Me.MinimumSize = New Size(MIN_FORM_WIDTH_PREVIEW_VISIBLE, MIN_FORM_HEIGHT)
            .MinSizeSet = True
          End If
          If NewWidth < MIN_FORM_WIDTH_PREVIEW_VISIBLE Then NewWidth = MIN_FORM_WIDTH_PREVIEW_VISIBLE
          Me.Width = NewWidth

          If Not .PreviewSetup Then
            NewHeight = MIN_FORM_HEIGHT
          Else
            If RequestedFormHeight <> 0 Then NewHeight = RequestedFormHeight
            If .PreviewSetup And NewHeight < TempHeight Then NewHeight = TempHeight
            If Me.Height > NewHeight Then NewHeight = Me.Height
          End If

          Me.Height = NewHeight

          With gbReportPreview
            .Visible = True
            ' The group box fills the client area, keeping its left offset as the margin on both
            ' sides and at the bottom.
            .Width = Me.ClientRectangle.Width - 2 * .Left
            .Height = Me.ClientRectangle.Height - .Top - .Left
          End With

          With txtReportOutput
            .Width = gbReportPreview.Width - 2 * .Left
            .Height = gbReportPreview.Height - .Top - .Left
          End With
        End If
      End With
      Busy = False
    End If
  End Sub

  Private Sub ListView_GotFocus(sender As Object, e As EventArgs)
    Dim ctrl As ListView = sender
    ' A focused list shows its selected items in its own back colour, and an unfocused one in
    ' colorBackgroundSelectedItem.
    Call SetListViewSelectedItemsBackcolor(ctrl, ctrl.BackColor, False)
  End Sub

  Private Sub ListView_LostFocus(sender As Object, e As EventArgs)
    Dim ctrl As ListView = sender
    Call SetListViewSelectedItemsBackcolor(ctrl, colorBackgroundSelectedItem, False)
  End Sub

  Private Sub btnPreviewShowHide_Click(sender As Object, e As EventArgs)
    With GlobalData
      ' The height is remembered only when the set-up preview is about to be hidden, so showing it
      ' again restores that height.
      If .PreviewVisible And .PreviewSetup Then .PrevPreviewFormHeight = Me.Height
      .PreviewVisible = Not .PreviewVisible
      UpdateControls()
      ResizeControls(.PrevPreviewFormHeight)
    End With
  End Sub

  Private Sub lbHelpPreview_Click(sender As Object, e As EventArgs) Handles lbHelpPreview.Click
    With GlobalData
      ' Opens whichever browse dialog is still needed, source data first, matching the order of
      ' the help text.
      If Not btnOpenSourceData.Enabled Then
        btnBrowseSourceData.PerformClick()
      ElseIf Not btnOpenTemplate.Enabled Then
        btnBrowseTemplate.PerformClick()
      End If
    End With
  End Sub

  Private Sub UpdateControls(Optional AutoResizeControls As Boolean = False)
    Dim PathSourceData As String = ReturnPathTextBox(txtPathSourceData, True)
    Dim PathTemplate As String = ReturnPathTextBox(txtPathTemplate, True)

    With GlobalData
      .PreviewSourceDataFileSelected = File.Exists(PathSourceData)
      .PreviewTemplateFileSelected = File.Exists(PathTemplate)
      .PreviewSetup = False
      ' The help text names the first missing file, checking the source data file before the
      ' template.
      If Not .PreviewSourceDataFileSelected Then
        lbHelpPreview.Text = "Specify a 'Source Data' file containing the raw data received from a device when no template is used."
      ElseIf Not .PreviewTemplateFileSelected Then
        lbHelpPreview.Text = "Specify a 'Template' file to preview how the report will look when processing the 'source data' file."
      Else
        .PreviewSetup = True
        lbHelpPreview.Text = ""
      End If
      btnOpenSourceData.Enabled = .PreviewSourceDataFileSelected
      btnPreviewSourceData.Enabled = .PreviewSourceDataFileSelected
      btnOpenTemplate.Enabled = .PreviewTemplateFileSelected
      lbHelpPreview.Visible = Not .PreviewSetup
      lbPreviewOutput.Visible = .PreviewSetup
      chkAutoRefresh.Visible = .PreviewSetup
      chkFullReport.Visible = .PreviewSetup
      ' The timer runs only when both files exist, auto-refresh is on and the form is not closing.
      tmrMain.Enabled = (.PreviewSetup And chkAutoRefresh.Checked And Not .Closing)
      txtReportOutput.Visible = .PreviewSetup
      ' Optional because Load calls ResizeControls itself right after.
      If AutoResizeControls Then ResizeControls()
    End With
  End Sub

  ''' <summary>
  ''' Switches between the 100-line limit and the full file and regenerates at once.
  ''' </summary>
  Private Sub chkFullReport_CheckedChanged(sender As Object, e As EventArgs) Handles chkFullReport.CheckedChanged
    GenerateReportPreview()
  End Sub
End Class
