Imports System.Web.UI.WebControls
Imports DevExpress.Web

Public Class Users
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim reportAppName As String = FenreNix.ReportConstant.GetReportConstantProductName()

        If reportAppName.Trim.Length > 0 Then
            Me.Page.Title = reportAppName & " :: " & Me.Page.Title
        End If

        ' TryCast gives Nothing when the session item is missing or of another type.
        Dim usr As FenreNix.User = TryCast(Session("RSUser"), FenreNix.User)
        If usr Is Nothing Then
            ' Response.Redirect with one argument ends the response, so the checks below never run
            ' for a missing user.
            Response.Redirect("SignOn.aspx")
        End If
        ' A non-super administrator gets their own ID in the hidden field; super users get "0", as
        ' do others, who are redirected below anyway.
        If Not usr.IsSuperUser AndAlso usr.IsAdministrator Then
            hideCurrentUserID.Value = usr.ID.ToString
        Else
            hideCurrentUserID.Value = "0"
        End If

        ' Users who are neither super users nor administrators are sent to the error page with
        ' code 022 and their login.
        If Not usr.IsSuperUser AndAlso Not usr.IsAdministrator Then
            Response.Redirect(String.Format("ApplicationError.aspx?Error=022&User={0}&Page=Users.aspx", usr.UserLogin))
        End If

    End Sub

    Private Sub gridUsers_CustomButtonCallback(sender As Object, e As ASPxGridViewCustomButtonCallbackEventArgs) Handles gridUsers.CustomButtonCallback
        ' The ID is read from the row whose custom button was clicked.
        Dim userID As String = CType(sender, ASPxGridView).GetRowValues(e.VisibleIndex, "ID").ToString
        ' Edit and copy store the ID under different session keys, and the copy URL adds
        ' Mode=Copy.
        If e.ButtonID = "btnEditUser" Then
            Session.Add("editUserID", userID)
            ' This runs in a grid callback, so the redirect goes through RedirectOnCallback rather
            ' than Response.Redirect.
            ASPxWebControl.RedirectOnCallback("EditUser.aspx")
        ElseIf e.ButtonID = "btnCopy" Then
            Session.Add("copyUserID", userID)
            ASPxWebControl.RedirectOnCallback("EditUser.aspx?Mode=Copy")

        End If

    End Sub

    Private Sub gridUsers_ClientLayout(sender As Object, e As ASPxClientLayoutArgs) Handles gridUsers.ClientLayout
        ' The layout is saved to session and restored on load, so the grid keeps it across visits
        ' in the same session.
        If e.LayoutMode = ClientLayoutMode.Saving Then
            Session("userGridLayout") = e.LayoutData
        Else
            If Session("userGridLayout") IsNot Nothing Then
                e.LayoutData = Session("userGridLayout").ToString
            End If
            ' editUserID stays in session after an edit, so the last edited user is selected again
            ' when the grid loads.
            If Session("editUserID") IsNot Nothing Then
                gridUsers.Selection.SelectRowByKey(Session("editUserID"))
            End If
        End If
    End Sub

End Class
