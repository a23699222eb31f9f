' Keeps the editable, ordered list of rules and keeps each item's Index equal to its position in
' that list. Items reach the list through AddNewItem or InsertItem, which hook their property
' events. Edits feed the undo engine and mark the collection changed. An item that sets its own
' Index is moved, or removed when Index is -1, and an item whose IsDeleted turns back to False is
' put back in. List events then set the parent and renumber the items after them. Load,
' LoadDefault and Save move rules between the shared data service and the rules file, and the
' letter-string methods map rule names to positions A–Z.
Imports Lorvilor.QualityWindow.Models
Imports System.Text
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Public Class RulesViewModel
    Inherits BaseViewModel
    Implements IListSource
    Implements IEnumerable

    Private _innerList As BindingListEx(Of RuleItemViewModel)
    Public Sub New()
        SetNew()
    End Sub

    ''' <summary>
    ''' Built on first use, so the ListChanged and BeforeRemoveItem handlers are attached exactly
    ''' once, whichever member touches the list first.
    ''' </summary>
    Private ReadOnly Property InnerList As BindingListEx(Of RuleItemViewModel)
        Get
            If _innerList Is Nothing Then
                _innerList = New BindingListEx(Of RuleItemViewModel)
                AddHandler _innerList.ListChanged, AddressOf OnInnerListChanged
                AddHandler _innerList.BeforeRemoveItem, AddressOf OnInnerListBeforeRemoveItem
            End If
            Return _innerList
        End Get
    End Property


    ''' <summary>
    ''' Zones and operators are not copied; they are read from the shared data service each time.
    ''' </summary>
    Public ReadOnly Property Zones As ReadOnlyCollection(Of RuleZoneModel)
        Get
            Return AdminViewModel.Instance.DataService.RuleZones
        End Get
    End Property
    Public ReadOnly Property Operators As ReadOnlyCollection(Of RuleOperatorModel)
        Get
            Return AdminViewModel.Instance.DataService.RuleOperators
        End Get
    End Property

    Public Sub AddNew()
        AddNewItem(New RuleItemViewModel())
    End Sub

    ''' <summary>
    ''' Handlers are wired before Add so that the item's later Index update already reaches
    ''' OnRuleItemPropertyChanged. New items get their position through the Index property and other
    ''' items through SetIndex.
    ''' </summary>
    Public Sub AddNewItem(ByVal item As RuleItemViewModel)
        Try
            WireItemEvents(item)
            InnerList.Add(item)
            If item.IsNew() Then
                item.Index = InnerList.IndexOf(item)
            Else
                item.SetIndex(InnerList.IndexOf(item))
            End If
            SetChanged()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Existing items at index and after shift down one, and OnInnerListChanged renumbers them.
    ''' </summary>
    Public Sub InsertItem(ByVal index As Integer, ByVal item As RuleItemViewModel)
        WireItemEvents(item)
        InnerList.Insert(index, item)
        If item.IsNew() Then
            item.Index = index
        Else
            item.SetIndex(index)
        End If
        SetChanged()
    End Sub

    ''' <summary>
    ''' IsDeleted is set before removal and the item's handlers stay attached, so a later IsDeleted
    ''' = False (for example from undo) reaches OnRuleItemPropertyChanged, which puts the item back.
    ''' </summary>
    Public Sub RemoveItem(ByVal item As RuleItemViewModel)
        item.IsDeleted = True
        InnerList.Remove(item)
        SetChanged()
    End Sub
    Public Sub RemoveItemAt(ByVal index As Integer)
        RemoveItem(InnerList.Item(index))
    End Sub

    Public Function GetItemAt(ByVal index As Integer) As RuleItemViewModel
        Return InnerList.Item(index)
    End Function

    Public Function IndexOfItem(ByVal item As RuleItemViewModel) As Integer
        Return InnerList.IndexOf(item)
    End Function

    ''' <summary>
    ''' Handlers are detached first, so cleared items no longer record undo units or mark this
    ''' collection changed.
    ''' </summary>
    Public Sub ClearItems()
        UnwireItemEvents()
        InnerList.Clear()
        SetChanged()
    End Sub

    Public Sub MoveItem(ByVal oldIndex As Integer, ByVal newIndex As Integer)
        InnerList.Move(oldIndex, newIndex)
        SetChanged()
    End Sub

    Public ReadOnly Property ItemCount() As Integer
        Get
            Return InnerList.Count
        End Get
    End Property

    ''' <summary>
    ''' Ends with SetOld and an empty undo history, so the rules just read from the file become the
    ''' unchanged baseline.
    ''' </summary>
    Public Sub Load()
        ClearItems()
        For Each model As RuleModel In AdminViewModel.Instance.DataService.LoadRules(AdminViewModel.Instance.Settings.RulesFile)
            AddNewItem(New RuleItemViewModel(model))
        Next
        SetOld()
        Me.UndoEngine.Clear()
    End Sub

    ''' <summary>
    ''' Unlike Load, this ends as changed, because the defaults are not yet in the rules file and
    ''' must be saved.
    ''' </summary>
    Public Sub LoadDefault()
        ClearItems()
        For Each model As RuleModel In AdminViewModel.Instance.DataService.GetDefaultRules()
            AddNewItem(New RuleItemViewModel(model))
        Next
        SetChanged()
        Me.UndoEngine.Clear()
    End Sub

    ''' <summary>
    ''' Items are committed and turned into models in list order, and that order is what gets
    ''' written. The shared Rules instance is then reloaded from the file just written.
    ''' </summary>
    Public Sub Save()
        Me.AcceptChanges()
        Dim modelCollection As New List(Of RuleModel)
        For Each item As RuleItemViewModel In InnerList
            modelCollection.Add(item.GetModel())
        Next
        AdminViewModel.Instance.DataService.SaveRules(modelCollection, AdminViewModel.Instance.Settings.RulesFile)
        AdminViewModel.Instance.Rules.Load()
        SetOld()
    End Sub

    ''' <summary>
    ''' Every item is checked, and all messages are gathered into one ValidationException instead of
    ''' stopping at the first one. Duplicate names are matched exactly: names A, B, A add "Rule(s) A
    ''' already exist."
    ''' </summary>
    Public Overrides Sub Validate()
        Dim errorInfo As New List(Of String)
        Dim duplicateNames As IList(Of String)
        For Each model As RuleItemViewModel In InnerList
            Try
                model.Validate()
            Catch ex As Exception
                errorInfo.Add(ex.Message)
            End Try
        Next
        duplicateNames = InnerList.GroupBy(Function(t) t.Name).Where(Function(g) g.Count > 1).Select(Function(g) g.Key).ToList
        If duplicateNames.Count > 0 Then
            errorInfo.Add("Rule(s) " & String.Join(",", duplicateNames.ToArray) & " already exist.")
        End If
        If errorInfo.Count > 0 Then
            Throw New ValidationException(String.Join(Environment.NewLine, errorInfo.ToArray()))
        End If
    End Sub

    Public Overrides Sub AcceptChanges()
        For Each model As RuleItemViewModel In InnerList
            model.AcceptChanges()
        Next
        SetOld()
    End Sub
    ''' <summary>
    ''' True if the collection itself was flagged or any single item is new or edited, so edits made
    ''' only inside an item still count.
    ''' </summary>
    Public Overrides ReadOnly Property IsChanged As Boolean
        Get
            Return MyBase.IsChanged OrElse InnerList.Any(Function(t) t.IsNew OrElse t.IsChanged)
        End Get
    End Property

    ''' <summary>
    ''' Each item currently in the list is asked to revert.
    ''' </summary>
    Public Overrides Sub RejectChanges()
        For Each item As RuleItemViewModel In InnerList
            item.RejectChanges()
        Next
    End Sub

    ''' <summary>
    ''' Turns comma-separated names into one letter per name, taken from the item's list position.
    ''' With items X, Y, Z, the value "Z,X" gives "CA". Unknown names are skipped, and names are not
    ''' trimmed, so "X, Y" gives only "A".
    ''' </summary>
    Public Function ToCharacterString(ByVal value As String) As String
        Const ALPHABET = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim charIndex As Integer
        Dim itemVM As RuleItemViewModel
        Dim sb As New StringBuilder
        If String.IsNullOrEmpty(value) Then Return ""
        If Me.InnerList.Count = 0 Then Return ""
        ' Built with Dictionary.Add, which throws ArgumentException if two items share a name.
        Dim dict As Dictionary(Of String, RuleItemViewModel) = ToDictionary()
        Dim items As String() = value.Split(CChar(","))
        For Each name As String In items
            If dict.ContainsKey(name) Then
                itemVM = dict.Item(name)
                charIndex = InnerList.IndexOf(itemVM)
                sb.Append(ALPHABET.Chars(charIndex).ToString)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Reverses ToCharacterString. With items X, Y, Z, "CA" gives "Z,X". A character that is not an
    ''' uppercase letter, or whose position is past the end of the list, is skipped.
    ''' </summary>
    Public Function FromCharacterString(ByVal value As String) As String
        Const ALPHABET = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim charIndex As Integer
        Dim itemVM As RuleItemViewModel
        Dim nameCollection As New List(Of String)
        If String.IsNullOrEmpty(value) Then Return ""
        If Me.InnerList.Count = 0 Then Return ""
        For Each cha As Char In value.ToCharArray()
            charIndex = ALPHABET.IndexOf(cha)
            If charIndex <> -1 AndAlso charIndex < Me.InnerList.Count Then
                itemVM = Me.InnerList.Item(charIndex)
                If itemVM IsNot Nothing Then
                    nameCollection.Add(itemVM.Name)
                End If
            End If
        Next
        Return String.Join(",", nameCollection.ToArray)
    End Function


    Public Function ToDictionary() As Dictionary(Of String, RuleItemViewModel)
        Dim dict As New Dictionary(Of String, RuleItemViewModel)
        For i = 0 To Me.InnerList.Count - 1
            dict.Add(Me.InnerList.Item(i).Name, Me.InnerList.Item(i))
        Next
        Return dict
    End Function

