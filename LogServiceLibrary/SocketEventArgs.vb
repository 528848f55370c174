' Event argument classes for the socket code: one for a complete terminator-delimited message, one
' for a raw read chunk, and three that carry a client or an IP address string.
Imports System.Net.Sockets
Public Class MsgReceivedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Holds the whole message as SocketClient builds it, with the terminator byte included.
    ''' </summary>
    Private _Message() As Byte

    Public Property Message() As Byte()
        Get
            Return _Message
        End Get
        Set(ByVal Value As Byte())
            _Message = Value
        End Set
    End Property
End Class

Public Class DataReceivedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Exactly the bytes from one read, sized to the count read, with no message boundaries
    ''' applied.
    ''' </summary>
    Private _Data() As Byte

    Public Property Data() As Byte()
        Get
            Return _Data
        End Get
        Set(ByVal Value As Byte())
            _Data = Value
        End Set
    End Property
End Class

Public Class ClientDisconnectedEventArgs
    Inherits EventArgs

    Private _Client As SocketClient

    Public Property Client() As SocketClient
        Get
            Return _Client
        End Get
        Set(ByVal Value As SocketClient)
            _Client = Value
        End Set
    End Property
End Class


Public Class ClientTimeoutEventArgs
    Inherits EventArgs

    Private _Client As SocketClient

    Public Property Client() As SocketClient
        Get
            Return _Client
        End Get
        Set(ByVal Value As SocketClient)
            _Client = Value
        End Set
    End Property
End Class

Public Class InvalidIPConnectionEventArgs
    Inherits EventArgs

    Private _IP As String

    Public Property IP() As String
        Get
            Return _IP
        End Get
        Set(ByVal Value As String)
            _IP = Value
        End Set
    End Property
End Class
