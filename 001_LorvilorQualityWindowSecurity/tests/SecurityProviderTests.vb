Imports Lorvilor.QualityWindow.SecurityDomain
Imports Lorvilor.QualityWindow.SecurityModels
Imports PELTENOR.Core.Infrastructure.Messaging
Imports PELTENOR.Shared

''' <summary>
''' Each test gets a security database of its own: the machine's shared configuration names a new
''' temp folder, where SecurityDataService creates and migrates it. Users are made there as the
''' admin program makes them, then logged in through SecurityProvider.
''' </summary>
Public Class SecurityProviderTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own class instance and so its own folder, named "qwsec" plus a GUID
    ''' without hyphens.
    ''' </summary>
    Private ReadOnly _dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qwsec" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>
    ''' A machine-wide file under the common application data folder; its earlier content is kept in
    ''' _saved and put back by Dispose.
    ''' </summary>
    Private ReadOnly _config As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor", "QW6", "QW6SHARED.IQW")
    Private ReadOnly _saved As String

    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(_config))
        ' Nothing means no file existed before, and Dispose then deletes the one written here.
        _saved = If(File.Exists(_config), File.ReadAllText(_config), Nothing)
        ' SHAREDPATH must point at the temp folder before the first SecurityDataService opens, so
        ' the accounts below go into this test's database.
        File.WriteAllText(_config, "[System]" & vbLf & "SHAREDPATH=" & _dir & vbLf)
        ' Three accounts, each with password "secret": one usable, one locked, one disabled.
        AddUser("ann", "secret")
        AddUser("locked", "secret", locked:=True)
        AddUser("disabled", "secret", disabled:=True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _saved Is Nothing Then File.Delete(_config) Else File.WriteAllText(_config, _saved)
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' Salts and hashes the password through the service, as the admin program does, so
    ''' AuthenticateUser can verify it later.
    ''' </summary>
    Private Shared Sub AddUser(name As String, password As String, Optional roles As SecurityRoleFlags = SecurityRoleFlags.User, Optional locked As Boolean = False, Optional disabled As Boolean = False)
        Using svc As New SecurityDataService()
            Dim salt = svc.GetPasswordSalt()
            svc.InsertUser(New UserModel With {.UserName = name, .PasswordSalt = salt, .Password = svc.GetPasswordHash(password, salt), .Roles = roles, .IsLocked = locked, .IsDisabled = disabled})
        End Using
    End Sub

    ''' <summary>
    ''' Success is code 0, and the message is empty exactly then; "nobody" is never added, so it
    ''' gives 1317.
    ''' </summary>
    <Theory>
    <InlineData("ann", "secret", 0)>
    <InlineData("ann", "wrong", 1326)>
    <InlineData("nobody", "secret", 1317)>
    <InlineData("locked", "secret", 1909)>
    <InlineData("disabled", "secret", 1331)>
    Public Sub AuthenticateUserSetsLastErrorCode(name As String, password As String, errorCode As Integer)
        Dim provider As New SecurityProvider()
        Assert.Equal(errorCode = 0, provider.AuthenticateUser(name, password))
        Assert.Equal(errorCode, provider.LastErrorCode)
        Assert.Equal(errorCode = 0, provider.LastErrorCodeMessage = "")
    End Sub

    <Fact>
    Public Sub ChangePasswordNeedsTheOldPassword()
        Dim provider As New SecurityProvider()
        ' The wrong old password is refused first and leaves "secret" in place, which the next
        ' call then changes.
        Assert.False(provider.ChangePassword("ann", "wrong", "new"))
        Assert.True(provider.ChangePassword("ann", "secret", "new"))
        Assert.True(provider.AuthenticateUser("ann", "new"))
        Assert.False(provider.AuthenticateUser("ann", "secret"))
    End Sub

    <Fact>
    Public Sub RoleChecksFollowTheUsersRoles()
        Dim provider As New SecurityProvider()
        ' The constructor adds only User-role accounts, so no administrators exist yet.
        Assert.False(provider.HasAdminUsers())
        Assert.False(provider.IsAdminUser("boss"))
        AddUser("boss", "secret", SecurityRoleFlags.Administrator Or SecurityRoleFlags.SecurityAdministrator)
        Assert.True(provider.HasAdminUsers())
        Assert.True(provider.IsAdminUser("boss"))
        Assert.False(provider.IsAdminUser("ann"))
        Dim admins = provider.GetSecurityAdminUsers()
        Assert.Equal({"boss"}, admins.Cast(Of SecurityUser).Select(Function(u) u.UserName))
        ' A second loop over the same collection starts again at its first user.
        Assert.Equal({"boss"}, admins.Cast(Of SecurityUser).Select(Function(u) u.UserName))
    End Sub

    <Fact>
    Public Sub AuthenticationIsQueuedForTheAuditLog()
        ' A unique name ties the payload found below to this test, not to other messages on the
        ' queue.
        Dim name = "audit" & Guid.NewGuid().ToString("N")
        Assert.False(New BasicSecurityAuthenticator().AuthenticateUser(name, "secret"))
        Dim queue As New QWMessageQueue("tests")
        Dim payloads As New List(Of String)
        ' Dequeues and completes messages on the topic until none is left, collecting every
        ' payload.
        Dim message = queue.Dequeue("authentication.publish", TimeSpan.FromMinutes(1))
        While message.HasValue
            payloads.Add(message.Value.JsonPayload)
            queue.Complete(message.Value.Id)
            message = queue.Dequeue("authentication.publish", TimeSpan.FromMinutes(1))
        End While
        ' Some payload must carry both the name and the text of code 1317, the unknown-account
        ' error.
        Assert.Contains(payloads, Function(p) p.Contains(name) AndAlso p.Contains(ErrorCodes.GetLastErrorCodeMessage(1317)))
    End Sub

    ''' <summary>
    ''' Under Xvfb: a wrong password is refused with a message, and the dialog stays open until the
    ''' right one is typed.
    ''' </summary>
    <Fact>
    Public Sub LoginDialogAcceptsOnlyTheRightPassword()
        Dim provider As New SecurityProvider()
        ' Stays -1 if the second step never runs, which fails the final assertion.
        Dim refusal As Integer = -1
        ' One step runs per timer tick: a wrong login, then recording the code and closing the
        ' refusal shown over the dialog, then the right login.
        Dim steps As New Queue(Of Action)({
            Sub() Login("ann", "wrong"),
            Sub()
                refusal = provider.LastErrorCode
                ' Closes the newest open form other than the login dialog, which at this step is
                ' the refusal.
                Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Name <> "AuthDialog").Close()
            End Sub,
            Sub() Login("ann", "secret")})
        Using timer As New Timer With {.Interval = 500}
            ' The ticks arrive while ShowAuthDialog is running its modal loop, so each step acts
            ' on the open dialog.
            AddHandler timer.Tick, Sub() If steps.Count > 0 Then steps.Dequeue()()
            timer.Start()
            Dim user = provider.ShowAuthDialog(IntPtr.Zero, "QW Authentication", "Please enter your username and password.")
            Assert.Equal("ann", user.UserName)
        End Using
        ' The wrong password must have been refused with 1326.
        Assert.Equal(1326, refusal)
    End Sub

    Private Shared Sub Login(name As String, password As String)
        ' The login dialog and its boxes are found by their control names.
        Dim dialog = Application.OpenForms("AuthDialog")
        dialog.Controls("UserNameTextBox").Text = name
        dialog.Controls("PasswordTextBox").Text = password
        ' Clicked after this timer tick returns: the refusal's message box runs its own loop.
        dialog.BeginInvoke(New Action(AddressOf dialog.AcceptButton.PerformClick))
    End Sub

End Class
