''' <summary>
''' The text till TT exchanges files in the configured folder: requests TT*.in, replies beside
''' them.
''' </summary>
Public Class TextTillTests
    Private Const Terminal As String = TillTests.Ped

    <Fact>
    Public Sub RequestFilesGetTheirRepliesAsFiles()
        Using service As New ServiceDomain()
            Device.Drop("TT1.in", PaymentManagerTests.BRecord("TABLE 7"))
            Assert.Contains("PAYMENT LODGED SUCCESSFULLY", Device.WaitForFile("TT1.out"))
            Device.Drop("TT2.in", "BILLINFO,TABLE 7")
            Assert.StartsWith("BILLINFO,1,", Device.WaitForFile("TT2.out"))
            Device.Drop("TT3.in", PaymentManagerTests.BRecord("TABLE 8", transactionType:="09"))
            ' Transaction type 09 is refused with -2, as it is over TCP.
            Assert.StartsWith("-2,", Device.WaitForFile("TT3.out"))
            Device.Drop("TT4.in", "CANCELBILL,TABLE 7")
            Assert.Contains("PAYMENT CANCELLED SUCCESSFULLY", Device.WaitForFile("TT4.out"))
            Device.Drop("XX5.in", "BILLINFO,TABLE 7")
            ' The XX prefix does not match the TT wildcard, so no reply file should appear within
            ' 3 seconds.
            Assert.Null(Device.WaitForFile("XX5.out", 3))
        End Using
    End Sub

    <Fact>
    Public Sub TextTillServesCloseBillWaiterVatAndResult()
        ' Every Method="SOCKET" becomes TEXT, so close-bill, VAT and waiter lines are expected as
        ' files (CB*.cls, TT1.vat, WV*.wtr) instead of socket writes.
        Using service As New ServiceDomain(Function(c) c.Replace("Method=""SOCKET""", "Method=""TEXT""")), terminalDevice As New Device(Terminal)
            Device.Drop("TT1.in", PaymentManagerTests.BRecord("TABLE 7"))
            Assert.NotNull(Device.WaitForFile("TT1.out"))

            Device.Send(Terminal, "CLOSEBILL,100,TABLE 7,12,127.0.0.3")
            Assert.StartsWith("CLOSEBILL,100,TABLE 7,12,127.0.0.3", Device.WaitForFile("CB*.cls"))

            Device.Send(Terminal, "GETVAT,100,12,127.0.0.3,1")
            Assert.StartsWith("GETVAT,100,12,127.0.0.3,TABLE 7", Device.WaitForFile("TT1.vat"))

            Device.Send(Terminal, "RESULT,,1,0,,,,,,,,,,,,,,,,,12,,0,7.50,0,12")
            Assert.Contains("TABLE 7", Device.WaitForFile("TT1.out*"))

            Device.Send(Terminal, "WAITER,12")
            Assert.StartsWith("WAITER,12,", Device.WaitForFile("WV*.wtr"))
            Assert.Contains("DONE", terminalDevice.WaitFor("DONE"))
            Device.Drop("TT6.in", "WAITER,TABLE 7,12,127.0.0.3")
            ' A waiter request dropped as a file should reach the terminal with its fields
            ' reordered and a blank third field.
            Assert.Contains("WAITER,TABLE 7,,127.0.0.3,12", terminalDevice.WaitFor("WAITER,TABLE 7"))
        End Using
    End Sub

    <Fact>
    Public Sub AfterASettingsUpdateOnlyTheNewMonitorAnswers()
        Using service As New ServiceDomain()
            Dim settings = CStr(service.Runner.Api("GetSettings"))
            Assert.Contains(">out<", settings)
            ' Changing the out extension to txt through UpdateSettings should move every reply to
            ' .txt. The six unknown tables each get -77, and no .out file should appear.
            service.Runner.Api("UpdateSettings", settings.Replace(">out<", ">txt<"))
            For i = 1 To 6
                Device.Drop("TT" & i & ".in", "BILLINFO,TABLE " & i)
            Next
            For i = 1 To 6
                Assert.StartsWith("-77,", Device.WaitForFile("TT" & i & ".txt"))
            Next
            Assert.Empty(Directory.GetFiles(ServiceDomain.TextFolder, "*.out"))
        End Using
    End Sub
End Class
