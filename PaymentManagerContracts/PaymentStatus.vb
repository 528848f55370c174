'''<summary>
'''Represents statuses of a message sent by POS.
'''</summary>
<System.CodeDom.Compiler.GeneratedCode("", "")>
Public Enum PaymentStatus

    ''' <summary>
    ''' WAITING is 0 and so the default of an unset PaymentStatus field.
    ''' </summary>
    WAITING

    TO_BE_SENT

    LOCKED

    UNLOCKED

    PROCESSED

    CANCELLED

    PART_PAID

    APPROVED

    OUTSTANDING_ON_AO

End Enum
