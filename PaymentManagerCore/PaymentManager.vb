Imports PaymentManagerContracts
Imports LogServiceLibrary
Imports System.IO
Imports System.Text
Imports System.Threading

Public Class PaymentManager
    Implements IPaymentManager
    'events
    Public Event NewPayment As EventHandler(Of NewPaymentEventArgs) Implements PaymentManagerContracts.IPaymentManager.NewPayment
    Public Event PaymentUpdated As EventHandler(Of PaymentUpdatedEventArgs) Implements PaymentManagerContracts.IPaymentManager.PaymentUpdated
    Public Event PaymentDeleted As EventHandler(Of PaymentDeletedEventArgs) Implements PaymentManagerContracts.IPaymentManager.PaymentDeleted
    'private members
    Private mLogger As ILogger
    Private mPayments As List(Of Payment) = New List(Of Payment)
    Private mPaymentRemovalQueue As List(Of IPayment) = New List(Of IPayment)
    Private mStatus As Status
#Region "PROPERTIES"
    Public ReadOnly Property CurrentPayments() As String Implements IPaymentManager.CurrentPayments
        Get
            Try
                ' If serialization fails, the error is logged and the property returns an empty
                ' string.
                Return Utilities.XmlSerializeObject(mPayments)
            Catch ex As Exception
                Me.mLogger.WriteLog(ex.Message, 2, LogLevelType.Error)
            End Try
            Return String.Empty
        End Get
    End Property
    Public Property CLOSE_BILL_POS As PaymentManagerContracts.IPOS Implements PaymentManagerContracts.IPaymentManager.CLOSE_BILL_POS
    Public Property WAITER_VALIDATION_POS As PaymentManagerContracts.IPOS Implements PaymentManagerContracts.IPaymentManager.WAITER_VALIDATION_POS
#End Region
#Region "CONSTANTS"
    Public Sub New(ByVal logger As ILogger)
        ' A Nothing logger is refused, because every later operation writes to it.
        If logger IsNot Nothing Then 'if valid logger
            Me.mLogger = logger
        Else
            Throw New ArgumentException("Invalid logger")
        End If
    End Sub
