' Checks a user name and password against stored user records and reports the outcome.
' AuthenticateUser and AuthenticateUserWithSource fill in defaults and hand off to
' AuthenticateUserWithApplicationInfo. That method looks the user up through a
' SecurityDataService, rejects missing, locked or disabled accounts, then compares a salted hash
' of the password with the stored one. Each attempt, whatever its result, is published as an
' AuthenticationDomainEvent. The failure code is kept on the instance, so LastError and
' LastErrorMessage describe only the most recent call.
Imports System.IO
Imports System.Windows.Forms
Imports Lorvilor.QualityWindow.SecurityDomain
Imports Lorvilor.QualityWindow.SecurityModels
Imports PELTENOR.Core.Features.Users.Events
Imports PELTENOR.Core.Infrastructure.Domain

<Runtime.InteropServices.Guid("2CDF33E0-39B5-486E-BCCA-82F4B0460832"), Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)>
Public Class BasicSecurityAuthenticator
    Implements ISecurityAuthenticator


#Region " Properties "

    ''' <summary>
    ''' Result code of the latest authentication call. It is 0 before any call and after a success.
    ''' </summary>
    Private _LastError As Integer

#End Region


#Region " Public Constructors "


#End Region


#Region " Public Methods "

    Public ReadOnly Property Mode As String Implements ISecurityAuthenticator.Mode
        Get
            Return "Basic"
        End Get
    End Property

    Public Function AuthenticateUser(username As String, password As String) As Boolean Implements ISecurityAuthenticator.AuthenticateUser
        ' Uses the running executable's file name without its directory as the source, so
        ' C:\Apps\Tool.exe gives Tool.exe.
        Return AuthenticateUserWithSource(username, password, Path.GetFileName(Application.ExecutablePath))
    End Function

    Public Function AuthenticateUserWithSource(username As String, password As String, source As String) As Boolean Implements ISecurityAuthenticator.AuthenticateUserWithSource
        ' Passes Nothing for applicationPath and authInfo, so authInfo falls back to Login in the
        ' next method.
        Return AuthenticateUserWithApplicationInfo(username, password, Nothing, Nothing, source)
    End Function

    Public Function AuthenticateUserWithApplicationInfo(username As String, password As String, applicationPath As String, authInfo As String, source As String) As Boolean Implements ISecurityAuthenticator.AuthenticateUserWithApplicationInfo
        ' Turns a null, empty or blank authInfo into Login, which ends up in the event text as
        ' User | Basic | Login.
        If String.IsNullOrWhiteSpace(authInfo) Then
            authInfo = "Login"
        End If
        ' Cleared first so that a success after an earlier failure does not leave the old code
        ' visible through LastError.
        _LastError = 0

        Dim hash As String
        Dim user As UserModel

        Dim result As Boolean
        ' The data service is disposed at End Using, before the event below is dispatched.
        Using svc As New SecurityDataService()
            user = svc.FindUserByName(username)
            ' The order of checks decides the reported code: a locked account that is also
            ' disabled reports the locked code.
            If user Is Nothing Then

                result = False
                _LastError = 1317 'QW_ERROR_ACCOUNT_NOT_FOUND 

            ElseIf user.IsLocked Then

                result = False
                _LastError = 1909  'QW_ERROR_ACCOUNT_LOCKED

            ElseIf user.IsDisabled Then

                result = False
                _LastError = 1331  'QW_ERROR_ACCOUNT_DISABLED

            Else

                ' Hashes the supplied password with this user's stored salt, so the result can be
                ' compared with the stored hash.
                hash = svc.GetPasswordHash(password, user.PasswordSalt)

                ' A length difference rules out a match before any characters are compared, and
                ' both branches report the same mismatch code.
                If hash.Length <> user.Password.Length Then

                    result = False
                    _LastError = 1326 'QW_ERROR_PASSWORD_MISMATCH

                Else

                    ' SequenceEqual compares the two strings character by character.
                    If Not hash.SequenceEqual(user.Password) Then
                        result = False
                        _LastError = 1326 'QW_ERROR_PASSWORD_MISMATCH
                    Else
                        result = True

                    End If

                End If

            End If

        End Using

        Dim dispatcher = New DomainEventDispatcher()
        ' Runs for both outcomes. On failure the user ID is 0 and the error text is included, and
        ' on success the message is Nothing. If evaluates only the chosen branch, so user.UserID
        ' is never read when the user was not found and user is Nothing.
        dispatcher.Dispatch(New AuthenticationDomainEvent(DateTime.UtcNow, $"User | {Mode} | {authInfo}", username, If(result, user.UserID, 0), result, If(result, Nothing, LastErrorMessage), source, Nothing, applicationPath, Nothing), System.Threading.CancellationToken.None)

        Return result
    End Function

    Public ReadOnly Property LastError() As Integer Implements ISecurityAuthenticator.LastError
        Get
            Return Me._LastError
        End Get
    End Property

    Public ReadOnly Property LastErrorMessage() As String Implements ISecurityAuthenticator.LastErrorMessage
        Get
            ' The code is turned into text each time the property is read, so the message always
            ' matches the current _LastError.
            Return ErrorCodes.GetLastErrorCodeMessage(_LastError)
        End Get
    End Property

    Public Function AuthenticateAdminUser(username As String, password As String) As Boolean Implements ISecurityAuthenticator.AuthenticateAdminUser
        Throw New NotImplementedException()
    End Function

    Public Function AuthenticateAdminUserWithSource(username As String, password As String, source As String) As Boolean Implements ISecurityAuthenticator.AuthenticateAdminUserWithSource
        Throw New NotImplementedException()
    End Function

    Public Function AuthenticateAdminWithApplicationInfo(username As String, password As String, applicationPath As String, authInfo As String, source As String) As Boolean Implements ISecurityAuthenticator.AuthenticateAdminWithApplicationInfo
        Throw New NotImplementedException()
    End Function

#End Region


#Region " Private Methods "


#End Region


End Class
