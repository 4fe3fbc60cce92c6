<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTemplateReportManager
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTemplateReportManager))
        Me.ilMain = New System.Windows.Forms.ImageList(Me.components)
        Me.txtPathSourceData = New System.Windows.Forms.TextBox()
        Me.gbReportPreview = New System.Windows.Forms.GroupBox()
        Me.chkFullReport = New System.Windows.Forms.CheckBox()
        Me.btnGenerateTemplate = New System.Windows.Forms.Button()
        Me.chkAutoRefresh = New System.Windows.Forms.CheckBox()
        Me.btnOpenSourceData = New System.Windows.Forms.Button()
        Me.btnOpenTemplate = New System.Windows.Forms.Button()
        Me.btnPreviewSourceData = New System.Windows.Forms.Button()
        Me.txtReportOutput = New System.Windows.Forms.TextBox()
        Me.btnBrowseTemplate = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPathTemplate = New System.Windows.Forms.TextBox()
        Me.lbPreviewOutput = New System.Windows.Forms.Label()
        Me.btnBrowseSourceData = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lbHelpPreview = New System.Windows.Forms.Label()
        Me.tmrMain = New System.Windows.Forms.Timer(Me.components)
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SearchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbReportPreview.SuspendLayout()
        Me.SuspendLayout()
        '
        'ilMain
        '
        Me.ilMain.ImageStream = CType(resources.GetObject("ilMain.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilMain.TransparentColor = System.Drawing.Color.Transparent
        Me.ilMain.Images.SetKeyName(0, "downloadbw.png")
        '
        'txtPathSourceData
        '
        Me.txtPathSourceData.Location = New System.Drawing.Point(74, 17)
        Me.txtPathSourceData.Name = "txtPathSourceData"
        Me.txtPathSourceData.Size = New System.Drawing.Size(365, 20)
        Me.txtPathSourceData.TabIndex = 3
        '
        'gbReportPreview
        '
        Me.gbReportPreview.Controls.Add(Me.chkFullReport)
        Me.gbReportPreview.Controls.Add(Me.txtPathSourceData)
        Me.gbReportPreview.Controls.Add(Me.btnGenerateTemplate)
        Me.gbReportPreview.Controls.Add(Me.chkAutoRefresh)
        Me.gbReportPreview.Controls.Add(Me.btnOpenSourceData)
        Me.gbReportPreview.Controls.Add(Me.btnOpenTemplate)
        Me.gbReportPreview.Controls.Add(Me.btnPreviewSourceData)
        Me.gbReportPreview.Controls.Add(Me.txtReportOutput)
        Me.gbReportPreview.Controls.Add(Me.btnBrowseTemplate)
        Me.gbReportPreview.Controls.Add(Me.Label4)
        Me.gbReportPreview.Controls.Add(Me.txtPathTemplate)
        Me.gbReportPreview.Controls.Add(Me.lbPreviewOutput)
        Me.gbReportPreview.Controls.Add(Me.btnBrowseSourceData)
        Me.gbReportPreview.Controls.Add(Me.Label2)
        Me.gbReportPreview.Controls.Add(Me.lbHelpPreview)
        Me.gbReportPreview.Location = New System.Drawing.Point(1, 2)
        Me.gbReportPreview.Name = "gbReportPreview"
        Me.gbReportPreview.Size = New System.Drawing.Size(608, 443)
        Me.gbReportPreview.TabIndex = 4
        Me.gbReportPreview.TabStop = False
        Me.gbReportPreview.Text = "Preview"
        '
        'chkFullReport
        '
        Me.chkFullReport.AutoSize = True
        Me.chkFullReport.Location = New System.Drawing.Point(426, 75)
        Me.chkFullReport.Name = "chkFullReport"
        Me.chkFullReport.Size = New System.Drawing.Size(72, 17)
        Me.chkFullReport.TabIndex = 18
        Me.chkFullReport.Text = "Full report"
        Me.chkFullReport.UseVisualStyleBackColor = True
        '
        'btnGenerateTemplate
        '
        Me.btnGenerateTemplate.Location = New System.Drawing.Point(539, 45)
        Me.btnGenerateTemplate.Name = "btnGenerateTemplate"
        Me.btnGenerateTemplate.Size = New System.Drawing.Size(63, 24)
        Me.btnGenerateTemplate.TabIndex = 16
        Me.btnGenerateTemplate.Text = "New..."
        Me.btnGenerateTemplate.UseVisualStyleBackColor = True
        '
        'chkAutoRefresh
        '
        Me.chkAutoRefresh.AutoSize = True
        Me.chkAutoRefresh.Location = New System.Drawing.Point(504, 75)
        Me.chkAutoRefresh.Name = "chkAutoRefresh"
        Me.chkAutoRefresh.Size = New System.Drawing.Size(83, 17)
        Me.chkAutoRefresh.TabIndex = 15
        Me.chkAutoRefresh.Text = "Auto refresh"
        Me.chkAutoRefresh.UseVisualStyleBackColor = True
        '
        'btnOpenSourceData
        '
        Me.btnOpenSourceData.Enabled = False
        Me.btnOpenSourceData.Location = New System.Drawing.Point(504, 17)
        Me.btnOpenSourceData.Name = "btnOpenSourceData"
        Me.btnOpenSourceData.Size = New System.Drawing.Size(35, 24)
        Me.btnOpenSourceData.TabIndex = 14
        Me.btnOpenSourceData.Text = "Edit"
        Me.btnOpenSourceData.UseVisualStyleBackColor = True
        '
        'btnOpenTemplate
        '
        Me.btnOpenTemplate.Enabled = False
        Me.btnOpenTemplate.Location = New System.Drawing.Point(504, 45)
        Me.btnOpenTemplate.Name = "btnOpenTemplate"
        Me.btnOpenTemplate.Size = New System.Drawing.Size(35, 24)
        Me.btnOpenTemplate.TabIndex = 13
        Me.btnOpenTemplate.Text = "Edit"
        Me.btnOpenTemplate.UseVisualStyleBackColor = True
        '
        'btnPreviewSourceData
        '
        Me.btnPreviewSourceData.Enabled = False
        Me.btnPreviewSourceData.Location = New System.Drawing.Point(539, 17)
        Me.btnPreviewSourceData.Name = "btnPreviewSourceData"
        Me.btnPreviewSourceData.Size = New System.Drawing.Size(63, 24)
        Me.btnPreviewSourceData.TabIndex = 12
        Me.btnPreviewSourceData.Text = "Preview"
        Me.btnPreviewSourceData.UseVisualStyleBackColor = True
        '
        'txtReportOutput
        '
        Me.txtReportOutput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtReportOutput.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReportOutput.ForeColor = System.Drawing.Color.Black
        Me.txtReportOutput.Location = New System.Drawing.Point(8, 98)
        Me.txtReportOutput.Multiline = True
        Me.txtReportOutput.Name = "txtReportOutput"
        Me.txtReportOutput.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtReportOutput.Size = New System.Drawing.Size(594, 288)
        Me.txtReportOutput.TabIndex = 10
        Me.txtReportOutput.Text = "<Double click to refresh>"
        Me.txtReportOutput.WordWrap = False
        '
        'btnBrowseTemplate
        '
        Me.btnBrowseTemplate.Location = New System.Drawing.Point(442, 45)
        Me.btnBrowseTemplate.Name = "btnBrowseTemplate"
        Me.btnBrowseTemplate.Size = New System.Drawing.Size(61, 24)
        Me.btnBrowseTemplate.TabIndex = 9
        Me.btnBrowseTemplate.Text = "Browse..."
        Me.btnBrowseTemplate.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(1, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(70, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Template file:"
        '
        'txtPathTemplate
        '
        Me.txtPathTemplate.Location = New System.Drawing.Point(74, 44)
        Me.txtPathTemplate.Name = "txtPathTemplate"
        Me.txtPathTemplate.Size = New System.Drawing.Size(365, 20)
        Me.txtPathTemplate.TabIndex = 7
        '
        'lbPreviewOutput
        '
        Me.lbPreviewOutput.AutoSize = True
        Me.lbPreviewOutput.Location = New System.Drawing.Point(6, 76)
        Me.lbPreviewOutput.Name = "lbPreviewOutput"
        Me.lbPreviewOutput.Size = New System.Drawing.Size(165, 13)
        Me.lbPreviewOutput.TabIndex = 6
        Me.lbPreviewOutput.Text = "Output - (Double click to Refresh)"
        '
        'btnBrowseSourceData
        '
        Me.btnBrowseSourceData.Location = New System.Drawing.Point(442, 17)
        Me.btnBrowseSourceData.Name = "btnBrowseSourceData"
        Me.btnBrowseSourceData.Size = New System.Drawing.Size(61, 24)
        Me.btnBrowseSourceData.TabIndex = 5
        Me.btnBrowseSourceData.Text = "Browse..."
        Me.btnBrowseSourceData.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Source data:"
        '
        'lbHelpPreview
        '
        Me.lbHelpPreview.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lbHelpPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbHelpPreview.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbHelpPreview.Location = New System.Drawing.Point(6, 72)
        Me.lbHelpPreview.Name = "lbHelpPreview"
        Me.lbHelpPreview.Size = New System.Drawing.Size(596, 42)
        Me.lbHelpPreview.TabIndex = 17
        Me.lbHelpPreview.Text = "Specify a 'Source Data' file containing the raw data received from a device when " &
    "no template is used."
        Me.lbHelpPreview.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tmrMain
        '
        Me.tmrMain.Interval = 500
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.ContentsToolStripMenuItem.Text = "&Contents"
        '
        'IndexToolStripMenuItem
        '
        Me.IndexToolStripMenuItem.Name = "IndexToolStripMenuItem"
        Me.IndexToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.IndexToolStripMenuItem.Text = "&Index"
        '
        'SearchToolStripMenuItem
        '
        Me.SearchToolStripMenuItem.Name = "SearchToolStripMenuItem"
        Me.SearchToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.SearchToolStripMenuItem.Text = "&Search"
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        Me.toolStripSeparator5.Size = New System.Drawing.Size(119, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'CustomizeToolStripMenuItem
        '
        Me.CustomizeToolStripMenuItem.Name = "CustomizeToolStripMenuItem"
        Me.CustomizeToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CustomizeToolStripMenuItem.Text = "&Customize"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.OptionsToolStripMenuItem.Text = "&Options"
        '
        'UndoToolStripMenuItem
        '
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.UndoToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.UndoToolStripMenuItem.Text = "&Undo"
        '
        'RedoToolStripMenuItem
        '
        Me.RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        Me.RedoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.RedoToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.RedoToolStripMenuItem.Text = "&Redo"
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(141, 6)
        '
        'CutToolStripMenuItem
        '
        Me.CutToolStripMenuItem.Image = CType(resources.GetObject("CutToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CutToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        Me.CutToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.CutToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.CutToolStripMenuItem.Text = "Cu&t"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Image = CType(resources.GetObject("CopyToolStripMenuItem.Image"), System.Drawing.Image)
        Me.CopyToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.CopyToolStripMenuItem.Text = "&Copy"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Image = CType(resources.GetObject("PasteToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PasteToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.PasteToolStripMenuItem.Text = "&Paste"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(141, 6)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.SelectAllToolStripMenuItem.Text = "Select &All"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Image = CType(resources.GetObject("NewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.NewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.NewToolStripMenuItem.Text = "&New"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Image = CType(resources.GetObject("OpenToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.OpenToolStripMenuItem.Text = "&Open"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(143, 6)
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Image = CType(resources.GetObject("SaveToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.SaveToolStripMenuItem.Text = "&Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save &As"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(143, 6)
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Image = CType(resources.GetObject("PrintToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.PrintToolStripMenuItem.Text = "&Print"
        '
        'PrintPreviewToolStripMenuItem
        '
        Me.PrintPreviewToolStripMenuItem.Image = CType(resources.GetObject("PrintPreviewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintPreviewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.PrintPreviewToolStripMenuItem.Text = "Print Pre&view"
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(143, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'frmTemplateReportManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(613, 447)
        Me.Controls.Add(Me.gbReportPreview)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmTemplateReportManager"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Report template previewer"
        Me.gbReportPreview.ResumeLayout(False)
        Me.gbReportPreview.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtPathSourceData As TextBox
    Friend WithEvents gbReportPreview As GroupBox
    Friend WithEvents txtReportOutput As TextBox
    Friend WithEvents btnBrowseTemplate As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents txtPathTemplate As TextBox
    Friend WithEvents lbPreviewOutput As Label
    Friend WithEvents btnBrowseSourceData As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents btnPreviewSourceData As Button
    Friend WithEvents btnOpenTemplate As Button
    Friend WithEvents btnOpenSourceData As Button
    Friend WithEvents chkAutoRefresh As CheckBox
    Friend WithEvents tmrMain As Timer
    Friend WithEvents btnGenerateTemplate As Button
    Friend WithEvents lbHelpPreview As Label
    Friend WithEvents ilMain As ImageList
    Friend WithEvents ContentsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents IndexToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SearchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CustomizeToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UndoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RedoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator3 As ToolStripSeparator
    Friend WithEvents CutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As ToolStripSeparator
    Friend WithEvents SelectAllToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator As ToolStripSeparator
    Friend WithEvents SaveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator1 As ToolStripSeparator
    Friend WithEvents PrintToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PrintPreviewToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents toolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents chkFullReport As CheckBox
End Class
