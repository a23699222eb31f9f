''' <summary>
''' Tests Form1 by driving its controls as a user would. The constructor copies the QW6Utilities.exe
''' from the test output folder to where Form1 looks for it and creates a random temp source folder.
''' Execute fills in the form, clicks Execute and then pumps messages until Panel1 is enabled again,
''' which serves as the sign that work has finished. The tests then read ProgressLabel and the
''' QWMOVE.LOG in the source folder for a full run, an empty folder, a cancel and a missing folder.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ' Under the xunit runner Application.StartupPath is the runner's folder, where Form1 looks for
    ' QW6Utilities.exe: the stand-in is put there for the tests.
    Private ReadOnly Utility As String = Path.Combine(Application.StartupPath, "QW6Utilities.exe")
    ''' <summary>
    ''' A random file name, used here as a folder name.
    ''' </summary>
    Private ReadOnly Source As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The archive sits inside the source folder, so Dispose's recursive delete removes both.
    ''' </summary>
    Private ReadOnly Archive As String = Path.Combine(Source, "QWArchive")

    Public Sub New()
        ' Overwriting avoids a failure when an earlier run left a copy behind.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QW6Utilities.exe"), Utility, True)
        Directory.CreateDirectory(Source)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(Utility)
        Directory.Delete(Source, True)
    End Sub

    ' Fills in Form1 as a user would, clicks Execute (and Cancel) and waits for the worker; returns the progress text.
    Private Function Execute(Optional sourcePath As String = Nothing, Optional cancel As Boolean = False) As String
        Using form As New Form1
            form.Show()
            ' With searchAllChildren set to True, controls nested in panels are found; (0) throws
            ' if the name is absent.
            form.Controls.Find("SourcePathTextBox", True)(0).Text = If(sourcePath, Source)
            form.Controls.Find("DestinationTextBox", True)(0).Text = Archive
            form.Controls.Find("KeepLastTextBox", True)(0).Text = "30"
            ' The later log check expects this choice to appear as "VIEW = Days:30".
            CType(form.Controls.Find("KeepLastComboBox", True)(0), ComboBox).SelectedItem = "Days"
            CType(form.Controls.Find("ExecuteButton", True)(0), Button).PerformClick()
            ' Cancel is clicked before any message pumping.
            If cancel Then CType(form.Controls.Find("CancelButton", True)(0), Button).PerformClick()
            Dim panel As Control = form.Controls.Find("Panel1", True)(0)
            Dim until As Date = Date.Now.AddSeconds(30)
            ' DoEvents lets the worker's updates reach the UI thread; after 30 seconds the loop
            ' ends and the label is read as it stands.
            Do Until panel.Enabled OrElse Date.Now > until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            ' One more pump applies any label update still queued.
            Application.DoEvents()
            Return form.Controls.Find("ProgressLabel", True)(0).Text
        End Using
    End Function

    <Fact>
    Public Sub ExecuteRunsTheUtilityOnEveryApplication()
        File.WriteAllText(Path.Combine(Source, "Sales.QWT"), "x")
        File.WriteAllText(Path.Combine(Source, "Parts.QWTX"), "x")

        Assert.Equal("Complete.", Execute())

        Dim log As String() = File.ReadAllLines(Path.Combine(Source, "QWMOVE.LOG"))
        Assert.Equal(2, log.Length)
        Dim today As String = Date.Now.ToString("yyyy-MM-dd")
        ' Archive names follow name_yyyy-MM-dd plus the original extension, for example
        ' Sales_<today>.QWT.
        Assert.Contains(log, Function(l) l.Contains("TEMPLATE = " & Path.Combine(Source, "Sales.QWT")) AndAlso l.Contains("VIEW = Days:30") AndAlso l.Contains("ARCHIVE = " & Archive & "\Sales_" & today & ".QWT"))
        ' The .QWTX extension is kept, so both template extensions are processed.
        Assert.Contains(log, Function(l) l.Contains("ARCHIVE = " & Archive & "\Parts_" & today & ".QWTX"))
        Assert.True(Directory.Exists(Archive))
    End Sub

    <Fact>
    Public Sub ExecuteOnAnEmptyFolderRunsNothing()
        Assert.Equal("Complete.", Execute())

        Assert.False(File.Exists(Path.Combine(Source, "QWMOVE.MOV")))
        Assert.True(Directory.Exists(Archive))
    End Sub

    <Fact>
    Public Sub CancelStopsBeforeTheNextApplicationWithoutReportingComplete()
        File.WriteAllText(Path.Combine(Source, "Sales.QWT"), "x")
        File.WriteAllText(Path.Combine(Source, "Parts.QWT"), "x")

        Assert.NotEqual("Complete.", Execute(cancel:=True))

        Dim log As String = Path.Combine(Source, "QWMOVE.LOG")
        ' A cancelled run may leave no log at all or one line, but not two.
        Assert.True(Not File.Exists(log) OrElse File.ReadAllLines(log).Length < 2)
    End Sub

    <Fact>
    Public Sub AMissingSourceFolderIsReported()
        Dim shown As Integer
        ' A WinForms Timer ticks on the UI thread while Execute pumps messages, so it can close a
        ' dialog that Form1 opens.
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       ' ToArray copies the list first, because closing a form
                                       ' changes OpenForms during the loop.
                                       For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) TypeOf f IsNot Form1).ToArray()
                                           shown += 1
                                           box.Close()
                                       Next
                                   End Sub
            timer.Start()
            Execute(Path.Combine(Source, "missing"))
        End Using
        Assert.Equal(1, shown)
    End Sub

End Class
