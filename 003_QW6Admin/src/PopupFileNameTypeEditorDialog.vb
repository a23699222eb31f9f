''' <summary>
''' Picks a popup file (.QPT).
''' </summary>
Public Class PopupFileNameTypeEditorDialog
    Inherits OkCancelDialog

    Private ReadOnly _FileName As TextBox

    Public Sub New()
        Text = "Popup File"
        ' The "..." button opens the popup file picker in the folder of the current text, and a
        ' non-empty pick replaces the text.
        _FileName = AddRow("Popup file:", New TextBox, Function() Utils.GetPopupFileName(Me, Utils.GetPathPart(SelectedFileName)))
    End Sub

    Public Property SelectedFileName As String
        Get
            Return _FileName.Text
        End Get
        Set(value As String)
            _FileName.Text = value
        End Set
    End Property

End Class
