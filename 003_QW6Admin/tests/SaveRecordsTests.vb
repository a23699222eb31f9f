Imports QW6Admin

''' <summary>
''' Saving an application whose variables changed keeps its records once; Clone takes the title typed into its dialog.
''' </summary>
Public Class SaveRecordsTests
    Inherits AppTestBase
    Implements IClassFixture(Of AdminFixture)

    Public Sub New(fixture As AdminFixture)
        MyBase.New(fixture)
    End Sub

    <Fact>
    Public Sub AddedVariableKeepsEachRecordOnce()
        Dim file = Open("LINE1").FileName
        Click(Editor(), "AddNewTextVariableToolStripMenuItem")
        Run(Sub() Click(_form, "SaveToolStripButton"), Saving)
        Assert.Single(IO.File.ReadAllLines(Path.ChangeExtension(file, ".QWD")))
        Dim copy = Path.Combine(Directory.CreateDirectory(Path.Combine(_dir, "copies")).FullName, "COPY.QWT")
        Run(Sub() Click(_form, "SaveApplicationAsToolStripMenuItem"), Answer("SaveApplicationAsDialog", "SaveButton", "DestinationFileTextBox", copy), W, W, W, W, W, W)
        Assert.Single(IO.File.ReadAllLines(Path.ChangeExtension(copy, ".QWD")))
        Assert.False(IO.File.Exists(Path.Combine(_dir, "COPY.QWD")))
    End Sub

    <Fact>
    Public Sub CloneTakesTheNewTitle()
        Open("LINE1")
        Dim clone = Path.Combine(_dir, "CLONE.QWT")
        Run(Sub() Click(_form, "CloneApplicationToolStripButton"), Answer("CloneApplicationDialog", "OK_Button", "DestinationTextBox", clone, "TitleTextBox", "Line one, clone"))
        Assert.Equal("Line one, clone", AdminViewModel.Instance.DataService.LoadApplication(clone).Title)
    End Sub

End Class
