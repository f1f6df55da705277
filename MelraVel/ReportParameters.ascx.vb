Imports System.Text
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Collections.Generic
Imports FenreNix
Imports RSCommon.Util
Imports Dorveno.RSCommon

Partial Public Class ReportParameters
    Inherits System.Web.UI.UserControl
#Region "Enumerations"
    ''' <summary>
    ''' Tells the prompt helpers which slot of a parameter they are building: a single value, or the
    ''' start or end of a range. For saved schedule rows the choice also picks which matching row is
    ''' read. BeginRange reads the first row of the parameter's name and EndRange reads the second,
    ''' because a saved range takes two rows under one name.
    ''' </summary>
    Public Enum ValueType
        Discrete = 0
        BeginRange = 1
        EndRange = 2
    End Enum
    ''' <summary>
    ''' Each member's name is written as text into the hidden P{n}T field by GetParameterTypeHtml,
    ''' so renaming a member changes what the form posts. For example, ParameterType.Range posts the
    ''' text "Range".
    ''' </summary>
    Public Enum ParameterType
        Discrete = 0
        Range = 1
        MultiValuedSelect = 2
    End Enum
    ''' <summary>
    ''' Chooses where prefilled values come from. With CrystalFile the helpers read the report's
    ''' default values. With ScheduledJob they read the saved rows in RSParameterCollection instead.
    ''' </summary>
    Public Enum ParameterValueSource
        CrystalFile = 0
        ScheduledJob = 1
    End Enum
#End Region
#Region "Member Variables"
    ''' <summary>
    ''' When True, BuildHtml loads the report file itself and closes and disposes it in its Finally
    ''' block. When False, it reads the document the caller put in OpenReportDocument and leaves
    ''' that document open.
    ''' </summary>
    Private _blnLoadReport As Boolean
    ''' <summary>
    ''' The caller owns this document, and it is used only when _blnLoadReport is False. BuildHtml
    ''' reads its parameter fields but never closes or disposes it.
    ''' </summary>
    Private _OpenReportDocument As ReportDocument
    ''' <summary>
    ''' Used in two places: Document.GetDocumentByID finds the report's file path with it, and
    ''' DynamicParameter lookups pair it with each parameter name to find lookup SQL.
    ''' </summary>
    Private _ReportID As Integer = 0
    ''' <summary>
    ''' Defaults to CrystalFile, so the prompts are filled from the report's own default values
    ''' unless a caller switches to ScheduledJob.
    ''' </summary>
    Private _ParameterDataSource As ParameterValueSource = ParameterValueSource.CrystalFile
    ''' <summary>
    ''' Holds the saved values of a scheduled job, one row per value. A range adds a start row and
    ''' then an end row under the same parameter name, and a multi-valued parameter adds one row per
    ''' chosen value. When ParameterDataSource is ScheduledJob this must be set before RenderHtml,
    ''' because several loops below walk it with no null check.
    ''' </summary>
    Private _RSParameterCollection As List(Of FenreNix.ScheduleParameter)
