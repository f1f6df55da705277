' Stores and reads scheduling data in SQL Server: schedule groups, the links between groups and
' jobs in ScheduleGroupJobs, and the rows of ScheduleJobs. Every method opens its own
' SqlConnection from ConnectionString inside a Using block and builds a parameterised text
' command. It opens the connection only after all parameters are set, then hands the command to
' the provider's ExecuteNonQuery or ExecuteReader. All Boolean writers report success only when
' exactly one row changed; the two inserts return a new identity or a row count instead. A group's
' LastExecutionDate and NextRunDate are written only by their own single-column updates, not by
' the full group update.
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace SqlClient
    Partial Public Class SQLProvider
        Inherits Global.JalnoNix.RSProvider

        ''' <summary>
        ''' Inserts one schedule group and returns the identity value the database generated for it.
        ''' GroupID is not in the column list, so the returned number is the only way a caller
        ''' learns the new group's key.
        ''' </summary>
        Public Overrides Function InsertScheduleGroup(ByVal record As Dorveno.ScheduleGroupDetails) As Integer
            Dim retValue As Integer
            Dim sqlInsert As String = "INSERT INTO ScheduleGroups (GroupDescription, RoleID, FrequencyID, StartDate, " & _
                "EndDate, StartTimeHour, StartTimeMinute, StartTimeAmPm, MonthlyType, MonthlyDay, VariableInterval, " & _
                "VariableTarget, LastExecutionDate, IsEmailReport, SendMailTo, MailFrom, MailSubject, MailBody, DaysToRun, " & _
                "IsOutputMerged, UseEachUserInRole) " & _
                "VALUES (@GroupDescription, @RoleID, @FrequencyID, @StartDate, @EndDate, @StartTimeHour, @StartTimeMinute, " & _
                "@StartTimeAmPm, @MonthlyType, @MonthlyDay, @VariableInterval, @VariableTarget, @LastExecutionDate, " & _
                "@IsEmailReport, @SendMailTo, @MailFrom, @MailSubject, @MailBody, @DaysToRun, @IsOutputMerged, @UseEachUserInRole)"

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlInsert, connection)
                command.CommandType = CommandType.Text

                ' GroupDescription is trimmed before sending, unlike the other text fields. It
                ' must not be Nothing, or Trim throws before the connection is opened.
                command.Parameters.Add("@GroupDescription", SqlDbType.VarChar, 50).Value = record.GroupDescription.Trim()
                command.Parameters.Add("@RoleID", SqlDbType.Int).Value = record.RoleID

                ' A FrequencyID of 0 or less is stored as NULL, so 0 and negative values all read
                ' back as no frequency.
                If record.FrequencyID > 0 Then
                    command.Parameters.Add("@FrequencyID", SqlDbType.Int).Value = record.FrequencyID
                Else
                    command.Parameters.Add("@FrequencyID", SqlDbType.Int).Value = DBNull.Value
                End If

                ' Comparing a Date to Nothing compares it to the default Date value. An unset
                ' StartDate therefore becomes NULL instead of that default being written to the
                ' DateTime column.
                If record.StartDate <> Nothing Then
                    command.Parameters.Add("@StartDate", SqlDbType.DateTime).Value = record.StartDate
                Else
                    command.Parameters.Add("@StartDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                If record.EndDate <> Nothing Then
                    command.Parameters.Add("@EndDate", SqlDbType.DateTime).Value = record.EndDate
                Else
                    command.Parameters.Add("@EndDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                ' Zero is treated as unset here. An hour of 0 is stored as NULL, while 7 is stored
                ' as 7. The minute check below works the same way, so 0 minutes also becomes NULL.
                If record.StartTimeHour > 0 Then
                    command.Parameters.Add("@StartTimeHour", SqlDbType.Int).Value = record.StartTimeHour
                Else
                    command.Parameters.Add("@StartTimeHour", SqlDbType.Int).Value = DBNull.Value
                End If

                If record.StartTimeMinute > 0 Then
                    command.Parameters.Add("@StartTimeMinute", SqlDbType.Int).Value = record.StartTimeMinute
                Else
                    command.Parameters.Add("@StartTimeMinute", SqlDbType.Int).Value = DBNull.Value
                End If

                ' StartTimeAmPm must not be Nothing, because Trim is called on it. An empty or
                ' all-whitespace value becomes NULL, and any other value is sent untrimmed.
                If record.StartTimeAmPm.Trim.Length > 0 Then
                    command.Parameters.Add("@StartTimeAmPm", SqlDbType.VarChar, 2).Value = record.StartTimeAmPm
                Else
                    command.Parameters.Add("@StartTimeAmPm", SqlDbType.VarChar, 2).Value = DBNull.Value
                End If

                ' The four values below are sent only when FrequencyID is 5 or 6. For any other
                ' value, such as 3, all four columns are written as NULL whatever the record
                ' holds.
                If record.FrequencyID = 5 Or record.FrequencyID = 6 Then
                    command.Parameters.Add("@MonthlyType", SqlDbType.Int).Value = record.MonthlyType
                    command.Parameters.Add("@MonthlyDay", SqlDbType.Int).Value = record.MonthlyDay
                    command.Parameters.Add("@VariableInterval", SqlDbType.Int).Value = record.VariableInterval
                    command.Parameters.Add("@VariableTarget", SqlDbType.Int).Value = record.VariableTarget
                Else
                    command.Parameters.Add("@MonthlyType", SqlDbType.Int).Value = DBNull.Value
                    command.Parameters.Add("@MonthlyDay", SqlDbType.Int).Value = DBNull.Value
                    command.Parameters.Add("@VariableInterval", SqlDbType.Int).Value = DBNull.Value
                    command.Parameters.Add("@VariableTarget", SqlDbType.Int).Value = DBNull.Value
                End If

                ' LastExecutionDate is written here only on insert. Afterwards it changes only
                ' through UpdateScheduleGroupLastExecutionDate, because the full update leaves it
                ' out.
                If record.LastExecutionDate <> Nothing Then
                    command.Parameters.Add("@LastExecutionDate", SqlDbType.DateTime).Value = record.LastExecutionDate
                Else
                    command.Parameters.Add("@LastExecutionDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                ' Bit flags have no NULL branch. IsEmailReport, IsOutputMerged and
                ' UseEachUserInRole are always written as the record's Boolean value.
                command.Parameters.Add("@IsEmailReport", SqlDbType.Bit).Value = record.IsEmailReport

                ' The same blank test applies to all the mail fields and DaysToRun. Each must be
                ' non-Nothing, a value of only spaces becomes NULL, and a value such as " X " is
                ' stored with its spaces.
                If record.SendMailTo.Trim.Length > 0 Then
                    command.Parameters.Add("@SendMailTo", SqlDbType.VarChar).Value = record.SendMailTo
                Else
                    command.Parameters.Add("@SendMailTo", SqlDbType.VarChar).Value = DBNull.Value
                End If

                If record.MailFrom.Trim.Length > 0 Then
                    command.Parameters.Add("@MailFrom", SqlDbType.VarChar, 255).Value = record.MailFrom
                Else
                    command.Parameters.Add("@MailFrom", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.MailSubject.Trim.Length > 0 Then
                    command.Parameters.Add("@MailSubject", SqlDbType.VarChar, 255).Value = record.MailSubject
                Else
                    command.Parameters.Add("@MailSubject", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.MailBody.Trim.Length > 0 Then
                    command.Parameters.Add("@MailBody", SqlDbType.VarChar).Value = record.MailBody
                Else
                    command.Parameters.Add("@MailBody", SqlDbType.VarChar).Value = DBNull.Value
                End If

                If record.DaysToRun.Trim.Length > 0 Then
                    command.Parameters.Add("@DaysToRun", SqlDbType.VarChar, 20).Value = record.DaysToRun
                Else
                    command.Parameters.Add("@DaysToRun", SqlDbType.VarChar, 20).Value = DBNull.Value
                End If

                command.Parameters.Add("@IsOutputMerged", SqlDbType.Bit).Value = record.IsOutputMerged
                command.Parameters.Add("@UseEachUserInRole", SqlDbType.Bit).Value = record.UseEachUserInRole

                ' Opening the connection after the parameters are built means an exception from a
                ' Nothing string field never leaves an open connection behind.
                connection.Open()
                Me.ExecuteNonQuery(command)
                ' @@IDENTITY is scoped to the session, so this second command must run on the same
                ' open connection right after the insert. CInt turns the scalar it returns into
                ' the method's result.
                retValue = CInt((New SqlCommand("Select @@IDENTITY", connection)).ExecuteScalar)
            End Using

            Return retValue
        End Function

        ''' <summary>
        ''' Rewrites every editable column of the group whose GroupID equals record.ID. It uses the
        ''' same NULL rules as InsertScheduleGroup.
        ''' </summary>
        Public Overrides Function UpdateScheduleGroup(ByVal record As Dorveno.ScheduleGroupDetails) As Boolean
            ' LastExecutionDate and NextRunDate are left out of the SET list, so a full update
            ' never overwrites the values the scheduler writes through their own methods.
            Dim sqlUpdate As String = "UPDATE ScheduleGroups Set GroupDescription = @GroupDescription, RoleID = @RoleID, " & _
                "FrequencyID = @FrequencyID, StartDate = @StartDate, EndDate = @EndDate, StartTimeHour = @StartTimeHour, " & _
                "StartTimeMinute = @StartTimeMinute, StartTimeAmPm = @StartTimeAmPm, MonthlyType = @MonthlyType, " & _
                "MonthlyDay = @MonthlyDay, VariableInterval = @VariableInterval, VariableTarget = @VariableTarget, " & _
                "IsEmailReport = @IsEmailReport, SendMailTo = @SendMailTo, MailFrom = @MailFrom, MailSubject = @MailSubject, " & _
                "MailBody = @MailBody, DaysToRun = @DaysToRun, IsOutputMerged = @IsOutputMerged, " & _
                "UseEachUserInRole = @UseEachUserInRole " & _
                "WHERE GroupID = @GroupID"

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlUpdate, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@GroupDescription", SqlDbType.VarChar, 50).Value = record.GroupDescription.Trim()
                command.Parameters.Add("@RoleID", SqlDbType.Int).Value = record.RoleID

                If record.FrequencyID > 0 Then
                    command.Parameters.Add("@FrequencyID", SqlDbType.Int).Value = record.FrequencyID
                Else
                    command.Parameters.Add("@FrequencyID", SqlDbType.Int).Value = DBNull.Value
                End If

                If record.StartDate <> Nothing Then
                    command.Parameters.Add("@StartDate", SqlDbType.DateTime).Value = record.StartDate
                Else
                    command.Parameters.Add("@StartDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                If record.EndDate <> Nothing Then
                    command.Parameters.Add("@EndDate", SqlDbType.DateTime).Value = record.EndDate
                Else
                    command.Parameters.Add("@EndDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                If record.StartTimeHour > 0 Then
                    command.Parameters.Add("@StartTimeHour", SqlDbType.Int).Value = record.StartTimeHour
                Else
                    command.Parameters.Add("@StartTimeHour", SqlDbType.Int).Value = DBNull.Value
                End If

                If record.StartTimeMinute > 0 Then
                    command.Parameters.Add("@StartTimeMinute", SqlDbType.Int).Value = record.StartTimeMinute
                Else
                    command.Parameters.Add("@StartTimeMinute", SqlDbType.Int).Value = DBNull.Value
                End If

                If record.StartTimeAmPm.Trim.Length > 0 Then
                    command.Parameters.Add("@StartTimeAmPm", SqlDbType.VarChar, 2).Value = record.StartTimeAmPm
                Else
                    command.Parameters.Add("@StartTimeAmPm", SqlDbType.VarChar, 2).Value = DBNull.Value
                End If

                ' This uses the same 5-or-6 rule as the insert. Changing a group's FrequencyID to
                ' anything else clears MonthlyType, MonthlyDay, VariableInterval and
                ' VariableTarget to NULL.
                If record.FrequencyID = 5 Or record.FrequencyID = 6 Then
                    command.Parameters.Add("@MonthlyType", SqlDbType.Int).Value = record.MonthlyType
                    command.Parameters.Add("@MonthlyDay", SqlDbType.Int).Value = record.MonthlyDay
                    command.Parameters.Add("@VariableInterval", SqlDbType.Int).Value = record.VariableInterval
                    command.Parameters.Add("@VariableTarget", SqlDbType.Int).Value = record.VariableTarget
                Else
                    command.Parameters.Add("@MonthlyType", SqlDbType.Int).Value = DBNull.Value
                    command.Parameters.Add("@MonthlyDay", SqlDbType.Int).Value = DBNull.Value
                    command.Parameters.Add("@VariableInterval", SqlDbType.Int).Value = DBNull.Value
                    command.Parameters.Add("@VariableTarget", SqlDbType.Int).Value = DBNull.Value
                End If

                command.Parameters.Add("@IsEmailReport", SqlDbType.Bit).Value = record.IsEmailReport

                If record.SendMailTo.Trim.Length > 0 Then
                    command.Parameters.Add("@SendMailTo", SqlDbType.VarChar).Value = record.SendMailTo
                Else
                    command.Parameters.Add("@SendMailTo", SqlDbType.VarChar).Value = DBNull.Value
                End If

                If record.MailFrom.Trim.Length > 0 Then
                    command.Parameters.Add("@MailFrom", SqlDbType.VarChar, 255).Value = record.MailFrom
                Else
                    command.Parameters.Add("@MailFrom", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.MailSubject.Trim.Length > 0 Then
                    command.Parameters.Add("@MailSubject", SqlDbType.VarChar, 255).Value = record.MailSubject
                Else
                    command.Parameters.Add("@MailSubject", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.MailBody.Trim.Length > 0 Then
                    command.Parameters.Add("@MailBody", SqlDbType.VarChar).Value = record.MailBody
                Else
                    command.Parameters.Add("@MailBody", SqlDbType.VarChar).Value = DBNull.Value
                End If

                If record.DaysToRun.Trim.Length > 0 Then
                    command.Parameters.Add("@DaysToRun", SqlDbType.VarChar, 20).Value = record.DaysToRun
                Else
                    command.Parameters.Add("@DaysToRun", SqlDbType.VarChar, 20).Value = DBNull.Value
                End If

                command.Parameters.Add("@IsOutputMerged", SqlDbType.Bit).Value = record.IsOutputMerged
                command.Parameters.Add("@UseEachUserInRole", SqlDbType.Bit).Value = record.UseEachUserInRole
                ' The WHERE key comes from record.ID, not from a GroupID property, so the caller
                ' must fill ID with the value InsertScheduleGroup returned.
                command.Parameters.Add("@GroupID", SqlDbType.Int).Value = record.ID

                connection.Open()
                ' Returns True only when exactly one row was updated. An ID that matches no group
                ' gives 0 rows and False.
                Return Me.ExecuteNonQuery(command) = 1
            End Using
        End Function

        ''' <summary>
        ''' Sets only LastExecutionDate for one group and returns True when exactly one row matched.
        ''' </summary>
        Public Overrides Function UpdateScheduleGroupLastExecutionDate(ByVal ID As Integer, ByVal executionDate As Date) As Boolean
            Dim sqlUpdate As String = "UPDATE ScheduleGroups Set LastExecutionDate = @ExecutionDate WHERE GroupID = @GroupID"

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlUpdate, connection)
                command.CommandType = CommandType.Text

                ' SqlDbType.Date carries only the calendar date, so the time part of executionDate
                ' is not sent. The NextRunDate update below uses DateTime and keeps the time.
                command.Parameters.Add("@ExecutionDate", SqlDbType.Date).Value = executionDate
                command.Parameters.Add("@GroupID", SqlDbType.Int).Value = ID

                connection.Open()
                Return Me.ExecuteNonQuery(command) = 1
            End Using
        End Function

        ''' <summary>
        ''' The date comes before the group ID in this signature, the reverse of
        ''' UpdateScheduleGroupLastExecutionDate, so callers must keep the argument order straight.
        ''' </summary>
        Public Overrides Function UpdateNextRunDateforGroups(ByVal nextRunDate As Date, ByVal groupID As Integer) As Boolean
            Dim sqlUpdate As String = "UPDATE ScheduleGroups Set NextRunDate = @NextRunDate WHERE GroupID = @GroupID"

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlUpdate, connection)
                command.CommandType = CommandType.Text

                ' Passing Nothing clears NextRunDate to NULL. Any other value is sent with its time of day.
                If nextRunDate <> Nothing Then
                    command.Parameters.Add("@NextRunDate", SqlDbType.DateTime).Value = nextRunDate
                Else
                    command.Parameters.Add("@NextRunDate", SqlDbType.DateTime).Value = DBNull.Value
                End If
                command.Parameters.Add("@GroupID", SqlDbType.Int).Value = groupID

                connection.Open()
                ' Returns True only when one group row was changed. A missing groupID returns
                ' False and leaves the table unchanged.
                Return Me.ExecuteNonQuery(command) = 1
            End Using
        End Function

        ''' <summary>
        ''' Removes every job link for a group, but returns True only when exactly one row was
        ''' deleted. For example, a group linked to three jobs loses all three links and the method
        ''' returns False.
        ''' </summary>
        Public Overrides Function DeleteScheduleGroupJobByGroupID(ByVal groupID As Integer) As Boolean
            Dim sqlDelete As String = "DELETE FROM ScheduleGroupJobs WHERE GroupID = @GroupID"

            Using connection As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(sqlDelete, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@GroupID", SqlDbType.Int).Value = groupID
                connection.Open()

                Return ExecuteNonQuery(cmd) = 1
            End Using

        End Function

        ''' <summary>
        ''' Removes the job's links from all groups. The same count rule applies, so a job linked to
        ''' two groups is unlinked from both and the method returns False.
        ''' </summary>
        Public Overrides Function DeleteScheduleGroupJobByJobID(ByVal jobID As Integer) As Boolean
            Dim sqlDelete As String = "DELETE FROM ScheduleGroupJobs WHERE JobID = @JobID"

            Using connection As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(sqlDelete, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@JobID", SqlDbType.Int).Value = jobID
                connection.Open()

                Return ExecuteNonQuery(cmd) = 1
            End Using

        End Function

        ''' <summary>
        ''' Looks up one group-job link by both keys and returns Nothing when no such pair exists.
        ''' </summary>
        Public Overrides Function GetScheduleGroupJobByID(ByVal groupID As Integer, ByVal jobID As Integer) As Dorveno.ScheduleGroupJobDetails
            Dim sqlSelect As String = "Select * FROM ScheduleGroupJobs WHERE GroupID = @GroupID And JobID = @JobID"

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlSelect, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@GroupID", SqlDbType.Int).Value = groupID
                command.Parameters.Add("@JobID", SqlDbType.Int).Value = jobID
                connection.Open()

                ' SingleRow asks for at most one row, and the detail object is built from it
                ' before End Using closes the connection.
                Dim reader As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read Then
                    Return GetScheduleGroupJobFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Returns all job links for one group. The list is built by the collection helper while
        ''' the connection is still open.
        ''' </summary>
        Public Overrides Function GetScheduleGroupJobsByGroupID(ByVal groupID As Integer) As System.Collections.Generic.List(Of Dorveno.ScheduleGroupJobDetails)
            Dim sqlSelect As String = "Select * FROM ScheduleGroupJobs WHERE GroupID = @GroupID"

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlSelect, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@GroupID", SqlDbType.Int).Value = groupID
                connection.Open()

                Return GetScheduleGroupJobCollectionFromReader(ExecuteReader(command))
            End Using

        End Function

        ''' <summary>
        ''' Links a job to a group and returns the affected-row count from ExecuteNonQuery, normally
        ''' 1, not a generated key. Callers compare the result with 1 to detect success.
        ''' </summary>
        Public Overrides Function InsertScheduleGroupJob(ByVal record As Dorveno.ScheduleGroupJobDetails) As Integer
            Dim sqlInsert As String = "INSERT INTO ScheduleGroupJobs (GroupID, JobID) VALUES (@GroupID, @JobID)"
            Dim retValue As Integer

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlInsert, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@GroupID", SqlDbType.Int).Value = record.GroupID
                command.Parameters.Add("@JobID", SqlDbType.Int).Value = record.JobID

                connection.Open()
                retValue = ExecuteNonQuery(command)
            End Using

            Return retValue
        End Function

        ''' <summary>
        ''' Deletes only the ScheduleJobs row. Links in ScheduleGroupJobs are not touched here;
        ''' DeleteScheduleGroupJobByJobID removes them.
        ''' </summary>
        Public Overrides Function DeleteScheduleJobByID(ByVal jobID As Integer) As Boolean
            Dim sqlDelete As String = "DELETE FROM ScheduleJobs WHERE JobID = @JobID"

            Using connection As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(sqlDelete, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@JobID", SqlDbType.Int).Value = jobID
                connection.Open()

                Return ExecuteNonQuery(cmd) = 1
            End Using

        End Function

        ''' <summary>
        ''' Returns the job with the given JobID, or Nothing when there is none. It uses the same
        ''' single-row read pattern as GetScheduleGroupJobByID.
        ''' </summary>
        Public Overrides Function GetScheduleJobByID(ByVal jobID As Integer) As Dorveno.ScheduleJobDetails
            Dim sqlSelect As String = "Select * FROM ScheduleJobs WHERE JobID = @JobID "

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlSelect, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@JobID", SqlDbType.Int).Value = jobID
                connection.Open()

                Dim reader As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read Then
                    Return GetScheduleJobFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' Returns every job, sorted by JobDescription, with no filter on Active or on the user.
        ''' </summary>
        Public Overrides Function GetScheduleJobs() As System.Collections.Generic.List(Of Dorveno.ScheduleJobDetails)
            Dim sqlSelect As String = "Select * FROM ScheduleJobs ORDER BY JobDescription "

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlSelect, connection)
                command.CommandType = CommandType.Text

                connection.Open()

                Return GetScheduleJobCollectionFromReader(ExecuteReader(command))
            End Using
        End Function

        ''' <summary>
        ''' Returns only the jobs whose report sits in a folder that one of the user's roles has a
        ''' FolderSecurity entry for.
        ''' </summary>
        Public Overrides Function GetScheduleJobs(ByVal userID As Integer) As System.Collections.Generic.List(Of Dorveno.ScheduleJobDetails)
            ' The path is UserRoles to Roles to FolderSecurity to Folders, then Reports to
            ' ScheduleJobs. DISTINCT is needed because a user with two roles that both reach the
            ' same folder would otherwise get each job in it twice.
            Dim sqlSelect As String = "Select DISTINCT ScheduleJobs.* FROM (Folders INNER JOIN ((UserRoles INNER JOIN Roles On " & _
                "UserRoles.RoleID = Roles.RoleID) INNER JOIN FolderSecurity On Roles.RoleID = FolderSecurity.RoleID) On " & _
                "Folders.FolderID = FolderSecurity.FolderID) INNER JOIN (Reports INNER JOIN ScheduleJobs On Reports.ReportID = " & _
                "ScheduleJobs.ReportID) On Folders.FolderID = Reports.FolderID WHERE UserRoles.UserID = @UserID ORDER BY " & _
                "JobDescription "

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlSelect, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                connection.Open()

                Return GetScheduleJobCollectionFromReader(ExecuteReader(command))
            End Using

        End Function

        ''' <summary>
        ''' Returns the active jobs due at exactly startTime. NextRunDate must equal the parameter
        ''' to the column's precision, so a caller passing 10:00:30 will not match a job stored for
        ''' 10:00:00.
        ''' </summary>
        Public Overrides Function GetScheduleJobsForScheduler(ByVal startTime As Date) As System.Collections.Generic.List(Of Dorveno.ScheduleJobDetails)
            ' Active <> 0 keeps every non-zero value, not just 1, and skips rows where Active is
            ' NULL.
            Dim sqlSelect As String = "Select * FROM ScheduleJobs WHERE ScheduleJobs.NextRunDate = @StartTime And ScheduleJobs.Active <> 0"

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlSelect, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@StartTime", SqlDbType.DateTime).Value = startTime
                connection.Open()

                Return GetScheduleJobCollectionFromReader(ExecuteReader(command))
            End Using

        End Function

        ''' <summary>
        ''' The documentID argument is matched against the ReportID column, so callers pass a
        ''' report's ID here.
        ''' </summary>
        Public Overrides Function GetScheduleJobsByDocID(ByVal documentID As Integer) As System.Collections.Generic.List(Of Dorveno.ScheduleJobDetails)
            Dim sqlSelect As String = "Select * FROM ScheduleJobs WHERE ReportID = @docID"

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlSelect, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@docID", SqlDbType.Int).Value = documentID
                connection.Open()

                Return GetScheduleJobCollectionFromReader(ExecuteReader(command))
            End Using

        End Function

        ''' <summary>
        ''' Lists the jobs whose IsAlertReport is 0, sorted by description. Rows with NULL in
        ''' IsAlertReport fail the equality test and are left out.
        ''' </summary>
        Public Overrides Function GetNonAlertScheduleJobs() As System.Collections.Generic.List(Of Dorveno.ScheduleJobDetails)
            Dim sqlSelect As String = "Select * FROM ScheduleJobs WHERE IsAlertReport = 0 ORDER BY JobDescription "

            Using connection As New SqlConnection(ConnectionString)
                Dim command As New SqlCommand(sqlSelect, connection)
                command.CommandType = CommandType.Text

                connection.Open()

                Return GetScheduleJobCollectionFromReader(ExecuteReader(command))
            End Using

        End Function

    End Class
End Namespace
