Imports CrystalDecisions.Shared
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Dorveno.Common
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports Dorveno
Imports FenreNix
Partial Public Class Home
    Inherits RSBasePage

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths
#Enable Warning BC42106 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

#Region "Menu Button and Datagrid Events"

    ''' <summary>
    ''' Handles both the image and the link delete buttons for a folder. The folder ID comes from
    ''' CommandArgument, and CInt throws if it is not numeric. DeleteFromDB returns a status code
    ''' that the Select below maps to a result: 1 removes the node from the tree, while 0, 98 and 99
    ''' each show a message. Any other code is ignored and gives the user no feedback.
    ''' </summary>
    Private Sub linkbtnFolderDelete_Command(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs) Handles imgbtnFolderDelete.Command, linkbtnFolderDelete.Command
        Dim intReturnCode As Integer = 0

        If e.CommandName = "Delete" Then
            Dim intDocumentFolderID As Integer = CInt(e.CommandArgument)
            ' The database delete runs before the tree is touched. If the matching node is not
            ' found, the tree is left alone, but the folder is already gone from the database.
            intReturnCode = BLL.DocumentFolder.DeleteFromDB(intDocumentFolderID, True)
            Select Case intReturnCode
                Case 1
                    'User successfully deleted the document. Find the folder node and delete it
                    Dim dfToDelete As Telerik.Web.UI.RadTreeNode = RadTreeFolders.FindNodeByValue("F" & intDocumentFolderID)
                    ' Folder nodes are looked up by the value "F" followed by the folder ID. A
                    ' node missing from the current tree skips all of the UI updates below.
                    If dfToDelete IsNot Nothing Then
                        ' The neighbour that will take the selection is chosen before Remove is
                        ' called, while the node still has its sibling and parent links. The
                        ' previous sibling is preferred. When the deleted folder was the first
                        ' child, its parent is used instead, so deleting the first subfolder of a
                        ' folder selects that folder.
                        Dim nextNode As Telerik.Web.UI.RadTreeNode = dfToDelete.Prev
                        If nextNode Is Nothing Then
                            nextNode = dfToDelete.ParentNode
                        End If
                        dfToDelete.Remove()
                        ' A first node with no parent has no neighbour. In that case nothing is
                        ' selected and no folder contents are reloaded.
                        If nextNode IsNot Nothing Then
                            nextNode.Selected = True
                            ShowSelectedNode(nextNode) 'load Folder contents
                        End If
                    End If

                Case 0
                    'Cannot delete. Error
                    lblMessages.Text = "There was an error deleting the folder"

                Case 98
                    'Cannot Delete System Folder
                    lblMessages.Text = "The System Folder Cannot be Deleted"

                Case 99
                    'Cannot delete system shared folder
                    lblMessages.Text = "The System Shared Folder Cannot be Deleted"

                Case Else
                    'Do Nothing
            End Select

        End If

    End Sub
    ''' <summary>
    ''' The link button passes the document ID in CommandArgument. The image button reads the ID
    ''' from the tree selection instead.
    ''' </summary>
    Private Sub linkbtnDeleteDoc_Command(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs) Handles linkbtnDeleteDoc.Command
        If e.CommandName = "Delete" Then
            Dim intDocID As Integer = CInt(e.CommandArgument)
            DeleteDoc(intDocID)
        End If
    End Sub
    Private Sub imgbtnDeleteDoc_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnDeleteDoc.Click
        ' The selected node's Value holds a one-character type prefix followed by the ID, and
        ' Substring(1) removes the prefix, so a value of a prefix plus "42" gives 42. A node must
        ' be selected here, because SelectedNode is otherwise Nothing.
        Dim intDocID As Integer = CInt(RadTreeFolders.SelectedNode.Value.Substring(1))
        DeleteDoc(intDocID)
    End Sub
    Private Sub imgbtnRunDoc_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnRunDoc.Click
        ' CInt succeeds on "0", so this check catches a zero or negative ID and shows a message
        ' rather than trying to load it.
        Dim intDocID As Integer = CInt(RadTreeFolders.SelectedNode.Value.Substring(1))
        If intDocID > 0 Then
            LoadReport(intDocID)
        Else
            lblMessages.Text = "The Document ID could not be found"
        End If
    End Sub
    ''' <summary>
    ''' Does the same work as the image-button handler above. The two are kept as separate handlers
    ''' only because their event signatures differ.
    ''' </summary>
    Private Sub lnkbtnRunDoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkbtnRunDoc.Click
        Dim intDocID As Integer = CInt(RadTreeFolders.SelectedNode.Value.Substring(1))
        If intDocID > 0 Then
            LoadReport(intDocID)
        Else
            lblMessages.Text = "The Document ID could not be found"
        End If
    End Sub
    ''' <summary>
    ''' The favorite is inserted first and the list is then read back from the database. This way
    ''' the repeater shows the new row together with anything else stored for the user.
    ''' </summary>
    Private Sub imgbtnAddFavorite_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnAddFavorite.Click

        Dim intDocumentID As Integer = CInt(RadTreeFolders.SelectedNode.Value.Substring(1))
        FenreNix.DocumentFavorite.InsertDocumentFavorite(intDocumentID, _UserID)

        ' The repeater is rebound on every call, so its previous items are replaced rather than
        ' appended to.
        Dim lstDocFavorites As List(Of BLL.DocumentFavorite) = BLL.DocumentFavorite.GetDocumentFavoriteByUserID(_UserID)
        repeaterFavorites.DataSource = lstDocFavorites
        repeaterFavorites.DataBind()

    End Sub

    ''' <summary>
    ''' The image and link run commands both open the document with source "Favorites", which
    ''' LoadReport passes on to Crystal reports only. For DeleteFav, CommandArgument is the
    ''' favorite's own ID, not the document ID. The list is reloaded after the delete so the removed
    ''' row disappears.
    ''' </summary>
    Private Sub repeaterFavorites_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles repeaterFavorites.ItemCommand
        If e.CommandName = "RunFavImage" Or e.CommandName = "RunFavLink" Then
            'Run the document
            Dim intDocumentID As Integer = CInt(e.CommandArgument)
            LoadReport(intDocumentID, "Favorites")

        ElseIf e.CommandName = "DeleteFav" Then
            'Delete the Favorite
            FenreNix.DocumentFavorite.DeleteDocumentFavoriteByID(CInt(e.CommandArgument))
            Dim lstDocFavorites As List(Of BLL.DocumentFavorite) = BLL.DocumentFavorite.GetDocumentFavoriteByUserID(_UserID)
            repeaterFavorites.DataSource = lstDocFavorites
            repeaterFavorites.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Works the same as repeaterFavorites_ItemCommand, but after a delete it rebinds only the home
    ''' repeater. The other favorites repeater keeps its old items until it is bound again.
    ''' </summary>
    Private Sub repeaterFavoritesHome_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles repeaterFavoritesHome.ItemCommand
        If e.CommandName = "RunFavImage" Or e.CommandName = "RunFavLink" Then
            'Run the document
            Dim intDocumentID As Integer = CInt(e.CommandArgument)
            LoadReport(intDocumentID, "Favorites")

        ElseIf e.CommandName = "DeleteFav" Then
            'Delete the Favorite
            FenreNix.DocumentFavorite.DeleteDocumentFavoriteByID(CInt(e.CommandArgument))
            Dim lstDocFavorites As List(Of BLL.DocumentFavorite) = BLL.DocumentFavorite.GetDocumentFavoriteByUserID(_UserID)
            repeaterFavoritesHome.DataSource = lstDocFavorites
            repeaterFavoritesHome.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Closes report slot 1. Slots 1 to 5 live on tabs 2 to 6, each with its own viewer, session
    ''' key "reportN", hidden doc ID and "ReportExportedN" flag. The engine is disposed and removed
    ''' from session, and the viewer is detached only when a report is loaded. The tab is reset in
    ''' every case. Setting the hidden doc ID to "0" marks the slot as free. Exceptions are logged
    ''' and not rethrown.
    ''' </summary>
    Private Sub aspxbtnCloseReport1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles aspxbtnCloseReport1.Click
        Try
            If _crystalReport1 IsNot Nothing Then
                _crystalReport1.Close()
                _crystalReport1.Dispose()
                GC.Collect()
                ' If the session entry were left in place, a later request could pick up the
                ' disposed document from session.
                Session.Remove("report1")
                CrystalReportViewer1.ReportSource = Nothing
            End If

            ' reset tab and page
            ASPxPageControl1.TabPages.Item(2).Text = "Empty Report 1"
            ASPxPageControl1.TabPages.Item(2).ClientVisible = False
            ' The user is sent back to the first tab, since the tab just closed is now hidden.
            ASPxPageControl1.ActiveTabIndex = 0
            ' reset report ID
            hideDocID1.Value = "0"
            Session("ReportExported1") = "false"
        Catch ex As Exception
            RSCommon.CreateTraceLogEntry(ex, "Home.btnCloseReport1", "Error in btnCloseReport1_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Closes slot 2 on tab 3, following the same steps and the same order as slot 1.
    ''' </summary>
    Private Sub aspxbtnCloseReport2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles aspxbtnCloseReport2.Click
        Try
            If _crystalReport2 IsNot Nothing Then
                _crystalReport2.Close()
                _crystalReport2.Dispose()
                GC.Collect()
                Session.Remove("report2")
                CrystalReportViewer2.ReportSource = Nothing
            End If

            ' reset tab and page
            ASPxPageControl1.TabPages.Item(3).Text = "Empty Report 2"
            ASPxPageControl1.TabPages.Item(3).ClientVisible = False
            ASPxPageControl1.ActiveTabIndex = 0
            ' reset report ID
            hideDocID2.Value = "0"
            Session("ReportExported2") = "false"
        Catch ex As Exception
            RSCommon.CreateTraceLogEntry(ex, "Home.btnCloseReport2", "Error in btnCloseReport2_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Closes slot 3 on tab 4. Its hidden field is HideDocID3, with a different casing from slots 1
    ''' and 2.
    ''' </summary>
    Private Sub aspxbtnCloseReport3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles aspxbtnCloseReport3.Click
        Try
            If _crystalReport3 IsNot Nothing Then
                _crystalReport3.Close()
                _crystalReport3.Dispose()
                GC.Collect()
                Session.Remove("report3")
                CrystalReportViewer3.ReportSource = Nothing
            End If

            ' reset tab and page
            ASPxPageControl1.TabPages.Item(4).Text = "Empty Report 3"
            ASPxPageControl1.TabPages.Item(4).ClientVisible = False
            ASPxPageControl1.ActiveTabIndex = 0
            ' reset doc id
            HideDocID3.Value = "0"
            Session("ReportExported3") = "false"
        Catch ex As Exception
            RSCommon.CreateTraceLogEntry(ex, "Home.btnCloseReport3", "Error in btnCloseReport3_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Closes slot 4 on tab 5, following the same steps as the other slots.
    ''' </summary>
    Private Sub aspxbtnCloseReport4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles aspxbtnCloseReport4.Click
        Try
            If _crystalReport4 IsNot Nothing Then
                _crystalReport4.Close()
                _crystalReport4.Dispose()
                GC.Collect()
                Session.Remove("report4")
                CrystalReportViewer4.ReportSource = Nothing
            End If

            ' reset tab and page
            ASPxPageControl1.TabPages.Item(5).Text = "Empty Report 4"
            ASPxPageControl1.TabPages.Item(5).ClientVisible = False
            ASPxPageControl1.ActiveTabIndex = 0
            ' reset doc id
            HideDocID4.Value = "0"
            Session("ReportExported4") = "false"
        Catch ex As Exception
            RSCommon.CreateTraceLogEntry(ex, "Home.btnCloseReport4", "Error in btnCloseReport4_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Closes slot 5 on tab 6, the last tab index used by the report slots.
    ''' </summary>
    Private Sub aspxbtnCloseReport5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles aspxbtnCloseReport5.Click
        Try
            If _crystalReport5 IsNot Nothing Then
                _crystalReport5.Close()
                _crystalReport5.Dispose()
                GC.Collect()
                Session.Remove("report5")
                CrystalReportViewer5.ReportSource = Nothing
            End If

            ' reset tab and page
            ASPxPageControl1.TabPages.Item(6).Text = "Empty Report 5"
            ASPxPageControl1.TabPages.Item(6).ClientVisible = False
            ASPxPageControl1.ActiveTabIndex = 0
            ' reset doc id
            HideDocID5.Value = "0"
            Session("ReportExported5") = "false"
        Catch ex As Exception
            RSCommon.CreateTraceLogEntry(ex, "Home.btnCloseReport5", "Error in btnCloseReport5_Click")
        End Try
    End Sub

#End Region

#Region "Report Methods"
    ''' <summary>
    ''' Opens a document by its type. It returns False when DocID is 0 or a file-based document's
    ''' file is missing, and True otherwise. Crystal, Excel, Word and Dorveno documents are handed
    ''' to their loaders, and a BLL usage row is written after the Select. PowerPoint, Acrobat and
    ''' Hyperlink documents open in a new browser window through a registered script, record usage
    ''' through FenreNix and return early. A type that matches no case still records usage and
    ''' returns True.
    ''' </summary>
    Private Function LoadReport(ByVal DocID As Integer, Optional ByVal source As String = "RunDoc") As Boolean
        ' Only zero is rejected here. Negative IDs go on to the database lookup.
        If DocID = 0 Then
            If Utilities.IsTraceLogOn() Then
                Dim objLog As Common.Log = New Common.Log(_objUser.UserLogin, "", "")
                objLog.WriteComment("Home.aspx_LoadReport - The querystring parameter(DocID) was not passed to the page")
                objLog.Close()
            End If
            Return False        'Can't run a report
        Else
            If Utilities.IsTraceLogOn() Then
                Dim objLog As Common.Log = New Common.Log(_objUser.UserLogin, "", "")
                objLog.WriteComment("Home.aspx_LoadReport - Getting Report information from DB")
                objLog.Close()
            End If

            Dim oDoc As Document
            oDoc = BLL.Document.GetDocumentByID(DocID)
            Dim strRSReportPath As String = oDoc.FilePath
            Dim strFileName As String = oDoc.FileName
            Dim strFolderName As String = oDoc.Folder.FolderName
            Dim strViewerToUse As String = ""

            ' A document with an empty Viewer falls back to the global default viewer.
            If Not oDoc.Viewer = "" Then
                strViewerToUse = oDoc.Viewer
            Else
                strViewerToUse = RSCommon.GetDefaultViewer()
            End If

            If Utilities.IsTraceLogOn() Then
                Dim objLog As Common.Log = New Common.Log(_objUser.UserLogin, "", "")
                objLog.WriteComment("Home.aspx_LoadReport - Dorveno Document Information Retrieved")
                objLog.Close()
            End If

            'Does the File Exist?
            If oDoc.ReportType <> "Hyperlink" Then
                ' Hyperlink documents keep a URL in FileName rather than a file path, so only the
                ' other types are checked on disk. This log entry is written even when trace
                ' logging is off.
                If Not My.Computer.FileSystem.FileExists(strRSReportPath) Then
                    Dim objLog As Common.Log = New Common.Log(_objUser.UserLogin, "", "")
                    objLog.WriteComment("Home.aspx_LoadReport - The report file was not found at location " & strRSReportPath)
                    objLog.Close()

                    lblMessages.Text = "The report file was not found."
                    Return False 'Cannot find a file - so cannot run a report
                End If
            End If

            'Get the UserID - if the user has logged out of web role server then the RSUser session will be null
            Dim objUser As New BLL.User
            ' The user is read from session, not from _objUser. Redirect with True ends the
            ' response, so the code never reaches objUser.ID with the empty placeholder user.
            If Not Session.Item("RSUser") Is Nothing Then
                objUser = TryCast(Session.Item("RSUser"), BLL.User)
                If objUser Is Nothing Then
                    Response.Redirect("SignOn.aspx", True)
                End If
            Else
                Response.Redirect("SignOn.aspx", True)
            End If

            Dim intUserID As Integer = objUser.ID
            Dim strRunReportScript As String = ""

            ' The ReportType strings must match the stored values exactly, because Select Case
            ' compares them case-sensitively here.
            Select Case oDoc.ReportType
                Case "Crystal Report"
                    ' Only the Crystal loader receives the viewer choice, the source, the path,
                    ' the user and the folder name. The other loaders receive the ID alone.
                    LoadCrystalReport(DocID, strViewerToUse, source, strRSReportPath, objUser, strFolderName, oDoc.Title)
                Case "Excel"
                    LoadExcelDocument(DocID)
                Case "Word"
                    LoadWordDocument(DocID)
                Case "PowerPoint", "Acrobat"
                    'Insert the row into tblRepDocumentUsage
                    FenreNix.DocumentUsage.InsertDocumentUsage(DocID, intUserID, Now)
                    ' Builds a URL relative to the site, made of ReportFolders, the folder path
                    ' joined with "/", and the file name. For example, folder path "Sales/East"
                    ' and file "q.pdf" give "ReportFolders/Sales/East/q.pdf".
                    Dim strRelativeURLPath As String = String.Format("ReportFolders/{0}/{1}", DocumentFolder.GetFullFolderPath(oDoc.FolderID, False, "/"), oDoc.FileName)
                    ' JavaScriptStringEncode escapes quotes and backslashes, so the path stays
                    ' inside the single-quoted window.open argument.
                    strRunReportScript = "<script>window.open('" & System.Web.HttpUtility.JavaScriptStringEncode(strRelativeURLPath) & "','_blank');</script>"
                    ' The script is registered under a fixed key. A second registration with the
                    ' same key in the same request is not emitted again.
                    Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "openOfficeDoc", strRunReportScript)
                    ' The early return skips the BLL usage insert below, which would otherwise
                    ' record this open twice.
                    Return True
                Case "Hyperlink"
                    'Insert the row into tblRepDocumentUsage
                    FenreNix.DocumentUsage.InsertDocumentUsage(DocID, intUserID, Now)
                    ' For hyperlinks, FileName is the target URL and is opened as given.
                    strRunReportScript = "<script>window.open('" & System.Web.HttpUtility.JavaScriptStringEncode(oDoc.FileName) & "','_blank');</script>"
                    Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "openWebsite", strRunReportScript)
                    Return True
                Case "Dorveno Report"
                    LoadDorvenoReport(DocID)
                End Select
            ' Records usage for Crystal, Excel, Word and Dorveno documents, and for any unmatched
            ' type. This runs after the loader returns, whether or not that loader managed to show
            ' anything.
            BLL.DocumentUsage.InsertDocumentUsage(DocID, intUserID, Now)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds "rstmp", a random number from 1 to 99, an underscore and the current time down to
    ''' hundredths of a second, then adds the extension. For example, a roll of 37 gives "rstmp37_"
    ''' followed by the date with underscores, a space and HHmmssff, plus ".pdf". FileType values
    ''' other than RPT, PDF, Excel, CSV and Text get no extension.
    ''' </summary>
    Private Shared Function GetTempFileName(ByVal FileType As String) As String
        'Generates a random filename for temp files
        Dim myDateObj As DateTime = DateTime.Now
        ' The generator is seeded from the millisecond of the first DateTime.Now. The file name's
        ' timestamp comes from a second DateTime.Now call, so the two can differ slightly. Two
        ' calls in the same millisecond draw the same number.
        Dim myRand As Random = New Random(myDateObj.Millisecond)
        Dim strRand As String = myRand.Next(1, 100).ToString
        Dim strTempFileName As String = String.Format("rstmp{0}_{1:yyyy_MM_dd HHmmssff}", strRand, DateTime.Now)

        Select Case FileType
            Case "RPT"
                'Crystal Report
                strTempFileName = strTempFileName & ".rpt"
            Case "PDF"
                strTempFileName = strTempFileName & ".pdf"
            Case "Excel"
                strTempFileName = strTempFileName & ".xls"
            Case "CSV"
                strTempFileName = strTempFileName & ".csv"
            Case "Text"
                strTempFileName = strTempFileName & ".txt"
        End Select

        Return strTempFileName
    End Function

