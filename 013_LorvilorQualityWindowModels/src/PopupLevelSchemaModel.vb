''' <summary>
''' Holds one level entry of a popup: a level number and its value text.
''' </summary>
Public Class PopupLevelSchemaModel

    Public Property PopupLevelID As Integer

    Public Property PopupID As Integer

    Public Property Popup As PopupSchemaModel

    Public Property Level As Integer

    Public Property Value As String
End Class
