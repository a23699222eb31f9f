''' <summary>
''' Supplies the "IO Files (*.IO)" filter for the inherited file-name editor's open dialog.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class IOFileNameEditor
    Inherits FilterFileNameEditor

    Public Overrides Function GetDialogFilter() As String
        Return "IO Files (*.IO)|*.IO"
    End Function

End Class
