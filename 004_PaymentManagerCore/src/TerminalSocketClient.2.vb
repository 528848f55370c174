Option Explicit On
Option Strict On

Imports System.Text
Imports System.Threading
Imports System.Net.Sockets
Imports LogServiceLibrary
Imports PaymentManagerContracts

''' <summary>
''' Flow per exchange: an optional header line, the body sent in chunks, then DONE. The receive
''' callback sets the flags below, and the wait loops poll them every 500 ms.
''' </summary>
Public Class TerminalSocketClient
    Inherits SocketClient
    Implements ITerminalSocketClient

    ''' <summary>
    ''' These flags are written on the receive callback's thread and read by the sending thread.
    ''' They are plain fields with no lock.
    ''' </summary>
    Private mAckReceived As Boolean = False
    Private mResponseReceived As Boolean = False
    Private mSendTimeOut As Boolean = False
    Private mWaitingResponse As Boolean = False

    Public Overrides ReadOnly Property ClientType As ClientType
        Get
            Return PaymentManagerContracts.ClientType.ClientTypeTerminal
        End Get
    End Property

    Public Sub New(ByVal ip As String, ByVal port As Integer, logger As ILogger)
        MyBase.New(ip, port, 25000, logger)
    End Sub

    Public Sub New(ByVal socket As Socket, logger As ILogger)
        MyBase.New(socket, 25000, logger)
    End Sub

    Protected Overrides Sub StartReceive(ByVal ar As IAsyncResult)
        Dim data() As Byte = New Byte(4096) {}
        Dim message As String
        Dim byteReceived As Integer
        Dim ev As ClientDisconnectedEventArgs
        Dim evReceived As MessageReceivedEventArgs

        Try

            If Socket Is Nothing Then Exit Sub

            If Socket.Connected = False Then

                ev = New ClientDisconnectedEventArgs
                ev.Client = CType(Me, IClient)

                Me.OnClientDisconnected(ev)
                Exit Sub

            End If

            byteReceived = Socket.EndReceive(ar)

            If byteReceived < 1 Then

                ev = New ClientDisconnectedEventArgs
                ev.Client = CType(Me, IClient)

                Me.OnClientDisconnected(ev)
                Exit Sub

            End If

            ' Sizes data to the exact count so GetString decodes only this read. For example, 12
            ' bytes received gives data(0 To 11).
            ReDim data(byteReceived - 1)

            Array.Copy(Buffer, data, byteReceived)

            message = Encoding.Default.GetString(data)

            Logger.WriteLog("RX : " & Socket.RemoteEndPoint.ToString() & " - " & message, 0, LogLevelType.Debug)

            ' A reply whose first four characters trim to -142 is thrown, so it ends in
            ' ClientDisconnected rather than in a message event.
            If Trim(Left(message, 4)) = "-142" Then
                mSendTimeOut = True
                Throw New TimeoutException("Receive timed out")
            Else
                mSendTimeOut = False
            End If
            ' Chr(6) is ASCII ACK. Only the ACK is recorded, and the rest of that read is dropped.
            ' Another receive is started only while a response is awaited.
            If message.Substring(0, 1) = Chr(6) Then

                mAckReceived = True

                If mWaitingResponse Then
                    Socket.BeginReceive(Buffer, 0, 4096, SocketFlags.None, _
                        AddressOf StartReceive, Nothing)
                End If


                mResponseReceived = False
                Exit Sub

            Else

                ' While a response is awaited, non-ACK data becomes LastReceived and also counts
                ' as an acknowledgement. Otherwise it is raised as MessageReceived. Neither path
                ' starts another receive.
                mAckReceived = False

                If mWaitingResponse Then

                    If message.Substring(0, 1) <> Chr(6) Then

                        LastReceived = message
                        mResponseReceived = True
                        mAckReceived = True
                        mWaitingResponse = False
                    End If

                Else

                    If message Is Nothing OrElse message Is String.Empty Then
                    Else

                        evReceived = New MessageReceivedEventArgs
                        evReceived.Client = CType(Me, IClient)
                        evReceived.Message = message

                        Me.OnMessageReceived(evReceived)

                    End If

                End If

            End If

        Catch ex As Exception

            ev = New ClientDisconnectedEventArgs
            ev.Client = CType(Me, IClient)

            Me.OnClientDisconnected(ev)

        End Try
    End Sub

    ''' <summary>
    ''' Returns True once the chunk loop finishes, whatever each chunk send returned. Only a failed
    ''' header send returns False.
    ''' </summary>
    Public Overloads Function Send(ByVal message As String, ByVal messageType As String, ByVal size As Integer, ByVal forceNewSocket As Boolean) As Boolean Implements ITerminalSocketClient.Send
        Dim msg() As Byte
        Dim i As Long
        Dim data() As Byte

        mSendTimeOut = False
        mAckReceived = False

        If messageType IsNot String.Empty Then
            If Send(messageType & vbCrLf, True, forceNewSocket) = False Then Return False
        End If

        msg = Encoding.Default.GetBytes(message & vbCrLf)

        Thread.Sleep(400)

        ' Each full chunk carries size - 1 bytes in a buffer of size bytes whose last byte stays
        ' zero. For example, 22 bytes with size 10 go out as 9 + 9 + 4, and each send is 10 bytes,
        ' the last one padded with zeros.
        If size > msg.Length Then
            ReDim data(msg.Length)
        Else
            ReDim data(size - 1)
        End If

        Do While i < (msg.Length - 1)

            Array.Clear(data, 0, data.Length)

            If (msg.Length - i) > size Then

                Array.Copy(msg, i, data, 0, size - 1)

                i = i + (size - 1)

                Send(Encoding.UTF8.GetString(data), True, forceNewSocket)

            Else

                Array.Copy(msg, i, data, 0, msg.Length - i)

                Send(Encoding.UTF8.GetString(data), True, forceNewSocket)

                i = i + (msg.Length - i)

            End If

        Loop

        Logger.WriteLog("TX : " & Socket.RemoteEndPoint.ToString() & " - " & message, 0, LogLevelType.Debug)

        ' DONE marks the end of the body and is sent after the last chunk.
        Me.Send("DONE" & vbCrLf, False, False)

        Return True

    End Function

    Public Overloads Function Send(ByVal message As String, ByVal messageType As String, ByVal size As Integer, ByVal forceNewSocket As Boolean, ByVal waitForAcknowledgement As Boolean, ByVal waitForResponse As Boolean, ByVal timeout As Integer) As Boolean Implements ITerminalSocketClient.Send
        Dim msg() As Byte
        Dim i As Long
        Dim data() As Byte

        ' With waitForResponse set, the message goes out whole with no header, chunking or DONE.
        ' In that case messageType, size and forceNewSocket are ignored.
        If waitForResponse = True Then
            Return SendAndWaitForResponse(message, waitForAcknowledgement, timeout)
        End If

        mSendTimeOut = False
        mAckReceived = False

        If messageType IsNot String.Empty Then

            If Send(messageType & vbCrLf, True, forceNewSocket) Then

                If waitForAcknowledgement = True Then
                    If Me.CheckAcknowledgementStatus = False Then Return False
                End If

            Else
                Return False
            End If

        End If

        msg = Encoding.Default.GetBytes(message & vbCrLf)

        Thread.Sleep(400)

        If size > msg.Length Then
            ReDim data(msg.Length)
        Else
            ReDim data(size - 1)
        End If

        Do While i < (msg.Length - 1)

            Array.Clear(data, 0, data.Length)

            If (msg.Length - i) > size Then

                Array.Copy(msg, i, data, 0, size - 1)

                i = i + (size - 1)

                Me.Send(Encoding.Default.GetString(data), True, forceNewSocket)

            Else

                Array.Copy(msg, i, data, 0, msg.Length - i)

                Me.Send(Encoding.Default.GetString(data), True, forceNewSocket)

                i = i + (msg.Length - i)

            End If

            If waitForAcknowledgement = True Then

                ' For messageType "S", only the header is acknowledged. Chunks are sent without
                ' waiting, and every other type waits up to 60 s after each chunk.
                If messageType <> "S" Then
                    If Me.CheckAcknowledgementStatus = False Then Return False
                End If

            End If

        Loop

        Logger.WriteLog("TX : " & Socket.RemoteEndPoint.ToString() & " - " & message, 0, LogLevelType.Debug)

        Me.Send("DONE" & vbCrLf, False, False)

        Return True

    End Function

    ''' <summary>
    ''' Turns each pair of hex digits into one character, so "4142" gives "AB". With an odd length,
    ''' the last digit is read alone, and a pair Val cannot read gives Chr(0).
    ''' </summary>
    Private Shared Function HexStringToCharacterString(ByVal data As String) As String
        Dim index As Integer
        Dim finalString As String = String.Empty
        Const start As Integer = 1
        Dim lenData As Integer = Len(data)

        For index = start To lenData Step 2
            finalString = finalString & Chr(CInt(Val("&H" & Mid(data, index, 2))))
        Next index

        Return finalString

    End Function

    Private Function SendAndWaitForResponse(ByVal message As String, ByVal waitForAcknowledgement As Boolean, ByVal timeout As Integer) As Boolean

        mAckReceived = False
        mResponseReceived = False
        mSendTimeOut = False

        ' This is set before sending so the receive callback stores the reply in LastReceived
        ' instead of raising MessageReceived.
        mWaitingResponse = True

        Send(message & vbCrLf, True, False)

        If waitForAcknowledgement = True Then
            If Me.CheckAcknowledgementStatus = False Then Return False
        End If

        ' The reply also sets mAckReceived, so a terminal that answers without a separate ACK
        ' still passes the acknowledgement wait.
        If Me.CheckResponseStatus(timeout) = False Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Polls every 500 ms for up to 60 s. Resetting the flag makes each ACK satisfy only one wait.
    ''' </summary>
    Private Function CheckAcknowledgementStatus() As Boolean

        Dim loopEnd As DateTime

        loopEnd = DateTime.Now.AddSeconds(60)

        Do While DateTime.Now <= loopEnd

            If mAckReceived = True Then
                mAckReceived = False
                Return True
            Else
                Thread.Sleep(500)
            End If

        Loop

        Return False

    End Function

    ''' <summary>
    ''' The timeout is in seconds. Because polling runs every 500 ms, a reply may be noticed up to
    ''' about half a second after it arrives.
    ''' </summary>
    Private Function CheckResponseStatus(ByVal timeout As Decimal) As Boolean

        Dim loopEnd As DateTime

        loopEnd = DateTime.Now.AddSeconds(Convert.ToDouble(timeout))

        Do While DateTime.Now <= loopEnd

            If mResponseReceived = True Then
                mResponseReceived = False
                Return True
            Else
                Thread.Sleep(500)
            End If

        Loop

        Return False

    End Function

    ''' <summary>
    ''' Makes up to three connect attempts. After sending, it starts a receive so the terminal's
    ''' reply reaches StartReceive.
    ''' </summary>
    Public Overloads Function Send(ByVal data As Byte()) As Boolean Implements ITerminalSocketClient.Send
        Dim loopIndex As Integer

        Try

            For loopIndex = 0 To 2

                If Me.Connect(False) = True Then
                    Socket.Send(data)
                    Socket.BeginReceive(Buffer, 0, 4096, SocketFlags.None, _
                        AddressOf StartReceive, Nothing)
                    Return True
                End If

            Next

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
