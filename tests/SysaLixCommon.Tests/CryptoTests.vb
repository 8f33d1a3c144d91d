Imports SysaLix.Common.Security

Public Class CryptoTests
    ' Digests of the UTF-16LE bytes of "abc"; empty or Nothing input gives "".
    <Fact>
    Public Sub HashesOfTheUtf16TextMatchKnownDigests()
        ' MD5 and the salted functions are Shared, while CreateHash and GetHashSha512 need an
        ' instance.
        Dim c As New Crypto()
        Assert.Equal("ce1473cf80c6b3fda8e3dfc006adc315", Crypto.MD5("abc"))
        ' The 28 Base64 characters here carry 20 bytes, and the 88 of the SHA-512 text carry 64;
        ' the MD5 result is 32 lowercase hex digits.
        Assert.Equal("nwT0GoSFFBYgUOPWjBp6u0QdwrU=", c.CreateHash("abc"))
        Assert.Equal("rdi4FU33pzTSlHqYH05hxTZnENYQBA5bVIlNEAbokoPLoIIoftXdTCXNqlr1bSSrn77cVolxMLC18+UMf57m3w==", c.GetHashSha512("abc"))
        Assert.Equal("", Crypto.MD5(Nothing))
        Assert.Equal("", c.CreateHash(""))
        Assert.Equal("", c.GetHashSha512(Nothing))
    End Sub

    <Fact>
    Public Sub SaltedHashMatchesOnlyItsOwnPassword()
        Dim hashed As String = Crypto.HashOneWay("пароль")
        Assert.Equal(64, hashed.Length)
        ' Two hashes of one password differ, so each call draws a new salt, and CompareHash must
        ' read it back from the stored string.
        Assert.NotEqual(hashed, Crypto.HashOneWay("пароль"))
        Assert.True(Crypto.CompareHash("пароль", hashed))
        Assert.False(Crypto.CompareHash("парол", hashed))
        ' A stored hash of another length (SHA-1 here) never matches.
        Assert.False(Crypto.CompareHash("abc", New Crypto().CreateHash("abc")))
        ' ThrowsAny accepts any exception type. A stored value that is not Base64 makes
        ' CompareHash throw rather than return False.
        Assert.ThrowsAny(Of Exception)(Function() Crypto.CompareHash("abc", "not base64!"))
    End Sub
End Class
