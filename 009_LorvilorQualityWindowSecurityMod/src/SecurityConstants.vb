''' <summary>
''' Holds shared constants; its one constant names the ACE OLE DB 16.0 provider.
''' </summary>
Public Class SecurityConstants

#Region " Public Constants "
    Public Const ACE_OLEDB_VERSION As String = "Microsoft.ACE.OLEDB.16.0"
#End Region

End Class
