' Abstract TCP client base that either dials out to IPAddress on DefaultPortNumber or wraps a
' socket that is already connected, then exchanges UTF-8 text over it. Sends are synchronous.
' Receiving is an asynchronous chain: StartReceive decodes each read, raises MessageReceived and
' re-arms BeginReceive on the shared buffer until the peer closes or an error occurs, when
' ClientDisconnected is raised instead. The socket, buffer and logger are shared by the send
' paths, the receive callback and Dispose, and derived classes reach them through protected
' properties. For a wrapped socket, handlers should be attached before StartReceiving is called.
Option Strict On
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports PaymentManagerContracts
Imports LogServiceLibrary

Public MustInherit Class SocketClient
    Implements ISocketClient
    Implements IDisposable
    Implements IClient

    Public Event MessageReceived As EventHandler(Of MessageReceivedEventArgs) Implements IClient.MessageReceived

    Public Event ClientDisconnected As EventHandler(Of PaymentManagerContracts.ClientDisconnectedEventArgs) Implements ISocketClient.ClientDisconnected

    Private mLogger As ILogger

    Private mSocket As Socket
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds 4097 bytes while every BeginReceive asks for at
    ''' most 4096; StartReceive swaps in a fresh array after each message.
    ''' </summary>
    Private mBuffer As Byte() = New Byte(4096) {}
