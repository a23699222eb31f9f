' Edits a zone limit property from a property grid through a modal LimitEditorDialog. EditValue
' gets the editor service and the owning FieldViewModel from the context, seeds the dialog with
' the current value, and offers each Fixed limit of that field as a base for an expression. On OK
' the result is one of three things: a new limit computed from the chosen base plus or minus an
' offset, the dialog's limit written into all seven limits of the field, or the dialog's limit
' alone. If the dialog is cancelled, or the chosen base is not Fixed, the original value is
' returned.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports Lorvilor.QualityWindow.Models

Public MustInherit Class LimitEditor
    Inherits UITypeEditor

    ''' <summary>
    ''' Modal makes the property grid show an ellipsis button that opens the dialog.
    ''' </summary>
    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext,
                                       ByVal provider As System.IServiceProvider,
                                       ByVal value As Object) As Object
        Dim svc As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        Dim field As FieldViewModel
        Dim isArrayItem As Boolean
        Dim baseLimit As ZoneLimitViewModel = Nothing

        ' Without the service, context or instance no dialog can be shown, so the base editor
        ' handles the value.
        If svc Is Nothing Then
            Return MyBase.EditValue(context, provider, value)
        End If

        If context Is Nothing Then
            Return MyBase.EditValue(context, provider, value)
        End If

        If context.Instance Is Nothing Then
            Return MyBase.EditValue(context, provider, value)
        End If

        isArrayItem = False
        ' An array instance means an element of an array is being edited; there is no owning
        ' field, so expressions are disabled and the dialog starts empty.
        If context.Instance.GetType.IsArray Then
            isArrayItem = True
            field = Nothing
        Else
            field = CType(context.Instance, FieldViewModel)
        End If

        Using editLimit As New LimitEditorDialog()
            editLimit.Text = context.PropertyDescriptor.Name & " Limit Editor"

            If isArrayItem Then
                editLimit.EnableExpressionMethod = False
                editLimit.LimitValue = Nothing
            Else
                editLimit.EnableExpressionMethod = True
                editLimit.LimitValue = CType(value, ZoneLimitViewModel).Clone

                If field.USL.Type = ZoneLimitType.Fixed Then
                    editLimit.AddExpressionLimit("USL")
                End If
                If field.UCL.Type = ZoneLimitType.Fixed Then
                    editLimit.AddExpressionLimit("UCL")
                End If
                If field.UWL.Type = ZoneLimitType.Fixed Then
                    editLimit.AddExpressionLimit("UWL")
                End If
                If field.TGT.Type = ZoneLimitType.Fixed Then
                    editLimit.AddExpressionLimit("TGT")
                End If
                If field.LWL.Type = ZoneLimitType.Fixed Then
                    editLimit.AddExpressionLimit("LWL")
                End If
                If field.LCL.Type = ZoneLimitType.Fixed Then
                    editLimit.AddExpressionLimit("LCL")
                End If
                If field.LSL.Type = ZoneLimitType.Fixed Then
                    editLimit.AddExpressionLimit("LSL")
                End If
            End If

            If svc.ShowDialog(editLimit) = DialogResult.OK Then
                If editLimit.ExpressionUsed Then
                    Select Case editLimit.ExpressionLimitName
                        Case "USL"
                            baseLimit = field.USL
                        Case "UCL"
                            baseLimit = field.UCL
                        Case "UWL"
                            baseLimit = field.UWL
                        Case "TGT"
                            baseLimit = field.TGT
                        Case "LWL"
                            baseLimit = field.LWL
                        Case "LCL"
                            baseLimit = field.LCL
                        Case "LSL"
                            baseLimit = field.LSL
                    End Select

                    If baseLimit IsNot Nothing AndAlso baseLimit.Type = ZoneLimitType.Fixed Then
                        If editLimit.ExpressionOperator = "+" Then
                            ' + binds tighter than &, so the sum is computed before concatenation:
                            ' a base of 10 and an offset of 2 give "F12".
                            Return ZoneLimitViewModel.Parse("F" & baseLimit.Value + editLimit.ExpressionValue)
                        Else
                            Return ZoneLimitViewModel.Parse("F" & baseLimit.Value - editLimit.ExpressionValue)
                        End If
                    End If
                ElseIf editLimit.ApplyToAll AndAlso field IsNot Nothing Then
                    ' Each of the seven limits gets its own Clone call rather than sharing one
                    ' reference, and the dialog value is also returned for the edited property.
                    field.USL = DirectCast(editLimit.LimitValue, ICloneable).Clone
                    field.UCL = DirectCast(editLimit.LimitValue, ICloneable).Clone
                    field.UWL = DirectCast(editLimit.LimitValue, ICloneable).Clone
                    field.TGT = DirectCast(editLimit.LimitValue, ICloneable).Clone
                    field.LWL = DirectCast(editLimit.LimitValue, ICloneable).Clone
                    field.LCL = DirectCast(editLimit.LimitValue, ICloneable).Clone
                    field.LSL = DirectCast(editLimit.LimitValue, ICloneable).Clone
                    Return editLimit.LimitValue
                Else
                    Return editLimit.LimitValue
                End If
            End If

        End Using

        ' Reached on cancel and on unusable expressions; returning value leaves the property
        ' unchanged.
        Return value
    End Function

End Class
