Public Class ucLandingPanel

    Private Sub ucLandingPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.tbContactInformation.Text = "IxdaRa Services UK and Ireland Ltd" & vbCrLf & "1 Example Park" & vbCrLf & "Exampletown" & vbCrLf & _
                                       "United Kingdom" & vbCrLf & "AB1 2CD" & vbCrLf & "Ph : 0000 000 000"
        ' ProductVersion comes from the assembly's version information, so this label follows the
        ' build version.
        Me.lblAbout.Text = "Payment Manager v" + Me.ProductVersion + vbCrLf & "© IxdaRa Ltd"
    End Sub
End Class
