' Hosts the payment list next to the selected payment's details and keeps the list in step with
' change notices. The constructor fills the list and wires each entry's ShowPaymentDetails to
' ShowPaymentsPanel, which swaps in a fresh details control and highlights the sender. ProcessLine
' parses each comma-separated notice and hands it to add, remove, update or clear helpers, which
' move onto the UI thread before touching controls. Reload is raised after the details pane is
' emptied, either when the shown payment was deleted or when the details control raises its own
' Reload.
Imports PaymentManagerAPIWrapper

Public Class ucPaymentsPanel

    Public Event Reload()
    Private mGuiController As GUIController


    Public Sub New(paymentList As List(Of PaymentManagerCore.Payment), guiController As GUIController)
        InitializeComponent()
        Me.mGuiController = guiController
        If Not paymentList Is Nothing AndAlso paymentList.Count > 0 Then
            For Each p As PaymentManagerCore.Payment In paymentList
                Dim ucP As New ucPaymentEntry(p)
                Me.PaymentListPanel.Add(ucP)
                AddHandler ucP.ShowPaymentDetails, AddressOf ShowPaymentsPanel
            Next
        End If
    End Sub

    Private Sub ucPaymentsPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The list was filled before the screen was shown: laying the scroll panel out again gives
        ' it the list's size, so a list longer than the screen has its scroll bar from the start.
        ScrollPanel.PerformLayout()
    End Sub

    Private Sub ShowPaymentsPanel(ByVal sender As ucPaymentEntry)
        ' A new details control is built for each selection, and its Reload is passed on through
        ' ReloadHandler.
        Dim adp As New ucPaymentDetails(sender.Payment, Me.mGuiController)
        AddHandler adp.Reload, AddressOf ReloadHandler
        ' The details shown before are disposed, which also takes them off the panel.
        For Each oldDetails As Control In Me.PaymentDetailsPanel.Controls.Cast(Of Control)().ToList()
            oldDetails.Dispose()
        Next
        Me.PaymentDetailsPanel.Controls.Clear()
        Me.PaymentDetailsPanel.Controls.Add(adp)

        ' Every row's highlight is cleared before the sender is highlighted, so only one row
        ' stands out.
        For Each p As Control In Me.PaymentListPanel.Controls
            p.BackColor = Color.Transparent
        Next
        sender.BackColor = Color.FromArgb(138, 193, 222)
        sender.ForeColor = Color.Black
        Me.PaymentListPanel.SelectedItem = sender
    End Sub

    Public Sub ProcessLine(ByVal line As String)
        If Not line Is Nothing AndAlso Not line Is String.Empty Then
            ' Field 1 is the kind of change and field 2 the payment Id; field 0 is not read. For
            ' example "x,D,17" removes the entry for payment 17 and clears the details if they
            ' show it.
            Dim data() As String = Split(line, ",")
            Select Case data(1).ToUpperInvariant.Trim
                Case "D" 'A Payment was deleted
                    ' The removal runs first; the list panel's Remove does not reset SelectedItem,
                    ' so ClearDetails can still match the deleted payment's Id against it.
                    RemovePayment(CDec(data(2).Trim))
                    ClearDetails(CDec(data(2).Trim))
                Case "N" 'A Payment was added
                    ' Fields 3 to 8 hold reference, amount, outstanding balance, status as an
                    ' integer, lock holder and lodger, in that order; a line with fewer fields
                    ' throws on the missing index.
                    Dim p As New PaymentManagerCore.Payment
                    p.Id = CDec(data(2).Trim)
                    p.Reference = data(3).Trim
                    p.Amount = CDec(data(4).Trim)
                    p.OutstandingBalance = CDec(data(5).Trim)
                    p.Status = CType(CInt(data(6).Trim), PaymentManagerContracts.PaymentStatus)
                    p.LockedBy = data(7).Trim
                    p.LodgedBy = data(8).Trim
                    AddPayment(p)
                Case "U" 'A Payment was updated
                    UpdatePayment(data)
            End Select
        End If
    End Sub

    Private Delegate Sub delClearDetails(ByVal paymentId As Decimal)
    Private Sub ClearDetails(ByVal paymentId As Decimal)

        ' Like the removal, this runs on the UI thread when the notice arrives off it.
        If Me.PaymentDetailsPanel.InvokeRequired Then
            ' Invoke waits for the UI thread to finish the call, so this returns only after the
            ' details are handled.
            Me.PaymentDetailsPanel.Invoke(New delClearDetails(AddressOf ClearDetails), New Object() {paymentId})
        ElseIf PaymentDetailsPanel.Controls.Count > 0 Then
            Dim selectedEntry As ucPaymentEntry = Me.PaymentListPanel.SelectedItem
            ' Details are cleared only when the deleted payment is the selected one.
            If Not selectedEntry Is Nothing AndAlso selectedEntry.Payment.Id = paymentId Then
                'Clear the controls
                Me.PaymentDetailsPanel.Controls.Clear()
                RaiseEvent Reload()
            End If
        End If
    End Sub

    Private Delegate Sub delRemovePayment(ByVal paymentId As Decimal)
    Private Sub RemovePayment(ByVal paymentId As Decimal)
        If Me.PaymentListPanel.InvokeRequired Then
            Dim d As New delRemovePayment(AddressOf RemovePayment)
            Me.PaymentListPanel.Invoke(d, New Object() {paymentId})
        Else
            ' Only the first entry with a matching Id is removed.
            For Each c As Control In PaymentListPanel.Controls
                If c.GetType = GetType(ucPaymentEntry) Then
                    Dim t As ucPaymentEntry = TryCast(c, ucPaymentEntry)
                    If t.Payment.Id = paymentId Then
                        Me.PaymentListPanel.Remove(t)
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub

    Private Delegate Sub delAddPayment(ByVal p As PaymentManagerContracts.IPayment)
    Private Sub AddPayment(ByVal p As PaymentManagerContracts.IPayment)
        If Me.PaymentListPanel.InvokeRequired Then
            Dim d As New delAddPayment(AddressOf AddPayment)
            Me.PaymentListPanel.Invoke(d, New Object() {p})
        Else
            Dim adp As New ucPaymentEntry(p)
            Me.PaymentListPanel.Add(adp)
            AddHandler adp.ShowPaymentDetails, AddressOf ShowPaymentsPanel
            Me.PaymentListPanel.Refresh()
        End If
    End Sub

    Private Delegate Sub delUpdatePayment(ByVal data() As String)
    Private Sub UpdatePayment(ByVal data() As String)
        If Me.PaymentListPanel.InvokeRequired Then
            Dim d As New delUpdatePayment(AddressOf UpdatePayment)
            Me.PaymentListPanel.Invoke(d, New Object() {data})
        Else
            For Each c As Control In PaymentListPanel.Controls
                If c.GetType = GetType(ucPaymentEntry) Then
                    Dim p As ucPaymentEntry = TryCast(c, ucPaymentEntry)
                    If p.Payment.Id = CDec(data(2).Trim) Then
                        For Each pdc As Control In Me.PaymentDetailsPanel.Controls
                            If pdc.GetType = GetType(ucPaymentDetails) Then
                                Dim pd As ucPaymentDetails = TryCast(pdc, ucPaymentDetails)
                                ' True only when the open details belong to this payment, so
                                ' UpdateInfo raises ShowPaymentDetails and the details control is
                                ' rebuilt with the new values.
                                If pd.Payment.Id = p.Payment.Id Then
                                    ' An update line carries outstanding balance in field 3, lock
                                    ' holder in field 4 and status in field 5.
                                    p.UpdateInfo(CDec(data(3).Trim), data(4).Trim, data(5).Trim, True)
                                Else
                                    p.UpdateInfo(CDec(data(3).Trim), data(4).Trim, data(5).Trim, False)
                                End If
                            End If
                        Next
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Empties the details pane before passing the reload request on to this panel's owner.
    ''' </summary>
    Private Sub ReloadHandler()
        Me.PaymentDetailsPanel.Controls.Clear()
        RaiseEvent Reload()
    End Sub

End Class
