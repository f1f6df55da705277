Imports System.IO
Imports System.Security.Cryptography
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FenreNix
Imports Dorveno.CR
Imports Dorveno.RSCommon
Imports Telerik.Web.UI
Imports MelraVel.DorvenoWeb
Imports DevExpress.Web
Imports System.Web.UI.HtmlControls
Imports Microsoft.Win32


Public Class EditPublishedReport
    Inherits Page

#Region " Private Page Code "

    ''' <summary>
    ''' Positions of the tabs in ASPxPageControl1. Each member is used as an index into TabPages and
    ''' ActiveTabIndex, so the order must match the tab order declared on the page. Page_Load also
    ''' accepts a raw number from the Tab querystring that maps onto these same positions.
    ''' </summary>
    Private Enum TabNames
        [Description] = 0
        [Folder] = 1
        [SendTo] = 2
        [WebViewer] = 3
        [DynamicParameters] = 4
        [DataConnection] = 5
        [RSExpress] = 6
        [Usage] = 7
    End Enum

#End Region

#Region " Control Declerations "

    Protected WithEvents lblDocName As Label

    Protected WithEvents lblValidationSummaryTop As Label
    Protected WithEvents ASPxPageControl1 As ASPxPageControl

    Protected WithEvents lblDocumentID As Label
    Protected WithEvents ddlDocumentType As DropDownList
    Protected WithEvents txtTitle As TextBox
    Protected WithEvents ctlTitleValidator As RequiredFieldValidator
    Protected WithEvents txtDescription As TextBox
    Protected WithEvents ctlDescriptionValidator As RequiredFieldValidator
    Protected WithEvents rowDefaultViewer As HtmlControls.HtmlTableRow
    Protected WithEvents optViewerCR As RadioButton
    Protected WithEvents optViewerPDF As RadioButton
    Protected WithEvents chkActive As CheckBox
    Protected WithEvents txtAuthor As TextBox
    Protected WithEvents ctlAuthorValidator As RequiredFieldValidator
    Protected WithEvents txtAuthorContact As TextBox
    Protected WithEvents ctlAuthorContactValidator As RequiredFieldValidator
    Protected WithEvents lblModified As Label

    Protected WithEvents RadTreeFolders As RadTreeView
    Protected WithEvents rowCurrentFolder As HtmlControls.HtmlTableRow
    ''' <summary>
    ''' Holds the stored file path of the document being edited. ValidateHasReportFile treats a
    ''' non-empty value as an existing file, so an edit does not need a new upload.
    ''' </summary>
    Protected WithEvents txtFile As TextBox
    Protected WithEvents cellSubmitFile As HtmlControls.HtmlTableCell
    Protected WithEvents txtHyperlinkAddress As TextBox
    Protected WithEvents txtUploadedReport As HtmlControls.HtmlInputFile
    Protected WithEvents ctlConfirmFileReplace As HtmlControls.HtmlInputHidden
    Protected WithEvents ctlValidateUploadedReport As CustomValidator
    Protected WithEvents ctlValidateFileType As CustomValidator
    Protected WithEvents ctlDuplicateFile As CustomValidator
    Protected WithEvents ctlFolderSelected As CustomValidator

    Protected WithEvents ContentControl1 As ContentControl
    Protected WithEvents chkSendToFile As CheckBox
    Protected WithEvents ddlSendToFileOutputType As DropDownList
    Protected WithEvents ddlSendToFileLocation As DropDownList
    Protected WithEvents txtSendToFileLocation As TextBox
    Protected WithEvents txtSendToFileName As TextBox
    Protected WithEvents radioFileNameOverwrite As ASPxRadioButton
    Protected WithEvents radioFileNameAppend As ASPxRadioButton
    Protected WithEvents chkSendToEmail As CheckBox
    Protected WithEvents ddlSendToEmailOutputType As DropDownList
    Protected WithEvents txtMailFrom As TextBox
    Protected WithEvents txtSendToEmail As TextBox
    Protected WithEvents txtMailSubject As TextBox
    Protected WithEvents txtMailMessage As TextBox

    Protected WithEvents ContentControl2 As ContentControl
    Protected WithEvents ASPxcboViewerPrint As ASPxComboBox
    Protected WithEvents ASPxcboViewerExport As ASPxComboBox
    Protected WithEvents ASPxcboViewerRefresh As ASPxComboBox
    Protected WithEvents ASPxcboViewerSearch As ASPxComboBox
    Protected WithEvents ASPxcboHomePageViewer As ASPxComboBox

    Protected WithEvents ContentControl3 As ContentControl
    Protected WithEvents ctlAddLink As HtmlAnchor
    Protected WithEvents dataDynamicParameter As System.Web.UI.WebControls.ObjectDataSource
    Protected WithEvents gridDynamicParameters As DevExpress.Web.ASPxGridView
    Protected WithEvents btnEditDynamicParam As DevExpress.Web.GridViewCommandColumnCustomButton

    Protected WithEvents ContentControl4 As ContentControl
    Protected WithEvents cellConnectionTypes As HtmlControls.HtmlTableCell
    Protected WithEvents lstReportConnections As ListBox
    Protected WithEvents cellConnectionName As HtmlControls.HtmlTableCell
    Protected WithEvents ASPxchkUseLoginforConnection As DevExpress.Web.ASPxCheckBox
    Protected WithEvents txtDBLogin As TextBox
    Protected WithEvents txtDBPassword As TextBox
    
    Protected WithEvents ContentControl5 As ContentControl
    Protected WithEvents ddlRSExpressActive As DropDownList
    Protected WithEvents lblRSExpressKey As Label
    Protected WithEvents btnCreateUniqueKey As Button
    Protected WithEvents lblRSExpressQuerystring As Label

    Protected WithEvents ContentControl6 As ContentControl
    Protected WithEvents lblTotalRuns As Label
    Protected WithEvents lblLastRun As Label
    ''' <summary>
    ''' Set once on the first request: the user's own ID for an administrator who is not a super
    ''' user, otherwise "0".
    ''' </summary>
    Protected WithEvents hideCurrentUserID As HiddenField
    Protected WithEvents dataDocumentsHistory As ObjectDataSource
    Protected WithEvents gridDocumentsHistory As ASPxGridView
    Protected WithEvents dataTopUsers As ObjectDataSource
    Protected WithEvents gridTopUsers As ASPxGridView

    Protected WithEvents btnSave As Button
    Protected WithEvents ctlCancel As Button
    ''' <summary>
    ''' Carries the report ID through postbacks. PopulateControls fills it from the loaded document.
    ''' In add mode btnSave_Click overwrites it with the ID returned by the insert, so every option
    ''' written afterwards in the same save goes to the new record.
    ''' </summary>
    Protected WithEvents txtReportId As TextBox
    Protected WithEvents ctlValidationSummary As ValidationSummary
    Protected WithEvents lblValidationSummary As Label

#End Region

    ''' <summary>
    ''' Page_Load fills this on every request, before any postback event runs. Administrators and
    ''' publishers get their own ID and everyone else gets 0. It is passed to TreeFunctions when a
    ''' folder node is expanded.
    ''' </summary>
    Private _userID As Integer
    ''' <summary>
    ''' Only PopulateControls fills this, and only for a "Crystal Report" whose file exists on the
    ''' server. Page fields do not survive between requests, so the same list is also stored in
    ''' Session, where lstReportConnections_SelectedIndexChanged can reach it on a later postback.
    ''' </summary>
    Private _arrayReportConnections As ArrayList

