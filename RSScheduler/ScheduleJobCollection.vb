' Loads scheduled report jobs from the database into an in-memory list that callers enumerate.
' GetFromDB loads every job, and GetJobsForScheduler loads only active jobs due at a given time.
' Both build the same joined SELECT, get a reader from SQLHelper.GetDataReader, and pass it to
' LoadFromDataReader, which turns each row into a ScheduleJob and appends it through Add. The
' reader is closed in a Finally block, which also releases its connection because SQLHelper opens
' it with CommandBehavior.CloseConnection. Loading appends to what the list already holds, so
' calling a load method twice on one instance yields each job twice.
Imports System.Text
Imports Microsoft.VisualBasic
Imports System.Data.OleDb

Public Class ScheduleJobCollection
    Implements ICollection

#Region " Member Variables "
    ''' <summary>
    ''' Holds ScheduleJob objects in the order they were added; it is created once in the
    ''' constructor and is never replaced or cleared.
    ''' </summary>
    Private ReadOnly _ScheduledJobs As ArrayList
#End Region

#Region " Constructors "

    Public Sub New()
        _ScheduledJobs = New ArrayList()
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Appends without checking for duplicates or Nothing. The loaders call this once per row, so
    ''' list order follows the row order of the query.
    ''' </summary>
    Public Sub Add(ByVal ScheduleJob As ScheduleJob)
        _ScheduledJobs.Add(ScheduleJob)
    End Sub

    Public Sub GetFromDB()
        Dim sql As StringBuilder
        Dim DataReader As OleDbDataReader

        sql = New StringBuilder
        ' The inner joins drop any job whose report, role or report folder has no matching row.
        ' The LEFT JOIN keeps jobs that have no MonthlySchedule row and returns NULL in the four
        ' monthly columns for them.
        sql.Append("SELECT ScheduleJobs.*, Folders.FolderID, Folders.Folder, Roles.Role, Reports.FileName, Reports.ReportType, ")
        sql.Append("MonthlySchedule.MonthlyType, MonthlySchedule.MonthlyDay, MonthlySchedule.VariableInterval, MonthlySchedule.VariableTarget ")
        sql.Append("FROM Folders INNER JOIN (((ScheduleJobs INNER JOIN Reports ON ScheduleJobs.ReportID = Reports.ReportID) ")
        sql.Append("INNER JOIN Roles ON ScheduleJobs.RoleID = Roles.RoleID) ")
        sql.Append("LEFT JOIN MonthlySchedule ON ScheduleJobs.JobID = MonthlySchedule.JobID) ON Folders.FolderID = Reports.FolderID ")
        ' Rows are appended as they are read, so this sort fixes enumeration order: every job in
        ' folder A comes before folder B, and jobs within a folder follow report title.
        sql.Append(" ORDER BY Folders.Folder, Reports.Title")

        DataReader = SQLHelper.GetDataReader(sql.ToString)

        Try
            LoadFromDataReader(DataReader)
        Finally
            DataReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the active jobs due at startTime. No ORDER BY is given, so the list takes whatever
    ''' order the database returns.
    ''' </summary>
    Public Sub GetJobsForScheduler(ByVal startTime As DateTime)
        Dim sql As StringBuilder
        Dim DataReader As OleDbDataReader

        sql = New StringBuilder
        sql.Append("SELECT ScheduleJobs.*, Folders.FolderID, Folders.Folder, Roles.Role, Reports.FileName, Reports.ReportType, ")
        sql.Append("MonthlySchedule.MonthlyType, MonthlySchedule.MonthlyDay, MonthlySchedule.VariableInterval, MonthlySchedule.VariableTarget ")
        sql.Append("FROM Folders INNER JOIN (((ScheduleJobs INNER JOIN Reports ON ScheduleJobs.ReportID = Reports.ReportID) ")
        sql.Append("INNER JOIN Roles ON ScheduleJobs.RoleID = Roles.RoleID) ")
        sql.Append("LEFT JOIN MonthlySchedule ON ScheduleJobs.JobID = MonthlySchedule.JobID) ON Folders.FolderID = Reports.FolderID ")
        ' This is an exact equality. A job is picked up only when its stored NextRunDate matches
        ' the literal that Common.FormatDate produces for startTime, so any difference in a part
        ' the literal carries skips the job on this pass.
        sql.Append("WHERE ScheduleJobs.NextRunDate = ")
        sql.Append(Common.FormatDate(startTime))
        ' Testing <> 0 instead of = 1 accepts both -1 and 1 as true, the values Access and SQL
        ' Server store for a set boolean.
        sql.Append(" AND ScheduleJobs.Active <> 0")

        DataReader = SQLHelper.GetDataReader(sql.ToString)

        Try
            LoadFromDataReader(DataReader)
        Finally
            DataReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Columns converted with CInt or CBool without a null check, such as JobID, Active, FolderID,
    ''' ReportID, RoleID and the flag columns, must be non-null. Otherwise the conversion throws and
    ''' loading stops with the earlier rows already added. Unchecked ToString reads such as Folder
    ''' and Role give an empty string for NULL. Nullable columns are tested first, and when they are
    ''' NULL the property keeps ScheduleJob's default.
    ''' </summary>
    Private Sub LoadFromDataReader(ByVal DataReader As OleDbDataReader)
        While DataReader.Read()
            Dim job As ScheduleJob = New ScheduleJob() With {
                .JobId = CInt(DataReader("JobID"))
            }

            job.Active = CBool(DataReader("Active"))
            If Not IsDBNull(DataReader("JobDescription")) Then job.JobDescription = DataReader("JobDescription").ToString
            job.FolderID = CInt(DataReader("FolderID"))
            job.Folder = DataReader("Folder").ToString
            job.ReportID = CInt(DataReader("ReportID"))
            ' Report and FileName are both filled from the same Reports.FileName column.
            job.Report = DataReader("FileName").ToString
            job.ReportType = DataReader("ReportType").ToString
            job.FileName = DataReader("FileName").ToString
            job.RoleID = CInt(DataReader("RoleID"))
            job.Role = DataReader("Role").ToString
            ' GetInt32 needs a 32-bit integer column and does no conversion, unlike CInt
            ' elsewhere. A NULL FrequencyID leaves FrequencyId and the monthly fields at their
            ' defaults. For any frequency other than Monthly or Quarterly the monthly columns are
            ' not read, so their LEFT JOIN NULLs cause no error.
            If DataReader.IsDBNull(DataReader.GetOrdinal("FrequencyID")) = False Then
                job.FrequencyId = DataReader.GetInt32(DataReader.GetOrdinal("FrequencyID"))
                ' For Monthly and Quarterly, the job must have a MonthlySchedule row with all four
                ' columns non-null. They come from the LEFT JOIN, and GetInt32 throws on NULL.
                If job.FrequencyId = ScheduleJob.Frequency.Monthly Or job.FrequencyId = ScheduleJob.Frequency.Quarterly Then
                    job.MonthlyTypeId = CType(DataReader.GetInt32(DataReader.GetOrdinal("MonthlyType")), ScheduleJob.MonthlyType)
                    job.MonthlyDay = DataReader.GetInt32(DataReader.GetOrdinal("MonthlyDay"))
                    job.VariableIntervalId = CType(DataReader.GetInt32(DataReader.GetOrdinal("VariableInterval")), ScheduleJob.VariableInterval)
                    job.VariableTargetID = CType(DataReader.GetInt32(DataReader.GetOrdinal("VariableTarget")), ScheduleJob.VariableTarget)
                End If
            End If
            ' GetDateTime requires a date-typed column; a NULL leaves the job's date unset.
            If DataReader.IsDBNull(DataReader.GetOrdinal("StartDate")) = False Then job.StartDate = DataReader.GetDateTime(DataReader.GetOrdinal("StartDate"))
            If DataReader.IsDBNull(DataReader.GetOrdinal("EndDate")) = False Then job.EndDate = DataReader.GetDateTime(DataReader.GetOrdinal("EndDate"))
            If Not IsDBNull(DataReader("StartTimeHour")) Then job.StartTimeHour = CInt(DataReader("StartTimeHour"))
            If Not IsDBNull(DataReader("StartTimeMinute")) Then job.StartTimeMinute = CInt(DataReader("StartTimeMinute"))
            If Not IsDBNull(DataReader("StartTimeAmPm")) Then job.StartTimeAmPm = DataReader("StartTimeAmPm").ToString
            If Not IsDBNull(DataReader("HourlyStartTime")) Then job.HourlyStartTime = CInt(DataReader("HourlyStartTime"))
            If Not IsDBNull(DataReader("HourlyEndTime")) Then job.HourlyEndTime = CInt(DataReader("HourlyEndTime"))
            If DataReader.IsDBNull(DataReader.GetOrdinal("LastExecutionDate")) = False Then job.LastExecutionDate = DataReader.GetDateTime(DataReader.GetOrdinal("LastExecutionDate"))
            If DataReader.IsDBNull(DataReader.GetOrdinal("OutputTypeID")) = False Then job.OutputTypeId = DataReader.GetInt32(DataReader.GetOrdinal("OutputTypeID"))
            job.LiveDataIsDisabled = CBool(DataReader("DisableLiveData"))
            job.IsEmailReport = CBool(DataReader("IsEmailReport"))
            If Not IsDBNull(DataReader("SendMailTo")) Then job.SendMailTo = DataReader("SendMailTo").ToString
            If Not IsDBNull(DataReader("MailFrom")) Then job.MailFrom = DataReader("MailFrom").ToString
            If Not IsDBNull(DataReader("MailSubject")) Then job.MailSubject = DataReader("MailSubject").ToString
            If Not IsDBNull(DataReader("MailBody")) Then job.MailBody = DataReader("MailBody").ToString

            job.IsAlertReport = CBool(DataReader("IsAlertReport"))
            If Not IsDBNull(DataReader("AlertTableColumn")) Then job.AlertTableColumn = DataReader("AlertTableColumn").ToString
            job.SaveEmptyAlert = CBool(DataReader("SaveEmptyAlert"))

            job.IsUnmanagedReport = CBool(DataReader("IsUnmanagedReport"))
            If Not IsDBNull(DataReader("OutputFileName")) Then job.UnmanagedOutputFileName = DataReader("OutputFileName").ToString

            If Not IsDBNull(DataReader("FTPHostName")) Then job.FTPHostname = DataReader("FTPHostName").ToString
            If Not IsDBNull(DataReader("FTPUserName")) Then job.FTPUsername = DataReader("FTPUserName").ToString
            If Not IsDBNull(DataReader("FTPPassword")) Then job.FTPPassword = DataReader("FTPPassword").ToString
            If Not IsDBNull(DataReader("FTPRemoteFolder")) Then job.FTPRemoteFolder = DataReader("FTPRemoteFolder").ToString
            If Not IsDBNull(DataReader("FTPFileName")) Then job.FTPFileName = DataReader("FTPFileName").ToString
            If Not IsDBNull(DataReader("FTPPort")) Then job.FTPPort = CInt(DataReader("FTPPort"))

            ' Unlike the other optional text columns, FTPTransferType is assigned in both
            ' branches, so a NULL always becomes an empty string and never keeps ScheduleJob's own
            ' initial value.
            If Not IsDBNull(DataReader("FTPTransferType")) Then
                job.FTPTransferType = DataReader("FTPTransferType").ToString
            Else
                job.FTPTransferType = ""
            End If

            If Not IsDBNull(DataReader("PrinterName")) Then job.PrinterName = DataReader("PrinterName").ToString

            If Not IsDBNull(DataReader("HistoryDuration")) Then job.HistoryDuration = CInt(DataReader("HistoryDuration"))
            If Not IsDBNull(DataReader("HistoryType")) Then job.HistoryType = DataReader("HistoryType").ToString

            If Not IsDBNull(DataReader("DaysToRun")) Then job.DaysToRun = DataReader("DaysToRun").ToString

            job.UseEachUserInRole = CBool(DataReader("UseEachUserInRole"))

            job.UseRoleForEmail = CBool(DataReader("UseRoleForEmail"))

            ' CDate converts whatever type the provider returns; this is the value that
            ' GetJobsForScheduler matches against.
            If Not IsDBNull(DataReader("NextRunDate")) Then job.NextRunDate = CDate(DataReader("NextRunDate"))

            ' The job is added only after every field is read, so a row that throws part way
            ' through mapping is not added.
            Me.Add(job)
        End While
    End Sub

#End Region

#Region " ICollection Implementation "
#Region " Properties "
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return _ScheduledJobs.Count()
        End Get
    End Property

    ''' <summary>
    ''' Forwarded from the ArrayList, which is not a synchronized wrapper, so this reports False.
    ''' Threads sharing the collection must lock SyncRoot themselves.
    ''' </summary>
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return _ScheduledJobs.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return _ScheduledJobs.SyncRoot
        End Get
    End Property
#End Region

#Region " Methods "
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.ICollection.GetEnumerator
        ' Returns the ArrayList's own enumerator, so adding a job during enumeration makes the
        ' next MoveNext throw InvalidOperationException.
        Return _ScheduledJobs.GetEnumerator()
    End Function
#End Region
#End Region
End Class
