''' <summary>
''' Contract for a component that accepts and writes one log entry at a time.
''' </summary>
Public Interface ILogManager
    Sub WriteLog(ByVal logEntry As ILogEntry)
End Interface
