' Property attribute listing field numbers that FieldMemberTypeConverter leaves out of its
' dropdown of standard values.
Imports System.ComponentModel
<AttributeUsage(AttributeTargets.Property)>
Friend Class ExcludeFieldNumbersAttribute
    Inherits Attribute

    Public Sub New(ParamArray fieldNumbers() As Integer)
        Me._FieldNumbers = fieldNumbers
    End Sub

    Public ReadOnly Property FieldNumbers As Integer()
        Get
            Return _FieldNumbers
        End Get
    End Property
    Private _FieldNumbers As Integer()

End Class
