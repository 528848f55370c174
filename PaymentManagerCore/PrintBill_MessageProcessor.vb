Imports PaymentManagerContracts

''' <summary>
''' Handles PRINTBILL: sends only the print text of a bill to the terminal and never locks the
''' payment.
''' </summary>
Public Class PrintBill_MessageProcessor
    Implements IMessageProcessor

    '-----------------------------------------------------------------------------------
    '------------------------Define Private Variables (globals)-------------------------
    '-----------------------------------------------------------------------------------
    Private mMessage As Message
    Private mPaymentManager As IPaymentManager
    Private mTerminal As ITerminal

    '-----------------------------------------------------------------------------------
    '------------------------Message format and values  for PRINTBILL message-------------
    '-----------------------------------------------------------------------------------
    'PRINTBILL,101,11,57294
    'Message Type: PRINTBILL
    'Terminal Number: 101
    'Waiter ID: 11
    'Payment ID: 57294
    '-----------------------------------------------------------------------------------

#Region " Initialization "

    Private mRequestType As String
    Private mTerminalNumber As String
    Private mWaiterID As String
    Private mBillID As String

#End Region

    '--------------------------------------------------------------------------
    ' constructor to initialize member variables. Also calls ValidateMessage
    ' which runs through the list of validation rules for this message
    '--------------------------------------------------------------------------

    Sub New(ByVal message As Message, ByVal paymentManager As IPaymentManager, ByVal terminal As ITerminal)

        mMessage = message
        mPaymentManager = paymentManager
        mTerminal = terminal

        ValidateMessage()

    End Sub

    ''' <summary>
    ''' Exactly four fields are required, and the payment ID must parse as a decimal.
    ''' </summary>
    Private Sub ValidateMessage()

        If Not mMessage Is Nothing Then

            '----Check for number of parameters in the message as per the incoming message format----
            If mMessage.RequestContents.Length <> 4 Then
                Throw New ValidationException("INVALID PRINT BILL MESSAGE")

            Else
                ExtractMessage()

                Dim paymentId As Decimal

                '----Check if Payment ID is in correct format----
                If Not Decimal.TryParse(mBillID, paymentId) Then
                    Throw New ValidationException("INVALID PAYMENT ID IN PRINTBILL MESSAGE")
                End If
            End If
        Else
            Throw New ValidationException("INVALID MESSAGE FROM TERMINAL")
        End If

    End Sub

    Private Sub ExtractMessage()
        mRequestType = mMessage.RequestContents(0)
        mTerminalNumber = mMessage.RequestContents(1)
        mWaiterID = mMessage.RequestContents(2)
        mBillID = mMessage.RequestContents(3)
    End Sub

    ''' <summary>
    ''' A missing or empty bill record sends nothing and, unlike GETBILL, leaves the terminal's
    ''' status unchanged.
    ''' </summary>
    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage

        Dim bRecord As String = String.Empty

        '---First get the requested bill's record----
        bRecord = mPaymentManager.GetBRecordById(CDec(mBillID), mWaiterID)

        If Not bRecord Is Nothing AndAlso bRecord IsNot String.Empty Then

            Dim bRecordSplit() As String
            Dim payment As IPayment = mPaymentManager.GetPaymentById(CDec(mBillID.Trim()))
            ' Status becomes PROCESSING before the send, so it stays that way even when the send
            ' fails and the exception below is thrown.
            SetTerminalUIProperties(payment.Reference)

            bRecordSplit = Split(bRecord.Trim(), ",")
            ' Print text is the eighth comma-separated field. Text after a further comma is cut
            ' off, and fewer than eight fields throws IndexOutOfRangeException.
            Dim printText As String = bRecordSplit(7).Trim()

            Dim result As Boolean = mTerminal.Client.Send(printText, "P", 512, False, True, False, 200)

            If Not result Then
                Throw New Exception("Cannot communicate with terminal : " & mTerminal.Client.IPAddress)
            End If
        End If

    End Sub

    Private Sub SetTerminalUIProperties(ByVal reference As String)
        mTerminal.Operation = TerminalOperation.PRINTBILL
        mTerminal.PaymentReference = reference
        mTerminal.EmployeeId = mWaiterID
        mTerminal.Status = TerminalStatus.PROCESSING
    End Sub

End Class