#Region " Private Methods "

    ''' <summary>
    ''' Loads the document named by the ReportId querystring and copies its fields and stored
    ''' options into the controls for edit mode; CInt throws when ReportId is missing or not a
    ''' number. Options are read as strings keyed by a description, and an empty string counts as
    ''' not set, so the control keeps its markup default. Page_Load binds ddlSendToFileLocation
    ''' before calling this, and the folder matching below relies on that.
    ''' </summary>
    Private Sub PopulateControls()
        Dim myReport As Document = Document.GetDocumentByID(CInt(Request.QueryString("ReportId")))

        lblDocumentID.Text = CStr(myReport.ID)
        txtReportId.Text = CStr(myReport.ID)

        txtTitle.Text = myReport.Title
        lblDocName.Text = myReport.Title
        txtDescription.Text = myReport.Description
        txtFile.Text = myReport.FilePath
        txtAuthor.Text = myReport.Author
        txtAuthorContact.Text = myReport.AuthorContact
        chkActive.Checked = myReport.Active
        lblModified.Text = "Last modified by " & myReport.ModifiedBy & " on " & myReport.ModifiedDate.ToShortDateString & " " & myReport.ModifiedDate.ToShortTimeString

        ddlDocumentType.SelectedValue = myReport.ReportType

        ' Folder nodes in the tree carry the folder ID prefixed with "F", so folder 12 is looked
        ' up as "F12". The same prefix is stripped again with Substring(1) wherever a checked node
        ' is read back.
        TreeFunctions.FindTreeNode(RadTreeFolders, "F" & myReport.FolderID.ToString, True, False, 0).Selected = True

        lblTotalRuns.Text = CStr(FenreNix.DocumentUsage.GetTotalDocumentRuns(myReport.ID))
        Dim dt As DateTime = FenreNix.DocumentUsage.GetLastDateRun(myReport.ID)
        ' DateTime.MinValue marks a report that has never run, in which case the label keeps its
        ' markup text.
        If dt <> System.DateTime.MinValue Then
            lblLastRun.Text = $"{dt.ToShortDateString()} {dt.ToShortTimeString()}"
        End If

        ' btnSave_Click stores the enabled flag as the text "True" or "False", which CBool
        ' converts. An absent flag leaves the box unchecked without looking up an output type. A
        ' stored output type is selected only if it matches a list value.
        If FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "SendToFileEnabled").Length > 0 Then
            'Set the output type if there is one specified for SendToFile
            Dim File_OutputType As String = ""
            File_OutputType = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "SendToFileOutputType")
            ddlSendToFileOutputType.ClearSelection()
            Dim File_li As ListItem = ddlSendToFileOutputType.Items.FindByValue(File_OutputType)
            If Not File_li Is Nothing Then
                File_li.Selected = True
            End If
            chkSendToFile.Checked = CBool(FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "SendToFileEnabled"))
        Else
            chkSendToFile.Checked = False
        End If

        Dim sendToFile As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "SendToFile")
        If sendToFile.Length > 0 Then
            ' The stored value is one full path, split at the last backslash: "C:\Out\Sales.pdf"
            ' gives the folder "C:\Out\" here and the file name "Sales.pdf" below. The folder is
            ' matched against the export folders first with the trailing backslash, then without
            ' it. Only when neither matches is it put in the free-text location box, which
            ' btnSave_Click prefers over the list.
            Dim folderLocation As String = sendToFile.Substring(0, sendToFile.LastIndexOf("\") + 1)
            ddlSendToFileLocation.ClearSelection()
            Dim sendToFileLocationListItem As ListItem = ddlSendToFileLocation.Items.FindByValue(folderLocation)
            If sendToFileLocationListItem Is Nothing Then
                'Value was not a match, try substringing off the trailing "\"
                folderLocation = folderLocation.Substring(0, folderLocation.Length - 1)
                sendToFileLocationListItem = ddlSendToFileLocation.Items.FindByValue(folderLocation)
                If Not (sendToFileLocationListItem Is Nothing) Then
                    sendToFileLocationListItem.Selected = True
                Else
                    txtSendToFileLocation.Text = folderLocation
                End If
            Else
                sendToFileLocationListItem.Selected = True
            End If
            txtSendToFileName.Text = sendToFile.Substring(sendToFile.LastIndexOf("\") + 1)
            'Select the FileNameOption
            Dim fileNameOption As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "FileNameOptions")
            ' Any value other than "Overwrite" or "Append" leaves both radio buttons in their
            ' markup state.
            Select Case fileNameOption
                Case "Overwrite"
                    radioFileNameOverwrite.Checked = True
                Case "Append"
                    radioFileNameAppend.Checked = True
            End Select
        End If

        If FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "SendToEmailEnabled").Length > 0 Then
            'Set the output type if there is one specified for SendToEmail
            Dim Email_OutputType As String = ""
            Email_OutputType = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "SendToEmailOutputType")
            ddlSendToEmailOutputType.ClearSelection()
            Dim Email_li As ListItem = ddlSendToEmailOutputType.Items.FindByValue(Email_OutputType)
            If Not Email_li Is Nothing Then
                Email_li.Selected = True
            End If
            chkSendToEmail.Checked = CBool(FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "SendToEmailEnabled"))
        Else
            chkSendToEmail.Checked = False
        End If

        ' Each email field is only overwritten when a value is stored, so blank options keep
        ' whatever the markup supplies.
        Dim option_value As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "SendToEmailFrom")
        If option_value.Length > 0 Then
            txtMailFrom.Text = option_value
        End If

        option_value = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "SendToEmailTo")
        If option_value.Length > 0 Then
            txtSendToEmail.Text = option_value
        End If

        option_value = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "SendToEmailSubject")
        If option_value.Length > 0 Then
            txtMailSubject.Text = option_value
        End If

        option_value = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "SendToEmailMessage")
        If option_value.Length > 0 Then
            txtMailMessage.Text = option_value
        End If

        'Get the report viewer type; if the file does not exist, the default
        'viewer will be shown. If the file exists and there are multiple
        'connection names, only the first one will be shown here.
        Select Case myReport.ReportType
            ' Crystal reports get the viewer row plus the parameter and connection tabs. The
            ' SendTo and RSExpress tabs are not set in this branch.
            Case "Crystal Report"
                'Setup Viewer Options
                rowDefaultViewer.Visible = True
                ASPxPageControl1.TabPages(TabNames.DynamicParameters).Enabled = True
                ASPxPageControl1.TabPages(TabNames.DataConnection).Enabled = True
                ' The report file is checked and opened on the web server itself, so this test and
                ' the connection reads below depend on FilePath being reachable from the server
                ' process.
                If My.Computer.FileSystem.FileExists(myReport.FilePath) Then ' changed for Report Connection Manager

                    Dim crh As New CrystalReportHelper
                    ' The helper returns an ArrayList of DatabaseConnectionHelper items, one per
                    ' data source in the report. Each item's DatabaseConnectionIndex becomes the
                    ' list value, and the selection handler later matches it against the list's
                    ' SelectedIndex.
                    _arrayReportConnections = crh.GetReportConnections(myReport.FilePath)

                    With lstReportConnections
                        .DataSource = _arrayReportConnections
                        .DataTextField = "DatabaseConnectionName"
                        .DataValueField = "DatabaseConnectionIndex"
                        .DataBind()
                    End With

                    If _arrayReportConnections.Count > 0 Then
                        'Select the first item to trigger the loading of the first connection
                        lstReportConnections.SelectedIndex = 0

                        'Set the visibility of the control
                        If _arrayReportConnections.Count = 1 Then
                            ' A report with a single connection needs no picker, so the list cell
                            ' is hidden and only the connection details are shown.
                            cellConnectionTypes.Visible = False
                        Else
                            cellConnectionTypes.Visible = True
                        End If

                        ' Each report connection is matched to a stored "CrystalReport" data
                        ' connection in two passes, comparing names case-insensitively: first on
                        ' server and database, then on server alone. With stored connections
                        ' (SQL1, HR) and (SQL1, Sales), a report using SQL1/Sales takes the second
                        ' in the first pass; if only (SQL1, HR) existed, the fallback pass would
                        ' take it. With no match the ID stays 0 and nothing is written.
                        For Each dbConnection As DatabaseConnectionHelper In _arrayReportConnections
                            Dim doesDatabaseConnectionExist As Boolean = False
                            Dim databaseConnectionID As Integer = 0

                            Dim serverName As String = crh.GetServerName(myReport.FilePath, dbConnection.DatabaseConnectionIndex)
                            Dim databaseName As String = crh.GetDatabaseName(myReport.FilePath, dbConnection.DatabaseConnectionIndex)
                            ' The stored connection list is fetched again for every report
                            ' connection, inside this loop.
                            Dim myDatabaseConnections As List(Of DataConnection) = DataConnection.GetDatabaseConnections(0)
                            For Each d As DataConnection In myDatabaseConnections
                                If d.ConnectionType = "CrystalReport" AndAlso d.ServerName.ToLower = serverName.ToLower AndAlso d.DatabaseName.ToLower = databaseName.ToLower Then
                                    databaseConnectionID = d.ID
                                    doesDatabaseConnectionExist = True
                                    Exit For
                                End If
                            Next

                            If doesDatabaseConnectionExist = False Then
                                For Each d As DataConnection In myDatabaseConnections
                                    If d.ConnectionType = "CrystalReport" AndAlso d.ServerName.ToLower = serverName.ToLower Then
                                        databaseConnectionID = d.ID
                                        doesDatabaseConnectionExist = True
                                        Exit For
                                    End If
                                Next
                            End If

                            ' This runs on every first-request load of an existing Crystal report.
                            ' The same report, connection and index are therefore passed to the
                            ' insert each time the page is opened.
                            If databaseConnectionID > 0 Then
                                ReportDatabaseConnection.InsertReportDatabaseConnection(myReport.ID, databaseConnectionID, dbConnection.DatabaseConnectionIndex)
                            End If

                        Next

                        ' Setup the connection name for the old 0 index based connection
                        For Each dbConnection As DatabaseConnectionHelper In _arrayReportConnections
                            ' Index 0 is the item selected in the list above, so its details
                            ' appear in cellConnectionName without waiting for a selection change.
                            If dbConnection.DatabaseConnectionIndex = 0 Then
                                SetupConnectionName(myReport, dbConnection)
                            End If
                        Next

                        ' Stored under "Document" plus the report ID, for example "Document42".
                        ' This is the key lstReportConnections_SelectedIndexChanged reads back.
                        Session.Add("Document" & CStr(myReport.ID), _arrayReportConnections)
                    End If
                Else
                    cellConnectionTypes.Visible = False
                    ' The missing path is written into the cell as HTML, in place of any
                    ' connection details.
                    cellConnectionName.InnerHtml = "<span class='DSNNotFound'>The Crystal Report file was not found.<br /><br />File Location: " & myReport.FilePath & "</span>"
                End If
                ' The WebViewer tab is only enabled for the "CRWebViewer" viewer. Any other stored
                ' value leaves both radio buttons and that tab untouched.
                Select Case myReport.Viewer
                    Case "CRWebViewer"
                        optViewerCR.Checked = True
                        ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = True
                    Case "PDF"
                        optViewerPDF.Checked = True
                        ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False
                End Select
                ' The key label must be filled before the querystring label, because
                ' CreateRSExpressQuerystring reads lblRSExpressKey.Text to decide whether to
                ' append a Key parameter.
                lblRSExpressKey.Text = CreateRSExpressKey(myReport.ID)
                lblRSExpressQuerystring.Text = CreateRSExpressQuerystring(myReport.ID)

                'Get the Active using RSExpress
                Dim activeRSExpress As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "RSExpressActive")
                ' An empty stored option leaves the markup default selected. A stored value with
                ' no matching item leaves nothing selected, since ClearSelection has already run.
                If (activeRSExpress <> String.Empty) Then
                    ddlRSExpressActive.ClearSelection()

                    For Each li As ListItem In ddlRSExpressActive.Items
                        If li.Value = activeRSExpress Then
                            li.Selected = True
                            Exit For
                        End If
                    Next
                End If

                'Set the Export and SIngle Document Viewer Search settings
                Dim viewerOption As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "CRViewerExport")
                ' Each viewer setting is a three-state option whose stored values are the combo
                ' values. btnSave_Click deletes the option for "global" and stores "yes" or "no"
                ' otherwise, so a missing option leaves the combo on its default item.
                If (viewerOption <> String.Empty) Then
                    Dim cb As DevExpress.Web.ListEditItem = ASPxcboViewerExport.Items.FindByValue(viewerOption)
                    If cb IsNot Nothing Then
                        cb.Selected = True
                    End If
                End If

                viewerOption = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "CRViewerPrint")
                If (viewerOption <> String.Empty) Then
                    Dim cb As DevExpress.Web.ListEditItem = ASPxcboViewerPrint.Items.FindByValue(viewerOption)
                    If cb IsNot Nothing Then
                        cb.Selected = True
                    End If
                End If

                viewerOption = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "CRViewerRefresh")
                If (viewerOption <> String.Empty) Then
                    Dim cb As DevExpress.Web.ListEditItem = ASPxcboViewerRefresh.Items.FindByValue(viewerOption)
                    If cb IsNot Nothing Then
                        cb.Selected = True
                    End If
                End If

                viewerOption = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "CRViewerSearch")
                If (viewerOption <> String.Empty) Then
                    Dim cb As DevExpress.Web.ListEditItem = ASPxcboViewerSearch.Items.FindByValue(viewerOption)
                    If cb IsNot Nothing Then
                        cb.Selected = True
                    End If
                End If

                viewerOption = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "HomePageViewer")
                If (viewerOption <> String.Empty) Then
                    Dim cb As DevExpress.Web.ListEditItem = ASPxcboHomePageViewer.Items.FindByValue(viewerOption)
                    If cb IsNot Nothing Then
                        cb.Selected = True
                    End If

                End If

                ' When the password-encryption setting is on, btnSave_Click stores the password
                ' encrypted, so it is decrypted here before being shown. Both sides consult the
                ' setting at the time they run, so the stored form follows the setting as it was
                ' at the last save.
                txtDBLogin.Text = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "AlternateDBLogin")
                txtDBPassword.Text = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "AlternateDBPassword")
                If Dorveno.RSCommon.IsEncryptPasswordsOn() Then txtDBPassword.Text = Dorveno.Common.Crypto.DecryptData(txtDBPassword.Text)

            ' For hyperlinks the document's FileName holds the URL, and the folder row and file
            ' upload are swapped for the address box. Every tab after Folder is disabled.
            Case "Hyperlink"
                rowCurrentFolder.Visible = False
                rowDefaultViewer.Visible = False
                cellSubmitFile.InnerText = "Hyperlink Address"
                txtUploadedReport.Visible = False
                txtHyperlinkAddress.Text = myReport.FileName
                txtHyperlinkAddress.Visible = True
                ASPxPageControl1.TabPages(TabNames.SendTo).Enabled = False '  2
                ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False   '3
                ASPxPageControl1.TabPages(TabNames.DynamicParameters).Enabled = False
                ASPxPageControl1.TabPages(TabNames.DataConnection).Enabled = False
                ASPxPageControl1.TabPages(TabNames.RSExpress).Enabled = False
                ASPxPageControl1.TabPages(TabNames.Usage).Enabled = False

            ' Excel documents have no viewer or connection settings, so only the RSExpress and
            ' Usage tabs stay enabled. The RSExpress key and link are filled the same way as for
            ' Crystal reports.
            Case "Excel"
                lblRSExpressKey.Text = CreateRSExpressKey(myReport.ID)
                lblRSExpressQuerystring.Text = CreateRSExpressQuerystring(myReport.ID)

                'Get the Active using RSExpress
                Dim activeRSExpress As String = FenreNix.DocumentOption.GetOptionValueByReportIDAndDescription(myReport.ID, "RSExpressActive")
                If (activeRSExpress <> String.Empty) Then
                    ddlRSExpressActive.ClearSelection()

                    For Each li As ListItem In ddlRSExpressActive.Items
                        If li.Value = activeRSExpress Then
                            li.Selected = True
                            Exit For
                        End If
                    Next
                End If

                rowDefaultViewer.Visible = False
                ASPxPageControl1.TabPages(TabNames.SendTo).Enabled = False '  2
                ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False   '3
                ASPxPageControl1.TabPages(TabNames.DynamicParameters).Enabled = False
                ASPxPageControl1.TabPages(TabNames.DataConnection).Enabled = False
                ASPxPageControl1.TabPages(TabNames.RSExpress).Enabled = True
                ASPxPageControl1.TabPages(TabNames.Usage).Enabled = True

            ' Any other type keeps only the Usage tab among those after Folder.
            Case Else
                'Setup Viewer Options
                rowDefaultViewer.Visible = False
                ASPxPageControl1.TabPages(TabNames.SendTo).Enabled = False '  2
                ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False   '3
                ASPxPageControl1.TabPages(TabNames.DynamicParameters).Enabled = False
                ASPxPageControl1.TabPages(TabNames.DataConnection).Enabled = False
                ASPxPageControl1.TabPages(TabNames.RSExpress).Enabled = False
                ASPxPageControl1.TabPages(TabNames.Usage).Enabled = True
        End Select

        'Set the querystring for the dynamic parameters link
        ctlAddLink.HRef = "EditDynamicParameter.aspx?Mode=A&ReportId=" & myReport.ID
    End Sub

    ''' <summary>
    ''' Prepares the form for a new document. The author defaults to the signed-in user's login;
    ''' Page_Load has already redirected when there is no user in Session. The dynamic parameter
    ''' link and every tab after Folder are turned off, because those settings are stored against a
    ''' report ID that only exists after the first save.
    ''' </summary>
    Private Sub SetDefaultsForAdd()
        ctlConfirmFileReplace.Value = "Y"
        Dim user As User = CType(Session("RSUser"), User)
        txtAuthor.Text = user.UserLogin

        ctlAddLink.Disabled = True

        'Set the Default Viewer Option
        Select Case Dorveno.RSCommon.GetDefaultViewer()
            Case "PDF"
                optViewerPDF.Checked = True
            Case Else
                optViewerCR.Checked = True
        End Select

        chkActive.Checked = True
        ASPxPageControl1.TabPages(TabNames.SendTo).Enabled = False '  2
        ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False   '3
        ASPxPageControl1.TabPages(TabNames.DynamicParameters).Enabled = False
        ASPxPageControl1.TabPages(TabNames.DataConnection).Enabled = False
        ASPxPageControl1.TabPages(TabNames.RSExpress).Enabled = False
        ASPxPageControl1.TabPages(TabNames.Usage).Enabled = False
    End Sub

    ''' <summary>
    ''' Switches each required-field validator on or off from the publishing settings. Whether
    ''' title, description, author and author contact must be filled is therefore decided by
    ''' configuration rather than by the markup.
    ''' </summary>
    Private Sub SetValidation()
        If Dorveno.RSCommon.IsTraceLogOn() Then
            Dim trace As New EVSATOLog
            trace.WriteComment("EditPublishedReport: SetValidation: Start of method")
            trace.Close()
        End If

        Dim objConstants As New PublishingConstants

        ' Set Validation
        ctlTitleValidator.Enabled = objConstants.TitleIsRequired
        ctlDescriptionValidator.Enabled = objConstants.DescriptionIsRequired

        ctlAuthorValidator.Enabled = objConstants.AuthorIsRequired
        ctlAuthorContactValidator.Enabled = objConstants.AuthorContactIsRequired

    End Sub

    ''' <summary>
    ''' Deletes the document named by the ReportId querystring and returns to the home page on the
    ''' tree node passed in as nodeValue. The document is loaded first only because the delete is an
    ''' instance method; the ID it deletes is read from the querystring again.
    ''' </summary>
    Private Sub DoDelete()

        Dim myReport As Document = Document.GetDocumentByID(CInt(Request.QueryString("ReportId")))
        Dim strNodeValue As String = Request.QueryString("nodeValue")

        myReport.DeleteDocumentByDocID(CInt(Request.QueryString("ReportId")))

        Response.Redirect("Home.aspx?nodeValue=" & strNodeValue)
    End Sub

    ''' <summary>
    ''' Saves the form. The folder and title checks here run before Page.IsValid; then the document
    ''' is updated or inserted, and each per-report option is written under its description key. The
    ''' Mode querystring picks the path, with a missing value meaning edit. An edit reloads the
    ''' stored document so unchanged fields are kept, and any other mode starts from a new Document.
    ''' Errors inside the save are logged and reported on the page instead of redirecting.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim folderID As Integer = 0
        Dim validationErrors As String = ""

        ' Check to make sure that document is not being saved in the root folder
        For Each docNode As RadTreeNode In RadTreeFolders.CheckedNodes
            folderID = CInt(docNode.Value.Substring(1))
        Next
        ' An unchecked tree leaves folderID at 0, which ValidateFolder reports through
        ' Page.IsValid. This check only rejects the root folder's ID.
        If DocumentFolder.GetRootFolderID = folderID Then
            validationErrors = validationErrors & "The document cannot be saved in the root folder<br />"
        End If

        ' Check to see that there are not special characters (/ ? < > \ : * | ")
        Dim sTitle As String = txtTitle.Text.Trim
        ' A title such as "Q1/Q2 Sales" is rejected here. The message is appended without a line
        ' break, after any folder message.
        If sTitle.Contains("/") OrElse sTitle.Contains("?") OrElse sTitle.Contains("<") OrElse sTitle.Contains(">") OrElse sTitle.Contains("\") OrElse sTitle.Contains(":") OrElse sTitle.Contains("*") OrElse sTitle.Contains("|") OrElse sTitle.Contains("""") Then
            validationErrors = validationErrors & "The title name cannot contain any special characters (/ ? < > \ : * | "")"
        End If

        ' Exit if there are any errors in the validation
        If validationErrors.Trim.Length > 0 Then
            lblValidationSummary.Text = validationErrors
            lblValidationSummary.Visible = True
            lblValidationSummaryTop.Text = validationErrors
            lblValidationSummaryTop.Visible = True
            Exit Sub
        End If

        ' Clear any validation errors before the save process happens
        lblValidationSummary.Text = ""
        lblValidationSummary.Visible = False
        lblValidationSummaryTop.Text = ""
        lblValidationSummaryTop.Visible = False

        ' Page.IsValid includes the custom validators for report file, file type, duplicate file
        ' and folder. When any of them fails nothing is saved and the page renders with their
        ' messages.
        If Page.IsValid Then

            Dim strNodeValue As String = ""

            If Not Request.QueryString("nodeValue") Is Nothing Then

                strNodeValue = Request.QueryString("nodeValue")
            End If

            Try

                Dim Mode As String = Request.QueryString("Mode")
                ' In Visual Basic, comparing a string with Nothing using = is also true for an
                ' empty string, so both a missing and an empty Mode become "C".
                If Mode = Nothing Then
                    Mode = "C"
                End If

                Dim myReport As Document
                If Mode = "C" Then
                    myReport = Document.GetDocumentByID(CInt(Request.QueryString("ReportId")))
                Else
                    myReport = New Document

                End If
                myReport.ReportType = ddlDocumentType.SelectedItem.Value
                myReport.Description = txtDescription.Text

                If optViewerCR.Checked Then
                    myReport.Viewer = "CRWebViewer"
                ElseIf optViewerPDF.Checked Then
                    myReport.Viewer = "PDF"
                Else
                    myReport.Viewer = ""
                End If


                ' Hyperlinks store the typed address as FileName; every other type goes through
                ' the uploader with the chosen folder. When no new file was posted,
                ' FileWasUploaded is false and an edited document keeps its stored FileName.
                If ddlDocumentType.SelectedItem.Value = "Hyperlink" Then
                    myReport.FileName = txtHyperlinkAddress.Text
                Else
                    'Upload the file
                    Dim fileUploader As New FileUploader(folderID, txtUploadedReport.PostedFile)
                    If fileUploader.FileWasUploaded Then
                        myReport.FileName = fileUploader.FileName
                    End If
                    If fileUploader.ErrorOccured Then
                        Response.Redirect("ApplicationError.aspx?Page=EditPublishedReport.aspx&Error=019")
                    End If
                End If

                ' An empty title falls back to the file name, so a new upload called "Sales.rpt"
                ' with no title is listed as "Sales.rpt".
                If txtTitle.Text.Length > 0 Then

                    myReport.Title = txtTitle.Text
                Else

                    myReport.Title = myReport.FileName
                End If

                myReport.Author = txtAuthor.Text
                myReport.AuthorContact = txtAuthorContact.Text
                myReport.Active = chkActive.Checked

                'Set ModifiedBy and ModifiedDate
                Dim user As User = CType(Session("RSUser"), User)
                If Not user Is Nothing Then
                    myReport.ModifiedBy = user.UserLogin
                Else
                    myReport.ModifiedBy = "Unknown"
                End If
                myReport.ModifiedDate = Now()

                If Mode = "C" Then

                    Dim bFolderChanged As Boolean

                    'Update the file
                    bFolderChanged = False
                    ' The old folder must be captured before FolderID is overwritten.
                    ' UpdateDocumentFolder is given both the old and new folder IDs along with the
                    ' file name, and is only called when they differ.
                    Dim iOldFolderID As Integer = 0
                    If myReport.FolderID <> folderID Then
                        iOldFolderID = myReport.FolderID
                        bFolderChanged = True
                    End If
                    myReport.FolderID = folderID
                    Document.UpdateDocument(myReport)
                    If bFolderChanged = True Then
                        Document.UpdateDocumentFolder(myReport.ID, iOldFolderID, folderID, myReport.FileName)
                    End If

                    ' The key shown in the label is written back on every edit save, which is how
                    ' a key produced by btnCreateUniqueKey_Click is kept.
                    If lblRSExpressKey.Text.Trim.Length > 0 Then
                        DocumentOption.InsertDocumentOption(CInt(txtReportId.Text), "RSExpressUniqueKey", lblRSExpressKey.Text)
                    End If

                Else

                    'Insert the file
                    myReport.FolderID = folderID
                    ' The new ID replaces the text box value, so the option writes below use it.
                    ' The home page is then sent to the new document's node, whose value carries a
                    ' "D" prefix, for example "D57".
                    txtReportId.Text = CStr(Document.InsertDocument(myReport))
                    strNodeValue = "D" & txtReportId.Text
                    ' In add mode CreateRSExpressKey generates a key and stores it as the report's
                    ' option; the returned string is not needed here.
                    CreateRSExpressKey(CInt(txtReportId.Text))   'Creates the new random unique Key

                End If

                Dim reportId As Integer = CInt(txtReportId.Text)

                ' Insert Usage Options
                Select Case ddlRSExpressActive.SelectedValue
                    Case "global"
                        DocumentOption.DeleteDocumentOptionByReportIDAndDescription(reportId, "RSExpressActive")

                    Case "yes"
                        'Insert the RSExpress Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "RSExpressActive", "yes")

                    Case "no"
                        'Insert the RSExpress Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "RSExpressActive", "no")
                End Select

                ' Remove all entries in restricted user reports because not all reports are restricted
                If Mode = "C" Then
                    ' Edit saves clear every restricted-user row for the report, and this page
                    ' writes none back.
                    GeneralSQL.ExecuteNonQuery("DELETE FROM RestrictedReports WHERE ReportID = " & reportId)
                End If

                ' Insert Viewer Options
                Select Case ASPxcboViewerExport.SelectedItem.Value.ToString
                    Case "global"
                        DocumentOption.DeleteDocumentOptionByReportIDAndDescription(reportId, "CRViewerExport")

                    Case "yes"
                        'Insert the Export Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "CRViewerExport", "yes")

                    Case "no"
                        'Insert the Export Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "CRViewerExport", "no")
                End Select

                Select Case ASPxcboViewerPrint.SelectedItem.Value.ToString
                    Case "global"
                        DocumentOption.DeleteDocumentOptionByReportIDAndDescription(reportId, "CRViewerPrint")

                    Case "yes"
                        'Insert the Print Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "CRViewerPrint", "yes")

                    Case "no"
                        'Insert the Print Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "CRViewerPrint", "no")
                End Select

                Select Case ASPxcboViewerRefresh.SelectedItem.Value.ToString
                    Case "global"
                        DocumentOption.DeleteDocumentOptionByReportIDAndDescription(reportId, "CRViewerRefresh")

                    Case "yes"
                        'Insert the Refresh Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "CRViewerRefresh", "yes")

                    Case "no"
                        'Insert the Refresh Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "CRViewerRefresh", "no")
                End Select

                Select Case ASPxcboViewerSearch.SelectedItem.Value.ToString
                    Case "global"
                        DocumentOption.DeleteDocumentOptionByReportIDAndDescription(reportId, "CRViewerSearch")

                    Case "yes"
                        'Insert the Search Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "CRViewerSearch", "yes")

                    Case "no"
                        'Insert the Search Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "CRViewerSearch", "no")
                End Select

                Select Case ASPxcboHomePageViewer.SelectedItem.Value.ToString
                    Case "global"
                        DocumentOption.DeleteDocumentOptionByReportIDAndDescription(reportId, "HomePageViewer")

                    Case "yes"
                        'Insert the Home Page Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "HomePageViewer", "yes")

                    Case "no"
                        'Insert the Home Page Viewer Options"
                        DocumentOption.InsertDocumentOption(reportId, "HomePageViewer", "no")
                End Select

                'Alternate DB Login
                If txtDBLogin.Text.Trim.Length > 0 Then
                    DocumentOption.InsertDocumentOption(reportId, "AlternateDBLogin", txtDBLogin.Text)
                    If Dorveno.RSCommon.IsEncryptPasswordsOn() Then
                        DocumentOption.InsertDocumentOption(reportId, "AlternateDBPassword", Dorveno.Common.Crypto.EncryptData(txtDBPassword.Text))
                    Else
                        DocumentOption.InsertDocumentOption(reportId, "AlternateDBPassword", txtDBPassword.Text)
                    End If
                Else
                    DocumentOption.DeleteDocumentOptionByReportIDAndDescription(reportId, "AlternateDBLogin")
                    DocumentOption.DeleteDocumentOptionByReportIDAndDescription(reportId, "AlternateDBPassword")
                End If

                ' Send To File
                If chkSendToFile.Checked AndAlso txtSendToFileName.Text.Trim.Length > 0 Then
                    Dim SendToFileLocation As String = ""

                    If txtSendToFileLocation.Text.Trim.Length > 0 Then
                        'Use the custom folder location
                        SendToFileLocation = txtSendToFileLocation.Text.Trim
                        If SendToFileLocation.EndsWith("\") Then
                            SendToFileLocation &= txtSendToFileName.Text.Trim
                        Else
                            SendToFileLocation &= "\" & txtSendToFileName.Text.Trim
                        End If
                    Else
                        'Otherwise use the selected folder location
                        If ddlSendToFileLocation.SelectedValue.Trim.EndsWith("\") Then
                            SendToFileLocation = ddlSendToFileLocation.SelectedValue.Trim & txtSendToFileName.Text.Trim
                        Else
                            SendToFileLocation = ddlSendToFileLocation.SelectedValue.Trim & "\" & txtSendToFileName.Text.Trim
                        End If
                    End If

                    'Insert the SendToFileOptions
                    DocumentOption.InsertDocumentOption(reportId, "SendToFileEnabled", "True")
                    DocumentOption.InsertDocumentOption(reportId, "SendToFileOutputType", ddlSendToFileOutputType.SelectedValue)
                    DocumentOption.InsertDocumentOption(reportId, "SendToFile", SendToFileLocation)
                    ' With neither radio checked no file name option is written, so any earlier
                    ' stored value stays.
                    If radioFileNameOverwrite.Checked Then
                        DocumentOption.InsertDocumentOption(reportId, "FileNameOptions", "Overwrite")
                    ElseIf radioFileNameAppend.Checked Then
                        DocumentOption.InsertDocumentOption(reportId, "FileNameOptions", "Append")
                    End If
                Else
                    DocumentOption.InsertDocumentOption(reportId, "SendToFileEnabled", "False")
                End If


                ' Send To Mail
                If chkSendToEmail.Checked AndAlso txtSendToEmail.Text.Trim.Length > 0 Then

                    'Insert the SendToEmail
                    DocumentOption.InsertDocumentOption(reportId, "SendToEmailEnabled", "True")
                    DocumentOption.InsertDocumentOption(reportId, "SendToEmailOutputType", ddlSendToEmailOutputType.SelectedValue)
                    DocumentOption.InsertDocumentOption(reportId, "SendToEmailFrom", txtMailFrom.Text)
                    DocumentOption.InsertDocumentOption(reportId, "SendToEmailTo", txtSendToEmail.Text)
                    DocumentOption.InsertDocumentOption(reportId, "SendToEmailSubject", txtMailSubject.Text)
                    DocumentOption.InsertDocumentOption(reportId, "SendToEmailMessage", txtMailMessage.Text)
                Else
                    DocumentOption.InsertDocumentOption(reportId, "SendToEmailEnabled", "False")
                End If


                'Set the UserID option
                DocumentOption.InsertDocumentOption(reportId, "UseUserIDforDatabaseConnection", ASPxchkUseLoginforConnection.Checked.ToString())

            Catch exp As Exception

                ' Any failure in the save is logged and shown in the bottom summary. The method
                ' returns without redirecting, so the form keeps what the user entered.
                CommonWeb.LogException(exp, "EditPublishedReport_btnSave")
                lblValidationSummary.Text = "The report could not be saved."
                lblValidationSummary.Visible = True
                Exit Sub
            End Try


            ' After a successful save the return page is chosen in this order: print and export,
            ' the admin dashboard, the home page on the saved node, then the plain home page.
            ' Passing True ends the response, so the lines after each of these redirects are not
            ' reached.
            If Request.QueryString("PrintExport") = "True" Then
                Response.Redirect("PrintExport.aspx", True)
                Exit Sub
            End If

            If Request.QueryString("AdminDashboard") = "True" Then
                Response.Redirect("AdminDashBoard.aspx", True)
                Exit Sub
            End If

            If strNodeValue.Trim.Length > 0 Then
                Response.Redirect("Home.aspx?nodeValue=" & strNodeValue)
            Else
                Response.Redirect("Home.aspx")
            End If

        End If

    End Sub

#End Region

#Region " Protected Methods "

#Region " Validation Methods "
    ''' <summary>
    ''' Passes for hyperlinks, for a document that already has a stored file path, or when a file
    ''' has been chosen for upload. It fails only when both the stored path and the upload are
    ''' empty.
    ''' </summary>
    Protected Sub ValidateHasReportFile(Sender As Object, Args As ServerValidateEventArgs)
        Dim Valid As Boolean

        If ddlDocumentType.SelectedItem.Value = "Hyperlink" Then
            Valid = True
        Else
            If txtFile.Text.Length = 0 AndAlso txtUploadedReport IsNot Nothing AndAlso txtUploadedReport.Value.Length = 0 Then
                Valid = False
            Else
                Valid = True
            End If

        End If
        Args.IsValid = Valid

    End Sub

    ''' <summary>
    ''' Checks the chosen upload's name against the extensions allowed for the selected type, given
    ''' as a comma-separated list such as ".xls,.xlsx". In edit mode the check only runs when a new
    ''' file was chosen, so an edit that keeps the stored file passes; in add mode an empty upload
    ''' fails. Hyperlinks and unlisted types are never checked. On failure the type's message
    ''' replaces the validator's error text.
    ''' </summary>
    Protected Sub ValidateFileType(Sender As Object, Args As ServerValidateEventArgs)
        Dim Valid As Boolean = True
        Dim fileType As String = ""
        Dim validationMessage As String = ""

        Select Case ddlDocumentType.SelectedItem.Value
            Case "Crystal Report"
                fileType = ".rpt"
                validationMessage = "* File not a Crystal Report."
            Case "Dorveno Report"
                fileType = ".repx"
                validationMessage = "* File not a Torrivan Report."
            Case "Word"
                fileType = ".doc,.docx"
                validationMessage = "* File not a Word document."
            Case "Excel"
                fileType = ".xls,.xlsx"
                validationMessage = "* File not a Excel document."
            Case "Acrobat"
                fileType = ".pdf"
                validationMessage = "* File not a Acrobat document."
            Case "PowerPoint"
                fileType = ".ppt,.pptx"
                validationMessage = "* File not a PowerPoint document."
            Case "Hyperlink"
                fileType = "URL"
                validationMessage = ""
            Case Else
                fileType = ""
        End Select

        'Only allow a time when specified file types are enforced
        If (Request.QueryString("Mode") = "C" OrElse Request.QueryString("Mode") = Nothing) AndAlso fileType <> "" AndAlso fileType <> "URL" Then
            If Not txtUploadedReport Is Nothing AndAlso txtUploadedReport.Value.Length > 0 Then
                Dim fileTypes As String() = fileType.Split(",".ToCharArray)

                ' The file name is lowered before comparison and the extensions are already
                ' lower-case. "Q1.XLSX" for "Excel" fails on ".xls", then matches ".xlsx" and
                ' leaves Valid true. A name that matches no extension ends with Valid false from
                ' the last iteration.
                For i As Integer = 0 To fileTypes.GetUpperBound(0)
                    If txtUploadedReport.Value.ToLower.EndsWith(fileTypes(i)) Then
                        Valid = True
                        Exit For
                    Else
                        Valid = False
                    End If
                Next
            End If
        ElseIf Request.QueryString("Mode") = "A" AndAlso fileType <> "" AndAlso fileType <> "URL" Then
            If Not txtUploadedReport Is Nothing AndAlso txtUploadedReport.Value.Length > 0 Then
                Dim fileTypes As String() = fileType.Split(",".ToCharArray)

                For i As Integer = 0 To fileTypes.GetUpperBound(0)
                    If txtUploadedReport.Value.ToLower.EndsWith(fileTypes(i)) Then
                        Valid = True
                        Exit For
                    Else
                        Valid = False
                    End If
                Next
            Else
                'Do not allow a blank location
                Valid = False
            End If
        Else
            'No valid end type found
            Valid = True
        End If

        If Valid = False Then ctlValidateFileType.ErrorMessage = validationMessage

        Args.IsValid = Valid
    End Sub

    ''' <summary>
    ''' Only new uploads are checked. The posted name loses everything up to its last backslash, so
    ''' "C:\Temp\Sales.rpt" becomes "Sales.rpt", and the last checked folder is searched for a
    ''' published document of that name. The folder node's text goes into the error message, as in
    ''' "File Sales.rpt already exists in folder Finance."
    ''' </summary>
    Protected Sub ValidateUniqueFile(Sender As Object, Args As ServerValidateEventArgs)
        'Only run the following if we are uploading to a new report
        If Request.QueryString("Mode") = "A" Then
            Dim cleanReportFileName As String
            cleanReportFileName = txtUploadedReport.Value
            cleanReportFileName = cleanReportFileName.Substring(cleanReportFileName.LastIndexOf("\") + 1)
            Dim folderID As Integer = 0
            Dim folderName As String = ""

            For Each docNode As RadTreeNode In RadTreeFolders.CheckedNodes
                folderID = CInt(docNode.Value.Substring(1))
                folderName = docNode.Text
            Next

            If Document.HasReportBeenPublished(folderID, cleanReportFileName) Then
                Args.IsValid = False
                Dim message As String = String.Format("File {0} already exists in folder {1}.", cleanReportFileName, folderName)
                ctlDuplicateFile.ErrorMessage = message
            Else
                Args.IsValid = True
            End If
        Else
            Args.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' With no checked folder node the ID stays 0. The Folder tab is then made active so the failed
    ''' validator is on the visible tab when the page renders.
    ''' </summary>
    Protected Sub ValidateFolder(Sender As Object, Args As ServerValidateEventArgs)
        Dim folderID As Integer = 0

        'Check to make sure that a folder is selected
        For Each docNode As RadTreeNode In RadTreeFolders.CheckedNodes
            folderID = CInt(docNode.Value.Substring(1))
        Next

        If folderID = 0 Then
            ASPxPageControl1.ActiveTabIndex = TabNames.Folder
            Args.IsValid = False
        Else
            Args.IsValid = True
        End If
    End Sub

#End Region    

#Region " Telerik Tree Events "

    ''' <summary>
    ''' Runs on the postback that expands a node. _userID has already been set by Page_Load, which
    ''' handles Load before this event fires.
    ''' </summary>
    Private Sub RadTreeFolders_NodeExpand(o As Object, e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles RadTreeFolders.NodeExpand
        TreeFunctions.ExpandNode(e, False, _userID, False, False)
    End Sub

#End Region

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Runs on every request, first branding the title, resolving the mode and checking the
    ''' signed-in user. Only on the first request does it build the folder tree and bind the export
    ''' folders. It then loads the document for editing ("C"), deletes it ("D"), or sets add
    ''' defaults for any other mode.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' A configured product name is prefixed to the page title and replaces the text of the
        ' "Dorveno Report" document type; a product name X gives "X Report (.repx)".
        Dim productName As String = FenreNix.ReportConstant.GetReportConstantProductName
        If productName.Trim.Length > 0 Then
            Page.Title = productName & " :: " & Page.Title

            Dim li As ListItem = ddlDocumentType.Items.FindByValue("Dorveno Report")
            If Not li Is Nothing Then
                li.Text = productName & " Report (.repx)"
            End If
        End If

        Dim Mode As String = Request.QueryString("Mode")
        If Mode = Nothing Then
            Mode = "C"
        End If

        Dim user As User = CType(Session("RSUser"), User)
        ' Without a user in Session the request goes to the error page, and Return leaves the
        ' method before user is read below.
        If user Is Nothing Then
            'No logged-in user, send them to an error page
            Response.Redirect("ApplicationError.aspx?Error=020&Page=EditPublishedReport.aspx")
            Return
        End If
        ' Users who are neither super users, administrators nor publishers are sent to the same
        ' error page.
        If Not user.IsSuperUser AndAlso Not user.IsAdministrator AndAlso Not user.IsPublisher Then
            Response.Redirect("ApplicationError.aspx?Error=020&Page=EditPublishedReport.aspx")
        End If

        ' Determine UserID
        If user.IsAdministrator Or user.IsPublisher Then
            _userID = user.ID
        Else
            _userID = 0
        End If

        If Not Page.IsPostBack Then
            ' Populate Tree
            If user.IsAdministrator Or user.IsPublisher Then
                TreeFunctions.GenerateTreeView(RadTreeFolders, user.IsSuperUser, user.IsAdministrator, user.ID)
            Else
                TreeFunctions.GenerateTreeView(RadTreeFolders, user.IsSuperUser, user.IsAdministrator, 0)
            End If

            'Populate ddlSendToFileLocation
            Dim sendToFileLocations As New Generic.List(Of ExportFolder)
            sendToFileLocations = ExportFolder.GetExportFolders()

            ddlSendToFileLocation.DataSource = sendToFileLocations
            ddlSendToFileLocation.DataBind()

            Select Case Mode
                Case "C"

                    PopulateControls()
                    SetValidation()

                    ' A Tab querystring picks the opening tab by its number, matching TabNames;
                    ' for example 4 opens DynamicParameters. Without it the Description tab opens
                    ' with focus on the title.
                    Dim tabIndex As String = Request.QueryString("Tab")
                    If tabIndex = Nothing Then
                        ASPxPageControl1.ActiveTabIndex = TabNames.Description
                        WebUIHelper.SetFocus(txtTitle)
                    Else
                        ASPxPageControl1.ActiveTabIndex = CInt(tabIndex)
                    End If

                Case "D"

                    DoDelete()

                Case Else

                    SetDefaultsForAdd()
                    SetValidation()

                    'Expand to focus node
                    Dim sQueryFolderNode As String = Request.QueryString("folderNode")

                    ' An optional folderNode querystring, in the "F"-prefixed node form,
                    ' preselects the folder for the new document.
                    If Not String.IsNullOrEmpty(sQueryFolderNode) Then
                        Dim rtnFolder As RadTreeNode = TreeFunctions.FindTreeNode(RadTreeFolders, sQueryFolderNode, True, False, 0)
                        If Not rtnFolder Is Nothing Then
                            rtnFolder.Selected = True
                        End If
                    End If

                    WebUIHelper.SetFocus(txtTitle)

            End Select

            'Determine ID of user if not SuperUser and is an Administrator
            If Not user.IsSuperUser AndAlso user.IsAdministrator Then
                hideCurrentUserID.Value = user.ID.ToString
            Else
                hideCurrentUserID.Value = "0"
            End If

        End If

    End Sub

    Private Sub ddlDocumentType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlDocumentType.SelectedIndexChanged


        Dim documentType As String = ddlDocumentType.SelectedItem.Value

        rowCurrentFolder.Visible = True
        cellSubmitFile.InnerText = "Submit File"
        txtUploadedReport.Visible = True


        ASPxPageControl1.TabPages(TabNames.SendTo).Enabled = False  '2
        ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False  '3
        ASPxPageControl1.TabPages(TabNames.DynamicParameters).Enabled = False
        ASPxPageControl1.TabPages(TabNames.DataConnection).Enabled = False
        ASPxPageControl1.TabPages(TabNames.RSExpress).Enabled = False
        ASPxPageControl1.TabPages(TabNames.Usage).Enabled = False

        txtHyperlinkAddress.Text = ""
        txtHyperlinkAddress.Visible = False

        Select Case documentType
            Case "Crystal Report"
                Dim Mode As String = Request.QueryString("Mode")
                If Mode = Nothing Then
                    Mode = "C"
                End If

                Select Case Mode
                    Case "C"
                        'Setup Viewer Options
                        rowDefaultViewer.Visible = True
                        ASPxPageControl1.TabPages(TabNames.SendTo).Enabled = True       '2
                        ASPxPageControl1.TabPages(TabNames.DynamicParameters).Enabled = True
                        ASPxPageControl1.TabPages(TabNames.DataConnection).Enabled = True
                        ASPxPageControl1.TabPages(TabNames.RSExpress).Enabled = True
                        ASPxPageControl1.TabPages(TabNames.Usage).Enabled = True

                        If optViewerCR.Checked Then
                            ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = True   '3
                        Else
                            ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False   '3
                        End If

                    Case Else
                        'Setup Viewer Options
                        rowDefaultViewer.Visible = True
                        ASPxPageControl1.TabPages(TabNames.SendTo).Enabled = False  '  2
                        ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False  '3
                        ASPxPageControl1.TabPages(TabNames.DynamicParameters).Enabled = False
                        ASPxPageControl1.TabPages(TabNames.DataConnection).Enabled = False
                        ASPxPageControl1.TabPages(TabNames.RSExpress).Enabled = False
                        ASPxPageControl1.TabPages(TabNames.Usage).Enabled = False

                End Select

            Case "Dorveno Report"
                Dim Mode As String = Request.QueryString("Mode")
                If Mode = Nothing Then
                    Mode = "C"
                End If

                Select Case Mode

                    Case "C"
                        'Setup Viewer Options
                        rowDefaultViewer.Visible = True
                        ASPxPageControl1.TabPages(TabNames.SendTo).Enabled = True       '2
                        ASPxPageControl1.TabPages(TabNames.DynamicParameters).Enabled = True
                        ASPxPageControl1.TabPages(TabNames.DataConnection).Enabled = True
                        ASPxPageControl1.TabPages(TabNames.RSExpress).Enabled = True
                        ASPxPageControl1.TabPages(TabNames.Usage).Enabled = True

                        If optViewerCR.Checked Then
                            ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = True   '3
                        Else
                            ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False   '3
                        End If

                    Case Else
                        'Setup Viewer Options
                        rowDefaultViewer.Visible = True
                        ASPxPageControl1.TabPages(TabNames.SendTo).Enabled = False      '2
                        ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False   '3
                        ASPxPageControl1.TabPages(TabNames.DynamicParameters).Enabled = False
                        ASPxPageControl1.TabPages(TabNames.DataConnection).Enabled = False
                        ASPxPageControl1.TabPages(TabNames.RSExpress).Enabled = False
                        ASPxPageControl1.TabPages(TabNames.Usage).Enabled = False

                End Select

            Case "Hyperlink"
                rowCurrentFolder.Visible = False
                rowDefaultViewer.Visible = False
                cellSubmitFile.InnerText = "Hyperlink Address"
                txtUploadedReport.Visible = False
                txtHyperlinkAddress.Text = "http://"
                txtHyperlinkAddress.Visible = True

            Case Else
                'Setup Viewer Options
                rowDefaultViewer.Visible = False

        End Select

    End Sub

    ''' <summary>
    ''' Picks the return page in the same order as a save. When no nodeValue was passed, it falls
    ''' back to the last checked folder in the tree, for example "Home.aspx?nodeValue=F12".
    ''' </summary>
    Private Sub ctlCancel_Click(sender As Object, e As EventArgs) Handles ctlCancel.Click
        If Request.QueryString("PrintExport") = "True" Then
            Response.Redirect("PrintExport.aspx", True)
            Exit Sub
        ElseIf Request.QueryString("AdminDashboard") = "True" Then
            Response.Redirect("AdminDashboard.aspx", True)
            Exit Sub
        Else
            Dim sNode As String
            If Not (Request.QueryString("nodeValue") Is Nothing) Then
                sNode = Request.QueryString("nodeValue").ToString
                Response.Redirect("Home.aspx?nodeValue=" & sNode)
            Else
                'Get last folder selected
                Dim folderID As Integer = 0
                For Each docNode As RadTreeNode In RadTreeFolders.CheckedNodes
                    folderID = CInt(docNode.Value.Substring(1))
                Next

                If folderID > 0 Then
                    Response.Redirect("Home.aspx?nodeValue=F" & folderID.ToString)
                Else
                    Response.Redirect("Home.aspx")
                End If
            End If
        End If
    End Sub

