''' <summary>
''' A grid combo-box column that lists every ReportType member. Each entry pairs the member's name,
''' which the cell shows, with its integer value, which the cell stores.
''' </summary>
Public Class DataGridViewEnumComboBoxColumn
    Inherits DataGridViewComboBoxColumn
    Private _Values As New List(Of Object)

    Public Sub New()
        Dim intValue As Integer
        For Each s As String In [Enum].GetNames(GetType(Lorvilor.QualityWindow.Models.Constants.ReportType))
            intValue = [Enum].Parse(GetType(Lorvilor.QualityWindow.Models.Constants.ReportType), s)
            _Values.Add(New With {.Name = s, .Value = intValue})
        Next
        Me.DataSource = _Values
        Me.DisplayMember = "Name"
        Me.ValueMember = "Value"
    End Sub

End Class
