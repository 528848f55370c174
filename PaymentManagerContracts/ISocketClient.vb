''' <summary>
''' Describes a socket client built on IClient: Send returns a success flag and takes receive and
''' new-socket options, LastSent and LastReceived hold message text, and ClientDisconnected notifies
''' listeners.
''' </summary>
Public Interface ISocketClient
    Inherits IClient

    Event ClientDisconnected As EventHandler(Of ClientDisconnectedEventArgs)

    ReadOnly Property [Connected]() As Boolean

    Property [LastReceived]() As String

    Property [LastSent]() As String

    Property [IPAddress]() As String

    Property [IncomingPortNumber]() As Integer

    Property [DefaultPortNumber]() As Integer


    ''' <summary>
    ''' ITerminalSocketClient overloads this three-argument Send with its block-protocol forms.
    ''' </summary>
    Function Send(ByVal message As String,
                  ByVal receive As Boolean,
                  ByVal forceNewSocket As Boolean) As Boolean

    Sub Disconnect()

End Interface
