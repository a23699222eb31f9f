' Base class for view models that track new, changed and deleted state and raise change events.
' Subclass setters call OnPropertyChanging, store the value, then call OnPropertyChanged.
' OnPropertyChanged also calls SetChanged, which sets IsChanged and raises ViewModelStateChanged.
' The Friend Set* methods let other code in the assembly reset the flags after a load, save or
' rebuild. Errors go through RaiseViewModelError, where a handler may stop the rethrow.
Imports System.Diagnostics.CodeAnalysis
Imports System.ComponentModel

''' <summary>
''' Provides a base class for ViewModel objects.
''' </summary>
Public MustInherit Class BaseViewModel
    Implements INotifyPropertyChanging, INotifyPropertyChanged, IServiceProvider, IRevertibleChangeTracking

    ''' <summary>
    ''' Subclasses copy their edited values back into the underlying model here and clear IsChanged.
    ''' </summary>
    Public MustOverride Sub AcceptChanges() Implements IRevertibleChangeTracking.AcceptChanges
    Public MustOverride Sub RejectChanges() Implements IRevertibleChangeTracking.RejectChanges

#Region "Fields"

    Private _IsNew As Boolean = False
    Private _IsChanged As Boolean = False
    Private _IsDeleted As Boolean = False
    Private _undoEngine As UndoEngine

#End Region

#Region "Protected Methods"


    Protected Overridable Sub OnPropertyChanging(propertyName As String)
        RaiseEvent PropertyChanging(Me, New PropertyChangingEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Any change notification marks the object changed first, so ViewModelStateChanged is raised
    ''' before PropertyChanged.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        SetChanged()
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Protected Overridable Sub OnViewModelStateChanged()
        RaiseEvent ViewModelStateChanged(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Occurs when a property is changing.
    ''' </summary>
    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    ''' <summary>
    ''' Occurs when a property has changed.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Occurs when <see cref="IsChanged"/> or <see cref="IsNew"/> state has changed.
    ''' </summary>
    Public Event ViewModelStateChanged(sender As Object, e As EventArgs)

#End Region

#Region "IServiceProvider Members"

    ''' <summary>
    ''' Only FieldCollectionService is served. An ApplicationViewModel wraps its own Fields, and a
    ''' FieldViewModel wraps its owning application's Fields, so both reach the same collection.
    ''' Each call builds a new service; any other type or subclass gets Nothing.
    ''' </summary>
    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        If serviceType Is GetType(FieldCollectionService) Then
            If TypeOf Me Is ApplicationViewModel Then
                Return New FieldCollectionService(CType(Me, ApplicationViewModel).Fields)
            ElseIf TypeOf Me Is FieldViewModel Then
                Return New FieldCollectionService(CType(Me, FieldViewModel).Application.Fields)
            End If
        End If
        Return Nothing
    End Function

#End Region

#Region "IRevertibleChangeTracking Members"

    ''' <summary>
    ''' Gets value indicating if this record is new.
    ''' </summary>
    ''' <value>True if this record is new.</value>
    <Browsable(False)>
    Public Overridable ReadOnly Property IsNew() As Boolean
        Get
            Return _IsNew
        End Get
    End Property

    ''' <summary>
    ''' Gets value indicating if data has been changed.
    ''' </summary>
    ''' <value>True if data has been changed.</value>
    Public Overridable ReadOnly Property IsChanged() As Boolean Implements IChangeTracking.IsChanged
        Get
            Return _IsChanged
        End Get
    End Property

#End Region

#Region "Propeties"

    ''' <summary>
    ''' Events are raised only when the value actually differs. Since OnPropertyChanged calls
    ''' SetChanged, flagging a deletion also sets IsChanged.
    ''' </summary>
    <Browsable(False)>
    Public Overridable Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(value As Boolean)
            If _IsDeleted <> value Then
                OnPropertyChanging("IsDeleted")
                _IsDeleted = value
                OnPropertyChanged("IsDeleted")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Created on first access and then kept for the life of the view model.
    ''' </summary>
    Friend ReadOnly Property UndoEngine() As UndoEngine
        Get
            If _undoEngine Is Nothing Then
                _undoEngine = New UndoEngine
            End If
            Return _undoEngine
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Sets <see cref="IsChanged" /> to True.
    ''' </summary>
    Friend Sub SetChanged()
        _IsChanged = True
        OnViewModelStateChanged()
    End Sub

    ''' <summary>
    ''' Sets <see cref="IsChanged" /> to False.
    ''' </summary>
    Friend Sub SetUnchanged()
        _IsChanged = False
        OnViewModelStateChanged()
    End Sub

    ''' <summary>
    ''' Used once the object matches its stored form after a load or save, so both IsNew and
    ''' IsChanged are cleared.
    ''' </summary>
    Friend Sub SetOld()
        _IsChanged = False
        _IsNew = False
        OnViewModelStateChanged()
    End Sub

    ''' <summary>
    ''' Leaves IsChanged untouched, so it can be called after a constructor's SetUnchanged to give a
    ''' new but unchanged object.
    ''' </summary>
    Friend Sub SetNew()
        _IsNew = True
        OnViewModelStateChanged()
    End Sub

    ''' <summary>
    ''' Does nothing by default; overrides report problems by throwing.
    ''' </summary>
    Public Overridable Sub Validate()

    End Sub

#End Region

#Region "Error handling"

    Public Delegate Sub ViewModelErrorEventHandler(sender As Object, e As ViewModelErrorEventArgs)

    ''' <summary>
    ''' Handlers run first and may set ThrowException to False to swallow the error. It starts as
    ''' True, so with no handler or no change the exception is thrown again.
    ''' </summary>
    Protected Sub RaiseViewModelError(ex As Exception)
        Dim e As New ViewModelErrorEventArgs(ex)
        RaiseEvent ViewModelError(Me, e)
        If e.ThrowException Then
            Throw e.Exception
        End If
    End Sub

    ''' <summary>
    ''' Handles runtime errors or exceptions that cause problems when applying changes to the data store.
    ''' </summary>
    Public Event ViewModelError As ViewModelErrorEventHandler

#End Region


End Class

''' <summary>
''' Carries the failing exception. RaiseViewModelError reads only ThrowException, not the inherited
''' Cancel flag.
''' </summary>
Public Class ViewModelErrorEventArgs
    Inherits CancelEventArgs

#Region "Fields"

    Private _exception As Exception
    Private _throwException As Boolean

#End Region

#Region "Constructors"

    Public Sub New(ex As Exception)
        _exception = ex
        _throwException = True
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property [Exception]() As Exception
        Get
            Return _exception
        End Get
    End Property

    Public Property ThrowException() As Boolean
        Get
            Return _throwException
        End Get
        Set(value As Boolean)
            _throwException = value
        End Set
    End Property

#End Region

End Class
