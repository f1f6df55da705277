' Exports one scheduled Crystal Report job and delivers the result. A constructor copies the job's
' report location, role, output type, mail, alert, unmanaged-copy, FTP and printer settings into
' fields. DoExport then loads the report file, logs in to its tables, narrows its record selection
' by row security and alert criteria, fills its parameters, and writes it to a timestamped file
' under the configured base path. After a successful export the file may be copied to a fixed
' path, uploaded by FTP, printed and emailed; each of these steps checks WasExported, so one
' failed delivery does not stop the next. Failures go through LogExceptions into a message shared
' by every instance, and the history id, file name, type and timing are read back through
' properties after the export.
Imports Dorveno.CR
Imports System.Text
Imports System.Configuration
Imports System.IO
Imports FenreNix
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

''' <summary>
''' Export a Crystal Report from a Scheduled Job
''' </summary>
Public Class CrystalReportExport
#Region "Properties"
    ''' <summary>
    ''' Used in the Export of the Crystal Report and fill the ScheduleHistory and
    ''' ScheduleParameterHistory tables
    ''' </summary>
    Private m_ExportType As ExportType
    ''' <summary>
    ''' Report Type that should be exported to
    ''' </summary>
    Private m_OutputTypeId As Integer
    ''' <summary>
    ''' Id of this export/schedule job needed for the update of the history table
    ''' </summary>
    Private m_HistoryId As String
    ''' <summary>
    ''' ReportName to be stored in the history table. The filename has some additional stuff at the end.
    ''' </summary>
    Private m_ReportHistoryName As String
    ''' <summary>
    ''' Extension of the stored File.
    ''' </summary>
    Private m_FileType As String = ""

    ''' <summary>
    ''' Start Time of the Export
    ''' </summary>
    Private m_ExportStartTime As DateTime
    ''' <summary>
    ''' End Time of the Export
    ''' </summary>
    Private m_ExportEndTime As DateTime

    ''' <summary>
    ''' Reference
    ''' JobID
    ''' </summary>
    Private m_JobId As Integer
    ''' <summary>
    ''' Include file extension, also UNC path.
    ''' </summary>
    Private m_DestinationFileName As String
    ''' <summary>
    ''' Set True only after ExportToDisk returns without throwing. The copy, FTP, print and email
    ''' steps all check it, so it is the gate between producing the file and sending it anywhere.
    ''' </summary>
    Private m_WasExported As Boolean
    ''' <summary>
    ''' Copied from the job. Email is sent only when this flag and EmailOutput are both True.
    ''' </summary>
    Private m_IsEmailReport As Boolean
    ''' <summary>
    ''' Recipient text. It starts as the job's list, and DoExport may rebuild it from role users or
    ''' external parameters. For an alert report that found no records it is overwritten with a
    ''' status text instead of addresses.
    ''' </summary>
    Private m_SendMailTo As String = ""
    Private m_IsAlertReport As Boolean
    ''' <summary>
    ''' Only the two-argument constructor fills this. With the other constructor it stays Nothing,
    ''' and the alert selection criteria stay empty.
    ''' </summary>
    Private m_AlertDetail As AlertDetail
    ''' <summary>
    ''' Stays False unless the report is an alert report and HasRecords returns True after the
    ''' parameters have been applied.
    ''' </summary>
    Private m_AlertReportRecordsFound As Boolean
    ''' <summary>
    ''' When False, an alert export that found no records has its output file deleted in the email
    ''' step.
    ''' </summary>
    Private m_SaveEmptyAlert As Boolean

    'Unmanged Output
    Private m_IsUnManagedReport As Boolean
    ''' <summary>
    ''' Target path for an extra copy of the output. It may contain the token [DATE], which DoExport
    ''' replaces with the current short date. When it is blank, no copy is made.
    ''' </summary>
    Private m_UnmanagedOutputFileName As String = ""

    'FTP
    Private m_FTPHostname As String = ""
    Private m_FTPUsername As String = ""
    Private m_FTPPassword As String = ""
    ''' <summary>
    ''' Remote directory. DoExport strips one leading slash from this field in place before changing
    ''' into it.
    ''' </summary>
    Private m_FTPRemoteFolder As String = ""
    ''' <summary>
    ''' Remote file name. When it is blank, the upload uses the history name plus the file type.
    ''' </summary>
    Private m_FTPFileName As String = ""
    Private m_FTPPort As Integer
    ''' <summary>
    ''' The value 'BINARY' selects binary transfer, any other non-blank value selects ASCII, and a
    ''' blank value selects binary.
    ''' </summary>
    Private m_FTPTransferType As String = ""


    ''' <summary>
    ''' When non-empty, the exported output is printed to this printer after the export.
    ''' </summary>
    Private m_PrinterName As String = ""

    ''' <summary>
    ''' Kept for the parts of DoExport that read job settings not copied into fields: the report id,
    ''' the role-based email options and the recipient list.
    ''' </summary>
    Private m_ScheduledJob As FenreNix.ScheduleJob
    ''' <summary>
    ''' Defaults to True, so a job marked as an email report is mailed unless a caller clears
    ''' EmailOutput before DoExport.
    ''' </summary>
    Private m_EmailOutput As Boolean = True
    Private _useUserID As Boolean
    ''' <summary>
    ''' Return the HistoryID of this export. The ID gets stored in the schedule report (Export and Alerting)
    ''' </summary>
    Public ReadOnly Property HistoryID() As String
        Get
            Return m_HistoryId
        End Get
    End Property
    ''' <summary>
    ''' Return the Filename for this scheduled export.
    ''' </summary>
    Public ReadOnly Property ScheduleHistoryFileName() As String
        Get
            ' Both parts are set only during DoExport: the name at its start and the type by
            ' GetDestinationFileName. Before an export this returns just ".". For a report
            ' Sales.rpt exported to PDF it gives 'Sales_' plus the timestamp plus '.pdf'.
            Return m_ReportHistoryName & "." & m_FileType
        End Get
    End Property
    ''' <summary>
    ''' Returns the exported filetype (XLS, PDF, RPT etc)
    ''' </summary>
    Public ReadOnly Property FileType() As String
        Get
            ' Empty until GetDestinationFileName runs. It is left unchanged for an export type
            ' that method has no case for.
            Return m_FileType
        End Get
    End Property
    ''' <summary>
    ''' Returns the time the export started
    ''' </summary>
    Public ReadOnly Property ExportStartTime() As DateTime
        Get
            Return m_ExportStartTime
        End Get
    End Property
    ''' <summary>
    ''' Returns the time the export finished
    ''' </summary>
    Public ReadOnly Property ExportEndTime() As DateTime
        Get
            Return m_ExportEndTime
        End Get
    End Property
    ''' <summary>
    ''' Returns the execution time between the ExportEndTime and ExportStartTime
    ''' </summary>
    Public ReadOnly Property ExportExecutionTime() As String
        Get
            ' Both times are set by DoExport, the end time in its Finally block, so the span means
            ' something only after DoExport returns. A run of 83.5 seconds prints as
            ' 00:01:23.5000000.
            Dim elapsedTime As TimeSpan = ExportEndTime.Subtract(ExportStartTime)
            Return elapsedTime.ToString()
        End Get
    End Property

    Public ReadOnly Property ScheduleJobMessage() As String
        Get
            ' Returns the shared error text built by LogExceptions. Either job constructor resets
            ' it to empty; otherwise it keeps growing with every logged failure in the process.
            Return _exportErrorMsg
        End Get
    End Property

    ''' <summary>
    ''' Folder name passed to row security. FolderID, not this name, is used to build the report
    ''' path.
    ''' </summary>
    Private _Folder As String
    Private _FolderID As Integer
    Private _Report As String
    Private _RoleID As Integer
    Private _Role As String

    Private _MailFrom As String
    Private _MailSubject As String
    Private _MailBody As String
    ''' <summary>
    ''' Set by the caller before DoExport. When the job uses each user in role, it selects the user
    ''' for row security and for the email address. It is also passed to EmailReport for non-alert
    ''' mail.
    ''' </summary>
    Private _UserIDFromRole As Integer

    ''' <summary>
    ''' When True, DoExport fills report parameters by position from the three external values
    ''' instead of the job's stored parameters. A non-blank externalParamsEmail then replaces the
    ''' recipients.
    ''' </summary>
    Private _IsExternalParamsEnabled As Boolean
    Private _externalParams1Name As String
    Private _externalParams1Value As String
    Private _externalParams2Name As String
    Private _externalParams2Value As String
    Private _externalParams3Name As String
    Private _externalParams3Value As String
    Private _externalParamsEmail As String

    ''' <summary>
    ''' The folder of the report to be exported
    ''' </summary>
    Public Property Folder() As String
        Get
            Return _Folder
        End Get
        Set(ByVal Value As String)
            _Folder = Value
        End Set
    End Property
    ''' <summary>
    ''' The foldrid of the report to be exported
    ''' </summary>
    Public Property FolderID() As Integer
        Get
            Return _FolderID
        End Get
        Set(ByVal Value As Integer)
            _FolderID = Value
        End Set
    End Property
    ''' <summary>
    ''' The report to be exported
    ''' </summary>
    Public Property Report() As String
        Get
            Return _Report
        End Get
        Set(ByVal Value As String)
            _Report = Value
        End Set
    End Property

    ''' <summary>
    ''' The role used to export
    ''' </summary>
    Public Property RoleID() As Integer
        Get
            Return _RoleID
        End Get
        Set(ByVal Value As Integer)
            _RoleID = Value
        End Set
    End Property
    ''' <summary>
    ''' The role used to export and no sent to...
    ''' </summary>
    Public Property Role() As String
        Get
            Return _Role
        End Get
        Set(ByVal Value As String)
            _Role = Value
        End Set
    End Property

    ''' <summary>
    ''' Type of export (pdf, xls, ...)
    ''' </summary>
    ''' <value>0=Undefined,1=CrystalReport,2=PDF,3=XLS,4=CSV,5=TEXT,6=Word,7=Text (tab separated),8=rich text,9=XLS (Data),10=editable rich text</value>
    Public Property OutputTypeId() As Integer
        Get
            Return m_OutputTypeId
        End Get
        Set(ByVal Value As Integer)
            m_OutputTypeId = Value
            ' Recomputes m_ExportType on every set, so the enum used by DoExport and
            ' GetDestinationFileName always matches the numeric id.
            SetExportType()
        End Set
    End Property
    ''' <summary>
    ''' Set the email adress where the email has been sent to
    ''' </summary>
    Public Property SendMailTo() As String
        Get
            Return m_SendMailTo
        End Get
        Set(ByVal Value As String)
            m_SendMailTo = Value
        End Set
    End Property

    Public ReadOnly Property DestinationFileName() As String
        Get
            Return m_DestinationFileName
        End Get
    End Property
    Public ReadOnly Property WasExported() As Boolean
        Get
            Return m_WasExported
        End Get
    End Property
    Public ReadOnly Property IsAlertReport() As Boolean
        Get
            Return m_IsAlertReport
        End Get
    End Property
    Public ReadOnly Property IsEmailReport() As Boolean
        Get
            Return m_IsEmailReport
        End Get
    End Property
    Public Property MailFrom() As String
        Get
            Return _MailFrom
        End Get
        Set(ByVal Value As String)
            _MailFrom = Value
        End Set
    End Property
    Public Property MailSubject() As String
        Get
            Return _MailSubject
        End Get
        Set(ByVal Value As String)
            _MailSubject = Value
        End Set
    End Property
    Public Property MailBody() As String
        Get
            Return _MailBody
        End Get
        Set(ByVal Value As String)
            _MailBody = Value
        End Set
    End Property

    ''' <summary>
    ''' TRUE if this is an AlertReport AND if any records were selected (by this export).
    ''' </summary>
    Public ReadOnly Property AlertReportRecordsFound() As Boolean
        Get
            Return m_AlertReportRecordsFound
        End Get
    End Property
    ''' <summary>
    ''' Indicates if the Report should be emmailed.
    ''' </summary>
    ''' <remarks>Controls if a report is emailed after export. Not used to indicate IF the export shouldB triggerd by mail</remarks>
    Public Property EmailOutput() As Boolean
        Get
            Return m_EmailOutput
        End Get
        Set(ByVal Value As Boolean)
            m_EmailOutput = Value
        End Set
    End Property

    Public ReadOnly Property useUserID() As Boolean
        Get
            Return _useUserID
        End Get
    End Property
    ''' <summary>
    ''' The UserID of the  user to use to export the Report and get them the right records
    ''' </summary>
    Public Property UserIDFromRole() As Integer
        Get
            Return _UserIDFromRole
        End Get
        Set(ByVal Value As Integer)
            _UserIDFromRole = Value
        End Set
    End Property

    ''' <summary>
    ''' Is the external Parameter enbled
    ''' </summary>
    Public Property IsExternalParamsEnabled() As Boolean
        Get
            Return _IsExternalParamsEnabled
        End Get
        Set(ByVal Value As Boolean)
            _IsExternalParamsEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Name of external Parameter 1
    ''' </summary>
    Public Property externalParams1Name() As String
        Get
            Return _externalParams1Name
        End Get
        Set(ByVal Value As String)
            _externalParams1Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Value of external Parameter 1
    ''' </summary>
    Public Property externalParams1Value() As String
        Get
            Return _externalParams1Value
        End Get
        Set(ByVal Value As String)
            _externalParams1Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Name of external Parameter 2
    ''' </summary>
    Public Property externalParams2Name() As String
        Get
            Return _externalParams2Name
        End Get
        Set(ByVal Value As String)
            _externalParams2Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Value of external Parameter 2
    ''' </summary>
    Public Property externalParams2Value() As String
        Get
            Return _externalParams2Value
        End Get
        Set(ByVal Value As String)
            _externalParams2Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Name of external Parameter 3
    ''' </summary>
    Public Property externalParams3Name() As String
        Get
            Return _externalParams3Name
        End Get
        Set(ByVal Value As String)
            _externalParams3Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Value of external Parameter 3
    ''' </summary>
    Public Property externalParams3Value() As String
        Get
            Return _externalParams3Value
        End Get
        Set(ByVal Value As String)
            _externalParams3Value = Value
        End Set
    End Property


    ''' <summary>
    ''' Email address of report to be sendt to
    ''' </summary>
    Public Property externalParamsEmail() As String
        Get
            Return _externalParamsEmail
        End Get
        Set(ByVal Value As String)
            _externalParamsEmail = Value
        End Set
    End Property

