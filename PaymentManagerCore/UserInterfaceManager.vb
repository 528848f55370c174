Imports PaymentManagerContracts

''' <summary>
''' Relays payment, terminal, POS, log and shutdown events to every registered monitoring client as
''' one comma-separated text line per event.
''' </summary>
Public Class UserInterfaceManager


  Implements IUserInterfaceManager

  Public Event Log(message As String) Implements IUserInterfaceManager.Log

#Region "Private Members"

  ' Pos manager
  Dim mPosManager As IPOSManager

  ' Terminal manager
  Dim mTerminalManager As ITerminalManager

  'Payment manager
  Dim mPaymentManager As IPaymentManager

  ' Settings
  Dim mSettingsManager As ISettingsManager

  ' Logger
  Dim mLogger As ILogger

  'Processor
  Dim mProcessor As IProcessor

  'List of registered clients
  Dim mRegisteredClients As List(Of GUIClient) = New List (Of GUIClient)

#End Region

  ' Constructor
  Public Sub New()
  End Sub

  ' Constructor
  Public Sub New(
                  posManager As IPOSManager,
                  terminalManager As ITerminalManager,
                  paymentManager As IPaymentManager,
                  settingsManager As ISettingsManager,
                  processor As Processor,
                  logger As ILogger
                  )

    'Set logger - needs to be set first to allow logging of the commands
    mLogger = logger

    'Subscribe LogToClient events from the logger
    AddHandler mLogger.LogToClient, AddressOf LogToClientEventHandler

    'Set pos manager
    mPosManager = posManager

    'Set terminal manager
    mTerminalManager = terminalManager

    'Set payment manager
    mPaymentManager = paymentManager

    'Set settings manager
    mSettingsManager = settingsManager

    'Processor
    mProcessor = processor

    'Subscribe to all events so that we can update the views with all relevant information
    AddHandlers()

  End Sub

  ' Get payments
  Public Function GetPayments() As String Implements IUserInterfaceManager.GetPayments

    ' Get current payments from payment manager
    Return mPaymentManager.CurrentPayments

  End Function


  ' Get terminals
  Public Function GetTerminals() As String Implements IUserInterfaceManager.GetTerminals

    ' Get current terminals from terminal manager
    Return mTerminalManager.ConnectedTerminals

  End Function


  ' Get pos 
  Public Function GetPos() As String Implements IUserInterfaceManager.GetPos

    ' Get current pos from pos manager
    Return mPosManager.CurrentPos

  End Function


  ' Get settings
  Public Function GetSettings() As String Implements IUserInterfaceManager.GetSettings

    ' Get current settings from settings manager
    Return mSettingsManager.GetCurrentSettings()

  End Function


  ' Update settings
  Public Sub UpdateSettings(newConfiguration As String) Implements IUserInterfaceManager.UpdateSettings

    ' Send settings to setting file manager
    mSettingsManager.UpdateSettings(newConfiguration)

  End Sub

  'Register client
  Public Function RegisterClient(ipAddress As String, portNumber As Integer) As Boolean Implements IUserInterfaceManager.RegisterClient

    Try

      'Create a new client and add it to list of clients
      Dim client As GUIClient = New GUIClient(ipAddress, portNumber, portNumber, mLogger)
      ' Registrations are not de-duplicated. Registering the same address twice makes that client
      ' receive each message twice.
      mRegisteredClients.Add(client)

      ' True means only that the client object was created and listed, not that anything was sent
      ' to it.
      Return True
    Catch ex As Exception

      ' Log
      mLogger.WriteLog("Could not register the GUI client : " & ipAddress, PaymentManagerContracts.LogType.diagnostic, 0)

    End Try

    ' Return
    Return False

  End Function

  'Start
  Public Function Start() As Object Implements IUserInterfaceManager.Start
    ' Always returns True, whatever Start does, unless it throws.
    mProcessor.Start()
    Return True
  End Function

  'Stop
  Public Function [Stop]() As Object Implements IUserInterfaceManager.Stop
    mProcessor.Stop(True)
    Return True
  End Function

  'Get Progress Percentage
  Public Function GetProgressPercentage() As Decimal Implements IUserInterfaceManager.GetProgressPercentage
    Return mSettingsManager.GetProgressPercentage()
  End Function

  'Add WinPos
  Public Function AddSocketPos(data As String) As Boolean Implements IUserInterfaceManager.AddSocketPos
    Return mSettingsManager.AddSocketPos(data, True)
  End Function

  'Add TextPos
  Public Function AddTextPos(data As String) As Boolean Implements IUserInterfaceManager.AddTextPos
    Return mSettingsManager.AddTextPos(data, True)
  End Function

  'Delete Pos
  Public Function DeletePos(ipAddress As String) As Boolean Implements IUserInterfaceManager.DeletePos
    Return mSettingsManager.DeletePos(ipAddress, True)
  End Function

  'Update Pos
  Public Function UpdateSocketPos(oldData As String, newData As String) As Boolean Implements IUserInterfaceManager.UpdateSocketPos
    Return mSettingsManager.UpdateSocketPos(oldData, newData)
  End Function

  'Update TextPos
  Public Function UpdateTextPos(oldData As String, newData As String) As Boolean Implements IUserInterfaceManager.UpdateTextPos
    Return mSettingsManager.UpdateTextPos(oldData, newData)
  End Function

  'Delete payment
  Public Function DeletePayment(paymentId As Decimal) As Object Implements IUserInterfaceManager.DeletePayment
    Return mPaymentManager.RemovePayment(paymentId, True)
  End Function

  ' Lock payment
  Public Function LockPayment(paymentId As Decimal) As Object Implements IUserInterfaceManager.LockPayment
    ' Locks made from the monitor are recorded under the fixed name PAYMENT MANAGER, while the
    ' worker records a terminal IP.
    Return mPaymentManager.LockPayment(paymentId, "PAYMENT MANAGER")
  End Function

  ' Unlock payments
  Public Function UnlockPayment(paymentId As Decimal) As Object Implements IUserInterfaceManager.UnlockPayment
    Return mPaymentManager.UnlockPayment(paymentId)
  End Function


  'Update entities - after a stop/restart of services
  Public Sub UpdateEntitiesAfterRestart(posManager As IPOSManager,
                                        terminalManager As ITerminalManager,
                                        paymentManager As IPaymentManager,
                                        settingsManager As ISettingsManager,
                                        processor As IProcessor,
                                        logger As ILogger) Implements IUserInterfaceManager.UpdateEntitiesAfterRestart

    ' Unsubscribe from existing entities
    RemoveHandlers()

    ' Update the entities and re-subscribe
    mPosManager = posManager
    ' RemoveHandlers must run before these fields change, so the handlers come off the old
    ' instances rather than the new ones.
    mTerminalManager = terminalManager
    mPaymentManager = paymentManager
    mSettingsManager = settingsManager
    mProcessor = processor
    ' The LogToClient subscription is made only in the constructor. AddHandlers and RemoveHandlers
    ' do not touch it.
    mLogger = logger

    ' Re-subscribe
    AddHandlers()

  End Sub


