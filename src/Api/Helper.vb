Imports System
Imports System.Text
Imports System.Runtime.InteropServices
Namespace Api
''' <summary>
''' Набор вспомогательных API
''' </summary>
''' <remarks>Ошибки в рамках класса не возвращаются</remarks>
Public Class Helper
#Region " Преобразование не ANSI имен в ANSI (Например: для имен из системы в 8.3 стиле DOS"

    '  Преобразование не ANSI имен в ANSI (Например: для имен из системы в 8.3 стиле DOS
    ' объявляем функцию API, которая преобразует длинные имена файлов в
    ' стиль Dos 8.3. То есть, если у нас только имена файлов "укладывающиеся" в 
    ' размерность 8.3 символов (без пробелов в любом месте), из бут-дискеты DOS 
    ' прочитать мы их сможем, а если длинные с пробелами - то нет, и для обхода 
    ' этой проблемы применяется функция ниже, которая создает выходную клон-строку
    ' с ANSI-добными именами файлов, читаемых Всеми доступными оси средствами
    Private Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" (ByVal lpszLongPath As String, _
        ByVal lpszShortPath As String, ByVal cchBuffer As Integer) As Integer

    ''' <summary>
    ''' Returns the handle of the window with keyboard focus on the calling thread's message queue.
    ''' </summary>
    <DllImport("User32.DLL", EntryPoint:="GetFocus")>
    Public Shared Function GetFocus() As IntPtr
    End Function

    <DllImport("User32.DLL", EntryPoint:="SetFocus")>
    Public Shared Function SetFocus(ByVal hwnd As IntPtr) As IntPtr
    End Function


    ''' <summary>
    ''' Преобразование не ANSI имен в ANSI (Например: для имен из системы в 8.3 стиле DOS
    ''' </summary>
    ''' <param name="longPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDosPath(ByVal longPath As String) As String

        Dim DosPath As String
        Dim mLen As Integer
        Dim mString As String

        ' Nothing or an empty path is handed back as it came, without calling the API.
        If longPath Is Nothing OrElse _
        longPath = "" Then
            Return longPath
        End If

        ' One extra character is for the terminating null. For example, "C:\Program Files" (16
        ' characters) gives a buffer of 17 nulls.
        mLen = longPath.Length + 1
        mString = New String(ControlChars.NullChar, mLen)

        Try

            ' The API writes the short name into the null-filled mString. The text is then cut at
            ' the first null by StripPath.
            GetShortPathName(longPath, mString, mLen)
            DosPath = StripPath(mString)

            ' If nothing was written, the buffer still starts with a null and StripPath yields "".
            ' The long path is then used instead.
            If DosPath = "" Then
                DosPath = longPath
            End If

        Catch ex As Exception
            ' сюда сообщение об ошибке
            Throw New Exception("Ошибка в Helper.GetDosPath (Преобразование длинного пути в Dos 8.3)" + vbCrLf + _
                                      "данные в момент ошибки" + vbCrLf + _
                                      "longPath( Длинный поный путь ) = " & longPath.ToString + vbCrLf + _
                                      Logger.FixIt.ErrorDetails(ex))
        End Try

        ' This is either the short form or the unchanged long path.
        Return DosPath

    End Function

    ''' <summary>
    ''' Keeps only the text before the first null. Everything after it is unused buffer space.
    ''' </summary>
    Private Function StripPath(ByVal mString As String) As String

        Dim iPos As Integer

        'find the occurrence of the first character with an ASCII 
        'value of 0
        iPos = mString.IndexOf(ControlChars.NullChar)
        ' delete everything after the found character because
        'everything is returned in the buffer
        StripPath = mString.Remove(iPos, mString.Length - iPos)

    End Function

#End Region

