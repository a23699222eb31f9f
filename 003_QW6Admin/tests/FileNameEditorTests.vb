Imports QW6Admin

''' <summary>
''' The file-name editors (FilterFileNameEditor and those derived from it) as the Settings tab's property grid opens them.
''' </summary>
Public Class FileNameEditorTests
    Inherits AppTestBase
    Implements IClassFixture(Of AdminFixture)

    Public Sub New(fixture As AdminFixture)
        MyBase.New(fixture)
    End Sub

    <Fact>
    Public Sub HelpFileButtonSetsTheChosenFile()
        Dim app = Open("LINE1")
        Dim ed = Editor()
        CType(M(ed, "PropertiesTabControl"), TabControl).SelectedTab = CType(M(ed, "TemplateViewTabPage"), TabPage)
        Dim props = CType(M(ed, "TemplateViewPropertyGrid"), PropertyGrid)
        Dim root = props.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        props.SelectedGridItem = root.GridItems.Cast(Of GridItem)().SelectMany(Function(c) c.GridItems.Cast(Of GridItem)()).First(Function(i) i.PropertyDescriptor?.Name = "HelpFile")
        ' The grid's "..." button.
        Dim button = AdminFixture.AllControls(props).OfType(Of Button)().First(Function(b) b.Visible)
        Run(AddressOf button.PerformClick, Sub() AdminFixture.TypeFileName(Path.Combine(_dir, "LINE1.html")))
        Assert.Equal("LINE1.html", app.HelpFile)
        ' Cancel: the timer closes the dialog.
        Run(AddressOf button.PerformClick)
        Assert.Equal("LINE1.html", app.HelpFile)
    End Sub

End Class
