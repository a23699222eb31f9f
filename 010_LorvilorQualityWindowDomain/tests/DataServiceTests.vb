Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.Models.Constants

''' <summary>
''' The admin program's jobs through DataService, on applications made in a temp folder that the machine's shared
''' configuration names as SHAREDPATH (for the rules' notification options).
''' </summary>
Public Class DataServiceTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own instance and so its own temp folder, created while the field
    ''' initializers run.
    ''' </summary>
    Private ReadOnly _dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qwdom" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly _svc As New DataService()
    ''' <summary>
    ''' The machine-wide shared configuration; its previous text is kept in _savedConfig, or Nothing
    ''' if the file was absent, so Dispose can restore or delete it.
    ''' </summary>
    Private ReadOnly _config As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor", "QW6", "QW6SHARED.IQW")
    Private ReadOnly _savedConfig As String = If(File.Exists(_config), File.ReadAllText(_config), Nothing)

    ''' <summary>
    ''' Runs after the field initializers, so _savedConfig already holds the old text when the file
    ''' is overwritten with a [System] section naming the temp folder as SHAREDPATH.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(_config))
        File.WriteAllText(_config, "[System]" & vbLf & "SHAREDPATH=" & _dir & vbLf)
    End Sub

    ''' <summary>
    ''' The current directory is moved to the temp root before the recursive delete, so the folder
    ''' being deleted is not the process's working folder.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _savedConfig Is Nothing Then File.Delete(_config) Else File.WriteAllText(_config, _savedConfig)
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>A new application (Date, Time and Width) with one record, saved as NAME.QWT.</summary>
    Private Function NewApp(name As String) As String
        ' The new model already has Date and Time, as the first test's assertions show; Width is
        ' added as variable 3.
        Dim model = _svc.CreateApplication()
        model.FileName = Path.Combine(_dir, name & ".QWT")
        model.Title = "Line 1"
        model.Fields.Add(New FieldSchemaModel With {.VariableNumber = 3, .Name = "Width", .Type = FieldType.Numeric, .Length = 8, .Decimals = 2})
        _svc.SaveApplication(model)
        ' The data file is opened for update; one record is initialized, variable 3 is set to
        ' "1.25" and PutRecord(0) writes it.
        Dim data As New QWaccess60.Connection With {.OpenMode = QWaccess60.OpenModes.FileUpdate}
        data.OpenFile(model.FileName)
        data.InitRecord()
        data(3) = "1.25"
        data.PutRecord(0)
        data.CloseFile()
        Return model.FileName
    End Function

    <Fact>
    Public Sub CreatedApplicationLoadsBackWithItsSchema()
        Dim app = _svc.LoadApplication(NewApp("LINE1"))
        Assert.Equal("Line 1", app.Title)
        Assert.Equal({"Date", "Time", "Width"}, app.Fields.Select(Function(f) f.Name))
        ' Date and Time have length 8, the same as Width.
        Assert.Equal({8, 8, 8}, app.Fields.Select(Function(f) f.Length))
        Assert.Equal(FieldType.Numeric, app.Fields.Last().Type)
        Assert.Equal(2, app.Fields.Last().Decimals)
    End Sub

    <Fact>
    Public Sub SavedEditIsKeptWithTheData()
        Dim app = _svc.LoadApplication(NewApp("LINE1"))
        ' The data file's text is captured before the edit, so the assertion below shows that
        ' saving the schema leaves the data unchanged.
        Dim data = File.ReadAllText(Path.ChangeExtension(app.FileName, ".QWD"))
        app.Title = "Line 1 (edited)"
        app.Fields.Last().Units = "mm"
        _svc.SaveApplication(app)
        app = _svc.LoadApplication(app.FileName)
        Assert.Equal("Line 1 (edited)", app.Title)
        Assert.Equal("mm", app.Fields.Last().Units)
        Assert.Equal(data, File.ReadAllText(Path.ChangeExtension(app.FileName, ".QWD")))
    End Sub

    <Fact>
    Public Sub SaveAsWritesTheApplicationUnderTheNewName()
        Dim app = _svc.LoadApplication(NewApp("LINE1"))
        Dim target = Path.Combine(Directory.CreateDirectory(Path.Combine(_dir, "other")).FullName, "LINE2.QWT")
        ' The copy goes to a subfolder under a new title; the source template must remain in
        ' place.
        _svc.SaveApplicationAs(app, target, False, "Line 2", True, True, True, True)
        Assert.Equal("Line 2", _svc.LoadApplication(target).Title)
        Assert.Equal(3, _svc.LoadApplication(target).Fields.Count)
        Assert.True(File.Exists(Path.Combine(_dir, "LINE1.QWT")))
    End Sub

    <Fact>
    Public Sub CloneCopiesSchemaDataAndLog()
        Dim source = NewApp("LINE1")
        Dim app = _svc.LoadApplication(source)
        ' The log name is saved into the schema before the log file exists; the clone must copy it
        ' under the target's name, COPY.LOG.
        app.TransactionLogFile = "LINE1.LOG"
        _svc.SaveApplication(app)
        File.WriteAllText(Path.Combine(_dir, "LINE1.LOG"), "entry" & vbLf)
        Dim target = Path.Combine(_dir, "COPY.QWT")
        _svc.CloneApplication(source, target, "Copy")
        Assert.Equal({"Date", "Time", "Width"}, _svc.LoadApplication(target).Fields.Select(Function(f) f.Name))
        Assert.Equal(File.ReadAllText(Path.ChangeExtension(source, ".QWD")), File.ReadAllText(Path.Combine(_dir, "COPY.QWD")))
        Assert.Equal("entry" & vbLf, File.ReadAllText(Path.Combine(_dir, "COPY.LOG")))
    End Sub

    <Fact>
    Public Sub RepairDropsRepeatedAndOutOfOrderRecords()
        Dim source = NewApp("LINE1")
        Dim data As New QWaccess60.Connection With {.OpenMode = QWaccess60.OpenModes.FileUpdate}
        data.OpenFile(source)
        ' Record 1 is read and written again as a duplicate, then a third record is stamped one
        ' hour before the first, out of order; after repair only one record may remain.
        data.TryGetRecord(1, 30)
        ' Variable 0 holds the timestamp as an OLE Automation date.
        Dim stamp = Date.FromOADate(CDbl(data(0)))
        data.PutRecord(0)
        data.InitRecord()
        data(0) = stamp.AddHours(-1)
        data(3) = "2.50"
        data.PutRecord(0)
        data.CloseFile()
        _svc.RepairApplication(source)
        data = New QWaccess60.Connection With {.OpenMode = QWaccess60.OpenModes.FileReadOnly}
        data.OpenFile(source)
        Assert.Equal(1, data.RecordCount)
        data.CloseFile()
    End Sub

    <Fact>
    Public Sub RenameMovesTheFilesAndSetsTheTitle()
        Dim source = NewApp("LINE1")
        Dim target = Path.Combine(_dir, "PLANT.QWT")
        _svc.RenameApplication(source, target, "Plant")
        Assert.False(File.Exists(source))
        Assert.Equal("Plant", _svc.LoadApplication(target).Title)
        Assert.True(File.Exists(Path.Combine(_dir, "PLANT.QWD")))
    End Sub

    <Fact>
    Public Sub ArchivedApplicationIsRestored()
        Dim source = NewApp("LINE1")
        _svc.ArchiveApplication(source, "daily")
        ' The archive is written to a QWArchive subfolder, named from the application and the
        ' label; Single requires exactly one.
        Dim archive = Directory.GetFiles(Path.Combine(_dir, "QWArchive"), "LINE1_daily_*.QWZ").Single()
        Dim restored = Directory.CreateDirectory(Path.Combine(_dir, "restored")).FullName
        ' The archive is restored into a separate folder, and both the title and the data file
        ' must match the original.
        _svc.RestoreApplication(archive, restored)
        Assert.Equal("Line 1", _svc.LoadApplication(Path.Combine(restored, "LINE1.QWT")).Title)
        Assert.Equal(File.ReadAllText(Path.ChangeExtension(source, ".QWD")), File.ReadAllText(Path.Combine(restored, "LINE1.QWD")))
    End Sub

    <Fact>
    Public Sub DeleteDataKeepsTheSchemaThenDeleteRemovesIt()
        Dim source = NewApp("LINE1")
        ' DeleteApplicationData removes only the .QWD file; DeleteApplication then removes the
        ' template.
        _svc.DeleteApplicationData(source)
        Assert.False(File.Exists(Path.ChangeExtension(source, ".QWD")))
        Assert.True(File.Exists(source))
        _svc.DeleteApplication(source)
        Assert.False(File.Exists(source))
    End Sub

    <Fact>
    Public Sub DefaultRulesUnitsAndStatisticsAreSavedAndLoadedBack()
        ' Each list is edited, saved to its own file and loaded back: rule names in order plus the
        ' edited description, unit values including the added one, and the first statistic's
        ' Visible flag.
        Dim rules = _svc.GetDefaultRules()
        rules.First().Description = "Edited"
        _svc.SaveRules(rules, Path.Combine(_dir, "QW.RUL"))
        Assert.Equal(rules.Select(Function(r) r.Name), _svc.LoadRules(Path.Combine(_dir, "QW.RUL")).Select(Function(r) r.Name))
        Assert.Equal("Edited", _svc.LoadRules(Path.Combine(_dir, "QW.RUL")).First().Description)

        Dim units = _svc.GetDefaultUnits().Concat({New UnitModel With {.Description = "Microns", .Value = "um"}}).ToList()
        _svc.SaveUnits(units, Path.Combine(_dir, "QW.UNT"))
        Assert.Equal(units.Select(Function(u) u.Value), _svc.LoadUnits(Path.Combine(_dir, "QW.UNT")).Select(Function(u) u.Value))

        Dim stats = _svc.GetDefaultStatistics()
        stats.First().Visible = False
        _svc.SaveStatistics(stats, Path.Combine(_dir, "QW.STA"))
        Assert.False(_svc.LoadStatistics(Path.Combine(_dir, "QW.STA")).First().Visible)
    End Sub

    <Fact>
    Public Sub DirectoryAndPopupFilesAreRead()
        Dim directoryFile = Path.Combine(_dir, "PLANT.QDR")
        ' A [DIRECTORY] section, then one [FILE] section per entry; USERGROUPS is split at commas.
        File.WriteAllLines(directoryFile, {"[DIRECTORY]", "CAPTION = Plant", "USERGROUPS = QC,Lab", "[FILE]", "TITLE = Line 1", "FILENAME = LINE1.QWT", "[FILE]", "TITLE = Line 2", "FILENAME = LINE2.QWT"})
        Dim folder = _svc.LoadDirectory(directoryFile)
        Assert.Equal("Plant", folder.Caption)
        Assert.Equal({"QC", "Lab"}, folder.UserGroups)
        Assert.Equal({"LINE1.QWT", "LINE2.QWT"}, folder.DirectoryItems.Select(Function(i) i.FileName))

        File.WriteAllLines(Path.Combine(_dir, "PARTS.QPT"), {"""Parts""", "2", "2,""Plant""", "2,""Part""", "1", "5,20,""Description"""})
        Dim popup = _svc.LoadPopupSchema(Path.Combine(_dir, "PARTS.QPT"))
        Assert.Equal("Parts", popup.Title)
        Assert.Equal({"Plant", "Part"}, popup.Levels.Select(Function(l) l.Value))
        Assert.Equal(20, popup.Fields.Single().Length)
    End Sub

    <Fact>
    Public Sub SavedPopupKeepsTheKeyAndEveryFieldOfItsRecords()
        Dim popup As New PopupSchemaModel With {.FileName = Path.Combine(_dir, "COLORS.QPT"), .Title = "Colors"}
        popup.Levels.Add(New PopupLevelSchemaModel With {.Level = 1, .Value = "Color"})
        popup.Fields.Add(New PopupFieldSchemaModel With {.Name = "FIELD1", .Length = 10, .DisplayName = "Name"})
        popup.Fields.Add(New PopupFieldSchemaModel With {.Name = "FIELD2", .Length = 4, .DisplayName = "Code"})
        ' Key "01" with an empty ParentKey; indexes 2 and 3 hold the two field values.
        Dim record As New PopupRecordModel With {.Key = "01", .ParentKey = ""}
        record(2) = "Blue"
        record(3) = "B1"
        popup.Records.Add(record)
        _svc.SavePopup(popup)
        Dim table As New QWtool60.dBase With {.OpenMode = QWtool60.OpenModes.FileReadOnly}
        table.OpenFile(Path.Combine(_dir, "COLORS.QPD"))
        ' The table values are indexed by column and then row, so columns 1 to 3 of row 1 must
        ' hold the key and both field values.
        Dim values = CType(table.GetTableValues(), Array)
        Assert.Equal({"01", "Blue", "B1"}, {values.GetValue(1, 1), values.GetValue(2, 1), values.GetValue(3, 1)})
    End Sub

    <Fact>
    Public Sub MissingOrDamagedApplicationFailsToLoad()
        ' A missing file gives FileNotFoundException, and four unreadable bytes give
        ' ApplicationException.
        Assert.Throws(Of FileNotFoundException)(Function() _svc.LoadApplication(Path.Combine(_dir, "MISSING.QWT")))
        File.WriteAllBytes(Path.Combine(_dir, "BAD.QWT"), {0, 1, 2, 3})
        Assert.Throws(Of ApplicationException)(Function() _svc.LoadApplication(Path.Combine(_dir, "BAD.QWT")))
    End Sub

End Class
