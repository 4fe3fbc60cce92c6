Option Explicit On
Module modSiteFolderCleaner

  ''' <summary>
  ''' Example: "Site A (x, y).csv" gives FileTitle "Site A", UserNames " (x, y)" with its leading
  ''' space, and FileExtension ".csv". It always returns True.
  ''' </summary>
  Public Function SplitFilename(ByVal Filename As String, ByRef FileTitle As String, ByRef UserNames As String, ByRef FileExtension As String) As Boolean
    'Returns parts of the filename based on an expected format
    'For a filename with extension: FileTitle will not include the dot and FileExtension will
    'Splitting up places the list of user names into brackets, shortly after the nick names
    Dim NamesStart As Integer, namesEnd As Integer
    Dim TitleNoExtension As String = IO.Path.GetFileNameWithoutExtension(Filename)
    FileExtension = Microsoft.VisualBasic.Right(Filename, Filename.Length - TitleNoExtension.Length)
    FileTitle = TitleNoExtension
    UserNames = ""
    NamesStart = InStr(1, TitleNoExtension, " (")
    If NamesStart > 0 Then
      namesEnd = InStrRev(TitleNoExtension, ")")
      ' The last ")" must come after " (". Otherwise the whole title stays in FileTitle and
      ' UserNames is empty.
      If namesEnd > NamesStart Then
        FileTitle = Mid(TitleNoExtension, 1, NamesStart - 1)
        UserNames = Mid(TitleNoExtension, NamesStart, namesEnd - NamesStart + 1)
      End If
    End If
    Return True
  End Function

End Module
