Imports SysaLix.Common.Encryption

Public Class RSATests
    ' Issue 8 item 1: one RSA object serves CreateKeyPair, Encrypt, Encrypt64, Decrypt64, Decrypt
    ' and Encrypt64 again; Encrypt64 after Encrypt (or after Decrypt) failed on a disposed provider.
    <Fact>
    Public Sub OneInstanceEncryptsAndDecryptsShortAndLongText()
        Dim rsa As New RSA()
        rsa.keyPair = rsa.CreateKeyPair()
        Dim cipher As String = rsa.Encrypt("Привет", rsa.GetPublicKey(rsa.keyPair))
        ' 117 characters are 234 UTF-16 bytes: two full 117-byte blocks and an empty last one.
        Dim longText As New String("x"c, 117)
        Assert.Equal(longText, rsa.Decrypt64(rsa.Encrypt64(longText)))
        Assert.Equal("Привет", rsa.Decrypt(cipher, rsa.keyPair))
        Assert.Equal("abc", rsa.Decrypt64(rsa.Encrypt64("abc")))
    End Sub

    <Fact>
    Public Sub EmptyInputGivesEmptyAndTooLongTextThrowsWithTheKey()
        Dim rsa As New RSA()
        Dim pair As String = rsa.CreateKeyPair()
        Dim pub As String = rsa.GetPublicKey(pair)
        Assert.DoesNotContain("<D>", pub)
        Assert.Equal("", rsa.Encrypt("", pub))
        Assert.Equal("", rsa.Encrypt("a", Nothing))
        Assert.Equal("", rsa.Decrypt64(""))
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() rsa.Encrypt(New String("x"c, 59), pub))
        Assert.Contains("publicKey = " & pub, ex.Message)
    End Sub
End Class
