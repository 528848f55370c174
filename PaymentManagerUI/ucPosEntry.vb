' A clickable row that shows one POS's description and id next to a shape coloured by its
' connection status. Setting Status raises the private StatusUpdated event, which UpdatePosStatus
' handles by repainting the shape, switching onto the shape container's thread first when needed.
' Clicking the row raises ShowPosDetails with this row, and a confirmed delete (Delete key or the
' delete picture) asks the GUI controller to delete the POS by Identifier, raising Reload only
' when that call returns True.
Imports PaymentManagerContracts
Imports Microsoft.VisualBasic.PowerPacks

Public Class ucPosEntry

    Public Event ShowPosDetails(ByVal sender As ucPosEntry)
    Public Event Reload()

    Private Event StatusUpdated()

    Private _Pos As IPOS
    Private _Animate As Boolean = False

    Private mStatus As POSStatus

    Private mGuiController As PaymentManagerAPIWrapper.GUIController

    Public Property Pos As IPOS
        Get
            Return _Pos
        End Get
        Set(value As IPOS)
            _Pos = value
        End Set
    End Property

    Public Property Animate As Boolean
        Get
            Return _Animate
        End Get
        Set(value As Boolean)
            _Animate = value
        End Set
    End Property

    Public Property Status As POSStatus
        Get
            Return mStatus
        End Get
        Set(value As POSStatus)
            mStatus = value
            ' Every assignment repaints, even when the value is unchanged, because the event is
            ' raised unconditionally.
            RaiseEvent StatusUpdated()
        End Set
    End Property

    Private Sub PosControl_Click(sender As Object, e As MouseEventArgs) Handles MyBase.Click, PictureBox1.Click, lblPosName.Click, lblPosId.Click
        RaiseEvent ShowPosDetails(Me)
    End Sub

    Public Sub New(ByVal pos As PaymentManagerCore.Pos, ByVal guiController As PaymentManagerAPIWrapper.GUIController)

        ' This call is required by the designer.
        InitializeComponent()

        Me.Pos = pos
        lblPosName.Text = pos.Description
        lblPosId.Text = pos.Id

        ' This comes after InitializeComponent because the status handler draws on shapeStatus; it
        ' runs before mGuiController is set, which the drawing does not use.
        Me.Status = pos.Status

        Me.mGuiController = guiController

    End Sub

    Private Sub shapeStatus_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles shapeStatus.Paint
    End Sub

    Private Sub ucPosEntry_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        If e.KeyCode = Keys.Delete Then
            If MessageBox.Show("Are you sure you want to delete this POS?", "Delete POS", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                ' Deletion uses Identifier, not the Id shown in lblPosId; on False nothing further
                ' happens and no Reload is raised.
                If Me.mGuiController.DeletePos(Me.Pos.Identifier) Then
                    MessageBox.Show("POS deleted successfully")
                    RaiseEvent Reload()
                End If
            End If
        End If

    End Sub

    Private Sub UpdatePosStatus() Handles Me.StatusUpdated
        If Me.ShapeContainer1.InvokeRequired Then
            ' Invoke runs this same method again on the container's thread and waits for it, so
            ' that call takes the Else branch.
            Me.ShapeContainer1.Invoke(New delUpdatePosStatus(AddressOf UpdatePosStatus))
        Else
            Me.shapeStatus.FillGradientColor = Color.White
            Me.shapeStatus.FillGradientStyle = FillGradientStyle.BackwardDiagonal

            If Me.Status = POSStatus.CONNECTED Then

                ' Three blinks of 400 ms green plus 400 ms gray block the running thread for about
                ' 3 × 800 = 2400 ms before the final green below.
                If Me.Animate Then
                    For index = 3 To 1 Step -1

                        Me.shapeStatus.FillColor = Color.Green
                        Me.Refresh()
                        System.Threading.Thread.Sleep(400)
                        Me.shapeStatus.FillColor = Color.Gray
                        Me.Refresh()
                        System.Threading.Thread.Sleep(400)
                    Next
                Else

                    Me.shapeStatus.FillColor = Color.Green
                    Me.Refresh()

                End If

                Me.shapeStatus.FillColor = Color.Green
                Me.Refresh()
            ElseIf Me.Status = POSStatus.DISCONNECTED Then
                Me.shapeStatus.FillColor = Color.Orange
            ElseIf Me.Status = POSStatus.ConnectingManager Then
                Me.shapeStatus.FillColor = Color.Gray
            ElseIf Me.Status = POSStatus.SHUTDOWN Then
                Me.shapeStatus.FillColor = Color.Red
            End If

            Me.shapeStatus.FillStyle = FillStyle.Solid


            Me.shapeStatus.Refresh()
        End If

    End Sub

    Private Sub UpdateStatusThread()

    End Sub

    Private Sub pbxDelete_Click(sender As Object, e As System.EventArgs) Handles pbxDelete.Click

        If MessageBox.Show("Are you sure you want to delete this POS?", "Delete POS", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
            If Me.mGuiController.DeletePos(Me.Pos.Identifier) Then
                MessageBox.Show("POS deleted successfully")
                RaiseEvent Reload()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Has no parameters, so it matches UpdatePosStatus for the Invoke call above.
    ''' </summary>
    Private Delegate Sub delUpdatePosStatus()
End Class
