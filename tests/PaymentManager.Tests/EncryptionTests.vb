Imports LogServiceLibrary

Public Class EncryptionTests

    <Fact>
    Public Sub BuiltInKeyEncryptsAndDecryptsText()
        Dim encryption As New Encryption()
        Dim secret = encryption.EncryptString("PAYMENT LODGED")
        Assert.NotEqual("PAYMENT LODGED", secret)
        Assert.Equal("PAYMENT LODGED", encryption.DecryptString(secret))
    End Sub

End Class
