'''<summary>
'''Represents every POS defined in TextPosRoutes.config with all properties defined in configuration 
'''and additional property - client.
'''</summary>
Public Interface ITextPOS
    Inherits IPOS

    ''' <summary>
    ''' This mirrors ITextPOSRoute.Wildcard, just as ISocketPOS mirrors the address and port of
    ''' ISocketPOSRoute.
    ''' </summary>
    Property [Wildcard]() As String

End Interface
