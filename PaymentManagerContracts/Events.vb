''' <summary>
''' Raised through ITerminal.StatusUpdated; it carries only the terminal and has no separate sender.
''' </summary>
Public Class TerminalStatusUpdatedEventArgs

    Inherits EventArgs

    Public Property Terminal() As ITerminal
    ''' <summary>
    ''' Status travels beside Terminal, so handlers get the reported state without asking the
    ''' terminal.
    ''' </summary>
    Public Property Status() As TerminalStatus

End Class

Public Class NewPaymentEventArgs

    Inherits EventArgs

    ''' <summary>
    ''' Sender is typed as Object, so handlers must cast it before use, as with the other argument
    ''' classes below.
    ''' </summary>
    Public Property Sender() As Object

    Public Property Payment() As IPayment

End Class

Public Class PaymentUpdatedEventArgs
    Inherits EventArgs

    Public Property Sender() As Object

    Public Property Payment() As IPayment

End Class

Public Class PaymentDeletedEventArgs
    Inherits EventArgs

    Public Property Sender() As Object

    Public Property Payment() As IPayment
    ''' <summary>
    ''' Besides the Payment object, deletion also carries a Decimal PaymentId, which the new and
    ''' updated payment arguments lack.
    ''' </summary>
    Public Property PaymentId() As Decimal
End Class

Public Class ClientDisconnectedEventArgs
    Inherits EventArgs

    Public Property Sender() As Object

    ''' <summary>
    ''' ISocketClient.ClientDisconnected is declared with these arguments.
    ''' </summary>
    Public Property Client() As ISocketClient

End Class

Public Class TerminalConnectedEventArgs
    Inherits EventArgs

    Public Property Sender() As Object
    Public Property Terminal() As ITerminal
    Public Property IPAddress() As String
    Public Property WaiterId() As String
    Public Property Reference() As String
    Public Property Operation() As TerminalOperation

End Class

Public Class TerminalDisconnectedEventArgs
    Inherits EventArgs

    Public Property Sender() As Object
    Public Property Terminal() As ITerminal
    ''' <summary>
    ''' Carries only Terminal and an address, without the waiter, reference and operation that
    ''' TerminalConnectedEventArgs reports.
    ''' </summary>
    Public Property IPAddress() As String

End Class

Public Class MessageReceivedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' There is no Sender property here; the source arrives as the IClient in Client.
    ''' </summary>
    Public Property Client() As IClient
    Public Property Message() As String
    Public Property InputFileName() As String

End Class

''' <summary>
''' Declares no members, so it serves only as a signal; ShutdownEventArgs below is the same.
''' </summary>
Public Class MessageCompletedEventArgs
    Inherits EventArgs

End Class

Public Class NewFileEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Typed as ITextClient rather than IClient, so handlers can call ProcessFile or Send without
    ''' casting.
    ''' </summary>
    Public Property Client() As ITextClient
    Public Property Wildcard() As String

End Class

Public Class ClientConnectedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Carries a raw Socket, not an ISocketClient.
    ''' </summary>
    Public Property Socket() As System.Net.Sockets.Socket

End Class

Public Class LogToClientEventArgs
    Inherits EventArgs

    Public Property LogText() As String

End Class

Public Class POSStatusChangedEventArgs
    Inherits EventArgs

    Public Property POS() As IPOS
    Public Property Status() As POSStatus

End Class

Public Class ShutdownEventArgs
    Inherits EventArgs

End Class
