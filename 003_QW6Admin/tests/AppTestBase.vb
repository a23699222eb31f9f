Imports System.Reflection
Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.Models.Constants
Imports QW6Admin

''' <summary>
''' The main window with the application jobs its menus and the application editor run, on applications made in a
''' folder of the fixture's shared folder (no user holds the app-manager role, so its gate lets the test through).
''' Derived test classes implement IClassFixture(Of AdminFixture) and pass the fixture on.
''' </summary>
Public MustInherit Class AppTestBase
    Implements IDisposable

    Protected ReadOnly _dir As String
    ' One main window, as in the program: each one follows AdminViewModel's open applications. A class's fixture starts
    ' AdminViewModel afresh, so the window of an earlier class is put aside.
    Protected Shared _form As MainForm2
    Private Shared _formModel As AdminViewModel

    Protected Sub New(fixture As AdminFixture)
        _dir = Directory.CreateDirectory(Path.Combine(fixture.SharedDir, Guid.NewGuid().ToString("N"))).FullName
        If _formModel IsNot AdminViewModel.Instance Then
            _form?.Hide()
            _form = New MainForm2()
            _formModel = AdminViewModel.Instance
        End If
        _form.Show()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        For Each app In AdminViewModel.Instance.Applications.ToList()
            AdminViewModel.Instance.CloseApplication(app.FileName)
        Next
    End Sub

    ''' <summary>A saved application (Date, Time, Width) with one record, as NAME.QWT.</summary>
    Protected Function NewApp(name As String) As String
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
    Protected Shared Function M(owner As Object, name As String) As Object
        Return owner.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(owner)
    End Function

    Protected Function Editor() As CompositeApplicationEditor
        Return CType(M(CType(M(_form, "TabControlEx1"), TabControl).SelectedTab, "CompositeApplicationEditor1"), CompositeApplicationEditor)
    End Function

    Protected Function Open(name As String) As ApplicationViewModel
        Dim file = NewApp(name)
        Run(Sub() AdminViewModel.Instance.OpenApplication(file))
        Return AdminViewModel.Instance.CurrentApplication
    End Function

    ''' <summary>Runs a job; the timer does the steps (answers to its dialogs), then closes any form still open.</summary>
    Protected Shared Sub Run(job As Action, ParamArray steps As Action())
        AdminFixture.Answering(Function()
                                   job()
                                   Application.DoEvents()
                                   Return True
                               End Function, steps)
    End Sub

    Protected Shared Sub Click(owner As Object, name As String)
        CType(M(owner, name), ToolStripItem).PerformClick()
    End Sub

    Private Shared Sub Wait()
    End Sub

    ''' <summary>A timer step: types the texts (control name, text) into the open form, then clicks its button; waits
    ''' while another form (a file dialog still closing) stands above it.</summary>
    Protected Shared Function Answer(form As String, button As String, ParamArray texts As String()) As Action
        Return Sub()
                   Dim f = Application.OpenForms(form)
                   If f Is Nothing OrElse Application.OpenForms.Cast(Of Form)().Last(Function(x) x.Visible) IsNot f Then Throw New AdminFixture.NotReady()
                   For i = 0 To texts.Length - 1 Step 2
                       f.Controls.Find(texts(i), True).Single().Text = texts(i + 1)
                   Next
                   Dim b = CType(f.Controls.Find(button, True).Single(), Button)
                   f.BeginInvoke(New Action(AddressOf b.PerformClick))
               End Sub
    End Function

    ''' <summary>A timer step: clicks the button with this caption on the message box (or form) opened last.</summary>
    Protected Shared Function Press(caption As String) As Action
        Return Sub()
                   Dim f = Application.OpenForms.Cast(Of Form)().Last()
                   Dim b = f.Controls.OfType(Of Button).First(Function(c) c.Text.Replace("&", "") = caption)
                   f.BeginInvoke(New Action(AddressOf b.PerformClick))
               End Sub
    End Function

    Protected Shared ReadOnly W As Action = AddressOf Wait
    Protected Shared ReadOnly Saving As Action() = {W, W, W, W, W, W}

End Class
