''' <summary>
''' The calls that the monitor makes on the service, at http://localhost:29001/PaymentManagerAPI/.
''' Lists and settings travel as XML strings.
''' </summary>
<ServiceContract()>
Public Interface IClientService

    ''' <summary>
    ''' None of these operations sets IsOneWay, so each one is request-reply. The caller blocks
    ''' until the service answers, even for UpdateSettings, which returns nothing.
    ''' </summary>
    <OperationContract()>
    Function RegisterClient(ByVal ipAddress As String, ByVal portNumber As Integer) As Boolean

    <OperationContract()>
    Function GetPayments() As String

    <OperationContract()>
    Function GetPos() As String

    <OperationContract()>
    Function GetTerminals() As String

    <OperationContract()>
    Function GetSettings() As String

    <OperationContract()>
    Sub UpdateSettings(ByVal newConfiguration As String)

    <OperationContract()>
    Function GetProgressPercentage() As Decimal

    <OperationContract()>
    Function AddSocketPos(ByVal data As String) As Boolean

    <OperationContract()>
    Function AddTextPos(ByVal data As String) As Boolean

    ''' <summary>
    ''' Order matters in both update operations: oldData comes first and newData second, and
    ''' ClientService forwards them in that order.
    ''' </summary>
    <OperationContract()>
    Function UpdateSocketPos(ByVal oldData As String, ByVal newData As String) As Boolean

    <OperationContract()>
    Function UpdateTextPos(ByVal oldData As String, ByVal newData As String) As Boolean

    <OperationContract()>
    Function DeletePos(ByVal ipAddress As String) As Boolean

    ''' <summary>
    ''' Lock, unlock and delete all identify a payment by a Decimal id.
    ''' </summary>
    <OperationContract()>
    Function LockPayment(ByVal paymentId As Decimal) As Boolean

    <OperationContract()>
    Function UnlockPayment(ByVal paymentId As Decimal) As Boolean

    <OperationContract()>
    Function DeletePayment(ByVal paymentId As Decimal) As Boolean

End Interface
