' Moves the stored views of one model to another model's file set, either copying each view file
' unchanged or rebuilding it against a new schema, and also declares a small holder class with a
' copy constructor. ViewRewriter is set up through its public fields before RewriteViews runs.
' SourceFile and DestinationFile name the two models, Provider supplies file lookup, loading,
' saving and progress reporting, and Source is the new schema. When a view is rebuilt, its field,
' sort, filter and summary references are translated from old field IDs to Source variable
' numbers. View settings that still match the old schema then take the new schema's values. ar
' holds four fields and copies three of them from another instance.
Imports System.IO
Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.Models.Constants
Imports Lorvilor.QualityWindow.Shared
Imports PELTENOR.Core
Imports QW.Logging

Partial Public Class LegacyDataProvider
   Inherits DataProvider

   Partial Friend NotInheritable Class ViewRewriter
      Public SourceFile As String
      Public DestinationFile As String
      ''' <summary>
      ''' Old schema the views were built on; if left Nothing, RewriteViews loads it from the source
      ''' model's QWT file and stores it here.
      ''' </summary>
      Public OldApp As ApplicationSchemaModel
      ''' <summary>
      ''' False copies view files unchanged; True rebuilds them against Source, which must then be
      ''' set.
      ''' </summary>
      Public Modify As Boolean
      ''' <summary>
      ''' New schema: its fields supply the ID-to-variable map and the values copied into rebuilt
      ''' view fields, and its rules replace each view's rule list.
      ''' </summary>
      Public Source As ApplicationSchemaModel
      Public Provider As LegacyDataProvider

      ''' <summary>
      ''' Carries each stored view from the old location to the new one, reporting progress per
      ''' view. When Modify is False, each view file is copied byte for byte. Otherwise it is rebuilt
      ''' against Source, using OldApp as the old schema it was made from.
      ''' </summary>
      Friend Sub RewriteViews(logTimer As QW.Logging.ExecutionTimer)

         Dim field As FieldSchemaModel
         Dim view As ViewSchemaModel
         ' Both maps are keyed by the names GetFileNamesForModel returns, such as "QWT" and "V"
         ' followed by a query ID.
         Dim newFiles As Dictionary(Of String, String)
         Dim oldFiles As Dictionary(Of String, String)
         Dim savePath As String = ""

         Dim viewCount As Integer
         Dim fieldNumberRaw As Integer
         Dim fieldNumberIndex As Integer
         Dim viewNumber As Integer = 0
         ' SummarizeBy stores a field reference as field number plus 10; values of 10 or less hold
         ' no field reference and are left as they are.
         Dim summarizeByFieldOffset As Integer = 10

         Dim fieldVariableMap As Dictionary(Of Integer, Integer)
         Dim fieldName As String = ""
         Dim fieldPos As Integer = -1

         oldFiles = Provider.GetFileNamesForModel(SourceFile)
         newFiles = Provider.GetFileNamesForModel(DestinationFile)

         ' Reuses a schema the caller already loaded, otherwise reads the old schema from the
         ' source model; the result is written back to OldApp, so a later call skips the load.
         OldApp = IIf(OldApp Is Nothing, Provider.LoadApplicationSchema(oldFiles("QWT")), OldApp)

         ' Rule names of the old schema, used to expand a field's rule letters for comparison with
         ' the old field's rules.
         Dim allRuleNames As New List(Of String)
         For Each rule In OldApp.Rules
            allRuleNames.Add(rule.Name)
         Next

         ' Maps each Source field's FieldID to its VariableNumber, leaving out fields whose
         ' FieldID is -1, so view references to those are dropped below. The map stays empty when
         ' Modify is False, since copying needs no translation. A duplicate FieldID makes Add
         ' throw.
         fieldVariableMap = New Dictionary(Of Integer, Integer)
         If Modify Then
            For Each oldField In Source.Fields
               If oldField.FieldID <> -1 Then
                  fieldVariableMap.Add(oldField.FieldID, oldField.VariableNumber)
               End If
            Next
         End If
         ' With no stored queries the loop never runs, so the percentage division below never sees
         ' a zero count.
         viewCount = OldApp.StoredQueries.Count
         viewNumber = 0
         Provider.NotifyProgress("Modifying Views...", 50)
         For Each storedQuery In OldApp.StoredQueries
            savePath = ""

            ' A query with no view file in the source model keeps an empty path, which File.Exists
            ' rejects, so that query is skipped.
            If oldFiles.ContainsKey("V" & storedQuery.ID) Then
               savePath = oldFiles("V" & storedQuery.ID)
            End If
            viewNumber += 1
            _Logger.LogDebug("[{name}] {viewName} - {n} of {nCount}", "SaveViews", storedQuery.Name, viewNumber, viewCount)
            ' The percentage is rounded up: with 3 views the steps are 34, 67 and 100.
            Provider.NotifyProgress($"Modifying View '{storedQuery.Name}'", CInt(Math.Ceiling((viewNumber / viewCount) * 100)))
            If File.Exists(savePath) Then
               If Not Modify Then
                  ' Both keys are looked up directly, so the destination model must also list this
                  ' view's file name, or the indexer throws.
                  Provider.CopyFile(oldFiles("V" & storedQuery.ID), newFiles("V" & storedQuery.ID))
               Else
                  view = Provider.LoadViewSchema(savePath)
                  view.ID = storedQuery.ID
                  ' Letters A, B, C and so on are assigned to the view's existing rules in order,
                  ' so that field rule letters can be turned back into names; they must be taken
                  ' before the list is replaced below.
                  Dim ruleMap As New Dictionary(Of String, String)
                  Dim oldLetter As Char = "A"c
                  For Each oldRuleName In view.Rules
                     ruleMap.Add(oldLetter, oldRuleName)
                     oldLetter = ChrW(AscW(oldLetter) + 1)
                  Next
                  ' The view's rule list becomes Source's rule names, in Source order.
                  view.Rules.Clear()
                  For Each oldRule In Source.Rules
                     view.Rules.Add(oldRule.Name)
                  Next
                  ' Example: SummarizeBy 13 gives field 3; if field ID 3 maps to variable 5,
                  ' SummarizeBy becomes 15. If field 3 has no mapping, SummarizeBy becomes 0 and
                  ' every field's Statistic is cleared, since the view is no longer summarized.
                  fieldNumberRaw = view.SummarizeBy - summarizeByFieldOffset

                  If fieldNumberRaw > 0 Then
                     If fieldVariableMap.ContainsKey(fieldNumberRaw) Then
                        fieldNumberRaw = fieldVariableMap(fieldNumberRaw) + summarizeByFieldOffset
                     Else
                        fieldNumberRaw = 0
                     End If
                     If fieldNumberRaw = 0 Then
                        For f = 0 To view.Fields.Count - 1
                           view.Fields(f).Statistic = 0
                        Next
                     End If
                     view.SummarizeBy = fieldNumberRaw
                  End If

                  ' These loops run backwards so RemoveAt never shifts an entry not yet visited.
                  ' Sort entries and filters on unmapped fields are dropped, and the rest are
                  ' renumbered.
                  For f = view.Sort.Count - 1 To 0 Step -1
                     If fieldVariableMap.ContainsKey(view.Sort(f).Variable) Then
                        view.Sort(f).Variable = fieldVariableMap(view.Sort(f).Variable)
                     Else
                        view.Sort.RemoveAt(f)
                     End If
                  Next
                  For f = view.Filters.Count - 1 To 0 Step -1
                     If fieldVariableMap.ContainsKey(view.Filters(f).Variable) Then
                        view.Filters(f).Variable = fieldVariableMap(view.Filters(f).Variable)
                     Else
                        view.Filters.RemoveAt(f)
                     End If
                  Next
                  For f = view.Fields.Count - 1 To 0 Step -1
                     If fieldVariableMap.ContainsKey(view.Fields(f).RawField) Then
                        ' When a pivoted field's pivot source has no mapping, the pivot prefix is
                        ' stripped: "Lot[*]_Weight" becomes "Weight".
                        If view.Fields(f).PivotField > 0 AndAlso Not fieldVariableMap.ContainsKey(view.Fields(f).PivotField) Then
                           fieldName = view.Fields(f).Name
                           fieldPos = fieldName.IndexOf("[*]", StringComparison.OrdinalIgnoreCase)
                           If fieldPos <> -1 Then
                              fieldName = fieldName.Substring(fieldPos + 3)
                              If fieldName.StartsWith("_", StringComparison.OrdinalIgnoreCase) Then fieldName = fieldName.Substring(1)
                           End If
                           view.Fields(f).Name = fieldName
                        End If
                        ' A PivotField of 0 means no pivot.
                        If fieldVariableMap.ContainsKey(view.Fields(f).PivotField) Then
                           view.Fields(f).PivotField = fieldVariableMap(view.Fields(f).PivotField)
                        Else
                           view.Fields(f).PivotField = 0
                        End If

                        Dim newVariableNumber = fieldVariableMap(view.Fields(f).RawField)

                        ' A match is found, because every map value was taken from a Source
                        ' field's VariableNumber.
                        field = Source.Fields.FirstOrDefault(Function(item) item.VariableNumber = newVariableNumber)
                        ' Names are rebuilt only for unsummarized views. A pivoted name keeps its
                        ' text up to and including "[*]" and takes the new field name, so
                        ' "Lot[*]_Weight" with new field "Mass" becomes "Lot[*]_Mass"; a pivoted
                        ' name without "[*]" is kept.
                        If view.SummarizeBy = 0 Then
                           If view.Fields(f).PivotField > 0 Then
                              fieldName = view.Fields(f).Name
                              fieldPos = fieldName.IndexOf("[*]", StringComparison.OrdinalIgnoreCase)
                              If fieldPos <> -1 Then
                                 view.Fields(f).Name = $"{fieldName.Substring(0, fieldPos + 3)}_{field.Name}"
                              End If
                           Else
                              view.Fields(f).Name = field.Name
                           End If
                        End If

                        With field
                           ' RawField is still the old 1-based field number here, and it
                           ' indexes OldApp.Fields. It is only remapped after this block, so that
                           ' order must stay.
                           fieldNumberIndex = view.Fields(f).RawField - 1
                           ' In an unsummarized view, a field typed Number with no statistic whose
                           ' old underlying field is character, numeric or date gets the old
                           ' field's type. This runs before the comparisons below, so that type
                           ' then counts as matching the old schema.
                           If view.SummarizeBy = 0 AndAlso view.Fields(f).Type = FieldType.Number AndAlso view.Fields(f).Statistic = 0 AndAlso (OldApp.Fields(fieldNumberIndex).Type = FieldType.Charater OrElse OldApp.Fields(fieldNumberIndex).Type = FieldType.Numeric OrElse OldApp.Fields(fieldNumberIndex).Type = FieldType.Date) Then
                              _Logger.LogWarning("[{name}] Field '{fieldName}' in view '{viewName}' has invalid type. Resetting field type to match underlying field type.", "SaveViews", view.Fields(f).Name, view.Title)
                              view.Fields(f).Type = OldApp.Fields(fieldNumberIndex).Type
                           End If
                           ' Each setting that still equals the old schema's value was not changed
                           ' in the view, so it takes the new field's value; a setting that
                           ' differs is kept as the view's own override.
                           If Provider.StringCompare(OldApp.Fields(fieldNumberIndex).Name, view.Fields(f).Name) Then view.Fields(f).Name = .Name
                           If OldApp.Fields(fieldNumberIndex).Type = view.Fields(f).Type Then view.Fields(f).Type = .Type
                           If OldApp.Fields(fieldNumberIndex).Length = view.Fields(f).Length Then view.Fields(f).Length = .Length
                           If OldApp.Fields(fieldNumberIndex).Decimals = view.Fields(f).Decimals Then view.Fields(f).Decimals = .Decimals
                           If OldApp.Fields(fieldNumberIndex).Sample = view.Fields(f).Sample Then view.Fields(f).Sample = .Sample
                           ' When Required was not overridden, Required and Protected are set
                           ' together from the new field, and Protected wins: a protected field is
                           ' never also marked required.
                           If OldApp.Fields(fieldNumberIndex).Required = view.Fields(f).Required Then
                              If .Protected Then
                                 view.Fields(f).Required = False
                                 view.Fields(f).Protected = True
                              ElseIf .Required Then
                                 view.Fields(f).Required = True
                                 view.Fields(f).Protected = False
                              Else
                                 view.Fields(f).Required = False
                                 view.Fields(f).Protected = False
                              End If
                           End If
                           If OldApp.Fields(fieldNumberIndex).ReportType = view.Fields(f).ReportType Then view.Fields(f).ReportType = .ReportType
                           If OldApp.Fields(fieldNumberIndex).LimitMethod = view.Fields(f).LimitMethod Then view.Fields(f).LimitMethod = .LimitMethod
                           If OldApp.Fields(fieldNumberIndex).TargetMethod = view.Fields(f).TargetMethod Then view.Fields(f).TargetMethod = .TargetMethod
                           If OldApp.Fields(fieldNumberIndex).MaximumValue = view.Fields(f).MaximumValue Then view.Fields(f).MaximumValue = .MaximumValue
                           If Provider.AreLimitsEqual(OldApp.Fields(fieldNumberIndex).USL, view.Fields(f).USL) Then view.Fields(f).USL = .USL
                           ' After the comparison, a blank limit is stored as "B"; each of the
                           ' seven limits follows this same pair of steps.
                           view.Fields(f).USL = IIf(String.IsNullOrWhiteSpace(view.Fields(f).USL), "B", view.Fields(f).USL)
                           If Provider.AreLimitsEqual(OldApp.Fields(fieldNumberIndex).UCL, view.Fields(f).UCL) Then view.Fields(f).UCL = .UCL
                           view.Fields(f).UCL = IIf(String.IsNullOrWhiteSpace(view.Fields(f).UCL), "B", view.Fields(f).UCL)
                           If Provider.AreLimitsEqual(OldApp.Fields(fieldNumberIndex).UWL, view.Fields(f).UWL) Then view.Fields(f).UWL = .UWL
                           view.Fields(f).UWL = IIf(String.IsNullOrWhiteSpace(view.Fields(f).UWL), "B", view.Fields(f).UWL)
                           If Provider.AreLimitsEqual(OldApp.Fields(fieldNumberIndex).TGT, view.Fields(f).TGT) Then view.Fields(f).TGT = .TGT
                           view.Fields(f).TGT = IIf(String.IsNullOrWhiteSpace(view.Fields(f).TGT), "B", view.Fields(f).TGT)
                           If Provider.AreLimitsEqual(OldApp.Fields(fieldNumberIndex).LWL, view.Fields(f).LWL) Then view.Fields(f).LWL = .LWL
                           view.Fields(f).LWL = IIf(String.IsNullOrWhiteSpace(view.Fields(f).LWL), "B", view.Fields(f).LWL)
                           If Provider.AreLimitsEqual(OldApp.Fields(fieldNumberIndex).LCL, view.Fields(f).LCL) Then view.Fields(f).LCL = .LCL
                           view.Fields(f).LCL = IIf(String.IsNullOrWhiteSpace(view.Fields(f).LCL), "B", view.Fields(f).LCL)
                           If Provider.AreLimitsEqual(OldApp.Fields(fieldNumberIndex).LSL, view.Fields(f).LSL) Then view.Fields(f).LSL = .LSL
                           view.Fields(f).LSL = IIf(String.IsNullOrWhiteSpace(view.Fields(f).LSL), "B", view.Fields(f).LSL)
                           If OldApp.Fields(fieldNumberIndex).MinimumValue = view.Fields(f).MinimumValue Then view.Fields(f).MinimumValue = .MinimumValue
                           ' If the field's rules, expanded with the old letter map, equal the
                           ' old schema's rules, the new field's rules are used. Otherwise the
                           ' letters are remapped onto the view's new rule list, which now
                           ' holds Source's rule names.
                           Dim newRules As String = Provider.RemapRules(ruleMap, allRuleNames, view.Fields(f).Rules)
                           If Provider.StringCompare(OldApp.Fields(fieldNumberIndex).Rules, newRules) Then
                              view.Fields(f).Rules = .Rules
                           Else
                              view.Fields(f).Rules = Provider.RemapRules(ruleMap, view.Rules, view.Fields(f).Rules)
                           End If

                           ' From here on, settings are taken from the new field whatever the view
                           ' held.
                           view.Fields(f).Category = .Category
                           view.Fields(f).CrossReference = .CrossReference
                           view.Fields(f).Units = .Units
                           ' File references are stored relative to SourceFile.
                           view.Fields(f).InputFile = ModelUtils.PathRelative(SourceFile, .InputFile)
                           view.Fields(f).OutputFile = ModelUtils.PathRelative(SourceFile, .OutputFile)
                           view.Fields(f).HelpFile = ModelUtils.PathRelative(SourceFile, .HelpFile)
                           view.Fields(f).Relation = .Relation
                           view.Fields(f).AverageCount = .AverageCount
                           view.Fields(f).RangeField = .RangeField
                           view.Fields(f).Calculation = .Calculation
                           view.Fields(f).UpperCase = .UpperCase
                           view.Fields(f).PopupFile = ModelUtils.PathRelative(SourceFile, .PopupFile)
                           view.Fields(f).LookupField = .LookupField
                           view.Fields(f).CompanionDataField = .CompanionDataField
                           view.Fields(f).KeyID = .KeyID
                        End With

                        view.Fields(f).RawField = fieldVariableMap(view.Fields(f).RawField)
                     Else
                        ' Fields whose RawField has no mapping, including those on IDs left out as
                        ' -1, are removed from the view.
                        view.Fields.RemoveAt(f)
                     End If
                  Next
                  ' The rebuilt view is saved under the destination model's file name, then its
                  ' FileName is set back to the source path.
                  view.FileName = newFiles("V" & storedQuery.ID)
                  Provider.SaveViewSchema(view)
                  view.FileName = oldFiles("V" & storedQuery.ID)
               End If
            End If
         Next
         ' Progress ends at 100 even when no view was processed.
         Provider.NotifyProgress("Modifying Views...", 100)

      End Sub

   End Class

   Partial Friend NotInheritable Class ar
      Public hm As String
      Public hn As ApplicationSchemaModel
      Public ho As ApplicationSchemaModel
      Public hp As LegacyDataProvider

      ''' <summary>
      ''' Copies hm, hn and ho from other; hp is not copied and stays Nothing. A Nothing argument
      ''' leaves all four fields Nothing.
      ''' </summary>
      Public Sub New(other As ar)
         If other IsNot Nothing Then
            hm = other.hm
            hn = other.hn
            ho = other.ho
         End If
      End Sub
   End Class

End Class
