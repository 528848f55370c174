''' <summary>
''' Two POSRoute kinds, each exposing its data through its contract interface: SocketPOSRoute holds
''' an IP address and port number, and TextPOSRoute holds a Wildcard string.
''' </summary>
Public Class SocketPOSRoute
    Inherits POSRoute
    Implements PaymentManagerContracts.ISocketPOSRoute

    Public Property IPAddress As String Implements PaymentManagerContracts.ISocketPOSRoute.IPAddress
    Public Property PortNumber As Integer Implements PaymentManagerContracts.ISocketPOSRoute.PortNumber
End Class

Public Class TextPOSRoute
    Inherits POSRoute
    Implements PaymentManagerContracts.ITextPOSRoute

    Public Property Wildcard As String Implements PaymentManagerContracts.ITextPOSRoute.Wildcard
End Class
