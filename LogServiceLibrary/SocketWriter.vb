' Broadcasts each log entry as XML to every client connected to a SocketServer that it starts.
' StartWriter builds the serializer and starts the server. Log serializes an entry once, appends
' the terminator byte when framing is on, and sends the bytes to each client. StopWriter stops the
' server and drops all clients, and errors in all three methods are swallowed.
Imports System.IO
Imports System.Xml.Serialization
Public Class SocketWriter
    Implements ILogWriter

    Private WithEvents mSocketServer As SocketServer
    Private mSerializer As XmlSerializer

#Region "Public Methods"
    Public Sub StartWriter() Implements ILogWriter.StartWriter
        Try
            mSerializer = New XmlSerializer(GetType(LogEntry))
            mSocketServer = New SocketServer
            mSocketServer.StartServer()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Log(ByVal sender As Object, ByVal e As LogEventArgs) Implements ILogWriter.Log
        If e Is Nothing Then Exit Sub
        Dim entry = e.LogEntry
        If Not entry Is Nothing Then
            Try
                ' With no clients connected, the entry is not serialized at all.
                If mSocketServer.Clients.Count > 0 Then
                    Using ms As New MemoryStream
                        mSerializer.Serialize(ms, entry)
                        If mSocketServer.Settings.UseMessageTerminator Then
                            ms.WriteByte(CByte(mSocketServer.Settings.MessageTerminator))

                        End If
                        ' Locks the client collection during the loop, so other code that locks it
                        ' cannot change it mid-loop.
                        SyncLock mSocketServer.Clients
                            For Each client As SocketClient In mSocketServer.Clients
                                Try
                                    client.Send(ms.ToArray)
                                Catch ex As Exception
                                    ' A client whose send fails is closed, and the remaining
                                    ' clients still receive the entry.
                                    client.Close()
                                End Try

                            Next
                        End SyncLock
                    End Using
                End If
            Catch ex As Exception

            End Try

        End If
    End Sub

    Public Sub StopWriter() Implements ILogWriter.StopWriter
        Try
            If Not mSocketServer Is Nothing Then
                mSocketServer.StopServer()
                mSocketServer.DisconnectAllClients()
                ' Clearing the reference makes a repeated StopWriter do nothing.
                mSocketServer = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region


End Class
