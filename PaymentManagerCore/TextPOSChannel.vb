Imports PaymentManagerContracts


''' <summary>
''' TextPOSChannel class which extends POSChannel class
''' </summary>
''' <remarks></remarks>
Public Class TextPOSChannel
    Inherits POSChannel

    Private mPOS As PaymentManagerContracts.ITextPOS
    ''' <summary>
    ''' The terminal manager is kept again here because the base class field is private.
    ''' </summary>
    Private mTerminalManager As ITerminalManager

    ''' <summary>
    ''' Constructor for TextPOSChannel class
    ''' </summary>
    ''' <param name="pos">IPOS</param>
    ''' <param name="paymentManager">IPaymentManager</param>
    ''' <param name="terminalManager">ITerminalManager</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pos As IPOS, ByVal logger As ILogger, ByVal paymentManager As IPaymentManager, terminalManager As ITerminalManager, settings As Settings)
        MyBase.New(pos, logger, paymentManager, terminalManager, settings)
        mPOS = pos
        mTerminalManager = terminalManager
    End Sub

    ''' <summary>
    ''' Overriden method for close bill functionality
    ''' </summary>
    ''' <param name="closeBillMessage">String</param>
    ''' <remarks></remarks>
    Public Overrides Sub CloseBill(ByVal closeBillMessage As String)
        mLogger.WriteLog("Writing CLOSEBILL : " + closeBillMessage + " to file", 0, LogServiceLibrary.LogLevelType.Info)
        ' A new TextClient is created from the logger and settings on each call, and the
        ' TextClient decides where the text goes.
        Dim posTextClient As ITextClient = New TextClient(mLogger, mSettings)
        If posTextClient IsNot Nothing Then
            ' A write failure is only logged, and nothing is raised to the caller.
            If Not posTextClient.Send(closeBillMessage) Then
                mLogger.WriteLog("Can not write CLOSEBILL to file : " + mPOS.Description, 0, LogServiceLibrary.LogLevelType.Info)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Overriden method for waiter Id validation
    ''' </summary>
    ''' <param name="waiterIdMessage">String</param>
    ''' <param name="terminalSocketClient">ITerminalSocketClient</param>
    ''' <remarks></remarks>
    Public Overrides Function ValidateWaiterId(ByVal waiterIdMessage As String, ByVal terminalSocketClient As ITerminalSocketClient) As String
        ' Both send paths return "<message>,VALID", so the caller never waits for the text POS to
        ' reply.
        mLogger.WriteLog("Validating waiter id : " + waiterIdMessage + " on text POS", 0, LogServiceLibrary.LogLevelType.Info)
        Dim posTextClient As ITextClient = New TextClient(mLogger, mSettings)
        If posTextClient IsNot Nothing Then
            If Not posTextClient.Send(waiterIdMessage) Then
                mLogger.WriteLog("Can not write waiter validation to file : " + mPOS.Description, 0, LogServiceLibrary.LogLevelType.Info)
                ' On a write failure the waiter is still reported valid, but the terminal is not
                ' registered.
                Return waiterIdMessage + ",VALID"
            Else
                ' On a successful write, the requesting terminal is added to the terminal
                ' manager's awaiting-validation list. Duplicates are not checked here.
                mTerminalManager.TerminalsAwaitingValidation.Add(terminalSocketClient)
                Return waiterIdMessage + ",VALID"
            End If
        End If
        ' Reached only when posTextClient is Nothing, and then the result is an empty string.
        Return String.Empty
    End Function
End Class
