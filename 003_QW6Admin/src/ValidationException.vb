Imports System.Security.Permissions

''' <summary> 
''' Validation error is a special kind of error which occures on validation phase.
''' </summary>
Public Class ValidationException
    Inherits System.Exception
    ''' <summary>
    ''' -1 means no variable is attached. FormatMessage adds the variable prefix only when this is 0
    ''' or above, so variable 0 is a valid target.
    ''' </summary>
    Private _varNumber As Integer = -1
    Private _fieldName As String
    Public Property IsDuplicate As Boolean = False
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, varNumber As Integer)
        MyBase.New(message)
        _varNumber = varNumber
    End Sub

    Public Sub New(message As String, fieldName As String)
        MyBase.New(message)
        _fieldName = fieldName
    End Sub

    Public Sub New(message As String, innerException As System.Exception)
        MyBase.New(message, innerException)
    End Sub

    Public Overrides ReadOnly Property Message() As String
        Get
            Return FormatMessage(MyBase.Message)
        End Get
    End Property

    ''' <summary>
    ''' The variable number wins over the field name. For example, variable 7 with "Too long" reads
    ''' "Validation error on variable 'V7'", then a blank line, then "Too long". The base message
    ''' itself is never changed.
    ''' </summary>
    Private Function FormatMessage(message As String) As String
        If _varNumber > -1 Then
            message = $"Validation error on variable 'V{VarNumber}'" & vbCrLf & vbCrLf & message
        ElseIf Not String.IsNullOrEmpty(_fieldName) Then
            message = $"Validation error on '{FieldName}'" & vbCrLf & vbCrLf & message

        End If
        Return message
    End Function


    ''' <summary> 
    ''' Gets Variable number connected with the validation error.
    ''' </summary>
    Public ReadOnly Property VarNumber() As Integer
        Get
            Return _varNumber
        End Get
    End Property


    ''' <summary> 
    ''' Gets Field name connected with the validation error.
    ''' </summary>
    Public ReadOnly Property FieldName() As String
        Get
            Return _fieldName
        End Get
    End Property


End Class
