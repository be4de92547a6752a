' Stand-in for Microsoft.VisualBasic.PowerPacks, which is not to be had here, with only what
' program 002's Form1 calls: a ShapeContainer that draws its shapes on its parent's surface
' (so it hides none of the parent's controls), RectangleShape and FillStyle.
Namespace Global.Microsoft.VisualBasic.PowerPacks

    Public Enum FillStyle
        Transparent
        Solid
    End Enum

    Public Class ShapeContainer
        Inherits Control

        Public ReadOnly Shapes As ShapeCollection

        Public Sub New()
            Shapes = New ShapeCollection(Me)
            Visible = False
        End Sub

        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            If Parent IsNot Nothing Then AddHandler Parent.Paint, AddressOf PaintShapes
        End Sub

        Private Sub PaintShapes(sender As Object, e As PaintEventArgs)
            For Each s In Shapes.Items
                If s.Visible Then s.Draw(e.Graphics)
            Next
        End Sub

        Friend Sub Redraw()
            If Parent IsNot Nothing Then Parent.Invalidate()
        End Sub
    End Class

    Public Class ShapeCollection
        Friend ReadOnly Items As New List(Of Shape)
        Private ReadOnly owner As ShapeContainer

        Friend Sub New(owner As ShapeContainer)
            Me.owner = owner
        End Sub

        Public Sub AddRange(shapes As Shape())
            For Each s In shapes
                s.Parent = owner
            Next
        End Sub
    End Class

    Public MustInherit Class Shape
        Private container As ShapeContainer
        Private shown As Boolean = True

        Public Property Name As String

        ''' <summary>
        ''' Setting it puts the shape into that container.
        ''' </summary>
        Public Property Parent As ShapeContainer
            Get
                Return container
            End Get
            Set(value As ShapeContainer)
                container = value
                ' Setting Parent again adds the shape to the new container's list and leaves it in
                ' the old one's, where PowerPacks moves the shape from one container to the other.
                value.Shapes.Items.Add(Me)
                Redraw()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return shown
            End Get
            Set(value As Boolean)
                shown = value
                Redraw()
            End Set
        End Property

        Protected Sub Redraw()
            If container IsNot Nothing Then container.Redraw()
        End Sub

        Friend MustOverride Sub Draw(g As Graphics)
    End Class

    Public Class RectangleShape
        Inherits Shape
        Private area As Rectangle
        Private border As Color = Color.Black
        Private borderPixels As Integer = 1
        Private fill As Color = Color.Transparent
        Private style As FillStyle = FillStyle.Transparent

        ' Not drawn: the shape's back is transparent, and no gradient style is offered.
        Public Property BackColor As Color
        Public Property FillGradientColor As Color

        Public Property BorderColor As Color
            Get
                Return border
            End Get
            Set(value As Color)
                border = value
                Redraw()
            End Set
        End Property

        Public Property BorderWidth As Integer
            Get
                Return borderPixels
            End Get
            Set(value As Integer)
                borderPixels = value
                Redraw()
            End Set
        End Property

        Public Property FillColor As Color
            Get
                Return fill
            End Get
            Set(value As Color)
                fill = value
                Redraw()
            End Set
        End Property

        Public Property FillStyle As FillStyle
            Get
                Return style
            End Get
            Set(value As FillStyle)
                style = value
                Redraw()
            End Set
        End Property

        Public Property Location As Point
            Get
                Return area.Location
            End Get
            Set(value As Point)
                area.Location = value
                Redraw()
            End Set
        End Property

        Public Property Size As Size
            Get
                Return area.Size
            End Get
            Set(value As Size)
                area.Size = value
                Redraw()
            End Set
        End Property

        Public Property Left As Integer
            Get
                Return area.X
            End Get
            Set(value As Integer)
                area.X = value
                Redraw()
            End Set
        End Property

        Public Property Top As Integer
            Get
                Return area.Y
            End Get
            Set(value As Integer)
                area.Y = value
                Redraw()
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return area.Width
            End Get
            Set(value As Integer)
                area.Width = value
                Redraw()
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return area.Height
            End Get
            Set(value As Integer)
                area.Height = value
                Redraw()
            End Set
        End Property

        Friend Overrides Sub Draw(g As Graphics)
            If style = FillStyle.Solid Then
                Using b As New SolidBrush(fill)
                    g.FillRectangle(b, area)
                End Using
            End If
            Using p As New Pen(border, borderPixels)
                g.DrawRectangle(p, area)
            End Using
        End Sub
    End Class

End Namespace
