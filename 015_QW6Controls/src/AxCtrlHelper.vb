' Writes and removes the registry entries that let a Windows Forms control type be hosted as an
' ActiveX control. Both public methods check the type first for null and then for being a control.
' Each finds the class under HKCR\CLSID by the type's GUID in braced form. Registration fills in
' subkeys under that existing key, and unregistration deletes the whole tree.
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Runtime.InteropServices

Class AxCtrlHelper

    ''' <summary>
    ''' These are standard OLEMISC status flags, and together they form the MiscStatus value a
    ''' container reads when activating and sizing the control.
    ''' </summary>
    Private Const OLEMISC_RECOMPOSEONRESIZE As Integer = 1
    Private Const OLEMISC_CANTLINKINSIDE As Integer = &H10
    Private Const OLEMISC_INSIDEOUT As Integer = &H80
    Private Const OLEMISC_ACTIVATEWHENVISIBLE As Integer = &H100
    Private Const OLEMISC_SETCLIENTSITEFIRST As Integer = &H20000

    ''' <summary>
    ''' HKCR\CLSID\{guid} is opened for writing, not created, so it must already exist before this
    ''' runs; each subkey below it is created or overwritten.
    ''' </summary>
    Public Shared Sub RegasmRegisterControl(ByVal t As System.Type)

        ' Insist on a type
        GuardNullType(t, "t")

        ' Insist on a control
        GuardTypeIsControl(t)

        ' Open HKCR\CLSID\{<CLSID>}
        Dim key As RegistryKey = Registry.ClassesRoot.OpenSubKey("CLSID\" & _
            t.GUID.ToString("B"), True)
        Try

            ' Get server key
            Using serverKey As RegistryKey = key.OpenSubKey("InprocServer32", True)
                ' The server key is only updated if it is present, pointing its default value at
                ' mscoree.dll in the 32-bit system folder and Codebase at the executing assembly.
                If serverKey IsNot Nothing Then
                    serverKey.SetValue(String.Empty, Environment.GetFolderPath(Environment.SpecialFolder.SystemX86) & "\mscoree.dll")
                    serverKey.SetValue("Codebase", _
                        System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
                End If
            End Using

            ' Access HKCR\CLSID\{<CLSID>}\Control
            Using controlKey As RegistryKey = _
                key.CreateSubKey("Control")
            End Using

            ' Access HKCR\CLSID\{<CLSID>}\MiscStatus
            Using miscStatusKey As RegistryKey = key.CreateSubKey("MiscStatus")
                ' OR-ing the flags gives 1 + 16 + 128 + 256 + 131072 = 131473, stored as the
                ' string "131473" rather than as a DWORD.
                Dim miscStatus = (OLEMISC_RECOMPOSEONRESIZE Or _
                                OLEMISC_CANTLINKINSIDE Or OLEMISC_INSIDEOUT Or _
                                OLEMISC_ACTIVATEWHENVISIBLE Or _
                                OLEMISC_SETCLIENTSITEFIRST)

                miscStatusKey.SetValue("", miscStatus.ToString(), _
                    Microsoft.Win32.RegistryValueKind.String)
            End Using

            ' Access HKCR\CLSID\{<CLSID>}\ToolBoxBitmap32
            Using toolBoxKey As RegistryKey = key.CreateSubKey("ToolBoxBitmap32")
                ' The value is the executing assembly's file path followed by ", 101", naming
                ' resource 101 in that file as the toolbox image.
                toolBoxKey.SetValue("", _
                    System.Reflection.Assembly.GetExecutingAssembly().Location + ", 101", _
                    Microsoft.Win32.RegistryValueKind.String)
            End Using

            ' Access HKCR\CLSID\{<CLSID>}\TypeLib
            Using typeLibKey As RegistryKey = key.CreateSubKey("TypeLib")
                ' The type library GUID and version both come from the assembly that defines t,
                ' not the executing one.
                Dim typeLibID As Guid = Marshal.GetTypeLibGuidForAssembly(t.Assembly)
                typeLibKey.SetValue("", typeLibID.ToString("B"), _
                    Microsoft.Win32.RegistryValueKind.String)
            End Using

            ' Access HKCR\CLSID\{<CLSID>}\Version
            Using versionKey As RegistryKey = key.CreateSubKey("Version")
                Dim major As Integer
                Dim minor As Integer
                Marshal.GetTypeLibVersionForAssembly(t.Assembly, _
                    major, minor)
                versionKey.SetValue("", String.Format("{0}.{1}", major, _
                    minor))
            End Using

        Finally
            If key IsNot Nothing Then
                key.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' This deletes the class key and everything registration added under it; DeleteSubKeyTree
    ''' throws if the key is absent.
    ''' </summary>
    Public Shared Sub RegasmUnregisterControl(ByVal t As Type)

        ' Insist on a type.
        GuardNullType(t, "t")

        ' Insist that the type be a control.
        GuardTypeIsControl(t)

        ' Remove the entire CLSID\{<CLSID>} key.
        Registry.ClassesRoot.DeleteSubKeyTree("CLSID\" & _
            t.GUID.ToString("B"))

    End Sub

    ''' <summary>
    ''' It throws ArgumentException naming param. It runs before GuardTypeIsControl because
    ''' IsAssignableFrom returns False for Nothing, which would report the wrong reason.
    ''' </summary>
    Private Shared Sub GuardNullType(ByVal t As Type, _
        ByVal param As String)

        If t Is Nothing Then
            Throw New ArgumentException("The CLR type " & _
                "must be specified.", param)
        End If

    End Sub

    Private Shared Sub GuardTypeIsControl(ByVal t As Type)

        If Not GetType(Control).IsAssignableFrom(t) Then
            Throw New ArgumentException("Type argument " & _
                "must be a Windows Forms control.")
        End If

    End Sub

End Class
