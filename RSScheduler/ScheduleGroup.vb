''' <summary>
''' Holds a schedule group's timing, mail and role settings and answers, through IsTimeToRun,
''' whether the group is due at the instant stored in DBWatchDate. The FrequencyID setter maps the
''' number onto the private _Frequency that IsTimeToRun switches on, so a group whose FrequencyID
''' was never assigned behaves as Inactive. DBWatchDate must be set before IsTimeToRun is read, and
''' each frequency compares parts of it against the start settings, most of them through
''' IsCorrectTime. Monthly and quarterly rules add first or last weekday lookups, and
''' SetDBLastExecutionDate records DBWatchDate as the group's last run.
''' </summary>
Public Class ScheduleGroup

#Region " Declarations "

    Private _GroupDescription As String = ""
    Private _FrequencyID As Integer
    ''' <summary>
    ''' Written only by SetFrequency, so it always holds a defined Frequency value; it starts at 0,
    ''' which is Inactive.
    ''' </summary>
    Private _Frequency As Integer
    Private _StartDate As Date = Date.MinValue
    Private _EndDate As Date = Date.MinValue
    ''' <summary>
    ''' With the zero minute default, an unset start time means 12:00 AM, which IsCorrectTime
    ''' matches at hour 0.
    ''' </summary>
    Private _StartTimeHour As Integer = 12
    Private _StartTimeAmPm As String = "AM"
    Private _LastExecutionDate As Date = Date.MinValue
    Private _SendMailTo As String = ""
    Private _MailFrom As String = ""
    Private _MailSubject As String = ""
    Private _MailBody As String = ""
    Private _DaysToRun As String = ""
    ''' <summary>
    ''' Only ever set to True, by SetIsFirstRun when LastExecutionDate is Date.MinValue; nothing
    ''' here sets it back to False.
    ''' </summary>
    Private _IsFirstRun As Boolean
    Private _ExistsInDb As Boolean
    Private _IsTimeToRun As Boolean
    Private _GroupID As Integer
    Private _RoleID As Integer
    Private _UseEachUserInRole As Boolean
    Private _StartTimeMinute As Integer
    Private _IsEmailReport As Boolean
    ' New code 17.02.2009
    Private _MonthlyTypeID As MonthlyType
    ''' <summary>
    ''' Day of the month compared with DBWatchDate.Day when MonthlyTypeID is SpecificDay.
    ''' </summary>
    Private _MonthlyDay As Integer
    Private _VariableIntervalID As VariableInterval
    Private _VariableTargetID As VariableTarget
    ' New code 03.12.2010
    Private _DBWatchDate As DateTime

    Private _MergeOutput As Boolean

#End Region

