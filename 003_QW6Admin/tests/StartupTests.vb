Imports System.Collections.ObjectModel
Imports System.Reflection
Imports Lorvilor.QualityWindow.SecurityDomain
Imports PELTENOR.Shared
Imports QW6Admin

''' <summary>
''' Startup's steps after the licence (My/MyApplication.vb), as it calls them, on the fixture's shared folder:
''' the shared configuration and its write access, the security database, the admin login, the command line.
''' </summary>
Public Class StartupTests
    Implements IClassFixture(Of AdminFixture)

    ''' <summary>
    ''' The shared fixture for every test in this class; only its SharedDir is read here, to check
    ''' which folder the shared configuration names.
    ''' </summary>
    Private ReadOnly _fixture As AdminFixture

    ''' <summary>
    ''' xUnit hands each test's instance the same AdminFixture, because the class implements
    ''' IClassFixture.
    ''' </summary>
    Public Sub New(fixture As AdminFixture)
        _fixture = fixture
    End Sub

    ''' <summary>
    ''' ProductName is set in the initializer, before Load runs, so SharedPath is read from the
    ''' configuration the fixture wrote.
    ''' </summary>
    Private Shared Function LoadSharedConfig() As QWAppConfig60.SharedConfig
        Dim sharedConfig As New QWAppConfig60.SharedConfig With {.ProductName = "QW6"}
        sharedConfig.Load()
        Return sharedConfig
    End Function

    ''' <summary>
    ''' The names of the main window's BeginView tiles, found by a recursive search; Single throws
    ''' if the list view is missing or found twice, so a tile check cannot look at the wrong
    ''' control.
    ''' </summary>
    Private Shared Function Tiles(form As MainForm2) As String()
        Return CType(form.Controls.Find("BeginItemsListView", True).Single(), ListView).Items.Cast(Of ListViewItem)().Select(Function(i) i.Name).ToArray()
    End Function

    <Fact>
    Public Sub SharedFolderWithoutWriteAccessIsRefused()
        ' These preconditions make the later False meaningful: the configuration names the
        ' fixture's folder, and that folder is writable before anything is changed.
        Dim sharedPath = LoadSharedConfig().SharedPath
        Assert.Equal(_fixture.SharedDir, sharedPath)
        Assert.True(Utils.HasWriteAccessToFolder(sharedPath))
        ' Read-only for its owner; immutable as well, since root writes anyway.
        File.SetAttributes(sharedPath, FileAttributes.ReadOnly)
        ' WaitForExit makes sure the immutable flag is set before HasWriteAccessToFolder runs.
        Process.Start("chattr", "+i " & sharedPath).WaitForExit()
        ' Finally undoes both changes in reverse order, first clearing the immutable flag and then
        ' making the attributes Normal, so later tests and the fixture's cleanup can write to the
        ' folder even if the assertion fails.
        Try
            Assert.False(Utils.HasWriteAccessToFolder(sharedPath))
        Finally
            Process.Start("chattr", "-i " & sharedPath).WaitForExit()
            File.SetAttributes(sharedPath, FileAttributes.Normal)
        End Try
    End Sub

    <Fact>
    Public Sub AdminLoginRefusesAWrongPasswordAndOpensTheMainMenuForTheUsersRoles()
        ' Both users share a password, and "admin" lacks only SecurityAdministrator; the tile
        ' checks below differ by that flag alone.
        AdminFixture.AddUser("boss", "secret", SecurityRoleFlags.Administrator Or SecurityRoleFlags.SecurityAdministrator)
        AdminFixture.AddUser("admin", "secret", SecurityRoleFlags.Administrator)
        ' An empty or null message means the security database connection validated, so a refused
        ' login below cannot come from a bad connection.
        Using svc As New SecurityDataService
            Assert.True(String.IsNullOrEmpty(svc.ValidateConnection()))
        End Using
        ' -1 is a sentinel: if the step that captures the code never runs, the assertion on 1326
        ' fails.
        Dim refusal = -1
        ' The steps are given in the order the login needs them: a wrong password, then reading
        ' the provider's last error code and closing the form on top, then the right password; the
        ' login call must end up returning True.
        Assert.True(AdminFixture.Answering(Function() AdminViewModel.Instance.EnsureLoggedOnAsAdminUserIfNeeded(),
                                           Sub() AdminFixture.Login("boss", "wrong"),
                                           Sub()
                                               refusal = AdminViewModel.Instance.SecurityDataProvider.LastErrorCode
                                               AdminFixture.CloseTopForm()
                                           End Sub,
                                           Sub() AdminFixture.Login("boss", "secret")))
        ' The provider's last error code after the wrong password must equal this fixed value.
        Assert.Equal(1326, refusal)
        Assert.Equal("boss", AdminViewModel.Instance.CurrentUser.UserName)

        ' Using disposes the main window even when an assertion fails.
        Using form As New MainForm2
            form.Show()
            ' With both roles, the QWSecurity tile appears alongside OpenApplication.
            Assert.Contains("QWSecurity", Tiles(form))
            Assert.Contains("OpenApplication", Tiles(form))
            ' Sign Out runs the admin login again: an admin without the security role.
            Assert.True(AdminFixture.Answering(Function()
                                                   ' LogoutCurrentUser runs the admin login again;
                                                   ' returning Visible requires the window to stay
                                                   ' shown after "admin" logs in.
                                                   form.LogoutCurrentUser()
                                                   Return form.Visible
                                               End Function, Sub() AdminFixture.Login("admin", "secret")))
            Assert.Equal("admin", AdminViewModel.Instance.CurrentUser.UserName)
            ' The tiles are rebuilt for the new user, so without SecurityAdministrator the
            ' QWSecurity tile is gone while OpenApplication stays.
            Assert.DoesNotContain("QWSecurity", Tiles(form))
            Assert.Contains("OpenApplication", Tiles(form))
        End Using
    End Sub

    <Fact>
    Public Sub TheMainWindowAndAboutBoxShowTheTitleAndVersionAndTheSettingsFileIsNamedAfterTheProduct()
        ' The per-user settings file is deleted first, so its existence after Close shows that
        ' closing the window wrote it under the name QW6Admin.IQW.
        Dim settingsFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvilor", "QW6", "QW6Admin.IQW")
        File.Delete(settingsFile)
        Dim version = ""
        Dim form As New MainForm2
        form.Show()
        ' The caption must be exactly the product name, the word build and the three-part version.
        Assert.Equal("QW6Admin build 1.0.0", form.Text)
        ' The About menu item is a non-public property, reached by reflection; the step reads the
        ' version label from the open form named AboutDialog.
        AdminFixture.Answering(Function()
                                   CType(form.GetType().GetProperty("AboutToolStripMenuItem", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), ToolStripItem).PerformClick()
                                   Return True
                               End Function,
                               Sub() version = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Name = "AboutDialog").Controls.Find("VersionNumberLabel", True).Single().Text)
        ' Contains rather than Equal: the label only has to include the four-part version.
        Assert.Contains("1.0.0.0", version)
        ' Closing the form is what must produce the settings file checked next.
        form.Close()
        Assert.True(File.Exists(settingsFile))
    End Sub

    <Fact>
    Public Sub NewOnTheCommandLineOpensTheNewApplicationDialog()
        ' MyApplication is looked up by name in the admin assembly; ProcessCommandLine is
        ' non-public, so it is invoked by reflection on an instance made with the nonPublic flag.
        Dim app = GetType(AdminViewModel).Assembly.GetType("QW6Admin.My.MyApplication")
        Dim opened As String = Nothing
        ' The step records the type name of the last open form, then closes it.
        AdminFixture.Answering(Function() app.GetMethod("ProcessCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Activator.CreateInstance(app, True), {New ReadOnlyCollection(Of String)({"/n"})}),
                               Sub()
                                   opened = Application.OpenForms.Cast(Of Form)().Last().GetType().Name
                                   AdminFixture.CloseTopForm()
                               End Sub)
        Assert.Equal("AddApplicationDialog", opened)
        ' Closing the dialog without completing it leaves no application open.
        Assert.Empty(AdminViewModel.Instance.Applications)
    End Sub

End Class
