' Reads the application's configuration file into plain settings objects: close bill, waiter
' validation, VAT, entry point and text settings, plus the POS route list and the log path. Each
' configuration section is exposed read-only through a property that reads it from the opened
' configuration. Each settings group has a private interface-typed member that satisfies ISettings
' and a public concrete-typed wrapper that XmlSerializer can handle. Constructing from
' configuration also sets the global legacy mode flag.
Imports System.Configuration
Imports LogServiceLibrary
Imports PaymentManagerContracts

Public Class Settings
    Implements PaymentManagerContracts.ISettings, IPaymentManagerConfiguration

    ''' <summary>
    ''' Opened in both constructors; every configuration property getter reads its section from this
    ''' object, so section values come from the file as this instance's constructor opened it.
    ''' </summary>
    Private mConfiguration As System.Configuration.Configuration
    ''' <summary>
    ''' Gives empty settings groups without copying any values, as the public parameterless
    ''' constructor that XmlSerializer requires; the configuration file is still opened.
    ''' </summary>
    Public Sub New()
        mConfiguration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Me.CloseBillSettings = New CloseBillSettings()
        Me.POSRoutes = New POSRouteCollection()
        Me.EntrypointSettings = New EntrypointSettings()
        Me.TextSettings = New TextSettings()
        Me.VATSettings = New VATSettings()
        Me.WaiterValidationSettings = New WaiterValidationSettings()
    End Sub
    ''' <summary>
    ''' Copies every value out of the configuration sections into the settings groups; the Boolean
    ''' argument only selects this overload.
    ''' </summary>
    Public Sub New(loadFromConfiguration As Boolean)
        mConfiguration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        ' If the LogWriterConfig group or its FileSettings section is missing, or the section is
        ' of another type, this line throws and construction fails.
        LogPath = TryCast(mConfiguration.SectionGroups("LogWriterConfig").Sections("FileSettings"), FileSettings).FilePath
        Me.CloseBillSettings = New CloseBillSettings()
        Me.POSRoutes = New POSRouteCollection()
        Me.EntrypointSettings = New EntrypointSettings()
        Me.TextSettings = New TextSettings()
        Me.VATSettings = New VATSettings()
        Me.WaiterValidationSettings = New WaiterValidationSettings()

        ' Copying into settings objects detaches them from the configuration sections, so they can
        ' be serialized and compared with Equals on their own.
        With Me.CloseBillSettings
            .FileExtension = CloseBillConfiguration.FileExtension
            .FilePath = CloseBillConfiguration.FilePath
            .IPAddress = CloseBillConfiguration.IPAddress
            .Method = CloseBillConfiguration.Method
            .PortNumber = CloseBillConfiguration.PortNumber
            .Wildcard = CloseBillConfiguration.Wildcard
        End With

        With Me.WaiterValidationSettings
            .FileExtension = WaiterValidationConfiguration.FileExtension
            .FilePath = WaiterValidationConfiguration.FilePath
            .IPAddress = WaiterValidationConfiguration.IPAddress
            .Method = WaiterValidationConfiguration.Method
            .PortNumber = WaiterValidationConfiguration.PortNumber
            .Wildcard = WaiterValidationConfiguration.Wildcard
        End With

        ' VAT settings take only an extension and a port from their section.
        With Me.VATSettings
            .FileExtension = VATConfiguration.FileExtension
            .PortNumber = VATConfiguration.PortNumber
        End With

        With Me.EntrypointSettings
            .PortNumber = EntryPointConfiguration.PortNumber
            .LegacyMode = EntryPointConfiguration.LegacyMode
        End With

        With Me.TextSettings
            .FilePath = TextConfiguration.FilePath
            .InputExtension = TextConfiguration.InputExtension
            .OutputExtension = TextConfiguration.OutputExtension
        End With

        ' Routes are rebuilt in configuration order by PosType: SOCKET gives a SocketPOSRoute with
        ' IP address and port, TEXT gives a TextPOSRoute with a wildcard, and any other type is
        ' skipped. For example, a SOCKET entry followed by a TEXT entry yields a two-item list
        ' holding a SocketPOSRoute and then a TextPOSRoute.
        Dim correspondingList As New List(Of POSRoute)()

        For Each route As POSRouteElement In Me.POSConfiguration.PosCollection
            Select Case route.PosType
                Case POSRouteType.SOCKET
                    Dim sRoute As New SocketPOSRoute()
                    sRoute.Description = route.Description
                    sRoute.IPAddress = route.IPAddress
                    sRoute.Method = route.PosType
                    sRoute.PEDIPAddress = route.PEDIPAddress
                    sRoute.PortNumber = route.PortNumber
                    correspondingList.Add(sRoute)
                    Exit Select
                Case POSRouteType.TEXT
                    Dim tRoute As New TextPOSRoute()
                    tRoute.Description = route.Description
                    tRoute.Method = route.PosType
                    tRoute.PEDIPAddress = route.PEDIPAddress
                    tRoute.Wildcard = route.Wildcard
                    correspondingList.Add(tRoute)
                    Exit Select
            End Select
        Next

        ' Assigning through the POSRoutes setter copies the list into the collection's IPOSRoute
        ' store.
        With Me.POSRoutes
            .POSRoutes = correspondingList
        End With

        ' Each construction from configuration overwrites this global flag with the entry point
        ' section's value.
        modGlobal.LegacyMode = EntryPointConfiguration.LegacyMode
    End Sub

    Property LogPath As String Implements PaymentManagerContracts.ISettings.LogPath

    ''' <summary>
    ''' Returns True when the other object is a Settings, LogPath matches ignoring case, and the
    ''' five settings groups are equal by their own Equals; POSRoutes take no part. For example,
    ''' LogPath values that differ only in letter case still compare equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other = TryCast(obj, Settings)

        If other IsNot Nothing AndAlso LogPath?.ToLowerInvariant() = other.LogPath?.ToLowerInvariant() AndAlso _
            Me.CloseBillSettings.Equals(other.CloseBillSettings) AndAlso _
            Me.EntrypointSettings.Equals(other.EntrypointSettings) AndAlso _
            Me.TextSettings.Equals(other.TextSettings) AndAlso _
            Me.VATSettings.Equals(other.VATSettings) AndAlso _
            Me.WaiterValidationSettings.Equals(other.WaiterValidationSettings) Then
            Return True
        End If

        Return False
    End Function

