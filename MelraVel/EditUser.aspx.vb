Imports System.Data.SqlClient
Imports MelraVel.WebUIHelper
Imports FenreNix

Partial Public Class EditUser
	Inherits System.Web.UI.Page

    ''' <summary>
    ''' ID of the user whose record the page edits. Page_Load sets it on every request from the
    ''' query mode and session, so the save and tree handlers that run later see the same value. In
    ''' Add mode it stays 0 until btnSave_Click takes the ID returned by InsertUser.
    ''' </summary>
    Dim _UserID As Integer = 0
    ''' <summary>
    ''' Copied from the signed-on session user on each request. Together with _IsAdmin it decides
    ''' which controls are enabled, which roles can be picked, whether roles and security are saved,
    ''' and where Save and Cancel redirect.
    ''' </summary>
    Dim _IsSuperUser As Boolean = False
    Dim _IsAdmin As Boolean = False

#Region "Page Load/Events"
    ''' <summary>
    ''' Runs on every request, postbacks included, before the button and tree handlers. It resolves
    ''' the target user and re-applies typed passwords every time, but fills the controls only on
    ''' the first request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim productName As String = FenreNix.ReportConstant.GetReportConstantProductName()
        If productName.Trim.Length > 0 Then
            Page.Title = productName & " :: " & Page.Title
        End If

        ' The signed-on user is kept in session under "RSUser". When it is missing,
        ' Response.Redirect ends the request by default, so the property reads below never run
        ' against Nothing.
        Dim user As FenreNix.User = TryCast(Session("RSUser"), FenreNix.User)

        If user Is Nothing Then
            Response.Redirect("SignOn.aspx")
        End If

        If user.IsSuperUser = True Then
            _IsSuperUser = True
        Else
            _IsSuperUser = False
        End If

        If user.IsAdministrator = True Then
            _IsAdmin = True
        Else
            _IsAdmin = False
        End If

        ' M edits the signed-on user's own record and C edits the user in session "editUserID".
        ' Copy starts a new user from session "copyUserID", and A or any other value adds a new
        ' user. In VB a string compared to Nothing is true for both null and empty, so a missing
        ' or blank Mode is treated as C.
        Dim Mode As String = Request.QueryString("Mode")
        If Mode = Nothing Then
            Mode = "C"
            ' With no user chosen there is nothing to edit, so admins go back to the user list and
            ' others go home.
            If Session("editUserID") Is Nothing Then
                If _IsSuperUser Or _IsAdmin Then
                    Response.Redirect("Users.aspx")
                Else
                    Response.Redirect("Home.aspx")
                End If
            End If
            _UserID = CInt(Session("editUserID").ToString)
        Else
            If Mode = "M" Then
                _UserID = user.ID
            Else
                If Mode = "C" Then
                    _UserID = CInt(Session("editUserID").ToString)
                Else
                    If Mode = "Copy" Then
                        _UserID = CInt(Session("copyUserID").ToString)
                    Else
                        'From Add Mode
                    End If
                End If
            End If
        End If

        ' ASP.NET does not render Text for password-mode text boxes. Copying the trimmed typed
        ' text into the value attribute sends it back with the page, so it survives postbacks such
        ' as tree checks. Attributes persist in view state, so when nothing is typed the attribute
        ' keeps the masked value set by PopulateControls. Both branches apply the same handling,
        ' whatever the mode.
        Dim tempPassword As String = ""
        If Mode = "A" Then
            If txtPassword.Text.Trim.Length > 0 Then
                tempPassword = txtPassword.Text.Trim
                txtPassword.Attributes("value") = txtPassword.Text.Trim
            End If

            If txtConfirmPassword.Text.Trim.Length > 0 Then
                txtConfirmPassword.Attributes("value") = txtConfirmPassword.Text.Trim
            End If
        Else
            If txtPassword.Text.Trim.Length > 0 Then
                tempPassword = txtPassword.Text.Trim
                txtPassword.Attributes("value") = txtPassword.Text.Trim
            End If

            If txtConfirmPassword.Text.Trim.Length > 0 Then
                txtConfirmPassword.Attributes("value") = txtConfirmPassword.Text.Trim
            End If
        End If

        If tempPassword IsNot Nothing AndAlso tempPassword.Trim.Length > 0 Then
            txtPassword.Text = tempPassword
        End If

        ' Only the first request fills the controls. Postbacks rely on view state, and
        ' repopulating would overwrite the user's edits.
        If Not Page.IsPostBack Then

            ' The folder tree is built from the signed-on user's rights, not the edited user's.
            TreeFunctions.GenerateTreeView(RadTreeFolders, user.IsSuperUser, user.IsAdministrator, user.ID)

            Select Case Mode
                Case "C", "M", "Copy"
                    PopulateControls(Mode)
                Case "A"
                    SetDefaultsForAdd()
                ' Unknown modes get the Add defaults, matching the ID logic above, where _UserID
                ' stays 0.
                Case Else
                    SetDefaultsForAdd()
            End Select

            ' Users who are neither admin nor super user can only edit their own details. The
            ' login, Windows flag, Active flag and tabs 2–4 (roles and security, in markup tab
            ' order) are locked, and btnSave_Click also ignores those fields for them.
            If _IsSuperUser Or _IsAdmin Then
                WebUIHelper.SetFocus(txtUserName)
            Else
                WebUIHelper.SetFocus(txtFirstName)

                txtUserName.Enabled = False
                chkWindowsUserID.Enabled = False
                chkActive.Enabled = False

                ASPxPageControl1.TabPages(2).Enabled = False
                ASPxPageControl1.TabPages(3).Enabled = False
                ASPxPageControl1.TabPages(4).Enabled = False
            End If
        End If

    End Sub
