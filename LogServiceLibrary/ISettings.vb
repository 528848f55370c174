''' <summary>
''' Contract for settings objects that expose only a read-only name.
''' </summary>
Public Interface ISettings
    ReadOnly Property Name() As String
End Interface
