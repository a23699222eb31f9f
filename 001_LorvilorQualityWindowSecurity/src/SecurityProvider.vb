Imports System.IO
Imports System.Security.Principal
Imports Lorvilor.QualityWindow.SecurityDomain
Imports Lorvilor.QualityWindow.SecurityModels
Imports PELTENOR.Shared

''' <summary>
''' The security provider of COM callers, the admin program and the data-entry dialog: the login,
''' recovery, change-password and profile dialogs, and the user, role and setting checks, over
''' SecurityDataService and BasicSecurityAuthenticator. Each call opens its own data service.
''' Windows authentication takes the Windows identity of the current user of this machine.
''' </summary>
<Runtime.InteropServices.Guid("6B86E823-1FFF-4CED-872F-B835F164038B"), Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)>
Public Class SecurityProvider
    Implements ISecurityProvider

    ''' <summary>
    ''' The code of the latest authentication on this instance, 0 on success; Authenticate,
    ''' AuthenticateWindowsUser and the recovery check set it, and LastErrorCode,
    ''' LastErrorCodeMessage and the login dialog's refusal message read it.
    ''' </summary>
    Private _LastErrorCode As Integer

    ''' <summary>
    ''' Opens a new data service for a single piece of work and disposes it when the work returns,
    ''' so no connection is kept between calls; the setters below follow the same pattern inline.
    ''' </summary>
    Private Function Use(Of T)(work As Func(Of SecurityDataService, T)) As T
        Using svc As New SecurityDataService()
            Return work(svc)
        End Using
    End Function

    Public ReadOnly Property LastErrorCode As Integer Implements ISecurityProvider.LastErrorCode
        Get
            Return _LastErrorCode
        End Get
    End Property

    Public ReadOnly Property LastErrorCodeMessage As String Implements ISecurityProvider.LastErrorCodeMessage
        Get
            ' 0 maps to an empty string and an unknown code to "Unknown error (n).", so a caller
            ' can test for success by an empty message.
            Return ErrorCodes.GetLastErrorCodeMessage(_LastErrorCode)
        End Get
    End Property

    Public Property AuthenticationMode As SecurityAuthenticationModeConstants Implements ISecurityProvider.AuthenticationMode
        Get
            ' Each read opens its own service, so it returns the stored setting at the time of the
            ' call rather than a cached value.
            Return Use(Function(svc) svc.AuthenticationMode)
        End Get
        Set(value As SecurityAuthenticationModeConstants)
            Using svc As New SecurityDataService()
                svc.AuthenticationMode = value
            End Using
        End Set
    End Property

    Public Property AuthenticateOnStartup As Boolean Implements ISecurityProvider.AuthenticateOnStartup
        Get
            Return Use(Function(svc) svc.AuthenticateOnStartup)
        End Get
        Set(value As Boolean)
            Using svc As New SecurityDataService()
                svc.AuthenticateOnStartup = value
            End Using
        End Set
    End Property

    Public Property AllowPreviousValue As Boolean Implements ISecurityProvider.AllowPreviousValue
        Get
            Return Use(Function(svc) svc.AllowPreviousValue)
        End Get
        Set(value As Boolean)
            Using svc As New SecurityDataService()
                svc.AllowPreviousValue = value
            End Using
        End Set
    End Property

    Public Property AllowAdminOverrideProtectedFields As Boolean Implements ISecurityProvider.AllowAdminOverrideProtectedFields
        Get
            Return Use(Function(svc) svc.AllowAdminOverrideProtectedFields)
        End Get
        Set(value As Boolean)
            Using svc As New SecurityDataService()
                svc.AllowAdminOverrideProtectedFields = value
            End Using
        End Set
    End Property

#Region " Dialogs "

    ''' <summary>
    ''' Shows AuthDialog until authenticate accepts it or the user cancels, and returns the name of
    ''' the user it accepted (the current user's with Windows authentication), or Nothing.
    ''' </summary>
    Private Function ShowLoginDialog(hWnd As IntPtr, caption As String, prompt As String, useWindowsAuthentication As Boolean, authenticate As Func(Of ILoginDialogView, Boolean)) As String
        ' Stays Nothing unless the Authenticate handler accepts an attempt; the handler writes it
        ' through the closure.
        Dim userName As String = Nothing
        Using view As ILoginDialogView = New AuthDialog()
            view.Caption = caption
            view.Prompt = prompt
            view.UseWindowsAuthentication = useWindowsAuthentication
            ' On refusal the event is cancelled with the message of the code that authenticate
            ' left in _LastErrorCode; every caller here sets that code before returning False.
            AddHandler view.Authenticate, Sub(sender, e)
                                              If authenticate(view) Then
                                                  ' With Windows authentication the typed name is
                                                  ' ignored and the current Windows account name is
                                                  ' used.
                                                  userName = If(view.UseWindowsAuthentication, Environment.UserName, view.UserName)
                                              Else
                                                  e.Cancel = True
                                                  e.CancelMessage = LastErrorCodeMessage
                                              End If
                                          End Sub
            ' The change-password request opens ChangePasswordDialog owned by the login dialog,
            ' filled with the name typed so far; its result is not used.
            AddHandler view.ChangePasswordRequested, Sub() ShowChangePasswordDialog(CType(view, IWin32Window).Handle, view.UserName)
            ' Any result other than OK returns Nothing even if an earlier attempt set userName;
            ' the Using still disposes the view on this early return.
            If view.ShowDialogView(hWnd) <> DialogResult.OK Then Return Nothing
        End Using
        Return userName
    End Function

    Public Function ShowAuthDialog(hWnd As IntPtr, dialogCaption As String, dialogPrompt As String) As ISecurityUser Implements ISecurityProvider.ShowAuthDialog
        ' The source defaults to the file name of the running executable, so a path ending in
        ' app.exe gives "app.exe".
        Return ShowAuthDialogWithSource(hWnd, dialogCaption, dialogPrompt, Path.GetFileName(Application.ExecutablePath))
    End Function

    Public Function ShowAuthDialogWithSource(hWnd As IntPtr, dialogCaption As String, dialogPrompt As String, source As String) As ISecurityUser Implements ISecurityProvider.ShowAuthDialogWithSource
        ' The application path and auth info are passed as Nothing.
        Return ShowAuthDialogWithApplicationInfo(hWnd, dialogCaption, dialogPrompt, Nothing, Nothing, source)
    End Function

    Public Function ShowAuthDialogWithApplicationInfo(hWnd As IntPtr, dialogCaption As String, dialogPrompt As String, applicationPath As String, authInfo As String, source As String) As ISecurityUser Implements ISecurityProvider.ShowAuthDialogWithApplicationInfo
        ' The Windows option starts checked only when the stored mode is Windows, but each attempt
        ' is checked by the option's state at that moment, so the user can switch between the two
        ' kinds of login.
        Dim userName = ShowLoginDialog(hWnd, dialogCaption, dialogPrompt, AuthenticationMode = SecurityAuthenticationModeConstants.Windows,
                                       Function(view) If(view.UseWindowsAuthentication, AuthenticateWindowsUser(),
                                                         AuthenticateUserWithApplicationInfo(view.UserName, view.Password, applicationPath, authInfo, source)))
        ' The accepted name is looked up again, so the returned user comes from the security
        ' database and is Nothing if it has no account there.
        Return If(userName Is Nothing, Nothing, GetUserByName(userName))
    End Function

    ''' <summary>
    ''' Logs in the current Windows user when that identity is in the Administrators group, as a
    ''' recovery user holding every role. Its password is not stored anywhere of ours, so it is
    ''' taken only through Windows authentication.
    ''' </summary>
    Public Function ShowRecoveryDialog(hWnd As IntPtr, dialogCaption As String, dialogPrompt As String) As ISecurityUser Implements ISecurityProvider.ShowRecoveryDialog
        Dim userName = ShowLoginDialog(hWnd, dialogCaption, dialogPrompt, True,
                                       Function(view)
                                           ' Without Windows authentication the code is always
                                           ' 1326, as there is no password to compare; with it, 0
                                           ' for a member of the built-in Administrators role and
                                           ' 1317 otherwise.
                                           _LastErrorCode = If(Not view.UseWindowsAuthentication, 1326,
                                                               If(New WindowsPrincipal(WindowsIdentity.GetCurrent()).IsInRole(WindowsBuiltInRole.Administrator), 0, 1317))
                                           Return _LastErrorCode = 0
                                       End Function)
        If userName Is Nothing Then Return Nothing
        ' ORs every defined value of SecurityRoleFlags into one value, giving the recovery user
        ' each role the enum declares.
        Dim allRoles = [Enum].GetValues(GetType(SecurityRoleFlags)).Cast(Of SecurityRoleFlags)().Aggregate(Function(a, b) a Or b)
        ' The user is built in memory, never read from or written to the database; its domain is
        ' the machine's current user domain.
        Return New SecurityUser(New UserModel With {.UserName = userName, .FullName = userName, .Domain = Environment.UserDomainName, .Roles = allRoles}, True)
    End Function

    Public Function ShowChangePasswordDialog(hWnd As IntPtr, username As String) As Boolean Implements ISecurityProvider.ShowChangePasswordDialog
        ' The dialog gets this provider, so its OK goes through ChangePassword and its refusals
        ' show this instance's LastErrorCodeMessage.
        Using dialog As New ChangePasswordDialog(Me, username)
            ' True only when the dialog closed after a successful change; Cancel or closing the
            ' window gives False.
            Return dialog.ShowDialog(New Win32WindowHandleWrapper(hWnd)) = DialogResult.OK
        End Using
    End Function

    Public Function ShowUserProfileDialog(hWnd As IntPtr, username As String) As Boolean Implements ISecurityProvider.ShowUserProfileDialog
        ' An unknown name returns False without showing anything.
        Dim user = GetUserByName(username)
        If user Is Nothing Then Return False
        Using dialog As New UserProfileDialog With {.CurrentUser = user}
            dialog.ShowDialog(New Win32WindowHandleWrapper(hWnd))
        End Using
        ' True once the dialog has been shown, however the user closed it.
        Return True
    End Function

#End Region

#Region " Authentication "

    ''' <summary>
    ''' A fresh authenticator serves each call, and its LastError is copied afterwards whether the
    ''' work succeeded or not, so LastErrorCode reflects this call, 0 included.
    ''' </summary>
    Private Function Authenticate(work As Func(Of BasicSecurityAuthenticator, Boolean)) As Boolean
        Dim authenticator As New BasicSecurityAuthenticator()
        Dim result = work(authenticator)
        _LastErrorCode = authenticator.LastError
        Return result
    End Function

    Public Function AuthenticateUser(username As String, password As String) As Boolean Implements ISecurityProvider.AuthenticateUser
        Return Authenticate(Function(a) a.AuthenticateUser(username, password))
    End Function

    Public Function AuthenticateUserWithSource(username As String, password As String, source As String) As Boolean Implements ISecurityProvider.AuthenticateUserWithSource
        Return Authenticate(Function(a) a.AuthenticateUserWithSource(username, password, source))
    End Function

    Public Function AuthenticateUserWithApplicationInfo(username As String, password As String, applicationPath As String, authInfo As String, source As String) As Boolean Implements ISecurityProvider.AuthenticateUserWithApplicationInfo
        Return Authenticate(Function(a) a.AuthenticateUserWithApplicationInfo(username, password, applicationPath, authInfo, source))
    End Function

    ''' <summary>
    ''' Windows authentication: the current user of this machine, with no password, when the
    ''' security database holds that user and the account may log in.
    ''' </summary>
    Private Function AuthenticateWindowsUser() As Boolean
        ' Environment.UserName is the bare account name, without the domain.
        Dim user = Use(Function(svc) svc.FindUserByName(Environment.UserName))
        ' The checks run in order: missing gives 1317, locked 1909, disabled 1331, otherwise 0; an
        ' account both locked and disabled reports 1909.
        _LastErrorCode = If(user Is Nothing, 1317, If(user.IsLocked, 1909, If(user.IsDisabled, 1331, 0)))
        Return _LastErrorCode = 0
    End Function

    ''' <summary>
    ''' The old password must authenticate the user; the new one gets a new salt.
    ''' </summary>
    Public Function ChangePassword(username As String, oldpassword As String, newpassword As String) As Boolean Implements ISecurityProvider.ChangePassword
        ' A failed check returns False with _LastErrorCode set by the authenticator, the reason
        ' ChangePasswordDialog then shows.
        If Not AuthenticateUser(username, oldpassword) Then Return False
        Using svc As New SecurityDataService()
            ' The account is read inside this service so that the update below writes the same
            ' record it changed.
            Dim user = svc.FindUserByName(username)
            ' A new salt is drawn for every change and the new password is hashed with it; the
            ' tests show the old password no longer authenticates afterwards.
            user.PasswordSalt = svc.GetPasswordSalt()
            user.Password = svc.GetPasswordHash(newpassword, user.PasswordSalt)
            svc.UpdateUser(user)
        End Using
        Return True
    End Function

#End Region

#Region " Users and roles "

    Public Function GetUserByName(username As String) As ISecurityUser Implements ISecurityProvider.GetUserByName
        Dim user = Use(Function(svc) svc.FindUserByName(username))
        ' An unknown name gives Nothing rather than an empty user.
        Return If(user Is Nothing, Nothing, New SecurityUser(user))
    End Function

    Private Shared Function ToCollection(users As IEnumerable(Of UserModel)) As SecurityUserCollection
        ' Builds a new collection with one SecurityUser per model; an empty sequence gives an
        ' empty collection.
        Dim result As New SecurityUserCollection()
        For Each user In users
            result.Add(New SecurityUser(user))
        Next
        Return result
    End Function

    Public Function GetAdminUsers() As SecurityUserCollection Implements ISecurityProvider.GetAdminUsers
        ' ToCollection runs inside the lambda, so the sequence from the service is fully read
        ' before the service is disposed.
        Return Use(Function(svc) ToCollection(svc.GetAdminUsers()))
    End Function

    Public Function GetSecurityAdminUsers() As SecurityUserCollection Implements ISecurityProvider.GetSecurityAdminUsers
        ' Draws on the data service's security users; the tests expect a user with the
        ' SecurityAdministrator role in it.
        Return Use(Function(svc) ToCollection(svc.GetSecurityUsers()))
    End Function

    Public Function HasUsers() As Boolean Implements ISecurityProvider.HasUsers
        ' Each Has check is a count from a fresh service compared with zero.
        Return Use(Function(svc) svc.GetUserCount()) > 0
    End Function

    Public Function HasAdminUsers() As Boolean Implements ISecurityProvider.HasAdminUsers
        Return Use(Function(svc) svc.GetAdminUserCount()) > 0
    End Function

    Public Function HasSecurityUsers() As Boolean Implements ISecurityProvider.HasSecurityUsers
        Return Use(Function(svc) svc.GetSecurityUserCount()) > 0
    End Function

    Public Function HasAppManagerUsers() As Boolean Implements ISecurityProvider.HasAppManagerUsers
        Return Use(Function(svc) svc.GetAppManagerUserCount()) > 0
    End Function

    Public Function HasConfigurationManagerUsers() As Boolean Implements ISecurityProvider.HasConfigurationManagerUsers
        Return Use(Function(svc) svc.GetConfigurationManagerUserCount()) > 0
    End Function

    Public Function HasToolsAndUtilitiesManagerUsers() As Boolean Implements ISecurityProvider.HasToolsAndUtilitiesManagerUsers
        Return Use(Function(svc) svc.GetToolsAndUtilitiesUserCount()) > 0
    End Function

    Public Function HasReportManagerUsers() As Boolean Implements ISecurityProvider.HasReportManagerUsers
        Return Use(Function(svc) svc.GetReportManagerUserCount()) > 0
    End Function

    Public Function HasSpecManagerUsers() As Boolean Implements ISecurityProvider.HasSpecManagerUsers
        Return Use(Function(svc) svc.GetSpecManagerUserCount()) > 0
    End Function

    Public Function IsValidUserName(username As String) As Boolean Implements ISecurityProvider.IsValidUserName
        Return Use(Function(svc) svc.UserExists(username))
    End Function

    Public Function IsAdminUser(username As String) As Boolean Implements ISecurityProvider.IsAdminUser
        Return Use(Function(svc) svc.IsAdminUser(username))
    End Function

    Public Function IsSecurityUser(username As String) As Boolean Implements ISecurityProvider.IsSecurityUser
        Return Use(Function(svc) svc.IsSecurityUser(username))
    End Function

    Public Function IsAppManagerUser(username As String) As Boolean Implements ISecurityProvider.IsAppManagerUser
        Return Use(Function(svc) svc.IsAppManagerUser(username))
    End Function

    Public Function IsUserLocked(username As String) As Boolean Implements ISecurityProvider.IsUserLocked
        Dim user = Use(Function(svc) svc.FindUserByName(username))
        ' An unknown name reports False, the same as an unlocked account.
        Return user IsNot Nothing AndAlso user.IsLocked
    End Function

    Public Function IsUserDisabled(username As String) As Boolean Implements ISecurityProvider.IsUserDisabled
        Dim user = Use(Function(svc) svc.FindUserByName(username))
        Return user IsNot Nothing AndAlso user.IsDisabled
    End Function

    ''' <summary>
    ''' tRestrictions and uPermission hold the letters of a template's security level (T read, A
    ''' add, E edit, I insert, C copy, D delete, V views, X acknowledge alarm). Each letter of
    ''' uPermission that the template restricts needs that permission in the user's account.
    ''' </summary>
    Public Function CheckTemplateSecurityForUser(userName As String, tRestrictions As String, uPermission As String) As Boolean Implements ISecurityProvider.CheckTemplateSecurityForUser
        ' The order of this array matches the letters of "TAEICDVX", so index 0 (T) is Read and
        ' index 7 (X) is AcknowledgeAlarm.
        Dim flags = {SecurityPermissionFlags.Read, SecurityPermissionFlags.Add, SecurityPermissionFlags.Edit, SecurityPermissionFlags.Insert,
                     SecurityPermissionFlags.Copy, SecurityPermissionFlags.Delete, SecurityPermissionFlags.Views, SecurityPermissionFlags.AcknowledgeAlarm}
        Dim user = Use(Function(svc) svc.FindUserByName(userName))
        ' Nothing counts as empty and letters are compared in upper case, so "te" and "TE" check
        ' the same permissions.
        For Each letter In If(uPermission, "").ToUpperInvariant()
            Dim index = "TAEICDVX".IndexOf(letter)
            ' A letter refuses only when it is one of the eight known letters, the template
            ' restricts it, and the user lacks that flag or has no account; with tRestrictions
            ' "ED" and uPermission "TE", T passes unchecked and E needs Edit.
            If index >= 0 AndAlso If(tRestrictions, "").ToUpperInvariant().Contains(letter) AndAlso
               (user Is Nothing OrElse Not user.Permissions.HasFlag(flags(index))) Then Return False
        Next
        ' Reached when no requested letter was refused, including an empty request or unrestricted
        ' letters for an unknown user.
        Return True
    End Function

    Public Function ValidateConnection() As String Implements ISecurityProvider.ValidateConnection
        Return Use(Function(svc) svc.ValidateConnection())
    End Function

#End Region

End Class
