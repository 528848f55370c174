''' <summary>
''' Four distinct levels valued zero to three; every other name is an alias sharing one of those
''' values.
''' </summary>
Public Enum LogLevelType
    Debug = 0
    Standard = 1
    [Error] = 2
    Notification = 3
    Info = Standard
    Normal = Standard
    Information = Standard
    Minimum = Debug
    Fine = Debug
    All = Debug
    ErrorMessage = [Error]
    FatalError = [Error]
End Enum
