' Runs one scheduled Crystal Reports job from start to finish. A constructor copies a ScheduleJob
' (and, for alert jobs, an AlertDetail) into fields. DoExport then loads the .rpt, logs into its
' databases, narrows the record selection for alerts and row level security, and applies stored or
' external parameter values. It next decides whether output is kept, builds the output file name
' and exports the file under BasePath\Data\ScheduledOutput. After a successful export the same
' file can be emailed, copied to an unmanaged folder, uploaded over FTP or SFTP and printed, each
' only when the job asks for it. Failures go to the schedule log and trace log and are appended to
' a message shared by all instances, read through ScheduleJobMessage alongside WasExported and the
' timing properties once DoExport returns.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports FenreNix
Imports System.ServiceProcess
Imports System.Configuration
Imports EnterpriseDT.Net.Ftp
Imports EnterpriseDT.Util.Debug
Imports System.Collections.Specialized
Imports EnterpriseDT.Net.Ssh

''' <summary>
''' Each instance serves one run of one job. Construct it, optionally set EmailOutput,
''' UserIDFromRole and the external parameter properties, call DoExport, then read the result
''' properties. The file type, history name and destination path are only filled in by DoExport, so
''' reading them earlier gives empty or default values.
''' </summary>
Public Class CrystalReportExport
	Private m_JobId As Integer
    ''' <summary>
    ''' Starts True, so a job set up for email sends mail unless the caller turns this off before
    ''' DoExport. Both this and the job's IsEmailReport must be True for mail to go out.
    ''' </summary>
    Private m_EmailOutput As Boolean = True
    Private m_WasExported As Boolean
    Private m_ExportStartTime As DateTime
    Private m_ExportEndTime As DateTime
    ''' <summary>
    ''' Output file name without folder or extension, set by GetDestinationFileName after token
    ''' replacement. ScheduleHistoryFileName, the UseOutputFileName copy and the default FTP name
    ''' all reuse it.
    ''' </summary>
    Private m_ReportHistoryName As String = ""
    Private m_ScheduledJob As Global.FenreNix.ScheduleJob
    Private m_IsAlertReport As Boolean
    ''' <summary>
    ''' Holds the selection value and operator for an alert run. Only the two-argument constructor
    ''' sets it, and GetSelectionCriteria, alert file naming and alert email all read it.
    ''' </summary>
    Private _AlertDetail As Global.FenreNix.AlertDetail
    Private m_AlertReportRecordsFound As Boolean
    Private m_DestinationFileName As String
    Private m_ExportType As Integer
    Private m_IsUnManagedReport As Boolean
    ''' <summary>
    ''' Target path for the extra copy of the output. A Nothing value from the job becomes an empty
    ''' string so the Trim checks in DoExport work, and DoExport rewrites it with date tokens or the
    ''' history name before copying.
    ''' </summary>
    Private m_UnmanagedOutputFileName As String = ""
    Private m_FTPHostname As String = ""
    Private m_FTPUsername As String = ""
    Private m_FTPPassword As String = ""
    Private m_FTPRemoteFolder As String = ""
    Private m_FTPFileName As String = ""
    Private m_FTPPort As Integer
    Private m_FTPTransferType As String = ""
    ''' <summary>
    ''' Extension without the dot, set together with the destination path in GetDestinationFileName.
    ''' </summary>
    Private m_FileType As String
    Private m_PrinterName As String = ""
    Private m_IsEmailReport As Boolean
    Private m_SendMailTo As String = ""
    Private m_SaveEmptyAlert As Boolean
    Private m_OutputTypeId As Integer
    ''' <summary>
    ''' Last [ParameterN] token replaced in the file name, and the text it became; the value is
    ''' written to the trace log after the name is built.
    ''' </summary>
    Private _parameterTokenName As String = ""
    Private _parameterTokenValue As String = ""

    ' Copy of Report Doc Variables
    Public Property HistoryID As String
    Public Property FolderID As Integer
    Public Property Folder As String
    ''' <summary>
    ''' Set by the caller for each-user-in-role runs; row level security and EmailReport use it as
    ''' the user ID.
    ''' </summary>
    Public Property UserIDFromRole As Integer

    ''' <summary>
    ''' Shared by every instance in the process. Each constructor clears it and LogExceptions
    ''' appends to it, so the text reflects the instance constructed most recently and any errors
    ''' logged since then.
    ''' </summary>
    Private Shared _exportErrorMsg As String = ""

    'Report Document Export Setting Variables
    Public Property EmailOutput() As Boolean
        Get
            Return Me.m_EmailOutput
        End Get
        Set(ByVal Value As Boolean)
            Me.m_EmailOutput = Value
        End Set
    End Property

	Public Property RoleID As Integer
    Public ReadOnly Property WasExported() As Boolean
        Get
            ' True after a successful export, and also when the save-output check chose to skip
            ' output. False after load, record reading or export failures.
            Return Me.m_WasExported
        End Get
    End Property

    Public Property Report As String

    Public Property DocumentID As Integer

    Public ReadOnly Property ScheduleHistoryFileName() As String
        Get
            ' Joins history name and extension: history name 'Sales_Q1' with type 'pdf' gives
            ' 'Sales_Q1.pdf'. Before DoExport builds the name, both parts are empty and the result
            ' is just '.'.
            Return (Me.m_ReportHistoryName & "." & Me.m_FileType)
        End Get
    End Property

    Public ReadOnly Property FileType() As String
        Get
            Return Me.m_FileType
        End Get
    End Property

    Public ReadOnly Property ExportStartTime() As DateTime
        Get
            Return Me.m_ExportStartTime
        End Get
    End Property

    Public ReadOnly Property ExportEndTime() As DateTime
        Get
            Return Me.m_ExportEndTime
        End Get
    End Property

    Public ReadOnly Property ExportExecutionTime() As String
        Get
            ' TimeSpan text in the form hh:mm:ss with fractional seconds, for example
            ' 00:00:12.5000000 for a run of twelve and a half seconds. The end time is set in
            ' DoExport's Finally block, so it is filled even when the export fails.
            Return Me.ExportEndTime.Subtract(Me.ExportStartTime).ToString
        End Get
    End Property

    Public Property SendMailTo() As String
        Get
            Return Me.m_SendMailTo
        End Get
        Set(ByVal Value As String)
            Me.m_SendMailTo = Value
        End Set
    End Property

    Public ReadOnly Property ScheduleJobMessage() As String
        Get
            Return CrystalReportExport._exportErrorMsg
        End Get
    End Property

    Public ReadOnly Property DestinationFileName As String
        Get
            ' Full local path under BasePath\Data\ScheduledOutput, empty until DoExport builds it;
            ' the email, copy, FTP and print steps all read this file.
            Return m_DestinationFileName
        End Get
    End Property

    Public Property MailFrom As String
    Public Property MailSubject As String
    Public Property MailBody As String

    Public ReadOnly Property AlertReportRecordsFound() As Boolean
        Get
            ' Only meaningful for alert jobs after DoExport: True when the report, with the alert
            ' criteria applied, read at least one record.
            Return Me.m_AlertReportRecordsFound
        End Get
    End Property

    ''' <summary>
    ''' When True, DoExport takes parameter values from ExternalParams1Value to ExternalParams3Value
    ''' by position instead of the job's stored parameters. Recipients then come from
    ''' ExternalParamsEmail and ExternalParamsStaticEmail instead of the EmailSQL lookup.
    ''' </summary>
    Public Property IsExternalParamsEnabled As Boolean = False
    Public Property ExternalParams1Name As String = ""
    Public Property ExternalParams1Value As String = ""
    Public Property ExternalParams2Name As String = ""
    Public Property ExternalParams2Value As String = ""
    Public Property ExternalParams3Name As String = ""
    Public Property ExternalParams3Value As String = ""
    Public Property ExternalParamsEmail As String = ""
    Public Property ExternalParamsStaticEmail As String = ""
    ''' <summary>
    ''' Set by DoExport to the result of the SaveOutputEnabled check; False means the job chose not
    ''' to keep output for this run, and no file was exported.
    ''' </summary>
    Public Property SaveOutput As Boolean

    ''' <summary>
    ''' Copies everything the run needs from the job, so DoExport works from fields; the export type
    ''' is resolved here from OutputTypeID. Alert jobs need the two-argument constructor, because
    ''' GetSelectionCriteria and the alert email read the AlertDetail that this one leaves as
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal ScheduleJob As Global.FenreNix.ScheduleJob)
        Me.Folder = ScheduleJob.Report.Folder.FolderName
        Me.FolderID = ScheduleJob.Report.FolderID
        Me.Report = ScheduleJob.Report.FileName
        Me.DocumentID = ScheduleJob.Report.ID
        Me.RoleID = ScheduleJob.RoleID

        Me.m_OutputTypeId = ScheduleJob.OutputTypeID
        Me.SetExportType()

        Me.m_JobId = ScheduleJob.ID
        Me.m_IsEmailReport = ScheduleJob.IsEmailReport
        Me.m_SendMailTo = ScheduleJob.SendMailTo
        Me.MailFrom = ScheduleJob.MailFrom
        Me.MailSubject = ScheduleJob.MailSubject
        Me.MailBody = ScheduleJob.MailBody
        Me.m_IsAlertReport = ScheduleJob.IsAlertReport
        Me.m_SaveEmptyAlert = ScheduleJob.SaveEmptyAlert

        Me.m_IsUnManagedReport = ScheduleJob.IsUnmanagedReport
        If Not ScheduleJob.OutputFileName Is Nothing Then
            Me.m_UnmanagedOutputFileName = ScheduleJob.OutputFileName
        Else
            Me.m_UnmanagedOutputFileName = ""
        End If

        Me.m_FTPHostname = ScheduleJob.FTPHostName
        Me.m_FTPUsername = ScheduleJob.FTPUserName
        Me.m_FTPPassword = ScheduleJob.FTPPassword
        Me.m_FTPRemoteFolder = ScheduleJob.FTPRemoteFolder
        Me.m_FTPFileName = ScheduleJob.FTPFileName
        Me.m_FTPPort = ScheduleJob.FTPPort
        Me.m_FTPTransferType = ScheduleJob.FTPTransferType

        Me.m_PrinterName = ScheduleJob.PrinterName

        ' Clears the shared error text, which also clears it for any other instance whose message
        ' has not yet been read.
        CrystalReportExport._exportErrorMsg = ""
        Me.m_ScheduledJob = ScheduleJob
    End Sub

    ''' <summary>
    ''' Same steps as the single-argument constructor, but also stores the AlertDetail used for
    ''' alert criteria, alert file names and alert emails.
    ''' </summary>
    Public Sub New(ByVal ScheduleJob As Global.FenreNix.ScheduleJob, ByVal AlertDetail As Global.FenreNix.AlertDetail)
        Me.Folder = ScheduleJob.Report.Folder.FolderName
        Me.FolderID = ScheduleJob.Report.FolderID
        Me.Report = ScheduleJob.Report.FileName
        Me.DocumentID = ScheduleJob.Report.ID
        Me.RoleID = ScheduleJob.RoleID

        Me.m_OutputTypeId = ScheduleJob.OutputTypeID
        Me.SetExportType()

        Me.m_JobId = ScheduleJob.ID
        Me.m_IsEmailReport = ScheduleJob.IsEmailReport
        Me.m_SendMailTo = ScheduleJob.SendMailTo
        Me.MailFrom = ScheduleJob.MailFrom
        Me.MailSubject = ScheduleJob.MailSubject
        Me.MailBody = ScheduleJob.MailBody
        Me.m_IsAlertReport = ScheduleJob.IsAlertReport
        Me._AlertDetail = AlertDetail
        Me.m_SaveEmptyAlert = ScheduleJob.SaveEmptyAlert

        Me.m_IsUnManagedReport = ScheduleJob.IsUnmanagedReport
        If Not ScheduleJob.OutputFileName Is Nothing Then
            Me.m_UnmanagedOutputFileName = ScheduleJob.OutputFileName
        Else
            Me.m_UnmanagedOutputFileName = ""
        End If

        Me.m_FTPHostname = ScheduleJob.FTPHostName
        Me.m_FTPUsername = ScheduleJob.FTPUserName
        Me.m_FTPPassword = ScheduleJob.FTPPassword
        Me.m_FTPRemoteFolder = ScheduleJob.FTPRemoteFolder
        Me.m_FTPFileName = ScheduleJob.FTPFileName
        Me.m_FTPPort = ScheduleJob.FTPPort
        Me.m_FTPTransferType = ScheduleJob.FTPTransferType

        Me.m_PrinterName = ScheduleJob.PrinterName

        CrystalReportExport._exportErrorMsg = ""
        Me.m_ScheduledJob = ScheduleJob
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order because later ones depend on earlier ones. Parameters must be
    ''' applied before GetDestinationFileName reads their current values for [ParameterN] tokens,
    ''' and the destination name and file type must exist before email, copy, FTP and print use
    ''' them. The local errorOccurred flag blocks the export once loading, record reading or the
    ''' save-output check fails. Errors in later delivery steps are logged and appended to
    ''' ScheduleJobMessage but leave WasExported as it was.
    ''' </summary>
    Public Sub DoExport()
        ' Taken before any work, so ExportExecutionTime includes loading as well as delivery.
        Me.m_ExportStartTime = DateTime.Now

        Dim errorOccurred As Boolean = False
        Dim ReportDocument As ReportDocument = Nothing

        Try
            ' Example: BasePath 'D:\RS', a folder path of 'Finance\Monthly' for FolderID, and
            ' report 'Sales.rpt' give 'D:\RS\ReportFolders\Finance\Monthly\Sales.rpt'.
            Dim ReportPath As String = String.Format("{0}\ReportFolders\{1}\{2}", ConfigurationManager.AppSettings("BasePath"),
                                                     GetFullFolderPath(Me.FolderID),
                                                     Me.Report)

            ' Each trace block opens its own RSLog and closes it right after writing; nothing is
            ' written when tracing is off.
            If IsTraceLogOn() Then
                Dim tr As RSLog
                tr = New RSLog
                tr.WriteComment("Starting Report Export")
                tr.WriteComment("JobID: " & Me.m_JobId.ToString)
                tr.WriteComment("Folder: " & Me.Folder)
                tr.WriteComment("Report: " & Me.Report)
                tr.WriteComment("RoleID: " & CStr(Me.RoleID))
                tr.WriteComment("ReportPath: " & ReportPath)
                tr.WriteComment("Open the Crystal File")
                tr.Close()
            End If

            Try
                ReportDocument = New ReportDocument
                ' OpenReportByTempCopy makes the engine work on a temporary copy, leaving the file
                ' under ReportFolders as it is. Refresh follows so data saved inside the report is
                ' not reused.
                ReportDocument.Load(ReportPath, OpenReportMethod.OpenReportByTempCopy)
                ReportDocument.Refresh()
            Catch ex As Exception
                ' A load failure is logged to both the schedule log and the trace log.
                ' errorOccurred then skips every later step, so WasExported stays False.
                Global.FenreNix.ScheduleLog.InsertScheduleLog(Me.m_JobId, Me.m_ScheduledJob.HistoryID, "Error", "Could not open Crystal Report File for job " & Me.m_ScheduledJob.JobDescription & " (Job ID " & CStr(Me.m_JobId) & ")")
                LogExceptions(ex, "Could not open Crystal Report File for job " & Me.m_ScheduledJob.JobDescription & " (Job ID " & CStr(Me.m_JobId) & ")")
                errorOccurred = True
            End Try

            If Not errorOccurred Then
                Dim oCrystalReportLogin As New CrystalReportLogin
                ' Database logins are applied to the main report tables and then to each
                ' subreport, both keyed by DocumentID, before the selection formula or parameters
                ' are touched.
                oCrystalReportLogin.DoDBLogIn(ReportDocument.Database.Tables, Me.DocumentID)
                oCrystalReportLogin.SetDBLoginForSubReports(ReportDocument, Me.DocumentID)

                'check for selection criteria
                Dim AlertReportCriteria As String
                Dim CombinedSelectionCriteria As String
                ' Holds the formula as the report was saved. After the alert block it holds the
                ' combined formula, so row level security starts from the alert filter rather than
                ' from the saved one.
                Dim ExistingSelectionCriteria As String = ReportDocument.RecordSelectionFormula

                ' Check if the report is an Alert Report
                ' And set the criteria for the alert
                If m_IsAlertReport Then
                    AlertReportCriteria = Me.GetSelectionCriteria(ReportDocument.Database.Tables)
                    CombinedSelectionCriteria = String.Empty

                    If (ExistingSelectionCriteria.Trim.Length > 0) Then
                        ' The saved formula is wrapped in parentheses so its own ORs cannot
                        ' swallow the alert test. Example: '{Orders.Amount} > 100 or
                        ' {Orders.Rush}' with alert '{Orders.Region} = 'West'' gives
                        ' '({Orders.Amount} > 100 or {Orders.Rush}) AND {Orders.Region} = 'West''.
                        ' A blank saved formula uses the alert criteria alone.
                        CombinedSelectionCriteria = String.Format("({0}) AND {1}", ExistingSelectionCriteria, AlertReportCriteria)
                    Else
                        CombinedSelectionCriteria = AlertReportCriteria
                    End If

                    If IsTraceLogOn() Then
                        Dim tr As RSLog
                        tr = New RSLog
                        tr.WriteComment("Add selection criteria for alert report.")
                        tr.WriteComment("Alert: ExistingSelectionCriteria - " & ExistingSelectionCriteria)
                        tr.WriteComment("Alert: AlertReportCriteria - " & AlertReportCriteria)
                        tr.WriteComment("Alert: CombinedSelectionCriteria - " & CombinedSelectionCriteria)
                        tr.Close()
                    End If

                    ReportDocument.RecordSelectionFormula = CombinedSelectionCriteria
                    ExistingSelectionCriteria = CombinedSelectionCriteria

                    If IsTraceLogOn() Then
                        Dim tr As RSLog
                        tr = New RSLog
                        tr.WriteComment("Alert: CombinedSelectionCriteria - " & ReportDocument.RecordSelectionFormula)
                        tr.Close()
                    End If
                End If

                'Check for row level security
                Dim UseRowSecurity As Boolean = True
                ' Row level security defaults to on. The value comes from the ReportConstants
                ' table and the last row read wins, so an empty table leaves it on.
                Dim drSecurity As IDataReader = GeneralSQL.GetDataReader("SELECT UseRowSecurity FROM ReportConstants")

                While drSecurity.Read()
                    UseRowSecurity = CBool(drSecurity("UseRowSecurity"))
                End While
                drSecurity.Close()

                If UseRowSecurity Then
                    ' NOTE: Row level security uses the folder name not the folder ID.
                    If Me.m_ScheduledJob.UseEachUserInRole Then
                        Dim oUserRS As New ReportRowSecurity(ReportDocument.Database.Tables, Me.Folder, Me.UserIDFromRole, ExistingSelectionCriteria)
                        If oUserRS.RecordsFound Then
                            If IsTraceLogOn() Then
                                Dim tr As RSLog
                                tr = New RSLog
                                tr.WriteComment("Row Level Security: Current Formula - " & ExistingSelectionCriteria)
                                tr.Close()
                            End If
                            ReportDocument.RecordSelectionFormula = oUserRS.GetRowSecurity()

                            If IsTraceLogOn() Then
                                Dim tr As RSLog
                                tr = New RSLog
                                tr.WriteComment("Row Level Security: CombinedSelectionCriteria - " & ReportDocument.RecordSelectionFormula)
                                tr.Close()
                            End If
                        End If
                    Else
                        Dim oUserRS As New ReportRowSecurity(ReportDocument.Database.Tables, Me.Folder, Me.RoleID.ToString, ExistingSelectionCriteria)
                        If oUserRS.RecordsFound Then
                            If IsTraceLogOn() Then
                                Dim tr As RSLog
                                tr = New RSLog
                                tr.WriteComment("Row Level Security: Current Formula - " & ExistingSelectionCriteria)
                                tr.Close()
                            End If
                            ReportDocument.RecordSelectionFormula = oUserRS.GetRowSecurity()

                            If IsTraceLogOn() Then
                                Dim tr As RSLog
                                tr = New RSLog
                                tr.WriteComment("Row Level Security: CombinedSelectionCriteria - " & ReportDocument.RecordSelectionFormula)
                                tr.Close()
                            End If
                        End If
                    End If
                End If

                If IsTraceLogOn() Then
                    Dim tr As RSLog
                    tr = New RSLog
                    tr.WriteComment("Start Set parameter values")
                    tr.Close()
                End If

                ' External mode assigns values by parameter position; the normal mode looks each
                ' parameter up by name among the job's stored parameters.
                If IsExternalParamsEnabled Then
                    Me.SetExternalParameterValues(ReportDocument)
                Else
                    Me.SetParameterValues(ReportDocument)
                End If

                If IsTraceLogOn() Then
                    Dim tr As RSLog
                    tr = New RSLog
                    tr.WriteComment("End Set parameter values")
                    tr.Close()
                End If

                Dim bSaveOutput As Boolean = True
                ' SaveOutputEnabled is optional: a blank value leaves the check off and output is
                ' always saved. A value CBool cannot convert throws into the outer Catch, which
                ' ends the run.
                Dim strSaveOutputEnabled As String = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(m_JobId, "SaveOutputEnabled")
                Dim SaveOutputEnabled As Boolean = False

                If strSaveOutputEnabled.Trim.Length > 0 Then
                    SaveOutputEnabled = CBool(strSaveOutputEnabled)
                End If

                If SaveOutputEnabled = True Then ' This option is valid only for Newly Revised Scheduled Reports, which does not save any output. It extracts the Output Option from the ScheduleOption Table by the jobId. 
                    Try
                        ReportDocument.ReadRecords() ' This method has returned an error: "Invalid Format" while trying to load and read a report in CR XI
                        Dim strSaveOutputValue As String = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(m_JobId, "SaveOutputValue")
                        If strSaveOutputValue.Trim.Length > 0 Then
                            ' With 'empty', a report that reads no records is exported and one
                            ' with records is not; 'datafound' is the reverse. In the skip case
                            ' WasExported is still reported True, so callers see a completed run
                            ' without a file. Any other text leaves bSaveOutput True.
                            Select Case strSaveOutputValue
                                Case "empty"
                                    If Not ReportDocument.HasRecords Then
                                        bSaveOutput = True
                                    Else
                                        bSaveOutput = False
                                        Me.m_WasExported = True
                                    End If
                                Case "datafound"
                                    If ReportDocument.HasRecords Then
                                        bSaveOutput = True
                                    Else
                                        bSaveOutput = False
                                        Me.m_WasExported = True
                                    End If
                            End Select
                        End If
                    Catch ex As Exception
                        LogExceptions(ex, "Could not determine if the report has records for job " & Me.m_ScheduledJob.JobDescription & " (ID " & CStr(Me.m_JobId) & ")")
                        Me.m_WasExported = False
                        ' A failure here also stops the export step, because the export is gated
                        ' on errorOccurred.
                        errorOccurred = True
                    End Try
                End If

                Me.SaveOutput = bSaveOutput

                If IsTraceLogOn() Then
                    Dim tr As RSLog
                    tr = New RSLog
                    tr.WriteComment("Report has Records: " & ReportDocument.HasRecords.ToString)
                    tr.WriteComment("Save Output: " & bSaveOutput.ToString)
                    tr.Close()
                End If

                ' For alert jobs, ReadRecords runs against the alert-filtered formula. The
                ' resulting flag later decides whether the alert email is sent or the empty output
                ' is treated as no data.
                If m_IsAlertReport Then
                    Try
                        ReportDocument.ReadRecords()
                        If IsTraceLogOn() Then
                            Dim tr As RSLog
                            tr = New RSLog
                            tr.WriteComment("Does Alert Report have records: " & ReportDocument.HasRecords.ToString)
                            tr.Close()
                        End If
                        If ReportDocument.HasRecords Then
                            Me.m_AlertReportRecordsFound = True
                        Else
                            Me.m_AlertReportRecordsFound = False
                        End If
                    Catch ex As Exception
                        LogExceptions(ex, "Could not determine if the Alert Report had records for job " & Me.m_ScheduledJob.JobDescription & " (ID " & CStr(Me.m_JobId) & ")")
                        Me.m_WasExported = False
                        errorOccurred = True
                    End Try
                End If

                ' Everything below needs both a clean run so far and a decision to save output.
                ' When output is skipped, no file name is built and DestinationFileName stays
                ' empty.
                If Not errorOccurred AndAlso (bSaveOutput <> False) Then
                    ' Must run after the parameters are set, because [ParameterN] tokens are
                    ' filled from the report's current parameter values. It also fills
                    ' m_ReportHistoryName and m_FileType, which the delivery steps use.
                    Me.m_DestinationFileName = Me.GetDestinationFileName(ReportDocument)

                    If IsTraceLogOn() Then
                        Dim tr As RSLog
                        tr = New RSLog
                        tr.WriteComment("File Export Path and Name: " & Me.m_DestinationFileName)
                        tr.WriteComment("Parameter Token: " & Me._parameterTokenValue)
                        tr.Close()
                    End If

                    Try
                        ' The format comes from m_ExportType, the same value
                        ' GetDestinationFileName used to pick the extension. PDF, CSV and both
                        ' Excel data types switch to the option-driven exporters only when the job
                        ' option is exactly 'True'. Word output uses the Word for Windows format
                        ' while its file gets an .rtf extension.
                        Select Case Me.m_ExportType
                            Case ExportType.CrystalReport
                                ReportDocument.ExportToDisk(ExportFormatType.CrystalReport, Me.m_DestinationFileName)
                            Case ExportType.PDF
                                If Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(Me.m_JobId, "PDF_UseExportOptions") = "True" Then
                                    PDFExport(Me.m_DestinationFileName, ReportDocument)
                                Else
                                    ReportDocument.ExportToDisk(ExportFormatType.PortableDocFormat, Me.m_DestinationFileName)
                                End If
                            Case ExportType.Excel
                                ReportDocument.ExportToDisk(ExportFormatType.Excel, Me.m_DestinationFileName)
                            Case ExportType.CSV
                                If Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(Me.m_JobId, "CSV_UseExportOptions") = "True" Then
                                    Me.CSVExport(Me.m_DestinationFileName, ReportDocument)
                                Else
                                    ReportDocument.ExportToDisk(ExportFormatType.CharacterSeparatedValues, Me.m_DestinationFileName)
                                End If
                            Case ExportType.Text
                                ReportDocument.ExportToDisk(ExportFormatType.Text, Me.m_DestinationFileName)
                            Case ExportType.TabSeparated
                                ReportDocument.ExportToDisk(ExportFormatType.TabSeperatedText, Me.m_DestinationFileName)
                            Case ExportType.Word
                                ReportDocument.ExportToDisk(ExportFormatType.WordForWindows, Me.m_DestinationFileName)
                            Case ExportType.ExcelData ' .xlsx
                                If Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(Me.m_JobId, "Excel_UseExportOptions") = "True" Then
                                    Me.ExcelDataExport(Me.m_DestinationFileName, ReportDocument)
                                Else
                                    ReportDocument.ExportToDisk(ExportFormatType.ExcelWorkbook, Me.m_DestinationFileName)
                                End If
                            ' Both Excel data types share the Excel_UseExportOptions switch.
                            ' ExcelDataExport then picks the record format or the workbook format
                            ' from m_ExportType.
                            Case ExportType.ExcelDataXLS
                                If Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(Me.m_JobId, "Excel_UseExportOptions") = "True" Then
                                    Me.ExcelDataExport(Me.m_DestinationFileName, ReportDocument)
                                Else
                                    ReportDocument.ExportToDisk(ExportFormatType.ExcelRecord, Me.m_DestinationFileName)
                                End If
                            Case ExportType.RichText ' .rtf
                                ReportDocument.ExportToDisk(ExportFormatType.RichText, Me.m_DestinationFileName)
                            Case ExportType.EditableRTF
                                ReportDocument.ExportToDisk(ExportFormatType.EditableRTF, Me.m_DestinationFileName)
                            Case ExportType.XML
                                ReportDocument.ExportToDisk(ExportFormatType.Xml, Me.m_DestinationFileName)
                        End Select
                        Me.m_WasExported = True
                    Catch ex As Exception
                        ' The destination path is written to the trace log even when tracing is
                        ' off, so a failed export always leaves the path it tried.
                        Dim tr As RSLog
                        tr = New RSLog
                        tr.WriteComment("File Export Path and Name: " & Me.m_DestinationFileName)
                        tr.Close()
                        Global.FenreNix.ScheduleLog.InsertScheduleLog(Me.m_JobId, Me.m_ScheduledJob.HistoryID, "Error", "Error exporting the report for job " & Me.m_ScheduledJob.JobDescription & " (ID " & CStr(Me.m_JobId) & ")")
                        LogExceptions(ex, "Error exporting the report for job " & Me.m_ScheduledJob.JobDescription & " (ID " & CStr(Me.m_JobId) & ")")
                        Me.m_WasExported = False
                        errorOccurred = True
                    End Try

                    If IsTraceLogOn() Then
                        Dim tr As RSLog
                        tr = New RSLog
                        tr.WriteEntry("CrystalReportExport.DoExport()", "Was Exported", Me.m_WasExported.ToString)
                        tr.WriteEntry("CrystalReportExport.DoExport()", "Is Unmanaged Report", Me.m_IsUnManagedReport.ToString)
                        tr.WriteEntry("CrystalReportExport.DoExport()", "Output File Name", Me.m_DestinationFileName)
                        tr.Close()
                    End If

                    'If the report was exported and it is to be emailed then email it
                    If (Me.m_WasExported = True) AndAlso Me.m_IsEmailReport AndAlso Me.EmailOutput Then

                        If IsTraceLogOn() Then
                            Dim tr As RSLog
                            tr = New RSLog
                            tr.WriteComment("Begin Email ")
                            tr.WriteEntry("CrystalReportExport.DoExport()", "Output File Name", Me.m_DestinationFileName)
                            tr.WriteEntry("CrystalReportExport.DoExport()", "Each User In Role", Me.m_ScheduledJob.UseEachUserInRole.ToString)
                            tr.Close()
                        End If

                        ' Alert jobs with records send mail carrying the alert selection value.
                        ' Without records no mail goes out; the recipient text is replaced by a
                        ' status message that SendMailTo then returns, and the exported file is
                        ' deleted unless SaveEmptyAlert is set.
                        If m_IsAlertReport Then
                            If m_AlertReportRecordsFound Then
                                EmailReport(Me.m_ScheduledJob, Me.m_DestinationFileName, Me.UserIDFromRole, ReportDocument, Me._AlertDetail.SelectionValue)
                            Else
                                m_SendMailTo = "Alert Report - No Data Selected"

                                If m_SaveEmptyAlert = False Then
                                    Dim fInfo As System.IO.FileInfo = New System.IO.FileInfo(Me.m_DestinationFileName)
                                    If fInfo.Exists Then
                                        fInfo.Delete()
                                    End If
                                End If
                            End If
                        Else

                            ' A non-empty ExternalParamsEmail replaces the job's list, then a
                            ' non-empty ExternalParamsStaticEmail is appended after a semicolon,
                            ' or used alone if the list is blank. Example: email 'A' and static
                            ' 'B' give 'A;B'. Both steps are skipped when the job's SendMailTo is
                            ' Nothing. The job object is updated as well as the field, because
                            ' EmailReport is passed the job.
                            If IsExternalParamsEnabled Then

                                If (Me.ExternalParamsEmail.Trim.Length > 0) AndAlso (Not Me.m_ScheduledJob.SendMailTo Is Nothing) Then
                                    Me.m_ScheduledJob.SendMailTo = Me.ExternalParamsEmail
                                    Me.m_SendMailTo = Me.ExternalParamsEmail
                                End If

                                If (Me.ExternalParamsStaticEmail.Trim.Length > 0) AndAlso (Not Me.m_ScheduledJob.SendMailTo Is Nothing) Then
                                    If Me.m_ScheduledJob.SendMailTo.Trim.Length > 0 Then
                                        Me.m_ScheduledJob.SendMailTo = Me.m_ScheduledJob.SendMailTo & ";" & Me.ExternalParamsStaticEmail
                                    Else
                                        Me.m_ScheduledJob.SendMailTo = Me.ExternalParamsStaticEmail
                                    End If
                                    Me.m_SendMailTo = Me.m_ScheduledJob.SendMailTo
                                End If
                            Else
                                ' Without external parameters, recipients from the job's optional
                                ' EmailSQL query are added to the list before sending.
                                GetExternalEmail(m_JobId)
                            End If

                            EmailReport(Me.m_ScheduledJob, Me.m_DestinationFileName, Me.UserIDFromRole, ReportDocument, "")
                        End If
                    End If

                    'If the report was exported and if unmanaged output them copy the file to that folder
                    If Me.m_WasExported AndAlso Me.m_IsUnManagedReport AndAlso Me.m_UnmanagedOutputFileName.Trim.Length > 0 Then
                        ' With UseOutputFileName set to 'yes', only the folder of the configured
                        ' path is kept, and the history name and extension replace the file name.
                        ' Example: 'D:\Exports\old.pdf' with history name 'Sales_Q1' and type pdf
                        ' becomes 'D:\Exports\Sales_Q1.pdf'. A path with no backslash gives
                        ' LastSlash 0 and an empty folder, so the copy uses the bare file name.
                        If Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(Me.m_JobId, "UseOutputFileName") = "yes" Then
                            Dim LastSlash As Integer = Me.m_UnmanagedOutputFileName.LastIndexOf("\") + 1
                            Dim OutputPath As String = Me.m_UnmanagedOutputFileName.Substring(0, LastSlash)

                            Me.m_UnmanagedOutputFileName = OutputPath & String.Format("{0}.{1}", Me.m_ReportHistoryName, Me.m_FileType)
                        Else
                            'Check for a date token
                            If Me.m_UnmanagedOutputFileName.Contains("[DATE:") Then
                                ' [DATE:format] takes the text between the colon and the next ']'
                                ' as a .NET date format, formats the current time, and turns
                                ' slashes into '-' and colons into spaces. Example:
                                ' 'Out_[DATE:yyyyMMdd].csv' splits into 'Out_', format 'yyyyMMdd'
                                ' and '.csv'. Only the first such token is replaced, and this
                                ' check is case-sensitive, unlike the one in
                                ' GetDestinationFileName.
                                Dim InputString As String = Me.m_UnmanagedOutputFileName
                                Dim FirstPart As String
                                Dim firstTokenLocation As Integer = InputString.IndexOf("[DATE:")
                                Dim SecondPart As String
                                Dim ThirdPart As String
                                Dim Format As String
                                Dim FormattedDate As String
                                Dim FormatEndIndex As Integer

                                FirstPart = InputString.Substring(0, firstTokenLocation)

                                ' 6 is the length of '[DATE:', so SecondPart starts at the format
                                ' text.
                                SecondPart = InputString.Substring(firstTokenLocation + 6)
                                FormatEndIndex = SecondPart.IndexOf("]")
                                Format = SecondPart.Substring(0, FormatEndIndex)

                                FormattedDate = Date.Now.ToString(Format)
                                FormattedDate = FormattedDate.Replace("\", "-")
                                FormattedDate = FormattedDate.Replace("/", "-")
                                FormattedDate = FormattedDate.Replace(":", " ")

                                ThirdPart = SecondPart.Substring(FormatEndIndex + 1)

                                InputString = FirstPart & FormattedDate & ThirdPart
                                Me.m_UnmanagedOutputFileName = InputString
                            ElseIf Me.m_UnmanagedOutputFileName.Contains("[DATE]") Then
                                Dim nowDate As String = Now.ToShortDateString
                                nowDate = nowDate.Replace("\", "-")
                                nowDate = nowDate.Replace("/", "-")
                                Me.m_UnmanagedOutputFileName = Me.m_UnmanagedOutputFileName.Replace("[DATE]", nowDate)
                            End If

                        End If

                        If IsTraceLogOn() Then
                            Dim tr As RSLog
                            tr = New RSLog
                            tr.WriteComment("Begin Unmanaged Output ")
                            tr.WriteEntry("CrystalReportExport.DoExport()", "Unmanaged Output File Name", Me.m_UnmanagedOutputFileName)
                            tr.Close()
                        End If

                        Try
                            ' The overwrite flag lets a rerun replace an earlier copy with the
                            ' same name. A failed copy is logged and does not stop FTP or
                            ' printing.
                            IO.File.Copy(Me.m_DestinationFileName, Me.m_UnmanagedOutputFileName, True)
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(Me.m_JobId, Me.m_ScheduledJob.HistoryID, "Running", "Copied file to " & Me.m_UnmanagedOutputFileName)
                        Catch ex As Exception
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(Me.m_JobId, Me.m_ScheduledJob.HistoryID, "Error", "Error writing file to output folder")
                            LogExceptions(ex, "Error writing the document to the unmanaged folder (" & Me.m_UnmanagedOutputFileName & ") for job " & Me.m_ScheduledJob.JobDescription & " (ID " & CStr(Me.m_JobId) & ")")
                            errorOccurred = True
                        End Try
                    End If

                    'If the report was exported and the FTP information is provided and the file to the remote server
                    If ((Me.m_WasExported = True) AndAlso (Len(Me.m_FTPHostname) > 0)) Then
                        ' The remote name is the job's FTP file name after token parsing, or else
                        ' the history name plus extension, which is the local file's name without
                        ' its folder.
                        Dim DestFileName As String = ""
                        If Me.m_FTPFileName.Trim.Length > 0 Then
                            DestFileName = ParseTokensForFTPFileName(Me.m_FTPFileName, Me.m_ScheduledJob)
                        Else
                            DestFileName = String.Format("{0}.{1}", Me.m_ReportHistoryName, Me.m_FileType)
                        End If

                        Dim MyFtp As SecureFTPConnection = Nothing
                        Try
                            If Common.IsTraceLogOn Then
                                Dim debugLog As New RSLog
                                debugLog.WriteComment("Before FTP Connect")
                                debugLog.Close()
                            End If

                            Dim FtpLogType As String
                            ' SchedulerFTPLogType picks the library log level. 'off', a blank
                            ' setting and unknown values leave the level unchanged, and it is set
                            ' back to OFF after each attempt. LogLevel and LogFile are static on
                            ' FTPConnection, so they apply to every connection in the process, and
                            ' the log goes to Data\FTPLog.txt under BasePath.
                            FtpLogType = ReadDorvenoConfig("SchedulerFTPLogType", "")
                            If String.IsNullOrEmpty(FtpLogType) Then FtpLogType = "off"

                            Select Case FtpLogType
                                Case "off"
                                Case "fatal"
                                    FTPConnection.LogLevel = LogLevel.Fatal
                                Case "error"
                                    FTPConnection.LogLevel = LogLevel.Error
                                Case "warning"
                                    FTPConnection.LogLevel = LogLevel.Warning
                                Case "information"
                                    FTPConnection.LogLevel = LogLevel.Information
                                Case "debug"
                                    FTPConnection.LogLevel = LogLevel.Debug
                            End Select
                            FTPConnection.LogFile = ConfigurationManager.AppSettings("BasePath") & "\Data\FTPLog.txt"

                            MyFtp = New SecureFTPConnection
                            MyFtp.LicenseOwner = "JaneDoe"
                            MyFtp.LicenseKey = "YOUR-LICENSE-KEY"
                            MyFtp.ServerAddress = Me.m_FTPHostname
                            MyFtp.ServerPort = Me.m_FTPPort
                            MyFtp.UserName = Me.m_FTPUsername
                            MyFtp.Password = Me.m_FTPPassword
                            MyFtp.AutoLogin = True

                            ' Temp set ciphers to all of the options to test with different servers
                            MyFtp.PreferredCipherAlgorithms = CType(255, SSHCipherAlgorithm)

                            ' Set the exchange method to any of the strong encryption methods
                            MyFtp.PreferredKeyExchangeMethods = CType(255, SSHKeyExchangeMethod)

                            Dim strFTPType As String
                            strFTPType = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(Me.m_JobId, "FTPType")
                            ' FTPType 'sftp' selects SFTP; 'standard', blank or any other value
                            ' gives plain FTP.
                            Select Case strFTPType
                                Case "standard"
                                    MyFtp.Protocol = FileTransferProtocol.FTP
                                Case "sftp"
                                    MyFtp.Protocol = FileTransferProtocol.SFTP
                                Case Else
                                    MyFtp.Protocol = FileTransferProtocol.FTP
                            End Select

                            ' Only the exact text 'BINARY' selects binary; any other non-blank
                            ' value selects ASCII, and a blank value defaults to binary.
                            If Me.m_FTPTransferType.Trim.Length > 0 Then
                                If Me.m_FTPTransferType = "BINARY" Then
                                    MyFtp.TransferType = FTPTransferType.BINARY
                                Else
                                    MyFtp.TransferType = FTPTransferType.ASCII
                                End If
                            Else
                                MyFtp.TransferType = FTPTransferType.BINARY
                            End If

                            Dim strFTPConnectMode As String
                            strFTPConnectMode = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(Me.m_JobId, "FTPConnectMode")
                            ' A blank or unrecognised FTPConnectMode leaves the library's default
                            ' connect mode.
                            Select Case strFTPConnectMode
                                Case "active"
                                    MyFtp.ConnectMode = FTPConnectMode.ACTIVE
                                Case "passive"
                                    MyFtp.ConnectMode = FTPConnectMode.PASV
                                Case Else
                            End Select

                            Dim strFTPPassphrase As String
                            ' The passphrase is set only when the job has one, for servers that
                            ' authenticate with a client private key.
                            strFTPPassphrase = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(Me.m_JobId, "FTPPassphrase")
                            If strFTPPassphrase.Trim.Length > 0 Then
                                MyFtp.ClientPrivateKeyPassphrase = strFTPPassphrase
                            End If

                            If Common.IsTraceLogOn Then
                                Dim debugLog As New RSLog
                                debugLog.WriteComment("Ready to Connect")
                                debugLog.Close()
                            End If

                            ' With AutoLogin set above, Connect also logs in with the user name
                            ' and password.
                            MyFtp.Connect()

                            If Common.IsTraceLogOn Then
                                Dim debugLog As New RSLog
                                debugLog.WriteComment("Connected to FTP Server")
                                debugLog.Close()
                            End If

                            ' A single leading '/' is removed before changing directory, and a
                            ' folder of just '/' leads to no directory change, so the upload goes
                            ' to the login directory. The field itself is changed, so it keeps the
                            ' stripped value afterwards.
                            If Me.m_FTPRemoteFolder.Trim.Length > 0 Then
                                If Me.m_FTPRemoteFolder.StartsWith("/") Then
                                    Me.m_FTPRemoteFolder = Me.m_FTPRemoteFolder.Remove(0, 1)

                                    If Me.m_FTPRemoteFolder.Trim.Length > 0 Then
                                        MyFtp.ChangeWorkingDirectory(Me.m_FTPRemoteFolder)
                                    End If
                                Else
                                    MyFtp.ChangeWorkingDirectory(Me.m_FTPRemoteFolder)
                                End If
                            End If

                            ' Uploads the local export under the remote name into the current
                            ' directory; success is logged as 'Running' in the schedule log.
                            MyFtp.UploadFile(Me.m_DestinationFileName, DestFileName)
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(Me.m_JobId, Me.m_ScheduledJob.HistoryID, "Running", "FTP file to " & Me.m_FTPHostname)

                            If Common.IsTraceLogOn Then
                                Dim debugLog As New RSLog
                                debugLog.WriteComment("File Uploaded to FTP Server")
                                debugLog.Close()
                            End If

                            MyFtp.Close()
                            ' The log level is reset after the upload, and also after a
                            ' failure below.
                            FTPConnection.LogLevel = LogLevel.OFF
                        Catch ex As Exception
                            ' Closing is attempted on the error path too, and any error from Close
                            ' is ignored so that the upload failure is the one logged.
                            Try
                                If MyFtp IsNot Nothing Then
                                    MyFtp.Close()
                                End If
                            Catch
                            End Try
                            FTPConnection.LogLevel = LogLevel.OFF
                            ' Was seeing an issue where the report was "Saved for Each User in Role" with ExportType set to "Excel (.xls)"
                            ' The FTP was failing on the first user with the following entry in messages.log:
                            ' "Scheduler: FTP java.io.IOException: java.net.SocketException: Connection reset."
                            ' This was a permission issue with the folder it was trying to copy the .xls to.
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(Me.m_JobId, Me.m_ScheduledJob.HistoryID, "Error", "Error writing file to FTP server")
                            LogExceptions(ex, "Could not FTP the report to the remote location for job " & Me.m_ScheduledJob.JobDescription & " (ID " & CStr(Me.m_JobId) & ")")
                            errorOccurred = True
                        End Try
                    End If

                    'If the report was exported and the Printer information is provided and print the file
                    If ((Me.m_WasExported = True) AndAlso (Len(Me.m_PrinterName) > 0)) Then
                        ' PrintMethod defaults to the Crystal Reports engine; any other value
                        ' prints the exported file through the Adobe Reader command line at
                        ' AdobeLocation.
                        Dim PrintMethod As String = ReadDorvenoConfig("PrintMethod", "CrystalReportsEngine")

                        If IsTraceLogOn() Then
                            Dim tr As RSLog
                            tr = New RSLog
                            tr.WriteComment("Printing to - " & Me.m_PrinterName)
                            tr.WriteComment("Printing Method - " & PrintMethod)
                            tr.Close()
                        End If

                        If PrintMethod = "CrystalReportsEngine" Then
                            Try
                                If IsTraceLogOn() Then
                                    Dim tr As RSLog
                                    tr = New RSLog
                                    tr.WriteComment("Reports Printer Before - " & ReportDocument.PrintOptions.PrinterName)
                                    tr.Close()
                                End If

                                ReportDocument.PrintOptions.PrinterName = Me.m_PrinterName
                            Catch ex As Exception
                                ' A failure to set the printer name is logged but does not set
                                ' errorOccurred, and printing still goes ahead on whatever printer
                                ' the report already names.
                                Global.FenreNix.ScheduleLog.InsertScheduleLog(Me.m_JobId, Me.m_ScheduledJob.HistoryID, "Error", "Error setting the printer name in the report")
                                LogExceptions(ex, "Tried to assign the printer name in the report to the selected printer for job " & Me.m_ScheduledJob.JobDescription & " (ID " & CStr(Me.m_JobId) & ")")
                            End Try
                            Try
                                If IsTraceLogOn() Then
                                    Dim tr As RSLog
                                    tr = New RSLog
                                    tr.WriteComment("Reports Printer After - " & ReportDocument.PrintOptions.PrinterName)
                                    tr.Close()
                                End If

                                ' One copy, collated, with start and end page 0, which the engine
                                ' takes as the whole report.
                                ReportDocument.PrintToPrinter(1, True, 0, 0)

                                If IsTraceLogOn() Then
                                    Dim tr As RSLog
                                    tr = New RSLog
                                    tr.WriteComment("After PrintToPrint Call")
                                    tr.Close()
                                End If
                            Catch ex As Exception
                                Global.FenreNix.ScheduleLog.InsertScheduleLog(Me.m_JobId, Me.m_ScheduledJob.HistoryID, "Error", "Error printing to the defined printer")
                                LogExceptions(ex, "Could not print the report to the defined printer using the Crystal Reports Engine for job " & Me.m_ScheduledJob.JobDescription & " (ID " & CStr(Me.m_JobId) & ")")
                                errorOccurred = True
                            End Try
                        Else
                            Try
                                Dim startInfo As New System.Diagnostics.ProcessStartInfo()
                                ' A missing Adobe Reader is only noted in the trace log here;
                                ' Process.Start is still attempted, and any failure is caught
                                ' below.
                                Dim adobePath As String = ReadDorvenoConfig("AdobeLocation", "")
                                If Not My.Computer.FileSystem.FileExists(adobePath) Then
                                    Dim debugLog As New RSLog
                                    debugLog.WriteComment("The Adobe Reader was NOT found.  Location: (" & adobePath & ")")
                                    debugLog.Close()
                                End If
                                ' /h starts the reader hidden and /t prints the file to the named
                                ' printer; both values are quoted so spaces in them survive.
                                Dim arguments As String = "/h /t """ & Me.m_DestinationFileName & """ """ & Me.m_PrinterName & """"
                                startInfo.FileName = adobePath
                                startInfo.Arguments = arguments
                                startInfo.WindowStyle = ProcessWindowStyle.Hidden
                                startInfo.CreateNoWindow = True
                                startInfo.UseShellExecute = True
                                System.Diagnostics.Process.Start(startInfo)
                            Catch ex As Exception
                                Global.FenreNix.ScheduleLog.InsertScheduleLog(Me.m_JobId, Me.m_ScheduledJob.HistoryID, "Error", "Error printing to the defined printer using Adobe Reader")
                                LogExceptions(ex, "Could not print the report to the defined printer using Adobe Reader for job " & Me.m_ScheduledJob.JobDescription & " (ID " & CStr(Me.m_JobId) & ")")
                                errorOccurred = True
                            End Try
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Catches anything the inner Try blocks do not handle, such as login, row security,
            ' parameter or option lookup errors, and logs it without changing WasExported.
            LogExceptions(ex, "Error with the Report Export for Job " & Me.m_ScheduledJob.JobDescription & " (ID " & CStr(Me.m_JobId) & ")")
        Finally
            ' Runs whether or not the export succeeded. The report document is closed and disposed
            ' to release the engine's resources, a full collection is forced, and the end time is
            ' recorded so ExportExecutionTime covers failed runs too.
            If ReportDocument IsNot Nothing Then
                ReportDocument.Close()
                ReportDocument.Dispose()
            End If

            GC.Collect()
            Me.m_ExportEndTime = DateTime.Now
        End Try
    End Sub

    ''' <summary>
    ''' Writes the comment, the message, the chain of inner exceptions and the stack trace to the
    ''' trace log, and appends all but the stack trace to the shared error text with two spaces
    ''' between parts. Example: comment 'X' and message 'Y' with no inner exception add 'X
    ''' Exception: Y  '. Errors while logging are swallowed so logging never raises from a Catch
    ''' block.
    ''' </summary>
    Private Shared Sub LogExceptions(ByVal MyException As Exception, ByVal Comment As String)
        Try
            Dim debugLog As New RSLog
            Dim InnerExceptionMessage As String = ""
            Dim ie As Exception

            If Comment.Trim.Length > 0 Then
                debugLog.WriteComment(Comment)
                CrystalReportExport._exportErrorMsg &= Comment & "  "
            End If

            debugLog.WriteEntry("CrystalReportExport.DoExport()", "Exception", MyException.Message)
            CrystalReportExport._exportErrorMsg &= "Exception: " & MyException.Message & "  "
            ie = MyException.InnerException

            ' Follows InnerException until it reaches Nothing; each level adds blank lines, its
            ' message and its Source.
            Do While ie IsNot Nothing
                InnerExceptionMessage &= String.Format("{0}{0}Inner Exception: {1}{0}{0}Source: {2}", vbNewLine, ie.Message, ie.Source)
                ie = ie.InnerException
            Loop

            If InnerExceptionMessage.Trim.Length > 0 Then
                debugLog.WriteComment(InnerExceptionMessage)
                CrystalReportExport._exportErrorMsg &= InnerExceptionMessage
            End If

            debugLog.WriteEntry("CrystalReportExport.DoExport()", "StackTrace", MyException.StackTrace)
            debugLog.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Parameters are matched to ExternalParams1Value, 2 and 3 by their position in the report's
    ''' parameter list. Linked subreport parameters count too, because the counter rises before the
    ''' link check. Example: with a linked parameter in second place, the third listed parameter
    ''' receives ExternalParams3Value. Linked parameters are skipped since they take their value
    ''' from the main report, range parameters are left untouched, and from the fourth position on
    ''' the value array holds no value.
    ''' </summary>
    Private Sub SetExternalParameterValues(ByVal oCrystalReport As ReportDocument)
        Dim Parameter As ParameterFieldDefinition
        Dim bUpdateValues As Boolean = False
        Dim ParameterNumber As Integer = 0

        For Each Parameter In oCrystalReport.DataDefinition.ParameterFields
            ParameterNumber = ParameterNumber + 1
            bUpdateValues = True
            If Not Parameter.ReportName = "" Then
                If Parameter.IsLinked Then
                    bUpdateValues = False
                End If
            End If
            If bUpdateValues Then

                If IsTraceLogOn() Then
                    Dim tr As RSLog
                    tr = New RSLog
                    tr.WriteComment("External Parameters - Parameter Name: " & Parameter.Name)
                    tr.Close()
                End If

                Select Case Parameter.DiscreteOrRangeKind
                    Case DiscreteOrRangeKind.DiscreteValue
                        Dim discreteValues As Object() = Nothing
                        Dim discreteValuesIndex As Integer = 0

                        ' A multi-value parameter still receives a single value here, as a
                        ' one-element array.
                        If Parameter.EnableAllowMultipleValue = True Then
                            Select Case ParameterNumber
                                Case 1
                                    ReDim Preserve discreteValues(discreteValuesIndex)
                                    discreteValues(discreteValuesIndex) = Me.ExternalParams1Value
                                    discreteValuesIndex += 1
                                Case 2
                                    ReDim Preserve discreteValues(discreteValuesIndex)
                                    discreteValues(discreteValuesIndex) = Me.ExternalParams2Value
                                    discreteValuesIndex += 1
                                Case 3
                                    ReDim Preserve discreteValues(discreteValuesIndex)
                                    discreteValues(discreteValuesIndex) = Me.ExternalParams3Value
                                    discreteValuesIndex += 1
                            End Select
                            If Parameter.Name.Length > 0 Then
                                CrystalReportParameter.SetParameterDiscreteWithReport(oCrystalReport, Parameter.Name, discreteValues, "")
                            End If
                            Exit Select
                        Else
                            Dim discreteValue(0) As Object

                            Select Case ParameterNumber
                                Case 1
                                    discreteValue(0) = Me.ExternalParams1Value
                                Case 2
                                    ReDim discreteValue(0)
                                    discreteValue(0) = Me.ExternalParams2Value
                                Case 3
                                    ReDim discreteValue(0)
                                    discreteValue(0) = Me.ExternalParams3Value
                            End Select
                            If Parameter.Name.Length > 0 Then
                                CrystalReportParameter.SetParameterDiscreteWithReport(oCrystalReport, Parameter.Name, discreteValue, "")
                            End If

                            Exit Select
                        End If

                    Case DiscreteOrRangeKind.RangeValue, DiscreteOrRangeKind.DiscreteAndRangeValue
                End Select
            End If

        Next
    End Sub

    ''' <summary>
    ''' Loads the job's stored parameters by job ID and applies them to each report parameter with
    ''' the same name, skipping linked subreport parameters. Discrete parameters take a list or a
    ''' single value, and range parameters take pairs of values. A parameter with no stored value
    ''' gets a no-value entry when its prompt is optional; otherwise it is only traced.
    ''' </summary>
    Private Sub SetParameterValues(ByVal oCrystalReport As ReportDocument)
        Dim myParameters As New ParameterCollection
        myParameters.GetFromDB(Me.m_JobId)

        Dim Parameter As ParameterFieldDefinition
        Dim ReportParameter As Parameter
        Dim bUpdateValues As Boolean = False
        ' Counts single-value Date and DateTime parameters in report order; whether the count is
        ' odd or even decides which half of a two-part date token a parameter takes.
        Dim CurrentParamCount As Integer = 0

        For Each Parameter In oCrystalReport.DataDefinition.ParameterFields
            bUpdateValues = True
            If Not Parameter.ReportName = "" Then
                If Parameter.IsLinked Then
                    bUpdateValues = False
                End If
            End If
            If bUpdateValues Then
                ReportParameter = myParameters(Parameter.Name)
                If Not ReportParameter Is Nothing Then

                    If Common.IsTraceLogOn Then
                        TraceParameterName(Parameter)
                    End If

                    Select Case Parameter.DiscreteOrRangeKind
                        Case DiscreteOrRangeKind.DiscreteValue
                            Dim ParameterValue As Object
                            Dim discreteValues As Object()
                            Dim discreteIndex As Integer

                            If Parameter.EnableAllowMultipleValue = True Then
                                discreteValues = Nothing
                                discreteIndex = 0

                                ' Every stored value becomes one element of the discrete array, in
                                ' stored order.
                                For Each ParameterValue In ReportParameter.Values

                                    If Common.IsTraceLogOn Then
                                        TraceSetParameterValue(ParameterValue.ToString)
                                    End If

                                    ReDim Preserve discreteValues(discreteIndex)
                                    discreteValues(discreteIndex) = ParameterValue
                                    discreteIndex += 1
                                Next
                                If Parameter.Name.Length > 0 Then
                                    CrystalReportParameter.SetParameterDiscreteWithReport(oCrystalReport, Parameter.Name, discreteValues, "")
                                End If
                                Exit Select
                            Else
                                Dim ParamValue As Object
                                ' Only the first stored value is used, as text.
                                ParamValue = ReportParameter.Values.Item(0).ToString

                                Dim discreteValue() As Object

                                If (Parameter.ParameterValueKind = ParameterValueKind.DateParameter OrElse
                                    Parameter.ParameterValueKind = ParameterValueKind.DateTimeParameter) Then
                                    CurrentParamCount = CurrentParamCount + 1
                                    ' A bracketed value is a token: the brackets are trimmed and
                                    ' CrystalReportParameter.CalculateDateToken converts it,
                                    ' possibly into two parts separated by ';'. With two parts,
                                    ' the first date parameter (count 1) takes the part before ';'
                                    ' and the second (count 2) the part after, alternating up to a
                                    ' count of 10. A single-part result is used whole.
                                    If (ParamValue.ToString().StartsWith("[") AndAlso ParamValue.ToString().EndsWith("]")) Then
                                        Dim dateToken As String = ParamValue.ToString().TrimStart("[")
                                        dateToken = dateToken.TrimEnd("]")
                                        dateToken = CrystalReportParameter.CalculateDateToken(dateToken)

                                        Dim dateTokenParts() As String = dateToken.Split(";")

                                        If (dateTokenParts.Length > 1) Then
                                            Select Case CurrentParamCount
                                                Case 1, 3, 5, 7, 9
                                                    ParamValue = dateTokenParts(0)
                                                Case 2, 4, 6, 8, 10
                                                    ParamValue = dateTokenParts(1)
                                            End Select
                                        Else
                                            ParamValue = dateToken
                                        End If
                                    End If
                                End If

                                If Common.IsTraceLogOn Then
                                    TraceSetParameterValue(ParamValue.ToString)
                                End If

                                ReDim discreteValue(0)
                                discreteValue(0) = ParamValue
                                If Parameter.Name.Length > 0 Then
                                    CrystalReportParameter.SetParameterDiscreteWithReport(oCrystalReport, Parameter.Name, discreteValue, "")
                                End If
                                Exit Select
                            End If

                        Case DiscreteOrRangeKind.RangeValue, DiscreteOrRangeKind.DiscreteAndRangeValue
                            Dim paramValueBeginRange As Object = Nothing
                            Dim paramValueEndRange As Object = Nothing
                            Dim rangeValues As Object() = Nothing
                            Dim rangeValueIndex As Integer


                            If Parameter.EnableAllowMultipleValue = True Then
                                rangeValueIndex = 0

                                ' Stored values are read as pairs: items 0 and 1 form the first
                                ' range, 2 and 3 the next. Example: values 1, 10, 20, 30 give
                                ' '1~10' and '20~30', the begin~end form passed to
                                ' SetParameterRangeWithReport.
                                For i As Integer = 0 To ReportParameter.Values.Count - 1 Step 2

                                    paramValueBeginRange = ReportParameter.Values.Item(i).ToString
                                    paramValueEndRange = ReportParameter.Values.Item(i + 1).ToString

                                    If Common.IsTraceLogOn Then
                                        TraceSetParameterRangeValue(paramValueBeginRange.ToString, paramValueEndRange.ToString)
                                    End If

                                    ReDim Preserve rangeValues(rangeValueIndex)
                                    rangeValues(rangeValueIndex) = String.Format("{0}~{1}", paramValueBeginRange, paramValueEndRange)
                                    rangeValueIndex += 1
                                Next
                            Else
                                paramValueBeginRange = ReportParameter.Values.Item(0).ToString
                                paramValueEndRange = ReportParameter.Values.Item(1).ToString

                                If Common.IsTraceLogOn Then
                                    TraceSetParameterRangeValue(paramValueBeginRange.ToString, paramValueEndRange.ToString)
                                End If

                                ReDim rangeValues(0)
                                rangeValues(0) = String.Format("{0}~{1}", paramValueBeginRange, paramValueEndRange)

                            End If

                            ' IncludeValue holds one flag for the begin bound and one for the end;
                            ' 1 makes a bound inclusive and any other number exclusive. The same
                            ' pair applies to every range of a multi-value parameter.
                            Dim TempBeginInclusive As Integer = CInt(ReportParameter.IncludeValue.Item(0))
                            Dim TempEndInclusive As Integer = CInt(ReportParameter.IncludeValue.Item(1))
                            Dim BeginInclusive As RangeBoundType
                            Dim EndInclusive As RangeBoundType

                            If TempBeginInclusive = 1 Then
                                BeginInclusive = RangeBoundType.BoundInclusive
                            Else
                                BeginInclusive = RangeBoundType.BoundExclusive
                            End If

                            If TempEndInclusive = 1 Then
                                EndInclusive = RangeBoundType.BoundInclusive
                            Else
                                EndInclusive = RangeBoundType.BoundExclusive
                            End If

                            Try
                                If Not rangeValues Is Nothing Then
                                    If Parameter.Name.Length > 0 Then
                                        CrystalReportParameter.SetParameterRangeWithReport(oCrystalReport, Parameter.Name, rangeValues, BeginInclusive, EndInclusive, "")
                                    End If
                                End If
                            Catch ex As Exception
                                ' When tracing is on, the name was already written before the
                                ' Select, so here it is written only when tracing is off. The job
                                ' and exception then go to the trace log, and the remaining
                                ' parameters are still processed.
                                If Not Common.IsTraceLogOn() Then
                                    TraceParameterName(Parameter)
                                End If
                                Dim tr As New RSLog
                                tr.WriteComment("Scheduled Job: " & Me.m_ScheduledJob.JobDescription & " (" & Me.m_ScheduledJob.ID & ")")
                                tr.Close()
                                TraceWriteException(ex)
                            End Try

                            Exit Select
                        Case Else

                    End Select
                Else
                    ' With no stored value, an optional prompt gets an explicit no-value entry
                    ' applied to it. A required one is left as the report has it, and only a trace
                    ' entry is written.
                    If Parameter.IsOptionalPrompt = True Then
                        Dim newParamValue As New ParameterValues
                        newParamValue.IsNoValue = True
                        Parameter.ApplyCurrentValues(newParamValue)
                    Else
                        Dim tr As RSLog
                        tr = New RSLog
                        tr.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "Message", "No stored parameter value found for parameter " & Parameter.Name)
                        tr.WriteComment("Scheduled Job: " & Me.m_ScheduledJob.JobDescription & " (" & Me.m_ScheduledJob.ID & ")")
                        tr.Close()
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the output path from the job's OutputFileName template by replacing tokens in a fixed
    ''' order and stripping characters not allowed in Windows file names. It then adds the extension
    ''' for the export type under BasePath\Data\ScheduledOutput. As side effects it stores the name
    ''' in m_ReportHistoryName and the extension in m_FileType, which later steps and properties
    ''' depend on.
    ''' </summary>
    Private Function GetDestinationFileName(ByVal oCrystalReport As ReportDocument) As String
        'get path to save files!
        Dim fullPath As New System.Text.StringBuilder
        Dim FileNameTemplate As String

        FileNameTemplate = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(Me.m_JobId, "OutputFileName")

        If FileNameTemplate.Trim.Length = 0 Then
            ' Default when the job has no template: the report name, an underscore, and a
            ' date-time stamp from the offset date.
            FileNameTemplate = "[FileName]_[Date:yyyy_MM_dd hhmmssff]"
        End If

        ' Triggers only on '[Date:' or '[DATE:'; the position is then found ignoring case, and
        ' only the first date token is expanded. The date comes from GetOffsetDate for the job,
        ' not from the current time.
        If (FileNameTemplate.Contains("[Date:") Or FileNameTemplate.Contains("[DATE:")) Then

            Dim InputString As String = FileNameTemplate
            Dim FirstPart As String
            Dim firstTokenLocation As Integer = InputString.IndexOf("[Date:", StringComparison.OrdinalIgnoreCase)
            Dim SecondPart As String
            Dim ThirdPart As String
            Dim Format As String
            Dim FormattedDate As String
            Dim FormatEndIndex As Integer

            FirstPart = InputString.Substring(0, firstTokenLocation)

            ' 6 is the length of '[Date:'. Example: 'Sales_[Date:yyyy_MM_dd].pdf' splits into
            ' 'Sales_', format 'yyyy_MM_dd' and '.pdf'.
            SecondPart = InputString.Substring(firstTokenLocation + 6)
            FormatEndIndex = SecondPart.IndexOf("]")
            Format = SecondPart.Substring(0, FormatEndIndex)

            FormattedDate = GetOffsetDate(Me.m_JobId).ToString(Format)
            FormattedDate = FormattedDate.Replace("\", "-")
            FormattedDate = FormattedDate.Replace("/", "-")
            FormattedDate = FormattedDate.Replace(":", " ")

            ThirdPart = SecondPart.Substring(FormatEndIndex + 1)

            InputString = FirstPart & FormattedDate & ThirdPart
            FileNameTemplate = InputString
        End If

        ' [DateTime] uses a fixed 24-hour stamp from the offset date and replaces every
        ' occurrence.
        If (FileNameTemplate.Contains("[DateTime]")) Then
            Dim FormattedDate As String

            FormattedDate = GetOffsetDate(Me.m_JobId).ToString("yyyy_MM_dd HHmmss")

            FileNameTemplate = FileNameTemplate.Replace("[DateTime]", FormattedDate)
        End If

        If (FileNameTemplate.Contains("[FileName]")) Then
            FileNameTemplate = FileNameTemplate.Replace("[FileName]", RemoveRptExtension(Me.Report))
        End If

        If FileNameTemplate.Contains("[JobID]") Then
            FileNameTemplate = FileNameTemplate.Replace("[JobID]", Me.m_ScheduledJob.ID.ToString)
        End If

        If FileNameTemplate.Contains("[JobDescription]") Then
            FileNameTemplate = FileNameTemplate.Replace("[JobDescription]", Me.m_ScheduledJob.JobDescription)
        End If

        ' For non-alert jobs the token is not replaced and stays in the name as written.
        If FileNameTemplate.Contains("[AlertSelectionValue]") Then
            If Me.m_ScheduledJob.IsAlertReport Then
                FileNameTemplate = FileNameTemplate.Replace("[AlertSelectionValue]", Me._AlertDetail.SelectionValue)
            End If
        End If

        ' [ParameterN] refers to the Nth field in the report's parameter list, counting linked
        ' fields even though they are never substituted. Only a parameter that already has current
        ' values is used; discrete values are joined with commas, and range parameters give an
        ' empty string.
        If (FileNameTemplate.Contains("[Parameter")) Then
            Dim Parameter As ParameterFieldDefinition
            Dim bUpdateValues As Boolean
            Dim paramList As String = ""
            Dim paramNum As Integer = 1
            Dim token As String
            Dim myParameters As New ParameterCollection

            myParameters.GetFromDB(Me.m_JobId)
            For Each Parameter In oCrystalReport.DataDefinition.ParameterFields
                bUpdateValues = True
                token = "[Parameter" & paramNum.ToString() & "]"
                paramList = ""
                If FileNameTemplate.Contains(token) Then
                    If Not Parameter.ReportName = "" Then
                        If Parameter.IsLinked Then
                            bUpdateValues = False
                        End If
                    End If
                    If bUpdateValues = True Then
                        If Parameter.HasCurrentValue Then
                            Select Case Parameter.DiscreteOrRangeKind
                                Case DiscreteOrRangeKind.DiscreteValue
                                    For Each newValue As ParameterValue In Parameter.CurrentValues
                                        paramList += DirectCast(newValue, ParameterDiscreteValue).Value.ToString + ","
                                    Next
                                Case DiscreteOrRangeKind.RangeValue
                            End Select

                            ' Drops the final comma: values 'East' and 'West' give 'East,West'.
                            If paramList.Contains(",") Then
                                paramList = paramList.Remove(paramList.LastIndexOf(","))
                            End If
                            FileNameTemplate = FileNameTemplate.Replace(token, paramList)
                            Me._parameterTokenName = token
                            Me._parameterTokenValue = paramList
                        End If
                    End If
                End If
                paramNum += 1
            Next
        End If

        ' Replace illegal file name characters with empty strings
        FileNameTemplate = FileNameTemplate.Replace("\", "-")
        FileNameTemplate = FileNameTemplate.Replace("/", "-")
        ' Slashes become '-' rather than vanishing, so separators in dates survive; these
        ' replacements also apply to text that came from parameter values and job descriptions.
        FileNameTemplate = FileNameTemplate.Replace(":", "")
        FileNameTemplate = FileNameTemplate.Replace("*", "")
        FileNameTemplate = FileNameTemplate.Replace("?", "")
        FileNameTemplate = FileNameTemplate.Replace("<", "")
        FileNameTemplate = FileNameTemplate.Replace(">", "")
        FileNameTemplate = FileNameTemplate.Replace("|", "")

        ' Saved before the folder and extension are added; this is the name used by
        ' ScheduleHistoryFileName, UseOutputFileName and the default FTP name.
        Me.m_ReportHistoryName = FileNameTemplate

        fullPath.Append(ConfigurationManager.AppSettings("BasePath"))
        fullPath.Append("\Data\ScheduledOutput\")
        fullPath.Append(Me.m_ReportHistoryName)
        ' Word, RichText and EditableRTF all get .rtf, Excel and ExcelDataXLS both get .xls, and
        ' Text and TabSeparated both get .txt. Undefined matches no case, leaving the path without
        ' an extension.
        Select Case Me.m_ExportType
            Case ExportType.CrystalReport
                fullPath.Append(".rpt")
                Me.m_FileType = "rpt"
            Case ExportType.PDF
                fullPath.Append(".pdf")
                Me.m_FileType = "pdf"
            Case ExportType.Excel
                fullPath.Append(".xls")
                Me.m_FileType = "xls"
            Case ExportType.CSV
                fullPath.Append(".csv")
                Me.m_FileType = "csv"
            Case ExportType.Text
                fullPath.Append(".txt")
                Me.m_FileType = "txt"
            Case ExportType.TabSeparated
                fullPath.Append(".txt")
                Me.m_FileType = "txt"
            Case ExportType.Word
                fullPath.Append(".rtf")
                Me.m_FileType = "rtf"
            Case ExportType.ExcelData
                fullPath.Append(".xlsx")
                Me.m_FileType = "xlsx"
            Case ExportType.ExcelDataXLS
                fullPath.Append(".xls")
                Me.m_FileType = "xls"
            Case ExportType.RichText
                fullPath.Append(".rtf")
                Me.m_FileType = "rtf"
            Case ExportType.EditableRTF
                fullPath.Append(".rtf")
                Me.m_FileType = "rtf"
            Case ExportType.XML
                fullPath.Append(".xml")
                Me.m_FileType = "xml"
        End Select

        Return fullPath.ToString
    End Function

    ''' <summary>
    ''' Writes the parameter's name and Crystal value type to the trace log. It is called before
    ''' values are applied, or after a range failure when tracing is off.
    ''' </summary>
    Private Shared Sub TraceParameterName(ByVal Parameter As ParameterFieldDefinition)
        'Audit tr information for this event
        Dim tr As RSLog
        tr = New RSLog
        tr.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "ParameterName", Parameter.Name)
        tr.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "CrystalDataType", Parameter.ValueType.ToString)
        tr.Close()
    End Sub

    ''' <summary>
    ''' Records one discrete value as it is about to be applied.
    ''' </summary>
    Private Shared Sub TraceSetParameterValue(ByVal Value As String)
        'Audit tr information for this event
        Dim tr As RSLog
        tr = New RSLog
        tr.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "ParameterValue", Value)
        tr.Close()
    End Sub

    ''' <summary>
    ''' Records the begin and end of one range, before the pair is joined with '~'.
    ''' </summary>
    Private Shared Sub TraceSetParameterRangeValue(ByVal BeginRangeValue As String, ByVal EndRangeValue As String)
        'Audit tr information for this event
        Dim tr As RSLog
        tr = New RSLog
        tr.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "BeginRangeParameterValue", BeginRangeValue)
        tr.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "EndRangeParameterValue", EndRangeValue)
        tr.Close()
    End Sub

    ''' <summary>
    ''' Used by the range-parameter Catch, so a failed parameter is recorded without stopping the
    ''' remaining ones.
    ''' </summary>
    Private Shared Sub TraceWriteException(ByVal MyException As Exception)
        'write information to tr files
        Dim tr As New RSLog
        tr.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "Exception", MyException.Message)
        tr.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "StackTrace", MyException.StackTrace)
        tr.Close()
    End Sub

    ''' <summary>
    ''' Values match the job's OutputTypeID numbers, which lets SetExportType compare the ID against
    ''' the enum directly.
    ''' </summary>
    Private Enum ExportType As Integer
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
        XML = 11
        ExcelDataXLS = 12
    End Enum

    ''' <summary>
    ''' Copies OutputTypeID into m_ExportType only when it is one of the twelve known values;
    ''' anything else, including 0, becomes Undefined. Example: an ID of 9 gives ExcelData, and
    ''' later an .xlsx file.
    ''' </summary>
    Private Sub SetExportType()
        Select Case Me.m_OutputTypeId
            Case ExportType.CrystalReport
                Me.m_ExportType = ExportType.CrystalReport     '.rpt
            Case ExportType.PDF
                Me.m_ExportType = ExportType.PDF               '.pdf
            Case ExportType.Excel
                Me.m_ExportType = ExportType.Excel             '.rec
            Case ExportType.CSV
                Me.m_ExportType = ExportType.CSV               '.csv
            Case ExportType.Text
                Me.m_ExportType = ExportType.Text              '.txt
            Case ExportType.Word
                Me.m_ExportType = ExportType.Word              '.rtf
            Case ExportType.TabSeparated
                Me.m_ExportType = ExportType.TabSeparated      '.txt
            Case ExportType.RichText
                Me.m_ExportType = ExportType.RichText          '.rtf
            Case ExportType.ExcelData
                Me.m_ExportType = ExportType.ExcelData         '.xlsx
            Case ExportType.EditableRTF
                Me.m_ExportType = ExportType.EditableRTF       '.rtf
            Case ExportType.XML
                Me.m_ExportType = ExportType.XML               '.xml
            Case ExportType.ExcelDataXLS
                Me.m_ExportType = ExportType.ExcelDataXLS      '.xls
            Case Else
                Me.m_ExportType = ExportType.Undefined
        End Select
    End Sub

    ''' <summary>
    ''' Builds the alert filter as the column, the operator and a value written to suit the matched
    ''' field's type. The column must be written exactly as '{Table.Field}' to match a report field.
    ''' Example: column '{Orders.Region}', operator '=' and value O'Brien on a string field give
    ''' {Orders.Region} = 'O''Brien'. Numbers are used as they are, booleans '1' and '0' become True
    ''' and False, and dates are wrapped in '#'. If no field matches, the value part is empty.
    ''' </summary>
    Public Function GetSelectionCriteria(ByRef ReportTables As Tables) As String
        Dim table As Table
        Dim tableColumn As DatabaseFieldDefinition
        Dim columnIsPresent As Boolean = False
        Dim columnSelectionComparison As String = ""

        For Each table In ReportTables
            For Each tableColumn In table.Fields
                'Check to see if the column referenced in the alert is a column in this table
                If "{" & tableColumn.TableName & "." & tableColumn.Name & "}" = Me.m_ScheduledJob.AlertTableColumn Then
                    Select Case tableColumn.ValueType
                        Case FieldValueType.StringField
                            columnSelectionComparison = "'" & Me._AlertDetail.SelectionValue.Replace("'", "''") & "'"
                        Case FieldValueType.CurrencyField
                            columnSelectionComparison = Me._AlertDetail.SelectionValue
                        Case FieldValueType.NumberField
                            columnSelectionComparison = Me._AlertDetail.SelectionValue
                        Case FieldValueType.Int8sField, FieldValueType.Int8uField
                            columnSelectionComparison = Me._AlertDetail.SelectionValue
                        Case FieldValueType.Int16sField, FieldValueType.Int16uField
                            columnSelectionComparison = Me._AlertDetail.SelectionValue
                        Case FieldValueType.Int32sField, FieldValueType.Int32uField
                            columnSelectionComparison = Me._AlertDetail.SelectionValue
                        Case FieldValueType.BooleanField
                            If Me._AlertDetail.SelectionValue = "1" Then
                                columnSelectionComparison = "True"
                            ElseIf Me._AlertDetail.SelectionValue = "0" Then
                                columnSelectionComparison = "False"
                            Else
                                columnSelectionComparison = Me._AlertDetail.SelectionValue
                            End If
                        Case FieldValueType.DateField, FieldValueType.DateTimeField
                            columnSelectionComparison = "#" & Me._AlertDetail.SelectionValue & "#"
                    End Select
                End If
            Next
        Next

        Return Me.m_ScheduledJob.AlertTableColumn & " " & Me._AlertDetail.AlertOperator & " " & columnSelectionComparison
    End Function

    ''' <summary>
    ''' Exports CSV using format options from the job's option dictionary. Each option is applied
    ''' only when its key is present; CSV_Delimiter and CSV_Separator pass through unchanged, and
    ''' unrecognised mode or section values leave the engine's defaults.
    ''' </summary>
    Private Sub CSVExport(ByVal destinationFileName As String, ByVal myReport As ReportDocument)
        Dim scheduleOptions As ListDictionary = Global.FenreNix.ScheduleOption.GetOptionsDictionaryByJobID(Me.m_JobId)

        Dim expOpts As New ExportOptions
        expOpts.ExportDestinationType = ExportDestinationType.DiskFile
        Dim oDiskOpts As DiskFileDestinationOptions = ExportOptions.CreateDiskFileDestinationOptions
        oDiskOpts.DiskFileName = destinationFileName
        expOpts.ExportDestinationOptions = oDiskOpts
        expOpts.ExportFormatType = ExportFormatType.CharacterSeparatedValues
        Dim csvOpts As CharacterSeparatedValuesFormatOptions = ExportOptions.CreateCharacterSeparatedValuesFormatOptions

        If scheduleOptions.Contains("CSV_Delimiter") Then
            csvOpts.Delimiter = scheduleOptions("CSV_Delimiter").ToString
        End If

        If scheduleOptions.Contains("CSV_Separator") Then
            csvOpts.SeparatorText = scheduleOptions("CSV_Separator").ToString
        End If

        Dim cvsExportMode As String = String.Empty
        If scheduleOptions.Contains("CSV_ExportMode") Then
            cvsExportMode = scheduleOptions("CSV_ExportMode").ToString
            Select Case cvsExportMode
                Case "Standard"
                    csvOpts.ExportMode = CsvExportMode.Standard
                Case "Legacy"
                    csvOpts.ExportMode = CsvExportMode.Legacy
                Case Else

            End Select
        End If

        Dim reportSectionsOptions As String
        If scheduleOptions.Contains("CSV_ReportSectionOption") Then
            reportSectionsOptions = scheduleOptions("CSV_ReportSectionOption").ToString
            Select Case reportSectionsOptions
                Case "ExportIsolated"
                    csvOpts.ReportSectionsOption = CsvExportSectionsOption.ExportIsolated
                Case "Export"
                    csvOpts.ReportSectionsOption = CsvExportSectionsOption.Export
                Case "DoNotExport"
                    csvOpts.ReportSectionsOption = CsvExportSectionsOption.DoNotExport
                Case Else

            End Select
        End If

        Dim groupSectionsOptions As String
        If scheduleOptions.Contains("CSV_GroupSectionOption") Then
            groupSectionsOptions = scheduleOptions("CSV_GroupSectionOption").ToString
            Select Case groupSectionsOptions
                Case "ExportIsolated"
                    csvOpts.GroupSectionsOption = CsvExportSectionsOption.ExportIsolated
                Case "Export"
                    csvOpts.GroupSectionsOption = CsvExportSectionsOption.Export
                Case "DoNotExport"
                    csvOpts.GroupSectionsOption = CsvExportSectionsOption.DoNotExport
                Case Else

            End Select
        End If

        expOpts.ExportFormatOptions = csvOpts
        myReport.Export(expOpts)
    End Sub

    ''' <summary>
    ''' Exports data-only Excel using options from the job. The format is the record (.xls) format
    ''' for ExcelDataXLS and the workbook (.xlsx) format otherwise, matching the extension
    ''' GetDestinationFileName chose. Boolean options become True only for the exact text 'True' and
    ''' False for any other present value; absent keys keep the engine defaults.
    ''' </summary>
    Private Sub ExcelDataExport(ByVal destinationFileName As String, ByVal myReport As ReportDocument)
        Dim scheduleOptions As ListDictionary = Global.FenreNix.ScheduleOption.GetOptionsDictionaryByJobID(Me.m_JobId)
        Dim expOpts As New ExportOptions
        expOpts.ExportDestinationType = ExportDestinationType.DiskFile

        Dim oDiskOpts As DiskFileDestinationOptions = ExportOptions.CreateDiskFileDestinationOptions
        oDiskOpts.DiskFileName = destinationFileName
        expOpts.ExportDestinationOptions = oDiskOpts
        If Me.m_ExportType = ExportType.ExcelDataXLS Then
            expOpts.ExportFormatType = ExportFormatType.ExcelRecord
        Else
            expOpts.ExportFormatType = ExportFormatType.ExcelWorkbook
        End If
        Dim xlsOpts As ExcelDataOnlyFormatOptions = ExportOptions.CreateDataOnlyExcelFormatOptions

        ' 'False' keeps the report's column widths and then reads the area type. Any other present
        ' value uses a constant width, read with CDbl from Excel_ConstantColumnWidth when it is
        ' given. The area type is read only when constant width is off.
        If scheduleOptions.Contains("Excel_UseConstantColumnWidth") Then
            If scheduleOptions("Excel_UseConstantColumnWidth").ToString = "False" Then
                xlsOpts.ExcelUseConstantColumnWidth = False
                ' using the column width from the report
                ' another option is to set each column with as set below like xlsOpts.ExcelConstantColumnWidth set as below
                If scheduleOptions.Contains("Excel_ExportAreaType") Then
                    Select Case scheduleOptions("Excel_ExportAreaType").ToString
                        Case "Detail"
                            xlsOpts.ExcelAreaType = AreaSectionKind.Detail
                        Case "GroupFooter"
                            xlsOpts.ExcelAreaType = AreaSectionKind.GroupFooter
                        Case "GroupHeader"
                            xlsOpts.ExcelAreaType = AreaSectionKind.GroupHeader
                        Case "PageFooter"
                            xlsOpts.ExcelAreaType = AreaSectionKind.PageFooter
                        Case "PageHeader"
                            xlsOpts.ExcelAreaType = AreaSectionKind.PageHeader
                        Case "ReportFooter"
                            xlsOpts.ExcelAreaType = AreaSectionKind.ReportFooter
                        Case "ReportHeader"
                            xlsOpts.ExcelAreaType = AreaSectionKind.ReportHeader
                        Case Else
                            xlsOpts.ExcelAreaType = CType(0, AreaSectionKind)
                    End Select
                End If
            Else
                xlsOpts.ExcelUseConstantColumnWidth = True

                If scheduleOptions.Contains("Excel_ConstantColumnWidth") Then
                    xlsOpts.ExcelConstantColumnWidth = CDbl(scheduleOptions("Excel_ConstantColumnWidth"))
                End If
            End If
        End If

        If scheduleOptions.Contains("Excel_ExportObjectFormatting") Then
            If scheduleOptions("Excel_ExportObjectFormatting").ToString = "True" Then
                xlsOpts.ExportObjectFormatting = True
            Else
                xlsOpts.ExportObjectFormatting = False
            End If
        End If

        If scheduleOptions.Contains("Excel_ExportImages") Then
            If scheduleOptions("Excel_ExportImages").ToString = "True" Then
                xlsOpts.ExportImages = True
            Else
                xlsOpts.ExportImages = False
            End If
        End If

        If scheduleOptions.Contains("Excel_UseWorksheetFunctionsForSummaries") Then
            If scheduleOptions("Excel_UseWorksheetFunctionsForSummaries").ToString = "True" Then
                xlsOpts.UseWorksheetFunctionsForSummaries = True
            Else
                xlsOpts.UseWorksheetFunctionsForSummaries = False
            End If
        End If

        If scheduleOptions.Contains("Excel_MaintainRelativeObjectPosition") Then
            If scheduleOptions("Excel_MaintainRelativeObjectPosition").ToString = "True" Then
                xlsOpts.MaintainRelativeObjectPosition = True
            Else
                xlsOpts.MaintainRelativeObjectPosition = False
            End If
        End If

        If scheduleOptions.Contains("Excel_MaintainColumnAlignment") Then
            If scheduleOptions("Excel_MaintainColumnAlignment").ToString = "True" Then
                xlsOpts.MaintainColumnAlignment = True
            Else
                xlsOpts.MaintainColumnAlignment = False
            End If
        End If

        If scheduleOptions.Contains("Excel_ExportPageHeaderAndPageFooter") Then
            If scheduleOptions("Excel_ExportPageHeaderAndPageFooter").ToString = "True" Then
                xlsOpts.ExportPageHeaderAndPageFooter = True
            Else
                xlsOpts.ExportPageHeaderAndPageFooter = False
            End If
        End If

        If scheduleOptions.Contains("Excel_SimplifyPageHeaders") Then
            If scheduleOptions("Excel_SimplifyPageHeaders").ToString = "True" Then
                xlsOpts.SimplifyPageHeaders = True
            Else
                xlsOpts.SimplifyPageHeaders = False
            End If
        End If

        If scheduleOptions.Contains("Excel_ShowGroupOutlines") Then
            If scheduleOptions("Excel_ShowGroupOutlines").ToString = "True" Then
                xlsOpts.ShowGroupOutlines = True
            Else
                xlsOpts.ShowGroupOutlines = False
            End If
        End If

        expOpts.ExportFormatOptions = xlsOpts
        myReport.Export(expOpts)
    End Sub

    ''' <summary>
    ''' 'ALL' exports every page. Any other PDF_PageRange value turns the page range on, using
    ''' PDF_PageRangeFrom and PDF_PageRangeTo converted implicitly from the stored values; for
    ''' example, From 2 and To 5 export pages 2 to 5. Bookmarks are only ever switched on, never
    ''' explicitly off.
    ''' </summary>
    Private Sub PDFExport(ByVal destinationFileName As String, ByVal myReport As ReportDocument)
        Dim scheduleOptions As ListDictionary = Global.FenreNix.ScheduleOption.GetOptionsDictionaryByJobID(Me.m_JobId)

        Dim expOpts As New ExportOptions
        expOpts.ExportDestinationType = ExportDestinationType.DiskFile

        Dim oDiskOpts As DiskFileDestinationOptions = ExportOptions.CreateDiskFileDestinationOptions
        oDiskOpts.DiskFileName = destinationFileName
        expOpts.ExportDestinationOptions = oDiskOpts
        expOpts.ExportFormatType = ExportFormatType.PortableDocFormat
        Dim pdfOpts As PdfFormatOptions = ExportOptions.CreatePdfFormatOptions

        If scheduleOptions.Contains("PDF_PageRange") Then
            If scheduleOptions("PDF_PageRange").ToString = "ALL" Then
                pdfOpts.UsePageRange = False
            Else
                pdfOpts.UsePageRange = True
                If scheduleOptions.Contains("PDF_PageRangeFrom") Then
                    pdfOpts.FirstPageNumber = scheduleOptions("PDF_PageRangeFrom")
                End If

                If scheduleOptions.Contains("PDF_PageRangeTo") Then
                    pdfOpts.LastPageNumber = scheduleOptions("PDF_PageRangeTo")
                End If
            End If
        End If

        If scheduleOptions.Contains("PDF_CreateBookmarks") Then
            If scheduleOptions("PDF_CreateBookmarks").ToString = "True" Then
                pdfOpts.CreateBookmarksFromGroupTree = True
            End If
        End If

        expOpts.ExportFormatOptions = pdfOpts
        myReport.Export(expOpts)
    End Sub

    ''' <summary>
    ''' Makes sure m_SendMailTo starts from the job's recipients, then adds every address returned
    ''' by the job's EmailSQL query on the data connection named by EmailDataConnection. Both
    ''' options must be non-blank or nothing is queried, and the combined list is written back to
    ''' the job.
    ''' </summary>
    Private Sub GetExternalEmail(ByVal jobID As Integer)
        If Me.m_SendMailTo.Trim.Length = 0 Then
            Me.m_SendMailTo = Me.m_ScheduledJob.SendMailTo
        End If

        Dim strDataConnID As String
        Dim strSQL As String
        Dim strMailTo As String = ""
        Dim ds As DataSet
        Dim dr As DataRow
        Dim connectString As String
        Dim providerType As String

        strDataConnID = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(jobID, "EmailDataConnection")
        strSQL = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(jobID, "EmailSQL")

        If ((strDataConnID.Trim.Length > 0) AndAlso (strSQL.Trim.Length > 0)) Then
            ds = Nothing
            ' The option value is the ID of a stored data connection; CInt throws on non-numeric
            ' text, and that happens before the Try below.
            connectString = Global.FenreNix.DataConnection.BuildConnectString(CInt(strDataConnID))
            providerType = Global.FenreNix.DataConnection.GetProviderType(CInt(strDataConnID))

            Try
                ' Only OLEDB and ODBC providers run the query. For any other provider ds stays
                ' Nothing and reading its tables throws, which the Catch logs, leaving the job's
                ' recipients as they were.
                If providerType = "OLEDB" Then
                    ds = Global.FenreNix.GeneralSQL.GetDataSetOleDb(connectString, strSQL)
                ElseIf providerType = "ODBC" Then
                    ds = Global.FenreNix.GeneralSQL.GetDataSetODBC(connectString, strSQL)
                End If

                ' The first column of each row is one recipient; DBNull and blank values are
                ' skipped. Example: starting list 'A' and rows 'B', null and 'C' give 'A;B;C'.
                For Each dr In ds.Tables(0).Rows
                    strMailTo = IIf(IsDBNull(dr(0)), "", dr(0).ToString())

                    If strMailTo.Trim.Length > 0 Then
                        If Me.m_SendMailTo.Trim.Length > 0 Then
                            Me.m_SendMailTo &= ";" & strMailTo
                        Else
                            Me.m_SendMailTo = strMailTo
                        End If
                    End If
                Next

                ' Written back to the job because EmailReport is handed the job object rather than
                ' this field.
                Me.m_ScheduledJob.SendMailTo = Me.m_SendMailTo
            Catch ex As Exception
                Common.LogExceptions(ex, "Emailing", "GetExternalEmail")
            End Try
        End If
    End Sub
End Class
