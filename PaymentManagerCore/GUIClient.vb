' Socket client for the GUI side that reports ClientType.GUI and passes both constructor forms
' straight to SocketClient. Its Send tries to connect up to three times and writes the message as
' UTF-8 bytes once a connection succeeds.
Imports LogServiceLibrary
Imports System.Net.Sockets
Public Class GUIClient
    Inherits SocketClient

    Public Overrides ReadOnly Property ClientType As PaymentManagerContracts.ClientType
        Get
            Return PaymentManagerContracts.ClientType.GUI
        End Get
    End Property

    Public Sub New(ByVal ipAddress As String, ByVal incomingPortNumber As Integer, ByVal defaultPortNumber As Integer, ByVal logger As PaymentManagerContracts.ILogger)
        MyBase.New(ipAddress, incomingPortNumber, defaultPortNumber, logger)
    End Sub

    Public Sub New(ByVal socket As System.Net.Sockets.Socket, ByVal defaultPortNumber As Integer, ByVal logger As PaymentManagerContracts.ILogger)
        MyBase.New(socket, defaultPortNumber, logger)
    End Sub

    Public Overrides Function Send(ByVal message As String, ByVal receive As Boolean, ByVal forceNewSocket As Boolean) As Boolean
        Try
            ' The first successful Connect sends the whole message and returns True. Three failed
            ' attempts return False, and any exception thrown while connecting or sending also
            ' returns False instead of reaching the caller.
            For connectionAttempts As Integer = 1 To 3
                If Me.Connect(forceNewSocket) Then
                    Me.Socket.Send(System.Text.Encoding.UTF8.GetBytes(message))
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
