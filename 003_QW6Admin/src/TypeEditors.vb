Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>
''' Edits a longer text (e.g. a command) in a multi-line drop-down box.
''' </summary>
Public Class StringEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        ' DropDown makes the grid show an arrow button, and clicking it calls EditValue.
        Return UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
        Dim svc = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        ' Without the grid's editor service there is no drop-down to show, so the value comes back
        ' unchanged.
        If svc Is Nothing Then Return value
        Using box As New TextBox With {.Multiline = True, .AcceptsReturn = True, .ScrollBars = ScrollBars.Both, .Size = New Size(320, 160), .Text = CStr(value)}
            ' DropDownControl returns when the drop-down closes. The box's text is then returned
            ' as the new value, so there is no cancel path, and a Nothing value comes back as an
            ' empty string.
            svc.DropDownControl(box)
            Return box.Text
        End Using
    End Function
End Class

''' <summary>
''' A connection string is edited as text.
''' </summary>
Public Class ConnectionStringEditor
    Inherits StringEditor
End Class

Public Class HelpFileEditor
    Inherits FilterFileNameEditor

    Public Overrides Function GetDialogFilter() As String
        ' Each filter entry is a label and its patterns separated by "|". The second entry lets
        ' the user pick any file.
        Return "Help Files (*.htm;*.html;*.chm;*.txt)|*.htm;*.html;*.chm;*.txt|All Files (*.*)|*.*"
    End Function
End Class

''' <summary>
''' The user's directory file.
''' </summary>
Public Class UserDataEditor
    Inherits FilterFileNameEditor

    Public Overrides Function GetDialogFilter() As String
        ' Only one label and pattern pair is given, so the dialog offers just .DIR and .DIR6
        ' files.
        Return "Directory Files |*.DIR;*.DIR6"
    End Function
End Class

''' <summary>
''' Sets a password through SetPasswordDialog; the property setter stores it.
''' </summary>
Public Class SecurityPasswordTypeEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
        Dim svc = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        If svc Is Nothing Then Return value
        Using dlg As New SetPasswordDialog()
            ' Cancel returns the old value, so the grid sees no change.
            Return If(svc.ShowDialog(dlg) = DialogResult.OK, dlg.Password, value)
        End Using
    End Function
End Class

''' <summary>
''' Ticks the flags of a security level in a drop-down list.
''' </summary>
Public Class SecurityTypeEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
        Dim svc = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        ' The value is needed to know which enum type to list and to convert back to.
        If svc Is Nothing OrElse value Is Nothing Then Return value
        Dim list As New CheckedListBox With {.CheckOnClick = True, .BorderStyle = BorderStyle.None}
        For Each flag In [Enum].GetValues(value.GetType())
            ' Zero flags are skipped because (v And 0) = 0 would always tick them. A flag is
            ' ticked when all its bits are in the value. With value 5, flag 1 and flag 4 are
            ' ticked, flag 2 is not, and flag 3 is not either, because 5 And 3 = 1.
            If CLng(flag) <> 0 Then list.Items.Add(flag, (CLng(value) And CLng(flag)) = CLng(flag))
        Next
        svc.DropDownControl(list)
        ' The result is built from the ticks alone, so with value 5 and flag 1 unticked it becomes
        ' 4. Bits of value that belong to no listed flag are dropped.
        Dim result As Long = 0
        For Each flag In list.CheckedItems
            result = result Or CLng(flag)
        Next
        ' Enum.ToObject turns the Long back into the property's own enum type.
        Return [Enum].ToObject(value.GetType(), result)
    End Function
End Class
