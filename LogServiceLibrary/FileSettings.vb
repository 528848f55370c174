' Configuration section that holds the folder, base file name and encryption switch for the
' flat-file log. FileWriter reads it from the LogWriterConfig group or receives one directly, and
' fills in an empty path or name itself.
Imports System.Configuration
Public Class FileSettings
    Inherits ConfigurationSection
    Implements ISettings

    Public ReadOnly Property Name() As String Implements ISettings.Name
        Get
            Return "FileSettings"
        End Get

    End Property

    <ConfigurationProperty("FilePath", IsRequired:=False, DefaultValue:="")> _
    Public Property FilePath() As String
        Get
            Return CType(Me("FilePath"), String)
        End Get
        Set(ByVal value As String)
            Me("FilePath") = value
        End Set
    End Property

    <ConfigurationProperty("FileName", IsRequired:=False, DefaultValue:="")> _
    Public Property FileName() As String
        Get
            Return CType(Me("FileName"), String)
        End Get
        Set(ByVal value As String)
            Me("FileName") = value
        End Set
    End Property

    ''' <summary>
    ''' Encryption is on unless the config sets IsEncrypted to false, and FileWriter then encrypts
    ''' only the text field of each line.
    ''' </summary>
    <ConfigurationProperty("IsEncrypted", IsRequired:=False, DefaultValue:=True)> _
    Public Property IsEncrypted() As Boolean
        Get
            Return CBool(Me("IsEncrypted"))
        End Get
        Set(ByVal value As Boolean)
            Me("IsEncrypted") = value
        End Set
    End Property
End Class
