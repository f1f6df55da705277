' Implements the SQL Server side of RSProvider's data access: raw-SQL helpers that return readers,
' DataSets, affected-row results or new identity values, followed by parameterised create, read,
' update and delete methods for alert details, stored database connection records and document
' favorites. Nearly every method opens its own SqlConnection from the inherited connectionString
' field, runs one command and lets a Using block close the connection. The DataSet overloads
' instead take a caller-supplied connection string and can go through SqlClient, OleDb or ODBC.
' Readers are handed to inherited mapping helpers while the connection is still open, so mapping
' must finish before the Using block ends. Insert methods read SELECT @@IDENTITY on the same
' connection to get the new key.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc

Namespace SqlClient
Partial Public Class SQLProvider
    Inherits RSProvider 

#Region "Generic Methods"

    ''' <summary>
    ''' The connection is not in a Using block because the returned reader still needs it open, so
    ''' it is not disposed here when the method returns. Closing the reader closes it.
    ''' </summary>
    Public Overrides Function GetDataReader(ByVal sql As String) As IDataReader

        Dim conn As New SqlConnection(Me.connectionString)
        Dim cmd As New SqlCommand(sql, conn)
        ' The sql text is run exactly as given, with no parameters, so any values must already be
        ' written into the string by the caller.
        cmd.CommandType = CommandType.Text

        conn.Open()

        Return Me.ExecuteReader(cmd, CommandBehavior.CloseConnection)

    End Function

    ''' <summary>
    ''' Loads the full result of sql into a new DataSet over a connection built from the
    ''' connectionString field, and closes that connection before the caller sees the data.
    ''' </summary>
    Public Overrides Function GetDataSet(ByVal sql As String) As DataSet

        Dim ds As New DataSet
        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text
            conn.Open()

            Dim adapter As DbDataAdapter = New SqlDataAdapter(cmd)
            ' Fill reads every result set of the command into ds, one DataTable per result set, so
            ' several SELECT statements in sql give several tables.
            adapter.Fill(ds)

            ' Returning from inside the Using block still disposes the connection; the DataSet
            ' keeps its rows after that because it holds no link to the connection.
            Return ds

        End Using

    End Function

    ''' <summary>
    ''' Visual Basic names are case-insensitive, so connectionString here means the parameter and
    ''' not the class field, and this overload connects wherever the caller points it.
    ''' </summary>
    Public Overrides Function GetDataSet(ByVal connectionString As String, ByVal sql As String) As DataSet

        Dim ds As New DataSet
        Using conn As New SqlConnection(connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text
            conn.Open()

            Dim adapter As DbDataAdapter = New SqlDataAdapter(cmd)
            adapter.Fill(ds)

            Return ds

        End Using

    End Function

    ''' <summary>
    ''' Follows the same steps as the SqlClient overload, but through OleDb, so connectionString
    ''' must be in OleDb format, including its Provider part.
    ''' </summary>
    Public Overrides Function GetDataSetOleDb(ByVal connectionString As String, ByVal sql As String) As DataSet

        Dim ds As New DataSet
        Using conn As New OleDbConnection(connectionString)
            Dim cmd As New OleDbCommand(sql, conn)
            cmd.CommandType = CommandType.Text
            conn.Open()

            Dim adapter As DbDataAdapter = New OleDbDataAdapter(cmd)
            adapter.Fill(ds)

            Return ds

        End Using

    End Function

    ''' <summary>
    ''' Follows the same steps as the SqlClient overload, but through ODBC, so connectionString must
    ''' be in ODBC format, for example naming a DSN or a driver.
    ''' </summary>
    Public Overrides Function GetDataSetODBC(ByVal connectionString As String, ByVal sql As String) As DataSet

        Dim ds As New DataSet
        Using conn As New OdbcConnection(connectionString)
            Dim cmd As New OdbcCommand(sql, conn)
            cmd.CommandType = CommandType.Text
            conn.Open()

            Dim adapter As DbDataAdapter = New OdbcDataAdapter(cmd)
            adapter.Fill(ds)

            Return ds

        End Using

    End Function

    ''' <summary>
    ''' Passes back whatever the inherited ExecuteNonQuery returns for the command, and closes the
    ''' connection after that call.
    ''' </summary>
    Public Overrides Function RunNonQuery(ByVal sql As String) As Integer

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text
            conn.Open()

            Return Me.ExecuteNonQuery(cmd)
        End Using

    End Function

    ''' <summary>
    ''' Runs an insert statement and returns the identity value it generated, reading it on the same
    ''' open connection.
    ''' </summary>
    Public Overrides Function RunInsert(ByVal sql As String) As Integer

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text
            conn.Open()

            Me.ExecuteNonQuery(cmd)

            ' The SELECT @@IDENTITY must run on conn, before the Using block closes it, because
            ' the value is tied to that connection. If sql created no identity value, the scalar
            ' is DBNull and CInt throws an InvalidCastException.
            Return CInt(New SqlCommand("SELECT @@IDENTITY", conn).ExecuteScalar)
        End Using

    End Function

    ''' <summary>
    ''' Builds a display string for the configured database. Example: with data source "srv01" and
    ''' database "Reports", the SQL Server provider type gives "srv01/Reports". Access and any
    ''' other type give just "srv01".
    ''' </summary>
    Public Overrides Function GetDataSource() As String

        ' The provider type is compared as a full type name string, so the match depends on exact
        ' spelling and case.
        Dim type As String = SiteProvider.ProviderType
        Dim connection As New SqlConnection(Me.connectionString)
        connection.Open()
        ' DataSource and Database are read after Open, so Database gives the database the
        ' connection is actually using.
        Dim dataSource As String = connection.DataSource

        If type <> "JalnoNix.AccessClient.AccessProvider" Then

            If type = "JalnoNix.SqlClient.SQLProvider" Then
                dataSource = dataSource & "/" & connection.Database
            End If

        End If

        ' Close and Dispose are called explicitly because this connection is not in a Using block;
        ' an exception thrown before these lines skips them.
        connection.Close()
        connection.Dispose()

        Return dataSource

    End Function

#End Region

#Region "AlertDetail Methods"

    ''' <summary>
    ''' Returns the alert details whose JobID matches, as a list built by the inherited
    ''' GetAlertDetailCollectionFromReader.
    ''' </summary>
    Public Overrides Function GetAlertDetailsByJobID(ByVal jobID As Integer) As System.Collections.Generic.List(Of Global.JalnoNix.AlertDetails)

        Dim sql As String = "SELECT * FROM AlertDetail WHERE JobID = @JobID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@JobID", SqlDbType.Int).Value = jobID

            conn.Open()

            ' The reader is mapped inside the Using block, so the collection has to be fully built
            ' before conn is disposed; returning the reader itself would give the caller a closed
            ' connection.
            Return GetAlertDetailCollectionFromReader(Me.ExecuteReader(cmd))
        End Using

    End Function

    ''' <summary>
    ''' Deletes one alert detail row by its key.
    ''' </summary>
    Public Overrides Function DeleteAlertDetailByID(ByVal ID As Integer) As Boolean

        Dim sql As String = "DELETE FROM AlertDetail WHERE AlertDetailID = @ID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@ID", SqlDbType.Int).Value = ID

            conn.Open()

            ' True only when ExecuteNonQuery returns exactly 1; 0 or any larger number gives
            ' False.
            Return (Me.ExecuteNonQuery(cmd) = 1)

        End Using

    End Function

    ''' <summary>
    ''' Deletes every alert detail of a job.
    ''' </summary>
    Public Overrides Function DeleteAlertDetailByJobID(ByVal jobID As Integer) As Boolean

        Dim sql As String = "DELETE FROM AlertDetail WHERE JobID = @JobID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@JobID", SqlDbType.Int).Value = jobID

            conn.Open()

            ' True when ExecuteNonQuery returns any positive number, so a job with three details
            ' gives True and a job with none gives False.
            Return (Me.ExecuteNonQuery(cmd) > 0)

        End Using

    End Function

    Public Overrides Function InsertAlertDetail(ByVal record As AlertDetails) As Integer

        Dim sql As String = "INSERT INTO AlertDetail (JobID, SelectionValue, ReceiverEmail, Operator) " &
                            "VALUES (@JobID, @SelectionValue, @ReceiverEmail, @Operator)"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@JobID", SqlDbType.Int).Value = record.JobID
            ' Sizes 255, 255 and 50 are declared for the text parameters; a longer value is cut to
            ' that length when it is sent.
            cmd.Parameters.Add("@SelectionValue", SqlDbType.VarChar, 255).Value = record.SelectionValue
            cmd.Parameters.Add("@ReceiverEmail", SqlDbType.VarChar, 255).Value = record.ReceiverEmail
            cmd.Parameters.Add("@Operator", SqlDbType.VarChar, 50).Value = record.AlertOperator

            conn.Open()

            Me.ExecuteNonQuery(cmd)

            ' CInt throws if @@IDENTITY comes back as DBNull, which happens when the insert
            ' produced no identity value.
            Return CInt(New SqlCommand("SELECT @@IDENTITY", conn).ExecuteScalar)
        End Using

    End Function


    ''' <summary>
    ''' Changes SelectionValue, ReceiverEmail and Operator for the row whose AlertDetailID equals
    ''' record.ID. JobID is not in the SET list, so it cannot be changed here.
    ''' </summary>
    Public Overrides Function UpdateAlertDetail(ByVal record As AlertDetails) As Boolean

        Dim sql As String = "UPDATE AlertDetail " &
                            "SET SelectionValue = @SelectionValue, " &
                            "ReceiverEmail = @ReceiverEmail, " &
                            "Operator = @Operator " &
                            "WHERE AlertDetailID = @ID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@SelectionValue", SqlDbType.VarChar, 255).Value = record.SelectionValue
            cmd.Parameters.Add("@ReceiverEmail", SqlDbType.VarChar, 255).Value = record.ReceiverEmail
            cmd.Parameters.Add("@Operator", SqlDbType.VarChar, 50).Value = record.AlertOperator
            ' SqlClient binds parameters by name, so the order of these Add calls does not have to
            ' follow the order in the SQL text.
            cmd.Parameters.Add("@ID", SqlDbType.Int).Value = record.ID

            conn.Open()

            ' True only when ExecuteNonQuery returns exactly 1, so an ID with no matching row
            ' gives False.
            Return (Me.ExecuteNonQuery(cmd) = 1)
        End Using

    End Function

#End Region

#Region "Connection Methods"

    ''' <summary>
    ''' With userID of zero or less, every connection record is returned. With a positive userID,
    ''' only connections used by reports in folders that one of the user's roles can reach are
    ''' returned, ordered by ConnectionType and then ServerName.
    ''' </summary>
    Public Overrides Function GetDatabaseConnections(Optional ByVal userID As Integer = 0) As List(Of DataConnectionDetails)

        Dim sql As String 'declare sql as string

        If userID > 0 Then
            ' The join path runs Connections to ReportDatabaseConnection to Reports to
            ' FolderSecurity to Roles to UserRoles. There is no DISTINCT, so a connection reached
            ' through two reports or two roles comes back once for each path.
            sql = "SELECT Connections.*" _
                & " FROM (Roles INNER JOIN (((Connections INNER JOIN ReportDatabaseConnection On Connections.ConnectionID = ReportDatabaseConnection.ConnectionID) INNER JOIN" _
                & " Reports On ReportDatabaseConnection.ReportID = Reports.ReportID) INNER JOIN FolderSecurity On Reports.FolderID = FolderSecurity.FolderID) On Roles.RoleID = FolderSecurity.RoleID) INNER JOIN" _
                & " UserRoles On Roles.RoleID = UserRoles.RoleID" _
                & " WHERE UserRoles.UserID = @UserID ORDER BY ConnectionType, ServerName"
        Else
            sql = "SELECT * FROM Connections ORDER BY ConnectionType, ServerName"
        End If

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' @UserID is added only in the filtered case, because the unfiltered SQL text has no
            ' placeholder for it.
            If userID > 0 Then
                cmd.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
            End If

            conn.Open()

            ' The list is built from the reader before the Using block disposes the connection.
            Return GetDatabaseConnectionCollectionFromReader(Me.ExecuteReader(cmd))

        End Using

    End Function

    ''' <summary>
    ''' Returns the connection record with the given ConnectionID, or Nothing when no row matches.
    ''' </summary>
    Public Overrides Function GetDatabaseConnectionByID(ByVal connectionID As Integer) As DataConnectionDetails

        Dim sql As String = "SELECT * FROM Connections WHERE ConnectionID = @ConnectionID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@ConnectionID", SqlDbType.Int).Value = connectionID

            conn.Open()

            ' SingleRow asks the provider for one row at most, and Read must succeed before
            ' GetDatabaseConnectionFromReader can take values from the current row.
            Dim reader As IDataReader = Me.ExecuteReader(cmd, CommandBehavior.SingleRow)
            If reader.Read Then
                Return GetDatabaseConnectionFromReader(reader)
            Else
                ' Callers must check for Nothing, because an unknown ID is reported this way and
                ' not as an exception.
                Return Nothing
            End If
        End Using

    End Function

    ''' <summary>
    ''' Looks up a connection record by ServerName alone. With no ORDER BY, when several records
    ''' share a server name, which one comes back is up to the database.
    ''' </summary>
    Public Overrides Function GetDatabaseConnectionByServerName(ByVal serverName As String) As DataConnectionDetails

        Dim sql As String = "SELECT * FROM Connections WHERE ServerName = @ServerName"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@ServerName", SqlDbType.VarChar).Value = serverName

            conn.Open()

            ' Only the first row is mapped; any further matches are ignored.
            Dim reader As IDataReader = Me.ExecuteReader(cmd, CommandBehavior.SingleRow)
            If reader.Read Then
                Return GetDatabaseConnectionFromReader(reader)
            Else
                Return Nothing
            End If
        End Using

    End Function

    ''' <summary>
    ''' Returns every connection record except the CrystalReport type, ordered by ServerName.
    ''' </summary>
    Public Overrides Function GetPickListConnections() As List(Of DataConnectionDetails)
        Dim sql As String 'declare sql as string
        ' A row whose ConnectionType is NULL is also left out, because NULL <> 'CrystalReport' is
        ' not true in SQL.
        sql = "SELECT * FROM Connections WHERE ConnectionType <> 'CrystalReport' ORDER BY ServerName"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text


            conn.Open()

            Return GetDatabaseConnectionCollectionFromReader(Me.ExecuteReader(cmd))

        End Using

    End Function

    ''' <summary>
    ''' Reports whether any record has this server name and connection type; whether a database name
    ''' is set is not checked.
    ''' </summary>
    Public Overrides Function DatabaseConnectionExistsInDB(ByVal connectionType As String, ByVal serverName As String) As Boolean

        Dim sql As String = "SELECT ConnectionID FROM Connections WHERE ServerName = @ServerName AND ConnectionType = @ConnectionType"

        Dim rowCount As Integer = 0

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@ServerName", SqlDbType.VarChar).Value = serverName
            cmd.Parameters.Add("@ConnectionType", SqlDbType.VarChar).Value = connectionType

            conn.Open()

            ' rowCount ends at 0 or 1, so the result is True as soon as one matching row is found.
            Dim reader As IDataReader = Me.ExecuteReader(cmd, CommandBehavior.SingleRow)
            If reader.Read Then
                rowCount += 1
            End If
            Return rowCount > 0
        End Using

    End Function
    ''' <summary>
    ''' Same check as the two-argument overload, but the database name must match too.
    ''' </summary>
    Public Overrides Function DatabaseConnectionExistsInDB(ByVal connectionType As String, ByVal serverName As String, ByVal databaseName As String) As Boolean

        ' A record stored with a blank database name holds NULL, because the insert and update
        ' methods turn blanks into NULL, and DatabaseName = @DatabaseName never matches NULL. Such
        ' records are found only by the two-argument overload.
        Dim sql As String = "SELECT ConnectionID FROM Connections WHERE ServerName = @ServerName AND ConnectionType = @ConnectionType AND DatabaseName = @DatabaseName"

        Dim rowCount As Integer = 0

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@ServerName", SqlDbType.VarChar).Value = serverName
            cmd.Parameters.Add("@ConnectionType", SqlDbType.VarChar).Value = connectionType
            cmd.Parameters.Add("@DatabaseName", SqlDbType.VarChar).Value = databaseName

            conn.Open()

            Dim reader As IDataReader = Me.ExecuteReader(cmd, CommandBehavior.SingleRow)
            If reader.Read Then
                rowCount += 1
            End If
            Return rowCount > 0
        End Using

    End Function

    Public Overrides Function InsertDatabaseConnection(ByVal databaseConnection As DataConnectionDetails) As Integer

        Dim sql As String = "INSERT INTO Connections " &
                            "([ServerName], [DatabaseName], [UserID], [Password], [DatabaseType], [ConnectionType], [ConnectString], [UseNewServer], [NewServerName], [NewDatabaseName]) " &
                            "VALUES (@ServerName, @DatabaseName, @UserID, @Password, @DatabaseType, @ConnectionType, @ConnectString, @UseNewServer, @NewServerName, @NewDatabaseName)"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@ServerName", SqlDbType.VarChar).Value = databaseConnection.ServerName

            ' Each optional text field that is empty or only whitespace is stored as NULL; for
            ' example, a DatabaseName of "  " becomes NULL, while "Sales" is stored as given.
            ' Calling Trim means these properties must not be Nothing, or a NullReferenceException
            ' is thrown. ServerName is sent unchanged and gets no such conversion.
            If databaseConnection.DatabaseName.Trim.Length > 0 Then
                cmd.Parameters.Add("@DatabaseName", SqlDbType.VarChar).Value = databaseConnection.DatabaseName
            Else
                cmd.Parameters.Add("@DatabaseName", SqlDbType.VarChar).Value = System.DBNull.Value
            End If

            If databaseConnection.UserID.Trim.Length > 0 Then
                cmd.Parameters.Add("@UserID", SqlDbType.VarChar).Value = databaseConnection.UserID
            Else
                cmd.Parameters.Add("@UserID", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If databaseConnection.Password.Trim.Length > 0 Then
                cmd.Parameters.Add("@Password", SqlDbType.VarChar).Value = databaseConnection.Password
            Else
                cmd.Parameters.Add("@Password", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If databaseConnection.DatabaseType.Trim.Length > 0 Then
                cmd.Parameters.Add("@DatabaseType", SqlDbType.VarChar).Value = databaseConnection.DatabaseType
            Else
                cmd.Parameters.Add("@DatabaseType", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If databaseConnection.ConnectionType.Trim.Length > 0 Then
                cmd.Parameters.Add("@ConnectionType", SqlDbType.VarChar).Value = databaseConnection.ConnectionType
            Else
                cmd.Parameters.Add("@ConnectionType", SqlDbType.VarChar).Value = DBNull.Value
            End If
            If databaseConnection.ConnectString.Trim.Length > 0 Then
                cmd.Parameters.Add("@ConnectString", SqlDbType.VarChar).Value = databaseConnection.ConnectString
            Else
                cmd.Parameters.Add("@ConnectString", SqlDbType.VarChar).Value = DBNull.Value
            End If
            ' The Boolean is sent as a SQL bit, so True is stored as 1 and False as 0.
            cmd.Parameters.Add("@UseNewServer", SqlDbType.Bit).Value = databaseConnection.UseNewServer
            If databaseConnection.NewServerName.Trim.Length > 0 Then
                cmd.Parameters.Add("@NewServerName", SqlDbType.VarChar).Value = databaseConnection.NewServerName
            Else
                cmd.Parameters.Add("@NewServerName", SqlDbType.VarChar).Value = DBNull.Value
            End If
            If databaseConnection.NewDatabaseName.Trim.Length > 0 Then
                cmd.Parameters.Add("@NewDatabaseName", SqlDbType.VarChar).Value = databaseConnection.NewDatabaseName
            Else
                cmd.Parameters.Add("@NewDatabaseName", SqlDbType.VarChar).Value = DBNull.Value
            End If

            conn.Open()

            Me.ExecuteNonQuery(cmd)

            ' The identity is read on conn while it is still open; CInt fails if no identity value
            ' was produced.
            Return CInt(New SqlCommand("SELECT @@IDENTITY", conn).ExecuteScalar)
        End Using

    End Function

    ''' <summary>
    ''' Overwrites every stored field of the record whose ConnectionID equals databaseConnection.ID.
    ''' Blank text fields become NULL, just as in InsertDatabaseConnection.
    ''' </summary>
    Public Overrides Function UpdateDatabaseConnection(ByVal databaseConnection As DataConnectionDetails) As Boolean

        Dim sql As String = "UPDATE Connections " &
                            "SET ServerName = @ServerName, " &
                            "DatabaseName = @DatabaseName, " &
                            "[UserID] = @UserID, " &
                            "[Password] = @Password, " &
                            "DatabaseType = @DatabaseType, " &
                            "ConnectionType = @ConnectionType, " &
                            "ConnectString = @ConnectString, " &
                            "UseNewServer = @UseNewServer, " &
                            "NewServerName = @NewServerName, " &
                            "NewDatabaseName = @NewDatabaseName " &
                            "WHERE ConnectionID = @ConnectionID"


        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@ServerName", SqlDbType.VarChar).Value = databaseConnection.ServerName
            ' The same precondition as the insert applies: each trimmed property must be
            ' non-Nothing.
            If databaseConnection.DatabaseName.Trim.Length > 0 Then
                cmd.Parameters.Add("@DatabaseName", SqlDbType.VarChar).Value = databaseConnection.DatabaseName
            Else
                cmd.Parameters.Add("@DatabaseName", SqlDbType.VarChar).Value = DBNull.Value
            End If
            If databaseConnection.UserID.Trim.Length > 0 Then
                cmd.Parameters.Add("@UserID", SqlDbType.VarChar).Value = databaseConnection.UserID
            Else
                cmd.Parameters.Add("@UserID", SqlDbType.VarChar).Value = DBNull.Value
            End If
            If databaseConnection.Password.Trim.Length > 0 Then
                cmd.Parameters.Add("@Password", SqlDbType.VarChar).Value = databaseConnection.Password
            Else
                cmd.Parameters.Add("@Password", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If databaseConnection.DatabaseType.Trim.Length > 0 Then
                cmd.Parameters.Add("@DatabaseType", SqlDbType.VarChar).Value = databaseConnection.DatabaseType
            Else
                cmd.Parameters.Add("@DatabaseType", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If databaseConnection.ConnectionType.Trim.Length > 0 Then
                cmd.Parameters.Add("@ConnectionType", SqlDbType.VarChar).Value = databaseConnection.ConnectionType
            Else
                cmd.Parameters.Add("@ConnectionType", SqlDbType.VarChar).Value = DBNull.Value
            End If
            If databaseConnection.ConnectString.Trim.Length > 0 Then
                cmd.Parameters.Add("@ConnectString", SqlDbType.VarChar).Value = databaseConnection.ConnectString
            Else
                cmd.Parameters.Add("@ConnectString", SqlDbType.VarChar).Value = DBNull.Value
            End If
            cmd.Parameters.Add("@UseNewServer", SqlDbType.Bit).Value = databaseConnection.UseNewServer
            If databaseConnection.NewServerName.Trim.Length > 0 Then
                cmd.Parameters.Add("@NewServerName", SqlDbType.VarChar).Value = databaseConnection.NewServerName
            Else
                cmd.Parameters.Add("@NewServerName", SqlDbType.VarChar).Value = DBNull.Value
            End If
            If databaseConnection.NewDatabaseName.Trim.Length > 0 Then
                cmd.Parameters.Add("@NewDatabaseName", SqlDbType.VarChar).Value = databaseConnection.NewDatabaseName
            Else
                cmd.Parameters.Add("@NewDatabaseName", SqlDbType.VarChar).Value = DBNull.Value
            End If
            ' The key parameter is added last, but it is bound by name to the WHERE clause.
            cmd.Parameters.Add("@ConnectionID", SqlDbType.Int).Value = databaseConnection.ID

            conn.Open()

            ' True only when ExecuteNonQuery returns exactly 1.
            Return (Me.ExecuteNonQuery(cmd) = 1)
        End Using
    End Function

    ''' <summary>
    ''' Changes only the stored password of one record. Unlike UpdateDatabaseConnection, a blank
    ''' Password is stored as given and not turned into NULL.
    ''' </summary>
    Public Overrides Function UpdateDatabaseConnectionPassword(ByVal ConnectionID As Integer, ByVal Password As String) As Boolean

        Dim sql As String = "UPDATE Connections " &
                            "SET [Password] = @Password " &
                            "WHERE ConnectionID = @ConnectionID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@Password", SqlDbType.VarChar).Value = Password
            cmd.Parameters.Add("@ConnectionID", SqlDbType.Int).Value = ConnectionID

            conn.Open()

            Return (Me.ExecuteNonQuery(cmd) = 1)
        End Using
    End Function

    ''' <summary>
    ''' Changes only ConnectString of one record, and stores a blank value as given.
    ''' </summary>
    Public Overrides Function UpdateDatabaseConnectionString(ByVal ConnectionID As Integer, ByVal ConnectionString As String) As Boolean

        Dim sql As String = "UPDATE Connections " & _
                            "SET ConnectString = @ConnectionString " & _
                            "WHERE ConnectionID = @ConnectionID"

        ' Because Visual Basic names are case-insensitive, the ConnectionString parameter hides
        ' the class field, and the Me. qualifier is what makes this open the provider's own
        ' database and not the string being saved.
        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@ConnectionString", SqlDbType.VarChar).Value = ConnectionString
            cmd.Parameters.Add("@ConnectionID", SqlDbType.Int).Value = ConnectionID

            conn.Open()

            Return (Me.ExecuteNonQuery(cmd) = 1)
        End Using
    End Function

    ''' <summary>
    ''' Deletes one connection record by key and returns True only when ExecuteNonQuery returns
    ''' exactly 1.
    ''' </summary>
    Public Overrides Function DeleteDatabaseConnection(ByVal connectionID As Integer) As Boolean

        Dim sql As String = "DELETE FROM Connections WHERE ConnectionID = @ConnectionID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@ConnectionID", SqlDbType.Int).Value = connectionID

            conn.Open()

            Return (Me.ExecuteNonQuery(cmd) = 1)

        End Using

    End Function

