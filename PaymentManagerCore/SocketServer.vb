' Listens for TCP connections on one port across all local IPv4 addresses and hands each accepted
' socket to ClientConnected handlers. StartServer builds a new listener and runs Listen on a
' background thread, which loops on AcceptSocket while mStatus is Started. StopServer changes
' mStatus and stops the listener, which ends that loop. mStatus and mListener are shared between
' the calling thread and the listener thread.
Option Strict On

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports PaymentManagerContracts
Imports System.Globalization
Imports LogServiceLibrary

Public Class SocketServer
    Public Event ClientConnected As EventHandler(Of ClientConnectedEventArgs)
    ''' <summary>
    ''' Lifecycle state; the accept loop in Listen runs only while it is Started.
    ''' </summary>
    Private Enum Status
        None
        Starting
        Started
        Stopping
        Stopped
    End Enum

    Private mLogger As ILogger

    Private mPortNumber As Integer

    Private mListener As TcpListener
    Private mStatus As Status

    ''' <summary>
    ''' A Nothing logger throws without a log entry, since there is nothing to log with; port 0
    ''' passes the range check.
    ''' </summary>
    Public Sub New(ByVal portNumber As Integer, ByVal logger As ILogger)
        If logger IsNot Nothing Then
            mLogger = logger
            If portNumber >= 0 AndAlso portNumber <= 65535 Then
                mPortNumber = portNumber
            Else
                mLogger.WriteLog("Invalid port number", 1, LogLevelType.FatalError)
                Throw New ArgumentException("Invalid port number")
            End If
        Else
            Throw New ArgumentException("Invalid logger")
        End If

        mStatus = Status.None
        CreateListener()


        mLogger.WriteLog("Socket server created...", 0, LogLevelType.Normal)
    End Sub
    Public Sub StartServer()
        mStatus = Status.Starting
        mLogger.WriteLog("Starting the socket server...", 0, LogLevelType.Normal)
        Try
            If mListener IsNot Nothing Then


                ' Each start uses a new listener in place of the one from the constructor or an
                ' earlier run.
                CreateListener()

                Dim newThread As New Thread(New ThreadStart(AddressOf Listen))
                newThread.IsBackground = True
                newThread.Priority = ThreadPriority.Lowest

                mLogger.WriteLog("Starting the tcp listener...", 0, LogLevelType.Normal)

                ' Returns at once while the listener starts on the new thread, so the log line
                ' below can precede "Socket listener started", and a bind failure is only logged
                ' by Listen, never thrown here.
                newThread.Start()

            End If
        Catch ex As Exception
            mLogger.WriteLog("StartServer : " & ex.Message, 2, LogLevelType.FatalError)
            Throw
        End Try

        mLogger.WriteLog("Started the socket server on port - " + mPortNumber.ToString(CultureInfo.InvariantCulture), 0, LogLevelType.Normal)
    End Sub

    Public Sub StopServer()
        mStatus = Status.Stopping
        Try
            If mListener IsNot Nothing Then
                ' Stop makes the blocked AcceptSocket throw; because mStatus is already Stopping,
                ' Listen logs that exception and leaves its loop.
                mListener.Stop()
            End If
        Catch ex As Exception
            mLogger.WriteLog("StopServer : " & ex.Message, 1, LogLevelType.Error)
        End Try
        mLogger.WriteLog("Socket server stopped successfully", 0, LogLevelType.Normal)
        mStatus = Status.Stopped
    End Sub

    Private Sub CreateListener()
        mLogger.WriteLog("Creating the tcp listener...", 0, LogLevelType.Normal)
        mListener = New TcpListener(IPAddress.Any, mPortNumber)
    End Sub
    Private Sub Listen()
        Dim socket As Socket = Nothing
        Try
            Try
                mListener.Start()

                mLogger.WriteLog("Socket listener started", 0, LogLevelType.Normal)

                mStatus = Status.Started
                While mStatus = Status.Started
                    Try

                        socket = mListener.AcceptSocket()
                        ' Handlers run on the listener thread and own the socket from here; no
                        ' further connection is accepted until they return.
                        RaiseEvent ClientConnected(Me, New ClientConnectedEventArgs() With {.Socket = socket})
                    Catch ex As Exception
                        mLogger.WriteLog("Listen : " & ex.Message, 1, LogLevelType.Error)

                    Finally
                        ' Clearing the reference keeps the outer Finally from disposing a socket
                        ' that was already handed to handlers.
                        socket = Nothing
                    End Try

                End While
            Catch ex As Exception
                ' Nothing on the listener thread could catch a rethrow, so the failure is logged.
                mLogger.WriteLog("Unable to start listening : " & ex.Message, 0, LogLevelType.Normal)
            End Try
        Finally
            If socket IsNot Nothing Then
                socket.Dispose()
            End If
        End Try
    End Sub
End Class
