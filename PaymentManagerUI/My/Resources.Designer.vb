Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The payment status images of the payment details panel.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("PaymentManagerUI.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Lock() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Lock"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Completed() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Completed"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Unlock() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Unlock"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Delete() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Delete"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