#End Region

#Region "DocumentFavorite Methods"

    ''' <summary>
    ''' Returns a user's favorites, each joined with the title, file and state of its report.
    ''' </summary>
    Public Overrides Function GetDocumentFavoriteByUserID(ByVal userID As Integer) As List(Of DocumentFavoriteDetails)

        ' The INNER JOIN drops any favorite whose DocumentID has no row in Reports, so the list
        ' can be shorter than the user's DocumentFavorite rows.
        Dim sql As String = "SELECT DocumentFavorite.*, " & _
                            "Reports.FolderID, Reports.FileName, Reports.Title, Reports.Description, " & _
                            "Reports.ReportType, Reports.Active " & _
                            "FROM DocumentFavorite " & _
                            "INNER JOIN Reports ON DocumentFavorite.DocumentID = Reports.ReportID " & _
                            "WHERE DocumentFavorite.UserID = @UserID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

            conn.Open()

            Return GetDocumentFavoriteCollectionFromReader(Me.ExecuteReader(cmd))

        End Using

    End Function

    ''' <summary>
    ''' Returns one favorite with its report fields, or Nothing when the ID matches no row or the
    ''' linked report no longer exists.
    ''' </summary>
    Public Overrides Function GetDocumentFavoriteByID(ByVal documentFavoriteID As Integer) As DocumentFavoriteDetails

        Dim sql As String = "SELECT DocumentFavorite.*, " & _
                            "Reports.FolderID, Reports.FileName, Reports.Title, Reports.Description, " & _
                            "Reports.ReportType, Reports.Active " & _
                            "FROM DocumentFavorite " & _
                            "INNER JOIN Reports ON DocumentFavorite.DocumentID = Reports.ReportID " & _
                            "WHERE documentFavoriteID = @DocumentFavoriteID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@DocumentFavoriteID", SqlDbType.Int).Value = documentFavoriteID

            conn.Open()

            ' SingleRow plus one Read maps only the first row, which fits a lookup by key.
            Dim reader As IDataReader = Me.ExecuteReader(cmd, CommandBehavior.SingleRow)
            If reader.Read Then
                Return GetDocumentFavoriteFromReader(reader)
            Else
                Return Nothing
            End If
        End Using

    End Function

    ''' <summary>
    ''' Adds a favorite only if the same user has not already marked the same document. It returns
    ''' the new DocumentFavoriteID, or 0 when the pair already exists. For example, user 5 marking
    ''' document 12 twice gets a new ID on the first call and 0 on the second.
    ''' </summary>
    Public Overrides Function InsertDocumentFavorite(ByVal documentFavorite As DocumentFavoriteDetails) As Integer

        ' The existence check runs on its own connection, and that connection is closed before the
        ' insert connection is opened.
        Dim qsql As String = "SELECT * FROM DocumentFavorite WHERE " & _
                        "DocumentID = @DocumentID AND " & _
                        "UserID = @UserID"
        Dim rowCount As Integer = 0
        Using qconn As New SqlConnection(Me.connectionString)
            Dim qcmd As New SqlCommand(qsql, qconn)
            qcmd.CommandType = CommandType.Text
            ' Add Parameters
            qcmd.Parameters.Add("@DocumentID", SqlDbType.Int).Value = documentFavorite.DocumentID
            qcmd.Parameters.Add("@UserID", SqlDbType.Int).Value = documentFavorite.UserID

            qconn.Open()
            Dim reader As IDataReader = Me.ExecuteReader(qcmd, CommandBehavior.SingleRow)
            If reader.Read Then
                rowCount += 1
            End If
        End Using
        ' rowCount is 0 or 1 here, so zero means the pair was not found.
        If rowCount = 0 Then


            Dim sql As String = "INSERT INTO DocumentFavorite(DocumentID, UserID) " & _
                                "VALUES (@DocumentID, @UserID)"

            Using conn As New SqlConnection(Me.connectionString)
                Dim cmd As New SqlCommand(sql, conn)
                cmd.CommandType = CommandType.Text

                ' Add Parameters
                cmd.Parameters.Add("@DocumentID", SqlDbType.Int).Value = documentFavorite.DocumentID
                cmd.Parameters.Add("@UserID", SqlDbType.Int).Value = documentFavorite.UserID

                conn.Open()

                Me.ExecuteNonQuery(cmd)

                Return CInt(New SqlCommand("SELECT @@IDENTITY", conn).ExecuteScalar)
            End Using
        Else
            ' 0 tells the caller the favorite was already there; it is not a real key.
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Deletes one favorite by key and returns True only when ExecuteNonQuery returns exactly 1.
    ''' </summary>
    Public Overrides Function DeleteDocumentFavoriteByID(ByVal documentFavoriteID As Integer) As Boolean

        Dim sql As String = "DELETE FROM DocumentFavorite WHERE DocumentFavoriteID = @DocumentFavoriteID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@DocumentFavoriteID", SqlDbType.Int).Value = documentFavoriteID

            conn.Open()

            Return (Me.ExecuteNonQuery(cmd) = 1)

        End Using

    End Function

    ''' <summary>
    ''' Clears all favorites of a user and returns True when ExecuteNonQuery returns any positive
    ''' number; a user with no favorites gives False.
    ''' </summary>
    Public Overrides Function DeleteDocumentFavoriteByUserID(ByVal userID As Integer) As Boolean

        Dim sql As String = "DELETE FROM DocumentFavorite WHERE UserID = @UserID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

            conn.Open()

            Return (Me.ExecuteNonQuery(cmd) > 0)

        End Using

    End Function

    ''' <summary>
    ''' Removes a document from every user's favorites and returns True when ExecuteNonQuery returns
    ''' any positive number.
    ''' </summary>
    Public Overrides Function DeleteDocumentFavoriteByDocumentID(ByVal documentID As Integer) As Boolean

        Dim sql As String = "DELETE FROM DocumentFavorite WHERE DocumentID = @DocumentID"

        Using conn As New SqlConnection(Me.connectionString)
            Dim cmd As New SqlCommand(sql, conn)
            cmd.CommandType = CommandType.Text

            ' Add Parameters
            cmd.Parameters.Add("@DocumentID", SqlDbType.Int).Value = documentID

            conn.Open()

            Return (Me.ExecuteNonQuery(cmd) > 0)

        End Using

    End Function

#End Region

End Class
End Namespace
