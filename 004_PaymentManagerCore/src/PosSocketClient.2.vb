Option Explicit On
Option Strict On

Imports System.Text
Imports System.Net.Sockets
Imports LogServiceLibrary
Imports PaymentManagerContracts

Public Class PosSocketClient
    Inherits SocketClient


    Public Overrides ReadOnly Property ClientType As ClientType
        Get
            Return PaymentManagerContracts.ClientType.ClientTypePosSocket
        End Get
    End Property

    Public Sub New(ByVal ip As String, ByVal incomingPortNumber As Integer, ByVal defaultPortNumber As Integer, logger As ILogger)
        MyBase.New(ip, incomingPortNumber, defaultPortNumber, logger)
    End Sub

    Public Sub New(ByVal socket As Socket, ByVal incomingPortNumber As Integer, logger As ILogger)
        MyBase.New(socket, incomingPortNumber, logger)
    End Sub


    Public Sub New()
    End Sub

    ''' <summary>
    ''' This is the BeginReceive callback. Each call either starts one more receive or raises
    ''' ClientDisconnected, and never both. If Socket is Nothing, it does neither.
    ''' </summary>
    Protected Overrides Sub StartReceive(ByVal ar As IAsyncResult)
        Dim message As String
        Dim byteReceived As Integer
        Dim data() As Byte
        Dim ev As ClientDisconnectedEventArgs
        Dim evReceived As MessageReceivedEventArgs


        message = String.Empty

        LastReceived = String.Empty

        Try
            If Socket Is Nothing Then Exit Sub

            If Socket.Connected = False Then

                ev = New ClientDisconnectedEventArgs
                ev.Client = CType(Me, IClient)

                Me.OnClientDisconnected(ev)
                Exit Sub

            End If

            ' EndReceive runs under a lock on the socket object, so it cannot overlap other code
            ' that locks the same socket.
            SyncLock Socket

                byteReceived = Socket.EndReceive(ar)

            End SyncLock

            ' A read of exactly one byte is handled like a closed connection (0 bytes), so a
            ' one-byte message ends the session.
            If byteReceived > 1 Then
                ReDim data(byteReceived)

                data = CType(Buffer, Byte())

                ' Only the first byteReceived bytes of Buffer are decoded. Bytes past that point
                ' may be left over from earlier reads.
                message = message & Encoding.Default.GetString(data, 0, byteReceived)
                LastReceived = message

                Logger.WriteLog("RX : " & Socket.RemoteEndPoint.ToString() & " - " & message, 0, LogLevelType.Debug)

                If message Is Nothing OrElse message Is String.Empty Then
                Else

                    ' Messages starting with WAITER are logged and kept in LastReceived but raise
                    ' no event.
                    If message.StartsWith("WAITER") = False Then

                        evReceived = New MessageReceivedEventArgs
                        evReceived.Client = CType(Me, IClient)
                        evReceived.Message = message

                        Me.OnMessageReceived(evReceived)

                    End If

                End If

                data = Nothing

            Else

                ev = New ClientDisconnectedEventArgs
                ev.Client = CType(Me, IClient)

                Me.OnClientDisconnected(ev)
                Exit Sub

            End If

            If Socket.Connected = False Then

                ev = New ClientDisconnectedEventArgs
                ev.Client = CType(Me, IClient)

                Me.OnClientDisconnected(ev)
                Exit Sub

            End If

            ' Each read takes at most 4096 bytes. A longer message, or one that TCP splits,
            ' arrives as several MessageReceived events.
            Socket.BeginReceive(Buffer, 0, 4096, SocketFlags.None, _
                      AddressOf StartReceive, Nothing)

        Catch ex As Exception

            ev = New ClientDisconnectedEventArgs
            ev.Client = CType(Me, IClient)

            Me.OnClientDisconnected(ev)

        End Try

    End Sub

End Class
