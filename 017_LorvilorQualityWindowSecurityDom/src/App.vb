' Defines a fixed-message exception for failed sign-in checks and extension functions that turn
' typed security dataset rows into model objects. Null text columns become empty strings. Numeric
' flag columns are cast to enum types. Optional dates are copied only when present. A helper wraps
' a list for data binding.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Timers
Imports QW.Logging
Imports System.Reflection

Public Class SecurityValidationException
    Inherits Exception
    ''' <summary>
    ''' Only this constructor exists, so every raise carries the same text whichever credential was
    ''' wrong.
    ''' </summary>
    Public Sub New()
        MyBase.New("Invalid user name or password.")
    End Sub
End Class
Module SecurityDomainExtensions
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToKeyValueModel(row As SecurityDataSet.SettingsRow) As Lorvilor.QualityWindow.SecurityModels.KeyValueModel
        Dim model As New Lorvilor.QualityWindow.SecurityModels.KeyValueModel
        ' Columns are checked by name. Non-null values go through ToString and Trim, so " abc " is
        ' stored as "abc".
        If row.IsNull("Key") Then
            model.Key = ""
        Else
            model.Key = row("Key").ToString.Trim
        End If
        If row.IsNull("Value") Then
            model.Value = ""
        Else
            model.Value = row("Value").ToString.Trim
        End If
        Return model
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToUserModel(row As SecurityDataSet.UsersRow) As Lorvilor.QualityWindow.SecurityModels.UserModel
        Dim model As New Lorvilor.QualityWindow.SecurityModels.UserModel() With _
            {
                .UserID = row.UserID,
                .UserName = row.UserName
            }
        'Double check for DBNULL values, since we can't be really sure what's in the database
        If row.IsFullNameNull Then
            model.FullName = ""
        Else
            model.FullName = row.FullName
        End If
        If row.IsPasswordNull Then
            model.Password = ""
        Else
            model.Password = row.Password
        End If
        If row.IsPasswordSaltNull Then
            model.PasswordSalt = ""
        Else
            model.PasswordSalt = row.PasswordSalt
        End If
        If row.IsDomainNull Then
            model.Domain = ""
        Else
            model.Domain = row.Domain
        End If
        ' The raw column values are cast straight to the flag enums with no check that each bit is
        ' a defined flag.
        model.Roles = CType(row.Roles, PELTENOR.Shared.SecurityRoleFlags)
        model.Permissions = CType(row.Permissions, PELTENOR.Shared.SecurityPermissionFlags)
        model.Authentications = CType(row.Authentications, PELTENOR.Shared.SecurityAuthenticationFlags)
        model.IsLocked = row.IsLocked
        model.IsDisabled = row.IsDisabled
        ' When the column is null the model's date keeps whatever default the model gives it.
        If Not row.IsLastLoginDateNull Then
            model.LastLoginDate = row.LastLoginDate
        End If
        If Not row.IsPasswordExpiryDateNull Then
            model.PasswordExpiryDate = CDate(row.PasswordExpiryDate)
        End If
        If row.IsUserDataNull Then
            model.UserData = ""
        Else
            model.UserData = row.UserData
        End If
        Return model
    End Function
    ''' <summary>
    ''' This function has no Extension attribute, so it is called as ToBindingList(list) and not on
    ''' the list itself.
    ''' </summary>
    Public Function ToBindingList(Of T)(values As IList(Of T)) As BindingList(Of T)
        Return New BindingList(Of T)(values)
    End Function
End Module
