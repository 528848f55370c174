''' <summary>
''' Adds an IP address and port number to a POS route.
''' </summary>
Public Interface ISocketPOSRoute
    Inherits IPOSRoute

    Property [IPAddress]() As String

    Property [PortNumber]() As Integer

End Interface
