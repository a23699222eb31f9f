Imports System.IO
Imports Lorvilor.QualityWindow.Models
Imports QW.Logging

''' <summary>
''' The members that the other parts of LegacyDataProvider call and none of them declares.
''' </summary>
Partial Public Class LegacyDataProvider
    Inherits DataProvider

    ' The old engine's own files in an application folder, which MigrateApplicationExtraFiles never copies.
    Private Const ApplicationSchemaFilename As String = "QW.QWT"
    Private Const ApplicationFilenameWindow As String = "QW.WIN"
    Private Const TransactionLogFilename As String = "QW.LOG"
    Private Const StatisticsLogFilename As String = "QWSTATS.LOG"
    Private Const ViewsFilename As String = "QW.QVM"
    Private Const PartsInformationFilename As String = "QW.DAT"
    Private Const LimitsFilename As String = "QWLIMITS.DAT"
    Private Const LimitsTableFilename As String = "QWLIMITS.TBL"

    Partial Friend NotInheritable Class ViewSchemaReader
        ''' <summary>The view file to read (a path).</summary>
        Friend Source As Object
        ''' <summary>The provider whose parsers turn the file's values into the model's.</summary>
        Friend Provider As LegacyDataProvider
    End Class

    ''' <summary>
    ''' The schema is read from the application file through the connection (OpenApplicationFile).
    ''' </summary>
    Private Function LoadApplicationSchemaInternal(source As Object) As ApplicationSchemaModel
        Return OpenApplicationFile(source)
    End Function

    Private Function LoadAndTimeMethod(Of T)(method As Func(Of ExecutionTimer, T), name As String) As T
        Return New ExecutionTimer(_TimingLogger, name).Using(method)
    End Function

    Private Sub LoadAndTimeMethod(method As Action(Of ExecutionTimer), name As String)
        Call New ExecutionTimer(_TimingLogger, name).Using(method)
    End Sub

    Private Sub WithSerilogTimedOperation(name As String, method As Action(Of ExecutionTimer))
        _Logger.LogBlockWithSummary($"[{name}]", method)
    End Sub

    ''' <summary>
    ''' The related files of one kind, by the key's prefix: "V" (ApplicationSchemaModel.StoredQuery) gives the views
    ''' V1, V2, ...
    ''' </summary>
    Private Function GetFileNamesForFileType(fileName As String, fileType As String) As Dictionary(Of String, String)
        Return GetFileNamesForModel(fileName).Where(Function(kvp) kvp.Key.StartsWith(fileType, StringComparison.OrdinalIgnoreCase)).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)
    End Function

    ''' <summary>
    ''' One change (OBJECT, PROPERTY, OLDVALUE, NEWVALUE) for each plain property of the template and of each variable
    ''' (matched by FieldID) whose value differs; with no old model or a new variable every value is a change, and a
    ''' variable that is gone gives one change to an empty name.
    ''' </summary>
    Private Function CompareModel(oldModel As ApplicationSchemaModel, newModel As ApplicationSchemaModel) As List(Of Dictionary(Of String, String))
        Dim changes = New List(Of Dictionary(Of String, String))
        Dim addChange = Sub(objectName As String, propertyName As String, oldValue As Object, newValue As Object)
                            changes.Add(New Dictionary(Of String, String) From {{"OBJECT", objectName}, {"PROPERTY", propertyName}, {"OLDVALUE", Convert.ToString(oldValue)}, {"NEWVALUE", Convert.ToString(newValue)}})
                        End Sub
        Dim compare = Sub(objectName As String, oldItem As Object, newItem As Object)
                          For Each p In newItem.GetType().GetProperties().Where(Function(x) x.CanRead AndAlso x.GetIndexParameters().Length = 0 AndAlso (x.PropertyType.IsValueType OrElse x.PropertyType Is GetType(String)))
                              Dim oldValue = If(oldItem Is Nothing, Nothing, p.GetValue(oldItem))
                              If Not Object.Equals(oldValue, p.GetValue(newItem)) Then addChange(objectName, p.Name, oldValue, p.GetValue(newItem))
                          Next
                      End Sub
        compare("SCHEMA", oldModel, newModel)
        For Each field In newModel.Fields
            compare("VARIABLE " & field.Name, oldModel?.Fields.FirstOrDefault(Function(f) f.FieldID = field.FieldID AndAlso field.FieldID <> -1), field)
        Next
        If oldModel IsNot Nothing Then
            For Each field In oldModel.Fields.Where(Function(f) Not newModel.Fields.Any(Function(n) n.FieldID = f.FieldID))
                addChange("VARIABLE " & field.Name, "NAME", field.Name, "")
            Next
        End If
        Return changes
    End Function

    ''' <summary>
    ''' The schema is consistent when every QuickJump variable is a variable of the open file.
    ''' </summary>
    Private Function ValidateSchema(connection As QWaccess60.Connection, view As Object, quickJumpVariables As String()) As Boolean
        Return quickJumpVariables.All(Function(name) connection.Fields.Any(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase)))
    End Function

    ''' <summary>
    ''' Enters every record of the open file in its QuickJump index; returns the progress counted on by one a record.
    ''' </summary>
    Private Function ValidateData(connection As QWaccess60.Connection, indexFileName As String, quickJumpVariables As String(), view As Object, token As Threading.CancellationToken, progress As Integer) As Integer
        For recordNo = 1 To connection.RecordCount
            token.ThrowIfCancellationRequested()
            connection.RecordID = recordNo
            connection.UpdateQWI()
            progress += 1
        Next
        Return progress
    End Function

End Class
