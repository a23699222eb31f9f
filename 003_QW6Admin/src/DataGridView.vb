Imports System.ComponentModel

''' <summary>
'''		A datagridview text column whose values are input as passwords
''' </summary>
''' <remarks>
'''		The class replaces cell values with a fixed password character
'''		when painting values to the screen
''' </remarks>
Public Class DataGridViewPasswordColumn
	Inherits DataGridViewTextBoxColumn

	Dim _cellTemplate As DataGridViewPasswordCell

	''' <summary>
	'''		Use the DataGridViewPasswordCell as the template for editing/viewing 
	'''		password values
	''' </summary>
	Public Overrides Property CellTemplate() As DataGridViewCell
		Get
			If (_cellTemplate Is Nothing) Then
				_cellTemplate = New DataGridViewPasswordCell()
			End If
			Return _cellTemplate
		End Get
		Set(ByVal value As DataGridViewCell)
			' The template is fixed to the password cell; assigning any template throws.
			Throw New NotSupportedException()
		End Set
	End Property

End Class
''' <summary>
'''		Provides a text entry/view control for string cell values that 
'''		must be treated as passwords
''' </summary>
''' <remarks>
'''		Cell values are substituted for dots, the same technique used by web
'''		password input values
''' </remarks>
Public Class DataGridViewPasswordCell
	Inherits DataGridViewTextBoxCell
	Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, _
		ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As TypeConverter, _
		ByVal formattedValueTypeConverter As TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object

		' Any non-blank value shows as eight ● characters whatever its length, so the length stays
		' hidden too. Null, empty or whitespace values use normal formatting.
		If (Not TypeOf value Is DBNull AndAlso Not String.IsNullOrWhiteSpace(CType(value, String))) Then
			Return New String(Convert.ToChar(9679), 8)
		Else
			Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
		End If
	End Function

End Class
