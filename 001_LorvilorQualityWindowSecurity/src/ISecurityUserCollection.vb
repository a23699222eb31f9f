' Lets COM clients count users and fetch one by user name.
Imports System.Runtime.InteropServices

<Guid("5750C888-697C-4235-801F-805B194A7C3D")>
<InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface ISecurityUserCollection
    ReadOnly Property Count As Integer
    Function Find(ByVal userName As String) As SecurityUser
End Interface
