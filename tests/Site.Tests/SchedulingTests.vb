Imports System.Text.RegularExpressions
Imports FenreNix

''' <summary>
''' The scheduling pages over HTTP with a signed-on administrator: a new schedule and
''' its checks, run now, schedule groups and the run history.
''' </summary>
Public Class SchedulingTests

    ''' <summary>The folder of these tests, made in the portal (EditFolders) so that the site's cached folder tree shows it.</summary>
    Private Shared ReadOnly FolderID As New Lazy(Of Integer)(
        Function()
            ' The folder is made once, the first time any test reads FolderID.Value, and all tests
            ' in this class share it. Lazy's default thread-safety mode runs this function only
            ' once, even when several tests reach it at the same time.
            Dim client As SiteClient = SiteClient.SignedOn()
            client.Get("/EditFolders.aspx?Mode=A")
            ' The tree check box posts "0" to pick the root as the folder's parent.
            client.Post(New Dictionary(Of String, String) From {{"txtFolderName", "SchedulingTests"}, {"RadTreeFolders$chk", "0"}, {"btnSave", "Save"}})
            ' The folder ID is read from a redirect such as "nodeValue=F42". A missing match makes
            ' CInt throw, and every test that reads FolderID.Value then fails.
            Return CInt(Regex.Match(client.Url, "nodeValue=F(\d+)").Groups(1).Value)
        End Function)

    ''' <summary>A stand-in .rpt (stubs/CrystalDecisions/RptLoader.cs) with one parameter (a date one unless given), published as a Document in that folder.</summary>
    Private Shared Function AddReport(fileName As String, Optional parameter As String = "<parameter name=""FromDate"" type=""date""/>") As Integer
        ' The document is inserted straight into the data, with only these properties set. Its
        ' stored FilePath is read back below to find where the report file belongs.
        Dim reportID As Integer = Document.InsertDocument(New Document With {
            .FolderID = FolderID.Value, .FileName = fileName, .Title = fileName, .ReportType = "Crystal Report", .Active = True})
        ' Backslashes are turned into forward slashes before writing, so the path also resolves
        ' where "/" is the only separator. The report has the given parameter, one table and one
        ' data row with Region "North".
        IO.File.WriteAllText(Document.GetDocumentByID(reportID).FilePath.Replace("\", "/"),
            "<report title=""Orders"">" & parameter & "<table name=""Orders""><field name=""Region""/></table>" &
            "<rows><row Orders.Region=""North""/></rows></report>")
        Return reportID
    End Function

    ''' <summary>An active daily PDF job of the report, saved as the site saves one.</summary>
    Private Shared Function AddJob(reportID As Integer, description As String, Optional sendMailTo As String = "") As Integer
        ' The job starts today at 9:00 AM. The run-now test expects its history to show "pdf",
        ' which matches the PDF output this job asks for.
        Return ScheduleJob.InsertScheduleJob(New ScheduleJob With {
            .JobDescription = description, .ReportID = reportID, .RoleID = 1, .FrequencyID = ScheduleJob.Frequency.Daily,
            .StartDate = Date.Today, .StartTimeHour = 9, .StartTimeMinute = 0, .StartTimeAmPm = "AM", .OutputTypeID = 2,
            .SendMailTo = sendMailTo, .MailFrom = "", .MailSubject = "", .MailBody = "", .Active = True, .CreatedBy = 1})
    End Function

    ''' <summary>
    ''' Opens a new schedule for the document, as Home's menu does, and saves it with the fields a
    ''' browser posts (the document checked in the tree, the role, the radio groups) plus the given ones.
    ''' </summary>
    Private Shared Sub SaveNewSchedule(client As SiteClient, reportID As Integer, fields As Dictionary(Of String, String))
        ' The nodeValue argument opens the new schedule with the document already checked in the
        ' tree.
        client.Get("/EditSchedule.aspx?Mode=A&nodeValue=D" & reportID)
        ' The checked tree box's value is posted back unchanged, so the schedule is saved for the
        ' document this page opened with.
        Dim node As String = Regex.Match(client.Html, "name=""RadTreeFolders\$chk"" value=""([^""]+)"" checked").Groups(1).Value
        Dim form As New Dictionary(Of String, String) From {
            {"RadTreeFolders$chk", node}, {"ddlRoleList", "1"}, {"chkActive", "on"}, {"LiveData", "optLiveDataNo"},
            {"optIsEmailReport", "N"}, {"txtJobDescription", "Orders schedule"}, {"ASPxDateBegin", Date.Today.ToString("yyyy-MM-dd")},
            {"ddlHour", "9"}, {"ddlMinute", "15"}, {"ddlAmPm", "AM"}, {"btnSave", "Save"}}
        ' The caller's fields replace defaults with the same key and add any new keys. For
        ' example, an ASPxDateBegin for tomorrow replaces today's date.
        For Each pair In fields
            form(pair.Key) = pair.Value
        Next
        client.Post(form)
    End Sub

    <Fact>
    Public Sub DailyScheduleIsSavedWithItsNextRunDateAndDateToken()
        Dim reportID As Integer = AddReport("Daily.rpt")
        ' Starts tomorrow; runs only on the weekday three days from today (list index = 1 for Monday ... 7 for Sunday, less one).
        Dim runDay As Date = Date.Today.AddDays(3)
        Dim client As SiteClient = SiteClient.SignedOn()
        ' The fields starting with P0 describe parameter 0 (named FromDate) as a discrete date.
        ' Its value is empty and it uses the token CurrentDate instead.
        SaveNewSchedule(client, reportID, New Dictionary(Of String, String) From {
            {"ASPxcboFrequency", "3"}, {"ASPxDateBegin", Date.Today.AddDays(1).ToString("yyyy-MM-dd")},
            {"ASPxchklstDaily", If(runDay.DayOfWeek = DayOfWeek.Sunday, 6, CInt(runDay.DayOfWeek) - 1).ToString},
            {"Count", "0"}, {"P0T", "Discrete"}, {"P0N", "FromDate"}, {"P0ElementType", "Date"}, {"P0", ""}, {"P0DateToken", "CurrentDate"}})

        Dim job As ScheduleJob = ScheduleJob.GetScheduleJobsByDocID(reportID).Single()
        Assert.Equal(ScheduleJob.Frequency.Daily, CType(job.FrequencyID, ScheduleJob.Frequency))
        ' The schedule starts tomorrow, and runDay is two days after that and within the week. The
        ' first run is therefore runDay itself, at the posted 9:15.
        Assert.Equal(runDay.AddHours(9).AddMinutes(15), job.NextRunDate)
        Dim parameter As ScheduleParameter = ScheduleParameter.GetScheduleParameterByJobID(job.ID).Single()
        ' A date token is stored as its name in square brackets, with the DateToken flag set.
        Assert.Equal("[CurrentDate]", parameter.ParameterValue)
        Assert.True(parameter.DateToken)
    End Sub

    <Fact>
    Public Sub MissingFromAddressIsRefusedWhenMailIsChosen()
        Dim reportID As Integer = AddReport("NoFrom.rpt")
        Dim client As SiteClient = SiteClient.SignedOn()
        SaveNewSchedule(client, reportID, New Dictionary(Of String, String) From {
            {"ASPxcboFrequency", "3"}, {"optIsEmailReport", "Y"}, {"txtMailFrom", ""}, {"txtSendMailTo", "reader@example.com"}, {"txtMailSubject", "Orders"}})

        ' The schedule must be refused with a message and not saved when mail is chosen without a
        ' from address.
        Assert.Contains("Email From Address Required", client.Html)
        Assert.Empty(ScheduleJob.GetScheduleJobsByDocID(reportID))
    End Sub

    <Fact>
    Public Sub RunNowQueuesTheJobForTheSchedulerAndTheQueueShowsIt()
        Dim jobID As Integer = AddJob(AddReport("RunNow.rpt"), "Run now job")
        Dim client As SiteClient = SiteClient.SignedOn()
        ' Fetching the page with a JobID is enough to queue the job. No form is posted.
        client.Get("/Scheduler.aspx?JobID=" & jobID)

        ' Queuing leaves exactly one history row. Its file type comes from the job's output type.
        Dim queued As ScheduleHistory = ScheduleHistory.GetScheduleHistoryByJobID(jobID).Single()
        Assert.Equal("QueuedOnDemand", queued.Status)
        Assert.Equal("pdf", queued.FileType)
        client.Get("/ScheduleJobQueue.aspx")   ' the monitoring page
        ' The queue page shows the job's ID, description and status in adjacent cells of one row.
        Assert.Contains("<td>" & jobID & "</td><td>Run now job</td><td>QueuedOnDemand</td>", client.Html)
    End Sub

    <Fact>
    Public Sub UnsubscribeTakesTheAddressOffTheJob()
        ' The job's direct addresses are kept in one string separated by ";".
        Dim jobID As Integer = AddJob(AddReport("Unsubscribe.rpt"), "Unsubscribe job", "first@example.com;second@example.com")
        Dim reader As New SiteClient   ' the link in the mail needs no session
        reader.Get("/Unsubscribe.aspx?jobID=" & jobID & "&email=second@example.com")

        Assert.Contains("Your address has been removed", reader.Html)
        ' Only the unsubscribed address is removed; the other one stays.
        Assert.Equal("first@example.com", ScheduleJob.GetScheduleJobByID(jobID).SendMailTo)
        ' The removed address is recorded in a job option, followed by a comma. Whatever comes
        ' after the comma is not checked.
        Assert.StartsWith("second@example.com,", ScheduleOption.GetOptionValueByJobIDAndDescription(jobID, "UnsubscribedEmail"))
    End Sub

    <Fact>
    Public Sub GroupListsTheJobsChosenForItAndKeepsItsStartTime()
        AddJob(AddReport("Group.rpt"), "Grouped job")
        Dim client As SiteClient = SiteClient.SignedOn()
        client.Get("/EditScheduleGroup.aspx?Mode=A")
        ' The search starts at the available-jobs list box, so an option with the same text in
        ' another list cannot match. The captured option value is what the list box posts.
        Dim index As String = Regex.Match(client.Html.Substring(client.Html.IndexOf("name=""lbAvailable""")), "<option value=""(\d+)"">\s*Grouped job").Groups(1).Value
        ' The first post moves the selected job into the chosen list. The second post saves the
        ' group with that list.
        client.Post(New Dictionary(Of String, String) From {{"lbAvailable", index}, {"btnMoveSelectedItemsToRight", ">"}})
        client.Post(New Dictionary(Of String, String) From {
            {"txtGroupDescription", "Orders group"}, {"ASPxDateBegin", Date.Today.ToString("yyyy-MM-dd")},
            {"ASPxcboHour", "9"}, {"ASPxcboMinute", "6"}, {"ASPxcboAmPm", "1"}, {"ASPxbtnSave", "Save"}})   ' 10:30 PM (the combo boxes post item positions)
        Assert.Contains("Orders group", client.Html)

        Dim group As ScheduleGroup = ScheduleGroup.GetScheduleGroups().Single(Function(g) g.GroupDescription = "Orders group")
        ' The posted positions must give a next run time of 22:30.
        Assert.Equal(New TimeSpan(22, 30, 0), group.NextRunDate.TimeOfDay)
        Dim groupID As Integer = group.ID
        ' The group is reopened in edit mode on tab 3, where its chosen jobs are listed.
        client.Get("/EditScheduleGroup.aspx?Mode=C&GroupID=" & groupID & "&Tab=3")
        ' The search starts at the chosen-jobs list box, so the job's text found in another list
        ' does not count.
        Assert.Contains("Grouped job", client.Html.Substring(client.Html.IndexOf("name=""lbChoosen""")))
    End Sub

    <Fact>
    Public Sub GroupRunNowRunsItsJobs()
        Dim jobID As Integer = AddJob(AddReport("GroupRunNow.rpt"), "Run now group job")
        Dim groupID As Integer = ScheduleGroup.InsertScheduleGroup(0, "Run now group", 0, ScheduleJob.Frequency.Daily, Date.Today, Date.Today.AddYears(1),
                                                                   9, 0, "AM", 0, 0, 0, 0, Nothing, False, "", "", "", "", "", False, False)
        ScheduleGroupJob.InsertScheduleGroupJob(groupID, jobID)
        ' This gives the report's FromDate parameter a value (the CurrentDate token), so the group
        ' run does not stop to ask for it.
        ScheduleParameter.InsertScheduleParameter(jobID, "FromDate", "[CurrentDate]", True, True)
        Dim client As SiteClient = SiteClient.SignedOn()
        client.Get("/ScheduleGroups.aspx")
        ' The Singleline option lets .*? span the line breaks inside a row. Because it is lazy,
        ' each match stops at the first </tr>, so each match holds one row. First fails if no row
        ' shows the group's description.
        Dim row As String = Regex.Matches(client.Html, "<tr.*?</tr>", RegexOptions.Singleline).Cast(Of Match).First(Function(r) r.Value.Contains(">Run now group<")).Value
        ' The grid is posted an event argument such as "btn:btnRun:3", taken from that row's run
        ' button.
        client.Post(New Dictionary(Of String, String), "gridScheduledGroups", Regex.Match(row, "btn:btnRun:\d+").Value)

        Assert.Contains("The group has been run.", client.Html)
        ' The run finishes within the request: the job's only history row already shows "Success"
        ' when the response arrives.
        Assert.Equal("Success", ScheduleHistory.GetScheduleHistoryByJobID(jobID).Single().Status)
    End Sub

    <Fact>
    Public Sub HistoryShowsAFailedRunItsMessageAndDeletesTheRow()
        Dim jobID As Integer = AddJob(AddReport("History.rpt"), "History job")
        Dim historyID As String = Guid.NewGuid.ToString
        ' The row a failed run leaves, written as the scheduler writes it.
        ScheduleHistory.InsertScheduleHistory(historyID, jobID, "", "pdf", "Failed", Date.Now.AddSeconds(-2), Date.Now, "2 sec", "",
                                              "Y", "Logon failed for table Orders", 0, False)
        Dim client As SiteClient = SiteClient.SignedOn()
        client.Get("/ScheduleHistory.aspx?JobId=" & jobID & "&Folder=SchedulingTests&RptTitle=History.rpt")
        Assert.Contains("Failed", client.Html)
        Assert.Contains("ScheduledError.aspx?ID=" & historyID, client.Html)

        Dim errorPage As SiteClient = SiteClient.SignedOn()
        errorPage.Get("/ScheduledError.aspx?ID=" & historyID)
        Assert.Contains("Logon failed for table Orders", errorPage.Html)

        ' "delete:0" targets the grid's first row. The page lists only this job's history, so that
        ' row is the one just inserted.
        client.Post(New Dictionary(Of String, String), "gridHistory", "delete:0")
        Assert.Empty(ScheduleHistory.GetScheduleHistoryByJobID(jobID))
    End Sub

    <Fact>
    Public Sub DateRangeWithATokenStartKeepsItsPlainEndDateUnflagged()
        Dim reportID As Integer = AddReport("Range.rpt")
        Dim client As SiteClient = SiteClient.SignedOn()
        SaveNewSchedule(client, reportID, New Dictionary(Of String, String) From {
            {"ASPxcboFrequency", "3"}, {"Count", "0"}, {"P0T", "Range"}, {"P0ElementType", "Date"},
            {"P0AN", "FromDate"}, {"P0A", ""}, {"P0ADateToken", "CurrentDate"},
            {"P0BN", "FromDate"}, {"P0B", "2030-12-31"}, {"P0BDateToken", "None"}})

        ' Range parts are posted with "A" for the start and "B" for the end. Each part is saved as
        ' its own parameter row with its own DateToken flag.
        Dim job As ScheduleJob = ScheduleJob.GetScheduleJobsByDocID(reportID).Single()
        Dim parameters As List(Of ScheduleParameter) = ScheduleParameter.GetScheduleParameterByJobID(job.ID)
        Assert.True(parameters.Single(Function(p) p.ParameterValue = "[CurrentDate]").DateToken)
        Assert.False(parameters.Single(Function(p) p.ParameterValue = "2030-12-31").DateToken)
    End Sub

    ''' <summary>A job of a report with the given Region parameter and these saved rows for it (value, include flag), opened for editing.</summary>
    Private Shared Function EditedJobWithRegion(fileName As String, parameter As String, ParamArray rows As Object()) As String
        Dim jobID As Integer = AddJob(AddReport(fileName, parameter), fileName & " job")
        ' The rows are read in pairs: a value, then its include flag. For example, ("North", True,
        ' "South", False) saves North as included and South as not included. An odd count makes
        ' rows(i + 1) go out of range.
        For i As Integer = 0 To rows.Length - 1 Step 2
            ScheduleParameter.InsertScheduleParameter(jobID, "Region", CStr(rows(i)), CBool(rows(i + 1)), False)
        Next
        Dim client As SiteClient = SiteClient.SignedOn()
        client.Get("/EditSchedule.aspx?Mode=C&JobID=" & jobID)
        ' The HTML of the job's edit page is returned, so each test can check how the saved rows
        ' are shown.
        Return client.Html
    End Function

    <Fact>
    Public Sub MultiValuedRangeListShowsEachSavedRangePair()
        Dim html As String = EditedJobWithRegion("SavedRanges.rpt", "<parameter name=""Region"" kind=""range"" multiple=""true"" editable=""false""/>",
                                                 "East", True, "West", True, "North", True, "South", True)
        Dim list As String = Regex.Match(html, "<select[^>]*name='lstRangeValuesP0'>.*?</select>", RegexOptions.Singleline).Value
        ' The four saved values are shown as two range pairs in save order: East–West and
        ' North–South. The option value joins each pair with "~".
        Assert.Contains("<option value=""East~West"">[East .. West]", list)
        Assert.Contains("<option value=""North~South"">[North .. South]", list)
        ' Exactly two options means no saved value is shown a second time as a single value.
        Assert.Equal(2, Regex.Matches(list, "<option ").Count)
    End Sub

    <Fact>
    Public Sub RangeEndListPreselectsTheSavedEndValue()
        ' The defaults pair A with M and N with Z, but the saved range is A to Z. The end list
        ' must select Z even though M is the end that goes with the default starting at A.
        Dim html As String = EditedJobWithRegion("RangeEnd.rpt", "<parameter name=""Region"" kind=""range"" editable=""false""><default start=""A"" end=""M""/><default start=""N"" end=""Z""/></parameter>",
                                                 "A", True, "Z", True)
        Dim list As String = Regex.Match(html, "<select[^>]*name=""P0B"" >.*?</select>", RegexOptions.Singleline).Value
        Assert.Contains("<option selected value=""Z"">", list)
        Assert.DoesNotContain("selected value=""M""", list)
    End Sub

    <Fact>
    Public Sub MultiValuedRangeEndListMarksTheSavedEndValueSelected()
        ' A custom start (5) with the default's end (10): the end list is to mark the end selected.
        Dim html As String = EditedJobWithRegion("MultiRangeEnd.rpt", "<parameter name=""Region"" type=""number"" kind=""range"" multiple=""true""><default start=""1"" end=""10""/></parameter>",
                                                 "5", True, "10", True)
        Dim list As String = Regex.Match(html, "<select runat=""server"" id=""P0B"".*?</td>", RegexOptions.Singleline).Value
        Assert.Contains("<option selected value=""10"">", list)
    End Sub

    <Fact>
    Public Sub RangeListIncludeBoxesFollowTheSavedIncludeFlags()
        Dim html As String = EditedJobWithRegion("RangeInclude.rpt", "<parameter name=""Region"" kind=""range""><default start=""A"" end=""M""/></parameter>",
                                                 "North", True, "South", False)
        ' The include flags follow the saved rows: True for the start box, False for the end box.
        Assert.Contains(" checked ", Regex.Match(html, "<input[^>]*name=""CHK0A""[^>]*>").Value)
        ' The end box must be on the page, so the unchecked check below is not passed merely
        ' because the box is missing.
        Assert.Matches("<input[^>]*name=""CHK0B""[^>]*>", html)
        Assert.DoesNotContain("checked", Regex.Match(html, "<input[^>]*name=""CHK0B""[^>]*>").Value)
    End Sub

    <Fact>
    Public Sub RangeTextBoxesShowTheSavedStartAndEndApartWithOneIncludeBoxEach()
        Dim html As String = EditedJobWithRegion("RangeBoxes.rpt", "<parameter name=""Region"" kind=""both""/>", "North", True, "South", False)
        ' In this layout the attributes are single-quoted, and each text box shows its own saved
        ' value.
        Assert.Contains("id='P0A' name='P0A' value='North'", html)
        Assert.Contains("id='P0B' name='P0B' value='South'", html)
        ' Exactly one include box each, checked according to the saved flags (True, False).
        Dim startBoxes As MatchCollection = Regex.Matches(html, "<input[^>]*name='CHK0A'[^>]*>")
        Dim endBoxes As MatchCollection = Regex.Matches(html, "<input[^>]*name='CHK0B'[^>]*>")
        Assert.Equal(1, startBoxes.Count)
        Assert.Contains("checked", startBoxes(0).Value)
        Assert.Equal(1, endBoxes.Count)
        Assert.DoesNotContain("checked", endBoxes(0).Value)
    End Sub

    ''' <summary>A new role with one member who has a mail address; returns the role ID and the address.</summary>
    Private Shared Function AddRoleWithMember(ByVal prefix As String, ByRef email As String) As Integer
        Dim name As String = prefix & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' The mail address is returned through ByRef. Its local part is the new user's login,
        ' which the unsubscribe test recovers by splitting the address at "@".
        email = name & "@example.com"
        Dim roleID As Integer = SecurityRole.InsertSecurityRole(name, "", False, False, False, False, 0)
        Dim userID As Integer = User.InsertUser(New User(0, name, "Member", "Of " & name, email, "pw", False, True, Date.Now, 0, "", "", "", ""))
        ' The user is added to the new role, so mail sent to the role's members reaches this
        ' address.
        UserRoles.InsertUserRole(roleID, userID, 0, 0, "admin")
        Return roleID
    End Function

    <Fact>
    Public Sub GroupRunNowMailsEachRoleMemberWhenOutputIsNotMerged()
        Dim email As String = ""
        Dim roleID As Integer = AddRoleWithMember("eachuser", email)
        Dim jobID As Integer = AddJob(AddReport("GroupEachUser.rpt"), "Each user group job")
        ScheduleParameter.InsertScheduleParameter(jobID, "FromDate", "[CurrentDate]", True, True)
        Dim subject As String = "Each user group " & Guid.NewGuid.ToString("N")
        Dim groupID As Integer = ScheduleGroup.InsertScheduleGroup(0, subject, roleID, ScheduleJob.Frequency.Daily, Date.Today, Date.Today.AddYears(1),
                                                                   9, 0, "AM", 0, 0, 0, 0, Nothing, True, "", "portal@localhost", subject, "The orders", "", False, True)
        ScheduleGroupJob.InsertScheduleGroupJob(groupID, jobID)
        Dim client As SiteClient = SiteClient.SignedOn()
        client.Get("/ScheduleGroups.aspx")
        ' The group's row is found by its unique description, in the same way as in the group
        ' run-now test.
        Dim row As String = Regex.Matches(client.Html, "<tr.*?</tr>", RegexOptions.Singleline).Cast(Of Match).First(Function(r) r.Value.Contains(">" & subject & "<")).Value
        client.Post(New Dictionary(Of String, String), "gridScheduledGroups", Regex.Match(row, "btn:btnRun:\d+").Value)

        ' Sent mail is expected as .eml files in the Data\Mail directory under BasePath.
        Dim mailFolder As String = IO.Path.Combine(Configuration.ConfigurationManager.AppSettings("BasePath"), "Data", "Mail")
        ' The subject holds a full GUID, so only a mail from this run can match, and it must be
        ' addressed to the role member.
        Assert.Contains(IO.Directory.GetFiles(mailFolder, "*.eml"), Function(f) IO.File.ReadAllText(f).Contains("Subject: " & subject) AndAlso IO.File.ReadAllText(f).Contains(email))
    End Sub

    <Fact>
    Public Sub UnsubscribeRecordsARoleMemberOfAJobWithNoDirectAddresses()
        Dim email As String = ""
        Dim roleID As Integer = AddRoleWithMember("unsub", email)
        ' The job has no direct addresses and mails its role's members instead, so the
        ' unsubscribing address is known only through role membership.
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(New ScheduleJob With {
            .JobDescription = "Role mail job", .ReportID = AddReport("RoleMail.rpt"), .RoleID = roleID, .FrequencyID = ScheduleJob.Frequency.Daily,
            .StartDate = Date.Today, .StartTimeHour = 9, .StartTimeMinute = 0, .StartTimeAmPm = "AM", .OutputTypeID = 2, .UseRoleForEmail = True,
            .SendMailTo = "", .MailFrom = "", .MailSubject = "", .MailBody = "", .Active = True, .CreatedBy = 1})
        Dim reader As New SiteClient
        ' The address is escaped for the query string, so characters such as "@" reach the page
        ' intact.
        reader.Get("/Unsubscribe.aspx?jobID=" & jobID & "&email=" & Uri.EscapeDataString(email))

        ' The member's user option must begin with the job's ID followed by a comma. The job's own
        ' option, checked next, must begin with the address followed by a comma.
        Assert.StartsWith(jobID & ",", UserOption.GetOptionValueByUserIDAndDescription(User.GetUserByUserName(email.Split("@"c)(0)).ID, "UnsubscribedFromJob"))
        Assert.StartsWith(email & ",", ScheduleOption.GetOptionValueByJobIDAndDescription(jobID, "UnsubscribedEmail"))
    End Sub

    <Fact>
    Public Sub ScheduledFileServesAUserOnlyTheOutputOfTheJobAndFolderAsked()
        Dim jobID As Integer = AddJob(AddReport("Output.rpt"), "Output job")
        ' Two uniquely named files are written to the output directory, but only the first is
        ' named in the job's history.
        Dim mine As String = "SchedulingTests_" & Guid.NewGuid.ToString("N") & ".csv"
        Dim others As String = "SchedulingTests_" & Guid.NewGuid.ToString("N") & ".csv"
        Dim outputFolder As String = IO.Path.Combine(Configuration.ConfigurationManager.AppSettings("BasePath"), "Data", "ScheduledOutput")
        IO.File.WriteAllText(IO.Path.Combine(outputFolder, mine), "mine")
        IO.File.WriteAllText(IO.Path.Combine(outputFolder, others), "others")
        ScheduleHistory.InsertScheduleHistory(Guid.NewGuid.ToString, jobID, mine, "csv", "Success", Date.Now.AddSeconds(-2), Date.Now, "2 sec", "", "N", "", 0, False)
        Dim login As String = "output" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim userID As Integer = User.InsertUser(New User(0, login, "Plain", "User", login & "@example.com", "pw", False, True, Date.Now, 0, "", "", "", ""))
        ' The user's right covers the folder, so the only difference between the two requests
        ' below is which file is asked for.
        UserFolderSecurity.InsertUserFolderSecurity(userID, FolderID.Value, "admin")
        Dim client As SiteClient = SiteClient.SignedOn(login)

        client.Get("/ScheduledFile.aspx?FolderID=" & FolderID.Value & "&Rpt=" & mine & "&FileType=csv&JobID=" & jobID)
        ' The response body is the file's content as stored.
        Assert.Equal("mine", client.Html)
        client.Get("/ScheduledFile.aspx?FolderID=" & FolderID.Value & "&Rpt=" & others & "&FileType=csv&JobID=" & jobID)
        ' A file that is not in the job's history is refused with this error code, even though it
        ' exists in the same output directory.
        Assert.Contains("/ApplicationError.aspx?Error=008", client.Url)
        Assert.NotEqual("others", client.Html)
    End Sub

End Class
