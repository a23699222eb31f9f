' Records the schema differences between an old and a new application model in two logs, a
' tab-delimited change log and a message log, both opened against the new model's file name.
' CompareFields opens both logs and writes a header. It then compares application-level properties
' by reflection and walks the fields to log additions, moves, deletions and property edits, and it
' closes the logs only after every entry is written. LogUpdateApplicationAfterTask follows the
' same open, header, write and close sequence for one task entry. CopyRelatedApplication deals
' with the related external files when the model's directory has changed.
Imports System.ComponentModel
Imports System.IO
Imports Lorvilor.QualityWindow.Core
Imports Lorvilor.QualityWindow.Data
Imports Lorvilor.QualityWindow.LegacyCOM.Interop
Imports Lorvilor.QualityWindow.Models
Imports QW.Logging

Partial Public Class LegacyDataProvider
    Inherits DataProvider

#Region "Comparison between schema model and legacy object"

    'LOGGING
    Private Sub CompareFields(ByVal newModel As ApplicationSchemaModel, ByVal oldModel As ApplicationSchemaModel)
        ' LogTimer is not read again in this method.
        Dim LogTimer As New ExecutionTimer
        Dim UserName As String = ""
        Dim changeLogFile = New QWtool60.ChangeLogWriter
        Dim messageLogFile = New QWtool60.MessageLogWriter
        Dim changeLogFilePath = newModel.FileName
        ' The tab delimiter is set before the change log is opened or any row is written.
        changeLogFile.delimiter = vbTab
        OpenChangeLogFile(changeLogFilePath, changeLogFile)
        OpenMessageLogFile(changeLogFilePath, messageLogFile)
        ' The user name is resolved once and reused in every change-log row of this comparison.
        UserName = GetCurrentUserForLogs(newModel)
        WriteMessageLogHeader(messageLogFile, newModel, changeLogFilePath, UserName)
        ' With no old model the application is treated as new: a single CREATE APPLICATION entry
        ' is written, and the field loop below also logs every field as added because it tests
        ' oldModel Is Nothing too.
        If oldModel Is Nothing Then
            messageLogFile.WriteMessage2("CREATE APPLICATION", $"FILENAME : '{newModel.FileName}'")
            ' Version is written with four decimals, for example 1.5 becomes "1.5000".
            changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", newModel.Version.ToString("0.0000"), "CREATE APPLICATION", "SCHEMA", "", "FILENAME", "", newModel.FileName)
        Else
            'Application Template
            For Each templateProperty In GetType(ApplicationSchemaModel).GetProperties(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)
                'skip
                If (templateProperty.Name = "Version") _
                                OrElse (templateProperty.Name = "ApplicationID") _
                                OrElse (templateProperty.Name = "Fields") _
                                OrElse (templateProperty.Name = "Rules") _
                                OrElse (templateProperty.Name = "StoredQueries") _
                                OrElse (templateProperty.Name = "Script") _
                                OrElse (templateProperty.Name = "ScriptReferencesUpdated") _
                                OrElse (templateProperty.Name = "LastDateTime") _
                                OrElse (templateProperty.Name = "FirstDateTime") _
                Then
                    ' Fields are diffed field by field further down, and the other listed names
                    ' are left out of the application-level comparison altogether. This call has
                    ' no DeclaredOnly flag, so inherited public properties are compared as well.
                    Continue For
                End If

                Dim propertyObjectValue As Object
                Dim templateObjectValue As Object
                Dim propertyHasChanged As Boolean = False

                ' Write-only properties are skipped because GetValue on them would throw.
                If (templateProperty.CanRead = False) Then
                    Continue For
                End If

                ' Enum values are turned into their member names with "G" before comparing, so the
                ' comparison and the log both use names rather than numbers.
                If templateProperty.PropertyType.IsEnum Then
                    propertyObjectValue = System.Enum.Format(templateProperty.PropertyType, templateProperty.GetValue(oldModel, Nothing), "G")
                    templateObjectValue = System.Enum.Format(templateProperty.PropertyType, templateProperty.GetValue(newModel, Nothing), "G")
                Else
                    propertyObjectValue = templateProperty.GetValue(oldModel, Nothing)
                    templateObjectValue = templateProperty.GetValue(newModel, Nothing)
                End If
                Try
                    ' The late-bound VB comparison treats Nothing as an empty string, so Nothing
                    ' against "" counts as unchanged. Values that cannot be compared throw, and
                    ' because the exception is swallowed, propertyHasChanged stays False and no
                    ' row is written.
                    propertyHasChanged = (propertyObjectValue <> templateObjectValue)
                Catch ex As Exception
                End Try

                If propertyHasChanged Then
                    'Template Property Changed
                    changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", newModel.Version.ToString("0.0000"), "SCHEMA", "TEMPLATE", templateProperty.GetCategoryValue(), templateProperty.GetNameValue(), propertyObjectValue, templateObjectValue)
                    messageLogFile.WriteMessage("TEMPLATE", templateProperty.GetNameValue(), propertyObjectValue, templateObjectValue)
                End If
            Next
        End If
        Dim curField As FieldSchemaModel
        ' A FieldID of -1 marks a field with no earlier counterpart. Otherwise a FieldID that
        ' differs from VariableNumber is logged as a move. For example, FieldID 3 with
        ' VariableNumber 5 logs "from V3 to V5". The ElseIf ensures that an added field is never
        ' also reported as moved.
        For Each curField In newModel.Fields
            If oldModel Is Nothing OrElse curField.FieldID = -1 Then
                changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", newModel.Version.ToString("0.0000"), "ADDED VARIABLE", "TEMPLATE", "VARIABLES", "NAME", "", curField.Name)
                messageLogFile.WriteMessage2("VARIABLES", $"ADDED '{curField.Name}' to V{curField.VariableNumber}")
                ' Every custom property of an added field is logged as ADDED PROPERTY with an
                ' empty old value.
                For Each kvp As KeyValuePair(Of String, String) In curField.Properties
                    changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", newModel.Version.ToString("0.0000"), "ADDED PROPERTY", "VARIABLE", curField.Name, kvp.Key, "", kvp.Value)
                    messageLogFile.WriteMessage($"VARIABLE '{curField.Name}'", $"PROPERTY '{kvp.Key}'", "", kvp.Value)
                Next
            ElseIf curField.FieldID <> curField.VariableNumber Then
                changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", newModel.Version.ToString("0.0000"), "MOVED VARIABLE", "TEMPLATE", "VARIABLES", "VARIABLE NUMBER", "V" & curField.FieldID, "V" & curField.VariableNumber)
                messageLogFile.WriteMessage2("VARIABLES", $"MOVED '{curField.Name}' from V{curField.FieldID} to V{curField.VariableNumber}")
            End If
        Next

        If Not oldModel Is Nothing Then
            ' DeclaredOnly limits the comparison to properties declared on FieldSchemaModel
            ' itself. The list is built once, outside the loop over old fields.
            Dim templateProperties() As System.Reflection.PropertyInfo = GetType(FieldSchemaModel).GetProperties(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.DeclaredOnly)
            For Each curOldField As FieldSchemaModel In oldModel.Fields
                ' Old and new fields are matched on FieldID. If no match is found, FirstOrDefault
                ' returns Nothing and the field is logged as deleted. If several new fields share
                ' the ID, only the first is compared.
                Dim curNewField As FieldSchemaModel = (From t In newModel.Fields Where t.FieldID = curOldField.FieldID).FirstOrDefault
                If curNewField Is Nothing Then
                    changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", newModel.Version.ToString("0.0000"), "DELETED VARIABLE", "TEMPLATE", "VARIABLES", "VARIABLE", curOldField.Name, "")
                    messageLogFile.WriteMessage2("VARIABLES", $"DELETED '{curOldField.Name}'")
                Else
                    For Each templateProperty In templateProperties
                        'skip
                        If (templateProperty.Name = "Category") _
                        OrElse (templateProperty.Name = "CrossReference") _
                        Then
                            Continue For
                        End If

                        Dim propertyObjectValue As Object
                        Dim templateObjectValue As Object
                        Dim propertyHasChanged As Boolean = False

                        If (templateProperty.CanRead = False) Then
                            Continue For
                        End If

                        ' The outer Try isolates each property. A reflection failure is passed to
                        ' LogException, and the loop continues with the next property.
                        Try
                            propertyObjectValue = templateProperty.GetValue(curOldField, Nothing)
                            templateObjectValue = templateProperty.GetValue(curNewField, Nothing)
                            Try
                                ' Raw values are compared here. Unlike the application-level loop,
                                ' enum values are formatted to names only when they are written.
                                propertyHasChanged = (propertyObjectValue <> templateObjectValue)
                            Catch ex As Exception
                            End Try
                            If propertyHasChanged Then
                                If templateProperty.PropertyType.IsEnum Then
                                    'Variable Property Changed
                                    changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", newModel.Version.ToString("0.0000"), templateProperty.GetCategoryValue(), "VARIABLE", curNewField.Name, templateProperty.GetNameValue(), System.Enum.Format(templateProperty.PropertyType, propertyObjectValue, "G"), System.Enum.Format(templateProperty.PropertyType, templateObjectValue, "G"))
                                    messageLogFile.WriteMessage($"VARIABLE '{curNewField.Name}'", templateProperty.GetNameValue(), System.Enum.Format(templateProperty.PropertyType, propertyObjectValue, "G"), System.Enum.Format(templateProperty.PropertyType, templateObjectValue, "G"))
                                Else
                                    'Variable Property Changed
                                    changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", newModel.Version.ToString("0.0000"), templateProperty.GetCategoryValue(), "VARIABLE", curNewField.Name, templateProperty.GetNameValue(), propertyObjectValue, templateObjectValue)
                                    messageLogFile.WriteMessage($"VARIABLE '{curNewField.Name}'", templateProperty.GetNameValue(), propertyObjectValue, templateObjectValue)
                                End If
                            End If
                        Catch ex As Exception
                            LogException(ex)
                        End Try
                    Next

                    'foreach new field properties
                    Dim curFieldNewProperties = (From kvp As KeyValuePair(Of String, String) In curNewField.Properties Where curOldField.Properties.ContainsKey(kvp.Key) = False).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
                    'foreach removed field properties
                    Dim curFieldRemovedProperties = (From kvp As KeyValuePair(Of String, String) In curOldField.Properties Where curNewField.Properties.ContainsKey(kvp.Key) = False).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
                    'foreach modified field properties
                    Dim curFieldChangedProperties = (From kvp As KeyValuePair(Of String, String) In curNewField.Properties Where curOldField.Properties.ContainsKey(kvp.Key) AndAlso curOldField.Properties(kvp.Key) <> kvp.Value).ToDictionary(Function(kvp) kvp.Key, Function(kvp) New With {.OldValue = curOldField.Properties(kvp.Key), .NewValue = kvp.Value})

                    'new property - added
                    For Each kvp In curFieldNewProperties
                        changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", newModel.Version.ToString("0.0000"), "ADDED PROPERTY", "VARIABLE", curNewField.Name, kvp.Key, "", kvp.Value)
                        messageLogFile.WriteMessage($"VARIABLE '{curNewField.Name}'", $"PROPERTY '{kvp.Key}'", "", kvp.Value)
                    Next

                    'old property - removed
                    For Each kvp In curFieldRemovedProperties
                        ' A removed property keeps its old value and gets an empty new value. Its
                        ' message entry identifies the field by its variable number rather than by
                        ' name.
                        changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", newModel.Version.ToString("0.0000"), "REMOVED PROPERTY", "VARIABLE", curNewField.Name, kvp.Key, kvp.Value, "")
                        messageLogFile.WriteMessage2("CUSTOM PROPERTY", $"REMOVED '{kvp.Key}' with value '{kvp.Value}' from V{curNewField.VariableNumber}")
                    Next

                    'old property and different value - changed
                    For Each kvp In curFieldChangedProperties
                        changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", newModel.Version.ToString("0.0000"), "MODIFIED PROPERTY", "VARIABLE", curNewField.Name, kvp.Key, kvp.Value.OldValue, kvp.Value.NewValue)
                        messageLogFile.WriteMessage($"VARIABLE '{curNewField.Name}'", $"PROPERTY '{kvp.Key}'", kvp.Value.OldValue, kvp.Value.NewValue)
                    Next
                End If
            Next
        End If
        ' Both writers are closed only after the application, field and custom-property entries
        ' have all been written.
        changeLogFile.CloseLog()
        messageLogFile.CloseLog()
        changeLogFile = Nothing
        messageLogFile = Nothing
    End Sub

    ''' <summary>
    ''' Writes one task entry to each log. The optional old value, new value and target default to
    ''' empty strings, and the change-log row carries taskDescription in its name column.
    ''' </summary>
    Protected Sub LogUpdateApplicationAfterTask(ByVal newModel As ApplicationSchemaModel, ByVal oldModel As ApplicationSchemaModel, taskName As String, taskDescription As String, Optional oldValue As String = "", Optional newValue As String = "", Optional taskTarget As String = "")
        Dim LogTimer As New ExecutionTimer
        Dim UserName As String = ""
        Dim messageLogFile = New QWtool60.MessageLogWriter
        Dim changeLogFile = New QWtool60.ChangeLogWriter

        ' Every step, including resolving the user and opening the files, is inside the Try. A
        ' failure is passed to LogException instead of reaching the caller, and the Finally closes
        ' both writers.
        Try
            UserName = GetCurrentUserForLogs(newModel)
            OpenMessageLogFile(newModel.FileName, messageLogFile)
            changeLogFile.delimiter = vbTab
            OpenChangeLogFile(newModel.FileName, changeLogFile)
            WriteMessageLogHeader(messageLogFile, newModel, newModel.FileName, UserName)

            messageLogFile.WriteMessage(taskName, taskDescription, oldValue, newValue)
            ' CStr is used here instead of the four-decimal format, so a version of 1.5 appears as
            ' "1.5" rather than "1.5000".
            changeLogFile.WriteLog(DateTime.Now, UserName, "MAIN", CStr(newModel.Version), taskName, taskTarget, "", taskDescription, oldValue, newValue)

        Catch ex As Exception
            LogException(ex)
        Finally
            messageLogFile.CloseLog()
            messageLogFile = Nothing
            changeLogFile.CloseLog()
            changeLogFile = Nothing
        End Try
    End Sub

    Protected Sub CopyRelatedApplication(newModel As ApplicationSchemaModel, oldModelFileName As String, eraseDest As Boolean)
        ' A Nothing list means there are no related files to handle.
        Dim relatedFiles As List(Of String) = newModel.GetRelatedApplicationExternalFiles()
        If Not relatedFiles Is Nothing Then
            Dim oldDirectory = ModelUtils.GetDirectoryNameOrRoot(oldModelFileName)
            Dim newDirectory = ModelUtils.GetDirectoryNameOrRoot(newModel.FileName)

            ' Directories are compared case-insensitively with the invariant culture. When the
            ' model stays in the same directory, nothing is copied.
            If (Not oldDirectory.Equals(newDirectory, StringComparison.InvariantCultureIgnoreCase)) Then
                For Each fileName In relatedFiles
                    ' Only files in the new model's directory are passed on, each with a path of
                    ' the same file name in the old model's directory plus eraseDest. For example,
                    ' with the new model in C:\B and the old one in C:\A, related files C:\B\x.dat
                    ' and D:\y.dat give a single call for x.dat with target C:\A\x.dat.
                    If (String.Equals(ModelUtils.GetDirectoryNameOrRoot(fileName), ModelUtils.GetDirectoryNameOrRoot(newModel.FileName), StringComparison.InvariantCultureIgnoreCase)) Then
                        'Only copy those on the same Conn_Dir as the application file, as the rest refer to files on user Conn_Dir. Those files should not be copied.
                        Me.CopyReplace(fileName, Path.Combine(oldDirectory, Path.GetFileName(fileName)), eraseDest, False)
                    End If
                Next
            End If
        End If
    End Sub
#End Region
End Class