#Region " Viewer Options "

    Private Sub LoadWebViewerUsers()
    End Sub

    ''' <summary>
    ''' The WebViewer tab is only available in edit mode with the CR viewer chosen. A missing Mode
    ''' counts as edit, as in Page_Load.
    ''' </summary>
    Private Sub optViewerCR_CheckedChanged(sender As Object, e As EventArgs) Handles optViewerCR.CheckedChanged
        If optViewerCR.Checked Then
            Dim Mode As String = Request.QueryString("Mode")
            If Mode = Nothing Then
                Mode = "C"
            End If

            Select Case Mode
                Case "C"
                    ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = True   '3

                Case Else
                    ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False   '3

            End Select
        Else
            ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False   '3

        End If
    End Sub

    ''' <summary>
    ''' Mirrors the CR handler: choosing PDF always disables the WebViewer tab, and clearing PDF
    ''' re-enables it only in edit mode.
    ''' </summary>
    Private Sub optViewerPDF_CheckedChanged(sender As Object, e As EventArgs) Handles optViewerPDF.CheckedChanged
        If optViewerPDF.Checked Then
            ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False   '3
        Else
            Dim Mode As String = Request.QueryString("Mode")
            If Mode = Nothing Then
                Mode = "C"
            End If

            Select Case Mode
                Case "C"
                    ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = True   '3

                Case Else
                    ASPxPageControl1.TabPages(TabNames.WebViewer).Enabled = False   '3

            End Select
        End If
    End Sub

