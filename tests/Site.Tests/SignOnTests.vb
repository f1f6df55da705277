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
        client.Get("/SignOn.aspx")
        client.Post(New Dictionary(Of String, String) From {{"txtUserID", "admin"}, {"txtPassword", "wrong"}, {"btnLogin", "Sign On"}})
        Assert.Contains("Invalid log in credentials.", client.Html)
    End Sub

    <Fact>
    Public Sub RightPasswordMeetsTheLicenceCheck()
        Dim client As New SiteClient
        client.Get("/SignOn.aspx")
        client.Post(New Dictionary(Of String, String) From {{"txtUserID", "admin"}, {"txtPassword", "admin"}, {"btnLogin", "Sign On"}})
        Assert.Contains("Invalid Product License", client.Html)
        Assert.Contains("/SignOn.aspx", client.Url)
    End Sub

    <Fact>
    Public Sub QueryStringAndTrustedSystemSignOnTakeTheSamePath()
        Dim client As New SiteClient
        client.Get("/SignOn.aspx?UID=admin&PWD=admin")
        Assert.Contains("Invalid Product License", client.Html)
        client.Get("/SignOn.aspx?System=Unknown&TSUID=7")
        Assert.Contains("Error=031", client.Url)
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
        Dim sessionID As String = client.Html.Split(" "c).Last().Trim()
        FenreNix.LoggedInUsers.InsertLoggedInUser(sessionID, "admin")
        Assert.True(FenreNix.LoggedInUsers.IsLoggedIn(sessionID))
        client.Get("/TestSignOn.aspx?end=1")
        FenreNix.BizObject.PurgeCacheItems("")
        Assert.False(FenreNix.LoggedInUsers.IsLoggedIn(sessionID))
    End Sub

End Class
