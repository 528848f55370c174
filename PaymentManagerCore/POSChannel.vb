Imports PaymentManagerContracts
Imports System.Threading
Imports System.Xml.Serialization


''' <summary>
''' POSChannel abstract class with generic pos channel definition.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class POSChannel
    Implements IPOSChannel

    ''' <summary>
    ''' Raised from Work, on the worker thread, when a SHUTDOWN message arrives. If the sender is a
    ''' SocketClient, it has already been disconnected by then.
    ''' </summary>
    Public Event Shutdown As EventHandler(Of ShutdownEventArgs) Implements IPOSChannel.Shutdown

    Private mPOS As IPOS
    ''' <summary>
    ''' Holds the one message that is currently being processed. ProcessMessage sets it before the
    ''' worker thread starts, and Work clears it when it finishes. The BUSY status makes sure only
    ''' one message uses it at a time.
    ''' </summary>
    Private mMessage As IMessage
    Protected mLogger As ILogger
    Protected mSettings As ISettings
    Private mPaymentManager As IPaymentManager
    Private mTerminalManager As ITerminalManager

    ''' <summary>
    '''  Constructor for pos channel class. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal pos As IPOS, ByVal logger As ILogger, ByVal paymentManager As IPaymentManager, terminalManager As ITerminalManager, settings As Settings)
        mLogger = logger
        mPaymentManager = paymentManager
        mTerminalManager = terminalManager
        mSettings = settings
        mPOS = pos

    End Sub

    ''' <summary>
    '''  Method to process messages. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ProcessMessage(ByVal message As IMessage) Implements IPOSChannel.ProcessMessage
        ' The POS status works as a gate. Only a CONNECTED POS accepts a message, and it is
        ' switched to BUSY before the thread starts. Later calls are then logged and dropped until
        ' Work sets the status back to CONNECTED.
        If mPOS.Status = POSStatus.CONNECTED Then
            mPOS.Status = POSStatus.BUSY

            ' Work takes no parameter and reads the message from this field, so the field must be
            ' set before Start is called.
            mMessage = message

            Dim posThread As New Thread(AddressOf Work)
            ' A background thread does not keep the process alive at exit. Lowest priority keeps
            ' message work behind other threads.
            posThread.IsBackground = True
            posThread.Priority = ThreadPriority.Lowest
            posThread.Start()
        Else
            mLogger.WriteLog("Pos message cannot be processing since pos status is : " + mPOS.Status.ToString, 0, LogServiceLibrary.LogLevelType.Info)
        End If
    End Sub

    ''' <summary>
    '''  Abstract method for close bill. 
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Sub CloseBill(ByVal closeBillMessage As String) Implements IPOSChannel.CloseBill

    ''' <summary>
    '''  Abstract method for waiter validation. 
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Function ValidateWaiterId(ByVal waiterIdMessage As String, ByVal terminalSocketClient As ITerminalSocketClient) As String Implements IPOSChannel.ValidateWaiterId

    ''' <summary>
    '''  Method to process message. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Work()
        ' The response is cleared first, so the send step at the end only runs if a processor or
        ' an exception handler writes a new response.
        mMessage.Response = String.Empty

        Try
            ' using message type to decide which message processor
            Select Case mMessage.MessageType
                ' B and T messages are the only ones whose processor gets the payment manager, the
                ' terminal manager and the logger together.
                Case MessageType.B, _
                         MessageType.T
                    mMessage.MessageProcessor = New B_MessageProcessor(mMessage, mPOS, mPaymentManager, mTerminalManager, mLogger)

                Case MessageType.P, _
                     MessageType.S
                    ' P and S processors are bound to this POS's PED IP address, and so are the
                    ' generic processors below.
                    mMessage.MessageProcessor = New P_MessageProcessor(mMessage, mPOS, mTerminalManager, mPOS.PEDIPAddress)

                Case MessageType.O, _
                    MessageType.L2, _
                    MessageType.REQINFO, _
                    MessageType.UPDAPP
                    mMessage.MessageProcessor = New Generic_MessageProcessor(mMessage, mTerminalManager, mPOS.PEDIPAddress)

                Case MessageType.SHUTDOWN
                    ' No processor is assigned for SHUTDOWN. The connection is dropped only when
                    ' the sender really is a SocketClient, and then Shutdown is raised.
                    Dim senderClient As SocketClient = TryCast(mMessage.Sender, SocketClient)
                    If senderClient IsNot Nothing Then
                        senderClient.Disconnect()
                    End If
                    RaiseEvent Shutdown(Me, New ShutdownEventArgs)

                Case MessageType.BILLINFO
                    mMessage.MessageProcessor = New BillInfo_MessageProcessor(mMessage, mPaymentManager)

                Case MessageType.CANCELBILL
                    mMessage.MessageProcessor = New CancelBill_MessageProcessor(mMessage, mPaymentManager)

                ' only applicable to socket pos
                Case MessageType.WAITER
                    mMessage.MessageProcessor = New POS_Waiter_MessageProcessor(mPOS, mMessage, mTerminalManager)
                Case Else
                    ' An unknown type throws a ValidationException whose message is already the
                    ' comma-separated error line. The catch below sends it back as the response.
                    Throw New ValidationException("-98,1,,,,,,,,,,,,,,,,UNKNOWN MESSAGE,,," + vbNewLine)
            End Select

            ' process message with the assigned message processor
            If mMessage.MessageProcessor IsNot Nothing Then mMessage.MessageProcessor.ProcessMessage()

        Catch ex As ValidationException
            mLogger.WriteExceptionLog("Validation error in message : " + ex.Message)
            ' For validation failures, the exception text itself becomes the reply to the sender.
            mMessage.Response = ex.Message

        Catch ex As Exception
            mLogger.WriteExceptionLog("Error in message : " + ex.Message)
            ' For any other failure, the details go only to the log, and the sender gets a fixed
            ' generic error line.
            mMessage.Response = "-98,1,,,,,,,,,,,,,,,,ERROR PROCESSING MESSAGE,,," + vbNewLine
        End Try

        If mMessage.Response IsNot Nothing AndAlso mMessage.Response IsNot String.Empty Then
            ' The reply is routed back to whoever sent the message.
            mMessage.Receiver = mMessage.Sender
            SendMessage(mMessage)
            ' An INTERMEDIATE_RESPONSE status is kept, so the message is not marked finished.
            ' Every other status becomes COMPLETED.
            If mMessage.Status <> MessageStatus.INTERMEDIATE_RESPONSE Then
                mMessage.Status = MessageStatus.COMPLETED
            End If
        End If

        ' These steps run after the Try block, so the POS goes back to CONNECTED and can accept
        ' its next message even after a processing error.
        mMessage = Nothing
        mPOS.Status = POSStatus.CONNECTED
    End Sub

    ''' <summary>
    '''  Method to send response message. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Function SendMessage(ByVal message As IMessage) As Boolean
        If message IsNot Nothing Then
            If message.Response IsNot Nothing AndAlso message.Response IsNot String.Empty Then
                If message.Receiver IsNot Nothing Then
                    ' The receiver's ClientType decides the channel. Socket receivers get
                    ' Send(response, True, False), and every other type is treated as an
                    ' ITextClient.
                    If message.Receiver.ClientType = ClientType.Socket Then
                        Dim socketClient As ISocketClient = TryCast(message.Receiver, ISocketClient)
                        socketClient.Send(message.Response, True, False)
                    Else
                        Dim textClient As ITextClient = TryCast(message.Receiver, ITextClient)
                        textClient.Send(message.Response)
                    End If
                End If
            End If
        End If

        ' Returns False on every path, and Work ignores the result.
        Return False
    End Function
End Class
