Imports Lorvilor.QualityWindow.Models

''' <summary>
''' A popup file as a variable shows it: its levels and its fields.
''' </summary>
Public Class PopupViewModel

    Private ReadOnly _Model As PopupSchemaModel

    Public Sub New(model As PopupSchemaModel)
        _Model = model
    End Sub

    ''' <summary>
    ''' The question asked at each level, in level order: the level's Value text.
    ''' </summary>
    Public ReadOnly Property PopupLevels As IEnumerable(Of Object)
        Get
            Return _Model.Levels.OrderBy(Function(l) l.Level).Select(Function(l) New With {.Question = l.Value})
        End Get
    End Property

    Public ReadOnly Property PopupFields As ICollection(Of PopupFieldSchemaModel)
        Get
            Return _Model.Fields
        End Get
    End Property

End Class
