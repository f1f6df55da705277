' Implements the SQL Server side of the RSProvider data methods for dynamic parameters, export
' folders, folder security, links, logged-in users, monthly schedules, operators, report constants
' and report-connection listings. Each method opens its own SqlConnection inside a Using block, so
' nothing is shared between calls except the ConnectionString property. All but one method use
' that property; GetDynamicParameterValues uses a caller-supplied string instead. Values are bound
' as typed SqlCommand parameters, and the command goes to the shared ExecuteNonQuery or
' ExecuteReader helpers, with readers handed to the matching Get...FromReader or
' Get...CollectionFromReader mapper. Most inserts read their new key with SELECT @@IDENTITY on the
' same still-open connection, so that query must follow the insert before the Using block ends.
' Every update and delete reports success only when ExecuteNonQuery returns exactly 1.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic

Namespace SqlClient

    Partial Public Class SQLProvider
        Inherits RSProvider


#Region "DynamicParameters"

        Public Overrides Function InsertDynamicParameter(ByVal dynamicParameter As DynamicParameterDetails) As Integer

            ' The ParameterID key is not in the column list. The caller gets it back from the
            ' @@IDENTITY query below, and UpdateDynamicParameter later needs it as
            ' dynamicParameter.ID.
            Dim strSQL As String = "INSERT INTO DynamicParameters(ReportID, ConnectionID, ParameterName, LookupSQL) VALUES (@ReportID, @ConnectionID, @ParameterName, @LookupSQL)"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@ReportID", SqlDbType.Int).Value = dynamicParameter.ReportID
                sqlCmd.Parameters.Add("@ConnectionID", SqlDbType.Int).Value = dynamicParameter.ConnectionID
                ' VarChar parameters added without a size take their length from the value
                ' assigned, so ParameterName and LookupSQL are sent at whatever length the caller
                ' supplies.
                sqlCmd.Parameters.Add("@ParameterName", SqlDbType.VarChar).Value = dynamicParameter.ParameterName
                sqlCmd.Parameters.Add("@LookupSQL", SqlDbType.VarChar).Value = dynamicParameter.LookupSQL

                conn.Open()
                ExecuteNonQuery(sqlCmd)

                ' The server returns @@IDENTITY as a numeric value, which arrives as Decimal; CInt
                ' converts it to the Integer key, for example 42D to 42.
                Return CInt(New SqlCommand("SELECT @@IDENTITY", conn).ExecuteScalar())
            End Using
        End Function

        ''' <summary>
        ''' Rewrites all four data columns of the row whose ParameterID equals dynamicParameter.ID,
        ''' so every field on the object must hold its current value, not just the changed ones. An
        ''' ID with no matching row makes ExecuteNonQuery return something other than 1, giving
        ''' False rather than an exception.
        ''' </summary>
        Public Overrides Function UpdateDynamicParameter(ByVal dynamicParameter As DynamicParameterDetails) As Boolean

            Dim strSQL As String = "UPDATE DynamicParameters SET ReportID = @ReportID, ConnectionID = @ConnectionID, ParameterName = @ParameterName, LookupSQL = @LookupSQL WHERE ParameterID = @ParameterID"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@ReportID", SqlDbType.Int).Value = dynamicParameter.ReportID
                sqlCmd.Parameters.Add("@ConnectionID", SqlDbType.Int).Value = dynamicParameter.ConnectionID
                sqlCmd.Parameters.Add("@ParameterName", SqlDbType.VarChar).Value = dynamicParameter.ParameterName
                sqlCmd.Parameters.Add("@LookupSQL", SqlDbType.VarChar).Value = dynamicParameter.LookupSQL
                ' @ParameterID is added last even though the WHERE clause uses it. SqlClient
                ' matches parameters by name, so the order of the Add calls does not matter.
                sqlCmd.Parameters.Add("@ParameterID", SqlDbType.Int).Value = dynamicParameter.ID

                conn.Open()

                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Deletes by ParameterID; an ID that matches no row gives False.
        ''' </summary>
        Public Overrides Function DeleteDynamicParameterByID(ByVal parameterID As Integer) As Boolean
            Dim strSQL As String = "DELETE FROM DynamicParameters WHERE ParameterID = @ParameterID"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@ParameterID", SqlDbType.Int).Value = parameterID

                conn.Open()

                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Runs the text in SQL against the database named by the connectionString argument, not
        ''' the provider's own store. Visual Basic names are case-insensitive, so this parameter
        ''' hides the ConnectionString property inside the method. Renaming the parameter would
        ''' silently point the query at the provider's database. The text runs exactly as passed,
        ''' with no parameters bound.
        ''' </summary>
        Public Overrides Function GetDynamicParameterValues(ByVal connectionString As String, ByVal SQL As String) As List(Of DynamicParameterValuesDetails)
            Using connection As SqlConnection = New SqlConnection(connectionString)
                Dim command As SqlCommand = New SqlCommand(SQL, connection)
                command.CommandType = CommandType.Text
                connection.Open()
                ' The reader goes straight to GetDynamicParameterValuesCollectionFromReader while
                ' the connection is still open. The mapping must finish inside the Using block,
                ' before the connection is disposed.
                Return GetDynamicParameterValuesCollectionFromReader(ExecuteReader(command))
            End Using
        End Function

