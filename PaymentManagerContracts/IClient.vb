'''<summary>
'''Represents the kind of a client: a till over a socket or a text file, a terminal or the GUI.
'''</summary>
Public Enum ClientType
    Socket
    Text
    Terminal
    GUI
End Enum

''' <summary>
''' Anything that sends messages to the payment manager and receives its answers.
''' </summary>
Public Interface IClient

    Event MessageReceived As EventHandler(Of MessageReceivedEventArgs)

    ReadOnly Property [ClientType]() As ClientType

End Interface
