''' <summary>
''' Holds display text plus a numeric or text tag; ToString returns the display text, which list
''' controls show.
''' </summary>
Public Class ComboBoxItem
    Public TagID As Integer
    Public TagText As String
    Public DisplayText As String

    Public Sub New(ByVal DisplayText As String, ByVal TagID As Integer)
        Me.DisplayText = DisplayText
        Me.TagID = TagID
        Me.TagText = ""
    End Sub

    Public Sub New(ByVal DisplayText As String, ByVal TagText As String)
        Me.DisplayText = DisplayText
        ' Text-tagged items get TagID -1; numeric ones get empty TagText.
        Me.TagID = -1
        Me.TagText = TagText
    End Sub

    Public Overrides Function ToString() As String
        Return DisplayText
    End Function
End Class
