''' <summary>
''' Binds an UndoEngine to a grid through DataBind; OnLoad hides row headers and turns off automatic
''' column generation.
''' </summary>
Public Class UndoStackDialog

  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    MyBase.OnLoad(e)

    UndoStackDataGridView.RowHeadersVisible = False
    UndoStackDataGridView.AutoGenerateColumns = False

  End Sub
  Public Sub DataBind(ByVal data As UndoEngine)
    UndoStackDataGridView.DataSource = data
  End Sub

End Class
