' Forwards a waiter record to the terminal awaiting validation at a given IP and removes that
' terminal from the waiting list. Validation and parsing run inside ProcessMessage rather than the
' constructor. The outgoing line reorders the request's fields and uses the POS's PED address when
' the request gives no IP. No Response is set.
Imports PaymentManagerContracts

Public Class POS_Waiter_MessageProcessor
    Implements PaymentManagerContracts.IMessageProcessor

    Dim mPOS As PaymentManagerContracts.IPOS
    Dim mMessage As PaymentManagerContracts.IMessage
    Dim mTerminalManager As PaymentManagerContracts.ITerminalManager
    Dim mTerminalIPAddress As String
    Dim mMessageToSend As String

    Public Sub New(ByVal pos As PaymentManagerContracts.IPOS, _
                    ByVal message As PaymentManagerContracts.IMessage, _
                    ByVal terminalManager As PaymentManagerContracts.ITerminalManager)

        mPOS = pos
        mMessage = message
        mTerminalManager = terminalManager
    End Sub

    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage
        Dim terminal As PaymentManagerContracts.ITerminalSocketClient

        ValidateMessage()
        ExtractMessage()


        For Each terminal In mTerminalManager.TerminalsAwaitingValidation
            If terminal.IPAddress = mTerminalIPAddress Then

                terminal.Send(mMessageToSend, False, True)
                ' Returning right after Remove ends the enumeration, so the loop never continues
                ' over the collection it just changed. Only the first match is served, and no
                ' match sends nothing.
                mTerminalManager.TerminalsAwaitingValidation.Remove(terminal)

                Return
            End If
        Next

    End Sub

    Private Sub ValidateMessage()
        'Check for invalid message
        If Not SharedValidators.ValidateMinimumArrayLength(mMessage.RequestContents, 3) Then
            BuildException(-98, "INVALID MESSAGE")
        End If

    End Sub

    Private Sub ExtractMessage()

        'POS_Waiter_MessageProcessor Message Format
        'Waiter, paymentreference, waiterID, terminalPEDipaddress

        If mMessage.RequestContents.Length > 3 Then
            mTerminalIPAddress = mMessage.RequestContents(3)
        End If
        ' Field 3 is optional; when it is absent or empty, the POS's PED address is used.
        If mTerminalIPAddress Is Nothing OrElse mTerminalIPAddress Is String.Empty Then
            mTerminalIPAddress = mPOS.PEDIPAddress
        End If

        ' For example, "Waiter,R1,W7" with PED address P gives "Waiter,R1,,P,W7", so the waiter id
        ' moves to the end after an empty field.
        mMessageToSend = mMessage.RequestContents(0) & "," & mMessage.RequestContents(1) & ",," & mTerminalIPAddress & "," & mMessage.RequestContents(2)

    End Sub

    Private Sub BuildException(ByVal responseCode As Integer, ByVal authMessage As String)

        Dim posResponse As New POSResponse
        With posResponse
            .ResponseCode = responseCode
            .AuthMessage = authMessage
            .TerminateLoop = 1
        End With
        Throw New ValidationException(posResponse.Value)

    End Sub


End Class
