''' <summary>
''' The service hosts one instance and hands every call to its UserInterfaceManager. Calls may run
''' at the same time (the monitor polls GetProgressPercentage while UpdateSettings runs), though
''' Mono's host answers them one at a time.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class ClientService
    Implements IClientService

    ''' <summary>
    ''' Every operation below uses this property without checking it, so it must be assigned before
    ''' the host takes calls. While it is Nothing, each call throws NullReferenceException. Because
    ''' there is a single instance, one manager object serves every caller, and its own members must
    ''' cope with concurrent calls.
    ''' </summary>
    Public Property UserInterfaceManager As IUserInterfaceManager

    ''' <summary>
    ''' Each method passes its arguments through unchanged and returns the manager's result as is.
    ''' No validation, locking or exception handling happens at this layer, so an exception from the
    ''' manager reaches the caller.
    ''' </summary>
    Public Function RegisterClient(ByVal ipAddress As String, ByVal portNumber As Integer) As Boolean Implements IClientService.RegisterClient
        Return UserInterfaceManager.RegisterClient(ipAddress, portNumber)
    End Function

    Public Function GetPayments() As String Implements IClientService.GetPayments
        Return UserInterfaceManager.GetPayments()
    End Function

    Public Function GetPos() As String Implements IClientService.GetPos
        Return UserInterfaceManager.GetPos()
    End Function

    Public Function GetTerminals() As String Implements IClientService.GetTerminals
        Return UserInterfaceManager.GetTerminals()
    End Function

    Public Function GetSettings() As String Implements IClientService.GetSettings
        Return UserInterfaceManager.GetSettings()
    End Function

    ''' <summary>
    ''' This operation has no return value, so the caller learns of a failed update only through an
    ''' exception raised by the manager.
    ''' </summary>
    Public Sub UpdateSettings(ByVal newConfiguration As String) Implements IClientService.UpdateSettings
        UserInterfaceManager.UpdateSettings(newConfiguration)
    End Sub

    Public Function GetProgressPercentage() As Decimal Implements IClientService.GetProgressPercentage
        Return UserInterfaceManager.GetProgressPercentage()
    End Function

    Public Function AddSocketPos(ByVal data As String) As Boolean Implements IClientService.AddSocketPos
        Return UserInterfaceManager.AddSocketPos(data)
    End Function

    Public Function AddTextPos(ByVal data As String) As Boolean Implements IClientService.AddTextPos
        Return UserInterfaceManager.AddTextPos(data)
    End Function

    Public Function UpdateSocketPos(ByVal oldData As String, ByVal newData As String) As Boolean Implements IClientService.UpdateSocketPos
        Return UserInterfaceManager.UpdateSocketPos(oldData, newData)
    End Function

    Public Function UpdateTextPos(ByVal oldData As String, ByVal newData As String) As Boolean Implements IClientService.UpdateTextPos
        Return UserInterfaceManager.UpdateTextPos(oldData, newData)
    End Function

    ''' <summary>
    ''' Only an address is passed here. For a text till the route Identifier is the wildcard, so
    ''' whether this value matches such a route is decided by the manager.
    ''' </summary>
    Public Function DeletePos(ByVal ipAddress As String) As Boolean Implements IClientService.DeletePos
        Return UserInterfaceManager.DeletePos(ipAddress)
    End Function

    ''' <summary>
    ''' The Decimal payment id is forwarded exactly. Lock, unlock and delete each return the
    ''' manager's Boolean without looking at it.
    ''' </summary>
    Public Function LockPayment(ByVal paymentId As Decimal) As Boolean Implements IClientService.LockPayment
        Return UserInterfaceManager.LockPayment(paymentId)
    End Function

    Public Function UnlockPayment(ByVal paymentId As Decimal) As Boolean Implements IClientService.UnlockPayment
        Return UserInterfaceManager.UnlockPayment(paymentId)
    End Function

    Public Function DeletePayment(ByVal paymentId As Decimal) As Boolean Implements IClientService.DeletePayment
        Return UserInterfaceManager.DeletePayment(paymentId)
    End Function

End Class
