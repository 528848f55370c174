''' <summary>
''' A payment lodged by a till and settled through a terminal.
''' </summary>
Public Interface IPayment

    ''' <summary>
    ''' Uses an explicit sender and argument signature rather than EventHandler(Of T) like the other
    ''' contracts, so handlers must match it.
    ''' </summary>
    Event PaymentUpdated(ByVal sender As Object, ByVal e As PaymentUpdatedEventArgs)

    Property [Id]() As Decimal

    Property [Reference]() As String

    Property [Amount]() As Decimal

    Property [CashBack]() As Decimal

    Property [Gratuity]() As Decimal

    Property [OutstandingBalance]() As Decimal

    ''' <summary>
    ''' An unset status reads as WAITING, the enum's zero member.
    ''' </summary>
    Property [Status]() As PaymentStatus

    Property [DateCreated]() As Date

    Property [LockedBy]() As String

    Property [LockedDateTime]() As Date

    Property [PrintText]() As String

    Property [TerminalIP]() As String

    Property [TransactionType]() As String

    Property [LodgedBy]() As String

    Property [AccountOnFileOption]() As String

    ''' <summary>
    ''' Pairs with IMessage.Payment, so a payment and its message can reach each other.
    ''' </summary>
    Property [Message]() As IMessage

End Interface