#End Region

#Region "ExportFolder"

        ''' <summary>
        ''' Removes the ExportFolder row with the given ID; True only when exactly one row is
        ''' deleted.
        ''' </summary>
        Public Overrides Function DeleteExportFolderByID(ByVal ID As Integer) As Boolean

            Dim strSQL As String = "DELETE FROM ExportFolder WHERE ID = @ID"

            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@ID", SqlDbType.Int).Value = ID

                conn.Open()

                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Returns the ExportFolder row with the given ID, mapped by GetExportFolderFromReader, or
        ''' Nothing when no row matches, so callers must test for Nothing before using the result.
        ''' </summary>
        Public Overrides Function GetExportFolderByID(ByVal ID As Integer) As ExportFolderDetails

            Dim strSQL As String = "SELECT * FROM ExportFolder WHERE ID = @ID"

            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@ID", SqlDbType.Int).Value = ID

                conn.Open()

                ' CommandBehavior.SingleRow tells the provider only the first result row is
                ' wanted, matching the single Read below.
                Dim reader As IDataReader = ExecuteReader(sqlCmd, CommandBehavior.SingleRow)
                If reader.Read() Then
                    Return GetExportFolderFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Returns every ExportFolder row. There is no ORDER BY, so the list order is whatever the
        ''' server yields.
        ''' </summary>
        Public Overrides Function GetExportFolders() As List(Of ExportFolderDetails)

            Dim strSQL As String = "SELECT * FROM ExportFolder"

            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                conn.Open()
                Return GetExportFolderCollectionFromReader(ExecuteReader(sqlCmd))
            End Using
        End Function

        Public Overrides Function InsertExportFolder(ByVal record As ExportFolderDetails) As Integer

            Dim strSQL As String = "INSERT INTO ExportFolder(FolderPath, AddedBy, AddedDate, ModifiedBy, ModifiedDate) VALUES (@FolderPath, @AddedBy, @AddedDate, @ModifiedBy, @ModifiedDate)"

            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@FolderPath", SqlDbType.VarChar, 255).Value = record.FolderPath
                sqlCmd.Parameters.Add("@AddedBy", SqlDbType.VarChar, 255).Value = record.AddedBy
                sqlCmd.Parameters.Add("@AddedDate", SqlDbType.DateTime).Value = record.AddedDate
                sqlCmd.Parameters.Add("@ModifiedBy", SqlDbType.VarChar, 255).Value = record.ModifiedBy
                sqlCmd.Parameters.Add("@ModifiedDate", SqlDbType.DateTime).Value = record.ModifiedDate

                conn.Open()
                ExecuteNonQuery(sqlCmd)
                Return CInt(New SqlCommand("SELECT @@IDENTITY", conn).ExecuteScalar())
            End Using
        End Function

        ''' <summary>
        ''' Changes only FolderPath and the Modified audit pair. AddedBy and AddedDate are left out
        ''' of the SET list, so the creation details survive every update. Returns True when exactly
        ''' one row with record.ID was updated.
        ''' </summary>
        Public Overrides Function UpdateExportFolder(ByVal record As ExportFolderDetails) As Boolean

            Dim strSQL As String = "UPDATE ExportFolder SET FolderPath = @FolderPath, ModifiedBy = @ModifiedBy, ModifiedDate = @ModifiedDate WHERE ID = @ID"

            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@FolderPath", SqlDbType.VarChar, 255).Value = record.FolderPath
                sqlCmd.Parameters.Add("@ModifiedBy", SqlDbType.VarChar, 255).Value = record.ModifiedBy
                sqlCmd.Parameters.Add("@ModifiedDate", SqlDbType.DateTime).Value = record.ModifiedDate
                sqlCmd.Parameters.Add("@ID", SqlDbType.Int).Value = record.ID

                conn.Open()

                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function


#End Region


#Region "FolderSecurity"

        ''' <summary>
        ''' Returns a DataSet with one row per FolderSecurity grant held by any of the user's roles,
        ''' each row carrying RoleID, FolderID and the folder's ParentID. The inner joins drop
        ''' grants whose folder has no Folders row. Example: user 7 in roles 2 and 3, both granted
        ''' folder 10 whose parent is 4, yields two rows, (2, 10, 4) and (3, 10, 4).
        ''' </summary>
        Public Overrides Function GetFolderSecurityDS(ByVal userID As Integer) As DataSet

            Dim strSQL As String = "SELECT FolderSecurity.RoleID, FolderSecurity.FolderID, Folders.ParentID " & _
                                   "FROM Folders INNER JOIN (FolderSecurity INNER JOIN UserRoles ON FolderSecurity.RoleID = UserRoles.RoleID) ON " & _
                                   "Folders.FolderID = FolderSecurity.FolderID WHERE UserRoles.UserID = @UserID"
            Dim ds As New DataSet
            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

                conn.Open()
                ' SqlDataAdapter.Fill leaves an already-open connection open, so the Using block
                ' is what closes it. Fill adds the result as a new table in ds.
                Dim da As New SqlDataAdapter(sqlCmd)

                da.Fill(ds)
                Return ds
            End Using
        End Function

        ''' <summary>
        ''' Looks up the grant for one role/folder pair and maps it with
        ''' GetFolderSecurityFromReader; returns Nothing when the pair has no row.
        ''' </summary>
        Public Overrides Function GetFolderSecurityByRoleIDAndFolderID(ByVal roleID As Integer, ByVal folderID As Integer) As FolderSecurityDetails

            Dim strSQL As String = "SELECT * FROM FolderSecurity WHERE RoleID = @RoleID AND FolderID = @FolderID"

            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID
                sqlCmd.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID

                conn.Open()

                Dim reader As IDataReader = ExecuteReader(sqlCmd, CommandBehavior.SingleRow)
                If reader.Read Then
                    Return GetFolderSecurityFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Runs the same query as GetFolderSecurityByRoleIDAndFolderID but only tests whether Read
        ''' finds a row. It returns True when at least one grant exists for the pair, without
        ''' building a details object.
        ''' </summary>
        Public Overrides Function FolderSecurityExists(ByVal roleID As Integer, ByVal folderID As Integer) As Boolean

            Dim strSQL As String = "SELECT * FROM FolderSecurity WHERE RoleID = @RoleID AND FolderID = @FolderID"
            Dim bExists As Boolean = False

            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID
                sqlCmd.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID

                conn.Open()
                Dim reader As IDataReader = ExecuteReader(sqlCmd, CommandBehavior.SingleRow)

                If reader.Read() Then
                    bExists = True
                End If

                Return bExists
            End Using
        End Function

        ''' <summary>
        ''' Removes every grant for the role, but returns True only when exactly one row went. A
        ''' role with three grants has all three deleted yet returns False, and a role with no
        ''' grants also returns False.
        ''' </summary>
        Public Overrides Function DeleteFolderSecurityByRoleID(ByVal roleID As Integer) As Boolean
            Dim strSQL As String = "DELETE FROM FolderSecurity WHERE RoleID = @RoleID"
            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID
                conn.Open()
                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Removes every grant on the folder, with the same result rule: True only when the count
        ''' deleted is exactly 1.
        ''' </summary>
        Public Overrides Function DeleteFolderSecurityByFolderID(ByVal folderID As Integer) As Boolean
            Dim strSQL As String = "DELETE FROM FolderSecurity WHERE FolderID = @FolderID"
            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID
                conn.Open()
                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Removes the grant for one role/folder pair; True when exactly one row matched.
        ''' </summary>
        Public Overrides Function DeleteFolderSecurity(ByVal roleID As Integer, ByVal folderID As Integer) As Boolean
            Dim strSQL As String = "DELETE FROM FolderSecurity WHERE RoleID = @RoleID AND FolderID = @FolderID"
            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID
                sqlCmd.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID
                conn.Open()
                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

        Public Overrides Function InsertFolderSecurity(ByVal roleID As Integer, ByVal folderID As Integer) As Integer
            Dim strSQL As String = "INSERT INTO FolderSecurity(RoleID, FolderID) VALUES (@RoleID, @FolderID) "

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID
                sqlCmd.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID

                conn.Open()
                ExecuteNonQuery(sqlCmd)
                Return CInt(New SqlCommand("SELECT @@IDENTITY", conn).ExecuteScalar())
            End Using
        End Function

