Imports PELTENOR.DocComposer

' The old suite's programs and scripts create 023's clients through COM (ProgID = the class's full name). Here VB's
' CreateObject makes the class whose full name fits. The application is made for this run in the folder given as the
' first argument (default: a new temporary folder): Date, Time and Temp (USL 100, rule HIGH), whose last record
' breaks the rule, and a published document. With --dialogs the jobs that open dialogs are run with them.
Module Program

    ''' <summary>
    ''' Runs each COM client in turn against the application MakeApplication writes, printing every
    ''' result. The order matters: alarms are calculated before the record is moved and purged, and
    ''' the database is copied before the purge so it can be merged back. The data-entry dialog
    ''' reuses the repository and selection filled for the alarms.
    ''' </summary>
    Sub Main(args As String())
        Dim dialogs = args.Contains("--dialogs")
        ' The first argument not starting with "--" is the folder. Without one, a new folder is
        ' named with a GUID in "N" form, which is 32 hex digits with no hyphens.
        Dim dir = If(args.FirstOrDefault(Function(a) Not a.StartsWith("--")), Path.Combine(Path.GetTempPath(), "InteropHost" & Guid.NewGuid().ToString("N")))
        ' FullName makes the path absolute, so the application path passed to every client does
        ' not depend on the current directory.
        Dim app = MakeApplication(Directory.CreateDirectory(dir).FullName)
        Console.WriteLine("Application: {0}", app)

        Console.WriteLine("License server: '{0}'", CreateObject("PELTENOR.Interop.License.QWLicenseClient").AutoDiscoverLicenseServerAddress())
        Dim logging = CreateObject("PELTENOR.Interop.Logging.QWLoggingClient")
        logging.InitializeLogger("InteropHost")
        logging.LogInfo("Host opened {app}", app)

        ' Alarms, on the host's own select object and repository (filled, on the last record).
        Dim alarms = CreateObject("PELTENOR.Interop.Alarms.QWAlarmClient")
        Console.WriteLine("IsAlarmsEnabled: {0}", alarms.IsAlarmsEnabled())
        Dim selection = CreateObject("QWSelect60.QWselect")
        Dim repository = CreateObject("QwRep60.QWRepository")
        selection.Filename = app
        selection.Initialize(False)
        ' Refresh fills the repository from the application the selection was initialised on, and
        ' it is called through the _QWselect interface rather than late-bound.
        DirectCast(selection, QWSelect60._QWselect).Refresh(repository, False)
        ' Setting the record number to RecordCount selects the last record. With the two records
        ' from MakeApplication, that is the 11:00:00 row with Temp 150, above the USL of 100.
        repository.CurrentRecord = repository.RecordCount
        Dim messageId = alarms.CalculateAlarms(repository, selection, app, "", "example", "InteropHost")
        Console.WriteLine("CalculateAlarms: '{0}', IsMessageInQueue: {1}, IsAlarmsCalculationStarted: {2}", messageId, alarms.IsMessageInQueue(messageId), alarms.IsAlarmsCalculationStarted(app, ""))
        Dim active = alarms.GetActiveAlarms(app, "")
        For Each alarm In active
            Console.WriteLine("Active alarm: V{0} {1} value {2} at {3}", alarm.VariableNo, alarm.RuleName, alarm.LastValue, alarm.LogsheetRecordKey)
        Next
        ' The alarm database sits beside the application file, so Plant.QWT gives Plant.QWSDB.
        Dim database = Path.ChangeExtension(app, ".QWSDB")
        Dim dbWatcher = CreateObject("PELTENOR.Interop.FileWatcher.QWAlarmDatabaseWatcher")
        dbWatcher.DatabaseFileName = database
        dbWatcher.RefreshIntervalSeconds = 1
        dbWatcher.StartWatcher()
        ' Waiting longer than the 1 s refresh interval lets the watcher start before the
        ' acknowledgement and comment below write to the database; Poll then looks for that
        ' change.
        Thread.Sleep(1500)
        ' Only the first active alarm is acknowledged and commented, and only if there is one.
        If active.Length > 0 Then
            Console.WriteLine("Acknowledge2: {0}", alarms.Acknowledge2(app, active(0).AlarmTriggerId, "ann", "ann", "sensor checked"))
            Console.WriteLine("Comment: {0}", alarms.Comment(app, active(0).AlarmTriggerId, "bob", "sensor replaced"))
        End If
        Console.WriteLine("Alarm database watcher changed: {0}", Poll(dbWatcher))
        dbWatcher.Close()
        ' 3 picks Temp, the third field defined in MakeApplication, as the data-entry config does
        ' below.
        For Each entry In alarms.GetVariableAlarmHistory(app, "", 3)
            Console.WriteLine("History: {0} '{1}' by {2}", entry.ActionType, entry.ActionValue, entry.CreatedBy)
        Next
        Console.WriteLine("GetActiveAlarmsCount: {0}, GetRequiredAcknowledgmentCount: {1}", alarms.GetActiveAlarmsCount(app, ""), alarms.GetRequiredAcknowledgmentCount(app, ""))
        alarms.StartWorkerProcess()

        ' Notifications: queued for the agent.
        Dim notifications = CreateObject("PELTENOR.Interop.Notifications.QWNotificationClient")
        Console.WriteLine("HasAnyNotificationEnabled: {0}", notifications.HasAnyNotificationEnabled())
        Dim mailId = notifications.SendEmailNotification("ann@example.com", "Alarm on Temp", "Temp is above 100.", "")
        Console.WriteLine("SendEmailNotification: {0}, IsMessageInQueue: {1}", mailId, notifications.IsMessageInQueue(mailId))
        Console.WriteLine("SendRulesViolationNotification: {0}", notifications.SendRulesViolationNotification(CreateObject("PELTENOR.Interop.Notifications.QWNotificationRulesViolation")))

        ' The application: options, open tasks, a log-sheet entry moved and then purged (its alarm goes with it).
        Dim application = CreateObject("PELTENOR.Interop.Applications.QWApplicationClient")
        Console.WriteLine("IsCellModeEnabled: {0}, GetRecordIdentifierVariable: {1}", application.IsCellModeEnabled(app), application.GetRecordIdentifierVariable(app))
        Console.WriteLine("RunOpenApplicationTasks: '{0}'", application.RunOpenApplicationTasks(app, "", "", ""))
        ' Moves the entry keyed 11:00:00 to 11:30:00. The purge below uses that new key, so the
        ' two calls cannot swap.
        Console.WriteLine("RecordLogSheetEntryChange: '{0}'", application.RecordLogSheetEntryChange(app, "2024-01-01 11:00:00", "E", "ann", "", "", """2024-01-01"",""11:30:00"""))
        Dim beforePurge = Path.Combine(dir, "BeforePurge.QWSDB")
        ' The copy keeps the record and its alarm as they were before the purge, so the count
        ' printed after MergeDatabases can be compared with the one printed after the purge.
        File.Copy(database, beforePurge)
        Console.WriteLine("PurgeLogSheetRecord: '{0}', active alarms now: {1}", application.PurgeLogSheetRecord(app, "2024-01-01 11:30:00", "ann", "", ""), alarms.GetActiveAlarmsCount(app, ""))

        ' Backup, archive, and the copy taken before the purge merged back.
        Dim backup = CreateObject("PELTENOR.Interop.Maintenance.QWApplicationBackupClient")
        Console.WriteLine("BackupApplication: '{0}', Archive: '{1}'", backup.BackupApplication(app), backup.Archive(app, "MONTHLY"))
        Console.WriteLine("Archives: {0}", String.Join(", ", Directory.GetFiles(Path.Combine(dir, "QWArchive")).Select(AddressOf Path.GetFileName)))
        Console.WriteLine("MergeDatabases: '{0}', active alarms now: {1}", backup.MergeDatabases(database, beforePurge), alarms.GetActiveAlarmsCount(app, ""))

        ' Documents.
        Dim composer = CreateObject("PELTENOR.Interop.DocComposer.QWDocComposerClient")
        ' Report, published by MakeApplication, is the document expected in this list.
        Console.WriteLine("GetDocuments: {0}", String.Join(", ", CType(composer.GetDocuments(app), String())))
        Dim output = Path.Combine(dir, "Report.docx")
        ' Without --dialogs the document name and output path are given; with it, both are empty
        ' strings.
        If dialogs Then composer.RunDocument(app, "", "") Else composer.RunDocument(app, "Report", output)
        Console.WriteLine("RunDocument: {0}", String.Join(", ", Directory.GetFiles(dir, "Report*.docx").Select(AddressOf Path.GetFileName)))

        ' A file watcher on the application's data file.
        Dim watcher = CreateObject("PELTENOR.Interop.FileWatcher.QWFileWatcher")
        watcher.FileName = Path.ChangeExtension(app, ".QWD")
        watcher.RefreshIntervalSeconds = 1
        watcher.StartWatcher()
        Thread.Sleep(1500)
        ' Appends a third record in the same tab-separated layout MakeApplication uses: key, date,
        ' time and Temp 60, which is under the limit.
        File.AppendAllText(watcher.FileName, "2024-01-01 12:00:00" & vbTab & "2024-01-01" & vbTab & "12:00:00" & vbTab & "60" & vbLf)
        ' Poll consumes the flag; the second ConsumeChanged, made right after, shows what it reads
        ' once consumed.
        Console.WriteLine("File watcher changed: {0}, then: {1}", Poll(watcher), watcher.ConsumeChanged())
        watcher.Close()

        ' 004's data-entry dialog on Temp of the last record.
        If dialogs Then
            Dim config = CreateObject("PELTENOR.Interop.DataEntry.QWSingleVariableDataEntryDialogConfig")
            config.VariableIndex = 3
            Dim result = CreateObject("PELTENOR.Interop.DataEntry.QWSingleVariableDataEntryDialog").ShowDialog(config, repository, selection)
            Console.WriteLine("Data entry: cancelled {0}, value '{1}', error '{2}'", result.Cancelled, result.VariableValue, result.ErrorMessage)
        End If
        logging.LogInfo("Host done")
    End Sub

    ''' <summary>What a page does on its timer: asks for the flag until it is set (at most 5 s).</summary>
    Private Function Poll(watcher As Object) As Boolean
        ' 50 tries 100 ms apart bound the wait at about 5 s, and the first True ends it early.
        For i = 1 To 50
            If watcher.ConsumeChanged() Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes the engine configuration, the application, its data and a published document into
    ''' dir, and returns the application file's path.
    ''' </summary>
    Private Function MakeApplication(dir As String) As String
        ' The old engine's configuration (the stand-ins read QW_CONFIG_DIR): its rules file.
        Environment.SetEnvironmentVariable("QW_CONFIG_DIR", dir)
        Directory.CreateDirectory(Path.Combine(dir, "QW6"))
        ' QW6SHARED.IQW points its RULESFILE at the rules file written next.
        File.WriteAllText(Path.Combine(dir, "QW6", "QW6SHARED.IQW"), "[SYSTEM]" & vbLf & "RULESFILE=" & Path.Combine(dir, "QWRULES.IQW") & vbLf)
        File.WriteAllText(Path.Combine(dir, "QWRULES.IQW"), "[RULE]" & vbLf & "CODE=HIGH" & vbLf & "COND=>" & vbLf & "MIN=1" & vbLf & "MAX=1" & vbLf & "ZONE=USL" & vbLf)
        Dim app = Path.Combine(dir, "Plant.QWT")
        ' Plant's [RULES] section names HIGH, and Temp's USL entry sets the limit of 100 that the
        ' second record breaks.
        File.WriteAllText(app, "[GENERAL]" & vbLf & "TITLE=Plant" & vbLf & "[RULES]" & vbLf & "RULE=HIGH" & vbLf &
            "[FIELD]" & vbLf & "NAME=Date" & vbLf & "TYPE=D" & vbLf & "RAWFIELD=1" & vbLf & "[FIELD]" & vbLf & "NAME=Time" & vbLf & "TYPE=T" & vbLf & "RAWFIELD=2" & vbLf &
            "[FIELD]" & vbLf & "NAME=Temp" & vbLf & "TYPE=N" & vbLf & "DECIMALS=1" & vbLf & "RAWFIELD=3" & vbLf & "RULES=A" & vbLf & "USL=F100" & vbLf)
        ' Two records, one per line. The first column is the key later used by
        ' RecordLogSheetEntryChange; Temp 50 stays under the limit and 150 goes over.
        File.WriteAllText(Path.ChangeExtension(app, ".QWD"), "2024-01-01 10:00:00" & vbTab & "2024-01-01" & vbTab & "10:00:00" & vbTab & "50" & vbLf &
            "2024-01-01 11:00:00" & vbTab & "2024-01-01" & vbTab & "11:00:00" & vbTab & "150" & vbLf)
        Dim document As New QWDocument With {.Name = "Report", .ApplicationFileName = app, .DocumentType = QWDocumentTypes.New}
        document.AddBodyElement(New QWTextElement With {.Name = "Intro", .Text = "<<SYSTEM[QWTITLE]>>: last Temp <<VALUE[Temp]>>"})
        Dim published = New QWDocumentRepository(app).PublishDocument(document)
        ' A failed publish is only printed; the application path is still returned and Main
        ' carries on.
        If Not published.Success Then Console.WriteLine("PublishDocument: {0}", published.Message)
        Return app
    End Function

End Module
