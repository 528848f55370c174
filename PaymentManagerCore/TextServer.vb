' Polls a configured folder on a background thread and turns each matching request file into a
' TextClient. StartServer ensures the folder exists, marks the server Started and launches the
' loop. StopServer only changes the status, which the loop reads once per pass. NewFileEvent
' subscribers receive the client before ProcessFile runs, so they can attach a MessageReceived
' handler in time.
Imports System.IO
Imports System.Threading
Imports LogServiceLibrary
Imports PaymentManagerContracts

Public Class TextServer
    Implements ITextServer


    Public Event NewFileEvent As EventHandler(Of NewFileEventArgs) Implements ITextServer.NewFileEvent

    Private Enum Status
        None = 0
        Starting = 1
        Started = 2
        Stopping = 3
        Stopped = 4
    End Enum

    Private mStatus As Status

    Private mLogger As PaymentManagerContracts.ILogger

    Private mSettings As PaymentManagerContracts.ISettings

    Private mWildcard As String

    Public Sub New(settings As PaymentManagerContracts.ISettings, logger As PaymentManagerContracts.ILogger, wildcard As String)
        Me.mLogger = logger
        Me.mSettings = settings

        Me.mWildcard = wildcard
    End Sub

    Public Sub StartServer() Implements ITextServer.StartServer
        Me.mStatus = Status.Starting
        Me.mLogger.WriteLog("Starting the text server...", 0, LogLevelType.Info)
        Try

            If Not Directory.Exists(Me.mSettings.TextSettings.FilePath) Then

                Try

                    Directory.CreateDirectory(Me.mSettings.TextSettings.FilePath)

                Catch ex As Exception

                    ' Returning here leaves the status at Starting with no monitor thread, and the
                    ' caller gets no exception.
                    Me.mLogger.WriteLog("Cannot create directory for text server", 0, LogLevelType.Info)
                    Return

                End Try
            End If

            Dim monitorThread As New Thread(AddressOf Me.Monitor)
            monitorThread.IsBackground = True
            monitorThread.Priority = ThreadPriority.Lowest
            ' Set before the thread starts, since the monitor loop runs only while Started.
            Me.mStatus = Status.Started
            monitorThread.Start()


        Catch ex As Exception
            Throw
        End Try
        Me.mLogger.WriteLog("Started the text server", 0, LogLevelType.Info)
    End Sub


    Public Sub StopServer() Implements ITextServer.StopServer
        Me.mLogger.WriteLog("Stopping the text server...", 0, LogLevelType.Info)
        ' The loop is not joined. It exits at its next check, up to about a second later, after
        ' finishing any file in progress.
        Me.mStatus = Status.Stopped

        Me.mLogger.WriteLog("Stopped the text server...", 0, LogLevelType.Info)
    End Sub


    Private Sub Monitor()
        ' A file matches when it carries the input extension, is longer than FilePath plus
        ' wildcard, and starts with that prefix ignoring case. For example, C:\pos\ with PAY and
        ' InputExtension req accepts C:\pos\pay12.req.
        Dim monitorPath As String = Me.mSettings.TextSettings.FilePath + Me.mWildcard
        While Me.mStatus = Status.Started
            Dim files As String() = Directory.GetFiles(Me.mSettings.TextSettings.FilePath)
            If (files.Length > 0) Then
                Dim file As String
                Dim ext As String

                For Each file In files
                    ext = Path.GetExtension(file)
                    If Path.GetExtension(file) = "." & Me.mSettings.TextSettings.InputExtension AndAlso file.Length > monitorPath.Length AndAlso file.ToUpperInvariant().StartsWith(monitorPath.ToUpperInvariant(), StringComparison.Ordinal) AndAlso System.IO.File.Exists(file) Then
                        Dim textClient As New TextClient(file, Me.mLogger, Me.mSettings)
                        RaiseEvent NewFileEvent(Me, New NewFileEventArgs With {.Client = textClient, .Wildcard = Me.mWildcard})
                        ' Files are handled one at a time on this thread, and ProcessFile deletes
                        ' each one so the next poll skips it.
                        textClient.ProcessFile()

                    End If

                Next
            End If

            Threading.Thread.Sleep(1000)

        End While
    End Sub

End Class
