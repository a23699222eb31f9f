Imports System.Reflection
Imports QW6Admin

''' <summary>
''' The Rules &amp; Alarms and Units of Measure editors, opened from their BeginView tiles.
''' </summary>
Public Class RulesUnitsTests
    Inherits AppTestBase
    Implements IClassFixture(Of AdminFixture)

    Public Sub New(fixture As AdminFixture)
        MyBase.New(fixture)
    End Sub

    ''' <summary>Activates a BeginView tile as a double-click does; the timer does the steps.</summary>
    Private Shared Sub Tile(name As String, ParamArray steps As Action())
        Dim tiles = CType(M(M(_form, "BeginView1"), "BeginItemsListView"), ListView)
        tiles.Items(name).Selected = True
        Run(Sub() GetType(ListView).GetMethod("OnItemActivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tiles, {EventArgs.Empty}), steps)
    End Sub

    ''' <summary>The named control on the form opened last.</summary>
    Private Shared Function OnTop(name As String) As Control
        Return Application.OpenForms.Cast(Of Form)().Last().Controls.Find(name, True).Single()
    End Function

    <Fact>
    Public Sub RulesEditorShowsTheSelectedRulesDetailsAndSavesRulesAddedNew()
        Dim rules As New RulesViewModel()
        rules.LoadDefault()
        rules.Save()
        Dim shown As New List(Of String)
        ' The toolbar's Add New clicked, then the new rule filled in; the second gets the first one's zone picked again.
        Dim addNew = Function(name As String, min As String, max As String, condition As String) CType(
            Sub()
                Click(OnTop("RulesFileEditor1"), "AddNewToolStripButton")
                OnTop("RuleCodeTextBox").Text = name
                OnTop("RuleMinTextBox").Text = min
                OnTop("RuleMaxTextBox").Text = max
                CType(OnTop("RuleConditionComboBox"), ComboBox).SelectedValue = condition
                CType(OnTop("RuleZoneComboBox"), ComboBox).SelectedValue = "UCL"
                OnTop("RuleDescriptionTextBox").Text = name & " rule"
            End Sub, Action)
        Tile("ManageRules",
             Sub()
                 Dim grid = CType(OnTop("RulesDataGridView"), DataGridView)
                 shown.Add(CStr(grid.Rows(1).Cells(0).FormattedValue))
                 shown.Add(OnTop("RuleDescriptionTextBox").Text)
                 grid.CurrentCell = grid.Rows(1).Cells(0)
             End Sub,
             Sub()
                 shown.Add(OnTop("RuleDescriptionTextBox").Text)
                 ' A letter typed into Min leaves the rule's Min as it was.
                 OnTop("RuleMinTextBox").Text = "x"
                 shown.Add(CType(OnTop("RulesFileEditor1"), RulesFileEditor).ViewModel.GetItemAt(1).Min.ToString())
             End Sub,
             addNew("R1", "1", "2", ">"), addNew("R2", "3", "4", "<"),
             Sub() OnTop("RulesFileEditor1").BeginInvoke(New Action(AddressOf CType(M(OnTop("RulesFileEditor1"), "SaveToolStripButton"), ToolStripItem).PerformClick)),
             Press("OK"),
             Sub() CType(OnTop("RulesFileEditor1"), RulesFileEditor).ViewModel.Load())
        Assert.Equal({rules.GetItemAt(1).Name, rules.GetItemAt(0).Description, rules.GetItemAt(1).Description, rules.GetItemAt(1).Min.ToString()}, shown)
        Dim back As New RulesViewModel()
        back.Load()
        Assert.Equal({"R1 1 2 > UCL R1 rule", "R2 3 4 < UCL R2 rule"},
                     Enumerable.Range(rules.ItemCount, back.ItemCount - rules.ItemCount).Select(Function(i) back.GetItemAt(i)).Select(Function(r) $"{r.Name} {r.Min} {r.Max} {r.Condition} {r.Zone} {r.Description}"))
    End Sub

    <Fact>
    Public Sub RulesEditorUndoesADeleteInPlaceAndPastesANewRuleEachTime()
        Dim rules As New RulesViewModel()
        rules.LoadDefault()
        rules.Save()
        Dim shown As New List(Of String)
        Tile("ManageRules",
             Sub()
                 Dim editor = CType(OnTop("RulesFileEditor1"), RulesFileEditor)
                 Dim vm = editor.ViewModel
                 Try
                     ' A rule inserted at the top, then the rule second to last deleted and the deletion undone.
                     vm.InsertItem(0, New RuleItemViewModel With {.Name = "NEW"})
                     shown.Add(vm.ToString())
                     vm.RemoveItem(vm.GetItemAt(vm.ItemCount - 2))
                     Click(editor, "UndoToolStripButton")
                     shown.Add(vm.ToString())
                     ' Copied once and pasted twice: two rules of their own.
                     Click(editor, "CopyToolStripButton")
                     Click(editor, "PasteToolStripButton")
                     Click(editor, "PasteToolStripButton")
                     shown.Add(vm.Cast(Of Object)().Distinct().Count() & "/" & vm.ItemCount)
                     ' Copy with no rules listed does nothing.
                     vm.ClearItems()
                     Click(editor, "CopyToolStripButton")
                 Finally
                     ' Unchanged, the editor closes without asking to save.
                     vm.Load()
                 End Try
             End Sub)
        Assert.Equal(shown(0), shown(1))
        Assert.Equal((rules.ItemCount + 3) & "/" & (rules.ItemCount + 3), shown(2))
    End Sub

    <Fact>
    Public Sub UnitsEditorOpensTwice()
        ' A units file with units: the dialog, kept for the session, opens again with a current row.
        File.AppendAllText(AdminFixture.IqwPath, "UNITSFILE=" & Path.Combine(_dir, "QWUNITS.IQW") & vbLf)
        Dim units As New UnitsViewModel()
        units.LoadDefault()
        units.Save()
        Dim opened = 0
        For i = 1 To 2
            Tile("ManageUnits", Sub() opened += Application.OpenForms.OfType(Of UnitsFileEditorDialog)().Count())
        Next
        Assert.Equal(2, opened)
    End Sub

End Class
