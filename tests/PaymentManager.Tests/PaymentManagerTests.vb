Imports LogServiceLibrary
Imports PaymentManagerCore
Imports PaymentManagerContracts

Public Class PaymentManagerTests

    ''' <summary>
    ''' Builds a 25-field comma-separated record: B at index 0, the transaction type at 2, "0000" at
    ''' 3, the amount at 10, "0" at 11, the reference at 22, the terminal address at 23 and the
    ''' print text at 24. With the defaults, 01 and 12.50 fill fields 2 and 10.
    ''' </summary>
    Friend Shared Function BRecord(reference As String, Optional amount As String = "12.50", Optional transactionType As String = "01", Optional terminalIP As String = "") As String
        Dim fields(24) As String
        fields(0) = "B"
        fields(2) = transactionType
        fields(3) = "0000"
        fields(10) = amount
        fields(11) = "0"
        fields(22) = reference
        fields(23) = terminalIP
        fields(24) = "PRINT TEXT"
        ' If turns the slots left as Nothing into empty strings, so the record always has 24
        ' commas.
        Return String.Join(",", fields.Select(Function(f) If(f, "")))
    End Function

    Private Shared Function NewPayment(manager As PaymentManager, reference As String) As IPayment
        Return manager.CreatePayment(New PaymentMessage(BRecord(reference), New TextClient(), Nothing))
    End Function

    ''' <summary>
    ''' Each call builds a new PaymentManager with its own LogManager and a logger named Test.
    ''' </summary>
    Private Shared Function NewManager() As PaymentManager
        Return New PaymentManager(New Logger(New LogManager(), "Test"))
    End Function

    <Fact>
    Public Sub AddPaymentRefusesAReferenceInUse()
        Dim manager = NewManager()
        Dim first = NewPayment(manager, "TABLE 1")
        Assert.Equal(first.Id, manager.AddPayment(first, True))
        ' "table 1" differs from the first reference only in case and is still refused with -2, so
        ' only the first payment is listed.
        Assert.Equal(-2D, manager.AddPayment(NewPayment(manager, "table 1"), True))
        Assert.Single(manager.PaymentList())
    End Sub

    <Fact>
    Public Sub LockedPaymentCannotBeCancelledUntilUnlocked()
        Dim manager = NewManager()
        Dim payment = NewPayment(manager, "TABLE 2")
        manager.AddPayment(payment, True)

        Assert.True(manager.LockPayment(payment.Id, "127.0.0.5"))
        Assert.Equal(PaymentStatus.LOCKED, payment.Status)
        ' While the payment is locked, a second lock from another address fails, and so does a
        ' cancel.
        Assert.False(manager.LockPayment(payment.Id, "127.0.0.6"))
        Assert.False(manager.CancelPayment(payment.Id))

        Assert.True(manager.UnlockPayment(payment.Id))
        Assert.Equal(PaymentStatus.WAITING, payment.Status)
        Assert.True(manager.CancelPayment(payment.Id))
        Assert.Equal(PaymentStatus.CANCELLED, payment.Status)
        ' Unlocking a cancelled payment fails.
        Assert.False(manager.UnlockPayment(payment.Id))
    End Sub

    <Fact>
    Public Sub SettingsWithAValueLeftUnsetAreNotEqual()
        ' A settings object with one value set is not equal to one that leaves that value unset.
        Assert.False(New TextSettings With {.FilePath = "C:\Text\"}.Equals(New TextSettings()))
        Assert.False(New Settings With {.LogPath = "C:\Logs\"}.Equals(New Settings()))
    End Sub

    <Fact>
    Public Sub GenerateBRecordLaysOutTheFields()
        Dim manager = NewManager()
        Dim payment = NewPayment(manager, "TABLE 3")
        payment.OutstandingBalance = 5D
        ' The expected layout is B, the Id, type 01, the balance of 5 as 5.00, then 0.00 and 5.00
        ' again, the reference, the print text, the W1 passed in and two empty fields. The
        ' record's 12.50 does not appear.
        Assert.Equal("B," & payment.Id & ",01,5.00,0.00,5.00,TABLE 3,PRINT TEXT,W1,,", PaymentManager.GenerateBRecord(payment, "W1"))
    End Sub

End Class
