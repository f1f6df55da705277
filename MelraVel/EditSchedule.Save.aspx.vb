' Copies the schedule-edit form into a ScheduleJob record and saves it, along with the job's
' report parameters, its monthly or quarterly row and its named options. SaveScheduleJob reads the
' Mode query value to decide how to save. With mode "C", or no mode at all, it loads the job named
' by lblJobID and updates it. Any other mode inserts a new job. Once the job row exists and its ID
' is known, SaveParameters, MonthlySchedule, ScheduleOption and SaveExportOptions all key their
' rows to that ID.
Imports System
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports Dorveno
Imports FenreNix
Imports System.Web.UI.Page
Imports Telerik.Web.UI

Partial Class EditSchedule
    Inherits System.Web.UI.Page

#Region "SaveSchedulejob"
    ''' <summary>
    ''' Saves the whole form in one pass, and only when every page validator passed. The job row is
    ''' written first, because every later write needs its ID. Then come the parameters, the monthly
    ''' or quarterly or weekly data, the interval options and the next run date, followed by the
    ''' remaining named options and the export options.
    ''' </summary>
    Private Sub SaveScheduleJob()

        If (Me.Page.IsValid) Then

            ' is the mode new (copy) or is it an edit ?
            Dim sMode As String = Request.QueryString("Mode")
            ' A missing Mode is treated as "C", so without a query value the page updates the job
            ' whose ID is in lblJobID rather than inserting one.
            If (sMode = Nothing) Then
                sMode = "C"
            End If
            Dim myScheduleJob As New FenreNix.ScheduleJob
            ' In "C" mode the object is replaced by the stored job, so any field this method
            ' leaves unassigned keeps its saved value. In insert mode those fields keep the
            ' defaults of a new ScheduleJob.
            If (sMode = "C") Then
                myScheduleJob = FenreNix.ScheduleJob.GetScheduleJobByID(CType(lblJobID.Text, Integer))
            End If
            myScheduleJob.Active = chkActive.Checked
            myScheduleJob.JobDescription = txtJobDescription.Text
            Dim intRepID As Integer = 0

            ' Only the last checked tree node is kept, and its value minus the first character
            ' becomes the report ID. For example, a value "x42" gives 42. When no node is checked,
            ' ReportID is 0.
            For Each tn As RadTreeNode In RadTreeFolders.CheckedNodes
                intRepID = CInt(tn.Value.Substring(1))
            Next

            myScheduleJob.ReportID = intRepID
            myScheduleJob.RoleID = CInt(ddlRoleList.SelectedItem.Value)
            myScheduleJob.UseEachUserInRole = chkUseEachUserInRole.Checked
            myScheduleJob.StartDate = ASPxDateBegin.Date
            myScheduleJob.StartTimeHour = Convert.ToInt32(ddlHour.SelectedItem.Value)
            myScheduleJob.StartTimeMinute = Convert.ToInt32(ddlMinute.SelectedItem.Value)
            myScheduleJob.StartTimeAmPm = ddlAmPm.SelectedItem.Value

            ' With no frequency selected, FrequencyID stays as loaded (or at its default), and
            ' every frequency-specific branch below keys off that value.
            If (Not ASPxcboFrequency.SelectedItem Is Nothing) Then
                myScheduleJob.FrequencyID = Convert.ToInt32(ASPxcboFrequency.SelectedItem.Value)
            End If

            ' The custom hour window is stored only for Frequency.Hourly with the checkbox on. In
            ' every other case both ends are reset to 0.
            If myScheduleJob.FrequencyID = FenreNix.ScheduleJob.Frequency.Hourly Then
                If (ASPxchkUseCustomHours.Checked = True) Then
                    myScheduleJob.HourlyStartTime = CType(ASPxcboHourlyStartTime.SelectedItem.Value, Integer)
                    myScheduleJob.HourlyEndTime = CType(ASPxcboHourlyEndTime.SelectedItem.Value, Integer)
                Else
                    myScheduleJob.HourlyStartTime = 0
                    myScheduleJob.HourlyEndTime = 0
                End If
            Else
                myScheduleJob.HourlyStartTime = 0
                myScheduleJob.HourlyEndTime = 0
            End If
            myScheduleJob.EndDate = ASPxDateEnd.Date

            ' Set the days to run
            If (myScheduleJob.FrequencyID = FenreNix.ScheduleJob.Frequency.Daily) Then

                ' Builds a comma-separated list of the checked day values, e.g. 1, 3 and 5 give
                ' "1,3,5". For frequencies other than Daily, DaysToRun is not touched.
                Dim sDaysToRun As String = ""
                ' Existing comment covers the format; DaysToRun ends up empty when no day is
                ' checked.
                Dim dleLI As DevExpress.Web.ListEditItem
                For Each dleLI In ASPxchklstDaily.SelectedItems

                    If (sDaysToRun.Length = 0) Then
                        sDaysToRun += dleLI.Value.ToString()
                    Else
                        sDaysToRun = sDaysToRun + "," + dleLI.Value.ToString()
                    End If
                Next
                If (sDaysToRun.Length > 0) Then
                    myScheduleJob.DaysToRun = sDaysToRun
                Else
                    myScheduleJob.DaysToRun = ""
                End If

            End If

            ' Save Schedule History Settings
            If (txtScheduleHistoryDuration.Text.Trim.Length > 0) Then
                myScheduleJob.HistoryDuration = CInt(txtScheduleHistoryDuration.Text)
            Else
                myScheduleJob.HistoryDuration = 0
            End If

            ' HistoryType becomes empty both when nothing is selected and when the selected value
            ' is only whitespace.
            If (Not ddlScheduleHistoryType.SelectedItem Is Nothing) Then
                If (ddlScheduleHistoryType.SelectedItem.Value.Trim.Length > 0) Then
                    myScheduleJob.HistoryType = ddlScheduleHistoryType.SelectedItem.Value
                Else
                    myScheduleJob.HistoryType = ""
                End If
            Else
                myScheduleJob.HistoryType = ""
            End If

            myScheduleJob.OutputTypeID = CType(cboOutputType.SelectedItem.Value, Integer)
            myScheduleJob.DisableLiveData = optLiveDataYes.Checked
            ' Only the exact value "Y" marks the job as an email report; any other value clears
            ' the flag.
            If (optIsEmailReport.SelectedItem.Value = "Y") Then
                myScheduleJob.IsEmailReport = True
            Else
                myScheduleJob.IsEmailReport = False
            End If
            myScheduleJob.MailFrom = txtMailFrom.Text
            myScheduleJob.SendMailTo = txtSendMailTo.Text
            myScheduleJob.UseRoleForEmail = ASPxchkUseRoleForEmail.Checked
            myScheduleJob.MailSubject = txtMailSubject.Text
            myScheduleJob.MailBody = ASPxHtmlMail.Html

            Dim dleLIAlert As DevExpress.Web.ListEditItem
            ' When no alert choice is selected, IsAlertReport and AlertTableColumn are left as
            ' loaded. AlertTableColumn is written only on "yes", and becomes empty if no column is
            ' picked.
            dleLIAlert = rdoIsAlert.SelectedItem()
            If (dleLIAlert IsNot Nothing) Then
                If (dleLIAlert.Value.ToString = "yes") Then
                    If (cboAlertColumnList.SelectedItem IsNot Nothing) Then
                        myScheduleJob.AlertTableColumn = cboAlertColumnList.SelectedItem.Value.ToString()
                    Else
                        myScheduleJob.AlertTableColumn = ""
                    End If
                    myScheduleJob.IsAlertReport = True
                Else
                    myScheduleJob.IsAlertReport = False
                End If
            End If

            Dim dleLISaveEmptyAlert As DevExpress.Web.ListEditItem
            ' SaveEmptyAlert changes only when a choice is selected; with no selection it keeps
            ' its loaded or default value.
            dleLISaveEmptyAlert = rdoSaveEmptyAlert.SelectedItem()
            If (dleLISaveEmptyAlert IsNot Nothing) Then
                If (dleLISaveEmptyAlert.Value.ToString = "yes") Then
                    myScheduleJob.SaveEmptyAlert = True
                Else
                    myScheduleJob.SaveEmptyAlert = False
                End If
            End If

            Dim dleLIUnmanagedOutput As DevExpress.Web.ListEditItem
            dleLIUnmanagedOutput = rdoUnmanagedOutput.SelectedItem()
            ' Unlike the alert flags, the unmanaged flag is always written, and no selection
            ' counts as False.
            If (dleLIUnmanagedOutput IsNot Nothing) Then
                If (dleLIUnmanagedOutput.Value.ToString = "yes") Then
                    myScheduleJob.IsUnmanagedReport = True

                Else
                    myScheduleJob.IsUnmanagedReport = False
                End If
            Else
                myScheduleJob.IsUnmanagedReport = False
            End If

            myScheduleJob.OutputFileName = ASPxUnmanagedFileName.Text
            myScheduleJob.FTPHostName = ASPxtxtHostname.Text
            myScheduleJob.FTPUserName = ASPxtxtUsername.Text
            Dim ftpPasswordTemp As String = ""
            ' An empty new-password box keeps the value held in ASPxtxtCurrentPassword, so saving
            ' the form without retyping it does not blank the FTP password.
            If ASPxtxtFTPPassword.Text.Length = 0 Then
                ftpPasswordTemp = ASPxtxtCurrentPassword.Text
            Else
                ftpPasswordTemp = ASPxtxtFTPPassword.Text
            End If

            myScheduleJob.FTPPassword = ftpPasswordTemp
            myScheduleJob.FTPRemoteFolder = ASPxtxtFTPRemoteFolder.Text
            ' Port falls back to 21 whenever the text is not numeric or is not greater than 0. For
            ' example, "abc" and "0" both store 21, while "2222" stores 2222.
            If (IsNumeric(ASPxtxtFTPPort.Text)) Then
                If (CInt(ASPxtxtFTPPort.Text) > 0) Then
                    myScheduleJob.FTPPort = CInt(ASPxtxtFTPPort.Text)
                Else
                    myScheduleJob.FTPPort = 21
                End If
            Else
                myScheduleJob.FTPPort = 21
            End If

            myScheduleJob.FTPTransferType = cboTransferType.SelectedItem.Value.ToString()
            ' A custom FTP file name is stored only when ASPxchkFTPFilename is unchecked and the
            ' name box holds non-blank text; every other case stores an empty name.
            If (ASPxchkFTPFilename.Checked = False AndAlso ASPxtxtFTPFileName.Text.Trim.Length > 0) Then
                myScheduleJob.FTPFileName = ASPxtxtFTPFileName.Text
            Else
                myScheduleJob.FTPFileName = ""
            End If

            myScheduleJob.PrinterName = txtPrinter.Text
            ' ModifiedBy is the full name of the User object held in the "RSUser" session slot,
            ' whereas CreatedBy (set only on insert) is that user's ID.
            Dim thisUser As User = CType(Session.Item("RSUser"), User)
            myScheduleJob.ModifiedBy = thisUser.FullName
            myScheduleJob.ModifiedDate = Date.Now()
            Dim intScheduleJobID As Integer = 0
            ' In "C" mode the job is updated and its old parameter rows are deleted.
            ' SaveParameters then re-inserts them from the posted form, so the stored set always
            ' matches the latest submission.
            If (sMode = "C") Then
                intScheduleJobID = CType(lblJobID.Text, Integer)
                myScheduleJob.ID = intScheduleJobID
                FenreNix.ScheduleJob.UpdateScheduleJob(myScheduleJob)
                ScheduleParameter.DeleteScheduleParameterByJobID(myScheduleJob.ID)

            Else


                ' Insert path: InsertScheduleJob returns the new ID, which is written back to
                ' lblJobID and to the object. SaveParameters reads MyScheduleJob.ID, so the object
                ' must carry this ID before that call.
                myScheduleJob.CreatedBy = thisUser.ID
                myScheduleJob.AddedDate = Date.Now()
                intScheduleJobID = FenreNix.ScheduleJob.InsertScheduleJob(myScheduleJob)
                lblJobID.Text = intScheduleJobID.ToString
                myScheduleJob.ID = intScheduleJobID

            End If

            'Update scheduleparameters and options
            SaveParameters(myScheduleJob)
            ' The monthly row shares the job's ID. MonthlyType is SpecificDay when the specific-day
            ' option is checked, otherwise Variable. Combo boxes with no selection leave their
            ' fields at the object's defaults.
            If (myScheduleJob.FrequencyID = FenreNix.ScheduleJob.Frequency.Monthly) Then
                ' we have to save the monthly data
                Dim myMonthly As New MonthlySchedule
                ' The monthly row is keyed by the job ID, which is why it can only be written
                ' after the job insert or update above.
                myMonthly.ID = intScheduleJobID
                If (ASPxrdoSpecificDay.Checked = True) Then
                    myMonthly.MonthlyType = FenreNix.ScheduleJob.MonthlyType.SpecificDay
                Else
                    myMonthly.MonthlyType = FenreNix.ScheduleJob.MonthlyType.Variable
                End If
                ' MonthlyDay is taken from the combo whenever a day is selected, whatever
                ' MonthlyType was chosen.
                If (Not ASPxcboDay.SelectedItem Is Nothing) Then myMonthly.MonthlyDay = CType(ASPxcboDay.SelectedItem.Value, Integer)

                If (Not ASPxcboVariableInterval.SelectedItem Is Nothing) Then myMonthly.VariableInterval = CType(ASPxcboVariableInterval.SelectedItem.Value, Integer)
                If (Not ASPxcboVariableTarget.SelectedItem Is Nothing) Then myMonthly.VariableTarget = CType(ASPxcboVariableTarget.SelectedItem.Value, Integer)
                If (sMode = "C") Then
                    ' update the data
                    MonthlySchedule.UpdateMonthlySchedule(myMonthly)
                Else
                    ' insert the data
                    MonthlySchedule.InsertMonthlySchedule(myMonthly)
                End If

            ElseIf (myScheduleJob.FrequencyID = FenreNix.ScheduleJob.Frequency.Quarterly) Then
                'save the V1 occurence data
                Dim myMonthly As New MonthlySchedule
                ' Like the monthly branch, the quarterly row is updated in "C" mode and inserted
                ' otherwise, under the same job ID.
                myMonthly.ID = intScheduleJobID
                ' Quarterly always uses MonthlyType.Variable, and MonthlyDay is never set.
                myMonthly.MonthlyType = FenreNix.ScheduleJob.MonthlyType.Variable

                If (Not ASPxcboVariableInterval.SelectedItem Is Nothing) Then myMonthly.VariableInterval = CType(ASPxcboVariableInterval.SelectedItem.Value, Integer)
                If (Not ASPxcboVariableTarget.SelectedItem Is Nothing) Then myMonthly.VariableTarget = CType(ASPxcboVariableTarget.SelectedItem.Value, Integer)
                If (sMode = "C") Then
                    ' update the data
                    MonthlySchedule.UpdateMonthlySchedule(myMonthly)
                Else
                    ' insert the data
                    MonthlySchedule.InsertMonthlySchedule(myMonthly)
                End If

            ElseIf (myScheduleJob.FrequencyID = FenreNix.ScheduleJob.Frequency.Weekly) Then
                ' we have to save the weekly data
                If (Not ASPxspinWeeklyRecurrence.Value Is Nothing) Then
                    ' The weekly recurrence is saved only when the spin editor holds a value; its
                    ' text form is stored under "WeeklyRecurrence".
                    ScheduleOption.InsertScheduleOption(intScheduleJobID, "WeeklyRecurrence", ASPxspinWeeklyRecurrence.Value.ToString())
                End If

            End If

            ' The hourly and minute intervals are saved for every frequency whenever their combos
            ' have a selection, not only for hourly jobs.
            If (Not ASPxcboHourlyInterval.SelectedItem Is Nothing) Then
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "HourlyInterval", ASPxcboHourlyInterval.SelectedItem.Value.ToString())
            End If

            If (Not ASPxcboMinuteInterval.SelectedItem Is Nothing) Then
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "MinuteInterval", ASPxcboMinuteInterval.SelectedItem.Value.ToString())
            End If

            ' Runs after the insert or update, so intScheduleJobID is the saved job's ID in both
            ' modes, and after the interval options above, which NextScheduledRun reads.
            FenreNix.ScheduleJob.UpdateNextRunDate(myScheduleJob.NextScheduledRun(sMode), intScheduleJobID)
            ' From here on, each ScheduleOption row is keyed by a fixed description string, which
            ' becomes the option's name under this job. Booleans are stored as the text from
            ' Boolean.ToString().
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "ExternalParamEnabled", chkExternalParamEnabled.Checked.ToString())
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "ExternalParamConnectionID", ddlExternalParamConnection.SelectedValue)
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "ExternalParamSQL", txtExternalParamSQL.Text)
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "ExternalParam1", txtExternalParam1.Text)
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "ExternalParam2", txtExternalParam2.Text)
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "ExternalParam3", txtExternalParam3.Text)
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "ExternalParamEmail", txtExternalParamEmail.Text)
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "ExternalParamStaticEmail", txtExternalParamStaticEmail.Text)

            'Add Unsubscribe Option
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "UnsubscribeFlag", chkUnsubscribe.Checked.ToString())
            ' The unsubscribe, edit-schedule and run-report options are each saved as a pair: a
            ' checkbox flag and its accompanying text.
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "UnsubscribeText", txtUnsubscribe.Text)
            'Add Edit Schedule Option
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "EditSchedule", chkEditSchedule.Checked.ToString())
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "EditScheduleText", txtEditSchedule.Text)

            'Add Run Report Option
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "RunReport", chkRunReport.Checked.ToString())
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "RunReportText", txtRunReport.Text)

            ' Add email role option
            If (Not ASPxcboEmailRoles.SelectedItem Is Nothing) Then
                Dim dleLIEmailRole As DevExpress.Web.ListEditItem
                dleLIEmailRole = ASPxcboEmailRoles.SelectedItem
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "EmailRole", dleLIEmailRole.Value.ToString())
            Else
                ScheduleOption.DeleteScheduleOptionByJobIDAndDescription(intScheduleJobID, "EmailRole")
            End If

            ' Add email enabled Option
            If (ASPxchkEnableExternalEmail.Checked = True) Then
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "EmailEnabled", "1")
            Else
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "EmailEnabled", "0")
            End If

            If Not ASPxcboEmailDataConnection.SelectedItem Is Nothing Then
                Dim dleSmailDataConnection As DevExpress.Web.ListEditItem
                dleSmailDataConnection = ASPxcboEmailDataConnection.SelectedItem
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "EmailDataConnection", dleSmailDataConnection.Value.ToString())
            Else
                ScheduleOption.DeleteScheduleOptionByJobIDAndDescription(intScheduleJobID, "EmailDataConnection")
            End If

            ' Whitespace-only SQL counts as empty and deletes the stored EmailSQL row. Non-blank
            ' SQL is stored untrimmed.
            If ASPxmemoEmailSQL.Text.Trim() <> "" Then
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "EmailSQL", ASPxmemoEmailSQL.Text)
            Else
                ScheduleOption.DeleteScheduleOptionByJobIDAndDescription(intScheduleJobID, "EmailSQL")
            End If

            ' Save Output Option
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "SaveOutputEnabled", chkSaveOutput.Checked.ToString())
            Dim dleLISaveOutput As DevExpress.Web.ListEditItem
            dleLISaveOutput = radioSaveOutput.SelectedItem()
            If (dleLISaveOutput IsNot Nothing) Then
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "SaveOutputValue", dleLISaveOutput.Value.ToString())
            Else
                ScheduleOption.DeleteScheduleOptionByJobIDAndDescription(intScheduleJobID, "SaveOutputValue")
            End If

            ' A blank output file name is replaced by the default pattern shown; otherwise the
            ' trimmed text is stored.
            If (txtOutputFileName.Text.Trim.Length > 0) Then
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "OutputFileName", txtOutputFileName.Text.Trim())
            Else
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "OutputFileName", "[FileName]_[Date:yyyy_MM_dd hhmmssff]")
            End If

            ' Both offset options read their controls without a null check, so they rely on
            ' cboDatePart having a selection and spinDateOffset having a value.
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "OffsetDatePart", cboDatePart.SelectedItem.Value.ToString())
            ScheduleOption.InsertScheduleOption(intScheduleJobID, "OffsetValue", spinDateOffset.Value.ToString())

            If (chkUseOutputFileName.Checked = True) Then
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "UseOutputFileName", "yes")
            Else
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "UseOutputFileName", "no")
            End If

            ' Save EmailOneAtATime Option
            Select Case ddlEmailOneAtATime.SelectedValue
                Case "global"
                    ScheduleOption.DeleteScheduleOptionByJobIDAndDescription(intScheduleJobID, "EmailOneAtATime")
                Case "yes"
                    ScheduleOption.InsertScheduleOption(intScheduleJobID, "EmailOneAtATime", "yes")
                Case "no"
                    ScheduleOption.InsertScheduleOption(intScheduleJobID, "EmailOneAtATime", "no")
            End Select

            ' Save FTP Type
            Dim dleLIFTPType As DevExpress.Web.ListEditItem
            ' FTPType is always written. It is stored as "sftp" only when that exact value is
            ' selected; any other selection, or none, stores "standard".
            dleLIFTPType = ASPxrdoFTPType.SelectedItem()
            If (dleLIFTPType IsNot Nothing) Then
                If (dleLIFTPType.Value.ToString = "standard") Then
                    ScheduleOption.InsertScheduleOption(intScheduleJobID, "FTPType", "standard")
                ElseIf (dleLIFTPType.Value.ToString = "sftp") Then
                    ScheduleOption.InsertScheduleOption(intScheduleJobID, "FTPType", "sftp")
                Else
                    ScheduleOption.InsertScheduleOption(intScheduleJobID, "FTPType", "standard")
                End If
            Else
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "FTPType", "standard")

            End If

            ScheduleOption.InsertScheduleOption(intScheduleJobID, "FTPConnectMode", cboConnectMode.SelectedItem.Value.ToString())

            ' Save FTP Passphrase
            If (ASPxtxtFTPPassphrase.Text.Trim.Length > 0) Then
                ScheduleOption.InsertScheduleOption(intScheduleJobID, "FTPPassphrase", ASPxtxtFTPPassphrase.Text)
            Else
                ScheduleOption.DeleteScheduleOptionByJobIDAndDescription(intScheduleJobID, "FTPPassphrase")
            End If
            ' Export options are saved last, using the same job ID that every write above used.
            SaveExportOptions(intScheduleJobID)

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the job's parameter rows from posted form fields named by index, with each index x
    ''' carrying its own P{x}… fields. In "C" mode the caller has already deleted the old rows, so
    ''' this only inserts. Each inserted row carries the job ID, parameter name, value, a validity
    ''' flag and a date-token flag.
    ''' </summary>
    Private Sub SaveParameters(ByVal MyScheduleJob As FenreNix.ScheduleJob)
        Dim intCount As Integer = CType(Request.Form("Count"), Integer)
        Dim x As Integer = 0
        ' The loop runs from 0 through Count inclusive, so a posted Count of 2 processes indexes
        ' 0, 1 and 2. An index whose P{x}T type matches no case inserts nothing.
        For x = 0 To intCount
            Dim sParamName As String = ""
            Dim sValue As String = ""
            Dim sElementType As String = Request.Form(String.Format("P{0}ElementType", x))
            Dim sType As String = Request.Form(String.Format("P{0}T", x))
            Dim bIsDateToken As Boolean = False
            Select Case sType
                ' Discrete: one row with the validity flag False. When the value is non-blank and
                ' CHKNULL{x} was posted, the value becomes "SPNull". For date elements, a posted
                ' date token other than "None" then replaces the value with "[token]" and sets the
                ' date-token flag.
                Case "Discrete"
                    sParamName = Request.Form(String.Format("P{0}N", x))
                    sValue = Request.Form("P" & x)

                    If (sValue IsNot Nothing AndAlso sValue.Trim.Length > 0) Then
                        If (Request.Form("CHKNULL" & x) IsNot Nothing) Then
                            sValue = "SPNull"
                        End If
                        If (sElementType = "Date") Then
                            Dim sDateToken As String = Request.Form(String.Format("P{0}DateToken", x))
                            If (Not sDateToken Is Nothing) Then
                                If (sDateToken <> "None") Then
                                    sValue = "[" & sDateToken & "]"
                                    bIsDateToken = True
                                End If
                            End If
                        End If

                    Else
                        ' Even when the posted value is blank or missing, a date element can still
                        ' get a value from its date token, so a token-only date parameter is saved
                        ' as "[token]".
                        If (sElementType = "Date") Then
                            Dim sDateToken As String = Request.Form(String.Format("P{0}DateToken", x))
                            If (Not sDateToken Is Nothing) Then
                                If (sDateToken <> "None") Then
                                    sValue = "[" & sDateToken & "]"
                                    bIsDateToken = True
                                End If
                            End If
                        End If
                    End If

                    ' A blank non-date discrete parameter is still inserted, with an empty or
                    ' missing value.
                    ScheduleParameter.InsertScheduleParameter(MyScheduleJob.ID, sParamName, sValue, False, bIsDateToken)
                Case "Range"
                    ' For a date range when RSCommon.IsIncludeDateOn() returns False, both ends
                    ' are always flagged valid. Otherwise each end is valid only when its CHK{x}A
                    ' or CHK{x}B field was posted, which happens when the box is checked.
                    Dim bRangeNeverEmpty As Boolean = True
                    Dim bValid1 As Boolean, bValid2 As Boolean
                    If (sElementType = "Date" AndAlso RSCommon.IsIncludeDateOn() = False) Then
                        bRangeNeverEmpty = False
                    End If
                    If (bRangeNeverEmpty = True) Then
                        If (Request.Form(String.Format("CHK{0}A", x)) IsNot Nothing) Then
                            bValid1 = True
                        Else
                            bValid1 = False
                        End If
                    Else
                        bValid1 = True
                    End If

                    If (bRangeNeverEmpty = True) Then
                        If (Request.Form(String.Format("CHK{0}B", x)) IsNot Nothing) Then
                            bValid2 = True
                        Else
                            bValid2 = False
                        End If
                    Else
                        bValid2 = True
                    End If

                    ' SelectMultiple ranges arrive as one comma-separated list in
                    ' lstRangeValuesP{x}. Each item is a start~end pair that produces two rows
                    ' under the same name. For example, "1~5,10~20" inserts 1, 5, 10 and 20,
                    ' alternating between the start and end validity flags.
                    If (sElementType = "SelectMultiple") Then
                        ' groups of data
                        Dim objRangeValues As New Object
                        Dim objValues() As Object = Nothing
                        Dim sStartValue As String = ""
                        Dim sEndValue As String = ""
                        sParamName = Request.Form(String.Format("P{0}AN", x))
                        objRangeValues = Request.Form("lstRangeValuesP" & x)
                        ' A list with no comma becomes a one-item array, so a single pair such as
                        ' "3~7" is handled the same way as a longer list. A missing field inserts
                        ' nothing.
                        If (objRangeValues IsNot Nothing) Then
                            If (InStr(objRangeValues.ToString, ",", CompareMethod.Text) > 0) Then
                                objValues = objRangeValues.ToString.Split(Convert.ToChar(","))
                            Else
                                ReDim objValues(0)
                                objValues(0) = objRangeValues
                            End If
                        End If
                        If (Not objValues Is Nothing) Then
                            Dim cntr As Integer
                            For cntr = 0 To objValues.Length - 1
                                Dim objPair() As String = objValues(cntr).ToString.Split(Convert.ToChar("~"))
                                sStartValue = objPair(0).ToString
                                sEndValue = objPair(1).ToString

                                ScheduleParameter.InsertScheduleParameter(MyScheduleJob.ID, sParamName, sStartValue, bValid1, False)
                                ScheduleParameter.InsertScheduleParameter(MyScheduleJob.ID, sParamName, sEndValue, bValid2, False)
                            Next
                        End If

                    Else
                        ' For other ranges, the start (A) and end (B) are separate fields, each
                        ' with its own name, value and date token, and each becomes its own row.
                        sParamName = Request.Form(String.Format("P{0}AN", x))
                        sValue = Request.Form(String.Format("P{0}A", x))

                        If (sElementType = "Date") Then
                            Dim sDateToken As String = Request.Form(String.Format("P{0}ADateToken", x))
                            If (Not sDateToken Is Nothing) Then
                                If (sDateToken <> "None") Then
                                    sValue = "[" & sDateToken & "]"
                                    bIsDateToken = True
                                End If
                            End If
                        End If

                        ScheduleParameter.InsertScheduleParameter(MyScheduleJob.ID, sParamName, sValue, bValid1, bIsDateToken)
                        ' The flag is reset here so that a date token on the start value does not
                        ' carry over to the end value.
                        bIsDateToken = False
                        sParamName = Request.Form(String.Format("P{0}BN", x))
                        sValue = Request.Form(String.Format("P{0}B", x))

                        If (sElementType = "Date") Then
                            Dim sDateToken As String = Request.Form(String.Format("P{0}BDateToken", x))
                            If (Not sDateToken Is Nothing) Then
                                If (sDateToken <> "None") Then
                                    sValue = "[" & sDateToken & "]"
                                    bIsDateToken = True
                                End If
                            End If
                        End If

                        ScheduleParameter.InsertScheduleParameter(MyScheduleJob.ID, sParamName, sValue, bValid2, bIsDateToken)
                    End If

                ' MultiValuedSelect: the posted P{x} value is split on commas and each piece
                ' becomes its own row with both flags False. For example, "a,b,c" inserts three
                ' rows, while an empty or missing value inserts none.
                Case "MultiValuedSelect"
                    'get the individual values separated by comma
                    Dim objValuelist As New Object
                    objValuelist = Request.Form("P" + x.ToString)
                    sParamName = Request.Form(String.Format("P{0}N", x))

                    Dim objValues() As Object = Nothing
                    If (objValuelist IsNot Nothing) Then
                        If (objValuelist.ToString.Length > 0) Then
                            If (InStr(objValuelist.ToString, ",", CompareMethod.Text) > 0) Then
                                objValues = objValuelist.ToString.Split(Convert.ToChar(","))
                            Else
                                ReDim objValues(0)
                                objValues(0) = objValuelist
                            End If
                        End If
                    End If


                    If (Not objValues Is Nothing) Then
                        Dim intI As Integer
                        Dim objValue As Object
                        For intI = 0 To objValues.Length - 1
                            objValue = objValues(intI)

                            ScheduleParameter.InsertScheduleParameter(MyScheduleJob.ID, sParamName, objValue.ToString, False, False)

                        Next
                    End If


            End Select

        Next
    End Sub
#End Region

End Class
