'''<summary>
'''Represents types of a message.
'''</summary>
<System.CodeDom.Compiler.GeneratedCode("", "")>
Public Enum MessageType

    ''' <summary>
    ''' Values are implicit and numbered from 0 in declaration order. Inserting or reordering a
    ''' member renumbers every member after it, which matters wherever these numbers are stored or
    ''' compared.
    ''' </summary>
    [B]

    [P]

    [S]

    [T]

    [BILLINFO]

    [CANCELBILL]

    [O]

    [L2]

    [REQINFO]

    [UPDAPP]

    [SHUTDOWN]

    [BILLLIST]

    [GETBILL]

    [PRINTBILL]

    [GETPRINTBILL]

    [CLOSEBILL]

    [GETVAT]

    [WAITER]

    [RESULT]

End Enum

'''<summary>
'''Represents statuses of a message.
'''</summary>
<System.CodeDom.Compiler.GeneratedCode("", "")>
Public Enum MessageStatus

    ''' <summary>
    ''' Represents a status of a received message.
    ''' The message is received, payment manager waits it to be processed to UNLOCKED.
    ''' </summary>
    RECEIVED

    ''' <summary>
    ''' Represents a status of a validated message, when it has to be processed.
    ''' </summary>
    VALIDATED

    ''' <summary>
    ''' Represents a status of a new payment - message of type 'B' with status 'BILLINFO'.
    ''' When new payment arrives with 'B' - new, this status is for payment info.
    ''' </summary>
    INTERMEDIATE_RESPONSE

    ''' <summary>
    ''' Represents a status of a message that is processed.
    ''' </summary>
    COMPLETED

    ''' <summary>
    ''' Represents a status of a message that has been cancelled.
    ''' </summary>
    CANCELLED

End Enum

'''<summary>
'''Represents the interface for every message sent to PaymentManager in terms of common values.
'''</summary>
Public Interface IPaymentMessage

    Inherits IMessage

    ''' <summary>
    ''' Every field is a String, including amounts, dates and card data, so parsing and checking are
    ''' left to the code that reads the message.
    ''' </summary>
    Property [RecordType]() As String

    Property [AccountNumber]() As String

    Property [TransactionType]() As String

    Property [Modifier]() As String

    Property [Track1]() As String

    Property [PANorTrack2]() As String

    Property [Cvv]() As String

    Property [ExpiryDate]() As String

    Property [IssueNumber]() As String

    Property [StartDate]() As String

    ''' <summary>
    ''' Nothing in the contract makes TransactionValue or CashBack numeric, so readers must handle
    ''' empty or malformed text.
    ''' </summary>
    Property [TransactionValue]() As String

    Property [CashBack]() As String

    Property [BankAccountNumber]() As String

    Property [BankSortCode]() As String

    Property [ChequeNumber]() As String

    Property [ChequeType]() As String

    Property [CardholderName]() As String

    Property [CardholderAddress]() As String

    Property [EftSequenceNumber]() As String

    Property [AuthorizationSource]() As String

    Property [AuthorizationCode]() As String

    Property [TransactionDateTime]() As String

    Property [MerchantReference]() As String

    Property [TerminalIPAddress]() As String

    Property [PrintMessage]() As String

    Property [UserId]() As String

    Property [RequestToken]() As String

    Property [PromptVoucher]() As String

End Interface
