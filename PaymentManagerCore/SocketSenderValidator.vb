' Throws a ValidationException with a -26 Invalid Channel response when the two socket clients
' share IP address and incoming port and the list holds any uncancelled message from a terminal.
Imports PaymentManagerContracts

Public Class SocketSenderValidator
    Public Shared Sub ValidateSender(ByVal sender As ISocketClient, ByVal messageSender As ISocketClient, ByVal messages As List(Of IMessage))

        For Each message As IMessage In messages
            If message.Sender.ClientType = ClientType.Terminal AndAlso _
                message.Status <> MessageStatus.CANCELLED AndAlso _
                    sender.IPAddress = messageSender.IPAddress AndAlso _
                        sender.IncomingPortNumber = messageSender.IncomingPortNumber Then

                Throw New ValidationException("-26,1,,,,,,,,,,,,,,,,Invalid Channel,,,")
            End If
        Next

    End Sub

End Class
