''' <summary>
''' Gives the file path plus input and output extensions for text exchange.
''' </summary>
Public Interface ITextSettings

    Property [FilePath]() As String

    Property [InputExtension]() As String

    Property [OutputExtension]() As String

End Interface
