' Declares the contract a security data store must implement: reading and writing user records,
' reading and writing key-value settings, and creating, upgrading and checking the store itself.
' It inherits IDisposable, so callers should dispose an instance when they are done with it.
Imports System
Imports System.Collections.Generic

Public Interface ISecurityDataProvider
    Inherits IDisposable

    Sub InsertUser(model As UserModel)
    Sub UpdateUser(model As UserModel)
    Sub DeleteUser(model As UserModel)
    Function GetUsers() As IEnumerable(Of UserModel)
    Function GetUserByID(id As Integer) As UserModel
    Function GetUserByUserName(userName As String) As UserModel

    Sub InsertSetting(model As KeyValueModel)
    Sub UpdateSetting(model As KeyValueModel)
    Function GetSettingByKey(key As String) As KeyValueModel

    Sub CreateDataStore()
    Sub UpgradeDataStore()
    Function DataStoreExists() As Boolean
    Function ValidateConnection() As String
    Function DatabaseHasMigrations() As Boolean
End Interface
