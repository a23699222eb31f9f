Imports System.ComponentModel

''' <summary>
''' Represents a field within a reporting application.
''' </summary>
Public Class FieldSchemaModel
    Implements ICloneable
    ''' <summary>
    ''' Returns or sets the field's unique identifier as assigned by the application.
    ''' </summary>
    Public Property FieldID As Integer = -1

    Public Property ApplicationID As Integer

    Public Property Application As ApplicationSchemaModel

    <Category("Popup and Lookup")>
    Public Property PopupID As Integer

    <Category("Popup and Lookup")>
    Public Property Popup As PopupSchemaModel

    ''' <summary>
    ''' Returns or sets the number of results that should be averaged..
    ''' </summary>
    ''' <remarks>Can be 0 for the raw value, otherwise, the number of results to average.</remarks>
    <Category("Average")>
    Public Property AverageCount As Integer

    ''' <summary>
    ''' Returns or sets the calculation for the field
    ''' </summary>
    <Category("Calculation")>
    Public Property Calculation As String

    ''' <summary>
    ''' Returns or sets the Field Number of the companion data field.
    ''' </summary>
    <Category("Popup and Lookup")>
    Public Property CompanionDataField As Integer

    ''' <summary>
    ''' Returns or sets the category of the field.
    ''' </summary>
    <Category("General")>
    Public Property Category As String
        Get
            ' Kept in Properties under the key CATEGORY rather than in a field, so Clone carries
            ' it over through the dictionary copy.
            Return Properties.GetValueOrDefault("CATEGORY", "")
        End Get
        Set(value As String)
            Properties("CATEGORY") = value
        End Set
    End Property

    ''' <summary>
    ''' Returns or sets the name of the field if the field is incorporated into another reporting application.
    ''' </summary>
    <Category("General")>
    Public Property CrossReference As String
        Get
            ' Kept in Properties under the key XREF, so replacing Properties also replaces this
            ' value.
            Return Properties.GetValueOrDefault("XREF", "")
        End Get
        Set(value As String)
            Properties("XREF") = value
        End Set
    End Property

    ''' <summary>
    ''' Returns or sets the number of decimal places the field should display.
    ''' </summary>
    <Category("Structure")>
    Public Property Decimals As Integer

    ''' <summary>
    ''' Returns help text for the field.
    ''' </summary>
    <Category("General")>
    Public Property HelpFile As String

    ''' <summary>
    ''' Returns or sets the text file that will be read as the source of field data.
    ''' </summary>
    <Category("Data Exchange")>
    Public Property InputFile As String

    ''' <summary>
    ''' Returns or sets the Field Number of the ID field of a popup file.
    ''' </summary>
    <Category("Popup and Lookup")>
    Public Property KeyID As Integer

    ''' <summary>
    ''' Returns or sets the lower control limit for the field.
    ''' </summary>
    <Category("Specs")>
    Public Property LCL As String = "C"

    ''' <summary>
    ''' Returns or sets the number of characters in length of the field.
    ''' </summary>
    <Category("Structure")>
    Public Property Length As Integer
        Get
            Return _Length
        End Get
        Set(value As Integer)
            _Length = value
            ' An explicit display length longer than the new Length is pulled down and stored as
            ' -1. For example, Length 10 with DisplayLength 6, then Length 4, gives DisplayLength
            ' 4, and it keeps following Length from then on.
            If _Length < DisplayLength Then DisplayLength = _Length
        End Set
    End Property
    ''' <summary>
    ''' _Length is declared before MaximumValue and MinimumValue, so their initializers see 8.
    ''' MaximumValue starts at 99999999 and MinimumValue at -9999999. The limits are not recomputed
    ''' when Length changes. A default above 9 would overflow Integer.Parse during construction.
    ''' </summary>
    Private _Length As Integer = 8

    <Category("Structure")>
    Public Property DisplayLength As Integer
        Get
            Dim _retval As Integer
            ' -1 means "same as Length", so the display length follows later Length changes.
            If _DisplayLength = -1 Then
                _retval = _Length
            Else
                _retval = _DisplayLength
            End If
            Return _retval
        End Get
        Set(value As Integer)
            ' A value at or above Length is stored as -1, so DisplayLength never reports more than
            ' Length.
            If value >= _Length Then value = -1
            _DisplayLength = value
        End Set
    End Property
    Private _DisplayLength As Integer = -1


    <Category("General")>
    Public Property LimitMethod As Constants.LimitMethod

    ''' <summary>
    ''' Returns or sets the ID of a table field associated with the field.
    ''' </summary>
    <Category("Lookup")>
    Public Property LookupField As Integer

    ''' <summary>
    ''' Returns or sets the lower specification limit for the field.
    ''' </summary>
    <Category("Specs")>
    Public Property LSL As String = "C"

    ''' <summary>
    ''' Returns or sets the lower warning limit for the field.
    ''' </summary>
    <Category("Specs")>
    Public Property LWL As String = "C"

    ''' <summary>
    ''' Returns or sets the maximum number value allowed or numeric value formatted field.
    ''' </summary>
    <Category("Specs")>
    Public Property MaximumValue As Double = Integer.Parse(New String("9"c, _Length))

    ''' <summary>
    ''' Returns or sets the minumum number allowed or numeric value formatted field.
    ''' </summary>
    <Category("Specs")>
    Public Property MinimumValue As Double = Integer.Parse("-" & New String("9"c, _Length - 1))

    ''' <summary>
    ''' Returns or sets the internal, machine dependent identifier for the field.
    ''' </summary>
    <Category("General")>
    Public Property Name As String = ""

    ''' <summary>
    ''' Returns or sets the text file that data will be written to.
    ''' </summary>
    <Category("Data Exchange")>
    Public Property OutputFile As String

    ''' <summary>
    ''' Returns or sets the related popup file name for the field.
    ''' </summary>
    <Category("Popup and Lookup")>
    Public Property PopupFile As String

    ''' <summary>
    ''' Returns or sets whether or not the field's label/caption should be hidden on the QW form.
    ''' </summary>
    ''' <remarks>The field's label is hidden if True.</remarks>
    <Category("General")>
    Public Property [Protected] As Boolean

    ''' <summary>
    ''' Returns or sets the FieldID of a field that is designated to be a range field for this field.
    ''' </summary>
    <Category("Range")>
    Public Property RangeField As Integer

    ''' <summary>
    ''' Returns or sets the relation between the associated inputfile and outputfile.
    ''' </summary>
    <Category("General")>
    Public Property Relation As String

    ''' <summary>
    ''' Returns or sets the field's report type.
    ''' </summary>
    <Category("General")>
    Public Property ReportType As Constants.ReportType

    ''' <summary>
    ''' Returns or sets whether or not the field is required.
    ''' </summary>
    <Category("General")>
    Public Property Required As Boolean

    ''' <summary>
    ''' Returns or sets the rules file for the fields validation.
    ''' </summary>
    <Category("Rules")>
    Public Property Rules As String

    ''' <summary>
    ''' Returns or sets the number of times the field should be accessed each time the record is selected.
    ''' </summary>
    <Category("General")>
    Public Property Sample As Integer

    ''' <summary>
    ''' Returns or sets the target method utilized for this field.
    ''' </summary>
    <Category("General")>
    Public Property TargetMethod As Constants.TargetMethod

    ''' <summary>
    ''' Returns or sets the target value for the field.
    ''' </summary>
    <Category("Specs")>
    Public Property TGT As String = "C"

    ''' <summary>
    ''' Returns or sets the type of the field.
    ''' </summary>
    <Category("Structure")>
    Public Property Type As Constants.FieldType = Constants.FieldType.Numeric

    ''' <summary>
    ''' Returns or sets the upper contorl limit for the field.
    ''' </summary>
    <Category("Specs")>
    Public Property UCL As String = "C"

    ''' <summary>
    ''' Returns or sets the units of measure for the field.
    ''' </summary>
    <Category("General")>
    Public Property Units As String

    ''' <summary>
    ''' Returns or sets whether or not the field should be case sensitive.
    ''' </summary>
    ''' <remarks>True indicates that the field should be case sensitive.</remarks>
    <Category("General")>
    Public Property UpperCase As Boolean

    ''' <summary>
    ''' Returns or sets the upper specification limit.
    ''' </summary>
    <Category("Specs")>
    Public Property USL As String = "C"

    ''' <summary>
    ''' Returns or sets the upper warning limit for the field.
    ''' </summary>
    <Category("Specs")>
    Public Property UWL As String = "C"

    ''' <summary>
    ''' Return or sets the field's variable number.
    ''' </summary>
    <Category("General")>
    Public Property VariableNumber As Integer

    ''' <summary>
    ''' Never returns Nothing; assigning Nothing yields a fresh empty dictionary on the next read.
    ''' Replacing the dictionary replaces Category and CrossReference at the same time.
    ''' </summary>
    <Category("General")>
    Public Property Properties As Dictionary(Of String, String)
        Get
            If _Properties Is Nothing Then
                _Properties = New Dictionary(Of String, String)
            End If
            Return _Properties
        End Get
        Set(value As Dictionary(Of String, String))
            _Properties = value
        End Set
    End Property
    Private _Properties As Dictionary(Of String, String)

    Public Property FormatString As String = ""

    ''' <summary>
    ''' Returns or sets whether the field is a QuickJump (index) variable.
    ''' </summary>
    <Category("General")>
    Public Property QuickJump As Boolean

    ''' <summary>
    ''' Application and Popup are copied as references, so the clone shares those objects with the
    ''' source. Length must be set before DisplayLength: a display length equal to Length is then
    ''' stored as -1 and keeps tracking Length in the clone.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim _retval As New FieldSchemaModel With {
            .FieldID = Me.FieldID,
            .ApplicationID = Me.ApplicationID,
            .Application = Me.Application,
            .PopupID = Me.PopupID,
            .Popup = Me.Popup,
            .AverageCount = Me.AverageCount,
            .Calculation = Me.Calculation,
            .CompanionDataField = Me.CompanionDataField,
            .Decimals = Me.Decimals,
            .HelpFile = Me.HelpFile,
            .InputFile = Me.InputFile,
            .KeyID = Me.KeyID,
            .LCL = Me.LCL,
            .Length = Me.Length,
            .DisplayLength = Me.DisplayLength,
            .LimitMethod = Me.LimitMethod,
            .LookupField = Me.LookupField,
            .LSL = Me.LSL,
            .LWL = Me.LWL,
            .MaximumValue = Me.MaximumValue,
            .MinimumValue = Me.MinimumValue,
            .Name = Me.Name,
            .OutputFile = Me.OutputFile,
            .PopupFile = Me.PopupFile,
            .Protected = Me.Protected,
            .RangeField = Me.RangeField,
            .Relation = Me.Relation,
            .ReportType = Me.ReportType,
            .Required = Me.Required,
            .Rules = Me.Rules,
            .Sample = Me.Sample,
            .TargetMethod = Me.TargetMethod,
            .TGT = Me.TGT,
            .Type = Me.Type,
            .UCL = Me.UCL,
            .Units = Me.Units,
            .UpperCase = Me.UpperCase,
            .USL = Me.USL,
            .UWL = Me.UWL,
            .VariableNumber = Me.VariableNumber,
            .FormatString = Me.FormatString,
            .QuickJump = Me.QuickJump
        }
        ' Entries are copied one by one into the clone's own dictionary, so later edits to either
        ' object's Properties stay separate.
        For Each kvp As KeyValuePair(Of String, String) In Me.Properties
            _retval.Properties(kvp.Key) = kvp.Value
        Next

        Return _retval
    End Function

    ''' <summary>
    ''' Equality rests on FieldID alone. Two fields still holding the default -1 compare equal
    ''' whatever their other values.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        'Compare the Field ID's for equality...
        If TypeOf obj IsNot FieldSchemaModel Then
            Return False
        End If
        Dim other As FieldSchemaModel = obj
        Return other.FieldID = Me.FieldID
    End Function
End Class
