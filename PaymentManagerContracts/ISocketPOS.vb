Imports System.Net.Sockets

'''<summary>
'''Represents status of a POS. POS can be busy, shutdown, connected, disconnected.
'''</summary>
<System.CodeDom.Compiler.GeneratedCode("", "")>
Public Enum POSStatus

    ''' <summary>
    ''' BUSY is 0, so an unset POSStatus field reads as busy rather than disconnected.
    ''' </summary>
    BUSY

    SHUTDOWN

    CONNECTED

    DISCONNECTED

    ConnectingManager

End Enum


'''<summary>
'''Represents every POS defined in SocketPosRoutes.config with all properties defined in configuration 
'''and additional property - client.
'''</summary>
Public Interface ISocketPOS
    Inherits IPOS

    Property [IPAddress]() As String

    Property [PortNumber]() As Integer

    ''' <summary>
    ''' The client is passed in from outside instead of being created by the POS.
    ''' </summary>
    Sub ConnectSocketPos(ByVal client As ISocketClient)

    Sub DisconnectPos()

End Interface
