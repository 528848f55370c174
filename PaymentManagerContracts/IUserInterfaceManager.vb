Public Interface IUserInterfaceManager

#Region "Events"


    ''' <summary>
    ''' Log uses a plain string parameter, not the EventHandler pattern, so handlers get no sender.
    ''' </summary>
    Event Log(ByVal logText As String)
#End Region

#Region "Properties"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Iterates through all configurations and creates a list of 
    ''' settings which are changed. If value of a setting changes,
    ''' both values (old and new) with its key are stored in a new instance of 
    ''' the System.Collections.Generic.Dictionary(Of String, String).
    ''' </summary>
    Sub UpdateSettings(ByVal newConfiguration As String)

    ''' <summary>
    ''' Start and Stop declare no return type, so they return Object and callers get no typed
    ''' result.
    ''' </summary>
    Function Start()

    Function [Stop]()

    Function [GetPayments]() As String

    Function [GetTerminals]() As String

    Function [GetSettings]() As String

    Function [GetPos]() As String

    Function RegisterClient(ByVal ipAddress As String, ByVal portNumber As Integer) As Boolean

    Function GetProgressPercentage() As Decimal

    ''' <summary>
    ''' Lock, unlock and delete declare no return type either, so each returns Object.
    ''' </summary>
    Function LockPayment(ByVal paymentId As Decimal)

    Function UnlockPayment(ByVal paymentId As Decimal)

    Function DeletePayment(ByVal paymentId As Decimal)

    ''' <summary>
    ''' Unlike ISettingsManager, these POS methods take no restart flag.
    ''' </summary>
    Function AddSocketPos(ByVal data As String) As Boolean

    Function AddTextPos(ByVal data As String) As Boolean

    Function UpdateSocketPos(ByVal oldData As String, ByVal newData As String) As Boolean

    Function UpdateTextPos(ByVal oldData As String, ByVal newData As String) As Boolean

    Function DeletePos(ByVal ipAddress As String) As Boolean

    ''' <summary>
    ''' All six collaborators arrive in one call, so the whole set of references can be replaced
    ''' together.
    ''' </summary>
    Sub UpdateEntitiesAfterRestart(ByVal posManager As IPOSManager, ByVal terminalManager As ITerminalManager, ByVal paymentManager As IPaymentManager, ByVal settingsManager As ISettingsManager, ByVal processor As IProcessor, ByVal logger As ILogger)

#End Region

End Interface
