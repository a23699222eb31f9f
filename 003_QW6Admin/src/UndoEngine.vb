' Records property values by reflection before they change and writes them back on request, newest
' matching entry first. AddUnit captures the current value of a named property. The Undo overloads
' pick the last entry overall, the last for a component, or the last for a component and property,
' restore its old value, and drop the entry. While a restore runs, AddUnit ignores calls, so a
' setter that records its own change adds no entry. The list is exposed through IListSource for
' data binding.
Imports System.ComponentModel

Public Class UndoEngine
	Implements IListSource

	Private _undoStack As BindingList(Of UndoUnit)

	Private ReadOnly Property UndoList As BindingList(Of UndoUnit)
		Get
			' Created on first use, so every member can rely on a non-null list.
			If _undoStack Is Nothing Then _undoStack = New BindingList(Of UndoUnit)
			Return _undoStack
		End Get
	End Property

	Private _undoFlag As Boolean = False

	Public Sub AddUnit(ByVal component As Object, ByVal propertyName As String)
		If Not _undoFlag Then
			UndoList.Add(New UndoUnit(component, propertyName, GetPropertyValue(component, propertyName)))
		End If
	End Sub

	Public Sub Undo()
		' Last throws InvalidOperationException on an empty list, so CanUndo() must be true before
		' this overload is called.
		UndoInternal(UndoList.Last())
	End Sub

	Public Sub Undo(ByVal component As Object)
		Dim unit = UndoList.LastOrDefault(Function(t) t.Component Is component)
		If unit IsNot Nothing Then UndoInternal(unit)
	End Sub

	Public Sub Undo(ByVal component As Object, ByVal propName As String)
		' The name is matched ignoring case, as CanUndo with the same pair does.
		Dim unit = UndoList.LastOrDefault(Function(t) t.Component Is component AndAlso t.PropertyName.Equals(propName, StringComparison.InvariantCultureIgnoreCase))
		If unit IsNot Nothing Then UndoInternal(unit)
	End Sub

	Private Sub UndoInternal(ByVal unit As UndoUnit)
		Try
			' Raised before the setter runs, so any AddUnit call it triggers is skipped.
			_undoFlag = True
			SetPropertyValue(unit.Component, unit.PropertyName, unit.OldValue)
		Catch ex As Exception
			AdminViewModel.Instance.DataService.LogException(ex)
		Finally
			' Runs in Finally, so a restore that failed and was only logged still drops its entry
			' and clears the flag.
			UndoList.Remove(unit)
			_undoFlag = False
		End Try
	End Sub

	Public Sub Clear()
		UndoList.Clear()
	End Sub

	Public Function CanUndo() As Boolean
		Return UndoList.Count > 0
	End Function

	Public Function CanUndo(ByVal component As Object) As Boolean
		Return UndoList.LastOrDefault(Function(t) t.Component Is component) IsNot Nothing
	End Function

	Public Function CanUndo(ByVal component As Object, ByVal propName As String) As Boolean
		Return UndoList.LastOrDefault(Function(t) t.Component Is component AndAlso t.PropertyName.Equals(propName, StringComparison.InvariantCultureIgnoreCase)) IsNot Nothing
	End Function

	Private Sub SetPropertyValue(ByVal component As Object, ByVal propName As String, ByVal propValue As Object)
		' GetProperty matches public properties by exact name. An unknown name returns Nothing,
		' and the SetValue call then throws.
		component.GetType().GetProperty(propName).SetValue(component, propValue, Nothing)
	End Sub

	Private Function GetPropertyValue(ByVal component As Object, ByVal propertyName As String) As Object
		Return component.GetType().GetProperty(propertyName).GetValue(component, Nothing)
	End Function

	''' <summary>
	''' Tells binders that the returned list holds the undo entries themselves, not further lists.
	''' </summary>
	Private ReadOnly Property ContainsListCollection As Boolean Implements IListSource.ContainsListCollection
		Get
			Return False
		End Get
	End Property

	Private Function GetList() As IList Implements IListSource.GetList
		Return UndoList
	End Function

	Private Class UndoUnit
		Private _component As Object
		Private _propertyName As String
		Private _oldValue As Object

		Public Sub New(ByVal component As Object, ByVal propertyName As String, ByVal oldValue As Object)
			_component = component
			_propertyName = propertyName
			_oldValue = oldValue
		End Sub

		Public ReadOnly Property Component() As Object
			Get
				Return _component
			End Get
		End Property

		Public ReadOnly Property PropertyName() As String
			Get
				Return _propertyName
			End Get
		End Property

		Public ReadOnly Property OldValue() As Object
			Get
				Return _oldValue
			End Get
		End Property
	End Class
End Class
