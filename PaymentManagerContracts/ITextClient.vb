''' <summary>
''' A file-based client that processes an input file, sends text and keeps the last received and
''' sent values.
''' </summary>
Public Interface ITextClient

    Inherits IClient

    Property [InputFileName]() As String

    Property [LastReceived]() As String

    Property [LastSent]() As String

    Sub ProcessFile()

    Function Send(ByVal message As String) As Boolean


    Property [Settings]() As ISettings

End Interface
