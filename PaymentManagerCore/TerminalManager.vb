Imports PaymentManagerContracts
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml.Serialization


''' <summary>
''' Owns the queue of payments waiting for a terminal and the list of terminals it talks to, and
''' re-raises terminal events to subscribers.
''' </summary>
Public Class TerminalManager
  Implements ITerminalManager


#Region "Properties"


    ' Terminal events

  Public Event TerminalConnected As EventHandler(Of TerminalConnectedEventArgs) Implements ITerminalManager.TerminalConnected
  Public Event TerminalDisconnected As EventHandler(Of TerminalDisconnectedEventArgs) Implements ITerminalManager.TerminalDisconnected

    'Connected termnals
  Private mConnectedTerminals As List (Of Terminal) = New List (Of Terminal)

    ' Payment manager instance
    Private mPaymentManager As PaymentManagerContracts.IPaymentManager

    ' Logger instance
    Private mLogger As PaymentManagerContracts.ILogger

    'The processor status - used to kill the thread on stop
    Private mStatus As Status

    'The worker thread - this is the one sending payments to the terminal
    Private mWorkerThread As Thread


  'Settings
  Private mSettings As ISettings

  ''' <summary>
  ''' The worker always treats item 0 as the head of the queue. GetNextPaymentToSend locks on this
  ''' list object, so other writers must lock on the same object to be excluded.
  ''' </summary>
  Public Property ListOfPaymentsToSend As List (Of PaymentManagerContracts.IPayment) = New List(Of IPayment) Implements ITerminalManager.ListOfPaymentsToSend

    ' Connected terminals
    Public Property ConnectedTerminals As String _
    Implements PaymentManagerContracts.ITerminalManager.ConnectedTerminals
        Get
            ' Serialises the current list to XML on every read. Each caller gets a new snapshot
            ' string.
            Return Utilities.XmlSerializeObject(mConnectedTerminals)
        End Get
        Set(value As String)

        End Set
    End Property

    ' Status
    Private Enum Status
        ''' <summary>
        ''' Started is the first member, so its value is 0. An unset mStatus therefore already reads
        ''' as Started.
        ''' </summary>
        Started
        Stopped
    End Enum


#End Region

