''' <summary>
''' Enters a new socket or text till and adds it through the service, which rewrites its
''' configuration and restarts.
''' </summary>
Public Class AddPosForm
    Inherits Form

    Private mGuiController As PaymentManagerAPIWrapper.GUIController

    Private rbSocket As New RadioButton With {.Text = "Socket POS", .Checked = True, .Location = New Point(110, 12), .AutoSize = True}
    Private rbText As New RadioButton With {.Text = "Text POS", .Location = New Point(210, 12), .AutoSize = True}
    Private tbPosName As New TextBox With {.Location = New Point(110, 40), .Width = 180}
    Private ErrorProvider1 As New ErrorProvider
    Private usrPOSIP As New ucIPAddress With {.Location = New Point(110, 70), .ErrorProvider = ErrorProvider1}
    Private numPortNo As New NumericUpDown With {.Location = New Point(110, 100), .Maximum = 65535}
    Private tbWildcard As New TextBox With {.Location = New Point(110, 130), .Width = 80, .Enabled = False}
    Private usrPEDIP As New ucIPAddress With {.Location = New Point(110, 160), .ErrorProvider = ErrorProvider1}
    Private WithEvents btnAdd As New Button With {.Text = "Add", .Location = New Point(110, 200)}
    Private WithEvents btnCancel As New Button With {.Text = "Cancel", .Location = New Point(200, 200)}

    Public Sub New(ByVal guiController As PaymentManagerAPIWrapper.GUIController)
        mGuiController = guiController
        Me.Text = "Add new POS"
        Me.ClientSize = New Size(320, 240)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        ' Label i sits at y = 14 + i * 30, two pixels below its control at 12 + i * 30. For
        ' example, "Port" (i = 3) is at 104, beside numPortNo at 100.
        Dim labels = {"Type", "Name", "POS IP", "Port", "Wildcard", "PED IP"}
        For i = 0 To labels.Length - 1
            Me.Controls.Add(New Label With {.Text = labels(i), .Location = New Point(12, 14 + i * 30), .AutoSize = True})
        Next
        Me.Controls.AddRange(New Control() {rbSocket, rbText, tbPosName, usrPOSIP, numPortNo, tbWildcard, usrPEDIP, btnAdd, btnCancel})
        ' Only rbText's handler is needed. Both radio buttons sit directly on the form, so
        ' checking either one unchecks the other and raises rbText.CheckedChanged. The initial
        ' enabled states above already match the Socket default.
        AddHandler rbText.CheckedChanged, Sub()
                                              usrPOSIP.Enabled = rbSocket.Checked
                                              numPortNo.Enabled = rbSocket.Checked
                                              ' usrPEDIP is never toggled because both till types
                                              ' carry a PED IP.
                                              tbWildcard.Enabled = rbText.Checked
                                          End Sub
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim added As Boolean
        If rbSocket.Checked Then
            ' For a socket till, only the IP, port, name, PED IP and type are filled in. The
            ' object is serialized to XML, and the controller's Boolean result decides the message
            ' shown.
            Dim socketPOS As New PaymentManagerCore.SocketPOS With {
                .IPAddress = usrPOSIP.IPAddress,
                .PortNumber = Convert.ToInt32(numPortNo.Value),
                .Description = tbPosName.Text,
                .PEDIPAddress = usrPEDIP.IPAddress,
                .POSType = PaymentManagerContracts.POSRouteType.SOCKET}
            added = mGuiController.AddSocketPos(PaymentManagerCore.Utilities.XmlSerializeObject(socketPOS))
        Else
            ' The parameterless constructor has an empty body, so no wildcard validation runs and
            ' no text server starts. This object only carries fields for serialization.
            Dim textPOS As New PaymentManagerCore.TextPOS With {
                .Wildcard = tbWildcard.Text,
                .Description = tbPosName.Text,
                .PEDIPAddress = usrPEDIP.IPAddress,
                .POSType = PaymentManagerContracts.POSRouteType.TEXT}
            added = mGuiController.AddTextPos(PaymentManagerCore.Utilities.XmlSerializeObject(textPOS))
        End If
        ' On failure the form stays open, so the same entries can be submitted again.
        If added Then
            MessageBox.Show("POS added!")
            Me.Close()
        Else
            MessageBox.Show("POS could not be added, please try again later!")
        End If
    End Sub

    ''' <summary>
    ''' Closes without calling the controller, so nothing is added.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
