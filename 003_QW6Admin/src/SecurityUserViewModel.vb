' Edits one security user for a property grid, keeping a wrapped UserModel as the last saved state
' and holding pending edits in private fields. The constructors and FromModel copy the model into
' those fields through InitializeViewModel, and the public properties change them while raising
' PropertyChanging/PropertyChanged. The role, permission and authentication booleans are views
' onto three flag fields, so each toggle changes one bit of shared state. AcceptChanges writes
' every field back into the model and has the security data service insert or update the user,
' putting the model back if that fails; RejectChanges reloads the fields from the model. CSV
' export and import go through CSVImportUser, and an optional list of column names limits which
' values an import overwrites.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports Lorvilor.QualityWindow.SecurityModels
Imports PELTENOR.Core.Features.Users.Commands
Imports PELTENOR.Shared

''' <summary>
''' DefaultProperty makes FullName the entry a property grid selects first; the component-model
''' attributes on each member set its grid category, caption, converter or editor, and
''' Browsable(False) hides a member from the grid.
''' </summary>
<DefaultProperty("FullName")> Public Class SecurityUserViewModel
    Inherits BaseViewModel
    Implements ICloneable
    ''' <summary>
    ''' The saved state. It is replaced only by the constructors and FromModel, and changed only by
    ''' AcceptChanges and RestoreModel, so it still holds the last saved values while edits are
    ''' pending.
    ''' </summary>
    Private _model As UserModel

    Sub New()
        ' Defaults for a new user: empty text fields, only the Read permission, no authentication
        ' flags, the User role, no password expiry, and neither locked nor disabled.
        _model = New UserModel() With {
            .UserName = "",
            .FullName = "",
            .Password = "",
            .PasswordSalt = "",
            .PasswordExpiryDate = Nothing,
            .Permissions = SecurityPermissionFlags.Read,
            .Authentications = SecurityAuthenticationFlags.None,
            .Roles = SecurityRoleFlags.User,
            .Domain = "",
            .IsDisabled = False,
            .IsLocked = False,
            .UserData = ""
        }
        ' The fields must be loaded from the model before the state call, because the property
        ' getters read only the fields and never _model.
        InitializeViewModel()
        SetNew()
    End Sub

    Sub New(ByVal model As UserModel)
        ' Wraps an existing record. SetOld follows, and AcceptChanges branches on IsNew, so this
        ' path leads to UpdateUser, while the parameterless constructor leads to InsertUser.
        _model = model
        InitializeViewModel()
        SetOld()
    End Sub

    ''' <summary>
    ''' Swaps in another model and reloads every field without touching the new/old state. The
    ''' fields are written directly, so no change notifications are raised for the reloaded values.
    ''' </summary>
    Public Sub FromModel(ByVal model As UserModel)
        _model = model
        InitializeViewModel()
    End Sub

    ''' <summary>
    ''' Export mapping for one CSV row. UserData goes out under the DIRFile name, and the two
    ''' signature flags, UserID and the password are not included.
    ''' </summary>
    Public Function ToCSVImportUser() As CSVImportUser
        Return New CSVImportUser With {
            .UserName = UserName,
            .FullName = FullName,
            .Domain = Domain,
            .IsLocked = IsLocked,
            .IsDisabled = IsDisabled,
            .IsAdmin = IsAdmin,
            .IsAppManager = IsAppManager,
            .IsSecurityAdmin = IsSecurityAdmin,
            .IsSpecManager = IsSpecManager,
            .IsConfigurationManager = IsConfigurationManager,
            .IsToolsAndUtilitiesManager = IsToolsAndUtilitiesManager,
            .AllowRead = AllowRead,
            .AllowAdd = AllowAdd,
            .AllowEdit = AllowEdit,
            .AllowInsert = AllowInsert,
            .AllowCopy = AllowCopy,
            .AllowDelete = AllowDelete,
            .AllowViews = AllowViews,
            .AllowPreviousValue = AllowPreviousValue,
            .AllowOverrideProtectedFields = AllowOverrideProtectedFields,
            .AllowAcknowledgeAlarm = AllowAcknowledgeAlarm,
            .AuthRead = AuthRead,
            .AuthAdd = AuthAdd,
            .AuthEdit = AuthEdit,
            .AuthInsert = AuthInsert,
            .AuthCopy = AuthCopy,
            .AuthDelete = AuthDelete,
            .AuthViews = AuthViews,
            .AuthAcknowledgeAlarm = AuthAcknowledgeAlarm,
            .PasswordExpiryDate = PasswordExpiryDate,
            .DIRFile = UserData
        }
    End Function

    ''' <summary>
    ''' Nothing means that no column list was given, so every column counts as imported. Otherwise
    ''' the name must appear in the list under default string equality, which is case-sensitive:
    ''' "username" does not match "UserName".
    ''' </summary>
    Private Function IsColumnImported(ByVal columnName As String, ByVal importedColumns As IReadOnlyList(Of String)) As Boolean
        If importedColumns Is Nothing Then Return True
        Return importedColumns.Contains(columnName)
    End Function

    ''' <summary>
    ''' Each target takes the imported value only when its column name passes IsColumnImported;
    ''' otherwise it keeps its current value. Every assignment goes through the public setters, so
    ''' each one raises change events, and the flag properties set or clear single bits. The
    ''' password is never imported.
    ''' </summary>
    Public Sub FromCSVImportUser(ByVal importUser As CSVImportUser, ByVal importedColumns As IReadOnlyList(Of String))
        With importUser
            UserName = If(IsColumnImported("UserName", importedColumns), .UserName, UserName)
            FullName = If(IsColumnImported("FullName", importedColumns), .FullName, FullName)
            Domain = If(IsColumnImported("Domain", importedColumns), .Domain, Domain)
            ' The column is named DIRFile but feeds UserData. String values are assigned as they
            ' arrive, so a Nothing from the row clears the field, and the Name and Domain getters
            ' then turn it into "".
            UserData = If(IsColumnImported("DIRFile", importedColumns), .DIRFile, UserData)

            ' The nullable booleans fall back to the current value through GetValueOrDefault. An
            ' imported column whose cell holds no value therefore leaves the flag unchanged:
            ' IsLocked True with an empty cell stays True, and only an explicit False clears it.
            IsLocked = If(IsColumnImported("IsLocked", importedColumns), .IsLocked.GetValueOrDefault(IsLocked), IsLocked)
            IsDisabled = If(IsColumnImported("IsDisabled", importedColumns), .IsDisabled.GetValueOrDefault(IsDisabled), IsDisabled)
            IsAdmin = If(IsColumnImported("IsAdmin", importedColumns), .IsAdmin.GetValueOrDefault(IsAdmin), IsAdmin)
            IsAppManager = If(IsColumnImported("IsAppManager", importedColumns), .IsAppManager.GetValueOrDefault(IsAppManager), IsAppManager)
            IsSecurityAdmin = If(IsColumnImported("IsSecurityAdmin", importedColumns), .IsSecurityAdmin.GetValueOrDefault(IsSecurityAdmin), IsSecurityAdmin)
            IsSpecManager = If(IsColumnImported("IsSpecManager", importedColumns), .IsSpecManager.GetValueOrDefault(IsSpecManager), IsSpecManager)
            IsConfigurationManager = If(IsColumnImported("IsConfigurationManager", importedColumns), .IsConfigurationManager.GetValueOrDefault(IsConfigurationManager), IsConfigurationManager)
            IsToolsAndUtilitiesManager = If(IsColumnImported("IsToolsAndUtilitiesManager", importedColumns), .IsToolsAndUtilitiesManager.GetValueOrDefault(IsToolsAndUtilitiesManager), IsToolsAndUtilitiesManager)

            AllowRead = If(IsColumnImported("AllowRead", importedColumns), .AllowRead.GetValueOrDefault(AllowRead), AllowRead)
            AllowAdd = If(IsColumnImported("AllowAdd", importedColumns), .AllowAdd.GetValueOrDefault(AllowAdd), AllowAdd)
            AllowEdit = If(IsColumnImported("AllowEdit", importedColumns), .AllowEdit.GetValueOrDefault(AllowEdit), AllowEdit)
            AllowInsert = If(IsColumnImported("AllowInsert", importedColumns), .AllowInsert.GetValueOrDefault(AllowInsert), AllowInsert)
            AllowCopy = If(IsColumnImported("AllowCopy", importedColumns), .AllowCopy.GetValueOrDefault(AllowCopy), AllowCopy)
            AllowDelete = If(IsColumnImported("AllowDelete", importedColumns), .AllowDelete.GetValueOrDefault(AllowDelete), AllowDelete)
            AllowViews = If(IsColumnImported("AllowViews", importedColumns), .AllowViews.GetValueOrDefault(AllowViews), AllowViews)
            AllowPreviousValue = If(IsColumnImported("AllowPreviousValue", importedColumns), .AllowPreviousValue.GetValueOrDefault(AllowPreviousValue), AllowPreviousValue)
            AllowOverrideProtectedFields = If(IsColumnImported("AllowOverrideProtectedFields", importedColumns), .AllowOverrideProtectedFields.GetValueOrDefault(AllowOverrideProtectedFields), AllowOverrideProtectedFields)
            AllowAcknowledgeAlarm = If(IsColumnImported("AllowAcknowledgeAlarm", importedColumns), .AllowAcknowledgeAlarm.GetValueOrDefault(AllowAcknowledgeAlarm), AllowAcknowledgeAlarm)

            AuthRead = If(IsColumnImported("AuthRead", importedColumns), .AuthRead.GetValueOrDefault(AuthRead), AuthRead)
            AuthAdd = If(IsColumnImported("AuthAdd", importedColumns), .AuthAdd.GetValueOrDefault(AuthAdd), AuthAdd)
            AuthEdit = If(IsColumnImported("AuthEdit", importedColumns), .AuthEdit.GetValueOrDefault(AuthEdit), AuthEdit)
            AuthInsert = If(IsColumnImported("AuthInsert", importedColumns), .AuthInsert.GetValueOrDefault(AuthInsert), AuthInsert)
            AuthCopy = If(IsColumnImported("AuthCopy", importedColumns), .AuthCopy.GetValueOrDefault(AuthCopy), AuthCopy)
            AuthDelete = If(IsColumnImported("AuthDelete", importedColumns), .AuthDelete.GetValueOrDefault(AuthDelete), AuthDelete)
            AuthViews = If(IsColumnImported("AuthViews", importedColumns), .AuthViews.GetValueOrDefault(AuthViews), AuthViews)
            AuthAcknowledgeAlarm = If(IsColumnImported("AuthAcknowledgeAlarm", importedColumns), .AuthAcknowledgeAlarm.GetValueOrDefault(AuthAcknowledgeAlarm), AuthAcknowledgeAlarm)

            ' Unlike the booleans, a missing expiry date is not skipped. If the column is imported
            ' and holds Nothing, the expiry is removed, and the setter treats DateTime.MinValue
            ' the same way.
            PasswordExpiryDate = If(IsColumnImported("PasswordExpiryDate", importedColumns), .PasswordExpiryDate, PasswordExpiryDate)
        End With
    End Sub

    ''' <summary>
    ''' Loads every backing field straight from _model, bypassing the setters, so no events are
    ''' raised and the password stays as the stored salt and hash rather than being hashed again.
    ''' This is also the only place UserID and LastLoginDate are set.
    ''' </summary>
    Private Sub InitializeViewModel()
        _userID = _model.UserID
        _userName = _model.UserName
        _fullName = _model.FullName
        _password = _model.Password
        _passwordSalt = _model.PasswordSalt
        _domain = _model.Domain
        _Permissions = _model.Permissions
        _Authentications = _model.Authentications
        _Roles = _model.Roles
        _lastLoginDate = _model.LastLoginDate
        _passwordExpiryDate = _model.PasswordExpiryDate
        _isLocked = _model.IsLocked
        _isDisabled = _model.IsDisabled
        _userData = _model.UserData
    End Sub

    Private _userID As Integer
    ''' <summary>
    ''' Hidden from the grid and has no setter. Its value comes from the model and is exported only
    ''' through ToArray.
    ''' </summary>
    <Browsable(False), MergableProperty(False)> Public ReadOnly Property UserID As Integer
        Get
            Return _userID
        End Get
    End Property

    Private _fullName As String
    <MergableProperty(False), CategoryDisplayOrder("User Information", 99, 0), DisplayName("Full Name")> Public Property FullName As String
        Get
            ' A Nothing backing field is replaced by "" on first read, so callers such as
            ' AcceptChanges can call Trim on the result.
            If _fullName Is Nothing Then _fullName = ""
            Return _fullName
        End Get
        Set(value As String)
            ' Visual Basic string equality treats Nothing and "" as equal, so switching between
            ' them raises no change events.
            If Not _fullName = value Then
                OnPropertyChanging("FullName")
                _fullName = value
                OnPropertyChanged("FullName")
            End If
        End Set
    End Property

    Private _userName As String
    <MergableProperty(False), CategoryDisplayOrder("User Information", 99, 1), DisplayName("User Name")> Public Property UserName As String
        Get
            If _userName Is Nothing Then _userName = ""
            Return _userName
        End Get
        Set(value As String)
            If Not _userName = value Then
                OnPropertyChanging("UserName")
                _userName = value
                OnPropertyChanged("UserName")
            End If
        End Set
    End Property

    Private _password As String
    Private _passwordSalt As String
    ''' <summary>
    ''' Holds the salted hash, never the plain text; the getter returns that hash, and a grid shows
    ''' it through PasswordTypeConverter.
    ''' </summary>
    <Browsable(True), CategoryDisplayOrder("User Information", 99, 2), DisplayName("Password"), TypeConverter(GetType(PasswordTypeConverter)), Editor(GetType(SecurityPasswordTypeEditor), GetType(UITypeEditor))> Public Property Password As String
        Get
            If _password Is Nothing Then _password = ""
            Return _password
        End Get
        Set(value As String)
            ' The incoming text is compared with the stored hash, not with a plain-text password.
            ' Any value that differs from that hash is salted and hashed afresh by SetPassword,
            ' which also raises the Password events.
            If Not _password = value Then
                SetPassword(value)
            End If
        End Set
    End Property

    Private _domain As String
    <CategoryDisplayOrder("User Information", 99, 3), DisplayName("Logon Domain")> Public Property Domain As String
        Get
            If _domain Is Nothing Then _domain = ""
            Return _domain
        End Get
        Set(value As String)
            If Not _domain = value Then
                OnPropertyChanging("Domain")
                _domain = value
                OnPropertyChanged("Domain")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each role property is one bit of Roles. The getter tests the bit with HasFlag, and the
    ''' setter sets it with Or or clears it with Xor. In a single-line If, statements after a colon
    ''' belong to the Then part, so the own-name notification fires only when the bit actually
    ''' changes, after Roles has raised its own events.
    ''' </summary>
    <TypeConverter(GetType(YesNoTypeConverter)), CategoryDisplayOrder("User Information", 99, 4), DisplayName("Access QWAdmin")> Public Property IsAdmin As Boolean
        Get
            Return Roles.HasFlag(SecurityRoleFlags.Administrator)
        End Get
        Set(value As Boolean)
            If value Then
                ' Or is idempotent, but the guard avoids a redundant notification: with Roles =
                ' User, setting True gives User Or Administrator and one IsAdmin event.
                If Not Roles.HasFlag(SecurityRoleFlags.Administrator) Then Roles = Roles Or SecurityRoleFlags.Administrator : OnPropertyChanged("IsAdmin")
            Else
                ' The HasFlag guard is required because Xor toggles the bit. With Roles = User Or
                ' Administrator, Xor leaves User; without the guard, clearing an absent bit would
                ' set it instead.
                If Roles.HasFlag(SecurityRoleFlags.Administrator) Then Roles = Roles Xor SecurityRoleFlags.Administrator : OnPropertyChanged("IsAdmin")
            End If
        End Set
    End Property

    <TypeConverter(GetType(YesNoTypeConverter)), CategoryDisplayOrder("User Information", 99, 5), DisplayName("Manage Security")> Public Property IsSecurityAdmin As Boolean
        Get
            Return Roles.HasFlag(SecurityRoleFlags.SecurityAdministrator)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Roles.HasFlag(SecurityRoleFlags.SecurityAdministrator) Then Roles = Roles Or SecurityRoleFlags.SecurityAdministrator : OnPropertyChanged("IsSecurityAdmin")
            Else
                If Roles.HasFlag(SecurityRoleFlags.SecurityAdministrator) Then Roles = Roles Xor SecurityRoleFlags.SecurityAdministrator : OnPropertyChanged("IsSecurityAdmin")
            End If
        End Set
    End Property

    <TypeConverter(GetType(YesNoTypeConverter)), CategoryDisplayOrder("User Information", 99, 6), DisplayName("Manage Configuration")> Public Property IsConfigurationManager As Boolean
        Get
            Return Roles.HasFlag(SecurityRoleFlags.ConfigurationManager)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Roles.HasFlag(SecurityRoleFlags.ConfigurationManager) Then Roles = Roles Or SecurityRoleFlags.ConfigurationManager : OnPropertyChanged("IsConfigurationManager")
            Else
                If Roles.HasFlag(SecurityRoleFlags.ConfigurationManager) Then Roles = Roles Xor SecurityRoleFlags.ConfigurationManager : OnPropertyChanged("IsConfigurationManager")
            End If
        End Set
    End Property

    <TypeConverter(GetType(YesNoTypeConverter)), CategoryDisplayOrder("User Information", 99, 7), DisplayName("Manage Applications")> Public Property IsAppManager As Boolean
        Get
            Return Roles.HasFlag(SecurityRoleFlags.ApplicationManager)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Roles.HasFlag(SecurityRoleFlags.ApplicationManager) Then Roles = Roles Or SecurityRoleFlags.ApplicationManager : OnPropertyChanged("IsAppManager")
            Else
                If Roles.HasFlag(SecurityRoleFlags.ApplicationManager) Then Roles = Roles Xor SecurityRoleFlags.ApplicationManager : OnPropertyChanged("IsAppManager")
            End If
        End Set
    End Property

    <TypeConverter(GetType(YesNoTypeConverter)), CategoryDisplayOrder("User Information", 99, 8), DisplayName("Access Spec Manager")> Public Property IsSpecManager As Boolean
        Get
            Return Roles.HasFlag(SecurityRoleFlags.SpecManager)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Roles.HasFlag(SecurityRoleFlags.SpecManager) Then Roles = Roles Or SecurityRoleFlags.SpecManager : OnPropertyChanged("IsSpecManager")
            Else
                If Roles.HasFlag(SecurityRoleFlags.SpecManager) Then Roles = Roles Xor SecurityRoleFlags.SpecManager : OnPropertyChanged("IsSpecManager")
            End If
        End Set
    End Property

    <TypeConverter(GetType(YesNoTypeConverter)), CategoryDisplayOrder("User Information", 99, 9), DisplayName("Access Tools and Utilities")> Public Property IsToolsAndUtilitiesManager As Boolean
        Get
            Return Roles.HasFlag(SecurityRoleFlags.ToolsAndUtilities)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Roles.HasFlag(SecurityRoleFlags.ToolsAndUtilities) Then Roles = Roles Or SecurityRoleFlags.ToolsAndUtilities : OnPropertyChanged("IsToolsAndUtilitiesManager")
            Else
                If Roles.HasFlag(SecurityRoleFlags.ToolsAndUtilities) Then Roles = Roles Xor SecurityRoleFlags.ToolsAndUtilities : OnPropertyChanged("IsToolsAndUtilitiesManager")
            End If
        End Set
    End Property

    Private _lastLoginDate As Nullable(Of DateTime)
    ''' <summary>
    ''' Read-only and hidden; the value comes only from the model and is written back unchanged by
    ''' AcceptChanges. The HasValue branch returns the same value the field holds.
    ''' </summary>
    <Browsable(False), MergableProperty(False), CategoryDisplayOrder("User Information", 99, 10), DisplayName("Last Login Date")> Public ReadOnly Property LastLoginDate As Nullable(Of DateTime)
        Get
            If _lastLoginDate.HasValue Then
                Return _lastLoginDate.Value
            Else
                Return Nothing
            End If
        End Get
    End Property

    Private _passwordExpiryDate As Nullable(Of DateTime)
    <MergableProperty(False), CategoryDisplayOrder("User Information", 99, 11), DisplayName("Password Expiry Date"), Editor(GetType(NullableDateTimeEditor), GetType(UITypeEditor))> Public Property PasswordExpiryDate As Nullable(Of DateTime)
        Get
            If _passwordExpiryDate.HasValue Then
                Return _passwordExpiryDate.Value
            Else
                Return Nothing
            End If
        End Get
        Set(value As Nullable(Of DateTime))
            ' The outer test skips events when nothing changes. Both "no value" branches store
            ' Nothing, so DateTime.MinValue is never kept as an expiry.
            If Not Nullable.Equals(value, _passwordExpiryDate) Then
                If Not value.HasValue Then
                    OnPropertyChanging("PasswordExpiryDate")
                    _passwordExpiryDate = Nothing
                    OnPropertyChanged("PasswordExpiryDate")
                ElseIf value.Equals(DateTime.MinValue) Then
                    OnPropertyChanging("PasswordExpiryDate")
                    _passwordExpiryDate = Nothing
                    OnPropertyChanged("PasswordExpiryDate")
                Else
                    OnPropertyChanging("PasswordExpiryDate")
                    _passwordExpiryDate = value
                    OnPropertyChanged("PasswordExpiryDate")
                End If
            End If
        End Set
    End Property

    Private _isLocked As Boolean
    <MergableProperty(False), CategoryDisplayOrder("User Information", 99, 12), TypeConverter(GetType(YesNoTypeConverter)), DisplayName("Account Locked")> Public Property IsLocked As Boolean
        Get
            Return _isLocked
        End Get
        Set(value As Boolean)
            If Not _isLocked = value Then
                OnPropertyChanging("IsLocked")
                _isLocked = value
                OnPropertyChanged("IsLocked")
            End If
        End Set
    End Property

    Private _isDisabled As Boolean
    <MergableProperty(False), CategoryDisplayOrder("User Information", 99, 13), DisplayName("Account Disabled"), TypeConverter(GetType(YesNoTypeConverter))> Public Property IsDisabled As Boolean
        Get
            Return _isDisabled
        End Get
        Set(value As Boolean)
            If Not _isDisabled = value Then
                OnPropertyChanging("IsDisabled")
                _isDisabled = value
                OnPropertyChanged("IsDisabled")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The permission properties follow the same pattern as the roles, but on the Permissions
    ''' flags: HasFlag to read, Or to grant, and a guarded Xor to revoke. Each change raises
    ''' Permissions and then the property's own name.
    ''' </summary>
    <CategoryDisplayOrder("User Permissions", 98, 0), DisplayName("Allow Read"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AllowRead As Boolean
        Get
            Return Permissions.HasFlag(SecurityPermissionFlags.Read)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Permissions.HasFlag(SecurityPermissionFlags.Read) Then Permissions = Permissions Or SecurityPermissionFlags.Read : OnPropertyChanged("AllowRead")
            Else
                If Permissions.HasFlag(SecurityPermissionFlags.Read) Then Permissions = Permissions Xor SecurityPermissionFlags.Read : OnPropertyChanged("AllowRead")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Permissions", 98, 1), DisplayName("Allow Add"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AllowAdd As Boolean
        Get
            Return Permissions.HasFlag(SecurityPermissionFlags.Add)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Permissions.HasFlag(SecurityPermissionFlags.Add) Then Permissions = Permissions Or SecurityPermissionFlags.Add : OnPropertyChanged("AllowAdd")
            Else
                If Permissions.HasFlag(SecurityPermissionFlags.Add) Then Permissions = Permissions Xor SecurityPermissionFlags.Add : OnPropertyChanged("AllowAdd")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Permissions", 98, 2), DisplayName("Allow Edit"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AllowEdit As Boolean
        Get
            Return Permissions.HasFlag(SecurityPermissionFlags.Edit)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Permissions.HasFlag(SecurityPermissionFlags.Edit) Then Permissions = Permissions Or SecurityPermissionFlags.Edit : OnPropertyChanged("AllowEdit")
            Else
                If Permissions.HasFlag(SecurityPermissionFlags.Edit) Then Permissions = Permissions Xor SecurityPermissionFlags.Edit : OnPropertyChanged("AllowEdit")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Permissions", 98, 3), DisplayName("Allow Insert"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AllowInsert As Boolean
        Get
            Return Permissions.HasFlag(SecurityPermissionFlags.Insert)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Permissions.HasFlag(SecurityPermissionFlags.Insert) Then Permissions = Permissions Or SecurityPermissionFlags.Insert : OnPropertyChanged("AllowInsert")
            Else
                If Permissions.HasFlag(SecurityPermissionFlags.Insert) Then Permissions = Permissions Xor SecurityPermissionFlags.Insert : OnPropertyChanged("AllowInsert")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Permissions", 98, 4), DisplayName("Allow Copy"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AllowCopy As Boolean
        Get
            Return Permissions.HasFlag(SecurityPermissionFlags.Copy)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Permissions.HasFlag(SecurityPermissionFlags.Copy) Then Permissions = Permissions Or SecurityPermissionFlags.Copy : OnPropertyChanged("AllowCopy")
            Else
                If Permissions.HasFlag(SecurityPermissionFlags.Copy) Then Permissions = Permissions Xor SecurityPermissionFlags.Copy : OnPropertyChanged("AllowCopy")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Permissions", 98, 5), DisplayName("Allow Delete"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AllowDelete As Boolean
        Get
            Return Permissions.HasFlag(SecurityPermissionFlags.Delete)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Permissions.HasFlag(SecurityPermissionFlags.Delete) Then Permissions = Permissions Or SecurityPermissionFlags.Delete : OnPropertyChanged("AllowDelete")
            Else
                If Permissions.HasFlag(SecurityPermissionFlags.Delete) Then Permissions = Permissions Xor SecurityPermissionFlags.Delete : OnPropertyChanged("AllowDelete")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Permissions", 98, 6), DisplayName("Allow Views Management"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AllowViews As Boolean
        Get
            Return Permissions.HasFlag(SecurityPermissionFlags.Views)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Permissions.HasFlag(SecurityPermissionFlags.Views) Then Permissions = Permissions Or SecurityPermissionFlags.Views : OnPropertyChanged("AllowViews")
            Else
                If Permissions.HasFlag(SecurityPermissionFlags.Views) Then Permissions = Permissions Xor SecurityPermissionFlags.Views : OnPropertyChanged("AllowViews")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Not shown in the grid and not carried by the CSV export or import, but included in ToArray
    ''' and kept through AcceptChanges because the whole Permissions value is saved.
    ''' </summary>
    <Browsable(False)> Public Property AllowSignature As Boolean
        Get
            Return Permissions.HasFlag(SecurityPermissionFlags.Signature)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Permissions.HasFlag(SecurityPermissionFlags.Signature) Then Permissions = Permissions Or SecurityPermissionFlags.Signature : OnPropertyChanged("AllowSignature")
            Else
                If Permissions.HasFlag(SecurityPermissionFlags.Signature) Then Permissions = Permissions Xor SecurityPermissionFlags.Signature : OnPropertyChanged("AllowSignature")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Permissions", 98, 8), DisplayName("Allow Previous Value"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AllowPreviousValue As Boolean
        Get
            Return Permissions.HasFlag(SecurityPermissionFlags.PreviousValue)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Permissions.HasFlag(SecurityPermissionFlags.PreviousValue) Then Permissions = Permissions Or SecurityPermissionFlags.PreviousValue : OnPropertyChanged("AllowPreviousValue")
            Else
                If Permissions.HasFlag(SecurityPermissionFlags.PreviousValue) Then Permissions = Permissions Xor SecurityPermissionFlags.PreviousValue : OnPropertyChanged("AllowPreviousValue")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Permissions", 98, 9), DisplayName("Allow Override Protected Variables"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AllowOverrideProtectedFields As Boolean
        Get
            Return Permissions.HasFlag(SecurityPermissionFlags.OverrideProtectedFields)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Permissions.HasFlag(SecurityPermissionFlags.OverrideProtectedFields) Then Permissions = Permissions Or SecurityPermissionFlags.OverrideProtectedFields : OnPropertyChanged("AllowOverrideProtectedFields")
            Else
                If Permissions.HasFlag(SecurityPermissionFlags.OverrideProtectedFields) Then Permissions = Permissions Xor SecurityPermissionFlags.OverrideProtectedFields : OnPropertyChanged("AllowOverrideProtectedFields")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Permissions", 98, 10), DisplayName("Allow Alarm Acknowledgement"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AllowAcknowledgeAlarm As Boolean
        Get
            Return Permissions.HasFlag(SecurityPermissionFlags.AcknowledgeAlarm)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Permissions.HasFlag(SecurityPermissionFlags.AcknowledgeAlarm) Then Permissions = Permissions Or SecurityPermissionFlags.AcknowledgeAlarm : OnPropertyChanged("AllowAcknowledgeAlarm")
            Else
                If Permissions.HasFlag(SecurityPermissionFlags.AcknowledgeAlarm) Then Permissions = Permissions Xor SecurityPermissionFlags.AcknowledgeAlarm : OnPropertyChanged("AllowAcknowledgeAlarm")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The authentication properties repeat the flag pattern on the Authentications flags, raising
    ''' Authentications and then their own name whenever a bit changes.
    ''' </summary>
    <CategoryDisplayOrder("User Authentications", 95, 0), DisplayName("Authenticate Read"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AuthRead As Boolean
        Get
            Return Authentications.HasFlag(SecurityAuthenticationFlags.Read)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Authentications.HasFlag(SecurityAuthenticationFlags.Read) Then Authentications = Authentications Or SecurityAuthenticationFlags.Read : OnPropertyChanged("AuthRead")
            Else
                If Authentications.HasFlag(SecurityAuthenticationFlags.Read) Then Authentications = Authentications Xor SecurityAuthenticationFlags.Read : OnPropertyChanged("AuthRead")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Authentications", 95, 1), DisplayName("Authenticate Add"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AuthAdd As Boolean
        Get
            Return Authentications.HasFlag(SecurityAuthenticationFlags.Add)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Authentications.HasFlag(SecurityAuthenticationFlags.Add) Then Authentications = Authentications Or SecurityAuthenticationFlags.Add : OnPropertyChanged("AuthAdd")
            Else
                If Authentications.HasFlag(SecurityAuthenticationFlags.Add) Then Authentications = Authentications Xor SecurityAuthenticationFlags.Add : OnPropertyChanged("AuthAdd")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Authentications", 95, 2), DisplayName("Authenticate Edit"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AuthEdit As Boolean
        Get
            Return Authentications.HasFlag(SecurityAuthenticationFlags.Edit)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Authentications.HasFlag(SecurityAuthenticationFlags.Edit) Then Authentications = Authentications Or SecurityAuthenticationFlags.Edit : OnPropertyChanged("AuthEdit")
            Else
                If Authentications.HasFlag(SecurityAuthenticationFlags.Edit) Then Authentications = Authentications Xor SecurityAuthenticationFlags.Edit : OnPropertyChanged("AuthEdit")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Authentications", 95, 3), DisplayName("Authenticate Insert"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AuthInsert As Boolean
        Get
            Return Authentications.HasFlag(SecurityAuthenticationFlags.Insert)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Authentications.HasFlag(SecurityAuthenticationFlags.Insert) Then Authentications = Authentications Or SecurityAuthenticationFlags.Insert : OnPropertyChanged("AuthInsert")
            Else
                If Authentications.HasFlag(SecurityAuthenticationFlags.Insert) Then Authentications = Authentications Xor SecurityAuthenticationFlags.Insert : OnPropertyChanged("AuthInsert")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Authentications", 95, 4), DisplayName("Authenticate Copy"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AuthCopy As Boolean
        Get
            Return Authentications.HasFlag(SecurityAuthenticationFlags.Copy)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Authentications.HasFlag(SecurityAuthenticationFlags.Copy) Then Authentications = Authentications Or SecurityAuthenticationFlags.Copy : OnPropertyChanged("AuthCopy")
            Else
                If Authentications.HasFlag(SecurityAuthenticationFlags.Copy) Then Authentications = Authentications Xor SecurityAuthenticationFlags.Copy : OnPropertyChanged("AuthCopy")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Authentications", 95, 5), DisplayName("Authenticate Delete"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AuthDelete As Boolean
        Get
            Return Authentications.HasFlag(SecurityAuthenticationFlags.Delete)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Authentications.HasFlag(SecurityAuthenticationFlags.Delete) Then Authentications = Authentications Or SecurityAuthenticationFlags.Delete : OnPropertyChanged("AuthDelete")
            Else
                If Authentications.HasFlag(SecurityAuthenticationFlags.Delete) Then Authentications = Authentications Xor SecurityAuthenticationFlags.Delete : OnPropertyChanged("AuthDelete")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Authentications", 95, 6), DisplayName("Authenticate Views"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AuthViews As Boolean
        Get
            Return Authentications.HasFlag(SecurityAuthenticationFlags.Views)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Authentications.HasFlag(SecurityAuthenticationFlags.Views) Then Authentications = Authentications Or SecurityAuthenticationFlags.Views : OnPropertyChanged("AuthViews")
            Else
                If Authentications.HasFlag(SecurityAuthenticationFlags.Views) Then Authentications = Authentications Xor SecurityAuthenticationFlags.Views : OnPropertyChanged("AuthViews")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hidden like AllowSignature and left out of the CSV mapping; it is changed only through code
    ''' and appears in ToArray.
    ''' </summary>
    <Browsable(False)> Public Property AuthSignature As Boolean
        Get
            Return Authentications.HasFlag(SecurityAuthenticationFlags.Signature)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Authentications.HasFlag(SecurityAuthenticationFlags.Signature) Then Authentications = Authentications Or SecurityAuthenticationFlags.Signature : OnPropertyChanged("AuthSignature")
            Else
                If Authentications.HasFlag(SecurityAuthenticationFlags.Signature) Then Authentications = Authentications Xor SecurityAuthenticationFlags.Signature : OnPropertyChanged("AuthSignature")
            End If
        End Set
    End Property

    <CategoryDisplayOrder("User Authentications", 95, 7), DisplayName("Authenticate Alarm Acknowledgement"), TypeConverter(GetType(YesNoTypeConverter))> Public Property AuthAcknowledgeAlarm As Boolean
        Get
            Return Authentications.HasFlag(SecurityAuthenticationFlags.AcknowledgeAlarm)
        End Get
        Set(value As Boolean)
            If value Then
                If Not Authentications.HasFlag(SecurityAuthenticationFlags.AcknowledgeAlarm) Then Authentications = Authentications Or SecurityAuthenticationFlags.AcknowledgeAlarm : OnPropertyChanged("AuthAcknowledgeAlarm")
            Else
                If Authentications.HasFlag(SecurityAuthenticationFlags.AcknowledgeAlarm) Then Authentications = Authentications Xor SecurityAuthenticationFlags.AcknowledgeAlarm : OnPropertyChanged("AuthAcknowledgeAlarm")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The shared bit set behind every Allow property. It is private, so the grid and the CSV code
    ''' see only the individual booleans, while AcceptChanges and Clone copy the whole value.
    ''' </summary>
    Private _Permissions As SecurityPermissionFlags
    Private Property Permissions As SecurityPermissionFlags
        Get
            Return _Permissions
        End Get
        Set(value As SecurityPermissionFlags)
            If _Permissions <> value Then
                OnPropertyChanging("Permissions")
                _Permissions = value
                OnPropertyChanged("Permissions")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Backing bit set for every Auth property, following the same guarded change notification as
    ''' Permissions.
    ''' </summary>
    Private _Authentications As SecurityAuthenticationFlags
    Private Property Authentications As SecurityAuthenticationFlags
        Get
            Return _Authentications
        End Get
        Set(value As SecurityAuthenticationFlags)
            If _Authentications <> value Then
                OnPropertyChanging("Authentications")
                _Authentications = value
                OnPropertyChanged("Authentications")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bit set behind the six role booleans. A new user starts with SecurityRoleFlags.User, which
    ''' no boolean property exposes, so it survives every toggle unless replaced from the model.
    ''' </summary>
    Private _Roles As SecurityRoleFlags
    Private Property Roles As SecurityRoleFlags
        Get
            Return _Roles
        End Get
        Set(value As SecurityRoleFlags)
            If _Roles <> value Then
                OnPropertyChanging("Roles")
                _Roles = value
                OnPropertyChanged("Roles")
            End If
        End Set
    End Property

    Private _userData As String
    ''' <summary>
    ''' Unlike the name fields, this getter does not normalize Nothing, so it may return Nothing for
    ''' a model without user data.
    ''' </summary>
    <CategoryDisplayOrder("User Information", 99, 11), DisplayName("User Directory File"), MergableProperty(True), Editor(GetType(UserDataEditor), GetType(UITypeEditor)), Browsable(True)> Public Property UserData As String
        Get
            Return _userData
        End Get
        Set(value As String)
            ' Uses the same Visual Basic string comparison, so changing between Nothing and ""
            ' raises no events.
            If _userData <> value Then
                OnPropertyChanging("UserData")
                _userData = value
                OnPropertyChanged("UserData")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Public and unguarded: each call gets a fresh salt from the service and stores the hash of
    ''' the value with it, so calling twice with the same text gives a different salt and hash.
    ''' </summary>
    Public Sub SetPassword(value As String)
        OnPropertyChanging("Password")
        Using service = New Lorvilor.QualityWindow.SecurityDomain.SecurityDataService()
            ' The salt must be fetched first because the hash is computed from the value together
            ' with that salt; both fields are replaced together inside one service lifetime.
            _passwordSalt = service.GetPasswordSalt()
            _password = service.GetPasswordHash(value, _passwordSalt)
        End Using
        OnPropertyChanged("Password")
        ' The expiry is only extended, never created: if one exists it becomes 90 days from now
        ' through the property setter, with its events; a user with no expiry keeps none.
        If _passwordExpiryDate.HasValue Then PasswordExpiryDate = DateTime.Now.AddDays(90)
    End Sub

    ''' <summary>
    ''' Empties both salt and hash together and raises only PropertyChanged, without
    ''' PropertyChanging, and leaves the expiry date as it is.
    ''' </summary>
    Public Sub ClearPassword()
        _passwordSalt = ""
        _password = ""
        OnPropertyChanged("Password")
    End Sub

    ''' <summary>
    ''' Copies every field into the model before calling the service. If the call fails, the model
    ''' is put back as it was and the error is rethrown; the caller shows it.
    ''' </summary>
    Public Overrides Sub AcceptChanges()
        ' The snapshot copies the model's current values into another instance's fields through
        ' InitializeViewModel, so RestoreModel can put them back after the assignments below have
        ' overwritten the model.
        Dim saved As New SecurityUserViewModel(_model)
        Try
            _model.UserName = UserName.Trim()
            ' A blank full name falls back to the user name before trimming: FullName "   " with
            ' UserName " op1 " stores "op1". A non-blank full name is stored trimmed.
            _model.FullName = If(String.IsNullOrWhiteSpace(FullName), UserName, FullName).Trim()
            _model.Domain = Domain.Trim()
            _model.PasswordSalt = _passwordSalt
            ' The salt comes from the field and the hash from the Password getter, so the model
            ' receives the pair produced by the last SetPassword call or loaded from the model.
            _model.Password = Password
            _model.Permissions = Permissions
            _model.Authentications = Authentications
            _model.PasswordExpiryDate = PasswordExpiryDate
            _model.Roles = Roles
            _model.IsLocked = IsLocked
            _model.IsDisabled = IsDisabled
            ' LastLoginDate has no setter here, so this writes back the value loaded from the
            ' model.
            _model.LastLoginDate = LastLoginDate
            _model.UserData = UserData
            Using service = New Lorvilor.QualityWindow.SecurityDomain.SecurityDataService()
                ' IsNew decides between insert and update, so the constructor used, or any later
                ' state change, sets which service call runs.
                If IsNew Then
                    service.InsertUser(_model)
                Else
                    service.UpdateUser(_model)
                End If
            End Using
            ' After a successful save the fields are reloaded from the model, so trimmed names and
            ' any values the service set on the model become the visible values before the state
            ' is marked old.
            InitializeViewModel()
            SetOld()
        Catch ex As Exception
            RestoreModel(saved)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the snapshot's private fields directly, which is allowed inside the same class, and
    ''' writes each one back into _model, covering the same thirteen members that AcceptChanges
    ''' assigns.
    ''' </summary>
    Private Sub RestoreModel(ByVal saved As SecurityUserViewModel)
        _model.UserName = saved._userName
        _model.FullName = saved._fullName
        _model.Domain = saved._domain
        _model.PasswordSalt = saved._passwordSalt
        _model.Password = saved._password
        _model.Permissions = saved._Permissions
        _model.Authentications = saved._Authentications
        _model.PasswordExpiryDate = saved._passwordExpiryDate
        _model.Roles = saved._Roles
        _model.IsLocked = saved._isLocked
        _model.IsDisabled = saved._isDisabled
        _model.LastLoginDate = saved._lastLoginDate
        _model.UserData = saved._userData
    End Sub

    ''' <summary>
    ''' Because _model is written only by a successful save or restored after a failed one,
    ''' reloading from it drops every pending edit, including a new password hash and salt.
    ''' </summary>
    Public Overrides Sub RejectChanges()
        InitializeViewModel()
        SetUnchanged()
    End Sub

    ''' <summary>
    ''' Deletes using the wrapped model, so unsaved edits make no difference. Exceptions here reach
    ''' the caller without a message box.
    ''' </summary>
    Public Sub Delete()
        Using service = New Lorvilor.QualityWindow.SecurityDomain.SecurityDataService()
            ' The service receives _model, not the edited fields, so a renamed but unsaved user is
            ' deleted under its saved values.
            service.DeleteUser(_model)
        End Using
    End Sub

    ''' <summary>
    ''' Only the user name is checked; an empty or whitespace-only name throws ValidationException,
    ''' and every other field is accepted as is.
    ''' </summary>
    Public Overrides Sub Validate()
        If String.IsNullOrWhiteSpace(Me.UserName) Then Throw New ValidationException("User name cannot be empty.")
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        ' The copy comes from the parameterless constructor, so it begins as a new record with the
        ' default empty user name, full name and password and no UserID; only the listed settings
        ' are carried across, through the property setters and their events.
        Return New SecurityUserViewModel() With {
            .Domain = Domain,
            .PasswordExpiryDate = PasswordExpiryDate,
            .Permissions = Permissions,
            .Roles = Roles,
            .Authentications = Authentications,
            .UserData = UserData,
            .IsDeleted = IsDeleted,
            .IsLocked = IsLocked,
            .IsDisabled = IsDisabled
        }
    End Function

    Public Overrides Function ToString() As String
        ' A user with FullName "Line Operator" and UserName "op1" is shown as "Line Operator
        ' (op1)"; with no full name the result starts with a space, as in " (op1)".
        Return $"{FullName} ({UserName})"
    End Function

    Public Function ToArray() As Object()
        ' The values are positional, so the index of each entry is the only thing that ties it to
        ' its meaning, and inserting or moving one shifts all later indexes.
        ' IsToolsAndUtilitiesManager is not included, while both hidden signature flags are.
        Return {UserID, UserName, Domain, FullName, IsAdmin, IsAppManager, IsSecurityAdmin, IsSpecManager, IsConfigurationManager, AllowRead, AllowAdd, AllowEdit, AllowInsert, AllowCopy, AllowDelete, AllowViews, AllowPreviousValue, AllowOverrideProtectedFields, AllowAcknowledgeAlarm, AllowSignature, AuthRead, AuthAdd, AuthEdit, AuthInsert, AuthCopy, AuthDelete, AuthViews, AuthSignature, AuthAcknowledgeAlarm, UserData}
    End Function
End Class
