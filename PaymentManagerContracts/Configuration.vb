''' <summary>
''' The sections of the "PaymentManagerConfiguration" group in the service's configuration file.
''' </summary>
Public Class CloseBillConfiguration
    Inherits ConfigurationSection

    ''' <summary>
    ''' When the Method attribute is omitted, the DefaultValue applies and Method reads as SOCKET.
    ''' </summary>
    <ConfigurationProperty("Method", DefaultValue:=POSRouteType.SOCKET)>
    Public Property Method() As POSRouteType
        Get
            ' The section indexer returns Object. The cast cannot meet Nothing because the
            ' property declares a default.
            Return CType(Me("Method"), POSRouteType)
        End Get
        Set(ByVal value As POSRouteType)
            Me("Method") = value
        End Set
    End Property

    ''' <summary>
    ''' An omitted string attribute reads back as its empty default rather than Nothing, so callers
    ''' can use the value without a null check.
    ''' </summary>
    <ConfigurationProperty("IPAddress", DefaultValue:="")>
    Public Property IPAddress() As String
        Get
            Return CType(Me("IPAddress"), String)
        End Get
        Set(ByVal value As String)
            Me("IPAddress") = value
        End Set
    End Property

    ''' <summary>
    ''' An omitted PortNumber reads as 0. No validator attribute is declared, so this class accepts
    ''' any integer, including 0 and negative values.
    ''' </summary>
    <ConfigurationProperty("PortNumber", DefaultValue:=0)>
    Public Property PortNumber() As Integer
        Get
            Return CInt(Me("PortNumber"))
        End Get
        Set(ByVal value As Integer)
            Me("PortNumber") = value
        End Set
    End Property

    <ConfigurationProperty("FilePath", DefaultValue:="")>
    Public Property FilePath() As String
        Get
            Return CType(Me("FilePath"), String)
        End Get
        Set(ByVal value As String)
            Me("FilePath") = value
        End Set
    End Property

    <ConfigurationProperty("Wildcard", DefaultValue:="")>
    Public Property Wildcard() As String
        Get
            Return CType(Me("Wildcard"), String)
        End Get
        Set(ByVal value As String)
            Me("Wildcard") = value
        End Set
    End Property

    <ConfigurationProperty("FileExtension", DefaultValue:="")>
    Public Property FileExtension() As String
        Get
            Return CType(Me("FileExtension"), String)
        End Get
        Set(ByVal value As String)
            Me("FileExtension") = value
        End Set
    End Property
End Class

''' <summary>
''' The same fields as CloseBillConfiguration, for the till that validates waiters.
''' </summary>
Public Class WaiterValidationConfiguration
    Inherits CloseBillConfiguration
End Class

''' <summary>
''' This section holds only a port and a file extension. It has none of CloseBillConfiguration's
''' Method, address, path or wildcard fields.
''' </summary>
Public Class VATConfiguration
    Inherits ConfigurationSection

    <ConfigurationProperty("PortNumber", DefaultValue:=0)>
    Public Property PortNumber() As Integer
        Get
            Return CInt(Me("PortNumber"))
        End Get
        Set(ByVal value As Integer)
            Me("PortNumber") = value
        End Set
    End Property

    <ConfigurationProperty("FileExtension", DefaultValue:="")>
    Public Property FileExtension() As String
        Get
            Return CType(Me("FileExtension"), String)
        End Get
        Set(ByVal value As String)
            Me("FileExtension") = value
        End Set
    End Property
End Class

Public Class EntryPointConfiguration
    Inherits ConfigurationSection

    <ConfigurationProperty("PortNumber", DefaultValue:=0)>
    Public Property PortNumber() As Integer
        Get
            Return CInt(Me("PortNumber"))
        End Get
        Set(ByVal value As Integer)
            Me("PortNumber") = value
        End Set
    End Property

    ''' <summary>
    ''' LegacyMode reads as False when the attribute is absent.
    ''' </summary>
    <ConfigurationProperty("LegacyMode", DefaultValue:=False)>
    Public Property LegacyMode() As Boolean
        Get
            Return CBool(Me("LegacyMode"))
        End Get
        Set(ByVal value As Boolean)
            Me("LegacyMode") = value
        End Set
    End Property
End Class

''' <summary>
''' A single FilePath serves both directions, while input and output files are told apart only by
''' their separate extensions.
''' </summary>
Public Class TextConfiguration
    Inherits ConfigurationSection

    <ConfigurationProperty("FilePath", DefaultValue:="")>
    Public Property FilePath() As String
        Get
            Return CType(Me("FilePath"), String)
        End Get
        Set(ByVal value As String)
            Me("FilePath") = value
        End Set
    End Property

    <ConfigurationProperty("InputExtension", DefaultValue:="")>
    Public Property InputExtension() As String
        Get
            Return CType(Me("InputExtension"), String)
        End Get
        Set(ByVal value As String)
            Me("InputExtension") = value
        End Set
    End Property

    <ConfigurationProperty("OutputExtension", DefaultValue:="")>
    Public Property OutputExtension() As String
        Get
            Return CType(Me("OutputExtension"), String)
        End Get
        Set(ByVal value As String)
            Me("OutputExtension") = value
        End Set
    End Property
