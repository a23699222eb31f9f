''' <summary>
''' The typed dataset of the security database: its Users and Settings tables, as
''' DbSecurityDataProvider and ToUserModel / ToKeyValueModel read and write them.
''' </summary>
Public Class SecurityDataSet
    Inherits DataSet

    Public ReadOnly Property Users As New UsersDataTable
    Public ReadOnly Property Settings As New SettingsDataTable

    Public Sub New()
        Tables.Add(Users)
        Tables.Add(Settings)
    End Sub

    Public Class UsersDataTable
        Inherits TypedTableBase(Of UsersRow)

        Public Sub New()
            TableName = "Users"
            Dim id = Columns.Add("UserID", GetType(Integer))
            id.AutoIncrement = True
            For Each name In {"UserName", "FullName", "Password", "PasswordSalt", "Domain", "UserData"}
                Columns.Add(name, GetType(String))
            Next
            For Each name In {"Permissions", "Authentications", "Roles"}
                Columns.Add(name, GetType(Integer))
            Next
            Columns.Add("IsLocked", GetType(Boolean))
            Columns.Add("IsDisabled", GetType(Boolean))
            Columns.Add("LastLoginDate", GetType(Date))
            Columns.Add("PasswordExpiryDate", GetType(Date))
            PrimaryKey = {id}
        End Sub

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New UsersRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(UsersRow)
        End Function

        Public Function NewUsersRow() As UsersRow
            Return CType(NewRow(), UsersRow)
        End Function

        Public Sub AddUsersRow(row As UsersRow)
            Rows.Add(row)
        End Sub

        Public Function FindByUserID(userID As Integer) As UsersRow
            Return CType(Rows.Find(userID), UsersRow)
        End Function
    End Class

    Public Class SettingsDataTable
        Inherits TypedTableBase(Of SettingsRow)

        Public Sub New()
            TableName = "Settings"
            PrimaryKey = {Columns.Add("Key", GetType(String))}
            Columns.Add("Value", GetType(String))
        End Sub

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New SettingsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(SettingsRow)
        End Function

        Public Function NewSettingsRow() As SettingsRow
            Return CType(NewRow(), SettingsRow)
        End Function

        Public Sub AddSettingsRow(row As SettingsRow)
            Rows.Add(row)
        End Sub

        Public Function FindByKey(key As String) As SettingsRow
            Return CType(Rows.Find(key), SettingsRow)
        End Function
    End Class

    ''' <summary>
    ''' Columns are read and written by name; a null column read through its property throws, as
    ''' in a generated typed dataset, so callers test the Is...Null functions first.
    ''' </summary>
    Public Class UsersRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property UserID As Integer
            Get
                Return Me("UserID")
            End Get
            Set(value As Integer)
                Me("UserID") = value
            End Set
        End Property
        Public Property UserName As String
            Get
                Return Me("UserName")
            End Get
            Set(value As String)
                Me("UserName") = value
            End Set
        End Property
        Public Property FullName As String
            Get
                Return Me("FullName")
            End Get
            Set(value As String)
                Me("FullName") = value
            End Set
        End Property
        Public Property Password As String
            Get
                Return Me("Password")
            End Get
            Set(value As String)
                Me("Password") = value
            End Set
        End Property
        Public Property PasswordSalt As String
            Get
                Return Me("PasswordSalt")
            End Get
            Set(value As String)
                Me("PasswordSalt") = value
            End Set
        End Property
        Public Property Domain As String
            Get
                Return Me("Domain")
            End Get
            Set(value As String)
                Me("Domain") = value
            End Set
        End Property
        Public Property UserData As String
            Get
                Return Me("UserData")
            End Get
            Set(value As String)
                Me("UserData") = value
            End Set
        End Property
        Public Property Permissions As Integer
            Get
                Return Me("Permissions")
            End Get
            Set(value As Integer)
                Me("Permissions") = value
            End Set
        End Property
        Public Property Authentications As Integer
            Get
                Return Me("Authentications")
            End Get
            Set(value As Integer)
                Me("Authentications") = value
            End Set
        End Property
        Public Property Roles As Integer
            Get
                Return Me("Roles")
            End Get
            Set(value As Integer)
                Me("Roles") = value
            End Set
        End Property
        Public Property IsLocked As Boolean
            Get
                Return Me("IsLocked")
            End Get
            Set(value As Boolean)
                Me("IsLocked") = value
            End Set
        End Property
        Public Property IsDisabled As Boolean
            Get
                Return Me("IsDisabled")
            End Get
            Set(value As Boolean)
                Me("IsDisabled") = value
            End Set
        End Property
        Public Property LastLoginDate As Date
            Get
                Return Me("LastLoginDate")
            End Get
            Set(value As Date)
                Me("LastLoginDate") = value
            End Set
        End Property
        Public Property PasswordExpiryDate As Date
            Get
                Return Me("PasswordExpiryDate")
            End Get
            Set(value As Date)
                Me("PasswordExpiryDate") = value
            End Set
        End Property

        Public Function IsFullNameNull() As Boolean
            Return IsNull("FullName")
        End Function
        Public Function IsPasswordNull() As Boolean
            Return IsNull("Password")
        End Function
        Public Function IsPasswordSaltNull() As Boolean
            Return IsNull("PasswordSalt")
        End Function
        Public Function IsDomainNull() As Boolean
            Return IsNull("Domain")
        End Function
        Public Function IsUserDataNull() As Boolean
            Return IsNull("UserData")
        End Function
        Public Function IsLastLoginDateNull() As Boolean
            Return IsNull("LastLoginDate")
        End Function
        Public Function IsPasswordExpiryDateNull() As Boolean
            Return IsNull("PasswordExpiryDate")
        End Function
    End Class

    Public Class SettingsRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property Key As String
            Get
                Return Me("Key")
            End Get
            Set(value As String)
                Me("Key") = value
            End Set
        End Property
        Public Property Value As String
            Get
                Return Me("Value")
            End Get
            Set(value As String)
                Me("Value") = value
            End Set
        End Property
    End Class
End Class
