<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNotResponding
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNotResponding))
        Me.btnAbortConnection = New System.Windows.Forms.Button()
        Me.lbMain = New System.Windows.Forms.Label()
        Me.lbMessage = New System.Windows.Forms.Label()
        Me.tmrMain = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'btnAbortConnection
        '
        Me.btnAbortConnection.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnAbortConnection.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAbortConnection.Location = New System.Drawing.Point(104, 214)
        Me.btnAbortConnection.Name = "btnAbortConnection"
        Me.btnAbortConnection.Size = New System.Drawing.Size(228, 42)
        Me.btnAbortConnection.TabIndex = 0
        Me.btnAbortConnection.Text = "Force disconnect"
        '
        'lbMain
        '
        Me.lbMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbMain.Location = New System.Drawing.Point(21, 24)
        Me.lbMain.Name = "lbMain"
        Me.lbMain.Size = New System.Drawing.Size(387, 59)
        Me.lbMain.TabIndex = 1
        Me.lbMain.Text = "The device is not responding..."
        Me.lbMain.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbMessage
        '
        Me.lbMessage.AutoSize = True
        Me.lbMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbMessage.Location = New System.Drawing.Point(26, 100)
        Me.lbMessage.Name = "lbMessage"
        Me.lbMessage.Size = New System.Drawing.Size(342, 96)
        Me.lbMessage.TabIndex = 2
        Me.lbMessage.Text = resources.GetString("lbMessage.Text")
        '
        'tmrMain
        '
        Me.tmrMain.Enabled = True
        '
        'frmNotResponding
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(435, 268)
        Me.Controls.Add(Me.btnAbortConnection)
        Me.Controls.Add(Me.lbMessage)
        Me.Controls.Add(Me.lbMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNotResponding"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Device not responding"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnAbortConnection As System.Windows.Forms.Button
    Friend WithEvents lbMain As System.Windows.Forms.Label
    Friend WithEvents lbMessage As System.Windows.Forms.Label
    Friend WithEvents tmrMain As System.Windows.Forms.Timer
End Class
