Imports FenreNix
Imports Dorveno.RSCommon
Imports Dorveno
Imports Dorveno.Common
Imports Dorveno.Common.Utilities
Imports Dorveno.CR
Imports Dorveno.DataProvider
Imports Dorveno.ObjectCaching.API
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' Shows or exports the Crystal report for the DocID query string once the product switch, optional
''' 32-character key, user and run rights pass, and failed checks redirect to ApplicationError.aspx
''' with a code. On a first request Page_Load disposes any report cached in Session under
''' "CRReportRSExpress_" plus the DocID. LoadReport then loads the file, logs on, applies row
''' security and parameters, and caches the report. It then binds it to CrystalReportViewer1, passes
''' it to CheckSendTo, exports it to a file, or redirects to CRViewerPDF.aspx. On postbacks
''' CRViewer_Init rebinds the cached report. The export path and the close button dispose it and
''' drop its Session entry.
''' </summary>
Public Class CRViewer
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the report for this page instance only: CRViewer_Init sets it from Session when a
    ''' cached copy exists, and LoadReport creates a new one on a first request.
    ''' </summary>
    Private _CrystalReport As ReportDocument
    ''' <summary>
    ''' File name handed to CheckSendTo; taken from ExtFileName, but a FileName query value replaces
    ''' it when both are given.
    ''' </summary>
    Private _extFileName As String = ""
    ''' <summary>
    ''' True only after LoadReport binds the report to the viewer in this same request, and
    ''' LoadReport runs only on a first request. It therefore stays False on postbacks, which keeps
    ''' CrystalReportViewer1_Unload from calling CheckSendTo then.
    ''' </summary>
    Private _usingCrystalViewerControl As Boolean = False
    ''' <summary>
    ''' Stays 0 unless FileLocation is numeric; passed on to CheckSendTo.
    ''' </summary>
    Private _fileLocationID As Integer = 0
    ''' <summary>
    ''' Turns False only for the Display values "0", "no" or "false"; no value or any other value
    ''' keeps the report on screen instead of sending it through CheckSendTo.
    ''' </summary>
    Private _display As Boolean = True
    ''' <summary>
    ''' Raw DocID text as given, used for Session keys and the Excel viewer redirect; LoadReport
    ''' parses its own integer copy.
    ''' </summary>
    Private _docID As String = ""
    Private Enum ExportType
        Undefined = 0
        CrystalReport = 1
        PDF = 2
        Excel = 3
        CSV = 4
        Text = 5
        Word = 6
        TabSeparated = 7
        RichText = 8
        ExcelData = 9
        EditableRTF = 10
    End Enum

    ''' <summary>
    ''' Runs before Page_Load on every request, postbacks included. It reads the query string into
    ''' the fields and, when a report for this DocID is cached in Session, binds it to the viewer so
    ''' it has a report on postbacks, when LoadReport does not run.
    ''' </summary>
    Private Sub CRViewer_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        'Set the exports if they were set in config file; otherwise, default to all of them
        Dim allowedFormats As Integer = 0
        ' The config value is read as text and parsed with CInt, so a non-numeric entry throws
        ' here; 268435455 is used only when the lookup returns an empty string.
        If GetDorvenoConfigStringValue("AllowedExportFormats", "1791") <> "" Then
            allowedFormats = CInt(GetDorvenoConfigStringValue("AllowedExportFormats", "1791"))
        Else
            allowedFormats = 268435455
        End If
        CrystalReportViewer1.AllowedExportFormats = allowedFormats

        Dim reportToLoad As String = ""

        If Not Request.QueryString("DocID") Is Nothing Then
            _docID = Request.QueryString("DocID").ToString
        End If

        'get ExtFileName, if passed in
        If Request.QueryString("ExtFileName") Is Nothing Then
            _extFileName = ""
        Else
            _extFileName = Request.QueryString("ExtFileName").ToString
        End If

        'get FileName for external file name in RSE ScheduleView, if passed in
        If Not Request.QueryString("FileName") Is Nothing Then
            ' FileName is read after ExtFileName, so with both present FileName wins.
            _extFileName = Request.QueryString("FileName").ToString
        End If

        'get display
        If Request.QueryString("Display") Is Nothing Then
            _display = True
        Else
            Dim displayParam As String = Request.QueryString("Display").ToString.ToLower
            ' Compared after ToLower, so "No" and "FALSE" also turn display off.
            If displayParam = "0" OrElse displayParam = "no" OrElse displayParam = "false" Then
                _display = False
            End If
        End If

        'get FileLocation, if passed in
        If Not Request.QueryString("FileLocation") Is Nothing Then
            ' IsNumeric accepts decimals, so "2.5" passes and CInt rounds it to even, giving 2; a
            ' non-numeric value leaves the field at 0.
            If IsNumeric(Request.QueryString("FileLocation").ToString) = True Then
                _fileLocationID = CInt(Request.QueryString("FileLocation").ToString)
            Else
                'invalid doc id
            End If
        End If

        ' With no DocID the key is the bare prefix "CRReportRSExpress_".
        reportToLoad = "CRReportRSExpress_" & _docID

        'Remnant from legacy crystal viewer with postbacks and sessions, but we encounter the same thing in a shared context with RSE
        If Not Session(reportToLoad) Is Nothing Then
            If Dorveno.RSCommon.IsTraceLogOn Then
                Dim log As New EVSATOLog
                log.WriteComment("CRViewer.PageInit - Get report from Session")
                log.Close()
            End If
            ' The stored object is cast back to ReportDocument; LoadReport stores it under the
            ' same prefix followed by the parsed DocID.
            _CrystalReport = CType(Session(reportToLoad), ReportDocument)
            CrystalReportViewer1.ReportSource = _CrystalReport
        End If

    End Sub
    ''' <summary>
    ''' Acts on first requests only: it disposes any cached report for this DocID, resets the export
    ''' markers, runs the switch and key checks, then calls LoadReport. Postbacks skip all of it and
    ''' rely on the binding made in CRViewer_Init.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim productName As String = FenreNix.ReportConstant.GetReportConstantProductName

        ' The title becomes "<product> :: <page title>" only when the product name has non-blank
        ' text.
        If productName.Trim.Length > 0 Then
            Me.Page.Title = productName & " :: " & Me.Page.Title
        End If

        If Not Page.IsPostBack Then

            If Dorveno.RSCommon.IsTraceLogOn() Then
                Dim log As New EVSATOLog
                log.WriteComment("CRViewer.aspx_PageLoad - First time run, doing cleanup")
                log.Close()
            End If
            ' Any exception during this cleanup is swallowed, so a broken cached object does not
            ' stop the report from loading.
            Try

                'get the doc id
                If Not Request.QueryString("DocID") Is Nothing Then
                    Dim reportToLoad As String = "CRReportRSExpress_" & Request.QueryString("DocID").ToString
                    'check the session variable for a cached version of the cr report
                    If Not Session(reportToLoad) Is Nothing Then

                        'do cleanup
                        _CrystalReport = CType(Session(reportToLoad), ReportDocument)
                        ' CRViewer_Init has already bound this same cached entry to the viewer
                        ' under the same condition. Disposing it and clearing ReportSource keeps
                        ' the old report from being shown before LoadReport builds a fresh one.
                        _CrystalReport.Close()
                        _CrystalReport.Dispose()
                        GC.Collect()
                        Session.Remove(reportToLoad)
                        CrystalReportViewer1.ReportSource = Nothing
                    End If
                End If
            Catch ex As Exception

            End Try

            ' "0" tells CrystalReportViewer1_Unload there is nothing to send; LoadReport writes
            ' the real DocID once it parses it.
            hideDocID.Value = "0"
            ' Reset for the new run so a "true" left in this Session by an earlier report does not
            ' make the Unload handler skip CheckSendTo.
            Session("ReportExported") = "false"

            ' Error 026 is also used by LoadReport when the document's own RSExpressActive option
            ' is "no".
            If Not IsRSExpressActive() Then
                Response.Redirect("ApplicationError.aspx?Error=026&Page=CRViewer.aspx")
                Return
            End If

            If UseRSExpressUniqueKey() Then
                If Request.QueryString("Key") Is Nothing Then
                    Response.Redirect("ApplicationError.aspx?Error=027&Page=CRViewer.aspx")
                    Return
                Else
                    ' Only the trimmed length is checked here. LoadReport later compares the
                    ' untrimmed value to the document's RSExpressUniqueKey option, so a
                    ' 32-character key passes here and must then match that option exactly.
                    If Request.QueryString("Key").ToString.Trim.Length <> 32 Then
                        Response.Redirect("ApplicationError.aspx?Error=028&Page=CRViewer.aspx")
                        Return
                    End If
                End If
            End If

            ' After a redirect inside its Try block LoadReport returns True, so 006 is sent only
            ' when it returns False. That happens on a failed Load or Refresh, or on any other
            ' exception that is not a thread abort.
            If LoadReport() = False Then
                Response.Redirect("ApplicationError.aspx?Error=006&Page=CRViewer.aspx")
            End If

        End If

    End Sub
    Private Sub CRViewer_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload

    End Sub

    ''' <summary>
    ''' Works out who is asking and whether they may run the document, builds the ReportDocument,
    ''' caches it in Session and picks one output route. True means the request was handled or
    ''' redirected; False means Page_Load should show error 006.
    ''' </summary>
    Private Function LoadReport() As Boolean
        'given the doc id, find the location of the report and load it.
        If Request.QueryString("DocID") Is Nothing Then
            Dim log As New EVSATOLog
            log.WriteComment("CRViewer.aspx_LoadReport - The querystring parameter(DocID) was not passed to the page")
            log.Close()
            ' This redirect sits outside the Try, so its thread abort goes straight up through
            ' Page_Load instead of reaching the Catch at the end.
            Response.Redirect("ApplicationError.aspx?Error=025&Page=CRViewer.aspx", True)
            Return False
        End If

        Try
            If Dorveno.RSCommon.IsTraceLogOn() Then
                Dim log As New EVSATOLog
                log.WriteComment("CRViewer.aspx_LoadReport - Getting Report information from DB")
                log.Close()
            End If

            ' A non-numeric DocID makes CInt throw, which the outer Catch turns into False and so
            ' into error 006.
            Dim intDocID As Integer = CInt(Request.QueryString("DocID"))

            ' The hidden field carries the parsed DocID to CrystalReportViewer1_Unload and to the
            ' CheckSendTo calls below, which read it back with CInt.
            hideDocID.Value = intDocID.ToString
            Dim doc As Document = Document.GetDocumentByID(intDocID)
            Dim strFilePath As String = doc.FilePath
            Dim strFileName As String = doc.FileName
            Dim strFolder As String = doc.Folder.FolderName
            Dim documentID As Integer = doc.ID

            Me.ASPxlblReportTitle.Text = "Report: " & doc.Title

            ' Excel documents go to ExcelViewer.aspx with the original DocID text before any key
            ' or user check runs here.
            If doc.ReportType = "Excel" Then
                'this looks like it is an excel document instead of crystal report, redirect to Excel Viewer
                Response.Redirect("ExcelViewer.aspx?DocID=" & _docID, True)
                Return True
            End If

            'Check that the document has not been switched off for this version of Crystal
            Dim strOptionValue As String = DocumentOption.GetOptionValueByReportIDAndDescription(intDocID, "RSExpressActive")
            ' An empty option value leaves the document enabled; only "no", in any letter case,
            ' turns it off.
            If Not strOptionValue = String.Empty Then
                If strOptionValue.ToLower = "no" Then
                    Response.Redirect("ApplicationError.aspx?Error=026&Page=CRViewer.aspx")
                    Return True
                End If
            End If

            'Check for unique key in Document Options 
            If Not Request.QueryString("Key") Is Nothing Then
                Dim strKey As String = Request.QueryString("Key").ToString
                ' A blank Key skips this comparison, while a non-blank one must equal the option
                ' value exactly, case included.
                If strKey.Trim.Length > 0 Then
                    Dim strUniqueKey As String = DocumentOption.GetOptionValueByReportIDAndDescription(intDocID, "RSExpressUniqueKey")
                    If strUniqueKey <> strKey Then
                        Response.Redirect("ApplicationError.aspx?Error=028&Page=CRViewer.aspx")
                        ' Where the redirect does not end LoadReport, True ends it here without Page_Load's 006.
                        Return True
                    End If
                End If
            End If

            'decode username, if necessary
            Dim strUserName As String = ""
            Dim strEncodedParameters As String = ""
            Dim arParameters() As String = Nothing
            If Request.QueryString("User") Is Nothing Then
                strUserName = ""
            Else
                strUserName = Request.QueryString("User").ToString
            End If

            If Request.QueryString("Params") Is Nothing Then
                strEncodedParameters = ""
            Else
                strEncodedParameters = Request.QueryString("Params").ToString
                ' Params is split on commas with no escaping, so "10,abc" gives two values and no
                ' value can itself hold a comma; arParameters stays Nothing when Params is absent.
                arParameters = strEncodedParameters.Split(Convert.ToChar(","))
            End If

            'make sure they are a valid dorveno user
            Dim objRSUser As New FenreNix.User
            ' The user name is first decoded or vetted, and a blank result is refused with 030.
            ' The user is then looked up, with 002 when unknown or not authenticated. Run rights
            ' are checked last, with 024, unless the user is a super user.
            If strUserName.Length > 0 Then
                If GetDorvenoConfigBooleanValue("RSExpressUseEncryptedUserName", "0") Then
                    ' URL decoding of the query string turns '+' into a space, so spaces are
                    ' turned back into '+' before decryption.
                    strUserName = strUserName.Replace(" ", "+")
                    strUserName = Dorveno.Common.Crypto.DecryptData(strUserName)
                ElseIf (Session("RSUser") Is Nothing OrElse String.Compare(strUserName, CType(Session("RSUser"), FenreNix.User).UserLogin, True) <> 0) _
                AndAlso (Request.QueryString("Key") Is Nothing OrElse Request.QueryString("Key").Trim.Length = 0) Then
                    'a plain user name is taken only when it names the signed-on user or the link carries the document's key (checked above)
                    Response.Redirect("ApplicationError.aspx?Error=003&Page=CRViewer.aspx&User=unknown&Report=" & strFileName, True)
                    Return True
                End If
                ' Catches a decrypted name that comes out blank, and a plain name made only of
                ' spaces that got past the check above with a Key.
                If strUserName.Trim.Length = 0 Then
                    Response.Redirect("ApplicationError.aspx?Error=030&Page=CRViewer.aspx", True)
                    Return True
                End If
                objRSUser = FenreNix.User.GetUserByUserName(strUserName)
                If objRSUser Is Nothing OrElse Not objRSUser.HasBeenAuthenticated Then
                    Response.Redirect("ApplicationError.aspx?Error=002&Page=CRViewer.aspx&User=" & strUserName & "&Report=" & strFileName, True)
                    Return True
                Else
                    ' Super users skip the per-document permission check.
                    If Not objRSUser.IsSuperUser Then
                        If Not DorvenoWeb.CommonWeb.MayRunDocument(objRSUser.ID, intDocID) Then
                            'if the user does not have permissions to this report then stop 
                            Response.Redirect("ApplicationError.aspx?Error=024&Page=CRViewer.aspx&User=" & strUserName & "&Report=" & strFileName, True)
                            Return True
                        End If
                    End If
                End If
            Else
                ' A missing or empty User is refused with 003, so any path that goes on from here
                ' has a user returned by GetUserByUserName.
                Response.Redirect("ApplicationError.aspx?Error=003&Page=CRViewer.aspx&User=unknown&Report=" & strFileName, True)
                Return True
            End If

            ' A failed Load or Refresh is logged and returns False at once, before anything is put
            ' in Session.
            Try
                'Instantiate a ReportDocument Object
                _CrystalReport = New ReportDocument

                'Load the report based on the file path used from above
                _CrystalReport.Load(strFilePath, OpenReportMethod.OpenReportByTempCopy)
                _CrystalReport.Refresh()
            Catch ex As Exception
                CreateTraceLogEntry(ex, "CRViewer.aspx_LoadReport", "Error Loading the Report")
                Return False
            End Try

            If Dorveno.RSCommon.IsTraceLogOn() Then
                Dim log As New EVSATOLog
                log.WriteComment("CRViewer.aspx_LoadReport - Report loaded into CR Report document object")
                log.WriteEntry("CRViewer.LoadReport", "Check the DB Login", "Tables in the report: " & _CrystalReport.Database.Tables.Count)
                log.Close()
            End If

            'use new method for non desktop applications
            Dorveno.CR.CrystalReportHelper.DoDBLogIn(_CrystalReport.Database.Tables, intDocID, String.Empty)

            'Set subreport logins
            Dorveno.CR.CrystalReportHelper.SetDBLoginForSubReports(_CrystalReport, intDocID)

            ' Check what format the report should be opened in
            ' Check the Web Config to see what format will be used (ReportViewer key's value) eg: value="CRWebViewer"
            Dim reportViewer As String = ""
            ' The Viewer query value takes precedence, then the document's own Viewer setting,
            ' then GetDefaultViewer. Every later comparison lowercases it, so the case of the
            ' document value does not matter.
            If Not Request.QueryString("Viewer") Is Nothing Then
                reportViewer = Request.QueryString("Viewer").ToString.ToLower
            Else
                If doc.Viewer <> "" Then
                    reportViewer = doc.Viewer
                Else
                    reportViewer = GetDefaultViewer()
                End If
            End If

            'set user and report options
            If reportViewer.ToLower = "crwebviewer" Then
                ' Toolbar, hyperlink and print settings are applied only for "crwebviewer"; any
                ' other viewer value leaves the control's declared settings.
                SetReportViewerOptions(objRSUser.ID, documentID)
            End If

            ' Row security receives the report's tables, folder, user ID, current selection
            ' formula and login. Its result replaces the formula before dynamic parameters are
            ' filled and before the report is cached, shown or exported.
            Dim objReportRowSecurity As New ReportRowSecurity(_CrystalReport.Database.Tables, strFolder, objRSUser.ID, _CrystalReport.RecordSelectionFormula, objRSUser.UserLogin)
            _CrystalReport.RecordSelectionFormula = objReportRowSecurity.GetRowSecurity

            'Set any Properties, Formulas and dynamic params
            Dorveno.CR.CrystalReportParameter.FillRSDynamicParameters(intDocID, _CrystalReport, objRSUser)

            ' Stored once row security and dynamic parameters are set. CRViewer_Init reads it back
            ' under this key on postbacks, and ExportReportToFile and the close button remove it.
            Session.Add("CRReportRSExpress_" & intDocID, _CrystalReport)


            If Dorveno.RSCommon.IsTraceLogOn() Then
                Dim log As New EVSATOLog
                log.WriteComment("CRViewer.aspx_LoadReport - Report ready to be sent to viewer")
                log.Close()
            End If

            'check if parameters are needed
            If _CrystalReport.ParameterFields.Count > 0 AndAlso strEncodedParameters.Length > 0 Then
                'there are parameters needed and they were passed to the viewer
                Dim objCRParameter As New Dorveno.CR.CrystalReportParameter
                ' arParameters is set whenever Params is non-empty, which the condition above
                ' guarantees here.
                objCRParameter.EnterParametersFromArray(_CrystalReport, arParameters)

                'insert a row into the report usage table
                Call FenreNix.DocumentUsage.InsertDocumentUsage(intDocID, objRSUser.ID, Now)

                'check the report format
                If reportViewer.ToLower = "pdf" Then
                    'pdf export
                    ExportReportToFile(intDocID, "pdf")
                ElseIf reportViewer.ToLower = "excelworkbook" Then
                    'excel export
                    ExportReportToFile(intDocID, "excelworkbook")
                ElseIf reportViewer.ToLower = "exceldata" Then
                    'excel export
                    ExportReportToFile(intDocID, "exceldata")
                ElseIf reportViewer.ToLower = "excel" Then
                    'excel export
                    ExportReportToFile(intDocID, "excel")
                ElseIf reportViewer.ToLower = "csv" Then
                    'csv export
                    ExportReportToFile(intDocID, "csv")
                ElseIf reportViewer.ToLower = "rtf" Then
                    'rtf export
                    ExportReportToFile(intDocID, "rtf")
                ElseIf reportViewer.ToLower = "text" Then
                    'text export
                    ExportReportToFile(intDocID, "text")
                ElseIf reportViewer.ToLower = "tab" Then
                    'tab export
                    ExportReportToFile(intDocID, "tab")
                ElseIf reportViewer.ToLower = "word" Then
                    'word export
                    ExportReportToFile(intDocID, "word")
                ElseIf reportViewer.ToLower = "editablertf" Then
                    'editable rtf export
                    ExportReportToFile(intDocID, "editablertf")
                Else
                    'check if we should save the report to disk
                    If _display = False Then
                        'Use webcommon function to check all distribution methods and save the report to disk
                        DorvenoWeb.CommonWeb.CheckSendTo(_CrystalReport, CInt(hideDocID.Value), 0, _fileLocationID, _extFileName)
                    Else
                        'use the crystal viewer control
                        _usingCrystalViewerControl = True
                        'put the report into the viewer
                        CrystalReportViewer1.ReportSource = _CrystalReport
                        ' The prompt is off because the values were already entered from Params.
                        CrystalReportViewer1.EnableParameterPrompt = False
                    End If
                End If

            ElseIf _CrystalReport.ParameterFields.Count = 0 Then
                'insert a row into the report usage table
                Call FenreNix.DocumentUsage.InsertDocumentUsage(intDocID, objRSUser.ID, Now)

                'check the report format
                If reportViewer.ToLower = "pdf" Then
                    'pdf export
                    ExportReportToFile(intDocID, "pdf")
                ElseIf reportViewer.ToLower = "excelworkbook" Then
                    'excel export
                    ExportReportToFile(intDocID, "excelworkbook")
                ElseIf reportViewer.ToLower = "exceldata" Then
                    'excel export
                    ExportReportToFile(intDocID, "exceldata")
                ElseIf reportViewer.ToLower = "excel" Then
                    'excel export
                    ExportReportToFile(intDocID, "excel")
                ElseIf reportViewer.ToLower = "csv" Then
                    'csv export
                    ExportReportToFile(intDocID, "csv")
                ElseIf reportViewer.ToLower = "rtf" Then
                    'rtf export
                    ExportReportToFile(intDocID, "rtf")
                ElseIf reportViewer.ToLower = "text" Then
                    'text export
                    ExportReportToFile(intDocID, "text")
                ElseIf reportViewer.ToLower = "tab" Then
                    'tab export
                    ExportReportToFile(intDocID, "tab")
                ElseIf reportViewer.ToLower = "word" Then
                    'word export
                    ExportReportToFile(intDocID, "word")
                ElseIf reportViewer.ToLower = "editablertf" Then
                    'editable rtf export
                    ExportReportToFile(intDocID, "editablertf")
                Else
                    'check if we should save the report to disk
                    If _display = False Then
                        'Use webcommon function to check all distribution methods and save the report to disk
                        DorvenoWeb.CommonWeb.CheckSendTo(_CrystalReport, CInt(hideDocID.Value), 0, _fileLocationID, _extFileName)
                    Else
                        'use the crystal viewer control
                        _usingCrystalViewerControl = True
                        ' Prompt on, source bound, then RefreshReport and ShowFirstPage open the
                        ' report at its first page.
                        CrystalReportViewer1.EnableParameterPrompt = True
                        CrystalReportViewer1.ReportSource = _CrystalReport
                        CrystalReportViewer1.RefreshReport()
                        CrystalReportViewer1.ShowFirstPage()
                    End If
                End If
            Else
                ' The DocID and lowercased viewer name go to CRViewerPDF.aspx, and no usage row is
                ' written on these redirects. The redirect's thread abort skips the cleanup in the
                ' Catch below, so the Session entry stays in place.
                If reportViewer.ToLower = "pdf" Then
                    'pdf export
                    Response.Redirect("CRViewerPDF.aspx?DocID=" & intDocID & "&viewer=pdf", True)
                ElseIf reportViewer.ToLower = "excelworkbook" Then
                    'excel export
                    Response.Redirect("CRViewerPDF.aspx?DocID=" & intDocID & "&viewer=excelworkbook", True)
                ElseIf reportViewer.ToLower = "exceldata" Then
                    'excel export
                    Response.Redirect("CRViewerPDF.aspx?DocID=" & intDocID & "&viewer=exceldata", True)
                ElseIf reportViewer.ToLower = "excel" Then
                    'excel export
                    Response.Redirect("CRViewerPDF.aspx?DocID=" & intDocID & "&viewer=excel", True)
                ElseIf reportViewer.ToLower = "csv" Then
                    'csv export
                    Response.Redirect("CRViewerPDF.aspx?DocID=" & intDocID & "&viewer=csv", True)
                ElseIf reportViewer.ToLower = "rtf" Then
                    'rtf export
                    Response.Redirect("CRViewerPDF.aspx?DocID=" & intDocID & "&viewer=rtf", True)
                ElseIf reportViewer.ToLower = "text" Then
                    'text export
                    Response.Redirect("CRViewerPDF.aspx?DocID=" & intDocID & "&viewer=text", True)
                ElseIf reportViewer.ToLower = "tab" Then
                    'tab export
                    Response.Redirect("CRViewerPDF.aspx?DocID=" & intDocID & "&viewer=tab", True)
                ElseIf reportViewer.ToLower = "word" Then
                    'word export
                    Response.Redirect("CRViewerPDF.aspx?DocID=" & intDocID & "&viewer=word", True)
                ElseIf reportViewer.ToLower = "editablertf" Then
                    'editable rtf export
                    Response.Redirect("CRViewerPDF.aspx?DocID=" & intDocID & "&viewer=editablertf", True)
                Else
                    'insert a row into the report usage table
                    Call FenreNix.DocumentUsage.InsertDocumentUsage(intDocID, objRSUser.ID, Now)

                    'use the crystal viewer control
                    _usingCrystalViewerControl = True
                    ' In this branch only the viewer route records a usage row.
                    CrystalReportViewer1.EnableParameterPrompt = True
                    'Bind to Source
                    CrystalReportViewer1.ReportSource = _CrystalReport
                    CrystalReportViewer1.RefreshReport()
                    CrystalReportViewer1.ShowFirstPage()

                End If
            End If
            ' Reached after the viewer and CheckSendTo routes; export routes end in their own
            ' redirect before this line.
            Return True
        Catch ex As Exception
            CreateTraceLogEntry(ex, "CRViewer.LoadReport", "Error running the report")
            ' Cleanup runs only for real failures. A ThreadAbortException from Response.Redirect
            ' is expected and leaves the Session entry and viewer binding untouched.
            If Not TypeOf ex Is System.Threading.ThreadAbortException AndAlso _CrystalReport IsNot Nothing Then
                _usingCrystalViewerControl = False
                Try
                    CrystalReportViewer1.ReportSource = Nothing
                    _CrystalReport.Close()
                    _CrystalReport.Dispose()
                    ' Uses the raw DocID text for the key, as CRViewer_Init does.
                    Session.Remove("CRReportRSExpress_" & _docID)
                Catch
                End Try
            End If
            ' A redirect's abort ends here with True, so Page_Load adds no 006 where the abort is not raised again (as under Mono).
            Return TypeOf ex Is System.Threading.ThreadAbortException
        End Try
    End Function

    ''' <summary>
    ''' Sets four toolbar buttons, the hyperlink target and the print mode. Each bln_ flag means
    ''' "hide", so a button is shown when its flag is False. Global security settings and config
    ''' give the defaults, and document options can override export and print.
    ''' </summary>
    Private Sub SetReportViewerOptions(ByVal intUserID As Integer, ByVal intReportID As Integer)
        'first set the defaults for the toolbars
        Dim blnPrint As Boolean = IsGlobalPrintSecurityOn()
        Dim bln_export As Boolean = IsGlobalExportSecurityOn()
        Dim bln_refresh As Boolean = GetDorvenoConfigBooleanValue("hideRefreshToolbarButton", "0")
        Dim bln_search As Boolean = GetDorvenoConfigBooleanValue("hideSearchToolbarButton", "0")

        'check document options for cr viewer options
        Dim strOptionValue_Export As String = DocumentOption.GetOptionValueByReportIDAndDescription(intReportID, "CRViewerExport")
        Dim strOptionValue_Print As String = DocumentOption.GetOptionValueByReportIDAndDescription(intReportID, "CRViewerPrint")
        'Check the document option value
        ' - exportsecurity option 
        If Not strOptionValue_Export = String.Empty Then
            ' "yes" shows the export button and "no" hides it. The comparison is case-sensitive,
            ' and any other value keeps the global setting.
            If strOptionValue_Export = "yes" Then
                bln_export = False
            ElseIf strOptionValue_Export = "no" Then
                bln_export = True
            End If
        End If

        ' - print option 
        If Not strOptionValue_Print = String.Empty Then
            ' Same rule for printing: "yes" shows the print button, "no" hides it, anything else
            ' keeps the global setting.
            If strOptionValue_Print = "yes" Then
                blnPrint = False
            ElseIf strOptionValue_Print = "no" Then
                blnPrint = True
            End If
        End If

        'Set the toolbar properties 
        CrystalReportViewer1.HasExportButton = Not bln_export
        CrystalReportViewer1.HasPrintButton = Not blnPrint
        CrystalReportViewer1.HasRefreshButton = Not bln_refresh
        CrystalReportViewer1.HasSearchButton = Not bln_search

        ' "_blank" opens report hyperlinks in a new window, "_self" in the same one.
        If IsOpenHyperlinksOn() Then
            CrystalReportViewer1.HyperlinkTarget = "_blank"
        Else
            CrystalReportViewer1.HyperlinkTarget = "_self"
        End If
        'set the global print mode
        Try
            ' Only the exact text "pdf" selects PDF printing; any other value chooses ActiveX, and
            ' a failed lookup falls back to PDF.
            If FenreNix.ReportViewerOptions.GetReportViewerGlobalPrintMode() = "pdf" Then
                CrystalReportViewer1.PrintMode = CrystalDecisions.Web.PrintMode.Pdf
            Else
                CrystalReportViewer1.PrintMode = CrystalDecisions.Web.PrintMode.ActiveX
            End If
        Catch ex As Exception
            CrystalReportViewer1.PrintMode = CrystalDecisions.Web.PrintMode.Pdf
        End Try
    End Sub

    'Desc: Export the crystal report object to a file and redirect to it 
    Private Sub ExportReportToFile(ByVal docID As Integer, ByVal docType As String)

        ' Writes the report in the chosen format to a uniquely named file under
        ' BasePath\Data\ScheduledOutput. It then disposes the report, removes its Session entry
        ' and redirects the browser to the file. The name starts with "rstmp" plus this GUID in
        ' "N" form: 32 hex digits with no hyphens.
        Dim rn As String = Guid.NewGuid().ToString("N")
        'Crystal Report Export
        Dim strCRStorageLocation As String = ""

        Try
            ' An unknown docType matches no case and leaves the location empty. An export that
            ' throws does the same, since its error is only logged.
            Select Case docType.ToLower
                Case "pdf"
                    Dim strCRTempFileName As String = GetDestinationFileName("rstmp" & rn, "pdf")
                    _CrystalReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, strCRTempFileName)
                    strCRStorageLocation = strCRTempFileName
                Case "excelworkbook"
                    Dim strCRTempFileName As String = GetDestinationFileName("rstmp" & rn, "excelworkbook")
                    _CrystalReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.ExcelWorkbook, strCRTempFileName)
                    strCRStorageLocation = strCRTempFileName
                Case "exceldata"
                    Dim strCRTempFileName As String = GetDestinationFileName("rstmp" & rn, "exceldata")
                    _CrystalReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.ExcelRecord, strCRTempFileName)
                    strCRStorageLocation = strCRTempFileName
                Case "excel"
                    Dim strCRTempFileName As String = GetDestinationFileName("rstmp" & rn, "excel")
                    _CrystalReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.Excel, strCRTempFileName)
                    strCRStorageLocation = strCRTempFileName
                Case "csv"
                    Dim strCRTempFileName As String = GetDestinationFileName("rstmp" & rn, "csv")
                    _CrystalReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.CharacterSeparatedValues, strCRTempFileName)
                    strCRStorageLocation = strCRTempFileName
                Case "text"
                    ' Text and tab both pass "txt", so both files end in .txt.
                    Dim strCRTempFileName As String = GetDestinationFileName("rstmp" & rn, "txt")
                    _CrystalReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.Text, strCRTempFileName)
                    strCRStorageLocation = strCRTempFileName
                Case "tab"
                    Dim strCRTempFileName As String = GetDestinationFileName("rstmp" & rn, "txt")
                    _CrystalReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.TabSeperatedText, strCRTempFileName)
                    strCRStorageLocation = strCRTempFileName
                Case "word"
                    Dim strCRTempFileName As String = GetDestinationFileName("rstmp" & rn, "word")
                    _CrystalReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.WordForWindows, strCRTempFileName)
                    strCRStorageLocation = strCRTempFileName
                Case "rtf"
                    Dim strCRTempFileName As String = GetDestinationFileName("rstmp" & rn, "rtf")
                    _CrystalReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.RichText, strCRTempFileName)
                    strCRStorageLocation = strCRTempFileName
                Case "editablertf"
                    Dim strCRTempFileName As String = GetDestinationFileName("rstmp" & rn, "editablertf")
                    _CrystalReport.ExportToDisk(CrystalDecisions.Shared.ExportFormatType.EditableRTF, strCRTempFileName)
                    strCRStorageLocation = strCRTempFileName
            End Select
        Catch ex As Exception
            CreateTraceLogEntry(ex, "CRViewer.ExportReportToFile", "Error exporting the report")
        End Try
        'Reports are written, now clean up the temp cr document object
        Try
            ' Cleanup runs whether or not the export worked, so after this call the report is gone
            ' from Session.
            _CrystalReport.Close()
            _CrystalReport.Dispose()
            GC.Collect()
            Session.Remove("CRReportRSExpress_" & docID)
        Catch ex As Exception
            'Error Doing Cleanup
        End Try
        ' Keeps only the part from "rstmp" on, turning the full disk path into a file name under
        ' the web path. When the location is empty, IndexOf gives -1 and Substring throws, and
        ' LoadReport's Catch then logs it and returns False.
        strCRStorageLocation = strCRStorageLocation.Substring(strCRStorageLocation.IndexOf("rstmp"))
        'now redirect to it
        System.Web.HttpContext.Current.Response.Redirect("Data\ScheduledOutput\" & strCRStorageLocation, True)
    End Sub
    ''' <summary>
    ''' Builds BasePath\Data\ScheduledOutput\&lt;title&gt;_&lt;timestamp&gt;&lt;extension&gt;, where
    ''' the timestamp holds year_month_day, then hours, minutes, seconds and hundredths. For
    ''' example, "rstmp" plus 32 hex digits is 37 characters, under the limit of 50, so it is kept
    ''' whole and "pdf" appends ".pdf".
    ''' </summary>
    Private Function GetDestinationFileName(ByVal documentTitle As String, ByVal fileType As String) As String
        Dim strNow As String

        strNow = DateTime.Now.ToString("yyyy_MM_dd HHmmssff")
        ' A title longer than 50 characters loses its first 49.
        If documentTitle.Length > 50 Then documentTitle = documentTitle.Remove(0, 49)
        documentTitle = documentTitle & "_" & strNow

        Dim sbld As New System.Text.StringBuilder
        sbld.Append(System.Configuration.ConfigurationManager.AppSettings("BasePath"))
        sbld.Append("\Data\ScheduledOutput\")
        sbld.Append(documentTitle)
        ' An unknown fileType adds no extension. "excel" and "exceldata" both give .xls, and "rtf"
        ' and "editablertf" both give .rtf.
        Select Case fileType.ToLower
            Case "pdf"
                sbld.Append(".pdf")
            Case "excelworkbook"
                sbld.Append(".xlsx")
            Case "excel"
                sbld.Append(".xls")
            Case "exceldata"
                sbld.Append(".xls")
            Case "csv"
                sbld.Append(".csv")
            Case "txt", "tab"
                sbld.Append(".txt")
            Case "word"
                sbld.Append(".doc")
            Case "rtf"
                sbld.Append(".rtf")
            Case "editablertf"
                sbld.Append(".rtf")
        End Select
        Return sbld.ToString
    End Function

    ''' <summary>
    ''' Sends the report through CheckSendTo when the viewer unloads in a request where LoadReport
    ''' bound it, unless Session marks it as exported. hideDocID must hold a real DocID.
    ''' _usingCrystalViewerControl is set only by LoadReport, so postbacks never reach CheckSendTo
    ''' here.
    ''' </summary>
    Private Sub CrystalReportViewer1_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer1.Unload
        If hideDocID.Value <> "0" AndAlso hideDocID.Value <> String.Empty AndAlso _usingCrystalViewerControl Then

            'its possible we already exported the report, and the page is now posting back after export (depending on browser)
            If Session("ReportExported") Is Nothing OrElse Session("ReportExported").ToString <> "true" Then
                'Use webcommon function to check all distribution methods and save the report to disk
                DorvenoWeb.CommonWeb.CheckSendTo(_CrystalReport, CInt(hideDocID.Value), 0, _fileLocationID, _extFileName)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The click arrives as a postback, so _CrystalReport is whatever CRViewer_Init took from
    ''' Session, and with nothing cached nothing is closed. Cleanup errors are logged, not raised.
    ''' </summary>
    Protected Sub aspxbtnCloseReport_Click(sender As Object, e As EventArgs) Handles aspxbtnCloseReport.Click

        Try
            If _CrystalReport IsNot Nothing Then
                'do cleanup
                _CrystalReport.Close()
                _CrystalReport.Dispose()
                GC.Collect()
                Session.Remove("CRReportRSExpress_" & _docID)
                CrystalReportViewer1.ReportSource = Nothing
            End If
        Catch ex As Exception
            CreateTraceLogEntry(ex, "CRViewer.btnCloseReport", "Error in btnCloseReport_Click")

        End Try
    End Sub

End Class
