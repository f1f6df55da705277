Option Explicit On 

Imports Dorveno.Common
Imports Telerik.Web.UI
''' <summary>
''' Page that queues an on-demand run of the job named by the JobID query value.
''' </summary>
Public Class Scheduler
    Inherits System.Web.UI.Page

#Region " Procedures - Page Level "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With no JobID, it writes an optional trace entry and redirects to the error page with
        ' code 025. The True argument ends the response there.
        If Request.QueryString("JobID") Is Nothing Then
            If Dorveno.RSCommon.IsTraceLogOn Then
                Dim EVSATOLog As New EVSATOLog
                EVSATOLog.WriteComment("Scheduler.aspx_PageLoad - The querystring parameter(JobID) was not passed to the page")
                EVSATOLog.Close()
            End If
            Response.Redirect("ApplicationError.aspx?Error=025&Page=Scheduler.aspx", True)
        Else
            ' A JobID that is not numeric makes CInt throw before the job is looked up.
            Dim JobId As Integer = CInt(Request.QueryString("JobID"))
            Dim SJ As FenreNix.ScheduleJob = FenreNix.ScheduleJob.GetScheduleJobByID(JobId)
            Dim FileType As String = ""
            ' Turns the job's output type into a file extension; several types share one, such as
            ' 5 and 7 both giving "txt". Unlisted types leave FileType empty. The job is then
            ' queued with a new GUID, this type, the "QueuedOnDemand" status and a time one minute
            ' from now.
            Select Case SJ.OutputTypeID
                Case 1 : FileType = "rpt"
                Case 2 : FileType = "pdf"
                Case 3 : FileType = "xls"
                Case 4 : FileType = "csv"
                Case 5 : FileType = "txt"
                Case 7 : FileType = "txt"
                Case 6
                    FileType = "rtf"
                Case 9 : FileType = "xls"
                Case 8 : FileType = "rtf"
                Case 10 : FileType = "rtf"
                Case 11 : FileType = "xml"
            End Select

            'Create record for job
            FenreNix.ScheduleHistory.InsertScheduleHistoryQueue(Guid.NewGuid.ToString(), JobId, _
                FileType, "QueuedOnDemand", Now.AddMinutes(1))
        End If

    End Sub

#End Region

End Class
