' Stacks payment entries one under another by keeping a running height, so each added entry goes
' below the last, and restacks the rest when one is removed. Removing the last entry shows a "No
' Results" label, which the next Add takes away. Clear drops every control and the selection
' together. Resizing the panel stretches each entry to the panel's width. The selection is stored
' here for callers, and only Clear resets it.
Partial Public Class ucPaymentListPanel
    Inherits System.Windows.Forms.FlowLayoutPanel

    ''' <summary>
    ''' Top for the next entry: Add grows it, Remove recomputes it and Clear resets it to 0.
    ''' </summary>
    Dim intNextControlHeight As Integer = 0
    Dim ParentControl As Control

    Private mSelectedItem As ucPaymentEntry
    Public Property SelectedItem() As ucPaymentEntry
        Get
            Return Me.mSelectedItem
        End Get
        Set(ByVal value As ucPaymentEntry)
            Me.mSelectedItem = value
        End Set
    End Property

    Private Sub ucPosPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            For Each ctrl As Control In Me.Controls
                ' Exact type match, so controls of other types, such as the No Results label, keep
                ' their width.
                If ctrl.GetType Is GetType(ucPaymentEntry) Then
                    ctrl.Width = Me.Width - Me.AutoScrollMinSize.Width - 2
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Public Overloads Sub Add(ByVal pos As ucPaymentEntry)
        SyncLock Me.Controls
            ' The "No Results" label left by the last removal goes once an entry is added.
            For Each emptyLabel As Label In Me.Controls.OfType(Of Label)().ToList()
                Me.Controls.Remove(emptyLabel)
            Next
            pos.Top = intNextControlHeight
            pos.Width = Me.Width - 2
            Me.Controls.Add(pos)
            intNextControlHeight += pos.Height
        End SyncLock
    End Sub

    Private Sub SetEmptyDisplay()
        Dim lbl As New Label
        lbl.Text = "No Results"
        lbl.Dock = DockStyle.Fill
        lbl.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(lbl)
    End Sub

    Public Overloads Sub Remove(ByVal entry As ucPaymentEntry)
        Me.Controls.Remove(entry)

        Dim i As Integer
        For Each ctrl As Control In Me.Controls
            If TypeOf ctrl Is ucPaymentEntry Then
                ' Example: entries 40 high sit at tops 0, 40 and 80; removing the middle one moves
                ' the last to 40 and leaves the next top at 80.
                ctrl.Top = i
                i += ctrl.Height
            End If
        Next
        Me.intNextControlHeight = i
        ' The "No Results" label is not an entry, so restacking skips it, and Add or Clear removes
        ' it.
        If Me.Controls.Count = 0 Then
            SetEmptyDisplay()
        End If
    End Sub

    Public Overloads Sub Clear()
        SyncLock Me.Controls
            mSelectedItem = Nothing
            Me.Controls.Clear()
            intNextControlHeight = 0
        End SyncLock
    End Sub

End Class
