' Builds a DevExpress tree of document folders. Super users see every folder; other users see only
' folders named in their security tables, plus the ancestors needed to reach them.
' GenerateTreeView is the entry point: it loads the security tables and the folder table into
' thread-static fields, links each folder row to its child rows through a data relation, and
' passes the first root folder to RecursivelyPopulate. That method walks the hierarchy depth first
' and calls LoadParent to attach missing ancestor nodes. Both helpers read the fields
' GenerateTreeView fills, so they only work after it has run on the same thread.
Imports DevExpress.Web

Public Class DevExpressTreeFuntions

    ''' <summary>
    ''' Thread-static, so each thread keeps its own folder and security data between
    ''' GenerateTreeView and the recursive helpers without seeing another thread's data.
    ''' </summary>
    <ThreadStatic>
    Private Shared _dsFolders As DataSet

    'Folder security datasets
    <ThreadStatic>
    Private Shared _dsFolderSecurity As DataSet = Nothing
    ''' <summary>
    ''' Only the first table of each security dataset is used, and a Nothing table means that kind
    ''' of check is skipped for every folder.
    ''' </summary>
    <ThreadStatic>
    Private Shared _dtFolderSecurity As DataTable = Nothing

    <ThreadStatic>
    Private Shared _dsUserFolderSecurity As DataSet = Nothing
    <ThreadStatic>
    Private Shared _dtUserFolderSecurity As DataTable = Nothing

    <ThreadStatic>
    Private Shared _dsUserDocumentSecurity As DataSet = Nothing
    <ThreadStatic>
    Private Shared _dtUserDocumentSecurity As DataTable = Nothing


    ''' <summary>
    ''' Only the first row with a null ParentID becomes the root, and any later root rows are
    ''' ignored. UserID selects the security rows and is not used for super users.
    ''' </summary>
    Public Shared Sub GenerateTreeView(ByRef objTree As ASPxTreeView, ByVal IsSuperUser As Boolean, ByVal IsAdmin As Boolean, Optional ByVal UserID As Integer = 0)

        ' Clearing first stops data from an earlier call on the same thread, possibly for another
        ' user, from carrying into this tree.
        _dsFolders = Nothing
        _dsFolderSecurity = Nothing
        _dtFolderSecurity = Nothing
        _dsUserFolderSecurity = Nothing
        _dtUserFolderSecurity = Nothing
        _dsUserDocumentSecurity = Nothing
        _dtUserDocumentSecurity = Nothing

        ' Super users get no security tables, so RecursivelyPopulate adds every folder without
        ' checks.
        If (Not IsSuperUser) Then
            _dsFolderSecurity = FenreNix.FolderSecurity.GetFolderSecurityDS(UserID)
            If (Not _dsFolderSecurity Is Nothing) Then
                _dtFolderSecurity = _dsFolderSecurity.Tables(0)
            End If

            ' The per-user folder and document tables are loaded only when user security is on;
            ' otherwise only the folder security table limits the tree.
            If Dorveno.RSCommon.IsUserSecurityOn() Then
                _dsUserFolderSecurity = FenreNix.UserFolderSecurity.GetUserFolderSecurityDS(UserID)
                If (Not _dsUserFolderSecurity Is Nothing) Then
                    _dtUserFolderSecurity = _dsUserFolderSecurity.Tables(0)
                End If

                _dsUserDocumentSecurity = FenreNix.UserDocumentSecurity.GetUserDocumentSecurityDS(UserID)
                If (Not _dsUserDocumentSecurity Is Nothing) Then
                    _dtUserDocumentSecurity = _dsUserDocumentSecurity.Tables(0)
                End If
            End If
        End If


        _dsFolders = FenreNix.DocumentFolder.GetFoldersDS()

        ' The relation links a row's FolderID to other rows' ParentID, so GetChildRows returns a
        ' folder's direct subfolders. It is added only when the dataset has no relations yet.
        If (_dsFolders.Relations.Count = 0) Then
            _dsFolders.Relations.Add("NodeRelation", _dsFolders.Tables(0).Columns("FolderID"), _dsFolders.Tables(0).Columns("ParentID"))
        End If

        For Each drRoot As DataRow In _dsFolders.Tables(0).Rows

            If drRoot.IsNull("ParentID") Then

                Dim RootFolderID As Integer = drRoot("FolderID")

                ' Node names take the form "F" plus FolderID. LoadParent and the duplicate checks
                ' depend on this form.
                Dim NodeID As String = "F" & drRoot("FolderID").ToString()
                Dim newNode As TreeViewNode = CreateNode(drRoot("Folder").ToString(), True, NodeID, "Images/home.gif")
                objTree.Nodes.Add(newNode)

                'do it for all the children
                RecursivelyPopulate(objTree, drRoot, newNode, RootFolderID, IsSuperUser, IsAdmin, UserID)

                Exit For

            End If
        Next
    End Sub

    ''' <summary>
    ''' nodeValue is passed as the node's Name, which is what FindByName matches and LoadParent
    ''' parses.
    ''' </summary>
    Private Shared Function CreateNode(ByVal nodeText As String, ByVal expanded As Boolean, ByVal nodeValue As String, ByVal imageURL As String) As TreeViewNode
        'create a node instance
        Dim newNode As TreeViewNode
        newNode = New TreeViewNode(nodeText, nodeValue, imageURL)
        newNode.Expanded = expanded

        Return newNode
    End Function

    ''' <summary>
    ''' Recurses into every child whether or not that child was added itself, so a permitted folder
    ''' below unpermitted ones is still reached. In that case node may be a detached node that
    ''' LoadParent attaches later.
    ''' </summary>
    Private Shared Sub RecursivelyPopulate(ByRef objTree As ASPxTreeView, ByVal dbRow As DataRow, ByVal node As TreeViewNode, ByVal RootFolderID As Integer, ByVal IsSuperUser As Boolean, ByVal IsAdmin As Boolean, Optional ByVal UserID As Integer = 0)
        ' First obtain all related child rows as an array of DataRows
        Dim drChildren() As DataRow = dbRow.GetChildRows("NodeRelation")

        ' Iterate through each DataRow and add it to the TreeView
        Dim drChild As DataRow
        For Each drChild In drChildren
            Dim strFolderID As String = drChild("FolderID").ToString()
            Dim NodeID As String = "F" & strFolderID
            Dim newNode As TreeViewNode = CreateNode(drChild("Folder").ToString(), False, NodeID, "Images/folder.gif")

            ' A DBNull description gives an empty tooltip.
            If (IsDBNull(drChild("FolderDescription"))) Then
                newNode.ToolTip = ""
            Else
                newNode.ToolTip = drChild("FolderDescription").ToString()
            End If

            If (IsSuperUser) Then
                node.Nodes.Add(newNode)
            Else
                'Check whether current user has access to this document or not.
                If (Not _dtFolderSecurity Is Nothing) Then
                    ' Each matching security row grants the folder. Example: root 1, folder 5
                    ' under 1, folder 9 under 5, and a security row only for 9 with ParentID 5.
                    ' Folder 5 finds no rows and stays detached. For folder 9, ParentID 5 differs
                    ' from 1 and F5 is not in the tree, so LoadParent attaches F5 under F1 and F9
                    ' is added under F5.
                    Dim drsFolderSecurity() As System.Data.DataRow = _dtFolderSecurity.Select("FolderID = " & strFolderID)
                    For Each drFSecurity As DataRow In drsFolderSecurity
                        Dim iFSParentID As Integer = CType(drFSecurity("ParentID"), Integer)
                        ' When the security row's parent is the root, node is the root node, which
                        ' GenerateTreeView already added to the tree.
                        If (RootFolderID = iFSParentID) Then
                            'this is first node
                            'add directly
                            If (objTree.Nodes.FindByName(NodeID) Is Nothing) Then
                                node.Nodes.Add(newNode)
                            End If
                        Else
                            Dim otherNode As TreeViewNode
                            ' Looks up the parent by name to learn whether the node passed in is
                            ' already part of the tree.
                            otherNode = objTree.Nodes.FindByName(node.Name)
                            If (otherNode Is Nothing) Then
                                'need to find parrent
                                LoadParent(objTree, node)

                                'try again
                                If (objTree.Nodes.FindByName(NodeID) Is Nothing) Then
                                    node.Nodes.Add(newNode)
                                End If
                            Else
                                If (objTree.Nodes.FindByName(NodeID) Is Nothing) Then
                                    otherNode.Nodes.Add(newNode)
                                End If
                            End If
                        End If
                    Next
                End If

                'Check whether user has security access on UserFolderSecurity table
                If (Not _dtUserFolderSecurity Is Nothing) Then
                    ' Same rules as the folder security block, applied to the per-user folder
                    ' table, so a grant from either table shows the folder.
                    Dim drsFolderSecurity() As System.Data.DataRow = _dtUserFolderSecurity.Select("FolderID = " & strFolderID)
                    For Each drFSecurity As DataRow In drsFolderSecurity
                        Dim iFSParentID As Integer = CType(drFSecurity("ParentID"), Integer)
                        If (RootFolderID = iFSParentID) Then
                            'this is first node
                            'add directly
                            If (objTree.Nodes.FindByName(NodeID) Is Nothing) Then
                                node.Nodes.Add(newNode)
                            End If
                        Else
                            Dim otherNode As TreeViewNode
                            otherNode = objTree.Nodes.FindByName(node.Name)
                            If (otherNode Is Nothing) Then
                                'need to find parrent
                                LoadParent(objTree, node)

                                'try again
                                If (objTree.Nodes.FindByName(NodeID) Is Nothing) Then
                                    node.Nodes.Add(newNode)
                                End If
                            Else
                                If (objTree.Nodes.FindByName(NodeID) Is Nothing) Then
                                    otherNode.Nodes.Add(newNode)
                                End If
                            End If
                        End If
                    Next
                End If


                'Check whether user has security access on UserDocumentSecurity table
                If (Not _dtUserDocumentSecurity Is Nothing) Then
                    ' The document security table is checked the same way, so a folder named in it
                    ' is shown along with its ancestors.
                    Dim drsFolderSecurity() As System.Data.DataRow = _dtUserDocumentSecurity.Select("FolderID = " & strFolderID)
                    For Each drFSecurity As DataRow In drsFolderSecurity
                        Dim iFSParentID As Integer = CType(drFSecurity("ParentID"), Integer)
                        If (RootFolderID = iFSParentID) Then
                            'this is first node
                            'add directly
                            If (objTree.Nodes.FindByName(NodeID) Is Nothing) Then
                                node.Nodes.Add(newNode)
                            End If
                        Else
                            Dim otherNode As TreeViewNode
                            otherNode = objTree.Nodes.FindByName(node.Name)
                            If (otherNode Is Nothing) Then
                                'need to find parrent
                                LoadParent(objTree, node)

                                'try again
                                If (objTree.Nodes.FindByName(NodeID) Is Nothing) Then
                                    node.Nodes.Add(newNode)
                                End If
                            Else
                                If (objTree.Nodes.FindByName(NodeID) Is Nothing) Then
                                    otherNode.Nodes.Add(newNode)
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' Recurse it to add any childnodes
            RecursivelyPopulate(objTree, drChild, newNode, RootFolderID, IsSuperUser, IsAdmin, UserID)
        Next
    End Sub


    'This function receives node sorted from datasource
    'so sorting of added nodes will be ordered properly
    '(so each node parent should exist when added)
    Private Shared Function LoadParent(ByRef objTree As ASPxTreeView, ByVal node As TreeViewNode) As TreeViewNode
        ' Strips the leading "F" to get the FolderID, so node must carry a name in CreateNode's
        ' "F" form.
        Dim iCurFolderID As Integer = CType(node.Name.Substring(1), Integer)
        Dim drsFolders() As System.Data.DataRow = _dsFolders.Tables(0).Select("FolderID = " & iCurFolderID.ToString)
        Dim i As Integer = 0
        Dim len As Integer = drsFolders.Length
        While i < len
            Dim drF As DataRow = drsFolders(i)
            ' The ParentID of the current folder's row.
            Dim iParentID As Integer = drF("ParentID")

            Dim foundNode As TreeViewNode = objTree.Nodes.FindByName("F" & iParentID)

            ' If the parent is not in the tree yet, a node is built for it from the folder table
            ' and attached by a recursive call. This climbs until an ancestor already in the tree
            ' is found.
            If (foundNode Is Nothing) Then
                Dim drParents() As DataRow = _dsFolders.Tables(0).Select("FolderID = " & iParentID.ToString)
                Dim strFolderName As String = ""
                Dim strFolderID As String = ""
                ' If no row exists for the parent, the new node gets empty text and an empty name.
                If (drParents.GetLength(0) > 0) Then
                    strFolderID = "F" & drParents(0)("FolderID").ToString
                    strFolderName = drParents(0)("Folder").ToString
                End If

                Dim newNode As TreeViewNode = CreateNode(strFolderName, False, strFolderID, "Images/folder.gif")

                ' The recursive call returns the parent node it was given, now attached, so the
                ' current node can go under it.
                Dim pNode = LoadParent(objTree, newNode)
                pNode.Nodes.Add(node)

                ' Returns the node passed in, now attached under its rebuilt parent.
                Return node
            Else
                'add node to parent node
                foundNode.Nodes.Add(node)
                ' Returns the name lookup of the node just added under its existing parent.
                Return objTree.Nodes.FindByName(node.Name)
            End If
            i += 1
        End While
        ' Reached only when no folder row matches the parsed ID.
        Return Nothing
    End Function
End Class
