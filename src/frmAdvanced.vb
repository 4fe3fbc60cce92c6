Imports System.ComponentModel
Imports System.IO
Imports System.IO.Ports
Imports System.Security.Permissions

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmAdvanced
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtGenSiteModemCOM As System.Windows.Forms.TextBox
    Friend WithEvents btnGenMissingDialList As System.Windows.Forms.Button
    Friend WithEvents txtPathFolderExcludeDevices As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents cmbGenSitesTargetVer As System.Windows.Forms.ComboBox
    Friend WithEvents cmbGenSitesFilter As System.Windows.Forms.ComboBox

    Private Const STR_CAPTION As String = "Dev. Tools"

    ' Used when tracking file system items with list views
    Private IsFileExplorerCancelled As Boolean

    ' Snooping on the serial comm monitor

    ' Upload files to device
    Private ProgressUploader As Integer

    ' Logging the data of the modem input
    ''' <summary>
    ''' StreamWriter buffers its output, so logged text may not reach the file until the writer is
    ''' flushed or closed. A writer that is dropped without closing keeps the file open and can lose
    ''' its tail.
    ''' </summary>
    Private fsLogRX As StreamWriter

    ' Fake modem

    ' Shell process

    ' Site folder clean

    ' Emulated modem state

    Private Const STR_FAKE_MODEM_START As String = "Press to START"
    ''' <summary>
    ''' The start and stop captions are the only two labels defined for the emulated modem button.
    ''' Change them together so the two states stay distinct.
    ''' </summary>
    Private Const STR_FAKE_MODEM_STOP As String = "Press to STOP"


End Class
