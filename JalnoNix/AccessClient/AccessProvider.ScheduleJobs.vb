' Reads and writes the ScheduleJobs and ScheduleLayout tables of an Access database through OleDb,
' as part of the AccessProvider that overrides RSProvider. Each method opens its own connection in
' a Using block, builds a text command, adds its parameters, and hands it to the inherited
' ExecuteNonQuery or ExecuteReader helper. The insert and the full update share one mapping of
' "not set" values to DBNull: the default DateTime, integers of zero or less for the optional
' numeric columns, and strings that are blank after trimming. OleDb ignores the @names in the SQL
' and binds parameters by position, so the order of the Parameters.Add calls must match the order
' of the placeholders. The insert reads the new key back with @@IDENTITY on the same open
' connection, and each update counts as successful only when exactly one row is affected.
Imports JalnoNix.AccessClient
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb

Namespace AccessClient
Partial Public Class AccessProvider
    Inherits RSProvider

#Region "Implementation of ScheduleJobs Table"

    ''' <summary>
    ''' Insert a new record into the ScheduleJobs table.
    ''' </summary>
    ''' <param name="record">A ScheduleJobDetails object.</param>
    ''' <returns>The ID of the newly inserted record.</returns>
    Public Overrides Function InsertScheduleJob(ByVal record As ScheduleJobDetails) As Integer
        ' Holds the new job's key. It is set inside the Using block so the identity query can run
        ' on the same connection as the insert.
        Dim result As Integer
        ' The column list, the VALUES list and the Parameters.Add calls below are all in the same
        ' order. Because OleDb binds by position and not by name, adding, removing or reordering a
        ' column means changing all three together, or values land in the wrong columns.
        Dim cmdText As String = "INSERT INTO ScheduleJobs (JobDescription, ReportID, RoleID, FrequencyID, " & _
                                    "StartDate, EndDate, StartTimeHour, StartTimeMinute, StartTimeAmPm, " & _
                                    "LastExecutionDate, OutputTypeID, DisableLiveData, IsEmailReport, SendMailTo, MailFrom, MailSubject, MailBody, " & _
                                    "IsAlertReport, AlertTableColumn, SaveEmptyAlert, IsUnmanagedReport, OutputFileName, " & _
                                    "FTPHostName, FTPUserName, FTPPassword, FTPRemoteFolder, FTPFileName, FTPPort, FTPTransferType, PrinterName, " & _
                                    "HistoryDuration, HistoryType, DaysToRun, UseEachUserInRole, UseRoleForEmail, HourlyStartTime, HourlyEndTime, NextRunDate, Active, CreatedBy, CreatedDate, ModifiedBy, ModifiedDate) " & _
                                    "VALUES (@JobDescription, @ReportID, @RoleID, @FrequencyID, " & _
                                    "@StartDate, @EndDate, @StartTimeHour, @StartTimeMinute, @StartTimeAmPm, " & _
                                    "@LastExecutionDate, @OutputTypeID, @DisableLiveData, @IsEmailReport, @SendMailTo, @MailFrom, @MailSubject, @MailBody, " & _
                                    "@IsAlertReport, @AlertTableColumn, @SaveEmptyAlert, @IsUnmanagedReport, @OutputFileName, " & _
                                    "@FTPHostName, @FTPUserName, @FTPPassword, @FTPRemoteFolder, @FTPFileName, @FTPPort, @FTPTransferType, @PrinterName, " & _
                                    "@HistoryDuration, @HistoryType, @DaysToRun, @UseEachUserInRole, @UseRoleForEmail, @HourlyStartTime, @HourlyEndTime, @NextRunDate, @Active, @CreatedBy, @CreatedDate, @ModifiedBy, @ModifiedDate)"
        ' The connection is disposed when the block ends, so the insert and the @@IDENTITY query
        ' below see the same connection only because both run inside this block.
        Using cnn As New OleDbConnection(ConnectionString)
            'Create command object
            Dim cmd As New OleDbCommand(cmdText, cnn)

            'Set the Command Type
            cmd.CommandType = CommandType.Text

            ' JobDescription is the only string trimmed before saving, and it is never turned into
            ' NULL. Calling .Trim on it means a Nothing value throws, so callers must supply at
            ' least an empty string.
            cmd.Parameters.Add("@JobDescription", OleDbType.VarChar, 50).Value = record.JobDescription.Trim
            ' ReportID, RoleID and FrequencyID are written as given, including 0. The optional
            ' integer columns further down turn values of 0 or less into NULL instead.
            cmd.Parameters.Add("@ReportID", OleDbType.Integer).Value = record.ReportID
            cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = record.RoleID
            cmd.Parameters.Add("@FrequencyID", OleDbType.Integer).Value = record.FrequencyID
            'we still can't save nulls and blanks to Access elegantly, so initialise the variables
            Dim dt1, dt2 As DateTime
            ' dt1 and dt2 are never assigned, so they hold the default DateTime (midnight on day
            ' one of year one), which serves as the "no date" marker. When StartDate is at that
            ' default, the whole start block below is written as NULL, and any EndDate or start
            ' time the record carries is discarded.
            If record.StartDate <> dt1 Then
                cmd.Parameters.Add("@StartDate", OleDbType.Date).Value = record.StartDate
                ' EndDate is checked only when a StartDate exists. For example, a set StartDate
                ' with EndDate left at the default stores the start date and a NULL end date.
                If record.EndDate <> dt2 Then
                    cmd.Parameters.Add("@EndDate", OleDbType.Date).Value = record.EndDate
                Else
                    cmd.Parameters.Add("@EndDate", OleDbType.Date).Value = DBNull.Value
                End If
                ' Whenever StartDate is set, the start-time parts are stored as given, so an hour
                ' or minute of 0 is kept and not nulled.
                cmd.Parameters.Add("@StartTimeHour", OleDbType.Integer).Value = record.StartTimeHour
                cmd.Parameters.Add("@StartTimeMinute", OleDbType.Integer).Value = record.StartTimeMinute
                ' The StartTimeAmPm parameter is declared with a size of 2.
                cmd.Parameters.Add("@StartTimeAmPm", OleDbType.VarChar, 2).Value = record.StartTimeAmPm
            Else
                cmd.Parameters.Add("@StartDate", OleDbType.Date).Value = DBNull.Value
                cmd.Parameters.Add("@EndDate", OleDbType.Date).Value = DBNull.Value
                cmd.Parameters.Add("@StartTimeHour", OleDbType.Integer).Value = DBNull.Value
                cmd.Parameters.Add("@StartTimeMinute", OleDbType.Integer).Value = DBNull.Value
                cmd.Parameters.Add("@StartTimeAmPm", OleDbType.VarChar, 2).Value = DBNull.Value
            End If
            ' LastExecutionDate uses the same default-DateTime test against dt1, so a job with no
            ' recorded run is stored with NULL.
            If record.LastExecutionDate <> dt1 Then
                cmd.Parameters.Add("@LastExecutionDate", OleDbType.Date).Value = record.LastExecutionDate
            Else
                cmd.Parameters.Add("@LastExecutionDate", OleDbType.Date).Value = DBNull.Value
            End If
            ' Zero or negative means there is no output type. For example, an OutputTypeID of 0 is
            ' written as NULL and not as 0.
            If record.OutputTypeID > 0 Then
                cmd.Parameters.Add("@OutputTypeID", OleDbType.Integer).Value = record.OutputTypeID
            Else
                cmd.Parameters.Add("@OutputTypeID", OleDbType.Integer).Value = DBNull.Value
            End If
            cmd.Parameters.Add("@DisableLiveData", OleDbType.Boolean).Value = record.DisableLiveData
            'EMAIL
            cmd.Parameters.Add("@IsEmailReport", OleDbType.Boolean).Value = record.IsEmailReport
            ' The text fields from here on share one rule. A value that is empty or only
            ' whitespace after trimming becomes NULL; otherwise the untrimmed original is saved,
            ' so "  x " keeps its spaces. Each of these properties must be non-Nothing, because
            ' .Trim is called on it.
            If record.SendMailTo.Trim.Length > 0 Then
                ' No size is given for this parameter, so its length comes from the value assigned
                ' to it.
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
            'ALERT
            cmd.Parameters.Add("@IsAlertReport", OleDbType.Boolean).Value = record.IsAlertReport
            If record.AlertTableColumn.Trim.Length > 0 Then
                cmd.Parameters.Add("@AlertTableColumn", OleDbType.VarChar).Value = record.AlertTableColumn
            Else
                cmd.Parameters.Add("@AlertTableColumn", OleDbType.VarChar).Value = DBNull.Value
            End If
            cmd.Parameters.Add("@SaveEmptyAlert", OleDbType.Boolean).Value = record.SaveEmptyAlert
            'UNMANAGED
            cmd.Parameters.Add("@IsUnmanagedReport", OleDbType.Boolean).Value = record.IsUnmanagedReport
            If record.OutputFileName.Trim.Length > 0 Then
                cmd.Parameters.Add("@OutputFileName", OleDbType.VarChar).Value = record.OutputFileName
            Else
                cmd.Parameters.Add("@OutputFileName", OleDbType.VarChar).Value = DBNull.Value
            End If
            If record.FTPHostName.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPHostName", OleDbType.VarChar, 255).Value = record.FTPHostName
            Else
                cmd.Parameters.Add("@FTPHostName", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            If record.FTPUserName.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPUserName", OleDbType.VarChar, 255).Value = record.FTPUserName
            Else
                cmd.Parameters.Add("@FTPUserName", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            If record.FTPPassword.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPPassword", OleDbType.VarChar, 255).Value = record.FTPPassword
            Else
                cmd.Parameters.Add("@FTPPassword", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            If record.FTPRemoteFolder.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPRemoteFolder", OleDbType.VarChar, 255).Value = record.FTPRemoteFolder
            Else
                cmd.Parameters.Add("@FTPRemoteFolder", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            If record.FTPFileName.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPFileName", OleDbType.VarChar, 255).Value = record.FTPFileName
            Else
                cmd.Parameters.Add("@FTPFileName", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            ' A port of 0 or less is stored as NULL, so a job without FTP settings leaves the
            ' column empty and does not hold 0.
            If record.FTPPort > 0 Then
                cmd.Parameters.Add("@FTPPort", OleDbType.Integer).Value = record.FTPPort
            Else
                cmd.Parameters.Add("@FTPPort", OleDbType.Integer).Value = DBNull.Value
            End If
            If record.FTPTransferType.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPTransferType", OleDbType.VarChar, 50).Value = record.FTPTransferType
            Else
                cmd.Parameters.Add("@FTPTransferType", OleDbType.VarChar, 50).Value = DBNull.Value
            End If
            If record.PrinterName.Trim.Length > 0 Then
                cmd.Parameters.Add("@PrinterName", OleDbType.VarChar, 255).Value = record.PrinterName
            Else
                cmd.Parameters.Add("@PrinterName", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            ' A HistoryDuration of 0 or less becomes NULL, in the same way as the other optional
            ' integers.
            If record.HistoryDuration > 0 Then
                cmd.Parameters.Add("@HistoryDuration", OleDbType.Integer).Value = record.HistoryDuration
            Else
                cmd.Parameters.Add("@HistoryDuration", OleDbType.Integer).Value = DBNull.Value
            End If
            If record.HistoryType.Trim.Length > 0 Then
                cmd.Parameters.Add("@HistoryType", OleDbType.VarChar, 20).Value = record.HistoryType
            Else
                cmd.Parameters.Add("@HistoryType", OleDbType.VarChar, 20).Value = DBNull.Value
            End If
            'DAYS TO RUN
            If record.DaysToRun.Trim.Length > 0 Then
                cmd.Parameters.Add("@DaysToRun", OleDbType.VarChar, 20).Value = record.DaysToRun
            Else
                cmd.Parameters.Add("@DaysToRun", OleDbType.VarChar, 20).Value = DBNull.Value
            End If
            ' The flag columns are always written with the record's True or False and are never
            ' NULL.
            cmd.Parameters.Add("@UseEachUserInRole", OleDbType.Boolean).Value = record.UseEachUserInRole
            cmd.Parameters.Add("@UseRoleForEmail", OleDbType.Boolean).Value = record.UseRoleForEmail
            ' The test is greater than zero, so an hourly start or end value of 0 is stored as
            ' NULL, exactly as if no value had been given.
            If record.HourlyStartTime > 0 Then
                cmd.Parameters.Add("@HourlyStartTime", OleDbType.Integer).Value = record.HourlyStartTime
            Else
                cmd.Parameters.Add("@HourlyStartTime", OleDbType.Integer).Value = DBNull.Value
            End If
            If record.HourlyEndTime > 0 Then
                cmd.Parameters.Add("@HourlyEndTime", OleDbType.Integer).Value = record.HourlyEndTime
            Else
                cmd.Parameters.Add("@HourlyEndTime", OleDbType.Integer).Value = DBNull.Value
            End If
            ' A NextRunDate left at the default DateTime is stored as NULL.
            If record.NextRunDate <> dt1 Then
                cmd.Parameters.Add("@NextRunDate", OleDbType.Date).Value = record.NextRunDate
            Else
                cmd.Parameters.Add("@NextRunDate", OleDbType.Date).Value = DBNull.Value
            End If
            cmd.Parameters.Add("@Active", OleDbType.Boolean).Value = record.Active

            ' The audit columns are sent on insert as well. CreatedDate is filled from the
            ' record's AddedDate property, and the two modified fields are written along with the
            ' created ones.
            cmd.Parameters.Add("@CreatedBy", OleDbType.Integer).Value = record.CreatedBy
            cmd.Parameters.Add("@CreatedDate", OleDbType.Date).Value = record.AddedDate
            cmd.Parameters.Add("@ModifiedBy", OleDbType.VarChar, 50).Value = record.ModifiedBy
            cmd.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = record.ModifiedDate

            'Open the connection and execute the insert
            cnn.Open()
            ' The value returned by the inherited helper is not checked here; the key is read next
            ' regardless.
            Me.ExecuteNonQuery(cmd)

            'Retrieve the ID of the last inserted record
            Dim cmdID As New OleDbCommand("SELECT @@IDENTITY", cnn)
            ' SELECT @@IDENTITY returns the last AutoNumber generated on this connection, which is
            ' why it runs on cnn straight after the insert and before the Using block closes it.
            ' CInt turns the returned value into the Integer key that the method returns.
            result = CInt(cmdID.ExecuteScalar)
        End Using
        ' Returns the key captured inside the block; the connection is already closed by this
        ' point.
        Return result
    End Function

    ''' <summary>
    ''' Update an existing record in the ScheduleJobs table.
    ''' </summary>
    ''' <param name="record">A ScheduleJobDetails object.</param>
    ''' <returns>A boolean to indicate success or failure.</returns>
    Public Overrides Function UpdateScheduleJob(ByVal record As ScheduleJobDetails) As Boolean
        ' Stays False unless the update reports exactly one affected row.
        Dim success As Boolean
        ' Every column except JobID, CreatedBy and CreatedDate is overwritten, so the creation
        ' audit data is preserved. JobID appears only in the WHERE clause at the end, which is why
        ' its parameter is added after all the SET parameters.
        Dim cmdText As String = "UPDATE ScheduleJobs " & _
                                    "SET JobDescription = @JobDescription, " & _
                                    "ReportID = @ReportID, " & _
                                    "RoleID = @RoleID, " & _
                                    "FrequencyID = @FrequencyID, " & _
                                    "StartDate = @StartDate, " & _
                                    "EndDate = @EndDate, " & _
                                    "StartTimeHour = @StartTimeHour, " & _
                                    "StartTimeMinute = @StartTimeMinute, " & _
                                    "StartTimeAmPm = @StartTimeAmPm, " & _
                                    "LastExecutionDate = @LastExecutionDate, " & _
                                    "OutputTypeID = @OutputTypeID, " & _
                                    "DisableLiveData = @DisableLiveData, " & _
                                    "IsEmailReport = @IsEmailReport, " & _
                                    "SendMailTo = @SendMailTo, " & _
                                    "MailFrom = @MailFrom, " & _
                                    "MailSubject = @MailSubject, " & _
                                    "MailBody = @MailBody, " & _
                                    "IsAlertReport = @IsAlertReport, " & _
                                    "AlertTableColumn = @AlertTableColumn, " & _
                                    "SaveEmptyAlert = @SaveEmptyAlert, " & _
                                    "IsUnmanagedReport = @IsUnmanagedReport, " & _
                                    "OutputFileName = @OutputFileName, " & _
                                    "FTPHostName = @FTPHostName, " & _
                                    "FTPUserName = @FTPUserName, " & _
                                    "FTPPassword = @FTPPassword, " & _
                                    "FTPRemoteFolder = @FTPRemoteFolder, " & _
                                    "FTPFileName = @FTPFileName, " & _
                                    "FTPPort = @FTPPort, " & _
                                    "FTPTransferType = @FTPTransferType, " & _
                                    "PrinterName = @PrinterName, " & _
                                    "HistoryDuration = @HistoryDuration, " & _
                                    "HistoryType = @HistoryType, " & _
                                    "DaysToRun = @DaysToRun, " & _
                                    "UseEachUserInRole = @UseEachUserInRole, " & _
                                    "UseRoleForEmail = @UseRoleForEmail, " & _
                                    "HourlyStartTime = @HourlyStartTime, " & _
                                    "HourlyEndTime = @HourlyEndTime, " & _
                                    "NextRunDate = @NextRunDate, " & _
                                    "Active = @Active, " & _
                                    "ModifiedBy = @ModifiedBy, " & _
                                    "ModifiedDate = @ModifiedDate " & _
                                    "WHERE JobID = @JobID"
        ' Each call opens and disposes its own connection, so no connection state carries over
        ' between calls.
        Using cnn As New OleDbConnection(ConnectionString)
            'Create command object
            Dim cmd As New OleDbCommand(cmdText, cnn)

            'Set the Command Type
            cmd.CommandType = CommandType.Text

            ' The SET parameters repeat the insert's value rules exactly. Default dates,
            ' non-positive optional integers and blank strings become NULL, so a field cleared on
            ' the record is cleared in the stored row as well.
            cmd.Parameters.Add("@JobDescription", OleDbType.VarChar, 50).Value = record.JobDescription.Trim
            cmd.Parameters.Add("@ReportID", OleDbType.Integer).Value = record.ReportID
            cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = record.RoleID
            cmd.Parameters.Add("@FrequencyID", OleDbType.Integer).Value = record.FrequencyID
            'we still can't save nulls and blanks to Access elegantly, so initialise the variables
            Dim dt1, dt2 As DateTime
            ' With StartDate at the default, the update also nulls EndDate and the start-time
            ' fields, which erases any schedule start previously stored for this job.
            If record.StartDate <> dt1 Then
                cmd.Parameters.Add("@StartDate", OleDbType.Date).Value = record.StartDate
                If record.EndDate <> dt2 Then
                    cmd.Parameters.Add("@EndDate", OleDbType.Date).Value = record.EndDate
                Else
                    cmd.Parameters.Add("@EndDate", OleDbType.Date).Value = DBNull.Value
                End If
                cmd.Parameters.Add("@StartTimeHour", OleDbType.Integer).Value = record.StartTimeHour
                cmd.Parameters.Add("@StartTimeMinute", OleDbType.Integer).Value = record.StartTimeMinute
                cmd.Parameters.Add("@StartTimeAmPm", OleDbType.VarChar, 2).Value = record.StartTimeAmPm
            Else
                cmd.Parameters.Add("@StartDate", OleDbType.Date).Value = DBNull.Value
                cmd.Parameters.Add("@EndDate", OleDbType.Date).Value = DBNull.Value
                cmd.Parameters.Add("@StartTimeHour", OleDbType.Integer).Value = DBNull.Value
                cmd.Parameters.Add("@StartTimeMinute", OleDbType.Integer).Value = DBNull.Value
                cmd.Parameters.Add("@StartTimeAmPm", OleDbType.VarChar, 2).Value = DBNull.Value
            End If
            If record.LastExecutionDate <> dt1 Then
                cmd.Parameters.Add("@LastExecutionDate", OleDbType.Date).Value = record.LastExecutionDate
            Else
                cmd.Parameters.Add("@LastExecutionDate", OleDbType.Date).Value = DBNull.Value
            End If
            If record.OutputTypeID > 0 Then
                cmd.Parameters.Add("@OutputTypeID", OleDbType.Integer).Value = record.OutputTypeID
            Else
                cmd.Parameters.Add("@OutputTypeID", OleDbType.Integer).Value = DBNull.Value
            End If
            cmd.Parameters.Add("@DisableLiveData", OleDbType.Boolean).Value = record.DisableLiveData
            'EMAIL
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
            'ALERT
            cmd.Parameters.Add("@IsAlertReport", OleDbType.Boolean).Value = record.IsAlertReport
            ' Here AlertTableColumn and the other text parameters carry an explicit size of 255.
            If record.AlertTableColumn.Trim.Length > 0 Then
                cmd.Parameters.Add("@AlertTableColumn", OleDbType.VarChar, 255).Value = record.AlertTableColumn
            Else
                cmd.Parameters.Add("@AlertTableColumn", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            cmd.Parameters.Add("@SaveEmptyAlert", OleDbType.Boolean).Value = record.SaveEmptyAlert
            'UNMANAGED
            cmd.Parameters.Add("@IsUnmanagedReport", OleDbType.Boolean).Value = record.IsUnmanagedReport
            If record.OutputFileName.Trim.Length > 0 Then
                cmd.Parameters.Add("@OutputFileName", OleDbType.VarChar, 255).Value = record.OutputFileName
            Else
                cmd.Parameters.Add("@OutputFileName", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            If record.FTPHostName.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPHostName", OleDbType.VarChar, 255).Value = record.FTPHostName
            Else
                cmd.Parameters.Add("@FTPHostName", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            If record.FTPUserName.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPUserName", OleDbType.VarChar, 255).Value = record.FTPUserName
            Else
                cmd.Parameters.Add("@FTPUserName", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            If record.FTPPassword.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPPassword", OleDbType.VarChar, 255).Value = record.FTPPassword
            Else
                cmd.Parameters.Add("@FTPPassword", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            If record.FTPRemoteFolder.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPRemoteFolder", OleDbType.VarChar, 255).Value = record.FTPRemoteFolder
            Else
                cmd.Parameters.Add("@FTPRemoteFolder", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            If record.FTPFileName.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPFileName", OleDbType.VarChar, 255).Value = record.FTPFileName
            Else
                cmd.Parameters.Add("@FTPFileName", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            If record.FTPPort > 0 Then
                cmd.Parameters.Add("@FTPPort", OleDbType.Integer).Value = record.FTPPort
            Else
                cmd.Parameters.Add("@FTPPort", OleDbType.Integer).Value = DBNull.Value
            End If
            If record.FTPTransferType.Trim.Length > 0 Then
                cmd.Parameters.Add("@FTPTransferType", OleDbType.VarChar, 50).Value = record.FTPTransferType
            Else
                cmd.Parameters.Add("@FTPTransferType", OleDbType.VarChar, 50).Value = DBNull.Value
            End If
            If record.PrinterName.Trim.Length > 0 Then
                cmd.Parameters.Add("@PrinterName", OleDbType.VarChar, 255).Value = record.PrinterName
            Else
                cmd.Parameters.Add("@PrinterName", OleDbType.VarChar, 255).Value = DBNull.Value
            End If
            If record.HistoryDuration > 0 Then
                cmd.Parameters.Add("@HistoryDuration", OleDbType.Integer).Value = record.HistoryDuration
            Else
                cmd.Parameters.Add("@HistoryDuration", OleDbType.Integer).Value = DBNull.Value
            End If
            If record.HistoryType.Trim.Length > 0 Then
                cmd.Parameters.Add("@HistoryType", OleDbType.VarChar, 20).Value = record.HistoryType
            Else
                cmd.Parameters.Add("@HistoryType", OleDbType.VarChar, 20).Value = DBNull.Value
            End If
            'DAYS TO RUN
            If record.DaysToRun.Trim.Length > 0 Then
                cmd.Parameters.Add("@DaysToRun", OleDbType.VarChar, 20).Value = record.DaysToRun
            Else
                cmd.Parameters.Add("@DaysToRun", OleDbType.VarChar, 20).Value = DBNull.Value
            End If
            cmd.Parameters.Add("@UseEachUserInRole", OleDbType.Boolean).Value = record.UseEachUserInRole
            cmd.Parameters.Add("@UseRoleForEmail", OleDbType.Boolean).Value = record.UseRoleForEmail
            If record.HourlyStartTime > 0 Then
                cmd.Parameters.Add("@HourlyStartTime", OleDbType.Integer).Value = record.HourlyStartTime
            Else
                cmd.Parameters.Add("@HourlyStartTime", OleDbType.Integer).Value = DBNull.Value
            End If
            If record.HourlyEndTime > 0 Then
                cmd.Parameters.Add("@HourlyEndTime", OleDbType.Integer).Value = record.HourlyEndTime
            Else
                cmd.Parameters.Add("@HourlyEndTime", OleDbType.Integer).Value = DBNull.Value
            End If
            If record.NextRunDate <> dt1 Then
                cmd.Parameters.Add("@NextRunDate", OleDbType.Date).Value = record.NextRunDate
            Else
                cmd.Parameters.Add("@NextRunDate", OleDbType.Date).Value = DBNull.Value
            End If
            cmd.Parameters.Add("@Active", OleDbType.Boolean).Value = record.Active

            ' ModifiedBy and ModifiedDate are the only audit values sent, matching the SET list,
            ' which leaves the created columns untouched.
            cmd.Parameters.Add("@ModifiedBy", OleDbType.VarChar, 50).Value = record.ModifiedBy
            cmd.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = record.ModifiedDate

            ' This parameter is added last because OleDb binds by position and @JobID is the final
            ' placeholder, in the WHERE clause. Moving this line earlier would shift every value
            ' into the wrong column and the wrong row filter.
            cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = record.ID

            'Open the connection and execute the update
            cnn.Open()
            ' Success means exactly one row changed. Any other count, such as 0 for a JobID with
            ' no matching row, returns False.
            success = (ExecuteNonQuery(cmd) = 1)
        End Using
        Return success
    End Function

    ''' <summary>
    ''' Sets a new next run date for an existing record in the ScheduleJobs table.
    ''' </summary>
    ''' <param name="nextRunDate">The next run date for the job.</param>
    ''' <returns>A boolean to indicate success or failure.</returns>
    Public Overrides Function UpdateNextRunDate(ByVal nextRunDate As Date, ByVal jobID As Integer) As Boolean
        ' Stays False unless exactly one row is updated.
        Dim success As Boolean
        ' Only NextRunDate changes; every other column of the job is left as it is.
        Dim cmdText As String = "UPDATE ScheduleJobs " & _
                                    "SET NextRunDate = @NextRunDate " & _
                                    "WHERE JobID = @JobID"
        Using cnn As New OleDbConnection(ConnectionString)
            'Create command object
            Dim cmd As New OleDbCommand(cmdText, cnn)

            'Set the Command Type
            cmd.CommandType = CommandType.Text

            ' For a Date, Nothing is the default DateTime, the same marker the insert and update
            ' use. Passing Nothing therefore clears NextRunDate to NULL.
            If nextRunDate <> Nothing Then
                cmd.Parameters.Add("@NextRunDate", OleDbType.Date).Value = nextRunDate
            Else
                cmd.Parameters.Add("@NextRunDate", OleDbType.Date).Value = DBNull.Value
            End If
            ' This is added after @NextRunDate so the positional binding matches the
            ' SET-then-WHERE order of the placeholders.
            cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

            'Open the connection and execute the update
            cnn.Open()
            ' True only when a single row with this JobID was updated.
            success = (Me.ExecuteNonQuery(cmd) = 1)
        End Using
        Return success
    End Function

    ''' <summary>
    ''' Updates the last execution date for an existing record in the ScheduleJobs table. This is executed when a scheduled job is run.
    ''' </summary>
    ''' <param name="actualRunDate">The last run date for the job.</param>
    ''' <returns>A boolean to indicate success or failure.</returns>
    Public Overrides Function UpdateLastExecutionDate(ByVal actualRunDate As Date, ByVal jobID As Integer) As Boolean
        ' Stays False unless exactly one row is updated.
        Dim success As Boolean
        ' The placeholder is @RunDate and not named after the column. OleDb does not use the name,
        ' only the order in which parameters are added.
        Dim cmdText As String = "UPDATE ScheduleJobs " & _
                                    "SET LastExecutionDate = @RunDate " & _
                                    "WHERE JobID = @JobID"
        Using cnn As New OleDbConnection(ConnectionString)
            'Create command object
            Dim cmd As New OleDbCommand(cmdText, cnn)

            'Set the Command Type
            cmd.CommandType = CommandType.Text

            ' Unlike UpdateNextRunDate, there is no default-date test here. The value is stored as
            ' given, so this method never sets LastExecutionDate to NULL.
            cmd.Parameters.Add("@RunDate", OleDbType.Date).Value = actualRunDate
            ' This comes second, matching the WHERE placeholder that follows the SET placeholder.
            cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

            'Open the connection and execute the update
            cnn.Open()
            ' True only when a single row with this JobID was updated.
            success = (Me.ExecuteNonQuery(cmd) = 1)
        End Using
        Return success
    End Function

#End Region
#Region "Implementation of ScheduleLayout Table"


    ''' <summary>
    ''' Returns one user's layouts sorted by LayoutName. The SELECT * hands every ScheduleLayout
    ''' column to the list builder, so this query does not fix which columns it receives.
    ''' </summary>
    Public Overrides Function GetScheduleLayoutByUserID(ByVal userID As Integer) As System.Collections.Generic.List(Of ScheduleLayoutDetails)
        Dim result As System.Collections.Generic.List(Of ScheduleLayoutDetails)
        ' The UserID filter is a bound parameter and is not concatenated into the SQL text.
        Dim cmdText As String = "SELECT * FROM ScheduleLayout WHERE UserID = @UserID " & _
                                    "ORDER BY LayoutName "
        Using cnn As New OleDbConnection(ConnectionString)
            ' Create command object
            Dim cmd As New OleDbCommand(cmdText, cnn)

            ' Set the Command Type
            cmd.CommandType = CommandType.Text
            ' Parameters
            cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
            ' Open the connection and execute the query
            cnn.Open()
            ' The reader is turned into the list while still inside the Using block, because
            ' reading needs the open connection. Returning the reader itself would leave it tied
            ' to a connection that is closed as soon as the block ends.
            result = Me.GetScheduleLayoutCollectionFromReader(Me.ExecuteReader(cmd))
        End Using
        ' Returns the list built while the connection was open.
        Return result
    End Function


#End Region

End Class
End Namespace
