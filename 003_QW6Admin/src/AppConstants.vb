''' <summary>
''' Constants shared by the dialogs.
''' </summary>
Public Class AppConstants
    ''' <summary>
    ''' The start folder given when opening an application: empty, so the open dialog starts in the
    ''' last or the default data folder.
    ''' </summary>
    Public Const OpenApplication As String = ""
End Class
