' Wraps Microsoft.Win32 registry access in functions that take a root key and a subkey path. Each
' one opens that subkey, acts on it and closes it, then reports success as a Boolean instead of
' throwing. The read-only properties hand out the standard root hives to pass as ParentKey.
Imports System
Imports Microsoft.Win32

Public Class RegistryHelper

    Public ReadOnly Property HKeyLocalMachine() As RegistryKey
        Get
            Return Registry.LocalMachine
        End Get
    End Property
    Public ReadOnly Property HkeyClassesRoot() As RegistryKey
        Get
            Return Registry.ClassesRoot
        End Get
    End Property
    Public ReadOnly Property HKeyCurrentUser() As RegistryKey
        Get
            Return Registry.CurrentUser
        End Get
    End Property
    Public ReadOnly Property HKeyUsers() As RegistryKey
        Get
            Return Registry.Users
        End Get
    End Property
    Public ReadOnly Property HKeyCurrentConfig() As RegistryKey
        Get
            Return Registry.CurrentConfig
        End Get
    End Property
    Public ReadOnly Property HKeyDynData() As RegistryKey
        Get
            Return Registry.DynData
        End Get
    End Property

    ''' <summary>
    ''' Opens the subkey writable and creates it when absent, then sets the value with its registry
    ''' kind inferred from Value's runtime type. Any exception, such as denied access, yields False,
    ''' and the key is closed in Finally either way.
    ''' </summary>
    Public Function WriteValue(ByVal ParentKey As RegistryKey, ByVal SubKey As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        Dim CurrentKey As RegistryKey = Nothing
        Try
            CurrentKey = ParentKey.OpenSubKey(SubKey, True)

            If CurrentKey Is Nothing Then
                CurrentKey = ParentKey.CreateSubKey(SubKey)
            End If

            CurrentKey.SetValue(ValueName, Value)
            WriteValue = True
        Catch ex As Exception
            WriteValue = False
        Finally
            If CurrentKey IsNot Nothing Then CurrentKey.Close()
        End Try
    End Function

    Public Function ReadValue(ByVal ParentKey As RegistryKey, ByVal SubKey As String, ByVal ValueName As String, ByRef Value As Object) As Boolean
        Dim CurrentKey As RegistryKey = Nothing
        Try
            ' A missing subkey is turned into an exception only so that it reaches the Catch and
            ' returns False, leaving Value unchanged.
            CurrentKey = ParentKey.OpenSubKey(SubKey)
            If CurrentKey Is Nothing Then
                Throw New System.Exception("La Key del registro no existe")
            End If
            ' GetValue returns Nothing for an absent value name without throwing. True therefore
            ' only means the subkey opened, so callers should still check Value for Nothing.
            Value = CurrentKey.GetValue(ValueName)
            ReadValue = True
        Catch ex As Exception
            ReadValue = False
        Finally
            If CurrentKey IsNot Nothing Then CurrentKey.Close()
        End Try
    End Function

    Public Function DeleteValue(ByVal ParentKey As RegistryKey, ByVal SubKey As String, ByVal ValueName As String) As Boolean
        Dim CurrentKey As RegistryKey = Nothing
        Try
            CurrentKey = ParentKey.OpenSubKey(SubKey, True)
            If Not CurrentKey Is Nothing Then
                ' This overload throws when the value name does not exist, and the Catch turns
                ' that into False.
                CurrentKey.DeleteValue(ValueName)
                DeleteValue = True
            Else
                DeleteValue = False
            End If
        Catch ex As Exception
            DeleteValue = False
        Finally
            If CurrentKey IsNot Nothing Then CurrentKey.Close()
        End Try
    End Function

    Public Function DeleteSubKey(ByVal ParentKey As RegistryKey, ByVal SubKey As String) As Boolean
        Try
            ' False tells DeleteSubKey not to throw for a missing subkey, so deleting one that
            ' does not exist still returns True. A subkey that has children of its own throws,
            ' which returns False.
            ParentKey.DeleteSubKey(SubKey, False)
            DeleteSubKey = True
        Catch ex As Exception
            DeleteSubKey = False
        End Try
    End Function

    Public Function CreateSubKey(ByVal ParentKey As RegistryKey, ByVal SubKey As String) As Boolean
        Try
            ' CreateSubKey opens an existing subkey or creates the whole path. The returned handle
            ' is closed at once because only the side effect is wanted.
            ParentKey.CreateSubKey(SubKey).Close()
            CreateSubKey = True
        Catch ex As Exception
            CreateSubKey = False
        End Try
    End Function

    Public Function GetAllSubKeys(ByVal ParentKey As RegistryKey, ByVal SubKey As String, ByRef strSubKeys() As String) As Boolean
        Dim CurrentKey As RegistryKey = Nothing
        Try
            CurrentKey = ParentKey.OpenSubKey(SubKey)
            If Not CurrentKey Is Nothing Then
                ' Only the names of direct children are returned. strSubKeys is left untouched
                ' whenever the result is False.
                strSubKeys = CurrentKey.GetSubKeyNames()
                GetAllSubKeys = True
            Else
                GetAllSubKeys = False
            End If
        Catch ex As Exception
            GetAllSubKeys = False
        Finally
            If CurrentKey IsNot Nothing Then CurrentKey.Close()
        End Try
    End Function
End Class
