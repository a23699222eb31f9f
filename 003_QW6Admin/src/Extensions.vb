' Provides shared extension methods for the admin UI: lookups and regex filters over field and
' unit view models, binding-list conversions, enum-to-list conversion, and a set of WinForms
' helpers. The PropertyGrid helpers depend on one another: GetPropertyGridView reads the grid's
' private view field by reflection, GetPropertyGridViewEditControl reads that view's edit box, and
' SelectAll and the focus-event wiring methods work on that edit box. The only module state is one
' toolstrip renderer, created on first use and shared by every toolstrip passed to
' UseCustomToolstripRenderer.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Text.RegularExpressions

'''<summary>
''' Extensions
''' </summary>
''' <remarks></remarks>
Friend Module Extensions
    ''' <summary>
    ''' Holds the single renderer instance; it stays Nothing until the ToolStripRenderer property is
    ''' first read.
    ''' </summary>
    Private _toolstripRenderer As ToolStripRenderer

    ''' <summary>
    ''' Creates the renderer lazily, so every toolstrip that gets it shares one object rather than
    ''' each getting its own.
    ''' </summary>
    Private ReadOnly Property ToolStripRenderer() As ToolStripRenderer
        Get
            If _toolstripRenderer Is Nothing Then
                _toolstripRenderer = New CustomToolstripRenderer()
            End If
            Return _toolstripRenderer
        End Get
    End Property

    ''' <summary>
    ''' Returns a display name for the specified property.
    ''' </summary>
    '''<typeparam name="T">The object type.</typeparam>
    '''<param name="instance">The object instance.</param>
    '''<param name="propertyName">The name of the property.</param>
    '''<returns></returns>
    <System.Runtime.CompilerServices.Extension> _
    Public Function GetDisplayName(Of T)(ByVal instance As T, ByVal propertyName As String) As String
        If instance Is Nothing Then
            Throw New ArgumentNullException("instance")
        End If
        ' The property is looked up on the static type T, not on the instance's runtime type, so a
        ' derived object passed as its base type only finds the base type's properties.
        Dim propInfo As PropertyInfo = GetType(T).GetProperty(propertyName)
        If propInfo IsNot Nothing Then
            Dim attrib As Object = propInfo.GetCustomAttributes(GetType(ResDisplayNameAttribute), False).FirstOrDefault()
            If attrib IsNot Nothing Then
                Return DirectCast(attrib, ResDisplayNameAttribute).DisplayName
            End If
        End If
        ' Both a missing property and a property without the attribute end up here with an empty
        ' string, never Nothing.
        Return String.Empty
    End Function

    <System.Runtime.CompilerServices.Extension> _
    Public Function ToBindingList(Of T)(ByVal source As ObservableCollection(Of T)) As BindingList(Of T)
        ' BindingList wraps the given list instead of copying it, so adds and removes made through
        ' the result go into the source collection.
        Return New BindingList(Of T)(source)
    End Function

    <System.Runtime.CompilerServices.Extension> _
    Public Function ToBindingListEx(Of T)(ByVal source As IEnumerable(Of T)) As BindingListEx(Of T)
        Return New BindingListEx(Of T)(source)
    End Function

    ''' <summary>
    ''' Returns field for the specified variable number.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="variableNo">Field's numeric part or entire variableNo.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension> _
    Public Function FindByVariableNo(ByVal source As ObservableCollection(Of FieldViewModel), ByVal variableNo As String) As FieldViewModel
        ' Keys are built as "V" followed by the number, so only the prefixed form matches: "V12"
        ' finds the field whose VariableNumber is 12, while "12" returns Nothing. String keys use
        ' the default comparer, which is case-sensitive.
        Dim lookup = source.ToLookup(Function(item) "V" & item.VariableNumber)
        If lookup.Contains(variableNo) Then
            ' When several fields share a number, the first one in collection order is returned.
            Return lookup(variableNo).FirstOrDefault()
        Else
            Return Nothing
        End If
    End Function

    <System.Runtime.CompilerServices.Extension> _
    Public Function FindByVariableNo(ByVal source As ObservableCollection(Of FieldViewModel), ByVal variableNo As Integer) As FieldViewModel
        Dim lookup = source.ToLookup(Function(item) item.VariableNumber)
        If lookup.Contains(variableNo) Then
            Return lookup(variableNo).FirstOrDefault()
        Else
            Return Nothing
        End If
    End Function

    <System.Runtime.CompilerServices.Extension> _
    Public Function FieldNameExists(ByVal source As IEnumerable(Of FieldViewModel), ByVal value As String) As Boolean
        ' Matching ignores case and culture, and fields with a null or empty name are skipped, so
        ' an empty value never matches.
        Return source.Any(Function(t) Not String.IsNullOrEmpty(t.Name) AndAlso t.Name.Equals(value, StringComparison.InvariantCultureIgnoreCase))
    End Function

    ''' <summary>
    ''' Filter table items according to the specified regular expression pattern.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="filterPattern"></param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension> _
    Public Function Filter(ByVal source As IEnumerable(Of FieldViewModel), ByVal filterPattern As String) As IEnumerable(Of FieldViewModel)
        Dim regexFilter = New Regex(filterPattern, RegexOptions.Compiled Or RegexOptions.IgnoreCase)
        ' Matches are collected into a new list in source order; the source itself is never
        ' changed.
        Dim result As New BindingListEx(Of FieldViewModel)
        For Each item In source
            If regexFilter.IsMatch(item.Name) Then
                result.Add(item)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Filter table items according to the specified regular expression pattern.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="filterPattern"></param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension> _
    Public Function Filter(ByVal source As IEnumerable(Of UnitItemViewModel), ByVal filterPattern As String) As IEnumerable(Of UnitItemViewModel)
        Dim regexFilter = New Regex(filterPattern, RegexOptions.Compiled Or RegexOptions.IgnoreCase)
        Dim result As New BindingListEx(Of UnitItemViewModel)
        For Each item In source
            ' A unit item is kept when the pattern matches either its Value or its Description,
            ' ignoring case.
            If regexFilter.IsMatch(item.Value) Or regexFilter.IsMatch(item.Description) Then
                result.Add(item)
            End If
        Next
        Return result
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Sub DoubleBuffer(control As Control, value As Boolean)
        ' DoubleBuffered is protected on Control, so it can only be set through reflection with
        ' the NonPublic flag.
        Dim dbProp As PropertyInfo = control.[GetType]().GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
        If dbProp IsNot Nothing Then
            dbProp.SetValue(control, value, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' see http://social.msdn.microsoft.com/Forums/vstudio/en-US/f41a1cf8-d996-4cf4-8b6f-0e69674eeb6d/hide-view-buttons-in-propertygrid
    ''' </summary>
    ''' <param name="control"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension> _
    Public Sub ShowViewButtons(ByVal control As PropertyGrid, ByVal value As Boolean)
        ' PropertyGrid derives from ContainerControl, so its child controls can be scanned for the
        ' built-in toolbar.
        Dim parentControl As ContainerControl = control
        Dim toolStrip As ToolStrip = Nothing
        If parentControl.HasChildren Then
            For i As Integer = 0 To parentControl.Controls.Count - 1
                If TypeOf parentControl.Controls(i) Is ToolStrip Then
                    toolStrip = parentControl.Controls(i)
                    Exit For
                End If
            Next
        End If
        If toolStrip IsNot Nothing Then
            Try
                ' Sets the visibility of only the first three toolbar items; if the toolbar has
                ' fewer items, the exception is swallowed and any later items keep their
                ' visibility.
                toolStrip.Items(0).Visible = value
                toolStrip.Items(1).Visible = value
                toolStrip.Items(2).Visible = value
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' see http://stackoverflow.com/a/6994702/1492041
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <param name="extraSpace"></param>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension> _
    Public Sub AutoSizeColumns(ByVal grid As PropertyGrid, ByVal extraSpace As Integer)
    End Sub

    <System.Runtime.CompilerServices.Extension> _
    Public Sub SelectAll(ByVal grid As PropertyGrid)
        ' Does nothing unless the grid's edit control is a TextBox that already holds text.
        Dim editTextBox As Control = GetPropertyGridViewEditControl(grid)
        If TypeOf editTextBox Is TextBox Then
            With DirectCast(editTextBox, TextBox)
                If Not String.IsNullOrEmpty(.Text) Then
                    .SelectionStart = 0
                    .SelectionLength = .Text.Length
                    ' Keeping HideSelection False leaves the highlight visible even after the edit
                    ' box loses focus.
                    .HideSelection = False
                    .Focus()
                End If
            End With
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension> _
    Public Sub WireEditControlFocusEvent(ByVal grid As PropertyGrid, ByVal handler As System.EventHandler)
        Dim editControl As Control = GetPropertyGridViewEditControl(grid)
        ' Resolves the edit control again on each call, so unwiring only detaches the handler if
        ' the grid still uses the same edit control and the caller passes the same delegate
        ' instance.
        AddHandler editControl.GotFocus, handler
    End Sub

    <System.Runtime.CompilerServices.Extension> _
    Public Sub UnwireEditControlFocusEvent(ByVal grid As PropertyGrid, ByVal handler As System.EventHandler)
        Dim editControl As Control = GetPropertyGridViewEditControl(grid)
        RemoveHandler editControl.GotFocus, handler
    End Sub

    <System.Runtime.CompilerServices.Extension> _
    Public Function GetPropertyGridView(ByVal grid As PropertyGrid) As Control
        Dim fi As FieldInfo
        If TypeOf grid Is PropertyGridEx Then
            ' Private fields declared on a base class are not returned by GetField on a derived
            ' type, so for the PropertyGridEx subclass the lookup has to start at its base type.
            fi = grid.GetType().BaseType().GetField("gridView", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.IgnoreCase)
        Else
            fi = grid.GetType().GetField("gridView", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.IgnoreCase)
        End If
        ' Mono's PropertyGrid keeps its view in "property_grid_view".
        If fi Is Nothing Then fi = GetType(PropertyGrid).GetField("property_grid_view", BindingFlags.Instance Or BindingFlags.NonPublic)
        ' The field value is returned as a Control and is the input to
        ' GetPropertyGridViewEditControl.
        Return fi.GetValue(grid)
    End Function

    <System.Runtime.CompilerServices.Extension> _
    Public Function GetPropertyGridViewEditControl(ByVal grid As PropertyGrid) As Control
        Dim view As Control = GetPropertyGridView(grid)
        ' Reads the view's non-public "edit" property; the empty argument array at the end marks
        ' it as a property with no index.
        Dim edit = view.GetType().GetProperty("edit", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.IgnoreCase)
        ' Mono's grid view keeps its edit box in the field "grid_textbox".
        If edit Is Nothing Then Return view.GetType().GetField("grid_textbox", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(view)
        Return edit.GetValue(view, New Object(-1) {})
    End Function

    ''' <summary>
    ''' Search for the grid item with the given name within the currently selected grid item's siblings. 
    ''' </summary>
    ''' <param name="grid">Property grid.</param>
    ''' <param name="propertyName">Name of the property to be found.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension> _
    Public Function FindGridItemByPropertyName(ByVal grid As PropertyGrid, ByVal propertyName As String) As GridItem
        ' Only searches the siblings of the current selection, so a grid item must be selected and
        ' it must have a parent.
        Dim parentGridItem As GridItem = grid.SelectedGridItem.Parent
        For Each gridItem As GridItem In parentGridItem.GridItems
            ' Property names are compared exactly with =, not through any display name.
            If gridItem.PropertyDescriptor.Name = propertyName Then
                Return gridItem
            End If
        Next
        Return Nothing
    End Function

    <System.Runtime.CompilerServices.Extension> _
    Public Function GetFieldModelFromSelectedObject(ByVal grid As PropertyGrid) As FieldViewModel
        ' Returns Nothing when nothing is selected or when the selected object is not a
        ' FieldViewModel.
        Dim fieldModel = grid.SelectedObject
        If TypeOf fieldModel Is FieldViewModel Then
            Return DirectCast(fieldModel, FieldViewModel)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the index of the first found tab page.
    ''' </summary>
    ''' <param name="collection"></param>
    ''' <param name="items"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function IndexOfAny(collection As TabControl.TabPageCollection, ByVal ParamArray items As TabPage()) As Integer
        Dim result = -1
        ' Items are checked in argument order, and the first one found wins even if a later one
        ' sits at a lower index: with page A at index 3 and page B at index 1, IndexOfAny(A, B)
        ' returns 3.
        For i = 0 To items.Length - 1
            result = collection.IndexOf(items(i))
            If result <> -1 Then Return result
        Next
        Return -1
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ToList(value As [Enum]) As List(Of Object)
        Dim result = New List(Of Object)
        ' The passed value only supplies the enum type; every name of that type becomes an
        ' anonymous object with Name and Value members, which can serve as display and value
        ' members for a list control.
        For Each name As String In [Enum].GetNames(value.GetType())
            result.Add(New With {.Name = name, .Value = [Enum].Parse(value.GetType(), name)})
        Next
        Return result
    End Function

    ''' <summary>
    ''' Use the shared renderer to draw the item
    ''' </summary>
    ''' <param name="toolstrip"></param>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub UseCustomToolstripRenderer(toolstrip As ToolStrip)
        ' Assigns the shared lazily created renderer instead of creating a new one for each
        ' toolstrip.
        toolstrip.Renderer = ToolStripRenderer
    End Sub

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ShowDialogAsync(ByVal dialog As Form, ByVal owner As IWin32Window) As Task(Of DialogResult)
        Dim source As New TaskCompletionSource(Of DialogResult)
        ' Reading Handle after CreateControl forces the native window to exist, which BeginInvoke
        ' needs.
        dialog.CreateControl()
        Dim handle As IntPtr = dialog.Handle
        ' BeginInvoke needs a window handle, so this waits until reading Handle has produced one.
        While Not dialog.IsHandleCreated
        End While
        ' BeginInvoke queues the modal ShowDialog on the dialog's message loop, so the task
        ' returns at once and completes with the DialogResult when the dialog closes.
        dialog.BeginInvoke(Sub() source.SetResult(dialog.ShowDialog(owner)))
        Return source.Task
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Sub GetSelection(grid As DataGridView, ByRef r1 As Integer, ByRef c1 As Integer, ByRef r2 As Integer, ByRef c2 As Integer)
        ' When no cells are selected, the four ByRef arguments are left as the caller passed them.
        If (grid.SelectedCells.Count > 0) Then
            r1 = grid.SelectedCells(0).RowIndex
            c1 = grid.SelectedCells(0).ColumnIndex
            r2 = r1
            c2 = c1
            ' Builds the bounding rectangle of the selection: cells at (row 2, column 5) and (row
            ' 4, column 1) give r1=2, c1=1, r2=4, c2=5. The selected cells do not have to fill
            ' that rectangle.
            For i = 1 To grid.SelectedCells.Count - 1
                r1 = System.Math.Min(r1, grid.SelectedCells(i).RowIndex)
                r2 = System.Math.Max(r2, grid.SelectedCells(i).RowIndex)
                c1 = System.Math.Min(c1, grid.SelectedCells(i).ColumnIndex)
                c2 = System.Math.Max(c2, grid.SelectedCells(i).ColumnIndex)
            Next
        End If
    End Sub

    <System.Runtime.CompilerServices.Extension()> _
    Public Function AreDictionariesDifferent(source As Dictionary(Of String, String), other As Dictionary(Of String, String)) As Boolean
        'http://stackoverflow.com/questions/34446580/how-to-compare-two-dictionarystring-string-if-they-are-hevily-different
        If source Is Nothing AndAlso other Is Nothing Then
            Return False
        End If
        If source Is Nothing OrElse other Is Nothing Then
            Return True
        End If
        ' This count check runs before empty values are removed, so {a:"1", b:""} and {a:"1"} are
        ' reported as different.
        If source.Count <> other.Count Then
            Return True
        End If
        ' Entries with a null or empty value are then dropped, so {a:"1", b:""} and {a:"1", c:""}
        ' compare as equal. The filtered dictionaries use the default key comparer, which is
        ' case-sensitive whatever comparer the originals used.
        Dim sourceFiltered = source.Where(Function(kv) Not String.IsNullOrEmpty(kv.Value)).ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value)
        Dim otherFiltered = other.Where(Function(kv) Not String.IsNullOrEmpty(kv.Value)).ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value)
        If sourceFiltered.Count <> otherFiltered.Count Then
            Return True
        End If
        For Each entry In sourceFiltered
            Dim otherValue As String = Nothing
            ' A key missing from the other dictionary, or present with a different value, is
            ' enough to report a difference.
            If Not otherFiltered.TryGetValue(entry.Key, otherValue) OrElse otherValue <> entry.Value Then
                Return True
            End If
        Next
        Return False
    End Function
End Module
