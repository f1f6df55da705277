Imports JalnoNix


''' <summary>
''' The DataObject and DataObjectMethod attributes let ObjectDataSource designers list this
''' class and its methods. A True flag marks the default method of each kind.
''' </summary>
<System.ComponentModel.DataObject()> _
Public Class ScheduleJob
Inherits RSBase

#Region "Enums"
''' <summary>
''' These values are compared with the stored OutputTypeID in FileExtension, so they must not be
''' renumbered.
''' </summary>
Private Enum ExportType
    Undefined = 0
    CrystalReport = 1
    PDF = 2
    Excel = 3
    CSV = 4
    [Text] = 5
    Word = 6
    TabSeparated = 7
    RichText = 8
    ExcelData = 9
    EditableRTF = 10
End Enum
''' <summary>
''' Compared with MonthlySchedule.MonthlyType. SpecificDay uses MonthlyDay, and Variable uses
''' VariableInterval together with VariableTarget.
''' </summary>
Public Enum MonthlyType
    SpecificDay = 0
    Variable = 1
End Enum
''' <summary>
''' These values are stored through FrequencyID and compared as integers, so they must not be
''' renumbered. Their numeric order does not follow the schedule length.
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
    Minute = 8
End Enum
Public Enum VariableInterval
    First = 0
    Last = 1
End Enum
''' <summary>
''' Sunday to Saturday equal System.DayOfWeek, so they can be cast directly. Day (7) is not a
''' weekday and means a calendar day: the first or last day of the month or quarter.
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
#End Region

#Region "Auto Properties"
Public Property JobDescription() As String
Public Property ReportID() As Integer
Public Property RoleID() As Integer
Public Property FrequencyID() As Integer
Public Property StartDate() As Date
Public Property EndDate() As Date
Public Property StartTimeHour() As Integer
Public Property StartTimeMinute() As Integer
Public Property StartTimeAmPm() As String
Public Property LastExecutionDate() As Date
Public Property OutputTypeID() As Integer
Public Property DisableLiveData() As Boolean
Public Property IsEmailReport() As Boolean
Public Property SendMailTo() As String
Public Property MailFrom() As String
Public Property MailSubject() As String
Public Property MailBody() As String
Public Property IsAlertReport() As Boolean
Public Property AlertTableColumn() As String
Public Property SaveEmptyAlert() As Boolean
Public Property IsUnmanagedReport() As Boolean
Public Property OutputFileName() As String
Public Property FTPHostName() As String
Public Property FTPUserName() As String
Public Property FTPPassword() As String
Public Property FTPRemoteFolder() As String
Public Property FTPFileName() As String
Public Property FTPPort() As Integer
Public Property FTPTransferType() As String
Public Property PrinterName() As String
Public Property HistoryDuration() As Integer
Public Property HistoryType() As String
Public Property DaysToRun() As String
Public Property UseEachUserInRole() As Boolean
Public Property UseRoleForEmail() As Boolean
Public Property HourlyStartTime() As Integer
Public Property HourlyEndTime() As Integer
Public Property NextRunDate() As Date
Public Property Active() As Boolean
Public Property CreatedBy() As Integer
Public Property HistoryID() As String
Public Property ActualStartDate() As Date
#End Region

#Region " Read Only Properties"
Public ReadOnly Property LastExecutionDateText() As String
    Get
        ' Date.MinValue marks a job that has never run.
        If Me.LastExecutionDate <> DateTime.MinValue Then
            Return "Last Execution Date: " & Me.LastExecutionDate.ToShortDateString() & " " & Me.LastExecutionDate.ToShortTimeString()
        Else
            Return "Last Execution Date: Never Run"
        End If
    End Get
End Property
Public ReadOnly Property CreatedByText() As String
    Get
        Dim UserName As String = ""
        ' The name is only used when CreatedBy is positive, the user is found and the name is
        ' not blank. Otherwise only the creation date and time are shown.
        If Me.CreatedBy > 0 Then
            Dim us As User = User.GetUserByID(Me.CreatedBy)
            If us IsNot Nothing Then
                UserName = us.FullName
            End If

        End If

        If UserName.Trim.Length > 0 Then
            Return "Created by " & UserName & " on " & Me.AddedDate.ToShortDateString() & " " & Me.AddedDate.ToShortTimeString()
        Else
            Return "Created on " & Me.AddedDate.ToShortDateString() & " " & Me.AddedDate.ToShortTimeString()
        End If

    End Get
End Property
Public ReadOnly Property ModifiedByText() As String
    Get
        ' ModifiedBy is a string and is shown as stored.
        Return "Last modified by " & Me.ModifiedBy & " on " & Me.ModifiedDate.ToShortDateString() & " " & Me.ModifiedDate.ToShortTimeString()
    End Get
End Property
Public ReadOnly Property FullStartDate() As Date
    Get
        ' A MinValue StartDate is returned unchanged, with no time added.
        If Me.StartDate = Date.MinValue Then
            Return Me.StartDate
        End If
        Dim stringDate As String
        stringDate = Me.StartDate.ToShortDateString() & " " & Me.StartTimeHour & ":" & Me.StartTimeMinute & " " & Me.StartTimeAmPm

        Dim Outdate As Date = DateTime.MinValue
        Try
            ' Example: StartTimeHour 9, minute 30 and "PM" give 21:30 on StartDate. A string
            ' that does not parse gives Date.MinValue instead of throwing.
            Outdate = CType(stringDate, Date)
            Return Outdate

        Catch ex As Exception
            Return Outdate

        End Try


    End Get
End Property
Private _report As Document = Nothing
Public ReadOnly Property Report() As Document
    Get
        ' The document is loaded on first read and kept for the life of this instance, so a
        ' later change to ReportID does not reload it. A Nothing result is looked up again on
        ' the next read.
        If IsNothing(_report) Then
            _report = Document.GetDocumentByID(Me.ReportID)
        End If
        Return _report
    End Get
End Property
Private _role As SecurityRole = Nothing
Public ReadOnly Property Role() As SecurityRole
    Get
        ' The role is loaded on first read and kept, so a later change to RoleID does not
        ' reload it. A Nothing result is looked up again on the next read.
        If IsNothing(_role) Then
            _role = SecurityRole.GetSecurityRoleByID(Me.RoleID)
        End If
        Return _role
    End Get
End Property
Private _monthlySchedule As MonthlySchedule = Nothing
Public ReadOnly Property MonthlySchedule() As MonthlySchedule
    Get
        If IsNothing(_monthlySchedule) Then
            ' The monthly schedule is keyed by this job's ID and is also deleted by it in
            ' DeleteScheduleJobByID. Once loaded, it is kept.
            _monthlySchedule = MonthlySchedule.GetMonthlyScheduleByID(Me.ID)
        End If
        Return _monthlySchedule
    End Get
End Property
Public ReadOnly Property ReportFrequency() As String
    Get
        ' A FrequencyID outside the enum gives "Unknown".
        Select Case Me.FrequencyID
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

            Case Frequency.Minute
                Return "Minute"

            Case Else
                Return "Unknown"

        End Select
    End Get
