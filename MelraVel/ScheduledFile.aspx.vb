Imports System.IO
Imports System.Configuration
Imports Dorveno
Partial Public Class ScheduledFile
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load sets the branding and link list and reads FolderID, Rpt, FileType and JobID from
    ''' the query string. It then checks the session login and access rights, and finally shows an
    ''' .rpt file in the Crystal viewer, redirects to any other output file, or shows the error
    ''' panel.
    ''' </summary>
    Public Sub Page_Load (ByVal Sender As Object, ByVal Args As EventArgs) Handles Me.Load
        Dim ctlRC As BLL.ReportConstant = BLL.ReportConstant.GetReportConstant()
        If Not ctlRC Is Nothing Then
            ' The product name prefixes the title only when it has non-blank text, and the company
            ' label is set only under the same condition.
            If Not ctlRC.ProductName Is Nothing AndAlso ctlRC.ProductName.Trim.Length > 0 Then
                Page.Title = ctlRC.ProductName & " :: " & Page.Title
            End If
            If Not ctlRC.CompanyName Is Nothing AndAlso ctlRC.CompanyName.Trim.Length > 0 Then
                lblCompanyName.Text = ctlRC.CompanyName
            End If
            ' The help line and footer text are assigned as they are, even when empty or Nothing.
            lblFooter1.Text = ctlRC.HelpLine
            lblFooter2.Text = ctlRC.FooterText
        End If

        Dim links As List(Of BLL.Link) = BLL.Link.GetLinks()
        ctlLinks.DataSource = links
        ctlLinks.DataBind()

        ' CInt of a missing key gives 0, so an absent FolderID falls into the error 007 redirect
        ' and an absent JobID becomes 0; a non-numeric value throws here instead.
        Dim FolderID As Integer = CInt(Request.QueryString("FolderID"))
        Dim ReportName As String = Request.QueryString("Rpt")
        Dim FileType As String = Request.QueryString("FileType")
        Dim JobID As Integer = CInt(Request.QueryString("JobID"))

        ' A missing or empty Rpt overrides any FileType passed, which skips the history check and
        ' lands in the "ReportNotPassed" branch.
        If ReportName Is Nothing OrElse ReportName.Length = 0 Then
            FileType = "ReportNotPassed"
        End If

        If FolderID = 0 Then
            Response.Redirect("ApplicationError.aspx?Error=007&Page=ScheduledFile.aspx")
            Response.End()
        End If

        Dim CurrentUser As BLL.User = CType(Session("RSUser"), BLL.User)
        If CurrentUser Is Nothing Then
            FormsAuthentication.RedirectToLoginPage()
            Response.End()
        End If
        ' Access needs only one of four grants: super user, an authorized folder through either
        ' folder check, or document rights on the job's report. AndAlso short-circuits, so the job
        ' lookup runs only after the first three fail.
        If Not CurrentUser.IsSuperUser AndAlso Not BLL.DocumentFolder.IsAuthorizedFolder(FolderID, CurrentUser.ID) AndAlso Not BLL.UserFolderSecurity.IsUserAuthorizedToFolder(FolderID, CurrentUser.ID) AndAlso Not BLL.UserDocumentSecurity.IsUserAuthorizedToDocument(BLL.ScheduleJob.GetScheduleJobByID(JobID).ReportID, CurrentUser.ID) Then
            Response.Redirect("ApplicationError.aspx?Error=008&Page=ScheduledFile.aspx?Folder=" & FolderID)
            Response.End()
        End If
        ' The file asked for must be an output of that job, whose report is in that folder.
        If Not CurrentUser.IsSuperUser AndAlso FileType <> "ReportNotPassed" Then
            ' The history row is found by the raw Rpt value and must match both query IDs, so a
            ' real file name paired with another folder's ID is refused.
            Dim History As BLL.ScheduleHistory = BLL.ScheduleHistory.GetScheduleHistoryByFilename(ReportName)
            If History Is Nothing OrElse History.JobID <> JobID OrElse History.FolderID <> FolderID Then
                Response.Redirect("ApplicationError.aspx?Error=008&Page=ScheduledFile.aspx?Folder=" & FolderID)
                Response.End()
            End If
        End If

        ' A trailing backslash is added when missing, so "D:\Site" becomes "D:\Site\" before
        ' "Data\ScheduledOutput\" is appended.
        Dim BasePath As String = System.Configuration.ConfigurationManager.AppSettings("BasePath")
        If Right(BasePath, 1) <> "\" Then
            BasePath &= "\"
        End If
        If FileType = "rpt" Then
            CrystalReportViewer1.Visible = True
            Dim FileName As String = BasePath & "Data\ScheduledOutput\" & ReportName
            ' The containment check runs before File.Exists, so a name such as "..\web.config" is
            ' rejected without touching the disk.
            If IsInOutputFolder(BasePath & "Data\ScheduledOutput\", FileName) AndAlso File.Exists(FileName) Then
                ErrorPanel.Visible = False

                Dim rdPrint As New CrystalDecisions.CrystalReports.Engine.ReportDocument

                Try
                    ' OpenReportByTempCopy makes the engine work from a temporary copy of the
                    ' output file.
                    rdPrint.Load(FileName, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                Catch ex As Exception
                    Dim ctlEVSATOLog As New EVSATOLog()
                    ctlEVSATOLog.WriteComment("Unable to open Crystal Report from scheduled history")
                    ctlEVSATOLog.WriteEntry("ScheduledFile.aspx", "Error Opening Report", FileName)
                    ctlEVSATOLog.WriteEntry("ScheduledFile.aspx", "Exception", ex.Message)
                    ctlEVSATOLog.WriteEntry("ScheduledFile.aspx", "StackTrace", ex.StackTrace)
                    ctlEVSATOLog.Close()
                    ' Setting the document to Nothing keeps the next block from assigning it and
                    ' leaves Page_Unload nothing to close.
                    rdPrint.Dispose()
                    rdPrint = Nothing
                    DocumentNameCell.InnerHtml = Server.HtmlEncode(FileName)
                    CrystalReportViewer1.Visible = False
                    ErrorPanel.Visible = True
                End Try
                Try
                    If Not rdPrint Is Nothing Then
                        ' The assigned document stays open for the viewer and is closed and
                        ' disposed in Page_Unload.
                        CrystalReportViewer1.ReportSource = rdPrint
                    End If
                Catch ex As Exception
                    Dim ctlEVSATOLog As New EVSATOLog()
                    ctlEVSATOLog.WriteComment("Unable to load Crystal Report into viewer")
                    ctlEVSATOLog.WriteEntry("ScheduledFile.aspx", "Exception", ex.Message)
                    ctlEVSATOLog.WriteEntry("ScheduledFile.aspx", "StackTrace", ex.StackTrace)
                    ctlEVSATOLog.Close()
                End Try
                GC.Collect()
            Else
                DocumentNameCell.InnerHtml = Server.HtmlEncode(FileName)
                CrystalReportViewer1.Visible = False
                ErrorPanel.Visible = True
            End If
        ElseIf FileType = "ReportNotPassed" Then
            DocumentNameCell.InnerHtml = "The report name was not found in the database"
            CrystalReportViewer1.Visible = False
            ErrorPanel.Visible = True
        Else
            ' Other file types are not streamed; the browser is redirected to the relative URL,
            ' which resolves against this page's folder.
            Dim FileName As String = BasePath & "Data\ScheduledOutput\" & ReportName
            If IsInOutputFolder(BasePath & "Data\ScheduledOutput\", FileName) AndAlso File.Exists(FileName) Then
                CrystalReportViewer1.Visible = False
                ErrorPanel.Visible = False
                Response.Redirect("Data\ScheduledOutput\" & ReportName)
            Else
                ' The full server path is shown, HTML-encoded because ReportName comes from the
                ' query string.
                DocumentNameCell.InnerHtml = Server.HtmlEncode(FileName)
                CrystalReportViewer1.Visible = False
                ErrorPanel.Visible = True
            End If
        End If
    End Sub

    Private Sub Page_Unload(ByVal Sender As Object, ByVal Args As EventArgs) Handles Me.Unload
        ' TryCast gives Nothing when ReportSource was never set, as on every error path, so only a
        ' loaded document is closed.
        Dim rdPrint As CrystalDecisions.CrystalReports.Engine.ReportDocument = TryCast(CrystalReportViewer1.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)
        If Not rdPrint Is Nothing Then
            rdPrint.Close()
            rdPrint.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Both paths go through GetFullPath, which collapses ".." segments, and the root gets a
    ''' trailing separator so "ScheduledOutput2\x" is not taken as inside "ScheduledOutput". The
    ''' match ignores case, and any exception, such as from invalid path characters, yields False.
    ''' </summary>
    Private Shared Function IsInOutputFolder(ByVal Folder As String, ByVal FileName As String) As Boolean
        Try
            Dim root As String = Path.GetFullPath(Folder)
            If Not root.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                root &= Path.DirectorySeparatorChar
            End If
            Dim full As String = Path.GetFullPath(FileName)
            Return full.StartsWith(root, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
