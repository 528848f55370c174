Imports LogServiceLibrary
Imports PaymentManagerContracts

''' <summary>
''' Each incoming message gets its own channel, and each channel's Shutdown raises this POS's
''' shutdown event.
''' </summary>
Public Class SocketPOS : Inherits Pos : Implements ISocketPOS

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal posRoute As ISocketPOSRoute, ByVal logger As PaymentManagerContracts.ILogger, ByVal paymentManager As PaymentManagerContracts.IPaymentManager, ByVal terminalManager As PaymentManagerContracts.ITerminalManager, ByVal settings As Settings)
        MyBase.New(posRoute, logger, paymentManager, terminalManager, settings)
        ' Address and port are copied from the route before ValidatePos, which reads them from
        ' these properties.
        IPAddress = posRoute.IPAddress
        PortNumber = posRoute.PortNumber
        ValidatePos()
    End Sub

    ''' <summary>
    ''' Only the address identifies the route, so two routes differing only by port share an
    ''' identifier.
    ''' </summary>
    Public Overrides ReadOnly Property Identifier As String Implements IPOSRoute.Identifier
        Get
            Return IPAddress
        End Get
    End Property
    Public Property IPAddress As String Implements ISocketPOS.IPAddress
    Public Property PortNumber As Integer Implements ISocketPOS.PortNumber

    Public Sub ConnectSocketPos(ByVal client As ISocketClient) Implements IPOS.ConnectPOS
        ' Only socket clients are accepted. Any other client, or Nothing, throws before a
        ' handler is attached or the status changes.
        If client IsNot Nothing AndAlso client.ClientType = ClientType.Socket Then
            AddHandler client.ClientDisconnected, AddressOf ClientDisconnectedEventHandler
            AddHandler client.MessageReceived, AddressOf MessageReceivedEventHandler
        Else
            Throw New ArgumentException("Invalid client object")
        End If
        Status = POSStatus.Connected
    End Sub

    Public Sub DisconnectPos() Implements IPOS.DisconnectPOS
        ' This is a deadline, not a start time. It waits up to about five seconds, polling
        ' each second, for a running waiter ID check to finish before shutting down.
        Dim startTime = DateTime.Now.AddSeconds(5)
        While Status = POSStatus.Initialising And DateTime.Now < startTime
            Threading.Thread.Sleep(1000)
        End While
        Status = POSStatus.ShuttingDown
    End Sub

    Private Sub ClientDisconnectedEventHandler(ByVal sender As System.Object, ByVal e As PaymentManagerContracts.ClientDisconnectedEventArgs)
        Status = POSStatus.ShuttingDown
        ' unhook
        RemoveHandler e.Client.MessageReceived, AddressOf MessageReceivedEventHandler
        Dim socketClient = TryCast(e.Client, ISocketClient)
        socketClient.Disconnect()
        RemoveHandler socketClient.ClientDisconnected, AddressOf ClientDisconnectedEventHandler
        Return
    End Sub

    'Will be triggered from client
    Private Sub MessageReceivedEventHandler(ByVal sender As Object, ByVal e As MessageReceivedEventArgs)
        ' Incoming messages wait here while ValidateWaiterId holds the status at Initialising.
        While mStatus = PaymentManagerContracts.POSStatus.Initialising
            Threading.Thread.Sleep(100)
        End While
        Status = POSStatus.Connected
        Dim message As New Message(e.Message, e.Client, Nothing)
        AddHandler message.MessageCompleted, AddressOf MessageCompleted
        message.Status = MessageStatus.Incomplete
        mMessages.Add(message)

        Dim socketChannel As IPOSChannel
        socketChannel = New SocketPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, mSettings)
        AddHandler socketChannel.Shutdown, AddressOf ShutdownEventHandler
        socketChannel.ProcessMessage(message)
        Status = POSStatus.Connected
        Return
    End Sub

    ''' <summary>
    ''' Called from the constructor, so a route whose address does not parse or whose port lies
    ''' outside 0 to 65535 throws before the POS is used.
    ''' </summary>
    Private Sub ValidatePos()
        Dim tempAddress As Net.IPAddress = Nothing
        If Not (IPAddress IsNot Nothing Or IPAddress IsNot String.Empty) OrElse Not Net.IPAddress.TryParse(IPAddress, tempAddress) Then
            Throw New ArgumentException("Invalid IP address")
        End If
        If PortNumber < 0 OrElse PortNumber > 65535 Then
            Throw New ArgumentException("Invalid port number")
        End If
    End Sub

    Public Overrides Sub CloseBill(ByVal closeBillMessage As String)
        Dim chnl As IPOSChannel = New SocketPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, mSettings)
        chnl.CloseBill(closeBillMessage)
    End Sub

    Public Overrides Function ValidateWaiterId(ByVal waiterIdMessage As String, ByVal terminalSocketClient As ITerminalSocketClient) As String
        ' Initialising makes message handlers wait, and makes DisconnectPos hold off, until
        ' the check returns.
        mStatus = POSStatus.Initialising
        Dim chnl As IPOSChannel = New SocketPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, mSettings)
        Dim rep = chnl.ValidateWaiterId(waiterIdMessage, terminalSocketClient)
        mStatus = POSStatus.Connected
        Return rep
    End Function

    ''' <summary>
    ''' Equal when description, type, address, port and PED address all match.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim myObj As SocketPOS = TryCast(obj, SocketPOS)
        If myObj IsNot Nothing Then
            If myObj.Description = Description Then
                If myObj.POSType = POSType Then
                    If myObj.IPAddress = IPAddress Then
                        If myObj.PortNumber = PortNumber Then
                            If myObj.PEDIPAddress = PEDIPAddress Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return False
    End Function

    Public Overrides Function ValidateSender(ByVal client As IClient) As Boolean
        Return ValidateClient(client)
    End Function

    Private Function ValidateClient(ByVal client As ISocketClient) As Boolean
        ' A sender whose address and incoming port match any message no longer incomplete is
        ' rejected with the -26 reply.
        For Each message As IMessage In Messages
            If message.Status <> MessageStatus.Incomplete Then
                If client.IPAddress = message.SocketClient.IPAddress AndAlso client.IncomingPortNumber = message.SocketClient.IncomingPortNumber Then
                    Throw New ValidationException("-26,1,,,,,,,,,,,,,,,,Invalid Channel,,,")
                End If
            End If
        Next
        Return True
    End Function

    Private Sub ShutdownEventHandler()
        ' Status returns to Connected before listeners get the shutdown event.
        Status = POSStatus.Connected
        OnShutdownEvent(Me, New ShutdownEventArgs)
    End Sub
End Class
