''' <summary>
''' Builds the comma-delimited reply sent back to a POS. Unset string properties are Nothing and
''' render as empty fields. ResponseCode and TerminateLoop default to 0.
''' </summary>
Public Class POSResponse

    ''' <summary>
    ''' ResponseCode is written first. Through Integer concatenation it renders as plain digits with
    ''' a leading minus, so -77 renders as "-77". The processors in this document set -77, -98, -99
    ''' or 0.
    ''' </summary>
    Private _ResponseCode As Integer
    ''' <summary>
    ''' TerminateLoop is the second field. Every processor shown sets it to 1, whether the reply
    ''' reports success or failure.
    ''' </summary>
    Private _TerminateLoop As Integer
    ''' <summary>
    ''' TransactionValue through ReferralTelephoneNumber fill fields 3 to 17 in declaration order.
    ''' The processors shown leave them unset, so those positions go out as empty fields between
    ''' commas.
    ''' </summary>
    Private _TransactionValue As String
    Private _CashbackValue As String
    Private _GratuityValue As String
    Private _MaskedPAN As String
    Private _ExpiryDate As String
    Private _IssueNumber As String
    Private _StartDate As String
    Private _TransactionDateTime As String
    Private _MID As String
    Private _TID As String
    Private _SchemeName As String
    Private _FloorLimit As String
    Private _EFTSequenceNumber As String
    Private _AuthorisationCode As String
    Private _ReferralTelephoneNumber As String
    ''' <summary>
    ''' AuthMessage is field 18. Text is joined without escaping, so a comma inside it would shift
    ''' UserID and every later field one position to the right for the reader.
    ''' </summary>
    Private _AuthMessage As String
    Private _UserID As String
    ''' <summary>
    ''' WaiterID, TokenID and PaymentReference become fields 20 to 22 only outside legacy mode. In
    ''' legacy mode they are stored but never rendered.
    ''' </summary>
    Private _WaiterID As String
    Private _TokenID As String
    ''' <summary>
    ''' Processors copy their parsed reference here. Nothing and "" both render as an empty final
    ''' field.
    ''' </summary>
    Private _PaymentReference As String
    ''' <summary>
    ''' Every field separator uses this value, so changing it changes the whole line layout.
    ''' </summary>
    Private _Delimiter As String = ","

    ''' <summary>
    ''' Each property is a plain pass-through with no validation or formatting. Whatever is assigned
    ''' is rendered as-is by BuildResponseString.
    ''' </summary>
    Public Property ResponseCode() As Integer
        Get
            Return _ResponseCode
        End Get
        Set(ByVal value As Integer)
            _ResponseCode = value
        End Set
    End Property

    Public Property TerminateLoop() As Integer
        Get
            Return _TerminateLoop
        End Get
        Set(ByVal value As Integer)
            _TerminateLoop = value
        End Set
    End Property

    Public Property TransactionValue() As String
        Get
            Return _TransactionValue
        End Get
        Set(ByVal value As String)
            _TransactionValue = value
        End Set
    End Property

    Public Property CashbackValue() As String
        Get
            Return _CashbackValue
        End Get
        Set(ByVal value As String)
            _CashbackValue = value
        End Set
    End Property

    Public Property GratuityValue() As String
        Get
            Return _GratuityValue
        End Get
        Set(ByVal value As String)
            _GratuityValue = value
        End Set
    End Property

    Public Property MaskedPAN() As String
        Get
            Return _MaskedPAN
        End Get
        Set(ByVal value As String)
            _MaskedPAN = value
        End Set
    End Property

    Public Property ExpiryDate() As String
        Get
            Return _ExpiryDate
        End Get
        Set(ByVal value As String)
            _ExpiryDate = value
        End Set
    End Property

    Public Property IssueNumber() As String
        Get
            Return _IssueNumber
        End Get
        Set(ByVal value As String)
            _IssueNumber = value
        End Set
    End Property

    Public Property StartDate() As String
        Get
            Return _StartDate
        End Get
        Set(ByVal value As String)
            _StartDate = value
        End Set
    End Property

    Public Property TransactionDateTime() As String
        Get
            Return _TransactionDateTime
        End Get
        Set(ByVal value As String)
            _TransactionDateTime = value
        End Set
    End Property

    Public Property MID() As String
        Get
            Return _MID
        End Get
        Set(ByVal value As String)
            _MID = value
        End Set
    End Property

    Public Property TID() As String
        Get
            Return _TID
        End Get
        Set(ByVal value As String)
            _TID = value
        End Set
    End Property

    Public Property SchemeName() As String
        Get
            Return _SchemeName
        End Get
        Set(ByVal value As String)
            _SchemeName = value
        End Set
    End Property

    Public Property FloorLimit() As String
        Get
            Return _FloorLimit
        End Get
        Set(ByVal value As String)
            _FloorLimit = value
        End Set
    End Property

    Public Property EFTSequenceNumber() As String
        Get
            Return _EFTSequenceNumber
        End Get
        Set(ByVal value As String)
            _EFTSequenceNumber = value
        End Set
    End Property

    Public Property AuthorisationCode() As String
        Get
            Return _AuthorisationCode
        End Get
        Set(ByVal value As String)
            _AuthorisationCode = value
        End Set
    End Property

    Public Property ReferralTelephoneNumber() As String
        Get
            Return _ReferralTelephoneNumber
        End Get
        Set(ByVal value As String)
            _ReferralTelephoneNumber = value
        End Set
    End Property

    Public Property AuthMessage() As String
        Get
            Return _AuthMessage
        End Get
        Set(ByVal value As String)
            _AuthMessage = value
        End Set
    End Property

    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = value
        End Set
    End Property

    Public Property WaiterID() As String
        Get
            Return _WaiterID
        End Get
        Set(ByVal value As String)
            _WaiterID = value
        End Set
    End Property

    Public Property TokenID() As String
        Get
            Return _TokenID
        End Get
        Set(ByVal value As String)
            _TokenID = value
        End Set
    End Property

    Public Property PaymentReference() As String
        Get
            Return _PaymentReference
        End Get
        Set(ByVal value As String)
            _PaymentReference = value
        End Set
    End Property

    ''' <summary>
    ''' Any string is accepted, including a multi-character one, which repeats between every pair of
    ''' fields. Setting Nothing concatenates as an empty string, so all fields would run together
    ''' with no separator.
    ''' </summary>
    Public Property Delimiter() As String
        Get
            Return _Delimiter
        End Get
        Set(ByVal value As String)
            _Delimiter = value
        End Set
    End Property

    ''' <summary>
    ''' Recomputed on every read, so later property changes show up in the next read.
    ''' </summary>
    Public ReadOnly Property Value() As String
        Get
            ' Because the line is rebuilt here, the legacy mode setting in effect at the moment of
            ' reading decides the field count. Two reads can differ if that setting changes
            ' between them.
            Return BuildResponseString()
        End Get
    End Property

    ''' <summary>
    ''' The field order is fixed and positional: code, terminate flag, 15 card and transaction
    ''' fields, AuthMessage, then UserID. For example, ResponseCode -77, TerminateLoop 1 and
    ''' AuthMessage "X" give "-77,1" plus 16 delimiters, then "X,".
    ''' </summary>
    Private Function BuildResponseString() As String
        ' Built by a single concatenation, so the field order lives only in the expression below.
        ' Inserting a field means adding it at the correct position there.
        Dim returnString As String

        ' Worked example outside legacy mode: ResponseCode 0, TerminateLoop 1, AuthMessage "OK"
        ' and PaymentReference "R1" give "0,1" plus 16 commas, then "OK", then ",,,,R1" and CRLF.
        ' The four commas after OK come from the empty UserID, WaiterID and TokenID.
        returnString = ResponseCode & Delimiter & TerminateLoop & Delimiter & TransactionValue & Delimiter & _
                            CashbackValue & Delimiter & GratuityValue & Delimiter & MaskedPAN & Delimiter & _
                            ExpiryDate & Delimiter & IssueNumber & Delimiter & StartDate & Delimiter & _
                            TransactionDateTime & Delimiter & MID & Delimiter & TID & Delimiter & SchemeName & _
                            Delimiter & FloorLimit & Delimiter & EFTSequenceNumber & Delimiter & AuthorisationCode & _
                            Delimiter & ReferralTelephoneNumber & Delimiter & AuthMessage & _
                            Delimiter & UserID

        ' Outside legacy mode three more fields are appended, giving 22 fields instead of 19.
        ' Legacy readers expect only the shorter line.
        If Not LegacyMode Then
            'Add waiterID, tokenid & paymentReference
            returnString = returnString & Delimiter & WaiterID & Delimiter & TokenID & Delimiter & PaymentReference
        End If

        ' Each line ends in CRLF.
        Return returnString & vbCrLf
    End Function
End Class
