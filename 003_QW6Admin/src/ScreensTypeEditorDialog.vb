Imports Lorvilor.QualityWindow.Models.Constants

''' <summary>
''' Ticks the screens of an application; none ticked is All.
''' </summary>
Public Class ScreensTypeEditorDialog
    Inherits OkCancelDialog

    Private ReadOnly _List As CheckedListBox

    Public Sub New()
        Text = "Screens"
        _List = AddRow("Screens:", New CheckedListBox With {.CheckOnClick = True, .Height = 220})
        For Each screen As ApplicationScreenFlags In [Enum].GetValues(GetType(ApplicationScreenFlags))
            ' All is left out of the list because the getter starts from it and adds the ticked
            ' screens to it.
            If screen <> ApplicationScreenFlags.All Then _List.Items.Add(screen)
        Next
    End Sub

    Public Property Screens As ApplicationScreenFlags
        Get
            ' All is ORed with each ticked screen, so with none ticked the result is All.
            Dim result = ApplicationScreenFlags.All
            For Each screen As ApplicationScreenFlags In _List.CheckedItems
                result = result Or screen
            Next
            Return result
        End Get
        Set(value As ApplicationScreenFlags)
            For i = 0 To _List.Items.Count - 1
                ' HasFlag ticks each screen whose bits are all set in value, and a member whose
                ' value is zero would always be ticked.
                _List.SetItemChecked(i, value.HasFlag(CType(_List.Items(i), ApplicationScreenFlags)))
            Next
        End Set
    End Property

End Class
