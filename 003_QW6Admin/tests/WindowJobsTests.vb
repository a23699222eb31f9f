Imports System.Reflection
Imports PELTENOR.DocComposer
Imports QW6Admin

''' <summary>
''' The main window's second Tools menu, its View menu and Exit, and the application editor's toolbar buttons
''' and log and document tabs.
''' </summary>
Public Class WindowJobsTests
    Inherits AppTestBase
    Implements IClassFixture(Of AdminFixture)

    ''' <summary>
    ''' The fixture is passed to AppTestBase, which holds the shared state the tests use (_form,
    ''' _dir).
    ''' </summary>
    Public Sub New(fixture As AdminFixture)
        MyBase.New(fixture)
    End Sub

    <Fact>
    Public Sub ViewApplicationsClosesTheChosenOneSavingItFirst()
        ' Two applications are opened and only the first is edited, so only LINE1 has unsaved
        ' changes.
        Dim first = Open("LINE1"), second = Open("LINE2")
        first.Title = "Changed"
        Run(Sub() Click(_form, "ViewApplicationsToolStripMenuItem"),
            Sub()
                Dim f = Application.OpenForms("ViewApplicationsDialog")
                Dim grid = CType(f.Controls("ApplicationsDataGridView"), DataGridView)
                ' The selection is cleared first so that only the LINE1.QWT row is selected when
                ' Close runs.
                grid.ClearSelection()
                ' Cell 1 holds the file name; Single requires exactly one matching row.
                grid.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(1).Value) = "LINE1.QWT").Selected = True
                ' The click is posted with BeginInvoke, so this step returns before the click is
                ' handled and Press("Yes") can answer the save question it raises.
                f.BeginInvoke(New Action(AddressOf CType(f.Controls("CloseItemsButton"), Button).PerformClick))
            End Sub, Press("Yes"), W)
        ' Only LINE2 stays open, and reloading LINE1 from disk shows that the edit was saved
        ' before the close.
        Assert.Equal({second}, AdminViewModel.Instance.Applications)
        Assert.Equal("Changed", AdminViewModel.Instance.DataService.LoadApplication(first.FileName).Title)
    End Sub

    <Fact>
    Public Sub UndoListShowsAnEditUntilItIsUndone()
        Dim app = Open("LINE1")
        ' Renaming variable 2 from Width to Height makes one undoable edit.
        app.Fields(2).Name = "Height"
        Click(_form, "UndoListToolStripMenuItem")
        Try
            Dim list = CType(M(AdminViewModel.Instance.UndoDialog, "UndoStackDataGridView"), DataGridView)
            Assert.True(AdminViewModel.Instance.UndoDialog.Visible)
            ' Row 0 shows the edited property's name in cell 1 and its old value in cell 2.
            Assert.Equal({"Name", "Width"}, {list.Rows(0).Cells(1).Value, list.Rows(0).Cells(2).Value})
            Click(Editor(), "UndoToolStripButton")
            ' Once the edit is undone, the list has no rows.
            Assert.Equal(0, list.RowCount)
        Finally
            ' A second click on the menu item runs in Finally, even if an assertion fails.
            Click(_form, "UndoListToolStripMenuItem")
        End Try
    End Sub

    <Fact>
    Public Sub FilesAndSecurityListsTheApplicationsFiles()
        Open("LINE1")
        ' The same dialog is opened from the main menu and from the editor's toolbar; names ending
        ' in Button are clicked on the editor, the others on the main form, and the mixed casing
        ' matches the control names as they stand.
        For Each item In {"ApplicationPropertiesToolStripMenuItem", "ApplicationPropertiesToolstripButton"}
            Dim found As String() = Nothing
            Run(Sub() Click(If(item.EndsWith("Button"), Editor(), CObj(_form)), item),
                Sub()
                    Dim grid = CType(Application.OpenForms("ApplicationPropertiesDialog").Controls.Find("DataGridView1", True).Single(), DataGridView)
                    ' Rows whose AttributesColumn is -1 are skipped; the rest must be exactly the
                    ' template and data file, in that order.
                    found = grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) CInt(r.Cells("AttributesColumn").Value) <> -1).Select(Function(r) CStr(r.Cells("NameColumn").Value)).ToArray()
                End Sub)
            Assert.Equal({"LINE1.QWT", "LINE1.QWD"}, found)
        Next
    End Sub

    <Fact>
    Public Sub ApplicationPropertiesCountTheDataFilesRecords()
        Open("LINE1")
        Dim count As Long = -1
        Run(Sub() Click(_form, "ApplicationPropertiesToolStripMenuItem"),
            Sub()
                Dim dialog = Application.OpenForms("ApplicationPropertiesDialog")
                ' RecordCount comes from the dialog's private view model field, read by
                ' reflection.
                count = CType(dialog.GetType().GetField("_AppPropsViewModel", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), AppPropertiesViewModel).RecordCount
            End Sub)
        Assert.Equal(1L, count)
    End Sub

    <Fact>
    Public Sub EditorTabsShowTheChangeLogMessagesAndDocuments()
        Dim app = Open("LINE1")
        ' The rename is saved so that the change log has an entry to show.
        app.Fields(2).Name = "Height"
        Run(Sub() Click(_form, "SaveToolStripButton"), Saving)
        ' The message log file is written straight to disk; the method name is used as spelled.
        File.WriteAllText(app.GetMessageLogAbosultePath(), "Checked by QA")
        ' A document with an empty ApplicationView is published for the application;
        ' PublishDocument must report Success.
        Assert.True(New QWDocumentRepository(app.FileName).PublishDocument(New QWDocument With {.Name = "Shift Report", .ApplicationView = ""}).Success)
        Dim ed = Editor(), tabs = CType(M(ed, "PropertiesTabControl"), TabControl)
        Dim changes = CType(M(ed, "ChangeLogDataGridView"), DataGridView).Rows.Cast(Of DataGridViewRow)
        ' Each change-log row is joined as SourceType,PropName,OldValue,NewValue; the rename gives
        ' "VARIABLE Height,Name,Width,Height".
        Assert.Contains("VARIABLE Height,Name,Width,Height", changes.Select(Function(r) String.Join(",", {"SourceType", "PropName", "OldValue", "NewValue"}.Select(Function(c) r.Cells("ChangeLog" & c).Value))))
        tabs.SelectedTab = CType(M(ed, "MessageLogTabPage"), TabPage)
        ' The message log tab shows the file's text in the Scintilla control inside
        ' TextFileEditor1.
        Assert.Equal("Checked by QA", CType(M(ed, "TextFileEditor1"), Control).Controls.OfType(Of ScintillaNET.Scintilla).Single().Text)
        ' Unlike the message log tab above, the documents tab is selected inside Run.
        Run(Sub() tabs.SelectedTab = CType(M(ed, "DocumentsTabPage"), TabPage))
        Dim view = M(ed, "ApplicationDocumentsView")
        ' ListDocuments is a private field of the documents view, read by reflection; it must list
        ' only the published document.
        Dim documents = CType(view.GetType().GetField("ListDocuments", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(view), ListView)
        Assert.Equal({"Shift Report"}, documents.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
    End Sub

    <Fact>
    Public Sub MessageLogWithAccentedLettersIsSavedUnchanged()
        Dim app = Open("LINE1")
        ' The accented text is written to disk, then saved again through the editor, and must read
        ' back unchanged.
        File.WriteAllText(app.GetMessageLogAbosultePath(), "Größe geprüft")
        Dim ed = Editor()
        CType(M(ed, "PropertiesTabControl"), TabControl).SelectedTab = CType(M(ed, "MessageLogTabPage"), TabPage)
        Run(Sub() Click(M(ed, "TextFileEditor1"), "SaveToolstripButton"), Press("OK"))
        Assert.Equal("Größe geprüft", File.ReadAllText(app.GetMessageLogAbosultePath()))
    End Sub

    <Fact>
    Public Sub OpenInQWWorkstationStartsItFromTheInstallPathOrFailsWithoutIt()
        Dim app = Open("LINE1")
        ' Missing: the error goes to the program's unhandled-exception handler, which shows it.
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() Click(Editor(), "OpenInQWButton"))
        Dim started = Path.Combine(_dir, "started.txt"), config = File.ReadAllText(AdminFixture.IqwPath)
        ' A shell script named QW6.EXE that writes its arguments, followed by a newline, to
        ' started.txt; chmod makes it runnable.
        File.WriteAllText(Path.Combine(_dir, "QW6.EXE"), "#!/bin/sh" & vbLf & "echo ""$@"" > " & started & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(_dir, "QW6.EXE")).WaitForExit()
        ' INSTALLPATH is inserted right after the [SYSTEM] line; the original text kept in config
        ' is written back in Finally.
        File.WriteAllText(AdminFixture.IqwPath, config.Replace("[SYSTEM]" & vbLf, "[SYSTEM]" & vbLf & "INSTALLPATH=" & _dir & vbLf))
        Try
            Click(_form, "OpenInQWWorkstationToolStripMenuItem")
            ' The process runs on its own, so the test polls for up to 10000 ms until the file
            ' holds a complete line.
            Assert.True(Threading.SpinWait.SpinUntil(Function() File.Exists(started) AndAlso File.ReadAllText(started).Contains(vbLf), 10000))
            ' The only argument passed is the application's file name.
            Assert.Equal(app.FileName, File.ReadAllText(started).Trim())
        Finally
            File.WriteAllText(AdminFixture.IqwPath, config)
        End Try
    End Sub

    <Fact>
    Public Sub ExitAsksToSaveAndCancelKeepsTheWindowOpen()
        Dim app = Open("LINE1")
        app.Title = "Changed"
        ' Cancel on the save question stops the exit: the window stays shown, the application
        ' stays open and it is still marked changed.
        Run(Sub() Click(_form, "ExitToolStripMenuItem"), Press("Cancel"))
        Assert.True(_form.Visible)
        Assert.Equal({app}, AdminViewModel.Instance.Applications)
        Assert.True(app.IsChanged)
    End Sub

End Class
