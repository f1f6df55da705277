' Lets a super user or administrator rename a folder, change its description and move it under a
' new parent (mode "C"), or add a new folder under a chosen parent (mode "A"). Page_Load rebuilds
' FolderID, Mode and the root folder ID from the query string and data layer on every request, and
' fills the tree and text boxes only on the first load. On save, btnSave_Click validates the
' checked tree node and the name, then calls UpdateFolder or InsertFolder, which read the checked
' node again and write through DocumentFolder. It then redirects to Home.aspx using the ID held in
' lblFolderID.
Imports FenreNix

Partial Public Class EditFolders
    Inherits RSBasePage

    ''' <summary>
    ''' Used when the query string has no Mode; a value other than "C" or "A" leaves the folder
    ''' fields unfilled on first load and makes save do nothing before redirecting.
    ''' </summary>
    Dim _Mode As String = "C"
    Dim _FolderID As Integer = 0
    Dim _RootFolderID As Integer = 0

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim productName As String = ReportConstant.GetReportConstantProductName()
        If productName.Trim.Length > 0 Then
            Page.Title = productName & " :: " & Page.Title
        End If

        ' Requires the session to hold the signed-in User under "RSUser"; only super users and
        ' administrators get past the check below.
        Dim objUser As User = CType(Session.Item("RSUser"), User)

        If objUser.IsSuperUser = False AndAlso objUser.IsAdministrator = False Then
            'redirect to permissions error page
            Response.Redirect("ApplicationError.aspx?Error=022&User=" & objUser.UserLogin & "&Page=EditFolders.aspx")
        End If

        If Not Request.QueryString("FolderID") Is Nothing Then
            ' FolderID must be numeric, because CType throws on any other text.
            _FolderID = CType(Request.QueryString("FolderID"), Integer)
        End If

        If Not Request.QueryString("Mode") Is Nothing Then
            _Mode = Request.QueryString("Mode").ToString
        End If

        _RootFolderID = DocumentFolder.GetRootFolderID()

        ' The root has no parent to choose, so the parent-picker row is hidden for it.
        If _FolderID = _RootFolderID Then
            rowTree.Attributes.Add("style", "display: none;")
        Else
            rowTree.Attributes.Add("style", "display: block;")
        End If

        If Page.IsPostBack = False Then

            TreeFunctions.GenerateTreeView(RadTreeFolders, objUser.IsSuperUser, objUser.IsAdministrator, objUser.ID)

            If _Mode = "C" Then

                lblFolderID.Text = _FolderID.ToString

                Dim objFolder As DocumentFolder = DocumentFolder.GetFolderByFolderID(_FolderID)

                txtFolderName.Text = objFolder.FolderName
                txtFolderDescription.Text = objFolder.FolderDescription

                If _FolderID <> _RootFolderID Then
                    ' Tree node values are "F" followed by the folder ID, so a parent with ID 12
                    ' is looked up as "F12".
                    TreeFunctions.FindTreeNode(RadTreeFolders, "F" & objFolder.ParentID.ToString, True, False, objUser.ID)
                End If

                ' The three lock checks below disable the same controls; when more than one
                ' applies, the last one's message is shown.
                If objFolder.SharedFolder = True Then
                    lblFolderID.Enabled = False
                    txtFolderName.Enabled = False
                    txtFolderDescription.Enabled = False
                    RadTreeFolders.Enabled = False
                    btnSave.Enabled = False
                End If

                If objFolder.FolderName = "__System" Then
                    lblFolderID.Enabled = False
                    txtFolderName.Enabled = False
                    txtFolderDescription.Enabled = False
                    RadTreeFolders.Enabled = False
                    btnSave.Enabled = False

                    lblValidationSummaryTop.Text = "The __System folder cannot be changed "
                    lblValidationSummaryTop.Visible = True
                End If

                ' An administrator who is not also a super user may view the root folder but not
                ' change it.
                If _FolderID = _RootFolderID AndAlso objUser.IsAdministrator = True Then
                    lblFolderID.Enabled = False
                    txtFolderName.Enabled = False
                    txtFolderDescription.Enabled = False
                    RadTreeFolders.Enabled = False
                    btnSave.Enabled = False

                    lblValidationSummaryTop.Text = "Only the Super User can change the Root Node "
                    lblValidationSummaryTop.Visible = True
                End If

                lblModified.Text = "Last modified by " & objFolder.ModifiedBy & " on " & objFolder.ModifiedDate.ToShortDateString & " " & objFolder.ModifiedDate.ToShortTimeString

            ElseIf _Mode = "A" Then

                lblFolderID.Text = "0"

                ' A new folder starts with the root folder selected as its parent.
                TreeFunctions.FindTreeNode(RadTreeFolders, "F" & _RootFolderID, True, False, objUser.ID)

                lblModified.Text = ""
            End If

            WebUIHelper.SetFocus(txtFolderName)
        End If

    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Dim errMsg As String = ""
        Dim NewParentID As Integer = 0
        Dim NewParentFolderName As String = ""
        Dim bCanProceed As Boolean = True
        Dim bValidName As Boolean = True

        ' Substring(1) strips the "F" prefix, so "F42" gives 42. If several nodes are checked, the
        ' last one in the loop wins.
        For Each node As Telerik.Web.UI.RadTreeNode In RadTreeFolders.CheckedNodes
            NewParentID = CInt(node.Value.Substring(1))
            NewParentFolderName = node.Text
        Next

        'check if a folder is selected
        If NewParentID = 0 AndAlso _FolderID <> _RootFolderID Then
            ' Each later failed check overwrites errMsg, so only the last failing message is
            ' shown; a bad name with no parent shows the special-character message.
            errMsg = "You must select a folder"
            bCanProceed = False
        End If

        'check if the shared folder is selected
        If NewParentFolderName = "__RSShared" Then
            errMsg = "You cannot add folders to the Shared folder"
            bCanProceed = False
        End If

        'check if the system folder is selected
        If NewParentFolderName = "__System" Then
            errMsg = "You cannot add folders to the System folder"
            bCanProceed = False
        End If

        'check same folder
        If _FolderID = NewParentID Then
            ' In add mode _FolderID is 0, so an empty selection (NewParentID 0) also matches here
            ' and replaces the earlier message.
            errMsg = "You cannot move the folder to the same folder"
            bCanProceed = False
        End If

        'check for invalid characters
        Dim newName As String = txtFolderName.Text.Trim
        ' The blocked characters are those Windows forbids in file names; Chr(34) is the double
        ' quote.
        If newName.Contains("/") OrElse
            newName.Contains("?") OrElse
            newName.Contains("<") OrElse
            newName.Contains(">") OrElse
            newName.Contains("\") OrElse
            newName.Contains(":") OrElse
            newName.Contains("*") OrElse
            newName.Contains("|") OrElse
            newName.Contains(Chr(34)) Then
            errMsg = "The folder name cannot contain any special characters (/ ? < > \ : * | "")"
            bValidName = False
        End If

        ' The same message goes to both summary labels so it is visible at the top and bottom of
        ' the form.
        If errMsg.Trim.Length > 0 Then
            lblValidationSummary.Text = errMsg
            lblValidationSummary.Visible = True
            lblValidationSummaryTop.Text = errMsg
            lblValidationSummaryTop.Visible = True
        Else
            lblValidationSummary.Text = ""
            lblValidationSummary.Visible = False
            lblValidationSummaryTop.Text = ""
            lblValidationSummaryTop.Visible = False
        End If

        ' Page.IsValid also takes in any validator controls, so saving needs them and both local
        ' flags to pass.
        If Page.IsValid Then

            If bCanProceed Then

                If bValidName Then

                    If _Mode = "C" Then

                        UpdateFolder()

                    ElseIf _Mode = "A" Then

                        InsertFolder()

                    End If

                    ' In add mode InsertFolder has just put the new ID into lblFolderID, so Home
                    ' opens on the new folder.
                    Response.Redirect("Home.aspx?nodeValue=F" & Me.lblFolderID.Text)

                End If

            End If

        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        ' Only change mode has a real folder ID to return to.
        If _Mode = "C" Then
            Response.Redirect("Home.aspx?nodeValue=F" & Me.lblFolderID.Text)
        Else
            Response.Redirect("Home.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Reads the parent from the checked node, falling back to the root ID, and inserts only when
    ''' that ID is positive.
    ''' </summary>
    Private Sub InsertFolder()

        Dim folderID As Integer = 0
        Dim folderName As String = txtFolderName.Text.Trim
        Dim parentID As Integer = _RootFolderID
        Dim folderDesc As String = txtFolderDescription.Text.Trim
        For Each node As Telerik.Web.UI.RadTreeNode In RadTreeFolders.CheckedNodes
            parentID = CInt(node.Value.Substring(1))
        Next
        Dim objUser As User = CType(Session.Item("RSUser"), User)
        If parentID > 0 Then
            folderID = DocumentFolder.InsertIntoDB(folderName, parentID, folderDesc, objUser)
            ' Stores the new ID so btnSave_Click can redirect to it.
            Me.lblFolderID.Text = folderID.ToString
        End If

    End Sub

    ''' <summary>
    ''' Takes the folder ID from lblFolderID as set on first load, not from the query string.
    ''' </summary>
    Private Sub UpdateFolder()
        Dim folderID As Integer = CInt(lblFolderID.Text)
        Dim folderName As String = txtFolderName.Text.Trim
        Dim parentID As Integer = 0
        Dim folderDesc As String = txtFolderDescription.Text.Trim
        ' The root keeps parentID 0 because its tree row is hidden and it has no parent.
        If _FolderID <> _RootFolderID Then
            For Each node As Telerik.Web.UI.RadTreeNode In RadTreeFolders.CheckedNodes
                parentID = CInt(node.Value.Substring(1))
            Next
        End If
        Dim objUser As User = CType(Session.Item("RSUser"), User)
        ' Unlike InsertFolder, which passes the whole User, this passes only the login name as the
        ' modifier.
        DocumentFolder.UpdateFolder(folderID, folderName, parentID, folderDesc, objUser.UserLogin)
    End Sub

    ''' <summary>
    ''' Child nodes are filled in by TreeFunctions.ExpandNode when a node is expanded, rather than
    ''' all at page load.
    ''' </summary>
    Private Sub RadTreeFolders_NodeExpand(ByVal o As Object, ByVal e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles RadTreeFolders.NodeExpand
        TreeFunctions.ExpandNode(e, False, 0, False, False)
    End Sub

End Class
