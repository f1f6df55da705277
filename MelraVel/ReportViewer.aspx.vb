Option Strict On
Option Explicit On

Imports DevExpress.XtraReports.UI
Imports FenreNix

''' <summary>
''' Shows a stored report to a signed-in user: the session user is checked, the DocID query value is
''' parsed and permission is checked, then the document's layout file is loaded into an XtraReport
''' and opened in the viewer.
''' </summary>
Public Class ReportViewer
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim CurrentUser As FenreNix.User = TryCast(Session("RSUser"), FenreNix.User)
        If CurrentUser Is Nothing Then
            Response.Redirect("SignOn.aspx", True)
            Return
        End If
        Dim docId As String = ""
        If Not Request.QueryString("DocID") Is Nothing Then
            docId = Request.QueryString("DocID")
        End If
        Dim rptFilePath As String = ""
        Dim docIdValue As Integer
        ' A missing DocID stays "" and fails parsing, so the page renders with no report opened.
        If Not Integer.TryParse(docId, docIdValue) Then
            Return
        End If
        ' Super users skip the per-document permission check.
        If Not CurrentUser.IsSuperUser AndAlso Not DorvenoWeb.CommonWeb.MayRunDocument(CurrentUser.ID, docIdValue) Then
            Response.Redirect("ApplicationError.aspx?Error=024&Page=ReportViewer.aspx", True)
            Return
        End If
        rptFilePath = Document.GetDocumentByID(docIdValue).FilePath
        Dim rptMaster As New XtraReport
        rptMaster.LoadLayout(rptFilePath)
        Dim dsMasterReport = rptMaster.DataSource
        webreportViewer.OpenReport(rptMaster)
    End Sub

End Class
