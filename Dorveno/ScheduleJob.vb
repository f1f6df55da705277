' Holds one scheduled report job: its report, folder and role, its timing rule, its mail, FTP,
' printer and alert fields. It saves them to the ScheduleJobs and MonthlySchedule tables through
' SQLHelper. GetFromDB loads a job, either when called directly or from the JobId constructors; it
' fills the properties and then the job's ParameterCollection. IsTimeToRun decides whether the job
' fires at the moment held in DBWatchDate, and its monthly, quarterly and yearly helpers all end
' in IsCorrectTime. NextScheduledRun starts from StartDate or LastExecutionDate and moves forward
' past the current clock. Both switch on the derived m_Frequency, so the stored id must change
' through FrequencyId, or be followed by SetFrequency.
Imports System.Text
Imports System.IO
Imports System.Configuration


''' <summary>
''' A new instance starts Active, with start time 12:00 AM, FTP port 21, no last execution
''' (Date.MinValue) and empty strings for most text fields. GetFromDB overwrites these, and it
''' restores the same defaults when a column is null.
''' </summary>
Public Class ScheduleJob
#Region "Public Enumerations"
    ''' <summary>
    ''' The numbers are the FrequencyID values stored in ScheduleJobs. SetFrequency and
    ''' ReportFrequency map ids 0 to 7 one to one onto these members, so renumbering them would
    ''' change the meaning of existing rows.
    ''' </summary>
    Public Enum Frequency
        Inactive = 0
        Daily = 1
        Hourly = 2
        OneTime = 3
        Weekly = 4
        Monthly = 5
        Quarterly = 6
        Yearly = 7
    End Enum

    ''' <summary>
    ''' Stored as MonthlyType in MonthlySchedule. SpecificDay uses MonthlyDay, and Variable uses
    ''' VariableIntervalId and VariableTargetID. Quarterly schedules ignore this value and use only
    ''' the interval and the target.
    ''' </summary>
    Public Enum MonthlyType
        SpecificDay = 0
        Variable = 1
    End Enum

    ''' <summary>
    ''' Chooses the first or the last matching day. For quarterly schedules First only takes effect
    ''' in months 1, 4, 7 and 10, and Last only in months 3, 6, 9 and 12.
    ''' </summary>
    Public Enum VariableInterval
        First = 0
        Last = 1
    End Enum

    ''' <summary>
    ''' Weekday members equal the System.DayOfWeek values, Sunday 0 to Saturday 6, because the code
    ''' converts VariableTargetID straight to System.DayOfWeek. Day, at 7, lies outside that range
    ''' and selects the calendar first or last day instead of a weekday.
    ''' </summary>
    Public Enum VariableTarget
        Day = 7     '  Domain of enumeration is 0-7.  Do not change the value of Day.  Avoids total redesign of monthly
        Sunday = 0
        Monday = 1
        Tuesday = 2
        Wednesday = 3
        Thursday = 4
        Friday = 5
        Saturday = 6
    End Enum


#End Region

