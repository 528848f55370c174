' Accepts TCP connections, wraps each accepted socket in a SocketClient kept in a collection that
' is locked on itself, and closes clients that stay idle past their own timeout. StartServer binds
' the listener, then starts a self-renewing asynchronous accept loop and a background thread that
' scans the clients about once a second. The mBlnClosing flag, cleared by StartServer and set by
' StopServer, ends both. Settings come from the caller or from the LogWriterConfig group of the
' executable's configuration.
Imports System.Threading
Imports System.Net.Sockets
Imports System.Net
Imports System.Collections.ObjectModel

Public Class SocketServer

#Region " Private Members "

    Private mListener As TcpListener
    ''' <summary>
    ''' Shared across threads: the accept callback stops renewing, and the timeout thread stops
    ''' looping, once this is true.
    ''' </summary>
    Private mBlnClosing As Boolean
    Private mThdTimeout As Thread
    Private mSettings As SocketSettings
    ''' <summary>
    ''' Every add, remove and scan locks this collection object itself, whether from the accept
    ''' callback, the timeout thread or the Disconnected handler.
    ''' </summary>
    Private mClients As Collection(Of SocketClient)

#End Region

#Region " Public Properties "

    Public Property Settings() As SocketSettings
        Get
            Return Me.mSettings
        End Get
        Set(ByVal value As SocketSettings)
            Me.mSettings = value
        End Set
    End Property

    Public ReadOnly Property Clients() As Collection(Of SocketClient)
        Get
            Return Me.mClients
        End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Throws ArgumentException when settings is Nothing, or when SSL is enabled without a
    ''' certificate.
    ''' </summary>
    Public Sub New(ByVal settings As SocketSettings)
        Me.mClients = New Collection(Of SocketClient)
        If settings IsNot Nothing Then
            Me.mSettings = settings
        Else
            Throw New ArgumentException("Invalid socket settings")
        End If
        If (Me.Settings.SSLEnabled AndAlso Me.Settings.SSLCert Is Nothing) Then
            Throw New ArgumentException("SSL enabled but no certificate supplied")
        End If
    End Sub

    Public Sub New()
        Me.mClients = New Collection(Of SocketClient)
        Try
            LoadSettings()
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region " Public Methods "

    Public Sub StartServer()
        Try

            ' Stopping any earlier listener first lets StartServer be called again to rebind after
            ' a stop.
            DisposeListener()

            If (Me.Settings.IPAddress = "*") Then
                Me.mListener = New TcpListener(Net.IPAddress.Any, Me.Settings.Port)
            Else
                Me.mListener = New TcpListener(Net.IPAddress.Parse(Me.Settings.IPAddress), Me.Settings.Port)
            End If
            'Start listening and accepting incoming socket connections
            Me.mBlnClosing = False
            Me.mListener.Start()
            ' Start must come before the first accept; only one accept is outstanding at a time,
            ' and Listener_AcceptSocket posts the next.
            Me.mListener.BeginAcceptSocket(New AsyncCallback(AddressOf Listener_AcceptSocket), Nothing)

            Me.StartCheckForTimeout()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Flags closing, waits for the timeout thread, then stops the listener; connected clients stay
    ''' open unless DisconnectAllClients is also called.
    ''' </summary>
    Public Sub StopServer()
        Me.mBlnClosing = True

        Try
            If Me.mThdTimeout IsNot Nothing Then
                Me.mThdTimeout.Join(5000)
            End If
        Catch ex As Exception
            'Eat the exception
        End Try

        'Dispose our listener
        Me.DisposeListener()

        RaiseEvent Stopped(Me, Nothing)
    End Sub

    Public Sub DisconnectAllClients()
        Try
            If Me.mClients IsNot Nothing Then
                If (Me.mClients.Count > 0) Then
                    'Iterate backwards - when clients disconnect they will remove themselves
                    'from the collection
                    SyncLock (Me.mClients)
                        ' SyncLock is reentrant, so a Disconnected handler that runs on this
                        ' thread during Close can still take the same lock to remove the client.
                        For intClient As Integer = Me.mClients.Count - 1 To 0 Step -1
                            Me.Clients(intClient).Close()
                        Next
                    End SyncLock
                End If
            End If
        Catch ex As Exception
            'Eat the exception
        End Try
    End Sub

#End Region

