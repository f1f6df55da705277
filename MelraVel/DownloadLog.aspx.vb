' Streams a stored trace log to the browser as a plain-text attachment, but only for a session
' user who is a super user or administrator. Anyone else is redirected to the error page with code
' 022.
Imports FenreNix

Public Class DownloadLog
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim strReportConstantProductName As String = ReportConstant.GetReportConstantProductName()
        If (strReportConstantProductName.Trim().Length > 0) Then
            Page.Title = strReportConstantProductName & " :: " & Page.Title
        Else
            ' Do Nothing
        End If

        'Security so you cant change query string and view another users log
        Try
            ' A missing session user makes the cast yield Nothing, so reading its flags throws and
            ' the Catch sends the same error redirect.
            Dim userBll As User = CType(Session.Item("RSUser"), User)
            If Not (userBll.IsSuperUser OrElse userBll.IsAdministrator) Then
                Response.Redirect("ApplicationError.aspx?Error=022&Page=DownloadLog.aspx")
            End If
        Catch exp As Exception
            Response.Redirect("ApplicationError.aspx?Error=022&Page=DownloadLog.aspx")
        End Try


        Dim strFileName As String = Request.QueryString("FileName")
        Response.ContentType = "text/plain"
        Response.AppendHeader("content-disposition", "attachment; filename=" & strFileName)

        Dim traceLogItem As New TraceLog
        traceLogItem = TraceLog.GetTraceLogByFileName(strFileName)
        ' The path written comes from the TraceLog record found by that name, not from the query
        ' string itself.
        Response.WriteFile(traceLogItem.FullPath)
        Response.End()

    End Sub

End Class
