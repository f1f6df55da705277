Imports System.Data.SqlClient

Namespace SqlClient
    Partial Public Class SQLProvider
        Inherits RSProvider


#Region "Schedule Layout"

        ''' <summary>
        ''' Adds a new schedule layout to the database based on the supplied parameters.
        ''' </summary>
        ''' <param name="scheduleLayout">Instance of <see cref="ScheduleLayoutDetails"/> containing the details of the new schedule layout.</param>
        ''' <returns>Returns the ID of the new schedule layout.</returns>
        Public Overrides Function InsertScheduleLayout(ByVal scheduleLayout As ScheduleLayoutDetails) As Integer
            Dim SQL As String = "INSERT INTO ScheduleLayout(UserID, LayoutName, GridLayout, Description, DefaultLayout, AddedBy, AddedDate, ModifiedBy, ModifiedDate) VALUES (@UserID, @LayoutName, @GridLayout, @Description, @DefaultLayout, @AddedBy, @AddedDate, @ModifiedBy, @ModifiedDate)"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@UserID", System.Data.SqlDbType.Int).Value = scheduleLayout.UserID
                cmd.Parameters.Add("@LayoutName", System.Data.SqlDbType.VarChar, 255).Value = scheduleLayout.LayoutName
                cmd.Parameters.Add("@GridLayout", System.Data.SqlDbType.VarChar, 1000).Value = scheduleLayout.GridLayout
                ' An empty or whitespace-only description is stored as NULL; any other text is
                ' stored untrimmed.
                If scheduleLayout.Description Is Nothing OrElse scheduleLayout.Description.Trim.Length = 0 Then
                    cmd.Parameters.Add("@Description", System.Data.SqlDbType.VarChar, 1000).Value = DBNull.Value
                Else
                    cmd.Parameters.Add("@Description", System.Data.SqlDbType.VarChar, 1000).Value = scheduleLayout.Description
                End If
                cmd.Parameters.Add("@DefaultLayout", System.Data.SqlDbType.Bit).Value = scheduleLayout.DefaultLayout
                cmd.Parameters.Add("@AddedBy", System.Data.SqlDbType.VarChar, 255).Value = scheduleLayout.AddedBy
                ' SqlDbType.Date keeps only the date part, so no time of day is stored for
                ' AddedDate or ModifiedDate on layouts.
                cmd.Parameters.Add("@AddedDate", System.Data.SqlDbType.Date).Value = scheduleLayout.AddedDate
                cmd.Parameters.Add("@ModifiedBy", System.Data.SqlDbType.VarChar, 255).Value = scheduleLayout.ModifiedBy
                cmd.Parameters.Add("@ModifiedDate", System.Data.SqlDbType.Date).Value = scheduleLayout.ModifiedDate
                cn.Open()
                ExecuteNonQuery(cmd)
                ' This is read on cn, the connection that ran the insert, because @@IDENTITY is
                ' per session; a new connection would not return this insert's value. The ID has
                ' to be known before the default flag can be moved to the new row.
                Dim scheduleLayoutID As Integer = CInt(New SqlCommand("Select @@IDENTITY", cn).ExecuteScalar())
                ' The insert has already written DefaultLayout = 1, so until this call the user
                ' can hold two defaults. The call clears all of the user's layouts and then sets
                ' this one again.
                If scheduleLayout.DefaultLayout = True Then
                    UpdateDefaultScheduleLayout(scheduleLayoutID, scheduleLayout.UserID)
                End If
                Return scheduleLayoutID
            End Using
        End Function

        ''' <summary>
        ''' Updates an existing schedule layout based on the supplied parameters 
        ''' </summary>
        ''' <param name="scheduleLayout">instance fo <see cref="ScheduleLayoutDetails"/> containing the details of the schedule layout to be updated</param>
        ''' <returns>True if updated else false</returns>
        Public Overrides Function UpdateScheduleLayout(ByVal scheduleLayout As ScheduleLayoutDetails) As Boolean
            ' GridLayout, UserID and the Added fields are not changed here; grid changes go
            ' through UpdateGridLayout.
            Dim SQL As String = "UPDATE ScheduleLayout Set LayoutName = @LayoutName, Description = @Description, ModifiedBy = @ModifiedBy, ModifiedDate = @ModifiedDate WHERE ScheduleLayoutID = @ScheduleLayoutID"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@LayoutName", System.Data.SqlDbType.VarChar, 255).Value = scheduleLayout.LayoutName
                ' Same rule as on insert: empty or whitespace-only text becomes NULL, so an update
                ' can clear a description.
                If scheduleLayout.Description Is Nothing OrElse scheduleLayout.Description.Trim.Length = 0 Then
                    cmd.Parameters.Add("@Description", System.Data.SqlDbType.VarChar, 1000).Value = DBNull.Value
                Else
                    cmd.Parameters.Add("@Description", System.Data.SqlDbType.VarChar, 1000).Value = scheduleLayout.Description
                End If
                cmd.Parameters.Add("@ModifiedBy", System.Data.SqlDbType.VarChar, 255).Value = scheduleLayout.ModifiedBy
                cmd.Parameters.Add("@ModifiedDate", System.Data.SqlDbType.Date).Value = scheduleLayout.ModifiedDate
                cmd.Parameters.Add("@ScheduleLayoutID", System.Data.SqlDbType.Int).Value = scheduleLayout.ID
                cn.Open()
                Dim iResult As Integer = ExecuteNonQuery(cmd)
                ' Only turning the default on is handled here. Passing False leaves the stored
                ' flag as it was, so a layout stops being the default only when another layout
                ' takes it. UserID must be the owner of the layout, since it selects whose layouts
                ' are cleared.
                If scheduleLayout.DefaultLayout = True Then
                    UpdateDefaultScheduleLayout(scheduleLayout.ID, scheduleLayout.UserID)
                End If
                ' The result reflects the name and description update only, not the default
                ' change.
                Return iResult = 1
            End Using
        End Function

        ''' <summary>
        ''' Updates the status of Default Schedule Layout based on the supplied parameters.
        ''' </summary>
        ''' <param name="ID">Id identifying an existing <see cref="ScheduleLayoutDetails"/></param>
        ''' <param name="userID">Id of User identifying an existing Schedule Layout.</param>
        ''' <returns>True if updated else false.</returns>
        Public Overrides Function UpdateDefaultScheduleLayout(ByVal ID As Integer, ByVal userID As Integer) As Boolean
            ' Clearing runs before setting, so afterward the user has one default when ID is one
            ' of that user's layouts. In the other order the new default would be cleared as well.
            ' The two updates use separate connections with no transaction, so between them the
            ' user has no default, and if the second update fails the user is left with none.
            Dim SQL As String = "UPDATE ScheduleLayout Set DefaultLayout = 0 WHERE UserID = @UserID"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@UserID", System.Data.SqlDbType.Int).Value = userID
                cn.Open()
                ExecuteNonQuery(cmd)
            End Using
            SQL = "UPDATE ScheduleLayout Set DefaultLayout = 1 WHERE ScheduleLayoutID = @ScheduleLayoutID"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@ScheduleLayoutID", System.Data.SqlDbType.Int).Value = ID
                cn.Open()
                Dim iResult As Integer = ExecuteNonQuery(cmd)
                ' The result reflects only the second update. How many rows the first update
                ' cleared does not count.
                Return iResult = 1
            End Using
        End Function

        ''' <summary>
        ''' Updates the existing grid layout based on the supplied parameters
        ''' </summary>
        ''' <param name="ID">Id identifying an existing <see cref="ScheduleLayoutDetails"/></param>
        ''' <param name="newGridLayout">String containing the details of the new grid layout</param>
        ''' <returns>True if updated else false</returns>
        Public Overrides Function UpdateGridLayout(ByVal ID As Integer, ByVal newGridLayout As String) As Boolean
            ' Only the grid text changes; the name, description and default flag are left as they
            ' are.
            Dim SQL As String = "UPDATE ScheduleLayout Set GridLayout = @GridLayout WHERE ScheduleLayoutID = @ScheduleLayoutID"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@GridLayout", System.Data.SqlDbType.VarChar, 1000).Value = newGridLayout
                cmd.Parameters.Add("@ScheduleLayoutID", System.Data.SqlDbType.Int).Value = ID
                cn.Open()
                Dim iResult As Integer = ExecuteNonQuery(cmd)
                Return iResult = 1
            End Using
        End Function

        ''' <summary>
        ''' Deletes a schedule layout based on the supplied parameters.
        ''' </summary>
        ''' <param name="scheduleLayoutID">Schedule Layout ID for which to delete.</param>
        ''' <returns>True if deleted else false</returns>
        Public Overrides Function DeleteScheduleLayoutByID(ByVal scheduleLayoutID As Integer) As Boolean
            ' This is a hard delete. The user's default flag is not moved, so deleting the default
            ' layout leaves the user with none.
            Dim SQL As String = "DELETE FROM ScheduleLayout WHERE ScheduleLayoutID = @ScheduleLayoutID"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@ScheduleLayoutID", System.Data.SqlDbType.Int).Value = scheduleLayoutID
                cn.Open()
                Dim iResult As Integer = ExecuteNonQuery(cmd)
                Return iResult = 1
            End Using
        End Function
#End Region

#Region "Schedule Log"

        ''' <summary>
        ''' Gets a collection of schedule logs based on the supplied parameters.
        ''' </summary>
        ''' <returns>Returns a collection of schedule logs based on the supplied parameters.</returns>
        Public Overrides Function GetScheduleLog() As List(Of ScheduleLogDetails)
            ' Reads the whole table with no filter or limit.
            Dim SQL As String = "Select * FROM ScheduleLog"

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cn.Open()
                Return GetScheduleLogCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Gets a collection of shedule logs filtered based on the supplied parameters.
        ''' </summary>
        ''' <param name="jobID">Unique identifier of the job.</param>
        ''' <returns>Returns a collection of ScheduleLog based on the supplied parameters.</returns>
        Public Overrides Function GetScheduleLogByJobID(ByVal jobID As Integer) As List(Of ScheduleLogDetails)
            Dim SQL As String = "Select * FROM ScheduleLog WHERE JobID = @JobID"

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@JobID", System.Data.SqlDbType.Int).Value = jobID
                cn.Open()
                Return GetScheduleLogCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Gets a collection of logs filtered based on the supplied parameters.
        ''' </summary>
        ''' <param name="historyID">Unique Identifier of History.</param>
        ''' <returns>Returns a collection of ScheduleLog  based on the supplied parameters.</returns>
        Public Overrides Function GetScheduleLogByHistoryID(ByVal historyID As String) As List(Of ScheduleLogDetails)
            ' Ordered by ID, so entries come back in insertion order. The other log reads have no
            ' ORDER BY and return rows in no set order.
            Dim SQL As String = "Select * FROM ScheduleLog WHERE HistoryID = @HistoryID ORDER BY ID"

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@HistoryID", System.Data.SqlDbType.VarChar, 255).Value = historyID
                cn.Open()
                Return GetScheduleLogCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Gets a collection of schedule log entries that track when a job was queued 
        ''' on demand and which users queued the job.
        ''' </summary>
        ''' <param name="historyID">Unique Identifier of History.</param>
        ''' <returns>Returns a collection of ScheduleLog  based on the supplied parameters.</returns>
        Public Overrides Function GetQueuedOnDemandJobByHistoryID(ByVal historyID As String) As List(Of ScheduleLogDetails)
            ' The status text is matched exactly, spaces included. It is log text and is not the
            ' ScheduleHistory status 'QueuedOnDemand' used by GetQueuedOnDemandJobs.
            Dim SQL As String = "Select * FROM ScheduleLog WHERE HistoryID = @HistoryID And Status = 'Queued On Demand'"

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@HistoryID", System.Data.SqlDbType.VarChar, 255).Value = historyID
                cn.Open()
                Return GetScheduleLogCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Inserts a new schedule log in database based on the supplied parameters.
        ''' </summary>
        ''' <param name="scheduleLog">Instance of ScheduleLog to be inserted.</param>
        ''' <returns>The unique identifier of the schedule log inserted.</returns>
        Public Overrides Function InsertScheduleLog(ByVal scheduleLog As ScheduleLogDetails) As Integer
            Dim SQL As String = "INSERT INTO ScheduleLog(JobID, HistoryID, Status, Notes, ModifiedDate) VALUES (@JobID, @HistoryID, @Status, @Notes, @ModifiedDate)"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@JobID", System.Data.SqlDbType.Int).Value = scheduleLog.JobID
                cmd.Parameters.Add("@HistoryID", System.Data.SqlDbType.VarChar, 255).Value = scheduleLog.HistoryID
                cmd.Parameters.Add("@Status", System.Data.SqlDbType.VarChar, 255).Value = scheduleLog.Status
                cmd.Parameters.Add("@Notes", System.Data.SqlDbType.VarChar, 255).Value = scheduleLog.Notes
                ' DateTime keeps the time of day, which DeleteScheduleLogByDate compares against.
                cmd.Parameters.Add("@ModifiedDate", System.Data.SqlDbType.DateTime).Value = scheduleLog.ModifiedDate
                cn.Open()
                ExecuteNonQuery(cmd)
                ' This is read on the same connection as the insert, because @@IDENTITY is per
                ' session.
                Return CInt(New SqlCommand("SELECT @@IDENTITY", cn).ExecuteScalar())
            End Using
        End Function

        ''' <summary>
        ''' Deletes schedule logs filtered based on the supplied parameters.
        ''' </summary>
        ''' <param name="jobID">Unique Identifier of Job.</param>
        ''' <returns>Return True if deleted else false.</returns>
        Public Overrides Function DeleteScheduleLogByJobID(ByVal jobID As Integer) As Boolean
            Dim SQL As String = "DELETE FROM ScheduleLog WHERE JobID = @JobID"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@JobID", System.Data.SqlDbType.Int).Value = jobID
                cn.Open()
                Dim iResult As Integer = ExecuteNonQuery(cmd)
                Return (iResult > 0)
            End Using
        End Function

        ''' <summary>
        ''' Deletes schedule logs filtered based on the supplied parameters.
        ''' </summary>
        ''' <param name="historyID">Unique Identifier of History Object.</param>
        ''' <returns>Return True if deleted else false.</returns>
        Public Overrides Function DeleteScheduleLogByHistoryID(ByVal historyID As String) As Boolean
            Dim SQL As String = "DELETE FROM ScheduleLog WHERE HistoryID = @HistoryID"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@HistoryID", System.Data.SqlDbType.VarChar, 255).Value = historyID
                cn.Open()
                Dim iResult As Integer = ExecuteNonQuery(cmd)
                Return (iResult = 1)
            End Using
        End Function

        ''' <summary>
        ''' Deletes all schedule logs earlier than the supplied date.
        ''' </summary>
        ''' <param name="logDate">DateTime of the Log Entries to be deleted.</param>
        ''' <returns>Returns True if deleted else false.</returns>
        Public Overrides Function DeleteScheduleLogByDate(ByVal logDate As Date) As Boolean
            ' The comparison is strict, so entries whose ModifiedDate equals logDate are kept.
            Dim SQL As String = "DELETE FROM ScheduleLog WHERE ModifiedDate < @LogDate"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@LogDate", System.Data.SqlDbType.DateTime).Value = logDate
                cn.Open()
                Dim iResult As Integer = ExecuteNonQuery(cmd)
                Return (iResult > 0)
            End Using
        End Function

#End Region

#Region "Schedule History"

        ''' <summary>
        ''' Checks whether History with the specified file name exists or not.
        ''' </summary>
        ''' <param name="fileName">Name of the file.</param>
        ''' <returns>Returns True if exists else false.</returns>
        Public Overrides Function CheckForDuplicateHistory(ByVal fileName As String) As Boolean
            ' Only rows with Deleted = 0 count, so the file name of a soft-deleted run can be used
            ' again.
            Dim SQL As String = "SELECT FileName FROM ScheduleHistory WHERE FileName = @FileName AND Deleted = 0"
            Dim isDuplicate As Boolean = False
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@FileName", System.Data.SqlDbType.VarChar, 255).Value = fileName
                cn.Open()
                ' One row is enough to decide, and the reader is not read past the first match.
                If ExecuteReader(cmd).Read() Then
                    isDuplicate = True
                End If
                Return (isDuplicate)
            End Using
        End Function

        ''' <summary>
        ''' Deletes Schedule History matching the supplied parameters.
        ''' </summary>
        ''' <param name="jobID">Unique Identifier for Job Object.</param>
        ''' <returns>True if deleted else false.</returns>
        Public Overrides Function DeleteScheduleHistoryByJobID(ByVal jobID As Integer) As Boolean
            ' This is a soft delete: the rows stay in the table with Deleted = 1, and every read
            ' in this region skips them. Log entries for the job are not touched here;
            ' DeleteScheduleLogByJobID removes those.
            Dim SQL As String = "UPDATE ScheduleHistory SET Deleted = 1 WHERE JobID = @JobID"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@JobID", System.Data.SqlDbType.Int).Value = jobID
                cn.Open()
                Dim iResult As Integer = ExecuteNonQuery(cmd)
                Return (iResult > 0)
            End Using
        End Function

        ''' <summary>
        ''' Deletes Schedule history based on the supplied parameters. 
        ''' </summary>
        ''' <param name="historyID">Unique Identifier for History.</param>
        ''' <returns>True if deleted else false.</returns>
        Public Overrides Function DeleteScheduleHistoryByID(ByVal historyID As String) As Boolean
            ' Marks the run as deleted instead of removing it, so GetScheduleHistoryByID returns
            ' Nothing for it afterward.
            Dim SQL As String = "UPDATE ScheduleHistory SET Deleted = 1 WHERE HistoryID = @HistoryID"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@HistoryID", System.Data.SqlDbType.VarChar, 255).Value = historyID
                cn.Open()
                Dim iResult As Integer = ExecuteNonQuery(cmd)
                Return (iResult = 1)
            End Using
        End Function

        ''' <summary>
        ''' Retrieves a Schedule History for a Scheduled Job matching the supplied parameters.
        ''' </summary>
        ''' <param name="historyID">Unique Identifier for History object.</param>
        ''' <returns>Instance of ScheduleHistory  based on the supplied parameter.</returns>
        Public Overrides Function GetScheduleHistoryByID(ByVal historyID As String) As ScheduleHistoryDetails
            ' The inner joins return a run only when its job, the job's report and that report's
            ' folder all exist, and FolderID is the report's folder. Every history read below uses
            ' the same joins, so the same rule applies to all of them.
            Dim SQL As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID " _
                & "FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) " _
                & "INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID " _
                & "WHERE ScheduleHistory.HistoryID = @HistoryID AND Deleted = 0"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@HistoryID", System.Data.SqlDbType.VarChar, 255).Value = historyID
                cn.Open()
                ' SingleRow asks for at most one row. When nothing matches, whether the ID is
                ' unknown, soft-deleted or fails the joins, Nothing is returned.
                Dim reader As IDataReader = ExecuteReader(cmd, CommandBehavior.SingleRow)
                If reader.Read Then
                    Return GetScheduleHistoryFromReader(reader)
                End If
                Return Nothing
            End Using
        End Function

        ''' <summary>
        ''' Gets a collection of Schedule History related to a particular scheduled job
        ''' </summary>
        ''' <param name="jobID">Unique Identifier of the Job.</param>
        ''' <returns>Collection of ScheduleHistory  based on the supplied parameters.</returns>
        Public Overrides Function GetScheduleHistoryByJobID(ByVal jobID As Integer) As List(Of ScheduleHistoryDetails)
            ' Newest finish first.
            Dim SQL As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID " _
                & "FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) " _
                & "INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID " _
                & "WHERE ScheduleHistory.JobID = @JobID AND Deleted = 0 ORDER BY ScheduleHistory.EndTime DESC"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@JobID", System.Data.SqlDbType.Int).Value = jobID
                cn.Open()
                Return GetScheduleHistoryCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Gets the Schedule History related to a particular file name.
        ''' </summary>
        ''' <param name="fileName">Name of the file.</param>
        ''' <returns>Instance of ScheduleHistory  based on the supplied parameters.</returns>
        Public Overrides Function GetScheduleHistoryByFilename(ByVal fileName As String) As ScheduleHistoryDetails
            Dim SQL As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID " _
                & "FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) " _
                & "INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID " _
                & "WHERE ScheduleHistory.FileName = @Filename AND Deleted = 0"
            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@Filename", System.Data.SqlDbType.VarChar, 255).Value = fileName
                cn.Open()
                ' If several live runs share the file name, only the first row read is returned,
                ' and with no ORDER BY which one that is is not fixed.
                Dim reader As IDataReader = ExecuteReader(cmd, CommandBehavior.SingleRow)
                If reader.Read Then
                    Return GetScheduleHistoryFromReader(reader)
                End If
                Return Nothing
            End Using
        End Function

        ''' <summary>
        ''' Returns Collection of failed scheduled jobs. 
        ''' </summary>
        ''' <returns>Collection of schedulehistory  without considering any parameters.</returns>
        Public Overrides Function GetFailedScheduleHistory() As List(Of ScheduleHistoryDetails)
            ' Most recently started first.
            Dim SQL As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID " _
                & "FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) " _
                & "INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID " _
                & "WHERE ScheduleHistory.Status='Failed' AND Deleted = 0 ORDER BY ScheduleHistory.StartTime DESC "

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cn.Open()

                Return GetScheduleHistoryCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Gets a collection of schedule jobs that are awaiting execution or are being executed.
        ''' </summary>
        ''' <returns>Collection of all Scheduled Jobs in Queue.</returns>
        Public Overrides Function GetScheduleJobQueue() As List(Of ScheduleHistoryDetails)
            ' Covers the three states a run can be in before it finishes, with the earliest
            ' scheduled start first.
            Dim SQL As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID " _
                & "FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) " _
                & "INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID " _
                & "WHERE (ScheduleHistory.Status='Queued' OR ScheduleHistory.Status='Running' OR ScheduleHistory.Status='QueuedOnDemand') " _
                & "AND Deleted = 0 ORDER BY ScheduleHistory.ScheduledStartTime "

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cn.Open()

                Return GetScheduleHistoryCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Returns Collection of ScheduleHistory with status "Queued". 
        ''' </summary>
        ''' <returns>Collection of ScheduleHistory.</returns>
        Public Overrides Function GetQueuedJobs() As List(Of ScheduleHistoryDetails)
            ' Plain 'Queued' only; runs queued on demand are listed by GetQueuedOnDemandJobs.
            Dim SQL As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID " _
                & "FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) " _
                & "INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID " _
                & "WHERE ScheduleHistory.Status = 'Queued' AND Deleted = 0 " _
                & "ORDER BY ScheduleHistory.ScheduledStartTime"

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cn.Open()

                Return GetScheduleHistoryCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Gets a collection of schedulehistory based on the jobID that  are currently running.
        ''' </summary>
        ''' <param name="jobID">Unique Identifier of Job Object.</param>
        ''' <returns>Collection of ScheduleHistory for Running Job based on the supplied parameter.</returns>
        Public Overrides Function GetRunningJobsByJobID(ByVal jobID As Integer) As List(Of ScheduleHistoryDetails)
            ' A job can have more than one row marked Running. The list is ordered by earliest
            ' scheduled start and is empty when none is running.
            Dim SQL As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID " _
                & "FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) " _
                & "INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID " _
                & "WHERE ScheduleHistory.Status = 'Running' AND ScheduleHistory.JobID = @JobID AND Deleted = 0 ORDER BY ScheduleHistory.ScheduledStartTime ASC"

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@JobID", System.Data.SqlDbType.Int).Value = jobID
                cn.Open()

                Return GetScheduleHistoryCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Gets a collection of schedulehistory based on the jobID that were run within the last 45 minutes.
        ''' Only successful runs are returned.
        ''' </summary>
        ''' <param name="jobID">Unique Identifier of Job Object.</param>
        ''' <returns>Collection of ScheduleHistory for Recent Runned Jobs.</returns>
        Public Overrides Function GetRecentlyRunJobsByJobID(ByVal jobID As Integer) As List(Of ScheduleHistoryDetails)
            Dim SQL As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID " _
                & "FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) " _
                & "INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID " _
                & "WHERE ScheduleHistory.Status = 'Success' AND ScheduleHistory.JobID = @JobID AND ScheduleHistory.EndTime > @EndTime AND Deleted = 0 ORDER BY ScheduleHistory.EndTime DESC"

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@JobID", System.Data.SqlDbType.Int).Value = jobID
                ' The cutoff is the local clock minus 45 minutes: at 10:30 only runs ending after
                ' 9:45 are returned. EndTime is compared strictly and must be stored in the same
                ' local time for this window to hold.
                cmd.Parameters.Add("@EndTime", System.Data.SqlDbType.DateTime).Value = Now.AddMinutes(-45)
                cn.Open()

                Return GetScheduleHistoryCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Gets a collection of schedule jobs that are Queued on Demand.
        ''' </summary>
        ''' <returns>Collection of Schedule Jobs in QueuedOnDemand.</returns>
        Public Overrides Function GetQueuedOnDemandJobs() As List(Of ScheduleHistoryDetails)
            Dim SQL As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID " _
                & "FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) " _
                & "INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID " _
                & "WHERE ScheduleHistory.Status='QueuedOnDemand' AND Deleted = 0 ORDER BY ScheduleHistory.ScheduledStartTime "

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cn.Open()

                Return GetScheduleHistoryCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Returns all successfully run scheduled jobs, most recent first.
        ''' </summary>
        ''' <returns>Collection of ScheduleHistory.</returns> 
        Public Overrides Function GetScheduleLastJobsRun() As List(Of ScheduleHistoryDetails)
            ' No limit: every live successful run is returned.
            Dim SQL As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID " _
                & "FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) " _
                & "INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID " _
                & "WHERE ScheduleHistory.Status = 'Success' AND Deleted = 0 ORDER BY ScheduleHistory.EndTime DESC "

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cn.Open()

                Return GetScheduleHistoryCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

        ''' <summary>
        ''' Gets a collection of schedule jobs run today.
        ''' </summary>
        ''' <returns>Collection of ScheduleHistory.</returns>
        Public Overrides Function GetScheduleJobsRunToday() As List(Of ScheduleHistoryDetails)
            ' Built from the local date. The range runs from the start of that date up to, but
            ' not including, the start of the next day. It
            ' checks EndTime only, so runs of any status that ended today are returned.
            Dim todayDate As Date = Today
            Dim SQL As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID " _
                & "FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) " _
                & "INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID " _
                & "WHERE (ScheduleHistory.EndTime >= @DayStart) AND (ScheduleHistory.EndTime < @DayEnd" _
                & ") AND Deleted = 0 ORDER BY ScheduleHistory.EndTime DESC "

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(SQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@DayStart", System.Data.SqlDbType.DateTime).Value = todayDate
                cmd.Parameters.Add("@DayEnd", System.Data.SqlDbType.DateTime).Value = todayDate.AddDays(1)
                cn.Open()

                Return GetScheduleHistoryCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function

#End Region

    End Class

End Namespace
