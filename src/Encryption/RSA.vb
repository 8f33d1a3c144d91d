' Wraps RSACryptoServiceProvider to generate XML key pairs and to encrypt and decrypt text with
' PKCS#1 v1.5 padding, using Base64 for the ciphertext. Text is turned into UTF-16 bytes before
' encryption and back into a string after decryption. Encrypt and Decrypt handle a single RSA
' block. Encrypt64 and Decrypt64 split the data into modulus-sized chunks through GetSubBytes, so
' longer text fits. Every encrypting or decrypting method loads its key into the one shared
' provider, so the last call decides which key Protector exposes. Encrypt64 and Decrypt64 need
' keyPair to be set first.
Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Imports SysaLix.Common.Logger

Namespace Encryption
    Public Class RSA
        ''' <summary>
        ''' Shared by all four encrypt and decrypt methods and exposed through Protector. Each of
        ''' those methods replaces its key with FromXmlString before use, so the key it holds is
        ''' whichever one was loaded last.
        ''' </summary>
        Private rsaProvider As New RSACryptoServiceProvider()
        Private uEncode As New UnicodeEncoding()

        ''' <summary>
        ''' Key size in bits, read only by CreateKeyPair. 1024 bits gives a 128-byte modulus, which
        ''' sets the chunk sizes in GetSubBytes.
        ''' </summary>
        Public keyLenght As Int32 = 1024
        ''' <summary>
        ''' Encrypt64 fills this from keyPair when it is Nothing and never refreshes it afterwards.
        ''' A later change to keyPair reaches Encrypt64 only if this is reset to Nothing.
        ''' </summary>
        Public publicKey As String
        ''' <summary>
        ''' Ключевая пара RSA в XML-формате, включая закрытый ключ
        ''' </summary>
        Public keyPair As String

        ''' <summary>
        ''' Replacing the provider here changes the one used by every method below. Decrypt64
        ''' refuses to run when it is Nothing.
        ''' </summary>
        Public Property Protector As RSACryptoServiceProvider
            Get
                Return rsaProvider
            End Get
            Set(ByVal value As RSACryptoServiceProvider)
                rsaProvider = value
            End Set
        End Property

        ' Создание пары ключей (открытый и закрытый)
        ' Возвращаем в виде XML-строки
        Public Function CreateKeyPair() As String
            Dim sFuncName As String

            Try
                Dim keys As RSACryptoServiceProvider
                ' A separate provider of keyLenght bits generates a fresh random pair without
                ' touching rsaProvider. True in ToXmlString includes the private parameters, and
                ' Clear then releases the temporary key.
                keys = New RSACryptoServiceProvider(keyLenght)
                CreateKeyPair = keys.ToXmlString(True)
                keys.Clear()
            Catch ex As Exception
                sFuncName = System.Reflection.MethodBase.GetCurrentMethod().Name
                ' Any failure is rethrown as a plain Exception whose message carries the method
                ' name and the inner error's details.
                Throw New Exception(Strings.ErrorIn + sFuncName + " " + Strings.TTCreateKeyPair + vbCrLf + Strings.ErrorDetails + vbCrLf + FixIt.ErrorDetails(ex))
            End Try
        End Function

        ''' <summary>
        ''' Получить публичный ключ из пары ключей (XML-формат)
        ''' </summary>
        ''' <param name="publicPrivateKey">Пара ключей (XML-String)</param>
        Public Function GetPublicKey(ByVal publicPrivateKey As String) As String
            Dim Provider As New RSACryptoServiceProvider()
            Provider.FromXmlString(publicPrivateKey)
            ' False drops the private parameters and leaves only modulus and exponent. Public-only
            ' XML input also works and returns the same public key.
            GetPublicKey = Provider.ToXmlString(False) ' Возвращаем открытый ключ (в XML-формате)
            Provider.Clear()
        End Function

        Public Function Encrypt(ByVal plainText As String, ByVal publicKey As String) As String
            Dim cipherbytes As Byte()
            Dim plainBytes As Byte()
            Dim inputValid As Boolean = False
            Dim sFuncName As String

            ' If either argument is Nothing or empty, the method returns an empty string instead
            ' of throwing.
            If plainText IsNot Nothing Then
                If publicKey IsNot Nothing Then
                    If plainText <> "" Then
                        If publicKey <> "" Then
                            inputValid = True
                        End If
                    End If
                End If
            End If

            If inputValid = False Then
                Return ""
            End If

            Try
                rsaProvider.FromXmlString(publicKey)
                plainBytes = uEncode.GetBytes(plainText)
                ' This is single-block encryption, and False means PKCS#1 v1.5 rather than OAEP.
                ' The plaintext may be at most the modulus length minus 11 bytes: with a 1024-bit
                ' key that is 117 bytes, or 58 UTF-16 characters. Longer text needs Encrypt64.
                cipherbytes = rsaProvider.Encrypt(plainBytes, False)
                Encrypt = Convert.ToBase64String(cipherbytes)
            Catch ex As Exception
                sFuncName = System.Reflection.MethodBase.GetCurrentMethod().Name
                Throw New Exception(Strings.ErrorIn + sFuncName + " " + Strings.TTEncrypt + vbCrLf + Strings.ErrorDetails + "publicKey = " + publicKey.ToString + vbCrLf + FixIt.ErrorDetails(ex))
            End Try
        End Function
        Public Function Decrypt(ByVal cipherText As String, ByVal pairXmlKey As String) As String
            Dim plainBytes As Byte()
            Dim cipherbytes As Byte()

            ' Данные сгенерированные RSA ключами
            Dim uEncode As UnicodeEncoding = New UnicodeEncoding()

            Try
                ' pairXmlKey must include the private parameters for Decrypt to work. On any
                ' failure, including bad Base64 or a wrong key, the message is shown in a message
                ' box and an empty string is returned.
                rsaProvider.FromXmlString(pairXmlKey)
                cipherbytes = Convert.FromBase64String(cipherText)
                plainBytes = rsaProvider.Decrypt(cipherbytes, False)
                Return uEncode.GetString(plainBytes)
            Catch ex As Exception
                MsgBox(ex.Message)
                Return ""
            End Try
        End Function

        Public Function Encrypt64(ByVal What As String) As String
            Try

                ' keyPair must already hold a key pair, because the public half is derived from it
                ' here and cached.
                If publicKey Is Nothing Then
                    publicKey = GetPublicKey(keyPair)
                End If

                rsaProvider.FromXmlString(publicKey)


                Dim output As New ArrayList
                ' ExportParameters(False) is read only for the modulus length that sizes the
                ' chunks. Example with a 1024-bit key: 100 characters become 200 bytes, split into
                ' 117 and 83. Each chunk encrypts to a 128-byte block, and the 256 joined bytes
                ' are Base64-encoded.
                For Each bytes As Byte() In GetSubBytes(uEncode.GetBytes(What), rsaProvider.ExportParameters(False))
                    output.AddRange(rsaProvider.Encrypt(bytes, False)) '/// do the actual encryption from here
                Next
                Return Convert.ToBase64String(output.ToArray(GetType(Byte)))
            Catch ex As Exception
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Helper function for splitting of data
        ''' </summary>
        ''' <param name="data">The data to split</param>
        ''' <param name="Params">The RSAParamaters to use to get the length</param>
        ''' <param name="Decrypt">Wether to use decryption or not (optional)</param>
        ''' <returns>An arraylist of bytes split according to the RSA authentication key size</returns>
        Protected Function GetSubBytes(ByVal data As Byte(), ByVal Params As RSAParameters, Optional ByVal Decrypt As Boolean = False) As ArrayList
            ' PKCS#1 v1.5 padding takes 11 bytes of every block, so encryption chunks hold the
            ' modulus length minus 11 bytes. Decryption chunks match the ciphertext block size,
            ' which is the full modulus length.
            Dim COUNT As Integer = Params.Modulus.Length - 11
            If Decrypt = True Then COUNT = Params.Modulus.Length
            Dim output As New ArrayList

            Dim current As New ArrayList
            Dim count_int As Integer = 0

            For Each b As Byte In data
                current.Add(b)
                count_int = count_int + 1
                If count_int = COUNT Then
                    output.Add(current.ToArray(GetType(Byte)))
                    current.Clear()
                    count_int = 0
                End If
            Next
            ' The remainder is always appended. When the data length is an exact multiple of
            ' COUNT, or the data is empty, the last element is an empty array.
            output.Add(current.ToArray(GetType(Byte)))
            Return output
        End Function
        ''' <summary>
        ''' Decryption function with support for the private string
        ''' </summary>
        ''' <param name="What">The string to decrypt</param>
        ''' <returns>The decrypted string in unencoded form of the base 64 encrypted string param</returns>
        Public Function Decrypt64(ByVal What As String) As String
            ' keyPair must hold the private key, since it is loaded before the ciphertext is
            ' split.
            If What Is Nothing Then Return ""
            If What = "" Then Return ""
            If rsaProvider Is Nothing Then
                Throw New InvalidOperationException("You must setup the protecter first before you call this method.")
            End If
            Try
                rsaProvider.FromXmlString(keyPair)
                Dim output As New ArrayList
                ' Splitting by the full modulus length relies on Encrypt64 output being whole
                ' blocks. ExportParameters(True) needs the private parameters, so a public-only
                ' keyPair fails here.
                For Each bytes As Byte() In GetSubBytes(Convert.FromBase64String(What), rsaProvider.ExportParameters(True), True)
                    ' Skips the empty trailing chunk that GetSubBytes adds when the ciphertext
                    ' length is an exact multiple of the modulus length, as it is for Encrypt64
                    ' output.
                    If bytes.Length = 0 Then Continue For
                    output.AddRange(rsaProvider.Decrypt(bytes, False))
                Next
                Return uEncode.GetString(output.ToArray(GetType(Byte)))
            Catch ex As Exception
                Dim sFuncName As String
                sFuncName = System.Reflection.MethodBase.GetCurrentMethod().Name
                Throw New Exception(Strings.ErrorIn + sFuncName + " " + Strings.TTDecrypt64 + vbCrLf + Strings.ErrorDetails + FixIt.ErrorDetails(ex))
            End Try
        End Function
    End Class
End Namespace
