' Loads scheduled report jobs from the database into an in-memory list that callers enumerate.
' Every public loader builds one SELECT joining ScheduleJobs with Reports, Folders, Roles and an
' optional MonthlySchedule row, runs it through SQLHelper, and hands the reader to
' LoadFromDataReader, which turns each row into a ScheduleJob and appends it. The loaders differ
' only in filtering and ordering: all jobs, jobs the scheduler should still consider, a
' description search, or jobs visible to one user's roles. Caller-supplied sort text is checked by
' IsSortExpression before it reaches the query, and each reader is closed in a Finally block even
' when loading throws.
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports System.Text.RegularExpressions

Public Class ScheduleJobCollection
    Implements ICollection


    ''' <summary>
    ''' Holds ScheduleJob objects in the order the query returned them; each load appends and
    ''' nothing here removes or clears entries, so a second load on the same instance adds to the
    ''' first.
    ''' </summary>
    Private ReadOnly _ScheduledJobs As ArrayList
    ''' <summary>
    ''' Set only at the end of LoadFromDataReader to the number of rows read by that call, so after
    ''' repeated loads it can differ from Count.
    ''' </summary>
    Private _TotalNumberRows As Int32

    ''' <summary>
    ''' Count, IsSynchronized and SyncRoot all pass straight through to the underlying ArrayList.
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Count = _ScheduledJobs.Count
        End Get
    End Property
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            IsSynchronized = _ScheduledJobs.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            SyncRoot = _ScheduledJobs.SyncRoot
        End Get
    End Property
    Public ReadOnly Property TotalNumberRows() As Int32
        Get
            TotalNumberRows = _TotalNumberRows
        End Get
    End Property

    Public Sub New()
        _ScheduledJobs = New ArrayList
    End Sub

    ''' <summary>
    ''' Accepts a comma-separated list where each term is a plain word or bracketed name, optionally
    ''' dotted, followed by an optional ASC or DESC in any case. For example "Folders.Folder,
    ''' [Reports].Title desc" passes, while an empty term (from "" or a trailing comma), quotes,
    ''' semicolons or parentheses make it fail. It guards the ORDER BY text, which the loaders
    ''' append to the SQL verbatim.
    ''' </summary>
    Private Shared Function IsSortExpression(ByVal value As String) As Boolean
        For Each term As String In value.Split(","c)
            If Not Regex.IsMatch(term, "^\s*(\[[^\[\]]+\]|\w+)(\.(\[[^\[\]]+\]|\w+))*(\s+(ASC|DESC))?\s*$", RegexOptions.IgnoreCase) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Always throws instead of copying, so code that needs the jobs must go through GetEnumerator.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public Sub Add(ByVal ScheduleJob As ScheduleJob)
        _ScheduledJobs.Add(ScheduleJob)
    End Sub

    ''' <summary>
    ''' Returns the ArrayList's own enumerator, so adding jobs while enumerating makes the
    ''' enumerator throw on its next step.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = Me._ScheduledJobs.GetEnumerator
    End Function

    ''' <summary>
    ''' Loads every job with no filter, sorted by folder name then report title.
    ''' </summary>
    Public Sub GetFromDB()

        Dim dr As OleDbDataReader
        Dim sql As New StringBuilder
        sql.Append("SELECT ScheduleJobs.*, Folders.FolderID, Folders.Folder, Roles.Role, Reports.FileName, ")
        sql.Append("MonthlySchedule.MonthlyType, MonthlySchedule.MonthlyDay, MonthlySchedule.VariableInterval, MonthlySchedule.VariableTarget ")
        sql.Append("FROM Folders INNER JOIN (((ScheduleJobs INNER JOIN Reports ON ScheduleJobs.ReportID = Reports.ReportID) ")
        sql.Append("INNER JOIN Roles ON ScheduleJobs.RoleID = Roles.RoleID) ")
        ' The LEFT JOIN keeps jobs with no MonthlySchedule row, whose four monthly columns then
        ' come back NULL; the INNER JOINs drop any job whose report, role or folder row is
        ' missing.
        sql.Append("LEFT JOIN MonthlySchedule ON ScheduleJobs.JobID = MonthlySchedule.JobID) ON Folders.FolderID = Reports.FolderID ")
        sql.Append(" ORDER BY Folders.Folder, Reports.Title")


        ' The reader is opened outside the Try, so if GetDataReader throws there is nothing to
        ' close.
        dr = SQLHelper.GetDataReader(sql.ToString)
        Try
            LoadFromDataReader(dr)
        Finally
            dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Loads jobs whose EndDate is not earlier than Date.Now as formatted by
    ''' DBColumnData.FormatDate, or that have no EndDate, and whose FrequencyID is not 0. No ORDER
    ''' BY is added, so row order is whatever the database returns.
    ''' </summary>
    Public Sub GetJobsForScheduler()

        Dim dr As OleDbDataReader
        Dim sql As New StringBuilder
        sql.Append("SELECT ScheduleJobs.*, Folders.FolderID, Folders.Folder, Roles.Role, Reports.FileName, ")
        sql.Append("MonthlySchedule.MonthlyType, MonthlySchedule.MonthlyDay, MonthlySchedule.VariableInterval, MonthlySchedule.VariableTarget ")
        sql.Append("FROM Folders INNER JOIN (((ScheduleJobs INNER JOIN Reports ON ScheduleJobs.ReportID = Reports.ReportID) ")
        sql.Append("INNER JOIN Roles ON ScheduleJobs.RoleID = Roles.RoleID) ")
        sql.Append("LEFT JOIN MonthlySchedule ON ScheduleJobs.JobID = MonthlySchedule.JobID) ON Folders.FolderID = Reports.FolderID ")
        sql.Append("WHERE (ScheduleJobs.EndDate >= ")
        sql.Append(DBColumnData.FormatDate(Date.Now))
        sql.Append(" OR ScheduleJobs.EndDate IS NULL) AND ScheduleJobs.FrequencyID <> 0")

        dr = SQLHelper.GetDataReader(sql.ToString)
        Try
            LoadFromDataReader(dr)
        Finally
            dr.Close()
        End Try

    End Sub
    ''' <summary>
    ''' An empty or all-blank sort falls back to folder then title; any other text must pass
    ''' IsSortExpression or an ArgumentException is thrown before any query runs.
    ''' </summary>
    Public Sub GetFromDB(ByVal sortOrderField As String)

        Dim dr As OleDbDataReader
        Dim sql As New StringBuilder

        If sortOrderField.Trim.Length = 0 Then
            sortOrderField = "Folders.Folder, Reports.Title"
        End If
        If Not IsSortExpression(sortOrderField) Then
            Throw New ArgumentException("Invalid sort order.", "sortOrderField")
        End If

        sql.Append("SELECT ScheduleJobs.*, Folders.FolderID, Folders.Folder, Roles.Role, Reports.FileName, ")
        sql.Append("MonthlySchedule.MonthlyType, MonthlySchedule.MonthlyDay, MonthlySchedule.VariableInterval, MonthlySchedule.VariableTarget ")
        sql.Append("FROM Folders INNER JOIN (((ScheduleJobs INNER JOIN Reports ON ScheduleJobs.ReportID = Reports.ReportID) ")
        sql.Append("INNER JOIN Roles ON ScheduleJobs.RoleID = Roles.RoleID) ")
        sql.Append("LEFT JOIN MonthlySchedule ON ScheduleJobs.JobID = MonthlySchedule.JobID) ON Folders.FolderID = Reports.FolderID ")
        sql.Append(" ORDER BY ")
        sql.Append(sortOrderField)

        dr = SQLHelper.GetDataReader(sql.ToString)
        Try
            LoadFromDataReader(dr)
        Finally
            dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Same as the sort-only overload but limited to jobs whose description contains searchValue
    ''' anywhere.
    ''' </summary>
    Public Sub GetFromDB(ByVal sortOrderField As String, ByVal searchValue As String)

        Dim dr As OleDbDataReader
        Dim sql As New StringBuilder

        If sortOrderField.Trim.Length = 0 Then
            sortOrderField = "Folders.Folder, Reports.Title"
        End If
        If Not IsSortExpression(sortOrderField) Then
            Throw New ArgumentException("Invalid sort order.", "sortOrderField")
        End If
        sql.Append("SELECT ScheduleJobs.*, Folders.FolderID, Folders.Folder, Roles.Role, Reports.FileName, ")
        sql.Append("MonthlySchedule.MonthlyType, MonthlySchedule.MonthlyDay, MonthlySchedule.VariableInterval, MonthlySchedule.VariableTarget ")
        sql.Append("FROM Folders INNER JOIN (((ScheduleJobs INNER JOIN Reports ON ScheduleJobs.ReportID = Reports.ReportID) ")
        sql.Append("INNER JOIN Roles ON ScheduleJobs.RoleID = Roles.RoleID) ")
        sql.Append("LEFT JOIN MonthlySchedule ON ScheduleJobs.JobID = MonthlySchedule.JobID) ON Folders.FolderID = Reports.FolderID ")
        sql.Append("WHERE ScheduleJobs.JobDescription LIKE '%")
        ' Single quotes are doubled so the value stays inside the SQL literal; for example Bob's
        ' becomes '%Bob''s%'.
        sql.Append(Replace(searchValue, "'", "''"))
        sql.Append("%' ORDER BY ")
        sql.Append(sortOrderField)
        dr = SQLHelper.GetDataReader(sql.ToString)
        Try
            LoadFromDataReader(dr)
        Finally
            dr.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Loads jobs from folders the user reaches through FolderSecurity via one of their roles.
    ''' Roles is the user's role and Roles_1 the job's own role, whose name fills the Role column.
    ''' Because the joins fan out, a job is returned once per matching user role, so a user holding
    ''' two roles with access to the same folder gets that job twice.
    ''' </summary>
    Public Sub GetFromDB(ByVal UserID As Int32, ByVal sortOrderField As String, ByVal IsSchedulerRole As Boolean, Optional ByVal searchValue As String = "")

        Dim dr As OleDbDataReader
        Dim sql As New StringBuilder

        sql.Append("SELECT ScheduleJobs.*, Folders.FolderID, Folders.Folder, Roles_1.Role, Reports.FileName, ")
        sql.Append("MonthlySchedule.MonthlyType, MonthlySchedule.MonthlyDay, MonthlySchedule.VariableInterval, MonthlySchedule.VariableTarget ")
        sql.Append("FROM (((Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID) ")
        sql.Append("INNER JOIN (Folders INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID) ON Roles.RoleID = FolderSecurity.RoleID) ")
        sql.Append("INNER JOIN ((ScheduleJobs INNER JOIN Reports ON ScheduleJobs.ReportID = Reports.ReportID) ")
        sql.Append("INNER JOIN Roles AS Roles_1 ON ScheduleJobs.RoleID = Roles_1.RoleID) ON Folders.FolderID = Reports.FolderID) ")
        sql.Append("LEFT JOIN MonthlySchedule ON ScheduleJobs.JobID = MonthlySchedule.JobID ")
        sql.Append("WHERE UserRoles.UserID = ")
        sql.Append(UserID)
        ' When set, only user roles whose Scheduler flag is true grant access.
        If IsSchedulerRole Then
            sql.Append(" AND Roles.Scheduler = ")
            sql.Append(DBColumnData.FormatBoolean(True))
        End If
        ' A blank searchValue adds no description filter.
        If searchValue.Trim.Length > 0 Then
            sql.Append(" AND ScheduleJobs.JobDescription LIKE '%")
            sql.Append(Replace(searchValue, "'", "''"))
            sql.Append("%' ")
        End If
        ' There is no default sort in this overload: an empty sortOrderField splits to a single
        ' empty term, fails the check and throws. The check runs after the SQL is built but still
        ' before the database is queried.
        If Not IsSortExpression(sortOrderField) Then
            Throw New ArgumentException("Invalid sort order.", "sortOrderField")
        End If
        sql.Append(" ORDER BY ")
        sql.Append(sortOrderField)

        dr = SQLHelper.GetDataReader(sql.ToString)
        Try
            LoadFromDataReader(dr)
        Finally
            dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Maps each row to a new ScheduleJob, numbers it from 1 in HTMLRowNumber and appends it.
    ''' Columns assigned without a DBNull check, such as Active, FolderID, DisableLiveData,
    ''' IsEmailReport, CreatedBy and ModifiedDate, must hold a value in every row or the assignment
    ''' fails. Numbering restarts at 1 on each call even when the list already holds jobs.
    ''' </summary>
    Private Sub LoadFromDataReader(ByVal DataReader As OleDbDataReader)

        Dim Record As ScheduleJob
        Dim RowNumber As Int32 = 0

        While DataReader.Read
            Record = New ScheduleJob
            Record.JobId = DataReader.Item("JobID")
            With Record
                .Active = DataReader.Item("Active")
                If Not IsDBNull(DataReader.Item("JobDescription")) Then .JobDescription = DataReader.Item("JobDescription").ToString
                .FolderID = DataReader.Item("FolderID")
                .Folder = DataReader.Item("Folder").ToString
                .ReportID = DataReader.Item("ReportID")
                ' The FileName column feeds both Report and FileName.
                .Report = DataReader.Item("FileName").ToString
                .FileName = DataReader.Item("FileName").ToString
                .RoleID = DataReader.Item("RoleID")
                .Role = DataReader.Item("Role").ToString
                ' GetInt32 needs the column to be a 32-bit integer; a different numeric type makes
                ' it throw rather than convert.
                If Not DataReader.IsDBNull(DataReader.GetOrdinal("FrequencyID")) Then
                    .FrequencyId = DataReader.GetInt32(DataReader.GetOrdinal("FrequencyID"))
                    ' Only monthly and quarterly jobs read the MonthlySchedule columns; for other
                    ' frequencies those properties are left untouched.
                    If .FrequencyId = ScheduleJob.Frequency.Monthly Or .FrequencyId = ScheduleJob.Frequency.Quarterly Then
                        .MonthlyTypeId = DataReader.GetInt32(DataReader.GetOrdinal("MonthlyType"))
                        .MonthlyDay = DataReader.GetInt32(DataReader.GetOrdinal("MonthlyDay"))
                        .VariableIntervalId = DataReader.GetInt32(DataReader.GetOrdinal("VariableInterval"))
                        .VariableTargetID = DataReader.GetInt32(DataReader.GetOrdinal("VariableTarget"))
                    End If
                End If
                If Not DataReader.IsDBNull(DataReader.GetOrdinal("StartDate")) Then .StartDate = DataReader.GetDateTime(DataReader.GetOrdinal("StartDate"))
                If Not DataReader.IsDBNull(DataReader.GetOrdinal("EndDate")) Then .EndDate = DataReader.GetDateTime(DataReader.GetOrdinal("EndDate"))
                If Not IsDBNull(DataReader.Item("StartTimeHour")) Then .StartTimeHour = DataReader.Item("StartTimeHour")
                If Not IsDBNull(DataReader.Item("StartTimeMinute")) Then .StartTimeMinute = DataReader.Item("StartTimeMinute")
                If Not IsDBNull(DataReader.Item("StartTimeAmPm")) Then .StartTimeAmPm = DataReader.Item("StartTimeAmPm").ToString
                If Not IsDBNull(DataReader.Item("HourlyStartTime")) Then .HourlyStartTime = DataReader.Item("HourlyStartTime")
                If Not IsDBNull(DataReader.Item("HourlyEndTime")) Then .HourlyEndTime = DataReader.Item("HourlyEndTime")
                If Not DataReader.IsDBNull(DataReader.GetOrdinal("LastExecutionDate")) Then .LastExecutionDate = DataReader.GetDateTime(DataReader.GetOrdinal("LastExecutionDate"))
                If Not IsDBNull(DataReader.Item("NextRunDate")) Then .NextRunDate = DataReader.Item("NextRunDate")
                If Not DataReader.IsDBNull(DataReader.GetOrdinal("OutputTypeID")) Then .OutputTypeId = DataReader.GetInt32(DataReader.GetOrdinal("OutputTypeID"))
                .LiveDataIsDisabled = DataReader.Item("DisableLiveData")
                .IsEmailReport = DataReader.Item("IsEmailReport")
                If Not IsDBNull(DataReader.Item("SendMailTo")) Then .SendMailTo = DataReader.Item("SendMailTo").ToString
                If Not IsDBNull(DataReader.Item("MailFrom")) Then .MailFrom = DataReader.Item("MailFrom").ToString
                If Not IsDBNull(DataReader.Item("MailSubject")) Then .MailSubject = DataReader.Item("MailSubject").ToString
                If Not IsDBNull(DataReader.Item("MailBody")) Then .MailBody = DataReader.Item("MailBody").ToString
                .IsAlertReport = DataReader.Item("IsAlertReport")
                If Not IsDBNull(DataReader.Item("AlertTableColumn")) Then .AlertTableColumn = DataReader.Item("AlertTableColumn").ToString
                .SaveEmptyAlert = DataReader.Item("SaveEmptyAlert")
                .IsUnmanagedReport = DataReader.Item("IsUnmanagedReport")
                If Not IsDBNull(DataReader.Item("OutputFileName")) Then .UnmanagedOutputFileName = DataReader.Item("OutputFileName").ToString
                If Not IsDBNull(DataReader.Item("FTPHostName")) Then .FTPHostname = DataReader.Item("FTPHostName").ToString
                If Not IsDBNull(DataReader.Item("FTPUserName")) Then .FTPUsername = DataReader.Item("FTPUserName").ToString
                If Not IsDBNull(DataReader.Item("FTPPassword")) Then .FTPPassword = DataReader.Item("FTPPassword").ToString
                If Not IsDBNull(DataReader.Item("FTPRemoteFolder")) Then .FTPRemoteFolder = DataReader.Item("FTPRemoteFolder").ToString
                If Not IsDBNull(DataReader.Item("FTPFileName")) Then .FTPFileName = DataReader.Item("FTPFileName").ToString
                If Not IsDBNull(DataReader.Item("FTPPort")) Then .FTPPort = DataReader.Item("FTPPort")
                ' Unlike the other optional text fields, a NULL transfer type is stored explicitly
                ' as an empty string.
                If Not IsDBNull(DataReader.Item("FTPTransferType")) Then .FTPTransferType = DataReader.Item("FTPTransferType").ToString Else .FTPTransferType = ""
                If Not IsDBNull(DataReader.Item("PrinterName")) Then .PrinterName = DataReader.Item("PrinterName").ToString
                If Not IsDBNull(DataReader.Item("HistoryDuration")) Then .HistoryDuration = DataReader.Item("HistoryDuration")
                If Not IsDBNull(DataReader.Item("HistoryType")) Then .HistoryType = DataReader.Item("HistoryType").ToString
                If Not IsDBNull(DataReader.Item("DaysToRun")) Then .DaysToRun = DataReader.Item("DaysToRun").ToString
                .UseEachUserInRole = DataReader.Item("UseEachUserInRole")
                .UseRoleForEmail = DataReader.Item("UseRoleForEmail")
                .CreatedBy = DataReader.Item("CreatedBy")
                .CreatedDate = DataReader.Item("CreatedDate")
                .ModifiedBy = DataReader.Item("ModifiedBy").ToString
                .ModifiedDate = DataReader.Item("ModifiedDate")
            End With
            RowNumber = RowNumber + 1
            Record.HTMLRowNumber = RowNumber.ToString
            Add(Record)
        End While
        _TotalNumberRows = RowNumber

    End Sub
End Class
