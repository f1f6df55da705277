Imports System.Data.OleDb

''' <summary>
''' One report schedule. FrequencyID picks the rule that IsTimeToRun applies against DBWatchDate,
''' which stands in for the current time so that tests can fix it. The DB methods read and write the
''' ScheduleGroups row keyed by GroupID.
''' </summary>
Public Class ScheduleGroup

#Region " Member Variables"
    Private _GroupDescription As String = ""
    Private _FrequencyID As Integer
    Private _Frequency As Integer
    ''' <summary>
    ''' Nothing here is Date.MinValue, which the class treats as "no date". UpdateDb and
    ''' InsertIntoDb write Null for it, and SetIsFirstRun reads it as never run.
    ''' </summary>
    Private _StartDate As Date = Nothing
    Private _EndDate As Date = Nothing
    ''' <summary>
    ''' Together these defaults give a start time of 12:00 AM.
    ''' </summary>
    Private _StartTimeHour As Integer = 12
    Private _StartTimeAmPm As String = "AM"
    Private _LastExecutionDate As Date = Nothing
    Private _SendMailTo As String = ""
    Private _MailFrom As String = ""
    Private _MailSubject As String = ""
    Private _MailBody As String = ""
    Private _DaysToRun As String = ""
    Private _IsFirstRun As Boolean = False

    Private _ExistsInDb As Boolean = False
    Private _IsTimeToRun As Boolean = False
    Private _GroupID As Integer
    Private _RoleID As Integer
    Private _UseEachUserInRole As Boolean
    Private _StartTimeMinute As Integer
    Private _IsEmailReport As Boolean
    Private _MonthlyTypeID As MonthlyType
    Private _MonthlyDay As Integer
    Private _VariableIntervalID As VariableInterval
    Private _VariableTargetID As VariableTarget
    Private _DBWatchDate As Date
    Private _MergeOutput As Boolean
