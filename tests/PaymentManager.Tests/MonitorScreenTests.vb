Imports System.Reflection
Imports System.Windows.Forms
Imports PaymentManagerCore

''' <summary>
''' The monitor's screens in a shown window (their checks run while the focus is in them): the
''' settings panel on the settings the service gives, the new-till form's address boxes and the
''' lists of payments and terminals.
''' </summary>
Public Class MonitorScreenTests

    ''' <summary>
    ''' Reads a non-public instance property, or the field of that name when no property is found or
    ''' its value is Nothing. GetField searches only the object's own type, so a member declared
    ''' private in a base class is missed, and a name that is neither ends in a
    ''' NullReferenceException.
    ''' </summary>
    Private Shared Function Member(owner As Object, name As String) As Object
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim t = owner.GetType()
        Return If(t.GetProperty(name, flags)?.GetValue(owner), t.GetField(name, flags).GetValue(owner))
    End Function

    <Fact>
    Public Sub AddPosFormValidatesATypedAddress()
        Using form As New PaymentManagerUI.AddPosForm(Nothing)
            form.Show()
            Dim address = CType(Member(form, "usrPOSIP"), PaymentManagerUI.ucIPAddress)
            address.IPAddress = "127.0.0.5"
            Dim e As New System.ComponentModel.CancelEventArgs()
            GetType(PaymentManagerUI.ucIPAddress).GetMethod("tbBlock_Validating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(address, {Member(address, "tbBlock1"), e})
            Assert.False(e.Cancel)
        End Using
    End Sub

    <Fact>
    Public Sub ListsShowEveryEntryAndScrollToTheLast()
        ' Each list gets eight entries, more than fit in the window's 450-pixel height, which the
        ' scroll check depends on.
        Dim payments = Enumerable.Range(1, 8).Select(Function(i) New Payment With {.Id = i, .Reference = "TABLE " & i}).ToList()
        Dim terminals = Enumerable.Range(1, 8).Select(Function(i) New Terminal With {.IPAddress = "127.0.0." & (i + 2)}).ToList()
        Dim tills = Enumerable.Range(1, 8).Select(Function(i) CType(New SocketPOS With {.Id = i, .Description = "TILL " & i}, Pos)).ToList()
        Using window As New Form With {.ClientSize = New Drawing.Size(800, 450)},
              paymentsPanel As New PaymentManagerUI.ucPaymentsPanel(payments, Nothing),
              terminalsPanel As New PaymentManagerUI.ucTerminalPanel(terminals, Nothing),
              tillsPanel As New PaymentManagerUI.ucPosPanel(tills, Nothing)
            ' As MainForm does, each screen goes into the shown window.
            window.Show()
            For Each screen In New Control() {paymentsPanel, terminalsPanel, tillsPanel}
                ' Clear removes the previous screen without disposing it; the Using block disposes
                ' all three at the end.
                window.Controls.Clear()
                window.Controls.Add(screen)
                ' DoEvents lets the added screen lay out before it is measured.
                Application.DoEvents()
                Dim list = CType(Member(screen, If(screen Is paymentsPanel, "PaymentListPanel", If(screen Is terminalsPanel, "TerminalListPanel", "PosListPanel"))), Control)
                Assert.Equal(8, list.Controls.Count)
                ' Requiring Bottom to lie between Height and the list's client height places each
                ' entry wholly inside the list, since Bottom ≥ Height means Top ≥ 0.
                Assert.All(list.Controls.Cast(Of Control)(), Sub(entry) Assert.InRange(entry.Bottom, entry.Height, list.ClientSize.Height))
                ' More entries than fit: the scroll bar is there from the start and reaches the last.
                Dim scroll = CType(Member(screen, "ScrollPanel"), Panel)
                Assert.True(scroll.VerticalScroll.Visible)
                Dim last = list.Controls(7)
                ' Asking for the list's full height scrolls past the end, and the panel clamps
                ' this to its furthest position.
                scroll.AutoScrollPosition = New Drawing.Point(0, list.Height)
                Application.DoEvents()
                ' The last entry's top is mapped into the scroll panel's coordinates; with its
                ' height added, its bottom must lie within the visible area.
                Assert.InRange(scroll.PointToClient(last.PointToScreen(Drawing.Point.Empty)).Y + last.Height, last.Height, scroll.ClientSize.Height)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub LiveLinesUpdateTheTerminalListAndTheTillsLight()
        Using terminalsPanel As New PaymentManagerUI.ucTerminalPanel(New List(Of Terminal) From {New Terminal With {.IPAddress = "127.0.0.3"}}, Nothing),
              tillsPanel As New PaymentManagerUI.ucPosPanel(New List(Of Pos) From {New SocketPOS With {.Id = 1, .Description = "TILL 1"}}, Nothing)
            ' The last terminal leaves, then another comes: the list holds only the new entry.
            terminalsPanel.ProcessLine("TERMINAL,D,127.0.0.3")
            terminalsPanel.ProcessLine("TERMINAL,C,127.0.0.4,W1,TABLE 1,0")
            Dim list = CType(Member(terminalsPanel, "TerminalListPanel"), Control)
            ' Comparing type names as a sequence checks both that exactly one control is left and
            ' that it is a ucTerminalEntry.
            Assert.Equal({"ucTerminalEntry"}, list.Controls.Cast(Of Control)().Select(Function(c) c.GetType().Name))
            ' A connected till's light is green.
            tillsPanel.UpdatePosStatus(1, PaymentManagerContracts.POSStatus.CONNECTED)
            Dim entry = CType(Member(tillsPanel, "PosListPanel"), Control).Controls(0)
            ' The light is the first entry's private oval shape, checked through its FillColor.
            Assert.Equal(Drawing.Color.Green, CType(Member(entry, "shapeStatus"), Microsoft.VisualBasic.PowerPacks.OvalShape).FillColor)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsPanelRefusesAnEmptyPathAndABadExtension()
        Dim settingsXml As String
        ' A service is started only to obtain its settings XML, and it is disposed before the
        ' panel is built from that XML.
        Using service As New ServiceDomain()
            settingsXml = CStr(service.Runner.Api("GetSettings"))
        End Using
        Using window As New Form(), panel As New PaymentManagerUI.ucSettingsPanel(Utilities.XmlDeserializeObject(Of Settings)(settingsXml), Nothing)
            window.Controls.Add(panel)
            window.Show()
            Dim errors = CType(Member(panel, "ErrorProvider1"), ErrorProvider)
            ' Focuses the box, sets the text and calls the panel's private handler named after the
            ' field. A cancelled check returns the ErrorProvider's message; otherwise it returns
            ' the text as the handler left it.
            Dim check = Function(field As String, text As String) As String
                            Dim box = CType(Member(panel, field), TextBox)
                            box.Focus()
                            Application.DoEvents()
                            box.Text = text
                            Dim e As New System.ComponentModel.CancelEventArgs()
                            GetType(PaymentManagerUI.ucSettingsPanel).GetMethod(field & "_Validating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(panel, {box, e})
                            Return If(e.Cancel, errors.GetError(box), box.Text)
                        End Function
            Assert.Equal("Invalid file path", check("tbInputFilePath", ""))
            Assert.Equal("Invalid file path", check("tbInputFilePath", "tmp"))
            ' C:\tmp comes back as C:\tmp\, so a valid path gets a trailing backslash. Likewise
            ' ".txt" comes back as "txt" without the dot, while "." alone is refused.
            Assert.Equal("C:\tmp\", check("tbInputFilePath", "C:\tmp"))
            Assert.Equal("Invalid extension", check("tbInputFileExtension", "."))
            Assert.Equal("txt", check("tbInputFileExtension", ".txt"))
        End Using
    End Sub
End Class
