''' <summary>
''' Edits a data source or target: picking a protocol puts its pattern in the text to fill in.
''' </summary>
Public Class InputOutputEditorDialog
    Inherits OkCancelDialog

    Private ReadOnly _Protocols As ComboBox
    Private ReadOnly _Value As TextBox
    Private ReadOnly _Patterns As New List(Of String)

    Public Sub New()
        Text = "Input / Output"
        _Protocols = AddRow("Protocol:", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
        _Value = AddRow("Value:", New TextBox)
        AddHandler _Protocols.SelectedIndexChanged, Sub() _Value.Text = _Patterns(_Protocols.SelectedIndex)
    End Sub

    Public Sub AddProtocol(description As String, pattern As String)
        _Patterns.Add(pattern)
        _Protocols.Items.Add(description)
    End Sub

    Public Function GetEditorValue() As String
        Return _Value.Text
    End Function

End Class
