''' <summary>
''' Packs eleven Boolean transaction flags into a four-character hexadecimal modifier string and
''' unpacks them again. The constructor reads the characters at indexes 3, 2 and 1 as one hex digit
''' each and tests each digit's bits from 8 down, setting one property per bit. GetModifier adds the
''' same weights back and builds the string from the right. Character 0 is never read and
''' GetModifier always writes "0" there. Weight 1 of the last digit has no flag. So a round trip can
''' change the text: "1A37" comes back as "0A36", and lower-case input comes back upper-cased
''' because Hex emits upper case.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("", "")> _
Public Class Modifier

#Region "PRIVATE"
    Private tOffline As Boolean
    Private tOnline As Boolean
    Private tCNP As Boolean

    Private tAuthOnly As Boolean
    Private tContAuth As Boolean
    Private tRecovered As Boolean
    Private tAllowZeroValue As Boolean

    Private tUnattended As Boolean
    Private tEcommerce As Boolean
    Private tAllowElectronCNP As Boolean
    Private tCPCWithoutLI As Boolean
#End Region

#Region "PUBLIC"
    Public Property Offline() As Boolean
        Get
            Return tOffline
        End Get
        Set(value As Boolean)
            tOffline = value
        End Set
    End Property

    Public Property Online() As Boolean
        Get
            Return tOnline
        End Get
        Set(value As Boolean)
            tOnline = value
        End Set
    End Property

    Public Property CNP() As Boolean
        Get
            Return tCNP
        End Get
        Set(value As Boolean)
            tCNP = value
        End Set
    End Property

    Public Property AuthOnly() As Boolean
        Get
            Return tAuthOnly
        End Get
        Set(value As Boolean)
            tAuthOnly = value
        End Set
    End Property

    Public Property ContAuth() As Boolean
        Get
            Return tContAuth
        End Get
        Set(value As Boolean)
            tContAuth = value
        End Set
    End Property

    Public Property Recovered() As Boolean
        Get
            Return tRecovered
        End Get
        Set(value As Boolean)
            tRecovered = value
        End Set
    End Property

    Public Property AllowZeroValue() As Boolean
        Get
            Return tAllowZeroValue
        End Get
        Set(value As Boolean)
            tAllowZeroValue = value
        End Set
    End Property

    Public Property Unattended() As Boolean
        Get
            Return tUnattended
        End Get
        Set(value As Boolean)
            tUnattended = value
        End Set
    End Property

    Public Property Ecommerce() As Boolean
        Get
            Return tEcommerce
        End Get
        Set(value As Boolean)
            tEcommerce = value
        End Set
    End Property

    Public Property AllowElectronCNP() As Boolean
        Get
            Return tAllowElectronCNP
        End Get
        Set(value As Boolean)
            tAllowElectronCNP = value
        End Set
    End Property

    Public Property CPCWithoutLI() As Boolean
        Get
            Return tCPCWithoutLI
        End Get
        Set(value As Boolean)
            tCPCWithoutLI = value
        End Set
    End Property

    ''' <summary>
    ''' An empty string becomes "0000", leaving every flag False. Any other string needs at least
    ''' four characters or Substring throws ArgumentOutOfRangeException, and characters after index
    ''' 3 are ignored.
    ''' </summary>
    Public Sub New(ByVal Modifier As String)
        Dim Value As Integer
        If Modifier = "" Then
            Modifier = "0000"
        End If
        Dim Half As String = Modifier.Substring(3, 1)
        ' Val with the "&H" prefix reads the one character as a hex value from 0 to 15.
        ' Subtracting each weight once it matches leaves only the lower bits for the next test:
        ' "6" fails 8, sets Online leaving 2, then sets Offline leaving 0.
        Value = Val("&H" + Half)
        If Value >= 8 Then
            CNP = True
            Value = Value - 8
        Else
            CNP = False
        End If
        If Value >= 4 Then
            Online = True
            Value = Value - 4
        Else
            Online = False
        End If
        ' No test for weight 1 follows in this digit, so a set low bit here is dropped and
        ' GetModifier never restores it.
        If Value >= 2 Then
            Offline = True
            Value = Value - 2
        Else
            Offline = False
        End If

        Half = Modifier.Substring(2, 1)
        ' Third character: weights 8, 4, 2 and 1 map to AllowZeroValue, Recovered, ContAuth and
        ' AuthOnly, so "3" sets only ContAuth and AuthOnly.
        Value = Val("&H" + Half)
        If Value >= 8 Then
            AllowZeroValue = True
            Value = Value - 8
        Else
            AllowZeroValue = False
        End If
        If Value >= 4 Then
            Recovered = True
            Value = Value - 4
        Else
            Recovered = False
        End If
        If Value >= 2 Then
            ContAuth = True
            Value = Value - 2
        Else
            ContAuth = False
        End If
        If Value >= 1 Then
            AuthOnly = True
            Value = Value - 1
        Else
            AuthOnly = False
        End If

        Half = Modifier.Substring(1, 1)
        ' Second character: weights 8, 4, 2 and 1 map to AllowElectronCNP, CPCWithoutLI, Ecommerce
        ' and Unattended, so "A" (10) sets AllowElectronCNP and Ecommerce.
        Value = Val("&H" + Half)
        If Value >= 8 Then
            AllowElectronCNP = True
            Value = Value - 8
        Else
            AllowElectronCNP = False
        End If
        If Value >= 4 Then
            CPCWithoutLI = True
            Value = Value - 4
        Else
            CPCWithoutLI = False
        End If
        If Value >= 2 Then
            Ecommerce = True
            Value = Value - 2
        Else
            Ecommerce = False
        End If
        If Value >= 1 Then
            Unattended = True
            Value = Value - 1
        Else
            Unattended = False
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the constructor's layout, making each digit the sum of its set flags' weights. Every
    ''' sum is 0 to 15, so Hex yields one character and the result is four characters long. For
    ''' example, Online+Offline, ContAuth+AuthOnly and AllowElectronCNP+Ecommerce give "0A36".
    ''' </summary>
    Public Function GetModifier() As String
        Dim Value As Integer
        If Offline Then Value = 2
        If Online Then
            Value = Value + 4
        End If
        If CNP Then
            Value = Value + 8
        End If
        GetModifier = Hex(Value)
        ' Cleared before each new digit so the previous digit's sum does not carry into the next
        ' one.
        Value = 0
        If AuthOnly Then Value = Value + 1
        If ContAuth Then
            Value = Value + 2
        End If
        If Recovered Then
            Value = Value + 4
        End If
        If AllowZeroValue Then
            Value = Value + 8
        End If
        GetModifier = Hex(Value) + GetModifier
        Value = 0
        If Unattended Then Value = Value + 1
        If Ecommerce Then
            Value = Value + 2
        End If
        If CPCWithoutLI Then
            Value = Value + 4
        End If
        If AllowElectronCNP Then
            Value = Value + 8
        End If
        GetModifier = "0" + Hex(Value) + GetModifier
        Value = 0
    End Function
#End Region

End Class
