' Draws its own tabs and can close them. OnPaint draws every unselected tab first, as hovered or
' plain, then the selected page's border and its tab last, so the selected tab is drawn over its
' neighbours. Each tab goes through OnDrawItem to DrawTab, which fills a vertical gradient from
' one of three style properties, draws the caption and, where allowed, a close image. Moving the
' mouse keeps a hot index so that only the tab entered and the tab left are repainted. A mouse up
' inside a close rectangle runs CloseTab, which raises a cancellable TabClosing, removes the page,
' raises TabClosed and selects a neighbouring page.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class TabControlEx
    Inherits TabControl
#Region "Constant"
    Private Const TCM_FIRST As Integer = &H1300
    Private Const TCM_DELETEITEM As Integer = TCM_FIRST + &H8
#End Region

#Region "Fields"
    ''' <summary>
    ''' Shared by every caption DrawTab draws: one line, vertically centred, left-aligned in the
    ''' text rectangle.
    ''' </summary>
    Private _stringFormat As StringFormat
    Private _TabStyle As GradientRenderStyle
    Private _TabHoverStyle As GradientRenderStyle
    Private _TabSelectedStyle As GradientRenderStyle
    ''' <summary>
    ''' Index of the tab last seen under the pointer, or -1 after the pointer leaves; it starts at 0
    ''' because the constructor does not set it.
    ''' </summary>
    Private _lastHotIndex As Integer
    Friend WithEvents ToolTip1 As ToolTip
    Private components As IContainer
#End Region

