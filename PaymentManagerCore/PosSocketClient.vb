' Socket client for POS connections that reports ClientType.Socket and runs an asynchronous
' receive loop. StartReceive is the BeginReceive callback: it ends the pending read, decodes the
' bytes, logs them and raises MessageReceived for any non-WAITER text. It then starts the next
' read with itself as the callback. The loop ends on the first disconnect, empty read or
' exception, each of which raises ClientDisconnected. Buffer and Socket come from SocketClient and
' are shared across callbacks.
Imports LogServiceLibrary
Imports System.Net.Sockets
Imports PaymentManagerContracts
Public Class PosSocketClient
    Inherits SocketClient

    Public Overrides ReadOnly Property ClientType As ClientType
        Get
            Return PaymentManagerContracts.ClientType.Socket
        End Get
    End Property

    Public Sub New(ByVal ip As String, ByVal incomingPortNumber As Integer, ByVal defaultPortNumber As Integer, ByVal logger As ILogger)
        MyBase.New(ip, incomingPortNumber, defaultPortNumber, logger)
    End Sub

    Public Sub New(ByVal socket As Socket, ByVal incomingPortNumber As Integer, ByVal logger As ILogger)
        MyBase.New(socket, incomingPortNumber, logger)
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Receive callback. It re-arms itself after each read. A missing connection, empty read or
    ''' exception raises ClientDisconnected instead.
    ''' </summary>
    Protected Overrides Sub StartReceive(ByVal ar As System.IAsyncResult)
        Dim message As String = String.Empty
        ' LastReceived is cleared first, so any path that exits before a successful read leaves it
        ' empty.
        Me.LastReceived = String.Empty
        Try
            Dim DataRead As Integer
            ' With no socket, the callback returns without raising an event and without re-arming,
            ' so receiving simply stops.
            If Me.Socket Is Nothing Then
                Exit Try
            End If
            If Not Me.Socket.Connected Then
                Dim e As New PaymentManagerContracts.ClientDisconnectedEventArgs
                e.Client = Me
                OnClientDisconnected(e)
                Exit Try
            End If
            ' The lock makes EndReceive exclusive with any other code that locks the same socket
            ' object.
            SyncLock Socket
                DataRead = Socket.EndReceive(ar)
            End SyncLock
            ' A read of 0 bytes takes the disconnect branch.
            If DataRead > 0 Then
                ' Bytes are decoded with Encoding.Default, not the UTF-8 that GUIClient uses to
                ' send. Each read is handled as one whole message, and nothing here joins data
                ' that arrives split across reads.
                message &= System.Text.Encoding.Default.GetString(Me.Buffer, 0, DataRead)
                Me.LastReceived = message
                Me.Logger.WriteLog("RX : " & Socket.RemoteEndPoint.ToString & " - " & message, LogType.Normal, LogLevelType.All)
                ' Do not send messages with header WAITER over payment manager channel.
                If message IsNot Nothing AndAlso message IsNot String.Empty AndAlso Not message.StartsWith("WAITER") Then
                    Dim args As New MessageReceivedEventArgs
                    args.Client = Me
                    args.Message = message
                    OnMessageReceived(args)
                End If
            Else
                Dim e As New PaymentManagerContracts.ClientDisconnectedEventArgs
                e.Client = Me
                OnClientDisconnected(e)
                Exit Try
            End If
            ' The connection is checked again after handling, so a link lost in the meantime
            ' raises ClientDisconnected instead of starting a new read.
            If Not Me.Socket.Connected Then
                Dim e As New PaymentManagerContracts.ClientDisconnectedEventArgs
                e.Client = Me
                OnClientDisconnected(e)
                Exit Try
            End If
            ' This starts the next read of up to 4096 bytes into Buffer at offset 0, so Buffer
            ' must be at least that large.
            Me.Socket.BeginReceive(Me.Buffer, 0, 4096, SocketFlags.None, AddressOf Me.StartReceive, Nothing)
        Catch ex As Exception
            ' Any failure, including a read on a closed socket, is reported as a disconnect, and
            ' the loop is not restarted.
            Dim e As New PaymentManagerContracts.ClientDisconnectedEventArgs
            e.Client = Me
            OnClientDisconnected(e)
        End Try
    End Sub

End Class
