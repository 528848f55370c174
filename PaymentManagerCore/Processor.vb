' Creates and wires the payment manager's services: settings from the exe configuration, a logger,
' payment, terminal and POS managers, a socket server, and on first load a settings manager and UI
' client. Start runs the payment, POS and terminal managers and then the socket server. Stop halts
' the terminal and POS managers, then the server, and the payment manager last. Incoming
' connections go to the POS manager or the terminal manager depending on their remote address.
Imports System.Threading
Imports LogServiceLibrary
Imports PaymentManagerContracts

Public Class Processor
    Implements IProcessor

    Public Event ProgressPercentageUpdated(percent As Integer)
    Public Event Shutdown()
    Public Event ShutdownGUI() Implements IProcessor.ShutdownGUI

    Dim mLogger As ILogger
    Dim mPosManager As IPOSManager
    Dim mTerminalManager As ITerminalManager
    Dim mPaymentManager As IPaymentManager
    Dim mSettingsManager As ISettingsManager
    Dim mSocketServer As SocketServer
    ''' <summary>
    ''' Shared, so every Processor reads and replaces the same settings; LoadSettings swaps it in
    ''' before LoadEntities hands it to the managers.
    ''' </summary>
    Shared mSettings As PaymentManagerContracts.ISettings

    Public Property UIClient As IUserInterfaceManager Implements IProcessor.UIClient

    Public ReadOnly Property SerializedUIClient As String
        Get
            Return Utilities.XmlSerializeObject(Me.UIClient)
        End Get
    End Property

    ''' <summary>
    ''' Building settings and then entities leaves everything created but idle; Start must be called
    ''' to run the managers and the socket server.
    ''' </summary>
    Public Sub New()
        LoadSettings()
        LoadEntities()
    End Sub

    ''' <summary>
    ''' Stops without closing the GUI, reloads settings and rebuilds the managers while reporting
    ''' 60, 70 and 90 percent with one-second pauses, then starts again. Finally it hands the new
    ''' instances to the existing UIClient, which must already be set.
    ''' </summary>
    Public Sub Restart() Implements IProcessor.Restart
        Me.Stop(False)
        RaiseEvent ProgressPercentageUpdated(60)
        Thread.Sleep(1000)

        LoadSettings()
        RaiseEvent ProgressPercentageUpdated(70)
        Thread.Sleep(1000)

        LoadEntities(True)
        RaiseEvent ProgressPercentageUpdated(90)
        Thread.Sleep(1000)

        Start()

        Me.UIClient.UpdateEntitiesAfterRestart(mPosManager, mTerminalManager, mPaymentManager, mSettingsManager, Me, mLogger)
    End Sub

    Public Sub Start() Implements IProcessor.Start
        mPaymentManager.Start()
        mPosManager.StartManager()
        mTerminalManager.StartManager()
        mSocketServer.StartServer()
    End Sub

    Public Sub [Stop](closeGui As Boolean) Implements IProcessor.Stop
        mTerminalManager.StopManager()
        mPosManager.StopManager()

        ' Handlers are removed from the outgoing instances because LoadEntities subscribes to new
        ' ones; otherwise an old POS manager or server could still raise events into this
        ' processor.
        RemoveHandler mPosManager.Shutdown, AddressOf ShutdownHandler

        mSocketServer.StopServer()

        RemoveHandler mSocketServer.ClientConnected, AddressOf ClientConnectedHandler

        mPaymentManager.Stop()

        If closeGui Then
            RaiseEvent ShutdownGUI()
        End If
    End Sub

    Private Shared Sub LoadSettings()
        mSettings = New Settings(True)
    End Sub

    Private Sub LoadEntities(Optional restart As Boolean = False)
        ' start the logger
        If Not restart Then
            CreateLogger()
        End If

        mLogger.WriteLog("***************** PAYMENT MANAGER STARTUP ****************", 0, LogLevelType.Info)

        Try
            mLogger.WriteLog("Creating new payment manager..", 0, LogLevelType.Info)
            mPaymentManager = New PaymentManager(mLogger)

            mLogger.WriteLog("Creating new terminal manager..", 0, LogLevelType.Info)
            mTerminalManager = New TerminalManager(mLogger, mPaymentManager, mSettings)

            PosId.ResetValue(0)
            PaymentId.ResetValue(0)

            mLogger.WriteLog("Creating new pos manager..", 0, LogLevelType.Info)
            mPosManager = New PosManager(mLogger, mPaymentManager, mTerminalManager, mSettings)
            AddHandler mPosManager.Shutdown, AddressOf ShutdownHandler

            mLogger.WriteLog("Creating new socket server..", 0, LogLevelType.Info)
            mSocketServer = New SocketServer(mSettings.EntryPointSettings.PortNumber, mLogger)
            AddHandler mSocketServer.ClientConnected, AddressOf ClientConnectedHandler

            ' The settings manager and UI client are created only once; on restart the existing
            ' settings manager just receives the new settings object.
            If Not restart Then
                mLogger.WriteLog("Creating new settings manager..", 0, LogLevelType.Info)
                mSettingsManager = New SettingsManager(Me, mSettings)

                mLogger.WriteLog("Creating new UI client", 0, LogLevelType.Info)
                UIClient = New UserInterfaceManager(mPosManager, mTerminalManager, mPaymentManager, mSettingsManager, Me, mLogger)
            Else
                mSettingsManager.Settings = mSettings
            End If
        Catch ex As Exception
            ' The failure is logged and rethrown, so a failed startup surfaces from the
            ' constructor or from Restart.
            mLogger.WriteLog("Payment manager startup failure : " & ex.Message, 3, LogLevelType.Error)
            Throw
        End Try
    End Sub

    Private Sub CreateLogger()
        Try
            mLogger = Nothing

            mLogger = New Logger(New LogManager(), "Dev")

            If mLogger Is Nothing Then
                Throw New ArgumentException("Error in creating Logger")
            End If

            mLogger.WriteLog("Logger created successfully!", 0, LogLevelType.Info)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The remote IP address decides the route: if the POS manager finds a POS for it, a POS client
    ''' is made on that POS's port; anything else is treated as a terminal.
    ''' </summary>
    Private Sub ClientConnectedHandler(sender As Object, e As ClientConnectedEventArgs)
        Dim endpoint = DirectCast(e.Socket.RemoteEndPoint, System.Net.IPEndPoint)

        Dim newClient As ISocketClient = Nothing

        Try
            Dim socketPOS As ISocketPOS = mPosManager.GetPOS(endpoint.Address.ToString())

            If Not socketPOS Is Nothing Then
                newClient = New PosSocketClient(e.Socket, socketPOS.PortNumber, mLogger)
                mPosManager.ConnectToPos(endpoint.Address.ToString(), newClient)
            Else
                newClient = New TerminalSocketClient(e.Socket, mLogger)
                mTerminalManager.StartTerminalCommunication(DirectCast(newClient, ITerminalSocketClient))
            End If
            ' Receiving starts only after the client has been handed to its manager.
            DirectCast(newClient, SocketClient).StartReceiving()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A POS manager shutdown closes the GUI first and then signals Shutdown to this processor's
    ''' listeners.
    ''' </summary>
    Private Sub ShutdownHandler(sender As Object, e As ShutdownEventArgs)
        RaiseEvent ShutdownGUI()
        RaiseEvent Shutdown()
    End Sub
End Class
