' Holds one charted variable exposed to COM: its display bounds, limit bands for the value and
' range charts, summary statistics, a list of data points and a list of nested population
' variables. Each band property and both lists are created on first read, so band getters never
' return Nothing, while RuleViolation can. Data points are appended or replaced by index and read
' back by index. The Get functions scan those points for extremes, consecutive ranges and first or
' last values.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices


''' <summary>
''' The three GUID constants give the class, its interface and its event interface a fixed COM
''' identity, so they must stay unchanged for already-registered clients to keep binding.
''' </summary>
<ComClass(ChartVariable.ClassId, ChartVariable.InterfaceId, ChartVariable.EventsId)> _
Public Class ChartVariable

	Public Const ClassId As String = "73e561c5-34ae-4337-9b10-94217e61e718"
	Public Const InterfaceId As String = "8d3f49c1-e988-4079-9a53-88146e84ca38"
	Public Const EventsId As String = "f02a14a8-e1e0-40af-9cbd-a126fb232c93"

	Private _DisplayName As String
	''' <summary>
	''' When both MaximumValue and MinimumValue are zero, GetScaleMaxMin treats them as unset and
	''' ignores them; otherwise they clip the computed scale range inward.
	''' </summary>
	Private _MaximumValue As Double
	Private _MinimumValue As Double
	Private _USL As ChartColorBand
	Private _UCL As ChartColorBand
	Private _UWL As ChartColorBand
	Private _TGT As ChartColorBand
	Private _LWL As ChartColorBand
	Private _LCL As ChartColorBand
	Private _LSL As ChartColorBand
	Private _RangeUWL As ChartColorBand
	Private _RangeLWL As ChartColorBand
	Private _RangeUCL As ChartColorBand
	Private _RangeLCL As ChartColorBand
	Private _RangeTGT As ChartColorBand
	Private _RangeAVG As ChartColorBand
	Private _Average As Double
	Private _StandardDeviation As Double
	Private _CenteredOnAverage As Boolean
	Private _CalculatedUCL As Double
	Private _CalculatedLCL As Double
	Private _Name As String
	Private _DataPoints As ArrayList
	Private _PopVariables As ArrayList
	Private _RuleViolation As ChartRuleViolation

	Private _IsXBarR As Boolean

	Property DisplayName() As String
		Get
			Return _DisplayName
		End Get
		Set(ByVal Value As String)
			_DisplayName = Value
		End Set
	End Property
	Property MaximumValue() As Double
		Get
			Return _MaximumValue
		End Get
		Set(ByVal Value As Double)
			_MaximumValue = Value
		End Set
	End Property
	Property MinimumValue() As Double
		Get
			Return _MinimumValue
		End Get
		Set(ByVal Value As Double)
			_MinimumValue = Value
		End Set
	End Property
	Property USL() As ChartColorBand
		Get
			' Lazily creates a default band on first read, and again after a setter assigns
			' Nothing, so callers can read Visible and Value without a null check.
			If (_USL Is Nothing) Then
				_USL = New ChartColorBand()
			End If
			Return _USL
		End Get
		Set(ByVal Value As ChartColorBand)
			_USL = Value
		End Set
	End Property
	Property UCL() As ChartColorBand
		Get
			If (_UCL Is Nothing) Then
				_UCL = New ChartColorBand()
			End If
			Return _UCL
		End Get
		Set(ByVal Value As ChartColorBand)
			_UCL = Value
		End Set
	End Property
	Property UWL() As ChartColorBand
		Get
			If (_UWL Is Nothing) Then
				_UWL = New ChartColorBand()
			End If
			Return _UWL
		End Get
		Set(ByVal Value As ChartColorBand)
			_UWL = Value
		End Set
	End Property
	Property TGT() As ChartColorBand
		Get
			If (_TGT Is Nothing) Then
				_TGT = New ChartColorBand()
			End If
			Return _TGT
		End Get
		Set(ByVal Value As ChartColorBand)
			_TGT = Value
		End Set
	End Property
	Property LWL() As ChartColorBand
		Get
			If (_LWL Is Nothing) Then
				_LWL = New ChartColorBand()
			End If
			Return _LWL
		End Get
		Set(ByVal Value As ChartColorBand)
			_LWL = Value
		End Set
	End Property
	Property LCL() As ChartColorBand
		Get
			If (_LCL Is Nothing) Then
				_LCL = New ChartColorBand()
			End If
			Return _LCL
		End Get
		Set(ByVal Value As ChartColorBand)
			_LCL = Value
		End Set
	End Property
	Property LSL() As ChartColorBand
		Get
			If (_LSL Is Nothing) Then
				_LSL = New ChartColorBand()
			End If
			Return _LSL
		End Get
		Set(ByVal Value As ChartColorBand)
			_LSL = Value
		End Set
	End Property
	Property RangeUWL() As ChartColorBand
		Get
			If (_RangeUWL Is Nothing) Then
				_RangeUWL = New ChartColorBand()
			End If
			Return _RangeUWL
		End Get
		Set(ByVal Value As ChartColorBand)
			_RangeUWL = Value
		End Set
	End Property
	Property RangeLWL() As ChartColorBand
		Get
			If (_RangeLWL Is Nothing) Then
				_RangeLWL = New ChartColorBand()
			End If
			Return _RangeLWL
		End Get
		Set(ByVal Value As ChartColorBand)
			_RangeLWL = Value
		End Set
	End Property
	Property RangeUCL() As ChartColorBand
		Get
			If (_RangeUCL Is Nothing) Then
				_RangeUCL = New ChartColorBand()
			End If
			Return _RangeUCL
		End Get
		Set(ByVal Value As ChartColorBand)
			_RangeUCL = Value
		End Set
	End Property
	Property RangeLCL() As ChartColorBand
		Get
			If (_RangeLCL Is Nothing) Then
				_RangeLCL = New ChartColorBand()
			End If
			Return _RangeLCL
		End Get
		Set(ByVal Value As ChartColorBand)
			_RangeLCL = Value
		End Set
	End Property
	Property RangeTGT() As ChartColorBand
		Get
			If (_RangeTGT Is Nothing) Then
				_RangeTGT = New ChartColorBand()
			End If
			Return _RangeTGT
		End Get
		Set(ByVal Value As ChartColorBand)
			_RangeTGT = Value
		End Set
	End Property
	Property RangeAVG() As ChartColorBand
		Get
			If (_RangeAVG Is Nothing) Then
				_RangeAVG = New ChartColorBand()
			End If
			Return _RangeAVG
		End Get
		Set(ByVal Value As ChartColorBand)
			_RangeAVG = Value
		End Set
	End Property
	Property Average() As Double
		Get
			Return _Average
		End Get
		Set(ByVal Value As Double)
			_Average = Value
		End Set
	End Property
	Property StandardDeviation() As Double
		Get
			Return _StandardDeviation
		End Get
		Set(ByVal Value As Double)
			_StandardDeviation = Value
		End Set
	End Property

	Property CalculatedUCL() As Double
		Get
			Return _CalculatedUCL
		End Get
		Set(ByVal Value As Double)
			_CalculatedUCL = Value
		End Set
	End Property

	Property CalculatedLCL() As Double
		Get
			Return _CalculatedLCL
		End Get
		Set(ByVal Value As Double)
			_CalculatedLCL = Value
		End Set
	End Property

	''' <summary>
	''' Untyped list created on first use; readers cast entries with DirectCast, so an entry of
	''' another type throws InvalidCastException when read.
	''' </summary>
	Private ReadOnly Property DataPoints() As ArrayList
		Get
			If _DataPoints Is Nothing Then _DataPoints = New ArrayList()
			Return _DataPoints
		End Get
	End Property

	Private ReadOnly Property PopVariables() As ArrayList
		Get
			If _PopVariables Is Nothing Then _PopVariables = New ArrayList()
			Return _PopVariables
		End Get
	End Property

	Public Property IsXBarR() As Boolean
		Get
			Return _IsXBarR
		End Get
		Set(ByVal Value As Boolean)
			_IsXBarR = Value
		End Set
	End Property

	'Public Methods

	Public Sub SetDataPoint(ByVal value As ChartDataPoint)
		DataPoints.Add(value)
	End Sub

	''' <summary>
	''' The index must already exist (0 to Count-1); ArrayList throws ArgumentOutOfRangeException
	''' otherwise, so slots must first be appended with the other overload.
	''' </summary>
	Public Sub SetDataPoint(ByVal index As Integer, ByVal value As ChartDataPoint) 'Ad hoc for spooler chart using static array; subscripted property assignment doesn't work with COM
		DataPoints(index) = value
	End Sub

	Public Function GetDataPoint(ByVal index As Integer) As ChartDataPoint
		' Same index range rule as the indexed setter.
		Return DirectCast(DataPoints(index), ChartDataPoint)
	End Function

	Public Sub SetPopVariable(ByVal value As ChartVariable)
		PopVariables.Add(value)
	End Sub

	Public Function GetPopVariable(ByVal index As Integer) As ChartVariable
		Return DirectCast(PopVariables(index), ChartVariable)
	End Function

	Public ReadOnly Property PopVariableCount() As Integer
		Get
			Return PopVariables.Count
		End Get
	End Property
	Public ReadOnly Property DataPointCount() As Integer
		Get
			Return DataPoints.Count
		End Get
	End Property

	Property RuleViolation() As ChartRuleViolation
		Get
			Return _RuleViolation
		End Get
		Set(ByVal Value As ChartRuleViolation)
			_RuleViolation = Value
		End Set
	End Property

	Public Function GetMaxDataValue() As Double
		' Starts at Double.MinValue so any non-null point replaces it; for example, values 3,
		' null, 7 give 7. With no non-null points the result stays Double.MinValue, and
		' GetScaleMaxMin uses it as it stands.
		GetMaxDataValue = System.Double.MinValue
		For Each point As ChartDataPoint In DataPoints
			If Not point.IsNull Then
				GetMaxDataValue = Math.Max(GetMaxDataValue, point.Value)
			End If
		Next
	End Function

	Public Function GetMaxRangeDataValue() As Double
		Dim arrData() As Double
		Dim i As Integer
		' Keeps only non-null values, in list order, so the points on either side of a null one
		' become neighbours for the range scan below.
		arrData = (From t In DataPoints Let t2 = CType(t, ChartDataPoint) Where Not t2.IsNull Select t2.Value).ToArray
		GetMaxRangeDataValue = System.Double.MinValue
		' Takes the largest absolute difference between consecutive values; for example, 3, 7, 4
		' gives |7-3|=4 and |4-7|=3, so the result is 4. With fewer than two values the loop never
		' runs and Double.MinValue is returned.
		For i = 1 To arrData.Length - 1
			GetMaxRangeDataValue = Math.Max(Math.Abs(arrData(i) - arrData(i - 1)), GetMaxRangeDataValue)
		Next
	End Function

	Public Function GetMinDataValue() As Double
		' Mirror of GetMaxDataValue: stays Double.MaxValue when every point is null or the list is
		' empty.
		GetMinDataValue = System.Double.MaxValue
		For Each point As ChartDataPoint In DataPoints
			If Not point.IsNull Then
				GetMinDataValue = Math.Min(GetMinDataValue, point.Value)
			End If
		Next
	End Function

	Public Function GetFirstValue() As Double
		' An empty list returns NaN instead of throwing; unlike the max and min scans, IsNull is
		' not checked, so a null first point still returns its Value.
		If Me.DataPointCount = 0 Then
			Return Double.NaN
		Else
			Return Me.GetDataPoint(0).Value
		End If
	End Function
	Public Function GetFirstValueFormatted() As String
		If Me.DataPointCount = 0 Then
			' No points yields an empty string, so callers can display the result directly.
			Return String.Empty
		Else
			Return Me.GetDataPoint(0).FormattedValue
		End If
	End Function

	Public Function GetLastValue() As Double
		If Me.DataPointCount = 0 Then
			Return Double.NaN
		Else
			' The last point sits at Count-1; like GetFirstValue, this returns its Value even if
			' that point is null.
			Return Me.GetDataPoint(Me.DataPointCount - 1).Value
		End If
	End Function
	Public Function GetLastValueFormatted() As String
		If Me.DataPointCount = 0 Then
			Return String.Empty
		Else
			Return Me.GetDataPoint(Me.DataPointCount - 1).FormattedValue
		End If
	End Function

End Class