#End Region

    ''' <summary>
    ''' Values equal the FrequencyID stored in the database. SetFrequency and GroupFrequency both
    ''' rely on this numbering.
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


    Public Enum MonthlyType
        SpecificDay = 0
        Variable = 1
    End Enum


    Public Enum VariableInterval
        First = 0
        Last = 1
    End Enum


    ''' <summary>
    ''' Values 0 to 6 equal System.DayOfWeek (Sunday = 0 through Saturday = 6), because
    ''' IsFirstDayOfWeek and IsLastDayOfWeek receive them directly as DayOfWeek. Day = 7 lies
    ''' outside that range and means a day of the month rather than a weekday. This numbering
    ''' differs from DaysToRun, where Monday is 1 and Sunday is 7.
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

    ''' <summary>
    ''' Gets or sets the GroupID of the schedule group
    ''' </summary>
    Public Property GroupID() As Integer
        Get
            Return _GroupID
        End Get
        Set(ByVal value As Integer)
            _GroupID = value
        End Set
    End Property
    ''' <summary> 
    ''' Gets or sets the description for the schedule group.
    ''' </summary>
    Public Property GroupDescription() As String
        Get
            Return _GroupDescription
        End Get
        Set(ByVal Value As String)
            _GroupDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the RoleID of the schedule group.
    ''' </summary>
    Public Property RoleID() As Integer
        Get
            Return _RoleID
        End Get
        Set(ByVal value As Integer)
            _RoleID = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the schedule group should
    ''' be sent to all users, or just one.
    ''' </summary>
    Public Property UseEachUserInRole() As Boolean
        Get
            Return _UseEachUserInRole
        End Get
        Set(ByVal value As Boolean)
            _UseEachUserInRole = value
        End Set
    End Property

    ''' <summary> 
    ''' Gets or sets the FrequencyID of the schedule group.
    ''' </summary>
    Public Property FrequencyID() As Integer
        Get
            Return _FrequencyID
        End Get
        Set(ByVal Value As Integer)
            _FrequencyID = Value
            ' Keeps _Frequency, which IsTimeToRun uses, in step with the ID.
            SetFrequency()
        End Set
    End Property

    ''' <summary>
    ''' Gets the frequency in text format.
    ''' </summary>
    ''' <remarks>This should only be necessary for 
    ''' debugging purposes.</remarks>
    Public ReadOnly Property GroupFrequency() As String
        Get
            ' The names follow the Frequency enum values; IDs outside 0 to 7 show as Unknown.
            Select Case _FrequencyID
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
                Case Else
                    Return "Unknown"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the StartDate of the schedule group.
    ''' </summary>
    Public Property StartDate() As Date
        Get
            Return _StartDate
        End Get
        Set(ByVal Value As Date)
            _StartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the EndDate of the schedule group.
    ''' </summary>
    Public Property EndDate() As Date
        Get
            Return _EndDate
        End Get
        Set(ByVal Value As Date)
            _EndDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the Start Time - as text - of the schedule group.
    ''' </summary>
    Public ReadOnly Property StartTime() As String
        Get
            Dim strStartTime As String = ""
            ' With the default fields this yields "12:00 AM".
            If StartTimeMinute = 0 Then
                strStartTime = String.Format("{0}:00 {1}", _StartTimeHour, _StartTimeAmPm)
            Else
                strStartTime = String.Format("{0}:{1:00} {2}", _StartTimeHour, StartTimeMinute, _StartTimeAmPm)
            End If
            Return strStartTime
        End Get
    End Property

    ''' <summary> 
    ''' Gets or sets the StartHour of the schedule group.
    ''' </summary>
    Public Property StartTimeHour() As Integer
        Get
            Return _StartTimeHour
        End Get
        Set(ByVal Value As Integer)
            _StartTimeHour = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Start Time Minute of the schedule group.
    ''' </summary>
    Public Property StartTimeMinute() As Integer
        Get
            Return _StartTimeMinute
        End Get
        Set(ByVal Value As Integer)
            _StartTimeMinute = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the StartTimeAmPm of the schedule group.
    ''' </summary>
    Public Property StartTimeAmPm() As String
        Get
            Return _StartTimeAmPm
        End Get
        Set(ByVal Value As String)
            _StartTimeAmPm = Value
        End Set
    End Property

    ''' <summary> 
    ''' Gets or sets the LastExecutionDate of the schedule group.
    ''' </summary>
    Public Property LastExecutionDate() As Date
        Get
            Return _LastExecutionDate
        End Get
        Set(ByVal Value As Date)
            _LastExecutionDate = Value
            SetIsFirstRun()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the schedule group output is sent by e-mail.
    ''' </summary>
    ''' <remarks>The default value is false.</remarks>
    Public Property IsEmailReport() As Boolean
        Get
            Return _IsEmailReport
        End Get
        Set(ByVal Value As Boolean)
            _IsEmailReport = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the SendMailTo info.
    ''' </summary>
    Public Property SendMailTo() As String
        Get
            Return _SendMailTo
        End Get
        Set(ByVal Value As String)
            _SendMailTo = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the MailFrom info.
    ''' </summary>
    Public Property MailFrom() As String
        Get
            Return _MailFrom
        End Get
        Set(ByVal Value As String)
            _MailFrom = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the MailSubject info.
    ''' </summary>
    Public Property MailSubject() As String
        Get
            Return _MailSubject
        End Get
        Set(ByVal Value As String)
            _MailSubject = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the MailBody info.
    ''' </summary>
    Public Property MailBody() As String
        Get
            Return _MailBody
        End Get
        Set(ByVal Value As String)
            _MailBody = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Monthly Type - if the Frequency is monthly 
    ''' - Specific Day/Variable.
    ''' </summary>
    Public Property MonthlyTypeID() As MonthlyType
        Get
            Return _MonthlyTypeID
        End Get
        Set(ByVal Value As MonthlyType)
            _MonthlyTypeID = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Monthly Day - if the Frequency is monthly 
    ''' AND Specific Day is selected.
    ''' </summary>
    Public Property MonthlyDay() As Integer
        Get
            Return _MonthlyDay
        End Get
        Set(ByVal Value As Integer)
            _MonthlyDay = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Variable Interval (First/Last) - if the 
    ''' Monthly Type is Variable.
    ''' </summary>
    Public Property VariableIntervalID() As VariableInterval
        Get
            Return _VariableIntervalID
        End Get
        Set(ByVal Value As VariableInterval)
            _VariableIntervalID = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Variable Target (Day or day of week) - if the 
    ''' Monthly Type is Variable.
    ''' </summary>
    Public Property VariableTargetID() As VariableTarget
        Get
            Return _VariableTargetID
        End Get
        Set(ByVal Value As VariableTarget)
            _VariableTargetID = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets whether active schedule group exists in the database
    ''' </summary>
    Public ReadOnly Property ExistsInDb() As Boolean
        Get
            Return _ExistsInDb
        End Get
    End Property

    ''' <summary>
    ''' Gets the url to the page that will show the users in the group.
    ''' </summary>
    ''' <remarks>This property is used to make the href in the schedule
    ''' job header page.</remarks>
    Public ReadOnly Property EditScheduleGroupHref() As String
        Get
            Dim strHref As String = "EditSchedule.aspx?GroupID="
            strHref &= GroupID.ToString
            Return strHref
        End Get
    End Property

    ''' <summary>
    ''' Checks if the schedule group should be run
    ''' according to <b>DBWatchDate</b>.
    ''' </summary>
    Public ReadOnly Property IsTimeToRun() As Boolean
        Get
            '================================
            ' This is necessary so we can use 
            ' time mocking (DBWatchDate) with the
            ' unit tests.
            Dim DateCompare As Integer
            Dim blnIsTimeToRun As Boolean
            Dim dtStart As Date
            Dim dtDBWatchDate As Date

            ' ToShortDateString and Parse drop the time of day. A group whose start date is today
            ' is therefore eligible from midnight, whatever time StartDate holds. Any moment
            ' before the start date returns False for every frequency.
            dtDBWatchDate = Date.Parse(DBWatchDate.ToShortDateString)
            dtStart = Date.Parse(StartDate.ToShortDateString)

            DateCompare = Date.Compare(dtDBWatchDate, dtStart)
            If DateCompare < 0 Then Return False

            '================================

            Select Case _Frequency
                Case Frequency.Daily
                    Dim aryRunDays() As String
                    Dim intDayOfWeek As Integer
                    Dim intRow As Integer
                    Dim blnRunDay As Boolean = False

                    ' An empty DaysToRun leaves blnRunDay False, so a daily group with no days
                    ' listed is never due. Each entry must be a whole number: CType throws on
                    ' anything else, including the empty entry in "1,,2".
                    If DaysToRun.Length > 0 Then
                        aryRunDays = Split(DaysToRun, ",")
                        intDayOfWeek = CType(DBWatchDate.DayOfWeek, Integer)

                        For intRow = 0 To aryRunDays.Length - 1
                            If intDayOfWeek = 0 Then       ' Sunday returns 0 with VB.Net but needs to be 7  
                                ' in our system.
                                If CType(aryRunDays(intRow), Integer) = 7 Then
                                    blnRunDay = True
                                    Exit For
                                End If
                            Else
                                If CType(aryRunDays(intRow), Integer) = intDayOfWeek Then
                                    blnRunDay = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    If blnRunDay Then
                        If IsCorrectTime() Then
                            Return True
                        End If
                    End If
                Case Frequency.Hourly
                    ' Only the minute is compared, not StartTimeHour or AM/PM. An hourly group
                    ' with minute 15 is due at 9:15, 10:15, 11:15 and so on, every hour.
                    If DBWatchDate.Minute = StartTimeMinute Then
                        blnIsTimeToRun = True
                    End If
                Case Frequency.Weekly
                    ' The weekday comes from StartDate, not from DaysToRun. A start date on a
                    ' Thursday makes the group due every Thursday at the start time.
                    If DBWatchDate.DayOfWeek = dtStart.DayOfWeek Then
                        If IsCorrectTime() Then Return True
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
                Case Frequency.OneTime
                    ' Due only while _IsFirstRun is True, which SetIsFirstRun sets when no last
                    ' execution date is recorded.
                    SetIsFirstRun()
                    If _IsFirstRun Then
                        If IsCorrectTime() Then
                            blnIsTimeToRun = True
                        End If
                    End If
                ' Inactive, and any FrequencyID outside 1 to 7, lands here. An event log entry is
                ' written on every check and the result is False.
                Case Else
                    Using ScheduleGroupLog As New System.Diagnostics.EventLog With {.Source = "Dorveno Application"}
                        ScheduleGroupLog.WriteEntry("ScheduleJob.IsTimeToRun: Unsupported Frequency in scheduled group", EventLogEntryType.Information)
                    End Using
            End Select
            Return blnIsTimeToRun
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the current date and time, for database writes.
    ''' </summary>
    ''' <remarks>To enable data mocking in classes.</remarks>
    Public Property DBWatchDate() As Date
        Get
            ' Holds Date.MinValue unless assigned, and only the two-argument constructor assigns
            ' it. Callers of the other constructors must set it before IsTimeToRun or
            ' SetDBLastExecutionDate, or those use 1 January 0001.
            Return _DBWatchDate
        End Get
        Set(ByVal Value As Date)
            _DBWatchDate = Value
        End Set
    End Property

    ''' <summary> 
    ''' Gets or sets the days of the week the schedule should be run.
    ''' May contain the numbers 1 - 7 for Monday through Sunday in
    ''' a commma separated list.<br />
    ''' This value is only used if the Schedule Group frequency is Daily.
    ''' </summary>
    ''' Sunday returns 0 with VB.Net but needs to be 7  
    ''' in our system.
    Public Property DaysToRun() As String
        Get
            Return _DaysToRun
        End Get
        Set(ByVal Value As String)
            _DaysToRun = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether or not the output is combined into one 
    ''' file or separated into different files.
    ''' </summary>
    Public Property MergeOutput() As Boolean
        Get
            Return _MergeOutput
        End Get
        Set(ByVal Value As Boolean)
            _MergeOutput = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates an Schedule Group.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Creates a Schedule Group object.
    ''' </summary>
    ''' <param name="GroupID">The Schedule Group ID, if retrieved</param>
    Public Sub New(ByVal GroupID As Integer)
        GetFromDB(GroupID)
    End Sub

    ''' <summary>
    ''' Creates an Schedule Group object.
    ''' </summary>
    ''' <param name="GroupID">The Schedule Group ID, if retrieved</param>
    ''' <param name="DBWatchDate">The current date and time, for database writes.</param>
    ''' <remarks>To enable data mocking in classes.</remarks>
    Public Sub New(ByVal GroupID As Integer, ByVal DBWatchDate As DateTime)
        Me.DBWatchDate = DBWatchDate
        GetFromDB(GroupID)
    End Sub
