' Keeps the statistics list as one master list, AllItems, plus two partitions, VisibleItems and
' HiddenItems, all created lazily on first access. Load and LoadDefault fill the master list from
' the data service and sort each item into a partition by its Visible flag. MakeHidden and
' MakeVisible then move an item between partitions. AcceptChanges rebuilds the master list from
' the partitions, commits every item and saves the resulting models to the configured stats file.
' The lookup methods read only AllItems and each item's Visible flag, not the partition lists.
Imports PELTENOR.Core
Imports Lorvilor.QualityWindow.Models

Public Class StatisticsViewModel
    Inherits BaseViewModel

    Public Sub New()


    End Sub

    Private _allItems As List(Of StatisticItemViewModel)
    Public ReadOnly Property AllItems As List(Of StatisticItemViewModel)
        Get
            If (_allItems Is Nothing) Then
                _allItems = New List(Of StatisticItemViewModel)
            End If

            Return _allItems
        End Get

    End Property


    Private _hiddenItems As List(Of StatisticItemViewModel)
    Public ReadOnly Property HiddenItems As List(Of StatisticItemViewModel)
        Get
            If (_hiddenItems Is Nothing) Then
                _hiddenItems = New List(Of StatisticItemViewModel)
            End If

            Return _hiddenItems
        End Get

    End Property

    Private _visibleItems As List(Of StatisticItemViewModel)
    Public ReadOnly Property VisibleItems As List(Of StatisticItemViewModel)
        Get
            If (_visibleItems Is Nothing) Then
                _visibleItems = New List(Of StatisticItemViewModel)
            End If

            Return _visibleItems
        End Get

    End Property


    ''' <summary>
    ''' Moves the item into HiddenItems. The Contains checks keep at most one copy of an item in
    ''' each list. AllItems is left untouched, so the lookups still find the item.
    ''' </summary>
    Public Sub MakeHidden(ByVal item As StatisticItemViewModel)
        If VisibleItems.Contains(item) Then VisibleItems.Remove(item)
        If Not HiddenItems.Contains(item) Then HiddenItems.Add(item)
        item.Visible = False
    End Sub

    Public Sub MakeVisible(ByVal item As StatisticItemViewModel)
        If HiddenItems.Contains(item) Then HiddenItems.Remove(item)
        If Not VisibleItems.Contains(item) Then VisibleItems.Add(item)
        item.Visible = True
    End Sub

    ''' <summary>
    ''' Does a case-insensitive substring match on Description among items whose Visible flag is
    ''' False; "temp" matches "Max Temperature". The result is a lazy LINQ query, so it reflects
    ''' AllItems at the time it is enumerated.
    ''' </summary>
    Public Function FindHiddenItemsByDescription(ByVal value As String) As IEnumerable(Of StatisticItemViewModel)
        Return Me.AllItems.Where(Function(item) (Not item.Visible) AndAlso (item.Description.ToLower.Contains(value.ToLower))).Select(Function(item) item)
    End Function

    Public Function FindVisibleItemsByDescription(ByVal value As String) As IEnumerable(Of StatisticItemViewModel)
        Return Me.AllItems.Where(Function(item) item.Visible AndAlso (item.Description.ToLower.Contains(value.ToLower))).Select(Function(item) item)
    End Function

    ''' <summary>
    ''' Returns the first item with a matching ID, or Nothing when none matches.
    ''' </summary>
    Public Function FindByID(ByVal id As Integer) As StatisticItemViewModel
        Return Me.AllItems.FirstOrDefault(Function(item) (item.ID = id))
    End Function

    ''' <summary>
    ''' Matches on Abbreviation using an ordinal, case-insensitive comparison.
    ''' </summary>
    Public Function FindByName(ByVal value As String) As StatisticItemViewModel
        Return Me.AllItems.FirstOrDefault(Function(item) item.Abbreviation.Equals(value, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function FindByDescription(ByVal value As String) As StatisticItemViewModel
        Return Me.AllItems.FirstOrDefault(Function(item) item.Description.Equals(value, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Replaces all three lists with the statistics read from the settings' StatsFile. Each new
    ''' item goes into VisibleItems or HiddenItems by its own Visible value, so the partitions start
    ''' out agreeing with the flags.
    ''' </summary>
    Public Sub Load()
        Dim stats = AdminViewModel.Instance.DataService.LoadStatistics(AdminViewModel.Instance.Settings.StatsFile)

        AllItems.Clear()
        VisibleItems.Clear()
        HiddenItems.Clear()

        For Each stat In stats
            Me.AllItems.Add(New StatisticItemViewModel(stat))
            If (Me.AllItems.Last.Visible) Then
                Me.VisibleItems.Add(Me._allItems.Last)
            Else
                Me.HiddenItems.Add(Me._allItems.Last)
            End If
        Next

        SetOld()
    End Sub

    ''' <summary>
    ''' Does the same rebuild as Load, but from the data service's default statistics, and it ends
    ''' with SetChanged instead of SetOld.
    ''' </summary>
    Public Sub LoadDefault()
        Dim stats = AdminViewModel.Instance.DataService.GetDefaultStatistics()

        AllItems.Clear()
        VisibleItems.Clear()
        HiddenItems.Clear()

        For Each stat In stats
            Me.AllItems.Add(New StatisticItemViewModel(stat))
            If Me.AllItems.Last.Visible Then
                Me.VisibleItems.Add(Me._allItems.Last)
            Else
                Me.HiddenItems.Add(Me._allItems.Last)
            End If
        Next

        SetChanged()
    End Sub

    ''' <summary>
    ''' The partition order decides the saved order: with VisibleItems [A, C] and HiddenItems [B],
    ''' AllItems becomes [A, C, B] and the models are saved in that order. An item that is in
    ''' AllItems but in neither partition is dropped and not saved.
    ''' </summary>
    Public Overrides Sub AcceptChanges()
        Dim models = New Collections.ObjectModel.Collection(Of StatisticModel)

        AllItems.Clear()
        AllItems.AddRange(VisibleItems)
        AllItems.AddRange(HiddenItems)

        ' Each item commits its own edits before its model is collected, so the saved models carry
        ' the current values.
        For Each item In Me._allItems
            item.AcceptChanges()
            models.Add(item.GetModel)
        Next

        AdminViewModel.Instance.DataService.SaveStatistics(models, AdminViewModel.Instance.Settings.StatsFile)
        SetOld()
    End Sub

    Public Overrides ReadOnly Property IsChanged As Boolean
        Get
            ' Reports a change when the base flag is set or any single item reports one, so
            ' editing one statistic marks the whole view model as changed.
            Return MyBase.IsChanged OrElse Me.AllItems.Any(Function(t) t.IsChanged)
        End Get
    End Property

    Public Overrides Sub RejectChanges()
        ' Discards unsaved edits by rereading the stats file, which rebuilds all three lists.
        Load()

        SetOld()

    End Sub
End Class
