Imports RSCommon
Imports FenreNix
Imports Telerik.Web.UI
Imports DevExpress.Web
Imports System.Web.UI.WebControls
Partial Public Class EditRole
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' ID of the role being edited, or 0 for a new role. PerformInsertOrUpdate replaces it with the
    ''' ID returned by Insert, so the folder and user rows saved afterwards point at the new role.
    ''' </summary>
    Private _roleID As Integer = 0
    ''' <summary>
    ''' These fields are copied from the session user on every Page_Load. Instance fields do not
    ''' survive a postback, so the event handlers depend on Page_Load having run first in the same
    ''' request.
    ''' </summary>
    Private _userID As Integer = 0
    Private _userLogin As String = ""
    Private _isSuperUser As Boolean = False
    Private _isAdmin As Boolean = False

    Private Sub ASPxbtnSave_Click(sender As Object, e As EventArgs) Handles ASPxbtnSave.Click
        ' IsValid also covers the RoleIsUnique validator, so a duplicate role name in add mode
        ' stops the save and the redirect.
        If Page.IsValid Then
            PerformInsertOrUpdate()
            Response.Redirect("Roles.aspx")
        End If
    End Sub

    Private Sub ASPxbtnCancel_Click(sender As Object, e As EventArgs) Handles ASPxbtnCancel.Click
        Response.Redirect("Roles.aspx")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim productName As String = FenreNix.ReportConstant.GetReportConstantProductName()
        ' The product name is prefixed only when it is not blank, e.g. "Acme :: Edit Role".
        If productName.Trim.Length > 0 Then
            Page.Title = productName & " :: " & Page.Title
        End If

        ' Response.Redirect(url) ends the response, so a missing session user never reaches the
        ' field assignments below.
        Dim currentUser As FenreNix.User = TryCast(Session("RSUser"), FenreNix.User)
        If currentUser Is Nothing Then
            Response.Redirect("SignOn.aspx")
        End If

        _userID = currentUser.ID
        _userLogin = currentUser.UserLogin
        _isSuperUser = currentUser.IsSuperUser
        _isAdmin = currentUser.IsAdministrator

        ' Only super users and administrators may use this page; everyone else is sent to the
        ' error page with code 022.
        If Not currentUser.IsSuperUser AndAlso Not currentUser.IsAdministrator Then
            Response.Redirect("ApplicationError.aspx?Error=022&User=" & currentUser.UserLogin & "&Page=EditRole.aspx")
        End If

        ' The move buttons are wired to their list-box pairs on every load, postbacks included:
        ' chosen users, assigned roles and assigned users.
        ListBoxMoves.HandleMoveButtons(lbAvailable, lbChoosen, btnMoveSelectedItemsToRight, btnMoveAllItemsToRight, btnMoveSelectedItemsToLeft, btnMoveAllItemsToLeft)
        ListBoxMoves.HandleMoveButtons(lbAssignedRolesAvailable, lbAssignedRolesSelected, btnMoveAssignedRolesToRight, btnMoveAllAssignedRolesToRight, btnMoveAssignedRolesToLeft, btnMoveAllAssignedRolesToLeft)
        ListBoxMoves.HandleMoveButtons(lbAssignedUsersAvailable, lbAssignedUsersSelected, btnMoveAssignedUsersToRight, btnMoveAllAssignedUsersToRight, btnMoveAssignedUsersToLeft, btnMoveAllAssignedUsersToLeft)

        ' Mode "C" edits an existing role and any other value adds one. Role gives the ID used by
        ' the access check below and by every later lookup.
        Dim mode As String = Request.QueryString("Mode")
        _roleID = CInt(Request.QueryString("Role"))
        ' An administrator who is not a super user manages only the roles assigned to their admin role.
        If Not currentUser.IsSuperUser AndAlso _roleID > 0 AndAlso Not SecurityRole.GetAssignedAdminRoles(_userID).Exists(Function(r) r.ID = _roleID) Then
            Response.Redirect("ApplicationError.aspx?Error=022&User=" & currentUser.UserLogin & "&Page=EditRole.aspx")
        End If

        ' In VB, comparing a string with Nothing also matches "", so a missing or empty Mode both
        ' default to edit.
        If mode = Nothing Then
            mode = "C"
        End If


        ' Controls are filled only on the first request. On postback the tree and list boxes keep
        ' the user's changes, which PerformInsertOrUpdate then reads.
        If Not Page.IsPostBack Then
            ' A user who is both administrator and super user takes this branch, so the tree is
            ' scoped by _userID. A super user who is not an administrator gets 0.
            If currentUser.IsAdministrator Then
                TreeFunctions.GenerateTreeView(RadTreeFolders, currentUser.IsSuperUser, currentUser.IsAdministrator, _userID)
            ElseIf currentUser.IsSuperUser Then
                TreeFunctions.GenerateTreeView(RadTreeFolders, currentUser.IsSuperUser, currentUser.IsAdministrator, 0)
            End If

            ' Only a super user may grant the super-user flag.
            If currentUser.IsSuperUser Then
                ASPxchkSuperUser.Enabled = True
            Else
                ASPxchkSuperUser.Enabled = False
            End If

            If mode = "C" Then
                PopulateControls()
                LoadUsers()
                Dim activeTab As String = Request.QueryString("Tab")
                ' The Tab value, when present, must be an integer tab index.
                If activeTab <> Nothing Then
                    ASPxPageControl1.ActiveTabIndex = CInt(activeTab)
                End If

            Else
                SetDefaultsForAdd()
                LoadUsers()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A new role has no ID yet (lblRoleID "0") and no flags. Hiding tabs 3 and 4 means no assigned
    ''' users or roles are saved and AdminRibbonDisplay is stored as 0.
    ''' </summary>
    Private Sub SetDefaultsForAdd()
        lblRoleID.Text = "0"
        ASPxchkSuperUser.Checked = False
        ASPxchkAdmin.Checked = False
        ASPxchkPublisher.Checked = False
        ASPxchkScheduler.Checked = False
        ASPxchkViewer.Checked = False

        ASPxPageControl1.TabPages(3).Visible = False
        ASPxPageControl1.TabPages(4).Visible = False

    End Sub

    Private Sub PopulateControls()
        Dim currentRole As SecurityRole = SecurityRole.GetSecurityRoleByID(_roleID)

        lblTitle.Text = "Edit Role for " & currentRole.Role
        lblRoleID.Text = currentRole.ID.ToString()
        ASPxtxtRole.Text = currentRole.Role
        ASPxmemoDescription.Text = currentRole.Description
        ASPxchkSuperUser.Checked = currentRole.IsSuperUser
        ASPxchkAdmin.Checked = currentRole.IsAdministrator
        ASPxchkPublisher.Checked = currentRole.IsPublisher
        ASPxchkScheduler.Checked = currentRole.IsScheduler
        ASPxchkViewer.Checked = currentRole.IsViewer

        ' AdminRibbonDisplay is a sum of item values. It is decoded by trying 512, 256 and so on
        ' down to 1, selecting the item whose value fits and subtracting it. For example, 5 skips
        ' 512 through 8, selects 4 leaving 1, skips 2, selects 1 leaving 0, then itemValue becomes
        ' 0 and the loop ends.
        Dim dbValue As Integer = currentRole.AdminRibbonDisplay

        Dim itemValue As Integer = 512

        While itemValue <> 0
            If dbValue >= itemValue Then
                For Each itm As ListEditItem In Me.chklstAdminRibbonDisplay.Items
                    If CInt(itm.Value) = itemValue Then
                        itm.Selected = True
                        dbValue -= itemValue
                        Exit For
                    End If
                Next
            Else
                If itemValue = 1 Then
                    itemValue = 0
                Else
                    ' Halving stays exact because itemValue is always a power of two.
                    itemValue = CInt(itemValue / 2)
                End If
            End If

        End While

        ' Both tabs start hidden and are shown below only for administrator roles.
        ASPxPageControl1.TabPages(3).Visible = False
        ASPxPageControl1.TabPages(4).Visible = False

        ' A super-user role overrides the admin, publisher and scheduler flags, so they are
        ' cleared and locked.
        If currentRole.IsSuperUser Then
            ASPxchkAdmin.Checked = False
            ASPxchkPublisher.Checked = False
            ASPxchkScheduler.Checked = False

            ASPxchkAdmin.Enabled = False
            ASPxchkPublisher.Enabled = False
            ASPxchkScheduler.Enabled = False

        End If

        If currentRole.IsAdministrator Then
            ' For an administrator role, publisher and scheduler are cleared and locked. Tab 3
            ' then lists the users and roles this role manages.
            If (_isSuperUser) Or (_isAdmin) Then
                ASPxchkPublisher.Checked = False
                ASPxchkScheduler.Checked = False

                ASPxchkPublisher.Enabled = False
                ASPxchkScheduler.Enabled = False

                ASPxPageControl1.TabPages(3).Visible = True

                PopulateAssignedUsers()
                PopulateAssignedRoles()
            End If
        End If

        If currentRole.IsAdministrator Then
            If _isSuperUser Then
                ' The admin ribbon tab is shown only to super users. PerformInsertOrUpdate saves
                ' the ribbon value only while this tab is visible.
                ASPxPageControl1.TabPages(4).Visible = True
            End If
        End If

        ' This needs the tree already built in Page_Load, because it checks existing nodes rather
        ' than adding new ones.
        PopulateSecurityList()
    End Sub

    Private Sub PerformInsertOrUpdate()
        If Page.IsValid Then
            Dim mode As String = Request.QueryString("Mode")
            If mode = Nothing Then
                mode = "C"
            End If

            Dim newRole As New SecurityRole
            ' This holds "0" in add mode and the loaded role ID in edit mode.
            newRole.ID = CInt(lblRoleID.Text)
            newRole.Role = ASPxtxtRole.Text
            newRole.Description = ASPxmemoDescription.Text
            newRole.IsSuperUser = ASPxchkSuperUser.Checked
            newRole.IsAdministrator = ASPxchkAdmin.Checked
            newRole.IsPublisher = ASPxchkPublisher.Checked
            newRole.IsScheduler = ASPxchkScheduler.Checked
            ' The value saved is the sum of the selected item values, e.g. 4 + 1 = 5, which
            ' PopulateControls decodes back into selections.
            If ASPxPageControl1.TabPages(4).Visible AndAlso _isSuperUser Then
                Dim adminDisplayValue As Integer = 0
                For Each lstItem As ListEditItem In chklstAdminRibbonDisplay.SelectedItems
                    adminDisplayValue += CInt(lstItem.Value)
                Next
                newRole.AdminRibbonDisplay = adminDisplayValue
            Else
                newRole.AdminRibbonDisplay = 0
            End If
            If mode = "C" Then
                newRole.Update()
            Else
                ' Insert must run before any child rows are written, since they all use the ID it
                ' returns.
                _roleID = newRole.Insert()
            End If

            Dim folderID As Integer = 0

            ' Folder rights are replaced wholesale: all rows for the role are deleted, then one
            ' row is added per checked node in the Folder category.
            FolderSecurity.DeleteFolderSecurityByRoleID(_roleID)
            For Each rNode As RadTreeNode In RadTreeFolders.CheckedNodes
                If rNode.Category = "Folder" Then
                    ' Node values are "F" followed by the folder ID, as PopulateSecurityList
                    ' builds them. Substring(1) drops the prefix.
                    folderID = CInt(rNode.Value.Substring(1))
                    FolderSecurity.InsertFolderSecurity(_roleID, folderID)
                End If
            Next

            Dim appUserID As Integer = 0
            Dim appUserName As String = "Unknown"
            If _isSuperUser Then
                ' A super user sees every user, so every membership row is rebuilt from lbChoosen.
                UserRoles.DeleteUserRoleByRoleID(_roleID)
            Else
                ' Only members among the users this administrator sees (LoadUsers) are chosen again below; the others stay.
                Dim shownUsers As List(Of FenreNix.User) = FenreNix.User.GetAllUsers(_userID)
                For Each userRole As UserRoles In UserRoles.GetUserRolesByRoleID(_roleID)
                    ' Rows with UserID 0 are removed as well. Rows for users outside this
                    ' administrator's list are kept because lbChoosen cannot contain them.
                    If userRole.UserID = 0 OrElse shownUsers.Exists(Function(u) u.ID = userRole.UserID) Then UserRoles.DeleteUserRoleByID(userRole.ID)
                Next
            End If
            appUserName = _userLogin

            ' Going by the calls in this method, InsertUserRole takes the role, then a member
            ' user, an assigned role, an assigned user, and finally the login that made the
            ' change. Only one of the middle three is set per row.
            For Each lstItem As ListEditItem In Me.lbChoosen.Items
                appUserID = CInt(lstItem.Value)
                UserRoles.InsertUserRole(_roleID, appUserID, Nothing, Nothing, appUserName)
            Next

            ' When an administrator adds a role, it is linked as an assigned role of the first
            ' admin role returned for that user. adminRoleID stays 0 if none is found.
            If _isAdmin Then
                If mode <> "C" Then
                    Dim adminRoleID As Integer = 0
                    Dim listAdminRole As List(Of UserRoles) = UserRoles.GetAdminAssignedRolesByUserID(_userID)
                    If listAdminRole.Count > 0 Then
                        adminRoleID = listAdminRole(0).RoleID
                    End If
                    UserRoles.InsertUserRole(adminRoleID, Nothing, _roleID, Nothing, appUserName)
                End If
            End If

            ' Assigned users and roles are rebuilt only when tab 3 was shown, meaning an existing
            ' administrator role. Otherwise the existing rows are left untouched.
            If ASPxPageControl1.TabPages(3).Visible AndAlso ((_isSuperUser Or _isAdmin)) Then
                UserRoles.DeleteAssignedUsersByRoleID(_roleID)
                For Each lstItem As ListEditItem In Me.lbAssignedUsersSelected.Items
                    Dim appUser_ID As Integer = CInt(lstItem.Value)
                    UserRoles.InsertUserRole(_roleID, Nothing, Nothing, appUser_ID, appUserName)
                Next
            End If

            If ASPxPageControl1.TabPages(3).Visible AndAlso ((_isSuperUser Or _isAdmin)) Then
                UserRoles.DeleteUserAssignedRoleByRoleID(_roleID)
                For Each lstItem As ListEditItem In Me.lbAssignedRolesSelected.Items
                    Dim appRoleID As Integer = CInt(lstItem.Value)
                    UserRoles.InsertUserRole(_roleID, Nothing, appRoleID, Nothing, appUserName)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uniqueness is checked only in add mode ("A"). Edits and a missing Mode always pass, so
    ''' renaming a role is not checked here.
    ''' </summary>
    Protected Sub RoleIsUnique(Sender As Object, Args As ServerValidateEventArgs)

        Dim mode As String = Request.QueryString("Mode")
        If mode = Nothing Then
            mode = "C"
        End If

        If mode = "A" Then
            If SecurityRole.RoleExistsInDB(Args.Value) = True Then
                Args.IsValid = False
            Else
                Args.IsValid = True
            End If
        Else
            Args.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Checks the tree node of each folder the role can access; node keys use the same "F" prefix
    ''' that is stripped when saving.
    ''' </summary>
    Private Sub PopulateSecurityList()
        Dim secFoldersList As List(Of DocumentFolder) = DocumentFolder.GetFoldersByRole(_roleID)
        For Each dFolder As DocumentFolder In secFoldersList
            Dim sFolder As String = "F" & dFolder.ID.ToString()
            TreeFunctions.FindTreeNode(RadTreeFolders, sFolder, True, False, 0)
        Next

    End Sub

    Private Sub RadTreeFolders_NodeCheck(sender As Object, e As RadTreeNodeEventArgs) Handles RadTreeFolders.NodeCheck
        Dim currentNode As RadTreeNode = e.Node
        ' Node values carry a one-character prefix before the numeric ID.
        Dim currentNodeID As Integer = CInt(currentNode.Value.Substring(1))
        Dim currentNodeChecked As Boolean = currentNode.Checked

        ' With child selection on, the children take this node's checked state. Otherwise they are
        ' loaded unchecked whatever this node's state.
        If chkSelectChildNodes.Checked Then
            TreeFunctions.LoadChildNodes(currentNode, currentNodeID, currentNodeChecked, True, False, TryCast(Session("RSUser"), FenreNix.User))
        ElseIf Not chkSelectChildNodes.Checked AndAlso currentNodeChecked Then
            TreeFunctions.LoadChildNodes(currentNode, currentNodeID, False, True, False, TryCast(Session("RSUser"), FenreNix.User))
        ElseIf Not chkSelectChildNodes.Checked AndAlso Not currentNodeChecked Then
            TreeFunctions.LoadChildNodes(currentNode, currentNodeID, False, True, False, TryCast(Session("RSUser"), FenreNix.User))
        End If

        currentNode.Expanded = True
    End Sub

    Private Sub RadTreeFolders_NodeClick(sender As Object, e As RadTreeNodeEventArgs) Handles RadTreeFolders.NodeClick
        Dim currentNode As RadTreeNode = e.Node
        Dim currentNodeID As Integer = CInt(currentNode.Value.Substring(1))

        ' Clicking a node loads its children unchecked and expands it.
        TreeFunctions.LoadChildNodes(currentNode, currentNodeID, False, True, False, TryCast(Session("RSUser"), FenreNix.User))
        currentNode.Expanded = True
    End Sub

    Private Sub RadTreeFolders_NodeExpand(sender As Object, e As RadTreeNodeEventArgs) Handles RadTreeFolders.NodeExpand
        Dim currentNode As Telerik.Web.UI.RadTreeNode = e.Node

        ' Children are loaded for the current user's ID when the node is expanded.
        TreeFunctions.ExpandNode(e, False, _userID, True, True)
        currentNode.Expanded = True

    End Sub
    ''' <summary>
    ''' Load all the available users
    ''' </summary>
    Protected Sub LoadUsers()

        ' This stays empty for a user who is neither super user nor administrator, though
        ' Page_Load already redirects such users.
        Dim listUsers As New List(Of FenreNix.User)

        If Not _isSuperUser AndAlso _isAdmin Then
            ' An administrator sees only the users returned for their own ID. The save step relies
            ' on this same list when it decides which memberships to delete.
            listUsers = FenreNix.User.GetAllUsers(_userID)
        ElseIf _isSuperUser Then
            listUsers = FenreNix.User.GetAllUsers(Nothing)
        End If


        Me.lbAvailable.DataSource = listUsers
        Me.lbAvailable.TextField = "UserLogin"
        Me.lbAvailable.ValueField = "ID"
        Me.lbAvailable.DataBind()

        Dim listUserRoles As New List(Of UserRoles)
        If _isSuperUser Then
            listUserRoles = UserRoles.GetUserRolesByRoleID(_roleID)
        ElseIf _isAdmin Then
            listUserRoles = UserRoles.GetUserRolesByRoleID(_roleID)
        End If

        ' Members are copied into lbChoosen by matching their ID against lbAvailable, so members
        ' missing from the visible list are not shown.
        If listUserRoles IsNot Nothing AndAlso listUserRoles.Count > 0 Then
            For Each userRole As UserRoles In listUserRoles
                Dim lstItemUser As ListEditItem = Me.lbAvailable.Items.FindByValue(userRole.UserID.ToString)
                If lstItemUser IsNot Nothing Then
                    Me.lbChoosen.Items.Add(lstItemUser)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills tab 3's assigned-user lists from the same user scope as LoadUsers, then pre-selects
    ''' the users already assigned to this role.
    ''' </summary>
    Private Sub PopulateAssignedUsers()
        Dim listUsers As New List(Of FenreNix.User)

        If Not _isSuperUser AndAlso _isAdmin Then
            listUsers = FenreNix.User.GetAllUsers(_userID)
        ElseIf _isSuperUser Then
            listUsers = FenreNix.User.GetAllUsers(Nothing)
        End If

        Me.lbAssignedUsersAvailable.DataSource = listUsers
        Me.lbAssignedUsersAvailable.TextField = "UserLogin"
        Me.lbAssignedUsersAvailable.ValueField = "ID"
        Me.lbAssignedUsersAvailable.DataBind()

        Dim listUserRoles As New List(Of UserRoles)

        listUserRoles = UserRoles.GetAssignedUsersByRoleID(_roleID)

        If listUserRoles IsNot Nothing AndAlso listUserRoles.Count > 0 Then
            For Each userRole As UserRoles In listUserRoles
                Dim lstItemUser As ListEditItem = Me.lbAssignedUsersAvailable.Items.FindByValue(userRole.AssignedUserID.ToString)
                If lstItemUser IsNot Nothing Then
                    Me.lbAssignedUsersSelected.Items.Add(lstItemUser)
                End If
            Next
        End If
    End Sub

    Private Sub PopulateAssignedRoles()
        Dim listAdminRoles As New List(Of SecurityRole)

        ' An administrator can assign only the roles already assigned to their admin role, while a
        ' super user gets every role.
        If Not _isSuperUser AndAlso _isAdmin Then
            listAdminRoles = SecurityRole.GetAssignedAdminRoles(_userID)
        ElseIf _isSuperUser Then
            listAdminRoles = SecurityRole.GetSecurityRoles(Nothing)
        End If

        Me.lbAssignedRolesAvailable.DataSource = listAdminRoles
        Me.lbAssignedRolesAvailable.TextField = "Role"
        Me.lbAssignedRolesAvailable.ValueField = "ID"
        Me.lbAssignedRolesAvailable.DataBind()

        Dim listUserRoles As New List(Of UserRoles)
        listUserRoles = UserRoles.GetAssignedRolesByRoleID(_roleID)

        If listUserRoles IsNot Nothing AndAlso listUserRoles.Count > 0 Then
            For Each userRole As UserRoles In listUserRoles

                ' Assigned roles not in the available list are skipped, so they stay out of the
                ' selected list and are removed when tab 3 is saved.
                Dim lstItemRole As ListEditItem = Me.lbAssignedRolesAvailable.Items.FindByValue(userRole.AssignedRoleID.ToString)
                If lstItemRole IsNot Nothing Then
                    Me.lbAssignedRolesSelected.Items.Add(lstItemRole)
                End If
            Next
        End If
    End Sub
End Class
