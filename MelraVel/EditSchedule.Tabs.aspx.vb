' Edits a scheduled report job: the user picks a document from a folder tree, and the form then
' shows or disables its parts according to the document's report type. The file also stores
' per-format export options, tests pick-list SQL against a stored connection, lists the server's
' printers and prunes a job's run history. Tree node values hold a one-letter type code followed
' by a numeric ID, and the handlers split them apart. Checking a document node sets up roles,
' parameters, alert columns and layout, while folder nodes load their children on demand. The
' current job's ID is read from lblJobID by the alert grid and by history cleanup.
#Region "Imports"

Option Explicit On

Imports System.Data
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports System.IO
Imports RipStoneCommon = Dorveno.Common
Imports FenreNix
Imports DevExpress.Web
Imports System.Linq
Imports Telerik.Web.UI
Imports DevExpress.Web.Data
Imports System.Web.UI.WebControls
Imports System.Collections.Generic

#End Region

Partial Public Class EditSchedule : Inherits System.Web.UI.Page



#Region "Subroutines/Procedure"

    ''' <summary>
    ''' Writes the export settings for the chosen output type as name/value strings keyed to the
    ''' job. Output type 2 stores PDF options, 4 stores CSV options, and 9 or 12 store Excel
    ''' options. Any other type stores nothing. Check boxes are stored through Boolean.ToString, so
    ''' the values read "True" or "False".
    ''' </summary>
    Private Sub SaveExportOptions(ByVal jobID As Integer)

        Select Case CInt(cboOutputType.SelectedItem.Value)
            Case 2 'Acrobat
                ScheduleOption.InsertScheduleOption(jobID, "PDF_UseExportOptions", chkUsePDFExportOptions.Checked.ToString())

                ' With the "All" range chosen, From and To are stored as "0" so the keys always
                ' exist. With "FromTo" chosen, the text box contents are stored exactly as typed.
                If radioPDFPageRangeAll.Checked Then
                    ScheduleOption.InsertScheduleOption(jobID, "PDF_PageRange", "ALL")
                    ScheduleOption.InsertScheduleOption(jobID, "PDF_PageRangeFrom", "0")
                    ScheduleOption.InsertScheduleOption(jobID, "PDF_PageRangeTo", "0")
                Else
                    ScheduleOption.InsertScheduleOption(jobID, "PDF_PageRange", "FromTo")
                    ScheduleOption.InsertScheduleOption(jobID, "PDF_PageRangeFrom", ASPxtxtPDFPageRangeFrom.Text)
                    ScheduleOption.InsertScheduleOption(jobID, "PDF_PageRangeTo", ASPxtxtPDFPageRangeTo.Text)
                End If

                If ASPxchkPDFCreateBookmarks.Checked Then
                    ScheduleOption.InsertScheduleOption(jobID, "PDF_CreateBookmarks", "True")
                Else
                    ScheduleOption.InsertScheduleOption(jobID, "PDF_CreateBookmarks", "False")
                End If
            Case 4 'CSV
                ScheduleOption.InsertScheduleOption(jobID, "CSV_UseExportOptions", chkUseCSVExportOptions.Checked.ToString())
                ScheduleOption.InsertScheduleOption(jobID, "CSV_Delimiter", txtDelimiter.Text)
                ScheduleOption.InsertScheduleOption(jobID, "CSV_Separator", txtSeparator.Text)

                ' Any mode other than "Legacy" is stored as "Standard".
                If cboMode.SelectedItem.Value.ToString = "Legacy" Then
                    ScheduleOption.InsertScheduleOption(jobID, "CSV_ExportMode", "Legacy")
                Else
                    ScheduleOption.InsertScheduleOption(jobID, "CSV_ExportMode", "Standard")
                End If


                ' Each section option has three states. The isolate check box matters only when
                ' the export radio is checked; otherwise "DoNotExport" is stored whatever the box
                ' says.
                If radioCSVReportExport.Checked Then
                    If chkCSVReportIsolate.Checked Then
                        ScheduleOption.InsertScheduleOption(jobID, "CSV_ReportSectionOption", "ExportIsolated")
                    Else
                        ScheduleOption.InsertScheduleOption(jobID, "CSV_ReportSectionOption", "Export")
                    End If
                Else
                    ScheduleOption.InsertScheduleOption(jobID, "CSV_ReportSectionOption", "DoNotExport")
                End If

                If radioCSVGroupExport.Checked Then
                    If chkCSVGroupIsolate.Checked Then
                        ScheduleOption.InsertScheduleOption(jobID, "CSV_GroupSectionOption", "ExportIsolated")
                    Else
                        ScheduleOption.InsertScheduleOption(jobID, "CSV_GroupSectionOption", "Export")
                    End If
                Else
                    ScheduleOption.InsertScheduleOption(jobID, "CSV_GroupSectionOption", "DoNotExport")
                End If

            Case 9, 12 'Excel
                ScheduleOption.InsertScheduleOption(jobID, "Excel_UseExportOptions", chkUseExcelExportOptions.Checked.ToString())
                ' Per-object column width stores an area type, while constant width stores the
                ' width text instead. The flags after this If are stored in either mode.
                If optColumnWidthObject.Checked Then
                    ScheduleOption.InsertScheduleOption(jobID, "Excel_UseConstantColumnWidth", "False")

                    Dim exportAreaType As String = String.Empty

                    ' If no area is selected, the empty string falls through to Case Else and
                    ' "Invalid" is stored.
                    If Not ASPxcboExcelAreaType.SelectedItem Is Nothing Then
                        exportAreaType = ASPxcboExcelAreaType.SelectedItem.Value.ToString()
                    End If

                    Select Case exportAreaType
                        Case "Detail"
                            ScheduleOption.InsertScheduleOption(jobID, "Excel_ExportAreaType", "Detail")
                        Case "GroupFooter"
                            ScheduleOption.InsertScheduleOption(jobID, "Excel_ExportAreaType", "GroupFooter")
                        Case "GroupHeader"
                            ScheduleOption.InsertScheduleOption(jobID, "Excel_ExportAreaType", "GroupHeader")
                        Case "PageFooter"
                            ScheduleOption.InsertScheduleOption(jobID, "Excel_ExportAreaType", "PageFooter")
                        Case "PageHeader"
                            ScheduleOption.InsertScheduleOption(jobID, "Excel_ExportAreaType", "PageHeader")
                        Case "ReportFooter"
                            ScheduleOption.InsertScheduleOption(jobID, "Excel_ExportAreaType", "ReportFooter")
                        Case "ReportHeader"
                            ScheduleOption.InsertScheduleOption(jobID, "Excel_ExportAreaType", "ReportHeader")
                        Case Else
                            ScheduleOption.InsertScheduleOption(jobID, "Excel_ExportAreaType", "Invalid")
                    End Select

                Else
                    ScheduleOption.InsertScheduleOption(jobID, "Excel_UseConstantColumnWidth", "True")
                    ScheduleOption.InsertScheduleOption(jobID, "Excel_ConstantColumnWidth", txtConstantColumnWidth.Text)
                End If

                ScheduleOption.InsertScheduleOption(jobID, "Excel_ExportObjectFormatting", chkExportObjectFormatting.Checked.ToString())
                ScheduleOption.InsertScheduleOption(jobID, "Excel_ExportImages", chkExportImages.Checked.ToString())
                ScheduleOption.InsertScheduleOption(jobID, "Excel_UseWorksheetFunctionsForSummaries", chkUseWorksheetFunctions.Checked.ToString())
                ScheduleOption.InsertScheduleOption(jobID, "Excel_MaintainRelativeObjectPosition", chkMaintainRelativeObjectPosition.Checked.ToString())
                ScheduleOption.InsertScheduleOption(jobID, "Excel_MaintainColumnAlignment", chkMaintainColumnAlignment.Checked.ToString())
                ScheduleOption.InsertScheduleOption(jobID, "Excel_ExportPageHeaderAndPageFooter", chkExportPageHeaderFooter.Checked.ToString())
                ScheduleOption.InsertScheduleOption(jobID, "Excel_SimplifyPageHeaders", chkSimplifyPageHeaders.Checked.ToString())
                ScheduleOption.InsertScheduleOption(jobID, "Excel_ShowGroupOutlines", chkShowGroupOutlines.Checked.ToString())

        End Select

    End Sub

    ''' <summary>
    ''' Shows, hides, enables and disables rows, tabs and the Save button to suit the document's
    ''' report type. A DocumentID of zero or less, or a report type matching none of the cases,
    ''' leaves the form as it was. The match ignores case because of ToLower.
    ''' </summary>
    Private Sub SetFormForDocumentType(ByVal DocumentID As Integer)

        If DocumentID > 0 Then
            Select Case Document.GetDocumentByID(DocumentID).ReportType.ToLower
                ' Hyperlink documents get the not-supported row, and every tab from 2 to 7 is
                ' disabled along with Save. Tab 0 is left in whatever state it already had.
                Case "hyperlink"
                    NotSupportedRow.Visible = True
                    JobIDRow.Visible = False
                    JobDescriptionRow.Visible = False
                    RoleListRow.Visible = False
                    OutputFormatRow.Visible = False
                    DisableLiveDataRow.Visible = False
                    ASPxPageControl1.TabPages(1).Enabled = True
                    ASPxPageControl1.TabPages(2).Enabled = False
                    ASPxPageControl1.TabPages(3).Enabled = False
                    ASPxPageControl1.TabPages(4).Enabled = False
                    ASPxPageControl1.TabPages(5).Enabled = False
                    ASPxPageControl1.TabPages(6).Enabled = False
                    ASPxPageControl1.TabPages(7).Enabled = False
                    PrinterRow.Visible = False
                    btnSave.Enabled = False

                Case "crystal report"
                    'OK

                    NotSupportedRow.Visible = False
                    JobIDRow.Visible = True
                    JobDescriptionRow.Visible = True
                    RoleListRow.Visible = True
                    OutputFormatRow.Visible = True
                    DisableLiveDataRow.Visible = True
                    ASPxPageControl1.TabPages(0).Enabled = True
                    ASPxPageControl1.TabPages(1).Enabled = True
                    ASPxPageControl1.TabPages(2).Enabled = True
                    ASPxPageControl1.TabPages(3).Enabled = True
                    ASPxPageControl1.TabPages(4).Enabled = True
                    ASPxPageControl1.TabPages(5).Enabled = True
                    ASPxPageControl1.TabPages(6).Enabled = True
                    ASPxPageControl1.TabPages(7).Enabled = True
                    PrinterRow.Visible = True
                    btnSave.Enabled = True

                ' Office and PDF documents hide the output-format and printer rows and disable
                ' tabs 3 and 6, but they can still be saved.
                Case "acrobat", "word", "excel", "powerpoint"
                    NotSupportedRow.Visible = False
                    JobIDRow.Visible = True
                    JobDescriptionRow.Visible = True
                    RoleListRow.Visible = True
                    OutputFormatRow.Visible = False
                    DisableLiveDataRow.Visible = True
                    tabSchedule.Enabled = True
                    ASPxPageControl1.TabPages(0).Enabled = True
                    ASPxPageControl1.TabPages(1).Enabled = True
                    ASPxPageControl1.TabPages(2).Enabled = True
                    ASPxPageControl1.TabPages(3).Enabled = False
                    ASPxPageControl1.TabPages(4).Enabled = True
                    ASPxPageControl1.TabPages(5).Enabled = True
                    ASPxPageControl1.TabPages(6).Enabled = False
                    ASPxPageControl1.TabPages(7).Enabled = True
                    PrinterRow.Visible = False
                    btnSave.Enabled = True

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Binds the alert column combo to the columns read from a Crystal report. For any other report
    ''' type the combo keeps its previous items.
    ''' </summary>
    Private Sub PopulateAlertColumnList(ByVal ReportID As Integer)

        Dim myDoc As Document = Document.GetDocumentByID(ReportID)

        Select Case myDoc.ReportType.ToLower
            Case "crystal report"
                Dim reportColumns As New CrystalReportColumnCollection(myDoc)
                cboAlertColumnList.DataSource = reportColumns.Columns
                cboAlertColumnList.DataBind()
        End Select
    End Sub

    ''' <summary>
    ''' Fills the column list and then preselects the stored column. A Nothing or empty column name,
    ''' or one missing from the list, leaves nothing selected by this call.
    ''' </summary>
    Private Sub PopulateAlertColumnList(ByVal ReportID As Integer, ByVal AlertTableColumn As String)
        PopulateAlertColumnList(ReportID)

        If AlertTableColumn <> Nothing Then
            Dim li As ListEditItem = cboAlertColumnList.Items.FindByValue(AlertTableColumn)
            If li IsNot Nothing Then
                li.Selected = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Caches the operator rows in _dsOperators as well as returning them. GetSelectedOperator
    ''' reads that field, so this must run first in the same request.
    ''' </summary>
    Protected Function PopulateOperatorList() As DataSet

        _dsOperators = GeneralSQL.GetDataSet("SELECT * FROM Operators ORDER BY SortOrder")

        Return _dsOperators

    End Function

    ''' <summary>
    ''' Returns the zero-based row index of the first operator equal to rowOperator. For example, a
    ''' match in the third row returns 2. With no match the result is 0, the same as a match on the
    ''' first row, so an unknown operator selects the first entry.
    ''' </summary>
    Protected Function GetSelectedOperator(ByVal rowOperator As String) As Integer

        Dim drv As DataRow
        Dim iRow As Integer = 0
        Dim iSelected As Integer = 0

        For Each drv In _dsOperators.Tables(0).Rows
            If rowOperator = drv("Operator").ToString() Then
                iSelected = iRow
                Exit For
            End If

            iRow += 1
        Next

        Return iSelected

    End Function

    ''' <summary>
    ''' Stamps the current job's ID onto new and edited alert rows. This ties each alert to the job
    ''' whose ID is shown in lblJobID.
    ''' </summary>
    Private Sub grdAlerts_RowInserting(sender As Object, e As ASPxDataInsertingEventArgs) Handles grdAlerts.RowInserting
        e.NewValues("jobID") = lblJobID.Text
    End Sub
    Private Sub grdAlerts_RowUpdating(sender As Object, e As ASPxDataUpdatingEventArgs) Handles grdAlerts.RowUpdating
        e.NewValues("jobID") = lblJobID.Text
    End Sub


    ''' <summary>
    ''' Fills the printer drop-down with a blank first entry followed by every printer installed on
    ''' the machine running the page. If enumeration fails, the failure is logged and the list keeps
    ''' whatever was added before the error.
    ''' </summary>
    Private Sub LoadPrinters()
        Try
            ddlPrinters.Items.Add("")

            Dim iCount As Integer
            Dim iLoop As Integer
            Dim sPrinter As String

            iCount = PrinterSettings.InstalledPrinters.Count - 1
            iLoop = 0
            Do While iLoop <= iCount
                sPrinter = PrinterSettings.InstalledPrinters(iLoop)

                ddlPrinters.Items.Add(sPrinter)
                iLoop = iLoop + 1
            Loop
        Catch exp As System.Exception
            Dim l As New EVSATOLog
            l.WriteEntry("EditSchedule.LoadPrinters", "Exception", exp.Message)
            l.WriteEntry("EditSchedule.LoadPrinters", "StackTrace", exp.StackTrace)
            l.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Copies the chosen printer name into txtPrinter. Choosing the blank entry clears it.
    ''' </summary>
    Private Sub ddlPrinters_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlPrinters.SelectedIndexChanged
        Me.txtPrinter.Text = ddlPrinters.SelectedItem.Text
    End Sub

    ''' <summary>
    ''' The node value is split into a type letter and an ID. The parent's value is parsed the same
    ''' way, so the checked node must have a parent whose value follows this format.
    ''' </summary>
    Private Sub RadTreeFolders_NodeCheck(o As Object, e As RadTreeNodeEventArgs) Handles RadTreeFolders.NodeCheck
        Dim nodeValue As String = e.Node.Value
        Dim nodeID As Integer = CInt(nodeValue.Substring(1))
        Dim parentID As Integer = CInt(e.Node.ParentNode.Value.Substring(1))
        Dim nodeTypeCode As String = nodeValue.Substring(0, 1)

        ' A document node is kept as the only checked node. Then the role lists are loaded from
        ' its parent folder, and the parameters, alert columns and form layout are set up for the
        ' document.
        If nodeTypeCode = "D" Then
            Dim treeNode As RadTreeNode
            For Each treeNode In RadTreeFolders.CheckedNodes
                If treeNode.Value <> nodeValue Then
                    treeNode.Checked = False
                End If
            Next
            PopulateRoleList(parentID)
            PopulateEmailRoles(parentID, 0)
            SetParameters()
            PopulateAlertColumnList(nodeID)
            SetFormForDocumentType(nodeID)

        Else
            ' Checking a folder does not leave it checked. Instead, the folder is expanded for the
            ' session user.
            Dim treeNode As RadTreeNode
            For Each treeNode In RadTreeFolders.CheckedNodes
                If treeNode.Value = nodeValue Then
                    treeNode.Checked = False
                End If
            Next
            Dim user As New User
            Try
                user = CType(Session("RSUser"), User)
                ' A missing session user raises a NullReferenceException here. The Catch sends
                ' that case, like a user without any of the three roles, to the error page.
                If user.IsSuperUser = False AndAlso user.IsAdministrator = False AndAlso user.IsScheduler = False Then
                    Response.Redirect("ApplicationError.aspx?Error=021&Page=EditSchedule.aspx")
                End If

            Catch ex As Exception
                Response.Redirect("ApplicationError.aspx?Error=021&Page=EditSchedule.aspx")
            End Try

            TreeFunctions.ExpandNode(e, True, user.ID, False, False)
        End If
    End Sub

    Private Sub RadTreeFolders_NodeClick(o As Object, e As RadTreeNodeEventArgs) Handles RadTreeFolders.NodeClick
        Dim user As User = CType(Session("RSUser"), User)
        Dim node As RadTreeNode = e.Node

        ' Document and Dorveno nodes have no children to load. Any other node is a folder
        ' whose ID follows the type letter.
        If node.Category = "Document" Or node.Category = "Dorveno" Then
        Else
            Dim folderID As Integer = CInt(node.Value.Substring(1))
            TreeFunctions.LoadDocumentNodes(node, folderID, user.ID, False)
            node.Expanded = True
        End If
    End Sub

    ''' <summary>
    ''' Loads the documents of a non-document node when it expands. Unlike the click handler, it
    ''' does not set Expanded itself.
    ''' </summary>
    Private Sub RadTreeFolders_NodeExpand(o As Object, e As RadTreeNodeEventArgs) Handles RadTreeFolders.NodeExpand
        Dim user As User = CType(Session("RSUser"), User)
        Dim node As RadTreeNode = e.Node

        If node.Category = "Document" Or node.Category = "Dorveno" Then
        Else
            Dim folderID As Integer = CInt(node.Value.Substring(1))
            TreeFunctions.LoadDocumentNodes(node, folderID, user.ID, False)
        End If
    End Sub

    ''' <summary>
    ''' Binds the external parameter connection list to the pick-list connections.
    ''' </summary>
    Private Sub PopulateDataSourceList()
        Dim connections As List(Of DataConnection) = DataConnection.GetPickListConnections()

        ddlExternalParamConnection.DataSource = connections
        ddlExternalParamConnection.DataBind()
    End Sub
    ''' <summary>
    ''' Fills the list and then preselects ConnectionID. An ID that matches no item leaves the
    ''' list's default selection in place.
    ''' </summary>
    Private Sub PopulateDataSourceList(ConnectionID As String)
        PopulateDataSourceList()

        Dim li As System.Web.UI.WebControls.ListItem = ddlExternalParamConnection.Items.FindByValue(ConnectionID)
        If li IsNot Nothing Then
            li.Selected = True
        End If
    End Sub


    ''' <summary>
    ''' Runs the pick-list SQL against the selected connection and fills ddlTestParams with the
    ''' first column of each row. A row ("Sales", 5), for example, gives an item whose text and
    ''' value are both "Sales". Any failure is shown in ctlTestError and logged together with the
    ''' SQL.
    ''' </summary>
    Private Sub btnTestParams_Click(sender As Object, e As EventArgs) Handles btnTestParams.Click
        Dim dynamicParameter As New DynamicParameter()
        Try
            dynamicParameter.ConnectionID = CInt(Me.ddlExternalParamConnection.SelectedItem.Value)
            ' The error area is reset to a non-breaking space so that an earlier message does not
            ' linger after a successful run.
            ctlTestError.InnerHtml = "&nbsp;"

            If Dorveno.RSCommon.IsTraceLogOn() Then
                Dim l As New EVSATOLog
                l.WriteComment("Starting External Parameter Test")
                l.WriteEntry("dynamicParameter.GetConnectString()", "ConnectionID", dynamicParameter.ConnectionID.ToString())
                l.Close()
            End If


            Dim sSQL As String = txtExternalParamSQL.Text

            Dim ds As DataSet

            ' Only OLEDB and ODBC providers are handled. For any other provider type nothing runs,
            ' and the old test items are not cleared.
            If dynamicParameter.ProviderType = "OLEDB" Then
                ds = GeneralSQL.GetDataSetOleDb(dynamicParameter.ConnectString, sSQL)

                ddlTestParams.Items.Clear()

                If ds.Tables(0).Rows.Count > 0 Then
                    For Each drv As DataRow In ds.Tables(0).Rows
                        Dim li As New System.Web.UI.WebControls.ListItem
                        li.Text = drv(0).ToString
                        li.Value = drv(0).ToString
                        ddlTestParams.Items.Add(li)
                    Next
                Else
                    ctlTestError.InnerHtml = "There was no data found.  More information can be found in the trace log files"
                End If

            ElseIf dynamicParameter.ProviderType = "ODBC" Then
                ds = GeneralSQL.GetDataSetODBC(dynamicParameter.ConnectString, sSQL)

                ddlTestParams.Items.Clear()

                If ds.Tables(0).Rows.Count > 0 Then
                    For Each drv As DataRow In ds.Tables(0).Rows
                        Dim li As New System.Web.UI.WebControls.ListItem
                        li.Text = drv(0).ToString
                        li.Value = drv(0).ToString
                        ddlTestParams.Items.Add(li)
                    Next
                Else
                    ctlTestError.InnerHtml = "There was no data found.  More information can be found in the trace log files"
                End If

            End If


        Catch ex As Exception
            ctlTestError.InnerHtml = ex.Message

            Dim l As New EVSATOLog
            l.WriteEntry("btnTestPickList_Click()", "SQL", txtExternalParamSQL.Text)
            l.WriteEntry("btnTestPickList_Click()", "Exception", ex.Message)
            l.WriteEntry("btnTestPickList_Click()", "StackTrace", ex.StackTrace)
            l.Close()
        End Try

    End Sub


    ''' <summary>
    ''' Loads the document's Crystal file from a temporary copy and walks its parameter fields.
    ''' Boolean, Date and DateTime parameters are skipped, and String and other kinds go on to read
    ''' their default-value count. Load errors are logged, not raised.
    ''' </summary>
    Private Sub GetReportParameters(reportID As Integer)

        Dim doc As Document = Document.GetDocumentByID(reportID)
        Dim rpt As New ReportDocument

        Try
            If Dorveno.RSCommon.IsTraceLogOn() Then
                Dim l As New EVSATOLog
                l.WriteComment("Open Crystal file to get report parameters")
                l.WriteEntry("EditSchedule.aspx.GetReportParameter()", "Open File", doc.FilePath)
                l.Close()
            End If
            rpt.Load(doc.FilePath, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)

            For Each prm As ParameterFieldDefinition In rpt.DataDefinition.ParameterFields
                Select Case prm.ParameterValueKind
                    Case CrystalDecisions.Shared.ParameterValueKind.BooleanParameter
                        Continue For
                    Case CrystalDecisions.Shared.ParameterValueKind.DateParameter
                        Continue For
                    Case CrystalDecisions.Shared.ParameterValueKind.StringParameter

                    Case CrystalDecisions.Shared.ParameterValueKind.DateTimeParameter
                        Continue For
                End Select

                Dim cnt As Integer = prm.DefaultValues.Count

            Next

        Catch ex As Exception
            Dim l As New EVSATOLog
            l.WriteComment("Unable to get Crystal Report parameters")
            l.WriteEntry("EditDynamicParameters.aspx.PopulateCrystalParameterList()", "Open File", doc.FilePath)
            l.WriteEntry("EditDynamicParameters.aspx.PopulateCrystalParameterList()", "Exception", ex.Message)
            l.WriteEntry("EditDynamicParameters.aspx.PopulateCrystalParameterList()", "StackTrace", ex.StackTrace)

            l.Close()

        Finally
            ' The report is always closed and disposed, even after a failure, to release the
            ' loaded file. A garbage collection is then forced.
            If rpt IsNot Nothing Then
                rpt.Close()
                rpt.Dispose()
            End If
            System.GC.Collect()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes stored run history for the job shown in lblJobID. The limit comes from the config
    ''' value "ScheduleHistoryDuration" (default "30"), and the on-page text box overrides it. The
    ''' history type comes from the common setting unless the drop-down gives a non-blank value.
    ''' </summary>
    Private Sub btnCleanHistory_Click(sender As Object, e As EventArgs) Handles btnCleanHistory.Click
        Dim historyDurationStr As String = RipStoneCommon.Utilities.GetDorvenoConfigStringValue("ScheduleHistoryDuration", "30")
        Dim _maxRecords As Integer = 0
        Dim _historyType As String = Dorveno.RSCommon.GetScheduleHistoryType()

        If historyDurationStr.Trim.Length > 0 Then _maxRecords = CInt(historyDurationStr)

        'if parameter was entered in the UI, see if it overrides the config file setting
        If txtScheduleHistoryDuration.Text.Trim.Length > 0 Then
            ' A non-numeric override ends the handler without deleting anything.
            If Not Integer.TryParse(txtScheduleHistoryDuration.Text, _maxRecords) Then Exit Sub
        End If

        If ddlScheduleHistoryType.SelectedItem IsNot Nothing Then
            If ddlScheduleHistoryType.SelectedItem.Value.Trim.Length > 0 Then
                _historyType = ddlScheduleHistoryType.SelectedItem.Value
            End If
        End If


        Dim deleteHistoryBeforeDate As DateTime = DateTime.MinValue
        Dim maxItems As Integer = 0
        Dim counter As Integer = 0

        ' In "items" mode the number is a count to keep. In "days" mode it is an age: with 30, the
        ' cutoff is 30 days before now.
        If _historyType = "items" Then
            maxItems = _maxRecords
        ElseIf _historyType = "days" Then
            deleteHistoryBeforeDate = Now.AddDays(-_maxRecords)
        End If

        ' "off" skips cleanup. Any type other than "items" or "days" walks the list but deletes
        ' nothing. An empty job ID also skips cleanup.
        If _historyType <> "off" Then
            If lblJobID.Text.Trim.Length > 0 Then
                Dim histories As List(Of FenreNix.ScheduleHistory) = FenreNix.ScheduleHistory.GetScheduleHistoryByJobID(CInt(lblJobID.Text))

                ' In items mode the first maxItems entries, in the order the list returns them,
                ' are kept. With maxItems 30 and 35 entries, entries 31 to 35 are deleted. In days
                ' mode every entry that started before the cutoff is deleted.
                For Each history As FenreNix.ScheduleHistory In histories
                    If _historyType = "items" Then
                        counter = counter + 1

                        If counter > maxItems Then
                            FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(history.HistoryID)
                        End If

                    ElseIf _historyType = "days" Then
                        If history.StartTime < deleteHistoryBeforeDate Then
                            FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(history.HistoryID)
                        End If
                    End If
                Next
            End If

        End If
    End Sub

#End Region



End Class
