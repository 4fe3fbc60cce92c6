' Stand-in for the Visual Basic Power Packs shapes (Microsoft.VisualBasic.PowerPacks), which no
' package serves here. Only the members that frmSchedule.Designer.vb calls: a ShapeContainer control
' that holds shapes and paints its LineShapes.
Namespace Global.Microsoft.VisualBasic.PowerPacks

    Public MustInherit Class Shape
        Public Property Name As String
        Friend MustOverride Sub Draw(g As Graphics)
    End Class

    Public Class LineShape
        Inherits Shape
        Public Property X1 As Integer
        Public Property Y1 As Integer
        Public Property X2 As Integer
        Public Property Y2 As Integer

        Friend Overrides Sub Draw(g As Graphics)
            g.DrawLine(SystemPens.ControlText, X1, Y1, X2, Y2)
        End Sub
    End Class

    Public Class ShapeContainer
        Inherits Control

        Public ReadOnly Property Shapes As New ShapeCollection(Me)

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each s As Shape In Shapes
                s.Draw(e.Graphics)
            Next
        End Sub

        Public Class ShapeCollection
            Inherits List(Of Shape)
            Private ReadOnly Owner As ShapeContainer

            Friend Sub New(Owner As ShapeContainer)
                Me.Owner = Owner
            End Sub

            Public Overloads Sub AddRange(Shapes() As Shape)
                MyBase.AddRange(Shapes)
                Owner.Invalidate()
            End Sub
        End Class
    End Class

End Namespace
