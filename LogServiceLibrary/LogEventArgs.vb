''' <summary>
''' Contains all information a writer thread
''' needs to store a log entry
''' </summary>
Public Class LogEventArgs
    Inherits EventArgs

    Private _LogEntry As ILogEntry

    Public Property LogEntry As ILogEntry
        Get
            Return _LogEntry
        End Get
        Set(value As ILogEntry)
            _LogEntry = value
        End Set
    End Property

End Class
