' Two view models for a directory file. DirectoryViewModel holds a caption, file name, user groups
' and an ordered list of DirectoryItemViewModel entries, each wrapping a DirectoryItemModel.
' Models are read in during initialization and written back in AcceptChanges; Open and Save go
' through AdminViewModel.Instance.DataService. The directory listens to each item's events. It
' records an undo unit before a change, then marks itself changed and turns Index or IsDeleted
' changes into moves, removals or re-insertions. The list's ListChanged handler keeps every item's
' Index equal to its position through SetIndex, which raises no events, so renumbering never
' starts another move.
Imports System.Diagnostics.CodeAnalysis
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.IO

Imports Lorvilor.QualityWindow.Models

Public Class DirectoryItemViewModel
    Inherits BaseViewModel
    Implements IListItemIndex

#Region "Constructors"

    ''' <summary>
    ''' SetNew runs after the chained constructor's SetUnchanged, so the item ends up new but
    ''' unchanged.
    ''' </summary>
    Public Sub New()
        Me.New(New DirectoryItemModel())
        MyBase.SetNew()
    End Sub

    ''' <summary>
    ''' During initialization AccessRights "R" maps to ReadOnly True and any other value to False,
    ''' and Index starts at -1 until a list places the item.
    ''' </summary>
    Public Sub New(ByVal model As DirectoryItemModel)
        _Model = model
        InitializeComponent()
    End Sub

#End Region

#Region "Initialization"

    Private Sub InitializeComponent()
        _ReadOnly = IIf(_Model.AccessRights = "R", True, False)
        _FileName = _Model.FileName
        _Title = _Model.Title
        _ViewName = _Model.ViewName
        _Index = -1

        MyBase.SetUnchanged()
    End Sub

#End Region