End Property
''' <summary>
''' Returns the next run time, or Date.MinValue when the job is inactive, a one-time job has
''' passed, the result lies after EndTime, or the frequency is Inactive or not supported.
''' Monthly also returns MinValue when it has no MonthlySchedule. mode "C" lets a future start
''' date take precedence.
''' </summary>
Public ReadOnly Property NextScheduledRun(Optional ByVal mode As String = "") As Date
    Get

        'Returns the next DateTime when report is supposed to run

        ' first check to see if schedule is active.  If not, return DateTime.MinValue
        If Me.Active = False Then
            Return Date.MinValue
        End If


        ' Get the time report is supposed to run in DateTime format so that 
        ' comparison can be made against current DateTime
        Dim RunTime, RunTimeDate As Date
        Dim RunTimeString As String = ""

        ' Before the first run, every frequency counts from StartDate at the start time. After
        ' that, the date comes from LastExecutionDate.
        If Me.LastExecutionDate = Date.MinValue Then
            RunTimeString = Me.StartDate.ToShortDateString() & " " & Me.StartTimeHour & ":" & Me.StartTimeMinute & " " & Me.StartTimeAmPm
        Else
            Select Case Me.FrequencyID
                Case Frequency.Hourly
                    ' LastExecutionDate.Hour is 0 to 23, so no AM/PM marker is added. The
                    ' minute comes from the start settings, not from the last run, so hourly
                    ' runs stay on the scheduled minute.
                    RunTimeString = Me.LastExecutionDate.Year & "/" & Me.LastExecutionDate.Month & "/" & Me.LastExecutionDate.Day & " " & Me.LastExecutionDate.Hour & ":" & Me.StartTimeMinute
                Case Frequency.Minute
                    ' Both hour and minute come from the last run, and seconds are dropped, so
                    ' the interval is counted from the last execution. Example: last run
                    ' 10:02:40, interval 5, now 10:09 gives 10:02, then 10:07, then 10:12,
                    ' which is returned.
                    RunTimeString = Me.LastExecutionDate.Year & "/" & Me.LastExecutionDate.Month & "/" & Me.LastExecutionDate.Day & " " & Me.LastExecutionDate.Hour & ":" & Me.LastExecutionDate.Minute
                Case Frequency.OneTime
                    ' A one-time job always uses its start date and time, even after it has
                    ' run. Once that time has passed, it returns MinValue.
                    RunTimeString = Me.StartDate.ToShortDateString() & " " & Me.StartTimeHour & ":" & Me.StartTimeMinute & " " & Me.StartTimeAmPm
                Case Else
                    RunTimeString = Me.LastExecutionDate.Year & "/" & Me.LastExecutionDate.Month & "/" & Me.LastExecutionDate.Day & " " & Me.StartTimeHour & ":" & Me.StartTimeMinute & " " & Me.StartTimeAmPm
            End Select
        End If

        ' create RunTime DateTime object
        RunTime = CType(RunTimeString, Date)


        ' create RunTimeDate DateTime object
        Dim RunTimeDateString As String = ""
        RunTimeDateString = Me.StartDate.ToShortDateString() & " " & Me.StartTimeHour & ":" & Me.StartTimeMinute & " " & Me.StartTimeAmPm
        ' RunTimeDate is always StartDate at the start time, whatever LastExecutionDate is.
        ' CType parses with the current culture and throws InvalidCastException if the string
        ' does not parse.
        RunTimeDate = CType(RunTimeDateString, Date)

        ' This applies before every frequency. When the start date and time are still in the
        ' future, the start wins over a time derived from an earlier last execution. "C" is
        ' matched in any case. A mode of Nothing throws on ToUpper.
        If mode.ToUpper = "C" And RunTimeDate > Now() Then
            RunTime = RunTimeDate
        End If


        ' create EndTime DateTime object
        Dim EndTime As Date = Date.MinValue
        If Me.EndDate <> Date.MinValue Then
            Dim EndTimeString As String = ""
            ' EndTime is EndDate at the scheduled time of day, and runs exactly at it are
            ' still allowed. Example: start 9:00 AM gives an hourly run at 10:00 on EndDate
            ' the result MinValue.
            EndTimeString = Me.EndDate.ToShortDateString() & " " & Me.StartTimeHour & ":" & Me.StartTimeMinute & " " & Me.StartTimeAmPm
            EndTime = CType(EndTimeString, Date)
        End If


        Dim done As Boolean

        Select Case Me.FrequencyID
            Case Frequency.OneTime
                ' if the current Date/Time has passed the Scheduled Start Time,
                ' then execute report; subsequent editing of report will lock report from 
                ' being executed again
                If RunTime < Now() Then
                    Return DateTime.MinValue
                Else
                    Return RunTime
                End If


                ' for every minutes frequency....
            Case Frequency.Minute
                Dim interval As Integer = 5

                ' The "MinuteInterval" option overrides the default of 5 minutes. A blank or
                ' whitespace-only value keeps the default. A non-numeric value makes CInt
                ' throw InvalidCastException.
                If ScheduleOption.GetOptionValueByJobIDAndDescription(Me.ID, "MinuteInterval").Trim.Length > 0 Then
                    interval = CInt(ScheduleOption.GetOptionValueByJobIDAndDescription(Me.ID, "MinuteInterval"))
                End If

                ' check to see if run time passed current date/time
                ' if so, advance to next time it should be run in future
                While RunTime <= Now()
                    RunTime = RunTime.AddMinutes(interval)
                End While

                ' check to see if end time is in effect.  If so, then return 
                ' DateTime.MinValue to signify report is no longer active
                If EndTime <> Date.MinValue AndAlso RunTime > EndTime Then
                    Return Date.MinValue
                Else
                    Return RunTime
                End If


            Case Frequency.Hourly
                Dim interval As Integer = 1

                ' The "HourlyInterval" option overrides the default of 1 hour. A blank or
                ' whitespace-only value keeps the default. A non-numeric value makes CInt
                ' throw InvalidCastException.
                If ScheduleOption.GetOptionValueByJobIDAndDescription(Me.ID, "HourlyInterval").Trim.Length > 0 Then
                    interval = CInt(ScheduleOption.GetOptionValueByJobIDAndDescription(Me.ID, "HourlyInterval"))
                End If

                ' check to see if run time passed current date/time
                ' if so, advance to next time it should be run in future
                While RunTime <= Now()
                    RunTime = RunTime.AddHours(interval)
                End While

                done = False

                ' have to make sure job runs within hourly start and end time
                If Me.HourlyStartTime <> 0 AndAlso Me.HourlyEndTime <> 0 Then
                    ' loop through RunTime until it falls within hourly start and end time range
                    Do Until done = True
                        ' The window is inclusive at both ends and is checked against
                        ' RunTime.Hour, from 0 to 23. Example: interval 2, window 8 to 17,
                        ' RunTime 18:15 steps through 20:15, 22:15 and 00:15 up to 08:15 the
                        ' next day. The minute never changes.
                        If Me.HourlyStartTime <= RunTime.Hour AndAlso Me.HourlyEndTime >= RunTime.Hour Then
                            done = True
                        Else
                            RunTime = RunTime.AddHours(interval)
                            done = False
                        End If
                    Loop
                End If

                ' check to see if end time is in effect.  If so, then return 
                ' DateTime.MinValue to signify report is no longer active
                If EndTime <> Date.MinValue AndAlso RunTime > EndTime Then
                    Return Date.MinValue
                Else
                    Return RunTime
                End If


            ' The date comes from the last execution and the time from the start settings.
            ' Stepping by whole days never changes that time of day.
            Case Frequency.Daily
                ' if DateTime.Now() has passed report time, then 
                ' advance RunTime to the next time in the future that satisfies the 
                ' schedule

                ' if Daily job's start date is after current date, then 
                ' set RunTime to startdate
                If mode.ToUpper = "C" And RunTimeDate > Now() Then
                    'go there
                    RunTime = RunTimeDate
                End If

                ' check to see if run time passed current date/time
                ' if so, advance to next day
                While RunTime <= Now()
                    RunTime = RunTime.AddDays(1)
                End While

                ' make sure days to run is in effect, if not
                ' keep adding days to runtime until it finally
                ' is in DaysToRun
                done = False

                ' An empty DaysToRun lets every day qualify, so DaysToRun must not be Nothing
                ' here. Each entry goes through CInt, so a blank or non-numeric entry throws.
                ' The loop only ends when an entry matches RunTime's weekday, and it moves one
                ' day at a time while keeping the time of day.
                If Me.DaysToRun.Length > 0 Then
                    Do Until done = True


                        ' first get all the days of the week that the job can 
                        ' run from DaysToRun field into an array.  DaysToRun
                        ' is stored as a comma-delimited string of values where
                        ' Sunday is stored as 7
                        Dim dayArray As String() = Split(Me.DaysToRun, ",")

                        ' now, get the day of the week that RunTime falls on as an
                        ' integer value, from 0 (Sunday) to 6 (Saturday)
                        Dim runTimeDayInt As Integer
                        runTimeDayInt = CInt(RunTime.DayOfWeek)

                        ' now loop through the dayArray and see if RunTime is a
                        ' day in DaysToRun
                        Dim counter As Integer
                        For counter = 0 To dayArray.Length - 1
                            ' Sunday can only match a stored 7. A stored 0 never matches,
                            ' because the ElseIf is skipped when runTimeDayInt is 0.
                            If runTimeDayInt = 0 Then
                                If CInt(dayArray(counter)) = 7 Then
                                    done = True
                                    Exit For
                                End If
                            ElseIf CInt(dayArray(counter)) = runTimeDayInt Then
                                done = True
                                Exit For
                            End If
                        Next

                        If done = False Then
                            RunTime = RunTime.AddDays(1)
                        End If


                    Loop
                End If

                ' check to see if end time is in effect.  If so, then return 
                ' DateTime.MinValue to signify report is no longer active
                If EndTime <> Date.MinValue AndAlso RunTime > EndTime Then
                    Return Date.MinValue
                Else
                    Return RunTime
                End If


            ' RunTime is only moved forward when mode is "C" and the start has already passed.
            ' In any other case it is returned as built above, which can be a past time. The
            ' weekday comes from the last execution date, or from StartDate before the first
            ' run, and DaysToRun is not used.
            Case Frequency.Weekly
                ' if DateTime.Now() has passed report time and job Weekly and Actively running, then 
                ' advance RunTime to the next time in the future that satisfies the 
                ' schedule
                If UCase(mode) = "C" And RunTimeDate < Now() Then
                    'Recurr Every x Week on Day
                    Dim Recurr As String = ScheduleOption.GetOptionValueByJobIDAndDescription(Me.ID, "WeeklyRecurrence")

                    ' get settings for WeeklyRecurr
                    Dim WeeklyRecurr As Double = 1

                    ' CDbl accepts fractions, so a recurrence of 1.5 advances by 10.5 days. A
                    ' non-numeric option makes CDbl throw InvalidCastException.
                    If Not String.IsNullOrEmpty(Recurr) Then
                        WeeklyRecurr = CDbl(Recurr)
                    End If

                    ' Example: last run on a Monday at 09:00, recurrence 2, now 17 days later.
                    ' Adding 14 days still gives a time in the past, so the loop adds 14 more,
                    ' and the result is the Monday 28 days after the last run.
                    If Me.LastExecutionDate <> Date.MinValue _
                        AndAlso WeeklyRecurr >= 1 Then
                        'add week based on weeklyrecurr 
                        ' because week consists of 7 days, multiplied weekly with 7.
                        RunTime = RunTime.AddDays(WeeklyRecurr * 7)

                    End If

                    ' check to see if run time passed current date/time
                    ' if so, advance to next time it should be run in future
                    While RunTime <= Now()
                        RunTime = RunTime.AddDays(WeeklyRecurr * 7)
                    End While
                End If

                ' check to see if end time is in effect.  If so, then return 
                ' DateTime.MinValue to signify report is no longer active
                If EndTime <> Date.MinValue AndAlso RunTime > EndTime Then
                    Return Date.MinValue
                Else
                    Return RunTime
                End If

            Case Frequency.Monthly
                ' When no MonthlySchedule exists for this job ID, Exit Property returns the
                ' default Date, which is Date.MinValue. That is the same value used for an
                ' inactive schedule.
                If Me.MonthlySchedule Is Nothing Then Exit Property

                ' check to see if run time passed current date/time
                ' if so, advance to next day
                While RunTime <= Now()
                    RunTime = RunTime.AddDays(1)
                End While


                ' At this point RunTime is the first future moment at the scheduled time of
                ' day. Every search below starts from it and moves forward.
                Select Case Me.MonthlySchedule.MonthlyType
                    Case MonthlyType.SpecificDay
                        ' loop until RunTime is the MonthlySchedule.MonthlyDay day of 
                        ' the month

                        done = False
                        Do While done = False
                            ' The loop skips months that do not have MonthlyDay. For example,
                            ' MonthlyDay 31 with RunTime in April lands on 31 May.
                            If RunTime.Day = Me.MonthlySchedule.MonthlyDay Then
                                done = True
                            Else
                                RunTime = RunTime.AddDays(1)
                                done = False
                            End If
                        Loop

                    Case MonthlyType.Variable
                        Select Case Me.MonthlySchedule.VariableInterval
                            Case VariableInterval.First
                                If Me.MonthlySchedule.VariableTarget = VariableTarget.Day Then
                                    ' special case in which first must be FIRST DAY of month
                                    done = False
                                    Do While done = False
                                        ' If stepping past Now left RunTime on the 1st, for
                                        ' example the run is later today and today is the 1st,
                                        ' that day is kept. Otherwise RunTime moves to the 1st
                                        ' of the next month.
                                        If RunTime.Day = 1 Then
                                            done = True
                                        Else
                                            RunTime = RunTime.AddDays(1)
                                            done = False
                                        End If
                                    Loop
                                Else
                                    ' first construct a runtime for the first day of the month
                                    ' of RunTime at the scheduled start time, then move it
                                    ' forward to the first occurrence of the target day of week
                                    Dim testRunTime As DateTime = DateTime.Parse(String.Format("{0}/{1}/1 {2}:{3} {4}", RunTime.Year, RunTime.Month, Me.StartTimeHour, Me.StartTimeMinute, Me.StartTimeAmPm))
                                    Dim i As Integer
                                    Dim daysInMonth As Integer = DateTime.DaysInMonth(RunTime.Year, RunTime.Month)

                                    ' get the correct DayOfWeek (Enumeration) value
                                    Dim dow As DayOfWeek = CType(Me.MonthlySchedule.VariableTarget, DayOfWeek)

                                    ' Sunday to Saturday in VariableTarget equal the DayOfWeek
                                    ' values 0 to 6, so the CType above maps them directly.
                                    ' Day (7) is handled in the other branch. The first match
                                    ' always comes within seven days.
                                    For i = 1 To daysInMonth
                                        If testRunTime.DayOfWeek = dow Then
                                            Exit For
                                        End If
                                        testRunTime = testRunTime.AddDays(1)
                                    Next

                                    ' if testRunTime is less than RunTime, get the
                                    ' first occurrence of the target day in the month
                                    ' following RunTime (unless RunTime is in the first
                                    ' week of the month and testRunTime occurs later in the
                                    ' month of RunTime, in which case testRunTime may not
                                    ' need to be changed
                                    If testRunTime < RunTime Then
                                        ' Example: target Monday, RunTime on the 10th, and the
                                        ' first Monday of that month was the 3rd. That date is
                                        ' earlier, so the first Monday of the next month is
                                        ' searched. This date has no time part, and the start
                                        ' time is put back at the end of the branch.
                                        testRunTime = DateTime.Parse(String.Format("{0}/{1}/1", RunTime.Year, RunTime.Month))

                                        ' set to 1st of next month
                                        testRunTime = testRunTime.AddMonths(1)
                                        For i = 1 To DateTime.DaysInMonth(testRunTime.Year, testRunTime.Month)
                                            If testRunTime.DayOfWeek = dow Then
                                                RunTime = testRunTime
                                                Exit For
                                            End If
                                            ' add a day
                                            testRunTime = testRunTime.AddDays(1)
                                        Next
                                    Else
                                        RunTime = testRunTime
                                    End If

                                    ' add time pieces
                                    RunTime = CType(RunTime.ToShortDateString & " " & Me.StartTimeHour & ":" & Me.StartTimeMinute & " " & Me.StartTimeAmPm, Date)

                                End If


                            Case VariableInterval.Last
                                If Me.MonthlySchedule.VariableTarget = VariableTarget.Day Then
                                    ' special case in which last must be LAST DAY of month
                                    Dim lastDayOfMonth As Integer = DateTime.DaysInMonth(RunTime.Year, RunTime.Month)
                                    ' lastDayOfMonth is fixed before the loop and RunTime lies
                                    ' in that month, so the walk stops within the same month.
                                    ' If RunTime is already the last day, it is kept.
                                    Do While RunTime.Day <> lastDayOfMonth
                                        ' add a day
                                        RunTime = RunTime.AddDays(1)
                                    Loop
                                Else
                                    Dim i As Integer

                                    ' first get the last day of the current month
                                    Dim daysInMonth As Integer = DateTime.DaysInMonth(RunTime.Year, RunTime.Month)

                                    ' now construct a runtime for the last of the month
                                    Dim testRunTime As DateTime = DateTime.Parse(String.Format("{0}/{1}/{2} {3}:{4} {5}", RunTime.Year, RunTime.Month, daysInMonth, Me.StartTimeHour, Me.StartTimeMinute, Me.StartTimeAmPm))

                                    ' get the correct DayOfWeek (Enumeration) value
                                    Dim dow As DayOfWeek = CType(Me.MonthlySchedule.VariableTarget, DayOfWeek)

                                    ' now move the testRunTime object back one day until it hits
                                    ' the monthly schedule's day of week.  This will give you the LAST
                                    ' instance of that day of the week in the month
                                    For i = daysInMonth To 1 Step -1
                                        ' Walking back from the month's last day reaches the
                                        ' target weekday in at most six steps, which gives the
                                        ' last such weekday of the month.
                                        If testRunTime.DayOfWeek = dow Then
                                            Exit For
                                        End If
                                        testRunTime = testRunTime.AddDays(-1)
                                    Next

                                    ' see if testRunTime is less than RunTime; if so, 
                                    ' get the item in the following month and set it 
                                    ' to RunTime, unless RunTime is in the last week of 
                                    ' the month and testRunTime occurs later in the
                                    ' month of RunTime, in which case testRunTime may not
                                    ' need to be changed
                                    If testRunTime < RunTime Then
                                        ' This date has no time part, and the start time is
                                        ' put back at the end of the branch. The date moves to
                                        ' the 1st of the next month and then to that month's
                                        ' last day. The backward walk starts from that day.
                                        testRunTime = DateTime.Parse(String.Format("{0}/{1}/1", RunTime.Year, RunTime.Month))
                                        testRunTime = testRunTime.AddMonths(1)

                                        ' figure out the new DaysInMonth
                                        daysInMonth = DateTime.DaysInMonth(testRunTime.Year, testRunTime.Month)
                                        testRunTime = testRunTime.AddDays(daysInMonth - 1)

                                        For i = daysInMonth To 1 Step -1
                                            If testRunTime.DayOfWeek = dow Then
                                                RunTime = testRunTime
                                                Exit For
                                            End If
                                            testRunTime = testRunTime.AddDays(-1)
                                        Next
                                    Else
                                        RunTime = testRunTime
                                    End If


                                    ' add time pieces
                                    RunTime = CType(RunTime.ToShortDateString & " " & Me.StartTimeHour & ":" & Me.StartTimeMinute & " " & Me.StartTimeAmPm, Date)
                                End If
                        End Select
                End Select


                ' check to see if end time is in effect.  If so, then return 
                ' DateTime.MinValue to signify report is no longer active
                If EndTime <> Date.MinValue AndAlso RunTime > EndTime Then
                    Return Date.MinValue
                Else
                    Return RunTime
                End If

            Case Frequency.Quarterly
                ' check to see if run time passed current date/time
                ' if so, advance to next day
                While RunTime <= Now()
                    RunTime = RunTime.AddDays(1)
                End While

                ' get the start hour in 24 hour format
                Dim startHour As Integer = Me.StartTimeHour
                ' startHour is used in New DateTime, which needs a 24-hour value, so 3 PM
                ' becomes 15. The "PM" test is case-sensitive, and 12 PM stays 12.
                If Me.StartTimeAmPm = "PM" AndAlso startHour < 12 Then
                    startHour = startHour + 12
                ElseIf Me.StartTimeAmPm = "AM" AndAlso startHour = 12 Then
                    startHour = 0
                End If

                ' first, determine what quarter RunTime is in; then
                ' get the first day of that quarter and add one day to see if it 
                ' passes the current date; if so, start adding quarters until
                ' we get a quarter whose first day passes the current date, and 
                ' then get the first instance of the scheduled day of the week
                ' in that quarter and return it
                Dim monthInteger As Integer = 0

                ' Only the month decides the quarter. For example, RunTime in May gives
                ' monthInteger 2, so the quarter starts on 1 April.
                Select Case RunTime.Month
                    Case 1, 2, 3  'Quarter 1 begins in month 1
                        monthInteger = 1

                    Case 4, 5, 6  ' Quarter 2 begins in month 4
                        monthInteger = 2

                    Case 7, 8, 9  'Quarter 3 begins in month 7
                        monthInteger = 3

                    Case 10, 11, 12  'Quarter 4 begins in month 10
                        monthInteger = 4

                End Select

                done = False
                Do While done = False
                    ' create a DateTime object that represents the first day of the 
                    ' current quarter
                    Dim firstDayOfCurrentQuarter As DateTime = New DateTime(RunTime.Year, 1, 1, startHour, Me.StartTimeMinute, 0).AddMonths((monthInteger * 3) - 3)

                    ' create a DateTime object that represents the first day of the 
                    ' last month of the current quarter
                    Dim firstDayOfNextQuarter As DateTime = New DateTime(firstDayOfCurrentQuarter.Year, firstDayOfCurrentQuarter.Month + 2, 1, startHour, Me.StartTimeMinute, 0)

                    ' now, add one more month so we have the first day of FOLLOWING quarter
                    firstDayOfNextQuarter = firstDayOfNextQuarter.AddMonths(1)

                    ' subtract one day from that so we have the last day of the current quarter
                    Dim lastDayOfCurrentQuarter As DateTime = firstDayOfNextQuarter.AddDays(-1)

                    ' first see if first day of quarter is greater than current, 
                    ' if so, then use it as RunTime and set done to TRUE
                    Select Case Me.MonthlySchedule.VariableInterval
                        ' Both First branches set done in every path, so for First the loop
                        ' body runs exactly once.
                        Case VariableInterval.First
                            If Me.MonthlySchedule.VariableTarget = VariableTarget.Day Then
                                If firstDayOfCurrentQuarter > Now() Then
                                    ' if first day of current quarter passes the current
                                    ' date, then return that
                                    RunTime = firstDayOfCurrentQuarter
                                    done = True
                                Else
                                    ' if not, go to next day and treat that as RunTime
                                    ' and return it
                                    RunTime = lastDayOfCurrentQuarter.AddDays(1)
                                    done = True
                                End If

                            Else
                                If firstDayOfCurrentQuarter > Now() Then
                                    ' if first day of current quarter passes the current
                                    ' date, then start adding days until we find first instance
                                    ' of the target day of week
                                    RunTime = firstDayOfCurrentQuarter
                                    done = True
                                Else
                                    ' if not, go to first day of NEXT quarter as the
                                    ' next runtime
                                    RunTime = lastDayOfCurrentQuarter.AddDays(1)
                                    done = True
                                End If

                                ' now, start adding days until we hit the target day of week
                                Do While Me.MonthlySchedule.VariableTarget <> CInt(RunTime.DayOfWeek)
                                    RunTime = RunTime.AddDays(1)
                                    done = True
                                Loop
                            End If


                        Case VariableInterval.Last
                            If Me.MonthlySchedule.VariableTarget = VariableTarget.Day Then
                                ' the last day of the current quarter is the RunTime
                                RunTime = lastDayOfCurrentQuarter
                                done = True

                            Else
                                ' start from the last day of the quarter and subtract
                                ' one day until we find the target day of week
                                RunTime = lastDayOfCurrentQuarter
                                ' Walking back from the quarter's last day reaches the target
                                ' weekday in at most six steps, which gives the last such
                                ' weekday of the quarter.
                                Do Until Me.MonthlySchedule.VariableTarget = CInt(RunTime.DayOfWeek)
                                    RunTime = RunTime.AddDays(-1)
                                Loop

                                ' now we have the LAST date of the target day of week;
                                ' check to see if that date is less than
                                ' the current date; if so, go to next quarter
                                If RunTime < Now() Then
                                    ' Going past 4 is allowed. RunTime still lies in the last
                                    ' week of the current year's quarter here, so at the top
                                    ' of the loop monthInteger 5 becomes 1 January of the next
                                    ' year and the search goes on in that quarter.
                                    monthInteger = monthInteger + 1
                                Else
                                    ' otherwise, we've found our RunTime, so set done = true
                                    done = True

                                End If

                            End If
                    End Select


                Loop

                ' check to see if end time is in effect.  If so, then return 
                ' DateTime.MinValue to signify report is no longer active
                If EndTime <> Date.MinValue AndAlso RunTime > EndTime Then
                    Return Date.MinValue
                Else
                    Return RunTime
                End If

            Case Frequency.Yearly
                ' if the current year Then has passed the runtime
                ' year Then advance RunTime year value to the 
                ' year of the current date
                While RunTime <= Now()
                    ' AddYears turns 29 February into 28 February in a non-leap year, and
                    ' later years stay on the 28th because each step starts from the previous
                    ' result.
                    RunTime = RunTime.AddYears(1)
                End While


                ' check to see if end time is in effect.  If so, then return 
                ' DateTime.MinValue to signify report is no longer active
                If EndTime <> Date.MinValue AndAlso RunTime > EndTime Then
                    Return Date.MinValue
                Else
                    Return RunTime
                End If

            Case Frequency.Inactive
                Return Date.MinValue

            Case Else
                ' return blank if schedule not supported
                Using myEvent As New System.Diagnostics.EventLog With {.Source = "Dorveno Application"}
                    ' An unsupported FrequencyID is logged as an informational entry, and the
                    ' caller gets MinValue like an inactive job.
                    myEvent.WriteEntry("ScheduleJob.IsTimeToRun: Unsupported Frequency in scheduled job", EventLogEntryType.Information)
                End Using

                Return Date.MinValue

        End Select
    End Get