#End Region
#Region "PUBLIC"
    ''' <summary>
    ''' Starts the payment manager
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Start() Implements IPaymentManager.Start
        Try
            If File.Exists(Path.GetTempPath & "\PaymentManager.temp") = True Then
                mLogger.WriteLog("Reading payments from file : " & Path.GetTempPath & "PaymentManager.temp", 0, LogLevelType.Info)
                ' A save file that cannot be read is logged and skipped, so the removal worker still
                ' starts.
                Try
                    Using reader As StreamReader = New StreamReader(Path.GetTempPath & "PaymentManager.temp")
                        ' The first line of the file is always the write time, which Stop puts there.
                        ' The rest of the file is the XML list.
                        Dim lastDateWritten As Date = CDate(reader.ReadLine)
                        ' Saved payments are reloaded only if the file was written less than 15
                        ' minutes ago. A file written at 10:00 is read on a start at 10:14 and ignored
                        ' on a start at 10:16.
                        If lastDateWritten.AddMinutes(15) > DateTime.Now Then 'if less than 15 minutes then read in the payments
                            Dim paymentList As List(Of Payment) = Utilities.XmlDeserializeObject(Of List(Of Payment))(reader.ReadToEnd)
                            If paymentList IsNot Nothing AndAlso paymentList.Count > 0 Then
                                For Each payment As Payment In paymentList
                                    ' Restored payments skip the reference check. Each one still
                                    ' raises NewPayment and gets its update handler attached.
                                    Me.AddPayment(payment, False)
                                Next
                                ' The id handed to ResetValue comes from the last payment in the
                                ' restored list, so the saved order decides it.
                                PaymentId.ResetValue(mPayments.Item(mPayments.Count - 1).Id)
                            End If
                        End If
                    End Using
                Catch ex As Exception
                    mLogger.WriteExceptionLog("Payments could not be read from file : " & ex.Message)
                End Try
            End If
            'set up removal worker (lowest priority - background worker)
            Dim removalThread As New Thread(AddressOf ProcessRemovalQueue)
            ' As a background thread, the worker does not keep the process alive.
            removalThread.IsBackground = True
            removalThread.Priority = ThreadPriority.Lowest
            removalThread.Start()
            Me.mStatus = Status.Started
        Catch ex As Exception
            If Me.mPayments Is Nothing Then Me.mPayments = New List(Of Payment)
            If Me.mPaymentRemovalQueue Is Nothing Then Me.mPaymentRemovalQueue = New List(Of IPayment)
        End Try
    End Sub
    ''' <summary>
    '''  Stops the payment manager
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub [Stop]() Implements IPaymentManager.Stop
        'terminate worker thread
        Me.mStatus = Status.Stopped
        'write payments to file
        Try
            ' The file is overwritten on every stop. When nothing is unpaid it holds only the date
            ' line.
            Using writer As StreamWriter = New StreamWriter(Path.GetTempPath & "\PaymentManager.temp")
                Dim unpaidPayments As List(Of Payment) = Me.GetUnpaidPayments()
                Me.mLogger.WriteLog("Writing payments to file : " & Path.GetTempPath & "PaymentManager.temp", 0, LogLevelType.Info)
                If unpaidPayments IsNot Nothing AndAlso unpaidPayments.Count > 0 Then
                    writer.WriteLine(Date.Now)
                    ' The whole list is saved, completed and cancelled payments included. The
                    ' unpaid count only decides whether anything follows the date line.
                    writer.WriteLine(Utilities.XmlSerializeObject(mPayments))
                Else
                    writer.WriteLine(Date.Now)
                End If
            End Using
        Catch ex As Exception

        End Try
      
    End Sub
    ''' <summary>
    ''' Creates a new payment based on a request
    ''' </summary>
    ''' <param name="message">The message being sent</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreatePayment(ByVal message As IPaymentMessage) As IPayment Implements IPaymentManager.CreatePayment
        Dim commandContent As String() = message.RequestContents
        Dim sender As IClient = message.Sender 'set the sender

        ' Field 24 is the last one that must be present. Field 26 is optional and is read only
        ' when the record has more than 26 fields.
        If commandContent IsNot Nothing AndAlso commandContent.Length > 24 Then
            If sender IsNot Nothing Then
                'create payment
                Dim paymentIdGenerator As New PaymentId
                Dim newPayment As New Payment(paymentIdGenerator.Id) 'create a new payment
                ' The payment that got id 9999 keeps it. Only later payments are numbered from the
                ' reset value.
                If newPayment.Id = 9999 Then
                    PaymentId.ResetValue(0) 'reset so numbers go back to 0001. hard reset.
                End If
                With newPayment
                    ' CDec throws on a non-numeric amount, and CreatePayment does not catch it.
                    .Amount = CDec(commandContent(10))
                    ' A missing or empty cashback field becomes zero.
                    If commandContent(11) IsNot Nothing AndAlso commandContent(11) IsNot String.Empty Then
                        .CashBack = CDec(commandContent(11))
                    Else
                        .CashBack = Decimal.Zero
                    End If
                    .DateCreated = Date.Now
                    .Gratuity = Decimal.Zero
                    .LockedBy = ""
                    .LockedDateTime = Date.MinValue
                    .OutstandingBalance = .Amount
                    .Message = message
                    ' LodgedBy holds the IP address for socket senders and the input file name for
                    ' every other sender type.
                    If sender.ClientType = ClientType.Socket Then
                        Dim socket As ISocketClient = TryCast(sender, ISocketClient)
                        .LodgedBy = socket.IPAddress
                    Else
                        Dim text As ITextClient = TryCast(sender, ITextClient)
                        .LodgedBy = text.InputFileName
                    End If
                    .PrintText = commandContent(24).Trim
                    .Reference = commandContent(22).Trim
                    .Status = PaymentStatus.WAITING
                    .TerminalIP = commandContent(23).Trim
                    .TransactionType = commandContent(2).Trim
                    If commandContent.Length > 26 Then
                        .AccountOnFileOption = commandContent(26).Trim
                        ' For a balance enquiry, amount and balance are zeroed after
                        ' OutstandingBalance has been copied from the amount.
                        If .AccountOnFileOption = "3" Then 'balance enquiry
                            .Amount = Decimal.Zero
                            .OutstandingBalance = Decimal.Zero
                        End If
                    End If
                    ' Socketsender stays Nothing unless the sender is a PosSocketClient.
                    .Socketsender = TryCast(sender, PosSocketClient)
                End With
                Return newPayment
            Else
                Me.mLogger.WriteLog("Invalid sender", 1, LogLevelType.Error)
                Throw New ArgumentException("Invalid sender")
            End If
        Else
            Me.mLogger.WriteLog("Invalid B record", 1, LogLevelType.Error)
            Throw New ArgumentException("Invalid B record")
        End If
    End Function
    ''' <summary>
    ''' Adds the payment to the current payments list
    ''' </summary>
    ''' <param name="payment"></param>
    ''' <returns>The payment id if added, -2 if the reference already exists, -1 if the payment is invalid or an error occurred</returns>
    ''' <remarks></remarks>
    Public Function AddPayment(ByVal payment As IPayment, ByVal checkReference As Boolean) As Decimal Implements IPaymentManager.AddPayment
        ' The lock is held while NewPayment is raised, so handlers run inside it.
        ' CheckIfReferenceExists also runs inside it and may remove an entry.
        SyncLock Me.mPayments
            Try
                If payment IsNot Nothing Then
                    If checkReference Then
                        ' If the reference is still held by a payment that is not cancelled or
                        ' completed, nothing is added and -2 is returned.
                        If Not Me.CheckIfReferenceExists(payment.Reference) Then
                            Me.mPayments.Add(payment)
                            AddHandler payment.PaymentUpdated, AddressOf PaymentUpdatedHandler 'subscribe to the event
                            RaiseEvent NewPayment(Me, New NewPaymentEventArgs With {.Payment = payment})
                            Return payment.Id
                        Else
                            Me.mLogger.WriteLog("Reference exists already : " & payment.Reference, 0, LogLevelType.Info)
                            Return -2 'reference already exists
                        End If
                    Else
                        Me.mPayments.Add(payment)
                        Me.mLogger.WriteLog("New payment with id : " & payment.Id & " added", 0, LogLevelType.Info)
                        AddHandler payment.PaymentUpdated, AddressOf PaymentUpdatedHandler 'subscribe to the event
                        RaiseEvent NewPayment(Me, New NewPaymentEventArgs With {.Payment = payment})
                        Return payment.Id
                    End If
                Else
                    Me.mLogger.WriteLog("Invalid payment", 1, LogLevelType.Error)
                    Return -1
                End If
                
            Catch ex As Exception
                ' Any exception while adding is turned into -1.
                Return -1
            End Try
        End SyncLock
    End Function
    ''' <summary>
    ''' Cancels a payment
    ''' </summary>
    ''' <param name="paymentId">The payment id to cancel</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CancelPayment(ByVal paymentId As Decimal) As Boolean Implements IPaymentManager.CancelPayment
        SyncLock Me.mPayments
            For Each payment As IPayment In mPayments
                'check for a valid payment
                If payment.Id = paymentId Then
                    'check if we can cancel the payment as it is in progress
                    If payment.Status = PaymentStatus.LOCKED Or payment.Status = PaymentStatus.PROCESSED Then
                        Me.mLogger.WriteLog("Payment id " & payment.Id & " cannot be cancelled since payment status : " & payment.Status.ToString(), 0, LogLevelType.Info)
                        Return False
                    End If
                    payment.Status = PaymentStatus.CANCELLED
                    Me.mLogger.WriteLog("Payment id " & payment.Id & " has been cancelled", 0, LogLevelType.Info)
                    Return True
                End If
            Next
        End SyncLock
        Return False
    End Function
    ''' <summary>
    ''' Cancels a payment based on client sender details
    ''' </summary>
    ''' <param name="socketClient"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CancelPayment(ByVal sender As ISocketClient) As String Implements IPaymentManager.CancelPayment
        ' The return value is an empty string when the payment was cancelled. It is the LockedBy
        ' value when the payment is LOCKED or PROCESSED, and "NOT FOUND" when the sender has no
        ' payment.
        If sender.ClientType = ClientType.Socket Then
            Return CancelPaymentFromSocketClient(sender)
        Else
            Return CancelPaymentFromTextClient(sender)
        End If
    End Function
    Private Function CancelPaymentFromSocketClient(ByVal sender As ISocketClient) As String
        SyncLock Me.mPayments
            For Each payment As IPayment In mPayments
                ' The first payment in list order from the same IP and incoming port is acted on,
                ' whatever its status.
                If payment.Message.Sender.ClientType = ClientType.Socket Then
                    Dim client As ISocketClient = TryCast(payment.Message.Sender, ISocketClient)
                    If client.IPAddress = sender.IPAddress AndAlso client.IncomingPortNumber = sender.IncomingPortNumber Then
                        'check if we can cancel the payment as it is in progress
                        If payment.Status = PaymentStatus.LOCKED Or payment.Status = PaymentStatus.PROCESSED Then
                            Me.mLogger.WriteLog("Payment id " & payment.Id & " cannot be cancelled since payment status : " & payment.Status.ToString(), 0, LogLevelType.Info)
                            Return payment.LockedBy
                        End If
                        payment.Status = PaymentStatus.CANCELLED
                        Me.mLogger.WriteLog("Payment id " & payment.Id & " has been cancelled", 0, LogLevelType.Info)
                        Return ""
                    End If
                End If
            Next
        End SyncLock
        Return "NOT FOUND"
    End Function
    Private Function CancelPaymentFromTextClient(ByVal sender As ITextClient) As String
        SyncLock Me.mPayments
            For Each payment As IPayment In mPayments
                ' The first payment in list order with the same input file name is acted on,
                ' whatever its status.
                If payment.Message.Sender.ClientType = ClientType.Text Then
                    Dim client As ITextClient = TryCast(payment.Message.Sender, ITextClient)
                    If client.InputFileName = sender.InputFileName Then
                        'check if we can cancel the payment as it is in progress
                        If payment.Status = PaymentStatus.LOCKED Or payment.Status = PaymentStatus.PROCESSED Then
                            Me.mLogger.WriteLog("Payment id " & payment.Id & " cannot be cancelled since payment status : " & payment.Status.ToString(), 0, LogLevelType.Info)
                            Return payment.LockedBy
                        End If
                        payment.Status = PaymentStatus.CANCELLED
                        Me.mLogger.WriteLog("Payment id " & payment.Id & " has been cancelled", 0, LogLevelType.Info)
                        Return ""
                    End If
                End If
            Next
        End SyncLock
        Return "NOT FOUND"
    End Function
    ''' <summary>
    '''  Removes a payment from the list of current payments
    ''' </summary>
    ''' <param name="paymentId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemovePayment(ByVal paymentId As Decimal, ByVal removeInstantly As Boolean) As Boolean Implements IPaymentManager.RemovePayment
        SyncLock Me.mPayments
            For Each payment As IPayment In mPayments
                'check for a valid payment
                If payment.Id = paymentId Then
                    'check if we can remove the payment as it is in progress
                    If payment.Status = PaymentStatus.LOCKED Then
                        Me.mLogger.WriteLog("Payment id " & payment.Id & " cannot been removed since it has been locked by " & payment.LockedBy, 0, LogLevelType.Info)
                        Return False
                    End If
                    'check if payment must removed instantly
                    If removeInstantly Then
                        If payment.Status = PaymentStatus.LOCKED Then
                            Continue For 'process next payment
                        End If
                        ' The function returns right after this Remove, so the enumerator is never
                        ' advanced over the changed list. The sender is then told the payment was
                        ' cancelled.
                        mPayments.Remove(payment)
                        If payment.Message IsNot Nothing Then
                            If payment.Message.Sender.ClientType = ClientType.Socket Then
                                Me.SendCancelNotification(payment.Message.SocketClient)
                            Else
                                Me.SendCancelNotification(payment.Message.TextClient)
                            End If
                        End If
                        Return True
                    Else
                        'if we are not removing instantly then add payment to queue
                        Me.mPaymentRemovalQueue.Add(payment)
                        Return True 'will be deleted by a worker
                    End If
                End If
            Next
        End SyncLock
        Return False
    End Function
    ''' <summary>
    ''' Updates a payment
    ''' </summary>
    ''' <param name="paymentId">The payment id</param>
    ''' <param name="outstandingBalance">The new outstanding balance</param>
    ''' <returns></returns>
    ''' <remarks>Sets the status of the amount</remarks>
    Public Function UpdatePayment(ByVal paymentId As Decimal, ByVal outstandingBalance As Decimal) As Boolean Implements IPaymentManager.UpdatePayment
        Dim payment As IPayment = Me.GetPaymentById(paymentId) 'get the payment
        If payment IsNot Nothing Then
            payment.OutstandingBalance = outstandingBalance
            ' A balance equal to the full amount and above zero means nothing was paid, so the
            ' payment goes back to WAITING and is unlocked. For an amount of 50.00, a balance
            ' of 50.00 gives WAITING, 20.00 gives PART_PAID, and 0.00 or a negative balance
            ' gives PROCESSED. A balance enquiry has amount 0 and balance 0, so it becomes
            ' PROCESSED.
            If payment.Amount = outstandingBalance AndAlso payment.OutstandingBalance <> 0.0 Then
                Me.mLogger.WriteLog("Payment id " & payment.Id & " has been cancelled by the terminal", 0, LogLevelType.Info)
                payment.Status = PaymentStatus.WAITING
                payment.LockedBy = ""
                payment.LockedDateTime = Date.MinValue
            ElseIf payment.OutstandingBalance > 0.0 Then
                Me.mLogger.WriteLog("Payment id " & payment.Id & " has been partially completed", 0, LogLevelType.Info)
                payment.Status = PaymentStatus.PART_PAID
            Else
                Me.mLogger.WriteLog("Payment id " & payment.Id & " has been completed", 0, LogLevelType.Info)
                payment.Status = PaymentStatus.PROCESSED
            End If
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the B record based on the id
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBRecordById(ByVal id As Decimal, ByVal waiterId As String) As String Implements IPaymentManager.GetBRecordById
        For Each payment As IPayment In mPayments
            ' The B record is given only for WAITING, APPROVED, PART_PAID and
            ' OUTSTANDING_ON_AO payments. Any other status, or an unknown id, returns Nothing.
            If payment.Id = id AndAlso (payment.Status = PaymentStatus.WAITING Or payment.Status = PaymentStatus.APPROVED Or payment.Status = PaymentStatus.PART_PAID Or payment.Status = PaymentStatus.OUTSTANDING_ON_AO) Then
                Return GenerateBRecord(payment, waiterId)
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    '''  Gets the T record based on the id
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTRecordById(ByVal id As Decimal) As String Implements IPaymentManager.GetTRecordById
        For Each payment As IPayment In mPayments
            ' The original request text is returned unchanged, under the same status rule as
            ' GetBRecordById.
            If payment.Id = id AndAlso (payment.Status = PaymentStatus.WAITING Or payment.Status = PaymentStatus.APPROVED Or payment.Status = PaymentStatus.PART_PAID Or payment.Status = PaymentStatus.OUTSTANDING_ON_AO) Then
                Return payment.Message.Request 'return the original message
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Creates a b record
    ''' </summary>
    ''' <param name="reference"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBRecordByReference(ByVal reference As String, ByVal waiterId As String) As String Implements IPaymentManager.GetBRecordByReference
        If reference IsNot Nothing AndAlso reference IsNot String.Empty Then 'if a valid reference
            For Each payment As IPayment In mPayments
                ' The match ignores case and surrounding spaces, and the first match wins.
                ' OUTSTANDING_ON_AO payments are not returned by reference.
                If payment.Reference.Trim.ToUpperInvariant = reference.Trim.ToUpperInvariant AndAlso (payment.Status = PaymentStatus.WAITING Or payment.Status = PaymentStatus.APPROVED Or payment.Status = PaymentStatus.PART_PAID) Then
                    Return GenerateBRecord(payment, waiterId)
                End If
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    '''  Gets a payment based on its id
    ''' </summary>
    ''' <param name="id">The payment Id</param>
    ''' <returns>The IPayment instance</returns>
    ''' <remarks></remarks>
    Public Function GetPaymentById(ByVal id As Decimal) As IPayment Implements IPaymentManager.GetPaymentById
        For Each payment As IPayment In mPayments
            If payment.Id = id Then Return payment
        Next
        Return Nothing
    End Function
    ''' <summary>
    '''  Gets a payment based on its reference
    ''' </summary>
    ''' <param name="reference">The payment reference</param>
    ''' <returns>The IPayment instance</returns>
    ''' <remarks></remarks>
    Public Function GetPaymentByReference(ByVal reference As String) As IPayment Implements IPaymentManager.GetPaymentByReference
        If reference IsNot Nothing AndAlso reference IsNot String.Empty Then
            For Each payment As IPayment In mPayments
                If payment.Reference.Trim.ToUpperInvariant = reference.Trim.ToUpperInvariant Then Return payment
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns a list of all outstanding payments
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PaymentList() As System.Collections.ObjectModel.Collection(Of IPayment) Implements IPaymentManager.PaymentList
        Dim sumPayments As System.Collections.ObjectModel.Collection(Of IPayment) = New Collections.ObjectModel.Collection(Of IPayment)
        For Each payment As IPayment In mPayments
            If payment.Status = PaymentStatus.WAITING Or (payment.Status = PaymentStatus.OUTSTANDING_ON_AO) Or (payment.Status = PaymentStatus.APPROVED) Or (payment.Status = PaymentStatus.PART_PAID) Then
                sumPayments.Add(payment)
            End If
        Next
        ' The collection is always created, so callers get an empty collection rather than
        ' Nothing.
        If sumPayments IsNot Nothing Then Return sumPayments
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns a list of all outstanding payments by reference
    ''' </summary>
    ''' <param name="reference"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PaymentList(ByVal reference As String) As System.Collections.ObjectModel.Collection(Of IPayment) Implements IPaymentManager.PaymentList
        Dim sumPayments As System.Collections.ObjectModel.Collection(Of IPayment) = New Collections.ObjectModel.Collection(Of IPayment)
        For Each payment As IPayment In mPayments
            ' This is a substring match, so "12" also matches "A123". The reference must not be
            ' Nothing.
            If payment.Reference.Trim.ToUpperInvariant.Contains(reference.Trim.ToUpperInvariant) AndAlso (payment.Status = PaymentStatus.WAITING Or (payment.Status = PaymentStatus.OUTSTANDING_ON_AO) Or (payment.Status = PaymentStatus.APPROVED) Or (payment.Status = PaymentStatus.PART_PAID)) Then
                sumPayments.Add(payment)
            End If
        Next
        If sumPayments IsNot Nothing Then Return sumPayments
        Return Nothing
    End Function
    ''' <summary>
    '''  Locks a payment to a payment terminal
    ''' </summary>
    ''' <param name="id">The payment id</param>
    ''' <param name="lockedBy">The details of the terminal to lock this payment to.
    ''' EG : id.ipaddress.port.payment
    ''' </param>
    ''' <returns>TRUE - locked, FALSE - not locked</returns>
    ''' <remarks></remarks>
    Public Function LockPayment(ByVal id As Decimal, ByVal lockedBy As String) As Boolean Implements IPaymentManager.LockPayment
        SyncLock Me.mPayments
            For Each payment As IPayment In mPayments
                ' Only a payment that is not already LOCKED can be locked. A second terminal asking
                ' for the same id gets False.
                If payment.Id = id AndAlso (payment.Status = PaymentStatus.WAITING Or payment.Status = PaymentStatus.APPROVED Or payment.Status = PaymentStatus.OUTSTANDING_ON_AO Or payment.Status = PaymentStatus.PART_PAID) Then
                    payment.Status = PaymentStatus.LOCKED
                    payment.LockedBy = lockedBy
                    Me.mLogger.WriteLog("Payment id " & payment.Id & " has been locked by " & payment.LockedBy, 0, LogLevelType.Info)
                    Return True 'locked
                End If
            Next
        End SyncLock
        Return False
    End Function
    ''' <summary>
    ''' Unlocks a locked payment
    ''' </summary>
    ''' <param name="id">The locked payment id</param>
    ''' <returns>TRUE - unlocked, else FALSE</returns>
    ''' <remarks></remarks>
    Public Function UnlockPayment(ByVal id As Decimal) As Boolean Implements IPaymentManager.UnlockPayment
        For Each payment As IPayment In mPayments
            If payment.Id = id AndAlso payment.Status = PaymentStatus.LOCKED Then
                ' Unlocking always sets WAITING, whatever status the payment had before it was
                ' locked.
                payment.Status = PaymentStatus.WAITING
                payment.LockedBy = "" 'reset
                Me.mLogger.WriteLog("Payment id " & payment.Id & " has been unlocked", 0, LogLevelType.Info)
                Return True 'unlocked
            End If
        Next
        Return False 'failed
    End Function
    ''' <summary>
    ''' Returns the payment reference
    ''' </summary>
    ''' <param name="id">The payment id</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetReferenceByPaymentId(ByVal id As Decimal) As String Implements IPaymentManager.GetReferenceByPaymentId
        Try
            For Each payment As IPayment In Me.mPayments
                If payment.Id = id Then Return payment.Reference
            Next
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function
#End Region
#Region "PRIVATE"
    ''' <summary>
    ''' Checks if the reference already exists
    ''' </summary>
    ''' <param name="reference">The reference</param>
    ''' <returns>TRUE - exists, else FALSE</returns>
    ''' <remarks></remarks>
    Private Function CheckIfReferenceExists(ByVal reference As String) As Boolean
        For Each payment As IPayment In Me.mPayments
            ' Unlike the other lookups, this comparison does not trim. A CANCELLED or PROCESSED
            ' payment with the same reference is dropped here so that the reference can be used
            ' again.
            If payment.Reference.ToUpperInvariant = reference.ToUpperInvariant Then
                If payment.Status = PaymentStatus.CANCELLED Or payment.Status = PaymentStatus.PROCESSED Then
                    ' The function returns right after this Remove, so the enumerator is never
                    ' advanced over the changed list.
                    mPayments.Remove(payment)
                    RaiseEvent PaymentDeleted(Me, New PaymentDeletedEventArgs() With {.PaymentId = payment.Id})
                    Return False 'Reference cancelled or completed so we can re-use
                Else
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Creates a B record
    ''' </summary>
    ''' <param name="payment">The payment</param>
    ''' <param name="waiterId">The waiter id</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GenerateBRecord(ByVal payment As IPayment, ByVal waiterId As String) As String
        ' The field order is B, id, type, balance, cashback, balance, reference, print text,
        ' waiter, AO option, with a trailing comma. Id 12, type P, balance 25.5, cashback 0 and
        ' waiter W1 give "B,12,P,25.50,0.00,25.50,REF,TEXT,W1,," when the AO option is empty.
        Dim bRecord As New StringBuilder
        bRecord.Append("B,")
        bRecord.Append(payment.Id & ",") 'set id
        bRecord.Append(payment.TransactionType & ",") 'set transaction type
        ' "#0.00" always writes two decimals and at least one leading digit, so 5 gives 5.00 and
        ' 0.5 gives 0.50.
        bRecord.Append(Format(payment.OutstandingBalance, "#0.00") & ",") 'set Amount
        ' A cashback of -1 is written as an empty field instead of a number.
        If payment.CashBack = "-1" Then
            bRecord.Append(",") 'set cashback
        Else
            bRecord.Append(Format(payment.CashBack, "#0.00") & ",") 'set cashback
        End If

        bRecord.Append(Format(payment.OutstandingBalance, "#0.00") & ",") 'set Amount
        ' Values are written as they are, so a comma inside the reference or print text adds an
        ' extra field.
        bRecord.Append(payment.Reference & ",") 'set reference
        bRecord.Append(payment.PrintText & ",") 'set print message
        bRecord.Append(waiterId & ",") 'set waiter
        bRecord.Append(payment.AccountOnFileOption & ",") 'set ao option
        Return bRecord.ToString
    End Function
    ''' <summary>
    ''' Creates a filter of payments not paid
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetUnpaidPayments() As List(Of Payment)
        Dim list As List(Of Payment) = New List(Of Payment)
        If mPayments IsNot Nothing AndAlso mPayments.Count > 0 Then
            For Each payment As Payment In mPayments
                ' Every status other than PROCESSED and CANCELLED counts as unpaid, LOCKED
                ' included.
                If payment.Status <> PaymentStatus.PROCESSED AndAlso payment.Status <> PaymentStatus.CANCELLED Then list.Add(payment)
            Next
        End If
        Return list
    End Function
    ''' <summary>
    ''' Processes a removal queue (background process)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ProcessRemovalQueue()
        While Me.mStatus = Status.Started
            If mPaymentRemovalQueue.Count > 0 Then
                ' Only the head of the queue is handled on each pass. A completed payment at the
                ' head delays every entry behind it by a minute.
                Dim payment As IPayment = mPaymentRemovalQueue(0)
                If payment.Status = PaymentStatus.PROCESSED Then
                    Thread.Sleep(60000) 'remove after 1 minutes
                End If
                Dim found As Boolean = False
                SyncLock Me.mPayments
                    For Each pay As IPayment In mPayments
                        If pay.Id = payment.Id Then
                            found = True
                            ' Exit For follows, so the list is not enumerated again after this Remove.
                            mPayments.Remove(pay)
                            mPaymentRemovalQueue.RemoveAt(0) 'remove from queue
                            RaiseEvent PaymentDeleted(Me, New PaymentDeletedEventArgs With {.PaymentId = payment.Id})
                            RemoveHandler payment.PaymentUpdated, AddressOf PaymentUpdatedHandler
                            Me.mLogger.WriteLog("Payment id " & payment.Id & " has been removed", 0, LogLevelType.Info)
                            Exit For
                        End If
                    Next
                    ' The entry is dequeued even when its payment has already left the list, so a
                    ' missing id cannot block the queue.
                    If Not found Then mPaymentRemovalQueue.RemoveAt(0) 'already gone from the list
                End SyncLock
            End If
            ' With this sleep, at most one payment is removed per second.
            Thread.Sleep(1000) 'sleep
        End While
    End Sub
    Private Sub SendCancelNotification(ByVal socketClient As ISocketClient)
        ' The same cancel line is sent to socket clients and text clients.
        socketClient.Send("0,1,,,,,,,,,,,,,,,,PAYMENT CANCELLED,,,", False, False)
    End Sub
    Private Sub SendCancelNotification(ByVal textClient As ITextClient)
        textClient.Send("0,1,,,,,,,,,,,,,,,,PAYMENT CANCELLED,,,")
    End Sub
    ''' <summary>
    ''' Handles the notice if a payment is updated and checks if it can be removed
    ''' </summary>
    ''' <param name="sender">The sender object</param>
    ''' <param name="e">The event args holding the payment information</param>
    ''' <remarks></remarks>
    Private Sub PaymentUpdatedHandler(ByVal sender As Object, ByVal e As PaymentUpdatedEventArgs)
        ' Cancelled and completed payments go through the delayed queue, not instant removal.
        ' RemovePayment refuses LOCKED ones. The event is forwarded with the original sender
        ' either way.
        If e.Payment.Status = PaymentStatus.CANCELLED Or (e.Payment.Status = PaymentStatus.PROCESSED) Then RemovePayment(e.Payment.Id, False) 'remove from list is we can
        RaiseEvent PaymentUpdated(sender, e)
    End Sub
#End Region
#Region "PAYMENT RETRIEVAL"
    ''' <summary>
    ''' Returns the payment that is associated with the sender (based on type)
    ''' </summary>
    ''' <param name="sender">The client object</param>
    ''' <returns>The payment</returns>
    ''' <remarks></remarks>
    Public Function GetPaymentBySender(ByVal sender As IClient) As IPayment Implements IPaymentManager.GetPaymentBySender
        If sender.ClientType = ClientType.Socket Then
            Return Me.GetPaymentForSocketClient(sender)
        Else
            Return Me.GetPaymentForTextClient(sender)
        End If
    End Function
    Private Function GetPaymentForSocketClient(ByVal sender As ISocketClient) As IPayment
        SyncLock mPayments
            For Each payment As IPayment In mPayments
                If payment.Message.Sender.ClientType = ClientType.Socket Then
                    Dim client As ISocketClient = TryCast(payment.Message.Sender, ISocketClient)
                    If client.IPAddress = sender.IPAddress AndAlso client.IncomingPortNumber = sender.IncomingPortNumber Then
                        Return payment
                    End If
                End If
            Next
        End SyncLock
        Return Nothing
    End Function
    Private Function GetPaymentForTextClient(ByVal sender As ITextClient) As IPayment
        SyncLock mPayments
            For Each payment As IPayment In mPayments
                If payment.Message.Sender.ClientType = ClientType.Text Then
                    Dim client As ITextClient = TryCast(payment.Message.Sender, ITextClient)
                    If client.InputFileName = sender.InputFileName Then
                        Return payment
                    End If
                End If
            Next
        End SyncLock
        Return Nothing
    End Function
   
#End Region

#Region "ENUMERATIONS"
    ''' <summary>
    ''' Specifies the status of the system object
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum Status As Integer
        ''' <summary>
        '''  Started
        ''' </summary>
        ''' <remarks></remarks>
        STARTED
        ''' <summary>
        '''  Stopped
        ''' </summary>
        ''' <remarks></remarks>
        STOPPED
    End Enum
#End Region
End Class
