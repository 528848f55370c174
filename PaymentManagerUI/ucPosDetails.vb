''' <summary>
''' Shows one POS record in a user control that starts read-only and switches between viewing and
''' editing. Edit unlocks the fields that fit the POS route type. Save builds a new core POS object
''' of the matching subtype from the fields and compares it with the original. If they differ, it
''' sends both as XML to the GUI controller and raises Reload on success. Cancel and the constructor
''' both call ClearControls, which reloads the fields from the held POS and locks them again, so
''' that POS must be set before ClearControls runs.
''' </summary>
Public Class ucPosDetails

    Private Property mPos As PaymentManagerContracts.IPOS
    Private mGuiController As PaymentManagerAPIWrapper.GUIController

    Public Event Reload()

    Public Sub New(ByVal pos As PaymentManagerContracts.IPOS, ByVal guiController As PaymentManagerAPIWrapper.GUIController)

        InitializeComponent()
        mPos = pos
        mGuiController = guiController
        ClearControls()

    End Sub

    Private Sub ucPosDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both IP controls report validation problems through the same error provider on this
        ' form.
        usrPOSIP.ErrorProvider = Me.ErrorProvider1
        usrPEDIP.ErrorProvider = Me.ErrorProvider1
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click

        tbPosName.Enabled = True
        usrPEDIP.Enabled = True

        ' The POS name and PED IP can be edited for every type. A TEXT route gets a wildcard
        ' instead of a port and POS IP, and every other type gets the reverse.
        If mPos.POSType = PaymentManagerContracts.POSRouteType.TEXT Then
            numPortNo.Enabled = False
            usrPOSIP.Enabled = False
            tbWildcard.Enabled = True
        Else
            numPortNo.Enabled = True
            usrPOSIP.Enabled = True
            tbWildcard.Enabled = False
        End If

        btnSave.Enabled = True
        btnCancel.Enabled = True
        btnEdit.Enabled = False

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Only SOCKET and TEXT are handled, so Save does nothing for any other route type.
        Select Case mPos.POSType
            Case PaymentManagerContracts.POSRouteType.SOCKET
                SaveSocketPOS()
            Case PaymentManagerContracts.POSRouteType.TEXT
                SaveTextPOS()
        End Select

    End Sub

    Private Sub SaveSocketPOS()

        ' The variable is typed as the base Pos so the shared properties can be set in the With
        ' block below, and DirectCast reaches the socket-only properties.
        Dim socketPOS As PaymentManagerCore.Pos
        socketPOS = New PaymentManagerCore.SocketPOS
        DirectCast(socketPOS, PaymentManagerCore.SocketPOS).IPAddress = usrPOSIP.IPAddress
        DirectCast(socketPOS, PaymentManagerCore.SocketPOS).PortNumber = Convert.ToInt32(numPortNo.Value)

        With socketPOS
            .Description = tbPosName.Text
            .PEDIPAddress = usrPEDIP.IPAddress
            ' The route type is copied from the original, so Equals compares values of the same
            ' kind.
            .POSType = mPos.POSType
        End With

        ' If Equals reports no change, the controller is never called and only a message is shown.
        If mPos.Equals(socketPOS) = False Then
            If mGuiController.UpdateSocketPos(PaymentManagerCore.Utilities.XmlSerializeObject(mPos), PaymentManagerCore.Utilities.XmlSerializeObject(socketPOS)) Then
                MessageBox.Show("Update successful!")
                ' The held POS is not replaced here, so the host has to rebuild the control from
                ' fresh data when it handles Reload.
                RaiseEvent Reload()
            Else
                MessageBox.Show("POS could not be updated, please try again later!")
            End If
        Else
            MessageBox.Show("POS details have not changed!")
        End If

    End Sub

    Private Sub SaveTextPOS()
        Dim textPOS As PaymentManagerCore.Pos
        textPOS = New PaymentManagerCore.TextPOS
        DirectCast(textPOS, PaymentManagerCore.TextPOS).Wildcard = tbWildcard.Text

        With textPOS
            .Description = tbPosName.Text
            .PEDIPAddress = usrPEDIP.IPAddress
            .POSType = mPos.POSType
        End With

        If mPos.Equals(textPOS) = False Then
            If mGuiController.UpdateTextPos(PaymentManagerCore.Utilities.XmlSerializeObject(mPos), PaymentManagerCore.Utilities.XmlSerializeObject(textPOS)) Then
                MessageBox.Show("Update successful!")
                RaiseEvent Reload()
            Else
                MessageBox.Show("POS could not be updated, please try again later!")
            End If
        Else
            MessageBox.Show("POS details have not changed!")
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ClearControls()
    End Sub

    Private Sub ClearControls()

        Select Case mPos.POSType
            Case PaymentManagerContracts.POSRouteType.SOCKET
                ' A SOCKET-typed POS is expected to implement ISocketPOS, or else TryCast yields
                ' Nothing.
                Dim socketPOS = TryCast(mPos, PaymentManagerContracts.ISocketPOS)
                usrPOSIP.IPAddress = socketPOS.IPAddress
                numPortNo.Value = socketPOS.PortNumber
                tbWildcard.Text = ""
            Case PaymentManagerContracts.POSRouteType.TEXT
                Dim TextPos = TryCast(mPos, PaymentManagerContracts.ITextPOS)
                ' A text POS has no port, so the port box shows 0.
                numPortNo.Value = 0
                tbWildcard.Text = TextPos.Wildcard
        End Select

        tbPosName.Text = mPos.Description
        usrPEDIP.IPAddress = mPos.PEDIPAddress

        tbPosName.Enabled = False
        usrPEDIP.Enabled = False
        usrPOSIP.Enabled = False
        numPortNo.Enabled = False
        tbWildcard.Enabled = False

        btnEdit.Enabled = True
        btnSave.Enabled = False
        btnCancel.Enabled = False

    End Sub
End Class
