Imports PaymentManagerContracts

''' <summary>
''' Message processor for GETBILL message. 
''' </summary>
Public Class GetBill_MessageProcessor
    Implements IMessageProcessor

    '-----------------------------------------------------------------------------------
    '------------------------Define Private Variables (globals)-------------------------
    '-----------------------------------------------------------------------------------
    Private mMessage As Message
    Private mTerminal As ITerminal
    Private mPaymentManager As IPaymentManager
    Private mLogger As PaymentManagerContracts.ILogger

    '-----------------------------------------------------------------------------------
    '------------------------Message format and values  for GETBILL message-------------
    '-----------------------------------------------------------------------------------
    'GETBILL,100,12,57294
    'Message Type :GETBILL
    'Terminal Number: 100
    'Waiter ID :12
    'Bill ID :57294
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

        ' Validation runs in the constructor, so an invalid message throws ValidationException
        ' before ProcessMessage can ever be called.
        ValidateMessage()

    End Sub

    ''' <summary>
    ''' Looks up the bill for this waiter. A missing or empty record marks the terminal Removed and
    ''' sends nothing.
    ''' </summary>
    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage

        Dim bRecord As String = String.Empty

        '---First get the requested bill's record----
        bRecord = mPaymentManager.GetBRecordById(CDec(mBillID.Trim()), mWaiterID.Trim())


        If Not bRecord Is Nothing AndAlso bRecord IsNot String.Empty Then

            Dim payment As IPayment = mPaymentManager.GetPaymentById(CDec(mBillID.Trim()))

            '----Lock the payment on behalf of the terminal----
            mPaymentManager.LockPayment(CDec(mBillID.Trim()), mTerminal.IPAddress)

            ' The lock is taken before the first send. From here on, a successful send keeps it
            ' held for the terminal, and only exhausting all attempts releases it below.
            System.Threading.Thread.Sleep(1000)
            Dim i As Integer
            ' Three attempts in total. The logged attempt number is the next one, so the first
            ' failure logs "2".
            For i = 1 To 3
                Dim result As Boolean = mTerminal.Client.Send(bRecord, "B", 512, True, True, False, 200)
                If result Then
                    '----Fine.GETBILL message sent ; Set terminal's UI properties----
                    SetTerminalUIProperties(payment.Reference, mWaiterID)
                    ' UI properties are set only after a successful send, so a terminal that never
                    ' received the bill keeps its previous operation and status.
                    Return
                Else
                    mLogger.WriteLog("Cannot communicate with terminal : " & mTerminal.Client.IPAddress & " trying again attempt no : " & (i + 1).ToString(), 0, LogServiceLibrary.LogLevelType.Info)
                End If
            Next
            '----After all attempts exhausted. Unlock payment and log----
            mPaymentManager.UnlockPayment(CDec(mBillID.Trim()))
            mLogger.WriteLog("Cannot communicate with terminal, all attempts exhausted : " & mTerminal.Client.IPAddress, 0, LogServiceLibrary.LogLevelType.Info)

        Else
            '----Remove the terminal from the TerminalList----
            mTerminal.Status = TerminalStatus.DISCONNECTED
        End If

    End Sub

#Region " --------------- Message Validation Block -------------------- "

    '-----------------------------------------------------------------------------------
    'ValidateMessage basically checks if the message is formulated correctly ,
    ' if the data is in the correct format.
    '-----------------------------------------------------------------------------------
    Private Sub ValidateMessage()

        ' Exactly four fields are required. The terminal number is read but not checked, and only
        ' the bill ID must parse as a decimal.
        If Not mMessage Is Nothing Then

            '----Check for number of parameters in the message as per the incoming message format----
            If mMessage.RequestContents.Length <> 4 Then
                Throw New ValidationException("INVALID GETBILL MESSAGE")

            Else
                ' ExtractMessage indexes fields 0 to 3 directly, so it must run after the length
                ' check.
                ExtractMessage()

                '----Check if Bill ID is in correct format----
                If Not SharedValidators.ValidateDecimal(Me.mBillID) Then
                    Throw New ValidationException("INVALID BILL ID IN GETBILL MESSAGE")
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

#Region " End GETBILL Message Processing Support Procedures "

    Private Sub SetTerminalUIProperties(ByVal reference As String, ByVal waiterId As String)
        mTerminal.Operation = TerminalOperation.GETBILL
        mTerminal.PaymentReference = reference
        mTerminal.EmployeeId = waiterId
        mTerminal.Status = TerminalStatus.PROCESSING

    End Sub

#End Region

End Class
