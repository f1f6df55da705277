Imports JalnoNix.Entities

Imports System.Data.OleDb

Namespace AccessClient
    Partial Public Class AccessProvider
        Inherits RSProvider
#Region " Methods "


        '*******************************************************
        '
        ' ScheduleHistory Methods
        '
        '*******************************************************


        '''	-----------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a collection of Schedule jobs run today showing latest.
        ''' </summary>
        ''' <returns>The collection of <see cref="ScheduleHistoryDetails">ScheduleHistoryDetails</see>
        ''' objects.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function GetScheduleJobsRunToday() As List(Of ScheduleHistoryDetails)
            ' Access date literals are wrapped in # and read here as year/month/day. Month and day
            ' are not zero-padded. Together the two bounds cover the local day from 00:00:00 up to,
            ' but not including, the next midnight.
            Dim nextDay As Date = Now.Date.AddDays(1)
            Dim StartDate As String = "#" & Now.Year & "/" & Now.Month & "/" & Now.Day & " 00:00:00#"
            ' Because nextDay comes from Now.Date.AddDays(1), month and year ends roll over
            ' correctly: on day 31 of month 12 the end bound becomes day 1 of month 1 of the
            ' following year.
            Dim EndDate As String = "#" & nextDay.Year & "/" & nextDay.Month & "/" & nextDay.Day & " 00:00:00#"

            ' ScheduleHistory.* keeps every history column, and the job description and folder ID
            ' are added to each row from the joined tables.
            Dim strSQL As String = "Select "
            strSQL += "ScheduleHistory.*, "
            strSQL += "ScheduleJobs.JobDescription, "
            strSQL += "Folders.FolderID "
            ' Access needs each extra join nested in parentheses: history joins to its job, and
            ' the job joins to its report, which joins to the report's folder. Because every join
            ' is inner, a history row is left out when its job, report or folder row is missing.
            strSQL += "FROM (ScheduleHistory INNER JOIN ScheduleJobs "
            strSQL += "On ScheduleHistory.JobID = ScheduleJobs.JobID) INNER JOIN (Folders INNER JOIN Reports "
            strSQL += "On Folders.FolderID = Reports.FolderID) "
            strSQL += "On ScheduleJobs.ReportID = Reports.ReportID "
            ' A row with a NULL EndTime fails both comparisons, so entries with no end time yet
            ' are not returned. Deleted = 0 keeps only rows whose Deleted flag is false.
            strSQL += "WHERE (ScheduleHistory.EndTime >= " & StartDate & ") And (ScheduleHistory.EndTime < " & EndDate & ") AND Deleted = 0 "
            ' Newest first: the job that finished most recently today is the first item of the
            ' returned list.
            strSQL += "ORDER BY ScheduleHistory.EndTime DESC "

            ' Each method opens its own connection, and the Using block closes it on return or on
            ' an exception, so no connection is held between calls.
            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                connection.Open()
                ' The Return expression is evaluated before End Using disposes the connection, so
                ' all reading of the reader has to happen inside
                ' GetScheduleHistoryCollectionFromReader; the list it builds is what the caller
                ' keeps.
                Return GetScheduleHistoryCollectionFromReader(ExecuteReader(command))
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Add a new ScheduleHistory record
        ''' </summary>
        ''' <param name="scheduleHistory">A populated <see cref="ScheduleHistoryDetails">ScheduleHistoryDetails</see>
        ''' object containing data to insert.</param>
        ''' <returns>The number of rows affected.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function InsertScheduleHistory(scheduleHistory As ScheduleHistoryDetails) As Integer

            ' HistoryID is a string key supplied by the caller, not a generated number, so the
            ' method returns the affected row count and not an identity value. The OleDb provider
            ' binds parameters by position, not by their @ names, so the Parameters.Add calls
            ' below must keep the order of this column list.
            Dim strSQL As String = "INSERT INTO ScheduleHistory(HistoryID, JobID, FileName, FileType, Status, StartTime, EndTime, ExecutionTime, EmailedTo, CurrentInstance, JobMessage, Deleted) VALUES (@HistoryID, @JobID, @FileName, @FileType, @Status, @StartTime, @EndTime, @ExecutionTime, @EmailedTo, @CurrentInstance, @JobMessage, @Deleted)"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@HistoryID", OleDbType.VarChar, 255).Value = scheduleHistory.HistoryID
                ' JobID is the value GetScheduleJobsRunToday joins on to reach ScheduleJobs.
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = scheduleHistory.JobID
                ' A FileName or FileType that is empty or all spaces is stored as NULL instead of
                ' a blank string. Both properties must not be Nothing, since calling Trim on
                ' Nothing throws a NullReferenceException before any database work.
                If scheduleHistory.FileName.Trim().Length = 0 Then
                    command.Parameters.Add("@FileName", OleDbType.VarChar, 255).Value = DBNull.Value
                Else
                    command.Parameters.Add("@FileName", OleDbType.VarChar, 255).Value = scheduleHistory.FileName
                End If
                If scheduleHistory.FileType.Trim().Length = 0 Then
                    command.Parameters.Add("@FileType", OleDbType.VarChar, 50).Value = DBNull.Value
                Else
                    command.Parameters.Add("@FileType", OleDbType.VarChar, 50).Value = scheduleHistory.FileType
                End If
                command.Parameters.Add("@Status", OleDbType.VarChar, 50).Value = scheduleHistory.Status
                ' StartTime and EndTime go in as Date parameters, so no date-literal formatting is
                ' needed here, unlike GetScheduleJobsRunToday.
                command.Parameters.Add("@StartTime", OleDbType.Date).Value = scheduleHistory.StartTime
                command.Parameters.Add("@EndTime", OleDbType.Date).Value = scheduleHistory.EndTime
                command.Parameters.Add("@ExecutionTime", OleDbType.VarChar, 50).Value = scheduleHistory.ExecutionTime
                ' EmailedTo and JobMessage are added without a size, so the provider takes their
                ' length from the value.
                command.Parameters.Add("@EmailedTo", OleDbType.VarChar).Value = scheduleHistory.EmailedTo
                ' CurrentInstance is one character; the update methods in this file write 'Y' or
                ' 'N' to it.
                command.Parameters.Add("@CurrentInstance", OleDbType.VarChar, 1).Value = scheduleHistory.CurrentInstance
                command.Parameters.Add("@JobMessage", OleDbType.VarChar).Value = scheduleHistory.JobMessage
                command.Parameters.Add("@Deleted", OleDbType.Boolean).Value = scheduleHistory.Deleted

                connection.Open()
                ' The row count from ExecuteNonQuery, 1 for a single inserted row, is returned as
                ' it is.
                Return ExecuteNonQuery(command)
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Add a queued ScheduleHistory record
        ''' </summary>
        ''' <returns>The number of rows affected.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function InsertScheduleHistoryQueue(historyID As String, jobID As Integer, fileType As String, status As String, scheduledStartTime As DateTime, deleted As Boolean) As Integer

            ' Creates a queued row with only the key, job, file type, status, scheduled start and
            ' deleted flag. FileName, StartTime, EndTime, ExecutionTime, EmailedTo,
            ' CurrentInstance and JobMessage get the table's defaults until
            ' UpdateScheduleHistoryOnCompletion writes them for the same HistoryID.
            Dim strSQL As String = "INSERT INTO ScheduleHistory(HistoryID, JobID, FileType, Status, ScheduledStartTime, Deleted) VALUES (@HistoryID, @JobID, @FileType, @Status, @ScheduledStartTime, @Deleted)"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@HistoryID", OleDbType.VarChar, 255).Value = historyID
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID
                ' Unlike InsertScheduleHistory, fileType is neither trimmed nor turned into NULL
                ' when blank; it is stored as given.
                command.Parameters.Add("@FileType", OleDbType.VarChar, 50).Value = fileType
                command.Parameters.Add("@Status", OleDbType.VarChar, 50).Value = status
                ' The planned time goes to the separate ScheduledStartTime column. StartTime is
                ' written later, either by UpdateScheduleHistoryStatus when the status becomes
                ' Running or by UpdateScheduleHistoryOnCompletion.
                command.Parameters.Add("@ScheduledStartTime", OleDbType.Date).Value = scheduledStartTime
                command.Parameters.Add("@Deleted", OleDbType.Boolean).Value = deleted

                connection.Open()
                Return ExecuteNonQuery(command)
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Marks a ScheduleHistory record as the current instance.
        ''' </summary>
        ''' <returns>The number of rows affected.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function UpdateCurrentInstance(historyID As String) As Integer

            ' Sets the flag on the row with this HistoryID without touching the job's other rows.
            ' To leave one flagged row per job, call the JobID overload first to clear the old
            ' flags and this overload second, since the reverse order would clear the flag just
            ' set.
            Dim strSQL As String = "UPDATE ScheduleHistory SET CurrentInstance = 'Y' WHERE HistoryID = @HistoryID"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                ' A HistoryID with no matching row changes nothing, and the method returns 0.
                command.Parameters.Add("@HistoryID", OleDbType.VarChar, 255).Value = historyID
                connection.Open()
                Return ExecuteNonQuery(command)
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Clears the current instance flag for all ScheduleHistory records of a job.
        ''' </summary>
        ''' <returns>The number of rows affected.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function UpdateCurrentInstance(jobID As Integer) As Integer

            ' Only rows still flagged 'Y' change, so the return is the number of flags cleared: 1
            ' for a job with one earlier current instance, and 0 without error for a job with
            ' none. Rows holding NULL or any other value stay as they are.
            Dim strSQL As String = "UPDATE ScheduleHistory SET CurrentInstance = 'N' WHERE JobID = @JobID AND CurrentInstance = 'Y'"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID
                connection.Open()
                Return ExecuteNonQuery(command)
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Updates the status of a ScheduleHistory record.
        ''' </summary>
        ''' <returns>The number of rows affected.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function UpdateScheduleHistoryStatus(historyID As String, status As String) As Integer

            Dim strSQL As String = ""
            ' Only the status Running also stamps StartTime. Any other status, such as Success,
            ' rewrites Status alone, so StartTime keeps whatever an earlier Running update or
            ' insert stored.
            If status = "Running" Then
                strSQL = "UPDATE ScheduleHistory SET Status = @Status, StartTime = @StartTime WHERE HistoryID = @HistoryID"
            Else
                strSQL = "UPDATE ScheduleHistory SET Status = @Status WHERE HistoryID = @HistoryID"
            End If

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                ' Binding is positional, so @StartTime is added between @Status and @HistoryID
                ' only in the Running case, where that SQL has the extra placeholder; the
                ' parameter list must always match the SQL chosen above.
                command.Parameters.Add("@Status", OleDbType.VarChar, 255).Value = status
                If status = "Running" Then
                    ' StartTime comes from this machine's local clock at the moment of the update,
                    ' not from the caller.
                    command.Parameters.Add("@StartTime", OleDbType.Date).Value = Now
                End If
                command.Parameters.Add("@HistoryID", OleDbType.VarChar, 255).Value = historyID
                connection.Open()
                Return ExecuteNonQuery(command)
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Updates a ScheduleHistory record when the job has completed.
        ''' </summary>
        ''' <returns>The number of rows affected.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function UpdateScheduleHistoryOnCompletion(historyID As String, fileName As String, status As String, startTime As DateTime, endTime As DateTime, executionTime As String, emailedTo As String, jobMessage As String) As Integer

            ' Writes the whole outcome of a run onto the row kept under this HistoryID. This
            ' includes StartTime, which replaces any value stamped by UpdateScheduleHistoryStatus
            ' with the caller's startTime. The parameters below follow this SET order, with
            ' @HistoryID last, because binding is positional.
            Dim strSQL As String = "UPDATE ScheduleHistory SET FileName = @FileName, Status = @Status, StartTime = @StartTime, EndTime = @EndTime, ExecutionTime = @ExecutionTime, EmailedTo = @EmailedTo, CurrentInstance = @CurrentInstance, JobMessage = @JobMessage WHERE HistoryID = @HistoryID"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                ' fileName is stored as given; blank names are not turned into NULL here as they
                ' are in InsertScheduleHistory.
                command.Parameters.Add("@FileName", OleDbType.VarChar, 255).Value = fileName
                command.Parameters.Add("@Status", OleDbType.VarChar, 255).Value = status
                command.Parameters.Add("@StartTime", OleDbType.Date).Value = startTime
                command.Parameters.Add("@EndTime", OleDbType.Date).Value = endTime
                command.Parameters.Add("@ExecutionTime", OleDbType.VarChar, 255).Value = executionTime
                command.Parameters.Add("@EmailedTo", OleDbType.VarChar, 255).Value = emailedTo
                ' The flag is derived from the status: Success gives 'Y', and any other status,
                ' for example Failed, gives 'N'. Only this row changes, so clearing an earlier 'Y'
                ' on the same job is left to the JobID overload of UpdateCurrentInstance.
                If status = "Success" Then
                    command.Parameters.Add("@CurrentInstance", OleDbType.VarChar, 255).Value = "Y"
                Else
                    command.Parameters.Add("@CurrentInstance", OleDbType.VarChar, 255).Value = "N"
                End If
                command.Parameters.Add("@JobMessage", OleDbType.VarChar).Value = jobMessage
                command.Parameters.Add("@HistoryID", OleDbType.VarChar, 255).Value = historyID
                connection.Open()
                Return ExecuteNonQuery(command)
            End Using
        End Function


        '*******************************************************
        '
        ' ScheduleOption Methods
        '
        '*******************************************************


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the Schedule options of a job.
        ''' </summary>
        ''' <returns>The collection of <see cref="ScheduleOptionDetails">ScheduleOptionDetails</see>
        ''' objects.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function GetScheduleOptionsByJobID(jobID As Integer) As List(Of ScheduleOptionDetails)

            ' There is no ORDER BY, so the list comes back in whatever order the engine reads the
            ' rows.
            Dim strSQL As String = "SELECT * FROM ScheduleOptions WHERE JobID = @JobID"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID
                connection.Open()
                Return GetScheduleOptionCollectionFromReader(ExecuteReader(command))
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Gets a Schedule option by its ID.
        ''' </summary>
        ''' <returns>A <see cref="ScheduleOptionDetails">ScheduleOptionDetails</see> object,
        ''' or <c>Nothing</c> if not found.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function GetScheduleOptionByID(scheduleOptionID As Integer) As ScheduleOptionDetails

            Dim strSQL As String = "SELECT * FROM ScheduleOptions WHERE ScheduleOptionID = @ScheduleOptionID"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@ScheduleOptionID", OleDbType.Integer).Value = scheduleOptionID
                connection.Open()
                ' CommandBehavior.SingleRow asks for at most one row. When no row has this ID, the
                ' method returns Nothing rather than throwing.
                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    Return GetScheduleOptionFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the value of a Schedule option of a job by its description.
        ''' </summary>
        ''' <returns>The option value, or an empty string if not found.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function GetScheduleOptionValueByJobIDAndDescription(jobID As Integer, optionDescription As String) As String

            ' Only OptionValue is read. A missing row returns String.Empty, and a row whose
            ' OptionValue is NULL also yields an empty string, because DBNull.ToString returns
            ' String.Empty, so both cases give the caller the same result.
            Dim strSQL As String = "SELECT OptionValue FROM ScheduleOptions WHERE JobID = @JobID AND OptionDescription = @OptionDescription"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID
                command.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = optionDescription
                connection.Open()
                ' If several rows share this JobID and description, SingleRow and the single Read
                ' mean only the first row returned is used.
                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    Return reader("OptionValue").ToString()
                Else
                    Return String.Empty
                End If
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Adds a Schedule option, or updates its value if it already exists.
        ''' </summary>
        ''' <returns>The ID of the inserted option, or the number of rows updated.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function InsertScheduleOption(scheduleOption As ScheduleOptionDetails) As Integer

            ' Upsert in two steps on two separate connections: first find a row for this JobID and
            ' OptionDescription, then either insert a new row or update that row's value.
            ' recordCount can only reach 1, since at most one row is read.
            Dim strSQL As String = "SELECT * FROM ScheduleOptions WHERE JobID = @JobID AND OptionDescription = @OptionDescription"
            Dim recordCount As Integer = 0
            Dim existingOptionID As Integer = 0

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = scheduleOption.JobID
                command.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = scheduleOption.OptionDescription
                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    recordCount += 1
                    ' The first matching row's ScheduleOptionID is kept for the update branch.
                    existingOptionID = CInt(reader("ScheduleOptionID"))
                End If
            End Using

            If recordCount = 0 Then
                ' Insert branch: the return value is the new ScheduleOptionID from SELECT
                ' @@IDENTITY, not a row count.
                Dim strInsertSQL As String = "INSERT INTO ScheduleOptions(JobID, OptionDescription, OptionValue) VALUES (@JobID, @OptionDescription, @OptionValue)"
                Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                    Dim command As OleDbCommand = New OleDbCommand(strInsertSQL, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@JobID", OleDbType.Integer).Value = scheduleOption.JobID
                    command.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = scheduleOption.OptionDescription
                    ' OptionValue is sized to 2000 characters here and in both update statements
                    ' for this table.
                    command.Parameters.Add("@OptionValue", OleDbType.VarChar, 2000).Value = scheduleOption.OptionValue
                    connection.Open()
                    ExecuteNonQuery(command)
                    ' In Access, SELECT @@IDENTITY returns the last autonumber generated on the
                    ' current connection, so it has to run on this same open connection right
                    ' after the insert; a fresh connection would not see this insert. CInt turns
                    ' the scalar into the returned ID.
                    Return CInt(New OleDbCommand("SELECT @@IDENTITY", connection).ExecuteScalar())
                End Using
            Else
                ' Update branch: only OptionValue changes, for the ID found above, and the return
                ' is the affected row count. So the two branches return different kinds of number,
                ' e.g. a new option that gets ID 57 returns 57, while updating an existing one
                ' returns 1.
                Dim strUpdateSQL As String = "UPDATE ScheduleOptions SET OptionValue = @OptionValue WHERE ScheduleOptionID = @ScheduleOptionID"
                Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                    Dim command As OleDbCommand = New OleDbCommand(strUpdateSQL, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@OptionValue", OleDbType.VarChar, 2000).Value = scheduleOption.OptionValue
                    command.Parameters.Add("@ScheduleOptionID", OleDbType.Integer).Value = existingOptionID
                    connection.Open()
                    Return ExecuteNonQuery(command)
                End Using
            End If
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Update Schedule option
        ''' </summary>
        ''' <returns><c>True</c> if successful; otherwise <c>False</c>.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function UpdateScheduleOption(scheduleOption As ScheduleOptionDetails) As Boolean

            ' Keyed by JobID plus OptionDescription rather than by ID. Nothing is inserted when no
            ' row matches, and the method then returns False. It returns True only when exactly
            ' one row changed, so when two rows share the job and description both are updated,
            ' yet the result is False.
            Dim strSQL As String = "UPDATE ScheduleOptions SET OptionValue = @OptionValue WHERE JobID = @JobID AND OptionDescription = @OptionDescription"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@OptionValue", OleDbType.VarChar, 2000).Value = scheduleOption.OptionValue
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = scheduleOption.JobID
                command.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = scheduleOption.OptionDescription
                connection.Open()
                Return ExecuteNonQuery(command) = 1
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Delete a Schedule option by its ID.
        ''' </summary>
        ''' <returns><c>True</c> if successful; otherwise <c>False</c>.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function DeleteScheduleOptionByID(scheduleOptionID As Integer) As Boolean

            ' True only when exactly one row was removed; an unknown ID deletes nothing and
            ' returns False.
            Dim strSQL As String = "DELETE FROM ScheduleOptions WHERE ScheduleOptionID = @ScheduleOptionID"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@ScheduleOptionID", OleDbType.Integer).Value = scheduleOptionID
                connection.Open()
                Return ExecuteNonQuery(command) = 1
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Delete a Schedule option of a job by its description.
        ''' </summary>
        ''' <returns><c>True</c> if successful; otherwise <c>False</c>.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function DeleteScheduleOptionByJobIDAndDescription(jobID As Integer, optionDescription As String) As Boolean

            ' Removes every row with this job and description, but the result is True only for a
            ' count of exactly one.
            Dim strSQL As String = "DELETE FROM ScheduleOptions WHERE JobID = @JobID AND OptionDescription = @OptionDescription"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID
                command.Parameters.Add("@OptionDescription", OleDbType.VarChar, 255).Value = optionDescription
                connection.Open()
                Return ExecuteNonQuery(command) = 1
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Delete the Schedule options of a job.
        ''' </summary>
        ''' <returns><c>True</c> if exactly one row was deleted; otherwise <c>False</c>.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function DeleteScheduleOptionByJobID(jobID As Integer) As Boolean

            ' All options of the job are deleted, but the count is compared with 1. A job with
            ' three options has all three removed and returns False, and a job with none also
            ' returns False, so False here does not mean rows remain.
            Dim strSQL As String = "DELETE FROM ScheduleOptions WHERE JobID = @JobID"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID
                connection.Open()
                Return ExecuteNonQuery(command) = 1
            End Using
        End Function


        '*******************************************************
        '
        ' ScheduleParameter Methods
        '
        '*******************************************************


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the Schedule parameters of a job.
        ''' </summary>
        ''' <returns>The collection of <see cref="ScheduleParameterDetails">ScheduleParameterDetails</see>
        ''' objects.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function GetScheduleParameterByJobID(jobID As Integer) As List(Of ScheduleParameterDetails)

            ' Ordered by ParameterID ascending, so the list keeps the same order across calls.
            Dim strSQL As String = "SELECT * FROM ScheduleParameters WHERE JobID = @JobID ORDER BY ParameterID"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID
                connection.Open()
                Return GetScheduleParameterCollectionFromReader(ExecuteReader(command))
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Add a new Schedule parameter
        ''' </summary>
        ''' <returns>The ID of the inserted parameter.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function InsertScheduleParameter(scheduleParameter As ScheduleParameterDetails) As Integer

            ' ParameterName and ParameterValue are bound as VarChar of 50 characters, and
            ' IncludeValue and DateToken as Boolean values, in the order of the column list.
            Dim strSQL As String = "INSERT INTO ScheduleParameters (JobID, ParameterName, ParameterValue, IncludeValue, DateToken) VALUES (@JobID, @ParameterName, @ParameterValue, @IncludeValue, @DateToken)"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = scheduleParameter.JobID
                command.Parameters.Add("@ParameterName", OleDbType.VarChar, 50).Value = scheduleParameter.ParameterName
                command.Parameters.Add("@ParameterValue", OleDbType.VarChar, 50).Value = scheduleParameter.ParameterValue
                command.Parameters.Add("@IncludeValue", OleDbType.Boolean).Value = scheduleParameter.IncludeValue
                command.Parameters.Add("@DateToken", OleDbType.Boolean).Value = scheduleParameter.DateToken
                connection.Open()
                ExecuteNonQuery(command)
                ' As in InsertScheduleOption, @@IDENTITY must run on this same connection after
                ' the insert; the number returned is the autonumber Access generated for the new
                ' row.
                Return CInt(New OleDbCommand("SELECT @@IDENTITY", connection).ExecuteScalar())
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Delete the Schedule parameters of a job.
        ''' </summary>
        ''' <returns><c>True</c> if exactly one row was deleted; otherwise <c>False</c>.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function DeleteScheduleParameterByJobID(jobID As Integer) As Boolean

            ' Every parameter row of the job is deleted, but True needs exactly one deleted row: a
            ' job with two parameters loses both and returns False.
            Dim strSQL As String = "DELETE FROM ScheduleParameters WHERE JobID = @JobID"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID
                connection.Open()
                Return ExecuteNonQuery(command) = 1
            End Using
        End Function


        '*******************************************************
        '
        ' SharedDocument Methods
        '
        '*******************************************************


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Delete shared documents by document ID.
        ''' </summary>
        ''' <returns><c>True</c> if exactly one row was deleted; otherwise <c>False</c>.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function DeleteSharedDocumentByDocumentID(documentID As Integer) As Boolean

            ' Removes the document's share from every folder that holds it. With shares in two
            ' folders, both rows go and the method returns False, since True needs exactly one
            ' deleted row.
            Dim strSQL As String = "DELETE FROM SharedDocuments WHERE DocumentID = @DocumentID"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@DocumentID", OleDbType.Integer).Value = documentID
                connection.Open()
                Return ExecuteNonQuery(command) = 1
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Delete shared documents by folder ID.
        ''' </summary>
        ''' <returns><c>True</c> if exactly one row was deleted; otherwise <c>False</c>.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function DeleteSharedDocumentByFolderID(folderID As Integer) As Boolean

            ' Removes every share in the folder, whatever the document, with the same exactly-one
            ' rule for the Boolean result.
            Dim strSQL As String = "DELETE FROM SharedDocuments WHERE FolderID = @FolderID"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID
                connection.Open()
                Return ExecuteNonQuery(command) = 1
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Gets the shared documents of a folder.
        ''' </summary>
        ''' <returns>The collection of <see cref="SharedDocumentDetails">SharedDocumentDetails</see>
        ''' objects.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function GetSharedDocumentByFolderID(folderID As Integer) As List(Of SharedDocumentDetails)

            ' There is no ORDER BY, so the shares come back in the engine's read order.
            Dim strSQL As String = "SELECT * FROM SharedDocuments WHERE FolderID = @FolderID"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID
                connection.Open()
                Return GetSharedDocumentCollectionFromReader(ExecuteReader(command))
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Shares a document into a folder.
        ''' </summary>
        ''' <returns>The number of rows affected, or -99 if the document is already shared
        ''' in the folder.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function InsertSharedDocument(sharedDocument As SharedDocumentDetails) As Integer

            ' Check-then-insert on two connections: the first query only tests whether this
            ' DocumentID and FolderID pair already exists, and the second inserts the pair when it
            ' does not.
            Dim strSQL As String = "SELECT * FROM SharedDocuments WHERE DocumentID = @DocumentID AND FolderID = @FolderID"
            Dim recordCount As Integer = 0

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@DocumentID", OleDbType.Integer).Value = sharedDocument.DocumentID
                command.Parameters.Add("@FolderID", OleDbType.Integer).Value = sharedDocument.FolderID
                connection.Open()
                ' One Read on a SingleRow reader decides existence; the row's contents are not
                ' used.
                If ExecuteReader(command, CommandBehavior.SingleRow).Read() Then
                    recordCount += 1
                End If
            End Using

            If recordCount = 0 Then
                ' ModifiedBy and ModifiedDate come from the caller; the method does not stamp its
                ' own user or time.
                Dim strInsertSQL As String = "INSERT INTO SharedDocuments(DocumentID, FolderID, ModifiedBy, ModifiedDate) VALUES (@DocumentID, @FolderID, @ModifiedBy, @ModifiedDate)"
                Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                    Dim command As OleDbCommand = New OleDbCommand(strInsertSQL, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@DocumentID", OleDbType.Integer).Value = sharedDocument.DocumentID
                    command.Parameters.Add("@FolderID", OleDbType.Integer).Value = sharedDocument.FolderID
                    command.Parameters.Add("@ModifiedBy", OleDbType.VarChar).Value = sharedDocument.ModifiedBy
                    command.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = sharedDocument.ModifiedDate
                    connection.Open()
                    Return ExecuteNonQuery(command)
                End Using
            Else
                ' -99 marks a pair that is already shared, so callers can tell it apart from the
                ' row count of 1 returned after a new share is inserted.
                Return -99
            End If
        End Function


        '*******************************************************
        '
        ' TrustedSystem Methods
        '
        '*******************************************************


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Gets all Trusted Systems ordered by name.
        ''' </summary>
        ''' <returns>The collection of <see cref="TrustedSystemDetails">TrustedSystemDetails</see>
        ''' objects.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function GetTrustedSystems() As List(Of TrustedSystemDetails)

            ' The whole table is read and sorted by SystemName.
            Dim strSQL As String = "SELECT * FROM TrustedSystems ORDER By SystemName"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                connection.Open()
                Return GetTrustedSystemCollectionFromReader(ExecuteReader(command))
            End Using
        End Function


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Update Trusted System
        ''' </summary>
        ''' <param name="trustedSystem">A populated <see cref="TrustedSystemDetails">TrustedSystemDetails</see>
        ''' object containing data to update.</param>
        ''' <returns><c>True</c> if successful; otherwise <c>False</c>.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function UpdateTrustedSystem(trustedSystem As TrustedSystemDetails) As Boolean


            ' SystemName is the lookup key, and only ReturnURL changes. A system name with no row
            ' updates nothing and returns False.
            Dim strSQL As String = "UPDATE TrustedSystems SET ReturnURL = @ReturnURL WHERE SystemName = @SystemName"
            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text
                ' A ReturnURL of Nothing is written as NULL through DBNull.Value, because ADO.NET
                ' sends a NULL only for DBNull.Value. An empty string is stored as an empty
                ' string, not as NULL.
                If Not trustedSystem.ReturnURL Is Nothing Then
                    command.Parameters.Add("@ReturnURL", OleDbType.VarChar, 250).Value = trustedSystem.ReturnURL
                Else
                    command.Parameters.Add("@ReturnURL", OleDbType.VarChar, 250).Value = DBNull.Value
                End If
                ' Added after @ReturnURL to follow the positional order of the SET and WHERE
                ' placeholders.
                command.Parameters.Add("@SystemName", OleDbType.VarChar, 100).Value = trustedSystem.SystemName
                connection.Open()
                Return ExecuteNonQuery(command) = 1
            End Using
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Add a new TrustedSystem
        ''' </summary>
        ''' <param name="trustedSystem">A populated <see cref="TrustedSystemDetails">TrustedSystemDetails</see>
        ''' object containing data to insert.</param>
        ''' <returns>The number of rows affected.</returns>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function InsertTrustedSystem(trustedSystem As TrustedSystemDetails) As Integer

            ' SystemName is bound first and ReturnURL second to match the VALUES order, and the
            ' count returned is 1 for a new row.
            Dim strSQL As String = "INSERT INTO TrustedSystems(SystemName, ReturnURL) VALUES (@SystemName, @ReturnURL)"

            Using connection As OleDbConnection = New OleDbConnection(ConnectionString)
                Dim command As OleDbCommand = New OleDbCommand(strSQL, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@SystemName", OleDbType.VarChar, 100).Value = trustedSystem.SystemName
                ' Same NULL handling as UpdateTrustedSystem: Nothing becomes NULL, while an empty
                ' string is kept.
                If Not trustedSystem.ReturnURL Is Nothing Then
                    command.Parameters.Add("@ReturnURL", OleDbType.VarChar, 250).Value = trustedSystem.ReturnURL
                Else
                    command.Parameters.Add("@ReturnURL", OleDbType.VarChar, 250).Value = DBNull.Value
                End If

                connection.Open()
                Return ExecuteNonQuery(command)
            End Using
        End Function
#End Region

    End Class
End Namespace
