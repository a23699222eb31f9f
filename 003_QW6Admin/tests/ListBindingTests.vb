Imports PELTENOR.Shared
Imports QW6Admin

''' <summary>
''' The bound lists show what they hold: the Variable View's variables and the Security Administrator's users.
''' </summary>
Public Class ListBindingTests
    Inherits AppTestBase
    Implements IClassFixture(Of AdminFixture)

    Public Sub New(fixture As AdminFixture)
        MyBase.New(fixture)
    End Sub

    Private Shared Function Cells(grid As DataGridView, column As Integer) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(column).FormattedValue)).ToArray()
    End Function

    <Fact>
    Public Sub VariableListShowsTheVariablesItHolds()
        Open("LINE1")
        Dim grid = CType(M(Editor(), "PropViewDataGrid"), DataGridView)
        Assert.Equal({"Date", "Time", "Width"}, Cells(grid, 1))
        Assert.Equal("3", Cells(grid, 0).Last())
    End Sub

    <Fact>
    Public Sub UserListShowsTheUsersItHolds()
        AdminFixture.AddUser("sally", "pw", SecurityRoleFlags.Administrator Or SecurityRoleFlags.SecurityAdministrator)
        AdminFixture.AddUser("carl", "pw", SecurityRoleFlags.User)
        Assert.True(AdminFixture.LogOn("sally", "pw"))
        Dim names As String() = Nothing
        AdminFixture.Answering(Function()
                                   AdminViewModel.Instance.ShowSecurityEditor()
                                   Return True
                               End Function,
                               Sub() names = Cells(AdminFixture.AllControls(Application.OpenForms.OfType(Of SecurityEditorDialog)().Last()).OfType(Of DataGridView)().Single(), 1))
        Assert.Equal({"carl", "sally"}, names.OrderBy(Function(n) n))
    End Sub

End Class
