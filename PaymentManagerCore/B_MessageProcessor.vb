Imports PaymentManagerContracts
Imports LogServiceLibrary

''' <summary>
''' Provides a Processor for validating and using B_Records
''' </summary>
Public Class B_MessageProcessor
    Implements IMessageProcessor

    ''' <summary>
    ''' Handles a B or T payment request: the constructor pre-checks the payment reference, then
    ''' ProcessMessage checks length and sender, builds and stores the payment, and hands it to
    ''' terminals. Each failed check throws a ValidationException whose text is a ready-made POS
    ''' response, which ends the sequence at that step. The payment id returned by the payment
    ''' manager decides the outcome in SetResponse, where success sets the reply and marks the
    ''' message completed. The steps must run in this order, since ProcessTMessage reads the payment
    ''' that CreatePayment attaches to the message.
    ''' </summary>
    Private mMessage As IMessage
    Private mPaymentManager As IPaymentManager
    Private mLogger As ILogger
    Private mTerminalManager As ITerminalManager
    Private mPOS As IPOS
    ''' <summary>
    ''' Holds only the trimmed reference read in the constructor; the replies that are sent are
    ''' built fresh in BuildException and BuildPOSResponse.
    ''' </summary>
    Dim mResponse As POSResponse = New POSResponse

    Public Sub New(message As IMessage, pos As IPOS, paymentManager As IPaymentManager, terminalManager As ITerminalManager, logger As ILogger)
        mMessage = message
        mPOS = pos
        mPaymentManager = paymentManager
        mTerminalManager = terminalManager
        mLogger = logger
        ' A request too short to hold a reference is left to ValidateLength.
        If mMessage.RequestContents.Length > 22 Then
            mResponse.PaymentReference = mMessage.RequestContents(22).Trim()
            ' A reference longer than 20 characters throws the -30 error from the constructor, so
            ' no processor is created for it.
            If mResponse.PaymentReference.Length > 20 Then
                'build response too
                SetResponse(-30)
            End If
        End If
    End Sub

    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage
        ' Length is checked first because the payment parsing in CreatePayment reads fixed fields
        ' up to index 24.
        ValidateLength()
        ValidateSender()
        CreatePayment()
        ProcessTMessage()
    End Sub

    Private Sub ValidateLength()
        If mMessage.RequestContents.Length < 25 Then
            BuildException(-12, "File missing/wrong format")
        End If
    End Sub

    Private Sub ValidateSender()
        If modGlobal.LegacyMode Then
            If (mPOS.ValidateSender(mMessage.Sender) = False) Then
                BuildException(-26, "Invalid Channel")
            End If
        End If
    End Sub

    Private Sub SetTerminalIPAddress()
        ' Only T messages get the POS PED address when none was given, and WAITING status; this
        ' runs before AddPayment, so the stored payment carries both.
        If mMessage.MessageType = MessageType.T Then
            If mMessage.Payment.TerminalIP = "" Then
                mMessage.Payment.TerminalIP = mPOS.PEDIPAddress
            End If
            mMessage.Payment.Status = PaymentStatus.WAITING
        End If
    End Sub

    Private Sub CreatePayment()
        Dim paymentMessage As IPaymentMessage = New PaymentMessage(mMessage.Request, mMessage.Sender, mMessage.Receiver)
        mMessage.Payment = mPaymentManager.CreatePayment(paymentMessage)
        mMessage.Status = MessageStatus.VALIDATED
        SetTerminalIPAddress()
        Dim paymentId As Decimal = mPaymentManager.AddPayment(mMessage.Payment, True)
        SetResponse(paymentId)

    End Sub

    Private Sub SetResponse(paymentId As Decimal)

        With mResponse
            ' Negative ids are error codes: -2 a duplicate reference, -1 a processing failure, -30
            ' the reference length from the constructor, and each throws. Any other id, e.g. 1234,
            ' counts as success.
            Select Case paymentId
                Case -2
                    BuildException(-80, "PAYMENT REFERENCE ALREADY EXISTS")
                    Exit Select
                Case -1
                    BuildException(-98, "ERROR PROCESSING BILL")
                    Exit Select
                Case -30
                    mLogger.WriteLog("INVALID LENGTH REFERENCE SHOULD ONLY BE 20 OR LESS CHARACTERS", 0, LogLevelType.Info)
                    BuildException(-30, "UNSPECIFIED ERROR : INVALID LENGTH REFERENCE SHOULD ONLY BE 20 OR LESS CHARACTERS ")
                    Exit Select
                Case Else
                    If LegacyMode = False Then
                        'Then build a response 
                        BuildPOSResponse(0, "PAYMENT LODGED SUCCESSFULLY", 1)

                    Else
                        mMessage.Response = String.Empty
                    End If
                    ' Setting COMPLETED raises the message's MessageCompleted event.
                    mMessage.Status = MessageStatus.COMPLETED
                    Exit Select
            End Select
        End With

    End Sub
    Private Sub ProcessTMessage()
        'Process T (B) Message, this involves sending to terminal or? if its a digital or POS payment
        If mMessage.MessageType = MessageType.T Or mMessage.Payment.TerminalIP <> "" Then
            mLogger.WriteLog("Sending payment : " & mMessage.Payment.Reference & " to terminal : " & mMessage.Payment.TerminalIP, 0, LogLevelType.Info)
            SyncLock mTerminalManager.ListOfPaymentsToSend
                mTerminalManager.ListOfPaymentsToSend.Add(mMessage.Payment)
            End SyncLock
        End If
        ' B messages with a terminal address are also sent straight to the terminal on port 25000,
        ' as a B record regenerated with the modifier field.
        If mMessage.MessageType = MessageType.B And mMessage.Payment.TerminalIP <> "" Then

            Dim ts As TerminalSocketClient
            ts = New TerminalSocketClient(mMessage.Payment.TerminalIP, 25000, mLogger)

            Dim bill As String
            bill = PaymentManager.GenerateBRecord(mMessage.Payment, mMessage.RequestContents(3))
            mLogger.WriteLog("Sending Bill  : " & mMessage.Payment.Reference & " to terminal : " & mMessage.Payment.TerminalIP, 0, LogLevelType.Info)
            ts.Send(bill, False, False)
        End If

    End Sub

    ''' <summary>
    ''' Always throws, with TerminateLoop set to 1 and the formatted response as the exception text.
    ''' </summary>
    Private Sub BuildException(responseCode As Integer, authMessage As String)
        Dim response As New POSResponse
        With response
            .ResponseCode = responseCode
            .AuthMessage = authMessage
            .TerminateLoop = 1
        End With
        Throw New ValidationException(response.Value)
    End Sub

    Private Sub BuildPOSResponse(responseCode As Integer, authMessage As String, terminateLoop As Integer)
        Dim response As New POSResponse
        With response
            .ResponseCode = responseCode
            .AuthMessage = authMessage
            .TerminateLoop = terminateLoop
            .PaymentReference = mMessage.RequestContents(22).Trim()
            ' Reformatted to two decimals, e.g. "12.5" becomes "12.50".
            .TransactionValue = Format(CDec(mMessage.RequestContents(10)), "0.00").Trim()
            ' The payment's cash-back, which is zero when the field is empty.
            .CashbackValue = mMessage.Payment.CashBack
        End With

        mMessage.Response = response.Value

    End Sub

End Class