#Region " Private Methods "

    Private Sub LoadSettings()
        Try

            Dim config As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
            Dim settingsSection As SocketSettings = DirectCast(config.SectionGroups("LogWriterConfig").Sections("SocketSettings"), SocketSettings)

            If settingsSection Is Nothing Then
                Throw New ArgumentException("Failed to read SocketServer setting from config")
            End If

            Me.Settings = settingsSection

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub Listener_AcceptSocket(ByVal ar As IAsyncResult)
        Dim acceptedSocket As Socket = Nothing
        Try
            ' Stopping the listener completes the pending accept, and this flag makes that last
            ' callback skip EndAcceptSocket and not post another accept.
            If Not Me.mBlnClosing Then
                'Accept incoming socket and create a SocketClient object
                acceptedSocket = Me.mListener.EndAcceptSocket(ar)
                Dim clnt As New SocketClient(acceptedSocket, Settings)

                ' The handler is attached before the client is listed or starts receiving, so any
                ' later Disconnected reaches code that removes it.
                AddHandler clnt.Disconnected, AddressOf SocketClient_Disconnected

                'Add the client to our collection
                SyncLock (Me.mClients)
                    Me.mClients.Add(clnt)
                End SyncLock

                'Raise the connected event
                Dim evntArgs As New ClientDisconnectedEventArgs()
                evntArgs.Client = clnt
                RaiseEvent ClientConnected(Me, evntArgs)

                'Start reading from the socket
                clnt.StartReceive()
            End If
        Catch ex As Exception
            If acceptedSocket IsNot Nothing Then
                acceptedSocket.Close()
            End If
        Finally
            ' Renewing in Finally keeps one failed accept from ending the loop; once closing, no
            ' new accept is posted.
            If Not Me.mBlnClosing Then
                Me.mListener.BeginAcceptSocket(New AsyncCallback(AddressOf Listener_AcceptSocket), Nothing)
            End If
        End Try
    End Sub

    Private Sub StartCheckForTimeout()

        Me.mThdTimeout = New Thread(AddressOf CheckForTimeout)
        Me.mThdTimeout.IsBackground = True
        Me.mThdTimeout.Name = "CheckForTimeout"

        Me.mThdTimeout.Start()

        RaiseEvent Started(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Each pass walks the collection backwards under its lock, because closed clients are removed
    ''' from it. A client times out when LastActivity is earlier than now minus its own IdleTimeout.
    ''' For example, with a five-minute IdleTimeout at 12:10:00 the cutoff is 12:05:00, so 12:04:59
    ''' times out and 12:05:00 does not.
    ''' </summary>
    Private Sub CheckForTimeout()
        Try
            While (Not Me.mBlnClosing)

                If (Me.mClients.Count > 0) Then
                    SyncLock (Me.Clients)

                        For intClient As Integer = Me.Clients.Count - 1 To 0 Step -1

                            If (Me.Clients(intClient).LastActivity < DateTime.Now.Subtract(Me.Clients(intClient).Settings.IdleTimeout)) Then
                                'Client has timed out
                                Dim evntArgs As New ClientTimeoutEventArgs()
                                evntArgs.Client = Me.Clients(intClient)
                                RaiseEvent ClientTimeout(Me, evntArgs)
                                Me.Clients(intClient).Close()
                            End If

                        Next
                    End SyncLock
                End If

                ' This pause sets both how late a timeout can be detected and how quickly the
                ' thread notices StopServer.
                Thread.Sleep(1000)

            End While
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub DisposeListener()
        If Me.mListener IsNot Nothing Then
            Me.mListener.Stop()
            Me.mListener = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Removes the sender under the lock, then raises ClientDisconnected outside it; a sender that
    ''' is not a SocketClient is ignored, and subscriber exceptions are swallowed.
    ''' </summary>
    Private Sub SocketClient_Disconnected(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim client As SocketClient = TryCast(sender, SocketClient)
            If client IsNot Nothing Then
                SyncLock (Me.Clients)
                    'Remove the client from the list of connected clients
                    Me.Clients.Remove(client)
                End SyncLock

                'Notify interested parties
                RaiseEvent ClientDisconnected(Me, New ClientDisconnectedEventArgs With {.Client = client})
            End If
        Catch ex As Exception
            'Eat the exception
        End Try
    End Sub

#End Region

#Region " Public Events "

    Public Event ClientConnected As EventHandler
    Public Event ClientDisconnected As EventHandler(Of ClientDisconnectedEventArgs)
    Public Event ClientTimeout As EventHandler
    Public Event Started As EventHandler
    Public Event Stopped As EventHandler

#End Region

End Class
