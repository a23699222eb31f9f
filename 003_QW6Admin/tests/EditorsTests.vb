Imports System.Net.Sockets
Imports PELTENOR.Shared
Imports QW6Admin

''' <summary>
''' The shared-data editors, e-mail settings, security administrator and audit logs, each opened as its
''' BeginView tile opens it (AdminViewModel.Show*) and worked through its own dialog while a timer answers.
''' </summary>
Public Class EditorsTests
    Implements IClassFixture(Of AdminFixture)

    ''' <summary>
    ''' The fixture's shared folder is the same for every test in this class. It holds the units,
    ''' statistics and global script files and the audit database named in the constructor.
    ''' </summary>
    Private ReadOnly _dir As String

    Public Sub New(fixture As AdminFixture)
        _dir = fixture.SharedDir
        ' The shared files the tiles edit, and a centralized audit-log database (the View Audit Logs tile).
        If Not File.ReadAllText(AdminFixture.IqwPath).Contains("UNITSFILE") Then
            ' The keys are appended only when missing. xUnit builds a new instance of this class
            ' for each test, and without the Contains check each test would append the same keys
            ' again. For example, the second test finds UNITSFILE already there and skips this.
            ' The [Connections] section points the audit logs at logs.db in the same folder, read
            ' with SQLite.
            File.AppendAllText(AdminFixture.IqwPath, "UNITSFILE=" & Path.Combine(_dir, "QWUNITS.IQW") & vbLf & "STATSFILE=" & Path.Combine(_dir, "QWSTATS.IQW") & vbLf &
                               "GLOBALSCRIPT=" & Path.Combine(_dir, "GLOBAL.QWX") & vbLf & "[Connections]" & vbLf & "AuditDbType=Sqlite" & vbLf & "AuditLogsDb=Data Source=" & Path.Combine(_dir, "logs.db") & vbLf)
        End If
    End Sub

    ''' <summary>Runs a tile's opener; once its dialog T is up, work runs on it, then the steps; what stays open is closed.</summary>
    Private Shared Sub InDialog(Of T As Form)(open As Action, work As Action(Of T), ParamArray steps As Action())
        ' The opener runs inside Answering and returns True when it comes back. The steps are one
        ' built here that waits for the dialog, followed by the caller's steps in their order.
        AdminFixture.Answering(Function()
                                   open()
                                   Return True
                               End Function, New Action() {Sub()
                                                               ' LastOrDefault takes the newest open form of type
                                                               ' T, so work always gets the dialog this opener
                                                               ' raised and not an older one.
                                                               Dim dialog = Application.OpenForms.OfType(Of T)().LastOrDefault()
                                                               ' Throwing NotReady means the dialog is not up yet:
                                                               ' the step is tried again rather than failing, the
                                                               ' same waiting the base class's Answer uses.
                                                               If dialog Is Nothing Then Throw New AdminFixture.NotReady()
                                                               work(dialog)
                                                           End Sub}.Concat(steps).ToArray())
    End Sub

    Private Shared Function Find(Of T)(c As Control) As T
        ' The search is depth first: the direct children of type T come first, then each child's
        ' subtree in order, and the first non-null result wins. Because the sequence is lazy, the
        ' search stops at the first hit. It returns Nothing when no control of type T exists. For
        ' example, a grid inside a panel is not among the form's own controls, so the recursion
        ' into the panel returns it.
        Return c.Controls.OfType(Of T)().Concat(c.Controls.Cast(Of Control)().Select(Function(x) Find(Of T)(x))).FirstOrDefault(Function(x) x IsNot Nothing)
    End Function

    Private Shared Function Named(c As Control, name As String) As Control
        ' Find with True searches all descendants. First throws when no control has the name, so a
        ' misspelt name fails the test at once.
        Return c.Controls.Find(name, True).First()
    End Function

    ''' <summary>The text of the open message box (Mono's MessageBoxForm keeps it in a field).</summary>
    Private Shared Function MessageText() As String
        ' The last form in OpenForms is taken as the message box, so callers use this only from a
        ' step that runs while the box is on top.
        Dim box = Application.OpenForms.Cast(Of Form)().Last()
        ' The private field is read by reflection. If the top form has no such field, the ?. gives
        ' Nothing and CStr passes it on, which is why the CSV export step wraps the call in
        ' If(..., "").
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(box))
    End Function

    Private Shared Function Items(list As ToolStripItemCollection) As IEnumerable(Of ToolStripItem)
        ' The tool strip items are flattened with every nested drop-down item, parents before
        ' their children. A menu entry two levels deep can then be found by its name.
        Return list.Cast(Of ToolStripItem)().SelectMany(Function(i) {i}.Concat(If(TypeOf i Is ToolStripDropDownItem, Items(DirectCast(i, ToolStripDropDownItem).DropDownItems), {})))
    End Function

    Private Shared Sub Click(c As Control, name As String)
        ' Controls.Find sees only controls. Tool strip items are not controls, so when no control
        ' has the name, the item is looked up among the items of every tool strip under c.
        Dim item = c.Controls.Find(name, True).FirstOrDefault()
        Dim tool = If(item Is Nothing, AdminFixture.AllControls(c).OfType(Of ToolStrip)().SelectMany(Function(s) Items(s.Items)).First(Function(x) x.Name = name), Nothing)
        ' The click is posted with BeginInvoke so that a modal dialog it opens does not block the
        ' current step, and the next timer step can answer it. A control found by the name must be
        ' a Button, or DirectCast throws.
        c.BeginInvoke(New Action(Sub() If item IsNot Nothing Then DirectCast(item, Button).PerformClick() Else tool.PerformClick()))
    End Sub

    ''' <summary>A timer step: clicks the button with this caption on the message box opened last.</summary>
    Private Shared Function Press(caption As String) As Action
        Return Sub()
                   Dim box = Application.OpenForms.Cast(Of Form)().Last()
                   ' Mnemonic ampersands are stripped, so the caption Yes matches a button showing
                   ' &Yes.
                   Dim b = box.Controls.OfType(Of Button)().FirstOrDefault(Function(x) x.Text.Replace("&", "") = caption)
                   ' Unlike the base class's Press, this version waits with NotReady until a
                   ' button with the caption is there, instead of failing while the box is still
                   ' opening.
                   If b Is Nothing Then Throw New AdminFixture.NotReady()
                   box.BeginInvoke(New Action(AddressOf b.PerformClick))
               End Sub
    End Function

    <Fact>
    Public Sub UnitsLoadedFromDefaultsEditedSavedAndLoadedBack()
        Dim count = 0
        ' The work loads the built-in defaults, renames the first unit and saves through the
        ' editor, all on the open dialog. Answering then closes the dialog.
        InDialog(Of UnitsFileEditorDialog)(Sub() AdminViewModel.Instance.ShowUnitsEditor(),
                                            Sub(dialog)
                                                Dim editor = Find(Of UnitsFileEditor)(dialog)
                                                editor.ViewModel.LoadDefault()
                                                count = editor.ViewModel.ItemCount
                                                editor.ViewModel.GetItemAt(0).Description = "Furlongs"
                                                editor.Save()
                                            End Sub)
        ' A fresh UnitsViewModel reads the units back independently of the dialog. The saved file
        ' must therefore hold both the full default count and the changed description.
        Dim back As New UnitsViewModel()
        back.Load()
        Assert.True(count > 0)
        Assert.Equal(count, back.ItemCount)
        Assert.Equal("Furlongs", back.GetItemAt(0).Description)
    End Sub

    <Fact>
    Public Sub UnitsMovedUnderAFilterPastedTwiceAndAFailedSaveOnCloseKeepsTheEditorOpen()
        ' These values are captured inside timer steps and checked together in one assertion at
        ' the end.
        Dim order = "", closed = True, index = -1, pastes = 0
        Dim editor As UnitsFileEditor = Nothing
        InDialog(Of UnitsFileEditorDialog)(Sub() AdminViewModel.Instance.ShowUnitsEditor(),
                                            Sub(dialog)
                                                editor = Find(Of UnitsFileEditor)(dialog)
                                                ' The list is emptied first, so the four units
                                                ' inserted below make up the whole list: mm, kg, cm,
                                                ' g.
                                                editor.ViewModel.ClearItems()
                                                For Each u In {"mm Millimetres", "kg Kilograms", "cm Centimetres", "g Grams"}
                                                    editor.InsertItem(editor.ViewModel.ItemCount, New UnitItemViewModel With {.Value = u.Split(" "c)(0), .Description = u.Split(" "c)(1)})
                                                Next
                                                ' The current cell on row 0 makes mm the copied
                                                ' item. Two pastes give mm three times in a row.
                                                ' Pastes counts the distinct mm items, and the
                                                ' assert needs 3, so each paste must add its own
                                                ' item.
                                                Find(Of DataGridView)(editor).CurrentCell = Find(Of DataGridView)(editor)(0, 0)
                                                editor.CopySelectedItem()
                                                editor.PasteItem()
                                                editor.PasteItem()
                                                pastes = editor.ViewModel.InnerList.Where(Function(u) u.Value = "mm").Distinct().Count()
                                                ' The filter shows the three mm rows and cm; Move Up on cm moves it above kg in the full list.
                                                Named(editor, "SearchTextBox1").Text = "METRE"
                                                ' Under the METRE filter the grid shows mm, mm, mm
                                                ' and cm, so row 3 is cm. The index is into the
                                                ' filtered rows, not cm's place 4 in the full list
                                                ' of mm, mm, mm, kg, cm, g.
                                                Find(Of DataGridView)(editor).CurrentCell = Find(Of DataGridView)(editor)(0, 3)
                                                Click(editor, "MoveUpButton")
                                            End Sub,
                                            Sub()
                                                ' The order is read in the next step, after the
                                                ' posted Move Up click has run. With the filter
                                                ' cleared, the full list is what gets checked.
                                                order = String.Join(",", editor.ViewModel.InnerList.Select(Function(u) u.Value))
                                                Named(editor, "SearchTextBox1").Text = ""
                                                ' An empty value fails the save that Yes asks for.
                                                editor.ViewModel.InnerList.Last().Value = ""
                                                ' Close is posted and asks to save. Yes starts a
                                                ' save that fails on the empty value, CloseTopForm
                                                ' removes the error box, and Close returns False,
                                                ' keeping the editor open. A second Close is then
                                                ' answered No, and the last step still reads item 1.
                                                editor.BeginInvoke(New Action(Sub() closed = editor.Close()))
                                            End Sub,
                                            Press("Yes"), AddressOf AdminFixture.CloseTopForm,
                                            Sub() editor.BeginInvoke(New Action(Sub() editor.Close())),
                                            Press("No"),
                                            Sub() index = editor.ViewModel.GetItemAt(1).Index)
        ' The values are joined into one string so that a failure shows all of them at once. The
        ' expected value reads: order after Move Up, three mm items, Close refused, and index 1
        ' for the second item.
        Assert.Equal("mm,mm,mm,cm,kg,g|3|False|1", $"{order}|{pastes}|{closed}|{index}")
    End Sub

    <Fact>
    Public Sub StatisticsLoadedFromDefaultsEditedSavedAndLoadedBack()
        Dim hidden = ""
        InDialog(Of StatisticsFileEditorDialog)(Sub() AdminViewModel.Instance.ShowStatsEditor(),
                                                 Sub(dialog)
                                                     Dim editor = Find(Of StatisticsEditor)(dialog)
                                                     editor.ViewModel.LoadDefault()
                                                     ' The first visible statistic is hidden and its
                                                     ' description kept. After the save, a fresh
                                                     ' StatisticsViewModel must list it among HiddenItems
                                                     ' and not among VisibleItems.
                                                     Dim item = editor.ViewModel.VisibleItems.First()
                                                     hidden = item.Description
                                                     editor.ViewModel.MakeHidden(item)
                                                     editor.Save()
                                                 End Sub)
        Dim back As New StatisticsViewModel()
        back.Load()
        Assert.Contains(back.HiddenItems, Function(s) s.Description = hidden)
        Assert.DoesNotContain(back.VisibleItems, Function(s) s.Description = hidden)
    End Sub

    <Fact>
    Public Sub RulesLoadedFromDefaultsEditedSavedAndLoadedBackAndABadRuleRefused()
        ' The rules file path comes from settings. It is read before the dialog opens so that its
        ' contents can be compared after both saves.
        Dim rulesFile = New SettingsViewModel().RulesFile
        Dim refused = ""
        InDialog(Of RulesFileEditorDialog)(Sub() AdminViewModel.Instance.ShowRulesEditor(),
                                            Sub(dialog)
                                                Dim editor = Find(Of RulesFileEditor)(dialog)
                                                editor.ViewModel.LoadDefault()
                                                editor.ViewModel.GetItemAt(0).Description = "Edited rule"
                                                ' Save is posted, and the next step runs once it has
                                                ' finished. That step snapshots the file as .saved,
                                                ' then closes the form the save leaves on top.
                                                editor.BeginInvoke(New Action(AddressOf editor.Save))
                                            End Sub,
                                            Sub()
                                                File.Copy(rulesFile, rulesFile & ".saved")
                                                AdminFixture.CloseTopForm()
                                            End Sub,
                                            Sub()
                                                Dim editor = Find(Of RulesFileEditor)(Application.OpenForms.OfType(Of RulesFileEditorDialog)().Last())
                                                ' An empty description must be refused. The
                                                ' following steps capture the message box text,
                                                ' close the box, and Load the file back into the
                                                ' editor so the dialog closes without the bad rule.
                                                editor.ViewModel.GetItemAt(0).Description = ""
                                                editor.BeginInvoke(New Action(AddressOf editor.Save))
                                            End Sub,
                                            Sub() refused = MessageText(),
                                            Sub() AdminFixture.CloseTopForm(),
                                            Sub() Find(Of RulesFileEditor)(Application.OpenForms.OfType(Of RulesFileEditorDialog)().Last()).ViewModel.Load())
        Dim back As New RulesViewModel()
        back.Load()
        Assert.Equal("Edited rule", back.GetItemAt(0).Description)
        Assert.Contains("Description is required", refused)
        ' The file after the refused save must match the snapshot taken after the good save, so a
        ' refused save writes nothing.
        Assert.Equal(File.ReadAllText(rulesFile & ".saved"), File.ReadAllText(rulesFile))
    End Sub

    <Fact>
    Public Sub DirectoryEntryAddedAndSaved()
        Dim dirFile = Path.Combine(_dir, "Plant.DIR")
        InDialog(Of DirectoryEditorDialog)(Sub() AdminViewModel.Instance.ShowDirectoryEditor(),
                                            Sub(dialog)
                                                Dim editor = Find(Of DirectoryFileEditor)(dialog)
                                                editor.ViewModel.Caption = "Plant"
                                                ' A caption and one wildcard entry are set. Save on
                                                ' the dialog's tool strip raises a file dialog,
                                                ' which the next step answers with Plant.DIR.
                                                editor.ViewModel.AddFile(Path.Combine(_dir, "*.QWT"))
                                                Click(dialog, "SaveToolStripButton")
                                            End Sub,
                                            Sub() AdminFixture.TypeFileName(dirFile))
        ' Opening the saved file into a fresh DirectoryViewModel checks that the caption and the
        ' single entry survive the round trip.
        Dim saved As New DirectoryViewModel() With {.FileName = dirFile}
        saved.Open()
        Assert.Equal("Plant", saved.Caption)
        Assert.Equal(Path.Combine(_dir, "*.QWT"), saved.InnerList.Single().FileName)
    End Sub

    <Fact>
    Public Sub DirectoryRowsDroppedWhereTheMarkShowsAndOtherDataIgnored()
        Dim order As String() = Nothing
        Dim duplicateEnabled = True
        InDialog(Of DirectoryEditorDialog)(Sub() AdminViewModel.Instance.ShowDirectoryEditor(),
                                            Sub(dialog)
                                                Dim editor = Find(Of DirectoryFileEditor)(dialog)
                                                Try
                                                    ' A to D become grid rows 0 to 3, and the first
                                                    ' letter of each entry identifies it in the order
                                                    ' read below.
                                                    For Each name In {"A", "B", "C", "D"}
                                                        editor.ViewModel.AddFile(name & "*.QWT")
                                                    Next
                                                    Dim grid = Find(Of DataGridViewEx)(editor)
                                                    ' A drop as the grid makes it: the mark is set while dragging over a row.
                                                    Dim drop = Sub(data As Object, row As Integer, after As Boolean)
                                                                   grid.InsertionMark.Index = row
                                                                   grid.InsertionMark.AppearsAfterItem = after
                                                                   ' OnDragDrop is protected on Control, so reflection
                                                                   ' calls it on the grid with a DragEventArgs carrying
                                                                   ' the data and the Move effect.
                                                                   GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DragEventArgs(New DataObject(data), 0, 0, 0, DragDropEffects.Move, DragDropEffects.Move)})
                                                               End Sub
                                                    ' Trace from A,B,C,D: D dropped after row 0 gives
                                                    ' A,D,B,C. Then row 0, now A, dropped before row 3,
                                                    ' which is C, gives D,B,A,C. A file path is not a
                                                    ' row, so the last drop must leave that order.
                                                    drop(grid.Rows(3), 0, True)
                                                    drop(grid.Rows(0), 3, False)
                                                    drop("C:\a file from the desktop.txt", 1, False)
                                                    order = editor.ViewModel.InnerList.Select(Function(i) i.FileName.Substring(0, 1)).ToArray()
                                                    ' Emptying the list leaves no row to duplicate, so
                                                    ' the Duplicate button must then be disabled.
                                                    editor.ViewModel.ClearItems()
                                                    duplicateEnabled = Named(editor, "DuplicateButton").Enabled
                                                Finally
                                                    ' A new, unchanged list: the dialog then closes without asking to save.
                                                    editor.CreateNew()
                                                End Try
                                            End Sub)
        Assert.Equal({"D", "B", "A", "C"}, order)
        Assert.False(duplicateEnabled)
    End Sub

    <Fact>
    Public Sub GlobalScriptSavedToFile()
        InDialog(Of ScriptEditorDialog)(Sub() AdminViewModel.Instance.ShowGlobalScriptEditor(),
                                         Sub(dialog)
                                             ' The script text is set on the Scintilla control
                                             ' directly. Save must write it to GLOBAL.QWX, the
                                             ' GLOBALSCRIPT path from the constructor.
                                             Find(Of ScintillaNET.Scintilla)(dialog).Text = "Sub Main" & vbCrLf & "End Sub"
                                             Click(dialog, "SaveToolStripButton")
                                         End Sub)
        Assert.Contains("Sub Main", File.ReadAllText(Path.Combine(_dir, "GLOBAL.QWX")))
    End Sub

    <Fact>
    Public Sub CbaNewSavesEachDocumentToItsOwnFileAndACancelledNameKeepsTheText()
        Dim first = Path.Combine(_dir, "FIRST.CBA"), second = Path.Combine(_dir, "SECOND.CBA")
        Dim box As RichTextBox = Nothing, kept As String = Nothing
        ' Types text as the user does, then clicks New once the file before is saved.
        Dim typeAndNew = Function(text As String, saved As String) As Action
                             ' The step waits with NotReady until the previous document's file
                             ' exists, types at the caret, then clicks New. New on a changed
                             ' document raises a file dialog, which the step after it answers.
                             Return Sub()
                                        If saved IsNot Nothing AndAlso Not File.Exists(saved) Then Throw New AdminFixture.NotReady()
                                        box.SelectedText = text
                                        ' box.Parent is searched because Click looks through the
                                        ' tool strips under the control it is given.
                                        Click(box.Parent, "NewToolStripButton")
                                    End Sub
                         End Function
        ' Sequence: First is saved to FIRST.CBA and Second to SECOND.CBA. Third is typed and New
        ' clicked, but that file dialog is cancelled. The last step waits until the editor is the
        ' top visible form again and reads the box.
        InDialog(Of CBAFileEditorDialog)(Sub() AdminViewModel.Instance.ShowCBAFileEditor(),
                                         Sub(dialog) box = Find(Of RichTextBox)(dialog),
                                         typeAndNew("First", Nothing), Sub() AdminFixture.TypeFileName(first),
                                         typeAndNew("Second", first), Sub() AdminFixture.TypeFileName(second),
                                         typeAndNew("Third", second), Press("Cancel"),
                                         Sub()
                                             If Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Visible) IsNot box.FindForm() Then Throw New AdminFixture.NotReady()
                                             kept = box.Text
                                         End Sub)
        Assert.Contains("First", File.ReadAllText(first))
        Assert.Contains("Second", File.ReadAllText(second))
        ' The cancelled name must leave the unsaved text in the editor.
        Assert.Equal("Third", kept)
    End Sub

    <Fact>
    Public Sub CbaEditsSavedWhenAskedBeforeAnotherFileIsOpened()
        Dim draft = Path.Combine(_dir, "DRAFT.CBA"), other = Path.Combine(_dir, "OTHER.CBA")
        ' OTHER.CBA holds a small RTF document whose text is Other, so showing it proves the open
        ' replaced the draft.
        File.WriteAllText(other, "{\rtf1\ansi Other}")
        Dim box As RichTextBox = Nothing, shown As String = Nothing
        InDialog(Of CBAFileEditorDialog)(Sub() AdminViewModel.Instance.ShowCBAFileEditor(),
                                         Sub(dialog)
                                             box = Find(Of RichTextBox)(dialog)
                                             box.SelectedText = "Draft"
                                             ' Open on the changed draft asks to save. Yes leads
                                             ' to a file dialog answered with DRAFT.CBA. OTHER.CBA
                                             ' is typed only after the draft exists, because both
                                             ' answers go to file dialogs.
                                             Click(dialog, "OpenToolStripButton")
                                         End Sub,
                                         Press("Yes"), Sub() AdminFixture.TypeFileName(draft),
                                         Sub()
                                             If Not File.Exists(draft) Then Throw New AdminFixture.NotReady()
                                             AdminFixture.TypeFileName(other)
                                         End Sub,
                                         Sub()
                                             ' The step waits until the box no longer shows the
                                             ' draft, then records what it shows.
                                             If box.Text = "Draft" Then Throw New AdminFixture.NotReady()
                                             shown = box.Text
                                         End Sub)
        Assert.Contains("Draft", File.ReadAllText(draft))
        Assert.Equal("Other", shown)
    End Sub

    <Fact>
    Public Sub EmailOptionsSavedTestMailReceivedAndABadAddressRefused()
        ' A free port of four digits: the dialog's port box takes no more (its mask is 0000).
        Dim port = Enumerable.Range(2525, 7000).First(Function(p)
                                                           Dim listener As New TcpListener(Net.IPAddress.Loopback, p)
                                                           Try
                                                               listener.Start()
                                                               listener.Stop()
                                                               Return True
                                                           Catch ex As SocketException
                                                               Return False
                                                           End Try
                                                       End Function)
        Dim output As New Text.StringBuilder()
        Dim refused = ""
        ' The smtpd DebuggingServer from Python prints each message it receives to standard
        ' output, which is redirected here. With -u that output is unbuffered, so lines arrive
        ' while the server runs.
        Using smtp = Process.Start(New ProcessStartInfo("python3", $"-u -m smtpd -n -c DebuggingServer 127.0.0.1:{port}") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            AddHandler smtp.OutputDataReceived, Sub(s, e)
                                                    ' OutputDataReceived is raised on another thread, so
                                                    ' appends and the final read share the lock on
                                                    ' output.
                                                    SyncLock output
                                                        output.AppendLine(e.Data)
                                                    End SyncLock
                                                End Sub
            smtp.BeginOutputReadLine()
            ' The sleep gives the server time to start listening before the dialog connects to it.
            Threading.Thread.Sleep(1500)
            Try
                ' Steps: Save refuses the bad From address and its message is captured, then the
                ' box is closed. A valid address is then saved and its box closed. Finally the
                ' test page sends a mail, and the text of the box that follows is appended.
                InDialog(Of EmailServerOptionsDialog)(Sub() AdminViewModel.Instance.ShowEmailServerEditor(),
                                                       Sub(dialog)
                                                           Named(dialog, "txtAddress").Text = "127.0.0.1"
                                                           Named(dialog, "txtPort").Text = port.ToString()
                                                           DirectCast(Named(dialog, "cbNoCredentials"), CheckBox).Checked = True
                                                           DirectCast(Named(dialog, "cbEnabled"), CheckBox).Checked = True
                                                           Named(dialog, "txtDefaultFrom").Text = "not an address"
                                                           Click(dialog, "btnSave")
                                                       End Sub,
                                                       Sub() refused = MessageText(),
                                                       Sub() AdminFixture.CloseTopForm(),
                                                       Sub()
                                                           Dim dialog = Application.OpenForms.OfType(Of EmailServerOptionsDialog)().Last()
                                                           Named(dialog, "txtDefaultFrom").Text = "qw@example.com"
                                                           Click(dialog, "btnSave")
                                                       End Sub,
                                                       Sub() AdminFixture.CloseTopForm(),
                                                       Sub()
                                                           Dim dialog = Application.OpenForms.OfType(Of EmailServerOptionsDialog)().Last()
                                                           Click(dialog, "tsbTestConfiguration")
                                                           Named(dialog, "txtTestTo").Text = "ann@example.com"
                                                           Named(dialog, "txtTestSubject").Text = "QW test mail"
                                                           Click(dialog, "btnSend")
                                                       End Sub,
                                                       Sub() refused &= MessageText())
                ' The extra wait lets the server print the received mail before the process is
                ' stopped.
                Threading.Thread.Sleep(500)
            Finally
                ' Kill and WaitForExit sit in Finally so the server is stopped even when a dialog
                ' step throws.
                smtp.Kill()
                smtp.WaitForExit()
            End Try
            Assert.Contains("not a valid email address", refused)
        End Using
        ' The options are created again from the stored configuration. Address, port and From must
        ' be the values of the second, accepted Save.
        Dim saved = PELTENOR.Core.Configuration.Options.EmailServerOptions.Create()
        Assert.Equal(("127.0.0.1", port, "qw@example.com"), (saved.ServerAddress, saved.Port, saved.DefaultFromAddress))
        ' The debugging server prints the message headers, so the subject line shows that the test
        ' mail arrived.
        Assert.Contains("Subject: QW test mail", output.ToString())
    End Sub

    <Fact>
    Public Sub UserAddedWithRolesGetsAPasswordAndSignsInAndTheAuditLogListsIt()
        InDialog(Of SecurityEditorDialog)(Sub() AdminViewModel.Instance.ShowSecurityEditor(),
                                           Sub(dialog)
                                               Dim editor = Find(Of SecurityEditor)(dialog)
                                               editor.ViewModel.AddNew()
                                               ' AddNew appends the user, so it is the last in
                                               ' AllUsers. Its row is then made current so Set
                                               ' Password acts on it.
                                               With editor.ViewModel.AllUsers.Last()
                                                   .UserName = "boss"
                                                   .IsAdmin = True
                                                   .IsSecurityAdmin = True
                                                   .IsConfigurationManager = True
                                                   .IsToolsAndUtilitiesManager = True
                                               End With
                                               Find(Of DataGridView)(editor).CurrentCell = Find(Of DataGridView)(editor).Rows(editor.ViewModel.AllUsers.Count - 1).Cells(0)
                                               Click(editor, "SetPasswordToolStripButton")
                                           End Sub,
                                           Sub()
                                               Dim dialog = Application.OpenForms.OfType(Of SetPasswordDialog)().Last()
                                               ' Every text box of SetPasswordDialog gets the same
                                               ' text, so the password and its confirmation match.
                                               For Each box In AdminFixture.AllControls(dialog).OfType(Of TextBox)()
                                                   box.Text = "s3cret"
                                               Next
                                               ' The accept button is clicked through BeginInvoke
                                               ' so this step returns before the dialog closes.
                                               dialog.BeginInvoke(New Action(AddressOf dialog.AcceptButton.PerformClick))
                                           End Sub,
                                           Sub() Click(Application.OpenForms.OfType(Of SecurityEditorDialog)().Last(), "OKButton"))
        ' Only after OK saves the users can LogOn succeed with the new name and password and make
        ' that user CurrentUser.
        Assert.True(AdminFixture.LogOn("boss", "s3cret"))
        Assert.Equal("boss", AdminViewModel.Instance.CurrentUser.UserName)

        ' The agent service's part (011): it publishes the queued sign-ins to the audit log.
        Dim queue As New PELTENOR.Core.Infrastructure.Messaging.QWMessageQueue()
        ' The loop drains the topic. Each message is loaded into a new
        ' PublishAuthenticationQWMessage, handled, then completed, and the next Dequeue waits up
        ' to a minute. The loop ends when Dequeue returns no value.
        Dim message = queue.Dequeue(PELTENOR.Core.Features.Users.Tasks.PublishAuthenticationQWMessage.TopicKey, TimeSpan.FromMinutes(1))
        While message.HasValue
            Dim handler As New PELTENOR.Core.Features.Users.Tasks.PublishAuthenticationQWMessage()
            handler.TryLoad(CInt(message.Value.Id), handler.Topic, message.Value.JsonPayload)
            handler.TryHandle()
            queue.Complete(message.Value.Id)
            message = queue.Dequeue(handler.Topic, TimeSpan.FromMinutes(1))
        End While
        Dim listed = ""
        ' The viewer opens inside Answering. The steps select User Logins under the first root
        ' node and join every cell of every grid on the top form into one string, which must
        ' contain boss.
        AdminFixture.Answering(Function()
                                   AdminViewModel.Instance.ShowAuditLogsDialog(Nothing, PELTENOR.UI.WinForms.Features.AuditLogs.AuditLogTypeFilter.All)
                                   ' The viewer is not modal: the test keeps its messages going until it is closed.
                                   While Application.OpenForms.OfType(Of PELTENOR.UI.WinForms.Features.AuditLogs.AuditLogsViewer)().Any()
                                       Application.DoEvents()
                                   End While
                                   Return True
                               End Function,
                               Sub()
                                   Dim tree = Find(Of TreeView)(Application.OpenForms.Cast(Of Form)().Last())
                                   tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "User Logins")
                               End Sub,
                               Sub() listed = String.Join(" ", AdminFixture.AllControls(Application.OpenForms.Cast(Of Form)().Last()).OfType(Of DataGridView)().SelectMany(Function(g) g.Rows.Cast(Of DataGridViewRow)()).SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)()).Select(Function(c) CStr(c.FormattedValue))))
        Assert.Contains("boss", listed)
    End Sub

    <Fact>
    Public Sub UserSaveThatFailsReachesTheCallerAndLeavesTheStoredValues()
        ' dora goes straight into the store, so the editor's save below meets a name already
        ' taken.
        AdminFixture.AddUser("dora", "pw", SecurityRoleFlags.User)
        ' The same name again, in other case: the store refuses it.
        Dim user As New SecurityUserViewModel() With {.UserName = "Dora"}
        ' AcceptChanges runs under Answering so any box it raises gets closed. Record.Exception
        ' returns the exception instead of throwing it.
        Dim failure = AdminFixture.Answering(Function() Record.Exception(Sub() user.AcceptChanges()))
        Assert.IsType(Of InvalidOperationException)(failure)
        ' RejectChanges must bring back the stored values. This user was never stored, so its name
        ' returns to empty.
        user.RejectChanges()
        Assert.Equal("", user.UserName)
    End Sub

    <Fact>
    Public Sub UserMarkedDeletedDoesNotLetAllLockedOrDisabledUsersBeSaved()
        Dim model As New SecurityViewModel()
        model.Add(New SecurityUserViewModel() With {.UserName = "ann", .IsLocked = True, .IsDisabled = True})
        model.Add(New SecurityUserViewModel() With {.UserName = "bob", .IsDeleted = True})
        ' bob is marked deleted and is not counted, so the one user left is both locked and
        ' disabled. Validate must report both in one ValidationException.
        Dim failure = Assert.Throws(Of ValidationException)(Sub() model.Validate())
        Assert.Contains("All users are locked out", failure.Message)
        Assert.Contains("All users are disabled", failure.Message)
    End Sub

    <Fact>
    Public Sub RejectedSecurityEditsLeaveTheReloadedUsersUnchanged()
        AdminFixture.AddUser("erin", "pw", SecurityRoleFlags.User)
        Dim model As New SecurityViewModel()
        model.Load()
        ' The change is made on a user loaded from the store. RejectChanges must clear IsChanged
        ' and bring FullName back to its stored empty value.
        model.AllUsers.Single(Function(u) u.UserName = "erin").FullName = "Erin"
        model.RejectChanges()
        Assert.False(model.IsChanged)
        Assert.Equal("", model.AllUsers.Single(Function(u) u.UserName = "erin").FullName)
    End Sub

    <Fact>
    Public Sub UsersExportedToCsvAndImportedBack()
        ' carl is stored before the dialog opens, so the user list and the export both include
        ' him.
        AdminFixture.AddUser("carl", "pw", SecurityRoleFlags.User)
        Dim csv = Path.Combine(_dir, "users.csv")
        ' Mono's file dialog starts in the desktop folder when the caller names none, and refuses to work without it.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        Dim imported = 0
        Dim names As String() = Nothing
        InDialog(Of SecurityEditorDialog)(Sub() AdminViewModel.Instance.ShowSecurityEditor(),
                                           Sub(dialog)
                                               ' The user list shows the user names it holds.
                                               names = AdminFixture.AllControls(dialog).OfType(Of DataGridView)().Single().Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(1).FormattedValue)).ToArray()
                                               ' Export raises a file dialog answered with
                                               ' users.csv. The step after it waits for the
                                               ' export's error box and closes it.
                                               Click(dialog, "ExportToCSVToolStripMenuItem")
                                           End Sub,
                                           Sub() AdminFixture.TypeFileName(csv),
                                           Sub() If Not If(MessageText(), "").Contains("export to CSV") Then Throw New AdminFixture.NotReady() Else AdminFixture.CloseTopForm(), ' the export's error box: Utils.StartProcess can't open the CSV here
                                           Sub()
                                               Dim editor = Find(Of SecurityEditor)(Application.OpenForms.OfType(Of SecurityEditorDialog)().Last())
                                               ' carl is removed from the editor's list only, then
                                               ' imported from the same CSV. The count must be
                                               ' exactly 1, so the import adds him back once.
                                               editor.ViewModel.Remove(editor.ViewModel.AllUsers.Single(Function(u) u.UserName = "carl"))
                                               Click(Application.OpenForms.OfType(Of SecurityEditorDialog)().Last(), "ImportFromCSVToolStripMenuItem")
                                           End Sub,
                                           Sub() AdminFixture.TypeFileName(csv),
                                           Sub() AdminFixture.CloseTopForm(),
                                           Sub() imported = Find(Of SecurityEditor)(Application.OpenForms.OfType(Of SecurityEditorDialog)().Last()).ViewModel.AllUsers.Where(Function(u) u.UserName = "carl").Count())
        Assert.Contains("carl", names)
        Assert.Contains("carl", File.ReadAllText(csv))
        Assert.Equal(1, imported)
    End Sub

End Class
