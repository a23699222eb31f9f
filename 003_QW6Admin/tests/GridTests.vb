Imports QW6Admin

''' <summary>
''' The application editor's Grid View data jobs and Variable View variable jobs, run from its menus.
''' </summary>
Public Class GridTests
    Inherits AppTestBase
    Implements IClassFixture(Of AdminFixture)

    Public Sub New(fixture As AdminFixture)
        MyBase.New(fixture)
    End Sub

    ''' <summary>
    ''' Selects the tab page first so the grid is on the shown page. For example, "GridView" selects
    ''' GridViewTabPage and returns GridViewDataGrid, while "VariableView" selects
    ''' VariableViewTabPage and returns PropViewDataGrid. Any name other than "GridView" gets
    ''' PropViewDataGrid.
    ''' </summary>
    Private Function Grid(ed As CompositeApplicationEditor, view As String) As DataGridView
        CType(M(ed, "PropertiesTabControl"), TabControl).SelectedTab = CType(M(ed, view & "TabPage"), TabPage)
        Return CType(M(ed, If(view = "GridView", "GridViewDataGrid", "PropViewDataGrid")), DataGridView)
    End Function

    ''' <summary>Right-clicks the grid and clicks the item of its context menu.</summary>
    Private Shared Sub Pick(ed As CompositeApplicationEditor, grid As DataGridView, item As String)
        ' Showing the strip at the grid's top-left raises its Opening event as a right-click
        ' would. Closing it afterwards lets the next Pick start from a closed menu.
        grid.ContextMenuStrip.Show(grid, Drawing.Point.Empty)
        Click(ed, item)
        grid.ContextMenuStrip.Close()
    End Sub

    ''' <summary>A timer step: types text into the open input box and clicks OK.</summary>
    Private Shared Function Type(text As String) As Action
        Return Sub()
                   ' The box is looked for on the last form in OpenForms, and it must be that
                   ' form's only TextBox. Press("OK") returns an action, which is invoked here at
                   ' once.
                   Application.OpenForms.Cast(Of Form)().Last().Controls.OfType(Of TextBox).Single().Text = text
                   Press("OK")()
               End Sub
    End Function

    <Fact>
    Public Sub FillReplaceAndRevertCellData()
        Dim app = Open("LINE1")
        Dim ed = Editor()
        Dim grid = Me.Grid(ed, "GridView")
        ' Row index 2 of the Length column is the third field, the one read back as app.Fields(2).
        grid.CurrentCell = grid("Length", 2)
        Run(Sub() Pick(ed, grid, "FillDataToolStripMenuItem"), Type("12"))
        Assert.Equal(12, app.Fields(2).Length)
        Run(Sub() Pick(ed, grid, "ReplaceDataToolStripMenuItem"), Answer("FindReplaceDialog", "ReplaceButton", "ReplaceTextBox", "10"))
        Assert.Equal(10, app.Fields(2).Length)
        ' Revert goes back to 12, the value before the replace, and not to the field's first
        ' value. It opens no dialog, so it needs no Run.
        Pick(ed, grid, "RevertCellDataToolStripMenuItem")
        Assert.Equal(12, app.Fields(2).Length)
    End Sub

    <Fact>
    Public Sub ReplaceUsesTheFindTextAndPropertyTheUserChose()
        Dim app = Open("LINE1")
        Dim ed = Editor()
        Dim grid = Me.Grid(ed, "GridView")
        grid.CurrentCell = grid("Length", 2)
        Run(Sub() Pick(ed, grid, "ReplaceDataToolStripMenuItem"),
            Sub()
                Dim f = Application.OpenForms("FindReplaceDialog")
                ' OpenForms returns Nothing until the dialog has opened. In that case the
                ' fixture's NotReady is thrown instead of failing on Nothing.
                If f Is Nothing Then Throw New AdminFixture.NotReady()
                ' The property is chosen before the find and replace text are typed, so "2" to "3"
                ' applies to Decimals and not to the Length cell that is current.
                CType(f.Controls.Find("PropertyNameComboBox", True).Single(), ComboBox).SelectedValue = "Decimals"
                Answer("FindReplaceDialog", "ReplaceButton", "FindTextBox", "2", "ReplaceTextBox", "3")()
            End Sub)
        ' Length stays 8 and Decimals goes from 2 to 3. The tuple checks both in one assert.
        Assert.Equal((8, 3), (app.Fields(2).Length, app.Fields(2).Decimals))
    End Sub

    <Fact>
    Public Sub VariableAddedByTypeIsDuplicated()
        Dim app = Open("LINE1")
        Dim ed = Editor()
        Dim grid = Me.Grid(ed, "VariableView")
        Click(ed, "AddNewTextVariableToolStripMenuItem")
        ' Column 1, row 3 is the variable just added, after the three of LINE1.
        grid.CurrentCell = grid(1, 3)
        Pick(ed, grid, "DuplicateVariableToolStripMenuItem")
        ' Skip(3) leaves the added variable and its duplicate, and both have Length 50.
        Assert.Equal({50, 50}, app.Fields.Skip(3).Select(Function(f) f.Length))
        ' Five rows are the three original variables plus the two new ones.
        Assert.Equal(5, grid.RowCount)
    End Sub

    <Fact>
    Public Sub VariableAndValueAreCopiedAndPasted()
        Dim app = Open("LINE1")
        Dim ed = Editor()
        Dim grid = Me.Grid(ed, "VariableView")
        grid.CurrentCell = grid(1, 2)
        Pick(ed, grid, "CopyVariableToolStripMenuItem")
        Pick(ed, grid, "PasteVariableAfterToolStripMenuItem")
        ' The pasted copy of Width gets the suffix _1 so that names stay unique.
        Assert.Equal({"Date", "Time", "Width", "Width_1"}, app.Fields.Select(Function(f) f.Name))
        grid = Me.Grid(ed, "GridView")
        ' Row 3 is the pasted Width_1. Its Decimals is copied into Time's row, and the expected 2
        ' shows the copy carried Width's value.
        grid.CurrentCell = grid("Decimals", 3)
        Pick(ed, grid, "CopyDataToolStripMenuItem")
        grid.CurrentCell = grid("Decimals", 1)
        Run(Sub() Pick(ed, grid, "PasteDataToolStripMenuItem"))
        Assert.Equal(2, app.Fields(1).Decimals)
    End Sub

    <Fact>
    Public Sub ReportTypeTypedInTheGridIsTakenByItsNameAndUnknownTextRefused()
        ' This is the converter that the FieldViewModel's ReportType property exposes through
        ' TypeDescriptor, and it parses typed text.
        Dim converter = ComponentModel.TypeDescriptor.GetProperties(GetType(FieldViewModel))("ReportType").Converter
        ' An all-lowercase enum name is accepted, while display-like text that does not match a
        ' name throws NotSupportedException.
        Assert.Equal(Lorvilor.QualityWindow.Models.Constants.ReportType.AttributeCount10, converter.ConvertFromString("attributecount10"))
        Assert.Throws(Of NotSupportedException)(Function() converter.ConvertFromString("Atribute Count = 10"))
    End Sub

    <Fact>
    Public Sub SearchBoxFiltersTheVariables()
        Open("LINE1")
        Dim ed = Editor()
        Dim grid = Me.Grid(ed, "VariableView")
        grid.CurrentCell = grid(1, 2)
        Dim box = CType(M(ed, "FilterToolstripTextBox"), ToolStripControlHost).Control
        ' "^t" is read as a pattern anchored at the start. Of Date, Time and Width, only Time
        ' begins with t, which also shows the match ignores case.
        box.Text = "^t"
        Assert.Equal("Time", CType(grid.Rows(0).DataBoundItem, FieldViewModel).Name)
        Assert.Equal(1, grid.RowCount)
        box.Text = ""
        Assert.Equal(3, grid.RowCount)
    End Sub

    <Fact>
    Public Sub RenumberingRewritesEveryVariableOfACalculation()
        ' The map UpdatePointers builds when fields V100 and V101 become V1 and V2.
        Dim pointers As New Collections.Generic.Dictionary(Of String, String) From {{"V100", "V1"}, {"V101", "V2"}}
        ' V100 becomes V1 and V101 becomes V2, with each variable replaced as a whole token.
        Assert.Equal("V1+V2", CalculationHelper.ReplaceVariables("V100+V101", pointers))
    End Sub

    <Fact>
    Public Sub CompressKeepsARangeThatEndsAList()
        ' An expression that is already compressed comes back unchanged, including the V4..V6
        ' range that closes the list.
        Assert.Equal("@SUM[V1,V2,V4..V6]+V9", CalculationHelper.Compress("@SUM[V1,V2,V4..V6]+V9"))
    End Sub

    <Fact>
    Public Sub ValidateAcceptsAConstantFollowedByAVariable()
        ' The test passes as long as Validate throws nothing.
        CalculationHelper.Validate("@MAX[@PI,V1]")
    End Sub

    <Fact>
    Public Sub ARangeWrittenHighFirstKeepsItsVariables()
        ' V4..V2 is expanded in ascending order, and V3, which lies inside it, is found.
        Assert.Equal("@SUM[V2,V3,V4]", CalculationHelper.Expand("@SUM[V4..V2]"))
        Assert.True(CalculationHelper.ContainsVariable("@SUM[V4..V2]", 3, True))
    End Sub

    <Fact>
    Public Sub ARangeIsExpandedOnlyWhereItIsWritten()
        ' V20 appears only in V1..V30. If expanding "V1..V3" replaced that text everywhere,
        ' "V1..V30" would turn into "V1,V2,V30" and lose V20.
        Assert.True(CalculationHelper.ContainsVariable("@SUM[V1..V3]/@SUM[V1..V30]", 20, True))
    End Sub

    <Fact>
    Public Sub RowDataFollowsItsRowWhenRowsAreInsertedOrRemoved()
        ' AllowUserToAddRows is False so there is no new-row placeholder to shift the indexes.
        Using grid As New DataGridViewEx() With {.AllowUserToAddRows = False}
            grid.Columns.Add("A", "A")
            grid.Rows.Add(3)
            Dim data = grid(1)
            ' Inserting one row at 0 moves the data from row 1 to 2, and removing row 0 moves it
            ' back to 1.
            grid.Rows.Insert(0, 1)
            Assert.Equal(2, data.RowIndex)
            grid.Rows.RemoveAt(0)
            Assert.Equal(1, data.RowIndex)
        End Using
    End Sub

End Class
