' Holds one report schedule group's settings and works out when the group runs. The FrequencyID
' setter copies the frequency code into _Frequency. IsTimeToRun and its private helpers use that
' copy to test whether ActualStartDate falls on a due day, hour and minute. NextScheduledRun
' switches on FrequencyID and steps forward from the last execution, or from the start moment, to
' the first due moment after Now. Many dates are rebuilt as text and parsed with CDate or
' Date.Parse, so the start hour, minute and AM/PM text must form a time the current culture can
' read. The shared methods turn provider records into instances, read single groups through a
' cache keyed by group ID, and call PurgeCacheItems with that key's prefix after each write.
Option Strict On

Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic

Imports System.Diagnostics
Imports System.ComponentModel


Imports JalnoNix

''' <summary>
''' The DataObject attribute, together with the DataObjectMethod attributes on the shared methods,
''' lets data-source tools bind to this class and pick its default select, insert, update and delete
''' methods.
''' </summary>
<DataObject()> _
Public Class ScheduleGroup
    Inherits RSBase

#Region " Types "

    ''' <summary>
    ''' Numeric frequency codes held in FrequencyID. Inactive is 0, which is also the field's
    ''' initial value, so a group whose frequency was never set is never due and has no next run.
    ''' </summary>
    Public Enum Frequency
        Inactive = 0
        Daily = 1
        Hourly = 2
        OneTime = 3
        Weekly = 4
        Monthly = 5
        Quarterly = 6
        Yearly = _
        7
        Minute = 8
    End Enum

    ''' <summary>
    ''' Chooses between a fixed day number held in MonthlyDay and a first-or-last rule built from
    ''' VariableInterval and VariableTarget.
    ''' </summary>
    Public Enum MonthlyTypeEnum
        SpecificDay = 0
        Variable = 1
    End Enum

    Public Enum VariableIntervalEnum
        First = 0
        Last = 1
    End Enum

    ''' <summary>
    ''' The weekday members carry the same numbers as DayOfWeek, Sunday 0 to Saturday 6, so the
    ''' schedule code casts them straight to and from DayOfWeek. Day is 7, outside that range, and
    ''' stands for the calendar day itself (the 1st or the month's last day), so every branch tests
    ''' for it before any cast.
    ''' </summary>
    Public Enum VariableTargetEnum
        Day = DayOfWeek.Sunday + 7
        Sunday = DayOfWeek.Sunday
        Monday = DayOfWeek.Monday
        Tuesday = DayOfWeek.Tuesday
        Wednesday = DayOfWeek.Wednesday
        Thursday = DayOfWeek.Thursday
        Friday = DayOfWeek.Friday
        Saturday = DayOfWeek.Saturday
    End Enum


#End Region

#Region " Class Inner Variables "

    ''' <summary>
    ''' Starts at 0 (Inactive) and is assigned only through the FrequencyID property, which keeps
    ''' _Frequency in step with it.
    ''' </summary>
    Private _FrequencyID As Int32 = 0

    ''' <summary>
    ''' Copy of the frequency made by SetFrequency. IsTimeToRun switches on this field, while
    ''' NextScheduledRun switches on FrequencyID.
    ''' </summary>
    Private _Frequency As Int32
    ''' <summary>
    ''' Set True by SetIsFirstRun when no last execution date is stored; read only by the OneTime
    ''' branch of IsTimeToRun.
    ''' </summary>
    Private _IsFirstRun As Boolean
#End Region

#Region " Public Properties "
    Private _GroupDescription As String

    Public Property GroupDescription() As String
        Get
            Return _GroupDescription
        End Get
        Set(ByVal value As String)
            _GroupDescription = value
        End Set
    End Property

    Private _RoleID As Int32

    Public Property RoleID() As Int32
        Get
            Return _RoleID
        End Get
        Set(ByVal value As Int32)
            _RoleID = value
        End Set
    End Property

    Public Property FrequencyID() As Int32
        Get
            Return Me._FrequencyID
        End Get
        Set(ByVal value As Int32)
            Me._FrequencyID = value
            ' Keeps _Frequency in step with the new code; the full constructor also assigns
            ' through this property, so loaded groups get it too.
            Me.SetFrequency()
        End Set
    End Property

    ''' <summary>
    ''' Display text for the frequency code; any value without a case, including numbers outside the
    ''' enum, shows as "Unknown".
    ''' </summary>
    Public ReadOnly Property GroupFrequency() As String
        Get
            Dim results As String
            Select Case Me._FrequencyID
                Case Frequency.Inactive
                    results = "Inactive"
                Case Frequency.Daily
                    results = "Daily"
                Case Frequency.Hourly
                    results = "Hourly"
                Case Frequency.Weekly
                    results = "Weekly"
                Case Frequency.Monthly
                    results = "Monthly"
                Case Frequency.OneTime
                    results = "Onetime"
                Case Frequency.Quarterly
                    results = "Quarterly"
                Case Frequency.Yearly
                    results = "Yearly"
                Case Else
                    results = "Unknown"
            End Select
            Return results
        End Get
    End Property

    ''' <summary>
    ''' Only the date part is used: it is the first run day, and for Weekly and Yearly groups it
    ''' fixes the weekday, or the month and day, that recur. The start time fields supply the time
    ''' of day.
    ''' </summary>
    Private _StartDate As Date
    Public Property StartDate() As Date
        Get
            Return _StartDate
        End Get
        Set(ByVal value As Date)
            _StartDate = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing means no end. IsTimeToRun compares the stored value with Now, while NextScheduledRun
    ''' combines its date with the start time.
    ''' </summary>
    Private _EndDate As Date
    Public Property EndDate() As Date
        Get
            Return _EndDate
        End Get
        Set(ByVal value As Date)
            _EndDate = value
        End Set
    End Property

    ''' <summary>
    ''' Formats the start time for display directly from the stored hour, minute and AM/PM fields
    ''' without parsing them, so it shows whatever values are stored.
    ''' </summary>
    Public ReadOnly Property [StartTime]() As String
        Get
            Dim results As String = ""
            ' Minutes are padded to two digits, so hour 9 with minute 5 shows as "9:05 PM".
            If Me.StartTimeMinute = 0 Then
                results = String.Format("{0}:00 {1}", Me.StartTimeHour, Me._StartTimeAmPm)
            Else
                results = String.Format("{0}:{1:00} {2}", Me.StartTimeHour, Me.StartTimeMinute, Me._StartTimeAmPm)
            End If
            Return results
        End Get
    End Property

    ''' <summary>
    ''' 12-hour clock value from 1 to 12, read together with StartTimeAmPm; 12 with "AM" is midnight
    ''' in both IsCorrectTime and the quarterly hour conversion.
    ''' </summary>
    Private _StartTimeHour As Integer
    Public Property StartTimeHour() As Integer
        Get
            Return _StartTimeHour
        End Get
        Set(ByVal value As Integer)
            _StartTimeHour = value
        End Set
    End Property

    Private _StartTimeMinute As Integer
    Public Property StartTimeMinute() As Integer
        Get
            Return _StartTimeMinute
        End Get
        Set(ByVal value As Integer)
            _StartTimeMinute = value
        End Set
    End Property

    ''' <summary>
    ''' Must be exactly "AM" or "PM". IsCorrectTime and the quarterly hour conversion compare it
    ''' case-sensitively, and it is appended to every time string that CDate parses.
    ''' </summary>
    Private _StartTimeAmPm As String
    Public Property StartTimeAmPm() As String
        Get
            Return _StartTimeAmPm
        End Get
        Set(ByVal value As String)
            _StartTimeAmPm = value
        End Set
    End Property

    Public ReadOnly Property StartDateTime() As System.DateTime
        Get
            ' Builds year-month-day text plus the start hour, minute and AM/PM, then parses it.
            ' For example, 9, 5 and "PM" on the start date give 21:05 on that day. An hour or
            ' AM/PM text the parser rejects throws here.
            Return CDate(CStr(Me.StartDate.Year) + "-" + CStr(Me.StartDate.Month) + "-" + CStr(Me.StartDate.Day) + " " + CStr(Me.StartTimeHour) + ":" + CStr(Me.StartTimeMinute) + " " + Me.StartTimeAmPm)
        End Get
    End Property

    ''' <summary>
    ''' Read by IsTimeToRunMonthly and by the Monthly branch of NextScheduledRun; the quarterly code
    ''' ignores it.
    ''' </summary>
    Private _MonthlyType As MonthlyTypeEnum
    Public Property MonthlyType() As MonthlyTypeEnum
        Get
            Return _MonthlyType
        End Get
        Set(ByVal value As MonthlyTypeEnum)
            _MonthlyType = value
        End Set
    End Property

    ''' <summary>
    ''' Day of the month for the SpecificDay rule, compared with Date.Day, so only 1 to 31 can ever
    ''' match; 31 matches only in months that have a 31st.
    ''' </summary>
    Private _MonthlyDay As Integer
    Public Property MonthlyDay() As Integer
        Get
            Return _MonthlyDay
        End Get
        Set(ByVal value As Integer)
            _MonthlyDay = value
        End Set
    End Property

    ''' <summary>
    ''' First or Last. Combined with VariableTarget, it picks the first or last day, or the first or
    ''' last given weekday, of a month or a quarter.
    ''' </summary>
    Private _VariableInterval As VariableIntervalEnum
    Public Property VariableInterval() As VariableIntervalEnum
        Get
            Return _VariableInterval
        End Get
        Set(ByVal value As VariableIntervalEnum)
            _VariableInterval = value
        End Set
    End Property

    Private _VariableTarget As VariableTargetEnum
    Public Property VariableTarget() As VariableTargetEnum
        Get
            Return _VariableTarget
        End Get
        Set(ByVal value As VariableTargetEnum)
            _VariableTarget = value
        End Set
    End Property

    ''' <summary>
    ''' Holds Nothing, the default Date, until the group has run; NextScheduledRun and SetIsFirstRun
    ''' both read that value as never run.
    ''' </summary>
    Private _LastExecutionDate As Date
    Public Property LastExecutionDate() As Date
        Get
            Return _LastExecutionDate
        End Get
        Set(ByVal value As Date)
            _LastExecutionDate = value
        End Set
    End Property

    Private _IsEmailReport As Boolean
    Public Property IsEmailReport() As Boolean
        Get
            Return _IsEmailReport
        End Get
        Set(ByVal value As Boolean)
            _IsEmailReport = value
        End Set
    End Property

    Private _SendMailTo As String
    Public Property SendMailTo() As String
        Get
            Return _SendMailTo
        End Get
        Set(ByVal value As String)
            _SendMailTo = value
        End Set
    End Property

    Private _MailFrom As String
    Public Property MailFrom() As String
        Get
            Return _MailFrom
        End Get
        Set(ByVal value As String)
            _MailFrom = value
        End Set
    End Property

    Private _MailSubject As String
    Public Property MailSubject() As String
        Get
            Return _MailSubject
        End Get
        Set(ByVal value As String)
            _MailSubject = value
        End Set
    End Property

    Private _MailBody As String
    Public Property MailBody() As String
        Get
            Return _MailBody
        End Get
        Set(ByVal value As String)
            _MailBody = value
        End Set
    End Property

    ''' <summary>
    ''' Comma-separated weekday numbers for Daily groups: 1 for Monday through 6 for Saturday, and 7
    ''' for Sunday. An empty string means every day. Each entry goes through CInt, so every entry
    ''' must be numeric.
    ''' </summary>
    Private _DaysToRun As String
    Public Property DaysToRun() As String
        Get
            Return _DaysToRun
        End Get
        Set(ByVal value As String)
            _DaysToRun = value
        End Set
    End Property

    Private _IsOutputMerged As Boolean
    Public Property IsOutputMerged() As Boolean
        Get
            Return _IsOutputMerged
        End Get
        Set(ByVal value As Boolean)
            _IsOutputMerged = value
        End Set
    End Property

    Private _UseEachUserInRole As Boolean
    Public Property UseEachUserInRole() As Boolean
        Get
            Return _UseEachUserInRole
        End Get
        Set(ByVal value As Boolean)
            _UseEachUserInRole = value
        End Set
    End Property

    ''' <summary>
    ''' The moment that IsTimeToRun and its helpers test in place of the clock. Neither constructor
    ''' sets it, so it must be assigned before IsTimeToRun is read; otherwise the tests run against
    ''' the default Date.
    ''' </summary>
    Private _ActualStartDate As Date
    Public Property ActualStartDate() As Date
        Get
            Return _ActualStartDate
        End Get
        Set(ByVal value As Date)
            _ActualStartDate = value
        End Set
    End Property

    ''' <summary>
    ''' A stored value only; neither IsTimeToRun nor NextScheduledRun reads it.
    ''' </summary>
    Private _NextRunDate As Date
    Public Property NextRunDate() As Date
        Get
            Return _NextRunDate
        End Get
        Set(ByVal value As Date)
            _NextRunDate = value
        End Set
    End Property

    ''' <summary>
    ''' Reports whether the group is due at ActualStartDate. The end date is compared with the real
    ''' clock rather than with ActualStartDate. The switch reads _Frequency, so any code that
    ''' SetFrequency does not list is handled as Inactive.
    ''' </summary>
    Public ReadOnly Property IsTimeToRun() As Boolean
        Get
            Dim results As Boolean
            Dim previousDate As Date

            ' An EndDate equal to Nothing means no end; otherwise, once the stored end moment has
            ' passed, the group is never due.
            If Not Me.EndDate = Nothing Then
                If Me.EndDate < Now Then Return False
            End If

            If Date.Parse(Me.ActualStartDate.ToShortDateString) < Date.Parse(previousDate.ToShortDateString) Then Return False

            Select Case Me._Frequency
                Case Frequency.Daily
                    Dim foundDayToRun As Boolean = (Me.DaysToRun.Length = 0)
                    If Me.DaysToRun.Length > 0 Then
                        Dim daysToRunArray() As String = Split(Me.DaysToRun, ",")
                        ' Same weekday rule as in NextScheduledRun: the checked moment's
                        ' weekday 0 (Sunday) matches the stored value 7. An empty DaysToRun
                        ' sets foundDayToRun True, so a daily job with no days is due every
                        ' day, as in NextScheduledRun.
                        Dim todaysValue As Integer = CInt(Me.ActualStartDate.DayOfWeek)
                        For i As Integer = 0 To daysToRunArray.Length - 1 Step 1
                            If todaysValue = 0 Then
                                If CInt(daysToRunArray(i)) = 7 Then
                                    foundDayToRun = True
                                    Exit For
                                End If
                            Else
                                If CInt(daysToRunArray(i)) = todaysValue Then
                                    foundDayToRun = True
                                    Exit For
                                End If
                            End If

                        Next

                    End If
                    ' A weekday match alone is not enough: IsCorrectTime must also match the hour,
                    ' minute and AM/PM, so a daily group is due in only one minute of each listed
                    ' day.
                    If foundDayToRun AndAlso Me.IsCorrectTime() Then
                        results = True
                    End If
                Case Frequency.Hourly
                    ' Only the minute is compared, so a start minute of 30 makes the group due at
                    ' half past every hour; the hour and AM/PM play no part here.
                    If Me.ActualStartDate.Minute = Me.StartTimeMinute Then
                        results = True
                    End If
                Case Frequency.Weekly
                    ' StartDate's weekday fixes the weekly day. For example, a start date that is
                    ' a Thursday makes every Thursday at the start time due.
                    If Me.ActualStartDate.DayOfWeek = Me.StartDate.DayOfWeek Then
                        'If true, then make sure today is the day of the week the job should be run each week
                        If Me.IsCorrectTime Then
                            results = True
                        End If
                    End If
                Case Frequency.Monthly
                    If Me.IsTimeToRunMonthly() Then
                        results = True
                    End If
                Case Frequency.Quarterly
                    If Me.IsTimeToRunQuarterly() Then
                        results = True
                    End If
                Case Frequency.Yearly
                    If Me.IsTimeToRunYearly() Then
                        results = True
                    End If
                Case Frequency.OneTime
                    ' SetIsFirstRun runs first so the flag reflects LastExecutionDate; a one-time
                    ' group is due only while the flag is set and the time matches.
                    Me.SetIsFirstRun()
                    If Me._IsFirstRun AndAlso Me.IsCorrectTime() Then
                        results = True
                    End If
                Case Frequency.Inactive
                    results = False
            End Select
            ' Any frequency without a case here leaves results at its default of False.
            Return results

        End Get
    End Property

    ''' <summary>
    ''' Returns the first due moment after Now, or DateTime.MinValue (the same value as Nothing for
    ''' a Date) when the group has ended, is inactive, is a one-time run already past, or has an
    ''' unlisted code. As the Default property it can be read as group("C"). The mode "C", in either
    ''' letter case, lets a start moment still in the future replace the base moment.
    ''' </summary>
    Default Public ReadOnly Property NextScheduledRun(ByVal mode As String) As Date
        Get
            Dim lastRunDateString As String = ""
            Dim lastRunDate As Date
            Dim tempDate As Date
            ' With no execution recorded, the base is the start date at the start time. Otherwise
            ' the base keeps the last execution's date and takes its time from the schedule or
            ' from the execution, depending on the frequency.
            If Me.LastExecutionDate = Nothing Then
                lastRunDateString = Me.StartDate.ToShortDateString + " " + CStr(Me.StartTimeHour) + ":" + CStr(Me.StartTimeMinute) + " " + Me.StartTimeAmPm

            Else
                Select Case Me.FrequencyID
                    Case ScheduleGroup.Frequency.Hourly
                        ' Hourly keeps the executed hour in 24-hour form, so no AM/PM text is
                        ' added, and resets the minute to the start minute. For example, an
                        ' execution at 14:07 with start minute 30 gives 14:30 on that day.
                        lastRunDateString = CStr(Me.LastExecutionDate.Year) + "/" + CStr(Me.LastExecutionDate.Month) + "/" + CStr(Me.LastExecutionDate.Day) + " " + CStr(Me.LastExecutionDate.Hour) + ":" + CStr(Me.StartTimeMinute)
                    Case ScheduleGroup.Frequency.Minute
                        ' Minute keeps the executed hour and minute exactly; seconds are dropped
                        ' because they are not part of the rebuilt text.
                        lastRunDateString = CStr(Me.LastExecutionDate.Year) + "/" + CStr(Me.LastExecutionDate.Month) + "/" + CStr(Me.LastExecutionDate.Day) + " " + CStr(Me.LastExecutionDate.Hour) + ":" + CStr(Me.LastExecutionDate.Minute)
                    Case ScheduleGroup.Frequency.OneTime
                        ' A one-time group always bases on its start moment, whatever execution is
                        ' recorded.
                        lastRunDateString = Me.StartDate.ToShortDateString + " " + CStr(Me.StartTimeHour) + ":" + CStr(Me.StartTimeMinute) + " " + Me.StartTimeAmPm
                    Case Else
                        ' Other frequencies combine the executed date with the configured start
                        ' time, so a late execution does not shift the time of later runs.
                        lastRunDateString = CStr(Me.LastExecutionDate.Year) + "/" + CStr(Me.LastExecutionDate.Month) + "/" + CStr(Me.LastExecutionDate.Day) + " " + CStr(Me.StartTimeHour) + ":" + CStr(Me.StartTimeMinute) + " " + Me.StartTimeAmPm
                End Select

            End If
            lastRunDate = CDate(lastRunDateString)

            'This checks the startdate and considers it a problem
            'if it runs each day


            tempDate = CDate(Me.StartDate.ToShortDateString + " " + CStr(Me.StartTimeHour) + ":" + CStr(Me.StartTimeMinute) + " " + Me.StartTimeAmPm)


            ' In mode "C", a start moment still ahead of Now replaces the base, so a group whose
            ' start date lies in the future is scheduled from that date rather than from an older
            ' execution.
            If mode.ToUpper() = "C" And tempDate > Now Then
                lastRunDate = tempDate
            End If

            Dim jobEndDate As DateTime

            ' MinValue stands for no end. Otherwise the end is the end date at the start time, so
            ' the last allowed run is on the end date at that time, and each branch below returns
            ' MinValue once its next run would pass it.
            jobEndDate = DateTime.MinValue
            If Not Me.EndDate = Nothing Then
                jobEndDate = CDate(Me.EndDate.ToShortDateString + " " + CStr(Me.StartTimeHour) + ":" + CStr(Me.StartTimeMinute) + " " + Me.StartTimeAmPm)
            End If

            Select Case Me.FrequencyID
                Case ScheduleGroup.Frequency.OneTime
                    ' A one-time moment already past gives Nothing, which for a Date is
                    ' DateTime.MinValue, the same no-next-run value the other branches return.
                    If lastRunDate < Now Then
                        Return Nothing
                    Else
                        Return lastRunDate
                    End If
                Case ScheduleGroup.Frequency.Minute
                    ' The interval in minutes comes from the group's "MinuteInterval" option and
                    ' is 5 when the option is blank; a non-numeric value makes CInt throw.
                    Dim minuteInterval As Integer = 5
                    If ScheduleOption.GetOptionValueByJobIDAndDescription(Me.ID, "MinuteInterval").Trim().Length > 0 Then
                        minuteInterval = CInt(ScheduleOption.GetOptionValueByJobIDAndDescription(Me.ID, "MinuteInterval"))
                    End If

                    ' Steps from the base by whole intervals until strictly after Now, keeping the
                    ' base's minute phase. For example, base 10:00, interval 5 and Now 10:12 give
                    ' 10:15. The interval must be positive for the loop to end.
                    While lastRunDate <= Now
                        lastRunDate = lastRunDate.AddMinutes(minuteInterval)
                    End While

                    If Not jobEndDate = DateTime.MinValue AndAlso lastRunDate > jobEndDate Then
                        Return DateTime.MinValue
                    Else
                        Return lastRunDate
                    End If

                Case ScheduleGroup.Frequency.Hourly
                    ' Same pattern as the minute branch, using the "HourlyInterval" option, with 1
                    ' hour when it is blank.
                    Dim hourlyInterval As Integer = 1

                    If ScheduleOption.GetOptionValueByJobIDAndDescription(Me.ID, "HourlyInterval").Trim().Length > 0 Then
                        hourlyInterval = CInt(ScheduleOption.GetOptionValueByJobIDAndDescription(Me.ID, "HourlyInterval"))
                    End If

                    ' For example, base 14:30, interval 2 and Now 17:00 step to 16:30 and then
                    ' 18:30, so the result is 18:30; the interval must be positive.
                    While lastRunDate <= Now
                        lastRunDate = lastRunDate.AddHours(hourlyInterval)
                    End While

                    If Not jobEndDate = DateTime.MinValue AndAlso lastRunDate > jobEndDate Then
                        Return DateTime.MinValue
                    Else
                        Return lastRunDate
                    End If
                Case ScheduleGroup.Frequency.Daily
                    If mode.ToUpper() = "C" And tempDate > Now Then
                        lastRunDate = tempDate

                    End If


                    ' Moves the base forward one day at a time until it is after Now, keeping the
                    ' start time. For example, a base of 9:00 AM today with Now at 10:00 gives
                    ' 9:00 AM tomorrow.
                    While lastRunDate <= Now
                        lastRunDate = lastRunDate.AddDays(1)
                    End While

                    'check whether we should actually run today
                    Dim foundDay As Boolean = False
                    ' Then advances day by day until the weekday is listed in DaysToRun, using the
                    ' same 7-for-Sunday rule as IsTimeToRun. For example, with "1,3,5" a Saturday
                    ' candidate moves to Sunday and then to Monday. The loop ends only if some
                    ' entry is a weekday number from 1 to 7.
                    If Me.DaysToRun.Length > 0 Then
                        Do While Not foundDay
                            Dim daysToRunArray() As String = Split(Me.DaysToRun, ",")
                            Dim todaysValue As Integer = CInt(lastRunDate.DayOfWeek)
                            For i As Integer = 0 To daysToRunArray.Length - 1 Step 1
                                If todaysValue = 0 Then
                                    If CInt(daysToRunArray(i)) = 7 Then
                                        foundDay = True
                                        Exit For
                                    End If
                                Else
                                    If CInt(daysToRunArray(i)) = todaysValue Then
                                        foundDay = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not foundDay Then
                                lastRunDate = lastRunDate.AddDays(1)
                            End If
                        Loop
                    End If

                    If Not jobEndDate = DateTime.MinValue AndAlso lastRunDate > jobEndDate Then
                        Return DateTime.MinValue
                    Else
                        Return lastRunDate
                    End If

                Case ScheduleGroup.Frequency.Weekly
                    ' The base moves only in mode "C" when the start moment has already passed; in
                    ' any other case the base is returned as it is, subject only to the end check.
                    If UCase(mode) = "C" And tempDate < Now Then
                        ' The number of weeks between runs comes from the "WeeklyRecurrence"
                        ' option as a Double, 1 when it is empty, and each step adds that many
                        ' times 7 days, so 2 gives 14 days.
                        Dim sweeklyRecurrence As String = ScheduleOption.GetOptionValueByJobIDAndDescription(Me.ID, "WeeklyRecurrence")
                        Dim weeklyRecurrence As Double = 1
                        If Not String.IsNullOrEmpty(sweeklyRecurrence) Then
                            weeklyRecurrence = CDbl(sweeklyRecurrence)
                        End If
                        ' After a recorded run, the base (the execution day at the start time) is
                        ' first pushed one full recurrence ahead; the loop then adds more
                        ' recurrences until the result is after Now. For example, a Monday run
                        ' with recurrence 2 gives the Monday 14 days later if that is still ahead.
                        ' The recurrence must be positive for the loop to end.
                        If Not Me.LastExecutionDate = Nothing AndAlso weeklyRecurrence >= 1 Then
                            lastRunDate = lastRunDate.AddDays(weeklyRecurrence * 7)
                        End If
                        While lastRunDate <= Now
                            lastRunDate = lastRunDate.AddDays(weeklyRecurrence * 7)
                        End While
                    End If

                    If Not jobEndDate = DateTime.MinValue AndAlso lastRunDate > jobEndDate Then
                        Return DateTime.MinValue
                    Else
                        Return lastRunDate
                    End If

                Case ScheduleGroup.Frequency.Monthly
                    ' Brings the candidate to the first day, at the start time, that lies after
                    ' Now; the monthly rules below only move it forward from there.
                    While lastRunDate <= Now
                        lastRunDate = lastRunDate.AddDays(1)
                    End While

                    Dim foundDay As Boolean

                    Select Case Me.MonthlyType
                        Case MonthlyTypeEnum.SpecificDay
                            foundDay = False
                            Do While Not foundDay
                                ' Steps day by day to the next day whose number equals MonthlyDay.
                                ' For example, MonthlyDay 15 from the 20th lands on the 15th of
                                ' the next month. A MonthlyDay of 0 or above 31 never matches, and
                                ' the loop then does not end.
                                If lastRunDate.Day = Me.MonthlyDay Then
                                    foundDay = True
                                Else
                                    lastRunDate = lastRunDate.AddDays(1)
                                    foundDay = False
                                End If
                            Loop

                        Case MonthlyTypeEnum.Variable
                            'this is going to take a little forward thinking

                            'there are four potential ways to run this schedule
                            'The 'Nth' 'Day' of every month  -or- The 'Nth' 'Day of the week' of every month
                            'The 'Last' 'Day' of every month  -or-  The 'Last' 'Day of the week' of every month

                            'So basically we have to figure out the 'Initial' or 'Last' 'Day(s) of the week' for the 'lastRunDate'
                            Select Case Me.VariableInterval
                                Case VariableIntervalEnum.First
                                    Select Case Me.VariableTarget
                                        Case VariableTargetEnum.Day
                                            foundDay = False
                                            Do While Not foundDay
                                                ' First/Day means the 1st of a month: a candidate
                                                ' already on the 1st stays, and any other candidate
                                                ' moves to the 1st of the next month.
                                                If lastRunDate.Day = 1 Then
                                                    foundDay = True
                                                Else
                                                    lastRunDate = lastRunDate.AddDays(1)
                                                    foundDay = False
                                                End If
                                            Loop
                                        Case Else
                                            ' Builds the 1st of the candidate's month at the start
                                            ' time, with the month first in the text, then scans
                                            ' forward to the target weekday. Every weekday occurs
                                            ' within the first seven days, so the scan always
                                            ' stops inside the month.
                                            tempDate = Date.Parse(String.Format("{0}/1/{1} {2}:{3} {4}", lastRunDate.Month, lastRunDate.Year, StartTimeHour, StartTimeMinute, StartTimeAmPm))

                                            Dim numDaysInMonth As Integer = Date.DaysInMonth(lastRunDate.Year, lastRunDate.Month)
                                            Dim neededDayOfWeek As DayOfWeek = CType(VariableTarget, DayOfWeek)
                                            For i As Integer = 1 To numDaysInMonth
                                                If tempDate.DayOfWeek = neededDayOfWeek Then
                                                    Exit For
                                                End If
                                                tempDate = tempDate.AddDays(1)
                                            Next
                                            ' If that weekday is already behind the candidate, the
                                            ' answer lies in the next month. AddMonths(1) from the
                                            ' 1st reaches the next month's 1st, without a time (it
                                            ' is set below), and the same scan runs there. For
                                            ' example, a first Monday on the 3rd with a candidate
                                            ' on the 10th moves to the first Monday of the next
                                            ' month.
                                            If tempDate < lastRunDate Then
                                                'How in the hell could we be sure that the next day of the week is stil in the following month?
                                                'so we need to jump ahead a month, and look for the day of the week
                                                tempDate = Date.Parse(String.Format("{0}/1/{1}", lastRunDate.Month, lastRunDate.Year))
                                                tempDate = tempDate.AddMonths(1)
                                                For i As Integer = 1 To Date.DaysInMonth(tempDate.Year, tempDate.Month)
                                                    If tempDate.DayOfWeek = neededDayOfWeek Then
                                                        lastRunDate = tempDate
                                                        Exit For
                                                    End If
                                                    tempDate = tempDate.AddDays(1)
                                                Next
                                            Else
                                                lastRunDate = tempDate
                                            End If
                                            'finally need to make sure the time is correct
                                            lastRunDate = CDate(lastRunDate.ToShortDateString + " " + CStr(Me.StartTimeHour) + ":" + CStr(Me.StartTimeMinute) + " " + Me.StartTimeAmPm)
                                    End Select
                                Case VariableIntervalEnum.Last
                                    Select Case Me.VariableTarget
                                        Case VariableTargetEnum.Day
                                            Dim numDaysInMonth As Integer = Date.DaysInMonth(lastRunDate.Year, lastRunDate.Month)
                                            ' Last/Day steps to the month's final day, for example
                                            ' the 30th in a 30-day month; a candidate already on
                                            ' that day stays.
                                            Do While (lastRunDate.Day <> numDaysInMonth)
                                                lastRunDate = lastRunDate.AddDays(1)
                                            Loop
                                        Case Else
                                            Dim numDaysInMonth As Integer = Date.DaysInMonth(lastRunDate.Year, lastRunDate.Month)
                                            ' Builds the month's last day at the start time and
                                            ' scans backward to the target weekday, which always
                                            ' lies within the last seven days.
                                            tempDate = Date.Parse(String.Format("{0}/{1}/{2} {3}:{4} {5}", lastRunDate.Month, numDaysInMonth, lastRunDate.Year, StartTimeHour, StartTimeMinute, StartTimeAmPm))
                                            Dim neededDayOfWeek As DayOfWeek = CType(VariableTarget, DayOfWeek)
                                            For i As Integer = numDaysInMonth To 1 Step -1
                                                If tempDate.DayOfWeek = neededDayOfWeek Then
                                                    Exit For
                                                End If
                                                tempDate = tempDate.AddDays(-1)
                                            Next
                                            If tempDate < lastRunDate Then
                                                'How in the hell could we be sure that the previous day of the week is still in the following month?
                                                'so we need to jump ahead a month, and look for the day of the week
                                                tempDate = Date.Parse(String.Format("{0}/{1}/{2}", lastRunDate.Month, numDaysInMonth, lastRunDate.Year))
                                                tempDate = tempDate.AddMonths(1)
                                                ' AddMonths clamps to the shorter month, so the 31st
                                                ' moved into a 30-day month lands on the 30th, and a
                                                ' 30th moved into a 31-day month stays on the 30th.
                                                ' The date is therefore rebuilt on the real last day
                                                ' before scanning back.
                                                numDaysInMonth = Date.DaysInMonth(tempDate.Year, tempDate.Month)
                                                tempDate = New Date(tempDate.Year, tempDate.Month, numDaysInMonth)
                                                For i As Integer = numDaysInMonth To 1 Step -1
                                                    If tempDate.DayOfWeek = neededDayOfWeek Then
                                                        lastRunDate = tempDate
                                                        Exit For
                                                    End If
                                                    tempDate = tempDate.AddDays(-1)
                                                Next
                                            Else
                                                lastRunDate = tempDate
                                            End If
                                            'finally need to make sure the time is correct
                                            lastRunDate = CDate(lastRunDate.ToShortDateString + " " + CStr(Me.StartTimeHour) + ":" + CStr(Me.StartTimeMinute) + " " + Me.StartTimeAmPm)
                                    End Select
                            End Select
                    End Select

                    If Not jobEndDate = DateTime.MinValue AndAlso lastRunDate > jobEndDate Then
                        Return DateTime.MinValue
                    Else
                        Return lastRunDate
                    End If


                Case ScheduleGroup.Frequency.Quarterly
                    ' Brings the candidate past Now by whole days; the quarter containing that
                    ' candidate then sets the bounds used below.
                    While lastRunDate <= Now
                        lastRunDate = lastRunDate.AddDays(1)
                    End While

                    'this is going to take a little forward thinking
                    'there are four potential ways to run this schedule
                    'The 'Nth' 'Day' of every month  -or- The 'Nth' 'Day of the week' of every month
                    'The 'Last' 'Day' of every month  -or-  The 'Last' 'Day of the week' of every month

                    'so basically we have to figure out the 'Initial' or 'Last' 'Day(s) of the week' for the 'lastRunDate'
                    Dim hour As Integer = StartTimeHour

                    ' Converts the 12-hour start time to a 24-hour hour for the DateTime
                    ' constructor: 3 PM gives 15, 12 PM stays 12 and 12 AM gives 0. The text is
                    ' matched case-sensitively, and other text leaves the hour as entered.
                    If StartTimeAmPm = "PM" AndAlso hour < 12 Then hour = hour + 12
                    If StartTimeAmPm = "AM" AndAlso hour = 12 Then hour = 0

                    Dim quarter As Integer

                    ' Months 1 to 3 are quarter 1, 4 to 6 quarter 2, and so on.
                    Select Case lastRunDate.Month
                        Case 1, 2, 3
                            quarter = 1
                        Case 4, 5, 6
                            quarter = 2
                        Case 7, 8, 9
                            quarter = 3
                        Case 10, 11, 12
                            quarter = 4
                    End Select

                    'firstDayOfQuarter
                    Dim firstMonthOfQuarter As Integer = 3 * quarter - 2
                    ' The quarter's first month is 3 × quarter − 2, so quarter 3 starts in month
                    ' 7; this value is the 1st of that month at the start time.
                    Dim firstQuarterDate As DateTime = New DateTime(lastRunDate.Year, firstMonthOfQuarter, 1, hour, StartTimeMinute, 0)

                    ' Goes to the 1st of the quarter's third month, moves one month on, then steps
                    ' back a day to get the quarter's last day. Quarter 3 yields the 30th of month
                    ' 9, and quarter 4 yields the 31st of month 12, with AddMonths crossing into
                    ' the next year.
                    Dim lastMonthOfQuarter As DateTime = New DateTime(firstQuarterDate.Year, firstQuarterDate.Month + 2, 1, hour, StartTimeMinute, 0)
                    lastMonthOfQuarter = lastMonthOfQuarter.AddMonths(1)
                    Dim lastQuarterDate As DateTime = lastMonthOfQuarter.AddDays(-1)

                    ' First rules look into the next quarter, starting from the day after the
                    ' quarter's last day; Last rules use the current quarter and step back from
                    ' its last day. For example, a candidate in month 8 with First and Monday
                    ' gives the first Monday on or after the 1st of month 10.
                    Select Case Me.VariableInterval
                        Case VariableIntervalEnum.First
                            Select Case Me.VariableTarget
                                Case VariableTargetEnum.Day
                                    lastRunDate = lastQuarterDate.AddDays(1)
                                Case Else
                                    lastRunDate = lastQuarterDate.AddDays(1)
                                    ' Compares by casting the date's DayOfWeek to
                                    ' VariableTargetEnum, which works because the weekday members
                                    ' share DayOfWeek's numbers; Day (7) is never tested here
                                    ' because it has its own case.
                                    Do While Not Me.VariableTarget = CType(lastRunDate.DayOfWeek, VariableTargetEnum)
                                        lastRunDate = lastRunDate.AddDays(1)
                                    Loop
                            End Select
                        Case VariableIntervalEnum.Last
                            Select Case Me.VariableTarget
                                Case VariableTargetEnum.Day
                                    lastRunDate = lastQuarterDate
                                Case Else
                                    lastRunDate = lastQuarterDate
                                    Do While Not Me.VariableTarget = CType(lastRunDate.DayOfWeek, VariableTargetEnum)
                                        lastRunDate = lastRunDate.AddDays(-1)
                                    Loop
                            End Select
                    End Select

                    If Not jobEndDate = DateTime.MinValue AndAlso lastRunDate > jobEndDate Then
                        Return DateTime.MinValue
                    Else
                        Return lastRunDate
                    End If
                Case ScheduleGroup.Frequency.Yearly
                    'add a year to the last date, and check it against now.
                    Do While lastRunDate <= Now
                        ' Adds whole years to the base until it is after Now, keeping its month,
                        ' day and start time; AddYears turns a leap day into the 28th of month 2
                        ' in a year without one.
                        lastRunDate = lastRunDate.AddYears(1)
                    Loop

                    If Not jobEndDate = DateTime.MinValue AndAlso lastRunDate > jobEndDate Then
                        Return DateTime.MinValue
                    Else
                        Return lastRunDate
                    End If

                Case ScheduleGroup.Frequency.Inactive
                    ' An inactive group has no next run.
                    Return Nothing

                Case Else
                    ' Any code without a case here is written to the Windows event log as an
                    ' information entry under the named source, and the property then returns
                    ' Nothing below.
                    Using log As New EventLog With {.Source = "Dorveno Application"}
                        log.WriteEntry("ScheduleJob.IsTimeToRun: Unsupported Frequency in scheduled job", EventLogEntryType.Information)
                    End Using
            End Select

            Return Nothing
        End Get
    End Property

#End Region

#Region " Class Constructors "


    ''' <summary>
    ''' Sets every text field to an empty string, so reads such as DaysToRun.Length do not meet
    ''' Nothing, and sets the start time to 12:00 AM. FrequencyID is not assigned, so it stays 0
    ''' (Inactive). MonthlyType, VariableInterval and VariableTarget keep their zero values:
    ''' SpecificDay, First and Sunday.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.GroupDescription = ""
        Me.RoleID = 0
        Me.StartDate = Nothing
        Me.EndDate = Nothing
        Me.StartTimeHour = 12
        Me.StartTimeMinute = 0
        Me.StartTimeAmPm = "AM"
        Me.MonthlyDay = 0
        Me.LastExecutionDate = Nothing

        Me.IsEmailReport = False
        Me.SendMailTo = ""
        Me.MailFrom = ""
        Me.MailSubject = ""
        Me.MailBody = ""
        Me.DaysToRun = ""

        Me.IsOutputMerged = False

        Me.UseEachUserInRole = False
        Me.NextRunDate = Nothing
    End Sub


    ''' <summary>
    ''' Resets the same defaults as the parameterless constructor, then copies every argument.
    ''' FrequencyID is set through its property so SetFrequency runs. The three Integer codes are
    ''' cast to their enums without range checks, so an out-of-range number is kept as it is.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal groupDescription As String, ByVal roleID As Integer, ByVal frequencyID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal startTimeHour As Integer, ByVal startTimeMinute As Integer, ByVal startTimeAmPm As String, ByVal monthlyType As Integer, ByVal monthlyDay As Integer, ByVal variableInterval As Integer, ByVal variableTarget As Integer, ByVal lastExecutionDate As Date, ByVal isEmailReport As Boolean, ByVal sendMailTo As String, ByVal mailFrom As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal daysToRun As String, ByVal isOutputMerged As Boolean, ByVal useEachUserInRole As Boolean, ByVal nextRunDate As Date)
        MyBase.New()

        Me.GroupDescription = ""
        Me.RoleID = 0
        Me.StartDate = Nothing
        Me.EndDate = Nothing
        Me.StartTimeHour = 12
        Me.StartTimeMinute = 0
        Me.StartTimeAmPm = "AM"
        Me.MonthlyDay = 0
        Me.LastExecutionDate = Nothing

        Me.IsEmailReport = False
        Me.SendMailTo = ""
        Me.MailFrom = ""
        Me.MailSubject = ""
        Me.MailBody = ""
        Me.DaysToRun = ""

        Me.IsOutputMerged = False

        Me.UseEachUserInRole = False
        Me.NextRunDate = Nothing

        ' ID comes from RSBase and is the key that NextScheduledRun passes to the option lookups.
        Me.ID = ID
        Me.GroupDescription = groupDescription
        Me.RoleID = roleID
        Me.FrequencyID = frequencyID

        Me.StartDate = startDate
        Me.EndDate = endDate
        Me.StartTimeHour = startTimeHour
        Me.StartTimeMinute = startTimeMinute
        Me.StartTimeAmPm = startTimeAmPm

        Me.MonthlyType = CType(monthlyType, MonthlyTypeEnum)
        Me.MonthlyDay = monthlyDay
        Me.VariableInterval = CType(variableInterval, VariableIntervalEnum)
        Me.VariableTarget = CType(variableTarget, VariableTargetEnum)
        Me.LastExecutionDate = lastExecutionDate

        Me.IsEmailReport = isEmailReport
        Me.SendMailTo = sendMailTo
        Me.MailFrom = mailFrom
        Me.MailSubject = mailSubject
        Me.MailBody = mailBody
        Me.DaysToRun = daysToRun

        Me.IsOutputMerged = isOutputMerged

        Me.UseEachUserInRole = useEachUserInRole
        Me.NextRunDate = nextRunDate

    End Sub


#End Region


#Region " Class Methods "
    ''' <summary>
    ''' Copies FrequencyID into _Frequency for each listed frequency; any other code is stored as
    ''' Inactive, so IsTimeToRun treats it as never due.
    ''' </summary>
    Private Sub SetFrequency()

        'get an int version of the enum.
        Select Case Me.FrequencyID
            Case Frequency.Daily
                Me._Frequency = Frequency.Daily
            Case Frequency.Hourly
                Me._Frequency = Frequency.Hourly
            Case Frequency.OneTime
                Me._Frequency = Frequency.OneTime
            Case Frequency.Weekly
                Me._Frequency = Frequency.Weekly
            Case Frequency.Monthly
                Me._Frequency = Frequency.Monthly
            Case Frequency.Quarterly
                Me._Frequency = Frequency.Quarterly
            Case Frequency.Yearly
                Me._Frequency = Frequency.Yearly
            Case Else
                Me._Frequency = Frequency.Inactive
        End Select

    End Sub

    ''' <summary>
    ''' Sets the flag when LastExecutionDate holds the default Date; when an execution is recorded,
    ''' the flag is left as it was.
    ''' </summary>
    Private Sub SetIsFirstRun()

        'check the _lastexecutiondate
        'if it is nothing, then it is the first run.
        If Me._LastExecutionDate = Nothing Then
            Me._IsFirstRun = True
        End If

    End Sub

    ''' <summary>
    ''' True only when ActualStartDate, converted to 12-hour form, has the same hour, minute and
    ''' AM/PM text as the start time; seconds are ignored. For example, 21:05 gives 9, 5 and "PM",
    ''' which matches a start of 9:05 PM. The AM/PM comparison is case-sensitive.
    ''' </summary>
    Private Function IsCorrectTime() As Boolean   ' returns a boolean indicating whether or not the current time is the correct time for the job to run.
        Dim startDateHourAmPm As String = ""
        Dim startDateHour As Integer = 0
        ' Hours 13 to 23 become 1 to 11 PM. 12 stays 12 PM. Hours 1 to 11 keep their number
        ' with AM, and midnight is 12 AM.
        If Me.ActualStartDate.Hour > 12 Then
            startDateHour = Me.ActualStartDate.Hour - 12
            startDateHourAmPm = "PM"
        ElseIf Me.ActualStartDate.Hour = 12 Then
            startDateHour = Me.ActualStartDate.Hour
            startDateHourAmPm = "PM"
        Else
            startDateHour = If(Me.ActualStartDate.Hour = 0, 12, Me.ActualStartDate.Hour)
            startDateHourAmPm = "AM"
        End If
        If startDateHour = Me.StartTimeHour Then
            If Me.ActualStartDate.Minute = Me.StartTimeMinute Then
                If startDateHourAmPm = Me.StartTimeAmPm Then
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Due on the start date's month and day of any year, at the start time; the years are never
    ''' compared.
    ''' </summary>
    Private Function IsTimeToRunYearly() As Boolean
        'for yearly options, we need to check the month, the day, and the ages, ampm and Minutes
        Dim results As Boolean = False
        If Me.ActualStartDate.Month = Me.StartDate.Month Then
            If Me.ActualStartDate.Day = Me.StartDate.Day Then
                If Me.IsCorrectTime Then
                    results = True
                End If
            End If
        End If
        Return results
    End Function

    ''' <summary>
    ''' Applies the Monthly settings to ActualStartDate using the same choices as the Monthly branch
    ''' of NextScheduledRun: a day number, the 1st, the last day, or the first or last given
    ''' weekday. Each choice also requires IsCorrectTime.
    ''' </summary>
    Private Function IsTimeToRunMonthly() As Boolean
        Dim results As Boolean = False

        Select Case Me.MonthlyType
            Case MonthlyTypeEnum.SpecificDay
                ' A MonthlyDay that the month lacks, such as 31 in a 30-day month, is never due in
                ' that month.
                If Me.ActualStartDate.Day = Me.MonthlyDay Then
                    If Me.IsCorrectTime Then
                        results = True
                    End If
                End If
            Case MonthlyTypeEnum.Variable
                Select Case Me.VariableInterval
                    Case VariableIntervalEnum.First
                        Select Case Me.VariableTarget
                            Case VariableTargetEnum.Day
                                If Me.ActualStartDate.Day = 1 Then
                                    If Me.IsCorrectTime Then
                                        results = True
                                    End If
                                End If
                            Case Else
                                results = Me.IsFirstDayOfWeek(CType(Me.VariableTarget, DayOfWeek))
                        End Select
                    Case VariableIntervalEnum.Last
                        Select Case Me.VariableTarget
                            Case VariableTargetEnum.Day
                                ' The last day comes from DaysInMonth, so it is 28 or 29 in
                                ' February and 30 or 31 in other months.
                                If Date.DaysInMonth(Me.ActualStartDate.Year, Me.ActualStartDate.Month) = Me.ActualStartDate.Day Then
                                    If Me.IsCorrectTime Then
                                        results = True
                                    End If
                                End If
                            Case Else
                                results = Me.IsLastDayOfWeek(CType(Me.VariableTarget, DayOfWeek))
                        End Select
                End Select
        End Select

        Return results
    End Function

    ''' <summary>
    ''' Quarterly ignores MonthlyType and MonthlyDay; only VariableInterval and VariableTarget
    ''' decide the day.
    ''' </summary>
    Private Function IsTimeToRunQuarterly() As Boolean
        Dim results As Boolean = False

        Dim currentMonth As Integer = Me.ActualStartDate.Month
        'this confirms that the current month is the first or last month
        'of a quarterly period e.g. 1,4,7, or 10 and 3,6,9, or 12.
        'Each Quarter only runs once.
        Select Case currentMonth
            ' First can be due only in months 1, 4, 7 and 10, under the same day and time
            ' rules as First in the monthly check.
            Case 1, 4, 7, 10

                Select Case Me.VariableInterval
                    Case VariableIntervalEnum.First
                        Select Case Me.VariableTarget
                            Case VariableTargetEnum.Day
                                If Me.ActualStartDate.Day = 1 Then
                                    If Me.IsCorrectTime Then
                                        results = True
                                    End If
                                End If
                            Case Else
                                results = Me.IsFirstDayOfWeek(CType(Me.VariableTarget, DayOfWeek))
                        End Select
                End Select
            ' Last can be due only in months 3, 6, 9 and 12. Any other month, or a First setting
            ' in one of these months, leaves the result False.
            Case 3, 6, 9, 12
                Select Case Me.VariableInterval
                    Case VariableIntervalEnum.Last
                        Select Case Me.VariableTarget
                            Case VariableTargetEnum.Day
                                If Date.DaysInMonth(Me.ActualStartDate.Year, Me.ActualStartDate.Month) = Me.ActualStartDate.Day Then
                                    If Me.IsCorrectTime Then
                                        results = True
                                    End If
                                End If
                            Case Else
                                results = Me.IsLastDayOfWeek(CType(Me.VariableTarget, DayOfWeek))
                        End Select
                End Select
        End Select

        Return results
    End Function


    ''' <summary>
    ''' Finds the day number of the month's first TargetDayOfWeek by scanning forward from the 1st,
    ''' then requires ActualStartDate to be on that day at the start time. For example, a month
    ''' whose 1st is a Wednesday has its first Monday on the 6th.
    ''' </summary>
    Private Function IsFirstDayOfWeek(ByVal TargetDayOfWeek As DayOfWeek) As Boolean
        Dim results As Boolean = False

        'build a date object for the first day of the month.
        Dim firstDayOfMonth As DateTime = Date.Parse(String.Format("{0}/1/{1}", Me.ActualStartDate.Month, Me.ActualStartDate.Year))

        'create a variable to hold the first day of the week that the Target type occured.
        Dim targetDay As Integer = 0
        Dim numDaysInMonth As Integer = Date.DaysInMonth(Me.ActualStartDate.Year, Me.ActualStartDate.Month)
        ' Every weekday occurs within the first seven days, so targetDay always ends between 1 and
        ' 7.
        For i As Integer = 1 To numDaysInMonth
            If firstDayOfMonth.DayOfWeek = TargetDayOfWeek Then
                targetDay = i
                Exit For
            End If
            firstDayOfMonth = firstDayOfMonth.AddDays(1)
        Next i

        'First check the date, then the time
        If Me.ActualStartDate.Day = targetDay Then
            If Me.IsCorrectTime Then
                results = True
            End If
        End If

        Return results
    End Function

    ''' <summary>
    ''' Works like IsFirstDayOfWeek but scans backward from the month's last day. For example, a
    ''' 30-day month ending on a Tuesday has its last Friday on the 26th.
    ''' </summary>
    Private Function IsLastDayOfWeek(ByVal TargetDayOfWeek As DayOfWeek) As Boolean
        Dim results As Boolean = False


        Dim endDayOfMonth As Integer = Date.DaysInMonth(Me.ActualStartDate.Year, Me.ActualStartDate.Month)

        'build a date object for the last day of the month.
        Dim lastDayOfMonth As DateTime = Date.Parse(String.Format("{0}/{1}/{2}", Me.ActualStartDate.Month, endDayOfMonth, Me.ActualStartDate.Year))

        'create a variable to hold the last day of the week that the Target type occured.
        Dim targetDay As Integer = 0

        ' The scan stops within the last seven days, so targetDay ends between the month's last
        ' day minus six and its last day.
        For i As Integer = endDayOfMonth To 1 Step -1
            If lastDayOfMonth.DayOfWeek = TargetDayOfWeek Then
                targetDay = i
                Exit For
            End If
            lastDayOfMonth = lastDayOfMonth.AddDays(-1)
        Next i

        'First check the date, then the time
        If Me.ActualStartDate.Day = targetDay Then
            If Me.IsCorrectTime Then
                results = True
            End If
        End If
        Return results
    End Function

#End Region

#Region "static methods"

    ''' <summary>
    ''' Maps a provider record to an instance through the full constructor, so SetFrequency runs; a
    ''' Nothing record gives Nothing.
    ''' </summary>
    Private Shared Function GetScheduleGroupFromScheduleGroupDetails(ByVal record As JalnoNix.ScheduleGroupDetails) As ScheduleGroup

        If IsNothing(record) Then
            Return Nothing
        End If

        Return New ScheduleGroup(record.ID, record.GroupDescription, record.RoleID, record.FrequencyID, record.StartDate, record.EndDate, record.StartTimeHour, record.StartTimeMinute, record.StartTimeAmPm, record.MonthlyType, record.MonthlyDay, record.VariableInterval, record.VariableTarget, record.LastExecutionDate, record.IsEmailReport, record.SendMailTo, record.MailFrom, record.MailSubject, record.MailBody, record.DaysToRun, record.IsOutputMerged, record.UseEachUserInRole, record.NextRunDate)

    End Function


    ''' <summary>
    ''' Maps the records one by one in their order; a Nothing entry in the list becomes a Nothing
    ''' entry in the result.
    ''' </summary>
    Private Shared Function GetScheduleGroupListFromScheduleGroupDetailsList(ByVal recordset As List(Of JalnoNix.ScheduleGroupDetails)) As List(Of ScheduleGroup)
        Dim results As New List(Of ScheduleGroup)
        For Each record As JalnoNix.ScheduleGroupDetails In recordset
            results.Add(GetScheduleGroupFromScheduleGroupDetails(record))
        Next
        Return results
    End Function

    <DataObjectMethodAttribute(DataObjectMethodType.Select, True)> _
    Public Shared Function GetScheduleGroupByID(ByVal groupID As Integer) As ScheduleGroup
        ' The key is "scheduleGroup_GroupID" followed by the ID, so group 12 gives
        ' "scheduleGroup_GroupID12"; it starts with the "scheduleGroup" prefix that every write
        ' passes to PurgeCacheItems.
        Dim cacheKey As String = "scheduleGroup_GroupID" + CStr(groupID)
        ' A cached group is returned only when the Report caching setting is on and an entry
        ' exists for the key; otherwise the provider is read.
        If (Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey))) Then
            Return CType(BizObject.Cache(cacheKey), ScheduleGroup)
        End If

        Dim item As ScheduleGroup = GetScheduleGroupFromScheduleGroupDetails(SiteProvider.GeneralData.GetScheduleGroupByID(groupID))
        ' The loaded item is passed to CacheData even when the provider found no record and the
        ' item is Nothing.
        CacheData(cacheKey, item)

        Return item
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetScheduleGroups() As List(Of ScheduleGroup)
        ' Not cached: each call reads all groups from the provider.
        Return GetScheduleGroupListFromScheduleGroupDetailsList(SiteProvider.GeneralData.GetScheduleGroups())
    End Function

    <DataObjectMethodAttribute(DataObjectMethodType.Update, True)> _
    Public Shared Function UpdateScheduleGroup(ByVal ID As Integer, ByVal groupDescription As String, ByVal roleID As Integer, ByVal frequencyID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal startTimeHour As Integer, ByVal startTimeMinute As Integer, ByVal startTimeAmPm As String, ByVal monthlyType As Integer, ByVal monthlyDay As Integer, ByVal variableInterval As Integer, ByVal variableTarget As Integer, ByVal lastExecutionDate As Date, ByVal isEmailReport As Boolean, ByVal sendMailTo As String, ByVal mailFrom As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal daysToRun As String, ByVal isOutputMerged As Boolean, ByVal useEachUserInRole As Boolean) As Boolean
        ' The record carries Nothing as its next run date; UpdateNextRunDate is the method here
        ' that passes a real next run date.
        Dim record As New JalnoNix.ScheduleGroupDetails(ID, groupDescription, roleID, frequencyID, startDate, endDate, startTimeHour, startTimeMinute, startTimeAmPm, monthlyType, monthlyDay, variableInterval, variableTarget, lastExecutionDate, isEmailReport, sendMailTo, mailFrom, mailSubject, mailBody, daysToRun, isOutputMerged, useEachUserInRole, Nothing)

        Dim results As Boolean = SiteProvider.GeneralData.UpdateScheduleGroup(record)

        ' Runs after the write whatever the write returned, with the prefix shared by every cache
        ' key built in GetScheduleGroupByID.
        PurgeCacheItems("scheduleGroup")

        Return results
    End Function

    <DataObjectMethodAttribute(DataObjectMethodType.Update, False)> _
    Public Shared Function UpdateLastExecutionDate(ByVal ID As Integer, ByVal executionDate As Date) As Boolean
        ' Writes only the execution date for the given group ID; the other settings are not sent.
        Dim results As Boolean = SiteProvider.GeneralData.UpdateScheduleGroupLastExecutionDate(ID, executionDate)
        PurgeCacheItems("scheduleGroup")
        Return results
    End Function

    <DataObjectMethodAttribute(DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertScheduleGroup(ByVal ID As Integer, ByVal groupDescription As String, ByVal roleID As Integer, ByVal frequencyID As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal startTimeHour As Integer, ByVal startTimeMinute As Integer, ByVal startTimeAmPm As String, ByVal monthlyType As Integer, ByVal monthlyDay As Integer, ByVal variableInterval As Integer, ByVal variableTarget As Integer, ByVal lastExecutionDate As Date, ByVal isEmailReport As Boolean, ByVal sendMailTo As String, ByVal mailFrom As String, ByVal mailSubject As String, ByVal mailBody As String, ByVal daysToRun As String, ByVal isOutputMerged As Boolean, ByVal useEachUserInRole As Boolean) As Integer
        Dim record As New JalnoNix.ScheduleGroupDetails(ID, groupDescription, roleID, frequencyID, startDate, endDate, startTimeHour, startTimeMinute, startTimeAmPm, monthlyType, monthlyDay, variableInterval, variableTarget, lastExecutionDate, isEmailReport, sendMailTo, mailFrom, mailSubject, mailBody, daysToRun, isOutputMerged, useEachUserInRole, Nothing)

        ' The provider's Integer result is returned unchanged after the cache call.
        Dim results As Integer = SiteProvider.GeneralData.InsertScheduleGroup(record)

        PurgeCacheItems("scheduleGroup")

        Return results

    End Function

    <DataObjectMethodAttribute(DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteScheduleGroupByID(ByVal ID As Integer) As Boolean
        ' Deletes by ID, then calls PurgeCacheItems with the same prefix as the other writes.
        Dim results As Boolean = SiteProvider.GeneralData.DeleteScheduleGroupByID(ID)

        PurgeCacheItems("scheduleGroup")

        Return results
    End Function

    <DataObjectMethod(DataObjectMethodType.Update, False)>
    Public Shared Function UpdateNextRunDate(ByVal nextRunDate As DateTime, ByVal groupID As Integer) As Boolean
        ' Purges the cached groups after the write, as the other writes do.
        Dim results As Boolean = SiteProvider.GeneralData.UpdateNextRunDateforGroups(nextRunDate, groupID)
        PurgeCacheItems("scheduleGroup")
        Return results
    End Function

#End Region

End Class
