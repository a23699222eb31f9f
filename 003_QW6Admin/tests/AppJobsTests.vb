Imports System.Reflection
Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.Models.Constants
Imports QW6Admin

''' <summary>
''' The application jobs as the main window's menus and the application editor run them, on applications made in the
''' fixture's shared folder (no user holds the app-manager role, so its gate lets the test through).
''' </summary>
Public Class AppJobsTests
    Implements IClassFixture(Of AdminFixture), IDisposable

    Private ReadOnly _dir As String
    ' One main window, as in the program: each one follows AdminViewModel's open applications.
    Private Shared ReadOnly _form As MainForm2 = New MainForm2()

    Public Sub New(fixture As AdminFixture)
        _dir = Directory.CreateDirectory(Path.Combine(fixture.SharedDir, Guid.NewGuid().ToString("N"))).FullName
        _form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each app In AdminViewModel.Instance.Applications.ToList()
            AdminViewModel.Instance.CloseApplication(app.FileName)
        Next
    End Sub

    ''' <summary>A saved application (Date, Time, Width) with one record, as NAME.QWT.</summary>
    Private Function NewApp(name As String) As String
        Dim svc = AdminViewModel.Instance.DataService
        Dim model = svc.CreateApplication()
        model.FileName = Path.Combine(_dir, name & ".QWT")
        model.Title = name
        model.Fields.Add(New FieldSchemaModel With {.VariableNumber = 3, .Name = "Width", .Type = FieldType.Numeric, .Length = 8, .Decimals = 2})
        svc.SaveApplication(model)
        Dim data As New QWaccess60.Connection With {.OpenMode = QWaccess60.OpenModes.FileUpdate}
        data.OpenFile(model.FileName)
        data.InitRecord()
        data(3) = "1.25"
        data.PutRecord(0)
        data.CloseFile()
        Return model.FileName
    End Function

    ''' <summary>A control or menu item of a form or view, by its name (the designer's fields are not public).</summary>
    Private Shared Function M(owner As Object, name As String) As Object
        Return owner.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(owner)
    End Function

    Private Function Editor() As CompositeApplicationEditor
        Return CType(M(CType(M(_form, "TabControlEx1"), TabControl).SelectedTab, "CompositeApplicationEditor1"), CompositeApplicationEditor)
    End Function

    Private Function Open(name As String) As ApplicationViewModel
        Dim file = NewApp(name)
        Run(Sub() AdminViewModel.Instance.OpenApplication(file))
        Return AdminViewModel.Instance.CurrentApplication
    End Function

    ''' <summary>Runs a job; the timer does the steps (answers to its dialogs), then closes any form still open.</summary>
    Private Shared Sub Run(job As Action, ParamArray steps As Action())
        AdminFixture.Answering(Function()
                                   job()
                                   Application.DoEvents()
                                   Return True
                               End Function, steps)
    End Sub

    Private Sub Click(owner As Object, name As String)
        CType(M(owner, name), ToolStripItem).PerformClick()
    End Sub

    Private Shared Sub Wait()
    End Sub

    ''' <summary>A timer step: types the texts (control name, text) into the open form, then clicks its button.</summary>
    Private Shared Function Answer(form As String, button As String, ParamArray texts As String()) As Action
        Return Sub()
                   Dim f = Application.OpenForms(form)
                   For i = 0 To texts.Length - 1 Step 2
                       f.Controls.Find(texts(i), True).Single().Text = texts(i + 1)
                   Next
                   Dim b = CType(f.Controls.Find(button, True).Single(), Button)
                   f.BeginInvoke(New Action(AddressOf b.PerformClick))
               End Sub
    End Function

    ''' <summary>A timer step: clicks the button with this caption on the message box (or form) opened last.</summary>
    Private Shared Function Press(caption As String) As Action
        Return Sub()
                   Dim f = Application.OpenForms.Cast(Of Form)().Last()
                   Dim b = f.Controls.OfType(Of Button).First(Function(c) c.Text.Replace("&", "") = caption)
                   f.BeginInvoke(New Action(AddressOf b.PerformClick))
               End Sub
    End Function

    Private Shared ReadOnly W As Action = AddressOf Wait
    Private Shared ReadOnly Saving As Action() = {W, W, W, W, W, W}

    <Fact>
    Public Sub OpenShowsTheVariablesInTheEditor()
        Open("LINE1")
        Dim grid = CType(M(Editor(), "PropViewDataGrid"), DataGridView)
        Assert.Equal({"Date", "Time", "Width"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CType(r.DataBoundItem, FieldViewModel).Name))
        Assert.Equal("LINE1.QWT", CType(M(_form, "TabControlEx1"), TabControl).SelectedTab.Text)
    End Sub

    <Fact>
    Public Sub NewApplicationIsCreatedAndSaved()
        Run(Sub() Click(_form, "NewToolStripButton"), Answer("AddApplicationDialog", "BtnOk", "TextTitle", "PLANT", "TextFileLocation", _dir))
        Assert.Equal(Path.Combine(_dir, "PLANT.QWT"), AdminViewModel.Instance.CurrentApplication.FileName)
        Run(Sub() Click(_form, "SaveToolStripButton"), Saving)
        Assert.Equal("PLANT", AdminViewModel.Instance.DataService.LoadApplication(Path.Combine(_dir, "PLANT.QWT")).Title)
    End Sub

    <Fact>
    Public Sub EditedVariableIsSavedAndReloaded()
        Dim app = Open("LINE1")
        app.Fields(2).Name = "Height"
        app.Fields(2).USL = ZoneLimitViewModel.Parse("F9.5")
        Run(Sub() Click(_form, "SaveToolStripButton"), Saving)
        Run(Sub() Click(_form, "ReloadCurrentApplicationToolStripMenuItem"), Press("Yes"))
        Assert.Equal("Height", app.Fields(2).Name)
        Assert.Equal("F9.5", app.Fields(2).USL.ToString())
        Assert.False(app.IsChanged)
    End Sub

    <Fact>
    Public Sub SaveAsThenMove()
        Dim source = Open("LINE1").FileName
        Dim copy = Path.Combine(_dir, "COPY.QWT"), moved = Path.Combine(_dir, "MOVED.QWT")
        Run(Sub() Click(_form, "SaveApplicationAsToolStripMenuItem"), Answer("SaveApplicationAsDialog", "SaveButton", "DestinationFileTextBox", copy), W, W, W, W, W, W)
        Assert.True(File.Exists(copy) AndAlso File.Exists(source))
        Assert.Equal(copy, AdminViewModel.Instance.CurrentApplication.FileName)
        Run(Sub() Click(_form, "MoveApplicationToolStripMeuItem"), Answer("SaveApplicationAsDialog", "SaveButton", "DestinationFileTextBox", moved), W, W, W, W, W, W)
        Assert.True(File.Exists(moved))
        Assert.False(File.Exists(copy))
        Assert.True(File.Exists(source))
    End Sub

    <Fact>
    Public Sub DeletedVariableLeavesAndAnEditIsUndone()
        Dim app = Open("LINE1")
        Dim ed = Editor()
        Dim grid = CType(M(ed, "PropViewDataGrid"), DataGridView)
        app.Fields(1).Name = "Clock"
        Click(ed, "UndoToolStripButton")
        Assert.Equal("Time", app.Fields(1).Name)
        grid.ClearSelection()
        grid.Rows(2).Selected = True
        Click(ed, "BindingNavigatorDeleteItem")
        Assert.Equal({"Date", "Time"}, app.Fields.Select(Function(f) f.Name))
        Assert.Equal(2, grid.RowCount)
    End Sub

    <Fact>
    Public Sub DataIsDeletedThenTheApplication()
        Dim file = Open("LINE1").FileName
        Dim data = Path.ChangeExtension(file, ".QWD")
        Run(Sub() Click(_form, "ClearApplicationDataToolStripMenuItem"), Answer("DeleteApplicationDialog", "OK_Button"), Press("Yes"), W)
        Assert.False(IO.File.Exists(data))
        Assert.True(IO.File.Exists(file))
        Run(Sub() Click(_form, "DeleteApplicationToolStripMenuItem"), Answer("DeleteApplicationDialog", "OK_Button"), Press("Yes"), W)
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub DamagedFileGivesTheOpenError()
        Dim file = Path.Combine(_dir, "BROKEN.QWT")
        IO.File.WriteAllBytes(file, {0, 1, 2, 255})
        Dim ex = Assert.Throws(Of ApplicationException)(Sub() AdminViewModel.Instance.OpenApplication(file))
        Assert.Equal("Unable to open application file " & file & ".", ex.Message)
        Assert.Empty(AdminViewModel.Instance.Applications)
    End Sub

End Class
