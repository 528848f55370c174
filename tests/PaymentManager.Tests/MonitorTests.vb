Imports PaymentManagerAPIWrapper
Imports PaymentManagerContracts
Imports PaymentManagerCore

''' <summary>
''' The monitor's start through its GUIController against the API hosted as OnStart hosts it;
''' the monitor's own socket on 29050 is played by a listener.
''' </summary>
Public Class MonitorTests

    <Fact>
    Public Sub MonitorRegistersThroughTheApiAndGetsTheServicesLines()
        Using service As New ServiceDomain(host:=True), monitor As New Device("127.0.0.1", 29050)
            Dim controller As New GUIController()
            Assert.True(controller.RegisterClient("127.0.0.1", 29050))
            Assert.Contains("<Description>TILL 1</Description>", controller.GetPos())
            Device.Send(TillTests.Till, PaymentManagerTests.BRecord("TABLE 1"))
            Assert.Contains("PAYMENT,N", monitor.WaitFor("PAYMENT,N"))
        End Using
    End Sub

    <Fact>
    Public Sub TillsAreEditedAddedAndDeletedThroughTheService()
        Using service As New ServiceDomain(host:=True), first As New Device("127.0.0.3"), second As New Device("127.0.0.4"), third As New Device("127.0.0.7")
            ' Three terminals still processing a request make the restart outlast WCF's default minute.
            For Each terminal In {"127.0.0.3", "127.0.0.4", "127.0.0.7"}
                ' Each terminal starts a BILLLIST request. Only the third is waited for, so the
                ' first two may still be busy when the edits below restart the service.
                Device.Send(terminal, "BILLLIST,100,,REQUEST")
            Next
            third.WaitFor("DONE")
            Dim controller As New GUIController()
            ' Single throws unless exactly one socket till has the description TILL 1.
            Dim till = Utilities.XmlDeserializeObject(Of List(Of Pos))(controller.GetPos()).OfType(Of SocketPOS)().Single(Function(p) p.Description = "TILL 1")
            Dim edited As New SocketPOS With {.IPAddress = till.IPAddress, .PortNumber = till.PortNumber, .Description = "TILL 9", .PEDIPAddress = till.PEDIPAddress, .POSType = POSRouteType.SOCKET}
            ' UpdateSocketPos takes the old and the new till as XML; only the description changes,
            ' from TILL 1 to TILL 9.
            Assert.True(controller.UpdateSocketPos(Utilities.XmlSerializeObject(till), Utilities.XmlSerializeObject(edited)))
            Assert.True(controller.AddTextPos(Utilities.XmlSerializeObject(New TextPOS With {.Wildcard = "NT", .Description = "NEW TEXT TILL", .PEDIPAddress = "127.0.0.3", .POSType = POSRouteType.TEXT})))
            Dim tills = controller.GetPos()
            Assert.Contains("<Description>TILL 9</Description>", tills)
            Assert.DoesNotContain("<Description>TILL 1</Description>", tills)
            Assert.Contains("<Wildcard>NT</Wildcard>", tills)
            ' The service's configuration file must hold at least one PosType attribute, and each
            ' one must be SOCKET or TEXT.
            Dim written = Text.RegularExpressions.Regex.Matches(File.ReadAllText(ServiceDomain.ConfigFile), "PosType=""(\w+)""").Cast(Of Text.RegularExpressions.Match)().ToList()
            Assert.NotEmpty(written)
            Assert.All(written, Sub(m) Assert.Contains(m.Groups(1).Value, {"SOCKET", "TEXT"}))
            ' The till still lodges a payment after the edit, because its address and port were
            ' kept.
            Assert.Contains("PAYMENT LODGED", Device.Send(TillTests.Till, PaymentManagerTests.BRecord("TABLE 1")))

            ' DeletePos is given an address, and afterwards the till described as TILL 9 must be
            ' gone.
            Assert.True(controller.DeletePos("127.0.0.2"))
            Assert.DoesNotContain("TILL 9", controller.GetPos())
        End Using
    End Sub

    <Fact>
    Public Sub PaymentsAreLockedUnlockedAndDeletedAndTheMonitorIsTold()
        Using service As New ServiceDomain(host:=True), monitor As New Device("127.0.0.1", 29050)
            Dim controller As New GUIController()
            controller.RegisterClient("127.0.0.1", 29050)
            Device.Send(TillTests.Till, PaymentManagerTests.BRecord("TABLE 1"))
            ' The first payment lodged has Id 1. Locking it through the controller records PAYMENT
            ' MANAGER as LockedBy.
            Assert.True(controller.LockPayment(1D))
            Assert.Contains("<LockedBy>PAYMENT MANAGER</LockedBy>", controller.GetPayments())
            ' A locked payment cannot be deleted. Once it is unlocked it can be, and the monitor
            ' is sent "PAYMENT,U,1".
            Assert.False(controller.DeletePayment(1D))
            Assert.True(controller.UnlockPayment(1D))
            Assert.Contains("PAYMENT,U,1", monitor.WaitFor("PAYMENT,U,1"))
            Assert.True(controller.DeletePayment(1D))
            Assert.DoesNotContain("TABLE 1", controller.GetPayments())
        End Using
    End Sub

    <Fact>
    Public Sub ConnectedTerminalsAreListedAndTheMonitorIsTold()
        Using service As New ServiceDomain(host:=True), monitor As New Device("127.0.0.1", 29050), terminal As New Device(TillTests.Ped)
            Dim controller As New GUIController()
            controller.RegisterClient("127.0.0.1", 29050)
            Device.Send(TillTests.Ped, "BILLLIST,100,,REQUEST")
            ' Waiting for DONE ensures the terminal's request has finished before the terminal
            ' list is read.
            terminal.WaitFor("DONE")
            Assert.Contains("<IPAddress>127.0.0.3</IPAddress>", controller.GetTerminals())
            Assert.Contains("TERMINAL,C,127.0.0.3", monitor.WaitFor("TERMINAL,C"))
        End Using
    End Sub

    <Fact>
    Public Sub SettingsUpdateRestartsTheServiceWithTheNewValues()
        ' The thread's current context is saved and restored in Finally, so the Windows Forms
        ' context set below does not outlive this test.
        Dim context = Threading.SynchronizationContext.Current
        Try
            Using service As New ServiceDomain(host:=True), monitor As New Device("127.0.0.1", 29050)
                ' Called as the settings panel calls it: updated on a worker thread and polled from a
                ' thread with the UI's synchronization context.
                Threading.SynchronizationContext.SetSynchronizationContext(New Windows.Forms.WindowsFormsSynchronizationContext())
                Dim controller As New GUIController()
                controller.RegisterClient("127.0.0.1", 29050)
                Dim settings = controller.GetSettings()
                Assert.Contains("<LegacyMode>false</LegacyMode>", settings)
                ' The update runs on a worker thread while this thread polls progress every 400
                ' ms; each reading must lie between 0 and 100.
                Dim update = Threading.Tasks.Task.Run(Sub() controller.UpdateSettings(settings.Replace("<LegacyMode>false</LegacyMode>", "<LegacyMode>true</LegacyMode>")))
                Do Until update.IsCompleted
                    Assert.InRange(controller.GetProgressPercentage(), 0D, 100D)
                    Threading.Thread.Sleep(400)
                Loop
                ' GetResult rethrows any exception the update raised.
                update.GetAwaiter().GetResult()
                ' Once the update is done, progress reads 0 again and GetSettings returns the new
                ' LegacyMode value.
                Assert.Equal(0D, controller.GetProgressPercentage())
                Assert.Contains("<LegacyMode>true</LegacyMode>", controller.GetSettings())
                ' After the restart, the registered monitor is sent the startup line.
                Assert.Contains("PAYMENT MANAGER STARTUP", monitor.WaitFor("PAYMENT MANAGER STARTUP"))
            End Using
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(context)
        End Try
    End Sub

    <Fact>
    Public Sub WithoutTheServiceTheMonitorsFirstCallFails()
        ' With no ServiceDomain running, nothing answers, so the first call throws; any exception
        ' type passes.
        Assert.ThrowsAny(Of Exception)(Function() New GUIController().RegisterClient("127.0.0.1", 29050))
    End Sub
End Class