#Region "ISettings Implementation"
    ''' <summary>
    ''' Each configuration property returns the named section from the PaymentManagerConfiguration
    ''' group on every read and ignores assignments, so configuration can't be changed through
    ''' IPaymentManagerConfiguration or by deserialization.
    ''' </summary>
    Public Property CloseBillConfiguration As CloseBillConfiguration Implements IPaymentManagerConfiguration.CloseBillConfiguration
        Get
            Return mConfiguration.SectionGroups("PaymentManagerConfiguration").Sections("CloseBillConfiguration")
        End Get
        Set(value As CloseBillConfiguration)
            ' do nothing, get from configure
        End Set
    End Property

    ''' <summary>
    ''' The private interface member is what ISettings callers see, and the public typed property
    ''' below casts it back. A value of another IPOSSettings class set through the interface
    ''' therefore makes that getter throw InvalidCastException. XmlIgnore keeps the serializer on
    ''' the concrete property, and the other settings groups follow the same pattern.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore> _
    Private Property mCloseBillSettings As IPOSSettings Implements PaymentManagerContracts.ISettings.CloseBillSettings

    Public Property CloseBillSettings As CloseBillSettings
        Get
            Return DirectCast(mCloseBillSettings, CloseBillSettings)
        End Get
        Set(value As CloseBillSettings)
            mCloseBillSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Its PosCollection is what the configuration constructor turns into POS routes.
    ''' </summary>
    Public Property POSConfiguration As POSConfiguration Implements IPaymentManagerConfiguration.POSConfiguration
        Get
            Return mConfiguration.SectionGroups("PaymentManagerConfiguration").Sections("POSConfiguration")
        End Get
        Set(value As POSConfiguration)
            ' do nothing, get from configure
        End Set
    End Property

    ''' <summary>
    ''' Both constructors set this to a new POSRouteCollection before any route is added.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore> _
    Private Property mPOSRoutes As IPOSRoutes Implements PaymentManagerContracts.ISettings.POSRoutes

    Public Property POSRoutes As POSRouteCollection
        Get
            Return DirectCast(mPOSRoutes, POSRouteCollection)
        End Get
        Set(value As POSRouteCollection)
            mPOSRoutes = value
        End Set
    End Property

    Public Property EntryPointConfiguration As EntryPointConfiguration Implements IPaymentManagerConfiguration.EntryPointConfiguration
        Get
            Return mConfiguration.SectionGroups("PaymentManagerConfiguration").Sections("EntryPointConfiguration")
        End Get
        Set(value As EntryPointConfiguration)
            ' do nothing, get from configure
        End Set
    End Property
    <System.Xml.Serialization.XmlIgnore> _
    Private Property mEntrypointSettings As IEntryPointSettings Implements PaymentManagerContracts.ISettings.EntryPointSettings

    Public Property EntrypointSettings As EntrypointSettings
        Get
            Return DirectCast(mEntrypointSettings, EntrypointSettings)
        End Get
        Set(value As EntrypointSettings)
            mEntrypointSettings = value
        End Set
    End Property

    Property TextConfiguration As TextConfiguration Implements IPaymentManagerConfiguration.TextConfiguration
        Get
            Return mConfiguration.SectionGroups("PaymentManagerConfiguration").Sections("TextConfiguration")
        End Get
        Set(value As TextConfiguration)
            ' do nothing, get from configure
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore> _
    Private Property mTextSettings As ITextSettings Implements PaymentManagerContracts.ISettings.TextSettings

    Public Property TextSettings As TextSettings
        Get
            Return DirectCast(mTextSettings, TextSettings)
        End Get
        Set(value As TextSettings)
            mTextSettings = value
        End Set
    End Property

    Public Property VATConfiguration As VATConfiguration Implements IPaymentManagerConfiguration.VATConfiguration
        Get
            Return mConfiguration.SectionGroups("PaymentManagerConfiguration").Sections("VATConfiguration")
        End Get
        Set(value As VATConfiguration)
            ' do nothing, get from configure
        End Set
    End Property
    <System.Xml.Serialization.XmlIgnore> _
    Private Property mVATSettings As IVATSettings Implements PaymentManagerContracts.ISettings.VATSettings

    Public Property VATSettings As VATSettings
        Get
            Return DirectCast(mVATSettings, VATSettings)
        End Get
        Set(value As VATSettings)
            mVATSettings = value
        End Set
    End Property

    Public Property WaiterValidationConfiguration As WaiterValidationConfiguration Implements IPaymentManagerConfiguration.WaiterValidationConfiguration
        Get
            Return mConfiguration.SectionGroups("PaymentManagerConfiguration").Sections("WaiterValidationConfiguration")
        End Get
        Set(value As WaiterValidationConfiguration)
            ' do nothing, get from configure
        End Set
    End Property
    <System.Xml.Serialization.XmlIgnore> _
    Private Property mWaiterValidationSettings As IPOSSettings Implements PaymentManagerContracts.ISettings.WaiterValidationSettings

    Public Property WaiterValidationSettings As WaiterValidationSettings
        Get
            Return DirectCast(mWaiterValidationSettings, WaiterValidationSettings)
        End Get
        Set(value As WaiterValidationSettings)
            mWaiterValidationSettings = value
        End Set
    End Property
#End Region
End Class
