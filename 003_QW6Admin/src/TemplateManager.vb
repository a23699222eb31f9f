' Tracks the open ApplicationViewModel templates in a bindable list, along with which one is
' current, and reports list changes through events. Opening, creating and adding all go through
' AddTemplate, which appends the template and then raises TemplateAdded. Removal goes through
' RemoveTemplate, which asks TemplateRemoving handlers first and lets any of them veto it. The
' current-template pointer is separate from the list: adding does not select a template, and
' removing does not clear the selection. The event-args classes carry the affected template, plus
' a cancel flag or the caught exception.
Imports PELTENOR.UI.WinForms

Public Class TemplateManager

#Region "Events"
    Public Event TemplateAdded As TemplateAddedEventHandler
    Public Delegate Sub TemplateAddedEventHandler(ByVal sender As Object, ByVal e As TemplateManagerEventArgs)
    Public Event TemplateRemoving As TemplateRemovingEventHandler
    Public Delegate Sub TemplateRemovingEventHandler(ByVal sender As Object, ByVal e As TemplateManagerCancelEventArgs)
    Public Event TemplateRemoved As TemplateRemovedEventHandler
    Public Delegate Sub TemplateRemovedEventHandler(ByVal sender As Object, ByVal e As TemplateManagerEventArgs)
    Public Event CurrentTemplateChanged As CurrentTemplateChangedEventHandler
    Public Delegate Sub CurrentTemplateChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event TemplateError As TemplateErrorEventHandler
    Public Delegate Sub TemplateErrorEventHandler(ByVal sender As Object, ByVal e As TemplateManagerErrorEventArgs)
#End Region

#Region "Methods"

    ''' <summary>
    ''' Loads the template from source before listing it. If Open throws, the template is not added,
    ''' and TemplateError receives the partly built template with the exception instead of the
    ''' exception propagating.
    ''' </summary>
    Public Sub OpenTemplate(ByVal source As String)
        Dim t = (New ApplicationViewModel)
        Try
            t.Open(source)
            AddTemplate(t)
        Catch ex As Exception
            RaiseEvent TemplateError(Me, New TemplateManagerErrorEventArgs(t, ex))
        End Try
    End Sub

    ''' <summary>
    ''' Only sets FileName and reads nothing from source, so the template starts empty.
    ''' </summary>
    Public Sub NewTemplate(ByVal source As String)
        Dim t = New ApplicationViewModel
        t.FileName = source
        AddTemplate(t)
    End Sub

    Public Sub AddTemplate(ByVal template As ApplicationViewModel)
        Me.Templates.Add(template)
        RaiseEvent TemplateAdded(Me, CreateEventArgs(template))
    End Sub

    ''' <summary>
    ''' All TemplateRemoving handlers share one args object, so any handler that sets Cancel to True
    ''' keeps the template and suppresses TemplateRemoved.
    ''' </summary>
    Public Sub RemoveTemplate(ByVal template As ApplicationViewModel)
        Dim e = CreateCancelEventArgs(template)
        RaiseEvent TemplateRemoving(Me, e)

        If Not e.Cancel Then
            Me.Templates.Remove(template)
            RaiseEvent TemplateRemoved(Me, CreateEventArgs(template))
        End If

    End Sub

    Public Sub RemoveCurrentTemplate()
        RemoveTemplate(CurrentTemplate)
    End Sub
#End Region

#Region "Properties"

    Private _Templates As BindingListEx(Of ApplicationViewModel)
    Public ReadOnly Property Templates As BindingListEx(Of ApplicationViewModel)
        Get
            If (_Templates Is Nothing) Then
                _Templates = New BindingListEx(Of ApplicationViewModel)
            End If

            Return _Templates
        End Get
    End Property

    Private _CurrentTemplate As ApplicationViewModel
    Public Property CurrentTemplate As ApplicationViewModel
        Get
            Return _CurrentTemplate
        End Get
        Set(ByVal value As ApplicationViewModel)
            ' Uses a reference comparison, so assigning the same instance again raises no
            ' CurrentTemplateChanged.
            If Not _CurrentTemplate Is value Then
                _CurrentTemplate = value
                RaiseEvent CurrentTemplateChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

#End Region

#Region "Helper Functions"

    Private Function CreateEventArgs(ByVal template As ApplicationViewModel) As TemplateManagerEventArgs
        Return New TemplateManagerEventArgs(template)
    End Function

    Private Function CreateCancelEventArgs(ByVal template As ApplicationViewModel) As TemplateManagerCancelEventArgs
        Return New TemplateManagerCancelEventArgs(template)
    End Function

#End Region
End Class

#Region "Event Args"

Public Class TemplateManagerEventArgs
    Inherits EventArgs

    Sub New(ByVal template As ApplicationViewModel)
        _template = template
    End Sub

    Private _template As ApplicationViewModel
    Public ReadOnly Property Template As ApplicationViewModel
        Get
            Return _template
        End Get
    End Property

End Class

''' <summary>
''' Handlers set Cancel to True to stop the removal; it starts as False.
''' </summary>
Public Class TemplateManagerCancelEventArgs
    Inherits TemplateManagerEventArgs

    Sub New(ByVal template As ApplicationViewModel)
        MyBase.New(template)
    End Sub

    Private _Cancel As Boolean
    Public Property Cancel As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property

End Class

''' <summary>
''' Passed to TemplateError with the template whose Open failed and the exception that stopped it.
''' </summary>
Public Class TemplateManagerErrorEventArgs
    Inherits TemplateManagerEventArgs

    Sub New(ByVal template As ApplicationViewModel, ByVal e As Exception)
        MyBase.New(template)
        _exception = e
    End Sub

    Private _exception As Exception
    Public ReadOnly Property Exception As Exception
        Get
            Return _exception
        End Get
    End Property
End Class
#End Region
