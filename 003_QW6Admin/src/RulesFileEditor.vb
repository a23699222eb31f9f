' Edits a list of alarm rules held in a RulesViewModel: the grid and the detail fields are bound
' to that list through RulesBindingSource, and the toolbar buttons pass add, insert, copy, paste,
' delete, load, undo and save on to the view model. The view model is created and loaded on first
' use of ViewModel, and its state-change event is re-raised by this control. InitBindings runs
' from OnLoad outside design mode. It copies the global alarm options into two checkboxes, and the
' alarms checkbox then enables or disables the rest of the editor. Dragging selected rows inside
' the grid reorders the rules, using the grid's insertion mark as the drop point.
Imports System.ComponentModel
Imports PELTENOR.Core.Configuration.Options
Imports QW.Logging

Public Class RulesFileEditor
    ''' <summary>
    ''' Only the ViewModel getter assigns this, so it stays Nothing until the first access.
    ''' </summary>
    Private _viewModel As RulesViewModel

    Private ReadOnly _Logger As QWLogger = New QWLogger(GetType(RulesFileEditor))

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        RulesToolStrip.UseCustomToolstripRenderer()

        If Not Me.DesignMode Then
            InitBindings()
        End If
    End Sub

    ''' <summary>
    ''' The first access creates the view model, subscribes to its state-change event and loads it.
    ''' Later accesses return that same instance, so the handler is added only once.
    ''' </summary>
    Public ReadOnly Property ViewModel As RulesViewModel
        Get
            If _viewModel Is Nothing Then
                _viewModel = New RulesViewModel
                AddHandler _viewModel.ViewModelStateChanged, AddressOf OnViewModelStateChanged
                _viewModel.Load()
            End If

            Return _viewModel
        End Get
    End Property

    Private _clipboard As DataObject
    ''' <summary>
    ''' Inside this class the name Clipboard resolves to this property, not to the Windows Forms
    ''' Clipboard class. Copy and paste therefore go through one DataObject held by this control
    ''' instance, created on first use.
    ''' </summary>
    Private ReadOnly Property Clipboard As DataObject
        Get
            If _clipboard Is Nothing Then
                _clipboard = New DataObject()
            End If

            Return _clipboard
        End Get
    End Property


   ''' <summary>
   ''' If Validate throws ValidationException, the view model's Save is never reached. The error is
   ''' logged and its message shown. The success message appears only after both calls return, and
   ''' other exceptions propagate to the caller.
   ''' </summary>
   Public Sub Save()
       Try
           ViewModel.Validate()
           ViewModel.Save()
           MessageBox.Show("Rules saved successfully.", "Manage Rules", MessageBoxButtons.OK, MessageBoxIcon.Information)
       Catch ex As ValidationException
           _Logger.LogError(ex, "Validation errors occurred while saving rules.")
           MessageBox.Show(ex.Message, "Manage Rules - Validation errors", MessageBoxButtons.OK, MessageBoxIcon.Error)
       End Try
   End Sub

    Private Sub InitBindings()
        Dim options = GlobalOptions.Create()


        ' The handler is detached while Checked is set from the stored options, so that loading a
        ' value does not trigger a save of that same value.
        RemoveHandler chkbAlarms.CheckedChanged, AddressOf chkbAlarms_CheckedChanged
        chkbAlarms.Checked = options.EnableAlarms
        AddHandler chkbAlarms.CheckedChanged, AddressOf chkbAlarms_CheckedChanged


        RemoveHandler chkbRecalculateAlarmsOnEdit.CheckedChanged, AddressOf chkbRecalculateAlarmsOnEdit_CheckedChanged
        chkbRecalculateAlarmsOnEdit.Checked = options.RecalculateAlarmsOnEdit
        AddHandler chkbRecalculateAlarmsOnEdit.CheckedChanged, AddressOf chkbRecalculateAlarmsOnEdit_CheckedChanged

        ' This runs after both handlers are attached again. With EnableAlarms False and
        ' RecalculateAlarmsOnEdit True, the recalculate box is first checked, then cleared here,
        ' and its handler saves False back to the options.
        ResetAlarmsControlStates()

        ' The binding source needs its data source before the control bindings below, because they
        ' refer to properties of its items.
        RulesBindingSource.DataSource = ViewModel
        ' Bound here, not in the designer: Mono's DataGridView finds its columns' properties only
        ' when its DataSource is set, so the list has to be there first.
        RulesDataGridView.DataSource = RulesBindingSource

        ' The combo lists are filled before their SelectedValue bindings are added further down,
        ' so that a rule's value can match an item. Condition shows and stores Operator, while
        ' Zone shows Description but stores Name.
        Me.RuleConditionComboBox.DataSource = ViewModel.Operators
        Me.RuleConditionComboBox.DisplayMember = "Operator"
        Me.RuleConditionComboBox.ValueMember = "Operator"

        Me.RuleZoneComboBox.DataSource = ViewModel.Zones
        Me.RuleZoneComboBox.DisplayMember = "Description"
        Me.RuleZoneComboBox.ValueMember = "Name"

        ' Clearing before adding means that a repeated call replaces the Text binding. Adding a
        ' second binding to the same property would throw.
        Me.RuleCodeTextBox.DataBindings.Clear()
        ' OnPropertyChanged writes each keystroke into the current rule's Name, not only when the
        ' box loses focus.
        Me.RuleCodeTextBox.DataBindings.Add("Text", RulesBindingSource, "Name", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        ' With formatting on, a value that does not parse (a letter in Min or Max) is reported
        ' through BindingComplete and the rule keeps its value; Mono throws it out when off.
        Me.RuleMinTextBox.DataBindings.Clear()
        Me.RuleMinTextBox.DataBindings.Add("Text", RulesBindingSource, "Min", True, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.RuleMaxTextBox.DataBindings.Clear()
        Me.RuleMaxTextBox.DataBindings.Add("Text", RulesBindingSource, "Max", True, DataSourceUpdateMode.OnPropertyChanged, "", "")

        ' A new rule's empty Condition or Zone matches no item, so Mono's combo loses its selection
        ' and writes DataSourceNullValue back, DBNull by default, which the String cannot take.
        Me.RuleConditionComboBox.DataBindings.Clear()
        Me.RuleConditionComboBox.DataBindings.Add("SelectedValue", RulesBindingSource, "Condition", False, DataSourceUpdateMode.OnPropertyChanged, "", "").DataSourceNullValue = Nothing

        Me.RuleZoneComboBox.DataBindings.Clear()
        Me.RuleZoneComboBox.DataBindings.Add("SelectedValue", RulesBindingSource, "Zone", False, DataSourceUpdateMode.OnPropertyChanged, "", "").DataSourceNullValue = Nothing

        Me.RuleDescriptionTextBox.DataBindings.Clear()
        Me.RuleDescriptionTextBox.DataBindings.Add("Text", RulesBindingSource, "Description", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.txtNotificationText.DataBindings.Clear()
        Me.txtNotificationText.DataBindings.Add("Text", RulesBindingSource, "NotificationTextTemplate", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.txtNotificationHTML.DataBindings.Clear()
        Me.txtNotificationHTML.DataBindings.Add("Text", RulesBindingSource, "NotificationHTMLTemplate", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.txtNotificationFrom.DataBindings.Clear()
        Me.txtNotificationFrom.DataBindings.Add("Text", RulesBindingSource, "NotificationFromAddress", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.txtNotificationTo.DataBindings.Clear()
        Me.txtNotificationTo.DataBindings.Add("Text", RulesBindingSource, "NotificationToAddress", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.txtNotificationSubject.DataBindings.Clear()
        Me.txtNotificationSubject.DataBindings.Add("Text", RulesBindingSource, "NotificationSubject", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.cbNotificationEnabled.DataBindings.Clear()
        ' The checkboxes bind Checked to the rule's Boolean properties and update the rule as soon
        ' as they are clicked.
        Me.cbNotificationEnabled.DataBindings.Add("Checked", RulesBindingSource, "NotificationEnabled", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.cbAckNotificationEnabled.DataBindings.Clear()
        Me.cbAckNotificationEnabled.DataBindings.Add("Checked", RulesBindingSource, "AcknowledgementEnabled", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.cbRequireAcknowledgement.DataBindings.Clear()
        Me.cbRequireAcknowledgement.DataBindings.Add("Checked", RulesBindingSource, "RequireAcknowledgement", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.txtAckNotificationText.DataBindings.Clear()
        Me.txtAckNotificationText.DataBindings.Add("Text", RulesBindingSource, "AcknowledgementTextTemplate", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.txtAckNotificationHTML.DataBindings.Clear()
        Me.txtAckNotificationHTML.DataBindings.Add("Text", RulesBindingSource, "AcknowledgementHTMLTemplate", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.txtAckNotificationFrom.DataBindings.Clear()
        Me.txtAckNotificationFrom.DataBindings.Add("Text", RulesBindingSource, "AcknowledgementFromAddress", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.txtAckNotificationTo.DataBindings.Clear()
        Me.txtAckNotificationTo.DataBindings.Add("Text", RulesBindingSource, "AcknowledgementToAddress", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

        Me.txtAckNotificationSubject.DataBindings.Clear()
        Me.txtAckNotificationSubject.DataBindings.Add("Text", RulesBindingSource, "AcknowledgementSubject", False, DataSourceUpdateMode.OnPropertyChanged, "", "")

    End Sub

    ''' <summary>
    ''' Handles the DataError event of the RulesDataGridView control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="DataGridViewDataErrorEventArgs"/> instance containing the event data.</param>
    Private Sub RulesDataGridView_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles RulesDataGridView.DataError
        ' Clearing ThrowException swallows a cell's data error, so a bad value in a grid cell
        ' raises no exception and shows no message.
        e.ThrowException = False
    End Sub

    Private Sub RulesDataGridView_DragDrop(sender As Object, e As DragEventArgs) Handles RulesDataGridView.DragDrop
        ' DragOver sets Move only while the cursor is over a row, so a drop anywhere else does
        ' nothing here.
        If e.Effect = DragDropEffects.Move Then
            ' The rows being dragged arrive as a List(Of DataGridViewRow) in the drag data.
            Dim rows = CType(e.Data.GetData(GetType(List(Of DataGridViewRow))), List(Of DataGridViewRow))
            ' Data from outside this grid, such as files, holds no rows to move.
            If rows Is Nothing Then Return
            ' An index of -1 means no insertion mark is shown, and in that case nothing is moved.
            Dim startIndex = RulesDataGridView.InsertionMark.Index
            Dim rowIndex = 0

            Dim currentPosition = 0
            If startIndex <> -1 Then
                ' A mark shown after its row means the drop point is the following index.
                If RulesDataGridView.InsertionMark.AppearsAfterItem Then startIndex += 1
                ' Sort selected rows (with models) based on grid row index
                Dim toMove = (From row As DataGridViewRow In rows
                              Let r As RuleItemViewModel = row.DataBoundItem
                              Select row, r Order By row.Index Select r).ToList
                Dim rowsToSelect = New List(Of Integer)

                ' List-change events are held back so that the grid does not rebind after each
                ' single MoveItem. They are switched back on after the loop, and
                ' ResetBindings(False) then refreshes the grid once.
                RulesBindingSource.RaiseListChangedEvents = False

                For Each item In toMove
                    ' The index is looked up again for each item because every earlier move shifts
                    ' the positions of the rules.
                    currentPosition = RulesBindingSource.IndexOf(item)
                    ' An item from above the drop point frees its slot, so it lands one index
                    ' before it.
                    rowIndex = If(currentPosition < startIndex, startIndex - 1, startIndex)

                    ' Suppose MoveItem takes an item out of its old index and puts it at the new
                    ' one, and rows 1 and 2 are dropped with startIndex 5. Row 1 goes to index 4,
                    ' and row 2 (now at index 1) also goes to 4, leaving the first one at 3. The
                    ' two stay in their original order, just before the rule that was at index 5.
                    If currentPosition <> rowIndex Then
                        ViewModel.MoveItem(currentPosition, rowIndex)
                        ' An item that came from below now sits at startIndex, so the next one has
                        ' to go one index after it. For example, rows 5 and 6 dropped at 1 end up
                        ' at 1 and 2.
                        If currentPosition > rowIndex Then
                            startIndex += 1
                        End If
                    End If
                Next

                RulesBindingSource.RaiseListChangedEvents = True
                RulesBindingSource.ResetBindings(False)

                ' After the moves, the selection is rebuilt from each rule's new index. The first
                ' moved rule becomes the current position.
                RulesDataGridView.ClearSelection()

                For i = 0 To toMove.Count - 1
                    If i = 0 Then
                        RulesBindingSource.Position = RulesBindingSource.IndexOf(toMove.Item(i))
                    End If

                    rowIndex = RulesBindingSource.IndexOf(toMove.Item(i))
                    ' IndexOf returns -1 for an item that is no longer in the list, and such an
                    ' item is skipped.
                    If rowIndex <> -1 Then
                        RulesDataGridView.Rows(rowIndex).Selected = True
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Setting -1 hides the insertion mark once the cursor leaves the grid.
    ''' </summary>
    Private Sub RulesDataGridView_DragLeave(sender As Object, e As EventArgs) Handles RulesDataGridView.DragLeave
        RulesDataGridView.InsertionMark.Index = -1
    End Sub

    ''' <summary>
    ''' The mark goes after the nearest row when the cursor is in that row's lower half. With Top
    ''' 100 and Height 22 the midpoint is 111.0, so Y 112 places the mark after the row and Y 110
    ''' places it before. The / operator divides as a floating-point value.
    ''' </summary>
    Private Sub RulesDataGridView_DragOver(sender As Object, e As DragEventArgs) Handles RulesDataGridView.DragOver
        Dim grid As DataGridViewEx = CType(sender, DataGridViewEx)
        Dim p = grid.PointToClient(New Point(e.X, e.Y))
        Dim index = grid.InsertionMark.NearestIndex(p)
        If index > -1 Then
            Dim itemBounds As Rectangle = grid.GetRowDisplayRectangle(index, False)
            If p.Y > itemBounds.Top + (itemBounds.Height / 2) Then
                grid.InsertionMark.AppearsAfterItem = True
            Else
                grid.InsertionMark.AppearsAfterItem = False
            End If
        End If
        ' When no row is near the cursor, the effect is None, so DragDrop's Move check fails and
        ' nothing happens.
        grid.InsertionMark.Index = index
        If (index = -1) Then
            e.Effect = DragDropEffects.None
        Else
            e.Effect = DragDropEffects.Move
        End If
    End Sub

    Private Sub RulesDataGridView_QueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs) Handles RulesDataGridView.QueryContinueDrag
        ' Pressing Escape during a drag cancels it before any drop.
        If (e.EscapePressed) Then
            e.Action = DragAction.Cancel
        End If
    End Sub


    ''' <summary>
    ''' The event passes on the view model's own sender, not this control.
    ''' </summary>
    Public Event ViewModelStateChanged(sender As Object, e As EventArgs)

    Private Sub OnViewModelStateChanged(sender As Object, e As EventArgs)
        RaiseEvent ViewModelStateChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Handles the Click event of the AddNewToolStripButton control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub AddNewToolStripButton_Click(sender As Object, e As EventArgs) Handles AddNewToolStripButton.Click
        ' MoveLast makes the last rule in the list the current one.
        ViewModel.AddNew()
        RulesBindingSource.MoveLast()
    End Sub

    Private Sub InsertNewToolStripButton_Click(sender As Object, e As EventArgs) Handles InsertNewToolStripButton.Click
        ViewModel.InsertItem(RulesBindingSource.Position, New RuleItemViewModel())
    End Sub

    Private Sub InsertNewAfterToolStripButton_Click(sender As Object, e As EventArgs) Handles InsertNewAfterToolStripButton.Click
        ' The new rule goes right after the current one, and the position is then moved forward so
        ' the new rule becomes current.
        ViewModel.InsertItem(RulesBindingSource.Position + 1, New RuleItemViewModel())
        RulesBindingSource.Position += 1
    End Sub

    Private Sub CopyToolStripButton_Click(sender As Object, e As EventArgs) Handles CopyToolStripButton.Click
        ' Current is Nothing when the list is empty, and then nothing is copied.
        Dim currentItem As RuleItemViewModel = CType(RulesBindingSource.Current, RuleItemViewModel)
        If currentItem Is Nothing Then Return
        ' SetData(Object) stores the value under its runtime type's name. Paste reads it back with
        ' GetType(RuleItemViewModel), so it finds the entry only when Clone returns that type.
        Clipboard.SetData(currentItem.Clone)
    End Sub

    Private Sub DeleteToolStripButton_Click(sender As Object, e As EventArgs) Handles DeleteToolStripButton.Click
        ' Button2 (No) is the default, so pressing Enter does not delete the rule.
        Dim result As DialogResult = MessageBox.Show("Are you sure you want to delete this rule?",
                          "Confirm Delete",
                          MessageBoxButtons.YesNo,
                          MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

        If result = System.Windows.Forms.DialogResult.Yes Then
            ViewModel.RemoveItem(CType(RulesBindingSource.Current, RuleItemViewModel))
        End If
    End Sub

    Private Sub LoadToolStripButton_Click(sender As Object, e As EventArgs) Handles LoadToolStripButton.Click
        ViewModel.Load()
    End Sub

    Private Sub LoadDefaultToolStripButton_Click(sender As Object, e As EventArgs) Handles LoadDefaultToolStripButton.Click
        ViewModel.LoadDefault()
    End Sub

#Region "Ruleset totals section"
    ''' <summary>
    ''' Setting e.Cancel keeps focus in the field until the check passes. The next five handlers
    ''' work the same way.
    ''' </summary>
    Private Sub OnRuleCodeValidating(sender As Object, e As CancelEventArgs)
        If String.IsNullOrEmpty(RuleCodeTextBox.Text) Then
            MessageBox.Show("Rule name cannot be null.")
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' An empty box is rejected first, then anything Integer.TryParse refuses. For example, "-3"
    ''' passes, but "1.5" and "abc" do not.
    ''' </summary>
    Private Sub OnRuleMinValidating(sender As Object, e As CancelEventArgs)
        If String.IsNullOrEmpty(RuleMinTextBox.Text) Then
            MessageBox.Show("Rule min cannot be null.")
            e.Cancel = True
        Else
            Dim result As Integer
            If Not Integer.TryParse(RuleMinTextBox.Text, result) Then
                MessageBox.Show("Rule min must be numeric.")
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub OnRuleMaxValidating(sender As Object, e As CancelEventArgs)
        If String.IsNullOrEmpty(RuleMaxTextBox.Text) Then
            MessageBox.Show("Rule max cannot be null.")
            e.Cancel = True
        Else
            Dim result As Integer
            If Not Integer.TryParse(RuleMaxTextBox.Text, result) Then
                MessageBox.Show("Rule max must be numeric.")
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub OnRuleConditionValidating(sender As Object, e As CancelEventArgs)
        ' SelectedValue is Nothing when no item is selected, and that counts as empty here.
        If String.IsNullOrEmpty(Me.RuleConditionComboBox.SelectedValue) Then
            MessageBox.Show("Rule condition cannot be null.")
            e.Cancel = True
        End If
    End Sub

    Private Sub OnRuleZoneValidating(sender As Object, e As CancelEventArgs)
        If String.IsNullOrEmpty(Me.RuleZoneComboBox.SelectedValue) Then
            MessageBox.Show("Rule zone cannot be null.")
            e.Cancel = True
        End If
    End Sub

    Private Sub OnRuleDescriptionValidating(sender As Object, e As CancelEventArgs)
        If String.IsNullOrEmpty(RuleDescriptionTextBox.Text) Then
            MessageBox.Show("Rule description cannot be null.")
            e.Cancel = True
        End If
    End Sub

#End Region

#Region "Clipboard methods"
    Private Sub PasteToolStripButton_Click(sender As Object, e As EventArgs) Handles PasteToolStripButton.Click
        ' GetData returns Nothing until something has been copied, and then the paste does
        ' nothing.
        Dim entry As RuleItemViewModel = CType(Clipboard.GetData(GetType(RuleItemViewModel)), RuleItemViewModel)
        If Not entry Is Nothing Then
            ' The paste inserts what Clone returns, not the stored entry, so the stored entry
            ' remains available for later pastes.
            entry = CType(entry.Clone, RuleItemViewModel)
            ' The name is cleared so the pasted rule does not take the copied rule's Name.
            entry.Name = String.Empty
            ViewModel.InsertItem(RulesBindingSource.Position, entry)
            ' Once inserted, the pasted rule is looked up and made the current one.
            RulesBindingSource.Position = RulesBindingSource.IndexOf(entry)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Handles the Click event of the SaveToolStripButton control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub SaveToolStripButton_Click(sender As Object, e As EventArgs) Handles SaveToolStripButton.Click
        RaiseOnSaveClicked()
    End Sub

#Region "Events needed by the file editor form"
    Public Event OnSaveClicked(sender As Object, e As EventArgs)
    Public Event OnCloseClicked(sender As Object, e As EventArgs)

    Protected Sub RaiseOnSaveClicked()
        ' Save catches ValidationException itself, so OnSaveClicked is raised even when validation
        ' has failed.
        Save()
        RaiseEvent OnSaveClicked(Me, EventArgs.Empty)
    End Sub

    Protected Sub RaiseOnCloseClicked()
        RaiseEvent OnCloseClicked(Me, EventArgs.Empty)
    End Sub



    Private Sub SaveButton_Click(sender As Object, e As EventArgs)
        RaiseOnSaveClicked()
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs)
        RaiseOnCloseClicked()
    End Sub

