' Answers a BILLINFO request by looking up one payment and writing its id, status and locker into
' the message's Response. The constructor parses and checks the request at once. If the request is
' unusable, it throws a ValidationException that carries a formatted POS response. ProcessMessage
' then picks a lookup: by sender in legacy mode when no reference was given, otherwise by
' reference. A missing payment yields a -77 POS response rather than an exception.
Imports PaymentManagerContracts

Public Class BillInfo_MessageProcessor
    Implements PaymentManagerContracts.IMessageProcessor

    Dim mMessage As Message
    Dim mPaymentManager As IPaymentManager
    Dim mRequestType As String
    ''' <summary>
    ''' Starts as "" so a request with no reference field still reads as empty in ProcessMessage
    ''' and, under LegacyMode, routes to the sender lookup.
    ''' </summary>
    Dim mReference As String = ""

    Public Sub New(ByVal message As Message, ByVal paymentManager As IPaymentManager)
        mMessage = message
        mPaymentManager = paymentManager
        ValidateMessage()
    End Sub

    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage

        If LegacyMode And mReference = "" Then
            ProcessLegacyBillInfo()
        Else
            ProcessBillInfo()
        End If

    End Sub

    Private Sub ProcessBillInfo()

        Dim payment As IPayment

        payment = mPaymentManager.GetPaymentByReference(mReference)

        If payment IsNot Nothing Then
            ' The success reply is a bare BILLINFO,<id>,<status>,<lockedBy> line, not wrapped in a
            ' POS response.
            mMessage.Response = "BILLINFO," & payment.Id.ToString() & "," & payment.Status.ToString() & "," & payment.LockedBy
        Else
            BuildPOSResponse(-77, "BillInfo Failed - Payment reference not found", 1)
        End If

    End Sub

    Private Sub ProcessLegacyBillInfo()

        Dim payment As IPayment

        payment = mPaymentManager.GetPaymentBySender(mMessage.Sender)

        If payment IsNot Nothing Then
            mMessage.Response = "BILLINFO," & payment.Id.ToString() & "," & payment.Status.ToString() & "," & payment.LockedBy
        Else
            BuildPOSResponse(-77, "BillInfo Failed - No payment found", 1)
        End If

    End Sub

    Private Sub ValidateMessage()
        If mMessage IsNot Nothing AndAlso mMessage.Request IsNot String.Empty Then
            ExtractMessage()
        Else
            BuildException(-77, "BillInfo Failed - INVALID MESSAGE")
        End If
    End Sub

    Private Sub ExtractMessage()
        'BillInfo Message Format
        'BILLINFO,PaymentReference

        Dim messageContents() As String

        messageContents = mMessage.RequestContents

        mRequestType = messageContents(0).Trim

        ' Only a second field sets the reference; any further fields are ignored, and a lone
        ' BILLINFO leaves mReference as "".
        If messageContents.Length > 1 Then
            mReference = messageContents(1).Trim
            If Not SharedValidators.ValidateNullOrEmptyString(mReference) Then
                BuildException(-77, "BillInfo Failed - INVALID REFERENCE")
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
        ' This runs on the constructor path, so a bad request stops before ProcessMessage can run;
        ' the POS response text travels as the exception message.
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
