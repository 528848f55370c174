' Stand-in for VB PowerPacks' shapes, which can't be had here: a container that paints its
' shapes, and an oval that paints its fill colour (solid, or a gradient towards the gradient
' colour) and its border.

Namespace Microsoft.VisualBasic.PowerPacks

    ''' <summary>
    ''' A ShapeCollection sets each added shape's Parent to its container and repaints the whole
    ''' container. Each paint of the container draws every shape in the order added, with
    ''' antialiasing, then raises that shape's Paint event. Refresh repaints only the shape's own
    ''' bounds, and does nothing until the shape has a parent.
    ''' </summary>
    Public Enum FillStyle
        Transparent
        Solid
    End Enum

    Public Enum FillGradientStyle
        None
        BackwardDiagonal
    End Enum

    Public MustInherit Class Shape
        Public Event Paint As PaintEventHandler

        Public Property Name As String
        Public Property Location As Point
        Public Property Size As Size
        Public Property Parent As ShapeContainer

        Public Sub Refresh()
            If Parent IsNot Nothing Then Parent.Invalidate(New Rectangle(Location, Size))
        End Sub

        Friend Sub DrawShape(e As PaintEventArgs)
            Draw(e.Graphics)
            RaiseEvent Paint(Me, e)
        End Sub

        Protected MustOverride Sub Draw(graphics As Graphics)
    End Class

    Public Class OvalShape
        Inherits Shape

        Public Property BorderColor As Color = Color.Black
        Public Property FillColor As Color = Color.Transparent
        Public Property FillGradientColor As Color = Color.Transparent
        Public Property FillGradientStyle As FillGradientStyle
        Public Property FillStyle As FillStyle

        Protected Overrides Sub Draw(graphics As Graphics)
            Dim bounds As New Rectangle(Location, Size)
            If FillStyle = FillStyle.Solid Then
                If FillGradientStyle = FillGradientStyle.None Then
                    Using brush As New SolidBrush(FillColor)
                        graphics.FillEllipse(brush, bounds)
                    End Using
                Else
                    Using brush As New Drawing2D.LinearGradientBrush(bounds, FillColor, FillGradientColor, Drawing2D.LinearGradientMode.BackwardDiagonal)
                        graphics.FillEllipse(brush, bounds)
                    End Using
                End If
            End If
            Using pen As New Pen(BorderColor)
                graphics.DrawEllipse(pen, bounds)
            End Using
        End Sub
    End Class

    Public Class ShapeCollection
        Private ReadOnly mOwner As ShapeContainer
        Private ReadOnly mShapes As New List(Of Shape)

        Friend Sub New(owner As ShapeContainer)
            mOwner = owner
        End Sub

        Public Sub AddRange(shapes As Shape())
            For Each s In shapes
                s.Parent = mOwner
                mShapes.Add(s)
            Next
            mOwner.Invalidate()
        End Sub

        Friend ReadOnly Property Items As List(Of Shape)
            Get
                Return mShapes
            End Get
        End Property
    End Class

    Public Class ShapeContainer
        Inherits UserControl

        Public ReadOnly Property Shapes As ShapeCollection

        Public Sub New()
            Shapes = New ShapeCollection(Me)
            BackColor = Color.Transparent
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            For Each s In Shapes.Items
                s.DrawShape(e)
            Next
        End Sub
    End Class

End Namespace
