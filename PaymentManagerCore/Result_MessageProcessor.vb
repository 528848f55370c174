' Handles a terminal's RESULT message, which reports the outcome of a payment. The constructor
' rejects messages with fewer than 26 fields, or with non-decimal text in field 2 or in fields 22
' to 25. ProcessMessage marks the terminal busy and stores the amount paid from field 23 on the
' payment. When the payment exists, it turns the fields into a result line with BuildResult and
' sends it to the POS through a client from CreatePosClient, written by SendMessage. LegacyMode
' changes both the client used and the length of the line. ProcessMessage ends by sending DONE to
' the terminal.
Imports PaymentManagerContracts

Public Class Result_MessageProcessor
    Implements IMessageProcessor

    Private mLogger As PaymentManagerContracts.ILogger
    Private mMessage As Message
    Private mTerminal As ITerminal
    Private mPaymentManager As IPaymentManager

    Public Sub New(ByVal logger As PaymentManagerContracts.ILogger, ByVal message As Message, ByVal terminal As ITerminal, ByVal paymentManager As IPaymentManager)
        mMessage = message
        mTerminal = terminal
        mPaymentManager = paymentManager
        mLogger = logger

        ' Because validation runs here, ProcessMessage can index fields 0 to 25 and convert the
        ' checked decimal fields without further tests.
        ValidateMessage()
    End Sub

    Private Sub ValidateMessage()

        If Not mMessage Is Nothing Then

            '----Check for number of parameters in the message as per the incoming message format----
            If Not SharedValidators.ValidateMinimumArrayLength(mMessage.RequestContents, 26) Then
                ' Reached when fewer than 26 fields arrive; longer messages pass, and their extra
                ' fields are ignored.
                Throw New ValidationException("INVALID RESULT MESSAGE")
            End If

            '----Check if Payment ID and amounts are in correct format----
            If Not SharedValidators.ValidateDecimal(mMessage.RequestContents(2).Trim()) Then
                Throw New ValidationException("INVALID PAYMENT ID IN RESULT MESSAGE")
            End If

            ' ProcessMessage reads these as VAT total, amount paid, extras and waiter id, so each
            ' must parse as a decimal.
            For Each index As Integer In New Integer() {22, 23, 24, 25}
                If Not SharedValidators.ValidateDecimal(mMessage.RequestContents(index).Trim()) Then
                    Throw New ValidationException("INVALID AMOUNT IN RESULT MESSAGE")
                End If
            Next
        Else
            Throw New ValidationException("INVALID MESSAGE FROM TERMINAL")
        End If

    End Sub

    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage

        ' The terminal's payment reference is set to the payment id text from field 2, and its
        ' employee id to field 20.
        SetTerminalUIProperties(mMessage.RequestContents(2).Trim(), mMessage.RequestContents(20).Trim())
        mLogger.WriteLog("RESULT message available for payment id : " + mMessage.RequestContents(2).Trim(), 0, LogServiceLibrary.LogLevelType.Info)

        ' Construct a result message to send back to the Pos
        ' Update the Payment object in the system with the total amount paid.

        Dim pid As Decimal = CDec(mMessage.RequestContents(2).Trim())
        Dim returnMessage As String
        Dim vatTotal As Decimal = CDec(mMessage.RequestContents(22).Trim())
        Dim amountPaid As Decimal = CDec(mMessage.RequestContents(23).Trim())
        Dim extras As Decimal = CDec(mMessage.RequestContents(24).Trim())
        ' The waiter id arrives as decimal text and is rounded to an Integer, so 12 or 12.0 both
        ' give 12.
        Dim waiterId As Integer = Convert.ToInt32(CDec(mMessage.RequestContents(25).Trim()))

        ' DirectCast needs the returned object to be a Payment or Nothing; any other IPayment type
        ' throws InvalidCastException.
        Dim payment As Payment = DirectCast(mPaymentManager.GetPaymentById(pid), Payment)

        ' The paid amount is stored before the Nothing check, so the update is requested even when
        ' the lookup found no payment.
        mPaymentManager.UpdatePayment(pid, amountPaid)
        returnMessage = String.Empty

        ' if the payment exists then we need to send the result back out the pos

        Dim posClientToSendTo As IClient

        If Not payment Is Nothing Then
            ' A positive amount selects the True branch, which BuildResult writes as 0 in the
            ' second field; zero or a negative amount writes 1. For example, 25.00 gives 0 and
            ' 0.00 gives 1.
            If amountPaid > 0 Then
                returnMessage = BuildResult(True, mMessage.RequestContents, CStr(payment.Reference))
            Else
                returnMessage = BuildResult(False, mMessage.RequestContents, payment.Reference)
            End If

            mLogger.WriteLog("Sending RESULT : " + returnMessage + " to Pos -> ", 0, LogServiceLibrary.LogLevelType.Info)

            ' Outside legacy mode, the POS client is built fresh from the payment's original
            ' message sender, or from its stored socket sender when no message is kept. In legacy
            ' mode the original sender object is reused as it is, so payment.Message must be set.
            If Not LegacyMode Then
                If Not payment.Message Is Nothing Then


                    posClientToSendTo = CreatePosClient(payment.Message.Sender)

                ElseIf payment.Message Is Nothing Then
                    posClientToSendTo = CreatePosClient(payment.Socketsender)
                End If
            Else
                posClientToSendTo = payment.Message.Sender
            End If

            ' Nothing here means CreatePosClient met a sender type it cannot use; the same log
            ' line as for a failed send is written.
            If Not posClientToSendTo Is Nothing Then
                If Not SendMessage(returnMessage, posClientToSendTo) Then
                    mLogger.WriteLog("Can not communicate with POS : ", 0, LogServiceLibrary.LogLevelType.Info)
                End If
            Else
                mLogger.WriteLog("Can not communicate with POS : ", 0, LogServiceLibrary.LogLevelType.Info)
            End If

        End If

        ' DONE goes to the terminal even when no payment was found or the POS send failed.
        mTerminal.Client.Send("DONE", False, False)


    End Sub

    Private Function BuildResult(ByVal partialResult As Boolean, ByVal data() As String, ByVal reference As String) As String

        ' Builds one comma-separated line: the command, the payment flag and the total, then
        ' fields 4 to 19 trimmed and in order, giving 19 values. Outside legacy mode, fields 20
        ' and 21 and the payment reference follow, giving 22 values.
        Dim builder As New System.Text.StringBuilder()

        ' Command
        ' our Pos will always return 00. Another pos could return 20,40,60 or 80 in addition to the 00 from the Pos
        If (data(3).Trim() = "0") Then
            ' Only a trimmed field 3 of exactly 0 yields command 0; every other value yields 7.
            builder.Append("0") ' 0 = Command
        Else
            builder.Append("7") ' 0 = Command
        End If
        builder.Append(",")
        'Partial Payment
        If partialResult Then
            builder.Append("0")
        Else
            builder.Append("1") 'Full Payment;--According to the new documentation
        End If
        ' The total that follows is field 22 plus field 24, both parsed as decimals. For 10.50 and
        ' 1.25 it is 11.75, formatted by Append in the current culture.
        builder.Append(",")
        'Total of the Amount that needs to be sent back
        builder.Append(CDec(data(22).Trim()) + CDec(data(24).Trim()))
        builder.Append(",")
        'Registration Number Tag
        builder.Append(data(4).Trim())
        builder.Append(",")
        'Slip Number Tag
        builder.Append(data(5).Trim())
        builder.Append(",")
        'Date Tag
        builder.Append(data(6).Trim())
        builder.Append(",")
        'Time Tag
        builder.Append(data(7).Trim())
        builder.Append(",")
        'Year Tag
        builder.Append(data(8).Trim())
        builder.Append(",")
        'Fare Tag
        builder.Append(data(9).Trim())
        builder.Append(",")
        'Max stay Tag
        builder.Append(data(10).Trim())
        builder.Append(",")
        'Reference
        builder.Append(data(11).Trim())
        builder.Append(",")
        'Address Field
        builder.Append(data(12).Trim())
        builder.Append(",")
        'Floor Number
        builder.Append(data(13).Trim())
        builder.Append(",")
        'Region
        builder.Append(data(14).Trim())
        builder.Append(",")
        'Free Slips
        builder.Append(data(15).Trim())
        builder.Append(",")
        'Legend Information
        builder.Append(data(16).Trim())
        builder.Append(",")
        'Total VAT
        builder.Append(data(17).Trim())
        builder.Append(",")
        ' First Line
        builder.Append(data(18).Trim())
        builder.Append(",")
        'Second Line
        builder.Append(data(19).Trim())
        ' Legacy mode stops after the second line; otherwise three more values are appended.
        If Not LegacyMode Then
            builder.Append(",")
            builder.Append(data(20).Trim())
            builder.Append(",")
            'Vat
            builder.Append(data(21).Trim())
            builder.Append(",")

            'Add payment reference
            builder.Append(reference.Trim())
        End If

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Create pos client to send to pos
    ''' </summary>
    Private Function CreatePosClient(ByVal client As IClient) As IClient
        ' create pos client from terminal socket client and as per type
        Dim posClient As IClient
        ' Socket and Terminal senders both become a new PosSocketClient with the sender's address,
        ' incoming port and default port. Text clients are reused directly, and any other type
        ' gives Nothing.
        If client.ClientType = ClientType.Socket Then
            Dim socketClient As ISocketClient = CType(client, ISocketClient)
            posClient = New PosSocketClient(socketClient.IPAddress, socketClient.IncomingPortNumber, socketClient.DefaultPortNumber, mLogger)
        ElseIf client.ClientType = ClientType.Terminal Then
            Dim terminalSocketClient As ITerminalSocketClient = CType(client, ITerminalSocketClient)
            posClient = New PosSocketClient(terminalSocketClient.IPAddress, terminalSocketClient.IncomingPortNumber, terminalSocketClient.DefaultPortNumber, mLogger)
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
        ' Without sending, returns False for an empty or Nothing message or a Nothing client;
        ' otherwise returns the result of the client's own Send.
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
    ''' Marks the terminal as processing a RESULT for the given reference and employee.
    ''' </summary>
    Private Sub SetTerminalUIProperties(ByVal reference As String, ByVal employeeid As String)
        mTerminal.Operation = TerminalOperation.RESULT
        mTerminal.PaymentReference = reference
        mTerminal.EmployeeId = employeeid
        mTerminal.Status = TerminalStatus.PROCESSING
    End Sub

End Class