#Region " Time To Run Functions "
    Private Function IsTimeToRunYearly() As Boolean
        Dim isTimeToRun As Boolean = False
        ' Month and day come from StartDate, so a start date of 29 February matches only in leap
        ' years.
        If DBWatchDate.Month = StartDate.Month Then
            If DBWatchDate.Day = StartDate.Day Then
                If IsCorrectTime() Then
                    isTimeToRun = True
                End If
            End If
        End If
        Return isTimeToRun
    End Function

    Private Function IsTimeToRunMonthly() As Boolean
        Dim isTimeToRun As Boolean = False
        Dim intTargetMonthDays As Integer
        Select Case MonthlyTypeID
            Case MonthlyType.SpecificDay
                ' Compared with the day of the month only. For example, 15 makes the group due on
                ' the 15th of each month at the start time.
                If DBWatchDate.Day = MonthlyDay Then
                    If IsCorrectTime() Then
                        isTimeToRun = True
                    End If
                End If
            Case MonthlyType.Variable
                Select Case VariableIntervalID
                    Case VariableInterval.First
                        Select Case VariableTargetID
                            Case VariableTarget.Day                  'First day of Month
                                If DBWatchDate.Day = 1 Then
                                    'First day of the month, so see if it is time to run.
                                    If IsCorrectTime() Then
                                        isTimeToRun = True
                                    End If
                                End If                               'End if first of month
                            Case Else
                                ' VariableTargetID 0 to 6 is passed on as a DayOfWeek, which works
                                ' only because the enum values match the .NET numbering.
                                isTimeToRun = IsFirstDayOfWeek(VariableTargetID)
                        End Select
                    Case VariableInterval.Last
                        Select Case VariableTargetID
                            Case VariableTarget.Day                  'Last day of Month
                                'Find out how many days there are in this month
                                intTargetMonthDays = DateTime.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month)
                                If intTargetMonthDays = DBWatchDate.Day Then
                                    'Last day of the month, so see if it is time to run.
                                    If IsCorrectTime() Then
                                        isTimeToRun = True
                                    End If
                                End If                               'End if last of month
                            Case Else
                                isTimeToRun = IsLastDayOfWeek(VariableTargetID)
                        End Select
                End Select
        End Select

        Return isTimeToRun

    End Function
    Private Function IsTimeToRunQuarterly() As Boolean
        Dim intMonth As Integer
        Dim isTimeToRun As Boolean = False

        intMonth = DBWatchDate.Month
        ' First is due in January, April, July and October, Last in March, June, September and December.
        ' MonthlyTypeID is not consulted here, only the interval and target.
        Select Case intMonth
            Case 1, 4, 7, 10
                Select Case VariableIntervalID
                    Case VariableInterval.First
                        Select Case VariableTargetID
                            Case VariableTarget.Day                  'First day of Month
                                If DBWatchDate.Day = 1 Then
                                    If IsCorrectTime() Then
                                        isTimeToRun = True
                                    End If
                                End If                               'End if first of month


                            Case Else
                                isTimeToRun = IsFirstDayOfWeek(VariableTargetID)
                        End Select
                End Select
            Case 3, 6, 9, 12
                Select Case VariableIntervalID
                    Case VariableInterval.Last
                        Select Case VariableTargetID
                            Case VariableTarget.Day                  'Last day of Month
                                If DateTime.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month) = DBWatchDate.Day Then
                                    If IsCorrectTime() Then
                                        isTimeToRun = True
                                    End If
                                End If                               'End if last of month
                            Case Else
                                isTimeToRun = IsLastDayOfWeek(VariableTargetID)
                        End Select
                End Select
        End Select

        Return isTimeToRun

    End Function
    Private Function IsFirstDayOfWeek(ByVal TargetDayOfWeek As DayOfWeek) As Boolean
        '**************************************************************
        ' This function determines if today is the first <Day Of Week>
        ' of the month.  For example "Fridays at 4:30PM"
        '**************************************************************
        Dim intDayCount As Integer  'Counts the day we are checking for the hit
        Dim intTargetMonthDays As Integer
        Dim dtmTargetFirstDayOfWeek As Date
        Dim isTimeToRun As Boolean = False
        Dim intCountFirstDayOfWeek As Integer = 0
        ' The string is in month/day/year order, so Date.Parse reads it correctly only under a
        ' culture that uses that order. Example: if the 1st is a Wednesday and the target is
        ' Friday, the loop stops at day 3. Every month has at least 28 days, so a target of 0 to 6
        ' is always found within the first seven days.
        dtmTargetFirstDayOfWeek = Date.Parse(String.Format("{0}/1/{1}", DBWatchDate.Month, DBWatchDate.Year))

        'Find out how many days there are in this month
        intTargetMonthDays = DateTime.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month)
        For intDayCount = 1 To intTargetMonthDays
            If dtmTargetFirstDayOfWeek.DayOfWeek = TargetDayOfWeek Then
                intCountFirstDayOfWeek = intDayCount
                Exit For
            End If
            dtmTargetFirstDayOfWeek = dtmTargetFirstDayOfWeek.AddDays(1)
        Next

        If DBWatchDate.Day = intCountFirstDayOfWeek Then
            If IsCorrectTime() Then
                isTimeToRun = True
            End If
        End If

        Return isTimeToRun
    End Function
    Private Function IsLastDayOfWeek(ByVal TargetDayOfWeek As DayOfWeek) As Boolean
        '**************************************************************
        ' This function determines if today is the last <Day Of Week>
        ' of the month.  For example "Last Fridays at 4:30PM"
        '**************************************************************
        Dim intDayCount As Integer  'Counts the day we are checking for the last hit
        Dim intTargetMonthLastDate As Integer
        Dim dtmLastDateOfWeek As Date
        Dim intCountLastDateOfWeek As Integer
        Dim blnRetVal As Boolean = False

        'Find out how many days there are in this month
        intTargetMonthLastDate = DateTime.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month)

        ' Same month/day/year order as in IsFirstDayOfWeek, with the same culture requirement.
        ' Example: in a 30-day month whose 30th is a Tuesday, a Friday target walks back through
        ' 30, 29, 28 and 27 and stops at 26.
        dtmLastDateOfWeek = Date.Parse(String.Format("{0}/{1}/{2}", DBWatchDate.Month, intTargetMonthLastDate, DBWatchDate.Year))
        intCountLastDateOfWeek = 0

        For intDayCount = intTargetMonthLastDate To 1 Step -1
            If dtmLastDateOfWeek.DayOfWeek = TargetDayOfWeek Then
                intCountLastDateOfWeek = intDayCount
                Exit For
            End If
            dtmLastDateOfWeek = dtmLastDateOfWeek.AddDays(-1)
        Next


        If DBWatchDate.Day = intCountLastDateOfWeek Then
            If IsCorrectTime() Then
                blnRetVal = True
            End If
        End If
        Return blnRetVal
    End Function
    Private Function IsCorrectTime() As Boolean
        Dim CurrentMeridian As String = ""
        Dim intHour As Integer = 0
        'Check If It Is The Correct Time
        'Change the time to 12 hour.
        If DBWatchDate.Hour > 12 Then
            intHour = DBWatchDate.Hour - 12
            CurrentMeridian = "PM"
        ElseIf DBWatchDate.Hour = 12 Then
            intHour = DBWatchDate.Hour
            CurrentMeridian = "PM"
        ElseIf DBWatchDate.Hour = 0 Then
            intHour = 12
            CurrentMeridian = "AM"
        Else
            intHour = DBWatchDate.Hour
            CurrentMeridian = "AM"
        End If

        'Determine if the Hour is OK.
        If intHour = StartTimeHour Then
            ' Minutes must match exactly and seconds are ignored. The check therefore has to
            ' happen during that very minute, and a run is missed if no check falls inside it.
            If DBWatchDate.Minute = StartTimeMinute Then
                If CurrentMeridian = StartTimeAmPm Then
                    Return True
                End If
            End If
        End If

        '===============
        Return False
    End Function