End Property
Public ReadOnly Property FileExtension() As String
    Get
        ' Word and both rich text types give "rtf", and Excel and ExcelData give "xls".
        ' Undefined (0) and any value not listed give an empty string.
        Select Case Me.OutputTypeID
            Case ExportType.CrystalReport
                Return "rpt"

            Case ExportType.PDF
                Return "pdf"
            Case ExportType.Excel
                Return "xls"
            Case ExportType.CSV
                Return "csv"
            Case ExportType.Text
                Return "txt"
            Case ExportType.TabSeparated
                Return "txt"
            Case ExportType.Word
                Return "rtf"
            Case ExportType.ExcelData
                Return "xls"
            Case ExportType.RichText
                Return "rtf"
            Case ExportType.EditableRTF
                Return "rtf"

            Case Else
                Return ""
        End Select
    End Get
End Property
#End Region

#Region "CTOR"
Public Sub New()
    Me.JobDescription = ""
    Me.ReportID = 0
    Me.RoleID = 0
    Me.FrequencyID = 0
    Me.StartDate = Date.MinValue
    Me.EndDate = Date.MinValue
    ' 12, 0 and "AM" stand for midnight in the 12-hour strings this class parses.
    Me.StartTimeHour = 12
    Me.StartTimeMinute = 0
    Me.StartTimeAmPm = "AM"
    Me.LastExecutionDate = Date.MinValue
    Me.OutputTypeID = 0
    Me.DisableLiveData = False
    Me.IsEmailReport = False
    Me.SendMailTo = ""
    Me.MailFrom = ""
    Me.MailSubject = ""
    Me.MailBody = ""
    Me.IsAlertReport = False
    Me.AlertTableColumn = ""
    Me.SaveEmptyAlert = False
    Me.IsUnmanagedReport = False
    Me.OutputFileName = ""
    Me.FTPHostName = ""
    Me.FTPUserName = ""
    Me.FTPPassword = ""
    Me.FTPRemoteFolder = ""
    Me.FTPFileName = ""
    Me.FTPPort = 0
    Me.FTPTransferType = ""
    Me.PrinterName = ""
    Me.HistoryDuration = 0
    Me.HistoryType = ""
    Me.DaysToRun = ""
    Me.UseEachUserInRole = False
    Me.UseRoleForEmail = False
    Me.HourlyStartTime = 0
    Me.HourlyEndTime = 0
    Me.NextRunDate = Date.MinValue
    Me.Active = False
    Me.CreatedBy = 0
    Me.HistoryID = ""