#Disable Warning BC40004
    ''' <summary>
    ''' Sets toolbar and behaviour options on one of the five report viewers. Global settings give
    ''' the defaults, and per-report options can override each one. A viewerNumber outside 1 to 5
    ''' matches no case and changes nothing. This must run for the matching slot, or that viewer
    ''' keeps whatever settings it had before.
    ''' </summary>
    Private Sub SetReportViewerOptions(intReportID As Integer, viewerNumber As Integer)
        ' Security being on means the button is hidden, so each flag holds "hide" rather than
        ' "show".
        Dim hidePrintToolbarButton As Boolean = RSCommon.IsGlobalPrintSecurityOn()
        Dim hideExportToolbarButton As Boolean = RSCommon.IsGlobalExportSecurityOn()
        ' Refresh and search defaults come from configuration, with "0" passed as the fallback
        ' value.
        Dim hideRefreshToolbarButton As Boolean = Utilities.GetDorvenoConfigBooleanValue("hideRefreshToolbarButton", "0")
        Dim hideSearchToolbarButton As Boolean = Utilities.GetDorvenoConfigBooleanValue("hideSearchToolbarButton", "0")
        ' Each per-report option is read by its description string. An empty result means there is
        ' no override.
        Dim exportOptionVal As String = DocumentOption.GetOptionValueByReportIDAndDescription(intReportID, "CRViewerExport")
        Dim printOptionVal As String = DocumentOption.GetOptionValueByReportIDAndDescription(intReportID, "CRViewerPrint")
        Dim refreshOptionVal As String = DocumentOption.GetOptionValueByReportIDAndDescription(intReportID, "CRViewerRefresh")
        Dim searchOptionVal As String = DocumentOption.GetOptionValueByReportIDAndDescription(intReportID, "CRViewerSearch")

        ' Only the exact lowercase strings "yes" and "no" override the global value. Any other
        ' value keeps the global default. For example, with print security on globally the print
        ' flag starts as hide, and a report option of "yes" turns it to show.
        If exportOptionVal <> String.Empty Then
            If exportOptionVal = "yes" Then
                hideExportToolbarButton = False
            ElseIf exportOptionVal = "no" Then
                hideExportToolbarButton = True
            End If
        End If
        If printOptionVal <> String.Empty Then
            If printOptionVal = "yes" Then
                hidePrintToolbarButton = False
            ElseIf printOptionVal = "no" Then
                hidePrintToolbarButton = True
            End If
        End If
        If refreshOptionVal <> String.Empty Then
            If refreshOptionVal = "yes" Then
                hideRefreshToolbarButton = False
            ElseIf refreshOptionVal = "no" Then
                hideRefreshToolbarButton = True
            End If
        End If
        If searchOptionVal <> String.Empty Then
            If searchOptionVal = "yes" Then
                hideSearchToolbarButton = False
            ElseIf searchOptionVal = "no" Then
                hideSearchToolbarButton = True
            End If
        End If

        ' Each case applies the four flags to its viewer's toolbar. The custom export and refresh
        ' buttons are disabled along with their toolbar counterparts, while print and search have
        ' no separate button.
        Select Case viewerNumber
            Case 1
                CrystalReportViewer1.HasExportButton = Not hideExportToolbarButton
                CrystalReportViewer1.HasPrintButton = Not hidePrintToolbarButton
                CrystalReportViewer1.HasRefreshButton = Not hideRefreshToolbarButton
                CrystalReportViewer1.HasSearchButton = Not hideSearchToolbarButton
                aspxbtnCustomExport1.Enabled = Not hideExportToolbarButton
                aspxbtnReportRefresh1.Enabled = Not hideRefreshToolbarButton
                ' When the global hyperlink setting is on, links inside the report open in a new
                ' window. Otherwise they replace the current page.
                If RSCommon.IsOpenHyperlinksOn() Then
                    CrystalReportViewer1.HyperlinkTarget = "_blank"
                Else
                    CrystalReportViewer1.HyperlinkTarget = "_self"
                End If
                ' The global print mode must be exactly "pdf" to select PDF printing. Any other
                ' value, including an empty one, selects ActiveX.
                If FenreNix.ReportViewerOptions.GetReportViewerGlobalPrintMode() = "pdf" Then
                    CrystalReportViewer1.PrintMode = CrystalDecisions.Web.PrintMode.Pdf
                Else
                    CrystalReportViewer1.PrintMode = CrystalDecisions.Web.PrintMode.ActiveX
                End If
            ' Applies the same settings as slot 1, for viewer 2 and its own export and refresh
            ' buttons.
            Case 2
                CrystalReportViewer2.HasExportButton = Not hideExportToolbarButton
                CrystalReportViewer2.HasPrintButton = Not hidePrintToolbarButton
                CrystalReportViewer2.HasRefreshButton = Not hideRefreshToolbarButton
                CrystalReportViewer2.HasSearchButton = Not hideSearchToolbarButton
                aspxbtnCustomExport2.Enabled = Not hideExportToolbarButton
                aspxbtnReportRefresh2.Enabled = Not hideRefreshToolbarButton
                If RSCommon.IsOpenHyperlinksOn() Then
                    CrystalReportViewer2.HyperlinkTarget = "_blank"
                Else
                    CrystalReportViewer2.HyperlinkTarget = "_self"
                End If

                If FenreNix.ReportViewerOptions.GetReportViewerGlobalPrintMode() = "pdf" Then
                    CrystalReportViewer2.PrintMode = CrystalDecisions.Web.PrintMode.Pdf
                Else
                    CrystalReportViewer2.PrintMode = CrystalDecisions.Web.PrintMode.ActiveX
                End If
            ' Applies the same settings as slot 1, for viewer 3.
            Case 3
                CrystalReportViewer3.HasExportButton = Not hideExportToolbarButton
                CrystalReportViewer3.HasPrintButton = Not hidePrintToolbarButton
                CrystalReportViewer3.HasRefreshButton = Not hideRefreshToolbarButton
                CrystalReportViewer3.HasSearchButton = Not hideSearchToolbarButton
                aspxbtnCustomExport3.Enabled = Not hideExportToolbarButton
                aspxbtnReportRefresh3.Enabled = Not hideRefreshToolbarButton
                If RSCommon.IsOpenHyperlinksOn() Then
                    CrystalReportViewer3.HyperlinkTarget = "_blank"
                Else
                    CrystalReportViewer3.HyperlinkTarget = "_self"
                End If

                If FenreNix.ReportViewerOptions.GetReportViewerGlobalPrintMode() = "pdf" Then
                    CrystalReportViewer3.PrintMode = CrystalDecisions.Web.PrintMode.Pdf
                Else
                    CrystalReportViewer3.PrintMode = CrystalDecisions.Web.PrintMode.ActiveX
                End If
            ' Applies the same settings as slot 1, for viewer 4.
            Case 4
                CrystalReportViewer4.HasExportButton = Not hideExportToolbarButton
                CrystalReportViewer4.HasPrintButton = Not hidePrintToolbarButton
                CrystalReportViewer4.HasRefreshButton = Not hideRefreshToolbarButton
                CrystalReportViewer4.HasSearchButton = Not hideSearchToolbarButton
                aspxbtnCustomExport4.Enabled = Not hideExportToolbarButton
                aspxbtnReportRefresh4.Enabled = Not hideRefreshToolbarButton
                If RSCommon.IsOpenHyperlinksOn() Then
                    CrystalReportViewer4.HyperlinkTarget = "_blank"
                Else
                    CrystalReportViewer4.HyperlinkTarget = "_self"
                End If

                If FenreNix.ReportViewerOptions.GetReportViewerGlobalPrintMode() = "pdf" Then
                    CrystalReportViewer4.PrintMode = CrystalDecisions.Web.PrintMode.Pdf
                Else
                    CrystalReportViewer4.PrintMode = CrystalDecisions.Web.PrintMode.ActiveX
                End If
            ' Applies the same settings as slot 1, for viewer 5. This is the highest slot number
            ' the Select handles.
            Case 5
                CrystalReportViewer5.HasExportButton = Not hideExportToolbarButton
                CrystalReportViewer5.HasPrintButton = Not hidePrintToolbarButton
                CrystalReportViewer5.HasRefreshButton = Not hideRefreshToolbarButton
                CrystalReportViewer5.HasSearchButton = Not hideSearchToolbarButton
                aspxbtnCustomExport5.Enabled = Not hideExportToolbarButton
                aspxbtnReportRefresh5.Enabled = Not hideRefreshToolbarButton
                If RSCommon.IsOpenHyperlinksOn() Then
                    CrystalReportViewer5.HyperlinkTarget = "_blank"
                Else
                    CrystalReportViewer5.HyperlinkTarget = "_self"
                End If

                If FenreNix.ReportViewerOptions.GetReportViewerGlobalPrintMode() = "pdf" Then
                    CrystalReportViewer5.PrintMode = CrystalDecisions.Web.PrintMode.Pdf
                Else
                    CrystalReportViewer5.PrintMode = CrystalDecisions.Web.PrintMode.ActiveX
                End If
        End Select
    End Sub
#Enable Warning BC40004

#End Region

End Class