#Region "Variables"

    Private _Model As DirectoryItemModel
    Private _ReadOnly As Boolean
    Private _FileName As String
    Private _ViewName As String
    Private _Title As String
    ''' <summary>
    ''' Position in the owning directory list, or -1 when not placed.
    ''' </summary>
    Private _Index As Integer
    Private _views As BindingList(Of String)
    Private _Selected As Boolean

#End Region

#Region "Properties"

    Public Function GetModel() As DirectoryItemModel
        Return _Model
    End Function

    ''' <summary>
    ''' Never copied to the model; DirectoryViewModel.RemoveSelected uses it to pick entries to
    ''' drop.
    ''' </summary>
    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal value As Boolean)
            If _Selected <> value Then
                OnPropertyChanging("Selected")
                _Selected = value
                OnPropertyChanged("Selected")
            End If
        End Set
    End Property


    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal value As Boolean)
            If _ReadOnly <> value Then
                OnPropertyChanging("ReadOnly")
                _ReadOnly = value
                OnPropertyChanged("ReadOnly")
            End If
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            If _FileName <> value Then
                OnPropertyChanging("FileName")
                _FileName = value
                OnPropertyChanged("FileName")
            End If
        End Set
    End Property

    Public Property ViewName() As String
        Get
            Return _ViewName
        End Get
        Set(ByVal value As String)
            If _ViewName <> value Then
                OnPropertyChanging("ViewName")
                _ViewName = value
                OnPropertyChanged("ViewName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Built once on first read and then cached, so a later FileName change does not refresh it.
    ''' The first entry is an empty string, followed by the stored query names from the file's
    ''' schema.
    ''' </summary>
    Public ReadOnly Property Views() As BindingList(Of String)
        Get
            If _views Is Nothing Then
                _views = GetViews()
            End If
            Return _views
        End Get
    End Property


    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            If _Title <> value Then
                OnPropertyChanging("Title")
                _Title = value
                OnPropertyChanged("Title")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Checks the disk on every read, using the current FileName.
    ''' </summary>
    Public ReadOnly Property FileExists() As Boolean
        Get
            Return File.Exists(FileName)
        End Get
    End Property

#End Region

#Region "IRevertibleChangeTracking Members"

    ''' <summary>
    ''' ReadOnly True is written as "R" and False as "RW", so RejectChanges reads it back the same
    ''' way.
    ''' </summary>
    Public Overrides Sub AcceptChanges()

        _Model.AccessRights = IIf(_ReadOnly, "R", "RW")
        _Model.Title = _Title
        _Model.FileName = _FileName
        _Model.ViewName = _ViewName
        MyBase.SetUnchanged()

    End Sub

    ''' <summary>
    ''' Rereads the model, which discards edits and also resets Index to -1 without raising events.
    ''' </summary>
    Public Overrides Sub RejectChanges()
        InitializeComponent()
    End Sub

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Two items are equal when file name and view name match ignoring case and ReadOnly matches;
    ''' Title, Index and Selected are ignored. The VB And evaluates all three comparisons.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        If TypeOf obj IsNot DirectoryItemViewModel Then
            Return False
        Else
            Dim other As DirectoryItemViewModel = CType(obj, DirectoryItemViewModel)
            Return String.Equals(other.FileName, Me.FileName, StringComparison.InvariantCultureIgnoreCase) And String.Equals(other.ViewName, Me.ViewName, StringComparison.InvariantCultureIgnoreCase) And other.ReadOnly = Me.ReadOnly
        End If
    End Function

#End Region

#Region "IListItemIndex Members"

    ''' <summary>
    ''' Setting this raises events that the owning directory turns into a move, or into a removal
    ''' when the value is -1.
    ''' </summary>
    Public Property Index() As Integer Implements IListItemIndex.Index
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            If _Index <> value Then
                MyBase.OnPropertyChanging("Index")
                _Index = value
                MyBase.OnPropertyChanged("Index")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Writes silently; the directory's ListChanged handler uses it to renumber without starting
    ''' another move.
    ''' </summary>
    Public Sub SetIndex(ByVal newIndex As Integer) Implements IListItemIndex.SetIndex
        _Index = newIndex
    End Sub

#End Region

#Region "Private Methods"


    ''' <summary>
    ''' If the file is missing or its schema fails to load, the error is caught and the list holds
    ''' only the blank entry.
    ''' </summary>
    Private Function GetViews() As BindingList(Of String)
        Dim list As New List(Of String)
        list.Add("")
        With AdminViewModel.Instance.DataService
            Try
                If FileExists Then
                    Dim schema = .LoadApplicationSchema(FileName)
                    For Each query In schema.StoredQueries
                        list.Add(query.Name)
                    Next
                End If
            Catch ex As Exception
            End Try
        End With

        Return New BindingList(Of String)(list)
    End Function

#End Region

End Class

Public Class DirectoryViewModel
    Inherits BaseViewModel

#Region "Constructors"

    ''' <summary>
    ''' Starts with a default caption and is marked new but unchanged.
    ''' </summary>
    Public Sub New()
        Me.New(New DirectoryModel() With {.Caption = "Untitled Directory File"})
        MyBase.SetNew()
    End Sub

    Public Sub New(ByVal model As DirectoryModel)
        _Model = model
        InitializeViewModel()
    End Sub

#End Region

