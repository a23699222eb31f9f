Imports System.Windows.Forms

''' <summary>
''' Class Name: RightMouseUpMessageFilter
''' Summary: This class is used in validate the right mouse up event on a specified control.
'''          If right mouse up event is happened on this control, then we can solve the event in our implementation code correctly.
'''          This existence of this class is that no where to implement to our own rightmouse up event.
'''          So "handling of WM_RBUTTONUP in PreFilterMessage method please be careful" is to implement our right mouse up event.
''' Date Created: 2009-1-2
''' </summary>
Friend Class RightMouseUpMessageFilter
    Implements System.Windows.Forms.IMessageFilter
    ''' <summary>
    ''' Windows message id for the release of the right mouse button.
    ''' </summary>
    Private Const WM_RBUTTONUP As Integer = &H205

    Private _control As Control

    ''' <summary>
    ''' RightMouseUpMessageFilter constructor.
    ''' </summary>
    ''' <param name="control">the control that validate the right mouse up event.</param>
    Friend Sub New(ByVal control As Control)
        If control Is Nothing Then
            ' PreFilterMessage reads _control for every message without a null check, so a missing
            ' control is rejected here.
            Throw New ArgumentNullException()
        End If
        _control = control
    End Sub

    ''' <summary>
    ''' Methds called when a new message pump is about to dispatch a message.
    ''' </summary>
    ''' <param name="m">Message object.</param>
    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Dim result As Boolean = False
        ' Returning True removes the message from the queue, so only a right-button release on
        ' this control's own window is swallowed. IsDisposed is tested first and AndAlso stops
        ' there, so Handle is never read from a disposed control.
        If (Not _control.IsDisposed) AndAlso (m.HWnd = _control.Handle) AndAlso (m.Msg = WM_RBUTTONUP) Then
            result = True
        Else
            result = False
        End If

        Return result
    End Function 'PreFilterMessage(ByRef m As Message) As Boolean
End Class