#End Region

#Region "Links"

        ''' <summary>
        ''' Deletes one link by LinkID; True only when exactly one row is removed.
        ''' </summary>
        Public Overrides Function DeleteLink(ByVal linkID As Integer) As Boolean
            Dim strSQL As String = "DELETE FROM Links WHERE LinkID = @LinkID"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@LinkID", SqlDbType.Int).Value = linkID

                conn.Open()

                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Returns all Links rows in server order, mapped by GetLinkCollectionFromReader.
        ''' </summary>
        Public Overrides Function GetLinks() As List(Of LinkDetails)
            Dim strSQL As String = "SELECT * FROM Links"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                conn.Open()
                Return GetLinkCollectionFromReader(ExecuteReader(sqlCmd))
            End Using
        End Function

        Public Overrides Function InsertLink(ByVal hyperLink As String, ByVal linkDescription As String) As Integer
            Dim strSQL As String = "INSERT INTO Links(HyperLink, LinkDescription) " & _
                                   " VALUES (@HyperLink, @LinkDescription) "

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@HyperLink", SqlDbType.VarChar, 255).Value = hyperLink
                sqlCmd.Parameters.Add("@LinkDescription", SqlDbType.VarChar, 255).Value = linkDescription

                conn.Open()
                ExecuteNonQuery(sqlCmd)

                Return CInt(New SqlCommand("SELECT @@IDENTITY", conn).ExecuteScalar())
            End Using
        End Function

        ''' <summary>
        ''' Replaces both text fields of the link with the given LinkID. Returns True when exactly
        ''' one row changes, and False for an unknown ID.
        ''' </summary>
        Public Overrides Function UpdateLink(ByVal linkID As Integer, ByVal hyperLink As String, ByVal linkDescription As String) As Boolean

            Dim strSQL As String = "UPDATE Links SET HyperLink = @HyperLink, LinkDescription = @LinkDescription" & _
                                   " WHERE LinkID = @LinkID"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@HyperLink", SqlDbType.VarChar, 255).Value = hyperLink
                sqlCmd.Parameters.Add("@LinkDescription", SqlDbType.VarChar, 255).Value = linkDescription
                sqlCmd.Parameters.Add("@LinkID", SqlDbType.Int).Value = linkID

                conn.Open()

                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

