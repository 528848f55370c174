' Adapts a LogServiceLibrary log manager to the ILogger contract. Each non-empty WriteLog call is
' stamped with UTC time and the instance name, handed to the manager, and echoed to subscribers
' through LogToClient. WriteExceptionLog only raises the event, and Stop detaches the manager.
Imports LogServiceLibrary
Imports PaymentManagerContracts

Public Class Logger
    Implements PaymentManagerContracts.ILogger

    Private mInstanceName As String

    Private mLogManager As LogServiceLibrary.ILogManager

    Public Event LogToClient As EventHandler(Of LogToClientEventArgs) Implements PaymentManagerContracts.ILogger.LogToClient

    ''' <summary>
    ''' Both arguments are required: a missing manager or a null or empty instance name throws
    ''' ArgumentException, so construction fails rather than leaving either unset.
    ''' </summary>
    Public Sub New(logManager As LogServiceLibrary.ILogManager, instanceName As String)
        If Not logManager Is Nothing Then
            Me.mLogManager = logManager
        Else
            Throw New ArgumentException("Invalid Log Manager")
        End If

        If Not (instanceName Is Nothing OrElse instanceName Is String.Empty) Then

            Me.mInstanceName = instanceName

        Else

            Throw New ArgumentException("Invalid Instance Name")

        End If

    End Sub

    Public Sub WriteExceptionLog(logText As String) Implements PaymentManagerContracts.ILogger.WriteExceptionLog

        RaiseEvent LogToClient(Me, New LogToClientEventArgs With {.LogText = logText})

    End Sub

    Public Sub WriteLog(logText As String, category As Integer, logLevel As LogServiceLibrary.LogLevelType) Implements PaymentManagerContracts.ILogger.WriteLog

        If Not (logText Is Nothing OrElse logText Is String.Empty) Then

            Try

                Dim entry = New LogEntry With {.Category = category, .DateTime = DateTime.UtcNow, .LogText = logText, .LogLevel = logLevel,
                                      .InstanceName = Me.mInstanceName}

                Me.mLogManager.WriteLog(entry)

            Catch ex As Exception
                'If we cannot log inside a file we need not worry	
                'We do raise an event so that caller can know	
            End Try



            ' Raised whether or not the manager write succeeded, so clients still see the text
            ' when the manager throws. After Stop the manager is Nothing, the write fails inside
            ' the Try, and only this event goes out.
            RaiseEvent LogToClient(Me, New LogToClientEventArgs With {.LogText = logText})

        End If

    End Sub


    Public Sub Start() Implements PaymentManagerContracts.ILogger.Start


    End Sub

    Public Sub [Stop]() Implements PaymentManagerContracts.ILogger.Stop
        Me.mLogManager = Nothing

    End Sub

End Class
