' Stacks ucPosEntry rows top to bottom inside a panel, keeping the next free Top in
' intNextControlHeight. Add places a row at that offset and advances it, Remove restacks the
' remaining rows and shows a "No Results" label when none are left, and Clear resets the offset
' and selection.
Imports PaymentManagerCore

Public Class ucPosListPanel
    Inherits Panel

    Private intNextControlHeight As Integer = 0
    Private ParentControl As Control

    Private mSelectedItem As ucPosEntry

    Public Property SelectedItem As ucPosEntry
        Get
            Return Me.mSelectedItem
        End Get
        Set(ByVal value As ucPosEntry)
            mSelectedItem = value
        End Set
    End Property

    Private Sub ucPosPanel_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        Try
            For Each oControl As Control In Me.Controls
                If oControl.GetType() Is GetType(ucPosEntry) Then
                    ' Rows are widened to the panel width minus the scroll minimum width and 2
                    ' pixels.
                    oControl.Width = Me.Width - Me.AutoScrollMinSize.Width - 2
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    Public Shadows Sub Add(ByVal pos As ucPosEntry)

        SyncLock Me.Controls
            ' The "No Results" label left by the last removal goes once an entry is added.
            For Each emptyLabel As Label In Me.Controls.OfType(Of Label)().ToList()
                Me.Controls.Remove(emptyLabel)
            Next
            ' With rows 50 high, the third one added gets Top = 100 and the offset becomes 150.
            pos.Top = intNextControlHeight
            pos.Width = Me.Width - 2

            Me.Controls.Add(pos)
            intNextControlHeight += pos.Height
        End SyncLock

    End Sub

    Private Sub SetEmptyDisplay()

        Dim lbl As Label

        lbl = New Label
        lbl.Text = "No Results"
        lbl.Dock = DockStyle.Fill
        lbl.TextAlign = ContentAlignment.MiddleCenter

        Me.Controls.Add(lbl)

    End Sub

    Public Shadows Sub Remove(ByVal pos As ucPosEntry)

        Me.Controls.Remove(pos)

        Dim offset As Integer

        ' Removing the middle of three 50-high rows moves the last one to Top 50 and leaves the
        ' offset at 100.
        For Each posControl As ucPosEntry In Me.Controls()
            posControl.Top = offset
            offset += posControl.Height
        Next

        ' The next Add continues from the restacked bottom; when nothing remains, the offset is 0
        ' and the empty label is added.
        intNextControlHeight = offset

        'If no item was added
        If Me.Controls.Count = 0 Then SetEmptyDisplay()

    End Sub

    Public Shadows Sub Clear()
        SyncLock Me.Controls
            ' The selection is dropped because the row it pointed to is removed with all the
            ' others.
            Me.mSelectedItem = Nothing
            Me.Controls.Clear()
            intNextControlHeight = 0
        End SyncLock
    End Sub

End Class
