' Stores scheduled report jobs in SQL Server and reads users' saved schedule layouts, as part of
' the SQLProvider class that overrides RSProvider members. The insert and the full update bind the
' columns of a ScheduleJobDetails record as typed parameters. Both treat an "unset" value as NULL:
' a Date equal to Nothing, a number not above zero, or a string that is blank after trimming. Two
' narrow updates change only the next or the last run date of one job, found by JobID. The layout
' readers query ScheduleLayout by user or by layout ID, and each method opens its own connection
' inside a Using block and finishes reading before that block closes it.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Data.Common

Namespace SqlClient
    Partial Public Class SQLProvider
        Inherits RSProvider

#Region "Record Insert"

        ''' <summary>
        ''' Inserts one job row and returns the identity value created for it. Every string property
        ''' of the record is trimmed for a blankness test, so each must be non-Nothing; otherwise
        ''' Trim throws a NullReferenceException before anything reaches the database.
        ''' </summary>
        Public Overrides Function InsertScheduleJob(ByVal record As Global.JalnoNix.ScheduleJobDetails) As Integer
            Dim sqlInsert As String
            ' Columns and parameters pair up by position, so a new column needs an entry in both
            ' lists and a matching parameter bound below. JobID is not listed, because the new key
            ' is read back afterwards through @@IDENTITY.
            sqlInsert = "INSERT INTO ScheduleJobs (JobDescription, ReportID, RoleID, FrequencyID, StartDate, EndDate, StartTimeHour, StartTimeMinute, StartTimeAmPm, LastExecutionDate, OutputTypeID, DisableLiveData, IsEmailReport, SendMailTo, MailFrom, MailSubject, MailBody, IsAlertReport, AlertTableColumn, SaveEmptyAlert, IsUnmanagedReport, OutputFileName, FTPHostName, FTPUserName, FTPPassword, FTPRemoteFolder, FTPFileName, FTPPort, FTPTransferType, PrinterName, HistoryDuration, HistoryType, DaysToRun, UseEachUserInRole, UseRoleForEmail, HourlyStartTime, HourlyEndTime, NextRunDate, Active, CreatedBy, CreatedDate, ModifiedBy, ModifiedDate) VALUES (@JobDescription, @ReportID, @RoleID, @FrequencyID, @StartDate, @EndDate, @StartTimeHour, @StartTimeMinute, @StartTimeAmPm, @LastExecutionDate, @OutputTypeID, @DisableLiveData, @IsEmailReport, @SendMailTo, @MailFrom, @MailSubject, @MailBody, @IsAlertReport, @AlertTableColumn, @SaveEmptyAlert, @IsUnmanagedReport, @OutputFileName, @FTPHostName, @FTPUserName, @FTPPassword, @FTPRemoteFolder, @FTPFileName, @FTPPort, @FTPTransferType, @PrinterName, @HistoryDuration, @HistoryType, @DaysToRun, @UseEachUserInRole, @UseRoleForEmail, @HourlyStartTime, @HourlyEndTime, @NextRunDate, @Active, @CreatedBy, @CreatedDate, @ModifiedBy, @ModifiedDate)"
            Dim newID As Integer

            Using cn As New SqlConnection(ConnectionString)

                Dim cmd As New SqlCommand(sqlInsert, cn)
                cmd.CommandType = CommandType.Text

                ' JobDescription is the only text value stored trimmed. The other strings are
                ' trimmed only to test for blankness and are then stored exactly as given. Size 50
                ' sets the parameter length.
                cmd.Parameters.Add("@JobDescription", SqlDbType.VarChar, 50).Value = record.JobDescription.Trim()
                cmd.Parameters.Add("@ReportID", SqlDbType.Int).Value = record.ReportID
                cmd.Parameters.Add("@RoleID", SqlDbType.Int).Value = record.RoleID
                cmd.Parameters.Add("@FrequencyID", SqlDbType.Int).Value = record.FrequencyID

                ' Comparing a Date with Nothing tests for DateTime.MinValue, which lies outside
                ' the range of SQL DateTime, so an unset date is sent as NULL instead of making
                ' the command fail. The three start-time fields depend on StartDate: a record with
                ' StartTimeHour 9 but no StartDate stores NULL in all four columns.
                If record.StartDate <> Nothing Then
                    cmd.Parameters.Add("@StartDate", SqlDbType.DateTime).Value = record.StartDate
                    cmd.Parameters.Add("@StartTimeHour", SqlDbType.Int).Value = record.StartTimeHour
                    cmd.Parameters.Add("@StartTimeMinute", SqlDbType.Int).Value = record.StartTimeMinute
                    cmd.Parameters.Add("@StartTimeAmPm", SqlDbType.VarChar, 2).Value = record.StartTimeAmPm
                Else
                    cmd.Parameters.Add("@StartDate", SqlDbType.DateTime).Value = DBNull.Value
                    cmd.Parameters.Add("@StartTimeHour", SqlDbType.Int).Value = DBNull.Value
                    cmd.Parameters.Add("@StartTimeMinute", SqlDbType.Int).Value = DBNull.Value
                    cmd.Parameters.Add("@StartTimeAmPm", SqlDbType.VarChar, 2).Value = DBNull.Value
                End If

                ' EndDate follows the same rule on its own, without tying any other field to it.
                If record.EndDate <> Nothing Then
                    cmd.Parameters.Add("@EndDate", SqlDbType.DateTime).Value = record.EndDate
                Else
                    cmd.Parameters.Add("@EndDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                ' An unset LastExecutionDate is stored as NULL, and a later call to
                ' UpdateLastExecutionDate fills it in.
                If record.LastExecutionDate <> Nothing Then
                    cmd.Parameters.Add("@LastExecutionDate", SqlDbType.DateTime).Value = record.LastExecutionDate
                Else
                    cmd.Parameters.Add("@LastExecutionDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                ' Numeric values count as set only when they are greater than zero. An
                ' OutputTypeID of 0 or below is stored as NULL, so 0 can never be written to this
                ' column.
                If record.OutputTypeID > 0 Then
                    cmd.Parameters.Add("@OutputTypeID", SqlDbType.Int).Value = record.OutputTypeID
                Else
                    cmd.Parameters.Add("@OutputTypeID", SqlDbType.Int).Value = DBNull.Value
                End If

                ' Bit columns are always written straight from the Boolean, with no NULL case.
                cmd.Parameters.Add("@DisableLiveData", SqlDbType.Bit).Value = record.DisableLiveData
                cmd.Parameters.Add("@IsEmailReport", SqlDbType.Bit).Value = record.IsEmailReport

                ' A value of spaces only, such as "   ", trims to length 0 and becomes NULL, while
                ' " a " is stored with its spaces. No size is given here, so SqlClient takes the
                ' parameter length from the value.
                If record.SendMailTo.Trim().Length > 0 Then
                    cmd.Parameters.Add("@SendMailTo", SqlDbType.VarChar).Value = record.SendMailTo
                Else
                    cmd.Parameters.Add("@SendMailTo", SqlDbType.VarChar).Value = DBNull.Value

                End If

                If record.MailFrom.Trim().Length > 0 Then
                    cmd.Parameters.Add("@MailFrom", SqlDbType.VarChar, 255).Value = record.MailFrom
                Else
                    cmd.Parameters.Add("@MailFrom", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.MailSubject.Trim().Length > 0 Then
                    cmd.Parameters.Add("@MailSubject", SqlDbType.VarChar, 255).Value = record.MailSubject
                Else
                    cmd.Parameters.Add("@MailSubject", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.MailBody.Trim().Length > 0 Then
                    cmd.Parameters.Add("@MailBody", SqlDbType.VarChar).Value = record.MailBody
                Else
                    cmd.Parameters.Add("@MailBody", SqlDbType.VarChar).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@IsAlertReport", SqlDbType.Bit).Value = record.IsAlertReport

                ' AlertTableColumn uses the same blank-to-NULL rule as the mail fields and has no
                ' fixed length.
                If record.AlertTableColumn.Trim().Length > 0 Then
                    cmd.Parameters.Add("@AlertTableColumn", SqlDbType.VarChar).Value = record.AlertTableColumn
                Else
                    cmd.Parameters.Add("@AlertTableColumn", SqlDbType.VarChar).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@SaveEmptyAlert", SqlDbType.Bit).Value = record.SaveEmptyAlert
                cmd.Parameters.Add("@IsUnmanagedReport", SqlDbType.Bit).Value = record.IsUnmanagedReport

                ' OutputFileName has no size here, while UpdateScheduleJob binds it with size 255.
                If record.OutputFileName.Trim().Length > 0 Then
                    cmd.Parameters.Add("@OutputFileName", SqlDbType.VarChar).Value = record.OutputFileName
                Else
                    cmd.Parameters.Add("@OutputFileName", SqlDbType.VarChar).Value = DBNull.Value
                End If

                If record.FTPHostName.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPHostName", SqlDbType.VarChar, 255).Value = record.FTPHostName
                Else
                    cmd.Parameters.Add("@FTPHostName", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.FTPUserName.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPUserName", SqlDbType.VarChar, 255).Value = record.FTPUserName
                Else
                    cmd.Parameters.Add("@FTPUserName", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.FTPPassword.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPPassword", SqlDbType.VarChar, 255).Value = record.FTPPassword
                Else
                    cmd.Parameters.Add("@FTPPassword", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.FTPRemoteFolder.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPRemoteFolder", SqlDbType.VarChar, 255).Value = record.FTPRemoteFolder
                Else
                    cmd.Parameters.Add("@FTPRemoteFolder", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.FTPFileName.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPFileName", SqlDbType.VarChar, 255).Value = record.FTPFileName
                Else
                    cmd.Parameters.Add("@FTPFileName", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                ' FTPPort 21 is stored as 21, while 0 stores NULL, so the database never holds a
                ' port of zero.
                If record.FTPPort > 0 Then
                    cmd.Parameters.Add("@FTPPort", SqlDbType.Int).Value = record.FTPPort
                Else
                    cmd.Parameters.Add("@FTPPort", SqlDbType.Int).Value = DBNull.Value
                End If

                If record.FTPTransferType.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPTransferType", SqlDbType.VarChar, 50).Value = record.FTPTransferType
                Else
                    cmd.Parameters.Add("@FTPTransferType", SqlDbType.VarChar, 50).Value = DBNull.Value
                End If

                If record.PrinterName.Trim().Length > 0 Then
                    cmd.Parameters.Add("@PrinterName", SqlDbType.VarChar, 255).Value = record.PrinterName
                Else
                    cmd.Parameters.Add("@PrinterName", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                ' The zero rule applies here too: HistoryDuration 0 stores NULL, so NULL and "no
                ' duration" cannot be told apart afterwards.
                If record.HistoryDuration > 0 Then
                    cmd.Parameters.Add("@HistoryDuration", SqlDbType.Int).Value = record.HistoryDuration
                Else
                    cmd.Parameters.Add("@HistoryDuration", SqlDbType.Int).Value = DBNull.Value
                End If

                ' HistoryType and DaysToRun are limited to 20 characters by their parameter size.
                If record.HistoryType.Trim().Length > 0 Then
                    cmd.Parameters.Add("@HistoryType", SqlDbType.VarChar, 20).Value = record.HistoryType
                Else
                    cmd.Parameters.Add("@HistoryType", SqlDbType.VarChar, 20).Value = DBNull.Value
                End If

                If record.DaysToRun.Trim().Length > 0 Then
                    cmd.Parameters.Add("@DaysToRun", SqlDbType.VarChar, 20).Value = record.DaysToRun
                Else
                    cmd.Parameters.Add("@DaysToRun", SqlDbType.VarChar, 20).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@UseEachUserInRole", SqlDbType.Bit).Value = record.UseEachUserInRole
                cmd.Parameters.Add("@UseRoleForEmail", SqlDbType.Bit).Value = record.UseRoleForEmail

                ' HourlyStartTime and HourlyEndTime are plain integers. Only values from 1 upward
                ' reach the database, and a value of 0 becomes NULL.
                If record.HourlyStartTime > 0 Then
                    cmd.Parameters.Add("@HourlyStartTime", SqlDbType.Int).Value = record.HourlyStartTime
                Else
                    cmd.Parameters.Add("@HourlyStartTime", SqlDbType.Int).Value = DBNull.Value
                End If

                If record.HourlyEndTime > 0 Then
                    cmd.Parameters.Add("@HourlyEndTime", SqlDbType.Int).Value = record.HourlyEndTime
                Else
                    cmd.Parameters.Add("@HourlyEndTime", SqlDbType.Int).Value = DBNull.Value
                End If

                ' NextRunDate is optional at creation, and UpdateNextRunDate can set or clear it
                ' later.
                If record.NextRunDate <> Nothing Then
                    cmd.Parameters.Add("@NextRunDate", SqlDbType.DateTime).Value = record.NextRunDate
                Else
                    cmd.Parameters.Add("@NextRunDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@Active", SqlDbType.Bit).Value = record.Active
                ' CreatedBy is bound as Int while ModifiedBy is bound as VarChar(50). CreatedDate
                ' takes its value from the record's AddedDate property.
                cmd.Parameters.Add("@CreatedBy", SqlDbType.Int).Value = record.CreatedBy
                cmd.Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = record.AddedDate
                cmd.Parameters.Add("@ModifiedBy", SqlDbType.VarChar, 50).Value = record.ModifiedBy
                cmd.Parameters.Add("@ModifiedDate", SqlDbType.DateTime).Value = record.ModifiedDate

                ' The connection opens only after every parameter is bound, so a Trim failure on a
                ' Nothing string stops the method before any round trip to the server.
                cn.Open()
                Me.ExecuteNonQuery(cmd)
                ' @@IDENTITY is scoped to the session, so it runs on the same connection cn right
                ' after the insert. It reports the last identity value produced in that session in
                ' any scope. If no identity was produced, ExecuteScalar returns DBNull and CInt
                ' throws an InvalidCastException.
                newID = CInt((New SqlCommand("Select @@IDENTITY", cn)).ExecuteScalar)
            End Using

            ' newID is returned after the Using block has disposed the connection, since it is a
            ' plain Integer copied out of the block.
            Return newID

        End Function

#End Region

#Region "Record Update"

        ''' <summary>
        ''' Rewrites the editable columns of the row whose JobID equals record.ID. It returns True
        ''' only when exactly one row changed. CreatedBy and CreatedDate are not in the SET list, so
        ''' the creation data written by InsertScheduleJob is kept.
        ''' </summary>
        Public Overrides Function UpdateScheduleJob(ByVal record As Global.JalnoNix.ScheduleJobDetails) As Boolean

            Dim sqlUpdate As String
            ' Every SET placeholder must be matched by a parameter below, plus @JobID for the
            ' WHERE clause. Leaving a column out of this list leaves its stored value untouched.
            sqlUpdate = "UPDATE ScheduleJobs Set JobDescription = @JobDescription, ReportID = @ReportID, RoleID = @RoleID, FrequencyID = @FrequencyID, StartDate = @StartDate, EndDate = @EndDate, StartTimeHour = @StartTimeHour, StartTimeMinute = @StartTimeMinute, StartTimeAmPm = @StartTimeAmPm, LastExecutionDate = @LastExecutionDate, OutputTypeID = @OutputTypeID, DisableLiveData = @DisableLiveData, IsEmailReport = @IsEmailReport, SendMailTo = @SendMailTo, MailFrom = @MailFrom, MailSubject = @MailSubject, MailBody = @MailBody, IsAlertReport = @IsAlertReport, AlertTableColumn = @AlertTableColumn, SaveEmptyAlert = @SaveEmptyAlert, IsUnmanagedReport = @IsUnmanagedReport, OutputFileName = @OutputFileName, FTPHostName = @FTPHostName, FTPUserName = @FTPUserName, FTPPassword = @FTPPassword, FTPRemoteFolder = @FTPRemoteFolder, FTPFileName = @FTPFileName, FTPPort = @FTPPort, FTPTransferType = @FTPTransferType, PrinterName = @PrinterName, HistoryDuration = @HistoryDuration, HistoryType = @HistoryType, DaysToRun = @DaysToRun, UseEachUserInRole = @UseEachUserInRole, UseRoleForEmail = @UseRoleForEmail, HourlyStartTime = @HourlyStartTime, HourlyEndTime = @HourlyEndTime, NextRunDate = @NextRunDate, Active = @Active, ModifiedBy = @ModifiedBy, ModifiedDate = @ModifiedDate WHERE JobID = @JobID"

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(sqlUpdate, cn)
                cmd.CommandType = CommandType.Text

                ' Binding repeats InsertScheduleJob's rules, so an update that passes blank
                ' strings, zero numbers or unset dates overwrites stored values with NULL rather
                ' than leaving them as they were.
                cmd.Parameters.Add("@JobDescription", SqlDbType.VarChar, 50).Value = record.JobDescription.Trim()
                cmd.Parameters.Add("@ReportID", SqlDbType.Int).Value = record.ReportID
                cmd.Parameters.Add("@RoleID", SqlDbType.Int).Value = record.RoleID
                cmd.Parameters.Add("@FrequencyID", SqlDbType.Int).Value = record.FrequencyID

                ' A record without a StartDate clears all four start columns together, even when
                ' the stored row had a start time before.
                If record.StartDate <> Nothing Then
                    cmd.Parameters.Add("@StartDate", SqlDbType.DateTime).Value = record.StartDate
                    cmd.Parameters.Add("@StartTimeHour", SqlDbType.Int).Value = record.StartTimeHour
                    cmd.Parameters.Add("@StartTimeMinute", SqlDbType.Int).Value = record.StartTimeMinute
                    cmd.Parameters.Add("@StartTimeAmPm", SqlDbType.VarChar, 2).Value = record.StartTimeAmPm
                Else
                    cmd.Parameters.Add("@StartDate", SqlDbType.DateTime).Value = DBNull.Value
                    cmd.Parameters.Add("@StartTimeHour", SqlDbType.Int).Value = DBNull.Value
                    cmd.Parameters.Add("@StartTimeMinute", SqlDbType.Int).Value = DBNull.Value
                    cmd.Parameters.Add("@StartTimeAmPm", SqlDbType.VarChar, 2).Value = DBNull.Value
                End If

                If record.EndDate <> Nothing Then
                    cmd.Parameters.Add("@EndDate", SqlDbType.DateTime).Value = record.EndDate
                Else
                    cmd.Parameters.Add("@EndDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                If record.LastExecutionDate <> Nothing Then
                    cmd.Parameters.Add("@LastExecutionDate", SqlDbType.DateTime).Value = record.LastExecutionDate
                Else
                    cmd.Parameters.Add("@LastExecutionDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                If record.OutputTypeID > 0 Then
                    cmd.Parameters.Add("@OutputTypeID", SqlDbType.Int).Value = record.OutputTypeID
                Else
                    cmd.Parameters.Add("@OutputTypeID", SqlDbType.Int).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@DisableLiveData", SqlDbType.Bit).Value = record.DisableLiveData
                cmd.Parameters.Add("@IsEmailReport", SqlDbType.Bit).Value = record.IsEmailReport

                If record.SendMailTo.Trim().Length > 0 Then
                    cmd.Parameters.Add("@SendMailTo", SqlDbType.VarChar).Value = record.SendMailTo
                Else
                    cmd.Parameters.Add("@SendMailTo", SqlDbType.VarChar).Value = DBNull.Value

                End If

                If record.MailFrom.Trim().Length > 0 Then
                    cmd.Parameters.Add("@MailFrom", SqlDbType.VarChar, 255).Value = record.MailFrom
                Else
                    cmd.Parameters.Add("@MailFrom", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.MailSubject.Trim().Length > 0 Then
                    cmd.Parameters.Add("@MailSubject", SqlDbType.VarChar, 255).Value = record.MailSubject
                Else
                    cmd.Parameters.Add("@MailSubject", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.MailBody.Trim().Length > 0 Then
                    cmd.Parameters.Add("@MailBody", SqlDbType.VarChar).Value = record.MailBody
                Else
                    cmd.Parameters.Add("@MailBody", SqlDbType.VarChar).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@IsAlertReport", SqlDbType.Bit).Value = record.IsAlertReport

                If record.AlertTableColumn.Trim().Length > 0 Then
                    cmd.Parameters.Add("@AlertTableColumn", SqlDbType.VarChar).Value = record.AlertTableColumn
                Else
                    cmd.Parameters.Add("@AlertTableColumn", SqlDbType.VarChar).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@SaveEmptyAlert", SqlDbType.Bit).Value = record.SaveEmptyAlert
                cmd.Parameters.Add("@IsUnmanagedReport", SqlDbType.Bit).Value = record.IsUnmanagedReport

                ' OutputFileName is bound here with size 255.
                If record.OutputFileName.Trim().Length > 0 Then
                    cmd.Parameters.Add("@OutputFileName", SqlDbType.VarChar, 255).Value = record.OutputFileName
                Else
                    cmd.Parameters.Add("@OutputFileName", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.FTPHostName.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPHostName", SqlDbType.VarChar, 255).Value = record.FTPHostName
                Else
                    cmd.Parameters.Add("@FTPHostName", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.FTPUserName.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPUserName", SqlDbType.VarChar, 255).Value = record.FTPUserName
                Else
                    cmd.Parameters.Add("@FTPUserName", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.FTPPassword.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPPassword", SqlDbType.VarChar, 255).Value = record.FTPPassword
                Else
                    cmd.Parameters.Add("@FTPPassword", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.FTPRemoteFolder.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPRemoteFolder", SqlDbType.VarChar, 255).Value = record.FTPRemoteFolder
                Else
                    cmd.Parameters.Add("@FTPRemoteFolder", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.FTPFileName.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPFileName", SqlDbType.VarChar, 255).Value = record.FTPFileName
                Else
                    cmd.Parameters.Add("@FTPFileName", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                ' The same positive-only rule applies: saving a job with FTPPort 0 erases any port
                ' previously stored.
                If record.FTPPort > 0 Then
                    cmd.Parameters.Add("@FTPPort", SqlDbType.Int).Value = record.FTPPort
                Else
                    cmd.Parameters.Add("@FTPPort", SqlDbType.Int).Value = DBNull.Value
                End If

                If record.FTPTransferType.Trim().Length > 0 Then
                    cmd.Parameters.Add("@FTPTransferType", SqlDbType.VarChar, 50).Value = record.FTPTransferType
                Else
                    cmd.Parameters.Add("@FTPTransferType", SqlDbType.VarChar, 50).Value = DBNull.Value
                End If

                If record.PrinterName.Trim().Length > 0 Then
                    cmd.Parameters.Add("@PrinterName", SqlDbType.VarChar, 255).Value = record.PrinterName
                Else
                    cmd.Parameters.Add("@PrinterName", SqlDbType.VarChar, 255).Value = DBNull.Value
                End If

                If record.HistoryDuration > 0 Then
                    cmd.Parameters.Add("@HistoryDuration", SqlDbType.Int).Value = record.HistoryDuration
                Else
                    cmd.Parameters.Add("@HistoryDuration", SqlDbType.Int).Value = DBNull.Value
                End If

                If record.HistoryType.Trim().Length > 0 Then
                    cmd.Parameters.Add("@HistoryType", SqlDbType.VarChar, 20).Value = record.HistoryType
                Else
                    cmd.Parameters.Add("@HistoryType", SqlDbType.VarChar, 20).Value = DBNull.Value
                End If

                If record.DaysToRun.Trim().Length > 0 Then
                    cmd.Parameters.Add("@DaysToRun", SqlDbType.VarChar, 20).Value = record.DaysToRun
                Else
                    cmd.Parameters.Add("@DaysToRun", SqlDbType.VarChar, 20).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@UseEachUserInRole", SqlDbType.Bit).Value = record.UseEachUserInRole
                cmd.Parameters.Add("@UseRoleForEmail", SqlDbType.Bit).Value = record.UseRoleForEmail

                If record.HourlyStartTime > 0 Then
                    cmd.Parameters.Add("@HourlyStartTime", SqlDbType.Int).Value = record.HourlyStartTime
                Else
                    cmd.Parameters.Add("@HourlyStartTime", SqlDbType.Int).Value = DBNull.Value
                End If

                If record.HourlyEndTime > 0 Then
                    cmd.Parameters.Add("@HourlyEndTime", SqlDbType.Int).Value = record.HourlyEndTime
                Else
                    cmd.Parameters.Add("@HourlyEndTime", SqlDbType.Int).Value = DBNull.Value
                End If

                If record.NextRunDate <> Nothing Then
                    cmd.Parameters.Add("@NextRunDate", SqlDbType.DateTime).Value = record.NextRunDate
                Else
                    cmd.Parameters.Add("@NextRunDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@Active", SqlDbType.Bit).Value = record.Active
                ' ModifiedBy and ModifiedDate come from the record as given. The method does not
                ' stamp the current user or time itself.
                cmd.Parameters.Add("@ModifiedBy", SqlDbType.VarChar, 50).Value = record.ModifiedBy
                cmd.Parameters.Add("@ModifiedDate", SqlDbType.DateTime).Value = record.ModifiedDate

                ' SqlClient matches parameters by name, so binding @JobID after the SET values is
                ' fine even though it appears last in the text.
                cmd.Parameters.Add("@JobID", SqlDbType.Int).Value = record.ID

                cn.Open()
                ' The comparison turns the count returned by ExecuteNonQuery into the result. An
                ' ID with no matching row gives 0 and therefore False, without raising an error.
                Return ExecuteNonQuery(cmd) = 1

            End Using

        End Function

        ''' <summary>
        ''' Changes only NextRunDate for one job, leaving every other column as stored. It returns
        ''' True when exactly one row matched the JobID.
        ''' </summary>
        Public Overrides Function UpdateNextRunDate(ByVal nextRunDate As Date, ByVal jobID As Integer) As Boolean
            Dim sqlUpdate As String = "UPDATE ScheduleJobs Set NextRunDate = @NextRunDate WHERE JobID = @JobID"

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(sqlUpdate, cn)
                cmd.CommandType = CommandType.Text

                ' Passing Nothing (DateTime.MinValue) clears the column to NULL, which is how a
                ' caller removes a job's next run date.
                If nextRunDate <> Nothing Then
                    cmd.Parameters.Add("@NextRunDate", SqlDbType.DateTime).Value = nextRunDate
                Else
                    cmd.Parameters.Add("@NextRunDate", SqlDbType.DateTime).Value = DBNull.Value
                End If

                cmd.Parameters.Add("@JobID", SqlDbType.Int).Value = jobID

                cn.Open()
                Return ExecuteNonQuery(cmd) = 1

            End Using

        End Function

        ''' <summary>
        ''' Records when a job actually ran, changing only LastExecutionDate. There is no Nothing
        ''' check here, so the date must fall within SQL DateTime's range, which excludes
        ''' DateTime.MinValue. Otherwise the command fails instead of storing NULL.
        ''' </summary>
        Public Overrides Function UpdateLastExecutionDate(ByVal actualRunDate As Date, ByVal jobID As Integer) As Boolean
            ' The parameter is named @RunDate even though the column is LastExecutionDate. The
            ' binding below must use the same name.
            Dim sqlUpdate As String = "UPDATE ScheduleJobs Set LastExecutionDate = @RunDate WHERE JobID = @JobID"

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(sqlUpdate, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@RunDate", SqlDbType.DateTime).Value = actualRunDate

                cmd.Parameters.Add("@JobID", SqlDbType.Int).Value = jobID

                cn.Open()
                Return ExecuteNonQuery(cmd) = 1

            End Using

        End Function

        ''' <summary>
        ''' Returns all layouts saved by one user, sorted by LayoutName, with an empty list possible
        ''' when the user has none.
        ''' </summary>
        Public Overrides Function GetScheduleLayoutByUserID(ByVal userID As Integer) As System.Collections.Generic.List(Of Global.JalnoNix.ScheduleLayoutDetails)
            ' Select * hands every column to the mapping helper, so the helper's column reads, not
            ' this query, decide which columns must exist.
            Dim sqlSelect As String = "Select * FROM ScheduleLayout WHERE UserID = @UserID ORDER BY LayoutName "
            Dim results As List(Of ScheduleLayoutDetails)

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(sqlSelect, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                cn.Open()
                ' The reader is converted inside the Using block because the connection must stay
                ' open while GetScheduleLayoutCollectionFromReader reads the rows.
                results = Me.GetScheduleLayoutCollectionFromReader(Me.ExecuteReader(cmd))
            End Using

            Return results

        End Function

        ''' <summary>
        ''' Returns the user's layout flagged with DefaultLayout = 1, or Nothing when there is none.
        ''' </summary>
        Public Overrides Function GetDefaultScheduleLayout(ByVal userID As Integer) As Global.JalnoNix.ScheduleLayoutDetails
            ' There is no ORDER BY, so if several rows for one user carry the flag, which one
            ' comes back depends on the server's row order.
            Dim sqlSelect As String = "Select * FROM ScheduleLayout WHERE UserID = @UserID And DefaultLayout = 1 "
            Dim result As ScheduleLayoutDetails

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(sqlSelect, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                cn.Open()
                ' CommandBehavior.SingleRow asks the provider for at most one row, which matches
                ' the single Read below.
                Dim reader As IDataReader = Me.ExecuteReader(cmd, CommandBehavior.SingleRow)

                ' A False Read means no default exists, and the caller receives Nothing, so it
                ' must check for it before use.
                If reader.Read Then
                    result = Me.GetScheduleLayoutFromReader(reader)
                Else
                    result = Nothing
                End If
            End Using

            Return result

        End Function

        ''' <summary>
        ''' Fetches only the GridLayout text of one layout, found by ScheduleLayoutID.
        ''' </summary>
        Public Overrides Function GetScheduleGridLayout(ByVal ID As Integer) As String
            Dim sqlSelect As String = "Select GridLayout FROM ScheduleLayout WHERE ScheduleLayoutID = @ID"
            Dim result As String

            Using cn As New SqlConnection(ConnectionString)
                Dim cmd As New SqlCommand(sqlSelect, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@ID", SqlDbType.Int).Value = ID

                cn.Open()
                Dim reader As IDataReader = Me.ExecuteReader(cmd, CommandBehavior.SingleRow)

                ' Two empty cases stay distinct. A missing row returns Nothing. A row whose
                ' GridLayout is NULL returns an empty string, because ToString on DBNull gives "".
                If reader.Read Then
                    result = reader("GridLayout").ToString
                Else
                    result = Nothing
                End If

            End Using

            ' result is read while the connection is still open and is returned as an ordinary
            ' string after the connection is disposed.
            Return result

        End Function


#End Region

    End Class
End Namespace
