' Wraps a UserModel as the COM-visible ISecurityUser. It turns the model's role, permission and
' authentication bit masks into one Boolean property per flag, and its nullable dates into display
' text. Every property reads _model at call time rather than caching a result. Only code in this
' assembly can construct the class, and with ClassInterfaceType.None, COM clients see it solely
' through ISecurityUser.
Imports Lorvilor.QualityWindow.SecurityModels
Imports QW.Logging
Imports PELTENOR.Shared
Imports System.Runtime.InteropServices

<Guid("2CC9B97B-6BE8-41F5-88EB-7680E2DB1B30")>
<ClassInterface(ClassInterfaceType.None)>
Public Class SecurityUser
    Implements ISecurityUser

    ''' <summary>
    ''' This is set only at construction and never derived from the model; the one-argument
    ''' constructor leaves it False.
    ''' </summary>
    Private _isRecovery As Boolean
    ''' <summary>
    ''' Must not be Nothing, because every property except IsRecovery dereferences it without a
    ''' check.
    ''' </summary>
    Private _model As UserModel

    Friend Sub New(ByVal model As UserModel)
        _model = model
        _isRecovery = False
    End Sub

    ''' <summary>
    ''' Use this overload when the caller must set IsRecovery explicitly; the one-argument overload
    ''' is the same as passing False.
    ''' </summary>
    Friend Sub New(ByVal model As UserModel, ByVal isRecovery As Boolean)
        _model = model
        _isRecovery = isRecovery
    End Sub
    Public ReadOnly Property IsRecovery As Boolean Implements ISecurityUser.IsRecovery
        Get
            Return _isRecovery
        End Get
    End Property

    Public ReadOnly Property UserName As String Implements ISecurityUser.UserName
        Get
            Return _model.UserName
        End Get
    End Property

    Public ReadOnly Property Domain As String Implements ISecurityUser.Domain
        Get
            Return _model.Domain
        End Get
    End Property

    Public ReadOnly Property FullName As String Implements ISecurityUser.FullName
        Get
            Return _model.FullName
        End Get
    End Property

    Public ReadOnly Property IsLocked As Boolean Implements ISecurityUser.IsLocked
        Get
            Return _model.IsLocked
        End Get
    End Property

    ''' <summary>
    ''' Enum.HasFlag is True only when every bit of the requested flag is set in Roles. For example,
    ''' a user whose Roles combine Administrator and SpecManager reports True for IsAdmin and
    ''' IsSpecManager, and False for the other role properties.
    ''' </summary>
    Public ReadOnly Property IsAdmin As Boolean Implements ISecurityUser.IsAdmin
        Get
            Return _model.Roles.HasFlag(SecurityRoleFlags.Administrator)
        End Get
    End Property

    Public ReadOnly Property IsSecurityAdmin As Boolean Implements ISecurityUser.IsSecurityAdmin
        Get
            Return _model.Roles.HasFlag(SecurityRoleFlags.SecurityAdministrator)
        End Get
    End Property

    Public ReadOnly Property IsAppManager As Boolean Implements ISecurityUser.IsAppManager
        Get
            Return _model.Roles.HasFlag(SecurityRoleFlags.ApplicationManager)
        End Get
    End Property

    Public ReadOnly Property IsConfigurationManager As Boolean Implements ISecurityUser.IsConfigurationManager
        Get
            Return _model.Roles.HasFlag(SecurityRoleFlags.ConfigurationManager)
        End Get
    End Property

    Public ReadOnly Property IsToolsAndUtilitiesManager As Boolean Implements ISecurityUser.IsToolsAndUtilitiesManager
        Get
            Return _model.Roles.HasFlag(SecurityRoleFlags.ToolsAndUtilities)
        End Get
    End Property

    Public ReadOnly Property IsSpecManager As Boolean Implements ISecurityUser.IsSpecManager
        Get
            Return _model.Roles.HasFlag(SecurityRoleFlags.SpecManager)
        End Get
    End Property

    ''' <summary>
    ''' The Allow properties all read the Permissions mask, each testing a single
    ''' SecurityPermissionFlags member. They never consult Roles, so holding the Administrator role
    ''' does not by itself make AllowAdd True.
    ''' </summary>
    Public ReadOnly Property AllowAdd As Boolean Implements ISecurityUser.AllowAdd
        Get
            Return _model.Permissions.HasFlag(SecurityPermissionFlags.Add)
        End Get
    End Property

    Public ReadOnly Property AllowCopy As Boolean Implements ISecurityUser.AllowCopy
        Get
            Return _model.Permissions.HasFlag(SecurityPermissionFlags.Copy)
        End Get
    End Property

    Public ReadOnly Property AllowDelete As Boolean Implements ISecurityUser.AllowDelete
        Get
            Return _model.Permissions.HasFlag(SecurityPermissionFlags.Delete)
        End Get
    End Property

    Public ReadOnly Property AllowEdit As Boolean Implements ISecurityUser.AllowEdit
        Get
            Return _model.Permissions.HasFlag(SecurityPermissionFlags.Edit)
        End Get
    End Property

    Public ReadOnly Property AllowInsert As Boolean Implements ISecurityUser.AllowInsert
        Get
            Return _model.Permissions.HasFlag(SecurityPermissionFlags.Insert)
        End Get
    End Property

    Public ReadOnly Property AllowRead As Boolean Implements ISecurityUser.AllowRead
        Get
            Return _model.Permissions.HasFlag(SecurityPermissionFlags.Read)
        End Get
    End Property

    Public ReadOnly Property AllowViews As Boolean Implements ISecurityUser.AllowViews
        Get
            Return _model.Permissions.HasFlag(SecurityPermissionFlags.Views)
        End Get
    End Property

    ''' <summary>
    ''' When the model has a value, the result uses the current culture's long date pattern and
    ''' drops the time of day. When HasValue is False, the result is an empty string rather than
    ''' Nothing, so COM callers can test for empty text.
    ''' </summary>
    Public ReadOnly Property LastLoginDate As String Implements ISecurityUser.LastLoginDate
        Get
            If (_model.LastLoginDate.HasValue) Then
                Return _model.LastLoginDate.Value.ToLongDateString()
            End If
            Return ""
        End Get
    End Property

    Public ReadOnly Property PasswordExpiryDate As String Implements ISecurityUser.PasswordExpiryDate
        Get
            ' Follows the same rule as LastLoginDate: a culture-formatted long date with no time,
            ' or an empty string when the model has no expiry.
            If (_model.PasswordExpiryDate.HasValue) Then
                Return _model.PasswordExpiryDate.Value.ToLongDateString()
            End If
            Return ""
        End Get
    End Property

    Public ReadOnly Property UserData As String Implements ISecurityUser.UserData
        Get
            Return _model.UserData
        End Get
    End Property

    ''' <summary>
    ''' The Authenticate properties read the separate Authentications mask, so AuthenticateRead and
    ''' AllowRead are independent bits. An action can be allowed without its authentication flag,
    ''' and the reverse.
    ''' </summary>
    Public ReadOnly Property AuthenticateRead As Boolean Implements ISecurityUser.AuthenticateRead
        Get
            Return _model.Authentications.HasFlag(SecurityAuthenticationFlags.Read)
        End Get
    End Property

    Public ReadOnly Property AuthenticateAdd As Boolean Implements ISecurityUser.AuthenticateAdd
        Get
            Return _model.Authentications.HasFlag(SecurityAuthenticationFlags.Add)
        End Get
    End Property

    Public ReadOnly Property AuthenticateEdit As Boolean Implements ISecurityUser.AuthenticateEdit
        Get
            Return _model.Authentications.HasFlag(SecurityAuthenticationFlags.Edit)
        End Get
    End Property

    Public ReadOnly Property AuthenticateInsert As Boolean Implements ISecurityUser.AuthenticateInsert
        Get
            Return _model.Authentications.HasFlag(SecurityAuthenticationFlags.Insert)
        End Get
    End Property

    Public ReadOnly Property AuthenticateCopy As Boolean Implements ISecurityUser.AuthenticateCopy
        Get
            Return _model.Authentications.HasFlag(SecurityAuthenticationFlags.Copy)
        End Get
    End Property

    Public ReadOnly Property AuthenticateDelete As Boolean Implements ISecurityUser.AuthenticateDelete
        Get
            Return _model.Authentications.HasFlag(SecurityAuthenticationFlags.Delete)
        End Get
    End Property

    Public ReadOnly Property AuthenticateViews As Boolean Implements ISecurityUser.AuthenticateViews
        Get
            Return _model.Authentications.HasFlag(SecurityAuthenticationFlags.Views)
        End Get
    End Property

    ''' <summary>
    ''' Signature, PreviousValue, OverrideProtectedFields and AcknowledgeAlarm are tested in the
    ''' same Permissions mask as the basic actions.
    ''' </summary>
    Public ReadOnly Property AllowSignature As Boolean Implements ISecurityUser.AllowSignature
        Get
            Return _model.Permissions.HasFlag(SecurityPermissionFlags.Signature)
        End Get
    End Property

    Public ReadOnly Property AllowPreviousValue As Boolean Implements ISecurityUser.AllowPreviousValue
        Get
            Return _model.Permissions.HasFlag(SecurityPermissionFlags.PreviousValue)
        End Get
    End Property

    Public ReadOnly Property AllowOverrideProtectedFields As Boolean Implements ISecurityUser.AllowOverrideProtectedFields
        Get
            Return _model.Permissions.HasFlag(SecurityPermissionFlags.OverrideProtectedFields)
        End Get
    End Property

    Public ReadOnly Property AllowAcknowledgeAlarm As Boolean Implements ISecurityUser.AllowAcknowledgeAlarm
        Get
            Return _model.Permissions.HasFlag(SecurityPermissionFlags.AcknowledgeAlarm)
        End Get
    End Property

    ''' <summary>
    ''' AcknowledgeAlarm appears in both masks: AllowAcknowledgeAlarm reads Permissions, while this
    ''' property reads Authentications.
    ''' </summary>
    Public ReadOnly Property AuthenticateAcknowledgeAlarm As Boolean Implements ISecurityUser.AuthenticateAcknowledgeAlarm
        Get
            Return _model.Authentications.HasFlag(SecurityAuthenticationFlags.AcknowledgeAlarm)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return $"{FullName} ({IIf(Domain = "", Environment.MachineName, Domain)}\{UserName})"
    End Function
End Class
