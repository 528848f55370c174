' Shows one payment as a clickable row. The constructor copies the payment's amount, outstanding
' balance, reference and lock holder into labels and keeps the payment object. UpdateInfo later
' writes new values to both the labels and that object. Clicks on the row raise ShowPaymentDetails
' with the row itself as the sender.
Imports System.Drawing.Drawing2D
Imports PaymentManagerContracts

Public Class ucPaymentEntry

    Public Event ShowPaymentDetails(ByVal sender As ucPaymentEntry)
    Private _Payment As IPayment
    Public Property Payment() As IPayment
        Get
            Return _Payment
        End Get
        Set(ByVal value As IPayment)
            _Payment = value
        End Set
    End Property

    Public Sub New(payment As IPayment)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.Payment = payment
        ' Two decimals with the leading digit forced, so 0.5 shows as 0.50 with the culture's
        ' currency sign.
        Me.lblAmount.Text = FormatCurrency(payment.Amount, 2, TriState.True)
        Me.lblOutstandingBalance.Text = FormatCurrency(payment.OutstandingBalance, 2, TriState.True)
        Me.lblReference.Text = payment.Reference
        Me.lblLockedBy.Text = payment.LockedBy
    End Sub

    Public Sub UpdateInfo(outstandingBalance As Decimal, lockedBy As String, status As String, refreshDetails As Boolean)
        'If refreshDetails contains a true value then change the information displayed on the details panel
        Me.lblOutstandingBalance.Text = FormatCurrency(outstandingBalance, 2, TriState.True)
        Me.Payment.OutstandingBalance = outstandingBalance
        Me.lblLockedBy.Text = lockedBy
        Me.Payment.LockedBy = lockedBy
        ' The status arrives as text holding the enum's integer value; text that is not a whole
        ' number makes CInt throw.
        Me.Payment.Status = CType(CInt(status), PaymentManagerContracts.PaymentStatus)
        Me.Refresh()
        ' The owner passes True when this payment's details are on screen, so raising the event
        ' makes them get rebuilt.
        If refreshDetails Then
            RaiseEvent ShowPaymentDetails(Me)
        End If
    End Sub

    ''' <summary>
    ''' Clicks on the amount and outstanding-balance labels are not handled here, so they do not
    ''' raise ShowPaymentDetails.
    ''' </summary>
    Private Sub lblReference_Click(sender As Object, e As System.EventArgs) Handles PictureBox1.Click, lblLockedBy.Click, lblReference.Click, MyBase.Click
        RaiseEvent ShowPaymentDetails(Me)
    End Sub

End Class
