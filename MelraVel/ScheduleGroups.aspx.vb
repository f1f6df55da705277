' Lets administrators list schedule groups, run a group's report jobs on demand, or open a group
' for editing. Running a group exports each job through CrystalReportExport and writes one history
' row per export. When the group is set to email, it either mails the exported files or first
' merges them into one PDF and mails that. When the group's role uses each user in it, the whole
' job list is exported and mailed separately for every user. The grid layout and the last row
' acted on are kept in session, so the grid comes back the same after postbacks.
Imports System.Collections.Generic
Imports System.Net.Mail
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DevExpress.XtraReports.Web.ReportDesigner
Imports FenreNix
Imports System.Text
Imports System.IO
Imports System.Collections
Imports Dorveno
Imports System.Configuration
Imports DevExpress.Web

Public Class ScheduleGroups
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'For Page Title
        Dim AppTitle As String = FenreNix.ReportConstant.GetReportConstantProductName()
        ' An empty or whitespace product name leaves the page title unchanged.
        If AppTitle.Trim.Length > 0 Then
            Page.Title = AppTitle & " :: " & Page.Title
        End If

        Dim currentUser As User = CType(HttpContext.Current.Session("RSUser"), User)
        ' Response.Redirect with one argument ends the response, so a missing user never reaches
        ' the role check below.
        If currentUser Is Nothing Then
            Response.Redirect("ApplicationError.aspx?Error=022&Page=ScheduleGroups.aspx")
        End If
        ' Only super users and administrators may use this page; anyone else is sent to the error
        ' page with their login in the query string.
        If currentUser.IsSuperUser = False AndAlso currentUser.IsAdministrator = False Then
            Response.Redirect("ApplicationError.aspx?Error=022&User=" & currentUser.UserLogin & "&Page=ScheduleGroups.aspx")
        End If


        If Not (Page.IsPostBack) Then
        End If

    End Sub

    Private Sub btnReturn_Click(sender As Object, e As EventArgs) Handles btnReturn.Click
        Response.Redirect("ScheduledReports.aspx")
    End Sub

    Private Sub gridScheduledGroups_ClientLayout(sender As Object, e As DevExpress.Web.ASPxClientLayoutArgs) Handles gridScheduledGroups.ClientLayout
        ' The layout string is kept for the session; on loading it is restored and the row last
        ' acted on by a custom button is selected again.
        If e.LayoutMode = ClientLayoutMode.Saving Then
            Session("scheduleGroupsGridLayout") = e.LayoutData
        ElseIf e.LayoutMode = ClientLayoutMode.Loading Then
            If Not Session("scheduleGroupsGridLayout") Is Nothing Then
                e.LayoutData = Session("scheduleGroupsGridLayout").ToString
            End If
            If Not Session("scheduleGroupsSelectedRowKey") Is Nothing Then
                gridScheduledGroups.Selection.SelectRowByKey(Session("scheduleGroupsSelectedRowKey"))
            End If
        End If
    End Sub

    Private Sub gridScheduledGroups_CustomButtonCallback(sender As Object, e As ASPxGridViewCustomButtonCallbackEventArgs) Handles gridScheduledGroups.CustomButtonCallback

        ' The group key is read from the ID column of the clicked row and saved so that
        ' ClientLayout can select that row again.
        Dim groupID As String = CType(sender, ASPxGridView).GetRowValues(e.VisibleIndex, "ID").ToString
        Session("scheduleGroupsSelectedRowKey") = groupID

        Select Case (e.ButtonID)
            Case "btnRun"
                RunGroupNow(groupID)
                ' RunGroupNow runs synchronously, so the label shows only after every export and
                ' email for the group has finished.
                lblGroupSubmitted.Visible = True
            Case "btnEdit"
                ' Response.Redirect cannot be used inside a grid callback, so the DevExpress
                ' helper sends the browser to the edit page instead.
                ASPxWebControl.RedirectOnCallback("EditScheduleGroup.aspx?Mode=C&GroupID=" & groupID)
        End Select

    End Sub

    Private Shared Sub RunGroupNow(ByVal groupID As String)
        'Load all the scheduled jobs from this group
        Dim groupJobs As List(Of FenreNix.ScheduleGroupJob) = FenreNix.ScheduleGroupJob.GetScheduleGroupJobsByGroupID(CInt(groupID))
        Dim objScheduleGroup As New FenreNix.ScheduleGroup
        objScheduleGroup = FenreNix.ScheduleGroup.GetScheduleGroupByID(CInt(groupID))

        Dim exportFiles As New ArrayList

        ' Per-user mode: each user in the role gets a separate export of every job and, if the
        ' group emails, a separate message.
        If objScheduleGroup.RoleID > 0 AndAlso objScheduleGroup.UseEachUserInRole Then
            'Send Individual System Reports to each user in the Role
            Dim roleUsers As List(Of User) = FenreNix.User.GetUsersInRole(objScheduleGroup.RoleID)
            For Each roleUser As User In roleUsers
                ' Cleared for each user so that one user's files are never attached to another
                ' user's email.
                exportFiles.Clear()
                For Each groupJob As FenreNix.ScheduleGroupJob In groupJobs
                    Dim recScheduleJob As FenreNix.ScheduleJob
                    recScheduleJob = FenreNix.ScheduleJob.GetScheduleJobByID(groupJob.JobID)

                    Dim expRpt As New CrystalReportExport(recScheduleJob)
                    ' The export runs for this user's ID, and the history row records this user's
                    ' email as the recipient.
                    expRpt.UserIDFromRole = roleUser.ID
                    expRpt.EmailOutput = False
                    expRpt.DoExport()
                    ' History is written for both success and failure; only the status text
                    ' differs.
                    If expRpt.WasExported Then
                        FenreNix.ScheduleHistory.InsertScheduleHistory(expRpt.HistoryID, recScheduleJob.ID, expRpt.ScheduleHistoryFileName,
                                                              expRpt.FileType, "Success", expRpt.ExportStartTime, expRpt.ExportEndTime,
                                                              expRpt.ExportExecutionTime, roleUser.Email, "Y", expRpt.ScheduleJobMessage, 0, False)
                    Else
                        FenreNix.ScheduleHistory.InsertScheduleHistory(expRpt.HistoryID, recScheduleJob.ID, expRpt.ScheduleHistoryFileName,
                                                              expRpt.FileType, "Failed", expRpt.ExportStartTime, expRpt.ExportEndTime,
                                                              expRpt.ExportExecutionTime, roleUser.Email, "Y", expRpt.ScheduleJobMessage, 0, False)
                    End If
                    If objScheduleGroup.IsEmailReport Then
                        ' The destination path is added even when the export failed; EmailOutput
                        ' skips any path whose file does not exist.
                        exportFiles.Add(expRpt.DestinationFileName)
                    End If
                Next
                If objScheduleGroup.IsEmailReport AndAlso objScheduleGroup.IsOutputMerged Then
                    ' Passing the user's ID makes EmailOutput address the mail to that user alone.
                    MergeFilesAndSend(objScheduleGroup, exportFiles, roleUser.ID)
                ElseIf objScheduleGroup.IsEmailReport Then
                    EmailOutput(objScheduleGroup, exportFiles, roleUser.ID)
                End If
            Next
        Else
            'Send out the Group Reports
            For Each groupJob As FenreNix.ScheduleGroupJob In groupJobs
                Dim recScheduleJob As FenreNix.ScheduleJob
                recScheduleJob = FenreNix.ScheduleJob.GetScheduleJobByID(groupJob.JobID)

                Dim expRpt As New CrystalReportExport(recScheduleJob)
                'Pass the Role - to allow export for each user in the Role
                If objScheduleGroup.RoleID > 0 Then
                    Dim role As SecurityRole = SecurityRole.GetSecurityRoleByID(objScheduleGroup.RoleID)
                    expRpt.RoleID = role.ID
                    expRpt.Role = role.Role
                End If

                expRpt.EmailOutput = False
                expRpt.DoExport()
                If expRpt.WasExported Then
                    ' Here the history recipient comes from the export's SendMailTo rather than
                    ' from a single user.
                    FenreNix.ScheduleHistory.InsertScheduleHistory(expRpt.HistoryID, recScheduleJob.ID, expRpt.ScheduleHistoryFileName, expRpt.FileType, "Success", expRpt.ExportStartTime, expRpt.ExportEndTime, expRpt.ExportExecutionTime, expRpt.SendMailTo, "Y", expRpt.ScheduleJobMessage, 0, False)
                Else
                    FenreNix.ScheduleHistory.InsertScheduleHistory(expRpt.HistoryID, recScheduleJob.ID, expRpt.ScheduleHistoryFileName, expRpt.FileType, "Failed", expRpt.ExportStartTime, expRpt.ExportEndTime, expRpt.ExportExecutionTime, expRpt.SendMailTo, "Y", expRpt.ScheduleJobMessage, 0, False)
                End If
                If objScheduleGroup.IsEmailReport Then
                    exportFiles.Add(expRpt.DestinationFileName)
                End If
            Next

            If objScheduleGroup.IsEmailReport AndAlso objScheduleGroup.IsOutputMerged Then
                ' Passing 0 means no single user, so EmailOutput uses the group's SendMailTo list;
                ' if UseEachUserInRole is set, nothing is sent.
                MergeFilesAndSend(objScheduleGroup, exportFiles, 0)
            ElseIf objScheduleGroup.IsEmailReport Then
                EmailOutput(objScheduleGroup, exportFiles, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one message with every existing output file attached. It then sends it either to the
    ''' single user given by UserIDInRole (per-user mode) or once per address in SendMailTo,
    ''' changing only the To line between sends.
    ''' </summary>
    Private Shared Sub EmailOutput(objScheduleGroup As FenreNix.ScheduleGroup, outputFiles As ArrayList, Optional UserIDInRole As Integer = 0)
        Using message As New MailMessage()
            ' In VB a string equals Nothing when it is empty too, so an empty MailFrom also leaves
            ' From to the SmtpClient's configured default.
            If Not objScheduleGroup.MailFrom = Nothing Then
                message.From = New MailAddress(objScheduleGroup.MailFrom)
            End If
            message.Subject = objScheduleGroup.MailSubject
            message.Body = objScheduleGroup.MailBody
            message.IsBodyHtml = True
            message.BodyEncoding = Encoding.Default

            For Each fileName As String In outputFiles
                Dim fi As New System.IO.FileInfo(fileName)
                ' Missing files, such as those from failed exports, are skipped rather than
                ' stopping the send.
                If fi.Exists Then
                    Dim attachment As Attachment = New Attachment(fi.FullName)
                    message.Attachments.Add(attachment)
                End If
            Next

            'Send to all users in the Role, each getting their own copy of the email
            Using smtp As New SmtpClient()

                If objScheduleGroup.UseEachUserInRole Then
                    Dim mailTo As String = ""
                    ' A UserIDInRole of 0 leaves mailTo empty, so the send below is skipped.
                    If UserIDInRole > 0 Then
                        Dim u As New User
                        u = FenreNix.User.GetUserByID(UserIDInRole)
                        mailTo = u.Email
                    End If

                    If mailTo.Length > 0 Then
                        If Dorveno.RSCommon.IsTraceLogOn() Then
                            Dim log As New EVSATOLog
                            log.WriteEntry("Email Report", "EmailTo", mailTo)
                            log.Close()
                        End If

                        Try
                            message.To.Clear()
                            message.To.Add(mailTo)
                            smtp.Send(message)

                        Catch ex As Exception
                            Dim log As New EVSATOLog
                            log.WriteComment("Unable to send mail.")
                            log.WriteEntry("Email Report", "Exception", ex.Message)
                            If ex.InnerException IsNot Nothing Then
                                log.WriteEntry("Email Report", "Inner Exception", ex.InnerException.Message)
                            End If
                            log.WriteEntry("Email Report", "StackTrace", ex.StackTrace)
                            log.Close()

                        End Try
                    End If
                Else
                    Dim mailTo() As String = objScheduleGroup.SendMailTo.Split(Convert.ToChar(";"))
                    For Each sTo As String In mailTo
                        If sTo.Length > 1 Then
                            If Dorveno.RSCommon.IsTraceLogOn() Then
                                Dim log As New EVSATOLog
                                log.WriteEntry("Email Report", "EmailTo", sTo)
                                log.Close()
                            End If
                            Try
                                ' Clearing To before each send gives each address its own copy
                                ' instead of piling up recipients.
                                message.To.Clear()
                                message.To.Add(sTo)
                                ' Rewind the attachments: an earlier send read them to their end
                                For Each a As Attachment In message.Attachments
                                    a.ContentStream.Position = 0
                                Next
                                smtp.Send(message)
                            Catch ex As Exception
                                Dim log As New EVSATOLog
                                log.WriteComment("Unable to send mail.")
                                log.WriteEntry("Email Group", "Exception", ex.Message)
                                If ex.InnerException IsNot Nothing Then
                                    log.WriteEntry("Email Group", "Inner Exception", ex.InnerException.Message)
                                End If
                                log.WriteEntry("Email Group", "StackTrace", ex.StackTrace)
                                log.Close()
                            End Try
                        End If
                    Next
                End If

            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Merges the exported files into one PDF, named from the group description and a timestamp,
    ''' then mails only that PDF.
    ''' </summary>
    Private Shared Sub MergeFilesAndSend(objScheduleGroup As FenreNix.ScheduleGroup, outputFiles As ArrayList, Optional UserIDInRole As Integer = 0)

        Dim pdfOutput As String = ""
        ' The timestamp runs down to hundredths of a second, which keeps the names of repeated
        ' runs apart; a description such as "A/B" splits at the invalid slash and is joined as
        ' "A_B".
        Dim strFileDate As String = DateTime.Now.ToString("yyyy_MM_dd HHmmssff")
        ' The group description, with characters invalid in file names replaced, is used in the
        ' file name, under BasePath\Data\ScheduledOutput.
        pdfOutput = String.Format("{0}\Data\ScheduledOutput\{1}_{2}.pdf", System.Configuration.ConfigurationManager.AppSettings("BasePath"),
            String.Join("_", If(objScheduleGroup.GroupDescription, "").Split(Path.GetInvalidFileNameChars())), strFileDate)
        ' The merged path is wrapped in a one-item list so that EmailOutput attaches only it, with
        ' the same per-user or address-list routing.
        PDFMerge.MergeOutput(outputFiles, pdfOutput)

        Dim newFiles As New ArrayList
        newFiles.Add(pdfOutput)
        EmailOutput(objScheduleGroup, newFiles, UserIDInRole)

    End Sub

End Class
