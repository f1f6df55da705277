' Loads stored documents into tabs of the Home page's ASPxPageControl1 and handles the events that
' refresh, close or unload them. Crystal reports go into five slots on tabs 2 to 6, XtraReport
' layouts into tabs 7 and 8, a spreadsheet into tab 9 and a rich-text document into tab 10. A slot
' counts as free only while its tab text equals a fixed placeholder: loading replaces that text
' with the document title, and closing writes the placeholder back. For a Crystal slot, the load
' stores the document ID in a hidden field and the ReportDocument in a field and in session, and
' the viewer's Unload handler later reads both to pass the report to CommonWeb.CheckSendTo. The
' load must log in to the database and apply row security and parameters before the viewer is
' bound.
Imports System
Imports System.Web
Imports System.Linq
Imports System.Web.UI
Imports System.Drawing
Imports System.IO
Imports System.Web.Security
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports Dorveno
Imports MelraVel.DorvenoWeb
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Dorveno.CR
Imports Dorveno.RSBLL
Imports DevExpress.Web.ASPxTreeList
Imports DevExpress.Web
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit

Partial Public Class Home
    Inherits RSBasePage


#Region " Private Methods "

    ''' <summary>
    ''' Returns True when a PDF window was queued or a report filled a free Crystal slot. Returns
    ''' False when the report file fails to load or all five slots are taken. With any viewer choice
    ''' other than "web", no slot is touched: the report is handed to CRViewerPDF.aspx in a new
    ''' browser window instead.
    ''' </summary>
    Private Function LoadCrystalReport(ByVal docID As Integer, ByVal defaultViewer As String, ByVal source As String, ByVal reportPath As String, ByVal oUser As BLL.User, ByVal foldername As String, ByVal docTitle As String) As Boolean

        ' The "web" choice skips this block and falls through to the in-page Crystal slots below.
        If ddlViewer.SelectedValue <> "web" Then
            Dim script As String = ""
            ' Inside this block the dropdown is already known not to be "web", so this condition
            ' always holds and defaultViewer does not change the outcome.
            If defaultViewer = "PDF" OrElse ddlViewer.SelectedValue <> "web" Then
                Dim paramType As String = "CR"
                ' For "RunDoc" the dropdown's own value goes into the query string; any other
                ' source gets a fixed "pdf". Example: docID 42 from "RunDoc" with dropdown value v
                ' gives CRViewerPDF.aspx?DocID=42&viewer=v&paramType=CR.
                If source = "RunDoc" Then
                    script = "<script>window.open('CRViewerPDF.aspx?DocID=" & docID & "&viewer=" & ddlViewer.SelectedValue & "&paramType=" & paramType & "','_blank','resizable=1,toolbar=0,location=0,directories=0,addressbar=0,scrollbars=1,status=1,menubar=0,top=0,left=0,width=800,height=600');</script>"

                Else
                    'open default PDF viewer
                    script = "<script>window.open('CRViewerPDF.aspx?DocID=" & docID & "&viewer=pdf" & "&paramType=" & paramType & "','_blank','resizable=1,toolbar=0,location=0,directories=0,addressbar=0,scrollbars=1,status=1,menubar=0,top=0,left=0,width=800,height=600');</script>"
                End If

                ' ASP.NET keeps only the first client block registered under the same type and key
                ' in one request, so a second call in the same request adds no second window.
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "openPDFWindow", script)

                ' Returning here skips the slot search, so the in-page viewers, hidden ID fields
                ' and tab texts keep their previous state.
                Return True

            End If
        End If

        ' Tabs 2 to 6 are five report slots, tried in order. A slot is free only while its text is
        ' exactly "Empty Report N". When all five are taken, nothing loads and the function
        ' returns False.
        If ASPxPageControl1.TabPages(2).Text = "Empty Report 1" Then

            ' Set before the load is tried, so the hidden field holds the new ID even when loading
            ' fails and False is returned. The tab text is left unchanged in that case, so the
            ' slot stays free. The Unload handler and the refresh button of this slot read this
            ' value.
            hideDocID1.Value = docID.ToString

            Try

                'try to load report from persisted file
                _crystalReport1 = New ReportDocument
                ' Load and Refresh share one Try, so a failure in either ends the call with False
                ' after CreateTraceLogEntry. By then the new ReportDocument already sits in
                ' _crystalReport1.
                _crystalReport1.Load(reportPath, OpenReportMethod.OpenReportByTempCopy)

                'refresh report, assuming connection information already in crystal report template
                _crystalReport1.Refresh()

            Catch ex As Exception
                CreateTraceLogEntry(ex, "Home.LoadReport", "Error Loading the Report 1")
                Return False
            End Try

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteComment("Home.aspx_LoadReport - Report 1 loaded into CR Report document object")
                log.Close()
            End If

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteEntry("Home.LoadReport", "Check the DB Login", "Tables in report 1: " & _crystalReport1.Database.Tables.Count)
                log.Close()
            End If

            ' Database log-on for the main tables and then for subreports comes before row
            ' security and parameters, and ReportRowSecurity is handed these same tables.
            DoDBLogIn(_crystalReport1.Database.Tables, docID, "")
            SetDBLoginForSubReports(_crystalReport1, docID)

            ' Create ReportRowSecurity object (but don't implement it at time of instantiation)
            Dim oRowSecurity As ReportRowSecurity
            ' The record selection formula is read here, before it is overwritten below, so the
            ' constructor receives the template's own formula along with the folder name, user ID
            ' and login.
            oRowSecurity = New ReportRowSecurity(_crystalReport1.Database.Tables, foldername, oUser.ID, _crystalReport1.RecordSelectionFormula, oUser.UserLogin)

            ' Implement the security AFTER instantiation
            ' Rather than adding the row security to the existing formula, just replace it
            _crystalReport1.RecordSelectionFormula = oRowSecurity.GetRowSecurity()

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteComment("Home.aspx_LoadReport - Report 1 ready to be sent to viewer")
                log.Close()
            End If

            ' Parameters are filled after the selection formula has been replaced, on the same
            ' document, using the document ID and the current user.
            FillRSDynamicParameters(docID, _crystalReport1, oUser)

            ' Session.Add overwrites an existing item of the same name, so loading into slot 1
            ' again replaces the earlier document under "report1". Slots 2 to 5 use "report2" to
            ' "report5".
            Session.Add("report1", _crystalReport1)

            ' Viewer options are applied at load only for the "CRWebViewer" default. The slot
            ' number passed (1 to 5) is the tab index minus one, so tab 2 gives 1.
            If defaultViewer = "CRWebViewer" Then
                SetReportViewerOptions(docID, 1)
            End If

            ' The source is set first, then the report is refreshed, then the viewer is moved to
            ' the first page, so it opens on page 1 of the document just bound.
            CrystalReportViewer1.ReportSource = _crystalReport1
            CrystalReportViewer1.RefreshReport()
            CrystalReportViewer1.ShowFirstPage()

            ' Writing the title is what marks the slot as taken for later calls. A document whose
            ' title is exactly "Empty Report 1" would leave the slot looking free, and the next
            ' load would reuse it.
            ASPxPageControl1.TabPages(2).Text = docTitle
            ASPxPageControl1.TabPages(2).ClientVisible = True
            ASPxPageControl1.ActiveTabIndex = 2


        ElseIf ASPxPageControl1.TabPages(3).Text = "Empty Report 2" Then
            ' Slot 2 repeats the slot 1 sequence with hideDocID2, _crystalReport2, session key
            ' "report2", CrystalReportViewer2 and tab 3.
            hideDocID2.Value = docID.ToString
            Try

                'try to load report from persisted file
                _crystalReport2 = New ReportDocument
                _crystalReport2.Load(reportPath, OpenReportMethod.OpenReportByTempCopy)

                'refresh report, assuming connection information already in crystal report template
                _crystalReport2.Refresh()

            Catch ex As Exception
                CreateTraceLogEntry(ex, "Home.LoadReport", "Error Loading the Report 2")
                Return False
            End Try

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteComment("Home.aspx_LoadReport - Report 2 loaded into CR Report document object")
                log.Close()
            End If

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteEntry("Home.LoadReport", "Check the DB Login", "Tables in report 2: " & _crystalReport2.Database.Tables.Count)
                log.Close()
            End If

            DoDBLogIn(_crystalReport2.Database.Tables, docID, "")
            SetDBLoginForSubReports(_crystalReport2, docID)

            ' Create ReportRowSecurity object (but don't implement it at time of instantiation)
            Dim oRowSecurity As ReportRowSecurity
            oRowSecurity = New ReportRowSecurity(_crystalReport2.Database.Tables, foldername, oUser.ID, _crystalReport2.RecordSelectionFormula, oUser.UserLogin)

            ' Rather than adding the row security to the existing formula, just replace it
            _crystalReport2.RecordSelectionFormula = oRowSecurity.GetRowSecurity()

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteComment("Home.aspx_LoadReport - Report 2 ready to be sent to viewer")
                log.Close()
            End If

            FillRSDynamicParameters(docID, _crystalReport2, oUser)

            Session.Add("report2", _crystalReport2)

            If defaultViewer = "CRWebViewer" Then
                SetReportViewerOptions(docID, 2)
            End If

            CrystalReportViewer2.ReportSource = _crystalReport2
            CrystalReportViewer2.RefreshReport()
            CrystalReportViewer2.ShowFirstPage()

            ASPxPageControl1.TabPages(3).Text = docTitle
            ASPxPageControl1.TabPages(3).ClientVisible = True
            ASPxPageControl1.ActiveTabIndex = 3
        ElseIf ASPxPageControl1.TabPages(4).Text = "Empty Report 3" Then
            ' Slot 3 uses HideDocID3, session key "report3", viewer 3 and tab 4. Slots 4 and 5
            ' below follow the same pattern on tabs 5 and 6.
            HideDocID3.Value = docID.ToString
            Try

                'try to load report from persisted file
                _crystalReport3 = New ReportDocument
                _crystalReport3.Load(reportPath, OpenReportMethod.OpenReportByTempCopy)

                'refresh report, assuming connection information already in crystal report template
                _crystalReport3.Refresh()

            Catch ex As Exception
                CreateTraceLogEntry(ex, "Home.LoadReport", "Error Loading Report 3")
                Return False
            End Try

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteComment("Home.aspx_LoadReport - Report 3 loaded into CR Report document object")
                log.Close()
            End If

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteEntry("Home.LoadReport", "Check the DB Login", "Tables in report 3: " & _crystalReport3.Database.Tables.Count)
                log.Close()
            End If

            DoDBLogIn(_crystalReport3.Database.Tables, docID, "")
            SetDBLoginForSubReports(_crystalReport3, docID)

            Dim reportRSF As String = _crystalReport3.DataDefinition.RecordSelectionFormula

            ' Create ReportRowSecurity object (but don't implement it at time of instantiation)
            Dim oRowSecurity As ReportRowSecurity
            oRowSecurity = New ReportRowSecurity(_crystalReport3.Database.Tables, foldername, oUser.ID, _crystalReport3.RecordSelectionFormula, oUser.UserLogin)

            ' Rather than adding the row security to the existing formula, just replace it
            _crystalReport3.RecordSelectionFormula = oRowSecurity.GetRowSecurity()

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteComment("Home.aspx_LoadReport - Report 3 ready to be sent to viewer")
                log.Close()
            End If

            FillRSDynamicParameters(docID, _crystalReport3, oUser)

            Session.Add("report3", _crystalReport3)

            If defaultViewer = "CRWebViewer" Then
                SetReportViewerOptions(docID, 3)
            End If

            CrystalReportViewer3.ReportSource = _crystalReport3
            CrystalReportViewer3.RefreshReport()
            CrystalReportViewer3.ShowFirstPage()

            ASPxPageControl1.TabPages(4).Text = docTitle
            ASPxPageControl1.TabPages(4).ClientVisible = True
            ASPxPageControl1.ActiveTabIndex = 4

        ElseIf ASPxPageControl1.TabPages(5).Text = "Empty Report 4" Then
            HideDocID4.Value = docID.ToString
            Try

                'try to load report from persisted file
                _crystalReport4 = New ReportDocument
                _crystalReport4.Load(reportPath, OpenReportMethod.OpenReportByTempCopy)

                'refresh report, assuming connection information already in crystal report template
                _crystalReport4.Refresh()

            Catch ex As Exception
                CreateTraceLogEntry(ex, "Home.LoadReport", "Error Loading Report 4")
                Return False
            End Try

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteComment("Home.aspx_LoadReport - Report 4 loaded into CR Report document object")
                log.Close()
            End If

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteEntry("Home.LoadReport", "Check the DB Login", "Tables in report 4: " & _crystalReport4.Database.Tables.Count)
                log.Close()
            End If

            DoDBLogIn(_crystalReport4.Database.Tables, docID, "")
            SetDBLoginForSubReports(_crystalReport4, docID)

            Dim reportRSF As String = _crystalReport4.DataDefinition.RecordSelectionFormula

            ' Create ReportRowSecurity object (but don't implement it at time of instantiation)
            Dim oRowSecurity As ReportRowSecurity
            oRowSecurity = New ReportRowSecurity(_crystalReport4.Database.Tables, foldername, oUser.ID, _crystalReport4.RecordSelectionFormula, oUser.UserLogin)

            ' Rather than adding the row security to the existing formula, just replace it
            _crystalReport4.RecordSelectionFormula = oRowSecurity.GetRowSecurity()

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteComment("Home.aspx_LoadReport - Report 4 ready to be sent to viewer")
                log.Close()
            End If

            FillRSDynamicParameters(docID, _crystalReport4, oUser)

            Session.Add("report4", _crystalReport4)

            If defaultViewer = "CRWebViewer" Then
                SetReportViewerOptions(docID, 4)
            End If

            CrystalReportViewer4.ReportSource = _crystalReport4
            CrystalReportViewer4.RefreshReport()
            CrystalReportViewer4.ShowFirstPage()

            ASPxPageControl1.TabPages(5).Text = docTitle
            ASPxPageControl1.TabPages(5).ClientVisible = True
            ASPxPageControl1.ActiveTabIndex = 5
        ElseIf ASPxPageControl1.TabPages(6).Text = "Empty Report 5" Then
            HideDocID5.Value = docID.ToString
            Try

                'try to load report from persisted file
                _crystalReport5 = New ReportDocument
                _crystalReport5.Load(reportPath, OpenReportMethod.OpenReportByTempCopy)

                'refresh report, assuming connection information already in crystal report template
                _crystalReport5.Refresh()

            Catch ex As Exception
                CreateTraceLogEntry(ex, "Home.LoadReport", "Error Loading Report 5")
                Return False
            End Try

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteComment("Home.aspx_LoadReport - Report 5 loaded into CR Report document object")
                log.Close()
            End If

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteEntry("Home.LoadReport", "Check the DB Login", "Tables in report 5: " & _crystalReport5.Database.Tables.Count)
                log.Close()
            End If

            DoDBLogIn(_crystalReport5.Database.Tables, docID, "")
            SetDBLoginForSubReports(_crystalReport5, docID)

            Dim reportRSF As String = _crystalReport5.DataDefinition.RecordSelectionFormula

            ' Create ReportRowSecurity object (but don't implement it at time of instantiation)
            Dim oRowSecurity As ReportRowSecurity
            oRowSecurity = New ReportRowSecurity(_crystalReport5.Database.Tables, foldername, oUser.ID, _crystalReport5.RecordSelectionFormula, oUser.UserLogin)

            ' Rather than adding the row security to the existing formula, just replace it
            _crystalReport5.RecordSelectionFormula = oRowSecurity.GetRowSecurity()

            If IsTraceLogOn() Then
                Dim log As EVSATOLog = New EVSATOLog
                log.WriteComment("Home.aspx_LoadReport - Report 5 ready to be sent to viewer")
                log.Close()
            End If

            FillRSDynamicParameters(docID, _crystalReport5, oUser)

            Session.Add("report5", _crystalReport5)

            If defaultViewer = "CRWebViewer" Then
                SetReportViewerOptions(docID, 5)
            End If

            CrystalReportViewer5.ReportSource = _crystalReport5
            CrystalReportViewer5.RefreshReport()
            CrystalReportViewer5.ShowFirstPage()

            ASPxPageControl1.TabPages(6).Text = docTitle
            ASPxPageControl1.TabPages(6).ClientVisible = True
            ASPxPageControl1.ActiveTabIndex = 6

        Else
            ' All five tab texts differ from their placeholders, so every slot is in use and
            ' nothing is loaded or logged.
            Return False
        End If

        ' Reached only after a slot was filled, so this closing trace and the True result apply to
        ' all five slots alike.
        If IsTraceLogOn() Then
            Dim log As EVSATOLog = New EVSATOLog
            log.WriteComment("Home.aspx_LoadReport - Report ready to be sent to viewer")
            log.Close()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fills the first free one of two XtraReport slots (tabs 7 and 8) from the layout file at the
    ''' document's FilePath and shows it in the matching web viewer. Returns False when the layout
    ''' fails to load. When both slots are taken the function ends with no Return statement, so
    ''' Visual Basic yields the default False.
    ''' </summary>
    Private Function LoadDorvenoReport(ByVal docID As Integer) As Boolean
        Dim doc As BLL.Document = BLL.Document.GetDocumentByID(docID)
        Dim reportPath As String = doc.FilePath


        If ASPxPageControl1.TabPages(7).Text = "Empty RS Report 1" Then

            Try
                'try to load report from persisted file
                _rsReport1 = New XtraReport
                ' LoadLayout reads the saved report definition into a new XtraReport. Any
                ' exception is logged and the slot stays free, because the tab text has not been
                ' touched yet.
                _rsReport1.LoadLayout(reportPath)

            Catch ex As Exception
                CreateTraceLogEntry(ex, "Home.LoadRSReport", "Error Loading RS Report 1")
                Return False
            End Try
            ' Kept in session under "rsreport1". A second load into this slot replaces the earlier
            ' entry.
            Session.Add("rsreport1", _rsReport1)

            webreportViewer1.OpenReport(_rsReport1)
            ' The tab takes the document's Title, which marks the slot as used until
            ' aspxbtnCloseRSReport1 restores the placeholder.
            ASPxPageControl1.TabPages(7).Text = doc.Title

            ASPxPageControl1.TabPages(7).ClientVisible = True
            ASPxPageControl1.ActiveTabIndex = 7
            Return True

        ElseIf ASPxPageControl1.TabPages(8).Text = "Empty RS Report 2" Then

            Try
                'try to load report from persisted file
                _rsReport2 = New XtraReport
                _rsReport2.LoadLayout(reportPath)

            Catch ex As Exception
                CreateTraceLogEntry(ex, "Home.LoadRSReport", "Error Loading RS Report 2")
                Return False
            End Try

            ' Slot 2 opens the report in webreportViewer2 and takes tab 8. Its tab is freed again
            ' by aspxbtnCloseRSReport2.
            webreportViewer2.OpenReport(_rsReport2)
            ASPxPageControl1.TabPages(8).Text = doc.Title

            ASPxPageControl1.TabPages(8).ClientVisible = True
            ASPxPageControl1.ActiveTabIndex = 8
            Return True
        End If
    End Function

    ''' <summary>
    ''' There is one spreadsheet slot, at tab 9. Any failure, including an unknown document ID, is
    ''' logged and not rethrown, and the function returns False in every case.
    ''' </summary>
    Private Function LoadExcelDocument(ByVal docID As Integer) As Boolean
        Try
            Dim doc As BLL.Document = BLL.Document.GetDocumentByID(docID)
            Dim reportPath As String = doc.FilePath
            ' The slot is filled only while tab 9 still shows the placeholder. When another
            ' spreadsheet is already open, the call does nothing beyond the document lookup and
            ' the open spreadsheet stays.
            If ASPxPageControl1.TabPages(9).Text = "Empty Excel 1" Then
                ' The file is opened straight from the stored FilePath. The tab is renamed and
                ' shown only after Open has returned without an exception.
                ASPxSpreadsheet1.Open(reportPath)
                ASPxPageControl1.TabPages(9).Text = doc.Title
                ASPxPageControl1.TabPages(9).ClientVisible = True
                ASPxPageControl1.ActiveTabIndex = 9
            End If
        Catch ex As Exception
            CreateTraceLogEntry(ex, "Home.LoadExcelDocument", "Error Loading Excel Document")
        End Try
    End Function

    ''' <summary>
    ''' Any failure here is logged and not rethrown, and the function returns False in every case.
    ''' </summary>
    Private Function LoadWordDocument(ByVal docID As Integer) As Boolean
        Try
            Dim doc As BLL.Document = BLL.Document.GetDocumentByID(docID)
            Dim reportPath As String = doc.FilePath
            ' Single rich-text slot on tab 10, free only while it reads "Empty Word 1". If it is
            ' taken, the request is ignored.
            If ASPxPageControl1.TabPages(10).Text = "Empty Word 1" Then
                ASPxRichEdit1.Open(reportPath)
                ASPxPageControl1.TabPages(10).Text = doc.Title
                ASPxPageControl1.TabPages(10).ClientVisible = True
                ASPxPageControl1.ActiveTabIndex = 10
            End If
        Catch ex As Exception
            CreateTraceLogEntry(ex, "Home.LoadWordDocument", "Error Loading Word Document")
        End Try
    End Function

#End Region


#Region " Control Events and Methods "

    ''' <summary>
    ''' Unload runs at the end of every request in which this viewer is on the page, not only when
    ''' the report is closed. CheckSendTo can therefore be reached on each postback while slot 1
    ''' holds a report.
    ''' </summary>
    Private Sub CrystalReportViewer1_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer1.Unload
        ' The empty check keeps CInt from throwing on an unset field, and "0" is skipped the same
        ' way as empty.
        If hideDocID1.Value <> "0" AndAlso hideDocID1.Value <> "" Then
            ' The session flag "ReportExported1" suppresses the call only when it holds exactly
            ' "true"; a missing flag or any other value lets it run. Each slot N uses its own flag
            ' "ReportExportedN".
            If (Session("ReportExported1") Is Nothing) OrElse (Session("ReportExported1").ToString() <> "true") Then
                ' Passes the slot's ReportDocument field, the stored document ID and the slot
                ' number 1, with 0 and an empty string as the last two arguments.
                CommonWeb.CheckSendTo(_crystalReport1, CInt(hideDocID1.Value), 1, 0, "")
            End If
        End If

    End Sub
    Private Sub CrystalReportViewer2_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer2.Unload
        'Catch session reports
        If hideDocID2.Value <> "0" AndAlso hideDocID2.Value <> "" Then
            If (Session("ReportExported2") Is Nothing) OrElse (Session("ReportExported2").ToString() <> "true") Then
                CommonWeb.CheckSendTo(_crystalReport2, CInt(hideDocID2.Value), 2, 0, "")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Slots 2 to 5 use the same guard and call, each with its own hidden field, session flag,
    ''' report field and slot number.
    ''' </summary>
    Private Sub CrystalReportViewer3_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer3.Unload
        If HideDocID3.Value <> "0" AndAlso HideDocID3.Value <> "" Then
            If (Session("ReportExported3") Is Nothing) OrElse (Session("ReportExported3").ToString() <> "true") Then
                CommonWeb.CheckSendTo(_crystalReport3, CInt(HideDocID3.Value), 3, 0, "")
            End If
        End If

    End Sub
    Private Sub CrystalReportViewer4_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer4.Unload
        If HideDocID4.Value <> "0" AndAlso HideDocID4.Value <> "" Then
            If (Session("ReportExported4") Is Nothing) OrElse (Session("ReportExported4").ToString() <> "true") Then
                CommonWeb.CheckSendTo(_crystalReport4, CInt(HideDocID4.Value), 4, 0, "")
            End If
        End If
    End Sub
    Private Sub CrystalReportViewer5_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer5.Unload
        If HideDocID5.Value <> "0" AndAlso HideDocID5.Value <> "" Then
            If (Session("ReportExported5") Is Nothing) OrElse (Session("ReportExported5").ToString() <> "true") Then
                CommonWeb.CheckSendTo(_crystalReport5, CInt(HideDocID5.Value), 5, 0, "")
            End If
        End If

    End Sub


    ''' <summary>
    ''' Re-renders the report already bound to viewer 1, then reapplies viewer options for the
    ''' stored document ID.
    ''' </summary>
    Private Sub aspxbtnReportRefresh1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles aspxbtnReportRefresh1.Click
        CrystalReportViewer1.RefreshReport()
        ' Only an empty field skips the options. Unlike the load path, the default viewer is not
        ' checked here, and a value of "0" is still passed on as document 0.
        If Not String.IsNullOrEmpty(hideDocID1.Value) Then
            SetReportViewerOptions(CInt(hideDocID1.Value), 1)
        End If

    End Sub

    Private Sub aspxbtnReportRefresh2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles aspxbtnReportRefresh2.Click
        CrystalReportViewer2.RefreshReport()
        If Not String.IsNullOrEmpty(hideDocID2.Value) Then
            SetReportViewerOptions(CInt(hideDocID2.Value), 2)
        End If
    End Sub

    Private Sub aspxbtnReportRefresh3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles aspxbtnReportRefresh3.Click
        CrystalReportViewer3.RefreshReport()
        If Not String.IsNullOrEmpty(HideDocID3.Value) Then
            SetReportViewerOptions(CInt(HideDocID3.Value), 3)
        End If
    End Sub
    Private Sub aspxbtnReportRefresh4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles aspxbtnReportRefresh4.Click
        CrystalReportViewer4.RefreshReport()
        If Not String.IsNullOrEmpty(HideDocID4.Value) Then
            SetReportViewerOptions(CInt(HideDocID4.Value), 4)
        End If
    End Sub
    Private Sub aspxbtnReportRefresh5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles aspxbtnReportRefresh5.Click
        CrystalReportViewer5.RefreshReport()
        If Not String.IsNullOrEmpty(HideDocID5.Value) Then
            SetReportViewerOptions(CInt(HideDocID5.Value), 5)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the document record, then removes its node from RadTreeFolders and moves the
    ''' selection to a nearby node.
    ''' </summary>
    Private Sub DeleteDoc(ByVal documentID As Integer)
        'Delete the document.
        Dim oDoc As BLL.Document = BLL.Document.GetDocumentByID(documentID)
        oDoc.DeleteDocumentByDocID(documentID)

        'Make sure document is no longer visible on Treeview.
        Dim documentNode As RadTreeNode = RadTreeFolders.FindNodeByValue("D" & documentID)

        ' Document nodes carry the value "D" followed by the ID, so document 42 is looked up as
        ' "D42". If no such node exists, only the database delete takes effect.
        If documentNode IsNot Nothing Then
            ' The neighbour is taken before Remove: the previous sibling if there is one,
            ' otherwise the parent. A first child at the root level has neither, so nothing is
            ' selected afterwards.
            Dim candidateParentNode As RadTreeNode = documentNode.Prev
            If candidateParentNode Is Nothing Then candidateParentNode = documentNode.ParentNode
            documentNode.Remove()

            ' The chosen node is marked selected and then passed to ShowSelectedNode.
            If candidateParentNode IsNot Nothing Then
                candidateParentNode.Selected = True
                ShowSelectedNode(candidateParentNode)
            End If
        End If

    End Sub
    ''' <summary>
    ''' The folder icon and the folder link commands both run the same report load. CommandArgument
    ''' carries the document ID, and CInt throws if it is not numeric.
    ''' </summary>
    Private Sub repeaterFolderDocuments_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles repeaterFolderDocuments.ItemCommand

        If e.CommandName = "RunFolderImage" Or e.CommandName = "RunFolderLink" Then

            Dim docid As Integer = CInt(e.CommandArgument)
            ' "RunDoc" is the source value LoadCrystalReport compares against when it chooses the
            ' viewer in the PDF window URL.
            LoadReport(docid, "RunDoc")

        End If

    End Sub
    ''' <summary>
    ''' Returns an inline CSS display value for a document row. Active rows ("True", compared
    ''' case-sensitively) always show. Inactive rows show only to super users and administrators and
    ''' are hidden for everyone else; for example, "False" for an ordinary user gives
    ''' "display:none;".
    ''' </summary>
    Public Function SetRowVisibility(ByVal IsActiveDocument As String) As String
        If IsActiveDocument = "True" Then
            Return "display:;"
        Else
            ' With no current user, the forms sign-out runs and this branch has no Return, so the
            ' function returns Nothing and the row gets no display style.
            If _objUser Is Nothing Then
                FormsAuthentication.SignOut()
            ElseIf _objUser.IsSuperUser OrElse _objUser.IsAdministrator Then
                Return "display:;"
            Else
                Return "display:none;"
            End If

        End If
    End Function

    'RS report Events
    Private Sub aspxbtnCloseRSReport1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles aspxbtnCloseRSReport1.Click
        Try
            ' Restoring the exact placeholder text frees this slot for LoadDorvenoReport.
            ' Focus goes back to tab 0.
            ASPxPageControl1.TabPages(7).Text = "Empty RS Report 1"
            ASPxPageControl1.TabPages(7).ClientVisible = False
            ASPxPageControl1.ActiveTabIndex = 0
            ' Clears only this page's field reference for the rest of the request; the tab text
            ' set above is what frees the slot.
            webreportViewer1 = Nothing
        Catch ex As Exception
            CreateTraceLogEntry(ex, "Home.aspxbtnCloseRSReport1", "Error in aspxbtnCloseRSReport1_Click")
        End Try
    End Sub
    Private Sub aspxbtnCloseRSReport2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles aspxbtnCloseRSReport2.Click
        Try
            ' Same steps as slot 1, applied to tab 8 and webreportViewer2, which makes that slot
            ' free for LoadDorvenoReport again.
            ASPxPageControl1.TabPages(8).Text = "Empty RS Report 2"
            ASPxPageControl1.TabPages(8).ClientVisible = False
            ASPxPageControl1.ActiveTabIndex = 0
            webreportViewer2 = Nothing
        Catch ex As Exception
            CreateTraceLogEntry(ex, "Home.aspxbtnCloseRSReport2", "Error in aspxbtnCloseRSReport2_Click")
        End Try
    End Sub


#End Region

End Class
