' Runs the provider's data reads and writes against an Access database through OLE DB, with one
' ODBC path for a connection string the caller supplies. Most methods open a fresh OleDbConnection
' from the inherited ConnectionString inside a Using block, build a text command, bind values with
' OleDbParameter objects and pass execution to the base class's ExecuteReader or ExecuteNonQuery.
' The Get...FromReader helpers turn reader results into lists or single objects while the
' connection is still open, and the single-record lookups return Nothing when no row matches.
' Insert methods run SELECT @@IDENTITY on the same connection straight after the insert to return
' the new key. Single-record updates and deletes report True only when exactly one row changed,
' while the two bulk deletes report True when any row did.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Security.Cryptography

Namespace AccessClient

    Partial Public Class AccessProvider
        Inherits RSProvider

#Region "Public Methods"

#Region "Data Read Methods"

#Region "Public DataSet Methods"

        ''' <summary>
        ''' Returns a reader over a connection that is still open. A Using block here would close
        ''' the connection before the caller could read any row. Closing the reader closes it.
        ''' </summary>
        Public Overrides Function GetDataReader(ByVal sql As String) As IDataReader

            Dim connection As New OleDbConnection(ConnectionString)
            Dim command As New OleDbCommand(sql, connection)
            command.CommandType = CommandType.Text

            connection.Open()

            ' Use base class to create datareader
            Return ExecuteReader(command, CommandBehavior.CloseConnection)

        End Function

        ''' <summary>
        ''' Runs the given SQL text as-is against the provider's own database and copies the results
        ''' into a new DataSet. Fill adds one DataTable per result set, named Table, Table1 and so
        ''' on. The returned DataSet is disconnected, so the caller can still read it after the
        ''' connection is disposed.
        ''' </summary>
        Public Overrides Function GetDataSet(ByVal sql As String) As DataSet

            ' Create new dataset to fill
            Dim ds As New DataSet

            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Fill leaves an already-open connection open, so the Using block closes and
                ' disposes the connection once Fill has run.
                connection.Open()

                ' Create new data adapter based on query
                Dim dataAdapter As New OleDbDataAdapter(command)

                ' Fill dataset
                dataAdapter.Fill(ds)

                ' Returning from inside Using disposes the connection on the way out, but ds
                ' already holds the filled rows and stays readable.
                Return ds

            End Using

        End Function


        ''' <summary>
        ''' Same fill-and-return steps as the one-argument overload, but against a caller-supplied
        ''' connection string. That string must name an OLE DB provider, because OleDbConnection
        ''' parses it.
        ''' </summary>
        Public Overrides Function GetDataSet(ByVal connectionString As String, ByVal sql As String) As DataSet

            ' Create new dataset to fill
            Dim ds As New DataSet

            Using connection As New OleDbConnection(connectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                connection.Open()

                ' Create new data adapter based on query
                Dim dataAdapter As New OleDbDataAdapter(command)

                ' Fill dataset
                dataAdapter.Fill(ds)

                Return ds

            End Using
        End Function

#Region "Provider types"

        ''' <summary>
        ''' Does the same work as the two-argument GetDataSet, with the OLE DB choice made explicit
        ''' in the name for callers that pick a driver family themselves.
        ''' </summary>
        Public Overrides Function GetDataSetOleDb(ByVal connectionString As String, ByVal sql As String) As DataSet

            ' Create new dataset to fill
            Dim ds As New DataSet

            Using connection As New OleDbConnection(connectionString)
                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                connection.Open()

                ' Create new data adapter based on query
                Dim dataAdapter As New OleDbDataAdapter(command)

                ' Fill dataset
                dataAdapter.Fill(ds)
                Return ds
            End Using
        End Function

        ''' <summary>
        ''' ODBC counterpart of GetDataSetOleDb: the connection string must be in ODBC form, because
        ''' OdbcConnection parses it. The results come back the same way, as one DataTable per
        ''' result set.
        ''' </summary>
        Public Overrides Function GetDataSetODBC(ByVal connectionString As String, ByVal sql As String) As DataSet
            ' Create new dataset to fill
            Dim ds As New DataSet

            Using connection As New OdbcConnection(connectionString)
            Dim command As New OdbcCommand(sql, connection)
            command.CommandType = CommandType.Text

            connection.Open()

            ' Create new data adapter based on query
            Dim dataAdapter As New OdbcDataAdapter(command)

            ' Fill dataset
            dataAdapter.Fill(ds)
            ' The connection is closed here before returning, and the Using block then disposes
            ' the connection that is already closed.
            connection.Close()
            Return ds
            End Using
        End Function

