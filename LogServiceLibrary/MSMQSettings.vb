' Configuration section for the message-queue log writer: the queue path that MSMQWriter opens and
' whether each message it sends is marked recoverable.
Imports System.Configuration
Public Class MSMQSettings
    Inherits ConfigurationSection
    Implements ISettings

    Public ReadOnly Property Name() As String Implements ISettings.Name
        Get
            Return "MSMQSettings"
        End Get
    End Property


    ''' <summary>
    ''' Message Queue Path 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    <ConfigurationProperty("MessageQueuePath", IsRequired:=True)> Public Property MessageQueuePath() As String
        Get
            Return CStr(Me("MessageQueuePath"))
        End Get
        Set(ByVal Value As String)
            Me("MessageQueuePath") = Value
        End Set
    End Property

    ''' <summary>
    ''' Off by default; when on, MSMQWriter sets Recoverable on every message, so the queue stores
    ''' it on disk rather than only in memory.
    ''' </summary>
    <ConfigurationProperty("Recoverable", IsRequired:=False, DefaultValue:=False)> _
    Public Property Recoverable() As Boolean
        Get
            Return CBool(Me("Recoverable"))
        End Get
        Set(ByVal value As Boolean)
            Me("Recoverable") = value
        End Set
    End Property
End Class
