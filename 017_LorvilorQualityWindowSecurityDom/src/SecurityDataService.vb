Imports Lorvilor.QualityWindow.SecurityModels
Imports PELTENOR.Shared
Imports QW.Logging
Imports System.IO
Imports PELTENOR.Security.Providers
Imports System.Security.Cryptography
Imports System.Text

Public Class SecurityDataService
    Implements IDisposable

    ''' <summary>
    ''' Logger tagged with this class's type; failures reading or writing settings are logged
    ''' through it before being rethrown.
    ''' </summary>
    Private ReadOnly _Logger As New QWLogger(GetType(SecurityDataService))
    ''' <summary>
    ''' Built on the first read of Config and then kept for the life of this instance.
    ''' </summary>
    Private _config As QWAppConfig60.SharedConfig
    ''' <summary>
    ''' Backing field for Provider. It stays Nothing until Provider is first read or assigned, and
    ''' it holds the object that Dispose and the Provider setter dispose.
    ''' </summary>
    Private mProvider As ISecurityDataProvider

    ''' <summary>
    ''' Configuration is loaded first, then the data store is checked and created if it is absent.
    ''' The check is the first read of Provider, so a new instance holds the default provider unless
    ''' another is assigned afterwards. Any provider failure here is thrown from the constructor.
    ''' </summary>
    Public Sub New()
        Config.Load()
        If Not DatabaseExists() Then
            CreateDatabase()
        End If
    End Sub

    ''' <summary>
    ''' Returns whatever text the provider reports, without interpreting it.
    ''' </summary>
    Public Function ValidateConnection() As String
        Return Provider.ValidateConnection()
    End Function

    ' Config properties 
    Private ReadOnly Property Config As QWAppConfig60.SharedConfig
        Get
            ' Only the first access builds the config object and sets its product name, so Load in
            ' the constructor and all later reads share one instance.
            If _config Is Nothing Then
                _config = New QWAppConfig60.SharedConfig
                _config.ProductName = "QW6"
            End If
            Return _config
        End Get
    End Property

    Public Property AuthenticateOnStartup As Boolean
        Get
            Return GetConfigBooleanValue("AuthenticateOnStartup", False)
        End Get
        Set(value As Boolean)
            SetConfigBooleanValue("AuthenticateOnStartup", value)
        End Set
    End Property

    Public Property AuthenticationMode As SecurityAuthenticationModeConstants
        Get
            ' The enum default is passed as its integer value. Whatever integer is stored comes
            ' back converted to the enum, even one that names no member.
            Return GetConfigIntegerValue("AuthenticationMode", SecurityAuthenticationModeConstants.Basic)
        End Get
        Set(value As SecurityAuthenticationModeConstants)
            SetConfigIntegerValue("AuthenticationMode", value)
        End Set
    End Property

    Public Property AllowPreviousValue As Boolean
        Get
            Return GetConfigBooleanValue("AllowPreviousValue", False)
        End Get
        Set(value As Boolean)
            SetConfigBooleanValue("AllowPreviousValue", value)
        End Set
    End Property

    Public Property AllowAdminOverrideProtectedFields As Boolean
        Get
            Return GetConfigBooleanValue("AllowAdminOverrideProtectedFields", False)
        End Get
        Set(value As Boolean)
            SetConfigBooleanValue("AllowAdminOverrideProtectedFields", value)
        End Set
    End Property

    ' Helper functions for getting and saving config values
    Private Function GetConfigIntegerValue(propName As String, defaultValue As Integer) As Integer
        ' Example: a stored "abc" fails TryParse and yields defaultValue. A missing key yields
        ' defaultValue's own text, which parses back to the same number.
        Dim sValue = GetConfigValue(propName, defaultValue.ToString)
        Dim ivalue As Integer

        If Integer.TryParse(sValue, ivalue) Then
            Return ivalue
        End If
        Return defaultValue
    End Function

    Private Function GetConfigBooleanValue(propName As String, defaultValue As Boolean) As Boolean
        ' Only a value equal to "True", ignoring case, gives True. A missing key falls back to the
        ' default's text, but "1" or "yes" give False even when defaultValue is True.
        If GetConfigValue(propName, IIf(defaultValue, "True", "False")).Equals("True", StringComparison.InvariantCultureIgnoreCase) Then
            Return True
        End If
        Return False
    End Function

    Private Sub SetConfigBooleanValue(propName As String, value As Boolean)
        ' Writes "True" or "False", the spelling that GetConfigBooleanValue recognizes.
        SetConfigValue(propName, IIf(value, "True", "False"))
    End Sub

    Private Sub SetConfigIntegerValue(propName As String, value As Integer)
        SetConfigValue(propName, value.ToString)
    End Sub

    ''' <summary>
    ''' Reads one setting through the provider and substitutes defaultValue when the key is absent
    ''' or its value is Nothing. An empty string is returned as stored.
    ''' </summary>
    Private Function GetConfigValue(propName As String, defaultValue As String) As String
        Try
            Dim kvm As KeyValueModel = Provider.GetSettingByKey(propName)
            If kvm Is Nothing OrElse kvm.Value Is Nothing Then
                Return defaultValue
            End If
            Return kvm.Value
        Catch ex As Exception
            _Logger.LogError(ex, "Error getting config value: " & propName)
            ' Rethrown after logging, so property getters never hide a provider failure behind the
            ' default value.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Works as an upsert. A missing record, or one whose value is Nothing, leads to InsertSetting
    ''' with a fresh model; otherwise the fetched record is changed and passed to UpdateSetting.
    ''' </summary>
    Private Sub SetConfigValue(propName As String, propValue As String)
        Try
            Dim kvm As KeyValueModel = Provider.GetSettingByKey(propName)
            If kvm Is Nothing OrElse kvm.Value Is Nothing Then
                kvm = New KeyValueModel With {.Key = propName, .Value = propValue}
                Provider.InsertSetting(kvm)
            Else
                kvm.Value = propValue
                Provider.UpdateSetting(kvm)
            End If
        Catch ex As Exception
            _Logger.LogError(ex, "Error setting config value: " & propName)
            Throw
        End Try
    End Sub


    ' Lazy-loaded data provider
    Public Property Provider As ISecurityDataProvider
        Get
            ' Until a provider is assigned, the first read creates the Entity Framework provider.
            If (mProvider Is Nothing) Then
                mProvider = New EntityFrameworkDataProvider()
            End If
            Return mProvider
        End Get
        Set(value As ISecurityDataProvider)
            ' Assigning a provider disposes the previous one, so this class owns whatever instance
            ' it holds. Assigning Nothing releases the current provider, and the next read creates
            ' a new default.
            If Not mProvider Is Nothing Then
                mProvider.Dispose()
                mProvider = Nothing
            End If
            mProvider = value
        End Set
    End Property

    ' Database exists
    Public Function DatabaseExists() As Boolean
        Return Provider.DataStoreExists()
    End Function

    ' Create database
    Public Sub CreateDatabase()
        Provider.CreateDataStore()
    End Sub


    ' Import from the legacy QW 5.x database (SecurityUsers.DB) and return an array of active users to import
    Public Function ImportLegacyDatabase(filename As String) As List(Of UserModel)
        Dim sUserName As String
        Dim sPassword As String
        Dim sFullName As String
        Dim sPasswordExpires As String
        Dim cStatus As String
        Dim lUsersToImport As New List(Of UserModel)

        ' A missing file is not an error; the caller gets an empty list.
        Dim f As New FileInfo(filename)
        If Not f.Exists Then
            Return lUsersToImport 'Empty list
        End If

        'Import the old QW database. The dBase fields in order are:
        '       TagName (As String * 15)
        '       UUPassword (As String * 8)
        '       UFullName (As String * 25)
        '       UPwdExpr (As String * 8)
        '       UStatus (As String * 1)
        Dim dbase = CreateObject("QWTool60.dBase")
        ' A Nothing result from CreateObject is handled the same way as a missing file.
        If dbase Is Nothing Then
            Return lUsersToImport
        End If
        Dim values As Object = Nothing
        ' The file is closed in Finally even when opening or reading throws, and the exception
        ' then propagates to the caller.
        Try
            dbase.OpenFile(f.FullName)
            values = dbase.GetTableValues()
        Finally
            dbase.CloseFile()
            dbase = Nothing
        End Try

        ' A result that is not an array yields an empty list. Otherwise the first dimension picks
        ' the field and the second the row. The loop starts at row 1, so a row at index 0 of the
        ' second dimension is not read.
        If Not IsArray(values) Then
            Return lUsersToImport
        End If
        'Now for each user in the database
        For i As Integer = 1 To UBound(values, 2)
            'Values are stored in an array
            '   index 1: UserName field value
            '   index 2: Password field value
            '   index 3: Fullname field value
            '   index 4: PwdExpires field value (as String in format yy-MM-dd)
            '   index 5: UStatus field value
            sUserName = values(1, i).ToString.Trim
            ' Trimming strips the padding of the fixed-width fields listed above, so the hash is
            ' computed from the password without trailing spaces.
            sPassword = values(2, i).ToString.Trim
            sFullName = values(3, i).ToString.Trim
            sPasswordExpires = values(4, i).ToString.Trim
            cStatus = values(5, i).ToString.Trim

            ' Users already in the store are skipped and keep their stored data. The check is
            ' against the store only, so a name that appears twice in the file produces two
            ' entries in the returned list.
            Dim user As UserModel = FindUserByName(sUserName)
            If user Is Nothing Then
                'Not yet added to database
                user = New UserModel With {
                    .UserName = sUserName,
                    .FullName = sFullName
                }
                Try
                    ' Any value that does not match yy-MM-dd, including an empty field, leaves the
                    ' expiry date unset instead of stopping the import.
                    user.PasswordExpiryDate = DateTime.ParseExact(sPasswordExpires, "yy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
                Catch ex As Exception
                    user.PasswordExpiryDate = Nothing
                End Try
                ' Each imported user gets a fresh PBKDF2-marked salt, so the password read from
                ' the file is hashed with PBKDF2 under that salt.
                user.PasswordSalt = GetPasswordSalt()
                user.Password = GetPasswordHash(sPassword, user.PasswordSalt)
                ' Only status "A" leaves a user enabled; a blank or any other code disables the
                ' user.
                If cStatus <> "A" Then
                    user.IsDisabled = True
                End If

                ' Set up user to have app manager roles, depending on username
                ' Users names beginning with QWADMIN are given all application access
                If sUserName.StartsWith("QWADMIN", StringComparison.InvariantCultureIgnoreCase) Then
                    ' The prefix test ignores case, so "qwadmin2" also gets Administrator. All
                    ' other users get the User role only.
                    user.Roles = SecurityRoleFlags.Administrator
                Else
                    user.Roles = SecurityRoleFlags.User
                End If

                'Now add this user to the list of users to import
                lUsersToImport.Add(user)
            End If
        Next

        ' Nothing is saved here. The caller receives the new models, and they reach the store only
        ' if passed to InsertUser.
        Return lUsersToImport
    End Function

    ' User management


    Public Sub InsertUser(model As UserModel)
        ' Each of these user methods hands the model or key straight to the provider, with no
        ' checks of its own.
        Provider.InsertUser(model)
    End Sub

    Public Sub UpdateUser(model As UserModel)
        Provider.UpdateUser(model)
    End Sub

    Public Sub DeleteUser(model As UserModel)
        Provider.DeleteUser(model)
    End Sub

    Public Function FindUserById(id As Integer) As UserModel
        Return Provider.GetUserByID(id)
    End Function

    Public Function FindUserByName(username As String) As UserModel
        Return Provider.GetUserByUserName(username)
    End Function

    Public Function GetUsers() As IEnumerable(Of UserModel)
        Return Provider.GetUsers()
    End Function

    Public Function UserExists(username As String) As Boolean
        ' True when the provider returns any user for the name, whether that user is disabled or
        ' not.
        Return Not FindUserByName(username) Is Nothing
    End Function




    Public Function GetAdminUsers() As IEnumerable(Of UserModel)
        ' HasFlag tests that all bits of the flag are set, so a user holding several roles appears
        ' in every list whose flag it carries.
        Return Provider.GetUsers().Where(Function(t) t.Roles.HasFlag(SecurityRoleFlags.Administrator))
    End Function

    Public Function GetSecurityUsers() As IEnumerable(Of UserModel)
        Return Provider.GetUsers().Where(Function(t) t.Roles.HasFlag(SecurityRoleFlags.SecurityAdministrator))
    End Function

    Public Function GetAppManagerUsers() As IEnumerable(Of UserModel)
        Return Provider.GetUsers().Where(Function(t) t.Roles.HasFlag(SecurityRoleFlags.ApplicationManager))
    End Function

    Public Function GetUserCount() As Integer
        ' GetUsers is typed as IEnumerable, so this and the role counts below filter and count in
        ' memory over every user the provider yields.
        Return Provider.GetUsers().Count
    End Function

    Public Function GetAdminUserCount() As Integer
        Return Provider.GetUsers().Where(Function(t) t.Roles.HasFlag(SecurityRoleFlags.Administrator)).Count()
    End Function

    Public Function GetSecurityUserCount() As Integer
        Return Provider.GetUsers().Where(Function(t) t.Roles.HasFlag(SecurityRoleFlags.SecurityAdministrator)).Count()
    End Function

    Public Function GetAppManagerUserCount() As Integer
        Return Provider.GetUsers().Where(Function(t) t.Roles.HasFlag(SecurityRoleFlags.ApplicationManager)).Count()
    End Function

#Region "Application Access"
    Public Function GetToolsAndUtilitiesUserCount() As Integer
        Return Provider.GetUsers().Where(Function(t) t.Roles.HasFlag(SecurityRoleFlags.ToolsAndUtilities)).Count()
    End Function

    Public Function GetConfigurationManagerUserCount() As Integer
        Return Provider.GetUsers().Where(Function(t) t.Roles.HasFlag(SecurityRoleFlags.ConfigurationManager)).Count()
    End Function

    Public Function GetReportManagerUserCount() As Integer
        Return Provider.GetUsers().Where(Function(t) t.Roles.HasFlag(SecurityRoleFlags.ReportManager)).Count()
    End Function

    Public Function GetSpecManagerUserCount() As Integer
        Return Provider.GetUsers().Where(Function(t) t.Roles.HasFlag(SecurityRoleFlags.SpecManager)).Count()
    End Function

    ' Helper functions for testing applicability of users
    Public Function IsAdminUser(username As String) As Boolean
        ' An unknown name returns False instead of throwing, and the two checks below behave the
        ' same way.
        Dim user = FindUserByName(username)
        If user Is Nothing Then
            Return False
        Else
            Return user.Roles.HasFlag(SecurityRoleFlags.Administrator)
        End If
    End Function

    Public Function IsSecurityUser(username As String) As Boolean
        Dim user = FindUserByName(username)
        If user Is Nothing Then
            Return False
        Else
            Return user.Roles.HasFlag(SecurityRoleFlags.SecurityAdministrator)
        End If
    End Function

    Public Function IsAppManagerUser(username As String) As Boolean
        Dim user = FindUserByName(username)
        If user Is Nothing Then
            Return False
        Else
            Return user.Roles.HasFlag(SecurityRoleFlags.ApplicationManager)
        End If
    End Function

    Public Function GetPasswordSalt() As String
        ' An upper bound of 16 gives a 17-byte array, which encodes to 24 Base64 characters. With
        ' the marker added, the salt is 31 characters long.
        Dim data(16) As Byte
        Using crypto = New RNGCryptoServiceProvider
            crypto.GetBytes(data)
        End Using
        ' The marker prefix is what later makes GetPasswordHash choose PBKDF2 for this salt.
        Return Pbkdf2SaltPrefix & Convert.ToBase64String(data)
    End Function
#End Region

#Region "Hashing"
    ' Marks a salt made by GetPasswordSalt for PBKDF2. Base64 has no "$", so no older salt has it.
    Private Const Pbkdf2SaltPrefix As String = "PBKDF2$"
    ''' <summary>
    ''' Work factor for PBKDF2. Changing it alters every PBKDF2 hash, so passwords stored with the
    ''' old count would no longer match.
    ''' </summary>
    Private Const Pbkdf2Iterations As Integer = 100000

    ''' <summary>
    ''' Return a Base64-encoded password hash based on the given password and salt: PBKDF2
    ''' (HMAC-SHA256) for a salt with the PBKDF2 marker, else the SHA256/Salt hash that passwords
    ''' stored before the marker were given, so they still verify
    ''' </summary>
    ''' <param name="password"></param>
    ''' <param name="passwordSalt"></param>
    ''' <returns></returns>
    Public Function GetPasswordHash(password As String, passwordSalt As String) As String
        Dim pwd As Byte()
        ' Ordinal comparison makes the marker match exactly and case-sensitively. A Nothing salt
        ' goes straight to the SHA256 path.
        If passwordSalt IsNot Nothing AndAlso passwordSalt.StartsWith(Pbkdf2SaltPrefix, StringComparison.Ordinal) Then
            ' The text after the marker is decoded back to the random bytes, and a Nothing
            ' password is hashed as an empty string. The 32 derived bytes encode to a 44-character
            ' Base64 hash.
            Using kdf As New Rfc2898DeriveBytes(If(password, ""), Convert.FromBase64String(passwordSalt.Substring(Pbkdf2SaltPrefix.Length)), Pbkdf2Iterations, HashAlgorithmName.SHA256)
                Return Convert.ToBase64String(kdf.GetBytes(32))
            End Using
        End If
        Using crypto As SHA256Managed = DirectCast(SHA256Managed.Create(), SHA256Managed)
            crypto.Initialize()
            Using ms As New MemoryStream
                Using sw As New StreamWriter(ms)
                    ' The salt comes before the password in the hashed text, and a Nothing salt or
                    ' password concatenates as empty. StreamWriter encodes the text as UTF-8
                    ' without a byte order mark.
                    sw.Write(passwordSalt & password)
                    ' Flush pushes the buffered text into the stream, and resetting Position lets
                    ' ComputeHash read it from the start. Without either step, the hash would not
                    ' cover the written bytes.
                    sw.Flush()
                    ms.Position = 0
                    pwd = crypto.ComputeHash(ms)
                End Using
            End Using
        End Using
        Return Convert.ToBase64String(pwd)
    End Function
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated Dispose calls do nothing. The provider is disposed only on the
        ' explicit path, while the field is cleared either way.
        If Not Me.disposedValue Then
            If disposing Then
                If Not mProvider Is Nothing Then
                    mProvider.Dispose()
                End If

            End If

            mProvider = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
