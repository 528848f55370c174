' Shows one terminal as a row of labels. IP address, waiter id and payment reference read and
' write their labels directly. The operation is kept as text in a field and mirrored into a
' caption through SetOperation. UpdateInfo sets all three changing values in one call, and the IP
' address is given at construction.
Imports PaymentManagerContracts

Public Class ucTerminalEntry

    Private mOperation As String

    Public Property IPAddress() As String
        Get
            Return Me.lblTerminalIP.Text
        End Get
        Set(ByVal value As String)
            Me.lblTerminalIP.Text = value
        End Set
    End Property

    Public Property WaiterId() As String
        Get
            Return Me.lblWaiterId.Text
        End Get
        Set(ByVal value As String)
            Me.lblWaiterId.Text = value
        End Set
    End Property


    Public Property Operation() As String
        Get
            Return mOperation
        End Get
        Set(ByVal value As String)
            ' The raw value is stored before the caption changes, so the getter returns exactly
            ' what was set even when SetOperation shows no caption for it.
            mOperation = value

            SetOperation(value)
        End Set
    End Property


    Public Property Reference() As String
        Get
            Return Me.lblPaymentReference.Text
        End Get
        Set(ByVal value As String)
            Me.lblPaymentReference.Text = value
        End Set
    End Property


    ''' <summary>
    ''' The IP address given here is what entries are matched on when a terminal is removed by
    ''' address.
    ''' </summary>
    Public Sub New(ByVal ipAddress As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.IPAddress = ipAddress
    End Sub

    Public Sub UpdateInfo(ByVal waiterId As String, ByVal reference As String, ByVal operation As TerminalOperation)
        Me.Reference = reference

        ' The enum goes into a String property, so it becomes text here, and the setter converts
        ' it back to TerminalOperation for SetOperation.
        Me.Operation = operation
        Me.WaiterId = waiterId
    End Sub


    ''' <summary>
    ''' UNKNOWN blanks the caption, and any value not listed leaves the previous caption as it was.
    ''' </summary>
    Public Sub SetOperation(ByVal operation As TerminalOperation)

        Select Case operation
            Case TerminalOperation.UNKNOWN
                Me.lblOperation.Text = ""
            Case TerminalOperation.BILLLIST
                Me.lblOperation.Text = "Fetching Payments"
            Case TerminalOperation.CLOSEBILL
                Me.lblOperation.Text = "Close Bill"
            Case TerminalOperation.GETBILL
                Me.lblOperation.Text = "Get Bill"
            Case TerminalOperation.GETVAT
                Me.lblOperation.Text = "Get VAT"
            Case TerminalOperation.PRINTBILL
                Me.lblOperation.Text = "Print Bill"
            Case TerminalOperation.RESULT
                Me.lblOperation.Text = "Result"
            Case TerminalOperation.WAITERVALIDATION
                Me.lblOperation.Text = "Waiter validation"
        End Select

    End Sub


End Class
