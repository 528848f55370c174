' Cancels a payment on a terminal's request and writes the outcome into the message's Response as
' a POS response. Construction parses the request and throws ValidationException for an unusable
' one. ProcessMessage cancels by sender in legacy mode when no reference was supplied. Otherwise
' it looks the payment up by reference and cancels it by id. Success is code -99 and each failure
' is -77, all with TerminateLoop 1.
Imports PaymentManagerContracts

Public Class CancelBill_MessageProcessor
    Implements PaymentManagerContracts.IMessageProcessor

    Dim mMessage As Message
    Dim mPaymentManager As PaymentManagerContracts.IPaymentManager
    Dim mRequestType As String = ""
    ''' <summary>
    ''' This field has no initializer, so with no reference field it stays Nothing. VB's = treats
    ''' Nothing as equal to "", which sends legacy mode to LegacyCancelBill.
    ''' </summary>
    Dim mReference As String

    Public Sub New(ByVal message As Message, ByVal paymentManager As PaymentManagerContracts.IPaymentManager)
        mMessage = message
        mPaymentManager = paymentManager
        ValidateMessage()
    End Sub

    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage
        If LegacyMode And mReference = "" Then
            LegacyCancelBill()
        Else
            CancelBill()
        End If
    End Sub

    Private Sub LegacyCancelBill()
        Dim lockedBy As String

        'Cancel bill and send response back to terminal

        lockedBy = mPaymentManager.CancelPayment(mMessage.Sender)

        If lockedBy = "" Then
            BuildPOSResponse(-99, "PAYMENT CANCELLED SUCCESSFULLY", 1)
        ElseIf lockedBy = "NOT FOUND" Then
            BuildPOSResponse(-77, "Cancel Failed - No payment found", 1)
        Else
            BuildPOSResponse(-77, "Cancel Failed - In Payment on " & lockedBy, 1)
        End If
    End Sub

    Private Sub CancelBill()
        Dim payment As IPayment

        payment = mPaymentManager.GetPaymentByReference(mReference)

        If payment IsNot Nothing Then
            ' The id overload returns a Boolean; False is reported as the payment being locked,
            ' naming payment.LockedBy.
            If mPaymentManager.CancelPayment(payment.Id) Then
                BuildPOSResponse(-99, "PAYMENT CANCELLED SUCCESSFULLY", 1)
            Else
                BuildPOSResponse(-77, "Cancel Failed - In Payment on " & payment.LockedBy, 1)
            End If
        Else
            BuildPOSResponse(-77, "Cancel Failed - Payment reference not found", 1)
        End If
    End Sub

    Public Sub ValidateMessage()
        If mMessage IsNot Nothing AndAlso mMessage.Request IsNot String.Empty Then
            ExtractMessage()
        Else
            BuildException(-77, "Invalid CANCELBILL message")
        End If
    End Sub

    Private Sub ExtractMessage()
        'CancelBill Message Format
        'CANCELBILL,PaymentReference

        Dim messageContents() As String

        messageContents = mMessage.RequestContents

        mRequestType = messageContents(0)

        If messageContents.Length > 1 Then
            ' The reference is taken untrimmed, so surrounding spaces stay part of the reference
            ' that is looked up.
            mReference = messageContents(1)
            If mReference Is Nothing Or mReference = String.Empty Then
                BuildException(-77, "Invalid payment reference in CANCELBILL")
            End If
        End If
    End Sub

    Private Sub BuildException(ByVal responseCode As Integer, ByVal authMessage As String)

        Dim posResponse As New POSResponse
        With posResponse
            .ResponseCode = responseCode
            .AuthMessage = authMessage
            .TerminateLoop = 1
            .PaymentReference = mReference
        End With
        Throw New ValidationException(posResponse.Value)

    End Sub

    Private Sub BuildPOSResponse(ByVal responseCode As Integer, ByVal authMessage As String, ByVal terminateLoop As Integer)

        Dim posResponse As New POSResponse
        With posResponse
            .ResponseCode = responseCode
            .AuthMessage = authMessage
            .TerminateLoop = terminateLoop
            .PaymentReference = mReference
        End With
        mMessage.Response = posResponse.Value

    End Sub

End Class
