''' <summary>
''' The property grid of the editors, with SelectAll for the text of the value being edited.
''' </summary>
Public Class PropertyGridEx
    Inherits PropertyGrid

    ''' <summary>
    ''' Selects the whole text of the grid's edit box, so typing replaces the value.
    ''' </summary>
    Public Sub SelectAll()
        Dim edit = FindTextBox(Me)
        If edit IsNot Nothing Then edit.SelectAll()
    End Sub

    Private Shared Function FindTextBox(parent As Control) As TextBoxBase
        For Each child As Control In parent.Controls
            Dim found = If(TryCast(child, TextBoxBase), FindTextBox(child))
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

End Class

''' <summary>
''' Adds a Reset context menu to a property grid and can stop the mouse wheel from stepping
''' through a property's list of values.
''' </summary>
Public Class PropertyGridHelper

    Private ReadOnly _Grid As PropertyGrid
    Private ReadOnly _Menu As New ContextMenuStrip

    Public Sub New(grid As PropertyGrid)
        _Grid = grid
        _Menu.Items.Add("Reset", Nothing, Sub() _Grid.ResetSelectedProperty())
        AddHandler _Menu.Opening, Sub(s, e) e.Cancel = _Grid.SelectedGridItem?.PropertyDescriptor Is Nothing
        For Each child As Control In grid.Controls
            AddHandler child.MouseWheel, AddressOf OnMouseWheel
        Next
    End Sub

    Public Property ContextMenuEnabled As Boolean
        Get
            Return _Grid.ContextMenuStrip Is _Menu
        End Get
        Set(value As Boolean)
            _Grid.ContextMenuStrip = If(value, _Menu, Nothing)
        End Set
    End Property

    Public Property SuppressComboBoxMouseWheel As Boolean

    Private Sub OnMouseWheel(sender As Object, e As MouseEventArgs)
        Dim prop = _Grid.SelectedGridItem?.PropertyDescriptor
        Dim wheel = TryCast(e, HandledMouseEventArgs)
        If SuppressComboBoxMouseWheel AndAlso wheel IsNot Nothing AndAlso prop IsNot Nothing AndAlso prop.Converter.GetStandardValuesSupported() Then wheel.Handled = True
    End Sub

End Class
