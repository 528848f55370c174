' Holds the data shared by every POS route; the XmlInclude attributes let XmlSerializer write and
' read socket and text route subclasses through this base type.
Imports PaymentManagerContracts

<System.Xml.Serialization.XmlInclude(GetType(SocketPOSRoute))> <System.Xml.Serialization.XmlInclude(GetType(TextPOSRoute))> _
Public Class POSRoute
    Inherits BaseSettings
    Implements IPOSRoute

    Public Property Description As String Implements IPOSRoute.Description
    Public Property Method As POSRouteType Implements IPOSRoute.Method
    Public Property PEDIPAddress As String Implements IPOSRoute.PEDIPAddress
End Class
