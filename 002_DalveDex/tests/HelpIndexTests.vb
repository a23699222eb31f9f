Imports System.IO

''' <summary>
''' Saves a three-topic index to a temp file, loads it into a new index, and checks lookups: "rules"
''' finds the Rules topic, "ALARM" matches the two topics with that keyword, and "printer" finds
''' nothing.
''' </summary>
Public Class HelpIndexTests

    <Fact>
    Public Sub SavedIndexLoadsBackAndFindsTopicsByKeyword()
        Dim xml As String = Path.GetTempFileName()
        Dim index As New HelpIndex With {.Source = xml}
        For Each t In {"Charts|chart,graph", "Rules|rule,alarm", "Alarms|alarm"}
            With index.Topics.AddNew
                .Title = t.Split("|")(0)
                .Description = "About " & .Title
                .Uri = "help/" & .Title & ".htm"
                ' The keyword text is split at commas, so "rule,alarm" gives two keywords.
                .Keywords.ParseAdd(t.Split("|")(1), ",")
            End With
        Next
        index.Save()

        Dim loaded As New HelpIndex With {.Source = xml}
        loaded.Load()
        File.Delete(xml)

        Assert.Equal(3, loaded.Topics.Count)
        Assert.Equal("help/Rules.htm", loaded.FindTopic("rules").Uri)
        Assert.Equal(2, loaded.FindTopics("ALARM").Count)
        Assert.Equal(0, loaded.FindTopics("printer").Count)
        Assert.Null(loaded.FindTopic("Printer"))
    End Sub

End Class
