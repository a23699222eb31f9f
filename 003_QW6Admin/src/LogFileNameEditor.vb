Imports System.Runtime.InteropServices

''' <summary>
''' Provides a file picker for the log file setting.
''' </summary>
<ComVisible(False)>
Public Class LogFileNameEditor
    Inherits FilterFileNameEditor

    Public Overrides Function GetDialogFilter() As String

        ' The filter is a description|pattern pair, so only *.log files are listed.
        Return "Log Files (*.log)|*.log"

   End Function
End Class
