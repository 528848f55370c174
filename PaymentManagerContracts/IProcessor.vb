''' <summary>
''' Starts, stops and restarts processing, holds its UI client and announces GUI shutdown.
''' </summary>
Public Interface IProcessor

    Property UIClient() As IUserInterfaceManager

    Sub Restart()

    Sub Start()

    Sub [Stop](ByVal shutdownGui As Boolean)

    Event ShutdownGUI()

End Interface
