<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTuneInline845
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTuneInline845))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lbErrorMessage = New System.Windows.Forms.Label()
        Me.txtResponseCode = New System.Windows.Forms.TextBox()
        Me.lbResponse = New System.Windows.Forms.Label()
        Me.txtResponseData = New System.Windows.Forms.TextBox()
        Me.btnSendCommand = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbCommands = New System.Windows.Forms.ComboBox()
        Me.gbTransmission = New System.Windows.Forms.GroupBox()
        Me.gbPerformance = New System.Windows.Forms.GroupBox()
        Me.tmrMain = New System.Windows.Forms.Timer(Me.components)
        Me.gbStatus = New System.Windows.Forms.GroupBox()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.lbStatus = New System.Windows.Forms.Label()
        Me.tmrControls = New System.Windows.Forms.Timer(Me.components)
        Me.btnAutoTune = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.gbStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lbErrorMessage)
        Me.GroupBox1.Controls.Add(Me.txtResponseCode)
        Me.GroupBox1.Controls.Add(Me.lbResponse)
        Me.GroupBox1.Controls.Add(Me.txtResponseData)
        Me.GroupBox1.Controls.Add(Me.btnSendCommand)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cbCommands)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 11)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(409, 140)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Packet contents"
        '
        'lbErrorMessage
        '
        Me.lbErrorMessage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbErrorMessage.ForeColor = System.Drawing.Color.Red
        Me.lbErrorMessage.Location = New System.Drawing.Point(6, 113)
        Me.lbErrorMessage.Name = "lbErrorMessage"
        Me.lbErrorMessage.Size = New System.Drawing.Size(397, 20)
        Me.lbErrorMessage.TabIndex = 7
        Me.lbErrorMessage.Text = "Response"
        Me.lbErrorMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtResponseCode
        '
        Me.txtResponseCode.Location = New System.Drawing.Point(6, 90)
        Me.txtResponseCode.Name = "txtResponseCode"
        Me.txtResponseCode.Size = New System.Drawing.Size(52, 20)
        Me.txtResponseCode.TabIndex = 6
        '
        'lbResponse
        '
        Me.lbResponse.AutoSize = True
        Me.lbResponse.Location = New System.Drawing.Point(3, 74)
        Me.lbResponse.Name = "lbResponse"
        Me.lbResponse.Size = New System.Drawing.Size(55, 13)
        Me.lbResponse.TabIndex = 4
        Me.lbResponse.Text = "Response"
        '
        'txtResponseData
        '
        Me.txtResponseData.Location = New System.Drawing.Point(65, 90)
        Me.txtResponseData.Name = "txtResponseData"
        Me.txtResponseData.Size = New System.Drawing.Size(338, 20)
        Me.txtResponseData.TabIndex = 3
        '
        'btnSendCommand
        '
        Me.btnSendCommand.Location = New System.Drawing.Point(275, 42)
        Me.btnSendCommand.Name = "btnSendCommand"
        Me.btnSendCommand.Size = New System.Drawing.Size(52, 21)
        Me.btnSendCommand.TabIndex = 2
        Me.btnSendCommand.Text = "Send"
        Me.btnSendCommand.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Command"
        '
        'cbCommands
        '
        Me.cbCommands.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCommands.FormattingEnabled = True
        Me.cbCommands.Location = New System.Drawing.Point(6, 42)
        Me.cbCommands.Name = "cbCommands"
        Me.cbCommands.Size = New System.Drawing.Size(263, 21)
        Me.cbCommands.TabIndex = 0
        '
        'gbTransmission
        '
        Me.gbTransmission.Location = New System.Drawing.Point(11, 172)
        Me.gbTransmission.Name = "gbTransmission"
        Me.gbTransmission.Size = New System.Drawing.Size(407, 51)
        Me.gbTransmission.TabIndex = 1
        Me.gbTransmission.TabStop = False
        Me.gbTransmission.Text = "Transmission variables"
        '
        'gbPerformance
        '
        Me.gbPerformance.Location = New System.Drawing.Point(11, 229)
        Me.gbPerformance.Name = "gbPerformance"
        Me.gbPerformance.Size = New System.Drawing.Size(408, 75)
        Me.gbPerformance.TabIndex = 2
        Me.gbPerformance.TabStop = False
        Me.gbPerformance.Text = "Performance"
        '
        'tmrMain
        '
        '
        'gbStatus
        '
        Me.gbStatus.Controls.Add(Me.btnConnect)
        Me.gbStatus.Controls.Add(Me.lbStatus)
        Me.gbStatus.Location = New System.Drawing.Point(10, 310)
        Me.gbStatus.Name = "gbStatus"
        Me.gbStatus.Size = New System.Drawing.Size(408, 49)
        Me.gbStatus.TabIndex = 3
        Me.gbStatus.TabStop = False
        Me.gbStatus.Text = "Status"
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(322, 14)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(80, 26)
        Me.btnConnect.TabIndex = 1
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'lbStatus
        '
        Me.lbStatus.AutoSize = True
        Me.lbStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbStatus.Location = New System.Drawing.Point(6, 16)
        Me.lbStatus.Name = "lbStatus"
        Me.lbStatus.Size = New System.Drawing.Size(107, 20)
        Me.lbStatus.TabIndex = 0
        Me.lbStatus.Text = "Disconnected"
        '
        'tmrControls
        '
        Me.tmrControls.Interval = 500
        '
        'btnAutoTune
        '
        Me.btnAutoTune.Location = New System.Drawing.Point(332, 156)
        Me.btnAutoTune.Name = "btnAutoTune"
        Me.btnAutoTune.Size = New System.Drawing.Size(86, 22)
        Me.btnAutoTune.TabIndex = 4
        Me.btnAutoTune.Text = "Auto Tune"
        Me.btnAutoTune.UseVisualStyleBackColor = True
        '
        'frmTuneInline845
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(431, 424)
        Me.Controls.Add(Me.btnAutoTune)
        Me.Controls.Add(Me.gbStatus)
        Me.Controls.Add(Me.gbPerformance)
        Me.Controls.Add(Me.gbTransmission)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmTuneInline845"
        Me.Text = "Inline845"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbStatus.ResumeLayout(False)
        Me.gbStatus.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbCommands As System.Windows.Forms.ComboBox
    Friend WithEvents gbTransmission As System.Windows.Forms.GroupBox
    Friend WithEvents btnSendCommand As System.Windows.Forms.Button
    Friend WithEvents gbPerformance As System.Windows.Forms.GroupBox
    Friend WithEvents lbResponse As System.Windows.Forms.Label
    Friend WithEvents txtResponseData As System.Windows.Forms.TextBox
    Friend WithEvents txtResponseCode As System.Windows.Forms.TextBox
    Friend WithEvents lbErrorMessage As System.Windows.Forms.Label
    Friend WithEvents tmrMain As System.Windows.Forms.Timer
    Friend WithEvents gbStatus As System.Windows.Forms.GroupBox
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents lbStatus As System.Windows.Forms.Label
    Friend WithEvents tmrControls As System.Windows.Forms.Timer
    Friend WithEvents btnAutoTune As System.Windows.Forms.Button
End Class
