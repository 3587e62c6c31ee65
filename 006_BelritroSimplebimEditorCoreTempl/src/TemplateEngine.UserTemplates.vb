' Keeps an in-memory dictionary of template info in step with the spreadsheet files in the user
' template folder, and reads template info from XML, spreadsheet and archived spreadsheet files.
' Setting MonitorUserTemplates creates a file watcher whose change, create, delete and rename
' handlers each take one shared lock, then re-read, re-point or remove the entry and raise the
' matching event. GetTemplateInfo picks a reader by template type and stamps an MD5 hash on the
' result; archives are opened, their first spreadsheet entry is loaded as a workbook, and they are
' closed through UserTemplateEngine.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Common.ArchiveModel
Imports Belritro.Simplebim.Editor.Core.Template.Excel
Imports Belritro.Simplebim.Editor.Core.Template.Xml
Imports Infragistics.Documents.Excel
Imports System.IO

Partial Public Class TemplateEngine


#Region "User Templates: Monitoring"

   ''' <summary>
   ''' Records that monitoring was requested; it stays True even when no watcher could be started.
   ''' </summary>
   Private Shared _monitorUserTemplates As Boolean
   ''' <summary>
   ''' Because of WithEvents, assigning a new watcher hooks up the Handles methods below, and
   ''' assigning Nothing unhooks them.
   ''' </summary>
   Friend WithEvents fw As FileSystemWatcher
   ''' <summary>
   ''' Shared lock that serializes the watcher handlers, which run on watcher threads and all change
   ''' Templates.
   ''' </summary>
   Private Shared ReadOnly _templateLock As Object = New Object

   Public Event TemplateChanged As TemplateChangedEventHandler
   Public Event TemplateDeleted As TemplateDeletedEventHandler

   Public WriteOnly Property MonitorUserTemplates As Boolean
      Set(ByVal value As Boolean)
         ' The flag is set first, so a missing or empty folder leaves monitoring requested but
         ' with no watcher.
         If value Then
            _monitorUserTemplates = True

            ' Get user template folder.
            If String.IsNullOrEmpty(UserTemplateFolder) Then
               Return
            End If
            If IO.Directory.Exists(UserTemplateFolder) = False Then
               Return
            End If

            ' Monitor user templates.
            fw = New FileSystemWatcher(UserTemplateFolder, "*.xls*")
            fw.EnableRaisingEvents = True
         Else
            _monitorUserTemplates = False

            fw = Nothing
         End If
      End Set
   End Property

   ''' <summary>
   ''' A saved file is re-read: an existing key is replaced and TemplateChanged raised, and an
   ''' unknown key is added and TemplateAdded raised. The key comes from the file's contents, not
   ''' its path.
   ''' </summary>
   Private Sub fw_Changed(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles fw.Changed
      ' ---------------------------------------------------------------------------
      ' Runs asynchronously on its own thread.
      ' ---------------------------------------------------------------------------
      Application.ReportDebug("User Template Monitor: Changed : " & e.Name)

      Dim info As TemplateInfo

      ' Without the lock, overlapping events could read and write Templates at the same time.
      SyncLock _templateLock
         Try
            If IsExcelFile(e.FullPath) Then
               info = ExcelEngine.GetTemplateInfoFromExcelFile(e.FullPath, False)
               If info IsNot Nothing Then
                  If Templates.ContainsKey(info.Key) Then
                     Templates(info.Key) = info
                     RaiseEvent TemplateChanged(Me, New TemplateChangedEventArgs(info.Key))
                  Else
                     Templates.Add(info.Key, info)
                     RaiseEvent TemplateAdded(Me, New TemplateAddedEventArgs(info.Key))
                  End If
               End If
            End If

         Catch ex As Exception
            Application.ReportWarning("Unable to read template file (changed): " & e.FullPath)
         End Try
      End SyncLock
   End Sub

   Private Sub fw_Created(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles fw.Created
      Application.ReportDebug("User Template Monitor: Created : " & e.Name)

      Dim info As TemplateInfo
      SyncLock _templateLock
         Try
            If IsExcelFile(e.FullPath) Then
               info = ExcelEngine.GetTemplateInfoFromExcelFile(e.FullPath, False)
               If info IsNot Nothing Then
                  ' An existing key is left untouched here; a following Changed event for the same
                  ' file replaces it.
                  If Not Templates.ContainsKey(info.Key) Then
                     Templates.Add(info.Key, info)
                     RaiseEvent TemplateAdded(Me, New TemplateAddedEventArgs(info.Key))
                  End If
               End If
            End If

         Catch ex As Exception
            Application.ReportWarning("Unable to read template file (created): " & e.FullPath)
         End Try
      End SyncLock
   End Sub

   Private Sub fw_Deleted(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles fw.Deleted
      Application.ReportDebug("User Template Monitor: Deleted : " & e.Name)

      SyncLock _templateLock
         Try
            ' The file is already gone, so the entry is found by its stored FileName rather than
            ' by reading the file.
            If IsExcelFile(e.FullPath) Then
               RemoveUserTemplateBasedOnFileName(e.FullPath)
            End If

         Catch ex As Exception
            Application.ReportWarning(String.Concat("Unable to read template file (deleted): ", e.FullPath))
         End Try
      End SyncLock
   End Sub

   Private Sub fw_Renamed(ByVal sender As Object, ByVal e As RenamedEventArgs) Handles fw.Renamed
      ' ---------------------------------------------------------------------------
      ' Best case a user will not rename files in the user template folder.
      ' Worse case, a user might change the file extension. In this case,
      ' the file watcher will report it as a rename.
      ' ---------------------------------------------------------------------------
      Application.ReportDebug("User Template Monitor: Renamed : " & e.OldName & " >> " & e.Name)

      ' Only a rename from one spreadsheet name to another updates the stored path. Renaming to
      ' another extension leaves the entry pointing at the old path, and renaming into a
      ' spreadsheet extension is ignored.
      SyncLock _templateLock
         Try
            If IsExcelFile(e.OldFullPath) Then

               Dim fiOld As New FileInfo(e.OldFullPath)
               Dim fiNew As New FileInfo(e.FullPath)

               ' Determine if the file extension is valid.
               If IsExcelFile(e.FullPath) Then

                  ' Over write the fullpath in the existing templates.
                  For Each kvp In Templates
                     ' Paths are compared as exact, case-sensitive strings.
                     If kvp.Value.FileName = e.OldFullPath Then
                        kvp.Value.FileName = e.FullPath
                     End If
                  Next
               End If
            End If

         Catch ex As Exception
            Application.ReportWarning("Unable to read template file (renamed): " & e.FullPath)
         End Try
      End SyncLock
   End Sub

   ''' <summary>
   ''' Removes only the first entry whose FileName equals the path. An empty key means no match, so
   ''' no event is raised.
   ''' </summary>
   Private Sub RemoveUserTemplateBasedOnFileName(ByVal fullPath As String)
      Dim keyToRemove As String = String.Empty

      For Each kvp In Templates
         If kvp.Value.FileName = fullPath Then
            keyToRemove = kvp.Value.Key
            Exit For
         End If
      Next

      If Not String.IsNullOrEmpty(keyToRemove) Then
         Templates.Remove(keyToRemove)
         RaiseEvent TemplateDeleted(Me, New TemplateDeletedEventArgs(keyToRemove))
      End If
   End Sub

#End Region ' User Templates: Monitoring

#Region "Shared Properties and Methods"

   ' Dictionary of all user templates: user template key (lookup/search text), info object.
   Private Shared _templates As Dictionary(Of String, TemplateInfo)

   ''' <summary>
   ''' Returns a cached entry whose FileName matches. Otherwise it reads the file, and the result is
   ''' not added to the cache.
   ''' </summary>
   Private Shared Function GetTemplateInfoFromTemplatesCache(ByVal fullPath As String) As TemplateInfo
      If _templates IsNot Nothing Then
         For Each kvp In _templates
            If kvp.Value.FileName = fullPath Then
               Return kvp.Value
            End If
         Next
      End If

      Dim info = GetTemplateInfo(fullPath)
      If info Is Nothing Then
         Return Nothing
      Else
         Return info
      End If
   End Function

   Private Shared Function GetTemplateInfo(ByVal fullPath As String) As TemplateInfo
      ' Extract info based on template type.
      Dim info As TemplateInfo = Nothing
      Dim fileType = GetTemplateType(fullPath)
      Dim errorMsg As String = Nothing
      Dim templateWorkbook As Workbook = Nothing
      Dim templateArchive As Archive = Nothing

      ' Unknown types produce Nothing, so no hash is computed for them.
      Select Case fileType
         Case TemplateType.Xml ' XML files.
            info = XmlEngine.GetTemplateInfoFromXmlFile(fullPath)
         Case TemplateType.Excel ' Excel files.
            info = ExcelEngine.GetTemplateInfoFromExcelFile(fullPath, True)
         Case TemplateType.ArchiveExcel ' Archived Excel files.
            templateWorkbook = Nothing
            templateArchive = Nothing
            Dim password As String = Nothing

            ' Open the archive and extract the template information.
            Archive.TryGetArchivePassword(password)
            If (Archive.TryCreate(fullPath, True, password, errorMsg, templateArchive)) Then
               If (TryGetArchiveWorkbook(templateArchive, templateWorkbook)) Then
                  ' Extract the template information from the workbook.
                  info = ExcelEngine.LoadTemplateInfoFromExcelFile(templateWorkbook, fullPath, Nothing, False)
               End If
               ' The archive is closed whether or not a workbook was found in it.
               UserTemplateEngine.CloseArchive(templateArchive)
            Else
               Application.ReportError(errorMsg)
            End If
         Case Else
            info = Nothing
      End Select

      ' Set MD5 hash to detect changes.
      If info IsNot Nothing Then
         ' The hash is set only when info was read, so callers can compare it later to notice
         ' changed files.
         info.Md5Hash = Tools.GetMD5(fullPath, True)
      End If
      Return info
   End Function

   ''' <summary>
   ''' Loads the first archive entry that matches a spreadsheet pattern into a workbook through a
   ''' memory stream. It returns False when no entry matches or the stream cannot be read, and in
   ''' that case templateWorkbook is left unassigned.
   ''' </summary>
   Private Shared Function TryGetArchiveWorkbook(ByVal templateArchive As Archive, ByRef templateWorkbook As Workbook) As Boolean
      Dim dataStream As MemoryStream = Nothing
      Dim item As ArchiveEntry = Nothing
      Dim errorMsg As String = Nothing

      If templateArchive.TryGetFirstValidEntry("*.xls|*.xlsx|*.xlsm", item) Then
         If Not templateArchive.TryGetMemoryStream(item, errorMsg, dataStream) Then
            Application.ReportError(String.Format("Cannot read template from archive: {0}", errorMsg))
            Return False
         End If

         templateWorkbook = Workbook.Load(dataStream, Nothing)
      Else
         Return False
      End If

      Return True
   End Function

   ''' <summary>
   ''' Accepts spreadsheet files plus the .sbt and .sba extensions, all compared case-insensitively.
   ''' </summary>
   Public Shared Function IsTemplateFile(ByVal fullPath As String) As Boolean
      If IsExcelFile(fullPath) Then Return True
      Dim ext = System.IO.Path.GetExtension(fullPath)
      If ext.Equals(".sbt", StringComparison.OrdinalIgnoreCase) Then
         Return True
      ElseIf ext.Equals(".sba", StringComparison.OrdinalIgnoreCase) Then
         Return True
      Else
         Return False
      End If
   End Function

   ''' <summary>
   ''' Requires a spreadsheet extension and rejects the lock files left by office programs. For
   ''' example, "Plan.XLSX" returns True, while "~$Plan.xlsx" and ".~lock.Plan.xlsx#" return False.
   ''' </summary>
   Public Shared Function IsExcelFile(ByVal fullPath As String) As Boolean
      Dim info = New FileInfo(fullPath)
      If (info.Extension.Equals(".xls", StringComparison.OrdinalIgnoreCase) _
         OrElse info.Extension.Equals(".xlsx", StringComparison.OrdinalIgnoreCase) _
         OrElse info.Extension.Equals(".xlsm", StringComparison.OrdinalIgnoreCase)) _
         AndAlso (Not info.Name.StartsWith("~$") And Not _
         info.Name.StartsWith(".~lock.", StringComparison.OrdinalIgnoreCase)) Then
         Return True
      Else
         Return False
      End If
   End Function

#End Region ' Shared Properties and Methods
End Class

''' <summary>
''' Closes the template archives that GetTemplateInfo opens (written from that caller).
''' </summary>
Friend NotInheritable Class UserTemplateEngine
   ''' <summary>
   ''' Accepts Nothing, so callers can close an archive that was never created.
   ''' </summary>
   Friend Shared Sub CloseArchive(archive As Archive)
      If archive IsNot Nothing Then archive.Dispose()
   End Sub
End Class
