Imports System.Web.UI.WebControls
Imports DevExpress.Web

Public Class ScheduleJobQueue
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim reportAppName As String = FenreNix.ReportConstant.GetReportConstantProductName()

        ' The title gets a prefix only when the product name has non-blank text; for example
        ' "Reports" and a title of "Queue" give "Reports :: Queue".
        If reportAppName.Trim.Length > 0 Then
            Me.Page.Title = reportAppName & " :: " & Me.Page.Title
        End If

    End Sub

    ''' <summary>
    ''' One handler serves both the top and bottom return buttons.
    ''' </summary>
    Private Sub btnReturn_Click(sender As Object, e As EventArgs) Handles btnReturnBottom.Click, btnReturnTop.Click
        Response.Redirect("ScheduledReports.aspx")
    End Sub

    Private Sub btnOpenView_Click(sender As Object, e As EventArgs) Handles btnOpenView.Click
        ' A selected value other than 1, 2 or 3 matches no case, so the page stays where it is.
        Select Case ddlViews.SelectedValue
            Case "1" 'Why Jobs Failed
                Response.Redirect("ScheduleFailedJobs.aspx")
            Case "2" 'Last run of Jobs
                Response.Redirect("ScheduleLastJobsRun.aspx")
            Case "3" 'Upcoming Jobs
                Response.Redirect("ScheduleLog.aspx")
        End Select
    End Sub

End Class
