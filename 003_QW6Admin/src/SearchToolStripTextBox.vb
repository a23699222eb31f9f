''' <summary>
''' A SearchTextBox (placeholder text and clear button) on a tool strip.
''' </summary>
Public Class SearchToolStripTextBox
    Inherits ToolStripControlHost

    Public Sub New()
        MyBase.New(New SearchTextBox())
        ' Mono's host does not pass on its text box's TextChanged, as .NET's does.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then AddHandler Control.TextChanged, Sub() OnTextChanged(EventArgs.Empty)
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
