''' <summary>
''' Edits an IPv4 address in four text boxes, one octet each. For each keystroke, a box's KeyDown
''' handler calls CheckNonNumberEntered to set the shared flag mInvalidEntry. The KeyPress handler
''' that follows for the same key reads the flag to swallow the character, and a "." also moves
''' focus to the next box. Left and Right arrows move between neighbouring boxes, and Validating
''' keeps each box within 0–255. The ErrorProvider property has to be assigned before validation
''' runs, since Validating calls it directly.
''' </summary>
Public Class ucIPAddress

    Private _ErrorProvider As ErrorProvider

    ''' <summary>
    ''' Written in KeyDown and read in the KeyPress of the same keystroke, so it relies on KeyDown
    ''' being raised first.
    ''' </summary>
    Private mInvalidEntry As Boolean = False
    Public Property ErrorProvider() As ErrorProvider
        Get
            Return _ErrorProvider
        End Get
        Set(ByVal Value As ErrorProvider)
            _ErrorProvider = Value
        End Set
    End Property

    Public Property IPAddress() As String
        Get
            Return tbBlock1.Text & "." & tbBlock2.Text & "." & tbBlock3.Text & "." & tbBlock4.Text
        End Get
        Set(ByVal Value As String)
            ' "10.0.0" splits into three parts and throws, as does "1.2.3.4.5" with five; the
            ' parts themselves are not checked for digits or range.
            Dim Adr() As String = Split(Value, ".")
            If (Adr.Length = 4) Then
                tbBlock1.Text = Adr(0)
                tbBlock2.Text = Adr(1)
                tbBlock3.Text = Adr(2)
                tbBlock4.Text = Adr(3)
            Else
                Throw New ArgumentException("Invalid ip address")
            End If
        End Set
    End Property

    Private Sub tbBlock1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbBlock1.KeyDown
        CheckNonNumberEntered(tbBlock1.Text, e)
        If e.KeyCode = Keys.Right Then
            tbBlock2.Focus()
        End If
    End Sub

    Private Sub tbBlock1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbBlock1.KeyPress
        ' A flagged key is discarded; a "." is discarded too, but first sends focus to the next
        ' octet.
        If (mInvalidEntry) Then
            Select Case e.KeyChar
                Case "."c
                    tbBlock2.Focus()

            End Select
            e.Handled = True
        End If
    End Sub

    Private Sub tbBlock2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbBlock2.KeyDown
        CheckNonNumberEntered(tbBlock2.Text, e)
        If e.KeyCode = Keys.Right Then
            tbBlock3.Focus()
        ElseIf e.KeyCode = Keys.Left Then
            tbBlock1.Focus()
        End If
    End Sub

    Private Sub tbBlock2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbBlock2.KeyPress
        If (mInvalidEntry) Then
            Select Case e.KeyChar
                Case "."c
                    tbBlock3.Focus()
            End Select
            e.Handled = True
        End If
    End Sub

    Private Sub tbBlock3_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbBlock3.KeyDown
        CheckNonNumberEntered(tbBlock3.Text, e)
        If e.KeyCode = Keys.Right Then
            tbBlock4.Focus()
        ElseIf e.KeyCode = Keys.Left Then
            tbBlock2.Focus()
        End If
    End Sub

    Private Sub tbBlock3_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbBlock3.KeyPress
        If (mInvalidEntry) Then
            Select Case e.KeyChar
                Case "."c
                    tbBlock4.Focus()
            End Select
            e.Handled = True
        End If
    End Sub

    Private Sub tbBlock4_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbBlock4.KeyDown
        CheckNonNumberEntered(tbBlock4.Text, e)
        If e.KeyCode = Keys.Left Then
            tbBlock3.Focus()
        End If
    End Sub

    Private Sub tbBlock4_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbBlock4.KeyPress
        If (mInvalidEntry) Then
            ' The last box has no next box, so a "." here is simply discarded.
            e.Handled = True
        End If
    End Sub

    Private Sub CheckNonNumberEntered(ByVal value As String, ByVal e As System.Windows.Forms.KeyEventArgs)
        mInvalidEntry = False
        ' Only top-row digits, keypad digits and Backspace pass; any other key code, the period
        ' included, sets the flag.
        If e.KeyCode < Keys.D0 OrElse e.KeyCode > Keys.D9 Then
            If e.KeyCode < Keys.NumPad0 OrElse e.KeyCode > Keys.NumPad9 Then
                If e.KeyCode <> Keys.Back Then
                    mInvalidEntry = True
                End If
            End If
        End If
        ' Shift held on its own flags even a digit key, so Shift+1 cannot type "!".
        If ModifierKeys = Keys.Shift Then
            mInvalidEntry = True
        End If
    End Sub

    Private Sub tbBlock_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbBlock1.Validating, tbBlock2.Validating, tbBlock3.Validating, tbBlock4.Validating
        Dim tb As TextBox = TryCast(sender, TextBox)
        ' An empty box is not an error; it is filled with "0" instead.
        If tb.Text IsNot Nothing AndAlso tb.Text IsNot String.Empty AndAlso tb.Text <> "" Then
            Dim i As Integer = 0
            If Integer.TryParse(tb.Text, i) Then
                ' For example, "256" parses but fails this range test, while text that is not a
                ' number reaches the TryParse failure branch below.
                If i >= 0 AndAlso i <= 255 Then
                    ' Clear removes the errors for every control on this provider, not just this
                    ' box.
                    ErrorProvider.Clear()
                    e.Cancel = False
                Else
                    ' Cancelling keeps focus in the box, and selecting all its text lets the next
                    ' keystrokes replace the bad value.
                    e.Cancel = True
                    tb.Select(0, tb.Text.Length)
                    ErrorProvider.SetError(tb, "Value has to be between 0 and 255!")
                End If
            Else
                e.Cancel = True
                tb.Select(0, tb.Text.Length)
                ErrorProvider.SetError(tb, "Value has to be numeric and between 0 and 255!")
            End If
        Else
            tb.Text = CStr(0)
        End If
    End Sub

    Private Sub ucIPAddress_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        If Me.Enabled = True Then
            Me.BackColor = System.Drawing.Color.White
            Me.tbDot1.BackColor = System.Drawing.Color.White
            Me.tbDot2.BackColor = System.Drawing.Color.White
            Me.tbDot3.BackColor = System.Drawing.Color.White
        Else
            Me.BackColor = System.Drawing.Color.Transparent
            Me.tbDot1.BackColor = System.Drawing.SystemColors.Control
            Me.tbDot2.BackColor = System.Drawing.SystemColors.Control
            Me.tbDot3.BackColor = System.Drawing.SystemColors.Control
        End If
    End Sub

    Private Sub ucIPAddress_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated

        ' Three characters fit 255 but also allow values like 999, which Validating then rejects.
        Me.tbBlock1.MaxLength = 3
        Me.tbBlock2.MaxLength = 3
        Me.tbBlock3.MaxLength = 3
        Me.tbBlock4.MaxLength = 3
    End Sub


    Private Sub tbBlock1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbBlock1.TextChanged

    End Sub
End Class
