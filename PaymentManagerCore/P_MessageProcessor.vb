' Pushes a payload to a terminal named in the request and writes a POS response saying whether the
' send succeeded. The constructor parses the fields and fills an empty IP from the POS's PED
' address. It rejects an invalid IP or a too-short request with a ValidationException.
' ProcessMessage connects on port 25000 and sends the rejoined payload tagged with the message
' type. It answers 0 on success, or -98 when the send or the connection fails.
Imports PaymentManagerContracts

Public Class P_MessageProcessor
    Implements PaymentManagerContracts.IMessageProcessor

    Dim mMessage As Message
    Dim mTerminalManager As ITerminalManager
    Dim mPOS As IPOS
    Dim mRecordType As String
    Dim mTerminalIPAddress As String
    Dim mMessageToSend As String

    Public Sub New(ByVal message As Message, ByVal pos As IPOS, ByVal terminalManager As ITerminalManager, ByVal terminalIP As String)
        mMessage = message
        mTerminalManager = terminalManager
        mPOS = pos
        ValidateMessage()
    End Sub

    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage
        Dim terminal As ITerminal

        terminal = mTerminalManager.Connect(mTerminalIPAddress, 25000)

        If terminal IsNot Nothing Then
            If mTerminalManager.Send(terminal, mMessageToSend, mMessage.MessageType.ToString, 4096, False, True, False, 400) Then
                ' The type name is prefixed with no space, so UPDAPP gives "UPDAPPMESSAGE RECEIVED
                ' SUCCESSFULLY".
                BuildPOSResponse(0, mMessage.MessageType.ToString & "MESSAGE RECEIVED SUCCESSFULLY", 1)
            Else
                BuildPOSResponse(-98, mMessage.MessageType.ToString & "MESSAGE FAILED", 1)
            End If
        Else
            BuildPOSResponse(-98, "TERMINAL CAN NOT BE CONNECTED", 1)
        End If
    End Sub

    Public Sub ValidateMessage()
        If SharedValidators.ValidateMinimumArrayLength(mMessage.RequestContents, 3) Then
            ExtractMessage()

            ' The IP check runs after ExtractMessage, so an empty field 1 is judged on the PED
            ' address that replaced it.
            If Not SharedValidators.ValidateIPAddress(mTerminalIPAddress) Then
                BuildException(-98, "INVALID MESSAGE")
            End If
        Else
            BuildException(-98, "INVALID MESSAGE")
        End If
    End Sub

    Private Sub ExtractMessage()
        'Message Format
        '<Message.MessageType>,<TerminalIPAddress>,<MessageToSend (delimited by , if multi fields)>

        Dim loops As Integer

        mRecordType = mMessage.RequestContents(0)
        mTerminalIPAddress = mMessage.RequestContents(1)

        If mTerminalIPAddress Is Nothing OrElse mTerminalIPAddress Is String.Empty Then
            mTerminalIPAddress = mPOS.PEDIPAddress
        End If

        mMessageToSend = String.Empty
        ' Fields from index 2 onwards are rejoined with commas. For example, "UPDAPP,<ip>,A,B"
        ' gives "A,B" followed by CRLF.
        For loops = 2 To mMessage.RequestContents.GetUpperBound(0)
            mMessageToSend = mMessageToSend & mMessage.RequestContents(loops) & ","
        Next

        ' This needs at least one payload field, because the character removed here is the comma
        ' the loop appended last. With exactly three fields, "X,ip,A" yields "A" plus CRLF.
        mMessageToSend = mMessageToSend.Remove(mMessageToSend.Length - 1, 1) & vbCrLf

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

    Private Sub BuildPOSResponse(ByVal responseCode As Integer, ByVal authMessage As String, ByVal terminateLoop As Integer)

        ' No PaymentReference is set here, unlike in the bill processors' responses.
        Dim posResponse As New POSResponse
        With posResponse
            .ResponseCode = responseCode
            .AuthMessage = authMessage
            .TerminateLoop = terminateLoop
        End With
        mMessage.Response = posResponse.Value

    End Sub

End Class
