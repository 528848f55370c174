''' <summary>
''' Lists the two kinds of POS route: socket and text.
''' </summary>
<System.CodeDom.Compiler.GeneratedCode("", "")>
Public Enum POSRouteType
    SOCKET
    TEXT
End Enum
