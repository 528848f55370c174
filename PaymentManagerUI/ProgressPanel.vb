''' <summary>
''' Holds the progress bar after a three-second pause, copying the GUI controller's percentage into
''' it until the bar reads 100 or 30 seconds pass. It then waits three more seconds and raises
''' ProgressCompleted. A hidden panel does neither. GuiController must be set first.
''' </summary>
Public Class ProgressPanel


    Public Event ProgressCompleted()
    Public Property GuiController As PaymentManagerAPIWrapper.GUIController

    '####################' Public Methods '####################
    Public Sub ShowProgress()
        Threading.Thread.Sleep(3000)
        If Me.Visible Then
            Dim StartTime = DateTime.Now
            Me.ProgressBar1.Value = 0

            While Me.ProgressBar1.Value < 100

                Dim progressPercentage As Integer = Convert.ToInt32(Me.GuiController.GetProgressPercentage())
                Me.ProgressBar1.Value = progressPercentage

                Dim ElapsedTime = DateTime.Now()
                If ElapsedTime > StartTime.AddSeconds(30) Then
                    Exit While
                End If
            End While

            Threading.Thread.Sleep(3000)
            RaiseEvent ProgressCompleted()
        End If
    End Sub

End Class
