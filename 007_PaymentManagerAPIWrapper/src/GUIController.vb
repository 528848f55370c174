''' <summary>
''' The monitor's client of the payment manager service's API. Each call goes to the service at
''' http://localhost:29001/PaymentManagerAPI/; when the service is not there the call throws.
''' </summary>
Public Class GUIController

    Private mClientService As IClientService

    Public Sub New()
        ' The XML strings of the tills, payments and settings are larger than the default quotas.
        Dim binding As New BasicHttpBinding()
        binding.MaxReceivedMessageSize = 10485760
        binding.MaxBufferSize = 10485760
        binding.ReaderQuotas.MaxStringContentLength = 10485760
        binding.ReaderQuotas.MaxArrayLength = 10485760
        mClientService = New ChannelFactory(Of IClientService)(binding, New EndpointAddress("http://localhost:29001/PaymentManagerAPI/")).CreateChannel()
    End Sub

    Public Function RegisterClient(ByVal ipAddress As String, ByVal portNumber As Integer) As Boolean
        Return mClientService.RegisterClient(ipAddress, portNumber)
    End Function

    Public Function GetPayments() As String
        Return mClientService.GetPayments()
    End Function

    Public Function GetPos() As String
        Return mClientService.GetPos()
    End Function

    Public Function GetTerminals() As String
        Return mClientService.GetTerminals()
    End Function

    Public Function GetSettings() As String
        Return mClientService.GetSettings()
    End Function

    Public Sub UpdateSettings(ByVal newConfiguration As String)
        mClientService.UpdateSettings(newConfiguration)
    End Sub

    Public Function GetProgressPercentage() As Decimal
        Return mClientService.GetProgressPercentage()
    End Function

    Public Function AddSocketPos(ByVal data As String) As Boolean
        Return mClientService.AddSocketPos(data)
    End Function

    Public Function AddTextPos(ByVal data As String) As Boolean
        Return mClientService.AddTextPos(data)
    End Function

    Public Function UpdateSocketPos(ByVal oldData As String, ByVal newData As String) As Boolean
        Return mClientService.UpdateSocketPos(oldData, newData)
    End Function

    Public Function UpdateTextPos(ByVal oldData As String, ByVal newData As String) As Boolean
        Return mClientService.UpdateTextPos(oldData, newData)
    End Function

    Public Function DeletePos(ByVal ipAddress As String) As Boolean
        Return mClientService.DeletePos(ipAddress)
    End Function

    Public Function LockPayment(ByVal paymentId As Decimal) As Boolean
        Return mClientService.LockPayment(paymentId)
    End Function

    Public Function UnlockPayment(ByVal paymentId As Decimal) As Boolean
        Return mClientService.UnlockPayment(paymentId)
    End Function

    Public Function DeletePayment(ByVal paymentId As Decimal) As Boolean
        Return mClientService.DeletePayment(paymentId)
    End Function

End Class
