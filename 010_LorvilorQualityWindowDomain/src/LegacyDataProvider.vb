' Reads and writes three kinds of file-based data: directory listings and statistic definitions
' stored as line-oriented "[SECTION]" plus "KEY = value" text, and popup tables stored as sibling
' files that share a base name with the extensions .QPT, .QPI and .QPD. The .QPT file is a quoted
' text schema, and the .QPD file is a dBase table that the QWtool60 dBase component opens, fills
' and closes. Popup saves write to a "$"-prefixed name in the same folder and then copy each
' produced file over the target and delete the temporary one, so the target files are only
' replaced once writing has finished. Statistics are built from an embedded resource and merged
' with an optional file on disk. Most failures are rethrown to the caller, and some are also
' passed to LogException first.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text
Imports Lorvilor.QualityWindow.Models
Imports QWtool60

Partial Public Class LegacyDataProvider
    Inherits DataProvider

    ''' <summary>
    ''' Shared by all instances of the provider; the second logger is built for the same type with
    ''' the extra True constructor argument.
    ''' </summary>
    Private Shared ReadOnly _Logger As New QW.Logging.QWLogger(GetType(LegacyDataProvider))
    Private Shared ReadOnly _TimingLogger As New QW.Logging.QWLogger(GetType(LegacyDataProvider), True)

