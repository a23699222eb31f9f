' Declares the login dialog's contract: entered credentials, caption, prompt and
' Windows-authentication choice, a modal show against an owner window handle, plus authentication
' and change-password events.
Imports Lorvilor.QualityWindow.SecurityDomain
Imports System.ComponentModel


Interface ILoginDialogView
    Inherits IDisposable
    Inherits IRaisesAuthenticationEvent

    ReadOnly Property UserName As String
    ReadOnly Property Password As String
    Property Caption As String
    Property Prompt As String
    Property UseWindowsAuthentication As Boolean

    Function ShowDialogView(ByVal owner As IntPtr) As DialogResult
    Event ChangePasswordRequested(ByVal sender As Object, ByVal e As System.EventArgs)
End Interface
