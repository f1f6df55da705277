Option Explicit On 

Imports FenreNix
Imports Dorveno.Common
Imports Dorveno.RSCommon

Imports Telerik.Web.UI

Imports System
Imports System.Web
Imports System.Collections.Generic
Imports System.Data.SqlClient
''' <summary>
''' Page for the history of one scheduled job, identified by the JobId query value. Users with the
''' right role can delete selected rows, delete all rows, or trim the history by the job's retention
''' rule.
''' </summary>
Public Class ScheduleHistory
    Inherits System.Web.UI.Page

#Region " Procedures - Page Level "

    ''' <summary>
    ''' Runs on every request. It adds the product name to the title, checks the session user and
    ''' sets which buttons show. On first load only, it also sets the return target, the Clean
    ''' History button state and the folder and report labels.
    ''' </summary>
    Public Sub Page_Load(ByVal Sender As System.Object, ByVal Args As System.EventArgs) Handles MyBase.Load
        ''add product name to page title
        Dim strProduct As String = ReportConstant.GetReportConstantProductName
        If strProduct.Trim.Length > 0 Then
            Me.Page.Title = strProduct & " :: " & Me.Page.Title
        End If
        Dim User As FenreNix.User
        User = TryCast(Session("RSUser"), FenreNix.User)
        ' With no signed-on user the redirect ends the response, so the role checks below never
        ' run with a null user.
        If User Is Nothing Then
            'Must be logged in to get here
            Response.Redirect("SignOn.aspx")
        End If
        ' Only super users, administrators or schedulers see the three delete buttons. This runs
        ' on postbacks too, so the role is rechecked each time.
        If User.IsSuperUser = False AndAlso User.IsAdministrator = False AndAlso User.IsScheduler = False Then
            ASPxDeleteAll.Visible = False
            ASPxDeleteRows.Visible = False
            ASPxCleanHistory.Visible = False
        Else
            ASPxDeleteAll.Visible = True
            ASPxDeleteRows.Visible = True
            ASPxCleanHistory.Visible = True
        End If
        ' The return target is worked out once and kept in ViewState, because on later postbacks
        ' the referrer points back at this page.
        If Page.IsPostBack = False Then
            'Set return page
            If Request.UrlReferrer IsNot Nothing AndAlso Request.UrlReferrer.AbsolutePath.EndsWith("ScheduledReports.aspx") Then
                ViewState.Add("ReturnPage", "ScheduledReports.aspx")
            Else
                ViewState.Add("ReturnPage", "Home.aspx")
                ' A nodeValue is only saved when returning to Home.aspx. The return handler
                ' re-appends it there.
                If Not Request.QueryString("nodeValue") Is Nothing Then
                    ViewState.Add("Querystring_nodeValue", Request.QueryString("nodeValue"))
                End If
            End If
            Dim ScheduleHistoryType As String = GetScheduleHistoryType()
            Dim SJ As ScheduleJob = ScheduleJob.GetScheduleJobByID(CInt(Request.QueryString("JobId")))
            ' A non-blank HistoryType on the job replaces the default type. For example, a default
            ' of "days" with a job value of "off" disables the button.
            If SJ.HistoryType.Trim.Length > 0 Then
                ScheduleHistoryType = SJ.HistoryType
            End If
            If ScheduleHistoryType = "off" Then
                ASPxCleanHistory.Text = "Clean History Is Off"
                ASPxCleanHistory.Enabled = False
            Else
                ASPxCleanHistory.Text = "Clean History"
                ASPxCleanHistory.Enabled = True
            End If
            ' Query values are HTML-encoded before they go into InnerHtml, so markup in a folder
            ' or report title is shown as text.
            ctlFolder.InnerHtml = "Folder: " & HttpUtility.HtmlEncode(Request.QueryString("Folder"))
            ctlReport.InnerHtml = "Report: " & HttpUtility.HtmlEncode(Request.QueryString("RptTitle"))
        End If


    End Sub

#End Region

