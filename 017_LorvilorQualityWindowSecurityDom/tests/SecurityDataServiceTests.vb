' Runs SecurityDataService against a database of its own for each test. The constructor points the
' machine-wide shared configuration at a fresh temp folder, saving any earlier text. Dispose puts
' that text back, or deletes the file if there was none, and then removes the folder. Each service
' must be created after the constructor has written the configuration and disposed before the
' folder is deleted, which the Using blocks ensure. The tests cover salted password hashes, hashes
' in the older SHA-256 form, a setting that persists between service instances, and importing a
' dBase file that WriteDBase builds.
Imports Lorvilor.QualityWindow.SecurityModels
Imports PELTENOR.Shared

''' <summary>
''' Each test gets a security database of its own: the machine's shared configuration names a new
''' temp folder, where the service's provider creates and migrates QWDATA.QWSDB.
''' </summary>
Public Class SecurityDataServiceTests
    Implements IDisposable

    ''' <summary>
    ''' The "N" GUID format is 32 hex digits with no hyphens, so each test instance gets a new
    ''' folder name that is safe for a path.
    ''' </summary>
    Private ReadOnly _dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qwsec" & Guid.NewGuid().ToString("N"))).FullName

    Private ReadOnly _config As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor", "QW6", "QW6SHARED.IQW")
    Private ReadOnly _saved As String

    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(_config))
        ' Nothing records that no configuration existed, so Dispose deletes the file rather than
        ' rewriting it.
        _saved = If(File.Exists(_config), File.ReadAllText(_config), Nothing)
        ' An INI-style [System] section whose SHAREDPATH key names the temp folder.
        File.WriteAllText(_config, "[System]" & vbLf & "SHAREDPATH=" & _dir & vbLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The configuration is restored before the folder goes, so it never points at a missing
        ' folder for longer than needed.
        If _saved Is Nothing Then File.Delete(_config) Else File.WriteAllText(_config, _saved)
        ' The recursive delete also removes QWDATA.QWSDB.
        Directory.Delete(_dir, True)
    End Sub

    <Fact>
    Public Sub CreatedUserIsStoredWithSaltedHashAndRole()
        Using svc As New SecurityDataService()
            Dim salt = svc.GetPasswordSalt()
            svc.InsertUser(New UserModel With {.UserName = "ann", .PasswordSalt = salt, .Password = svc.GetPasswordHash("secret", salt), .Roles = SecurityRoleFlags.Administrator})
            ' The lookup uses "ANN" for a user stored as "ann", so it requires a match that
            ' ignores case.
            Dim user = svc.FindUserByName("ANN")
            Assert.Equal(svc.GetPasswordHash("secret", user.PasswordSalt), user.Password)
            ' A fresh salt must give a different hash for the same password.
            Assert.NotEqual(svc.GetPasswordHash("secret", svc.GetPasswordSalt()), user.Password)
            Assert.True(svc.IsAdminUser("ann"))
            Assert.Equal(0, svc.GetSecurityUserCount())
        End Using
        ' Checked after disposal: the file in the temp folder shows the provider took its location
        ' from SHAREDPATH.
        Assert.True(File.Exists(Path.Combine(_dir, "QWDATA.QWSDB")))
    End Sub

    <Fact>
    Public Sub NewPasswordGetsASlowHashAndAPasswordStoredWithTheOldHashStillVerifies()
        ' The older scheme: one SHA-256 of salt followed by password, in Base64.
        Dim sha256 = Function(value As String) Convert.ToBase64String(Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(value)))
        Using svc As New SecurityDataService()
            Dim salt = svc.GetPasswordSalt()
            Assert.NotEqual(sha256(salt & "secret"), svc.GetPasswordHash("secret", salt))
            ' A fixed salt in the same Base64 form as GetPasswordSalt's output, paired with a hash
            ' made by the older scheme.
            Dim oldSalt = Convert.ToBase64String(New Byte(16) {})
            svc.InsertUser(New UserModel With {.UserName = "old", .PasswordSalt = oldSalt, .Password = sha256(oldSalt & "secret")})
            Dim user = svc.FindUserByName("old")
            ' Passes only if GetPasswordHash reproduces the older hash for this user's salt.
            Assert.Equal(svc.GetPasswordHash("secret", user.PasswordSalt), user.Password)
            Assert.NotEqual(svc.GetPasswordHash("wrong", user.PasswordSalt), user.Password)
        End Using
    End Sub

    <Fact>
    Public Sub SettingIsKeptInTheDatabase()
        Using svc As New SecurityDataService()
            Assert.False(svc.AllowPreviousValue)
            svc.AllowPreviousValue = True
        End Using
        ' A second instance reopens the same database file, so the value set above must have been
        ' stored there.
        Using svc As New SecurityDataService()
            Assert.True(svc.AllowPreviousValue)
        End Using
    End Sub

    <Fact>
    Public Sub LegacyDatabaseUsersAreImported()
        Dim dbf = Path.Combine(_dir, "SecurityUsers.DB")
        ' An active user whose expiry reads "29-12-31", and an inactive user ("I") whose expiry is
        ' blank.
        WriteDBase(dbf, {"QWADMIN1", "pw1", "Admin One", "29-12-31", "A"}, {"bob", "pw2", "Bob", "", "I"})
        Using svc As New SecurityDataService()
            Dim users = svc.ImportLegacyDatabase(dbf)
            Assert.Equal({"QWADMIN1", "bob"}, users.Select(Function(u) u.UserName))
            Assert.Equal(SecurityRoleFlags.Administrator, users(0).Roles)
            ' The two-digit year 29 is read as 2029.
            Assert.Equal(New Date(2029, 12, 31), users(0).PasswordExpiryDate.Value)
            ' The plain password from the file is hashed on import with a new salt.
            Assert.Equal(svc.GetPasswordHash("pw1", users(0).PasswordSalt), users(0).Password)
            Assert.True(users(1).IsDisabled)
            Assert.Equal(SecurityRoleFlags.User, users(1).Roles)
        End Using
    End Sub

    ''' <summary>
    ''' A dBase III table of the old SecurityUsers.DB fields, one record per row of values.
    ''' </summary>
    Private Shared Sub WriteDBase(path As String, ParamArray rows As String()())
        ' Each field is a character field of the given width.
        Dim fields = {("TAGNAME", 15), ("UUPASSWORD", 8), ("UFULLNAME", 25), ("UPWDEXPR", 8), ("USTATUS", 1)}
        Using w As New BinaryWriter(File.Create(path))
            ' Version byte 3, then three bytes for the last-update date.
            w.Write(New Byte() {3, 124, 1, 1})
            w.Write(rows.Length)
            ' Header length: 32 + 32 × 5 + 1 = 193 bytes, covering the header, the descriptors and
            ' the 0x0D terminator.
            w.Write(CShort(32 + 32 * fields.Length + 1))
            ' Record length: 1 deletion-flag byte + 15 + 8 + 25 + 8 + 1 = 58.
            w.Write(CShort(1 + fields.Sum(Function(f) f.Item2)))
            ' 4 + 4 + 2 + 2 + 20 = 32, which completes the fixed header.
            w.Write(New Byte(19) {})
            For Each f In fields
                ' Name padded with zeros to 11 bytes, then type, 4 reserved bytes, length and 15
                ' reserved bytes, for 32 bytes per descriptor.
                w.Write(Text.Encoding.ASCII.GetBytes(f.Item1.PadRight(11, ChrW(0))))
                w.Write(CByte(AscW("C"c)))
                w.Write(New Byte(3) {})
                w.Write(CByte(f.Item2))
                w.Write(New Byte(14) {})
            Next
            w.Write(CByte(13))
            For Each row In rows
                ' A space flags the record as not deleted.
                w.Write(CByte(AscW(" "c)))
                ' Each value is padded to its field's width; a blank expiry becomes 8 spaces.
                w.Write(Text.Encoding.ASCII.GetBytes(String.Concat(row.Select(Function(v, i) v.PadRight(fields(i).Item2)))))
            Next
            ' 0x1A marks the end of the file.
            w.Write(CByte(26))
        End Using
    End Sub

End Class
