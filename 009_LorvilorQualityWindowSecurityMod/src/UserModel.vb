Imports System
Imports PELTENOR.Shared

''' <summary>
''' Marked Serializable, so any property added must use a serializable type; field changes also
''' require updating the local database.
''' </summary>
<Serializable> _
Public Class UserModel
    Public Property UserID As Integer = -1
    Public Property UserName As String = ""
    Public Property Password As String
    Public Property PasswordSalt As String
    Public Property Domain As String = ""
    Public Property FullName As String = ""
    Public Property IsLocked As Boolean = False
    Public Property IsDisabled As Boolean = False
    Public Property Roles As SecurityRoleFlags = SecurityRoleFlags.User
    ''' <summary>
    ''' New records start with every permission but only the User role.
    ''' </summary>
    Public Property Permissions As SecurityPermissionFlags = SecurityPermissionFlags.All
    Public Property Authentications As SecurityAuthenticationFlags = SecurityAuthenticationFlags.None
    Public Property LastLoginDate As Date?
    Public Property PasswordExpiryDate As Date?
    Public Property UserData As String = ""
    Public Property Email As String
    Public Property CreatedDate As Date?
    Public Property LastModifiedDate As Date?
End Class
'IF ANY OF THE FIELDS ARE CHANGED THEN NEED TO UPDATE LOCAL DB
