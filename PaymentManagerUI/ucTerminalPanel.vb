Imports PaymentManagerCore
Imports PaymentManagerContracts
Public Class ucTerminalPanel

    ''' <summary>
    ''' Used with Invoke so status lines from other threads are applied on the thread that owns the
    ''' list panel.
    ''' </summary>
    Private Delegate Sub delAddTerminal(ByVal data As String())
    Private Delegate Sub delRemoveTerminal(ByVal ipAddress As String)


    Public Sub New(ByVal terminalsList As List(Of Terminal), ByVal guiController As PaymentManagerAPIWrapper.GUIController)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If Not terminalsList Is Nothing AndAlso terminalsList.Count > 0 Then
            For Each terminal As ITerminal In terminalsList
                Dim terminalEntry As New ucTerminalEntry(terminal.IPAddress)
                ' Passes the entry's own empty waiter id, so each entry starts idle with no waiter
                ' or reference.
                terminalEntry.UpdateInfo(terminalEntry.WaiterId, "", TerminalOperation.UNKNOWN)
                TerminalListPanel.Add(terminalEntry)
            Next
        End If
    End Sub

    Private Sub ucTerminalPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The list was filled before the screen was shown: laying the scroll panel out again gives
        ' it the list's size, so a list longer than the screen has its scroll bar from the start.
        ScrollPanel.PerformLayout()
    End Sub

    Public Sub ProcessLine(ByVal line As String)
        ' A line without fields, blank ones included, is ignored.
        If Not line Is Nothing AndAlso line.Contains(",") Then

            ' Field 1 is the command and field 2 the terminal address; C lines also carry waiter
            ' id, reference and a numeric operation in fields 3 to 5.
            Dim data() As String = Split(line, ",")

            Dim operation As String = data(1)

            ' Case and surrounding spaces in the command are ignored; commands other than D and C
            ' are dropped.
            operation = operation.ToUpperInvariant().Trim()

            Select Case operation
                Case "D"
                    ' ipAddress
                    RemoveTerminal(data(2).Trim())
                Case "C"
                    '  waiterId
                    '  reference
                    '  operation
                    '  ipAddress

                    RemoveTerminal(data(2).Trim()) ' Maybe terminal has not been initially added (it can be a corrupt enty or we have started with already running terminals)
                    ' Removing first keeps one entry per address, so an update replaces the entry
                    ' and moves it to the end of the list.
                    AddTerminal(data)
            End Select

        End If
    End Sub

    Private Sub RemoveTerminal(ByVal ipAddress As String)

        ' Invoke blocks the calling thread until the UI thread has run the removal.
        If TerminalListPanel.InvokeRequired Then
            TerminalListPanel.Invoke(New delRemoveTerminal(AddressOf RemoveTerminal), ipAddress)
        Else
            For Each terminalEntry As Control In TerminalListPanel.Controls

                Dim controlType As Type = terminalEntry.GetType()

                If controlType = GetType(ucTerminalEntry) Then
                    Dim selectedTerminal As ucTerminalEntry = TryCast(terminalEntry, ucTerminalEntry)
                    ' Only the first entry with this address is removed.
                    If selectedTerminal.IPAddress = ipAddress Then
                        TerminalListPanel.Remove(selectedTerminal)
                        Exit Sub
                    End If

                End If

            Next

        End If
    End Sub

    Private Sub AddTerminal(ByVal data As String())
        If TerminalListPanel.InvokeRequired Then
            TerminalListPanel.Invoke(New delAddTerminal(AddressOf AddTerminal), New Object() {data})
        Else
            '  waiterId
            '  reference
            '  operation
            '  ipAddress

            Dim terminalEntry As New ucTerminalEntry(data(2).Trim())
            ' The operation field must be integer text; CInt throws on anything else.
            terminalEntry.UpdateInfo(data(3).Trim(), data(4).Trim(), CInt(data(5).Trim()))
            TerminalListPanel.Add(terminalEntry)
        End If
    End Sub


End Class
