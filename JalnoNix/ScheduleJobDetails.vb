' Holds the whole configuration of one scheduled job as plain properties. These cover report, role
' and frequency IDs, a date range, a start time split into hour, minute and an AM/PM string, and
' run-tracking dates. They also cover email, alert, file output, FTP, printer and history
' settings. Nothing here validates or derives a value. An instance is either built empty with the
' defaults below or filled in one call by the forty-four-argument constructor, which also sets ID,
' AddedDate, ModifiedBy and ModifiedDate inherited from DetailsBase.
Option Explicit On

Public Class ScheduleJobDetails
    Inherits DetailsBase

#Region " Properties "

    ''' <summary>
    ''' Every String field here starts as a non-Nothing value, so string methods can be called on
    ''' them after the parameterless constructor; the full constructor still stores Nothing if it is
    ''' passed Nothing.
    ''' </summary>
    Private _JobDescription As String = ""
    Public Property JobDescription() As String
        Get
            Return _JobDescription
        End Get
        Set(ByVal Value As String)
            _JobDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' ReportID, RoleID and FrequencyID default to 0; the class attaches no meaning to 0 and checks
    ''' nothing about what these IDs refer to.
    ''' </summary>
    Private _ReportID As Integer = 0
    Public Property ReportID() As Integer
        Get
            Return _ReportID
        End Get
        Set(ByVal Value As Integer)
            _ReportID = Value
        End Set
    End Property

    Private _RoleID As Integer = 0
    Public Property RoleID() As Integer
        Get
            Return _RoleID
        End Get
        Set(ByVal Value As Integer)
            _RoleID = Value
        End Set
    End Property

    Private _FrequencyID As Integer = 0
    Public Property FrequencyID() As Integer
        Get
            Return _FrequencyID
        End Get
        Set(ByVal Value As Integer)
            _FrequencyID = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing to a DateTime gives DateTime.MinValue, not a null, so an unset StartDate,
    ''' EndDate, LastExecutionDate or NextRunDate reads as MinValue, and a caller detects "unset"
    ''' only by comparing against that value.
    ''' </summary>
    Private _StartDate As DateTime = Nothing
    Public Property StartDate() As DateTime
        Get
            Return _StartDate
        End Get
        Set(ByVal Value As DateTime)
            _StartDate = Value
        End Set
    End Property

    Private _EndDate As DateTime = Nothing
    Public Property EndDate() As DateTime
        Get
            Return _EndDate
        End Get
        Set(ByVal Value As DateTime)
            _EndDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The start time is kept in three parts: this hour, StartTimeMinute and the StartTimeAmPm
    ''' text, defaulting to 12, 0 and "AM". No range is enforced, so an hour of 13 or a minute of 75
    ''' is stored as given, and combining the parts into a time is left to the caller.
    ''' </summary>
    Private _StartTimeHour As Integer = 12
    Public Property StartTimeHour() As Integer
        Get
            Return _StartTimeHour
        End Get
        Set(ByVal Value As Integer)
            _StartTimeHour = Value
        End Set
    End Property

    Private _StartTimeMinute As Integer = 0
    Public Property StartTimeMinute() As Integer
        Get
            Return _StartTimeMinute
        End Get
        Set(ByVal Value As Integer)
            _StartTimeMinute = Value
        End Set
    End Property

    ''' <summary>
    ''' Free text defaulting to "AM"; nothing limits it to AM or PM.
    ''' </summary>
    Private _StartTimeAmPm As String = "AM"
    Public Property StartTimeAmPm() As String
        Get
            Return _StartTimeAmPm
        End Get
        Set(ByVal Value As String)
            _StartTimeAmPm = Value
        End Set
    End Property

    Private _LastExecutionDate As DateTime = Nothing
    Public Property LastExecutionDate() As DateTime
        Get
            Return _LastExecutionDate
        End Get
        Set(ByVal Value As DateTime)
            _LastExecutionDate = Value
        End Set
    End Property

    ''' <summary>
    ''' OutputTypeID is a bare integer defaulting to 0; which output a number selects is not decided
    ''' in this class.
    ''' </summary>
    Private _OutputTypeID As Integer = 0
    Public Property OutputTypeID() As Integer
        Get
            Return _OutputTypeID
        End Get
        Set(ByVal Value As Integer)
            _OutputTypeID = Value
        End Set
    End Property

    Private _DisableLiveData As Boolean = False
    Public Property DisableLiveData() As Boolean
        Get
            Return _DisableLiveData
        End Get
        Set(ByVal Value As Boolean)
            _DisableLiveData = Value
        End Set
    End Property

    ''' <summary>
    ''' IsEmailReport, IsAlertReport and IsUnmanagedReport are independent flags; nothing here stops
    ''' more than one from being True at once.
    ''' </summary>
    Private _IsEmailReport As Boolean = False
    Public Property IsEmailReport() As Boolean
        Get
            Return _IsEmailReport
        End Get
        Set(ByVal Value As Boolean)
            _IsEmailReport = Value
        End Set
    End Property

    ''' <summary>
    ''' Recipient, sender, subject and body are single strings; no address parsing or format check
    ''' happens here.
    ''' </summary>
    Private _SendMailTo As String = ""
    Public Property SendMailTo() As String
        Get
            Return _SendMailTo
        End Get
        Set(ByVal Value As String)
            _SendMailTo = Value
        End Set
    End Property

    Private _MailFrom As String = ""
    Public Property MailFrom() As String
        Get
            Return _MailFrom
        End Get
        Set(ByVal Value As String)
            _MailFrom = Value
        End Set
    End Property

    Private _MailSubject As String = ""
    Public Property MailSubject() As String
        Get
            Return _MailSubject
        End Get
        Set(ByVal Value As String)
            _MailSubject = Value
        End Set
    End Property

    Private _MailBody As String = ""
    Public Property MailBody() As String
        Get
            Return _MailBody
        End Get
        Set(ByVal Value As String)
            _MailBody = Value
        End Set
    End Property

    Private _IsAlertReport As Boolean = False
    Public Property IsAlertReport() As Boolean
        Get
            Return _IsAlertReport
        End Get
        Set(ByVal Value As Boolean)
            _IsAlertReport = Value
        End Set
    End Property

    ''' <summary>
    ''' AlertTableColumn and SaveEmptyAlert are stored whether or not IsAlertReport is True; the
    ''' class does not tie them to that flag.
    ''' </summary>
    Private _AlertTableColumn As String = ""
    Public Property AlertTableColumn() As String
        Get
            Return _AlertTableColumn
        End Get
        Set(ByVal Value As String)
            _AlertTableColumn = Value
        End Set
    End Property

    Private _SaveEmptyAlert As Boolean = False
    Public Property SaveEmptyAlert() As Boolean
        Get
            Return _SaveEmptyAlert
        End Get
        Set(ByVal Value As Boolean)
            _SaveEmptyAlert = Value
        End Set
    End Property

    Private _IsUnmanagedReport As Boolean = False
    Public Property IsUnmanagedReport() As Boolean
        Get
            Return _IsUnmanagedReport
        End Get
        Set(ByVal Value As Boolean)
            _IsUnmanagedReport = Value
        End Set
    End Property

    Private _OutputFileName As String = ""
    Public Property OutputFileName() As String
        Get
            Return _OutputFileName
        End Get
        Set(ByVal Value As String)
            _OutputFileName = Value
        End Set
    End Property

    Private _FTPHostName As String = ""
    Public Property FTPHostName() As String
        Get
            Return _FTPHostName
        End Get
        Set(ByVal Value As String)
            _FTPHostName = Value
        End Set
    End Property

    Private _FTPUserName As String = ""
    Public Property FTPUserName() As String
        Get
            Return _FTPUserName
        End Get
        Set(ByVal Value As String)
            _FTPUserName = Value
        End Set
    End Property

    Private _FTPPassword As String = ""
    Public Property FTPPassword() As String
        Get
            Return _FTPPassword
        End Get
        Set(ByVal Value As String)
            _FTPPassword = Value
        End Set
    End Property

    Private _FTPRemoteFolder As String = ""
    Public Property FTPRemoteFolder() As String
        Get
            Return _FTPRemoteFolder
        End Get
        Set(ByVal Value As String)
            _FTPRemoteFolder = Value
        End Set
    End Property

    Private _FTPFileName As String = ""
    Public Property FTPFileName() As String
        Get
            Return _FTPFileName
        End Get
        Set(ByVal Value As String)
            _FTPFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' FTPPort defaults to 0 and is kept as is; no standard port number is substituted here.
    ''' </summary>
    Private _FTPPort As Integer = 0
    Public Property FTPPort() As Integer
        Get
            Return _FTPPort
        End Get
        Set(ByVal Value As Integer)
            _FTPPort = Value
        End Set
    End Property

    ''' <summary>
    ''' FTPTransferType is free text defaulting to empty, and its accepted values are not checked
    ''' here.
    ''' </summary>
    Private _FTPTransferType As String = ""
    Public Property FTPTransferType() As String
        Get
            Return _FTPTransferType
        End Get
        Set(ByVal Value As String)
            _FTPTransferType = Value
        End Set
    End Property

    Private _PrinterName As String = ""
    Public Property PrinterName() As String
        Get
            Return _PrinterName
        End Get
        Set(ByVal Value As String)
            _PrinterName = Value
        End Set
    End Property

    ''' <summary>
    ''' HistoryDuration is a plain integer beside the HistoryType text; neither a unit nor a limit
    ''' is fixed by this class.
    ''' </summary>
    Private _HistoryDuration As Integer = 0
    Public Property HistoryDuration() As Integer
        Get
            Return _HistoryDuration
        End Get
        Set(ByVal Value As Integer)
            _HistoryDuration = Value
        End Set
    End Property

    Private _HistoryType As String = ""
    Public Property HistoryType() As String
        Get
            Return _HistoryType
        End Get
        Set(ByVal Value As String)
            _HistoryType = Value
        End Set
    End Property

    ''' <summary>
    ''' DaysToRun is one string defaulting to empty; how days are encoded in it is neither parsed
    ''' nor validated here.
    ''' </summary>
    Private _DaysToRun As String = ""
    Public Property DaysToRun() As String
        Get
            Return _DaysToRun
        End Get
        Set(ByVal Value As String)
            _DaysToRun = Value
        End Set
    End Property

    ''' <summary>
    ''' UseEachUserInRole and UseRoleForEmail are not linked to RoleID, so setting either while
    ''' RoleID is still 0 is accepted.
    ''' </summary>
    Private _UseEachUserInRole As Boolean = False
    Public Property UseEachUserInRole() As Boolean
        Get
            Return _UseEachUserInRole
        End Get
        Set(ByVal Value As Boolean)
            _UseEachUserInRole = Value
        End Set
    End Property

    Private _UseRoleForEmail As Boolean = False
    Public Property UseRoleForEmail() As Boolean
        Get
            Return _UseRoleForEmail
        End Get
        Set(ByVal Value As Boolean)
            _UseRoleForEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' HourlyStartTime and HourlyEndTime default to 0; neither is range-checked, and HourlyEndTime
    ''' is not required to follow HourlyStartTime.
    ''' </summary>
    Private _HourlyStartTime As Integer = 0
    Public Property HourlyStartTime() As Integer
        Get
            Return _HourlyStartTime
        End Get
        Set(ByVal Value As Integer)
            _HourlyStartTime = Value
        End Set
    End Property

    Private _HourlyEndTime As Integer = 0
    Public Property HourlyEndTime() As Integer
        Get
            Return _HourlyEndTime
        End Get
        Set(ByVal Value As Integer)
            _HourlyEndTime = Value
        End Set
    End Property

    ''' <summary>
    ''' NextRunDate and LastExecutionDate are only stored; no method here advances NextRunDate from
    ''' FrequencyID, DaysToRun or the start time.
    ''' </summary>
    Private _NextRunDate As DateTime = Nothing
    Public Property NextRunDate() As DateTime
        Get
            Return _NextRunDate
        End Get
        Set(ByVal Value As DateTime)
            _NextRunDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Active defaults to False, so a job built with the parameterless constructor stays inactive
    ''' until this property is set.
    ''' </summary>
    Private _Active As Boolean = False
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal Value As Boolean)
            _Active = Value
        End Set
    End Property

    ''' <summary>
    ''' CreatedBy is an Integer, while the full constructor takes modifiedBy as a String for the
    ''' inherited ModifiedBy, so the two values are not interchangeable.
    ''' </summary>
    Private _CreatedBy As Integer = 0
    Public Property CreatedBy() As Integer
        Get
            Return _CreatedBy
        End Get
        Set(ByVal Value As Integer)
            _CreatedBy = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Sets each property through its setter to the same value as its field initializer, so a
    ''' changed default must be changed in both places to stay consistent; the inherited ID,
    ''' AddedDate, ModifiedBy and ModifiedDate are not touched here.
    ''' </summary>
    Public Sub New()

        JobDescription = ""
        ReportID = 0
        RoleID = 0
        FrequencyID = 0
        StartDate = Nothing
        EndDate = Nothing
        StartTimeHour = 12
        StartTimeMinute = 0
        StartTimeAmPm = "AM"
        LastExecutionDate = Nothing
        OutputTypeID = 0
        DisableLiveData = False
        IsEmailReport = False
        SendMailTo = ""
        MailFrom = ""
        MailSubject = ""
        MailBody = ""
        IsAlertReport = False
        AlertTableColumn = ""
        SaveEmptyAlert = False
        IsUnmanagedReport = False
        OutputFileName = ""
        FTPHostName = ""
        FTPUserName = ""
        FTPPassword = ""
        FTPRemoteFolder = ""
        FTPFileName = ""
        FTPPort = 0
        FTPTransferType = ""
        PrinterName = ""
        HistoryDuration = 0
        HistoryType = ""
        DaysToRun = ""
        UseEachUserInRole = False
        UseRoleForEmail = False
        HourlyStartTime = 0
        HourlyEndTime = 0
        NextRunDate = Nothing
        Active = False
        CreatedBy = 0

    End Sub

    ''' <summary>
    ''' Arguments are positional, and many share a type, so swapping startDate and endDate, or two
    ''' of the mail strings, compiles silently; the order must match every caller. createdDate has
    ''' no property of its own here and goes to the inherited AddedDate.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal jobDescription As String, ByVal reportID As Integer, ByVal roleID As Integer, _
                ByVal frequencyID As Integer, ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal startTimeHour As Integer, ByVal startTimeMinute As Integer, ByVal startTimeAmPm As String, _
        ByVal lastExecutionDate As DateTime, ByVal outputTypeID As Integer, ByVal disableLiveData As Boolean, ByVal isEmailReport As Boolean, ByVal sendMailTo As String, _
        ByVal mailFrom As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal isAlertReport As Boolean, ByVal alertTableColumn As String, ByVal saveEmptyAlert As Boolean, ByVal isUnmanagedReport As Boolean, _
                ByVal outputFileName As String, ByVal ftpHostName As String, ByVal ftpUserName As String, ByVal ftpPassword As String, ByVal ftpRemoteFolder As String, ByVal ftpFileName As String, ByVal ftpPort As Integer, ByVal ftpTransferType As String, _
        ByVal printerName As String, ByVal historyDuration As Integer, ByVal historyType As String, ByVal daysToRun As String, ByVal useEachUserInRole As Boolean, ByVal useRoleForEmail As Boolean, ByVal hourlyStartTime As Integer, ByVal hourlyEndTime As Integer, ByVal nextRunDate As DateTime, ByVal active As Boolean, _
        ByVal createdBy As Integer, ByVal createdDate As DateTime, ByVal modifiedBy As String, ByVal modifiedDate As DateTime)

        ' Me is required on these lines because VB names ignore case, so a parameter such as
        ' reportID hides the property ReportID, and a bare assignment would copy the parameter
        ' onto itself.
        Me.ID = ID
        Me.JobDescription = jobDescription
        Me.ReportID = reportID
        Me.RoleID = roleID
        Me.FrequencyID = frequencyID
        Me.StartDate = startDate
        Me.EndDate = endDate
        Me.StartTimeHour = startTimeHour
        Me.StartTimeMinute = startTimeMinute
        Me.StartTimeAmPm = startTimeAmPm
        Me.LastExecutionDate = lastExecutionDate
        Me.OutputTypeID = outputTypeID
        Me.DisableLiveData = disableLiveData
        Me.IsEmailReport = isEmailReport
        Me.SendMailTo = sendMailTo
        Me.MailFrom = mailFrom
        Me.MailSubject = mailSubject
        Me.MailBody = mailBody
        Me.IsAlertReport = isAlertReport
        Me.AlertTableColumn = alertTableColumn
        Me.SaveEmptyAlert = saveEmptyAlert
        Me.IsUnmanagedReport = isUnmanagedReport
        Me.OutputFileName = outputFileName
        Me.FTPHostName = ftpHostName
        Me.FTPUserName = ftpUserName
        Me.FTPPassword = ftpPassword
        Me.FTPRemoteFolder = ftpRemoteFolder
        Me.FTPFileName = ftpFileName
        Me.FTPPort = ftpPort
        Me.FTPTransferType = ftpTransferType
        Me.PrinterName = printerName
        Me.HistoryDuration = historyDuration
        Me.HistoryType = historyType
        Me.DaysToRun = daysToRun
        Me.UseEachUserInRole = useEachUserInRole
        Me.UseRoleForEmail = useRoleForEmail
        Me.HourlyStartTime = hourlyStartTime
        Me.HourlyEndTime = hourlyEndTime
        Me.NextRunDate = nextRunDate
        Me.Active = active
        Me.CreatedBy = createdBy
        ' No Me is needed here, since no parameter is named AddedDate; the value comes from
        ' createdDate.
        AddedDate = createdDate
        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate

    End Sub

#End Region

End Class
