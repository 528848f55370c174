Imports PaymentManagerContracts
Imports System.Xml.Serialization


''' <summary>
''' Serializable payment record. Only the OutstandingBalance and Status setters raise
''' PaymentUpdated, passing this payment as the payload; the other properties change silently.
''' </summary>
<Serializable()> Public Class Payment
    Implements IPayment

    Public Event PaymentUpdated(ByVal sender As Object, ByVal e As PaymentUpdatedEventArgs) Implements IPayment.PaymentUpdated
    Public Property Amount As Decimal Implements IPayment.Amount
    Public Property CashBack As Decimal Implements IPayment.CashBack
    Public Property Gratuity As Decimal Implements IPayment.Gratuity
    Public Property DateCreated As Date Implements IPayment.DateCreated
    Public Property Id As Decimal Implements IPayment.Id
    Public Property LockedBy As String Implements IPayment.LockedBy
    Public Property LockedDateTime As Date Implements IPayment.LockedDateTime

    Private mOutstandingBalance As Decimal
    Public Property OutstandingBalance As Decimal Implements IPayment.OutstandingBalance
        Get
            Return mOutstandingBalance
        End Get
        Set(value As Decimal)
            mOutstandingBalance = value
            ' Raised on every assignment, even when the value is unchanged.
            RaiseEvent PaymentUpdated(Me, New PaymentUpdatedEventArgs With {.Payment = Me})
        End Set
    End Property

    Public Property PrintText As String Implements IPayment.PrintText
    Public Property Reference As String Implements IPayment.Reference

    Private mStatus As PaymentStatus
    Public Property Status As PaymentStatus Implements IPayment.Status
        Get
            Return mStatus
        End Get
        Set(value As PaymentStatus)
            mStatus = value
            ' A status change notifies listeners the same way a balance change does.
            RaiseEvent PaymentUpdated(Me, New PaymentUpdatedEventArgs With {.Payment = Me})
        End Set
    End Property

    Public Property TerminalIP As String Implements IPayment.TerminalIP
    Public Property TransactionType As String Implements IPayment.TransactionType

    Public Sub New(ByVal paymentId As Integer)
        ' The Integer id is widened into the Decimal Id property.
        Id = paymentId
    End Sub

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor. A payment built this way has Id 0
    ''' until it is set.
    ''' </summary>
    Public Sub New()
        'Empty constructor
    End Sub

    Public Property LodgedBy As String Implements IPayment.LodgedBy
    Public Property AccountOnFileOption As String Implements IPayment.AccountOnFileOption

    ''' <summary>
    ''' Left out of XML serialization, so a deserialized payment has no socket sender.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Socketsender() As PosSocketClient

    Public Property Message As IMessage Implements IPayment.Message

End Class