End Sub

''' <summary>
''' Every field is reset to the defaults and then overwritten from the arguments. createdDate
''' goes into AddedDate, HistoryID stays "", and ActualStartDate is not set here.
''' </summary>
Public Sub New(ByVal ID As Integer, ByVal jobDescription As String, ByVal reportID As Integer, ByVal roleID As Integer, ByVal frequencyID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal startTimeHour As Integer, ByVal startTimeMinute As Integer, ByVal startTimeAmPm As String, ByVal lastExecutionDate As Date, ByVal outputTypeID As Integer, ByVal disableLiveData As Boolean, ByVal isEmailReport As Boolean, ByVal sendMailTo As String, ByVal mailFrom As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal isAlertReport As Boolean, ByVal alertTableColumn As String, ByVal saveEmptyAlert As Boolean, ByVal isUnmanagedReport As Boolean, ByVal outputFileName As String, ByVal ftpHostName As String, ByVal ftpUserName As String, ByVal ftpPassword As String, ByVal ftpRemoteFolder As String, ByVal ftpFileName As String, ByVal ftpPort As Integer, ByVal ftpTransferType As String, ByVal printerName As String, ByVal historyDuration As Integer, ByVal historyType As String, ByVal daysToRun As String, ByVal useEachUserInRole As Boolean, ByVal useRoleForEmail As Boolean, ByVal hourlyStartTime As Integer, ByVal hourlyEndTime As Integer, ByVal nextRunDate As Date, ByVal active As Boolean, ByVal createdBy As Integer, ByVal createdDate As Date, ByVal modifiedBy As String, ByVal modifiedDate As Date)
    Me.JobDescription = ""
    Me.ReportID = 0
    Me.RoleID = 0
    Me.FrequencyID = 0
    Me.StartDate = Date.MinValue
    Me.EndDate = Date.MinValue
    Me.StartTimeHour = 12
    Me.StartTimeMinute = 0
    Me.StartTimeAmPm = "AM"
    Me.LastExecutionDate = Date.MinValue
    Me.OutputTypeID = 0
    Me.DisableLiveData = False
    Me.IsEmailReport = False
    Me.SendMailTo = ""
    Me.MailFrom = ""
    Me.MailSubject = ""
    Me.MailBody = ""
    Me.IsAlertReport = False
    Me.AlertTableColumn = ""
    Me.SaveEmptyAlert = False
    Me.IsUnmanagedReport = False
    Me.OutputFileName = ""
    Me.FTPHostName = ""
    Me.FTPUserName = ""
    Me.FTPPassword = ""
    Me.FTPRemoteFolder = ""
    Me.FTPFileName = ""
    Me.FTPPort = 0
    Me.FTPTransferType = ""
    Me.PrinterName = ""
    Me.HistoryDuration = 0
    Me.HistoryType = ""
    Me.DaysToRun = ""
    Me.UseEachUserInRole = False
    Me.UseRoleForEmail = False
    Me.HourlyStartTime = 0
    Me.HourlyEndTime = 0
    Me.NextRunDate = Date.MinValue
    Me.Active = False
    Me.CreatedBy = 0
    Me.HistoryID = ""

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
    Me.AddedDate = createdDate
    Me.ModifiedBy = modifiedBy
    Me.ModifiedDate = modifiedDate

