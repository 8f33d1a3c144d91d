' Launches, waits for and ends external processes, and registers a file extension with its opening
' application in the registry. Most members are shared and stand alone: each either builds a
' ProcessStartInfo or looks processes up by name, then waits, closes windows or kills. The one
' piece of instance state is the process field. StartAppAndWait fills it and the parameterless
' KillProcess reads it, so both must be called on the same object and in that order. Many methods
' rethrow failures as new exceptions whose message lists the arguments, followed by
' FixIt.ErrorDetails of the original.
Imports System.Diagnostics
Imports System.CodeDom
Imports System.IO
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports SysaLix.Common.Logger
Imports System.Runtime.InteropServices
Namespace Shell
    Public Class Utils
        ''' <summary>
        ''' Holds the process most recently started by StartAppAndWait on this instance; each call
        ''' replaces it, so only the latest launch can be killed.
        ''' </summary>
        Private p As Process
        Public Function KillProcess() As Boolean
            ' This does nothing unless StartAppAndWait has run on this same instance,
            ' Process.Start returned a process and that process is still running.
            If p IsNot Nothing AndAlso Not p.HasExited Then
                ' Kill ends the process at once without letting it close its windows; when the
                ' condition fails, the function falls through and returns the default False.
                p.Kill()
                Return True
            End If
        End Function
        ''' <summary>
        ''' Runs the program named in the start info and blocks until it exits; because the shell
        ''' resolves the program name, the shell must be able to find it, for example on the search
        ''' path.
        ''' </summary>
        Public Shared Function CompressFiles(ByVal options As String, ByVal compressFile As String, ByVal listFile As String, ByVal files As String) As String
            Dim psi As New ProcessStartInfo("Wzzip.exe")
            Dim result As String = ""
            Dim newP As Process = Nothing
            With psi
                ' Only the archive and file arguments are wrapped in quotes; for options "-a",
                ' compressFile "C:\out.zip", listFile "@l.txt" and files "*.log" the line becomes:
                ' -a "C:\out.zip" @l.txt "*.log".
                .Arguments = options + " """ + compressFile + """ " + listFile + " """ + files + """"
                .UseShellExecute = True
                .WindowStyle = ProcessWindowStyle.Hidden
                .RedirectStandardOutput = False
            End With

            Try
                newP = Process.Start(psi)
                ' Output is read only when redirection is on; with the setting above, the returned
                ' string stays empty.
                If psi.RedirectStandardOutput Then result = newP.StandardOutput.ReadToEnd
                newP.WaitForExit()

            Catch ex As Exception
                Throw ex
            Finally
                ' Close releases this object's hold on the process without ending it, and it runs
                ' on both the normal and the exception path.
                If Not IsNothing(newP) Then
                    newP.Close()
                End If

            End Try
            Return result

        End Function


        ''' Summary
        ''' Отслеживает, чтобы приложение было закрыто
        ''' Summary
        Public Shared Function RunAppWait(ByVal fileName As String, ByVal arguments As String, ByVal windowStyle As Constants.WindowStyle, Optional ByVal wait As Boolean = True) As Integer
            ' Starts a program and, when wait is True, blocks until it ends and returns its exit
            ' code; when wait is False, it returns 0 right after launch, so 0 then says nothing
            ' about success.
            Dim psi As New ProcessStartInfo
            Try
                psi.FileName = fileName
                psi.Arguments = arguments
                psi.WindowStyle = windowStyle
                ' If Process.Start returns Nothing and wait is True, the WaitForExit call throws,
                ' and the catch below wraps that error with the arguments.
                Dim newP As Process = Process.Start(psi)
                If wait Then
                    newP.WaitForExit()
                    Return newP.ExitCode
                End If
                Return 0
            Catch ex As Exception
                Throw New Exception("Ошибка в Utils.RunAppWait (Ждем окончание процесса, который запустили)" + vbCrLf + "данные в момент ошибки" + vbCrLf + _
                                    "fileName(Запускаемый файл, окончание которого ждем) = " + fileName.ToString + vbCrLf + _
                                    "arguments(Параметры для запускаемого файла) = " + arguments.ToString + vbCrLf + _
                                    "WindowStyle(Как представлять окно запускаемого приложенияЗапускаемый файл, окончание которого ждем) = " + windowStyle.ToString + vbCrLf + _
                                    "Wait(Ждать, не ждать окончания процесса) = " + wait.ToString + vbCrLf + vbCrLf + _
                                    FixIt.ErrorDetails(ex))
            End Try

        End Function
        ''' <summary>
        ''' Unlike RunAppWait, this keeps the started process in the field so KillProcess can end it
        ''' later, and it returns a success flag rather than an exit code.
        ''' </summary>
        Public Function StartAppAndWait(ByVal fileName As String, ByVal arguments As String, ByVal windowStyle As Constants.WindowStyle, Optional ByVal isWait As Boolean = True) As Boolean

            Dim psi As New ProcessStartInfo
            Try
                psi.FileName = fileName
                psi.Arguments = arguments
                psi.WindowStyle = windowStyle
                p = Process.Start(psi)
                If p Is Nothing Then
                    Wrapper.ShowError(Errors.StartAppAndWait_1 + vbCrLf + _
                                     "Error in Utils.StartAppAndWait " + vbCrLf + _
                                     "details: " + vbCrLf + _
                                     "fileName = " + fileName.ToString + vbCrLf + _
                                     "arguments = " + arguments.ToString + vbCrLf + _
                                     "WindowStyle = " + windowStyle.ToString + vbCrLf + _
                                     "isWait = " + isWait.ToString, Constants.MessageType.Errors, True, False, True)

                    ' Leaving here returns the default False after the error has been shown
                    ' through Wrapper.ShowError, instead of throwing.
                    Exit Function
                End If
                If isWait AndAlso p IsNot Nothing Then
                    p.WaitForExit()
                End If
                ' True means the process started and, when isWait was set, has also exited.
                Return True
            Catch ex As Exception
                Throw New Exception("Ошибка в Utils.StartAppAndWait (Ждем окончание процесса, который запустили)" + vbCrLf + "данные в момент ошибки" + vbCrLf + _
                                    "fileName(Запускаемый файл, окончание которого ждем) = " + fileName.ToString + vbCrLf + _
                                    "arguments(Параметры для запускаемого файла) = " + arguments.ToString + vbCrLf + _
                                    "WindowStyle(Как представлять окно запускаемого приложенияЗапускаемый файл, окончание которого ждем) = " + windowStyle.ToString + vbCrLf + _
                                    "isWait(Ждать, не ждать окончания процесса) = " + isWait.ToString + vbCrLf + vbCrLf + _
                                    FixIt.ErrorDetails(ex))
            End Try

        End Function
        ''' Summary
        ''' Отслеживает, чтобы приложение было закрыто
        ''' Summary
        Public Shared Sub RunAppWaitTimeOut(ByVal fileName As String, ByVal arguments As String, ByVal timeOut As Integer)
            ' The timeout is in milliseconds and is passed straight to WaitForExit.
            Dim psi As New ProcessStartInfo()
            psi.FileName = fileName
            psi.Arguments = arguments
            Dim newP As Process = Process.Start(psi)
            ' Process.Start returns Nothing when the shell hands the file to an already running
            ' application; there is then no process to wait for.
            If newP Is Nothing Then Exit Sub
            ' Waits up to timeOut milliseconds; -1 waits without limit.
            newP.WaitForExit(timeOut)
            If Not newP.HasExited Then
                ' Debug.WriteLine is compiled only into debug builds, so this trace is absent from
                ' release builds.
                Debug.WriteLine(newP.Responding)
                ' A responsive process is asked to close through its main window, and the method
                ' returns without waiting again, so it may still be running afterwards; only a
                ' hung process is killed outright.
                If newP.Responding Then
                    newP.CloseMainWindow()
                Else
                    newP.Kill()
                End If
            End If

        End Sub
        ''' Summary
        ''' Runs an executable file. 
        ''' Parameter : fileName - the name of the executable file (ex: "Notepad.exe" or "C:\Windows\System32\Notepad.exe")
        ''' Parameter : windowStyle - the style of window for the executable file to appear in
        ''' Summary
        Public Shared Function ExecuteFile(ByVal fileName As String, ByVal windowStyle As Constants.WindowStyle) As Boolean
            ' Starting with UseShellExecute set lets fileName be a document as well as a program,
            ' opened by whatever application its extension is associated with.
            Try
                Dim newP As New Process()
                newP.StartInfo.FileName = fileName
                newP.StartInfo.UseShellExecute = True
                newP.StartInfo.RedirectStandardOutput = False
                newP.StartInfo.WindowStyle = windowStyle
                newP.Start()
                Return True
            Catch ex As Exception
                ' Any launch failure surfaces as a SystemException carrying only the original
                ' message, so the caller never sees False from this function.
                Throw New System.SystemException("Error in ExecuteFile" + vbCrLf + _
                "Please verify that the filename is correct, and that you have read permissions for the desired directory." + vbCrLf + vbCrLf + _
                "Exception: " + ex.Message)
            Finally

            End Try

        End Function
        ''' <summary>
        ''' Отрывается Microsoft Office Word и отображаает данные, переданные в ней
        ''' </summary>
        ''' <param name="arguments"></param>
        ''' <remarks></remarks>
        Public Shared Sub ShowInWord(ByVal arguments As String)
            Try
                ' Starts Word without waiting for it; arguments go to the command line as given,
                ' so a file path containing spaces must arrive already quoted.
                Dim psi As New ProcessStartInfo()
                psi.FileName = "winword.exe"
                psi.Arguments = arguments
                psi.UseShellExecute = True
                Process.Start(psi)
            Catch ex As Exception
                Throw New Exception(FixIt.ErrorDetails(ex))
            Finally

            End Try
        End Sub
        ''' <summary>
        ''' Отрывается Notepad и отображаает данные, переданные в ней
        ''' </summary>
        ''' <param name="arguments"></param>
        ''' <remarks></remarks>
        Public Shared Sub ShowInNotepad(ByVal arguments As String)
            Try
                ' Same fire-and-forget launch as ShowInWord but with Notepad, and the same quoting
                ' rule for paths applies.
                Dim psi As New ProcessStartInfo()
                psi.FileName = "notepad.exe"
                psi.Arguments = arguments
                psi.UseShellExecute = True
                Process.Start(psi)
            Catch ex As Exception
                Throw New Exception(FixIt.ErrorDetails(ex))
            Finally

            End Try
        End Sub
        ''' Summary
        ''' Отслеживаем все процессы и закрываем программу, если процесс был найден
        ''' а запущен, не важно как, из Диспетчера задач, Командной строки. из приложения
        ''' Мы передаем имя программы (Какое имя мы видим в Диспетчере задач) + Заголовок окна, чтобы точно
        ''' определить, то самое приложение, нужно ли нам его убить
        ''' Summary nameProcess
        ''' Summary param mainWindowTitle: Заголовок главного окна
        ''' Summary param waitBeforeKill: Указывает сколько ждать, прежде чем убивать окно программы
        ''' Summary param isKill: Если TRUE - закрываем программу
        ''' Summary Return : Если мы запросили закрыть процесс без закрытия, то нужно вернуть была программа запущена ИЛИ нет. Если Тrue - запущена
        ''' Summary
        Public Shared Function KillProcess(ByVal nameProcess As String, ByVal mainWindowTitle As String, ByVal waitBeforeKill As Integer, ByVal isKill As Boolean) As Boolean
            ' Looks for a process by program name and exact main window title. With isKill False,
            ' it only reports whether one exists. With isKill True, it asks that window to close
            ' and, after waitBeforeKill milliseconds, kills the process if it is still alive.
            Try
                ' GetProcessesByName takes the name without path or extension, e.g. "notepad"
                ' rather than "notepad.exe"; no match gives an empty array, and the function
                ' returns False.
                Dim arrP() As Process = Process.GetProcessesByName(nameProcess)
                For Each p As Process In arrP
                    Console.WriteLine(p.MainWindowTitle)
                    ' Only the first process whose title matches is handled; every branch returns
                    ' on it, so other instances with the same title are left alone.
                    If p.MainWindowTitle = mainWindowTitle Then
                        If Not isKill Then
                            Return True
                        Else
                            p.CloseMainWindow()
                            p.WaitForExit(waitBeforeKill)
                            ' The force step is skipped for an empty title. Processes without a
                            ' main window report an empty title, so mainWindowTitle "" can match a
                            ' background process, which is then only sent CloseMainWindow and
                            ' never killed here.
                            If Not p.HasExited AndAlso mainWindowTitle <> "" Then
                                p.Kill()
                                Return True
                            End If
                            ' False is returned both when the window closed within the wait and
                            ' when the kill step was skipped, so True in kill mode means only that
                            ' a forced kill happened.
                            Return False
                        End If
                    End If
                Next
                Return False
            Catch ex As Exception
                Throw New Exception("Error in Utils.KillProcess by window title" + vbCrLf + _
                                    "details: " + vbCrLf + _
                                    "nameProcess = " + nameProcess.ToString + vbCrLf + _
                                    "mainWindowTitle = " + mainWindowTitle.ToString + vbCrLf + _
                                    "waitBeforeKill = " + CStr(waitBeforeKill) + vbCrLf + _
                                    "isKill = " + isKill.ToString + vbCrLf + vbCrLf + _
                                    FixIt.ErrorDetails(ex))
            End Try

        End Function
        Public Shared Function KillAllProcess(ByVal nameProcess As String) As Boolean
            Try
                ' Ends every process with this name, regardless of window title.
                Dim arrP() As Process = Process.GetProcessesByName(nameProcess)
                For Each p As Process In arrP
                    Console.WriteLine(p.MainWindowTitle)

                    p.CloseMainWindow()
                    ' Each process gets just 10 milliseconds to react to the close request before
                    ' being killed, so unsaved work is generally lost.
                    p.WaitForExit(10)
                    If Not p.HasExited Then
                        p.Kill()
                    End If
                Next
                ' True is returned whenever the loop completes, including when no process had this
                ' name; an error on any process stops the loop and leaves the later ones
                ' untouched.
                Return True
            Catch ex As Exception
                Throw New Exception("Ошибка в Utils.KillAllProcess (Убить процесс по имени программы и Заголовку главного окна)" + vbCrLf + "данные в момент ошибки" + vbCrLf + _
                                    "nameProcess( Имя программы, как оно появляется Диспетчере задач ) = " + nameProcess.ToString + vbCrLf + vbCrLf + _
                                    FixIt.ErrorDetails(ex))
            End Try

        End Function
        ''' Summary
        ''' Связываем расширение файла с Windows приложением
        ''' Summary
        Public Shared Sub AssociateFile(ByVal FILE_EXTENTION_TO_ASSOCIATE As String, ByVal FILE_EXTENTION_DESCRIPTION As String, ByVal EXE_NAME As String, ByVal EXE_FILE As String, ByVal DEFAULT_OPEN_COMMAND As String, ByVal DEFAULT_ICON As String, ByVal ACTION_NAME As String)
            Try
                ' Builds a ProgID named EXE_NAME plus "_auto_file" under HKEY_CLASSES_ROOT, then
                ' points the extension at it; for EXE_NAME "MyApp" and extension ".abc", the key
                ' ".abc" ends with default value "MyApp_auto_file". Writing under this root
                ' usually needs administrative rights, and a refusal is rethrown with all
                ' arguments listed.
                Dim RegKey As Microsoft.Win32.RegistryKey

                'create the main key under Classes
                RegKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(EXE_NAME + "_auto_file\")
                ' Passing "" as the value name sets the key's default value, which the shell shows
                ' as the file type description.
                RegKey.SetValue("", FILE_EXTENTION_DESCRIPTION)
                RegKey.SetValue("EditFlags", 0)
                RegKey.SetValue("BrowserFlags", 8)

                'set the Icon for this kind of files
                RegKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(EXE_NAME + "_auto_file\DefaultIcon\")
                RegKey.SetValue("", DEFAULT_ICON)

                'and what needs to be done whith it
                RegKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(EXE_NAME + "_auto_file\shell\")
                ' Naming "open" as the default of the shell key makes it the verb used on
                ' double-click.
                RegKey.SetValue("", "open")

                'register the action and what executable must be used to Open the file
                RegKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(EXE_NAME + "_auto_file\shell\open\")
                ' The default value of a verb key is the text shown for that verb in the context
                ' menu.
                RegKey.SetValue("", ACTION_NAME)

                RegKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(EXE_NAME + "_auto_file\shell\open\command\")
                RegKey.SetValue("", DEFAULT_OPEN_COMMAND)

                'register the action and what application must be launched to Open the file using DDE communication 
                RegKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(EXE_NAME + "_auto_file\shell\open\ddeexec\Application\")
                RegKey.SetValue("", EXE_NAME)

                RegKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(EXE_NAME + "_auto_file\shell\open\ddeexec\Topic\")
                RegKey.SetValue("", "system")

                'register the application
                RegKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("Applications\" + EXE_FILE + "\shell\open\command\")
                RegKey.SetValue("", DEFAULT_OPEN_COMMAND)

                'and last make the file extension register itself as the main key
                RegKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(FILE_EXTENTION_TO_ASSOCIATE)
                ' This mapping is written last, so the extension refers to the ProgID only once
                ' all its subkeys exist. CreateSubKey opens an existing key, so re-running
                ' overwrites the values rather than failing.
                RegKey.SetValue("", EXE_NAME + "_auto_file")
            Catch ex As Exception
                Throw New Exception("" & vbCrLf & _
                                    "Ошибка в Utils.AssociateFile (Связать расширение файла с приложением)" & vbCrLf & _
                                    "данные в момент ошибки" & vbCrLf & _
                                    "FILE_EXTENTION_TO_ASSOCIATE( Расширение файла ) = " & FILE_EXTENTION_TO_ASSOCIATE.ToString & vbCrLf & _
                                    "FILE_EXTENTION_DESCRIPTION( Описание расширения ) = " & FILE_EXTENTION_DESCRIPTION.ToString & vbCrLf & _
                                    "EXE_NAME( Имя приложения ) = " & EXE_NAME.ToString & vbCrLf & _
                                    "EXE_FILE( Имя файла для обработки расширения ) = " & EXE_FILE.ToString & vbCrLf & _
                                    "DEFAULT_OPEN_COMMAND( Путь к приложению ) = " & DEFAULT_OPEN_COMMAND.ToString & vbCrLf & _
                                    "DEFAULT_ICON( Иконка для расширения ) = " & DEFAULT_ICON.ToString & vbCrLf & _
                                    "ACTION_NAME( Действие для расширения ) = " & ACTION_NAME.ToString & vbCrLf & vbCrLf & vbCrLf & _
                                    FixIt.ErrorDetails(ex))

            End Try
        End Sub
        ''' <summary>
        ''' Returns the native handle of the first process with this name whose main window title
        ''' matches exactly, or zero when none matches.
        ''' </summary>
        Public Shared Function FindProcess(ByVal nameProcess As String, ByVal mainWindowTitle As String) As IntPtr
            Try
                Dim arrP() As Process = Process.GetProcessesByName(nameProcess)

                For Each p As Process In arrP
                    ' Reading Handle opens each listed process, so a process the caller may not
                    ' open raises an exception; that aborts the search and is rethrown below.
                    Console.WriteLine(p.MainWindowTitle + " - " + p.Handle.ToString)
                    If p.MainWindowTitle = mainWindowTitle Then
                        ' This returns the native process handle, not a window handle. The added
                        ' reference keeps the dropped Process object from closing it, so the
                        ' caller owns the handle.
                        p.SafeHandle.DangerousAddRef(True)
                        Return p.Handle
                    End If
                    ' Non-matching processes are closed as the loop goes; the matching one stays
                    ' open for the handle handed back above.
                    p.Close()
                Next
                ' The Integer 0 widens to an IntPtr of zero, which callers should treat as "not
                ' found".
                Return 0
            Catch ex As Exception
                Throw New Exception("Error in Utils.FindProcess by window title" + vbCrLf + _
                                    "details: " + vbCrLf + _
                                    "nameProcess = " + nameProcess.ToString + vbCrLf + _
                                    "mainWindowTitle = " + mainWindowTitle.ToString + vbCrLf + vbCrLf + _
                                    FixIt.ErrorDetails(ex))
            End Try

        End Function


    End Class
End Namespace
