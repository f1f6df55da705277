' Builds folder-and-document trees for Telerik RadTreeView, plus a single-node DevExpress variant,
' and extends them as nodes are expanded or searched. For anyone but a superuser, what is shown is
' filtered by role, user-folder and user-document security tables. GenerateTreeView loads those
' tables and the folder list into per-thread fields and takes the first parentless folder as root.
' RecursivelyPopulate then walks a FolderID-to-ParentID DataRelation from that root, calling
' LoadParent to attach the ancestors of folders that are granted deeper down. Later, ExpandNode
' fills a node through LoadChildNodes and LoadDocumentNodes, and FindTreeNode loads level by level
' from the nearest loaded ancestor until a target value appears.
Imports System
Imports System.Web
Imports System.Data
Imports Telerik.Web.UI
Imports FenreNix
Imports DevExpress.Web

''' <summary>
''' Every member is Shared, and state between calls lives only in the ThreadStatic fields. A node
''' value is a one-letter prefix plus a numeric id: "F" for folders and "D" for documents.
''' ExpandNode, LoadParent and FindTreeNode strip that prefix with Substring(1) to get the id, so
''' the prefix must stay exactly one character.
''' </summary>
Public Class TreeFunctions

    ''' <summary>
    ''' These fields are ThreadStatic, so each thread keeps its own copy and concurrent requests do
    ''' not share them. Each GenerateTreeView call overwrites them, and RecursivelyPopulate and
    ''' LoadParent read whatever the latest call on that thread loaded.
    ''' </summary>
    <ThreadStatic()> Private Shared _dsFolders As DataSet
    <ThreadStatic()> Private Shared _dsFolderSecurity As DataSet = Nothing
    ''' <summary>
    ''' Each DataSet is kept beside its first table. RecursivelyPopulate reads only the table
    ''' fields, so a table left as Nothing means that kind of grant is not checked at all. Rows in
    ''' these tables need FolderID and ParentID columns, since they are filtered by FolderID and
    ''' their ParentID is compared with the root id.
    ''' </summary>
    <ThreadStatic()> Private Shared _dtFolderSecurity As DataTable = Nothing
    <ThreadStatic()> Private Shared _dsUserFolderSecurity As DataSet = Nothing
    <ThreadStatic()> Private Shared _dtUserFolderSecurity As DataTable = Nothing
    <ThreadStatic()> Private Shared _dsUserDocumentSecurity As DataSet = Nothing
    <ThreadStatic()> Private Shared _dtUserDocumentSecurity As DataTable = Nothing

    ''' <summary>
    ''' Fills the security fields the same way GenerateTreeView does, but only adds one expanded
    ''' node for the first parentless folder. That node's Name holds the "F" value, and no child
    ''' folders are added here.
    ''' </summary>
    Public Shared Sub GenerateTreeViewDE(ByRef objTree As ASPxTreeView, IsSuperUser As Boolean, IsAdmin As Boolean, Optional UserID As Integer = 0)
        If Not (IsSuperUser) Then
            _dsFolderSecurity = FolderSecurity.GetFolderSecurityDS(UserID)
            If _dsFolderSecurity IsNot Nothing Then
                _dtFolderSecurity = _dsFolderSecurity.Tables(0)
            End If

            If Dorveno.RSCommon.IsUserSecurityOn() Then
                _dsUserFolderSecurity = UserFolderSecurity.GetUserFolderSecurityDS(UserID)
                If _dsUserFolderSecurity IsNot Nothing Then
                    _dtUserFolderSecurity = _dsUserFolderSecurity.Tables(0)
                End If

                _dsUserDocumentSecurity = UserDocumentSecurity.GetUserDocumentSecurityDS(UserID)
                If _dsUserDocumentSecurity IsNot Nothing Then
                    _dtUserDocumentSecurity = _dsUserDocumentSecurity.Tables(0)
                End If
            End If
        End If

        _dsFolders = DocumentFolder.GetFoldersDS()

        ' Adding a relation whose name is already in the collection throws, so the relation is
        ' only added when the dataset has none.
        If _dsFolders.Relations.Count = 0 Then
            _dsFolders.Relations.Add("NodeRelation", _dsFolders.Tables(0).Columns("FolderID"), _dsFolders.Tables(0).Columns("ParentID"))
        End If

        Dim tr As DataRow
        For Each tr In _dsFolders.Tables(0).Rows
            If tr.IsNull("ParentID") Then
                Dim intRootID As Integer = tr("FolderID")
                Dim nodeValue As String = "F" & tr("FolderID").ToString()
                Dim nodeTitle As String = tr("Folder").ToString()

                Dim objNode As TreeViewNode = New TreeViewNode()
                objNode.Text = nodeTitle
                objNode.Expanded = True
                objNode.Name = nodeValue
                objTree.Nodes.Add(objNode)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the user's tree under the first parentless folder. A superuser gets every folder; any
    ''' other user gets the granted folders along with the ancestors needed to reach them. Document
    ''' nodes are not added here; they come later through ExpandNode.
    ''' </summary>
    Public Shared Sub GenerateTreeView(ByRef objTree As RadTreeView, IsSuperUser As Boolean, IsAdmin As Boolean, Optional UserID As Integer = 0)
        If Not (IsSuperUser) Then
            ' The tables are cleared before reloading so that one left on this thread by an
            ' earlier call does not apply when a lookup now returns Nothing or user security is
            ' now off.
            _dtFolderSecurity = Nothing
            _dsUserFolderSecurity = Nothing
            _dtUserFolderSecurity = Nothing
            _dsUserDocumentSecurity = Nothing
            _dtUserDocumentSecurity = Nothing
            _dsFolderSecurity = FolderSecurity.GetFolderSecurityDS(UserID)
            If _dsFolderSecurity IsNot Nothing Then
                _dtFolderSecurity = _dsFolderSecurity.Tables(0)
            End If

            If Dorveno.RSCommon.IsUserSecurityOn() Then
                _dsUserFolderSecurity = UserFolderSecurity.GetUserFolderSecurityDS(UserID)
                If _dsUserFolderSecurity IsNot Nothing Then
                    _dtUserFolderSecurity = _dsUserFolderSecurity.Tables(0)
                End If

                _dsUserDocumentSecurity = UserDocumentSecurity.GetUserDocumentSecurityDS(UserID)
                If _dsUserDocumentSecurity IsNot Nothing Then
                    _dtUserDocumentSecurity = _dsUserDocumentSecurity.Tables(0)
                End If
            End If
        End If
        _dsFolders = DocumentFolder.GetFoldersDS()

        ' The parent column is FolderID and the child column is ParentID, so
        ' GetChildRows("NodeRelation") on a folder row returns the rows of its direct subfolders.
        If _dsFolders.Relations.Count = 0 Then
            _dsFolders.Relations.Add("NodeRelation", _dsFolders.Tables(0).Columns("FolderID"), _dsFolders.Tables(0).Columns("ParentID"))
        End If

        Dim tr As DataRow
        ' Only the first row with a null ParentID becomes the root, because Exit For ends the scan
        ' there. Its id is passed down unchanged as RootFolderID for every level of recursion.
        For Each tr In _dsFolders.Tables(0).Rows
            If tr.IsNull("ParentID") Then
                Dim intRootID As Integer = CInt(tr("FolderID"))

                Dim nodeTitle As String = tr("Folder").ToString()
                Dim nodeValue As String = "F" & tr("FolderID").ToString()
                Dim objNode As RadTreeNode = CreateNode(nodeTitle, True, nodeValue)
                objNode.Category = "Dorveno"

                ' With ServerSide expansion, the tree raises a postback when the node is expanded,
                ' and ExpandNode can fill the node there.
                objNode.ExpandMode = TreeNodeExpandMode.ServerSide
                objNode.ImageUrl = "Images/home.gif"
                objTree.Nodes.Add(objNode)
                'Retrieve all the "child" records and populate accordingly:
                RecursivelyPopulate(objTree, tr, objNode, intRootID, IsSuperUser, IsAdmin, UserID)
                Exit For
            End If
        Next
    End Sub


    ''' <summary>
    ''' Pairs the visible text with the "F"/"D" value that later lookups search on.
    ''' </summary>
    Private Shared Function CreateNode(ByVal nodeText As String, ByVal expanded As Boolean, ByVal nodeValue As String) As RadTreeNode
        Dim objNode As New RadTreeNode(nodeText, nodeValue)
        objNode.Expanded = expanded
        Return objNode
    End Function

    ''' <summary>
    ''' Adds the subfolders of dbRow under node, then recurses into each one. The recursion runs for
    ''' every child row, even one the user was not granted. This lets a granted folder several
    ''' levels below an ungranted one be found; LoadParent then attaches the ungranted ancestors so
    ''' the path to it exists.
    ''' </summary>
    Private Shared Sub RecursivelyPopulate(ByRef objTree As RadTreeView, ByVal dbRow As DataRow, ByVal node As RadTreeNode, ByVal RootFolderID As Integer, IsSuperUser As Boolean, IsAdmin As Boolean, Optional UserID As Integer = 0)
        'Add handler to catch users who drill down to another users document list
        Dim boolUnAuthUserDrillDown As Boolean = False
        ' True only when a UserID is given and the user is a superuser or admin. It selects the
        ' "Folder" context menu instead of "DocumentUser" for the folders added below.
        If UserID > 0 Then
            If IsSuperUser Then
                boolUnAuthUserDrillDown = True
            ElseIf IsAdmin Then
                boolUnAuthUserDrillDown = True
            End If
        End If

        Dim r As DataRow
        ' Each child gets a fresh node. If no rule below adds it, the node still serves as the
        ' parent passed to the recursive call, and it is only attached later if LoadParent needs
        ' it.
        For Each r In dbRow.GetChildRows("NodeRelation")
            Dim FolderID As String = r("FolderID").ToString()
            Dim nodeValue As String = "F" & FolderID
            Dim nodeTitle As String = r("Folder").ToString()
            Dim objChildNode As RadTreeNode = CreateNode(nodeTitle, False, nodeValue)
            objChildNode.Category = "Folder"
            objChildNode.ExpandMode = TreeNodeExpandMode.ServerSide

            objChildNode.ImageUrl = "Images/folder.gif"
            objChildNode.ExpandedImageUrl = "Images/folderopen.gif"

            If IsDBNull(r("FolderDescription")) Then
                objChildNode.ToolTip = ""
            Else
                objChildNode.ToolTip = r("FolderDescription").ToString()
            End If


            ' A superuser gets every folder without any security lookup.
            If IsSuperUser Then
                objChildNode.ContextMenuID = "Folder"
                node.Nodes.Add(objChildNode)

            Else
                If FolderID = "1" Then
                End If

                ' Each FolderSecurity row for this folder can add the node. The duplicate check by
                ' value means that a second matching row, or a match in a later table, does not
                ' add it again.
                If Not _dtFolderSecurity Is Nothing Then
                    Dim rf As DataRow
                    Dim r1() As DataRow = _dtFolderSecurity.Select("FolderID = " & FolderID)
                    For Each rf In r1
                        Dim ParentFolderID As Integer = CInt(rf("ParentID"))
                        ' A security row whose ParentID is the root puts the folder directly under
                        ' node. Because of the recursion order, node is then the root node.
                        If RootFolderID = CInt(rf("ParentID")) Then
                            ' RadTreeView.FindNodeByValue searches the whole tree, so a folder
                            ' already placed through another path or another table is skipped.
                            If objTree.FindNodeByValue(nodeValue) Is Nothing Then
                                If boolUnAuthUserDrillDown Then
                                    objChildNode.ContextMenuID = "Folder"
                                Else
                                    objChildNode.ContextMenuID = "DocumentUser"
                                End If
                                node.Nodes.Add(objChildNode)
                            End If
                        Else
                            Dim strParentValue As String = node.Value
                            Dim strParentText As String = node.Text
                            'find the parent node since the parent node is no longer the root node
                            Dim objParentNode = objTree.FindNodeByValue(node.Value)

                            ' When the current parent node is not in the tree, LoadParent attaches
                            ' it and its missing ancestors first. Example: root F1, with F5 not
                            ' granted and F9 under it granted. For row 9, ParentID 5 is not 1; F5
                            ' is missing, so LoadParent hangs F5 under F1, and F9 is then added
                            ' under F5.
                            If objParentNode Is Nothing Then
                                'Add the parent node first, then the child.
                                LoadParent(objTree, node)
                                If objTree.FindNodeByValue(nodeValue) Is Nothing Then
                                    If boolUnAuthUserDrillDown Then
                                        objChildNode.ContextMenuID = "Folder"
                                    Else
                                        objChildNode.ContextMenuID = "DocumentUser"
                                    End If
                                    node.Nodes.Add(objChildNode)
                                End If 'Add child after the parent node
                            Else
                                If objTree.FindNodeByValue(nodeValue) Is Nothing Then
                                    If boolUnAuthUserDrillDown Then
                                        objChildNode.ContextMenuID = "Folder"
                                    Else
                                        objChildNode.ContextMenuID = "DocumentUser"
                                    End If
                                    objParentNode.Nodes.Add(objChildNode)
                                End If
                            End If
                        End If
                    Next
                End If

                'Check UserFolderSecurity
                If Not _dtUserFolderSecurity Is Nothing Then
                    ' This applies the same placement rules to grants made directly to the user,
                    ' not to a role.
                    For Each rf As DataRow In _dtUserFolderSecurity.Select("FolderID = " & FolderID)
                        Dim ParentFolderID As Integer = CInt(rf("ParentID"))
                        If RootFolderID = CInt(rf("ParentID")) Then
                            If objTree.FindNodeByValue(nodeValue) Is Nothing Then
                                If boolUnAuthUserDrillDown Then
                                    objChildNode.ContextMenuID = "Folder"
                                Else
                                    objChildNode.ContextMenuID = "DocumentUser"
                                End If
                                node.Nodes.Add(objChildNode)
                            End If
                        Else
                            Dim strParentValue As String = node.Value
                            Dim strParentText As String = node.Text
                            'find the parent node since the parent node is no longer the root node
                            Dim objParentNode = objTree.FindNodeByValue(node.Value)
                            If objParentNode Is Nothing Then
                                LoadParent(objTree, node)
                                If objTree.FindNodeByValue(nodeValue) Is Nothing Then
                                    If boolUnAuthUserDrillDown Then
                                        objChildNode.ContextMenuID = "Folder"
                                    Else
                                        objChildNode.ContextMenuID = "DocumentUser"
                                    End If
                                    node.Nodes.Add(objChildNode)
                                End If 'Add child after the parent node
                            Else
                                If objTree.FindNodeByValue(nodeValue) Is Nothing Then
                                    If boolUnAuthUserDrillDown Then
                                        objChildNode.ContextMenuID = "Folder"
                                    Else
                                        objChildNode.ContextMenuID = "DocumentUser"
                                    End If
                                    objParentNode.Nodes.Add(objChildNode)
                                End If
                            End If
                        End If
                    Next
                End If

                'Check UserDocumentSecurity
                If Not _dtUserDocumentSecurity Is Nothing Then
                    ' A grant on any document in a folder makes the folder itself appear, using
                    ' the same placement rules as the folder grants.
                    For Each rf As DataRow In _dtUserDocumentSecurity.Select("FolderID = " & FolderID)
                        Dim ParentFolderID As Integer = CInt(rf("ParentID"))
                        If RootFolderID = CInt(rf("ParentID")) Then
                            If objTree.FindNodeByValue(nodeValue) Is Nothing Then
                                If boolUnAuthUserDrillDown Then
                                    objChildNode.ContextMenuID = "Folder"
                                Else
                                    objChildNode.ContextMenuID = "DocumentUser"
                                End If
                                node.Nodes.Add(objChildNode)
                            End If
                        Else
                            Dim strParentValue As String = node.Value
                            Dim strParentText As String = node.Text
                            'find the parent node since the parent node is no longer the root node
                            Dim objParentNode = objTree.FindNodeByValue(node.Value)
                            If objParentNode Is Nothing Then
                                LoadParent(objTree, node)
                                If objTree.FindNodeByValue(nodeValue) Is Nothing Then
                                    If boolUnAuthUserDrillDown Then
                                        objChildNode.ContextMenuID = "Folder"
                                    Else
                                        objChildNode.ContextMenuID = "DocumentUser"
                                    End If
                                    node.Nodes.Add(objChildNode)
                                End If 'Add child after the parent node
                            Else
                                If objTree.FindNodeByValue(nodeValue) Is Nothing Then
                                    If boolUnAuthUserDrillDown Then
                                        objChildNode.ContextMenuID = "Folder"
                                    Else
                                        objChildNode.ContextMenuID = "DocumentUser"
                                    End If
                                    objParentNode.Nodes.Add(objChildNode)
                                End If
                            End If
                        End If
                    Next
                End If

                '***** End of User Security Additional Logic *****

            End If

            'Find any child nodes for this node and populate accordingly:
            RecursivelyPopulate(objTree, r, objChildNode, RootFolderID, IsSuperUser, IsAdmin, UserID)
        Next
    End Sub

    'Load the parent nodes for the user
    Private Shared Function LoadParent(ByRef objTree As RadTreeView, ByVal node As RadTreeNode) As RadTreeNode
        ' Attaches node under its parent, creating and attaching missing ancestors recursively,
        ' and returns node. The folder rows come from _dsFolders, so GenerateTreeView must already
        ' have run on this thread.
        Dim NodeFolderID As Integer = CInt(node.Value.Substring(1))
        Dim ParentFolderID As Integer
        'get folder of parent folder
        Dim r1() As DataRow = _dsFolders.Tables(0).Select("FolderID = " & NodeFolderID.ToString)
        Dim p As Integer = 0
        ' Only the first matching row is used, because both branches leave the function on the
        ' first pass.
        While (p < r1.Length)
            ParentFolderID = r1(p)("ParentID")

            'load parent node if parent folder does not already exist
            Dim objParentNode As RadTreeNode = objTree.FindNodeByValue("F" & ParentFolderID)

            If objParentNode Is Nothing Then
                Dim r2() As DataRow = _dsFolders.Tables(0).Select("FolderID = " & ParentFolderID.ToString)
                Dim tempTitle As String = ""
                Dim tempValue As String = ""
                If r2.GetLength(0) > 0 Then
                    tempValue = "F" & r2(0)("FolderID").ToString
                    tempTitle = r2(0)("Folder").ToString
                End If
                ' When the parent's row is missing from _dsFolders, this node gets an empty title
                ' and value. For example, with F9 under F5 under F1 and only F1 present,
                ' LoadParent(F9) creates F5, LoadParent(F5) adds it to F1, and F9 is then added
                ' under F5.
                Dim ParentNode As RadTreeNode = CreateNode(tempTitle, False, tempValue)
                ParentNode.Category = "Folder"

                ParentNode.ExpandMode = TreeNodeExpandMode.ServerSide
                ParentNode.ImageUrl = "Images/folder.gif"
                ParentNode.ExpandedImageUrl = "Images/folderopen.gif"
                'add parent of parent node
                objParentNode = LoadParent(objTree, ParentNode)
                'add this node
                objParentNode.Nodes.Add(node)
                ' The inner call returns the parent node it was given, so node ends up one level
                ' beneath the ancestor chain just built.
                LoadParent = node
                Exit Function
            Else  'If the ParentNode already exists, then add the Child node
                objParentNode.Nodes.Add(node)
                LoadParent = objTree.FindNodeByValue(node.Value)
                Exit Function
            End If
        End While
        ' The loop only falls through when the folder has no row in _dsFolders.
        LoadParent = Nothing
    End Function

    ''' <summary>
    ''' Handles a server-side expand. It loads the node's subfolders and, on request, its documents,
    ''' but only once: a node that already has children is left unchanged, so a second expand adds
    ''' nothing.
    ''' </summary>
    Public Shared Sub ExpandNode(ByVal e As RadTreeNodeEventArgs, ByVal LoadDocuments As Boolean, Optional UserID As Integer = 0, Optional ByVal CheckChildNodes As Boolean = False, Optional LoadSubFolders As Boolean = False)
        If e.Node Is Nothing Then
            Exit Sub
        End If

        Dim objNode As RadTreeNode = e.Node
        If Not objNode Is Nothing Then
            'Check that the node has 0 children. If not, return (do not add duplicate nodes).
            If objNode.Nodes.Count > 0 Then Exit Sub

            'Load the node and documents:
            Dim intFolderID As Integer = CInt(objNode.Value.Substring(1))
            Dim ItemChecked As Boolean = False
            ' Child nodes are created checked only when the caller asks to cascade checks and the
            ' expanded node itself is checked.
            If objNode.Checked And CheckChildNodes = True Then
                ItemChecked = True
            End If

            ' RightsOf comes from the "RSUser" session entry. If that entry is absent or is not a
            ' User, TryCast yields Nothing and LoadChildNodes adds folders without checking
            ' visibility.
            LoadChildNodes(objNode, intFolderID, ItemChecked, LoadSubFolders, LoadDocuments AndAlso UserID <= 0, TryCast(HttpContext.Current.Session("RSUser"), User))   'Adds/Updates the node based on the folder settings and the user's rights

            ' With LoadDocuments set and no UserID, LoadChildNodes has already added this folder's
            ' documents as UserID 0, and this second pass only resets their check state. With a
            ' UserID, the documents of this folder and of any loaded subfolders are added here.
            If LoadDocuments = True Then
                If UserID > 0 AndAlso LoadSubFolders Then
                    LoadSubFolderDocuments(objNode, UserID, ItemChecked)
                End If
                LoadDocumentNodes(objNode, intFolderID, UserID, ItemChecked)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the subfolders of FolderID under objParentNode, or updates them if they are already
    ''' there. A folder that is already present has its check state reset, and the visibility check
    ''' is skipped for it.
    ''' </summary>
    Public Shared Sub LoadChildNodes(ByRef objParentNode As RadTreeNode, ByVal FolderID As Integer, ByVal ItemChecked As Boolean, Optional ByVal LoadSubFolders As Boolean = False, Optional LoadDocuments As Boolean = False, Optional ByVal RightsOf As User = Nothing)
        Dim colDocumentFolders As New List(Of DocumentFolder)
        colDocumentFolders = DocumentFolder.GetChildFolders(FolderID)

        For Each f As DocumentFolder In colDocumentFolders
            Dim nodeValue As String = "F" & f.ID.ToString
            Dim nodeTitle As String = f.FolderName
            ' The search is made through the parent's own Nodes collection, so a match found here
            ' is reused instead of added a second time.
            Dim objChildNode As RadTreeNode = objParentNode.Nodes.FindNodeByValue(nodeValue)
            If objChildNode Is Nothing Then
                ' With RightsOf given, a folder that user may not see is left out, as GenerateTreeView
                ' leaves it out of that user's tree.
                If RightsOf IsNot Nothing AndAlso Not IsFolderVisible(f.ID, RightsOf) Then Continue For
                ' A folder skipped by Continue For is also never recursed into, so nothing beneath
                ' a hidden folder is loaded by this method.
                objChildNode = New RadTreeNode(nodeTitle, nodeValue)
                objChildNode.ExpandMode = TreeNodeExpandMode.ServerSide
                objChildNode.Checked = ItemChecked
                objChildNode.Category = "Folder"

                objChildNode.ImageUrl = "Images/folder.gif"
                objChildNode.ExpandedImageUrl = "Images/folderopen.gif"

                objParentNode.Nodes.Add(objChildNode)
                ' The node is looked up again after being added, and ExpandParentNodes opens its
                ' ancestors so that it is visible.
                Dim x As RadTreeNode = objParentNode.Nodes.FindNodeByValue(nodeValue)
                If Not x Is Nothing Then
                    x.ExpandParentNodes()
                End If
            Else
                ' A node that already exists only takes the new check state. Its children are left
                ' as they are, unless LoadSubFolders recurses into them below.
                objChildNode.Checked = ItemChecked
                objChildNode.ExpandParentNodes()
            End If
            ' With LoadSubFolders the whole subtree beneath FolderID is loaded (with RightsOf, the
            ' part that user may see), every level taking the same check state.
            If LoadSubFolders = True Then
                LoadChildNodes(objChildNode, f.ID, ItemChecked, LoadSubFolders, LoadDocuments, RightsOf)
            End If
        Next

        ' Documents are added after the subfolders, with UserID 0. That means no role-based menu,
        ' and inactive documents are included.
        If LoadDocuments = True Then
            LoadDocumentNodes(objParentNode, FolderID, 0, ItemChecked)
        End If

    End Sub

    ''' <summary>
    ''' Whether the user sees the folder in the tree GenerateTreeView builds: a superuser sees every
    ''' folder, anyone else one granted to one of their roles or, with user security on, to them or
    ''' through one of its documents.
    ''' </summary>
    Private Shared Function IsFolderVisible(ByVal FolderID As Integer, ByVal objUser As User) As Boolean
        ' Checks run from cheapest to costliest. The user's document-security dataset is fetched
        ' only when the role and user-folder checks both fail and user security is on.
        If objUser.IsSuperUser OrElse DocumentFolder.IsAuthorizedFolder(FolderID, objUser.ID) Then Return True
        If Not Dorveno.RSCommon.IsUserSecurityOn() Then Return False
        Return UserFolderSecurity.IsUserAuthorizedToFolder(FolderID, objUser.ID) _
            OrElse UserDocumentSecurity.GetUserDocumentSecurityDS(objUser.ID).Tables(0).Select("FolderID = " & FolderID).Length > 0
    End Function

    ''' <summary>
    ''' Adds the folder's report rows as "D" nodes under objParentNode. Rows already present only
    ''' get their check state updated. The context menu comes from the session user's roles, but
    ''' only when UserID &gt; 0.
    ''' </summary>
    Public Shared Sub LoadDocumentNodes(ByRef objParentNode As RadTreeNode, ByVal FolderID As Integer, ByVal UserID As Integer, ByVal ItemChecked As Boolean)
        'UserID is needed so that the Document Manager knows which documents to display.
        'UserID = 0 performs the same as the default DocumentList. UserID > 0 must have been passed from the web page caller.
        Dim dtReportList As DataTable = (New PublishedReportsDataSet(FolderID, UserID)).ReportsByFolder.Tables(0)

        Dim DocumentNodeContextMenu As String = "DocumentUser"
        Dim u As User = Nothing
        Dim context As HttpContext 'To find if the user is Admin or Super User

        'Check the user status to determine what type of popup menu to present for each document node.
        If UserID > 0 Then
            context = HttpContext.Current

            If context IsNot Nothing Then
                u = TryCast(context.Session("RSUser"), User)

                If Not (u Is Nothing) Then
                    ' The order matters: admin or superuser comes first, and the combined
                    ' publisher-and-scheduler test comes before the single tests. Otherwise a user
                    ' with both roles would get the "DocumentPublisher" menu.
                    If u.IsAdministrator = True OrElse u.IsSuperUser = True Then
                        DocumentNodeContextMenu = "DocumentAdmin"
                    ElseIf u.IsPublisher = True AndAlso u.IsScheduler = True Then
                        DocumentNodeContextMenu = "DocumentPublisherScheduler"
                    ElseIf u.IsPublisher = True Then
                        DocumentNodeContextMenu = "DocumentPublisher"
                    ElseIf u.IsScheduler = True Then
                        DocumentNodeContextMenu = "DocumentScheduler"
                    Else 'Normal User
                        DocumentNodeContextMenu = "DocumentUser"
                    End If
                End If
            End If
        End If

        ' Every new document node uses the same server-side expand, category and menu; only
        ' whether it is added at all depends on Active and on the user.
        For Each rt As DataRow In dtReportList.Rows
            Dim DocumentImageURL As String = rt("DocumentImageURL").ToString
            Dim nodeValue As String = "D" & rt("ReportID").ToString
            Dim nodeTitle As String = rt("Title").ToString
            Dim IsActive As Boolean = rt("Active")
            Dim objChildNode As RadTreeNode = objParentNode.Nodes.FindNodeByValue(nodeValue)

            If objChildNode Is Nothing Then
                ' Active documents are always added. An inactive one is added for an admin or
                ' superuser session user, or when u is Nothing. Example: with UserID 0, u stays
                ' Nothing, so an inactive report is added with the "DocumentUser" menu.
                If IsActive = True Then
                    objChildNode = New RadTreeNode(nodeTitle, nodeValue)
                    objChildNode.ToolTip = rt("Description").ToString
                    objChildNode.ImageUrl = DocumentImageURL
                    objChildNode.Category = "Document"
                    objChildNode.ExpandMode = TreeNodeExpandMode.ServerSide
                    objChildNode.Checked = ItemChecked
                    objChildNode.ContextMenuID = DocumentNodeContextMenu

                    objParentNode.Nodes.Add(objChildNode)
                    Dim x As RadTreeNode = objParentNode.Nodes.FindNodeByValue(nodeValue)
                    If Not x Is Nothing Then
                        x.ExpandParentNodes()
                    End If
                ElseIf Not u Is Nothing Then
                    'Add Inactive documents to the Doc Tree for the appropriate users for additional review when scheduling and showing Activity History.
                    If u.IsAdministrator = True OrElse u.IsSuperUser = True Then
                        objChildNode = New RadTreeNode(nodeTitle, nodeValue)
                        objChildNode.ToolTip = rt("Description").ToString
                        objChildNode.ImageUrl = DocumentImageURL
                        objChildNode.Category = "Document"
                        objChildNode.ExpandMode = TreeNodeExpandMode.ServerSide
                        objChildNode.Checked = ItemChecked
                        objChildNode.ContextMenuID = DocumentNodeContextMenu

                        objParentNode.Nodes.Add(objChildNode)
                        Dim x As RadTreeNode = objParentNode.Nodes.FindNodeByValue(nodeValue)
                        If Not x Is Nothing Then
                            x.ExpandParentNodes()
                        End If
                    End If

                Else 'Not a valid user?
                    ' u is Nothing when UserID is 0 or less, or when the session holds no User. In
                    ' that case, inactive documents are shown as well.
                    objChildNode = New RadTreeNode(nodeTitle, nodeValue)
                    objChildNode.ToolTip = rt("Description").ToString
                    objChildNode.ImageUrl = DocumentImageURL
                    objChildNode.Category = "Document"
                    objChildNode.ExpandMode = TreeNodeExpandMode.ServerSide
                    objChildNode.Checked = ItemChecked
                    objChildNode.ContextMenuID = DocumentNodeContextMenu

                    objParentNode.Nodes.Add(objChildNode)
                    Dim x As RadTreeNode = objParentNode.Nodes.FindNodeByValue(nodeValue)
                    If Not x Is Nothing Then
                        x.ExpandParentNodes()
                    End If
                End If

            Else
                'item is to be checked regardless of the state of the document.
                objChildNode.Checked = ItemChecked
                ' A node already present is not filtered by Active; it only takes the new check
                ' state and has its ancestors opened.
                objChildNode.ExpandParentNodes()
            End If
        Next 'loop
    End Sub

    ''' <summary>
    ''' Returns the node with the given value, loading the tree downward as needed until the node
    ''' appears, or returns Nothing if it cannot be reached. When the node is already loaded, it
    ''' only sets the check state and opens the ancestors.
    ''' </summary>
    Public Shared Function FindTreeNode(ByRef objTree As RadTreeView, ByVal nodeValue As String, ByVal CheckNode As Boolean, ByVal LoadDocuments As Boolean, Optional UserID As Integer = 0) As RadTreeNode

        ' return node, and load child nodes of the ancestor tree
        Dim objChildNode As RadTreeNode = objTree.FindNodeByValue(nodeValue)
        If Not objChildNode Is Nothing Then
            ' CheckNode sets the node's check state in both directions, not only to checked.
            If CheckNode Then
                objChildNode.Checked = True
            Else
                objChildNode.Checked = False
            End If
            objChildNode.ExpandParentNodes()
        Else
            'load the entire tree
            Dim intFolderID As Integer = 0
            Dim intParentID As Integer = 0
            Dim objDocFolder As DocumentFolder
            If nodeValue.StartsWith("F") Then
                intFolderID = CInt(nodeValue.Substring(1))
                ' A folder target needs a role grant or a user-folder grant; without one, the
                ' function returns Nothing before anything is loaded.
                If Not DocumentFolder.IsAuthorizedFolder(intFolderID, UserID) AndAlso Not UserFolderSecurity.IsUserAuthorizedToFolder(intFolderID, UserID) Then
                    Return objChildNode
                End If
                objDocFolder = DocumentFolder.GetFolderByFolderID(intFolderID)
                intParentID = objDocFolder.ParentID
            ElseIf nodeValue.StartsWith("D") Then
                'Need to get the folder ID of the parent folder of this document.
                Dim intDocID As Integer = CInt(nodeValue.Substring(1))
                ' For a document, its folder is the level that must be loaded. A document that
                ' cannot be found returns Nothing.
                Dim objDoc As Document = Document.GetDocumentByID(intDocID)
                If Not objDoc Is Nothing Then
                    intParentID = objDoc.FolderID
                Else
                    Return objChildNode
                End If
            End If
            ' This is the folder that directly contains the target. Once that level has been
            ' loaded, the search either finds the node or gives up.
            Dim intTargetParentID As Integer = intParentID

            'Go up the tree to find the root folder id of the ancestor.
            Do While objChildNode Is Nothing
                ' Walks up from the target's parent until it meets a folder node that is already
                ' in the tree. That node becomes objChildNode, and intParentID becomes its id.
                objChildNode = objTree.FindNodeByValue("F" & CStr(intParentID))
                If objChildNode Is Nothing Then
                    objDocFolder = DocumentFolder.GetFolderByFolderID(intParentID)
                    If Not objDocFolder Is Nothing Then
                        intParentID = objDocFolder.ParentID
                    End If
                End If
            Loop

            ' Loads just one level, with no rights filter and unchecked, beneath the nearest
            ' loaded ancestor.
            LoadChildNodes(objChildNode, intParentID, False, False, False)
            If LoadDocuments Then
                LoadDocumentNodes(objChildNode, intParentID, UserID, False)
            End If

            'Find the node, and recurse until found.
            If intParentID = intTargetParentID AndAlso objTree.FindNodeByValue(nodeValue) Is Nothing Then
                ' When the level just loaded was the target's own parent and the node is still
                ' missing, it cannot be reached, so the search stops instead of recursing forever.
                Return Nothing
            End If
            ' Each pass loads one more level. Example: target D42 in folder F9, with path F1, F5,
            ' F9 and only F1 loaded. The first pass loads F5 under F1, the second loads F9, and
            ' the third loads F9's contents. If documents were loaded, the fourth pass then finds
            ' D42.
            objChildNode = FindTreeNode(objTree, nodeValue, CheckNode, LoadDocuments)

        End If

        Return objChildNode

    End Function

    ''' <summary>
    ''' Sets the check state depth-first on every node already loaded beneath objNodes. Children
    ''' that have not been loaded yet are not affected, and they pick up their state when they are
    ''' expanded.
    ''' </summary>
    Public Shared Sub UpdateAllChildren(ByRef objNodes As RadTreeNodeCollection, ByVal Checked As Boolean)
        Dim k As Integer = 0
        For k = 0 To objNodes.Count - 1
            If Checked = True Then
                objNodes(k).Checked = True
            Else
                objNodes(k).Checked = False
            End If
            If objNodes(k).Nodes.Count > 0 Then
                UpdateAllChildren(objNodes(k).Nodes, Checked)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds documents to every folder node already loaded beneath objParentNode, at any depth, with
    ''' the given user's menu and filtering. Nodes whose Category is not "Folder", such as
    ''' documents, are skipped.
    ''' </summary>
    Private Shared Sub LoadSubFolderDocuments(ByRef objParentNode As RadTreeNode, ByVal UserID As Integer, ByVal ItemChecked As Boolean)
        For Each objFolderNode As RadTreeNode In objParentNode.Nodes
            If objFolderNode.Category = "Folder" Then
                ' The recursion runs before this folder's documents are added, so it walks only
                ' the subfolder nodes and not the new document nodes.
                LoadSubFolderDocuments(objFolderNode, UserID, ItemChecked)
                LoadDocumentNodes(objFolderNode, CInt(objFolderNode.Value.Substring(1)), UserID, ItemChecked)
            End If
        Next
    End Sub

End Class
