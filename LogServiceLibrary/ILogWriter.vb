''' <summary>
''' Writer contract: start it, feed it log events through an event-handler-shaped method, then stop
''' it.
''' </summary>
Public Interface ILogWriter
    Sub StartWriter()
    Sub Log(ByVal sender As Object, ByVal e As LogEventArgs)
    Sub StopWriter()
End Interface
