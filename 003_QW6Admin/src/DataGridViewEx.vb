' Grid helpers: a toolstrip renderer that paints its own border, an insertion mark that draws a
' two-pixel line above or below one DataGridViewEx row, and per-row data that holds tree settings
' and a tag. The mark is drawn straight onto the grid surface after a full refresh. It is redrawn
' only when Index or AppearsAfterItem changes, and the grid's next ordinary repaint removes it.
' Row data asks its grid to invalidate the row when a tree setting changes.
Imports System.Drawing
Imports System.Windows.Forms

Public Class CustomToolstripRenderer
    Inherits ToolStripProfessionalRenderer

    Protected Overrides Sub OnRenderToolStripBorder(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
        ' Outlines a fixed band 28 pixels high across the toolstrip's full width in the control
        ' color, in place of the professional renderer's border.
        Dim rect As New Rectangle(0, 0, e.ToolStrip.Width, 28)
        e.Graphics.DrawRectangle(SystemPens.Control, rect)

    End Sub
End Class

Public Class DataGridViewExInsertionMark

    Friend Sub New(dataGridViewEx As DataGridViewEx)
        Me._dataGridViewEx = dataGridViewEx
        Me._dataGridViewEx.DoubleBuffer(True)

    End Sub

    Public Property AppearsAfterItem() As Boolean
        Get
            Return _appearsAfterItem
        End Get
        Set(ByVal value As Boolean)
            ' Redraws only on an actual change and only once the grid has a window handle, so
            ' setting it before the grid is shown draws nothing.
            If Me._appearsAfterItem <> value Then
                Me._appearsAfterItem = value
                If Me._dataGridViewEx.IsHandleCreated Then
                    Me.UpdateDataGridView()
                End If
            End If
        End Set
    End Property

    Private _appearsAfterItem As Boolean

    Public Property Color() As Color
        Get
            Return Me._color
        End Get
        Set(ByVal value As Color)
            ' Changing the color does not redraw; the new color applies the next time Index or
            ' AppearsAfterItem changes.
            Me._color = value
        End Set
    End Property

    Private _color As Color = System.Drawing.Color.Black
    Public Property Index() As Integer
        Get
            Return Me._index
        End Get
        Set(ByVal value As Integer)
            If Me._index <> value Then
                Me._index = value
                If Me._dataGridViewEx.IsHandleCreated Then
                    Me.UpdateDataGridView()
                End If
            End If
        End Set
    End Property

    Private _index As Integer

    Public ReadOnly Property Bounds() As Rectangle
        Get
            Return _Bounds
        End Get
    End Property

    Public Function NearestIndex(pt As Point) As Integer
        Dim retIndex As Integer = -1

        ' Returns the row under the point only when the point hits a data cell; a point over a
        ' column header or over the empty area below the rows gives -1.
        retIndex = Me._dataGridViewEx.HitTest(pt.X, pt.Y).RowIndex
        If Me._dataGridViewEx.HitTest(pt.X, pt.Y).Type <> DataGridViewHitTestType.Cell Then
            retIndex = -1
        End If

        Return retIndex
    End Function


    Private _Bounds As Rectangle
    Private _dataGridViewEx As DataGridViewEx

    Private Sub UpdateDataGridView()
        Dim rct As Rectangle
        ' Refresh repaints the grid first and erases any mark drawn earlier, so an Index of -1 or
        ' one past the last row just clears the mark.
        Me._dataGridViewEx.Refresh()
        Using g = Me._dataGridViewEx.CreateGraphics()
            If Me._index > -1 AndAlso Me._index < Me._dataGridViewEx.Rows.Count Then
                rct = Me._dataGridViewEx.GetRowDisplayRectangle(Me._index, False)
                Using p = New Pen(Me._color, 2)
                    ' After-item marks go on the row's bottom edge and others on its top edge, so
                    ' "after row 3" and "before row 4" land on nearly the same line.
                    If Me._appearsAfterItem Then
                        g.DrawLine(p, rct.Left, rct.Bottom, rct.Right, rct.Bottom)
                    Else
                        g.DrawLine(p, rct.Left, rct.Top, rct.Right, rct.Top)
                    End If
                End Using
            End If
        End Using
    End Sub
End Class

Public Class DataGridViewExRowData
    Friend Sub New(grid As DataGridViewEx, rowIndex As Integer)
        Me._grid = grid
        Me._rowIndex = rowIndex
        Me._treeButtonVisible = False
        Me._treeLevel = 0
        Me._tag = Nothing
    End Sub

    Public ReadOnly Property RowIndex() As Integer
        Get
            Return Me._rowIndex
        End Get
    End Property

    Private _treeButtonVisible As Boolean
    Public Property TreeButtonVisible() As Boolean
        Get
            Return Me._treeButtonVisible
        End Get
        Set(ByVal value As Boolean)
            ' Tree settings invalidate the row only when the value changes and a grid is attached,
            ' so only that row is repainted.
            If Me._treeButtonVisible <> value Then
                Me._treeButtonVisible = value
                Me.UpdateGrid()
            End If
        End Set
    End Property

    Private _treeLevel As Integer
    Public Property TreeLevel() As Integer
        Get
            Return Me._treeLevel
        End Get
        Set(ByVal value As Integer)
            If Me._treeLevel <> value Then
                Me._treeLevel = value
                Me.UpdateGrid()
            End If
        End Set
    End Property

    Private _tag As Object
    Public Property Tag() As Object
        Get
            Return Me._tag
        End Get
        Set(ByVal value As Object)
            ' Tag changes do not invalidate the row.
            If Not Object.Equals(Me._tag, value) Then
                Me._tag = value
            End If
        End Set
    End Property

    Private _grid As DataGridViewEx

    Friend Property Grid() As DataGridViewEx
        Get
            Return Me._grid
        End Get
        Set(ByVal value As DataGridViewEx)
            Me._grid = value
        End Set
    End Property

    Private Sub UpdateGrid()
        If Not (Me._grid Is Nothing) Then
            Me._grid.InvalidateRow(Me._rowIndex)
        End If
    End Sub

    ''' <summary>
    ''' A Friend field, so code in the same assembly can change the index that RowIndex reports and
    ''' that UpdateGrid invalidates.
    ''' </summary>
    Friend _rowIndex As Integer

End Class
