' Lets an authorized user create or edit a schedule group: its role, run frequency with daily or
' monthly/quarterly options, start and end dates and time, email settings, and the report jobs it
' runs. Page_Load checks the session user's roles, then on first load either fills the controls
' from the stored group (PopulateControls) or sets add-mode defaults (SetDefaultsForAdd). The
' query string carries state across requests: Mode picks update or insert, GroupID names the
' group, and Tab picks the opening tab. On save, the click handler validates, SaveScheduleGroup
' writes the group, its job mappings and its next run date, and the user returns to the group
' list.
Imports DevExpress.Web
Imports FenreNix

Public Class EditScheduleGroup
    Inherits System.Web.UI.Page


#Region " Event Handlers "

    ''' <summary>
    ''' Validation runs in two layers. The email fields are checked by hand, and only when email
    ''' output is "Y"; blnValid tracks those checks only. The page's own validators run through
    ''' Page.Validate. Both must pass before the group is saved and the user is redirected;
    ''' otherwise the page re-renders with the messages.
    ''' </summary>
    Protected Sub ASPxbtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ASPxbtnSave.Click
        Dim blnValid As Boolean
        Dim strTheErrorMessage As String

        blnValid = True
        strTheErrorMessage = ""

        ' A missing From or Subject each flags its own label and appends a line to the summary, so
        ' both problems show at once. For example, both blank gives "Email From Address
        ' Required<br />Email Subject Required<br />".
        If Me.ASPxrdoEmailReport.SelectedItem.Value.ToString = "Y" Then
            If Me.ASPxtxtEmailFrom.Text.Trim.Length = 0 Then
                lblMailFromValidate.Text = "* Required"
                lblMailFromValidate.Visible = True
                blnValid = False
                strTheErrorMessage &= "Email From Address Required<br />"
            Else
                lblMailFromValidate.Visible = False
            End If

            If Me.ASPxtxtMailSubject.Text.Trim.Length = 0 Then
                lblMailSubjectValidate.Text = "* Required"
                lblMailSubjectValidate.Visible = True
                blnValid = False
                strTheErrorMessage &= "Email Subject Required<br />"
            Else
                lblMailSubjectValidate.Visible = False
            End If
        End If

        ' Page.Validate must run before Page.IsValid is read. The summary label shows only the
        ' manual email errors and is hidden when there are none.
        Page.Validate()
        If strTheErrorMessage.Trim.Length > 0 Then
            Me.lblValidationSummary.Text = strTheErrorMessage
            Me.lblValidationSummary.Visible = True
        Else
            Me.lblValidationSummary.Text = ""
            Me.lblValidationSummary.Visible = False
        End If
        If Page.IsValid Then
            If blnValid Then
                ' SaveScheduleGroup checks Page.IsValid again itself. The redirect back to the
                ' list follows only a completed save call.
                Call SaveScheduleGroup()
                Response.Redirect("ScheduleGroups.aspx")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Cancel leaves without saving anything.
    ''' </summary>
    Protected Sub ASPxbtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ASPxbtnCancel.Click
        Response.Redirect("ScheduleGroups.aspx")
    End Sub

#End Region

#Region " Page Setup "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objUser As FenreNix.User
        Dim strMode As String
        Dim strProductName As String

        ' When a product name is configured, the page title becomes "<product> :: <title>".
        strProductName = FenreNix.ReportConstant.GetReportConstantProductName()
        If strProductName.Trim.Length > 0 Then
            Me.Page.Title = strProductName & " :: " & Me.Page.Title
        End If

        'does the user have access to this page ?
        Try
            ' Only super users, administrators and schedulers may use the page. A missing or
            ' wrong-typed session user makes the cast or property access throw, and the catch
            ' sends the user to the same error page.
            objUser = CType(Session("RSUser"), FenreNix.User)

            If Not objUser.IsSuperUser AndAlso Not objUser.IsAdministrator AndAlso Not objUser.IsScheduler Then
                Response.Redirect("ApplicationError.aspx?Error=021&Page=EditScheduleGroup.aspx")
            End If
        Catch ex As Exception
            Response.Redirect("ApplicationError.aspx?Error=021&Page=EditScheduleGroup.aspx")
        End Try

        ' The move buttons between the available and chosen job lists are wired on every request,
        ' postbacks included, not only on first load.
        ListBoxMoves.HandleMoveButtons(lbAvailable, lbChoosen, btnMoveSelectedItemsToRight, btnMoveAllItemsToRight, btnMoveSelectedItemsToLeft, btnMoveAllItemsToLeft)

        ' Controls are filled only on first load. On postbacks they keep what the user posted, and
        ' the save reads those values.
        If Page.IsPostBack = False Then
            strMode = Request.QueryString("Mode")
            ' In VB, comparing a string to Nothing is also true for an empty string, so both a
            ' missing and an empty Mode mean "C", the edit path. Any other value runs the add
            ' path.
            If strMode = Nothing Then
                strMode = "C"
            End If

            If strMode = "C" Then

                Call Me.PopulateControls()

                Dim strIndex As String
                strIndex = Request.QueryString("Tab")
                If strIndex = Nothing Then
                    Me.ASPxPageControl1.ActiveTabIndex = 0
                Else
                    ' Tab selects the starting tab by index; a non-numeric value makes the
                    ' conversion throw.
                    Me.ASPxPageControl1.ActiveTabIndex = CType(strIndex, Short)
                End If
            Else
                Call Me.SetDefaultsForAdd()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Loads the group named by GroupID and copies each stored field into its control. Most lookups
    ''' leave a combo unchanged when no item matches. The direct FindByValue(...).Selected calls for
    ''' the day and the email and merge radios have no such check.
    ''' </summary>
    Private Sub PopulateControls()
        Dim objScheduleGroup As New ScheduleGroup
        Dim objListItem As ListEditItem
        Dim objListItem2 As ListEditItem
        Dim objListItem3 As ListEditItem
        Dim objListItem4 As ListEditItem

        objScheduleGroup = ScheduleGroup.GetScheduleGroupByID(CType(Request.QueryString("GroupID"), Integer))

        Me.lblGroupID.Text = objScheduleGroup.ID.ToString()

        Me.txtGroupDescription.Text = objScheduleGroup.GroupDescription

        Call Me.PopulateRoleList(objScheduleGroup.RoleID)
        Me.ASPxchkUseEachUserInRole.Checked = objScheduleGroup.UseEachUserInRole

        objListItem = Me.ASPxcboFrequency.Items.FindByValue(objScheduleGroup.FrequencyID)
        If Not objListItem Is Nothing Then
            objListItem.Selected = True
        End If

        'Set monthly options if appropriate
        If objScheduleGroup.FrequencyID = ScheduleGroup.Frequency.Monthly Or objScheduleGroup.FrequencyID = ScheduleGroup.Frequency.Quarterly Then
            ' Month options apply only to monthly and quarterly groups. A specific day from 1 to
            ' 31 selects that day. Otherwise, interval and target are matched by display text, not
            ' by value.
            If objScheduleGroup.MonthlyType = ScheduleGroup.MonthlyTypeEnum.SpecificDay Then
                Me.ASPxrdoSpecificDay.Checked = True
                Me.ASPxrdoVariable.Checked = False
                If objScheduleGroup.MonthlyDay > 0 AndAlso objScheduleGroup.MonthlyDay < 32 Then
                    Me.ASPxcboDay.Items.FindByValue(objScheduleGroup.MonthlyDay.ToString).Selected = True
                End If
            Else                                            'variable
                Me.ASPxrdoSpecificDay.Checked = False
                Me.ASPxrdoVariable.Checked = True
                Dim strVariableInterval As String = objScheduleGroup.VariableInterval.ToString
                Dim objItem1 As ListEditItem = Me.ASPxcboVariableInterval.Items.FindByText(strVariableInterval)
                If Not objItem1 Is Nothing Then
                    objItem1.Selected = True
                End If

                Dim strVariableTarget As String = objScheduleGroup.VariableTarget.ToString
                Dim objItem2 As ListEditItem = Me.ASPxcboVariableTarget.Items.FindByText(strVariableTarget)
                If Not objItem2 Is Nothing Then
                    objItem2.Selected = True
                End If
            End If
        End If

        If objScheduleGroup.FrequencyID = ScheduleGroup.Frequency.Daily Then
            'if they selected any days, set those checkboxes
            If objScheduleGroup.DaysToRun.Length > 0 Then
                Dim astrDays() As String
                Dim intLoop As Integer

                ' DaysToRun is read here as comma-separated 1-based item positions, so "1,3"
                ' selects checklist items 0 and 2.
                astrDays = Split(objScheduleGroup.DaysToRun, ",")
                For intLoop = 0 To astrDays.Length - 1
                    Me.ASPxchklstDaily.Items.Item(CType(astrDays(intLoop), Integer) - 1).Selected = True
                Next
            End If
        End If
        ' A Date compared to Nothing is compared to Date's default value, so an unset start date
        ' leaves the picker untouched.
        If objScheduleGroup.StartDate <> Nothing Then
            Me.ASPxDateBegin.Date = objScheduleGroup.StartDate
        End If

        ' Hour and AM/PM are matched on their stored values, while minute is converted to text
        ' first; for example, minute 5 matches item "5".
        objListItem2 = Me.ASPxcboHour.Items.FindByValue(objScheduleGroup.StartTimeHour)
        If Not objListItem2 Is Nothing Then
            objListItem2.Selected = True
        End If
        objListItem3 = Me.ASPxcboMinute.Items.FindByValue(objScheduleGroup.StartTimeMinute.ToString)
        If Not objListItem3 Is Nothing Then
            objListItem3.Selected = True
        End If
        objListItem4 = Me.ASPxcboAmPm.Items.FindByValue(objScheduleGroup.StartTimeAmPm)
        If Not objListItem4 Is Nothing Then
            objListItem4.Selected = True
        End If

        If objScheduleGroup.EndDate <> Nothing AndAlso objScheduleGroup.EndDate <> Nothing Then
            Me.ASPxDateEnd.Date = objScheduleGroup.EndDate
        End If

        ' The email and merge flags map to the "Y"/"N" radio items.
        If objScheduleGroup.IsEmailReport = True Then
            Me.ASPxrdoEmailReport.Items.FindByValue("Y").Selected = True
        Else
            Me.ASPxrdoEmailReport.Items.FindByValue("N").Selected = True
        End If
        Me.ASPxtxtEmailFrom.Text = objScheduleGroup.MailFrom
        Me.ASPxtxtSendMailTo.Text = objScheduleGroup.SendMailTo
        Me.ASPxtxtMailSubject.Text = objScheduleGroup.MailSubject
        Me.ASPxHtmlMailBody.Html = objScheduleGroup.MailBody
        If objScheduleGroup.IsOutputMerged = True Then
            Me.ASPxrdoMerge.Items.FindByValue("Y").Selected = True
        Else
            Me.ASPxrdoMerge.Items.FindByValue("N").Selected = True
        End If

        ' The job lists are filled last. PopulateReportList reads GroupID itself to put the
        ' group's jobs into the chosen list.
        Call Me.PopulateReportList()

    End Sub


    ''' <summary>
    ''' Add-mode defaults: the first role is selected, and the monthly and daily option panels are
    ''' hidden through the "HideMonth" CSS class. The job lists are filled and the start time is set
    ''' to now.
    ''' </summary>
    Private Sub SetDefaultsForAdd()
        Call PopulateRoleList()

        Call ctlMonthOptions.Attributes.Add("class", "HideMonth")
        Call DailyOptions.Attributes.Add("class", "HideMonth")

        Call Me.PopulateReportList()

#Region " SetTime "

        'Default the start time to the current time

        Dim dteStartTime As Date = Nothing

        dteStartTime = Date.Now

        Try

            ' Converts the 24-hour clock to the 12-hour combos: hour 0 becomes 12 AM, 9 stays 9
            ' AM, 12 stays 12 PM, and 15 becomes 3 PM.
            If dteStartTime.Hour < 12 Then
                Me.ASPxcboHour.Items.FindByValue(If(dteStartTime.Hour = 0, 12, dteStartTime.Hour)).Selected = True
                Me.ASPxcboAmPm.Items.FindByValue("AM").Selected = True
            Else
                Me.ASPxcboHour.Items.FindByValue(If(dteStartTime.Hour = 12, 12, dteStartTime.Hour - 12)).Selected = True
                Me.ASPxcboAmPm.Items.FindByValue("PM").Selected = True
            End If

            Dim strTemp As String
            strTemp = ""

            ' The minute is matched as plain text without padding, so 7 looks for "7". If no such
            ' item exists, no minute is selected.
            strTemp &= dteStartTime.Minute.ToString

            Dim objMinuteItem As ListEditItem = Me.ASPxcboMinute.Items.FindByValue(strTemp)
            If Not objMinuteItem Is Nothing Then
                objMinuteItem.Selected = True
            End If

            ' Email and merge default to "N".
            Me.ASPxrdoEmailReport.Items.FindByValue("N").Selected = True
            Me.ASPxrdoMerge.Items.FindByValue("N").Selected = True
        Catch ex As Exception

            ' Any failure in this block, such as a missing hour or AM/PM item, is logged with its
            ' message and stack trace rather than shown. The steps after the failing one are
            ' skipped, including the "N" defaults.
            Dim objEVSATOLog As New EVSATOLog
            objEVSATOLog.WriteEntry("EditScheduleGroup.SetDefaultsForAdd", "Exception", ex.Message)
            objEVSATOLog.WriteEntry("EditScheduleGroup.SetDefaultsForAdd", "StackTrace", ex.StackTrace)
            objEVSATOLog.Close()

        End Try

#End Region

    End Sub

#End Region

#Region " Role List "

    ''' <summary>
    ''' Binds the roles returned by GetSecurityRoles(0) and selects the first one, which
    ''' PopulateRoleList(RoleID) then overrides when it finds a match.
    ''' </summary>
    Private Sub PopulateRoleList()
        Dim objRoles As New List(Of FenreNix.SecurityRole)

        objRoles = FenreNix.SecurityRole.GetSecurityRoles(0)
        Me.ASPxcboRoleList.DataSource = objRoles
        Me.ASPxcboRoleList.DataBind()
        Me.ASPxcboRoleList.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Rebuilds the role list, then selects RoleID if present; an unknown RoleID leaves the first
    ''' role selected.
    ''' </summary>
    Private Sub PopulateRoleList(ByVal RoleID As Integer)
        Dim objNextItem As ListEditItem

        PopulateRoleList()

        'Set the intial item
        objNextItem = Me.ASPxcboRoleList.Items.FindByValue(RoleID)
        If Not objNextItem Is Nothing Then
            objNextItem.Selected = True
        End If
    End Sub

#End Region

#Region " Frequency List "

    Private Sub PopulateFrequencyList()
    End Sub

    ''' <summary>
    ''' Selects the given frequency and shows the matching option panel through its CSS class. Daily
    ''' shows the day boxes. Monthly shows the month options with the day row and "The" wording.
    ''' Quarterly shows the month options without the day row or variable radio, showing the target
    ''' combo and "The first" wording. Any other frequency hides both panels.
    ''' </summary>
    Private Sub PopulateFrequencyList(ByVal FrequencyId As Integer)
        Dim objNextItem As ListEditItem

        objNextItem = Me.ASPxcboFrequency.Items.FindByValue(FrequencyId)
        If Not objNextItem Is Nothing Then
            objNextItem.Selected = True
        End If

        If FrequencyId = ScheduleGroup.Frequency.Daily Then
            Call ctlMonthOptions.Attributes.Add("class", "HideMonth")
            Call DailyOptions.Attributes.Add("class", "ShowMonth")
        ElseIf FrequencyId = ScheduleGroup.Frequency.Monthly Then
            Call ctlMonthOptions.Attributes.Add("class", "ShowMonth")
            Me.rowDay.Visible = True
            Me.ASPxrdoVariable.Text = "The"
            Call DailyOptions.Attributes.Add("class", "HideMonth")
        ElseIf FrequencyId = ScheduleGroup.Frequency.Quarterly Then
            Call ctlMonthOptions.Attributes.Add("class", "ShowMonth")
            Me.ASPxrdoVariable.Visible = False
            Me.ASPxcboVariableTarget.Visible = True
            Me.rowDay.Visible = False
            Me.ASPxrdoVariable.Text = "The first"
            Call DailyOptions.Attributes.Add("class", "HideMonth")
        Else
            Call ctlMonthOptions.Attributes.Add("class", "HideMonth")
            Call DailyOptions.Attributes.Add("class", "HideMonth")
        End If
    End Sub

#End Region

#Region " Save "

    ''' <summary>
    ''' Writes the group, then its job mappings, then its next run date, in that order. The mappings
    ''' need the group ID, and the next run is computed from the group as reloaded after saving.
    ''' </summary>
    Private Sub SaveScheduleGroup()
        Dim strMode As String
        Dim intFrequencyId As Integer
        Dim intMonthlyType As Integer
        Dim intMonthlyDay As Integer
        Dim intVariableInterval As Integer
        Dim intVariableTarget As Integer
        Dim strDaysToRun As String
        Dim MergeOutput As Boolean
        Dim MailOutput As Boolean
        Dim intScheduleGroupID As Integer

        If Page.IsValid Then
            'Get the Add / Update Mode
            strMode = Request.QueryString("Mode")
            If strMode = Nothing Then
                strMode = "C"
            End If

            ' The monthly and quarterly fields start at defaults (specific day, day 1, interval 1,
            ' target 0). Frequencies that don't use them store these defaults unchanged.
            intFrequencyId = CType(Me.ASPxcboFrequency.SelectedItem.Value, Integer)
            intMonthlyType = ScheduleGroup.MonthlyTypeEnum.SpecificDay
            intMonthlyDay = 1
            intVariableInterval = 1
            intVariableTarget = 0

            ' Monthly takes either a specific day or a variable interval and target, following the
            ' radio; Quarterly is always variable. A selected item with a Nothing value keeps the
            ' default.
            If intFrequencyId = ScheduleGroup.Frequency.Monthly Then
                If Me.ASPxrdoSpecificDay.Checked = True Then
                    intMonthlyType = ScheduleGroup.MonthlyTypeEnum.SpecificDay
                    If Not Me.ASPxcboDay.SelectedItem.Value Is Nothing Then
                        intMonthlyDay = CType(Me.ASPxcboDay.SelectedItem.Value, Integer)
                    End If
                Else
                    intMonthlyType = ScheduleGroup.MonthlyTypeEnum.Variable
                    If Not Me.ASPxcboVariableInterval.SelectedItem.Value Is Nothing Then
                        intVariableInterval = CType(Me.ASPxcboVariableInterval.SelectedItem.Value, Integer)
                    End If
                    If Not Me.ASPxcboVariableTarget.SelectedItem.Value Is Nothing Then
                        intVariableTarget = CType(Me.ASPxcboVariableTarget.SelectedItem.Value, Integer)
                    End If
                End If
            ElseIf intFrequencyId = ScheduleGroup.Frequency.Quarterly Then
                intMonthlyType = ScheduleGroup.MonthlyTypeEnum.Variable
                If Not Me.ASPxcboVariableInterval.SelectedItem.Value Is Nothing Then
                    intVariableInterval = CType(Me.ASPxcboVariableInterval.SelectedItem.Value, Integer)
                End If
                If Not Me.ASPxcboVariableTarget.SelectedItem.Value Is Nothing Then
                    intVariableTarget = CType(Me.ASPxcboVariableTarget.SelectedItem.Value, Integer)
                End If
            End If

            'what days are selected
            strDaysToRun = ""
            ' Builds a comma list of the checked days' values in list order; for example, items
            ' with values 2 and 4 checked give "2,4". Non-daily groups store "".
            If intFrequencyId = ScheduleGroup.Frequency.Daily Then
                Dim objItem As ListEditItem

                For Each objItem In Me.ASPxchklstDaily.Items
                    If objItem.Selected = True Then
                        If strDaysToRun.Length = 0 Then
                            strDaysToRun &= objItem.Value.ToString
                        Else
                            strDaysToRun &= "," & objItem.Value.ToString
                        End If
                    End If
                Next objItem
            End If
            MergeOutput = False
            ' "Y" on the merge or email radio becomes True; any other value becomes False.
            If CType(Me.ASPxrdoMerge.SelectedItem.Value, String).ToString = "Y" Then
                MergeOutput = True
            Else
                MergeOutput = False
            End If
            MailOutput = False
            If CType(Me.ASPxrdoEmailReport.SelectedItem.Value, String).ToString = "Y" Then
                MailOutput = True
            Else
                MailOutput = False
            End If

            ' Mode "C" updates the group named by GroupID. Otherwise a new group is inserted with
            ' ID 0, and the returned ID is written to lblGroupID, which the mapping step below
            ' reads in both modes.
            If strMode = "C" Then
                ScheduleGroup.UpdateScheduleGroup(CType(Request.QueryString("GroupID"), Integer), Me.txtGroupDescription.Text, CType(Me.ASPxcboRoleList.SelectedItem.Value, Integer),
                                                  CType(Me.ASPxcboFrequency.SelectedItem.Value, Integer), Me.ASPxDateBegin.Date, Me.ASPxDateEnd.Date,
                                                  CType(Me.ASPxcboHour.SelectedItem.Value, Integer), CType(Me.ASPxcboMinute.SelectedItem.Value, Integer), CType(Me.ASPxcboAmPm.SelectedItem.Value, String).ToString,
                                                  intMonthlyType, intMonthlyDay, intVariableInterval, intVariableTarget, Nothing, MailOutput, Me.ASPxtxtSendMailTo.Text,
                                                  Me.ASPxtxtEmailFrom.Text, Me.ASPxtxtMailSubject.Text, Me.ASPxHtmlMailBody.Html, strDaysToRun, MergeOutput, Me.ASPxchkUseEachUserInRole.Checked)
            Else
                intScheduleGroupID = ScheduleGroup.InsertScheduleGroup(0, Me.txtGroupDescription.Text, CType(Me.ASPxcboRoleList.SelectedItem.Value, Integer),
                                                  CType(Me.ASPxcboFrequency.SelectedItem.Value, Integer), Me.ASPxDateBegin.Date, Me.ASPxDateEnd.Date,
                                                  CType(Me.ASPxcboHour.SelectedItem.Value, Integer), CType(Me.ASPxcboMinute.SelectedItem.Value, Integer), CType(Me.ASPxcboAmPm.SelectedItem.Value, String).ToString,
                                                  intMonthlyType, intMonthlyDay, intVariableInterval, intVariableTarget, Nothing, MailOutput, Me.ASPxtxtSendMailTo.Text,
                                                  Me.ASPxtxtEmailFrom.Text, Me.ASPxtxtMailSubject.Text, Me.ASPxHtmlMailBody.Html, strDaysToRun, MergeOutput, Me.ASPxchkUseEachUserInRole.Checked)
                Me.lblGroupID.Text = intScheduleGroupID.ToString
            End If

            'Save Mapping
            Dim intGroupID As Integer
            ' The group ID comes from lblGroupID here: in update mode it holds the ID shown by
            ' PopulateControls, and in add mode the ID just returned by the insert.
            intGroupID = CType(Me.lblGroupID.Text, Integer)
            'Delete the group's jobs first, since access to some of them may no longer be owned
            ScheduleGroupJob.DeleteScheduleGroupJobByGroupID(intGroupID)
            ' Mappings are rebuilt from scratch. Each job in the chosen list is inserted anew, so
            ' jobs moved out of the list lose their mapping.
            For Each liItem As ListEditItem In Me.lbChoosen.Items
                Dim intJobID As Integer = CInt(liItem.Value)
                ScheduleGroupJob.InsertScheduleGroupJob(intGroupID, intJobID)
            Next
            'Update Scheduled job to the Job Queue
            Dim objSched As New ScheduleGroup
            ' Reloads the saved group and stores its next scheduled run for this group ID, passing
            ' Mode through to NextScheduledRun.
            objSched = ScheduleGroup.GetScheduleGroupByID(intGroupID)
            ScheduleGroup.UpdateNextRunDate(objSched.NextScheduledRun(strMode), intGroupID)
        End If

    End Sub

#End Region

#Region "Reports Tab"
    ''' <summary>
    ''' Fills the available list with the non-alert jobs, using JobDescription as text and ID as
    ''' value. Each job already mapped to the group is then added to the chosen list by matching its
    ''' ID. A mapped job that is absent from the available list does not appear.
    ''' </summary>
    Private Sub PopulateReportList()
        Dim objJobs As List(Of ScheduleJob)
        Dim objList As List(Of ScheduleGroupJob)

        objJobs = ScheduleJob.GetNonAlertScheduleJobs()

        Me.lbAvailable.DataSource = objJobs
        Me.lbAvailable.TextField = "JobDescription"
        Me.lbAvailable.ValueField = "ID"
        Me.lbAvailable.DataBind()

        objList = ScheduleGroupJob.GetScheduleGroupJobsByGroupID(CType(Request.QueryString("GroupID"), Integer))
        For Each objJob As ScheduleGroupJob In objList
            Dim objListItem As ListEditItem
            objListItem = Me.lbAvailable.Items.FindByValue(objJob.JobID.ToString)
            If Not objListItem Is Nothing Then
                Me.lbChoosen.Items.Add(objListItem)
            End If
        Next


    End Sub

#End Region

End Class
