' Stores dynamic report parameters, export folders, folder-to-role grants, links, logged-in
' sessions, monthly schedules, alert operators and report constants in an Access database through
' OLE DB. Each method opens its own OleDbConnection from the inherited ConnectionString inside a
' Using block. It builds a parameterised text command and passes it to the inherited ExecuteReader
' or ExecuteNonQuery helpers. Readers are mapped to detail objects by the matching
' Get...FromReader helpers before the Using block closes the connection. Most inserts follow up
' with SELECT @@IDENTITY on the same open connection to return the new key, and updates and
' deletes report success as exactly one affected row. The OLE DB provider binds parameters by
' position rather than by name, so each Parameters.Add sequence follows the order in which the
' placeholders appear in the SQL.
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb

Namespace AccessClient
    Partial Public Class AccessProvider
        Inherits RSProvider

#Region "Repository.DynamicParameters"
        ''' <summary>
        ''' Returns the parameter row whose ParameterID matches, or Nothing when there is no such
        ''' row; SingleRow asks for at most one row because the lookup is by key.
        ''' </summary>
        Public Overrides Function GetDynameParameterByID(ByVal parameterID As Integer) As DynamicParameterDetails
            Dim SQL As String = "SELECT * FROM DynamicParameters WHERE ParameterID = @ParameterID"

            Using cn As New OleDbConnection(ConnectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(sql, CN)
                Cmd.CommandType = CommandType.Text
                Cmd.Parameters.Add("@ParameterID", OleDbType.Integer).Value = parameterID

                cn.Open()

                Dim reader As IDataReader = ExecuteReader(Cmd, CommandBehavior.SingleRow)
                ' The row is read and mapped while the connection is still open; returning from
                ' inside the Using block disposes the connection only after
                ' GetDynamicParameterFromReader has built the object.
                If reader.Read() Then
                    Return GetDynamicParameterFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Lists the dynamic parameters attached to one report; the collection helper consumes the
        ''' reader before the Using block closes the connection.
        ''' </summary>
        Public Overrides Function GetDynamicParametersByReportID(ByVal reportID As Integer) As List(Of DynamicParameterDetails)
            Dim SQL As String = "SELECT * FROM DynamicParameters WHERE ReportID = @ReportID"
            Using cn As New OleDbConnection(ConnectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(sql, CN)
                Cmd.CommandType = CommandType.Text
                Cmd.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID

                cn.Open()
                Return GetDynamicParameterCollectionFromReader(ExecuteReader(Cmd))
            End Using
        End Function

        ''' <summary>
        ''' Inserts a parameter row and returns the autonumber key the database assigned to it.
        ''' </summary>
        Public Overrides Function InsertDynamicParameter(ByVal dynamicParameter As DynamicParameterDetails) As Integer
            Dim Sql As String = "INSERT INTO DynamicParameters(ReportID, ConnectionID, ParameterName, LookupSQL) VALUES (@ReportID, @ConnectionID, @ParameterName, @LookupSQL)"

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(sql, CN)
                Cmd.CommandType = CommandType.Text
                ' The parameters must follow the column order in VALUES because OLE DB matches
                ' placeholders by position; swapping the first two Add calls would write the
                ' ReportID value into ConnectionID.
                Cmd.Parameters.Add("@ReportID", OleDbType.Integer).Value = dynamicParameter.ReportID
                Cmd.Parameters.Add("@ConnectionID", OleDbType.Integer).Value = dynamicParameter.ConnectionID
                Cmd.Parameters.Add("@ParameterName", OleDbType.VarChar).Value = dynamicParameter.ParameterName
                Cmd.Parameters.Add("@LookupSQL", OleDbType.VarChar).Value = dynamicParameter.LookupSQL

                CN.Open()
                ExecuteNonQuery(Cmd)
                ' @@IDENTITY reports the last identity created on this connection, so it has to
                ' run on CN after the insert and before the connection closes; a separate
                ' connection would not see this row's key.
                Dim paramIdCmd As New OleDbCommand("SELECT @@IDENTITY", CN)
                Dim paramID As Integer = CInt(paramIdCmd.ExecuteScalar())

                Return paramID
            End Using
        End Function

        ''' <summary>
        ''' Overwrites the four editable columns of the row identified by dynamicParameter.ID and
        ''' returns True only when ExecuteNonQuery reports exactly one row, so an unknown ID yields
        ''' False.
        ''' </summary>
        Public Overrides Function UpdateDynamicParameter(ByVal dynamicParameter As DynamicParameterDetails) As Boolean
            Dim SQL As String = "UPDATE DynamicParameters SET ReportID = @ReportID, ConnectionID = @ConnectionID, ParameterName = @ParameterName, LookupSQL = @LookupSQL WHERE ParameterID = @ParameterID"
            Using cn As New OleDbConnection(ConnectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = CommandType.Text
                Cmd.Parameters.Add("@ReportID", OleDbType.Integer).Value = dynamicParameter.ReportID
                Cmd.Parameters.Add("@ConnectionID", OleDbType.Integer).Value = dynamicParameter.ConnectionID
                Cmd.Parameters.Add("@ParameterName", OleDbType.VarChar).Value = dynamicParameter.ParameterName
                Cmd.Parameters.Add("@LookupSQL", OleDbType.VarChar).Value = dynamicParameter.LookupSQL
                ' Added last because @ParameterID is the final placeholder in the statement (the
                ' WHERE clause), which keeps positional binding aligned.
                Cmd.Parameters.Add("@ParameterID", OleDbType.Integer).Value = dynamicParameter.ID

                cn.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function

        Public Overrides Function DeleteDynamicParameterByID(ByVal parameterID As Integer) As Boolean
            Dim SQL As String = "DELETE FROM DynamicParameters WHERE ParameterID = @ParameterID"
            Using CN As New OleDbConnection(ConnectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(sql, CN)
                Cmd.CommandType = CommandType.Text
                Cmd.Parameters.Add("@ParameterID", OleDbType.Integer).Value = parameterID

                cn.Open()

                ' True only for exactly one deleted row; an unknown ID affects zero rows and gives
                ' False.
                Return ExecuteNonQuery(cmd) = 1
            End Using
        End Function
#End Region

#Region "Repository.DynamicParameterValues"
        ''' <summary>
        ''' Runs caller-supplied SQL against a caller-supplied database rather than the provider's
        ''' own store. Visual Basic names are case-insensitive, so the connectionString parameter
        ''' hides the inherited ConnectionString property and the connection below uses the
        ''' argument.
        ''' </summary>
        Public Overrides Function GetDynamicParameterValues(ByVal connectionString As String, ByVal SQL As String) As List(Of DynamicParameterValuesDetails)
            Using cn As New OleDbConnection(connectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                ' No parameters are added, so the SQL text runs exactly as passed in, and each
                ' result row becomes one entry through the values collection helper.
                Cmd.CommandType = CommandType.Text

                cn.Open()
                Return GetDynamicParameterValuesCollectionFromReader(ExecuteReader(Cmd))
            End Using
        End Function
#End Region

#Region "Repository.ExportFolder"
        ''' <summary>
        ''' Removes one export folder by ID; the result is True only when exactly one row is
        ''' deleted.
        ''' </summary>
        Public Overrides Function DeleteExportFolderByID(ByVal ID As Integer) As Boolean
            Dim Sql As String = "DELETE FROM ExportFolder WHERE ID = @ID"
            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(sql, CN)
                Cmd.CommandType = CommandType.Text
                Cmd.Parameters.Add("@ID", OleDbType.Integer).Value = ID

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function

        ''' <summary>
        ''' Returns the folder with this ID, or Nothing when none exists.
        ''' </summary>
        Public Overrides Function GetExportFolderByID(ByVal ID As Integer) As ExportFolderDetails
            Dim Sql As String = "SELECT * FROM ExportFolder WHERE ID = @ID"

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(sql, CN)
                Cmd.CommandType = CommandType.Text
                Cmd.Parameters.Add("@ID", OleDbType.Integer).Value = ID

                CN.Open()
                Dim Reader As IDataReader = ExecuteReader(Cmd, CommandBehavior.SingleRow)
                If Reader.Read Then
                    Return GetExportFolderFromReader(Reader)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Returns the export folders with no ORDER BY, so row order is whatever the database
        ''' yields.
        ''' </summary>
        Public Overrides Function GetExportFolders() As List(Of ExportFolderDetails)
            Dim Sql As String = "SELECT * FROM ExportFolder"

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(sql, CN)
                Cmd.CommandType = CommandType.Text

                CN.Open()
                Return GetExportFolderCollectionFromReader(ExecuteReader(Cmd))
            End Using
        End Function

        ''' <summary>
        ''' Stores the path and all four audit fields, then returns the new autonumber ID.
        ''' </summary>
        Public Overrides Function InsertExportFolder([record] As ExportFolderDetails) As Integer
            Dim Sql As String = "INSERT INTO ExportFolder(FolderPath, AddedBy, AddedDate, ModifiedBy, ModifiedDate) VALUES (@FolderPath, @AddedBy, @AddedDate, @ModifiedBy, @ModifiedDate)"

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(sql, CN)
                Cmd.CommandType = CommandType.Text
                ' The five Add calls follow the VALUES order, which is what positional OLE DB
                ' binding relies on.
                Cmd.Parameters.Add("@FolderPath", OleDbType.VarChar, 255).Value = [record].FolderPath
                Cmd.Parameters.Add("@AddedBy", OleDbType.VarChar, 255).Value = [record].AddedBy
                Cmd.Parameters.Add("@AddedDate", OleDbType.Date).Value = [record].AddedDate
                Cmd.Parameters.Add("@ModifiedBy", OleDbType.VarChar, 255).Value = [record].ModifiedBy
                Cmd.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = [record].ModifiedDate

                CN.Open()
                ExecuteNonQuery(Cmd)
                ' Run on the same connection as the insert so that @@IDENTITY reflects this row;
                ' the scalar is then converted to Integer for the return value.
                Dim Cmd1 As OleDbCommand = New OleDbCommand("SELECT @@IDENTITY", CN)
                Dim RecordID As Integer
                RecordID = CType(Cmd1.ExecuteScalar(), Integer)

                Return RecordID
            End Using
        End Function

        ''' <summary>
        ''' Updates only the path and the modified audit fields; AddedBy and AddedDate keep their
        ''' stored values.
        ''' </summary>
        Public Overrides Function UpdateExportFolder([record] As ExportFolderDetails) As Boolean
            Dim Sql As String = "UPDATE ExportFolder SET FolderPath = @FolderPath, ModifiedBy = @ModifiedBy, ModifiedDate = @ModifiedDate WHERE [ID] = @ID"

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(sql, CN)
                Cmd.CommandType = CommandType.Text
                Cmd.Parameters.Add("@FolderPath", OleDbType.VarChar, 255).Value = [record].FolderPath
                Cmd.Parameters.Add("@ModifiedBy", OleDbType.VarChar, 255).Value = [record].ModifiedBy
                Cmd.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = [record].ModifiedDate
                ' @ID comes last to match its position in the WHERE clause, after the three SET
                ' placeholders.
                Cmd.Parameters.Add("@ID", OleDbType.Integer).Value = [record].ID

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function
#End Region

#Region "Repository.FolderSecurity"
        ''' <summary>
        ''' Returns a disconnected DataSet with one row per folder grant held by any role the user
        ''' belongs to, each carrying RoleID, FolderID and the folder's ParentID. A user in two
        ''' roles that both grant folder 5 gets two rows for folder 5.
        ''' </summary>
        Public Overrides Function GetFolderSecurityDS(ByVal userID As Integer) As DataSet
            ' Access requires extra joins to be nested in parentheses, so FolderSecurity joined to
            ' UserRoles forms the inner pair and Folders is joined to that result.
            Dim Sql As String = "SELECT FolderSecurity.RoleID, FolderSecurity.FolderID, Folders.ParentID FROM Folders INNER JOIN (FolderSecurity INNER JOIN UserRoles ON FolderSecurity.RoleID = UserRoles.RoleID) ON Folders.FolderID = FolderSecurity.FolderID WHERE UserRoles.UserID = @UserID"

            Dim DS As New DataSet

            Using CN As New OleDbConnection(ConnectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = CommandType.Text
                Cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                CN.Open()

                ' Fill loads the result into a new table in DS; the connection is already open, so
                ' Fill leaves it open for the Using block to close, and the filled DataSet stays
                ' usable afterwards.
                Dim Da As OleDbDataAdapter = New OleDbDataAdapter(Cmd)
                Da.Fill(DS)
                Return DS

            End Using
        End Function

        ''' <summary>
        ''' Fetches the grant for one role and folder pair, or Nothing when the pair has no row.
        ''' </summary>
        Public Overrides Function GetFolderSecurityByRoleIDAndFolderID(ByVal roleID As Integer, ByVal folderID As Integer) As FolderSecurityDetails
            Dim SQL As String = "SELECT * FROM FolderSecurity WHERE RoleID = @RoleID And FolderID = @FolderID"

            Using cn As New OleDbConnection(ConnectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID
                Cmd.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID

                cn.Open()

                Dim reader As IDataReader = ExecuteReader(Cmd, CommandBehavior.SingleRow)
                If reader.Read() Then
                    Return GetFolderSecurityFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Runs the same query as GetFolderSecurityByRoleIDAndFolderID but only checks whether a
        ''' first row can be read; no mapping is done.
        ''' </summary>
        Public Overrides Function FolderSecurityExists(ByVal roleID As Integer, ByVal folderID As Integer) As Boolean
            Dim SQL As String = "SELECT * FROM FolderSecurity WHERE RoleID = @RoleID And FolderID = @FolderID"

            Dim bExists As Boolean = False
            Using cn As New OleDbConnection(ConnectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID
                Cmd.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID

                cn.Open()

                Dim reader As IDataReader = ExecuteReader(Cmd, CommandBehavior.SingleRow)
                If reader.Read() Then
                    bExists = True
                End If
                Return bExists
            End Using
        End Function

        ''' <summary>
        ''' Removes every grant for the role, but the result is True only when exactly one row is
        ''' affected: a role with three grants loses all three and still returns False, and a role
        ''' with none also returns False.
        ''' </summary>
        Public Overrides Function DeleteFolderSecurityByRoleID(ByVal roleID As Integer) As Boolean
            Dim SQL As String = "DELETE FROM FolderSecurity WHERE RoleID = @RoleID"
            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function

        ''' <summary>
        ''' Follows the same rule by folder: all grants on the folder are deleted, and True means
        ''' exactly one was removed.
        ''' </summary>
        Public Overrides Function DeleteFolderSecurityByFolderID(ByVal folderID As Integer) As Boolean
            Dim SQL As String = "DELETE FROM FolderSecurity WHERE FolderID = @FolderID"
            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function

        ''' <summary>
        ''' Deletes the grant for one role and folder pair; True when that pair existed exactly
        ''' once.
        ''' </summary>
        Public Overrides Function DeleteFolderSecurity(ByVal roleID As Integer, ByVal folderID As Integer) As Boolean
            Dim SQL As String = "DELETE FROM FolderSecurity WHERE RoleID = @RoleID And FolderID = @FolderID"
            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID
                Cmd.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function

        ''' <summary>
        ''' Adds a role-folder grant without first looking for an existing pair;
        ''' FolderSecurityExists performs that check separately.
        ''' </summary>
        Public Overrides Function InsertFolderSecurity(ByVal roleID As Integer, ByVal folderID As Integer) As Integer
            Dim SQL As String = "INSERT INTO FolderSecurity(RoleID, FolderID) VALUES (@RoleID, @FolderID) "

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(sql, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID
                Cmd.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID

                CN.Open()
                ExecuteNonQuery(Cmd)
                ' Read on the same open connection as the insert, so @@IDENTITY refers to this
                ' statement.
                Dim RecordIDCmd As OleDbCommand = New OleDbCommand("SELECT @@IDENTITY", CN)
                Dim RecordID As Integer
                RecordID = CType(RecordIDCmd.ExecuteScalar(), Integer)

                Return RecordID
            End Using
        End Function
#End Region

#Region "Repository.Link"
        ''' <summary>
        ''' Deletes one link by LinkID; True only when exactly one row was removed.
        ''' </summary>
        Public Overrides Function DeleteLink(ByVal linkID As Integer) As Boolean
            Dim SQL As String = "DELETE FROM Links WHERE LinkID = @LinkID"
            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@LinkID", OleDbType.Integer).Value = linkID

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function

        ''' <summary>
        ''' Returns the links with no ORDER BY, in whatever order the database yields them.
        ''' </summary>
        Public Overrides Function GetLinks() As List(Of LinkDetails)
            Dim SQL As String = "SELECT * FROM Links"
            Using Cn As New OleDbConnection(ConnectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, Cn)
                Cmd.CommandType = CommandType.Text

                Cn.Open()

                Return GetLinkCollectionFromReader(ExecuteReader(Cmd))
            End Using
        End Function

        Public Overrides Function InsertLink(ByVal hyperLink As String, ByVal linkDescription As String) As Integer
            Dim SQL As String = "INSERT INTO Links(HyperLink, LinkDescription) " _
                & " VALUES (@HyperLink, @LinkDescription) "

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@HyperLink", OleDbType.VarChar, 255).Value = hyperLink
                Cmd.Parameters.Add("@LinkDescription", OleDbType.VarChar, 255).Value = linkDescription

                CN.Open()

                ExecuteNonQuery(Cmd)
                Dim Cmd1 As OleDbCommand = New OleDbCommand("SELECT @@IDENTITY", CN)
                Dim LinkID As Integer

                LinkID = CType(Cmd1.ExecuteScalar(), Integer)

                Return LinkID
            End Using
        End Function

        Public Overrides Function UpdateLink(ByVal linkID As Integer, ByVal hyperLink As String, ByVal linkDescription As String) As Boolean
            Dim SQL As String = "UPDATE Links" _
                & " SET HyperLink = @HyperLink, LinkDescription = @LinkDescription" _
                & " WHERE LinkID = @LinkID"

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@HyperLink", OleDbType.VarChar, 255).Value = hyperLink
                Cmd.Parameters.Add("@LinkDescription", OleDbType.VarChar, 255).Value = linkDescription
                Cmd.Parameters.Add("@LinkID", OleDbType.Integer).Value = linkID

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function
#End Region

#Region "Repository.LoggedInUsers"
        ''' <summary>
        ''' Removes the session row; True only when exactly one row matched the session ID.
        ''' </summary>
        Public Overrides Function DeleteLoggedInUserBySessionID(ByVal sessionID As String) As Boolean
            Dim SQL As String = "DELETE FROM LoggedInUsers WHERE SessionID = @SessionID"
            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@SessionID", OleDbType.VarChar).Value = sessionID

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function

        ''' <summary>
        ''' The user name is matched against the UserID column, which InsertLoggedInUser fills from
        ''' a string, so both calls must use the same form of the value. Every session of that user
        ''' is removed, yet True is returned only if there was exactly one.
        ''' </summary>
        Public Overrides Function DeleteLoggedInUserByUserName(ByVal userName As String) As Boolean
            Dim SQL As String = "DELETE FROM LoggedInUsers WHERE UserID = @UserID"
            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@UserID", OleDbType.VarChar).Value = userName

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function

        ''' <summary>
        ''' Purges sessions that started strictly before loginDate, so a row whose StartDate equals
        ''' loginDate is kept. Purging two stale sessions deletes both but returns False because the
        ''' count is not 1.
        ''' </summary>
        Public Overrides Function DeleteLoggedInUsersByDate(ByVal loginDate As Date) As Boolean
            Dim SQL As String = "DELETE FROM LoggedInUsers WHERE StartDate < @StartDate"
            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@StartDate", OleDbType.Date).Value = loginDate

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function

        ''' <summary>
        ''' Returns sessions oldest first, with ties broken by UserID.
        ''' </summary>
        Public Overrides Function GetLoggedInUsers() As List(Of LoggedInUsersDetails)
            Dim SQL As String = "SELECT * FROM LoggedInUsers ORDER BY StartDate, UserID"
            Using Cn As New OleDbConnection(ConnectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, Cn)
                Cmd.CommandType = CommandType.Text

                Cn.Open()

                Return GetLoggedInUsersCollectionFromReader(ExecuteReader(Cmd))
            End Using
        End Function

        Public Overrides Function InsertLoggedInUser(ByVal sessionID As String, ByVal userID As String, ByVal startDate As Date) As Integer
            Dim SQL As String = "INSERT INTO LoggedInUsers (SessionID, UserID, StartDate)" _
                & " VALUES (@SessionID, @UserID, @StartDate)"

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                ' The order SessionID, UserID, StartDate matches the column list, so positional
                ' binding puts each value in the right column.
                Cmd.Parameters.Add("@SessionID", OleDbType.VarChar).Value = sessionID
                Cmd.Parameters.Add("@UserID", OleDbType.VarChar).Value = userID
                Cmd.Parameters.Add("@StartDate", OleDbType.Date).Value = startDate

                CN.Open()

                ExecuteNonQuery(Cmd)
                Dim Cmd1 As OleDbCommand = New OleDbCommand("SELECT @@IDENTITY", CN)
                Dim LoginID As Integer

                LoginID = CType(Cmd1.ExecuteScalar(), Integer)

                Return LoginID
            End Using
        End Function

        ''' <summary>
        ''' True when at least one row carries this session ID; the row's contents are never read.
        ''' </summary>
        Public Overrides Function IsLoggedIn(ByVal sessionID As String) As Boolean
            Dim SQL As String = "SELECT * FROM LoggedInUsers WHERE SessionID = @SessionID"

            Dim bIsLoggedIn As Boolean = False
            Using cn As New OleDbConnection(ConnectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(sql, cn)
                Cmd.CommandType = CommandType.Text
                Cmd.Parameters.Add("@SessionID", OleDbType.VarChar).Value = sessionID

                cn.Open()

                Dim reader As IDataReader = ExecuteReader(Cmd, CommandBehavior.SingleRow)
                If reader.Read Then
                    bIsLoggedIn = True
                End If

                Return bIsLoggedIn
            End Using
        End Function
#End Region

#Region "Repository.MonthlySchedule"
        ''' <summary>
        ''' Looks up the monthly schedule keyed by JobID, returning Nothing when the job has none.
        ''' </summary>
        Public Overrides Function GetMonthlyScheduleByID(ByVal jobID As Integer) As MonthlyScheduleDetails
            Dim SQL As String = "SELECT * FROM MonthlySchedule WHERE JobID = @JobID"

            Using cn As New OleDbConnection(ConnectionString)

                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, Cn)
                Cmd.CommandType = CommandType.Text
                Cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = jobID

                cn.Open()

                Dim reader As IDataReader = ExecuteReader(Cmd, CommandBehavior.SingleRow)
                If reader.Read() Then
                    Return GetMonthlyScheduleFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Deletes the schedule for the given job ID; True only when exactly one row was deleted.
        ''' </summary>
        Public Overrides Function DeleteMonthlyScheduleByID(ByVal ID As Integer) As Boolean
            Dim SQL As String = "DELETE FROM MonthlySchedule WHERE JobID = @JobID"

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = ID

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function

        Public Overrides Function InsertMonthlySchedule([record] As MonthlyScheduleDetails) As Integer
            Dim SQL As String = "INSERT INTO MonthlySchedule(JobID, MonthlyType, MonthlyDay, VariableInterval, VariableTarget) VALUES (@JobID, @MonthlyType, @MonthlyDay, @VariableInterval, @VariableTarget)"

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = [record].ID
                Cmd.Parameters.Add("@MonthlyType", OleDbType.Integer).Value = [record].MonthlyType
                Cmd.Parameters.Add("@MonthlyDay", OleDbType.Integer).Value = [record].MonthlyDay
                Cmd.Parameters.Add("@VariableInterval", OleDbType.Integer).Value = [record].VariableInterval
                Cmd.Parameters.Add("@VariableTarget", OleDbType.Integer).Value = [record].VariableTarget

                CN.Open()
                Return ExecuteNonQuery(Cmd)
            End Using
        End Function

        Public Overrides Function UpdateMonthlySchedule([record] As MonthlyScheduleDetails) As Boolean
            Dim SQL As String = "UPDATE MonthlySchedule SET MonthlyType = @MonthlyType, MonthlyDay = @MonthlyDay, VariableInterval = @VariableInterval, VariableTarget = @VariableTarget WHERE JobID = @JobID"

            Using CN As New OleDbConnection(ConnectionString)
                Dim Cmd As OleDbCommand = New OleDbCommand(SQL, CN)
                Cmd.CommandType = Data.CommandType.Text
                Cmd.Parameters.Add("@MonthlyType", OleDbType.Integer).Value = [record].MonthlyType
                Cmd.Parameters.Add("@MonthlyDay", OleDbType.Integer).Value = [record].MonthlyDay
                Cmd.Parameters.Add("@VariableInterval", OleDbType.Integer).Value = [record].VariableInterval
                Cmd.Parameters.Add("@VariableTarget", OleDbType.Integer).Value = [record].VariableTarget
                Cmd.Parameters.Add("@JobID", OleDbType.Integer).Value = [record].ID

                CN.Open()
                Return ExecuteNonQuery(Cmd) = 1
            End Using
        End Function
#End Region

#Region "Repository.Operators"
        ''' <summary>
        ''' Returns the alert operators sorted in ascending SortOrder, so callers receive them in
        ''' that sequence.
        ''' </summary>
        Public Overrides Function GetAlertOperators() As List(Of OperatorDetails)
            Dim SQL As String = "SELECT * FROM Operators ORDER BY SortOrder"
            Using cn As New OleDbConnection(ConnectionString)

                Dim cmd As OleDbCommand = New OleDbCommand(SQL, cn)
                cmd.CommandType = CommandType.Text

                cn.Open()
                Return GetOperatorCollectionFromReader(ExecuteReader(cmd))
            End Using
        End Function
#End Region

#Region "Repository.ReportConstants"
        ''' <summary>
        ''' Reads and maps only the first row of ReportConstants and ignores any further rows; an
        ''' empty table gives Nothing.
        ''' </summary>
        Public Overrides Function GetReportConstant() As ReportConstantDetails
            Dim SQL As String = "SELECT * FROM ReportConstants"

            Using cn As New OleDbConnection(ConnectionString)
                Dim cmd As OleDbCommand = New OleDbCommand(SQL, cn)
                cmd.CommandType = CommandType.Text

                cn.Open()
                Dim reader As IDataReader = ExecuteReader(cmd, CommandBehavior.SingleRow)

                If reader.Read() Then
                    Return GetReportConstantFromReader(reader)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Returns the ProductName of the first ReportConstants row, or an empty string when the
        ''' table is empty or the value is DBNull, so callers never receive Nothing.
        ''' </summary>
        Public Overrides Function GetReportConstantProductName() As String
            Dim SQL As String = "SELECT ProductName FROM ReportConstants"
            Dim ProductName As String = ""
            Using Cn As New OleDb.OleDbConnection(ConnectionString)
                Dim Cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(SQL, Cn)
                Cmd.CommandType = CommandType.Text
                Cn.Open()
                Dim Reader As IDataReader = ExecuteReader(Cmd, CommandBehavior.SingleRow)
                If Reader.Read Then
                    ' A DBNull column value gives the same empty string as having no row at all.
                    If IsDBNull(Reader("ProductName")) Then
                        ProductName = ""
                    Else
                        ProductName = Reader("ProductName").ToString
                    End If
                End If

                Return ProductName
            End Using
        End Function
#End Region

    End Class
End Namespace
