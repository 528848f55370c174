Imports PaymentManagerContracts
Imports LogServiceLibrary
Imports System.Net.Sockets

''' <summary>
''' Terminal link over a socket. Receive callbacks (StartReceive) and sending threads share the
''' flags below: the receive side sets them, and the Check*Status loops poll and clear them.
''' </summary>
Public Class TerminalSocketClient

    Inherits SocketClient
    Implements ITerminalSocketClient

#Region " PRIVATE VARIABLES "
    ''' <summary>
    ''' Set by StartReceive on an ACK or a reply. Cleared by CheckAcknowledgementStatus when it
    ''' consumes it, so each ACK releases one wait only.
    ''' </summary>
    Private mAckReceived As Boolean = False
    Private mResponseReceived As Boolean = False
    Private mSendTimeOut As Boolean = False
    ''' <summary>
    ''' While True, a non-ACK reply is stored in LastReceived instead of raising MessageReceived.
    ''' Only StartReceive clears it, when the reply arrives. A timed-out wait leaves it set.
    ''' </summary>
    Private mWaitingResponse As Boolean = False
#End Region

#Region " PROTECTED METHODS "
    ''' <summary>
    ''' IF the message not contains "DONE" or is not an acnkowledgement then raise the MessageReceived event.
    ''' </summary>
    ''' <param name="ar"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub StartReceive(ByVal ar As IAsyncResult)
        ' ReDim below replaces this array with one of exactly the received length, so this initial
        ' size is never decoded.
        Dim responseTemp(4096) As Byte
        Dim message As String
        Dim length As Integer
        Try
            If Socket Is Nothing Then
                Return
            Else
                ' A closed socket ends the receive chain here. No new BeginReceive is issued, and
                ' listeners get ClientDisconnected.
                If Socket.Connected = False Then
                    Dim args As New PaymentManagerContracts.ClientDisconnectedEventArgs()
                    args.Client = Me
                    MyBase.OnClientDisconnected(args)
                    Return
                End If
            End If


            ' Complete the BeginReceive() asynchronous call. If fails
            ' then terminate the function
            length = Socket.EndReceive(ar)



            ' EndReceive returning 0 means the remote side closed the connection.
            If length < 1 Then
                'Raise the disconnection event to close the client
                Dim args As New PaymentManagerContracts.ClientDisconnectedEventArgs()
                args.Client = Me
                MyBase.OnClientDisconnected(args)
                Return
            End If
            ' Create a new array and copy the received data in it
            ReDim responseTemp(length - 1)
            Array.Copy(Buffer, responseTemp, length)
            ' Get a string message from byte array
            message = System.Text.Encoding.Default.GetString(responseTemp)

            Logger.WriteLog("RX : " & Socket.RemoteEndPoint.ToString & " - " & message, 0, LogServiceLibrary.LogLevelType.Information)

            ' A reply whose first four characters trim to "-142" counts as a timeout. The throw
            ' lands in the Catch below, which reports a disconnection.
            If Trim(Left(message, 4)) = "-142" Then
                mSendTimeOut = True
                Throw New TimeoutException("Receive timed out")
            End If

            mSendTimeOut = False

            ' While a reply is awaited, what follows the ACK in the same read is that reply.
            If mWaitingResponse AndAlso message.Length > 1 AndAlso message.Substring(0, 1) = ChrW(6) Then message = message.Substring(1)

            'Set the acknowledgement flag is arrives an ACK
            If message.Substring(0, 1) = ChrW(6) Then
                mAckReceived = True
                If mWaitingResponse Then
                    ' Re-arm only while a reply is awaited, so the reply after the ACK is read.
                    ' Otherwise the next receive is armed by the next Send(Byte()).
                    Socket.BeginReceive(Buffer, 0, 4096, SocketFlags.None, AddressOf StartReceive, Nothing)
                End If
                '19/12/2013 - Manage the Elavon response that contains only ACK
                'If the message contains only a ACK it means that we havent to wait for response
                mResponseReceived = False
                ' Returning here means an ACK never reaches MessageReceived.
                Return
            Else
                mAckReceived = False
            End If

            ' An awaited reply sets both flags, releasing CheckResponseStatus and any pending ACK
            ' wait, and it is not raised as an event.
            If mWaitingResponse Then
                If message.Substring(0, 1) <> ChrW(6) Then
                    LastReceived = message
                    mResponseReceived = True
                    mAckReceived = True
                    mWaitingResponse = False
                End If
            Else
                If message IsNot Nothing AndAlso message IsNot String.Empty Then
                    ' Unsolicited messages (no reply awaited) go to listeners through
                    ' MessageReceived.
                    Dim args As New MessageReceivedEventArgs()
                    args.Client = Me
                    args.Message = message
                    MyBase.OnMessageReceived(args)
                End If
            End If


        Catch ex As Exception
            ' Every failure, including the "-142" timeout and socket errors in EndReceive, is
            ' reported as a disconnection. The exception itself is not logged.
            Dim args As New PaymentManagerContracts.ClientDisconnectedEventArgs()
            args.Client = Me
            MyBase.OnClientDisconnected(args)
        End Try
    End Sub
