''' <summary>
''' A sender is either Terminal or POS.
''' It could also be a vat server that supplies VAT
''' </summary>
Public Enum SenderType
    ''' <summary>
    ''' POS is 0, so an unset SenderType reads as POS. The VAT server named in the summary has no
    ''' value of its own.
    ''' </summary>
    POS
    Terminal
End Enum
Public Interface ISender

    ''' <summary>
    ''' If a payment message from a terminal a socket is opened and
    ''' sender type is set to "Terminal" in the constructor TerminalSender
    ''' If the message comes from POS sender type is set in POSSender
    ''' </summary>
    Property [SenderType]() As SenderType

    Property [EmployeeId]() As String


End Interface
