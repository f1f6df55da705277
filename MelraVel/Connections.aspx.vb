' Shows the connection list to super users and administrators only, redirecting anyone else to the
' error page on every request. The hidden field gets the administrator's own ID, or "0" for super
' users. The connection grid's layout and its last row hit by a custom button are kept in session
' so they come back when the layout is loaded. A nested reports grid puts its master connection
' key into session before fetching its rows, and its button opens a report on the home page.
Imports System.Web
Imports System.Web.UI
Imports DevExpress.XtraReports.UI
Imports DevExpress.Web
Imports FenreNix
Public Class Connections
    Inherits System.Web.UI.Page

    Protected WithEvents hideCurrentUserID As Global.System.Web.UI.WebControls.HiddenField

    Protected WithEvents dataConnections As Global.System.Web.UI.WebControls.ObjectDataSource

    Protected WithEvents dataReports As Global.System.Web.UI.WebControls.ObjectDataSource

    Protected WithEvents gridConnections As Global.DevExpress.Web.ASPxGridView

    Protected WithEvents btnEdit As Global.DevExpress.Web.GridViewCommandColumnCustomButton

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Insert the reporte name in the Page.Title
        Dim reportName As String = ReportConstant.GetReportConstantProductName()
        ' Trimming means a blank or all-space product name leaves the title unchanged; a name
        ' "Reports" turns "Connections" into "Reports :: Connections".
        If reportName.Trim.Length > 0 Then
            Page.Title = reportName & " :: " & Page.Title
        End If

        ' The role check runs on every request, postbacks and grid callbacks too.
        Dim u As User = CType(Session("RSUser"), User)
        If u Is Nothing Then
            'No logged-in user, send them to an error page
            Response.Redirect("ApplicationError.aspx?Error=022&Page=Connections.aspx")
            Return
        End If

        If Not u.IsSuperUser AndAlso Not u.IsAdministrator Then
            Response.Redirect("ApplicationError.aspx?Error=022&User=" & u.UserLogin & "&Page=Connections.aspx")
        End If

        ' A user who is both super user and administrator falls to the else branch and gets "0".
        If Not u.IsSuperUser AndAlso u.IsAdministrator Then
            hideCurrentUserID.Value = u.ID.ToString()
        Else
            hideCurrentUserID.Value = "0"
        End If
    End Sub

    Private Sub gridConnections_CustomButtonCallback(sender As Object, e As ASPxGridViewCustomButtonCallbackEventArgs) Handles gridConnections.CustomButtonCallback
        Dim ID As Object = CType(sender, ASPxGridView).GetRowValues(e.VisibleIndex, "ID")

        ' Saved before the redirect so that the next layout load can select this row again.
        Session("connectionSelectedRowKey") = ID.ToString()

        Select Case e.ButtonID
            Case "btnEdit"
                ASPxWebControl.RedirectOnCallback("EditConnection.aspx?Mode=C&ConnectionID=" & ID.ToString)
                Exit Select
        End Select
    End Sub

    Private Sub gridConnections_ClientLayout(sender As Object, e As ASPxClientLayoutArgs) Handles gridConnections.ClientLayout
        If e.LayoutMode = ClientLayoutMode.Saving Then
            Session("connectionGridLayout") = e.LayoutData
        Else
            If Not Session("connectionGridLayout") Is Nothing Then
                e.LayoutData = Session("connectionGridLayout").ToString()
            End If

            If Not Session("connectionSelectedRowKey") Is Nothing Then
                gridConnections.Selection.SelectRowByKey(Session("connectionSelectedRowKey"))
            End If
        End If
    End Sub
    Protected Sub grdReports_BeforePerformDataSelect(sender As Object, e As EventArgs)
        ' Runs before each detail grid fetches its rows, so Session("ConnectionID") holds that
        ' grid's master connection key during the fetch.
        Dim ID As Object = TryCast(sender, ASPxGridView).GetMasterRowKeyValue()
        Session("ConnectionID") = ID
    End Sub

    Protected Sub grdReports_CustomButtonCallback(sender As Object, e As ASPxGridViewCustomButtonCallbackEventArgs)
        Dim objReportID As Object = CType(sender, ASPxGridView).GetRowValues(e.VisibleIndex, "ReportID")
        Select Case e.ButtonID
            Case "btnGoTo"
                ' A ReportID of 15 gives nodeValue=D15.
                ASPxWebControl.RedirectOnCallback("Home.aspx?nodeValue=D" & objReportID.ToString)
                Exit Select
        End Select
    End Sub
End Class
