' Sends each log entry to a message queue as the body of a message. Settings come from the
' MSMQSettings section of the exe config or from a given object. StartWriter opens the queue from
' its path, Log sends one message per entry, and StopWriter or Dispose releases the queue. Log
' depends on StartWriter having run, since it uses the queue opened there.
Imports System.Messaging
Imports System.Configuration

Public Class MSMQWriter
    Inherits ConfigurationSection
    Implements IDisposable
    Implements ILogWriter

    Private _mSettings As MSMQSettings
    Private _mMessageQueue As MessageQueue

#Region "Life Cycle"
    Public Sub New()
        Try
            LoadSettings()
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' A Nothing argument is ignored and leaves the writer without settings.
    ''' </summary>
    Public Sub New(ByVal settings As MSMQSettings)
        If Not settings Is Nothing Then
            _mSettings = settings
        End If
    End Sub


#End Region


#Region "Public Methods"

    Public Sub StartWriter() Implements ILogWriter.StartWriter
        Try
            ' A missing path is reported as ArgumentException before any queue object is created.
            If Not _mSettings.MessageQueuePath Is Nothing AndAlso Not _mSettings.MessageQueuePath Is String.Empty Then
                _mMessageQueue = New Messaging.MessageQueue(_mSettings.MessageQueuePath)
            Else
                Throw New ArgumentException("Message queue path missing")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub Log(ByVal sender As Object, ByVal e As LogEventArgs) Implements ILogWriter.Log
        If e Is Nothing Then Exit Sub
        Dim entry = e.LogEntry
        If Not entry Is Nothing Then
            Try
                ' Using disposes each message as soon as it has been sent.
                Using mqMessage As New Messaging.Message
                    With mqMessage
                        ' The entry object itself becomes the body and is serialized by the
                        ' queue's formatter on Send.
                        .Body = entry
                        .Recoverable = _mSettings.Recoverable
                    End With
                    _mMessageQueue.Send(mqMessage)
                End Using
            Catch ex As MessageQueueException
                ' Queue failures propagate to the caller.
                Throw
            End Try
        End If
    End Sub

    Public Sub StopWriter() Implements ILogWriter.StopWriter
        Try
            If Not _mMessageQueue Is Nothing Then
                ' Close releases the queue's resources before Dispose; if StartWriter never ran,
                ' this does nothing.
                _mMessageQueue.Close()
                _mMessageQueue.Dispose()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' LoadSettings - Load MSMQ Settings
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadSettings()
        Try
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            ' DirectCast throws InvalidCastException if the section is not an MSMQSettings, while
            ' a Nothing section becomes an ArgumentException below.
            Dim settings As MSMQSettings = DirectCast(config.SectionGroups("LogWriterConfig").Sections("MSMQSettings"), MSMQSettings)
            If settings Is Nothing Then
                Throw New ArgumentException("Failed to read message queue settings from configuration")
            Else
                _mSettings = settings
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region


#Region "IDisposable"

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Not _mMessageQueue Is Nothing Then
                    _mMessageQueue.Dispose()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
