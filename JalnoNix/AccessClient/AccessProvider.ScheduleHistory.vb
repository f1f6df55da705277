' Reads and writes three Access tables over OLE DB: ScheduleLayout (saved grid layouts per user),
' ScheduleLog (status entries per job run) and ScheduleHistory (job runs joined to their job,
' report and folder). Every method opens its own OleDbConnection from ConnectionString inside a
' Using block and builds a text command with positional parameters. It runs the command through
' the ExecuteReader or ExecuteNonQuery helpers and maps rows with the Get...FromReader helpers, so
' ConnectionString is the only state the methods share. The insert methods read the new autonumber
' with @@IDENTITY on the same connection, and the layout writers call UpdateDefaultScheduleLayout
' after their own write. History rows are soft-deleted through the Deleted flag, which every
' history read filters on, while layout and log rows are removed outright.
Imports System.Data.OleDb

Namespace AccessClient

    Partial Public Class AccessProvider
        Inherits Global.JalnoNix.RSProvider

#Region "Schedule Layouts"

        ''' <summary>
        ''' Returns the layout flagged as default for the given user, or Nothing when none is
        ''' flagged, mapping the row with GetScheduleLayoutFromReader.
        ''' </summary>
        Public Overrides Function GetDefaultScheduleLayout(ByVal userID As Integer) As ScheduleLayoutDetails

            Dim query As String = "SELECT * FROM ScheduleLayout WHERE UserID = @UserID And DefaultLayout = True"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                ' This is the only placeholder, so the positional binding OleDb uses cannot
                ' mismatch here.
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                connection.Open()
                ' With SingleRow only the first matching row is available, so if several of the
                ' user's rows are flagged, whichever the provider returns first wins.
                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)

                If reader.Read Then
                    Return GetScheduleLayoutFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' Returns only the stored GridLayout text of one layout by primary key, or Nothing when no
        ''' row has that ID.
        ''' </summary>
        Public Overrides Function GetScheduleGridLayout(ByVal ID As Integer) As String

            Dim query As String = "SELECT GridLayout FROM ScheduleLayout WHERE ScheduleLayoutID = @ID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ID", OleDbType.Integer).Value = ID

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)

                If reader.Read Then
                    ' A NULL GridLayout comes back as DBNull, whose ToString is an empty string,
                    ' so callers get "" for a null column but Nothing for a missing row.
                    Return reader.Item("GridLayout").ToString
                Else
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' Inserts a layout and returns its new autonumber ID; when the layout is marked default it
        ''' then becomes the user's only default.
        ''' </summary>
        Public Overrides Function InsertScheduleLayout(scheduleLayout As ScheduleLayoutDetails) As Integer

            Dim query As String = "INSERT INTO ScheduleLayout(UserID, LayoutName, GridLayout, Description, DefaultLayout, AddedBy, AddedDate, ModifiedBy, ModifiedDate) VALUES (@UserID, @LayoutName, @GridLayout, @Description, @DefaultLayout, @AddedBy, @AddedDate, @ModifiedBy, @ModifiedDate)"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                ' OleDb binds by position, so these Add calls follow the column order of the
                ' VALUES list; reordering them writes values into the wrong columns.
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = scheduleLayout.UserID
                command.Parameters.Add("@LayoutName", OleDbType.VarChar, 255).Value = scheduleLayout.LayoutName
                command.Parameters.Add("@GridLayout", OleDbType.VarChar, 1000).Value = scheduleLayout.GridLayout
                ' Blank or whitespace-only descriptions are stored as NULL: "   " trims to length
                ' 0 and becomes DBNull, while " a " is stored untrimmed as given.
                If scheduleLayout.Description Is Nothing OrElse scheduleLayout.Description.Trim.Length = 0 Then
                    command.Parameters.Add("@Description", OleDbType.VarChar, 1000).Value = DBNull.Value
                Else
                    command.Parameters.Add("@Description", OleDbType.VarChar, 1000).Value = scheduleLayout.Description
                End If
                command.Parameters.Add("@DefaultLayout", OleDbType.Boolean).Value = scheduleLayout.DefaultLayout
                command.Parameters.Add("@AddedBy", OleDbType.VarChar, 255).Value = scheduleLayout.AddedBy
                command.Parameters.Add("@AddedDate", OleDbType.Date).Value = scheduleLayout.AddedDate
                command.Parameters.Add("@ModifiedBy", OleDbType.VarChar, 255).Value = scheduleLayout.ModifiedBy
                command.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = scheduleLayout.ModifiedDate

                connection.Open()
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                'Retrieve the ID from the inserted record
                Dim IDCommand As New OleDbCommand("SELECT @@IDENTITY", connection)
                ' Access keeps @@IDENTITY per connection, so the query must run on this same open
                ' connection right after the insert; a fresh connection would not return the new
                ' ID.
                Dim insertedID As Integer = CInt(IDCommand.ExecuteScalar)

                'If this is the default layout, update the default layouts
                If scheduleLayout.DefaultLayout Then
                    ' Runs only after the ID is known, because it needs that ID to set the flag;
                    ' it uses its own connections while this one is still open.
                    UpdateDefaultScheduleLayout(insertedID, scheduleLayout.UserID)
                End If

                ' The ID is returned whatever the outcome of the default update.
                Return insertedID
            End Using

        End Function

        ''' <summary>
        ''' Updates only the name, description, modified by and modified date. GridLayout and the
        ''' default flag are not in the SET clause.
        ''' </summary>
        Public Overrides Function UpdateScheduleLayout(scheduleLayout As ScheduleLayoutDetails) As Boolean

            Dim query As String = "UPDATE ScheduleLayout SET LayoutName = @LayoutName, Description = @Description, ModifiedBy = @ModifiedBy, ModifiedDate = @ModifiedDate WHERE ScheduleLayoutID = @ScheduleLayoutID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                ' These must be added in the order their placeholders appear in the SQL
                ' (LayoutName, Description, ModifiedBy, ModifiedDate, ScheduleLayoutID), because
                ' OleDb ignores the names.
                command.Parameters.Add("@LayoutName", OleDbType.VarChar, 255).Value = scheduleLayout.LayoutName
                ' Same blank-to-NULL rule as InsertScheduleLayout, so clearing the description on
                ' edit stores NULL rather than an empty string.
                If scheduleLayout.Description Is Nothing OrElse scheduleLayout.Description.Trim.Length = 0 Then
                    command.Parameters.Add("@Description", OleDbType.VarChar, 1000).Value = DBNull.Value
                Else
                    command.Parameters.Add("@Description", OleDbType.VarChar, 1000).Value = scheduleLayout.Description
                End If
                command.Parameters.Add("@ModifiedBy", OleDbType.VarChar, 255).Value = scheduleLayout.ModifiedBy
                command.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = scheduleLayout.ModifiedDate
                command.Parameters.Add("@ScheduleLayoutID", OleDbType.Integer).Value = scheduleLayout.ID

                connection.Open()

                'rowsAffected should be 1
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                'If this is the default layout, update the default layouts
                If scheduleLayout.DefaultLayout Then
                    ' Only a True flag is acted on, making this layout the user's sole default; a
                    ' False flag changes nothing, so an edit alone never leaves the user without a
                    ' default.
                    UpdateDefaultScheduleLayout(scheduleLayout.ID, scheduleLayout.UserID)
                End If

                ' The result reflects only the UPDATE above; the result of
                ' UpdateDefaultScheduleLayout is discarded.
                Return rowsAffected = 1 'We only expect 1 row to be affected
            End Using

        End Function

        ''' <summary>
        ''' Makes ID the user's single default in two steps on two separate connections with no
        ''' transaction. Step one clears the flag on every layout of userID; step two sets it on the
        ''' one row. Between the steps the user has no default, and if step two matches nothing the
        ''' user is left without one. Example: user 7 owns layouts 3 (default) and 5; calling with
        ''' (5, 7) clears 2 rows, then sets 1 row and returns True.
        ''' </summary>
        Public Overrides Function UpdateDefaultScheduleLayout(ID As Integer, userID As Integer) As Boolean

            'Set all defaults to false
            Dim query As String = "UPDATE ScheduleLayout SET DefaultLayout = False WHERE UserID = @UserID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                ' The clearing step covers all of the user's layouts, including ID itself, so the
                ' flag is always set afresh in step two.
                command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                connection.Open()

                'rowsAffected can be anything 0 - n
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

            End Using

            'Set this one to be the default
            Dim newQuery As String = "UPDATE ScheduleLayout SET DefaultLayout = True WHERE ScheduleLayoutID = @ScheduleLayoutID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(newQuery, connection)
                command.CommandType = CommandType.Text

                ' Step two filters only on the layout's primary key.
                command.Parameters.Add("@ScheduleLayoutID", OleDbType.Integer).Value = ID

                connection.Open()

                'rowsAffected should be 1
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' Only step two's count decides the result; step one's count is ignored.
                Return rowsAffected = 1 'We only expect 1 row to be affected
            End Using

        End Function

        ''' <summary>
        ''' Overwrites only the GridLayout text of one layout, leaving the name, description and
        ''' modified fields as they were.
        ''' </summary>
        Public Overrides Function UpdateGridLayout(ID As Integer, newGridLayout As String) As Boolean

            Dim query As String = "UPDATE ScheduleLayout SET GridLayout = @GridLayout WHERE ScheduleLayoutID = @ScheduleLayoutID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                ' GridLayout is added before the ID to match the placeholder order, since OleDb
                ' binds by position.
                command.Parameters.Add("@GridLayout", OleDbType.VarChar, 1000).Value = newGridLayout
                command.Parameters.Add("@ScheduleLayoutID", OleDbType.Integer).Value = ID

                connection.Open()

                'rowsAffected should be 1
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                Return rowsAffected = 1 'We only expect 1 row to be affected
            End Using

        End Function

        ''' <summary>
        ''' Removes one layout row; True only when exactly one row went, so an unknown ID gives
        ''' False. Nothing picks a new default afterwards, so deleting the default layout makes
        ''' GetDefaultScheduleLayout return Nothing for that user.
        ''' </summary>
        Public Overrides Function DeleteScheduleLayoutByID(scheduleLayoutID As Integer) As Boolean

            Dim query As String = "DELETE FROM ScheduleLayout WHERE ScheduleLayoutID = @ScheduleLayoutID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@ScheduleLayoutID", OleDbType.Integer).Value = scheduleLayoutID

                connection.Open()

                'rowsAffected should be 1
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                Return rowsAffected = 1 'We only expect 1 row to be affected
            End Using

        End Function

