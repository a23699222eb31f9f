''' <summary>
''' Plain data record for one item in a directory, tied to its parent through DirectoryID, with no
''' behavior.
''' </summary>
Public Class DirectoryItemModel
    Public Property DirectoryItemID As Integer
    Public Property DirectoryID As Integer
    Public Property Caption As String
    Public Property FormType As Integer
    Public Property MenuOrder As Integer
    Public Property OpenForm As Boolean
    Public Property Active As Boolean
End Class
