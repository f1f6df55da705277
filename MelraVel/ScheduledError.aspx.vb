' Shows the stored job message for the schedule history entry named by the ID query string, or a
' fixed not-found text when the ID is missing or blank or the message is empty.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DevExpress.XtraReports.Web.ReportDesigner
Imports FenreNix

Public Class ScheduleError
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim strHistoryID As String = Request.QueryString("ID")
        If (Not strHistoryID Is Nothing) AndAlso (strHistoryID.Trim.Length > 0) Then
            Dim sch As FenreNix.ScheduleHistory = FenreNix.ScheduleHistory.GetScheduleHistoryByHistoryID(strHistoryID)
            If sch.JobMessage.Trim.Length > 0 Then
                ' Encoded so that any markup in the message is shown as text.
                litErrorMessage.Text = HttpUtility.HtmlEncode(sch.JobMessage)
            Else
                litErrorMessage.Text = "Error Message Could Not Be Found"
            End If
        Else
            litErrorMessage.Text = "Error Message Could Not Be Found"
        End If

    End Sub

End Class
