' Represents one payment terminal linked to a socket client. It subscribes to the client's
' MessageReceived and ClientDisconnected events and passes each message to a
' TerminalMessageProcessor, which gets this terminal, the payment manager and the settings.
' Changes to Status are reported as events, and a client disconnect moves the terminal to
' DISCONNECTED and drops the client. Each received message is acknowledged, after which Client is
' replaced with a new TerminalSocketClient before processing begins.
Imports System.Threading
Imports System.Net.Sockets
Imports PaymentManagerContracts
Imports LogServiceLibrary
Public Class Terminal
    Implements ITerminal, ISender

    Public Event StatusUpdated As EventHandler(Of TerminalStatusUpdatedEventArgs) Implements ITerminal.StatusUpdated
    Public Event TerminalConnected As EventHandler(Of TerminalConnectedEventArgs) Implements ITerminal.TerminalConnected
    Public Event TerminalDisconnected As EventHandler(Of TerminalDisconnectedEventArgs) Implements ITerminal.TerminalDisconnected

    Private mClient As ITerminalSocketClient
    Private mPaymentManager As IPaymentManager
    Private mLogger As ILogger
    Private mStatus As TerminalStatus
    Private mTerminalMessageProcessor As ITerminalChannel
    Private mSettings As PaymentManagerContracts.ISettings

    Public Property IPAddress As String Implements ITerminal.IPAddress
    Public Property PortNumber As Integer Implements ITerminal.PortNumber

    ''' <summary>
    ''' Every assignment raises an event, even when the value does not change. DISCONNECTED raises
    ''' TerminalDisconnected instead of StatusUpdated, and every other status raises StatusUpdated.
    ''' </summary>
    Public Property Status As TerminalStatus Implements PaymentManagerContracts.ITerminal.Status
        Get
            Return mStatus
        End Get
        Set(ByVal value As TerminalStatus)
            mStatus = value
            If mStatus = TerminalStatus.DISCONNECTED Then
                RaiseEvent TerminalDisconnected(Me, New TerminalDisconnectedEventArgs With {.IPAddress = Me.IPAddress})
            Else
                RaiseEvent StatusUpdated(Me, New TerminalStatusUpdatedEventArgs With {.Status = mStatus})
            End If
        End Set
    End Property

    Public Property TerminalNumber As String Implements PaymentManagerContracts.ITerminal.TerminalNumber

    Public Property Client As ITerminalSocketClient Implements PaymentManagerContracts.ITerminal.Client
        Get
            Return mClient
        End Get
        Set(ByVal value As ITerminalSocketClient)
            mClient = value
        End Set
    End Property

    Public Property [Operation] As TerminalOperation Implements PaymentManagerContracts.ITerminal.Operation
    Public Property PaymentReference As String Implements PaymentManagerContracts.ITerminal.PaymentReference
    Public Property EmployeeId As String Implements ISender.EmployeeId, ITerminal.EmployeeId
    Public Property SenderType As SenderType Implements ISender.SenderType

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The IP address, port and client are checked in that order, and the first failure is logged
    ''' and thrown as ArgumentException. The client must also cast to ITerminalSocketClient, or the
    ''' CType throws. The processor is created last so that it receives the fully set up terminal.
    ''' </summary>
    Public Sub New(ByVal ip As String, ByVal port As Integer, ByVal client As IClient, ByVal paymentManager As IPaymentManager, ByVal logger As ILogger, ByVal settings As PaymentManagerContracts.ISettings)
        mLogger = logger
        If SharedValidators.ValidateIPAddress(ip) Then
            If SharedValidators.ValidatePortNumber(port) Then
                If SharedValidators.ValidateNull(client) Then
                    Me.IPAddress = ip
                    Me.PortNumber = port
                    mClient = CType(client, ITerminalSocketClient)
                    mPaymentManager = paymentManager
                    mSettings = settings
                    AddHandler mClient.MessageReceived, AddressOf MessageReceivedEventHandler
                    AddHandler mClient.ClientDisconnected, AddressOf ClientDisconnectedEventHandler
                Else
                    mLogger.WriteLog("Invalid client object", LogType.Error, LogLevelType.Minimum)
                    Throw New ArgumentException("Invalid client object")
                End If
            Else
                mLogger.WriteLog("Invalid port number", LogType.Error, LogLevelType.Minimum)
                Throw New ArgumentException("Invalid port number")
            End If
        Else
            mLogger.WriteLog("Invalid IP address", LogType.Error, LogLevelType.Minimum)
            Throw New ArgumentException("Invalid IP address")
        End If
        mTerminalMessageProcessor = New TerminalMessageProcessor(mLogger, Me, mPaymentManager, mSettings)
    End Sub

    ''' <summary>
    ''' IP and port are copied from the client without checks, and a null client throws without
    ''' logging. mSettings is never assigned here, so the processor receives Nothing for settings.
    ''' </summary>
    Public Sub New(ByVal client As TerminalSocketClient, ByVal paymentManager As IPaymentManager, ByVal logger As ILogger)
        mLogger = logger
        If SharedValidators.ValidateNull(client) Then
            mClient = client
            Me.IPAddress = client.IPAddress
            Me.PortNumber = client.IncomingPortNumber
            mPaymentManager = paymentManager
            AddHandler mClient.MessageReceived, AddressOf MessageReceivedEventHandler
            AddHandler mClient.ClientDisconnected, AddressOf ClientDisconnectedEventHandler
        Else
            Throw New ArgumentException("Invalid client object")
        End If
        mTerminalMessageProcessor = New TerminalMessageProcessor(mLogger, Me, mPaymentManager, mSettings)
    End Sub

    Public Sub DisconnectTerminal() Implements ITerminal.DisconnectTerminal
        ' This blocks the caller for 5 to 25 seconds. For example, a terminal still PROCESSING
        ' after 20 polls of one second each is forced to CONNECTED and then waits 5 more seconds,
        ' about 25 seconds in all.
        Dim timeout As DateTime = Date.Now.AddSeconds(20)
        While Status = TerminalStatus.PROCESSING And DateTime.Now < timeout
            Thread.Sleep(1000)
        End While
        ' Setting the status raises StatusUpdated with CONNECTED before TerminalDisconnected is
        ' raised explicitly below.
        Me.Status = TerminalStatus.CONNECTED
        Thread.Sleep(5000)
        RaiseEvent TerminalDisconnected(Me, New TerminalDisconnectedEventArgs With {.IPAddress = Me.IPAddress})
        ' Handlers are detached only after TerminalDisconnected has been raised. A client already
        ' gone has had them detached on its disconnect.
        If mClient IsNot Nothing Then
            RemoveHandler mClient.MessageReceived, AddressOf MessageReceivedEventHandler
            RemoveHandler Client.ClientDisconnected, AddressOf ClientDisconnectedEventHandler
        End If
    End Sub


    Private Sub ClientDisconnectedEventHandler(ByVal sender As Object, ByVal e As PaymentManagerContracts.ClientDisconnectedEventArgs)
        ' The setter raises TerminalDisconnected for this status, and StatusUpdated is raised
        ' separately below, so listeners get both events.
        Me.Status = TerminalStatus.DISCONNECTED
        ' The handlers are on the client that raised this, which a message may have replaced.
        RemoveHandler CType(sender, ITerminalSocketClient).MessageReceived, AddressOf MessageReceivedEventHandler
        RemoveHandler CType(sender, ITerminalSocketClient).ClientDisconnected, AddressOf ClientDisconnectedEventHandler
        ' Clearing Client here means later reads of Client and mClient see Nothing until a new
        ' client is assigned.
        Client = Nothing
        RaiseEvent StatusUpdated(Me, New TerminalStatusUpdatedEventArgs With {.Status = TerminalStatus.DISCONNECTED})
    End Sub

    Private Sub MessageReceivedEventHandler(ByVal sender As Object, ByVal e As MessageReceivedEventArgs)
        ' Sends ASCII ACK on the current client without waiting for a reply, then pauses 500 ms
        ' before replacing that client.
        Me.Client.Send(ChrW(6), False, False)
        Thread.Sleep(500)
        ' mClient.IPAddress is read before the assignment, so the new client targets the old
        ' client's address on port 25000. No handlers are attached to the new client here, and the
        ' old client keeps its handlers, which is why the disconnect handler removes them from
        ' sender.
        Me.Client = New TerminalSocketClient(mClient.IPAddress, 25000, mLogger)
        ' The Message keeps the client that actually received the text (sender), not the
        ' replacement.
        Dim message As New Message(e.Message, sender, Nothing)
        ' This returns at once, because the processor handles the message on its own thread.
        mTerminalMessageProcessor.ProcessMessage(message)
    End Sub



End Class
