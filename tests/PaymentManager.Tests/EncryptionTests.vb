Imports LogServiceLibrary

Public Class EncryptionTests

    <Fact>
    Public Sub BuiltInKeyEncryptsAndDecryptsText()
        Dim encryption As New Encryption()
        Dim secret = encryption.EncryptString("PAYMENT LODGED")
        ' Besides the round trip, the cipher text must differ from the plain text, so encryption
        ' cannot simply pass the text through.
        Assert.NotEqual("PAYMENT LODGED", secret)
        Assert.Equal("PAYMENT LODGED", encryption.DecryptString(secret))
        ' Characters outside ASCII, such as É and £, must come back unchanged, so the text's byte
        ' encoding has to match on both sides.
        Assert.Equal("CAFÉ £5", encryption.DecryptString(encryption.EncryptString("CAFÉ £5")))
    End Sub

End Class

Public Class EncryptionFileTests

    <Fact>
    Public Sub FileEncryptedWithAGivenKeyComesBackAndReportsProgress()
        ' The key is 24 bytes (7, 14, and so on up to 168), passed in as Base64.
        Dim key = Convert.ToBase64String(Enumerable.Range(1, 24).Select(Function(i) CByte(i * 7)).ToArray())
        Dim encryption As New Encryption(key, "54DYA3extuk=")
        Dim percents As New List(Of Integer)
        ' The handler ignores the event's value and only counts how often progress is raised.
        AddHandler encryption.PercentChanged, Sub(e) percents.Add(1)
        Dim plain = Path.GetTempFileName()
        Dim secret = Path.GetTempFileName()
        Dim back = Path.GetTempFileName()
        ' 2000 lines of 8 characters joined by CRLF give a file of 19,998 characters.
        File.WriteAllText(plain, String.Join(vbCrLf, Enumerable.Repeat("LOG LINE", 2000)))

        encryption.EncryptFile(plain, secret)
        encryption.DecryptFile(secret, back)

        Assert.NotEqual(File.ReadAllBytes(plain), File.ReadAllBytes(secret))
        Assert.Equal(File.ReadAllText(plain), File.ReadAllText(back))
        Assert.NotEmpty(percents)
        ' Decrypting, with the built-in key, text that was encrypted with the given key must throw
        ' rather than return the wrong text.
        Assert.Throws(Of System.Security.Cryptography.CryptographicException)(Function() New Encryption().DecryptString(encryption.EncryptString("OTHER KEY")))
    End Sub

End Class
