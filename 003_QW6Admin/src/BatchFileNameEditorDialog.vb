''' <summary>
''' Picks a program (or batch file) and its arguments.
''' </summary>
Public Class BatchFileNameEditorDialog
    Inherits OkCancelDialog

    Private ReadOnly _Program As TextBox
    Private ReadOnly _Arguments As TextBox

    Public Sub New()
        Text = "Program"
        ' The picker function gives the chosen file's full path, or an empty string when the user
        ' cancels.
        _Program = AddRow("Program:", New TextBox, Function()
                                                        ' The program types are listed first and All Files
                                                        ' second.
                                                        Using dlg As New OpenFileDialog With {.Filter = "Programs (*.exe;*.bat;*.cmd)|*.exe;*.bat;*.cmd|All Files (*.*)|*.*"}
                                                            Return If(dlg.ShowDialog(Me) = DialogResult.OK, dlg.FileName, "")
                                                        End Using
                                                    End Function)
        _Arguments = AddRow("Arguments:", New TextBox)
    End Sub

    ''' <summary>
    ''' Returned as typed or picked; the path is not checked for existence here.
    ''' </summary>
    Public ReadOnly Property ProgramFileName As String
        Get
            Return _Program.Text
        End Get
    End Property

    ''' <summary>
    ''' Returned as one string, exactly as typed.
    ''' </summary>
    Public ReadOnly Property ProgramArguments As String
        Get
            Return _Arguments.Text
        End Get
    End Property

End Class
