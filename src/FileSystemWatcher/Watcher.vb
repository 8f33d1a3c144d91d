Imports System.IO

Namespace FileSystemWatcher
  ''' <summary>
  ''' Wraps one FileSystemWatcher and reports every change, rename and error as one text line
  ''' through FolderFileChanged.
  ''' </summary>
  Public Class Watcher
    Private myWatcher As New System.IO.FileSystemWatcher

    Public Event FolderFileChanged(ByVal sMessage As String)

    ''' <summary>
    ''' Returns True once watching has started. When the folder does not exist nothing is set up and
    ''' the function ends without Return, so the result is False.
    ''' </summary>
    Public Function StartWatcher(ByVal FolderPath As String, ByVal chkSubFolders As Boolean, ByVal chkAttributes As Boolean, _
                                      ByVal chkCreationTime As Boolean, ByVal chkDirectoryName As Boolean, ByVal chkFileName As Boolean, ByVal chkLastAccess As Boolean, _
                                      ByVal chkLastWrite As Boolean, ByVal chkSecurity As Boolean, ByVal chkSize As Boolean, Optional ByVal filter As String = "*.*") As Boolean
      ' Если папка-источник существует
      If System.IO.Directory.Exists(FolderPath) Then
        Try
          ' Настраиваем мою файловую систему
          With myWatcher
            .IncludeSubdirectories = chkSubFolders
            .Path = FolderPath
            .Filter = filter
            ' Starts from an empty set so that only the checked kinds are combined below.
            ' Attributes can assign instead of Or because it is the first.
            .NotifyFilter = Nothing
            ' Определяем и включаем в обзор изменение атрибутов файлов
            If chkAttributes Then .NotifyFilter = NotifyFilters.Attributes
            ' Определяем и включаем в обзор время создания файла
            If chkCreationTime Then .NotifyFilter = NotifyFilters.CreationTime Or .NotifyFilter
            ' Определяем и включаем в обзор изменение имени директории
            If chkDirectoryName Then .NotifyFilter = NotifyFilters.DirectoryName Or .NotifyFilter
            ' Определяем и включаем в обзор изменение имени файла
            If chkFileName Then .NotifyFilter = NotifyFilters.FileName Or .NotifyFilter
            ' Определяем и включаем в обзор время последнего использования файла
            If chkLastAccess Then .NotifyFilter = NotifyFilters.LastAccess Or .NotifyFilter
            ' Определяем и включаем в обзор время последней записи в файл
            If chkLastWrite Then .NotifyFilter = NotifyFilters.LastWrite Or .NotifyFilter
            ' Определяем и включаем в обзор время изменения прав в файле
            If chkSecurity Then .NotifyFilter = NotifyFilters.Security Or .NotifyFilter
            ' Определяем и включаем в обзор измения в размере файла
            If chkSize Then .NotifyFilter = NotifyFilters.Size Or .NotifyFilter
          End With

          ' Добавляем обработчик события изменения, создания, удаления файла
          ' Добавляем обработчик события переименования файла
          ' Добавляем обработчик события ошибки файловой системы
          ' Включаем генерацию событий
          With myWatcher
            ' Handlers from an earlier call on the same instance are detached first, so a second
            ' call does not report each change twice.
            RemoveHandler .Changed, AddressOf Me.FileChanged
            RemoveHandler .Created, AddressOf Me.FileChanged
            RemoveHandler .Deleted, AddressOf Me.FileChanged
            RemoveHandler .Error, AddressOf Me.FileError
            RemoveHandler .Renamed, AddressOf Me.FileRenamed
            AddHandler .Changed, AddressOf Me.FileChanged
            AddHandler .Created, AddressOf Me.FileChanged
            AddHandler .Deleted, AddressOf Me.FileChanged
            AddHandler .Error, AddressOf Me.FileError
            AddHandler .Renamed, AddressOf Me.FileRenamed
            ' Raising is switched on only after all handlers are attached, so no event is raised
            ' before it can be handled.
            .EnableRaisingEvents = True
          End With

          Return True
        Catch ex As Exception
          ' The caller gets a plain Exception whose text comes from the original. The original is
          ' not kept as InnerException.
          Throw New Exception(Logger.FixIt.ErrorDetails(ex))
        Finally
        End Try
      End If
    End Function

    ''' <summary>
    ''' Raising is switched off before Dispose, so no handler runs while the watcher is being
    ''' released.
    ''' </summary>
    Public Sub StopWatcher()
      ' Здесь всё понятно
      myWatcher.EnableRaisingEvents = False
      myWatcher.Dispose()
    End Sub

    ' отличный метод для мерцания файла, пока закрыт файлам можно двигать
    Public Function MoveSafeFile(ByVal sourceFileName As String, ByVal destinationFileName As String) As Boolean
      ' Moves by copying, emptying the source, then deleting it. FileShare.None makes the open
      ' fail while another process holds the file. Returns False for an empty source or on a
      ' SystemException.
      Dim stream As FileStream = Nothing

      Try
        stream = New FileStream(sourceFileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        ' An empty source is not copied. Finally then deletes it because its size is 0.
        If stream.Length = 0 Then Return False
        If IO.FilesAndDir.WriteStreamToFile(stream, destinationFileName) <> "" Then Return False

        ' Truncating only after the copy lets Finally delete the source. If the copy throws or
        ' reports a failure, the source keeps its content and stays in place.
        stream.SetLength(0)
        stream.Close()
        Return True
      Catch ex As SystemException
        Return False
      Finally
        If stream IsNot Nothing Then stream.Close()
        If System.IO.File.Exists(sourceFileName) Then
          If IO.FilesAndDir.GetFileSize(sourceFileName) = 0 Then
            System.IO.File.Delete(sourceFileName)
          End If
        End If
      End Try
    End Function

    ''' <summary>
    ''' Tries once and returns MoveSafeFile's result. On an exception it waits 0 to 500 ms and
    ''' returns the result of one more try, or False when the source is gone.
    ''' </summary>
    Public Shared Function MoveSafeFileRepeat(ByVal fileName As String, ByVal destinationFileName As String) As Boolean
      Dim m As New Watcher
      Try
        Try
          Return m.MoveSafeFile(fileName, destinationFileName)
        Catch ex As Exception
          ' Rnd is in [0, 1), so Int(501 * Rnd()) is 0 to 500; for example 0.999 gives 500.
          Dim delay As Integer = Int(501 * Rnd() + 0)
          System.Threading.Thread.Sleep(delay)
          If Not System.IO.File.Exists(fileName) Then
            Exit Try
          End If
          Return m.MoveSafeFile(fileName, destinationFileName)
        End Try
      Catch ex As Exception
        Throw New Exception("Ошибка в MoveSafeFile (Безопасное перемещение файла.)" & vbCrLf & _
          "данные в момент ошибки" & vbCrLf & _
          "fileName(Полный путь файла) = " & fileName.ToString & vbCrLf & _
          "destinationFileName(Полный путь куда переместить) = " & destinationFileName.ToString & vbCrLf & vbCrLf & vbCrLf & _
          Logger.FixIt.ErrorDetails(ex))
      Finally
        m = Nothing
      End Try
    End Function

    ''' <summary>
    ''' Message format: "Created: |&lt;full path&gt;|&lt;date time&gt;:&lt;milliseconds&gt;".
    ''' </summary>
    Private Sub FileChanged(ByVal source As Object, ByVal e As FileSystemEventArgs)
      ' Если переименовали, изменили в размере, удалили, создали файл
      Dim sMessage As String = ""
      Try
        Select Case e.ChangeType
          Case WatcherChangeTypes.Changed
            sMessage = "Changed: |"
          Case WatcherChangeTypes.Created
            sMessage = "Created: |"
          Case WatcherChangeTypes.Deleted
            sMessage = "Deleted: |"
        End Select
        ' Определяем информацию о файле
        sMessage = sMessage + e.FullPath.ToString + "|" + Date.Now.ToString + ":" & Date.Now.Millisecond
        ' То, что будем слать через событие
        RaiseEvent FolderFileChanged(sMessage)
      Catch ex As Exception
        ' Errors go out through the same event with no kind prefix, so subscribers can tell them
        ' apart only by their text.
        RaiseEvent FolderFileChanged(Logger.FixIt.ErrorDetails(ex))
      End Try
    End Sub

    ''' <summary>
    ''' Format: "Renamed: |&lt;new full path&gt;//OldName=&lt;old name&gt;|&lt;date
    ''' time&gt;:&lt;ms&gt;". The old name is not a full path.
    ''' </summary>
    Private Sub FileRenamed(ByVal source As Object, ByVal e As RenamedEventArgs)
      ' Если переименовали файл
      Dim sMessage As String = ""
      Try
        ' Определяем информацию о пере(именовании) файла
        sMessage = sMessage + "Renamed: |" + e.FullPath.ToString + "//OldName=" + e.OldName + "|" + Date.Now.ToString + ":" & Date.Now.Millisecond
        ' То, что будем слать через событие
        RaiseEvent FolderFileChanged(sMessage)
      Catch ex As Exception
        RaiseEvent FolderFileChanged(Logger.FixIt.ErrorDetails(ex))
        ' After being reported, the exception is thrown again and leaves the FileSystemWatcher
        ' callback.
        Throw New Exception(Logger.FixIt.ErrorDetails(ex))
      End Try
    End Sub

    ''' <summary>
    ''' Error is raised, for example, when the watcher's internal buffer overflows and changes are
    ''' lost.
    ''' </summary>
    Private Sub FileError(ByVal source As Object, ByVal e As ErrorEventArgs)
      ' Если произошла ошибка в файловой системе
      Try
        Dim sMessage As String
        Try
          ' Определяем, то, что будем отправлять в событии
          sMessage = e.GetException.Message + "|" + Date.Now.ToString
          RaiseEvent FolderFileChanged(sMessage)
        Catch ex As Exception
          RaiseEvent FolderFileChanged(Logger.FixIt.ErrorDetails(ex))
          Throw New Exception(Logger.FixIt.ErrorDetails(ex))
        End Try
      Finally
      End Try
    End Sub
  End Class
End Namespace
