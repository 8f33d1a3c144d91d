Imports System
Imports System.Runtime.InteropServices

Namespace Api
''' <summary>
''' Работа ха API по поиску и работе с дескрипторами окон
''' </summary>
Public Class EnumWnd

    ' Declare the API and requires variables to enumerate
    ' the parent windows.
    Private Delegate Function CallBack(ByVal hwnd As IntPtr, _
        ByVal lParam As Integer) As Boolean
    ''' <summary>
    ''' EnumWindows calls the delegate once per top-level window until it returns False.
    ''' </summary>
    Private Declare Function EnumWindows Lib "User32" _
        (ByVal lpEnumFunc As CallBack, ByVal lParam As Integer) As Integer


    ' Declare the API to get a Windows parent.
    <DllImport("User32.dll", EntryPoint:="GetParent")>
    Public Shared Function GetParent(ByVal hWnd As IntPtr) As IntPtr
    End Function

    ' Used to retrieve the text of a window.
    <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Auto)>
    Public Shared Function SendMessage2(ByVal hWnd As IntPtr, _
    ByVal Msg As Integer, _
    ByVal wParam As Integer, _
    ByVal lParam As String) As Boolean
    End Function

    Private Declare Function URLDownloadToFile Lib "urlmon" Alias "URLDownloadToFileA" (ByVal pCaller As Long, _
        ByVal szURL As String, ByVal szFileName As String, ByVal dwReserved As Long, ByVal lpfnCB As Long) As Long

    ' Used to call custom code.
    Public Event WndH(ByVal hWnd As IntPtr, ByVal message As String)

    ''' <summary>
    ''' An empty caption makes retHndW report every window. Otherwise only windows whose title
    ''' matches exactly are reported.
    ''' </summary>
    Public caption As String
    Public HwndWindow As IntPtr
    Public WindowText As String

    Private Const WM_GETTEXT As Integer = &HD
    Private Const TXT_LEN As Integer = 256
    ''' <summary>
    ''' A buffer of TXT_LEN spaces, reused by every GetWindowText call.
    ''' </summary>
    Private winText As String = String.Empty.PadLeft(TXT_LEN)

    ''' <summary>
    ''' Получаем все виндоуз
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GetWindows()

        ' Get all Windows.
        EnumWindows(AddressOf retHndW, 0)

    End Sub


    ''' <summary>
    ''' Получаем дескриптор окна, которое ищем
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <param name="lParam"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function retHndW(ByVal hwnd As IntPtr, ByVal lParam As Integer) As Boolean

        ' Check if a Handle is requested.
        If caption = "" Then
            ' Handle all windows.
            RaiseEvent WndH(hwnd, GetWindowText(hwnd))
        Else
            ' Handle the specified Window.
            If GetWindowText(hwnd) = caption Then
                RaiseEvent WndH(hwnd, GetWindowText(hwnd))

            End If

        End If

        ' Returning True keeps the enumeration going, so every matching window raises WndH, not
        ' just the first.
        Return True

    End Function

    ''' <summary>
    ''' Получить текст заголовка окна по его дескриптору
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetWindowText(ByVal hwnd As IntPtr) As String

        Try
            ' Get the Window text.
            SendMessage2(hwnd, WM_GETTEXT, TXT_LEN, winText)

            If winText <> "" Then
                ' The title ends at the first null. If there is none, IndexOf gives -1 and
                ' Substring throws, which the Catch turns into "".
                Return winText.Substring(0, winText.IndexOf(ControlChars.NullChar))
            Else
                Return ""
            End If
        Catch

            Return ""

        End Try
    End Function

    ''' <summary>
    ''' Найти окно по заголовку. В противном случае вернуть 0
    ''' </summary>
    ''' <param name="title">Заголовок окна</param>
    ''' <returns></returns>
    ''' <remarks>Работает со всеми окнами, вторго уровня и не только</remarks>
    Public Function FindWindow(ByVal title As String) As IntPtr

        ' Add the WndH Sub to the WndH event, for this search only. A handle from an earlier
        ' search is cleared first.
        AddHandler WndH, AddressOf FindWnds
        HwndWindow = IntPtr.Zero

        ' caption stays set after this call and also affects later GetWindows calls.
        caption = title

        ' Get all Windows. EnumWindows returns only after the last callback.
        GetWindows()
        RemoveHandler WndH, AddressOf FindWnds

        ' Check if the Window was found.
        For i = 0 To 255
            ' Polls up to 256 times at 10 ms each, about 2.56 seconds in all.
            System.Threading.Thread.Sleep(10)

            ' The IntPtr.ToString of a zero handle is "0".
            If HwndWindow.ToString <> "0" Then Return HwndWindow

        Next

    End Function

    ''' <summary>
    ''' When several windows share the title, the last one enumerated wins, since each match
    ''' overwrites HwndWindow.
    ''' </summary>
    Private Sub FindWnds(ByVal hwnd As IntPtr, ByVal message As String)

        ' Set the returned values.
        HwndWindow = hwnd
        WindowText = GetWindowText(hwnd)

    End Sub

End Class
End Namespace
