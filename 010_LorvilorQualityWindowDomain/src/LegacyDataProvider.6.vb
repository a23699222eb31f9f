' Saves a view definition as a sectioned text file at the view's FileName, replacing any existing
' file. The sections always come in a fixed order: GENERAL, RULES, SELECTION, FILTERING, SORTING,
' OPTIONS, REPORT and STATISTICS, then one FIELD section for each field in view.Fields. Every
' entry goes through GetViewLine with a key literal and a value. Before writing, the version is
' raised to 6, and this change is made on the caller's model. No state is kept between calls; the
' file is the only output.
Imports System.Globalization.CultureInfo
Imports System.IO
Imports System.Text
Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.Models.Constants
Imports QW.Logging
Imports PELTENOR.Shared

Partial Public Class LegacyDataProvider
   Inherits DataProvider

#Region " CRUD Operations "

#Region " Update "

#Region " Views "

   Public Sub UpdateView(ByVal view As ViewSchemaModel)

#If DEBUG Then

      ' The timer exists only in DEBUG builds and is closed by the matching DebugEndTimer call
      ' after the file is written.
      Dim logTimer As ExecutionTimer = LogHelper.DebugBeginTimer("LegacyDataProvider.UpdateView")

#End If

      ' Set the view version to the QW6 like version number so that we can identify it
      ' as a new view to this version of Qualitywindow
      If Math.Floor(view.Version) < 6 Then view.Version = 6

      ' Passing False for append truncates or creates the file; the Using block closes the writer
      ' even when a write throws.
      Using iw As New StreamWriter(view.FileName, False, Encoding.Default)

         ' General
         iw.WriteLine("[GENERAL]")
         ' The invariant "F1" format always writes one decimal with a period, so version 6 is
         ' saved as "6.0" whatever the current culture is.
         iw.WriteLine(Me.GetViewLine("VERSION", view.Version.ToString("F1", Globalization.CultureInfo.InvariantCulture)))
         ' Key literals carry trailing spaces, which are passed to GetViewLine unchanged together
         ' with the value.
         iw.WriteLine(Me.GetViewLine("TITLE  ", view.Title))
         iw.WriteLine()

         ' Rules
         iw.WriteLine("[RULES]")
         ' Writes one RULE entry per rule string, in collection order; an empty collection leaves
         ' the section header with no entries.
         For Each Rule As String In view.Rules
            iw.WriteLine(Me.GetViewLine("RULE", Rule))
         Next
         iw.WriteLine()

         ' Selection
         iw.WriteLine("[SELECTION]")
         ' FILTERTYPE, FROMTYPE and TOTYPE are always written, while the date-time, forward and
         ' backward entries below are left out when null or empty.
         iw.WriteLine(Me.GetViewLine("FILTERTYPE  ", view.FilterType))
         iw.WriteLine(Me.GetViewLine("FROMTYPE    ", view.FilterFromType))
         If Not String.IsNullOrEmpty(view.FilterFromDateTime) Then
            iw.WriteLine(Me.GetViewLine("FROMDATETIME", view.FilterFromDateTime))
         End If
         iw.WriteLine(Me.GetViewLine("TOTYPE      ", view.FilterToType))
         If Not String.IsNullOrEmpty(view.FilterToDateTime) Then
            iw.WriteLine(Me.GetViewLine("TODATETIME  ", view.FilterToDateTime))
         End If
         If Not String.IsNullOrEmpty(view.ForwardAmount) Then
            iw.WriteLine(Me.GetViewLine("FWDAMOUNT   ", view.ForwardAmount))
         End If
         If Not String.IsNullOrEmpty(view.ForwardUnits) Then
            iw.WriteLine(Me.GetViewLine("FWDUNITS    ", view.ForwardUnits))
         End If
         If Not String.IsNullOrEmpty(view.BackwardAmount) Then
            iw.WriteLine(Me.GetViewLine("BWDAMOUNT   ", view.BackwardAmount))
         End If
         If Not String.IsNullOrEmpty(view.BackwardUnits) Then
            iw.WriteLine(Me.GetViewLine("BWDUNITS    ", view.BackwardUnits))
         End If
         iw.WriteLine()

         ' Filtering
         iw.WriteLine("[FILTERING]")
         For Each Filter As ViewFilterModel In view.Filters
            ' Each filter is serialized through its own ToString, giving one WHERE entry per
            ' filter in list order.
            iw.WriteLine(Me.GetViewLine("WHERE", Filter.ToString))
         Next
         iw.WriteLine()

         ' Sorting
         iw.WriteLine("[SORTING]")
         For Each Sort As ViewSortModel In view.Sort
            ' Sort entries are written the same way, one ORDERBY line per ViewSortModel in order.
            iw.WriteLine(Me.GetViewLine("ORDERBY", Sort.ToString))
         Next
         iw.WriteLine()

         ' Options
         iw.WriteLine("[OPTIONS]")
         iw.WriteLine(Me.GetViewLine("SUMMARIZEDBY ", view.SummarizeBy))
         ' In the OPTIONS and REPORT sections, boolean settings are written as "1" or "0"; the
         ' field flags further down use "Y" or "N" instead.
         iw.WriteLine(Me.GetViewLine("SUMCALCALARMS", IIf(view.SummarizeByCalculatesAlarms, "1", "0")))
         iw.WriteLine(Me.GetViewLine("INTERVAL     ", view.SummarizeByInterval))
         iw.WriteLine(Me.GetViewLine("NULLINTERVALS", IIf(view.IncludeNullIntervals, "1", "0")))
         iw.WriteLine(Me.GetViewLine("NULLPIVOTS   ", IIf(view.IncludeNullPivots, "1", "0")))
         iw.WriteLine(Me.GetViewLine("SHIFTDURATION", view.ShiftDuration))
         iw.WriteLine(Me.GetViewLine("SHIFTSTART   ", view.ShiftStart))
         iw.WriteLine(Me.GetViewLine("WEEKSTART    ", view.WeekStart))
         iw.WriteLine(Me.GetViewLine("YEARSTART    ", view.YearStart))
         iw.WriteLine(Me.GetViewLine("RETURNSCREEN ", view.ReturnScreen))
         iw.WriteLine(Me.GetViewLine("EXLUDEEMPTY  ", IIf(view.ExcludeEmpty, "1", "0")))
         iw.WriteLine()

         ' Report
         iw.WriteLine("[REPORT]")
         iw.WriteLine(Me.GetViewLine("TYPE         ", view.ReportType))
         iw.WriteLine(Me.GetViewLine("HEADER       ", view.ReportHeader))
         iw.WriteLine(Me.GetViewLine("NUMERICONLY  ", IIf(view.ReportNumericOnly, "1", "0")))
         iw.WriteLine(Me.GetViewLine("INCLUDEDETAIL", IIf(view.ReportIncludeDetail, "1", "0")))
         iw.WriteLine(Me.GetViewLine("INCLUDECOLS  ", IIf(view.ReportIncludeCols, "1", "0")))
         iw.WriteLine(Me.GetViewLine("INCLUDESTATS ", IIf(view.ReportIncludeStats, "1", "0")))
         iw.WriteLine(Me.GetViewLine("INCLUDEFILTER", IIf(view.ReportIncludeFilter, "1", "0")))
         iw.WriteLine(Me.GetViewLine("HEADERTYPE   ", IIf(view.ReportHeaderType, "1", "0")))
         For Each SubTotal As Integer In view.SubtotalFields
            ' Writes one SUBTOTAL entry for each field index, so an empty list adds no SUBTOTAL
            ' lines.
            iw.WriteLine(Me.GetViewLine("SUBTOTAL     ", SubTotal.ToString))
         Next
         iw.WriteLine()

         ' Statistics
         iw.WriteLine("[STATISTICS]")
         For Each StatisticField As KeyValuePair(Of Integer, Integer) In view.Statistics
            ' Each pair is joined as "key,value", so key 3 with value 5 is written as "3,5".
            iw.WriteLine(Me.GetViewLine("STATISTIC", StatisticField.Key & "," & StatisticField.Value))
         Next

         ' Fields
         For Each Field As ViewFieldSchemaModel In view.Fields

            ' Clamps the field's decimal count to the range 0–99 before building format strings.
            ' For example, 2 gives "F2" and "F3", -1 gives "F0" and "F1", and 150 gives "F99" for
            ' both.
            Dim Decimals As Integer = Math.Max(0, Math.Min(99, Field.Decimals))
            Dim DecimalFormat As String = "F" & Decimals.ToString(InvariantCulture)
            Dim ExtendedDecimalFormat As String = "F" & Math.Min(99, Decimals + 1).ToString(InvariantCulture)

            ' The blank line before each FIELD header separates it from the entries above it,
            ' including the STATISTICS section, which ends without one.
            iw.WriteLine()
            iw.WriteLine("[FIELD]")
            iw.WriteLine(Me.GetViewLine("NAME        ", Field.Name))
            iw.WriteLine(Me.GetViewLine("RAWFIELD    ", Field.RawField))
            iw.WriteLine(Me.GetViewLine("PIVOTFIELD  ", Field.PivotField))
            iw.WriteLine(Me.GetViewLine("STATISTIC   ", Field.Statistic))
            iw.WriteLine(Me.GetViewLine("XREF        ", Field.CrossReference))
            ' The type is written through ConvertFieldType rather than as the raw enum value; the
            ' same enum decides which of the optional entries below are written.
            iw.WriteLine(Me.GetViewLine("TYPE        ", Me.ConvertFieldType(Field.Type)))
            iw.WriteLine(Me.GetViewLine("LENGTH      ", Field.Length))
            iw.WriteLine(Me.GetViewLine("SAMPLE      ", Field.Sample))
            iw.WriteLine(Me.GetViewLine("OUTPUT      ", Field.OutputFile))
            iw.WriteLine(Me.GetViewLine("UNITS       ", Field.Units))
            iw.WriteLine(Me.GetViewLine("CATEGORY    ", Field.Category))
            iw.WriteLine(Me.GetViewLine("HELPFILE    ", Field.HelpFile))
            ' REQUIRED is written only for Text, Popup, Numeric and Average fields. Protected
            ' takes precedence, so a field that is both protected and required is saved as "P".
            If Field.Type = FieldType.Text OrElse Field.Type = FieldType.Popup OrElse Field.Type = FieldType.Numeric OrElse Field.Type = FieldType.Average Then
               If Field.Protected Then
                  iw.WriteLine(Me.GetViewLine("REQUIRED    ", "P"))
               ElseIf Field.Required Then
                  iw.WriteLine(Me.GetViewLine("REQUIRED    ", "Y"))
               Else
                  iw.WriteLine(Me.GetViewLine("REQUIRED    ", "N"))
               End If
            End If
            ' UCASE is written only for Text, Popup and LookUp fields.
            If Field.Type = FieldType.Text OrElse Field.Type = FieldType.Popup OrElse Field.Type = FieldType.LookUp Then
               iw.WriteLine(Me.GetViewLine("UCASE       ", If(Field.UpperCase, "Y", "N")))
            End If
            ' INPUT is written for every field type except LookUp.
            If Not Field.Type = FieldType.LookUp Then
               iw.WriteLine(Me.GetViewLine("INPUT       ", Field.InputFile))
            End If
            ' This block holds the numeric settings and applies only to Numeric, Average, Range
            ' and Calculation fields.
            If Field.Type = FieldType.Numeric Or Field.Type = FieldType.Average Or
               Field.Type = FieldType.Range Or Field.Type = FieldType.Calculation Then
               iw.WriteLine(Me.GetViewLine("DECIMALS    ", Field.Decimals))
               iw.WriteLine(Me.GetViewLine("RELATION    ", Field.Relation))
               iw.WriteLine(Me.GetViewLine("REPORTTYPE  ", Me.ConvertReportType(Field.ReportType)))
               ' The limit and target methods are written as their integer enum values, whereas
               ' the report type goes through ConvertReportType.
               iw.WriteLine(Me.GetViewLine("LIMITMETHOD ", CInt(Field.LimitMethod)))
               iw.WriteLine(Me.GetViewLine("TARGETMETHOD", CInt(Field.TargetMethod)))
               ' MAX and MIN use the field's own decimal count, so a maximum of 10 with 2 decimals
               ' becomes "10.00". The limit strings below are normalized using one extra decimal
               ' place.
               iw.WriteLine(Me.GetViewLine("MAX         ", Field.MaximumValue.ToString(DecimalFormat, InvariantCulture)))
               iw.WriteLine(Me.GetViewLine("USL         ", Field.USL.NormalizeLimitStringToInvariantCulture(ExtendedDecimalFormat)))
               iw.WriteLine(Me.GetViewLine("UCL         ", Field.UCL.NormalizeLimitStringToInvariantCulture(ExtendedDecimalFormat)))
               iw.WriteLine(Me.GetViewLine("UWL         ", Field.UWL.NormalizeLimitStringToInvariantCulture(ExtendedDecimalFormat)))
               iw.WriteLine(Me.GetViewLine("TGT         ", Field.TGT.NormalizeLimitStringToInvariantCulture(ExtendedDecimalFormat)))
               iw.WriteLine(Me.GetViewLine("LWL         ", Field.LWL.NormalizeLimitStringToInvariantCulture(ExtendedDecimalFormat)))
               iw.WriteLine(Me.GetViewLine("LCL         ", Field.LCL.NormalizeLimitStringToInvariantCulture(ExtendedDecimalFormat)))
               iw.WriteLine(Me.GetViewLine("LSL         ", Field.LSL.NormalizeLimitStringToInvariantCulture(ExtendedDecimalFormat)))
               iw.WriteLine(Me.GetViewLine("MIN         ", Field.MinimumValue.ToString(DecimalFormat, InvariantCulture)))
               iw.WriteLine(Me.GetViewLine("RULES       ", Field.Rules))
            End If
            If Field.Type = FieldType.Popup OrElse Field.Type = FieldType.LookUp Then
               ' Popup and LookUp fields share the popup, companion and key entries; only LookUp
               ' fields add the LOOKUP entry.
               iw.WriteLine(Me.GetViewLine("POPUP       ", Field.PopupFile))
               iw.WriteLine(Me.GetViewLine("COMPDATA    ", Field.CompanionDataField))
               iw.WriteLine(Me.GetViewLine("KEYID       ", Field.KeyID))
               If Field.Type = FieldType.LookUp Then iw.WriteLine(Me.GetViewLine("LOOKUP      ", Field.LookupField))
            End If
            If Field.Type = FieldType.Calculation Then
               iw.WriteLine(Me.GetViewLine("CALC        ", Field.Calculation))
            End If
            If Field.Type = FieldType.Average Then
               ' Only Average fields store the averaging count.
               iw.WriteLine(Me.GetViewLine("#AVG        ", Field.AverageCount))
            End If
            If Field.Type = FieldType.Range Then
               ' Only Range fields store the field that the range is based on.
               iw.WriteLine(Me.GetViewLine("RANGE       ", Field.RangeField))
            End If
         Next
         iw.Flush()
      End Using

#If DEBUG Then

      LogHelper.DebugEndTimer(logTimer)

#End If

   End Sub

#End Region

#End Region

#End Region

End Class
