Imports System.Threading
Imports PaymentManagerContracts
Imports PaymentManagerCore

''' <summary>
''' Till jobs over TCP, against the Processor as the service starts it. The till is the configured
''' socket till 127.0.0.2, its PED 127.0.0.3.
''' </summary>
Public Class TillTests
    ''' <summary>
    ''' TerminalTests and TextTillTests use these two addresses as well.
    ''' </summary>
    Friend Const Till As String = "127.0.0.2"
    Friend Const Ped As String = "127.0.0.3"

    <Fact>
    Public Sub ServiceStartsAndKeepsUnpaidPaymentsAcrossAStopAndStart()
        Using service As New ServiceDomain()
            Assert.Contains("29100", CStr(service.Runner.Api("GetSettings")))
            Assert.Contains("PAYMENT LODGED SUCCESSFULLY", Device.Send(Till, PaymentManagerTests.BRecord("TABLE 5")))
        End Using
        ' keepPayments stops the constructor from deleting the save file, so the new domain should
        ' reload the unpaid TABLE 5.
        Using service As New ServiceDomain(keepPayments:=True)
            Assert.Contains("TABLE 5", CStr(service.Runner.Api("GetPayments")))
        End Using
    End Sub

    <Fact>
    Public Sub LodgedBillIsListedAndBadFieldsGetTheirCodes()
        Using service As New ServiceDomain()
            Dim reply = Device.Send(Till, PaymentManagerTests.BRecord("TABLE 9"))
            ' A lodged bill's reply starts with code 0, payment id 1 and the amount 12.50.
            Assert.StartsWith("0,1,12.50,0,", reply)
            Assert.Contains("PAYMENT LODGED SUCCESSFULLY", reply)
            Assert.Contains("<Reference>TABLE 9</Reference>", CStr(service.Runner.Api("GetPayments")))

            ' A repeated reference gets -80, type 09 gets -2, a 21-character reference gets -30,
            ' and a record with an empty second field gets -12.
            Assert.StartsWith("-80,", Device.Send(Till, PaymentManagerTests.BRecord("TABLE 9")))
            Assert.StartsWith("-2,", Device.Send(Till, PaymentManagerTests.BRecord("TABLE 8", transactionType:="09")))
            Assert.StartsWith("-30,", Device.Send(Till, PaymentManagerTests.BRecord(New String("X"c, 21))))
            Assert.StartsWith("-12,", Device.Send(Till, "B,,01,0000,,,,,,,12.50,0"))
            Assert.Contains("UNKNOWN MESSAGE", Device.Send(Till, "NOSUCHTYPE,1"))
            ' A bill without cash-back is lodged, and a one-byte message does not end the connection.
            Assert.Contains("PAYMENT LODGED SUCCESSFULLY", Device.Send(Till, PaymentManagerTests.BRecord("TABLE 7").Replace(",12.50,0,", ",12.50,,")))
            ' Converse sends "X" and then BILLINFO on one connection. A BILLINFO reply in the
            ' second slot shows that the one-byte message did not close it.
            Assert.StartsWith("BILLINFO,", Device.Converse(Till, 3000, "X", "BILLINFO,TABLE 7")(1))
        End Using
    End Sub

    <Fact>
    Public Sub BillInfoAndCancelFollowThePaymentsLock()
        ' An unreadable save file is skipped, and cancelled payments are still removed.
        File.WriteAllText(ServiceDomain.TempFile, "NOT A DATE" & vbLf)
        ' keepPayments keeps the save file that was just overwritten, so the service has to start
        ' with an unreadable file in place.
        Using service As New ServiceDomain(keepPayments:=True)
            Device.Send(Till, PaymentManagerTests.BRecord("TABLE 3"))
            Assert.StartsWith("BILLINFO,1,WAITING,", Device.Send(Till, "BILLINFO,TABLE 3"))
            Assert.StartsWith("-77,", Device.Send(Till, "BILLINFO,NO SUCH TABLE"))

            ' The id is passed as a Decimal (1D) for CallByName. While the payment is locked,
            ' CANCELBILL is refused with -77; once unlocked, it succeeds.
            Assert.True(CBool(service.Runner.Api("LockPayment", 1D)))
            Assert.StartsWith("-77,", Device.Send(Till, "CANCELBILL,TABLE 3"))
            Assert.True(CBool(service.Runner.Api("UnlockPayment", 1D)))
            Assert.Contains("PAYMENT CANCELLED SUCCESSFULLY", Device.Send(Till, "CANCELBILL,TABLE 3"))

            ' A cancelled payment is removed after a delay, so the test polls for up to 30
            ' seconds.
            Dim until = Date.Now.AddSeconds(30)
            Do While CStr(service.Runner.Api("GetPayments")).Contains("TABLE 3") AndAlso Date.Now < until
                Thread.Sleep(500)
            Loop
            Assert.DoesNotContain("TABLE 3", CStr(service.Runner.Api("GetPayments")))
        End Using
    End Sub

    <Fact>
    Public Sub PaymentResponseGoesToThePedInBlocks()
        Using service As New ServiceDomain(), pedDevice As New Device(Ped)
            Dim reply = Device.Send(Till, "P,,APPROVED,12.50")
            Assert.Contains("PMESSAGE RECEIVED SUCCESSFULLY", reply)
            Dim received = pedDevice.WaitFor("DONE")
            ' The till's P line should reach the PED as a P block holding the rest of the line,
            ' with DONE on the last line.
            Assert.StartsWith("P" & vbCrLf & "APPROVED,12.50", received)
            Assert.EndsWith("DONE" & vbCrLf, received)
        End Using
    End Sub

    <Fact>
    Public Sub PedCommandRelaysThePedsReplyOrAnswersUnsuccessful()
        Using service As New ServiceDomain()
            ' With no PED listening, the 70-second timeout gives the service time to give up. It
            ' should then answer -77 with the id and an UNSUCCESSFUL text, and do the same for a
            ' logon.
            Dim reply = Device.Send(Till, "REQINFO,1", 70000)
            Assert.StartsWith("-77,1,", reply)
            Assert.Contains("REQINFO UNSUCCESSFUL", reply)
            Assert.Contains("LOGON UNSUCCESSFUL", Device.Send(Till, "O,1", 70000))
            Using pedDevice As New Device(Ped)
                pedDevice.Reply = "0,1,,,,,,,,,,,,,,,REQINFO OK,,,"
                ' With a PED present, its reply should come back to the till word for word.
                Assert.Equal(pedDevice.Reply, Device.Send(Till, "REQINFO,1"))
                Assert.Contains("REQINFO,1", pedDevice.WaitFor("REQINFO"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub StopMessageShutsTheServiceDownAndTellsTheMonitors()
        Using service As New ServiceDomain(), monitor As New Device("127.0.0.1", 29050)
            Assert.True(CBool(service.Runner.Api("RegisterClient", "127.0.0.1", 29050)))
            ' The reply is not checked, so a short 2-second timeout is enough.
            Device.Send(Till, "SHUTDOWN", 2000)
            Assert.Contains("SHUTDOWN", monitor.WaitFor("SHUTDOWN"))
            Dim until = Date.Now.AddSeconds(10)
            Do Until service.Runner.ShutdownRaised OrElse Date.Now > until
                Thread.Sleep(100)
            Loop
            Assert.True(service.Runner.ShutdownRaised)
        End Using
    End Sub

    <Fact>
    Public Sub LegacyModeGivesNoLodgedLineAndFindsTheBillBySender()
        Using service As New ServiceDomain(Function(c) c.Replace("LegacyMode=""false""", "LegacyMode=""true"""))
            ' In legacy mode the B record gets no reply within 3 seconds, and a BILLINFO with no
            ' reference should still find the bill from the sender's address.
            Dim replies = Device.Converse(Till, 3000, PaymentManagerTests.BRecord("TABLE 4"), "BILLINFO")
            Assert.Equal("", replies(0))
            Assert.StartsWith("BILLINFO,1,", replies(1))
        End Using
    End Sub

    <Fact>
    Public Sub TheOnlyConfiguredTillIsEdited()
        ' Removing the text till route leaves one socket till, which Single() requires.
        ' UpdateSocketPos takes the old and new entries as XML and should write the new
        ' description back to the configuration file.
        Using service As New ServiceDomain(Function(c) c.Replace("<POSRoute Description=""TEXT TILL"" PosType=""TEXT"" Wildcard=""TT"" PEDIPAddress=""127.0.0.3"" />", ""))
            Dim till = Utilities.XmlDeserializeObject(Of List(Of Pos))(CStr(service.Runner.Api("GetPos"))).OfType(Of SocketPOS)().Single()
            Dim edited As New SocketPOS With {.IPAddress = till.IPAddress, .PortNumber = till.PortNumber, .Description = "TILL ONE", .PEDIPAddress = till.PEDIPAddress, .POSType = POSRouteType.SOCKET}
            Assert.True(CBool(service.Runner.Api("UpdateSocketPos", Utilities.XmlSerializeObject(till), Utilities.XmlSerializeObject(edited))))
            Assert.Contains("Description=""TILL ONE""", File.ReadAllText(ServiceDomain.ConfigFile))
            Assert.Contains("<Description>TILL ONE</Description>", CStr(service.Runner.Api("GetPos")))
        End Using
    End Sub
End Class
