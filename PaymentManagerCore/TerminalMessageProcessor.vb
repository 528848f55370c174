' Dispatches each terminal message on its own background thread. Work picks a message processor by
' MessageType and runs it. Validation errors become the message's Response, and any other
' exception is logged and swallowed. The CLOSEBILL, GETVAT and RESULT types also set the terminal
' back to CONNECTED before their processor runs.
Imports PaymentManagerContracts
Imports System.Threading
Public Class TerminalMessageProcessor
    Implements ITerminalChannel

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
        ' Each thread gets its own message, so messages in quick succession do not share a field.
        Dim messageThread As New Thread(AddressOf Work)
        ' As a background thread it does not keep the process alive, and because each message gets
        ' its own thread, two messages can run concurrently and finish in any order.
        messageThread.IsBackground = True
        messageThread.Priority = ThreadPriority.Lowest
        messageThread.Start(message)
    End Sub

    Private Sub Work(ByVal state As Object)
        ' The cast is outside the Try, so the state must be a Message.
        Dim message As Message = CType(state, Message)
        Try
            Select Case message.MessageType
                Case MessageType.CLOSEBILL
                    message.MessageProcessor = New CloseBill_MessageProcessor(mLogger, message, mTerminal, mPaymentManager)
                    ' FIXED: Temporary Fix - Close Bill message does not seem to receive final response.
                    mTerminal.Status = TerminalStatus.CONNECTED
                Case MessageType.BILLLIST
                    message.MessageProcessor = New BillList_MessageProcessor(message, mLogger, mPaymentManager, mTerminal)
                Case MessageType.GETBILL
                    message.MessageProcessor = New GetBill_MessageProcessor(message, mLogger, mPaymentManager, mTerminal)
                Case MessageType.PRINTBILL
                    message.MessageProcessor = New PrintBill_MessageProcessor(message, mPaymentManager, mTerminal)
                Case MessageType.GETPRINTBILL
                    message.MessageProcessor = New GetPrintBill_MessageProcessor(message, mLogger, mPaymentManager, mTerminal)
                Case MessageType.GETVAT
                    message.MessageProcessor = New GetVAT_MessageProcessor(mLogger, message, mTerminal, mPaymentManager, mSettings)
                    ' FIXED: Temporary Fix - Close Bill message does not seem to receive final response.
                    mTerminal.Status = TerminalStatus.CONNECTED
                Case MessageType.RESULT
                    message.MessageProcessor = New Result_MessageProcessor(mLogger, message, mTerminal, mPaymentManager)
                    ' FIXED: Temporary Fix - Close Bill message does not seem to receive final response.
                    mTerminal.Status = TerminalStatus.CONNECTED
                Case MessageType.WAITER
                    message.MessageProcessor = New Waiter_MessageProcessor(message, mTerminal, mPaymentManager)
                Case Else
                    ' An unknown type only records an error Response. No processor is assigned, so
                    ' nothing else runs, and nothing here sends the Response.
                    message.Response = "ERROR,0099,UNKNOWN MESSAGE"
            End Select

            If Not message.MessageProcessor Is Nothing Then message.MessageProcessor.ProcessMessage()

        Catch ex As ValidationException
            ' The validation text replaces any Response already set and becomes the reply.
            message.Response = ex.Message
        Catch ex As Exception
            ' All other exceptions are logged and swallowed, because an unhandled exception on
            ' this thread would end the process.
            mLogger.WriteExceptionLog("Error in terminal message : " + ex.Message)
        End Try
    End Sub

End Class
