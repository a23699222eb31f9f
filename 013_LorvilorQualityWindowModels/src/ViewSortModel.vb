''' <summary>
''' Sorting Columns for Views
''' </summary>
Public Class ViewSortModel

    ''' <summary>
    ''' toString writes the numeric values (Ascending 0, Descending 1), so reordering these
    ''' changes the output.
    ''' </summary>
    Public Enum ViewSortOrderConstants
        Ascending
        Descending
    End Enum

    ''' <summary>
    ''' Variable ID
    ''' </summary>
    Public Property Variable As Integer

    ''' <summary>
    ''' Sort Order
    ''' </summary>
    Public Property Order As ViewSortOrderConstants

    ''' <summary>
    ''' Serialize data as delimited string
    ''' </summary>
    ''' <remarks>Format is Variable:ViewSortOrderConstants</remarks>
    Public Overrides Function toString() As String
        ' Order is written as its number, so Variable 7 with Descending gives "7:1".
        Return Variable & ":" & Order
    End Function

End Class
