Imports CrystalDecisions.CrystalReports.Engine
Imports FenreNix

Public Class RowSecurityTests

    ''' <summary>
    ''' Read once for the class; every folder made by these tests belongs to this user.
    ''' </summary>
    Private Shared ReadOnly Admin As User = User.GetUserByUserName("admin")

    Private Shared Function NewUser(ByVal login As String, ByVal userID2 As String) As Integer
        Dim u As New User With {.UserLogin = login, .Password = "pw", .Active = True, .UserID2 = userID2}
        Return User.InsertUser(u)
    End Function

    Private Shared Function NewRole(ByVal name As String, ByVal userID As Integer) As Integer
        Dim roleID As Integer = SecurityRole.InsertSecurityRole(name, "", False, False, False, False, 0)
        UserRoles.InsertUserRole(roleID, userID, 0, 0, "admin")
        Return roleID
    End Function

    ''' <summary>
    ''' Folders go under the root and get a directory of the same name.
    ''' </summary>
    Private Shared Function NewFolder(ByVal name As String) As Integer
        Return DocumentFolder.InsertIntoDB(name, DocumentFolder.GetRootFolderID(), "", Admin)
    End Function

    <Fact>
    Public Sub RulesOfTheUsersRoleAreAddedToTheReportsOwnSelection()
        Dim userID As Integer = NewUser("rs_north_south", "")
        Dim roleID As Integer = NewRole("RS Regional", userID)
        Dim folderID As Integer = NewFolder("RSRegional")
        ' An IN rule with a comma list expands into an OR group, while ">" is copied as written.
        RowSecurity.InsertRowSecurityFromGrid(roleID, folderID, "Orders", "Region", "IN", "North, South")
        RowSecurity.InsertRowSecurityFromGrid(roleID, folderID, "Orders", "Amount", ">", "50")
        Dim doc As ReportDocument = Rpt.Open("rowsec1", "<report><selection>{Orders.Amount} &lt; 1000</selection>" &
            Rpt.OrdersTable("", "North:20", "South:80", "East:90", "North:500", "South:2000") & "</report>")

        Dim security As New Dorveno.ReportRowSecurity(doc.Database.Tables, "RSRegional", userID, doc.RecordSelectionFormula, "rs_north_south")
        doc.RecordSelectionFormula = security.GetRowSecurity()

        ' The report's own selection is wrapped and joined with "and", the rules are joined with
        ' AND, and the XML escape becomes "<". Only South 80 and North 500 pass, since North 20 is
        ' not above 50, East is excluded, and South 2000 is not below 1000.
        Assert.Equal("({Orders.Amount} < 1000) and ({Orders.Region} = 'North' OR {Orders.Region} = 'South' ) AND {Orders.Amount} > 50", doc.RecordSelectionFormula)
        Assert.Equal(New String() {"""South"",""80""", """North"",""500"""}, Rpt.CsvRows(doc))
    End Sub

    <Fact>
    Public Sub RulesOfAllRolesInTheFolderApplyWithUserIDTokensAndQuotesByFieldType()
        Dim userID As Integer = NewUser("rs_two_roles", "East")
        Dim firstRole As Integer = NewRole("RS First", userID)
        Dim secondRole As Integer = NewRole("RS Second", userID)
        Dim folderID As Integer = NewFolder("RSTwoRoles")
        Dim otherFolderID As Integer = NewFolder("RSElsewhere")
        ' A rule on table "ALL" resolves to the report's Orders table, and @USERID2 becomes this
        ' user's "East".
        RowSecurity.InsertRowSecurityFromGrid(firstRole, folderID, "ALL", "Region", "=", "@USERID2")
        RowSecurity.InsertRowSecurityFromGrid(secondRole, folderID, "Orders", "Amount", "<=", "50")
        ' This rule belongs to another folder and must not appear in the result.
        RowSecurity.InsertRowSecurityFromGrid(secondRole, otherFolderID, "Orders", "Region", "=", "West")
        Dim doc As ReportDocument = Rpt.Open("rowsec2", "<report>" & Rpt.OrdersTable("") & "</report>")

        ' The folder is named in lower case, so matching folder names ignores case.
        Dim security As New Dorveno.ReportRowSecurity(doc.Database.Tables, "rstworoles", userID, "", "rs_two_roles")

        ' Rules from both roles are joined with AND; the text field is quoted and the numeric
        ' field is not.
        Assert.Equal("{Orders.Region} = 'East' AND {Orders.Amount} <= 50", security.GetRowSecurity())
    End Sub

    <Fact>
    Public Sub QuotedInListIsSplitAtItsQuotesWhateverTheSpacing()
        Dim roleID As Integer = SecurityRole.InsertSecurityRole("RS Quoted", "", False, False, False, False, 0)
        Dim folderID As Integer = NewFolder("RSQuoted")
        ' Quoted items with uneven spacing and a trailing space must still split into exactly
        ' North, South and East.
        RowSecurity.InsertRowSecurityFromGrid(roleID, folderID, "Orders", "Region", "IN", "'North', 'South','East' ")
        Dim doc As ReportDocument = Rpt.Open("rowsec3", "<report>" & Rpt.OrdersTable("") & "</report>")

        ' This overload takes the role ID as text and no login.
        Dim security As New Dorveno.ReportRowSecurity(doc.Database.Tables, "RSQuoted", roleID.ToString, "")

        Assert.Equal("({Orders.Region} = 'North' OR {Orders.Region} = 'South' OR {Orders.Region} = 'East' )", security.GetRowSecurity())
    End Sub

    <Fact>
    Public Sub LoginWithAnApostropheIsAQuotedValueInTheSelection()
        Dim userID As Integer = NewUser("o'neil.rs", "O'Neil")
        Dim roleID As Integer = NewRole("RS Apostrophe", userID)
        Dim folderID As Integer = NewFolder("RSApostrophe")
        RowSecurity.InsertRowSecurityFromGrid(roleID, folderID, "Orders", "Region", "=", "@USERID2")
        Dim doc As ReportDocument = Rpt.Open("rowsec4", "<report>" & Rpt.OrdersTable("", "O'Neil:20", "North:80") & "</report>")

        Dim security As New Dorveno.ReportRowSecurity(doc.Database.Tables, "RSApostrophe", userID, "", "o'neil.rs")
        doc.RecordSelectionFormula = security.GetRowSecurity()

        ' The apostrophe is doubled inside the quoted literal, so the formula parses and matches
        ' only the "O'Neil" row.
        Assert.Equal("{Orders.Region} = 'O''Neil'", doc.RecordSelectionFormula)
        Assert.Equal(New String() {"""O'Neil"",""20"""}, Rpt.CsvRows(doc))
    End Sub

    <Fact>
    Public Sub DeleteLinkOfARuleEscapesItsFolderAndRoleNames()
        ' UsePopupStyleHref switches the links to the javascript form checked below.
        Dim rules As New Dorveno.RowSecurityCollection With {.UsePopupStyleHref = True}
        rules.Add(12, 3, "Sales' Team", 7, "O'Neil 50%", "Orders", "Region", "=", "North")

        Assert.Equal("javascript:confirmDelete('O\u0027Neil 50\u0025', 'Sales\u0027 Team', '12', '1', 'N')", rules.RowSecurityArray(0).DeleteHref)
    End Sub

    <Fact>
    Public Sub EditLinkOfARuleCarriesAFolderAndRoleWithAnAmpersandWhole()
        Dim rules As New Dorveno.RowSecurityCollection With {.UsePopupStyleHref = True}
        rules.Add(12, 3, "Sales & Marketing", 7, "R&D #2", "Orders", "Region", "=", "North")
        rules.RowSecurityArray(0).IncludeRoleInEditHref = True

        ' "&" becomes %26, a space %20 and "#" %23, so neither name is cut off inside the query
        ' string.
        Assert.EndsWith("&Folder=R%26D%20%232&Role=Sales%20%26%20Marketing", rules.RowSecurityArray(0).EditHref)
    End Sub

    <Fact>
    Public Sub RowSecurityClickOfAFolderEscapesItsFolderAndRoleNames()
        Dim folder As New Dorveno.ReportFolder With {.FolderName = "O'Neil", .Role = "Sales' Team"}

        Assert.Equal("rsLookup('O\u0027Neil', 'Sales\u0027 Team')", folder.RowSecurityOnClick)
    End Sub

    <Fact>
    Public Sub DeleteLinkOfARoleEscapesItsName()
        Dim role As New Dorveno.EVSATORole(3, "Sales' Team", "", False, False, False, False)

        Assert.Equal("javascript:confirmDelete('Sales\u0027 Team')", role.DeleteHref)
    End Sub

    <Fact>
    Public Sub AlertExportKeepsOnlyTheRowsOfItsAlertValue()
        Dim folderID As Integer = NewFolder("RSAlert")
        ' The report file is written into the folder's directory, where the export loads it by its
        ' FileName.
        IO.File.WriteAllText(IO.Path.Combine(Configuration.ConfigurationManager.AppSettings("BasePath"), "ReportFolders", "RSAlert", "Orders.rpt"),
            "<report>" & Rpt.OrdersTable("", "North:20", "South:80") & "</report>")
        Dim reportID As Integer = Document.InsertDocument(New Document With {.FolderID = folderID, .FileName = "Orders.rpt", .Title = "RSAlert", .ReportType = "Crystal Report"})
        Dim roleID As Integer = SecurityRole.InsertSecurityRole("RS Alert", "", False, False, False, False, 0)
        Dim jobID As Integer = ScheduleJob.InsertScheduleJob(New ScheduleJob With {.JobDescription = "RS alert", .ReportID = reportID, .RoleID = roleID,
            .FrequencyID = ScheduleJob.Frequency.Daily, .StartDate = Date.Today, .NextRunDate = Date.Now.AddDays(1), .OutputTypeID = 4,
            .IsAlertReport = True, .AlertTableColumn = "{Orders.Region}", .Active = True, .CreatedBy = 1})
        ' The output directory is created before the export runs.
        IO.Directory.CreateDirectory(IO.Path.Combine(Configuration.ConfigurationManager.AppSettings("BasePath"), "Data", "ScheduledOutput"))

        ' The alert detail keeps only rows where Orders.Region equals North, and turning off
        ' e-mail limits the check to the written file.
        Dim export As New Dorveno.CrystalReportExport(ScheduleJob.GetScheduleJobByID(jobID), New Dorveno.AlertDetail(0, jobID, "{Orders.Region}", "=", "North", "north@example.com"))
        export.EmailOutput = False
        export.DoExport()

        Assert.True(export.WasExported)
        Dim output As String = IO.File.ReadAllText(export.DestinationFileName.Replace("\", "/"))
        ' Only the North row may appear in the output; the South row is filtered out by the alert
        ' value.
        Assert.Contains("North", output)
        Assert.DoesNotContain("South", output)
    End Sub

End Class
