Imports System.Xml
Imports System.Runtime.InteropServices

''' <summary>
''' Keeps help topics in memory, fills them from an XML file at Source, finds them by title or
''' keyword and writes them back out. The three GUID constants give COM fixed identities for the
''' class, its interface and its events interface.
''' </summary>
<ComClass(HelpIndex.ClassId, HelpIndex.InterfaceId, HelpIndex.EventsId)>
Public Class HelpIndex
    Public Const ClassId As String = "871a296b-fd16-4dea-8e62-8064b138f327"
    Public Const InterfaceId As String = "1793843d-30af-4e9b-9515-97eae53929d2"
    Public Const EventsId As String = "3037b5f3-bf21-4929-b956-d0c5e1246ba6"
    ''' <summary>
    ''' Path read by Load, and written to by Save when no other file name is given.
    ''' </summary>
    Private _Source As String = ""

    Public Sub New()
        _topics = New HelpTopicCollection
    End Sub

    Public Property Source() As String
        Get
            Return _Source
        End Get
        Set(ByVal Value As String)
            _Source = Value
        End Set
    End Property
    Private _topics As HelpTopicCollection
    Public ReadOnly Property Topics() As HelpTopicCollection
        Get
            Return _topics
        End Get
    End Property
    ''' <summary>
    ''' Returns the first topic whose title equals value under an invariant, case-insensitive
    ''' comparison, or Nothing when no title matches.
    ''' </summary>
    Public Function FindTopic(value As String) As HelpTopic
        For Each item As HelpTopic In Topics
            If item.Title.Equals(value, StringComparison.InvariantCultureIgnoreCase) Then Return item
        Next
        Return Nothing

    End Function
    ''' <summary>
    ''' Builds a new collection holding the same topic objects, not copies, whose keywords contain
    ''' keyword; matching is case-insensitive through HelpKeywordCollection.Contains, and no match
    ''' gives an empty collection.
    ''' </summary>
    Public Function FindTopics(keyword As String) As HelpTopicCollection
        Dim list As New HelpTopicCollection
        For Each item As HelpTopic In Topics
            If (item.Keywords.Contains(keyword)) Then
                list.Add(item)
            End If
        Next
        Return list
    End Function
    ''' <summary>
    ''' Each HelpTopic child of the root HelpIndex element becomes a new topic appended to Topics;
    ''' existing topics are kept, so loading twice lists each topic twice.
    ''' </summary>
    Public Sub Load()
        Dim doc As New XmlDocument
        doc.Load(Source)
        Dim nodeList As XmlNodeList = doc.SelectNodes("HelpIndex/HelpTopic")
        For Each node As XmlNode In nodeList
            With Topics.AddNew
                .Title = node.Item("Title").InnerText
                .Description = node.Item("Description").InnerText
                .Uri = node.Item("Uri").InnerText
                ' Keywords sit in one comma-separated string, the same form Save writes.
                .Keywords.ParseAdd(node.Item("Keywords").InnerText, ",")
            End With
        Next
    End Sub
    ''' <summary>
    ''' Writes the element layout Load reads, so a saved file can be loaded again; a non-empty
    ''' fileName changes only where output goes, not Source.
    ''' </summary>
    Public Sub Save(Optional fileName As String = "")
        Dim target As String = Source
        If Not String.IsNullOrEmpty(fileName) Then target = fileName
        Using writer As New XmlTextWriter(target, System.Text.Encoding.UTF8)
            writer.WriteStartDocument(True)
            writer.WriteStartElement("HelpIndex")
            For Each topic As HelpTopic In Topics
                writer.WriteStartElement("HelpTopic")
                writer.WriteElementString("Title", topic.Title)
                writer.WriteElementString("Description", topic.Description)
                writer.WriteElementString("Uri", topic.Uri)
                writer.WriteElementString("Keywords", topic.Keywords.ToString)
                writer.WriteEndElement()
            Next
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Flush()
            writer.Close()
        End Using

    End Sub
End Class