#Region "Копирование прав доступа"
    ' Верно Q249651
    ' --- Верно Q146293

    ''' <summary>
    ''' Получение точных прав доступны от папки или файла
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum SecurityInformation As Integer
        ''' <summary>
        ''' The values are Windows SECURITY_INFORMATION bit flags, so members combine with Or.
        ''' </summary>
        Owner = 1
        Group = 2
        DACL = 4
        SACL = 8
        ''' <summary>
        ''' &amp;H80000000 is the sign bit of an Integer, so this member is negative.
        ''' </summary>
        ProtectedDACL = &H80000000
        ProtectedSACL = &H40000000
        UnprotectedDACL = &H20000000
        UnprotectedSACL = &H10000000
    End Enum

    ''' <summary>
    ''' The path is passed as a Unicode string, pinned by the marshaler for the call only. The ByRef
    ''' Byte passes the address of the first element of the descriptor array.
    ''' </summary>
    Public Declare Unicode Function SetFileSecurityW Lib "advapi32.dll" (ByVal lpFileName As String, ByVal SecurityInformation As Integer, ByRef pSecurityDescriptor As Byte) As Integer
    Public Declare Unicode Function GetFileSecurityW Lib "advapi32.dll" (ByVal lpFileName As String, ByVal RequestedInformation As Integer, ByRef pSecurityDescriptor As Byte, ByVal nLength As Integer, ByRef lpnLengthNeeded As Integer) As Integer
    Private Declare Function GetVersion Lib "kernel32" () As Integer
    '
    Private Const ERROR_PRIVILEGE_NOT_HELD As Integer = 1314
    ''' <summary>
    ''' GetLastError returns this code when the descriptor buffer is too small. The size-probing
    ''' call below depends on it.
    ''' </summary>
    Private Const ERROR_INSUFFICIENT_BUFFER As Integer = 122
    Private Const ERROR_FILE_NOT_FOUND As Integer = 2
    Private Const ERROR_PATH_NOT_FOUND As Integer = 3
    Private Const ERROR_INVALID_ACCESS As Integer = 12
    Private Const ERROR_INVALID_DRIVE As Integer = 15
    Private Const ERROR_INVALID_PARAMETER As Integer = 87
    Private Const ERROR_INVALID_NAME As Integer = 123
    Private Const ERROR_UNKNOWN_REVISION As Integer = 1305
    '
    Private Const OWNER_SECURITY_INFORMATION As Integer = 1
    Private Const GROUP_SECURITY_INFORMATION As Integer = 2
    Private Const DACL_SECURITY_INFORMATION As Integer = 4
    Private Const SACL_SECURITY_INFORMATION As Integer = 8

    ''' <summary>
    ''' Копирование прав доступа от одного файла или папки к другому
    ''' </summary>
    ''' <param name="sourceFile"></param>
    ''' <param name="destFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyFilePerms(ByVal sourceFile As String, ByVal destFile As String) As Boolean

        Dim nLengthNeeded As Integer

        ' File.Exists is false for folders, so a folder as the source returns False. destFile is
        ' not checked to exist.
        If sourceFile Is Nothing OrElse destFile Is Nothing OrElse _
        sourceFile = "" OrElse destFile = "" OrElse Not System.IO.File.Exists(sourceFile) Then Return False

        Try

            If GetVersion() < &H80000000 Then

                '   NT4 and below have no security to copy
                Return True

            End If

            Dim SecInfo As SecurityInformation
            Dim mSecurity As Byte()
            ' Only owner, group and DACL are requested. The SACL is left out.
            SecInfo = CType(DACL_SECURITY_INFORMATION Or GROUP_SECURITY_INFORMATION Or OWNER_SECURITY_INFORMATION, SecurityInformation)

            ' The first call passes length 0 only to learn the size. The code continues only if
            ' the call fails with ERROR_INSUFFICIENT_BUFFER.
            If GetFileSecurityW(sourceFile, CInt(SecInfo), 0, 0, nLengthNeeded) = 0 And
            Err.LastDllError = ERROR_INSUFFICIENT_BUFFER Then

                ' Sized exactly to the reported length. For example, 120 gives indices 0 to 119.
                ReDim mSecurity(0 To nLengthNeeded - 1)

                Try
                    ' There are security attributes, so get them
                    If GetFileSecurityW(sourceFile, CInt(SecInfo), mSecurity(0),
                                        nLengthNeeded, nLengthNeeded) = 0 Then

                        Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())

                    End If

                Catch ex As Exception

                    Throw New Exception()

                End Try
                Return SetFileSecurityW(destFile, CInt(SecInfo), mSecurity(0)) <> 0

            End If

        Catch ex As Exception

            ' Any exception, including ones raised after the API calls, ends in False and is not
            ' passed on.
            Return False

        End Try

    End Function
#End Region

#Region "   GetObjectInMemory"

    ''' <summary>
    ''' Получит указатель объекта в памити
    ''' <ReturnValue>указатель</ReturnValue>
    ''' </summary>
    ''' <param name="obj">Объект, для которго требуется найти указатель</param>
    ''' <returns>Указатель</returns>
    Public Function StrPtr(ByVal obj As Object) As IntPtr

        ' Проверка начальных данных 
        If obj Is Nothing Then Return 0

        Dim ptr As IntPtr
        Try
            ' Pinning keeps obj from moving so the address stays valid for the caller. The address
            ' is kept whole as an IntPtr, so it also holds in a 64-bit process.
            ptr = Runtime.InteropServices.GCHandle.Alloc(obj, Runtime.InteropServices.GCHandleType.Pinned).AddrOfPinnedObject

        Catch ex As Exception
            ' The method name is read by reflection so the message names StrPtr without a literal.
            Dim TheMethod As String = System.Reflection.MethodBase.GetCurrentMethod.Name()
            Throw New Exception(Strings.ErrorIn + TheMethod + " " + Strings.TTStrPtr + vbCrLf + _
                                      Strings.ErrorDetails + _
                                      "obj( Объект, для которго требуется найти указательDescription_missing ) = " & obj.ToString + vbCrLf + _
                                      Logger.FixIt.ErrorDetails(ex))

        End Try


        ' This stays 0 when obj is Nothing.
        Return ptr

    End Function

#End Region

End Class
End Namespace