End Class

Public Class POSConfiguration
    Inherits ConfigurationSection

    ''' <summary>
    ''' IsDefaultCollection False means the routes sit inside a PosCollection element rather than
    ''' directly under the section. AddItemName makes each entry a POSRoute element, which matches
    ''' the ElementName override in POSRouteElementCollection.
    ''' </summary>
    <ConfigurationProperty("PosCollection", IsDefaultCollection:=False)>
    <ConfigurationCollection(GetType(POSRouteElement), AddItemName:="POSRoute")>
    Public ReadOnly Property PosCollection() As POSRouteElementCollection
        Get
            ' There is no setter. Routes change through AddPOSRoute and DeletePOSRoute on the
            ' returned collection.
            Return CType(Me("PosCollection"), POSRouteElementCollection)
        End Get
    End Property
End Class

''' <summary>
''' The routes of POSConfiguration, keyed by Identifier (a socket till's IP address or a text
''' till's wildcard).
''' </summary>
Public Class POSRouteElementCollection
    Inherits ConfigurationElementCollection

    ''' <summary>
    ''' AddRemoveClearMap lets the file hold remove and clear entries alongside the POSRoute add
    ''' entries. Elements are matched by the key that GetElementKey returns.
    ''' </summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.AddRemoveClearMap
        End Get
    End Property

    Protected Overrides ReadOnly Property ElementName() As String
        Get
            Return "POSRoute"
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New POSRouteElement()
    End Function

    ''' <summary>
    ''' The key comes from Identifier, so it depends on PosType. A TEXT route with Wildcard W is
    ''' keyed by W. A SOCKET route with IPAddress A is keyed by A, and neither PortNumber nor
    ''' PEDIPAddress plays any part.
    ''' </summary>
    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        Return CType(element, POSRouteElement).Identifier
    End Function

    ''' <summary>
    ''' This is a public entry to the protected BaseAdd, which keys the element through
    ''' GetElementKey when it is added.
    ''' </summary>
    Public Sub AddPOSRoute(ByVal element As POSRouteElement)
        BaseAdd(element)
    End Sub

    ''' <summary>
    ''' The identifier must be the route's Identifier value: its wildcard for a TEXT route,
    ''' otherwise its IPAddress.
    ''' </summary>
    Public Sub DeletePOSRoute(ByVal identifier As String)
        BaseRemove(identifier)
    End Sub
End Class

Public Class POSRouteElement
    Inherits ConfigurationElement

    ''' <summary>
    ''' Identifier is not a ConfigurationProperty, so it is never written to the file. It is
    ''' computed on every read, and any PosType other than TEXT falls back to IPAddress.
    ''' </summary>
    Public ReadOnly Property Identifier() As String
        Get
            If PosType = POSRouteType.TEXT Then
                Return Wildcard
            End If
            Return IPAddress
        End Get
    End Property

    <ConfigurationProperty("Description", DefaultValue:="")>
    Public Property Description() As String
        Get
            Return CType(Me("Description"), String)
        End Get
        Set(ByVal value As String)
            Me("Description") = value
        End Set
    End Property

    ''' <summary>
    ''' Because the default is SOCKET, a route without a PosType attribute is keyed by its
    ''' IPAddress.
    ''' </summary>
    <ConfigurationProperty("PosType", DefaultValue:=POSRouteType.SOCKET)>
    Public Property PosType() As POSRouteType
        Get
            Return CType(Me("PosType"), POSRouteType)
        End Get
        Set(ByVal value As POSRouteType)
            Me("PosType") = value
        End Set
    End Property

    <ConfigurationProperty("IPAddress", DefaultValue:="")>
    Public Property IPAddress() As String
        Get
            Return CType(Me("IPAddress"), String)
        End Get
        Set(ByVal value As String)
            Me("IPAddress") = value
        End Set
    End Property

    ''' <summary>
    ''' The port is not part of the key. Two socket routes with the same IPAddress but different
    ''' ports therefore share a key in POSRouteElementCollection.
    ''' </summary>
    <ConfigurationProperty("PortNumber", DefaultValue:=0)>
    Public Property PortNumber() As Integer
        Get
            Return CInt(Me("PortNumber"))
        End Get
        Set(ByVal value As Integer)
            Me("PortNumber") = value
        End Set
    End Property

    <ConfigurationProperty("Wildcard", DefaultValue:="")>
    Public Property Wildcard() As String
        Get
            Return CType(Me("Wildcard"), String)
        End Get
        Set(ByVal value As String)
            Me("Wildcard") = value
        End Set
    End Property

    ''' <summary>
    ''' PEDIPAddress is stored apart from IPAddress and never used as a key, so several routes may
    ''' carry the same value.
    ''' </summary>
    <ConfigurationProperty("PEDIPAddress", DefaultValue:="")>
    Public Property PEDIPAddress() As String
        Get
            Return CType(Me("PEDIPAddress"), String)
        End Get
        Set(ByVal value As String)
            Me("PEDIPAddress") = value
        End Set
    End Property
End Class
