<%@ Page %>
<%-- Test-only page, copied into the tests' copy of the site by tests/run.sh: holds a signed-on session
     (Session "RSUser" and "UserID" and the forms cookie, as EVSATOWebLogin sets them) for the user
     named by ?login=, so that the tests begin behind the licence check; ?end=1 ends the session. --%>
<script runat="server">
protected override void OnLoad(EventArgs e)
{
    if (Request.QueryString["end"] != null) { Session.Abandon(); Response.Write("ended " + Session.SessionID); return; }
    FenreNix.User user = FenreNix.User.GetUserByUserName(Request.QueryString["login"]);
    Session["RSUser"] = user;
    Session["UserID"] = user.ID;
    System.Web.Security.FormsAuthentication.SetAuthCookie(user.UserLogin, false);
    Response.Write("signed on " + user.ID + " " + Session.SessionID);
}
</script>
