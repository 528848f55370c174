Option Explicit On
Option Strict On

Imports System.Text
Imports System.Net
Imports System.Net.Sockets
Imports LogServiceLibrary
Imports PaymentManagerContracts

Public Class GUIClient
    Inherits SocketClient

    Public Overrides ReadOnly Property ClientType As ClientType
        Get
            Return PaymentManagerContracts.ClientType.ClientTypeGUI
        End Get
    End Property

    Public Sub New(ByVal ipAddress As String, ByVal incomingPortNumber As Integer, ByVal defaultPortNumber As Integer, logger As ILogger)
        MyBase.New(ipAddress, incomingPortNumber, defaultPortNumber, logger)
    End Sub

    Public Sub New(ByVal socket As Socket, ByVal defaultPortNumber As Integer, logger As ILogger)
        MyBase.New(socket, defaultPortNumber, logger)
    End Sub

    ''' <summary>
    ''' Makes up to three connect attempts, and the first one that succeeds sends the message once
    ''' as UTF-8 and returns True. Any exception, including one from Socket.Send, returns False at
    ''' once rather than trying again.
    ''' </summary>
    Public Overrides Function Send(ByVal message As String, ByVal receive As Boolean, ByVal forceNewSocket As Boolean) As Boolean
        Dim loopIndex As Integer

        Try
            For loopIndex = 1 To 3

                If Me.Connect(forceNewSocket) = True Then
                    Socket.Send(Encoding.UTF8.GetBytes(message))
                    Return True
                End If

            Next

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