#End Region

#Region "Page Functions"
    ''' <summary>
    ''' Loads the target user once and fills every tab. In Copy mode the loaded user is the source,
    ''' and ViewState "UserID" is 0 to mark a record to insert. In C mode btnSave_Click reads
    ''' ViewState "UserID" back.
    ''' </summary>
    Private Sub PopulateControls(ByVal mode As String)
        Dim thisUser As New FenreNix.User
        thisUser = FenreNix.User.GetUserByID(_UserID)

        Select Case mode
            Case "C", "M"
                lblTitle.Text = "Edit User: " & thisUser.UserLogin
                txtUserName.Text = thisUser.UserLogin
                Me.ViewState.Add("UserID", thisUser.ID)
            Case "Copy"
                lblTitle.Text = "Edit User: Copy of " & thisUser.UserLogin
                txtUserName.Text = "Copy of " & thisUser.UserLogin
                Me.ViewState.Add("UserID", 0)
        End Select

        ASPxlblUserID.Text = _UserID.ToString
        ' The controls get the masked password, never the real one. btnSave_Click compares the
        ' submitted value with PasswordMasked and, on a match, keeps the stored password, so
        ' saving without retyping leaves it unchanged.
        txtPassword.Text = thisUser.PasswordMasked
        txtPassword.Attributes.Add("value", thisUser.PasswordMasked)
        txtConfirmPassword.Attributes.Add("value", thisUser.PasswordMasked)

        txtConfirmPassword.Text = thisUser.PasswordMasked
        txtConfirmPassword.Attributes.Add("value", thisUser.PasswordMasked)

        txtFirstName.Text = thisUser.FirstName
        txtLastName.Text = thisUser.LastName
        txtEmail.Text = thisUser.Email
        chkWindowsUserID.Checked = thisUser.WindowsUserID
        chkActive.Checked = thisUser.Active

        ' Windows-authenticated users have no page password. Hiding both rows and disabling the
        ' three validators keeps empty boxes from failing validation.
        ' chkWindowsUserID_CheckedChanged repeats this logic.
        If thisUser.WindowsUserID = True Then
            rowPassword.Visible = False
            rowPasswordConfirm.Visible = False
            cvalPasswordNotEmpty.Enabled = False
            cvalConfirmPasswordNotEmpty.Enabled = False
            valComparePasswords.Enabled = False
        Else
            rowPassword.Visible = True
            rowPasswordConfirm.Visible = True
            cvalPasswordNotEmpty.Enabled = True
            cvalConfirmPasswordNotEmpty.Enabled = True
            valComparePasswords.Enabled = True
        End If

        ' An empty value means the user has no stored option, because choosing "global" on save
        ' deletes it, so the dropdown keeps its markup default. Otherwise the first item with a
        ' matching value is selected; a stored value that matches no item leaves nothing selected
        ' after ClearSelection.
        Dim optionValue As String = UserOption.GetOptionValueByUserIDAndDescription(_UserID, "MinimalHomePage")
        If Not optionValue = String.Empty Then
            ddlMinimalHomePage.ClearSelection()

            Dim item As ListItem
            For Each item In ddlMinimalHomePage.Items
                If item.Value = optionValue Then
                    item.Selected = True
                    Exit For
                End If
            Next
        End If

        optionValue = UserOption.GetOptionValueByUserIDAndDescription(_UserID, "DisplayFavorites")
        If Not optionValue = String.Empty Then
            ddlDisplayFavorites.ClearSelection()

            Dim item As ListItem
            For Each item In ddlDisplayFavorites.Items
                If item.Value = optionValue Then
                    item.Selected = True
                    Exit For
                End If
            Next
        End If

        ' Shown as stored. btnSave_Click rewrites it from the login box on every admin save.
        lblEncryptedUserName.Text = UserOption.GetOptionValueByUserIDAndDescription(_UserID, "EncryptedUserName")

        txtUserID2.Text = thisUser.UserID2
        txtUserID3.Text = thisUser.UserID3
        txtUserID4.Text = thisUser.UserID4
        txtUserID5.Text = thisUser.UserID5

        ' "C" makes PopulateRoleList preselect the target's current roles. In Copy mode _UserID is
        ' the source user, so the copy starts with the source's roles and folder and document
        ' rights.
        PopulateRoleList("C")
        ' Must run after the tree is generated in Page_Load, because it looks up nodes in
        ' RadTreeFolders.
        PopulateSecurityList()

        If mode = "Copy" Then
            lblLastLogon.Text = "New User"
            lblLogonCount.Text = "0"
        Else
            ' Uses the server culture's short date and time formats.
            lblLastLogon.Text = thisUser.LastLogon.ToShortDateString & " " & thisUser.LastLogon.ToShortTimeString
            lblLogonCount.Text = thisUser.LogonCount.ToString
        End If

    End Sub

    ''' <summary>
    ''' New users start active. "A" lists the pickable roles without preselecting any, and the
    ''' security list stays empty.
    ''' </summary>
    Private Sub SetDefaultsForAdd()
        chkActive.Checked = True
        lblLastLogon.Text = "New User"
        lblLogonCount.Text = "0"

        PopulateRoleList("A")
    End Sub

    ''' <summary>
    ''' Runs after Page_Load, so _UserID and the role flags are already set for this request. The
    ''' custom validators are set by ValidatePassword and ValidateUserName before Page.IsValid is
    ''' read.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ValidatePassword()
        ValidateUserName()

        If Page.IsValid Then
            Dim Mode As String = Request.QueryString("Mode")
            If Mode = Nothing Then
                Mode = "C"
            End If

            ' A non-admin whose query string asks for Add or Copy is sent home without saving.
            If Not (_IsSuperUser Or _IsAdmin) AndAlso Not (Mode = "C" OrElse Mode = "M") Then
                Response.Redirect("Home.aspx")
            End If

            Dim thisUser As New FenreNix.User
            Select Case Mode
                Case "C", "M"
                    ' In C mode the ID comes from view state written on first load, so the saved
                    ' record is the one the page was opened for even if session "editUserID"
                    ' changes in the meantime. In M mode _UserID is already the signed-on user's
                    ' ID.
                    If Mode = "C" Then _UserID = CInt(ViewState("UserID"))
                    thisUser = FenreNix.User.GetUserByID(_UserID)
                ' ID 0 marks a new record. Copy and Add start from a blank User, so only the
                ' fields on the form are carried over.
                Case "Copy"
                    thisUser.ID = 0
                Case Else
                    thisUser.ID = 0
            End Select

            ' The login, Windows and Active values come from the form only for admins or for new
            ' records. A non-admin editing keeps the stored values.
            If _IsSuperUser Or _IsAdmin OrElse Not (Mode = "C" OrElse Mode = "M") Then
                thisUser.UserLogin = txtUserName.Text
            End If
            thisUser.FirstName = txtFirstName.Text
            thisUser.LastName = txtLastName.Text
            thisUser.Email = txtEmail.Text
            If _IsSuperUser Or _IsAdmin OrElse Not (Mode = "C" OrElse Mode = "M") Then
                thisUser.WindowsUserID = chkWindowsUserID.Checked
                thisUser.Active = chkActive.Checked
            End If

            ' In C mode the password comes from the value attribute, which Page_Load refreshed
            ' with any typed text. If nothing was typed it still holds the masked value, which the
            ' check below swaps for the stored Password. Other modes read Text. In Copy,
            ' sourceUser is the copied user, so an unchanged masked value copies the source's
            ' password.
            Dim tempPassword As String = ""
            If Not thisUser.WindowsUserID Then
                If Mode = "C" Then
                    tempPassword = txtPassword.Attributes("value")
                Else
                    tempPassword = txtPassword.Text
                End If

                If Mode = "C" OrElse Mode = "M" OrElse Mode = "Copy" Then
                    Dim sourceUser As FenreNix.User = FenreNix.User.GetUserByID(_UserID)
                    If tempPassword = sourceUser.PasswordMasked Then
                        tempPassword = sourceUser.Password
                    End If
                End If
            Else
                ' Windows-authenticated users are saved with an empty password.
                tempPassword = ""
            End If

            ' When the encrypt-passwords setting is on, the value is encrypted just before it is
            ' assigned; Windows users are skipped.
            If (Dorveno.RSCommon.IsEncryptPasswordsOn() AndAlso Not thisUser.WindowsUserID) Then
                tempPassword = Dorveno.Common.Crypto.EncryptData(tempPassword)
            End If

            thisUser.Password = tempPassword
            thisUser.UserID2 = txtUserID2.Text
            thisUser.UserID3 = txtUserID3.Text
            thisUser.UserID4 = txtUserID4.Text
            thisUser.UserID5 = txtUserID5.Text

            ' C and M update in place. Add and Copy insert and take the new ID, which every later
            ' role, security and option write uses.
            If Mode = "C" OrElse Mode = "M" Then
                FenreNix.User.UpdateUser(thisUser)
            Else
                _UserID = FenreNix.User.InsertUser(thisUser)
            End If

            ' Roles, folder and document rights and the encrypted login are rewritten only by
            ' admins and super users, whose tabs are the only ones enabled for these fields.
            If _IsSuperUser Or _IsAdmin Then
                Dim SessionUser As FenreNix.User = TryCast(Session("RSUser"), FenreNix.User)

                If SessionUser Is Nothing Then
                    Response.Redirect("SignOn.aspx")
                End If

                'This is awful, but there is no good way to view all assigned roles, and delete them all as a group.
                'so selecting all of the individual roles and deleting them one at a time
                If _IsSuperUser Then
                    ' A super user clears all of the target's roles. An admin removes only the
                    ' roles it could pick: its own roles when editing itself, otherwise its admin
                    ' roles. This is the same list PopulateRoleList shows, so roles outside the
                    ' admin's reach survive.
                    UserRoles.DeleteUserRoleByUserID(_UserID)
                Else
                    Dim pickableRoles As List(Of SecurityRole)
                    If _UserID = SessionUser.ID Then
                        pickableRoles = SecurityRole.GetAssignedRoles(SessionUser.ID)
                    Else
                        pickableRoles = SecurityRole.GetAssignedAdminRoles(SessionUser.ID)
                    End If

                    Dim currentRoles As List(Of UserRoles) = UserRoles.GetUserRolesByUserID(_UserID)
                    If currentRoles IsNot Nothing AndAlso pickableRoles IsNot Nothing Then
                        For Each currentRole As UserRoles In currentRoles
                            For Each pickableRole As SecurityRole In pickableRoles
                                If pickableRole.ID = currentRole.RoleID Then
                                    UserRoles.DeleteUserRoleByID(currentRole.ID)
                                    Exit For
                                End If
                            Next
                        Next
                    End If
                End If
                ' Each selected role is inserted after the delete, so unselecting a pickable role
                ' removes it. Here the target ID goes in the second argument.
                For Each item As ListItem In pickRoles.GetSelectedItems
                    UserRoles.InsertUserRole(CInt(item.Value), _UserID, 0, 0, SessionUser.UserLogin)
                Next

                'If assigning someone else a role and you are administrator, then administrator has to be assigned above as well
                'this depends on which role assigned.  Probably should have second table that holds list of roles as user that was 
                'admin and which roles the admins role, but for now doing the easy way...
                If _IsAdmin Then
                    ' For each administrator role the admin holds, the first existing row linking
                    ' that role to the target through AssignedUserID is deleted. A new row is then
                    ' inserted with the target ID in the fourth argument, so repeated saves leave
                    ' one such row per role.
                    Dim roles As New List(Of SecurityRole)
                    roles = SecurityRole.GetAssignedRoles(SessionUser.ID)

                    For Each role As SecurityRole In roles
                        If role.IsAdministrator Then
                            Dim existingRoles As New List(Of UserRoles)
                            existingRoles = UserRoles.GetAdminAssignedUsersByRoleID(role.ID, SessionUser.ID)

                            For Each existingRole As UserRoles In existingRoles
                                If existingRole.AssignedUserID = _UserID Then
                                    UserRoles.DeleteUserRoleByID(existingRole.ID)
                                    Exit For
                                End If
                            Next

                            UserRoles.InsertUserRole(role.ID, 0, 0, _UserID, SessionUser.UserLogin)
                        End If
                    Next
                End If

                Dim folderID As Integer = 0
                Dim docID As Integer = 0

                ' Folder and document rights are replaced wholesale by the checked tree nodes. A
                ' node value is a type letter plus the numeric ID, so "F12" becomes folder 12 and
                ' "D7" becomes document 7. Values starting with any other letter are ignored.
                UserFolderSecurity.DeleteUserFolderSecurityByUserID(_UserID)
                UserDocumentSecurity.DeleteUserDocumentSecurityByUserID(_UserID)

                Dim pNode As Telerik.Web.UI.RadTreeNode
                For Each pNode In RadTreeFolders.CheckedNodes
                    Select Case pNode.Value.Substring(0, 1)
                        Case "D"
                            docID = CInt(pNode.Value.Substring(1))
                            folderID = 0

                            UserDocumentSecurity.InsertUserDocumentSecurity(_UserID, docID, thisUser.UserLogin)
                        Case "F"
                            docID = 0
                            folderID = CInt(pNode.Value.Substring(1))

                            UserFolderSecurity.InsertUserFolderSecurity(_UserID, folderID, thisUser.UserLogin)
                    End Select
                Next

                ' Refreshed on each admin save from the trimmed login box, even when the login was
                ' not copied into thisUser.
                Dim encryptedUserName As String = Dorveno.Common.Crypto.EncryptData(txtUserName.Text.Trim)
                FenreNix.UserOption.InsertUserOption(_UserID, "EncryptedUserName", encryptedUserName)
            End If

            ' "global" deletes the per-user option, so the global setting applies. "yes" and "no"
            ' are stored, and any other value leaves the option untouched. Display favorites
            ' follows the same pattern below.
            Dim optionValue As String = ddlMinimalHomePage.SelectedValue
            Select Case optionValue
                Case "global"
                    UserOption.DeleteUserOptionByUserIDAndDescription(_UserID, "MinimalHomePage")
                Case "yes"
                    UserOption.InsertUserOption(_UserID, "MinimalHomePage", "yes")
                Case "no"
                    UserOption.InsertUserOption(_UserID, "MinimalHomePage", "no")
            End Select

            optionValue = ddlDisplayFavorites.SelectedValue
            Select Case optionValue
                Case "global"
                    UserOption.DeleteUserOptionByUserIDAndDescription(_UserID, "DisplayFavorites")
                Case "yes"
                    UserOption.InsertUserOption(_UserID, "DisplayFavorites", "yes")
                Case "no"
                    UserOption.InsertUserOption(_UserID, "DisplayFavorites", "no")
            End Select

            If _IsSuperUser Or _IsAdmin Then
                Response.Redirect("Users.aspx")
            Else
                Response.Redirect("Home.aspx")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaves without saving, sending the user to the same place a successful save would.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If _IsSuperUser Or _IsAdmin Then
            Response.Redirect("Users.aspx")
        Else
            Response.Redirect("Home.aspx")
        End If
    End Sub

    Protected Sub PasswordNotEmpty(ByVal Sender As Object, ByVal Args As System.Web.UI.WebControls.ServerValidateEventArgs)

    End Sub

    Protected Sub ConfirmPasswordNotEmpty(ByVal Sender As Object, ByVal Args As System.Web.UI.WebControls.ServerValidateEventArgs)

    End Sub

    ''' <summary>
    ''' btnSave_Click calls this before Page.IsValid. Only Add requires both boxes to be filled;
    ''' edits and copies may leave them blank or masked, since the save keeps or copies the stored
    ''' password. Length is untrimmed, so spaces pass. Checking stops at the first empty box.
    ''' </summary>
    Protected Sub ValidatePassword()
        If chkWindowsUserID.Checked Then
            cvalPasswordNotEmpty.IsValid = True
        Else
            Dim Mode As String = Request.QueryString("Mode")
            If Mode = Nothing Then
                Mode = "C"
            End If

            If Mode = "A" Then
                If txtPassword.Text.Length = 0 Then
                    cvalPasswordNotEmpty.IsValid = False
                    Exit Sub
                End If

                If txtConfirmPassword.Text.Length = 0 Then
                    cvalConfirmPasswordNotEmpty.IsValid = False
                    Exit Sub
                End If

                cvalPasswordNotEmpty.IsValid = True
                cvalConfirmPasswordNotEmpty.IsValid = True
            Else
                cvalPasswordNotEmpty.IsValid = True
                cvalConfirmPasswordNotEmpty.IsValid = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only new records (Add and Copy) are checked against existing logins. For example, a copy
    ''' proposes "Copy of " plus the source login, which fails if that login already exists.
    ''' </summary>
    Protected Sub ValidateUserName()
        Dim Mode As String = Request.QueryString("Mode")
        If Mode = Nothing Then
            Mode = "C"
        End If

        If Mode = "A" OrElse Mode = "Copy" Then
            If FenreNix.User.DoesUserExist(txtUserName.Text) Then
                cvalUserName.IsValid = False
                Exit Sub
            End If

            cvalUserName.IsValid = True
        Else
            cvalUserName.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Fills the role picker according to who is signed in. A super user sees all roles, from
    ''' GetSecurityRoles(0). An admin sees its own assigned roles when editing itself, otherwise its
    ''' admin roles. Anyone else gets an empty list. btnSave_Click deletes from the same list before
    ''' re-inserting the selection.
    ''' </summary>
    Private Sub PopulateRoleList(ByVal mode As String)
        Dim SessionUser As FenreNix.User = TryCast(Session("RSUser"), FenreNix.User)
        Dim roles As New List(Of SecurityRole)

        If SessionUser Is Nothing Then
            Response.Redirect("SignOn.aspx")
        End If

        If _IsSuperUser = False AndAlso _IsAdmin = True Then
            If _UserID = SessionUser.ID Then
                roles = SecurityRole.GetAssignedRoles(SessionUser.ID)
            Else
                roles = SecurityRole.GetAssignedAdminRoles(SessionUser.ID)
            End If
        ElseIf _IsSuperUser = True Then
            roles = SecurityRole.GetSecurityRoles(0)
        End If

        pickRoles.DataSource = roles
        pickRoles.DataTextField = "Role"
        pickRoles.DataValueField = "ID"
        pickRoles.DataBind()

        Dim assignedRoles As New List(Of UserRoles)
        assignedRoles = UserRoles.GetUserRolesByUserID(_UserID)

        If Not assignedRoles Is Nothing AndAlso assignedRoles.Count > 0 Then
            If mode = "C" Then
                ' VB array bounds are inclusive, so Count - 1 gives exactly one slot per assigned
                ' role.
                Dim roleSelected(assignedRoles.Count - 1) As Object
                Dim i As Integer = 0
                For Each roleItem As UserRoles In assignedRoles
                    roleSelected(i) = roleItem.RoleID
                    i = i + 1
                Next roleItem

                pickRoles.SetSelectedValues(roleSelected)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the assigned list from stored folder and document rights. Item text is the node's
    ''' FullPath, and the value uses the same "F"/"D" format that btnSave_Click parses. Rows whose
    ''' folder or document no longer exists, or has no matching tree node, are deleted from storage
    ''' while the page loads.
    ''' </summary>
    Private Sub PopulateSecurityList()
        Dim fSecurityItems As List(Of UserFolderSecurity)
        Dim dSecurityItems As List(Of UserDocumentSecurity)

        Dim fNode As Telerik.Web.UI.RadTreeNode
        Dim dNode As Telerik.Web.UI.RadTreeNode
        Dim nodeValue As String

        fSecurityItems = UserFolderSecurity.GetUserFolderSecurityByUserID(_UserID)

        For Each fSecurity As UserFolderSecurity In fSecurityItems
            If DocumentFolder.FolderExists(fSecurity.FolderID) Then
                nodeValue = "F" & fSecurity.FolderID.ToString()
                fNode = TreeFunctions.FindTreeNode(RadTreeFolders, nodeValue, True, True, 0)

                If Not fNode Is Nothing Then
                    Dim Item As New ListItem(fNode.FullPath, nodeValue)
                    lstSecurityAssigned.Items.Add(Item)
                Else
                    UserFolderSecurity.DeleteUserFolderSecurityByUserIDAndFolderID(_UserID, fSecurity.FolderID)
                End If
            Else
                UserFolderSecurity.DeleteUserFolderSecurityByUserIDAndFolderID(_UserID, fSecurity.FolderID)
            End If
        Next

        dSecurityItems = UserDocumentSecurity.GetUserDocumentSecurityByUserID(_UserID)

        For Each dSecurity As UserDocumentSecurity In dSecurityItems
            If Document.DocumentExists(dSecurity.ReportID) Then
                nodeValue = "D" & dSecurity.ReportID.ToString()
                dNode = TreeFunctions.FindTreeNode(RadTreeFolders, nodeValue, True, True, _UserID)

                If Not dNode Is Nothing Then
                    Dim Item As New ListItem(dNode.FullPath, nodeValue)
                    lstSecurityAssigned.Items.Add(Item)
                Else
                    UserDocumentSecurity.DeleteUserDocumentSecurityByUserIDAndReportID(_UserID, dSecurity.ReportID)
                End If
            Else
                UserDocumentSecurity.DeleteUserDocumentSecurityByUserIDAndReportID(_UserID, dSecurity.ReportID)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Checking a folder loads its children, passing the check state on only when "select child
    ''' nodes" is on; otherwise the children load unchecked. The assigned list is then rebuilt from
    ''' all checked nodes, so it mirrors the tree. Contains compares a ListItem's text and value,
    ''' which skips duplicates.
    ''' </summary>
    Protected Sub RadTreeFolders_NodeCheck(sender As Object, e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles RadTreeFolders.NodeCheck
        Dim selectedNode As Telerik.Web.UI.RadTreeNode = e.Node
        Dim parentID As Integer

        If selectedNode.Category = "Folder" Then
            ' Folder node values are "F" plus the ID, so Substring(1) yields the folder ID.
            parentID = CInt(selectedNode.Value.Substring(1))
            Dim isChecked As Boolean = selectedNode.Checked

            If chkSelectChildNodes.Checked = True Then
                TreeFunctions.LoadChildNodes(selectedNode, parentID, isChecked, True, False, TryCast(Session("RSUser"), FenreNix.User))
            ElseIf chkSelectChildNodes.Checked = False AndAlso isChecked = True Then
                TreeFunctions.LoadChildNodes(selectedNode, parentID, False, True, False, TryCast(Session("RSUser"), FenreNix.User))
            ElseIf chkSelectChildNodes.Checked = False AndAlso isChecked = False Then
                TreeFunctions.LoadChildNodes(selectedNode, parentID, False, True, False, TryCast(Session("RSUser"), FenreNix.User))
            End If

            selectedNode.Expanded = True
        End If

        lstSecurityAssigned.Items.Clear()

        For Each tmpNode As Telerik.Web.UI.RadTreeNode In RadTreeFolders.CheckedNodes
            Dim Item As New ListItem
            Item.Text = tmpNode.FullPath
            Item.Value = tmpNode.Value

            If Not lstSecurityAssigned.Items.Contains(Item) Then
                lstSecurityAssigned.Items.Add(Item)
                lstSecurityAssigned.SelectedIndex = -1
            End If
        Next tmpNode
    End Sub

    ''' <summary>
    ''' Clicking a folder loads its children and expands it without changing any check marks.
    ''' </summary>
    Protected Sub RadTreeFolders_NodeClick(sender As Object, e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles RadTreeFolders.NodeClick
        Dim selectedNode As Telerik.Web.UI.RadTreeNode = e.Node
        Dim folderID As Integer

        If selectedNode.Category = "Folder" Then
            folderID = CInt(selectedNode.Value.Substring(1))
            TreeFunctions.LoadChildNodes(selectedNode, folderID, False, True, True)
            selectedNode.Expanded = True
        End If
    End Sub

    ''' <summary>
    ''' Expansion loads children through ExpandNode, passing the edited user's ID, and keeps the
    ''' node open.
    ''' </summary>
    Protected Sub RadTreeFolders_NodeExpand(sender As Object, e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles RadTreeFolders.NodeExpand
        Dim selectedNode As Telerik.Web.UI.RadTreeNode = e.Node

        TreeFunctions.ExpandNode(e, True, _UserID, True, True)
        selectedNode.Expanded = True
    End Sub

    ''' <summary>
    ''' Applies the same show and hide rule as PopulateControls, so switching to Windows login drops
    ''' the password requirement. ValidatePassword also passes whenever this box is checked.
    ''' </summary>
    Private Sub chkWindowsUserID_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkWindowsUserID.CheckedChanged
        If chkWindowsUserID.Checked Then
            rowPassword.Visible = False
            rowPasswordConfirm.Visible = False
            cvalPasswordNotEmpty.Enabled = False
            cvalConfirmPasswordNotEmpty.Enabled = False
            valComparePasswords.Enabled = False
        Else
            rowPassword.Visible = True
            rowPasswordConfirm.Visible = True
            cvalPasswordNotEmpty.Enabled = True
            cvalConfirmPasswordNotEmpty.Enabled = True
            valComparePasswords.Enabled = True
        End If
    End Sub
#End Region

End Class
