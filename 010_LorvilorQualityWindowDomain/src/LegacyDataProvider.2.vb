' Implements the file-based parts of the legacy data provider: statistics and rule definitions as
' INI-style text files, view schema loading and saving, application cleaning, ZIP archiving and
' restoring, and lock files. Rule definitions are split across two stores: the text file holds
' codes, limits, conditions, zones and descriptions, while the e-mail notification settings for
' each rule live in the database, keyed by the rule code. LoadRules reads the file first and then
' attaches the database options to each rule. SaveRules writes each rule block and then upserts
' its options. Most public operations run inside an ExecutionTimer so their duration goes to the
' timing logger.
Option Explicit On
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Globalization
Imports PELTENOR.Core.Data
Imports QW.Logging
Imports PELTENOR.LegacyCOM.Interop
Imports Lorvilor.QualityWindow.Models
Imports PELTENOR.Core.Configuration
Imports PELTENOR.Core.Configuration.Options
Imports System.Threading
Imports PELTENOR.Core
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Runtime.ExceptionServices

Partial Public Class LegacyDataProvider
    Inherits DataProvider

#Region "save statistics"
    ''' <summary>
    ''' Writes one [STATISTIC] block per model, in collection order, to a file that is created or
    ''' truncated. Each key is padded to 16 characters, so a line reads like "ID               = 3".
    ''' Booleans are written as TRUE or FALSE, and each block ends with a blank line.
    ''' </summary>
    Public Overrides Sub SaveStatistics(ByVal destination As String, ByVal models As ICollection(Of StatisticModel))
        Const cLine = "{0} = {1}"
        Try
            Using stream = New FileStream(destination, FileMode.Create, FileAccess.Write, FileShare.None)
                Using writer = New StreamWriter(stream, System.Text.Encoding.Default)
                    For Each model In models
                        writer.WriteLine("[STATISTIC]")
                        ' Convert.ToInt32 writes the identifier as a plain number rather than its
                        ' ToString text.
                        writer.WriteLine(cLine, "ID".PadRight(16), Convert.ToInt32(model.StatisticID))
                        writer.WriteLine(cLine, "DESCRIPTION".PadRight(16), model.Description)
                        writer.WriteLine(cLine, "ABBREVIATION".PadRight(16), model.Abbreviation)
                        writer.WriteLine(cLine, "VISIBLE".PadRight(16), IIf(model.Visible, "TRUE", "FALSE"))
                        writer.WriteLine(cLine, "ENABLED".PadRight(16), IIf(model.Enabled, "TRUE", "FALSE"))
                        writer.WriteLine(cLine, "VALUETYPE".PadRight(16), model.ValueType)
                        writer.WriteLine()
                    Next
                End Using
            End Using

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "save rules"

    ''' <summary>
    ''' Parses a rule file made of [RULE] headers followed by "KEY = value" lines, and returns an
    ''' empty collection when the file does not exist. Header matching ignores case, and so do keys,
    ''' because they are upper-cased before the Select. Lines without "=" and blank lines are
    ''' skipped, as are unknown keys. Assignments are expected to follow a header, since every case
    ''' writes to rules.Last().
    ''' </summary>
    Public Overrides Function LoadRules(source As String) As ICollection(Of RuleModel)

        Dim rules As New Collection(Of RuleModel)()
        Dim ruleIndex As Integer = 0
        If File.Exists(source) Then

            Try

                Using oStream As New FileStream(source, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Using oReader As New StreamReader(oStream, System.Text.Encoding.Default)

                        Do Until oReader.EndOfStream
                            Dim line As String = oReader.ReadLine()

                            If Not String.IsNullOrEmpty(line) Then

                                If line.Equals(("[RULE]"), StringComparison.OrdinalIgnoreCase) Then
                                    ' The counter only marks that a new rule has started; the
                                    ' RuleModel itself is added lazily when the first assignment
                                    ' after the header arrives.
                                    ruleIndex += 1
                                Else

                                    Dim assignmentIndex As Integer = line.IndexOf("=")
                                    If assignmentIndex <> (-1) Then

                                        ' Splitting at the first "=" keeps any later "=" in the
                                        ' value, so "COND = A=B" gives variable "COND" and value
                                        ' "A=B".
                                        Dim variable As String = line.Substring(0, assignmentIndex).Trim()
                                        Dim value As String = line.Substring(assignmentIndex + 1).Trim()

                                        If ruleIndex > rules.Count Then
                                            rules.Add(New RuleModel())
                                        End If

                                        Select Case variable.ToUpper()

                                            Case "CODE"
                                                rules.Last().Name = value
                                                rules.Last.RuleNotificationOptions.RuleIdentifier = value
                                            Case "MIN"
                                                ' MIN and MAX must be integers; Int32.Parse throws
                                                ' on anything else, and the exception is rethrown to
                                                ' the caller.
                                                rules.Last().Min = Int32.Parse(value)
                                            Case "MAX"
                                                rules.Last().Max = Int32.Parse(value)

                                            Case "COND"
                                                rules.Last().Condition = value

                                            Case "ZONE"
                                                rules.Last().Zone = value

                                            Case "DESC1", "DESC2", "DESC3"
                                                ' The three description lines are joined with no
                                                ' separator, so DESC1 "Over" and DESC2 "Limit" give
                                                ' "OverLimit". This matches SaveRules, which puts
                                                ' the whole description in DESC1 and leaves the
                                                ' other two empty.
                                                rules.Last().Description += value

                                        End Select
                                    End If
                                End If

                            End If

                        Loop

                    End Using
                End Using

            Catch ex As Exception
                Throw ex
            End Try

        End If

        For Each rule In rules
            ' Replaces whatever options object the parse left in place with the database record,
            ' or with defaults when none exists. This makes the database, not the file, the source
            ' of notification settings.
            rule.RuleNotificationOptions = LoadRuleNotificationOptions(rule.Name)
        Next

        Return rules

    End Function

    ''' <summary>
    ''' Looks up the notification options row whose key is the rule name. When no row exists, it
    ''' returns a disabled options object that uses the mail server's default sender and the default
    ''' violation and acknowledgement templates from resources. When a row exists, each blank sender
    ''' or template field is filled with the same defaults, so callers always see a usable address
    ''' and template.
    ''' </summary>
    Private Function LoadRuleNotificationOptions(ByVal name As String) As RuleNotificationOptionsModel
        Dim oSharedConfig = SharedConfigOptions.Create()
        Dim xDefaultFromAddress As String = EmailServerOptions.Create().DefaultFromAddress

        Using oDbContext = QWDbContextFactory.Create(oSharedConfig.Connections, True, True)
            Dim retVal = oDbContext.NotificationEmailRuleOptions.Find(name)
            If retVal Is Nothing Then
                Return New RuleNotificationOptionsModel() With {
                    .RuleIdentifier = name,
                    .Enabled = False,
                    .FromAddress = xDefaultFromAddress,
                    .TextTemplate = My.Resources.NotificationRuleViolationDefaultTextTemplate,
                    .HTMLTemplate = My.Resources.NotificationRuleViolationDefaultHTMLTemplate,
                    .Subject = My.Resources.NotificationRuleViolationDefaultSubject,
                    .AcknowledgementEnabled = False,
                    .AcknowledgementFromAddress = xDefaultFromAddress,
                    .AcknowledgementTextTemplate = My.Resources.NotificationAlarmAcknowledgementDefaultTextTemplate,
                    .AcknowledgementHTMLTemplate = My.Resources.NotificationAlarmAcknowledgementDefaultHTMLTemplate,
                    .RequireAcknowledgement = False
                }
            End If

            Return New RuleNotificationOptionsModel() With {
                .RuleIdentifier = retVal.RuleIdentifier,
                .Enabled = retVal.Enabled,
                .FromAddress = If(String.IsNullOrWhiteSpace(retVal.FromAddress), xDefaultFromAddress, retVal.FromAddress),
                .ToAddress = retVal.ToAddress,
                .Subject = retVal.Subject,
                .TextTemplate = If(String.IsNullOrWhiteSpace(retVal.TextTemplate), My.Resources.NotificationRuleViolationDefaultTextTemplate, retVal.TextTemplate),
                .HTMLTemplate = If(String.IsNullOrWhiteSpace(retVal.HTMLTemplate), My.Resources.NotificationRuleViolationDefaultHTMLTemplate, retVal.HTMLTemplate),
                .AcknowledgementEnabled = retVal.AcknowledgmentEnabled,
                .AcknowledgementFromAddress = If(String.IsNullOrWhiteSpace(retVal.AcknowledgmentFromAddress), xDefaultFromAddress, retVal.AcknowledgmentFromAddress),
                .AcknowledgementToAddress = retVal.AcknowledgmentToAddress,
                .AcknowledgementSubject = retVal.AcknowledgmentSubject,
                .AcknowledgementTextTemplate = If(String.IsNullOrWhiteSpace(retVal.AcknowledgmentTextTemplate), My.Resources.NotificationAlarmAcknowledgementDefaultTextTemplate, retVal.AcknowledgmentTextTemplate),
                .AcknowledgementHTMLTemplate = If(String.IsNullOrWhiteSpace(retVal.AcknowledgmentHTMLTemplate), My.Resources.NotificationAlarmAcknowledgementDefaultHTMLTemplate, retVal.AcknowledgmentHTMLTemplate),
                .RequireAcknowledgement = retVal.RequireAcknowledgment
            }
        End Using
    End Function

    ''' <summary>
    ''' Inserts or updates the database row for one rule's notification options and saves it at
    ''' once. A sender equal to the configured default is stored as Nothing.
    ''' LoadRuleNotificationOptions then fills in whatever default is current at the next load, so a
    ''' later change of the server default reaches rules that never chose their own sender.
    ''' </summary>
    Private Sub SaveRuleNotificationOptions(ByVal options As RuleNotificationOptionsModel)
        Dim oSharedConfig = SharedConfigOptions.Create()
        Dim xDefaultFromAddress As String = EmailServerOptions.Create().DefaultFromAddress

        Using oDbContext = QWDbContextFactory.Create(oSharedConfig.Connections, False, True)
            Dim retVal = oDbContext.NotificationEmailRuleOptions.Find(options.RuleIdentifier)
            If retVal Is Nothing Then
                retVal = New PELTENOR.Data.Models.NotificationEmailRuleOptions() With {
                    .RuleIdentifier = options.RuleIdentifier,
                    .Enabled = options.Enabled,
                    .FromAddress = If(options.FromAddress = xDefaultFromAddress, Nothing, options.FromAddress),
                    .ToAddress = options.ToAddress,
                    .Subject = options.Subject,
                    .TextTemplate = options.TextTemplate,
                    .HTMLTemplate = options.HTMLTemplate,
                    .AcknowledgmentEnabled = options.AcknowledgementEnabled,
                    .AcknowledgmentFromAddress = If(options.AcknowledgementFromAddress = xDefaultFromAddress, Nothing, options.AcknowledgementFromAddress),
                    .AcknowledgmentToAddress = options.AcknowledgementToAddress,
                    .AcknowledgmentSubject = options.AcknowledgementSubject,
                    .AcknowledgmentTextTemplate = options.AcknowledgementTextTemplate,
                    .AcknowledgmentHTMLTemplate = options.AcknowledgementHTMLTemplate,
                    .RequireAcknowledgment = options.RequireAcknowledgement
                }
                ' The new row is only queued here; it is written by SaveChanges below, inside the
                ' same context.
                oDbContext.NotificationEmailRuleOptions.Add(retVal)
            Else
                retVal.Enabled = options.Enabled
                retVal.FromAddress = If(options.FromAddress = xDefaultFromAddress, Nothing, options.FromAddress)
                retVal.ToAddress = options.ToAddress
                retVal.Subject = options.Subject
                retVal.TextTemplate = options.TextTemplate
                retVal.HTMLTemplate = options.HTMLTemplate
                retVal.AcknowledgmentEnabled = options.AcknowledgementEnabled
                retVal.AcknowledgmentFromAddress = If(options.AcknowledgementFromAddress = xDefaultFromAddress, Nothing, options.AcknowledgementFromAddress)
                retVal.AcknowledgmentToAddress = options.AcknowledgementToAddress
                retVal.AcknowledgmentSubject = options.AcknowledgementSubject
                retVal.AcknowledgmentTextTemplate = options.AcknowledgementTextTemplate
                retVal.AcknowledgmentHTMLTemplate = options.AcknowledgementHTMLTemplate
                retVal.RequireAcknowledgment = options.RequireAcknowledgement
            End If

            oDbContext.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Writes one [RULE] block per model, each indented by three spaces, and then saves that rule's
    ''' notification options to the database before moving to the next rule. The whole description
    ''' goes into DESC1, and DESC2 and DESC3 are written empty so LoadRules reads it back unchanged.
    ''' The file is created or truncated before the first rule is written.
    ''' </summary>
    Public Overrides Sub SaveRules(ByVal destination As String, ByVal models As ICollection(Of RuleModel))

        Const cLine = "   {0} = {1}"

        Using stream = New FileStream(destination, FileMode.Create, FileAccess.Write, FileShare.None)
            Using writer = New StreamWriter(stream, System.Text.Encoding.Default)
                For Each model As RuleModel In models
                    writer.WriteLine("[RULE]")
                    writer.WriteLine(cLine, "CODE".PadRight(16), model.Name)
                    writer.WriteLine(cLine, "MIN".PadRight(16), model.Min)
                    writer.WriteLine(cLine, "MAX".PadRight(16), model.Max)
                    writer.WriteLine(cLine, "COND".PadRight(16), model.Condition)
                    writer.WriteLine(cLine, "ZONE".PadRight(16), model.Zone)
                    writer.WriteLine(cLine, "DESC1".PadRight(16), model.Description)
                    writer.WriteLine(cLine, "DESC2".PadRight(16), "")
                    writer.WriteLine(cLine, "DESC3".PadRight(16), "")
                    writer.WriteLine()
                    SaveRuleNotificationOptions(model.RuleNotificationOptions)
                Next
            End Using
        End Using

    End Sub

#End Region

#Region "load and save view schema"
    ''' <summary>
    ''' Reads the view schema from the given source through a ViewSchemaReader that points back to
    ''' this provider, and records the time taken under "LoadViewSchema".
    ''' </summary>
    Public Overrides Function LoadViewSchema(ByVal source As Object) As ViewSchemaModel
        Return New ExecutionTimer(_TimingLogger, "LoadViewSchema").Using(Of ViewSchemaModel)(Function()
                                                                                                    Return (New ViewSchemaReader With {.Source = source, .Provider = Me}).GetSchemaFromCsvFile(Nothing)
                                                                                                End Function)
    End Function

    Private Function GetViewLine(ByVal field As String, ByVal fieldValue As String) As Object
        ' Produces a line such as " NAME<tab><tab>= value" for a view file entry.
        Return String.Format(" {0}{1}{2}= {3}", field, vbTab, vbTab, fieldValue)
    End Function

    ''' <summary>
    ''' Saving is handed to UpdateView; this method only adds the timing wrapper.
    ''' </summary>
    Public Overrides Sub SaveViewSchema(ByVal model As ViewSchemaModel)
        Call New ExecutionTimer(_TimingLogger, "SaveViewSchema").Using(Sub()
                                                                            UpdateView(model)
                                                                        End Sub)
    End Sub
#End Region



#Region "legacy clean application data"
    ''' <summary>
    ''' Overload that takes a cancellation token: it deletes the destination with retries, then
    ''' copies the source over it. The token plays no part in the copy.
    ''' </summary>
    Private Sub CleanApplicationData(ByVal srcFile As String, ByVal dstFile As String, token As CancellationToken)

        Call New ExecutionTimer(_TimingLogger, "CleanApplicationData").Using(Sub()
                                                                                 Dim oFileOps As New PELTENOR.Shared.FileOperations()
                                                                                 oFileOps.DeleteFileWithRetry(dstFile, False)
                                                                                 File.Copy(srcFile, dstFile)
                                                                             End Sub)


    End Sub
    ''' <summary>
    ''' Rewrites an application file by copying it to a fresh temporary file, deleting the original
    ''' with retries, and copying the temporary copy back to the original path. The source must be a
    ''' string path, otherwise an ArgumentException is thrown before any file is touched.
    ''' </summary>
    Public Overrides Sub CleanApplication(source As Object, ByVal token As System.Threading.CancellationToken)
        Call New ExecutionTimer(_TimingLogger, "CleanApplication").Using(Sub()

                                                                             If TypeOf source IsNot String Then
                                                                                 Throw New ArgumentException("Expecting source as a string.", "source")
                                                                             End If

                                                                             Dim oSourceFile As String = CType(source, String)

                                                                             Dim oTempFileName As String = Path.GetTempFileName()

                                                                             'copy
                                                                             File.Copy(oSourceFile, oTempFileName, True)

                                                                             Dim oFileOps As New PELTENOR.Shared.FileOperations()

                                                                             oFileOps.DeleteFileWithRetry(oSourceFile, False)
                                                                             CleanApplicationData(oTempFileName, oSourceFile)


                                                                         End Sub)
    End Sub

    ''' <summary>
    ''' Deletes the destination with retries and then copies the source to it; File.Copy without
    ''' overwrite relies on that deletion having removed the file.
    ''' </summary>
    Private Sub CleanApplicationData(ByVal srcFile As String, ByVal dstFile As String)

        Call New ExecutionTimer(_TimingLogger, "CleanApplicationData").Using(Sub()

                                                                                 Dim oFileOps As New PELTENOR.Shared.FileOperations()
                                                                                 oFileOps.DeleteFileWithRetry(dstFile, False)
                                                                                 File.Copy(srcFile, dstFile)

                                                                             End Sub)

    End Sub
#End Region

    ' Clone, Delete, DeleteApplicationData and Rename are built from LegacyDataProvider.7.vb (the full copies); these stay out.
#If False Then
    Public Overrides Sub CloneApplication(ByVal source As Object, ByVal destination As Object, ByVal title As String, Optional ByVal cloneViews As Boolean = True, Optional ByVal cloneLogs As Boolean = True, Optional ByVal cloneScript As Boolean = True, Optional ByVal cloneData As Boolean = True, Optional ByVal overwrite As Boolean = False)

        Call New ExecutionTimer(_TimingLogger, "CloneApplication").Using(Sub()
                                                                         End Sub)
    End Sub

    Public Overrides Sub DeleteApplication(ByVal source As Object)

        Call New ExecutionTimer(_TimingLogger, "DeleteApplication").Using(Sub()
                                                                          End Sub)

    End Sub

    Public Overrides Sub DeleteApplicationData(ByVal source As Object)

        Call New ExecutionTimer(_TimingLogger, "DeleteApplicationData").Using(Sub()
                                                                                 Dim oFileOps As New FileOperations()
                                                                                 oFileOps.DeleteFileWithRetry(CType(source, String), False)
                                                                             End Sub)

    End Sub

    Public Overrides Sub RenameApplication(fromSource As Object, toSource As Object, newTitle As String)
        Call New ExecutionTimer(_TimingLogger, "RenameApplication").Using(Sub()
                                                                          End Sub)
    End Sub
#End If

#Region "backup and restore"

    ''' <summary>
    ''' Returns the first path that already exists among the destination names made for each listed
    ''' file, or an empty string when none exists. Each destination name is dstFile with its
    ''' extension swapped for the one worked out from the listed file name.
    ''' </summary>
    Private Function GetFileToRenameThatAlreadyExists(ByVal srcFile As String, ByVal files As Dictionary(Of String, String), ByVal dstFile As String) As String
        For Each item In files
            Dim qwExt = GetQWExtensionFromFileName(srcFile, item.Value)
            Dim destinationFileName = Path.ChangeExtension(dstFile, qwExt)
            If File.Exists(destinationFileName) Then
                Return destinationFileName
            End If
        Next

        Return String.Empty
    End Function


    ''' <summary>
    ''' Works out the extension part of a file that belongs to a template. For example, template
    ''' "PLANT.QWT" and file "PLANT.QWV" give ".QWV", and any ".log" file gives ".LOG". The template
    ''' must have a .QWT-style extension, and the file name must start with the template's base
    ''' name; otherwise an ArgumentException is thrown.
    ''' </summary>
    Private Function GetQWExtensionFromFileName(ByVal templateFileName As String, ByVal fileName As String) As Object

        If Path.GetExtension(fileName).ToUpper() = ".LOG" Then
            Return ".LOG"
        End If

        If Not Path.GetExtension(templateFileName).ToUpper().StartsWith(".QWT", StringComparison.InvariantCultureIgnoreCase) Then
            Throw New ArgumentException(String.Format("Invalid template path. Expecting a QWT file name. {0}", templateFileName), NameOf(templateFileName))
        End If
        Dim xTemplateFileNameNoExt As String = Path.GetFileNameWithoutExtension(templateFileName).ToUpper()
        fileName = Path.GetFileName(fileName).ToUpper()
        If Not fileName.StartsWith(xTemplateFileNameNoExt, StringComparison.InvariantCultureIgnoreCase) Then
            Throw New ArgumentException(String.Format("Invalid file path. Expecting a file that matches the template file name. {0}", fileName), NameOf(fileName))
        End If
        ' Every occurrence of the base name is removed from the upper-cased file name, so the
        ' result is upper case.
        Return fileName.Replace(xTemplateFileNameNoExt, "")
    End Function

    ''' <summary>
    ''' Makes a template's stored transaction log path and title match its current file. For
    ''' "C:\QW\A.QWT" the expected log path is "C:\QW\A.LOG". A Nothing title skips the title check.
    ''' The schema is saved only when at least one value changed, so an already consistent template
    ''' is not rewritten.
    ''' </summary>
    Private Sub SyncRenamedApplicationTemplate(ByVal applicationTemplateFile As String, ByVal expectedTitle As String)

        Dim xTransactionLogFileName = System.IO.Path.ChangeExtension(applicationTemplateFile, "LOG")
        Dim updateNeeded As Boolean = False

        Dim oAppSchema = LoadApplicationSchema(applicationTemplateFile)
        If oAppSchema.TransactionLogFile <> xTransactionLogFileName Then
            oAppSchema.TransactionLogFile = System.IO.Path.ChangeExtension(applicationTemplateFile, "LOG")
            updateNeeded = True
        End If

        If expectedTitle IsNot Nothing Then
            If oAppSchema.Title <> expectedTitle Then
                oAppSchema.Title = expectedTitle
                updateNeeded = True
            End If
        End If

        If updateNeeded Then
            SaveApplicationSchemaInternal(oAppSchema, applicationTemplateFile, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Tests whether the given file path is an absolute, rooted path.
    ''' </summary>
    ''' <param name="filePath">The file path to test.</param>
    ''' <returns>True if the path is absolute and rooted, false otherwise.</returns>
    Private Function IsAbsolutePath(filePath As String) As Boolean
        ' Check that the path is non-null and non-empty.
        If String.IsNullOrWhiteSpace(filePath) Then
            ' Blank input counts as not absolute.
            Return False
        End If

        ' Disallow relative paths.
        If Not Path.IsPathRooted(filePath) Then
            ' Paths such as "data\a.log" end here.
            Return False
        End If

        ' Disallow paths beginning with separators.
        If Path.DirectorySeparatorChar = "\"c Then
            ' Windows
            Return filePath.Length >= 3 AndAlso filePath(1) = ":"c AndAlso filePath(2) = "\"c OrElse filePath.StartsWith("\\")
        Else
            ' On systems whose separator is not a backslash, any rooted path is accepted.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Tells whether the given model's transaction log file is considered "custom path" or not.
    ''' A transaction log path is "custom" if it is an absolute path in a different directory than the schema file or with a different base name than the schema file.
    ''' </summary>
    Private Function IsTransactionLogPathCustom(model As ApplicationSchemaModel, application As String) As Boolean
        ' A relative or blank log path is never custom, because it is not compared with the
        ' application's location.
        If Not IsAbsolutePath(model.TransactionLogFile) Then Return False

        ' This is an absolute path, so determine whether it is custom (i.e., different from schema file) or not.
        Dim modelDir = ModelUtils.GetDirectoryNameOrRoot(application).ToUpper()
        Dim modelBase = Path.GetFileNameWithoutExtension(application).ToUpper()
        Dim transLogDir = ModelUtils.GetDirectoryNameOrRoot(model.TransactionLogFile).ToUpper()
        Dim transLogBase = Path.GetFileNameWithoutExtension(model.TransactionLogFile).ToUpper()
        Return modelDir <> transLogDir OrElse modelBase <> transLogBase
    End Function
#End Region

#Region "compress and archive"

    ''' <summary>
    ''' Archives an application by backing it up to a ZIP archive file.
    ''' </summary>
    ''' <param name="source">The path to the source file.</param>
    ''' <param name="archiveSuffix">Suffix to append to the base name of the archive file.</param>
    Public Overrides Sub ArchiveApplication(ByVal source As String, ByVal archiveSuffix As String)
        ' A missing source is only logged, not thrown, so archiving a file that is already gone
        ' does nothing.
        If Not File.Exists(source) Then
            ' Log a warning and exit.
            _Logger.LogWarning("[{name}] Source file does not exist: {srcFile}", "ArchiveApplication", source)
            Exit Sub
        End If

        ' Ensure archive suffix is formatted correctly.
        If Not String.IsNullOrEmpty(archiveSuffix) Then
            archiveSuffix = "_" & archiveSuffix
        End If

        ' Destination directory.
        Dim destination = Path.Combine(ModelUtils.GetDirectoryNameOrRoot(source), "QWArchive")

        ' Create filename
        Dim fileName = Path.GetFileNameWithoutExtension(source)
        Dim archiveFileIndent = String.Format("{0}{1}_", fileName, archiveSuffix)
        ' For source "C:\QW\PLANT.QWT" with suffix "pre", the name becomes "PLANT_pre_" followed
        ' by a 14-digit timestamp, placed in "C:\QW\QWArchive". With an empty suffix it becomes
        ' "PLANT_" followed by the timestamp. Two archives of the same file within one second get
        ' the same name.
        archiveFileIndent = archiveFileIndent & DateTime.Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture)

        ' The sub-directory for each application is maintained to make sure we could have
        ' a valid back of invidual application and at the same time could restore it back
        ' To the proper sub-directory. Thus allowing QW to be designed as portable.
        If Not Directory.Exists(destination) Then
            ' Explicitly handle the retry otherwise it would quickly try/fail this.
            Dim oFileOps = New FileOperations()
            oFileOps.CreateFolderWithRetry(destination)
        End If
        destination = Path.Combine(destination, archiveFileIndent)

        ' The destination passed on has no extension; BackupApplication and the archive writer
        ' decide the final file.
        BackupApplication(source, destination)

    End Sub
    ''' <summary>
    ''' Both arguments are cast with TryCast, so any value that is not a string reaches
    ''' BackupApplicationToArchive as Nothing.
    ''' </summary>
    Public Overrides Sub BackupApplication(ByVal source As Object, ByVal destination As Object)
        Call New ExecutionTimer(_TimingLogger, "BackupApplication").Using(Sub()
                                                                              ' Create the backup archive by zipping the given folder/application.
                                                                              BackupApplicationToArchive(TryCast(source, String), TryCast(destination, String))
                                                                          End Sub)
    End Sub
#End Region

    ''' <summary>
    ''' Extracts every entry of the ZIP file at source into the destination folder. Each output file
    ''' is created with File.Create, which overwrites a file that already exists at that path. The
    ''' start is logged at info level and the end at debug level.
    ''' </summary>
    Public Overrides Sub RestoreApplication(ByVal source As Object, ByVal destination As Object)
        Dim xSrcFile As String = Convert.ToString(source)
        Dim xDstPath As String = Convert.ToString(destination)

        _Logger.LogInfo("[{name}] src:{srcFile} dstPath:{dstPath} - Start", "RestoreApplication", xSrcFile, xDstPath)

        ' Restore the backup archive by un-zipping to the given folder/application.
        Using oZipFile As New ZipFile(File.OpenRead(xSrcFile))
            For Each oEntry As ZipEntry In oZipFile
                ' The entry path is resolved and checked before the file is created, so an entry
                ' that resolves outside the folder throws before anything is written for it.
                Using oOutStream = File.Create(GetEntryDestinationPath(xDstPath, oEntry.Name))
                    oZipFile.GetInputStream(oEntry).CopyTo(oOutStream)
                End Using
            Next
        End Using

        _Logger.LogDebug("[{name}] src:{srcFile} dstPath:{dstPath} - End", "RestoreApplication", xSrcFile, xDstPath)
    End Sub

    ''' <summary>
    ''' Resolves an entry name against the restore folder and returns the full path. The current
    ''' directory is used when the folder is empty, and a trailing separator is added so that
    ''' "C:\Data" does not also match "C:\Data2\x". A name such as "..\x.txt" resolves outside the
    ''' folder and throws InvalidDataException.
    ''' </summary>
    Private Shared Function GetEntryDestinationPath(ByVal baseFolder As String, ByVal entryName As String) As String
        Dim xBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
        If Not xBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            xBase &= Path.DirectorySeparatorChar
        End If
        Dim xTarget As String = Path.GetFullPath(Path.Combine(xBase, entryName))
        If Not xTarget.StartsWith(xBase, StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidDataException(String.Format("Archive entry resolves outside the restore folder. {0}", entryName))
        End If
        Return xTarget
    End Function

    ''' <summary>
    ''' Marks an application as in use by writing a .LOK file beside it, for example "PLANT.LOK" for
    ''' "PLANT.QWT". The file holds three lines: a timestamp, then user@domain (or just the user
    ''' when there is no domain), then the machine name. An existing lock file is left untouched, so
    ''' the first holder's details are kept.
    ''' </summary>
    Public Overrides Sub LockApplication(source As Object)

        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If
        If Not TypeOf (source) Is String Then
            Throw New ArgumentException("Invalid source. Expecting file name as string.")
        End If

        Dim xSrcFile As String = Path.ChangeExtension(source.ToString(), ".LOK")

        _Logger.LogInfo("[{name}] {srcFile} - Start", "LockApplication", xSrcFile)
        If Not File.Exists(xSrcFile) Then
            ' FileShare.Read lets other processes read the lock details while it is being written.
            Using fstream = New FileStream(xSrcFile, FileMode.Create, FileAccess.Write, FileShare.Read)
                Using sw = New StreamWriter(fstream, System.Text.Encoding.ASCII)
                    sw.WriteLine(Global.PELTENOR.LegacyCOM.Interop.QWAccess60.QWFileExtensions.ToNormalizedDateTimeString(DateTime.Now))
                    If Not String.IsNullOrEmpty(Environment.UserDomainName) Then
                        sw.WriteLine("{0}@{1}", Environment.UserName, Environment.UserDomainName)
                    Else : sw.WriteLine(Environment.UserName)
                    End If
                    sw.WriteLine(Environment.MachineName)
                End Using
            End Using
        End If
        _Logger.LogDebug("[{name}] {srcFile} - End", "LockApplication", xSrcFile)
    End Sub

    ''' <summary>
    ''' Removes the .LOK file that matches the source, with retries. A missing lock file is not an
    ''' error, so unlocking twice has no effect.
    ''' </summary>
    Public Overrides Sub UnlockApplicaton(ByVal source As Object)

        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If
        If Not TypeOf (source) Is String Then
            Throw New ArgumentException("Invalid source. Expecting file name as string.")
        End If

        Dim xSrcFile As String = Path.ChangeExtension(source.ToString(), ".LOK")

        _Logger.LogInfo("[{name}] {srcFile} - Start", "UnlockApplicaton", xSrcFile)
        If File.Exists(xSrcFile) Then
            Dim oFileOps = New FileOperations()
            oFileOps.DeleteFileWithRetry(xSrcFile)
        End If
        _Logger.LogDebug("[{name}] {srcFile} - End", "UnlockApplicaton", xSrcFile)
    End Sub

End Class
