<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDevicesSummary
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDevicesSummary))
        Me.lvDevices = New System.Windows.Forms.ListView()
        Me.msMain = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.miFileSaveAllChanges = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.miFileClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.DevicesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDevicesAddNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDevicesDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.DebugToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.miDebugExportColumnWidths = New System.Windows.Forms.ToolStripMenuItem()
        Me.lbHelp = New System.Windows.Forms.Label()
        Me.msMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvDevices
        '
        Me.lvDevices.FullRowSelect = True
        Me.lvDevices.GridLines = True
        Me.lvDevices.HideSelection = False
        Me.lvDevices.Location = New System.Drawing.Point(0, 27)
        Me.lvDevices.MultiSelect = False
        Me.lvDevices.Name = "lvDevices"
        Me.lvDevices.Size = New System.Drawing.Size(948, 423)
        Me.lvDevices.TabIndex = 0
        Me.lvDevices.UseCompatibleStateImageBehavior = False
        Me.lvDevices.View = System.Windows.Forms.View.Details
        '
        'msMain
        '
        Me.msMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.DevicesToolStripMenuItem, Me.DebugToolStripMenuItem})
        Me.msMain.Location = New System.Drawing.Point(0, 0)
        Me.msMain.Name = "msMain"
        Me.msMain.Size = New System.Drawing.Size(948, 24)
        Me.msMain.TabIndex = 1
        Me.msMain.Text = "MenuStrip1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miFileSaveAllChanges, Me.ToolStripMenuItem2, Me.miFileClose})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(37, 20)
        Me.ToolStripMenuItem1.Text = "&File"
        '
        'miFileSaveAllChanges
        '
        Me.miFileSaveAllChanges.Enabled = False
        Me.miFileSaveAllChanges.Name = "miFileSaveAllChanges"
        Me.miFileSaveAllChanges.Size = New System.Drawing.Size(160, 22)
        Me.miFileSaveAllChanges.Text = "&Save all changes"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(157, 6)
        '
        'miFileClose
        '
        Me.miFileClose.Name = "miFileClose"
        Me.miFileClose.Size = New System.Drawing.Size(160, 22)
        Me.miFileClose.Text = "&Close"
        '
        'DevicesToolStripMenuItem
        '
        Me.DevicesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miDevicesAddNew, Me.miDevicesDelete})
        Me.DevicesToolStripMenuItem.Name = "DevicesToolStripMenuItem"
        Me.DevicesToolStripMenuItem.Size = New System.Drawing.Size(59, 20)
        Me.DevicesToolStripMenuItem.Text = "Devices"
        '
        'miDevicesAddNew
        '
        Me.miDevicesAddNew.Name = "miDevicesAddNew"
        Me.miDevicesAddNew.Size = New System.Drawing.Size(130, 22)
        Me.miDevicesAddNew.Text = "&Add new..."
        '
        'miDevicesDelete
        '
        Me.miDevicesDelete.Name = "miDevicesDelete"
        Me.miDevicesDelete.Size = New System.Drawing.Size(130, 22)
        Me.miDevicesDelete.Text = "Delete..."
        Me.miDevicesDelete.Visible = False
        '
        'DebugToolStripMenuItem
        '
        Me.DebugToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miDebugExportColumnWidths})
        Me.DebugToolStripMenuItem.Name = "DebugToolStripMenuItem"
        Me.DebugToolStripMenuItem.Size = New System.Drawing.Size(54, 20)
        Me.DebugToolStripMenuItem.Text = "Debug"
        Me.DebugToolStripMenuItem.Visible = False
        '
        'miDebugExportColumnWidths
        '
        Me.miDebugExportColumnWidths.Name = "miDebugExportColumnWidths"
        Me.miDebugExportColumnWidths.Size = New System.Drawing.Size(189, 22)
        Me.miDebugExportColumnWidths.Text = "Export column widths"
        '
        'lbHelp
        '
        Me.lbHelp.AutoSize = True
        Me.lbHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbHelp.Location = New System.Drawing.Point(0, 457)
        Me.lbHelp.Name = "lbHelp"
        Me.lbHelp.Size = New System.Drawing.Size(150, 16)
        Me.lbHelp.TabIndex = 2
        Me.lbHelp.Text = "Double-click item to edit"
        '
        'frmDevicesSummary
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(948, 477)
        Me.Controls.Add(Me.lbHelp)
        Me.Controls.Add(Me.lvDevices)
        Me.Controls.Add(Me.msMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.msMain
        Me.Name = "frmDevicesSummary"
        Me.Text = "Devices Manager"
        Me.msMain.ResumeLayout(False)
        Me.msMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvDevices As System.Windows.Forms.ListView
    Friend WithEvents msMain As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miFileSaveAllChanges As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents miFileClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DevicesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDevicesAddNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDevicesDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DebugToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miDebugExportColumnWidths As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lbHelp As System.Windows.Forms.Label
End Class
