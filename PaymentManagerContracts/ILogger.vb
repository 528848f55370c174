''' <summary>
''' Defines log categories and the logger contract. WriteLog's integer category is filled with 0, 1
''' or a LogType value cast to Integer.
''' </summary>
Public Enum LogType
    Normal
    diagnostic
    warning
    [Error]
End Enum

Public Interface ILogger

    Event LogToClient As EventHandler(Of LogToClientEventArgs)

    Sub WriteLog(ByVal logText As String, ByVal category As Integer, ByVal logLevel As LogServiceLibrary.LogLevelType)

    Sub WriteExceptionLog(ByVal logText As String)

    Sub Start()

    Sub [Stop]()

End Interface
