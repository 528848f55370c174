Imports System.Configuration
Imports System.Reflection
Imports System.Net.NetworkInformation
Imports System.Text.RegularExpressions
Imports System.Collections.ObjectModel

Public Class LogManager
    Implements ILogManager

#Region "Privates"
    ''' <summary>
    ''' Filled only by AddWriter, which also subscribes each writer to the Log event.
    ''' </summary>
    Private _mLogWriterList As New List(Of ILogWriter)
    ''' <summary>
    ''' Pattern strings used by IsInRegExList. Locking this list covers adding, removing and
    ''' matching.
    ''' </summary>
    Private _mRegularExpressionList As New List(Of String)
    ''' <summary>
    ''' Field initializers run before the constructor body, so these values exist when the startup
    ''' entry is written.
    ''' </summary>
    Private _mSourceVersion As String = Assembly.GetEntryAssembly.GetName.Version.ToString
    Private _mMachineName As String = System.Environment.MachineName.ToString
    Private _mSourceName As String = Assembly.GetEntryAssembly.GetName.Name
    Private _mDomainName As String
#End Region

#Region "Events"
    ''' <summary>
    ''' Only AddWriter subscribes to this event. Every accepted entry goes to each writer's Log
    ''' handler, in the order the writers were added.
    ''' </summary>
    Private Event Log As EventHandler(Of LogEventArgs)
#End Region

#Region "Publics"
    ''' <summary>
    ''' Wraps the internal list rather than copying it.
    ''' </summary>
    Public ReadOnly Property LogWriterList As Collection(Of ILogWriter)
        Get
            Return New Collection(Of ILogWriter)(_mLogWriterList)
        End Get
    End Property

    Public Property LogLevel As LogLevelType = LogLevelType.Standard
#End Region

#Region "New"
    Public Sub New()
        Dim ipProperties As IPGlobalProperties
        ' Settings load first so writers and filters exist before the startup entry is written.
        LoadSettings()

        Try
            ' A failed domain lookup is ignored, and entries then carry a Domain of Nothing.
            ipProperties = IPGlobalProperties.GetIPGlobalProperties()
            _mDomainName = ipProperties.DomainName
        Catch ex As Exception

        End Try

        Try
            Dim startupEntry As New LogEntry With {.LogText = "LogManager settings loaded", .LogLevel = LogLevelType.Standard, .Category = 0, .InstanceName = String.Empty}
            WriteLog(startupEntry)
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "Functions"
    ''' <summary>
    ''' Entries that are Nothing or not a LogEntry are dropped silently.
    ''' </summary>
    Public Sub WriteLog(logEntry As ILogEntry) Implements ILogManager.WriteLog
        If logEntry Is Nothing Then
            Exit Sub
        End If
        Dim entry As LogEntry
        entry = TryCast(logEntry, LogEntry)
        If entry Is Nothing Then
            Exit Sub
        End If

        Try
            'filtered for every writer
            If entry.LogLevel >= Me.LogLevel Then
                With entry
                    .SourceVersion = _mSourceVersion
                    .MachineName = _mMachineName
                    .SourceName = _mSourceName   
                    .Domain = _mDomainName
                End With
                Dim e As New LogEventArgs With {.LogEntry = entry}
                RaiseEvent Log(Me, e)
            ElseIf logEntry.LogText IsNot Nothing AndAlso IsInRegExList(logEntry.LogText) Then
                'filtered for every writer
                With entry
                    .SourceVersion = _mSourceVersion
                    .MachineName = _mMachineName
                    .SourceName = _mSourceName
                    .Domain = _mDomainName
                End With
                Dim e As New LogEventArgs With {.LogEntry = entry}
                RaiseEvent Log(Me, e)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub AddRegex(regex As String)
        SyncLock _mRegularExpressionList
            _mRegularExpressionList.Add(regex)
        End SyncLock
    End Sub

    Public Sub RemoveRegex(regex As String)
        SyncLock _mRegularExpressionList
            _mRegularExpressionList.Remove(regex)
        End SyncLock
    End Sub
#End Region

#Region "Privates"
    Private Sub LoadSettings()
        ' Any failure, such as a missing section or an unknown writer type, ends loading. The
        ' empty Catch discards it, so the manager runs with whatever writers and filters were
        ' added before the failure.
        Try
            'read settings file
            Dim config As Configuration
            Dim writerConfigSection As LogWriterSection
            Dim filterConfigSection As FilterSection

            ' Reads the configuration file of the running executable.
            config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            writerConfigSection = config.SectionGroups("LogWriterConfig").Sections("LogWriters")
            filterConfigSection = config.SectionGroups("LogWriterConfig").Sections("Filters")

            'set LogLevel
            Me.LogLevel = CType(writerConfigSection.LogLevel, LogLevelType)

            'add writers
            For Each writerSetting As LogWriterEntry In writerConfigSection.LogWriters
                ' Each writer is started before it is subscribed and listed.
                Select Case writerSetting.WriterType
                    Case "MSMQWriter"

                        Dim settings As MSMQSettings = config.SectionGroups("LogWriterConfig").Sections("MSMQSettings")
                        Dim newMsmqWriter As New MSMQWriter(settings)
                        newMsmqWriter.StartWriter()
                        Me.AddWriter(newMsmqWriter)

                    Case "SocketWriter"

                        Dim newSocketWriter As New SocketWriter
                        newSocketWriter.StartWriter()
                        Me.AddWriter(newSocketWriter)

                    Case "FileWriter"

                        Dim newFileWriter As New FileWriter
                        newFileWriter.StartWriter()
                        Me.AddWriter(newFileWriter)

                    ' An unknown type stops loading here, so any later writers and every filter
                    ' are skipped.
                    Case Else
                        Throw New ArgumentException("Invalid log writer")
                End Select
            Next
            'add filters
            For Each filterEntry As Filter In filterConfigSection.Filters
                _mRegularExpressionList.Add(filterEntry.Regex)
            Next

        Catch ex As Exception

        End Try
    End Sub

    Private Sub AddWriter(writer As ILogWriter)
        SyncLock _mLogWriterList
            Try
                ' Subscribes before listing; a failure in either step is ignored.
                AddHandler Log, AddressOf writer.Log
                _mLogWriterList.Add(writer)
            Catch ex As Exception

            End Try
        End SyncLock
    End Sub

    Private Function IsInRegExList(logtext As String) As Boolean
        SyncLock _mRegularExpressionList
            For Each tempReg As String In _mRegularExpressionList
                'create regex - slow
                Dim tempregex As New Regex(tempReg)
                If tempregex.IsMatch(logtext) Then
                    Return True
                End If
            Next
        End SyncLock
        Return False
    End Function
#End Region
End Class
