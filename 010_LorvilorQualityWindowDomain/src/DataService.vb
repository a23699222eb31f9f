' Routes every application, popup, directory, rule, unit and statistic operation to one
' DataProvider held in _Provider, so callers never reach the provider directly. The provider is
' chosen once, in the constructor: a LegacyDataProvider by default, or one passed in. It is the
' only state the class keeps. Because the progress handler is set on that provider, it applies to
' every later call until it is unregistered. Most members forward their arguments unchanged;
' CreateApplication builds a model without the provider, and each Async variant runs its
' synchronous method on a thread-pool task.
Imports Lorvilor.QualityWindow.Models
Imports Lorvilor.QualityWindow.Models.Constants
Imports System.Runtime.CompilerServices
Imports System.Collections.ObjectModel

''' <summary>
''' Facade for all Data operations.
''' </summary>
Public Class DataService

    ''' <summary>
    ''' Assigned only in the constructors, so every call on one instance reaches the same provider.
    ''' </summary>
    Private _Provider As DataProvider

    ''' <summary>
    ''' Binds to a LegacyDataProvider; the other overload takes any DataProvider instead.
    ''' </summary>
    Public Sub New()
        _Provider = New LegacyDataProvider()
    End Sub

    ''' <summary>
    ''' No null check: if Nothing is passed in, the first forwarded call throws
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(provider As DataProvider)
        _Provider = provider
    End Sub

    ''' <summary>
    ''' Replaces any handler already set on the provider, so only one is held at a time; it stays
    ''' until UnregisterProgressHandler or another registration.
    ''' </summary>
    Public Sub RegisterProgressHandler(instance As INotifyProgress)
        _Provider.ProgressHandler = instance
    End Sub

    Public Sub UnregisterProgressHandler()
        _Provider.ProgressHandler = Nothing
    End Sub

    ''' <summary>
    ''' Builds an unsaved model without calling the provider: ApplicationID -1, a default title, and
    ''' two fields whose FieldID and VariableNumber are 1 and 2, both FieldType.Date with Length 8.
    ''' </summary>
    Public Function CreateApplication() As ApplicationSchemaModel
        Dim model = New ApplicationSchemaModel() With {.ApplicationID = -1, .Title = "Untitled Application"}
        model.Fields.Add(New FieldSchemaModel With {.FieldID = 1, .VariableNumber = 1, .Name = "Date", .Type = FieldType.Date, .Length = 8})
        model.Fields.Add(New FieldSchemaModel With {.FieldID = 2, .VariableNumber = 2, .Name = "Time", .Type = FieldType.Date, .Length = 8})
        Return model
    End Function


    ''' <summary>
    ''' All part flags default to True and overwrite to False, so CloneApplication(src, dst, title)
    ''' copies views, logs, script and data without asking the provider to overwrite.
    ''' </summary>
    Public Sub CloneApplication(source As Object, destination As Object, title As String, Optional cloneViews As Boolean = True, Optional cloneLogs As Boolean = True, Optional cloneScript As Boolean = True, Optional cloneData As Boolean = True, Optional overwrite As Boolean = False)
        _Provider.CloneApplication(source, destination, title, cloneViews, cloneLogs, cloneScript, cloneData, overwrite)
    End Sub

    ''' <summary>
    ''' The token is only passed through; whether and when cancellation is honoured is up to the
    ''' provider.
    ''' </summary>
    Public Sub CleanApplication(source As Object, token As System.Threading.CancellationToken)
        _Provider.CleanApplication(source, token)
    End Sub


    Public Sub DeleteApplication(source As Object)
        _Provider.DeleteApplication(source)
    End Sub


    Public Sub DeleteApplicationData(source As Object)
        _Provider.DeleteApplicationData(source)
    End Sub


    ''' <summary>
    ''' The title arrives as Object and is converted with CStr before the provider is called; a
    ''' value with no string conversion throws InvalidCastException here.
    ''' </summary>
    Public Sub RenameApplication(source As Object, destination As Object, title As Object)
        _Provider.RenameApplication(source, destination, CStr(title))
    End Sub

    Public Sub ArchiveApplication(source As String, archiveSuffix As String)
        _Provider.ArchiveApplication(source, archiveSuffix)
    End Sub

    Public Sub BackupApplication(source As Object, destination As Object)
        _Provider.BackupApplication(source, destination)
    End Sub

    Public Sub RestoreApplication(source As Object, destination As Object)
        _Provider.RestoreApplication(source, destination)
    End Sub

    Public Sub RepairApplication(source As Object)
        _Provider.RepairApplication(source)
    End Sub

    Public Function LoadApplication(source As Object) As ApplicationSchemaModel
        Return _Provider.LoadApplication(source)
    End Function

    Public Function LoadApplicationSchema(source As Object) As ApplicationSchemaModel
        Return _Provider.LoadApplicationSchema(source)
    End Function

    Public Sub SaveApplication(model As ApplicationSchemaModel, Optional token As System.Threading.CancellationToken = Nothing)
        _Provider.SaveApplication(model, token)
    End Sub


    ''' <summary>
    ''' Task.Run gets the token twice: inside the lambda for the provider, and as the task's own
    ''' token. A token already cancelled before the task starts leaves the task Canceled without
    ''' calling SaveApplication. Exceptions from the provider surface when the returned task is
    ''' awaited.
    ''' </summary>
    Public Function AsyncSaveApplication(model As ApplicationSchemaModel, Optional token As System.Threading.CancellationToken = Nothing) As Task
        Return Task.Run(Sub() Me.SaveApplication(model, token), token)
    End Function


    Public Sub SaveApplicationAs(model As ApplicationSchemaModel, fileName As String, moveMode As Boolean, title As String, saveViews As Boolean, saveLogs As Boolean, saveScript As Boolean, saveData As Boolean, Optional token As System.Threading.CancellationToken = Nothing)
        _Provider.SaveApplicationAs(model, fileName, moveMode, title, saveViews, saveLogs, saveScript, saveData, token)
    End Sub

    Public Function AsyncSaveApplicationAs(model As ApplicationSchemaModel, fileName As String, moveMode As Boolean, title As String, saveViews As Boolean, saveLogs As Boolean, saveScript As Boolean, saveData As Boolean, Optional token As System.Threading.CancellationToken = Nothing) As Task
        ' Same pattern as AsyncSaveApplication: SaveApplicationAs runs on the thread pool, with
        ' the token passed in and also attached to the task.
        Return Task.Run(Sub() Me.SaveApplicationAs(model, fileName, moveMode, title, saveViews, saveLogs, saveScript, saveData, token), token)
    End Function


    Public Sub SaveApplicationSchema(model As ApplicationSchemaModel, Optional token As System.Threading.CancellationToken = Nothing)
        _Provider.SaveApplicationSchema(model, token)
    End Sub

    Public Function AsyncSaveApplicationSchema(model As ApplicationSchemaModel, Optional token As System.Threading.CancellationToken = Nothing) As Task
        ' As with the other Async methods, awaiting the returned task is the only way to see a
        ' provider exception.
        Return Task.Run(Sub() Me.SaveApplicationSchema(model, token), token)
    End Function


    Public Sub SaveApplicationSchemaAs(model As ApplicationSchemaModel, fileName As String, Optional token As System.Threading.CancellationToken = Nothing)
        _Provider.SaveApplicationSchemaAs(model, fileName, token)
    End Sub

    Public Function AsyncSaveApplicationSchemaAs(model As ApplicationSchemaModel, fileName As String, Optional token As System.Threading.CancellationToken = Nothing) As Task
        Return Task.Run(Sub() Me.SaveApplicationSchemaAs(model, fileName, token), token)
    End Function


    Public Sub LockApplication(fileName As String)
        _Provider.LockApplication(fileName)
    End Sub


    Public Sub UnlockApplication(fileName As String)
        _Provider.UnlockApplicaton(fileName)
    End Sub


    Public Sub TruncateApplication(filename As String, viewname As String)
        _Provider.TruncateApplication(filename, viewname)
    End Sub


    ''' <summary>
    ''' Returns the provider's collection as it is, with none of the read-only wrapping used by
    ''' RuleZones.
    ''' </summary>
    Public Function GetDefaultRules() As ICollection(Of RuleModel)
        Return Me._Provider.DefaultRules
    End Function


    Public Function LoadRules(source As String) As ICollection(Of RuleModel)
        Return Me._Provider.LoadRules(source)
    End Function

    Public Sub SaveRules(models As ICollection(Of RuleModel), destination As String)
        ' The provider takes the destination first; the arguments are swapped so the facade keeps
        ' a models-then-destination order, as in SaveUnits and SaveStatistics.
        Me._Provider.SaveRules(destination, models)
    End Sub

    Public Function GetDefaultUnits() As ICollection(Of UnitModel)
        ' Same value as the DefaultUnits property; both read the provider on each call.
        Return Me._Provider.DefaultUnits
    End Function

    Public ReadOnly Property DefaultUnits As ICollection(Of UnitModel)
        Get
            Return Me._Provider.DefaultUnits
        End Get
    End Property

    Public Function LoadUnits(source As String) As ICollection(Of UnitModel)
        Return Me._Provider.LoadUnits(source)
    End Function

    Public Sub SaveUnits(models As ICollection(Of UnitModel), destination As String)
        Me._Provider.SaveUnits(destination, models)
    End Sub

    Public Function GetDefaultStatistics() As ICollection(Of StatisticModel)
        ' Same value as the DefaultStatistics property; both read the provider on each call.
        Return Me._Provider.DefaultStatistics
    End Function

    Public ReadOnly Property DefaultStatistics As ICollection(Of StatisticModel)
        Get
            Return Me._Provider.DefaultStatistics
        End Get
    End Property


    Public Function LoadStatistics(source As String) As ICollection(Of StatisticModel)
        Return Me._Provider.LoadStatistics(source)
    End Function

    Public Sub SaveStatistics(models As ICollection(Of StatisticModel), destination As String)
        Me._Provider.SaveStatistics(destination, models)
    End Sub

    Public Function LoadDirectory(source As Object) As DirectoryModel
        Return Me._Provider.LoadDirectory(source)
    End Function

    Public Sub SaveDirectory(model As DirectoryModel)
        Me._Provider.SaveDirectory(model)
    End Sub

    Public Function LoadPopupSchema(source As Object) As PopupSchemaModel
        Return Me._Provider.LoadPopupSchema(source)
    End Function

    Public Function LoadPopup(source As Object) As PopupSchemaModel
        Return Me._Provider.LoadPopup(source)
    End Function

    Public Sub SavePopup(model As PopupSchemaModel)
        Me._Provider.SavePopup(model)
    End Sub

    Public Sub SavePopupSchema(model As PopupSchemaModel)
        Me._Provider.SavePopupSchema(model)
    End Sub

    Public Sub ClonePopup(source As Object, destination As Object)
        Me._Provider.ClonePopup(source, destination)
    End Sub

    Public Sub DeletePopup(source As Object)
        Me._Provider.DeletePopup(source)
    End Sub

    Public ReadOnly Property RuleZones As ReadOnlyCollection(Of RuleZoneModel)
        Get
            ' A new ReadOnlyCollection is built on every read. It is a view over the provider's
            ' list, not a copy, so later changes to that list show through, but callers can't add
            ' or remove items. The provider's collection must implement IList(Of RuleZoneModel),
            ' otherwise CType throws InvalidCastException.
            Return New ReadOnlyCollection(Of RuleZoneModel)(CType(Me._Provider.RuleZones, IList(Of RuleZoneModel)))
        End Get
    End Property

    Public ReadOnly Property RuleOperators As ReadOnlyCollection(Of RuleOperatorModel)
        Get
            ' Same wrapping and cast rule as RuleZones, for the operator list.
            Return New ReadOnlyCollection(Of RuleOperatorModel)(CType(Me._Provider.RuleOperators, IList(Of RuleOperatorModel)))
        End Get
    End Property

    Public Sub LogException(ex As Exception)
        _Provider.LogException(ex)
    End Sub

End Class
