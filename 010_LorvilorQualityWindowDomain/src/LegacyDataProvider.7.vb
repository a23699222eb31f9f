Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Lorvilor.QualityWindow.Core
Imports Lorvilor.QualityWindow.Core.Data
Imports Lorvilor.QualityWindow.Models
Imports ICSharpCode.SharpZipLib.Zip
Imports QW.Logging
Imports QWaccess60

Partial Public Class LegacyDataProvider
    Inherits DataProvider

    ''' <summary>
    ''' Resolves source and destination to template paths, reloads the source schema from disk,
    ''' optionally retitles it, and writes it as the destination template when overwrite is set or
    ''' no template exists there. It then copies the data set, views, logs and script according to
    ''' the four clone flags, each True by default, while overwrite defaults to False. Failures in
    ''' these later sections do not stop the clone; they are gathered and thrown together once every
    ''' section has been tried.
    ''' </summary>
    Public Overrides Sub CloneApplication(source As Object, destinationApplication As Object, title As String, Optional cloneViews As Boolean = True, Optional cloneLogs As Boolean = True, Optional cloneScript As Boolean = True, Optional cloneData As Boolean = True, Optional overwrite As Boolean = False)
        ' The whole clone runs inside a lambda handed to _Logger.LogBlockWithSummary; the logTimer
        ' parameter is not used in the body.
        _Logger.LogBlockWithSummary($"[{NameOf(CloneApplication)}]", Sub(logTimer)
                                                                         ' Collects failures from the old-file deletion, the
                                                                         ' data copy, a schema mismatch, the view map, each
                                                                         ' view, the log files and the script, in that order,
                                                                         ' so the final AggregateException lists them as they
                                                                         ' happened.
                                                                         Dim exceptions As New List(Of Exception)


                                                                         ' Source and destination may each be a file path or
                                                                         ' an ApplicationSchemaModel. Any other type is
                                                                         ' rejected.
                                                                         If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
                                                                         Dim sourceFileName As String
                                                                         ' A string is taken as the template path exactly as
                                                                         ' given; no extension check is made here, unlike
                                                                         ' RenameApplication.
                                                                         If TypeOf source Is String Then
                                                                             sourceFileName = source.ToString
                                                                         ElseIf TypeOf source Is ApplicationSchemaModel Then
                                                                             ' Only FileName is read from the model, so edits on
                                                                             ' the passed object that were never saved do not
                                                                             ' reach the clone.
                                                                             sourceFileName = CType(source, ApplicationSchemaModel).FileName
                                                                         Else
                                                                             ' The type is rejected before any file is read or
                                                                             ' written.
                                                                             Throw New ArgumentException("Unexpected type for source argument.")
                                                                         End If

                                                                         ' The destination is checked only after the source
                                                                         ' has been resolved, so a bad source is always
                                                                         ' reported first.
                                                                         If destinationApplication Is Nothing Then Throw New ArgumentNullException(NameOf(destinationApplication))
                                                                         Dim destinationFileName As String
                                                                         If TypeOf destinationApplication Is String Then
                                                                             ' The destination path need not exist yet;
                                                                             ' GetFileNamesForModel derives the sibling file
                                                                             ' names from it below.
                                                                             destinationFileName = destinationApplication.ToString
                                                                         ElseIf TypeOf destinationApplication Is ApplicationSchemaModel Then
                                                                             destinationFileName = CType(destinationApplication, ApplicationSchemaModel).FileName
                                                                         Else
                                                                             ' As with the source, nothing on disk has been
                                                                             ' touched when this throws.
                                                                             Throw New ArgumentException("Unexpected type for source argument.")
                                                                         End If

                                                                         ' The source schema is always read from disk, even
                                                                         ' when a model object is passed in.
                                                                         Dim sourceSchema As ApplicationSchemaModel = LoadApplicationSchema(sourceFileName)
                                                                         ' A null or empty title keeps the source's title.
                                                                         If Not String.IsNullOrEmpty(title) Then
                                                                             ' The new title lives only on this in-memory schema.
                                                                             ' It reaches the destination template through
                                                                             ' SaveApplicationSchemaInternal below only when that
                                                                             ' branch runs, and MigrateApplicationExtraFiles also
                                                                             ' receives this schema.
                                                                             sourceSchema.Title = title
                                                                         End If

                                                                         ' Every file below is looked up by key in these
                                                                         ' dictionaries: QWT, QWD, QWI, QWA, QVM, QWM,
                                                                         ' QWM.TMP, QWL, LOG, QWX and "V" plus a view ID. A
                                                                         ' key absent from either dictionary throws
                                                                         ' KeyNotFoundException at the lookup, which lands in
                                                                         ' the Try around that call where there is one.
                                                                         Dim sourceDefaultFiles As Dictionary(Of String, String) = GetFileNamesForModel(sourceFileName)
                                                                         ' Built from the destination path before any
                                                                         ' template has been written there; it is rebuilt
                                                                         ' once the view map has been copied.
                                                                         Dim destinationDefaultFiles As Dictionary(Of String, String) = GetFileNamesForModel(destinationFileName)


                                                                         ' The template is written only when overwriting or
                                                                         ' when the destination has none. The old destination
                                                                         ' data and index files are then deleted so they
                                                                         ' cannot be paired with a different schema.
                                                                         If overwrite OrElse Not System.IO.File.Exists(destinationDefaultFiles("QWT")) Then
                                                                             ' An error while saving the template is thrown at
                                                                             ' once, not collected like the errors below.
                                                                             SaveApplicationSchemaInternal(sourceSchema, destinationDefaultFiles("QWT"), CancellationToken.None)

                                                                             ' Both deletes share this Try, so a failure on the
                                                                             ' data file leaves the index file undeleted.
                                                                             Try
                                                                                 Dim f As New FileOperations
                                                                                 f.DeleteFileWithRetry(destinationDefaultFiles("QWD"))
                                                                                 f.DeleteFileWithRetry(destinationDefaultFiles("QWI"))
                                                                             Catch ex As Exception
                                                                                 ' This is the only collected error in the method
                                                                                 ' that is also passed to LogException; the later
                                                                                 ' catches only add to the list.
                                                                                 LogException(ex)
                                                                                 exceptions.Add(ex)
                                                                             End Try
                                                                         End If


                                                                         ' This is read back from disk after the save.
                                                                         ' Without overwrite and with an existing
                                                                         ' destination, the comparison below is made against
                                                                         ' that existing schema.
                                                                         Dim destinationSchema As ApplicationSchemaModel = LoadApplicationSchema(destinationDefaultFiles("QWT"))

                                                                         'Ensures that destinationApplication schema had add/deleted records
                                                                         MigrateApplicationExtraFiles(sourceSchema, destinationDefaultFiles("QWT"), overwrite)

                                                                         'Check for schema match
                                                                         Dim schemaMatch As Boolean = True
                                                                         ' With cloneData False the layout comparison is
                                                                         ' skipped entirely, so no mismatch error can be
                                                                         ' recorded even when the schemas differ.
                                                                         If cloneData Then
                                                                             ' Data is copied only when the layouts agree
                                                                             ' position by position: record length, field count,
                                                                             ' and each field's type, length and decimals. Field
                                                                             ' names are not compared.
                                                                             If sourceSchema.RecordLength = destinationSchema.RecordLength Then
                                                                                 ' Counts are compared first so that Fields(i) is a
                                                                                 ' valid index on both sides inside the loop.
                                                                                 If sourceSchema.Fields.Count = destinationSchema.Fields.Count Then
                                                                                     ' The loop stops at the first differing field. For
                                                                                     ' example, if field 1 has equal type and length on
                                                                                     ' both sides but Decimals 2 in the source and 3 in
                                                                                     ' the destination, the third check sets schemaMatch
                                                                                     ' to False and Exit For ends the scan.
                                                                                     For i As Integer = 0 To sourceSchema.Fields.Count - 1
                                                                                         If sourceSchema.Fields(i).Type <> destinationSchema.Fields(i).Type Then
                                                                                             schemaMatch = False
                                                                                             Exit For
                                                                                         End If
                                                                                         If sourceSchema.Fields(i).Length <> destinationSchema.Fields(i).Length Then
                                                                                             schemaMatch = False
                                                                                             Exit For
                                                                                         End If
                                                                                         If sourceSchema.Fields(i).Decimals <> destinationSchema.Fields(i).Decimals Then
                                                                                             schemaMatch = False
                                                                                             Exit For
                                                                                         End If
                                                                                     Next
                                                                                 Else
                                                                                     schemaMatch = False
                                                                                 End If

                                                                             Else
                                                                                 ' A different record length is enough for a mismatch
                                                                                 ' on its own, even when every field would compare
                                                                                 ' equal.
                                                                                 schemaMatch = False
                                                                             End If
                                                                             ' On a match the data files are copied with the same
                                                                             ' overwrite flag that governed the template.
                                                                             If schemaMatch Then
                                                                                 Try
                                                                                     ' The three copies share one Try, so a failure on
                                                                                     ' QWD also skips QWI and QWA.
                                                                                     CopyReplace(sourceDefaultFiles("QWD"), destinationDefaultFiles("QWD"), overwrite, False)
                                                                                     CopyReplace(sourceDefaultFiles("QWI"), destinationDefaultFiles("QWI"), overwrite, False)
                                                                                     ' QWD, QWI and QWA are handled together here, just
                                                                                     ' as RepairApplication copies back the same three
                                                                                     ' and DeleteApplicationData removes them.
                                                                                     CopyReplace(sourceDefaultFiles("QWA"), destinationDefaultFiles("QWA"), overwrite, False)
                                                                                 Catch ex As Exception
                                                                                     ' Unlike the deletion error above, a copy failure is
                                                                                     ' collected without being logged here.
                                                                                     exceptions.Add(ex)
                                                                                 End Try

                                                                             Else
                                                                                 ' A mismatch is recorded without stopping the clone.
                                                                                 ' Views, logs and scripts are still copied.
                                                                                 exceptions.Add(New Exception("Source and destinationApplication schema mismatch."))
                                                                             End If
                                                                         End If

                                                                         ' Views are copied whether or not the data copy
                                                                         ' succeeded or the schemas matched.
                                                                         If cloneViews Then
                                                                             Try
                                                                                 ' The view map has its own Try, so a failure here
                                                                                 ' still lets the per-view copies below run.
                                                                                 CopyReplace(sourceDefaultFiles("QVM"), destinationDefaultFiles("QVM"), overwrite, False)

                                                                             Catch ex As Exception
                                                                                 exceptions.Add(ex)
                                                                             End Try

                                                                             ' The destination names are resolved again after the
                                                                             ' view map has been copied, so the view keys reflect
                                                                             ' the destination as it now stands.
                                                                             destinationDefaultFiles = GetFileNamesForModel(destinationDefaultFiles("QWT"))

                                                                             ' Views come from the source schema's stored
                                                                             ' queries. A query with ID 7, for example, is looked
                                                                             ' up under the key "V7" in both dictionaries.
                                                                             For Each vd As StoredQueryModel In sourceSchema.StoredQueries
                                                                                 ' A view is copied only if the destination has a key
                                                                                 ' for it. A source key missing for that view throws
                                                                                 ' inside the Try and is collected with the other
                                                                                 ' errors.
                                                                                 If destinationDefaultFiles.ContainsKey("V" & vd.ID.ToString) Then
                                                                                     ' Each view has its own Try, so one failed view copy
                                                                                     ' does not stop the rest.
                                                                                     Try
                                                                                         CopyReplace(sourceDefaultFiles("V" & vd.ID.ToString), destinationDefaultFiles("V" & vd.ID.ToString), overwrite, False)
                                                                                     Catch ex As Exception
                                                                                         exceptions.Add(ex)
                                                                                     End Try
                                                                                 End If
                                                                             Next

                                                                         End If

                                                                         ' The log section runs independently of the data and
                                                                         ' view sections.
                                                                         If cloneLogs Then
                                                                             ' The four log copies share one Try, so a failure on
                                                                             ' QWM skips QWM.TMP, QWL and LOG.
                                                                             Try
                                                                                 CopyReplace(sourceDefaultFiles("QWM"), destinationDefaultFiles("QWM"), overwrite, False)
                                                                                 CopyReplace(sourceDefaultFiles("QWM.TMP"), destinationDefaultFiles("QWM.TMP"), overwrite, False)
                                                                                 CopyReplace(sourceDefaultFiles("QWL"), destinationDefaultFiles("QWL"), overwrite, False)
                                                                                 ' The transaction log is copied only when the source
                                                                                 ' schema names one; a value that is empty or only
                                                                                 ' whitespace counts as none.
                                                                                 If Not String.IsNullOrWhiteSpace(sourceSchema.TransactionLogFile) Then CopyReplace(sourceDefaultFiles("LOG"), destinationDefaultFiles("LOG"), overwrite, False)

                                                                             Catch ex As Exception
                                                                                 exceptions.Add(ex)

                                                                             End Try
                                                                         End If

                                                                         ' The script file is a single copy with its own Try.
                                                                         If cloneScript Then
                                                                             Try
                                                                                 CopyReplace(sourceDefaultFiles("QWX"), destinationDefaultFiles("QWX"), overwrite, False)
                                                                             Catch ex As Exception
                                                                                 exceptions.Add(ex)
                                                                             End Try

                                                                         End If

                                                                         ' Every section is attempted before any collected
                                                                         ' error is raised. The caller gets all failures
                                                                         ' together in one AggregateException.
                                                                         If exceptions.Count > 0 Then
                                                                             ' Logged at info level with both paths before the
                                                                             ' throw, so the log shows which clone failed even if
                                                                             ' the caller drops the exception.
                                                                             _Logger.LogInfo("[{name}] src:{srcFile} dst:{dstFile} - Errors occurred", NameOf(CloneApplication), sourceFileName, destinationFileName)
                                                                             ' InnerExceptions holds the collected list in the
                                                                             ' order the errors were added. When the list is
                                                                             ' empty nothing is thrown and the method returns
                                                                             ' normally.
                                                                             Throw New AggregateException("One or more errors have occurred during execution.", exceptions)
                                                                         End If

                                                                     End Sub)
    End Sub

    ''' <summary>
    ''' Removes every file of an application's set, named by a template path string. The schema is
    ''' loaded to learn which files make up the set, then each file is deleted with retries; a file
    ''' that cannot be deleted is logged and left behind without any error reaching the caller.
    ''' </summary>
    Public Overrides Sub DeleteApplication(source As Object)
        _Logger.LogBlockWithSummary($"[{NameOf(DeleteApplication)}]", Sub(logTimer)
                                                                          ' Assigned only after both argument checks pass.
                                                                          Dim sourceFile As String = ""


                                                                          If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
                                                                          ' Unlike CloneApplication, a schema model object is
                                                                          ' rejected here; only a path string is accepted.
                                                                          If TypeOf source IsNot String Then Throw New ArgumentException("Invalid argument. Expecting string.", NameOf(source))
                                                                          sourceFile = source.ToString
                                                                          ' The path is logged before the schema load, so it
                                                                          ' appears in the log even when loading fails.
                                                                          _Logger.LogDebug("[{name}] src:{srcFile}", NameOf(DeleteApplication), sourceFile)
                                                                          ' The file list comes from the loaded schema, so the
                                                                          ' template has to be loadable before anything is
                                                                          ' deleted.
                                                                          Dim applicationSchema As ApplicationSchemaModel = LoadApplicationSchema(sourceFile)
                                                                          ' Uses the schema overload of GetFileNamesForModel,
                                                                          ' so the set is whatever the loaded schema names.
                                                                          Dim defaultFiles As Dictionary(Of String, String) = GetFileNamesForModel(applicationSchema)

                                                                          ' One FileOperations instance serves every delete in
                                                                          ' the loop.
                                                                          Dim f As New FileOperations
                                                                          ' Deletion is best effort. Each failure is logged
                                                                          ' and swallowed, so the caller is not told about
                                                                          ' files that remain.
                                                                          For Each kvp As KeyValuePair(Of String, String) In defaultFiles
                                                                              ' Every entry is deleted whatever its key, in the
                                                                              ' dictionary's enumeration order.
                                                                              Try
                                                                                  f.DeleteFileWithRetry(kvp.Value)
                                                                              Catch ex As Exception
                                                                                  ' The error is logged and the loop moves on to the
                                                                                  ' next file.
                                                                                  LogException(ex)
                                                                              End Try
                                                                          Next
                                                                      End Sub)
    End Sub

    ''' <summary>
    ''' Only the data-side files are removed: QWD, QWI, QWA, QWN and LOGS.QWSDB. The template,
    ''' views and scripts stay.
    ''' </summary>
    Public Overrides Sub DeleteApplicationData(source As Object)
        ' The argument rules and schema load match DeleteApplication; a failing load throws before
        ' any file is removed.
        _Logger.LogBlockWithSummary($"[{NameOf(DeleteApplicationData)}]", Sub(logTimer)
                                                                              Dim sourceFile As String = ""


                                                                              If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
                                                                              ' Only a path string is accepted; a model object
                                                                              ' throws here.
                                                                              If TypeOf source IsNot String Then Throw New ArgumentException("Invalid argument. Expecting string.", NameOf(source))
                                                                              sourceFile = source.ToString
                                                                              _Logger.LogDebug("[{name}] src:{srcFile}", NameOf(DeleteApplicationData), sourceFile)
                                                                              ' The schema is loaded so the data-side names come
                                                                              ' from the same set the other methods use.
                                                                              Dim applicationSchema As ApplicationSchemaModel = LoadApplicationSchema(sourceFile)
                                                                              Dim defaultFiles As Dictionary(Of String, String) = GetFileNamesForModel(applicationSchema)

                                                                              Dim f As New FileOperations
                                                                              ' Each delete has its own Try, so a missing key or a
                                                                              ' locked file does not stop the others.
                                                                              Try
                                                                                  ' The data file is removed first; the index and QWA
                                                                                  ' files follow even if this fails.
                                                                                  f.DeleteFileWithRetry(defaultFiles("QWD"))
                                                                              Catch ex As Exception
                                                                                  LogException(ex)
                                                                              End Try

                                                                              Try
                                                                                  f.DeleteFileWithRetry(defaultFiles("QWI"))
                                                                              Catch ex As Exception
                                                                                  LogException(ex)
                                                                              End Try

                                                                              Try
                                                                                  f.DeleteFileWithRetry(defaultFiles("QWA"))
                                                                              Catch ex As Exception
                                                                                  LogException(ex)
                                                                              End Try

                                                                              Try
                                                                                  ' QWN is not among the keys CloneApplication copies,
                                                                                  ' yet it is removed here with the data.
                                                                                  f.DeleteFileWithRetry(defaultFiles("QWN"))
                                                                              Catch ex As Exception
                                                                                  LogException(ex)
                                                                              End Try

                                                                              Try
                                                                                  ' LOGS.QWSDB is the last of the five. The method
                                                                                  ' returns normally even if all five deletes fail, so
                                                                                  ' a caller cannot tell from the result which files
                                                                                  ' remain.
                                                                                  f.DeleteFileWithRetry(defaultFiles("LOGS.QWSDB"))
                                                                              Catch ex As Exception
                                                                                  LogException(ex)
                                                                              End Try

                                                                          End Sub)
    End Sub

    ''' <summary>
    ''' Moves an application's whole file set from one template name to another and retitles it.
    ''' Both names must be template paths; every destination name is checked for a collision, the
    ''' data file is locked, each other file is moved (or, for a transaction log at a custom path,
    ''' copied), the lock is released, and the data file moves last. A change-log entry is then
    ''' written and the template is synced with newTitle.
    ''' </summary>
    Public Overrides Sub RenameApplication(fromSource As Object, toSource As Object, newTitle As String)
        _Logger.LogBlockWithSummary($"[{NameOf(RenameApplication)}]", Sub(logTimer)
                                                                          Dim sourceFile As String = ""
                                                                          Dim destinationFile As String = ""

                                                                          ' All four argument checks run before any file is
                                                                          ' read.
                                                                          If fromSource Is Nothing Then Throw New ArgumentNullException(NameOf(fromSource))
                                                                          If TypeOf fromSource IsNot String Then Throw New ArgumentException("Invalid argument. Expecting string.", NameOf(fromSource))
                                                                          If toSource Is Nothing Then Throw New ArgumentNullException(NameOf(toSource))
                                                                          If TypeOf toSource IsNot String Then Throw New ArgumentException("Invalid argument. Expecting string.", NameOf(toSource))


                                                                          ' The extension is upper-cased before the
                                                                          ' comparison, so case does not matter; for example
                                                                          ' "app.qwt" passes.
                                                                          sourceFile = fromSource.ToString
                                                                          ' Only the start of the extension is compared, so
                                                                          ' any extension beginning with ".QWT" passes.
                                                                          If Not IO.Path.GetExtension(sourceFile).ToUpper.StartsWith(".QWT") Then
                                                                              ' The offending path is put on its own line in the
                                                                              ' message.
                                                                              Throw New ArgumentException($"Invalid argument. Expecting a template file.{vbCrLf}{sourceFile}", NameOf(fromSource))
                                                                          End If


                                                                          destinationFile = toSource.ToString
                                                                          ' The destination gets the same extension check as
                                                                          ' the source.
                                                                          If Not IO.Path.GetExtension(destinationFile).ToUpper.StartsWith(".QWT") Then
                                                                              Throw New ArgumentException($"Invalid argument. Expecting a template file.{vbCrLf}{destinationFile}", NameOf(toSource))
                                                                          End If


                                                                          ' The file set is taken from the source schema, so
                                                                          ' files the schema does not name are neither checked
                                                                          ' nor moved.
                                                                          Dim applicationSchema As ApplicationSchemaModel = LoadApplicationSchema(sourceFile)
                                                                          Dim defaultFiles As Dictionary(Of String, String) = GetFileNamesForModel(applicationSchema)

                                                                          ' All destination names are checked before anything
                                                                          ' moves. A collision aborts with every file still
                                                                          ' under its old name.
                                                                          Dim existingFile As String = GetFileToRenameThatAlreadyExists(sourceFile, defaultFiles, destinationFile)
                                                                          ' A null or empty result means no destination name
                                                                          ' is taken; anything else is the path that collides.
                                                                          If Not String.IsNullOrEmpty(existingFile) Then
                                                                              Throw New InvalidOperationException($"The destinationApplication file already exists.{vbCrLf}{existingFile}")
                                                                          End If

                                                                          'Open exclusive access on the data file
                                                                          Dim dataFileExclusiveAccessOwner As FileStream = Nothing
                                                                          ' Reused for every file; it holds the extension of
                                                                          ' the file currently being moved.
                                                                          Dim ext As String

                                                                          ' One FileOperations instance handles every move and
                                                                          ' copy in this method.
                                                                          Dim f As New FileOperations

                                                                          ' FirstOrDefault returns the default pair, whose
                                                                          ' Value is Nothing, if the set has no QWD key.
                                                                          Dim dataFileEntry As KeyValuePair(Of String, String) = defaultFiles.FirstOrDefault(Function(kvp) kvp.Key = "QWD")
                                                                          ' Holding the exclusive lock on the data file while
                                                                          ' the other files move keeps another user from
                                                                          ' opening the application halfway through a rename.
                                                                          ' Nothing is returned when the file is in use.
                                                                          dataFileExclusiveAccessOwner = ModelUtils.TryGetExclusiveLock(dataFileEntry.Value)

                                                                          ' Thrown before any file has moved, so nothing needs
                                                                          ' to be undone.
                                                                          If dataFileExclusiveAccessOwner Is Nothing Then Throw New InvalidOperationException($"Could not get an exclusive lock on the data file.{vbCrLf}{dataFileEntry.Value}{vbCrLf}{vbCrLf}File is in use by another user.")
                                                                          Try

                                                                              ' Files are visited in the dictionary's enumeration
                                                                              ' order.
                                                                              For Each file As KeyValuePair(Of String, String) In defaultFiles
                                                                                  ' The data file is skipped here because this method
                                                                                  ' holds it open. It is moved only after the lock is
                                                                                  ' released below.
                                                                                  If file.Key = "QWD" Then Continue For
                                                                                  ' Built from the current, old file name.
                                                                                  Dim f1 As New System.IO.FileInfo(file.Value)

                                                                                  ' The extension is derived from the template path
                                                                                  ' together with this file's path, and becomes the
                                                                                  ' extension of the new name.
                                                                                  ext = CStr(GetQWExtensionFromFileName(sourceFile, file.Value))

                                                                                  ' A file named by the set but absent from disk is
                                                                                  ' skipped silently.
                                                                                  If f1.Exists Then
                                                                                      ' Attributes are reset so that read-only files can
                                                                                      ' still be moved.
                                                                                      f1.Attributes = FileAttributes.Normal
                                                                                      Try
                                                                                          ' A transaction log kept at a custom path is copied
                                                                                          ' instead of moved, so the file at its custom
                                                                                          ' location stays in place.
                                                                                          If ext = ".LOG" AndAlso IsTransactionLogPathCustom(applicationSchema, sourceFile) Then
                                                                                              ' The copy lands beside the new template and takes
                                                                                              ' the new base name with the log extension.
                                                                                              Call f.CopyFileWithRetry(f1, System.IO.Path.ChangeExtension(destinationFile, ext))

                                                                                          Else
                                                                                              ' ChangeExtension keeps the destination's folder and
                                                                                              ' base name and swaps only the extension. For
                                                                                              ' example, "New.QWT" with ".QWI" gives "New.QWI".
                                                                                              f.MoveFileWithRetry(f1, System.IO.Path.ChangeExtension(destinationFile, ext))
                                                                                          End If
                                                                                      Catch ex As Exception
                                                                                          ' The original error is logged before it is wrapped;
                                                                                          ' the ApplicationException keeps it as the inner
                                                                                          ' exception.
                                                                                          LogException(ex)
                                                                                          ' Files moved earlier in this loop are not moved
                                                                                          ' back. A failure here leaves the application split
                                                                                          ' between the old and the new names.
                                                                                          Throw New ApplicationException($"The following error occurred while renaming files:{vbCrLf}{ex.Message}{vbCrLf}{vbCrLf}You might need to recover application from latest archive file.{vbCrLf}Please contact support@vendor-help.example if you need assistance.", ex)
                                                                                      End Try
                                                                                  End If
                                                                              Next

                                                                          Finally
                                                                              ' The lock is released even when a move failed, so
                                                                              ' the data file is never left held by this process.
                                                                              If dataFileExclusiveAccessOwner IsNot Nothing Then
                                                                                  ' Closing the stream releases the lock taken above,
                                                                                  ' which the final move of the data file needs.
                                                                                  dataFileExclusiveAccessOwner.Close()
                                                                              End If
                                                                          End Try

                                                                          Try
                                                                              ' Reached only after the loop finished without
                                                                              ' throwing; a failure in the loop propagates past
                                                                              ' this block, so the data file stays under its old
                                                                              ' name.
                                                                              Dim f1 As FileInfo = New System.IO.FileInfo(dataFileEntry.Value)


                                                                              ' Computed the same way as for the other files.
                                                                              ext = CStr(GetQWExtensionFromFileName(sourceFile, dataFileEntry.Value))

                                                                              ' The data file moves last, once the lock stream is
                                                                              ' closed, because it could not be moved while this
                                                                              ' process still had it open.
                                                                              f.MoveFileWithRetry(f1, System.IO.Path.ChangeExtension(destinationFile, ext))

                                                                          Catch ex As Exception
                                                                              LogException(ex)
                                                                              ' Same message and wrapping as in the loop, so
                                                                              ' callers see one error shape for any failed move.
                                                                              Throw New ApplicationException($"The following error occurred while renaming files:{vbCrLf}{ex.Message}{vbCrLf}{vbCrLf}You might need to recover application from latest archive file.{vbCrLf}Please contact support@vendor-help.example if you need assistance.", ex)
                                                                          End Try

                                                                          'Write to the changelog
                                                                          WriteChangeLogOperation(applicationSchema, destinationFile, "RENAMED APPLICATION", "FILE", "FILENAME", Path.GetFileName(sourceFile), Path.GetFileName(destinationFile))
                                                                          ' The change-log entry is written against the new
                                                                          ' template path using the schema loaded before the
                                                                          ' move, and only then is the template synced with
                                                                          ' the new title; both steps run only after the data
                                                                          ' file has moved.
                                                                          SyncRenamedApplicationTemplate(destinationFile, newTitle)

                                                                      End Sub)
    End Sub

    ''' <summary>
    ''' Writes every existing file of an application's set into one flat zip archive with a .QWZ
    ''' extension, creating the archive's folder when needed. Both arguments must be path strings;
    ''' the schema is loaded to learn which files belong to the set, and each is streamed into its
    ''' own entry.
    ''' </summary>
    Private Sub BackupApplicationToArchive(source As Object, destination As Object)
        _Logger.LogBlockWithSummary($"[{NameOf(BackupApplication)}]", Sub(logTimer)
                                                                          Dim sourceFile As String
                                                                          If TypeOf source Is String Then
                                                                              ' CStr is reached only after the type check, so
                                                                              ' source is already a string here.
                                                                              sourceFile = CStr(source)
                                                                          Else
                                                                              Throw New ArgumentException("Invalid type for source. Expecting string.", NameOf(source))
                                                                          End If

                                                                          Dim zipFileName As String
                                                                          If TypeOf destination Is String Then
                                                                              ' The archive always gets the ".QWZ" extension,
                                                                              ' whatever extension the destination had.
                                                                              zipFileName = Path.ChangeExtension(CStr(destination), ".QWZ")
                                                                          Else
                                                                              Throw New ArgumentException("Invalid type for destination. Expecting string.", NameOf(destination))
                                                                          End If
                                                                          ' The archive's folder, or the root when the path
                                                                          ' has no folder part, is created before File.Create
                                                                          ' needs it; DirectoryInfo.Create also creates
                                                                          ' missing parent folders.
                                                                          Dim d As New Global.System.IO.DirectoryInfo(ModelUtils.GetDirectoryNameOrRoot(zipFileName))
                                                                          If Not d.Exists Then d.Create()

                                                                          ' Use the using keyword to ensure the zip file is properly closed and disposed
                                                                          Dim schema As ApplicationSchemaModel = LoadApplicationSchema(sourceFile)
                                                                          ' The set of files is taken from the loaded schema,
                                                                          ' as in DeleteApplication.
                                                                          Dim defaultFiles As Dictionary(Of String, String) = GetFileNamesForModel(schema)
                                                                          ' Both are reused across loop iterations and hold
                                                                          ' only the current file.
                                                                          Dim zipEntry As ZipEntry
                                                                          Dim info As FileInfo
                                                                          ' File.Create truncates an existing archive of the
                                                                          ' same name.
                                                                          Using zipStream As New ZipOutputStream(File.Create(zipFileName, 4096)) 'using 4096 for best performance.

                                                                              ' With Zip64 off, no file over the 4 GiB zip limit
                                                                              ' can be archived.
                                                                              zipStream.UseZip64 = UseZip64.Off

                                                                              ' Loop through each file and add it to the zip file
                                                                              For Each file As KeyValuePair(Of String, String) In defaultFiles
                                                                                  ' A new FileInfo is made for every file, so Exists
                                                                                  ' and Length are read fresh each time.
                                                                                  info = New FileInfo(file.Value)

                                                                                  ' Files of the set that do not exist are skipped
                                                                                  ' without error.
                                                                                  If info.Exists Then
                                                                                      ' Entries take only the file name, so the archive is
                                                                                      ' flat, with no folder paths.
                                                                                      zipEntry = New ZipEntry(ZipEntry.CleanName(info.Name)) With {
                                                                                      .DateTime = info.LastWriteTime,
                                                                                      .Size = info.Length}
                                                                                      ' Write the zip entry to the output stream
                                                                                      zipStream.PutNextEntry(zipEntry)
                                                                                      ' Read the file content and write it to the output stream
                                                                                      Using sourceFileStream As New System.IO.FileStream(file.Value, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                                                                                          ' The entry's Size was set from info.Length before
                                                                                          ' writing. The file is opened with
                                                                                          ' FileShare.ReadWrite, so it can be read while other
                                                                                          ' handles have it open for writing.
                                                                                          sourceFileStream.CopyTo(zipStream)
                                                                                      End Using

                                                                                  End If
                                                                              Next

                                                                              ' Close writes the zip central directory and closes
                                                                              ' the underlying file. The archive is not valid
                                                                              ' until this runs.
                                                                              zipStream.Close()
                                                                          End Using
                                                                      End Sub)

    End Sub

    ''' <summary>
    ''' Rebuilds an application's data set by keeping only records that pass a series of checks. The
    ''' source is read record by record and each kept record's raw buffer is written to a new set
    ''' under a temp path; QWD, QWI and QWA are then copied over the originals, the current
    ''' directory is set to the application folder, and the temp folder is removed. A record is kept
    ''' when it differs from the one before it, looks dated, is not marked deleted, and has a field
    ''' 0 time from 1990 up to the repair's start, not earlier than the last accepted time.
    ''' </summary>
    Public Overrides Sub RepairApplication(source As Object)
        _Logger.LogBlockWithSummary($"[{NameOf(RepairApplication)}]", Sub(logTimer)
                                                                          ' Records with a field 0 time before midnight on 1
                                                                          ' January 1990 are rejected. That moment is OLE
                                                                          ' Automation value 32874, so for example 32873.5,
                                                                          ' noon on 31 December 1989, fails this bound.
                                                                          Dim testDate As New Date(1990, 1, 1, 0, 0, 0)
                                                                          ' The upper bound is taken once, before the scan.
                                                                          ' Records stamped later than the start of the repair
                                                                          ' are rejected even if they are written while it
                                                                          ' runs.
                                                                          Dim dateLimit As Date = Date.Now
                                                                          ' Both connections are COM objects; they are closed
                                                                          ' and released in the Finally below whatever happens
                                                                          ' in the scan.
                                                                          Dim DataFile As Connection, RepairFile As Connection
                                                                          Dim Index As Integer, NumRecords As Integer
                                                                          Dim data As String, previous_data As String, RejectRecord As Boolean
                                                                          Dim logdate As DateTime
                                                                          Dim count As Integer
                                                                          Dim currentDate As DateTime
                                                                          Dim orig As String = ""
                                                                          ' The literal "source" matches the parameter name.
                                                                          If source Is Nothing Then Throw New ArgumentNullException("source")
                                                                          ' A non-string source leaves orig empty until it is
                                                                          ' set from the template path a few lines below.
                                                                          If TypeOf source Is String Then orig = source.ToString
                                                                          ' The schema is loaded from source directly; its
                                                                          ' FileName then drives every path in this method.
                                                                          Dim schema As ApplicationSchemaModel = LoadApplicationSchema(source)
                                                                          Dim defaultFiles As Dictionary(Of String, String) = GetFileNamesForModel(schema.FileName)

                                                                          ' From here on, error messages name the template
                                                                          ' path, whatever form source had.
                                                                          orig = defaultFiles("QWT")
                                                                          ' The temp template keeps the original file name, so
                                                                          ' GetFileNamesForModel gives repairDefaultFiles the
                                                                          ' same keys as defaultFiles. That lets the copy-back
                                                                          ' pair them key by key.
                                                                          Dim TempFile As String = GetTempPath(Path.GetFileName(defaultFiles("QWT")))
                                                                          ' The temp set mirrors defaultFiles key by key, so
                                                                          ' repairDefaultFiles("QWD") pairs with
                                                                          ' defaultFiles("QWD") in the copy-back.
                                                                          Dim repairDefaultFiles As Dictionary(Of String, String) = GetFileNamesForModel(TempFile)
                                                                          ' The source is opened read-only, so the scan never
                                                                          ' alters it. Filtered records go to a new file set
                                                                          ' under the temp path and are copied back only at
                                                                          ' the end.
                                                                          DataFile = New QWaccess60.Connection With {.OpenMode = QWaccess60.OpenModes.FileReadOnly}
                                                                          RepairFile = New QWaccess60.Connection With {.OpenMode = QWaccess60.OpenModes.FileCreate}
                                                                          Try
                                                                              ' Both connections are opened through their template
                                                                              ' paths, not the data file paths.
                                                                              DataFile.OpenFile(defaultFiles("QWT"))
                                                                              RepairFile.OpenFile(repairDefaultFiles("QWT"))
                                                                              previous_data = ""
                                                                              ' count tallies records that passed the layout
                                                                              ' checks, so the ordering test below can skip the
                                                                              ' first of them.
                                                                              count = 0
                                                                              ' RecordCount is read once; with zero records the
                                                                              ' loop does not run and the copy-back below still
                                                                              ' happens.
                                                                              NumRecords = DataFile.RecordCount
                                                                              For Index = 1 To NumRecords
                                                                                  ' A record that cannot be read stops the repair
                                                                                  ' rather than being skipped. Records are addressed
                                                                                  ' from 1 to RecordCount.
                                                                                  If Not DataFile.TryGetRecord(Index, CShort(30)) Then
                                                                                      ' The thrown exception passes through the Catch
                                                                                      ' below, which logs and rethrows it, so the
                                                                                      ' copy-back never runs and the originals stay as
                                                                                      ' they were.
                                                                                      Throw New Exception(String.Format("[{0}] {1} - Error reading record.", NameOf(RepairApplication), orig))
                                                                                  End If

                                                                                  ' RecBuffer is converted to a Byte array and decoded
                                                                                  ' as UTF-16 little-endian text for the checks only;
                                                                                  ' the bytes written later are the raw buffer, not
                                                                                  ' this string.
                                                                                  data = Encoding.Unicode.GetString(CType(DataFile.RecBuffer, Byte()))
                                                                                  RejectRecord = False
                                                                                  ' Only an exact repeat of the immediately preceding
                                                                                  ' record is dropped. For example, records A, A, B, A
                                                                                  ' keep the first A, drop the second, and let B and
                                                                                  ' the last A go on to the other checks.
                                                                                  If data <> previous_data Then 'Check if record is the same as the previous record.
                                                                                      ' Each record is decoded as UTF-16, so character
                                                                                      ' positions are half of byte positions: the dash at
                                                                                      ' character 4 is byte 8. A record counts as dated
                                                                                      ' when dashes sit at 4 and 7 and colons at 13 and
                                                                                      ' 16, which is the "yyyy-MM-dd HH:mm:ss" layout. A
                                                                                      ' record shorter than 17 characters makes Substring
                                                                                      ' throw, and that aborts the whole repair.
                                                                                      If data.Substring(4, 1) = "-" And data.Substring(7, 1) = "-" And data.Substring(13, 1) = ":" And data.Substring(16, 1) = ":" Then
                                                                                          'Got a date.
                                                                                          If data.Substring(0, 1) = "*" Then 'check for deleted record
                                                                                              ' A "*" at character 0 marks the record deleted; it
                                                                                              ' is rejected even though its date layout is valid.
                                                                                              RejectRecord = True
                                                                                          End If
                                                                                      Else
                                                                                          ' Records without the date layout are rejected
                                                                                          ' without reading field 0.
                                                                                          RejectRecord = True
                                                                                      End If
                                                                                  Else
                                                                                      RejectRecord = True
                                                                                  End If
                                                                                  If Not RejectRecord Then
                                                                                      ' count rises before the date checks, so a record
                                                                                      ' that then fails them still counts.
                                                                                      count += 1
                                                                                      ' Field 0 holds the record time as an OLE Automation
                                                                                      ' date double. The checks below keep it between
                                                                                      ' testDate and the moment the repair started, and
                                                                                      ' also enforce ascending order.
                                                                                      logdate = Date.FromOADate(CDbl(DataFile(0)))
                                                                                      ' Each bound rejects only the current record;
                                                                                      ' currentDate stays at the last accepted time.
                                                                                      If logdate < testDate Then
                                                                                          RejectRecord = True
                                                                                      ElseIf logdate > dateLimit Then
                                                                                          RejectRecord = True
                                                                                      ElseIf count > 1 AndAlso logdate < currentDate Then
                                                                                          RejectRecord = True
                                                                                      Else
                                                                                          ' currentDate advances only on acceptance, so one
                                                                                          ' out-of-range record does not move the baseline for
                                                                                          ' the next.
                                                                                          currentDate = logdate
                                                                                      End If
                                                                                  End If
                                                                                  If Not RejectRecord Then
                                                                                      ' The raw buffer is copied unchanged, so every kept
                                                                                      ' record is byte-identical to its source.
                                                                                      RepairFile.RecBuffer = DataFile.RecBuffer
                                                                                      ' Kept records are written in the order they are
                                                                                      ' read, so the repaired set keeps the original
                                                                                      ' sequence minus the rejected ones.
                                                                                      RepairFile.PutRecord(0)
                                                                                  End If
                                                                                  ' Updated for every record, rejected or not, so the
                                                                                  ' duplicate test always compares with the record
                                                                                  ' directly before.
                                                                                  previous_data = data
                                                                              Next
                                                                          Catch ex As Exception
                                                                              ' The error is logged here and rethrown unchanged
                                                                              ' with Throw, which keeps its stack trace; the
                                                                              ' Finally still runs and the copy-back below is
                                                                              ' skipped.
                                                                              LogException(ex)
                                                                              Throw
                                                                          Finally
                                                                              ' Each close has its own Try so a failure on one
                                                                              ' file still lets the other close and both COM
                                                                              ' objects be released.
                                                                              Try
                                                                                  ' A failure to close the source is logged only.
                                                                                  DataFile.CloseFile()
                                                                              Catch ex As Exception
                                                                                  LogException(ex)
                                                                              End Try
                                                                              Try
                                                                                  ' The repair file is closed before the copy-back
                                                                                  ' below reads its files.
                                                                                  RepairFile.CloseFile()
                                                                              Catch ex As Exception
                                                                                  LogException(ex)
                                                                              End Try
                                                                              'Disposes connection objects.
                                                                              ModelUtils.SafeReleaseComObject(DataFile, "Connection")
                                                                              ' Released after both closes, even when a close
                                                                              ' failed.
                                                                              ModelUtils.SafeReleaseComObject(RepairFile, "Connection")
                                                                          End Try

                                                                          'Copy repaired file back to application directory.
                                                                          CopyReplace(repairDefaultFiles("QWD"), defaultFiles("QWD"), True, True)
                                                                          ' The three copy-backs overwrite the originals and
                                                                          ' are not in a Try; an error on QWI leaves QWD
                                                                          ' already replaced and stops before QWA, the
                                                                          ' directory change and the cleanup.
                                                                          CopyReplace(repairDefaultFiles("QWI"), defaultFiles("QWI"), True, True)
                                                                          ' QWA is the last file copied back before the
                                                                          ' directory change.
                                                                          CopyReplace(repairDefaultFiles("QWA"), defaultFiles("QWA"), True, True)

                                                                          ' SetCurrentDirectory is process-wide. From here on,
                                                                          ' relative paths anywhere in the process resolve
                                                                          ' against the application folder.
                                                                          IO.Directory.SetCurrentDirectory(ModelUtils.GetDirectoryNameOrRoot(schema.FileName))

                                                                          ' The temp folder is removed only after the
                                                                          ' copy-back succeeded. If a copy throws, the
                                                                          ' repaired files remain there.
                                                                          CleanupTempFolder(ModelUtils.GetDirectoryNameOrRoot(TempFile))
                                                                      End Sub)

    End Sub

End Class