#Region "Initialization"

    ''' <summary>
    ''' The property setters, AddItem and the user-group ListChanged handler all mark the object
    ''' changed or add undo units while the model is read. So the undo history is cleared and
    ''' SetUnchanged is called last, to leave a clean state.
    ''' </summary>
    Private Sub InitializeViewModel()
        _ID = _Model.DirectoryID
        _HelpFile = "https://help.example/tutorials/using-directory-files-in-qwadmin/"
        Me.FileName = _Model.FileName
        Me.Caption = _Model.Caption
        ClearItems()
        For Each item In _Model.DirectoryItems
            AddItem(New DirectoryItemViewModel(item))
        Next

        Me.UserGroups.Clear()
        For Each group In _Model.UserGroups
            Me.UserGroups.Add(group)
        Next

        UndoEngine.Clear()
        MyBase.SetUnchanged()
    End Sub

#End Region

#Region "Variables"

    Private _Model As DirectoryModel
    Private _ID As Integer
    Private _Caption As String
    Private _InnerList As BindingListEx(Of DirectoryItemViewModel)
    Private _FileName As String
    Private _Rights As Dictionary(Of String, String)
    Private _UserGroups As BindingList(Of String)
    Private _HelpFile As String

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Unlike Caption, no OnPropertyChanging is raised, so no undo unit is recorded for a file name
    ''' change.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            If _FileName <> value Then
                _FileName = value
                OnPropertyChanged("FileName")
            End If
        End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Returns a read-only item that is not added to the list. Its initializer setters run after
    ''' the constructor, so the item is already marked changed. Names containing "*" skip schema
    ''' loading and keep no title.
    ''' </summary>
    Public Function CreateItem(filename As String) As DirectoryItemViewModel
        Dim item As New DirectoryItemViewModel With {.FileName = filename, .ViewName = "", .ReadOnly = True}

        If Not filename.Contains("*") Then
            Dim schema = AdminViewModel.Instance.DataService.LoadApplicationSchema(filename)
            item.Title = schema.Title
        End If
        Return item
    End Function

    ''' <summary>
    ''' Matches on file name only, ignoring case; the view name is not compared.
    ''' </summary>
    Public Function ItemExists(filename As String) As Boolean
        Return (From item In InnerList Where item.FileName.Equals(filename, StringComparison.InvariantCultureIgnoreCase)).Any()
    End Function

    ''' <summary>
    ''' The item is wired before it is added, so it is watched from the moment ListChanged renumbers
    ''' it.
    ''' </summary>
    Public Sub AddItem(item As DirectoryItemViewModel)
        WireItemEvents(item)
        InnerList.Add(item)
        MyBase.SetChanged()
    End Sub

    ''' <summary>
    ''' Each item is flagged deleted while still wired. The directory therefore records an undo unit
    ''' and marks itself changed, and the IsDeleted handler ignores a True value. Only then are the
    ''' handlers removed.
    ''' </summary>
    Public Sub ClearItems()
        For Each item In InnerList
            item.IsDeleted = True
            UnwireItemEvents(item)
        Next

        InnerList.Clear()
    End Sub

    ''' <summary>
    ''' Inserting raises ItemAdded, which renumbers every item from index onward.
    ''' </summary>
    Public Sub InsertItem(index As Integer, item As DirectoryItemViewModel)
        WireItemEvents(item)
        InnerList.Insert(index, item)
        MyBase.SetChanged()
    End Sub

    ''' <summary>
    ''' The item stays wired and keeps its last Index. Setting IsDeleted back to False later
    ''' re-inserts it at that position through OnItemPropertyChanged.
    ''' </summary>
    Public Sub RemoveItem(item As DirectoryItemViewModel)
        item.IsDeleted = True
        InnerList.Remove(item)
    End Sub

    ''' <summary>
    ''' Removes without setting IsDeleted or unwiring, unlike RemoveItem.
    ''' </summary>
    Public Sub RemoveItemAt(index As Integer)
        InnerList.Remove(InnerList(index))
    End Sub

    ''' <summary>
    ''' Search uses the item's Equals, so an equal but different instance can match; -1 means not
    ''' found.
    ''' </summary>
    Public Function IndexOfItem(item As DirectoryItemViewModel)
        Return InnerList.IndexOf(item)
    End Function

    ''' <summary>
    ''' Like CreateItem but writable and appended at once; ViewName is left unset.
    ''' </summary>
    Public Sub AddFile(filename As String)
        Dim item As New DirectoryItemViewModel With {.FileName = filename, .ReadOnly = False}

        If Not filename.Contains("*") Then
            Dim schema = AdminViewModel.Instance.DataService.LoadApplicationSchema(filename)
            item.Title = schema.Title
        End If
        AddItem(item)
    End Sub

    Public Sub ShowHelpFile()
        Process.Start(HelpFile)
    End Sub

#End Region

