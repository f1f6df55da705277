' Builds an administrator dashboard. Two gauges show today's document runs and scheduled job runs,
' and a grid lists top documents scoped to the user held in session. Grid button callbacks then
' navigate to user editing, a document's home node, or published report editing, passing the row's
' identifier through session or the query string.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports FenreNix
Imports DevExpress.Web

Public Class AdminDashboard
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'put user code to initialize the page here
        Dim documentsRunToday As Integer = FenreNix.DocumentUsage.GetDocumentsRunToday
        gaugeReportsRun.Value = documentsRunToday.ToString

        'get jobs that have run today
        Dim runningJobs As List(Of FenreNix.ScheduleHistory) = FenreNix.ScheduleHistory.GetScheduleJobsRunToday
        gaugeScheduledJobs.Value = runningJobs.Count.ToString


        ' The signed-in user is read from session under "RSUser", and an absent or differently
        ' typed entry sends the browser to the sign-on page.
        Dim oUser As FenreNix.User = TryCast(Session.Item("RSUser"), FenreNix.User)
        If oUser Is Nothing Then
            Response.Redirect("SignOn.aspx")
        End If

        ' Only an administrator who is not a super user gets their own ID in the hidden field;
        ' every other account gets "0".
        If oUser.IsSuperUser = False AndAlso oUser.IsAdministrator = True Then
            'this is admin based account, so only get their users
            Me.hideCurrentUserID.Value = oUser.ID.ToString
        Else
            Me.hideCurrentUserID.Value = "0"
        End If

        PopulateDocuments(oUser)


    End Sub

    Private Sub PopulateDocuments(ByVal oUser As FenreNix.User)
        Dim userID As Integer = 0
        ' Unlike the hidden field, this checks only IsAdministrator. An administrator with ID 7
        ' gets top documents for 7 even if also a super user, and everyone else passes 0.
        If oUser.IsAdministrator = True Then
            'this is admin based account, so only get their documents
            userID = oUser.ID
        End If
        Dim ds As DataSet = DocumentUsage.GetTopDocuments(userID)
        gridDocuments.DataSource = ds
        gridDocuments.DataBind()
    End Sub

    Private Sub gridUsers_CustomButtonCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridViewCustomButtonCallbackEventArgs) Handles gridUsers.CustomButtonCallback
        ' The ID is read from the clicked row's visible index and handed to EditUser.aspx through
        ' session under "editUserID", not the URL.
        Dim value As String = CType(sender, ASPxGridView).GetRowValues(e.VisibleIndex, "ID").ToString()
        If (e.ButtonID = "btnEditUser") Then
            Session.Add("editUserID", value)
            ASPxWebControl.RedirectOnCallback("EditUser.aspx")
        End If
    End Sub

    Private Sub gridDocuments_CustomButtonCallback(ByVal sender As Object, ByVal e As DevExpress.Web.ASPxGridViewCustomButtonCallbackEventArgs) Handles gridDocuments.CustomButtonCallback
        Dim documentID As String = CType(sender, ASPxGridView).GetRowValues(e.VisibleIndex, "DocumentID").ToString()
        If (e.ButtonID = "btnGoTo") Then
            ' The document ID gets a "D" prefix, so DocumentID 42 becomes nodeValue=D42.
            ASPxWebControl.RedirectOnCallback("Home.aspx?nodeValue=D" & documentID)
        ElseIf (e.ButtonID = "btnEditDoc") Then
            ASPxWebControl.RedirectOnCallback("EditPublishedReport.aspx?Mode=C&ReportID=" & documentID & "&AdminDashboard=True")
        End If
    End Sub

End Class
