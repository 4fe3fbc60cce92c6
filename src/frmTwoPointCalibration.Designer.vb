<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTwoPointCalib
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTwoPointCalib))
        Me.gbSensors = New System.Windows.Forms.GroupBox
        Me.btnStartStop = New System.Windows.Forms.Button
        Me.rbSensorCaseTemp = New System.Windows.Forms.RadioButton
        Me.rbSensorAux = New System.Windows.Forms.RadioButton
        Me.rbSensorTemp = New System.Windows.Forms.RadioButton
        Me.rbSensorPress = New System.Windows.Forms.RadioButton
        Me.gbCalibration = New System.Windows.Forms.GroupBox
        Me.btnCalP2 = New System.Windows.Forms.Button
        Me.btnCalP1 = New System.Windows.Forms.Button
        Me.btnCalRepeat = New System.Windows.Forms.Button
        Me.txtCalP1 = New System.Windows.Forms.TextBox
        Me.txtCalP2 = New System.Windows.Forms.TextBox
        Me.Label79 = New System.Windows.Forms.Label
        Me.Label82 = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        Me.gbSensors.SuspendLayout()
        Me.gbCalibration.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbSensors
        '
        Me.gbSensors.Controls.Add(Me.btnStartStop)
        Me.gbSensors.Controls.Add(Me.rbSensorCaseTemp)
        Me.gbSensors.Controls.Add(Me.rbSensorAux)
        Me.gbSensors.Controls.Add(Me.rbSensorTemp)
        Me.gbSensors.Controls.Add(Me.rbSensorPress)
        Me.gbSensors.Location = New System.Drawing.Point(12, 16)
        Me.gbSensors.Name = "gbSensors"
        Me.gbSensors.Size = New System.Drawing.Size(340, 128)
        Me.gbSensors.TabIndex = 0
        Me.gbSensors.TabStop = False
        Me.gbSensors.Text = "Select a sensor to calibrate"
        '
        'btnStartStop
        '
        Me.btnStartStop.Location = New System.Drawing.Point(244, 24)
        Me.btnStartStop.Name = "btnStartStop"
        Me.btnStartStop.Size = New System.Drawing.Size(75, 23)
        Me.btnStartStop.TabIndex = 5
        Me.btnStartStop.Text = "Start"
        Me.btnStartStop.UseVisualStyleBackColor = True
        '
        'rbSensorCaseTemp
        '
        Me.rbSensorCaseTemp.AutoSize = True
        Me.rbSensorCaseTemp.Location = New System.Drawing.Point(32, 88)
        Me.rbSensorCaseTemp.Name = "rbSensorCaseTemp"
        Me.rbSensorCaseTemp.Size = New System.Drawing.Size(148, 17)
        Me.rbSensorCaseTemp.TabIndex = 4
        Me.rbSensorCaseTemp.TabStop = True
        Me.rbSensorCaseTemp.Text = "Case Temperature Sensor"
        Me.rbSensorCaseTemp.UseVisualStyleBackColor = True
        '
        'rbSensorAux
        '
        Me.rbSensorAux.AutoSize = True
        Me.rbSensorAux.Location = New System.Drawing.Point(32, 68)
        Me.rbSensorAux.Name = "rbSensorAux"
        Me.rbSensorAux.Size = New System.Drawing.Size(143, 17)
        Me.rbSensorAux.TabIndex = 3
        Me.rbSensorAux.TabStop = True
        Me.rbSensorAux.Text = "Auxiliary Pressure Sensor"
        Me.rbSensorAux.UseVisualStyleBackColor = True
        '
        'rbSensorTemp
        '
        Me.rbSensorTemp.AutoSize = True
        Me.rbSensorTemp.Location = New System.Drawing.Point(32, 48)
        Me.rbSensorTemp.Name = "rbSensorTemp"
        Me.rbSensorTemp.Size = New System.Drawing.Size(143, 17)
        Me.rbSensorTemp.TabIndex = 2
        Me.rbSensorTemp.TabStop = True
        Me.rbSensorTemp.Text = "Gas Temperature Sensor"
        Me.rbSensorTemp.UseVisualStyleBackColor = True
        '
        'rbSensorPress
        '
        Me.rbSensorPress.AutoSize = True
        Me.rbSensorPress.Location = New System.Drawing.Point(32, 28)
        Me.rbSensorPress.Name = "rbSensorPress"
        Me.rbSensorPress.Size = New System.Drawing.Size(124, 17)
        Me.rbSensorPress.TabIndex = 1
        Me.rbSensorPress.TabStop = True
        Me.rbSensorPress.Text = "Gas Pressure Sensor"
        Me.rbSensorPress.UseVisualStyleBackColor = True
        '
        'gbCalibration
        '
        Me.gbCalibration.Controls.Add(Me.btnCalP2)
        Me.gbCalibration.Controls.Add(Me.btnCalP1)
        Me.gbCalibration.Controls.Add(Me.btnCalRepeat)
        Me.gbCalibration.Controls.Add(Me.txtCalP1)
        Me.gbCalibration.Controls.Add(Me.txtCalP2)
        Me.gbCalibration.Controls.Add(Me.Label79)
        Me.gbCalibration.Controls.Add(Me.Label82)
        Me.gbCalibration.Location = New System.Drawing.Point(12, 152)
        Me.gbCalibration.Name = "gbCalibration"
        Me.gbCalibration.Size = New System.Drawing.Size(340, 132)
        Me.gbCalibration.TabIndex = 6
        Me.gbCalibration.TabStop = False
        Me.gbCalibration.Text = "Two-Point Calibraiton"
        '
        'btnCalP2
        '
        Me.btnCalP2.Location = New System.Drawing.Point(244, 64)
        Me.btnCalP2.Name = "btnCalP2"
        Me.btnCalP2.Size = New System.Drawing.Size(75, 23)
        Me.btnCalP2.TabIndex = 10
        Me.btnCalP2.Text = "Set Point 2"
        Me.btnCalP2.UseVisualStyleBackColor = True
        '
        'btnCalP1
        '
        Me.btnCalP1.Location = New System.Drawing.Point(244, 36)
        Me.btnCalP1.Name = "btnCalP1"
        Me.btnCalP1.Size = New System.Drawing.Size(75, 23)
        Me.btnCalP1.TabIndex = 8
        Me.btnCalP1.Text = "Set Point 1"
        Me.btnCalP1.UseVisualStyleBackColor = True
        '
        'btnCalRepeat
        '
        Me.btnCalRepeat.Location = New System.Drawing.Point(88, 96)
        Me.btnCalRepeat.Name = "btnCalRepeat"
        Me.btnCalRepeat.Size = New System.Drawing.Size(75, 23)
        Me.btnCalRepeat.TabIndex = 11
        Me.btnCalRepeat.Text = "Repeat"
        Me.btnCalRepeat.UseVisualStyleBackColor = True
        '
        'txtCalP1
        '
        Me.txtCalP1.Location = New System.Drawing.Point(88, 36)
        Me.txtCalP1.MaxLength = 12
        Me.txtCalP1.Name = "txtCalP1"
        Me.txtCalP1.Size = New System.Drawing.Size(100, 20)
        Me.txtCalP1.TabIndex = 7
        '
        'txtCalP2
        '
        Me.txtCalP2.Location = New System.Drawing.Point(88, 64)
        Me.txtCalP2.MaxLength = 12
        Me.txtCalP2.Name = "txtCalP2"
        Me.txtCalP2.Size = New System.Drawing.Size(100, 20)
        Me.txtCalP2.TabIndex = 9
        '
        'Label79
        '
        Me.Label79.AutoSize = True
        Me.Label79.Location = New System.Drawing.Point(32, 68)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(43, 13)
        Me.Label79.TabIndex = 33
        Me.Label79.Text = "Point 2:"
        '
        'Label82
        '
        Me.Label82.AutoSize = True
        Me.Label82.Location = New System.Drawing.Point(32, 40)
        Me.Label82.Name = "Label82"
        Me.Label82.Size = New System.Drawing.Size(43, 13)
        Me.Label82.TabIndex = 32
        Me.Label82.Text = "Point 1:"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(140, 292)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(88, 32)
        Me.btnClose.TabIndex = 12
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmTwoPointCalib
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(365, 334)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.gbCalibration)
        Me.Controls.Add(Me.gbSensors)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTwoPointCalib"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Two Point Calibration"
        Me.gbSensors.ResumeLayout(False)
        Me.gbSensors.PerformLayout()
        Me.gbCalibration.ResumeLayout(False)
        Me.gbCalibration.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbSensors As System.Windows.Forms.GroupBox
    Friend WithEvents rbSensorCaseTemp As System.Windows.Forms.RadioButton
    Friend WithEvents rbSensorAux As System.Windows.Forms.RadioButton
    Friend WithEvents rbSensorTemp As System.Windows.Forms.RadioButton
    Friend WithEvents rbSensorPress As System.Windows.Forms.RadioButton
    Friend WithEvents gbCalibration As System.Windows.Forms.GroupBox
    Friend WithEvents btnCalP2 As System.Windows.Forms.Button
    Friend WithEvents btnCalP1 As System.Windows.Forms.Button
    Friend WithEvents btnCalRepeat As System.Windows.Forms.Button
    Friend WithEvents txtCalP1 As System.Windows.Forms.TextBox
    Friend WithEvents txtCalP2 As System.Windows.Forms.TextBox
    Friend WithEvents Label79 As System.Windows.Forms.Label
    Friend WithEvents Label82 As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnStartStop As System.Windows.Forms.Button
End Class