End Sub

#End Region

#Region "Methods: Hydrator"

''' <summary>
''' A Nothing record gives Nothing. The arguments are positional, and neighbours often share a
''' type, so a swapped pair would still compile. The order must match the constructor exactly.
''' </summary>
Private Shared Function GetScheduleJobFromScheduleJobDetails(ByVal record As JalnoNix.ScheduleJobDetails) As ScheduleJob

    If IsNothing(record) Then
        Return Nothing
    Else

        Return New ScheduleJob( _
        record.ID, _
             record.JobDescription, _
             record.ReportID, _
             record.RoleID, _
             record.FrequencyID, _
             record.StartDate, _
             record.EndDate, _
             record.StartTimeHour, _
             record.StartTimeMinute, _
             record.StartTimeAmPm, _
             record.LastExecutionDate, _
             record.OutputTypeID, _
             record.DisableLiveData, _
             record.IsEmailReport, _
             record.SendMailTo, _
             record.MailFrom, _
             record.MailSubject, _
             record.MailBody, _
             record.IsAlertReport, _
             record.AlertTableColumn, _
             record.SaveEmptyAlert, _
             record.IsUnmanagedReport, _
             record.OutputFileName, _
             record.FTPHostName, _
             record.FTPUserName, _
             record.FTPPassword, _
             record.FTPRemoteFolder, _
             record.FTPFileName, _
             record.FTPPort, _
             record.FTPTransferType, _
             record.PrinterName, _
             record.HistoryDuration, _
             record.HistoryType, _
             record.DaysToRun, _
             record.UseEachUserInRole, _
             record.UseRoleForEmail, _
             record.HourlyStartTime, _
             record.HourlyEndTime, _
             record.NextRunDate, _
             record.Active, _
             record.CreatedBy, _
             record.AddedDate, _
             record.ModifiedBy, _
             record.ModifiedDate)

    End If

