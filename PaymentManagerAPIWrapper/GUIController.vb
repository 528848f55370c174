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
        ' A till or settings change restarts the service, which gives each terminal still processing
        ' up to 25 s, so a call waits as long as the service's side does.
        binding.SendTimeout = TimeSpan.FromMinutes(10)
        mClientService = New ChannelFactory(Of IClientService)(binding, New EndpointAddress("http://localhost:29001/PaymentManagerAPI/")).CreateChannel()
    End Sub

    ''' <summary>
    ''' Mono's HttpWebRequest continues a request on the SynchronizationContext of the thread that
    ''' sent it. Sent from the monitor's UI thread, the answer would wait for that thread while it
    ''' waits for the answer, so each call is made without the caller's context, which is restored
    ''' afterwards.
    ''' </summary>
    Private Function CallService(Of T)(ByVal operation As Func(Of IClientService, T)) As T
        Dim context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Try
            Return operation(mClientService)
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(context)
        End Try
    End Function

    Public Function RegisterClient(ByVal ipAddress As String, ByVal portNumber As Integer) As Boolean
        Return CallService(Function(service) service.RegisterClient(ipAddress, portNumber))
    End Function

    Public Function GetPayments() As String
        Return CallService(Function(service) service.GetPayments())
    End Function

    Public Function GetPos() As String
        Return CallService(Function(service) service.GetPos())
    End Function

    Public Function GetTerminals() As String
        Return CallService(Function(service) service.GetTerminals())
    End Function

    Public Function GetSettings() As String
        Return CallService(Function(service) service.GetSettings())
    End Function

    Public Sub UpdateSettings(ByVal newConfiguration As String)
        CallService(Function(service)
                        service.UpdateSettings(newConfiguration)
                        Return True
                    End Function)
    End Sub

    Public Function GetProgressPercentage() As Decimal
        Return CallService(Function(service) service.GetProgressPercentage())
    End Function

    Public Function AddSocketPos(ByVal data As String) As Boolean
        Return CallService(Function(service) service.AddSocketPos(data))
    End Function

    Public Function AddTextPos(ByVal data As String) As Boolean
        Return CallService(Function(service) service.AddTextPos(data))
    End Function

    Public Function UpdateSocketPos(ByVal oldData As String, ByVal newData As String) As Boolean
        Return CallService(Function(service) service.UpdateSocketPos(oldData, newData))
    End Function

    Public Function UpdateTextPos(ByVal oldData As String, ByVal newData As String) As Boolean
        Return CallService(Function(service) service.UpdateTextPos(oldData, newData))
    End Function

    Public Function DeletePos(ByVal ipAddress As String) As Boolean
        Return CallService(Function(service) service.DeletePos(ipAddress))
    End Function

    Public Function LockPayment(ByVal paymentId As Decimal) As Boolean
        Return CallService(Function(service) service.LockPayment(paymentId))
    End Function

    Public Function UnlockPayment(ByVal paymentId As Decimal) As Boolean
        Return CallService(Function(service) service.UnlockPayment(paymentId))
    End Function

    Public Function DeletePayment(ByVal paymentId As Decimal) As Boolean
        Return CallService(Function(service) service.DeletePayment(paymentId))
    End Function

End Class
