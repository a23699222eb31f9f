''' <summary>
''' Adds three integer settings to the inherited field schema; each defaults to 0.
''' </summary>
Public Class ViewFieldSchemaModel
    Inherits FieldSchemaModel

    Public Property RawField As Integer

    Public Property PivotField As Integer

    Public Property Statistic As Integer

    ''' <summary>
    ''' The label of the output field in the view: its name.
    ''' </summary>
    Public ReadOnly Property LabelText As String
        Get
            Return Name
        End Get
    End Property
End Class
