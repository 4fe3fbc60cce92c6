''' <summary>
''' Pairs a TextBox with a focus flag; Find searches a caller-owned array by reference and can
''' append a new unfocused entry.
''' </summary>
Public Class CTextBoxHandler
    Public TextBox As System.Windows.Forms.TextBox
    Public GotFocus As Boolean   

    Public Sub New(ByVal TextBox As System.Windows.forms.TextBox, ByVal GotFocus As Boolean)
        Me.TextBox = TextBox
        Me.GotFocus = GotFocus
    End Sub  

    Public Shared Function Find(ByRef TextBoxHandlers() As CTextBoxHandler, ByVal TextBox As System.Windows.Forms.TextBox, Optional ByVal CreateIfNotExist As Boolean = True) As CTextBoxHandler
        Dim i As Integer
        Dim TextBoxHandler As CTextBoxHandler

        For i = 0 To TextBoxHandlers.Length - 1
            If TextBoxHandlers(i).TextBox Is TextBox Then Return TextBoxHandlers(i)
        Next i

        ' Stays Nothing when no match exists and creation is off.
        Find = Nothing
        If CreateIfNotExist = True Then
            ' Grows the ByRef array by one, e.g. length 3 to 4, so the new entry lands at index 3.
            ReDim Preserve TextBoxHandlers(TextBoxHandlers.Length)
            TextBoxHandler = New CTextBoxHandler(TextBox, False)
            TextBoxHandlers(TextBoxHandlers.Length - 1) = TextBoxHandler
            Find = TextBoxHandler
        End If
    End Function
End Class
