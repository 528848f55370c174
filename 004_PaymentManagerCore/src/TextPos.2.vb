Imports PaymentManagerContracts
Imports LogServiceLibrary

''' <summary>
''' Each incoming message gets its own channel, and each channel's Shutdown raises this POS's
''' shutdown event.
''' </summary>
Public Class TextPOS : Inherits Pos : Implements ITextPOS
    Public Sub New(ByVal posRoute As ITextPOSRoute, ByVal logger As ILogger, ByVal paymentManager As IPaymentManager, ByVal terminalManager As ITerminalManager, ByVal settings As Settings)
        MyBase.New(posRoute, logger, paymentManager, terminalManager, settings)
        Wildcard = posRoute.Wildcard
        mLogger = logger
        ValidatePOS()
        ' Validation runs first, so the text server never starts for a missing wildcard. A
        ' failure starting it propagates out of the constructor.
        AddTextHandler(settings)
    End Sub

    Public Overrides ReadOnly Property Identifier As String Implements IPOSRoute.Identifier
        Get
            Return Wildcard
        End Get
    End Property

    Public Property Wildcard As String Implements ITextPOS.Wildcard

    Private Sub ValidatePOS()
        ' Nothing or an empty string is rejected, but a wildcard of spaces passes.
        If Me.Wildcard Is Nothing OrElse Me.Wildcard.Length < 1 Then
            Throw New ArgumentException("Wildcard not provided for text pos")
        End If
    End Sub

    Private Sub AddTextHandler(ByVal settings As PaymentManagerContracts.ISettings)
        Try
            ' The server starts only for Text route types. Other types leave no server and the
            ' status untouched.
            If Me.POSType = PaymentManagerContracts.POSRouteType.Text Then
                mLogger.WriteLog("Creating new text server..", 0, LogLevelType.Fine)
                mTextServer = New TextServer(settings, mLogger, Me.Wildcard)
                AddHandler mTextServer.NewFileEvent, AddressOf NewFileReceivedHandler
                mTextServer.StartServer()
                Status = POSStatus.Connected
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub NewFileReceivedHandler(ByVal sender As Object, ByVal e As PaymentManagerContracts.NewFileEventArgs)
        If e.Client IsNot Nothing Then
            ' Hooks each new file's client so its messages go through
            ' MessageReceivedEventHandler. A file event with no client is ignored.
            AddHandler e.Client.MessageReceived, AddressOf MessageReceivedEventHandler
        End If
    End Sub

    Private Sub MessageReceivedEventHandler(ByVal sender As Object, ByVal e As PaymentManagerContracts.MessageReceivedEventArgs)
        ' Messages wait here while ValidateWaiterId holds the status at Initialising.
        While mStatus = PaymentManagerContracts.POSStatus.Initialising
            Threading.Thread.Sleep(100)
        End While
        Status = POSStatus.Connected
        Dim message As New Message(e.Message, e.Client, Nothing)
        AddHandler message.MessageCompleted, AddressOf MessageCompleted
        message.Status = PaymentManagerContracts.MessageStatus.Incomplete
        mMessages.Add(message)

        Dim textChannel As IPOSChannel
        textChannel = New TextPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, mSettings)
        AddHandler textChannel.Shutdown, AddressOf ShutdownEventHandler
        textChannel.ProcessMessage(message)
        Status = POSStatus.Connected
        Return
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub CloseBill(ByVal closeBillMessage As String)
        Dim chnl As IPOSChannel = New TextPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, mSettings)
        chnl.CloseBill(closeBillMessage)
    End Sub

    Public Overrides Function ValidateWaiterId(ByVal waiterIdMessage As String, ByVal terminalSocketClient As ITerminalSocketClient) As String
        ' Initialising makes message handlers wait until the check returns.
        mStatus = POSStatus.Initialising
        Dim chnl As IPOSChannel = New TextPOSChannel(Me, mLogger, mPaymentManager, mTerminalManager, mSettings)
        ' Unlike CloseBill, the waiter check channel's Shutdown is hooked, so this check can
        ' raise the shutdown event.
        AddHandler chnl.Shutdown, AddressOf ShutdownEventHandler
        Dim rep = chnl.ValidateWaiterId(waiterIdMessage, terminalSocketClient)
        mStatus = POSStatus.Connected
        Return rep
    End Function

    ''' <summary>
    ''' Equal when description, type, wildcard and PED address all match.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim myObj As TextPOS = TryCast(obj, TextPOS)
        If myObj IsNot Nothing Then
            If myObj.Description = Description Then
                If myObj.POSType = POSType Then
                    If myObj.Wildcard = Wildcard Then
                        If myObj.PEDIPAddress = PEDIPAddress Then
                            Return True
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

    Private Function ValidateClient(ByVal client As ITextClient) As Boolean
        ' A file whose input name matches any message no longer incomplete is rejected with
        ' the -26 reply.
        For Each message As IMessage In Messages
            If message.Status <> MessageStatus.Incomplete Then
                If client.InputFileName = message.TextClient.InputFileName Then
                    Throw New ValidationException("-26,1,,,,,,,,,,,,,,,,Invalid Channel,,,")
                End If
            End If
        Next
        Return True
    End Function

    Private Sub ShutdownEventHandler()
        OnShutdownEvent(Me, New ShutdownEventArgs)
    End Sub
End Class
