' Routes the editor's shared copy and paste toolbar buttons and menu items to the handlers for
' whichever tab page is active. Handlers are attached when a tab is being selected and detached
' when it is being deselected. Variable copies travel through CopyPasteHelper as lists of
' FieldViewModel. Grid, change-log and text copies use the system clipboard or the editors' own
' Copy and Paste. Grid paste splits clipboard text into lines and tab-separated cells and writes
' each one as if typed. The remaining handlers run toolbar buttons, filter the variable list and
' react to property-grid edits.
Imports System.Reflection
Imports Lorvilor.QualityWindow.Models
Imports ScintillaNET
Imports PELTENOR.Tools

Partial Public Class CompositeApplicationEditor
    Inherits System.Windows.Forms.UserControl

#Region "Paste handlers"

    ''' <summary>
    ''' Inserts the fields held by CopyPasteHelper after the current variable, in their held order,
    ''' then makes the row after the old current row current. Example: the current position is 4, so
    ''' the fields go to 5, 6 and 7, and row 5 (the first pasted) is selected.
    ''' </summary>
    Private Sub VariableViewPasteAfterHandler(sender As Object, e As EventArgs)
        ' GetFields returning Nothing means nothing is held, and the handler does nothing.
        Dim fields = CopyPasteHelper.GetFields()
        If fields IsNot Nothing Then
            Dim position As Integer = VariablesBindingSource.Position + 1
            Dim startPosition = position
            ' Inserts never land before index 2. The clamp moves only the insert point, not
            ' startPosition, which is selected afterwards.
            If position < 2 Then position = 2
            ' Binding is suspended so the grid is not refreshed after every insert. ResetBindings
            ' and ResumeBinding then refresh it once, after all the inserts.
            VariablesBindingSource.SuspendBinding()
            For Each f As FieldViewModel In fields
                ' Each held field is passed through Clone before insertion, so the held list
                ' itself is not inserted.
                InsertNewVariable(CType(f.Clone(), FieldViewModel), position)
                position += 1
            Next
            VariablesBindingSource.ResetBindings(False)
            VariablesBindingSource.ResumeBinding()
            VariablesBindingSource.Position = startPosition
        End If
    End Sub

#End Region

#Region "Copy handlers"

    ''' <summary>
    ''' Copies whole variables rather than cell text. The selected cells are reduced to their
    ''' distinct rows, so a row with three selected cells counts once. Each row's bound
    ''' FieldViewModel is taken, and the list is ordered by VariableNumber. The copied order
    ''' therefore follows variable order, not the order in which the cells were selected.
    ''' </summary>
    Private Sub GridViewCopyVariablesHandler(sender As Object, e As EventArgs)
        Dim rows As New List(Of DataGridViewRow)
        For Each c As DataGridViewCell In GridViewDataGrid.SelectedCells
            Dim r = GridViewDataGrid.Rows(c.RowIndex)
            If Not rows.Contains(r) Then
                rows.Add(r)
            End If
        Next
        Dim models As New List(Of FieldViewModel)
        For Each row As DataGridViewRow In rows
            models.Add(CType(row.DataBoundItem, FieldViewModel))
        Next
        CopyPasteHelper.SetFields(models.OrderBy(Function(t) t.VariableNumber).ToList())
    End Sub

    ''' <summary>
    ''' Selected cells go to the system clipboard in the grid's own clipboard format. When the grid
    ''' yields no content but a cell is being edited, that cell's value is copied as plain text
    ''' instead.
    ''' </summary>
    Private Sub GridViewCopyHandler(sender As Object, e As EventArgs)
        If GridViewDataGrid.GetClipboardContent IsNot Nothing Then
            Clipboard.SetDataObject(GridViewDataGrid.GetClipboardContent)
        ElseIf GridViewDataGrid.IsCurrentCellInEditMode Then
            Clipboard.SetText(CType(GridViewDataGrid.CurrentCell.Value, String))
        End If

    End Sub

#End Region

