Imports FenreNix

Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports System.Web
Imports MelraVel.DorvenoWeb
Imports System.Web.UI.HtmlControls
Imports System.Web.UI
Imports System.Collections.Specialized
Imports System.Web.Mail
Imports Telerik.Web.UI

Partial Public Class EditSchedule
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills the edit form from the saved job named by the JobId query string and from that job's
    ''' options dictionary. Page_Load calls it only on the first load, passing "edit" for Mode "C"
    ''' and "copy" for Mode "Copy". Mode "edit" keeps the job's id and description. Any other mode
    ''' shows job id "0" and prefixes "Copy of " to the description, while every other field is
    ''' still loaded from the source job.
    ''' </summary>
    Private Sub PopulateControls(ByVal objUser As FenreNix.User, ByVal mode As String)
        ' Every step below shares this one Try, so the first exception stops population. Controls
        ' filled before that step keep their loaded values, the rest keep their markup defaults,
        ' and the page still renders.
        Try
            Dim sCurrentFolder As String
            Dim objScheduleJob As ScheduleJob
            'for updating new controls
            Dim scheduleOptions As New System.Collections.Specialized.ListDictionary
            'pop scheduleoption list dictionary- if key exists in list
            'that means the value was previously saved
            Dim showExternalEmail As String
            Dim startTime As ListItem
            Dim startminute As ListItem
            Dim startampm As ListItem
            Dim intColumn As Integer
            ' JobId must be an integer string. CInt throws on a missing or non-numeric value,
            ' which goes straight to the Catch and leaves the whole form unfilled.
            objScheduleJob = ScheduleJob.GetScheduleJobByID(CInt(Request.QueryString("JobId")))
            'get the list of options for this schedule
            scheduleOptions = ScheduleOption.GetOptionsDictionaryByJobID(objScheduleJob.ID)
            ' The id label and the description are the only fields below that differ between edit
            ' and copy mode.
            If mode = "edit" Then
                lblJobID.Text = objScheduleJob.ID.ToString
            Else
                lblJobID.Text = "0"
            End If
            chkActive.Checked = objScheduleJob.Active
            lblLastExecution.Text = objScheduleJob.LastExecutionDateText
            lblCreated.Text = objScheduleJob.CreatedByText
            lblModified.Text = objScheduleJob.ModifiedByText
            If mode = "edit" Then
                txtJobDescription.Text = objScheduleJob.JobDescription
            Else
                txtJobDescription.Text = "Copy of " & objScheduleJob.JobDescription
            End If
            ' The location shown under the schedule name is the report's folder path, joined with
            ' "/".
            sCurrentFolder = FenreNix.DocumentFolder.GetFullFolderPath(objScheduleJob.Report.FolderID, False, "/")
            If mode = "edit" Then
                ' Only the description is HTML-encoded, because the label renders markup such as
                ' the "<br />" line break. The folder path is appended as it is.
                lblScheduleName.Text = HttpUtility.HtmlEncode(objScheduleJob.JobDescription) & "<br />Location: " & sCurrentFolder
            Else
                lblScheduleName.Text = "Copy of " & HttpUtility.HtmlEncode(objScheduleJob.JobDescription) & "<br />Location: " & sCurrentFolder
            End If
            ' Tree node values are "D" followed by the report id, so report 15 is looked up as
            ' "D15". btnSave_Click strips the leading character with Substring(1), which turns it
            ' back into 15.
            TreeFunctions.FindTreeNode(Me.RadTreeFolders, "D" & objScheduleJob.ReportID, True, True, objUser.ID)
            ' The role list is built for the report's folder, with the job's saved role
            ' preselected.
            PopulateRoleList(objScheduleJob.Report.FolderID, objScheduleJob.RoleID)
            PopulateFrequencyList(objScheduleJob.FrequencyID)
            txtSendMailTo.Text = objScheduleJob.SendMailTo
            ASPxchkUseRoleForEmail.Checked = objScheduleJob.UseRoleForEmail
            txtMailSubject.Text = objScheduleJob.MailSubject
            ASPxHtmlMail.Html = objScheduleJob.MailBody
            'get the parameter need for future property
            showExternalEmail = "0"
            ' Only a stored "1" checks the external email box, and any other stored value unchecks
            ' it. When the key is absent, the box keeps its markup state and showExternalEmail
            ' stays "0".
            If scheduleOptions.Contains("EmailEnabled") Then
                showExternalEmail = scheduleOptions("EmailEnabled").ToString()
                If showExternalEmail = "1" Then
                    ASPxchkEnableExternalEmail.Checked = True
                Else
                    ASPxchkEnableExternalEmail.Checked = False
                End If
            End If
            ' The email options panel collapses only when role-based email is off and
            ' showExternalEmail is still "0". For example, a stored "2" unchecks the box above but
            ' keeps the panel open, because "2" is not "0".
            If Not objScheduleJob.UseRoleForEmail And showExternalEmail = "0" Then
                panelEmailOptions.Collapsed = True
            End If
            ' A stored email role id that is missing or not numeric falls back to 0 for the
            ' preselection.
            If scheduleOptions.Contains("EmailRole") Then
                Dim emailRoleID As String = ""
                emailRoleID = scheduleOptions("EmailRole").ToString
                If IsNumeric(emailRoleID) Then
                    PopulateEmailRoles(objScheduleJob.Report.FolderID, emailRoleID)
                Else
                    PopulateEmailRoles(objScheduleJob.Report.FolderID, 0)
                End If
            Else
                PopulateEmailRoles(objScheduleJob.Report.FolderID, 0)
            End If
            ' Same fallback as the email role: a data connection id that is absent or not numeric
            ' preselects 0.
            If scheduleOptions.Contains("EmailDataConnection") Then
                Dim emailConnectionID As String = ""
                emailConnectionID = scheduleOptions("EmailDataConnection").ToString
                If IsNumeric(emailConnectionID) Then
                    PopulateEmailDataConnections(emailConnectionID)
                Else
                    PopulateEmailDataConnections(0)
                End If
            Else
                PopulateEmailDataConnections(0)
            End If
            If scheduleOptions.Contains("EmailSQL") Then
                ASPxmemoEmailSQL.Text = scheduleOptions("EmailSQL").ToString
            End If
            chkUseEachUserInRole.Checked = objScheduleJob.UseEachUserInRole
            'set the defaults for the month section -assume monthly
            If objScheduleJob.FrequencyID = ScheduleJob.Frequency.Monthly Or objScheduleJob.FrequencyID = ScheduleJob.Frequency.Quarterly Then
                ' Quarterly jobs share the monthly controls. A job with no MonthlySchedule leaves
                ' both the specific-day and the variable controls at their markup defaults.
                If Not objScheduleJob.MonthlySchedule Is Nothing Then
                    ' Only SpecificDay selects the day combo. Any other MonthlyType is shown as
                    ' the variable option, and the two radios are always set opposite each other.
                    If objScheduleJob.MonthlySchedule.MonthlyType = ScheduleJob.MonthlyType.SpecificDay Then
                        ASPxrdoSpecificDay.Checked = True
                        ASPxrdoVariable.Checked = False
                        ' Only days 1 to 31 are looked up. The item is matched by its text, so day
                        ' 5 selects the item whose text is "5", and a day not in the list leaves
                        ' the combo unchanged.
                        If objScheduleJob.MonthlySchedule.MonthlyDay > 0 Then
                            If objScheduleJob.MonthlySchedule.MonthlyDay < 32 Then
                                Dim day = objScheduleJob.MonthlySchedule.MonthlyDay
                                Dim li As DevExpress.Web.ListEditItem = ASPxcboDay.Items.FindByText(day.ToString)
                                If Not li Is Nothing Then
                                    li.Selected = True
                                End If
                            End If
                        End If
                    Else
                        ASPxrdoVariable.Checked = True
                        ASPxrdoSpecificDay.Checked = False
                        Dim interval = objScheduleJob.MonthlySchedule.VariableInterval
                        ' Unlike the day combo, the variable interval and target are matched by
                        ' item value, not text.
                        Dim li As DevExpress.Web.ListEditItem = ASPxcboVariableInterval.Items.FindByValue(interval)
                        If Not li Is Nothing Then
                            li.Selected = True
                        End If
                        Dim target = objScheduleJob.MonthlySchedule.VariableTarget
                        Dim li2 As DevExpress.Web.ListEditItem = ASPxcboVariableTarget.Items.FindByValue(target)
                        If Not li2 Is Nothing Then
                            li2.Selected = True
                        End If
                    End If
                End If
            ElseIf objScheduleJob.FrequencyID = ScheduleJob.Frequency.Daily Then
                ' DaysToRun holds comma-separated, 1-based day numbers, so "1,3,5" selects list
                ' indexes 0, 2 and 4. A non-numeric entry, or a number outside 1 to the item
                ' count, throws and ends population through the Catch.
                If objScheduleJob.DaysToRun.Length > 0 Then
                    Dim vdays() As String = Split(objScheduleJob.DaysToRun, ",")
                    For intColumn = 0 To vdays.Length - 1
                        ' days are stored as numbers, checkBoxList index is 0 based 
                        ' so we subtract 1 from the value in the database to get the index in the list
                        ASPxchklstDaily.Items(CInt(vdays(intColumn)) - 1).Selected = True
                    Next
                End If
            ElseIf objScheduleJob.FrequencyID = ScheduleJob.Frequency.Weekly Then
                ' The weekly recurrence is 1 when the option is absent or empty. Otherwise the
                ' stored text goes into the spin editor unchanged.
                If scheduleOptions.Contains("WeeklyRecurrence") Then
                    Dim weekRecurrence As String = "1"
                    weekRecurrence = scheduleOptions("WeeklyRecurrence").ToString()
                    If Not String.IsNullOrEmpty(weekRecurrence) Then
                        ASPxspinWeeklyRecurrence.Value = weekRecurrence
                    Else
                        ASPxspinWeeklyRecurrence.Value = 1
                    End If
                Else
                    ASPxspinWeeklyRecurrence.Value = 1
                End If
            End If
            ' This test stands apart from the Monthly/Daily/Weekly chain above. Any frequency
            ' other than Hourly unchecks custom hours and disables both hour combos.
            If objScheduleJob.FrequencyID = ScheduleJob.Frequency.Hourly Then
                If objScheduleJob.HourlyStartTime <> Nothing Then
                    ASPxcboHourlyStartTime.ClientEnabled = True
                    ' The saved start time must be one of the combo's values. Otherwise
                    ' FindByValue returns Nothing, this line throws, and the Catch ends
                    ' population. Only a saved start time checks ASPxchkUseCustomHours.
                    ASPxcboHourlyStartTime.Items.FindByValue(objScheduleJob.HourlyStartTime).Selected = True
                    ASPxchkUseCustomHours.Checked = True
                Else
                    ASPxcboHourlyStartTime.ClientEnabled = False
                End If
                ' The end-time combo is enabled on its own saved value, independent of whether a
                ' start time was saved.
                If objScheduleJob.HourlyEndTime <> Nothing Then
                    ASPxcboHourlyEndTime.ClientEnabled = True
                    ASPxcboHourlyEndTime.Items.FindByValue(objScheduleJob.HourlyEndTime).Selected = True
                Else
                    ASPxcboHourlyEndTime.ClientEnabled = False
                End If
            Else
                ASPxchkUseCustomHours.Checked = False
                ASPxcboHourlyStartTime.ClientEnabled = False
                ASPxcboHourlyEndTime.ClientEnabled = False
            End If
            ' A start date equal to its default value counts as unset and leaves the date editor
            ' at its markup default.
            If objScheduleJob.StartDate <> Nothing Then
                ASPxDateBegin.Date = objScheduleJob.StartDate
            End If
            ' set time select combos
            ddlHour.ClearSelection()
            ' ClearSelection runs before each lookup so the found item is the only one selected.
            ' The hour is matched by its ToString, so hour 9 needs an item valued "9", not "09".
            ' When there is no match, the list is left with nothing selected.
            startTime = ddlHour.Items.FindByValue(objScheduleJob.StartTimeHour.ToString)
            If Not startTime Is Nothing Then
                startTime.Selected = True
            End If
            ddlMinute.ClearSelection()
            ' The minute uses the same clear-then-match rule, on StartTimeMinute.ToString.
            startminute = ddlMinute.Items.FindByValue(objScheduleJob.StartTimeMinute.ToString)
            If Not startminute Is Nothing Then
                startminute.Selected = True
            End If
            ddlAmPm.ClearSelection()
            ' The AM/PM value is matched as stored, with no conversion.
            startampm = ddlAmPm.Items.FindByValue(objScheduleJob.StartTimeAmPm)
            If Not startampm Is Nothing Then
                startampm.Selected = True
            End If
            ' An end date equal to its default value leaves the end date editor unchanged.
            If objScheduleJob.EndDate <> Nothing Then
                If objScheduleJob.EndDate <> Nothing Then
                    ASPxDateEnd.Date = objScheduleJob.EndDate
                End If
            End If
            ' A history duration of zero or less shows an empty box instead of "0".
            If objScheduleJob.HistoryDuration > 0 Then
                txtScheduleHistoryDuration.Text = objScheduleJob.HistoryDuration.ToString
            Else
                txtScheduleHistoryDuration.Text = ""
            End If
            ' A non-blank history type selects the first item whose value matches it exactly. With
            ' no match, the list keeps its current selection. A blank type selects the first item.
            If objScheduleJob.HistoryType.Trim.Length > 0 Then
                For Each li As ListItem In ddlScheduleHistoryType.Items
                    If li.Value = objScheduleJob.HistoryType Then
                        li.Selected = True
                        Exit For
                    End If
                Next
            Else
                ddlScheduleHistoryType.SelectedIndex = 0
            End If
            ' The output type list is built with the job's saved type preselected.
            PopulateOutputType(objScheduleJob.OutputTypeID)
            ' A True DisableLiveData checks the "Yes" option, and False checks the "No" option.
            If objScheduleJob.DisableLiveData Then
                optLiveDataYes.Checked = True
            Else
                optLiveDataNo.Checked = True
            End If
            ' get the parameters
            SetParameters(objScheduleJob.ID)
            ' This Y/N choice is the value btnSave_Click reads to decide whether the From address
            ' and the subject are required.
            If objScheduleJob.IsEmailReport Then
                optIsEmailReport.Items.FindByValue("Y").Selected = True
            Else
                optIsEmailReport.Items.FindByValue("N").Selected = True
            End If
            txtMailFrom.Text = objScheduleJob.MailFrom
            ' For alert reports, the recipient box is read-only and the role-for-email checkbox is
            ' disabled.
            If objScheduleJob.IsAlertReport Then
                txtSendMailTo.ReadOnly = True
                txtSendMailTo.CssClass = "ReadOnly"
                ASPxchkUseRoleForEmail.Enabled = False
            End If
            ' The choice is made by position: index 0 for True and 1 for False. The item order in
            ' the markup must therefore stay yes-then-no, and btnSave_Click compares the chosen
            ' item's Value with "no".
            If objScheduleJob.IsAlertReport Then
                'True = 0
                rdoIsAlert.SelectedIndex = 0
            Else
                'False = 1
                rdoIsAlert.SelectedIndex = 1
            End If
            ' Same position rule as the alert choice: index 0 for True, 1 for False.
            If objScheduleJob.SaveEmptyAlert Then
                rdoSaveEmptyAlert.SelectedIndex = 0
            Else
                rdoSaveEmptyAlert.SelectedIndex = 1
            End If
            ' Same position rule for unmanaged output: index 0 for True, 1 for False.
            If objScheduleJob.IsUnmanagedReport Then
                rdoUnmanagedOutput.SelectedIndex = 0
            Else
                rdoUnmanagedOutput.SelectedIndex = 1
            End If
            ASPxUnmanagedFileName.Text = objScheduleJob.OutputFileName
            ASPxtxtHostname.Text = objScheduleJob.FTPHostName
            ASPxtxtUsername.Text = objScheduleJob.FTPUserName
            ASPxtxtFTPPassword.Text = objScheduleJob.FTPPassword
            ASPxtxtCurrentPassword.Text = objScheduleJob.FTPPassword
            ASPxtxtFTPRemoteFolder.Text = objScheduleJob.FTPRemoteFolder
            ' A port of zero or less shows 21, the standard FTP port.
            If objScheduleJob.FTPPort > 0 Then
                ASPxtxtFTPPort.Text = objScheduleJob.FTPPort.ToString
            Else
                ASPxtxtFTPPort.Text = "21"
            End If
            ' The stored transfer type is trimmed before matching, and the first matching item is
            ' selected.
            If objScheduleJob.FTPTransferType.Trim.Length > 0 Then
                For Each li As DevExpress.Web.ListEditItem In cboTransferType.Items
                    If li.Value.ToString = objScheduleJob.FTPTransferType.Trim Then
                        li.Selected = True
                        Exit For
                    End If
                Next
            End If
            ' A saved FTP file name enables the name box and unchecks ASPxchkFTPFilename. A blank
            ' name clears and disables the box and checks ASPxchkFTPFilename, so the checkbox and
            ' the box are always in opposite states.
            If objScheduleJob.FTPFileName.Trim.Length > 0 Then
                ASPxtxtFTPFileName.Text = objScheduleJob.FTPFileName
                ASPxtxtFTPFileName.ClientEnabled = True
                ASPxchkFTPFilename.Checked = False
            Else
                ASPxtxtFTPFileName.Text = ""
                ASPxtxtFTPFileName.ClientEnabled = False
                ASPxchkFTPFilename.Checked = True
            End If
            Dim doc As FenreNix.Document
            ' The document is loaded only to read its ReportType. ReportType is lowercased, so
            ' "Crystal Report" matches the case below in any casing.
            doc = FenreNix.Document.GetDocumentByID(objScheduleJob.ReportID)
            Select Case doc.ReportType.ToLower
                Case "crystal report"
                    ' Only crystal reports with a saved printer name touch the printer controls.
                    ' Every other report type leaves them as LoadPrinters set them in Page_Load.
                    If objScheduleJob.PrinterName <> Nothing Then
                        Dim li As ListItem
                        ddlPrinters.ClearSelection()
                        ' When the saved printer is not among the listed printers, nothing stays
                        ' selected after the clear. txtPrinter still shows the saved name.
                        li = ddlPrinters.Items.FindByValue(objScheduleJob.PrinterName)
                        ' Printer lookup results are written to the trace log only when tracing is
                        ' on, and the log is closed right after the one comment.
                        If Dorveno.RSCommon.IsTraceLogOn() Then
                            Dim log As New EVSATOLog
                            If Not li Is Nothing Then
                                log.WriteComment("Printer was found (printer: " & li.Text & ")")
                            Else
                                log.WriteComment("Printer was not found")
                            End If
                            log.Close()
                        End If
                        If Not li Is Nothing Then
                            li.Selected = True
                        End If
                        txtPrinter.Text = objScheduleJob.PrinterName
                    End If
            End Select
            'Set the defaults for external parameter
            If scheduleOptions.Contains("ExternalParamEnabled") Then
                ' The flag is compared as the exact text "True". Any other stored text, "true"
                ' included, unchecks the box.
                If scheduleOptions("ExternalParamEnabled").ToString() = "True" Then
                    chkExternalParamEnabled.Checked = True
                Else
                    chkExternalParamEnabled.Checked = False
                End If
            End If
            If scheduleOptions.Contains("ExternalParamConnectionID") Then
                Dim xpExtConnID As String = scheduleOptions("ExternalParamConnectionID").ToString()
                ' A blank connection id uses the parameterless PopulateDataSourceList, the same as
                ' when no id is stored.
                If xpExtConnID.Trim().Length > 0 Then
                    PopulateDataSourceList(xpExtConnID)
                Else
                    PopulateDataSourceList()
                End If
            Else
                PopulateDataSourceList()
            End If
            If scheduleOptions.Contains("ExternalParamSQL") Then
                txtExternalParamSQL.Text = scheduleOptions("ExternalParamSQL").ToString()
            End If
            ' Each external parameter box is filled only when its key exists; otherwise it keeps
            ' its markup text.
            If scheduleOptions.Contains("ExternalParam1") Then
                txtExternalParam1.Text = scheduleOptions("ExternalParam1").ToString()
            End If
            If scheduleOptions.Contains("ExternalParam2") Then
                txtExternalParam2.Text = scheduleOptions("ExternalParam2").ToString()
            End If
            If scheduleOptions.Contains("ExternalParam3") Then
                txtExternalParam3.Text = scheduleOptions("ExternalParam3").ToString()
            End If
            'Set the defaults for the email parameter
            If scheduleOptions.Contains("ExternalParamEmail") Then
                txtExternalParamEmail.Text = scheduleOptions("ExternalParamEmail").ToString()
            End If
            If scheduleOptions.Contains("ExternalParamStaticEmail") Then
                txtExternalParamStaticEmail.Text = scheduleOptions("ExternalParamStaticEmail").ToString()
            End If
            'Set the defaults for email one at a time option
            Dim emailOneAtATimeEnabled As String = String.Empty
            ' The one-at-a-time choice is applied only when a non-empty value is stored. Its
            ' selection is cleared first, then the first item with a matching value is selected.
            If scheduleOptions.Contains("EmailOneAtATime") Then
                emailOneAtATimeEnabled = scheduleOptions("EmailOneAtATime").ToString()
            End If
            If emailOneAtATimeEnabled <> String.Empty Then
                ddlEmailOneAtATime.ClearSelection()
                For Each li As ListItem In ddlEmailOneAtATime.Items
                    If li.Value = emailOneAtATimeEnabled Then
                        li.Selected = True
                        Exit For
                    End If
                Next
            End If
            'set the defaults for the hourly  interval list
            If scheduleOptions.Contains("HourlyInterval") Then
                ' The stored hourly interval is compared with each item's value as a string, and
                ' the first match is selected.
                Dim freqTypeStr As String = scheduleOptions("HourlyInterval").ToString
                For Each li As DevExpress.Web.ListEditItem In ASPxcboHourlyInterval.Items
                    If li.Value.ToString = freqTypeStr Then
                        li.Selected = True
                        Exit For
                    End If
                Next
            End If
            'set the defaults for the minute interval list
            If scheduleOptions.Contains("MinuteInterval") Then
                ' The minute interval uses the same string match on item values.
                Dim freqTypeStr As String = scheduleOptions("MinuteInterval").ToString
                For Each li As DevExpress.Web.ListEditItem In ASPxcboMinuteInterval.Items
                    If li.Value.ToString = freqTypeStr Then
                        li.Selected = True
                        Exit For
                    End If
                Next
            End If
            'get the value for unsubscribe
            Dim unsubscribeFlag As String = String.Empty
            ' CBool converts the stored text, so "True" or "1" checks the box and "False" or "0"
            ' unchecks it. Text that is neither boolean nor numeric throws and ends population
            ' through the Catch.
            If scheduleOptions.Contains("UnsubscribeFlag") Then
                unsubscribeFlag = scheduleOptions("UnsubscribeFlag").ToString
                If unsubscribeFlag.Trim().Length > 0 Then
                    chkUnsubscribe.Checked = CBool(unsubscribeFlag)
                Else
                    chkUnsubscribe.Checked = False
                End If
            Else
                chkUnsubscribe.Checked = False
            End If
            If chkUnsubscribe.Checked Then
                ' Setting the display style replaces the "display: none;" that Page_Load set just
                ' before this call. A checked unsubscribe option also disables the one-at-a-time
                ' dropdown.
                txtUnsubscribe.Attributes.Add("style", "display: block;")
                ddlEmailOneAtATime.Enabled = False
            Else
                txtUnsubscribe.Attributes.Add("style", "display: none;")
            End If
            If scheduleOptions.Contains("UnsubscribeText") Then
                txtUnsubscribe.Text = scheduleOptions("UnsubscribeText").ToString
            Else
                txtUnsubscribe.Text = ""
            End If
            'get the value for 'Run report button
            Dim runReportFlag As String = String.Empty
            ' RunReport follows the same CBool rule as the unsubscribe flag, and its check shows
            ' or hides txtRunReport.
            If scheduleOptions.Contains("RunReport") Then
                runReportFlag = scheduleOptions("RunReport").ToString
                If runReportFlag.Trim().Length > 0 Then
                    chkRunReport.Checked = CBool(runReportFlag)
                Else
                    chkRunReport.Checked = False
                End If
            Else
                chkRunReport.Checked = False
            End If
            If chkRunReport.Checked Then
                txtRunReport.Attributes.Add("style", "display: block;")
            Else
                txtRunReport.Attributes.Add("style", "display: none;")
            End If
            If scheduleOptions.Contains("RunReportText") Then
                txtRunReport.Text = scheduleOptions("RunReportText").ToString
            Else
                txtRunReport.Text = ""
            End If
            'get the value for 'Edit Schedule button
            Dim editScheduleFlag As String = String.Empty
            ' EditSchedule follows the same CBool rule, and its check shows or hides
            ' txtEditSchedule.
            If scheduleOptions.Contains("EditSchedule") Then
                editScheduleFlag = scheduleOptions("EditSchedule").ToString
                If editScheduleFlag.Trim().Length > 0 Then
                    chkEditSchedule.Checked = CBool(editScheduleFlag)
                Else
                    chkEditSchedule.Checked = False
                End If
            Else
                chkEditSchedule.Checked = False
            End If
            If chkEditSchedule.Checked Then
                txtEditSchedule.Attributes.Add("style", "display: block;")
            Else
                txtEditSchedule.Attributes.Add("style", "display: none;")
            End If
            If scheduleOptions.Contains("EditScheduleText") Then
                txtEditSchedule.Text = scheduleOptions("EditScheduleText").ToString
            Else
                txtEditSchedule.Text = ""
            End If
            'set the defaults for the FTP Type
            Dim ftpTypeStr As String = String.Empty
            If scheduleOptions.Contains("FTPType") Then
                ftpTypeStr = scheduleOptions("FTPType").ToString
                If ftpTypeStr.Trim().Length > 0 Then
                    ' Only "standard" (index 0) and "sftp" (index 1) are recognized after
                    ' trimming. Any other value leaves the FTP type radio as it was.
                    Select Case ftpTypeStr.Trim()
                        Case "standard"
                            ASPxrdoFTPType.SelectedIndex = 0
                        Case "sftp"
                            ASPxrdoFTPType.SelectedIndex = 1
                    End Select
                End If
            End If
            'set the defaults for connect mode
            Dim connectModeStr As String = String.Empty
            If scheduleOptions.Contains("FTPConnectMode") Then
                connectModeStr = scheduleOptions("FTPConnectMode").ToString
                If connectModeStr.Trim().Length > 0 Then
                    For Each li As DevExpress.Web.ListEditItem In cboConnectMode.Items
                        ' Unlike the FTP type, the connect mode is matched without trimming the
                        ' stored text.
                        If li.Value.ToString = connectModeStr Then
                            li.Selected = True
                            Exit For
                        End If
                    Next
                End If
            End If
            'set the defaults for passhprase
            Dim passphraseStr As String = String.Empty
            If scheduleOptions.Contains("FTPPassphrase") Then
                passphraseStr = scheduleOptions("FTPPassphrase").ToString
                ' A blank stored passphrase leaves the passphrase box as it was.
                If passphraseStr.Trim().Length > 0 Then
                    ASPxtxtFTPPassphrase.Text = passphraseStr
                End If
            End If
            'get the values for save output options
            Dim saveOutputFlag As String = String.Empty
            ' Save-output follows the same CBool rule as the other flags, and it is false when the
            ' key is missing or blank.
            If scheduleOptions.Contains("SaveOutputEnabled") Then
                saveOutputFlag = scheduleOptions("SaveOutputEnabled").ToString
                If saveOutputFlag.Trim().Length > 0 Then
                    chkSaveOutput.Checked = CBool(saveOutputFlag)
                Else
                    chkSaveOutput.Checked = False
                End If
            Else
                chkSaveOutput.Checked = False
            End If
            Dim saveOutputValue As String = String.Empty
            ' The save-output radio is matched by item value, and an unmatched value leaves it
            ' unchanged.
            If scheduleOptions.Contains("SaveOutputValue") Then
                saveOutputValue = scheduleOptions("SaveOutputValue").ToString
                If saveOutputValue.Trim().Length > 0 Then
                    For Each li As DevExpress.Web.ListEditItem In radioSaveOutput.Items
                        If li.Value.ToString = saveOutputValue Then
                            li.Selected = True
                            Exit For
                        End If
                    Next
                End If
            End If
            ' get the settings for output file name
            Dim outputFileName As String = String.Empty
            If scheduleOptions.Contains("OutputFileName") Then
                outputFileName = scheduleOptions("OutputFileName").ToString
                ' A blank or missing output file name falls back to the default pattern
                ' "[FileName]_[Date:yyyy_MM_dd hhmmssff]". A non-blank name is shown trimmed.
                If outputFileName.Trim().Length > 0 Then
                    txtOutputFileName.Text = outputFileName.Trim()
                Else
                    txtOutputFileName.Text = "[FileName]_[Date:yyyy_MM_dd hhmmssff]"
                End If
            Else
                txtOutputFileName.Text = "[FileName]_[Date:yyyy_MM_dd hhmmssff]"
            End If

            ' get the settings for offset date part
            Dim selectedDatePart As String = String.Empty
            If scheduleOptions.Contains("OffsetDatePart") Then
                selectedDatePart = scheduleOptions("OffsetDatePart").ToString
                If selectedDatePart.Trim().Length > 0 Then
                    ' The date part combo selects the first item whose value matches the stored
                    ' text.
                    For Each li As DevExpress.Web.ListEditItem In cboDatePart.Items
                        If li.Value.ToString = selectedDatePart Then
                            li.Selected = True
                            Exit For
                        End If
                    Next
                End If
            End If

            ' get the settings for offset value
            Dim offsetValue As String = String.Empty
            If scheduleOptions.Contains("OffsetValue") Then
                offsetValue = scheduleOptions("OffsetValue").ToString
                ' The offset is passed to the spin editor as the stored text, and only when it is
                ' non-empty.
                If Not String.IsNullOrEmpty(offsetValue) Then
                    spinDateOffset.Value = offsetValue
                End If
            End If


            'get value of use output file name
            Dim useOutputFileName As String = String.Empty
            If scheduleOptions.Contains("UseOutputFileName") Then
                ' Only the exact lowercase "yes" checks the box. "Yes" or "true" leave it
                ' unchecked.
                If scheduleOptions("UseOutputFileName").ToString() = "yes" Then
                    chkUseOutputFileName.Checked = True
                Else
                    chkUseOutputFileName.Checked = False
                End If
            Else
                chkUseOutputFileName.Checked = False
            End If

            ' The alert column list is built from the report's columns, with the job's saved
            ' column preselected.
            PopulateAlertColumnList(objScheduleJob.ReportID, objScheduleJob.AlertTableColumn)

            ' The export options are read from the same options dictionary loaded at the top.
            PopulateExportOptions(scheduleOptions)
            ' The document-type adjustment runs after every control above has been filled.
            SetFormForDocumentType(objScheduleJob.ReportID)
        Catch ex As Exception
            ' The exception is logged under the "EditSchedule - PopulateControls" tag and not
            ' rethrown, so Page_Load continues and the page renders partly filled.
            DorvenoWeb.CommonWeb.LogException(ex, "EditSchedule - PopulateControls")
        End Try
    End Sub

End Class
