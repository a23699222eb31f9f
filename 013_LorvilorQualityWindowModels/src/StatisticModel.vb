''' <summary>
''' Describes one statistic by identifier, description, abbreviation, value type and enabled and
''' visible flags. The parameterless constructor gives empty strings, both flags False and an
''' identifier of -1 cast to StatisticIdentifier. The full constructor sets every value and always
''' enables the statistic. Equals and GetHashCode both use only StatisticID, so two models with the
''' same identifier match in sets and dictionaries even when their text differs. StatisticID can be
''' changed, and changing it while the model is in a hash set or is a dictionary key leaves it under
''' its old hash. The string setters compare with VB's &lt;&gt;, which treats Nothing and "" as
''' equal, so assigning Nothing over "" keeps "".
''' </summary>
Public Class StatisticModel
    Public Sub New()
        _Abbreviation = ""
        _Description = ""
        _Enabled = False
        _Visible = False
        _ValueType = ""
        _StatisticID = CType(-1, Constants.StatisticIdentifier)
    End Sub
    Public Sub New(id As Constants.StatisticIdentifier, description As String, abbreviation As String, visible As Boolean, valueType As String)
        _StatisticID = id
        _Description = description
        _Abbreviation = abbreviation
        _Visible = visible
        _ValueType = valueType
        _Enabled = True
    End Sub
    Public Property StatisticID As Constants.StatisticIdentifier
        Get
            Return _StatisticID
        End Get
        Set(value As Constants.StatisticIdentifier)
            If _StatisticID <> value Then
                _StatisticID = value
            End If
        End Set
    End Property
    Private _StatisticID As Constants.StatisticIdentifier
    Public Property Abbreviation As String
        Get
            Return _Abbreviation
        End Get
        Set(value As String)
            If _Abbreviation <> value Then
                _Abbreviation = value
            End If
        End Set
    End Property
    Private _Abbreviation As String
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            If _Description <> value Then
                _Description = value
            End If
        End Set
    End Property
    Private _Description As String
    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Set(value As Boolean)
            If _Enabled <> value Then
                _Enabled = value
            End If
        End Set
    End Property
    Private _Enabled As Boolean
    Public Property ValueType As String
        Get
            Return _ValueType
        End Get
        Set(value As String)
            If _ValueType <> value Then
                _ValueType = value
            End If
        End Set
    End Property
    Private _ValueType As String
    Public Property Visible As Boolean
        Get
            Return _Visible
        End Get
        Set(value As Boolean)
            If _Visible <> value Then
                _Visible = value
            End If
        End Set
    End Property
    Private _Visible As Boolean

    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj IsNot StatisticModel Then
            Return False
        End If
        Return DirectCast(obj, StatisticModel).StatisticID = Me.StatisticID
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Me.StatisticID
    End Function

End Class
