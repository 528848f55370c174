''' <summary>
''' A till, reached over a socket or through text files.
''' </summary>
Public Interface IPOS

    Event PosStatusChanged As EventHandler(Of POSStatusChangedEventArgs)

    Event Shutdown As EventHandler(Of ShutdownEventArgs)

    ''' <summary>
    ''' SocketPOS returns its IP address alone, so two routes differing only in port share one
    ''' identifier.
    ''' </summary>
    ReadOnly Property [Identifier]() As String

    Property [Id]() As Integer

    ''' <summary>
    ''' SocketPOS holds ConnectingManager while ValidateWaiterId runs. Received messages poll every
    ''' 100 ms until it clears, and DisconnectPos waits about 5 s for it.
    ''' </summary>
    Property [Status]() As POSStatus

    Property [Description]() As String

    Property [PEDIPAddress]() As String

    Property [POSType]() As POSRouteType

    ''' <summary>
    ''' SocketPOS appends each received message here, and ValidateSender scans the list for a
    ''' clashing sender.
    ''' </summary>
    Property [Messages]() As List(Of IMessage)

    Sub CloseBill(ByVal closeBillMessage As String)

    ''' <summary>
    ''' In SocketPOS, message handling blocks for the whole call, because it holds ConnectingManager
    ''' until the channel returns.
    ''' </summary>
    Function ValidateWaiterId(ByVal waiterIdMessage As String, ByVal terminalSocketClient As ITerminalSocketClient) As String

    ''' <summary>
    ''' The SocketPOS version never returns False. A sender whose IP and incoming port match a
    ''' non-RECEIVED message makes it throw ValidationException.
    ''' </summary>
    Function ValidateSender(ByVal sender As IClient) As Boolean

End Interface

Public Interface IPOSChannel

    Event Shutdown As EventHandler(Of ShutdownEventArgs)

    ''' <summary>
    ''' SocketPOS builds a fresh channel for each message and calls this once. It resets Status to
    ''' CONNECTED before forwarding the channel's Shutdown.
    ''' </summary>
    Sub ProcessMessage(ByVal message As IMessage)

    Sub CloseBill(ByVal closeBillMessage As String)

    Function ValidateWaiterId(ByVal waiterIdMessage As String, ByVal terminalSocketClient As ITerminalSocketClient) As String

End Interface

Public Interface IPOSManager

    Event Shutdown As EventHandler(Of ShutdownEventArgs)

    Event PosStatusChanged As EventHandler(Of POSStatusChangedEventArgs)

    ReadOnly Property [CurrentPos]() As String

    Sub StartManager()

    Sub StopManager()

    Function GetPOS(ByVal ipAddress As String) As IPOS

    Sub ConnectToPos(ByVal ipAddress As String, ByVal client As IClient)

End Interface

Public Interface IPOSRoute

    Property [Description]() As String

    Property [Method]() As POSRouteType

    Property [PEDIPAddress]() As String

End Interface

Public Interface IPOSRoutes

    Property [POSRouteCollection]() As List(Of IPOSRoute)

End Interface

''' <summary>
''' Where closing bills or validating waiters goes: a socket till or a text till's files.
''' </summary>
Public Interface IPOSSettings

    Property [Method]() As POSRouteType

    Property [IPAddress]() As String

    Property [PortNumber]() As Integer

    Property [FilePath]() As String

    Property [Wildcard]() As String

    Property [FileExtension]() As String

End Interface

Public Interface IEntryPointSettings

    Property [PortNumber]() As Integer

    Property [LegacyMode]() As Boolean

End Interface

Public Interface ITextServer

    Event NewFileEvent As EventHandler(Of NewFileEventArgs)

    Sub StartServer()

    Sub StopServer()

End Interface