#Region " IListSource Implementation "

    Private ReadOnly Property ContainsListCollection() As Boolean Implements IListSource.ContainsListCollection
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Binding goes straight to the inner list, so grid edits raise its ListChanged and
    ''' BeforeRemoveItem events and reach the handlers below.
    ''' </summary>
    Private Function GetList() As System.Collections.IList Implements IListSource.GetList
        Return InnerList
    End Function

#End Region


#Region " IEnumerable Implementation "

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return InnerList.GetEnumerator
    End Function

#End Region

#Region " ItemViewModel Collection Events "

    Private Sub UnwireItemEvents()
        For Each item As RuleItemViewModel In InnerList
            UnwireItemEvents(item)
        Next
    End Sub

    Private Sub UnwireItemEvents(ByVal item As RuleItemViewModel)
        RemoveHandler item.PropertyChanging, AddressOf OnRuleItemPropertyChanging
        RemoveHandler item.PropertyChanged, AddressOf OnRuleItemPropertyChanged
    End Sub

    Private Sub WireItemEvents()
        For Each item As RuleItemViewModel In InnerList
            WireItemEvents(item)
        Next
    End Sub

    Private Sub WireItemEvents(ByVal item As RuleItemViewModel)
        AddHandler item.PropertyChanging, AddressOf OnRuleItemPropertyChanging
        AddHandler item.PropertyChanged, AddressOf OnRuleItemPropertyChanged
    End Sub

    ''' <summary>
    ''' Records an undo unit before the value changes, keyed by item and property name.
    ''' </summary>
    Private Sub OnRuleItemPropertyChanging(ByVal sender As Object, ByVal e As PropertyChangingEventArgs)
        Me.UndoEngine.AddUnit(sender, e.PropertyName)
    End Sub

    ''' <summary>
    ''' The Index branch lets an item move itself. Setting Index to 3 moves it to position 3, and
    ''' setting it to -1 removes it.
    ''' </summary>
    Private Sub OnRuleItemPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        SetChanged()
        Dim item As RuleItemViewModel = CType(sender, RuleItemViewModel)
        Select Case e.PropertyName
            Case "Index"
                'Handle Index Change
                If item.Index = -1 Then
                    'remove item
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
                'Handle IsDeleted
                If Not item.IsDeleted Then
                    ' Handlers are removed first because InsertItem and AddNewItem wire them
                    ' again. Without this the item would carry two sets of handlers and every edit
                    ' would be handled twice.
                    If Not InnerList.Contains(item) Then
                        'remove event handler so that not recursive call
                        UnwireItemEvents(item)
                        If item.Index < ItemCount Then
                            InsertItem(item.Index, item)
                        Else
                            AddNewItem(item)
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Renumbers only the positions that shifted. Inserting at 1 into four items renumbers
    ''' positions 2–3. Deleting position 1 from four renumbers 1–2 of the remaining three. A move
    ''' from 4 to 1 renumbers 1–4.
    ''' </summary>
    Private Sub OnInnerListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
        Select Case e.ListChangedType
            Case ListChangedType.ItemAdded
                Me.InnerList(e.NewIndex).SetParent(Me)
                For i = e.NewIndex + 1 To Me.ItemCount - 1
                    Me.InnerList(i).SetIndex(i)
                Next
            Case ListChangedType.ItemDeleted
                For i = e.NewIndex To Me.ItemCount - 1
                    Me.InnerList(i).SetIndex(i)
                Next
            Case ListChangedType.ItemMoved
                If e.OldIndex < e.NewIndex Then
                    For i = e.OldIndex To e.NewIndex
                        Me.InnerList(i).SetIndex(i)
                    Next
                Else
                    For i = e.NewIndex To e.OldIndex
                        Me.InnerList(i).SetIndex(i)
                    Next
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Flags removals made directly on the list, such as from a bound grid, the same way RemoveItem
    ''' does.
    ''' </summary>
    Private Sub OnInnerListBeforeRemoveItem(ByVal sender As Object, ByVal e As BindingListExCancelEventArgs)
        Me.InnerList(e.ItemIndex).IsDeleted = True
    End Sub

#End Region

    ''' <summary>
    ''' Gives the same comma-separated form that ToCharacterString takes and FromCharacterString
    ''' returns.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim separator As String = ","
        Return String.Join(separator, Me.InnerList.Select(Function(t) t.Name))
    End Function

End Class

''' <summary>
''' A read-only view of one RuleModel's ID and Name, with no change tracking.
''' </summary>
Public Class RuleViewModel

    Private _model As RuleModel

    Public Sub New()
        Me.New(New RuleModel)
    End Sub

    Public Sub New(ByVal model As RuleModel)
        _model = model
    End Sub
    Public ReadOnly Property ID As Integer
        Get
            Return _model.RuleID
        End Get
    End Property
    Public ReadOnly Property Name As String
        Get
            Return _model.Name
        End Get
    End Property
End Class
