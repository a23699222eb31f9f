' Exposes credential checks to COM clients as a dual interface, so callers can bind either through
' the vtable or by dispatch ID. There are plain, source-tagged and application-info variants for
' ordinary and admin users, and each returns only a Boolean. Mode, LastError and LastErrorMessage
' are separate read-only properties.
Imports System.Runtime.InteropServices
<Guid("52F8E6CD-1D12-4275-8DCF-F260A2B5F096")>
<InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface ISecurityAuthenticator
    ''' <summary>
    ''' COM clients bind to the dispatch IDs and the declaration order, so new members belong at the
    ''' end with fresh IDs; note that IDs 8 and 9 put the admin variant first.
    ''' </summary>
    <DispId(1)> Function AuthenticateUser(ByVal username As String, ByVal password As String) As Boolean
    <DispId(2)> Function AuthenticateAdminUser(ByVal username As String, ByVal password As String) As Boolean
    <DispId(3)> ReadOnly Property Mode As String
    <DispId(4)> ReadOnly Property LastError As Integer
    <DispId(5)> ReadOnly Property LastErrorMessage As String
    <DispId(6)> Function AuthenticateUserWithSource(ByVal username As String, ByVal password As String, ByVal source As String) As Boolean
    <DispId(7)> Function AuthenticateAdminUserWithSource(ByVal username As String, ByVal password As String, ByVal source As String) As Boolean
    <DispId(8)> Function AuthenticateAdminWithApplicationInfo(ByVal username As String, ByVal password As String, ByVal applicationPath As String, ByVal authInfo As String, ByVal source As String) As Boolean
    <DispId(9)> Function AuthenticateUserWithApplicationInfo(ByVal username As String, ByVal password As String, ByVal applicationPath As String, ByVal authInfo As String, ByVal source As String) As Boolean

End Interface
