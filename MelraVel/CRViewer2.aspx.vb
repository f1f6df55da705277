Imports System.Web.UI
Imports Dorveno
Imports Dorveno.DataCollection
Imports System.Configuration
Imports System.Text

''' <summary>
''' Page that opens the Crystal report file chosen by the DocID query value and checks that the
''' session user may run it. It logs the report in to its databases, applies row security and hands
''' the document to CrystalReportViewer1, or sends reports whose viewer is PDF to CRViewer.aspx.
''' </summary>
Public Class CRViewer2
    Inherits System.Web.UI.Page
    'local report object
    Private _crystalReport As CrystalDecisions.CrystalReports.Engine.ReportDocument

    ''' <summary>
    ''' Initializes the report viewer
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CRViewer2_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Loading runs during Init so the viewer has its ReportSource before later page events;
        ' the Boolean result is ignored, so a failed load either redirects or leaves the viewer
        ' empty.
        LoadReport()
    End Sub

    Private Sub CRViewer2_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' The document is closed and disposed on every unload because it holds the temporary copy
        ' opened by Load; it is still Nothing when LoadReport returned before creating it.
        If _crystalReport IsNot Nothing Then
            _crystalReport.Close()
            _crystalReport.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Load the current report into the viewer
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LoadReport() As Boolean
        'get the required data from the querystring
        If Request.QueryString("DocID") Is Nothing Then
            ' A missing DocID is logged only when tracing is on, and the page then renders with no
            ' report.
            If IsTraceLogOn() Then
                Dim rsTL As New EVSATOLog
                rsTL.WriteComment("CRViewer.aspx_LoadReport - The querystring parameter(DocID) was not passed to the page")
                rsTL.Close()
            End If
            Return False
        End If

        Dim stringDelimiters() As String
        Dim returnCode As Integer = 0
        Dim reportID As Integer = 0
        Dim dorvenoReport As Report
        Dim strReportName As String
        Dim strFolderName As String
        Dim strFilePath As String
        Dim rsRepDBLogin As ReportDBLogIn
        Dim user As EVSATOUser
        Dim intUserID As Integer = 0
        Dim strViewer As String = ""

        ' The guard above already returned on a missing DocID, so reportID always comes from CInt
        ' here, and a non-numeric DocID throws from CInt.
        If Request.QueryString("DocID") Is Nothing Then
            reportID = 0
        Else
            reportID = CInt(Request.QueryString("DocID"))
        End If

        If IsTraceLogOn() Then
            Dim rsTL As New EVSATOLog
            rsTL.WriteComment("CRViewer2.aspx_LoadReport - Getting Report information from DB")
            rsTL.Close()
        End If

        'get the report information
        dorvenoReport = New Report(reportID)

        strFilePath = dorvenoReport.FilePath
        strReportName = dorvenoReport.FileName
        strFolderName = dorvenoReport.FolderName
        Dim intReportID As Integer = dorvenoReport.ReportId

        strViewer = ""
        ' The report's own Viewer setting wins, and an empty value falls back to GetDefaultViewer.
        If dorvenoReport.Viewer <> "" Then
            strViewer = dorvenoReport.Viewer
        Else
            strViewer = GetDefaultViewer()
        End If

        If strViewer = "PDF" Then
            ' Passing True to Redirect ends the response, so a report whose viewer is PDF is
            ' handed to CRViewer.aspx before any loading or permission check in this page.
            Response.Redirect("CRViewer.aspx?DocID=" & CStr(reportID), True)
        End If

        If IsTraceLogOn() Then
            Dim rsTL As New EVSATOLog
            rsTL.WriteComment("CRViewer2.aspx_LoadReport - Dorveno Report Information Retrieved")
            rsTL.Close()
        End If

        Dim strUserName As String = ""
        Dim strParams As String = ""
        Dim strParameters() As String = Nothing
        If Request.QueryString("User") Is Nothing Then
            strUserName = ""
        Else
            strUserName = Request.QueryString.Item("User").ToString
        End If

        If Request.QueryString("Params") Is Nothing Then
            strParams = ""
        Else
            strParams = Request.QueryString.Item("Params").ToString
            ' Params is split on commas, so "a,b" gives the two entries "a" and "b".
            strParameters = strParams.Split(Convert.ToChar(","))
        End If

        user = Nothing
        ' The user is found in this order: the EVSATOUser already in session, or else the User
        ' query value when it matches, ignoring case, the login of the FenreNix.User in
        ' Session("RSUser"). That new user is then cached in session. Anything else redirects with
        ' error 003.
        If Session("User") IsNot Nothing Then
            user = DirectCast(Session("User"), EVSATOUser)
        ElseIf strUserName.Length > 0 AndAlso Session("RSUser") IsNot Nothing AndAlso String.Compare(strUserName, CType(Session("RSUser"), FenreNix.User).UserLogin, True) = 0 Then
            user = New EVSATOUser(strUserName)
            Session.Add("User", user)
        Else
            Response.Redirect("ApplicationError.aspx?Error=003&Page=CRViewer2.aspx&User=unknown&Report=" & strReportName, True)
        End If

        ' The redirect above ends the request, so user is not Nothing when execution reaches here.
        intUserID = user.UserID
        ' Superusers skip the MayRunDocument check, and other users without the right are sent to
        ' error 024.
        If Not user.IsSuperUser AndAlso Not DorvenoWeb.CommonWeb.MayRunDocument(intUserID, reportID) Then
            Response.Redirect("ApplicationError.aspx?Error=024&Page=CRViewer2.aspx&Report=" & strReportName, True)
            Return False
        End If

        'load the report from the default report location
        Try
            _crystalReport = New CrystalDecisions.CrystalReports.Engine.ReportDocument()
            ' OpenReportByTempCopy opens a temporary copy of the .rpt file rather than the file
            ' itself, and Refresh asks the engine to fetch fresh data when the report runs.
            _crystalReport.Load(strFilePath, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
            _crystalReport.Refresh()
        Catch ex As Exception
            ' Load failures are always logged, whatever the trace setting, with the message, any
            ' inner exception message and the stack trace. The function then returns False and the
            ' viewer gets no source.
            Dim rsTL As New EVSATOLog
            rsTL.WriteComment("CRViewer2.aspx_LoadReport - Error Loading the Report")
            rsTL.WriteEntry("CRViewer2.aspx_LoadReport", "Error:", ex.Message)
            If ex.InnerException IsNot Nothing Then
                rsTL.WriteEntry("CRViewer2.aspx_LoadReport", "InnerException", ex.InnerException.Message)
            End If
            rsTL.WriteEntry("CRViewer2.aspx_LoadReport", "StackTrace", ex.StackTrace)
            rsTL.Close()
            Return False
        End Try

        If IsTraceLogOn() Then
            Dim rsTL As New EVSATOLog
            rsTL.WriteComment("CRViewer2.aspx_LoadReport - Report loaded into CR Report document object")
            rsTL.Close()
        End If


        'attach the report to the viewer
        rsRepDBLogin = New ReportDBLogIn  'the database login object for the report
        returnCode = 0

        If IsTraceLogOn() Then
            Dim rsTL As New EVSATOLog
            rsTL.WriteEntry("CRViewer2.LoadReport", "Check the DB Login", "Tables in the report: " & _crystalReport.Database.Tables.Count)
            rsTL.Close()
        End If

        ' The main report's tables are logged in first, and subreports only when that returns 0.
        ' In the Select below, 0 continues, 1 or 2 redirect to error 012, and any other code falls
        ' through with nothing shown.
        returnCode = rsRepDBLogin.DoDBLogIn(_crystalReport.Database.Tables, 0)
        If returnCode = 0 Then
            returnCode = rsRepDBLogin.SetDBLoginForSubReports(_crystalReport)
        End If

        Select Case returnCode
            Case 0 'no problems
                'Set default printing and export options
                If strViewer = "CRWebViewer" Then
                    ' Button and print-mode options are applied only for the CRWebViewer viewer.
                    SetReportViewerOptions(user.UserID, intReportID)
                End If

                'attach a rowsecurity formula if necessary
                Dim rowsecurity As New ReportRowSecurity(_crystalReport.Database.Tables, strFolderName, user.UserID, _crystalReport.RecordSelectionFormula, user.UserLogin)
                _crystalReport.RecordSelectionFormula = rowsecurity.GetRowSecurity()

                If IsTraceLogOn() Then
                    Dim rsTL As New EVSATOLog
                    rsTL.WriteComment("CRViewer2.aspx_LoadReport - Report ready to be sent to viewer")
                    rsTL.Close()
                End If

                Select Case strViewer
                    Case "CRWebViewer"
                        ' Usage is recorded before the report is shown, in both the CRWebViewer
                        ' and PDF branches.
                        DocumentUsage.InsertIntoDB(reportID, intUserID)
                        CrystalReportViewer1.ReportSource = _crystalReport
                    Case "PDF"
                        DocumentUsage.InsertIntoDB(reportID, intUserID)

                        ' The PDF is exported under BasePath\Data\ScheduledOutput with a unique
                        ' name, and the browser is then redirected to that file by its relative
                        ' path.
                        Dim rptFileName As String = GetTempFileName("PDF")
                        Dim pdfLocation As New StringBuilder()
                        pdfLocation.Append(ConfigurationSettings.AppSettings("BasePath"))
                        pdfLocation.Append("\Data\ScheduledOutput\")
                        pdfLocation.Append(rptFileName)

                        _crystalReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, pdfLocation.ToString)
                        Response.Redirect("Data\ScheduledOutput\" & rptFileName)

                    Case Else
                        ' Any other viewer name shows the report without recording usage and
                        ' without SetReportViewerOptions.
                        CrystalReportViewer1.ReportSource = _crystalReport

                End Select

            Case 1, 2 'report not found or login error

                Response.Redirect("ApplicationError.aspx?Error=012&Page=CRViewer2.aspx&Report=" & strReportName)

        End Select
    End Function

    ''' <summary>
    ''' The global print and export security switches set the default button states. A
    ''' RestrictedReport row for this report and user, when found, then overrides both. For example,
    ''' with export restricted globally but EnableExport true on the row, the export button is
    ''' shown.
    ''' </summary>
    Private Sub SetReportViewerOptions(ByVal intUserID As Integer, ByVal intReportID As Integer)

        Dim blnPrintRestricted As Boolean = IsGlobalPrintSecurityOn()
        Dim blnExportRestricted As Boolean = IsGlobalExportSecurityOn()
        Dim report As RestrictedReport = New RestrictedReport(intReportID, intUserID)

        If blnExportRestricted = True Then
            CrystalReportViewer1.HasExportButton = False
        Else
            CrystalReportViewer1.HasExportButton = True
        End If

        If blnPrintRestricted = True Then
            CrystalReportViewer1.HasPrintButton = False
        Else
            CrystalReportViewer1.HasPrintButton = True
        End If

        If report.AreRecordsFound Then
            If report.EnableExport = False Then
                CrystalReportViewer1.HasExportButton = False
            Else
                CrystalReportViewer1.HasExportButton = True
            End If

            If report.EnablePrinting = False Then
                CrystalReportViewer1.HasPrintButton = False
            Else
                CrystalReportViewer1.HasPrintButton = True
            End If
        End If


        ' open the hyperlink in a new window ( as specified in the settings area)
        If IsOpenHyperlinksOn() Then
            ' The open-hyperlinks setting decides whether report links open in a new window or in
            ' the same one.
            CrystalReportViewer1.HyperlinkTarget = "_blank"
        Else
            CrystalReportViewer1.HyperlinkTarget = "_self"
        End If

        Try
            Dim opts As ReportViewerOptions = New ReportViewerOptions()
            ' Only the exact lowercase value "pdf" selects PDF printing, and any other value
            ' selects ActiveX. An exception while reading the options falls back to PDF.
            If opts.PrintMode = "pdf" Then
                CrystalReportViewer1.PrintMode = CrystalDecisions.Web.PrintMode.Pdf
            Else
                CrystalReportViewer1.PrintMode = CrystalDecisions.Web.PrintMode.ActiveX
            End If
        Catch ex As Exception
            CrystalReportViewer1.PrintMode = CrystalDecisions.Web.PrintMode.Pdf
        End Try
    End Sub

    ''' <summary>
    ''' Builds a unique file name from the GUID in "N" form (32 hex digits) and the current time to
    ''' hundredths of a second, giving rstmp&lt;guid&gt;_yyyy_MM_dd HHmmssff plus an extension. The
    ''' type match is case-sensitive, and an unknown type gets no extension.
    ''' </summary>
    Private Shared Function GetTempFileName(FileType As String) As String
        Dim s As String = Guid.NewGuid().ToString("N")

        Dim tmpRptFile As String

        tmpRptFile = String.Format("rstmp{0}_{1:yyyy_MM_dd HHmmssff}", s, Date.Now)

        Select Case FileType
            Case "RPT"
                tmpRptFile = tmpRptFile & ".rpt"
            Case "PDF"
                tmpRptFile = tmpRptFile & ".pdf"
            Case "Excel"
                tmpRptFile = tmpRptFile & ".xls"
            Case "CSV"
                tmpRptFile = tmpRptFile & ".csv"
            Case "Text"
                tmpRptFile = tmpRptFile & ".txt"
        End Select

        Return tmpRptFile
    End Function

End Class
