' A validation exception that also carries the smallest popup length the failed check needs. Each
' constructor matches one ValidationException constructor (message only, field name, variable
' number, or inner exception) and then stores the extra length. The Integer and String overloads
' are told apart by the type of the second argument.
Imports System.Security.Permissions

Public Class PopupLengthValidationException
	Inherits ValidationException
	
	Private _minPopupLength As Integer = -1
	
	Public Sub New(message As String, minPopupLength As Integer)
		MyBase.New(message)
		_minPopupLength = minPopupLength
	End Sub
	
	Public Sub New(message As String, fieldName As String, minPopupLength As Integer)
		MyBase.New(message, fieldName)
		_minPopupLength = minPopupLength
	End Sub
	
	Public Sub New(message As String, varNumber As Integer, minPopupLength As Integer)
		MyBase.New(message, varNumber)
		_minPopupLength = minPopupLength
	End Sub
	
	Public Sub New(message As String, innerException As System.Exception, minPopupLength As Integer)
		MyBase.New(message, innerException)
		_minPopupLength = minPopupLength
	End Sub
	
	Public ReadOnly Property MinPopupLength As Integer
		Get
			Return _minPopupLength
		End Get
	End Property
End Class
