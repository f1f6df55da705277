Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports FenreNix

''' <summary>
''' The administration pages (users and roles, connections, report constants, row-level security,
''' trusted systems, logs and export folders), used over HTTP by the signed-on administrator.
''' </summary>
Public Class AdminTests

    ''' <summary>
    ''' Files the tests write go under this root: log files the site lists, .rpt files and SQLite
    ''' databases.
    ''' </summary>
    Private Shared ReadOnly BasePath As String = ConfigurationManager.AppSettings("BasePath")

    ''' <summary>
    ''' A prefix plus the first eight hex digits of a GUID ("N" format has no hyphens), so each test
    ''' gets names that no other test or earlier run in the shared database uses. "user" gives
    ''' "user" followed by eight hex digits.
    ''' </summary>
    Private Shared Function NewName(ByVal prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>The values a browser would post from the page's form: text inputs, checked boxes, chosen options, text areas.</summary>
    Private Shared Function BrowserFields(ByVal html As String) As Dictionary(Of String, String)
        ' Later matches overwrite earlier ones, so a name that appears twice keeps its last value.
        Dim fields As New Dictionary(Of String, String)
        ' Returns the HTML-decoded value of the attribute, or an empty string when it is absent.
        ' The leading space keeps, for example, "name" from matching the end of "data-name".
        Dim attr = Function(tag As String, name As String) WebUtility.HtmlDecode(Regex.Match(tag, " " & name & "=""([^""]*)""").Groups(1).Value)
        For Each m As Match In Regex.Matches(html, "<input[^>]*>")
            Dim type As String = attr(m.Value, "type")
            ' A browser never posts nameless or disabled inputs.
            If attr(m.Value, "name") = "" OrElse m.Value.Contains("disabled=") Then Continue For
            ' Only these types are gathered, so hidden, submit and button inputs are left out of
            ' the dictionary. Check boxes and radios are gathered only when checked.
            If type = "text" OrElse type = "password" OrElse type = "number" OrElse type = "time" OrElse
               ((type = "checkbox" OrElse type = "radio") AndAlso m.Value.Contains("checked=")) Then
                ' A checked box without a value attribute posts "on", as a browser does. Text and
                ' password inputs post their value attribute, or an empty string when it has none.
                fields(attr(m.Value, "name")) = If(m.Value.Contains(" value=") OrElse type = "text" OrElse type = "password", attr(m.Value, "value"), "on")
            End If
        Next
        ' Group 1 holds the select's attributes and group 2 its options. Singleline lets the lazy
        ' match span lines and stop at the first closing tag.
        For Each m As Match In Regex.Matches(html, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim options As MatchCollection = Regex.Matches(m.Groups(2).Value, "<option[^>]*>")
            Dim chosen As Match = options.Cast(Of Match).FirstOrDefault(Function(o) o.Value.Contains("selected="))
            ' A list box is a multiple select or one with size 2 to 99: size="5" and size="10"
            ' match, size="1" does not.
            Dim listBox As Boolean = m.Groups(1).Value.Contains("multiple") OrElse Regex.IsMatch(m.Groups(1).Value, " size=""([2-9]|\d\d)""")
            ' A drop-down with nothing selected posts its first option, as browsers do; a list box
            ' with nothing selected posts nothing.
            If chosen Is Nothing AndAlso Not listBox AndAlso options.Count > 0 Then chosen = options(0)
            ' Only the first selected option is kept, even in a multiple list box.
            If chosen IsNot Nothing Then fields(attr(m.Groups(1).Value, "name")) = attr(chosen.Value, "value")
        Next
        ' Only text areas whose name attribute is in the opening tag are matched.
        For Each m As Match In Regex.Matches(html, "<textarea[^>]* name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            ' Leading line breaks are dropped, since browsers leave the newline right after
            ' <textarea> out of the posted text.
            fields(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value).TrimStart(ControlChars.Cr, ControlChars.Lf)
        Next
        Return fields
    End Function

    ''' <summary>Posts the form as a browser does, with the fields given changed.</summary>
    Private Shared Sub Submit(ByVal client As SiteClient, ByVal changes As Dictionary(Of String, String), Optional ByVal target As String = "", Optional ByVal argument As String = "")
        ' Starts from what the current page would post, then overwrites or adds the changed
        ' fields. A changed field can be a button's name, which tells the page which button was
        ' pressed.
        Dim fields As Dictionary(Of String, String) = BrowserFields(client.Html)
        For Each pair In changes
            fields(pair.Key) = pair.Value
        Next
        client.Post(fields, target, argument)
    End Sub

    ''' <summary>The postback argument of the first link starting with prefix in the table row that shows text.</summary>
    Private Shared Function RowCommand(ByVal html As String, ByVal text As String, ByVal prefix As String) As String
        ' Picks the prefix and what follows it, up to the HTML-encoded closing quote and
        ' parenthesis of the link's postback call. With prefix "btn:btnEditUser:", a link ending
        ' "&#39;btn:btnEditUser:3&#39;)" gives "btn:btnEditUser:3"; no match gives an empty
        ' string.
        Return Regex.Match(Row(html, text), "(" & Regex.Escape(prefix) & "[^&]*)&#39;\)").Groups(1).Value
    End Function

    ''' <summary>The first table row that shows text.</summary>
    Private Shared Function Row(ByVal html As String, ByVal text As String) As String
        ' The lazy match keeps each row separate. First throws when no row contains the text,
        ' which fails the test at that point.
        Return Regex.Matches(html, "<tr.*?</tr>", RegexOptions.Singleline).Cast(Of Match).First(Function(r) r.Value.Contains(text)).Value
    End Function

    ''' <summary>A new user holding only the role given, made straight in the database; returns the login.</summary>
    Private Shared Function NewUserInRole(ByVal roleID As Integer) As String
        Dim login As String = NewName("user")
        ' The user is inserted straight into the database, bypassing the user pages. The login is
        ' then looked up again to get the new ID for the role link.
        User.InsertUser(New User(0, login, "Test", "User", "", "pw", False, True, Now, 0, "", "", "", ""))
        UserRoles.InsertUserRole(roleID, User.GetUserByUserName(login).ID, 0, 0, "admin")
        Return login
    End Function

    Private Shared Sub AddUser(ByVal client As SiteClient, ByVal login As String)
        ' The add form is fetched first so that the post which follows is sent from that page.
        client.Get("/EditUser.aspx?Mode=A")
        ' A fixed field set is posted rather than BrowserFields; the tests expect role 4 and
        ' folder 1 to come out of the pickRoles and tree values.
        client.Post(New Dictionary(Of String, String) From {
            {"txtUserName", login}, {"txtPassword", "pw"}, {"txtConfirmPassword", "pw"}, {"txtFirstName", "Test"},
            {"txtLastName", "User"}, {"chkActive", "on"}, {"ddlMinimalHomePage", "global"}, {"ddlDisplayFavorites", "global"},
            {"pickRoles", "4"}, {"RadTreeFolders$chk", "0"}, {"btnSave", "Save"}})
    End Sub

    <Fact>
    Public Sub AddedUserIsListedWithItsRoleAndFolder()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim login As String = NewName("user")

        AddUser(client, login)

        ' A successful save ends on the user list.
        Assert.EndsWith("/Users.aspx", client.Url)
        ' The angle brackets pin the login as a whole cell text, so a longer login that contains
        ' it cannot match.
        Assert.Contains(">" & login & "<", client.Html)
        Dim added As User = User.GetUserByUserName(login)
        Assert.Equal("pw", added.Password)
        ' Exactly the one role here, and exactly the one folder below.
        Assert.Equal({4}, UserRoles.GetUserRolesByUserID(added.ID).Select(Function(r) r.RoleID))
        Assert.Equal({1}, UserFolderSecurity.GetUserFolderSecurityByUserID(added.ID).Select(Function(f) f.FolderID))
    End Sub

    <Fact>
    Public Sub ExistingLoginIsRefused()
        Dim client As SiteClient = SiteClient.SignedOn()

        ' Re-adds a login that the seeded database already has.
        AddUser(client, "admin")

        ' The refused save stays on the add form and shows the message there.
        Assert.Contains("EditUser.aspx?Mode=A", client.Url)
        Assert.Contains("<li>This login already exists.</li>", client.Html)
        ' There is still only one admin, so nothing was inserted.
        Assert.Single(User.GetAllUsers(0).Where(Function(u) u.UserLogin = "admin"))
    End Sub

    <Fact>
    Public Sub UserIsChangedAndCopiedFromTheList()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim login As String = NewName("user")
        AddUser(client, login)

        ' A grid postback with no changed fields, the grid as target, and the edit command taken
        ' from the new user's row.
        client.Post(New Dictionary(Of String, String), "gridUsers", RowCommand(client.Html, ">" & login & "<", "btn:btnEditUser:"))
        Assert.Contains("Edit User: " & login, client.Html)
        Submit(client, New Dictionary(Of String, String) From {{"txtFirstName", "Changed"}, {"btnSave", "Save"}})
        Assert.Contains("dxgvSelectedRow", Row(client.Html, ">" & login & "<"))   ' the list shows the edited user selected
        ' The copy command is read from the list the edit returned to.
        client.Post(New Dictionary(Of String, String), "gridUsers", RowCommand(client.Html, ">" & login & "<", "btn:btnCopy:"))
        Assert.Contains("Edit User: Copy of " & login, client.Html)
        ' The copy is saved under a new login; its other fields come from the copy form.
        Submit(client, New Dictionary(Of String, String) From {{"txtUserName", login & "c"}, {"btnSave", "Save"}})

        RSBase.PurgeCache("")
        Dim changed As User = User.GetUserByUserName(login)
        Dim copy As User = User.GetUserByUserName(login & "c")
        Assert.Equal("Changed", changed.FirstName)
        ' The stored password must survive an edit whose form was posted as a browser would post
        ' it, password boxes included.
        Assert.Equal("pw", changed.Password)
        ' The copy carries the edited first name, plus the password and role of its source.
        Assert.Equal("Changed", copy.FirstName)
        Assert.Equal("pw", copy.Password)
        Assert.Equal({4}, UserRoles.GetUserRolesByUserID(copy.ID).Select(Function(r) r.RoleID))
    End Sub

    <Fact>
    Public Sub RoleIsAddedAndChangedWithItsRights()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim name As String = NewName("role")

        client.Get("/EditRole.aspx?Mode=A")
        ' A checked box is posted here with its own name as its value.
        Submit(client, New Dictionary(Of String, String) From {{"ASPxtxtRole", name}, {"ASPxchkPublisher", "ASPxchkPublisher"}, {"ASPxbtnSave", "Save"}})
        RSBase.PurgeCache("")
        Dim role As SecurityRole = SecurityRole.GetSecurityRoles(0).Single(Function(r) r.Role = name)
        Assert.True(role.IsPublisher)
        ' The scheduler box was not posted, so that right was not granted.
        Assert.False(role.IsScheduler)

        client.Get("/EditRole.aspx?Role=" & role.ID)
        Assert.Contains("Edit Role for " & name, client.Html)
        ' The edit form comes back with the publisher box checked, so BrowserFields posts it again
        ' along with the newly checked scheduler box.
        Submit(client, New Dictionary(Of String, String) From {{"ASPxmemoDescription", "changed"}, {"ASPxchkScheduler", "ASPxchkScheduler"}, {"ASPxbtnSave", "Save"}})
        RSBase.PurgeCache("")
        role = SecurityRole.GetSecurityRoleByID(role.ID)
        Assert.Equal("changed", role.Description)
        ' Both flags being true shows that the first save's right survived the second save.
        Assert.True(role.IsPublisher AndAlso role.IsScheduler)
        Assert.EndsWith("/Roles.aspx", client.Url)
    End Sub

    <Fact>
    Public Sub UserMovedIntoTheMembersIsSavedInTheRoleAndTheRolesAreListed()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim login As String = NewName("user")
        Dim name As String = NewName("role")
        AddUser(client, login)

        client.Get("/EditRole.aspx?Mode=A")
        ' The list box option's value is an index, found by using the login as the option text,
        ' with whitespace allowed around it.
        Dim index As String = Regex.Match(client.Html, "<option value=""(\d+)"">\s*" & login & "\s*</option>").Groups(1).Value
        ' The first post selects that option and presses the move button; the page answers with
        ' the user in the members list.
        Submit(client, New Dictionary(Of String, String) From {{"ASPxtxtRole", name}, {"lbAvailable", index}, {"btnMoveSelectedItemsToRight", "&gt;"}})
        ' The save posts the form as the move left it.
        Submit(client, New Dictionary(Of String, String) From {{"ASPxbtnSave", "Save"}})

        Assert.EndsWith("/Roles.aspx", client.Url)
        Assert.Contains(">" & name & "</a>", client.Html)
        RSBase.PurgeCache("")
        Dim role As SecurityRole = SecurityRole.GetSecurityRoles(0).Single(Function(r) r.Role = name)
        ' The role holds exactly that one user.
        Assert.Equal({User.GetUserByUserName(login).ID}, UserRoles.GetUserRolesByRoleID(role.ID).Select(Function(r) r.UserID))
    End Sub

    <Fact>
    Public Sub DashboardCountsAndLinksToAUser()
        Dim client As SiteClient = SiteClient.SignedOn()

        client.Get("/AdminDashboard.aspx")

        ' The gauge must show today's run count from the same source. The count is only digits, so
        ' it needs no escaping inside the pattern.
        Assert.Matches("id=""gaugeReportsRun"">\s*<span class=""dxGaugeValue"">" & DocumentUsage.GetDocumentsRunToday() & "<", client.Html)
        ' The dashboard has its own users grid with edit links.
        client.Post(New Dictionary(Of String, String), "gridUsers", RowCommand(client.Html, ">admin<", "btn:btnEditUser:"))
        Assert.EndsWith("/EditUser.aspx", client.Url)
        Assert.Contains("Edit User: admin", client.Html)
    End Sub

    <Fact>
    Public Sub ConnectionIsAddedEncryptedChangedAndDeleted()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim server As String = NewName("SRV")
        ' Encryption is on only for the add; the Finally sets it back to 0 for later tests.
        Dorveno.Common.Utilities.UpdateDorvenoConfig("EncryptPasswords", "1")
        Try
            client.Get("/EditConnection.aspx?Mode=A")
            Submit(client, New Dictionary(Of String, String) From {
                {"ASPxTxtServerName", server}, {"ASPxTxtDatabaseName", "Sales"}, {"ASPxTxtUserID", "report"}, {"ASPxTxtPassword", "secret"}, {"ASPxbtnOk", "OK"}})
        Finally
            Dorveno.Common.Utilities.UpdateDorvenoConfig("EncryptPasswords", "0")
        End Try
        Assert.Contains(">" & server & "<", client.Html)
        RSBase.PurgeCache("")
        Dim added As DataConnection = DataConnection.GetDatabaseConnections(0).Single(Function(c) c.ServerName = server)
        ' The stored text differs from what was typed and decrypts back to it.
        Assert.NotEqual("secret", added.Password)
        Assert.Equal("secret", Dorveno.Common.Crypto.DecryptData(added.Password))

        client.Post(New Dictionary(Of String, String), "gridConnections", RowCommand(client.Html, ">" & server & "<", "btn:btnEdit:"))
        ' Edited with encryption off, and with the password box left as the form posts it.
        Submit(client, New Dictionary(Of String, String) From {{"ASPxTxtDatabaseName", "Sales2"}, {"ASPxbtnOk", "OK"}})
        RSBase.PurgeCache("")
        Dim changed As DataConnection = DataConnection.GetDatabaseConnectionByID(added.ID)
        Assert.Equal("Sales2", changed.DatabaseName)
        ' The stored password must come through the edit unchanged: not cleared, not re-encrypted,
        ' and not replaced with what the form posted.
        Assert.Equal(added.Password, changed.Password)

        ' The delete command comes from the same row.
        client.Post(New Dictionary(Of String, String), "gridConnections", RowCommand(client.Html, ">" & server & "<", "delete:"))
        Assert.DoesNotContain(server, client.Html)
        RSBase.PurgeCache("")
        ' Nothing is found under the old ID.
        Assert.Null(DataConnection.GetDatabaseConnectionByID(added.ID))
    End Sub

    <Fact>
    Public Sub UnknownProductKeyIsSavedAndTheLicenceCheckStays()
        Dim client As SiteClient = SiteClient.SignedOn()
        ' Kept so the Finally can put it back.
        Dim company As String = ReportConstant.GetReportConstant().CompanyName
        client.Get("/EditReportConstants.aspx")
        Try
            ' A product key the licence check does not know, together with a company name change.
            Submit(client, New Dictionary(Of String, String) From {{"ASPxtxtProductKey", "UNKNOWN-KEY"}, {"txtCompanyName", "Test Company"}, {"ASPxbtnSave", "Save"}})
            RSBase.PurgeCache("")
            Dim saved As ReportConstant = ReportConstant.GetReportConstant()
            Assert.Equal("UNKNOWN-KEY", saved.ProductKey)
            Assert.Equal("Test Company", saved.CompanyName)
            Assert.Equal("", New Dorveno.LicenseManager().TrialMessage)   ' the message the page puts into the session

            ' A fresh client with no session signs on as admin and must be refused on licence
            ' grounds. This shows that saving the key did not switch the check off.
            Dim other As New SiteClient
            other.Get("/SignOn.aspx")
            other.Post(New Dictionary(Of String, String) From {{"txtUserID", "admin"}, {"txtPassword", "admin"}, {"btnLogin", "Sign On"}})
            Assert.Contains("Invalid Product License", other.Html)
        Finally
            client.Get("/EditReportConstants.aspx")
            ' Restores an empty key and the old company name through the same page.
            Submit(client, New Dictionary(Of String, String) From {{"ASPxtxtProductKey", ""}, {"txtCompanyName", company}, {"ASPxbtnSave", "Save"}})
        End Try
        RSBase.PurgeCache("")
        ' Confirms the restore worked.
        Assert.Equal("", ReportConstant.GetReportConstant().ProductKey)
    End Sub

    ''' <summary>The selection formula ReportRowSecurity gives the administrator for a report with an Orders.Region field in the root folder.</summary>
    Private Shared Function AdminFormula() As String
        ' A minimal report holding only an Orders table with a Region field, written under a
        ' unique file name.
        Dim rpt As String = Path.Combine(BasePath, NewName("rowsecurity") & ".rpt")
        File.WriteAllText(rpt, "<report title=""Orders""><table name=""Orders""><field name=""Region"" /></table></report>")
        Dim report As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        report.Load(rpt)
        RSBase.PurgeCache("")
        ' Built for the admin user and folder 1. It returns an empty string when no rule applies.
        Return New Dorveno.ReportRowSecurity(report.Database.Tables, "Reports", 1, "", "admin").GetRowSecurity()
    End Function

    <Fact>
    Public Sub RowSecurityRuleChangesTheSelectionFormula()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim value As String = NewName("North")
        ' No rule for this value exists yet, so the formula starts empty.
        Assert.Equal("", AdminFormula())

        client.Get("/EditRowLevelSecurity.aspx?Mode=A&RoleID=1")
        ' A rule on role 1 and folder 1: Orders.Region equal to the unique value.
        Submit(client, New Dictionary(Of String, String) From {
            {"ddlFolderList", "1"}, {"txtDatabaseTable", "Orders"}, {"txtDatabaseColumn", "Region"}, {"ddlOperator", "="}, {"txtSelectionValue", value}, {"dxbtnSave", "Save"}})
        Try
            ' The rule turns into a selection formula with the value in single quotes.
            Assert.Equal("{Orders.Region} = '" & value & "'", AdminFormula())
        Finally
            ' Deleted in the Finally, so a failed check does not leave the rule in place to change
            ' other tests' formulas.
            client.Get("/EditRowLevelSecurity.aspx?Mode=A")
            ' The delete command comes from the rule's row, found by its unique value.
            Submit(client, New Dictionary(Of String, String), "gridRowSecurity", RowCommand(client.Html, value, "Delete$"))
        End Try
        Assert.DoesNotContain(value, client.Html)
        ' With the rule gone, the formula is empty again.
        Assert.Equal("", AdminFormula())
    End Sub

    <Fact>
    Public Sub TrustedSystemIsAddedOnceAndMapsAUser()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim system As String = NewName("sys")
        client.Get("/TrustedSystems.aspx")
        ' "new" opens an insert row; "update" posts its two editors, the system name and the
        ' return URL.
        client.Post(New Dictionary(Of String, String), "grdTrustedSystems", "new")
        client.Post(New Dictionary(Of String, String) From {{"grdTrustedSystems$ed0", system}, {"grdTrustedSystems$ed1", "http://localhost/back"}}, "grdTrustedSystems", "update")
        Assert.Contains(">" & system & "<", client.Html)
        ' The same name a second time must be refused.
        client.Post(New Dictionary(Of String, String), "grdTrustedSystems", "new")
        client.Post(New Dictionary(Of String, String) From {{"grdTrustedSystems$ed0", system}, {"grdTrustedSystems$ed1", "x"}}, "grdTrustedSystems", "update")
        Assert.Contains("System Name Already Exists", client.Html)

        client.Get("/TrustedUsers.aspx?SystemName=" & system)
        ' The footer's controls share a generated prefix such as "grdTrustedUsers$ctl03$", read
        ' here from the add-user text box's name.
        Dim footer As String = Regex.Match(client.Html, "name=""(grdTrustedUsers\$ctl\d+\$)txtAddIncomingUser""").Groups(1).Value
        ' The footer's add button is the post's target.
        client.Post(New Dictionary(Of String, String) From {{footer & "txtAddIncomingUser", "ext7"}, {footer & "ddlAddUserIdList", "1"}}, footer & "btnAddTrustedUser")

        Assert.Contains("<td>ext7</td>", client.Html)
        Dim mapped As TrustedUsers = TrustedUsers.GetTrustedUsers(system).Single()
        Assert.Equal("ext7", mapped.TrustedSystemUserID)
        ' The mapping ties the outside user ID to the site's user 1.
        Assert.Equal(1, mapped.DorvenoUserID)
    End Sub

    <Fact>
    Public Sub TraceLogIsListedAndDownloaded()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim name As String = NewName("trace") & ".txt"
        ' Written with an LF line end into the Data folder that the page lists.
        File.WriteAllText(Path.Combine(BasePath, "Data", name), "first line" & vbLf)

        client.Get("/TraceLogs.aspx")
        Assert.Contains("href=""DownloadLog.aspx?FileName=" & name & """", client.Html)
        client.Get("/DownloadLog.aspx?FileName=" & name)
        ' The download returns the file's content unchanged, line end included.
        Assert.Equal("first line" & vbLf, client.Html)
    End Sub

    <Fact>
    Public Sub PrintExportRestrictionIsListedAndDeleted()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim file As String = NewName("restricted") & ".rpt"
        ' Only a document row is made; the restriction below ties it to admin.
        Dim docID As Integer = Document.InsertDocument(New Document(0, 1, file, file, "", "Crystal Report", "Tester", "tester@localhost", "", True, "admin", Now))
        Dim userID As Integer = User.GetUserByUserName("admin").ID
        ' The two flags appear as No and Yes in the row checked below.
        Dorveno.RestrictedReport.InsertIntoDB(docID, userID, False, True)

        client.Get("/PrintExport.aspx")
        ' Regex.Escape keeps the dot in the file name from matching any character.
        Assert.Matches("<td>admin</td><td>" & Regex.Escape(file) & "</td><td>No</td><td>Yes</td>", client.Html)
        ' The postback target is the first argument of the row's __doPostBack call, and no
        ' argument is posted.
        client.Post(New Dictionary(Of String, String), Regex.Match(Row(client.Html, file), "__doPostBack\(&#39;([^&]+)&#39;").Groups(1).Value)

        Assert.DoesNotContain(file, client.Html)
        ' The restriction is gone from the database too.
        Assert.False(Dorveno.RestrictedReport.ExistsInDB(userID, docID))
    End Sub

    <Fact>
    Public Sub ExportFolderIsAddedAndDeleted()
        Dim client As SiteClient = SiteClient.SignedOn()
        ' A unique path, which is never created on disk.
        Dim folder As String = "/srv/" & NewName("exports")
        client.Get("/ExportFolders.aspx")
        client.Post(New Dictionary(Of String, String), "grdExportFolders", "new")
        client.Post(New Dictionary(Of String, String) From {{"grdExportFolders$ed0", folder}}, "grdExportFolders", "update")

        Assert.Contains(">" & folder & "<", client.Html)
        RSBase.PurgeCache("")
        Dim added As ExportFolder = ExportFolder.GetExportFolders().Single(Function(f) f.FolderPath = folder)
        ' The expected AddedBy text for the signed-on administrator.
        Assert.Equal("Portal Administrator", added.AddedBy)

        client.Post(New Dictionary(Of String, String), "grdExportFolders", RowCommand(client.Html, ">" & folder & "<", "delete:"))
        Assert.DoesNotContain(folder, client.Html)
        RSBase.PurgeCache("")
        Assert.Null(ExportFolder.GetExportFolderByID(added.ID))
    End Sub

    <Fact>
    Public Sub SaveChangesTheUserTheFormWasOpenedForNotTheOneOpenedLast()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim first As String = NewName("user")
        Dim second As String = NewName("user")
        AddUser(client, first)
        AddUser(client, second)
        ' Kept so the second edit can start from the same list, as a second tab would.
        Dim list As String = client.Html, listUrl As String = client.Url

        client.Post(New Dictionary(Of String, String), "gridUsers", RowCommand(list, ">" & first & "<", "btn:btnEditUser:"))
        Dim firstForm As String = client.Html, firstUrl As String = client.Url
        client.Html = list : client.Url = listUrl                  ' a second tab opens the other user
        client.Post(New Dictionary(Of String, String), "gridUsers", RowCommand(list, ">" & second & "<", "btn:btnEditUser:"))
        client.Html = firstForm : client.Url = firstUrl            ' back to the first tab, which is saved
        ' The save is posted from the first form's fields, so the page must take the user to save
        ' from what that form posted, not from the last user opened.
        Submit(client, New Dictionary(Of String, String) From {{"txtFirstName", "First"}, {"btnSave", "Save"}})

        RSBase.PurgeCache("")
        Assert.Equal("First", User.GetUserByUserName(first).FirstName)
        ' The second user keeps the first name that AddUser gave it.
        Assert.Equal("Test", User.GetUserByUserName(second).FirstName)
    End Sub

    <Fact>
    Public Sub CopyWithAnExistingLoginIsRefused()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim login As String = NewName("user")
        AddUser(client, login)

        client.Post(New Dictionary(Of String, String), "gridUsers", RowCommand(client.Html, ">" & login & "<", "btn:btnCopy:"))
        ' The copy is saved without changing its login.
        Submit(client, New Dictionary(Of String, String) From {{"txtUserName", login}, {"btnSave", "Save"}})

        Assert.Contains("<li>This login already exists.</li>", client.Html)
        RSBase.PurgeCache("")
        Assert.Single(User.GetAllUsers(0).Where(Function(u) u.UserLogin = login))
    End Sub

    <Fact>
    Public Sub TraceLogsAfterTheSessionEndedGoesToSignOn()
        Dim client As SiteClient = SiteClient.SignedOn()
        ' Ends the signed-on session.
        client.Get("/TestSignOn.aspx?end=1")
        client.Get("/TraceLogs.aspx")
        ' The page sends the user to sign on instead of serving the logs.
        Assert.Contains("/SignOn.aspx", client.Url)
    End Sub

    <Fact>
    Public Sub ConnectionsAndUsersRefuseAPostbackOfAUserWhoIsNoAdministrator()
        Dim admin As SiteClient = SiteClient.SignedOn()
        Dim server As String = NewName("SRV")
        ' The admin first adds a connection, so the viewer's responses can be checked for it.
        admin.Get("/EditConnection.aspx?Mode=A")
        Submit(admin, New Dictionary(Of String, String) From {{"ASPxTxtServerName", server}, {"ASPxTxtDatabaseName", "Sales"}, {"ASPxbtnOk", "OK"}})
        Assert.Contains(">" & server & "<", admin.Html)

        Dim viewer As SiteClient = SiteClient.SignedOn(NewUserInRole(4))   ' the seeded Viewer role
        For Each page As String In {"Connections", "Users"}
            viewer.Get("/" & page & ".aspx")
            ' The plain request is refused.
            Assert.Contains("/ApplicationError.aspx?Error=022", viewer.Url)
            viewer.Url = SiteClient.SiteUrl & "/" & page & ".aspx" : viewer.Html = ""   ' a grid postback sent straight to the page
            ' A grid sort postback must be refused as well, not carried out.
            viewer.Post(New Dictionary(Of String, String), "grid" & page, "sort:0")
            Assert.Contains("/ApplicationError.aspx?Error=022", viewer.Url)
            ' Neither the connection nor the admin's login may appear in the response.
            Assert.DoesNotContain(">" & server & "<", viewer.Html)
            Assert.DoesNotContain(">admin<", viewer.Html)
        Next
    End Sub

    <Fact>
    Public Sub AdministratorWhoIsNoSuperUserEditsOnlyTheRolesAssignedToTheirRole()
        ' A role for administrators who are not super users.
        Dim adminRole As Integer = SecurityRole.InsertSecurityRole(NewName("admins"), "", False, True, False, False, 0)
        Dim assigned As String = NewName("role")
        Dim assignedRole As Integer = SecurityRole.InsertSecurityRole(assigned, "", False, False, True, False, 0)
        ' Assigns the second role to the admin role, so that its administrators manage it.
        UserRoles.InsertUserRole(adminRole, 0, assignedRole, 0, "admin")
        Dim client As SiteClient = SiteClient.SignedOn(NewUserInRole(adminRole))

        ' The assigned role opens for editing.
        client.Get("/EditRole.aspx?Role=" & assignedRole)
        Assert.Contains("Edit Role for " & assigned, client.Html)
        client.Get("/EditRole.aspx?Role=1")   ' the seeded super-user role
        Assert.Contains("/ApplicationError.aspx?Error=022", client.Url)
        Assert.DoesNotContain("Edit Role for Administrator", client.Html)
    End Sub

    <Fact>
    Public Sub RoleSavedByAnAdministratorWhoIsNoSuperUserKeepsTheMembersTheyDoNotSee()
        Dim adminRole As Integer = SecurityRole.InsertSecurityRole(NewName("admins"), "", False, True, False, False, 0)
        Dim assignedRole As Integer = SecurityRole.InsertSecurityRole(NewName("role"), "", False, False, True, False, 0)
        UserRoles.InsertUserRole(adminRole, 0, assignedRole, 0, "admin")
        ' A member of the assigned role who is also assigned to the admin role.
        Dim shown As Integer = User.GetUserByUserName(NewUserInRole(assignedRole)).ID
        UserRoles.InsertUserRole(adminRole, 0, 0, shown, "admin")   ' assigned to the admin role: its administrators see this user
        ' A second member, not assigned to the admin role.
        Dim unseen As Integer = User.GetUserByUserName(NewUserInRole(assignedRole)).ID
        Dim client As SiteClient = SiteClient.SignedOn(NewUserInRole(adminRole))

        client.Get("/EditRole.aspx?Role=" & assignedRole)
        ' Saves the role without changes.
        Submit(client, New Dictionary(Of String, String) From {{"ASPxbtnSave", "Save"}})

        Assert.EndsWith("/Roles.aspx", client.Url)
        RSBase.PurgeCache("")
        ' Sorted by ID so the comparison ignores order. Both members must remain, including the
        ' one the form did not show.
        Assert.Equal({shown, unseen}, UserRoles.GetUserRolesByRoleID(assignedRole).Select(Function(r) r.UserID).OrderBy(Function(id) id))
    End Sub

    <Fact>
    Public Sub PickListTestOfANewDynamicParameterReadsTheChosenConnection()
        Dim client As SiteClient = SiteClient.SignedOn()
        Dim dsn As String = NewName("Regions")
        Dim database As String = Path.Combine(BasePath, dsn & ".sqlite")
        ' A SQLite database holding one region row, reached through the SQLite ODBC driver.
        Using connection As New Odbc.OdbcConnection("Driver=SQLite3;Database=" & database)
            connection.Open()
            Call New Odbc.OdbcCommand("CREATE TABLE Regions (Code TEXT, Name TEXT)", connection).ExecuteNonQuery()
            Call New Odbc.OdbcCommand("INSERT INTO Regions VALUES ('North', 'Northern region')", connection).ExecuteNonQuery()
        End Using
        ' Appends a DSN section and keeps the file's earlier sections.
        File.AppendAllText(Environment.GetEnvironmentVariable("ODBCINI"), vbLf & "[" & dsn & "]" & vbLf & "Driver=SQLite3" & vbLf & "Database=" & database & vbLf)
        client.Get("/EditConnection.aspx?Mode=A")   ' a pick-list connection (type 1) on a DSN (data source 3)
        client.Post(New Dictionary(Of String, String) From {{"cboConnectionType", "1"}, {"ASPxTxtServerName", dsn}, {"cboDataSource", "3"}, {"ASPxbtnOk", "OK"}})
        Dim docID As Integer = Document.InsertDocument(New Document(0, 1, "regions.rpt", NewName("regions"), "", "Crystal Report", "Tester", "tester@localhost", "", True, "admin", Now))

        client.Get("/EditDynamicParameter.aspx?Mode=A&ReportId=" & docID)   ' a new parameter: none is stored yet
        ' The connection ID is read from the server drop-down option that shows the DSN name.
        Dim connectionID As String = Regex.Match(client.Html, "<option value=""(\d+)"">" & dsn & "<").Groups(1).Value
        ' The columns are aliased ValueColumn and DescriptionColumn, and the test button is the
        ' post's target.
        client.Post(New Dictionary(Of String, String) From {{"ddlServerName", connectionID}, {"txtSQL", "SELECT Code AS ValueColumn, Name AS DescriptionColumn FROM Regions"}}, "btnTestPickList")

        ' The pick list shows one option per row, with its value from Code and its text from Name.
        Assert.Contains("value=""North"">Northern region</option>", client.Html)
    End Sub

End Class
