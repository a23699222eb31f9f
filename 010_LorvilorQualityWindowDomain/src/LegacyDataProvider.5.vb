' Reads a view definition stored as an INI-style text file into a ViewSchemaModel. The file path
' comes from Source, and the file is read one line at a time. A line in square brackets sets the
' current section. A Key=Value line is then dispatched first on that section and then on the key.
' Most keys set one scalar property. A few keys append to a collection on the model. Under
' [FIELD], a NAME key starts a new field, and the keys after it fill in that field until the next
' NAME.
Imports System.ComponentModel.Design
Imports System.Linq.Expressions
Imports System.Text
Imports Lorvilor.QualityWindow.Domain.Constants
Imports CsvHelper
Imports ICSharpCode.SharpZipLib.Zip
Imports Microsoft.EntityFrameworkCore
Imports PELTENOR.Core
Imports PELTENOR.Data
Imports PELTENOR.LegacyCOM.Interop
Imports QW.Logging
Imports PELTENOR.Shared

Partial Public Class LegacyDataProvider
    Inherits DataProvider

#Region "       Schema Retrieval Code"
    Partial Friend NotInheritable Class ViewSchemaReader

        ''' <summary>
        ''' Builds and returns a new ViewSchemaModel from the file whose path is held in Source. A
        ''' missing file is not an error; the method just returns a model with only FileName set
        ''' beyond its defaults. Unknown sections, unknown keys, keys before the first section
        ''' header and lines without '=' are skipped without any error. Keys are matched
        ''' case-insensitively. When a scalar key is repeated, the last occurrence wins.
        ''' </summary>
        Friend Function GetSchemaFromCsvFile( _
                             logTimer As QW.Logging.ExecutionTimer) As Lorvilor.QualityWindow.Models.ViewSchemaModel

            Const METHOD_NAME As String = NameOf(GetSchemaFromCsvFile)

            Dim result As New Lorvilor.QualityWindow.Models.ViewSchemaModel
            Dim field As Lorvilor.QualityWindow.Models.ViewFieldSchemaModel = Nothing
            Dim fullName, Line, CurrentSection, [Property], Value As String



            ' Source must be a non-null String holding a file path. Both checks throw before any
            ' file access is attempted.
            If Source Is Nothing Then
                Throw New ArgumentNullException("source")
            End If

            If TypeOf Source IsNot String Then
                Throw New ArgumentException("Invalid source type. Expected string.")
            End If

            ' FileName is recorded before the existence check, so even the empty result returned
            ' for a missing file reports which path was tried.
            fullName = Source.ToString
            result.FileName = fullName

            ' When the path does not exist, the whole read is skipped and the model is returned
            ' with only FileName set.
            If IO.File.Exists(fullName) Then

                Dim idx As Integer
                Dim exc As Exception

                ' FileShare.ReadWrite lets the file be opened even while another process has it
                ' open for writing.
                Using sourceFile = New IO.FileStream(fullName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                    ' This StreamReader constructor still honours a byte order mark at the start
                    ' of the file. Only files without one are decoded with Encoding.Default.
                    Using sourceFileReader = New IO.StreamReader(sourceFile,
                                                                     System.Text.Encoding.Default)
                        ' Lines that come before any header see an empty section name. That name
                        ' matches no Case below, so their keys are ignored.
                        CurrentSection = ""
                        Do While Not sourceFileReader.EndOfStream
                            Line = sourceFileReader.ReadLine
                            ' ReadLine strips the line terminator, so blank lines arrive as empty
                            ' strings and are skipped here. A line holding only spaces gets past
                            ' this check but has no '=' and is ignored further down.
                            If Not String.IsNullOrEmpty(Line) Then
                                ' The line is not trimmed before this test. A header with leading
                                ' or trailing spaces is therefore not seen as a header, and the
                                ' previous section stays current. Text inside the brackets must
                                ' match the Case labels exactly apart from letter case, so "[
                                ' Field ]" becomes a section whose keys are all ignored.
                                If Line.StartsWith("[") AndAlso
                                   Line.EndsWith("]") Then
                                    'The line starts and ends
                                    'with square brackets so it must be a section header
                                    CurrentSection = Line
                                    ' Clearing these means a header line never carries a key or
                                    ' value over. Every key line reassigns both before they are
                                    ' used.
                                    [Property] = ""
                                    Value = ""
                                Else
                                    ' Only the first '=' splits the line, so a value may itself
                                    ' contain '='. For example "Where=a=b" gives the key "Where"
                                    ' and the value "a=b". A line whose first character is '='
                                    ' gives idx 0 and is skipped, just like a line with no '=' at
                                    ' all.
                                    idx = Line.IndexOf("=")
                                    If idx > 0 Then
                                        Try
                                            [Property] = Line.Substring(0, idx).Trim()
                                            Value = Line.Substring(idx + 1).Trim()
                                        Catch ex As Exception
                                            exc = ex
                                        End Try
                                        ' The section name is compared with its brackets included,
                                        ' after being converted to upper case. "[general]" and
                                        ' "[General]" both match "[GENERAL]".
                                        Select Case CurrentSection.ToUpper
                                            Case "[GENERAL]"
                                                Select Case [Property].ToUpper
                                                    Case "ID"
                                                        ' ID, FILTERTYPE and the other integer keys all go
                                                        ' through Provider.TryParseInt32. Whatever it
                                                        ' returns for text that is not a number is stored as
                                                        ' is.
                                                        result.ID = Provider.TryParseInt32(Value)
                                                    Case "VERSION"
                                                        Value = ParseExtensions.SanitizeNumericStringToInvariantCulture(Value)
                                                        'Once the value has been sanitized
                                                        'we parse it with InvariantCulture instead of CurrentCulture
                                                        result.Version = Provider.TryParseDouble(System.Globalization.CultureInfo.InvariantCulture, Value)
                                                    Case "TITLE"
                                                        result.Title = Value
                                                End Select
                                            Case "[RULES]"
                                                Select Case [Property].ToUpper
                                                    Case "RULE"
                                                        ' Each RULE line appends another entry, in file
                                                        ' order. Repeating the key adds more rules instead
                                                        ' of replacing the earlier one.
                                                        result.Rules.Add(Value)
                                                End Select
                                            Case "[SELECTION]"
                                                Select Case [Property].ToUpper
                                                    Case "FILTERTYPE"
                                                        result.FilterType = Provider.TryParseInt32(Value)
                                                    Case "FROMTYPE"
                                                        result.FilterFromType = Provider.TryParseInt32(Value)
                                                    Case "FROMDATETIME"
                                                        ' The date, amount and unit keys in this section are
                                                        ' assigned only when the value is non-empty.
                                                        ' "FromDateTime=" therefore leaves the model's
                                                        ' existing value in place, whereas an empty TITLE or
                                                        ' SHIFTSTART does overwrite its property with "".
                                                        If Not String.IsNullOrEmpty(Value) Then
                                                            result.FilterFromDateTime = Value
                                                        End If
                                                    Case "TOTYPE"
                                                        result.FilterToType = Provider.TryParseInt32(Value)
                                                    Case "TODATETIME"
                                                        If Not String.IsNullOrEmpty(Value) Then
                                                            result.FilterToDateTime = Value
                                                        End If
                                                    Case "FWDAMOUNT"
                                                        If Not String.IsNullOrEmpty(Value) Then
                                                            result.ForwardAmount = Value

                                                        End If
                                                    Case "FWDUNITS"
                                                        If Not String.IsNullOrEmpty(Value) Then
                                                            result.ForwardUnits = Value
                                                        End If
                                                    Case "BWDAMOUNT"
                                                        If Not String.IsNullOrEmpty(Value) Then
                                                            result.BackwardAmount = Value
                                                        End If

                                                    Case "BWDUNITS"
                                                        If Not String.IsNullOrEmpty(Value) Then
                                                            result.BackwardUnits = Value
                                                        End If
                                                End Select
                                            Case "[FILTERING]"
                                                Select Case [Property].ToUpper
                                                    Case "WHERE"
                                                        ' Each WHERE line is parsed by
                                                        ' Provider.ParseViewFilterCsv and appended to
                                                        ' Filters. The filters keep the order in which they
                                                        ' appear in the file.
                                                        result.Filters.Add(Provider.ParseViewFilterCsv(Value))
                                                End Select
                                            Case "[SORTING]"
                                                Select Case [Property].ToUpper
                                                    Case "ORDERBY"
                                                        ' Each ORDERBY line adds one sort entry. File order
                                                        ' therefore sets the sort precedence in the list.
                                                        result.Sort.Add(Provider.ParseViewSortString(Value))
                                                End Select
                                            Case "[OPTIONS]"
                                                Select Case [Property].ToUpper
                                                    Case "SUMMARIZEDBY"
                                                        result.SummarizeBy = Provider.TryParseInt32(Value)
                                                    Case "SUMCALCALARMS"
                                                        result.SummarizeByCalculatesAlarms = Provider.TryParseBoolean(Value)
                                                    Case "INTERVAL"
                                                        ' INTERVAL is parsed as an Int32 and then turned
                                                        ' back into text. The stored string is the parsed
                                                        ' integer's form, not the raw text from the file.
                                                        result.SummarizeByInterval = CStr(Provider.TryParseInt32(Value))
                                                    Case "NULLINTERVALS"
                                                        result.IncludeNullIntervals = Provider.TryParseBoolean(Value)
                                                    Case "NULLPIVOTS"
                                                        result.IncludeNullPivots = Provider.TryParseBoolean(Value)
                                                    Case "SHIFTDURATION"
                                                        result.ShiftDuration = Provider.TryParseInt32(Value)
                                                    Case "SHIFTSTART"
                                                        ' SHIFTSTART is stored as the raw trimmed text, with
                                                        ' no parsing.
                                                        result.ShiftStart = Value
                                                    Case "WEEKSTART"
                                                        result.WeekStart = Provider.TryParseInt32(Value)
                                                    Case "YEARSTART"
                                                        result.YearStart = Provider.TryParseInt32(Value)
                                                    Case "RETURNSCREEN"
                                                        result.ReturnScreen = Provider.TryParseInt32(Value)
                                                    Case "EXCLUDEEMPTY"
                                                        result.ExcludeEmpty = Provider.TryParseBoolean(Value)
                                                End Select
                                            Case "[REPORT]"
                                                Select Case [Property].ToUpper
                                                    Case "TYPE"
                                                        result.ReportType = Provider.TryParseInt32(Value)
                                                    Case "HEADER"
                                                        result.ReportHeader = Value
                                                    Case "FOOTER"
                                                        result.ReportFooter = Value
                                                    Case "NUMERICONLY"
                                                        result.ReportNumericOnly = Provider.TryParseBoolean(Value)
                                                    Case "INCLUDEDETAIL"
                                                        result.ReportIncludeDetail = Provider.TryParseBoolean(Value)
                                                    Case "INCLUDECOLS"
                                                        result.ReportIncludeCols = Provider.TryParseBoolean(Value)
                                                    Case "INCLUDESTATS"
                                                        result.ReportIncludeStats = Provider.TryParseBoolean(Value)
                                                    Case "INCLUDEFILTER"
                                                        result.ReportIncludeFilter = Provider.TryParseBoolean(Value)
                                                    Case "HEADERTYPE"
                                                        result.ReportHeaderType = Provider.TryParseBoolean(Value)
                                                    Case "SUBTOTAL"
                                                        ' SUBTOTAL may repeat. Each occurrence appends one
                                                        ' parsed integer to SubtotalFields.
                                                        result.SubtotalFields.Add(Provider.TryParseInt32(Value))
                                                End Select
                                            Case "[STATISTICS]"
                                                Select Case [Property].ToUpper
                                                    Case "STATISTIC"
                                                        ' idx is reused here for the comma position within
                                                        ' the value. For example "Statistic=3,7" calls
                                                        ' Add(3, 7). A value with no comma, or one that
                                                        ' starts with a comma such as ",7", is skipped.
                                                        idx = Value.IndexOf(",")
                                                        If idx > 0 Then
                                                            ' CInt is used here instead of the TryParse helpers.
                                                            ' Text on either side of the comma that cannot
                                                            ' convert to Integer throws, and that ends the whole
                                                            ' read.
                                                            result.Statistics.Add(CInt(Value.Substring(0, idx)), CInt(Value.Substring(idx + 1)))
                                                        End If
                                                End Select
                                            Case "[FIELD]"
                                                Select Case [Property].ToUpper
                                                    Case "NAME"
                                                        ' Each NAME creates a new field model, adds it to
                                                        ' Fields right away and makes it the target of every
                                                        ' later [FIELD] key. Two NAME lines in one section
                                                        ' give two fields. A new [FIELD] header without a
                                                        ' NAME keeps writing to the previous field.
                                                        field = New Lorvilor.QualityWindow.Models.ViewFieldSchemaModel() With {.Name = Value}
                                                        result.Fields.Add(field)
                                                    Case "RAWFIELD"
                                                        ' This and every key below write to field, which
                                                        ' stays Nothing until the first NAME has been read.
                                                        ' NAME must therefore come first in the first
                                                        ' [FIELD] section.
                                                        field.RawField = Provider.TryParseInt32(Value)
                                                    Case "PIVOTFIELD"
                                                        field.PivotField = Provider.TryParseInt32(Value)
                                                    Case "STATISTIC"
                                                        field.Statistic = Provider.TryParseInt32(Value)
                                                    Case "XREF"
                                                        field.CrossReference = Value
                                                    Case "TYPE"
                                                        field.Type = Provider.ConvertFieldTypeString(Value)
                                                    Case "LENGTH"
                                                        field.Length = Provider.TryParseInt32(Value)
                                                    Case "DECIMALS"
                                                        field.Decimals = Provider.TryParseInt32(Value)
                                                    Case "SAMPLE"
                                                        field.Sample = Provider.TryParseInt32(Value)
                                                    Case "REQUIRED"
                                                        ' These comparisons are case-sensitive and use the
                                                        ' exact letters N, Y and P. "P" sets Protected and
                                                        ' leaves Required unchanged. Any other value,
                                                        ' including "y", changes neither property.
                                                        If Value = "N" Then
                                                            field.Required = False
                                                        ElseIf Value = "Y" Then
                                                            field.Required = True
                                                        ElseIf Value = "P" Then
                                                            field.Protected = True
                                                        End If
                                                    Case "REPORTTYPE"
                                                        field.ReportType = Provider.ConvertReportTypeString(Value)
                                                    Case "LIMITMETHOD"
                                                        ' The parsed integer is cast straight to the
                                                        ' LimitMethod enum without a range check. An integer
                                                        ' that matches no named member is still stored.
                                                        ' TARGETMETHOD below is handled the same way.
                                                        field.LimitMethod = CType(Provider.TryParseInt32(Value), Lorvilor.QualityWindow.Models.Constants.LimitMethod)
                                                    Case "TARGETMETHOD"
                                                        field.TargetMethod = CType(Provider.TryParseInt32(Value), Lorvilor.QualityWindow.Models.Constants.TargetMethod)
                                                    Case "MAX"
                                                        ' MAX and MIN are parsed with InvariantCulture but,
                                                        ' unlike VERSION, are not passed through the
                                                        ' numeric-string sanitizer first.
                                                        field.MaximumValue = Provider.TryParseDouble(System.Globalization.CultureInfo.InvariantCulture, Value)
                                                    Case "USL"
                                                        ' The limit values USL through LSL are stored as the
                                                        ' trimmed text, with no numeric parsing.
                                                        field.USL = Value
                                                    Case "UCL"
                                                        field.UCL = Value
                                                    Case "UWL"
                                                        field.UWL = Value
                                                    Case "TGT"
                                                        field.TGT = Value
                                                    Case "LWL"
                                                        field.LWL = Value
                                                    Case "LCL"
                                                        field.LCL = Value
                                                    Case "LSL"
                                                        field.LSL = Value
                                                    Case "MIN"
                                                        field.MinimumValue = Provider.TryParseDouble(System.Globalization.CultureInfo.InvariantCulture, Value)
                                                    Case "RULES"
                                                        field.Rules = Value
                                                    Case "INPUT"
                                                        field.InputFile = Value
                                                    Case "OUTPUT"
                                                        field.OutputFile = Value
                                                    Case "UNITS"
                                                        field.Units = Value
                                                    Case "CATEGORY"
                                                        field.Category = Value
                                                    Case "HELPFILE"
                                                        field.HelpFile = Value
                                                    Case "RELATION"
                                                        field.Relation = Value
                                                    Case "POPUP"
                                                        field.PopupFile = Value
                                                    Case "COMPDATA"
                                                        field.CompanionDataField = Provider.TryParseInt32(Value)
                                                    Case "KEYID"
                                                        field.KeyID = Provider.TryParseInt32(Value)
                                                    Case "CALC"
                                                        field.Calculation = Value
                                                    Case "LOOKUP"
                                                        field.LookupField = Provider.TryParseInt32(Value)
                                                    Case "#AVG"
                                                        field.AverageCount = Provider.TryParseInt32(Value)
                                                    Case "RANGE"
                                                        field.RangeField = Provider.TryParseInt32(Value)
                                                    Case "UCASE"
                                                        field.UpperCase = Provider.TryParseBoolean(Value)
                                                End Select
                                        End Select
                                    End If
                                End If
                            End If
                        Loop
                    End Using
                End Using
            End If

            ' Whether or not the file existed, this is the same model object that was created at
            ' the start of the method.
            Return result

        End Function

    End Class
#End Region


End Class
