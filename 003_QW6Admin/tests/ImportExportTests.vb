Imports QW6Admin

''' <summary>
''' Variables imported from and exported to other applications through the application editor's context menu, a type
''' editor of the Variable View's property grid, its help pane, and the Settings tab's file-name editor.
''' </summary>
Public Class ImportExportTests
    Inherits AppTestBase
    Implements IClassFixture(Of AdminFixture)

    Public Sub New(fixture As AdminFixture)
        MyBase.New(fixture)
    End Sub

    ''' <summary>A saved application whose third variable is named name (NewApp's Width otherwise).</summary>
    Private Function AppWith(app As String, name As String) As String
        Dim file = NewApp(app)
        Dim model = AdminViewModel.Instance.DataService.LoadApplication(file)
        ' Fields(2) is the third variable. The change is saved back to the same file, whose path
        ' is returned.
        model.Fields(2).Name = name
        AdminViewModel.Instance.DataService.SaveApplication(model)
        Return file
    End Function

    <Fact>
    Public Sub VariablesAreImportedFromAnotherApplication()
        Dim app = Open("LINE1")
        Dim source = AppWith("SOURCE", "Depth")
        Run(Sub() Click(Editor(), "ImportVariablesToolStripMenuItem"), Answer("ImportVariablesDialog", "SelectAllButton", "SourceTextBox", source), Answer("ImportVariablesDialog", "OK_Button"))
        ' Depth is appended after LINE1's three variables.
        Assert.Equal({"Date", "Time", "Width", "Depth"}, app.Fields.Select(Function(f) f.Name))
        ' It takes number 4, following LINE1's variables, and not its number 3 from the source.
        Assert.Equal(4, app.Fields(3).VariableNumber)
    End Sub

    <Fact>
    Public Sub VariablesAreExportedIntoAnotherApplicationAndSaved()
        Dim target = AppWith("TARGET", "Depth")
        Dim app = Open("LINE1")
        Dim grid = CType(M(Editor(), "PropViewDataGrid"), DataGridView)
        grid.ClearSelection()
        ' Only the Width row is selected, so the target gains just Width after its own Date, Time
        ' and Depth.
        grid.Rows(2).Selected = True
        Run(Sub() Click(Editor(), "ExportVariablesToToolStripMenuItem"), Answer("ExportVariablesDialog", "AddAppButton"), Sub() AdminFixture.TypeFileName(target), W, Answer("ExportVariablesDialog", "ApplyButton"), W, W, W, W)
        ' Reading the target from disk shows that the export was saved.
        Assert.Equal({"Date", "Time", "Width", "Depth"}, AdminViewModel.Instance.DataService.LoadApplication(target).Fields.Select(Function(f) f.Name))
    End Sub

    <Fact>
    Public Sub LimitEditorSetsALimitOffFromAnother()
        Dim app = Open("LINE1")
        ' USL is F10. The dialog sets UCL to USL minus 0.5, which gives the expected F9.5.
        app.Fields(2).USL = ZoneLimitViewModel.Parse("F10")
        Dim grid = CType(M(Editor(), "PropViewDataGrid"), DataGridView)
        grid.ClearSelection()
        grid.Rows(2).Selected = True
        ' The type editor's button is the first visible Button among the grid's controls once UCL
        ' is selected.
        Dim edit = AdminFixture.AllControls(SelectProperty("UCL")).OfType(Of Button)().First(Function(b) b.Visible)
        Run(AddressOf edit.PerformClick, Sub()
                                             Dim f = Application.OpenForms.OfType(Of LimitEditorDialog)().Single()
                                             f.Controls.OfType(Of CheckBox)().Last().Checked = True
                                             f.Controls.OfType(Of ComboBox)().Last().SelectedItem = "-"
                                             f.Controls.OfType(Of TextBox)().Last().Text = "0.5"
                                             ' BeginInvoke queues the OK click so that the dialog
                                             ' closes from its own message loop after this step
                                             ' returns.
                                             f.BeginInvoke(New Action(AddressOf f.AcceptButton.PerformClick))
                                         End Sub)
        Assert.Equal("F9.5", app.Fields(2).UCL.ToString())
    End Sub

    <Fact>
    Public Sub HelpOnAVariablePropertyNamesTheMissingHelpFile()
        Open("LINE1")
        Dim props = SelectProperty("UCL")
        ' F1 in the grid.
        props.GetType().GetMethod("OnHelpRequested", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(props, {New HelpEventArgs(Drawing.Point.Empty)})
        ' The expected path is the HelpFiles folder beside the assembly that holds HelpViewer.
        Dim file = Path.Combine(Path.GetDirectoryName(GetType(HelpViewer).Assembly.Location), "HelpFiles", "FieldUpperControl.html")
        Assert.Equal("Variable Help - help file not found: " & file, CType(M(Editor(), "VariableViewHelpViewer"), HelpViewer).Caption)
    End Sub

    ''' <summary>Selects a property of the current variable in the Variable View's property grid.</summary>
    Private Function SelectProperty(name As String) As PropertyGrid
        Dim props = CType(M(Editor(), "VariableViewPropertyGrid"), PropertyGrid)
        Dim root = props.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        ' Category items have no PropertyDescriptor, so ?. yields Nothing, which never equals
        ' name. Starting from the root means any category is searched.
        props.SelectedGridItem = Items(root).First(Function(i) i.PropertyDescriptor?.Name = name)
        Return props
    End Function

    Private Shared Function Items(item As GridItem) As IEnumerable(Of GridItem)
        ' Lists every descendant in pre-order, each item followed by its own children.
        Return item.GridItems.Cast(Of GridItem)().SelectMany(Function(i) {i}.Concat(Items(i)))
    End Function

    <Fact>
    Public Sub HelpFileButtonSetsTheChosenFile()
        Dim app = Open("LINE1")
        Dim ed = Editor()
        CType(M(ed, "PropertiesTabControl"), TabControl).SelectedTab = CType(M(ed, "TemplateViewTabPage"), TabPage)
        Dim props = CType(M(ed, "TemplateViewPropertyGrid"), PropertyGrid)
        Dim root = props.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        ' Unlike Items, this searches only two levels: categories, then their properties.
        props.SelectedGridItem = root.GridItems.Cast(Of GridItem)().SelectMany(Function(c) c.GridItems.Cast(Of GridItem)()).First(Function(i) i.PropertyDescriptor?.Name = "HelpFile")
        ' The grid's "..." button.
        Dim button = AdminFixture.AllControls(props).OfType(Of Button)().First(Function(b) b.Visible)
        ' Only the file name is stored, not the full path typed.
        Run(AddressOf button.PerformClick, Sub() AdminFixture.TypeFileName(Path.Combine(_dir, "LINE1.html")))
        Assert.Equal("LINE1.html", app.HelpFile)
        ' Cancel: the timer closes the dialog.
        Run(AddressOf button.PerformClick)
        ' The dialog was cancelled, so the value set before stays.
        Assert.Equal("LINE1.html", app.HelpFile)
    End Sub

End Class