#End Region

#Region "Undo/Redo section"

    Private Sub UndoToolStripButton_Click(sender As Object, e As EventArgs) Handles UndoToolStripButton.Click
        ' CanUndo is checked first so that Undo is never called when there is nothing to undo.
        If ViewModel.UndoEngine.CanUndo() Then
            ViewModel.UndoEngine.Undo()
        End If
    End Sub
#End Region

    Private Sub btnDefaultText_Click(sender As Object, e As EventArgs)
        ' Setting Text raises TextChanged, and through its OnPropertyChanged binding that writes
        ' the default template into the current rule. The other default-template buttons work the
        ' same way.
        txtNotificationText.Text = My.Resources.Resources.NotificationRuleViolationDefaultTextTemplate
    End Sub

    Private Sub btnDefaultHTML_Click(sender As Object, e As EventArgs)
        txtNotificationHTML.Text = My.Resources.Resources.NotificationRuleViolationDefaultHTMLTemplate
    End Sub

    ''' <summary>
    ''' Only a new rule can have its name edited, so the name box's enabled state follows IsNew of
    ''' the rule that becomes current.
    ''' </summary>
    Private Sub RulesBindingSource_PositionChanged(sender As Object, e As EventArgs)
        ' Mono's CurrencyManager raises this at Position -1 while a filled list is being set, and
        ' Current then throws.
        Dim currentItem = If(RulesBindingSource.Position < 0, Nothing, CType(RulesBindingSource.Current, RuleItemViewModel))
        ' With no current rule, ?. gives Nothing, and If(..., False) then disables the box.
        RuleCodeTextBox.Enabled = If(currentItem?.IsNew, False)
        RuleCodeTextBox.Focus()
    End Sub

    Private Sub btnAckDefaultText_Click(sender As Object, e As EventArgs)
        txtAckNotificationText.Text = My.Resources.Resources.NotificationAlarmAcknowledgementDefaultTextTemplate
    End Sub

    Private Sub btnAckDefaultHTML_Click(sender As Object, e As EventArgs)
        txtAckNotificationHTML.Text = My.Resources.Resources.NotificationAlarmAcknowledgementDefaultHTMLTemplate
    End Sub

    Private Sub chkbAlarms_CheckedChanged(sender As Object, e As EventArgs)
        Dim options = GlobalOptions.Create()

        ' Fresh options are created, changed and saved on every click, so each change is stored at
        ' once.
        options.EnableAlarms = chkbAlarms.Checked
        options.Save()

        ' Unchecking alarms disables the editor and clears the recalculate option as well.
        ResetAlarmsControlStates()
    End Sub

    Private Sub chkbRecalculateAlarmsOnEdit_CheckedChanged(sender As Object, e As EventArgs)
        Dim options = GlobalOptions.Create()

        options.RecalculateAlarmsOnEdit = chkbRecalculateAlarmsOnEdit.Checked
        options.Save()
    End Sub

    ''' <summary>
    ''' The toolbar, the grid and the tab pages all follow the alarms checkbox. When alarms are off,
    ''' the recalculate box is also cleared and cannot be changed, and its handler saves False.
    ''' </summary>
    Private Sub ResetAlarmsControlStates()
        RulesToolStrip.Enabled = chkbAlarms.Checked
        SetDataGridViewEnabled(RulesDataGridView, chkbAlarms.Checked)
        TabControl1.Enabled = chkbAlarms.Checked

        If Not chkbAlarms.Checked Then
            chkbRecalculateAlarmsOnEdit.Checked = False
        End If
        chkbRecalculateAlarmsOnEdit.Enabled = chkbAlarms.Checked
    End Sub

    ''' <summary>
    ''' A grid of Nothing is ignored. Setting Enabled alone leaves the usual colours in place, so
    ''' the styles are changed to match the state.
    ''' </summary>
    Private Shared Sub SetDataGridViewEnabled(grid As DataGridView, enabled As Boolean)
        If grid IsNot Nothing Then
            grid.Enabled = enabled

            If Not enabled Then
                ' Make the GridView look disabled
                grid.DefaultCellStyle.BackColor = SystemColors.Control
                grid.DefaultCellStyle.ForeColor = SystemColors.GrayText

                grid.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Control
                grid.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.GrayText

                ' Header colours set in ColumnHeadersDefaultCellStyle only show when header visual
                ' styles are turned off.
                grid.EnableHeadersVisualStyles = False
                ' The selection colours are set to the normal cell colours, so selected rows do
                ' not stand out while the grid is disabled.
                grid.DefaultCellStyle.SelectionBackColor = grid.DefaultCellStyle.BackColor
                grid.DefaultCellStyle.SelectionForeColor = grid.DefaultCellStyle.ForeColor
            Else
                ' Restore normal look
                grid.DefaultCellStyle.BackColor = SystemColors.Window
                grid.DefaultCellStyle.ForeColor = SystemColors.ControlText

                grid.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Control
                grid.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.ControlText

                grid.DefaultCellStyle.SelectionBackColor = SystemColors.Highlight
                grid.DefaultCellStyle.SelectionForeColor = SystemColors.HighlightText

                ' With visual styles back on, the headers take their look from the theme again.
                grid.EnableHeadersVisualStyles = True
            End If
        End If
    End Sub

End Class
