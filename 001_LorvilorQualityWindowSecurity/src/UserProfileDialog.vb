' Fills the dialog from CurrentUser when the form loads: three text boxes get the user's name,
' full name and domain, and the grid is bound to permission rows built by GetDataSource.
' CurrentUser has to be set before the form loads, because OnLoad reads its members.
Imports Lorvilor.QualityWindow.Security
Public Class UserProfileDialog

  ''' <summary>
  ''' The user whose profile is shown; SecurityProvider.ShowUserProfileDialog sets it.
  ''' </summary>
  Public Property CurrentUser As ISecurityUser

  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    MyBase.OnLoad(e)

    With Me
      UserNameTextBox.Text = .CurrentUser.UserName
      FullNameTextBox.Text = .CurrentUser.FullName
      LogonDomainTextBox.Text = .CurrentUser.Domain
      Grid.DataSource = GetDataSource(.CurrentUser)
    End With


  End Sub

  ''' <summary>
  ''' Builds twelve rows, one per permission, each an anonymous object with public Text (the label)
  ''' and Value (the user's flag) properties for the grid to bind.
  ''' </summary>
  Function GetDataSource(ByVal user As Lorvilor.QualityWindow.Security.ISecurityUser) As List(Of Object)
    Dim src As New List(Of Object)
    src.Add(New With {.Text = "Open Applications / Read Data", .Value = user.AllowRead})
    src.Add(New With {.Text = "Add New Data", .Value = user.AllowAdd})
    src.Add(New With {.Text = "Edit Existing Data", .Value = user.AllowEdit})
    src.Add(New With {.Text = "Insert New Data", .Value = user.AllowInsert})
    src.Add(New With {.Text = "Copy Existing Data", .Value = user.AllowCopy})
    src.Add(New With {.Text = "Delete Existing Data", .Value = user.AllowDelete})
    src.Add(New With {.Text = "Create / Modify Views", .Value = user.AllowViews})
    src.Add(New With {.Text = "Acknowledge Alarm", .Value = user.AllowAcknowledgeAlarm})
    ' The last four rows come from role flags rather than the Allow permissions above.
    src.Add(New With {.Text = "Access QWAdmin", .Value = user.IsAdmin})
    src.Add(New With {.Text = "Manage Templates and Data", .Value = user.IsAppManager})
    src.Add(New With {.Text = "Manage Users and Security", .Value = user.IsSecurityAdmin})
    src.Add(New With {.Text = "Access Spec Manager", .Value = user.IsSpecManager})
    Return src
  End Function

End Class
