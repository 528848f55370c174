' Builds and holds the point-of-sale endpoints described in the settings and relays their events
' to its own subscribers. The constructor creates one SocketPOS or TextPOS per configured route,
' gives each an Id and subscribes to its events. It then builds the close-bill and
' waiter-validation endpoints and stores them on the payment manager. That order matters because
' both first look for a list entry with their configured address. The list, logger, settings,
' status and payment manager are Shared, so constructing another PosManager replaces them for
' every instance.
Imports LogServiceLibrary
Imports PaymentManagerContracts

Public Class PosManager : Implements IPOSManager
    Private Enum Status
        Started
        Stopped
    End Enum

    ''' <summary>
    ''' Written only by StartManager and StopManager; it starts as Stopped.
    ''' </summary>
    Private Shared mStatus As PosManager.Status = PosManager.Status.Stopped
    Private Shared mLogger As ILogger
    ''' <summary>
    ''' Filled once, in route order, by LoadPosConfiguration during construction. The close-bill and
    ''' waiter endpoints are held by the payment manager rather than here.
    ''' </summary>
    Private Shared mListOfPos As List(Of Pos)
    Private Shared mPaymentManager As IPaymentManager
    Private mTerminalManager As ITerminalManager

#Region "Private Shared MEMBERS"
    Private Shared mSettings As PaymentManagerContracts.ISettings
#End Region

#Region "EVENTS"
    Public Event Shutdown As EventHandler(Of ShutdownEventArgs) Implements IPOSManager.Shutdown
    Public Event PosStatusChanged As EventHandler(Of POSStatusChangedEventArgs) Implements IPOSManager.PosStatusChanged
#End Region

#Region "PROPERTIES"
    ''' <summary>
    ''' Serialized to XML afresh on every read, so it reflects the list at that moment.
    ''' </summary>
    Public ReadOnly Property CurrentPos As String Implements IPOSManager.CurrentPos
        Get
            Return Utilities.XmlSerializeObject(mListOfPos)
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New(ByVal logger As ILogger, ByVal paymentManager As IPaymentManager, _
                   ByVal terminalManager As ITerminalManager, ByVal settings As PaymentManagerContracts.ISettings)
        mLogger = logger
        mSettings = settings
        mPaymentManager = paymentManager
        mTerminalManager = terminalManager
        mListOfPos = New List(Of Pos)
        LoadPosConfiguration()
    End Sub
