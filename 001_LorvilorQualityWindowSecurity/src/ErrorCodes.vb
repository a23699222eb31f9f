''' <summary>
''' The texts of the error codes that BasicSecurityAuthenticator and SecurityProvider set; 0 is no
''' error.
''' </summary>
Public Class ErrorCodes

    Public Shared Function GetLastErrorCodeMessage(errorCode As Integer) As String
        Select Case errorCode
            Case 0 : Return ""
            Case 1317 : Return "The user account was not found." 'QW_ERROR_ACCOUNT_NOT_FOUND
            Case 1909 : Return "The user account is locked." 'QW_ERROR_ACCOUNT_LOCKED
            Case 1331 : Return "The user account is disabled." 'QW_ERROR_ACCOUNT_DISABLED
            Case 1326 : Return "The password is incorrect." 'QW_ERROR_PASSWORD_MISMATCH
            Case Else : Return $"Unknown error ({errorCode})."
        End Select
    End Function

End Class
