Imports DevExpress.Web
Imports FenreNix

Partial Public Class MoveDocument
  Inherits RSBasePage

  ''' <summary>
  ''' _FolderID is the document's current folder, taken from the query string, and stays 0 when it
  ''' is absent. It selects the starting tree node and is the source folder for the move.
  ''' </summary>
  Private _FolderID As Integer = 0
  Private _DocID As Integer = 0
  Private _DocName As String = ""
  ''' <summary>
  ''' _userID holds the user's ID only for administrators and publishers and is 0 otherwise. It
  ''' scopes both the initial tree build and later node expansion.
  ''' </summary>
  Private _userID As Integer = 0

  Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    ' The product name is prefixed to the page title only when it is non-blank.
    Dim productName As String = ReportConstant.GetReportConstantProductName
    If productName.Trim.Length > 0 Then
      Page.Title = productName & " :: " & Page.Title
    End If


    'Put user code to initialize the page here
    Dim currentUser As User = CType(Session("RSUser"), User)
    If currentUser Is Nothing Then
      'No logged-in user, send them to an error page
      Response.Redirect("ApplicationError.aspx?Error=022&Page=MoveDocument.aspx")
      Return
    End If
    If currentUser.IsAdministrator Or currentUser.IsPublisher Then
      _userID = currentUser.ID
    Else
      _userID = 0
    End If

    ' Users who are not a super user, administrator or publisher are sent to the error page.
    If (Not currentUser.IsSuperUser) AndAlso (Not currentUser.IsAdministrator) AndAlso (Not currentUser.IsPublisher) Then
      Response.Redirect("ApplicationError.aspx?Error=022&User=" & currentUser.UserLogin & "&Page=EditFolders.aspx")
    End If

    If Not (Request.QueryString("DocID") Is Nothing) Then
      ' CType on a non-numeric query string value throws rather than leaving the default of 0.
      _DocID = CType(Request.QueryString("DocID"), Integer)
    End If

    If Not (Request.QueryString("FolderID") Is Nothing) Then
      _FolderID = CType(Request.QueryString("FolderID"), Integer)
    End If

    If Not (Request.QueryString("DocName") Is Nothing) Then
      _DocName = Request.QueryString("DocName")
      ' The document name is HTML-encoded before display because it comes straight from the query
      ' string.
      lblDocName.Text = Server.HtmlEncode(_DocName)
    End If

    lblErrorMessage.Visible = False
    ' The tree is built only on the first request. Postbacks rely on the tree's preserved state so
    ' that btnSave can read CheckedNodes.
    If Not Page.IsPostBack Then
      If currentUser.IsAdministrator Or currentUser.IsPublisher Then
        TreeFunctions.GenerateTreeView(RadTreeFolders, currentUser.IsSuperUser, currentUser.IsAdministrator, _userID)
      Else
        TreeFunctions.GenerateTreeView(RadTreeFolders, currentUser.IsSuperUser, currentUser.IsAdministrator, 0)
      End If
      ' Folder node values are "F" followed by the folder ID. The document's current folder node
      ' is found and marked as selected.
      Dim treeNodeToBeExpanded As Telerik.Web.UI.RadTreeNode = TreeFunctions.FindTreeNode(RadTreeFolders, "F" & CStr(_FolderID), True, False, 0)
      treeNodeToBeExpanded.Selected = True
    End If

  End Sub

  Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

    Dim errorMessages As String = ""
    Dim newFolderID As Integer = 0
    Dim valid As Boolean = True
    Dim rootID As Integer = 0

    ' If several nodes are checked, the last one enumerated wins. Substring(1) drops the
    ' one-character prefix, so "F42" becomes 42.
    For Each node As Telerik.Web.UI.RadTreeNode In RadTreeFolders.CheckedNodes
      newFolderID = CType(node.Value.Substring(1), Integer)
    Next

    rootID = DocumentFolder.GetRootFolderID

    If newFolderID = rootID Then
      errorMessages = "The document cannot be moved to the home folder"
      valid = False
    End If

    ' If no node is checked, newFolderID is still 0 and this message replaces any earlier one.
    If newFolderID = 0 Then
      errorMessages = "You must select a folder"
      valid = False
    End If

    ' The same message is shown in both the top and bottom labels, and both are cleared when there
    ' is no error.
    If errorMessages.Trim.Length > 0 Then
      lblErrorMessage.Text = errorMessages
      lblErrorMessage.Visible = True

      lblErrorMessageBottom.Text = errorMessages
      lblErrorMessageBottom.Visible = True
    Else
      lblErrorMessage.Text = ""
      lblErrorMessage.Visible = False

      lblErrorMessageBottom.Text = ""
      lblErrorMessageBottom.Visible = False
    End If

    ' The move happens only when the page validators and the checks above both pass. The redirect
    ' to Home with "D" plus the document ID brings the user back to the document's node.
    If Page.IsValid Then
      If valid Then

        UpdateDocument(newFolderID)
        Response.Redirect("Home.aspx?nodeValue=D" & _DocID.ToString)

      End If
    End If

  End Sub

  Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    Response.Redirect("Home.aspx?nodeValue=D" & _DocID.ToString)
  End Sub

  Private Sub UpdateDocument(ByVal newFolderID As Integer)

    ' A move to the folder the document is already in is skipped, so choosing the same folder only
    ' redirects.
    If newFolderID > 0 Then
      If _FolderID <> newFolderID Then
        Document.UpdateDocumentFolder(_DocID, _FolderID, newFolderID, _DocName)
      End If
    End If

  End Sub


  Private Sub RadTreeFolders_NodeExpand(ByVal o As Object, ByVal e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles RadTreeFolders.NodeExpand
    ' _userID is recomputed in Page_Load on every request, so it is set by the time this postback
    ' event runs.
    TreeFunctions.ExpandNode(e, False, _userID, False, False)
  End Sub

End Class
