Imports PaymentManagerContracts
Imports LogServiceLibrary

''' <summary>
''' POS reached over a network socket and identified by its IP address.
''' </summary>
Public Class SocketPOS
    Inherits Pos
    Implements ISocketPOS

#Region " PUBLIC PROPERTIES  "
    ''' <summary>
    ''' The port is not part of the identifier, so two routes differing only in port share it.
    ''' </summary>
    Public Overrides ReadOnly Property Identifier As String
        Get
            Return IPAddress
        End Get
    End Property
    Public Property IPAddress As String Implements ISocketPOS.IPAddress
    Public Property PortNumber As Integer Implements ISocketPOS.PortNumber
#End Region

    ''' <summary>
    ''' The till's latest connection. Only its disconnection marks the POS disconnected.
    ''' </summary>
    Private mClient As ISocketClient

#Region " PRIVATE METHODS  "

    ''' <summary>
    ''' Only Socket clients are accepted. Anything else throws before Status changes.
    ''' </summary>
    Public Sub ConnectSocketPos(ByVal client As ISocketClient) Implements ISocketPOS.ConnectSocketPos
        If client IsNot Nothing AndAlso client.ClientType = ClientType.Socket Then
            AddHandler client.ClientDisconnected, AddressOf ClientDisconnectedEventHandler
            AddHandler client.MessageReceived, AddressOf MessageReceivedEventHandler
            mClient = client
        Else
            Throw New ArgumentException("Invalid client object")
        End If
        Status = POSStatus.CONNECTED
    End Sub

    Public Sub DisconnectPos() Implements ISocketPOS.DisconnectPos
        ' Waits about 5 s, polling every second, for a running waiter validation to end. Status
        ' becomes Disconnected either way.
        Dim timer As DateTime = Date.Now.AddSeconds(5)
        While Status = POSStatus.ConnectingManager And Date.Now < timer
            System.Threading.Thread.Sleep(1000)
        End While
        Status = POSStatus.DISCONNECTED
    End Sub

    ''' <summary>
    ''' This handler manage the disconnection of socket POS
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ClientDisconnectedEventHandler(ByVal sender As Object, ByVal e As PaymentManagerContracts.ClientDisconnectedEventArgs)
        ' A till connects anew for each message, so an earlier connection that closes once the next
        ' one is open leaves the POS connected.
        If e.Client Is mClient Then
            Status = POSStatus.DISCONNECTED
        End If
        ' Unsubscribing both handlers stops the dropped client from reaching this POS. The sender
        ' is assumed to be an ISocketClient.
        RemoveHandler e.Client.MessageReceived, AddressOf MessageReceivedEventHandler

        Dim disconnectedClient As ISocketClient = TryCast(e.Client, ISocketClient)
        'Disconnect the client from the socket
        disconnectedClient.Disconnect()
        RemoveHandler disconnectedClient.ClientDisconnected, AddressOf ClientDisconnectedEventHandler
    End Sub

    ''' <summary>
    ''' Runs on the thread that raised MessageReceived. It blocks in 100 ms steps, with no limit,
    ''' while ValidateWaiterId holds ConnectingManager.
    ''' </summary>
    Private Sub MessageReceivedEventHandler(ByVal sender As Object, ByVal e As MessageReceivedEventArgs)
        'If the reader is expecting the POS and another client have ended to send the message then
        'it need to wait until the POS reader task have done to get the info about the POS to manage the message correctly
        While mStatus = POSStatus.ConnectingManager
            ' The POS is being searched
            'the code wait until the POS info is retrieved
            System.Threading.Thread.Sleep(100)
        End While

        Status = POSStatus.CONNECTED


        'Instantiate a new message with the new string
        Dim newMessage As Message = New Message(e.Message, e.Client, CType(Nothing, IClient))

        'Assign the handler for the close message method that will close the current message and alter the status of
        'the file according to the success or unsuccess of the send of the close frame to the terminal
        AddHandler newMessage.MessageCompleted, AddressOf MessageCompleted


        ' Set to Ready before it is added, so ValidateClient ignores this message.
        newMessage.Status = MessageStatus.RECEIVED

        'Make a copy of the current message for the processors possible load balance
        mMessages.Add(newMessage)

        'Instantiate a POS channel and load it with the new message for the processing
        Dim posChannel As IPOSChannel = New SocketPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, CType(mSettings, Settings))
        AddHandler posChannel.Shutdown, AddressOf ShutdownEventHandler
        posChannel.ProcessMessage(newMessage)

        Status = POSStatus.CONNECTED


    End Sub

