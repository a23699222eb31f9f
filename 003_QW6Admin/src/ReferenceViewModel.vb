' Plain holder for one reference, with its type, type name, display and internal property names,
' and value. DisplayName attributes give the labels shown for the public properties. Setters only
' store values: no change events are raised and the class does not derive from BaseViewModel.
Imports System.ComponentModel

Public Class ReferenceViewModel

    Private _type As String = ""
    Private _typeName As String = ""
    <DisplayName("Reference Name")>
    Public Property TypeName() As String
        Get
            Return _typeName
        End Get
        Set(value As String)
            _typeName = value
        End Set
    End Property


    Private _propertyName As String = ""
    <DisplayName("Reference Property")>
    Public Property PropertyDisplayName() As String
        Get
            Return _propertyDisplayName
        End Get
        Set(value As String)
            _propertyDisplayName = value
        End Set
    End Property
    ''' <summary>
    ''' No initializer, so unlike the other fields this starts as Nothing.
    ''' </summary>
    Private _propertyDisplayName As String

    ''' <summary>
    ''' Friend and without a DisplayName, so it is available only inside the assembly and is
    ''' separate from PropertyDisplayName.
    ''' </summary>
    Friend Property PropertyName() As String
        Get
            Return _propertyName
        End Get
        Set(value As String)
            _propertyName = value
        End Set
    End Property

    Private _propertyValue As String = ""
    <DisplayName("Reference Value")>
    Public Property PropertyValue() As String
        Get
            Return _propertyValue
        End Get
        Set(value As String)
            _propertyValue = value
        End Set
    End Property
    <DisplayName("Reference Type")>
    Public Property Type() As String
        Get
            Return _type
        End Get
        Set(value As String)
            _type = value
        End Set
    End Property

End Class