#End Region

#Region "Schedule Log"

        ''' <summary>
        ''' Returns every log entry, newest ModifiedDate first, with no filter or row limit.
        ''' </summary>
        Public Overrides Function GetScheduleLog() As System.Collections.Generic.List(Of ScheduleLogDetails)

            Dim query As String = "SELECT * FROM ScheduleLog ORDER BY ModifiedDate DESC"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                ' The Return expression is evaluated before the Using block disposes the
                ' connection, so the collection helper reads the rows while the connection is
                ' still open.
                Return GetScheduleLogCollectionFromReader(reader)

            End Using

        End Function

        ''' <summary>
        ''' Returns log entries for one job; the query has no ORDER BY, so the order is whatever the
        ''' provider returns.
        ''' </summary>
        Public Overrides Function GetScheduleLogByJobID(jobID As Integer) As System.Collections.Generic.List(Of ScheduleLogDetails)

            Dim query As String = "SELECT * FROM ScheduleLog WHERE JobID = @JobID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                Return GetScheduleLogCollectionFromReader(reader)
            End Using

        End Function

        ''' <summary>
        ''' Returns the entries of one history run in ascending ID order.
        ''' </summary>
        Public Overrides Function GetScheduleLogByHistoryID(historyID As String) As System.Collections.Generic.List(Of ScheduleLogDetails)

            Dim query As String = "SELECT * FROM ScheduleLog WHERE HistoryID = @HistoryID ORDER BY ID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@HistoryID", OleDbType.VarChar, 255).Value = historyID

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                Return GetScheduleLogCollectionFromReader(reader)
            End Using

        End Function

        Public Overrides Function GetQueuedOnDemandJobByHistoryID(historyID As String) As System.Collections.Generic.List(Of ScheduleLogDetails)

            ' The match is on exact status text, so only entries whose Status is written with
            ' these spaces are returned.
            Dim query As String = "SELECT * FROM ScheduleLog WHERE HistoryID = @HistoryID And Status = 'Queued On Demand'"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@HistoryID", OleDbType.VarChar, 255).Value = historyID

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                Return GetScheduleLogCollectionFromReader(reader)
            End Using

        End Function


        Public Overrides Function InsertScheduleLog(ByVal scheduleLog As ScheduleLogDetails) As Integer

            Dim query As String = "INSERT INTO ScheduleLog(JobID, HistoryID, Status, Notes, ModifiedDate) VALUES (@JobID, @HistoryID, @Status, @Notes, @ModifiedDate)"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@JobID", OleDbType.Integer).Value = scheduleLog.JobID
                command.Parameters.Add("@HistoryID", OleDbType.VarChar, 255).Value = scheduleLog.HistoryID
                command.Parameters.Add("@Status", OleDbType.VarChar, 255).Value = scheduleLog.Status
                command.Parameters.Add("@Notes", OleDbType.VarChar, 255).Value = scheduleLog.Notes
                command.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = scheduleLog.ModifiedDate

                connection.Open()
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                'Retrieve the ID from the inserted record
                Dim IDCommand As New OleDbCommand("SELECT @@IDENTITY", connection)
                Dim insertedID As Integer = CInt(IDCommand.ExecuteScalar)

                Return insertedID
            End Using

        End Function

        ''' <summary>
        ''' Removes every log entry of the job; True when at least one row was deleted, False when
        ''' the job had none.
        ''' </summary>
        Public Overrides Function DeleteScheduleLogByJobID(jobID As Integer) As Boolean

            Dim query As String = "DELETE FROM ScheduleLog WHERE JobID = @JobID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

                connection.Open()

                'rowsAffected can be any 0-n
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                Return rowsAffected > 0
            End Using

        End Function

        ''' <summary>
        ''' The DELETE removes every entry with that history ID, but the result is True only when
        ''' the count is exactly one; three entries removed gives False.
        ''' </summary>
        Public Overrides Function DeleteScheduleLogByHistoryID(historyID As String) As Boolean

            Dim query As String = "DELETE FROM ScheduleLog WHERE HistoryID = @HistoryID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@HistoryID", OleDbType.VarChar, 255).Value = historyID

                connection.Open()

                'rowsAffected should be 1
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                Return rowsAffected = 1 'We only expect 1 row to be affected
            End Using

        End Function

        ''' <summary>
        ''' Purges entries strictly older than logDate, so an entry stamped exactly at logDate
        ''' stays. The result is True for any non-negative count, so deleting nothing still returns
        ''' True.
        ''' </summary>
        Public Overrides Function DeleteScheduleLogByDate(logDate As Date) As Boolean

            Dim query As String = "DELETE FROM ScheduleLog WHERE ModifiedDate < @LogDate"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@LogDate", OleDbType.Date).Value = logDate

                connection.Open()

                'rowsAffected can be anything 0-n
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                Return rowsAffected >= 0
            End Using

        End Function

#End Region

#Region "Schedule History"

        ''' <summary>
        ''' True when at least one non-deleted history row already uses this file name. The first
        ''' Read decides, so further matches don't matter, and soft-deleted rows don't count, so
        ''' their names can be reused.
        ''' </summary>
        Public Overrides Function CheckForDuplicateHistory(fileName As String) As Boolean

            Dim query As String = "SELECT FileName FROM ScheduleHistory WHERE FileName = @FileName AND Deleted = 0"
            Dim dup As Boolean = False
            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@FileName", OleDbType.VarChar, 255).Value = fileName

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                If reader.Read Then
                    dup = True
                End If

                Return dup

            End Using


        End Function
        ''' <summary>
        ''' Soft-deletes by setting Deleted = 1 on every history row of the job; the rows stay in
        ''' the table but drop out of every history query here, since they all filter on Deleted =
        ''' 0. Returns True for any non-negative count, including zero.
        ''' </summary>
        Public Overrides Function DeleteScheduleHistoryByJobID(jobID As Integer) As Boolean

            Dim query As String = "UPDATE ScheduleHistory SET Deleted = 1 WHERE JobID = @JobID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

                connection.Open()

                'rowsAffected can be any 0-n
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                Return rowsAffected >= 0
            End Using

        End Function

        ''' <summary>
        ''' Soft-deletes one run; True only when exactly one row was flagged, so an unknown ID gives
        ''' False. The WHERE does not test Deleted, so a row that is already flagged is flagged
        ''' again and still counts.
        ''' </summary>
        Public Overrides Function DeleteScheduleHistoryByID(historyID As String) As Boolean

            Dim query As String = "UPDATE ScheduleHistory SET Deleted = 1 WHERE HistoryID = @HistoryID"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@HistoryID", OleDbType.VarChar, 255).Value = historyID

                connection.Open()

                'rowsAffected can be any 0-n
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                Return rowsAffected = 1
            End Using

        End Function

        ''' <summary>
        ''' Loads one non-deleted run with its job description and report folder ID, mapped by
        ''' GetScheduleHistoryFromReader. The INNER JOINs chain run to job, job to report and report
        ''' to folder, so a run whose job, report or folder row is missing returns Nothing even
        ''' though it exists.
        ''' </summary>
        Public Overrides Function GetScheduleHistoryByID(historyID As String) As ScheduleHistoryDetails
            Dim query As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID WHERE ScheduleHistory.HistoryID = @HistoryID AND Deleted = 0"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@HistoryID", OleDbType.VarChar, 255).Value = historyID

                connection.Open()
                ' SingleRow: only the first matching row is read.
                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)

                If reader.Read Then
                    Return GetScheduleHistoryFromReader(reader)
                Else
                    Return Nothing
                End If

            End Using

        End Function

        ''' <summary>
        ''' Returns all non-deleted runs of one job through the same join, latest EndTime first.
        ''' </summary>
        Public Overrides Function GetScheduleHistoryByJobID(jobID As Integer) As System.Collections.Generic.List(Of ScheduleHistoryDetails)

            Dim query As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID WHERE ScheduleHistory.JobID = @JobID AND Deleted = 0 ORDER BY ScheduleHistory.EndTime DESC"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                Return GetScheduleHistoryCollectionFromReader(reader)

            End Using

        End Function

        ''' <summary>
        ''' Looks up a non-deleted run by file name; with SingleRow, if several runs share the name
        ''' only the first row returned is mapped.
        ''' </summary>
        Public Overrides Function GetScheduleHistoryByFilename(fileName As String) As ScheduleHistoryDetails

            Dim query As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID WHERE ScheduleHistory.FileName = @Filename AND Deleted = 0"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                ' The parameter's casing differs from the placeholder, which does not matter
                ' because OleDb binds by position.
                command.Parameters.Add("@Filename", OleDbType.VarChar, 255).Value = fileName

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)

                If reader.Read Then
                    Return GetScheduleHistoryFromReader(reader)
                Else
                    Return Nothing
                End If

            End Using

        End Function

        ''' <summary>
        ''' Returns every failed, non-deleted run, newest StartTime first, with no row limit.
        ''' </summary>
        Public Overrides Function GetFailedScheduleHistory() As System.Collections.Generic.List(Of ScheduleHistoryDetails)

            Dim query As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID WHERE ScheduleHistory.Status='Failed' AND Deleted = 0 ORDER BY ScheduleHistory.StartTime DESC "

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                Return GetScheduleHistoryCollectionFromReader(reader)

            End Using

        End Function

        ''' <summary>
        ''' Returns the active queue: runs that are Queued, Running or QueuedOnDemand. ORDER BY
        ''' defaults to ascending, so the run with the earliest ScheduledStartTime heads the list.
        ''' </summary>
        Public Overrides Function GetScheduleJobQueue() As System.Collections.Generic.List(Of ScheduleHistoryDetails)

            Dim query As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID WHERE (ScheduleHistory.Status='Queued' OR ScheduleHistory.Status='Running' OR ScheduleHistory.Status='QueuedOnDemand') AND Deleted = 0 ORDER BY ScheduleHistory.ScheduledStartTime "
            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                Return GetScheduleHistoryCollectionFromReader(reader)

            End Using

        End Function

        ''' <summary>
        ''' Returns only runs in status Queued, leaving out Running and on-demand runs, in the same
        ''' earliest-first order as GetScheduleJobQueue.
        ''' </summary>
        Public Overrides Function GetQueuedJobs() As List(Of ScheduleHistoryDetails)

            Dim query As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID WHERE ScheduleHistory.Status = 'Queued' AND Deleted = 0 ORDER BY ScheduleHistory.ScheduledStartTime"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                Return GetScheduleHistoryCollectionFromReader(reader)

            End Using

        End Function

        ''' <summary>
        ''' Returns the runs of one job still marked Running, oldest scheduled start first; an empty
        ''' list means none of that job's runs is in progress.
        ''' </summary>
        Public Overrides Function GetRunningJobsByJobID(jobID As Integer) As System.Collections.Generic.List(Of ScheduleHistoryDetails)

            Dim query As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID WHERE ScheduleHistory.Status = 'Running' AND ScheduleHistory.JobID = @JobID AND Deleted = 0 ORDER BY ScheduleHistory.ScheduledStartTime ASC"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                Return GetScheduleHistoryCollectionFromReader(reader)

            End Using

        End Function

        ''' <summary>
        ''' Returns the successful runs of one job that ended within the last 45 minutes, newest
        ''' first.
        ''' </summary>
        Public Overrides Function GetRecentlyRunJobsByJobID(jobID As Integer) As System.Collections.Generic.List(Of ScheduleHistoryDetails)

            Dim query As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID WHERE ScheduleHistory.Status = 'Success' AND ScheduleHistory.JobID = @JobID AND ScheduleHistory.EndTime > @EndTime AND Deleted = 0 ORDER BY ScheduleHistory.EndTime DESC"

            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID
                ' The cutoff comes from local Now at call time: at 10:00 it is 09:15, and because
                ' the comparison is strictly greater, a run ending exactly at 09:15 is left out.
                ' JobID is added first to match the placeholder order.
                command.Parameters.Add("@EndTime", OleDbType.Date).Value = Now.AddMinutes(-45)

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                Return GetScheduleHistoryCollectionFromReader(reader)

            End Using

        End Function

        Public Overrides Function GetQueuedOnDemandJobs() As System.Collections.Generic.List(Of ScheduleHistoryDetails)

            ' The status is matched as QueuedOnDemand with no spaces, the same text
            ' GetScheduleJobQueue uses, ordered earliest scheduled start first.
            Dim query As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID WHERE ScheduleHistory.Status='QueuedOnDemand' AND Deleted = 0 ORDER BY ScheduleHistory.ScheduledStartTime "
            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                Return GetScheduleHistoryCollectionFromReader(reader)

            End Using

        End Function

        ''' <summary>
        ''' Returns all successful, non-deleted runs, most recent EndTime first; there is no row
        ''' limit, so the list grows with the history table.
        ''' </summary>
        Public Overrides Function GetScheduleLastJobsRun() As System.Collections.Generic.List(Of ScheduleHistoryDetails)

            Dim query As String = "SELECT ScheduleHistory.*, ScheduleJobs.JobDescription, Folders.FolderID FROM (ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID) INNER JOIN (Folders INNER JOIN Reports ON Folders.FolderID = Reports.FolderID) ON ScheduleJobs.ReportID = Reports.ReportID WHERE ScheduleHistory.Status = 'Success' AND Deleted = 0 ORDER BY ScheduleHistory.EndTime DESC "
            Using connection As New OleDbConnection(ConnectionString)
                Dim command As New OleDbCommand(query, connection)
                command.CommandType = CommandType.Text

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(command)

                Return GetScheduleHistoryCollectionFromReader(reader)

            End Using

        End Function

#End Region


    End Class
End Namespace
