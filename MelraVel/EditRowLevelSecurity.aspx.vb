' Code-behind for a page that creates or changes one row-level security rule: a role, a folder, a
' table, a column, an operator and a comparison value. Only a signed-in super user or
' administrator gets past the load checks. The Mode query value decides the path: "C" loads the
' existing rule named by RSRowId into the controls, and any other value fills the lists for a
' blank rule. The folder list always depends on the selected role, so the role list is bound
' first. Save re-reads Mode and updates or inserts, then both buttons return to RowSecurity.aspx.
Imports System.Web.UI.WebControls
Imports DevExpress.Web
Imports FenreNix

Public Class EditRowLevelSecurity
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim rsUser As User = CType(Session("RSUser"), User)

        ' Passing True ends the response here, so the role checks below never run without a
        ' session user.
        If rsUser Is Nothing Then
            Response.Redirect("SignOn.aspx", True)
        End If

        'Check user is a Super User or Administrator
        If rsUser.IsSuperUser = False AndAlso rsUser.IsAdministrator = False Then
            Response.Redirect("ApplicationError.aspx?Error=022&User=" & rsUser.UserLogin & "&Page=EditRowSecurity.aspx")
        End If

        ' Lists are bound only on the first request; on postback the controls keep their state and
        ' the handlers below adjust them.
        If Not Page.IsPostBack Then

            Dim productName As String = ReportConstant.GetReportConstantProductName

            If productName.Trim.Length > 0 Then
                Page.Title = productName & " :: " & Page.Title
            End If

            Dim mode As String = Request.QueryString("Mode")

            If mode = Nothing Then 'Default to Modify
                mode = "C"
            End If

            If mode = "C" Then
                PopulateControls()
            Else
                SetDefaultsForAdd()
            End If

        End If

        Dim style As Integer = CInt(Request.QueryString("Style"))

    End Sub

    Private Sub PopulateControls()

        Dim currentRowSecurity As New RowSecurity

        ' Loads the stored rule, then binds each list before selecting its saved value, since a
        ' selection only sticks once the items exist.
        currentRowSecurity = RowSecurity.GetRowSecurityByID(CInt(Request.QueryString("RSRowId")))

        PopulateRoleList(currentRowSecurity.RoleID)
        PopulateFolderList(currentRowSecurity.RoleID, currentRowSecurity.FolderID)

        txtDatabaseTable.Text = currentRowSecurity.Table
        txtDatabaseColumn.Text = currentRowSecurity.Column
        PopulateOperatorList(currentRowSecurity.RowOperator)

        ' A value beginning with "@UserID" is a user-ID token picked from ddlUserID rather than
        ' free text, so the text box and its required validator are switched off and the matching
        ' dropdown item is selected.
        If currentRowSecurity.Value.StartsWith("@UserID") Then

            txtSelectionValue.Text = ""
            txtSelectionValue.Visible = False
            rfvSelectionValue.Enabled = False
            ddlUserID.Visible = True

            ddlUserID.ClearSelection()

            Dim li As ListItem = ddlUserID.Items.FindByValue(currentRowSecurity.Value)
            If li IsNot Nothing Then
                li.Selected = True
            End If


            optUserEntered.Checked = False
            optUserID.Checked = True

        Else

            txtSelectionValue.Text = currentRowSecurity.Value
            txtSelectionValue.Visible = True
            rfvSelectionValue.Enabled = True
            ddlUserID.Visible = False

            optUserEntered.Checked = True
            optUserID.Checked = False

        End If

    End Sub

    Private Sub PopulateRoleList()

        Dim lstRoles As List(Of SecurityRole) = SecurityRole.GetSecurityRoles(0)

        ddlRoleList.DataSource = lstRoles
        ddlRoleList.DataBind()

    End Sub

    ''' <summary>
    ''' Rebinds all roles and selects RoleID if it is present; an unknown ID leaves the list's
    ''' default selection.
    ''' </summary>
    Private Sub PopulateRoleList(ByVal RoleID As Integer)

        PopulateRoleList()

        ddlRoleList.ClearSelection()

        Dim li As ListItem = ddlRoleList.Items.FindByValue(RoleID.ToString)
        If li IsNot Nothing Then
            li.Selected = True
        End If

    End Sub

    Private Sub PopulateFolderList(ByVal RoleID As Integer)

        Dim lstFolders As List(Of DocumentFolder) = DocumentFolder.GetFoldersByRole(RoleID)

        ddlFolderList.DataSource = lstFolders
        ddlFolderList.DataBind()

    End Sub

    ''' <summary>
    ''' FolderID is matched on the item value, so a folder the role no longer has just leaves the
    ''' default selection.
    ''' </summary>
    Private Sub PopulateFolderList(ByVal RoleID As Integer, ByVal FolderID As Integer)

        PopulateFolderList(RoleID)

        ddlFolderList.ClearSelection()

        Dim li As ListItem = ddlFolderList.Items.FindByValue(CStr(FolderID))
        If li IsNot Nothing Then
            li.Selected = True
        End If

    End Sub

    Private Sub PopulateOperatorList()

        Dim dr As IDataReader

        dr = GeneralSQL.GetDataReader("SELECT * FROM Operators ORDER BY SortOrder")

        ddlOperator.DataSource = dr
        ddlOperator.DataBind()

        ' DataBind reads every row at once, so the reader can be closed straight after binding.
        dr.Close()

    End Sub

    Private Sub PopulateOperatorList(ByVal RowOperator As String)

        PopulateOperatorList()

        ddlOperator.ClearSelection()

        ' The saved operator is matched against item text, not item value.
        Dim li As ListItem = ddlOperator.Items.FindByText(RowOperator)
        If li IsNot Nothing Then
            li.Selected = True
        End If

    End Sub

    Private Sub SetDefaultsForAdd()

        Dim RoleID As Integer = CInt(Request.QueryString("RoleID"))

        ' Nothing for an Integer is 0, so a RoleID of 0 counts as absent and the role list is
        ' bound with no preset selection.
        If RoleID <> Nothing Then
            PopulateRoleList(RoleID)
        Else
            PopulateRoleList()
        End If

        ' Folders are loaded for whichever role is selected, which is the first item in the list
        ' when none was preset.
        PopulateFolderList(CInt(ddlRoleList.SelectedItem.Value))

        PopulateOperatorList()

        ddlUserID.Visible = False

    End Sub

    ''' <summary>
    ''' This handler and the next one mirror each other: free-text mode shows the text box and
    ''' enables its required validator, and user-ID mode hides both and shows ddlUserID.
    ''' </summary>
    Private Sub optUserEntered_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optUserEntered.CheckedChanged

        If optUserEntered.Checked = True Then
            txtSelectionValue.Visible = True
            rfvSelectionValue.Enabled = True
            ddlUserID.Visible = False
        Else
            txtSelectionValue.Visible = False
            rfvSelectionValue.Enabled = False
            ddlUserID.Visible = True
        End If

    End Sub

    Private Sub optUserID_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optUserID.CheckedChanged

        If optUserID.Checked = True Then
            txtSelectionValue.Visible = False
            rfvSelectionValue.Enabled = False
            ddlUserID.Visible = True
        Else
            txtSelectionValue.Visible = True
            rfvSelectionValue.Enabled = True
            ddlUserID.Visible = False
        End If

    End Sub

    Private Sub ddlRoleList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlRoleList.SelectedIndexChanged

        ' A role change rebinds the folder list for the new role and drops any earlier folder
        ' choice.
        Dim intRoleId As Integer = CInt(ddlRoleList.SelectedItem.Value)
        PopulateFolderList(intRoleId)

    End Sub

    Private Sub dxbtnSave_Click(sender As Object, e As EventArgs) Handles dxbtnSave.Click

        ' Validation runs only on the controls that are enabled, which is why the radio handlers
        ' switch rfvSelectionValue on and off.
        If Page.IsValid Then

            Dim mode As String = Request.QueryString("Mode")
            Dim RSRowId As Integer = CInt(Request.QueryString("RSRowId"))

            If mode = Nothing Then 'Default to Modify
                mode = "C"
            End If

            Dim currentRowSecurity As New RowSecurity

            ' For a change, the stored rule is fetched first so that fields the form does not edit
            ' keep their values. For an add, ID 0 marks a new row.
            If mode = "C" Then
                currentRowSecurity = RowSecurity.GetRowSecurityByID(RSRowId)
            Else
                currentRowSecurity.ID = 0
            End If

            currentRowSecurity.RoleID = CInt(ddlRoleList.SelectedItem.Value)
            currentRowSecurity.FolderID = CInt(ddlFolderList.SelectedItem.Value)
            currentRowSecurity.Table = txtDatabaseTable.Text
            currentRowSecurity.Column = txtDatabaseColumn.Text
            currentRowSecurity.RowOperator = ddlOperator.SelectedItem.Value

            ' The value comes from whichever input the radio buttons made visible, so only one of
            ' the two is ever saved.
            If optUserEntered.Checked = True Then
                currentRowSecurity.Value = txtSelectionValue.Text
            Else
                currentRowSecurity.Value = ddlUserID.SelectedItem.Value
            End If

            If mode = "C" Then
                RowSecurity.UpdateRowSecurity(currentRowSecurity)
            Else
                RowSecurity.InsertRowSecurity(currentRowSecurity)
            End If

            Response.Redirect("RowSecurity.aspx")
        End If
    End Sub

    Private Sub dxbtnCancel_Click(sender As Object, e As EventArgs) Handles dxbtnCancel.Click
        Response.Redirect("RowSecurity.aspx")
    End Sub

End Class
