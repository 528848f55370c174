''' <summary>
''' Exception holding the text given to its constructor, which Message returns instead of the base
''' exception text.
''' </summary>
<Serializable()> _
Public Class ValidationException
    Inherits Exception

    Private mMessage As String

    Sub New(ByVal value As String)
        mMessage = value
    End Sub

    Public Overrides ReadOnly Property Message() As String
        Get
            Return mMessage
        End Get
    End Property

End Class
