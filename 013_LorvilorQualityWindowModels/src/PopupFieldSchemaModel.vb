''' <summary>
''' Describes one column of a popup, linked back by PopupID and Popup, with a text Type.
''' </summary>
Public Class PopupFieldSchemaModel

    Public Property PopupFieldID As Integer

    Public Property PopupID As Integer

    Public Property Popup As PopupSchemaModel

    Public Property Name As String

    Public Property DisplayName As String

    Public Property Length As Integer

    Public Property Type As String
End Class