#End Region

#End Region

#Region "Data Update Methods"

        ''' <summary>
        ''' Runs a complete SQL statement with no parameters and returns whatever count the base
        ''' ExecuteNonQuery reports for it.
        ''' </summary>
        Public Overrides Function RunNonQuery(ByVal sql As String) As Integer
            Using connection As New OleDbConnection(Me.ConnectionString)
                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text
                connection.Open()

                ' Use base class to excute SQL statement
                Return ExecuteNonQuery(command)
            End Using

        End Function

        ''' <summary>
        ''' Unlike RunNonQuery, this returns the key generated by the insert, not the number of rows
        ''' affected.
        ''' </summary>
        Public Overrides Function RunInsert(ByVal sql As String) As Integer
            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text
                connection.Open()

                ' Use base class to excute SQL statement
                ExecuteNonQuery(command)

                ' In Access, @@IDENTITY reports the last AutoNumber generated on this connection.
                ' It must therefore run on the same still-open connection, before End Using; a
                ' separate connection would not see the value from this insert.
                Dim secondCommand As New OleDbCommand("SELECT @@IDENTITY", connection)
                Dim id As Integer = CInt(secondCommand.ExecuteScalar())

                Return id

            End Using

        End Function

#End Region

#Region "Misc Methods"

        ''' <summary>
        ''' Reports where the provider's own database lives by opening a connection and reading its
        ''' DataSource, which for an Access file is normally the file path.
        ''' </summary>
        Public Overrides Function GetDataSource() As String

            Dim providerType As String = SiteProvider.ProviderType
            Dim connection As New OleDbConnection(ConnectionString)
            connection.Open()
            Dim dataSource As String = connection.DataSource

            ' The first test adds nothing. Only the SQL Server ProviderType appends the
            ' database name.
            If providerType <> "JalnoNix.AccessClient.AccessProvider" AndAlso providerType = "JalnoNix.SqlClient.SQLProvider" Then
                ' Example: DataSource "SRV01" and Database "Reports" give "SRV01/Reports".
                dataSource = dataSource & "/" & connection.Database
            End If

            ' No Using block wraps this connection, so it is closed and disposed by hand before
            ' the text is returned.
            connection.Close()
            connection.Dispose()

            Return dataSource

        End Function

#End Region

#End Region

#End Region

