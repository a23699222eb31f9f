' Runs after an application is bound. For each checkbox or drop-down field it lets
' EnsurePopupLengthIsEnough adjust the length. If the length changed, the old length becomes the
' field's display length. One message box appears only if at least one field changed.
Imports DotNETFieldType = Lorvilor.QualityWindow.Models.Constants.FieldType

Public Class PopupLengthApplicationBindPostProcessor
	Implements IApplicationBindPostProcessor

	Public Sub Process(ByVal viewModel As ApplicationViewModel) Implements IApplicationBindPostProcessor.Process
		
		If viewModel Is Nothing Then
			Return
		End If
		
		Dim didChange = False
		
		For Each field In viewModel.Fields
			If field.Type = DotNETFieldType.CheckBox OrElse field.Type = DotNETFieldType.DropDown Then
				Dim oldLength = field.Length
				field.EnsurePopupLengthIsEnough(False)
				
				If field.Length <> oldLength Then
                    ' Keeps the logsheet showing the same amount of text it showed before the
                    ' length changed.
                    field.DisplayLength = oldLength
					didChange = True
				End If
			End If
		Next
		
		If didChange Then
			MessageBox.Show(String.Format("This application now uses a new ""Display Length"" setting for popups.{0}{1}It controls how much text appears in the logsheet without changing the actual data.",
				vbCrLf,vbCrLf),"Popup Display Lengths Updated",MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If
	End Sub
End Class
