Imports PaymentManagerContracts
Imports System.Text

''' <summary>
''' Represents the basic data unit for communication.  Has request and response data, source and destination as well
''' as the type of message.  Is able to build a message
''' </summary>
''' <remarks></remarks>
Public Class Message
    Implements IMessage
    ''' <summary>
    ''' Holds one comma-separated request and its response, and exposes both as field arrays that
    ''' are split on each read and rejoined on each write. The message type is parsed from the first
    ''' request field. Setting the status to COMPLETED or CANCELLED raises MessageCompleted. The
    ''' sender is typed as a generic client and can be viewed as a socket client or a text client.
    ''' </summary>
    Public Property Request As String Implements IMessage.Request
    Public Property Response As String Implements IMessage.Response

    Private mMessageType As MessageType
    Public ReadOnly Property MessageType As MessageType Implements IMessage.MessageType
        Get
            ' Parsed on every read, e.g. a request starting "B," gives MessageType.B, while an
            ' unrecognised first field throws UNKNOWN MESSAGE.
            If [Enum].TryParse(Of MessageType)(RequestContents(0).ToString(), mMessageType) Then
                Return mMessageType
            End If
            Throw New ValidationException("UNKNOWN MESSAGE")
        End Get
    End Property
    Public Property MessageProcessor As IMessageProcessor Implements IMessage.MessageProcessor

    Public Property RequestContents As String() Implements IMessage.RequestContents
        Get
            ' Re-split on each access, so changes made to a returned array are not kept, e.g.
            ' "B,1,01" gives three fields.
            Return Me.Request.Split(",")
        End Get
        Set(ByVal value As String())
            Me.Request = BuildMessage(value)
        End Set
    End Property

    Public Property ResponseContents As String() Implements IMessage.ResponseContents
        Get
            Return Me.Response.Split(",")
        End Get
        Set(ByVal value As String())
            Me.Response = BuildMessage(value)
        End Set

    End Property
    Public Property Sender As IClient Implements IMessage.Sender
    Public Property Receiver As IClient Implements IMessage.Receiver

    Private Function BuildMessage(data As String()) As String
        Dim outPut As New StringBuilder
        If data IsNot Nothing AndAlso data IsNot String.Empty Then
            For i = 0 To data.Length - 1
                outPut.Append(data(i))
                outPut.Append(",")
            Next
            ' Drops the comma appended after the last field, so ["B","1"] becomes "B,1".
            outPut.Remove(outPut.Length - 1, 1)
            Return outPut.ToString
        End If
        Return String.Empty
    End Function

    Public Sub New(data As String, sender As IClient, receiver As IClient)

        ' A missing request is rejected, so a message built this way always has request text to
        ' parse.
        If data IsNot Nothing AndAlso data IsNot String.Empty Then
            Me.Request = data
            Me.Sender = sender
            Me.Receiver = receiver
        Else
            Throw New ValidationException("UNKNOWN MESSAGE")
        End If
    End Sub
    Public Sub New()

    End Sub

    Private mStatus As MessageStatus
    Public Property Status As MessageStatus Implements IMessage.Status
        Get
            Return mStatus
        End Get
        Set(value As MessageStatus)
            mStatus = value
            If value = MessageStatus.COMPLETED Or value = MessageStatus.CANCELLED Then
                ' Raised with Nothing as its arguments.
                RaiseEvent MessageCompleted(Me, Nothing)
            End If
        End Set
    End Property

    Public Event MessageCompleted As EventHandler(Of MessageCompletedEventArgs) Implements IMessage.MessageCompleted

    Public Property Payment As IPayment Implements IMessage.Payment

    Public ReadOnly Property SocketClient As ISocketClient Implements IMessage.SocketClient
        Get
            ' Nothing when the sender is not a socket client.
            Return TryCast(Sender, ISocketClient)
        End Get
    End Property

    Public ReadOnly Property TextClient As ITextClient Implements IMessage.TextClient
        Get
            Return TryCast(Sender, ITextClient)
        End Get
    End Property
End Class
