' Stores and reads security users and key/value settings in a file database reached through the
' OLE DB provider factory, mapping rows of a typed SecurityDataSet to UserModel and KeyValueModel
' objects. Each user or setting operation builds a fresh adapter with a SELECT * plus generated
' INSERT, UPDATE and DELETE commands. It runs them on one lazily created shared connection and
' fills the matching table of one cached DataSet before finding or changing rows. The database
' path comes from the shared configuration, which is reloaded whenever the connection string is
' built. Maintenance methods create the file from an embedded empty database and check that every
' DataSet table and column exists in it. When the application config asks for it, they also
' upgrade the file by copying it to a .QWDB path and adding a missing SETTINGS table.
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.IO

Imports Lorvilor.QualityWindow.SecurityModels
Imports QWAppConfig60

Public Class DbSecurityDataProvider
    Implements ISecurityDataProvider
    Private mProviderName As String
    ''' <summary>
    ''' Invariant name handed to DbProviderFactories, so every connection, command, adapter and
    ''' builder here comes from the OLE DB provider.
    ''' </summary>
    Private mProviderInvariantName As String = "System.Data.OleDb"
    Private mProviderConnectionString As String


    ''' <summary>
    ''' Single typed DataSet shared by all operations; each call refills the table it works on, so
    ''' rows persist in memory between calls.
    ''' </summary>
    Private mDataset As SecurityDataSet
    Private mFactory As DbProviderFactory
    ''' <summary>
    ''' One connection shared by every adapter and command, which lets GetIdentity run in the same
    ''' session as the insert before it.
    ''' </summary>
    Private mConnection As DbConnection
    Private mApplicationsAdapter As DbDataAdapter
    Private mApplicationGroupsAdapter As DbDataAdapter
    Private mGroupPermissionsAdapter As DbDataAdapter
    Private mUsersAdapter As DbDataAdapter
    Private mUserGroupsAdapter As DbDataAdapter
    Private mUsers As List(Of UserModel)
    Private mSettings As List(Of KeyValueModel)
    Private mSettingsAdapter As DbDataAdapter


    ''' <summary>
    ''' Application-level configuration, read only for the UpgradeDB flag; the security file path
    ''' lives in SharedConfig instead.
    ''' </summary>
    Private mConfig As ConfigFile
    Private mSharedConfig As SharedConfig


