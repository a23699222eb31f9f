''' <summary>
''' Exposes an item's integer position as a property and through SetIndex.
''' </summary>
Public Interface IListItemIndex
    Property Index As Integer
    Sub SetIndex(ByVal newIndex As Integer)
End Interface
