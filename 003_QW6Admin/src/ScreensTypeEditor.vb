' Lets the user edit a set of application screen flags in a modal dialog from the property grid.
' The dialog is seeded with the current flags, and its flags are returned whatever the dialog
' result, so changes made in the dialog apply even without OK.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports Lorvilor.QualityWindow.Models.Constants
Imports QW.Logging

Public Class ScreensTypeEditor
    Inherits UITypeEditor

    Public Overrides Function GetEditStyle(context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle

        Return UITypeEditorEditStyle.Modal

    End Function

    Public Overrides Function EditValue(context As ITypeDescriptorContext,
                                        provider As IServiceProvider,
                                        value As Object
                                        ) As Object

        If TypeOf (value) Is ApplicationScreenFlags Then

            ' Get the editor service.
            Dim edSvc As IWindowsFormsEditorService =
                provider.GetService(GetType(IWindowsFormsEditorService))
            Using dlg As ScreensTypeEditorDialog _
                = New ScreensTypeEditorDialog

                dlg.Screens = CType(value, ApplicationScreenFlags)
                edSvc.ShowDialog(dlg)

                Return dlg.Screens

            End Using

        End If

        ' Values that are not screen flags skip the dialog and come back unchanged from the base
        ' editor.
        Return MyBase.EditValue(context, provider, value)

    End Function
End Class
