' Relays a request unchanged by connecting to the terminal at the given IP on port 25000 and
' sending it. On success it copies the terminal's last received text into Response. When the send
' fails, Response gets a fixed failure line chosen by message type. No parsing or validation is
' done.
Imports PaymentManagerContracts

Public Class Generic_MessageProcessor
    Implements PaymentManagerContracts.IMessageProcessor

    Dim mMessage As Message
    Dim mErrorMessage As String
    Dim mTerminalIPAddress As String
    Dim mTerminalManager As ITerminalManager

    Public Sub New(ByVal message As Message, ByVal terminalManager As ITerminalManager, ByVal terminalIP As String)

        mMessage = message
        mTerminalManager = terminalManager
        mTerminalIPAddress = terminalIP

    End Sub

    Public Sub ProcessMessage() Implements IMessageProcessor.ProcessMessage
        Dim terminal As ITerminal

        terminal = mTerminalManager.Connect(mTerminalIPAddress, 25000)

        If mTerminalManager.Send(terminal, mMessage.Request, "", 4096, False, True, True, 200) Then
            mMessage.Response = terminal.Client.LastReceived
        Else
            SetErrorMessage()
            mMessage.Response = mErrorMessage
        End If

    End Sub

    Private Sub SetErrorMessage()
        ' Only O, L2, REQINFO and UPDAPP have a failure line; any other type leaves mErrorMessage
        ' Nothing, so Response is set to Nothing.
        Select Case mMessage.MessageType
            Case MessageType.O
                mErrorMessage = "-77,1,,,,,,,,,,,,,,,LOGON UNSUCCESSFUL,,,"
            Case MessageType.L2
                mErrorMessage = "-77,1,,,,,,,,,,,,,,,LOGOFF UNSUCCESSFUL,,,"
            Case MessageType.REQINFO
                mErrorMessage = "-77,1,,,,,,,,,,,,,,,REQINFO UNSUCCESSFUL,,,"
            Case MessageType.UPDAPP
                mErrorMessage = "-77,1,,,,,,,,,,,,,,,UPDATE UNSUCCESSFUL,,,"
        End Select
    End Sub

End Class
