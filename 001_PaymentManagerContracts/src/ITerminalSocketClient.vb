Public Interface ITerminalSocketClient
    Inherits ISocketClient

    ''' <summary>
    ''' Shadows hides every base Send by name. Through this interface the three-argument
    ''' ISocketClient.Send is not callable without a cast to ISocketClient.
    ''' </summary>
    Shadows Function Send(ByVal message As String,
               ByVal messageType As String,
               ByVal size As Integer,
               ByVal forceNewSocket As Boolean) As Boolean

    Shadows Function Send(ByVal message As String,
                          ByVal messageType As String,
                          ByVal size As Integer,
                          ByVal forceNewSocket As Boolean,
                          ByVal waitForAcknowledgement As Boolean,
                          ByVal waitForResponse As Boolean,
                          ByVal timeout As Integer) As Boolean

End Interface
