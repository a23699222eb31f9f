' COM-visible record for one chart sample. It holds a value, an optional range value, axis and
' annotation text, a highlight flag, a color number and an integer position exposed as X, Y and
' Location.
Option Explicit On
Option Strict On

<ComClass(ChartDataPoint.ClassId, ChartDataPoint.InterfaceId, ChartDataPoint.EventsId)>
Public Class ChartDataPoint

    Public Const ClassId As String = "a3341398-fa95-4a2a-abe5-b122f4afcbc3"
    Public Const InterfaceId As String = "df0b1568-f452-4021-9a04-f5fd59aa56d5"
    Public Const EventsId As String = "7a4243eb-3282-424c-9fc9-2e0d11b31d58"

    Private _Location As GFXPOINT

    ''' <summary>
    ''' Value and RangeValue start as NaN, so a new point reports IsNull as True until Value is
    ''' assigned.
    ''' </summary>
    Public Property Value As Double = Double.NaN
    Public Property RangeValue As Double = Double.NaN
    Public Property AxisValue As String
    Public Property AnnotationValue As String
    Public Property FormattedValue As String
    Public Property Highlight As Boolean
    Public Property Color As Integer

    Public ReadOnly Property IsNull As Boolean
        Get
            Return Double.IsNaN(Value)
        End Get
    End Property

    ''' <summary>
    ''' X and Y read and write the fields of the same stored point that Location returns.
    ''' </summary>
    Public Property X As Integer
        Get
            Return _Location.x
        End Get
        Set(value As Integer)
            _Location.x = value
        End Set
    End Property

    Public Property Y As Integer
        Get
            Return _Location.y
        End Get
        Set(value As Integer)
            _Location.y = value
        End Set
    End Property

    Public ReadOnly Property Location As GFXPOINT
        Get
            Return _Location
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

End Class
