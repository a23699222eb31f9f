' A tab page that shows one application view model in its embedded editor and keeps the tab
' caption in step with the model's name and unsaved state. Assigning ViewModel unhooks the old
' model's three events and clears the editor before it hooks up the new model, so a replaced model
' no longer updates this tab. All three events lead to SetTabText. SetTabText prefixes "*" while
' the model reports changes. SetText moves the caption write onto the control's thread when an
' event arrives on another thread.
Partial Public Class ApplicationTabView
    Inherits Windows.Forms.TabPage

    Private _viewModel As ApplicationViewModel
    Public Sub New()
        ' Together these styles make the control paint through an off-screen buffer and skip a
        ' separate background erase, which reduces flicker.
        Me.SetStyle(Windows.Forms.ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(Windows.Forms.ControlStyles.OptimizedDoubleBuffer, True)
        InitializeComponent()
    End Sub

    Public Property ViewModel As ApplicationViewModel
        Get
            Return _viewModel
        End Get
        Set(value As ApplicationViewModel)
            ' Unbinding first removes the old model's handlers, so its later events cannot rewrite
            ' this tab's caption; assigning Nothing only unbinds.
            If _viewModel IsNot Nothing Then UnbindViewModel()
            _viewModel = value
            If _viewModel IsNot Nothing Then BindViewModel()
        End Set
    End Property
    Private Sub BindViewModel()
        CompositeApplicationEditor1.ViewModel = _ViewModel

        ' The caption is set once here because none of the hooked events fire for the model's
        ' current state.
        SetTabText()
        AddHandler _viewModel.PropertyChanged, AddressOf OnViewModelPropertyChanged
        AddHandler _viewModel.DirtyStateChanged, AddressOf OnViewModelDirtyStateChanged
        AddHandler _viewModel.ViewModelStateChanged, AddressOf OnViewModelStateChanged
    End Sub

    Private Sub UnbindViewModel()
        RemoveHandler _viewModel.PropertyChanged, AddressOf OnViewModelPropertyChanged
        RemoveHandler _viewModel.DirtyStateChanged, AddressOf OnViewModelDirtyStateChanged
        RemoveHandler _viewModel.ViewModelStateChanged, AddressOf OnViewModelStateChanged

        CompositeApplicationEditor1.ViewModel = Nothing
    End Sub

    Private Sub OnViewModelPropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        ' Only a FileName change refreshes the caption, even though the caption text itself is
        ' taken from Name.
        If e.PropertyName = "FileName" Then
            SetTabText()
        End If
    End Sub

    Private Sub OnViewModelDirtyStateChanged(sender As Object, e As EventArgs)
        SetTabText()
    End Sub

    Private Sub OnViewModelStateChanged(sender As Object, e As EventArgs)
        SetTabText()
    End Sub

    Private Sub SetTabText()
        Dim text As String
        ' For example, a model named "Line1" with unsaved changes gives the caption "*Line1".
        If _viewModel.IsChanged Then
            text = "*" & _viewModel.Name
        Else
            text = _viewModel.Name
        End If

        SetText(text)
    End Sub

    Private Delegate Sub SetTextCallback(ByVal value As String)

    Private Sub SetText(ByVal value As String)
        ' InvokeRequired is true off the UI thread; Invoke then calls SetText again on the UI
        ' thread and waits, and that call takes the Else branch.
        If Me.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf SetText)
            Me.Invoke(d, New Object() {value})
        Else
            Me.Text = value
        End If
    End Sub

    Protected Overrides Sub OnPaintBackground(e As Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)
    End Sub

End Class