#Region "Private Methods"

  'Add handlers - no further errors relating to application not running should be logged
  Private Sub AddHandlers()

    'We want to know when the processor wants to shutdown the GUI (happens on Stop())
    AddHandler mProcessor.ShutdownGUI, AddressOf ShutdownGUIHandler

    'We want to handle all Pos, Payment and Terminal events
    AddHandler mPosManager.PosStatusChanged, AddressOf PosStatusChangedEventHandler
    ' Payments reach clients as PAYMENT,N / PAYMENT,U / PAYMENT,D lines. For example, deleting
    ' payment 42 sends "PAYMENT,D,42". Fields are joined with bare commas, so a comma inside a
    ' reference or name shifts the later columns.
    AddHandler mPaymentManager.NewPayment, AddressOf NewPaymentEventHandler
    AddHandler mPaymentManager.PaymentUpdated, AddressOf PaymentUpdatedEventHandler
    AddHandler mPaymentManager.PaymentDeleted, AddressOf PaymentDeletedEventHandler
    ' Terminals reach clients as TERMINAL,C,ip,waiter,reference,operation or TERMINAL,D,ip.
    ' Terminal status updates also arrive here as TERMINAL,C lines.
    AddHandler mTerminalManager.TerminalConnected, AddressOf TerminalConnectedEventHandler
    AddHandler mTerminalManager.TerminalDisconnected, AddressOf TerminalDisconnectedEventHandler

  End Sub

  'Remove Handlers - no further events should be handled
  Private Sub RemoveHandlers()

    ' Don't handle Pos status changed events
    RemoveHandler mPosManager.PosStatusChanged, AddressOf PosStatusChangedEventHandler

    ' Don't handle new payment added events
    RemoveHandler mPaymentManager.NewPayment, AddressOf NewPaymentEventHandler

    ' Don't handle payment updated events
    RemoveHandler mPaymentManager.PaymentUpdated, AddressOf PaymentUpdatedEventHandler

    ' Don't handle payment deleted events
    RemoveHandler mPaymentManager.PaymentDeleted, AddressOf PaymentDeletedEventHandler

    ' Don't handle terminal status events
    RemoveHandler mTerminalManager.TerminalConnected, AddressOf TerminalConnectedEventHandler
    ' This list must mirror AddHandlers. A handler left attached keeps an old manager sending to
    ' these clients after a restart.
    RemoveHandler mTerminalManager.TerminalDisconnected, AddressOf TerminalDisconnectedEventHandler

    'We want to know when the processor wants to shutdown the GUI (happens on Stop())
    RemoveHandler mProcessor.ShutdownGUI, AddressOf ShutdownGUIHandler

  End Sub


  'New payment event handler
  Private Sub NewPaymentEventHandler(sender As Object, e As NewPaymentEventArgs)

    'Create message
    Dim message As String = "PAYMENT,N," &
                            e.Payment.Id & "," &
                            e.Payment.Reference & "," &
                            e.Payment.Amount & "," &
                            e.Payment.OutstandingBalance & "," &
                            e.Payment.Status & "," &
                            e.Payment.LockedBy & "," &
                            e.Payment.LodgedBy

    ' Send message
    SendMessageToAllClients(message)
  End Sub

  'Payment updated event handler
  Private Sub PaymentUpdatedEventHandler(sender As Object, e As PaymentUpdatedEventArgs)

    'Create message
    Dim message As String = "PAYMENT,U," &
                            e.Payment.Id & "," &
                            e.Payment.OutstandingBalance & "," &
                            e.Payment.LockedBy & "," &
                            e.Payment.Status

    'Send message
    SendMessageToAllClients(message)
  End Sub

  'Payment deleted event handler
  Private Sub PaymentDeletedEventHandler(sender As Object, e As PaymentDeletedEventArgs)

    'Create message
    Dim message As String = "PAYMENT,D," & e.PaymentId.ToString()

    'Send message
    SendMessageToAllClients(message)
  End Sub

  ' Terminal connected event handler
  Private Sub TerminalConnectedEventHandler(sender As Object, e As TerminalConnectedEventArgs)

    'Create message
    Dim message As String = "TERMINAL,C," &
                            e.IPAddress & "," &
                            e.WaiterId & "," &
                            e.Reference & "," &
                            e.Operation

    'Send message
    SendMessageToAllClients(message)
  End Sub

  ' Terminal disconnected event handler
  Private Sub TerminalDisconnectedEventHandler(sender As Object, e As TerminalDisconnectedEventArgs)

    'Create message
    Dim message As String = "TERMINAL,D," & e.IPAddress

    'Send message
    SendMessageToAllClients(message)
  End Sub

  ' Terminal status updated event handler
  Private Sub TerminalStatusUpdatedEventHandler()
  End Sub

  ' Pos status changed event
  Private Sub PosStatusChangedEventHandler(sender As Object, e As POSStatusChangedEventArgs)

    'Create message
    Dim message As String = "POS," & e.POS.Id.ToString() & "," & e.POS.Status.ToString()

    'Send message
    SendMessageToAllClients(message)
  End Sub

  'LogToClient handler - sends LogText to clients
  Private Sub LogToClientEventHandler(sender As Object, e As LogToClientEventArgs)

    'Send text to clients
    SendMessageToAllClients(e.LogText)
  End Sub


  'ShutdownGUI handler that sends SHUTDOWN to clients
  Private Sub ShutdownGUIHandler()
    'Send message
    SendMessageToAllClients("SHUTDOWN")
  End Sub

  ' Send settings change to all clients
  Private Sub SendMessageToAllClients(message As String)

    'Send message to all clients
    For Each c As GUIClient In mRegisteredClients
      ' Each message ends with CRLF so clients can split on line breaks. Clients are sent to in
      ' registration order. An exception from one client stops the remaining sends and reaches the
      ' code that raised the event.
      c.Send(message & vbCrLf, False, False)
    Next

  End Sub

#End Region

End Class