#Region "Public Properties"

    Public Property Caption() As String
        Get
            Return _Caption
        End Get
        Set(ByVal value As String)
            If _Caption <> value Then
                OnPropertyChanging("Caption")
                _Caption = value
                OnPropertyChanged("Caption")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Created on first access; any add, remove or edit of the groups marks the directory changed.
    ''' </summary>
    Public ReadOnly Property UserGroups() As BindingList(Of String)
        Get
            If _UserGroups Is Nothing Then
                _UserGroups = New BindingList(Of String)
                AddHandler _UserGroups.ListChanged, AddressOf OnUserGroupsListChanged
            End If
            Return _UserGroups
        End Get
    End Property

    ''' <summary>
    ''' Created on first access with its change and removal handlers attached, so every later list
    ''' operation renumbers the items.
    ''' </summary>
    Public ReadOnly Property InnerList() As BindingListEx(Of DirectoryItemViewModel)
        Get
            If _InnerList Is Nothing Then
                _InnerList = New BindingListEx(Of DirectoryItemViewModel)
                AddHandler _InnerList.ListChanged, AddressOf OnInnerListChanged
                AddHandler _InnerList.BeforeRemoveItem, AddressOf OnInnerListBeforeRemoveItem
            End If
            Return _InnerList
        End Get
    End Property

    Public ReadOnly Property HelpFile() As String
        Get
            Return _HelpFile
        End Get
    End Property


#End Region

#Region "Methods"

    ''' <summary>
    ''' ItemMoved renumbers the span between the two positions.
    ''' </summary>
    Public Sub MoveItem(oldIndex As Integer, newIndex As Integer)
        InnerList.Move(oldIndex, newIndex)
        MyBase.SetChanged()
    End Sub

#End Region

    Public Function SelectedCount() As Integer
        Return (From t In InnerList Where t.Selected).Count
    End Function

    ''' <summary>
    ''' Rebuilds the list from the unselected items. ClearItems flags every item deleted and unwires
    ''' it, then the kept ones are restored and re-added and renumbered from 0. For example, A
    ''' (selected), B, C leaves B at 0 and C at 1, while A stays deleted and unwired.
    ''' </summary>
    Friend Sub RemoveSelected()
        Dim items As New List(Of DirectoryItemViewModel)((From t In InnerList Where Not t.Selected).ToList())
        ClearItems()
        For Each item In items
            item.IsDeleted = False
            AddItem(item)
        Next
    End Sub

#Region "IRevertibleChangeTracking Members"

    ''' <summary>
    ''' Each item is accepted before its model is collected, so the rebuilt DirectoryItems reflects
    ''' current edits in list order. This does not clear IsChanged; Save does that afterwards with
    ''' SetOld.
    ''' </summary>
    Public Overrides Sub AcceptChanges()
        _Model.DirectoryID = _ID
        _Model.FileName = _FileName
        _Model.Caption = _Caption

        _Model.DirectoryItems.Clear()
        For Each item As DirectoryItemViewModel In _InnerList
            item.AcceptChanges()
            _Model.DirectoryItems.Add(item.GetModel())
        Next

        _Model.UserGroups.Clear()
        If _UserGroups.Count > 0 Then
            _Model.UserGroups.AddRange(Me._UserGroups)
        End If
    End Sub

    ''' <summary>
    ''' True if the directory's own flag is set or any item reports a change.
    ''' </summary>
    Public ReadOnly Overrides Property IsChanged() As Boolean
        Get
            Return MyBase.IsChanged Or (From t In _InnerList Where t.IsChanged).Any()
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds from the model, dropping unsaved edits and undo history; IsNew is left as it was.
    ''' </summary>
    Public Overrides Sub RejectChanges()
        InitializeViewModel()
        MyBase.SetUnchanged()
    End Sub

