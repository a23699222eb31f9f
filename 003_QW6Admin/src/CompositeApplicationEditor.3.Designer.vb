Partial Class CompositeApplicationEditor
    Inherits System.Windows.Forms.UserControl

End Class
