''' <summary>
''' Bundles the settings sections and a log path; close bill and waiter validation both use
''' IPOSSettings.
''' </summary>
Public Interface ISettings

    Property [CloseBillSettings]() As IPOSSettings

    Property [VATSettings]() As IVATSettings

    Property [WaiterValidationSettings]() As IPOSSettings

    Property [EntryPointSettings]() As IEntryPointSettings

    Property [TextSettings]() As ITextSettings

    Property [POSRoutes]() As IPOSRoutes

    Property LogPath() As String

End Interface
