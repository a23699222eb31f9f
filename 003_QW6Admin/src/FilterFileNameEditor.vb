' A file-name editor for the property grid that builds and shows its own open-file dialog instead
' of calling the base class. EditValue creates the dialog, configures it through InitializeDialog
' and seeds it with the current value. It returns the chosen path, or the old value on cancel.
' Subclasses can override GetDialogFilter to narrow the file types offered.
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.InteropServices
<ComVisible(False)> _
Public Class FilterFileNameEditor
    Inherits FileNameEditor

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return MyBase.GetEditStyle(context)
    End Function

    Protected Overrides Sub InitializeDialog(ByVal openFileDialog As System.Windows.Forms.OpenFileDialog)
        ' Mono's FileNameEditor.InitializeDialog throws NotImplementedException; .NET's sets this title and a filter (set below).
        openFileDialog.Title = "Open File"

        ' With CheckFileExists off, the user can type a path to a file that does not exist yet.
        openFileDialog.CheckFileExists = False
        openFileDialog.Multiselect = False
        ' The starting folder is the process's current directory at the moment the dialog opens.
        openFileDialog.InitialDirectory = System.Environment.CurrentDirectory
        openFileDialog.Filter = GetDialogFilter()

    End Sub

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
                                        ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        ' Mono's FileNameEditor.EditValue throws NotImplementedException: the dialog is shown here, as .NET's shows it.
        Using dialog As New OpenFileDialog()
            InitializeDialog(dialog)
            dialog.FileName = CStr(value)
            Return If(dialog.ShowDialog() = DialogResult.OK, dialog.FileName, value)
        End Using
    End Function

    ''' <summary>
    ''' A filter is a list of "label|pattern" pairs; this default offers a single entry that matches
    ''' every file.
    ''' </summary>
    Public Overridable Function GetDialogFilter() As String
        Return "All Files (*.*)|*.*"
    End Function

End Class
