Public Enum LogLevelType
    Debug = 0
    Standard = 1
    ''' <summary>
    ''' Bracketed because Error is a Visual Basic keyword.
    ''' </summary>
    [Error] = 2
    Notification = 3
End Enum
