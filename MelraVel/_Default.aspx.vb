' Sends visitors straight to Home.aspx when the UseIntegratedSecurity setting is on or the request
' is already authenticated; otherwise the default page itself renders.
Imports FenreNix
Imports Telerik.Web.UI

Imports DevExpress.Web
Imports Dorveno.Common

Partial Public Class _Default
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Dorveno.Common.Utilities.GetDorvenoConfigBooleanValue("UseIntegratedSecurity", "0") Then
            Response.Redirect("Home.aspx")
            Return
        End If
        If (User.Identity.IsAuthenticated) Then
            Response.Redirect("Home.aspx")
        End If
    End Sub

End Class
