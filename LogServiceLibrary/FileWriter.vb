' Writes log entries as pipe-separated lines to a file that changes every hour. Settings come from
' the exe config, with fallbacks for the folder and name, or from a given FileSettings.
' StartWriter must run first: it creates the folder and opens the file. After that, Log appends
' lines and opens a new file whenever the hour stamp changes, and StopWriter or Dispose closes the
' file. A lock on the instance serializes the writes and the rollovers.
Imports System.IO
Imports System.Globalization
Imports System.Reflection
Imports System.Configuration

Public Class FileWriter
    Implements IDisposable
    Implements ILogWriter

    ''' <summary>
    ''' Hour stamp (ddMMyy-HH) of the open file; Log compares it with the current stamp to decide
    ''' when to roll over.
    ''' </summary>
    Private _mCurrentDate As String
    Private _mSettings As FileSettings


    Private _mStreamWriter As StreamWriter
    Private _mFileStream As FileStream
    Private _mEncryption As Encryption = New Encryption


#Region "Life Cycle"

    Public Sub New()
        Try
            LoadSettings()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing argument throws ArgumentException, so a constructed writer always has settings.
    ''' </summary>
    Public Sub New(ByVal settings As LogServiceLibrary.FileSettings)
        Try
            If Not settings Is Nothing Then
                _mSettings = settings
            Else
                Throw New ArgumentException("Invalid file settings")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region


#Region " Events "


    ''' <summary>
    '''  Log  - Writes the log text to flat file location
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub Log(ByVal sender As Object, ByVal e As LogEventArgs) Implements ILogWriter.Log
        ' Any failure while writing is swallowed, so a logging error never reaches the caller.
        Try
            If e Is Nothing Then Exit Sub
            ' Entries logged before StartWriter or after StopWriter are dropped, because no writer
            ' is open then.
            If Not _mStreamWriter Is Nothing Then
                ' The rollover and the write share one lock, so one thread can't write a line
                ' while another is swapping the file.
                SyncLock Me
                    Dim currentDate As String = Format(DateTime.Now, "ddMMyy-HH")
                    ' The first call in a new hour sees a stamp that differs in its -HH part,
                    ' closes the old file and opens one named with the new stamp.
                    If currentDate <> _mCurrentDate Then
                        OpenFile(_mSettings.FilePath, _mSettings.FileName)
                    End If
                    Dim entry As LogEntry = TryCast(e.LogEntry, LogEntry)

                    If Not entry Is Nothing Then
                        Dim msg As String = String.Empty
                        If _mSettings.IsEncrypted Then
                            ' Line layout is date|numeric level|category|text, and only the text
                            ' goes through EncryptString, so the other fields stay readable.
                            msg = entry.DateTime & "|" & CInt(entry.LogLevel).ToString(CultureInfo.InvariantCulture) & "|" & entry.Category.ToString(CultureInfo.InvariantCulture) & "|" & _mEncryption.EncryptString(entry.LogText)
                        Else
                            msg = entry.DateTime & "|" & CInt(entry.LogLevel).ToString(CultureInfo.InvariantCulture) & "|" & entry.Category.ToString(CultureInfo.InvariantCulture) & "|" & entry.LogText
                        End If
                        _mStreamWriter.WriteLine(msg)

                    End If
                End SyncLock
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region


#Region "Public Methods"

    Public Sub StartWriter() Implements ILogWriter.StartWriter

        ' Creates the log folder if it is missing, then opens the current hour's file; Log writes
        ' only through the writer opened here.
        Dim path As String = _mSettings.FilePath
        If Not Directory.Exists(path) Then
            Directory.CreateDirectory(path)
        End If

        OpenFile(path, _mSettings.FileName)
    End Sub

    Public Sub StopWriter() Implements ILogWriter.StopWriter
        Me.CloseFile()
    End Sub


#End Region

#Region "Private Methods"

    ''' <summary>
    ''' LoadSettings - Loads file logging settings from the config file
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadSettings()
        Try
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            ' When the section cannot be read as FileSettings, a new FileSettings is used, with
            ' the same path and name fallbacks below.
            Dim settings As FileSettings = TryCast(config.SectionGroups("LogWriterConfig").Sections("FileSettings"), FileSettings)
            If settings Is Nothing Then
                settings = New FileSettings()
            End If
            _mSettings = settings
            ' An empty path falls back to a Logs folder beside the executing assembly.
            If settings.FilePath Is Nothing Or settings.FilePath = "" Then
                Dim filePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
                _mSettings.FilePath = Path.Combine(filePath, "Logs")
            End If
            ' An empty name falls back to the entry assembly's name, so App.exe gives App.
            If settings.FileName Is Nothing Or settings.FileName = "" Then
                Dim fileName = Assembly.GetEntryAssembly().GetName().Name
                _mSettings.FileName = fileName
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub


    Private Sub OpenFile(ByVal path As String, ByVal name As String)
        ' The stamp is taken first so the file name and later rollover checks use the same hour.
        _mCurrentDate = Format(DateTime.Now, "ddMMyy-HH")
        Me.CloseFile()
        Dim filePath As String = String.Empty
        ' Adds a backslash only when one is missing: with name App, both C:\Logs and C:\Logs\ give
        ' C:\Logs\App<stamp>.salf.
        If path.EndsWith("\") Then
            filePath = path & name & _mCurrentDate & ".salf"
        Else
            filePath = path & "\" & name & _mCurrentDate & ".salf"
        End If
        ' Append reuses the hour's file if it already exists, for example after a restart within
        ' the same hour; FileShare.Read lets other processes read it meanwhile.
        _mFileStream = New FileStream(filePath, FileMode.Append, FileAccess.Write, FileShare.Read)
        _mStreamWriter = New StreamWriter(_mFileStream)
        ' AutoFlush pushes every line to the file as it is written instead of holding it in the
        ' buffer.
        _mStreamWriter.AutoFlush = True
    End Sub

    Private Sub CloseFile()
        ' Both fields are set and cleared together, so testing the writer alone is enough, and the
        ' call does nothing when no file is open.
        If Not _mStreamWriter Is Nothing Then
            _mStreamWriter.Dispose()
            _mStreamWriter = Nothing
            _mFileStream.Dispose()
            _mFileStream = Nothing
        End If
    End Sub

#End Region

#Region "IDisposable"

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                If _mStreamWriter IsNot Nothing Then
                    _mStreamWriter.Dispose()
                End If
                If _mFileStream IsNot Nothing Then
                    _mFileStream.Dispose()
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
