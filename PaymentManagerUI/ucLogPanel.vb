''' <summary>
''' The service's log lines as they arrive on the monitor's socket, newest last.
''' </summary>
Public Class ucLogPanel
    Inherits UserControl

    Private tbLog As TextBox

    Public Sub New()
        tbLog = New TextBox With {
            .Multiline = True,
            .ReadOnly = True,
            .ScrollBars = ScrollBars.Vertical,
            .Dock = DockStyle.Fill,
            .BackColor = Color.White,
            .Font = New Font("Segoe UI", 8.25!)}
        Me.Controls.Add(tbLog)
        Me.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' Called from the socket's thread; the line is added on the UI thread.
    ''' </summary>
    Public Sub WriteLog(ByVal line As String)
        If tbLog.InvokeRequired Then
            tbLog.BeginInvoke(New Action(Of String)(AddressOf WriteLog), line)
        Else
            tbLog.AppendText(line & vbCrLf)
        End If
    End Sub

End Class
