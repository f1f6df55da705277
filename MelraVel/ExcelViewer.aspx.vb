Imports System.Web.UI
Imports FenreNix
Partial Public Class ExcelViewer
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shows a stored spreadsheet to signed-in users: with no user in session it redirects to
    ''' sign-on, and when a DocID is given it opens that document's file unless the user is neither
    ''' a super user nor allowed to run it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim DocID As Integer

        Dim CurrentUser As FenreNix.User = TryCast(Session("RSUser"), FenreNix.User)
        If CurrentUser Is Nothing Then
            Response.Redirect("SignOn.aspx", True)
            Return
        End If

        If Request.QueryString("DocID") IsNot Nothing Then
            ' A non-numeric DocID makes CInt throw; with no DocID, nothing is opened.
            DocID = CInt(Request.QueryString("DocID").ToString())
            If Not CurrentUser.IsSuperUser AndAlso Not DorvenoWeb.CommonWeb.MayRunDocument(CurrentUser.ID, DocID) Then
                Response.Redirect("ApplicationError.aspx?Error=024&Page=ExcelViewer.aspx", True)
                Return
            End If
            Dim res As Boolean = LoadExcelDocument(DocID)

        End If

    End Sub

    Private Function LoadExcelDocument(docID As Integer) As Boolean
        Dim res As Boolean

        ' Uses the document's stored file path.
        Dim filePath As String = FenreNix.Document.GetDocumentByID(docID).FilePath
        ASPxSpreadsheet1.Open(filePath)

        Return res
    End Function

End Class