#End Region

#Region "LoggedInUsers"

        ''' <summary>
        ''' Removes the LoggedInUsers row for one session. Returns True only when exactly one row is
        ''' deleted, so a session that was never inserted gives False.
        ''' </summary>
        Public Overrides Function DeleteLoggedInUserBySessionID(ByVal sessionID As String) As Boolean
            Dim strSQL As String = "DELETE FROM LoggedInUsers WHERE SessionID = @SessionID"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@SessionID", SqlDbType.VarChar).Value = sessionID

                conn.Open()

                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

        ''' <summary>
        ''' The userName argument is matched against the UserID column, which InsertLoggedInUser
        ''' fills from its userID argument, so the value passed here must be that same string. A
        ''' user with several sessions has all of them removed, yet the result is True only when
        ''' exactly one row went.
        ''' </summary>
        Public Overrides Function DeleteLoggedInUserByUserName(ByVal userName As String) As Boolean
            Dim strSQL As String = "DELETE FROM LoggedInUsers WHERE UserID = @UserID"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@UserID", SqlDbType.VarChar).Value = userName

                conn.Open()

                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Purges sessions that started strictly before loginDate; a row whose StartDate equals
        ''' loginDate is kept. Example: with a loginDate of 08:00, rows at 07:59 and 08:00 leave
        ''' only the 08:00 row. Removing two or more rows yields False, because only a count of
        ''' exactly 1 gives True.
        ''' </summary>
        Public Overrides Function DeleteLoggedInUsersByDate(ByVal loginDate As Date) As Boolean
            Dim strSQL As String = "DELETE FROM LoggedInUsers WHERE StartDate < @StartDate"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@StartDate", SqlDbType.DateTime).Value = loginDate

                conn.Open()

                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

        ''' <summary>
        ''' Returns all sessions with the oldest StartDate first; rows with the same StartDate are
        ''' ordered by UserID.
        ''' </summary>
        Public Overrides Function GetLoggedInUsers() As List(Of LoggedInUsersDetails)
            Dim strSQL As String = "SELECT * FROM LoggedInUsers ORDER BY StartDate, UserID"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                conn.Open()
                Return GetLoggedInUsersCollectionFromReader(ExecuteReader(sqlCmd))
            End Using
        End Function

        ''' <summary>
        ''' Records a session start under sessionID. Once the insert has run, it returns 0 instead
        ''' of an identity value, so no key comes back to the caller.
        ''' </summary>
        Public Overrides Function InsertLoggedInUser(ByVal sessionID As String, ByVal userID As String, ByVal startDate As Date) As Integer
            Dim strSQL As String = "INSERT INTO LoggedInUsers (SessionID, UserID, StartDate) " & _
                                  "VALUES (@SessionID, @UserID, @StartDate)"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@SessionID", SqlDbType.VarChar).Value = sessionID
                sqlCmd.Parameters.Add("@UserID", SqlDbType.VarChar).Value = userID
                sqlCmd.Parameters.Add("@StartDate", SqlDbType.DateTime).Value = startDate

                conn.Open()
                ExecuteNonQuery(sqlCmd)

                Return 0
            End Using
        End Function

        ''' <summary>
        ''' Returns True when at least one LoggedInUsers row has this SessionID. Only the presence
        ''' of a row is tested, not its StartDate, so a session counts as logged in until one of the
        ''' delete methods removes it.
        ''' </summary>
        Public Overrides Function IsLoggedIn(ByVal sessionID As String) As Boolean
            Dim strSQL As String = "SELECT * FROM LoggedInUsers WHERE SessionID = @SessionID"
            Dim bExists As Boolean = False

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@SessionID", SqlDbType.VarChar).Value = sessionID

                conn.Open()
                Dim reader As IDataReader = ExecuteReader(sqlCmd, CommandBehavior.SingleRow)

                If reader.Read() Then
                    bExists = True
                End If

                Return bExists
            End Using
        End Function

#End Region

#Region "MonthlySchedule"

        ''' <summary>
        ''' MonthlySchedule rows are found by JobID. Returns the row mapped by
        ''' GetMonthlyScheduleFromReader, or Nothing when the job has no schedule.
        ''' </summary>
        Public Overrides Function GetMonthlyScheduleByID(ByVal jobID As Integer) As MonthlyScheduleDetails
            Dim strSQL As String = "SELECT * FROM MonthlySchedule WHERE JobID = @JobID"

            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.Parameters.Add("@JobID", SqlDbType.Int).Value = jobID
                conn.Open()

                Dim reader As IDataReader = ExecuteReader(sqlCmd, CommandBehavior.SingleRow)
                If reader.Read Then
                    Return GetMonthlyScheduleFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' The parameter named ID is bound to JobID. Returns True only when exactly one schedule
        ''' row is deleted.
        ''' </summary>
        Public Overrides Function DeleteMonthlyScheduleByID(ByVal ID As Integer) As Boolean
            Dim strSQL As String = "DELETE FROM MonthlySchedule WHERE JobID = @JobID"

            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.Parameters.Add("@JobID", SqlDbType.Int).Value = ID
                conn.Open()
                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

        Public Overrides Function InsertMonthlySchedule(ByVal record As MonthlyScheduleDetails) As Integer
            Dim strSQL As String = "INSERT INTO MonthlySchedule(JobID, MonthlyType, MonthlyDay, VariableInterval, " & _
                                   "VariableTarget) " & _
                                    "VALUES (@JobID, @MonthlyType, @MonthlyDay, @VariableInterval, @VariableTarget)"

            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@JobID", SqlDbType.Int).Value = record.ID
                sqlCmd.Parameters.Add("@MonthlyType", SqlDbType.Int).Value = record.MonthlyType
                sqlCmd.Parameters.Add("@MonthlyDay", SqlDbType.Int).Value = record.MonthlyDay
                sqlCmd.Parameters.Add("@VariableInterval", SqlDbType.Int).Value = record.VariableInterval
                sqlCmd.Parameters.Add("@VariableTarget", SqlDbType.Int).Value = record.VariableTarget
                conn.Open()

                Return (ExecuteNonQuery(sqlCmd))
            End Using
        End Function

        ''' <summary>
        ''' Rewrites all four schedule fields for the row whose JobID is record.ID; JobID itself
        ''' cannot be changed through this method. Returns True when exactly one row matches.
        ''' </summary>
        Public Overrides Function UpdateMonthlySchedule(ByVal record As MonthlyScheduleDetails) As Boolean

            Dim strSQL As String = "UPDATE MonthlySchedule SET MonthlyType = @MonthlyType, MonthlyDay = @MonthlyDay, " & _
                                       "VariableInterval = @VariableInterval, VariableTarget = @VariableTarget " & _
                                       "WHERE JobID = @JobID"

            Using conn As SqlConnection = New SqlConnection(ConnectionString)
                Dim sqlCmd As SqlCommand = New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@MonthlyType", SqlDbType.Int).Value = record.MonthlyType
                sqlCmd.Parameters.Add("@MonthlyDay", SqlDbType.Int).Value = record.MonthlyDay
                sqlCmd.Parameters.Add("@VariableInterval", SqlDbType.Int).Value = record.VariableInterval
                sqlCmd.Parameters.Add("@VariableTarget", SqlDbType.Int).Value = record.VariableTarget
                sqlCmd.Parameters.Add("@JobID", SqlDbType.Int).Value = record.ID

                conn.Open()

                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

#End Region

#Region "Operators"

        ''' <summary>
        ''' Returns all Operators rows ordered by SortOrder, so list position follows that column
        ''' rather than insertion order.
        ''' </summary>
        Public Overrides Function GetAlertOperators() As List(Of OperatorDetails)

            Dim strSQL As String = "SELECT * FROM Operators ORDER BY SortOrder"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                conn.Open()
                Return GetOperatorCollectionFromReader(ExecuteReader(sqlCmd))
            End Using
        End Function

#End Region

#Region "ReportConstants"

        ''' <summary>
        ''' Reads the settings row. SingleRow and a single Read mean only the first row is mapped,
        ''' even if the table held more. Returns Nothing when the table is empty.
        ''' </summary>
        Public Overrides Function GetReportConstant() As ReportConstantDetails

            Dim strSQL As String = "SELECT * FROM ReportConstants"

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                conn.Open()

                Dim reader As IDataReader = ExecuteReader(sqlCmd, CommandBehavior.SingleRow)
                If reader.Read Then
                    Return GetReportConstantFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Returns "" both when the table is empty and when ProductName is NULL. Callers cannot
        ''' tell either case from a stored empty name.
        ''' </summary>
        Public Overrides Function GetReportConstantProductName() As String
            Dim productName As String
            Dim strSQL As String = "SELECT ProductName FROM ReportConstants"
            productName = ""

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                conn.Open()
                Dim reader As IDataReader = ExecuteReader(sqlCmd, CommandBehavior.SingleRow)

                If reader.Read Then
                    If (IsDBNull(reader("ProductName"))) Then
                        productName = ""
                    Else
                        productName = reader("ProductName").ToString
                    End If
                End If
                Return productName
            End Using
        End Function

        ''' <summary>
        ''' The UPDATE has no WHERE clause, so every ReportConstants row receives these values. The
        ''' result is True only when the table holds exactly one row.
        ''' </summary>
        Public Overrides Function UpdateReportConstant(ByVal reportConstant As ReportConstantDetails) As Boolean

            ' Do not allow updates to the productname because the product name is unique in each version.
            Dim strSQL As String = "UPDATE ReportConstants SET " & _
                                   "UseRowSecurity = @UseRowSecurity, CompanyName = @CompanyName, HelpLine = @HelpLine, " & _
                                   "ProductKey = @ProductKey, UseReportSecurity = @UseReportSecurity, " & _
                                   "FooterText = @FooterText, DefaultStyleSheet = @DefaultStyleSheet "

            Using conn As New SqlConnection(ConnectionString)
                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text

                sqlCmd.Parameters.Add("@UseRowSecurity", SqlDbType.Bit).Value = reportConstant.UseRowSecurity
                sqlCmd.Parameters.Add("@CompanyName", SqlDbType.VarChar, 50).Value = reportConstant.CompanyName
                sqlCmd.Parameters.Add("@HelpLine", SqlDbType.VarChar, 80).Value = reportConstant.HelpLine
                sqlCmd.Parameters.Add("@ProductKey", SqlDbType.VarChar, 50).Value = reportConstant.ProductKey
                sqlCmd.Parameters.Add("@UseReportSecurity", SqlDbType.Bit).Value = reportConstant.UseReportSecurity
                sqlCmd.Parameters.Add("@FooterText", SqlDbType.VarChar, 255).Value = reportConstant.FooterText
                sqlCmd.Parameters.Add("@DefaultStyleSheet", SqlDbType.VarChar, 255).Value = reportConstant.DefaultStyleSheet

                conn.Open()
                Return (ExecuteNonQuery(sqlCmd) = 1)
            End Using
        End Function

#End Region

#Region "ReportDatabaseConnection"
        ''' <summary>
        ''' Lists the ReportDatabaseConnection rows that use one connection, each with its report's
        ''' Title added by the join. The result is a list because one connection can serve several
        ''' reports. The inner join leaves out rows whose ReportID has no Reports row.
        ''' </summary>
        Public Overrides Function GetReportDatabaseConnectionByConnectionID(ByVal connectionID As Integer) As List(Of ReportDatabaseConnectionDetails)

            Dim strSQL As String = "SELECT ReportDatabaseConnection.*, Reports.Title " & _
                                   "FROM ReportDatabaseConnection INNER JOIN Reports " & _
                                   "ON ReportDatabaseConnection.ReportID = Reports.ReportID " & _
                                   "WHERE ReportDatabaseConnection.ConnectionID = @ConnectionID"

            Using conn As New SqlConnection(ConnectionString)

                Dim sqlCmd As New SqlCommand(strSQL, conn)
                sqlCmd.CommandType = CommandType.Text
                sqlCmd.Parameters.Add("@ConnectionID", SqlDbType.Int).Value = connectionID

                conn.Open()

                Return GetReportDatabaseConnectionCollectionFromReader(ExecuteReader(sqlCmd))

            End Using

        End Function
#End Region

    End Class

End Namespace
