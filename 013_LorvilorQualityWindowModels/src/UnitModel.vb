''' <summary>
''' Plain data holder for a unit. Setters do no validation and raise no change notification.
''' </summary>
Public Class UnitModel

    Private _UnitID As Integer
    Private _Description As String
    Private _Value As String

    ''' <summary>
    ''' ID from timebase or settings file.
    ''' </summary>
    Public Property UnitID As Integer
        Get
            Return _UnitID
        End Get
        Set(value As Integer)
            If _UnitID <> value Then
                _UnitID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Descriptive string as displayed in QualityWindow
    ''' </summary>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so assigning "" to an unset
            ' Description leaves it Nothing.
            If _Description <> value Then
                _Description = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Value used to create template
    ''' </summary>
    Public Property Value As String
        Get
            Return _Value
        End Get
        Set(value As String)
            ' Same rule as Description: assigning "" to an unset Value leaves it Nothing.
            If _Value <> value Then
                _Value = value
            End If
        End Set
    End Property

End Class
