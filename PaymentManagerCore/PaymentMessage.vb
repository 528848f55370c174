Imports PaymentManagerContracts

''' <summary>
'''  Represents the simplest form of a payment. Encapsulates all the data sent with a Payment Request and 
'''  Performs validation as well as testing for dependencies.
''' </summary>
Public Class PaymentMessage
    Inherits Message
    Implements IPaymentMessage

    ''' <summary>
    ''' Parses a B record request into named fields by fixed position and validates them during
    ''' construction, so an instance built from request text exists only if every check passes. Each
    ''' check throws a ValidationException whose text is a complete comma-separated error response:
    ''' the code, 1, the raw transaction and cash-back values, then the reason. Any other exception
    ''' during construction, such as too few fields, is reported as -12 File missing/wrong format.
    ''' The request token decides special cases: token 3 marks a token registration, which must
    ''' carry a zero value and skips the zero-value checks.
    ''' </summary>
    Public Property TransactionValue As String Implements IPaymentMessage.TransactionValue
    Public Property CashBack As String Implements IPaymentMessage.CashBack
    Public Property AccountNumber As String Implements IPaymentMessage.AccountNumber
    Public Property AuthorizationCode As String Implements IPaymentMessage.AuthorizationCode
    Public Property AuthorizationSource As String Implements IPaymentMessage.AuthorizationSource
    Public Property BankAccountNumber As String Implements IPaymentMessage.BankAccountNumber
    Public Property BankSortCode As String Implements IPaymentMessage.BankSortCode
    Public Property CardholderAddress As String Implements IPaymentMessage.CardholderAddress
    Public Property CardholderName As String Implements IPaymentMessage.CardholderName
    Public Property ChequeNumber As String Implements IPaymentMessage.ChequeNumber
    Public Property ChequeType As String Implements IPaymentMessage.ChequeType
    Public Property Cvv As String Implements IPaymentMessage.Cvv
    Public Property EftSequenceNumber As String Implements IPaymentMessage.EFTSequenceNumber
    Public Property ExpiryDate As String Implements IPaymentMessage.ExpiryDate
    Public Property IssueNumber As String Implements IPaymentMessage.IssueNumber
    Public Property MerchantReference As String Implements IPaymentMessage.MerchantReference
    Public Property Modifier As String Implements IPaymentMessage.Modifier
    Public Property PANorTrack2 As String Implements IPaymentMessage.PANorTrack2
    Public Property PrintMessage As String Implements IPaymentMessage.PrintMessage
    Public Property PromptVoucher As String Implements IPaymentMessage.PromptVoucher
    Public Property RecordType As String Implements IPaymentMessage.RecordType
    Public Property RequestToken As String Implements IPaymentMessage.RequestToken
    Public Property StartDate As String Implements IPaymentMessage.StartDate
    Public Property TerminalIPAddress As String Implements IPaymentMessage.TerminalIPAddress
    Public Property Track1 As String Implements IPaymentMessage.Track1
    Public Property TransactionDateTime As String Implements IPaymentMessage.TransactionDateTime
    Public Property TransactionType As String Implements IPaymentMessage.TransactionType
    Public Property UserId As String Implements IPaymentMessage.UserId
    ''' <summary>
    ''' Set by ExtractBRecordContents when field 26 is "3" and read by ValidateTransactionValue.
    ''' </summary>
    Dim isTokenRegOnly As Boolean = False

    Public Sub New(data As String, sender As IClient, receiver As IClient)
        MyBase.New(data, sender, receiver)
        ' Extraction must come first, and the modifier is checked before the value because
        ' ValidateTransactionValue builds a Modifier from it.
        Try
            ExtractBRecordContents()
            ValidateModifier()
            ValidateTransactionValue()
            ValidateCashbackValue()
            ValidateTransactionType()
            ValidateAuthorizationCode()
        Catch vex As ValidationException
            ' Rethrown unchanged so that its specific error response reaches the caller.
            Throw
        Catch ex As Exception
            Throw New ValidationException("-12,1,0,0,,,,,,,,,,,,,,File missing/wrong format,,,")
        End Try
    End Sub
    Public Sub New()

    End Sub

    Private Sub ValidateTransactionValue()
        Dim modifierFlags As Modifier
        ' The value is kept as a string and compared to numbers below through implicit conversion,
        ' so it must pass the decimal check first.
        If Not SharedValidators.ValidateDecimal(TransactionValue) Then
            Throw New ValidationException("-40,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Purchase/refund value bad or missing,,,")
        End If
        ' The accepted range is 0 to 999999 inclusive, e.g. 1000000 fails with -40.
        If TransactionValue < 0 Or TransactionValue > 999999 Then
            Throw New ValidationException("-40,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Purchase/refund value bad or missing,,,")
        End If
        modifierFlags = New Modifier(Modifier)
        ' Zero is allowed only when the modifier permits zero values or the token is 3.
        If TransactionValue = 0 And Not modifierFlags.AllowZeroValue And RequestToken <> "3" Then
            Throw New ValidationException("-40,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Purchase/refund value bad or missing,,,")
        End If
        ' B messages need a non-zero value unless the token is 3, even when the modifier allows
        ' zero, e.g. a B message with 0.00 and token 0 fails.
        If MessageType = MessageType.B And RequestToken <> "3" Then
            If TransactionValue = 0 Then
                Throw New ValidationException("-40,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Purchase/refund value bad or missing,,,")
            End If
        End If
        ' A token registration must not carry money, e.g. token 3 with a value of 5.00 fails.
        If isTokenRegOnly AndAlso TransactionValue > 0 Then
            Throw New ValidationException("-40,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Purchase/refund value bad or missing,,,")
        End If
    End Sub

    Private Sub ValidateCashbackValue()

        ' Cash-back is optional, and an empty or blank field skips the format and sign checks.
        If Not CashBack.Trim = "" Then
            If Not SharedValidators.ValidateDecimal(CashBack.Trim) Then
                Throw New ValidationException("-41,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Cash-back value bad or missing,,,")
            End If
        End If

        If CashBack.Trim <> "" AndAlso CashBack < 0 Then
            Throw New ValidationException("-41,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Cash-back value bad or missing,,,")
        End If

        ' B messages may carry only zero cash-back, e.g. 0.00 passes and 1.00 fails with -41.
        If MessageType = MessageType.B AndAlso CashBack.Trim <> "" Then
            If CashBack > 0 Then
                Throw New ValidationException("-41,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Cash-back value bad or missing,,,")
            End If
        End If
    End Sub

    Private Sub ValidateTransactionType()
        ' The code must pass the two-character length check and then be one of 01 to 05, e.g. "6"
        ' or "06" fails with -2.
        If Not SharedValidators.ValidateStringLength(TransactionType, 2) Then
            Throw New ValidationException("-2,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Invalid transaction type,,,")
        End If

        If TransactionType <> "01" AndAlso TransactionType <> "02" AndAlso TransactionType <> "03" AndAlso _
        TransactionType <> "04" AndAlso TransactionType <> "05" Then

            Throw New ValidationException("-2,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Invalid transaction type,,,")
        End If
    End Sub

    Private Sub ValidateAuthorizationCode()
        ' Codes of up to nine characters pass, including an empty one.
        If AuthorizationCode.Length > 9 Then
            Throw New ValidationException("-42,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Auth code value bad or missing,,,")
        End If
    End Sub

    Private Sub ValidateModifier()
        ' Checked against a length of four before the value checks parse it into a Modifier.
        If Not SharedValidators.ValidateStringLength(Modifier, 4) Then
            Throw New ValidationException("-34,1," & TransactionValue & "," & CashBack & ",,,,,,,,,,,,,,Modifier field invalid/missing,,,")
        End If
    End Sub

    Private Sub ExtractBRecordContents()
        ' Fields 0 to 24 are required; with fewer, indexing throws and the constructor reports
        ' -12.
        RecordType = RequestContents(0)
        AccountNumber = RequestContents(1)
        TransactionType = RequestContents(2)
        Modifier = RequestContents(3)
        Track1 = RequestContents(4)
        PANorTrack2 = RequestContents(5)
        Cvv = RequestContents(6)
        ExpiryDate = RequestContents(7)
        IssueNumber = RequestContents(8)
        StartDate = RequestContents(9)
        TransactionValue = RequestContents(10)
        CashBack = RequestContents(11)
        BankAccountNumber = RequestContents(12)
        BankSortCode = RequestContents(13)
        ChequeNumber = RequestContents(14)
        ChequeType = RequestContents(15)
        CardholderName = RequestContents(16)
        CardholderAddress = RequestContents(17)
        EftSequenceNumber = RequestContents(18)
        AuthorizationSource = RequestContents(19)
        AuthorizationCode = RequestContents(20)
        TransactionDateTime = RequestContents(21)
        MerchantReference = RequestContents(22)
        TerminalIPAddress = RequestContents(23)
        PrintMessage = RequestContents(24)
        If RequestContents.Length > 25 Then
            UserId = RequestContents(25)
        End If
        ' Without field 26 the token defaults to "0", which turns on none of the token 3
        ' exceptions.
        If RequestContents.Length > 26 Then
            RequestToken = RequestContents(26)
            If RequestContents(26) = "3" Then
                isTokenRegOnly = True
            End If
        Else
            RequestToken = "0"

        End If
        ' Field 27 is optional and stays unset when absent.
        If RequestContents.Length > 27 Then
            PromptVoucher = RequestContents(27)
        End If
    End Sub
End Class
