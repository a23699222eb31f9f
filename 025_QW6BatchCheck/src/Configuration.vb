' The settings Form1 keeps between runs, stored as Name=Value lines in a plain file in the user's
' application data folder.
Public Class Configuration

    Public Shared ReadOnly Property Instance As New Configuration

    Private ReadOnly FileName As String = System.IO.Path.Combine(Application.UserAppDataPath, "QW6BatchCheck.cfg")

    Public Property SourcePath As String = ""

    Public Sub Load()
        If Not System.IO.File.Exists(FileName) Then Return
        For Each Line As String In System.IO.File.ReadAllLines(FileName)
            Dim Pair() As String = Line.Split(New Char() {"="c}, 2)
            CallByName(Me, Pair(0), CallType.Let, Pair(1))
        Next
    End Sub

    Public Sub Save()
        System.IO.File.WriteAllLines(FileName, {"SourcePath=" & SourcePath})
    End Sub

End Class
