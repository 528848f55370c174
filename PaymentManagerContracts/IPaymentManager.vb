' Declares the payment manager: payments are created from an IPaymentMessage, added, found by
' Decimal id, reference or sender, locked and unlocked, updated with an outstanding balance,
' cancelled and removed, while three events report new, updated and deleted payments. Start and
' Stop bracket its running, and two IPOS properties name the POS used for closing bills and for
' waiter validation.
Imports System.Collections.ObjectModel

Public Interface IPaymentManager

    Event NewPayment As EventHandler(Of NewPaymentEventArgs)

    Event PaymentUpdated As EventHandler(Of PaymentUpdatedEventArgs)

    Event PaymentDeleted As EventHandler(Of PaymentDeletedEventArgs)

    ReadOnly Property CurrentPayments() As String

    ''' <summary>
    ''' CreatePayment's IPayment result is what AddPayment accepts, and AddPayment returns a
    ''' Decimal, the type the other members use as a payment id.
    ''' </summary>
    Function CreatePayment(ByVal message As IPaymentMessage) As IPayment

    Function AddPayment(ByVal payment As IPayment, ByVal checkReference As Boolean) As Decimal

    Function CancelPayment(ByVal paymentId As Decimal) As Boolean

    Function CancelPayment(ByVal sender As ISocketClient) As String

    Function UpdatePayment(ByVal paymentId As Decimal, ByVal outstandingBalance As Decimal) As Boolean

    Function RemovePayment(ByVal paymentId As Decimal, ByVal removeInstantly As Boolean) As Boolean

    Function PaymentList() As Collection(Of IPayment)

    Function PaymentList(ByVal reference As String) As Collection(Of IPayment)


    Function GetBRecordByReference(ByVal reference As String, ByVal waiterId As String) As String

    Function GetBRecordById(ByVal id As Decimal, ByVal waiterId As String) As String

    Function GetTRecordById(ByVal id As Decimal) As String


    Function GetPaymentById(ByVal id As Decimal) As IPayment

    Function GetPaymentByReference(ByVal reference As String) As IPayment

    Function GetPaymentBySender(ByVal sender As IClient) As IPayment

    Function LockPayment(ByVal id As Decimal, ByVal lockedBy As String) As Boolean

    Function UnlockPayment(ByVal id As Decimal) As Boolean


    Function GetReferenceByPaymentId(ByVal id As Decimal) As String


    Sub Start()

    Sub [Stop]()


    Property [CLOSE_BILL_POS]() As IPOS

    Property [WAITER_VALIDATION_POS]() As IPOS


End Interface
