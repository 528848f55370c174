Imports PaymentManagerContracts
''' <summary>
''' Handles WAITER: passes the waiter ID to the POS waiter validation and posts the answer on the
''' terminal.
''' </summary>
Public Class Waiter_MessageProcessor
    Implements IMessageProcessor

    '-----------------------------------------------------------------------------------
    '------------------------Define Private Variables (globals)-------------------------
    '-----------------------------------------------------------------------------------
    Private mMessage As Message
    Private mTerminal As ITerminal
    Private mPaymentManager As IPaymentManager

    '-----------------------------------------------------------------------------------
    '------------------------Message format and values  for WAITER message-------------
    '-----------------------------------------------------------------------------------
    'WAITER,100,12
    'Message Type: WAITER
    'Terminal Number: 100
    'Waiter ID: 12
    '-----------------------------------------------------------------------------------

#Region " Initialization "

    Private mRequestType As String
    Private mWaiterID As String

#End Region

    '--------------------------------------------------------------------------
    ' constructor to initialize member variables. Also calls ValidateMessage
    ' which runs through the list of validation rules for this message
    '--------------------------------------------------------------------------
    Sub New(ByVal message As Message, ByVal terminal As ITerminal, ByVal paymentManager As IPaymentManager)

        mMessage = message
        mTerminal = terminal
        mPaymentManager = paymentManager
        ValidateMessage()

    End Sub

    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage

        SetTerminalUIProperties()
        mTerminal.Status = TerminalStatus.PROCESSING  ' changed to data sent

        '----create message and pass it to the waiter validation of the POS interface
        Dim msg As String

        ' The terminal number comes from the terminal object, not the message. The POS address
        ' comes from the message's socket client, which must implement ITerminalSocketClient or
        ' CType throws.
        msg = "WAITER," + mWaiterID + "," + mTerminal.TerminalNumber + "," + CType(mMessage.SocketClient, ITerminalSocketClient).DefaultPosIPAddress

        Dim result As String = mPaymentManager.WAITER_VALIDATION_POS.ValidateWaiterId(msg, CType(mMessage.SocketClient, ITerminalSocketClient))

        ' A Nothing or empty validation answer sends nothing to the terminal, not even DONE.
        If Not result Is Nothing AndAlso result IsNot String.Empty Then
            '----Post the result on the Terminal UI----
            mTerminal.Client.Send(result, "", 512, False, True, False, 200)
            mTerminal.Client.Send("DONE", False, False)
        End If

    End Sub

#Region " --------------- Message Validation Block -------------------- "

    '-----------------------------------------------------------------------------------
    'ValidateMessage basically checks if the message is formulated correctly ,
    ' if the data is in the correct format.
    '-----------------------------------------------------------------------------------
    Private Sub ValidateMessage()

        ' Exactly two fields are required: request type and waiter ID.
        If Not mMessage Is Nothing Then

            '----Check for number of parameters in the message as per the incoming message format----
            If mMessage.RequestContents.Length <> 2 Then
                Throw New ValidationException("INVALID WAITER MESSAGE")

            Else
                ' Or evaluates both sides, but VB string equality treats Nothing as empty, so the
                ' second test does not throw. The waiter ID is not otherwise checked.
                ExtractMessage()

                '----Check if Waiter ID is in correct format----
                If mWaiterID Is Nothing Or (mWaiterID = String.Empty) Then
                    Throw New ValidationException("INVALID WAITER ID IN WAITER MESSAGE")
                End If
            End If
        Else
            Throw New ValidationException("INVALID MESSAGE FROM TERMINAL")

        End If

    End Sub

    Private Sub ExtractMessage()
        mRequestType = mMessage.RequestContents(0)
        mWaiterID = mMessage.RequestContents(1)
    End Sub

#End Region

#Region " End WAITER Message Processing Support Procedures "

    Private Sub SetTerminalUIProperties()
        mTerminal.Operation = TerminalOperation.WAITERVALIDATION
        mTerminal.PaymentReference = ""
        mTerminal.EmployeeId = mWaiterID
        mTerminal.Status = TerminalStatus.PROCESSING

    End Sub

#End Region

End Class
