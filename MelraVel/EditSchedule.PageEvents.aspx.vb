' Runs the schedule editing page: Page_Load checks the signed-on user and their rights, then on
' the first request records the return page in ViewState, builds the folder tree and printers, and
' fills the form for edit, copy or add. Save checks the tree selection, role and email fields,
' stores the job through SaveScheduleJob and redirects back. Cancel redirects back without saving.
' Both buttons read the ViewState keys "ReturnPage" and "Querystring_nodeValue", which are written
' only during the first, non-postback load.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FenreNix
Imports FenreNix.ReportConstant
Imports DevExpress.Web.ASPxGridView
Imports DevExpress.Web
Imports DevExpress.XtraReports.UI

Partial Public Class EditSchedule
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Collects every failed check into one HTML string so that all errors show together. A save
    ''' happens only when the page validators pass and both local flags stay True.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Dim validFromAddress As Boolean = True
        Dim validDocumentSelected As Boolean = True

        Dim validationError As String = ""

        Dim DocumentId As Integer
        ' Only the last checked node's value is kept. Its first character is dropped and the rest
        ' is parsed, so "D42" gives 42. With no checked node, DocumentId stays 0 and the error
        ' below is raised.
        For Each objDocument As Telerik.Web.UI.RadTreeNode In RadTreeFolders.CheckedNodes
            DocumentId = CType(objDocument.Value.Substring(1), Integer)
        Next
        'If no document is selected - set error message
        If DocumentId = 0 Then
            validationError &= "Document must be selected<br />"
            validDocumentSelected = False
        End If

        ' A missing role clears the same flag as a missing document, so either one blocks the
        ' save.
        If ddlRoleList.SelectedItem Is Nothing Then
            validationError &= "Run as Role must be selected<br />"
            validDocumentSelected = False
        End If


        ' The email fields are checked only when email delivery is chosen ("Y"). Otherwise their
        ' labels keep whatever state they had.
        If optIsEmailReport.SelectedValue = "Y" Then

            'If email from address is not inserted - set error message
            If Me.txtMailFrom.Text.Trim.Length = 0 Then
                Me.lblMailFromValidate.Text = "* Required"
                Me.lblMailFromValidate.Visible = True
                validFromAddress = False
                validationError &= "Email From Address Required<br />"
            Else
                Me.lblMailFromValidate.Visible = False
            End If
            ' When rdoIsAlert is "no" and either the role option or a recipient is given, this
            ' hides lblMailToValidate. It adds no error and changes no flag.
            Dim selectedValue As ListEditItem = Me.rdoIsAlert.SelectedItem
            If Not selectedValue Is Nothing Then
                If selectedValue.Value.ToString() = "no" Then
                    If Me.ASPxchkUseRoleForEmail.Checked OrElse Me.txtSendMailTo.Text.Trim.Length <> 0 Then
                        Me.lblMailToValidate.Visible = False
                    End If
                End If
            End If

            ' A missing subject also clears validFromAddress, so that flag covers both the sender
            ' and the subject.
            If Me.txtMailSubject.Text.Trim.Length = 0 Then
                Me.lblMailSubjectValidate.Text = "* Required"
                Me.lblMailSubjectValidate.Visible = True
                validFromAddress = False
                validationError &= "Email Subject Required<br />"
            Else
                Me.lblMailSubjectValidate.Visible = False
            End If
        End If

        ' Validate must run before Page.IsValid is read below. Both summary labels get the same
        ' text, one at the top of the form and one at the bottom.
        Page.Validate()
        If validationError.Trim.Length > 0 Then
            Me.lblValidationSummary.Text = validationError
            Me.lblValidationSummary.Visible = True
            Me.lblValidationSummaryTop.Text = validationError
            Me.lblValidationSummaryTop.Visible = True
        Else
            Me.lblValidationSummary.Text = ""
            Me.lblValidationSummary.Visible = False
            Me.lblValidationSummaryTop.Text = ""
            Me.lblValidationSummaryTop.Visible = False
        End If
        If Page.IsValid Then
            If validFromAddress = True Then
                If validDocumentSelected = True Then

                    SaveScheduleJob()

                    ' ReturnPage is either "ScheduledReports.aspx" or "Home.aspx", set by
                    ' Page_Load on the first load.
                    If Me.ViewState("ReturnPage").ToString.EndsWith("ScheduledReports.aspx") Then
                        Response.Redirect("ScheduledReports.aspx")
                    Else
                        Dim retNodeValue As String = ""
                        If Not Me.ViewState("Querystring_nodeValue") Is Nothing Then
                            retNodeValue = Me.ViewState("Querystring_nodeValue").ToString
                        End If
                        ' A stored tree node value is passed back to Home.aspx in the query
                        ' string, for example "Home.aspx?nodeValue=F7". An empty value goes to
                        ' plain Home.aspx.
                        If retNodeValue.Length > 0 Then
                            Response.Redirect("Home.aspx?nodeValue=" & retNodeValue)
                        Else
                            Response.Redirect("Home.aspx")

                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Uses the same return logic as a successful save, with no validation and no save.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If Me.ViewState("ReturnPage").ToString.EndsWith("ScheduledReports.aspx") Then
            Response.Redirect("ScheduledReports.aspx")
        Else
            Dim retNodeValue As String = ""
            If Not Me.ViewState("Querystring_nodeValue") Is Nothing Then
                retNodeValue = Me.ViewState("Querystring_nodeValue").ToString
            End If
            If retNodeValue.Length > 0 Then
                Response.Redirect("Home.aspx?nodeValue=" & retNodeValue)
            Else
                Response.Redirect("Home.aspx")
            End If
        End If
    End Sub

    Private Sub Page_Load(ByVal Sender As Object, ByVal Args As System.EventArgs) Handles Me.Load
        ''Set the browser page title based on the product label
        Dim productName As String = FenreNix.ReportConstant.GetReportConstantProductName()
        ' A product name of "Acme" turns a title of "Edit" into "Acme :: Edit". A blank name
        ' leaves the title unchanged.
        If productName.Trim.Length > 0 Then
            Page.Title = productName & " :: " & Page.Title
        End If
        ''Add on click event hadler to hide password entries
        btnSave.Attributes("onclick") = "prepareForm();"

        ''Check the current user
        Dim objUser As User = TryCast(Session("RSUser"), User)

        ' A session without an RSUser object is sent to sign-on before any rights check.
        If objUser Is Nothing Then
            Response.Redirect("SignOn.aspx")
        End If

        ' Only super users, administrators and schedulers may stay. Any exception thrown while
        ' checking these rights also leads to error page 021.
        Try
            If Not objUser.IsSuperUser AndAlso
               Not objUser.IsAdministrator AndAlso
               Not objUser.IsScheduler Then
                Response.Redirect("ApplicationError.aspx?Error=021&Page=EditSchedule.aspx")
            End If

        Catch ex As Exception
            Response.Redirect("ApplicationError.aspx?Error=021&Page=EditSchedule.aspx")
        End Try


        ' Setup runs only on the first request, because ViewState and control values carry over on
        ' postbacks.
        If Not Page.IsPostBack Then
            Me.NotSupportedRow.Visible = False
            Dim Mode As String = Request.QueryString("Mode")
            ' A missing Mode falls through to "C", which is the edit path.
            If Mode = Nothing Then Mode = "C"
            ' Coming from ScheduledReports.aspx, the list's rows, page, selected row, search and
            ' sort query values are kept in ViewState. From anywhere else, or with no referrer,
            ' only nodeValue is kept and the return page is Home.aspx.
            If Not Request.UrlReferrer Is Nothing Then
                If Request.UrlReferrer.AbsolutePath.EndsWith("ScheduledReports.aspx") Then
                    Me.ViewState.Add("ReturnPage", "ScheduledReports.aspx")
                    If Not Request.QueryString("rows") Is Nothing Then
                        Me.ViewState.Add("Querystring_rows", Request.QueryString("rows"))
                    End If
                    If Not Request.QueryString("page") Is Nothing Then
                        Me.ViewState.Add("Querystring_page", Request.QueryString("page"))
                    End If
                    If Not Request.QueryString("rowselected") Is Nothing Then
                        Me.ViewState.Add("Querystring_rowselected", Request.QueryString("rowselected"))
                    End If
                    If Not Request.QueryString("search") Is Nothing Then
                        Me.ViewState.Add("Querystring_search", Request.QueryString("search"))
                    End If
                    If Not Request.QueryString("sort") Is Nothing Then
                        Me.ViewState.Add("Querystring_sort", Request.QueryString("sort"))
                    End If
                Else
                    Me.ViewState.Add("ReturnPage", "Home.aspx")
                    If Not Request.QueryString("nodeValue") Is Nothing Then
                        Me.ViewState.Add("Querystring_nodeValue", Request.QueryString("nodeValue"))
                    End If
                End If
            Else
                Me.ViewState.Add("ReturnPage", "Home.aspx")
                If Not Request.QueryString("nodeValue") Is Nothing Then
                    Me.ViewState.Add("Querystring_nodeValue", Request.QueryString("nodeValue"))
                End If
            End If

            ' Builds the folder tree according to the user's rights. Its checked nodes supply the
            ' document id that btnSave_Click reads.
            TreeFunctions.GenerateTreeView(RadTreeFolders, objUser.IsSuperUser, objUser.IsAdministrator, objUser.ID)
            LoadPrinters()
            'Hide the unsubscribe and notification ghost fields
            txtUnsubscribe.Attributes.Add("style", "display: none;")
            txtRunReport.Attributes.Add("style", "display: none;")
            txtEditSchedule.Attributes.Add("style", "display: none;")
            ' Mode "C" edits, "Copy" fills the form from an existing job as a copy, and any other
            ' value sets the defaults for a new schedule.
            If Mode = "C" Then
                ''Setup page for Edit Mode
                PopulateControls(objUser, "edit")

                Dim tabQS As String = Request.QueryString("Tab")
                If tabQS = Nothing Then
                    Me.ASPxPageControl1.ActiveTabIndex = 0
                Else
                    ' The Tab query value is the zero-based tab index, so "Tab=2" opens the third
                    ' tab.
                    Me.ASPxPageControl1.ActiveTabIndex = CType(tabQS, Integer)
                End If
            ElseIf Mode = "Copy" Then
                PopulateControls(objUser, "copy")
            Else
                ''Setup page for Add Mode
                SetDefaultsForAdd()
            End If
        End If
    End Sub

End Class
