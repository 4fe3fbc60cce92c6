<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFileTransfer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFileTransfer))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pbProgress = New System.Windows.Forms.ProgressBar()
        Me.lbProgress = New System.Windows.Forms.Label()
        Me.btnUpload = New System.Windows.Forms.Button()
        Me.txtDestFilename = New System.Windows.Forms.TextBox()
        Me.lbPathSource = New System.Windows.Forms.Label()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.txtPathSource = New System.Windows.Forms.TextBox()
        Me.ofdMain = New System.Windows.Forms.OpenFileDialog()
        Me.tmrMain = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnCancel)
        Me.GroupBox1.Controls.Add(Me.pbProgress)
        Me.GroupBox1.Controls.Add(Me.lbProgress)
        Me.GroupBox1.Controls.Add(Me.btnUpload)
        Me.GroupBox1.Controls.Add(Me.txtDestFilename)
        Me.GroupBox1.Controls.Add(Me.lbPathSource)
        Me.GroupBox1.Controls.Add(Me.btnBrowse)
        Me.GroupBox1.Controls.Add(Me.txtPathSource)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(544, 144)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Upload to device"
        '
        'btnCancel
        '
        Me.btnCancel.Enabled = False
        Me.btnCancel.Location = New System.Drawing.Point(478, 108)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(59, 27)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'pbProgress
        '
        Me.pbProgress.Enabled = False
        Me.pbProgress.Location = New System.Drawing.Point(233, 109)
        Me.pbProgress.Name = "pbProgress"
        Me.pbProgress.Size = New System.Drawing.Size(240, 26)
        Me.pbProgress.TabIndex = 6
        '
        'lbProgress
        '
        Me.lbProgress.AutoSize = True
        Me.lbProgress.Enabled = False
        Me.lbProgress.Location = New System.Drawing.Point(230, 92)
        Me.lbProgress.Name = "lbProgress"
        Me.lbProgress.Size = New System.Drawing.Size(84, 13)
        Me.lbProgress.TabIndex = 5
        Me.lbProgress.Text = "Upload progress"
        '
        'btnUpload
        '
        Me.btnUpload.Location = New System.Drawing.Point(9, 108)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(80, 27)
        Me.btnUpload.TabIndex = 4
        Me.btnUpload.Text = "Upload to file:"
        Me.btnUpload.UseVisualStyleBackColor = True
        '
        'txtDestFilename
        '
        Me.txtDestFilename.Location = New System.Drawing.Point(95, 112)
        Me.txtDestFilename.Name = "txtDestFilename"
        Me.txtDestFilename.Size = New System.Drawing.Size(132, 20)
        Me.txtDestFilename.TabIndex = 3
        '
        'lbPathSource
        '
        Me.lbPathSource.AutoSize = True
        Me.lbPathSource.Location = New System.Drawing.Point(6, 28)
        Me.lbPathSource.Name = "lbPathSource"
        Me.lbPathSource.Size = New System.Drawing.Size(60, 13)
        Me.lbPathSource.TabIndex = 2
        Me.lbPathSource.Text = "Source file:"
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(479, 41)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(59, 27)
        Me.btnBrowse.TabIndex = 1
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'txtPathSource
        '
        Me.txtPathSource.Location = New System.Drawing.Point(7, 44)
        Me.txtPathSource.Multiline = True
        Me.txtPathSource.Name = "txtPathSource"
        Me.txtPathSource.Size = New System.Drawing.Size(466, 45)
        Me.txtPathSource.TabIndex = 0
        '
        'tmrMain
        '
        Me.tmrMain.Enabled = True
        Me.tmrMain.Interval = 500
        '
        'frmFileTransfer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(556, 157)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmFileTransfer"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "File transfer"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtPathSource As System.Windows.Forms.TextBox
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents lbProgress As System.Windows.Forms.Label
    Friend WithEvents btnUpload As System.Windows.Forms.Button
    Friend WithEvents txtDestFilename As System.Windows.Forms.TextBox
    Friend WithEvents lbPathSource As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents ofdMain As System.Windows.Forms.OpenFileDialog
    Friend WithEvents tmrMain As System.Windows.Forms.Timer
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
