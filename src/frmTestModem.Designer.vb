<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTestModem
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbSrc = New System.Windows.Forms.ComboBox()
        Me.btnSrcDial = New System.Windows.Forms.Button()
        Me.txtSrcDialoutNo = New System.Windows.Forms.TextBox()
        Me.cbSrcModems = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cbDest = New System.Windows.Forms.ComboBox()
        Me.btnDestConnect = New System.Windows.Forms.Button()
        Me.cbDestModems = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tmrRefresh = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbSrc)
        Me.GroupBox1.Controls.Add(Me.btnSrcDial)
        Me.GroupBox1.Controls.Add(Me.txtSrcDialoutNo)
        Me.GroupBox1.Controls.Add(Me.cbSrcModems)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 212)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(516, 184)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Source"
        '
        'cbSrc
        '
        Me.cbSrc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.cbSrc.FormattingEnabled = True
        Me.cbSrc.Location = New System.Drawing.Point(16, 48)
        Me.cbSrc.Name = "cbSrc"
        Me.cbSrc.Size = New System.Drawing.Size(480, 128)
        Me.cbSrc.TabIndex = 8
        '
        'btnSrcDial
        '
        Me.btnSrcDial.Location = New System.Drawing.Point(436, 16)
        Me.btnSrcDial.Name = "btnSrcDial"
        Me.btnSrcDial.Size = New System.Drawing.Size(64, 23)
        Me.btnSrcDial.TabIndex = 7
        Me.btnSrcDial.Text = "Dial"
        Me.btnSrcDial.UseVisualStyleBackColor = True
        '
        'txtSrcDialoutNo
        '
        Me.txtSrcDialoutNo.Location = New System.Drawing.Point(328, 20)
        Me.txtSrcDialoutNo.Name = "txtSrcDialoutNo"
        Me.txtSrcDialoutNo.Size = New System.Drawing.Size(100, 20)
        Me.txtSrcDialoutNo.TabIndex = 6
        Me.txtSrcDialoutNo.Text = "804"
        '
        'cbSrcModems
        '
        Me.cbSrcModems.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSrcModems.FormattingEnabled = True
        Me.cbSrcModems.Location = New System.Drawing.Point(60, 20)
        Me.cbSrcModems.Name = "cbSrcModems"
        Me.cbSrcModems.Size = New System.Drawing.Size(192, 21)
        Me.cbSrcModems.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(260, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Dial-out no:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Modem:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbDest)
        Me.GroupBox2.Controls.Add(Me.btnDestConnect)
        Me.GroupBox2.Controls.Add(Me.cbDestModems)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(516, 188)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Destination"
        '
        'cbDest
        '
        Me.cbDest.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.cbDest.FormattingEnabled = True
        Me.cbDest.Location = New System.Drawing.Point(16, 52)
        Me.cbDest.Name = "cbDest"
        Me.cbDest.Size = New System.Drawing.Size(480, 128)
        Me.cbDest.TabIndex = 3
        '
        'btnDestConnect
        '
        Me.btnDestConnect.Location = New System.Drawing.Point(356, 24)
        Me.btnDestConnect.Name = "btnDestConnect"
        Me.btnDestConnect.Size = New System.Drawing.Size(75, 23)
        Me.btnDestConnect.TabIndex = 2
        Me.btnDestConnect.Text = "Listen"
        Me.btnDestConnect.UseVisualStyleBackColor = True
        '
        'cbDestModems
        '
        Me.cbDestModems.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDestModems.FormattingEnabled = True
        Me.cbDestModems.Location = New System.Drawing.Point(64, 24)
        Me.cbDestModems.Name = "cbDestModems"
        Me.cbDestModems.Size = New System.Drawing.Size(280, 21)
        Me.cbDestModems.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 28)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Modem:"
        '
        'tmrRefresh
        '
        Me.tmrRefresh.Enabled = True
        Me.tmrRefresh.Interval = 250
        '
        'frmTestModem
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(540, 411)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmTestModem"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Modem Communication Program"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSrcDial As System.Windows.Forms.Button
    Friend WithEvents txtSrcDialoutNo As System.Windows.Forms.TextBox
    Friend WithEvents cbSrcModems As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnDestConnect As System.Windows.Forms.Button
    Friend WithEvents cbDestModems As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbSrc As System.Windows.Forms.ComboBox
    Friend WithEvents cbDest As System.Windows.Forms.ComboBox
    Friend WithEvents tmrRefresh As System.Windows.Forms.Timer
End Class