#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Leaves every job-derived field at its default; only the export type is set, to Undefined.
    ''' </summary>
    Sub New()
        m_ExportType = ExportType.Undefined
    End Sub
    ''' <summary>
    ''' Create a new Scheduled Report Export Object
    ''' </summary>
    ''' <param name="ScheduleJob">The ScheduleJob</param>
    ''' <param name="AlertDetail">Alert Information</param>
    ''' <remarks>
    ''' Alert Information required to future filter the Crystal Report Data.
    ''' New Role property for this object is the role to export with and the role to deliver the report to
    ''' </remarks>
    Sub New(ByVal ScheduleJob As FenreNix.ScheduleJob, ByVal AlertDetail As AlertDetail)
        ' Reads nested objects of the job, so the job's Report, Report.Folder and Role must all be
        ' set, or this line and the following ones throw.
        Me.Folder = ScheduleJob.Report.Folder.FolderName
        Me.FolderID = ScheduleJob.Report.FolderID
        Me.Report = ScheduleJob.Report.FileName
        Me.Role = ScheduleJob.Role.Role
        Me.RoleID = ScheduleJob.RoleID
        ' The field is set directly and SetExportType is called explicitly, because the
        ' constructor bypasses the OutputTypeId setter that normally keeps the two in step.
        m_OutputTypeId = ScheduleJob.OutputTypeID
        SetExportType()
        m_JobId = ScheduleJob.ID
        m_IsEmailReport = ScheduleJob.IsEmailReport
        m_SendMailTo = ScheduleJob.SendMailTo
        Me.MailFrom = ScheduleJob.MailFrom
        Me.MailSubject = ScheduleJob.MailSubject
        Me.MailBody = ScheduleJob.MailBody
        m_IsAlertReport = ScheduleJob.IsAlertReport
        m_AlertDetail = AlertDetail
        m_SaveEmptyAlert = ScheduleJob.SaveEmptyAlert

        m_IsUnManagedReport = ScheduleJob.IsUnmanagedReport
        ' A missing output file name becomes an empty string, so the Trim call in DoExport can run
        ' without a null check.
        If Not ScheduleJob.OutputFileName Is Nothing Then
            m_UnmanagedOutputFileName = ScheduleJob.OutputFileName
        Else
            m_UnmanagedOutputFileName = ""
        End If


        Me.m_FTPHostname = ScheduleJob.FTPHostName
        Me.m_FTPUsername = ScheduleJob.FTPUserName
        Me.m_FTPPassword = ScheduleJob.FTPPassword
        Me.m_FTPRemoteFolder = ScheduleJob.FTPRemoteFolder
        Me.m_FTPFileName = ScheduleJob.FTPFileName
        Me.m_FTPPort = ScheduleJob.FTPPort
        Me.m_FTPTransferType = ScheduleJob.FTPTransferType
        Me.m_PrinterName = ScheduleJob.PrinterName

        ' Clears the error text shared by all instances, so errors logged before this job was
        ' created are not reported as this job's.
        _exportErrorMsg = ""

        m_ScheduledJob = ScheduleJob
    End Sub
    ''' <summary>
    ''' Create a new Scheduled Report Export Object
    ''' </summary>
    ''' <param name="ScheduleJob">The ScheduleJob</param>
    ''' <remarks>
    ''' New Role property for this object is the role to export with and the role to deliver the report to
    ''' </remarks>
    Sub New(ByVal ScheduleJob As FenreNix.ScheduleJob)
        ' Same copying as the alert constructor, except that m_AlertDetail is left Nothing. An
        ' alert report built this way gets no extra selection criteria.
        Me.Folder = ScheduleJob.Report.Folder.FolderName
        Me.FolderID = ScheduleJob.Report.FolderID
        Me.Report = ScheduleJob.Report.FileName
        Me.Role = ScheduleJob.Role.Role
        Me.RoleID = ScheduleJob.RoleID
        m_OutputTypeId = ScheduleJob.OutputTypeID
        SetExportType()
        m_JobId = ScheduleJob.ID
        m_IsEmailReport = ScheduleJob.IsEmailReport
        m_SendMailTo = ScheduleJob.SendMailTo
        Me.MailFrom = ScheduleJob.MailFrom
        Me.MailSubject = ScheduleJob.MailSubject
        Me.MailBody = ScheduleJob.MailBody
        m_IsAlertReport = ScheduleJob.IsAlertReport
        m_SaveEmptyAlert = ScheduleJob.SaveEmptyAlert

        m_IsUnManagedReport = ScheduleJob.IsUnmanagedReport
        If Not ScheduleJob.OutputFileName Is Nothing Then
            m_UnmanagedOutputFileName = ScheduleJob.OutputFileName
        Else
            m_UnmanagedOutputFileName = ""
        End If


        Me.m_FTPHostname = ScheduleJob.FTPHostName
        Me.m_FTPUsername = ScheduleJob.FTPUserName
        Me.m_FTPPassword = ScheduleJob.FTPPassword
        Me.m_FTPRemoteFolder = ScheduleJob.FTPRemoteFolder
        Me.m_FTPFileName = ScheduleJob.FTPFileName
        Me.m_FTPPort = ScheduleJob.FTPPort
        Me.m_FTPTransferType = ScheduleJob.FTPTransferType
        Me.m_PrinterName = ScheduleJob.PrinterName

        _exportErrorMsg = ""

        m_ScheduledJob = ScheduleJob
    End Sub
    ''' <summary>
    ''' Export the defined Report
    ''' </summary>
    Public Sub DoExport()
        'Set this on first
        Me.m_ExportStartTime = DateTime.Now()
        'Create new ID for this history entry
        m_HistoryId = Guid.NewGuid.ToString
        'Create new HistoryReportName
        Dim dateVal As String
        ' Timestamp down to hundredths of a second: year_month_day, a space, then hours, minutes,
        ' seconds and hundredths. This one string names both the output file and the history
        ' entry.
        dateVal = DateTime.Now().ToString("yyyy_MM_dd HHmmssff")
        ' For Report 'Sales.rpt', RemoveRptExtension returns 'Sales', so the history name becomes
        ' 'Sales_' followed by the timestamp.
        m_ReportHistoryName = String.Format("{0}_{1}", RemoveRptExtension(), dateVal)

        'Used for error handling
        Dim ErrorFound As Boolean = False
        ' Declared outside the Try so the Finally block can close and dispose it whether or not
        ' loading succeeded.
        Dim oCrystalReport As ReportDocument = Nothing

        ' Loaded once per export; only its UseRowSecurity flag is read here.
        Dim ReportConstant As FenreNix.ReportConstant = FenreNix.ReportConstant.GetReportConstant()

        Try
            ' The full path is the BasePath app setting, then ReportFolders, then the folder chain
            ' of FolderID joined with backslashes, then the report file name.
            Dim crystalReportPath As String = String.Format("{0}\ReportFolders\{1}\{2}", System.Configuration.ConfigurationManager.AppSettings.Get("BasePath"), FenreNix.DocumentFolder.GetFullFolderPath(Me.FolderID, False, "\"), Me.Report)
            ' Trace output is written only when tracing is on. Each trace block opens its own log
            ' and closes it again.
            If IsTraceLogOn() Then
                Dim Logger As New EVSATOLog()
                Logger.WriteComment("Starting Report Export")
                Logger.WriteEntry("CrystalReportExport.DoExport()", "JobID", m_JobId)
                Logger.WriteEntry("CrystalReportExport.DoExport()", "Folder", Me.Folder)
                Logger.WriteEntry("CrystalReportExport.DoExport()", "Report", Me.Report)
                Logger.WriteEntry("CrystalReportExport.DoExport()", "Role", Me.Role)
                Logger.WriteEntry("CrystalReportExport.DoExport()", "ReportPath", crystalReportPath)
                Logger.WriteComment("Open the Crystal File")
                Logger.Close()
            End If
            Try
                oCrystalReport = New CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' Opens a temporary copy of the report file rather than the file itself, then
                ' refreshes its data. Any failure here sets ErrorFound, and everything up to the
                ' Finally block is skipped.
                oCrystalReport.Load(crystalReportPath, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                oCrystalReport.Refresh()

            Catch ex As Exception
                LogExceptions(ex, "Could not open Crystal Report File")
                ErrorFound = True
            End Try
            'Proceed only if last step was successful
            If Not ErrorFound Then

                'Log in to the report
                CR.CrystalReportHelper.DoDBLogIn(oCrystalReport.Database.Tables, m_ScheduledJob.ReportID, "")

                ' Subreports need their own database login. Both login calls use the job's report
                ' id and run before HasRecords or the export read any data.
                CR.CrystalReportHelper.SetDBLoginForSubReports(oCrystalReport, m_ScheduledJob.ReportID)

                'Export Crystal Report.
                If ReportConstant.UseRowSecurity Then
                    'Apply row security to existing selection criteria
                    If IsTraceLogOn() Then
                        Dim Logger As New EVSATOLog()
                        Logger.WriteComment("Apply Row Security")
                        Logger.WriteComment("Current Formula: " & oCrystalReport.RecordSelectionFormula)
                        Logger.Close()
                    End If

                    'UserIDFromReport from Role Statement is replacing the query from the report in ds
                    Dim roleUser As User
                    ' With UseEachUserInRole, the row filter is built for the single user in
                    ' UserIDFromRole and includes that user's login. Otherwise it is built from
                    ' the role id as text. In both cases the current formula is passed in and the
                    ' result replaces it.
                    If m_ScheduledJob.UseEachUserInRole = True Then
                        ' The user is looked up by id only so its UserLogin can be passed to the
                        ' row security filter.
                        roleUser = User.GetUserByID(UserIDFromRole)

                        Dim rowSecurity As New ReportRowSecurity(oCrystalReport.Database.Tables, Folder, UserIDFromRole, oCrystalReport.RecordSelectionFormula, roleUser.UserLogin)
                        oCrystalReport.RecordSelectionFormula = rowSecurity.GetRowSecurity()
                    Else
                        Dim rowSecurity As New ReportRowSecurity(oCrystalReport.Database.Tables, Folder, RoleID.ToString, oCrystalReport.RecordSelectionFormula)
                        oCrystalReport.RecordSelectionFormula = rowSecurity.GetRowSecurity()
                    End If


                End If

                'Filter Report for Alert Report to include only the new records
                If m_IsAlertReport Then
                    Dim AlertReportCriteria As String

                    AlertReportCriteria = ""
                    ' The criteria come from the alert detail given to the constructor. The
                    ' constructor without one leaves them empty.
                    If m_AlertDetail IsNot Nothing Then
                        AlertReportCriteria = m_AlertDetail.GetSelectionCriteria(oCrystalReport.Database.Tables)
                    End If

                    If IsTraceLogOn() Then
                        Dim Logger As New EVSATOLog()
                        Logger.WriteComment("Add selection criteria for alert report.")
                        Logger.WriteEntry("CrystalReportExport()", "ExistingSelectionCriteria", oCrystalReport.RecordSelectionFormula)
                        Logger.WriteEntry("CrystalReportExport()", "AlertReportCriteria", AlertReportCriteria)
                        Logger.Close()
                    End If
                    'Add the condition
                    If oCrystalReport.RecordSelectionFormula.Length > 0 Then
                        ' Row security has already been applied, so the alert criteria are ANDed
                        ' onto the secured formula. A formula F and criteria C become ' (F) AND
                        ' C'; an empty formula becomes just ' C'.
                        oCrystalReport.RecordSelectionFormula = String.Format(" ({0}) AND {1}", oCrystalReport.RecordSelectionFormula, AlertReportCriteria)
                    Else
                        oCrystalReport.RecordSelectionFormula = String.Concat(" ", AlertReportCriteria)
                    End If

                    If IsTraceLogOn() Then
                        Dim Logger As New EVSATOLog()
                        Logger.WriteEntry("CrystalReportExport()", "CombinedSelectionCriteria", oCrystalReport.RecordSelectionFormula)
                        Logger.Close()
                    End If

                End If

                'Set the parameter values
                If IsTraceLogOn() Then
                    Dim Logger As New EVSATOLog()
                    Logger.WriteComment("Start Set parameter values")
                    Logger.Close()

                End If

                ' External parameters replace the stored job parameters entirely; only one of the
                ' two fillers runs.
                If IsExternalParamsEnabled Then
                    SetExternalParameterValues(oCrystalReport)
                Else
                    SetParameterValues(oCrystalReport)
                End If

                If IsTraceLogOn() Then
                    Dim Logger As New EVSATOLog()
                    Logger.WriteComment("End Set parameter values")
                    Logger.Close()
                End If

                'Check if Alert Report has records to be selected after we set the parameters
                If m_IsAlertReport Then
                    Try
                        ' HasRecords runs the query with the selection formula and parameters now
                        ' in place. If it throws, the export is skipped and WasExported stays
                        ' False.
                        If oCrystalReport.HasRecords() Then
                            m_AlertReportRecordsFound = True
                        Else
                            m_AlertReportRecordsFound = False
                        End If
                    Catch ex As Exception
                        LogExceptions(ex, "Could not determine if the Alert Report had records.")
                        m_WasExported = False
                        ErrorFound = True
                    End Try
                End If

                'Proceed only if last step was successful
                If Not ErrorFound Then

                    ' Also sets m_FileType, so FileType and ScheduleHistoryFileName are valid only
                    ' from here on.
                    m_DestinationFileName = GetDestinationFileName()
                    'Do the Export.
                    Try

                        ' Each ExportType is mapped to one Crystal export format and written to
                        ' the destination path. Excel and ExcelData both produce .xls files, the
                        ' first through the Excel format and the second through the ExcelRecord
                        ' format.
                        Select Case m_ExportType
                            Case ExportType.CrystalReport
                                oCrystalReport.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.CrystalReport, m_DestinationFileName)
                            Case ExportType.PDF
                                oCrystalReport.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.PortableDocFormat, m_DestinationFileName)
                            Case ExportType.Excel
                                oCrystalReport.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.Excel, m_DestinationFileName)
                            Case ExportType.CSV
                                oCrystalReport.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.CharacterSeparatedValues, m_DestinationFileName)
                            Case ExportType.Text
                                oCrystalReport.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.Text, m_DestinationFileName)
                            Case ExportType.TabSeparated
                                oCrystalReport.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.TabSeperatedText, m_DestinationFileName)
                            Case ExportType.Word
                                oCrystalReport.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.WordForWindows, m_DestinationFileName)
                            Case ExportType.ExcelData
                                oCrystalReport.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.ExcelRecord, m_DestinationFileName)
                            Case ExportType.RichText
                                oCrystalReport.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.RichText, m_DestinationFileName)
                            Case ExportType.EditableRTF
                                oCrystalReport.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.EditableRTF, m_DestinationFileName)
                            Case ExportType.XML
                                oCrystalReport.ExportToDisk(CrystalDecisions.[Shared].ExportFormatType.Xml, m_DestinationFileName)
                        End Select
                        ' Reached only if ExportToDisk did not throw. Every later delivery step
                        ' checks this flag.
                        m_WasExported = True
                    Catch ex As Exception
                        LogExceptions(ex, "Error exporting the report.")
                        m_WasExported = False
                        ErrorFound = True
                    End Try

                    If IsTraceLogOn() Then
                        Dim Logger As New EVSATOLog()
                        Logger.WriteEntry("CrystalReportExport.DoExport()", "Was Exported", m_WasExported)
                        Logger.WriteEntry("CrystalReportExport.DoExport()", "Is Unmanaged Report", m_IsUnManagedReport)
                        Logger.WriteEntry("CrystalReportExport.DoExport()", "Output File Name", m_DestinationFileName)
                        Logger.Close()
                    End If

                    'Place the file in the correct folder. Not being done through the Datalayer.
                    If (m_WasExported = True And m_IsUnManagedReport = True) Then
                        If m_UnmanagedOutputFileName.Trim.Length > 0 Then
                            'If the output file has the "[DATE]" variable in the name, then replace "[DATE]" with the 
                            'current system date.
                            If m_UnmanagedOutputFileName.Contains("[DATE]") Then
                                Dim fileDate As String
                                ' ToShortDateString follows the current culture, so the separators
                                ' vary. Both slash kinds become dashes, turning a d/m/yyyy form
                                ' into d-m-yyyy.
                                fileDate = Now().ToShortDateString
                                'No backslashes or forward slashes or it will mess up the path, so replace with a dash.
                                fileDate = fileDate.Replace("\", "-")
                                fileDate = fileDate.Replace("/", "-")
                                ' Replaces every [DATE] occurrence in the field itself, so the
                                ' resolved name stays in m_UnmanagedOutputFileName for any later
                                ' use on this instance.
                                m_UnmanagedOutputFileName = m_UnmanagedOutputFileName.Replace("[DATE]", fileDate)
                            End If

                            If IsTraceLogOn() Then
                                Dim Logger As New EVSATOLog()
                                Logger.WriteComment("Begin Unmanaged Output ")
                                Logger.WriteEntry("CrystalReportExport.DoExport()", "Unmanaged Output File Name", m_UnmanagedOutputFileName)
                                Logger.Close()
                            End If
                            Try
                                ' Overwrites an existing file at the target because the overwrite
                                ' flag is True.
                                File.Copy(m_DestinationFileName, m_UnmanagedOutputFileName, True)
                            Catch ex As Exception
                                LogExceptions(ex, String.Format("Error writing the document to the unmanaged folder ({0})", m_UnmanagedOutputFileName))
                                ErrorFound = True
                            End Try

                        End If
                    End If

                    'FTP Output
                    If m_WasExported = True Then
                        ' FTP is attempted only when a host name is set. Len treats Nothing as
                        ' zero, so a missing host also skips it.
                        If Len(m_FTPHostname) > 0 Then
                            Dim strFTPFileName As String = ""
                            If m_FTPFileName.Trim.Length > 0 Then
                                strFTPFileName = m_FTPFileName
                            Else
                                ' The default remote name is the history name plus the file type,
                                ' for example 'Sales_' followed by the timestamp and '.pdf'.
                                strFTPFileName = String.Format("{0}.{1}", m_ReportHistoryName, m_FileType)
                            End If
                            ' Declared before the Try so the Catch can close a connection that was
                            ' opened before the failure.
                            Dim scftp As EnterpriseDT.Net.Ftp.SecureFTPConnection = Nothing
                            Try

                                If IsTraceLogOn() Then
                                    Dim Logger As New EVSATOLog()
                                    Logger.WriteComment("Before FTP Connect")
                                    Logger.Close()
                                End If

                                scftp = New EnterpriseDT.Net.Ftp.SecureFTPConnection()
                                scftp.LicenseOwner = "ExampleLicensee"
                                scftp.LicenseKey = "YOUR-LICENSE-KEY"
                                scftp.ServerAddress = m_FTPHostname
                                scftp.UserName = m_FTPUsername
                                scftp.Password = m_FTPPassword

                                ' The protocol comes from a per-job schedule option rather than a
                                ' field. Only the value 'sftp' selects SFTP; anything else,
                                ' including no value, selects plain FTP.
                                Dim getFTPType As String = ScheduleOption.GetOptionValueByJobIDAndDescription(m_JobId, "FTPType")

                                Select Case getFTPType
                                    Case "standard"
                                        scftp.Protocol = EnterpriseDT.Net.Ftp.FileTransferProtocol.Ftp
                                    Case "sftp"
                                        scftp.Protocol = EnterpriseDT.Net.Ftp.FileTransferProtocol.SFtp
                                    Case Else
                                        scftp.Protocol = EnterpriseDT.Net.Ftp.FileTransferProtocol.Ftp
                                End Select

                                If m_FTPTransferType.Trim.Length > 0 Then
                                    If m_FTPTransferType = "BINARY" Then
                                        scftp.TransferType = EnterpriseDT.Net.Ftp.FTPTransferType.Binary
                                    Else
                                        scftp.TransferType = EnterpriseDT.Net.Ftp.FTPTransferType.Ascii
                                    End If
                                Else
                                    scftp.TransferType = EnterpriseDT.Net.Ftp.FTPTransferType.Binary
                                End If

                                ' Passive mode, with the port taken from the job. Connect opens
                                ' the session before the directory change and the upload.
                                scftp.ConnectMode = EnterpriseDT.Net.Ftp.FTPConnectMode.PASV
                                scftp.ServerPort = m_FTPPort
                                scftp.Connect()

                                'Check the remote folder description and do a change to the folder if one is defined. Make
                                'sure to strip out the preceding slash if one is there.
                                If m_FTPRemoteFolder.Trim.Length > 0 Then
                                    ' One leading slash is removed from the field itself, so
                                    ' '/out' becomes 'out'. A bare '/' becomes empty, and the
                                    ' working directory is then left as it is.
                                    If m_FTPRemoteFolder.StartsWith("/") Then
                                        m_FTPRemoteFolder = m_FTPRemoteFolder.Remove(0, 1)
                                        If m_FTPRemoteFolder.Trim.Length > 0 Then
                                            scftp.ChangeWorkingDirectory(m_FTPRemoteFolder)
                                        End If
                                    Else
                                        scftp.ChangeWorkingDirectory(m_FTPRemoteFolder)
                                    End If
                                End If
                                ' Uploads the local output file under strFTPFileName into the
                                ' current remote directory.
                                scftp.UploadFile(m_DestinationFileName, strFTPFileName)

                                If IsTraceLogOn() Then
                                    Dim Logger As New EVSATOLog()
                                    Logger.Close()
                                End If

                                ' Closes the connection on success; the Catch below closes it on
                                ' failure.
                                scftp.Close()
                            Catch ex As Exception
                                ' Close is attempted in its own Try, so an error while closing
                                ' cannot replace the original exception, which is logged next.
                                Try
                                    If scftp IsNot Nothing Then
                                        scftp.Close()
                                    End If
                                Catch
                                End Try
                                LogExceptions(ex, "Could not FTP the report to the remote location.")
                                ErrorFound = True
                            End Try
                        End If
                    End If

                    'Printer
                    If m_WasExported Then
                        If Len(m_PrinterName) > 0 Then
                            If IsTraceLogOn() Then
                                Dim Logger As New EVSATOLog()
                                Logger.WriteComment("Printing to - " & m_PrinterName)
                                Logger.Close()
                            End If
                            ' The PrintMethod setting chooses how to print. Exactly
                            ' 'CrystalReportsEngine' prints from the still-open report document.
                            ' Any other value hands the exported file to an external reader
                            ' program.
                            Dim printMethod As String = ReadDorvenoConfig("PrintMethod")
                            If (printMethod = "CrystalReportsEngine") Then
                                Try
                                    oCrystalReport.PrintOptions.PrinterName = Me.m_PrinterName
                                    ' One copy, collated, with start and end page both 0.
                                    oCrystalReport.PrintToPrinter(1, True, 0, 0)
                                Catch ex As Exception
                                    LogExceptions(ex, "Could not print the report to the defined printer using the Crystal Reports Engine.")
                                    ErrorFound = True
                                End Try
                            Else
                                Try
                                    Dim startinfo As New System.Diagnostics.ProcessStartInfo
                                    Dim pdfReader As String = ReadDorvenoConfig("AdobeLocation")
                                    ' A missing reader executable is only logged. Process.Start is
                                    ' still attempted, and its failure is caught below.
                                    If Not My.Computer.FileSystem.FileExists(pdfReader) Then
                                        Dim Logger As New EVSATOLog()
                                        Logger.WriteComment("The Adobe Reader was NOT found.  Location: (" & pdfReader & ")")
                                        Logger.Close()
                                    End If
                                    ' The file path and the printer name are each wrapped in
                                    ' double quotes (Chr 34), so names with spaces stay single
                                    ' arguments.
                                    Dim pdfFileInfo As String = "/h /t " & Chr(34) & m_DestinationFileName & Chr(34) & " " & Chr(34) & m_PrinterName & Chr(34)
                                    startinfo.FileName = pdfReader
                                    startinfo.Arguments = pdfFileInfo
                                    startinfo.WindowStyle = ProcessWindowStyle.Hidden
                                    startinfo.CreateNoWindow = True
                                    ' The process is started with a hidden window and is not
                                    ' waited for, so errors inside the reader are not seen here.
                                    startinfo.UseShellExecute = True
                                    System.Diagnostics.Process.Start(startinfo)
                                Catch ex As Exception
                                    LogExceptions(ex, "Could not print the pdf to the defined printer using Adobe Reader.")
                                    ErrorFound = True
                                End Try
                            End If
                        End If
                    End If

                    'Email
                    If (m_WasExported = True And m_IsEmailReport = True) Then
                        ' Email needs three flags: WasExported, IsEmailReport from the job, and
                        ' EmailOutput, which a caller can clear to export without mailing.
                        If EmailOutput Then
                            If IsTraceLogOn() Then
                                Dim Logger As New EVSATOLog()
                                Logger.WriteComment("Begin Email ")
                                Logger.WriteEntry("CrystalReportExport.DoExport()", "Output File Name", m_DestinationFileName)
                                Logger.WriteEntry("CrystalReportExport.DoExport()", "Each User In Role", m_ScheduledJob.UseEachUserInRole.ToString)
                                Logger.Close()
                            End If
                            'Alerting (WithAlertDetail Constructor)
                            If m_IsAlertReport Then
                                If m_AlertReportRecordsFound = True Then
                                    ' Alert reports with records are mailed with user id 0, not
                                    ' UserIDFromRole.
                                    EmailReport(m_ScheduledJob, m_DestinationFileName, 0)
                                Else
                                    'Set up Message First
                                    m_SendMailTo = "Alert Report - No Data Selected"
                                    ' With no records nothing is mailed, and m_SendMailTo now
                                    ' holds a status text. The file is deleted unless the job
                                    ' keeps empty alerts, in which case DestinationFileName still
                                    ' names the existing file.
                                    If Not m_SaveEmptyAlert Then
                                        Dim fileCheck As New FileInfo(m_DestinationFileName)
                                        If fileCheck.Exists Then
                                            fileCheck.Delete()
                                        End If
                                    End If
                                End If
                            Else
                                ' A non-blank external email replaces the job's list, both on the
                                ' job object and in m_SendMailTo, but only when the job's list is
                                ' not Nothing.
                                If IsExternalParamsEnabled Then
                                    If externalParamsEmail.Trim.Length > 0 Then
                                        If Not m_ScheduledJob.SendMailTo Is Nothing Then
                                            m_ScheduledJob.SendMailTo = externalParamsEmail
                                            m_SendMailTo = externalParamsEmail
                                        End If
                                    End If
                                End If
                                'Do scheduled, but not an alert report, so email the output to the Role
                                If m_ScheduledJob.UseRoleForEmail Then
                                    Dim userBll As FenreNix.User
                                    ' In per-user mode, the recipients are the job's list plus
                                    ' this user's email, joined with ';'. A list 'A' and a user
                                    ' email 'B' give 'A;B'; an empty list gives just 'B'.
                                    If m_ScheduledJob.UseEachUserInRole = True Then
                                        'All we need to do here is add the email address of the user this report is exported for
                                        userBll = New FenreNix.User
                                        userBll = User.GetUserByID(UserIDFromRole)

                                        m_SendMailTo = m_ScheduledJob.SendMailTo
                                        If m_SendMailTo.Trim.Length > 0 Then
                                            m_SendMailTo &= ";" & userBll.Email
                                        Else
                                            m_SendMailTo = userBll.Email
                                        End If
                                    Else
                                        Dim usrListBll As List(Of FenreNix.User)
                                        Dim emailListStarted As Boolean = False
                                        ' In role mode, the job's list is copied in only when the
                                        ' first user with a non-blank email is met, and each such
                                        ' email is then appended with ';'. If no user in the role
                                        ' has an email, m_SendMailTo keeps whatever it held
                                        ' before.
                                        usrListBll = User.GetUsersInRole(m_ScheduledJob.RoleID)
                                        For Each userBll In usrListBll
                                            If userBll.Email.Trim.Length > 0 Then
                                                If Not emailListStarted Then
                                                    m_SendMailTo = m_ScheduledJob.SendMailTo
                                                    emailListStarted = True
                                                End If
                                                If m_SendMailTo.Trim.Length > 0 Then
                                                    m_SendMailTo &= ";" & userBll.Email
                                                Else
                                                    m_SendMailTo = userBll.Email
                                                End If
                                            End If
                                        Next
                                    End If

                                End If
                                ' Called for every non-alert email, whether or not role addresses
                                ' were added, and passes the role user id.
                                EmailReport(m_ScheduledJob, m_DestinationFileName, UserIDFromRole)
                            End If
                        End If
                    End If
                End If 'All ErrorFound = False
            End If 'ErrorFound = False
        Catch ex As Exception
            ' Catches anything the inner steps did not, such as failures in login, row security or
            ' parameter setting. It logs the error and lets the Finally block run.
            LogExceptions(ex, "Error with the Report Export")
        Finally
            If Not oCrystalReport Is Nothing Then
                ' Closes and disposes the report document on every path. This happens only after
                ' printing, which needs the document open.
                oCrystalReport.Close()
                oCrystalReport.Dispose()
            End If
            ' Forces a garbage collection after the report objects are released, then records the
            ' end time, so ExportEndTime is set even when the export failed.
            GC.Collect()
            m_ExportEndTime = DateTime.Now()
        End Try


    End Sub
#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Set the ExportType based on OutputTypeId
    ''' </summary>
    Private Sub SetExportType()
        ' Ids 1 to 10 map to the matching export type. Any other id, including 0 and negative
        ' values, gives Undefined.
        Select Case m_OutputTypeId
            Case 1
                m_ExportType = ExportType.CrystalReport
            Case 2
                m_ExportType = ExportType.PDF
            Case 3
                m_ExportType = ExportType.Excel
            Case 4
                m_ExportType = ExportType.CSV
            Case 5
                m_ExportType = ExportType.Text
            Case 6
                m_ExportType = ExportType.Word
            Case 7
                m_ExportType = ExportType.TabSeparated
            Case 8
                m_ExportType = ExportType.RichText
            Case 9
                m_ExportType = ExportType.ExcelData
            Case 10
                m_ExportType = ExportType.EditableRTF
            Case Else
                m_ExportType = ExportType.Undefined
        End Select
    End Sub
    ''' <summary>
    ''' Available export types
    ''' </summary>
    Private Enum ExportType
        ''' <summary>
        ''' Members take the values 0 to 11 in this order. SetExportType maps ids by name, so these
        ''' values need not match OutputTypeId, although for 1 to 10 they do.
        ''' </summary>
        Undefined
        CrystalReport
        PDF
        Excel
        CSV
        Text
        Word
        TabSeparated
        RichText
        ExcelData
        EditableRTF
        XML
    End Enum
    ''' <summary>
    ''' Shared by all instances: every failure logged by any export in the process is appended here
    ''' until a job constructor resets it.
    ''' </summary>
    Private Shared _exportErrorMsg As String = ""
    ''' <summary>
    ''' Log Exceptions and trace log if enabled
    ''' </summary>
    Private Shared Sub LogExceptions(ByVal MyException As Exception, ByVal Comment As String)
        ' The whole body is inside a Try with an empty Catch, so an error while logging never
        ' escapes into DoExport's own error handling.
        Try
            'Trace logging
            Dim innerErr As Exception
            Dim innerExceptions As String = ""
            Dim Logger As New EVSATOLog()
            Logger.WriteComment(Comment)
            ' The message is built as 'Comment  Exception: message  ', with two spaces after each
            ' part, followed by the inner chain when there is one.
            CrystalReportExport._exportErrorMsg &= Comment & "  "
            Logger.WriteEntry("CrystalReportExport.DoExport()", "Exception", MyException.Message)
            CrystalReportExport._exportErrorMsg &= "Exception: " & MyException.Message & "  "

            innerErr = MyException.InnerException
            ' Walks the whole InnerException chain, adding each level's message and source
            ' separated by blank lines. One inner level gives two line breaks, 'Inner Exception: '
            ' and its message, two more line breaks, then 'Source: ' and its source.
            Do While innerErr IsNot Nothing
                innerExceptions &= String.Format("{0}{0}Inner Exception: {1}{0}{0}Source: {2}", vbCrLf, innerErr.Message, innerErr.Source)
                innerErr = innerErr.InnerException
            Loop
            Logger.WriteEntry("CrystalReportExport.DoExport()", "Inner Exception", innerExceptions)
            ' The inner text is added to the shared message only when the chain produced
            ' something. The log gets the entry even when it is empty.
            If innerExceptions.Trim.Length > 0 Then
                CrystalReportExport._exportErrorMsg &= "Inner Exception: " & innerExceptions & "  "
            End If
            Logger.WriteEntry("CrystalReportExport.DoExport()", "StackTrace", MyException.StackTrace)
            Logger.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Only add the needed parameters when the enabled param are enabled
    ''' </summary>
    ''' <param name="oCrystalReport"></param>
    Private Sub SetExternalParameterValues(ByVal oCrystalReport As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        Dim paramter As ParameterFieldDefinition
        Dim addParam As Boolean = False
        ' Counts every parameter field in report order, linked subreport ones included. That
        ' position picks which of the three external values is used: first, second or third.
        Dim paramCount As Integer = 0

        'ParameterFields
        For Each paramter In oCrystalReport.DataDefinition.ParameterFields
            paramCount += 1
            addParam = True

            ' A parameter with a report name belongs to a subreport; when it is also linked it is
            ' not set here.
            If paramter.ReportName <> "" Then
                If paramter.IsLinked Then
                    addParam = False
                End If
            End If

            If addParam Then
                Select Case paramter.DiscreteOrRangeKind
                    Case DiscreteOrRangeKind.DiscreteValue
                        ' Multi-value parameters get a one-element array built with ReDim
                        ' Preserve. At position 4 or later no case matches, and the array is
                        ' passed on as Nothing.
                        If paramter.EnableAllowMultipleValue = True Then
                            Dim paramValues() As Object = Nothing
                            Dim offset As Integer = 0

                            Select Case paramCount
                                Case 1
                                    ReDim Preserve paramValues(offset)
                                    paramValues(offset) = Me.externalParams1Value
                                    offset += 1
                                Case 2
                                    ReDim Preserve paramValues(offset)
                                    paramValues(offset) = Me.externalParams2Value
                                    offset += 1
                                Case 3
                                    ReDim Preserve paramValues(offset)
                                    paramValues(offset) = Me.externalParams3Value
                                    offset += 1
                            End Select


                            If paramter.Name.Length > 0 Then
                                CrystalReportParameter.SetParameterDiscreteWithReport(oCrystalReport, paramter.Name, paramValues, "")
                            End If
                        Else
                            ' Single-value parameters get one element. At position 4 or later that
                            ' element stays Nothing.
                            Dim paramValues(0) As Object
                            Select Case paramCount
                                Case 1
                                    paramValues(0) = Me.externalParams1Value
                                Case 2
                                    paramValues = New Object(0) {}
                                    paramValues(0) = Me.externalParams2Value
                                Case 3
                                    paramValues = New Object(0) {}
                                    paramValues(0) = Me.externalParams3Value
                            End Select

                            If paramter.Name.Length > 0 Then
                                CrystalReportParameter.SetParameterDiscreteWithReport(oCrystalReport, paramter.Name, paramValues, "")
                            End If
                        End If
                    Case DiscreteOrRangeKind.RangeValue, DiscreteOrRangeKind.DiscreteAndRangeValue
                        'Not in use for ext params

                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Use Schedule Parameters Stored in DB, which were not already used
    ''' to apply filters
    ''' </summary>
    ''' <param name="oCrystalReport">Crystal Report Document to be exported</param>
    Private Sub SetParameterValues(ByVal oCrystalReport As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        Dim colScheduleJobParameters As New List(Of ScheduleParameter)
        ' The stored values for this job are loaded once and matched to report parameters by name.
        colScheduleJobParameters = ScheduleParameter.GetScheduleParameterByJobID(m_JobId)
        Dim oScheduleJobParameter As ScheduleParameter = Nothing
        Dim paramter As ParameterFieldDefinition

        Dim AddParam As Boolean = False
        Dim ThisIsTheParameter As Boolean = False

        Dim ParamCount As Integer = 0

        'ParameterFields
        For Each paramter In oCrystalReport.DataDefinition.ParameterFields
            ParamCount = ParamCount + 1
            AddParam = True

            'reportNames - yes means we should not add, but name
            'valid is only with no reportname
            If paramter.ReportName <> "" Then
                If paramter.IsLinked Then
                    AddParam = False
                End If
            End If
            'then not a valid parameter, do nothing with it
            If AddParam = True Then
                'is our parameter
                ThisIsTheParameter = False
                ' After Exit For, the loop variable still refers to the matching stored parameter,
                ' which the value code below reads. If no name matches, ThisIsTheParameter stays
                ' False and that variable is not used.
                For Each oScheduleJobParameter In colScheduleJobParameters
                    If oScheduleJobParameter.ParameterName = paramter.Name Then
                        ThisIsTheParameter = True
                        Exit For
                    End If
                Next

                If ThisIsTheParameter = True Then
                    If IsTraceLogOn() Then
                        TraceParameterName(paramter)
                    End If
                    Select Case paramter.DiscreteOrRangeKind
                        Case DiscreteOrRangeKind.DiscreteValue
                            ' For a multi-value discrete parameter, ParameterValue is enumerated
                            ' and each item becomes one array element; three stored items give a
                            ' three-element array.
                            If paramter.EnableAllowMultipleValue = True Then
                                Dim paramValues() As Object = Nothing
                                Dim offset As Integer = 0
                                For Each avalue As Object In oScheduleJobParameter.ParameterValue
                                    If IsTraceLogOn() Then
                                        TraceSetParameterValue(avalue.ToString)
                                    End If
                                    ' ReDim Preserve grows the array by one element each pass and
                                    ' keeps the earlier items.
                                    ReDim Preserve paramValues(offset)
                                    paramValues(offset) = avalue
                                    offset += 1
                                Next

                                If paramter.Name.Length > 0 Then
                                    CrystalReportParameter.SetParameterDiscreteWithReport(oCrystalReport, paramter.Name, paramValues, "")
                                End If
                            Else
                                Dim avalue As Object
                                ' For a single-value discrete parameter, the whole ParameterValue
                                ' object is passed as the one element.
                                avalue = oScheduleJobParameter.ParameterValue
                                If IsTraceLogOn() Then
                                    TraceSetParameterValue(avalue.ToString)
                                End If
                                Dim paramValues(0) As Object
                                paramValues(0) = avalue

                                If paramter.Name.Length > 0 Then
                                    CrystalReportParameter.SetParameterDiscreteWithReport(oCrystalReport, paramter.Name, paramValues, "")
                                End If
                            End If

                        Case DiscreteOrRangeKind.RangeValue, DiscreteOrRangeKind.DiscreteAndRangeValue
                            Dim beginRange As Object = Nothing
                            Dim endRange As Object = Nothing
                            Dim paramValues() As Object = Nothing

                            If paramter.EnableAllowMultipleValue = True Then
                                'Create the Begin and End Values
                                Dim offset As Integer = 0
                                ' The loop steps by two, so a stored count of 4 gives passes for 0
                                ' and 2 and a two-element array of 'begin~end' strings.
                                For avalue As Integer = 0 To oScheduleJobParameter.ParameterValue.Count - 1 Step 2

                                    beginRange = oScheduleJobParameter.ParameterValue
                                    endRange = oScheduleJobParameter.ParameterValue

                                    If IsTraceLogOn() Then
                                        TraceSetParameterRangeValue(beginRange.ToString, endRange.ToString)
                                    End If

                                    ReDim Preserve paramValues(offset)
                                    paramValues(offset) = String.Format("{0}~{1}", beginRange, endRange)
                                    offset += 1
                                Next
                            Else
                                beginRange = oScheduleJobParameter.ParameterValue
                                endRange = oScheduleJobParameter.ParameterValue

                                If IsTraceLogOn() Then
                                    TraceSetParameterRangeValue(beginRange.ToString, endRange.ToString)
                                End If
                                ' A single range gives one 'begin~end' entry.
                                ReDim paramValues(0)
                                paramValues(0) = String.Format("{0}~{1}", beginRange, endRange)

                            End If
                            Dim IncludeB As Integer
                            Dim IncludeE As Integer

                            ' One stored IncludeValue drives both bounds: 1 makes both inclusive,
                            ' and anything else makes both exclusive.
                            IncludeB = CInt(oScheduleJobParameter.IncludeValue)
                            IncludeE = CInt(oScheduleJobParameter.IncludeValue)

                            Dim BeginBound As RangeBoundType
                            Dim EndBound As RangeBoundType

                            If IncludeB = 1 Then
                                BeginBound = RangeBoundType.BoundInclusive 'Inclusive = &H2
                            Else
                                BeginBound = RangeBoundType.BoundExclusive    'Exclusive = &H1
                            End If
                            If IncludeE = 1 Then
                                EndBound = RangeBoundType.BoundInclusive 'Inclusve = &H2
                            Else
                                EndBound = RangeBoundType.BoundExclusive  'Exclusive = &H1
                            End If

                            Try
                                ' A Nothing array is not passed on, for example when
                                ' ParameterValue had no items in the multi-value loop.
                                If paramValues IsNot Nothing AndAlso paramter.Name.Length > 0 Then
                                    CrystalReportParameter.SetParameterRangeWithReport(oCrystalReport, paramter.Name, paramValues, BeginBound, EndBound, "")
                                End If
                            Catch excRange As Exception
                                ' When tracing is on, the name was already logged before the
                                ' Select, so it is written here only when tracing is off. The
                                ' exception is always traced and not rethrown, so the export goes
                                ' on.
                                If Not IsTraceLogOn() Then
                                    TraceParameterName(paramter)
                                End If
                                TraceWriteException(excRange)
                            End Try

                    End Select
                Else
                    ' A report parameter with no stored value is set to 'no value' when its prompt
                    ' is optional. Otherwise a message is logged, whether or not tracing is on,
                    ' and the parameter is left as the report has it.
                    If paramter.IsOptionalPrompt Then
                        Dim paramValues As New ParameterValues
                        paramValues.IsNoValue = True
                        ' ApplyCurrentValues writes the empty value set directly to the parameter
                        ' definition.
                        paramter.ApplyCurrentValues(paramValues)
                    Else

                        Dim Log As New EVSATOLog()
                        Log.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "Message", "No stored parameter value found for parameter " & paramter.Name)
                        Log.Close()
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Trace Parameter Value
    ''' </summary>
    Private Shared Sub TraceSetParameterValue(ByVal Value As String)
        ' Each trace helper opens its own log, writes its entries and closes it, so it can be
        ' called from any step without a shared logger.
        Dim Logger As New EVSATOLog()
        Logger.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "ParameterValue", Value)
        Logger.Close()
    End Sub
    ''' <summary>
    ''' Trace Parameter Name
    ''' </summary>
    ''' <param name="Parameter">Parameter Definition</param>
    Private Shared Sub TraceParameterName(ByVal Parameter As ParameterFieldDefinition)
        Dim Logger As New EVSATOLog()
        Logger.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "ParameterName", Parameter.Name)
        ' The Crystal value type is logged as its integer value.
        Logger.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "CrystalDataType", CInt(Parameter.ValueType))
        Logger.Close()
    End Sub
    ''' <summary>
    ''' Trace Exception
    ''' </summary>
    ''' <param name="MyException">Exception to be traced</param>
    Private Shared Sub TraceWriteException(ByVal MyException As Exception)
        Dim Logger As New EVSATOLog()
        Logger.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "Exception", MyException.Message)
        Logger.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "StackTrace", MyException.StackTrace)
        Logger.Close()
    End Sub
    ''' <summary>
    ''' Trace Parameter Range Values
    ''' </summary>
    ''' <param name="BeginRangeValue">Begin Range Value</param>
    ''' <param name="EndRangeValue">End Range Value</param>
    Private Shared Sub TraceSetParameterRangeValue(ByVal BeginRangeValue As String, ByVal EndRangeValue As String)
        Dim LogHolder As New EVSATOLog()
        LogHolder.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "BeginRangeParameterValue", BeginRangeValue)
        LogHolder.WriteEntry("CrystalReportExport.SetParameterValues(CrystalReport)", "EndRangeParameterValue", EndRangeValue)
        LogHolder.Close()
    End Sub
    ''' <summary>
    ''' Removes the 4 characters starting at the last dot
    ''' </summary>
    ''' <returns>String without the extension</returns>
    Private Function RemoveRptExtension() As String
        ' Position of the last dot. For 'Sales.rpt' it is 5, and Remove(5, 4) cuts '.rpt' to leave
        ' 'Sales'. Without a dot, the name is returned unchanged.
        Dim filenameLength As Integer = Me.Report.LastIndexOf(".")
        If (filenameLength <> -1) Then
            Return Me.Report.Remove(filenameLength, 4)
        End If

        Return Me.Report
    End Function
    ''' <summary>
    ''' Builds the name of the output file
    ''' </summary>
    ''' <returns>String</returns>
    Private Function GetDestinationFileName() As String
        ' The path is BasePath + '\Data\ScheduledOutput\' + history name + extension, so this must
        ' run after DoExport has set m_ReportHistoryName.
        Dim destinationFileName As New StringBuilder
        'Base Folder
        destinationFileName.Append(ConfigurationManager.AppSettings("BasePath"))
        'DataPath
        destinationFileName.Append("\Data\ScheduledOutput\")

        'Filename
        destinationFileName.Append(m_ReportHistoryName)
        ' Also records the extension, without the dot, in m_FileType for the history and FTP
        ' names. Several types share an extension: Excel and ExcelData give xls, Text and
        ' TabSeparated give txt, and Word, RichText and EditableRTF give rtf.
        Select Case m_ExportType
            Case ExportType.CrystalReport
                destinationFileName.Append(".rpt")
                m_FileType = "rpt"
            Case ExportType.PDF
                destinationFileName.Append(".pdf")
                m_FileType = "pdf"
            Case ExportType.Excel
                destinationFileName.Append(".xls")
                m_FileType = "xls"
            Case ExportType.CSV
                destinationFileName.Append(".csv")
                m_FileType = "csv"
            Case ExportType.Text
                destinationFileName.Append(".txt")
                m_FileType = "txt"
            Case ExportType.TabSeparated
                destinationFileName.Append(".txt")
                m_FileType = "txt"
            Case ExportType.Word
                destinationFileName.Append(".rtf")
                m_FileType = "rtf"
            Case ExportType.ExcelData
                destinationFileName.Append(".xls")
                m_FileType = "xls"
            Case ExportType.RichText
                destinationFileName.Append(".rtf")
                m_FileType = "rtf"
            Case ExportType.EditableRTF
                destinationFileName.Append(".rtf")
                m_FileType = "rtf"
        End Select

        Return destinationFileName.ToString()
    End Function
#End Region
End Class
