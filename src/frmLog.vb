''' <summary>
''' Shows log lines in a list box, starting with the console logger's saved log file and scrolling
''' to each newly added line.
''' </summary>
Public Class frmLog

    Public Sub DisplayLog(ByVal logStr As String)
        lbLog.Items.Add(logStr)
        ' Selecting the last item scrolls it into view.
        lbLog.SelectedIndex = lbLog.Items.Count - 1
    End Sub

    Private Sub frmLog_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        lbLog.Items.Clear()
        ' The window opens on what the console logger has written to its log file so far
        LogConsole.SaveFile()
        If IO.File.Exists(LogConsole.PathLog) Then Array.ForEach(IO.File.ReadAllLines(LogConsole.PathLog), AddressOf DisplayLog)
    End Sub

    Private Sub frmLog_Resize(sender As System.Object, e As System.EventArgs) Handles MyBase.Resize
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        On Error Resume Next
        With lbLog
            ' Size follows the form, with margins taken from the list's own Left and Top. At Width
            ' 400 and Left 10, the list gets 360.
            .Width = Me.Width - (.Left * 4)
            .Height = Me.Height - (.Left * 4) - (.Top * 2)

        End With
    End Sub
End Class