#Region "AlertDetail"

        Public Overrides Function GetAlertDetailsByJobID(ByVal jobID As Integer) As List(Of AlertDetails)

            Dim sql As String = "SELECT * FROM AlertDetail WHERE JobID = @JobID"

            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDbParameter("@JobID", OleDbType.Integer)).Value = jobID
                connection.Open()

                ' The helper runs inside the Using block, so it reads the rows while the
                ' connection is open. The List it returns is complete before the connection is
                ' disposed.
                Return Me.GetAlertDetailCollectionFromReader(ExecuteReader(command))
            End Using

        End Function

        ''' <summary>
        ''' Returns True only when exactly one row was deleted. An ID that matches nothing gives
        ''' False without raising an error.
        ''' </summary>
        Public Overrides Function DeleteAlertDetailByID(ByVal ID As Integer) As Boolean
            Dim sql As String = "DELETE FROM AlertDetail WHERE AlertDetailID = @ID"

            Using connection As New OleDbConnection(Me.ConnectionString)
                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer)).Value = ID
                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)
                Return (rowsAffected = 1)
            End Using

        End Function

        Public Overrides Function DeleteAlertDetailByJobID(ByVal jobID As Integer) As Boolean
            Dim sql As String = "DELETE FROM AlertDetail WHERE JobID = @JobID"

            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add(New OleDbParameter("@JobID", OleDbType.Integer)).Value = jobID
                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)
                ' True when at least one row matched. A job with none reports False.
                Return (rowsAffected > 0)

            End Using

        End Function

        Public Overrides Function InsertAlertDetail(ByVal record As AlertDetails) As Integer
            Dim sql As String = "INSERT INTO AlertDetail (JobID, SelectionValue, ReceiverEmail, Operator) VALUES (@JobID, @SelectionValue, @ReceiverEmail, @Operator)"

            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDbParameter("@JobID", OleDbType.Integer)).Value = record.JobID
                command.Parameters.Add(New OleDbParameter("@SelectionValue", OleDbType.VarChar, 255)).Value = record.SelectionValue
                command.Parameters.Add(New OleDbParameter("@ReceiverEmail", OleDbType.VarChar, 255)).Value = record.ReceiverEmail
                ' The Operator column is filled from record.AlertOperator. record.ID is ignored on
                ' insert.
                command.Parameters.Add(New OleDbParameter("@Operator", OleDbType.VarChar, 50)).Value = record.AlertOperator

                connection.Open()

                ' Execute query
                ExecuteNonQuery(command)

                Dim secondCommand As New OleDbCommand("SELECT @@IDENTITY", connection)
                Dim id As Integer = CInt(secondCommand.ExecuteScalar())

                Return id

            End Using

        End Function

        ''' <summary>
        ''' Only SelectionValue, ReceiverEmail and Operator are rewritten. JobID keeps its stored
        ''' value even if record.JobID differs.
        ''' </summary>
        Public Overrides Function UpdateAlertDetail(ByVal record As AlertDetails) As Boolean

            Dim sql As String = "UPDATE AlertDetail SET SelectionValue = @SelectionValue, ReceiverEmail = @ReceiverEmail, Operator = @Operator WHERE AlertDetailID = @ID"

            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDbParameter("@SelectionValue", OleDbType.VarChar, 255)).Value = record.SelectionValue
                command.Parameters.Add(New OleDbParameter("@ReceiverEmail", OleDbType.VarChar, 255)).Value = record.ReceiverEmail
                command.Parameters.Add(New OleDbParameter("@Operator", OleDbType.VarChar, 50)).Value = record.AlertOperator
                ' @ID is added last because its marker comes last in the SQL, after the SET list;
                ' under positional binding, moving it earlier would shift every value into the
                ' wrong column.
                command.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer)).Value = record.ID

                connection.Open()

                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' A record ID that is not in the table gives False, since no row changed.
                Return (rowsAffected = 1)

            End Using

        End Function

#End Region