#Region "Grid View Paste Handler"

    ''' <summary>
    ''' Pastes tabular clipboard text into the grid, starting at the top-left of the selection. Each
    ''' line becomes a row and each tab-separated piece becomes a cell. Anything beyond the
    ''' selection bounds is dropped.
    ''' </summary>
    Private Sub GridViewPasteHandler(sender As Object, e As EventArgs)
        If Clipboard.ContainsText() Then
            '******************************************************************
            'There is no Clipboard.ContainsData method so we will get spreadsheet
            '(or any other two-dimensional text) data using string manipulation.
            '******************************************************************
            Dim rowSplitter As Char() = {vbLf}
            'This works for Excel 2003. You may need to change it for other 
            'versions or applications.
            Dim columnSplitter As Char() = {vbTab}
            'This works for Excel 2003. You may need to change it for other 
            'versions or applications.
            'Get the text from clipboard.
            Dim stringClipboard As String = Clipboard.GetText()
            'Split it into lines.
            Dim tabularText As String() = stringClipboard.Split(rowSplitter)
            '******************************************************************

            'Get the row and column of the selection into which the
            'clipboard content is pasted.
            Dim clipboardCellStartRow As Integer
            Dim clipboardCellStartColumn As Integer
            Dim clipboardCellEndRow As Integer
            Dim clipboardCellEndColumn As Integer

            ' The four bounds are filled from the grid's current selection by GetSelection.
            Extensions.GetSelection(GridViewDataGrid, clipboardCellStartRow, clipboardCellStartColumn, clipboardCellEndRow, clipboardCellEndColumn)

            ' A selection one row high widens the target down to the grid's last row, so
            ' multi-line text can flow downward. Example: row 3 is selected in a 10-row grid, so
            ' the end row becomes 9, and four clipboard lines fill rows 3 to 6.
            If clipboardCellStartRow = clipboardCellEndRow Then
                clipboardCellEndRow = GridViewDataGrid.Rows.Count - 1
            End If

            ' The same widening applies to columns, running out to the grid's last column when
            ' only one column is selected.
            If clipboardCellStartColumn = clipboardCellEndColumn Then
                clipboardCellEndColumn = GridViewDataGrid.Columns.Count - 1
            End If

            Dim startRow As Integer = clipboardCellStartRow
            Dim startColumn As Integer = clipboardCellStartColumn

            ' Any edit in progress is cancelled first, so its uncommitted text is discarded rather
            ' than committed over pasted values.
            If GridViewDataGrid.IsCurrentCellInEditMode Then
                GridViewDataGrid.CancelEdit()
            End If
            'Loop through the lines, split them into cells and place the values in the corresponding cell.
            For lineNumber As Integer = 0 To tabularText.GetLength(0) - 1 Step +1
                'Check to see if we've processed all rows of the spreadsheet or if the 
                'current row exceeds the last row of the selection which can be pasted.
                If startRow + lineNumber > clipboardCellEndRow Then
                    ' Lines past the end row are ignored, even when the clipboard holds more of
                    ' them.
                    Exit For
                End If
                'If the current line is not an empty string, Split the string into cells and populate the datagridview
                If Not String.IsNullOrEmpty(tabularText(lineNumber)) Then
                    ' Empty lines are skipped but still use up a row, because the row is computed
                    ' from lineNumber.
                    Dim cells As String() = tabularText(lineNumber).Split(columnSplitter)
                    'Loop through the string array.
                    For stringColumn As Integer = 0 To cells.GetLength(0) - 1 Step 1
                        'Check to see if we've processed all columns of the spreadsheet
                        'or if the current column exceeds the last column of the selection which can be pasted.
                        If startColumn + stringColumn > clipboardCellEndColumn Then
                            ' Cells past the end column on this line are dropped.
                            Exit For
                        End If
                        ' Any failure, such as text the cell cannot parse, shows a message and
                        ' abandons the rest of the paste. Cells already written keep their new
                        ' values.
                        Try
                            'Paste the clipboard
                            GridViewDataGrid.CurrentCell = GridViewDataGrid(startColumn + stringColumn, startRow + lineNumber)
                            ' Passing True to BeginEdit selects the whole contents of the editing
                            ' control before the value is replaced.
                            GridViewDataGrid.BeginEdit(True)
                            ' Parsed as typed text is, and shown in the editing control before EndEdit
                            ' commits it: Mono's grid, unlike .NET's, does neither by itself.
                            GridViewDataGrid.CurrentCell.Value = GridViewDataGrid.CurrentCell.ParseFormattedValue(cells(stringColumn), GridViewDataGrid.CurrentCell.InheritedStyle, Nothing, Nothing)
                            GridViewDataGrid.RefreshEdit()
                            GridViewDataGrid.EndEdit()
                        Catch ex As Exception
                            ' The exception message is shown under the application title.
                            MessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return
                        End Try
                    Next
                End If
            Next
        End If
    End Sub

#End Region

#Region "General View Copy handler"

    ''' <summary>
    ''' Copies the selected property's value as text into CopyPasteHelper, not onto the system
    ''' clipboard. Nothing in this file pastes it back.
    ''' </summary>
    Private Sub GeneralViewCopyHandler(sender As Object, e As EventArgs)
        Dim prop = TemplateViewPropertyGrid.SelectedGridItem
        CopyPasteHelper.SetText(CType(prop.Value, String))
    End Sub

#End Region

#Region "Script handlers"

    ''' <summary>
    ''' The script editor's own Copy and Paste handle its selection and caret.
    ''' </summary>
    Private Sub ScriptViewCopyHandler(sender As Object, e As EventArgs)
        ScriptEditor1.Copy()

    End Sub

    Private Sub ScriptViewPasteHandler(sender As Object, e As EventArgs)
        ScriptEditor1.Paste()
    End Sub

