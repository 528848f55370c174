Imports PaymentManagerContracts
Imports System.Threading
''' <summary>
''' Picks the handler for each message's MessageType and runs it on its own background thread.
''' </summary>
Public Class TerminalMessageProcessor
    Implements ITerminalChannel

    Private mMessage As Message
    Private mPaymentManager As IPaymentManager
    Private mTerminal As ITerminal
    Private mLogger As ILogger
    Private mSettings As ISettings

    Public Sub New(ByVal logger As ILogger, ByVal terminal As ITerminal, ByVal paymentManager As IPaymentManager, ByVal settings As ISettings)
        mLogger = logger
        mTerminal = terminal
        mPaymentManager = paymentManager
        mSettings = settings
    End Sub


    Public Sub ProcessMessage(ByVal message As PaymentManagerContracts.IMessage) Implements PaymentManagerContracts.ITerminalChannel.ProcessMessage
        ' The message is kept in a field rather than passed to the thread, so a processor handles
        ' one message at a time.
        mMessage = CType(message, Message)
        Dim messageThread As New Thread(AddressOf Work)
        ' As a background thread, it does not keep the process alive at shutdown.
        messageThread.IsBackground = True
        messageThread.Priority = ThreadPriority.Lowest
        messageThread.Start()
    End Sub

    Private Sub Work()
        Try
            Select Case mMessage.MessageType
                Case MessageType.CloseBill
                    ' The terminal goes Idle once the handler is built, before its ProcessMessage
                    ' runs. GetVAT and Result do the same.
                    mMessage.MessageProcessor = New CloseBill_MessageProcessor(mLogger, mMessage, mTerminal, mPaymentManager)
                    ' FIXED: Temporary Fix - Close Bill message does not seem to receive final response.
                    mTerminal.Status = TerminalStatus.CONNECTED
                Case MessageType.BILLLIST
                    mMessage.MessageProcessor = New BillList_MessageProcessor(mMessage, mLogger, mPaymentManager, mTerminal)
                Case MessageType.GetBill
                    mMessage.MessageProcessor = New GetBill_MessageProcessor(mMessage, mLogger, mPaymentManager, mTerminal)
                Case MessageType.PrintBill
                    mMessage.MessageProcessor = New PrintBill_MessageProcessor(mMessage, mPaymentManager, mTerminal)
                Case MessageType.GetPrintBill
                    mMessage.MessageProcessor = New GetPrintBill_MessageProcessor(mMessage, mLogger, mPaymentManager, mTerminal)
                Case MessageType.GetVAT
                    mMessage.MessageProcessor = New GetVat_MessageProcessor(mLogger, mMessage, mTerminal, mPaymentManager, mSettings)
                    ' FIXED: Temporary Fix - Close Bill message does not seem to receive final response.
                    mTerminal.Status = TerminalStatus.CONNECTED
                Case MessageType.Result
                    mMessage.MessageProcessor = New Result_MessageProcessor(mLogger, mMessage, mTerminal, mPaymentManager)
                    ' FIXED: Temporary Fix - Close Bill message does not seem to receive final response.
                    mTerminal.Status = TerminalStatus.CONNECTED
                Case MessageType.Waiter
                    mMessage.MessageProcessor = New Waiter_MessageProcessor(mMessage, mTerminal, mPaymentManager)
                Case Else
                    ' No processor is assigned, so no handler runs and only this response is set.
                    mMessage.Response = "ERROR,0099,UNKNOWN MESSAGE"
            End Select

            If Not mMessage.MessageProcessor Is Nothing Then mMessage.MessageProcessor.ProcessMessage()

        Catch ex As ValidationException
            mMessage.Response = ex.Message
        End Try
        ' Released so the next message starts from an empty field.
        mMessage = Nothing
    End Sub

End Class
