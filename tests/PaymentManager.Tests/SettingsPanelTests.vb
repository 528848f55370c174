Imports System.Reflection
Imports System.Windows.Forms
Imports PaymentManagerCore

''' <summary>
''' The settings panel's own checks, on the settings the service gives, in a shown window (the
''' checks run while the focus is in the panel).
''' </summary>
Public Class SettingsPanelTests

    <Fact>
    Public Sub SettingsPanelRefusesAnEmptyPathAndABadExtension()
        Dim settingsXml As String
        Using service As New ServiceDomain()
            settingsXml = CStr(service.Runner.Api("GetSettings"))
        End Using
        Using window As New Form(), panel As New PaymentManagerUI.ucSettingsPanel(Utilities.XmlDeserializeObject(Of Settings)(settingsXml), Nothing)
            window.Controls.Add(panel)
            window.Show()
            Dim member = Function(name As String) GetType(PaymentManagerUI.ucSettingsPanel).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(panel)
            Dim errors = CType(member("ErrorProvider1"), ErrorProvider)
            Dim check = Function(field As String, text As String) As String
                            Dim box = CType(member(field), TextBox)
                            box.Focus()
                            Application.DoEvents()
                            box.Text = text
                            Dim e As New System.ComponentModel.CancelEventArgs()
                            GetType(PaymentManagerUI.ucSettingsPanel).GetMethod(field & "_Validating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(panel, {box, e})
                            Return If(e.Cancel, errors.GetError(box), box.Text)
                        End Function
            Assert.Equal("Invalid file path", check("tbInputFilePath", ""))
            Assert.Equal("Invalid file path", check("tbInputFilePath", "tmp"))
            Assert.Equal("C:\tmp\", check("tbInputFilePath", "C:\tmp"))
            Assert.Equal("Invalid extension", check("tbInputFileExtension", "."))
            Assert.Equal("txt", check("tbInputFileExtension", ".txt"))
        End Using
    End Sub
End Class
