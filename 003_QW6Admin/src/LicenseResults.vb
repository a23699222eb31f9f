Namespace Global.Lorvilor.QualityWindow.SecurityDomain

    ''' <summary>
    ''' Results of the licence client's calls. ShowRegister gives 0 when nothing was registered, so
    ''' success is 1.
    ''' </summary>
    Public Enum lsResults
        lsrv_ok = 1
    End Enum

End Namespace

Public Module LicenseResults

    ''' <summary>
    ''' The licence client reports its errors as COM errors (vbObjectError plus the result code); the
    ''' low word is the licence result.
    ''' </summary>
    Public Function COM_to_API_License_Result(comError As Integer) As Integer
        Return comError And &HFFFF
    End Function

End Module
