Imports System.Reflection
Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.Models.Constants
Imports QW6Admin

''' <summary>
''' The application jobs as the main window's menus and the application editor run them.
''' </summary>
Public Class AppJobsTests
    Inherits AppTestBase
    Implements IClassFixture(Of AdminFixture)

    Public Sub New(fixture As AdminFixture)
        MyBase.New(fixture)
    End Sub

    <Fact>
    Public Sub OpenShowsTheVariablesInTheEditor()
        ' NewApp only writes LINE1.QWT to disk with its three variables and one record; it does
        ' not open it. Opening here goes through the toolbar button and the file dialog, as a user
        ' would open it.
        Dim file = NewApp("LINE1")
        ' Run clicks Open, and its one timer step then types the path into the file dialog the
        ' click raises. The step runs once that dialog is up, so the order is click first, answer
        ' second.
        Run(Sub() Click(_form, "OpenToolStripButton"), Sub() AdminFixture.TypeFileName(file))
        ' The editor of the selected tab is reached by reflection through M, since the designer's
        ' fields are not public. Cell 1 of each row holds the variable name.
        Dim grid = CType(M(Editor(), "PropViewDataGrid"), DataGridView)
        ' The Variable View's cells show the variables' names.
        Assert.Equal({"Date", "Time", "Width"}, grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).FormattedValue)))
        ' The tab caption is the bare file name. A leading star appears only while there are
        ' unsaved changes, as the added-variable test below shows.
        Assert.Equal("LINE1.QWT", CType(M(_form, "TabControlEx1"), TabControl).SelectedTab.Text)
    End Sub

    <Fact>
    Public Sub NewApplicationIsCreatedAndSaved()
        ' The Add Application dialog gets the title and the folder typed in, then OK. The file
        ' name is the title plus .QWT in that folder, so PLANT and _dir give _dir/PLANT.QWT.
        Run(Sub() Click(_form, "NewToolStripButton"), Answer("AddApplicationDialog", "BtnOk", "TextTitle", "PLANT", "TextFileLocation", _dir))
        Assert.Equal(Path.Combine(_dir, "PLANT.QWT"), AdminViewModel.Instance.CurrentApplication.FileName)
        ' Saving is six steps that do nothing, so the timer lets the save run for six steps before
        ' it closes whatever form is still open.
        Run(Sub() Click(_form, "SaveToolStripButton"), Saving)
        ' The title is read back through DataService from the file on disk rather than from the
        ' open view model, so it proves the title reached the file.
        Assert.Equal("PLANT", AdminViewModel.Instance.DataService.LoadApplication(Path.Combine(_dir, "PLANT.QWT")).Title)
    End Sub

    <Fact>
    Public Sub EditedVariableIsSavedAndReloaded()
        ' Fields(2) is Width, the one variable NewApp adds after the Date and Time that the first
        ' test shows an application already has.
        Dim app = Open("LINE1")
        app.Fields(2).Name = "Height"
        app.Fields(2).USL = ZoneLimitViewModel.Parse("F9.5")
        Run(Sub() Click(_form, "SaveToolStripButton"), Saving)
        ' Reload asks for confirmation, and Press answers Yes on the message box opened last.
        ' IsChanged must then be False on the reloaded values.
        Run(Sub() Click(_form, "ReloadCurrentApplicationToolStripMenuItem"), Press("Yes"))
        Assert.Equal("Height", app.Fields(2).Name)
        Assert.Equal("F9.5", app.Fields(2).USL.ToString())
        Assert.False(app.IsChanged)
    End Sub

    <Fact>
    Public Sub SaveAsThenMove()
        Dim source = Open("LINE1").FileName
        Dim copy = Path.Combine(_dir, "COPY.QWT"), moved = Path.Combine(_dir, "MOVED.QWT")
        ' Save As is answered with the destination path. The six W steps that follow give the copy
        ' time before any leftover form is closed.
        Run(Sub() Click(_form, "SaveApplicationAsToolStripMenuItem"), Answer("SaveApplicationAsDialog", "SaveButton", "DestinationFileTextBox", copy), W, W, W, W, W, W)
        ' Save As keeps the source file and makes the copy the current application. This is why
        ' the Move below acts on COPY.QWT and not on LINE1.QWT.
        Assert.True(File.Exists(copy) AndAlso File.Exists(source))
        Assert.Equal(copy, AdminViewModel.Instance.CurrentApplication.FileName)
        ' Move reuses the Save As dialog on the current file, which is now the copy. So COPY.QWT
        ' disappears, MOVED.QWT appears, and the original LINE1.QWT is untouched.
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
        ' The rename goes straight to the view model. Undo on the editor's toolbar must still
        ' restore it, so undo tracks model changes and not just grid edits.
        app.Fields(1).Name = "Clock"
        Click(ed, "UndoToolStripButton")
        Assert.Equal("Time", app.Fields(1).Name)
        ' Selection is cleared first so that only row 2, Width, is selected when Delete runs.
        grid.ClearSelection()
        grid.Rows(2).Selected = True
        Click(ed, "BindingNavigatorDeleteItem")
        ' The delete must reach both the model's fields and the grid's rows, each dropping from
        ' three to two.
        Assert.Equal({"Date", "Time"}, app.Fields.Select(Function(f) f.Name))
        Assert.Equal(2, grid.RowCount)
    End Sub

    <Fact>
    Public Sub DataIsDeletedThenTheApplication()
        Dim file = Open("LINE1").FileName
        ' The records live beside the application file, with the same name and the .QWD extension.
        Dim data = Path.ChangeExtension(file, ".QWD")
        ' Clear Data confirms twice, in the dialog and then with Yes. Only the .QWD must go.
        ' Delete Application below runs the same two confirmations and removes the .QWT itself.
        Run(Sub() Click(_form, "ClearApplicationDataToolStripMenuItem"), Answer("DeleteApplicationDialog", "OK_Button"), Press("Yes"), W)
        Assert.False(IO.File.Exists(data))
        Assert.True(IO.File.Exists(file))
        Run(Sub() Click(_form, "DeleteApplicationToolStripMenuItem"), Answer("DeleteApplicationDialog", "OK_Button"), Press("Yes"), W)
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub DamagedFileGivesTheOpenError()
        Dim file = Path.Combine(_dir, "BROKEN.QWT")
        ' The file holds a few bytes the loader rejects. OpenApplication must turn this into an
        ' ApplicationException naming the file and must add nothing to Applications.
        IO.File.WriteAllBytes(file, {0, 1, 2, 255})
        ' It is called directly, not through Run and a menu item, so the exception itself reaches
        ' Assert.Throws.
        Dim ex = Assert.Throws(Of ApplicationException)(Sub() AdminViewModel.Instance.OpenApplication(file))
        Assert.Equal("Unable to open application file " & file & ".", ex.Message)
        Assert.Empty(AdminViewModel.Instance.Applications)
    End Sub

    <Fact>
    Public Sub VariableAddedThenRenamedInTheEditorEnablesSaveAndIsSaved()
        Dim app = Open("LINE1")
        Dim ed = Editor()
        ' The menu item's Enabled state follows the application's changed state. Adding a variable
        ' must enable it, and saving must disable it again.
        Dim save = CType(M(_form, "SaveApplicationToolStripMenuItem"), ToolStripItem)
        Dim tab = CType(M(_form, "TabControlEx1"), TabControl).SelectedTab
        Click(ed, "AddNewVariableToolStripMenuItem")
        Assert.True(save.Enabled)
        Run(Sub() save.PerformClick(), Saving)
        Assert.False(save.Enabled)
        ' The grid view tab is selected so its grid is the live one. The Name column is found by
        ' DataPropertyName, not by position. Row 3 is the variable just added after Date, Time and
        ' Width.
        CType(M(ed, "PropertiesTabControl"), TabControl).SelectedTab = CType(M(ed, "GridViewTabPage"), TabPage)
        Dim grid = CType(M(ed, "GridViewDataGrid"), DataGridView)
        grid.CurrentCell = grid(grid.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = "Name").Index, 3)
        grid.BeginEdit(True)
        ' The text is typed into the editing control and committed with EndEdit, as a user's cell
        ' edit would be. That edit alone must mark the application changed again.
        grid.EditingControl.Text = "Depth"
        grid.EndEdit()
        Assert.True(save.Enabled AndAlso CType(M(_form, "SaveToolStripButton"), ToolStripItem).Enabled)
        ' The star in the tab caption shows unsaved changes and must disappear after the save.
        Assert.Equal("*LINE1.QWT", tab.Text)
        Run(Sub() save.PerformClick(), Saving)
        Assert.Equal("LINE1.QWT", tab.Text)
        ' Fields(3) of the file reloaded from disk is the added variable, which must now carry the
        ' name typed into the grid.
        Assert.Equal("Depth", AdminViewModel.Instance.DataService.LoadApplication(app.FileName).Fields(3).Name)
    End Sub

    <Fact>
    Public Sub AddedVariableKeepsEachRecordOnce()
        Dim file = Open("LINE1").FileName
        ' A text variable is added to an application whose data file already holds one record from
        ' NewApp.
        Click(Editor(), "AddNewTextVariableToolStripMenuItem")
        Run(Sub() Click(_form, "SaveToolStripButton"), Saving)
        ' The save must rewrite the .QWD with that record once and not append a second copy.
        ' Single requires exactly one line.
        Assert.Single(IO.File.ReadAllLines(Path.ChangeExtension(file, ".QWD")))
        ' The copy goes into a subfolder so that its .QWD can be told apart from one wrongly
        ' written into _dir.
        Dim copy = Path.Combine(Directory.CreateDirectory(Path.Combine(_dir, "copies")).FullName, "COPY.QWT")
        Run(Sub() Click(_form, "SaveApplicationAsToolStripMenuItem"), Answer("SaveApplicationAsDialog", "SaveButton", "DestinationFileTextBox", copy), W, W, W, W, W, W)
        ' Save As must write the copy's data beside the copy, with the record still once, and must
        ' leave no COPY.QWD in _dir.
        Assert.Single(IO.File.ReadAllLines(Path.ChangeExtension(copy, ".QWD")))
        Assert.False(IO.File.Exists(Path.Combine(_dir, "COPY.QWD")))
    End Sub

End Class
