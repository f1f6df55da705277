Imports FenreNix
Imports JalnoNix
Imports PdfSharp.Pdf.IO

''' <summary>
''' Each test puts its job into the database as the site does and runs one scheduler pass
''' (LookForMissedJobs, WatchDBForJobs, WatchForGroups, ScheduleHistoryCleanup) behind the licence check.
''' </summary>
Public Class SchedulerTests

    ''' <summary>
    ''' Inserts a job the way the site would, runs one pass, then checks the history row, the PDF,
    ''' one mail per recipient, the log and the rescheduling. Each check depends on NewJob making
    ''' the job due in the very minute RunPass starts.
    ''' </summary>
    <Fact>
    Public Sub DueJobIsExportedMailedToEachAddressAndRecorded()
        ' The recipients are one SendMailTo string holding two addresses separated by a semicolon.
        ' The loop below expects each address to get its own mail carrying the same PDF.
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(NewJob(AddReport("SchedulerDue", OrdersReport), "Due job", "due.reader@example.com;due.boss@example.com"))

        RunPass()

        ' Single throws unless the pass wrote exactly one history row for the job, so both a
        ' double run and no run fail here.
        Dim history As ScheduleHistory = ScheduleHistory.GetScheduleHistoryByJobID(jobID).Single()
        Assert.Equal("Success", history.Status)
        ' The history row's FileName is a bare name; the file itself lies in OutputFolder.
        Dim pdf As String = Path.Combine(OutputFolder, history.FileName)
        ' Opening in import mode parses the whole file, so a page count above zero shows the
        ' export is a real PDF and not just a file with the right name.
        Assert.True(PdfReader.Open(pdf, PdfDocumentOpenMode.Import).PageCount > 0)
        For Each address As String In {"due.reader@example.com", "due.boss@example.com"}
            ' Pickup-folder mails wrap the base64 attachment over CRLF-broken lines, so the line
            ' breaks are removed before searching for the file's full encoding. MailsTo only sees
            ' .eml files written since the run began that mention the address.
            Assert.Contains(Convert.ToBase64String(File.ReadAllBytes(pdf)), MailsTo(address).Single().Replace(vbCrLf, ""))
        Next
        Assert.Contains(ScheduleLog.GetScheduleLogByJobID(jobID), Function(l) l.Status = "Complete")
        ' The pass must move NextRunDate past now; left in the current minute, the job would be
        ' picked up again by the next pass.
        Assert.True(ScheduleJob.GetScheduleJobByID(jobID).NextRunDate > Date.Now)
    End Sub

    <Fact>
    Public Sub JobWithABlankMailFromIsMailedFromTheConfiguredSender()
        Dim job As ScheduleJob = NewJob(AddReport("SchedulerNoFrom", OrdersReport), "No sender job", "nofrom.reader@example.com")
        ' An empty string, not Nothing, is the blank case tested here. The assertion then expects
        ' the sender configured for the scheduler to appear in the mail text.
        job.MailFrom = ""
        ScheduleJob.InsertScheduleJob(job)

        RunPass()

        Assert.Contains("scheduler@localhost", MailsTo("nofrom.reader@example.com").Single())
    End Sub

    ''' <summary>
    ''' This job's due minute has already passed, three minutes before this minute. The pass's
    ''' LookForMissedJobs step is expected to queue it and log the note asserted below, and the
    ''' later WatchDBForJobs step is expected to run it.
    ''' </summary>
    <Fact>
    Public Sub MissedJobIsQueuedAndRun()
        Dim job As ScheduleJob = NewJob(AddReport("SchedulerMissed", OrdersReport), "Missed job", "")
        job.NextRunDate = ThisMinute().AddMinutes(-3)
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)

        RunPass()

        Assert.Equal("Success", ScheduleHistory.GetScheduleHistoryByJobID(jobID).Single().Status)
        ' The note must match this text exactly.
        Assert.Contains(ScheduleLog.GetScheduleLogByJobID(jobID), Function(l) l.Notes = "Added missed job to the queue")
    End Sub

    <Fact>
    Public Sub OnDemandRequestFromTheSiteIsRun()
        Dim job As ScheduleJob = NewJob(AddReport("SchedulerOnDemand", OrdersReport), "On demand", "")
        ' A day ahead, so the schedule alone would not run the job in this pass; only the queue
        ' row inserted next can.
        job.NextRunDate = ThisMinute().AddDays(1)
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)
        ' A queue row as the site writes it for a run on request: a fresh GUID string as its ID,
        ' the output type text, and the status text the pass looks for.
        ScheduleHistory.InsertScheduleHistoryQueue(Guid.NewGuid.ToString, jobID, "pdf", "QueuedOnDemand", Date.Now.AddMinutes(1))

        RunPass()

        ' Single also fails if the request ran and the schedule ran the job as well.
        Assert.Equal("Success", ScheduleHistory.GetScheduleHistoryByJobID(jobID).Single().Status)
    End Sub

    ''' <summary>
    ''' An alert job makes one export per alert detail, filtered by comparing AlertTableColumn with
    ''' the detail's value using its operator. Each export is mailed to that detail's address.
    ''' </summary>
    <Fact>
    Public Sub AlertJobMakesOneExportPerAlertDetail()
        Dim job As ScheduleJob = NewJob(AddReport("SchedulerAlert", OrdersReport), "Alert job", "")
        job.IsAlertReport = True
        job.AlertTableColumn = "{Orders.Region}"
        job.OutputTypeID = 4
        job.IsEmailReport = True
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)
        ' The [AlertSelectionValue] token takes each detail's value, so the detail North gives the
        ' file "Alert North" plus the extension; the files read below end in .csv.
        ScheduleOption.InsertScheduleOption(jobID, "OutputFileName", "Alert [AlertSelectionValue]")
        ' Each detail holds the job ID, the value to match, the address and the operator "=".
        SiteProvider.GeneralData.InsertAlertDetail(New AlertDetails(0, jobID, "North", "north@example.com", "="))
        SiteProvider.GeneralData.InsertAlertDetail(New AlertDetails(0, jobID, "South", "south@example.com", "="))

        RunPass()

        Dim histories As List(Of ScheduleHistory) = ScheduleHistory.GetScheduleHistoryByJobID(jobID)
        ' Two details, two history rows.
        Assert.Equal(2, histories.Count)
        Assert.All(histories, Sub(h) Assert.Equal("Success", h.Status))
        Dim north As String = File.ReadAllText(Path.Combine(OutputFolder, "Alert North.csv"))
        Assert.Contains("North", north)
        ' North's file holds no South row, which shows the filter was applied for each detail
        ' rather than once for the whole report.
        Assert.DoesNotContain("South", north)
        Assert.Contains("South", File.ReadAllText(Path.Combine(OutputFolder, "Alert South.csv")))
        Assert.Single(MailsTo("north@example.com"))
    End Sub

    ''' <summary>
    ''' Here the report's Region parameter comes from the rows of an external query. Each row gives
    ''' one export, with Parameter1 set from its Region column, mailed to the address in its Email
    ''' column.
    ''' </summary>
    <Fact>
    Public Sub ExternalParametersFromADsnMakeOneExportPerRowMailedToTheRowsAddress()
        ' The external query's SQLite database through unixODBC, its DSN in the odbc.ini that ODBCINI names (tests/run.sh).
        Dim database As String = Path.Combine(BasePath, "SchedulerReaders.sqlite")
        Using connection As New Odbc.OdbcConnection("Driver=SQLite3;Database=" & database)
            connection.Open()
            ' Call lets a method run straight on a New expression, which Visual Basic does not
            ' accept as a statement on its own.
            Call New Odbc.OdbcCommand("CREATE TABLE Readers (Region TEXT, Email TEXT)", connection).ExecuteNonQuery()
            For Each region As String In {"North", "South"}
                Dim insert As New Odbc.OdbcCommand("INSERT INTO Readers VALUES (?, ?)", connection)
                insert.Parameters.AddWithValue("Region", region)
                ' The address is the lower-cased region plus a fixed suffix, so the North row's
                ' address is the one the last assertions look up.
                insert.Parameters.AddWithValue("Email", region.ToLower & ".dsn@example.com")
                insert.ExecuteNonQuery()
            Next
        End Using
        ' Rewrites the odbc.ini that ODBCINI names so it holds only this DSN section, with LF line
        ' ends. The DSN name matches the name the connection below is inserted with.
        File.WriteAllText(Environment.GetEnvironmentVariable("ODBCINI"), "[SchedulerReaders]" & vbLf & "Driver=SQLite3" & vbLf & "Database=" & database & vbLf)
        ' "<table" occurs once in OrdersReport ("</table>" does not contain it), so the selection
        ' formula and the Region parameter go just before the table. The formula keeps only rows
        ' whose Region equals the parameter.
        Dim report As String = OrdersReport.Replace("<table", "<selection>{Orders.Region} = {?Region}</selection><parameter name=""Region""/><table")
        Dim job As ScheduleJob = NewJob(AddReport("SchedulerExternal", report), "External", "job.reader@example.com")
        job.OutputTypeID = 4
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)
        Dim connectionID As Integer = DataConnection.InsertDatabaseConnection("SchedulerReaders", "", "", "", "DSN", "PickList", "", False, "", "")
        ScheduleOption.InsertScheduleOption(jobID, "ExternalParamEnabled", "True")
        ' These options tie the job to the DSN connection, the query, the column feeding parameter
        ' one, the address column, and a file name carrying each row's region.
        ScheduleOption.InsertScheduleOption(jobID, "ExternalParamConnectionID", connectionID.ToString)
        ScheduleOption.InsertScheduleOption(jobID, "ExternalParamSQL", "SELECT Region, Email FROM Readers")
        ScheduleOption.InsertScheduleOption(jobID, "ExternalParam1", "Region")
        ScheduleOption.InsertScheduleOption(jobID, "ExternalParamEmail", "Email")
        ScheduleOption.InsertScheduleOption(jobID, "OutputFileName", "External [Parameter1]")

        RunPass()

        ' Two query rows, two runs.
        Assert.Equal(2, ScheduleHistory.GetScheduleHistoryByJobID(jobID).Count)
        Dim north As String = File.ReadAllText(Path.Combine(OutputFolder, "External North.csv"))
        Assert.Contains("North", north)
        Assert.DoesNotContain("South", north)
        Assert.Contains("South", File.ReadAllText(Path.Combine(OutputFolder, "External South.csv")))
        ' Each row's own address gets exactly one mail.
        Assert.Single(MailsTo("north.dsn@example.com"))
        Assert.Single(MailsTo("south.dsn@example.com"))
    End Sub

    ''' <summary>
    ''' With row security on and UseEachUserInRole set, the job runs once for each member of the
    ''' role, and each run is narrowed by that member's row-security rule.
    ''' </summary>
    <Fact>
    Public Sub EachUserInRoleGetsOnlyTheRowsTheirRowSecurityAllows()
        Dim reportID As Integer = AddReport("SchedulerRowSecurity", OrdersReport)
        ' The logins North and South equal the Region values. Their addresses are the lower-cased
        ' login with the ".user" suffix that AddRoleWithUsers adds.
        Dim roleID As Integer = AddRoleWithUsers("Regions", "North", "South")
        ' The rule's value @USERID is expected to take each member's login in turn, so the user
        ' North sees only Region = North. The rule applies only in the report's own folder.
        RowSecurity.InsertRowSecurity(New RowSecurity With {.RoleID = roleID, .FolderID = Document.GetDocumentByID(reportID).FolderID, .Table = "Orders", .Column = "Region", .RowOperator = "=", .Value = "@USERID"})
        Dim job As ScheduleJob = NewJob(reportID, "Each user", "")
        job.OutputTypeID = 4
        job.RoleID = roleID
        job.UseEachUserInRole = True
        job.UseRoleForEmail = True
        job.IsEmailReport = True
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)

        ' The pass runs with the UseRowSecurity constant on; RunPassWithRowSecurity turns it off
        ' again even if the pass throws.
        RunPassWithRowSecurity()

        ' One output per history row, read back through its file name.
        Dim outputs As List(Of String) = ScheduleHistory.GetScheduleHistoryByJobID(jobID).Select(Function(h) File.ReadAllText(Path.Combine(OutputFolder, h.FileName))).ToList()
        Assert.Equal(2, outputs.Count)
        ' Each predicate must match exactly one output, so the two runs split the regions between
        ' them and neither output holds both.
        Assert.Single(outputs, Function(t) t.Contains("North") AndAlso Not t.Contains("South"))
        Assert.Single(outputs, Function(t) t.Contains("South") AndAlso Not t.Contains("North"))
        Assert.Single(MailsTo("south.user@example.com"))
    End Sub

    ''' <summary>
    ''' With EmailOneAtATime off, the role's members get a single shared mail, so no single member's
    ''' address may be put into an unsubscribe line.
    ''' </summary>
    <Fact>
    Public Sub RoleMailedAsOneGroupCarriesNoMembersUnsubscribeAddress()
        Dim roleID As Integer = AddRoleWithUsers("Group readers", "GroupA", "GroupB")
        Dim job As ScheduleJob = NewJob(AddReport("SchedulerGroupMail", OrdersReport), "Group mail", "")
        job.RoleID = roleID
        job.UseRoleForEmail = True
        job.IsEmailReport = True
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)
        ScheduleOption.InsertScheduleOption(jobID, "EmailOneAtATime", "no")
        ScheduleOption.InsertScheduleOption(jobID, "UnsubscribeFlag", "true")
        ' The <EmailAddress> placeholder would name the recipient; the body check below shows that
        ' no unsubscribe text was added at all.
        ScheduleOption.InsertScheduleOption(jobID, "UnsubscribeText", "Unsubscribe <EmailAddress>")

        RunPass()

        ' The mail found by one member's address also names the other member, so both were sent
        ' the one mail.
        Dim mail As String = MailsTo("groupa.user@example.com").Single()
        Assert.Contains("groupb.user@example.com", mail)
        ' The body is the first base64 part: the text after the first "base64" header and its
        ' blank line, up to the next blank line.
        Dim body As String = mail.Split({"base64" & vbCrLf & vbCrLf}, StringSplitOptions.None)(1).Split({vbCrLf & vbCrLf}, StringSplitOptions.None)(0)
        ' After decoding and dropping any leading byte-order mark, the body must equal the job's
        ' MailBody from NewJob exactly, with nothing appended.
        Assert.Equal("Attached.", Text.Encoding.UTF8.GetString(Convert.FromBase64String(body.Replace(vbCrLf, ""))).TrimStart(ChrW(&HFEFF)))
    End Sub

    <Fact>
    Public Sub EachUserWithAnApostropheInTheLoginGetsOnlyTheirRows()
        ' Every South in the report data becomes a value containing an apostrophe, and that value
        ' is also the only member's login below. The rule therefore compares against text that has
        ' a quote in it.
        Dim reportID As Integer = AddReport("SchedulerRowSecurityQuote", OrdersReport.Replace("South", "O'Neil"))
        Dim roleID As Integer = AddRoleWithUsers("Regions quote", "O'Neil")
        RowSecurity.InsertRowSecurity(New RowSecurity With {.RoleID = roleID, .FolderID = Document.GetDocumentByID(reportID).FolderID, .Table = "Orders", .Column = "Region", .RowOperator = "=", .Value = "@USERID"})
        Dim job As ScheduleJob = NewJob(reportID, "Each user quote", "")
        job.OutputTypeID = 4
        job.RoleID = roleID
        job.UseEachUserInRole = True
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)

        RunPassWithRowSecurity()

        ' Single holds because there is one member and so one run. The output must hold the
        ' apostrophe rows and none of North's.
        Dim output As String = File.ReadAllText(Path.Combine(OutputFolder, ScheduleHistory.GetScheduleHistoryByJobID(jobID).Single().FileName))
        Assert.Contains("O'Neil", output)
        Assert.DoesNotContain("North", output)
    End Sub

    <Fact>
    Public Sub OutputFileNameTokensExpand()
        ' A string parameter named Region gives [Parameter1] a value to expand.
        Dim report As String = OrdersReport.Replace("<table", "<parameter name=""Region"" type=""string""/><table")
        Dim job As ScheduleJob = NewJob(AddReport("SchedulerTokens", report), "Tokens", "")
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)
        ' Three tokens: the job ID, the run date in the given format, and parameter one's stored
        ' value.
        ScheduleOption.InsertScheduleOption(jobID, "OutputFileName", "Orders [JobID] [Date:yyyy-MM-dd] [Parameter1]")
        ScheduleParameter.InsertScheduleParameter(jobID, "Region", "North", True, False)

        RunPass()

        ' The extension comes from NewJob's default output type. For job 12 the name is "Orders 12
        ' ", then the date as yyyy-MM-dd, then " North.pdf".
        Dim expected As String = String.Format("Orders {0} {1:yyyy-MM-dd} North.pdf", jobID, Date.Now)
        Assert.Equal(expected, ScheduleHistory.GetScheduleHistoryByJobID(jobID).Single().FileName)
        Assert.True(File.Exists(Path.Combine(OutputFolder, expected)))
    End Sub

    <Fact>
    Public Sub SubjectWithRangeParameterTokenIsMailed()
        ' Amount is declared as a single range parameter, not a list.
        Dim report As String = OrdersReport.Replace("<table", "<parameter name=""Amount"" type=""number"" kind=""range"" multiple=""false""/><table")
        Dim job As ScheduleJob = NewJob(AddReport("SchedulerRange", report), "Range", "range.reader@example.com")
        job.MailSubject = "Orders [Parameter1] [JobID]"
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)
        ' Two values are stored under the one Amount parameter.
        ScheduleParameter.InsertScheduleParameter(jobID, "Amount", "1", True, False)
        ScheduleParameter.InsertScheduleParameter(jobID, "Amount", "15", True, False)

        RunPass()

        ' There are two spaces after "Orders": the test expects [Parameter1] of a range parameter
        ' to expand to empty text in the subject, while [JobID] still expands.
        Assert.Contains("Subject: Orders  " & jobID, MailsTo("range.reader@example.com").Single())
    End Sub

    ''' <summary>
    ''' An unmanaged job writes to the path in its own OutputFileName and prints to its printer. The
    ''' second job covers a document that is not a Crystal report and is mailed as it is.
    ''' </summary>
    <Fact>
    Public Sub UnmanagedCopyPrintAndNonCrystalDocumentAreDelivered()
        Dim target As String = Path.Combine(BasePath, "Unmanaged")
        Directory.CreateDirectory(target)
        Dim job As ScheduleJob = NewJob(AddReport("SchedulerUnmanaged", OrdersReport), "Unmanaged", "")
        job.IsUnmanagedReport = True
        ' The full target path sits on the job itself, and the token is written [DATE:yyyy] in
        ' upper case; the assertion expects the current year in its place.
        job.OutputFileName = Path.Combine(target, "Orders [DATE:yyyy].pdf")
        ' A unique printer name gives a unique print file, so text left by an earlier run cannot
        ' satisfy the check.
        job.PrinterName = "Printer " & Guid.NewGuid.ToString("N")
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)
        ' The file text "a,b" with type Excel makes a document the scheduler must send without
        ' running it as a report.
        Dim sheetID As Integer = AddReport("SchedulerSheet", "a,b", "Sheet.xls", "Excel")
        Dim sheetJobID As Integer = ScheduleJob.InsertScheduleJob(NewJob(sheetID, "Sheet", "sheet.reader@example.com"))

        RunPass()

        Assert.True(File.Exists(Path.Combine(target, "Orders " & Date.Now.Year & ".pdf")))
        ' The printed output lands as a text file named after the printer in the temp folder, and
        ' it is deleted after the check.
        Dim printed As String = Path.Combine(Path.GetTempPath(), job.PrinterName & ".txt")
        Assert.Contains("North", File.ReadAllText(printed))
        File.Delete(printed)
        Assert.Equal("Success", ScheduleHistory.GetScheduleHistoryByJobID(sheetJobID).Single().Status)
        Assert.Single(MailsTo("sheet.reader@example.com"))
    End Sub

    ''' <summary>
    ''' A group runs its member jobs, merges their PDFs into one file whose page count is the sum of
    ''' theirs, and mails that file.
    ''' </summary>
    <Fact>
    Public Sub GroupMergesItsJobsPdfsIntoOneAndMailsIt()
        ' The group's start minute is read from the clock below; waiting out a minute's end keeps
        ' that minute the one the pass runs in.
        AwayFromMinuteEnd()
        Dim reportID As Integer = AddReport("SchedulerGroup", OrdersReport)
        Dim jobIDs As New List(Of Integer)
        For i As Integer = 1 To 2
            Dim job As ScheduleJob = NewJob(reportID, "Group part " & i, "")
            ' Inactive, so the jobs run only as members of the group; Single below expects one
            ' history row for each.
            job.Active = False
            jobIDs.Add(ScheduleJob.InsertScheduleJob(job))
        Next
        ' An hourly group starting today at the current minute, marked to merge and mailed to one
        ' address.
        Dim groupID As Integer = ScheduleGroup.InsertScheduleGroup(0, "Merged", 0, ScheduleJob.Frequency.Hourly, Date.Today, Nothing,
            1, Date.Now.Minute, "AM", 0, 0, 0, 0, Nothing, True, "group.reader@example.com", "reports@localhost", "Group", "Merged.", "", True, False)
        For Each jobID As Integer In jobIDs
            ScheduleGroupJob.InsertScheduleGroupJob(groupID, jobID)
        Next

        Try
            RunPass()
        Finally
            ' The group is deleted even if the pass throws, so passes in other tests do not run it
            ' again.
            ScheduleGroup.DeleteScheduleGroupByID(groupID)
        End Try

        Dim parts As Integer = jobIDs.Sum(Function(id) PdfReader.Open(Path.Combine(OutputFolder, ScheduleHistory.GetScheduleHistoryByJobID(id).Single().FileName), PdfDocumentOpenMode.Import).PageCount)
        ' Exactly one merged file named after the group may exist in OutputFolder.
        Dim merged As String = Directory.GetFiles(OutputFolder, "Merged_*.pdf").Single()
        Assert.Equal(parts, PdfReader.Open(merged, PdfDocumentOpenMode.Import).PageCount)
        ' The mail names the merged file.
        Assert.Contains(Path.GetFileName(merged), MailsTo("group.reader@example.com").Single())
    End Sub

    <Fact>
    Public Sub CleanupDeletesHistoryRowsPastTheKeptCount()
        Dim job As ScheduleJob = NewJob(AddReport("SchedulerCleanup", OrdersReport), "Cleanup", "")
        ' A day ahead, so the job itself does not run and add a fifth history row.
        job.NextRunDate = ThisMinute().AddDays(1)
        job.HistoryType = "items"
        ' Rows are kept by count, so the two newest rows stay.
        job.HistoryDuration = 2
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)
        Dim ids As New List(Of String)
        ' Row i is dated i days back, so ids lists the rows newest first.
        For i As Integer = 1 To 4
            ids.Add(Guid.NewGuid.ToString)
            ScheduleHistory.InsertScheduleHistory(ids.Last, jobID, "", "pdf", "Success", Date.Now.AddDays(-i), Date.Now.AddDays(-i), "", "", "", "", 0, False)
        Next
        ' A leftover temp file three days old, which the cleanup is expected to remove along with
        ' the rows.
        Dim oldTemp As String = Path.Combine(OutputFolder, "rstmp_old.pdf")
        File.WriteAllText(oldTemp, "")
        File.SetLastWriteTime(oldTemp, Date.Now.AddDays(-3))
        ' The cleanup time is taken from the clock next; staying clear of a minute's end keeps it
        ' the minute the pass runs in.
        AwayFromMinuteEnd()
        ' Turns the cleanup on at the current short time and returns the config's former text.
        Dim before As String = SetDorvenoConfig("CleanupUtility", "on", "CleanupUtilityTime", Date.Now.ToShortTimeString)

        Try
            RunPass()
        Finally
            ' Writes the former config back even if the pass throws.
            File.WriteAllText(Path.Combine(BasePath, "Data", "Dorveno.config"), before)
        End Try

        ' Exactly the two newest IDs remain, in the order the history lookup returns them.
        Assert.Equal(ids.Take(2), ScheduleHistory.GetScheduleHistoryByJobID(jobID).Select(Function(h) h.HistoryID))
        Assert.False(File.Exists(oldTemp))
    End Sub

    <Fact>
    Public Sub AlertValueWithAnApostropheSelectsItsRows()
        Dim job As ScheduleJob = NewJob(AddReport("SchedulerAlertQuote", OrdersReport.Replace("South", "O'Neil")), "Alert quote", "")
        job.IsAlertReport = True
        job.AlertTableColumn = "{Orders.Region}"
        job.OutputTypeID = 4
        job.IsEmailReport = True
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(job)
        ' There is no token, so the single export is written as "Alert quote" with the .csv
        ' extension read below.
        ScheduleOption.InsertScheduleOption(jobID, "OutputFileName", "Alert quote")
        ' The alert value contains an apostrophe, and the filter must still match those rows.
        SiteProvider.GeneralData.InsertAlertDetail(New AlertDetails(0, jobID, "O'Neil", "oneil@example.com", "="))
        RunPass()
        Assert.Equal("Success", ScheduleHistory.GetScheduleHistoryByJobID(jobID).Single().Status)
        Dim output As String = File.ReadAllText(Path.Combine(OutputFolder, "Alert quote.csv"))
        Assert.Contains("O'Neil", output)
        Assert.DoesNotContain("North", output)
    End Sub

    <Fact>
    Public Sub GroupDoesNotRunBeforeItsStartDate()
        ' Global picks the scheduler's own ScheduleGroup rather than the type of that name the
        ' imports bring in. This one is built in memory and never saved.
        Dim group As New Global.RSScheduler.Dorveno.Scheduler.ScheduleGroup
        group.FrequencyID = 1
        group.DaysToRun = "1,2,3,4,5,6,7"
        group.StartDate = Date.Today.AddDays(2)
        group.EndDate = Date.Today.AddYears(1)
        group.StartTimeHour = 9
        group.StartTimeMinute = 0
        group.StartTimeAmPm = "AM"
        ' Every day is allowed and the watch time equals the start time, so only the start date
        ' two days ahead can keep IsTimeToRun false.
        group.DBWatchDate = Date.Today.AddHours(9)
        Assert.False(group.IsTimeToRun)
    End Sub

    <Fact>
    Public Sub MonthlyFirstWeekdayAndQuarterlyLastDayJobsAreDueOnThoseDays()
        ' The first of next month, moved forward to its first Monday: if that month starts on a
        ' Wednesday, the loop adds five days and stops on the 6th.
        Dim firstMonday As Date = New Date(Date.Today.Year, Date.Today.Month, 1).AddMonths(1)
        Do Until firstMonday.DayOfWeek = DayOfWeek.Monday
            firstMonday = firstMonday.AddDays(1)
        Loop
        Dim monthly As New Global.RSScheduler.Dorveno.Scheduler.ScheduleJob
        monthly.FrequencyId = 5
        monthly.MonthlyTypeId = Global.RSScheduler.Dorveno.Scheduler.ScheduleJob.MonthlyType.Variable
        monthly.VariableIntervalId = Global.RSScheduler.Dorveno.Scheduler.ScheduleJob.VariableInterval.First
        monthly.VariableTargetID = Global.RSScheduler.Dorveno.Scheduler.ScheduleJob.VariableTarget.Monday
        monthly.StartDate = firstMonday
        monthly.StartTimeHour = 9
        monthly.StartTimeMinute = 0
        monthly.StartTimeAmPm = "AM"
        ' Starting on that Monday, the first run is expected that same day at 9 AM.
        Assert.Equal(firstMonday.AddHours(9), monthly.CalculateNextRunDate())

        Dim quarterly As New Global.RSScheduler.Dorveno.Scheduler.ScheduleJob
        quarterly.FrequencyId = 6
        quarterly.VariableIntervalId = Global.RSScheduler.Dorveno.Scheduler.ScheduleJob.VariableInterval.Last
        quarterly.VariableTargetID = Global.RSScheduler.Dorveno.Scheduler.ScheduleJob.VariableTarget.Day
        quarterly.StartDate = New Date(2020, 1, 1)
        quarterly.StartTimeHour = 9
        quarterly.StartTimeMinute = 0
        quarterly.StartTimeAmPm = "AM"
        ' The watch time is the last day of March at the job's start time, years after its start
        ' date. The quarterly last-day rule alone must therefore report the job as due.
        quarterly.DBWatchDate = New Date(2030, 3, 31, 9, 0, 0)
        Assert.True(quarterly.IsTimeToRun)
    End Sub

End Class