#Region " Enumerations "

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
    ''' Sunday to Saturday use 0 to 6, the same numbers as System.DayOfWeek, so these values are
    ''' passed straight to IsFirstDayOfWeek and IsLastDayOfWeek. Day (7) means the first or last
    ''' calendar day of the month rather than a weekday.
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

#Region " Properties "

    Public Property GroupID() As Integer
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Integer)
            _GroupID = Value
        End Set
    End Property

    Public Property GroupDescription() As String
        Get
            Return _GroupDescription
        End Get
        Set(ByVal Value As String)
            _GroupDescription = Value
        End Set
    End Property

    Public Property RoleID() As Integer
        Get
            Return _RoleID
        End Get
        Set(ByVal Value As Integer)
            _RoleID = Value
        End Set
    End Property

    Public Property UseEachUserInRole() As Boolean
        Get
            Return _UseEachUserInRole
        End Get
        Set(ByVal Value As Boolean)
            _UseEachUserInRole = Value
        End Set
    End Property

    Public Property FrequencyID() As Integer
        Get
            Return _FrequencyID
        End Get
        Set(ByVal Value As Integer)
            _FrequencyID = Value
            ' Keeps _Frequency in step with the ID, since IsTimeToRun reads only _Frequency.
            SetFrequency()
        End Set
    End Property

    Public ReadOnly Property GroupFrequency() As String
        Get
            ' Reads the raw ID, so an out-of-range value shows Unknown even though SetFrequency
            ' treats it as Inactive.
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

    Public Property StartDate() As Date
        Get
            Return _StartDate
        End Get
        Set(ByVal Value As Date)
            _StartDate = Value
        End Set
    End Property

    Public Property EndDate() As Date
        Get
            Return _EndDate
        End Get
        Set(ByVal Value As Date)
            _EndDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Minutes are zero-padded: hour 9, minute 5, PM gives "9:05 PM".
    ''' </summary>
    Public ReadOnly Property StartTime() As String
        Get
            Dim s As String = ""

            If StartTimeMinute = 0 Then
                s = String.Format("{0}:00 {1}", _StartTimeHour, _StartTimeAmPm)
            Else
                s = String.Format("{0}:{1:00} {2}", _StartTimeHour, StartTimeMinute, _StartTimeAmPm)
            End If

            Return s
        End Get
    End Property

    Public Property StartTimeHour() As Integer
        Get
            Return _StartTimeHour
        End Get
        Set(ByVal Value As Integer)
            _StartTimeHour = Value
        End Set
    End Property

    Public Property StartTimeMinute() As Integer
        Get
            Return _StartTimeMinute
        End Get
        Set(ByVal Value As Integer)
            _StartTimeMinute = Value
        End Set
    End Property

    Public Property StartTimeAmPm() As String
        Get
            Return _StartTimeAmPm
        End Get
        Set(ByVal Value As String)
            _StartTimeAmPm = Value
        End Set
    End Property

    Public Property LastExecutionDate() As Date
        Get
            Return _LastExecutionDate
        End Get
        Set(ByVal Value As Date)
            _LastExecutionDate = Value
            ' Date.MinValue marks a group that has never run, which turns on _IsFirstRun for
            ' OneTime groups.
            SetIsFirstRun()
        End Set
    End Property

    Public Property IsEmailReport() As Boolean
        Get
            Return _IsEmailReport
        End Get
        Set(ByVal Value As Boolean)
            _IsEmailReport = Value
        End Set
    End Property

    Public Property SendMailTo() As String
        Get
            Return _SendMailTo
        End Get
        Set(ByVal Value As String)
            _SendMailTo = Value
        End Set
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

    Public Property MonthlyTypeID() As MonthlyType
        Get
            Return _MonthlyTypeID
        End Get
        Set(ByVal Value As MonthlyType)
            _MonthlyTypeID = Value
        End Set
    End Property

    Public Property MonthlyDay() As Integer
        Get
            Return _MonthlyDay
        End Get
        Set(ByVal Value As Integer)
            _MonthlyDay = Value
        End Set
    End Property

    Public Property VariableIntervalID() As VariableInterval
        Get
            Return _VariableIntervalID
        End Get
        Set(ByVal Value As VariableInterval)
            _VariableIntervalID = Value
        End Set
    End Property

    Public Property VariableTargetID() As VariableTarget
        Get
            Return _VariableTargetID
        End Get
        Set(ByVal Value As VariableTarget)
            _VariableTargetID = Value
        End Set
    End Property

#End Region

