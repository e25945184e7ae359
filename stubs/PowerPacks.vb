' Stand-in for Microsoft.VisualBasic.PowerPacks (Visual Basic Power Packs, not in Mono): a
' ShapeContainer holding LineShapes, as the import screen uses them to draw its separator lines.
' Both are plain controls; a LineShape covers the rectangle between its two end points, which
' are given in its container's coordinates, and draws the line in its ForeColor.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.PowerPacks

    Public Class ShapeContainer
        Inherits Control
    End Class

    Public Class LineShape
        Inherits Control

        Private p1 As Point, p2 As Point

        Public Property X1 As Integer
            Get
                Return p1.X
            End Get
            Set(ByVal value As Integer)
                p1.X = value : Place()
            End Set
        End Property

        Public Property Y1 As Integer
            Get
                Return p1.Y
            End Get
            Set(ByVal value As Integer)
                p1.Y = value : Place()
            End Set
        End Property

        Public Property X2 As Integer
            Get
                Return p2.X
            End Get
            Set(ByVal value As Integer)
                p2.X = value : Place()
            End Set
        End Property

        Public Property Y2 As Integer
            Get
                Return p2.Y
            End Get
            Set(ByVal value As Integer)
                p2.Y = value : Place()
            End Set
        End Property

        Private Sub Place()
            Bounds = New Rectangle(Math.Min(p1.X, p2.X), Math.Min(p1.Y, p2.Y), Math.Abs(p2.X - p1.X) + 1, Math.Abs(p2.Y - p1.Y) + 1)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using pen As New Pen(ForeColor)
                e.Graphics.DrawLine(pen, p1.X - Left, p1.Y - Top, p2.X - Left, p2.Y - Top)
            End Using
        End Sub
    End Class

End Namespace
