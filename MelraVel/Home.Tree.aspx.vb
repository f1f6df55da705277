Imports Dorveno
Imports FenreNix
Imports System.Data.SqlClient
Imports DevExpress.Web
Imports System.Web.Services
Imports Telerik.Web.UI
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class Home
	Inherits RSBasePage

	' ************************************************************************************************
	'''	<summary>
	'''	Shows the Node that is Selected
	'''	</summary>
	'''	<param name="objNode">Tree Node</param>
	' ************************************************************************************************
	Private Sub ShowSelectedNode(ByVal objNode As RadTreeNode)
		' The folder id is parsed from every node value before the category is checked, so each
		' node value, including the root's, needs a one-character prefix followed by digits, or
		' CInt throws; for example "F12" gives 12.
		Dim folderId As Integer
		Dim nodeText As String
		folderId = CInt(objNode.Value.Substring(1))
		nodeText = objNode.Text

		' Folder nodes pick their action links through a role cascade checked in order: super
		' user, then administrator, then publisher, then everyone else, so a user with several
		' role flags gets only the first matching branch.
		If objNode.Category = "Folder" Then
			lblFolderDescription.Text = objNode.ToolTip
			panelFolder.HeaderText = "Folder: " & nodeText
			folderHome.Attributes.Add("style", "display: block;")

			' Super users get edit, publish, delete and new-folder actions on every folder without
			' any per-folder permission lookup.
			If _objUser.IsSuperUser Then
				EditFolder.Attributes.Add("style", "display: block;")
				linkFolderEdit.NavigateUrl = "EditFolders.aspx?Mode=C&FolderID=" & folderId.ToString
				imgbtnFolderEdit.PostBackUrl = "EditFolders.aspx?Mode=C&FolderID=" & folderId.ToString
				imgbtnFolderPublish.PostBackUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderId.ToString
				linkFolderPublish.NavigateUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderId.ToString
				DeleteFolder.Attributes.Add("style", "display: block;")
				linkbtnFolderDelete.CommandArgument = folderId.ToString
				' The confirm dialog returning false cancels the postback, so the delete command
				' only fires after the user agrees.
				linkbtnFolderDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete this folder?');")
				imgbtnFolderDelete.CommandArgument = folderId.ToString
				imgbtnFolderDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete this folder?');")
				NewFolder.Attributes.Add("style", "display: block;")
			ElseIf _objUser.IsAdministrator Then
				' Administrators get the same action set as super users, but only for folders
				' where the per-folder admin check passes for their user id.
				If FenreNix.SecurityRole.CheckPermissionsForAdmin(_objUser.ID, folderId) Then
					EditFolder.Attributes.Add("style", "display: block;")
					linkFolderEdit.NavigateUrl = "EditFolders.aspx?Mode=C&FolderID=" & folderId.ToString
					imgbtnFolderEdit.PostBackUrl = "EditFolders.aspx?Mode=C&FolderID=" & folderId.ToString
					imgbtnFolderPublish.PostBackUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderId.ToString
					linkFolderPublish.NavigateUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderId.ToString
					DeleteFolder.Attributes.Add("style", "display: block;")
					linkbtnFolderDelete.CommandArgument = folderId.ToString
					linkbtnFolderDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete this folder?');")
					imgbtnFolderDelete.CommandArgument = folderId.ToString
					imgbtnFolderDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete this folder?');")
					NewFolder.Attributes.Add("style", "display: block;")
				Else
					' Without admin permission on this folder, the actions are hidden and their
					' targets are reset to "#" and "0", so no folder id from this node reaches a
					' hidden control.
					EditFolder.Attributes.Add("style", "display: none;")
					linkFolderEdit.NavigateUrl = "#"
					imgbtnFolderEdit.PostBackUrl = "#"
					imgbtnFolderPublish.PostBackUrl = "#"
					linkFolderPublish.NavigateUrl = "#"
					DeleteFolder.Attributes.Add("style", "display: none;")
					linkbtnFolderDelete.CommandArgument = "0"
					imgbtnFolderDelete.CommandArgument = "0"
					NewFolder.Attributes.Add("style", "display: none;")
				End If
			ElseIf _objUser.IsPublisher Then
				' Publishers never get edit or delete; they only get the publish links, and only
				' when publish permission exists for this folder.
				If FenreNix.SecurityRole.CheckPermissionsForPublish(_objUser.ID, folderId) Then
					imgbtnFolderPublish.PostBackUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderId.ToString
					linkFolderPublish.NavigateUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderId.ToString
				Else
					imgbtnFolderPublish.PostBackUrl = "#"
					linkFolderPublish.NavigateUrl = "#"
				End If
				EditFolder.Attributes.Add("style", "display: none;")
				linkFolderEdit.NavigateUrl = "#"
				imgbtnFolderEdit.PostBackUrl = "#"
				DeleteFolder.Attributes.Add("style", "display: none;")
				linkbtnFolderDelete.CommandArgument = "0"
				imgbtnFolderDelete.CommandArgument = "0"
				NewFolder.Attributes.Add("style", "display: none;")
			Else
				' Users with none of the three roles get every folder action hidden and every
				' target reset.
				EditFolder.Attributes.Add("style", "display: none;")
				linkFolderEdit.NavigateUrl = "#"
				imgbtnFolderEdit.PostBackUrl = "#"
				imgbtnFolderPublish.PostBackUrl = "#"
				linkFolderPublish.NavigateUrl = "#"
				DeleteFolder.Attributes.Add("style", "display: none;")
				linkbtnFolderDelete.CommandArgument = "0"
				imgbtnFolderDelete.CommandArgument = "0"
				NewFolder.Attributes.Add("style", "display: none;")
			End If

			' The publish panel is decided apart from the cascade above, so any non-super user
			' with publish permission on the folder sees it, whatever their role flags.
			If _objUser.IsSuperUser Then
				PublishDocument.Attributes.Add("style", "display: block;")
			Else
				If FenreNix.SecurityRole.CheckPermissionsForPublish(_objUser.ID, folderId) Then
					PublishDocument.Attributes.Add("style", "display: block;")
				Else
					PublishDocument.Attributes.Add("style", "display: none;")
				End If
			End If

			If _objUser.IsSuperUser Then
				ScheduleDocument.Attributes.Add("style", "display: block;")
			Else
				' The schedule panel follows the same pattern as publishing, but uses the
				' per-folder schedule permission.
				If FenreNix.SecurityRole.CheckPermissionsForSchedule(_objUser.ID, folderId) Then
					ScheduleDocument.Attributes.Add("style", "display: block;")
				Else
					ScheduleDocument.Attributes.Add("style", "display: none;")
				End If
			End If

			' Either the global minimize setting or the user's "MinimalHomePage" option set to
			' "yes" skips the document query. Because Or is used rather than OrElse, the user
			' option is looked up even when the global setting is already true.
			If RSCommon.UseMinimizeHomePageData() = True _
			   Or UserOption.GetOptionValueByUserIDAndDescription(_UserID, "MinimalHomePage") = "yes" Then
				repeaterFolderDocuments.Visible = False
			Else
				Dim ds As PublishedReportsDataSet
				' The folder id and user id go to the data set constructor, and its view is bound
				' to the folder's document list.
				ds = New PublishedReportsDataSet(folderId, _UserID)
				repeaterFolderDocuments.DataSource = ds.ReportDataView
				repeaterFolderDocuments.DataBind()

				repeaterFolderDocuments.Visible = True
			End If

			'hide all bottom pane panels
			dorvenoHome.Attributes.Add("style", "display: none;")
			' Only the folder panel stays visible; every other bottom-pane panel is hidden so the
			' pane shows one context at a time.
			myDocuments.Attributes.Add("style", "display: none;")
			documentMaintenance.Attributes.Add("style", "display: none;")
			documentActions.Attributes.Add("style", "display: none;")
			documentSchedules.Attributes.Add("style", "display: none")
			documentMetrics.Attributes.Add("style", "display: none;")
			documentSearch.Attributes.Add("style", "display: none;")

			' Leaving here keeps the document and root checks below from running for a folder
			' node.
			Exit Sub

		End If


		If objNode.Category = "Document" Then
			Dim parentFolderId As Integer
			Dim reportId As Integer
			Dim dt As DataTable
			' A document's folder is taken from its parent tree node, so document nodes must sit
			' directly under a folder node whose value carries a numeric id.
			parentFolderId = CInt(objNode.ParentNode.Value.Substring(1))
			reportId = CInt(objNode.Value.Substring(1))

			Dim ds As PublishedReportsDataSet
			' The "document" argument makes the data set fetch the record for this single report
			' id rather than a folder's contents.
			ds = New PublishedReportsDataSet(reportId, _UserID, "document")
			dt = ds.ReportsByFolder.Tables(0)

			' These defaults are what the labels show if the query returns no rows; in that case
			' the run buttons keep whatever state they already had.
			Dim description As String = ""
			Dim author As String = ""
			Dim authorcontact As String = ""
			Dim filename As String = ""
			Dim doctype As String = ""
			Dim viewer As String = ""
			Dim lastModified As String = ""
			Dim active As Boolean = True

			' Each row overwrites the same variables and controls, so if several rows come back,
			' the last one decides what is shown.
			For Each dr As DataRow In dt.Rows
				description = dr("Description").ToString
				author = dr("Author").ToString
				authorcontact = dr("AuthorContact").ToString
				filename = dr("FileName").ToString
				doctype = dr("DocumentType").ToString
				viewer = dr("Viewer").ToString

				lastModified = dr("RecordLastModified").ToString
				active = CBool(dr("Active"))

				If doctype = "Crystal Report" Then
					' For Crystal reports, a DisableLiveData flag is checked before the Active
					' flag; either one disables both run buttons and hides the image button
					' without setting a command argument.
					If CBool(dr("DisableLiveData")) Then

						'document is disabled
						imgbtnRunDoc.Enabled = False
						lnkbtnRunDoc.Text = "Report is disabled"
						lnkbtnRunDoc.Enabled = False

						imgbtnRunDoc.Attributes.Add("style", "display: none;")
					ElseIf Not CBool(dr("Active")) Then
						'document is inactive
						imgbtnRunDoc.Enabled = False
						lnkbtnRunDoc.Text = "Report is disabled"
						lnkbtnRunDoc.Enabled = False

						imgbtnRunDoc.Attributes.Add("style", "display: none;")
					Else
						imgbtnRunDoc.CommandArgument = reportId.ToString
						imgbtnRunDoc.Enabled = True
						lnkbtnRunDoc.CommandArgument = reportId.ToString
						lnkbtnRunDoc.Text = "Run Report"
						lnkbtnRunDoc.Enabled = True

						' When the report can run, the runDoc and runDocImg elements are hidden in
						' favour of the image button, which carries the report id as its command
						' argument.
						runDoc.Attributes.Add("style", "display: none;")
						runDocImg.Attributes.Add("style", "display: none;")
						imgbtnRunDoc.Attributes.Add("style", "display: inline;")
					End If
					' The link button stays visible in all three Crystal cases, so a disabled
					' report still shows its "Report is disabled" text.
					lnkbtnRunDoc.Attributes.Add("style", "display: inline;")

					' The report's "HomePageViewer" option locks the viewer dropdown only when it
					' is exactly "no"; an empty value or any other value leaves the dropdown
					' enabled.
					Dim strViewer As String = DocumentOption.GetOptionValueByReportIDAndDescription(reportId, "HomePageViewer")
					If strViewer <> String.Empty Then
						If strViewer = "no" Then
							ddlViewer.Enabled = False
						Else
							ddlViewer.Enabled = True
						End If
					Else
						ddlViewer.Enabled = True
						'same as yes
					End If
					crViewerOptions.Attributes.Add("style", "display: inline;")


				ElseIf doctype = "Hyperlink" Then
					' Hyperlinks and all other document types get runnable buttons with their own
					' caption, and the Crystal viewer options are hidden for them.
					imgbtnRunDoc.CommandArgument = reportId.ToString
					imgbtnRunDoc.Enabled = True
					lnkbtnRunDoc.CommandArgument = reportId.ToString
					lnkbtnRunDoc.Text = "Open Hyperlink"
					lnkbtnRunDoc.Enabled = True

					runDoc.Attributes.Add("style", "display: none;")
					runDocImg.Attributes.Add("style", "display: none;")
					imgbtnRunDoc.Attributes.Add("style", "display: inline;")
					crViewerOptions.Attributes.Add("style", "display: none;")
				Else
					imgbtnRunDoc.CommandArgument = reportId.ToString
					imgbtnRunDoc.Enabled = True
					lnkbtnRunDoc.CommandArgument = reportId.ToString
					lnkbtnRunDoc.Text = "Run Document"
					lnkbtnRunDoc.Enabled = True

					runDoc.Attributes.Add("style", "display: none;")
					runDocImg.Attributes.Add("style", "display: none;")
					imgbtnRunDoc.Attributes.Add("style", "display: inline;")
					crViewerOptions.Attributes.Add("style", "display: none;")
				End If


				' The publish action adds a new document to the parent folder, so it is built from
				' the folder id rather than the report id.
				imgbtnDocMaintPublish.PostBackUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & parentFolderId.ToString
				linkDocumentPublish.NavigateUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & parentFolderId.ToString

				' The edit target comes ready-made from the row's EditHref column rather than
				' being built here.
				linkEdit.NavigateUrl = dr("EditHref").ToString
				imgbtnEdit.PostBackUrl = dr("EditHref").ToString


				' Only the "Dorveno Report" type gets the designer link, which passes the report
				' id as DocID.
				If doctype = "Dorveno Report" Then
					linkDesign.NavigateUrl = String.Format("ReportDesigner.aspx?DocID={0}", reportId)
					imgbtnDesign.PostBackUrl = String.Format("ReportDesigner.aspx?DocID={0}", reportId)
					linkDesign.Attributes.Add("style", "display: inline;")
					imgbtnDesign.Attributes.Add("style", "display: inline;")
				Else
					linkDesign.Attributes.Add("style", "display: none;")
					imgbtnDesign.Attributes.Add("style", "display: none;")
				End If


				' The move URL takes the folder from the row's FolderID column, while the file
				' name is URL-encoded so spaces or ampersands cannot break the query string.
				linkMove.NavigateUrl = String.Format("MoveDocument.aspx?DocID={0}&FolderID={1}&DocName={2}", reportId, dr("FolderID"), Server.UrlEncode(filename))
				imgbtnMove.PostBackUrl = String.Format("MoveDocument.aspx?DocID={0}&FolderID={1}&DocName={2}", reportId, dr("FolderID"), Server.UrlEncode(filename))

				' Only the link button gets the report id as its command argument here; the image
				' delete button receives just the confirm handler.
				linkbtnDeleteDoc.CommandArgument = reportId.ToString
				linkbtnDeleteDoc.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete this document?');")

				imgbtnDeleteDoc.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete this document?');")
			Next


			' Text values are HTML-encoded before going into the label's markup; the Boolean
			' active value is concatenated directly, so it renders as "True" or "False".
			lblDescription.Text = "<b>Name:</b> " & Server.HtmlEncode(objNode.Text) &
			 "<br /><br /><b>Description:</b> " & Server.HtmlEncode(description) &
			 "<br /><br /><b>File Name:</b> " & Server.HtmlEncode(filename) &
			 "<br /><br /><b>Author:</b> " & Server.HtmlEncode(author) &
			 "<br /><br /><b>Author Contact:</b> " & Server.HtmlEncode(authorcontact) &
			 "<br /><br /><b>Active:</b> " & active

			If doctype = "Crystal Report" Then
				' A blank viewer falls back to the site default. "CRWebViewer" selects dropdown
				' index 0 and "PDF" selects index 1; any other value is labelled Web Viewer but
				' leaves the dropdown selection unchanged.
				If viewer.Trim.Length = 0 Then
					viewer = RSCommon.GetDefaultViewer()
				End If

				Select Case viewer
					Case Is = "CRWebViewer"    'This shows the output being passed into the Crystal Web Viewer
						lblDescription.Text = lblDescription.Text + "<br /><br /><b>Report Viewer:</b> Web Viewer"
						ddlViewer.SelectedIndex = 0
					Case Is = "PDF"                'This shows the output being passed into the PDF Viewer
						lblDescription.Text = lblDescription.Text + "<br /><br /><b>Report Viewer:</b> PDF"
						ddlViewer.SelectedIndex = 1
					Case Else
						lblDescription.Text = lblDescription.Text + "<br /><br /><b>Report Viewer:</b> Web Viewer"
				End Select
			End If

			lblDescription.Text += "<br /><br /><b>Record Last Modified by:</b> " + Server.HtmlEncode(lastModified)

			' Hyperlinks never show schedules. Other types show them only when the minimal home
			' page is off and the user has at least one of the four roles.
			If doctype = "Hyperlink" Then
				'
				'hide schedule info for hyperlinks
				'
				documentSchedules.Attributes.Add("style", "display: none;")

			Else


				If RSCommon.UseMinimizeHomePageData() = True _
				   Or UserOption.GetOptionValueByUserIDAndDescription(_UserID, "MinimalHomePage") = "yes" Then
					documentSchedules.Attributes.Add("style", "display: none;")
				Else
					If _objUser.IsAdministrator = False _
					   AndAlso _objUser.IsPublisher = False _
					   AndAlso _objUser.IsScheduler = False _
					   AndAlso _objUser.IsSuperUser = False Then
						' plain users don't get the scheduling stuff
						documentSchedules.Attributes.Add("style", "display: none;")
					Else
						Dim scheduleDs As ScheduledDocumentsDataSet
						Dim scheduleTable As DataTable
						Dim scheduleRow As DataRow

						' Schedules are fetched by report id, and each row's HTML is built into
						' lblSchedule, which is cleared first so the text from a previous document
						' does not accumulate.
						scheduleDs = New ScheduledDocumentsDataSet(reportId)
						scheduleTable = scheduleDs.ScheduledDataset.Tables(0)
						lblSchedule.Text = ""

						If scheduleTable.Rows.Count = 0 Then
							lblSchedule.Text = "There are no scheduled jobs for this report<br /><br />"
						End If

						For Each scheduleRow In scheduleTable.Rows
							Dim resultsText As String = ""
							' The description is HTML-encoded, while the CurrentInstance columns
							' are appended as markup that already comes from the data set.
							resultsText += "<b>Name:</b> " & Server.HtmlEncode(scheduleRow("Description").ToString) & "<br />"
							resultsText += scheduleRow("CurrentInstanceHrefImage").ToString
							resultsText += scheduleRow("CurrentInstanceHref").ToString
							resultsText += "<br />"

							' A history link is added only when the row has a non-empty
							' HistoryHref.
							If scheduleRow("HistoryHref").ToString.Length > 0 Then
								resultsText += "<a class='scheduleHistoryButton' href='" & scheduleRow("HistoryHref").ToString & "'><img src='Images/History.gif' border='0'></a>"
								resultsText += "<a href=""" & scheduleRow("HistoryHref").ToString & """>History</a><br /><br />"
							End If

							' Super users can edit every schedule. Administrators and schedulers
							' can edit one only when they hold schedule permission on the
							' document's parent folder, and nobody else gets an edit link.
							If _objUser.IsSuperUser = True Then
								resultsText += "<a class='scheduleEditButton' href=""" & scheduleRow("EditHref").ToString & """><img src='Images/Edit.gif' border='0'></a>"
								resultsText += "<a href=""" & scheduleRow("EditHref").ToString & """>Edit Schedule</a><br /><br />"
							Else
								If (_objUser.IsAdministrator Or _objUser.IsScheduler) _
									AndAlso FenreNix.SecurityRole.CheckPermissionsForSchedule(_objUser.ID, parentFolderId) = True Then
									resultsText += "<a class='scheduleEditButton' href=""" & scheduleRow("EditHref").ToString & """><img src='Images/Edit.gif' border='0'></a>"
									resultsText += "<a href=""" & scheduleRow("EditHref").ToString & """>Edit Schedule</a><br /><br />"
								End If
							End If

							lblSchedule.Text += resultsText
						Next

						' The schedule panel is revealed only after the label has been fully built
						' for this document.
						documentSchedules.Attributes.Add("style", "display: block;")
					End If
				End If

			End If

			' bottom pane tray docs

			If _objUser.IsSuperUser Then
				' The new-schedule link passes the full node value, such as "D42", rather than the
				' bare report id. It follows the same role and parent-folder permission rules as
				' schedule editing.
				linkDocumentSchedule.NavigateUrl = "EditSchedule.aspx?Mode=A&nodeValue=" & objNode.Value
				linkDocumentSchedule.Attributes.Add("style", "display: inline;")
				imgbtnDocumentSchedule.PostBackUrl = "EditSchedule.aspx?Mode=A&nodeValue=" & objNode.Value
				imgbtnDocumentSchedule.Attributes.Add("style", "display: inline;")
			Else
				If _objUser.IsAdministrator Or _objUser.IsScheduler Then
					If FenreNix.SecurityRole.CheckPermissionsForSchedule(_objUser.ID, parentFolderId) Then
						linkDocumentSchedule.NavigateUrl = "EditSchedule.aspx?Mode=A&nodeValue=" & objNode.Value
						linkDocumentSchedule.Attributes.Add("style", "display: inline;")
						imgbtnDocumentSchedule.PostBackUrl = "EditSchedule.aspx?Mode=A&nodeValue=" & objNode.Value
						imgbtnDocumentSchedule.Attributes.Add("style", "display: inline;")
					Else
						linkDocumentSchedule.NavigateUrl = "#"
						linkDocumentSchedule.Attributes.Add("style", "display: none;")
						' A hidden image button gets an empty PostBackUrl, while the hidden link
						' gets "#".
						imgbtnDocumentSchedule.PostBackUrl = ""
						imgbtnDocumentSchedule.Attributes.Add("style", "display: none;")
					End If
				Else
					linkDocumentSchedule.NavigateUrl = "#"
					linkDocumentSchedule.Attributes.Add("style", "display: none;")
					imgbtnDocumentSchedule.PostBackUrl = ""
					imgbtnDocumentSchedule.Attributes.Add("style", "display: none;")
				End If
			End If

			' Document maintenance is shown to super users, or to anyone holding publish
			' permission on the parent folder.
			If _objUser.IsSuperUser Then
				documentMaintenance.Attributes.Add("style", "display: block;")
			Else
				If FenreNix.SecurityRole.CheckPermissionsForPublish(_objUser.ID, parentFolderId) Then
					documentMaintenance.Attributes.Add("style", "display: block;")
				Else
					documentMaintenance.Attributes.Add("style", "display: none;")
				End If
			End If

			'hide all bottom pane panels
			dorvenoHome.Attributes.Add("style", "display: none;")
			' For a document, the action and metrics panels are shown and every folder, home and
			' search panel is hidden.
			myDocuments.Attributes.Add("style", "display: none;")
			folderHome.Attributes.Add("style", "display: none;")

			'show document panels
			documentActions.Attributes.Add("style", "display: block;")
			documentMetrics.Attributes.Add("style", "display: block;")
			documentSearch.Attributes.Add("style", "display: none;")

			Exit Sub
		End If


		' For the root node, the folder id parsed at the top feeds the root edit and publish
		' links.
		If objNode.Category = "Dorveno" Then
			'this is the Dorveno home node
			panelHome.HeaderText = RSCommon.GetDorvenoHomeTitle()
			lblHomeMessage.Text = RSCommon.GetDorvenoHomeMessage()

			dorvenoHome.Attributes.Add("style", "display: block;")

			' The same minimal-home-page test used for folders decides whether the user's document
			' list panel appears under the home message.
			If RSCommon.UseMinimizeHomePageData() = True _
			   Or UserOption.GetOptionValueByUserIDAndDescription(_UserID, "MinimalHomePage") = "yes" Then
				myDocuments.Attributes.Add("style", "display: none;")
			Else

				myDocuments.Attributes.Add("style", "display: block;")

			End If

			'HIDE all Buttons
			folderHome.Attributes.Add("style", "display: none;")
			documentActions.Attributes.Add("style", "display: none;")
			documentMaintenance.Attributes.Add("style", "display: none;")
			documentSchedules.Attributes.Add("style", "display: none;")
			documentMetrics.Attributes.Add("style", "display: none;")
			documentSearch.Attributes.Add("style", "display: none;")

			'hide appropriate Dorveno Menu sections
			If _objUser.IsSuperUser Or _objUser.IsAdministrator Then
				' Super users and administrators can edit the root and create folders with no
				' per-folder check here. Publishers can only publish, and everyone else gets "#"
				' targets.
				EditRootFolder.Attributes.Add("style", "display: block;")
				RSNewFolder.Attributes.Add("style", "display: block;")
				linkRootFolderEdit.NavigateUrl = "EditFolders.aspx?Mode=C&FolderID=" & folderId.ToString
				imgbtnRootFolderEdit.PostBackUrl = "EditFolders.aspx?Mode=C&FolderID=" & folderId.ToString
				imgbtnPublish.PostBackUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderId.ToString
				linkPublish.NavigateUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderId.ToString
			ElseIf _objUser.IsPublisher Then
				EditRootFolder.Attributes.Add("style", "display: none;")
				RSNewFolder.Attributes.Add("style", "display: none;")
				linkRootFolderEdit.NavigateUrl = "#"

				imgbtnRootFolderEdit.PostBackUrl = "#"
				imgbtnPublish.PostBackUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderId.ToString
				linkPublish.NavigateUrl = "EditPublishedReport.aspx?Mode=A&folderNode=F" & folderId.ToString
			Else
				EditRootFolder.Attributes.Add("style", "display: none;")
				RSNewFolder.Attributes.Add("style", "display: none;")
				linkRootFolderEdit.NavigateUrl = "#"

				imgbtnRootFolderEdit.PostBackUrl = "#"
				imgbtnPublish.PostBackUrl = "#"
				linkPublish.NavigateUrl = "#"
			End If

			' The new-document and new-schedule menu items depend only on role flags, not on
			' folder permissions.
			If _objUser.IsSuperUser Or _objUser.IsAdministrator Or _objUser.IsPublisher Then

				RSNewDocument.Attributes.Add("style", "display: block;")
			Else
				RSNewDocument.Attributes.Add("style", "display: none;")
			End If

			If _objUser.IsSuperUser Or _objUser.IsAdministrator Or _objUser.IsScheduler Then

				RSNewSchedule.Attributes.Add("style", "display: block;")
			Else
				RSNewSchedule.Attributes.Add("style", "display: none;")
			End If
		End If
	End Sub


	' ************************************************************************************************
	'''	<summary>
	'''	Loads Nodes When Expanded
	'''	</summary>
	'''	<param name="objNode">Tree Node</param>
	' ************************************************************************************************
	Private Sub LoadTreeNode(ByVal objNode As RadTreeNode)
		' populate node with items if folder
		If objNode.Category = "Document" _
		   Or objNode.Category = "Dorveno" Then
			' Document and root nodes have no children to load, so only other categories are
			' populated from the database.
			Exit Sub
		End If

		Dim folderId As Integer
		folderId = CInt(objNode.Value.Substring(1))

		' The node's numeric id and the current user are handed to the shared loader, which fills
		' this node's children.
		TreeFunctions.LoadDocumentNodes(objNode, folderId, _UserID, False)


	End Sub

	''' <summary>
	''' Context menu actions are chosen by the menu item's Value. Node values are parsed by dropping
	''' their one-letter prefix, just as in the selection code.
	''' </summary>
	Protected Sub RadTreeFolders_ContextMenuItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadTreeViewContextMenuEventArgs) Handles RadTreeFolders.ContextMenuItemClick
		Dim itemText As String
		itemText = e.MenuItem.Value

		Select Case itemText

			'choose appropriate action for each menu item
			Case "New Folder"
				' Redirecting with endResponse True ends the request at this point, so the Exit
				' Select after each redirect is never reached.
				Response.Redirect("EditFolders.aspx?Mode=A", True)
				Exit Select

			Case "Edit Folder"
				Dim folderId As Integer
				folderId = CType(e.Node.Value.Substring(1), Integer)
				Response.Redirect("EditFolders.aspx?Mode=C&FolderID=" & folderId.ToString, True)
				Exit Select

			Case "Delete Folder"
				Dim folderId As Integer
				Dim myReturn As Integer
				Dim derelict As RadTreeNode
				Dim neighbor As RadTreeNode

				folderId = CInt(e.Node.Value.Substring(1))
				' The server repeats the role and admin-permission check before deleting; if it
				' fails, the menu click does nothing and shows no message.
				If Not (_objUser.IsSuperUser OrElse (_objUser.IsAdministrator AndAlso FenreNix.SecurityRole.CheckPermissionsForAdmin(_objUser.ID, folderId))) Then
					Exit Select
				End If
				' Only return codes 1, 0 and 99 are handled; any other value leaves the tree
				' unchanged and shows no message.
				myReturn = FenreNix.DocumentFolder.DeleteFromDB(folderId, True)

				' handle various return codes
				Select Case myReturn
					Case 1
						'if successful, remove node from the tree
						derelict = RadTreeFolders.FindNodeByValue("F" & folderId)
						If derelict IsNot Nothing Then
							neighbor = derelict.Prev
							If neighbor Is Nothing Then
								neighbor = derelict.ParentNode
							End If
							derelict.Remove()
							If neighbor IsNot Nothing Then
								neighbor.Selected = True
								ShowSelectedNode(neighbor)
							End If
						End If
					Case 0
						lblMessages.Text = "There was an error deleting the folder"
					Case 99
						lblMessages.Text = "The System Shared Folder Cannot be Deleted"
				End Select

				Exit Select

			Case "Delete Document"
				Dim documentId As Integer
				documentId = CType(e.Node.Value.Substring(1), Integer)
				DeleteDoc(documentId)
				Exit Select

			Case "Run Document"
				Dim docid As Integer
				docid = CInt(e.Node.Value.Substring(1))
				' Running from the context menu passes "RightClick" as the origin, while the
				' search repeater passes "Search".
				LoadReport(docid, "RightClick")
				Exit Select

			Case "Edit Document"
				Dim reportId As Integer
				reportId = CType(e.Node.Value.Substring(1), Integer)
				' The edit URL carries the report id twice: once as ReportId and once inside the
				' document node value "D" plus the id.
				Response.Redirect("EditPublishedReport.aspx?Mode=C&ReportId=" & reportId & "&nodeValue=D" & reportId, True)

				Exit Select

			Case "New Schedule"
				Response.Redirect("EditSchedule.aspx?Mode=A", True)
				Exit Select

			Case "Move Document"
				Dim documentId As Integer
				documentId = CType(e.Node.Value.Substring(1), Integer)
				Dim parentFolderId As Integer
				Dim documentName As String
				' Unlike the panel's move link, this one takes the folder id from the tree parent
				' and looks up the file name by document id.
				parentFolderId = CInt(e.Node.ParentNode.Value.Substring(1))
				documentName = FenreNix.Document.GetDocumentByID(documentId).FileName

				Response.Redirect("MoveDocument.aspx?DocID=" & documentId.ToString & "&FolderID=" & parentFolderId.ToString & "&DocName=" + Server.UrlEncode(documentName), True)
				Exit Select

			Case "New Document"
				Dim folderNodeValue As String = ""

				' A new document goes into the clicked folder, or into a document's parent folder;
				' any other node prefix leaves folderNode empty.
				If e.Node.Value.StartsWith("F") Then
					folderNodeValue = e.Node.Value
				ElseIf e.Node.Value.StartsWith("D") Then
					folderNodeValue = e.Node.ParentNode.Value

				End If
				Response.Redirect("EditPublishedReport.aspx?Mode=A&folderNode=" & folderNodeValue, True)
				Exit Select

		End Select 'itemText

	End Sub


	' ************************************************************************************************
	'''	<summary>
	'''	Calls Method to Populate the Node
	'''	</summary>
	'''	<param name="o">Object</param>
	'''	<param name="e">Argument</param>
	' ************************************************************************************************
	Private Sub RadTreeFolders_NodeExpand(ByVal o As Object, ByVal e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles RadTreeFolders.NodeExpand
		' handles both click and expand, but GUI should only expand on click on the plus/minus sign
		LoadTreeNode(e.Node)

	End Sub


	' ************************************************************************************************
	'''	<summary>
	'''	Calls Method to Populate the Node and shows the Selected Node
	'''	</summary>
	'''	<param name="o">Object</param>
	'''	<param name="e">Argument</param>
	' ************************************************************************************************
	Private Sub RadTreeFolders_NodeClick(ByVal o As Object, ByVal e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles RadTreeFolders.NodeClick
		' handles both click and expand, but GUI should only expand on click on the plus/minus sign
		Dim node As RadTreeNode

		' Children are loaded before the node is expanded and shown, so a clicked folder opens
		' with its documents already in place.
		node = e.Node
		LoadTreeNode(node)

		node.Expanded = True

		ShowSelectedNode(node)

	End Sub

	' ************************************************************************************************
	'''	<summary>
	'''	Repopulates the Data Repeater to display results from the Search
	'''	</summary>
	' ************************************************************************************************
	Protected Sub aspxbtnSearch_Click() Handles aspxbtnSearch.Click
		'hide all bottom pane panels
		dorvenoHome.Attributes.Add("style", "display: none;")
		myDocuments.Attributes.Add("style", "display: none;")
		folderHome.Attributes.Add("style", "display: none;")
		documentMaintenance.Attributes.Add("style", "display: none;")
		documentActions.Attributes.Add("style", "display: none;")
		documentSchedules.Attributes.Add("style", "display: none")
		documentMetrics.Attributes.Add("style", "display: none;")
		documentSearch.Attributes.Add("style", "display: block;")

		Dim ds As PublishedReportsDataSet
		' The trimmed search text goes to the string-argument constructor, and its view is bound
		' to the search repeater.
		ds = New PublishedReportsDataSet(aspxtxtSearch.Text.Trim, _UserID)
		repeaterSearch.DataSource = ds.ReportDataView
		repeaterSearch.DataBind()
	End Sub

	' ************************************************************************************************
	'''	<summary>
	'''	Loads the Selected Repeater Report
	'''	</summary>
	'''	<param name="source">Object sent from Originating Method</param>
	'''	<param name="e">Argument sent from Originating Method</param>
	' ************************************************************************************************
	Private Sub repeaterSearch_ItemCommand(ByVal source As [Object], ByVal e As RepeaterCommandEventArgs) Handles repeaterSearch.ItemCommand
		' Both the image and the link command in a search row run the report whose id is stored in
		' the row's command argument.
		If e.CommandName = "RunSearchImage" Or e.CommandName = "RunSearchLink" Then
			Dim reportId As Integer
			reportId = CInt(e.CommandArgument)
			LoadReport(reportId, "Search")
		End If
	End Sub

End Class
