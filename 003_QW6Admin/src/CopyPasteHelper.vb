''' <summary>
''' The variables copied in the application editor, kept in this program until the next copy, and
''' text copied to the clipboard.
''' </summary>
Public Class CopyPasteHelper

    Private Shared _Fields As List(Of FieldViewModel)

    Public Shared Function ContainsFields() As Boolean
        Return _Fields IsNot Nothing AndAlso _Fields.Count > 0
    End Function

    ''' <summary>
    ''' Clones are kept, so later edits of the copied variables do not change what is pasted.
    ''' </summary>
    Public Shared Sub SetFields(fields As IEnumerable(Of FieldViewModel))
        _Fields = fields.Select(Function(f) CType(f.Clone, FieldViewModel)).ToList
    End Sub

    ''' <summary>
    ''' Nothing when no variables were copied.
    ''' </summary>
    Public Shared Function GetFields() As IEnumerable(Of FieldViewModel)
        Return If(ContainsFields(), _Fields, Nothing)
    End Function

    Public Shared Sub SetText(text As String)
        If Not String.IsNullOrEmpty(text) Then Clipboard.SetText(text)
    End Sub

End Class