#Region "Public methods"

    ' Constructor
    Public Sub New( _
                    logger As PaymentManagerContracts.ILogger, _
                    paymentManager As PaymentManagerContracts.IPaymentManager, _
                    settings As PaymentManagerContracts.ISettings _
                 )
        mLogger = logger
        mPaymentManager = paymentManager
        mSettings = settings
    End Sub

    ' Start the processor
    Public Sub StartManager() Implements ITerminalManager.StartManager
        'Create the manager thread and start work
        mWorkerThread = New Thread(AddressOf Work)
        ' A background thread does not keep the process alive, so the service can exit without
        ' stopping this loop first.
        mWorkerThread.IsBackground = True
        mWorkerThread.Priority = ThreadPriority.Lowest
        mWorkerThread.Start()

        mLogger.WriteLog("Terminal manager started successfully", LogType.diagnostic, 0)

        ' Work may already be looping before this line, because the default value of mStatus is
        ' already Started.
        mStatus = Status.Started

    End Sub


    ' Stop the processor
    Public Sub StopManager() Implements ITerminalManager.StopManager

        ' Setting Stopped only ends Work at its next loop check. A send in progress and the 1
        ' second sleep still finish first.
        Try

            ' Enable the Start button
            mStatus = Status.Stopped


        Catch ex As Exception

        End Try


        ' Check the processor state
        Try

            ' Disconnect from all terminals
            For Each t As ITerminal In mConnectedTerminals
                'Disconnect terminal
                t.DisconnectTerminal()
                'Do not handle status update events for this terminal
                RemoveHandler t.StatusUpdated, AddressOf StatusUpdatedEventHandler
            Next

        Catch ex As Exception

        End Try

        'Clear connected terminals
        mConnectedTerminals.Clear()

        ' mConnectedTerminals is cleared even if disconnecting a terminal threw. The catch above
        ' swallows that exception.
        mLogger.WriteLog("Terminal manager stopped successfully", LogType.diagnostic, 0)

    End Sub

    ' Connect
    Public Function Connect(ipAddress As String, portNumber As Integer) As PaymentManagerContracts.ITerminal Implements PaymentManagerContracts.ITerminalManager.Connect

        'New code - create a terminal socket client
        ' Set the client object
        Dim client As TerminalSocketClient = Nothing

        ' Create a terminal socket client
        Dim socketClient As TerminalSocketClient = Nothing

        ' Always builds a new Terminal and never returns Nothing. The Finally block catches
        ' nothing, so a constructor exception reaches the caller. This terminal is not added to
        ' mConnectedTerminals and raises no manager events.
        Try
            ' Instantiate a terminal socket client object
            socketClient = New TerminalSocketClient(ipAddress, portNumber, mLogger)

            ' Cast to IClient
            client = socketClient

            ' Instantiate a terminal object
            Dim terminal As New Terminal(ipAddress, portNumber, client, mPaymentManager, mLogger, mSettings)

            ' Return
            Return terminal

        Finally

        End Try

    End Function


    ' Send a message
    Public Function Send(terminal As PaymentManagerContracts.ITerminal, message As String) As Boolean Implements PaymentManagerContracts.ITerminalManager.Send

        ' Returns False for a null terminal, a null or empty message, or a failed send. Exceptions
        ' are logged as warnings and also give False.
        Try
            ' Check inputs
            If terminal Is Nothing Then Return False
            If message Is Nothing Then Return False
            If message Is String.Empty Then Return False

            ' Ok, send the message
            If terminal.Client.Send(message, True, False) Then
                Return True
            End If

        Catch ex As Exception

            ' Message
            mLogger.WriteLog("Exception in sending message to terminal : " & ex.Message, LogType.warning, 1)

        End Try

        ' Return False
        Return False

    End Function

    ' Send a message
    Public Function Send(terminal As PaymentManagerContracts.ITerminal, message As String, messageType As String, size As Integer, forceNewSocket As Boolean) As Boolean Implements PaymentManagerContracts.ITerminalManager.Send

        ' Check for nothing
        If terminal IsNot Nothing Then
            ' Cast client to Terminal client
            Dim terminalClient As TerminalSocketClient = TryCast(terminal.Client, TerminalSocketClient)

            ' Send
            If terminalClient IsNot Nothing Then
                ' Only clients that are TerminalSocketClient instances support the typed send. Any
                ' other client type gives False.
                Return terminalClient.Send(message, messageType, size, forceNewSocket)
            End If

            Return False
        End If

        ' Return
        Return False

    End Function

    'Send
    Public Function Send(terminal As PaymentManagerContracts.ITerminal, message As String, messageType As String, size As Integer, forceNewSocket As Boolean, waitForAcknowledgement As Boolean, waitForResponse As Boolean, timeout As Integer) As Boolean Implements PaymentManagerContracts.ITerminalManager.Send

        ' Check for nothing
        If terminal IsNot Nothing Then
            ' Cast client to Terminal client
            Dim terminalClient As TerminalSocketClient = TryCast(terminal.Client, TerminalSocketClient)

            ' Send
            If terminalClient IsNot Nothing Then
                ' Same as above, plus the acknowledgement, response and timeout options are passed
                ' through to the client.
                Return terminalClient.Send(message, messageType, size, forceNewSocket, waitForAcknowledgement, waitForResponse, timeout)
            End If

            Return False
        End If

        ' Return
        Return False

    End Function

#End Region