#End Region

#Region " PUBLIC METHODS  "


    Public Sub New()
        'This overload constructor is needed by the serilization class to save the status to disk
    End Sub


    Public Sub New(ByVal posRoute As ISocketPOSRoute, ByVal logger As ILogger, ByVal paymentManager As IPaymentManager, ByVal terminalManager As ITerminalManager, ByVal settings As Settings)
        MyBase.New(posRoute, logger, paymentManager, terminalManager, settings)
        Me.IPAddress = posRoute.IPAddress
        Me.PortNumber = posRoute.PortNumber
        ValidatePos()
    End Sub

    Private Sub ValidatePos()
        Dim address As System.Net.IPAddress = Nothing
        If Not IPAddress Is Nothing Or Not IPAddress Is String.Empty Then
            If Not System.Net.IPAddress.TryParse(IPAddress, address) Then
                Throw New ArgumentException("Invalid IP address")
            End If

        End If

        ' Ports 0 to 65535 inclusive are accepted.
        If PortNumber < 0 OrElse PortNumber > 65535 Then
            Throw New ArgumentException("Invalid port number")
        End If


    End Sub


    Public Overrides Sub CloseBill(ByVal closeBillMessage As String)
        Dim posChannel As IPOSChannel = New SocketPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, CType(mSettings, Settings))
        posChannel.CloseBill(closeBillMessage)
    End Sub

    Public Overrides Function ValidateWaiterId(waiterIdMessage As String, terminalSocketClient As ITerminalSocketClient) As String
        ' ConnectingManager makes incoming messages wait until the validation finishes.
        mStatus = POSStatus.ConnectingManager
        Dim posChannel As IPOSChannel = New SocketPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, CType(mSettings, Settings))
        Dim result As String = posChannel.ValidateWaiterId(waiterIdMessage, terminalSocketClient)
        mStatus = POSStatus.CONNECTED
        Return result
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim otherPOS As SocketPOS = TryCast(obj, SocketPOS)
        If otherPOS IsNot Nothing Then
            ' PEDIPAddress takes part in equality along with the route fields.
            If otherPOS.Description = Me.Description AndAlso otherPOS.POSType = Me.POSType AndAlso otherPOS.IPAddress = Me.IPAddress AndAlso otherPOS.PortNumber = Me.PortNumber AndAlso otherPOS.PEDIPAddress = Me.PEDIPAddress Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Overrides Function ValidateSender(ByVal client As IClient) As Boolean
        Return ValidateClient(CType(client, ISocketClient))
    End Function

    ''' <summary>
    ''' Never returns False. A non-Ready message from the same IP and incoming port makes it throw a
    ''' ValidationException carrying the reply text.
    ''' </summary>
    Private Function ValidateClient(ByVal client As ISocketClient) As Boolean

        For Each message As IMessage In Me.Messages
            If ((message.Status <> MessageStatus.RECEIVED)) Then
                If (client.IPAddress = message.SocketClient.IPAddress AndAlso (client.IncomingPortNumber = message.SocketClient.IncomingPortNumber)) Then
                    Throw New ValidationException("-26,1,,,,,,,,,,,,,,,,Invalid Channel,,,")
                End If
            End If
        Next

        Return True

    End Function

    Private Sub ShutdownEventHandler()
        ' Status returns to CONNECTED before the shutdown is forwarded.
        Status = POSStatus.CONNECTED
        OnShutdownEvent(Me, New ShutdownEventArgs())
    End Sub

#End Region

End Class