#Region " Public Properties "

    Public ReadOnly Property ExistsInDb() As Boolean
        Get
            Return _ExistsInDb
        End Get
    End Property

    ''' <summary>
    ''' Builds a relative link to the edit page carrying this group's id, e.g.
    ''' EditSchedule.aspx?GroupID=5.
    ''' </summary>
    Public ReadOnly Property EditScheduleGroupHref() As String
        Get
            Return "EditSchedule.aspx?GroupID=" & GroupID.ToString
        End Get
    End Property

    Public ReadOnly Property IsTimeToRun() As Boolean
        Get

            Dim _targetDay As Date

            ' Compared with the real clock, not DBWatchDate. Since EndDate defaults to
            ' Date.MinValue, a group must have an end date set or it is never due.
            If EndDate < Now() Then
                Return False
            End If

            ' Round-tripping through the short date string drops the time, so only calendar days
            ' are compared. A start date later on the same day as the watch date still passes.
            Dim _watchDay As Date = DateTime.Parse(DBWatchDate.ToShortDateString)
            _targetDay = DateTime.Parse(_StartDate.ToShortDateString)

            If _watchDay < _targetDay Then
                Return False
            End If

            ' A branch that does not return True falls out of the Select, and the property then
            ' returns the Boolean default, False.
            Select Case _Frequency
                Case Frequency.Daily
                    Dim correctDayToRun As Boolean = False

                    ' DaysToRun is a comma-separated list of day numbers with Monday as 1 and
                    ' Sunday as 7. An empty list means a Daily group never runs, and an entry that
                    ' is not a number makes the conversion throw.
                    If Not DaysToRun.Length = 0 Then
                        Dim dayList() As String = Split(DaysToRun, ",")

                        ' Get the day of the week from the current date
                        Dim day As Integer = CType(DBWatchDate.DayOfWeek, Integer)

                        For loopCtr As Integer = 0 To dayList.Length - 1
                            ' Sunday is stored as 7 in the day list
                            If day = 0 Then
                                If CType(dayList(loopCtr), Integer) = 7 Then
                                    correctDayToRun = True
                                    Exit For
                                End If
                            Else
                                If CType(dayList(loopCtr), Integer) = day Then
                                    correctDayToRun = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' Both the weekday and IsCorrectTime must agree; a matching day at any other
                    ' minute falls through to False.
                    If correctDayToRun AndAlso IsCorrectTime() Then
                        Return True
                    End If


                Case Frequency.Hourly

                    ' Only the minute is compared, so with StartTimeMinute 15 the group is due at
                    ' 1:15, 2:15 and so on, every hour of the day.
                    If (DBWatchDate.Minute = StartTimeMinute) Then
                        Return True
                    End If


                Case Frequency.Weekly
                    ' The weekday comes from StartDate, so a group starting on a Tuesday is due on
                    ' Tuesdays at the start time.
                    If ((DBWatchDate.DayOfWeek = _targetDay.DayOfWeek) AndAlso IsCorrectTime()) Then
                        Return True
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

                    ' Refreshes _IsFirstRun from LastExecutionDate before the check, so a OneTime
                    ' group is due at a matching time only while that flag is True.
                    SetIsFirstRun()
                    If (_IsFirstRun AndAlso IsCorrectTime()) Then
                        Return True
                    End If

                Case Frequency.Inactive
                    Return False

                Case Else
                    Dim log As New RSLog
                    log.WriteComment("ScheduleGroup.IsTimeToRun: Unsupported Frequency in scheduled group")
                    log.Close()

            End Select

        End Get
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Maps FrequencyID onto _Frequency; any number outside the enum, such as 9, becomes Inactive.
    ''' </summary>
    Private Sub SetFrequency()

        Select Case FrequencyID
            Case ScheduleGroup.Frequency.Daily
                _Frequency = ScheduleGroup.Frequency.Daily
            Case ScheduleGroup.Frequency.Hourly
                _Frequency = ScheduleGroup.Frequency.Hourly
            Case ScheduleGroup.Frequency.OneTime
                _Frequency = ScheduleGroup.Frequency.OneTime
            Case ScheduleGroup.Frequency.Weekly
                _Frequency = ScheduleGroup.Frequency.Weekly
            Case ScheduleGroup.Frequency.Monthly
                _Frequency = ScheduleGroup.Frequency.Monthly
            Case ScheduleGroup.Frequency.Quarterly
                _Frequency = ScheduleGroup.Frequency.Quarterly
            Case ScheduleGroup.Frequency.Yearly
                _Frequency = ScheduleGroup.Frequency.Yearly
            Case Else
                _Frequency = ScheduleGroup.Frequency.Inactive
        End Select

    End Sub

    Private Sub SetIsFirstRun()

        '   If the LastExecutionDate is Nothing then it's the first run

        If _LastExecutionDate = Date.MinValue Then
            _IsFirstRun = True
        End If

    End Sub

    ''' <summary>
    ''' Converts the 24-hour DBWatchDate to 12-hour form before comparing. Example: 14:30 becomes 2
    ''' PM, matching StartTimeHour 2, minute 30, "PM". Hour 12 counts as PM, and hours 0 to 11 as AM
    ''' with hour 0 shown as 12, so midnight matches StartTimeHour 12 with "AM".
    ''' </summary>
    Private Function IsCorrectTime() As Boolean

        Dim curAmPm As String = ""
        Dim curHour As Integer = 0

        '   Make sure it's on the correct hour
        If DBWatchDate.Hour > 12 Then
            curHour = DBWatchDate.Hour - 12
            curAmPm = "PM"
        ElseIf DBWatchDate.Hour = 12 Then
            curHour = DBWatchDate.Hour
            curAmPm = "PM"
        ElseIf DBWatchDate.Hour = 0 Then
            curHour = 12
            curAmPm = "AM"
        Else
            curHour = DBWatchDate.Hour
            curAmPm = "AM"
        End If

        If curHour = StartTimeHour Then

            '   Make sure it's on the correct Minute and AM/PM
            If DBWatchDate.Minute = StartTimeMinute AndAlso curAmPm = StartTimeAmPm Then
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Due when DBWatchDate falls on StartDate's month and day at the start time, whatever the
    ''' year.
    ''' </summary>
    Private Function IsTimeToRunYearly() As Boolean

        IsTimeToRunYearly = False

        '   Make sure current month (Jan, Feb, etc) matches the month the schedule was first created

        If DBWatchDate.Month = _StartDate.Month Then
            '   Make sure it's on the correct day (1 to 31)
            If DBWatchDate.Day = _StartDate.Day Then
                If IsCorrectTime() Then
                    IsTimeToRunYearly = True
                End If
            End If
        End If

    End Function

