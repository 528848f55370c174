''' <summary>
''' Gives a port number and a file extension for VAT settings.
''' </summary>
Public Interface IVATSettings

    Property [PortNumber]() As Integer

    Property [FileExtension]() As String

End Interface
