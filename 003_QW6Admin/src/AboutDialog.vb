' Fills in and shows the about box. On load, each label's designer text serves as a format
' template that receives the registration name, license number, application version or current
' year. The license agreement text comes from resources. OK closes with an OK result.
Imports System.Windows.Forms

Partial Class AboutDialog : Inherits System.Windows.Forms.Form

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' The label text must hold a {0} placeholder. The two registration names are joined with a
        ' space, so "A" and "B" give "A B".
        Me.LicenseNameLabel.Text = String.Format(Me.LicenseNameLabel.Text, AdminViewModel.Instance.License.RegName1 + " " + AdminViewModel.Instance.License.RegName2)
        Me.LicenseNumberLabel.Text = String.Format(Me.LicenseNumberLabel.Text, AdminViewModel.Instance.License.LicenseNo)
        Me.VersionNumberLabel.Text = String.Format(Me.VersionNumberLabel.Text, My.Application.Info.Version.ToString())
        Me.CopyrightLabel.Text = String.Format(Me.CopyrightLabel.Text, Date.Now.Year)

        Me.LicenseAgreementTextBox.Text = My.Resources.LicenseAgreement

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        ' Using disposes the modal dialog once ShowDialog returns.
        Using dlg As SysInfoDialog = New SysInfoDialog
            dlg.ShowDialog(Me)
        End Using
    End Sub
End Class
