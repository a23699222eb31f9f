' Supplies the shared lookup data and plumbing for concrete data providers, and declares the load,
' save and maintenance operations that each subclass must implement for view schemas,
' applications, rules, units, statistics, directories and popups. The rule zone and rule operator
' lists are built in code on first read and cached on the instance. Default units, rules and
' statistics are parsed from embedded text resources, and a new list is produced on every read.
' Errors go to an instance logger, and progress messages go to an optional handler that the caller
' attaches.
Imports System.Globalization
Imports System.IO
Imports Lorvilor.QualityWindow.Models
Imports QW.Logging

Public MustInherit Class DataProvider

#Region " Properties "
    Private _errorLog As String
    Private _RuleZones As List(Of RuleZoneModel)
    Private _RuleOperators As List(Of RuleOperatorModel)

    ''' <summary>
    ''' Builds the fixed zone list the first time it is read and returns that same list afterwards,
    ''' so any change a caller makes to it is seen by every later reader on this instance. Entries
    ''' keep the order in which they are added below.
    ''' </summary>
    Public Overridable ReadOnly Property RuleZones As ICollection(Of RuleZoneModel)
        Get
            ' The Nothing check is the only thing that makes the build happen once; the list is
            ' never cleared or rebuilt.
            If (_RuleZones Is Nothing) Then
                _RuleZones = New List(Of RuleZoneModel)
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "USL",
                    .Description = "USL - Upper Spec. Limit (White)"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "UCL",
                    .Description = "UCL - Upper Control Limit (Red)"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "UWL",
                    .Description = "UWL - Upper Warning Limit (Yellow)"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "TARG",
                    .Description = "TARG - Target for Variable (Green)"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "LWL",
                    .Description = "LWL - Lower Warning Limit (Yellow)"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "LCL",
                    .Description = "LCL - Lower Control Limit (Red)"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "LSL",
                    .Description = "LSL - Lower Spec. Limit (White)"
                })
                ' From this entry on, zones refer to the previous point, to multiples of SD about
                ' the average, and then to range values rather than to fixed limit lines.
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "PREV",
                    .Description = "PREV - Value of previous data point"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "+4S",
                    .Description = "+4S - Average + 4 SD"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "+3S",
                    .Description = "+3S - Average + 3 SD"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "+15S",
                    .Description = "+15S - Average + 1.5 SD"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "AVG",
                    .Description = "Average"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "-15S",
                    .Description = "-15S - Average - 1.5 SD"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "-3S",
                    .Description = "-3S - Average - 3 SD"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "-4S",
                    .Description = "-4S - Average - 4 SD"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "R-UCL",
                    .Description = "Range Upper Control"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "R-UWL",
                    .Description = "Range Upper Warning"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "R-AVG",
                    .Description = "Range Average"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "R-LWL",
                    .Description = "Range Lower Warning"
                })
                _RuleZones.Add(New RuleZoneModel() With {
                    .Name = "R-PREV",
                    .Description = "Value of previous range point"
                })
            End If
            Return _RuleZones
        End Get
    End Property

    ''' <summary>
    ''' Lazily built and cached in the same way as RuleZones, holding the five comparison operators
    ''' that are offered to rule conditions.
    ''' </summary>
    Public Overridable ReadOnly Property RuleOperators As ICollection(Of RuleOperatorModel)
        Get
            If (_RuleOperators Is Nothing) Then
                _RuleOperators = New List(Of RuleOperatorModel)
                _RuleOperators.Add(New RuleOperatorModel() With {
                    .[Operator] = ">",
                    .Description = "Greater than"
                })

                _RuleOperators.Add(New RuleOperatorModel() With {
                    .[Operator] = ">=",
                    .Description = "Greater than or equal to"
                })

                _RuleOperators.Add(New RuleOperatorModel() With {
                    .[Operator] = "<",
                    .Description = "Less than"
                })

                _RuleOperators.Add(New RuleOperatorModel() With {
                    .[Operator] = "<=",
                    .Description = "Less than or equal to"
                })

                _RuleOperators.Add(New RuleOperatorModel() With {
                    .[Operator] = "=",
                    .Description = "Equal to"
                })
            End If
            Return _RuleOperators
        End Get
    End Property

    Public Overridable ReadOnly Property DefaultUnits As ICollection(Of UnitModel)
        Get
            ' Parses the units resource on every read, unlike the cached zone and operator lists,
            ' so each caller gets its own new list.
            Dim _result = New List(Of UnitModel)
            Dim line As String
            Dim _Value As String
            Dim _Description As String

            Using reader = New StringReader(My.Resources.QWUNITS)
                Do
                    line = reader.ReadLine()

                    If (line Is Nothing) Then
                        Exit Do

                    ElseIf (String.IsNullOrEmpty(line)) Then
                        ' Only truly empty lines are skipped. A line of spaces reaches the split
                        ' below, and because it has no comma IndexOf returns -1 and Substring
                        ' throws ArgumentOutOfRangeException.
                        Continue Do

                    Else
                        ' Splits at the first comma only, with the description on the left and the
                        ' value on the right. For example, "Inches, in, imperial" gives
                        ' Description "Inches" and Value "in, imperial".
                        _Description = line.Substring(0, line.IndexOf(",", StringComparison.Ordinal)).Trim()
                        _Value = line.Substring((line.IndexOf(",", StringComparison.Ordinal) + 1)).Trim()
                        ' UnitID counts the units added so far, starting at 1. Skipped blank lines
                        ' do not use up an ID, so IDs stay consecutive.
                        _result.Add(New UnitModel() With {
                            .UnitID = _result.Count + 1,
                            .Value = _Value,
                            .Description = _Description
                        })
                    End If
                Loop
            End Using
            Return _result
        End Get
    End Property

    Public Overridable ReadOnly Property DefaultRules As ICollection(Of RuleModel)
        Get
            ' Reads an INI-like resource in which each "[RULE]" line starts a new rule and the
            ' key=value lines after it fill in that rule.
            Dim _result = New List(Of RuleModel)
            Dim line As String
            Dim _Key As String
            Dim _Value As String

            Using reader = New StringReader(My.Resources.QWRULES)
                Do
                    line = reader.ReadLine()

                    If (line Is Nothing) Then
                        Exit Do

                    ElseIf (String.IsNullOrEmpty(line)) Then
                        Continue Do

                    ElseIf (line.Equals("[RULE]", StringComparison.OrdinalIgnoreCase)) Then
                        ' The header match ignores case. A key line that comes before any header
                        ' makes Last() throw InvalidOperationException, because the list is still
                        ' empty.
                        _result.Add(New RuleModel())
                        ' RuleID is the count taken after the add, so the first rule gets 1, the
                        ' second gets 2, and so on, in resource order.
                        _result.Last().RuleID = _result.Count

                    Else
                        ' Splits at the first "=" only, so "COND=A=B" gives the key "COND" and the
                        ' value "A=B". A line without "=" throws ArgumentOutOfRangeException here.
                        _Key = line.Substring(0, line.IndexOf("=", StringComparison.Ordinal)).Trim()
                        _Value = line.Substring((line.IndexOf("=", StringComparison.Ordinal) + 1)).Trim()

                        ' Upper-casing with the invariant culture lets "code", "Code" and "CODE"
                        ' all match. Keys that are not listed fall through and are ignored.
                        Select Case _Key.ToUpper(CultureInfo.InvariantCulture)
                            Case "CODE"
                                _result.Last().Name = _Value
                                ' The code string is written to two places: the rule's Name and
                                ' the identifier its notification options use.
                                _result.Last().RuleNotificationOptions.RuleIdentifier = _Value

                            Case "MIN"
                                ' Convert.ToInt32 throws FormatException on text that is not an
                                ' integer, such as "2.5", and OverflowException on values outside
                                ' the Int32 range.
                                _result.Last().Min = Convert.ToInt32(_Value, CultureInfo.InvariantCulture)

                            Case "MAX"
                                _result.Last().Max = Convert.ToInt32(_Value, CultureInfo.InvariantCulture)

                            Case "COND"
                                _result.Last().Condition = _Value

                            Case "ZONE"
                                _result.Last().Zone = _Value

                            Case "DESC1"
                                _result.Last().Description = _Value

                            ' DESC2 and DESC3 are recognised but deliberately discarded; only
                            ' DESC1 reaches the model.
                            Case "DESC2"

                            Case "DESC3"

                        End Select
                    End If
                Loop
            End Using
            Return _result
        End Get
    End Property

    Public Overridable ReadOnly Property DefaultStatistics As ICollection(Of StatisticModel)
        Get
            ' Uses the same key=value format as the rules resource, but with a "[STATISTIC]"
            ' header, and applies the same first-"=" split and the same ignore-unknown-keys
            ' behaviour.
            Dim _result = New List(Of StatisticModel)
            Dim line As String
            Dim _Key As String
            Dim _Value As String

            Using reader = New StringReader(My.Resources.QWSTATS)
                Do
                    line = reader.ReadLine()

                    If (line Is Nothing) Then
                        Exit Do

                    ElseIf (String.IsNullOrEmpty(line)) Then
                        Continue Do

                    ElseIf (line.Equals("[STATISTIC]", StringComparison.OrdinalIgnoreCase)) Then
                        ' Unlike rules, no ID is generated here; a statistic keeps its default ID
                        ' until an ID line sets it.
                        _result.Add(New StatisticModel())

                    Else
                        _Key = line.Substring(0, line.IndexOf("=", StringComparison.Ordinal)).Trim()
                        _Value = line.Substring((line.IndexOf("=", StringComparison.Ordinal) + 1)).Trim()

                        Select Case _Key.ToUpper(CultureInfo.InvariantCulture)
                            Case "ID"
                                ' The number is parsed and cast to the enum without a range check,
                                ' so a value with no named member is still stored as that raw
                                ' number.
                                _result.Last().StatisticID = CType(Convert.ToInt32(_Value, CultureInfo.InvariantCulture), Constants.StatisticIdentifier)

                            Case "DESCRIPTION"
                                _result.Last().Description = _Value

                            Case "ABBREVIATION"
                                _result.Last().Abbreviation = _Value

                            Case "VISIBLE"
                                ' Boolean.Parse accepts "True" or "False" in any letter case, with
                                ' surrounding spaces, and throws FormatException for anything
                                ' else, including "1" or "yes".
                                _result.Last().Visible = Boolean.Parse(_Value)

                            Case "ENABLED"
                                _result.Last().Enabled = Boolean.Parse(_Value)

                            Case "VALUETYPE"
                                _result.Last().ValueType = _Value

                        End Select
                    End If
                Loop
            End Using
            Return _result
        End Get
    End Property

    ''' <summary>
    ''' Shared and computed afresh on each read: the ErrorLog.log path under the machine-wide
    ''' application data folder. Combining the path does not create the folders or the file.
    ''' </summary>
    Public Shared ReadOnly Property ErrorLog As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                "Lorvilor",
                "QW6",
                "ErrorLog.log")
        End Get
    End Property

    ''' <summary>
    ''' Logs the exception together with its message through the instance logger. Subclasses may
    ''' override this to send errors somewhere else.
    ''' </summary>
    Public Overridable Sub LogException(ex As Exception)
        _Logger.LogError(ex, ex.Message)

    End Sub

    ''' <summary>
    ''' Built with the DataProvider type rather than the runtime subclass type, so every subclass
    ''' logs under the base type.
    ''' </summary>
    Private ReadOnly _Logger As New QWLogger(GetType(DataProvider))
    Private _ProgressHandler As INotifyProgress

    Public Property ProgressHandler As INotifyProgress
        Get
            Return _ProgressHandler
        End Get
        Set
            _ProgressHandler = Value
        End Set

    End Property

    ''' <summary>
    ''' The null-conditional call makes this a no-op when no handler is attached. The percentage is
    ''' passed on as given, without clamping to 0–100.
    ''' </summary>
    Public Sub NotifyProgress(message As String, progressPercent As Integer)
        Me.ProgressHandler?.ProgressChanged(message, progressPercent)

    End Sub
#End Region

#Region " Public Methods "

#Region " ViewSchema Methods "
    ''' <summary>
    ''' Sources and destinations are typed as Object throughout, so each subclass decides what
    ''' identifies a stored item and must cast the argument itself.
    ''' </summary>
    Public MustOverride Function LoadViewSchema(source As Object) As ViewSchemaModel
    Public MustOverride Sub SaveViewSchema(model As ViewSchemaModel)

#End Region

#Region " Application Methods "
    Public MustOverride Function LoadApplication(source As Object) As ApplicationSchemaModel
    Public MustOverride Function LoadApplicationSchema(source As Object) As ApplicationSchemaModel
    ''' <summary>
    ''' An omitted token is the default CancellationToken, which can never be cancelled, so the save
    ''' then runs to completion.
    ''' </summary>
    Public MustOverride Sub SaveApplication(model As ApplicationSchemaModel, Optional token As Threading.CancellationToken = Nothing)
    Public MustOverride Sub SaveApplicationSchema(model As ApplicationSchemaModel, Optional token As Threading.CancellationToken = Nothing)
    ''' <summary>
    ''' The four Boolean flags select which parts go to the destination along with the schema.
    ''' moveMode and title are passed through for the implementation to interpret.
    ''' </summary>
    Public MustOverride Sub SaveApplicationAs(model As ApplicationSchemaModel, destination As Object, moveMode As Boolean, title As String, saveViews As Boolean, saveLogs As Boolean, saveScript As Boolean, saveData As Boolean, Optional token As Threading.CancellationToken = Nothing)
    Public MustOverride Sub SaveApplicationSchemaAs(model As ApplicationSchemaModel, destination As Object, Optional token As Threading.CancellationToken = Nothing)
    Public MustOverride Sub BackupApplication(source As Object, destination As Object)
    Public MustOverride Sub ArchiveApplication(source As String, archiveSuffix As String)
    Public MustOverride Sub RestoreApplication(source As Object, destination As Object)
    ''' <summary>
    ''' By default views, logs, script and data are all cloned, and overwrite is False.
    ''' </summary>
    Public MustOverride Sub CloneApplication(source As Object, destination As Object, title As String, Optional cloneViews As Boolean = True, Optional cloneLogs As Boolean = True, Optional cloneScript As Boolean = True, Optional cloneData As Boolean = True, Optional overwrite As Boolean = False)
    ''' <summary>
    ''' Unlike the save methods, cleaning takes a required cancellation token.
    ''' </summary>
    Public MustOverride Sub CleanApplication(source As Object, token As Threading.CancellationToken)
    Public MustOverride Sub DeleteApplication(source As Object)
    Public MustOverride Sub DeleteApplicationData(source As Object)
    Public MustOverride Sub RenameApplication(fromSource As Object, toSource As Object, newTitle As String)
    Public MustOverride Sub LockApplication(source As Object)
    Public MustOverride Sub UnlockApplicaton(source As Object)
    Public MustOverride Sub TruncateApplication(source As Object, view As Object)
    Public MustOverride Sub RepairApplication(source As Object)

#End Region

#Region " Rules Methods "

    ''' <summary>
    ''' Rules, units and statistics are addressed by String paths rather than Object sources, and
    ''' they share their model types with the Default properties above.
    ''' </summary>
    Public MustOverride Function LoadRules(source As String) As ICollection(Of RuleModel)
    Public MustOverride Sub SaveRules(destination As String, models As ICollection(Of RuleModel))

#End Region

#Region " Units Methods "

    Public MustOverride Function LoadUnits(source As String) As ICollection(Of UnitModel)
    Public MustOverride Sub SaveUnits(destination As String, models As ICollection(Of UnitModel))

#End Region

#Region " Statistics Methods "

    Public MustOverride Function LoadStatistics(source As String) As ICollection(Of StatisticModel)
    Public MustOverride Sub SaveStatistics(destination As String, models As ICollection(Of StatisticModel))

#End Region

#Region " Directory Methods "

    ''' <summary>
    ''' Directory loading and saving work through a single DirectoryModel that the subclass defines
    ''' how to locate.
    ''' </summary>
    Public MustOverride Function LoadDirectory(source As Object) As DirectoryModel
    Public MustOverride Sub SaveDirectory(model As DirectoryModel)

#End Region

#Region " Popup Methods "
    ''' <summary>
    ''' Popups mirror the application operations, with separate calls for the full popup and for its
    ''' schema only, plus clone and delete.
    ''' </summary>
    Public MustOverride Function LoadPopup(source As Object) As PopupSchemaModel
    Public MustOverride Function LoadPopupSchema(source As Object) As PopupSchemaModel
    Public MustOverride Sub SavePopup(model As PopupSchemaModel)
    Public MustOverride Sub SavePopupSchema(model As PopupSchemaModel)
    Public MustOverride Sub ClonePopup(source As Object, destination As Object)
    Public MustOverride Sub DeletePopup(source As Object)

#End Region

#End Region

End Class
