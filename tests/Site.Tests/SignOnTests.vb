''' <summary>
''' Tests that drive the running site over HTTP through SiteClient, each with its own client and so
''' its own cookie session. Some tests sign on through SignOn.aspx and expect the licence check to
''' refuse them. Others start already signed on through SiteClient.SignedOn. Several tests also call
''' FenreNix shared methods directly to seed or inspect data: trusted systems and users,
''' logged-in-user rows, and documents.
''' </summary>
Public Class SignOnTests

    <Fact>
    Public Sub DefaultPageSendsAnAnonymousUserToSignOn()
        Dim client As New SiteClient
        client.Get("/Default.aspx")
        Assert.Contains("/SignOn.aspx", client.Url)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Dim client As New SiteClient
        ' Post sends back the hidden fields of the page last fetched, so this Get must come first.
        client.Get("/SignOn.aspx")
        client.Post(New Dictionary(Of String, String) From {{"txtUserID", "admin"}, {"txtPassword", "wrong"}, {"btnLogin", "Sign On"}})
        Assert.Contains("Invalid log in credentials.", client.Html)
    End Sub

    <Fact>
    Public Sub RightPasswordMeetsTheLicenceCheck()
        Dim client As New SiteClient
        client.Get("/SignOn.aspx")
        client.Post(New Dictionary(Of String, String) From {{"txtUserID", "admin"}, {"txtPassword", "admin"}, {"btnLogin", "Sign On"}})
        ' Correct credentials pass the password check and reach the licence check, which refuses
        ' them and leaves the client on the sign-on page.
        Assert.Contains("Invalid Product License", client.Html)
        Assert.Contains("/SignOn.aspx", client.Url)
    End Sub

    <Fact>
    Public Sub QueryStringAndTrustedSystemSignOnTakeTheSamePath()
        Dim client As New SiteClient
        client.Get("/SignOn.aspx?UID=admin&PWD=admin")
        Assert.Contains("Invalid Product License", client.Html)
        ' A System value that is not registered is answered with a redirect whose URL carries
        ' Error=031.
        client.Get("/SignOn.aspx?System=Unknown&TSUID=7")
        Assert.Contains("Error=031", client.Url)
        ' Registering Payroll and mapping its user p-42 to admin's ID lets the trusted sign-on
        ' reach the same licence check as UID/PWD.
        FenreNix.TrustedSystems.InsertTrustedSystem("Payroll", "http://payroll.example/")
        FenreNix.TrustedUsers.InsertTrustedUser("Payroll", "p-42", FenreNix.User.GetUserByUserName("admin").ID)
        client.Get("/SignOn.aspx?System=Payroll&TSUID=p-42")
        Assert.Contains("Invalid Product License", client.Html)
    End Sub

    <Fact>
    Public Sub ApplicationErrorExplainsTheCode()
        Dim client As New SiteClient
        client.Get("/ApplicationError.aspx?Error=017")
        Assert.Contains("Error 017 - Invalid Product License", client.Html)
    End Sub

    <Fact>
    Public Sub SignedOnSessionReachesHome()
        Dim client As SiteClient = SiteClient.SignedOn()
        client.Get("/Home.aspx")
        Assert.EndsWith("/Home.aspx", client.Url)
        Assert.Contains("id=""RadTreeFolders""", client.Html)
    End Sub

    <Fact>
    Public Sub SessionEndRemovesTheLoggedInUsersRow()
        Dim client As SiteClient = SiteClient.SignedOn()
        ' TestSignOn writes "signed on <id> <sessionID>", so the last space-separated token is the
        ' session ID.
        Dim sessionID As String = client.Html.Split(" "c).Last().Trim()
        FenreNix.LoggedInUsers.InsertLoggedInUser(sessionID, "admin")
        Assert.True(FenreNix.LoggedInUsers.IsLoggedIn(sessionID))
        client.Get("/TestSignOn.aspx?end=1")
        ' The cache is purged before the check, so IsLoggedIn is not answered from an earlier
        ' cached result.
        FenreNix.BizObject.PurgeCacheItems("")
        Assert.False(FenreNix.LoggedInUsers.IsLoggedIn(sessionID))
    End Sub

    <Fact>
    Public Sub DirectLinkRunsAsTheNamedUserOnlyInThatUsersSession()
        Dim admin As SiteClient = SiteClient.SignedOn()
        ' The random eight-character suffix keeps folder names from clashing across runs.
        Dim folder As String = "SignOnTests " & Guid.NewGuid.ToString("N").Substring(0, 8)
        admin.Get("/EditFolders.aspx?Mode=A")
        admin.Post(New Dictionary(Of String, String) From {{"txtFolderName", folder}, {"RadTreeFolders$chk", "0"}, {"btnSave", "Save"}})
        ' The new folder's ID is taken from the redirect URL, so nodeValue=F12 gives 12.
        Dim folderID As Integer = CInt(Text.RegularExpressions.Regex.Match(admin.Url, "nodeValue=F(\d+)").Groups(1).Value)
        IO.File.WriteAllText(IO.Path.Combine(Configuration.ConfigurationManager.AppSettings("BasePath"), "ReportFolders", folder, "orders.rpt"),
            "<report title=""Orders""><table name=""Orders""><field name=""Region""/></table><rows><row Orders.Region=""Upland""/></rows></report>")
        Dim docID As Integer = FenreNix.Document.InsertDocument(New FenreNix.Document(0, folderID, "orders.rpt", "Orders", "Orders", "Crystal Report", "Tester", "tester@localhost", "", True, "admin", Now))

        admin.Get("/crviewer.aspx?DocID=" & docID & "&User=admin")
        Assert.Contains("<td>Upland</td>", admin.Html)
        Dim visitor As New SiteClient
        ' The visitor has no session, so the same link naming admin redirects to Error=003 and the
        ' report rows are not shown.
        visitor.Get("/crviewer.aspx?DocID=" & docID & "&User=admin")
        Assert.Contains("/ApplicationError.aspx?Error=003&", visitor.Url)
        Assert.DoesNotContain("<td>Upland</td>", visitor.Html)
    End Sub

End Class
