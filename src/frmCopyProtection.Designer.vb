<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCopyProtection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCopyProtection))
        Me.btnSubmit = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtAuthenticationKey = New System.Windows.Forms.TextBox()
        Me.lbAuthentication = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnRequest = New System.Windows.Forms.Button()
        Me.lbMessage = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtRequestKey = New System.Windows.Forms.TextBox()
        Me.btnEmail = New System.Windows.Forms.Button()
        Me.txtSecurityEmail = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'btnSubmit
        '
        Me.btnSubmit.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSubmit.Location = New System.Drawing.Point(4, 268)
        Me.btnSubmit.Name = "btnSubmit"
        Me.btnSubmit.Size = New System.Drawing.Size(198, 45)
        Me.btnSubmit.TabIndex = 0
        Me.btnSubmit.Text = "Submit"
        Me.btnSubmit.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Yellow
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(410, 84)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Gas Explorer requires an 'Authentication key'." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Please email the 'Request " &
    "key' to:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "licensing@vendor.example"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtAuthenticationKey
        '
        Me.txtAuthenticationKey.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAuthenticationKey.Location = New System.Drawing.Point(4, 240)
        Me.txtAuthenticationKey.Name = "txtAuthenticationKey"
        Me.txtAuthenticationKey.Size = New System.Drawing.Size(410, 22)
        Me.txtAuthenticationKey.TabIndex = 3
        '
        'lbAuthentication
        '
        Me.lbAuthentication.AutoSize = True
        Me.lbAuthentication.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbAuthentication.Location = New System.Drawing.Point(4, 219)
        Me.lbAuthentication.Name = "lbAuthentication"
        Me.lbAuthentication.Size = New System.Drawing.Size(151, 19)
        Me.lbAuthentication.TabIndex = 5
        Me.lbAuthentication.Text = "Authentication key"
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Location = New System.Drawing.Point(208, 268)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(206, 45)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "Exit"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnRequest
        '
        Me.btnRequest.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRequest.Location = New System.Drawing.Point(4, 168)
        Me.btnRequest.Name = "btnRequest"
        Me.btnRequest.Size = New System.Drawing.Size(410, 45)
        Me.btnRequest.TabIndex = 7
        Me.btnRequest.Text = "Copy to clipboard"
        Me.btnRequest.UseVisualStyleBackColor = True
        '
        'lbMessage
        '
        Me.lbMessage.BackColor = System.Drawing.Color.Red
        Me.lbMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbMessage.ForeColor = System.Drawing.Color.White
        Me.lbMessage.Location = New System.Drawing.Point(4, 88)
        Me.lbMessage.MaximumSize = New System.Drawing.Size(410, 35)
        Me.lbMessage.MinimumSize = New System.Drawing.Size(410, 17)
        Me.lbMessage.Name = "lbMessage"
        Me.lbMessage.Size = New System.Drawing.Size(410, 20)
        Me.lbMessage.TabIndex = 8
        Me.lbMessage.Text = "Security file not found"
        Me.lbMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(4, 119)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 19)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Request key"
        '
        'txtRequestKey
        '
        Me.txtRequestKey.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRequestKey.Location = New System.Drawing.Point(4, 140)
        Me.txtRequestKey.Name = "txtRequestKey"
        Me.txtRequestKey.ReadOnly = True
        Me.txtRequestKey.Size = New System.Drawing.Size(410, 22)
        Me.txtRequestKey.TabIndex = 9
        '
        'btnEmail
        '
        Me.btnEmail.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEmail.Location = New System.Drawing.Point(200, 211)
        Me.btnEmail.Name = "btnEmail"
        Me.btnEmail.Size = New System.Drawing.Size(206, 23)
        Me.btnEmail.TabIndex = 12
        Me.btnEmail.Text = "Email..."
        Me.btnEmail.UseVisualStyleBackColor = True
        Me.btnEmail.Visible = False
        '
        'txtSecurityEmail
        '
        Me.txtSecurityEmail.BackColor = System.Drawing.Color.Yellow
        Me.txtSecurityEmail.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSecurityEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSecurityEmail.Location = New System.Drawing.Point(87, 59)
        Me.txtSecurityEmail.Multiline = True
        Me.txtSecurityEmail.Name = "txtSecurityEmail"
        Me.txtSecurityEmail.ReadOnly = True
        Me.txtSecurityEmail.Size = New System.Drawing.Size(246, 21)
        Me.txtSecurityEmail.TabIndex = 13
        Me.txtSecurityEmail.Text = "licensing@vendor.example"
        Me.txtSecurityEmail.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'frmCopyProtection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(418, 318)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtSecurityEmail)
        Me.Controls.Add(Me.btnEmail)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtRequestKey)
        Me.Controls.Add(Me.lbMessage)
        Me.Controls.Add(Me.btnRequest)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lbAuthentication)
        Me.Controls.Add(Me.txtAuthenticationKey)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSubmit)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCopyProtection"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gas Explorer - copy protection"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnSubmit As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtAuthenticationKey As System.Windows.Forms.TextBox
    Friend WithEvents lbAuthentication As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnRequest As System.Windows.Forms.Button
    Friend WithEvents lbMessage As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtRequestKey As System.Windows.Forms.TextBox
    Friend WithEvents btnEmail As System.Windows.Forms.Button
    Friend WithEvents txtSecurityEmail As System.Windows.Forms.TextBox
End Class
