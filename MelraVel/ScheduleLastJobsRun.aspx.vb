' Shows a scheduling page that prefixes its title with the product name and keeps the scheduled
' reports list state (rows, page, selected row, search, sort) while the user moves between views.
' Page_Load saves whichever of those query string values exist into ViewState on the first request
' only. The return buttons and the view button later rebuild a query string from ViewState through
' BuildQuerystring and redirect with it, either back to the list or to another view. Because the
' handlers never read the live query string, the values must have been stored on the initial load.
Imports FenreNix

Partial Public Class ScheduleLastJobsRun
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sProductName As String = ReportConstant.GetReportConstantProductName()
        ' Title becomes "P :: T" for product "P" and title "T"; an empty or all-space product name
        ' leaves it as is.
        If sProductName.Trim.Length > 0 Then
            Me.Page.Title = sProductName & " :: " & Me.Page.Title
        End If

        ' Postbacks restore these entries from ViewState, so they are captured only on the first
        ' request.
        If Not Page.IsPostBack Then
            Me.ViewState.Add("ReturnPage", "ScheduledReports.aspx")
            ' Missing parameters are never added, so BuildQuerystring finds Nothing for them and
            ' skips them.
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
        End If
    End Sub

    Private Sub btnReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReturnTop.Click, btnReturnBottom.Click
        Dim sQueryString As String = BuildQuerystring()


        ' An empty result redirects to the bare page name rather than ending the URL with "?".
        If sQueryString.Length > 0 Then
            Response.Redirect("ScheduledReports.aspx?" & sQueryString)
        Else
            Response.Redirect("ScheduledReports.aspx")
        End If

    End Sub

    Private Sub btnOpenView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenView.Click
        'open the view selected in the view dropdown
        Dim sQuerystring As String = BuildQuerystring()
        ' "1" opens the job queue, "2" drops through its empty case to the failed-jobs redirect,
        ' and anything else returns without navigating. Response.Redirect ends the response, so
        ' the "1" branch stops there.
        Select Case ddlViews.SelectedValue
            Case "1"
                Response.Redirect("ScheduleJobQueue.aspx?" & sQuerystring)
            Case "2"
            Case Else
                Exit Sub
        End Select
        'only FailedJobs can be got to from this page
        Response.Redirect("ScheduleFailedJobs.aspx?" & sQuerystring)
    End Sub

    ''' <summary>
    ''' Builds "name=value" pairs in the order rows, page, rowselected, search, sort, adding "&amp;"
    ''' only once the string is non-empty. With page 3 and sort "Name desc" stored, the result is
    ''' "page=3&amp;sort=Name+desc".
    ''' </summary>
    Private Function BuildQuerystring() As String
        Dim sQueryString As String = ""
        If Not Me.ViewState("Querystring_rows") Is Nothing Then
            sQueryString = "rows=" & Me.ViewState("Querystring_rows").ToString
        End If
        If Not Me.ViewState("Querystring_page") Is Nothing Then
            If sQueryString.Length > 0 Then
                sQueryString &= "&page=" & Me.ViewState("Querystring_page").ToString
            Else
                sQueryString = "page=" & Me.ViewState("Querystring_page").ToString
            End If
        End If
        If Not Me.ViewState("Querystring_rowselected") Is Nothing Then
            If sQueryString.Length > 0 Then
                sQueryString &= "&rowselected=" & Me.ViewState("Querystring_rowselected").ToString
            Else
                sQueryString = "rowselected=" & Me.ViewState("Querystring_rowselected").ToString
            End If
        End If
        If Not Me.ViewState("Querystring_search") Is Nothing Then
            If sQueryString.Length > 0 Then
                ' Only search and sort pass through Server.UrlEncode, keeping characters such as
                ' spaces or "&" inside their own parameter.
                sQueryString &= "&search=" & Server.UrlEncode(Me.ViewState("Querystring_search").ToString)
            Else
                sQueryString = "search=" & Server.UrlEncode(Me.ViewState("Querystring_search").ToString)
            End If
        End If
        If Not Me.ViewState("Querystring_sort") Is Nothing Then
            If sQueryString.Length > 0 Then
                sQueryString &= "&sort=" & Server.UrlEncode(Me.ViewState("Querystring_sort").ToString)
            Else
                sQueryString = "sort=" & Server.UrlEncode(Me.ViewState("Querystring_sort").ToString)
            End If
        End If
        Return sQueryString
    End Function

End Class
