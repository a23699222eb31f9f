' On load, fills the splash labels from the assembly info: the title, or the assembly file name
' when the title is empty. The version label's designer text is used as the format for the major
' and minor numbers.
Imports PELTENOR.UI.WinForms

Public Partial Class SplashScreen

    Private Sub SplashScreen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If My.Application.Info.Title <> "" Then
            ApplicationTitle.Text = My.Application.Info.Title
        Else
            ApplicationTitle.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
	
		Version.Text = String.Format(Version.Text, My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
		Copyright.Text = My.Application.Info.Copyright
	End Sub
End Class