#Region "Properties"

    Public MustOverride ReadOnly Property ClientType As ClientType Implements IClient.ClientType

    Protected Property Logger() As ILogger
        Get
            Return mLogger
        End Get
        Set(ByVal value As ILogger)
            mLogger = value
        End Set
    End Property


    Public Sub New()

    End Sub


    Protected Property Socket() As Socket
        Get
            Return mSocket
        End Get
        Set(ByVal value As Socket)
            mSocket = value
        End Set
    End Property

    Protected Property Buffer() As Byte()
        Get
            Return mBuffer
        End Get
        Set(ByVal value As Byte())
            mBuffer = value
        End Set
    End Property


    ''' <summary>
    ''' Returns False rather than throwing when no socket has been created yet.
    ''' </summary>
    Public ReadOnly Property Connected() As Boolean Implements ISocketClient.Connected
        Get
            Return mSocket IsNot Nothing AndAlso mSocket.Connected
        End Get
    End Property

    Public Property LastReceived() As String Implements ISocketClient.LastReceived

    Public Property LastSent() As String Implements ISocketClient.LastSent

    Public Property IPAddress() As String Implements ISocketClient.IPAddress

    Public Property IncomingPortNumber() As Integer Implements ISocketClient.IncomingPortNumber

    Public Property DefaultPortNumber() As Integer Implements ISocketClient.DefaultPortNumber


#End Region
#Region "Constructors"

    ''' <summary>
    ''' Outgoing form: no socket is created here, and Connect builds one on the first Send.
    ''' </summary>
    Public Sub New(ByVal ip As String, ByVal incomingPortNumber As Integer, ByVal defaultPortNumber As Integer, ByVal logger As ILogger)

        Me.IPAddress = ip
        Me.IncomingPortNumber = incomingPortNumber
        Me.mLogger = logger
        Me.DefaultPortNumber = defaultPortNumber
    End Sub
    ''' <summary>
    ''' Wraps an already-connected socket; with a Nothing socket no field is set, not even the
    ''' logger.
    ''' </summary>
    Public Sub New(ByVal socket As Socket, ByVal defaultPortNumber As Integer, ByVal logger As ILogger)

        If socket IsNot Nothing Then
            mSocket = socket
            Me.mLogger = logger


            Dim remoteEndPoint As String = socket.RemoteEndPoint.ToString

            Dim index = remoteEndPoint.IndexOf(":", StringComparison.Ordinal)
            If index > -1 Then
                Me.IPAddress = remoteEndPoint.Substring(0, index)
                Me.IncomingPortNumber = CInt(remoteEndPoint.Substring(index + 1))

                Me.DefaultPortNumber = defaultPortNumber
            End If

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Starts receiving on an accepted socket, once its handlers are attached. StartReceive
    ''' re-arms itself after each read.
    ''' </summary>
    Public Sub StartReceiving()
        mSocket.BeginReceive(mBuffer, 0, 4096, SocketFlags.None, _
                                     New AsyncCallback(AddressOf StartReceive), Nothing)
    End Sub


    ''' <summary>
    ''' Reuses a connected socket unless forceNewSocket is set. A socket is created when none
    ''' exists, when the old one is no longer connected, or when one is forced. The connection goes
    ''' to DefaultPortNumber, not IncomingPortNumber. Any failure, including an unparsable
    ''' IPAddress, returns False instead of throwing.
    ''' </summary>
    Protected Function Connect(Optional ByVal forceNewSocket As Boolean = False) As Boolean
        Try
            If Not forceNewSocket AndAlso (mSocket IsNot Nothing AndAlso mSocket.Connected) Then
                Return True
            Else

                If mSocket Is Nothing OrElse Not mSocket.Connected OrElse forceNewSocket Then
                    ' The new socket is IPv4 TCP, so IPAddress must parse to an IPv4 address or
                    ' the Connect below throws and the function returns False.
                    mSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
                End If

                Dim endPoint As New IPEndPoint(System.Net.IPAddress.Parse(Me.IPAddress), Me.DefaultPortNumber)
                mSocket.Connect(endPoint)
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overridable Function Send(ByVal message As String, ByVal receive As Boolean, ByVal forceNewSocket As Boolean) As Boolean Implements ISocketClient.Send
        Try
            ' Up to three attempts, each going through Connect; the first one that connects sends
            ' and returns, so a reachable peer costs one attempt. With forceNewSocket True every
            ' attempt opens a new socket, and after three failed connects the method returns False
            ' without logging.
            For attempt = 1 To 3

                If Connect(forceNewSocket) Then


                    mLogger.WriteLog("TX : " & Me.Socket.RemoteEndPoint.ToString() & " - " & message, 0, LogLevelType.Normal)
                    ' Sent synchronously as UTF-8; an exception here leaves the loop and is logged
                    ' rather than retried.
                    mSocket.Send(Encoding.UTF8.GetBytes(message))

                    Me.LastSent = message
                    ' With receive True a read chain starts through StartReceive, so any reply
                    ' arrives later through MessageReceived, not as the return value.
                    If receive Then mSocket.BeginReceive(mBuffer, 0, 4096, SocketFlags.None, _
                                                       New AsyncCallback(AddressOf StartReceive), Nothing)
                    Return True
                End If

            Next

            Return False
        Catch ex As Exception
            mLogger.WriteLog(ex.Message, 1, LogLevelType.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Byte overload: a single attempt that reuses a connected socket, and it returns False on
    ''' failure without logging; LastSent holds the bytes decoded as UTF-8.
    ''' </summary>
    Public Function Send(ByVal data As Byte(), ByVal receive As Boolean) As Boolean
        Try
            If Connect() Then


                mLogger.WriteLog("TX : " & Me.Socket.RemoteEndPoint.ToString() & " - " & Encoding.UTF8.GetString(data), 0, LogLevelType.Normal)
                mSocket.Send(data)

                Me.LastSent = Encoding.UTF8.GetString(data)
            Else
                Return False
            End If

            If receive Then mSocket.BeginReceive(mBuffer, 0, 4096, SocketFlags.None, _
                                                    New AsyncCallback(AddressOf StartReceive), Nothing)
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Sub Disconnect() Implements ISocketClient.Disconnect

        If mSocket IsNot Nothing Then
            ' Closing completes the pending read, and StartReceive then finds the socket
            ' disconnected and raises ClientDisconnected.
            mSocket.Close()

        End If
    End Sub

    Protected Overridable Sub StartReceive(ByVal ar As IAsyncResult)
        Dim message As String = String.Empty
        Try
            ' Without a socket there is no chain to continue, and no event is raised.
            If Socket Is Nothing Then Return

            If Not Socket.Connected Then
                OnClientDisconnected(New PaymentManagerContracts.ClientDisconnectedEventArgs() With {.Client = Me})
                Return
            End If

            ' A read of zero bytes means the peer has shut down its side of the connection.
            Dim numberOfBytesRead = Socket.EndReceive(ar)
            If numberOfBytesRead = 0 Then
                OnClientDisconnected(New PaymentManagerContracts.ClientDisconnectedEventArgs() With {.Client = Me})
                Return
            End If
            ' A one-byte read is neither decoded nor raised, but the chain is still re-armed
            ' below.
            If numberOfBytesRead > 1 Then

                Dim readBuffer As Byte() = New Byte(numberOfBytesRead) {}

                readBuffer = Me.Buffer

                ' Each read becomes one message, so text split across several reads arrives as
                ' several MessageReceived events.
                message += Encoding.UTF8.GetString(readBuffer, 0, numberOfBytesRead)

                Me.Logger.WriteLog("RX : " & Me.Socket.RemoteEndPoint.ToString() & " - " & message, 0, LogLevelType.Normal)

                Me.LastReceived = message


                If message IsNot Nothing AndAlso message IsNot String.Empty Then

                    ' Handlers run on the completion thread before the next read is armed, so a
                    ' slow handler delays receiving.
                    OnMessageReceived(New MessageReceivedEventArgs() With {.Client = Me, .Message = message})
                End If
                readBuffer = Nothing


                ' The next read goes into a new array rather than the one just decoded.
                Me.Buffer = New Byte(4096) {}

            End If

            If Not Socket.Connected Then
                OnClientDisconnected(New PaymentManagerContracts.ClientDisconnectedEventArgs() With {.Client = Me})
                Return
            End If

            Socket.BeginReceive(Me.Buffer, 0, 4096, SocketFlags.None, _
                                               New AsyncCallback(AddressOf StartReceive), Nothing)
        Catch ex As Exception
            ' Any failure ends the chain and is reported as a disconnect, because nothing above
            ' this callback could catch a rethrow.
            OnClientDisconnected(New PaymentManagerContracts.ClientDisconnectedEventArgs() With {.Client = Me})
        End Try
    End Sub

    Protected Overridable Sub OnClientDisconnected(ByVal e As PaymentManagerContracts.ClientDisconnectedEventArgs)
        RaiseEvent ClientDisconnected(Me, e)
    End Sub

    Protected Overridable Sub OnMessageReceived(ByVal e As MessageReceivedEventArgs)
        RaiseEvent MessageReceived(Me, e)
    End Sub


#Region "Dispose"


    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes repeated calls no-ops; a SocketException while disposing the socket
        ' is ignored.
        If Not Me.disposedValue Then
            If disposing Then
                Try
                    If mSocket IsNot Nothing Then mSocket.Dispose()

                Catch ex As SocketException

                End Try
            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region
End Class
