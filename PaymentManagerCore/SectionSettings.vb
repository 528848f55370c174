' Plain settings holders, one per configuration section, each deriving from BaseSettings and
' exposing its values through a contract interface. They only store values and contain no logic.
Imports PaymentManagerContracts
''' <summary>
''' Holds the route Method together with both socket values (IPAddress, PortNumber) and file values
''' (FilePath, Wildcard, FileExtension). All six are stored whatever Method is set to.
''' </summary>
Public Class CloseBillSettings
    Inherits BaseSettings
    Implements IPOSSettings

    Public Property Method As POSRouteType Implements PaymentManagerContracts.IPOSSettings.Method
    Public Property IPAddress As String Implements PaymentManagerContracts.IPOSSettings.IPAddress
    Public Property PortNumber As Integer Implements PaymentManagerContracts.IPOSSettings.PortNumber
    Public Property FilePath As String Implements PaymentManagerContracts.IPOSSettings.FilePath
    Public Property Wildcard As String Implements PaymentManagerContracts.IPOSSettings.Wildcard
    Public Property FileExtension As String Implements PaymentManagerContracts.IPOSSettings.FileExtension
End Class

''' <summary>
''' Holds the listening port and a LegacyMode flag. This property is separate from the global
''' LegacyMode in modGlobal, and nothing here copies one into the other.
''' </summary>
Public Class EntrypointSettings
    Inherits BaseSettings
    Implements IEntryPointSettings

    Public Property PortNumber As Integer Implements PaymentManagerContracts.IEntryPointSettings.PortNumber
    Public Property LegacyMode As Boolean Implements PaymentManagerContracts.IEntryPointSettings.LegacyMode
End Class


''' <summary>
''' Keeps the input and output file extensions as separate values under one FilePath.
''' </summary>
Public Class TextSettings
    Inherits BaseSettings
    Implements ITextSettings
    Public Property FilePath As String Implements PaymentManagerContracts.ITextSettings.FilePath
    Public Property InputExtension As String Implements PaymentManagerContracts.ITextSettings.InputExtension
    Public Property OutputExtension As String Implements ITextSettings.OutputExtension
End Class

''' <summary>
''' Holds a port number and a file extension for the VAT section.
''' </summary>
Public Class VATSettings
    Inherits BaseSettings
    Implements IVATSettings

    Public Property PortNumber As Integer Implements PaymentManagerContracts.IVATSettings.PortNumber
    Public Property FileExtension As String Implements PaymentManagerContracts.IVATSettings.FileExtension
End Class

''' <summary>
''' Has the same six members as CloseBillSettings, so both sections can be read through
''' IPOSSettings.
''' </summary>
Public Class WaiterValidationSettings
    Inherits BaseSettings
    Implements IPOSSettings

    Public Property Method As POSRouteType Implements IPOSSettings.Method
    Public Property IPAddress As String Implements IPOSSettings.IPAddress
    Public Property PortNumber As Integer Implements IPOSSettings.PortNumber
    Public Property FilePath As String Implements PaymentManagerContracts.IPOSSettings.FilePath
    Public Property Wildcard As String Implements PaymentManagerContracts.IPOSSettings.Wildcard
    Public Property FileExtension As String Implements PaymentManagerContracts.IPOSSettings.FileExtension
End Class
