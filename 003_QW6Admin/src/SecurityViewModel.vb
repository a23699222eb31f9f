' Holds the editable list of security users and carries it between the security data store and the
' editor. Load fills the list from SecurityDataService, creating the database when it is missing,
' and marks the model unchanged. AcceptChanges validates, saves each new or changed user, then
' reloads; RejectChanges only reloads. The list's ListChanged handler marks the model changed and
' promotes users who hold a management role to admin.
Imports System.ComponentModel
Imports Lorvilor.QualityWindow.SecurityDomain
Imports Lorvilor.QualityWindow.SecurityModels
Imports PELTENOR.Core.Features.Users.Commands
Imports PELTENOR.Shared

Public Class SecurityViewModel
    Inherits BaseViewModel

    ''' <summary>
    ''' Created lazily in AllUsers so the ListChanged handler is attached exactly once.
    ''' </summary>
    Private _AllUsers As BindingListEx(Of SecurityUserViewModel)

    Public Sub Add(user As SecurityUserViewModel)
        AllUsers.Add(user)
    End Sub

    Public Sub AddNew()
        AllUsers.Add(New SecurityUserViewModel())
    End Sub

    Public Sub Remove(model As SecurityUserViewModel)
        model.Delete()
        AllUsers.Remove(model)
    End Sub

    Public ReadOnly Property AllUsers As BindingListEx(Of SecurityUserViewModel)
        Get
            If _AllUsers Is Nothing Then
                _AllUsers = New BindingListEx(Of SecurityUserViewModel)()
                AddHandler _AllUsers.ListChanged, AddressOf OnAllUsersListChanged
            End If
            Return _AllUsers
        End Get
    End Property

    Public ReadOnly Property AdminUsers As IEnumerable(Of SecurityUserViewModel)
        Get
            ' These filters run each time they are enumerated, so they reflect the list as it is
            ' at that moment.
            Return AllUsers.Where(Function(t) t.IsAdmin)
        End Get
    End Property

    Public ReadOnly Property SecurityUsers As IEnumerable(Of SecurityUserViewModel)
        Get
            Return AllUsers.Where(Function(t) t.IsSecurityAdmin)
        End Get
    End Property

    Public ReadOnly Property ConfigurationUsers As IEnumerable(Of SecurityUserViewModel)
        Get
            Return AllUsers.Where(Function(t) t.IsConfigurationManager)
        End Get
    End Property

    Public Sub Load()
        Using service As New SecurityDataService()
            If Not service.DatabaseExists() Then
                service.CreateDatabase()
            End If
            AllUsers.Clear()
            For Each userModel As UserModel In service.GetUsers()
                AllUsers.Add(New SecurityUserViewModel(userModel))
            Next
        End Using
        ' Adding users above can mark the model changed through OnAllUsersListChanged; SetOld
        ' afterwards leaves a freshly loaded list flagged as unchanged.
        SetOld()
    End Sub

    Public Overrides Sub Validate()
        ' Names are grouped case-insensitively, with deleted users included. For example, "Admin"
        ' and "admin" both become "admin", that group has two members, and the name is reported.
        ' At most ten names are listed.
        Dim duplicateNames As List(Of String) = AllUsers.GroupBy(Function(u) u.UserName.ToLower()).Where(Function(g) g.Count() > 1).Select(Function(g) g.Key).Take(10).ToList()
        If duplicateNames.Count > 0 Then
            Throw New ValidationException(String.Format("Quality Window no longer allows usernames that differ only by letter case. The following usernames are affected:{0}{1}{2}{3}{4}Please ensure all usernames are unique, regardless of letter case, before saving your changes.", Environment.NewLine, Environment.NewLine, String.Join(String.Format(",{0}", Environment.NewLine), duplicateNames), Environment.NewLine, Environment.NewLine)) With {.IsDuplicate = True}
        End If

        Dim message As String
        Dim issueNumber As Integer
        ' An empty list skips every check below, including each user's own validation.
        If AllUsers.Count <> 0 Then
            message = ""
            issueNumber = 0

            ' Deleted users are skipped, so the check looks only at the users that remain.
            If AllUsers.All(Function(t) t.IsLocked OrElse t.IsDeleted) Then
                issueNumber += 1
                message &= String.Format("{0}. All users are locked out. Please unlock at least one user before saving.{1}{2}", issueNumber, vbCrLf, vbCrLf)
            End If

            If AllUsers.All(Function(t) t.IsDisabled OrElse t.IsDeleted) Then
                issueNumber += 1
                message &= String.Format("{0}. All users are disabled. Please enable at least one user before saving.{1}{2}", issueNumber, vbCrLf, vbCrLf)
            End If

            ' The Any guard counts deleted users, but the lock test looks only at users that are
            ' not deleted. For example, if the only security admin is locked, or if every security
            ' admin is deleted, the filtered set passes All and this issue is added.
            If AllUsers.Any(Function(t) t.IsSecurityAdmin) AndAlso AllUsers.Where(Function(t) t.IsSecurityAdmin AndAlso Not t.IsDeleted).All(Function(t) t.IsLocked OrElse t.IsDisabled) Then
                issueNumber += 1
                message &= String.Format("{0}. All security users are locked out or disabled. Please ensure at least one security user is able to log on before saving.{1}{2}", issueNumber, vbCrLf, vbCrLf)
            End If

            If AllUsers.Any(Function(t) t.IsAdmin) AndAlso AllUsers.Where(Function(t) t.IsAdmin AndAlso Not t.IsDeleted).All(Function(t) t.IsLocked OrElse t.IsDisabled) Then
                issueNumber += 1
                message &= String.Format("{0}. All Quality Window Admin users are locked out or disabled. Please ensure at least one Quality Window Admin user is able to log on before saving.{1}{2}", issueNumber, vbCrLf, vbCrLf)
            End If

            If Not String.IsNullOrEmpty(message) Then
                ' Issues are numbered in the order found; for example, if all users are locked and
                ' all are disabled, the message lists items 1 and 2.
                message = String.Format("Please fix the following issue(s) before saving:{0}{1}{2}", vbCrLf, vbCrLf, message)
                Throw New ValidationException(message)
            End If

            ' Each user's own Validate runs only after the list-wide checks pass.
            For Each user As SecurityUserViewModel In AllUsers
                user.Validate()
            Next
        End If
    End Sub

    Public Overrides Sub AcceptChanges()
        Validate()
        For Each user As SecurityUserViewModel In AllUsers
            If user.IsNew Or user.IsChanged Then
                user.AcceptChanges()
            End If
        Next
        ' Reloading after the save replaces the list with the stored users; the SetOld here
        ' repeats the one at the end of Load.
        Load()
        SetOld()
    End Sub

    ''' <summary>
    ''' Reloads the stored users, which leaves the model flagged as unchanged.
    ''' </summary>
    Public Overrides Sub RejectChanges()
        Load()
        SetOld()
    End Sub

    Public Overrides ReadOnly Property IsChanged As Boolean
        Get
            ' The model counts as changed if its own flag is set or any user reports changes.
            Return MyBase.IsChanged Or AllUsers.Any(Function(t) t.IsChanged)
        End Get
    End Property

    Private Sub OnAllUsersListChanged(sender As Object, e As ListChangedEventArgs)
        ' Reset and ItemDeleted events do not call SetChanged, so the Clear in Load and removals
        ' from the list do not mark the model changed here.
        If e.ListChangedType <> ListChangedType.Reset AndAlso e.ListChangedType <> ListChangedType.ItemDeleted Then
            If e.ListChangedType = ListChangedType.ItemChanged Then
                Dim user As SecurityUserViewModel = _AllUsers(e.NewIndex)
                ' For example, a user with IsSpecManager True and IsAdmin False is given IsAdmin
                ' True. If that assignment raises another ItemChanged, the condition is false on
                ' the second pass, so only SetChanged runs.
                If (user.IsSecurityAdmin Or user.IsAppManager Or user.IsSpecManager Or user.IsConfigurationManager) And Not user.IsAdmin Then
                    user.IsAdmin = True
                End If
            End If
            SetChanged()
        End If
    End Sub

    Public Sub ExportToCSV(filename As String)
        Dim command As New CSVUserExportCommand()
        Dim options As New CSVUserExportCommand.Options() With {.Filename = filename}
        ' Each user is converted with ToCSVImportUser. A failed export is shown in a message box
        ' rather than thrown to the caller.
        options.Users = AllUsers.Select(Function(u) u.ToCSVImportUser()).ToList()
        Dim result As OperationResult = command.Execute(options)
        If Not result.Success Then
            MessageBox.Show(String.Format("The following error occurred attempting to export to CSV:{0}{1}{2}{3}{4}", vbCrLf, vbCrLf, result.FailureCode, vbCrLf, result.Message), "Security Editor", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End If
    End Sub

End Class
