''' <summary>
''' Contract for a log entry whose whole content is one read-write text property.
''' </summary>
Public Interface ILogEntry
    Property LogText() As String
End Interface