#End Region

#Region " PRIVATE METHODS "
    ''' <summary>
    ''' Send the string message to the terminal socket.
    ''' </summary>
    ''' <param name="message"></param>
    ''' <remarks></remarks>
    Public Overloads Function Send(ByVal message As String, ByVal messageType As String, ByVal size As Integer, ByVal forceNewSocket As Boolean) As Boolean Implements ITerminalSocketClient.Send
        'Reset the flag variables
        mSendTimeOut = False
        mAckReceived = False

        ' When a message type is given, it is sent first as its own CRLF-terminated line. In this
        ' overload a failed type, block or DONE send returns False.
        If messageType IsNot String.Empty Then
            If Send(messageType & vbCrLf, True, forceNewSocket) = False Then
                Return False
            End If
        End If


        Dim data() As Byte
        ' CRLF is appended before encoding with the system default code page, so data always holds
        ' at least 2 bytes and the loop runs at least once.
        data = System.Text.Encoding.Default.GetBytes(message & vbCrLf)

        ' Fixed 400 ms pause before the body, taken even when no type line was sent.
        System.Threading.Thread.Sleep(400)

        'If the message is shorter than the block size then override the block size 
        Dim block() As Byte
        ' Block is data.Length + 1 bytes when size exceeds the data, otherwise size bytes. Full
        ' blocks carry size - 1 data bytes plus a trailing zero byte.
        If (size > data.Length) Then
            ReDim block(data.Length)
        Else
            ReDim block(size - 1)
        End If

        ' size must be at least 2, because each full block advances i by size - 1.
        Dim i As Long = 0
        ' Get the block size from the data.
        Do While i < (data.Length - 1)
            ' Clear the block-sized array otherwise the string will have the content
            ' from the previous read operation.
            Array.Clear(block, 0, block.Length)
            ' Example: 50 bytes, size 20. Blocks carry 19, 19, then 12 bytes. Each block is sent
            ' at full block length, padded with zero characters from Array.Clear.
            If data.Length - i > size Then
                ' The aren't at the end of the data array yet.
                Array.Copy(data, i, block, 0, size - 1)
                i += size - 1
                ' Send every block to the terminal socket
                If Send(System.Text.Encoding.Default.GetString(block), True, forceNewSocket) = False Then Return False

            Else

                ' We have the last block to manage and the length of the block
                ' is different from the size. So we create a last block overriding the block length
                Array.Copy(data, i, block, 0, data.Length - i)
                If Send(System.Text.Encoding.Default.GetString(block), True, forceNewSocket) = False Then Return False
                ' Sets i to data.Length, which ends the loop.
                i += data.Length - i

            End If
        Loop

        ' Logged once for the whole message, after all blocks. This assumes Socket is set after
        ' the sends.
        Logger.WriteLog("TX : " & Socket.RemoteEndPoint.ToString & " - " & message, 0, LogServiceLibrary.LogLevelType.Information)

        'Send a done message to the client
        Return Send("DONE" & vbCrLf, False, False)
    End Function

    ''' <summary>
    ''' Turns pairs of hex digits into characters, e.g. "4142" gives "AB". An odd trailing digit is
    ''' parsed alone, and a pair Val cannot read gives Chr(0).
    ''' </summary>
    Private Shared Function HexStringToCharacterString(ByVal data As String) As String
        Dim stringResult As String = String.Empty

        For n As Integer = 1 To Len(data) Step 2
            stringResult = stringResult & Chr(CInt(Val("&H" & Mid(data, n, 2))))
        Next

        Return stringResult
    End Function

    Public Overloads Function Send(ByVal message As String, ByVal messageType As String, ByVal size As Integer, ByVal forceNewSocket As Boolean, ByVal waitForAcknowledgement As Boolean, ByVal waitForResponse As Boolean, ByVal timeout As Integer) As Boolean Implements ITerminalSocketClient.Send
        ' The response path ignores messageType and size and sends no blocks or DONE. The message
        ' goes out in one send.
        If (waitForResponse) Then
            If (SendAndWaitForResponse(message, waitForAcknowledgement, timeout)) Then
                Return True
            Else
                Return False
            End If
        End If
        'Reset the flag variable
        mSendTimeOut = False
        mAckReceived = False

        If messageType IsNot String.Empty Then
            If Send(messageType & vbCrLf, True, forceNewSocket) = True Then
                If waitForAcknowledgement Then
                    If CheckAcknowledgementStatus() = False Then
                        Return False
                    End If
                End If
            Else
                Return False
            End If
        End If

        'Default conversion to bytes: character to bytes
        Dim data() As Byte
        data = System.Text.Encoding.Default.GetBytes(message & vbCrLf)

        'Postfix adding from the bugfix: when only one line of the bill was printed
        System.Threading.Thread.Sleep(400)

        'If the message is shorter than the block size then override the block size 
        Dim block() As Byte
        If (size > data.Length) Then
            ReDim block(data.Length)
        Else
            ReDim block(size - 1)
        End If

        Dim i As Long = 0
        ' Get the block size from the data.
        Do While i < (data.Length - 1)
            ' Clear the block-sized array otherwise the string will have the content
            ' from the previous read operation.
            Array.Clear(block, 0, block.Length)
            If data.Length - i > size Then
                ' The aren't at the end of the data array yet.
                Array.Copy(data, i, block, 0, size - 1)
                i += size - 1
                ' Send every block to the terminal socket
                Send(System.Text.Encoding.Default.GetString(block), True, forceNewSocket)
            Else
                ' We have the last block to manage and the length of the block
                ' is different from the size. So we create a last block overriding the block length
                Array.Copy(data, i, block, 0, data.Length - i)
                Send(System.Text.Encoding.Default.GetString(block), True, forceNewSocket)
                i += data.Length - i
            End If

            ' For type "S", blocks are not acknowledged individually. The type line is still.
            ' Otherwise each block must be acknowledged within 60 s, or False is returned without
            ' sending DONE.
            If waitForAcknowledgement AndAlso Not messageType = "S" Then
                If CheckAcknowledgementStatus() = False Then
                    Return False
                End If
            End If
        Loop

        Logger.WriteLog("TX : " & Socket.RemoteEndPoint.ToString & " - " & message, 0, LogServiceLibrary.LogLevelType.Information)

        'Send a done message to the client
        Send("DONE" & vbCrLf, False, False)

        Return True
    End Function

    ''' <summary>
    ''' Flags are reset and mWaitingResponse set before sending, so StartReceive treats the next
    ''' non-ACK reply as this response.
    ''' </summary>
    Private Function SendAndWaitForResponse(ByVal message As String, ByVal waitForAcknowledgement As Boolean, ByVal timeout As Integer) As Boolean
        Dim response As Boolean
        mAckReceived = False
        mResponseReceived = False
        mSendTimeOut = False
        mWaitingResponse = True

        Send(message & vbCrLf, True, False)



        If waitForAcknowledgement Then
            If CheckAcknowledgementStatus() = False Then
                mWaitingResponse = False
                Return False
            End If
        End If

        ' timeout is in seconds.
        response = CheckResponseStatus(timeout)
        If response = False Then
            mWaitingResponse = False
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Check if variable status is acknowledgement
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckAcknowledgementStatus() As Boolean
        ' The ACK wait is a fixed 60 s, polled every 500 ms, so an ACK is noticed up to 500 ms
        ' late.
        Dim timer As DateTime = Date.Now.AddSeconds(60)
        While System.DateTime.Now <= timer
            If mAckReceived Then
                mAckReceived = False
                Return True
            End If
            System.Threading.Thread.Sleep(500)
        End While
        Return False
    End Function


    ''' <summary>
    ''' Check if the response is received by the other client.
    ''' </summary>
    ''' <param name="timeout"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckResponseStatus(ByVal timeout As Decimal) As Boolean
        Dim timer As DateTime = Date.Now.AddSeconds(timeout)
        While System.DateTime.Now <= timer
            If mResponseReceived Then
                mResponseReceived = False
                Return True
            End If
            System.Threading.Thread.Sleep(500)
        End While
        Return False
    End Function


    ''' <summary>
    ''' Tries Connect up to 3 times. A successful send arms one BeginReceive, which drives
    ''' StartReceive. Any exception returns False.
    ''' </summary>
    Public Overloads Function Send(ByVal data As Byte()) As Boolean
        Try
            Dim i As Integer = 0

            ' Loop until connected
            While i < 3
                If Connect(False) Then
                    Socket.Send(data)
                    Socket.BeginReceive(Buffer, 0, 4096, SocketFlags.None, AddressOf StartReceive, Nothing)
                    Return True
                End If
                i += 1
            End While
            Return False


        Catch ex As Exception

            Return False
        End Try
    End Function
#End Region

    Public Property DefaultPosIPAddress As String Implements ITerminalSocketClient.DefaultPosIPAddress

    Public Overrides ReadOnly Property ClientType As PaymentManagerContracts.ClientType
        Get
            Return PaymentManagerContracts.ClientType.Terminal
        End Get
    End Property

#Region " PUBLIC METHODS "

    Public Sub New(ByVal ip As String, ByVal port As Integer, ByVal logger As ILogger)
        MyBase.New(ip, port, 25000, logger)
    End Sub

    Public Sub New(ByVal socket As Socket, ByVal logger As ILogger)
        MyBase.New(socket, 25000, logger)
    End Sub
#End Region

End Class
