Imports System.ComponentModel

''' <summary>
''' A description read from the labels resources by key, like ResDisplayNameAttribute.
''' </summary>
Public Class ResDescriptionAttribute
    Inherits DescriptionAttribute

    Private _description As String

    Sub New(description As String)
        _description = description
    End Sub

    Overrides ReadOnly Property Description As String
        Get
            Return StringResources.Instance.GetString(Me._description)
        End Get
    End Property
End Class