End Function

''' <summary>
''' recordset must not be Nothing, because For Each over Nothing throws. Each record maps to one
''' entry, in the same order.
''' </summary>
Private Shared Function GetScheduleJobListFromScheduleJobDetailsList(ByVal recordset As List(Of JalnoNix.ScheduleJobDetails)) As List(Of ScheduleJob)
    Dim list As New List(Of ScheduleJob)
    For Each record As JalnoNix.ScheduleJobDetails In recordset
        list.Add(GetScheduleJobFromScheduleJobDetails(record))
    Next
    Return list
End Function

#End Region

#Region "Methods: Data Access"

<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.[Select], True)> _
Public Shared Function GetScheduleJobByID(ByVal jobID As Integer) As ScheduleJob
    Return GetScheduleJobFromScheduleJobDetails(SiteProvider.GeneralData.GetScheduleJobByID(jobID))
End Function

<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.[Select], False)> _
Public Shared Function GetScheduleJobs() As List(Of ScheduleJob)
    Return GetScheduleJobListFromScheduleJobDetailsList(SiteProvider.GeneralData.GetScheduleJobs())
End Function

<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.[Select], False)> _
Public Shared Function GetScheduleJobsForScheduler(ByVal startTime As Date) As List(Of ScheduleJob)
    Return GetScheduleJobListFromScheduleJobDetailsList(SiteProvider.GeneralData.GetScheduleJobsForScheduler(startTime))
