Imports System.Threading

''' <summary>
''' Card terminal jobs against the Processor as the service starts it. The terminal is the till's
''' PED 127.0.0.3 (not a configured till, so the Processor hands it to the TerminalManager); the
''' socket till 127.0.0.2 takes close-bill and result lines on 29101, waiter lines on 29102 and
''' VAT lines on 29103.
''' </summary>
Public Class TerminalTests
    ''' <summary>
    ''' Till and Terminal reuse the addresses in TillTests, so the terminal is the configured till's
    ''' PED and every till line below comes from 127.0.0.2.
    ''' </summary>
    Private Const Till As String = TillTests.Till
    Private Const Terminal As String = TillTests.Ped

    ''' <summary>
    ''' Sends each reference as a B record from the till on a new connection and fails unless the
    ''' reply has LODGED. The tests below expect ids to follow lodging order, so the first reference
    ''' is payment 1, the id that the GETBILL, RESULT and GETVAT lines name.
    ''' </summary>
    Private Shared Sub Lodge(ParamArray references() As String)
        For Each reference In references
            Assert.Contains("LODGED", Device.Send(Till, PaymentManagerTests.BRecord(reference)))
        Next
    End Sub

    ''' <summary>
    ''' Builds a 26-field RESULT line with every unset field blank. Result(1, "7.50") gives
    ''' "RESULT,,1,0," then sixteen blanks, then "12,,0,7.50,0,12", with the balance in field 23. A
    ''' smaller fields value cuts the line short; with 20 it ends after the blanks, before field 20
    ''' and the balance.
    ''' </summary>
    Private Shared Function Result(paymentId As Integer, outstandingBalance As String, Optional fields As Integer = 26) As String
        Dim values(25) As String
        values(0) = "RESULT"
        values(2) = paymentId.ToString()
        values(3) = "0"
        values(20) = "12"
        values(22) = "0"
        values(23) = outstandingBalance
        values(24) = "0"
        values(25) = "12"
        ' If(v, "") turns the unset Nothing entries into empty strings, so each still takes its
        ' place between commas.
        Return String.Join(",", values.Take(fields).Select(Function(v) If(v, "")))
    End Function

    <Fact>
    Public Sub BillListSendsTheOutstandingPaymentsAndFiltersByReference()
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal)
            Lodge("TABLE 1", "BAR 2")
            ' The terminal's own request is answered with a lone ACK. The list itself arrives on a
            ' separate connection to the Device listening on port 25000, as a BLH count line, one
            ' BI line per payment, then DONE.
            Assert.Equal(ChrW(6), Device.Send(Terminal, "BILLLIST,100,,REQUEST"))
            Dim received = terminalDevice.WaitFor("DONE")
            Assert.Contains("BLH,2" & vbCrLf, received)
            Assert.Contains("BI,1,TABLE 1" & vbCrLf, received)
            Assert.Contains("BI,2,BAR 2" & vbCrLf, received)
            ' The terminal shows up in the API's list once it has sent a message, even though it
            ' is not a configured till.
            Assert.Contains("<IPAddress>127.0.0.3</IPAddress>", CStr(service.Runner.Api("GetTerminals")))
        End Using
        ' A new ServiceDomain deletes the save file, so this second run starts with no payments
        ' and lodges both again.
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal)
            Lodge("TABLE 1", "BAR 2")
            ' With BAR in the third field, only BAR 2 is expected in the list, and the header
            ' count drops to 1.
            Device.Send(Terminal, "BILLLIST,100,BAR,REQUEST")
            Dim received = terminalDevice.WaitFor("DONE")
            Assert.Contains("BLH,1" & vbCrLf, received)
            Assert.DoesNotContain("TABLE 1", received)
        End Using
    End Sub

    <Fact>
    Public Sub GetBillLocksThePaymentAndSendsItsBRecord()
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal)
            Lodge("TABLE 1")
            ' The last field is the payment id. The B record should reach the terminal, and the
            ' payment should be locked by the terminal's address.
            Device.Send(Terminal, "GETBILL,100,12,1")
            Dim received = terminalDevice.WaitFor("DONE")
            Assert.StartsWith("B" & vbCrLf & "B,1,01,12.50,", received)
            Assert.Contains("<LockedBy>127.0.0.3</LockedBy>", CStr(service.Runner.Api("GetPayments")))
        End Using
    End Sub

    <Fact>
    Public Sub GetBillOfAnUnknownBillOrWrongFieldsSendsNothing()
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal)
            Lodge("TABLE 1")
            ' One line lacks the id field and the other names an id no payment has. Neither should
            ' send anything or take a lock.
            Device.Send(Terminal, "GETBILL,100,12")
            Device.Send(Terminal, "GETBILL,100,12,99")
            ' WaitFor returns whatever has arrived when the 5 seconds run out, so an empty string
            ' means nothing reached the terminal.
            Assert.Equal("", terminalDevice.WaitFor("DONE", 5))
            Assert.DoesNotContain("<LockedBy>127.0.0.3</LockedBy>", CStr(service.Runner.Api("GetPayments")))
        End Using
    End Sub

    <Fact>
    Public Sub GetBillReleasesTheLockWhenTheTerminalCannotBeReached()
        Using service As New ServiceDomain()
            Lodge("TABLE 1")
            Device.Send(Terminal, "GETBILL,100,12,1")
            Thread.Sleep(8000)
            Assert.DoesNotContain("<LockedBy>127.0.0.3</LockedBy>", CStr(service.Runner.Api("GetPayments")))
        End Using
    End Sub

    <Fact>
    Public Sub PrintBillSendsThePrintText()
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal)
            Lodge("TABLE 1")
            Device.Send(Terminal, "PRINTBILL,100,12,1")
            Dim received = terminalDevice.WaitFor("DONE")
            Assert.StartsWith("P" & vbCrLf & "PRINT TEXT", received)
            Assert.DoesNotContain("B,1,", received)
        End Using
    End Sub

    <Fact>
    Public Sub GetPrintBillSendsThePrintTextAndTheBRecord()
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal)
            Lodge("TABLE 1")
            Device.Send(Terminal, "GETPRINTBILL,100,12,1")
            ' The print block comes first. The second WaitFor holds out for the whole B record and
            ' its DONE, so both blocks are checked in order.
            Dim received = terminalDevice.WaitFor("B,1,")
            Assert.Contains("P" & vbCrLf & "PRINT TEXT", received)
            Assert.Contains("B" & vbCrLf & "B,1,01,12.50,", terminalDevice.WaitFor("B,1,01,12.50,0,12.50,TABLE 1,PRINT TEXT,12,," & vbCrLf & "DONE"))
        End Using
    End Sub

    <Fact>
    Public Sub CloseBillGoesToTheCloseBillTillAndTheTerminalGetsDoneWithTheBill()
        ' The till's ports run with Acknowledge off, because a till takes a one-byte read as a
        ' disconnection.
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal), posDevice As New Device(Till, 29101) With {.Acknowledge = False}
            Lodge("TABLE 1")
            Device.Send(Terminal, "CLOSEBILL,100,TABLE 1,12,127.0.0.3")
            ' The CLOSEBILL line should reach the till's close-bill port unchanged, and the
            ' terminal should then get DONE,1.
            Assert.Contains("CLOSEBILL,100,TABLE 1,12,127.0.0.3", posDevice.WaitFor("CLOSEBILL"))
            Assert.Contains("DONE,1", terminalDevice.WaitFor("DONE"))
        End Using
    End Sub

    <Fact>
    Public Sub GetVatGoesToTheTillThatLodgedThePayment()
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal), posDevice As New Device(Till, 29103) With {.Acknowledge = False}
            Lodge("TABLE 1")
            Device.Send(Terminal, "GETVAT,100,12,127.0.0.3,1")
            ' The line goes to the VAT port 29103 of the till that lodged payment 1. Its last
            ' field, the id, is replaced by the reference TABLE 1.
            Assert.Contains("GETVAT,100,12,127.0.0.3,TABLE 1", posDevice.WaitFor("GETVAT"))
            Assert.Contains("DONE", terminalDevice.WaitFor("DONE"))
        End Using
    End Sub

    <Fact>
    Public Sub ResultUpdatesTheBalanceAndGoesToTheTill()
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal), posDevice As New Device(Till, 29101) With {.Acknowledge = False}
            Lodge("TABLE 1")
            ' A balance of 7.50 out of 12.50 should be relayed to the till, stored, and mark the
            ' payment as part paid.
            Device.Send(Terminal, Result(1, "7.50"))
            Assert.Contains("TABLE 1", posDevice.WaitFor("TABLE 1"))
            Assert.Contains("DONE", terminalDevice.WaitFor("DONE"))
            Dim payments = CStr(service.Runner.Api("GetPayments"))
            Assert.Contains("<OutstandingBalance>7.50</OutstandingBalance>", payments)
            Assert.Contains("<Status>PART", payments)

            Device.Send(Terminal, Result(1, "0"))
            ' A zero balance should remove the payment, but not at once, so the test polls the API
            ' for up to 90 seconds before asserting.
            Dim until = Date.Now.AddSeconds(90)
            Do While CStr(service.Runner.Api("GetPayments")).Contains("TABLE 1") AndAlso Date.Now < until
                Thread.Sleep(500)
            Loop
            Assert.DoesNotContain("TABLE 1", CStr(service.Runner.Api("GetPayments")))
        End Using
    End Sub

    <Fact>
    Public Sub ResultWithTooFewFieldsChangesNothing()
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal)
            Lodge("TABLE 1")
            ' Twenty fields stop before the balance field. The line should get no DONE and leave
            ' the lodged 12.50 untouched.
            Device.Send(Terminal, Result(1, "5.00", 20))
            Assert.Equal("", terminalDevice.WaitFor("DONE", 5))
            Assert.Contains("<OutstandingBalance>12.50</OutstandingBalance>", CStr(service.Runner.Api("GetPayments")))
        End Using
    End Sub

    <Fact>
    Public Sub WaiterIsValidatedByTheWaiterTill()
        ' The waiter till's Reply stands in as its verdict. The service should pass the WAITER
        ' line to port 29102 and relay the INVALID answer back to the terminal.
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal), posDevice As New Device(Till, 29102) With {.Acknowledge = False, .Reply = "WAITER,12,INVALID"}
            Device.Send(Terminal, "WAITER,12")
            Assert.StartsWith("WAITER,12,", posDevice.WaitFor("WAITER"))
            Dim received = terminalDevice.WaitFor("DONE")
            Assert.Contains("WAITER,12,INVALID", received)
        End Using
    End Sub

    <Fact>
    Public Sub TRecordWorkerSendsThePaymentToItsTerminalAndRelaysTheReply()
        ' A B record that names a terminal should be sent to that terminal. The terminal's Reply
        ' should then reach the till's port 29101, allowed up to 30 seconds.
        Using service As New ServiceDomain(), terminalDevice As New Device(Terminal) With {.Reply = "0,1,12.50,APPROVED"}, posDevice As New Device(Till, 29101) With {.Acknowledge = False}
            Device.Send(Till, PaymentManagerTests.BRecord("TABLE 1", terminalIP:=Terminal))
            Assert.Contains("TABLE 1", terminalDevice.WaitFor("TABLE 1"))
            Assert.Contains("0,1,12.50,APPROVED", posDevice.WaitFor("APPROVED", 30))
        End Using
    End Sub
End Class
