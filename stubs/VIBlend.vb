' Stand-in for VIBlend's WinForms buttons, which can't be had here: a plain button with the
' members the monitor's designer sets, and a split button that drops down its menu.

Namespace VIBlend.Utilities

    Public Enum VIBLEND_THEME
        [DEFAULT]
    End Enum

End Namespace

Namespace VIBlend.WinForms.Controls

    Public Enum ButtonBorderStyle
        Sharp
    End Enum

    Public Class vButton
        Inherits Button

        Public Property AllowAnimations As Boolean
        Public Property BorderStyle As ButtonBorderStyle
        Public Property HoverEffectsEnabled As Boolean
        Public Property ImageAbsolutePosition As Point
        Public Property PaintDefaultFill As Boolean
        Public Property PaintDefaultStateFill As Boolean
        Public Property RoundedCornersMask As Byte
        Public Property RoundedCornersRadius As Integer
        Public Property StyleKey As String
        Public Property UseThemeTextColor As Boolean
        Public Property VIBlendTheme As VIBlend.Utilities.VIBLEND_THEME
    End Class

    ''' <summary>
    ''' A click on the arrow at the right edge drops down the menu; a click elsewhere is a click.
    ''' </summary>
    Public Class vSplitButton
        Inherits vButton

        Public Property DropDownButtonWidth As Integer
        Public ReadOnly Property DropDownMenu As New ContextMenuStrip()

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If e.X >= Width - DropDownButtonWidth Then
                DropDownMenu.Show(Me, New Point(0, Height))
            Else
                MyBase.OnMouseUp(e)
            End If
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim x = Width - DropDownButtonWidth
            e.Graphics.DrawLine(Pens.Gray, x, 4, x, Height - 4)
            e.Graphics.FillPolygon(Brushes.Black, {New Point(x + 2, Height \ 2 - 2), New Point(Width - 2, Height \ 2 - 2), New Point(x + DropDownButtonWidth \ 2, Height \ 2 + 2)})
        End Sub
    End Class

End Namespace
