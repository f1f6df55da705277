' Holds one scheduled report job, loaded from the ScheduleJobs row joined to its folder, report
' and role, and decides when that job runs. GetFromDB fills the properties, calls SetFrequency to
' derive the frequency that the scheduling logic tests, calls GetMonthlyScheduleFromDb for monthly
' and quarterly jobs, and then loads the parameter collection. IsTimeToRun tests one moment,
' DBWatchDate, against the schedule to the minute, using IsCorrectTime and the monthly, quarterly
' and yearly helpers. CalculateNextRunDate projects the next run from LastExecutionDate or
' StartDate. SetDBLastExecutionDate and UpdateNextRunDate write those results back to the table.
Imports System.Data.OleDb
Imports System.Text
Public Class ScheduleJob
    ''' <summary>
    ''' Each number matches a stored OutputTypeId. FileExtension maps each one to an extension, and
    ''' several types share the same extension.
    ''' </summary>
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
    ''' Each number matches a stored FrequencyId. SetFrequency turns any value other than Daily
    ''' through Yearly into Inactive.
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
    ''' SpecificDay runs on MonthlyDay. Variable runs on the day chosen by VariableIntervalId and
    ''' VariableTargetID.
    ''' </summary>
    Public Enum MonthlyType
        SpecificDay = 0
        Variable = 1
    End Enum

    ''' <summary>
    ''' Sunday through Saturday carry the same numbers as System.DayOfWeek, so the code casts them
    ''' directly. Day is 7 and means the first or last calendar day itself rather than a weekday.
    ''' </summary>
    Public Enum VariableTarget
        Day = 7
        Sunday = 0
        Monday = 1
        Tuesday = 2
        Wednesday = 3
        Thursday = 4
        Friday = 5
        Saturday = 6
    End Enum

    Public Enum VariableInterval
        First = 0
        Last = 1
    End Enum

#Region "Private Variables"

    ''' <summary>
    ''' Holds the raw id as read or set. m_Frequency below is the mapped copy that the scheduling
    ''' Select statements test.
    ''' </summary>
    Private m_FrequencyId As Integer
    Private m_Frequency As Integer
    Private m_OutputTypeId As Integer
    ''' <summary>
    ''' Set to True only when GetFromDB reads a row for JobId.
    ''' </summary>
    Private m_ExistsInDb As Boolean
    ''' <summary>
    ''' Created once in the constructor and refilled by GetFromDB after the job row has been read.
    ''' </summary>
    Private ReadOnly m_ParameterCollection As ParameterCollection

#End Region

#Region "Properties"
    Public Property JobId As Integer
    Public Property Active As Boolean
    Public Property JobDescription As String
    Public Property FolderID As Integer
    Public Property Folder As String
    Public Property ReportID As Integer
    Public Property Report As String
    Public Property FileName As String
    Public Property ReportType As String
    Public Property RoleID As Integer
    Public Property Role As String

    ''' <summary>
    ''' Every set re-derives m_Frequency, so IsTimeToRun and CalculateNextRunDate see the new value
    ''' at once.
    ''' </summary>
    Public Property FrequencyId As Integer
        Get
            Return m_FrequencyId
        End Get

        Set(Value As Integer)
            m_FrequencyId = Value
            SetFrequency()
        End Set
    End Property
    ''' <summary>
    ''' GetFromDB reads these four from MonthlySchedule only for monthly and quarterly jobs.
    ''' Quarterly logic uses the interval and target but ignores MonthlyTypeId and MonthlyDay.
    ''' </summary>
    Public Property MonthlyTypeId As MonthlyType
    Public Property MonthlyDay As Integer
    Public Property VariableIntervalId As VariableInterval
    Public Property VariableTargetID As VariableTarget

        ''' <summary>
        ''' The scheduling checks use only the date part of StartDate and EndDate. Run times are
        ''' built from StartTimeHour on a 12-hour clock, StartTimeMinute and an "AM" or "PM" string.
        ''' An EndDate of Date.MinValue means the job has no end.
        ''' </summary>
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property StartTimeHour As Integer
        Public Property StartTimeMinute As Integer
        Public Property StartTimeAmPm As String
        ''' <summary>
        ''' These hours are compared with Date.Hour. Both ends of the window are included, and 0 in
        ''' either one disables the window.
        ''' </summary>
        Public Property HourlyStartTime As Integer
        Public Property HourlyEndTime As Integer
        Public Property LastExecutionDate As Date
        ''' <summary>
        ''' The setter also re-runs SetFrequency, which maps the unchanged frequency id again.
        ''' </summary>
        Public Property OutputTypeId As Integer
            Get
                Return m_OutputTypeId
            End Get

            Set(Value As Integer)
                m_OutputTypeId = Value
                SetFrequency()
            End Set
        End Property
        Public ReadOnly Property Parameters As ParameterCollection
            Get
                Return m_ParameterCollection
            End Get
        End Property

        Public Property LiveDataIsDisabled As Boolean

    Public Property IsEmailReport As Boolean
    Public Property SendMailTo As String
    Public Property MailFrom As String
    Public Property MailSubject As String
    Public Property MailBody As String

    Public Property IsAlertReport As Boolean
    Public Property AlertTableColumn As String
    Public Property SaveEmptyAlert As Boolean

    Public Property IsUnmanagedReport As Boolean
    Public Property UnmanagedOutputFileName As String

    Public Property FTPHostname As String
    Public Property FTPUsername As String
    Public Property FTPPassword As String
    Public Property FTPRemoteFolder As String
    Public Property FTPFileName As String
    Public Property FTPPort As Integer
    Public Property FTPTransferType As String

    Public Property PrinterName As String

    ''' <summary>
    ''' Defaults to 10 and keeps its previous value when the column is null.
    ''' </summary>
    Public Property HistoryDuration As Integer
    Public Property HistoryType As String

    ''' <summary>
    ''' Holds comma-separated weekday numbers for daily jobs, 1 for Monday through 7 for Sunday. An
    ''' empty string means every day.
    ''' </summary>
    Public Property DaysToRun As String
    Public Property UseEachUserInRole As Boolean
    Public Property UseRoleForEmail As Boolean

    ''' <summary>
    ''' This is the moment being tested. IsTimeToRun and its helpers read it instead of the clock,
    ''' so the caller must set it first. SetDBLastExecutionDate records it as the last run.
    ''' </summary>
    Public Property DBWatchDate As Date
    Public Property NextRunDate As DateTime
    Public Property HistoryID As String

    ''' <summary>
    ''' True only when the job is active, DBWatchDate falls on or after the StartDate day, and the
    ''' frequency test passes for that exact minute.
    ''' </summary>
    Public ReadOnly Property IsTimeToRun As Boolean
        Get
            If Active = False Then Return False

            ' Round-tripping through short date strings drops the time of day, so the comparison
            ' is by whole days.
            Dim nowDate As DateTime = DateTime.Parse(DBWatchDate.ToShortDateString)
            Dim sdate As DateTime = DateTime.Parse(StartDate.ToShortDateString)
            If nowDate < sdate Then Return False

            Select Case m_Frequency
                Case Frequency.OneTime
                    ' Both sides are rebuilt at minute precision, so seconds in DBWatchDate cannot
                    ' block a match. A one-time job matches only in the minute it was set to
                    ' start.
                    Dim testDate As Date = CDate(sdate.ToShortDateString & " " & StartTimeHour & ":" & StartTimeMinute & " " & StartTimeAmPm)
                    Dim reportDate As Date = Date.MinValue
                    If DBWatchDate.Hour >= 12 Then
                        reportDate = CDate(DBWatchDate.ToShortDateString & " " & DBWatchDate.Hour & ":" & DBWatchDate.Minute & " PM")
                    Else
                        reportDate = CDate(DBWatchDate.ToShortDateString & " " & DBWatchDate.Hour & ":" & DBWatchDate.Minute & " AM")
                    End If
                    If reportDate = testDate Then
                        Return True
                    End If
                Case Frequency.Daily
                    Dim bDayMatch = (DaysToRun.Length = 0)
                    ' An empty DaysToRun matches every day, as it does in CalculateNextRunDate.
                    If DaysToRun.Length > 0 Then
                        Dim testDays As String() = Split(DaysToRun, ",")
                        ' DayOfWeek gives Sunday as 0, while DaysToRun stores Sunday as 7. For
                        ' example, "1,7" matches Monday (1) and Sunday (0 mapped to 7).
                        Dim todayDay = CInt(DBWatchDate.DayOfWeek)
                        For x As Integer = 0 To testDays.Length - 1
                            If todayDay = 0 Then
                                If CInt(testDays(x)) = 7 Then
                                    bDayMatch = True
                                    Exit For
                                End If
                            Else
                                If CInt(testDays(x)) = todayDay Then
                                    bDayMatch = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' The day list alone is not enough; the 12-hour start time must also match the
                    ' current minute.
                    If bDayMatch AndAlso IsCorrectTime() Then
                        Return True
                    End If

                Case Frequency.Hourly
                    If HourlyStartTime <> 0 AndAlso HourlyEndTime <> 0 Then
                        ' This window includes both ends: start 8 and end 17 pass hours 8 through
                        ' 17. A 0 in either field turns the window off.
                        If DBWatchDate.Hour >= HourlyStartTime AndAlso DBWatchDate.Hour <= HourlyEndTime Then
                            If DBWatchDate.Minute = StartTimeMinute Then
                                Return True
                            End If
                        End If
                    Else
                        ' Without a window, the job matches once every hour, at minute
                        ' StartTimeMinute. The HourlyInterval option is not consulted here.
                        If DBWatchDate.Minute = StartTimeMinute Then
                            Return True
                        End If
                    End If
                Case Frequency.Weekly
                    ' Only the weekday of StartDate and the start time are compared. The
                    ' WeeklyRecurrence option is not consulted here.
                    If DBWatchDate.DayOfWeek = sdate.DayOfWeek AndAlso IsCorrectTime() Then
                        Return True
                    End If
                Case Frequency.Monthly
                    If IsTimeToRunMonthly() Then Return True
                Case Frequency.Quarterly
                    If IsTimeToRunQuarterly() Then Return True
                Case Frequency.Yearly
                    If IsTimeToRunYearly() Then Return True
                Case Frequency.Inactive
                    Return False
                Case Else
                    ' Logs the unrecognized frequency and then falls through to return False.
                    Dim myLog As New RSLog
                    myLog.WriteComment("ScheduleJob.IsTimeToRun: Unsupported Frequency in scheduled job")
                    myLog.Close()
            End Select

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string for Undefined or any id not listed.
    ''' </summary>
    Public ReadOnly Property FileExtension As String
        Get
            Dim strExport As String
            Select Case OutputTypeId
                Case ExportType.CrystalReport
                    strExport = "rpt"
                Case ExportType.PDF
                    strExport = "pdf"
                Case ExportType.Excel
                    strExport = "xls"
                Case ExportType.CSV
                    strExport = "csv"
                Case ExportType.Text
                    strExport = "txt"
                Case ExportType.TabSeparated
                    strExport = "txt"
                Case ExportType.Word
                    strExport = "rtf"
                Case ExportType.ExcelData
                    strExport = "xls"
                Case ExportType.RichText
                    strExport = "rtf"
                Case ExportType.EditableRTF
                    strExport = "rtf"
                Case Else
                    strExport = ""
            End Select
            Return strExport
        End Get
    End Property

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Defaults give a start time of 12:00 AM, FTP port 21 and a HistoryDuration of 10. Parameters
    ''' is created only here, which is why the field can be ReadOnly.
    ''' </summary>
    Public Sub New()

        Me.JobId = 0
        Me.Active = True
        Me.JobDescription = ""
        Me.FolderID = 0
        Me.Folder = ""
        Me.ReportID = 0
        Me.Report = ""
        Me.FileName = ""
        Me.ReportType = ""
        Me.RoleID = 0
        Me.Role = ""
        Me.MonthlyDay = 0
        Me.StartDate = Date.MinValue
        Me.EndDate = Date.MinValue
        Me.StartTimeHour = 12
        Me.StartTimeMinute = 0
        Me.StartTimeAmPm = "AM"
        Me.HourlyStartTime = 0
        Me.HourlyEndTime = 0
        Me.LiveDataIsDisabled = False
        Me.IsEmailReport = False
        Me.SendMailTo = ""
        Me.MailFrom = ""
        Me.MailSubject = ""
        Me.MailBody = ""
        Me.IsAlertReport = False
        Me.AlertTableColumn = ""
        Me.SaveEmptyAlert = False
        Me.IsUnmanagedReport = False
        Me.UnmanagedOutputFileName = ""
        Me.FTPHostname = ""
        Me.FTPUsername = ""
        Me.FTPPassword = ""
        Me.FTPRemoteFolder = ""
        Me.FTPFileName = ""
        Me.FTPPort = 21
        Me.FTPTransferType = ""
        Me.PrinterName = ""
        Me.HistoryDuration = 10
        Me.HistoryType = ""
        Me.DaysToRun = ""
        Me.UseEachUserInRole = False
        Me.UseRoleForEmail = False
        Me.NextRunDate = Date.MinValue
        Me.HistoryID = ""
        Me.IsAlertReport = False
        Me.SaveEmptyAlert = False
        m_ParameterCollection = New ParameterCollection
        Me.IsUnmanagedReport = False
    End Sub

    ''' <summary>
    ''' Loads the job immediately. If no row matches JobId, every constructor default stays in
    ''' place.
    ''' </summary>
    Public Sub New(ByVal JobId As Integer)

        MyClass.New()
        Me.JobId = JobId
        GetFromDB()
    End Sub

    ''' <summary>
    ''' Writes the computed date, or Null when CalculateNextRunDate returns Date.MinValue (inactive
    ''' job, past one-time job, or a run beyond EndDate).
    ''' </summary>
    Public Sub UpdateNextRunDate()
        Dim sqlString As String = ""
        ' This local variable shadows the NextRunDate property, so the property keeps the value
        ' loaded by GetFromDB.
        Dim NextRunDate As DateTime = CalculateNextRunDate()
        If NextRunDate <> Date.MinValue Then
            sqlString = "UPDATE ScheduleJobs SET NextRunDate = " & FormatDate(NextRunDate, False) & " WHERE JobID = " & JobId
        Else
            sqlString = "UPDATE ScheduleJobs SET NextRunDate = Null WHERE JobID = " & JobId
        End If
        SQLHelper.ExecuteSQLCommand(sqlString)
    End Sub

    ''' <summary>
    ''' Returns the first run time later than Now, or Date.MinValue when no run remains. It starts
    ''' from a base time and then steps forward by the job's frequency until it passes Now and
    ''' satisfies the frequency rules.
    ''' </summary>
    Public Function CalculateNextRunDate() As DateTime

        If Active = False Then Return Date.MinValue

        If IsTraceLogOn() = True Then
            Dim myLog As New RSLog
            myLog.WriteComment("Start of ScheduleJob.CalculateNextRunDate - LastExecutionDate: " & LastExecutionDate.ToString)
            myLog.Close()
        End If

        Dim runDate As String = ""
        Dim reportDate As Date
        Dim lastAllowedRunDate As Date
        ' A job that has never run starts from StartDate at the start time. After a run, hourly
        ' jobs keep the last run's hour, on the 24-hour clock with no AM/PM, plus StartTimeMinute;
        ' every other job keeps the last run's date with the start time.
        If LastExecutionDate = Date.MinValue Then
            runDate = StartDate.ToShortDateString & " " & StartTimeHour & ":" & StartTimeMinute & " " & StartTimeAmPm
        Else
            Select Case FrequencyId
                Case Frequency.Hourly : runDate = LastExecutionDate.Year & "/" & LastExecutionDate.Month & "/" & LastExecutionDate.Day & " " & LastExecutionDate.Hour & ":" & Me.StartTimeMinute
                Case Frequency.OneTime : runDate = StartDate.ToShortDateString & " " & StartTimeHour & ":" & StartTimeMinute & " " & StartTimeAmPm
                Case Else
                    runDate = LastExecutionDate.Year & "/" & LastExecutionDate.Month & "/" & LastExecutionDate.Day & " " & StartTimeHour & ":" & StartTimeMinute & " " & StartTimeAmPm
            End Select
        End If
        reportDate = CDate(runDate)

        lastAllowedRunDate = Date.MinValue
        ' The last allowed run is EndDate at the start time. Every branch below returns
        ' Date.MinValue when its result falls after that point.
        If EndDate <> DateTime.MinValue Then
            lastAllowedRunDate = CDate(EndDate.ToShortDateString & " " & StartTimeHour & ":" & StartTimeMinute & " " & StartTimeAmPm)
        End If

        Select Case m_Frequency
            Case Frequency.OneTime
                ' A one-time job never moves forward; once its start has passed, it has no next
                ' run.
                If reportDate < Now Then
                    Return Date.MinValue
                End If
                Return reportDate

            Case Frequency.Hourly
                ' Steps by the HourlyInterval option until the time passes Now. For example, a
                ' base of 14:30 with an interval of 2 and Now at 15:00 gives 16:30.
                Dim timeOffset = CInt(ScheduleOption.GetOptionValueByJobIDAndDescription(JobId, "HourlyInterval"))
                Do Until reportDate > Now
                    reportDate = reportDate.AddHours(timeOffset)
                Loop

                Dim timeCheck = False
                ' Moves outside the window keep adding the interval. For example, with window 8 to
                ' 17 and interval 2, 18:30 advances through 20:30, 22:30 and 0:30 to 8:30.
                If HourlyStartTime <> 0 AndAlso HourlyEndTime <> 0 Then
                    Do Until timeCheck = True
                        If HourlyStartTime <= reportDate.Hour AndAlso HourlyEndTime >= reportDate.Hour Then
                            timeCheck = True
                        Else
                            reportDate = reportDate.AddHours(timeOffset)
                            timeCheck = False
                        End If
                    Loop
                Else
                    timeCheck = True
                End If

                If lastAllowedRunDate <> Date.MinValue AndAlso reportDate > lastAllowedRunDate Then
                    Return Date.MinValue
                End If
                Return reportDate

            Case Frequency.Daily
                ' Advances whole days from the base, keeping the start time, until the date passes
                ' Now.
                Do Until reportDate > Now
                    reportDate = reportDate.AddDays(1.0#)
                Loop

                Dim bDayMatch = False
                ' Then moves forward to a day named in DaysToRun. For example, with "1,3,5" a
                ' Tuesday result moves to Wednesday.
                If DaysToRun.Length > 0 Then
                    Do Until bDayMatch = True
                        Dim testDays As String() = Split(DaysToRun, ",")
                        Dim todayDay = CInt(reportDate.DayOfWeek)
                        For x As Integer = 0 To testDays.Length - 1
                            If todayDay = 0 Then
                                If CInt(testDays(x)) = 7 Then
                                    bDayMatch = True
                                    Exit For
                                End If
                            Else
                                If CInt(testDays(x)) = todayDay Then
                                    bDayMatch = True
                                    Exit For
                                End If
                            End If
                        Next
                        If bDayMatch = False Then
                            reportDate = reportDate.AddDays(1.0#)
                        End If
                    Loop
                End If

                If lastAllowedRunDate <> Date.MinValue AndAlso reportDate > lastAllowedRunDate Then
                    Return Date.MinValue
                End If
                Return reportDate

            Case Frequency.Weekly
                Dim recurrence As String
                Dim recur As Double
                ' Reads the recurrence in weeks and falls back to 1 when the option is empty.
                recurrence = ScheduleOption.GetOptionValueByJobIDAndDescription(JobId, "WeeklyRecurrence")
                recur = 1.0#
                If Not String.IsNullOrEmpty(recurrence) Then
                    recur = CDbl(recurrence)
                End If

                ' After a run, one full recurrence period is added before the catch-up loop. For
                ' example, a run on a Monday with recurrence 2 lands 14 days later, then keeps
                ' stepping 14 days until it passes Now.
                If LastExecutionDate <> Date.MinValue Then
                    If recur >= 1.0 Then reportDate = reportDate.AddDays(recur * 7)
                End If
                Do Until reportDate > Now
                    reportDate = reportDate.AddDays(recur * 7)
                Loop

                If lastAllowedRunDate <> Date.MinValue AndAlso reportDate > lastAllowedRunDate Then
                    Return Date.MinValue
                End If
                Return reportDate

            Case Frequency.Monthly
                ' Monthly and quarterly jobs first reach a date after Now one day at a time. The
                ' rules below then move the date forward from there.
                Do Until reportDate > Now
                    reportDate = reportDate.AddDays(1)
                Loop

                Select Case MonthlyTypeId
                    ' Walks day by day until the day of the month equals MonthlyDay. For example,
                    ' MonthlyDay 31 skips any month shorter than 31 days.
                    Case MonthlyType.SpecificDay
                        Dim bFound As Boolean = False
                        Do Until bFound = True
                            If reportDate.Day = MonthlyDay Then
                                bFound = True
                            Else
                                reportDate = reportDate.AddDays(1.0#)
                                bFound = False
                            End If
                        Loop
                    Case MonthlyType.Variable
                        Select Case VariableIntervalId
                            Case VariableInterval.First
                                Select Case VariableTargetID
                                    Case VariableTarget.Day
                                        Dim bFound As Boolean = False
                                        Do Until bFound = True
                                            If reportDate.Day = 1 Then
                                                bFound = True
                                            Else
                                                reportDate = reportDate.AddDays(1.0#)
                                                bFound = False
                                            End If
                                        Loop
                                    Case Else
                                        ' Finds the first target weekday in reportDate's month. If
                                        ' that day is earlier than reportDate, the first target
                                        ' weekday of the next month is used instead. For example,
                                        ' if the first Monday is the 3rd and reportDate is the
                                        ' 10th, next month's first Monday is chosen.
                                        Dim firstDay As Date = Date.Parse(String.Format("{0}/1/{1}", reportDate.Month, reportDate.Year))
                                        Dim dayofMonth As Integer = Date.DaysInMonth(reportDate.Year, reportDate.Month)
                                        Dim targetDayOfWeek As System.DayOfWeek = CType(VariableTargetID, System.DayOfWeek)
                                        For x As Integer = 1 To dayofMonth
                                            If firstDay.DayOfWeek = targetDayOfWeek Then
                                                Exit For
                                            End If
                                            firstDay = firstDay.AddDays(1)
                                        Next

                                        If firstDay < reportDate.Date Then
                                            firstDay = Date.Parse(String.Format("{0}/1/{1}", reportDate.Month, reportDate.Year))
                                            firstDay = firstDay.AddMonths(1)
                                            dayofMonth = Date.DaysInMonth(firstDay.Year, firstDay.Month)
                                            For x As Integer = 1 To dayofMonth
                                                If firstDay.DayOfWeek = targetDayOfWeek Then
                                                    reportDate = firstDay
                                                    Exit For
                                                End If
                                                firstDay = firstDay.AddDays(1)
                                            Next
                                        Else
                                            reportDate = firstDay
                                        End If
                                        ' The weekday search works on dates, so the start time is
                                        ' applied again here.
                                        reportDate = CDate(reportDate.ToShortDateString & " " & StartTimeHour & ":" & StartTimeMinute & " " & StartTimeAmPm)
                                End Select
                            Case VariableInterval.Last
                                Select Case VariableTargetID
                                    Case VariableTarget.Day
                                        ' Walks forward to the last day of reportDate's month,
                                        ' keeping the time of day.
                                        Dim lastDay = Date.DaysInMonth(reportDate.Year, reportDate.Month)
                                        Do Until reportDate.Day = lastDay
                                            reportDate = reportDate.AddDays(1.0#)
                                        Loop

                                    Case Else
                                        ' Scans back from the month's last day to its last target
                                        ' weekday. If that is already behind reportDate, the same
                                        ' scan runs on the next month.
                                        Dim lastDay = Date.DaysInMonth(reportDate.Year, reportDate.Month)
                                        Dim dateCheck As Date = Date.Parse(String.Format("{0}/{1}/{2}", reportDate.Month, lastDay, reportDate.Year))
                                        Dim targetDayOfWeek As System.DayOfWeek = CType(VariableTargetID, System.DayOfWeek)
                                        For x As Integer = lastDay To 1 Step -1
                                            If dateCheck.DayOfWeek = targetDayOfWeek Then
                                                Exit For
                                            End If
                                            dateCheck = dateCheck.AddDays(-1)
                                        Next

                                        If dateCheck < reportDate.Date Then
                                            dateCheck = Date.Parse(String.Format("{0}/1/{1}", reportDate.Month, reportDate.Year))
                                            dateCheck = dateCheck.AddMonths(1)
                                            lastDay = Date.DaysInMonth(dateCheck.Year, dateCheck.Month)
                                            dateCheck = dateCheck.AddDays(lastDay - 1)
                                            For x As Integer = lastDay To 1 Step -1
                                                If dateCheck.DayOfWeek = targetDayOfWeek Then
                                                    reportDate = dateCheck
                                                    Exit For
                                                End If
                                                dateCheck = dateCheck.AddDays(-1)
                                            Next
                                        Else
                                            reportDate = dateCheck
                                        End If
                                        reportDate = CDate(reportDate.ToShortDateString & " " & StartTimeHour & ":" & StartTimeMinute & " " & StartTimeAmPm)
                                End Select
                            Case Else
                        End Select
                End Select
                If lastAllowedRunDate <> Date.MinValue AndAlso reportDate > lastAllowedRunDate Then
                    Return Date.MinValue
                End If
                Return reportDate

            Case Frequency.Quarterly
                Do Until reportDate > Now
                    reportDate = reportDate.AddDays(1)
                Loop

                Dim currentHour As Integer = Me.StartTimeHour
                ' Converts the 12-hour start time to 24-hour form for the Date constructor: 3 PM
                ' becomes 15 and 12 AM becomes 0.
                If StartTimeAmPm = "PM" AndAlso currentHour < 12 Then currentHour = currentHour + 12
                If StartTimeAmPm = "AM" AndAlso currentHour = 12 Then currentHour = 0

                ' The quarter comes from today's date, not from reportDate. For example, in May
                ' currentQuarter = ((5 - 1) \ 3) + 1 = 2, quarterStartDate is April 1, and
                ' quarterEndDate is June 1 plus one month minus one day, which is June 30, all at
                ' the 24-hour start time.
                Dim currentQuarter As Integer = ((Date.Today.Month - 1) \ 3) + 1
                Dim quarterStartDate = New Date(Date.Today.Year, (3 * currentQuarter) - 2, 1, currentHour, Me.StartTimeMinute, 0)
                Dim quarterEndDate = New Date(quarterStartDate.Year, quarterStartDate.Month + 2, 1, currentHour, Me.StartTimeMinute, 0)
                quarterEndDate = quarterEndDate.AddMonths(1)
                quarterEndDate = quarterEndDate.AddDays(-1)
                Select Case VariableIntervalId
                    Case VariableInterval.First
                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                ' First runs use the quarter after the current one. The day after
                                ' quarterEndDate is its first day, July 1 in the May example, and
                                ' the result steps forward to the target weekday when one is set.
                                reportDate = quarterEndDate.AddDays(1)
                            Case Else
                                reportDate = quarterEndDate.AddDays(1)
                                Do Until CInt(VariableTargetID) = reportDate.DayOfWeek
                                    reportDate = reportDate.AddDays(1)
                                Loop
                        End Select
                    Case VariableInterval.Last
                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                ' Last runs use the current quarter's final day, June 30 in the
                                ' May example, and step back to the target weekday when one is
                                ' set.
                                reportDate = quarterEndDate
                            Case Else
                                reportDate = quarterEndDate
                                Do Until CInt(VariableTargetID) = reportDate.DayOfWeek
                                    reportDate = reportDate.AddDays(-1)
                                Loop
                        End Select
                End Select

                If lastAllowedRunDate <> Date.MinValue AndAlso reportDate > lastAllowedRunDate Then
                    Return Date.MinValue
                End If
                Return reportDate

            Case Frequency.Yearly
                ' Keeps the base month, day and time and adds whole years until the result passes
                ' Now.
                Do Until reportDate > Now
                    reportDate = reportDate.AddYears(1)
                Loop

                If lastAllowedRunDate <> Date.MinValue AndAlso reportDate > lastAllowedRunDate Then
                    Return Date.MinValue
                End If
                Return reportDate

            Case Frequency.Inactive
                Return Date.MinValue
            Case Else
                ' Writes this unknown-frequency case to the Windows event log rather than RSLog,
                ' and the method returns Date.MinValue.
                Dim oLog As New EventLog
                oLog.Source = "Dorveno Application"
                Using oLog
                    oLog.WriteEntry("ScheduleJob.IsTimeToRun: Unsupported Frequency in scheduled job", EventLogEntryType.Information)
                End Using
                Exit Select
        End Select
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' Loads the job by its id through inner joins, so a job whose report, folder or role row is
    ''' missing reads no row. Columns are read into properties, with defaults for nulls; the
    ''' parameter collection is loaded afterwards.
    ''' </summary>
    Public Sub GetFromDB()
        Dim SQLString As New StringBuilder
        Dim rs As OleDbDataReader

        SQLString.Append("SELECT ScheduleJobs.*, Folders.FolderID, Folders.Folder, Roles.Role, Reports.FileName, Reports.ReportType ")
        SQLString.Append("FROM Folders INNER JOIN ((ScheduleJobs INNER JOIN Reports ON ScheduleJobs.ReportID = Reports.ReportID) ")
        SQLString.Append("INNER JOIN Roles ON ScheduleJobs.RoleID = Roles.RoleID) ON Folders.FolderID = Reports.FolderID ")
        SQLString.Append("WHERE ScheduleJobs.JobID = ")
        SQLString.Append(JobId)

        rs = SQLHelper.GetDataReader(SQLString.ToString)
        If IsTraceLogOn() Then
            Dim myLog As New RSLog
            myLog.WriteComment("Start of ScheduleJob.GetfromDB")
            myLog.Close()
        End If
        Try
        While rs.Read
            If Not IsDBNull(rs("JobDescription")) Then JobDescription = rs("JobDescription").ToString
            FolderID = CInt(rs("FolderID"))
            Folder = rs("Folder").ToString
            ReportID = CInt(rs("ReportID"))
            Report = rs("FileName").ToString
            ReportType = rs("ReportType").ToString
            RoleID = CInt(rs("RoleID"))
            Role = rs("Role").ToString

            ' Writes the field directly and then derives m_Frequency, so the monthly lookup below
            ' sees the mapped frequency.
            If Not IsDBNull(rs("FrequencyID")) Then
                m_FrequencyId = CInt(rs("FrequencyID"))
                SetFrequency()
                If m_FrequencyId = Frequency.Monthly Or m_FrequencyId = Frequency.Quarterly Then
                    GetMonthlyScheduleFromDb(JobId)
                End If
            End If
            ' Null dates become Date.MinValue. For EndDate, CalculateNextRunDate reads that as "no
            ' end date".
            If Not IsDBNull(rs("StartDate")) Then
                StartDate = CDate(rs("StartDate"))
            Else
                StartDate = Nothing
            End If
            If Not IsDBNull(rs("EndDate")) Then
                EndDate = CDate(rs("EndDate"))
            Else
                EndDate = Nothing
            End If
            If Not IsDBNull(rs("StartTimeHour")) Then StartTimeHour = CInt(rs("StartTimeHour")) Else StartTimeHour = 12
            If Not IsDBNull(rs("StartTimeMinute")) Then StartTimeMinute = CInt(rs("StartTimeMinute")) Else StartTimeMinute = 0
            If Not IsDBNull(rs("StartTimeAmPm")) Then StartTimeAmPm = rs("StartTimeAmPm").ToString Else StartTimeAmPm = "AM"
            If Not IsDBNull(rs("HourlyStartTime")) Then HourlyStartTime = CInt(rs("HourlyStartTime")) Else HourlyStartTime = 0
            If Not IsDBNull(rs("HourlyEndTime")) Then HourlyEndTime = CInt(rs("HourlyEndTime")) Else HourlyEndTime = 0

            ' When these columns are null, LastExecutionDate and the output type keep their
            ' current values. The output type bypasses the property setter.
            If Not IsDBNull(rs("LastExecutionDate")) Then LastExecutionDate = CDate(rs("LastExecutionDate"))
            If Not IsDBNull(rs("OutputTypeID")) Then m_OutputTypeId = CInt(rs("OutputTypeID"))
            LiveDataIsDisabled = CBool(rs("DisableLiveData"))
            IsEmailReport = CBool(rs("IsEmailReport"))
            If Not IsDBNull(rs("SendMailTo")) Then SendMailTo = rs("SendMailTo").ToString Else SendMailTo = ""
            If Not IsDBNull(rs("MailFrom")) Then MailFrom = rs("MailFrom").ToString Else MailFrom = ""
            If Not IsDBNull(rs("MailSubject")) Then MailSubject = rs("MailSubject").ToString Else MailSubject = ""
            If Not IsDBNull(rs("MailBody")) Then MailBody = rs("MailBody").ToString Else MailBody = ""
            IsAlertReport = CBool(rs("IsAlertReport"))
            If Not IsDBNull(rs("AlertTableColumn")) Then AlertTableColumn = rs("AlertTableColumn").ToString Else AlertTableColumn = ""
            SaveEmptyAlert = CBool(rs("SaveEmptyAlert"))
            IsUnmanagedReport = CBool(rs("IsUnmanagedReport"))
            If Not IsDBNull(rs("OutputFileName")) Then UnmanagedOutputFileName = rs("OutputFileName").ToString Else UnmanagedOutputFileName = ""
            If Not IsDBNull(rs("FTPHostName")) Then FTPHostname = rs("FTPHostName").ToString Else FTPHostname = ""
            If Not IsDBNull(rs("FTPUserName")) Then FTPUsername = rs("FTPUserName").ToString Else FTPUsername = ""
            If Not IsDBNull(rs("FTPPassword")) Then FTPPassword = rs("FTPPassword").ToString Else FTPPassword = ""
            If Not IsDBNull(rs("FTPRemoteFolder")) Then FTPRemoteFolder = rs("FTPRemoteFolder").ToString Else FTPRemoteFolder = ""
            If Not IsDBNull(rs("FTPFileName")) Then FTPFileName = rs("FTPFileName").ToString Else FTPFileName = ""
            If Not IsDBNull(rs("FTPPort")) Then FTPPort = CInt(rs("FTPPort")) Else FTPPort = 21
            If Not IsDBNull(rs("FTPTransferType")) Then FTPTransferType = rs("FTPTransferType").ToString Else FTPTransferType = ""
            If Not IsDBNull(rs("PrinterName")) Then PrinterName = rs("PrinterName").ToString Else PrinterName = ""
            If Not IsDBNull(rs("HistoryDuration")) Then HistoryDuration = CInt(rs("HistoryDuration"))
            If Not IsDBNull(rs("HistoryType")) Then HistoryType = rs("HistoryType").ToString Else HistoryType = ""
            If Not IsDBNull(rs("DaysToRun")) Then DaysToRun = rs("DaysToRun").ToString Else DaysToRun = ""
            UseEachUserInRole = CBool(rs("UseEachUserInRole"))
            UseRoleForEmail = CBool(rs("UseRoleForEmail"))
            If Not IsDBNull(rs("Active")) Then Active = CBool(rs("Active")) Else Active = True
            If Not IsDBNull(rs("NextRunDate")) Then NextRunDate = CDate(rs("NextRunDate")) Else NextRunDate = Date.MinValue
            ' If several rows come back, later rows overwrite earlier values.
            m_ExistsInDb = True
        End While
        Finally
            ' Closes the reader even when a conversion above throws.
            rs.Close()
        End Try
        If IsTraceLogOn() Then
            Dim myLog As New RSLog
            myLog.WriteComment("End of ScheduleJob.GetfromDB")
            myLog.Close()
        End If
        ' Parameters load by JobId even when no job row was found.
        m_ParameterCollection.GetFromDB(JobId)
        If IsTraceLogOn() Then
            Dim myLog As New RSLog
            myLog.WriteComment("End of ParamCollection")
            myLog.Close()
        End If
    End Sub

    ''' <summary>
    ''' Stores DBWatchDate as the last execution both in the table and on this object. Calling it
    ''' before UpdateNextRunDate makes the next calculation start from this run.
    ''' </summary>
    Public Sub SetDBLastExecutionDate()
        SQLHelper.ExecuteSQLCommand(String.Format("UPDATE ScheduleJobs SET LastExecutionDate = {0} WHERE JobID = {1}", FormatDate(DBWatchDate, True), JobId))
        LastExecutionDate = DBWatchDate
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Maps the raw id to a known Frequency. Unknown ids become Inactive, which makes both
    ''' IsTimeToRun and CalculateNextRunDate return their "no run" values.
    ''' </summary>
    Private Sub SetFrequency()
        Select Case m_FrequencyId
            Case Frequency.Daily : m_Frequency = Frequency.Daily
            Case Frequency.Hourly : m_Frequency = Frequency.Hourly
            Case Frequency.OneTime : m_Frequency = Frequency.OneTime
            Case Frequency.Weekly : m_Frequency = Frequency.Weekly
            Case Frequency.Monthly : m_Frequency = Frequency.Monthly
            Case Frequency.Quarterly : m_Frequency = Frequency.Quarterly
            Case Frequency.Yearly : m_Frequency = Frequency.Yearly
            Case Else
                m_Frequency = Frequency.Inactive
        End Select
    End Sub

    ''' <summary>
    ''' Converts DBWatchDate's 24-hour clock to the 12-hour form used by StartTimeHour and
    ''' StartTimeAmPm, then requires hour, minute and meridiem to match. For example, 13:45 becomes
    ''' 1, 45, "PM", and 0:10 becomes 12, 10, "AM".
    ''' </summary>
    Private Function IsCorrectTime() As Boolean
        If Active = False Then Return False

        Dim currentMeridiem = ""
        Dim currentHour = 0
        If DBWatchDate.Hour > 12 Then
            currentHour = DBWatchDate.Hour - 12
            currentMeridiem = "PM"
        ElseIf DBWatchDate.Hour = 12 Then
            currentHour = DBWatchDate.Hour
            currentMeridiem = "PM"
        ElseIf DBWatchDate.Hour = 0 Then
            currentHour = 12
            currentMeridiem = "AM"
        Else
            currentHour = DBWatchDate.Hour
            currentMeridiem = "AM"
        End If

        If currentHour = StartTimeHour Then
            If DBWatchDate.Minute = StartTimeMinute Then
                If currentMeridiem = StartTimeAmPm Then
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' SpecificDay matches MonthlyDay. Variable matches the first or last calendar day or target
    ''' weekday. Each case also requires IsCorrectTime.
    ''' </summary>
    Private Function IsTimeToRunMonthly() As Boolean
        If Active = False Then Return False

        Dim timeMatches = False

        Select Case MonthlyTypeId
            Case MonthlyType.SpecificDay
                If DBWatchDate.Day = MonthlyDay Then
                    If IsCorrectTime() Then timeMatches = True
                End If
            Case MonthlyType.Variable

                Select Case VariableIntervalId
                    Case VariableInterval.First
                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                If DBWatchDate.Day = 1 Then
                                    If IsCorrectTime() Then timeMatches = True
                                End If
                            Case Else
                                timeMatches = IsFirstDayOfWeek(VariableTargetID)
                        End Select

                    Case VariableInterval.Last
                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                If Date.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month) = DBWatchDate.Day Then
                                    If IsCorrectTime() Then timeMatches = True
                                End If
                            Case Else
                                timeMatches = IsLastDayOfWeek(VariableTargetID)
                        End Select

                End Select
        End Select
        Return timeMatches
    End Function

    ''' <summary>
    ''' Only first months of a quarter (1, 4, 7, 10) can match a First interval, and only last
    ''' months (3, 6, 9, 12) can match a Last interval. Any other month returns False.
    ''' </summary>
    Private Function IsTimeToRunQuarterly() As Boolean
        If Active = False Then Return False

        Dim timeMatches = False
        Select Case DBWatchDate.Month
            Case 1, 4, 7, 10
                Select Case VariableIntervalId
                    Case VariableInterval.First
                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                If DBWatchDate.Day = 1 Then
                                    If IsCorrectTime() Then timeMatches = True
                                End If
                            Case Else
                                timeMatches = IsFirstDayOfWeek(VariableTargetID)
                        End Select
                End Select
            Case 3, 6, 9, 12
                Select Case VariableIntervalId
                    Case VariableInterval.Last
                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                If Date.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month) = DBWatchDate.Day Then
                                    If IsCorrectTime() Then timeMatches = True
                                End If
                            Case Else
                                timeMatches = IsLastDayOfWeek(VariableTargetID)
                        End Select
                End Select
        End Select
        Return timeMatches
    End Function

    ''' <summary>
    ''' Matches on StartDate's month and day each year at the start time. A StartDate on February 29
    ''' matches only in leap years.
    ''' </summary>
    Private Function IsTimeToRunYearly() As Boolean
        If Active = False Then Return False

        Dim timeMatches = False
        If DBWatchDate.Month = StartDate.Month Then
            If DBWatchDate.Day = StartDate.Day Then
                If IsCorrectTime() Then timeMatches = True
            End If
        End If
        Return timeMatches
    End Function

    ''' <summary>
    ''' Finds the day number of the month's first TargetDayOfWeek and compares it with
    ''' DBWatchDate.Day. For example, if the month starts on a Wednesday, the first Monday is day 6.
    ''' </summary>
    Private Function IsFirstDayOfWeek(ByVal TargetDayOfWeek As System.DayOfWeek) As Boolean
        If Active = False Then Return False

        Dim firstDay As Date = Date.Parse(String.Format("{0}/1/{1}", DBWatchDate.Month, DBWatchDate.Year))
        Dim foundDay As Integer = 0
        Dim dayofMonth As Integer = Date.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month)
        For x As Integer = 1 To dayofMonth
            If firstDay.DayOfWeek = TargetDayOfWeek Then
                foundDay = x
                Exit For
            End If
            firstDay = firstDay.AddDays(1)
        Next
        If DBWatchDate.Day = foundDay Then
            If IsCorrectTime() Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Scans back from the month's last day to find the last TargetDayOfWeek. For example, if a
    ''' 30-day month ends on a Thursday, the last Monday is day 26.
    ''' </summary>
    Private Function IsLastDayOfWeek(ByVal TargetDayOfWeek As System.DayOfWeek) As Boolean
        If Active = False Then Return False

        Dim lastDay = Date.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month)
        Dim dateCheck As Date = Date.Parse(String.Format("{0}/{1}/{2}", DBWatchDate.Month, lastDay, DBWatchDate.Year))
        Dim foundDay As Integer = 0
        For x As Integer = lastDay To 1 Step -1
            If dateCheck.DayOfWeek = TargetDayOfWeek Then
                foundDay = x
                Exit For
            End If
            dateCheck = dateCheck.AddDays(-1)
        Next
        If DBWatchDate.Day = foundDay Then
            If IsCorrectTime() Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads only the first MonthlySchedule row for the job. With no row, the four monthly
    ''' properties keep their current values.
    ''' </summary>
    Private Sub GetMonthlyScheduleFromDb(ByVal JobId As Integer)
        Dim rs As OleDbDataReader
        rs = SQLHelper.GetDataReader("SELECT * FROM MonthlySchedule WHERE JobID = " + CStr(JobId))
        Try
            If rs.Read Then
                MonthlyTypeId = CType(rs.GetInt32(rs.GetOrdinal("MonthlyType")), MonthlyType)
                MonthlyDay = rs.GetInt32(rs.GetOrdinal("MonthlyDay"))
                VariableIntervalId = CType(rs.GetInt32(rs.GetOrdinal("VariableInterval")), VariableInterval)
                VariableTargetID = CType(rs.GetInt32(rs.GetOrdinal("VariableTarget")), VariableTarget)
            End If
        Finally
            rs.Close()
        End Try
    End Sub

#End Region

End Class
