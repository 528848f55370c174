Public Interface IProcessor

    Sub Start()

    Sub [Stop](ByVal shutdownGui As Boolean)

    ''' <summary>
    ''' ShutdownGUI takes no parameters, so handlers get no sender or arguments.
    ''' </summary>
    Event ShutdownGUI()

End Interface
