''' <summary>
''' A menu icon that MainForm declares and does not place.
''' </summary>
Public Class ucMenuPos
    Inherits UserControl
End Class