#Region "Properties"
    ''' <summary>
    ''' UserPaint makes the control call OnPaint for the whole strip, and AllPaintingInWmPaint with
    ''' OptimizedDoubleBuffer draws it off-screen in one pass to cut flicker.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)

        Me.SetStyle(ControlStyles.UserPaint, True)
        _stringFormat = New StringFormat(StringFormatFlags.DisplayFormatControl Or StringFormatFlags.NoWrap)
        _stringFormat.LineAlignment = StringAlignment.Center
        _stringFormat.Alignment = StringAlignment.Near
        _TabStyle = GradientRenderStyle.DefaultStyle
        _TabHoverStyle = GradientRenderStyle.HoverStyle
        _TabSelectedStyle = GradientRenderStyle.SelectedStyle
        ' Close buttons start hidden, so no page shows one until EnableCloseButton is set.
        _EnableCloseButton = False
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        MyBase.OnPaintBackground(pevent)
    End Sub

    ''' <summary>
    ''' With the default DrawMode each tab is drawn here by DrawTab; in the owner-draw modes the
    ''' base raises DrawItem so outside handlers draw it instead.
    ''' </summary>
    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)

        If Me.DrawMode = TabDrawMode.Normal Then
            DrawTab(e.Graphics, e.Index, e.State)
        Else
            MyBase.OnDrawItem(e)
        End If
    End Sub

    Protected Overrides Sub OnSelecting(ByVal e As TabControlCancelEventArgs)
        ' Disabled pages cannot be selected, and the Selecting event is not raised for them. Mono disables the
        ' whole window while a dialog is modal (.NET only its native window), so only a page disabled in an
        ' enabled tab control counts; otherwise the tab of an application loaded by a dialog is not selected.
        e.Cancel = Not e.TabPage.Enabled AndAlso Me.Enabled
        If Not e.Cancel Then
            MyBase.OnSelecting(e)
        End If
    End Sub

    Private _EnableTabReOrder As Boolean
    Private _EnableCloseButton As Boolean

#End Region

#Region "Private methods"
    ''' <summary>
    ''' Hover is tested per tab against the current cursor through IsHot, not against _lastHotIndex,
    ''' so a repaint always matches where the pointer is.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        For i As Integer = 0 To TabCount - 1
            If Not i = SelectedIndex Then
                If IsHot(i) Then
                    OnDrawItem(New DrawItemEventArgs(e.Graphics, Me.Font, GetTabRect(i), i, DrawItemState.HotLight))
                Else
                    OnDrawItem(New DrawItemEventArgs(e.Graphics, Me.Font, GetTabRect(i), i, DrawItemState.Default))
                End If
            End If
        Next

        ' Skipped when there are no pages; the pane border is drawn before the selected tab so the
        ' tab's fill covers the border where they meet.
        If Not SelectedTab Is Nothing Then
            Me.DrawTabPane(e.Graphics, Me.SelectedIndex)
            OnDrawItem(New DrawItemEventArgs(e.Graphics, Me.Font, GetTabRect(SelectedIndex), SelectedIndex, DrawItemState.Selected))
        End If
    End Sub

    ''' <summary>
    ''' Hover is tracked only while no button is held. The tab under the pointer is invalidated on
    ''' every move, and SetHotIndex invalidates the tab just left.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.None Then
            Dim index As Integer = GetMouseTab(e.X, e.Y)
            SetHotIndex(index)
            If index <> -1 Then
                Me.Invalidate(GetTabRect(index))
            End If
        End If
        MyBase.OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Passing -1 repaints the last hot tab in its plain look and marks that no tab is hot.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        SetHotIndex(-1)
        MyBase.OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' Repaints the tab the pointer has left, so it loses its hover look, and remembers the new one.
    ''' </summary>
    Private Sub SetHotIndex(ByVal index As Integer)
        ' The TabCount check skips an index that no longer exists, for example after the last tab
        ' was closed while hovered.
        If index <> _lastHotIndex AndAlso _lastHotIndex <> -1 AndAlso _lastHotIndex < TabCount Then
            Me.Invalidate(GetTabRect(_lastHotIndex))
        End If
        _lastHotIndex = index
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' A close happens only when the button is released inside the close rectangle of the tab under
    ''' the pointer; clicks elsewhere on a tab keep the base behaviour.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' In the designer, tabs are never closed by clicking.
        If Not Me.DesignMode Then
            Dim closeRect As Rectangle
            Dim index As Integer = GetMouseTab(e.X, e.Y)
            If index <> -1 AndAlso TabHasCloseButton(index) Then
                closeRect = GetCloseButtonRect(index)
                If closeRect.Contains(e.Location) Then
                    CloseTab(index)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every state draws the same border on the left, top and right, leaving the bottom open toward
    ''' the pane; only the gradient and the close button differ.
    ''' </summary>
    Private Sub DrawTab(ByVal g As Graphics, ByVal index As Integer, ByVal state As DrawItemState)
        Dim tabBounds As Rectangle = GetTabRect(index)
        ' One pixel taller than the tab bounds, so the fill reaches down over the edge shared with
        ' the pane.
        Dim tabRect As New Rectangle(tabBounds.Left, tabBounds.Top, tabBounds.Width, tabBounds.Height + 1)
        ' The caption is inset 4 px on each side; an 80 px tab gets a 72 px text area.
        Dim textRect As New Rectangle(tabRect.Left + 4, tabRect.Top, tabRect.Width - 8, tabRect.Height)
        Dim closeRect As Rectangle = Rectangle.Empty

        ' Zero-sized tabs are not drawn, because a gradient brush cannot be built from an empty
        ' rectangle.
        If Not (tabRect.Width = 0 Or tabRect.Height = 0) Then
            ' Captions of disabled pages are drawn in grey.
            Dim tabText As Brush = If(TabPages(index).Enabled, Brushes.Black, Brushes.Gray)

            ' A hovered tab shows its close button in the hot look only while the cursor,
            ' converted to client coordinates, is inside that button.
            If (state = DrawItemState.HotLight) Then
                Using b As LinearGradientBrush = New LinearGradientBrush(tabRect, TabHoverStyle.GradientBegin, TabHoverStyle.GradientEnd, LinearGradientMode.Vertical)
                    g.FillRectangle(b, tabRect)
                End Using

                g.DrawLine(SystemPens.ControlDark, tabRect.Left, tabRect.Top, tabRect.Left, tabRect.Bottom)
                g.DrawLine(SystemPens.ControlDark, tabRect.Left, tabRect.Top, tabRect.Right, tabRect.Top)
                g.DrawLine(SystemPens.ControlDark, tabRect.Right, tabRect.Top, tabRect.Right, tabRect.Bottom)

                g.DrawString(Me.TabPages(index).Text, TabPages(index).Font, tabText, textRect, _stringFormat)
                If TabHasCloseButton(index) Then
                    closeRect = GetCloseButtonRect(index)
                    If closeRect.Contains(Me.PointToClient(Control.MousePosition)) Then
                        DrawTabCloseButton(g, index, DrawItemState.HotLight)
                    Else
                        DrawTabCloseButton(g, index, DrawItemState.Default)
                    End If
                End If
            ElseIf (state = DrawItemState.Selected) Then
                ' The selected tab grows by 1 px at the top and bottom, standing out from its
                ' neighbours.
                tabRect.Inflate(0, 1)
                Using b As LinearGradientBrush = New LinearGradientBrush(tabRect, TabSelectedStyle.GradientBegin, TabSelectedStyle.GradientEnd, LinearGradientMode.Vertical)
                    g.FillRectangle(b, tabRect)
                End Using

                g.DrawLine(SystemPens.ControlDark, tabRect.Left, tabRect.Top, tabRect.Left, tabRect.Bottom)
                g.DrawLine(SystemPens.ControlDark, tabRect.Left, tabRect.Top, tabRect.Right, tabRect.Top)
                g.DrawLine(SystemPens.ControlDark, tabRect.Right, tabRect.Top, tabRect.Right, tabRect.Bottom)

                g.DrawString(TabPages(index).Text, Me.TabPages(index).Font, tabText, textRect, _stringFormat)
                If TabHasCloseButton(index) Then
                    closeRect = GetCloseButtonRect(index)
                    If closeRect.Contains(Me.PointToClient(Control.MousePosition)) Then
                        DrawTabCloseButton(g, index, DrawItemState.HotLight)
                    Else
                        DrawTabCloseButton(g, index, DrawItemState.Selected)
                    End If
                End If
            Else
                ' Plain tabs draw no close button, so close buttons appear only on the hovered and
                ' the selected tab.
                Using b As LinearGradientBrush = New LinearGradientBrush(tabRect, TabStyle.GradientBegin, TabStyle.GradientEnd, LinearGradientMode.Vertical)
                    g.FillRectangle(b, tabRect)
                End Using

                g.DrawLine(SystemPens.ControlDark, tabRect.Left, tabRect.Top, tabRect.Left, tabRect.Bottom)
                g.DrawLine(SystemPens.ControlDark, tabRect.Left, tabRect.Top, tabRect.Right, tabRect.Top)
                g.DrawLine(SystemPens.ControlDark, tabRect.Right, tabRect.Top, tabRect.Right, tabRect.Bottom)

                g.DrawString(TabPages(index).Text, TabPages(index).Font, tabText, textRect, _stringFormat)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Frames the selected page, starting 2 px left of and 1 px above its bounds.
    ''' </summary>
    Private Sub DrawTabPane(ByVal g As Graphics, ByVal index As Integer)
        Dim pageRect As Rectangle = TabPages(index).Bounds
        g.DrawRectangle(SystemPens.ButtonShadow, Rectangle.FromLTRB(pageRect.Left - 2, pageRect.Top - 1, pageRect.Right, pageRect.Bottom))
    End Sub

    ''' <summary>
    ''' The Default and Selected states draw the same normal image; HotLight adds a filled, bordered
    ''' background under the hot image; any other state draws nothing.
    ''' </summary>
    Private Sub DrawTabCloseButton(ByVal g As Graphics, ByVal index As Integer, ByVal state As DrawItemState)
        Dim closeButtonRect As Rectangle = GetCloseButtonRect(index)

        g.SmoothingMode = SmoothingMode.AntiAlias
        If state = DrawItemState.Default Then
            g.DrawImage(My.Resources.CloseNormal16x16, closeButtonRect)

        ElseIf state = DrawItemState.Selected Then
            g.DrawImage(My.Resources.CloseNormal16x16, closeButtonRect)

        ElseIf state = DrawItemState.HotLight Then
            g.FillRectangle(SystemBrushes.Info, closeButtonRect)
            g.DrawRectangle(SystemPens.ActiveBorder, closeButtonRect)
            g.DrawImage(My.Resources.CloseHot16x16, closeButtonRect)
        End If
    End Sub

    ''' <summary>
    ''' Worked example: a tab with Top 2, Bottom 22 and Right 180 (height 20) gives left 180 - 16 =
    ''' 164, top 4, right 178 and bottom 20, a 14 by 16 box at the right end. Tabs without a close
    ''' button get Rectangle.Empty.
    ''' </summary>
    Private Function GetCloseButtonRect(ByVal index As Integer) As Rectangle
        If TabHasCloseButton(index) Then
            Dim tabBounds As Rectangle = GetTabRect(index)
            Return Rectangle.FromLTRB(tabBounds.Right - (tabBounds.Height - 4), tabBounds.Top + 2, tabBounds.Right - 2, tabBounds.Bottom - 2)
        End If
        Return Rectangle.Empty
    End Function

    ''' <summary>
    ''' Returns the first tab whose rectangle contains the point, or -1 when the point is outside
    ''' every tab, for example over the page area.
    ''' </summary>
    Private Function GetMouseTab(ByVal x As Integer, ByVal y As Integer) As Integer
        For i As Integer = 0 To TabCount - 1
            Dim r As Rectangle = GetTabRect(i)
            If r.Contains(x, y) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Both the EnableCloseButton switch and the page's type must allow it; index must be a valid
    ''' page index.
    ''' </summary>
    Private Function TabHasCloseButton(ByVal index As Integer) As Boolean
        If EnableCloseButton Then
            Return TypeOf TabPages(index) Is ApplicationTabView
        Else
            Return False
        End If
    End Function

#End Region

#Region "Manage actions of Close button"
    Public Delegate Sub TabClosedEventHandler(ByVal sender As Object, ByVal e As TabClosedEventArgs)
    Public Delegate Sub TabClosingEventHandler(ByVal sender As Object, ByVal e As TabClosingEventArgs)

    Public Event TabClosing As TabClosingEventHandler
    Public Event TabClosed As TabClosedEventHandler

    ''' <summary>
    ''' Order matters: TabClosing can veto before anything changes, and TabClosed receives the
    ''' removed page and its old index. index must be a valid page index.
    ''' </summary>
    Public Sub CloseTab(ByVal index As Integer)
        If FireTabClosing(index) Then Exit Sub

        Dim page As TabPage = TabPages(index)
        ' The active control leaves the page first: Mono, moving it on removal, reads the removed index.
        Dim container = TryCast(GetContainerControl(), ContainerControl)
        If container IsNot Nothing AndAlso page.Contains(container.ActiveControl) Then container.ActiveControl = Me
        TabPages.Remove(page)
        FireTabClosed(index, page)

        ' Worked example: with three tabs, closing index 2 leaves two, so the last, TabPages(1),
        ' is selected; closing index 0 selects the new TabPages(0), formerly the second tab.
        ' Nothing is selected when no tabs remain.
        If index < TabCount Then
            SelectedTab = TabPages(index)
        ElseIf TabCount > 0 Then
            SelectedTab = TabPages(TabCount - 1)
        End If
    End Sub

    ''' <summary>
    ''' A page not in this control gives IndexOf -1 and is ignored.
    ''' </summary>
    Public Sub CloseTab(ByVal item As TabPage)
        Dim index As Integer = TabPages.IndexOf(item)
        If index >= 0 Then CloseTab(index)
    End Sub

    ''' <summary>
    ''' Returns True when a handler cancelled, which makes CloseTab return without removing the
    ''' page.
    ''' </summary>
    Private Function FireTabClosing(ByVal index As Integer) As Boolean
        Dim e As New TabClosingEventArgs(index, TabPages(index))
        OnTabClosing(e)
        Return e.Cancel
    End Function

    Private Sub FireTabClosed(ByVal index As Integer, ByVal page As TabPage)
        Dim e As New TabClosedEventArgs(index, page)
        OnTabClosed(e)
    End Sub

