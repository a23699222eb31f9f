Imports System.Reflection
Imports Lorvilor.QualityWindow.SecurityDomain
Imports Lorvilor.QualityWindow.SecurityModels
Imports PELTENOR.Shared
Imports QW6Admin

''' <summary>
''' The program as it stands after its licence step. Use: Public Class XTests : Implements IClassFixture(Of AdminFixture),
''' take the fixture in Sub New. It writes the machine's shared configuration (QW6SHARED.IQW, read by the
''' QWAppConfig60 stand-in and the security database alike) naming a new temp folder, SharedDir, and puts the old file
''' back on Dispose; it starts AdminViewModel.Instance afresh. AddUser makes a user through SecurityDataService;
''' LogOn runs Startup's login step (EnsureLoggedOnAsAdminUserIfNeeded) answering the login dialog. Answering runs
''' any code that opens dialogs while a timer does one step per tick (Login, CloseTopForm), then closes what stays open.
''' </summary>
Public Class AdminFixture
    Implements IDisposable

    Public Shared ReadOnly IqwPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Lorvilor", "QW6", "QW6SHARED.IQW")
    Public ReadOnly SharedDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "qwadmin" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly _saved As String

    Public Sub New()
        Environment.SetEnvironmentVariable("QW_CONFIG_DIR", Nothing)
        Directory.CreateDirectory(Path.GetDirectoryName(IqwPath))
        _saved = If(File.Exists(IqwPath), File.ReadAllText(IqwPath), Nothing)
        File.WriteAllText(IqwPath, "[SYSTEM]" & vbLf & "SHAREDPATH=" & SharedDir & vbLf & "DATAPATH=" & SharedDir & vbLf & "RULESFILE=" & Path.Combine(SharedDir, "QWRULES.IQW") & vbLf)
        GetType(AdminViewModel).GetField("_Instance", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _saved Is Nothing Then File.Delete(IqwPath) Else File.WriteAllText(IqwPath, _saved)
        Try
            Directory.Delete(SharedDir, True)
        Catch ex As IOException
        End Try
    End Sub

    Public Shared Sub AddUser(name As String, password As String, roles As SecurityRoleFlags)
        Using svc As New SecurityDataService()
            Dim salt = svc.GetPasswordSalt()
            svc.InsertUser(New UserModel With {.UserName = name, .PasswordSalt = salt, .Password = svc.GetPasswordHash(password, salt), .Roles = roles})
        End Using
    End Sub

    ''' <summary>Startup's login step with the given user typed into the login dialog.</summary>
    Public Shared Function LogOn(name As String, password As String) As Boolean
        Return Answering(Function() AdminViewModel.Instance.EnsureLoggedOnAsAdminUserIfNeeded(), Sub() Login(name, password))
    End Function

    ''' <summary>A step throws this while its form is not up yet: it is tried again on the next ticks (forty at most).</summary>
    Public Class NotReady : Inherits Exception
    End Class

    ''' <summary>Runs run; a timer does one step per half second, then closes the top open form each tick. A step that
    ''' fails is thrown again once run returns (thrown in the tick, it would stop Mono's timer and the test would hang).</summary>
    Public Shared Function Answering(Of T)(run As Func(Of T), ParamArray steps As Action()) As T
        Dim queue As New List(Of Action)(steps)
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        Dim retries = 0
        Dim failure As Exception = Nothing
        Using timer As New Timer With {.Interval = 500}
            AddHandler timer.Tick, Sub()
                                       If queue.Count > 0 Then
                                           Dim [step] = queue(0)
                                           queue.RemoveAt(0)
                                           Try
                                               [step]()
                                               retries = 0
                                           Catch ex As NotReady When retries < 40
                                               retries += 1
                                               queue.Insert(0, [step])
                                           Catch ex As Exception
                                               failure = If(failure, ex)
                                           End Try
                                       Else
                                           Application.OpenForms.Cast(Of Form)().Except(before).LastOrDefault()?.Close()
                                       End If
                                   End Sub
            timer.Start()
            Dim result = run()
            If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
            Return result
        End Using
    End Function

    ''' <summary>Types name and password into the open login dialog and clicks OK.</summary>
    Public Shared Sub Login(name As String, password As String)
        Dim dialog = Application.OpenForms("AuthDialog")
        dialog.Controls("UserNameTextBox").Text = name
        dialog.Controls("PasswordTextBox").Text = password
        ' Clicked after the timer tick returns: a refusal's message box runs its own loop.
        dialog.BeginInvoke(New Action(AddressOf dialog.AcceptButton.PerformClick))
    End Sub

    ''' <summary>Closes the last opened form (a message box: as its Cancel/close button).</summary>
    Public Shared Sub CloseTopForm()
        Application.OpenForms.Cast(Of Form)().Last().Close()
    End Sub

    ''' <summary>Types a path into the open file dialog and clicks its Open/Save button.</summary>
    Public Shared Sub TypeFileName(path As String)
        Dim dialog = Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Visible)
        Dim all = AllControls(dialog)
        If Not all.OfType(Of Button)().Any(Function(b) {"Open", "Save"}.Contains(b.Text.Replace("&", ""))) Then Throw New NotReady()
        all.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
        Dim ok = all.OfType(Of Button)().First(Function(b) {"Open", "Save"}.Contains(b.Text.Replace("&", "")))
        dialog.BeginInvoke(New Action(AddressOf ok.PerformClick))
    End Sub

    Public Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

End Class