#End Region

    ''' <summary>
    ''' SpecificDay compares with MonthlyDay, so a MonthlyDay of 31 never matches in a 30-day month.
    ''' Variable picks the first or last day of the month, or the first or last given weekday of it.
    ''' </summary>
    Private Function IsTimeToRunMonthly() As Boolean

        Dim result As Boolean = False

        Select Case MonthlyTypeID
            Case MonthlyType.SpecificDay
                If DBWatchDate.Day = MonthlyDay AndAlso IsCorrectTime() Then
                    result = True
                End If
            Case MonthlyType.Variable
                Select Case VariableIntervalID
                    Case VariableInterval.First
                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                If DBWatchDate.Day = 1 AndAlso IsCorrectTime() Then
                                    result = True
                                End If
                            Case Else
                                ' VariableTargetID is converted to DayOfWeek here, relying on the
                                ' shared 0 to 6 numbering.
                                result = IsFirstDayOfWeek(VariableTargetID)
                        End Select
                    Case VariableInterval.Last
                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                ' The last day is the one equal to the month's length, for example
                                ' day 28 in a 28-day month.
                                If Date.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month) = DBWatchDate.Day AndAlso IsCorrectTime() Then
                                    result = True
                                End If
                            Case Else
                                result = IsLastDayOfWeek(VariableTargetID)
                        End Select
                End Select
        End Select

        Return result

    End Function

    ''' <summary>
    ''' Due only in January, April, July and October; with VariableInterval.Last no branch matches
    ''' and the result stays False.
    ''' </summary>
    Private Function IsTimeToRunQuarterly() As Boolean

        IsTimeToRunQuarterly = False

        '   Only run on the first day of Jan, Apr, Jul, Oct
        Select Case DBWatchDate.Month
            Case 1, 4, 7, 10
                Select Case VariableIntervalID
                    Case VariableInterval.First
                        Select Case VariableTargetID
                            Case VariableTarget.Day
                                ' Day means the 1st of the quarter's month; other targets use the
                                ' first such weekday of that month.
                                If DBWatchDate.Day = 1 AndAlso IsCorrectTime() Then
                                    IsTimeToRunQuarterly = True
                                End If
                            Case Else
                                IsTimeToRunQuarterly = IsFirstDayOfWeek(VariableTargetID)
                        End Select
                End Select
        End Select


    End Function

    ''' <summary>
    ''' Steps forward from the 1st until the weekday matches, which always happens within seven
    ''' days. Example: in a month starting on a Wednesday with target Monday, the loop passes
    ''' Wednesday to Sunday and stops at x = 6, so only the 6th is due.
    ''' </summary>
    Private Function IsFirstDayOfWeek(ByVal TargetDayOfWeek As DayOfWeek) As Boolean

        Dim result As Boolean = False
        Dim firstDay As Date = New Date(DBWatchDate.Year, DBWatchDate.Month, 1)
        Dim targetDayOfMonth As Integer = 0

        For x As Integer = 1 To Date.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month)
            If firstDay.DayOfWeek = TargetDayOfWeek Then
                targetDayOfMonth = x
                Exit For
            Else
                firstDay = firstDay.AddDays(1)
            End If
        Next

        If (DBWatchDate.Day = targetDayOfMonth AndAlso IsCorrectTime()) Then
            result = True
        End If

        Return result

    End Function

    ''' <summary>
    ''' Steps back from the last day in the same way. Example: in a 30-day month ending on a
    ''' Thursday with target Friday, the loop walks back from the 30th and stops at x = 24.
    ''' </summary>
    Private Function IsLastDayOfWeek(ByVal TargetDayOfWeek As DayOfWeek) As Boolean
        Dim result As Boolean = False

        Dim daysInmonth As Integer = Date.DaysInMonth(DBWatchDate.Year, DBWatchDate.Month)
        Dim LastDay As Date = New Date(DBWatchDate.Year, DBWatchDate.Month, daysInmonth)
        Dim targetDayOfMonth As Integer = 0

        For x As Integer = daysInmonth To 1 Step -1
            If LastDay.DayOfWeek = TargetDayOfWeek Then
                targetDayOfMonth = x
                Exit For
            Else
                LastDay = LastDay.AddDays(-1)
            End If
        Next

        If (DBWatchDate.Day = targetDayOfMonth AndAlso IsCorrectTime()) Then
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' The instant every IsTimeToRun check compares against and the value SetDBLastExecutionDate
    ''' writes; it stays Date.MinValue until set.
    ''' </summary>
    Public Property DBWatchDate() As Date
        Get
            Return _DBWatchDate
        End Get
        Set(value As Date)
            _DBWatchDate = value
        End Set
    End Property

    Public Property DaysToRun() As String
        Get
            Return _DaysToRun
        End Get
        Set(value As String)
            _DaysToRun = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the GroupID argument rather than the property, and stores DBWatchDate formatted by
    ''' Common.FormatDate, so the recorded last run is the watched instant, not the current clock.
    ''' </summary>
    Public Sub SetDBLastExecutionDate(ByVal GroupID As Integer)
        SQLHelper.ExecuteSQLCommand("UPDATE ScheduleGroups SET LastExecutionDate = " & Common.FormatDate(DBWatchDate, True) & " WHERE GroupID = " & GroupID)
    End Sub

    Public Property MergeOutput As Boolean
        Get
            Return _MergeOutput
        End Get
        Set(value As Boolean)
            _MergeOutput = value
        End Set
    End Property

End Class
