Imports DevExpress.Web
Imports System.Web.Security

Public Class TraceLogs
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Only signed-in super users or administrators may use this page. Others go to the login page,
    ''' or to error 022 with their login name.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' Get the report constants
        Dim rptConProductName As String = FenreNix.ReportConstant.GetReportConstantProductName

        If rptConProductName.Trim.Length > 0 Then
            Page.Title = rptConProductName & " :: " & Page.Title
        End If

        Dim user As FenreNix.User = CType(Session.Item("RSUser"), FenreNix.User)

        If user Is Nothing Then
            FormsAuthentication.RedirectToLoginPage()
            ' Ending the response stops anything more from rendering for a request without a
            ' session user.
            Response.End()
        ElseIf user.IsSuperUser = False AndAlso _
            user.IsAdministrator = False Then
            Response.Redirect(String.Format("ApplicationError.aspx?Error=022&User={0}&Page=TraceLogs.aspx", user.UserLogin))
        End If

    End Sub

    ''' <summary>
    ''' Rebinding after the delete makes the grid reload from its data source and show the emptied
    ''' log.
    ''' </summary>
    Protected Sub btnDeleteAllLogs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteAllLogs.Click

        FenreNix.TraceLog.DeleteAllLogs()
        gridTraceLogs.DataBind()

    End Sub
End Class