#End Region

    ''' <summary>
    ''' IsTimeToRun switches on _Frequency, not _FrequencyID, so this must run whenever the ID
    ''' changes; the FrequencyID setter does that.
    ''' </summary>
    Private Sub SetFrequency()
        Select Case _FrequencyID
            Case 1
                _Frequency = Frequency.Daily
            Case 2
                _Frequency = Frequency.Hourly
            Case 3
                _Frequency = Frequency.OneTime
            Case 4
                _Frequency = Frequency.Weekly
            Case 5
                _Frequency = Frequency.Monthly
            Case 6
                _Frequency = Frequency.Quarterly
            Case 7
                _Frequency = Frequency.Yearly
            Case Else
                _Frequency = Frequency.Inactive
        End Select
    End Sub

    ''' <summary>
    ''' Only ever sets the flag to True. Nothing for a Date is Date.MinValue, so this tests for an
    ''' unset date.
    ''' </summary>
    Private Sub SetIsFirstRun()
        If _LastExecutionDate = Nothing Then
            _IsFirstRun = True
        End If
    End Sub

#Region " DB Functions "
    ''' <summary>
    ''' Populates the object with the data in the database.
    ''' </summary>
    ''' <param name="GroupID">The ID of the schedule group to populate.</param>
    ''' <remarks>If no schedule group with a matching ID is found, the function
    ''' exits, and any properties will be set to their default values.</remarks>
    Public Sub GetFromDB(ByVal GroupID As Integer)
        ' Set before the query. If no row matches, the object still carries the requested ID while
        ' ExistsInDb stays False.
        Me.GroupID = GroupID

        Dim dtrScheduleGroup As OleDbDataReader
        Dim strSQL As String

        strSQL = "SELECT ScheduleGroups.* FROM ScheduleGroups WHERE GroupID = " & GroupID
        dtrScheduleGroup = SQLHelper.GetDataReader(strSQL)

        While dtrScheduleGroup.Read
            Me.GroupID = CType(dtrScheduleGroup("GroupID"), Integer)


            If Not IsDBNull(dtrScheduleGroup("GroupDescription")) Then
                GroupDescription = dtrScheduleGroup("GroupDescription").ToString
            End If
            If Not IsDBNull(dtrScheduleGroup("RoleID")) Then
                RoleID = dtrScheduleGroup("RoleID")
            Else
                RoleID = 0
            End If

            ' UseEachUserInRole, IsEmailReport and IsOutputMerged are read without a null test.
            ' These columns must not be null, since CType throws InvalidCastException on DBNull.
            UseEachUserInRole = CType(dtrScheduleGroup("UseEachUserInRole"), Boolean)

            If Not IsDBNull(dtrScheduleGroup("FrequencyID")) Then
                FrequencyID = CType(dtrScheduleGroup("FrequencyID"), Integer)
                SetFrequency()
            End If

            If Not IsDBNull(dtrScheduleGroup("StartDate")) Then
                StartDate = CType(dtrScheduleGroup("StartDate"), Date)
            End If

            If Not IsDBNull(dtrScheduleGroup("EndDate")) Then
                EndDate = CType(dtrScheduleGroup("EndDate"), Date)
            End If

            ' Null time columns fall back to 12:00 AM, the same values as the field defaults.
            If Not IsDBNull(dtrScheduleGroup("StartTimeHour")) Then
                StartTimeHour = CType(dtrScheduleGroup("StartTimeHour"), Integer)
            Else
                StartTimeHour = 12
            End If

            If Not IsDBNull(dtrScheduleGroup("StartTimeMinute")) Then
                StartTimeMinute = CType(dtrScheduleGroup("StartTimeMinute"), Integer)
            Else
                StartTimeMinute = 0
            End If

            If Not IsDBNull(dtrScheduleGroup("StartTimeAmPm")) Then
                StartTimeAmPm = dtrScheduleGroup("StartTimeAmPm").ToString
            Else
                StartTimeAmPm = "AM"
            End If

            If Not IsDBNull(dtrScheduleGroup("MonthlyType")) Then
                MonthlyTypeID = dtrScheduleGroup("MonthlyType")
            End If
            If Not IsDBNull(dtrScheduleGroup("MonthlyDay")) Then
                MonthlyDay = dtrScheduleGroup("MonthlyDay")
            End If
            If Not IsDBNull(dtrScheduleGroup("VariableInterval")) Then
                VariableIntervalID = dtrScheduleGroup("VariableInterval")
            End If
            If Not IsDBNull(dtrScheduleGroup("VariableTarget")) Then
                VariableTargetID = dtrScheduleGroup("VariableTarget")
            End If

            If Not IsDBNull(dtrScheduleGroup("LastExecutionDate")) Then
                LastExecutionDate = dtrScheduleGroup("LastExecutionDate")
            End If
            ' This call runs even when the column is null and the setter above was skipped. That
            ' way a group with no recorded execution ends up flagged as a first run.
            SetIsFirstRun()
            IsEmailReport = CType(dtrScheduleGroup("IsEmailReport"), Boolean)

            If Not IsDBNull(dtrScheduleGroup("SendMailTo")) Then
                SendMailTo = dtrScheduleGroup("SendMailTo").ToString
            End If

            If Not IsDBNull(dtrScheduleGroup("MailFrom")) Then
                MailFrom = dtrScheduleGroup("MailFrom").ToString
            End If

            If Not IsDBNull(dtrScheduleGroup("MailSubject")) Then
                MailSubject = dtrScheduleGroup("MailSubject").ToString
            End If

            If Not IsDBNull(dtrScheduleGroup("MailBody")) Then
                MailBody = dtrScheduleGroup("MailBody").ToString
            End If

            If Not IsDBNull(dtrScheduleGroup("DaysToRun")) Then
                DaysToRun = dtrScheduleGroup("DaysToRun").ToString
            End If

            MergeOutput = CType(dtrScheduleGroup("IsOutputMerged"), Boolean)
            _ExistsInDb = True
        End While
        dtrScheduleGroup.Close()
    End Sub

    ''' <summary>
    ''' Updates the Schedule Group in the database.
    ''' </summary>
    Public Sub UpdateDb()
        Dim sbSQL As New System.Text.StringBuilder
        Dim DBData As New DBColumnData

        sbSQL.Append("UPDATE ScheduleGroups SET ")

        sbSQL.Append("GroupDescription = ")
        sbSQL.Append(DBData.FormatForSQL(GroupDescription))
        sbSQL.Append(", RoleID = ")
        If RoleID = 0 Then
            sbSQL.Append("Null")
            ' Without a role, the per-user option is forced off, and the property itself is
            ' changed, not just the SQL. This must stay ahead of the UseEachUserInRole append near
            ' the end, or the old value would be written.
            UseEachUserInRole = False
        Else
            sbSQL.Append(RoleID)
        End If
        sbSQL.Append(", FrequencyID = ")
        sbSQL.Append(FrequencyID)
        sbSQL.Append(", StartDate = ")
        DBData.DBDataType = DBColumnData.DataType.DBString
        ' Nothing for a Date is Date.MinValue, which marks an unset date here. It is written as
        ' Null rather than as a real date.
        If StartDate <> Nothing Then
            sbSQL.Append(DBColumnData.FormatDate(StartDate))
        Else
            sbSQL.Append("Null")
        End If

        sbSQL.Append(", EndDate = ")
        If EndDate <> Nothing Then
            sbSQL.Append(DBColumnData.FormatDate(EndDate))
        Else
            sbSQL.Append("Null")
        End If

        sbSQL.Append(", StartTimeHour = ")
        sbSQL.Append(StartTimeHour.ToString)
        sbSQL.Append(", StartTimeMinute = ")
        sbSQL.Append(StartTimeMinute.ToString)
        sbSQL.Append(", StartTimeAmPm = ")
        sbSQL.Append(DBData.FormatForSQL(StartTimeAmPm))
        sbSQL.Append(", MonthlyType = ")
        sbSQL.Append(MonthlyTypeID)
        sbSQL.Append(", MonthlyDay = ")
        sbSQL.Append(MonthlyDay)
        sbSQL.Append(", VariableInterval = ")
        sbSQL.Append(VariableIntervalID)
        sbSQL.Append(", VariableTarget = ")
        sbSQL.Append(VariableTargetID)

        ' LastExecutionDate is written here only to clear it. When it holds a date, the column is
        ' left as it is, so the stored value changes only through SetDBLastExecutionDate.
        If LastExecutionDate = Nothing Then
            sbSQL.Append(", LastExecutionDate = ")
            sbSQL.Append("Null")
        End If

        sbSQL.Append(", IsEmailReport = ")
        sbSQL.Append(DBColumnData.FormatBoolean(IsEmailReport))
        sbSQL.Append(", SendMailTo = ")
        sbSQL.Append(DBData.FormatForSQL(SendMailTo))
        sbSQL.Append(", MailFrom = ")
        sbSQL.Append(DBData.FormatForSQL(MailFrom))
        sbSQL.Append(", MailSubject = ")
        sbSQL.Append(DBData.FormatForSQL(MailSubject))
        sbSQL.Append(", MailBody = ")
        sbSQL.Append(DBData.FormatForSQL(MailBody))
        sbSQL.Append(", DaysToRun = ")
        sbSQL.Append(DBData.FormatForSQL(DaysToRun))
        sbSQL.Append(", IsOutputMerged = ")
        sbSQL.Append(DBColumnData.FormatBoolean(MergeOutput))
        sbSQL.Append(", UseEachUserInRole = ")
        sbSQL.Append(DBColumnData.FormatBoolean(UseEachUserInRole))

        sbSQL.Append(" WHERE GroupID = ")
        sbSQL.Append(GroupID)

        SQLHelper.ExecuteSQLCommand(sbSQL.ToString)
    End Sub

    ''' <summary>
    ''' Creates the Schedule Group in the database.
    ''' </summary>
    ''' <returns>The ID of the Schedule Group just inserted</returns>
    Public Function InsertIntoDb() As Integer
        Dim sbSQL As New System.Text.StringBuilder
        Dim DBData As New DBColumnData

        sbSQL.Append("INSERT INTO ScheduleGroups (GroupDescription, RoleID, FrequencyID, ")
        sbSQL.Append("StartDate, EndDate, StartTimeHour, StartTimeMinute, StartTimeAmPm, ")
        sbSQL.Append("MonthlyType, MonthlyDay, VariableInterval, VariableTarget, ")
        sbSQL.Append("IsEmailReport, SendMailTo, MailFrom, MailSubject, MailBody, ")
        sbSQL.Append("DaysToRun, IsOutputMerged, UseEachUserInRole) VALUES (")
        sbSQL.Append(DBData.FormatForSQL(GroupDescription))
        sbSQL.Append(", ")
        ' A RoleID of zero or less is stored as Null. LastExecutionDate is not in the column list,
        ' so a new row gets whatever the table provides for that column.
        If RoleID > 0 Then
            sbSQL.Append(RoleID)
            sbSQL.Append(", ")
        Else
            sbSQL.Append("Null")
            sbSQL.Append(", ")
        End If

        sbSQL.Append(FrequencyID)
        sbSQL.Append(", ")
        DBData.DBDataType = DBColumnData.DataType.DBString
        If StartDate <> Nothing Then
            sbSQL.Append(DBColumnData.FormatDate(StartDate))
        Else
            sbSQL.Append("Null")
        End If

        sbSQL.Append(", ")
        If EndDate <> Nothing Then
            sbSQL.Append(DBColumnData.FormatDate(EndDate))
        Else
            sbSQL.Append("Null")
        End If

        sbSQL.Append(", ")
        sbSQL.Append(StartTimeHour)
        sbSQL.Append(", ")
        sbSQL.Append(StartTimeMinute)
        sbSQL.Append(", ")
        sbSQL.Append(DBData.FormatForSQL(StartTimeAmPm))
        sbSQL.Append(", ")
        sbSQL.Append(MonthlyTypeID)
        sbSQL.Append(", ")
        sbSQL.Append(MonthlyDay)
        sbSQL.Append(", ")
        sbSQL.Append(VariableIntervalID)
        sbSQL.Append(", ")
        sbSQL.Append(VariableTargetID)
        sbSQL.Append(", ")
        sbSQL.Append(DBColumnData.FormatBoolean(IsEmailReport))

        sbSQL.Append(", ")
        sbSQL.Append(DBData.FormatForSQL(SendMailTo))
        sbSQL.Append(", ")
        sbSQL.Append(DBData.FormatForSQL(MailFrom))
        sbSQL.Append(", ")
        sbSQL.Append(DBData.FormatForSQL(MailSubject))
        sbSQL.Append(", ")
        sbSQL.Append(DBData.FormatForSQL(MailBody))
        sbSQL.Append(", ")
        sbSQL.Append(DBData.FormatForSQL(DaysToRun))
        sbSQL.Append(", ")
        sbSQL.Append(DBColumnData.FormatBoolean(MergeOutput))
        sbSQL.Append(", ")
        sbSQL.Append(DBColumnData.FormatBoolean(UseEachUserInRole))

        sbSQL.Append(")")

        ' The object takes the ID returned for the new row, so later UpdateDb or DeleteFromDb
        ' calls target that row.
        GroupID = SQLHelper.ExecuteInsert(sbSQL.ToString)

        Return GroupID
    End Function

    ''' <summary>
    ''' Deletes the Schedule Group in the database.
    ''' </summary>
    Public Sub DeleteFromDb()
        Dim strSQL As String
        strSQL = "DELETE FROM ScheduleGroups " & _
          "WHERE GroupID = " & GroupID

        SQLHelper.ExecuteSQLCommand(strSQL)
    End Sub

    ''' <summary>
    ''' Deletes the Schedule Group in the database.
    ''' </summary>
    ''' <param name="GroupID">The ID of the Schedule Group to delete.</param>
    ''' <remarks>Note that you must use the New() function to instantiate
    ''' this object prior to calling this function.</remarks>
    Public Sub DeleteFromDb(ByVal GroupID As Integer)
        ' Overwrites the object's GroupID, so afterwards the object refers to the deleted group.
        Me.GroupID = GroupID
        DeleteFromDb()
    End Sub

    ''' <summary>
    ''' Sets the LastExecutionDate field in the db to the new value.
    ''' </summary>
    Public Sub SetDBLastExecutionDate(ByVal GroupID As Integer)
        ' Writes DBWatchDate rather than the system clock, and uses the GroupID argument rather
        ' than the object's own. The in-memory LastExecutionDate is left unchanged.
        Dim strSQL As String
        strSQL = "UPDATE ScheduleGroups SET " & _
          "LastExecutionDate = " & DBColumnData.FormatDate(DBWatchDate) & _
          " WHERE GroupID = " & GroupID

        SQLHelper.ExecuteSQLCommand(strSQL)
    End Sub

#End Region

End Class
