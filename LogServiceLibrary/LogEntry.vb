''' <summary>
''' Holds one log record: its text, level and category, plus fields that identify the source machine
''' and application. The constructor stamps the current UTC time and a new Guid, so each instance
''' has its own identifier. LogManager.WriteLog fills MachineName, SourceName, SourceVersion and
''' Domain just before passing the entry to writers, so callers set only text, level, category and
''' instance. Only LogText belongs to ILogEntry; every other property needs the concrete type, which
''' is why WriteLog casts to LogEntry.
''' </summary>
Public Class LogEntry
    Implements ILogEntry

#Region "Privates"
    Private _MachineName As String
    Private _SourceName As String
    Private _InstanceName As String
    Private _SourceVersion As String
    Private _Category As Integer
    Private _Domain As String
    Private _DateTime As Date
    Private _LogLevel As LogLevelType
    Private _Guid As Guid
    Private _LogText As String
#End Region

#Region "Publics"
    Public Property MachineName As String
        Get
            Return _MachineName
        End Get
        Set(value As String)
            _MachineName = value
        End Set
    End Property

    Public Property SourceName As String
        Get
            Return _SourceName
        End Get
        Set(value As String)
            _SourceName = value
        End Set
    End Property

    Public Property InstanceName As String
        Get
            Return _InstanceName
        End Get
        Set(value As String)
            _InstanceName = value
        End Set
    End Property

    Public Property SourceVersion As String
        Get
            Return _SourceVersion
        End Get
        Set(value As String)
            _SourceVersion = value
        End Set
    End Property

    Public Property Category As Integer
        Get
            Return _Category
        End Get
        Set(value As Integer)
            _Category = value
        End Set
    End Property

    Public Property Domain As String
        Get
            Return _Domain
        End Get
        Set(value As String)
            _Domain = value
        End Set
    End Property

    Public Property DateTime As Date
        Get
            Return _DateTime
        End Get
        Set(value As Date)
            _DateTime = value
        End Set
    End Property

    Public Property LogLevel As LogLevelType
        Get
            Return _LogLevel
        End Get
        Set(value As LogLevelType)
            _LogLevel = value
        End Set
    End Property

    Public Property Guid As Guid
        Get
            Return _Guid
        End Get
        Set(value As Guid)
            _Guid = value
        End Set
    End Property

    ''' <summary>
    ''' The only member bound to ILogEntry, so code holding the interface sees just the text.
    ''' </summary>
    Public Property LogText As String Implements ILogEntry.LogText
        Get
            Return _LogText
        End Get
        Set(value As String)
            _LogText = value
        End Set
    End Property
#End Region

#Region "New"
    Public Sub New()
        ' Stored as UTC, so every entry has the same time base whatever the machine's time zone.
        _DateTime = Date.UtcNow
        ' Guid.NewGuid resolves to the shared method of the type, and its result is assigned
        ' through the property.
        Guid = Guid.NewGuid()
    End Sub
#End Region
End Class