#Region "Generators"

    Private ReadOnly Property ConnectionString As String
        Get
            Dim builder As DbConnectionStringBuilder = Factory.CreateConnectionStringBuilder()
            SharedConfig.Load()
            ' The template supplies only the provider and Persist Security Info, because its Data
            ' Source is replaced just below with the configured security file. SharedConfig is
            ' reloaded first so a path saved since the last read, as in UpgradeDataStore, is
            ' picked up.
            builder.ConnectionString = String.Format("Provider={0};Data Source=C:\ProgramData\Lorvilor\QW6\QWSECURE.QWDB;Persist Security Info=False", "Microsoft.ACE.OLEDB.16.0")

            If builder.ContainsKey("Data Source") Then
                builder("Data Source") = SharedConfig.SecurityFile
            Else
                builder.Add("Data Source", SharedConfig.SecurityFile)
            End If
            Return builder.ToString()
        End Get
    End Property


    ''' <summary>
    ''' Resolved once and reused. GetFactory throws if the invariant name is not registered with the
    ''' framework.
    ''' </summary>
    Private ReadOnly Property Factory As DbProviderFactory
        Get
            If mFactory Is Nothing Then
                mFactory = DbProviderFactories.GetFactory(mProviderInvariantName)
            End If
            Return mFactory
        End Get
    End Property


    Private ReadOnly Property DataSet As SecurityDataSet
        Get
            If mDataset Is Nothing Then
                mDataset = New SecurityDataSet()
            End If
            Return mDataset
        End Get
    End Property

    ''' <summary>
    ''' Convenience overload bound to the shared connection.
    ''' </summary>
    Private Function CreateAdapter(tableName As String) As DbDataAdapter

        Return CreateAdapter(tableName, Connection)
    End Function

    Private Function CreateAdapter(tableName As String, targetConnection As DbConnection) As DbDataAdapter


        Dim adapter As DbDataAdapter = Factory.CreateDataAdapter()
        adapter.SelectCommand = Factory.CreateCommand()
        adapter.SelectCommand.Connection = targetConnection
        ' The table name is concatenated unquoted, so it must be a plain table name taken from the
        ' DataSet, as every caller passes.
        adapter.SelectCommand.CommandText = "SELECT * FROM " & tableName

        ' The builder derives INSERT, UPDATE and DELETE from the SELECT's result schema. The
        ' commands are copied onto the adapter before the builder is disposed at End Using, so the
        ' adapter keeps working without it.
        Using builder As DbCommandBuilder = Factory.CreateCommandBuilder()
            builder.DataAdapter = adapter
            EnsureQuotePrefixSuffix(builder)
            ' With OverwriteChanges, the generated UPDATE and DELETE match rows on the primary key
            ' only. A row changed in the file since the fill is overwritten instead of raising a
            ' concurrency error.
            builder.ConflictOption = ConflictOption.OverwriteChanges
            adapter.InsertCommand = builder.GetInsertCommand()

            adapter.UpdateCommand = builder.GetUpdateCommand()

            adapter.DeleteCommand = builder.GetDeleteCommand()
        End Using
        Return adapter
    End Function

    ''' <summary>
    ''' The connection string is fixed when the connection is first created, so a later change of
    ''' security file needs an explicit reassignment, as UpgradeDataStore does.
    ''' </summary>
    Private ReadOnly Property Connection As DbConnection
        Get
            If mConnection Is Nothing Then
                mConnection = Factory.CreateConnection()
                mConnection.ConnectionString = Me.ConnectionString
            End If
            Return mConnection
        End Get
    End Property


    Private ReadOnly Property UsersAdapter As DbDataAdapter
        Get
            If mUsersAdapter Is Nothing Then
                mUsersAdapter = CreateAdapter(DataSet.Users.TableName)
            End If
            Return mUsersAdapter
        End Get
    End Property

#End Region

#Region "Users"

    ''' <summary>
    ''' Refreshes the cached Users table first so FindByUserID sees the stored row. A missing or
    ''' already deleted row makes the call do nothing, without error.
    ''' </summary>
    Public Sub DeleteUser(model As UserModel) Implements ISecurityDataProvider.DeleteUser
        Dim builder As DbCommandBuilder = Factory.CreateCommandBuilder()
        Try

            builder.DataAdapter = CreateAdapter(DataSet.Users.TableName, Connection)
            EnsureQuotePrefixSuffix(builder)
            builder.DataAdapter.Fill(DataSet.Users)

            Dim userRow As SecurityDataSet.UsersRow = DataSet.Users.FindByUserID(model.UserID)
            If userRow IsNot Nothing AndAlso userRow.RowState <> DataRowState.Deleted Then
                userRow.Delete()
                ' Update sends only the pending deletion, using the generated DELETE keyed on
                ' UserID.
                builder.DataAdapter.Update(DataSet.Users)
            End If
        Finally
            If builder IsNot Nothing Then
                builder.Dispose()
            End If
        End Try
    End Sub

    Private Function GetIdentity() As Integer

        Dim id As Integer
        Using command As DbCommand = Factory.CreateCommand()
            command.Connection = Connection
            command.CommandText = "SELECT @@IDENTITY"
            id = CInt(command.ExecuteScalar())
        End Using
        Return id
    End Function

    Public Function GetUserByID(id As Integer) As UserModel Implements ISecurityDataProvider.GetUserByID
        ' Each lookup goes through GetUsers and so refills from the database; Nothing is returned
        ' when no row matches.
        Return GetUsers().FirstOrDefault(Function(u) u.UserID = id)
    End Function

    Public Function GetUserByUserName(userName As String) As UserModel Implements ISecurityDataProvider.GetUserByUserName
        Return GetUsers().FirstOrDefault(Function(u) u.UserName = userName)
    End Function


    Public Function GetUsers() As IEnumerable(Of UserModel) Implements ISecurityDataProvider.GetUsers
        Dim users As New List(Of UserModel)
        Dim user As UserModel
        ' The adapter is per call and disposed here, but the rows it loads stay in the cached
        ' DataSet.
        Using Adapter As DbDataAdapter = CreateAdapter(DataSet.Users.TableName, Connection)

            ' Fill merges into rows already cached by primary key, so repeated calls refresh
            ' existing rows instead of duplicating them.
            Adapter.Fill(DataSet.Users)

            For Each userRow As SecurityDataSet.UsersRow In DataSet.Users
                user = userRow.ToUserModel()
                users.Add(user)
            Next
        End Using
        Return users
    End Function

    Public Sub InsertUser(model As UserModel) Implements ISecurityDataProvider.InsertUser
        ' The new row gets a provisional UserID from the typed table until the database assigns
        ' the real one.
        Dim userRow As SecurityDataSet.UsersRow = DataSet.Users.NewUsersRow()
        Using builder As DbCommandBuilder = Factory.CreateCommandBuilder

            builder.DataAdapter = CreateAdapter(DataSet.Users.TableName, Connection)
            EnsureQuotePrefixSuffix(builder)

            userRow.UserName = model.UserName
            userRow.FullName = model.FullName
            userRow.PasswordSalt = model.PasswordSalt
            userRow.Password = model.Password
            userRow.Domain = model.Domain
            userRow.Permissions = model.Permissions
            userRow.Authentications = model.Authentications
            userRow.Roles = model.Roles
            userRow.IsLocked = model.IsLocked
            userRow.IsDisabled = model.IsDisabled

            ' Absent dates are simply not assigned, so the new row keeps the column's default.
            If model.LastLoginDate.HasValue Then
                userRow.LastLoginDate = model.LastLoginDate.Value
            End If
            If model.PasswordExpiryDate.HasValue Then
                userRow.PasswordExpiryDate = model.PasswordExpiryDate.Value
            End If
            userRow.UserData = model.UserData
            DataSet.Users.AddUsersRow(userRow)


            ' The connection is opened before Update so it stays open afterward. An adapter given
            ' a closed connection opens and closes it around the update, and GetIdentity would
            ' then run in a different session.
            Connect()

            builder.DataAdapter.Update(DataSet.Users)

            ' Writes the database-assigned key back into the caller's model, so the caller sees
            ' the stored ID after the call.
            model.UserID = GetIdentity()
            ' The cached row still has its placeholder ID, so it is dropped and the next
            ' fill loads it with the stored ID.
            DataSet.Users.Rows.Remove(userRow)
        End Using
    End Sub

    Public Sub UpdateUser(model As UserModel) Implements ISecurityDataProvider.UpdateUser
        Dim builder As DbCommandBuilder = Factory.CreateCommandBuilder()
        Try

            builder.DataAdapter = CreateAdapter(DataSet.Users.TableName, Connection)
            EnsureQuotePrefixSuffix(builder)


            ' Refreshes the cache so the edit applies to the current stored values and
            ' FindByUserID can locate the row.
            builder.DataAdapter.Fill(DataSet.Users)

            Dim userRow = DataSet.Users.FindByUserID(model.UserID)
            ' An unknown UserID leaves the database untouched and raises no error.
            If userRow IsNot Nothing Then

                ' BeginEdit and EndEdit group the field changes into one row version, which the
                ' generated UPDATE then writes in one statement.
                userRow.BeginEdit()
                userRow.UserName = model.UserName
                userRow.Password = model.Password
                userRow.PasswordSalt = model.PasswordSalt
                userRow.Domain = model.Domain
                userRow.FullName = model.FullName
                userRow.IsLocked = model.IsLocked
                userRow.IsDisabled = model.IsDisabled
                userRow.Roles = model.Roles
                userRow.Permissions = model.Permissions
                userRow.Authentications = model.Authentications
                If model.LastLoginDate.HasValue Then
                    userRow.LastLoginDate = model.LastLoginDate.Value
                Else
                    ' An absent date is stored as a null column.
                    userRow("LastLoginDate") = DBNull.Value
                End If
                If model.PasswordExpiryDate IsNot Nothing Then
                    userRow.PasswordExpiryDate = model.PasswordExpiryDate.Value
                Else
                    userRow("PasswordExpiryDate") = DBNull.Value
                End If
                userRow.UserData = model.UserData
                userRow.EndEdit()


                Connect()
                builder.DataAdapter.Update(DataSet.Users)
            End If
        Finally
            If builder IsNot Nothing Then
                builder.Dispose()
            End If
        End Try
    End Sub



#End Region

#Region "Settings"

    ''' <summary>
    ''' The settings adapter is built fresh each time SettingsAdapter is read, so this builder and
    ''' the Update use one adapter instance held through builder.DataAdapter.
    ''' </summary>
    Public Sub InsertSetting(model As KeyValueModel) Implements ISecurityDataProvider.InsertSetting
        Dim settingsRow As SecurityDataSet.SettingsRow = DataSet.Settings.NewSettingsRow()
        Using builder As DbCommandBuilder = Factory.CreateCommandBuilder
            builder.DataAdapter = SettingsAdapter
            EnsureQuotePrefixSuffix(builder)

            settingsRow.Key = model.Key
            settingsRow.Value = model.Value
            DataSet.Settings.AddSettingsRow(settingsRow)

            Connect()
            ' With the connection opened beforehand, the INSERT uses the bracket-quoted KEY and
            ' VALUE columns.
            builder.DataAdapter.Update(DataSet.Settings)
            builder.Dispose()
        End Using

        ' The cached settings list is extended so GetSettingByKey sees the new entry without
        ' rereading the database.
        Settings.Add(model)
    End Sub

    Public Sub UpdateSetting(model As KeyValueModel) Implements ISecurityDataProvider.UpdateSetting
        Dim builder As DbCommandBuilder = Factory.CreateCommandBuilder()
        Try
            builder.DataAdapter = SettingsAdapter
            EnsureQuotePrefixSuffix(builder)
            ' Loads current settings so FindByKey can locate the row by its primary key.
            builder.DataAdapter.Fill(DataSet.Settings)

            Dim settingRow = DataSet.Settings.FindByKey(model.Key)
            If settingRow IsNot Nothing Then

                settingRow.BeginEdit()
                ' Assigning Key again writes the same value; only Value actually changes the
                ' stored row.
                settingRow.Key = model.Key
                settingRow.Value = model.Value
                settingRow.EndEdit()


                Connect()
                builder.DataAdapter.Update(DataSet.Settings)
                builder.Dispose()
            End If
        Finally
            If builder IsNot Nothing Then
                builder.Dispose()
            End If
        End Try

    End Sub

    Public Sub FillSettings()
        ' The cast holds because GetSettings always builds and returns a List(Of KeyValueModel).
        mSettings = CType(GetSettings(), List(Of KeyValueModel))
    End Sub

    Public Function GetSettings() As IEnumerable(Of KeyValueModel)
        Dim settingList As New List(Of KeyValueModel)
        ' Fill opens and closes the shared connection itself when it is closed, and merges into
        ' the cached Settings table.
        SettingsAdapter.Fill(DataSet.Settings)
        Dim setting As KeyValueModel
        For Each settingRow As SecurityDataSet.SettingsRow In DataSet.Settings
            setting = settingRow.ToKeyValueModel()
            settingList.Add(setting)
        Next
        Return settingList
    End Function

    Public Function GetSettingByKey(key As String) As KeyValueModel Implements ISecurityDataProvider.GetSettingByKey
        ' Matching is case-insensitive, so "Timeout" and "TIMEOUT" find the same entry. The list
        ' is the cache loaded on first use, and Nothing is returned when no key matches.
        Return Settings.FirstOrDefault(Function(x) String.Equals(x.Key, key, StringComparison.InvariantCultureIgnoreCase))
    End Function


    Private ReadOnly Property Config As ConfigFile
        Get
            If mConfig Is Nothing Then
                mConfig = New ConfigFile
                mConfig.ProductName = "QW6"
                mConfig.ApplicationName = "QWSecurity"
            End If
            Return mConfig
        End Get
    End Property

    Private ReadOnly Property SharedConfig As SharedConfig
        Get
            If mSharedConfig Is Nothing Then
                mSharedConfig = New SharedConfig
                mSharedConfig.ProductName = "QW6"
            End If
            Return mSharedConfig
        End Get
    End Property

    ''' <summary>
    ''' Unlike UsersAdapter, this property creates a new adapter on every read. Callers that need
    ''' one adapter for both builder and Update must read it once.
    ''' </summary>
    Private ReadOnly Property SettingsAdapter As DbDataAdapter
        Get
            Return CreateAdapter(DataSet.Settings.TableName)
        End Get
    End Property

    ''' <summary>
    ''' Loads from the database only on first access; after that, only InsertSetting changes the
    ''' cached list.
    ''' </summary>
    Private ReadOnly Property Settings As IList(Of KeyValueModel)
        Get
            If mSettings Is Nothing Then
                FillSettings()
            End If
            Return mSettings
        End Get
    End Property

#End Region

#Region "Data Store Management"


#Region "Database Maintenence"

    Public Sub Dispose() Implements ISecurityDataProvider.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private disposedValue As Boolean = False     ' To detect redundant calls
    ''' <summary>
    ''' Standard dispose pattern: managed objects are released only when called from Dispose, and
    ''' the cached references are dropped on every first call. Later calls do nothing because of
    ''' disposedValue.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                If mDataset IsNot Nothing Then
                    mDataset.Dispose()
                End If
                If mConnection IsNot Nothing Then
                    ' The connection is closed explicitly when open before disposal.
                    If mConnection.State <> ConnectionState.Closed Then mConnection.Close()
                    mConnection.Dispose()
                End If
            End If

            mDataset = Nothing
            mConnection = Nothing
            mUsers = Nothing
            mFactory = Nothing
            mSettings = Nothing

        End If


        disposedValue = True
    End Sub


    ''' <summary>
    ''' Brackets are applied only when the provider left the quote characters empty, so
    ''' provider-supplied quotes are kept. Quoting matters for the SETTINGS table, whose KEY and
    ''' VALUE column names would otherwise clash with SQL keywords.
    ''' </summary>
    Private Sub EnsureQuotePrefixSuffix(builder As DbCommandBuilder)
        If builder.QuotePrefix = "" Then builder.QuotePrefix = "["
        If builder.QuoteSuffix = "" Then builder.QuoteSuffix = "]"
    End Sub

    Public Function DataStoreExists() As Boolean Implements ISecurityDataProvider.DataStoreExists
        SharedConfig.Load()
        Return DataStoreExists(SharedConfig.SecurityFile)
    End Function

    Private Function DataStoreExists(path As String) As Boolean
        ' A null or empty configured path counts as no store, rather than being passed to
        ' File.Exists.
        If String.IsNullOrEmpty(path) Then Return False
        Return File.Exists(path)
    End Function

    Public Sub CreateDataStore() Implements ISecurityDataProvider.CreateDataStore
        SharedConfig.Load()
        CreateDataStore(SharedConfig.SecurityFile)
    End Sub

    Private Sub CreateDataStore(dbPath As String)

        ' An existing file is never overwritten, so calling this on an existing store is a no-op.
        If DataStoreExists(dbPath) Then Exit Sub ' No need to overwrite
        Try
            Using Writer As New FileStream(dbPath, FileMode.Create, FileAccess.Write, FileShare.None)
                Using binWriter As New BinaryWriter(Writer)
                    ' The new file is the byte content of an embedded empty database resource,
                    ' written in full; FileShare.None keeps other openers out while it is written.
                    binWriter.Write(My.Resources.EmptySecurityDatabase)
                    binWriter.Close()
                End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    Private Sub DropDataStore(dbPath As String)
        ' A missing file is a no-op; delete failures propagate to the caller.
        If Not File.Exists(dbPath) Then Exit Sub
        Try
            File.Delete(dbPath)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub


    Private Sub MoveDataStore(source As String, destination As String)
        If Not File.Exists(source) Then Exit Sub
        Try
            ' Copies with overwrite, leaving the source file in place despite the method name.
            File.Copy(source, destination, True)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Public Sub UpgradeDataStore() Implements ISecurityDataProvider.UpgradeDataStore
        Dim hasSettingsTable As Boolean
        Dim schema As DataTable


        ' The whole upgrade runs only when the application config holds UpgradeDB = TRUE in any
        ' letter case; the default FALSE skips it.
        If Config.GetProperty("SECURITY", "UpgradeDB", "FALSE").Equals("TRUE", StringComparison.OrdinalIgnoreCase) Then
            ' A file that already contains every DataSet table and column needs no upgrade. The
            ' check leaves the connection closed either way.
            If IsDatabaseCompatibleWithDataSet() Then
                Exit Sub
            End If
            Try
                ' Make sure that connection is closed
                Connection.Close()
                Connection.ConnectionString = ConnectionString

                ' GetExtension includes the dot, e.g. ".mdb". For "sec.mdb" the file is copied to
                ' "sec.QWDB" unless that already exists. Shared config is then pointed at the new
                ' path, and the UpgradeDB flag in the shared config is cleared.
                If Not Path.GetExtension(Connection.DataSource).EndsWith("QWDB", StringComparison.OrdinalIgnoreCase) Then
                    Dim destination As String
                    destination = Path.ChangeExtension(Connection.DataSource, "QWDB")
                    If Not File.Exists(destination) Then
                        MoveDataStore(Connection.DataSource, Path.ChangeExtension(Connection.DataSource, "QWDB"))
                    End If

                    SharedConfig.Load()
                    SharedConfig.SecurityFile = destination
                    SharedConfig.SetProperty("SECURITY", "UpgradeDB", "FALSE")
                    ' Saving must come before the connection string is rebuilt below, because
                    ' ConnectionString reloads SharedConfig and would otherwise read the old path.
                    SharedConfig.Save()

                End If

                ' We need to make sure that we are pointing to the new file after copy.
                Connection.ConnectionString = ConnectionString
                Connect()

                ' Lists the file's tables; the name comparison below is exact and case-sensitive
                ' against "SETTINGS".
                schema = Connection.GetSchema(OleDbMetaDataCollectionNames.Tables)

                For Each row As DataRow In schema.Rows

                    If Not row.IsNull("TABLE_NAME") Then
                        If row("TABLE_NAME").ToString.Equals("SETTINGS") Then
                            hasSettingsTable = True
                            Exit For
                        End If
                    End If

                Next

                If Not hasSettingsTable Then

                    ' We need to create the new table.
                    Using command As DbCommand = Connection.CreateCommand

                        ' Creates the settings table with KEY as its primary key, which is what
                        ' the typed FindByKey and generated commands rely on.
                        command.CommandText = "CREATE TABLE [SETTINGS] ([KEY] CHAR CONSTRAINT PrimaryKeyConstraint PRIMARY KEY, [VALUE] CHAR);"
                        command.CommandType = CommandType.Text
                        command.ExecuteNonQuery()
                    End Using

                End If


            Catch ex As Exception
                ' Any failure during copying, reconfiguration or schema change is wrapped with the
                ' original as the inner exception.
                Throw New ApplicationException("Unexpected error occurred wile attempting to upgrade security database.", ex)
            End Try

        End If

    End Sub


    ''' <summary>
    ''' Returns Nothing on success, or a human-readable error message. It opens a separate
    ''' short-lived connection, so the shared connection's state is unaffected.
    ''' </summary>
    Public Function ValidateConnection() As String Implements ISecurityDataProvider.ValidateConnection
        If Not IsAceOleDbInstalledAndVisible() Then
            Return String.Format("The {0} provider is not installed.", "Microsoft.ACE.OLEDB.16.0")
        End If
        Dim conn As DbConnection = Nothing
        Try

            conn = Factory.CreateConnection
            conn.ConnectionString = Me.ConnectionString
            conn.Open()

            Return Nothing

        Catch ex As Exception
            Return ex.Message

        Finally
            If conn IsNot Nothing AndAlso conn.State <> ConnectionState.Closed Then
                conn.Close()
            End If
        End Try
    End Function

    Private Function IsAceOleDbInstalledAndVisible() As Boolean
        Try
            Dim enumerator As New System.Data.OleDb.OleDbEnumerator
            ' GetElements lists the OLE DB providers registered on the machine; the match on
            ' SOURCES_NAME is exact.
            Return enumerator.GetElements().AsEnumerable.Any(Function(row) _
                                                                row.Field(Of String)("SOURCES_NAME") = "Microsoft.ACE.OLEDB.16.0")
        Catch ex As NotImplementedException
            ' Mono has no OLE DB: no provider is visible, as on Windows without the engine.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when the file lacks any table or column that the DataSet defines.
    ''' </summary>
    Public Function DatabaseHasMigrations() As Boolean Implements ISecurityDataProvider.DatabaseHasMigrations
        Return Not IsDatabaseCompatibleWithDataSet()
    End Function

    Private Sub Connect()
        ' Opening an already open connection throws, so the open state is checked first.
        If Connection.State = ConnectionState.Open Then Return
        Connection.Open()
    End Sub

    Private Function IsDatabaseCompatibleWithDataSet() As Boolean
        ' Connection is supposed to be open.
        Connect()

        ' Table names are compared case-insensitively below. Extra tables in the file are ignored,
        ' and column types are not compared.
        Dim schema As DataTable = Connection.GetSchema("TABLES")
        Dim tables As New List(Of String)
        For Each row As DataRow In schema.Rows
            tables.Add(CStr(row("TABLE_NAME")))
        Next

        ' Let's check that both data definitions are compatible.
        Dim result As Boolean = True
        Using [Set] As New SecurityDataSet
            For Each table As DataTable In [Set].Tables
                If Not tables.Contains(table.TableName, StringComparer.InvariantCultureIgnoreCase) Then
                    result = False
                    Exit For
                End If

                ' Table exists in both schemas, now let's compare each table.
                If Not CompareTables(table.TableName) Then
                    result = False
                    Exit For
                End If
            Next
        End Using

        ' The connection is left closed on return, so callers that need it open must call Connect
        ' again.
        Connection.Close()

        Return result
    End Function

    Private Function CompareTables(tableName As String) As Boolean
        ' OLE DB restrictions are catalog, schema, table and column, so only the table name is
        ' filtered here; this needs the connection opened by the caller.
        Dim schema = Connection.GetSchema("COLUMNS", {Nothing, Nothing, tableName, Nothing})
        Dim columns As New List(Of String)
        For Each row As DataRow In schema.Rows
            columns.Add(CStr(row("COLUMN_NAME")))
        Next
        Using [Set] As New SecurityDataSet

            ' Every column the DataSet defines must exist in the file, compared
            ' case-insensitively; extra file columns are allowed.
            For Each column As DataColumn In [Set].Tables(tableName).Columns
                If Not columns.Contains(column.ColumnName, StringComparer.InvariantCultureIgnoreCase) Then
                    Return False
                End If
            Next
        End Using
        Return True
    End Function
#End Region

#End Region

End Class

''' <summary>
''' Exception with a fixed message describing a database whose schema does not match the security
''' DataSet.
''' </summary>
Public Class SecurityDatabaseNotCompatibleException
    Inherits Exception
    Public Sub New()
        MyBase.New("The specified database is not compatible with the security model.")
    End Sub

End Class