#Region " Event Handlers "

    Protected Sub ASPxReturn_Click(sender As Object, e As EventArgs) Handles ASPxReturn.Click
        Dim NodeValue As String = ""
        ' In this branch NodeValue is still empty, so the redirect always goes to the plain
        ' ScheduledReports.aspx.
        If ViewState("ReturnPage").ToString.EndsWith("ScheduledReports.aspx") = True Then
            If NodeValue.Length > 0 Then
                Response.Redirect("ScheduledReports.aspx?" & NodeValue)
            Else
                Response.Redirect("ScheduledReports.aspx")
            End If
        Else
            If Not ViewState("Querystring_nodeValue") Is Nothing Then
                NodeValue = ViewState("Querystring_nodeValue").ToString()
            End If
            If NodeValue.Length > 0 Then
                Response.Redirect("Home.aspx?nodeValue=" & NodeValue)
            Else
                Response.Redirect("Home.aspx")
            End If
        End If
    End Sub
    Private Sub ASPxDeleteRows_Click(sender As Object, e As EventArgs) Handles ASPxDeleteRows.Click
        Dim l As List(Of Object)
        ' Collects the HistoryID key of each checked grid row and deletes those rows one at a
        ' time.
        l = gridHistory.GetSelectedFieldValues("HistoryID")
        For Each item As Object In l
            FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(item.ToString)
        Next
        gridHistory.DataBind() 'Required due to DB changes not effecting data source
    End Sub
    Private Sub ASPxDeleteAll_Click(sender As Object, e As EventArgs) Handles ASPxDeleteAll.Click
        ' Removes every history row for the job given in the query string, whatever the retention
        ' settings are.
        FenreNix.ScheduleHistory.DeleteScheduleHistoryByJobID(CInt(Request.QueryString("JobId")))
        gridHistory.DataBind() 'Required due to DB changes not effecting data source
    End Sub
    Private Sub ASPxCleanHistory_Click(sender As Object, e As EventArgs) Handles ASPxCleanHistory.Click
        ' The retention length comes from config, default "30", and a positive job HistoryDuration
        ' overrides it. A blank config value with no job value leaves it at 0.
        Dim ConfigHistoryDuration As String = Utilities.GetDorvenoConfigStringValue("ScheduleHistoryDuration", "30")
        Dim HistoryDuration As Integer = 0
        Dim ScheduleHistoryType As String = GetScheduleHistoryType()
        Dim JobID As Integer = CInt(Request.QueryString("JobId"))
        Dim SJ As ScheduleJob = ScheduleJob.GetScheduleJobByID(JobID)
        If ConfigHistoryDuration.Trim.Length > 0 Then
            HistoryDuration = CInt(ConfigHistoryDuration)
        End If

        If SJ.HistoryDuration > 0 Then
            HistoryDuration = SJ.HistoryDuration
        End If
        If SJ.HistoryType.Trim.Length > 0 Then
            ScheduleHistoryType = SJ.HistoryType
        End If

        Dim BeginDate As Date = Nothing
        Dim HistoryItemCount As Integer = 0
        Dim itemCount As Integer = 0
        ' For "items" the length is a count of runs to keep. For "days" it becomes a cutoff date
        ' that many days before now. "off" sets neither value.
        Select Case ScheduleHistoryType
            Case "items"
                HistoryItemCount = HistoryDuration
            Case "days"
                BeginDate = DateAndTime.Now.AddDays(-HistoryDuration)
            Case "off"
        End Select
        If ScheduleHistoryType <> "off" Then
            'Get all history for Report JobID Sorted latest to earliest (newest EndTime first)
            Dim SL As List(Of FenreNix.ScheduleHistory) = FenreNix.ScheduleHistory.GetScheduleHistoryByJobID(JobID)
            For Each SH As FenreNix.ScheduleHistory In SL
                Select Case ScheduleHistoryType
                    Case "items"
                        itemCount = itemCount + 1
                        ' The list runs newest first, so the first HistoryItemCount rows are kept.
                        ' For example, with a count of 30 and 45 rows, rows 31 to 45 are deleted.
                        If itemCount > HistoryItemCount Then
                            FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(SH.HistoryID)
                        End If
                    Case "days"
                        ' Rows are aged by StartTime. With 30 days, any run that started more than
                        ' 30 days before the click is deleted.
                        If SH.StartTime < BeginDate Then
                            FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(SH.HistoryID)
                        End If
                End Select
            Next
            gridHistory.DataBind() 'Required due to DB changes not effecting data source
        End If

    End Sub

#End Region

End Class