#Region "Connections"

        ''' <summary>
        ''' A userID of 0 or below, including the default, returns every stored connection. A
        ''' positive userID returns only the connections linked to reports in folders that one of
        ''' the user's roles has a FolderSecurity entry for.
        ''' </summary>
        Public Overrides Function GetDatabaseConnections(Optional ByVal userID As Integer = 0) As List(Of DataConnectionDetails)
            Dim sql As String

            If userID > 0 Then
                ' DISTINCT is needed because the joins yield one row per report-and-role path. For
                ' example, a connection used by three reports in a folder the user reaches through
                ' two roles would otherwise appear six times. Access SQL requires the nested
                ' parentheses around multiple joins.
                sql = "SELECT DISTINCT Connections.* FROM (Roles INNER JOIN (((Connections INNER JOIN ReportDatabaseConnection On Connections.ConnectionID = ReportDatabaseConnection.ConnectionID) INNER JOIN Reports On ReportDatabaseConnection.ReportID = Reports.ReportID) INNER JOIN FolderSecurity On Reports.FolderID = FolderSecurity.FolderID) On Roles.RoleID = FolderSecurity.RoleID) INNER JOIN UserRoles On Roles.RoleID = UserRoles.RoleID WHERE UserRoles.UserID = @UserID ORDER BY ConnectionType, ServerName"
            Else
                sql = "SELECT * FROM Connections ORDER BY ConnectionType, ServerName"
            End If

            Using connection As New System.Data.OleDb.OleDbConnection(Me.ConnectionString)

                Dim command As New System.Data.OleDb.OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' The parameter is added only for the filtered query, because the unfiltered SQL
                ' has no @UserID marker.
                If userID > 0 Then
                    command.Parameters.Add(New System.Data.OleDb.OleDbParameter("@UserID", OleDb.OleDbType.Integer)).Value = userID
                End If

                connection.Open()

                Return Me.GetDatabaseConnectionCollectionFromReader(ExecuteReader(command))

            End Using

        End Function

        ''' <summary>
        ''' Returns the matching connection, or Nothing when the ID is not in the table.
        ''' </summary>
        Public Overrides Function GetDatabaseConnectionByID(ByVal connectionID As Integer) As DataConnectionDetails
            Dim sql As String = "SELECT * FROM Connections WHERE ConnectionID = @ConnectionID"

            Using connection As New OleDb.OleDbConnection(Me.ConnectionString)

                Dim command As New OleDb.OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionID", OleDb.OleDbType.Integer)).Value = connectionID

                connection.Open()

                ' SingleRow lets the provider fetch just one row; one is all this lookup reads.
                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    Return Me.GetDatabaseConnectionFromReader(reader)

                Else
                    ' No records to return
                    Return Nothing
                End If

            End Using

        End Function

        ''' <summary>
        ''' ServerName is not constrained to be unique by this query. When several rows share it,
        ''' only the first row read is returned, and with no ORDER BY that row is not defined.
        ''' </summary>
        Public Overrides Function GetDatabaseConnectionByServerName(ByVal serverName As String) As DataConnectionDetails
            Dim sql As String = "SELECT * FROM Connections WHERE ServerName = @ServerName"

            Using connection As New OleDb.OleDbConnection(Me.ConnectionString)

                Dim command As New OleDb.OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add(New OleDb.OleDbParameter("@ServerName", OleDb.OleDbType.VarChar)).Value = serverName

                connection.Open()

                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    Return Me.GetDatabaseConnectionFromReader(reader)

                Else
                    ' No records to return
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' Rows whose ConnectionType is NULL are left out as well as 'CrystalReport' rows, because
        ''' a &lt;&gt; comparison with NULL is never true in SQL.
        ''' </summary>
        Public Overrides Function GetPickListConnections() As List(Of DataConnectionDetails)
            ' Return a connection list for the picklists
            Dim sql As String = "SELECT * FROM Connections WHERE ConnectionType <> 'CrystalReport' ORDER BY ServerName"

            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                connection.Open()

                Return Me.GetDatabaseConnectionCollectionFromReader(ExecuteReader(command))
            End Using

        End Function

        ''' <summary>
        ''' The arguments arrive as connectionType, serverName, but the parameters are added
        ''' ServerName first to match the marker order in the SQL, since OLE DB binds them by
        ''' position.
        ''' </summary>
        Public Overrides Function DatabaseConnectionExistsInDB(ByVal connectionType As String, ByVal serverName As String) As Boolean
            Dim sql As String = "SELECT ConnectionID FROM Connections WHERE ServerName = @ServerName AND ConnectionType = @ConnectionType"
            Dim exists As Boolean = False

            Using connection As New OleDb.OleDbConnection(Me.ConnectionString)

                Dim command As New OleDb.OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDb.OleDbParameter("@ServerName", OleDb.OleDbType.VarChar)).Value = serverName
                command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionType", OleDb.OleDbType.VarChar)).Value = connectionType
                connection.Open()

                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    exists = True

                End If

                Return exists
            End Using
        End Function

        ''' <summary>
        ''' A stored NULL DatabaseName never equals any parameter value. Because the insert and
        ''' update methods store a blank DatabaseName as NULL, a connection saved with no database
        ''' name can only be matched by the two-argument overload.
        ''' </summary>
        Public Overrides Function DatabaseConnectionExistsInDB(ByVal connectionType As String, ByVal serverName As String, ByVal databaseName As String) As Boolean
            Dim sql As String = "SELECT ConnectionID FROM Connections WHERE ServerName = @ServerName AND ConnectionType = @ConnectionType AND DatabaseName = @DatabaseName"
            Dim exists As Boolean = False

            Using connection As New OleDb.OleDbConnection(Me.ConnectionString)

                Dim command As New OleDb.OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDb.OleDbParameter("@ServerName", OleDb.OleDbType.VarChar)).Value = serverName
                command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionType", OleDb.OleDbType.VarChar)).Value = connectionType
                command.Parameters.Add(New OleDb.OleDbParameter("@DatabaseName", OleDb.OleDbType.VarChar)).Value = databaseName
                connection.Open()

                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    exists = True

                End If

                Return exists
            End Using
        End Function

        ''' <summary>
        ''' Each blank-checked string property must be non-Nothing, because Trim is called on it. A
        ''' whitespace-only value is stored as NULL, and any other value is stored untrimmed.
        ''' ServerName is stored as given without that check. Parameters follow the column order of
        ''' the INSERT, as positional binding requires.
        ''' </summary>
        Public Overrides Function InsertDatabaseConnection(ByVal databaseConnection As DataConnectionDetails) As Integer

            ' The column names are bracketed so that words reserved in Access SQL, such as
            ' Password, are read as column names.
            Dim sql As String = "INSERT INTO Connections ([ServerName], [DatabaseName], [UserID], [Password], [DatabaseType], [ConnectionType], [ConnectString], [UseNewServer], [NewServerName], [NewDatabaseName]) VALUES (@ServerName, @DatabaseName, @UserID, @Password, @DatabaseType, @ConnectionType, @ConnectString, @UseNewServer, @NewServerName, @NewDatabaseName)"

            Using connection As New OleDb.OleDbConnection(Me.ConnectionString)

                Dim command As New OleDb.OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDb.OleDbParameter("@ServerName", OleDb.OleDbType.VarChar)).Value = databaseConnection.ServerName
                ' Example: DatabaseName "   " trims to length 0 and is stored as NULL, while "
                ' Sales " is stored with its spaces.
                If databaseConnection.DatabaseName.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@DatabaseName", OleDb.OleDbType.VarChar)).Value = databaseConnection.DatabaseName
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@DatabaseName", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.UserID.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@UserID", OleDb.OleDbType.VarChar)).Value = databaseConnection.UserID
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@UserID", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.Password.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@Password", OleDb.OleDbType.VarChar)).Value = databaseConnection.Password
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@Password", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.DatabaseType.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@DatabaseType", OleDb.OleDbType.VarChar)).Value = databaseConnection.DatabaseType
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@DatabaseType", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.ConnectionType.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionType", OleDb.OleDbType.VarChar)).Value = databaseConnection.ConnectionType
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionType", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.ConnectString.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@ConnectString", OleDb.OleDbType.VarChar)).Value = databaseConnection.ConnectString
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@ConnectString", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                ' UseNewServer is sent as a Boolean with no blank check, so false is stored as
                ' false rather than NULL.
                command.Parameters.Add(New OleDb.OleDbParameter("@UseNewServer", OleDb.OleDbType.Boolean)).Value = databaseConnection.UseNewServer

                If databaseConnection.NewServerName.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@NewServerName", OleDb.OleDbType.VarChar)).Value = databaseConnection.NewServerName
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@NewServerName", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.NewDatabaseName.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@NewDatabaseName", OleDb.OleDbType.VarChar)).Value = databaseConnection.NewDatabaseName
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@NewDatabaseName", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                connection.Open()

                ' Execute query
                ExecuteNonQuery(command)

                ' The new ConnectionID is read on the same open connection, as in RunInsert.
                Dim secondCommand As New OleDb.OleDbCommand("SELECT @@IDENTITY", connection)
                Dim newID As Integer = CInt(secondCommand.ExecuteScalar())

                Return newID

            End Using

        End Function

        ''' <summary>
        ''' Every column is overwritten, so the caller must pass the full record; a property left
        ''' blank clears that column to NULL. The blank-to-NULL rules match
        ''' InsertDatabaseConnection.
        ''' </summary>
        Public Overrides Function UpdateDatabaseConnection(ByVal databaseConnection As DataConnectionDetails) As Boolean

            Dim sql As String = "UPDATE Connections SET ServerName = @ServerName, DatabaseName = @DatabaseName, [UserID] = @UserID, [Password] = @Password, DatabaseType = @DatabaseType, ConnectionType = @ConnectionType, ConnectString = @ConnectString, UseNewServer = @UseNewServer, NewServerName = @NewServerName, NewDatabaseName = @NewDatabaseName WHERE ConnectionID = @ConnectionID"

            Using connection As New OleDb.OleDbConnection(Me.ConnectionString)

                Dim command As New OleDb.OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDb.OleDbParameter("@ServerName", OleDb.OleDbType.VarChar)).Value = databaseConnection.ServerName
                If databaseConnection.DatabaseName.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@DatabaseName", OleDb.OleDbType.VarChar)).Value = databaseConnection.DatabaseName
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@DatabaseName", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.UserID.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@UserID", OleDb.OleDbType.VarChar)).Value = databaseConnection.UserID
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@UserID", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.Password.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@Password", OleDb.OleDbType.VarChar)).Value = databaseConnection.Password
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@Password", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.DatabaseType.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@DatabaseType", OleDb.OleDbType.VarChar)).Value = databaseConnection.DatabaseType
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@DatabaseType", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.ConnectionType.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionType", OleDb.OleDbType.VarChar)).Value = databaseConnection.ConnectionType
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionType", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.ConnectString.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@ConnectString", OleDb.OleDbType.VarChar)).Value = databaseConnection.ConnectString
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@ConnectString", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                command.Parameters.Add(New OleDb.OleDbParameter("@UseNewServer", OleDb.OleDbType.Boolean)).Value = databaseConnection.UseNewServer

                If databaseConnection.NewServerName.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@NewServerName", OleDb.OleDbType.VarChar)).Value = databaseConnection.NewServerName
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@NewServerName", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                If databaseConnection.NewDatabaseName.Trim.Length > 0 Then
                    command.Parameters.Add(New OleDb.OleDbParameter("@NewDatabaseName", OleDb.OleDbType.VarChar)).Value = databaseConnection.NewDatabaseName
                Else
                    command.Parameters.Add(New OleDb.OleDbParameter("@NewDatabaseName", OleDb.OleDbType.VarChar)).Value = DBNull.Value
                End If

                ' @ConnectionID goes last to match the WHERE marker that follows the SET list.
                command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionID", OleDb.OleDbType.Integer)).Value = databaseConnection.ID

                connection.Open()

                ' Execute query
                Dim rowsAffected As Integer = ExecuteNonQuery(command)


                Return (rowsAffected = 1)

            End Using

        End Function

        ''' <summary>
        ''' The password is written exactly as passed, so an empty string is stored as an empty
        ''' string. UpdateDatabaseConnection would store the same blank value as NULL.
        ''' </summary>
        Public Overrides Function UpdateDatabaseConnectionPassword(ByVal ConnectionID As Integer, ByVal Password As String) As Boolean
            Dim sql As String = "UPDATE Connections SET [Password] = @Password WHERE ConnectionID = @ConnectionID"

            Using connection As New OleDb.OleDbConnection(Me.ConnectionString)

                Dim command As New OleDb.OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDb.OleDbParameter("@Password", OleDb.OleDbType.VarChar)).Value = Password
                command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionID", OleDb.OleDbType.Integer)).Value = ConnectionID

                connection.Open()

                ' Execute query
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                Return (rowsAffected = 1)

            End Using

        End Function

        ''' <summary>
        ''' The parameter named ConnectionString hides the inherited property of the same name,
        ''' because Visual Basic names are not case-sensitive.
        ''' </summary>
        Public Overrides Function UpdateDatabaseConnectionString(ByVal ConnectionID As Integer, ByVal ConnectionString As String) As Boolean
            Dim sql As String = "UPDATE Connections SET ConnectString = @ConnectionString WHERE ConnectionID = @ConnectionID"

            ' Me.ConnectionString is needed here to reach the provider's own database; plain
            ' ConnectionString would be the new value passed in.
            Using connection As New OleDb.OleDbConnection(Me.ConnectionString)

                Dim command As New OleDb.OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionString", OleDb.OleDbType.VarChar)).Value = ConnectionString
                command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionID", OleDb.OleDbType.Integer)).Value = ConnectionID

                connection.Open()

                ' Execute query
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                Return (rowsAffected = 1)

            End Using

        End Function

        ''' <summary>
        ''' True only when exactly one connection row was removed; an unknown ID gives False.
        ''' </summary>
        Public Overrides Function DeleteDatabaseConnection(ByVal connectionID As Integer) As Boolean
            Dim sql As String = "DELETE FROM Connections WHERE ConnectionID = @ConnectionID"

            Using connection As New OleDb.OleDbConnection(Me.ConnectionString)

                Dim command As New OleDb.OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDb.OleDbParameter("@ConnectionID", OleDb.OleDbType.Integer)).Value = connectionID
                connection.Open()

                ' Execute query
                Dim rowsAffected As Integer = ExecuteNonQuery(command)


                Return (rowsAffected = 1)

            End Using
        End Function

