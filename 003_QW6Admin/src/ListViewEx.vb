Public Class ListViewEx
    Inherits ListView

    Private Const WM_NOTIFY As Integer = &H4E
    Private Const TTN_FIRST As Integer = -520
    Private Const TTN_NEEDTEXT As Integer = TTN_FIRST - 10

    ''' <summary>
    ''' Gets or sets a value indicating whether tooltips are enabled.
    ''' </summary>
    Public Property TooltipEnabled() As Boolean


    ''' <summary>
    ''' Every message, including WM_NOTIFY, goes to the base ListView unchanged.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)
    End Sub

    Private Structure NMHDR
        Public hwndFrom As IntPtr
        Public idFrom As IntPtr
        Public code As Integer
    End Structure

End Class