End Function

<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.[Select], False)> _
Public Shared Function GetScheduleJobs(ByVal userID As Integer) As List(Of ScheduleJob)
    ' Super users get every job, and other users get the list the data layer returns for their
    ' ID. GetUserByID must return a user, because IsSuperUser is read without a check.
    If User.GetUserByID(userID).IsSuperUser = True Then
        Return GetScheduleJobListFromScheduleJobDetailsList(SiteProvider.GeneralData.GetScheduleJobs())
    Else
        Return GetScheduleJobListFromScheduleJobDetailsList(SiteProvider.GeneralData.GetScheduleJobs(userID))
    End If
End Function
<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.[Select], False)> _
Public Shared Function GetScheduleJobsByDocID(ByVal documentID As Integer) As List(Of ScheduleJob)
    Return GetScheduleJobListFromScheduleJobDetailsList(SiteProvider.GeneralData.GetScheduleJobsByDocID(documentID))
End Function
<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.[Select], False)> _
Public Shared Function GetNonAlertScheduleJobs() As List(Of ScheduleJob)
    Return GetScheduleJobListFromScheduleJobDetailsList(SiteProvider.GeneralData.GetNonAlertScheduleJobs())
End Function

<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Update, True)> _
Public Shared Function UpdateScheduleJob(ByVal job As ScheduleJob) As Boolean
    ' job.ID is passed so that the update targets the existing row. The argument order must
    ' match the ScheduleJobDetails constructor.
    Dim record As New JalnoNix.ScheduleJobDetails( _
            job.ID, _
             job.JobDescription, _
             job.ReportID, _
             job.RoleID, _
             job.FrequencyID, _
             job.StartDate, _
             job.EndDate, _
             job.StartTimeHour, _
             job.StartTimeMinute, _
             job.StartTimeAmPm, _
             job.LastExecutionDate, _
             job.OutputTypeID, _
             job.DisableLiveData, _
             job.IsEmailReport, _
             job.SendMailTo, _
             job.MailFrom, _
             job.MailSubject, _
             job.MailBody, _
             job.IsAlertReport, _
             job.AlertTableColumn, _
             job.SaveEmptyAlert, _
             job.IsUnmanagedReport, _
             job.OutputFileName, _
             job.FTPHostName, _
             job.FTPUserName, _
             job.FTPPassword, _
             job.FTPRemoteFolder, _
             job.FTPFileName, _
             job.FTPPort, _
             job.FTPTransferType, _
             job.PrinterName, _
             job.HistoryDuration, _
             job.HistoryType, _
             job.DaysToRun, _
             job.UseEachUserInRole, _
             job.UseRoleForEmail, _
             job.HourlyStartTime, _
             job.HourlyEndTime, _
             job.NextRunDate, _
             job.Active, _
             job.CreatedBy, _
             job.AddedDate, _
             job.ModifiedBy, _
             job.ModifiedDate)

    Return SiteProvider.GeneralData.UpdateScheduleJob(record)
End Function

<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Update, False)> _
Public Shared Function UpdateScheduleJob( _
        ByVal jobID As Integer, _
        ByVal jobDescription As String, _
        ByVal reportID As Integer, _
        ByVal roleID As Integer, _
        ByVal frequencyID As Integer, _
        ByVal startDate As Date, _
        ByVal endDate As Date, _
        ByVal startTimeHour As Integer, _
        ByVal startTimeMinute As Integer, _
        ByVal startTimeAmPm As String, _
        ByVal lastExecutionDate As Date, _
        ByVal outputTypeID As Integer, _
        ByVal disableLiveData As Boolean, _
        ByVal isEmailReport As Boolean, _
        ByVal sendMailTo As String, _
        ByVal mailFrom As String, _
        ByVal mailSubject As String, _
        ByVal mailBody As String, _
        ByVal isAlertReport As Boolean, _
        ByVal alertTableColumn As String, _
        ByVal saveEmptyAlert As Boolean, _
        ByVal isUnmanagedReport As Boolean, _
        ByVal outputFileName As String, _
        ByVal ftpHostName As String, _
        ByVal ftpUserName As String, _
        ByVal ftpPassword As String, _
        ByVal ftpRemoteFolder As String, _
        ByVal ftpFileName As String, _
        ByVal ftpPort As Integer, _
        ByVal ftpTransferType As String, _
        ByVal printerName As String, _
        ByVal historyDuration As Integer, _
        ByVal historyType As String, _
        ByVal daysToRun As String, _
        ByVal useEachUserInRole As Boolean, _
        ByVal useRoleForEmail As Boolean, _
        ByVal hourlyStartTime As Integer, _
        ByVal hourlyEndTime As Integer, _
        ByVal nextRunDate As Date, _
        ByVal active As Boolean, _
        ByVal createdBy As Integer, _
        ByVal createdDate As Date, _
        ByVal modifiedBy As String, _
        ByVal modifiedDate As Date) As Boolean

    Dim record As New JalnoNix.ScheduleJobDetails( _
        jobID, _
               jobDescription, _
               reportID, _
               roleID, _
               frequencyID, _
               startDate, _
               endDate, _
               startTimeHour, _
               startTimeMinute, _
               startTimeAmPm, _
               lastExecutionDate, _
               outputTypeID, _
               disableLiveData, _
               isEmailReport, _
               sendMailTo, _
               mailFrom, _
               mailSubject, _
               mailBody, _
               isAlertReport, _
               alertTableColumn, _
               saveEmptyAlert, _
               isUnmanagedReport, _
               outputFileName, _
               ftpHostName, _
               ftpUserName, _
               ftpPassword, _
               ftpRemoteFolder, _
               ftpFileName, _
               ftpPort, _
               ftpTransferType, _
               printerName, _
               historyDuration, _
               historyType, _
               daysToRun, _
               useEachUserInRole, _
               useRoleForEmail, _
               hourlyStartTime, _
               hourlyEndTime, _
               nextRunDate, _
               active, _
               createdBy, _
               createdDate, _
               modifiedBy, _
               modifiedDate)

    Return SiteProvider.GeneralData.UpdateScheduleJob(record)
