Imports QW6Admin

''' <summary>
''' The save items and the tab's "*" follow edits of an opened application's variables.
''' </summary>
Public Class DirtyStateTests
    Inherits AppTestBase
    Implements IClassFixture(Of AdminFixture)

    Public Sub New(fixture As AdminFixture)
        MyBase.New(fixture)
    End Sub

    <Fact>
    Public Sub VariableAddedThenRenamedInTheEditorEnablesSaveAndIsSaved()
        Dim app = Open("LINE1")
        Dim ed = Editor()
        Dim save = CType(M(_form, "SaveApplicationToolStripMenuItem"), ToolStripItem)
        Dim tab = CType(M(_form, "TabControlEx1"), TabControl).SelectedTab
        Click(ed, "AddNewVariableToolStripMenuItem")
        Assert.True(save.Enabled)
        Run(Sub() save.PerformClick(), Saving)
        Assert.False(save.Enabled)
        CType(M(ed, "PropertiesTabControl"), TabControl).SelectedTab = CType(M(ed, "GridViewTabPage"), TabPage)
        Dim grid = CType(M(ed, "GridViewDataGrid"), DataGridView)
        grid.CurrentCell = grid(grid.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = "Name").Index, 3)
        grid.BeginEdit(True)
        grid.EditingControl.Text = "Depth"
        grid.EndEdit()
        Assert.True(save.Enabled AndAlso CType(M(_form, "SaveToolStripButton"), ToolStripItem).Enabled)
        Assert.Equal("*LINE1.QWT", tab.Text)
        Run(Sub() save.PerformClick(), Saving)
        Assert.Equal("LINE1.QWT", tab.Text)
        Assert.Equal("Depth", AdminViewModel.Instance.DataService.LoadApplication(app.FileName).Fields(3).Name)
    End Sub

End Class
