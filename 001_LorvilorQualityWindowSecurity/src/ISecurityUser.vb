' Describes one user to COM clients as read-only facts: identity, lock state, role checks, Allow
' permissions, Authenticate settings, and dates rendered as text. The Allow and Authenticate
' properties come in parallel sets over the same actions. In SecurityUser they are answered from
' separate flag sets, so the two never have to agree.
Imports System.Runtime.InteropServices

<Guid("AF830AE7-CD84-4239-9863-B002DF9A0FB8")>
<InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface ISecurityUser
    <DispId(1)> ReadOnly Property UserName As String
    <DispId(2)> ReadOnly Property Domain As String
    <DispId(3)> ReadOnly Property FullName As String
    <DispId(4)> ReadOnly Property IsLocked As Boolean
    <DispId(5)> ReadOnly Property IsAdmin As Boolean
    <DispId(6)> ReadOnly Property IsSecurityAdmin As Boolean
    <DispId(7)> ReadOnly Property IsAppManager As Boolean
    <DispId(8)> ReadOnly Property IsConfigurationManager As Boolean
    <DispId(9)> ReadOnly Property IsToolsAndUtilitiesManager As Boolean
    <DispId(10)> ReadOnly Property IsSpecManager As Boolean
    <DispId(11)> ReadOnly Property AllowRead As Boolean
    <DispId(12)> ReadOnly Property AllowAdd As Boolean
    <DispId(13)> ReadOnly Property AllowEdit As Boolean
    <DispId(14)> ReadOnly Property AllowInsert As Boolean
    <DispId(15)> ReadOnly Property AllowCopy As Boolean
    <DispId(16)> ReadOnly Property AllowDelete As Boolean
    <DispId(17)> ReadOnly Property AllowViews As Boolean
    <DispId(18)> ReadOnly Property AllowSignature As Boolean
    <DispId(19)> ReadOnly Property AllowPreviousValue As Boolean
    ''' <summary>
    ''' IsRecovery is not read from the stored user; in SecurityUser it is fixed by the constructor
    ''' that created the object.
    ''' </summary>
    <DispId(20)> ReadOnly Property IsRecovery As Boolean
    <DispId(21)> ReadOnly Property AuthenticateRead As Boolean
    <DispId(22)> ReadOnly Property AuthenticateAdd As Boolean
    <DispId(23)> ReadOnly Property AuthenticateEdit As Boolean
    <DispId(24)> ReadOnly Property AuthenticateInsert As Boolean
    <DispId(25)> ReadOnly Property AuthenticateCopy As Boolean
    <DispId(26)> ReadOnly Property AuthenticateDelete As Boolean
    <DispId(27)> ReadOnly Property AuthenticateViews As Boolean
    ''' <summary>
    ''' Dates cross COM as strings, and in SecurityUser an absent date comes back as an empty
    ''' string.
    ''' </summary>
    <DispId(28)> ReadOnly Property LastLoginDate As String
    <DispId(29)> ReadOnly Property PasswordExpiryDate As String
    <DispId(30)> ReadOnly Property UserData As String
    ''' <summary>
    ''' DispIds 31 to 33 sit after IDs 1 to 30; inserting members earlier would shift the vtable
    ''' slots that dual-interface clients bind to.
    ''' </summary>
    <DispId(31)> ReadOnly Property AllowOverrideProtectedFields As Boolean
    <DispId(32)> ReadOnly Property AllowAcknowledgeAlarm As Boolean
    <DispId(33)> ReadOnly Property AuthenticateAcknowledgeAlarm As Boolean

End Interface
