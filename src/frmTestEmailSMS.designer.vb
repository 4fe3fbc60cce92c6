<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTestEmailSMS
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
        Me.txtMobileNumber = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lbTestResultSMS = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnTestSMS = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lbTestResultEmail = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnTestEmail = New System.Windows.Forms.Button()
        Me.txtEmailAddress = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnTestAll = New System.Windows.Forms.Button()
        Me.chkAutoClose = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lbTestResultSync = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnTestSync = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtMobileNumber
        '
        Me.txtMobileNumber.Location = New System.Drawing.Point(97, 19)
        Me.txtMobileNumber.Name = "txtMobileNumber"
        Me.txtMobileNumber.Size = New System.Drawing.Size(259, 20)
        Me.txtMobileNumber.TabIndex = 0
        Me.txtMobileNumber.Text = "0400000000"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Mobile number:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lbTestResultSMS)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.btnTestSMS)
        Me.GroupBox1.Controls.Add(Me.txtMobileNumber)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(451, 73)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "SMS test"
        '
        'lbTestResultSMS
        '
        Me.lbTestResultSMS.AutoSize = True
        Me.lbTestResultSMS.Location = New System.Drawing.Point(94, 42)
        Me.lbTestResultSMS.Name = "lbTestResultSMS"
        Me.lbTestResultSMS.Size = New System.Drawing.Size(56, 13)
        Me.lbTestResultSMS.TabIndex = 5
        Me.lbTestResultSMS.Text = "Not tested"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(51, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Result:"
        '
        'btnTestSMS
        '
        Me.btnTestSMS.Location = New System.Drawing.Point(362, 18)
        Me.btnTestSMS.Name = "btnTestSMS"
        Me.btnTestSMS.Size = New System.Drawing.Size(83, 20)
        Me.btnTestSMS.TabIndex = 3
        Me.btnTestSMS.Text = "Test SMS"
        Me.btnTestSMS.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lbTestResultEmail)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.btnTestEmail)
        Me.GroupBox2.Controls.Add(Me.txtEmailAddress)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 84)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(451, 74)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Email test"
        '
        'lbTestResultEmail
        '
        Me.lbTestResultEmail.AutoSize = True
        Me.lbTestResultEmail.Location = New System.Drawing.Point(94, 42)
        Me.lbTestResultEmail.Name = "lbTestResultEmail"
        Me.lbTestResultEmail.Size = New System.Drawing.Size(56, 13)
        Me.lbTestResultEmail.TabIndex = 7
        Me.lbTestResultEmail.Text = "Not tested"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(51, 42)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Result:"
        '
        'btnTestEmail
        '
        Me.btnTestEmail.Location = New System.Drawing.Point(362, 18)
        Me.btnTestEmail.Name = "btnTestEmail"
        Me.btnTestEmail.Size = New System.Drawing.Size(83, 20)
        Me.btnTestEmail.TabIndex = 3
        Me.btnTestEmail.Text = "Test Email"
        Me.btnTestEmail.UseVisualStyleBackColor = True
        '
        'txtEmailAddress
        '
        Me.txtEmailAddress.Location = New System.Drawing.Point(97, 19)
        Me.txtEmailAddress.Name = "txtEmailAddress"
        Me.txtEmailAddress.Size = New System.Drawing.Size(259, 20)
        Me.txtEmailAddress.TabIndex = 0
        Me.txtEmailAddress.Text = "tester@mail.example"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(75, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Email address:"
        '
        'btnTestAll
        '
        Me.btnTestAll.Location = New System.Drawing.Point(3, 221)
        Me.btnTestAll.Name = "btnTestAll"
        Me.btnTestAll.Size = New System.Drawing.Size(451, 35)
        Me.btnTestAll.TabIndex = 0
        Me.btnTestAll.Text = "Test All"
        Me.btnTestAll.UseVisualStyleBackColor = True
        '
        'chkAutoClose
        '
        Me.chkAutoClose.AutoSize = True
        Me.chkAutoClose.Location = New System.Drawing.Point(3, 262)
        Me.chkAutoClose.Name = "chkAutoClose"
        Me.chkAutoClose.Size = New System.Drawing.Size(232, 17)
        Me.chkAutoClose.TabIndex = 4
        Me.chkAutoClose.Text = "Automatically exit when tests are successful"
        Me.chkAutoClose.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lbTestResultSync)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.btnTestSync)
        Me.GroupBox3.Location = New System.Drawing.Point(3, 164)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(451, 51)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Real-time sync test"
        '
        'lbTestResultSync
        '
        Me.lbTestResultSync.AutoSize = True
        Me.lbTestResultSync.Location = New System.Drawing.Point(94, 25)
        Me.lbTestResultSync.Name = "lbTestResultSync"
        Me.lbTestResultSync.Size = New System.Drawing.Size(56, 13)
        Me.lbTestResultSync.TabIndex = 7
        Me.lbTestResultSync.Text = "Not tested"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(51, 25)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(40, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Result:"
        '
        'btnTestSync
        '
        Me.btnTestSync.Location = New System.Drawing.Point(362, 18)
        Me.btnTestSync.Name = "btnTestSync"
        Me.btnTestSync.Size = New System.Drawing.Size(83, 20)
        Me.btnTestSync.TabIndex = 3
        Me.btnTestSync.Text = "Test Sync"
        Me.btnTestSync.UseVisualStyleBackColor = True
        '
        'frmTestEmailSMS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(457, 287)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.chkAutoClose)
        Me.Controls.Add(Me.btnTestAll)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmTestEmailSMS"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Test SMS/Email"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtMobileNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbTestResultSMS As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnTestSMS As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lbTestResultEmail As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnTestEmail As System.Windows.Forms.Button
    Friend WithEvents txtEmailAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnTestAll As System.Windows.Forms.Button
    Friend WithEvents chkAutoClose As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lbTestResultSync As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnTestSync As System.Windows.Forms.Button
End Class
