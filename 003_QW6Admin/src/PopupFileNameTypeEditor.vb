' Opens a modal file name dialog from a property grid entry, seeded with the current value, and
' returns the chosen name only when the user confirms with OK. Cancelling, a missing editor
' service, or any exception, which is logged, falls through to the base editor's result instead.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Design
Imports QW.Logging

<ComVisible(False)>
Public Class PopupFileNameTypeEditor
    Inherits UITypeEditor

    Private ReadOnly _Logger As QWLogger = New QWLogger(GetType(PopupFileNameTypeEditor))

    Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle

        Return UITypeEditorEditStyle.Modal

    End Function

    Public Overrides Function EditValue(context As ITypeDescriptorContext,
                                        provider As IServiceProvider,
                                        value As Object
                                        ) As Object

        Try

            ' Get the editor service.
            Dim edSvc As IWindowsFormsEditorService =
            provider.GetService(GetType(IWindowsFormsEditorService))
            If edSvc IsNot Nothing Then
                Using dlg As PopupFileNameTypeEditorDialog _
                    = New PopupFileNameTypeEditorDialog

                    ' The dialog starts from the property's current text, so confirming without
                    ' changes hands back the same name.
                    dlg.SelectedFileName = CStr(value)
                    If edSvc.ShowDialog(dlg) = DialogResult.OK Then
                        Return dlg.SelectedFileName
                    End If
                End Using
            End If

        Catch ex As Exception

            _Logger.LogError(ex, "[{name}], Error editing value.", "EditValue")

        End Try

        ' Reached on cancel, on a missing service or after an error; the base UITypeEditor returns
        ' the value passed in, so the property keeps its old value.
        Return MyBase.EditValue(context, provider, value)

    End Function

End Class
