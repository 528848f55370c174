' Declares the terminal manager: Connect yields an ITerminal from an address and port, and the
' Send overloads deliver strings to a terminal with growing control over message type, size, fresh
' sockets, acknowledgement, response and timeout. StartManager and StopManager bracket its
' running, events report terminals connecting and disconnecting, and a list holds payments to
' send.
Imports System.Net.Sockets

Public Interface ITerminalManager

    Event TerminalConnected As EventHandler(Of TerminalConnectedEventArgs)

    Event TerminalDisconnected As EventHandler(Of TerminalDisconnectedEventArgs)

    Property [ListOfPaymentsToSend]() As List(Of IPayment)

    Function Connect(ByVal ipAddress As String, ByVal portNumber As Integer) As ITerminal

    Function Send(ByVal terminal As ITerminal, ByVal message As String) As Boolean

    Function Send(ByVal terminal As ITerminal, ByVal message As String, ByVal messageType As String, ByVal size As Integer, ByVal forceNewSocket As Boolean) As Boolean

    Function Send(ByVal terminal As ITerminal,
                  ByVal message As String,
                  ByVal messageType As String,
                  ByVal size As Integer,
                  ByVal forceNewSocket As Boolean,
                  ByVal waitForAcknowledgement As Boolean,
                  ByVal waitForResponse As Boolean,
                  ByVal timeout As Integer) As Boolean

    Sub StartTerminalCommunication(ByVal client As ITerminalSocketClient)

    Sub StartManager()

    Sub StopManager()

    Property [ConnectedTerminals]() As String

    ''' <summary>
    ''' These clients share the ITerminalSocketClient type that SendWaiterValidationResponse takes
    ''' as its target.
    ''' </summary>
    Property [TerminalsAwaitingValidation]() As List(Of ITerminalSocketClient)

    '2013-02-06
    Sub SendWaiterValidationResponse(ByVal message As String, ByVal t As ITerminalSocketClient)

End Interface
