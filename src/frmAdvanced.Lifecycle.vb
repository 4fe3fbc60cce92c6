' Holds the form's monitoring and shell-process state, builds the designer controls when
' constructed, and frees designer components before the base form disposes.
Imports System.Runtime.InteropServices
Partial Public Class frmAdvanced
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Private WithEvents MonitoredCommStream As CComStream = Nothing
    Private MonitoredDataText As String = ""
    Private MonitoredDataReceived As Boolean = False
    Private DataLogged As Boolean = False
    Private WithEvents ShellProcess As System.Diagnostics.Process = Nothing
    Private taskCheckBoxes As System.Windows.Forms.CheckBox() = {}
    Private ExpectingData As Boolean = False
    Private IsReading As Boolean = False
    Private EmulatedModemStatusChanged As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are freed only on an explicit Dispose, when disposing is True.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally, so the base form is disposed even if freeing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