#Region "Directory"

    ''' <summary>
    ''' Parses the file line by line into one model. A "[DIRECTORY]" section supplies CAPTION and
    ''' USERGROUPS, and each "[FILE]" header begins another DirectoryItemModel that TITLE, FILENAME,
    ''' VIEWNAME and ACCESS fill in. Keys that are not recognised are ignored.
    ''' </summary>
    Public Overrides Function LoadDirectory(ByVal source As Object) As DirectoryModel
        Dim model As New DirectoryModel
        Dim line As String = Nothing
        Dim section As String = ""
        Dim propertyName As String = ""
        Dim value As String = ""
        Dim index As Integer = -1
        Dim fileCount As Integer = 0

        ' A blank or missing path is not an error; the caller gets an empty model with FileName
        ' left unset.
        If Not String.IsNullOrEmpty(CStr(source)) AndAlso File.Exists(CStr(source)) Then
            model.FileName = CStr(source)

            Try
                Using fs As New FileStream(CStr(source), FileMode.Open, FileAccess.Read, FileShare.Read)
                    Using r As New StreamReader(fs, Encoding.Default)
                        Do While Not r.EndOfStream
                            line = r.ReadLine

                            If String.IsNullOrWhiteSpace(line) Then
                                Continue Do
                            End If

                            ' Any line starting with "[" becomes the current section even when it
                            ' is not recognised, so keys under an unknown header are skipped.
                            ' Header lines are not trimmed, so a header with trailing spaces
                            ' matches neither known section.
                            If line.StartsWith("[") Then
                                'section start
                                section = line
                                ' fileCount counts "[FILE]" headers, and the item itself is only
                                ' created when the first key of that section arrives.
                                If section.Equals("[FILE]", StringComparison.InvariantCultureIgnoreCase) Then
                                    fileCount += 1
                                End If
                            Else
                                ' The line is split at the first "=", so values may contain "=":
                                ' "TITLE = a=b" gives the name "TITLE" and the value "a=b". Lines
                                ' without "=" are ignored.
                                index = line.IndexOf("=")
                                If index <> -1 Then
                                    propertyName = line.Substring(0, index).Trim()
                                    value = line.Substring(index + 1).Trim()

                                    If section.Equals("[DIRECTORY]", StringComparison.InvariantCultureIgnoreCase) Then
                                        If propertyName.Equals("CAPTION", StringComparison.InvariantCultureIgnoreCase) Then
                                            model.Caption = value
                                        ElseIf propertyName.Equals("USERGROUPS", StringComparison.InvariantCultureIgnoreCase) Then
                                            ' Entries are appended without trimming, so "A, B"
                                            ' yields "A" and " B". An empty value adds one empty
                                            ' string.
                                            model.UserGroups.AddRange(value.Split(","c))
                                        End If
                                    ElseIf section.Equals("[FILE]", StringComparison.InvariantCultureIgnoreCase) Then
                                        ' A new item is added only while more "[FILE]" headers
                                        ' have been seen than items exist, so in a normal file the
                                        ' first key of each section creates its item and the later
                                        ' keys fill model.DirectoryItems.Last.
                                        If fileCount > model.DirectoryItems.Count Then
                                            model.DirectoryItems.Add(New DirectoryItemModel)
                                        End If

                                        ' The key comparison uses ToUpper, which makes it
                                        ' case-insensitive like the section checks.
                                        Select Case propertyName.ToUpper
                                            Case "TITLE"
                                                model.DirectoryItems.Last.Title = value
                                            Case "FILENAME"
                                                model.DirectoryItems.Last.FileName = value
                                            Case "VIEWNAME"
                                                model.DirectoryItems.Last.ViewName = value
                                            Case "ACCESS"
                                                model.DirectoryItems.Last.AccessRights = value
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

        Return model
    End Function

    ''' <summary>
    ''' Writes the same format LoadDirectory reads, overwriting model.FileName. Key names are padded
    ''' to 16 characters, for example "   CAPTION          = Sales". Because the loader trims around
    ''' "=", the padding reads back cleanly. User groups are joined with ",", so a group name
    ''' containing a comma comes back as two groups.
    ''' </summary>
    Public Overrides Sub SaveDirectory(ByVal model As DirectoryModel)
        Const line As String = "   {0} = {1}"

        Try
            Using fs As New FileStream(model.FileName, FileMode.Create, FileAccess.Write, FileShare.None)
                Using w As New StreamWriter(fs, Encoding.Default)
                    w.WriteLine("[DIRECTORY]")
                    w.WriteLine(line, "CAPTION".PadRight(16), model.Caption)
                    w.WriteLine(line, "USERGROUPS".PadRight(16), String.Join(",", model.UserGroups.ToArray()))
                    w.WriteLine()
                    For Each item As DirectoryItemModel In model.DirectoryItems
                        w.WriteLine("[FILE]")
                        w.WriteLine(line, "TITLE".PadRight(16), item.Title)
                        w.WriteLine(line, "FILENAME".PadRight(16), item.FileName)
                        w.WriteLine(line, "VIEWNAME".PadRight(16), item.ViewName)
                        w.WriteLine(line, "ACCESS".PadRight(16), item.AccessRights)
                        w.WriteLine()
                    Next
                End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Popup"

    ''' <summary>
    ''' Only the schema is loaded here. The source is mapped to its .QPT sibling, and Nothing is
    ''' returned for a blank path or a missing schema file.
    ''' </summary>
    Public Overrides Function LoadPopup(ByVal source As Object) As PopupSchemaModel
        Dim schemaFileName As String = ""
        Dim dataFileName As String = ""

        If String.IsNullOrWhiteSpace(CStr(source)) Then
            Return Nothing
        End If

        schemaFileName = Path.ChangeExtension(CStr(source), ".QPT")
        dataFileName = Path.ChangeExtension(CStr(source), ".QPD")

        If Not File.Exists(schemaFileName) Then
            Return Nothing
        End If

        Return LoadPopupSchema(schemaFileName)
    End Function

    ''' <summary>
    ''' Reads the .QPD dBase table into model.Records, with rows sorted ascending on column 1, the
    ''' encoded key. Keys use two characters per level, so the decoded width is LevelCount * 2.
    ''' Column values from 2 upward are stored in Values under their column number, and this is the
    ''' same indexing SavePopupInternal writes back. Ordinal follows the sorted row order.
    ''' </summary>
    Private Sub LoadPopupData(ByVal model As PopupSchemaModel, ByVal qpd As String)
        Dim popupTable As dBase
        Dim tableValues As Object
        popupTable = New dBase
        popupTable.OpenMode = OpenModes.FileReadOnly
        With popupTable
            .OpenFile(qpd)
            tableValues = .GetTableValues
            tableValues = .SortTableValues(tableValues, 1, SortOrders.SortAscending)
            For row As Integer = 1 To .RecordCount
                Dim record As New PopupRecordModel()
                record.Popup = model
                record.PopupID = model.PopupID
                record.Key = .DecodeKey(tableValues(1, row), model.LevelCount * 2)
                record.ParentKey = ""
                With record
                    ' The level is derived from the key length: the key "0103" gives Level 2 and
                    ' ParentKey "01", while a one-level key such as "01" keeps an empty ParentKey.
                    .Level = .Key.Length / 2
                    If .Level > 1 Then
                        .ParentKey = .Key.ToString().Substring(0, (.Level * 2) - 2)
                    End If
                    For i As Integer = 2 To popupTable.Fields.Count
                        .Values(i) = tableValues(i, row)
                    Next
                    .Ordinal = row
                End With
                model.Records.Add(record)
            Next

            ' A failure while closing is only logged, and the COM object is released in Finally
            ' whether or not the close succeeded.
            Try
                .CloseFile()
            Catch ex As Exception
                Me.LogException(ex)
            Finally
                ModelUtils.SafeReleaseComObject(popupTable, "dBase")
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Parses the .QPT text schema. The first line is the quoted title, then the level count, then
    ''' one "x,"name"" line per level, then the field count, then one "offset,length,"display"" line
    ''' per field. A malformed or short file makes Parse or an index fail, and the exception is
    ''' logged and rethrown.
    ''' </summary>
    Public Overrides Function LoadPopupSchema(ByVal source As Object) As PopupSchemaModel
        Dim model As PopupSchemaModel = Nothing
        Dim popupTextFile As String = ""
        Dim line As String = ""

        If String.IsNullOrWhiteSpace(CStr(source)) Then
            Return model
        End If

        popupTextFile = Path.ChangeExtension(CStr(source), ".QPT")
        If Not File.Exists(popupTextFile) Then
            Return model
        End If

        model = New PopupSchemaModel
        ' FileName keeps the path exactly as the caller gave it rather than the .QPT path; the
        ' save methods derive the sibling file names from it.
        model.FileName = CStr(source)
        model.PopupID = 1
        Try
            Using fs As New FileStream(popupTextFile, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using r As New StreamReader(fs, Encoding.Default)
                    Dim parts() As String
                    'first line is title
                    line = r.ReadLine()
                    If Not String.IsNullOrEmpty(line) Then
                        ' Trim(Chr(34)) strips double quotes only from the two ends of the line.
                        model.Title = line.Trim(Chr(34))
                    End If
                    'second line is the number of levels
                    line = r.ReadLine()
                    Dim levelCount As Integer = Integer.Parse(line)
                    For i As Integer = 1 To levelCount
                        line = r.ReadLine()
                        parts = line.Split(","c)
                        ' Only the quoted second column is read. PopupLevelID and Level are both
                        ' the 1-based position in the file.
                        model.Levels.Add(New PopupLevelSchemaModel With {.PopupLevelID = i, .Level = i, .Value = parts(1).Trim(Chr(34))})
                    Next
                    'after levels is number of fields
                    line = r.ReadLine()
                    Dim fieldCount As Integer = Integer.Parse(line)
                    For i As Integer = 1 To fieldCount
                        line = r.ReadLine()
                        parts = line.Split(","c)
                        ' Field names are generated as FIELD1, FIELD2 and so on rather than read
                        ' from the file, and the first column (the start offset) is ignored
                        ' because the save code rebuilds it from the lengths.
                        model.Fields.Add(New PopupFieldSchemaModel With {.PopupFieldID = i, .Length = Integer.Parse(parts(1)), .Name = "FIELD" & i, .DisplayName = parts(2).Trim(Chr(34))})
                    Next
                End Using
            End Using
        Catch ex As Exception
            Me.LogException(ex)
            Throw ex
        End Try

        Return model
    End Function

    ''' <summary>
    ''' Saves the schema and the data under a temporary name and then replaces the real files. For
    ''' the extensionless path "C:\P\Cust", fileName becomes "C:\P\Cust.QPT" and destFileName
    ''' becomes "C:\P\$Cust.QPT". The resulting "$Cust.QPT" and "$Cust.QPD" are then copied over
    ''' "Cust.QPT" and "Cust.QPD". If SavePopupInternal throws, the copy steps are never reached and
    ''' the existing files keep their content.
    ''' </summary>
    Public Overrides Sub SavePopup(ByVal model As PopupSchemaModel)
        Dim fileName As String = model.FileName

        If Not Path.HasExtension(fileName) Then
            fileName = Path.ChangeExtension(fileName, ".QPT")
        End If

        Dim destFileName As String = Path.Combine(ModelUtils.GetDirectoryNameOrRoot(fileName), "$" & Path.GetFileNameWithoutExtension(fileName))
        destFileName = Path.ChangeExtension(destFileName, ".QPT")

        SavePopupInternal(model, fileName, destFileName)

        model.PopupID = 1

        'rename destination file to the original/supplied filename
        If File.Exists(Path.ChangeExtension(destFileName, ".QPT")) Then
            File.Copy(Path.ChangeExtension(destFileName, ".QPT"),
                Path.ChangeExtension(fileName, ".QPT"), True)
            File.Delete(Path.ChangeExtension(destFileName, ".QPT"))
        End If
        If File.Exists(Path.ChangeExtension(destFileName, ".QPI")) Then
            File.Copy(Path.ChangeExtension(destFileName, ".QPI"),
                Path.ChangeExtension(fileName, ".QPI"), True)
            File.Delete(Path.ChangeExtension(destFileName, ".QPI"))
        End If
        If File.Exists(Path.ChangeExtension(destFileName, ".QPD")) Then
            File.Copy(Path.ChangeExtension(destFileName, ".QPD"),
                Path.ChangeExtension(fileName, ".QPD"), True)
            File.Delete(Path.ChangeExtension(destFileName, ".QPD"))
        End If
    End Sub

    ''' <summary>
    ''' Uses the same temporary-name scheme as SavePopup but replaces only the .QPT file; any
    ''' existing .QPD and .QPI files are left as they are.
    ''' </summary>
    Public Overrides Sub SavePopupSchema(ByVal model As PopupSchemaModel)
        Dim fileName As String
        Dim destFileName As String
        fileName = model.FileName
        If Not Path.HasExtension(fileName) Then
            fileName = Path.ChangeExtension(fileName, ".QPT")
        End If

        destFileName = Path.Combine(ModelUtils.GetDirectoryNameOrRoot(fileName), "$" & Path.GetFileNameWithoutExtension(fileName))
        destFileName = Path.ChangeExtension(destFileName, ".QPT")

        SavePopupSchemaInternal(model, destFileName)

        If File.Exists(destFileName) Then
            Try
                File.Copy(destFileName, Path.ChangeExtension(fileName, ".QPT"), True)
                File.Delete(destFileName)
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the inverse of the format LoadPopupSchema reads. The first column of every level line
    ''' is always "2", which is the per-level key width. Field offsets start right after the key:
    ''' with 2 levels and fields of length 10 and 5, ordinal starts at 1 + 2*2 = 5, giving the lines
    ''' "5,10,..." and "15,5,...". PopupID is set to 1 only if writing completes.
    ''' </summary>
    Private Sub SavePopupSchemaInternal(ByVal model As PopupSchemaModel, ByVal destFileName As String)
        Dim ordinal As Integer = 0
        Try
            Using fs As New FileStream(destFileName, FileMode.Create, FileAccess.Write, FileShare.None)
                Using w As New StreamWriter(fs, Encoding.Default)
                    w.WriteLine(QuoteValue(model.Title))
                    w.WriteLine(model.Levels.Count.ToString())
                    For Each level As PopupLevelSchemaModel In model.Levels
                        w.WriteLine("{0},{1}", "2", QuoteValue(level.Value))
                    Next

                    w.WriteLine(model.Fields.Count.ToString())
                    ordinal = 1 + (2 * model.Levels.Count)
                    For Each field As PopupFieldSchemaModel In model.Fields
                        w.WriteLine("{0},{1},{2}", ordinal, field.Length, QuoteValue(field.DisplayName))
                        ordinal += field.Length
                    Next
                End Using
            End Using
            model.PopupID = 1
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes the schema first and then creates the .QPD table beside destFileName. Column 1 is
    ''' POPUP_CODE, which is 2 * LevelCount characters wide, followed by one character column per
    ''' model field at that field's length. Each record's key is encoded into column 1, and
    ''' Values(2) through Values(FieldCount + 1) fill the remaining columns in order.
    ''' </summary>
    Private Sub SavePopupInternal(ByVal model As PopupSchemaModel, ByVal sourcefilename As String, ByVal destFileName As String)
        Dim record As PopupRecordModel
        Dim db As dBase
        SavePopupSchemaInternal(model, destFileName)
        db = New dBase
        db.OpenMode = OpenModes.FileCreate
        db.Fields.Add("POPUP_CODE", "C", 2 * model.LevelCount, 0, 0)
        For i As Integer = 0 To model.Fields.Count - 1
            db.Fields.Add(model.Fields(i).Name, "C", model.Fields(i).Length, 0, 0)
        Next

        db.OpenFile(Path.ChangeExtension(destFileName, ".QPD"))
        For i As Integer = 0 To model.RecordCount - 1
            record = model.Records(i)
            ' InitRecord is called before each record's columns are set, and PutRecord(0) then
            ' stores the record.
            db.InitRecord()
            db(1) = db.EncodeKey(record.Key, 2 * model.LevelCount)
            For k As Integer = 1 To model.FieldCount
                db(k + 1) = record.Values(k + 1)
            Next
            db.PutRecord(0)
        Next

        Try
            db.CloseFile()
        Catch ex As Exception
            Me.LogException(ex)
        Finally
            ModelUtils.SafeReleaseComObject(db, "dBase")
        End Try
    End Sub

    ''' <summary>
    ''' Clone a popup from one file to another. Include the QPT, QPI, and QPD file
    ''' </summary>
    ''' <param name="source">Must be a string</param>
    ''' <param name="destination">Must be a string</param>
    ''' <remarks></remarks>
    Public Overrides Sub ClonePopup(ByVal source As Object, ByVal destination As Object)
        Dim fromFile As String = ""
        Dim toFile As String = ""

        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If
        If destination Is Nothing Then
            Throw New ArgumentNullException("destination")
        End If

        ' A non-string source leaves fromFile empty. Path.ChangeExtension returns the empty path
        ' unchanged, so the existence check below fails with FileNotFoundException.
        If TypeOf (source) Is String Then
            fromFile = source.ToString
        End If

        If TypeOf (destination) Is String Then
            toFile = destination.ToString
        End If


        'doesn't exist
        If Not File.Exists(Path.ChangeExtension(fromFile, ".QPT")) Then
            Throw New FileNotFoundException("File not found.", Path.ChangeExtension(fromFile, ".QPT"))
        End If

        'already exists
        If File.Exists(Path.ChangeExtension(toFile, ".QPT")) Then
            Throw New ArgumentException("The destination file already exists.")
        End If


        ' The .QPI and .QPD files are optional; each one is copied only if it exists next to the
        ' source.
        If File.Exists(Path.ChangeExtension(fromFile, ".QPT")) Then
            File.Copy(Path.ChangeExtension(fromFile, ".QPT"),
                Path.ChangeExtension(toFile, ".QPT"))
        End If
        If File.Exists(Path.ChangeExtension(fromFile, ".QPI")) Then
            File.Copy(Path.ChangeExtension(fromFile, ".QPI"),
                Path.ChangeExtension(toFile, ".QPI"))
        End If
        If File.Exists(Path.ChangeExtension(fromFile, ".QPD")) Then
            File.Copy(Path.ChangeExtension(fromFile, ".QPD"),
                Path.ChangeExtension(toFile, ".QPD"))
        End If

    End Sub

    ''' <summary>
    ''' Delete a popup file including the QPT, QPI, and QPD file
    ''' </summary>
    ''' <param name="source">Must be a string</param>
    ''' <remarks></remarks>
    Public Overrides Sub DeletePopup(ByVal source As Object)
        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        Dim fromFile As String = ""
        ' Unlike ClonePopup, a source that is not a string is rejected outright here.
        If TypeOf (source) Is String Then
            fromFile = source.ToString
        Else
            Throw New ArgumentException("Invalid type for source. Expecting string.")
        End If

        ' Each sibling file is deleted separately and a missing one is skipped. If one delete
        ' throws, the files after it are left in place.
        If File.Exists(Path.ChangeExtension(fromFile, ".QPT")) Then
            Try
                File.Delete(Path.ChangeExtension(fromFile, ".QPT"))
            Catch ex As Exception
                Throw ex
            End Try
        End If
        If File.Exists(Path.ChangeExtension(fromFile, ".QPI")) Then
            Try
                File.Delete(Path.ChangeExtension(fromFile, ".QPI"))
            Catch ex As Exception
                Throw ex
            End Try
        End If
        If File.Exists(Path.ChangeExtension(fromFile, ".QPD")) Then
            Try
                File.Delete(Path.ChangeExtension(fromFile, ".QPD"))
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Sub

    ''' <summary>
    ''' No escaping is applied. A Nothing value concatenates as empty, giving two quote characters,
    ''' and because the loader trims quotes from the ends, a value that begins or ends with a quote
    ''' loses it on reload.
    ''' </summary>
    Private Function QuoteValue(ByVal value As String) As String
        Return Chr(34) & value & Chr(34)
    End Function