End Function

<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Update, False)> _
Public Shared Function UpdateNextRunDate(ByVal nextRunDate As Date, ByVal jobID As Integer) As Boolean
    Return SiteProvider.GeneralData.UpdateNextRunDate(nextRunDate, jobID)
End Function

<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Update, False)> _
Public Shared Function UpdateLastExecutionDate(ByVal actualRunDate As Date, ByVal jobID As Integer) As Boolean
    ' The date comes first and the job ID second, the reverse of most calls here.
    Return SiteProvider.GeneralData.UpdateLastExecutionDate(actualRunDate, jobID)
End Function

<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Insert, True)> _
Public Shared Function InsertScheduleJob(ByVal job As ScheduleJob) As Integer
    ' The ID is always sent as 0, whatever job.ID holds. The Integer comes straight from the
    ' data layer's InsertScheduleJob.
    Dim record As New JalnoNix.ScheduleJobDetails( _
        0, _
              job.JobDescription, _
             job.ReportID, _
             job.RoleID, _
             job.FrequencyID, _
             job.StartDate, _
             job.EndDate, _
             job.StartTimeHour, _
             job.StartTimeMinute, _
             job.StartTimeAmPm, _
             job.LastExecutionDate, _
             job.OutputTypeID, _
             job.DisableLiveData, _
             job.IsEmailReport, _
             job.SendMailTo, _
             job.MailFrom, _
             job.MailSubject, _
             job.MailBody, _
             job.IsAlertReport, _
             job.AlertTableColumn, _
             job.SaveEmptyAlert, _
             job.IsUnmanagedReport, _
             job.OutputFileName, _
             job.FTPHostName, _
             job.FTPUserName, _
             job.FTPPassword, _
             job.FTPRemoteFolder, _
             job.FTPFileName, _
             job.FTPPort, _
             job.FTPTransferType, _
             job.PrinterName, _
             job.HistoryDuration, _
             job.HistoryType, _
             job.DaysToRun, _
             job.UseEachUserInRole, _
             job.UseRoleForEmail, _
             job.HourlyStartTime, _
             job.HourlyEndTime, _
             job.NextRunDate, _
             job.Active, _
             job.CreatedBy, _
             job.AddedDate, _
             job.ModifiedBy, _
             job.ModifiedDate)

    Return SiteProvider.GeneralData.InsertScheduleJob(record)
End Function

<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Insert, False)> _
Public Shared Function InsertScheduleJob( _
        ByVal jobID As Integer, _
        ByVal jobDescription As String, _
        ByVal reportID As Integer, _
        ByVal roleID As Integer, _
        ByVal frequencyID As Integer, _
        ByVal startDate As Date, _
        ByVal endDate As Date, _
        ByVal startTimeHour As Integer, _
        ByVal startTimeMinute As Integer, _
        ByVal startTimeAmPm As String, _
        ByVal lastExecutionDate As Date, _
        ByVal outputTypeID As Integer, _
        ByVal disableLiveData As Boolean, _
        ByVal isEmailReport As Boolean, _
        ByVal sendMailTo As String, _
        ByVal mailFrom As String, _
        ByVal mailSubject As String, _
        ByVal mailBody As String, _
        ByVal isAlertReport As Boolean, _
        ByVal alertTableColumn As String, _
        ByVal saveEmptyAlert As Boolean, _
        ByVal isUnmanagedReport As Boolean, _
        ByVal outputFileName As String, _
        ByVal ftpHostName As String, _
        ByVal ftpUserName As String, _
        ByVal ftpPassword As String, _
        ByVal ftpRemoteFolder As String, _
        ByVal ftpFileName As String, _
        ByVal ftpPort As Integer, _
        ByVal ftpTransferType As String, _
        ByVal printerName As String, _
        ByVal historyDuration As Integer, _
        ByVal historyType As String, _
        ByVal daysToRun As String, _
        ByVal useEachUserInRole As Boolean, _
        ByVal useRoleForEmail As Boolean, _
        ByVal hourlyStartTime As Integer, _
        ByVal hourlyEndTime As Integer, _
        ByVal nextRunDate As Date, _
        ByVal active As Boolean, _
        ByVal createdBy As Integer, _
        ByVal createdDate As Date, _
        ByVal modifiedBy As String, _
        ByVal modifiedDate As Date) As Integer

    ' Unlike the object overload, this passes jobID through as given.
    Dim record As New JalnoNix.ScheduleJobDetails( _
        jobID, _
               jobDescription, _
               reportID, _
               roleID, _
               frequencyID, _
               startDate, _
               endDate, _
               startTimeHour, _
               startTimeMinute, _
               startTimeAmPm, _
               lastExecutionDate, _
               outputTypeID, _
               disableLiveData, _
               isEmailReport, _
               sendMailTo, _
               mailFrom, _
               mailSubject, _
               mailBody, _
               isAlertReport, _
               alertTableColumn, _
               saveEmptyAlert, _
               isUnmanagedReport, _
               outputFileName, _
               ftpHostName, _
               ftpUserName, _
               ftpPassword, _
               ftpRemoteFolder, _
               ftpFileName, _
               ftpPort, _
               ftpTransferType, _
               printerName, _
               historyDuration, _
               historyType, _
               daysToRun, _
               useEachUserInRole, _
               useRoleForEmail, _
               hourlyStartTime, _
               hourlyEndTime, _
               nextRunDate, _
               active, _
               createdBy, _
               createdDate, _
               modifiedBy, _
               modifiedDate)

    Return SiteProvider.GeneralData.InsertScheduleJob(record)
End Function

<System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Delete, True)> _
Public Shared Function DeleteScheduleJobByID(ByVal ID As Integer) As Boolean

    ' Records keyed by this job ID are deleted before the job itself. Their results are not
    ' checked, so the return value reflects only the final delete.
    AlertDetail.DeleteAlertDetailByJobID(ID)
    MonthlySchedule.DeleteMonthlyScheduleByID(ID)
    ScheduleGroupJob.DeleteScheduleGroupJobByJobID(ID)
    ScheduleHistory.DeleteScheduleHistoryByJobID(ID)
    ScheduleLog.DeleteScheduleLogByJobID(ID)
    ScheduleOption.DeleteScheduleOptionByJobID(ID)
    ScheduleParameter.DeleteScheduleParameterByJobID(ID)

    Return SiteProvider.GeneralData.DeleteScheduleJobByID(ID)

End Function
#End Region

End Class