#End Region

#Region "DocumentFavorites"

        ''' <summary>
        ''' The inner join drops any favourite whose DocumentID has no matching Reports row, so such
        ''' favourites never appear in the list.
        ''' </summary>
        Public Overrides Function GetDocumentFavoriteByUserID(ByVal userID As Integer) As List(Of DocumentFavoriteDetails)
            Dim sql As String = "SELECT DocumentFavorite.*, Reports.FolderID, Reports.FileName, Reports.Title, Reports.Description, Reports.ReportType, Reports.Active FROM DocumentFavorite INNER JOIN Reports ON DocumentFavorite.DocumentID = Reports.ReportID WHERE DocumentFavorite.UserID = @UserID"

            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDbParameter("@UserID", OleDbType.Integer)).Value = userID
                connection.Open()

                Return Me.GetDocumentFavoriteCollectionFromReader(ExecuteReader(command))
            End Using

        End Function

        ''' <summary>
        ''' Returns Nothing both when the ID does not exist and when its document has no Reports
        ''' row, because of the inner join.
        ''' </summary>
        Public Overrides Function GetDocumentFavoriteByID(ByVal documentFavoriteID As Integer) As DocumentFavoriteDetails
            Dim sql As String = "SELECT DocumentFavorite.*, Reports.FolderID, Reports.FileName, Reports.Title, Reports.Description, Reports.ReportType, Reports.Active FROM DocumentFavorite INNER JOIN Reports ON DocumentFavorite.DocumentID = Reports.ReportID WHERE documentFavoriteID = @DocumentFavoriteID"

            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDbParameter("@DocumentFavoriteID", OleDbType.Integer)).Value = documentFavoriteID
                connection.Open()

                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    Return Me.GetDocumentFavoriteFromReader(reader)

                Else
                    ' No records to return
                    Return Nothing
                End If

            End Using

        End Function

        ''' <summary>
        ''' Works in two steps on separate connections: it first checks whether this user already
        ''' has this document as a favourite, and inserts only when no such row exists.
        ''' </summary>
        Public Overrides Function InsertDocumentFavorite(ByVal documentFavorite As DocumentFavoriteDetails) As Integer
            Dim sql As String = "SELECT * FROM DocumentFavorite WHERE DocumentID = @DocumentID AND UserID = @UserID"
            Dim recordExists As Integer = 0

            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDbParameter("@DocumentID", OleDbType.Integer)).Value = documentFavorite.DocumentID
                command.Parameters.Add(New OleDbParameter("@UserID", OleDbType.Integer)).Value = documentFavorite.UserID
                connection.Open()

                Dim reader As IDataReader = ExecuteReader(command, CommandBehavior.SingleRow)
                If reader.Read() Then
                    ' recordExists can only reach 1, since at most one row is read.
                    recordExists += 1
                End If
            End Using

            If recordExists = 0 Then
                Dim sql2 As String = "INSERT INTO DocumentFavorite(DocumentID, UserID) VALUES (@DocumentID, @UserID)"

                Using connection As New OleDb.OleDbConnection(Me.ConnectionString)

                    Dim command As New OleDb.OleDbCommand(sql2, connection)
                    command.CommandType = CommandType.Text

                    ' Add Parameters
                    command.Parameters.Add(New OleDb.OleDbParameter("@DocumentID", OleDb.OleDbType.Integer)).Value = documentFavorite.DocumentID
                    command.Parameters.Add(New OleDb.OleDbParameter("@UserID", OleDb.OleDbType.Integer)).Value = documentFavorite.UserID

                    connection.Open()

                    ' Execute query
                    ExecuteNonQuery(command)

                    ' The identity is read on the insert's own connection, inside the second Using
                    ' block.
                    Dim secondCommand As New OleDbCommand("SELECT @@IDENTITY", connection)
                    Dim newID As Integer = CInt(secondCommand.ExecuteScalar())

                    Return newID

                End Using

            Else
                ' For an Integer return, Nothing becomes 0. Example: calling this for DocumentID 5
                ' and UserID 3 when that pair is already stored returns 0 and inserts nothing.
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' True only when exactly one favourite row was deleted; an unknown ID gives False.
        ''' </summary>
        Public Overrides Function DeleteDocumentFavoriteByID(ByVal documentFavoriteID As Integer) As Boolean
            Dim sql As String = "DELETE FROM DocumentFavorite WHERE DocumentFavoriteID = @DocumentFavoriteID"

            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDbParameter("@DocumentFavoriteID", OleDbType.Integer)).Value = documentFavoriteID

                connection.Open()

                ' Execute query
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                Return (rowsAffected = 1)

            End Using
        End Function

        Public Overrides Function DeleteDocumentFavoriteByUserID(ByVal userID As Integer) As Boolean
            Dim sql As String = "DELETE FROM DocumentFavorite WHERE UserID = @UserID"

            Using connection As New OleDbConnection(Me.ConnectionString)

                Dim command As New OleDbCommand(sql, connection)
                command.CommandType = CommandType.Text

                ' Add Parameters
                command.Parameters.Add(New OleDbParameter("@UserID", OleDbType.Integer)).Value = userID

                connection.Open()

                ' Execute query
                Dim rowsAffected As Integer = ExecuteNonQuery(command)

                ' True when the user had at least one favourite. A user with none gives False.
                Return (rowsAffected > 0)

            End Using
        End Function

#End Region


    End Class

End Namespace
