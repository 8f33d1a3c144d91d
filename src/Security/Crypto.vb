' Provides string hashing and helpers for file access rules. Crypto turns strings into UTF-16
' bytes and hashes them: MD5 as lowercase hex, SHA-1 and SHA-512 as Base64, and a salted SHA-256
' form. In the salted form, HashOneWay stores a random salt in front of the hash, and CompareHash
' reads that salt back to check a candidate string. The two salted functions share HASH_SALT_SIZE
' and the byte layout, so they must change together. AccessControl reads a file's access control
' list, adds or removes one rule for an account, and writes the list back.
Imports System
Imports System.Text
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Security.Cryptography
Imports System.Security.AccessControl
Imports System.Threading
Imports SysaLix.Common.Logger

Namespace Security
    Public Class Crypto
        Private uEncode As New UnicodeEncoding
        ''' <summary>
        ''' Salt length in bytes, used both to build hashes and to split stored ones. Changing it
        ''' makes every previously stored hash unverifiable.
        ''' </summary>
        Const HASH_SALT_SIZE As Integer = 16

        ''' <summary>
        ''' A single generator shared by every thread that calls HashOneWay, which serialises access
        ''' to it with SyncLock.
        ''' </summary>
        Shared _rng As New RNGCryptoServiceProvider()

        ''' <summary>
        ''' Returns the 32-character lowercase hex form of MD5 over the UTF-16 bytes, writing each
        ''' byte as two digits (0x0A becomes 0a). Nothing or empty input gives an empty string
        ''' rather than a hash.
        ''' </summary>
        Shared Function MD5(ByVal input As String) As String
            Dim uEncode As New UnicodeEncoding
            If input Is Nothing Then
                Return ""
            ElseIf input = "" Then
                Return ""
            End If

            Try
                Dim md5Hasher As MD5 = System.Security.Cryptography.MD5.Create()
                Dim bTmp As Byte
                Dim s As String = ""
                Dim inputBytes As Byte() = uEncode.GetBytes(input)
                Dim hash As Byte() = md5Hasher.ComputeHash(inputBytes)

                For Each bTmp In hash
                    s += bTmp.ToString("x2")
                Next
                MD5 = s.ToString
            Catch ex As Exception
                Throw New Exception("Ошибка в Crypto.MD5 (Получить hash MD5 от строки)" + vbCrLf + FixIt.ErrorDetails(ex))
            End Try
        End Function

        ''' <summary>
        ''' Get hash string by clean string
        ''' </summary>
        ''' <param name="input">string to hash</param>
        ''' <returns>Base64 string of the salt followed by the SHA-256 hash</returns>
        Shared Function HashOneWay(ByVal input As String) As String
            Dim hashByte As Byte() = Nothing
            Dim saltByte As Byte() = New Byte(HASH_SALT_SIZE - 1) {}

            ' GetBytes runs before the Try, so a Nothing input throws here before any hashing
            ' starts.
            Dim input_in_bytes As Byte() = System.Text.Encoding.Unicode.GetBytes(input)
            Dim hash_and_salt As Byte() = Nothing
            Dim salt_and_input As Byte() = Nothing
            Dim hash_and_salt_base64 As String

            Try
                ' Сolud thread conflict and deadlock occures
                SyncLock _rng
                    _rng.GetBytes(saltByte)
                End SyncLock

                salt_and_input = New Byte(saltByte.Length + input_in_bytes.Length - 1) {}

                System.Buffer.BlockCopy(saltByte, 0, salt_and_input, 0, saltByte.Length)
                System.Buffer.BlockCopy(input_in_bytes, 0, salt_and_input, saltByte.Length, input_in_bytes.Length)

                Dim hashMachine As New SHA256Managed()
                Try
                    ' The hash covers the salt followed by the UTF-16 input bytes, and CompareHash
                    ' must rebuild the same order.
                    hashByte = hashMachine.ComputeHash(salt_and_input)
                Finally
                    hashMachine.Clear()
                End Try

                ' put only hash + salt in one array
                hash_and_salt = New Byte(saltByte.Length + hashByte.Length - 1) {}
                ' The stored layout is salt first, then hash: 16 + 32 = 48 bytes, which Base64
                ' turns into a 64-character string. The salt is random, so hashing the same input
                ' twice gives different strings, and results must be checked with CompareHash
                ' rather than string equality.
                System.Buffer.BlockCopy(saltByte, 0, hash_and_salt, 0, saltByte.Length)
                System.Buffer.BlockCopy(hashByte, 0, hash_and_salt, saltByte.Length, hashByte.Length)
                hash_and_salt_base64 = Convert.ToBase64String(hash_and_salt)
            Finally
                ' The working buffers are zeroed whether or not hashing succeeded.
                Array.Clear(saltByte, 0, saltByte.Length)
                Array.Clear(hashByte, 0, hashByte.Length)
                Array.Clear(input_in_bytes, 0, input_in_bytes.Length)
                Array.Clear(salt_and_input, 0, salt_and_input.Length)
            End Try
            Return hash_and_salt_base64
        End Function

        ''' <summary>
        ''' Checks clearText against a HashOneWay result. It takes the first 16 decoded bytes as the
        ''' salt, rehashes salt plus clearText, and compares the result with the remaining bytes.
        ''' Malformed Base64, or a decoded value shorter than the salt, throws out of the method,
        ''' because the Try has only a Finally.
        ''' </summary>
        Shared Function CompareHash(ByVal clearText As String, ByVal hashedText As String) As Boolean
            Dim saltByte As Byte() = New Byte(HASH_SALT_SIZE - 1) {}
            Dim hash_in_bytes As Byte() = Nothing
            Dim hash_without_salt As Byte() = Nothing
            Dim salt_and_clear As Byte() = Nothing
            Dim clear_in_bytes As Byte() = Nothing
            Dim hashed_with_salt_in_bytes As Byte() = Nothing
            Dim result As Boolean = False

            Try
                hash_in_bytes = Convert.FromBase64String(hashedText)

                System.Buffer.BlockCopy(hash_in_bytes, 0, saltByte, 0, HASH_SALT_SIZE)

                hash_without_salt = New Byte(hash_in_bytes.Length - HASH_SALT_SIZE - 1) {}
                System.Buffer.BlockCopy(hash_in_bytes, saltByte.Length, hash_without_salt, 0, hash_in_bytes.Length - saltByte.Length)

                ' Each UTF-16 code unit is two bytes, so Length * 2 equals the byte count GetBytes
                ' produces. For a 5-character string the buffer is 16 + 10 = 26 bytes.
                salt_and_clear = New Byte(saltByte.Length + clearText.Length * 2 - 1) {}
                clear_in_bytes = System.Text.Encoding.Unicode.GetBytes(clearText)

                System.Buffer.BlockCopy(saltByte, 0, salt_and_clear, 0, saltByte.Length)
                System.Buffer.BlockCopy(clear_in_bytes, 0, salt_and_clear, saltByte.Length, clear_in_bytes.Length)

                Dim hashMachine As New SHA256Managed()
                Try
                    hashed_with_salt_in_bytes = hashMachine.ComputeHash(salt_and_clear)
                Finally
                    hashMachine.Clear()
                End Try

                ' A stored value whose hash part is not 32 bytes cannot match a SHA-256 result, so
                ' it yields False.
                If (hashed_with_salt_in_bytes.Length <> hash_without_salt.Length) Then
                    result = False
                Else
                    result = False

                    ' result is set to True after each matching byte, and the loop exits with
                    ' False on the first mismatch. It therefore ends True only when all 32 bytes
                    ' agree.
                    For i As Integer = 0 To hashed_with_salt_in_bytes.Length - 1
                        If (hashed_with_salt_in_bytes(i) <> hash_without_salt(i)) Then
                            result = False
                            Exit For
                        End If
                        result = True
                    Next
                End If

                Return result

            Finally
                ' The byte copies of salt, stored hash, clear text and computed hash are zeroed on
                ' every path, including when an exception leaves the method.
                Array.Clear(saltByte, 0, saltByte.Length)
                If hash_in_bytes IsNot Nothing Then Array.Clear(hash_in_bytes, 0, hash_in_bytes.Length)
                If hash_without_salt IsNot Nothing Then Array.Clear(hash_without_salt, 0, hash_without_salt.Length)
                If clear_in_bytes IsNot Nothing Then Array.Clear(clear_in_bytes, 0, clear_in_bytes.Length)
                If salt_and_clear IsNot Nothing Then Array.Clear(salt_and_clear, 0, salt_and_clear.Length)
                If hashed_with_salt_in_bytes IsNot Nothing Then Array.Clear(hashed_with_salt_in_bytes, 0, hashed_with_salt_in_bytes.Length)
            End Try

        End Function

        ''' <summary>
        ''' Создаем хэш строки 160-bit SHA1
        ''' </summary>
        ''' <param name="source">Входная строка</param>
        Public Function CreateHash(ByVal source As String) As String
            Dim hash As Byte()
            Dim sFuncName As String

            If source Is Nothing Then
                Return ""
            ElseIf source = "" Then
                Return ""
            End If

            Try
                ' Unsalted SHA-1 over UTF-16 bytes, so equal inputs always give the same
                ' 28-character Base64 string (20 hash bytes). Nothing or empty input returns an
                ' empty string.
                Dim bytes As Byte() = uEncode.GetBytes(source)
                Dim SHA1 As New SHA1CryptoServiceProvider
                hash = SHA1.ComputeHash(bytes)
                CreateHash = Convert.ToBase64String(hash)
            Catch ex As Exception
                sFuncName = System.Reflection.MethodBase.GetCurrentMethod().Name
                Throw New Exception(Strings.ErrorIn + sFuncName + " " + Strings.TTCreateHash + vbCrLf + Strings.ErrorDetails + vbCrLf + FixIt.ErrorDetails(ex))
            End Try
        End Function


        Public Function GetHashSha512(ByVal plainText As String) As String
            Dim sFuncName As String
            If plainText Is Nothing Then
                Return ""
            ElseIf plainText = "" Then
                Return ""
            End If

            Try
                ' Uses the same scheme with SHA-512, where 64 hash bytes become an 88-character
                ' Base64 string.
                Dim bytes() As Byte = uEncode.GetBytes(plainText)
                Dim SHA512 As SHA512Managed = New SHA512Managed()
                Dim hashValue() As Byte = SHA512.ComputeHash(bytes)
                GetHashSha512 = Convert.ToBase64String(hashValue)
            Catch ex As Exception
                sFuncName = System.Reflection.MethodBase.GetCurrentMethod().Name
                Throw New Exception(Strings.ErrorIn + sFuncName + " " + Strings.TTGetHashSha512 + vbCrLf + Strings.ErrorDetails + vbCrLf + FixIt.ErrorDetails(ex))
            End Try
        End Function
    End Class

    Public Class AccessControl
        ''' <summary>
        ''' Demonstrates the two methods below on one fixed file: it grants an account
        ''' read-and-execute, then removes that same grant. Progress and any exception are printed
        ''' to the console.
        ''' </summary>
        Public Sub Example()
            Try
                Dim fileName As String
                fileName = "c:\ProgramData\Microsoft\Crypto\RSA\MachineKeys\5db1a64ca5dc3607f26182716fa54046_cdb4fa7a-ef94-41b4-b221-d7b1fbf4845f"
                Console.WriteLine("Adding access control entry for " & fileName)

                AddFileSecurity(fileName, "Все", FileSystemRights.ReadAndExecute, AccessControlType.Allow)

                Console.WriteLine("Removing access control entry from " & fileName)

                RemoveFileSecurity(fileName, "Все", FileSystemRights.ReadAndExecute, AccessControlType.Allow)

                Console.WriteLine("Done.")

            Catch e As Exception
                Console.WriteLine(e)
            End Try
        End Sub

        ' Добавить в файл fileName правило (rights - права, controlType - Allow|Deny), разрешающее/запрещающее (controlType) account права (rights) на файл
        Public Shared Function AddFileSecurity(ByVal fileName As String, ByVal account As String, ByVal rights As FileSystemRights, ByVal controlType As AccessControlType) As Boolean
            Dim sFuncName As String

            ' Returns False without touching anything when either string is Nothing or empty, or
            ' when the file does not exist. Only failures after these checks throw.
            If fileName Is Nothing Then
                Return False
            ElseIf account Is Nothing Then
                Return False
            ElseIf fileName = "" Then
                Return False
            ElseIf account = "" Then
                Return False
            ElseIf File.Exists(fileName) = False Then
                Return False
            End If

            Try
                ' Получаем текущие правила для файла
                Dim fSecurity As FileSecurity = File.GetAccessControl(fileName)
                ' Добавляем новое правило
                ' http://msdn.microsoft.com/en-us/library/system.security.accesscontrol.filesystemaccessrule.aspx
                ' http://msdn.microsoft.com/en-us/library/System.Security.AccessControl.InheritanceFlags.aspx
                ' http://msdn.microsoft.com/en-us/library/system.security.accesscontrol.propagationflags.aspx
                Dim fAccessRule As New FileSystemAccessRule(account, rights, controlType)
                ' The rule is built without inheritance or propagation flags. The change only
                ' takes effect once SetAccessControl writes the modified list back. Any failure,
                ' such as lacking the right to change the list, is rethrown with the method name
                ' and inner details.
                fSecurity.AddAccessRule(fAccessRule)
                ' Сохраняем правило в файл
                File.SetAccessControl(fileName, fSecurity)
                AddFileSecurity = True
            Catch ex As Exception
                sFuncName = System.Reflection.MethodBase.GetCurrentMethod().Name
                Throw New Exception("Errors in " + sFuncName + " - Error details: " + FixIt.ErrorDetails(ex))
            End Try
        End Function 'AddFileSecurity

        ''' <summary>
        ''' Unlike AddFileSecurity, this is an instance method and makes no input checks, so invalid
        ''' or missing-file arguments throw straight to the caller. RemoveAccessRule takes the given
        ''' rights away from entries with the same account and control type, and the list is then
        ''' written back.
        ''' </summary>
        Public Sub RemoveFileSecurity(ByVal fileName As String, ByVal account As String, ByVal rights As FileSystemRights, ByVal controlType As AccessControlType)
            Dim fSecurity As FileSecurity = File.GetAccessControl(fileName)
            fSecurity.RemoveAccessRule(New FileSystemAccessRule(account, rights, controlType))
            File.SetAccessControl(fileName, fSecurity)
        End Sub 'RemoveFileSecurity
    End Class

End Namespace
