' Provides attributes and type converters for TypeDescriptor-based property editing. They cover
' display names taken from a resource table, a filtered and ordered property list for an
' application view model, a three-state boolean, masked passwords, and drop-down lists built from
' a FieldViewModel's popup. ResDisplayNameAttribute resolves its key on every read through the
' shared StringResources instance, which wraps one ResourceManager. The two popup converters read
' context.Instance, so they return choices only when the caller passes a context whose instance is
' a FieldViewModel with a popup.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.InteropServices

''' <summary>
''' Holds a help-context identifier string exactly as it was given and exposes it read-only; nothing
''' here interprets the value.
''' </summary>
Public Class HelpContextAttribute
    Inherits Attribute

    Private _helpContextID As String

    Sub New(ByVal helpContextID As String)
        _helpContextID = helpContextID
    End Sub

    Public ReadOnly Property HelpContextID As String
        Get
            Return Me._helpContextID
        End Get
    End Property

End Class

Public Class ResDisplayNameAttribute
    Inherits DisplayNameAttribute

    ''' <summary>
    ''' This is a resource key, not the text shown; it is resolved each time DisplayName is read, so
    ''' a key missing from the resources yields Nothing.
    ''' </summary>
    Private _displayName As String

    Sub New(displayName As String)
        _displayName = displayName
    End Sub

    Overrides ReadOnly Property DisplayName As String
        Get
            Return StringResources.Instance.GetString(Me._displayName)
        End Get
    End Property
End Class
Public Class StringResources
    Private _manager As Resources.ResourceManager

    Private Shared _instance As StringResources

    Public Sub New()
        ' The resource base name is the assembly name plus ".labels", looked up in the assembly
        ' that defines this class.
        _manager = New System.Resources.ResourceManager(My.Application.Info.AssemblyName & ".labels", Me.GetType().Assembly)
    End Sub

    ''' <summary>
    ''' Builds one instance on first access, without locking, and returns that same instance on
    ''' every later call.
    ''' </summary>
    Public Shared ReadOnly Property Instance As StringResources
        Get
            If _instance Is Nothing Then
                _instance = New StringResources()
            End If
            Return _instance
        End Get
    End Property


    Public Function GetString(name As String) As String
        ' No culture is passed, so the ResourceManager uses the current UI culture.
        Return Me._manager.GetString(name)
    End Function

End Class

''' <summary>
''' Takes the base expandable property list, drops a fixed set of properties by name, and orders the
''' rest for display.
''' </summary>
Public Class ApplicationViewModelTypeConverter
    Inherits ExpandableObjectConverter
    Public Overrides Function GetProperties(context As System.ComponentModel.ITypeDescriptorContext, value As Object, attributes() As Attribute) As System.ComponentModel.PropertyDescriptorCollection
        Dim propsCollection = MyBase.GetProperties(context, value, attributes)
        ' Properties without CategoryDisplayOrderAttribute get ordinal 0. For ordinals 2, none and
        ' 1, the order becomes none, 1, 2. OrderBy is stable, so ties keep the base order.
        Dim props = propsCollection.Cast(Of Object)().Select(Function(p) DirectCast(p, PropertyDescriptor)).Where(Function(p) p.Name <> "IsNew" And p.Name <> "FileName" And p.Name <> "FilePath" _
                                                                                   And p.Name <> "DatabaseType" And p.Name <> "ID" _
                                                                                   And p.Name <> "Script" And p.Name <> "ChangeLogFileName" _
                                                                                   And p.Name <> "MessageLogFileName" And p.Name <> "RecordLength" _
                                                                                   And p.Name <> "Fields" And p.Name <> "Rules" And p.Name <> "StoredQueries" _
                                                                                   And p.Name <> "IsChanged" And p.Name <> "IsValid" And p.Name <> "SelectedFields" _
                                                                                   And p.Name <> "IsLocked").Select(Function(p) p).OrderBy(Function(t) If(CType(CType(t.Attributes(GetType(CategoryDisplayOrderAttribute)), CategoryDisplayOrderAttribute), CategoryDisplayOrderAttribute)?.PropertyOrdinal, 0)).ToArray()
        ' The second argument marks the returned collection read-only.
        Return New PropertyDescriptorCollection(props, True)
    End Function
End Class
''' <summary>
''' Shows a nullable boolean as the fixed words Inherit, On and Off and parses them back. Nothing
''' means Inherit.
''' </summary>
Public Class NullableBooleanDisplayConverter
    Inherits TypeConverter

    Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(context As ITypeDescriptorContext) As Boolean
        ' Exclusive standard values restrict the editor to these three choices, with no free text.
        Return True
    End Function

    Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
        ' Nothing is placed first so that Inherit appears first among the choices.
        Return New StandardValuesCollection(New Object() {Nothing, True, False})
    End Function

    Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
        If destinationType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
        If destinationType Is GetType(String) Then
            If value Is Nothing Then
                Return "Inherit"
            ElseIf DirectCast(value, Boolean) Then
                Return "On"
            Else
                Return "Off"
            End If
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
        If sourceType Is GetType(String) OrElse sourceType Is GetType(Boolean) Then
            Return True
        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
        If TypeOf value Is Boolean Then
            Return DirectCast(value, Boolean)
        ElseIf TypeOf value Is String Then
            ' Matching is exact and case-sensitive, so "on" or " On" is not matched and falls
            ' through to the base conversion.
            Select Case DirectCast(value, String)
                Case "Inherit"
                    Return Nothing
                Case "On"
                    Return True
                Case "Off"
                    Return False
            End Select
        End If
        ' The base TypeConverter.ConvertFrom raises NotSupportedException for input it cannot
        ' handle.
        Return MyBase.ConvertFrom(context, culture, value)
    End Function
End Class

Public Class PasswordTypeConverter
    Inherits TypeConverter

    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
        ' Any non-blank value is shown as eight copies of one fixed character, whatever its real
        ' length. Blank or Nothing values are left to the base conversion.
        If Not String.IsNullOrWhiteSpace(CStr(value)) Then
            Return New String(Convert.ToChar(&H25CF), 8)
        Else
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
    End Function

End Class

''' <summary>
''' Offers the Question text of each level in the edited field's popup as the only allowed values.
''' </summary>
Friend Class PopupLevelTypeConverter
    Inherits TypeConverter

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection

        ' When there is no context, the instance is not a FieldViewModel, or Popup is Nothing,
        ' this returns an empty list instead of failing.
        If Not context Is Nothing AndAlso TypeOf context.Instance Is FieldViewModel AndAlso DirectCast(context.Instance, FieldViewModel).Popup IsNot Nothing Then
            Dim collection = DirectCast(context.Instance, FieldViewModel).Popup.PopupLevels
            Return New StandardValuesCollection(collection.Select(Function(item) item.Question).ToArray())
        Else Return New StandardValuesCollection(New Object() {})

        End If

    End Function
End Class

Friend Class PopupFieldTypeConverter
    Inherits TypeConverter

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Offers the DisplayName of each field in the edited field's popup. A FieldViewModel with no
    ''' popup gets an empty list, as does a missing or different context.
    ''' </summary>
    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection

        Dim result = New List(Of String)()

        If Not context Is Nothing AndAlso TypeOf context.Instance Is FieldViewModel Then
            Dim popup = DirectCast(context.Instance, FieldViewModel).Popup
            If Not popup Is Nothing Then
                For Each field In popup.PopupFields
                    result.Add(field.DisplayName)
                Next
            End If
            Return New StandardValuesCollection(result)
        Else Return New StandardValuesCollection(New Object() {})
        End If

    End Function
End Class
