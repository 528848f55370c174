Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' A common TripleDES encryption library
''' </summary>
Public Class Encryption
#Region "Delegates"
    ''' <summary>
    ''' Handlers receive the Encryption instance that raised the event.
    ''' </summary>
    Delegate Sub PercentChangedEventHandler(ByVal encryptor As Encryption)
#End Region
#Region "Events"
    ''' <summary>
    ''' EncryptStream and DecryptStream raise this whenever the rounded percentage of the input
    ''' stream consumed changes, so it fires at most about once per whole percent.
    ''' </summary>
    Event PercentChanged As PercentChangedEventHandler
#End Region
#Region "Publics"
    ''' <summary>
    ''' Set by CalcBps during stream operations from the bytes read in the latest window of more
    ''' than one second. It keeps its previous value, initially 0, when an operation finishes within
    ''' one second.
    ''' </summary>
    Public Property SpeedInBytesPerSecond As Int64
    ''' <summary>
    ''' Both constructors reset this to TripleDES, and its name picks the algorithm there. Changing
    ''' it after construction has no effect on _mSymmetricAlgorithm.
    ''' </summary>
    Public Property SelectedKeyType As KeyType = KeyType.TripleDES
#End Region
#Region "Privates"
    Private _mPercent As Integer
    
    ''' <summary>
    ''' Base64 IV and key used only by the parameterless constructor. The decoded bytes must have
    ''' lengths the algorithm accepts.
    ''' </summary>
    Private _mBase64IV As String = ("54DYA3extuk=")
    Private _mBase64KEY As String = ("3HoHwQBDwIuMtNuna5ZwFpsZyBhUmhJe")
    ''' <summary>
    ''' One algorithm instance shared by every operation. Each method builds a fresh encryptor or
    ''' decryptor from it, so key and IV stay fixed for the object's life.
    ''' </summary>
    Private _mSymmetricAlgorithm As System.Security.Cryptography.SymmetricAlgorithm
#End Region
#Region "New"
    Public Sub New()
        Try
            SelectedKeyType = KeyType.TripleDES
            _mSymmetricAlgorithm = Security.Cryptography.SymmetricAlgorithm.Create(SelectedKeyType.ToString())
            ' The Key setter throws if the decoded length is not a valid TripleDES key size (16 or
            ' 24 bytes), and the IV must decode to 8 bytes. Such errors reach the caller through
            ' the rethrow.
            _mSymmetricAlgorithm.Key = Convert.FromBase64String(_mBase64KEY)
            _mSymmetricAlgorithm.IV = Convert.FromBase64String(_mBase64IV)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Key and iv are Base64 text. Text that is not valid Base64 makes FromBase64String throw
    ''' FormatException, which is rethrown.
    ''' </summary>
    Public Sub New(key As String, iv As String)
        Try
            SelectedKeyType = KeyType.TripleDES
            _mSymmetricAlgorithm = Security.Cryptography.SymmetricAlgorithm.Create(SelectedKeyType.ToString())
            _mSymmetricAlgorithm.Key = Convert.FromBase64String(key)
            _mSymmetricAlgorithm.IV = Convert.FromBase64String(iv)
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region
#Region "Functions"
    ''' <summary>
    ''' Encrypts a string and stores it in a base64 string
    ''' </summary>
    Public Function EncryptString(data As String) As String
        Try
            ' Nothing or empty input raises ArgumentException rather than returning empty text.
            If data IsNot Nothing AndAlso data IsNot String.Empty Then
                Dim buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(data)
                ' The UTF-8 bytes are encrypted in one TransformFinalBlock call, which adds
                ' padding to a whole 8-byte block. For example, a 5-byte string becomes 8 cipher
                ' bytes, encoded as 12 Base64 characters.
                Return Convert.ToBase64String(_mSymmetricAlgorithm.CreateEncryptor().TransformFinalBlock(buffer, 0, buffer.Length))
            Else
                Throw New ArgumentException("No data to encrypt")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Decrypts an Base64 encrypted string and returns it as a string
    ''' </summary>
    Public Function DecryptString(data As String) As String
        Try
            If data IsNot Nothing AndAlso data IsNot String.Empty Then
                Dim buffer As Byte() = Convert.FromBase64String(data)
                ' Reverses EncryptString and needs the same key and IV. A wrong key or altered
                ' text normally fails when the padding is removed and throws.
                Return System.Text.Encoding.UTF8.GetString(_mSymmetricAlgorithm.CreateDecryptor().TransformFinalBlock(buffer, 0, buffer.Length))
            Else
                Throw New ArgumentException("Nothing to decrypt")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Encrypts the provided stream
    ''' </summary>
    Public Sub EncryptStream(inStream As Stream, ByRef outStream As Stream)
        If inStream Is Nothing Then
            Exit Sub
        End If
        Dim lastPercent As Integer = 0
        Dim buffer As Byte()
        Dim bytesRead As Integer = 0
        Dim lastCharge As Long = 0
        Dim startClock As Long = 0
        Dim endClock As Long = 0
        Dim elapsedClock As Long = 0

        Try
            Dim cryptoTransform As ICryptoTransform = _mSymmetricAlgorithm.CreateEncryptor()
            ' A VB array bound is the upper index, so this buffer holds 2049 bytes.
            buffer = New Byte(2048) {}
            ' In write mode, plaintext written to cryptoStream reaches outStream encrypted.
            Using cryptoStream As New CryptoStream(outStream, cryptoTransform, CryptoStreamMode.Write)
                ' Rewinds so the whole input is encrypted whatever its current position. The input
                ' must therefore be seekable.
                inStream.Position = 0
                bytesRead = inStream.Read(buffer, 0, buffer.Length)
                startClock = Now.Ticks
                While bytesRead > 0
                    cryptoStream.Write(buffer, 0, bytesRead)
                    endClock = Now.Ticks
                    elapsedClock = endClock - startClock
                    ' Ticks are 100 ns, so 10,000,000 is one second. Speed is recomputed at most
                    ' once a second from the bytes read since lastCharge.
                    If elapsedClock > 10000000 Then
                        CalcBps(elapsedClock, lastCharge, inStream.Position)
                        lastCharge = inStream.Position
                        startClock = Now.Ticks
                    End If
                    ' Example: at Position 1,024 of Length 4,096 the percentage is 25. An empty
                    ' input never enters the loop, so no event is raised.
                    _mPercent = CInt(Math.Round(CDbl(inStream.Position / inStream.Length) * 100, 0))
                    If lastPercent <> _mPercent Then
                        RaiseEvent PercentChanged(Me) 
                        lastPercent = _mPercent
                    End If
                    bytesRead = inStream.Read(buffer, 0, buffer.Length)
                End While
                ' Writes the last padded block; without it the final partial block would never
                ' reach outStream.
                cryptoStream.FlushFinalBlock()
                ' Both streams are rewound so the caller can read the result from the start;
                ' outStream must be seekable.
                outStream.Position = 0
                inStream.Position = 0
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Decrypts the provided stream
    ''' </summary>
    Public Sub DecryptStream(inStream As Stream, ByRef outStream As Stream)
        If inStream Is Nothing Then
            Exit Sub
        End If
        Dim bytesRead As Integer = 0
        Dim lastPercent As Integer = 0
        Dim lastCharge As Long = 0
        Dim startClock As Long = 0
        Dim endClock As Long = 0
        Dim elapsedClock As Long = 0

        Try
            Dim cryptoTransform As ICryptoTransform = _mSymmetricAlgorithm.CreateDecryptor()
            Dim buffer As Byte() = New Byte(2048) {}
            ' In read mode, each Read pulls ciphertext from inStream and returns plaintext.
            Using cryptoStream As New CryptoStream(inStream, cryptoTransform, CryptoStreamMode.Read)
                inStream.Position = 0
                bytesRead = cryptoStream.Read(buffer, 0, buffer.Length)
                While bytesRead > 0
                    outStream.Write(buffer, 0, bytesRead)
                    endClock = Now.Ticks
                    elapsedClock = endClock - startClock
                    If elapsedClock > 10000000 Then
                        CalcBps(elapsedClock, lastCharge, inStream.Position)
                        lastCharge = inStream.Position
                        startClock = Now.Ticks
                    End If
                    ' Progress is measured on the encrypted input consumed, not on the plaintext
                    ' written.
                    _mPercent = CInt(Math.Round(CDbl(inStream.Position / inStream.Length) * 100, 0))
                    If lastPercent <> _mPercent Then
                        RaiseEvent PercentChanged(Me) 
                        lastPercent = _mPercent
                    End If
                    bytesRead = cryptoStream.Read(buffer, 0, buffer.Length)
                End While
                outStream.Position = 0
                inStream.Position = 0
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Encrypt the file provided by path
    ''' </summary>
    Public Sub EncryptFile(inFilePath As String, outFilePath As String)
        Try
            ' The input is opened first, so a missing input file throws before the output file is
            ' created. FileMode.Create overwrites an existing output file.
            Using inStream As New FileStream(inFilePath, FileMode.Open, FileAccess.Read)
                Using outstream As New FileStream(outFilePath, FileMode.Create, FileAccess.Write)
                    EncryptStream(inStream, outstream)
                End Using
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Decrypt the file provided by path
    ''' </summary>
    Public Sub DecryptFile(inFilePath As String, outFilePath As String)
        Try
            Using inStream As New FileStream(inFilePath, FileMode.Open, FileAccess.Read)
                Using outStream As New FileStream(outFilePath, FileMode.Create, FileAccess.Write)
                    DecryptStream(inStream, outStream)
                End Using
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "Privates"
    Private Function CalcBps(elapsedTime As Long, startSize As Long, endSize As Long) As Long
        Try
            ' Converts ticks to seconds before dividing. Example: 3,000,000 bytes over 15,000,000
            ' ticks (1.5 s) gives 2,000,000 bytes per second. The callers only call this after
            ' more than one second has elapsed.
            Dim tempBps As Long = CLng((endSize - startSize) / (elapsedTime / 10000000))
            Me.SpeedInBytesPerSecond = tempBps
            Return tempBps
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region
End Class