#End Region

#Region "Manage Style information"

    Private Function IsSelected(ByVal index As Integer) As Boolean

        Return SelectedIndex = index
    End Function

    ''' <summary>
    ''' Converts the screen position of the cursor into client coordinates before testing it against
    ''' the tab rectangle.
    ''' </summary>
    Private Function IsHot(ByVal index As Integer) As Boolean

        Dim mLoc As Point = Me.PointToClient(MousePosition)
        Return (Me.GetTabRect(index).Contains(mLoc))
    End Function

    ''' <summary>
    ''' Setting Nothing is allowed: the getter then falls back to the default style. The setter
    ''' repaints at once through Refresh. The same holds for the hover and selected styles.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Property TabStyle() As GradientRenderStyle
        Get

            If _TabStyle Is Nothing Then
                _TabStyle = GradientRenderStyle.DefaultStyle
            End If

            Return _TabStyle
        End Get

        Set(ByVal Value As GradientRenderStyle)
            _TabStyle = Value
            MyBase.Refresh()
        End Set
    End Property

    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Property TabHoverStyle() As GradientRenderStyle
        Get

            If _TabHoverStyle Is Nothing Then
                _TabHoverStyle = GradientRenderStyle.HoverStyle
            End If

            Return _TabHoverStyle
        End Get

        Set(ByVal Value As GradientRenderStyle)
            _TabHoverStyle = Value
            MyBase.Refresh()
        End Set
    End Property

    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Property TabSelectedStyle() As GradientRenderStyle
        Get

            If _TabSelectedStyle Is Nothing Then
                _TabSelectedStyle = GradientRenderStyle.SelectedStyle
            End If

            Return _TabSelectedStyle
        End Get

        Set(ByVal Value As GradientRenderStyle)
            _TabSelectedStyle = Value
            MyBase.Refresh()
        End Set
    End Property

    Public Property EnableTabReorder() As Boolean
        Get

            Return _EnableTabReOrder
        End Get

        Set(ByVal value As Boolean)
            _EnableTabReOrder = value
        End Set
    End Property

    ''' <summary>
    ''' Read only when tabs are drawn and when the mouse is released, so a change shows on the next
    ''' repaint.
    ''' </summary>
    Public Property EnableCloseButton() As Boolean
        Get
            Return _EnableCloseButton
        End Get
        Set(ByVal value As Boolean)
            _EnableCloseButton = value
        End Set
    End Property

    ''' <summary>
    ''' Handlers share one args object, so each sees any Cancel value set by an earlier handler.
    ''' </summary>
    Protected Sub OnTabClosing(ByVal e As TabClosingEventArgs)

        RaiseEvent TabClosing(Me, e)
    End Sub

    Protected Sub OnTabClosed(ByVal e As TabClosedEventArgs)

        RaiseEvent TabClosed(Me, e)
    End Sub

