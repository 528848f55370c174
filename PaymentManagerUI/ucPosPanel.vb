Imports PaymentManagerCore
Imports PaymentManagerContracts

Public Class ucPosPanel

#Region "Private Vars"
    Private mGuiController As PaymentManagerAPIWrapper.GUIController

#End Region

    Public Event Reload()

    Public Sub New(ByVal posList As List(Of Pos), ByVal guiController As PaymentManagerAPIWrapper.GUIController)

        ' This call is required by the designer.
        InitializeComponent()

        Me.mGuiController = guiController

        ' A null or empty list leaves the panel blank.
        If Not posList Is Nothing AndAlso posList.Count > 0 Then
            For Each item In posList
                Dim ctl = New ucPosEntry(item, mGuiController)
                AddHandler ctl.ShowPosDetails, AddressOf ShowPosDetails
                AddHandler ctl.Reload, AddressOf Me.ReloadHandler
                Me.PosListPanel.Add(ctl)
            Next
        End If

    End Sub

    Private Sub ucPosPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The list was filled before the screen was shown: laying the scroll panel out again gives
        ' it the list's size, so a list longer than the screen has its scroll bar from the start.
        ScrollPanel.PerformLayout()
    End Sub

    Private Sub ShowPosDetails(ByVal sender As ucPosEntry)

        Dim view As New ucPosDetails(sender.Pos, mGuiController)
        AddHandler view.Reload, AddressOf Me.ReloadHandler
        ' The details shown before are disposed, which also takes them off the panel.
        For Each oldView As Control In Me.PosDetailsPanel.Controls.Cast(Of Control)().ToList()
            oldView.Dispose()
        Next
        Me.PosDetailsPanel.Controls.Clear()
        Me.PosDetailsPanel.Controls.Add(view)

        ' Clears the highlight from every row before marking the clicked one.
        For Each posControl As Control In Me.PosListPanel.Controls
            posControl.BackColor = Color.Transparent
        Next

        sender.BackColor = Color.FromArgb(138, 193, 222)
        sender.ForeColor = Color.Black

    End Sub

    Public Sub UpdatePosStatus(ByVal posId As Decimal, ByVal status As POSStatus, Optional ByVal animate As Boolean = False)

        For Each oControl As Control In Me.PosListPanel.Controls

            Dim t As Type = oControl.GetType()

            If t = GetType(ucPosEntry) Then
                Dim pos As ucPosEntry = TryCast(oControl, ucPosEntry)
                If pos.Pos.Id = posId Then
                    ' Animate is set first because assigning Status repaints at once and reads it.
                    ' Only the first entry with a matching Id changes, and no match changes
                    ' nothing.
                    pos.Animate = animate
                    pos.Status = status
                    Exit For
                End If
            End If

        Next

    End Sub

    Private Sub ReloadHandler()
        RaiseEvent Reload()
    End Sub

End Class
