' Fills the schedule editing page's controls from stored settings or from defaults.
' PopulateExportOptions copies CSV, Excel and PDF export settings from a key/value dictionary into
' checkboxes, radio buttons, text boxes and combo items, and it only touches controls whose keys
' are present. SetDefaultsForAdd prepares a blank schedule: it hides every frequency panel,
' preselects the current time and sets FTP and output defaults. When the query string names a tree
' node, it also loads roles, email roles and report parameters for that node's parent folder.
' PopulateFrequencyList shows the panel matching a frequency, and the two PopulateRoleList
' overloads bind roles for a folder and can select one. The SetParameters overloads load report
' parameters for the checked tree nodes, optionally seeding them first with values saved for a
' job.
Imports System.Data
Imports System.Web.UI.WebControls
Imports DevExpress.Web
Imports DevExpress.XtraReports.Parameters
Imports FenreNix
Imports Telerik.Web.UI

Partial Public Class EditSchedule
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Maps saved export settings onto the export controls. Each setting is optional: when its key
    ''' is absent, the matching control keeps whatever state it already had, so a partial dictionary
    ''' is accepted. Boolean settings are stored as text and compared with "True", and any other
    ''' stored text unchecks the box.
    ''' </summary>
    Private Sub PopulateExportOptions(dicScheduleOptions As Collections.Specialized.ListDictionary)
        If dicScheduleOptions.Contains("CSV_UseExportOptions") = True Then
            If dicScheduleOptions("CSV_UseExportOptions").ToString() = "True" Then
                chkUseCSVExportOptions.Checked = True
            Else
                chkUseCSVExportOptions.Checked = False
            End If
        End If

        If dicScheduleOptions.Contains("CSV_Delimiter") = True Then
            txtDelimiter.Text = dicScheduleOptions("CSV_Delimiter").ToString()
        End If

        If dicScheduleOptions.Contains("CSV_Separator") = True Then
            txtSeparator.Text = dicScheduleOptions("CSV_Separator").ToString()
        End If

        Dim csvMode As String = String.Empty
        If dicScheduleOptions.Contains("CSV_ExportMode") = True Then
            csvMode = dicScheduleOptions("CSV_ExportMode").ToString()
            ' A blank or whitespace-only mode skips the search. Otherwise the first item whose
            ' value text equals the stored mode exactly is selected, and a mode with no matching
            ' item leaves the combo untouched.
            If csvMode.Trim().Length > 0 Then
                For Each li As ListEditItem In cboMode.Items
                    If li.Value.ToString() = csvMode Then
                        li.Selected = True
                        Exit For
                    End If
                Next
            End If
        End If

        If dicScheduleOptions.Contains("CSV_ReportSectionOption") = True Then
            ' The stored section option drives three controls together. "ExportIsolated" checks
            ' both the isolate box and the export radio, "Export" checks only the export radio,
            ' and "DoNotExport" checks only the do-not-export radio. An unrecognized value leaves
            ' all three unchanged.
            Select Case dicScheduleOptions("CSV_ReportSectionOption").ToString()
                Case "ExportIsolated"
                    chkCSVReportIsolate.Checked = True
                    radioCSVReportExport.Checked = True
                    radioCSVReportDoNotExport.Checked = False
                Case "Export"
                    chkCSVReportIsolate.Checked = False
                    radioCSVReportExport.Checked = True
                    radioCSVReportDoNotExport.Checked = False
                Case "DoNotExport"
                    chkCSVReportIsolate.Checked = False
                    radioCSVReportExport.Checked = False
                    radioCSVReportDoNotExport.Checked = True
            End Select
        End If

        If dicScheduleOptions.Contains("CSV_GroupSectionOption") = True Then
            ' Same three-way mapping as the report section, applied to the group section controls.
            Select Case dicScheduleOptions("CSV_GroupSectionOption").ToString()
                Case "ExportIsolated"
                    chkCSVGroupIsolate.Checked = True
                    radioCSVGroupExport.Checked = True
                    radioCSVGroupDoNotExport.Checked = False
                Case "Export"
                    chkCSVGroupIsolate.Checked = False
                    radioCSVGroupExport.Checked = True
                    radioCSVGroupDoNotExport.Checked = False
                Case "DoNotExport"
                    chkCSVGroupIsolate.Checked = False
                    radioCSVGroupExport.Checked = False
                    radioCSVGroupDoNotExport.Checked = True
            End Select
        End If

        If dicScheduleOptions.Contains("Excel_UseExportOptions") = True Then
            If dicScheduleOptions("Excel_UseExportOptions").ToString() = "True" Then
                chkUseExcelExportOptions.Checked = True
            Else
                chkUseExcelExportOptions.Checked = False
            End If
        End If

        If dicScheduleOptions.Contains("Excel_UseConstantColumnWidth") = True Then
            ' Only the exact text "False" selects object-based column widths, and only in that
            ' case is the stored export area type applied. Any other value, including "True",
            ' selects a constant width and loads the stored width text instead.
            If dicScheduleOptions("Excel_UseConstantColumnWidth").ToString() = "False" Then
                optColumnWidthObject.Checked = True
                optConstantColumnWidth.Checked = False

                Dim excelExportAreaType As String = String.Empty
                If dicScheduleOptions.Contains("Excel_ExportAreaType") = True Then
                    excelExportAreaType = dicScheduleOptions("Excel_ExportAreaType").ToString()

                    If excelExportAreaType.Trim().Length > 0 Then
                        ' As with the CSV mode, the first area type whose value matches exactly is
                        ' selected, and no match leaves the combo as it was.
                        For Each li As ListEditItem In ASPxcboExcelAreaType.Items
                            If li.Value.ToString() = excelExportAreaType Then
                                li.Selected = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            Else
                optColumnWidthObject.Checked = False
                optConstantColumnWidth.Checked = True

                If dicScheduleOptions.Contains("Excel_ConstantColumnWidth") = True Then
                    txtConstantColumnWidth.Text = dicScheduleOptions("Excel_ConstantColumnWidth").ToString()
                End If
            End If

        End If

        If dicScheduleOptions.Contains("Excel_ExportObjectFormatting") = True Then
            If dicScheduleOptions("Excel_ExportObjectFormatting").ToString() = "True" Then
                chkExportObjectFormatting.Checked = True
            Else
                chkExportObjectFormatting.Checked = False
            End If
        End If

        If dicScheduleOptions.Contains("Excel_ExportImages") = True Then
            If dicScheduleOptions("Excel_ExportImages").ToString() = "True" Then
                chkExportImages.Checked = True
            Else
                chkExportImages.Checked = False
            End If
        End If

        If dicScheduleOptions.Contains("Excel_UseWorksheetFunctionsForSummaries") = True Then
            If dicScheduleOptions("Excel_UseWorksheetFunctionsForSummaries").ToString() = "True" Then
                chkUseWorksheetFunctions.Checked = True
            Else
                chkUseWorksheetFunctions.Checked = False
            End If
        End If

        If dicScheduleOptions.Contains("Excel_MaintainRelativeObjectPosition") = True Then
            If dicScheduleOptions("Excel_MaintainRelativeObjectPosition").ToString() = "True" Then
                chkMaintainRelativeObjectPosition.Checked = True
            Else
                chkMaintainRelativeObjectPosition.Checked = False
            End If
        End If

        If dicScheduleOptions.Contains("Excel_MaintainColumnAlignment") = True Then
            If dicScheduleOptions("Excel_MaintainColumnAlignment").ToString() = "True" Then
                chkMaintainColumnAlignment.Checked = True
            Else
                chkMaintainColumnAlignment.Checked = False
            End If
        End If

        If dicScheduleOptions.Contains("Excel_ExportPageHeaderAndPageFooter") = True Then
            If dicScheduleOptions("Excel_ExportPageHeaderAndPageFooter").ToString() = "True" Then
                chkExportPageHeaderFooter.Checked = True
            Else
                chkExportPageHeaderFooter.Checked = False
            End If
        End If

        If dicScheduleOptions.Contains("Excel_SimplifyPageHeaders") = True Then
            If dicScheduleOptions("Excel_SimplifyPageHeaders").ToString() = "True" Then
                chkSimplifyPageHeaders.Checked = True
            Else
                chkSimplifyPageHeaders.Checked = False
            End If
        End If

        If dicScheduleOptions.Contains("Excel_ShowGroupOutlines") = True Then
            If dicScheduleOptions("Excel_ShowGroupOutlines").ToString() = "True" Then
                chkShowGroupOutlines.Checked = True
            Else
                chkShowGroupOutlines.Checked = False
            End If
        End If

        If dicScheduleOptions.Contains("PDF_UseExportOptions") Then
            If dicScheduleOptions("PDF_UseExportOptions").ToString() = "True" Then
                chkUsePDFExportOptions.Checked = True
            Else
                chkUsePDFExportOptions.Checked = False
            End If
        End If

        If dicScheduleOptions.Contains("PDF_PageRange") Then
            ' "ALL" selects the whole-document range. Any other stored value selects the From/To
            ' range and copies whichever of the two bounds are stored, as raw text.
            If dicScheduleOptions("PDF_PageRange").ToString() = "ALL" Then
                radioPDFPageRangeAll.Checked = True
            Else
                radioPDFPageRangeFromTo.Checked = True

                If dicScheduleOptions.Contains("PDF_PageRangeFrom") Then
                    ASPxtxtPDFPageRangeFrom.Text = dicScheduleOptions("PDF_PageRangeFrom").ToString()
                End If

                If dicScheduleOptions.Contains("PDF_PageRangeTo") Then
                    ASPxtxtPDFPageRangeTo.Text = dicScheduleOptions("PDF_PageRangeTo").ToString()
                End If
            End If
        End If

        If dicScheduleOptions.Contains("PDF_CreateBookmarks") Then
            ' This only ever checks the box; a stored value other than "True" leaves it in its
            ' current state.
            If dicScheduleOptions("PDF_CreateBookmarks").ToString() = "True" Then
                ASPxchkPDFCreateBookmarks.Checked = True
            End If
        End If


    End Sub

    ''' <summary>
    ''' Walks every checked folder-tree node and hands Crystal Report documents to the parameter
    ''' control. The first character of each node value is dropped and the rest is parsed as the
    ''' document ID, so one leading character followed by "42" loads document 42. Report types are
    ''' compared in lower case, so any casing of "Crystal Report" matches, and other types are
    ''' skipped. With several matching nodes, the control is reloaded and rendered once per node and
    ''' ends with the last one's ID.
    ''' </summary>
    Private Sub SetParameters()
        Dim IDValue As Integer = 0
        For Each node As RadTreeNode In RadTreeFolders.CheckedNodes
            IDValue = CInt(node.Value.Substring(1))
            Dim strReportType As String = Document.GetDocumentByID(IDValue).ReportType.ToLower()

            Select Case strReportType
                Case "crystal report"
                    ctlParameters.ReportID = IDValue
                    ctlParameters.LoadReport = True
                    ctlParameters.RenderHtml()
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Seeds the parameter control with values saved for the job before rendering. The control is
    ''' switched to the scheduled-job source only when the job has saved parameters; otherwise it
    ''' keeps its existing source. The source and collection must be set before calling the
    ''' parameterless overload, because that overload is where the control is loaded and rendered.
    ''' </summary>
    Private Sub SetParameters(jobID As Integer)
        Dim ScheduleParameters As List(Of ScheduleParameter) = ScheduleParameter.GetScheduleParameterByJobID(jobID)
        If ScheduleParameters.Count > 0 Then
            ctlParameters.ParameterDataSource = ReportParameters.ParameterValueSource.ScheduledJob
            ctlParameters.RSParameterCollection = ScheduleParameters
        End If
        SetParameters()
    End Sub

    ''' <summary>
    ''' Prepares the page for a new schedule. Everything from the time defaults onward runs inside
    ''' one Try. The first exception is logged with its message and stack trace, and all defaults
    ''' after the failing step are skipped without the error reaching the caller.
    ''' </summary>
    Private Sub SetDefaultsForAdd()
        ddlRoleList.ClearSelection()

        ' All five frequency panels start hidden; PopulateFrequencyList is what writes ShowMonth
        ' onto one of them.
        ctlMonthOptions.Attributes.Add("class", "HideMonth")
        DailyOptions.Attributes.Add("class", "HideMonth")
        HourlyOptions.Attributes.Add("class", "HideMonth")
        WeeklyOptions.Attributes.Add("class", "HideMonth")
        MinuteOptions.Attributes.Add("class", "HideMonth")

        ASPxrdoSpecificDay.Checked = True

        Dim dtCurrentTime As DateTime = Nothing
        Dim intHour As Integer
        Dim intMinute As Integer
        Dim strMinuteValue As String
        Dim liMinute As ListItem

        ' The start time defaults to the server's current local time, which is converted to the
        ' page's 12-hour hour list and its AM/PM list.
        dtCurrentTime = DateTime.Now

        Try
            'get hour
            If dtCurrentTime.Hour < 12 Then
                ddlHour.ClearSelection()
                ' The hour list holds 1 to 12, so 00:30 looks up "12" (with AM).
                ddlHour.Items.FindByValue(If(dtCurrentTime.Hour = 0, 12, dtCurrentTime.Hour).ToString).Selected = True
                ddlAmPm.ClearSelection()
                ddlAmPm.Items.FindByValue("AM").Selected = True
            Else
                ' For example, 15:07 gives hour "3" with PM, and 12:07 gives "12" with PM.
                intHour = If(dtCurrentTime.Hour = 12, 12, dtCurrentTime.Hour - 12)
                ddlHour.ClearSelection()
                ddlHour.Items.FindByValue(intHour.ToString).Selected = True
                ddlAmPm.ClearSelection()
                ddlAmPm.Items.FindByValue("PM").Selected = True
            End If

            'get minute
            intMinute = dtCurrentTime.Minute
            strMinuteValue = ""

            ' Appending the integer produces its plain decimal text without padding: minute 7
            ' gives "7" and minute 45 gives "45". Because the minute list was cleared first, a
            ' value with no matching item leaves no minute selected.
            strMinuteValue &= intMinute

            ddlMinute.ClearSelection()
            liMinute = ddlMinute.Items.FindByValue(strMinuteValue)

            If liMinute IsNot Nothing Then
                liMinute.Selected = True
            End If

            'set default of FTP Dialog control
            ASPxchkFTPFilename.Checked = True
            ' The file name box starts disabled on the client to match the checked filename
            ' checkbox above it. Port 21 is the standard FTP control port.
            ASPxtxtFTPFileName.ClientEnabled = False
            ASPxtxtFTPPort.Text = "21"

            'populate role list.
            If Request.QueryString("nodeValue") IsNot Nothing Then
                Dim usr As User = CType(Session("RSUser"), User)
                Dim intParentID As Integer

                intParentID = CInt(TreeFunctions.FindTreeNode(
                    RadTreeFolders, Request.QueryString("nodeValue"), True, True, usr.ID).ParentNode.Value.Substring(1))
                PopulateRoleList(intParentID)
                PopulateEmailRoles(intParentID, 0)
                ' Runs after the role lists and renders parameters for whichever tree nodes are
                ' checked at this point.
                SetParameters()
            End If

            ' Preselects the output type item whose value is "2". Below, live data is set off, the
            ' schedule active and the email report option to "N".
            PopulateOutputType(2)

            optLiveDataNo.Checked = True
            chkActive.Checked = True
            optIsEmailReport.Items.FindByValue("N").Selected = True
            ' TabPages is zero-based, so index 6 disables the seventh tab.
            ASPxPageControl1.TabPages(6).Enabled = False

        Catch ex As Exception
            Dim log As EVSATOLog = New EVSATOLog
            log.WriteEntry("EditSchedule.SetDefaultsForAdd", "Exception", ex.Message)
            log.WriteEntry("EditSchedule.SetDefaultsForAdd", "StackTrace", ex.StackTrace)
            log.Close()
        End Try

    End Sub

#Region " Populate Lists "

    ''' <summary>
    ''' Populates the Frequency lists.
    ''' </summary>
    ''' <param name="FrequencyId">Id of the frequency as stored in the db.</param>
    Private Sub PopulateFrequencyList(FrequencyId As Integer)
        ' When no item carries this frequency value, the selection step is skipped and the panels
        ' are still set below.
        Dim liSelectedFrequecy As ListEditItem = ASPxcboFrequency.Items.FindByValue(FrequencyId)
        If liSelectedFrequecy IsNot Nothing Then liSelectedFrequecy.Selected = True

        ' Each recognized frequency writes ShowMonth on exactly one panel and HideMonth on the
        ' other four; Monthly and Quarterly both show the month panel. Yearly and any unrecognized
        ' ID hide all five.
        If FrequencyId = FenreNix.ScheduleJob.Frequency.Daily Then
            ctlMonthOptions.Attributes.Add("class", "HideMonth")
            DailyOptions.Attributes.Add("class", "ShowMonth")
            HourlyOptions.Attributes.Add("class", "HideMonth")
            WeeklyOptions.Attributes.Add("class", "HideMonth")
            MinuteOptions.Attributes.Add("class", "HideMonth")
        ElseIf FrequencyId = FenreNix.ScheduleJob.Frequency.Monthly Then
            ctlMonthOptions.Attributes.Add("class", "ShowMonth")
            DailyOptions.Attributes.Add("class", "HideMonth")
            HourlyOptions.Attributes.Add("class", "HideMonth")
            WeeklyOptions.Attributes.Add("class", "HideMonth")
            MinuteOptions.Attributes.Add("class", "HideMonth")
        ElseIf FrequencyId = FenreNix.ScheduleJob.Frequency.Weekly Then
            ctlMonthOptions.Attributes.Add("class", "HideMonth")
            HourlyOptions.Attributes.Add("class", "HideMonth")
            DailyOptions.Attributes.Add("class", "HideMonth")
            WeeklyOptions.Attributes.Add("class", "ShowMonth")
            MinuteOptions.Attributes.Add("class", "HideMonth")
        ElseIf FrequencyId = FenreNix.ScheduleJob.Frequency.Quarterly Then
            ctlMonthOptions.Attributes.Add("class", "ShowMonth")
            ' Quarterly reuses the month panel but hides the day row and the variable-day radio
            ' with an inline style; no other branch here writes those style attributes.
            rowDay.Attributes.Add("style", "display: none;")
            ASPxrdoVariable.Attributes.Add("style", "display: none;")
            DailyOptions.Attributes.Add("class", "HideMonth")
            HourlyOptions.Attributes.Add("class", "HideMonth")
            WeeklyOptions.Attributes.Add("class", "HideMonth")
            MinuteOptions.Attributes.Add("class", "HideMonth")
        ElseIf FrequencyId = FenreNix.ScheduleJob.Frequency.Hourly Then
            ctlMonthOptions.Attributes.Add("class", "HideMonth")
            DailyOptions.Attributes.Add("class", "HideMonth")
            HourlyOptions.Attributes.Add("class", "ShowMonth")
            WeeklyOptions.Attributes.Add("class", "HideMonth")
            MinuteOptions.Attributes.Add("class", "HideMonth")
        ElseIf FrequencyId = FenreNix.ScheduleJob.Frequency.Yearly Then
            ctlMonthOptions.Attributes.Add("class", "HideMonth")
            HourlyOptions.Attributes.Add("class", "HideMonth")
            DailyOptions.Attributes.Add("class", "HideMonth")
            WeeklyOptions.Attributes.Add("class", "HideMonth")
            MinuteOptions.Attributes.Add("class", "HideMonth")
        ElseIf FrequencyId = FenreNix.ScheduleJob.Frequency.Minute Then
            ctlMonthOptions.Attributes.Add("class", "HideMonth")
            HourlyOptions.Attributes.Add("class", "HideMonth")
            DailyOptions.Attributes.Add("class", "HideMonth")
            WeeklyOptions.Attributes.Add("class", "HideMonth")
            MinuteOptions.Attributes.Add("class", "ShowMonth")
        Else
            ctlMonthOptions.Attributes.Add("class", "HideMonth")
            DailyOptions.Attributes.Add("class", "HideMonth")
            HourlyOptions.Attributes.Add("class", "HideMonth")
            WeeklyOptions.Attributes.Add("class", "HideMonth")
            MinuteOptions.Attributes.Add("class", "HideMonth")
        End If
    End Sub

    ''' <summary>
    ''' Populate output type list.
    ''' </summary>
    ''' <param name="OutputTypeId">Id of the output type.</param>
    Private Sub PopulateOutputType(OutputTypeId As Integer)
        ' The ID is matched as text against the item values, and an unknown ID leaves the current
        ' selection as it is.
        Dim liSelectedItem As ListEditItem = cboOutputType.Items.FindByValue(OutputTypeId.ToString())
        If liSelectedItem IsNot Nothing Then liSelectedItem.Selected = True
    End Sub

    ''' <summary>
    ''' Populates the role drop down list.
    ''' </summary>
    ''' <param name="FolderID">The parent folder from which this report belongs.</param>
    Private Sub PopulateRoleList(FolderID As Integer)
        ' Super users see every role. Everyone else sees only roles that have a FolderSecurity row
        ' for the given folder. Both queries sort by role name.
        Dim strSQL As String = ""
        Dim usr As User = CType(Session("RSUser"), User)

        If usr.IsSuperUser Then
            strSQL = "SELECT Roles.RoleID, Roles.Role FROM Roles ORDER BY Roles.Role"
        Else
            strSQL = String.Format(
                "SELECT Roles.RoleID, Roles.Role FROM Roles INNER JOIN FolderSecurity ON" +
                " Roles.RoleID = FolderSecurity.RoleID WHERE FolderSecurity.FolderID = {0} ORDER BY Roles.Role", FolderID)
        End If

        Dim iDR As IDataReader = GeneralSQL.GetDataReader(strSQL)

        'Populate roles.
        ddlRoleList.DataSource = iDR
        ddlRoleList.DataBind()

        ' The reader is closed only after DataBind has read its rows into the list, since the list
        ' is bound straight from the open reader.
        iDR.Close()
    End Sub

    ''' <summary>
    ''' Populates the role drop down list and selects the passed role.
    ''' </summary>
    ''' <param name="FolderID">Id of parent folder from which this report belongs.</param>
    ''' <param name="RoleID">Id of the role which will be set selected.</param>
    Private Sub PopulateRoleList(FolderID As Integer, RoleID As Integer)
        ' Binds the folder's roles first, then selects the given role if it is in the list. For a
        ' user who is not a super user, a role without access to the folder is absent from the
        ' list, so nothing ends up selected.
        PopulateRoleList(FolderID)

        ddlRoleList.ClearSelection()
        Dim liSelectedRole As ListItem = ddlRoleList.Items.FindByValue(RoleID.ToString())
        If liSelectedRole IsNot Nothing Then liSelectedRole.Selected = True
    End Sub

#End Region

End Class
