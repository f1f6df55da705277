' Restores, displays and disposes the per-session report documents behind the home page's report
' tabs, and builds the favorites or folder-tree view for the signed-in user. Init runs first and
' re-attaches every report found under the session keys report1 to report5 to its viewer, and
' rsreport1 to its field, making the matching tab visible. Load then checks the RSUser session
' object. On a first request it throws away all stored Crystal reports and lays out either the
' favorites tab or the tree with role-based links. On a postback it disposes the reports whose
' tabs were closed and passes the rest to SetReportViewerOptions. Slot N always uses
' CrystalReportViewer N, session key reportN, field _crystalReportN and tab N+1.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports Dorveno.RSCommon
Imports FenreNix
Imports CrystalDecisions.CrystalReports.Engine
Imports DevExpress.Web
Imports Telerik.Web.UI
Imports DevExpress.XtraReports.UI
Imports Dorveno.Common

Partial Public Class Home
    Inherits RSBasePage

    'RS_Graph

    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init

        ' Export formats come from configuration with "1791" passed as the default. A non-empty
        ' value is converted with CType, so a non-numeric setting throws here. An empty value
        ' falls to 268435455.
        Dim allExports As Integer = 0

        If Utilities.GetDorvenoConfigStringValue("AllowedExportFormats", "1791") <> "" Then
            allExports = CType(Utilities.GetDorvenoConfigStringValue("AllowedExportFormats", "1791"), Integer)
        Else
            allExports = 268435455
        End If


        ' A setting equal to 1791 gets the same 268435455 that an empty setting gets, and any
        ' other number passes through unchanged. For example, a setting of "5" gives each of the
        ' five viewers AllowedExportFormats = 5.
        If allExports = 1791 Then
            CrystalReportViewer1.AllowedExportFormats = 268435455
            CrystalReportViewer2.AllowedExportFormats = 268435455
            CrystalReportViewer3.AllowedExportFormats = 268435455
            CrystalReportViewer4.AllowedExportFormats = 268435455
            CrystalReportViewer5.AllowedExportFormats = 268435455

        Else
            CrystalReportViewer1.AllowedExportFormats = allExports
            CrystalReportViewer2.AllowedExportFormats = allExports
            CrystalReportViewer3.AllowedExportFormats = allExports
            CrystalReportViewer4.AllowedExportFormats = allExports
            CrystalReportViewer5.AllowedExportFormats = allExports
        End If

        ' first retrieve any stored reports in session, then instant the report we need
        If Not Session("rsreport1") Is Nothing Then
            ' The XtraReport is only restored into its field and tab 7 is shown. No viewer is
            ' bound to it here.
            _rsReport1 = CType(Session.Item("rsreport1"), XtraReport)
            ASPxPageControl1.TabPages(7).ClientVisible = True
        End If

        ' Each Crystal report is bound to its viewer in Init, ahead of Load, so the viewer has a
        ' source on every request, postbacks included. Load may then close it and set the source
        ' back to Nothing.
        If Not Session("report1") Is Nothing Then
            _crystalReport1 = CType(Session.Item("report1"), ReportDocument)
            CrystalReportViewer1.ReportSource = _crystalReport1
            ASPxPageControl1.TabPages(2).ClientVisible = True
        End If

        If Not Session("report2") Is Nothing Then
            _crystalReport2 = CType(Session.Item("report2"), ReportDocument)
            CrystalReportViewer2.ReportSource = _crystalReport2
            ASPxPageControl1.TabPages(3).ClientVisible = True
        End If

        If Not Session("report3") Is Nothing Then
            _crystalReport3 = CType(Session.Item("report3"), ReportDocument)
            CrystalReportViewer3.ReportSource = _crystalReport3
            ASPxPageControl1.TabPages(4).ClientVisible = True
        End If

        If Not Session("report4") Is Nothing Then
            _crystalReport4 = CType(Session.Item("report4"), ReportDocument)
            CrystalReportViewer4.ReportSource = _crystalReport4
            ASPxPageControl1.TabPages(5).ClientVisible = True
        End If

        If Not Session("report5") Is Nothing Then
            _crystalReport5 = CType(Session.Item("report5"), ReportDocument)
            CrystalReportViewer5.ReportSource = _crystalReport5
            ASPxPageControl1.TabPages(6).ClientVisible = True
        End If

    End Sub


    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim productName As String = ""

        ' The title is prefixed only when the product name is non-blank after trimming. For
        ' example, "X" and "Home" give "X :: Home".
        productName = FenreNix.ReportConstant.GetReportConstantProductName()

        If productName.Trim.Length > 0 Then
            Me.Page.Title = productName & " :: " & Me.Page.Title
        End If

        'Get the User object from the Session object.
        _objUser = TryCast(Session("RSUser"), User)

        'If _objUser is nothing then the session has timed out
        'otherwise Check that the user is still active.
        If _objUser Is Nothing Then
            'Session timeout
            FormsAuthentication.SignOut()
            ' The single-argument Response.Redirect ends the response, so none of the code after
            ' it runs for a signed-out session.
            Response.Redirect("SignOn.aspx")
        Else
            ' Inactive users split by WindowsUserID. Windows users go to ApplicationError with
            ' code 033, the page name and their login, and the others go back to SignOn.
            If _objUser.Active = False And _objUser.WindowsUserID = True Then
                Response.Redirect("ApplicationError.aspx?Error=" & "033" & "&Page=" & "Global.aspx" & "&User=" & _objUser.UserLogin)
            ElseIf _objUser.Active = False And _objUser.WindowsUserID = False Then
                Response.Redirect("SignOn.aspx")
            Else
                _UserID = _objUser.ID

                'Need to set the user id label to avoid an exception error that causes the deltas to be deleted 
                ' prematured when switching between pages on iPads
                lblUserID.Text = _UserID.ToString()
            End If
        End If

        ' The Favorites query value can only block favorites. Any value other than exactly "no"
        ' lets the global setting or the user option turn them on.
        Dim inFavorites As String = ""

        If Not Request.QueryString("Favorites") Is Nothing Then
            inFavorites = Request.QueryString("Favorites").ToString()
        End If

        ' The home message label is refreshed on every request, postbacks included.
        lblMessages.Text = ReadDorvenoConfig("HomePageMessage").Trim()

        If Not IsPostBack Then

            ' The comparison with "no" is case-sensitive, so "No" does not block favorites. With
            ' no query value and the user option "DisplayFavorites" set to "yes", inFavorites
            ' becomes "yes". A query value of "yes" shows favorites even when neither setting is
            ' on.
            If (inFavorites <> "no" AndAlso DisplayFavorites() = True) Or (inFavorites <> "no" AndAlso UserOption.GetOptionValueByUserIDAndDescription(_UserID, "DisplayFavorites") = "yes") Then

                inFavorites = "yes"

            End If

            ' On a fresh visit every stored Crystal report is closed, disposed, removed from
            ' session and unbound, even though Init just attached it. The page therefore always
            ' opens with no reports loaded. GC.Collect forces a collection after each disposal.
            If Not Session("report1") Is Nothing Then
                _crystalReport1 = CType(Session.Item("report1"), ReportDocument)
                _crystalReport1.Close()
                _crystalReport1.Dispose()
                GC.Collect()
                Session.Remove("report1")
                CrystalReportViewer1.ReportSource = Nothing
            End If

            If Not Session("report2") Is Nothing Then
                _crystalReport2 = CType(Session.Item("report2"), ReportDocument)
                _crystalReport2.Close()
                _crystalReport2.Dispose()
                GC.Collect()
                Session.Remove("report2")
                CrystalReportViewer2.ReportSource = Nothing
            End If

            If Not Session("report3") Is Nothing Then
                _crystalReport3 = CType(Session.Item("report3"), ReportDocument)
                _crystalReport3.Close()
                _crystalReport3.Dispose()
                GC.Collect()
                Session.Remove("report3")
                CrystalReportViewer3.ReportSource = Nothing
            End If

            If Not Session("report4") Is Nothing Then
                _crystalReport4 = CType(Session.Item("report4"), ReportDocument)
                _crystalReport4.Close()
                _crystalReport4.Dispose()
                GC.Collect()
                Session.Remove("report4")
                CrystalReportViewer4.ReportSource = Nothing
            End If

            If Not Session("report5") Is Nothing Then
                _crystalReport5 = CType(Session.Item("report5"), ReportDocument)
                _crystalReport5.Close()
                _crystalReport5.Dispose()
                GC.Collect()
                Session.Remove("report5")
                CrystalReportViewer5.ReportSource = Nothing
            End If

            ' set the hidden DocID values to 0
            hideDocID1.Value = "0"
            ' The postback branch treats a slot as closed only when its DocID is "0" and its tab
            ' text reads "Empty Report n". Resetting these here makes every slot start out empty.
            hideDocID2.Value = "0"
            HideDocID3.Value = "0"
            HideDocID4.Value = "0"
            HideDocID5.Value = "0"

            'hide all the report tabs

            If inFavorites.ToLower = "yes" Then

                ' In favorites mode the first tab is hidden, and tab 1 is shown, made active and
                ' filled from the user's DocumentFavorite list through repeaterFavoritesHome.
                FavoritesHome.Visible = True

                ASPxPageControl1.TabPages(0).ClientVisible = False
                ASPxPageControl1.TabPages(1).ClientVisible = True
                ASPxPageControl1.ActiveTabIndex = 1

                Dim favoriteList As List(Of DocumentFavorite) = DocumentFavorite.GetDocumentFavoriteByUserID(_UserID)

                repeaterFavoritesHome.DataSource = favoriteList
                repeaterFavoritesHome.DataBind()

            Else

                ' generate the left treeview
                If _objUser Is Nothing Then

                    FormsAuthentication.SignOut()
                    Response.Redirect("SignOn.aspx")

                ElseIf _objUser.Active = False And _objUser.WindowsUserID = True Then

                    Response.Redirect("ApplicationError.aspx?Error=" & "033" & "&Page=" & "Global.aspx" & "&User=" & _objUser.UserLogin)

                ElseIf _objUser.Active = False And _objUser.WindowsUserID = False Then

                    Response.Redirect("SignOn.aspx")

                Else

                    ' The folder tree is built from the user's super-user and administrator flags
                    ' together with the user ID.
                    TreeFunctions.GenerateTreeView(RadTreeFolders, _objUser.IsSuperUser, _objUser.IsAdministrator, _UserID)

                End If


                ' Every content panel starts hidden. The home panel is re-shown below only when no
                ' nodeValue is given, and a selected node is shown through ShowSelectedNode.
                dorvenoHome.Attributes.Add("style", "display: none;")
                myDocuments.Attributes.Add("style", "display: none;")
                folderHome.Attributes.Add("style", "display: none;")
                documentMaintenance.Attributes.Add("style", "display: none;")
                documentActions.Attributes.Add("style", "display: none;")
                documentSchedules.Attributes.Add("style", "display: none;")
                documentMetrics.Attributes.Add("style", "display: none;")
                documentSearch.Attributes.Add("style", "display: none;")

                ' Tabs 1 to 6 are hidden. Tab 7 keeps whatever visibility Init gave it from
                ' rsreport1.
                ASPxPageControl1.TabPages(1).ClientVisible = False
                ASPxPageControl1.TabPages(2).ClientVisible = False
                ASPxPageControl1.TabPages(3).ClientVisible = False
                ASPxPageControl1.TabPages(4).ClientVisible = False
                ASPxPageControl1.TabPages(5).ClientVisible = False
                ASPxPageControl1.TabPages(6).ClientVisible = False

                FavoritesHome.Visible = False
                FavoritesHome.Attributes.Add("style", "display: none;")


                ' Tree mode binds the same favorites list to a different repeater,
                ' repeaterFavorites, than the favorites tab uses.
                Dim favoriteList As List(Of DocumentFavorite) = DocumentFavorite.GetDocumentFavoriteByUserID(_UserID)

                repeaterFavorites.DataSource = favoriteList
                repeaterFavorites.DataBind()

                Dim nodeValue As String = ""

                ' A blank or whitespace nodeValue selects nothing, and it also skips the home
                ' panel, which is left hidden. FindTreeNode acts only as an existence check. The
                ' node that gets selected is the one FindNodeByValue returns from RadTreeFolders,
                ' after all other nodes are unselected.
                If Not Request.QueryString("nodeValue") Is Nothing Then

                    nodeValue = Request.QueryString("nodeValue")

                    If nodeValue.Trim.Length > 0 Then

                        Dim newNode As RadTreeNode

                        newNode = TreeFunctions.FindTreeNode(RadTreeFolders, nodeValue, False, True, _UserID)

                        If Not newNode Is Nothing Then
                            newNode = RadTreeFolders.FindNodeByValue(nodeValue)
                            RadTreeFolders.UnselectAllNodes()
                            newNode.Selected = True
                            ShowSelectedNode(newNode)
                        End If

                    End If
                Else
                    ' With no nodeValue, the home panel shows the configured title and message.
                    ' The documents panel is hidden when the global minimize setting is on or the
                    ' user's "MinimalHomePage" option is "yes".
                    panelHome.HeaderText = Dorveno.RSCommon.GetDorvenoHomeTitle()
                    lblHomeMessage.Text = Dorveno.RSCommon.GetDorvenoHomeMessage()

                    dorvenoHome.Attributes.Add("style", "display: block;")
                    If Dorveno.RSCommon.UseMinimizeHomePageData() Or UserOption.GetOptionValueByUserIDAndDescription(_UserID, "MinimalHomePage") = "yes" Then
                        myDocuments.Attributes.Add("style", "display: none;")
                    Else
                        myDocuments.Attributes.Add("style", "display: block;")
                    End If
                    If _objUser Is Nothing Then

                        FormsAuthentication.SignOut()
                        Response.Redirect("SignOn.aspx")
                        Return

                    ElseIf _objUser.IsSuperUser = True Or _objUser.IsAdministrator = True Then

                        ' Super users and administrators get live root-folder links. With a root
                        ' folder ID of 1, the edit links become
                        ' "EditFolders.aspx?Mode=C&FolderID=1" and the publish links end in
                        ' "folderNode=F1".
                        EditRootFolder.Attributes.Add("style", "display: block;")
                        RSNewFolder.Attributes.Add("style", "display: block;")

                        ' get root folder ID
                        Dim folderID As Integer = DocumentFolder.GetRootFolderID()

                        linkRootFolderEdit.NavigateUrl = "EditFolders.aspx?Mode=C&FolderID=" & folderID.ToString()
                        imgbtnRootFolderEdit.PostBackUrl = "EditFolders.aspx?Mode=C&FolderID=" & folderID.ToString()

                        imgbtnPublish.PostBackUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderID.ToString()
                        linkPublish.NavigateUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderID.ToString()
                    ElseIf _objUser.IsPublisher = True Then
                        ' get root folder ID
                        Dim folderID As Integer = DocumentFolder.GetRootFolderID()

                        ' Publishers keep only the publish links to the root folder. The folder
                        ' edit controls are hidden and point to "#".
                        EditRootFolder.Attributes.Add("style", "display: none;")
                        RSNewFolder.Attributes.Add("style", "display: none;")

                        linkRootFolderEdit.NavigateUrl = "#"
                        imgbtnRootFolderEdit.PostBackUrl = "#"

                        imgbtnPublish.PostBackUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderID.ToString()
                        linkPublish.NavigateUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderID.ToString()
                    Else
                        ' Any other user has all four root-folder and publish targets set to "#".
                        EditRootFolder.Attributes.Add("style", "display: none;")
                        RSNewFolder.Attributes.Add("style", "display: none;")
                        linkRootFolderEdit.NavigateUrl = "#"
                        imgbtnRootFolderEdit.PostBackUrl = "#"
                        imgbtnPublish.PostBackUrl = "#"
                        linkPublish.NavigateUrl = "#"
                    End If

                    ' New documents are offered to super users, administrators and publishers, and
                    ' new schedules to super users, administrators and schedulers. Or does not
                    ' short-circuit, so every flag is read.
                    If _objUser.IsSuperUser = True Or _objUser.IsAdministrator = True Or _objUser.IsPublisher = True Then

                        RSNewDocument.Attributes.Add("style", "display: block;")

                    Else

                        RSNewDocument.Attributes.Add("style", "display: none;")

                    End If

                    If _objUser.IsSuperUser = True Or _objUser.IsAdministrator = True Or _objUser.IsScheduler = True Then
                        RSNewSchedule.Attributes.Add("style", "display: block;")
                    Else
                        RSNewSchedule.Attributes.Add("style", "display: none;")
                    End If

                End If

            End If

        Else

            'check first if the user closed some reports
            If hideDocID1.Value = "0" AndAlso ASPxPageControl1.TabPages(2).Text = "Empty Report 1" Then
                ' Closed slot 1 means DocID "0" with tab text "Empty Report 1", and only then is
                ' the session report disposed. Any other non-empty DocID goes to
                ' SetReportViewerOptions, including "0" when the tab text differs.
                If Not Session("report1") Is Nothing Then
                    _crystalReport1 = CType(Session.Item("report1"), ReportDocument)
                    _crystalReport1.Close()
                    _crystalReport1.Dispose()
                    GC.Collect()
                    Session.Remove("report1")
                    CrystalReportViewer1.ReportSource = Nothing
                End If
            ElseIf Not String.IsNullOrEmpty(hideDocID1.Value) Then

                ' SetReportViewerOptions gets the DocID as a string along with the slot number, 1
                ' to 5.
                SetReportViewerOptions(hideDocID1.Value, 1)

            End If

            ' Slots 2 to 5 repeat the slot 1 rule against tabs 3 to 6 and their own hidden DocID
            ' fields.
            If hideDocID2.Value = "0" AndAlso ASPxPageControl1.TabPages(3).Text = "Empty Report 2" Then
                If Not Session("report2") Is Nothing Then
                    _crystalReport2 = CType(Session.Item("report2"), ReportDocument)
                    _crystalReport2.Close()
                    _crystalReport2.Dispose()
                    GC.Collect()
                    Session.Remove("report2")
                    CrystalReportViewer2.ReportSource = Nothing
                End If

            ElseIf Not String.IsNullOrEmpty(hideDocID2.Value) Then

                SetReportViewerOptions(hideDocID2.Value, 2)

            End If

            If HideDocID3.Value = "0" AndAlso ASPxPageControl1.TabPages(4).Text = "Empty Report 3" Then
                If Not Session("report3") Is Nothing Then
                    _crystalReport3 = CType(Session.Item("report3"), ReportDocument)
                    _crystalReport3.Close()
                    _crystalReport3.Dispose()
                    GC.Collect()
                    Session.Remove("report3")
                    CrystalReportViewer3.ReportSource = Nothing
                End If

            ElseIf Not String.IsNullOrEmpty(HideDocID3.Value) Then

                SetReportViewerOptions(HideDocID3.Value, 3)

            End If

            If HideDocID4.Value = "0" AndAlso ASPxPageControl1.TabPages(5).Text = "Empty Report 4" Then
                If Not Session("report4") Is Nothing Then
                    _crystalReport4 = CType(Session.Item("report4"), ReportDocument)
                    _crystalReport4.Close()
                    _crystalReport4.Dispose()
                    GC.Collect()
                    Session.Remove("report4")
                    CrystalReportViewer4.ReportSource = Nothing
                End If

            ElseIf Not String.IsNullOrEmpty(HideDocID4.Value) Then

                SetReportViewerOptions(HideDocID4.Value, 4)

            End If

            If HideDocID5.Value = "0" AndAlso ASPxPageControl1.TabPages(6).Text = "Empty Report 5" Then
                If Not Session("report5") Is Nothing Then
                    _crystalReport5 = CType(Session.Item("report5"), ReportDocument)
                    _crystalReport5.Close()
                    _crystalReport5.Dispose()
                    GC.Collect()
                    Session.Remove("report5")
                    CrystalReportViewer5.ReportSource = Nothing

                End If

            ElseIf Not String.IsNullOrEmpty(HideDocID5.Value) Then

                SetReportViewerOptions(HideDocID5.Value, 5)

            End If

        End If

    End Sub
    ''' <summary>
    ''' Page-level errors are handled by exception type. Only InvalidOperationException is logged
    ''' and reported, and only ArgumentOutOfRangeException is cleared. Any other exception passes on
    ''' untouched.
    ''' </summary>
    Private Sub Home_Error(sender As Object, e As EventArgs) Handles Me.Error


        ' Get the exception object.
        Dim exc As Exception = Server.GetLastError()
        ' Log and report the InvalidOperationException.
        If TypeOf exc Is InvalidOperationException Then

            ' Logging under "HomePage" and notifying operations both run, but the error is not
            ' cleared, so normal error handling still follows.
            DorvenoWeb.CommonWeb.LogException(exc, "HomePage")
            DorvenoWeb.CommonWeb.NotifySystemOps(exc)

        Else

            ' Clear the ArgumentOutOfRangeException from the server.
            If TypeOf exc Is ArgumentOutOfRangeException Then

                ' Clearing the error stops ASP.NET's default error processing for this request,
                ' and the exception is not logged.
                Server.ClearError()

            End If
        End If

    End Sub


End Class
