''' <summary>
''' A SearchTextBox (placeholder text and clear button) on a tool strip.
''' </summary>
Public Class SearchToolStripTextBox
    Inherits ToolStripControlHost

    Public Sub New()
        MyBase.New(New SearchTextBox())
    End Sub

    Public Sub New(container As IContainer)
        Me.New()
        container.Add(Me)
    End Sub

    Public Property PlaceHolderText As String
        Get
            Return CType(Control, SearchTextBox).PlaceholderText
        End Get
        Set(value As String)
            CType(Control, SearchTextBox).PlaceholderText = value
        End Set
    End Property

End Class
