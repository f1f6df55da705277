Imports DevExpress.Web
Imports FenreNix
Imports DorvenoWeb = MelraVel.DorvenoWeb
Imports Dorveno

Partial Public Class ScheduledReports
    Inherits System.Web.UI.Page
    Private _rsUser As FenreNix.User
    Private _currentGridLayout As String

    Public Sub Page_Load(Sender As Object, Args As EventArgs) Handles Me.Load
        ' Reassigned on every request, postbacks and callbacks included, because page fields start
        ' empty each time; the role checks below, the default-layout lookup and the layout row
        ' inserts and updates all read its ID or FullName.
        _rsUser = DorvenoWeb.CommonWeb.GetUserFromSession

        ' The title prefix and the role-based hiding run only on the first load. A blank product
        ' name leaves the title unchanged, while a product name P turns a title T into "P :: T".
        If Not Page.IsPostBack Then
            Dim ProductName As String = FenreNix.ReportConstant.GetReportConstantProductName
            If ProductName.Trim.Length > 0 Then
                Page.Title = ProductName & " :: " & Page.Title
            End If

            ' Super users, administrators and schedulers keep every control. Publishers and all
            ' other users get the same set hidden: the views picker and its button, the
            ' new-document and groups buttons, and the Run, Edit, Copy and Delete grid columns. Or
            ' is used, so all three role properties are evaluated.
            If _rsUser.IsSuperUser Or _rsUser.IsAdministrator Or _rsUser.IsScheduler Then
                'No Changes needed
            ElseIf _rsUser.IsPublisher Then
                lblViews.Visible = False
                ddlViews.Visible = False
                btnOpenView.Visible = False
                newScheduledDocument.Visible = False
                btnGroups.Visible = False
                gridScheduledJobs.Columns("Run").Visible = False
                gridScheduledJobs.Columns("Edit").Visible = False
                gridScheduledJobs.Columns("Copy").Visible = False
                gridScheduledJobs.Columns("Delete").Visible = False
            Else
                lblViews.Visible = False
                ddlViews.Visible = False
                btnOpenView.Visible = False
                newScheduledDocument.Visible = False
                btnGroups.Visible = False
                gridScheduledJobs.Columns("Run").Visible = False
                gridScheduledJobs.Columns("Edit").Visible = False
                gridScheduledJobs.Columns("Copy").Visible = False
                gridScheduledJobs.Columns("Delete").Visible = False
            End If
        End If
    End Sub

    Private Sub btnOpenView_Click(sender As Object, e As EventArgs) Handles btnOpenView.Click
        ' Values "1" to "4" open the queue, failed-jobs, last-run and log pages; any other value
        ' does nothing and the page simply posts back.
        Select Case ddlViews.SelectedValue
            Case "1"
                Me.Response.Redirect("ScheduleJobQueue.aspx")
            Case "2"
                Me.Response.Redirect("ScheduleFailedJobs.aspx")
            Case "3"
                Me.Response.Redirect("ScheduleLastJobsRun.aspx")
            Case "4"
                Me.Response.Redirect("ScheduleLog.aspx")
        End Select
    End Sub

    Private Sub btnGroups_Click(sender As Object, e As EventArgs) Handles btnGroups.Click
        Response.Redirect("ScheduleGroups.aspx")
    End Sub

    ''' <summary>
    ''' In Saving mode the layout goes to session. Otherwise the session copy is preferred, falling
    ''' back to the user's default ScheduleLayout. The fallback also caches the layout and its row
    ''' ID in session, so later loads skip the lookup and btnSaveGridLayout_Click knows which row to
    ''' overwrite.
    ''' </summary>
    Private Sub gridScheduledJobs_ClientLayout(sender As Object, e As ASPxClientLayoutArgs) Handles gridScheduledJobs.ClientLayout
        If e.LayoutMode = ClientLayoutMode.Saving Then
            Session("scheduleGridLayout") = e.LayoutData
            _currentGridLayout = e.LayoutData
        Else
            If Session("scheduleGridLayout") IsNot Nothing Then
                e.LayoutData = Session("scheduleGridLayout").ToString
                _currentGridLayout = Session("scheduleGridLayout").ToString
            Else
                Dim DefaultLayout As ScheduleLayout = ScheduleLayout.GetDefaultScheduleLayout(_rsUser.ID)
                If DefaultLayout IsNot Nothing Then
                    Dim Layout = DefaultLayout.GridLayout
                    If Layout.Trim.Length > 0 Then
                        e.LayoutData = Layout
                        _currentGridLayout = Layout
                        Session("scheduleGridLayout") = Layout
                        Session("GridLayoutID") = DefaultLayout.ID
                    End If
                    ' The header names the default view even when its stored layout is blank and
                    ' was therefore not applied.
                    panelGridLayouts.HeaderText = "Scheduled Document Views - Current View: " & DefaultLayout.LayoutName
                End If
            End If
            ' Reselects the row recorded by the last custom-button callback, so the row the user
            ' acted on stays highlighted after the layout is restored.
            If Session("scheduleSelectedRowKey") IsNot Nothing Then
                gridScheduledJobs.Selection.SelectRowByKey(Session("scheduleSelectedRowKey"))
            End If
        End If
    End Sub

    Private Sub gridScheduledJobs_CustomButtonCallback(sender As Object, e As ASPxGridViewCustomButtonCallbackEventArgs) Handles gridScheduledJobs.CustomButtonCallback
        ' The row is found by visible index, so the ID matches what the user currently sees after
        ' paging or sorting. It is also kept in session for reselection in
        ' gridScheduledJobs_ClientLayout.
        Dim jobId As String = CType(sender, ASPxGridView).GetRowValues(e.VisibleIndex, "ID").ToString
        Session("scheduleSelectedRowKey") = jobId
        Select Case e.ButtonID
            Case "btnRun"
                Dim job As FenreNix.ScheduleJob = FenreNix.ScheduleJob.GetScheduleJobByID(jobId)
                Dim outputExt As String = ""
                ' Maps the output type ID to the extension stored with the queued entry. Several
                ' IDs share an extension: 3 and 9 give xls, 5 and 7 give txt, and 6, 8 and 10 give
                ' rtf. An ID not listed leaves the extension empty.
                Select Case job.OutputTypeID
                    Case 1
                        outputExt = "rpt"
                    Case 2
                        outputExt = "pdf"
                    Case 3
                        outputExt = "xls"
                    Case 4
                        outputExt = "csv"
                    Case 5
                        outputExt = "txt"
                    Case 7
                        outputExt = "txt"
                    Case 6
                        outputExt = "rtf"
                    Case 9
                        outputExt = "xls"
                    Case 8
                        outputExt = "rtf"
                    Case 10
                        outputExt = "rtf"
                    Case 11
                        outputExt = "xml"
                End Select
                ' One GUID is passed to both the queue insert and the log insert, tying the log
                ' line to that queue entry.
                Dim guidString As String = Guid.NewGuid.ToString
                FenreNix.ScheduleHistory.InsertScheduleHistoryQueue(guidString, jobId, outputExt,
                                                           "QueuedOnDemand", Now)
                FenreNix.ScheduleLog.InsertScheduleLog(jobId, guidString, "Queued On Demand", "Job added to queue")
                ASPxWebControl.SetCallbackErrorMessage("")
                Me.lblMessage.Text = "The job has been added to the queue."
            Case "btnEdit"
                ' Edit rules depend on the role. Super users are always redirected. Administrators
                ' are redirected only if CheckPermissionsForAdmin passes for the report's folder.
                ' Schedulers may edit only jobs they created when the LimitSchedulers setting is
                ' "1", and any job otherwise. Everyone else gets the refusal text. The job is
                ' loaded only in the branches that need it.
                Dim nextUrl = "EditSchedule.aspx?JobId=" & jobId
                ' Roles here are read from the "RSUser" session entry, not from _rsUser.
                Dim currentUser As User = Session("RSUser")
                If currentUser.IsSuperUser Then
                    ASPxWebControl.RedirectOnCallback(nextUrl)
                ElseIf currentUser.IsAdministrator Then
                    Dim job As FenreNix.ScheduleJob = FenreNix.ScheduleJob.GetScheduleJobByID(jobId)
                    If SecurityRole.CheckPermissionsForAdmin(currentUser.ID, job.Report.FolderID) Then
                        ASPxWebControl.RedirectOnCallback(nextUrl)
                    Else
                        Me.lblMessage.Text = "You do not have permission to edit this job"
                    End If
                ElseIf currentUser.IsScheduler Then
                    If RSCommon.ReadDorvenoConfig("LimitSchedulers") = "1" Then
                        Dim job As FenreNix.ScheduleJob = FenreNix.ScheduleJob.GetScheduleJobByID(jobId)
                        If currentUser.ID = job.CreatedBy Then
                            ASPxWebControl.RedirectOnCallback(nextUrl)
                        Else
                            Me.lblMessage.Text = "You do not have permission to edit this job"
                        End If
                    Else
                        ASPxWebControl.RedirectOnCallback(nextUrl)
                    End If

                Else
                    Me.lblMessage.Text = "You do not have permission to edit this job"
                End If
            Case "btnCopy"
                ' Copy follows exactly the Edit rules; only Mode=Copy in the URL and the refusal
                ' wording differ.
                Dim nextUrl = "EditSchedule.aspx?Mode=Copy&JobId=" & jobId
                Dim currentUser As User = Session("RSUser")
                If currentUser.IsSuperUser Then
                    ASPxWebControl.RedirectOnCallback(nextUrl)
                ElseIf currentUser.IsAdministrator Then
                    Dim job As FenreNix.ScheduleJob = FenreNix.ScheduleJob.GetScheduleJobByID(jobId)
                    If SecurityRole.CheckPermissionsForAdmin(currentUser.ID, job.Report.FolderID) Then
                        ASPxWebControl.RedirectOnCallback(nextUrl)
                    Else
                        Me.lblMessage.Text = "You do not have permission to copy this job"
                    End If
                ElseIf currentUser.IsScheduler Then
                    If RSCommon.ReadDorvenoConfig("LimitSchedulers") = "1" Then
                        Dim job As FenreNix.ScheduleJob = FenreNix.ScheduleJob.GetScheduleJobByID(jobId)
                        If currentUser.ID = job.CreatedBy Then
                            ASPxWebControl.RedirectOnCallback(nextUrl)
                        Else
                            Me.lblMessage.Text = "You do not have permission to copy this job"
                        End If
                    Else
                        ASPxWebControl.RedirectOnCallback(nextUrl)
                    End If

                Else
                    Me.lblMessage.Text = "You do not have permission to copy this job"
                End If
            Case "btnHistory"
                Dim job As FenreNix.ScheduleJob = FenreNix.ScheduleJob.GetScheduleJobByID(jobId)
                ' Folder and file name come through job.Report. For example, job 42 in folder
                ' Sales with file Monthly.rpt yields
                ' ScheduleHistory.aspx?JobId=42&Folder=Sales&RptTitle=Monthly.rpt.
                Dim folder = job.Report.Folder.FolderName
                Dim document = job.Report.FileName
                Dim nextUrl = String.Format("ScheduleHistory.aspx?JobId={0}&Folder={1}&RptTitle={2}", jobId, folder,
                                            document)
                ASPxWebControl.RedirectOnCallback(nextUrl)
        End Select
    End Sub

    Protected Sub gridHistory_BeforePerformDataSelect(sender As Object, e As EventArgs)
        ' Runs just before this detail grid selects its data and stores the key of its master row
        ' in session under JobID. Each expanded master row therefore overwrites the value before
        ' its own detail query.
        Session("JobID") = (TryCast(sender, ASPxGridView)).GetMasterRowKeyValue
    End Sub

    Protected Sub gridLog_BeforePerformDataSelect(sender As Object, e As EventArgs)
        ' Same pattern one level deeper: the master history row's key is stored under HistoryID
        ' before the log grid selects data.
        Session("HistoryID") = (TryCast(sender, ASPxGridView)).GetMasterRowKeyValue
    End Sub

    Private Sub grdScheduleLayout_RowInserting(sender As Object, e As Data.ASPxDataInsertingEventArgs) Handles _
        grdScheduleLayout.RowInserting
        ' On insert, the stored layout is whatever the jobs grid's client layout is at this
        ' moment, and both audit names are set to the current user.
        e.NewValues("UserID") = _rsUser.ID
        e.NewValues("GridLayout") = gridScheduledJobs.SaveClientLayout
        e.NewValues("AddedBy") = _rsUser.FullName
        e.NewValues("ModifiedBy") = _rsUser.FullName
    End Sub

    Private Sub grdScheduleLayout_RowUpdating(sender As Object, e As Data.ASPxDataUpdatingEventArgs) Handles _
        grdScheduleLayout.RowUpdating
        e.NewValues("UserID") = _rsUser.ID
        ' On update, the value applied or saved earlier in this request is stored instead. If
        ' neither layout handler set it in this request, Nothing is written. AddedBy is left
        ' untouched.
        e.NewValues("GridLayout") = _currentGridLayout
        e.NewValues("ModifiedBy") = _rsUser.FullName
    End Sub

    Private Sub grdScheduleLayout_BeforePerformDataSelect(sender As Object, e As EventArgs) Handles _
        grdScheduleLayout.BeforePerformDataSelect
        ' Stores the user ID in session before the layout grid selects its rows.
        Session("ScheduleLayoutUserID") = _rsUser.ID
    End Sub

    Private Sub btnSaveGridLayout_Click(sender As Object, e As EventArgs) Handles btnSaveGridLayout.Click
        ' Overwrites the layout row whose ID is in session. That ID is set when the default layout
        ' loads or a view is picked in callbackPanel_Callback. Nothing happens when no ID is
        ' recorded or it is 0 or less, such as the "0" stored for a non-numeric selection.
        If Session("GridLayoutID") IsNot Nothing Then
            ' The session value is turned back into an Integer from its string form by implicit
            ' conversion.
            Dim layoutId As Integer = Session("GridLayoutID").ToString
            Dim gridLayout As String = gridScheduledJobs.SaveClientLayout
            If layoutId > 0 Then
                ScheduleLayout.UpdateGridLayout(layoutId, gridLayout)
            End If
        End If
    End Sub

    Private Sub callbackPanel_Callback(sender As Object, e As CallbackEventArgsBase) Handles callbackPanel.Callback
        Dim selectedGridID As Integer
        ' Only the first selected layout row is used. With no selection, selectedGridID stays 0,
        ' so no layout is loaded and the session ID is left as it was.
        Dim gridIDs As List(Of Object) = grdScheduleLayout.GetSelectedFieldValues(New [String]() {"ID"})
        If gridIDs.Count > 0 Then
            selectedGridID = gridIDs(0).ToString()
            If IsNumeric(selectedGridID) Then
                Session("GridLayoutID") = selectedGridID
            Else
                Session("GridLayoutID") = "0"
            End If
        End If
        ' Applies the stored layout of a positively numbered row and records it for RowUpdating. A
        ' blank stored layout is ignored, keeping the grid as it is.
        If selectedGridID > 0 Then
            Dim gridLayout As String = ScheduleLayout.GetGridLayoutbyID(selectedGridID)
            If gridLayout.Trim.Length > 0 Then
                gridScheduledJobs.LoadClientLayout(gridLayout)
                _currentGridLayout = gridLayout
            End If
        End If
        Dim selectedGridName As String = Nothing
        ' The header shows the selected view's name in the same text format the default-layout
        ' load uses.
        Dim gridNames As List(Of Object) = grdScheduleLayout.GetSelectedFieldValues(New [String]() {"LayoutName"})
        If gridNames.Count > 0 Then
            selectedGridName = gridNames(0).ToString()
            panelGridLayouts.HeaderText = "Scheduled Document Views - Current View: " & selectedGridName
        End If
    End Sub
End Class
