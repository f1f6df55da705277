' Lets super users and administrators view and maintain the trusted-user entries for one system,
' whose name comes from the SystemName query string, through a DataGrid with edit, update, delete
' and an add row. Page_Load checks the session user and binds the grid on the first request only.
' Each grid command changes the grid state and then calls PopulateTrustedUsers to rebind.
' PopulateTrustedUsers also fills _listUsers, which the grid templates read through GetRSUsers and
' GetSelectedIndex while binding. The ctlUseReportingSystemId checkbox decides whether the
' incoming user name is typed in or taken from the chosen user in the dropdown.
Imports System.Web.Security
Imports System.Web.UI.WebControls
Imports FenreNix

Partial Class TrustedUsers
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set by PopulateTrustedUsers just before DataBind, so it stays Nothing on postbacks that do
    ''' not rebind the grid.
    ''' </summary>
    Private _listUsers As List(Of User)

#Region " Web Form Designer Generated Code "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim ProductName As String = ReportConstant.GetReportConstantProductName()
        ' The prefix is added only when the constant is not blank, for example "Name :: Trusted
        ' Users".
        If ProductName.Trim.Length > 0 Then Me.Page.Title = ProductName & " :: " & Me.Page.Title

        Dim ruser As User = DirectCast(Session("RSUser"), User)
        If ruser Is Nothing Then
            FormsAuthentication.RedirectToLoginPage()
            ' Ends the response so that the ruser checks below never run with a Nothing user.
            Response.End()
        End If
        ' Anyone who is neither a super user nor an administrator is sent to the error page with
        ' code 022, their login and this page's name.
        If Not ruser.IsSuperUser AndAlso Not ruser.IsAdministrator Then Response.Redirect("ApplicationError.aspx?Error=022&User=" & ruser.UserLogin & "&Page=TrustedUsers.aspx")
        ' Postbacks keep the grid from view state, and each command handler rebinds it itself.
        If Not Page.IsPostBack Then
            PopulateTrustedUsers()
            ' The query-string value is encoded because it is written into InnerHtml.
            ctlSystemName.InnerHtml = "System Name: " & Server.HtmlEncode(Request.QueryString.Item("SystemName"))
        End If
    End Sub

    Private Sub Page_Error(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Error
        Throw Server.GetLastError
    End Sub

#End Region

    Private Sub PopulateTrustedUsers()
        ' The user list is loaded before DataBind because the row templates read it while they
        ' bind.
        _listUsers = FenreNix.User.GetAllUsers(0)
        Dim oListOfTrustedUsers As New List(Of FenreNix.TrustedUsers)
        ' A request without SystemName makes ToString throw here.
        oListOfTrustedUsers = FenreNix.TrustedUsers.GetTrustedUsers(Request.QueryString.Item("SystemName").ToString)
        'Requery just those users that are trusted to a specific system name
        grdTrustedUsers.DataSource = oListOfTrustedUsers
        grdTrustedUsers.DataBind()
    End Sub

    Private Sub ctlUseReportingSystemId_CheckedChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles ctlUseReportingSystemId.CheckedChanged
        ' The grid is rebound because its templates read the checkbox through
        ' GetIncomingUserIsVisible and GetIncomingUserIsEnabled only at bind time.
        PopulateTrustedUsers()
    End Sub

    Private Sub grdTrustedUsers_CancelCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdTrustedUsers.CancelCommand
        grdTrustedUsers.EditItemIndex = -1
        PopulateTrustedUsers()
    End Sub

    Private Sub grdTrustedUsers_EditCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdTrustedUsers.EditCommand
        ' The edit row appears only after the rebind below.
        grdTrustedUsers.EditItemIndex = e.Item.ItemIndex
        PopulateTrustedUsers()
    End Sub

    Private Sub grdTrustedUsers_UpdateCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdTrustedUsers.UpdateCommand
        Dim txtIncomingUser As System.Web.UI.WebControls.TextBox = e.Item.FindControl("txtIncomingUser")
        Dim ddlUserIdList As System.Web.UI.WebControls.DropDownList = e.Item.FindControl("ddlUserIdList")
        ' DataKeys gives the record ID of the row, the dropdown value gives the user ID and the
        ' textbox gives the incoming user name.
        FenreNix.TrustedUsers.UpdateTrustedUserFromGrid(CInt(grdTrustedUsers.DataKeys(e.Item.ItemIndex)), CInt(ddlUserIdList.SelectedItem.Value), txtIncomingUser.Text)
        grdTrustedUsers.EditItemIndex = -1
        PopulateTrustedUsers()
    End Sub

    Private Sub grdTrustedUsers_DeleteCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdTrustedUsers.DeleteCommand
        FenreNix.TrustedUsers.DeleteTrustedUserByID(CInt(grdTrustedUsers.DataKeys(e.Item.ItemIndex)))
        PopulateTrustedUsers()
    End Sub

    Private Sub grdTrustedUsers_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdTrustedUsers.ItemCreated
        ' Header, footer and pager rows are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.EditItem Then
            'Find the DeleteColumn button and attach "confirm" code
            CType(e.Item.Cells(3).Controls(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete this user?');")
        End If
    End Sub

    Private Sub grdTrustedUsers_ItemCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdTrustedUsers.ItemCommand
        Select Case e.CommandName
            Case "DoTrustedUserInsert"
                Dim ddlAddUserIdList As System.Web.UI.WebControls.DropDownList
                Dim txtAddIncomingUser As System.Web.UI.WebControls.TextBox
                Dim IncomingUser As String
                ' Check contents of Add boxes
                ddlAddUserIdList = e.Item.FindControl("ddlAddUserIdList")
                ' When the checkbox is checked, the incoming user name is the display text of the
                ' chosen user.
                If ctlUseReportingSystemId.Checked = True Then
                    IncomingUser = ddlAddUserIdList.SelectedItem.Text
                Else
                    txtAddIncomingUser = e.Item.FindControl("txtAddIncomingUser")
                    IncomingUser = txtAddIncomingUser.Text
                End If
                Dim IsValid As Boolean = True
                Dim valNotEmpty As CustomValidator = e.Item.FindControl("valIncomingUserIsNotEmpty")
                ' Marking the validator invalid shows its message, and the insert stops.
                If IncomingUser = String.Empty Then
                    valNotEmpty.IsValid = False
                    IsValid = False
                    Exit Sub
                End If
                Dim SysName As String = Request.QueryString.Item("SystemName")
                Dim valTrustedUserIsUnique As CustomValidator = e.Item.FindControl("valTrustedUserIsUnique")
                ' A pair counts as a duplicate on the system name, the incoming user and the
                ' selected user ID together.
                If FenreNix.TrustedUsers.DoesTrustedUserExists(SysName, IncomingUser, CInt(ddlAddUserIdList.SelectedItem.Value)) Then
                    valTrustedUserIsUnique.IsValid = False
                    IsValid = False
                    Exit Sub
                Else
                    valTrustedUserIsUnique.IsValid = True
                End If
                ' Page.IsValid also takes in every other validator on the page.
                If Me.Page.IsValid And IsValid Then
                    FenreNix.TrustedUsers.InsertTrustedUser(SysName, IncomingUser, CInt(ddlAddUserIdList.SelectedItem.Value))
                    PopulateTrustedUsers()
                End If
        End Select

    End Sub

    Protected Function GetRSUsers() As List(Of User)
        Return _listUsers
    End Function

    Protected Function GetIncomingUserIsVisible() As Boolean
        ' The incoming-user textbox is hidden and disabled whenever the dropdown supplies the
        ' name.
        If ctlUseReportingSystemId.Checked = True Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Function GetIncomingUserIsEnabled() As Boolean
        If ctlUseReportingSystemId.Checked = True Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Finds the position of a user ID in _listUsers so a dropdown bound to the same list can
    ''' preselect it. For example, with IDs [5, 9, 12] and UserID 9 it returns 1. When there is no
    ''' match it returns 0, and when an ID appears twice it returns the last match.
    ''' </summary>
    Protected Function GetSelectedIndex(ByVal UserID As Integer) As Integer
        Dim i, SelectedIndex As Integer
        For Each ruser As User In _listUsers
            If ruser.ID = UserID Then
                SelectedIndex = i
            End If
            i = i + 1
        Next
        Return SelectedIndex
    End Function

    ''' <summary>
    ''' The validity of both server-validate handlers is set directly in
    ''' grdTrustedUsers_ItemCommand.
    ''' </summary>
    Protected Sub IncomingUserIsNotEmpty(ByVal Sender As Object, ByVal Args As ServerValidateEventArgs)
    End Sub

    Protected Sub TrustedUserIsUnique(ByVal Sender As Object, ByVal Args As ServerValidateEventArgs)
    End Sub

    Protected Sub ASPxBtnClose_Click(sender As Object, e As EventArgs) Handles ASPxBtnClose.Click
        Response.Redirect("TrustedSystems.aspx")
    End Sub

End Class
