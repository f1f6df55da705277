Imports System.Web.Security
Imports FenreNix
Imports Dorveno.RSCommon
Imports Dorveno.CR.CrystalReportParameter
Imports Dorveno.CR.CrystalReportHelper
Imports System.IO
Imports CrystalDecisions.Shared
Imports System.Configuration
Imports MelraVel.DorvenoWeb.CommonWeb
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI.WebControls
Imports System.Web
Partial Class CRViewerPDF
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Report document shared by Page_Load, LoadReport, FillReportWithParameters,
    ''' ExportReportToFile and the viewer's Unload handler. Each request gets a new page instance,
    ''' so on postbacks it is taken again from the "CRReportExport" session entry.
    ''' </summary>
    Private _CrystalReport As ReportDocument
    ''' <summary>
    ''' Starts True, and LoadReport sets it False only when the report has no parameter fields.
    ''' ExportReportToFile uses it to pick how to redirect, and CrystalReportViewer1_Unload exports
    ''' only while it is True.
    ''' </summary>
    Private _doesReportHaveParams As Boolean = True
    ''' <summary>
    ''' Export key from the "viewer" query string. ExportReportToFile maps it both to a file
    ''' extension and to a Crystal export format. A key outside the listed cases gets no extension
    ''' and no ExportToDisk call, so the file-exists check fails and no redirect happens.
    ''' </summary>
    Private _viewer As String = "pdf"
    ''' <summary>
    ''' "CR" means the Crystal viewer prompts for parameter values itself. Any other value hides the
    ''' viewer and goes through this page's own parameter panel and the txtMode steps.
    ''' </summary>
    Private _paramViewerType As String = "CR"

    ''' <summary>
    ''' Query settings are read on every request. The first request drops any report left in session
    ''' and loads a fresh one. Postbacks branch on the posted txtMode value, which
    ''' SetupRSParameterControl moves from "Report" to "ReportRunWithParams".
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Read first, because its posted value picks the postback branch below.
        Dim strMode As String = txtMode.Text

        Dim ProductName As String = ReportConstant.GetReportConstantProductName()
        ' The prefix is added only when the product name is not blank, so a name "X" turns the
        ' title into "X :: " followed by the old title.
        If ProductName.Trim().Length > 0 Then
            Page.Title = ProductName + " :: " + Page.Title
        End If

        ' These are read again on each request because fields reset per page instance. A missing
        ' value falls back to the same defaults as the field initializers.
        If Request.QueryString("viewer") IsNot Nothing Then
            _viewer = Request.QueryString("viewer").ToString
        Else
            _viewer = "pdf"
        End If

        If Request.QueryString("paramType") IsNot Nothing Then
            _paramViewerType = Request.QueryString("paramType").ToString
        Else
            _paramViewerType = "CR"
        End If


        ' First request: show the viewer area and start a clean load.
        If Not Page.IsPostBack Then

            pdfPanel.Visible = False 'This is the panel on the masterpage that is used to display the pdfs.  This is being hidden so it does not display
            ViewerPanel.Visible = True
            ' A report document left in session by an earlier run is closed and disposed before a
            ' new one is loaded. Errors are ignored so that an already released object cannot
            ' block this load.
            Try
                If Not Session.Item("CRReportExport") Is Nothing Then
                    Dim ReportExp As New ReportDocument
                    ReportExp = CType(Session.Item("CRReportExport"), ReportDocument)
                    ReportExp.Close()
                    ReportExp.Dispose()
                    GC.Collect()
                    Session.Remove("CRReportExport")
                End If
            Catch ex As Exception
                '--Disregard error
            End Try
            ' Passing True makes LoadReport load the file from disk. False comes back for a
            ' missing DocID, no session user, or a load exception, and leads to the error page.
            If LoadReport(True) = False Then
                Response.Redirect("ApplicationError.aspx?Error=006&Page=CRViewerPDF.aspx")
                Return
            End If
        Else
            Select Case strMode
                ' The session report is attached to the viewer again so it has a source on this
                ' postback. If the session entry is gone, this is only logged.
                Case "Report" 'This will happen when the CR Report button is clicked.
                    If Not Session.Item("CRReportExport") Is Nothing Then
                        _CrystalReport = New ReportDocument
                        _CrystalReport = CType(Session.Item("CRReportExport"), ReportDocument)
                        CrystalReportViewer1.ReportSource = _CrystalReport
                    Else
                        Dim Log As New EVSATOLog
                        Log.WriteComment("CRViewer.aspx_PageLoad Event - The report was not able to retrieve the CR object from session")
                        Log.Close()
                    End If
                    pnlParameters.Visible = False
                    CrystalReportViewer1.Visible = True
                    ViewerPanel.Visible = True
                ' Same handling as "Report": reattach the session report, hide the parameter panel
                ' and show the viewer.
                Case "ReportRunWithParamsFilled"
                    If Not Session.Item("CRReportExport") Is Nothing Then
                        _CrystalReport = New ReportDocument
                        _CrystalReport = CType(Session.Item("CRReportExport"), ReportDocument)
                        CrystalReportViewer1.ReportSource = _CrystalReport
                    Else
                        Dim Log As New EVSATOLog
                        Log.WriteComment("CRViewer.aspx_PageLoad Event - The report was not able to retrieve the CR object from session")
                        Log.Close()
                    End If
                    pnlParameters.Visible = False
                    CrystalReportViewer1.Visible = True
                    ViewerPanel.Visible = True
                ' This is the postback from the page's own parameter panel. The session report is
                ' restored first because LoadReport(False) does not load from disk; it applies the
                ' posted values to this object.
                Case "ReportRunWithParams" 'This happens when a report with parameters(old crystal) is running.  We need the session object when the page is posted back.
                    If IsTraceLogOn() Then
                        Dim Log As New EVSATOLog
                        Log.WriteComment("CRViewer.aspx_PageLoad Event - Postback for a report that has parameters")
                        Log.Close()
                    End If
                    If Not Session.Item("CRReportExport") Is Nothing Then
                        _CrystalReport = New ReportDocument
                        _CrystalReport = CType(Session.Item("CRReportExport"), ReportDocument)
                    Else
                        Dim Log As New EVSATOLog
                        Log.WriteComment("CRViewer.aspx_PageLoad Event - The report with parameters was not able to retrieve the CR object from session")
                        Log.Close()
                    End If
                    ' If LoadReport returns False here, the browser is sent to the error page.
                    If LoadReport(False) = False Then
                        Response.Redirect("ApplicationError.aspx?Error=006&Page=CRViewer.aspx")
                    End If
            End Select
            ' Need public variable to store the CR object.  The View State within the Crystal report viewer object is clearing the session object.
            _CrystalReport = CType(Session.Item("CRReportExport"), ReportDocument)
        End If
    End Sub

    ''' <summary>
    ''' A garbage collection is forced at the end of each request; any exception is discarded.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload

        Try
            GC.Collect()

        Catch ex As Exception
            '--Disregard error
        End Try
    End Sub

    ''' <summary>
    ''' With blnLoadReport True, the report is loaded from the document's FilePath, logged in, given
    ''' row security and filled with dynamic parameters. With False, _CrystalReport must already
    ''' hold the session copy. Both paths then branch on the parameter count. It returns False for a
    ''' missing DocID, no session user or a load failure, and True otherwise, including after the
    ''' permission redirect.
    ''' </summary>
    Private Function LoadReport(blnLoadReport As Boolean) As Boolean
        'Need document ID
        'Need the Obtelix Report object with all the id
        If Request.QueryString("DocID") Is Nothing Then
            If IsTraceLogOn() Then
                Dim Log As New EVSATOLog
                Log.WriteComment("CRViewerPDF.aspx_LoadReport - The querystring parameter(DocID) was not passed to the page")
                Log.Close()
            End If
            Return False
        Else
            ' Only a missing DocID is handled above; a non-numeric value makes this conversion
            ' throw.
            Dim intDocID As Integer = CType(Request.QueryString("DocID"), Integer)
            If IsTraceLogOn() Then
                Dim Log As New EVSATOLog
                Log.WriteComment("CRViewerPDF.aspx_LoadReport - Getting Report information from DB")
                Log.Close()
            End If

            ' The document record supplies the report file path, the folder name used by row
            ' security, and the ID.
            Dim ReportBLL As Document = FenreNix.Document.GetDocumentByID(intDocID)
            Dim strFullPath As String = ReportBLL.FilePath
            Dim strReportName As String = ReportBLL.FileName
            Dim strFolderName As String = ReportBLL.Folder.FolderName
            Dim intReportID As Integer = ReportBLL.ID

            If IsTraceLogOn() Then
                Dim Log As New EVSATOLog
                Log.WriteComment("CRViewerPDF.aspx_LoadReport - Dorveno Report Information Retrieved")
                Log.Close()
            End If
            Dim User As New FenreNix.User
            ' With no user in session, forms authentication is signed out and False is returned,
            ' so the caller redirects to the error page.
            If Session.Item("RSUser") Is Nothing Then
                FormsAuthentication.SignOut()
                Return False
            Else
                User = CType(Session.Item("RSUser"), FenreNix.User)
            End If
            ' Super users skip the per-document check; everyone else needs MayRunDocument for this
            ' user and document. Redirect with True ends the response, so the Return after it is
            ' normally not reached.
            If Not User.IsSuperUser AndAlso Not DorvenoWeb.CommonWeb.MayRunDocument(User.ID, intDocID) Then
                Response.Redirect("ApplicationError.aspx?Error=024&Page=CRViewerPDF.aspx", True)
                Return True
            End If

            ' Only the first load opens the file and does login, security and dynamic parameter
            ' setup; postbacks reuse the session object that already has them.
            If blnLoadReport Then
                Try
                    'Fill hiddenDocID field with Report BLL ID For Send To
                    hideDocID.Value = intDocID.ToString

                    ' The file is opened by temporary copy, then Refresh makes the report fetch
                    ' its data again instead of using data saved with the file.
                    _CrystalReport = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                    _CrystalReport.Load(strFullPath, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                    _CrystalReport.Refresh()
                Catch ex As Exception
                    Dim Log As New EVSATOLog
                    Log.WriteComment("CRViewerPDF.aspx_LoadReport - Error Loading the Report")
                    Log.WriteEntry("CRViewerPDF.aspx_LoadReport", "Error:", ex.Message)
                    If ex.InnerException IsNot Nothing Then
                        Log.WriteEntry("Home.aspx_LoadReport", "InnerException", ex.InnerException.Message)
                    End If
                    Log.WriteEntry("CRViewerPDF.aspx_LoadReport", "StackTrace", ex.StackTrace)
                    Log.Close()
                    Return False
                End Try

                ' Trace logging runs only when IsTraceLogOn is set.
                If IsTraceLogOn() Then
                    Dim Log As New EVSATOLog
                    Log.WriteComment("CRViewerPDF.aspx_LoadReport - Report loaded into CR Report document object")
                    Log.Close()
                End If

                'Now that the report is loaded into the report document we can get information from it.
                If IsTraceLogOn() Then
                    Dim Log As New EVSATOLog
                    Log.WriteEntry("CRViewerPDF.LoadReport", "Check the DB Login", "Tables in the report: " & _CrystalReport.Database.Tables.Count)
                    Log.Close()
                End If

                'We need to pass the Document ID in so we have the appropriate DB login information
                DoDBLogIn(_CrystalReport.Database.Tables, intDocID, "")

                'We then use a sub-procedure in CRCommon to force sub-reports to take the Parent Reports Connection
                SetDBLoginForSubReports(_CrystalReport, intDocID)

                ' The row security object is built from the report's tables, the folder name, the
                ' user and the current selection formula. Its result replaces the record selection
                ' formula, so this must come after the database login and before parameters are
                ' filled.
                Dim RowSecurity As New ReportRowSecurity(_CrystalReport.Database.Tables, strFolderName, User.ID, _CrystalReport.RecordSelectionFormula, User.UserLogin)
                _CrystalReport.RecordSelectionFormula = RowSecurity.GetRowSecurity()

                'We need to fill the report parameters
                FillRSDynamicParameters(intDocID, _CrystalReport, User)
            End If

            'Now that the report is loaded we can look for parameters
            If Not _CrystalReport Is Nothing AndAlso Not _CrystalReport.ParameterFields Is Nothing Then
                ' With no parameters, usage is recorded, CheckSendTo runs and the report is
                ' exported at once, without the viewer or the parameter panel.
                If _CrystalReport.ParameterFields.Count = 0 Then '--No parameter.
                    _doesReportHaveParams = False
                    DocumentUsage.InsertDocumentUsage(intDocID, User.ID, Now)

                    CheckSendTo(_CrystalReport, intDocID, 0, 0, "")
                    ExportReportToFile()
                Else
                    ' The report is kept in session so later postbacks work on this same object
                    ' with its login and security already applied.
                    _doesReportHaveParams = True
                    'Keep the CrystalReport Object
                    Session.Add("CRReportExport", _CrystalReport)

                    'If called from the CR parameter page then we will send to the viewer.
                    'If called form the Obtelix Parameter Page we will not send to the viewer
                    'until the page has been posted back.

                    DocumentUsage.InsertDocumentUsage(intDocID, User.ID, Now)
                    ' In "CR" mode the viewer prompts for values, and export happens in
                    ' CrystalReportViewer1_Unload once values exist. Otherwise the viewer is
                    ' hidden. When txtMode is "Report", the parameter panel is rendered and the
                    ' mode moves on. When it is "ReportRunWithParams", posted values are applied
                    ' and the report is exported unless the missing-parameter row was shown.
                    If _paramViewerType = "CR" Then
                        CrystalReportViewer1.ReportSource = _CrystalReport
                        CrystalReportViewer1.EnableParameterPrompt = True
                    Else
                        CrystalReportViewer1.Enabled = False
                        CrystalReportViewer1.Visible = False
                        If txtMode.Text = "Report" Then
                            SetupRSParameterControl(ReportBLL)
                        ElseIf txtMode.Text = "ReportRunWithParams" Then
                            FillReportWithParameters()
                            If Not MissingParameterMessageRow.Visible Then ExportReportToFile()
                        End If
                    End If

                End If
            End If

            ' True even when nothing was exported, for example while parameters are still being
            ' prompted for.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Walks the report's parameter definitions in order. IntParamCount counts only main-report
    ''' parameters that are filled, and the posted field names are built from it: P{n}, P{n}N,
    ''' P{n}A, P{n}B, CHK{n}A, CHK{n}B, CHKNULL{n} and lstRangeValuesP{n}. Any change to which
    ''' parameters are counted shifts which posted fields are read. Once blnMissingParameters
    ''' becomes True it stays True for the rest of the loop.
    ''' </summary>
    Private Sub FillReportWithParameters()
        Dim blnMissingParameters As Boolean = False

        Dim IntParamCount As Integer = 0

        For Each paramDef As ParameterFieldDefinition In _CrystalReport.DataDefinition.ParameterFields

            Dim paramValue As New Object
            Dim strParamName As String = ""

            Dim blnFillParameter As Boolean = True
            ' When show-all is off, a parameter not found as "{?Name}" in the selection formula is
            ' skipped and not counted. For example, a formula that mentions only {?Start} keeps
            ' Start and skips a parameter named Region. The IndexOf match is case-sensitive.
            If Not IsShowAllParametersOn() Then
                '--Let's check if the parameter is in the record selection formula.  If not in the record selection 
                '--formula then we do not need it shown on the page.
                Dim ParameterName As String = "{?" & paramDef.Name & "}"
                Dim LocationInFormula As Integer = _CrystalReport.RecordSelectionFormula.IndexOf(ParameterName)
                If LocationInFormula = -1 Then
                    blnFillParameter = False
                End If
            End If

            ' An empty ReportName marks a main-report parameter; subreport parameters are neither
            ' filled nor counted.
            If paramDef.ReportName = "" And blnFillParameter Then
                If paramDef.DiscreteOrRangeKind = DiscreteOrRangeKind.DiscreteValue Then
                    'need to build up and array 
                    paramValue = Request.Form("P" & IntParamCount.ToString)
                    ' The name used to set the value is the posted P{n}N field, not paramDef.Name.
                    strParamName = Request.Form("P" & IntParamCount.ToString & "N")

                    If IsTraceLogOn() Then
                        Dim Log As New EVSATOLog
                        Log.WriteComment("FillReportWithParameters - Discrete Parameter Name: " & strParamName)
                        Log.WriteComment("FillReportWithParameters - Discrete Parameter Value: " & Convert.ToString(paramValue))
                        Log.Close()
                    End If

                    'Need to check for a NULL value
                    If Not paramValue Is Nothing Then

                        'Check for a Missing Parameter that happens to be a Null value
                        If Not Request.Form("CHKNULL" & IntParamCount.ToString) Is Nothing Then
                            ' A checked CHKNULL{n} box replaces whatever was posted with the
                            ' literal "SPNull", which is then passed on as the value.
                            paramValue = "SPNull"
                        End If

                        ' When multiple values are allowed, a comma splits the input, so "A,B,C"
                        ' becomes three discrete values. Otherwise the whole string, commas
                        ' included, is one value. An empty posted string is not Nothing, so it is
                        ' set as a value rather than counted as missing.
                        If paramDef.EnableAllowMultipleValue = True Then 'Could we have multiple values?
                            If InStr(paramValue.ToString, ",", CompareMethod.Text) > 0 Then 'Determing if the value has a comma indicating multiple values
                                Dim DiscreteArray() As Object = paramValue.ToString.Split(Convert.ToChar(","))
                                SetParameterDiscreteWithReport(_CrystalReport, strParamName, DiscreteArray, "")
                            Else
                                Dim DiscreteArray(0) As Object
                                DiscreteArray(0) = paramValue
                                SetParameterDiscreteWithReport(_CrystalReport, strParamName, DiscreteArray, "")
                            End If
                        Else
                            Dim DiscreteArray(0) As Object
                            DiscreteArray(0) = paramValue
                            SetParameterDiscreteWithReport(_CrystalReport, strParamName, DiscreteArray, "")
                        End If
                    Else
                        '--We have a missing Discrete Parameter, we can show an error and related
                        '--control if we want to before sending the report to the viewer
                        blnMissingParameters = True
                    End If
                Else 'Range Value

                    ' ParamValues stays Nothing unless the input below provides values.
                    Dim ParamStart As Object = Nothing
                    Dim ParamEnd As Object = Nothing
                    Dim ParamValues() As Object = Nothing

                    ' For multi-value ranges the listbox field is comma-split into separate
                    ' entries. If the listbox is absent, ParamValues stays Nothing, so nothing is
                    ' set and the parameter is not flagged missing.
                    If paramDef.EnableAllowMultipleValue = True Then
                        'We need to see if we have the new Multiple Value listbox
                        paramValue = Request.Form("lstRangeValuesP" & IntParamCount.ToString)
                        'If so then we will add it to the same array as the rest of the discrete values
                        If Not paramValue Is Nothing Then
                            If InStr(paramValue.ToString, ",", CompareMethod.Text) > 0 Then 'Determing if the value has a comma indicating multiple values
                                ParamValues = paramValue.ToString.Split(Convert.ToChar(","))
                            Else
                                ReDim ParamValues(0)
                                ParamValues(0) = paramValue
                            End If
                        End If
                    Else
                        ' A single range needs both P{n}A and P{n}B to be present and non-empty.
                        ' Otherwise the parameter is flagged missing.
                        ParamStart = Request.Form("P" & IntParamCount.ToString & "A")
                        ParamEnd = Request.Form("P" & IntParamCount.ToString & "B")
                                                
                        If Not ParamStart Is Nothing Then
                            If ParamStart.ToString.Length = 0 Then
                                blnMissingParameters = True
                            End If
                        Else
                            blnMissingParameters = True
                        End If

                        If Not ParamEnd Is Nothing Then
                            If ParamEnd.ToString.Length = 0 Then
                                blnMissingParameters = True
                            End If
                        Else
                            blnMissingParameters = True
                        End If

                        If blnMissingParameters = False Then
                            ' Start and end are joined with "~", so inputs "1" and "10" become the
                            ' single entry "1~10".
                            ReDim ParamValues(0)
                            ParamValues(0) = ParamStart.ToString & "~" & ParamEnd.ToString
                        End If

                    End If

                    ' There is a bug in crystal reports if the parameter discreteorrangekind is not properly set 
                    ' Date and DateTime parameter types can be reported as ranged
                    ' Report designers should enable include DateTime parameters in the scd manager
                    Dim blnHandleAsRange As Boolean = True
                    ' Date and DateTime parameters are treated as ranges only when IsIncludeDateOn
                    ' is set.
                    Select Case paramDef.ParameterValueKind
                        Case ParameterValueKind.DateParameter, ParameterValueKind.DateTimeParameter
                            If Not IsIncludeDateOn() Then
                                blnHandleAsRange = False
                            End If
                    End Select

                    ' When bounds are read, a posted CHK{n}A or CHK{n}B box makes that end
                    ' inclusive, and its absence makes it exclusive. Date kinds with include-date
                    ' off leave both bounds unassigned at their default.
                    Dim ParamStartRangeBound As RangeBoundType
                    Dim ParamEndRangeBound As RangeBoundType
                    If blnHandleAsRange = True Then
                        Dim chkStartObject As Object = Request.Form("CHK" & IntParamCount.ToString & "A")
                        Dim chkEndObject As Object = Request.Form("CHK" & IntParamCount.ToString & "B")
                        If Not chkStartObject Is Nothing Then
                            ParamStartRangeBound = RangeBoundType.BoundInclusive
                        Else
                            ParamStartRangeBound = RangeBoundType.BoundExclusive
                        End If
                        If Not chkEndObject Is Nothing Then
                            ParamEndRangeBound = RangeBoundType.BoundInclusive
                        Else
                            ParamEndRangeBound = RangeBoundType.BoundExclusive
                        End If
                    Else
                        Select Case paramDef.ParameterValueKind
                            Case ParameterValueKind.DateParameter, ParameterValueKind.DateTimeParameter
                                'do nothing
                                Exit Select
                            Case Else
                                'get bounds from the page 
                                Dim chkStartObject As Object = Request.Form("CHK" & IntParamCount.ToString & "A")
                                Dim chkEndObject As Object = Request.Form("CHK" & IntParamCount.ToString & "B")
                                If Not chkStartObject Is Nothing Then
                                    ParamStartRangeBound = RangeBoundType.BoundInclusive
                                Else
                                    ParamStartRangeBound = RangeBoundType.BoundExclusive
                                End If
                                If Not chkEndObject Is Nothing Then
                                    ParamEndRangeBound = RangeBoundType.BoundInclusive
                                Else
                                    ParamEndRangeBound = RangeBoundType.BoundExclusive
                                End If
                        End Select
                    End If
                    ' Range parameters use the definition's ParameterFieldName, unlike discrete
                    ' ones, which use the posted name.
                    strParamName = paramDef.ParameterFieldName
                    If IsTraceLogOn() Then
                        Dim Log As New EVSATOLog
                        Log.WriteComment("FillReportWithParameters - Range Parameter Name: " & strParamName)
                        Log.Close()
                    End If

                    ' A range is set only when there is at least one value and a non-empty name.
                    If ParamValues IsNot Nothing AndAlso ParamValues.Length > 0 AndAlso strParamName.Length > 0 Then
                        SetParameterRangeWithReport(_CrystalReport, strParamName, ParamValues, ParamStartRangeBound, ParamEndRangeBound, "")
                    End If
                    If ParamValues IsNot Nothing Then
                        ' Each entry is split on "~"; after the loop, ParamStart and ParamEnd hold
                        ' the last pair.
                        For intLoop As Integer = 0 To ParamValues.Length - 1
                            Dim values() = ParamValues(intLoop).ToString.Split(Convert.ToChar("~"))
                            ParamStart = values(0)
                            ParamEnd = values(1)
                        Next
                    End If

                End If
                ' Incremented only for filled main-report parameters, matching the numbering of
                ' the posted fields.
                IntParamCount = IntParamCount + 1
            Else
                'Need to handle Sub Reports
            End If
        Next

        'reset active Improper Params warning message in case it was shown by previous report run
        MissingParameterMessageRow.Visible = False
        ' The message is cleared before deciding, so a warning from an earlier run does not stay
        ' visible. LoadReport reads MissingParameterMessageRow.Visible to decide whether to
        ' export.
        MissingParameterMessageCell.InnerHtml = ""
        MissingParameterMessageCell.Visible = False
        ' No missing values: show the viewer area instead of the parameter panel.
        If blnMissingParameters = False Then 'If Discrete Parameters are missing then we will show the parameter page else we will run the report
            If IsTraceLogOn() Then
                Dim Log As New EVSATOLog
                Log.WriteComment("FillReportWithParameters - Report ready to be sent to viewer")
                Log.Close()
            End If
            pnlParameters.Visible = False
            ViewerPanel.Visible = True
        Else
            If IsTraceLogOn() Then
                Dim Log As New EVSATOLog
                Log.WriteComment("FillReportWithParameters - Parameters Missing")
                Log.Close()
            End If
            ' The panel is left as it was. Only the message row is shown, and its visibility stops
            ' LoadReport from exporting.
            MissingParameterMessageRow.Visible = True
            MissingParameterMessageCell.InnerHtml = "There are some missing parameters"
            MissingParameterMessageCell.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the parameter panel, hides the viewer and hands the already opened report to
    ''' ReportParameters1. LoadReport False keeps the control from loading its own copy, and
    ''' RenderHtml then draws the inputs whose posted names FillReportWithParameters reads.
    ''' </summary>
    Private Sub SetupRSParameterControl(ByVal oReport As Document)
        'RSParam.aspx
        pnlParameters.Enabled = True
        pnlParameters.Visible = True
        ViewerPanel.Visible = False
        ctlReportTitle.InnerHtml = oReport.Title
        ReportParameters1.ReportID = oReport.ID
        ReportParameters1.OpenReportDocument = _CrystalReport
        ReportParameters1.LoadReport = False 'Need to make sure we do not try to load report with out SCD
        ReportParameters1.RenderHtml()
        ' This mode value sends the next postback down the "ReportRunWithParams" branch of
        ' Page_Load.
        txtMode.Text = "ReportRunWithParams"

    End Sub

    ''' <summary>
    ''' Builds a unique file name and exports the report in the _viewer format under
    ''' BasePath\Data\ScheduledOutput. It then closes and disposes the report and removes it from
    ''' session whether or not the export worked. The browser is redirected to the file only if the
    ''' file exists.
    ''' </summary>
    Private Sub ExportReportToFile()
        Dim fi As FileInfo
        Dim blnIsExported As Boolean = False

        'Generate Random number to add text to the file name so it stays unique
        Dim rnd As System.Random = New Random(Date.Now.Millisecond)
        ' The "N" format gives 32 hex digits without hyphens. The name is "rstmp", the GUID, an
        ' underscore, then the date and time down to hundredths of a second.
        Dim strRndNum As String = Guid.NewGuid().ToString("N")

        ' This is not guaranteed to be unique across the network or internet - just do 4
        ' Sort of a unique seed.
        Dim NowForFileNames As String = String.Format("rstmp{0}_{1:yyyy_MM_dd HHmmssff}", strRndNum, DateTime.Now)

        ' Several keys share an extension: "excel" and "exceldata" both give .xls, "rtf" and
        ' "editablertf" give .rtf, and "text" and "tab" give .txt.
        Select Case _viewer
            Case "pdf"
                NowForFileNames = NowForFileNames + ".pdf"
            Case "excelworkbook"
                NowForFileNames = NowForFileNames + ".xlsx"
            Case "excel"
                NowForFileNames = NowForFileNames + ".xls"
            Case "exceldata"
                NowForFileNames = NowForFileNames + ".xls"
            Case "csv"
                NowForFileNames = NowForFileNames + ".csv"
            Case "rtf"
                NowForFileNames = NowForFileNames + ".rtf"
            Case "editablertf"
                NowForFileNames = NowForFileNames + ".rtf"
            Case "text"
                NowForFileNames = NowForFileNames + ".txt"
            Case "tab"
                NowForFileNames = NowForFileNames + ".txt"
            Case "word"
                NowForFileNames = NowForFileNames + ".doc"
        End Select

        ' The file name is always the same regardless.
        Dim strPath As String = ConfigurationManager.AppSettings("BasePath") & "\Data\ScheduledOutput\" + NowForFileNames

        Try
            If Not _CrystalReport Is Nothing Then


                ' Each key here must match one in the extension switch above so the file name and
                ' the format agree.
                Select Case _viewer
                    Case "pdf"
                        _CrystalReport.ExportToDisk(ExportFormatType.PortableDocFormat, strPath)
                    Case "excelworkbook"
                        _CrystalReport.ExportToDisk(ExportFormatType.ExcelWorkbook, strPath)
                    Case "excel"
                        _CrystalReport.ExportToDisk(ExportFormatType.Excel, strPath)
                    Case "exceldata"
                        _CrystalReport.ExportToDisk(ExportFormatType.ExcelRecord, strPath)
                    Case "csv"
                        _CrystalReport.ExportToDisk(ExportFormatType.CharacterSeparatedValues, strPath)
                    Case "rtf"
                        _CrystalReport.ExportToDisk(ExportFormatType.RichText, strPath)
                    Case "text"
                        _CrystalReport.ExportToDisk(ExportFormatType.Text, strPath)
                    Case "tab"
                        _CrystalReport.ExportToDisk(ExportFormatType.TabSeperatedText, strPath)
                    Case "word"
                        _CrystalReport.ExportToDisk(ExportFormatType.WordForWindows, strPath)
                    Case "editablertf"
                        _CrystalReport.ExportToDisk(ExportFormatType.EditableRTF, strPath)
                End Select
                ' Success is judged only by whether the file exists after ExportToDisk.
                blnIsExported = File.Exists(strPath)
            Else
                If IsTraceLogOn() Then
                    Dim Log As New EVSATOLog
                    Log.WriteComment("The Crystal Reports Object is Empty")
                    Log.Close()
                End If
            End If

        Catch ex As Exception
            LogException(ex, "CRViewerPDF.ExportReportToFile")
        End Try
        Try
            ' This runs after both success and failure so the report is always released. The
            ' session entry is removed so no later request picks up a disposed document. If
            ' _CrystalReport is Nothing, the resulting exception is swallowed here.
            _CrystalReport.Close()
            _CrystalReport.Dispose()
            GC.Collect()
            Session.Remove("CRReportExport")
        Catch ex As Exception

        End Try

        ' With no file there is no redirect, and the page renders as usual.
        If Not blnIsExported Then
            Return
        End If

        ' For reports with parameters, a startup script that closes the top window is registered,
        ' and the redirect does not end the response. Without parameters, the redirect with True
        ' ends the response at once.
        If _doesReportHaveParams Then
            Dim csname As String
            Dim cs As Page
            ' A new GUID is used as the script key so this registration never clashes with an
            ' earlier one.
            Dim MyGUID As Guid = Guid.NewGuid()

            cs = Page

            csname = MyGUID.ToString()

            Dim csText As String = "<script language=javascript>window.top.close();</script>"
            ClientScript.RegisterStartupScript(cs.GetType(), csname, csText)

            ' False lets the page lifecycle continue, which matters because this path can be
            ' reached from the viewer's Unload handler.
            HttpContext.Current.Response.Redirect("Data\ScheduledOutput\" + NowForFileNames, False)
        Else
            HttpContext.Current.Response.Redirect("Data\ScheduledOutput\" + NowForFileNames, True)
        End If

    End Sub

    ''' <summary>
    ''' Acts only for reports with parameters in "CR" mode, where the viewer collected the values.
    ''' The report is sent and exported once any parameter field has at least one current value, or
    ''' when there are no fields at all.
    ''' </summary>
    Private Sub CrystalReportViewer1_Unload(sender As Object, e As EventArgs) Handles CrystalReportViewer1.Unload
        If _doesReportHaveParams Then
            'Need to check session object to see if the report is in a state that it should export
            If _paramViewerType = "CR" Then
                Dim SendReport As Boolean = False

                If Not _CrystalReport Is Nothing AndAlso Not _CrystalReport.ParameterFields Is Nothing Then
                    If _CrystalReport.ParameterFields.Count = 0 Then '--No parameter.
                        SendReport = True
                    Else
                        Dim paramFields As ParameterFields = _CrystalReport.ParameterFields
                        For Each paramField As ParameterField In paramFields

                            ' One parameter with a value is enough, even if others are still
                            ' empty.
                            If paramField.CurrentValues.Count > 0 Then
                                SendReport = True
                            End If

                        Next
                    End If
                End If

                If SendReport Then
                    ' The document ID comes from the hidden field that LoadReport filled on the
                    ' first load, because it is carried across postbacks.
                    CheckSendTo(_CrystalReport, CType(hideDocID.Value, Integer), 0, 0, "")
                    ExportReportToFile()
                End If
            End If
        End If
    End Sub
End Class
