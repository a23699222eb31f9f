' Records property edits on a component as undo and redo steps by listening to its change
' notifications. A PropertyChanging event pushes a step that holds the old value, read by
' reflection. The PropertyChanged event that follows fills in the new value on that top step. Undo
' and Redo move steps between the two stacks and write the stored value back through reflection,
' with _IsApplying set so those writes are not recorded again.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Diagnostics.CodeAnalysis

Public Class ChangeTrackingWrapper(Of T As {INotifyPropertyChanged, INotifyPropertyChanging})

    Private _Component As T
    Private _UndoStack As Stack(Of StackItem)
    Private _RedoStack As Stack(Of StackItem)
    ''' <summary>
    ''' True only while SetValue writes a property, so the change events that write triggers are
    ''' ignored.
    ''' </summary>
    Private _IsApplying As Boolean

    Public Sub New(component As T)
        Dim componentType = component.GetType

        If GetType(INotifyPropertyChanging).IsAssignableFrom(componentType) Then
            AddHandler DirectCast(component, INotifyPropertyChanging).PropertyChanging, AddressOf OnPropertyChanging
        End If
        If GetType(INotifyPropertyChanged).IsAssignableFrom(componentType) Then
            AddHandler DirectCast(component, INotifyPropertyChanged).PropertyChanged, AddressOf OnPropertyChanged
        End If

        _Component = component
        _UndoStack = New Stack(Of StackItem)
        _RedoStack = New Stack(Of StackItem)
    End Sub

    Public ReadOnly Property Component As T
        Get
            Return _Component
        End Get
    End Property

    Public Function CanUndo() As Boolean
        Return _UndoStack.Count > 0
    End Function

    Public Function CanRedo() As Boolean
        Return _RedoStack.Count > 0
    End Function

    Public Sub Undo()
        If Not Me.CanUndo Then
            Return
        Else
            ' Example: Name changed from "A" to "B" leaves {Name, A, B} on the undo stack. Undo
            ' writes "A" and moves the step to the redo stack; Redo writes "B" and moves it back.
            Dim item = Me._UndoStack.Pop()
            Me.SetValue(item.PropertyName, item.OldValue)
            Me._RedoStack.Push(item)
        End If
    End Sub

    Public Sub Redo()
        If Not Me.CanRedo Then
            Return
        Else
            Dim item = Me._RedoStack.Pop()
            Me.SetValue(item.PropertyName, item.NewValue)
            Me._UndoStack.Push(item)
        End If
    End Sub

    Public Sub Clear()
        Me._UndoStack.Clear()
        Me._RedoStack.Clear()
    End Sub

    Private Sub OnPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' Compares names case-insensitively, and only against the top step; a change with no
        ' matching changing event before it leaves that step's NewValue at Nothing.
        If Me._IsApplying OrElse Me._UndoStack.Count = 0 Then Return
        Dim item = Me._UndoStack.Peek()
        If item IsNot Nothing AndAlso item.PropertyName.Equals(e.PropertyName, StringComparison.OrdinalIgnoreCase) Then
            item.NewValue = Me.GetValue(e.PropertyName)
        End If
    End Sub

    Private Sub OnPropertyChanging(sender As Object, e As PropertyChangingEventArgs)
        If Me._IsApplying Then Return
        Dim item As New StackItem With {
            .PropertyName = e.PropertyName,
            .OldValue = Me.GetValue(e.PropertyName),
            .NewValue = Nothing
        }

        Me._UndoStack.Push(item)
        ' Any fresh edit discards the redo history.
        Me._RedoStack.Clear()
    End Sub

    Private Function GetValue(propertyName As String) As Object
        ' GetProperty finds public properties only; an unknown name records Nothing as the value.
        Dim propertyInfo = Me.Component.GetType().GetProperty(propertyName)
        If propertyInfo IsNot Nothing Then
            Return propertyInfo.GetValue(Me.Component, Nothing)
        Else
            Return Nothing
        End If
    End Function

    Private Sub SetValue(propertyName As String, value As Object)
        Dim propertyInfo = Me.Component.GetType().GetProperty(propertyName)
        ' An unknown property name makes this a no-op, but Undo and Redo still move the step
        ' between the stacks.
        If propertyInfo IsNot Nothing Then
            Me._IsApplying = True
            Try
                propertyInfo.SetValue(Me.Component, value, Nothing)
            Finally
                Me._IsApplying = False
            End Try
        End If
    End Sub

    Private Class StackItem

        Public Property PropertyName As String
        Public Property OldValue As Object
            Get
                Return _OldValue
            End Get
            Set(value As Object)
                _OldValue = value
            End Set
        End Property
        Private _OldValue As Object

        Public Property NewValue As Object
            Get
                Return Me._NewValue
            End Get
            Set(value As Object)
                Me._NewValue = value
            End Set
        End Property
        Private _NewValue As Object

    End Class

End Class