#End Region


    Public Sub StartManager() Implements IPOSManager.StartManager
        mStatus = PosManager.Status.Started
        mLogger.WriteLog("Started the pos manager successfully", 0, LogLevelType.Debug)
    End Sub
    ''' <summary>
    ''' The close-bill and waiter endpoints take part in the text-server pass but not in the socket
    ''' pass, which covers list entries only. OfType also drops either special endpoint when it is
    ''' Nothing.
    ''' </summary>
    Public Sub StopManager() Implements IPOSManager.StopManager
        ' The text servers of the text tills, and of a text close-bill or waiter till, stop with
        ' the manager, so none keeps watching the folder beside the next start's.
        For Each textDevice As TextPOS In mListOfPos.Concat({mPaymentManager.CLOSE_BILL_POS, mPaymentManager.WAITER_VALIDATION_POS}).OfType(Of TextPOS)()
            textDevice.StopTextServer()
        Next
        ' An exception from any disconnect ends the loop and is swallowed. Sockets after that one
        ' are left as they are, but the status still becomes Stopped.
        Try
            For Each posItem As IPOS In mListOfPos
                If posItem.POSType = POSRouteType.SOCKET Then
                    ' Relies on a SOCKET route type meaning the object implements ISocketPOS.
                    Dim socketDevice As ISocketPOS = TryCast(posItem, ISocketPOS)
                    socketDevice.DisconnectPos()
                End If
            Next
        Catch ex As Exception

        End Try

        mStatus = PosManager.Status.Stopped
        mLogger.WriteLog("Stopped the pos manager successfully", 0, LogLevelType.Debug)
    End Sub
    Private Sub ShutdownEventHandler()
        RaiseEvent Shutdown(Me, New ShutdownEventArgs)
    End Sub

    Private Sub PosStatusChangedHandler(sender As Object, e As POSStatusChangedEventArgs)
        RaiseEvent PosStatusChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Returns the first list entry whose Identifier equals the argument, or Nothing. The special
    ''' endpoints are found only if they are also in the list.
    ''' </summary>
    Public Function GetPOS(ByVal ipAddress As String) As IPOS Implements IPOSManager.GetPOS
        For Each _pos In mListOfPos
            If _pos.Identifier = ipAddress Then
                Return _pos
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Acts only on list entries that implement ISocketPOS; an unknown identifier or another type
    ''' does nothing. Client types are compared exactly with GetType, so a subclass of
    ''' PosSocketClient or TextClient counts as a mismatch and is logged and dropped. A text
    ''' endpoint with a TextClient passes the check with no further action here.
    ''' </summary>
    Public Sub ConnectToPos(ByVal ipAddress As String, ByVal client As IClient) Implements IPOSManager.ConnectToPos
        Dim _pos As ISocketPOS
        _pos = TryCast(GetPosByIdentifier(ipAddress), ISocketPOS)
        If _pos IsNot Nothing Then
            If _pos.POSType = POSRouteType.SOCKET Then
                If client.GetType() = GetType(PosSocketClient) Then
                    _pos.ConnectSocketPos(client)
                Else
                    mLogger.WriteLog("Socket pos : " + _pos.Identifier + " tried a text communication. Text request discarded", 0, LogLevelType.Debug)
                    Return
                End If
            ElseIf _pos.POSType = POSRouteType.TEXT Then
                If Not client.GetType() = GetType(TextClient) Then
                    mLogger.WriteLog("Text pos : " + _pos.Identifier + " tried a socket communication. Request discarded", 0, LogLevelType.Debug)
                    Return
                End If
            End If
        End If
    End Sub

    Private Sub LoadPosConfiguration()
        Dim _pos As IPOS
        mLogger.WriteLog("Loading all the pos from configuration..", 0, LogLevelType.Debug)
        Dim listOfPosRoutes As List(Of IPOSRoute) = mSettings.POSRoutes.POSRouteCollection
        If listOfPosRoutes IsNot Nothing Then
            ' The loop variable converts each IPOSRoute to POSRoute, so an entry of another type
            ' raises InvalidCastException. A Method other than SOCKET or TEXT leaves _pos as
            ' Nothing, and that route is skipped.
            For Each _posRoute As POSRoute In listOfPosRoutes
                _pos = Nothing
                Select Case _posRoute.Method
                    Case POSRouteType.SOCKET
                        _pos = New SocketPOS(CType(_posRoute, ISocketPOSRoute), mLogger, mPaymentManager, mTerminalManager, mSettings)
                    Case POSRouteType.TEXT
                        _pos = New TextPOS(CType(_posRoute, ITextPOSRoute), mLogger, mPaymentManager, mTerminalManager, mSettings)
                End Select
                If _pos IsNot Nothing Then
                    _pos.Id = (New PosId()).Id
                    ' When the Id handed out is 9999, PosId.ResetValue(0) is called before the
                    ' next route takes its Id.
                    If (_pos.Id = 9999) Then
                        PosId.ResetValue(0)
                    End If
                    ' The manager re-raises both events with itself as sender, so its subscribers
                    ' see changes from every endpoint.
                    AddHandler _pos.PosStatusChanged, AddressOf PosStatusChangedHandler
                    AddHandler _pos.Shutdown, AddressOf ShutdownEventHandler
                    mLogger.WriteLog("Adding pos -> " + _posRoute.Description + " to pos collection.", 0, LogLevelType.Debug)
                    mListOfPos.Add(_pos)
                End If
            Next
        End If
        ' Must run after the loop, because both loaders begin by looking up their configured
        ' address in the list.
        LoadCloseBillPos()
        LoadWaiterValidationPos()
    End Sub

    Private Sub LoadWaiterValidationPos()
        ' The matching list entry is only a fallback; a SOCKET or TEXT method below replaces it
        ' with a new endpoint. For any other method the fallback stays, and if no entry matched,
        ' the property is still Nothing when its Id is set below.
        mPaymentManager.WAITER_VALIDATION_POS = GetPosByIdentifier(mSettings.WaiterValidationSettings.IPAddress)
        Select Case mSettings.WaiterValidationSettings.Method
            Case POSRouteType.SOCKET
                Dim socketRoute As SocketPOSRoute
                ' Enum.Parse turns the integer value of Method back into the same POSRouteType,
                ' which equals assigning Method directly as LoadCloseBillPos does. The text
                ' variant carries no IP address or port, only the wildcard.
                socketRoute = New SocketPOSRoute With {
                    .Method = CType([Enum].Parse(GetType(POSRouteType), CInt(mSettings.WaiterValidationSettings.Method)), POSRouteType),
                    .IPAddress = mSettings.WaiterValidationSettings.IPAddress,
                    .Description = "WAITER VALIDATION POS",
                    .PortNumber = mSettings.WaiterValidationSettings.PortNumber,
                    .PEDIPAddress = "0.0.0.0"}
                mPaymentManager.WAITER_VALIDATION_POS = New SocketPOS(socketRoute, mLogger, mPaymentManager, mTerminalManager, mSettings)
            Case POSRouteType.TEXT
                Dim textRoute As TextPOSRoute
                textRoute = New TextPOSRoute With {
                    .Method = CType([Enum].Parse(GetType(POSRouteType), CInt(mSettings.WaiterValidationSettings.Method)), POSRouteType),
                    .Wildcard = mSettings.WaiterValidationSettings.Wildcard,
                    .Description = "WAITER VALIDATION POS",
                    .PEDIPAddress = "0.0.0.0"}
                mPaymentManager.WAITER_VALIDATION_POS = New TextPOS(textRoute, mLogger, mPaymentManager, mTerminalManager, mSettings)
        End Select

        mPaymentManager.WAITER_VALIDATION_POS.Id = (New PosId()).Id
        ' Only the status event is forwarded for this endpoint; its Shutdown event is not
        ' subscribed.
        AddHandler mPaymentManager.WAITER_VALIDATION_POS.PosStatusChanged, AddressOf PosStatusChangedHandler
        mLogger.WriteLog("Default pos for waiter validation -> " + mSettings.WaiterValidationSettings.IPAddress, 0, LogLevelType.Debug)

    End Sub

    ''' <summary>
    ''' Same steps as LoadWaiterValidationPos, using the close-bill settings: fallback lookup,
    ''' replacement for SOCKET or TEXT, a new Id, and status forwarding only.
    ''' </summary>
    Private Sub LoadCloseBillPos()
        mPaymentManager.CLOSE_BILL_POS = GetPosByIdentifier(mSettings.CloseBillSettings.IPAddress)
        Select Case mSettings.CloseBillSettings.Method
            Case POSRouteType.SOCKET
                Dim socketRoute As SocketPOSRoute
                socketRoute = New SocketPOSRoute With {
                    .Method = mSettings.CloseBillSettings.Method,
                    .IPAddress = mSettings.CloseBillSettings.IPAddress,
                    .Description = "CLOSE BILL POS",
                    .PortNumber = mSettings.CloseBillSettings.PortNumber,
                    .PEDIPAddress = "0.0.0.0"}
                mPaymentManager.CLOSE_BILL_POS = New SocketPOS(socketRoute, mLogger, mPaymentManager, mTerminalManager, mSettings)
            Case POSRouteType.TEXT
                Dim textRoute As TextPOSRoute
                textRoute = New TextPOSRoute With {
                    .Method = mSettings.CloseBillSettings.Method,
                    .Wildcard = mSettings.CloseBillSettings.Wildcard,
                    .Description = "CLOSE BILL POS",
                    .PEDIPAddress = "0.0.0.0"}
                mPaymentManager.CLOSE_BILL_POS = New TextPOS(textRoute, mLogger, mPaymentManager, mTerminalManager, mSettings)
        End Select


        mPaymentManager.CLOSE_BILL_POS.Id = (New PosId()).Id
        AddHandler mPaymentManager.CLOSE_BILL_POS.PosStatusChanged, AddressOf PosStatusChangedHandler
        mLogger.WriteLog("Default pos to close payments -> " + mSettings.CloseBillSettings.IPAddress, 0, LogLevelType.Debug)
    End Sub

    Private Shared Function GetPosByIdentifier(ByVal identifier As String) As IPOS
        For Each _pos In mListOfPos
            If _pos.Identifier = identifier Then
                Return _pos
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares the Decimal argument with each entry's Id and returns the first match or Nothing.
    ''' </summary>
    Private Shared Function GetPosById(ByVal searchId As Decimal) As IPOS
        For Each _pos In mListOfPos
            If _pos.Id = searchId Then
                Return _pos
            End If
        Next
        Return Nothing
    End Function
End Class
