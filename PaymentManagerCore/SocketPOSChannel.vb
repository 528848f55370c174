Imports PaymentManagerContracts
Imports System.Threading


''' <summary>
''' SocketPOSChannel class which extends POSChannel class
''' </summary>
''' <remarks></remarks>
Public Class SocketPOSChannel
    Inherits POSChannel

    ''' <summary>
    ''' mPOS with socket pos definition
    ''' </summary>
    ''' <remarks></remarks>
    Private mPOS As PaymentManagerContracts.ISocketPOS

    ''' <summary>
    ''' Constructor for SocketPOSChannel class
    ''' </summary>
    ''' <param name="pos">IPOS</param>
    ''' <param name="paymentManager">IPaymentManager</param>
    ''' <param name="terminalManager">ITerminalManager</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pos As IPOS, ByVal logger As ILogger, ByVal paymentManager As IPaymentManager, terminalManager As ITerminalManager, settings As Settings)
        ' The base class keeps its own private IPOS reference. This class keeps a second reference
        ' typed as ISocketPOS so it can read IPAddress.
        MyBase.New(pos, logger, paymentManager, terminalManager, settings)
        ' This needs pos to implement ISocketPOS, otherwise the conversion throws.
        mPOS = pos
    End Sub


    ''' <summary>
    ''' Overriden method for close bill functionality
    ''' </summary>
    ''' <param name="closeBillMessage">String</param>
    ''' <remarks></remarks>
    Public Overrides Sub CloseBill(ByVal closeBillMessage As String)
        ' The log names the POS's own address, but the message goes to the endpoint in
        ' CloseBillSettings.
        mLogger.WriteLog("Sending CLOSEBILL : " + closeBillMessage + " to Pos -> " + mPOS.IPAddress, 0, LogServiceLibrary.LogLevelType.Info)

        ' A new PosSocketClient is created on each call, with its address and port taken from
        ' settings.
        Dim posSocketClient As PaymentManagerContracts.ISocketClient = New PosSocketClient(mSettings.CloseBillSettings.IPAddress, 0, mSettings.CloseBillSettings.PortNumber, mLogger)
        If posSocketClient IsNot Nothing Then
            ' A failed send is only logged; the caller gets no error and there is no retry.
            If Not posSocketClient.Send(closeBillMessage, True, False) Then
                mLogger.WriteLog("Can not communicate with POS : " + mPOS.Description, 0, LogServiceLibrary.LogLevelType.Info)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overriden method for waiter ID validation
    ''' </summary>
    ''' <param name="waiterIdMessage">String</param>
    ''' <param name="terminalSocketClient">ITerminalSocketClient</param>
    ''' <remarks></remarks>
    Public Overrides Function ValidateWaiterId(ByVal waiterIdMessage As String, ByVal terminalSocketClient As PaymentManagerContracts.ITerminalSocketClient) As String
        mLogger.WriteLog("Validating waiter id : " + waiterIdMessage + " with Pos -> " + mPOS.IPAddress, 0, LogServiceLibrary.LogLevelType.Info)
        ' Waiter checks go to the separate WaiterValidationSettings endpoint.
        Dim posSocketClient As PaymentManagerContracts.ISocketClient = New PosSocketClient(mSettings.WaiterValidationSettings.IPAddress, 0, mSettings.WaiterValidationSettings.PortNumber, mLogger)
        If posSocketClient IsNot Nothing Then
            If Not posSocketClient.Send(waiterIdMessage, True, False) Then
                mLogger.WriteLog("Can not communicate with POS : " + mPOS.Description, 0, LogServiceLibrary.LogLevelType.Info)
                ' If the POS cannot be reached, the waiter is reported valid. For example, "W12"
                ' returns "W12,VALID".
                Return waiterIdMessage + ",VALID"
            Else
                ' Blocks the calling thread for a fixed five seconds so a reply can land in
                ' LastReceived. A reply that arrives after that is not seen.
                Thread.Sleep(5000)
                ' A non-empty reply from the POS is returned unchanged. An empty reply or no reply
                ' falls back to the VALID answer.
                If posSocketClient.LastReceived IsNot Nothing AndAlso Not posSocketClient.LastReceived Is String.Empty Then
                    Return posSocketClient.LastReceived
                Else
                    Return waiterIdMessage + ",VALID"
                End If
            End If
        Else
            Return waiterIdMessage + ",VALID"
        End If
    End Function


End Class
