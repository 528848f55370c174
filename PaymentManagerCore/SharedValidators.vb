Imports System.Net

''' <summary>
''' Each check returns False for Nothing or an empty string rather than throwing.
''' </summary>
Module SharedValidators

    ''' <summary>
    ''' Validates a String
    ''' </summary>
    Public Function ValidateStringLength(ByVal value As String, ByVal length As Integer) As Boolean
        ' Three similar Validate functions because of
        'the problem described hereunder, if we were to use one function for all value types.  
        'end of the day  if you write it to compare it as objects then all validation functions not different Validate1, ValidateInteger etc. will go in one function and cost is that it will not be strongly typed 

        '.Net validates functions for value types too are overriden.  A value type returning function overloaded with another value type return type function, cannot differentiate between the two when called. 
        '.Net will complain that two functions are overloaded with similar signatures.
        If Not value Is Nothing AndAlso value IsNot String.Empty AndAlso value.Length = length Then
            ' A required length of zero can never pass, since empty strings are rejected first.
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Validates decimal
    ''' </summary>
    Public Function ValidateDecimal(ByVal value As String)
        ' Decimal.TryParse uses the current culture and allows surrounding spaces, a sign and
        ' group separators, so "1,000" can pass. CDec elsewhere parses with the same culture.
        If Not value Is Nothing AndAlso value IsNot String.Empty Then
            Dim dValue As Decimal
            Return Decimal.TryParse(value, dValue)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Validates Ip address
    ''' </summary>
    Public Function ValidateIPAddress(ByVal value As String)
        If Not value Is Nothing AndAlso value IsNot String.Empty Then
            Dim addr As IPAddress = Nothing
            ' Accepts both IPv4 and IPv6 text.
            Return System.Net.IPAddress.TryParse(value, addr)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Validates a enumeration value
    ''' </summary>
    Public Function ValidateEnum(ByVal enumType As Type, ByVal value As String)
        Try
            If Not value Is Nothing AndAlso value IsNot String.Empty Then
                ' Enum.Parse here is case-sensitive and accepts numeric strings even for undefined
                ' values. Any parse failure is caught and gives False.
                Dim result As Object = [Enum].Parse(enumType, value)
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Function ValidatePortNumber(ByVal portNumber As Integer)
        Try
            ' 0 to 65535 inclusive, the full TCP and UDP port range.
            If portNumber >= 0 AndAlso portNumber <= 65535 Then
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Validates string for being nothing or empty
    ''' </summary>
    Public Function ValidateNullOrEmptyString(ByVal value As String)
        If Not value Is Nothing AndAlso value IsNot String.Empty Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Validates object for being nothing
    ''' </summary>
    Public Function ValidateNull(ByVal value As Object)
        If Not value Is Nothing Then
            Return True
        End If
        Return False
    End Function


    Public Function ValidateMinimumArrayLength(ByVal data() As String, ByVal minimumLength As Integer) As Boolean

        ' Nothing gives False, and an array of exactly the minimum length passes.
        If Not data Is Nothing AndAlso data.Length >= minimumLength Then
            Return True
        End If
        Return False
    End Function

End Module