#End Region
#Region "Properties"
    ''' <summary>
    ''' Set this before RenderHtml whenever LoadReport is False, since BuildHtml then reads
    ''' parameters from this document and does not load a file.
    ''' </summary>
    Public Property OpenReportDocument() As ReportDocument
        Get
            Return _OpenReportDocument
        End Get
        Set(ByVal value As ReportDocument)
            _OpenReportDocument = value
        End Set
    End Property
    ''' <summary>
    ''' Write-only switch that feeds _blnLoadReport. Set it before RenderHtml, because BuildHtml
    ''' reads it twice: once to choose how to open the report and again when deciding whether to
    ''' dispose it.
    ''' </summary>
    Public WriteOnly Property LoadReport() As Boolean
        Set(ByVal value As Boolean)
            _blnLoadReport = value
        End Set
    End Property
    ''' <summary>
    ''' Must name an existing document record, because BuildHtml reads that record's FilePath in its
    ''' log entries and when loading.
    ''' </summary>
    Public Property ReportID() As Integer
        Get
            Return _ReportID
        End Get
        Set(ByVal value As Integer)
            _ReportID = value
        End Set
    End Property
    Public Property ParameterDataSource() As ParameterValueSource
        Get
            Return _ParameterDataSource
        End Get
        Set(ByVal value As ParameterValueSource)
            _ParameterDataSource = value
        End Set
    End Property
    ''' <summary>
    ''' The ScheduleParameter rows exposed here are read by name and position, not by index. The
    ''' order of rows sharing a name matters: the first is a range's start and the second its end.
    ''' </summary>
    Public Property RSParameterCollection() As List(Of FenreNix.ScheduleParameter)
        Get
            Return _RSParameterCollection
        End Get
        Set(ByVal value As List(Of FenreNix.ScheduleParameter))
            _RSParameterCollection = value
        End Set
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' Replaces the whole content of the ctlParameters element with newly built markup, so calling
    ''' it again rebuilds the form rather than adding to it. The report ID, the load mode and the
    ''' data source must be set before the call.
    ''' </summary>
    Public Sub RenderHtml()
        ctlParameters.InnerHtml = BuildHtml()
    End Sub
    ''' <summary>
    ''' Builds the parameter form in two stages. The first Try gets a ReportDocument and returns an
    ''' error sentence if that fails. The second Try walks the parameter fields and writes one
    ''' fieldset row for each displayed parameter, passing the inputs to GetDatePromptHtml,
    ''' GetTextBoxWithDefault and GetSelectListHtml. Displayed parameters are numbered from 0 with
    ''' no gaps, and every posted element name comes from that number.
    ''' </summary>
    Private Function BuildHtml() As String
        Dim sbHTML As New StringBuilder
        Dim strElementName As String
        ' This lookup runs before either Try block, so an exception thrown here leaves BuildHtml
        ' without passing through its logging handlers.
        Dim objDocument As Document = Document.GetDocumentByID(_ReportID)
        Dim objReportDocument As ReportDocument
        Try
            If _blnLoadReport Then
                ' Trace entries are written only when IsTraceLogOn allows it. Each entry opens its
                ' own log object and closes it straight away, so no log stays open across the
                ' steps below.
                If IsTraceLogOn() Then
                    Dim myLog As EVSATOLog = New EVSATOLog
                    myLog.WriteComment("Open Crystal Report file to get report parameters")
                    myLog.WriteEntry("ReportParameters.ascx.BuildHTML()", "Open File", objDocument.FilePath)
                    myLog.Close()
                End If

                objReportDocument = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' Loading by temporary copy lets the engine work on a copy rather than the file
                ' itself. This is the only path that creates a document, and it is the one the
                ' later Finally block closes and disposes.
                objReportDocument.Load(objDocument.FilePath, OpenReportMethod.OpenReportByTempCopy)
            Else
                If IsTraceLogOn() Then
                    Dim myLog As EVSATOLog = New EVSATOLog
                    myLog.WriteComment("Open existing Crystal Report document to get report parameters")
                    myLog.WriteEntry("ReportParameters.ascx.BuildHTML()", "Open Existing Document", objDocument.FilePath)
                    myLog.Close()
                End If
                ' This reference is borrowed. If the caller left OpenReportDocument as Nothing,
                ' the first property read in the second Try throws, and that handler logs the
                ' error.
                objReportDocument = _OpenReportDocument
            End If
        Catch ex As Exception
            ' Errors are always logged here, whether or not tracing is on, with the file path,
            ' message and stack trace.
            Dim myLog As EVSATOLog = New EVSATOLog
            myLog.WriteComment("Unable to open Crystal Reports file")
            myLog.WriteEntry("ReportParameters.ascx.BuildHTML()", "Open File", objDocument.FilePath)
            myLog.WriteEntry("ReportParameters.ascx.BuildHTML()", "Exception", ex.Message)
            myLog.WriteEntry("ReportParameters.ascx.BuildHTML()", "StackTrace", ex.StackTrace)
            myLog.Close()
            myLog = Nothing
            ' RenderHtml puts this sentence in place of the whole form. Nothing more is built, and
            ' the cleanup in the second Try never runs because that block is not reached.
            Return "&nbsp;Error opening the Crystal Report to check for report parameters"
        End Try
        Try
            ' A report with no parameter fields gets only a short message instead of a table, and
            ' in that case no Count field is written.
            If (objReportDocument.DataDefinition.ParameterFields.Count > 0) Then
                If IsTraceLogOn() Then
                    Dim myLog As EVSATOLog = New EVSATOLog
                    myLog.WriteComment("Number of parameters for this report: " & objReportDocument.DataDefinition.ParameterFields.Count)
                    myLog.Close()
                End If
                sbHTML.Append(vbNewLine)
                ' Outer table of the form: each displayed parameter becomes one row, and a final
                ' row carries the hidden Count field.
                sbHTML.Append("<table class=""RSTable"" cellpadding=""3"" cellspacing=""5"" border=""0"" width=""500px"">")
                sbHTML.Append(vbNewLine)

                ' intCounter numbers only the parameters that are displayed, so element names have
                ' no gaps. With four fields where the second is hidden, the three shown become P0,
                ' P1 and P2.
                Dim intCounter As Integer = 0
                Dim strRecordSelection As String = objReportDocument.RecordSelectionFormula
                For Each objParameter As ParameterFieldDefinition In objReportDocument.DataDefinition.ParameterFields
                    ' Display rule: a parameter of the main report (empty ReportName) is shown,
                    ' and a subreport parameter is shown only when it is not linked to the main
                    ' report. After that, unless IsShowAllParametersOn is set, any parameter with
                    ' a UseCount of 0 is hidden, whichever way the first test went.
                    Dim blnIDisplayParameter As Boolean = False
                    If objParameter.ReportName = "" Then
                        blnIDisplayParameter = True
                    Else
                        If Not objParameter.IsLinked Then
                            blnIDisplayParameter = True
                        End If
                    End If
                    If Not IsShowAllParametersOn() Then
                        If objParameter.UseCount = 0 Then
                            blnIDisplayParameter = False
                        End If
                    End If
                    If IsTraceLogOn() Then
                        Dim myLog As EVSATOLog = New EVSATOLog
                        myLog.WriteComment("Parameter Name: " & objParameter.Name)
                        myLog.WriteComment("Parameter Type: " & objParameter.ParameterValueKind.ToString)
                        myLog.Close()
                    End If
                    ' Only real parameter fields get markup. Any other kind of field in the
                    ' collection is skipped and uses no number.
                    If objParameter.Kind = FieldKind.ParameterField Then
                        If blnIDisplayParameter Then
                            Select Case objParameter.ParameterValueKind
                                Case ParameterValueKind.BooleanParameter
                                    Dim blnValue As Boolean
                                    ' Without a scheduled job blnValue keeps its default of False,
                                    ' so "No" is preselected. With one, the first saved row of
                                    ' this name decides: exactly "false" gives No, and any other
                                    ' text, such as "False" or "0", gives Yes, because the
                                    ' comparison is exact and case-sensitive.
                                    If ParameterDataSource = ParameterValueSource.ScheduledJob Then
                                        For Each objParam As ScheduleParameter In RSParameterCollection
                                            If objParam.ParameterName = objParameter.Name Then
                                                If objParam.ParameterValue = "false" Then
                                                    blnValue = False
                                                Else
                                                    blnValue = True
                                                End If
                                                Exit For
                                            End If
                                        Next
                                    End If
                                    ' Each parameter gets the same nesting: outer row and cell, a
                                    ' fieldset with a legend, then an inner full-width table that
                                    ' holds the inputs.
                                    sbHTML.Append(vbTab & "<tr>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & "<td>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & "<fieldset>" & vbNewLine)
                                    sbHTML.Append(AddLegend(objParameter) & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "<br />" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "<table class=""RSTable"" border=""0"" cellpadding=""0"" cellspacing=""0"" width=""100%"">" & vbNewLine)
                                    ' Both radio buttons share the name P{n}, so the browser posts
                                    ' exactly one of "true" or "false" under that name.
                                    strElementName = "P" & intCounter
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "<tr>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<div class=""group"">" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<input type=""radio""")
                                    ' Exactly one of the two buttons gets the checked attribute,
                                    ' because the two tests are opposites of the same flag.
                                    If blnValue Then sbHTML.Append(" checked")
                                    sbHTML.Append(" value=""true"" name=""")
                                    sbHTML.Append(strElementName)
                                    sbHTML.Append(""">Yes</input>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<input type=""radio""")
                                    If Not blnValue Then sbHTML.Append(" checked")
                                    sbHTML.Append(" value=""false"" name=""")
                                    sbHTML.Append(strElementName)
                                    sbHTML.Append(""">No</input>" & vbNewLine)
                                    ' Three hidden fields go with every prompt: P{n}N, P{n}T and
                                    ' P{n}ElementType. They let the posted form carry the
                                    ' parameter's own name, its Discrete, Range or
                                    ' MultiValuedSelect shape, and the kind of control used, which
                                    ' here is "Radio".
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & GetParameterNameElement(strElementName, objParameter))
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & GetParameterTypeHtml(ParameterType.Discrete, intCounter))
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & GetHTMLElementType("Radio", intCounter))
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</div>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</td>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "</tr>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "</table>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "<br />" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & "</fieldset>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & "</td>" & vbNewLine)
                                    sbHTML.Append(vbTab & "</tr>" & vbNewLine)
                                ' Date and date-time parameters share one layout. The date-time
                                ' kind differs only in the CSS class of its text box and in the
                                ' hint that AddLegend adds.
                                Case ParameterValueKind.DateParameter, ParameterValueKind.DateTimeParameter
                                    sbHTML.Append(vbTab & "<tr>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & "<td>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & "<fieldset>" & vbNewLine)
                                    sbHTML.Append(AddLegend(objParameter))
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "<br />" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "<table class=""RSTable"" border=""0"" cellpadding=""0"" cellspacing=""0"" width=""100%"">" & vbNewLine)
                                    ' A date parameter of the DiscreteAndRangeValue kind matches
                                    ' neither case below, so its fieldset holds only the legend
                                    ' and the closing tags.
                                    Select Case objParameter.DiscreteOrRangeKind
                                        Case DiscreteOrRangeKind.RangeValue
                                            'Range Begin
                                            sbHTML.Append(vbTab & "<tr>" & vbNewLine)
                                            ' A range date becomes two full prompts with the
                                            ' suffixes A and B, for example P2A and P2B for the
                                            ' third displayed parameter. Each has its own text
                                            ' box, optional checkboxes and date-token list.
                                            sbHTML.Append(GetRangeLabel("S"))
                                            sbHTML.Append(vbTab & "</tr>" & vbNewLine)
                                            strElementName = "P" & intCounter & "A"
                                            sbHTML.Append(GetDatePromptHtml(strElementName, objParameter, ValueType.BeginRange))
                                            sbHTML.Append(vbTab & "</tr>" & vbNewLine)
                                            'Range End
                                            sbHTML.Append(vbTab & "<tr>" & vbNewLine)
                                            sbHTML.Append(GetRangeLabel("E"))
                                            sbHTML.Append(vbTab & "</tr>" & vbNewLine)
                                            strElementName = "P" & intCounter & "B"
                                            sbHTML.Append(GetDatePromptHtml(strElementName, objParameter, ValueType.EndRange))
                                            ' The Range marker and the "Date" element type are
                                            ' written once, after the end slot, and cover both
                                            ' halves.
                                            sbHTML.Append(GetParameterTypeHtml(ParameterType.Range, intCounter))
                                            sbHTML.Append(vbTab & vbTab & GetHTMLElementType("Date", intCounter))
                                        Case DiscreteOrRangeKind.DiscreteValue
                                            strElementName = "P" & intCounter
                                            Dim objDynamicParameter As DynamicParameter
                                            ' This lookup only feeds a select list. Unlike the
                                            ' non-date branch below, no @UserID substitution is
                                            ' applied to its SQL here.
                                            objDynamicParameter = DynamicParameter.GetDynamicParameterByReportIDAndParameterName(_ReportID, objParameter.Name)
                                            ' A single-valued date with no defaults gets the
                                            ' free-text date prompt. A multi-valued date, or one
                                            ' with a list of defaults, gets a select list built by
                                            ' GetSelectListHtml.
                                            If (objParameter.EnableAllowMultipleValue = False) AndAlso (objParameter.DefaultValues.Count = 0) Then
                                                sbHTML.Append(GetDatePromptHtml(strElementName, objParameter, ValueType.Discrete))
                                            Else
                                                sbHTML.Append(GetSelectListHtml(objParameter, strElementName, ValueType.Discrete, objDynamicParameter))
                                            End If
                                            If objParameter.EnableAllowMultipleValue Then
                                                ' Multi-valued dates post as MultiValuedSelect
                                                ' through a "SelectMultiple" element, so the posted
                                                ' values come from the list named P{n}, not from a
                                                ' date box.
                                                sbHTML.Append(vbTab & GetParameterTypeHtml(ParameterType.MultiValuedSelect, intCounter))
                                                sbHTML.Append(vbTab & GetHTMLElementType("SelectMultiple", intCounter))
                                            Else
                                                sbHTML.Append(GetParameterTypeHtml(ParameterType.Discrete, intCounter))
                                                ' A single date posts the element type "Date" even
                                                ' when its defaults produced a select list instead
                                                ' of a text box.
                                                sbHTML.Append(vbTab & vbTab & GetHTMLElementType("Date", intCounter))
                                            End If
                                    End Select

                                    ' These closing tags are shared by both branches of the inner
                                    ' Select, and they are also the only content after the legend
                                    ' for date kinds that neither branch matched.
                                    sbHTML.Append(vbTab & vbTab & vbTab & "</tr>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "</table>" & vbNewLine)
                                    sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "<br />")
                                    sbHTML.Append(vbTab & vbTab & vbTab & "</fieldset></td></tr>" & vbNewLine)
                                ' All remaining value kinds, such as text and numbers, use text
                                ' boxes or select lists. Their choices may come from a lookup
                                ' query stored for the report.
                                Case Else
                                    Dim blnAllowEditingDefault As Boolean = objParameter.EnableAllowEditingDefaultValue
                                    Dim blnAllowMultipleValue As Boolean = objParameter.EnableAllowMultipleValue
                                    Dim objDynamicParameter As DynamicParameter
                                    objDynamicParameter = DynamicParameter.GetDynamicParameterByReportIDAndParameterName(_ReportID, objParameter.Name)
                                    ' When the lookup SQL contains a user token, the token and its
                                    ' quoting are replaced with the signed-in user's identifier
                                    ' before GetSelectListHtml runs the query.
                                    If objDynamicParameter IsNot Nothing Then
                                        'Replace the UserID with the current UserID
                                        Dim strSQL As String = ""
                                        Dim intFound As Integer = 0
                                        strSQL = objDynamicParameter.LookupSQL
                                        ' CompareMethod.Text makes this search case-insensitive.
                                        ' It is 1-based and returns 0 when the token is absent.
                                        ' The IndexOf tests for the numbered tokens below are
                                        ' case-sensitive and treat a match at index 0 as not
                                        ' found.
                                        intFound = InStr(strSQL, "@UserID", CompareMethod.Text)
                                        If intFound > 0 Then
                                            Dim strUserID As String
                                            Dim intIdentifyLength As Integer
                                            strUserID = ""
                                            ' The user is read from the session key "RSUser". A
                                            ' missing or wrongly typed session value comes back as
                                            ' Nothing from TryCast.
                                            Dim objUser As User = TryCast(Session("RSUser"), User)
                                            intIdentifyLength = 0
                                            If objUser Is Nothing Then
                                                ' With no RSUser in the session the browser is sent
                                                ' to the sign-on page. The IsNot Nothing test that
                                                ' follows stops the code from reading members of a
                                                ' missing user.
                                                Response.Redirect("SignOn.aspx")
                                            End If
                                            If objUser IsNot Nothing Then
                                                ' intIdentifyLength is the length of the token to
                                                ' cut out: 8 for "@UserID2" through "@UserID5", and
                                                ' 7 for plain "@UserID". The plain form is also the
                                                ' fallback, and it uses the login name.
                                                If strSQL.IndexOf("@UserID2") > 0 Then
                                                    strUserID = objUser.UserID2
                                                    intIdentifyLength = 8
                                                ElseIf strSQL.IndexOf("@UserID3") > 0 Then
                                                    strUserID = objUser.UserID3
                                                    intIdentifyLength = 8
                                                ElseIf strSQL.IndexOf("@UserID4") > 0 Then
                                                    strUserID = objUser.UserID4
                                                    intIdentifyLength = 8
                                                ElseIf strSQL.IndexOf("@UserID5") > 0 Then
                                                    strUserID = objUser.UserID5
                                                    intIdentifyLength = 8
                                                Else
                                                    strUserID = objUser.UserLogin
                                                    intIdentifyLength = 7
                                                End If
                                            End If
                                            Dim strFirstPart As String
                                            Dim strSecondPart As String
                                            ' Worked example: for "a=@UserID b" with login "u1",
                                            ' intFound is 3. The left part "a=" becomes "a= '".
                                            ' Mid from position 10 gives " b", which becomes "'
                                            ' b". The result is "a= 'u1'  b". A token already
                                            ' written inside quotes, as in "'@UserID'", keeps its
                                            ' own quotes and gets none added.
                                            strFirstPart = Left(strSQL, intFound - 1)
                                            If Right(strFirstPart, 1) <> "'" Then
                                                strFirstPart = strFirstPart & " '"
                                            End If
                                            strSecondPart = Mid(strSQL, intFound + intIdentifyLength)
                                            If Left(strSecondPart, 1) <> "'" Then
                                                strSecondPart = "' " & strSecondPart
                                            End If
                                            ' Single quotes inside the identifier are doubled so
                                            ' they stay inside the SQL string literal. Only the
                                            ' first occurrence of the token found by InStr is
                                            ' replaced.
                                            strSQL = strFirstPart & Replace(strUserID, "'", "''") & strSecondPart
                                            ' The new SQL is written back onto the looked-up
                                            ' object so that GetSelectListHtml runs the
                                            ' substituted query.
                                            objDynamicParameter.LookupSQL = strSQL
                                        End If
                                    End If
                                    ' Naming rule: a discrete value posts as P{n}, and range slots
                                    ' post as P{n}A and P{n}B.
                                    Select Case objParameter.DiscreteOrRangeKind
                                        Case DiscreteOrRangeKind.DiscreteValue
                                            strElementName = "P" & intCounter
                                            sbHTML.Append(vbTab & "<tr><td><fieldset>" & vbNewLine)
                                            sbHTML.Append(AddLegend(objParameter))
                                            sbHTML.Append("<br />")
                                            sbHTML.Append(vbTab & vbTab & "<table class=""RSTable"" border=""0"" cellpadding=""0"" cellspacing=""0"" width=""100%"">" & vbNewLine)
                                            ' Same choice as for dates: a free text box only when
                                            ' the parameter is single-valued and has no list of
                                            ' defaults.
                                            If (objParameter.EnableAllowMultipleValue = False) AndAlso (objParameter.DefaultValues.Count = 0) Then
                                                sbHTML.Append(GetTextBoxWithDefault(objParameter, strElementName, ValueType.Discrete))
                                            Else
                                                sbHTML.Append(GetSelectListHtml(objParameter, strElementName, ValueType.Discrete, objDynamicParameter))
                                            End If
                                            ' Multi-valued discrete parameters post through the
                                            ' Selected list that GetSelectListHtml names P{n}.
                                            ' Single ones post the element type "Select" even when
                                            ' a text box was written.
                                            If objParameter.EnableAllowMultipleValue Then
                                                sbHTML.Append(vbTab & GetParameterTypeHtml(ParameterType.MultiValuedSelect, intCounter))
                                                sbHTML.Append(vbTab & GetHTMLElementType("SelectMultiple", intCounter))
                                            Else
                                                sbHTML.Append(vbTab & GetParameterTypeHtml(ParameterType.Discrete, intCounter))
                                                sbHTML.Append(vbTab & GetHTMLElementType("Select", intCounter))
                                            End If
                                            sbHTML.Append(vbTab & "</table>" & vbNewLine)
                                            sbHTML.Append("<br />")
                                            sbHTML.Append(vbTab & "</fieldset></td></tr>" & vbNewLine)

                                        ' A DiscreteAndRangeValue parameter gets text boxes for
                                        ' both ends, while a pure range gets select lists. Both
                                        ' ends are laid out side by side in two half-width tables.
                                        Case DiscreteOrRangeKind.RangeValue, DiscreteOrRangeKind.DiscreteAndRangeValue
                                            sbHTML.Append(vbTab & "<tr><td><fieldset>" & vbNewLine)
                                            sbHTML.Append(AddLegend(objParameter))
                                            sbHTML.Append("<br />")
                                            sbHTML.Append(vbTab & vbTab & "<table class=""RSTable"" border=""0"" cellpadding=""0"" cellspacing=""0"" width=""100%"">" & vbNewLine)
                                            sbHTML.Append(vbTab & "<tr>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & "<td>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & vbTab & "<table class=""RSTable"" cellspacing='0' cellpadding='0' border='0' width='50%'>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "<tr>" & vbNewLine)
                                            sbHTML.Append(GetRangeLabel("S"))
                                            strElementName = "P" & intCounter & "A"
                                            sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "</tr>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "<tr>" & vbNewLine)
                                            If objParameter.DiscreteOrRangeKind = DiscreteOrRangeKind.DiscreteAndRangeValue Then
                                                ' Only the mixed discrete-and-range kind uses free
                                                ' text for the range ends. A pure range always goes
                                                ' through GetSelectListHtml, even when it has no
                                                ' defaults.
                                                sbHTML.Append(GetTextBoxWithDefault(objParameter, strElementName, ValueType.BeginRange))
                                            Else
                                                sbHTML.Append(GetSelectListHtml(objParameter, strElementName, ValueType.BeginRange, objDynamicParameter))
                                            End If
                                            sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "</tr>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & vbTab & "</table>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & "</td>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & "<td>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & vbTab & "<table class=""RSTable"" cellspacing='0' cellpadding='0' border='0' width='50%'>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "<tr>" & vbNewLine)
                                            sbHTML.Append(GetRangeLabel("E"))
                                            strElementName = "P" & intCounter & "B"
                                            sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "</tr>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "<tr>" & vbNewLine)
                                            If objParameter.DiscreteOrRangeKind = DiscreteOrRangeKind.DiscreteAndRangeValue Then
                                                sbHTML.Append(GetTextBoxWithDefault(objParameter, strElementName, ValueType.EndRange))
                                            Else
                                                sbHTML.Append(GetSelectListHtml(objParameter, strElementName, ValueType.EndRange, objDynamicParameter))
                                            End If
                                            ' The Range marker is written once, after the end slot
                                            ' and inside the end cell.
                                            sbHTML.Append(GetParameterTypeHtml(ParameterType.Range, intCounter))
                                            sbHTML.Append(vbTab & vbTab & vbTab & vbTab & "</tr>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & vbTab & "</table>" & vbNewLine)
                                            sbHTML.Append(vbTab & vbTab & "</td>" & vbNewLine)
                                            sbHTML.Append(vbTab & "</tr>" & vbNewLine)
                                            ' A multi-valued range adds an Add Range button and a
                                            ' list of collected ranges named lstRangeValuesP{n}.
                                            ' The button passes the A field, the B field and that
                                            ' list to the page script addRangeValues.
                                            If objParameter.EnableAllowMultipleValue Then
                                                sbHTML.Append(vbTab & "<tr>" & vbNewLine)
                                                sbHTML.Append(vbTab & vbTab & "<td>&nbsp;</td>" & vbNewLine)
                                                sbHTML.Append(vbTab & vbTab & "<td>" & vbNewLine)
                                                Dim strCounter As String = "P" & intCounter
                                                sbHTML.Append(vbTab & vbTab & vbTab & "<br /><input id=""btnAddRange"" type=""button"" value=""Add Range"" ")
                                                ' The form lookups use the same names written for
                                                ' the slots above, so any change to the P{n}A or
                                                ' P{n}B naming must be made here too.
                                                sbHTML.Append("onclick=""addRangeValues(this.form['P" & intCounter & "A'], this.form['P" & intCounter & "B'], this.form['lstRangeValues" & strCounter & "']);return false;"" ")
                                                sbHTML.Append("name='btnRange" & strCounter & "' />" & vbNewLine)
                                                sbHTML.Append(vbTab & vbTab & "</td>" & vbNewLine)
                                                sbHTML.Append(vbTab & "</tr>" & vbNewLine)

                                                sbHTML.Append(vbTab & "<tr>" & vbNewLine)
                                                sbHTML.Append(vbTab & vbTab & "<td>&nbsp;</td>" & vbNewLine)
                                                sbHTML.Append(vbTab & vbTab & "<td>" & vbNewLine)
                                                sbHTML.Append(vbTab & vbTab & vbTab & "<br />Selected Values:" & vbNewLine)
                                                sbHTML.Append(vbTab & vbTab & "</td>" & vbNewLine)
                                                sbHTML.Append(vbTab & "</tr>" & vbNewLine)

                                                sbHTML.Append(vbTab & "<tr>" & vbNewLine)
                                                sbHTML.Append(vbTab & vbTab & "<td>&nbsp;</td>" & vbNewLine)
                                                sbHTML.Append(vbTab & vbTab & "<td>" & vbNewLine)
                                                sbHTML.Append(vbTab & vbTab & vbTab & "<select class='ParameterSelectElement' style='width: 200px' multiple size='7' id='lstRangeValues" & strCounter & "' name='lstRangeValues" & strCounter & "'>" & vbNewLine)
                                                If ParameterDataSource = ParameterValueSource.ScheduledJob Then
                                                    ' Saved rows of this name are paired: intIteration
                                                    ' starts at 2, so the first matching row opens a
                                                    ' pair and the next one closes it. Rows 1, 5, 10, 20
                                                    ' give options valued "1~5" and "10~20", shown as
                                                    ' "[1 .. 5]" and "[10 .. 20]". A final start with no
                                                    ' end produces no option.
                                                    Dim intIteration As Integer = 2
                                                    Dim strOptionText As String = ""
                                                    Dim strOptionValue As String = ""
                                                    For Each objParam As ScheduleParameter In RSParameterCollection
                                                        If objParam.ParameterName = objParameter.Name Then
                                                            If intIteration Mod 2 = 0 Then
                                                                strOptionText = "[" & objParam.ParameterValue & " .. "
                                                                strOptionValue = objParam.ParameterValue & "~"
                                                            Else
                                                                strOptionText &= objParam.ParameterValue & "]"
                                                                strOptionValue &= objParam.ParameterValue
                                                                ' Both the "~"-joined value and the bracketed text
                                                                ' are HTML-encoded, so saved values containing
                                                                ' quotes or angle brackets cannot break the option
                                                                ' tag.
                                                                sbHTML.Append(vbTab & vbTab & "<option value=""" & System.Web.HttpUtility.HtmlEncode(strOptionValue) & """>")
                                                                sbHTML.Append(System.Web.HttpUtility.HtmlEncode(strOptionText))
                                                                sbHTML.Append(vbTab & vbTab & "</option>" & vbNewLine)
                                                            End If
                                                            intIteration += 1
                                                        End If
                                                    Next
                                                End If
                                                sbHTML.Append(vbTab & vbTab & "</select>" & vbNewLine)
                                                ' With the collected list present, the element type
                                                ' becomes "SelectMultiple", so the posted ranges are
                                                ' read from lstRangeValuesP{n} rather than from the
                                                ' A and B slots alone.
                                                sbHTML.Append(vbTab & vbTab & GetHTMLElementType("SelectMultiple", intCounter))
                                            Else
                                                ' A range that is not multi-valued posts the element
                                                ' type "Select", whether its slots are text boxes or
                                                ' lists.
                                                sbHTML.Append(vbTab & GetHTMLElementType("Select", intCounter))
                                            End If
                                            sbHTML.Append(vbTab & vbTab & "</td>" & vbNewLine)
                                            sbHTML.Append(vbTab & "</tr>" & vbNewLine)

                                            sbHTML.Append(vbTab & "</table>" & vbNewLine)
                                            sbHTML.Append("<br />")
                                            sbHTML.Append(vbTab & "</fieldset></td></tr>" & vbNewLine)
                                    End Select
                            End Select
                            ' This is always true here, because the code already sits inside the
                            ' same test. The counter moves on once for each displayed parameter.
                            If blnIDisplayParameter Then
                                intCounter += 1
                            End If
                        End If
                    End If

                Next
                sbHTML.Append(vbTab & "<tr>" & vbNewLine)
                sbHTML.Append(vbTab & vbTab & "<td>" & vbNewLine)
                ' Count holds the index of the last displayed parameter, not the total. Three
                ' displayed parameters give 2, and a report whose parameters are all hidden gives
                ' -1.
                sbHTML.Append(vbTab & vbTab & vbTab & "<input type=""hidden"" id=""Count"" name=""Count"" value=""")
                sbHTML.Append(intCounter - 1)
                sbHTML.Append(""">" & vbNewLine)
                sbHTML.Append(vbTab & vbTab & "</td>" & vbNewLine)
                sbHTML.Append(vbTab & "</tr>" & vbNewLine)
                sbHTML.Append("</table>")
            Else
                sbHTML.Append("<br />There are no Parameters for this Report.")
            End If
        Catch ex As Exception
            ' After logging, the method returns whatever markup was built before the error, which
            ' may be a partly built table.
            Dim myLog As EVSATOLog = New EVSATOLog
            myLog.WriteComment("Error Building Parameter Prompt HTML")
            myLog.WriteEntry("ReportParameters.ascx.BuildHTML()", "Open File", objDocument.FilePath)
            myLog.WriteEntry("ReportParameters.ascx.BuildHTML()", "Exception", ex.Message)
            myLog.WriteEntry("ReportParameters.ascx.BuildHTML()", "StackTrace", ex.StackTrace)
            myLog.Close()
            myLog = Nothing
        Finally
            ' only dispose of the report object if we open it
            If _blnLoadReport Then
                ' This cleanup runs even after an error in the second stage, so a report loaded
                ' here is always released. A document supplied by the caller is left open.
                If objReportDocument IsNot Nothing Then
                    objReportDocument.Close()
                    objReportDocument.Dispose()
                End If
            End If
        End Try
        Return sbHTML.ToString
    End Function

    ''' <summary>
    ''' The legend text is the prompt text, or the parameter name when the prompt is empty, followed
    ''' by hints. Dates get the current culture's short date pattern, such as "M/d/yyyy" under
    ''' en-US. Date-times add " hh:mm:ss", and optional parameters get a marker.
    ''' </summary>
    Private Shared Function AddLegend(Parameter As ParameterFieldDefinition) As String
        Dim strLegendType As String = ""
        strLegendType = vbTab & vbTab & vbTab & vbTab & "<legend>"
        If Parameter.PromptText IsNot Nothing AndAlso Parameter.PromptText.Length > 0 Then
            strLegendType &= Parameter.PromptText
        Else
            strLegendType &= Parameter.Name
        End If
        ' The pattern is read from the current culture for each call, so the hint follows the
        ' request's culture settings and is not fixed.
        Dim datePattern As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        If Parameter.ParameterValueKind = ParameterValueKind.DateParameter Then
            strLegendType &= " (" & datePattern & ")"
        ElseIf Parameter.ParameterValueKind = ParameterValueKind.DateTimeParameter Then
            strLegendType &= " (" & datePattern & " hh:mm:ss)"
        End If
        If Parameter.IsOptionalPrompt Then
            strLegendType &= " (Optional Parameter)"
        End If
        strLegendType &= "</legend>" & vbNewLine
        Return strLegendType
    End Function

    ''' <summary>
    ''' Builds one date slot: a text box named Name, an Include Date checkbox for range slots, a Set
    ''' to Null checkbox for stored-procedure parameters, a date-token select named Name plus
    ''' "DateToken", and the hidden name field. Name must begin with P, because the checkbox names
    ''' drop its first character.
    ''' </summary>
    Private Function GetDatePromptHtml(Name As String, Parameter As ParameterFieldDefinition, ValueType As ValueType) As String
        Dim sbDatePrompt As New StringBuilder
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & "<tr>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<table border=""0"" cellpadding=""0"" cellspacing=""0"" width=""100%"">" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<tr>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td>" & vbNewLine)
        ' Other value kinds are not expected here. If one arrived, no opening input tag would be
        ' written before the attributes below.
        If Parameter.ParameterValueKind = ParameterValueKind.DateParameter Then
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<input type=""text"" class=""DatePicklist""")
        ElseIf Parameter.ParameterValueKind = ParameterValueKind.DateTimeParameter Then
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<input type=""text"" class=""DateTimePicklist""")
        End If
        Dim strValue As String
        ' Saved values are matched by position among the rows of this name: the start slot takes
        ' the first and the end slot the second. A discrete slot writes a value for each matching
        ' row. The "SPNull" marker never becomes a text value; it controls the Set to Null box
        ' instead.
        If ParameterDataSource = ParameterValueSource.ScheduledJob Then
            Dim intIteration As Integer = 1
            For Each objParam As ScheduleParameter In RSParameterCollection
                If objParam.ParameterName = Parameter.Name Then
                    If ValueType = ValueType.BeginRange AndAlso objParam.ParameterValue <> "SPNull" AndAlso intIteration = 1 Then
                        sbDatePrompt.Append(" value=""" & System.Web.HttpUtility.HtmlEncode(objParam.ParameterValue) & """")
                    ElseIf ValueType = ValueType.EndRange AndAlso objParam.ParameterValue <> "SPNull" AndAlso intIteration = 2 Then
                        sbDatePrompt.Append(" value=""" & System.Web.HttpUtility.HtmlEncode(objParam.ParameterValue) & """")
                    ElseIf ValueType = ValueType.Discrete AndAlso objParam.ParameterValue <> "SPNull" Then
                        sbDatePrompt.Append(" value=""" & System.Web.HttpUtility.HtmlEncode(objParam.ParameterValue) & """")
                    End If
                    intIteration += 1
                End If
            Next
        Else
            ' Without a schedule, the first default value is shown. It is cast as a discrete value
            ' and written without encoding.
            If Parameter.DefaultValues.Count > 0 Then
                strValue = CType(Parameter.DefaultValues(0), ParameterDiscreteValue).Value.ToString
                sbDatePrompt.Append(" value=""")
                sbDatePrompt.Append(strValue)
                sbDatePrompt.Append("""")
            End If
        End If
        sbDatePrompt.Append(" name=""")
        sbDatePrompt.Append(Name)
        sbDatePrompt.Append(""" id=""")
        sbDatePrompt.Append(Name)
        ' The text box's name and id are both Name, so a posted range start arrives under P{n}A
        ' and its end under P{n}B.
        sbDatePrompt.Append(""" />" & vbNewLine)

        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</td>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td>&nbsp;</td>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</tr>" & vbNewLine)

        Dim blnIncludeDate As Boolean
        ' IsIncludeDateOn decides whether range slots offer the Include Date checkbox at all.
        ' Discrete slots never get it.
        If IsIncludeDateOn() = False Then
            blnIncludeDate = False
        Else
            blnIncludeDate = True
        End If
        If (ValueType = ValueType.BeginRange Or ValueType = ValueType.EndRange) And blnIncludeDate = True Then
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<tr>" & vbNewLine)
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td>" & vbNewLine)
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<input type=""checkbox"" class=""ParameterInputElement"" value=""ON""")
            ' From a schedule, the box is checked only when the saved row for this slot has
            ' IncludeValue set. Without a schedule it starts checked.
            If ParameterDataSource = ParameterValueSource.ScheduledJob Then
                If RSParameterCollection IsNot Nothing Then
                    Dim intIteration As Integer = 1
                    For Each objParam As ScheduleParameter In RSParameterCollection
                        If objParam.ParameterName = Parameter.Name Then
                            If ValueType = ValueType.BeginRange AndAlso intIteration = 1 Then
                                If objParam.IncludeValue Then
                                    sbDatePrompt.Append(" checked ")
                                    sbDatePrompt.Append(""""c)
                                End If
                            ElseIf ValueType = ValueType.EndRange AndAlso intIteration = 2 Then
                                If objParam.IncludeValue Then
                                    sbDatePrompt.Append(" checked ")
                                    sbDatePrompt.Append(""""c)
                                End If
                            End If
                            intIteration += 1
                        End If
                    Next
                End If
            Else
                sbDatePrompt.Append(" checked ")
            End If
            Dim strBoxName As String
            sbDatePrompt.Append(" name=""")
            ' Name.Remove(0, 1) drops the leading P, so P2A gives CHK2A here and CHKNULL2A below.
            strBoxName = "CHK" & Name.Remove(0, 1)
            sbDatePrompt.Append(strBoxName)
            sbDatePrompt.Append(""" id=""")
            sbDatePrompt.Append(strBoxName)
            sbDatePrompt.Append(""" />Include Date" & vbNewLine)
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</td>" & vbNewLine)
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</tr>" & vbNewLine)
        End If
        ' Only stored-procedure parameters get the Set to Null box. It is checked when the saved
        ' row for this slot holds "SPNull".
        If Parameter.ParameterType = CrystalDecisions.Shared.ParameterType.StoredProcedureParameter Then
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<tr>" & vbNewLine)
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td>" & vbNewLine)
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<input type=""checkbox"" class=""ParameterInputElement"" value=""ON""")
            If ParameterDataSource = ParameterValueSource.ScheduledJob Then
                If RSParameterCollection IsNot Nothing Then
                    Dim intIteration As Integer = 1
                    For Each objParam As ScheduleParameter In RSParameterCollection
                        If objParam.ParameterName = Parameter.Name Then
                            If ValueType = ValueType.BeginRange AndAlso intIteration = 1 Then
                                If objParam.ParameterValue = "SPNull" Then
                                    sbDatePrompt.Append(" checked ")
                                    sbDatePrompt.Append(""""c)
                                End If
                            ElseIf ValueType = ValueType.EndRange AndAlso intIteration = 2 Then
                                If objParam.ParameterValue = "SPNull" Then
                                    sbDatePrompt.Append(" checked ")
                                    sbDatePrompt.Append(""""c)
                                End If
                            ElseIf ValueType = ValueType.Discrete AndAlso objParam.ParameterValue = "SPNull" Then
                                sbDatePrompt.Append(" checked ")
                                sbDatePrompt.Append(""""c)
                            End If
                            intIteration += 1
                        End If
                    Next
                End If
            End If
            Dim strBoxName As String
            sbDatePrompt.Append(" name=""")
            strBoxName = "CHKNULL" & Name.Remove(0, 1)
            sbDatePrompt.Append(strBoxName)
            sbDatePrompt.Append(""" id=""")
            sbDatePrompt.Append(strBoxName)
            sbDatePrompt.Append(""" />Set to Null" & vbNewLine)
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</td>" & vbNewLine)
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</tr>" & vbNewLine)
        End If
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<tr>" & vbNewLine)
        ' The token list is an alternative to the typed date, so the post can carry either a fixed
        ' date or one of these names.
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td><br /><b>Or Select a Date Token</b>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</td>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</tr>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<tr>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<td>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<select class=""ParameterSelectElement"" style=""width: 250px"" id=""" & Name & "DateToken"" name=""" & Name & "DateToken"" >" & vbNewLine)
        Dim strDateToken As String = ""
        ' The token is read from saved rows whenever the collection exists, whatever the
        ' ParameterDataSource. For a discrete slot, the last matching row wins.
        If RSParameterCollection IsNot Nothing Then
            Dim intIteration As Integer = 1
            For Each objParam As ScheduleParameter In RSParameterCollection
                If objParam.ParameterName = Parameter.Name Then
                    If ValueType = ValueType.BeginRange AndAlso intIteration = 1 Then
                        strDateToken = objParam.ParameterValue
                    ElseIf ValueType = ValueType.EndRange AndAlso intIteration = 2 Then
                        strDateToken = objParam.ParameterValue
                    ElseIf ValueType = ValueType.Discrete Then
                        strDateToken = objParam.ParameterValue
                    End If
                    intIteration += 1
                End If
            Next
        End If
        ' Saved tokens may be wrapped in brackets: "[MonthToDate]" becomes "MonthToDate" so it can
        ' match an option. A plain value matches no option, so the browser shows the first option,
        ' None.
        If strDateToken.StartsWith("[") Then
            strDateToken = strDateToken.Remove(0, 1)
            If strDateToken.EndsWith("]") Then
                strDateToken = strDateToken.Remove(strDateToken.Length - 1)
            End If
        End If
        ' The list of options is fixed, and no value attributes are written, so the option text is
        ' what posts. Each token below is preselected only on an exact, case-sensitive match.
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option>None</option>" & vbNewLine)
        If strDateToken = "CurrentDate" Then
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option selected>CurrentDate</option>" & vbNewLine)
        Else
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option>CurrentDate</option>" & vbNewLine)
        End If
        If strDateToken = "CurrentDateTime" Then
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option selected>CurrentDateTime</option>" & vbNewLine)
        Else
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option>CurrentDateTime</option>" & vbNewLine)
        End If
        If strDateToken = "FirstDayOfTheWeek" Then
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option selected>FirstDayOfTheWeek</option>" & vbNewLine)
        Else
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option>FirstDayOfTheWeek</option>" & vbNewLine)
        End If
        If strDateToken = "LastDayOfTheWeek" Then
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option selected>LastDayOfTheWeek</option>" & vbNewLine)
        Else
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option>LastDayOfTheWeek</option>" & vbNewLine)
        End If
        If strDateToken = "LastWeek" Then
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option selected>LastWeek</option>" & vbNewLine)
        Else
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option>LastWeek</option>" & vbNewLine)
        End If
        If strDateToken = "MonthToDate" Then
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option selected>MonthToDate</option>" & vbNewLine)
        Else
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option>MonthToDate</option>" & vbNewLine)
        End If
        If strDateToken = "YearToDate" Then
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option selected>YearToDate</option>" & vbNewLine)
        Else
            sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "<option>YearToDate</option>" & vbNewLine)
        End If
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</select>" & vbNewLine)

        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</td>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</tr>" & vbNewLine)
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</table>" & vbNewLine)
        ' Written after the inner table, so each of a range's A and B slots carries its own name
        ' field.
        sbDatePrompt.Append(GetParameterNameElement(Name, Parameter))
        sbDatePrompt.Append(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "</td>" & vbNewLine)

        Return sbDatePrompt.ToString
    End Function

    ''' <summary>
    ''' Hidden field named Name plus N, for example P3A gives P3AN, that carries the report's own
    ''' parameter name next to the input. The runat attribute is only text here, because the markup
    ''' is placed into InnerHtml and is never parsed into server controls.
    ''' </summary>
    Private Shared Function GetParameterNameElement(Name As String, Parameter As ParameterFieldDefinition) As String
        Return vbTab & vbTab & "<input type='hidden' runat='server' id='" & Name & "N' name='" & Name & "N' value='" & Parameter.Name & "' />" & vbNewLine
    End Function

    ''' <summary>
    ''' Hidden P{n}T field whose value is the enum member's name, such as "Discrete" or
    ''' "MultiValuedSelect".
    ''' </summary>
    Private Shared Function GetParameterTypeHtml(ParameterType As ParameterType, Counter As Integer) As String
        Dim strName As String = "P" & Counter & "T"
        Return vbTab & vbTab & "<input type='hidden' runat='server' id='" & strName & "' name='" & strName & "' value='" & ParameterType.ToString & "'>" & vbNewLine
    End Function

    ''' <summary>
    ''' Hidden P{n}ElementType field naming the kind of control used, such as "Radio", "Date",
    ''' "Select" or "SelectMultiple".
    ''' </summary>
    Private Shared Function GetHTMLElementType(ElementType As String, Counter As Integer) As String
        Dim strName As String = "P" & Counter & "ElementType"
        Return vbTab & vbTab & "<input type='hidden' runat='server' id='" & strName & "' name='" & strName & "' value='" & ElementType & "'>" & vbNewLine
    End Function
    ''' <summary>
    ''' Returns an empty string for any code other than "S" or "E", so a wrong code leaves the label
    ''' cell out instead of failing.
    ''' </summary>
    Private Shared Function GetRangeLabel(Type As String) As String
        Dim strRangeLabel As String = ""
        If Type = "S" Then 'Start of Range
            strRangeLabel = vbTab & vbTab & "<td class='RangeLabel' valign='top'>Start of Range</td>" & vbNewLine
        ElseIf Type = "E" Then 'End of Range
            strRangeLabel = vbTab & vbTab & "<td class='RangeLabel' valign='top'>End of Range</td>" & vbNewLine
        End If
        Return strRangeLabel
    End Function

    ''' <summary>
    ''' Builds one text-input cell named Name, filled from the schedule or from the report's
    ''' defaults. Optional Include and Set to Null checkboxes and the hidden name field follow.
    ''' Attributes use single quotes, and scheduled values are HTML-encoded before they are
    ''' inserted.
    ''' </summary>
    Private Function GetTextBoxWithDefault(Parameter As ParameterFieldDefinition, Name As String, ValueType As ValueType) As String
        Dim strTextBox As String = ""
        Dim objParameterValueBase As ParameterValue
        Dim strData As String = ""

        strTextBox = vbTab & vbTab & "<td>" & vbNewLine
        strTextBox &= vbTab & vbTab & vbTab & "<input type='text' class='ParameterInputElement' id='" & Name & "' name='" & Name & "' value='"
        If ParameterDataSource = ParameterValueSource.ScheduledJob Then
            ' Multi-valued parameters get no prefilled value from a schedule.
            If Parameter.EnableAllowMultipleValue = False Then
                Dim intIteration As Integer = 1
                For Each objParam As ScheduleParameter In RSParameterCollection
                    If objParam.ParameterName = Parameter.Name Then
                        If ValueType = ValueType.BeginRange AndAlso objParam.ParameterValue <> "SPNull" AndAlso intIteration = 1 Then
                            strTextBox &= System.Web.HttpUtility.HtmlEncode(objParam.ParameterValue)
                        ElseIf ValueType = ValueType.EndRange AndAlso objParam.ParameterValue <> "SPNull" AndAlso intIteration = 2 Then
                            strTextBox &= System.Web.HttpUtility.HtmlEncode(objParam.ParameterValue)
                        ElseIf ValueType = ValueType.Discrete AndAlso objParam.ParameterValue <> "SPNull" Then
                            strTextBox &= System.Web.HttpUtility.HtmlEncode(objParam.ParameterValue)
                        End If
                        intIteration += 1
                    End If
                Next
            End If
        Else
            ' The current value read here is replaced whenever defaults exist, so the box is
            ' filled only from DefaultValues. With no defaults it stays empty.
            If Parameter.CurrentValues.Count > 0 Then
                objParameterValueBase = Parameter.CurrentValues(0)
            End If
            If Parameter.DefaultValues.Count > 0 Then
                Select Case ValueType
                    Case ValueType.Discrete
                        objParameterValueBase = Parameter.DefaultValues(0)
                        strData = CType(objParameterValueBase, ParameterDiscreteValue).Value.ToString
                    ' A range slot accepts either a discrete default or a range default, told
                    ' apart by the full type name. A discrete default fills both ends with the
                    ' same value: a default of 10 gives 10 in A and 10 in B. The start value is
                    ' trimmed and the end value is not.
                    Case ValueType.BeginRange
                        objParameterValueBase = Parameter.DefaultValues(0)
                        Dim strValue As String
                        strValue = objParameterValueBase.GetType.ToString
                        If strValue = "CrystalDecisions.Shared.ParameterDiscreteValue" Then
                            strData = CType(objParameterValueBase, ParameterDiscreteValue).Value.ToString.Trim
                        Else
                            strData = CType(objParameterValueBase, ParameterRangeValue).StartValue.ToString.Trim
                        End If
                    Case ValueType.EndRange
                        objParameterValueBase = Parameter.DefaultValues(0)
                        Dim strValue As String
                        strValue = objParameterValueBase.GetType.ToString
                        If strValue = "CrystalDecisions.Shared.ParameterDiscreteValue" Then
                            strData = CType(objParameterValueBase, ParameterDiscreteValue).Value.ToString
                        Else
                            strData = CType(objParameterValueBase, ParameterRangeValue).EndValue.ToString
                        End If
                End Select
                strTextBox &= strData
            End If
        End If
        ' The value attribute is closed here whatever was written into it, so an empty slot posts
        ' an empty string.
        strTextBox &= "' />" & vbNewLine

        'Display the include checkbox if needed for this parameter.
        If ParameterDataSource = ParameterValueSource.ScheduledJob Then
            ' The count is raised before the position test, so the first matching row counts as 1
            ' and the second as 2. The start slot uses 1 and the end slot uses 2.
            Dim intIteration As Integer = 0
            For Each objParam As ScheduleParameter In RSParameterCollection
                If objParam.ParameterName = Parameter.Name Then intIteration += 1
                ' A range is saved as two rows of its name, start then end: the end takes the 2nd.
                If objParam.ParameterName = Parameter.Name AndAlso intIteration = If(ValueType = ValueType.EndRange, 2, 1) Then
                    ' Discrete slots can match a row but have no case here, so they never get an
                    ' Include box.
                    Select Case ValueType
                        Case ValueType.BeginRange
                            Dim strBoxName As String = "CHK" & Name.Remove(0, 1)
                            strTextBox &= "<br />"
                            strTextBox &= "<input type='checkbox' class='ParameterInputElement' value='ON' "
                            If objParam.IncludeValue Then strTextBox &= "checked "
                            strTextBox &= "name='" & strBoxName & "' />Include this value" & vbNewLine
                        Case ValueType.EndRange
                            Dim strBoxName As String = "CHK" & Name.Remove(0, 1)
                            strTextBox &= "<br />"
                            strTextBox &= "<input type='checkbox' class='ParameterInputElement' value='ON' "
                            If objParam.IncludeValue Then strTextBox &= "checked "
                            strTextBox &= "name='" & strBoxName & "' />Include this value" & vbNewLine
                    End Select
                End If
            Next
        Else
            ' Without a schedule, both range ends get an Include box that starts checked.
            Select Case ValueType
                Case ValueType.BeginRange, ValueType.EndRange
                    Dim strBoxName As String = "CHK" & Name.Remove(0, 1)
                    strTextBox &= "<br />"
                    strTextBox &= "<input type='checkbox' class='ParameterInputElement' value='ON' checked name='" & strBoxName & "' />Include this value" & vbNewLine
            End Select
        End If
        If Parameter.ParameterType = CrystalDecisions.Shared.ParameterType.StoredProcedureParameter Then
            strTextBox &= "<br />"
            strTextBox &= "<input type='checkbox' class='ParameterInputElement' value='ON' "
            ' Every matching row that holds "SPNull" adds a checked marker, whichever slot is
            ' being built.
            If ParameterDataSource = ParameterValueSource.ScheduledJob Then
                For Each objParam As ScheduleParameter In RSParameterCollection
                    If objParam.ParameterName = Parameter.Name Then
                        If ValueType = ValueType.BeginRange Then
                            If objParam.ParameterValue = "SPNull" Then
                                strTextBox &= " checked "
                            End If
                        ElseIf ValueType = ValueType.EndRange Then
                            If objParam.ParameterValue = "SPNull" Then
                                strTextBox &= " checked "
                            End If
                        ElseIf objParam.ParameterValue = "SPNull" Then
                            strTextBox &= " checked "
                        End If
                    End If
                Next
            End If
            Dim strBoxName As String = "CHKNULL" & Name.Remove(0, 1)
            strTextBox &= "name='" & strBoxName & "' id='" & strBoxName & "' />Set to Null" & vbNewLine
        End If
        ' The hidden name field comes last inside the cell, after any checkboxes.
        strTextBox &= GetParameterNameElement(Name, Parameter)
        strTextBox &= vbTab & vbTab & "</td>" & vbNewLine
        Return strTextBox
    End Function
    ''' <summary>
    ''' Builds the select-based input for one slot in one of three layouts. Single-valued parameters
    ''' with defaults get a single dropdown. Multi-valued discrete parameters get an Available list
    ''' and a Selected list with move buttons. Multi-valued ranges get a plain list. Options come
    ''' from the lookup query when a DynamicParameter is given, and otherwise from the report's
    ''' defaults; saved schedule values preselect options or move them to Selected.
    ''' </summary>
    Private Function GetSelectListHtml(Parameter As ParameterFieldDefinition, Name As String, ValueType As ValueType, DynamicParameter As DynamicParameter) As String
        'Name is the actual name of the select html element
        'ValueType 0 = Discreet Value, 1 = BeginRange, 2 = EndRange
        Dim sbOptionList As New StringBuilder
        Dim intSelectSize As Integer = 0
        Dim strDefaultValue As String = ""
        Dim objParameterValueBase As ParameterValue
        Dim objParameterValueDiscrete As ParameterDiscreteValue
        Dim strData As String = ""
        Dim strDescription As String = ""
        ' Reset for each row or default below. False means that item is left out of the list.
        Dim blnIncludeItemInList As Boolean = True
        Dim blnDisplaySelectElement As Boolean = False
        sbOptionList.Append("")
        ' Single-valued: when editing defaults is allowed, the list is named NameAvailable and
        ' copies its choice into the Name text box written further down. Otherwise the list itself
        ' is named Name and posts directly.
        If Parameter.EnableAllowMultipleValue = False Then
            '****************************************************************
            'Single Value Parameter
            If Parameter.DefaultValues.Count > 0 Then
                blnDisplaySelectElement = True
                sbOptionList.Append(vbTab & "<tr>" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & "<td align=""left"" valign=""top"">" & vbNewLine)
                If Parameter.EnableAllowEditingDefaultValue Then
                    sbOptionList.Append(vbTab & vbTab & vbTab & "<select class=""ParameterSelectElement"" style=""width: 250px"" id=""" & Name & "Available"" name=""" & Name & "Available"" ")
                    sbOptionList.Append(" onchange=""addSelectedValue(this.form['" & Name & "Available'],this.form['" & Name & "'])""")
                Else
                    sbOptionList.Append(vbTab & vbTab & vbTab & "<select class=""ParameterSelectElement"" style=""width: 250px"" id=""" & Name & "Available"" name=""" & Name & """ ")
                End If
                sbOptionList.Append(">" & vbNewLine)
            End If
        Else
            ' intSelectSize 3 is the number of columns (Available, buttons, Selected) that the
            ' Custom Value label spans later.
            If (Parameter.EnableAllowMultipleValue = True) AndAlso (Parameter.DiscreteOrRangeKind = DiscreteOrRangeKind.DiscreteValue) Then
                'Multi Valued Parameter
                intSelectSize = 3
                blnIncludeItemInList = False
                blnDisplaySelectElement = True
                sbOptionList.Append(vbTab & "<tr>" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & "<td align=""left"" valign=""top"">Available Parameter Values</td>" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & "<td align=""left"" valign=""top""></td>" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & "<td align=""left"" valign=""top"">Selected Parameter Values</td>" & vbNewLine)
                sbOptionList.Append(vbTab & "</tr>" & vbNewLine)
                sbOptionList.Append(vbTab & "<tr>" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & "<td align=""left"" valign=""top"">" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & vbTab & "<select class=""ParameterInputElement"" style=""width: 200px"" id=""" & Name & "Available"" name=""")
                sbOptionList.Append(Name & "Available")
                sbOptionList.Append(""" multiple size=""7"" ")
                sbOptionList.Append("ondblclick=""moveSelectedOptions(this.form['" & Name & "Available'],this.form['" & Name & "'],false)"">" & vbNewLine)
            ElseIf (Parameter.EnableAllowMultipleValue) AndAlso (Parameter.DiscreteOrRangeKind = DiscreteOrRangeKind.RangeValue) Then
                blnDisplaySelectElement = True
                sbOptionList.Append(vbTab & "<tr>" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & "<td align=""left"" valign=""top"">" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & vbTab & "<select class=""ParameterInputElement"" style=""width: 200px"" id=""" & Name & """ name=""")
                sbOptionList.Append(Name)
                sbOptionList.Append(""">" & vbNewLine)
            End If
        End If
        ' Finds the saved row for this slot: the first row of this name for discrete and start
        ' slots, and the second for end slots.
        Dim objScheduleParameter As ScheduleParameter = Nothing
        Dim blnFound As Boolean = False
        Dim intIteration As Integer = 1
        If ParameterDataSource = ParameterValueSource.ScheduledJob Then
            For Each objScheduleParameter In RSParameterCollection
                If objScheduleParameter.ParameterName = Parameter.Name Then
                    ' A range is saved as two rows of its name, start then end: the end takes the 2nd.
                    If ValueType <> ValueType.EndRange OrElse intIteration = 2 Then
                        blnFound = True
                        Exit For
                    End If
                    intIteration += 1
                End If
            Next
        Else
            objScheduleParameter = Nothing
        End If
        ' When no row matched, the For Each variable still holds the last row it visited. It is
        ' cleared here so that an unrelated row cannot preselect options.
        If blnFound = False Then
            objScheduleParameter = Nothing
        End If
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow
        ' Lookup results must have ValueColumn and DescriptionColumn. Any ProviderType other than
        ' "OLEDB" is queried through ODBC.
        If DynamicParameter IsNot Nothing Then
            If DynamicParameter.ProviderType = "OLEDB" Then
                objDataSet = GeneralSQL.GetDataSetOleDb(DynamicParameter.ConnectString, DynamicParameter.LookupSQL)
            Else
                objDataSet = GeneralSQL.GetDataSetODBC(DynamicParameter.ConnectString, DynamicParameter.LookupSQL)
            End If
            For Each objDataRow In objDataSet.Tables(0).Rows
                blnIncludeItemInList = True
                If objScheduleParameter IsNot Nothing Then
                    If ParameterDataSource = ParameterValueSource.ScheduledJob Then
                        Select Case ValueType
                            Case ValueType.Discrete
                                ' In a multi-valued discrete list, a row equal to the saved value
                                ' is left out of Available, because the Selected list shows it.
                                If Parameter.EnableAllowMultipleValue Then
                                    Dim blnMatch As Boolean = False
                                    If objDataRow.Item("ValueColumn").ToString = objScheduleParameter.ParameterValue Then
                                        blnIncludeItemInList = False
                                        blnMatch = True
                                    End If
                                    If Not blnMatch Then
                                        sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                    End If
                                Else
                                    sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                    ' In single lists the matching row is marked selected, and its
                                    ' value is kept in strDefaultValue.
                                    If objDataRow.Item("ValueColumn").ToString = objScheduleParameter.ParameterValue Then
                                        strDefaultValue = objScheduleParameter.ParameterValue
                                        sbOptionList.Append("selected")
                                    End If
                                End If
                            Case ValueType.BeginRange
                                sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                If objDataRow.Item("ValueColumn").ToString = objScheduleParameter.ParameterValue Then
                                    strDefaultValue = objScheduleParameter.ParameterValue
                                    sbOptionList.Append("selected")
                                End If
                            Case ValueType.EndRange
                                sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                If objDataRow.Item("ValueColumn").ToString = objScheduleParameter.ParameterValue Then
                                    strDefaultValue = objScheduleParameter.ParameterValue
                                    sbOptionList.Append("selected")
                                End If
                        End Select
                    Else
                        sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                    End If
                Else
                    sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                End If
                ' Lookup values and descriptions are HTML-encoded before they go into the option.
                If blnIncludeItemInList Then
                    sbOptionList.Append(" value=""")
                    sbOptionList.Append(System.Web.HttpUtility.HtmlEncode(objDataRow.Item("ValueColumn").ToString))
                    sbOptionList.Append(""">")
                    sbOptionList.Append(System.Web.HttpUtility.HtmlEncode(objDataRow.Item("DescriptionColumn").ToString))
                    sbOptionList.Append("</option>" & vbNewLine)
                End If
            Next
        Else
            '*************************************************************************************
            ' Standard Crystal Report Prompt
            For Each objParameterValueBase In Parameter.DefaultValues
                blnIncludeItemInList = True
                If objScheduleParameter IsNot Nothing Then
                    If ParameterDataSource = ParameterValueSource.ScheduledJob Then
                        Select Case ValueType
                            Case ValueType.Discrete
                                ' Here each default is checked against every saved row in the
                                ' collection, whatever its name, and is left out of Available if
                                ' any row matches.
                                If Parameter.EnableAllowMultipleValue Then
                                    Dim blnMatch As Boolean = False
                                    If TypeOf (objParameterValueBase) Is ParameterDiscreteValue Then
                                        objParameterValueDiscrete = CType(objParameterValueBase, ParameterDiscreteValue)
                                        For Each objParam As ScheduleParameter In RSParameterCollection
                                            If objParameterValueDiscrete.Value.ToString = objParam.ParameterValue Then
                                                blnIncludeItemInList = False
                                                blnMatch = True
                                            End If
                                        Next
                                    End If
                                    If Not blnMatch Then
                                        sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                    End If
                                Else
                                    sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                    If TypeOf (objParameterValueBase) Is ParameterDiscreteValue Then
                                        objParameterValueDiscrete = CType(objParameterValueBase, ParameterDiscreteValue)
                                        If objParameterValueDiscrete.Value.ToString = objScheduleParameter.ParameterValue Then
                                            strDefaultValue = objScheduleParameter.ParameterValue
                                            sbOptionList.Append("selected")
                                        End If
                                    End If
                                End If
                            Case ValueType.BeginRange
                                sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                If TypeOf (objParameterValueBase) Is ParameterRangeValue Then
                                    Dim objParameterValueRange As ParameterRangeValue = CType(objParameterValueBase, ParameterRangeValue)
                                    If objParameterValueRange.StartValue.ToString = objScheduleParameter.ParameterValue Then
                                        strDefaultValue = objScheduleParameter.ParameterValue
                                        sbOptionList.Append("selected")
                                    End If
                                ElseIf TypeOf (objParameterValueBase) Is ParameterDiscreteValue Then
                                    objParameterValueDiscrete = CType(objParameterValueBase, ParameterDiscreteValue)
                                    If objParameterValueDiscrete.Value.ToString = objScheduleParameter.ParameterValue Then
                                        strDefaultValue = objScheduleParameter.ParameterValue
                                        sbOptionList.Append("selected")
                                    End If
                                End If
                            Case ValueType.EndRange
                                sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                If TypeOf (objParameterValueBase) Is ParameterRangeValue Then
                                    Dim objParameterValueRange As ParameterRangeValue = CType(objParameterValueBase, ParameterRangeValue)
                                    If objParameterValueRange.EndValue.ToString = objScheduleParameter.ParameterValue Then
                                        strDefaultValue = objScheduleParameter.ParameterValue
                                        sbOptionList.Append("selected")
                                    End If
                                ElseIf TypeOf (objParameterValueBase) Is ParameterDiscreteValue Then
                                    objParameterValueDiscrete = CType(objParameterValueBase, ParameterDiscreteValue)
                                    If objParameterValueDiscrete.Value.ToString = objScheduleParameter.ParameterValue Then
                                        strDefaultValue = objScheduleParameter.ParameterValue
                                        sbOptionList.Append("selected")
                                    End If
                                End If
                        End Select
                    Else
                        sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                    End If
                Else
                    sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                End If
                Dim dataValue As String = ""
                Dim dataDescription As String = ""
                If blnIncludeItemInList Then
                    Select Case ValueType
                        Case ValueType.Discrete
                            ' A discrete slot casts every default directly, so it expects the
                            ' defaults to be discrete values.
                            Dim objParameterValueDiscreteLocal As CrystalDecisions.Shared.ParameterDiscreteValue = CType(objParameterValueBase, CrystalDecisions.Shared.ParameterDiscreteValue)
                            dataValue = objParameterValueDiscreteLocal.Value.ToString
                            dataDescription = objParameterValueDiscreteLocal.Description
                        Case ValueType.BeginRange
                            If TypeOf (objParameterValueBase) Is ParameterRangeValue Then
                                Dim objParameterValueRange As ParameterRangeValue = CType(objParameterValueBase, ParameterRangeValue)
                                dataValue = objParameterValueRange.StartValue.ToString
                                dataDescription = objParameterValueRange.Description
                            ElseIf TypeOf (objParameterValueBase) Is ParameterDiscreteValue Then
                                Dim objParameterValueDiscreteLocal As ParameterDiscreteValue = CType(objParameterValueBase, ParameterDiscreteValue)
                                dataValue = objParameterValueDiscreteLocal.Value.ToString
                                dataDescription = objParameterValueDiscreteLocal.Description
                            End If
                        Case ValueType.EndRange
                            If TypeOf (objParameterValueBase) Is ParameterRangeValue Then
                                Dim objParameterValueRange As ParameterRangeValue = CType(objParameterValueBase, ParameterRangeValue)
                                dataValue = objParameterValueRange.EndValue.ToString
                                dataDescription = objParameterValueRange.Description
                            ElseIf TypeOf (objParameterValueBase) Is ParameterDiscreteValue Then
                                Dim objParameterValueDiscreteLocal As ParameterDiscreteValue = CType(objParameterValueBase, ParameterDiscreteValue)
                                dataValue = objParameterValueDiscreteLocal.Value.ToString
                                dataDescription = objParameterValueDiscreteLocal.Description
                            End If
                    End Select
                    ' strDefaultValue ends as the matched saved value if there was one, and
                    ' otherwise as the first listed value. Without a schedule it becomes the
                    ' starting text of the custom box; defaults A, B, C give "A".
                    If strDefaultValue.Trim.Length = 0 Then
                        strDefaultValue = dataValue
                    End If
                    sbOptionList.Append(" value=""")
                    sbOptionList.Append(dataValue)
                    sbOptionList.Append(""">")
                    ' In Description mode the option text is the description alone, falling back
                    ' to the value. Otherwise it reads "value - description", for example "10 -
                    ' Ten", or just the value when there is no description.
                    If Parameter.DefaultValueDisplayType = DefaultValueDisplayType.Description Then
                        If dataDescription IsNot Nothing AndAlso dataDescription.Trim.Length > 0 Then
                            sbOptionList.Append(dataDescription)
                        Else
                            sbOptionList.Append(dataValue)
                        End If
                    Else
                        If dataDescription IsNot Nothing AndAlso dataDescription.Trim.Length > 0 Then
                            sbOptionList.Append(dataValue & " - " & dataDescription)
                        Else
                            sbOptionList.Append(dataValue)
                        End If
                    End If
                    sbOptionList.Append("</option>" & vbNewLine)
                End If
            Next
        End If
        ' Closes the list only if one was opened above, which keeps the tags balanced for
        ' DiscreteAndRangeValue slots.
        If blnDisplaySelectElement = True Then
            sbOptionList.Append(vbTab & vbTab & vbTab & "</select>" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & "</td>" & vbNewLine)
        End If
        sbOptionList.Append(vbTab & GetParameterNameElement(Name, Parameter))
        ' Multi-valued lists other than DiscreteAndRangeValue get the move buttons and a Selected
        ' list named Name. That Selected list is what posts under the slot's name.
        If Parameter.EnableAllowMultipleValue AndAlso Not (Parameter.DiscreteOrRangeKind = DiscreteOrRangeKind.DiscreteAndRangeValue) Then
            sbOptionList.Append(vbTab & vbTab & "<td align=""center"" valign=""top"">" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & vbTab & "<input id=""btnMoveOneRight"" type=""button"" value="">"" ")
            sbOptionList.Append("name=""MoveOneRight"" style=""width: 25px"" onclick=""moveSelectedOptions(this.form['" & Name & "Available'],this.form['" & Name & "'],false);return false;"" /><br />" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & vbTab & "<input id=""btnMoveAllRight"" type=""button"" value="">>"" ")
            sbOptionList.Append("name=""MoveAllRight"" style=""width: 25px"" onclick=""moveAllOptions(document.forms[0]['" & Name & "Available'],document.forms[0]['" & Name & "'],false);return false;"" /><br /><br />" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & vbTab & "<input id=""btnMoveOneLeft"" type=""button"" value=""<"" ")
            sbOptionList.Append("name=""MoveOneLeft"" style=""width: 25px"" onclick=""moveSelectedOptions(document.forms[0]['" & Name & "'],document.forms[0]['" & Name & "Available'],false);return false;"" /><br />" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & vbTab & "<input id=""btnMoveAllLeft"" type=""button"" value=""<<"" ")
            sbOptionList.Append("name=""MoveAllLeft"" style=""width: 25px"" onclick=""moveAllOptions(document.forms[0]['" & Name & "'],document.forms[0]['" & Name & "Available'],false);return false;"" /><br />" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & "</td>" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & "<td align=""center"" valign=""top"">" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & vbTab & "<select runat=""server"" id=""" & Name & """ class=""ParameterInputElement"" style=""width: 200px"" name=""")
            sbOptionList.Append(Name)
            sbOptionList.Append(""" multiple size=""7"" ")
            sbOptionList.Append("ondblclick=""moveSelectedOptions(this.form['" & Name & "'],this.form['" & Name & "Available'],false)"">" & vbNewLine)
            ' Fills Selected with every saved row of this name. A discrete value that matches a
            ' default is shown with its description. Any other saved value is shown as encoded raw
            ' text, whether or not editing is allowed.
            If objScheduleParameter IsNot Nothing AndAlso ParameterDataSource = ParameterValueSource.ScheduledJob Then
                Dim blnFound2 As Boolean = False
                Dim objScheduleParameterMultiple As ScheduleParameter = Nothing
                For Each objScheduleParameterMultiple In RSParameterCollection
                    If objScheduleParameterMultiple.ParameterName = Parameter.Name Then
                        blnFound2 = False
                        Select Case ValueType
                            Case ValueType.Discrete
                                For Each objParameterValueBase In Parameter.DefaultValues
                                    If TypeOf (objParameterValueBase) Is ParameterDiscreteValue Then
                                        objParameterValueDiscrete = CType(objParameterValueBase, ParameterDiscreteValue)
                                        If objParameterValueDiscrete.Value.ToString = objScheduleParameterMultiple.ParameterValue Then
                                            sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                            sbOptionList.Append(" value=""")
                                            sbOptionList.Append(objParameterValueDiscrete.Value.ToString)
                                            sbOptionList.Append(""">")
                                            If Parameter.DefaultValueDisplayType = DefaultValueDisplayType.Description Then
                                                If objParameterValueDiscrete.Description IsNot Nothing AndAlso objParameterValueDiscrete.Description.Trim.Length > 0 Then
                                                    sbOptionList.Append(objParameterValueDiscrete.Description)
                                                Else
                                                    sbOptionList.Append(objParameterValueDiscrete.Value.ToString)
                                                End If
                                            Else
                                                If objParameterValueDiscrete.Description IsNot Nothing AndAlso objParameterValueDiscrete.Description.Trim.Length > 0 Then
                                                    sbOptionList.Append(objParameterValueDiscrete.Value.ToString & " - " & objParameterValueDiscrete.Description)
                                                Else
                                                    sbOptionList.Append(objParameterValueDiscrete.Value.ToString)
                                                End If
                                            End If
                                            sbOptionList.Append("</option>" & vbNewLine)
                                            blnFound2 = True
                                            Exit For
                                        End If
                                    End If
                                Next
                                If blnFound2 = False AndAlso Parameter.EnableAllowEditingDefaultValue Then
                                    sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                    sbOptionList.Append(" value=""")
                                    sbOptionList.Append(System.Web.HttpUtility.HtmlEncode(objScheduleParameterMultiple.ParameterValue))
                                    sbOptionList.Append(""">")
                                    sbOptionList.Append(System.Web.HttpUtility.HtmlEncode(objScheduleParameterMultiple.ParameterValue))
                                    sbOptionList.Append("</option>" & vbNewLine)
                                Else
                                    If blnFound2 = False Then
                                        sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                        sbOptionList.Append(" value=""")
                                        sbOptionList.Append(System.Web.HttpUtility.HtmlEncode(objScheduleParameterMultiple.ParameterValue))
                                        sbOptionList.Append(""">")
                                        sbOptionList.Append(System.Web.HttpUtility.HtmlEncode(objScheduleParameterMultiple.ParameterValue))
                                        sbOptionList.Append("</option>" & vbNewLine)
                                    End If
                                End If
                            Case ValueType.BeginRange
                                sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                Dim objParameterValueDiscreteLocal As ParameterDiscreteValue

                                ' For range slots, each default whose value matches the saved one
                                ' adds "selected". The option's value and text come from the last
                                ' default walked, because strData is overwritten on each pass.
                                For Each objParameterValueBase In Parameter.DefaultValues
                                    If TypeOf (objParameterValueBase) Is ParameterRangeValue Then
                                        Dim objParameterValueRange As ParameterRangeValue = CType(objParameterValueBase, ParameterRangeValue)
                                        If objParameterValueRange.StartValue.ToString = objScheduleParameter.ParameterValue Then
                                            strDefaultValue = objScheduleParameter.ParameterValue
                                            sbOptionList.Append("selected")
                                        End If
                                    End If
                                    If TypeOf (objParameterValueBase) Is ParameterRangeValue Then
                                        Dim objParameterValueRange As ParameterRangeValue = CType(objParameterValueBase, ParameterRangeValue)
                                        strData = objParameterValueRange.StartValue.ToString
                                        strDescription = objParameterValueRange.Description
                                    ElseIf TypeOf (objParameterValueBase) Is ParameterDiscreteValue Then
                                        objParameterValueDiscreteLocal = CType(objParameterValueBase, ParameterDiscreteValue)
                                        strData = objParameterValueDiscreteLocal.Value.ToString
                                        strDescription = objParameterValueDiscreteLocal.Description
                                    End If
                                Next
                                sbOptionList.Append(" value=""")
                                sbOptionList.Append(strData)
                                sbOptionList.Append(""">")
                                If Parameter.DefaultValueDisplayType = DefaultValueDisplayType.Description Then
                                    If strDescription IsNot Nothing AndAlso strDescription.Trim.Length > 0 Then
                                        sbOptionList.Append(strDescription)
                                    Else
                                        sbOptionList.Append(strData)
                                    End If
                                Else
                                    If strDescription IsNot Nothing AndAlso strDescription.Trim.Length > 0 Then
                                        sbOptionList.Append(strData & " - " & strDescription)
                                    Else
                                        sbOptionList.Append(strData)
                                    End If
                                End If
                                sbOptionList.Append("</option>" & vbNewLine)
                            Case ValueType.EndRange
                                sbOptionList.Append(vbTab & vbTab & vbTab & vbTab & "<option ")
                                Dim objParameterValueDiscreteLocal As ParameterDiscreteValue
                                For Each objParameterValueBase In Parameter.DefaultValues
                                    If TypeOf (objParameterValueBase) Is ParameterRangeValue Then
                                        Dim objParameterValueRange As ParameterRangeValue = CType(objParameterValueBase, ParameterRangeValue)
                                        If objParameterValueRange.EndValue.ToString = objScheduleParameter.ParameterValue Then
                                            strDefaultValue = objScheduleParameter.ParameterValue
                                            sbOptionList.Append("selected")
                                        End If
                                    End If
                                    If TypeOf (objParameterValueBase) Is ParameterRangeValue Then
                                        Dim objParameterValueRange As ParameterRangeValue = CType(objParameterValueBase, ParameterRangeValue)
                                        strData = objParameterValueRange.EndValue.ToString
                                        strDescription = objParameterValueRange.Description
                                    ElseIf TypeOf (objParameterValueBase) Is ParameterDiscreteValue Then
                                        objParameterValueDiscreteLocal = CType(objParameterValueBase, ParameterDiscreteValue)
                                        strData = objParameterValueDiscreteLocal.Value.ToString
                                        strDescription = objParameterValueDiscreteLocal.Description
                                    End If
                                Next
                                sbOptionList.Append(" value=""")
                                sbOptionList.Append(strData)
                                sbOptionList.Append(""">")
                                If Parameter.DefaultValueDisplayType = DefaultValueDisplayType.Description Then
                                    If strDescription IsNot Nothing AndAlso strDescription.Trim.Length > 0 Then
                                        sbOptionList.Append(strDescription)
                                    Else
                                        sbOptionList.Append(strData)
                                    End If
                                Else
                                    If strDescription IsNot Nothing AndAlso strDescription.Trim.Length > 0 Then
                                        sbOptionList.Append(strData & " - " & strDescription)
                                    Else
                                        sbOptionList.Append(strData)
                                    End If
                                End If
                                sbOptionList.Append("</option>" & vbNewLine)
                        End Select
                    End If
                Next
            End If
            sbOptionList.Append(vbTab & vbTab & "</td>" & vbNewLine)
        End If
        sbOptionList.Append(vbTab & "</tr>" & vbNewLine)
        ' Editable parameters get a Custom Value row. Single-valued ones get a text box named
        ' Name, which the dropdown's onchange fills. Multi-valued ones get a NameCustom box whose
        ' ">" button passes it and the Selected list to addCustomValue.
        If Parameter.EnableAllowEditingDefaultValue Then
            sbOptionList.Append(vbTab & "<tr>" & vbNewLine)
            If intSelectSize > 1 Then
                sbOptionList.Append(vbTab & vbTab & "<td colspan=""" & intSelectSize & """><br />Custom Value</td>" & vbNewLine)
            Else
                sbOptionList.Append(vbTab & vbTab & "<td><br />Custom Value</td>" & vbNewLine)
            End If
            sbOptionList.Append(vbTab & "</tr>" & vbNewLine)
            sbOptionList.Append(vbTab & "<tr>" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & "<td>" & vbNewLine)
            If Parameter.EnableAllowMultipleValue = False Then
                sbOptionList.Append(vbTab & vbTab & vbTab & "<input type=""text"" class=""ParameterInputElement"" style=""width: 200px"" id=""" & Name & """ name=""" & Name & """ ")
                ' From a schedule, the custom box shows the encoded saved value for this slot.
                ' Otherwise it shows strDefaultValue.
                If ParameterDataSource = ParameterValueSource.ScheduledJob Then
                    If objScheduleParameter IsNot Nothing Then
                        Select Case ValueType
                            Case ValueType.Discrete
                                sbOptionList.Append(" value=""" & System.Web.HttpUtility.HtmlEncode(objScheduleParameter.ParameterValue) & """ />" & vbNewLine)
                            Case ValueType.BeginRange
                                sbOptionList.Append(" value=""" & System.Web.HttpUtility.HtmlEncode(objScheduleParameter.ParameterValue) & """ />" & vbNewLine)
                            Case ValueType.EndRange
                                sbOptionList.Append(" value=""" & System.Web.HttpUtility.HtmlEncode(objScheduleParameter.ParameterValue) & """ />" & vbNewLine)
                        End Select
                    End If
                Else
                    sbOptionList.Append(" value=""" & strDefaultValue & """ />" & vbNewLine)
                End If
            Else
                sbOptionList.Append(vbTab & vbTab & vbTab & "<input type=""text"" class=""ParameterInputElement"" style=""width: 200px"" id=""" & Name & "Custom"" name=""" & Name & "Custom"" />" & vbNewLine)
            End If
            sbOptionList.Append(vbTab & vbTab & "</td>" & vbNewLine)
            If Parameter.EnableAllowMultipleValue Then
                sbOptionList.Append(vbTab & vbTab & "<td align=""left"" valign=""top"">" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & vbTab & "<input id=""btnCustomValue"" type=""button"" value="">"" ")
                sbOptionList.Append("name=""CustomValue"" style=""width: 25px"" onclick=""addCustomValue(document.forms[0]['" & Name & "Custom'],document.forms[0]['" & Name & "']);return false;"" />" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & "</td>" & vbNewLine)
            End If
            sbOptionList.Append(vbTab & "</tr>" & vbNewLine)
            ' Range slots of editable parameters also get an Include this value box, named CHK
            ' plus Name without its P. Without a schedule it starts checked.
            If ValueType = ValueType.BeginRange Or ValueType = ValueType.EndRange Then
                sbOptionList.Append(vbTab & "<tr>" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & "<td>" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & vbTab & "<input type=""checkbox"" class=""ParameterInputElement"" value=""ON""")
                If ParameterDataSource = ParameterValueSource.ScheduledJob Then
                    If objScheduleParameter IsNot Nothing Then
                        If ValueType = ValueType.BeginRange Then
                            If objScheduleParameter.IncludeValue Then
                                sbOptionList.Append(" checked ")
                            End If
                        ElseIf ValueType = ValueType.EndRange Then
                            If objScheduleParameter.IncludeValue Then
                                sbOptionList.Append(" checked ")
                            End If
                        Else
                            If objScheduleParameter.IncludeValue Then
                                sbOptionList.Append(" checked ")
                            End If
                        End If
                        sbOptionList.Append(""""c)
                    End If
                Else
                    sbOptionList.Append(" checked ")
                End If
                Dim strBoxName As String
                sbOptionList.Append(" name=""")
                strBoxName = "CHK" & Name.Remove(0, 1)
                sbOptionList.Append(strBoxName)
                sbOptionList.Append(""" id=""")
                sbOptionList.Append(strBoxName)
                sbOptionList.Append(""" />Include this value" & vbNewLine)
                sbOptionList.Append(vbTab & vbTab & "</td>" & vbNewLine)
                sbOptionList.Append(vbTab & "</tr>" & vbNewLine)
            End If
        End If
        ' Set to Null box for stored-procedure parameters. The test walks every saved row of this
        ' name and checks the box for any "SPNull", whichever slot is being built.
        If Parameter.ParameterType = CrystalDecisions.Shared.ParameterType.StoredProcedureParameter Then
            sbOptionList.Append(vbTab & "<tr>" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & "<td align='right'>" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & vbTab & "<input type='checkbox' class='ParameterInputElement' value='ON' ")
            If ParameterDataSource = ParameterValueSource.ScheduledJob Then
                ' objScheduleParameter is reused as the loop variable here; nothing after this
                ' point reads it.
                For Each objScheduleParameter In RSParameterCollection
                    If objScheduleParameter.ParameterName = Parameter.Name Then
                        If ValueType = ValueType.BeginRange Then
                            If objScheduleParameter.ParameterValue = "SPNull" Then
                                sbOptionList.Append(" checked ")
                            End If
                        ElseIf ValueType = ValueType.EndRange Then
                            If objScheduleParameter.ParameterValue = "SPNull" Then
                                sbOptionList.Append(" checked ")
                            End If
                        Else
                            If objScheduleParameter.ParameterValue = "SPNull" Then
                                sbOptionList.Append(" checked ")
                            End If
                        End If

                    End If
                Next
            End If
            Dim strBoxName As String
            strBoxName = "CHKNULL" & Name.Remove(0, 1)
            sbOptionList.Append("name='" & strBoxName & "' id='" & strBoxName & "' />Set to Null" & vbNewLine)
            sbOptionList.Append(vbTab & vbTab & "</td>" & vbNewLine)
            sbOptionList.Append(vbTab & "</tr>" & vbNewLine)
        End If
        Return sbOptionList.ToString
    End Function
#End Region
End Class
