Imports QW6Admin

''' <summary>
''' Clone from the main window's menu: the clone's tab is the one shown.
''' </summary>
Public Class CloneTabTests
    Inherits AppTestBase
    Implements IClassFixture(Of AdminFixture)

    Public Sub New(fixture As AdminFixture)
        MyBase.New(fixture)
    End Sub

    <Fact>
    Public Sub CloneTabIsSelected()
        Open("LINE1")
        Dim clone = Path.Combine(_dir, "CLONE.QWT")
        Run(Sub() Click(_form, "CloneApplicationToolStripMenuItem"), Answer("CloneApplicationDialog", "OK_Button", "DestinationTextBox", clone))
        Dim tab = CType(CType(M(_form, "TabControlEx1"), TabControl).SelectedTab, ApplicationTabView)
        Assert.Equal(clone, tab.ViewModel.FileName)
        Assert.Same(AdminViewModel.Instance.CurrentApplication, tab.ViewModel)
        Assert.Equal(clone, CType(M(_form, "CurrentAppToolStripStatusLabel"), ToolStripItem).Text)
    End Sub

End Class
