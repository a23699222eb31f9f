Imports Lorvilor.QualityWindow.SecurityDomain
Imports Lorvilor.QualityWindow.SecurityModels

' The old suite's programs create these classes through COM. Here VB's CreateObject makes the class whose
' full name fits the ProgID. Output goes to the folder given as the first argument (default: the current one).
Module Program

    Sub Main(args As String())
        Dim outDir = If(args.Length > 0, args(0), Environment.CurrentDirectory)
        Directory.CreateDirectory(outDir)

        ' 015: a control chart and a histogram of the values held here.
        Dim values = {10.0, 10.4, 9.8, 10.1, 12.5, 9.9, 10.2}
        Dim variable = CreateObject("QW6Controls.ChartVariable")
        variable.DisplayName = "Diameter"
        variable.Average = Double.NaN
        For Each band In {("UCL", 11.0), ("LCL", 9.0)}
            Dim limit = CreateObject("QW6Controls.ChartColorBand")
            limit.Value = band.Item2
            limit.Visible = True
            limit.Label = band.Item1
            If band.Item1 = "UCL" Then variable.UCL = limit Else variable.LCL = limit
        Next
        For Each value In values
            Dim point = CreateObject("QW6Controls.ChartDataPoint")
            point.Value = value
            point.FormattedValue = CStr(value)
            variable.SetDataPoint(point)
        Next
        For Each progId In {"QW6Controls.ControlChart", "QW6Controls.HistogramChart"}
            Dim gfx = CreateObject("QW6Controls.GraphicsWrapper")
            gfx.InitalizeBitmap(400, 300)
            Dim chart = CreateObject(progId)
            chart.DataVariable = variable
            chart.Width = 400
            chart.Height = 300
            chart.Draw(gfx)
            Dim file = Path.Combine(outDir, progId.Substring(progId.IndexOf("."c) + 1) & ".png")
            Using stream = IO.File.Create(file)
                chart.SavePng(stream)
            End Using
            Console.WriteLine("{0}: drew {1} points to {2}", progId, values.Length, file)
        Next

        ' 001: a user made for this example, authenticated with the right and a wrong password.
        Using service As New SecurityDataService()
            If Not service.UserExists("comhost") Then
                Dim salt = service.GetPasswordSalt()
                service.InsertUser(New UserModel With {.UserName = "comhost", .PasswordSalt = salt, .Password = service.GetPasswordHash("secret", salt)})
            End If
        End Using
        Dim authenticator = CreateObject("Lorvilor.QualityWindow.Security.BasicSecurityAuthenticator")
        For Each password In {"secret", "wrong"}
            Dim ok As Boolean = authenticator.AuthenticateUser("comhost", password)
            Console.WriteLine("AuthenticateUser(comhost, {0}): {1}, LastError {2}", password, ok, authenticator.LastError)
        Next

        ' 002: a help index saved, loaded again and searched.
        Dim index = CreateObject("DalveDex.HelpIndex")
        index.Source = Path.Combine(outDir, "help.xml")
        With index.Topics.AddNew()
            .Title = "Control charts"
            .Description = "Drawing control charts"
            .Uri = "charts.html"
            .Keywords.ParseAdd("chart,limits", ",")
        End With
        index.Save()
        Dim loaded = CreateObject("DalveDex.HelpIndex")
        loaded.Source = index.Source
        loaded.Load()
        Dim topic = loaded.FindTopic("Control charts")
        Console.WriteLine("FindTopic(Control charts): {0}", If(topic Is Nothing, "(none)", topic.Uri))
        Console.WriteLine("FindTopics(limits): {0} topic(s)", loaded.FindTopics("limits").Count)
    End Sub

End Module
