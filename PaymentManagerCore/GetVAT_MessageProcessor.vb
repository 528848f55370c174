' Handles a terminal's GETVAT request by passing it on to the POS that owns the bill. The
' constructor checks and splits the five-field message. ProcessMessage looks up the payment, marks
' the terminal busy and rebuilds the request with the payment reference in place of the bill id.
' It then sends the request through a client chosen by CreatePosClient and written by SendMessage.
' The terminal receives DONE at the end whatever the outcome.
Imports PaymentManagerContracts

Public Class GetVAT_MessageProcessor
    Implements IMessageProcessor

    ' GETVAT,101,21,172.21.148.115,3721

    Private mLogger As ILogger
    Private mMessage As IMessage
    Private mTerminal As ITerminal
    Private mPaymentManager As IPaymentManager
    Private mSettings As ISettings

    Private mRequestType As String
    Private mTerminalNumber As String
    Private mWaiterID As String
    ''' <summary>
    ''' Fourth request field. It is not validated and is copied unchanged into the line sent to the
    ''' POS.
    ''' </summary>
    Private mTerminalIPAddress As String
    Private mBillID As String
    Private mReference As String

    Public Sub New(ByVal logger As ILogger, ByVal message As Message, ByVal terminal As ITerminal, ByVal paymentManager As IPaymentManager, ByVal settings As ISettings)
        mMessage = message
        mTerminal = terminal
        mPaymentManager = paymentManager
        mLogger = logger
        mSettings = settings


        ' Validation runs in the constructor, so a malformed message throws ValidationException
        ' before ProcessMessage can run; ProcessMessage relies on the fields ExtractMessage fills.
        ValidateMessage()
    End Sub

    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage

        Dim msg As String
        ' When no payment matches, nothing goes to the POS and the terminal properties stay
        ' unchanged, but DONE is still sent below.
        Dim CurrentPayment As IPayment = mPaymentManager.GetPaymentById(CInt(mBillID))

        If Not CurrentPayment Is Nothing Then


            '----Build result and call SendMessage on the terminal well
            '---- Command,TerminalNumber,WaiterID,BillID;

            msg = "GETVAT," + mTerminalNumber + "," + mWaiterID + "," + mTerminalIPAddress + "," + CurrentPayment.Reference.Trim()

            ' For GETVAT,101,21,X,3721 the line built above reads GETVAT,101,21,X followed by the
            ' payment's trimmed reference instead of 3721. The terminal is marked before the send,
            ' so it stays PROCESSING even if the POS cannot be reached.
            SetTerminalUIProperties(CurrentPayment.Reference)

            mLogger.WriteLog("VAT message requested for payment id : " & CurrentPayment.Id.ToString(System.Globalization.CultureInfo.InvariantCulture), 0, LogServiceLibrary.LogLevelType.Info)
            mLogger.WriteLog("Sending VAT message : " & msg & " to Pos -> ", 0, LogServiceLibrary.LogLevelType.Info)


            Dim clientToSendTo As IClient

            ' The sender of the payment's original message is preferred; the sender of this GETVAT
            ' message is used only when the payment keeps no message.
            If Not (CurrentPayment.Message Is Nothing) Then
                clientToSendTo = CreatePosClient(CurrentPayment.Message.Sender)
            Else
                clientToSendTo = CreatePosClient(mMessage.Sender)
            End If

            ' NUL characters are removed after trimming. SendMessage returns False for an empty
            ' line or a Nothing client, so a sender that CreatePosClient cannot use also ends in
            ' the log line below.
            If Not SendMessage(msg.Trim().Replace(ChrW(0), ""), clientToSendTo) Then
                mLogger.WriteLog("Can not communicate with POS : ", 0, LogServiceLibrary.LogLevelType.Info)
            End If

        End If

        ' DONE is sent whether or not a payment was found or the POS send succeeded.
        mTerminal.Client.Send("DONE", False, False)


    End Sub

    Private Sub ValidateMessage()

        If Not mMessage Is Nothing Then

            '----Check for number of parameters in the message as per the incoming message format----
            If mMessage.RequestContents.Length < 5 Then
                ' Only fewer than five fields are rejected; longer messages pass, and
                ' ExtractMessage ignores the extra fields.
                Throw New ValidationException("INVALID GETVAT MESSAGE")

            Else
                ExtractMessage()

                '----Check if Bill ID is in correct format----
                If Not SharedValidators.ValidateDecimal(Me.mBillID) Then
                    Throw New ValidationException("INVALID BILL ID IN GETVAT MESSAGE")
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
        mTerminalIPAddress = mMessage.RequestContents(3)
        mBillID = mMessage.RequestContents(4)

    End Sub

    ''' <summary>
    ''' Create pos client to send to pos
    ''' </summary>
    Private Function CreatePosClient(ByVal client As IClient) As IClient
        ' create pos client from the till's socket client and as per type
        Dim posClient As IClient
        ' A socket sender is the till that lodged the payment. Its address and incoming port are
        ' reused with the VAT port from settings. Other senders are reused only if they are text
        ' clients; otherwise Nothing is returned.
        If client.ClientType = ClientType.Socket Then
            Dim posSocketClient As ISocketClient = CType(client, ISocketClient)
            posClient = New PosSocketClient(posSocketClient.IPAddress, posSocketClient.IncomingPortNumber, mSettings.VATSettings.PortNumber, mLogger)

        Else
            Dim posTextClient As ITextClient = TryCast(client, ITextClient)
            If Not posTextClient Is Nothing Then
                posClient = posTextClient
            Else
                posClient = Nothing
            End If
        End If

        Return posClient
    End Function

    Private Function SendMessage(ByVal message As String, ByVal client As IClient) As Boolean
        ' Returns the result of the client's own Send. An empty or Nothing message, or a Nothing
        ' client, gives False without sending anything.
        If Not message Is Nothing AndAlso message IsNot String.Empty AndAlso Not client Is Nothing Then
            If client.ClientType = ClientType.Socket Then
                Dim posSocketClient As ISocketClient = TryCast(client, ISocketClient)
                Return posSocketClient.Send(message, True, False)
            Else
                Dim posTextClient As ITextClient = TryCast(client, ITextClient)
                Return posTextClient.Send(message)
            End If
        End If

        Return False   ' default 

    End Function


    ''' <summary>
    ''' Records on the terminal that a GETVAT for this payment reference and waiter is in progress.
    ''' </summary>
    Private Sub SetTerminalUIProperties(ByVal reference As String)
        mTerminal.Operation = TerminalOperation.GETVAT
        mTerminal.PaymentReference = reference
        mTerminal.EmployeeId = mWaiterID
        mTerminal.Status = TerminalStatus.PROCESSING
    End Sub

End Class