#Region "Private Members"
    ''' <summary>
    ''' Raw FrequencyID as stored. Any value outside 1 to 7, including 0, leaves m_Frequency at
    ''' Inactive.
    ''' </summary>
    Private m_FrequencyId As Integer
    ''' <summary>
    ''' Derived from m_FrequencyId by SetFrequency. IsTimeToRun and NextScheduledRun switch on this
    ''' value, not on the raw id.
    ''' </summary>
    Private m_Frequency As Integer
    ''' <summary>
    ''' Date.MinValue means the job has never run. NextScheduledRun, SetIsFirstRun and UpdateDb all
    ''' test for that exact value.
    ''' </summary>
    Private m_LastExecutionDate As Date = Date.MinValue
    Private m_OutputTypeId As Integer
    ''' <summary>
    ''' Becomes True only when GetFromDB actually reads a joined row for JobId.
    ''' </summary>
    Private m_ExistsInDb As Boolean
    Private m_ScheduleHistoryHref As String
    Private m_EditScheduleHref As String
    ''' <summary>
    ''' Raised by SetIsFirstRun while LastExecutionDate is Date.MinValue, and read by the OneTime
    ''' branch of IsTimeToRun.
    ''' </summary>
    Private m_IsFirstRun As Boolean
    Private ReadOnly m_IsTimeToRun As Boolean
    ''' <summary>
    ''' Created once in the parameterless constructor and reused. GetFromDB fills it and
    ''' DeleteFromDb removes its rows, both for the current JobId.
    ''' </summary>
    Private ReadOnly m_ParameterCollection As ParameterCollection
    ''' <summary>
    ''' Holds the markup built by BuildSelectHTML, which is rebuilt on every read of
    ''' SelectCheckBoxHTML.
    ''' </summary>
    Private m_SelectCheckBoxHTML As String
    Private _UseEachUserInRole As Boolean
#End Region

    Public Property UseEachUserInRole() As Boolean
        Get
            Return Me._UseEachUserInRole
        End Get
        Set(ByVal Value As Boolean)
            Me._UseEachUserInRole = Value
        End Set

    End Property

    Private _IsUnmanagedReport As Boolean

#Region "Public Properties"

    Public Property IsUnmanagedReport() As Boolean
        Get
            Return Me._IsUnmanagedReport
        End Get
        Set(ByVal Value As Boolean)
            Me._IsUnmanagedReport = Value
        End Set
    End Property


    Private _UnmanagedOutputFileName As String = ""
    Public Property UnmanagedOutputFileName() As String
        Get
            Return Me._UnmanagedOutputFileName
        End Get
        Set(ByVal Value As String)
            Me._UnmanagedOutputFileName = Value
        End Set
    End Property

    Private _FTPHostname As String = ""
    Public Property FTPHostname() As String
        Get
            Return Me._FTPHostname
        End Get
        Set(ByVal Value As String)
            Me._FTPHostname = Value
        End Set
    End Property

    Private _FTPUsername As String = ""
    Public Property FTPUsername() As String
        Get
            Return Me._FTPUsername
        End Get
        Set(ByVal Value As String)
            Me._FTPUsername = Value
        End Set
    End Property

    Private _FTPPassword As String = ""
    Public Property FTPPassword() As String
        Get
            Return Me._FTPPassword
        End Get
        Set(ByVal Value As String)
            Me._FTPPassword = Value
        End Set
    End Property

    Private _FTPRemoteFolder As String = ""
    Public Property FTPRemoteFolder() As String
        Get
            Return Me._FTPRemoteFolder
        End Get
        Set(ByVal Value As String)
            Me._FTPRemoteFolder = Value
        End Set
    End Property

    Private _FTPFileName As String = ""
    Public Property FTPFileName() As String
        Get
            Return Me._FTPFileName
        End Get
        Set(ByVal Value As String)
            Me._FTPFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' 21 is the standard FTP control port. GetFromDB restores this value when the FTPPort column
    ''' is null.
    ''' </summary>
    Private _FTPPort As Integer = 21
    Public Property FTPPort() As Integer
        Get
            Return Me._FTPPort
        End Get
        Set(ByVal Value As Integer)
            Me._FTPPort = Value
        End Set
    End Property

    Private _FTPTransferType As String = ""
    Public Property FTPTransferType() As String
        Get
            Return Me._FTPTransferType
        End Get
        Set(ByVal Value As String)
            Me._FTPTransferType = Value
        End Set
    End Property


    Private _PrinterName As String = ""
    Public Property PrinterName() As String
        Get
            Return Me._PrinterName
        End Get
        Set(ByVal Value As String)
            Me._PrinterName = Value
        End Set
    End Property

    Private _JobId As Integer
    Public Property JobId() As Integer
        Get
            Return Me._JobId
        End Get
        Set(ByVal Value As Integer)
            Me._JobId = Value
        End Set
    End Property

    Private _JobDescription As String
    Public Property JobDescription() As String
        Get
            Return Me._JobDescription
        End Get
        Set(ByVal Value As String)
            Me._JobDescription = Value
        End Set
    End Property

    Private _FolderID As Integer
    Public Property FolderID() As Integer
        Get
            Return Me._FolderID
        End Get
        Set(ByVal Value As Integer)
            Me._FolderID = Value
        End Set
    End Property

    Private _Folder As String
    Public Property Folder() As String
        Get
            Return Me._Folder
        End Get
        Set(ByVal Value As String)
            Me._Folder = Value
        End Set
    End Property

    Private _ReportID As Integer
    Public Property ReportID() As Integer
        Get
            Return Me._ReportID
        End Get
        Set(ByVal Value As Integer)
            Me._ReportID = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled from Reports.FileName in GetFromDB. It is used as the report title in
    ''' DeleteScheduleHref and GetHistoryHref.
    ''' </summary>
    Private _Report As String
    Public Property Report() As String
        Get
            Return Me._Report
        End Get
        Set(ByVal Value As String)
            Me._Report = Value
        End Set
    End Property

    Private _FileName As String
    Public Property FileName() As String
        Get
            Return Me._FileName
        End Get
        Set(ByVal Value As String)
            Me._FileName = Value
        End Set
    End Property


    Private _RoleID As Integer
    Public Property RoleID() As Integer
        Get
            Return Me._RoleID
        End Get
        Set(ByVal Value As Integer)
            Me._RoleID = Value
        End Set
    End Property

    Private _Role As String
    Public Property Role() As String
        Get
            Return Me._Role
        End Get
        Set(ByVal Value As String)
            Me._Role = Value
        End Set
    End Property
    Private _currentUserID As Integer
    Public Property currentUserID() As Integer
        Get
            Return Me._currentUserID
        End Get
        Set(ByVal Value As Integer)
            Me._currentUserID = Value
        End Set
    End Property


    Private _CreatedBy As Integer
    Public Property CreatedBy() As Integer
        Get
            Return Me._CreatedBy
        End Get
        Set(ByVal Value As Integer)
            Me._CreatedBy = Value
        End Set
    End Property

    Private _CreatedDate As Date
    Public Property CreatedDate() As Date
        Get
            Return Me._CreatedDate
        End Get
        Set(ByVal Value As Date)
            Me._CreatedDate = Value
        End Set
    End Property


    Private _ModifiedBy As String
    Public Property ModifiedBy() As String
        Get
            Return Me._ModifiedBy
        End Get
        Set(ByVal Value As String)
            Me._ModifiedBy = Value
        End Set
    End Property

    Private _ModifiedDate As DateTime
    Public Property ModifiedDate() As DateTime
        Get
            Return Me._ModifiedDate
        End Get
        Set(ByVal Value As DateTime)
            Me._ModifiedDate = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter calls SetFrequency so the derived m_Frequency follows every change. Writing
    ''' m_FrequencyId directly leaves the two out of step until SetFrequency runs.
    ''' </summary>
    Public Property FrequencyId() As Integer
        Get
            Return m_FrequencyId
        End Get
        Set(ByVal Value As Integer)
            m_FrequencyId = Value
            SetFrequency()
        End Set
    End Property


    ''' <summary>
    ''' Display label taken from the raw FrequencyId. An id outside 0 to 7 gives "Unknown", while
    ''' SetFrequency treats the same id as Inactive.
    ''' </summary>
    Public ReadOnly Property ReportFrequency() As String
        Get
            Select Case FrequencyId
                Case Frequency.Inactive
                    Return "Inactive"
                Case Frequency.Daily
                    Return "Daily"
                Case Frequency.Hourly
                    Return "Hourly"
                Case Frequency.Weekly
                    Return "Weekly"
                Case Frequency.Monthly
                    Return "Monthly"
                Case Frequency.OneTime
                    Return "Onetime"
                Case Frequency.Quarterly
                    Return "Quarterly"
                Case Frequency.Yearly
                    Return "Yearly"
            End Select
            Return "Unknown"
        End Get

    End Property


    ''' <summary>
    ''' Date.MinValue means no start date, and it is saved as Null. IsTimeToRun compares only its
    ''' date part; Weekly uses its weekday and Yearly its month and day.
    ''' </summary>
    Private _StartDate As Date = Date.MinValue
    Public Property StartDate() As Date
        Get
            Return Me._StartDate
        End Get
        Set(ByVal Value As Date)
            Me._StartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Date.MinValue means no end. NextScheduledRun returns Date.MinValue for any run later than
    ''' this value, and the two are compared as full date and time.
    ''' </summary>
    Private _EndDate As Date = Date.MinValue
    Public Property EndDate() As Date
        Get
            Return Me._EndDate
        End Get
        Set(ByVal Value As Date)
            Me._EndDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Only a holder. UpdateDb and InsertIntoDb write the NextRunDate column from NextScheduledRun,
    ''' not from this property.
    ''' </summary>
    Private _NextRunDate As Date = Date.MinValue
    Public Property NextRunDate() As Date

        Get
            Return Me._NextRunDate
        End Get
        Set(ByVal Value As Date)
            Me._NextRunDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the 12-hour display text, padding the minute to two digits but not the hour. For
    ''' example, hour 9, minute 5 and "PM" give "9:05 PM", and minute 0 gives "9:00 PM".
    ''' </summary>
    Public ReadOnly Property StartTime() As String
        Get
            Dim tTime As String = ""
            If StartTimeMinute = 0 Then
                tTime = String.Format("{0}:00 {1}", StartTimeHour, StartTimeAmPm)
            Else
                If StartTimeMinute <= 9 Then
                    tTime = String.Format("{0}:0{1} {2}", StartTimeHour, StartTimeMinute, StartTimeAmPm)
                Else
                    tTime = String.Format("{0}:{1} {2}", StartTimeHour, StartTimeMinute, StartTimeAmPm)
                End If
            End If
            Return tTime
        End Get
    End Property

    ''' <summary>
    ''' Hour on a 12-hour clock, 1 to 12, paired with StartTimeAmPm. IsCorrectTime converts the
    ''' watch hour to the same form before comparing. 12 with "AM" is midnight.
    ''' </summary>
    Private _StartTimeHour As Integer = 12
    Public Property StartTimeHour() As Integer
        Get
            Return Me._StartTimeHour
        End Get
        Set(ByVal Value As Integer)
            Me._StartTimeHour = Value
        End Set
    End Property

    Private _StartTimeMinute As Integer
    Public Property StartTimeMinute() As Integer
        Get
            Return Me._StartTimeMinute
        End Get
        Set(ByVal Value As Integer)
            Me._StartTimeMinute = Value
        End Set
    End Property

    ''' <summary>
    ''' Expected to be exactly "AM" or "PM". IsCorrectTime and the quarterly 24-hour conversion
    ''' compare it as a case-sensitive string.
    ''' </summary>
    Private _StartTimeAmPm As String = "AM"
    Public Property StartTimeAmPm() As String
        Get
            Return Me._StartTimeAmPm
        End Get
        Set(ByVal Value As String)
            Me._StartTimeAmPm = Value
        End Set
    End Property

    ''' <summary>
    ''' Start of an inclusive 24-hour window for Hourly jobs, compared with DateTime.Hour. 0 in
    ''' either bound means no window. Both bounds are saved as Null when 0, so a window cannot begin
    ''' at hour 0.
    ''' </summary>
    Private _HourlyStartTime As Integer = 0
    Public Property HourlyStartTime() As Integer
        Get
            Return Me._HourlyStartTime
        End Get
        Set(ByVal Value As Integer)
            Me._HourlyStartTime = Value
        End Set
    End Property

    Private _HourlyEndTime As Integer = 0
    Public Property HourlyEndTime() As Integer
        Get
            Return Me._HourlyEndTime
        End Get
        Set(ByVal Value As Integer)
            Me._HourlyEndTime = Value
        End Set
    End Property

    ''' <summary>
    ''' When False, IsTimeToRun and every private check return False, and NextScheduledRun returns
    ''' Date.MinValue.
    ''' </summary>
    Private _Active As Boolean = True
    Public Property Active() As Boolean
        Get
            Return Me._Active
        End Get
        Set(ByVal Value As Boolean)
            Me._Active = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter calls SetIsFirstRun, which can only raise m_IsFirstRun. Assigning a real date
    ''' later does not lower the flag.
    ''' </summary>
    Public Property LastExecutionDate() As Date
        Get
            Return m_LastExecutionDate
        End Get
        Set(ByVal Value As Date)
            m_LastExecutionDate = Value
            SetIsFirstRun()
        End Set
    End Property

    ''' <summary>
    ''' The setter re-runs SetFrequency, which reads only m_FrequencyId. Setting the output type
    ''' therefore leaves m_Frequency as it was.
    ''' </summary>
    Public Property OutputTypeId() As Integer
        Get
            Return m_OutputTypeId
        End Get
        Set(ByVal Value As Integer)
            m_OutputTypeId = Value
            SetFrequency()
        End Set
    End Property

    Private _LiveDataIsDisabled As Boolean
    Public Property LiveDataIsDisabled() As Boolean
        Get
            Return Me._LiveDataIsDisabled
        End Get
        Set(ByVal Value As Boolean)
            Me._LiveDataIsDisabled = Value
        End Set
    End Property

    Private _IsEmailReport As Boolean
    Public Property IsEmailReport() As Boolean
        Get
            Return Me._IsEmailReport
        End Get
        Set(ByVal Value As Boolean)
            Me._IsEmailReport = Value
        End Set
    End Property

    Private _SendMailTo As String
    Public Property SendMailTo() As String
        Get
            Return Me._SendMailTo
        End Get
        Set(ByVal Value As String)
            Me._SendMailTo = Value
        End Set
    End Property

    Private _MailFrom As String
    Public Property MailFrom() As String
        Get
            Return Me._MailFrom
        End Get
        Set(ByVal Value As String)
            Me._MailFrom = Value
        End Set
    End Property

    Private _MailSubject As String
    Public Property MailSubject() As String
        Get
            Return Me._MailSubject
        End Get
        Set(ByVal Value As String)
            Me._MailSubject = Value
        End Set
    End Property

    Private _MailBody As String
    Public Property MailBody() As String
        Get
            Return Me._MailBody
        End Get
        Set(ByVal Value As String)
            Me._MailBody = Value
        End Set
    End Property


    Private _IsAlertReport As Boolean
    Public Property IsAlertReport() As Boolean
        Get
            Return Me._IsAlertReport
        End Get
        Set(ByVal Value As Boolean)
            Me._IsAlertReport = Value
        End Set
    End Property

    Private _AlertTableColumn As String
    Public Property AlertTableColumn() As String
        Get
            Return Me._AlertTableColumn
        End Get
        Set(ByVal Value As String)
            Me._AlertTableColumn = Value
        End Set
    End Property

    Private _SaveEmptyAlert As Boolean
    Public Property SaveEmptyAlert() As Boolean
        Get
            Return Me._SaveEmptyAlert
        End Get
        Set(ByVal Value As Boolean)
            Me._SaveEmptyAlert = Value
        End Set
    End Property

    ''' <summary>
    ''' Suffix for the input names in SelectCheckBoxHTML. Each row on a page needs a different value
    ''' so its S and HID inputs stay distinct.
    ''' </summary>
    Private _HTMLRowNumber As String
    Public Property HTMLRowNumber() As String
        Get
            Return Me._HTMLRowNumber
        End Get
        Set(ByVal Value As String)
            Me._HTMLRowNumber = Value
        End Set
    End Property
    Public ReadOnly Property SelectCheckBoxHTML() As String
        Get
            BuildSelectHTML()
            Return m_SelectCheckBoxHTML
        End Get
    End Property

    Private _MonthlyTypeId As MonthlyType
    Public Property MonthlyTypeId() As MonthlyType
        Get
            Return Me._MonthlyTypeId
        End Get
        Set(ByVal Value As MonthlyType)
            Me._MonthlyTypeId = Value
        End Set
    End Property

    ''' <summary>
    ''' Day of month, 1 to 31, for SpecificDay schedules. NextScheduledRun steps day by day until
    ''' RunDate.Day equals it, so a value of 31 passes over every shorter month.
    ''' </summary>
    Private _MonthlyDay As Integer
    Public Property MonthlyDay() As Integer
        Get
            Return Me._MonthlyDay
        End Get
        Set(ByVal Value As Integer)
            Me._MonthlyDay = Value
        End Set
    End Property

    Private _VariableIntervalId As VariableInterval
    Public Property VariableIntervalId() As VariableInterval
        Get
            Return Me._VariableIntervalId
        End Get
        Set(ByVal Value As VariableInterval)
            Me._VariableIntervalId = Value
        End Set
    End Property

    Private _VariableTargetID As VariableTarget
    Public Property VariableTargetID() As VariableTarget
        Get
            Return Me._VariableTargetID
        End Get
        Set(ByVal Value As VariableTarget)
            Me._VariableTargetID = Value
        End Set
    End Property


    Public ReadOnly Property ExistsInDb() As Boolean
        Get
            Return m_ExistsInDb
        End Get
    End Property

    ''' <summary>
    ''' Each read goes through GetHistoryHref, which builds and loads a fresh ScheduleJob from the
    ''' database.
    ''' </summary>
    Public ReadOnly Property ScheduleHistoryHref() As String
        Get
            m_ScheduleHistoryHref = GetHistoryHref(JobId)
            Return m_ScheduleHistoryHref
        End Get
    End Property

    ''' <summary>
    ''' For JobId 42 this gives "EditSchedule.aspx?JobId=42". The value is also kept in
    ''' m_EditScheduleHref.
    ''' </summary>
    Public ReadOnly Property EditScheduleHref() As String
        Get
            Dim sb As New StringBuilder()
            sb.Append("EditSchedule.aspx?JobId=")
            sb.Append(JobId.ToString())
            m_EditScheduleHref = sb.ToString()
            Return m_EditScheduleHref
        End Get

    End Property

    ''' <summary>
    ''' Produces a javascript: link that calls confirmDelete with the report name and the id, each
    ''' in single quotes. Report "Sales" and JobId 42 give javascript:confirmDelete('Sales', '42').
    ''' </summary>
    Public ReadOnly Property DeleteScheduleHref() As String
        Get
            Dim sb As New StringBuilder()
            sb.Append("javascript:confirmDelete('")
            sb.Append(Report)
            sb.Append("', '")
            sb.Append(JobId.ToString())
            sb.Append("')")
            Return sb.ToString()
        End Get
    End Property


    ''' <summary>
    ''' Answers for the moment held in DBWatchDate, not the system clock, so DBWatchDate must be set
    ''' before this is read. A watch day earlier than StartDate's day fails for every frequency. Any
    ''' branch that does not return True falls to the end of the Get, which yields False, the
    ''' Boolean default.
    ''' </summary>
    Public ReadOnly Property IsTimeToRun() As Boolean
        Get
            If Active = False Then
                Return False
            End If

            ' We have to truncate the time components of the values for accurate comparisons
            Dim dt As Date = Date.Parse(DBWatchDate.ToShortDateString())
            ' sd is also reused by the Weekly branch for its weekday. Because the times are
            ' dropped, a job starting at 3 PM counts as started at any hour of its start day.
            Dim sd As Date = Date.Parse(StartDate.ToShortDateString())
            ' The result is negative only when the watch day is an earlier calendar day than the
            ' start day. The same day gives 0 and passes.
            Dim dateResult As Integer = Date.Compare(dt, sd)

            If dateResult < 0 Then
                Return False
            End If
            Select Case m_Frequency
                ' DaysToRun holds comma-separated day numbers: 1 to 6 match DayOfWeek Monday to
                ' Saturday, and 7 stands for Sunday. With "1,7", a Sunday watch date matches the
                ' 7, while a Wednesday matches nothing. An empty DaysToRun leaves bIsCorrectDay
                ' False, so this branch never fires. A non-numeric entry makes CInt throw.
                Case Frequency.Daily
                    Dim bIsCorrectDay As Boolean = False
                    Dim sDayArray() As String
                    Dim iDayNum As Integer
                    If DaysToRun.Length > 0 Then
                        sDayArray = Split(DaysToRun, ",")
                        iDayNum = DBWatchDate.DayOfWeek
                        For i As Integer = 0 To sDayArray.Length - 1
                            If iDayNum = 0 Then
                                '  Sunday is 7 in the control but 0 in System.DateTime.DayOfWeek
                                If CInt(sDayArray(i)) = 7 Then
                                    bIsCorrectDay = True
                                    Exit For
                                End If
                            Else
                                If CInt(sDayArray(i)) = iDayNum Then
                                    bIsCorrectDay = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    If bIsCorrectDay Then
                        If IsCorrectTime() Then
                            Return True
                        End If
                    End If
                ' With a window of 8 to 17 and StartTimeMinute 30, the job fires at 8:30, 9:30 and
                ' so on through 17:30, but not at 18:30. With either bound at 0 it fires every
                ' hour at StartTimeMinute. StartTimeHour and AM/PM play no part here.
                Case Frequency.Hourly
                    If HourlyStartTime <> 0 AndAlso HourlyEndTime <> 0 Then
                        If HourlyStartTime <= DBWatchDate.Hour AndAlso _
                            HourlyEndTime >= DBWatchDate.Hour Then
                            If DBWatchDate.Minute = StartTimeMinute Then
                                Return True
                            End If
                        End If

                    Else
                        If DBWatchDate.Minute = StartTimeMinute Then
                            Return True
                        End If
                    End If
                ' The weekday comes from the truncated start date sd. A job starting on a Tuesday
                ' therefore runs every Tuesday at its start time.
                Case Frequency.Weekly
                    If DBWatchDate.DayOfWeek = sd.DayOfWeek Then
                        If IsCorrectTime() Then
                            Return True
                        End If
                    End If
                Case Frequency.Monthly
                    If IsTimeToRunMonthly() Then
                        Return True
                    End If
                Case Frequency.Quarterly
                    If IsTimeToRunQuarterly() Then
                        Return True
                    End If
                Case Frequency.Yearly
                    If IsTimeToRunYearly() Then
                        Return True
                    End If
                ' m_IsFirstRun stays True while no execution is recorded. The job therefore fires
                ' at the first watch moment, on or after StartDate's day, whose hour, minute and
                ' AM/PM match.
                Case Frequency.OneTime
                    ' Looks at whether now is scheduled start date/time passing
                    ' If it is, it runs it
                    SetIsFirstRun()
                    If m_IsFirstRun Then
                        If IsCorrectTime() Then
                            Return True

                        End If
                    End If
                Case Frequency.Inactive
                    Return False
                ' Writes an information entry to the Windows event log under a fixed source, then
                ' falls through to False.
                Case Else
                    ' Not a supported Frequency
                    Dim oLog As New EventLog()
                    oLog.Source = "Dorveno Application"
                    Using (oLog)
                        oLog.WriteEntry("ScheduleJob.IsTimeToRun: Unsupported Frequency in scheduled job", EventLogEntryType.Information)
                    End Using
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The moment tested by IsTimeToRun and its helpers, and the value SetDBLastExecutionDate
    ''' saves. It is set by the two-argument constructor or assigned before use.
    ''' </summary>
    Private _DBWatchDate As Date
    Public Property DBWatchDate() As Date
        Get
            Return Me._DBWatchDate
        End Get
        Set(ByVal Value As Date)
            Me._DBWatchDate = Value
        End Set
    End Property

    Public ReadOnly Property Parameters() As ParameterCollection
        Get
            Return m_ParameterCollection
        End Get
    End Property

    Private _HistoryDuration As Integer
    Public Property HistoryDuration() As Integer
        Get
            Return Me._HistoryDuration
        End Get
        Set(ByVal Value As Integer)
            Me._HistoryDuration = Value
        End Set
    End Property

    Private _HistoryType As String = ""
    Public Property HistoryType() As String
        Get
            Return Me._HistoryType
        End Get
        Set(ByVal Value As String)
            Me._HistoryType = Value
        End Set
    End Property

    ''' <summary>
    ''' Comma-separated day numbers where 7 means Sunday and 1 to 6 follow DayOfWeek. UpdateDb and
    ''' InsertIntoDb save it as text.
    ''' </summary>
    Private _DaysToRun As String = ""
    Public Property DaysToRun() As String
        Get
            Return Me._DaysToRun
        End Get
        Set(ByVal Value As String)
            Me._DaysToRun = Value
        End Set
    End Property

    ' Used when emailing reports
    Private _UseRoleForEmail As Boolean
    Public Property UseRoleForEmail() As Boolean
        Get
            Return Me._UseRoleForEmail
        End Get
        Set(ByVal Value As Boolean)
            Me._UseRoleForEmail = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Computes the next run after the current system time, Now, not after DBWatchDate, and
    ''' recomputes it on every read. Date.MinValue means no further run: the job is inactive, a
    ''' one-time run is past, EndDate is passed, or the frequency is unsupported. The starting date
    ''' is StartDate until a run is recorded, then the day of LastExecutionDate, both at the
    ''' configured start time.
    ''' </summary>
    Public ReadOnly Property NextScheduledRun() As Date
        Get
            If Active = False Then
                Return Date.MinValue
            End If

            Dim RunDate As Date
            Dim DateStr As String = ""
            Dim DateFound As Boolean
            Dim CorrectDayOfWeek As Boolean
            Dim DayOfWeek As Integer
            Dim DayOfWeekAr() As String
            Dim MonthStartWeekDay As Integer
            Dim WeekOfMonth As Integer
            Dim TargetWeekDay As System.DayOfWeek
            Dim daysInMonth As Integer
            Dim CurrentDay As Integer
            Dim CurrentWeek As Integer
            Dim endOfMonth As System.DateTime
            Dim fromTime As Integer
            Dim currentQuarter As Integer
            Dim quarterNumber As Integer
            Dim StartMonth As System.DateTime
            Dim lastDayOfQuarter As System.DateTime

            ' Sets the initial date/time for when the job will run
            If Date.Compare(LastExecutionDate, Date.MinValue) = 0 Then
                ' This is the first time running though the schedule, NextScheduledRun
                ' Will always be the StartDate of the schedule
                DateStr = StartDate.ToShortDateString() & " " & CStr(StartTimeHour) & ":" & CStr(StartTimeMinute) & " " & StartTimeAmPm
            Else
                ' This is the second time or greater running through the scheduled job

                Select Case m_Frequency
                    ' Hourly uses the last run's own 24-hour hour with StartTimeMinute and drops
                    ' StartTimeHour and AM/PM. A run at 13:30 gives 13:30 on that day.
                    Case Frequency.Hourly
                        ' Next Scheduled Run for an Hourly Report
                        DateStr = LastExecutionDate.Year & "/" & LastExecutionDate.Month & "/" & LastExecutionDate.Day & " " & _
                                  LastExecutionDate.Hour & ":" & CStr(StartTimeMinute)
                    ' Keeps only the last run's calendar day and reapplies the start time. A daily
                    ' job last run at 9:00 AM starts from 9:00 AM that day, and the loops below
                    ' move it past Now.
                    Case Else
                        ' Sets the initial date/time for when the job will run for all other report types
                        DateStr = LastExecutionDate.Year & "/" & LastExecutionDate.Month & "/" & LastExecutionDate.Day & " " & _
                                CStr(StartTimeHour) & ":" & CStr(StartTimeMinute) & " " & StartTimeAmPm
                End Select
            End If

            ' Runs the Start Date through the following tests to move the date up to when the job will run next
            RunDate = CDate(DateStr)
            ' Each case below first pushes RunDate strictly past Now by its own step, then aligns
            ' it to its schedule rule, then applies EndDate.
            Select Case m_Frequency
                ' No stepping happens here. If the date is already in the past the one-time run is
                ' over, and Date.MinValue is returned.
                Case Frequency.OneTime
                    If RunDate < Now Then
                        Return Date.MinValue

                    Else
                        Return RunDate
                    End If
                ' Example: Now is 14:10 and RunDate starts at 13:30, so one step gives 14:30. With
                ' a window of 8 to 12, the second loop then steps hour by hour through 23:30 and
                ' past midnight to 8:30 the next day, the first hour inside the inclusive window.
                Case Frequency.Hourly
                    ' Move forward to the first run date after the Scheduled start date
                    Do While RunDate <= Now
                        RunDate = RunDate.AddHours(1)
                    Loop


                    ' If set to only run during specific hours, move forward to the next correct hour
                    DateFound = False
                    If HourlyStartTime <> 0 AndAlso HourlyEndTime <> 0 Then


                        While Not DateFound
                            If HourlyStartTime <= RunDate.Hour AndAlso _
                                HourlyEndTime >= RunDate.Hour Then
                                DateFound = True
                            Else
                                RunDate = RunDate.AddHours(1)
                                DateFound = False
                            End If
                        End While
                    Else
                        DateFound = True
                    End If

                    ' When Scheduled job ends, return MinValue so that scheduled job does not run
                    If EndDate <> Date.MinValue AndAlso RunDate > EndDate Then
                        Return Date.MinValue
                    End If

                    Return RunDate
                ' Example: RunDate past Now lands on a Friday and DaysToRun is "1,3". Saturday and
                ' Sunday fail, and Monday matches 1 and is returned. An empty DaysToRun accepts
                ' the first day after Now. CorrectDayOfWeek is only ever set to True, and a True
                ' ends the loop.
                Case Frequency.Daily
                    ' Move forward to the first run date after the Scheduled start date
                    Do While RunDate <= Now
                        RunDate = RunDate.AddDays(1)
                    Loop

                    ' Check to see whether the schedule is set to run on a specific day
                    DateFound = False
                    If DaysToRun.Length > 0 Then
                        While Not DateFound
                            ' Breaks the DaysToRun string property into an array
                            DayOfWeekAr = Split(DaysToRun, ",")

                            ' Sets the Integer DayOfWeek to the DateTime DayOfWeek Property
                            DayOfWeek = RunDate.DayOfWeek

                            ' Determines whether the current day of the week is a day that the
                            '  schedule is set to run
                            For i As Integer = 0 To DayOfWeekAr.Length - 1
                                If DayOfWeek = 0 Then
                                    '  Sunday is 7 in the control but 0 in System.DateTime.DayOfWeek
                                    If CInt(DayOfWeekAr(i)) = 7 Then
                                        CorrectDayOfWeek = True
                                        Exit For
                                    End If
                                Else
                                    If CInt(DayOfWeekAr(i)) = DayOfWeek Then
                                        CorrectDayOfWeek = True
                                        Exit For
                                    End If
                                End If
                            Next

                            ' Adds a day to the RunDate if the current day is not a day the schedule will run
                            If CorrectDayOfWeek = False Then
                                RunDate = RunDate.AddDays(1)

                            Else
                                DateFound = True
                            End If
                        End While
                    End If

                    ' When Scheduled job ends, return MinValue so that scheduled job does not run
                    If EndDate <> Date.MinValue AndAlso RunDate > EndDate Then
                        Return Date.MinValue
                    End If

                    Return RunDate
                ' After passing Now, days are added until the weekday equals StartDate's weekday,
                ' which adds at most six days.
                Case Frequency.Weekly
                    ' Move forward to the first run date after the Scheduled start date
                    Do While RunDate <= Now
                        RunDate = RunDate.AddDays(1)
                    Loop

                    ' Sets the RunDate to the same day of the week as the Start Date
                    DateFound = False
                    While DateFound = False
                        If RunDate.DayOfWeek = StartDate.DayOfWeek Then
                            DateFound = True

                        Else
                            RunDate = RunDate.AddDays(1)
                            DateFound = False
                        End If
                    End While

                    ' When Scheduled job ends, return MinValue so that scheduled job does not run
                    If EndDate <> Date.MinValue AndAlso RunDate > EndDate Then
                        Return Date.MinValue
                    End If

                    Return RunDate
                ' The day-by-day step past Now comes first. Every rule below then searches from
                ' the first start-time moment after Now.
                Case Frequency.Monthly

                    ' Moves forward to the first run date after the Scheduled start date if the Scheduled start date
                    ' has already passed
                    Do While RunDate <= Now
                        RunDate = RunDate.AddDays(1)
                    Loop


                    Select Case MonthlyTypeId
                        ' Example: with MonthlyDay 15 and RunDate on the 20th, the loop walks into
                        ' the next month and stops on its 15th.
                        Case MonthlyType.SpecificDay

                            ' Moves forward to the next day that the schedule will run
                            DateFound = False
                            While DateFound = False
                                If (RunDate.Day = MonthlyDay) Then
                                    DateFound = True

                                Else
                                    RunDate = RunDate.AddDays(1)
                                    DateFound = False
                                End If
                            End While

                        Case MonthlyType.Variable


                            Select Case VariableIntervalId
                                Case VariableInterval.First

                                    Select Case VariableTargetID

                                        ' Walks forward to the next 1st of a month. A RunDate
                                        ' already on the 1st is kept.
                                        Case VariableTarget.Day

                                            ' Moves forward to the next day that the schedule will run
                                            DateFound = False
                                            While DateFound = False
                                                If (RunDate.Day = 1) Then
                                                    DateFound = True
                                                Else
                                                    RunDate = RunDate.AddDays(1)
                                                    DateFound = False
                                                End If
                                            End While
                                        ' Finds the first target weekday of RunDate's month by
                                        ' scanning from the 1st. A month starting on Wednesday
                                        ' with target Monday stops on the 6th. StartMonth is left
                                        ' at midnight of that day. If that is earlier than
                                        ' RunDate, the same scan runs on the next month and its
                                        ' result replaces RunDate.
                                        Case Else
                                            ' Variable Target is a weekday
                                            StartMonth = Date.Parse(CStr(RunDate.Month) & "/1/" & CStr(RunDate.Year))
                                            MonthStartWeekDay = 0

                                            ' Sets the WeekStartDate to the first given TargetWeekDay of the current month
                                            daysInMonth = System.DateTime.DaysInMonth(RunDate.Year, RunDate.Month)
                                            ' VariableTargetID converts straight to
                                            ' System.DayOfWeek because the weekday members share
                                            ' its numbering.
                                            TargetWeekDay = VariableTargetID
                                            For CurrentDay = 1 To daysInMonth
                                                If StartMonth.DayOfWeek = TargetWeekDay Then
                                                    MonthStartWeekDay = CurrentDay
                                                    Exit For
                                                End If
                                                StartMonth = StartMonth.AddDays(1)

                                            Next

                                            If StartMonth < RunDate Then

                                                ' Sets the WeekStartDate to the first given TargetWeekDay of next month
                                                StartMonth = Date.Parse(CStr(RunDate.Month) & "/1/" & CStr(RunDate.Year))
                                                StartMonth = StartMonth.AddMonths(1)

                                                daysInMonth = System.DateTime.DaysInMonth(StartMonth.Year, StartMonth.Month)
                                                For CurrentDay = 1 To daysInMonth
                                                    If StartMonth.DayOfWeek = TargetWeekDay Then
                                                        MonthStartWeekDay = CurrentDay
                                                        RunDate = StartMonth
                                                        Exit For
                                                    End If
                                                    StartMonth = StartMonth.AddDays(1)
                                                Next

                                            Else
                                                RunDate = StartMonth
                                            End If


                                            ' StartMonth carries midnight, so the date is rebuilt
                                            ' here with the configured start time. The SpecificDay
                                            ' and Day paths keep the time RunDate already had.
                                            DateStr = RunDate.ToShortDateString() & " " & CStr(StartTimeHour) & ":" & CStr(StartTimeMinute) & " " & StartTimeAmPm
                                            RunDate = CDate(DateStr)
                                    End Select

                                Case VariableInterval.Last

                                    Select Case VariableTargetID
                                        ' Steps to the last day of RunDate's month. WeekOfMonth
                                        ' here holds that month's day count, for example 30, and a
                                        ' RunDate already on the 30th stays where it is.
                                        Case VariableTarget.Day

                                            WeekOfMonth = System.DateTime.DaysInMonth(RunDate.Year, RunDate.Month)
                                            Do Until RunDate.Day = WeekOfMonth
                                                RunDate = RunDate.AddDays(1)
                                            Loop


                                        ' Scans backward from the last day of RunDate's month to
                                        ' the last target weekday. A 30-day month ending on
                                        ' Tuesday with target Friday stops on the 26th. If that
                                        ' day is earlier than RunDate, the scan repeats in the
                                        ' next month and its result becomes RunDate.
                                        Case Else
                                            ' Variable Target is a weekday
                                            daysInMonth = System.DateTime.DaysInMonth(RunDate.Year, RunDate.Month)

                                            ' Sets the WeekEndDate to the last given TargetWeekDay of the current month
                                            endOfMonth = Date.Parse(CStr(RunDate.Month) & "/" & daysInMonth & "/" & CStr(RunDate.Year))
                                            WeekOfMonth = 0
                                            TargetWeekDay = VariableTargetID
                                            For CurrentWeek = daysInMonth To 1 Step -1
                                                If endOfMonth.DayOfWeek = TargetWeekDay Then
                                                    WeekOfMonth = CurrentWeek
                                                    Exit For

                                                Else
                                                    endOfMonth = endOfMonth.AddDays(-1)
                                                End If
                                            Next

                                            If endOfMonth < RunDate Then

                                                ' Sets the WeekEndDate to the last given TargetWeekDay of next month
                                                endOfMonth = Date.Parse(CStr(RunDate.Month) & "/1/" & CStr(RunDate.Year))
                                                ' The date moves to the 1st of the next month and
                                                ' then to that month's last day. The backward search
                                                ' then starts from that day.
                                                endOfMonth = endOfMonth.AddMonths(1)

                                                daysInMonth = System.DateTime.DaysInMonth(endOfMonth.Year, endOfMonth.Month)
                                                ' Adding daysInMonth - 1 days to the 1st lands on
                                                ' the last day: 1 + 29 gives the 30th of a 30-day
                                                ' month.
                                                endOfMonth = endOfMonth.AddDays(daysInMonth - 1)
                                                For CurrentWeek = daysInMonth To 1 Step -1
                                                    If endOfMonth.DayOfWeek = TargetWeekDay Then
                                                        WeekOfMonth = CurrentWeek
                                                        RunDate = endOfMonth
                                                        Exit For
                                                    Else
                                                        endOfMonth = endOfMonth.AddDays(-1)
                                                    End If

                                                Next
                                            Else
                                                RunDate = endOfMonth
                                            End If


                                            ' Reapplies the start time, because endOfMonth was
                                            ' parsed from a date string that has no time.
                                            DateStr = RunDate.ToShortDateString() & " " & CStr(StartTimeHour) & ":" & CStr(StartTimeMinute) & " " & StartTimeAmPm
                                            RunDate = CDate(DateStr)

                                    End Select
                            End Select
                    End Select

                    ' When Scheduled job ends, return MinValue so that scheduled job does not run
                    If EndDate <> Date.MinValue AndAlso RunDate > EndDate Then Return Date.MinValue
                    Return RunDate
                ' The quarter comes from today's month, not from RunDate, and the chosen quarter
                ' boundary replaces the RunDate found by the loop below. MonthlyTypeId is not
                ' consulted; only VariableIntervalId and VariableTargetID decide the day.
                Case Frequency.Quarterly


                    ' Moves forward to the first run date after the Scheduled start date if the Scheduled start date
                    ' has already passed
                    Do While RunDate <= Now
                        RunDate = RunDate.AddDays(1)
                    Loop

                    currentQuarter = RunDate.Month
                    fromTime = StartTimeHour

                    ' Converts the start hour to 24-hour form for the Date constructor. For
                    ' example 3 PM gives 15, 12 PM stays 12 and 12 AM gives 0.
                    If StartTimeAmPm = "PM" AndAlso fromTime < 12 Then
                        fromTime += 12
                    ElseIf StartTimeAmPm = "AM" AndAlso fromTime = 12 Then
                        fromTime = 0
                    End If

                    ' Sets the starting month of the quarter
                    quarterNumber = 0
                    ' quarterNumber is the quarter 1-4 of today's date, not of RunDate. The
                    ' quarter's first month is 3 × quarter − 2, so quarter 3 gives month 7.
                    Select Case Date.Today.Month
                        Case 1, 2, 3
                            quarterNumber = 1
                        Case 4, 5, 6
                            quarterNumber = 2
                        Case 7, 8, 9
                            quarterNumber = 3
                        Case 10, 11, 12
                            quarterNumber = 4
                    End Select

                    ' Sets the quarter's DateTime start datetime
                    StartMonth = New Date(Date.Today.Year, ((3 * quarterNumber) - 2), 1, fromTime, StartTimeMinute, 0)

                    ' Sets the quarter's DateTime end datetime
                    endOfMonth = New Date(StartMonth.Year, StartMonth.Month + 2, 1, fromTime, StartTimeMinute, 0)

                    ' Sets the end date of scheduled job execution
                    lastDayOfQuarter = endOfMonth.AddMonths(1)

                    ' Example: today in month 8 gives quarter 3, so StartMonth is the 1st of month
                    ' 7 and endOfMonth the 1st of month 9. One month later is the 1st of month 10,
                    ' and one day back is the last day of month 9. In quarter 4 the AddMonths step
                    ' crosses into the next year, and the day back lands on the last day of month
                    ' 12.
                    lastDayOfQuarter = lastDayOfQuarter.AddDays(-1) ' last day of quarter


                    ' Sets the date of scheduled job execution
                    Select Case VariableIntervalId
                        Case VariableInterval.First

                            Select Case VariableTargetID

                                ' One day after the current quarter's last day is the first day of
                                ' the next quarter, at fromTime and StartTimeMinute.
                                Case VariableTarget.Day

                                    ' First day of quarter
                                    RunDate = lastDayOfQuarter.AddDays(1)

                                ' Starts from the next quarter's first day and steps forward until
                                ' the weekday number equals the target, which takes at most six
                                ' days.
                                Case Else
                                    RunDate = lastDayOfQuarter.AddDays(1)

                                    ' First week of quarter
                                    Do Until CInt(VariableTargetID) = CInt(RunDate.DayOfWeek)
                                        RunDate = RunDate.AddDays(1)
                                    Loop


                            End Select
                        ' Last takes the current quarter's last day. For a weekday target it steps
                        ' back from there to the latest such weekday, at most six days earlier.
                        Case VariableInterval.Last

                            Select Case VariableTargetID

                                Case VariableTarget.Day
                                    ' Last day of quarter
                                    RunDate = lastDayOfQuarter

                                Case Else
                                    RunDate = lastDayOfQuarter

                                    ' Last week of quarter
                                    Do Until CInt(VariableTargetID) = CInt(RunDate.DayOfWeek)
                                        RunDate = RunDate.AddDays(-1)
                                    Loop


                            End Select
                    End Select

                    ' When Scheduled job ends, return MinValue so that scheduled job does not run
                    If EndDate <> Date.MinValue AndAlso RunDate > EndDate Then
                        Return Date.MinValue
                    End If

                    Return RunDate


                ' Adds whole years until the date passes Now, so its month, day and start time are
                ' kept. AddYears moves a leap day to the last day of February in other years.
                Case Frequency.Yearly
                    ' Moves forward to the first run date after the Scheduled start date if the Scheduled start date
                    ' has already passed
                    Do While RunDate <= Now
                        RunDate = RunDate.AddYears(1)
                    Loop

                    ' When Scheduled job ends, return MinValue so that scheduled job does not run
                    If EndDate <> Date.MinValue AndAlso RunDate > EndDate Then
                        Return Date.MinValue
                    End If

                    Return RunDate

                Case Frequency.Inactive
                    Return Date.MinValue
                ' Returns Date.MinValue after logging the same message text that IsTimeToRun uses.
                Case Else
                    ' Not a supported Frequency
                    Dim oLog As New EventLog()
                    oLog.Source = "Dorveno Application"
                    Using (oLog)
                        oLog.WriteEntry("ScheduleJob.IsTimeToRun: Unsupported Frequency in scheduled job", EventLogEntryType.Information)
                    End Using
                    Return Date.MinValue
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Creates the empty ParameterCollection that GetFromDB and DeleteFromDb rely on. The other
    ''' constructors chain to this one before loading for that reason.
    ''' </summary>
    Public Sub New()
        m_ExistsInDb = False
        m_IsTimeToRun = False
        m_IsFirstRun = False
        IsAlertReport = False
        SaveEmptyAlert = False
        m_ParameterCollection = New ParameterCollection()
        IsUnmanagedReport = False
    End Sub

    ''' <summary>
    ''' Loads the job at once. If no joined row exists for JobId, the object keeps its defaults and
    ''' ExistsInDb stays False.
    ''' </summary>
    Public Sub New(ByVal JobId As Integer)
        Me.New()
        Me.JobId = JobId

        ' Retrieves the job from the database and stores it in this object
        GetFromDB()
    End Sub

    ''' <summary>
    ''' Like the JobId constructor, but it also fixes the moment that IsTimeToRun will test.
    ''' GetFromDB does not touch DBWatchDate, so the value survives the load.
    ''' </summary>
    Public Sub New(ByVal JobId As Integer, ByVal DBWatchDate As Date)
        Me.New()
        Me.DBWatchDate = DBWatchDate
        Me.JobId = JobId

        ' Retrieves the job from the database and stores it in this object
        GetFromDB()
    End Sub

#Region "PrivateMethods"
    ''' <summary>
    ''' Fires when the watch date has StartDate's month and day and IsCorrectTime matches. The year
    ''' is not compared, and a start on a leap day only matches in leap years.
    ''' </summary>
    Private Function IsTimeToRunYearly() As Boolean
        Dim CurrentDayMonth As Boolean

        If Active = False Then
            Return False
        End If

        CurrentDayMonth = False

        ' If the month, day, and hour are current, the scheduled job is set to run
        If DBWatchDate.Month = StartDate.Month Then
            If DBWatchDate.Day = StartDate.Day Then
                If IsCorrectTime() Then
                    CurrentDayMonth = True
                End If
            End If
        End If

        Return CurrentDayMonth
    End Function

    ''' <summary>
    ''' Every path ends in IsCorrectTime, either directly or through IsFirstDayOfWeek or
    ''' IsLastDayOfWeek. A MonthlyTypeId or VariableIntervalId outside its enumeration leaves
    ''' returnVal at False.
    ''' </summary>
    Private Function IsTimeToRunMonthly() As Boolean

        If Active = False Then
            Return False
        End If

        Dim returnVal As Boolean
        Dim daysInMonth As Integer


        Select Case MonthlyTypeId
            Case MonthlyType.SpecificDay
                returnVal = False
                ' If a specific day of the month is set to run and the time is correct, the scheduled job runs
                If DBWatchDate.Day = MonthlyDay Then
                    If IsCorrectTime() Then
                        returnVal = True
                    End If
                End If

            Case MonthlyType.Variable
                Select Case VariableIntervalId

                    Case VariableInterval.First

                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                ' If the first day of the month runs and the correct time is selected, the scheduled job is set to run
                                returnVal = False
                                If DBWatchDate.Day = 1 Then
                                    If IsCorrectTime() Then
                                        returnVal = True
                                    End If
                                End If
                            Case Else
                                ' If a specific day of the week is not set to run and the time is correct during the first week
                                ' of the month, the scheduled job is set to run
                                returnVal = IsFirstDayOfWeek(VariableTargetID)

                        End Select
                    Case VariableInterval.Last

                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                ' If the last day of the month runs and the correct time is selected, the scheduled job is set to run
                                returnVal = False
                                ' Comparing against DaysInMonth makes the last day 28, 29, 30 or
                                ' 31, whichever the watch month has.
                                daysInMonth = System.DateTime.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month)

                                If daysInMonth = DBWatchDate.Day Then
                                    If IsCorrectTime() Then
                                        returnVal = True
                                    End If
                                End If

                            Case Else
                                ' If a specific day of the week is not set to run and the time is correct during the last week
                                ' of the month, the scheduled job is set to run
                                returnVal = IsLastDayOfWeek(VariableTargetID)
                        End Select
                End Select


        End Select



        Return returnVal



    End Function

    ''' <summary>
    ''' Months 2, 5, 8 and 11 never fire. Combinations such as Last in month 1 or First in month 3
    ''' also return False. MonthlyTypeId plays no part here.
    ''' </summary>
    Private Function IsTimeToRunQuarterly() As Boolean
        Dim WatchMonth As Integer

        If Active = False Then
            Return False
        End If

        Dim returnVal As Boolean

        returnVal = False
        WatchMonth = DBWatchDate.Month

        ' First is due in the first month of a quarter (1, 4, 7 or 10), on its first day or its
        ' first target weekday; Last in the last month (3, 6, 9 or 12), on its last day or its
        ' last target weekday.
        Select Case WatchMonth

            Case 1, 4, 7, 10

                Select Case VariableIntervalId

                    Case VariableInterval.First


                        Select Case VariableTargetID

                            Case VariableTarget.Day
                                ' If the first day of the quarter runs and the correct time is selected, 
                                '  the scheduled job is set to run
                                If DBWatchDate.Day = 1 Then
                                    If IsCorrectTime() Then
                                        returnVal = True
                                    End If
                                End If

                            Case Else
                                ' If a specific day of the week is not set to run and the time is correct during the first week
                                ' of the first month of the quarter, the scheduled job is set to run

                                returnVal = IsFirstDayOfWeek(VariableTargetID)
                        End Select
                End Select
            Case 3, 6, 9, 12
                Select Case VariableIntervalId
                    Case VariableInterval.Last
                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                ' If the last day of the quarter runs and the correct time is selected,
                                '  the scheduled job is set to run
                                If DBWatchDate.Day = System.DateTime.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month) Then
                                    If IsCorrectTime() Then
                                        returnVal = True
                                    End If
                                End If
                            Case Else
                                ' In the quarter's last month, the last target weekday of that
                                ' month is also the last one of the quarter.
                                returnVal = IsLastDayOfWeek(VariableTargetID)
                        End Select
                End Select
        End Select

        Return returnVal
    End Function

    ''' <summary>
    ''' Finds the day number of the first TargetDayOfWeek in DBWatchDate's month by scanning forward
    ''' from the 1st, so the result is between 1 and 7. A month starting on Saturday with target
    ''' Monday gives Saturday 1, Sunday 2, Monday 3. Only the 3rd matches, and only at the start
    ''' time.
    ''' </summary>
    Private Function IsFirstDayOfWeek(ByVal TargetDayOfWeek As System.DayOfWeek) As Boolean
        Dim dayNumber As Integer
        Dim daysInMonth As Integer

        Dim weekStartDate As System.DateTime
        Dim firstWeekDayOfMonth As Integer

        ' If the target of a variable day runs and the first day of the week and time of day are correct,
        '  the scheduled job is set to run
        If Active = False Then
            Return False
        End If
        weekStartDate = Date.Parse(CStr(DBWatchDate.Month) & "/1/" & CStr(DBWatchDate.Year))
        ' If no day matches, 0 remains; it can never equal a real day, so the result is False. A
        ' target of Day (7) would give this result.
        firstWeekDayOfMonth = 0

        ' Determines which day of the week is the first target day
        daysInMonth = System.DateTime.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month)
        dayNumber = 0
        For dayNumber = 1 To daysInMonth
            If weekStartDate.DayOfWeek = TargetDayOfWeek Then
                firstWeekDayOfMonth = dayNumber
                Exit For
            End If
            weekStartDate = weekStartDate.AddDays(1)

        Next

        If DBWatchDate.Day = firstWeekDayOfMonth Then
            If IsCorrectTime() Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Works like IsFirstDayOfWeek from the other end: it starts at the month's last day and steps
    ''' back to the last TargetDayOfWeek, which lies within the last seven days. A 31-day month
    ''' ending on Sunday with target Friday checks the 31st and the 30th, then stops on the 29th.
    ''' </summary>
    Private Function IsLastDayOfWeek(ByVal TargetDayOfWeek As System.DayOfWeek) As Boolean
        Dim dayNumber As Integer
        Dim daysInMonth As Integer


        Dim weekEndDate As System.DateTime
        Dim lastWeekDayOfMonth As Integer

        ' If the target of a variable day runs and the last day of the week and time of day are correct,
        '  the scheduled job is set to run
        If Active = False Then
            Return False
        End If
        ' Retrieves the days in month
        daysInMonth = System.DateTime.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month)

        ' Determines which day of the week is the last target day
        weekEndDate = Date.Parse(CStr(DBWatchDate.Month) & "/" & CStr(daysInMonth) & "/" & CStr(DBWatchDate.Year))
        lastWeekDayOfMonth = 0
        dayNumber = 0

        For dayNumber = daysInMonth To 1 Step -1
            If weekEndDate.DayOfWeek = TargetDayOfWeek Then
                lastWeekDayOfMonth = dayNumber
                Exit For
            Else
                weekEndDate = weekEndDate.AddDays(-1)
            End If
        Next

        If DBWatchDate.Day = lastWeekDayOfMonth Then
            If IsCorrectTime() Then
                Return True

            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Converts the 24-hour watch hour to the 12-hour form used by StartTimeHour and StartTimeAmPm,
    ''' then requires hour, minute and AM/PM all to match. Seconds are ignored, so any moment within
    ''' the start minute qualifies. Hour 0 gives 12 AM, 1 to 11 stay AM, 12 gives 12 PM, and 13 to
    ''' 23 give 1 to 11 PM. So 15:30 matches hour 3, minute 30 and "PM".
    ''' </summary>
    Private Function IsCorrectTime() As Boolean
        Dim DBWatchDateHour As Integer
        Dim DBWatchDateAmPm As String

        If Active = False Then
            Return False
        End If

        DBWatchDateHour = 0
        DBWatchDateAmPm = ""
        If DBWatchDate.Hour > 12 Then
            DBWatchDateHour = DBWatchDate.Hour - 12
            DBWatchDateAmPm = "PM"
        ElseIf DBWatchDate.Hour = 12 Then
            DBWatchDateHour = DBWatchDate.Hour
            DBWatchDateAmPm = "PM"
        ElseIf DBWatchDate.Hour = 0 Then
            DBWatchDateHour = 12
            DBWatchDateAmPm = "AM"

        Else
            DBWatchDateHour = DBWatchDate.Hour
            DBWatchDateAmPm = "AM"
        End If

        If DBWatchDateHour = StartTimeHour Then
            If DBWatchDate.Minute = StartTimeMinute Then
                If DBWatchDateAmPm = StartTimeAmPm Then
                    Return True

                End If
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Reads only the first MonthlySchedule row for JobId. With no row, the four monthly properties
    ''' keep their current values. GetInt32 requires the columns to hold 32-bit integers, which are
    ''' assigned to the enum properties by number.
    ''' </summary>
    Private Sub GetMonthlyScheduleFromDb(ByVal JobId As Integer)
        Dim dr As System.Data.OleDb.OleDbDataReader

        Dim sql As String = "SELECT * FROM MonthlySchedule WHERE JobID = " & JobId

        dr = SQLHelper.GetDataReader(sql)

        ' Determines whether the job is a monthly report
        If dr.Read() Then
            ' Sole record containing the job's monthly report settings
            MonthlyTypeId = dr.GetInt32(dr.GetOrdinal("MonthlyType"))
            MonthlyDay = dr.GetInt32(dr.GetOrdinal("MonthlyDay"))
            VariableIntervalId = dr.GetInt32(dr.GetOrdinal("VariableInterval"))
            VariableTargetID = dr.GetInt32(dr.GetOrdinal("VariableTarget"))
        End If
        dr.Close()
    End Sub

    ''' <summary>
    ''' Saves the job's MonthlySchedule settings. HasRows on the SELECT decides between an UPDATE of
    ''' the four settings and a call to InsertIntoMonthlyScheduleDb, so a job that has just become
    ''' monthly or quarterly gains its row here.
    ''' </summary>
    Private Sub UpdateMonthlyScheduleDb()
        Dim qryReader As System.Data.OleDb.OleDbDataReader
        Dim sb As New StringBuilder()
        Dim rowsAffected As Integer

        qryReader = SQLHelper.GetDataReader("SELECT * FROM MonthlySchedule WHERE JobID = " & JobId)


        If qryReader.HasRows Then
            sb.Append("UPDATE MonthlySchedule SET MonthlyType = ")
            sb.Append(MonthlyTypeId)
            sb.Append(", MonthlyDay = ")
            sb.Append(MonthlyDay)
            sb.Append(", VariableInterval = ")
            sb.Append(VariableIntervalId)
            sb.Append(", VariableTarget = ")
            sb.Append(VariableTargetID)
            sb.Append(" WHERE JobID = ")
            sb.Append(JobId)

            rowsAffected = SQLHelper.ExecuteSQLCommand(sb.ToString())
        Else
            ' The JobId does not exist in the MonthlySchedule table 
            InsertIntoMonthlyScheduleDb(JobId)
        End If
    End Sub

    ''' <summary>
    ''' Takes the id as a parameter because InsertIntoDb passes the id returned by
    ''' SQLHelper.ExecuteInsert. The settings come from the current properties and are appended in
    ''' the same order as the column list.
    ''' </summary>
    Private Sub InsertIntoMonthlyScheduleDb(ByVal JobId As Integer)
        Dim sb As New StringBuilder()
        Dim rowsAffected As Integer

        sb.Append("INSERT INTO MonthlySchedule(JobID, MonthlyType, MonthlyDay, ")
        sb.Append("VariableInterval, VariableTarget) VALUES (")
        sb.Append(JobId)
        sb.Append(", ")
        sb.Append(MonthlyTypeId)
        sb.Append(", ")
        sb.Append(MonthlyDay)
        sb.Append(", ")
        sb.Append(VariableIntervalId)
        sb.Append(", ")
        sb.Append(VariableTargetID)
        sb.Append(")")

        rowsAffected = SQLHelper.ExecuteSQLCommand(sb.ToString())
    End Sub

    ''' <summary>
    ''' Removes the job's MonthlySchedule row. UpdateDb calls it for every other frequency and
    ''' DeleteFromDb always calls it, so a job moved off monthly or quarterly keeps no stale row.
    ''' </summary>
    Private Sub DeleteMonthlyScheduleFromDb()
        'Deletes the job's monthly schedule from database
        Dim sql As String = "DELETE FROM MonthlySchedule WHERE JobID = " & JobId
        Dim rowsAffected As Integer

        rowsAffected = SQLHelper.ExecuteSQLCommand(sql)
    End Sub

    ''' <summary>
    ''' Ids 1 to 7 map to the members with the same value. 0 and any unknown id become Inactive, so
    ''' IsTimeToRun returns False and NextScheduledRun returns Date.MinValue for them.
    ''' </summary>
    Private Sub SetFrequency()
        ' Determines and sets the job's frequency for use in the IsTimeToRun function
        Select Case m_FrequencyId
            Case 1
                m_Frequency = Frequency.Daily
            Case 2
                m_Frequency = Frequency.Hourly
            Case 3
                m_Frequency = Frequency.OneTime
            Case 4
                m_Frequency = Frequency.Weekly
            Case 5
                m_Frequency = Frequency.Monthly
            Case 6
                m_Frequency = Frequency.Quarterly
            Case 7
                m_Frequency = Frequency.Yearly
            Case Else
                m_Frequency = Frequency.Inactive
        End Select
    End Sub

    ''' <summary>
    ''' Only ever raises the flag. Nothing in the class sets it back to False once it is True.
    ''' </summary>
    Private Sub SetIsFirstRun()
        If Date.Compare(m_LastExecutionDate, Date.MinValue) = 0 Then
            m_IsFirstRun = True
        End If
    End Sub

    ''' <summary>
    ''' With HTMLRowNumber "3" and JobId 42, this yields a checkbox named and identified S3 and a
    ''' hidden input HID3 whose value is 42. The row's checkbox and its job id thus share a suffix.
    ''' </summary>
    Private Sub BuildSelectHTML()
        Dim sb As New StringBuilder()

        sb.Append("<input type=""checkbox"" name=""S")
        sb.Append(HTMLRowNumber)
        sb.Append(""" id=""S")
        sb.Append(HTMLRowNumber)
        sb.Append(""">")
        sb.Append("<input type=""hidden"" id=""HID")
        sb.Append(HTMLRowNumber)
        sb.Append(""" value=""")
        sb.Append(JobId)
        sb.Append(""" name=""HID")
        sb.Append(HTMLRowNumber)
        sb.Append(""">")
        m_SelectCheckBoxHTML = sb.ToString()
    End Sub

#End Region

#Region "PublicMethods"
    ''' <summary>
    ''' JobId must be set first. The inner joins return a row only when the job's report, that
    ''' report's folder and the job's role all exist. With no row, every property keeps its value
    ''' and ExistsInDb stays False, but the parameter collection is still loaded for JobId
    ''' afterwards.
    ''' </summary>
    Public Sub GetFromDB()
        Dim dr As System.Data.OleDb.OleDbDataReader
        Dim sql As New StringBuilder()
        sql.Append("SELECT ScheduleJobs.*, Folders.FolderID, Folders.Folder, Roles.Role, Reports.FileName ")
        sql.Append("FROM Folders INNER JOIN ((ScheduleJobs INNER JOIN Reports ON ScheduleJobs.ReportID = Reports.ReportID) ")
        sql.Append("INNER JOIN Roles ON ScheduleJobs.RoleID = Roles.RoleID) ON Folders.FolderID = Reports.FolderID ")
        sql.Append("WHERE ScheduleJobs.JobID = ")
        sql.Append(JobId)
        dr = SQLHelper.GetDataReader(sql.ToString())

        ' The loop copies each returned row in turn, so if the filter matched several rows, the
        ' last one read would win.
        While (dr.Read())
            If Not IsDBNull(dr("JobDescription")) Then
                JobDescription = dr("JobDescription").ToString()
            End If

            ' FolderID, ReportID, RoleID, CreatedBy, CreatedDate, ModifiedDate and the Boolean
            ' flag columns are read without a null test. A DBNull in any of them makes the CInt,
            ' CBool or CDate conversion throw.
            FolderID = CInt(dr("FolderID"))
            Folder = dr("Folder").ToString()
            ReportID = CInt(dr("ReportID"))
            ' Report takes the FileName column from Reports.
            Report = dr("FileName").ToString()
            RoleID = CInt(dr("RoleID"))
            Role = dr("Role").ToString()

            ' Sets the job's Scheduled job frequency and determine whether the job runs monthly
            If Not dr.IsDBNull(dr.GetOrdinal("FrequencyID")) Then
                ' Writes the field directly rather than through FrequencyId, so SetFrequency is
                ' called by hand to keep m_Frequency in step.
                m_FrequencyId = dr.GetInt32(dr.GetOrdinal("FrequencyID"))
                SetFrequency()

                ' Retrieves the job's monthly schedule if the job is a monthly report
                If m_FrequencyId = Frequency.Monthly Or m_FrequencyId = Frequency.Quarterly Then
                    ' Quarterly jobs also read MonthlySchedule, because their First/Last interval
                    ' and their target are stored in that table.
                    GetMonthlyScheduleFromDb(JobId)
                End If
            End If

            ' Sets the job's Scheduled job start date
            If Not dr.IsDBNull(dr.GetOrdinal("StartDate")) Then
                StartDate = dr.GetDateTime(dr.GetOrdinal("StartDate"))
            Else
                StartDate = Date.MinValue
            End If

            ' Sets the job's Scheduled job end date
            If Not dr.IsDBNull(dr.GetOrdinal("EndDate")) Then
                EndDate = dr.GetDateTime(dr.GetOrdinal("EndDate"))
            Else
                EndDate = Date.MinValue
            End If

            ' Sets the job's Scheduled job start time and determines whether the job is a one-time report
            If Not IsDBNull(dr("StartTimeHour")) Then
                StartTimeHour = CInt(dr("StartTimeHour"))
            Else
                StartTimeHour = 12
            End If

            If Not IsDBNull(dr("StartTimeMinute")) Then
                StartTimeMinute = CInt(dr("StartTimeMinute"))
            Else
                StartTimeMinute = 0
            End If

            If Not IsDBNull(dr("StartTimeAmPm")) Then
                StartTimeAmPm = dr("StartTimeAmPm").ToString()
            Else
                StartTimeAmPm = "AM"
            End If

            ' Sets the daily hours in which the job runs if the job is an hourly report
            If Not IsDBNull(dr("HourlyStartTime")) Then
                HourlyStartTime = CInt(dr("HourlyStartTime"))
            Else
                HourlyStartTime = 0
            End If

            If Not IsDBNull(dr("HourlyEndTime")) Then
                HourlyEndTime = CInt(dr("HourlyEndTime"))
            Else
                HourlyEndTime = 0
            End If


            If Not dr.IsDBNull(dr.GetOrdinal("LastExecutionDate")) Then
                ' Assigned to the field, which skips the property setter; the SetIsFirstRun call
                ' below applies the same rule. A null column leaves the previous value, which is
                ' Date.MinValue on a fresh object.
                m_LastExecutionDate = dr.GetDateTime(dr.GetOrdinal("LastExecutionDate"))

            End If
            SetIsFirstRun()

            If Not dr.IsDBNull(dr.GetOrdinal("OutputTypeID")) Then
                ' Assigned to the field directly. The OutputTypeId setter's SetFrequency call is
                ' not needed, because m_Frequency was already set above.
                m_OutputTypeId = dr.GetInt32(dr.GetOrdinal("OutputTypeID"))
            End If

            LiveDataIsDisabled = CBool(dr("DisableLiveData"))
            IsEmailReport = CBool(dr("IsEmailReport"))

            If Not IsDBNull(dr("SendMailTo")) Then
                SendMailTo = dr("SendMailTo").ToString()

            Else
                SendMailTo = ""
            End If

            If Not IsDBNull(dr("MailFrom")) Then
                MailFrom = dr("MailFrom").ToString()

            Else
                MailFrom = ""
            End If

            If Not IsDBNull(dr("MailSubject")) Then
                MailSubject = dr("MailSubject").ToString()
            Else
                MailSubject = ""
            End If


            If Not IsDBNull(dr("MailBody")) Then
                MailBody = dr("MailBody").ToString()

            Else
                MailBody = ""
            End If

            IsAlertReport = CBool(dr("IsAlertReport"))

            If Not IsDBNull(dr("AlertTableColumn")) Then
                AlertTableColumn = dr("AlertTableColumn").ToString()

            Else
                AlertTableColumn = ""
            End If

            SaveEmptyAlert = CBool(dr("SaveEmptyAlert"))

            IsUnmanagedReport = CBool(dr("IsUnmanagedReport"))

            If Not IsDBNull(dr("OutputFileName")) Then
                UnmanagedOutputFileName = dr("OutputFileName").ToString()
            Else
                UnmanagedOutputFileName = ""
            End If

            If Not IsDBNull(dr("FTPHostName")) Then
                FTPHostname = dr("FTPHostName").ToString()
            Else
                FTPHostname = ""
            End If

            If Not IsDBNull(dr("FTPUserName")) Then
                FTPUsername = dr("FTPUserName").ToString()
            Else
                FTPUsername = ""
            End If

            If Not IsDBNull(dr("FTPPassword")) Then
                FTPPassword = dr("FTPPassword").ToString()
            Else
                FTPPassword = ""
            End If

            If Not IsDBNull(dr("FTPRemoteFolder")) Then
                FTPRemoteFolder = dr("FTPRemoteFolder").ToString()
            Else
                FTPRemoteFolder = ""
            End If

            If Not IsDBNull(dr("FTPFileName")) Then
                FTPFileName = dr("FTPFileName").ToString()
            Else
                FTPFileName = ""
            End If

            If Not IsDBNull(dr("FTPPort")) Then
                FTPPort = CInt(dr("FTPPort"))
            Else
                FTPPort = 21
            End If


            If Not IsDBNull(dr("FTPTransferType")) Then
                FTPTransferType = dr("FTPTransferType").ToString()
            Else
                FTPTransferType = ""
            End If

            If Not IsDBNull(dr("PrinterName")) Then
                PrinterName = dr("PrinterName").ToString()
            Else
                PrinterName = ""
            End If

            If Not IsDBNull(dr("HistoryDuration")) Then
                ' A null HistoryDuration leaves the current value, which is 0 on a fresh object.
                HistoryDuration = CInt(dr("HistoryDuration"))
            End If

            If Not IsDBNull(dr("HistoryType")) Then
                HistoryType = dr("HistoryType").ToString()
            Else
                HistoryType = ""
            End If

            If Not IsDBNull(dr("DaysToRun")) Then
                DaysToRun = dr("DaysToRun").ToString()
            Else
                DaysToRun = ""
            End If

            Me.UseEachUserInRole = CBool(dr("UseEachUserInRole"))
            UseRoleForEmail = CBool(dr("UseRoleForEmail"))

            If Not IsDBNull(dr("Active")) Then
                Active = CBool(dr("Active"))
            Else
                ' A null Active counts as active, the same as the field default.
                Active = True
            End If

            CreatedBy = CInt(dr("CreatedBy"))
            CreatedDate = CDate(dr("CreatedDate"))
            ModifiedBy = dr("ModifiedBy").ToString()
            ModifiedDate = CDate(dr("ModifiedDate"))
            ' Set only inside the loop, so it records that a joined row was actually found.
            m_ExistsInDb = True

        End While
        dr.Close()

        ' Runs even when no job row was found.
        m_ParameterCollection.GetFromDB(JobId)

    End Sub


    ''' <summary>
    ''' Rewrites every editable ScheduleJobs column for JobId in one UPDATE and leaves CreatedBy and
    ''' CreatedDate alone. Date.MinValue dates and zero hourly bounds become Null. Afterwards the
    ''' MonthlySchedule row is updated, inserted or deleted according to the frequency.
    ''' </summary>
    Public Sub UpdateDb()
        Dim dbData As New DBColumnData
        Dim sb As New StringBuilder()

        sb.Append("UPDATE ScheduleJobs SET ")
        sb.Append("JobDescription = ")
        sb.Append(dbData.FormatForSQL(JobDescription))
        sb.Append(", ReportID = ")
        sb.Append(ReportID)
        sb.Append(", RoleID = ")
        sb.Append((RoleID))
        sb.Append(", FrequencyID = ")
        sb.Append(m_FrequencyId)

        sb.Append(", StartDate = ")
        dbData.DBDataType = DBColumnData.DataType.DBString
        If Date.Compare(StartDate, Date.MinValue) <> 0 Then
            sb.Append(DBColumnData.FormatDate(StartDate))
        Else
            sb.Append("Null")
        End If

        sb.Append(", EndDate = ")
        If Date.Compare(EndDate, Date.MinValue) <> 0 Then
            sb.Append(DBColumnData.FormatDate(EndDate))
        Else
            sb.Append("Null")

        End If

        sb.Append(", StartTimeHour = ")
        sb.Append(StartTimeHour.ToString())
        sb.Append(", StartTimeMinute = ")
        sb.Append(StartTimeMinute.ToString())
        sb.Append(", StartTimeAmPm = ")
        sb.Append(dbData.FormatForSQL(StartTimeAmPm))

        sb.Append(", NextRunDate = ")
        ' NextScheduledRun is evaluated against the clock at save time, once for this test and
        ' again for the value written.
        If Date.Compare(NextScheduledRun, Date.MinValue) <> 0 Then
            sb.Append(DBColumnData.FormatDate(NextScheduledRun))
        Else
            sb.Append("Null")
        End If

        sb.Append(", HourlyStartTime = ")
        If HourlyStartTime = 0 Then
            sb.Append("Null")
        Else
            sb.Append(HourlyStartTime.ToString())
        End If

        sb.Append(", HourlyEndTime = ")
        If HourlyEndTime = 0 Then
            sb.Append("Null")
        Else
            sb.Append(HourlyEndTime.ToString())
        End If

        ' Needs to nullify the last execution date in order for daily reports and
        ' weekly reports that are edited after their last execution date to run
        If Date.Compare(m_LastExecutionDate, Date.MinValue) = 0 Then
            ' When a last execution is recorded, the column is left out of the statement, so the
            ' stored date is kept.
            sb.Append(", LastExecutionDate = ")
            sb.Append("Null")

        End If

        sb.Append(", OutputTypeID = ")
        sb.Append(m_OutputTypeId)
        sb.Append(", DisableLiveData = ")
        sb.Append(DBColumnData.FormatBoolean(LiveDataIsDisabled))
        sb.Append(", IsEmailReport = ")
        sb.Append(DBColumnData.FormatBoolean(IsEmailReport))

        sb.Append(", SendMailTo = ")
        sb.Append(dbData.FormatForSQL(SendMailTo))

        sb.Append(", MailFrom = ")
        sb.Append(dbData.FormatForSQL(MailFrom))

        sb.Append(", MailSubject = ")
        sb.Append(dbData.FormatForSQL(MailSubject))

        sb.Append(", MailBody = ")
        sb.Append(dbData.FormatForSQL(MailBody))

        sb.Append(", IsAlertReport = ")
        sb.Append(DBColumnData.FormatBoolean(IsAlertReport))

        sb.Append(", AlertTableColumn = ")
        sb.Append(dbData.FormatForSQL(AlertTableColumn))

        sb.Append(", SaveEmptyAlert = ")
        sb.Append(DBColumnData.FormatBoolean(SaveEmptyAlert))

        sb.Append(", IsUnmanagedReport = ")
        sb.Append(DBColumnData.FormatBoolean(IsUnmanagedReport))

        sb.Append(", OutputFileName = ")
        sb.Append(dbData.FormatForSQL(UnmanagedOutputFileName))

        sb.Append(", FTPHostName = ")
        sb.Append(dbData.FormatForSQL(FTPHostname))
        sb.Append(", FTPUserName = ")
        sb.Append(dbData.FormatForSQL(FTPUsername))
        sb.Append(", FTPPassword = ")
        sb.Append(dbData.FormatForSQL(FTPPassword))
        sb.Append(", FTPRemoteFolder = ")
        sb.Append(dbData.FormatForSQL(FTPRemoteFolder))
        sb.Append(", FTPFileName = ")
        sb.Append(dbData.FormatForSQL(FTPFileName))
        sb.Append(", FTPPort = ")
        sb.Append(FTPPort)
        sb.Append(", FTPTransferType = ")
        sb.Append(dbData.FormatForSQL(FTPTransferType))

        sb.Append(", PrinterName = ")
        sb.Append(dbData.FormatForSQL(PrinterName))

        sb.Append(", HistoryDuration = ")
        sb.Append(HistoryDuration.ToString())
        sb.Append(", HistoryType = ")
        sb.Append(dbData.FormatForSQL(HistoryType))
        sb.Append(", DaysToRun = ")
        sb.Append(dbData.FormatForSQL(DaysToRun))

        sb.Append(", UseEachUserInRole = ")
        sb.Append(DBColumnData.FormatBoolean(Me.UseEachUserInRole))

        sb.Append(", UseRoleForEmail = ")
        sb.Append(DBColumnData.FormatBoolean(UseRoleForEmail))
        sb.Append(", Active = ")
        sb.Append(DBColumnData.FormatBoolean(Active))

        sb.Append(", ModifiedBy = ")
        ' ModifiedBy goes through the shared FormatStringForSQL, not the instance FormatForSQL
        ' used for the other text columns.
        sb.Append(DBColumnData.FormatStringForSQL(ModifiedBy))
        sb.Append(", ModifiedDate = ")
        sb.Append(DBColumnData.FormatDate(ModifiedDate))

        sb.Append(" WHERE JobID = ")
        sb.Append(JobId)

        Dim rowsAffected As Integer = SQLHelper.ExecuteSQLCommand(sb.ToString())

        ' Updates the job's monthly schedule if the job is a monthly report
        If m_FrequencyId = Frequency.Monthly Or m_FrequencyId = Frequency.Quarterly Then
            ' Monthly and quarterly schedules keep their settings in MonthlySchedule. Every other
            ' frequency has its row removed.
            UpdateMonthlyScheduleDb()
        Else
            DeleteMonthlyScheduleFromDb()
        End If
    End Sub

    ''' <summary>
    ''' Inserts the job as a new ScheduleJobs row, sets JobId to the id that SQLHelper.ExecuteInsert
    ''' returns, and returns that id. The column list and the VALUES are matched by position: 42 of
    ''' each, with NextRunDate after HourlyEndTime in both. A new column must therefore go in the
    ''' same place in each list. On a fresh object LastExecutionDate is Date.MinValue, so the saved
    ''' NextRunDate is computed from StartDate.
    ''' </summary>
    Public Function InsertIntoDb() As Integer
        Dim dbData As New DBColumnData


        Dim sb As New StringBuilder()
        sb.Append("INSERT INTO ScheduleJobs (JobDescription, ReportID, RoleID, ")
        sb.Append("FrequencyID, StartDate, EndDate, StartTimeHour, ")
        sb.Append("StartTimeMinute, StartTimeAmPm, HourlyStartTime, HourlyEndTime, NextRunDate, OutputTypeID, ")
        sb.Append("DisableLiveData, IsEmailReport, SendMailTo, MailFrom, ")
        sb.Append("MailSubject, MailBody, IsAlertReport, AlertTableColumn, ")
        sb.Append("SaveEmptyAlert, IsUnmanagedReport, OutputFileName, FTPHostName, ")
        sb.Append("FTPUserName, FTPPassword, FTPRemoteFolder, FTPFileName, FTPPort, FTPTransferType, ")
        sb.Append("PrinterName, HistoryDuration, HistoryType, DaysToRun, UseEachUserInRole, UseRoleForEmail, Active, ")
        sb.Append("CreatedBy, CreatedDate, ModifiedBy, ModifiedDate) VALUES (")
        sb.Append(dbData.FormatForSQL(JobDescription))
        sb.Append(", ")
        sb.Append(ReportID)
        sb.Append(", ")
        sb.Append((RoleID))
        sb.Append(", ")
        sb.Append(m_FrequencyId)
        sb.Append(", ")

        dbData.DBDataType = DBColumnData.DataType.DBString
        If Date.Compare(StartDate, Date.MinValue) <> 0 Then
            sb.Append(DBColumnData.FormatDate(StartDate))
        Else
            sb.Append("Null")
        End If

        sb.Append(", ")
        If Date.Compare(EndDate, Date.MinValue) <> 0 Then
            sb.Append(DBColumnData.FormatDate(EndDate))
        Else
            sb.Append("Null")
        End If

        sb.Append(", ")
        sb.Append(StartTimeHour)
        sb.Append(", ")
        sb.Append(StartTimeMinute)
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(StartTimeAmPm))

        sb.Append(", ")
        If HourlyStartTime = 0 Then
            sb.Append("Null")
        Else
            sb.Append(HourlyStartTime.ToString())
        End If

        sb.Append(", ")
        If HourlyEndTime = 0 Then
            sb.Append("Null")
        Else
            sb.Append(HourlyEndTime.ToString())
        End If

        sb.Append(", ")
        If Date.Compare(NextScheduledRun, Date.MinValue) <> 0 Then
            sb.Append(DBColumnData.FormatDate(NextScheduledRun))
        Else
            sb.Append("Null")
        End If

        sb.Append(", ")
        sb.Append(m_OutputTypeId)
        sb.Append(", ")
        sb.Append(DBColumnData.FormatBoolean(LiveDataIsDisabled))
        sb.Append(", ")
        sb.Append(DBColumnData.FormatBoolean(IsEmailReport))
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(SendMailTo))
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(MailFrom))

        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(MailSubject))
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(MailBody))
        sb.Append(", ")
        sb.Append(DBColumnData.FormatBoolean(IsAlertReport))
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(AlertTableColumn))
        sb.Append(", ")
        sb.Append(DBColumnData.FormatBoolean(SaveEmptyAlert))

        sb.Append(", ")
        sb.Append(DBColumnData.FormatBoolean(IsUnmanagedReport))

        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(UnmanagedOutputFileName))

        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(FTPHostname))
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(FTPUsername))
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(FTPPassword))
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(FTPRemoteFolder))
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(FTPFileName))
        sb.Append(", ")
        sb.Append(FTPPort)
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(FTPTransferType))

        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(PrinterName))

        sb.Append(", ")
        sb.Append(HistoryDuration)
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(HistoryType))
        sb.Append(", ")
        sb.Append(dbData.FormatForSQL(DaysToRun))

        sb.Append(", ")
        sb.Append(DBColumnData.FormatBoolean(Me.UseEachUserInRole))

        sb.Append(", ")
        sb.Append(DBColumnData.FormatBoolean(UseRoleForEmail))
        sb.Append(", ")
        sb.Append(DBColumnData.FormatBoolean(Active))
        sb.Append(", ")
        sb.Append(CreatedBy)
        sb.Append(", ")
        sb.Append(DBColumnData.FormatDate(CreatedDate))
        sb.Append(", ")
        sb.Append(DBColumnData.FormatStringForSQL(ModifiedBy))
        sb.Append(", ")
        sb.Append(DBColumnData.FormatDate(ModifiedDate))
        sb.Append(")")

        ' Sets the JobId to the id of the job that was inserted into the database
        JobId = SQLHelper.ExecuteInsert(sb.ToString())

        ' Updates/Inserts the job into MonthlySchedule table if the job is a monthly report
        If m_Frequency = Frequency.Monthly Or m_Frequency = Frequency.Quarterly Then
            ' Uses the derived m_Frequency, which equals m_FrequencyId for Monthly and Quarterly,
            ' together with the id just assigned to JobId.
            InsertIntoMonthlyScheduleDb(JobId)
        End If

        Return JobId
    End Function

    ''' <summary>
    ''' Removes the job and everything keyed by its JobID. Output files are deleted first, because
    ''' their names are only known from the ScheduleHistory rows removed next, and the ScheduleJobs
    ''' row goes last. Only JobId and the parameter collection are needed, so the job does not have
    ''' to be loaded.
    ''' </summary>
    Public Sub DeleteFromDb()
        ' Deletes scheduled job's files from the ScheduleOutput directory and deletes table rows
        ' in other tables associated with the scheduled job
        Dim dr As System.Data.OleDb.OleDbDataReader
        Dim sql As String = "SELECT FileName FROM ScheduleHistory WHERE JobID = " & JobId
        Dim rowsAffected As Integer

        ' Deletes scheduled job's files and deletes its history
        dr = SQLHelper.GetDataReader(sql)
        While dr.Read()
            If Not IsDBNull(dr("FileName")) Then
                Dim fileToDelete As String = dr("FileName").ToString()
                ' Output files sit in Data\ScheduledOutput under the BasePath application setting.
                ' The Exists test skips a history row whose file is already gone.
                Dim fullPath As String = ConfigurationManager.AppSettings("BasePath") & "\Data\ScheduledOutput\" & fileToDelete
                Dim f As New FileInfo(fullPath)

                If f.Exists = True Then
                    f.Delete()
                End If

            End If
        End While
        dr.Close()

        ' Cascades delete to ScheduleHistory table
        sql = "DELETE FROM ScheduleHistory WHERE JobID = " & JobId
        rowsAffected = SQLHelper.ExecuteSQLCommand(sql)

        ' Cascades delete to the ScheduleParameter table
        m_ParameterCollection.DeleteFromDb(JobId)

        ' Cascades delete to AlertDetail table
        AlertDetail.DeleteFromDBByJobId(JobId)


        ' Cascades delete to MonthlySchedule table if the scheduled job is a monthly report
        DeleteMonthlyScheduleFromDb()

        ' Deletes the scheduled job from ScheduleJobs table
        sql = String.Format("DELETE FROM ScheduleJobs WHERE JobID = {0}", JobId)
        rowsAffected = SQLHelper.ExecuteSQLCommand(sql)

    End Sub

    ''' <summary>
    ''' Overload for callers that hold only an id. It overwrites JobId on this instance before
    ''' deleting.
    ''' </summary>
    Public Sub DeleteFromDb(ByVal JobID As Integer)
        Me.JobId = JobID
        DeleteFromDb()
    End Sub

    ''' <summary>
    ''' Saves DBWatchDate, the moment the job was tested, as LastExecutionDate in the database. The
    ''' in-memory LastExecutionDate is not changed, so NextScheduledRun on this object still uses
    ''' the old value until the job is reloaded.
    ''' </summary>
    Public Sub SetDBLastExecutionDate()

        Dim sql As String = String.Format("UPDATE ScheduleJobs SET LastExecutionDate = {0} WHERE JobID = {1}", DBColumnData.FormatDate(DBWatchDate), JobId)
        Dim rowsAffected As Integer = SQLHelper.ExecuteSQLCommand(sql)
    End Sub

    ''' <summary>
    ''' Loads a full job for the id, including its parameters, only to read Folder, Report and
    ''' ReportID. JobId 42 with Folder "Sales", Report "R1.rpt" and ReportID 7 gives
    ''' ScheduleHistory.aspx?JobId=42&amp;Folder=Sales&amp;RptTitle=R1.rpt&amp;nodeValue=D7.
    ''' </summary>
    Public Shared Function GetHistoryHref(ByVal JobId As Integer) As String
        Dim job As New ScheduleJob(JobId)
        Return String.Format("ScheduleHistory.aspx?JobId={0}&Folder={1}&RptTitle={2}&nodeValue=D{3}", JobId, job.Folder, job.Report, job.ReportID)
    End Function
#End Region


End Class
