' A property-grid editor that opens a modal dialog for choosing a program and its arguments, and
' returns them as one command-line string. EditValue gets the editor service from the provider and
' shows the dialog through it. The Finally block disposes the dialog whether the user confirms or
' cancels.
Imports System
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Runtime.InteropServices

<ComVisible(False)> _
Public Class BatchFileNameEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
                                        ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        Dim frmEditor As BatchFileNameEditorDialog
        Dim objService As IWindowsFormsEditorService

        objService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)

        frmEditor = New BatchFileNameEditorDialog()

        Try
            If objService.ShowDialog(frmEditor) = DialogResult.OK Then
                ' Trim removes the joining space when arguments are empty; for example, "run.bat"
                ' with "" gives "run.bat".
                Return (frmEditor.ProgramFileName & " " & frmEditor.ProgramArguments).Trim()
            Else
                ' Cancelling returns the incoming value, so the property stays as it was.
                Return value
            End If

        Finally
            If Not frmEditor Is Nothing Then
                frmEditor.Dispose()
                frmEditor = Nothing
            End If

        End Try

    End Function

End Class