#End Region

    ''' <summary>
    ''' FileName must already be set; the loaded model replaces the current one and the result is
    ''' marked neither new nor changed.
    ''' </summary>
    Public Sub Open()
        _Model = AdminViewModel.Instance.DataService.LoadDirectory(_FileName)
        Me.InitializeViewModel()
        MyBase.SetOld()
    End Sub

    ''' <summary>
    ''' AcceptChanges must run first so the model holds the edits being saved. If SaveDirectory
    ''' throws, SetOld is not reached and the flags remain set.
    ''' </summary>
    Public Sub Save()
        Me.AcceptChanges()
        AdminViewModel.Instance.DataService.SaveDirectory(_Model)
        MyBase.SetOld()
    End Sub

    ''' <summary>
    ''' Checks run in order and throw on the first failure: caption first, then item count.
    ''' </summary>
    Public Overrides Sub Validate()
        If String.IsNullOrEmpty(_Caption) Then
            Throw New ValidationException("Value required for caption")
        End If

        If InnerList.Count = 0 Then
            Throw New ValidationException("Directory file does not contain any items.")
        End If

    End Sub

#Region "Wire and unwire inner list item events"

    Private Sub WireItemEvents(item As DirectoryItemViewModel)
        AddHandler item.PropertyChanging, AddressOf OnItemPropertyChanging
        AddHandler item.PropertyChanged, AddressOf OnItemPropertyChanged
    End Sub

    Private Sub UnwireItemEvents(item As DirectoryItemViewModel)
        RemoveHandler item.PropertyChanging, AddressOf OnItemPropertyChanging
        RemoveHandler item.PropertyChanged, AddressOf OnItemPropertyChanged
    End Sub

    ''' <summary>
    ''' Records the item and property name before the change, so the undo unit can capture the old
    ''' value.
    ''' </summary>
    Private Sub OnItemPropertyChanging(sender As Object, e As System.ComponentModel.PropertyChangingEventArgs)
        MyBase.UndoEngine.AddUnit(sender, e.PropertyName)
    End Sub

    ''' <summary>
    ''' Any item change marks the directory changed. A new Index of -1 removes the item. Any other
    ''' Index moves it there from its current position; for example, an item at 0 set to 2 calls
    ''' MoveItem(0, 2).
    ''' </summary>
    Private Sub OnItemPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        MyBase.SetChanged()
        Dim item As DirectoryItemViewModel = sender

        Select Case e.PropertyName
            Case "Index"
                If item.Index = -1 Then
                    If InnerList.Contains(item) Then
                        RemoveItem(item)
                    End If
                Else
                    Dim oldIndex As Integer = InnerList.IndexOf(item)
                    If oldIndex <> item.Index Then
                        MoveItem(oldIndex, item.Index)
                    End If
                End If
            Case "IsDeleted"
                If Not item.IsDeleted Then
                    If Not InnerList.Contains(item) Then
                        ' Unwired first because InsertItem and AddItem wire it again; otherwise
                        ' each handler would be attached twice.
                        UnwireItemEvents(item)

                        ' With four items, a restored Index of 1 inserts the item at 1, and an
                        ' Index of 4 or more appends it.
                        If item.Index < InnerList.Count Then
                            InsertItem(item.Index, item)
                        Else
                            AddItem(item)
                        End If
                    End If
                End If
        End Select

    End Sub

#End Region

#Region "List Changes"

    ''' <summary>
    ''' Every removal is allowed.
    ''' </summary>
    Private Sub OnInnerListBeforeRemoveItem(sender As Object, e As BindingListExCancelEventArgs)
        e.Cancel = False
    End Sub

    ''' <summary>
    ''' Renumbers silently from the first affected position. Deleting at 1 from four items renumbers
    ''' the three left from position 1 onward. A move renumbers the span between the old and new
    ''' index inclusive, so a move from 3 to 1 renumbers positions 1 to 3.
    ''' </summary>
    Private Sub OnInnerListChanged(sender As Object, e As ListChangedEventArgs)
        Select Case e.ListChangedType
            Case System.ComponentModel.ListChangedType.ItemAdded
                For i As Integer = e.NewIndex To InnerList.Count - 1
                    InnerList(i).SetIndex(i)
                Next
            Case System.ComponentModel.ListChangedType.ItemDeleted
                For i As Integer = e.NewIndex To InnerList.Count - 1
                    InnerList(i).SetIndex(i)
                Next
            Case System.ComponentModel.ListChangedType.ItemMoved
                If e.OldIndex < e.NewIndex Then
                    For i As Integer = e.OldIndex To e.NewIndex
                        InnerList(i).SetIndex(i)
                    Next
                Else
                    For i As Integer = e.NewIndex To e.OldIndex
                        InnerList(i).SetIndex(i)
                    Next
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Every directory property change is recorded in the undo engine before the change event is
    ''' raised.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanging(propertyName As String)
        MyBase.UndoEngine.AddUnit(Me, propertyName)

        MyBase.OnPropertyChanging(propertyName)
    End Sub

#End Region

#Region "UserGroupsList Events"

    Private Sub OnUserGroupsListChanged(sender As Object, e As ListChangedEventArgs)
        MyBase.SetChanged()
    End Sub

#End Region

End Class
