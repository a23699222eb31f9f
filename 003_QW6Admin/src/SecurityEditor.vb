' A user control for administering security users: it loads the users from a view model, shows
' them in a grid with a property grid beside it, and offers toolbar actions to add, copy and
' remove users and to set or clear passwords. The grid and the property grid share one binding
' source, so the current row drives which users the property grid edits and whether the toolbar
' buttons are enabled. Removing the logged-in user sets a flag that the host can read, and then
' closes the hosting form. The search box moves the current position to the next matching user.
Imports System.ComponentModel
Imports Lorvilor.QualityWindow.Domain
Imports Lorvilor.QualityWindow.SecurityDomain
Imports Lorvilor.QualityWindow.SecurityModels
Imports PELTENOR.UI.WinForms
Imports PELTENOR.UI.WinForms.Features.AuditLogs
Imports SecurityUserViewModel = QW6Admin.SecurityUserViewModel

Public Class SecurityEditor
    Inherits UserControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _UserPropertyGridHelper = New PropertyGridHelper(UserPropertyGrid) With {.ContextMenuEnabled = True, .SuppressComboBoxMouseWheel = True}
        ToolStrip1.UseCustomToolstripRenderer()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Binding is skipped in the designer, where the view model must not load data.
        If Not DesignMode Then
            InitBindings()
        End If
    End Sub

    Private Sub InitBindings()
        DataGridView1.AutoGenerateColumns = False

        ' Auto-generation is off, so the password column has to be added here by hand; it is not
        ' sortable.
        DataGridView1.Columns.Add(New DataGridViewPasswordColumn() With {.HeaderText = "Password", .DataPropertyName = "Password", .SortMode = DataGridViewColumnSortMode.NotSortable})

        ' The users must be loaded before the binding source takes the list.
        ViewModel.Load()
        UsersBindingSource.DataSource = ViewModel.AllUsers
        ' Bound again now that the list is there: Mono's grid maps columns to properties only when it binds.
        DataGridView1.DataSource = Nothing
        DataGridView1.DataSource = UsersBindingSource
    End Sub

    ''' <summary>
    ''' Created on first access to the ViewModel property, never in the constructor.
    ''' </summary>
    Private _ViewModel As SecurityViewModel

    Private _RequireLogoutOnClose As Boolean

    Private _UserPropertyGridHelper As PropertyGridHelper

    Public ReadOnly Property ViewModel As SecurityViewModel
        Get
            If _ViewModel Is Nothing Then
                _ViewModel = New SecurityViewModel()
                ' The handler is attached only when the view model is created, so it is never
                ' attached twice.
                AddHandler _ViewModel.ViewModelError, AddressOf OnViewModelError
            End If

            Return _ViewModel
        End Get
    End Property

    Private Sub OnViewModelError(sender As Object, e As ViewModelErrorEventArgs)
        ' Each error the view model reports is marked to be thrown rather than passed over.
        e.ThrowException = True
    End Sub

    Private Sub AddUserToolStripButton_Click(sender As Object, e As EventArgs) Handles AddUserToolStripButton.Click
        ViewModel.AddNew()
        ' Moves to the final row so that the user just added becomes current.
        UsersBindingSource.MoveLast()
    End Sub

    Private Sub RemoveUserToolStripButton_Click(sender As Object, e As EventArgs) Handles RemoveUserToolStripButton.Click
        ' Binding is suspended so the grid does not react to each single removal; the Finally
        ' block always resumes it and resets it once.
        UsersBindingSource.SuspendBinding()
        Dim logoutCurrentUser As Boolean = False

        Try
            ' Rows whose bound item is not a security user, such as the new-row placeholder, are
            ' dropped.
            Dim userModels = DataGridView1.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(t) TryCast(t.DataBoundItem, SecurityUserViewModel)).Where(Function(u) u IsNot Nothing).ToList()

            logoutCurrentUser = IncludesCurrentLoggedInUser(userModels)

            Dim message = "Are you sure you want to delete the selected user(s)?"

            If logoutCurrentUser Then
                message = "The user you are attempting to delete is the currently logged in user. Proceeding will automatically log you out." & vbCrLf & vbCrLf & "Do you want to proceed?"
            End If

            Dim result As DialogResult = MessageBox.Show(message, "Security Editor", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

            If result = Windows.Forms.DialogResult.Yes Then

                For Each user As SecurityUserViewModel In userModels
                    ViewModel.Remove(user)
                Next

                If logoutCurrentUser Then
                    RequireLogoutOnClose = True
                End If
            Else
                ' Cleared on No, so the form is closed only when a removal that includes the
                ' current user actually took place.
                logoutCurrentUser = False
            End If
        Finally
            UsersBindingSource.ResumeBinding()
            UsersBindingSource.ResetBindings(False)
            DataGridView1.Focus()
        End Try

        If logoutCurrentUser Then
            ' Closed after the Finally block, so binding is restored before the form goes away.
            FindForm().Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the logged-in user cannot be resolved to an ID, so no logout warning is
    ''' shown then.
    ''' </summary>
    Private Function IncludesCurrentLoggedInUser(users As IEnumerable(Of SecurityUserViewModel)) As Boolean
        Dim currentId = GetCurrentLoggedInUserId()

        If Not currentId.HasValue Then
            Return False
        End If

        Return users.Any(Function(u) u.UserID = currentId.Value)
    End Function

    ''' <summary>
    ''' Looks the user up by name in a new data service, ignoring case with invariant rules; returns
    ''' Nothing when no one is logged in or the name is not found.
    ''' </summary>
    Private Function GetCurrentLoggedInUserId() As Integer?
        Dim currentUser = AdminViewModel.Instance.CurrentUser

        If currentUser Is Nothing Then Return Nothing

        Using ds As New SecurityDataService()
            Dim user = ds.GetUsers().FirstOrDefault(Function(u) String.Equals(u.UserName, currentUser.UserName, StringComparison.InvariantCultureIgnoreCase))

            If user Is Nothing Then
                Return Nothing
            End If

            Return user.UserID
        End Using
    End Function

    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        ' Every selected row's bound item goes to the property grid, so several users can be
        ' edited at once.
        UserPropertyGrid.SelectedObjects = DataGridView1.SelectedRows.Cast(Of DataGridViewRow)().[Select](Function(t) t.DataBoundItem).ToArray()
    End Sub

    ''' <summary>
    ''' Searches the current item's siblings, or its children when it is the root, and selects the
    ''' first property item after it. If the current item is the last one, the selection does not
    ''' change.
    ''' </summary>
    Private Sub SelectNextGridItem(currentGridItem As GridItem)
        Dim getNext = False
        Dim gridItems As GridItemCollection

        If currentGridItem.GridItemType = GridItemType.Root Then
            gridItems = currentGridItem.GridItems
        Else
            gridItems = currentGridItem.Parent.GridItems
        End If
        For Each g As GridItem In gridItems
            If getNext AndAlso g.GridItemType = GridItemType.Property Then
                UserPropertyGrid.SelectedGridItem = g

                Return
            End If

            ' Items are matched by property descriptor, not by reference.
            If g.PropertyDescriptor.Equals(currentGridItem.PropertyDescriptor) Then
                getNext = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Selects the first child of the root once the root is found among the parent's items.
    ''' </summary>
    Private Sub SelectFirstGridItem(currentGridItem As GridItem)
        For Each g As GridItem In currentGridItem.Parent.GridItems

            If g.GridItemType = GridItemType.Root Then
                g.GridItems(0).[Select]()
                Return
            End If

            SelectFirstGridItem(g.Parent)
        Next
    End Sub

    Private Sub CopyUserToolStripButton_Click(sender As Object, e As EventArgs) Handles CopyUserToolStripButton.Click
        If UsersBindingSource.Current IsNot Nothing Then
            ' The clone is added as a separate user and, through MoveLast, becomes the current
            ' row.
            ViewModel.Add(DirectCast(DirectCast(UsersBindingSource.Current, SecurityUserViewModel).Clone(), SecurityUserViewModel))
            UsersBindingSource.MoveLast()
        End If
    End Sub

    Private Sub SetPasswordToolStripButton_Click(sender As Object, e As EventArgs) Handles SetPasswordToolStripButton.Click
        If UsersBindingSource.Current IsNot Nothing Then
            Using passwordDialog As New SetPasswordDialog()
                If passwordDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' The dialog result is checked first, so a cancelled dialog leaves the
                    ' password as it was.
                    DirectCast(UsersBindingSource.Current, SecurityUserViewModel).SetPassword(passwordDialog.Password)
                End If
            End Using
        End If
    End Sub

    Private Sub RemovePasswordToolStripButton_Click(sender As Object, e As EventArgs) Handles RemovePasswordToolStripButton.Click
        If UsersBindingSource.Current IsNot Nothing Then
            Dim result As DialogResult = MessageBox.Show("Are you sure you want to clear the password for the current user?", "Clear Password", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

            If result = Windows.Forms.DialogResult.Yes Then
                DirectCast(UsersBindingSource.Current, SecurityUserViewModel).ClearPassword()
            End If
        End If
    End Sub

    Private Sub UsersBindingSource_ListChanged(sender As Object, e As ListChangedEventArgs) Handles UsersBindingSource.ListChanged
        ' Buttons are only turned off here; they are turned back on when the position next
        ' changes.
        If UsersBindingSource.Count = 0 Then
            RemoveUserToolStripButton.Enabled = False
            CopyUserToolStripButton.Enabled = False
            SetPasswordToolStripButton.Enabled = False
            RemovePasswordToolStripButton.Enabled = False
        End If
    End Sub

    Private Sub UsersBindingSource_PositionChanged(sender As Object, e As EventArgs) Handles UsersBindingSource.PositionChanged
        RemoveUserToolStripButton.Enabled = True
        CopyUserToolStripButton.Enabled = True
        SetPasswordToolStripButton.Enabled = True
        RemovePasswordToolStripButton.Enabled = True
    End Sub

    ''' <summary>
    ''' Searches forward from the row after the current one and wraps around, comparing each user's
    ''' ToString text in lower case. Example: with 5 users and position 3, rows 4, 0, 1 and 2 are
    ''' tested, and the search stops on reaching 3 without moving.
    ''' </summary>
    Private Sub SearchTextBox1_TextChanged(sender As Object, e As EventArgs) Handles SearchTextBox1.TextChanged
        If UsersBindingSource.Count = 0 Then
            Return
        End If

        Dim startPosition = UsersBindingSource.Position + 1
        Dim foundIndex As Boolean = False
        Dim currentPosition = startPosition

        ' When the current row is the last one, the search wraps to row 0.
        If currentPosition = UsersBindingSource.Count Then
            currentPosition = 0
        End If

        Dim search = SearchTextBox1.Text

        ' A null or empty search becomes an empty string, which matches the first row tested.
        If String.IsNullOrEmpty(search) Then
            search = ""
        End If

        search = search.ToLowerInvariant()

        Do
            If ViewModel.AllUsers(currentPosition).ToString().ToLowerInvariant().Contains(search) Then
                UsersBindingSource.Position = currentPosition
                foundIndex = True
            End If

            If Not foundIndex Then
                currentPosition = currentPosition + 1

                If currentPosition = UsersBindingSource.Count Then
                    currentPosition = 0
                End If

                ' Reaching the current position again means a full lap with no match; the loop
                ' ends and the position stays where it was.
                If currentPosition = UsersBindingSource.Position Then
                    foundIndex = True
                End If
            End If
        Loop Until foundIndex
    End Sub

    ''' <summary>
    ''' Set only when the logged-in user has been removed; only this control can set it.
    ''' </summary>
    Public Property RequireLogoutOnClose
        Get
            Return _RequireLogoutOnClose
        End Get

        Private Set(value)
            _RequireLogoutOnClose = value
        End Set
    End Property

    Private Sub HelpToolStripButton_Click(sender As Object, e As EventArgs) Handles HelpToolStripButton.Click
        Process.Start("https://lorvilor.com/tutorials/managing-security/")
    End Sub

    ''' <summary>
    ''' Colours each row header by state: green for new users, yellow for changed ones, white
    ''' otherwise. A new user stays green even if it has also been changed.
    ''' </summary>
    Private Sub DataGridView1_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs)
        For Each dataGridViewRow As DataGridViewRow In DataGridView1.Rows
            Dim [dataRow] As SecurityUserViewModel
            [dataRow] = TryCast(dataGridViewRow.DataBoundItem, SecurityUserViewModel)

            If [dataRow] IsNot Nothing Then
                If [dataRow].IsNew Then
                    dataGridViewRow.HeaderCell.Style.BackColor = Color.LightGreen
                    dataGridViewRow.HeaderCell.Style.SelectionBackColor = Color.LightGreen
                ElseIf [dataRow].IsChanged Then
                    dataGridViewRow.HeaderCell.Style.BackColor = Color.Yellow
                    dataGridViewRow.HeaderCell.Style.SelectionBackColor = Color.Yellow
                Else
                    dataGridViewRow.HeaderCell.Style.BackColor = Color.White
                    dataGridViewRow.HeaderCell.Style.SelectionBackColor = Color.White
                End If
            Else
                dataGridViewRow.HeaderCell.Style.BackColor = Color.White
                dataGridViewRow.HeaderCell.Style.SelectionBackColor = Color.White
            End If
        Next
    End Sub

    Private Sub AuditLogsToolStripButton_Click(sender As Object, e As EventArgs)
        ' Opens the audit logs filtered to security entries.
        AdminViewModel.Instance.ShowAuditLogsDialog(Nothing, AuditLogTypeFilter.Security)
    End Sub
End Class
