' Lets the user pick a writable property of FieldViewModel and replace one value of it with
' another across the selected fields. On load, the combo box is filled from TypeDescriptor
' properties, and the find text and property are pre-filled from FindValue and FindProperty, so
' callers must set those before the form loads. On Replace, both texts go through the property
' type's TypeConverter and must pass its checks. Each field in ViewModel.SelectedFields whose
' current value equals the converted find value is then set to the converted replacement.
Imports System.Reflection
Imports System.ComponentModel
Public Class FindReplaceDialog
    Public Property ViewModel As ApplicationViewModel

    Private Sub ReplaceButton_Click(sender As Object, e As EventArgs) Handles ReplaceButton.Click

        ' SelectedValue is the descriptor's Name, because ValueMember is "Name", so it matches a
        ' property name for reflection.
        Dim pInfo As PropertyInfo = GetType(FieldViewModel).GetProperty(CStr(PropertyNameComboBox.SelectedValue))

        Dim findVal As Object = Nothing
        Dim replaceVal As Object = Nothing

        findVal = FindTextBox.Text
        ' ReplaceValue reads the replace text box, so both values start as strings.
        replaceVal = ReplaceValue

        Dim myConverter As TypeConverter = TypeDescriptor.GetConverter(pInfo.PropertyType)
        If Not myConverter.CanConvertFrom(findVal.GetType) Then
            MessageBox.Show("Unable to convert type " & findVal.GetType.ToString() & " to " & pInfo.PropertyType.ToString())
            Exit Sub
        End If
        If Not myConverter.CanConvertFrom(replaceVal.GetType) Then
            MessageBox.Show("Unable to convert type " & replaceVal.GetType.ToString() & " to " & pInfo.PropertyType.ToString())
            Exit Sub
        End If

        ' Use Converter to test the find and replace values
        If Not myConverter.IsValid(findVal) Then
            MessageBox.Show(findVal & " is not a valid value for " & pInfo.Name)
            Exit Sub
        ElseIf Not myConverter.IsValid(replaceVal) Then
            MessageBox.Show(replaceVal & " is not a valid value for " & pInfo.Name)
            Exit Sub
        End If
        ' Conversion makes the comparison typed; for an Integer property, the text "5" becomes the
        ' number 5.
        findVal = myConverter.ConvertFrom(findVal)
        replaceVal = myConverter.ConvertFrom(replaceVal)

        For Each fvm As FieldViewModel In ViewModel.SelectedFields
            ' The values are compared with late-bound equality on Object.
            If pInfo.GetValue(fvm, Nothing) = findVal Then
                pInfo.SetValue(fvm, replaceVal, Nothing)
            End If
        Next

        ' OK tells the caller that the replacement ran.
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

    Private Sub FindReplaceDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Application and ID are left out even if writable, so they cannot be bulk-edited.
        Dim properties = (From p As PropertyDescriptor In TypeDescriptor.GetProperties(GetType(FieldViewModel))
                         Where p.IsReadOnly = False AndAlso p.Name <> "Application" AndAlso p.Name <> "ID")

        PropertyNameComboBox.DataSource = properties.ToList
        PropertyNameComboBox.DisplayMember = "DisplayName"
        PropertyNameComboBox.ValueMember = "Name"
        FindTextBox.Text = FindValue
        ' This is set after DataSource and ValueMember, so the selection is matched by property
        ' Name.
        PropertyNameComboBox.SelectedValue = FindProperty
    End Sub

    Public Property FindValue As Object

    Public Property ReplaceValue As Object
        Get
            Return ReplaceTextBox.Text
        End Get
        Set(value As Object)
            ReplaceTextBox.Text = value
        End Set
    End Property

    Public Property FindProperty As String
End Class
