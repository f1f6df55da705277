' Runs as a Windows service that, on each one-minute timer tick and only while the license check
' passes, finds report jobs that are due or were missed, runs them, runs scheduled groups of jobs,
' and once a day at a configured minute trims job history and old temporary files. OnTimer calls
' LookForMissedJobs, WatchDBForJobs, WatchForGroups and ScheduleHistoryCleanup in that order. The
' first two insert schedule history rows with a "Queued" status, and WatchDBForJobs then runs
' every row GetQueuedJobs returns, so missed jobs queued in a tick can run in that same tick.
' ExportJob and ExportAlertReport do the actual export and record each outcome as a log entry plus
' an updated history row. Group runs share the _mergedOutput dataset: it is cleared for each due
' group, filled by ExportJob, and read by MergeFilesAndSend, MailFromDataset and EmailGroupOutput
' to merge PDF output and mail it, while _timeDifference carries one tick's duration into the next
' tick's missed-job lookback.
Imports RSScheduler.Dorveno.Scheduler
Imports RSScheduler.Dorveno
Imports System.Text
Imports System.IO
Imports System.Net.Mail
Imports PdfSharp.Pdf.IO
Imports PdfSharp.Pdf
Imports System.ComponentModel
Imports System.Configuration

Namespace Global.RSScheduler
''' <summary>
''' The class is both the service and its host: Main hands an instance to ServiceBase.Run,
''' InitializeComponent creates the timer, the event log component and the background worker, and
''' the Handles clauses bind OnTimer and the worker handlers to those WithEvents fields. All job
''' work happens on timer ticks; the instance fields below keep state between the methods of one
''' tick and, for _timeDifference, between ticks.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class Service1

    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' The interval is 60000 ms, set in InitializeComponent. System.Timers.Timer raises Elapsed on
    ''' thread-pool threads and keeps raising it while enabled. A tick that takes longer than a
    ''' minute can therefore overlap the next one unless OnTimer disables the timer first, which it
    ''' does only when the StopTimerWhenRunningJobs setting is "1".
    ''' </summary>
    Protected WithEvents MyTimer As System.Timers.Timer

    Public Shared _outputFiles As ArrayList '_outputFiles isn't currently the file names, but path and file names. In 1.1, it could be just file names, as the output was always the Data/ScheduledOutput folder
    ''' <summary>
    ''' Per-group list of exported files, read through its Filename and Email columns and filled by
    ''' AddRow with the job ID. WatchForGroups clears it when a group is due, ExportJob appends a
    ''' row per export when called with isGroup True, and MergeFilesAndSend, MailFromDataset and
    ''' WatchForGroups read it afterwards. Because it is an instance field, those calls must run in
    ''' that order within one group for the right files to be sent.
    ''' </summary>
    Public _mergedOutput As Scheduler.MergedOutputDataset = New Scheduler.MergedOutputDataset
    ''' <summary>
    ''' How long LookForMissedJobs through ScheduleHistoryCleanup took on the last tick that
    ''' measured it. It is assigned only in the branch of OnTimer that stops the timer, so it stays
    ''' TimeSpan.Zero until such a tick completes. LookForMissedJobs reads its Minutes part on the
    ''' next tick to widen the missed-job lookback by that much.
    ''' </summary>
    Public _timeDifference As TimeSpan

    ''' <summary>
    ''' The numeric values line up with the OutputTypeID column that LookForMissedJobs reads. The
    ''' only use in this class is the Select Case there that turns the number into a file extension.
    ''' Undefined (0) and any number not listed fall through to an empty extension.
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

#Region " Designer Generated Code "

    ''' <summary>
    ''' Builds the components through InitializeComponent, which also sets the ServiceName that the
    ''' service control manager knows this service by.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base class is disposed even if disposing the component
        ' container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.EventLog1 = New System.Diagnostics.EventLog()
        Me.MyTimer = New System.Timers.Timer()
        Me.bkgrdRunReport = New System.ComponentModel.BackgroundWorker()
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MyTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'MyTimer
        '
        Me.MyTimer.Enabled = True
        Me.MyTimer.Interval = 60000
        '
        'bkgrdRunReport
        '
        Me.bkgrdRunReport.WorkerReportsProgress = True
        Me.bkgrdRunReport.WorkerSupportsCancellation = True
        '
        'Service1
        '
        Me.ServiceName = "Dorveno Scheduler 3.0"
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MyTimer, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    Friend WithEvents EventLog1 As System.Diagnostics.EventLog

    Friend WithEvents bkgrdRunReport As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Process entry point. ServiceBase.Run connects to the service control manager and blocks
    ''' until the service stops. From then on the manager calls OnStart, OnStop, OnPause and
    ''' OnContinue on the single Service1 instance created here. MTAThread makes the main thread a
    ''' multithreaded apartment.
    ''' </summary>
    <MTAThread()>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ''' <summary>
    ''' OnStart only logs and enables the timer, so no job work happens inside OnStart itself; all
    ''' of it is driven from OnTimer.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. This method should set things
        ' in motion so your service can do its work.

        EventLog.WriteEntry("Dorveno Scheduler started.", EventLogEntryType.Information)
        MyTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Disabling the timer stops new Elapsed events but does not interrupt a tick that is already
    ''' running on a thread-pool thread.
    ''' </summary>
    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        MyTimer.Enabled = False
        EventLog.WriteEntry("Dorveno Scheduler stopped. No scheduled reports will execute.", EventLogEntryType.Warning)
    End Sub

    ''' <summary>
    ''' Pause and continue only toggle the timer. Queued history rows stay in the table and are
    ''' still there for the first tick after OnContinue.
    ''' </summary>
    Protected Overrides Sub OnPause()
        EventLog.WriteEntry("Dorveno Scheduler paused.", EventLogEntryType.Information)
        MyTimer.Enabled = False
    End Sub

    Protected Overrides Sub OnContinue()
        EventLog.WriteEntry("Dorveno Scheduler continued.", EventLogEntryType.Information)
        MyTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' When the license check fails, a tick does nothing but log. Otherwise the four steps run in a
    ''' fixed order: LookForMissedJobs comes before WatchDBForJobs so that the missed jobs it queues
    ''' are in the queue WatchDBForJobs runs, WatchForGroups comes after the single jobs, and
    ''' cleanup runs last. Any exception that escapes these calls is caught at the bottom and
    ''' written to the RSLog with its stack trace, so the service process keeps running.
    ''' </summary>
    Protected Sub OnTimer(ByVal Source As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles MyTimer.Elapsed
        Try

            'Check for a valid license and that the trial period has not expired.

            Dim myLicense As Scheduler.LicenseManager = New Scheduler.LicenseManager

            ' This uses And, not AndAlso, so both license properties are read on every tick even
            ' when the first is False.
            If myLicense.IsLicensed And Not myLicense.TrialLicenseIsExpired Then

                ' When the setting is "1" ("1" is passed as the fallback value), the timer is
                ' stopped around the work and the elapsed time is measured. Any other value runs
                ' the same four steps with the timer left running. In that case the current time
                ' is taken separately for each of the two watch calls, and _timeDifference keeps
                ' its last value.
                If Scheduler.Common.ReadDorvenoConfig("StopTimerWhenRunningJobs", "1") = "1" Then
                    ' Captured once and passed to both WatchDBForJobs and WatchForGroups, so both
                    ' judge what is due against the same minute even if LookForMissedJobs takes a
                    ' while.
                    Dim startTime As Date = Date.Now
                    'Stop the scheduler so it won't kick off a scheduled report before missed jobs are complete or before previous Timer has completed.
                    MyTimer.Enabled = False

                    'LookForMissedJobs - before we kick off new scheduled jobs, look back to see if there were any missed jobs to run
                    Me.LookForMissedJobs()

                    'WatchDBForJobs - Check the scheduler history for jobs queued since this last check
                    Me.WatchDBForJobs(startTime)

                    'WatchForGroups - Check the scheduler groups table for groups queued
                    Me.WatchForGroups(startTime)

                    'ScheduleHistoryCleanup
                    Me.ScheduleHistoryCleanup()

                    Dim endTime As Date = Date.Now
                    ' Example: work starting at 10:00:05 and ending at 10:13:20 gives 00:13:15.
                    ' The next tick's LookForMissedJobs then sees Minutes = 13 and, with no
                    ' lookback setting, looks back 13 minutes instead of 10.
                    _timeDifference = endTime.Subtract(startTime)

                    If Common.IsTraceLogOn Then
                        Dim log As New RSLog
                        log.WriteComment("Starting Time for processing jobs: " & startTime.ToShortDateString & " " & startTime.ToShortTimeString)
                        log.WriteComment("Time to complete the processing of the jobs: " & _timeDifference.ToString)
                        log.Close()
                    End If

                    'Start the scheduler back up
                    MyTimer.Enabled = True
                Else

                    'LookForMissedJobs - before we kick off new scheduled jobs, look back to see if there were any missed jobs to run
                    Me.LookForMissedJobs()

                    'WatchDBForJobs - Check the scheduler history for jobs queued since this last check
                    Me.WatchDBForJobs(Now)

                    'WatchForGroups - Check the scheduler groups table for groups queued
                    Me.WatchForGroups(Now)

                    'ScheduleHistoryCleanup
                    Me.ScheduleHistoryCleanup()
                End If

            Else

                ' The two license messages come from independent checks, so one tick can log both.
                ' Nothing disables the timer here, so the message is written again on every tick
                ' until the license state changes.
                If Not myLicense.IsLicensed Then
                    Dim mystring As String = "You do not have a valid license to use this software." & vbCrLf & "Contact Dorveno to obtain a valid license."
                    Dim myLog As New Scheduler.RSLog
                    myLog.WriteComment(mystring)
                    myLog.Close()
                End If

                If myLicense.TrialLicenseIsExpired Then
                    Dim myLineOne As String = "Your 30 day trial license has expired." & vbCrLf & "Contact Dorveno to obtain a valid license."
                    Dim myLog As New Scheduler.RSLog
                    myLog.WriteComment(myLineOne)
                    myLog.Close()
                End If

            End If

        Catch ex As Exception
            ' Builds one multi-line log entry holding the exception message and stack trace.
            ' Nothing is retried within this tick.
            Dim msg As New StringBuilder
            msg.Append("Fatal error occured in the Dorveno Scheduler.")
            msg.Append(ControlChars.NewLine)
            msg.Append("The following exception occured: ")
            msg.Append(ex.Message)
            msg.Append(ControlChars.NewLine)
            msg.Append(ControlChars.NewLine)
            msg.Append("The following stack trace may be helpful to technical support:")
            msg.Append(ControlChars.NewLine)
            msg.Append(ControlChars.NewLine)
            msg.Append(ex.StackTrace)

            Dim myLog As New Scheduler.RSLog
            myLog.WriteComment(msg.ToString)
            myLog.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs at most once per day: only on a tick whose minute equals the configured
    ''' CleanupUtilityTime, and only when CleanupUtility is anything but "off". If no tick falls in
    ''' that minute, for instance because a long tick kept the timer stopped past it, cleanup waits
    ''' until the next day. The history pass (which also rewrites each job's next run date) and the
    ''' temp-file pass each catch and log their own exceptions, so one failing does not prevent the
    ''' other.
    ''' </summary>
    Private Sub ScheduleHistoryCleanup()
        Dim cleanup As Integer = 0
        Dim cleanupType As String = ""
        ' Rebuilds the current time from its short date and short time strings, which drops the
        ' seconds, so the equality test below is a same-minute test. Example: a tick at 00:58:37
        ' compares as 00:58 today, equal to the default cleanup time.
        Dim currentDate As Date = CDate(String.Format("{0} {1}", Now.ToShortDateString, Now.ToShortTimeString))

        Dim cleanupTime As String = Scheduler.Common.ReadDorvenoConfig("CleanupUtilityTime", "12:58 AM")
        ' A valid setting is normalised the same way, so "1:30:45 PM" becomes "1:30 PM" and still
        ' compares by minute. Anything CDate cannot parse falls back to 12:58 AM.
        If IsDate(cleanupTime) Then
            cleanupTime = CDate(cleanupTime).ToShortTimeString
        Else
            cleanupTime = "12:58 AM"
        End If

        Dim historyCleanupTime As Date = CDate(Now.ToShortDateString & " " & cleanupTime)

        If Scheduler.Common.ReadDorvenoConfig("CleanupUtility", "off") <> "off" Then
            If currentDate = historyCleanupTime Then
                If Scheduler.Common.IsTraceLogOn Then
                    Dim l As New Scheduler.RSLog
                    l.WriteComment("Running History Cleanup")
                    l.Close()
                End If

                Try
                    'Clean up the scheduler history
                    Dim jobList As List(Of Global.FenreNix.ScheduleJob) = Global.FenreNix.ScheduleJob.GetScheduleJobs
                    Dim historyDuration As Integer = Scheduler.Common.GetScheduleHistoryDuration
                    Dim historyType As String = Scheduler.Common.GetScheduleHistoryType

                    For Each jobItem As Global.FenreNix.ScheduleJob In jobList
                        cleanup = historyDuration
                        cleanupType = historyType

                        If jobItem.HistoryDuration > 0 Then
                            cleanup = jobItem.HistoryDuration
                        End If

                        If jobItem.HistoryType.Trim.Length > 0 Then
                            cleanupType = jobItem.HistoryType
                        End If

                        Dim deleteUpToDate As Date = Nothing
                        Dim deleteUpToItems As Integer = 0
                        Dim itemCount As Integer = 0

                        ' "items" keeps the first cleanup history rows, in the order
                        ' GetScheduleHistoryByJobID returns them, and deletes the rest. "days"
                        ' deletes rows that started more than cleanup days before now, and "off"
                        ' deletes nothing. A type that is none of the three still passes the test
                        ' below but matches no Case in the inner loop, so nothing is deleted.
                        Select Case cleanupType

                            Case "items"
                                deleteUpToItems = cleanup

                            Case "days"
                                deleteUpToDate = Now.AddDays(-cleanup)

                            Case "off"

                        End Select

                        If cleanupType <> "off" Then
                            Dim historyList As List(Of Global.FenreNix.ScheduleHistory) = Global.FenreNix.ScheduleHistory.GetScheduleHistoryByJobID(jobItem.ID)

                            For Each scheduleHistoryItem As Global.FenreNix.ScheduleHistory In historyList
                                Dim historyID As String = scheduleHistoryItem.HistoryID
                                Select Case cleanupType

                                    Case "items"
                                        itemCount = itemCount + 1

                                        ' Example: with a limit of 5 and eight history rows, rows
                                        ' 6, 7 and 8 are deleted. A limit of 0, which happens when
                                        ' neither the job nor the global setting gives a positive
                                        ' duration, deletes every row of the job.
                                        If itemCount > deleteUpToItems Then
                                            Global.FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(historyID)
                                        End If

                                    Case "days"
                                        If Not IsDBNull(scheduleHistoryItem.StartTime) Then
                                            ' Example: with a 30-day limit, deleteUpToDate is now
                                            ' minus 30 days, and any row that started before that
                                            ' moment is removed. Rows whose start time is DBNull
                                            ' are never removed by this rule.
                                            If scheduleHistoryItem.StartTime < deleteUpToDate Then
                                                Global.FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(historyID)
                                            End If
                                        End If

                                End Select
                            Next
                        End If

                        ' Runs for every job, including jobs whose cleanup type is "off", and
                        ' stores the job's NextScheduledRun value as its next run date.
                        Global.FenreNix.ScheduleJob.UpdateNextRunDate(jobItem.NextScheduledRun, jobItem.ID)
                    Next
                Catch ex As Exception
                    Common.LogExceptions(ex, "Error During History Cleanup", "ScheduleHistoryCleanup")
                End Try

                Try

                    'Clean up the Temp files
                    ' The temp files are "tmp*.rpt" and multiple "rstmp*.|ext|" files per job exported, where |ext| == xls/csv/pdf...
                    Dim strPath As String = String.Format("{0}\Data\ScheduledOutput\", ConfigurationManager.AppSettings("BasePath"))
                    Dim dirInfo As New DirectoryInfo(strPath)

                    ' The two patterns match names beginning with "tmp" and names beginning with
                    ' "rstmp". Neither pattern matches the other's files, so both lists are
                    ' needed.
                    Dim aryFileInfoTMP() As FileInfo = dirInfo.GetFiles("tmp*")
                    Dim aryFileInfoRSTMP() As FileInfo = dirInfo.GetFiles("rstmp*")
                    For Each tmpFileInfo As FileInfo In aryFileInfoTMP
                        ' Files created more than two days before now are deleted. An exception on
                        ' any file, such as one still held open, jumps to the Catch and leaves the
                        ' remaining files for the next day's run.
                        If tmpFileInfo.CreationTime < Now.AddDays(-2) Then
                            tmpFileInfo.Delete()
                        End If
                    Next
                    For Each rstmpFileInfo As FileInfo In aryFileInfoRSTMP
                        If rstmpFileInfo.CreationTime < Now.AddDays(-2) Then
                            rstmpFileInfo.Delete()
                        End If
                    Next

                Catch ex As Exception
                    Common.LogExceptions(ex, "Error During Temp File Cleanup", "ScheduleHistoryCleanup")
                End Try

                Dim outputFilePath As String = (String.Format("{0}\Data\ScheduledOutput\", ConfigurationManager.AppSettings("BasePath")))
                Dim dirInfoDelete As New DirectoryInfo(outputFilePath)
                Dim strExcludeFile As String

                For Each fileInfoDelete As FileInfo In dirInfoDelete.GetFiles
                    strExcludeFile = fileInfoDelete.Name
                Next

                If Scheduler.Common.IsTraceLogOn Then
                    Dim l As New Scheduler.RSLog
                    l.WriteComment("History Cleanup is Complete")
                    l.Close()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works in two halves. The first finds active jobs whose NextRunDate fell inside a lookback
    ''' window ending one minute ago, and queues each one that has no Running or Queued history row
    ''' so that WatchDBForJobs, which OnTimer calls next, can run it. The second takes the queued
    ''' on-demand history rows, marks them Running, and exports them straight away through ExportJob
    ''' or ExportAlertReport.
    ''' </summary>
    Private Sub LookForMissedJobs()
        Try
            If Scheduler.Common.IsTraceLogOn Then
                Dim l As New Scheduler.RSLog
                l.WriteComment("Starting LookForMissedJobs")
                l.WriteComment("Current Time: " & Date.Now.ToString)
                l.Close()
            End If

            ' ScheduleMissedJobsDuration is read as a number of minutes; with no value, the window
            ' defaults to ten minutes back. A value that CDbl cannot convert throws, and the Catch
            ' at the bottom then skips the whole method for this tick, on-demand jobs included.
            Dim missedJobDuration As String = Scheduler.Common.ReadDorvenoConfig("ScheduleMissedJobsDuration", "")
            Dim lookBackTime As Date = Date.Now.AddMinutes(-10)
            If Not String.IsNullOrEmpty(missedJobDuration) Then
                ' MinutesOfLookBack always ends up zero or negative: a setting of 30 and a setting
                ' of -30 both give -30.
                Dim MinutesOfLookBack As Double = CDbl(missedJobDuration) * -1
                If MinutesOfLookBack > 0 Then
                    MinutesOfLookBack = MinutesOfLookBack * -1
                End If
                ' The previous tick's duration wins when it is longer. Example: a setting of 15
                ' with a last run of 20 minutes gives 21 > 15, so the window starts 21 minutes
                ' back; with a last run of 3 minutes, 4 > 15 fails and the window starts 15
                ' minutes back. A negative setting such as -30 makes the comparison true for any
                ' duration, since the left side is at least 1.
                If _timeDifference.Minutes + 1 > CInt(missedJobDuration) Then
                    lookBackTime = DateTime.Now.AddMinutes((_timeDifference.Minutes + 1) * -1)
                Else
                    lookBackTime = DateTime.Now.AddMinutes(MinutesOfLookBack)
                End If

                If Scheduler.Common.IsTraceLogOn Then
                    Dim l As New Scheduler.RSLog
                    l.WriteComment("Config Setting is: " & missedJobDuration)
                    l.WriteComment("Lookback Time is: " & lookBackTime.ToString)
                    l.Close()
                End If
            Else
                ' Without a setting, the ten-minute default is widened only when the last measured
                ' tick took more than ten minutes.
                If _timeDifference.Minutes > 10 Then
                    lookBackTime = DateTime.Now.AddMinutes(_timeDifference.Minutes * -1)
                End If
            End If
            ' The window runs from lookBackTime up to one minute before now, so jobs due within
            ' the last minute are left out here. Both bounds are formatted by Common.FormatDate
            ' and concatenated into the SQL text.
            Dim lookbackSQL As String = "SELECT JobID, NextRunDate, OutputTypeID, FrequencyID FROM ScheduleJobs WHERE Active <> 0 AND (NextRunDate >= " & Scheduler.Common.FormatDate(lookBackTime, False) & " AND NextRunDate <= " & Scheduler.Common.FormatDate(Date.Now.AddMinutes(-1), False) & ")"
            Dim rdrMissedJobs As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader(lookbackSQL)

            If Scheduler.Common.IsTraceLogOn Then
                Dim l As New Scheduler.RSLog
                l.WriteComment("Lookback SQL: " & lookbackSQL)
                l.Close()
            End If

            While rdrMissedJobs.Read
                ' Opens a second reader for each missed job. Any Running or Queued history row for
                ' the job sets foundRunning, so a job that is running or already queued is not
                ' queued again here. The reader is closed before any insert for the job.
                Dim rdrCheckRunning As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader("SELECT Status FROM ScheduleHistory WHERE (JobID = " & rdrMissedJobs.Item("JobID") & " AND Status = 'Running') OR (JobID = " & rdrMissedJobs.Item("JobID") & " AND Status = 'Queued')")
                Dim foundRunning As Boolean = False

                While rdrCheckRunning.Read
                    foundRunning = True
                    If Scheduler.Common.IsTraceLogOn Then
                        Dim l As New Scheduler.RSLog
                        l.WriteComment("Missed Jobs: " & "Job ID (" & rdrMissedJobs.Item("JobID") & ") is already running or in the queue")
                        l.Close()
                    End If
                End While

                rdrCheckRunning.Close()

                If Not foundRunning Then
                    Dim historyID As String = Guid.NewGuid.ToString
                    Dim outputType As String = String.Empty
                    Dim outputTypeNum As Integer = 0
                    Dim frequencyNum As Integer = 0

                    If Not IsDBNull(rdrMissedJobs.Item("OutputTypeID")) Then
                        outputTypeNum = rdrMissedJobs.Item("OutputTypeID")
                    End If
                    If Not IsDBNull(rdrMissedJobs.Item("FrequencyID")) Then
                        frequencyNum = rdrMissedJobs.Item("FrequencyID")
                    End If

                    ' Maps the stored OutputTypeID to the extension recorded in history. Example:
                    ' 9 (ExcelData) gives "xlsx", Word, RichText and EditableRTF all give "rtf",
                    ' and Text and TabSeparated both give "txt". Zero, or a DBNull column, gives
                    ' an empty string.
                    Select Case outputTypeNum
                        Case ExportType.CrystalReport : outputType = "rpt"
                        Case ExportType.PDF : outputType = "pdf"
                        Case ExportType.Excel : outputType = "xls"
                        Case ExportType.CSV : outputType = "csv"
                        Case ExportType.Text : outputType = "txt"
                        Case ExportType.TabSeparated : outputType = "txt"
                        Case ExportType.Word : outputType = "rtf"
                        Case ExportType.ExcelData : outputType = "xlsx"
                        Case ExportType.RichText : outputType = "rtf"
                        Case ExportType.EditableRTF : outputType = "rtf"
                        Case Else : outputType = ""
                    End Select

                    ' The missed run is recorded with the job's own NextRunDate rather than the
                    ' current time, so the history shows the slot that was missed.
                    Global.FenreNix.ScheduleHistory.InsertScheduleHistoryQueue(historyID, rdrMissedJobs.Item("JobID"), outputType, "Queued", CDate(rdrMissedJobs.Item("NextRunDate")))
                    Global.FenreNix.ScheduleLog.InsertScheduleLog(rdrMissedJobs.Item("JobID"), historyID, "Queued", "Added missed job to the queue")

                    If Scheduler.Common.IsTraceLogOn Then
                        Dim l As New Scheduler.RSLog
                        l.WriteComment("Missed Job: " & "Job ID (" & rdrMissedJobs.Item("JobID") & ") has been added to the queue")
                        l.Close()
                    End If
                End If
            End While
            rdrMissedJobs.Close()

            ' On-demand requests are run here rather than left for WatchDBForJobs. The status
            ' string "QueuedOnDemand" is what makes ExportAlertReport stamp its new history rows
            ' with the current time instead of the job's NextRunDate.
            Dim scheduleHistoryOnDemandList As List(Of Global.FenreNix.ScheduleHistory) = Global.FenreNix.ScheduleHistory.GetQueuedOnDemandJobs
            If Scheduler.Common.IsTraceLogOn Then
                Dim l As New Scheduler.RSLog
                l.WriteComment("Queued On Demand Jobs Found: " & scheduleHistoryOnDemandList.Count.ToString)
                l.Close()
            End If
            For Each scheduleHistoryOnDemand As Global.FenreNix.ScheduleHistory In scheduleHistoryOnDemandList
                Global.FenreNix.ScheduleHistory.UpdateStatus(scheduleHistoryOnDemand.HistoryID, "Running")
                Global.FenreNix.ScheduleLog.InsertScheduleLog(scheduleHistoryOnDemand.JobID, scheduleHistoryOnDemand.HistoryID, "Running", "Starting queued on demand job")

                Dim status As String = "QueuedOnDemand"

                If Scheduler.Common.IsTraceLogOn Then
                    Dim l As New Scheduler.RSLog
                    l.WriteComment("Job set to run, Job ID: " & scheduleHistoryOnDemand.JobID)
                    l.Close()
                End If
                Dim scheduleJobOnDemand As Global.FenreNix.ScheduleJob = Global.FenreNix.ScheduleJob.GetScheduleJobByID(scheduleHistoryOnDemand.JobID)
                ' HistoryID is copied onto the job object because ExportJob and ExportAlertReport
                ' write their log and history updates against objJob.HistoryID.
                scheduleJobOnDemand.ActualStartDate = Date.Now
                scheduleJobOnDemand.HistoryID = scheduleHistoryOnDemand.HistoryID

                ' For a per-user job, the request's own history row is deleted and replaced by one
                ' new Running row per user in the job's role, and each export gets that user's ID.
                ' A role with no users leaves the request with no history row and nothing
                ' exported.
                If scheduleJobOnDemand.UseEachUserInRole Then
                    Dim rdrUser As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader(String.Format("SELECT Users.UserID FROM Users INNER JOIN UserRoles ON Users.UserID = UserRoles.UserID WHERE UserRoles.RoleID = {0}", scheduleJobOnDemand.RoleID))

                    Global.FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(scheduleHistoryOnDemand.HistoryID)

                    While rdrUser.Read
                        Dim userId As Integer = CInt(rdrUser("UserID"))
                        Dim historyID As String = Guid.NewGuid.ToString
                        scheduleJobOnDemand.HistoryID = historyID
                        ' Uses the job's FileExtension and NextRunDate for the new row, unlike the
                        ' missed-job insert above, which derives the extension from OutputTypeID.
                        Global.FenreNix.ScheduleHistory.InsertScheduleHistoryQueue(historyID, scheduleJobOnDemand.ID, scheduleJobOnDemand.FileExtension, "Running", scheduleJobOnDemand.NextRunDate)

                        If scheduleJobOnDemand.IsAlertReport Then
                            ExportAlertReport(scheduleJobOnDemand, status, userId)
                        Else
                            ExportJob(scheduleJobOnDemand, status, False, userId)
                        End If
                    End While

                    rdrUser.Close()

                Else
                    If scheduleJobOnDemand.IsAlertReport Then
                        ExportAlertReport(scheduleJobOnDemand, status)
                    Else
                        ExportJob(scheduleJobOnDemand, status, False)
                    End If
                End If
            Next
        Catch ex As Exception
            ' An exception here abandons the rest of both halves for this tick. Rows not yet
            ' reached keep their status in the table.
            Dim msg As New StringBuilder
            msg.Append("Error occured in Dorveno Scheduler. ")
            msg.Append(ControlChars.NewLine)
            msg.Append("The following exception occured in Dorveno Scheduler in the LookForMissedJobs method: ")
            msg.Append(ex.Message)
            msg.Append(ControlChars.NewLine)
            msg.Append(ControlChars.NewLine)
            msg.Append("The following stack trace may be helpful to technical support:")
            msg.Append(ControlChars.NewLine)
            msg.Append(ControlChars.NewLine)
            msg.Append(ex.StackTrace)

            Dim myLog As New Scheduler.RSLog
            myLog.WriteComment(msg.ToString)
            myLog.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Works in two passes. The first queues every job that GetScheduleJobsForScheduler returns for
    ''' startTime truncated to the minute. The second walks every row GetQueuedJobs returns, which
    ''' includes rows queued by the first pass and by LookForMissedJobs, and runs each one unless
    ''' IsJobRunningOrDuplicate says otherwise.
    ''' </summary>
    Private Sub WatchDBForJobs(ByVal startTime As Date)
        Try
            If Scheduler.Common.IsTraceLogOn Then
                Dim l As New Scheduler.RSLog
                l.WriteComment("Starting WatchDBForJobs")
                l.WriteComment("Current Time: " & startTime.ToString)
                l.Close()
            End If
            Dim scheduleJobList As List(Of Global.FenreNix.ScheduleJob)
            Dim scheduleHistoryList As List(Of Global.FenreNix.ScheduleHistory)
            ' Rebuilds startTime with the seconds set to zero by formatting year/month/day
            ' hour:minute:00 and parsing it back. Example: 14:07:42 becomes 14:7:00 on the same
            ' day; the hour is in 24-hour form, so no AM/PM is needed.
            scheduleJobList = Global.FenreNix.ScheduleJob.GetScheduleJobsForScheduler(CDate(startTime.Year & "/" & startTime.Month & "/" & startTime.Day & " " & startTime.Hour & ":" & startTime.Minute & ":00"))

            If Scheduler.Common.IsTraceLogOn Then
                Dim l As New Scheduler.RSLog
                l.WriteComment("Scheduled Jobs Found: " & scheduleJobList.Count.ToString)
                l.Close()
            End If
            For Each scheduleJob As Global.FenreNix.ScheduleJob In scheduleJobList
                Dim historyID As String = Guid.NewGuid.ToString
                ' Each due job gets a fresh history ID and is recorded with its NextRunDate, the
                ' slot it was due for.
                Global.FenreNix.ScheduleHistory.InsertScheduleHistoryQueue(historyID, scheduleJob.ID, scheduleJob.FileExtension, "Queued", scheduleJob.NextRunDate)
                Global.FenreNix.ScheduleLog.InsertScheduleLog(scheduleJob.ID, historyID, "Queued", "Added to queue; time to run")
            Next

            scheduleHistoryList = Global.FenreNix.ScheduleHistory.GetQueuedJobs
            If Scheduler.Common.IsTraceLogOn Then
                Dim l As New Scheduler.RSLog
                l.WriteComment("Queued Jobs Found: " & scheduleHistoryList.Count.ToString)
                l.Close()
            End If
            For Each scheduleHistory As Global.FenreNix.ScheduleHistory In scheduleHistoryList

                'Before we run a Crystal Report job, check if the job has been run since we pulled the list of jobs to run; if true, remove from queue
                If Scheduler.Common.IsJobRunningOrDuplicate(scheduleHistory.JobID) Then
                    Global.FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(scheduleHistory.HistoryID)
                    Global.FenreNix.ScheduleLog.InsertScheduleLog(scheduleHistory.JobID, scheduleHistory.HistoryID, "Complete", "This job has already run and was removed from the queue")
                    Global.FenreNix.ScheduleJob.UpdateNextRunDate(Global.FenreNix.ScheduleJob.GetScheduleJobByID(scheduleHistory.JobID).NextScheduledRun, scheduleHistory.JobID)
                Else

                    Dim scheduleJob As Global.FenreNix.ScheduleJob = Global.FenreNix.ScheduleJob.GetScheduleJobByID(scheduleHistory.JobID)
                    scheduleJob.HistoryID = scheduleHistory.HistoryID
                    ' The row is switched to Running before the export, so the missed-job check in
                    ' LookForMissedJobs, which looks for Running rows, finds it on an overlapping
                    ' tick.
                    Global.FenreNix.ScheduleHistory.UpdateStatus(scheduleHistory.HistoryID, "Running")
                    Dim status As String = "Queued"

                    If Scheduler.Common.IsTraceLogOn Then
                        Dim l As New Scheduler.RSLog
                        l.WriteComment("Job set to run, Job: " & scheduleJob.JobDescription & " (Job ID " & scheduleJob.ID & ")")
                        l.Close()
                    End If

                    ' The next run date is written before the export starts, so it is already
                    ' stored even when the export throws.
                    Global.FenreNix.ScheduleJob.UpdateNextRunDate(scheduleJob.NextScheduledRun, scheduleHistory.JobID)

                    ' Uses the same per-user expansion as LookForMissedJobs, plus one extra log
                    ' entry per user naming that user. That entry is written against the queued
                    ' row's history ID, while the export runs under the new row's ID.
                    If scheduleJob.UseEachUserInRole Then
                        Dim rdrUser As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader(String.Format("SELECT Users.UserID, Users.[User] FROM Users INNER JOIN UserRoles ON Users.UserID = UserRoles.UserID WHERE UserRoles.RoleID = {0}", scheduleJob.RoleID))

                        Global.FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(scheduleHistory.HistoryID)

                        While rdrUser.Read()
                            Dim userId As Integer = CInt(rdrUser("UserID"))
                            Dim historyID As String = Guid.NewGuid.ToString
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(scheduleJob.ID, scheduleHistory.HistoryID, "Running", "Running for User: " & rdrUser("User"))
                            scheduleJob.HistoryID = historyID
                            Global.FenreNix.ScheduleHistory.InsertScheduleHistoryQueue(historyID, scheduleJob.ID, scheduleJob.FileExtension, "Running", scheduleJob.NextRunDate)
                            If scheduleJob.IsAlertReport Then
                                ExportAlertReport(scheduleJob, status, userId)
                            Else
                                ExportJob(scheduleJob, status, False, userId)
                            End If
                        End While

                        rdrUser.Close()
                    Else
                        Global.FenreNix.ScheduleLog.InsertScheduleLog(scheduleJob.ID, scheduleHistory.HistoryID, "Running", "Changed to running")
                        If scheduleJob.IsAlertReport Then
                            ExportAlertReport(scheduleJob, status)
                        Else
                            ExportJob(scheduleJob, status, False)
                        End If
                    End If

                    ' Written only after all exports for this row have returned, and not for rows
                    ' removed as duplicates.
                    Global.FenreNix.ScheduleJob.UpdateLastExecutionDate(DateTime.Now, scheduleJob.ID)
                End If
            Next
        Catch ex As Exception
            ' One exception ends the pass. Rows not yet reached keep their Queued status in the
            ' table.
            Dim msg As New StringBuilder
            msg.Append("Error occured in Dorveno Scheduler. ")
            msg.Append(ControlChars.NewLine)
            msg.Append("The following exception occured in Dorveno Scheduler in the WatchDBForJobs method: ")
            msg.Append(ex.Message)
            msg.Append(ControlChars.NewLine)
            msg.Append(ControlChars.NewLine)
            msg.Append("The following stack trace may be helpful to technical support:")
            msg.Append(ControlChars.NewLine)
            msg.Append(ControlChars.NewLine)
            msg.Append(ex.StackTrace)
            msg.Append(ControlChars.NewLine)

            Dim myLog As New Scheduler.RSLog
            myLog.WriteComment(msg.ToString)
            myLog.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Each group gets ActualStartDate = startTime before IsTimeToRun decides whether it is due.
    ''' For a due group, the job exports fill _mergedOutput. The group's email settings then choose
    ''' between merging PDFs, mailing the files per recipient, or sending nothing, and the group's
    ''' last execution date is written last.
    ''' </summary>
    Private Sub WatchForGroups(ByVal startTime As Date)
        Try
            If Scheduler.Common.IsTraceLogOn Then
                Dim l As New Scheduler.RSLog
                l.WriteComment("Starting WatchForGroups")
                l.WriteComment("Current Time: " & Date.Now.ToString)
                l.Close()
            End If

            Dim groupList As List(Of Global.FenreNix.ScheduleGroup) = Global.FenreNix.ScheduleGroup.GetScheduleGroups
            For Each group As Global.FenreNix.ScheduleGroup In groupList
                group.ActualStartDate = startTime
                Dim gid As Integer = group.ID
                If Scheduler.Common.IsTraceLogOn Then
                    Dim l As New Scheduler.RSLog
                    l.WriteComment("GroupID Found: " & gid.ToString)
                    l.Close()
                End If

                If group.IsTimeToRun Then
                    If Scheduler.Common.IsTraceLogOn Then
                        'We write some debug output saying the group is set to run
                        Dim sb As New StringBuilder
                        sb.Append("Information about the Group Set to Run:")
                        sb.Append(ControlChars.NewLine)
                        sb.Append("Group: " & group.GroupDescription)
                        sb.Append(ControlChars.NewLine)
                        sb.Append("RoleID: " & group.RoleID.ToString)
                        sb.Append(ControlChars.NewLine)
                        sb.Append("Use Each User In Role: " & group.UseEachUserInRole.ToString)
                        sb.Append(ControlChars.NewLine)
                        sb.Append("Merge Output: " & group.IsOutputMerged.ToString)
                        sb.Append(ControlChars.NewLine)
                        Dim l As New Scheduler.RSLog
                        l.WriteComment(sb.ToString)
                        l.Close()
                    End If

                    'Clear the Merged Output Dataset
                    _mergedOutput.MergedOutputDS.Clear()

                    'We export each job, and if there is no Email set, we will merge if the merge group option is set
                    If group.RoleID > 0 AndAlso group.UseEachUserInRole Then

                        ' The role branch needs both a positive RoleID and UseEachUserInRole;
                        ' otherwise every job runs once with user ID 0. Here each user in the role
                        ' gets a full run of every job in the group, followed by that user's mail.
                        Dim rdrUsers As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader("SELECT Users.UserID, Users.Email FROM Users INNER JOIN UserRoles ON Users.UserID = UserRoles.UserID WHERE UserRoles.RoleID = " & group.RoleID)
                        While rdrUsers.Read
                            Dim userId As Integer = CInt(rdrUsers.Item("UserID"))

                            'We export out each job in the group for each user in the role
                            Dim rdrGetJobs As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader("SELECT JobID FROM ScheduleGroupJobs WHERE GroupID = " & gid)

                            While rdrGetJobs.Read()
                                Dim job As Global.FenreNix.ScheduleJob = Global.FenreNix.ScheduleJob.GetScheduleJobByID(CInt(rdrGetJobs.Item("JobID")))

                                'We need to set the IsEMailReport to false in order to get a merged output report
                                job.UseEachUserInRole = True
                                ' UseEachUserInRole is forced to True, whatever the job's own
                                ' setting, so ExportJob takes its per-user path and passes userId
                                ' on to the export.
                                job.IsEmailReport = False

                                'We must add it to the history table first, so that the subreports will have something to update
                                Dim historyID As String = Guid.NewGuid.ToString
                                job.HistoryID = historyID
                                Global.FenreNix.ScheduleHistory.InsertScheduleHistoryQueue(historyID, job.ID, job.FileExtension, "Queued", Date.Now)
                                Global.FenreNix.ScheduleLog.InsertScheduleLog(job.ID, historyID, "Running", "Time to run as part of a scheduled group")

                                ' Only the 'crystal report' path of ExportJob adds a row to
                                ' _mergedOutput. Other report types in a group are copied to the
                                ' output folder but are not merged or mailed by the group.
                                ExportJob(job, "Queued", True, userId, group.IsOutputMerged, group.RoleID)
                            End While
                            rdrGetJobs.Close()

                            'Check if we need to merge?
                            If group.IsEmailReport AndAlso group.IsOutputMerged Then
                                ' Merge-and-mail goes through MergeFilesAndSend with this user's
                                ' ID, while mail without merge sends every collected file in one
                                ' message. In both cases EmailGroupOutput looks up the user's
                                ' address, because the group has UseEachUserInRole set. A group
                                ' without email output sends nothing, and the files stay in the
                                ' output folder.
                                MergeFilesAndSend(group, userId)
                                'Else clause added to handle emailing of individual files to each user in a role.
                            ElseIf group.IsEmailReport Then
                                Dim filesToEmailList As New ArrayList
                                For Each dr As DataRow In _mergedOutput.MergedOutputDS.Tables(0).Rows
                                    filesToEmailList.Add(dr.Item("Filename"))
                                Next

                                EmailGroupOutput(group, filesToEmailList, "", userId)

                            End If
                        End While

                        rdrUsers.Close()

                    Else

                        'We export out each job in the group
                        Dim rdrGetJobs As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader("SELECT JobID FROM ScheduleGroupJobs WHERE GroupID = " & gid)

                        While rdrGetJobs.Read()
                            Dim jobID As Integer = CInt(rdrGetJobs.Item("JobID"))

                            'We must add it to the history table first, so that the subreports will have something to update
                            Dim historyID As String = Guid.NewGuid.ToString
                            Dim job As Global.FenreNix.ScheduleJob = Global.FenreNix.ScheduleJob.GetScheduleJobByID(jobID)
                            job.HistoryID = historyID
                            Global.FenreNix.ScheduleHistory.InsertScheduleHistoryQueue(historyID, job.ID, job.FileExtension, "Running", Date.Now)
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(job.ID, historyID, "Running", "Time to run as part of a scheduled group")

                            'We need to set the IsEMailReport to false in order to get a merged output report
                            job.IsEmailReport = False
                            ' Unlike the role branch, the history row starts as Running and user
                            ' ID 0 is passed.
                            ExportJob(job, "Running", True, 0, group.IsOutputMerged, group.RoleID)
                        End While

                        rdrGetJobs.Close()

                        'Check if we need to merge?
                        If group.IsEmailReport AndAlso group.IsOutputMerged Then
                            ' No user ID is passed here, so EmailGroupOutput mails no role user.
                            ' It sends to the SendMailTo list, and also to each row address when
                            ' MergeFilesAndSend finds emails in the rows.
                            MergeFilesAndSend(group)
                        ElseIf group.IsEmailReport Then

                            'Now we check rows in the MergedOutputDataSet, if there is at least one record with an email address, then we  
                            ' want to email all files associated with an address, i.e. send one email with a file per report per person requested to
                            ' recieve it
                            'If the SendMailTo field in the group is set, send the output to each addresss
                            ' This applies to both merged and unmerged output as we will just email each file

                            'Table that has Filename, ScheduleJobID, Email
                            If group.SendMailTo.Trim.Length > 0 Then
                                Dim filesToEmailList As New ArrayList
                                For Each dr As DataRow In _mergedOutput.MergedOutputDS.Tables(0).Rows
                                    filesToEmailList.Add(dr.Item("Filename"))
                                Next

                                ' Sends all collected files in one message to the SendMailTo list.
                                ' Rows that carry an email address are handled separately below,
                                ' so a file can reach both the list and its own address.
                                EmailGroupOutput(group, filesToEmailList, "", 0)
                            End If

                            'Email each file that has a email address in the Merged output or table
                            Dim emailAddressFound As Boolean = False
                            For Each dr As DataRow In _mergedOutput.MergedOutputDS.Tables(0).Rows
                                If dr.Item("Email").ToString.Trim.Length > 0 Then
                                    emailAddressFound = True
                                    Exit For
                                End If
                            Next

                            If emailAddressFound Then
                                ' MailFromDataset sends each address its own files. Each of its
                                ' calls to EmailGroupOutput also mails the SendMailTo list again
                                ' when that list is set.
                                MailFromDataset(group)
                            End If

                        End If

                    End If

                    ' Stamped only for groups that were due, after all exports and mail for the
                    ' group have returned.
                    Global.FenreNix.ScheduleGroup.UpdateLastExecutionDate(gid, DateTime.Now)

                End If
            Next
        Catch ex As Exception
            ' One failing group ends the pass for the groups after it; their IsTimeToRun is
            ' checked again on the next tick.
            Dim msg As New StringBuilder
            msg.Append("Error occured in Dorveno Scheduler. ")
            msg.Append("The following exception occured in Dorveno Scheduler in the WatchForGroups method: ")
            msg.Append(ex.Message)
            msg.Append(ControlChars.NewLine)
            msg.Append(ControlChars.NewLine)
            msg.Append("The following stack trace may be helpful to technical support:")
            msg.Append(ControlChars.NewLine)
            msg.Append(ControlChars.NewLine)
            msg.Append(ex.StackTrace)

            Dim myLog As New Scheduler.RSLog
            myLog.WriteComment(msg.ToString)
            myLog.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds one message with the group's sender, subject and body, plus one attachment per listed
    ''' file that exists. It then sends that message to up to three kinds of recipient in turn: the
    ''' role user given by UserIDInRole, the group's SendMailTo list, and the email argument. The
    ''' same message object is reused, To is cleared before each send, and each send has its own Try
    ''' so one failure does not stop the others.
    ''' </summary>
    Private Sub EmailGroupOutput(ByVal objGroup As Global.FenreNix.ScheduleGroup, ByVal outputFiles As ArrayList, ByVal email As String, ByVal UserIDInRole As Integer)

        'Message object
        Using mailMessage As New MailMessage

            If Scheduler.Common.IsTraceLogOn Then
                Dim l As New Scheduler.RSLog
                l.WriteComment("EmailGroupOutput: Setting the From, Subject and Body")
                l.Close()
            End If

            ' Comparing a String with <> Nothing treats Nothing and "" alike, so an empty MailFrom
            ' is skipped too. The From address is then left to SmtpClient, which takes it from the
            ' mailSettings configuration.
            If objGroup.MailFrom <> Nothing Then
                mailMessage.From = New MailAddress(objGroup.MailFrom)
            End If
            If objGroup.MailSubject IsNot Nothing Then
                mailMessage.Subject = objGroup.MailSubject
            End If

            If objGroup.MailBody IsNot Nothing Then
                mailMessage.Body = objGroup.MailBody
            End If

            ' Bodies are sent as HTML; Encoding.Default is the machine's ANSI code page.
            mailMessage.IsBodyHtml = True
            mailMessage.BodyEncoding = System.Text.Encoding.Default

            If Scheduler.Common.IsTraceLogOn Then
                Dim l As New Scheduler.RSLog
                l.WriteComment("EmailGroupOutput: Adding the Attachments")
                l.Close()
            End If

            For Each fileToBeAttached As String In outputFiles
                Dim newFile As FileInfo = New FileInfo(fileToBeAttached)
                ' Missing files are skipped without a log entry, so a message can go out with
                ' fewer attachments, or none at all.
                If newFile.Exists Then
                    mailMessage.Attachments.Add(New Attachment(newFile.FullName))
                End If
            Next

            ' The parameterless SmtpClient reads host, port and credentials from the application's
            ' mailSettings configuration. Disposing the message at the end of the outer Using also
            ' releases the attachment files.
            Using smtpClient As New SmtpClient

                'Send to each user in the group's role
                If objGroup.UseEachUserInRole Then
                    Dim sendToAddress As String = ""

                    ' UserIDInRole 0 skips the lookup, so in this branch group runs without a user
                    ' mail nobody. If the query returns more than one row, the last non-null email
                    ' wins.
                    If UserIDInRole > 0 Then
                        Dim rdrUsers As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader("SELECT Users.Email FROM Users WHERE Users.UserID = " & UserIDInRole)
                        While rdrUsers.Read
                            If Not IsDBNull(rdrUsers("Email")) Then
                                sendToAddress = rdrUsers("Email")
                            End If
                        End While
                        rdrUsers.Close()
                    End If

                    If sendToAddress.Length > 0 Then
                        If Scheduler.Common.IsTraceLogOn Then
                            Dim l As New Scheduler.RSLog
                            l.WriteComment("Emailing Report To: " & sendToAddress)
                            l.Close()
                        End If

                        'Clear the recipient addresses, and add the current address
                        Try
                            mailMessage.To.Clear()
                            mailMessage.To.Add(sendToAddress)
                            smtpClient.Send(mailMessage)
                        Catch ex As Exception
                            Dim msg As New StringBuilder
                            msg.Append("Error occured in the Dorveno Scheduler, sending email.")
                            msg.Append(ControlChars.NewLine)
                            msg.Append("The following exception occured: ")
                            msg.Append(ex.Message)
                            msg.Append(ControlChars.NewLine)
                            msg.Append(ControlChars.NewLine)
                            msg.Append("The following stack trace may be helpful to technical support:")
                            msg.Append(ControlChars.NewLine)
                            msg.Append(ControlChars.NewLine)
                            msg.Append(ex.StackTrace)

                            Dim myLog As New Scheduler.RSLog
                            myLog.WriteComment(msg.ToString)
                            myLog.Close()
                        End Try
                    End If
                End If

                If objGroup.SendMailTo.Trim.Length > 0 Then
                    ' One-at-a-time mode splits the list on semicolons and sends a separate
                    ' message to each address, skipping entries of one character or less after
                    ' trimming. Example: three entries where the middle one is a single space
                    ' yield two sends.
                    If Scheduler.Common.IsSendEmailOneAtATimeOn Then

                        Dim addresses() As String
                        addresses = objGroup.SendMailTo.Split(";"c)
                        For Each potentialEmailAddress As String In addresses
                            If potentialEmailAddress.Trim.Length > 1 Then
                                If Scheduler.Common.IsTraceLogOn Then
                                    Dim l As New Scheduler.RSLog
                                    l.WriteComment("Emailing Report To: " & potentialEmailAddress)
                                    l.Close()
                                End If

                                'Clear the recipient addresses, and add the current address
                                Try
                                    mailMessage.To.Clear()
                                    mailMessage.To.Add(potentialEmailAddress)
                                    ' Rewind the attachments: an earlier send read them to their end
                                    For Each a As Attachment In mailMessage.Attachments
                                        a.ContentStream.Position = 0
                                    Next
                                    smtpClient.Send(mailMessage)
                                Catch ex As Exception
                                    Dim msg As New StringBuilder
                                    msg.Append("Error occured in the Dorveno Scheduler, sending email.")
                                    msg.Append(ControlChars.NewLine)
                                    msg.Append("The following exception occured: ")
                                    msg.Append(ex.Message)
                                    msg.Append(ControlChars.NewLine)
                                    msg.Append(ControlChars.NewLine)
                                    msg.Append("The following stack trace may be helpful to technical support:")
                                    msg.Append(ControlChars.NewLine)
                                    msg.Append(ControlChars.NewLine)
                                    msg.Append(ex.StackTrace)

                                    Dim myLog As New Scheduler.RSLog
                                    myLog.WriteComment(msg.ToString)
                                    myLog.Close()
                                End Try
                            End If
                        Next potentialEmailAddress

                    Else

                        Dim sendToAddress As String = ""

                        If Not String.IsNullOrWhiteSpace(objGroup.SendMailTo) Then
                            ' Otherwise the semicolons become commas, so MailAddressCollection.Add
                            ' parses the whole list and one message goes to everyone. Example:
                            ' "A;B" becomes "A,B", giving two To recipients in a single send.
                            sendToAddress = objGroup.SendMailTo.Replace(";", ",")
                        End If

                        If sendToAddress.Trim.Length > 0 Then
                            If Scheduler.Common.IsTraceLogOn Then
                                Dim l As New Scheduler.RSLog
                                l.WriteComment("Emailing Report To: " & sendToAddress)
                                l.Close()
                            End If

                            'Clear the recipient addresses, and add the current address
                            Try
                                mailMessage.To.Clear()
                                mailMessage.To.Add(sendToAddress)
                                ' Rewind the attachments: an earlier send read them to their end
                                For Each a As Attachment In mailMessage.Attachments
                                    a.ContentStream.Position = 0
                                Next
                                smtpClient.Send(mailMessage)
                            Catch ex As Exception
                                Dim msg As New StringBuilder
                                msg.Append("Error occured in the Dorveno Scheduler, sending email.")
                                msg.Append(ControlChars.NewLine)
                                msg.Append("The following exception occured: ")
                                msg.Append(ex.Message)
                                msg.Append(ControlChars.NewLine)
                                msg.Append(ControlChars.NewLine)
                                msg.Append("The following stack trace may be helpful to technical support:")
                                msg.Append(ControlChars.NewLine)
                                msg.Append(ControlChars.NewLine)
                                msg.Append(ex.StackTrace)

                                Dim myLog As New Scheduler.RSLog
                                myLog.WriteComment(msg.ToString)
                                myLog.Close()
                            End Try
                        Else
                            Dim myLog As New Scheduler.RSLog
                            myLog.WriteComment("There were no email addresses entered for Group: " & objGroup.GroupDescription & " (ID: " & objGroup.ID & ")")
                            myLog.Close()
                        End If
                    End If
                End If

                'Now, email the user if one has been passed to the function
                If email.Trim.Length > 0 Then
                    If Scheduler.Common.IsTraceLogOn Then
                        Dim l As New Scheduler.RSLog
                        l.WriteComment("Emailing Report To: " & email)
                        l.Close()
                    End If

                    'Clear the recipient addresses, and add the current address
                    Try
                        mailMessage.To.Clear()
                        mailMessage.To.Add(email)
                        smtpClient.Send(mailMessage)
                    Catch ex As Exception
                        Dim msg As New StringBuilder
                        msg.Append("Error occured in the Dorveno Scheduler, sending email.")
                        msg.Append(ControlChars.NewLine)
                        msg.Append("The following exception occured: ")
                        msg.Append(ex.Message)
                        msg.Append(ControlChars.NewLine)
                        msg.Append(ControlChars.NewLine)
                        msg.Append("The following stack trace may be helpful to technical support:")
                        msg.Append(ControlChars.NewLine)
                        msg.Append(ControlChars.NewLine)
                        msg.Append(ex.StackTrace)

                        Dim myLog As New Scheduler.RSLog
                        myLog.WriteComment(msg.ToString)
                        myLog.Close()
                    End Try
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Sorts the merged-output view by Email so rows for the same address sit together. It then
    ''' walks the view and sends each run of equal addresses one message holding that run's files.
    ''' Example: rows (A, f1), (A, f2), (B, f3) give one message with f1 and f2 to A, then one with
    ''' f3 to B from the call after the loop. Rows with a blank email sort first and form their own
    ''' run, which is passed on with an empty address.
    ''' </summary>
    Private Sub MailFromDataset(ByVal objGroup As Global.FenreNix.ScheduleGroup)

        Dim myview As DataView = _mergedOutput.MergedOutputDataView
        myview.Sort = "Email"

        Dim emailAddressFound As Boolean = False
        For Each drv As DataRowView In myview
            If drv("Email").ToString.Trim.Length > 0 Then
                emailAddressFound = True
                Exit For
            End If
        Next

        Dim fileName As String = ""
        Dim fileList As New ArrayList
        If emailAddressFound Then

            ' Indexing row 0 is safe, because emailAddressFound is True only when the view has at
            ' least one row.
            Dim uniqueEmail As String = myview.Item(0)("Email").ToString.Trim
            For Each drv As DataRowView In myview
                If uniqueEmail = drv("Email").ToString.Trim Then
                    'Add filename to arraylist
                    fileName = drv("Filename").ToString
                    If fileName.Trim.Length > 0 Then fileList.Add(fileName)
                Else
                    'Email all the files in the arraylist
                    If (fileList.Count > 0) Then
                        EmailGroupOutput(objGroup, fileList, uniqueEmail, 0)
                    End If
                    fileList.Clear()

                    'Change to new email
                    uniqueEmail = drv("Email").ToString
                    'Add filename to arraylist
                    fileName = drv("Filename").ToString
                    If fileName.Trim.Length > 0 Then fileList.Add(fileName)
                End If
            Next

            'Email remaining files from last iteration through the loop
            If (fileList.Count > 0) Then
                EmailGroupOutput(objGroup, fileList, uniqueEmail, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Merges the PDF output of a group run into one or more PDF files with PdfSharp and mails each
    ''' one through EmailGroupOutput. When any row has an email address, the view is sorted by Email
    ''' and one merged file is built and sent per run of equal addresses, as in MailFromDataset.
    ''' Otherwise all files go into a single merged file, sent with no explicit address. A row whose
    ''' file cannot be opened as a PDF makes PdfReader.Open throw, which ends the calling
    ''' WatchForGroups pass.
    ''' </summary>
    Private Sub MergeFilesAndSend(ByVal objGroup As Global.FenreNix.ScheduleGroup, Optional ByVal userID As Integer = 0)
        Dim mergedFileName As String = ""

        ' Example of the name built below: a GroupDescription of "Sales/East" becomes
        ' "Sales_East". A Nothing description gives a name that is just "_" followed by the
        ' timestamp.
        Dim timestamp As String = DateTime.Now.ToString("yyyy_MM_dd HHmmssff")
        ' GroupDescription, with characters invalid in file names replaced, becomes part of the
        ' path. The timestamp runs down to hundredths of a second.
        mergedFileName = String.Format("{0}\Data\ScheduledOutput\{1}_{2}.pdf", ConfigurationManager.AppSettings("BasePath"), String.Join("_", If(objGroup.GroupDescription, "").Split(Path.GetInvalidFileNameChars())), timestamp)

        If Scheduler.Common.IsTraceLogOn Then
            Dim l As New Scheduler.RSLog
            l.WriteComment("Merged Files Name: " & mergedFileName)
            l.WriteComment("User ID: " & userID)
            l.Close()
        End If

        Dim outputDoc As New PdfSharp.Pdf.PdfDocument
        Dim pageCount As Integer = 0

        Dim myview As DataView = _mergedOutput.MergedOutputDataView
        myview.Sort = "Email"

        Dim emailAddressFound As Boolean = False
        For Each drv As DataRowView In myview
            If drv("Email").ToString.Trim.Length > 0 Then
                emailAddressFound = True
                Exit For
            End If
        Next

        Dim fileName As String = ""
        If emailAddressFound Then

            Dim uniqueEmail As String = myview.Item(0)("Email").ToString.Trim

            For Each drv As DataRowView In myview
                If uniqueEmail = drv("Email").ToString.Trim Then
                    'Add the pages of the file to the merged document
                    fileName = drv("Filename").ToString
                    If fileName.Trim.Length > 0 Then
                        ' Import mode is what PdfSharp requires for pages that are added to
                        ' another document. pageCount decides later whether there is anything to
                        ' save.
                        Dim inputDocument As PdfDocument = PdfReader.Open(fileName, PdfDocumentOpenMode.Import)
                        For idx = 0 To inputDocument.PageCount - 1
                            Dim inputPage As PdfPage = inputDocument.Pages(idx)
                            outputDoc.AddPage(inputPage)
                            pageCount = pageCount + 1
                        Next
                    End If
                Else

                    ' At a change of address, the pages gathered so far are saved and sent to the
                    ' previous address. A new document and a new timestamped name are then
                    ' started, and the current row's file begins the next batch.
                    If (pageCount > 0) Then
                        'Create new file from report list
                        outputDoc.Save(mergedFileName)

                        'Add file to the output list to be sent
                        Dim files As New ArrayList
                        files.Add(mergedFileName)
                        ' userID is passed with every batch, so in the role branch of
                        ' WatchForGroups the role user also receives each address's merged file.
                        EmailGroupOutput(objGroup, files, uniqueEmail, userID)
                    End If

                    'Set up for next Email
                    outputDoc = New PdfSharp.Pdf.PdfDocument
                    timestamp = DateTime.Now.ToString("yyyy_MM_dd HHmmssff")
                    mergedFileName = String.Format("{0}\Data\ScheduledOutput\{1}_{2}.pdf", ConfigurationManager.AppSettings("BasePath"), String.Join("_", If(objGroup.GroupDescription, "").Split(Path.GetInvalidFileNameChars())), timestamp)
                    pageCount = 0
                    uniqueEmail = drv("Email").ToString
                    fileName = drv("Filename").ToString
                    If fileName.Trim.Length > 0 Then
                        Dim inputDocument As PdfDocument = PdfReader.Open(fileName, PdfDocumentOpenMode.Import)
                        For idx = 0 To inputDocument.PageCount - 1
                            Dim inputPage As PdfPage = inputDocument.Pages(idx)
                            outputDoc.AddPage(inputPage)
                            pageCount = pageCount + 1
                        Next
                    End If
                End If
            Next

            ' Sends the last batch, since the loop never reaches a change of address after it.
            If (pageCount > 0) Then
                'Create new file from report list
                outputDoc.Save(mergedFileName)

                'Add file to the output list to be sent
                Dim files As New ArrayList
                files.Add(mergedFileName)
                EmailGroupOutput(objGroup, files, uniqueEmail, userID)
            End If

        Else

            'We must use the MergedOutputDataset to be able to email it to the address of the user in the role
            'Otherwise, we can just use the Output files
            For Each drv As DataRowView In myview
                ' No row has an address, so every file goes into one document, which is sent to
                ' the role user, if any, and to the SendMailTo list.
                fileName = drv("Filename").ToString
                If fileName.Trim.Length > 0 Then
                    Dim inputDocument As PdfDocument = PdfReader.Open(fileName, PdfDocumentOpenMode.Import)
                    For idx = 0 To inputDocument.PageCount - 1
                        Dim inputPage As PdfPage = inputDocument.Pages(idx)
                        outputDoc.AddPage(inputPage)
                        pageCount = pageCount + 1
                    Next
                End If
            Next

            If (pageCount > 0) Then
                'Create new file from report list
                outputDoc.Save(mergedFileName)

                'Add file to the output list to be sent
                Dim files As New ArrayList
                files.Add(mergedFileName)
                EmailGroupOutput(objGroup, files, "", userID)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Exports one job and records the outcome. The "crystal report" type has three modes: one
    ''' export per row of an external parameter query, one export for the user passed in when the
    ''' job is per-user, and a plain export. Each mode ends with a log entry, UpdateAfterCompletion
    ''' on the job's current HistoryID and, for group runs, a row in _mergedOutput. Any other report
    ''' type is copied from its report folder to the output folder, optionally emailed and copied to
    ''' an unmanaged location, and never adds a _mergedOutput row.
    ''' </summary>
    Private Sub ExportJob(ByVal objJob As Global.FenreNix.ScheduleJob, ByVal status As String, ByVal isGroup As Boolean, Optional ByVal UserID As Integer = 0, Optional ByVal MergeOutput As Boolean = False, Optional ByVal RoleIDOverride As Integer = 0)
        ' The type is lower-cased, so "Crystal Report" in any casing takes this branch.
        Dim objType As String = objJob.Report.ReportType.ToLower

        If objType = "crystal report" Then
            'The external params must be processed after the history is added;
            'treating it same as parameters which are set with PopulateSubReportHistory

            Dim externalParamEnabled As String
            Dim bIsProcessed As Boolean = False
            externalParamEnabled = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(objJob.ID, "ExternalParamEnabled")
            ' CBool accepts "True"/"False" or a number. Any other text throws here, outside the
            ' inner Try, so the exception goes to the caller's handler and nothing is exported for
            ' the job.
            If externalParamEnabled.Trim.Length > 0 AndAlso CBool(externalParamEnabled) Then
                Dim externalParamConnectionID As String = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(objJob.ID, "ExternalParamConnectionID")
                Dim externalParamSQL As String = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(objJob.ID, "ExternalParamSQL")

                ' Both the connection ID and the SQL must be non-blank. If either is missing,
                ' bIsProcessed stays False and the normal paths below run instead.
                If externalParamConnectionID.Trim.Length > 0 AndAlso externalParamSQL.Trim.Length > 0 Then
                    bIsProcessed = True
                    Dim ds As DataSet = Nothing

                    Dim ExternalParam1 As String
                    Dim ExternalParam2 As String
                    Dim ExternalParam3 As String
                    Dim ExternalParamsEmail As String
                    Dim ExternalParamsStaticEmail As String

                    Dim strConnection As String = Global.FenreNix.DataConnection.BuildConnectString(CInt(externalParamConnectionID))
                    Dim strType As String = Global.FenreNix.DataConnection.GetProviderType(CInt(externalParamConnectionID))

                    Try
                        ' The incoming history row is deleted, and one new row is created per
                        ' result row. A query that returns no rows therefore leaves the job with
                        ' no history row at all.
                        Global.FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(objJob.HistoryID)
                        ExternalParam1 = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(objJob.ID, "ExternalParam1")
                        ExternalParam2 = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(objJob.ID, "ExternalParam2")
                        ExternalParam3 = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(objJob.ID, "ExternalParam3")
                        ExternalParamsEmail = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(objJob.ID, "ExternalParamEmail")
                        ExternalParamsStaticEmail = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(objJob.ID, "ExternalParamStaticEmail")

                        ' Only "OLEDB" and "ODBC" providers are handled. Any other type leaves ds
                        ' as Nothing, so ds.Tables then throws and the Catch below logs the
                        ' failure.
                        If strType = "OLEDB" Then
                            ds = Global.FenreNix.GeneralSQL.GetDataSetOleDb(strConnection, externalParamSQL)
                        ElseIf strType = "ODBC" Then
                            ds = Global.FenreNix.GeneralSQL.GetDataSetODBC(strConnection, externalParamSQL)
                        End If

                        ' Each result row is one export. The parameter options name columns of the
                        ' result; a name that is not a column makes dr.Item throw, which ends the
                        ' loop through the Catch and leaves later rows unexported. DBNull values
                        ' become "".
                        For Each dr As DataRow In ds.Tables(0).Rows
                            'A history record must be exist before the subreports can update, 
                            'so the history is added before the subreports are run
                            Dim historyID As String = Guid.NewGuid.ToString
                            objJob.HistoryID = historyID
                            Global.FenreNix.ScheduleHistory.InsertScheduleHistoryQueue(historyID, objJob.ID, objJob.FileExtension, "Running", objJob.NextRunDate)

                            'Moved the export out here so the appropriate information is passed to the report
                            Dim export As CrystalReportExport = New CrystalReportExport(objJob)
                            export.IsExternalParamsEnabled = True
                            If ExternalParam1.Length > 0 Then
                                export.ExternalParams1Name = ExternalParam1
                                export.ExternalParams1Value = CStr(IIf(IsDBNull(dr.Item(ExternalParam1)), "", dr.Item(ExternalParam1).ToString))
                            End If
                            If ExternalParam2.Length > 0 Then
                                export.ExternalParams2Name = ExternalParam2
                                export.ExternalParams2Value = CStr(IIf(IsDBNull(dr.Item(ExternalParam2)), "", dr.Item(ExternalParam2).ToString))
                            End If
                            If ExternalParam3.Length > 0 Then
                                export.ExternalParams3Name = ExternalParam3
                                export.ExternalParams3Value = CStr(IIf(IsDBNull(dr.Item(ExternalParam3)), "", dr.Item(ExternalParam3).ToString))
                            End If
                            If ExternalParamsEmail.Length > 0 Then
                                export.ExternalParamsEmail = CStr(IIf(IsDBNull(dr.Item(ExternalParamsEmail)), "", dr.Item(ExternalParamsEmail).ToString))
                            End If
                            If ExternalParamsStaticEmail.Length > 0 Then
                                export.ExternalParamsStaticEmail = ExternalParamsStaticEmail
                            End If

                            ' This is the EmailOutput rule used by all three crystal report modes:
                            ' the export never mails when the group merges output or the job is
                            ' not an email report, and mails otherwise.
                            If MergeOutput Then
                                export.EmailOutput = False
                            Else
                                If objJob.IsEmailReport = False Then
                                    export.EmailOutput = False
                                Else
                                    export.EmailOutput = True
                                End If
                            End If

                            export.DoExport()

                            ' There are three outcomes. Saved output is "Success", and output
                            ' flagged not to save is "Success, but not saved" with "Not Sent"
                            ' recorded as the recipients. Anything else is "Failed" and also
                            ' triggers EmailFailedJobMessage.
                            If export.WasExported Then
                                If export.SaveOutput = True Then

                                    Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "Scheduled Job has Completed")

                                    Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, "Success", export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime, export.SendMailTo, export.ScheduleJobMessage)
                                Else

                                    Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "Scheduled Job has Completed, but was flagged to not save the output")

                                    Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, "Success, but not saved", export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime, "Not Sent", export.ScheduleJobMessage)
                                End If
                            Else

                                Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Failed", "Check the history for the reason for the failure")

                                Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, "Failed", export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime, export.SendMailTo, export.ScheduleJobMessage)
                                Scheduler.Common.EmailFailedJobMessage(objJob, export.ScheduleJobMessage)
                            End If

                            ' The row carries this result row's email, which is what
                            ' MergeFilesAndSend and MailFromDataset group by, so each recipient
                            ' gets only the files made for them.
                            If isGroup Then _mergedOutput.AddRow(0, objJob.ID, export.DestinationFileName, export.ExternalParamsEmail)
                        Next
                    Catch ex As Exception
                        ' Deletes the history row most recently assigned to objJob.HistoryID, so
                        ' the failure remains only in the schedule log, written against that ID.
                        Global.FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(objJob.HistoryID)
                        Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Failed", ex.Message)
                        Scheduler.Common.LogExceptions(ex, "ExportJob", "ExportJob")
                    End Try
                End If
            End If
            If bIsProcessed = False Then
                If objJob.UseEachUserInRole Then
                    Dim export As CrystalReportExport = New CrystalReportExport(objJob)
                    export.UserIDFromRole = UserID
                    If MergeOutput Then
                        export.EmailOutput = False
                    Else
                        If objJob.IsEmailReport = False Then
                            export.EmailOutput = False
                        Else
                            export.EmailOutput = True
                        End If
                    End If
                    ' The override is applied only if the Roles table has that ID; otherwise
                    ' export.RoleID keeps whatever value it had after construction.
                    If RoleIDOverride > 0 Then
                        Dim rdrGroups As IDataReader = Global.FenreNix.GeneralSQL.GetDataReader("SELECT RoleID FROM Roles WHERE RoleID = " & RoleIDOverride)
                        If rdrGroups.Read Then
                            export.RoleID = CInt(rdrGroups("RoleID"))
                        End If
                        rdrGroups.Close()
                    End If
                    export.DoExport()
                    ' Set on the in-memory job object only; this method does not write it to the
                    ' database.
                    objJob.LastExecutionDate = DateTime.Now
                    If export.WasExported Then
                        If export.SaveOutput = True Then
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "The schedule job has completed")
                            Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, "Success", export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime, export.SendMailTo, export.ScheduleJobMessage)
                        Else
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "Scheduled Job has Completed, but was flagged to not save the output")
                            Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, "Success, but not saved", export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime, "Not Sent", export.ScheduleJobMessage)
                        End If
                    Else
                        Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Failed", "Check the history for the reason for the failure")
                        Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, "Failed", export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime, export.SendMailTo, export.ScheduleJobMessage)
                        Scheduler.Common.EmailFailedJobMessage(objJob, export.ScheduleJobMessage)
                    End If
                    ' Per-user exports add their file with a blank email, so mail for them goes by
                    ' user ID or SendMailTo rather than by row address.
                    If isGroup = True Then _mergedOutput.AddRow(0, objJob.ID, export.DestinationFileName, "")
                Else
                    Dim export As CrystalReportExport = New CrystalReportExport(objJob)
                    If MergeOutput Then
                        export.EmailOutput = False
                    Else
                        If objJob.IsEmailReport = False Then
                            export.EmailOutput = False
                        Else
                            export.EmailOutput = True
                        End If
                    End If
                    export.DoExport()
                    objJob.LastExecutionDate = DateTime.Now
                    If export.WasExported Then
                        If export.SaveOutput = True Then
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "The schedule job has completed")
                            Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, "Success", export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime,
                                export.SendMailTo, export.ScheduleJobMessage)
                        Else
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "Scheduled Job has Completed, but was flagged to not save the output")
                            Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, "Success, but not saved", export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime, "Not Sent", export.ScheduleJobMessage)
                        End If
                    Else
                        Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Failed", "Check the history for the reason for the failure")
                        Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, "Failed", export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime, export.SendMailTo, export.ScheduleJobMessage)
                        Scheduler.Common.EmailFailedJobMessage(objJob, export.ScheduleJobMessage)
                    End If
                    If isGroup = True Then _mergedOutput.AddRow(0, objJob.ID, export.DestinationFileName, "")
                End If
            End If

        Else

            ' export starts True, and each failing step sets it False. The later steps still run
            ' after an earlier failure, and the final history status reflects whether every step
            ' succeeded.
            Dim export As Boolean = True
            Dim startTime As Date = Date.Now
            Dim destinationFileName As String = Scheduler.Common.GetDestinationFileNameForNonCrystal(objJob, objJob.Report.FileName)
            Dim destinationFullFileName As String = ConfigurationManager.AppSettings("BasePath") & "\Data\ScheduledOutput\" & destinationFileName
            ' The source is the report file itself, under BasePath\ReportFolders plus the folder
            ' path from GetFullFolderPath; no rendering happens for these report types.
            Dim sourceFilePath As String = String.Format("{0}\ReportFolders\{1}\{2}", ConfigurationManager.AppSettings("BasePath"), Scheduler.Common.GetFullFolderPath(objJob.Report.FolderID), objJob.Report.FileName)

            If Scheduler.Common.IsTraceLogOn Then
                Dim l As New Scheduler.RSLog
                l.WriteComment("File Name: " & sourceFilePath)
                l.WriteComment("Destination File Name: " & destinationFullFileName)
                l.Close()
            End If

            Try
                ' File.Copy is called without overwrite, so an existing file with the same
                ' destination name, or a missing source, throws and marks the job failed.
                System.IO.File.Copy(sourceFilePath, destinationFullFileName)
            Catch ex As Exception
                export = False
            End Try

            'Email non-CRReport to a specific address perhaps attached to history item
            'Allows ODBO, Excel, many other report types to be emailed
            'Separate If statements so files are copied and renamed independently
            If objJob.IsEmailReport Then
                Try
                    'EmailReport expects the full file name
                    Scheduler.Common.EmailReport(objJob, destinationFullFileName, 0, Nothing, "")
                Catch ex As Exception
                    export = False
                    Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Error", "Error emailing file")
                    Scheduler.Common.LogExceptions(ex, "Error emailed the file for job " & objJob.JobDescription & " (ID " & objJob.ID & ")", "ExportJob")
                End Try

            End If

            If objJob.IsUnmanagedReport Then
                'Email and Copy new Code
                Dim useExactOutputFilename As String = Global.FenreNix.ScheduleOption.GetOptionValueByJobIDAndDescription(objJob.ID, "UseOutputFileName")
                Dim specialFileName As String = objJob.OutputFileName

                ' "yes" must match exactly. The folder part of OutputFileName, up to and including
                ' its last backslash, is kept and the generated destination name is used. Example:
                ' "C:\Out\old.xls" with destination "Sales.xls" gives "C:\Out\Sales.xls". With no
                ' backslash, the result is just the destination name.
                If useExactOutputFilename = "yes" Then
                    specialFileName = objJob.OutputFileName.Substring(0, specialFileName.LastIndexOf("\") + 1) & destinationFileName
                ElseIf specialFileName.Contains("[DATE:") Then 'Support for saving output files with a formatted date
                    Dim fullFileName As String = specialFileName
                    ' Only the first [DATE:...] token is replaced. The text between "[DATE:" and
                    ' the next "]" is a .NET date format string; slashes in the result become "-"
                    ' and colons become spaces. Example: "Sales [DATE:HH:mm].xls" at 14:05 gives
                    ' "Sales 14 05.xls". Without a closing "]", Substring throws here, outside the
                    ' Try below.
                    Dim datePatternStart As Integer = fullFileName.IndexOf("[DATE:")
                    Dim fileNameBeginning As String = fullFileName.Substring(0, datePatternStart)
                    Dim fileNameEnd As String = fullFileName.Substring(datePatternStart + 6)
                    Dim datePatternEnd As Integer = fileNameEnd.IndexOf("]")
                    Dim formatString As String = fileNameEnd.Substring(0, datePatternEnd)
                    Dim formattedDate As String = DateTime.Now.ToString(formatString)
                    'Don't allow slashes in filename
                    formattedDate = formattedDate.Replace("\", "-")
                    formattedDate = formattedDate.Replace("/", "-")
                    formattedDate = formattedDate.Replace(":", " ")
                    Dim stringAfterDatePattern As String = fileNameEnd.Substring(datePatternEnd + 1)
                    specialFileName = fileNameBeginning & formattedDate & stringAfterDatePattern
                ElseIf specialFileName.Contains("[DATE]") Then
                    'Append Date
                    Dim myDate As String = Now.ToShortDateString

                    'Don't allow slashes in filename
                    myDate = myDate.Replace("\", "-")
                    myDate = myDate.Replace("/", "-")

                    ' Every "[DATE]" is replaced with the short date, whose slashes have been
                    ' turned into "-".
                    specialFileName = specialFileName.Replace("[DATE]", myDate)
                End If

                If Scheduler.Common.IsTraceLogOn Then
                    Dim l As New Scheduler.RSLog
                    l.WriteComment("Begin Unmanaged Output ")
                    l.WriteEntry("CrystalReportExport.DoExport()", "Unmanaged Output File Name", specialFileName)
                    l.Close()
                End If

                Try
                    ' This copy overwrites an existing file, unlike the copy into the output
                    ' folder above.
                    System.IO.File.Copy(destinationFullFileName, specialFileName, True)
                    Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Running", "Copied file to " & specialFileName)
                Catch ex As Exception
                    Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Error", "Error writing file to output folder")
                    Scheduler.Common.LogExceptions(ex, "Error writing the document to the unmanaged folder (" & specialFileName & ") for job " & objJob.JobDescription & " (ID " & objJob.ID & ")", "ExportJob")
                    export = False
                End Try

            End If

            Dim endTime As Date = Date.Now
            Dim timeDifference As TimeSpan = endTime.Subtract(startTime)

            If export Then
                Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "The schedule job has completed")
                ' History gets the output file name without its folder, plus the job's SendMailTo.
                ' The duration is TimeSpan text such as "00:00:01.2345678".
                Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, destinationFileName, "Success", startTime, endTime, timeDifference.ToString, objJob.SendMailTo, "")
            Else
                Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Failed", "Check the history for the reason for the failure")
                Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, destinationFileName, "Failed", startTime, endTime, timeDifference.ToString, objJob.SendMailTo, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs one export per AlertDetail of the job, first setting the job's SendMailTo to that
    ''' detail's ReceiverEmail. With more than one detail, the history row the caller created is
    ''' deleted and each detail gets its own new Running row. With exactly one, the caller's row is
    ''' reused; with none, nothing runs and the caller's row is left as it is. The history status
    ''' then depends on SaveEmptyAlert, whether records were found, and whether the export
    ''' succeeded.
    ''' </summary>
    Private Shared Sub ExportAlertReport(ByVal objJob As Global.FenreNix.ScheduleJob, ByVal status As String, Optional ByVal UserID As Integer = 0)

        'Before calling the export, we need to determine if we need to save an empty alert report. 
        'If true, we create a history item for every report name/email combination, regardless if data exists or not

        Dim objAlertDetailColl As List(Of Global.FenreNix.AlertDetail) = Global.FenreNix.AlertDetail.GetAlertDetailsByJobID(objJob.ID)

        If objAlertDetailColl.Count > 1 Then
            'We don't want the first ScheduleHistory report to exist, so we will delete it
            'We create a new one for each AlertDetail in the foreach loop below
            Global.FenreNix.ScheduleHistory.DeleteScheduleHistoryByHistoryID(objJob.HistoryID)
        End If

        For Each objAlertDetail As Global.FenreNix.AlertDetail In objAlertDetailColl
            If objAlertDetailColl.Count > 1 Then

                'We need to set the historyID to that of a new Guid
                Dim historyID As String = Guid.NewGuid.ToString
                objJob.HistoryID = historyID

                ' On-demand runs are stamped with the current time, and scheduled ones with the
                ' slot they were due for.
                If status = "QueuedOnDemand" Then
                    Global.FenreNix.ScheduleHistory.InsertScheduleHistoryQueue(historyID, objJob.ID, objJob.FileExtension, "Running", Date.Now)
                Else
                    Global.FenreNix.ScheduleHistory.InsertScheduleHistoryQueue(historyID, objJob.ID, objJob.FileExtension, "Running", objJob.NextRunDate)
                End If
                Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, historyID, "Running", "Changed Alert report to have a new History ID")
            Else
                Global.FenreNix.ScheduleHistory.UpdateStatus(objJob.HistoryID, "Running")
            End If

            ' Overwrites the caller's job object, so after the loop it holds the last detail's
            ' receiver.
            objJob.SendMailTo = objAlertDetail.ReceiverEmail
            Dim export As CrystalReportExport = New CrystalReportExport(objJob, objAlertDetail)
            export.UserIDFromRole = UserID
            export.DoExport()

            If Scheduler.Common.IsTraceLogOn Then
                Dim l As New Scheduler.RSLog
                l.WriteComment("Alert Report: Update History")
                l.WriteComment("Save Empty Alert: " & objJob.SaveEmptyAlert.ToString)
                l.WriteComment("Was Report Exported: " & export.WasExported.ToString)
                l.WriteComment("Were Records Found: " & export.AlertReportRecordsFound.ToString)
                l.Close()
            End If

            Dim alertStatus As String = "" 'This variable will hold Failed/Success, Failed/Success but not saved, or Success with no records found
            ' With SaveEmptyAlert set, the result depends only on WasExported and SaveOutput.
            ' Without it, a run that found records is judged the same way, while a run that found
            ' none is "Success, but not saved" if exported and "Failed" if not. Every "Failed"
            ' also calls EmailFailedJobMessage.
            If objJob.SaveEmptyAlert Then
                If export.WasExported Then
                    If export.SaveOutput Then
                        Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "The schedule job has completed")
                        alertStatus = "Success"
                    Else
                        Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "The schedule job has completed, but was flagged to not save the output")
                        alertStatus = "Success, but not saved"
                    End If
                Else
                    Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Failed", "Check the history for the reason for the failure")
                    alertStatus = "Failed"
                    Scheduler.Common.EmailFailedJobMessage(objJob, export.ScheduleJobMessage)
                End If
                objJob.LastExecutionDate = DateTime.Now
                Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, alertStatus, export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime, export.SendMailTo, export.ScheduleJobMessage)
            Else
                If export.AlertReportRecordsFound Then
                    If export.WasExported Then
                        If export.SaveOutput Then
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "The schedule job has completed")
                            alertStatus = "Success"
                        Else
                            Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "The schedule job has completed, but was flagged to not save the output")
                            alertStatus = "Success, but not saved"
                        End If
                    Else
                        Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Failed", "Check the history for the reason for the failure")
                        alertStatus = "Failed"
                        Scheduler.Common.EmailFailedJobMessage(objJob, export.ScheduleJobMessage)
                    End If
                    objJob.LastExecutionDate = DateTime.Now
                    Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, alertStatus, export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime, export.SendMailTo, export.ScheduleJobMessage)
                Else
                    ' Example: with SaveEmptyAlert False, no records found and a successful
                    ' export, the status is "Success, but not saved" even when the export's
                    ' SaveOutput flag is True.
                    If export.WasExported Then
                        Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Complete", "The schedule job has completed, but was flagged to not save the output")
                        alertStatus = "Success, but not saved"
                    Else
                        Global.FenreNix.ScheduleLog.InsertScheduleLog(objJob.ID, objJob.HistoryID, "Failed", "Check the history for the reason for the failure")
                        alertStatus = "Failed"
                        Scheduler.Common.EmailFailedJobMessage(objJob, export.ScheduleJobMessage)
                    End If
                    objJob.LastExecutionDate = DateTime.Now
                    Global.FenreNix.ScheduleHistory.UpdateAfterCompletion(objJob.HistoryID, objJob.ID, export.ScheduleHistoryFileName, alertStatus, export.ExportStartTime, export.ExportEndTime, export.ExportExecutionTime, export.SendMailTo, export.ScheduleJobMessage)
                End If
            End If
        Next objAlertDetail
    End Sub

    Private Sub bkgrdRunReport_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bkgrdRunReport.DoWork

    End Sub

    Private Sub bkgrdRunReport_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bkgrdRunReport.ProgressChanged

    End Sub

    Private Sub bkgrdRunReport_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bkgrdRunReport.RunWorkerCompleted

    End Sub
End Class
End Namespace
