' Lists restricted report records in a grid for super users and administrators, and lets them
' delete a row after a browser confirmation. Page_Load checks the session user on the first
' request only and then calls PopulateGrid. The edit and delete handlers change grid state or the
' database, then rebind through that same PopulateGrid call.
Imports System.Web.UI.WebControls

Public Class PrintExport
    Inherits System.Web.UI.Page

    Private m_FolderID As Integer = 0
    Private m_ReportFolderLoaded As Boolean = False

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not IsPostBack Then
            Dim pagetitle As String = FenreNix.ReportConstant.GetReportConstantProductName()
            If pagetitle.Trim.Length > 0 Then Page.Title = pagetitle & " :: " & Page.Title

            ' Requires a User in Session("RSUser"); if it is missing, the request is sent to the
            ' error page.
            Dim objUser As FenreNix.User = CType(Session("RSUser"), FenreNix.User)
            If objUser Is Nothing Then
                Response.Redirect("ApplicationError.aspx" & "?Error=022" & "&Page=PrintExport.aspx")
            End If
            ' Redirect with only a URL ends the response, so this check runs only when a user is
            ' present.
            If objUser.IsSuperUser = False AndAlso objUser.IsAdministrator = False Then
                Response.Redirect("ApplicationError.aspx" & "?Error=022" & "&User=" & objUser.UserLogin & "&Page=PrintExport.aspx")
            End If
            PopulateGrid()
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Response.Redirect("AdministrationLinks.aspx")
    End Sub

    Private Sub PopulateGrid()
        Dim UserID As Integer = 0
        Dim objUser As FenreNix.User = CType(Session("RSUser"), FenreNix.User)
        ' UserID stays 0 for super users; every other user passes their own ID to GetAllFromDB.
        ' Postbacks reach this without the Page_Load user check, so a missing session user fails
        ' here.
        If objUser.IsSuperUser = False Then
            UserID = objUser.ID
        End If
        Dim objPE As New Dorveno.RestrictedReportCollection
        objPE.GetAllFromDB(UserID)
        Me.grdPrintExport.DataSource = objPE
        Me.grdPrintExport.DataBind()
    End Sub

#Region " Grid Events "

    Private Sub grdPrintExport_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdPrintExport.EditCommand
        ' The row index is set before rebinding so the clicked row renders in edit mode.
        Me.grdPrintExport.EditItemIndex = e.Item.ItemIndex
        PopulateGrid()
    End Sub
    Private Sub grdPrintExport_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdPrintExport.DeleteCommand
        ' The grid's DataKeys give the key of the clicked row, and CInt expects it to be numeric.
        Dim PrintExportID As Integer = CInt(Me.grdPrintExport.DataKeys(e.Item.ItemIndex))
        Dorveno.RestrictedReport.DeleteFromDB(PrintExportID)
        PopulateGrid()
    End Sub
    Private Sub grdPrintExport_ItemCreated(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdPrintExport.ItemCreated
        If e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.AlternatingItem Or _
            e.Item.ItemType = ListItemType.EditItem Then
            ' Cell 6 must hold a LinkButton first, or the cast fails. When confirm returns false,
            ' the delete postback is cancelled.
            CType(e.Item.Cells(6).Controls(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete this record?');")
        End If
    End Sub

#End Region

End Class
