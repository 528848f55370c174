''' <summary>
''' Terminal Channel is an extension of the terminal that follows the terminal and
''' can be called from other Interfaces IPos or IClient
''' </summary>
Public Interface ITerminalChannel

    ''' <summary>
    ''' This takes the general IMessage, not IPaymentMessage, so any message kind can pass through.
    ''' </summary>
    Sub ProcessMessage(ByVal message As IMessage)

End Interface
