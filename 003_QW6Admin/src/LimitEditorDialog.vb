''' <summary>
''' Edits a zone limit: blank, calculated or a fixed value, for this limit or for all of them.
''' With the expression method the limit is instead another fixed limit plus or minus a value.
''' </summary>
Public Class LimitEditorDialog
    Inherits OkCancelDialog

    ''' <summary>
    ''' The items are the ZoneLimitType values in the order Blank, Calculated, Fixed, and both
    ''' LimitValue and UpdateControls read the choice by casting SelectedItem back to ZoneLimitType.
    ''' </summary>
    Private ReadOnly _Type As ComboBox
    Private ReadOnly _Value As TextBox
    Private ReadOnly _ApplyToAll As CheckBox
    Private ReadOnly _UseExpression As CheckBox
    Private ReadOnly _ExpressionLimit As ComboBox
    Private ReadOnly _ExpressionOperator As ComboBox
    Private ReadOnly _ExpressionValue As TextBox

    Public Sub New()
        _Type = AddRow("Limit:", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
        _Value = AddRow("Fixed value:", New TextBox)
        _ApplyToAll = AddRow("", New CheckBox With {.Text = "Apply to all limits", .AutoSize = True})
        _UseExpression = AddRow("", New CheckBox With {.Text = "Offset from another fixed limit", .AutoSize = True})
        ' This list stays empty until AddExpressionLimit is called, so the offset checkbox starts
        ' disabled.
        _ExpressionLimit = AddRow("Limit:", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
        _ExpressionOperator = AddRow("Operator:", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
        ' The offset starts at "0", so it parses even when the user only picks a limit and an
        ' operator.
        _ExpressionValue = AddRow("Offset:", New TextBox With {.Text = "0"})
        _Type.Items.AddRange(New Object() {ZoneLimitType.Blank, ZoneLimitType.Calculated, ZoneLimitType.Fixed})
        _Type.SelectedIndex = 0
        _ExpressionOperator.Items.AddRange({"+", "-"})
        _ExpressionOperator.SelectedIndex = 0
        ' The handlers are added after SelectedIndex is set to 0, so that change raises nothing,
        ' and the call to UpdateControls below sets the first enabled states.
        AddHandler _UseExpression.CheckedChanged, Sub() UpdateControls()
        AddHandler _Type.SelectedIndexChanged, Sub() UpdateControls()
        UpdateControls()
    End Sub

    Private Sub UpdateControls()
        ' EnableExpressionMethod is an auto-property that does not refresh the controls itself, so
        ' set it before AddExpressionLimit or LimitValue, which both call UpdateControls.
        _UseExpression.Enabled = EnableExpressionMethod AndAlso _ExpressionLimit.Items.Count > 0
        ' ExpressionUsed reads _UseExpression.Enabled, so this line must come after the one above;
        ' otherwise it would see the previous state.
        _ExpressionLimit.Enabled = ExpressionUsed
        _ExpressionOperator.Enabled = ExpressionUsed
        _ExpressionValue.Enabled = ExpressionUsed
        _Type.Enabled = Not ExpressionUsed
        _ApplyToAll.Enabled = Not ExpressionUsed
        ' The fixed value can only be typed when Fixed is chosen and no offset is used.
        _Value.Enabled = Not ExpressionUsed AndAlso CType(_Type.SelectedItem, ZoneLimitType) = ZoneLimitType.Fixed
    End Sub

    Public Property EnableExpressionMethod As Boolean

    ''' <summary>
    ''' Nothing is shown as a blank limit.
    ''' </summary>
    Public Property LimitValue As ZoneLimitViewModel
        Get
            ' The choice is turned into the stored form and parsed back. Fixed with "12.5" gives
            ' "F12.5", which parses to Fixed 12.5. Fixed with "abc" gives Nothing, which
            ' ValidateInput reports. Calculated gives "C", and Blank gives "", which parses to a
            ' new default instance.
            Return ZoneLimitViewModel.Parse(If(CType(_Type.SelectedItem, ZoneLimitType) = ZoneLimitType.Fixed, "F" & _Value.Text, If(CType(_Type.SelectedItem, ZoneLimitType) = ZoneLimitType.Calculated, "C", "")))
        End Get
        Set(value As ZoneLimitViewModel)
            If value Is Nothing Then value = ZoneLimitViewModel.Default
            _Type.SelectedItem = value.Type
            ' Invariant culture matches the culture Parse uses, so "12.5" keeps its point when
            ' read back.
            _Value.Text = If(value.Type = ZoneLimitType.Fixed, value.Value.ToString(Globalization.CultureInfo.InvariantCulture), "")
            UpdateControls()
        End Set
    End Property

    Public ReadOnly Property ApplyToAll As Boolean
        Get
            Return _ApplyToAll.Checked
        End Get
    End Property

    Public Sub AddExpressionLimit(name As String)
        _ExpressionLimit.Items.Add(name)
        ' Only the first name added becomes selected. Later names leave the selection where it is.
        If _ExpressionLimit.SelectedIndex < 0 Then _ExpressionLimit.SelectedIndex = 0
        UpdateControls()
    End Sub

    Public ReadOnly Property ExpressionUsed As Boolean
        Get
            ' A checkbox that is ticked but disabled does not count, so switching the method off
            ' also drops a tick left from before.
            Return _UseExpression.Enabled AndAlso _UseExpression.Checked
        End Get
    End Property

    Public ReadOnly Property ExpressionLimitName As String
        Get
            Return CStr(_ExpressionLimit.SelectedItem)
        End Get
    End Property

    Public ReadOnly Property ExpressionOperator As String
        Get
            Return CStr(_ExpressionOperator.SelectedItem)
        End Get
    End Property

    Public ReadOnly Property ExpressionValue As Double
        Get
            ' Double.Parse throws on bad text, so read this only after OK has passed
            ' ValidateInput, which checks the same text with TryParse.
            Return Double.Parse(_ExpressionValue.Text, Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    Protected Overrides Function ValidateInput() As String
        Dim number As Double
        If ExpressionUsed AndAlso Not Double.TryParse(_ExpressionValue.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then Return "The offset must be a number."
        ' With the offset method the fixed value is not used, so it is only checked otherwise.
        ' LimitValue is Nothing only when Fixed text does not parse.
        If Not ExpressionUsed AndAlso LimitValue Is Nothing Then Return "The fixed value must be a number."
        Return Nothing
    End Function

End Class
