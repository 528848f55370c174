' Handles a close-bill request by recording the terminal's state, passing the raw request to the
' POS close-bill handler and replying DONE on the terminal's client. Construction checks for at
' least five fields and a non-empty reference. On failure it sends DONE, or DONE,0 outside legacy
' mode, before throwing ValidationException. Outside legacy mode, ProcessMessage waits one second
' and asks the payment manager for a B record matching the reference and waiter. It then appends
' the bill id it finds, or 0, to DONE.
Imports PaymentManagerContracts
Imports LogServiceLibrary

Public Class CloseBill_MessageProcessor
    Implements PaymentManagerContracts.IMessageProcessor

    Dim mLogger As PaymentManagerContracts.ILogger
    Dim mMessage As IMessage
    Dim mTerminal As ITerminal
    Dim mPaymentManager As IPaymentManager
    ''' <summary>
    ''' Holds the raw B record text from the last lookup; its second comma field holds the bill id.
    ''' </summary>
    Dim AvailableBills As String = String.Empty
    Dim DoneStatusBillID As Integer

    Dim mRequestType As String
    Dim mTerminalNumber As String
    Dim mReference As String
    Dim mWaiterID As String
    Dim mTerminalIPAddress As String


    ''' <summary>
    ''' Leaves every dependency unset; ProcessMessage needs the fields the four-argument constructor
    ''' assigns.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal logger As PaymentManagerContracts.ILogger, ByVal message As IMessage, ByVal terminal As ITerminal, ByVal paymentManager As IPaymentManager)
        mMessage = message
        mTerminal = terminal
        mPaymentManager = paymentManager
        mLogger = logger
        ' mTerminal is assigned before this call because a failed validation sends DONE through
        ' it.
        ValidateMessage()
    End Sub

    Public Function HaveWeAnAvailableBill() As Integer
        'sending a BRecord ready signal
        Dim bRecordItems() As String
        AvailableBills = mPaymentManager.GetBRecordByReference(mMessage.RequestContents(2), mWaiterID.Trim)
        If Not (AvailableBills Is Nothing) And Not AvailableBills = "" Then
            bRecordItems = AvailableBills.Split(","c)
            ' Only the second comma field is read. For a record like "X,12" this returns 12, while
            ' "X,0" or a negative value returns Nothing, which as an Integer is 0.
            If CDbl(bRecordItems(1)) > 0 Then
                Return CInt(bRecordItems(1))
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage

        SetTerminalUIProperties()

        Me.mLogger.WriteLog("Close bill message : " & mMessage.Request & " from terminal -> " & mTerminal.IPAddress, 0, LogLevelType.Information)

        ' This call sits outside the Try, so an exception here propagates without the DONE reply
        ' from the Finally block.
        Me.mPaymentManager.CLOSE_BILL_POS.CloseBill(mMessage.Request)

        Try

            If Not LegacyMode Then
                'checking if we have a B record ready and can send a Done response

                DoneStatusBillID = 0

                Me.mLogger.WriteLog("Pause for (1000ms) to ensure Bill is available for retrieval" & mTerminal.IPAddress, 0, LogLevelType.Information)

                ' A fixed one-second wait comes before the lookup, which the preceding log line
                ' says gives the bill time to become retrievable.
                Threading.Thread.Sleep(1000)

                Me.mLogger.WriteLog("Checking if the Bill is available before Done response" & mTerminal.IPAddress, 0, LogLevelType.Information)

                DoneStatusBillID = HaveWeAnAvailableBill()

            End If

        Catch ex As Exception
            ' Any failure in the lookup, such as a non-numeric bill id reaching CDbl, is logged
            ' and reported as DONE,0.
            Me.mLogger.WriteLog("Exception thrown when testing for a B record availability from a close bill request (Process Message)" & vbCrLf & ex.ToString & mTerminal.IPAddress, 0, LogLevelType.Information)
            DoneStatusBillID = 0
        Finally
            If Not LegacyMode Then
                ' For example, finding bill id 12 gives "DONE,12" and finding none gives "DONE,0";
                ' legacy mode sends a bare "DONE".
                mTerminal.Client.Send("DONE," & DoneStatusBillID, False, False)
            Else
                mTerminal.Client.Send("DONE", False, False)
            End If
        End Try
    End Sub

    Private Sub ValidateMessage()
        'check for invalid message
        If mMessage IsNot Nothing Then

            If mMessage.RequestContents.Length < 5 Then
                If Not LegacyMode Then
                    mTerminal.Client.Send("DONE,0", False, False)
                Else
                    mTerminal.Client.Send("DONE", False, False)
                End If
                Throw New ValidationException("INVALID CLOSE BILL MESSAGE")
            Else

                ExtractMessage()

                'checking data validaty
                If mReference Is Nothing Or mReference = String.Empty Then
                    If Not LegacyMode Then
                        mTerminal.Client.Send("DONE,0", False, False)
                    Else
                        mTerminal.Client.Send("DONE", False, False)
                    End If
                    Throw New ValidationException("INVALID REFERENCE IN CLOSEBILL MESSAGE")

                End If
            End If

        Else
            If Not LegacyMode Then
                mTerminal.Client.Send("DONE,0", False, False)
            Else
                mTerminal.Client.Send("DONE", False, False)
            End If
            Throw New ValidationException("INVALID MESSAGE FROM TERMINAL")

        End If

    End Sub

    Private Sub ExtractMessage()
        'bill paid request message format'
        'BL,<TerminalNumber>,<PaymentReference>,<WaiterID>,<TerminalIPAddress>
        mRequestType = mMessage.RequestContents(0)
        mTerminalNumber = mMessage.RequestContents(1)
        mReference = mMessage.RequestContents(2)
        mWaiterID = mMessage.RequestContents(3)
        mTerminalIPAddress = mMessage.RequestContents(4)
    End Sub

    Private Sub SetTerminalUIProperties()
        mTerminal.Operation = TerminalOperation.CLOSEBILL
        mTerminal.PaymentReference = mReference
        mTerminal.EmployeeId = mWaiterID
        mTerminal.Status = TerminalStatus.PROCESSING
    End Sub


End Class
