Imports System.IO
Imports System.Windows.Forms
Module modConfiguration

  'Populates product format path controls from the template files
  Public Sub PopulateTemplatePathControls()
    With frmMain
      ' The Tag holds the device code used to find the matching device record by its CODE field.
      .cbProfileFormat845.Tag = "845"
      .cbProfileFormat846.Tag = "846"
      .cbProfileFormat3000.Tag = "3000"
      ' Both arrays must keep the same order, because the same index pairs a label with its
      ' combo box.
      Dim lbControls() As Label = New Label() {.lbProfileTemplate845, .lbProfileTemplate846, .lbProfileTemplate3000}
      Dim cbControls() As ComboBox = New ComboBox() {.cbProfileFormat845, .cbProfileFormat846, .cbProfileFormat3000}
      Dim cbThis As ComboBox
      Dim TemplatePaths() As String
      TemplatePaths = ReturnTemplatePaths(True, "")
      Dim PathDefault As String = ""
      Dim Index As Integer
      Dim dtrDevice As CTextRecord = DeviceTypeRecords
      Dim strDeviceCode As String

      'Fill controls
      For Index = 0 To cbControls.Length - 1
        cbThis = cbControls(Index)
        strDeviceCode = cbThis.Tag
        dtrDevice = CTextRecord.Find(DeviceTypeRecords, "CODE", strDeviceCode, False, False, CompareMethod.Binary)
        ' Controls for a code with no device record are left empty and unchanged.
        If dtrDevice IsNot Nothing Then
          PathDefault = ""
          ' Every code listed here gets "PRO format", which is saved to the record before the
          ' list is filled.
          If strDeviceCode = "845" Or strDeviceCode = "846" Or strDeviceCode = "3000" Then PathDefault = "PRO format"
          dtrDevice.SetValue("PATHTMPLTPROFILE", PathDefault, "")
          PopulateTemplateFilesComboBox(cbThis, TemplatePaths, PathDefault)
          lbControls(Index).Enabled = True
          ' The list is filled and a default selected, but the user cannot change it.
          cbThis.Enabled = False
        End If
      Next Index
    End With
  End Sub

  Private Sub PopulateTemplateFilesComboBox(ByVal TemplateComboBox As ComboBox, ByVal TemplatePaths() As String, Optional ByVal DefaultPathTemplate As String = "")
    'Populate file names
    Dim Index As Integer = 0
    Dim Path As String
    Dim x As Integer = 0

    'Set
    With TemplateComboBox
      'The first field is the text item to use if a default template is not found
      .Items.Add(New ComboBoxItem("Device format", ""))

      'Populate other entries
      For x = 0 To TemplatePaths.Length - 1
        Path = TemplatePaths(x)
        ' If the default path is not found, Index stays 0 and "Device format" is selected.
        If Path = DefaultPathTemplate Then Index = x + 1
        .Items.Add(New ComboBoxItem(IO.Path.GetFileNameWithoutExtension(Path), Path))
      Next x

      'Select the default template, or the first entry if it was not found
      .SelectedIndex = Index
    End With
  End Sub
End Module
