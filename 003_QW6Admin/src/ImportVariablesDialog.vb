' A dialog for choosing variables to import from a source file. It loads the file into an
' ApplicationViewModel and lists its fields in a checkable list view that can be filtered by name.
' Editing the source path refills AllVariables and rebuilds the list, and each real edit of the
' filter box rebuilds it again. A gray placeholder in the filter box is marked by the box's Tag
' being True. On OK, checked rows are mapped back to AllVariables by variable number into
' SelectedVariables, and the user confirms any dependency warnings before the dialog closes.
Option Explicit On

Imports PELTENOR.Core

Public Class ImportVariablesDialog

    ''' <summary>
    ''' Shown while the filter box is empty and unfocused; UpdateListView treats it as no filter
    ''' because Tag is True.
    ''' </summary>
    Private Const FILTER_PLACEHOLDER_TEXT As String = "Type here to filter variables"

    Private _SourceApplication As ApplicationViewModel

    Private _SelectedVariables As List(Of FieldViewModel)
    Private _AllVariables As List(Of FieldViewModel)

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        AddFilterPlaceHolderText()
        Me.Text = StringResources.Instance.GetString("ImportVariablesDialogCaption")
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        ' Names of the checked variables, matched below against each reference's TypeName.
        Dim selectedNames As New HashSet(Of String)

        ' With nothing checked, OK does nothing: the dialog stays open and SelectedVariables keeps
        ' its previous contents.
        If VariablesListView.CheckedItems.Count > 0 Then
            SelectedVariables.Clear()

            For Each item As System.Windows.Forms.ListViewItem In VariablesListView.CheckedItems
                ' A row's text is the variable number written by UpdateListView, so it is parsed
                ' back to find the matching entry in AllVariables.
                Dim variable = AllVariables.Find(Function(t) t.VariableNumber = Convert.ToInt32(item.Text))
                selectedNames.Add(variable.Name)
                SelectedVariables.Add(variable)
            Next

            ' Each Field reference from an unchecked variable to a checked variable's name raises
            ' its own prompt, so one variable can prompt several times. No is the default button,
            ' and answering No leaves the dialog open with SelectedVariables already refilled.
            For Each variable In AllVariables
                If Not SelectedVariables.Contains(variable) Then
                    For Each reference In variable.References
                        If reference.Type = "Field" Then
                            If selectedNames.Contains(reference.TypeName) Then
                                If MessageBox.Show(String.Format("Variable '{0}' is referenced in '{1}' but not selected for import. Continue?", variable.Name, reference.TypeName), "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                                    Return
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub BrowseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BrowseButton.Click
        Dim filename = Utils.GetOpenFileName(Me, "", True)
        If Not String.IsNullOrEmpty(filename) Then
            Me.SourceTextBox.Text = filename
        End If
    End Sub

    ''' <summary>
    ''' Created on first access, so callers reading it after the dialog closes never get Nothing.
    ''' </summary>
    Public ReadOnly Property SelectedVariables() As List(Of FieldViewModel)
        Get
            If _SelectedVariables Is Nothing Then
                _SelectedVariables = New List(Of FieldViewModel)
            End If
            Return _SelectedVariables
        End Get
    End Property

    ''' <summary>
    ''' Filled by SourceTextBox_TextChanged and used as the source for every list rebuild and OK
    ''' lookup.
    ''' </summary>
    Friend ReadOnly Property AllVariables() As List(Of FieldViewModel)
        Get
            If _AllVariables Is Nothing Then
                _AllVariables = New List(Of FieldViewModel)
            End If
            Return _AllVariables
        End Get
    End Property

    Public Property InsertSelectedVariables() As Boolean
        Get
            Return InsertItemsCheckBox.Checked
        End Get
        Set(ByVal value As Boolean)
            InsertItemsCheckBox.Checked = value
        End Set
    End Property

    Public Property EnableInsertSelectedVariables() As Boolean
        Get
            Return InsertItemsCheckBox.Enabled
        End Get
        Set(ByVal value As Boolean)
            InsertItemsCheckBox.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Runs on load and whenever the filter box loses focus. Tag is set before Text, so the
    ''' resulting TextChanged skips the rebuild.
    ''' </summary>
    Private Sub AddFilterPlaceHolderText() Handles FilterTextBox.LostFocus
        If Me.FilterTextBox.Text = "" Then
            Me.FilterTextBox.Tag = True
            Me.FilterTextBox.Text = FILTER_PLACEHOLDER_TEXT
            Me.FilterTextBox.ForeColor = Drawing.Color.Gray
        End If
    End Sub

    ''' <summary>
    ''' Only clears the box when it holds the placeholder, so a real filter survives refocusing. Tag
    ''' is cleared first, so emptying the text rebuilds the full list.
    ''' </summary>
    Private Sub RemoveFilterPlaceHolderText() Handles FilterTextBox.GotFocus
        If Me.FilterTextBox.Tag = True Then
            Me.FilterTextBox.Tag = False
            Me.FilterTextBox.Text = ""
            Me.FilterTextBox.ForeColor = Drawing.SystemColors.WindowText
        End If
    End Sub

    Private Sub SelectAllButton_Click(sender As Object, e As EventArgs) Handles SelectAllButton.Click
        For Each item As System.Windows.Forms.ListViewItem In Me.VariablesListView.Items
            item.Checked = True
        Next
    End Sub

    Private Sub SelectNoneButton_Click(sender As Object, e As EventArgs) Handles SelectNoneButton.Click
        For Each item As System.Windows.Forms.ListViewItem In Me.VariablesListView.Items
            item.Checked = False
        Next
    End Sub

    Private Sub FilterTextBox_TextChanged(sender As Object, e As EventArgs) Handles FilterTextBox.TextChanged
        ' Ignores the TextChanged raised while the placeholder is being written.
        If Me.FilterTextBox.Tag <> True Then
            UpdateListView()
        End If
    End Sub

    Private Sub UpdateListView()
        Dim filter As String = Me.FilterTextBox.Text
        If Me.FilterTextBox.Tag = True Then
            filter = ""
        End If
        Me.VariablesListView.Items.Clear()
        ' Case-insensitive substring match on the name; for example, the filter "age" keeps "Age"
        ' and "PageCount".
        If Not String.IsNullOrEmpty(filter) Then
            For Each variable As FieldViewModel In Me.AllVariables
                If variable.Name.IndexOf(filter, StringComparison.InvariantCultureIgnoreCase) <> -1 Then
                    ' Key is "V" plus the number, the first column is the number, and the name and
                    ' type fill the remaining columns.
                    Me.VariablesListView.Items.Add("V" & variable.VariableNumber, variable.VariableNumber.ToString, "").SubItems.AddRange(New String() {variable.Name, variable.Type.ToString})
                End If
            Next
        Else
            For Each variable As FieldViewModel In Me.AllVariables
                Me.VariablesListView.Items.Add("V" & variable.VariableNumber, variable.VariableNumber.ToString, "").SubItems.AddRange(New String() {variable.Name, variable.Type.ToString})
            Next
        End If
        ' Lets the autosize through the column-0 width guard in
        ' VariablesListView_ColumnWidthChanging.
        autoSizeFlag = True
        Me.VariablesListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        autoSizeFlag = False
    End Sub

    Private autoSizeFlag As Boolean

    Private Sub VariablesListView_ColumnWidthChanging(ByVal sender As Object, ByVal e As ColumnWidthChangingEventArgs) Handles VariablesListView.ColumnWidthChanging
        ' Stops the user from resizing the first column by restoring its width and cancelling;
        ' resizes from UpdateListView pass while autoSizeFlag is True.
        If e.ColumnIndex = 0 AndAlso Not autoSizeFlag Then
            e.NewWidth = DirectCast(sender, ListView).Columns(e.ColumnIndex).Width
            e.Cancel = True
        End If
    End Sub

    Private Sub SourceTextBox_TextChanged(sender As Object, e As EventArgs) Handles SourceTextBox.TextChanged
        Dim filename = Me.SourceTextBox.Text
        ' Fires on every keystroke, but only loads once the text names an existing file.
        If IO.File.Exists(filename) Then
            Dim sourceApplication = New ApplicationViewModel
            sourceApplication.Load(filename)
            Me.AllVariables.Clear()
            ' Fields at indexes 0 and 1 are skipped; with fewer than three fields the loop does
            ' not run and the list ends up empty.
            For index As Integer = 2 To sourceApplication.Fields.Count - 1
                Me.AllVariables.Add(sourceApplication.Fields(index))
            Next
            UpdateListView()
        End If
    End Sub

End Class
