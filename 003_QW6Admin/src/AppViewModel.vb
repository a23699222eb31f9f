' Keeps a list of ApplicationViewModel templates and republishes changes to that list as
' TemplateAdded and TemplateRemoved events. CreateTemplate and OpenTemplate build a template and
' add it through Templates. The lazily created collection sends each add or remove through
' TemplateCollectionChanged to the matching raise method. CurrentTemplate is stored on its own,
' and none of these calls update it.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Public Class AppViewModel

    ''' <summary>
    ''' Carries the affected template as the Element of a standard CollectionChangeEventArgs, so
    ''' listeners get the add or remove action together with the item.
    ''' </summary>
    Public Class TemplateCollectionChangedEventArgs
        Inherits CollectionChangeEventArgs

        Public Sub New(action As CollectionChangeAction, element As ApplicationViewModel)
            MyBase.New(action, element)
        End Sub

    End Class

    Private _Templates As ObservableCollection(Of ApplicationViewModel)
    Private _CurrentTemplate As ApplicationViewModel

    Public Property CurrentTemplate As ApplicationViewModel
        Get
            Return _CurrentTemplate
        End Get
        Set(value As ApplicationViewModel)
            _CurrentTemplate = value
        End Set
    End Property

    Public ReadOnly Property Templates As ObservableCollection(Of ApplicationViewModel)
        Get
            ' The collection and its handler are created together on first read, so the handler is
            ' attached once and every later add or remove is observed.
            If _Templates Is Nothing Then
                _Templates = New ObservableCollection(Of ApplicationViewModel)
                AddHandler _Templates.CollectionChanged, AddressOf TemplateCollectionChanged
            End If
            Return _Templates
        End Get
    End Property

    Public Sub CreateTemplate(filename As String)
        Dim template = New ApplicationViewModel
        template.FileName = filename
        Me.Templates.Add(template)
    End Sub

    Public Sub OpenTemplate(filename As String)
        ' Open runs before Add, so TemplateAdded subscribers get an already loaded template, and
        ' if Open throws, nothing is added.
        Dim template = New ApplicationViewModel
        template.Open(filename)
        Me.Templates.Add(template)
    End Sub

    Public Sub UpdateTemplate(template As ApplicationViewModel, Optional filename As String = Nothing)
        If filename Is Nothing Then
            template.Save(True)
        End If
    End Sub

    Private Sub TemplateCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        ' Only the first item of an add or remove is forwarded; Replace, Move and Reset
        ' notifications raise no event.
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                OnTemplateAdded(DirectCast(e.NewItems(0), ApplicationViewModel))
            Case NotifyCollectionChangedAction.Remove
                OnTemplateRemoved(DirectCast(e.OldItems(0), ApplicationViewModel))
        End Select

    End Sub

    Private Sub OnTemplateAdded(template As ApplicationViewModel)
        RaiseEvent TemplateAdded(Me, New TemplateCollectionChangedEventArgs(CollectionChangeAction.Add, template))
    End Sub


    Private Sub OnTemplateRemoved(template As ApplicationViewModel)
        RaiseEvent TemplateRemoved(Me, New TemplateCollectionChangedEventArgs(CollectionChangeAction.Remove, template))

    End Sub

    Public Event TemplateAdded(ByVal sender As Object, ByVal e As TemplateCollectionChangedEventArgs)
    Public Event TemplateRemoved(ByVal sender As Object, ByVal e As TemplateCollectionChangedEventArgs)

End Class