#Region "Private methods"

  ''' <summary>
  ''' Starts the terminal communication.
  ''' </summary>
  ''' <param name="client">The client.</param>
  Public Sub StartTerminalCommunication (client As ITerminalSocketClient) Implements ITerminalManager.StartTerminalCommunication
    ' A null client is ignored and no terminal is created.
    If client Is Nothing Then
      Return
    End If

    ' The port is fixed at 25000, the same value Work passes to Connect. Change the two together.
    Dim terminal As New Terminal(client.IPAddress,  _
                                 25000, _
                                 client,             _
                                 mPaymentManager,    _
                                 mLogger,            _
                                 mSettings)

    AddToConnectedTerminals (terminal)
  End Sub

  ' Add terminal to the list of connected terminals
  Private Sub AddToConnectedTerminals(t As PaymentManagerContracts.ITerminal)

    ' A terminal whose IP is already listed replaces the old entry. The old entry's handlers are
    ' detached and TerminalDisconnected is raised for that IP before the new one is added.
    t.Status = TerminalStatus.CONNECTED

    'Make sure the terminal is not connected already
    RemoveFromConnectedTerminals (t)

    'We can add the terminal
    AddHandler t.StatusUpdated, AddressOf StatusUpdatedEventHandler
    AddHandler t.TerminalConnected, AddressOf TerminalConnectedHandler
    AddHandler t.TerminalDisconnected, AddressOf TerminalDisconnectedHandler

    ' Entries are keyed by IP, so the list holds at most one terminal per address.
    mConnectedTerminals.Add(t)

  End Sub

    ' Remove a terminal from the list of connected termianls
    Private Sub RemoveFromConnectedTerminals(t As PaymentManagerContracts.ITerminal)
  
        For Each terminal As ITerminal In mConnectedTerminals
            If terminal.IPAddress = t.IPAddress Then

                ' Remove the terminal
                mConnectedTerminals.Remove(terminal)

                ' Do not handle status update events for this terminal
                RemoveHandler terminal.StatusUpdated, AddressOf StatusUpdatedEventHandler
                ' Detaching all three handlers stops a replaced terminal from feeding events into
                ' this manager.
                RemoveHandler terminal.TerminalConnected, AddressOf TerminalConnectedHandler
                RemoveHandler terminal.TerminalDisconnected, AddressOf TerminalDisconnectedHandler

                ' Raise remove terminal event
        RaiseEvent TerminalDisconnected(Me, New TerminalDisconnectedEventArgs With {
              .IPAddress = t.IPAddress
            })

                ' Exit For right after Remove is required. Continuing a For Each over a List that
                ' has just changed throws InvalidOperationException.
                Exit For

            End If
        Next

    End Sub

    ' Fire and Forget: Work method
    Private Sub Work()

        ' Loop through the list of payments and send them
        While mStatus = Status.Started

            'Process any payments in the list that are ready to send
            Dim p As PaymentManagerContracts.IPayment = GetNextPaymentToSend()

            ' Got a payment to send
            If p IsNot Nothing Then

                'If get terminal for payment is successful
                Dim result As String = mPaymentManager.GetTRecordById(p.Id)

                'Connect to the terminal
                Dim t As PaymentManagerContracts.ITerminal = Connect(p.TerminalIP, 25000)

                'Do we have a terminal?
                If t IsNot Nothing Then
                    'Send result to terminal

                    'Update state
                    p.Status = PaymentManagerContracts.PaymentStatus.TO_BE_SENT
                    ' LockedBy holds the terminal IP while the payment is in flight. It is cleared
                    ' on every failure path.
                    p.LockedBy = t.IPAddress
                    p.LockedDateTime = Date.Now

                    ' A payment counts as processed only when this returns True and LastReceived
                    ' is non-empty. Every other outcome returns it to Idle at the back of the
                    ' queue.
                    If Me.Send(t, result, "T", 512, True, True, True, 300000) Then

                        If Not t.Client.LastReceived = "" Then

                            'Send response to POS
                            SendResultToPOS(p, t.Client.LastReceived)
                            ' GetNextPaymentToSend only ever returns item 0, so RemoveAt(0) drops
                            ' p itself.
                            SyncLock ListOfPaymentsToSend
                                ListOfPaymentsToSend.RemoveAt(0)
                            End SyncLock

                            'Update payment status
                            p.Status = PaymentManagerContracts.PaymentStatus.Processed

                        Else

                            ' Reset the status to Idle so another payment can be sent
                            p.Status = PaymentManagerContracts.PaymentStatus.WAITING
                            p.LockedBy = ""
                            p.LockedDateTime = Nothing

                            'If send is not sucessful (i.e. cannot send or cannot get response)
                            'Move the payment to the end of the list
                            SyncLock ListOfPaymentsToSend
                                ListOfPaymentsToSend.RemoveAt(0)
                                ' Moving a failed payment to the back lets others run first. A payment
                                ' whose terminal never answers keeps cycling through the queue.
                                ListOfPaymentsToSend.Add(p)
                            End SyncLock

                        End If

                    Else

                        ' Reset the status to Idle so another payment can be sent
                        p.Status = PaymentManagerContracts.PaymentStatus.WAITING
                        p.LockedBy = ""
                        p.LockedDateTime = Nothing

                        'If send is not sucessful (i.e. cannot send or cannot get response)
                        'Move the payment to the end of the list
                        SyncLock ListOfPaymentsToSend
                            ListOfPaymentsToSend.RemoveAt(0)
                            ListOfPaymentsToSend.Add(p)
                        End SyncLock

                    End If

                Else

                    ' Reset the status to Idle so another payment can be sent
                    p.Status = PaymentManagerContracts.PaymentStatus.WAITING
                    p.LockedBy = ""
                    p.LockedDateTime = Nothing

                    'Failed to send to terminal - connection problems
                    'Move the payment to the end of the list so we will try to send it again
                    SyncLock ListOfPaymentsToSend
                        ListOfPaymentsToSend.RemoveAt(0)
                        ListOfPaymentsToSend.Add(p)
                    End SyncLock
                End If

            End If

            ' To avoid slamming cpu
            Thread.Sleep(1000)

        End While

    End Sub

    'Gets the next payment to send to a terminal
    Private Function GetNextPaymentToSend() As IPayment

        ' Only the head is examined. At most one item is dropped or returned per call, and the
        ' worker sleeps 1 second between calls.
        SyncLock ListOfPaymentsToSend
            If ListOfPaymentsToSend.Count > 0 Then
                ' A head that is not Idle is removed from the queue rather than sent. A requeued
                ' payment stays eligible because every failure path resets it to Idle.
                If ListOfPaymentsToSend(0).Status = PaymentStatus.WAITING Then
                    Return ListOfPaymentsToSend(0)
                Else
                    'Remove this payment from the list
                    ListOfPaymentsToSend.RemoveAt(0)
                End If
            End If
        End SyncLock

        ' Return nothing
        Return Nothing

     End Function

    'Sends result to POS
    Private Sub SendResultToPOS(p As IPayment, result As String)

        ' Get the client type
        ' Check for legacy mode
        Dim client As IClient

        ' Check the mode
        If LegacyMode = False Then

            ' Create a Pos client from the registered pos and message
            client = CreatePosClient(p.Message.Sender)

        Else
            client = p.Message.Sender
        End If

        ' A null client and a failed send are both only logged, and the result is not retried.
        If client IsNot Nothing Then
            If Not SendMessage(result, client) Then
                'Unable to communicate with POS
                mLogger.WriteLog("Can not communicate with POS : ", LogType.diagnostic, 0)
            End If
        Else
            'Unable to communicate with POS
            mLogger.WriteLog("Can not communicate with POS : ", LogType.diagnostic, 0)
        End If

    End Sub


    ''' <summary>
    ''' For socket clients, a new PosSocketClient is built from the sender's address and ports. Text
    ''' clients are reused as they are. Any other type gives Nothing.
    ''' </summary>
    Private Function CreatePosClient(client As PaymentManagerContracts.IClient) As PaymentManagerContracts.IClient
        ' Check client type
        If client.ClientType = ClientType.Socket Then

            ' Cast to socket client
            Dim socketClient As ISocketClient = TryCast(client, ISocketClient)

            ' Instantiate
            Return New PosSocketClient(socketClient.IPAddress, socketClient.IncomingPortNumber, socketClient.DefaultPortNumber, mLogger)
        Else

            ' Cast to text client
            Dim textClient As ITextClient = TryCast(client, ITextClient)

            If textClient IsNot Nothing Then
                ' Reuse textclient, file system
                Return textClient
            Else
                Return Nothing
            End If

        End If
    End Function

    ' Send message
    Private Function SendMessage(message As String, client As PaymentManagerContracts.IClient) As Boolean

        ' Returns True whenever a send call is reached, whatever that call itself reports.
        If message Is Nothing Then Return False
        If message Is String.Empty Then Return False
        If client Is Nothing Then Return False

        ' Check the type of the client. Find out whether we need to communicate with the POS
        ' using sockets or files
        ' Check the client type
        If client.ClientType = PaymentManagerContracts.ClientType.Socket Then

            ' Get the message and send it to the pos
            Dim socketClient As ISocketClient = TryCast(client, ISocketClient)

            ' Send the message
            socketClient.Send(message, True, False)
        Else

            ' Get message and send it to the pos
            Dim socketClient As ITextClient = TryCast(client, ITextClient)

            ' Send the message
            socketClient.Send(message)
        End If

        ' Return 
        Return True

    End Function

    ' Status updated event
    Private Sub StatusUpdatedEventHandler(sender As Object, e As TerminalStatusUpdatedEventArgs)

        ' Cast sender 
        Dim t As PaymentManagerContracts.ITerminal = TryCast(sender, PaymentManagerContracts.ITerminal)

        ' Check sender
        If t Is Nothing Then Return

        ' Loop through connectedTerminals
        For Each terminal As ITerminal In mConnectedTerminals
            ' Terminals are matched by IP. A Disconnected or Disconnecting status removes the
            ' terminal. Any other status is forwarded to monitors as a TerminalConnected event.
            If terminal.IPAddress = t.IPAddress Then

                ' Make sure we are still connected to terminal
                If t.Status = TerminalStatus.DISCONNECTED Or t.Status = TerminalStatus.SHUTDOWN Then

                    ' Remove
                    RemoveFromConnectedTerminals(t)
                    ' Return right away, because RemoveFromConnectedTerminals has just changed the
                    ' list being enumerated.
                    Return

                End If

                ' Forward the event
        RaiseEvent TerminalConnected(sender, New TerminalConnectedEventArgs With {
                        .IPAddress = t.IPAddress,
                        .Operation = t.Operation,
                        .Reference = t.PaymentReference,
                        .WaiterId = t.EmployeeId
                       })

                Return

            End If
        Next

    End Sub

    'Re-raise event
    Private Sub TerminalConnectedHandler(sender As Object, e As TerminalConnectedEventArgs)
    RaiseEvent TerminalConnected(sender, e)
  End Sub

  'Re-raise event
  Private Sub TerminalDisconnectedHandler(sender As Object, e As TerminalDisconnectedEventArgs)

    ' Let's find if the terminal was connected in mConnected Terminals
    For Each t As ITerminalSocketClient In TerminalsAwaitingValidation
      ' Awaiting clients are matched by IP, and only the first match is removed.
      If t.IPAddress = e.IPAddress Then
        TerminalsAwaitingValidation.Remove(t)
        ' Exit For after Remove keeps the For Each from continuing over the changed list.
        Exit For
      End If
        Next


        ' Raised even when no awaiting client matched.
        RaiseEvent TerminalDisconnected(sender, e)
    End Sub

    'Send waiter Id verification response
    Public Sub SendWaiterValidationResponse(message As String, t As ITerminalSocketClient) Implements ITerminalManager.SendWaiterValidationResponse
    If t Is Nothing Then
      Return
    End If

    ' A message for a disconnected client is dropped without a log entry.
    If t.Connected Then
      t.Send(message, False, False)
    End If
  End Sub

  ' List of terminals awaiting validation
  Public Property TerminalsAwaitingValidation As List (Of ITerminalSocketClient) = New List (Of ITerminalSocketClient) Implements ITerminalManager.TerminalsAwaitingValidation

#End Region

End Class
