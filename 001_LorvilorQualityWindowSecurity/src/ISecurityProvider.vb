' Defines the COM-visible security service. It holds session settings such as authentication mode
' and startup authentication, and offers modal dialogs that take a parent window handle. It also
' covers credential and password checks, user lookups, and yes/no queries about which roles have
' users or which a named user holds. Dialogs return an ISecurityUser or a Boolean, and error
' details are exposed separately through LastErrorCode and LastErrorCodeMessage. Because the
' interface is dual, clients bind both by dispatch ID and by vtable order.
Imports PELTENOR.Shared
Imports System.Runtime.InteropServices

<Guid("5830E02C-E0A1-4E8C-A606-69E5EB4F7BC8")>
<InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface ISecurityProvider
    <DispId(1)> ReadOnly Property LastErrorCode As Integer
    <DispId(2)> ReadOnly Property LastErrorCodeMessage As String

    ''' <summary>
    ''' The mode enum comes from the PELTENOR.Shared import, so COM clients see it through its
    ''' underlying integer values.
    ''' </summary>
    <DispId(3)> Property AuthenticationMode As SecurityAuthenticationModeConstants
    <DispId(4)> Property AuthenticateOnStartup As Boolean
    <DispId(5)> Property AllowPreviousValue As Boolean
    ''' <summary>
    ''' Parameters declared without ByVal, such as dialogPrompt, are still passed by value, because
    ''' that is the Visual Basic default.
    ''' </summary>
    <DispId(6)> Function ShowRecoveryDialog(ByVal hWnd As IntPtr, ByVal dialogCaption As String, dialogPrompt As String) As ISecurityUser
    <DispId(7)> Function ShowAuthDialog(ByVal hWnd As IntPtr, ByVal dialogCaption As String, dialogPrompt As String) As ISecurityUser
    <DispId(8)> Function ShowChangePasswordDialog(ByVal hWnd As IntPtr, ByVal username As String) As Boolean
    <DispId(9)> Function ShowUserProfileDialog(ByVal hWnd As IntPtr, ByVal username As String) As Boolean
    <DispId(10)> Function AuthenticateUser(ByVal username As String, password As String) As Boolean
    <DispId(11)> Function ChangePassword(ByVal username As String, ByVal oldpassword As String, ByVal newpassword As String) As Boolean
    <DispId(12)> Function GetUserByName(ByVal username As String) As ISecurityUser
    ''' <summary>
    ''' These collection lookups return the concrete SecurityUserCollection class rather than an
    ''' interface.
    ''' </summary>
    <DispId(13)> Function GetAdminUsers() As SecurityUserCollection
    <DispId(14)> Function GetSecurityAdminUsers() As SecurityUserCollection
    <DispId(15)> Function HasUsers() As Boolean
    <DispId(16)> Function HasAdminUsers() As Boolean
    <DispId(17)> Function HasSecurityUsers() As Boolean
    <DispId(18)> Function HasAppManagerUsers() As Boolean
    <DispId(19)> Function HasConfigurationManagerUsers() As Boolean
    <DispId(20)> Function HasToolsAndUtilitiesManagerUsers() As Boolean
    <DispId(21)> Function HasReportManagerUsers() As Boolean
    <DispId(22)> Function HasSpecManagerUsers() As Boolean
    <DispId(23)> Function IsValidUserName(ByVal username As String) As Boolean
    <DispId(24)> Function IsAdminUser(ByVal username As String) As Boolean
    <DispId(25)> Function IsSecurityUser(ByVal username As String) As Boolean
    <DispId(26)> Function IsAppManagerUser(ByVal username As String) As Boolean
    <DispId(27)> Function IsUserLocked(ByVal username As String) As Boolean
    <DispId(28)> Function IsUserDisabled(ByVal username As String) As Boolean
    <DispId(29)> Function CheckTemplateSecurityForUser(ByVal userName As String, ByVal tRestrictions As String, ByVal uPermission As String) As Boolean
    <DispId(30)> Function ValidateConnection() As String
    <DispId(31)> Property AllowAdminOverrideProtectedFields As Boolean

    ''' <summary>
    ''' Members from DispId 32 on extend earlier calls with a source tag and application info. They
    ''' sit after DispId 31, so existing IDs and vtable slots stay unchanged.
    ''' </summary>
    <DispId(32)> Function ShowAuthDialogWithSource(ByVal hWnd As IntPtr, ByVal dialogCaption As String, dialogPrompt As String, source As String) As ISecurityUser
    <DispId(33)> Function AuthenticateUserWithSource(ByVal username As String, password As String, source As String) As Boolean
    <DispId(34)> Function ShowAuthDialogWithApplicationInfo(ByVal hWnd As IntPtr, ByVal dialogCaption As String, dialogPrompt As String, applicationPath As String, authInfo As String, source As String) As ISecurityUser
    <DispId(35)> Function AuthenticateUserWithApplicationInfo(ByVal username As String, password As String, applicationPath As String, authInfo As String, source As String) As Boolean

End Interface
