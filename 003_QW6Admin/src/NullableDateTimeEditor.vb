' Provides a property-grid drop-down editor for date values that may be empty. EditValue builds a
' NullableDateTimeUI and primes it through Start with the current value and the editor service. It
' then hands the control to DropDownControl, which blocks until the control calls CloseDropDown.
' Picking a day, pressing Enter in the calendar, or ticking the not-applicable box stores the
' result and closes the drop-down. EditValue then reads Value and calls End to clear the control's
' references.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design

Public Class NullableDateTimeEditor
	Inherits UITypeEditor

    Private Class NullableDateTimeUI
		Inherits Control

        Private Class DateTimeMonthCalendar
			Inherits MonthCalendar

            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Claiming Enter as an input key stops it from being handled as a dialog key, so it
            ''' reaches MonthCalKeyDown, which commits the date.
            ''' </summary>
            Protected Overloads Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
                If keyData = Keys.Enter Then
                    Return True
                End If

                Return MyBase.IsInputKey(keyData)
            End Function

        End Class

        Private monthCalendar As MonthCalendar = New DateTimeMonthCalendar()
		Private naCheckBox As CheckBox = New CheckBox()
		Private mValue As Object

        Public ReadOnly Property Value() As Object
            Get
                Return mValue
            End Get
        End Property

        Private edSvc As IWindowsFormsEditorService

        Public Sub New()
            InitializeComponent()

            ' The control is one month wide and one month plus the check box tall; MonthCalResize
            ' recomputes this whenever the calendar resizes.
            Size = New Size(monthCalendar.SingleMonthSize.Width, monthCalendar.SingleMonthSize.Height + naCheckBox.Size.Height)

			AddHandler monthCalendar.Resize, AddressOf Me.MonthCalResize

        End Sub

        Public Sub [End]()
            edSvc = Nothing
            mValue = Nothing
        End Sub

        ''' <summary>
        ''' Enter commits the currently selected date, the same way clicking a day does.
        ''' </summary>
        Private Sub MonthCalKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                OnDateSelected(sender, Nothing)
            End If
        End Sub

        Private Sub InitializeComponent()
			AddHandler monthCalendar.DateSelected, AddressOf OnDateSelected
			AddHandler monthCalendar.KeyDown, AddressOf MonthCalKeyDown
			naCheckBox.Padding = New Padding(4)
			naCheckBox.Dock = DockStyle.Bottom
			naCheckBox.Text = "Value for date is not applicable."
			Controls.Add(monthCalendar)
			Controls.Add(naCheckBox)
        End Sub


        Private Sub MonthCalResize(ByVal sender As Object, ByVal e As EventArgs)
            Size = New Size(monthCalendar.SingleMonthSize.Width, monthCalendar.SingleMonthSize.Height + naCheckBox.Size.Height)
        End Sub

        ''' <summary>
        ''' Only SelectionStart is kept, so a range selection yields its first day.
        ''' </summary>
        Private Sub OnDateSelected(ByVal sender As Object, ByVal e As DateRangeEventArgs)
            mValue = monthCalendar.SelectionStart
            edSvc.CloseDropDown()
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            ' Passes focus on to the calendar so keyboard navigation works as soon as the
            ' drop-down opens.
            monthCalendar.Focus()
        End Sub

        Public Sub Start(ByVal edSvc As IWindowsFormsEditorService, ByVal value As Object)
            Me.edSvc = edSvc
            mValue = value

            Dim dtm As DateTime? = Nothing

            If TypeOf value Is Nullable(Of DateTime) Then
                dtm = CType(value, DateTime?)
            ElseIf TypeOf value Is DateTime Then
                dtm = CDate(value)
            End If

            If dtm.HasValue Then
                naCheckBox.Checked = False

                ' DateTime.MinValue is shown as today, but Value stays MinValue unless the user
                ' picks a date.
                If dtm.Value.Equals(DateTime.MinValue) Then
                    monthCalendar.SetDate(DateTime.Today)
                Else
                    monthCalendar.SetDate(dtm.Value)
                End If

                monthCalendar.Enabled = True
            Else
                naCheckBox.Checked = True
                monthCalendar.Enabled = False
            End If

			' The handler is attached only after the initial Checked state is set, so that setup
			' neither clears the value nor closes the drop-down.
			AddHandler naCheckBox.CheckedChanged, AddressOf CheckBoxCheckChanged
        End Sub

        Private Sub CheckBoxCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
            If naCheckBox.Checked Then
                mValue = Nothing
                edSvc.CloseDropDown()
            Else
                ' Unticking only re-enables the calendar; Value keeps what Start received until a
                ' date is chosen.
                monthCalendar.Enabled = True
                monthCalendar.Focus()
            End If
        End Sub

    End Class

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overloads Overrides Function EditValue(
        ByVal context As ITypeDescriptorContext,
        ByVal provider As IServiceProvider, ByVal value As [Object]) As [Object]
        ' Without a provider or editor service, the value comes back unchanged. If the drop-down
        ' is dismissed without a choice, Value still holds the original value.
        If provider IsNot Nothing Then
            Dim edSvc = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

            If edSvc IsNot Nothing Then
                Using nui As New NullableDateTimeUI()
                    nui.Start(edSvc, value)
                    edSvc.DropDownControl(nui)
                    value = nui.Value
                    nui.[End]()
                End Using
            End If
        End If

        Return value
    End Function

    Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        ' DropDown makes the property grid show an arrow button that calls EditValue.
        Return UITypeEditorEditStyle.DropDown
    End Function

End Class
