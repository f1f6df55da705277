' Wires the ASP.NET application and session events to this reporting site. At startup it registers
' the report storage extensions and prepares the DevExpress report designer and viewer. Each new
' session, unless the request is for the CRViewer.aspx page, checks for product updates. When
' integrated security is configured, it then signs in the Windows account and redirects according
' to the login status. Each request applies the configured control theme, unhandled errors are
' written to the log, and a session's LoggedInUsers row is deleted when that session ends.
Imports System.Web
Imports System.Web.SessionState
Imports System.Security.Principal
Imports Dorveno
Imports FenreNix
Imports DevExpress.XtraReports.Web.Extensions
Imports DevExpress.Web
Imports DevExpress.XtraReports.Web
Imports DevExpress.XtraReports.Web.ReportDesigner

Public Class Global_asax
    Inherits System.Web.HttpApplication

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        ReportStorageWebExtension.RegisterExtensionGlobal(New RSReportStorage(Context))
        ' Lets report designer users define custom SQL queries for their data sources.
        DefaultReportDesignerContainer.EnableCustomSql()
        ASPxWebDocumentViewer.StaticInitialize()
        ReportStorageWebExtension.RegisterExtensionGlobal(New RS24ReportStorage)
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started
        Dim pageName As String
        ' Force a new session (HttpException will be thrown if session goes out of process)
        Try
            ' If reading the session ID throws, the handler returns at once, so neither the update
            ' check nor the Windows sign-in runs for this session.
            Dim id As String = Session.SessionID
        Catch err As Exception
            Exit Sub
        End Try
        ' Takes the last URL segment as the page name. For example, "/site/Reports/CRViewer.aspx"
        ' gives "CRViewer.aspx". Later comparisons lower-case it, so case does not matter.
        pageName = Me.Request.Url.Segments(Me.Request.Url.Segments.Length - 1)
        ' Sessions opened by the viewer page skip both the update check and the integrated sign-in
        ' below.
        If pageName.ToLower <> "crviewer.aspx" Then
            Dim oReportConstants As New FenreNix.ReportConstant
            oReportConstants = FenreNix.ReportConstant.GetReportConstant
            Dim oUpdate As New RSUpdate
            ' The version comes from the assembly that defines ReportConstant. For example,
            ' version 5.2.1 sets Major 5, Minor 2 and Build 1 before CheckForUpdate receives the
            ' product version.
            Dim oAssem As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(oReportConstants.GetType)
            oUpdate.VersionMajor = oAssem.GetName.Version.Major
            oUpdate.VersionMinor = oAssem.GetName.Version.Minor
            oUpdate.VersionBuild = oAssem.GetName.Version.Build
            oUpdate.CheckForUpdate(oReportConstants.ProductVersion)
        End If
        ' The config value defaults to "0", so integrated sign-in only runs when the setting is
        ' present and true.
        If Common.Utilities.GetDorvenoConfigBooleanValue("UseIntegratedSecurity", "0") AndAlso pageName.ToLower <> "crviewer.aspx" Then
            Dim iPos As Integer
            Dim LoginName As String = (New WindowsPrincipal(WindowsIdentity.GetCurrent)).Identity.Name
            iPos = LoginName.IndexOf("\")
            If iPos <> -1 Then
                LoginName = LoginName.Substring(iPos + 1)
            End If
            If RSCommon.IsTraceLogOn Then
                Dim oErrorLog As New EVSATOLog
                oErrorLog.WriteEntry("Global.asax: Session_Start", "Message", "Windows User Name: " & LoginName)
                oErrorLog.Close()
            End If
            ' If integrated security is off for this user, the Else branch sends the request to
            ' SignOn.aspx.
            Dim isWindowsSecurityTurnedOn As Boolean = BLL.User.IsWindowsIntegratedSecurityOn(LoginName)
            If RSCommon.IsTraceLogOn Then
                Dim oErrorLog As New EVSATOLog
                oErrorLog.WriteEntry("Global.asax: Session_Start", "Message", "Windows Integrated Security: " & isWindowsSecurityTurnedOn)
                oErrorLog.Close()
            End If
            If isWindowsSecurityTurnedOn Then
                Dim oWebLogin As New EVSATOWebLogin(LoginName)
                If RSCommon.IsTraceLogOn Then
                    Dim oErrorLog As New EVSATOLog
                    oErrorLog.WriteComment("Login Result: " & oWebLogin.LoginResult.ToString)
                    oErrorLog.Close()
                End If
                ' Only the statuses listed below redirect; LoginSucceeded and any other value let the
                ' request continue.
                Select Case oWebLogin.LoginResult
                    Case EVSATOWebLogin.LoginStatus.LoginSucceeded
                        Exit Select
                    Case EVSATOWebLogin.LoginStatus.NotActive
                        Dim oErrorLog As New EVSATOLog
                        oErrorLog.WriteEntry("Global.asax: Session_Start", "Message", "User (" & LoginName & ") is Not Active")
                        oErrorLog.Close()
                        Response.Redirect("ApplicationError.aspx?Error=033&Page=Global.aspx&User=" & LoginName)
                        Exit Sub
                    Case EVSATOWebLogin.LoginStatus.SessionExpired
                        ' After an expired session, the default and sign-on pages go to Home.aspx,
                        ' while any other page is reloaded at its own path and query.
                        If pageName.ToLower = "default.aspx" Or pageName.ToLower = "signon.aspx" Then
                            Response.Redirect("Home.aspx")
                        Else
                            Response.Redirect(Me.Request.Url.PathAndQuery)
                        End If
                        Exit Sub
                    Case EVSATOWebLogin.LoginStatus.AuthenticationFailed
                        Dim oErrorLog As New EVSATOLog
                        oErrorLog.WriteEntry("Global.asax: Session_Start", "Message", "Login Failed for " & LoginName)
                        oErrorLog.Close()
                        ' ASPNET and NETWORK SERVICE are built-in service account names. Failing
                        ' as one of them goes to error page 016 rather than the sign-on page.
                        If LoginName = "ASPNET" OrElse LoginName = "NETWORK SERVICE" Then
                            Response.Redirect("ApplicationError.aspx?Error=016&Page=Global.aspx&User=" & LoginName)
                        Else
                            Response.Redirect("SignOn.aspx")
                        End If
                        Exit Sub
                    Case EVSATOWebLogin.LoginStatus.InvalidProductKey
                        Dim oErrorLog As New EVSATOLog
                        oErrorLog.WriteEntry("Global.asax: Session_Start", "Message", "Invalid Product Key")
                        oErrorLog.Close()
                        Response.Redirect("ApplicationError.aspx?Error=017&Page=Global.aspx")
                        Exit Sub
                    Case EVSATOWebLogin.LoginStatus.TrialLicenseExpired
                        Dim oErrorLog As New EVSATOLog
                        oErrorLog.WriteEntry("Global.asax: Session_Start", "Message", "Trial License Has Expired")
                        oErrorLog.Close()
                        Response.Redirect("ApplicationError.aspx?Error=018&Page=Global.aspx")
                        Exit Sub
                    Case EVSATOWebLogin.LoginStatus.AllLicensesInUse
                        Dim oErrorLog As New EVSATOLog
                        oErrorLog.WriteEntry("Global.asax: Session_Start", "Message", "All Licenses Are In Use")
                        oErrorLog.Close()
                        Response.Redirect("ApplicationError.aspx?Error=023&Page=Global.aspx")
                        Exit Sub
                End Select
            Else
                Response.Redirect("SignOn.aspx")
            End If
        End If
    End Sub

    Sub Application_PreRequestHandlerExecute(ByVal sender As Object, ByVal e As EventArgs)
        ' This runs before every handler, so a changed Theme setting takes effect on the next
        ' request. It falls back to "Office2010Blue" when the setting is absent.
        ASPxWebControl.GlobalTheme = Common.Utilities.GetDorvenoConfigStringValue("Theme", "Office2010Blue")
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the use
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs; the error is logged and left for the configured error page
        Dim lastError As Exception = Server.GetLastError()
        ' GetLastError can return Nothing, and in that case nothing is logged.
        If lastError IsNot Nothing Then
            Dim oErrorLog As New EVSATOLog
            oErrorLog.WriteEntry("Global.asax: Application_Error", "Message", lastError.ToString)
            oErrorLog.Close()
        End If
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
        Try
            ' Each single quote in the session ID is doubled so it stays inside the SQL string
            ' literal. Any exception here or in the two calls below is swallowed, so ending a
            ' session never raises.
            GeneralSQL.ExecuteNonQuery("DELETE FROM LoggedInUsers WHERE SessionID = '" & Replace(Session.SessionID, "'", "''") & "'")
            Session.Clear()
            Session.Abandon()
        Catch err As Exception
        End Try
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends
    End Sub

End Class