#End Region

#Region "Customerize the behavior of TabPage component"
    ''' <summary>
    ''' Every added page gets the top padding and the paint handler that draw the strip joining it
    ''' to its selected tab.
    ''' </summary>
    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        MyBase.OnControlAdded(e)

        If TypeOf e.Control Is TabPage Then
            Dim page As TabPage = DirectCast(e.Control, TabPage)

            ' The 6 px top padding keeps child controls out of the six rows that OnTabPagePaint
            ' fills.
            page.Padding = New Padding(0, 6, 0, 0)
            page.Margin = New Padding(0, 0, 0, 0)
            AddHandler DirectCast(e.Control, TabPage).Paint, New PaintEventHandler(AddressOf OnTabPagePaint)
        End If
    End Sub

    ''' <summary>
    ''' A new delegate to the same method on this instance matches the one added, so the handler is
    ''' removed from pages that leave the control.
    ''' </summary>
    Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
        MyBase.OnControlRemoved(e)

        If TypeOf e.Control Is TabPage Then
            RemoveHandler DirectCast(e.Control, TabPage).Paint, New PaintEventHandler(AddressOf OnTabPagePaint)
        End If
    End Sub
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        ToolTip1 = New ToolTip(components)
        SuspendLayout()
        ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Runs for each page in the page's own coordinates, so the strip sits in the padding set in
    ''' OnControlAdded and uses the same colour as the bottom of the selected tab's gradient.
    ''' </summary>
    Private Sub OnTabPagePaint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Using b As New SolidBrush(Me.TabSelectedStyle.GradientEnd)
            ' Fills 6 rows from the top of the page across the clip rectangle, extended 2 px to the
            ' left, with the selected style's end colour. Then a shadow line is drawn on the sixth row.
            e.Graphics.FillRectangle(b, e.ClipRectangle.X - 2, 0, e.ClipRectangle.Width + 2, 6)
        End Using

        e.Graphics.DrawLine(SystemPens.ButtonShadow, e.ClipRectangle.X, 5, e.ClipRectangle.Right, 5)

    End Sub

#End Region

End Class
