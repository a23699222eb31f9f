''' <summary>
''' Drives Form1 end to end under xunit, which builds a new instance for each test. The constructor
''' copies QW6Check.exe next to the runner and makes an empty random folder under the temp path, and
''' Dispose deletes both. Each test writes files into that folder and runs Execute, then checks the
''' progress text and the QW6CHECK.LOG written there.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ' Under the xunit runner Application.StartupPath is the runner's folder, where Form1 looks for
    ' QW6Check.exe: the stand-in is put there for the tests.
    Private ReadOnly Checker As String = Path.Combine(Application.StartupPath, "QW6Check.exe")
    Private ReadOnly Source As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        ' Overwrite is on, so a copy left by an earlier run does not make File.Copy throw.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QW6Check.exe"), Checker, True)
        Directory.CreateDirectory(Source)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(Checker)
        Directory.Delete(Source, True)
    End Sub

    ' Fills in Form1 as a user would, clicks Execute and waits for the worker; returns the progress text.
    Private Function Execute(folder As String) As String
        Using form As New Form1
            form.Show()
            form.Controls.Find("SourcePathTextBox", True)(0).Text = folder
            CType(form.Controls.Find("ExecuteButton", True)(0), Button).PerformClick()
            Dim panel As Control = form.Controls.Find("Panel1", True)(0)
            Dim until As Date = Date.Now.AddSeconds(30)
            ' Panel1 becoming enabled again is taken as the end of the worker. DoEvents keeps the
            ' form's messages flowing meanwhile, and the wait is capped at 30 s.
            Do Until panel.Enabled OrElse Date.Now > until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            ' One more pass handles messages still queued when the loop ended, so the label holds
            ' its final text.
            Application.DoEvents()
            Return form.Controls.Find("ProgressLabel", True)(0).Text
        End Using
    End Function

    <Fact>
    Public Sub ExecuteChecksEveryApplication()
        File.WriteAllText(Path.Combine(Source, "Sales.QWT"), "12345")
        File.WriteAllText(Path.Combine(Source, "Parts.QWTX"), "12")

        Assert.Equal("Complete.", Execute(Source))

        Dim log As String() = File.ReadAllLines(Path.Combine(Source, "QW6CHECK.LOG"))
        Assert.Equal(2, log.Length)
        ' Each file gets one line whose byte count matches its contents: 5 for "12345" and 2 for
        ' "12".
        Assert.Contains(log, Function(l) l.EndsWith("CHECK " & Path.Combine(Source, "Sales.QWT") & ": 5 bytes read"))
        Assert.Contains(log, Function(l) l.EndsWith("CHECK " & Path.Combine(Source, "Parts.QWTX") & ": 2 bytes read"))
    End Sub

    <Fact>
    Public Sub ExecuteOnAnEmptyFolderChecksNothing()
        Assert.Equal("Complete.", Execute(Source))

        Assert.False(File.Exists(Path.Combine(Source, "QW6CHECK.LOG")))
    End Sub

    <Fact>
    Public Sub ExecuteOnAMissingFolderShowsTheError()
        Assert.Contains("Missing", Execute(Path.Combine(Source, "Missing")))
    End Sub

End Class
