''' <summary>
''' Searches the assigned RichTextBox for the typed text, one match per Find Next click, using case,
''' whole-word and upward options from the check boxes. The last match position is kept between
''' clicks, and a search that finds nothing is retried from the start of the text.
''' </summary>
Public Class FindTextDialog

    Private _RichTextBox As RichTextBox
    Private _StartPos As Int32 = -1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    Public Property RichTextBox() As RichTextBox
        Get
            Return _RichTextBox
        End Get
        Set(value As RichTextBox)
            _RichTextBox = value
        End Set
    End Property
    Private Sub FindNextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindNextButton.Click
        ' Holds the last match start between clicks; -1 means none yet, so the next search begins
        ' at the caret.
        Static lastPosition As Int32 = -1

        Dim finds As RichTextBoxFinds = RichTextBoxFinds.None

        If MatchCaseCheckBox.Checked Then
            finds = RichTextBoxFinds.MatchCase
        End If
        If FindWordCheckBox.Checked Then
            finds = finds Or RichTextBoxFinds.WholeWord
        End If
        If SearchUpCheckBox.Checked Then
            finds = finds Or RichTextBoxFinds.Reverse
        End If

        If Not RichTextBox Is Nothing Then
            If lastPosition = -1 Then
                lastPosition = RichTextBox.SelectionStart
            End If

            If SearchUpCheckBox.Checked Then
                ' Searching up ends the range at the current match's start, so it is not found again.
                lastPosition = RichTextBox.Find(FindTextBox.Text, 0, lastPosition, finds)
            Else
                ' Starting past the current selection skips the match just selected, so a match at
                ' 10 with length 4 resumes at 14.
                lastPosition = RichTextBox.Find(FindTextBox.Text, lastPosition + RichTextBox.SelectionLength, finds)
            End If

            If lastPosition = -1 Then
                ' Retries from position 0 with the same options; if this also fails, -1 makes the
                ' next click start at the caret.
                lastPosition = RichTextBox.Find(FindTextBox.Text, 0, finds)
            End If
        End If

    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub
End Class
