Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class SearchTextBox
    Inherits TextBox

    Private _ClearButton As Button

    Public Sub New()
        InitializeComponent()
        ' InitializeComponent only creates the label; adding it as a child makes it dock right
        ' inside the text box.
        Me.Controls.Add(ClearSearchLabel)
    End Sub

    Private Const WM_PAINT As Integer = &HF
    Private Const WM_ERASEBKGND As Integer = &H14

    Public Event PlaceholderTextChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Raises the PlaceholderTextChanged event.
    ''' </summary>
    ''' <param name="e">An EventArgs that contains the event data.</param>
    Protected Sub OnPlaceHolderTextChanged(e As EventArgs)
        Invalidate()
        RaiseEvent PlaceholderTextChanged(Me, e)
    End Sub

    Private _PlaceholderText As String = "SearchTextBox"
    ''' <summary>
    ''' Gets or sets the text that is displayed when the control is empty and does not have input focus.
    ''' </summary>
    ''' <returns>The text to display when the control is empty and does not have focus.</returns>
    <Category("Appearance")>
    <DefaultValue("SearchTextBox")>
    Public Property PlaceholderText As String
        Get
            Return _PlaceholderText
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so switching between them
            ' raises no event and causes no repaint.
            If Not _PlaceholderText = value Then
                _PlaceholderText = value
                OnPlaceHolderTextChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raises the Paint event.
    ''' </summary>
    ''' <param name="e">A PaintEventArgs that contains the event data.</param>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)

        ' The placeholder shows only while the box is unfocused and empty, and only when
        ' placeholder text is set.
        If Not Focused AndAlso String.IsNullOrEmpty(Text) AndAlso Not String.IsNullOrEmpty(_PlaceholderText) Then
            e.Graphics.DrawString(_PlaceholderText, DefaultFont, Brushes.Gray, ClientRectangle, StringFormat.GenericDefault)
        End If
    End Sub

    ''' <summary>
    ''' Processes Windows messages.
    ''' </summary>
    ''' <param name="m">The Windows Message to process.</param>
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' A TextBox is painted by the native control, which does not call OnPaint. After the
        ' native paint, the placeholder is drawn on top through a Graphics created here.
        If m.Msg = WM_PAINT Then
            Invalidate()

            MyBase.WndProc(m)

            Using g As Graphics = CreateGraphics()
                OnPaint(New PaintEventArgs(g, ClientRectangle))
            End Using
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Private Sub ClearSearchLabel_Click(sender As Object, e As EventArgs) Handles ClearSearchLabel.Click
        ' Emptying Text lets the placeholder show again once focus leaves the box.
        Text = ""
    End Sub

    Private Sub ClearSearchLabel_MouseEnter(sender As Object, e As EventArgs) Handles ClearSearchLabel.MouseEnter
        ClearSearchLabel.ForeColor = Color.Black
    End Sub

    Private Sub ClearSearchLabel_MouseLeave(sender As Object, e As EventArgs) Handles ClearSearchLabel.MouseLeave
        ClearSearchLabel.ForeColor = Color.Gray
    End Sub
End Class
