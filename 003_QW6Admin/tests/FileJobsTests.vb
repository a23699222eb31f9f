Imports System.Reflection
Imports QW6Admin

''' <summary>
''' The file jobs of the main window's menus, the editor toolbar and BeginView's tiles: archive, restore, rename,
''' clone, refresh and the recent-applications list.
''' </summary>
Public Class FileJobsTests
    Inherits AppTestBase
    Implements IClassFixture(Of AdminFixture)

    Public Sub New(fixture As AdminFixture)
        MyBase.New(fixture)
    End Sub

    ''' <summary>
    ''' Returns full paths of the files in the QWArchive folder under the test directory that match
    ''' a wildcard such as "LINE1*.QWZ". Directory.GetFiles throws DirectoryNotFoundException if
    ''' that folder does not exist, so call this only after a job that archives.
    ''' </summary>
    Private Function Archives(pattern As String) As String()
        Return Directory.GetFiles(Path.Combine(_dir, "QWArchive"), pattern)
    End Function

    <Fact>
    Public Sub ArchiveThenRestore()
        Dim file = Open("LINE1").FileName
        Run(Sub() Click(Editor(), "ArchiveApplicationToolstripButton"), Answer("BackupApplicationDialog", "BackupButton"), Press("OK"))
        ' Single fails unless the archive job left exactly one LINE1 .QWZ file.
        Dim zip = Archives("LINE1*.QWZ").Single()
        Dim restored = Path.Combine(_dir, "restored")
        ' The Restore Application tile, activated as a double-click does.
        Dim tiles = CType(M(M(_form, "BeginView1"), "BeginItemsListView"), ListView)
        ' ItemActivate carries only EventArgs and no item, so the tile to act on has to be the
        ' selected one before activation.
        tiles.Items("QWRestore").Selected = True
        ' OnItemActivate is protected, so reflection (NonPublic Or Instance) is the way to raise
        ' ItemActivate from outside the ListView.
        Run(Sub() GetType(ListView).GetMethod("OnItemActivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tiles, {EventArgs.Empty}),
            Answer("RestoreApplicationDialog", "RestoreButton", "SourceTextBox", zip, "DestinationTextBox", restored), Press("OK"))
        ' Loading the restored .QWT checks that the definition came back. Comparing bytes checks
        ' that the data file came back unchanged. ChangeExtension turns the opened ...\LINE1.QWT
        ' into its ...\LINE1.QWD sibling.
        Assert.Equal("LINE1", AdminViewModel.Instance.DataService.LoadApplication(Path.Combine(restored, "LINE1.QWT")).Title)
        Assert.Equal(IO.File.ReadAllBytes(Path.ChangeExtension(file, ".QWD")), IO.File.ReadAllBytes(Path.Combine(restored, "LINE1.QWD")))
    End Sub

    <Fact>
    Public Sub RestoreKeepsTheArchivesFolders()
        ' A zip with a file in a folder (the program's own backups are flat), restored through the dialog.
        Dim folder = Directory.CreateDirectory(Path.Combine(_dir, "src", "sub")).FullName
        IO.File.WriteAllText(Path.Combine(folder, "a.txt"), "nested")
        Dim zip = Path.Combine(_dir, "nested.zip")
        ' With recurse set to True, FastZip stores a.txt under the relative path sub/a.txt. A
        ' Nothing file filter takes every file.
        Call New ICSharpCode.SharpZipLib.Zip.FastZip().CreateZip(zip, Path.Combine(_dir, "src"), True, Nothing)
        Dim restored = Path.Combine(_dir, "restored")
        Run(Sub()
                ' Showing the dialog directly, and not through a tile, exercises only its own
                ' restore. Using disposes it once ShowDialog returns.
                Using dialog As New RestoreApplicationDialog()
                    dialog.ShowDialog()
                End Using
            End Sub, Answer("RestoreApplicationDialog", "RestoreButton", "SourceTextBox", zip, "DestinationTextBox", restored), Press("OK"))
        ' The file must be at restored\sub\a.txt, so the zip's folder was kept rather than
        ' flattened.
        Assert.Equal("nested", IO.File.ReadAllText(Path.Combine(restored, "sub", "a.txt")))
    End Sub

    <Fact>
    Public Sub RenameMovesTheFileAndTitle()
        Dim file = Open("LINE1").FileName
        Dim renamed = Path.Combine(_dir, "LINE2.QWT")
        Run(Sub() Click(_form, "RenameApplicationToolStripMenuItem"),
            Sub()
                ' The first TextBox in the dialog's Controls order gets the new path and the
                ' second gets the title, so this relies on that order. Single fails if more than
                ' one RenameDialog is open.
                Dim boxes = Application.OpenForms.OfType(Of RenameDialog)().Single().Controls.OfType(Of TextBox)().ToList()
                boxes(0).Text = renamed
                boxes(1).Text = "Line two"
            End Sub, Press("OK"))
        ' The old file being gone shows that the rename moves the file and does not copy it.
        Assert.False(IO.File.Exists(file))
        Assert.Equal(renamed, AdminViewModel.Instance.CurrentApplication.FileName)
        Assert.Equal("Line two", AdminViewModel.Instance.DataService.LoadApplication(renamed).Title)
        ' Before the move, the old file is archived under a LINE1_Rename_ name.
        Assert.Single(Archives("LINE1_Rename_*.QWZ"))
    End Sub

    <Fact>
    Public Sub CloneMakesAndOpensACopyButNotOverItsSource()
        Dim source = Open("LINE1").FileName
        Dim clone = Path.Combine(_dir, "CLONE.QWT")
        ' The source as destination is refused with a message and the dialog stays open for another.
        Run(Sub() Click(_form, "CloneApplicationToolStripMenuItem"), Answer("CloneApplicationDialog", "OK_Button", "DestinationTextBox", source, "TitleTextBox", "Clone"),
            Press("OK"), Answer("CloneApplicationDialog", "OK_Button", "DestinationTextBox", clone))
        ' The source still loads with title LINE1, so nothing was written over it.
        Assert.Equal("LINE1", AdminViewModel.Instance.DataService.LoadApplication(source).Title)
        Assert.Equal(clone, AdminViewModel.Instance.CurrentApplication.FileName)
        Assert.Equal({"Date", "Time", "Width"}, AdminViewModel.Instance.CurrentApplication.Fields.Select(Function(f) f.Name))
        ' The count is two because the source stays open beside the clone.
        Assert.Equal(2, AdminViewModel.Instance.Applications.Count)
        ' The clone has the title typed, and its tab and file name are the ones shown.
        Assert.Equal("Clone", AdminViewModel.Instance.DataService.LoadApplication(clone).Title)
        Dim tab = CType(CType(M(_form, "TabControlEx1"), TabControl).SelectedTab, ApplicationTabView)
        Assert.Same(AdminViewModel.Instance.CurrentApplication, tab.ViewModel)
        Assert.Equal(clone, CType(M(_form, "CurrentAppToolStripStatusLabel"), ToolStripItem).Text)
    End Sub

    <Fact>
    Public Sub RefreshArchivesAndRewritesTheApplication()
        Dim file = Open("LINE1").FileName
        Run(Sub() Click(_form, "CleanApplicationToolStripMenuItem"), Answer("RefreshApplicationDialog", "OK_Button"), W, W, Press("OK"))
        Assert.Single(Archives("LINE1_Refresh_*.QWZ"))
        Assert.Equal("LINE1", AdminViewModel.Instance.DataService.LoadApplication(file).Title)
    End Sub

    <Fact>
    Public Sub RecentApplicationReopensAClosedOne()
        ' LINE2, opened last, is the current application, so Close leaves only LINE1.
        Open("LINE1")
        Dim file = Open("LINE2").FileName
        Click(_form, "CloseApplicationToolStripMenuItem")
        Assert.Equal("LINE1.QWT", AdminViewModel.Instance.Applications.Single().Name)
        Open("LINE3")
        Click(_form, "CloseAllApplicationsToolStripMenuItem")
        Assert.Empty(AdminViewModel.Instance.Applications)
        ' After LINE2 is closed and then LINE3 is closed by Close All, entry index 1 of the recent
        ' list is expected to reopen LINE2. PerformClick raises the item's Click as a user click
        ' would.
        CType(M(_form, "RecentApplicationsToolStripMenuItem"), ToolStripMenuItem).DropDownItems(1).PerformClick()
        Assert.Equal(file, AdminViewModel.Instance.CurrentApplication.FileName)
    End Sub

End Class
