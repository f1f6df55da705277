Imports System.Web.Security
Imports EVSATOWebLogin = Dorveno.EVSATOWebLogin

Public Class SignOn
    Inherits System.Web.UI.Page

#Region " Login Page Declarations "

    ''' <summary>
    ''' Runs on every request, including a postback before btnLogin_Click. It fills the page text,
    ''' tries any query-string or trusted-system login, and then sets the message rows from the
    ''' license state. Messages from the click handler are applied after it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Get the report constants
        Dim rptCon As FenreNix.ReportConstant = FenreNix.ReportConstant.GetReportConstant

        ' The title gets a prefix only when a product name is configured; a name X gives "X :: "
        ' followed by the existing title.
        If rptCon.ProductName.Trim.Length > 0 Then
            Page.Title = rptCon.ProductName & " :: " & Page.Title
        End If

        lblFooter1.Text = rptCon.HelpLine

        lblFooter2.Text = rptCon.FooterText

        ' Get the links
        Dim allLinks As List(Of FenreNix.Link) = FenreNix.Link.GetLinks()
        ctlLinks.DataSource = allLinks
        ctlLinks.DataBind()

        ' The trial text saved to session at the end of an earlier load is shown in the third
        ' footer. A missing or blank value clears it.
        If Not Session("TrialMessage") Is Nothing Then
            If Session("TrialMessage").ToString.Trim.Length > 0 Then
                lblFooter3.Text = Session("TrialMessage").ToString.Trim
            Else
                lblFooter3.Text = ""
            End If
        Else
            lblFooter3.Text = ""
        End If

        ' Check to see if we have query string parameters
        Dim uid As String = Request.QueryString("UID")
        Dim pwd As String = Request.QueryString("PWD")
        Dim report As String = Request.QueryString("Rpt")
        Dim folder As String = Request.QueryString("Folder")
        Dim user As String = Request.QueryString("User")

        ' It is created before any login attempt so that its trial message can be used by the
        ' trusted-system branch and by the license check further down.
        Dim mgr As Dorveno.LicenseManager = New Dorveno.LicenseManager

        ' Pressing Enter in the form submits through the login button.
        Form.DefaultButton = btnLogin.UniqueID

        ' Check for query string arguements and attempt to log in the user
        If uid <> Nothing And pwd <> Nothing Then
            Call AttemptLogIn(uid, pwd)
        End If

        ' This second link form also names a report and a folder, but only User and PWD are used
        ' to log in. If UID is present as well, both attempts run in turn.
        If report <> Nothing And folder <> Nothing And user <> Nothing And pwd <> Nothing Then
            Call AttemptLogIn(user, pwd)
        End If

        ' This section handles TrustedLogIns from other systems

        Dim SystemName As String = Request.QueryString("System")
        Dim TSUserID As String = Request.QueryString("TSUID")

        ' Trusted login maps the calling system and its user ID to a local user. No password is
        ' checked in this branch.
        If SystemName <> Nothing And TSUserID <> Nothing Then

            If Dorveno.RSCommon.IsTraceLogOn Then
                Dim log As EVSATOLog = New EVSATOLog
                Dim msg As String = "TrustedSystem: " & SystemName & " UserID: " & TSUserID
                log.WriteEntry("Trusted System Login Attempt", "Trusted System", msg)
                log.Close()
            End If

            Dim tsUser As New FenreNix.TrustedUsers

            ' Response.Redirect ends the response, so an unknown system or an unmapped user stops
            ' processing here with error 031 or 032.
            If FenreNix.TrustedSystems.DoesTrustedSystemExists(SystemName) = False Then
                Response.Redirect("ApplicationError.aspx?Error=031&Page=SignOn.aspx")
            End If

            If FenreNix.TrustedUsers.DoesTrustedUserExists(SystemName, TSUserID) = False Then
                Response.Redirect("ApplicationError.aspx?Error=032&Page=SignOn.aspx")
            End If

            tsUser = FenreNix.TrustedUsers.GetTrustedUserBySystemNameTrustedSystemUserID(SystemName, TSUserID)

            Dim msg2 As String = ""
            ' A mapped user whose local ID is 0 gets no login attempt and falls through to the
            ' license check.
            If tsUser.DorvenoUserID <> 0 Then
                Dim EVSATOWeb As New Dorveno.EVSATOWebLogin(tsUser.DorvenoUserID)
                Select Case EVSATOWeb.LoginResult
                    Case EVSATOWebLogin.LoginStatus.NotActive
                        ErrorMessageRow.Visible = True
                        ctlErrorMsg.InnerHtml = "This user is not active"
                    Case EVSATOWebLogin.LoginStatus.LoginSucceeded
                        ' The non-persistent auth cookie is issued under the trusted system's user
                        ' ID, not the local numeric ID. The redirect then ends the response.
                        FormsAuthentication.SetAuthCookie(TSUserID, False)
                        Response.Redirect("Home.aspx")
                    Case EVSATOWebLogin.LoginStatus.AuthenticationFailed
                        ctlErrorMsg.InnerHtml = "* Invalid log in credentials."
                    Case EVSATOWebLogin.LoginStatus.InvalidProductKey
                        msg2 = "Invalid Product License<br /><br />You do not have a valid license to use this software."
                        ctlErrorMsg2.InnerHtml = msg2
                        TrialMessageRow.Visible = False
                    Case EVSATOWebLogin.LoginStatus.TrialLicenseExpired
                        ctlErrorMsg2.InnerHtml = ""
                        ErrorMessageRow.Visible = False
                        TrialMsgCell.InnerHtml = mgr.TrialMessage
                        TrialMessageRow.Visible = True
                End Select
            End If
        End If

        ' This runs after all login attempts, so every branch leaves ErrorMessageRow hidden.
        ' TrialMessageRow shows only for an expired or a running trial, and these settings replace
        ' the rows set above.
        If mgr.TrialLicenseIsExpired Then
            TrialMsgCell.InnerHtml = mgr.TrialMessage
            ErrorMessageRow.Visible = False
            TrialMessageRow.Visible = True
        ElseIf mgr.IsTrial Then
            TrialMsgCell.InnerHtml = mgr.TrialMessage
            TrialMessageRow.Visible = True
            ErrorMessageRow.Visible = False
        Else
            ErrorMessageRow.Visible = False
            TrialMessageRow.Visible = False
        End If

        ' The shown trial text, or an empty string, is kept in session for the next load, where
        ' the footer block at the top of this method reads it back.
        If TrialMessageRow.Visible Then
            Session.Add("TrialMessage", TrialMsgCell.InnerHtml)
        Else
            Session.Add("TrialMessage", "")
        End If


        SetFocus(txtUserID)

    End Sub

    ''' <summary>
    ''' Checks the user by ID alone and maps the result to the same messages as the password
    ''' overload. On success, forms authentication redirects away from the login page.
    ''' </summary>
    Private Sub AttemptLogIn(ByVal UserID As String)
        Dim EVSATOWeb As New EVSATOWebLogin(UserID)
        Dim msg As String = ""
        Dim mgr As Dorveno.LicenseManager = New Dorveno.LicenseManager

        Select Case EVSATOWeb.LoginResult
            Case Dorveno.EVSATOWebLogin.LoginStatus.NotActive
                ErrorMessageRow.Visible = True
                ctlErrorMsg.InnerHtml = "This user is not active"
            Case Dorveno.EVSATOWebLogin.LoginStatus.LoginSucceeded
                ' An exception during the redirect is written with its stack trace to the log and
                ' is not rethrown, so the page still renders.
                Try
                    FormsAuthentication.RedirectFromLoginPage(UserID, False)
                Catch ex As Exception
                    Dim msgLog As EVSATOLog = New EVSATOLog
                    msgLog.WriteEntry("AttemptLogin(UserID)", "Error: ", ex.Message)
                    msgLog.WriteEntry("Stack Trace", "Error: ", ex.StackTrace)
                    msgLog.Close()
                End Try
            Case Dorveno.EVSATOWebLogin.LoginStatus.AuthenticationFailed
                ErrorMessageRow.Visible = True
                ctlErrorMsg.InnerHtml = "Invalid log in credentials."
            Case Dorveno.EVSATOWebLogin.LoginStatus.InvalidProductKey
                msg = "Invalid Product License<br /><br />You do not have a valid license to use this software."
                ctlErrorMsg2.InnerHtml = msg
                TrialMessageRow.Visible = False
            Case Dorveno.EVSATOWebLogin.LoginStatus.TrialLicenseExpired
                ' With a TrialLength of 30 this reads "Your 30 day trial license has expired."
                msg = "Your " & mgr.TrialLength & " day trial license has expired."
                ctlErrorMsg2.InnerHtml = ""
                ErrorMessageRow.Visible = False
                TrialMsgCell.InnerHtml = msg
                TrialMessageRow.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Used by the login button and by the query-string links. Trace comments mark each stage, but
    ''' only while tracing is on.
    ''' </summary>
    Private Sub AttemptLogIn(ByVal UserId As String, ByVal Password As String)
        ' Attempt to log the user in

        If Dorveno.Common.Utilities.IsTraceLogOn Then
            Dim logBegin As New EVSATOLog
            logBegin.WriteComment("Beginning of Login")
            logBegin.Close()
        End If

        ' The constructor does the credential check, and LoginResult carries the outcome that is
        ' read below.
        Dim EVSATOWeb As New EVSATOWebLogin(UserId, Password)

        If Dorveno.Common.Utilities.IsTraceLogOn Then
            Dim logAfter As New EVSATOLog
            logAfter.WriteComment("After Login Attempt")
            logAfter.Close()
        End If

        Dim msg As String = ""

        Dim mgr As Dorveno.LicenseManager = New Dorveno.LicenseManager

        If Dorveno.Common.Utilities.IsTraceLogOn Then
            Dim logLicense As New EVSATOLog
            logLicense.WriteComment("After License Manager")
            logLicense.WriteComment("Login Result" & EVSATOWeb.LoginResult)
            logLicense.Close()
        End If

        Select Case EVSATOWeb.LoginResult
            Case Dorveno.EVSATOWebLogin.LoginStatus.NotActive
                ErrorMessageRow.Visible = True
                ctlErrorMsg.InnerHtml = "This user is not active"
            Case Dorveno.EVSATOWebLogin.LoginStatus.LoginSucceeded
                Try
                    FormsAuthentication.RedirectFromLoginPage(UserId, False)
                Catch ex As Exception
                    Dim log As EVSATOLog = New EVSATOLog
                    log.WriteEntry("AttemptLogin(UserID, Password)", "Error: ", ex.Message)
                    log.WriteEntry("Stack Trace", "Error: ", ex.StackTrace)
                    log.Close()
                End Try
            Case Dorveno.EVSATOWebLogin.LoginStatus.AuthenticationFailed
                ErrorMessageRow.Visible = True
                ctlErrorMsg.InnerHtml = "Invalid log in credentials."
            ' A license error uses the second message control and hides the trial row; it does not
            ' make ErrorMessageRow visible.
            Case Dorveno.EVSATOWebLogin.LoginStatus.InvalidProductKey
                msg = "Invalid Product License<br /><br />You do not have a valid license to use this software."
                ctlErrorMsg2.InnerHtml = msg
                TrialMessageRow.Visible = False
            Case Dorveno.EVSATOWebLogin.LoginStatus.TrialLicenseExpired
                msg = "Your " & mgr.TrialLength & " day trial license has expired."
                ctlErrorMsg2.InnerHtml = ""
                ErrorMessageRow.Visible = False
                TrialMsgCell.InnerHtml = msg
                TrialMessageRow.Visible = True
        End Select

        If Dorveno.Common.Utilities.IsTraceLogOn Then
            Dim logEndLogin As New EVSATOLog
            logEndLogin.WriteComment("End of Login" & EVSATOWeb.LoginResult)
            logEndLogin.Close()
        End If

    End Sub

    ''' <summary>
    ''' Page_Load has already run for this postback, so its row visibility is in place. This
    ''' attempt's messages are applied on top of it.
    ''' </summary>
    Protected Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Call AttemptLogIn(txtUserID.Text, txtPassword.Text)
    End Sub

#End Region

End Class
