Imports System.Configuration
Imports System.Net.Configuration
Imports System.Reflection
Imports FenreNix

''' <summary>
''' Puts folders, reports and jobs into the stand-in database through the FenreNix objects, as the
''' site does, and runs the scheduler's passes the way OnTimer does behind its licence check.
''' </summary>
Friend Module Setup

    Friend ReadOnly BasePath As String = ConfigurationManager.AppSettings("BasePath")
    Friend ReadOnly OutputFolder As String = Path.Combine(BasePath, "Data", "ScheduledOutput")
    Friend ReadOnly RunStart As Date = Date.Now
    Friend ReadOnly MailFolder As String = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection).SpecifiedPickupDirectory.PickupDirectoryLocation

    ''' <summary>Two regions, three orders; the stand-in's .rpt format (stubs/CrystalDecisions/RptLoader.cs).</summary>
    Friend Const OrdersReport As String =
        "<report title=""Orders""><table name=""Orders""><field name=""Region""/><field name=""Amount"" type=""number""/></table>" &
        "<rows><row Orders.Region=""North"" Orders.Amount=""10""/><row Orders.Region=""South"" Orders.Amount=""20""/>" &
        "<row Orders.Region=""North"" Orders.Amount=""5""/></rows></report>"

    ''' <summary>Makes a folder under the root, writes the .rpt into it and publishes it as a Document.</summary>
    Friend Function AddReport(folderName As String, rptText As String, Optional fileName As String = "Orders.rpt", Optional reportType As String = "Crystal Report") As Integer
        Directory.CreateDirectory(OutputFolder)
        Directory.CreateDirectory(MailFolder)
        Dim folderID As Integer = DocumentFolder.InsertIntoDB(folderName, DocumentFolder.GetRootFolderID(), "", User.GetUserByUserName("admin"))
        File.WriteAllText(Path.Combine(BasePath, "ReportFolders", folderName, fileName), rptText)
        Dim doc As New Document With {.FolderID = folderID, .FileName = fileName, .Title = folderName, .ReportType = reportType}
        Return Document.InsertDocument(doc)
    End Function

    ''' <summary>An active daily PDF job due in the current minute, mailed to the given address.</summary>
    Friend Function NewJob(reportID As Integer, description As String, sendMailTo As String) As ScheduleJob
        Dim due As Date = ThisMinute()
        Return New ScheduleJob With {
            .JobDescription = description, .ReportID = reportID, .FrequencyID = ScheduleJob.Frequency.Daily,
            .StartDate = due.Date, .StartTimeHour = If(due.Hour Mod 12 = 0, 12, due.Hour Mod 12), .StartTimeMinute = due.Minute,
            .StartTimeAmPm = If(due.Hour < 12, "AM", "PM"), .OutputTypeID = 2, .IsEmailReport = sendMailTo.Length > 0,
            .SendMailTo = sendMailTo, .MailFrom = "reports@localhost", .MailSubject = description, .MailBody = "Attached.",
            .NextRunDate = due, .Active = True, .CreatedBy = 1}
    End Function

    ''' <summary>A scheduler role with a user for each login, mailed at login.user@example.com (lower case, no apostrophe).</summary>
    Friend Function AddRoleWithUsers(role As String, ParamArray logins As String()) As Integer
        Dim roleID As Integer = SecurityRole.InsertSecurityRole(role, "", False, False, False, True, 0)
        For Each login As String In logins
            User.InsertUser(New User With {.UserLogin = login, .FirstName = login, .LastName = "", .Email = login.ToLower.Replace("'", "") & ".user@example.com", .Password = "x", .Active = True})
            UserRoles.InsertUserRole(roleID, User.GetUserByUserName(login).ID, 0, 0, "admin")
        Next
        Return roleID
    End Function

    ''' <summary>Waits for the next minute when this one is nearly over, so a pass starts in the minute a test set up.</summary>
    Friend Sub AwayFromMinuteEnd()
        If Date.Now.Second > 50 Then Threading.Thread.Sleep((61 - Date.Now.Second) * 1000)
    End Sub

    Friend Function ThisMinute() As Date
        Dim n As Date = Date.Now
        Return New Date(n.Year, n.Month, n.Day, n.Hour, n.Minute, 0)
    End Function

    ''' <summary>The passes OnTimer runs once the licence check has passed, in its order.</summary>
    Friend Sub RunPass()
        Dim startTime As Date = Date.Now
        Dim service As New RSScheduler.Service1
        CType(GetType(RSScheduler.Service1).GetProperty("MyTimer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(service), Timers.Timer).Enabled = False
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(RSScheduler.Service1).GetMethod("LookForMissedJobs", flags).Invoke(service, Nothing)
        GetType(RSScheduler.Service1).GetMethod("WatchDBForJobs", flags).Invoke(service, New Object() {startTime})
        GetType(RSScheduler.Service1).GetMethod("WatchForGroups", flags).Invoke(service, New Object() {startTime})
        GetType(RSScheduler.Service1).GetMethod("ScheduleHistoryCleanup", flags).Invoke(service, Nothing)
    End Sub

    ''' <summary>RunPass with the report constant UseRowSecurity on, turned off again after it.</summary>
    Friend Sub RunPassWithRowSecurity()
        Dim constants As ReportConstant = ReportConstant.GetReportConstant()
        constants.UseRowSecurity = True
        ReportConstant.UpdateReportConstant(constants)
        Try
            RunPass()
        Finally
            constants.UseRowSecurity = False
            ReportConstant.UpdateReportConstant(constants)
        End Try
    End Sub

    Friend Function MailsTo(address As String) As List(Of String)
        Return Directory.GetFiles(MailFolder, "*.eml").Where(Function(f) File.GetLastWriteTime(f) >= RunStart.AddSeconds(-1)).
            Select(Function(f) File.ReadAllText(f)).Where(Function(t) t.Contains(address)).ToList()
    End Function

    ''' <summary>Sets keys of BasePath\Data\Dorveno.config and gives back the file's former text.</summary>
    Friend Function SetDorvenoConfig(ParamArray pairs As String()) As String
        Dim file As String = Path.Combine(BasePath, "Data", "Dorveno.config")
        Dim before As String = IO.File.ReadAllText(file)
        Dim ds As New DataSet("RSConfigDataSet")
        ds.ReadXml(file)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            For Each row As DataRow In ds.Tables(0).Rows
                If row("Key").ToString = pairs(i) Then row("Value") = pairs(i + 1)
            Next
        Next
        ds.WriteXml(file)
        Return before
    End Function

End Module
