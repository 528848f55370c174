' Wraps one accepted socket connection. It can upgrade the connection to SSL as the server side,
' then reads from it asynchronously into a 4096-byte buffer. Each read raises DataReceived with
' the raw bytes. When a terminator is configured, each read also raises MsgReceived for every
' complete message and carries partial messages over to the next read. A read error, a zero-length
' read or an oversized message ends in Disconnect, which closes the connection and raises
' Disconnected. Send writes to the same stream and, like Receive, updates LastActivity.
Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Timers

Public Class SocketClient

    Private mSocket As Socket
    Private mStream As Stream
    Private mReceiveBuffer(4095) As Byte

    ''' <summary>
    ''' Set by the first Close; it keeps later Close calls from repeating the shutdown and stops the
    ''' receive loop from starting another read.
    ''' </summary>
    Private mblnClosing As Boolean
    Private mSettings As SocketSettings
    ''' <summary>
    ''' Bytes of the message being assembled, kept across reads until the terminator arrives.
    ''' </summary>
    Private malData As New ArrayList

    Public Event Disconnected As EventHandler
    Public Event DataReceived As EventHandler(Of DataReceivedEventArgs)
    Public Event MsgReceived As EventHandler(Of MsgReceivedEventArgs)

    Private mLastActivity As Date = Date.Now
    Public ReadOnly Property LastActivity() As Date
        Get
            Return mLastActivity
        End Get
    End Property

    Private mIPAddress As String
    Public ReadOnly Property IPAddress() As String
        Get
            Return mIPAddress
        End Get
    End Property

    Private mGUID As Guid = Guid.NewGuid
    Public ReadOnly Property GUID() As Guid
        Get
            Return mGUID
        End Get
    End Property

    ''' <summary>
    ''' When SSL is enabled, the handshake runs here and blocks until it completes or fails.
    ''' </summary>
    Public Sub New(ByVal socket As Socket, ByVal settings As SocketSettings)
        Try
            If Not socket Is Nothing Then
                mSocket = socket
            Else
                Throw New ArgumentException("Invalid socket")
            End If
            If Not settings Is Nothing Then
                mSettings = settings
            Else
                Throw New ArgumentException("Invalid socket settings")
            End If
            SetStream()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub StartReceive()

        Try
            If Not mStream Is Nothing Then
                ' Receive is the callback and starts the next read itself, so only one read is
                ' outstanding at a time.
                mStream.BeginRead(mReceiveBuffer, 0, mReceiveBuffer.Length, AddressOf Receive, Nothing)
            End If
        Catch ex As Exception
            Disconnect()
        End Try
    End Sub
    Public Sub Close()
        Try
            If Not mblnClosing Then
                mblnClosing = True
                If Not mStream Is Nothing Then mStream.Close()
                If Not mSocket Is Nothing Then
                    SyncLock mSocket
                        mSocket.Shutdown(SocketShutdown.Both)
                        mSocket.Close()
                        mSocket = Nothing
                    End SyncLock
                End If

            End If

        Catch ex As Exception

        Finally
        End Try

    End Sub

    Public Sub Disconnect()

        Try
            Close()
        Catch ex As Exception

        Finally

            ' Raised in Finally, so listeners hear of the disconnect even if Close fails, and on
            ' every call, not only the first.
            RaiseEvent Disconnected(Me, Nothing)
        End Try
    End Sub

    Public Sub Send(ByVal data As String)
        If data Is Nothing OrElse data Is String.Empty Then Return
        ' Encoding.Default is the system's ANSI code page, so characters outside it may not arrive
        ' intact.
        Dim buffer() As Byte = System.Text.Encoding.Default.GetBytes(data)
        Send(buffer)

    End Sub

    Public Sub Send(ByVal value() As Byte)

        If value Is Nothing Then Return

        If Not mStream Is Nothing Then
            mLastActivity = Date.Now
            mStream.Write(value, 0, value.Length)
        Else
            Throw New IOException("Failed to send data stream disposed")
        End If

    End Sub

    Public Property Settings() As SocketSettings
        Get
            Return mSettings
        End Get
        Set(ByVal value As SocketSettings)
            mSettings = value
        End Set
    End Property

    Private Sub SetStream()
        Try

            If Not mSocket Is Nothing Then
                ' A non-IP endpoint makes this cast fail, which is reported as ArgumentException
                ' below.
                mIPAddress = CType(mSocket.RemoteEndPoint(), IPEndPoint).Address.ToString()
                Dim ns As New NetworkStream(mSocket)
                If mSettings.SSLEnabled Then
                    mStream = SetSSL(ns)
                Else
                    mStream = ns
                End If
                mLastActivity = Date.Now
            End If
        Catch ex1 As InvalidCastException
            Throw New ArgumentException("Invalid IP address in socket")
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function SetSSL(ByVal ns As NetworkStream) As SslStream
        Try
            Dim ss As New SslStream(ns, False)
            ' Authenticates as the server with SSLCert, so that certificate must be set on the
            ' settings before the client is built.
            ss.AuthenticateAsServer(mSettings.SSLCert)
            Return ss
        Catch ex As Exception
            Throw New IOException("SetSSL failed - " & ex.Message, ex)
        End Try
    End Function

    Private Sub Receive(ByVal ar As IAsyncResult)
        Try
            If Not mStream Is Nothing Then
                mLastActivity = Date.Now
                Dim DataLen As Integer = mStream.EndRead(ar)
                ' A zero-byte read means the peer has closed its side.
                If DataLen = 0 Then
                    Disconnect()
                    Return
                Else
                    ProcessData(DataLen)
                End If
                If Not mblnClosing Then
                    StartReceive()
                End If
            Else
                Disconnect()
            End If
        Catch ex As Exception
            ' This also catches the exception that ProcessData throws for an oversized message, so
            ' that client is dropped.
            Disconnect()
        End Try
    End Sub

    Private Sub ProcessData(ByVal DataLen As Integer)
        Try
            ' Copies only the bytes read, for example the first 10 of the 4096-byte buffer.
            Dim Data(DataLen - 1) As Byte
            Array.Copy(mReceiveBuffer, Data, DataLen)
            Dim args As New DataReceivedEventArgs
            args.Data = Data
            RaiseEvent DataReceived(Me, args)

            If mSettings.UseMessageTerminator Then
                For Each b As Byte In Data
                    malData.Add(b)
                    ' The byte is added before the test, so the terminator ends the message. With
                    ' terminator 3, bytes 65 66 3 67 raise MsgReceived with 65 66 3 and keep 67
                    ' for the next read.
                    If b = mSettings.MessageTerminator Then
                        Dim MsgArgs As New MsgReceivedEventArgs
                        MsgArgs.Message = CType(malData.ToArray(GetType(Byte)), Byte())
                        RaiseEvent MsgReceived(Me, MsgArgs)
                        malData.Clear()
                    ElseIf malData.Count >= mSettings.MaxMessageLength Then
                        malData.Clear()
                        Throw New System.Data.ConstraintException("Client exceeded maximum message length")
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
