' Gives authenticated super users and administrators a grid page for export folders and bounces
' everyone else. Page_Load loads the session user into _rsUser, and the grid's insert and update
' handlers later read it to fill the audit name columns.
Imports FenreNix
Imports DevExpress.Web.Data

Public Class ExportFolders
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set in Page_Load on every request; the grid handlers read it without a null check.
    ''' </summary>
    Private _rsUser As User

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim productName As String = ReportConstant.GetReportConstantProductName
        If productName.Trim.Length > 0 Then
            Me.Page.Title = productName & " :: " & Me.Page.Title
        End If

        _rsUser = DorvenoWeb.CommonWeb.GetUserFromSession
        If _rsUser IsNot Nothing AndAlso _rsUser.HasBeenAuthenticated Then
            ' Signed-in users who are neither super user nor administrator go to the error page
            ' with code 022.
            If _rsUser.IsSuperUser = False AndAlso _rsUser.IsAdministrator = False Then
                Response.Redirect("ApplicationError.aspx?Error=022&User=" & _rsUser.UserLogin & "&Page=ActiveUsers.aspx")
                Exit Sub
            End If
        Else
            ' A missing or unauthenticated session user is sent to sign-on.
            Response.Redirect("Signon.aspx", True)
        End If

    End Sub

    Private Sub grdExportFolders_RowInserting(ByVal sender As Object, ByVal e As DevExpress.Web.Data.ASPxDataInsertingEventArgs) Handles grdExportFolders.RowInserting
        ' A new row records the same author as both adder and last modifier.
        e.NewValues("AddedBy") = _rsUser.FullName
        e.NewValues("ModifiedBy") = _rsUser.FullName
    End Sub

    Private Sub grdExportFolders_RowUpdating(ByVal sender As Object, ByVal e As DevExpress.Web.Data.ASPxDataUpdatingEventArgs) Handles grdExportFolders.RowUpdating
        ' Updates touch only ModifiedBy, so AddedBy keeps its original value.
        e.NewValues("ModifiedBy") = _rsUser.FullName
    End Sub


End Class