#End Region

#Region "Statistics"

    ''' <summary>
    ''' The built-in statistics from the resource are always parsed. When the source file exists,
    ''' its entries come first and Union appends the built-in entries that StatisticModel's equality
    ''' does not treat as duplicates. A missing or Nothing path returns only the built-in set.
    ''' </summary>
    Public Overrides Function LoadStatistics(ByVal source As String) As ICollection(Of StatisticModel)
        Dim filesystemStats As Collections.ObjectModel.Collection(Of StatisticModel) = Nothing
        Dim builtinStats As Collections.ObjectModel.Collection(Of StatisticModel)
        ' The resource string is turned into bytes with Encoding.Default, and
        ' LoadStatisticsFromStream reads them back with the same encoding, so characters survive
        ' the round trip as far as that code page allows.
        Using ms As New MemoryStream(System.Text.Encoding.Default.GetBytes(My.Resources.QWSTATS))
            builtinStats = LoadStatisticsFromStream(ms)
        End Using

        If IO.File.Exists(source) Then
            Try
                Using fs As New FileStream(source, FileMode.Open, FileAccess.Read, FileShare.Read)
                    filesystemStats = LoadStatisticsFromStream(fs)
                End Using
            Catch ex As Exception
                Throw ex
            End Try
        End If


        If filesystemStats Is Nothing Then
            Return builtinStats
        Else
            Return New Collections.ObjectModel.Collection(Of StatisticModel)(filesystemStats.Union(builtinStats).ToList())
        End If
    End Function

    ''' <summary>
    ''' Works like the directory parser, except that only "[STATISTIC]" headers are recognised and
    ''' each one starts the next StatisticModel. Disposing the StreamReader also closes the stream
    ''' that was passed in. A key that appears before any header reaches stats.Last on an empty
    ''' collection, which throws, and the exception is rethrown.
    ''' </summary>
    Private Function LoadStatisticsFromStream(ByVal source As IO.Stream) As ICollection(Of StatisticModel)
        Dim stats As New Collections.ObjectModel.Collection(Of StatisticModel)
        Dim section As String = ""
        Dim propertyName As String = ""
        Dim value As String = ""
        Dim index As Integer = -1
        Dim sectionCount As Integer = 0

        Try
            Using r As New StreamReader(source, Encoding.Default)
                Do While Not r.EndOfStream
                    section = r.ReadLine()
                    If String.IsNullOrWhiteSpace(section) Then
                        Continue Do
                    End If
                    If section.Equals("[STATISTIC]", StringComparison.OrdinalIgnoreCase) Then
                        sectionCount += 1
                    Else
                        index = section.IndexOf("=")
                        If index <> -1 Then
                            propertyName = section.Substring(0, index).Trim()
                            value = section.Substring(index + 1).Trim()
                            ' The rule is the same as for directory items: a model is created by
                            ' the first key after each new header.
                            If sectionCount > stats.Count Then stats.Add(New StatisticModel)

                            Select Case propertyName.ToUpper
                                Case "ID"
                                    ' ID must be integer text and is cast to the enum without a
                                    ' range check. VISIBLE and ENABLED accept only "True" or
                                    ' "False" in any case, so a value such as "1" makes
                                    ' Boolean.Parse throw.
                                    stats.Last.StatisticID = CType(Integer.Parse(value), Constants.StatisticIdentifier)
                                Case "DESCRIPTION"
                                    stats.Last.Description = value
                                Case "ABBREVIATION"
                                    stats.Last.Abbreviation = value
                                Case "VISIBLE"
                                    stats.Last.Visible = Boolean.Parse(value)
                                Case "ENABLED"
                                    stats.Last.Enabled = Boolean.Parse(value)
                                Case "VALUETYPE"
                                    stats.Last.ValueType = value
                            End Select
                        End If
                    End If
                Loop
            End Using
        Catch ex As Exception
            Throw ex
        End Try

        Return stats
    End Function

#End Region

End Class
