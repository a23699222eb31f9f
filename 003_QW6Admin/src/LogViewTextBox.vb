' Shows the text of a log file or stream in a text box and can write that text back to a file.
' Each load clears the box first and then reads the whole stream at once using Encoding.Default. A
' file that does not exist leaves the box empty and raises no error. Saving replaces the file's
' contents and uses the same encoding.
Imports System.Text
Imports System.IO

Public Class LogViewTextBox
	Inherits System.Windows.Forms.TextBox

#Region "Constructor"
	Public Sub New()
		' This call is required by the designer.
		InitializeComponent()

	End Sub
#End Region

#Region "Load method"
	Public Shadows Sub LoadFrom(ByVal fileName As String)
		Me.Clear()
		If File.Exists(fileName) Then

                ' FileShare.ReadWrite lets the open succeed while another process holds
                ' the file open for writing.
                Using fstream As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    LoadFrom(fstream)
                End Using
		End If
	End Sub

	Public Shadows Sub LoadFrom(ByVal stream As Stream)
		Me.Clear()
		' Disposing the reader at the end of this block also closes the stream the caller passed
		' in.
		Using sreader As New StreamReader(stream, Encoding.[Default])
			Me.AppendText(sreader.ReadToEnd())
		End Using
	End Sub

	Private Sub AppendBytes(ByVal buffer() As Byte, ByVal offset As Integer, ByVal length As Integer)
		Dim text As String = Me.FileEncoding.GetString(buffer, offset, length)
		Me.AppendText(text)
	End Sub

	Private _fileEncoding As Encoding
	Private ReadOnly Property FileEncoding() As Encoding
		Get
			If _fileEncoding Is Nothing Then
				_fileEncoding = Encoding.UTF8
			End If
			Return _fileEncoding
		End Get
	End Property
#End Region

	Public Sub SaveTo(ByVal fileName As String)
		Using fstream As New FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.None)
			Using swriter As New StreamWriter(fstream, Encoding.[Default])
				swriter.Write(Me.Text)
			End Using
		End Using
	End Sub

End Class
