''' <summary>
''' A request from a client with its response, its sender and its receiver.
''' </summary>
Public Interface IMessage

    Event MessageCompleted As EventHandler(Of MessageCompletedEventArgs)

    Property [Request]() As String

    Property [Response]() As String

    ReadOnly Property [MessageType]() As MessageType

    Property [MessageProcessor]() As IMessageProcessor

    Property [RequestContents]() As String()

    Property [ResponseContents]() As String()

    Property [Sender]() As IClient

    Property [Receiver]() As IClient

    ''' <summary>
    ''' SocketPOS sets RECEIVED before adding a message to its list, and its sender check skips
    ''' RECEIVED messages.
    ''' </summary>
    Property [Status]() As MessageStatus

    Property [Payment]() As IPayment

    ''' <summary>
    ''' SocketPOS reads IPAddress and IncomingPortNumber from this for every non-RECEIVED message it
    ''' holds.
    ''' </summary>
    ReadOnly Property [SocketClient]() As ISocketClient

    ReadOnly Property [TextClient]() As ITextClient

End Interface

Public Interface IMessageProcessor

    Sub ProcessMessage()

End Interface
