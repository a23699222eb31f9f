''' <summary>
''' A window around the CBA file editor.
''' </summary>
Public Class CBAFileEditorDialog
    Inherits Form

    Public Sub New()
        Text = "CBA File Editor"
        Size = New Size(800, 600)
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(New CBAFileEditor With {.Dock = DockStyle.Fill})
    End Sub

End Class
