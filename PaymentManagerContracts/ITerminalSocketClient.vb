Public Interface ITerminalSocketClient
    Inherits ISocketClient

    ''' <summary>
    ''' The address of the till that this terminal's requests are answered for.
    ''' </summary>
    Property [DefaultPosIPAddress]() As String

    ''' <summary>
    ''' These overload the three-argument ISocketClient.Send, which stays callable through this interface.
    ''' </summary>
    Overloads Function Send(ByVal message As String,
               ByVal messageType As String,
               ByVal size As Integer,
               ByVal forceNewSocket As Boolean) As Boolean

    Overloads Function Send(ByVal message As String,
                          ByVal messageType As String,
                          ByVal size As Integer,
                          ByVal forceNewSocket As Boolean,
                          ByVal waitForAcknowledgement As Boolean,
                          ByVal waitForResponse As Boolean,
                          ByVal timeout As Integer) As Boolean

End Interface
