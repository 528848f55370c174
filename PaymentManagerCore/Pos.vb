Imports PaymentManagerContracts
Imports System.Xml.Serialization



''' <summary>
''' Pos abstract class with generic pos definition.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class Pos
    Implements IPOS

    Public Event PosStatusChanged As EventHandler(Of POSStatusChangedEventArgs) Implements IPOS.PosStatusChanged
    Public Event Shutdown(ByVal sender As Object, ByVal e As ShutdownEventArgs) Implements IPOS.Shutdown


    Protected mLogger As ILogger

    Public MustOverride ReadOnly Property Identifier As String Implements IPOS.Identifier

    Protected mStatus As POSStatus = POSStatus.DISCONNECTED
    Protected mMessages As New List(Of IMessage)
    Protected mPaymentManager As IPaymentManager
    Protected mTerminalManager As ITerminalManager
    <XmlIgnoreAttribute()> _
    Protected mSettings As ISettings

    Public Sub New()
    End Sub
    ''' <summary>
    '''  Constructor for pos object. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal posRoute As IPOSRoute, ByVal logger As ILogger, ByVal paymentManager As IPaymentManager, terminalManager As ITerminalManager, settings As Settings)
        mLogger = logger
        Description = posRoute.Description
        PEDIPAddress = posRoute.PEDIPAddress
        POSType = posRoute.Method
        mPaymentManager = paymentManager
        mTerminalManager = terminalManager
        mSettings = settings
    End Sub

    ''' <summary>
    '''  Property for post id. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Id As Integer Implements IPOS.Id

    ''' <summary>
    '''  Property for pos status. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Status As POSStatus Implements IPOS.Status
        Get
            Return mStatus
        End Get
        Set(value As POSStatus)
            mStatus = value
            RaiseEvent PosStatusChanged(Me, New POSStatusChangedEventArgs With {.POS = Me, .Status = mStatus})
        End Set
    End Property

    ''' <summary>
    '''  Property for description. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Description As String Implements IPOS.Description


    ''' <summary>
    '''  Property for pos PED Ip address. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PEDIPAddress As String Implements IPOS.PEDIPAddress

    
    ''' <summary>
    '''  Property for pos route type. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property POSType As POSRouteType Implements IPOS.POSType

       
    ''' <summary>
    '''  Property for pos queue. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Messages As List(Of IMessage) Implements IPOS.Messages
        Get
            Return mMessages
        End Get
        Set(value As List(Of IMessage))
            mMessages = value
        End Set
    End Property

    
    ''' <summary>
    '''  Abstract method for close bill. 
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Sub CloseBill(ByVal closeBillMessage As String) Implements IPOS.CloseBill


    ''' <summary>
    '''  Abstract method for waiter validation. 
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Function ValidateWaiterId(ByVal waiterIdMessage As String, ByVal terminalSocketClient As ITerminalSocketClient) As String Implements IPOS.ValidateWaiterId

    ''' <summary>
    '''  Abstract method for  validating sender. 
    ''' </summary>
    ''' <remarks></remarks>
    Public MustOverride Function ValidateSender(ByVal sender As PaymentManagerContracts.IClient) As Boolean Implements IPOS.ValidateSender


    ''' <summary>
    '''  Method for message completion. 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub MessageCompleted(ByVal message As IMessage, ByVal e As EventArgs)
        If message.Sender.ClientType = ClientType.Socket Then
            RemoveSocketPOSMessage(message.Sender)
        ElseIf message.Sender.ClientType = ClientType.Text Then
            RemoveTextPOSMessage(message.Sender)
        End If
    End Sub

    ''' <summary>
    '''  Private method for removing finsihed text message. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveTextPOSMessage(ByVal client As ITextClient)
        For Each message In mMessages
            If message.Sender.ClientType = ClientType.Text Then
                Dim msgClient As ITextClient = TryCast(message.Sender, ITextClient)
                If msgClient.InputFileName = client.InputFileName Then
                    mMessages.Remove(message)
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    '''  Private method for removing finsihed socket message. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveSocketPOSMessage(ByVal client As ISocketClient)
        For Each message In mMessages
            If message.Sender.ClientType = ClientType.Socket Then
                Dim msgClient As ISocketClient = TryCast(message.Sender, ISocketClient)
                If msgClient.IPAddress = client.IPAddress AndAlso msgClient.IncomingPortNumber = client.IncomingPortNumber Then
                    mMessages.Remove(message)
                    Exit Sub
                End If
            End If
        Next
    End Sub

    Protected Sub OnShutdownEvent(ByVal sender As Object, ByVal e As ShutdownEventArgs)
        RaiseEvent Shutdown(sender, e)
    End Sub

End Class
