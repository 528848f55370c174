' Configuration section for the socket log writer: address and port, SSL switch, message framing
' by a terminator byte, maximum message length and idle timeout. The SSL certificate is not read
' from config. It is a plain property that code must set before clients connect with SSLEnabled
' on, because SocketClient uses it for the server handshake.
Imports System.Configuration

Imports System.Security.Cryptography.X509Certificates

Public Class SocketSettings
    Inherits ConfigurationSection
    Implements ISettings


    ''' <summary>
    ''' Not backed by configuration; it has a value only if code sets SSLCert.
    ''' </summary>
    Private mSSLCert As X509Certificate2

    Public ReadOnly Property Name() As String Implements ISettings.Name
        Get
            Return "SocketSettings"
        End Get
    End Property

    <ConfigurationProperty("IPAddress", IsRequired:=False, DefaultValue:="127.0.0.1")> _
    Public Property IPAddress() As String
        Get
            Return CType(Me("IPAddress"), String)
        End Get
        Set(ByVal value As String)
            Me("IPAddress") = value
        End Set
    End Property

    <ConfigurationProperty("Port", IsRequired:=False, DefaultValue:=7175)> _
    Public Property Port() As Integer
        Get
            Return CInt(Me("Port"))
        End Get
        Set(ByVal value As Integer)
            Me("Port") = value
        End Set
    End Property

    <ConfigurationProperty("SSLEnabled", IsRequired:=False, DefaultValue:=False)> _
    Public Property SSLEnabled() As Boolean
        Get
            Return CBool(Me("SSLEnabled"))
        End Get
        Set(ByVal value As Boolean)
            Me("SSLEnabled") = value
        End Set
    End Property
    ''' <summary>
    ''' Message terminator used
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ConfigurationProperty("MessageTerminator", IsRequired:=False, DefaultValue:=3)> _
    Public Property MessageTerminator() As Integer
        Get
            ' SocketClient compares it with each received byte, and SocketWriter writes it as one
            ' byte after each entry, so it should lie between 0 and 255.
            Return CInt(Me("MessageTerminator"))
        End Get
        Set(ByVal value As Integer)
            Me("MessageTerminator") = value
        End Set
    End Property
    ''' <summary>
    ''' Is a message terminator used -default = true
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ConfigurationProperty("UseMessageTerminator", IsRequired:=False, DefaultValue:=True)> _
    Public Property UseMessageTerminator() As Boolean
        Get
            ' When false, SocketClient raises only DataReceived and SocketWriter appends no
            ' terminator.
            Return CBool(Me("UseMessageTerminator"))
        End Get
        Set(ByVal value As Boolean)
            Me("UseMessageTerminator") = value
        End Set
    End Property


    ''' <summary>
    ''' Max message length
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ConfigurationProperty("MaxMessageLength", IsRequired:=False, DefaultValue:=4096)> _
    Public Property MaxMessageLength() As Integer
        Get
            ' The terminator is checked before the limit. With 4096, a message of 4095 bytes plus
            ' its terminator passes, while 4096 bytes without a terminator drop the client.
            Return CInt(Me("MaxMessageLength"))
        End Get
        Set(ByVal value As Integer)
            Me("MaxMessageLength") = value
        End Set
    End Property

    ''' <summary>
    ''' Timeout before connection idle - default is 5 minutes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ConfigurationProperty("IdleTimeout", IsRequired:=False, DefaultValue:="00:05:00")> _
    Public Property IdleTimeout() As TimeSpan
        Get
            ' The configuration system parses the string default 00:05:00 into a TimeSpan.
            Return CType(Me("IdleTimeout"), TimeSpan)
        End Get
        Set(ByVal value As TimeSpan)
            Me("IdleTimeout") = value
        End Set
    End Property


    Public Property SSLCert() As X509Certificate2
        Get
            Return mSSLCert
        End Get
        Set(ByVal value As X509Certificate2)
            mSSLCert = value
        End Set
    End Property


End Class
