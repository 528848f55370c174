Imports PaymentManagerContracts

''' <summary>
''' Message processor for GETPRINTBILL message. 
''' </summary>
Public Class GetPrintBill_MessageProcessor
    Implements IMessageProcessor

    '-----------------------------------------------------------------------------------
    '------------------------Define Private Variables (globals)-------------------------
    '-----------------------------------------------------------------------------------
    Private mMessage As Message
    Private mTerminal As ITerminal
    Private mPaymentManager As IPaymentManager
    Private mLogger As PaymentManagerContracts.ILogger

    '-----------------------------------------------------------------------------------
    '------------------------Message format and values for GETPRINTBILL message---------
    '-----------------------------------------------------------------------------------
    ' GETPRINTBILL,100,21,3910
    '               Message Type : GETPRINTBILL
    '               Terminal Number : 100
    '               Waiter ID : 21
    '               Bill ID : 3910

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
    Sub New(ByVal message As Message, ByVal logger As PaymentManagerContracts.ILogger, ByVal paymentManager As IPaymentManager, ByVal terminal As ITerminal)
        mMessage = message
        mLogger = logger
        mPaymentManager = paymentManager
        mTerminal = terminal

        ' Validation runs in the constructor, so a bad message throws before processing starts.
        ValidateMessage()

    End Sub

    ''' <summary>
    ''' Prints first, then locks and sends the bill as GETBILL does. If printing fails it throws
    ''' before the lock is taken, so no payment is left locked.
    ''' </summary>
    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage

        Dim bRecord As String = String.Empty

        '---First get the requested bill's record----
        bRecord = mPaymentManager.GetBRecordById(CDec(mBillID.Trim()), mWaiterID.Trim())

        If Not bRecord Is Nothing AndAlso bRecord IsNot String.Empty Then

            Dim payment As IPayment = mPaymentManager.GetPaymentById(CDec(mBillID.Trim()))

            '---first print the bill
            SetTerminalUIProperties(TerminalOperation.PRINTBILL, payment.Reference)
            PrintBill(bRecord)

            ' Land back to GETBILL message processing cycle
            SetTerminalUIProperties(TerminalOperation.GETBILL, payment.Reference)
            ' The terminal already shows operation GETBILL with status PROCESSING before the bill send
            ' is tried, and keeps that even when all attempts fail.
            GetBill(bRecord)

        Else
            '----Remove the terminal from the TerminalList----
            mTerminal.Status = TerminalStatus.DISCONNECTED
        End If

    End Sub

    Private Sub PrintBill(ByVal bRecord As String)
        Dim bRecordSplit() As String
        bRecordSplit = Split(bRecord.Trim(), ",")
        ' The print text is the eighth comma-separated field of the bill record. Split cuts it at
        ' any further comma, and a record with fewer than eight fields throws
        ' IndexOutOfRangeException.
        Dim printText As String = bRecordSplit(7).Trim()

        Dim result As Boolean = mTerminal.Client.Send(printText, "P", 512, False, True, False, 200)

        If Not result Then
            Throw New Exception("Cannot communicate with terminal : " & mTerminal.Client.IPAddress)
        End If

    End Sub

    Private Sub GetBill(ByVal bRecord As String)

        '----Lock the payment on behalf of the terminal----
        mPaymentManager.LockPayment(CDec(mBillID.Trim()), mTerminal.IPAddress)
        '----Send the message to the terminal----

        System.Threading.Thread.Sleep(1000)
        Dim i As Integer
        For i = 1 To 3
            ' Three attempts, as in GETBILL. Success keeps the lock for the terminal and returns
            ' without logging.
            Dim result As Boolean = mTerminal.Client.Send(bRecord, "B", 512, True, True, False, 200)
            If result Then
                'Fine terminal will send data request so don't log
                Return
            Else
                mLogger.WriteLog("Cannot communicate with terminal : " & mTerminal.Client.IPAddress & " trying again attempt no : " & (i + 1).ToString(), 0, LogServiceLibrary.LogLevelType.Info)
            End If
        Next
        '----After all attempts exhausted. Unlock payment and log----
        mPaymentManager.UnlockPayment(CDec(mBillID.Trim()))
        mLogger.WriteLog("Cannot communicate with terminal, all attempts exhausted : " & mTerminal.Client.IPAddress, 0, LogServiceLibrary.LogLevelType.Info)

    End Sub

#Region " --------------- Message Validation Block -------------------- "

    '-----------------------------------------------------------------------------------
    'ValidateMessage basically checks if the message is formulated correctly ,
    ' if the data is in the correct format.
    '-----------------------------------------------------------------------------------
    Private Sub ValidateMessage()

        ' Requires exactly four fields. Only the bill ID is checked; the waiter ID goes to the
        ' lookup as received, apart from trimming.
        If Not mMessage Is Nothing Then

            '----Check for number of parameters in the message as per the incoming message format----
            If mMessage.RequestContents.Length <> 4 Then
                Throw New ValidationException("INVALID GETPRINTBILL MESSAGE")

            Else
                ExtractMessage()

                '----Check if Bill ID is in correct format----
                If Not SharedValidators.ValidateDecimal(Me.mBillID) Then
                    Throw New ValidationException("INVALID BILL ID IN GETPRINTBILL MESSAGE")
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

#End Region

#Region " End GETPRINTBILL Message Processing Support Procedures "

    Private Sub SetTerminalUIProperties(ByVal operation As TerminalOperation, ByVal reference As String)

        mTerminal.Operation = operation
        mTerminal.PaymentReference = reference
        ' Unlike the GETBILL processor, this also copies the terminal number from the message onto
        ' the terminal.
        mTerminal.TerminalNumber = mTerminalNumber
        mTerminal.EmployeeId = mWaiterID
        mTerminal.Status = TerminalStatus.PROCESSING

    End Sub

#End Region

End Class
