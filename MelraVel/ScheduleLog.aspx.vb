Option Explicit On 

Imports System.Collections.Generic
''' <summary>
''' Page that shows the schedule log in ASPxGridView1. Users can delete log entries by date or jump
''' to other schedule views.
''' </summary>
Public Class ScheduleLog
    Inherits System.Web.UI.Page


#Region " Procedures - Page Level "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'add product name to page title
        Dim strProduct As String = FenreNix.ReportConstant.GetReportConstantProductName
        If strProduct.Trim.Length > 0 Then
            Me.Page.Title = strProduct & " :: " & Me.Page.Title
        End If
    End Sub

#End Region

#Region " Event Handlers "

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles btnDelete.Click
        ' Passes the date picked in dateDelete to the delete routine, then rebinds so the grid
        ' drops the removed entries.
        FenreNix.ScheduleLog.DeleteScheduleLogByDate(dateDelete.Date)
        ASPxGridView1.DataBind() 'Required due to DB changes not effecting data source
    End Sub

    ''' <summary>
    ''' Both return buttons share this handler. NodeValue is never filled, so it always goes to the
    ''' plain ScheduledReports.aspx.
    ''' </summary>
    Private Sub btnReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReturnTop.Click, btnReturnBottom.Click
        Dim NodeValue As String = ""
        If NodeValue.Length > 0 Then
            Response.Redirect("ScheduledReports.aspx?" & NodeValue)
        Else
            Response.Redirect("ScheduledReports.aspx")
        End If
    End Sub

    Private Sub btnOpenView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles btnOpenView.Click
        Dim NodeValue As String = ""
        ' Maps the chosen view to its page. Any other value leaves the handler without
        ' redirecting, so the page just posts back.
        Select Case ddlViews.SelectedValue
            Case "1"   'Job Queue
                Response.Redirect("ScheduleJobQueue.aspx?" & NodeValue)
            Case "2"  'Failed jobs
                Response.Redirect("ScheduleFailedJobs.aspx?" & NodeValue)
            Case "3"  'Last Job Run
                Response.Redirect("ScheduleLastJobsRun.aspx?" & NodeValue)
        End Select
    End Sub

#End Region

End Class
