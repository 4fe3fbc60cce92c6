''' <summary>
''' Asks the user for a folder, starting at RootPath. Returns False when the user cancels;
''' otherwise SelectedPath holds the chosen folder.
''' </summary>
Public Class frmSelectPath

    Public Shared Function SelectPath(ByVal RootPath As String, ByRef SelectedPath As String, Optional ByVal Message As String = "") As Boolean
        Using FolderDialog As New FolderBrowserDialog
            FolderDialog.SelectedPath = RootPath
            FolderDialog.Description = Message
            If FolderDialog.ShowDialog() <> DialogResult.OK Then Return False
            SelectedPath = FolderDialog.SelectedPath
        End Using
        Return True
    End Function

End Class