#End Region

#Region " Dynamic Parameters "
    ''' <summary>
    ''' Reads the ID column of the row whose custom button was pressed, using its visible index, and
    ''' opens that dynamic parameter's edit page.
    ''' </summary>
    Private Sub gridDynamicParameters_CustomButtonCallback(sender As Object, e As ASPxGridViewCustomButtonCallbackEventArgs) Handles gridDynamicParameters.CustomButtonCallback
        Dim id As String = (CType(sender, ASPxGridView).GetRowValues(e.VisibleIndex, "ID")).ToString()
        Response.Redirect("EditDynamicParameter.aspx?ParameterId=" & id)
    End Sub
#End Region

#Region " Data Connection "
    ''' <summary>
    ''' Shows details for the connection picked in the list. The connections come from the Session
    ''' entry PopulateControls stored under "Document" plus the report ID. An item matches when its
    ''' DatabaseConnectionIndex equals the list's SelectedIndex, so the list order must follow the
    ''' connection indexes.
    ''' </summary>
    Private Sub lstReportConnections_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstReportConnections.SelectedIndexChanged
        'Load the report
        Dim myReport As Document = Document.GetDocumentByID(CInt(Request.QueryString("ReportId")))

        If lstReportConnections.SelectedIndex >= 0 Then
            Dim rptConnections As ArrayList
            rptConnections = CType(Session("Document" & CStr(myReport.ID)), ArrayList)

            For Each dbConnection As DatabaseConnectionHelper In rptConnections
                If dbConnection.DatabaseConnectionIndex = lstReportConnections.SelectedIndex Then
                    SetupConnectionName(myReport, dbConnection)
                End If
            Next
        End If
    End Sub

    Private Sub GetConnectionInformationforRS(ByRef myReport As Document)

        Dim rsReport As New DevExpress.XtraReports.UI.XtraReport

        rsReport.LoadLayout(myReport.FilePath)
    End Sub

    ''' <summary>
    ''' Writes an HTML explanation of one report connection into cellConnectionName, chosen by its
    ''' type, with CSS classes marking found and not-found results. For the Access types the server
    ''' name field holds a file path, which is checked on the web server. ODBC checks both a DSN and
    ''' a "CrystalReport" data connection named after it; OLE DB only looks up a data connection
    ''' named after the server. The login checkbox is then set from the stored option and labelled
    ''' with the connection's user ID.
    ''' </summary>
    Private Sub SetupConnectionName(ByRef MyReport As Document, dbConnection As DatabaseConnectionHelper)
        Dim crHelper As New CrystalReportHelper

        Dim connectionMessage As String = ""
        Dim productName As String = ReportConstant.GetReportConstantProductName()

        If Dorveno.RSCommon.IsTraceLogOn() Then
            Dim trace As New EVSATOLog
            trace.WriteComment("EditPublishedReport: SetupConnectionName: Connection Type: " & dbConnection.DatabaseConnectionType)
            trace.Close()
        End If


        Select Case dbConnection.DatabaseConnectionType
            Case "Access", "Access/Excel"
                Dim AccessFileInfo As New FileInfo(dbConnection.DatabaseConnectionServerName)
                connectionMessage = "This report is using an Access database or an Excel file.  Reports using Access databases or Excel files need to have the database/file located in the location listed below.<br /><br />"
                connectionMessage = connectionMessage & $"File Location:<br />{dbConnection.DatabaseConnectionServerName}<br /><br />"
                If AccessFileInfo.Exists Then
                    connectionMessage = connectionMessage & "<span class='AccessDBFound'>The database was found for this report in the above location.</span>"
                Else
                    connectionMessage = connectionMessage & "<span class='AccessDBNotFound'>The database was not found in the above location.<br />This database needs to be moved into the location listed above</span>"
                End If
                cellConnectionName.InnerHtml = connectionMessage

            Case "ODBC", "Subreport - ODBC"
                connectionMessage = "This report is using an ODBC DSN called - " & dbConnection.DatabaseConnectionServerName & ".  This DSN will need to be created on the same server as " & productName & " and will also need a Database Connection created within " & productName & " with the DSN name<br /><br />Below is information on the DSN and the Database Connection<br /><br />"
                If CheckForDSN(dbConnection.DatabaseConnectionServerName) Then
                    connectionMessage = connectionMessage & "<span class='DSNFound'>The DSN was found for this report</span>"
                Else
                    connectionMessage = connectionMessage & "<span class='DSNNotFound'>The DSN was not found for this report and will need to be created for this report to run.</span>"
                End If
                If CheckForDatabaseConnection(dbConnection.DatabaseConnectionServerName) Then
                    connectionMessage = connectionMessage & "<br /><br /><span class='DatabaseConnectionFound'>The database connection was found for this report</span>"
                Else
                    connectionMessage = connectionMessage & "<br /><br /><span class='DatabaseConnectionNotFound'>The database connection was not found for this report.  It will need to be created with the name of the above DSN for the report to be run.</span>"
                End If
                cellConnectionName.InnerHtml = connectionMessage
            Case "OLE DB (ADO)"
                ' When the report names a database, the message asks for a connection with both
                ' server and database; otherwise it asks for the server alone. The lookup below
                ' uses only the server name either way.
                If dbConnection.DatabaseConnectionDatabaseName.Trim.Length > 0 Then
                    connectionMessage = "This report is using a direct connection to the database with a server name of - " & dbConnection.DatabaseConnectionServerName & " and database name of - " & dbConnection.DatabaseConnectionDatabaseName & ".  You will need to create a Database Connection within " & productName & " with the server and database name listed here."
                Else
                    connectionMessage = "This report is using a direct connection to the database with a server name of - " & dbConnection.DatabaseConnectionServerName & ". You will need to create a Database Connection within " & productName & " with the server listed here."
                End If
                If CheckForDatabaseConnection(dbConnection.DatabaseConnectionServerName) Then
                    connectionMessage = connectionMessage & "<br /><br /><span class='DatabaseConnectionFound'>The database connection was found for this report</span>"
                Else
                    connectionMessage = connectionMessage & "<br /><br /><span class='DatabaseConnectionNotFound'>The database connection was not found for this report.  It will need to be created with the name of the above DSN for the report to be run.</span>"
                End If
                cellConnectionName.InnerHtml = connectionMessage
            ' A connection with an empty type is described as unknown, with its server name given
            ' as the data source name.
            Case ""
                connectionMessage = "This report is using an unknown connection.  This data source has a name of " & dbConnection.DatabaseConnectionServerName & ".  You will need to create a Database Connection within " & productName & " with the server name listed here."
                cellConnectionName.InnerHtml = connectionMessage

            Case Else
                connectionMessage = "This report is using a " & dbConnection.DatabaseConnectionType & " connection.  This data source has a name of " & dbConnection.DatabaseConnectionServerName & ".  You will need to create a Database Connection within " & productName & " with the server name listed here."
                cellConnectionName.InnerHtml = connectionMessage
        End Select

        ' Only the exact text "True", as written by btnSave_Click, checks the box; a missing
        ' option leaves it unchecked.
        If DocumentOption.GetOptionValueByReportIDAndDescription(MyReport.ID, "UseUserIDforDatabaseConnection") = "True" Then
            ASPxchkUseLoginforConnection.Checked = True
        Else
            ASPxchkUseLoginforConnection.Checked = False
        End If

        ASPxchkUseLoginforConnection.Text = "Use the Login (" & dbConnection.DatabaseConnectionUserID & ") for the Database Connection"

    End Sub

    ''' <summary>
    ''' Looks up a stored data connection of type "CrystalReport" by the given name; callers pass
    ''' either a DSN or a server name.
    ''' </summary>
    Private Function CheckForDatabaseConnection(ConnectionName As String) As Boolean

        If DataConnection.DatabaseConnectionExistsInDB("CrystalReport", ConnectionName) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Looks for the DSN among the value names under the local machine's ODBC data sources key,
    ''' comparing trimmed, lower-cased names, so " SalesDSN" matches "salesdsn". A missing key
    ''' returns False. Any error while reading is replaced by an ApplicationException, and the key
    ''' is closed in every case.
    ''' </summary>
    Private Function CheckForDSN(DSN As String) As Boolean
        Dim odbcKey As Microsoft.Win32.RegistryKey
        Dim odbcValueNames() As String
        Dim Found As Boolean = False

        odbcKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ODBC\ODBC.INI\ODBC Data Sources", False)

        If Dorveno.RSCommon.IsTraceLogOn() Then
            Dim trace As New EVSATOLog
            trace.WriteComment("EditPublishedReport: CheckForDSN: DSN from Report: " & DSN.Trim)
            trace.Close()
        End If

        Try
            If Not odbcKey Is Nothing Then
                odbcValueNames = odbcKey.GetValueNames()

                Dim i As Integer
                For i = 0 To odbcValueNames.Length - 1

                    If Dorveno.RSCommon.IsTraceLogOn() Then
                        Dim trace As New EVSATOLog
                        trace.WriteComment("EditPublishedReport: CheckForDSN: DSN Value: " & odbcValueNames(i).Trim)
                        trace.Close()
                    End If

                    If odbcValueNames(i).Trim.ToLower = DSN.Trim.ToLower Then
                        Found = True
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            Throw New ApplicationException("Error looking for the ODBC DSN")

        Finally
            If odbcKey IsNot Nothing Then
                odbcKey.Close()
            End If
        End Try

        Return Found

    End Function
