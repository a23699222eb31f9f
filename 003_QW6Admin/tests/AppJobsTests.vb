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
    Private ReadOnly _form As MainForm2

    Public Sub New(fixture As AdminFixture)
        _dir = Directory.CreateDirectory(Path.Combine(fixture.SharedDir, Guid.NewGuid().ToString("N"))).FullName
        _form = New MainForm2()
        _form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each app In AdminViewModel.Instance.Applications.ToList()
            AdminViewModel.Instance.CloseApplication(app.FileName)
        Next
        _form.Dispose()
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
        AdminViewModel.Instance.OpenApplication(NewApp(name))
        Application.DoEvents()
        Return AdminViewModel.Instance.CurrentApplication
    End Function

    <Fact>
    Public Sub OpenShowsTheVariablesInTheEditor()
        Open("LINE1")
        Dim grid = CType(M(Editor(), "PropViewDataGrid"), DataGridView)
        Assert.Equal({"Date", "Time", "Width"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CType(r.DataBoundItem, FieldViewModel).Name))
        Assert.Equal("LINE1", CType(M(_form, "TabControlEx1"), TabControl).SelectedTab.Text)
    End Sub

End Class
