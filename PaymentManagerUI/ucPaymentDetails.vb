' A user control that shows one payment's balance, lodger, locker, reference and status with a
' matching status icon, and whose buttons send that payment's Id to the GUI controller. The
' constructor and UpdateInfo both set Payment and then call ClearControls, which reads every shown
' value from it.
Imports PaymentManagerContracts

Public Class ucPaymentDetails
    Public Event Reload()
    Public Property Payment As IPayment


    Public Sub New(currentPayment As IPayment, guiController As PaymentManagerAPIWrapper.GUIController)
        InitializeComponent()
        Me.Payment = currentPayment
        Me.mGuiController = guiController
        ClearControls()
    End Sub

    ''' <summary>
    ''' Despite its name, this fills the controls from Payment, so Payment must be set before it
    ''' runs.
    ''' </summary>
    Private Sub ClearControls()
        tbBillAmount.Text = Payment.OutstandingBalance
        tbLodgedBy.Text = Payment.LodgedBy
        tbProcessedBy.Text = Payment.LockedBy
        tbReference.Text = Payment.Reference
        tbStatus.Text = Payment.Status.ToString
        Dim strExeFilePath As String = Application.StartupPath
        Select Case Payment.Status

            Case PaymentStatus.LOCKED
                pbPaymentStatus.Image = My.Resources.Lock
            Case PaymentStatus.PROCESSED
                pbPaymentStatus.Image = My.Resources.Completed
            Case PaymentStatus.UNLOCKED
                pbPaymentStatus.Image = My.Resources.Unlock
            Case PaymentStatus.CANCELLED
                pbPaymentStatus.Image = My.Resources.Delete
            ' A status with no icon of its own disposes the current image and leaves the picture
            ' box empty.
            Case Else
                If pbPaymentStatus.Image IsNot Nothing Then
                    pbPaymentStatus.Image.Dispose()
                End If
                pbPaymentStatus.Image = Nothing
        End Select

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Lock and unlock do not raise Reload, so the shown status only changes when UpdateInfo is
    ''' called.
    ''' </summary>
    Private Sub btnUnlock_Click(sender As Object, e As EventArgs) Handles btnUnlock.Click

        mGuiController.UnlockPayment(Payment.Id)

    End Sub

    Private Sub btnLock_Click(sender As Object, e As EventArgs) Handles btnLock.Click
        mGuiController.LockPayment(Payment.Id)

    End Sub
    Private mGuiController As PaymentManagerAPIWrapper.GUIController
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        If mGuiController.DeletePayment(Payment.Id) Then
            MessageBox.Show("Payment deleted successfully")

        Else
            MessageBox.Show("Payment can not be deleted")

        End If

        ' Reload is raised whether the delete succeeded or failed.
        RaiseEvent Reload()
    End Sub
    Public Sub UpdateInfo(newPayment As IPayment)
        Me.Payment = newPayment
        Me.ClearControls()
    End Sub

End Class
