Imports System.Runtime.InteropServices

''' <summary>
''' Data for one help entry: a title, a description, a Uri that ShowTopic opens, and the topic's
''' keywords.
''' </summary>
<ComClass(HelpTopic.ClassId, HelpTopic.InterfaceId, HelpTopic.EventsId)>
Public Class HelpTopic

    Public Const ClassId As String = "5b551330-08ab-428d-9e77-20543bd0bd43"
    Public Const InterfaceId As String = "ab1a5ad2-bfdf-42ba-a88d-7c71580842fb"
    Public Const EventsId As String = "b17611d3-b867-470f-b499-b1603660bfa4"

    ''' <summary>
    ''' Created once per topic and exposed read-only, so callers change keywords through the
    ''' collection's methods instead of replacing it.
    ''' </summary>
    Private _keywords As New HelpKeywordCollection

    ''' <summary>
    ''' These start as empty strings, so a topic fresh from AddNew has no Nothing values.
    ''' </summary>
    Private _Uri As String = ""
    Private _title As String = ""
    Private _description As String = ""

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property
    Public Property Uri() As String
        Get
            Return _Uri
        End Get
        Set(ByVal Value As String)
            _Uri = Value
        End Set
    End Property
    Public ReadOnly Property Keywords() As HelpKeywordCollection
        Get
            Return _keywords
        End Get
    End Property

    ''' <summary>
    ''' Hands Uri to the operating system shell, which opens it with its associated program, such as
    ''' a browser for a web address. An empty Uri does nothing, and any exception from starting the
    ''' process is caught and not passed on.
    ''' </summary>
    Public Sub ShowTopic()
        Dim startInfo As New ProcessStartInfo()
        If Not String.IsNullOrEmpty(Uri) Then
            Try
                startInfo.FileName = Uri
                startInfo.WindowStyle = ProcessWindowStyle.Normal
                startInfo.UseShellExecute = True
                Process.Start(startInfo)
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
