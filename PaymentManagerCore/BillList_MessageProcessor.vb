' Handles a bill-list request by marking the terminal as fetching a bill, gathering payments and
' streaming them back over the terminal's socket client. The constructor requires exactly four
' comma fields and copies them into fields, throwing ValidationException otherwise. ProcessMessage
' runs the terminal update, the lookup and the send in that order. No Response is set on the
' message; the reply goes straight to the terminal.
Imports PaymentManagerContracts
Imports LogServiceLibrary

Public Class BillList_MessageProcessor
    Implements PaymentManagerContracts.IMessageProcessor

    Dim mMessage As Message
    Dim mLogger As PaymentManagerContracts.ILogger
    Dim mPaymentManager As IPaymentManager
    Dim mTerminal As ITerminal
    Dim mRequestType As String
    Dim mTerminalNumber As String
    Dim mReference As String
    Dim mCommandType As String

    Public Sub New(ByVal message As Message, _
                    ByVal logger As PaymentManagerContracts.ILogger, _
                    ByVal paymentManager As IPaymentManager, _
                    ByVal terminal As ITerminal)

        mMessage = message
        mLogger = logger
        mPaymentManager = paymentManager
        mTerminal = terminal

        ValidateMessage()
        
    End Sub


    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage
        SetTerminalUIProperties()
        Dim payments As Collections.ObjectModel.Collection(Of IPayment) = GetPayments()
        SendBillListResponse(payments)
    End Sub

    Private Sub ValidateMessage()
        If mMessage IsNot Nothing Then

            ' Exactly four fields are accepted, so three or five both fail.
            If mMessage.RequestContents.Length <> 4 Then
                Throw New ValidationException("INVALID BILLLIST MESSAGE")
            End If
            ExtractMessage()
        Else
            Throw New ValidationException("INVALID MESSAGE FROM TERMINAL")


        End If

    End Sub

    Private Sub ExtractMessage()

        'BILLLIST Message Format'
        'BLMESS,<TerminalNumber>,<PaymentReference>,<Command Type (RESPONSIVE/REQUEST)>
        mRequestType = mMessage.RequestContents(0)
        mTerminalNumber = mMessage.RequestContents(1)
        mReference = mMessage.RequestContents(2)
        mCommandType = mMessage.RequestContents(3)

    End Sub
    Private Sub SetTerminalUIProperties()
        mTerminal.Operation = TerminalOperation.GETBILL
        mTerminal.PaymentReference = mReference
        mTerminal.Status = TerminalStatus.PROCESSING
    End Sub

    Private Function GetPayments() As Collections.ObjectModel.Collection(Of IPayment)


        ' A reference of only spaces passes this check and reaches PaymentList as a trimmed empty
        ' string; Nothing or "" returns the unfiltered list.
        If mReference IsNot Nothing AndAlso
            mReference.Length > 0 Then
            Return mPaymentManager.PaymentList(mReference.Trim)

        Else
            Return mPaymentManager.PaymentList()
        End If
    End Function

    Private Sub SendBillListResponse(ByVal payments As Collections.ObjectModel.Collection(Of IPayment))
        Dim p As IPayment

        ' The header gives the count of BI lines that follow. If this first send fails, nothing
        ' else is sent and only a log line records it.
        If mTerminal.Client.Send("BLH," & payments.Count & vbCrLf, False, False) Then

            ' Every line is followed by a 400 ms pause on the calling thread; two payments mean 3
            ' × 400 = 1200 ms of sleeping before DONE.
            Threading.Thread.Sleep(400)

            For Each p In payments
                mTerminal.Client.Send("BI," & p.Id & "," & p.Reference & vbCrLf, False, False)
                Threading.Thread.Sleep(400)
            Next

            ' DONE goes out without a trailing CRLF, unlike the header and BI lines.
            mTerminal.Client.Send("DONE", False, False)
        Else
            mLogger.WriteLog("Cannot communicate with terminal : " & mTerminal.Client.IPAddress, 0, LogLevelType.Information)
        End If

    End Sub

End Class
