Imports PaymentManagerContracts

''' <summary>
''' POS fed by dropped text files and identified by its Wildcard.
''' </summary>
Public Class TextPOS
    Inherits Pos
    Implements ITextPOS


#Region " PRIVATE VARIABLES  "
    Private mTextServer As ITextServer
#End Region

#Region " PUBLIC PROPERTIES  "
    Public Overrides ReadOnly Property Identifier As String
        Get
            Return Wildcard
        End Get
    End Property
    Public Property Wildcard As String Implements ITextPOS.Wildcard
#End Region

#Region " PRIVATE METHODS  "
    Public Sub New(ByVal posRoute As ITextPOSRoute, ByVal logger As ILogger, ByVal paymentManager As IPaymentManager, ByVal terminalManager As ITerminalManager, ByVal settings As Settings)
        MyBase.New(posRoute, logger, paymentManager, terminalManager, settings)
        ' Wildcard is set before validation, and validation runs before any text server starts. A
        ' missing wildcard throws before files are watched.
        Wildcard = posRoute.Wildcard
        mLogger = logger
        ValidatePos()
        AddTextHandler(settings)
    End Sub


    Private Sub ValidatePos()
        If Wildcard Is Nothing OrElse Wildcard.Length <= 0 Then
            Throw New ArgumentException("Wildcard not provided for text pos")
        End If
    End Sub

    Private Sub AddTextHandler(ByVal settings As ISettings)
        Try
            'Start the threads if there is no previous activity
            If POSType = POSRouteType.TEXT Then
                mLogger.WriteLog("Creating new text server..", 0, LogServiceLibrary.LogLevelType.Information)
                mTextServer = New TextServer(settings, mLogger, Wildcard)
                ' Subscribing before StartServer routes files found at start through this handler
                ' too.
                AddHandler mTextServer.NewFileEvent, AddressOf NewFileReceivedHandler
                mTextServer.StartServer()
                Status = POSStatus.CONNECTED
            End If
        Catch ex As Exception
            ' Rethrown unchanged, so constructor callers see the original exception.
            Throw
        End Try
    End Sub

    Private Sub NewFileReceivedHandler(ByVal sender As Object, ByVal e As NewFileEventArgs)
        ' Clients without a client object are ignored. Each file client is subscribed once, here.
        If Not e.Client Is Nothing Then
            AddHandler e.Client.MessageReceived, AddressOf MessageReceivedEventHandler
        End If
    End Sub


    Private Sub MessageReceivedEventHandler(ByVal sender As Object, ByVal e As MessageReceivedEventArgs)
        'If the reader is expecting the POS and another client have ended to send the message then
        'it need to wait until the POS reader task have done to get the info about the POS to manage the message correctly
        While mStatus = POSStatus.ConnectingManager
            ' Same unbounded wait as the socket POS, while ValidateWaiterId holds
            ' ConnectingManager.
            System.Threading.Thread.Sleep(100)
        End While
        Status = POSStatus.CONNECTED


        'Instantiate a new message with the new string
        Dim newMessage As Message = New Message(e.Message, e.Client, CType(Nothing, IClient))

        'Assign the handler for the close message method that will close the current message and alter the status of
        'the file according to the success or unsuccess of the send of the close frame to the terminal
        AddHandler newMessage.MessageCompleted, AddressOf MessageCompleted


        ' Set to Ready before it is added, so ValidateClient skips this message.
        newMessage.Status = MessageStatus.RECEIVED

        'Make a copy of the current message for the processors possible load balance
        mMessages.Add(newMessage)

        'Instantiate a POS channel and load it with the new message for the processing
        Dim posChannel As IPOSChannel = New TextPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, CType(mSettings, Settings))
        AddHandler posChannel.Shutdown, AddressOf ShutdownEventHandler
        posChannel.ProcessMessage(newMessage)

        Status = POSStatus.CONNECTED

    End Sub

#End Region

#Region " PUBLIC METHODS  "

    Public Sub New()
        'This overload constructor is needed by the serilization class to save the status to disk
    End Sub

    Public Overrides Sub CloseBill(ByVal closeBillMessage As String)
        Dim posChannel As IPOSChannel = New TextPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, CType(mSettings, Settings))
        posChannel.CloseBill(closeBillMessage)
    End Sub

    Public Overrides Function ValidateWaiterId(ByVal waiterIdMessage As String, ByVal terminalSocketClient As ITerminalSocketClient) As String
        mStatus = POSStatus.ConnectingManager
        Dim posChannel As IPOSChannel = New TextPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, CType(mSettings, Settings))
        ' The channel's Shutdown event is also handled during waiter validation.
        AddHandler posChannel.Shutdown, AddressOf ShutdownEventHandler
        Dim result As String = posChannel.ValidateWaiterId(waiterIdMessage, terminalSocketClient)
        mStatus = POSStatus.CONNECTED
        Return result
    End Function

    Public Sub StopTextServer()
        If mTextServer IsNot Nothing Then
            mTextServer.StopServer()
        End If
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim otherPOS As TextPOS = TryCast(obj, TextPOS)
        If otherPOS IsNot Nothing Then
            ' Wildcard takes the place of IP and port in equality.
            If otherPOS.Description = Me.Description AndAlso otherPOS.POSType = Me.POSType AndAlso otherPOS.Wildcard = Me.Wildcard AndAlso otherPOS.PEDIPAddress = Me.PEDIPAddress Then
                Return True
            End If
        End If
        Return False
    End Function


    Public Overrides Function ValidateSender(ByVal client As IClient) As Boolean
        Return ValidateClient(CType(client, ITextClient))
    End Function

    ''' <summary>
    ''' A non-Ready message from the same input file throws. A sender is never rejected with False.
    ''' </summary>
    Private Function ValidateClient(ByVal client As ITextClient) As Boolean
        For Each message As IMessage In Me.Messages
            If ((message.Status <> MessageStatus.RECEIVED)) Then
                If (client.InputFileName = message.TextClient.InputFileName) Then
                    Throw New ValidationException("-26,1,,,,,,,,,,,,,,,,Invalid Channel,,,")
                End If
            End If
        Next
        Return True
    End Function


    Private Sub ShutdownEventHandler()
        ' Unlike the socket POS, Status is not reset before forwarding.
        OnShutdownEvent(Me, New ShutdownEventArgs())
    End Sub
#End Region

End Class
