Imports System.Net.Sockets

'''<summary>
'''Represents status of a terminal. Terminal can be either: connected, waiting, processing or disconnected.
'''</summary>
<System.CodeDom.Compiler.GeneratedCode("", "")>
Public Enum TerminalStatus

    ''' <summary>
    ''' CONNECTED is 0, so an uninitialised TerminalStatus field reads as connected. SHUTDOWN is a
    ''' fifth state beyond the four named in the summary.
    ''' </summary>
    CONNECTED

    WAITING

    PROCESSING

    DISCONNECTED

    SHUTDOWN

End Enum

'''<summary>
'''Represents operation, that terminal request ask from POS.
'''</summary>
<System.CodeDom.Compiler.GeneratedCode("", "")>
Public Enum TerminalOperation

    ''' <summary>
    ''' UNKNOWN is 0, so it is the default of an unset TerminalOperation.
    ''' </summary>
    UNKNOWN

    BILLLIST

    GETBILL

    PRINTBILL

    CLOSEBILL

    GETVAT

    RESULT

    WAITERVALIDATION

End Enum

''' <summary>
''' A terminal holds one socket client, one PaymentReference and one pending Operation, which ties a
''' connection to a single payment at a time.
''' </summary>
Public Interface ITerminal

    'raised every time a terminal is disconnected or connected
    Event StatusUpdated As EventHandler(Of TerminalStatusUpdatedEventArgs)

    Event TerminalConnected As EventHandler(Of TerminalConnectedEventArgs)

    Event TerminalDisconnected As EventHandler(Of TerminalDisconnectedEventArgs)

    Property [IPAddress]() As String

    Property [PortNumber]() As Integer

    Property [Status]() As TerminalStatus

    Property [Client]() As ITerminalSocketClient

    Property [TerminalNumber]() As String

    Sub DisconnectTerminal()

    Property [PaymentReference]() As String

    Property [Operation]() As TerminalOperation
    Property [EmployeeId]() As String

End Interface
