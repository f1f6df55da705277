' Stores schedule groups, the links between groups and schedule jobs, and schedule jobs in an
' Access database through OLE DB. Each method opens its own connection from ConnectionString
' inside a Using block, builds a parameterized text command, and runs it through the provider's
' ExecuteNonQuery or ExecuteReader helpers, so calls share no connection. Readers go to the
' FromReader mapping methods while the connection is still open. OLE DB binds parameters by
' position rather than by name, so each method adds its parameters in the same order its SQL names
' them. Group rows are written in one call, and their LastExecutionDate and NextRunDate columns
' are then set by separate single-column updates.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Configuration.Provider
Imports JalnoNix.AccessClient.CustomAccessClient

Namespace AccessClient
    Partial Public Class AccessProvider
        Inherits RSProvider
        ''' <summary>
        ''' Inserts one ScheduleGroups row from record and returns the AutoNumber the database gave
        ''' it. Sentinel values mean "not set" and are written as NULL: zero or negative integers,
        ''' DateTime.MinValue dates, and blank or whitespace-only strings. Every string property
        ''' read here must be non-Nothing, because Trim is called on each one before it is checked.
        ''' </summary>
        Public Overrides Function InsertScheduleGroup(record As ScheduleGroupDetails) As Integer
            ' The twenty-one placeholders are in the same order as the Parameters.Add calls below.
            ' OLE DB matches them by position, so reordering one side without the other shifts
            ' values into the wrong columns.
            Dim strSQL As String = "INSERT INTO ScheduleGroups " & _
            "(GroupDescription, RoleID, FrequencyID, StartDate, EndDate, StartTimeHour, " & _
            "StartTimeMinute, StartTimeAmPm, MonthlyType, MonthlyDay, VariableInterval, " & _
            "VariableTarget, LastExecutionDate, IsEmailReport, SendMailTo, MailFrom, " & _
            "MailSubject, MailBody, DaysToRun, IsOutputMerged, UseEachUserInRole) " & _
            "VALUES (@GroupDescription, @RoleID, @FrequencyID, @StartDate, " & _
            "@EndDate, @StartTimeHour, @StartTimeMinute, @StartTimeAmPm, @MonthlyType, @MonthlyDay, " & _
            "@VariableInterval, @VariableTarget, @LastExecutionDate, @IsEmailReport, @SendMailTo, " & _
            "@MailFrom, @MailSubject, @MailBody, @DaysToRun, @IsOutputMerged, @UseEachUserInRole)"

            Dim returnId As Integer
            Using conn As New System.Data.OleDb.OleDbConnection(Me.ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text

                ' The description is trimmed and sent as VarChar of size 50. RoleID is sent
                ' exactly as given, with none of the zero-to-NULL mapping that FrequencyID gets.
                cmd.Parameters.Add("@GroupDescription", System.Data.OleDb.OleDbType.VarChar, 50).Value = record.GroupDescription.Trim()
                cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = record.RoleID
                ' A FrequencyID of 0 or less becomes NULL. It also fails the 5-or-6 test further
                ' down, so the monthly fields are cleared too.
                If record.FrequencyID > 0 Then
                    cmd.Parameters.Add("@FrequencyID", OleDbType.Integer).Value = record.FrequencyID
                Else
                    cmd.Parameters.Add("@FrequencyID", OleDbType.Integer).Value = DBNull.Value
                End If
                ' DateTime.MinValue is the default of an unset Date, so it is stored as NULL
                ' rather than as a real year-one date.
                If record.StartDate <> DateTime.MinValue Then
                    cmd.Parameters.Add("@StartDate", OleDbType.Date).Value = record.StartDate
                Else
                    cmd.Parameters.Add("@StartDate", OleDbType.Date).Value = DBNull.Value
                End If
                If record.EndDate <> DateTime.MinValue Then
                    cmd.Parameters.Add("@EndDate", OleDbType.Date).Value = record.EndDate
                Else
                    cmd.Parameters.Add("@EndDate", OleDbType.Date).Value = DBNull.Value
                End If
                ' Hour and minute use > 0, so a zero is stored as NULL. For example, a start of
                ' 9:00 is stored as StartTimeHour 9 and StartTimeMinute NULL.
                If record.StartTimeHour > 0 Then
                    cmd.Parameters.Add("@StartTimeHour", OleDbType.Integer).Value = record.StartTimeHour
                Else
                    cmd.Parameters.Add("@StartTimeHour", OleDbType.Integer).Value = DBNull.Value
                End If
                If record.StartTimeMinute > 0 Then
                    cmd.Parameters.Add("@StartTimeMinute", OleDbType.Integer).Value = record.StartTimeMinute
                Else
                    cmd.Parameters.Add("@StartTimeMinute", OleDbType.Integer).Value = DBNull.Value
                End If
                ' The emptiness test uses the trimmed text, but the untrimmed value is what gets
                ' stored in the two-character column.
                If record.StartTimeAmPm.Trim.Length > 0 Then
                    cmd.Parameters.Add("@StartTimeAmPm", OleDbType.VarChar, 2).Value = record.StartTimeAmPm
                Else
                    cmd.Parameters.Add("@StartTimeAmPm", OleDbType.VarChar, 2).Value = DBNull.Value
                End If

                ' The four monthly and variable-interval values are kept only when FrequencyID is
                ' 5 or 6. For any other frequency, including one mapped to NULL above, all four
                ' are written as NULL whatever the record holds.
                If record.FrequencyID = 5 Or record.FrequencyID = 6 Then
                    cmd.Parameters.Add("@MonthlyType", OleDbType.Integer).Value = record.MonthlyType
                    cmd.Parameters.Add("@MonthlyDay", OleDbType.Integer).Value = record.MonthlyDay
                    cmd.Parameters.Add("@VariableInterval", OleDbType.Integer).Value = record.VariableInterval
                    cmd.Parameters.Add("@VariableTarget", OleDbType.Integer).Value = record.VariableTarget
                Else
                    cmd.Parameters.Add("@MonthlyType", OleDbType.Integer).Value = DBNull.Value
                    cmd.Parameters.Add("@MonthlyDay", OleDbType.Integer).Value = DBNull.Value
                    cmd.Parameters.Add("@VariableInterval", OleDbType.Integer).Value = DBNull.Value
                    cmd.Parameters.Add("@VariableTarget", OleDbType.Integer).Value = DBNull.Value
                End If

                ' LastExecutionDate is written only here at insert time. UpdateScheduleGroup
                ' leaves it alone, and UpdateScheduleGroupLastExecutionDate changes it afterwards.
                If record.LastExecutionDate <> DateTime.MinValue Then
                    cmd.Parameters.Add("@LastExecutionDate", OleDbType.Date).Value = record.LastExecutionDate
                Else
                    cmd.Parameters.Add("@LastExecutionDate", OleDbType.Date).Value = DBNull.Value
                End If
                ' The three flags are sent as they are, with no NULL case, so every inserted row
                ' has a definite True or False for each.
                cmd.Parameters.Add("@IsEmailReport", OleDbType.Boolean).Value = record.IsEmailReport
                If record.SendMailTo.Trim.Length > 0 Then
                    ' SendMailTo and MailBody are declared without a size. MailFrom and
                    ' MailSubject are declared as 255 and DaysToRun as 20.
                    cmd.Parameters.Add("@SendMailTo", OleDbType.VarChar).Value = record.SendMailTo
                Else
                    cmd.Parameters.Add("@SendMailTo", OleDbType.VarChar).Value = DBNull.Value
                End If
                If record.MailFrom.Trim.Length > 0 Then
                    cmd.Parameters.Add("@MailFrom", OleDbType.VarChar, 255).Value = record.MailFrom
                Else
                    cmd.Parameters.Add("@MailFrom", OleDbType.VarChar, 255).Value = DBNull.Value
                End If
                If record.MailSubject.Trim.Length > 0 Then
                    cmd.Parameters.Add("@MailSubject", OleDbType.VarChar, 255).Value = record.MailSubject
                Else
                    cmd.Parameters.Add("@MailSubject", OleDbType.VarChar, 255).Value = DBNull.Value
                End If
                If record.MailBody.Trim.Length > 0 Then
                    cmd.Parameters.Add("@MailBody", OleDbType.VarChar).Value = record.MailBody
                Else
                    cmd.Parameters.Add("@MailBody", OleDbType.VarChar).Value = DBNull.Value
                End If
                If record.DaysToRun.Trim.Length > 0 Then
                    cmd.Parameters.Add("@DaysToRun", OleDbType.VarChar, 20).Value = record.DaysToRun
                Else
                    cmd.Parameters.Add("@DaysToRun", OleDbType.VarChar, 20).Value = DBNull.Value
                End If
                cmd.Parameters.Add("@IsOutputMerged", OleDbType.Boolean).Value = record.IsOutputMerged
                cmd.Parameters.Add("@UseEachUserInRole", OleDbType.Boolean).Value = record.UseEachUserInRole

                ' The connection opens only after all parameters are bound. The affected-row count
                ' from ExecuteNonQuery is not checked here.
                conn.Open()
                Me.ExecuteNonQuery(cmd)
                ' @@IDENTITY returns the last AutoNumber created on this connection. That is why
                ' it runs on the same open connection straight after the insert and before the
                ' Using block closes it.
                Dim cmd1 As New System.Data.OleDb.OleDbCommand("SELECT @@IDENTITY", conn)
                ' CInt converts the scalar result to the Integer key that the caller gets back.
                returnId = CInt(cmd1.ExecuteScalar())
            End Using
            Return returnId
        End Function

        ''' <summary>
        ''' Overwrites one group, chosen by record.ID, with the same NULL mappings as
        ''' InsertScheduleGroup. The result is True only when exactly one row changed, so an ID that
        ''' matches nothing gives False.
        ''' </summary>
        Public Overrides Function UpdateScheduleGroup(record As ScheduleGroupDetails) As Boolean
            ' LastExecutionDate and NextRunDate are not in the SET list, so an edit keeps them.
            ' @GroupID comes last in the text because it is the last parameter added.
            Dim strSQL As String = "UPDATE ScheduleGroups " & _
            "SET GroupDescription = @GroupDescription, RoleID = @RoleID, " & _
            "FrequencyID = @FrequencyID, StartDate = @StartDate, " & _
            "EndDate = @EndDate, StartTimeHour = @StartTimeHour, " & _
            "StartTimeMinute = @StartTimeMinute, StartTimeAmPm = @StartTimeAmPm, " & _
            "MonthlyType = @MonthlyType, MonthlyDay = @MonthlyDay, " & _
            "VariableInterval = @VariableInterval, VariableTarget = @VariableTarget, " & _
            "IsEmailReport = @IsEmailReport, SendMailTo = @SendMailTo, " & _
            "MailFrom = @MailFrom, MailSubject = @MailSubject, MailBody = @MailBody, " & _
            "DaysToRun = @DaysToRun, " & _
            "IsOutputMerged = @IsOutputMerged, UseEachUserInRole = @UseEachUserInRole " & _
            "WHERE GroupID = @GroupID"

            Dim retval As Boolean

            Using conn As New System.Data.OleDb.OleDbConnection(Me.ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@GroupDescription", System.Data.OleDb.OleDbType.VarChar, 50).Value = record.GroupDescription.Trim()
                cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = record.RoleID
                If record.FrequencyID > 0 Then
                    cmd.Parameters.Add("@FrequencyID", OleDbType.Integer).Value = record.FrequencyID
                Else
                    cmd.Parameters.Add("@FrequencyID", OleDbType.Integer).Value = DBNull.Value
                End If
                If record.StartDate <> DateTime.MinValue Then
                    cmd.Parameters.Add("@StartDate", OleDbType.Date).Value = record.StartDate
                Else
                    cmd.Parameters.Add("@StartDate", OleDbType.Date).Value = DBNull.Value
                End If
                If record.EndDate <> DateTime.MinValue Then
                    cmd.Parameters.Add("@EndDate", OleDbType.Date).Value = record.EndDate
                Else
                    cmd.Parameters.Add("@EndDate", OleDbType.Date).Value = DBNull.Value
                End If
                If record.StartTimeHour > 0 Then
                    cmd.Parameters.Add("@StartTimeHour", OleDbType.Integer).Value = record.StartTimeHour
                Else
                    cmd.Parameters.Add("@StartTimeHour", OleDbType.Integer).Value = DBNull.Value
                End If
                If record.StartTimeMinute > 0 Then
                    cmd.Parameters.Add("@StartTimeMinute", OleDbType.Integer).Value = record.StartTimeMinute
                Else
                    cmd.Parameters.Add("@StartTimeMinute", OleDbType.Integer).Value = DBNull.Value
                End If
                If record.StartTimeAmPm.Trim.Length > 0 Then
                    cmd.Parameters.Add("@StartTimeAmPm", OleDbType.VarChar, 2).Value = record.StartTimeAmPm
                Else
                    cmd.Parameters.Add("@StartTimeAmPm", OleDbType.VarChar, 2).Value = DBNull.Value
                End If

                ' Same rule as on insert: the four monthly fields survive only for FrequencyID 5
                ' or 6. Changing a group to any other frequency wipes them in the row.
                If record.FrequencyID = 5 Or record.FrequencyID = 6 Then
                    cmd.Parameters.Add("@MonthlyType", OleDbType.Integer).Value = record.MonthlyType
                    cmd.Parameters.Add("@MonthlyDay", OleDbType.Integer).Value = record.MonthlyDay
                    cmd.Parameters.Add("@VariableInterval", OleDbType.Integer).Value = record.VariableInterval
                    cmd.Parameters.Add("@VariableTarget", OleDbType.Integer).Value = record.VariableTarget

                Else
                    cmd.Parameters.Add("@MonthlyType", OleDbType.Integer).Value = DBNull.Value
                    cmd.Parameters.Add("@MonthlyDay", OleDbType.Integer).Value = DBNull.Value
                    cmd.Parameters.Add("@VariableInterval", OleDbType.Integer).Value = DBNull.Value
                    cmd.Parameters.Add("@VariableTarget", OleDbType.Integer).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@IsEmailReport", OleDbType.Boolean).Value = record.IsEmailReport
                If record.SendMailTo.Trim.Length > 0 Then
                    cmd.Parameters.Add("@SendMailTo", OleDbType.VarChar).Value = record.SendMailTo
                Else
                    cmd.Parameters.Add("@SendMailTo", OleDbType.VarChar).Value = DBNull.Value
                End If
                If record.MailFrom.Trim.Length > 0 Then
                    cmd.Parameters.Add("@MailFrom", OleDbType.VarChar, 255).Value = record.MailFrom
                Else
                    cmd.Parameters.Add("@MailFrom", OleDbType.VarChar, 255).Value = DBNull.Value
                End If
                If record.MailSubject.Trim.Length > 0 Then
                    cmd.Parameters.Add("@MailSubject", OleDbType.VarChar, 255).Value = record.MailSubject
                Else
                    cmd.Parameters.Add("@MailSubject", OleDbType.VarChar, 255).Value = DBNull.Value
                End If
                If record.MailBody.Trim.Length > 0 Then
                    cmd.Parameters.Add("@MailBody", OleDbType.VarChar).Value = record.MailBody
                Else
                    cmd.Parameters.Add("@MailBody", OleDbType.VarChar).Value = DBNull.Value
                End If
                If record.DaysToRun.Trim.Length > 0 Then
                    cmd.Parameters.Add("@DaysToRun", OleDbType.VarChar, 20).Value = record.DaysToRun
                Else
                    cmd.Parameters.Add("@DaysToRun", OleDbType.VarChar, 20).Value = DBNull.Value
                End If
                cmd.Parameters.Add("@IsOutputMerged", OleDbType.Boolean).Value = record.IsOutputMerged
                cmd.Parameters.Add("@UseEachUserInRole", OleDbType.Boolean).Value = record.UseEachUserInRole
                ' GroupID is added last so that its position matches the WHERE placeholder after
                ' all twenty SET placeholders.
                cmd.Parameters.Add("@GroupID", OleDbType.Integer).Value = record.ID


                conn.Open()

                ' Comparing with 1 turns the affected-row count into the success flag: 1 gives
                ' True, and 0 gives False.
                retval = (Me.ExecuteNonQuery(cmd) = 1)
            End Using
            Return retval
        End Function

        ''' <summary>
        ''' Stamps one group's LastExecutionDate. The date is sent as given, without the
        ''' MinValue-to-NULL mapping used elsewhere. The result is True only if exactly one GroupID
        ''' matched.
        ''' </summary>
        Public Overrides Function UpdateScheduleGroupLastExecutionDate(ID As Integer, executionDate As Date) As Boolean
            Dim strSQL As String = "UPDATE ScheduleGroups " & _
            "SET LastExecutionDate = @ExecutionDate WHERE GroupID = @GroupID"

            Dim retval As Boolean

            Using conn As New System.Data.OleDb.OleDbConnection(Me.ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text

                ' ExecutionDate is added before GroupID to match the order of the SET and WHERE
                ' placeholders.
                cmd.Parameters.Add("@ExecutionDate", OleDbType.Date).Value = executionDate
                cmd.Parameters.Add("@GroupID", OleDbType.Integer).Value = ID

                conn.Open()
                retval = (Me.ExecuteNonQuery(cmd) = 1)
            End Using
            Return retval
        End Function

        ''' <summary>
        ''' Sets or clears NextRunDate on one group. The arguments are date first and id second, the
        ''' reverse of UpdateScheduleGroupLastExecutionDate.
        ''' </summary>
        Public Overrides Function UpdateNextRunDateforGroups(nextRunDate As Date, groupID As Integer) As Boolean
            Dim strSQL As String = "UPDATE ScheduleGroups " & _
            "SET NextRunDate = @NextRunDate WHERE GroupID = @GroupID"

            Dim retval As Boolean

            Using conn As New System.Data.OleDb.OleDbConnection(Me.ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text

                ' Passing DateTime.MinValue clears the column to NULL, so it is the way to remove
                ' a group's next run.
                If nextRunDate <> DateTime.MinValue Then
                    cmd.Parameters.Add("@NextRunDate", OleDbType.Date).Value = nextRunDate
                Else
                    cmd.Parameters.Add("@NextRunDate", OleDbType.Date).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@GroupID", OleDbType.Integer).Value = groupID

                conn.Open()
                retval = (Me.ExecuteNonQuery(cmd) = 1)
            End Using
            Return retval
        End Function

        ''' <summary>
        ''' Removes every ScheduleGroupJobs link for the group. The result is True only when exactly
        ''' one row was deleted: a group with three links loses all three but returns False, and a
        ''' group with none returns False.
        ''' </summary>
        Public Overrides Function DeleteScheduleGroupJobByGroupID(groupID As Integer) As Boolean
            Dim strSQL As String = "DELETE FROM ScheduleGroupJobs WHERE GroupID = @GroupID"

            Dim retVal As Boolean

            Using conn As New OleDb.OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDb.OleDbCommand(strSQL, conn)

                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@GroupID", OleDbType.Integer).Value = groupID

                conn.Open()
                retVal = (Me.ExecuteNonQuery(cmd) = 1)
            End Using

            Return retVal
        End Function

        ''' <summary>
        ''' Removes the job's links from every group it belongs to. The same exactly-one-row rule
        ''' decides the result, so a job linked to two groups is unlinked from both and returns
        ''' False.
        ''' </summary>
        Public Overrides Function DeleteScheduleGroupJobByJobID(jobID As Integer) As Boolean
            Dim strSQL As String = "DELETE FROM ScheduleGroupJobs WHERE JobID = @JobID"

            Dim retVal As Boolean

            Using conn As New OleDb.OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDb.OleDbCommand(strSQL, conn)

                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

                conn.Open()
                retVal = (Me.ExecuteNonQuery(cmd) = 1)
            End Using

            Return retVal
        End Function

        ''' <summary>
        ''' Looks up the link row for one group and job pair and maps it with
        ''' GetScheduleGroupJobFromReader. It returns Nothing when the pair is not linked.
        ''' </summary>
        Public Overrides Function GetScheduleGroupJobByID(groupID As Integer, jobID As Integer) As ScheduleGroupJobDetails
            Dim strSQL As String = "SELECT * FROM ScheduleGroupJobs WHERE GroupID = @GroupID And JobID = @JobID"

            Using conn As New OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@GroupID", OleDbType.Integer).Value = groupID
                cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

                conn.Open()
                ' SingleRow tells the provider only one row is wanted. The Return inside Using
                ' evaluates the mapping first, so the row is read before the connection is
                ' disposed.
                Dim dr As IDataReader = Me.ExecuteReader(cmd, CommandBehavior.SingleRow)

                If dr.Read() Then
                    Return Me.GetScheduleGroupJobFromReader(dr)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Returns all link rows for one group, in whatever order the database gives, since there
        ''' is no ORDER BY.
        ''' </summary>
        Public Overrides Function GetScheduleGroupJobsByGroupID(groupID As Integer) As List(Of ScheduleGroupJobDetails)
            Dim strSQL As String = "SELECT * FROM ScheduleGroupJobs WHERE GroupID = @GroupID"

            Using conn As New OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@GroupID", OleDbType.Integer).Value = groupID

                conn.Open()
                Dim dr As IDataReader = Me.ExecuteReader(cmd)
                ' The collection helper must read the whole reader before it returns, because the
                ' connection closes as soon as this Return leaves the Using block.
                Return Me.GetScheduleGroupJobCollectionFromReader(dr)
            End Using
        End Function

        ''' <summary>
        ''' Links a job to a group. The Integer returned is the affected-row count from
        ''' ExecuteNonQuery, which is 1 when the insert succeeds. It is not a new key, unlike
        ''' InsertScheduleGroup, which returns the AutoNumber.
        ''' </summary>
        Public Overrides Function InsertScheduleGroupJob(record As ScheduleGroupJobDetails) As Integer
            Dim strSQL As String = "INSERT INTO ScheduleGroupJobs " & _
            "(GroupID, JobID) " & _
            "VALUES (@GroupID, @JobID)"

            Dim returnId As Integer
            Using conn As New OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@GroupID", OleDbType.Integer).Value = record.GroupID
                cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = record.JobID

                conn.Open()
                returnId = Me.ExecuteNonQuery(cmd)
            End Using
            Return returnId
        End Function

        ''' <summary>
        ''' Deletes one ScheduleJobs row and returns True only when exactly one row went. The
        ''' statement itself touches only ScheduleJobs; group links are removed through
        ''' DeleteScheduleGroupJobByJobID.
        ''' </summary>
        Public Overrides Function DeleteScheduleJobByID(jobID As Integer) As Boolean
            Dim strSQL As String = "DELETE FROM ScheduleJobs WHERE JobID = @JobID"

            Dim retVal As Boolean

            Using conn As New OleDb.OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDb.OleDbCommand(strSQL, conn)

                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

                conn.Open()
                retVal = (Me.ExecuteNonQuery(cmd) = 1)
            End Using

            Return retVal
        End Function

        ''' <summary>
        ''' Returns the job with the given ID, mapped by GetScheduleJobFromReader, or Nothing when
        ''' no row matches.
        ''' </summary>
        Public Overrides Function GetScheduleJobByID(jobID As Integer) As ScheduleJobDetails
            Dim strSQL As String = "SELECT * FROM ScheduleJobs WHERE JobID = @JobID "

            Using conn As New OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

                conn.Open()
                Dim dr As IDataReader = Me.ExecuteReader(cmd, CommandBehavior.SingleRow)

                If dr.Read() Then
                    Return Me.GetScheduleJobFromReader(dr)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Returns every schedule job, sorted alphabetically by JobDescription.
        ''' </summary>
        Public Overrides Function GetScheduleJobs() As List(Of ScheduleJobDetails)
            Dim strSQL As String = "SELECT * FROM ScheduleJobs ORDER BY JobDescription "

            Using conn As New OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text

                conn.Open()
                Dim dr As IDataReader = Me.ExecuteReader(cmd)
                Return Me.GetScheduleJobCollectionFromReader(dr)
            End Using
        End Function

        ''' <summary>
        ''' Returns only the jobs the user can reach through role-based folder security, sorted by
        ''' JobDescription.
        ''' </summary>
        Public Overrides Function GetScheduleJobs(userID As Integer) As List(Of ScheduleJobDetails)
            ' The chain runs UserRoles to Roles to FolderSecurity to Folders to Reports to
            ' ScheduleJobs. A job is included when its report sits in a folder that one of the
            ' user's roles has a FolderSecurity row for. Access needs the nested parentheses to
            ' join more than two tables. DISTINCT folds duplicates, for example when two of the
            ' user's roles both grant the same folder.
            Dim strSQL As String = _
            "SELECT DISTINCT ScheduleJobs.* " & _
            "FROM (Folders INNER JOIN ((UserRoles INNER JOIN Roles " & _
            "On UserRoles.RoleID = Roles.RoleID) INNER JOIN FolderSecurity " & _
            "On Roles.RoleID = FolderSecurity.RoleID) On Folders.FolderID = " & _
            "FolderSecurity.FolderID) INNER JOIN (Reports INNER JOIN ScheduleJobs " & _
            "On Reports.ReportID = ScheduleJobs.ReportID) On Folders.FolderID = " & _
            "Reports.FolderID WHERE UserRoles.UserID = @userID " & _
            "ORDER BY JobDescription "


            Using conn As New OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text

                ' The name differs in case from @userID in the SQL, but binding is by position and
                ' this is the only parameter, so it still fills that placeholder.
                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                conn.Open()
                Dim dr As IDataReader = Me.ExecuteReader(cmd)
                Return Me.GetScheduleJobCollectionFromReader(dr)
            End Using
        End Function

        ''' <summary>
        ''' Returns active jobs whose NextRunDate is exactly equal to startTime. A job stored at
        ''' 08:00:30 is not picked up by a call with 08:00:00, so callers must pass the same date
        ''' and time that was stored.
        ''' </summary>
        Public Overrides Function GetScheduleJobsForScheduler(startTime As Date) As List(Of ScheduleJobDetails)
            ' Active <> 0 treats any nonzero value as active, which covers the -1 that Access
            ' stores for a true Yes/No field.
            Dim strSQL As String = "SELECT * FROM ScheduleJobs " & _
            "WHERE ScheduleJobs.NextRunDate = @StartTime And ScheduleJobs.Active <> 0"

            Using conn As New OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@StartTime", OleDbType.Date).Value = startTime

                conn.Open()
                Dim dr As IDataReader = Me.ExecuteReader(cmd)
                Return Me.GetScheduleJobCollectionFromReader(dr)
            End Using
        End Function

        ''' <summary>
        ''' Returns all jobs built on one report. The docID parameter is matched against the
        ''' ReportID column.
        ''' </summary>
        Public Overrides Function GetScheduleJobsByDocID(documentID As Integer) As List(Of ScheduleJobDetails)
            Dim strSQL As String = "SELECT * FROM ScheduleJobs WHERE ReportID = @docID"

            Using conn As New OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@docID", OleDbType.Integer).Value = documentID

                conn.Open()
                Dim dr As IDataReader = Me.ExecuteReader(cmd)
                Return Me.GetScheduleJobCollectionFromReader(dr)
            End Using
        End Function

        ''' <summary>
        ''' Returns jobs whose IsAlertReport flag is false (stored as 0), sorted by JobDescription
        ''' like GetScheduleJobs.
        ''' </summary>
        Public Overrides Function GetNonAlertScheduleJobs() As List(Of ScheduleJobDetails)
            Dim strSQL As String = "Select * FROM ScheduleJobs " & _
            "WHERE IsAlertReport = 0 ORDER BY JobDescription "

            Using conn As New OleDbConnection(Me.ConnectionString)
                Dim cmd As New OleDbCommand(strSQL, conn)
                cmd.CommandType = CommandType.Text

                conn.Open()
                Dim dr As IDataReader = Me.ExecuteReader(cmd)
                Return Me.GetScheduleJobCollectionFromReader(dr)
            End Using
        End Function

    End Class
End Namespace
