Imports PaymentManagerContracts

Public Class TextSenderValidator

    ''' <summary>
    ''' validates the sender if he is sending text on correct channel from the pms
    ''' </summary>
    Public Shared Sub ValidateSender(ByVal sender As ITextClient, ByVal messageSender As ITextClient, ByVal messages As List(Of IMessage))
        ' Throws on the first non-in-progress text message when both clients share an input file.
        ' The file test ignores the loop message, and an empty list never throws.
        For Each message As IMessage In messages
            If message.Sender.ClientType = ClientType.Text AndAlso Not (message.Status = MessageStatus.VALIDATED) AndAlso sender.InputFileName = messageSender.InputFileName Then
                ' means it is a reply from the same inputfile from which message was sent that is being processed at the moment
                Throw New ValidationException("-26,1,,,,,,,,,,,,,,,,Invalid Channel,,,")
            End If
        Next


    End Sub

End Class
