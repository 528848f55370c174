''' <summary>
''' Stacks terminal entries in a flow panel and keeps a running top offset for the next entry. Add
''' advances that offset, and Remove recomputes it from the entries that remain. Resize stretches
''' each ucTerminalEntry child to the panel width. Remove puts up a "No Results" label when the
''' panel is left with no controls, and Add takes it away again. Clear empties everything and resets
''' the offset without adding that label.
''' </summary>
Public Class ucTerminalListPanel
    Inherits FlowLayoutPanel

    ''' <summary>
    ''' The top offset for the next entry is the summed height of the entries stacked since the last
    ''' Clear, or as recomputed by the last Remove.
    ''' </summary>
    Private intNextControlHeight As Integer = 0
    Private ParentControl As Control

    Private mSelectedItem As ucTerminalEntry

    Public Property SelectedItem() As ucTerminalEntry
        Get
            Return mSelectedItem
        End Get
        Set(ByVal value As ucTerminalEntry)
            mSelectedItem = value
        End Set
    End Property

    Private Sub ucPosPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        'HINT: Hide the checks by wrapping them in a try-catch block
        Try
            For Each c As Control In Me.Controls
                ' The exact type must match, so a subclass of ucTerminalEntry is not resized, and
                ' any exception during the loop is discarded.
                If (c.[GetType]() Is GetType(ucTerminalEntry)) Then
                    ' For example, a 300-wide panel with no auto-scroll minimum width gives
                    ' 298-wide entries.
                    c.Width = Me.Width - Me.AutoScrollMinSize.Width - 2
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub


    Public Sub Add(ByVal pos As ucTerminalEntry)
        SyncLock Me.Controls
            ' The "No Results" label left by the last removal goes once an entry is added.
            For Each emptyLabel As Label In Me.Controls.OfType(Of Label)().ToList()
                Me.Controls.Remove(emptyLabel)
            Next
            pos.Top = intNextControlHeight
            pos.Width = Me.Width - 2
            Me.Controls.Add(pos)
            intNextControlHeight += pos.Height - 0
        End SyncLock
    End Sub

    Private Sub SetEmptyDisplay()
        Dim l As New Label
        l.Text = "No Results"
        l.Dock = DockStyle.Fill
        l.TextAlign = ContentAlignment.MiddleCenter
        Me.Controls.Add(l)
    End Sub


    Public Sub Remove(ByVal entry As ucTerminalEntry)
        Me.Controls.Remove(entry)
        ' This local hides the field, so offsets restart at zero for the remaining entries, and
        ' the total is copied back to the field afterwards.
        Dim intNextControlHeight As Integer
        Dim CurrentPOS As ucTerminalEntry
        For Each c As Control In Me.Controls
            CurrentPOS = TryCast(c, ucTerminalEntry)
            If CurrentPOS IsNot Nothing Then
                CurrentPOS.Top = intNextControlHeight
                intNextControlHeight += CurrentPOS.Height + 0
            End If
        Next
        Me.intNextControlHeight = intNextControlHeight
        ' All controls are counted, not only entries, so the label appears only when nothing at
        ' all is left.
        If (Me.Controls.Count = 0) Then
            SetEmptyDisplay()
        End If
    End Sub

    Public Sub Clear()
        SyncLock Me.Controls
            ' The selection is dropped together with the entries it could refer to.
            SelectedItem = Nothing
            Me.Controls.Clear()
            Me.intNextControlHeight = 0
        End SyncLock
    End Sub

End Class
