''' <summary>
''' Test-only page (TestSignOn.aspx), copied with this assembly into the tests' copy of the site by
''' tests/run.sh: holds a signed-on session (Session "RSUser" and "UserID" and the forms cookie, as
''' EVSATOWebLogin sets them) for the user named by ?login=, so that the tests begin behind the licence
''' check; ?end=1 ends the session.
''' </summary>
Public Class TestSignOn
    Inherits System.Web.UI.Page

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If Request.QueryString("end") IsNot Nothing Then
            Session.Abandon()
            Response.Write("ended " & Session.SessionID)
            Return
        End If
        Dim user As FenreNix.User = FenreNix.User.GetUserByUserName(Request.QueryString("login"))
        Session("RSUser") = user
        Session("UserID") = user.ID
        System.Web.Security.FormsAuthentication.SetAuthCookie(user.UserLogin, False)
        Response.Write("signed on " & user.ID & " " & Session.SessionID)
    End Sub

End Class