#End Region

#Region "ChangeLogs"

    ''' <summary>
    ''' Copies the selected change-log cells. With nothing to copy, the clipboard is left untouched.
    ''' </summary>
    Private Sub ChangeLogCopyHandler(sender As Object, e As EventArgs)
        Dim content = ChangeLogDataGridView.GetClipboardContent
        If content IsNot Nothing Then
            Clipboard.SetDataObject(content)
        End If
    End Sub

    ''' <summary>
    ''' Paste buttons on the change-log tab only show this notice.
    ''' </summary>
    Private Sub ChangeLogPasteHandler(sender As Object, e As EventArgs)
        MessageBox.Show("Pasting to the change log is not supported.")
    End Sub

#End Region

#Region "Message Logs view Copy/Paste handlers"

    ''' <summary>
    ''' The message-log tab hands copy and paste to the text editor control.
    ''' </summary>
    Private Sub MessageLogCopyHandler(sender As Object, e As EventArgs)
        TextFileEditor1.Copy()
    End Sub

    Private Sub MessageLogPasteHandler(sender As Object, e As EventArgs)
        TextFileEditor1.Paste()
    End Sub

#End Region


    ''' <summary>
    ''' The tab control raises Deselecting for the old tab before Selecting for the new one.
    ''' Handlers for the old tab are therefore removed before the new tab's are added.
    ''' </summary>
    Private Sub PropertiesTabControl_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles PropertiesTabControl.Selecting
        WireEventHandlers(e.TabPage)
    End Sub

    Private Sub PropertiesTabControl_Deselecting(sender As Object, e As TabControlCancelEventArgs) Handles PropertiesTabControl.Deselecting
        UnWireEventHandlers(e.TabPage)
    End Sub

    ''' <summary>
    ''' The two paste-variable menu items are attached on every tab switch and detached on every
    ''' deselection, so they stay attached once across a switch. The shared Copy and Paste controls
    ''' get per-tab handlers. The template tab attaches no paste handler, so paste does nothing
    ''' there. Tabs not listed here get only the paste-variable items. Any change here needs the
    ''' matching change in UnWireEventHandlers, or a delegate added twice will run twice per click.
    ''' </summary>
    Private Sub WireEventHandlers(view As System.Windows.Forms.TabPage)
        AddHandler PasteVariableToolStripMenuItem.Click, AddressOf VariableViewPasteHandler
        AddHandler PasteVariableAfterToolStripMenuItem.Click, AddressOf VariableViewPasteAfterHandler
        If view Is VariableViewTabPage Then
            AddHandler CopyVariableToolStripMenuItem.Click, AddressOf VariableViewCopyHandler
            AddHandler CopyToolStripButton.Click, AddressOf VariableViewCopyHandler
            AddHandler PasteToolStripButton.Click, AddressOf VariableViewPasteHandler
        ElseIf view Is GridViewTabPage Then
            AddHandler CopyVariableToolStripMenuItem.Click, AddressOf GridViewCopyVariablesHandler
            AddHandler CopyToolStripButton.Click, AddressOf GridViewCopyHandler
            AddHandler CopyDataToolStripMenuItem.Click, AddressOf GridViewCopyHandler
            AddHandler PasteDataToolStripMenuItem.Click, AddressOf GridViewPasteHandler
            AddHandler PasteToolStripButton.Click, AddressOf GridViewPasteHandler
        ElseIf view Is TemplateViewTabPage Then
            AddHandler CopyDataToolStripMenuItem.Click, AddressOf GeneralViewCopyHandler
            AddHandler CopyToolStripButton.Click, AddressOf GeneralViewCopyHandler
        ElseIf view Is ScriptTabPage Then
            AddHandler CopyDataToolStripMenuItem.Click, AddressOf ScriptViewCopyHandler
            AddHandler PasteDataToolStripMenuItem.Click, AddressOf ScriptViewPasteHandler
            AddHandler CopyToolStripButton.Click, AddressOf ScriptViewCopyHandler
            AddHandler PasteToolStripButton.Click, AddressOf ScriptViewPasteHandler
        ElseIf view Is ChangeLogTabPage Then
            AddHandler CopyDataToolStripMenuItem.Click, AddressOf ChangeLogCopyHandler
            AddHandler CopyToolStripButton.Click, AddressOf ChangeLogCopyHandler
            AddHandler PasteToolStripButton.Click, AddressOf ChangeLogPasteHandler
            AddHandler PasteDataToolStripMenuItem.Click, AddressOf ChangeLogPasteHandler
        ElseIf view Is MessageLogTabPage Then
            AddHandler CopyDataToolStripMenuItem.Click, AddressOf MessageLogCopyHandler
            AddHandler PasteDataToolStripMenuItem.Click, AddressOf MessageLogPasteHandler
            AddHandler CopyToolStripButton.Click, AddressOf MessageLogCopyHandler
            AddHandler PasteToolStripButton.Click, AddressOf MessageLogPasteHandler
        End If
    End Sub

    ''' <summary>
    ''' Mirrors WireEventHandlers tab by tab. RemoveHandler for a delegate that is not attached does
    ''' nothing.
    ''' </summary>
    Private Sub UnWireEventHandlers(view As System.Windows.Forms.TabPage)
        RemoveHandler PasteVariableToolStripMenuItem.Click, AddressOf VariableViewPasteHandler
        RemoveHandler PasteVariableAfterToolStripMenuItem.Click, AddressOf VariableViewPasteAfterHandler
        If view Is VariableViewTabPage Then
            RemoveHandler CopyToolStripButton.Click, AddressOf VariableViewCopyHandler
            RemoveHandler CopyVariableToolStripMenuItem.Click, AddressOf VariableViewCopyHandler
            RemoveHandler PasteToolStripButton.Click, AddressOf VariableViewPasteHandler
        ElseIf view Is GridViewTabPage Then
            RemoveHandler CopyVariableToolStripMenuItem.Click, AddressOf GridViewCopyVariablesHandler
            RemoveHandler CopyToolStripButton.Click, AddressOf GridViewCopyHandler
            RemoveHandler PasteToolStripButton.Click, AddressOf GridViewPasteHandler
            RemoveHandler CopyDataToolStripMenuItem.Click, AddressOf GridViewCopyHandler
            RemoveHandler PasteDataToolStripMenuItem.Click, AddressOf GridViewPasteHandler
        ElseIf view Is TemplateViewTabPage Then
            RemoveHandler CopyToolStripButton.Click, AddressOf GeneralViewCopyHandler
            RemoveHandler CopyDataToolStripMenuItem.Click, AddressOf GeneralViewCopyHandler
        ElseIf view Is ScriptTabPage Then
            RemoveHandler CopyToolStripButton.Click, AddressOf ScriptViewCopyHandler
            RemoveHandler PasteToolStripButton.Click, AddressOf ScriptViewPasteHandler
            RemoveHandler CopyDataToolStripMenuItem.Click, AddressOf ScriptViewCopyHandler
            RemoveHandler PasteDataToolStripMenuItem.Click, AddressOf ScriptViewPasteHandler
        ElseIf view Is ChangeLogTabPage Then
            RemoveHandler CopyToolStripButton.Click, AddressOf ChangeLogCopyHandler
            RemoveHandler PasteToolStripButton.Click, AddressOf ChangeLogPasteHandler
            RemoveHandler CopyDataToolStripMenuItem.Click, AddressOf ChangeLogCopyHandler
            RemoveHandler PasteDataToolStripMenuItem.Click, AddressOf ChangeLogPasteHandler
        ElseIf view Is MessageLogTabPage Then
            RemoveHandler CopyToolStripButton.Click, AddressOf MessageLogCopyHandler
            RemoveHandler PasteToolStripButton.Click, AddressOf MessageLogPasteHandler
            RemoveHandler CopyDataToolStripMenuItem.Click, AddressOf MessageLogCopyHandler
            RemoveHandler PasteDataToolStripMenuItem.Click, AddressOf MessageLogPasteHandler
        End If
    End Sub

    ''' <summary>
    ''' Rebinds the variable list to either the full field list or a filtered one. The search text
    ''' is upper-cased before it is passed to Filter, and an empty or Nothing text restores the full
    ''' list.
    ''' </summary>
    Private Sub FilterTextChanged(sender As Object, e As EventArgs) Handles FilterToolstripTextBox.TextChanged
        Dim searchText = DirectCast(sender, SearchToolStripTextBox)
        ' Mono leaves the position past the end of a shorter list (.NET moves it back), so the
        ' first row is made current beforehand.
        Me.VariablesBindingSource.Position = 0
        ' The data source is swapped while binding is suspended, and ResumeBinding refreshes the
        ' bound controls once.
        Me.VariablesBindingSource.SuspendBinding()
        Dim searchCriteria = If(searchText.Text, "").ToUpper()
        If String.IsNullOrEmpty(searchCriteria) Then
            Me.VariablesBindingSource.DataSource = Me.ViewModel.Fields
        Else
            Me.VariablesBindingSource.DataSource = Me.ViewModel.Fields.Filter(searchCriteria)
        End If
        Me.VariablesBindingSource.ResumeBinding()
    End Sub

    ''' <summary>
    ''' Opens the script editor limited to this application's script. The file name is derived from
    ''' the application file by ChangeQWExtension with "QWX", and the Using block disposes the
    ''' dialog once it closes.
    ''' </summary>
    Private Sub ScriptToolStripButton_Click(sender As Object, e As EventArgs) Handles ScriptToolStripButton.Click
        Dim filename = ModelUtils.ChangeQWExtension(ViewModel.FileName, "QWX")
        Using dlg As New ScriptEditorDialog
            dlg.EditCurrentApplicationScriptOnly = True
            dlg.FileName = filename
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Archiving is delegated to the shared AdminViewModel instance for the current file.
    ''' </summary>
    Private Sub ArchiveApplicationToolstripButton_Click(sender As Object, e As EventArgs) Handles ArchiveApplicationToolstripButton.Click
        AdminViewModel.Instance.ShowArchiveDialog(ViewModel.FileName)
    End Sub

    ''' <summary>
    ''' The properties dialog receives this editor's ViewModel and is modal to the editor.
    ''' </summary>
    Private Sub ApplicationPropertiesToolstripButton_Click(sender As Object, e As EventArgs) Handles ApplicationPropertiesToolstripButton.Click
        Using dlg As New ApplicationPropertiesDialog
            dlg.ViewModel = Me.ViewModel
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Opens help at the topic named here.
    ''' </summary>
    Private Sub HelpToolStripButton_Click(sender As Object, e As EventArgs) Handles HelpToolStripButton.Click
        AdminViewModel.Instance.ShowHelp("Maintain Applications")
    End Sub

    ''' <summary>
    ''' HasFlag with the combined value needs both Ctrl and Shift held, so only Ctrl+Shift+C and
    ''' Ctrl+Shift+V reach the handlers. Plain Ctrl+C and Ctrl+V are not handled here.
    ''' </summary>
    Private Sub GridViewDataGrid_KeyUp(sender As Object, e As KeyEventArgs) Handles GridViewDataGrid.KeyUp
        If e.Modifiers.HasFlag(Keys.Control Or Keys.Shift) Then
            If e.KeyCode = Windows.Forms.Keys.C Then
                GridViewCopyHandler(Me.GridViewDataGrid, EventArgs.Empty)
            ElseIf e.KeyCode = Keys.V Then
                GridViewPasteHandler(Me.GridViewDataGrid, EventArgs.Empty)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Checking the button collapses the second panel of the active tab's split container, and
    ''' unchecking shows it again. Only the variable, template and grid tabs respond, and nothing
    ''' here reapplies the state when the tab changes.
    ''' </summary>
    Private Sub HelpPanelToolStripButton_CheckedChanged(sender As Object, e As EventArgs) Handles HelpPanelToolStripButton.CheckedChanged
        Dim isChecked = CType(sender, ToolStripButton).Checked
        If PropertiesTabControl.SelectedTab Is VariableViewTabPage Then
            VariableViewSplitContainer.Panel2Collapsed = isChecked
        ElseIf PropertiesTabControl.SelectedTab Is TemplateViewTabPage Then
            TemplateViewSplitContainer.Panel2Collapsed = isChecked
        ElseIf PropertiesTabControl.SelectedTab Is GridViewTabPage Then
            GridViewSplitContainer.Panel2Collapsed = isChecked
        End If
    End Sub

    ''' <summary>
    ''' Starts QW6.EXE through Utils.StartProcess, passing this application's file name and the
    ''' install path.
    ''' </summary>
    Private Sub OpenInQWButton_Click(sender As Object, e As EventArgs) Handles OpenInQWButton.Click
        Utils.StartProcess("QW6.EXE", _ViewModel.FileName, Utils.GetInstallPath(), "Open")
    End Sub

    ''' <summary>
    ''' A Length change redraws the grid so the other shown values are read again. A LookupField
    ''' change on a field with a PopupFile moves the selection to CompanionDataField, when the grid
    ''' has that item.
    ''' </summary>
    Private Sub VariableViewPropertyGrid_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles VariableViewPropertyGrid.PropertyValueChanged
        If e.ChangedItem.PropertyDescriptor.Name = "Length" Then
            VariableViewPropertyGrid.Refresh()
        ElseIf e.ChangedItem.PropertyDescriptor.Name = "LookupField" Then
            Dim field = GetFieldModelFromSelectedObject(VariableViewPropertyGrid)
            If field IsNot Nothing AndAlso Not String.IsNullOrEmpty(field.PopupFile) Then
                Dim contextField = FindGridItemByPropertyName(VariableViewPropertyGrid, "CompanionDataField")
                If contextField IsNot Nothing Then VariableViewPropertyGrid.SelectedGridItem = contextField
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each time the documents tab is selected, the documents view is pointed at the current
    ''' application's file. The value is Nothing when no application is current.
    ''' </summary>
    Private Sub PropertiesTabControl_Selected(sender As Object, e As TabControlEventArgs)
        If e.TabPage Is DocumentsTabPage Then
            ApplicationDocumentsView.ApplicationFileName = AdminViewModel.Instance.CurrentApplication?.FileName
        End If
    End Sub

    ''' <summary>
    ''' The support-actions dialog gets this application's file name and name and is disposed when
    ''' it closes.
    ''' </summary>
    Private Sub SupportActionsStripButton_Click(sender As Object, e As EventArgs)
        Using dialog = New PELTENOR.Tools.Support.Application.AppSupportActionsDialog(ViewModel.FileName, ViewModel.Name)
            dialog.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Shows audit logs for this application's file, filtered to application entries.
    ''' </summary>
    Private Sub AuditLogsStripButton_Click(sender As Object, e As EventArgs)

        AdminViewModel.Instance.ShowAuditLogsDialog(_ViewModel.FileName, PELTENOR.UI.WinForms.Features.AuditLogs.AuditLogTypeFilter.Application)
    End Sub
End Class