#End Region

#End Region

    ''' <summary>
    ''' Returns the report's RSExpress key according to the raw Mode querystring. "C" reads the
    ''' stored key; "A" generates a new one and stores it for DocumentID. A missing or other Mode
    ''' matches neither case and returns an empty string, which also leaves
    ''' CreateRSExpressQuerystring without a Key parameter.
    ''' </summary>
    Public Function CreateRSExpressKey(DocumentID As Integer) As String
        Dim Mode As String = Request.QueryString("Mode")
        Dim QueryValue As String = ""

        Select Case Mode
            Case "C"
                QueryValue = DocumentOption.GetOptionValueByReportIDAndDescription(DocumentID, "RSExpressUniqueKey")

            Case "A"
                QueryValue = NewRSExpressKey()
                DocumentOption.InsertDocumentOption(DocumentID, "RSExpressUniqueKey", QueryValue)
        End Select

        Return QueryValue
    End Function

    ''' <summary>
    ''' Builds the example link shown to the user from the key already in lblRSExpressKey, so that
    ''' label must be set first. Report 42 with key "abc" gives
    ''' "CRViewer.aspx?DocID=42&amp;User=Valid User Name&amp;Key=abc"; without a key the Key
    ''' parameter is left off.
    ''' </summary>
    Public Function CreateRSExpressQuerystring(DocumentID As Integer) As String
        Dim LinkString As String = ""
        If lblRSExpressKey.Text.Trim.Length > 0 Then
            LinkString = "CRViewer.aspx?DocID=" & DocumentID.ToString & "&User=Valid User Name&Key=" & lblRSExpressKey.Text.Trim
        Else
            LinkString = "CRViewer.aspx?DocID=" & DocumentID.ToString & "&User=Valid User Name"
        End If

        Return LinkString
    End Function

    ''' <summary>
    ''' Only replaces the label. The new key is stored when an edit is saved, while in add mode the
    ''' save generates its own key instead.
    ''' </summary>
    Private Sub btnCreateUniqueKey_Click(sender As Object, e As EventArgs) Handles btnCreateUniqueKey.Click
        lblRSExpressKey.Text = NewRSExpressKey()
    End Sub

    ''' <summary>
    ''' Fills 16 bytes from the cryptographic random generator and renders them as hex without
    ''' separators, so the key is always 32 lower-case characters. For example, bytes 0A and FF
    ''' become "0A-FF" and then "0aff".
    ''' </summary>
    Private Shared Function NewRSExpressKey() As String
        Dim keyBytes(15) As Byte
        Using rng As New RNGCryptoServiceProvider()
            rng.GetBytes(keyBytes)
        End Using
        Return BitConverter.ToString(keyBytes).Replace("-", "").ToLowerInvariant()
    End Function

End Class
