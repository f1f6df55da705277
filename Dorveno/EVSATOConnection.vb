' Keeps one row of the Connections table in memory and reads and writes it through SQLHelper. An
' instance is filled from constructor arguments, or by looking up a row by ConnectionID or by
' ServerName. UpdateDB and InsertIntoDB then write all fields back in one SQL statement built from
' the current values. The shared members act on the table directly, by server name or ID, without
' an instance. Every string field starts as an empty string, so a NULL column leaves its property
' empty rather than Nothing, except where the loaders substitute a fixed default.
Imports Encryption

Public Class EVSATOConnection

    ''' <summary>
    ''' Stays 0 until it is set or a row is loaded. UpdateDB uses it in its WHERE clause, so an
    ''' instance that was never loaded or given an ID targets only a row whose ConnectionID is 0.
    ''' </summary>
    Private _ConnectionID As Integer = 0
    Private _ServerName As String = ""
    Private _DatabaseName As String = ""
    Private _UserId As String = ""
    Private _Password As String = ""
    Private _DatabaseType As String = ""
    Private _ConnectionType As String = ""
    Private _ConnectString As String = ""
    ''' <summary>
    ''' These three values are only carried and persisted by this class; nothing here switches to
    ''' the new server or database names.
    ''' </summary>
    Private _useNewServer As Boolean = False
    Private _newServerName As String = ""
    Private _newDatabaseName As String = ""

    Public Property ConnectionID() As Integer
        Get
            Return _ConnectionID
        End Get
        Set(ByVal Value As Integer)
            _ConnectionID = Value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            Return _ServerName
        End Get
        Set(ByVal Value As String)
            _ServerName = Value
        End Set
    End Property

    ''' <summary>
    ''' Display label for the connection. For example, server Sales with ConnectionType
    ''' "ConnectString" yields "Sales (connection string)"; any other type yields just "Sales".
    ''' </summary>
    Public ReadOnly Property DynamicParameterListName() As String
        Get
            If Me.ConnectionType = "ConnectString" Then
                Return _ServerName + " (connection string)"
            Else
                Return _ServerName
            End If
        End Get
    End Property


    Public Property DatabaseName() As String
        Get
            Return _DatabaseName
        End Get
        Set(ByVal Value As String)
            _DatabaseName = Value
        End Set
    End Property

    Public Property UserId() As String
        Get
            Return _UserId
        End Get
        Set(ByVal Value As String)
            _UserId = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property

    Public Property ConnectionType() As String
        Get
            Return _ConnectionType
        End Get
        Set(ByVal Value As String)
            _ConnectionType = Value
        End Set
    End Property

    Public Property DatabaseType() As String
        Get
            Return _DatabaseType
        End Get
        Set(ByVal Value As String)
            _DatabaseType = Value
        End Set
    End Property

    Public Property ConnectString() As String
        Get
            Return _ConnectString
        End Get
        Set(ByVal Value As String)
            _ConnectString = Value
        End Set
    End Property

    Public Property UseNewServer() As Boolean
        Get
            Return _useNewServer
        End Get
        Set(ByVal Value As Boolean)
            _useNewServer = Value
        End Set
    End Property

    Public Property NewServerName() As String
        Get
            Return _newServerName
        End Get
        Set(ByVal Value As String)
            _newServerName = Value
        End Set
    End Property

    Public Property NewDatabaseName() As String
        Get
            Return _newDatabaseName
        End Get
        Set(ByVal Value As String)
            _newDatabaseName = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds an instance purely in memory. ConnectString, DatabaseType and the three new-server
    ''' fields keep their empty or False defaults.
    ''' </summary>
    Public Sub New(ByVal ConnectionID As Integer, ByVal ConnectionType As String, ByVal ServerName As String, ByVal DatabaseName As String, ByVal UserId As String, ByVal Password As String)
        _ConnectionID = ConnectionID
        _ConnectionType = ConnectionType
        _ServerName = ServerName
        _DatabaseName = DatabaseName
        _UserId = UserId
        _Password = Password
    End Sub

    ''' <summary>
    ''' Full in-memory form, used by EVSATOConnectionCollection.Add for rows read in GetFromDB.
    ''' DatabaseType is not a parameter, so it stays empty here.
    ''' </summary>
    Public Sub New(ByVal ConnectionID As Integer, ByVal ConnectionType As String, ByVal ServerName As String, ByVal DatabaseName As String, ByVal UserId As String, ByVal Password As String, ByVal ConnectString As String, ByVal UseNewServer As Boolean, ByVal NewServerName As String, ByVal NewDatabaseName As String)
        _ConnectionID = ConnectionID
        _ConnectionType = ConnectionType
        _ServerName = ServerName
        _DatabaseName = DatabaseName
        _UserId = UserId
        _Password = Password
        _ConnectString = ConnectString
        _useNewServer = UseNewServer
        _newServerName = NewServerName
        _newDatabaseName = NewDatabaseName
    End Sub

    ''' <summary>
    ''' Loads the row with this ConnectionID. If no row matches, nothing is assigned, and even
    ''' _ConnectionID stays 0 instead of taking the requested value.
    ''' </summary>
    Public Sub New(ByVal ConnectionID As Integer)
        Dim dr As OleDb.OleDbDataReader
        Dim sqlSelect As String = "SELECT * FROM Connections WHERE ConnectionID = " & ConnectionID

        dr = SQLHelper.GetDataReader(sqlSelect)
        ' Only the first matching row is read.
        If dr.Read() Then
            _ConnectionID = ConnectionID
            _ServerName = dr("ServerName").ToString()
            ' Each nullable column is checked with IsDBNull, so a NULL leaves the field's
            ' empty-string default in place.
            If Not dr.IsDBNull(dr.GetOrdinal("DatabaseName")) Then
                _DatabaseName = dr("DatabaseName").ToString()
            End If
            ' The ordinal is looked up as "UserID" but the value is read as "UserId".
            ' OleDbDataReader falls back to a case-insensitive name match, so both reach the same
            ' column.
            If Not dr.IsDBNull(dr.GetOrdinal("UserID")) Then
                _UserId = dr("UserId").ToString()
            End If
            If Not dr.IsDBNull(dr.GetOrdinal("Password")) Then
                _Password = dr("Password").ToString()
            End If
            ' A NULL ConnectionType is read as "CrystalReport", the same value that the
            ' collection's pick-list query filters out.
            If dr.IsDBNull(dr.GetOrdinal("ConnectionType")) Then
                _ConnectionType = "CrystalReport"
            Else
                _ConnectionType = dr("ConnectionType").ToString()
            End If
            If dr.IsDBNull(dr.GetOrdinal("DatabaseType")) Then
                _DatabaseType = "Unknown"
            Else
                _DatabaseType = dr("DatabaseType").ToString()
            End If
            If Not dr.IsDBNull(dr.GetOrdinal("ConnectString")) Then
                _ConnectString = dr("ConnectString").ToString()
            End If
            If Not dr.IsDBNull(dr.GetOrdinal("UseNewServer")) Then
                ' The Object value is converted to Boolean by late binding, so a numeric column
                ' also works: 0 gives False and any other number gives True.
                _useNewServer = dr("UseNewServer")
            End If
            If Not dr.IsDBNull(dr.GetOrdinal("NewServerName")) Then
                _newServerName = dr("NewServerName").ToString()
            End If
            If Not dr.IsDBNull(dr.GetOrdinal("NewDatabaseName")) Then
                _newDatabaseName = dr("NewDatabaseName").ToString()
            End If
        End If
        dr.Close()
    End Sub

    ''' <summary>
    ''' Looks up the first row with this server name. _ServerName is kept even when no row is found,
    ''' unlike the ID constructor. DatabaseName, UserID, Password and ConnectString are read without
    ''' NULL checks; DBNull.ToString turns a NULL into an empty string.
    ''' </summary>
    Public Sub New(ByVal ServerName As String)
        _ServerName = ServerName

        Dim sql As New System.Text.StringBuilder
        sql.Append("SELECT * FROM Connections WHERE ServerName = ")
        ' No quotes are written around this value here, so the text that FormatStringForSQL
        ' returns is used as the complete SQL value.
        sql.Append(DBColumnData.FormatStringForSQL(ServerName))
        Dim dr As OleDb.OleDbDataReader
        dr = SQLHelper.GetDataReader(sql.ToString())
        If dr.Read() Then
            _DatabaseName = dr("DatabaseName").ToString()
            _UserId = dr("UserID").ToString()
            _Password = dr("Password").ToString()
            If dr.IsDBNull(dr.GetOrdinal("ConnectionType")) Then
                _ConnectionType = "CrystalReport"
            Else
                _ConnectionType = dr("ConnectionType").ToString()
            End If
            If dr.IsDBNull(dr.GetOrdinal("DatabaseType")) Then
                _DatabaseType = "Unknown"
            Else
                _DatabaseType = dr("DatabaseType").ToString()
            End If
            _ConnectString = dr("ConnectString").ToString()
            If Not dr.IsDBNull(dr.GetOrdinal("UseNewServer")) Then
                _useNewServer = dr("UseNewServer")
            End If
            If Not dr.IsDBNull(dr.GetOrdinal("NewServerName")) Then
                _newServerName = dr("NewServerName").ToString()
            End If
            If Not dr.IsDBNull(dr.GetOrdinal("NewDatabaseName")) Then
                _newDatabaseName = dr("NewDatabaseName").ToString()
            End If
        End If
        dr.Close()
    End Sub

    ''' <summary>
    ''' Rewrites every column of the row identified by _ConnectionID from the current fields. A
    ''' field left at its default overwrites whatever the row held, so load or set every property
    ''' before calling this. ConnectionID itself is never changed.
    ''' </summary>
    Public Sub UpdateDB()
        Dim sqlUpdate As New System.Text.StringBuilder
        sqlUpdate.Append("UPDATE Connections SET ")
        sqlUpdate.Append("ServerName = ")
        sqlUpdate.Append(DBColumnData.FormatStringForSQL(_ServerName))
        sqlUpdate.Append(", ConnectionType = ")
        sqlUpdate.Append(DBColumnData.FormatStringForSQL(_ConnectionType))
        sqlUpdate.Append(", [UserID] = ")
        sqlUpdate.Append(DBColumnData.FormatStringForSQL(_UserId))
        sqlUpdate.Append(", [Password] = ")
        sqlUpdate.Append(DBColumnData.FormatStringForSQL(_Password))
        sqlUpdate.Append(", [DatabaseName] = ")
        sqlUpdate.Append(DBColumnData.FormatStringForSQL(_DatabaseName))
        sqlUpdate.Append(", [DatabaseType] = ")
        sqlUpdate.Append(DBColumnData.FormatStringForSQL(_DatabaseType))
        sqlUpdate.Append(", [ConnectString] = ")
        sqlUpdate.Append(DBColumnData.FormatStringForSQL(_ConnectString))
        sqlUpdate.Append(", [UseNewServer] = ")
        ' This flag uses FormatBoolean, not the string formatter used for every other column.
        sqlUpdate.Append(DBColumnData.FormatBoolean(_useNewServer))
        sqlUpdate.Append(", [NewServerName] = ")
        sqlUpdate.Append(DBColumnData.FormatStringForSQL(_newServerName))
        sqlUpdate.Append(", [NewDatabaseName] = ")
        sqlUpdate.Append(DBColumnData.FormatStringForSQL(_newDatabaseName))

        sqlUpdate.Append(" WHERE ConnectionID = ")
        ' Append(Integer) writes the ID as decimal digits; for example, 42 ends the statement with
        ' "WHERE ConnectionID = 42".
        sqlUpdate.Append(_ConnectionID)

        SQLHelper.ExecuteSQLCommand(sqlUpdate.ToString())
    End Sub

    ''' <summary>
    ''' Changes only the Password column of the given row and ignores this instance's fields, so the
    ''' object's own _Password is not updated. Single quotes are doubled inside the literal: ab'c is
    ''' written as 'ab''c'.
    ''' </summary>
    Public Sub UpdatePassword(ByVal ConnectionID As Integer, ByVal Password As String)
        Dim sqlUpdate As String = "UPDATE Connections SET [Password] = '" & Replace(Password, "'", "''") & "' WHERE ConnectionID = " & ConnectionID
        SQLHelper.ExecuteSQLCommand(sqlUpdate)
    End Sub

    ''' <summary>
    ''' Same pattern as UpdatePassword, but for the ConnectString column; the instance's
    ''' _ConnectString is left as it was.
    ''' </summary>
    Public Sub UpdateConnectionString(ByVal ConnectionID As Integer, ByVal ConnectionString As String)
        Dim sqlUpdate As String = "UPDATE Connections SET ConnectString = '" & Replace(ConnectionString, "'", "''") & "' WHERE ConnectionID = " & ConnectionID
        SQLHelper.ExecuteSQLCommand(sqlUpdate)
    End Sub

    ''' <summary>
    ''' Adds a new row from the current fields. ConnectionID is not in the column list, so the row's
    ''' ID comes from the database and _ConnectionID is not updated to it. UpdateDB on this same
    ''' instance afterwards would still target the old value.
    ''' </summary>
    Public Sub InsertIntoDB()
        Dim sqlInsertClause As New System.Text.StringBuilder
        sqlInsertClause.Append("INSERT INTO Connections ([ServerName], [UserID], [Password], ")
        sqlInsertClause.Append("[DatabaseName], [DatabaseType], [ConnectionType], [ConnectString], [UseNewServer], [NewServerName], [NewDatabaseName])")
        sqlInsertClause.Append("VALUES (")
        sqlInsertClause.Append(DBColumnData.FormatStringForSQL(_ServerName))
        sqlInsertClause.Append(", ")
        sqlInsertClause.Append(DBColumnData.FormatStringForSQL(_UserId))
        sqlInsertClause.Append(", ")
        sqlInsertClause.Append(DBColumnData.FormatStringForSQL(_Password))
        sqlInsertClause.Append(", ")
        sqlInsertClause.Append(DBColumnData.FormatStringForSQL(_DatabaseName))
        sqlInsertClause.Append(", ")
        sqlInsertClause.Append(DBColumnData.FormatStringForSQL(_DatabaseType))
        sqlInsertClause.Append(", ")
        sqlInsertClause.Append(DBColumnData.FormatStringForSQL(_ConnectionType))
        sqlInsertClause.Append(", ")
        sqlInsertClause.Append(DBColumnData.FormatStringForSQL(_ConnectString))
        sqlInsertClause.Append(", ")
        sqlInsertClause.Append(DBColumnData.FormatBoolean(_useNewServer))
        sqlInsertClause.Append(", ")
        sqlInsertClause.Append(DBColumnData.FormatStringForSQL(_newServerName))
        sqlInsertClause.Append(", ")
        sqlInsertClause.Append(DBColumnData.FormatStringForSQL(_newDatabaseName))
        sqlInsertClause.Append(")")

        SQLHelper.ExecuteSQLCommand(sqlInsertClause.ToString())
    End Sub

    ''' <summary>
    ''' Sets UserID and Password on every row with this server name, whatever its ConnectionType or
    ''' DatabaseName, because the WHERE clause matches on ServerName alone.
    ''' </summary>
    Public Shared Sub UpdateDB(ByVal ServerName As String, ByVal UserId As String, ByVal Password As String)
        Dim sqlUpdateClause As New System.Text.StringBuilder
        sqlUpdateClause.Append("UPDATE Connections SET [UserID] = '")
        sqlUpdateClause.Append(Replace(UserId, "'", "''"))
        sqlUpdateClause.Append("', [Password] = '")
        sqlUpdateClause.Append(Replace(Password, "'", "''"))
        sqlUpdateClause.Append("' WHERE [ServerName] = '")
        sqlUpdateClause.Append(Replace(ServerName, "'", "''"))
        sqlUpdateClause.Append("'")

        SQLHelper.ExecuteSQLCommand(sqlUpdateClause.ToString())
    End Sub

    ''' <summary>
    ''' Removes the row by ID; no instance state is involved.
    ''' </summary>
    Public Shared Sub DeleteFromDB(ByVal ConnectionID As Integer)
        Dim sqlDeleteClause As String = "DELETE FROM Connections WHERE ConnectionID = " & ConnectionID
        SQLHelper.ExecuteSQLCommand(sqlDeleteClause)
    End Sub

    ''' <summary>
    ''' Inserts only the server, user and password; every other column gets whatever the table
    ''' supplies. If ConnectionType and DatabaseType are left NULL, both instance constructors read
    ''' them back as "CrystalReport" and "Unknown".
    ''' </summary>
    Public Shared Sub InsertIntoDB(ByVal ServerName As String, ByVal UserId As String, ByVal Password As String)
        Dim sqlInsertClause As New System.Text.StringBuilder
        sqlInsertClause.Append("INSERT INTO Connections ([ServerName], [UserID], [Password]) ")
        sqlInsertClause.Append("VALUES ('")
        sqlInsertClause.Append(Replace(ServerName, "'", "''"))
        sqlInsertClause.Append("', '")
        sqlInsertClause.Append(Replace(UserId, "'", "''"))
        sqlInsertClause.Append("', '")
        sqlInsertClause.Append(Replace(Password, "'", "''"))
        sqlInsertClause.Append("')")
        SQLHelper.ExecuteSQLCommand(sqlInsertClause.ToString())
    End Sub

    ''' <summary>
    ''' Returns True when at least one row matches all three values; HasRows is checked without
    ''' reading, so duplicates also give True. A row with a NULL DatabaseName never matches, even
    ''' when an empty string is passed, because NULL = '' is not true in SQL.
    ''' </summary>
    Public Shared Function ExistsInDB(ByVal ConnectionType As String, ByVal ServerName As String, ByVal DatabaseName As String) As Boolean
        Dim dr As OleDb.OleDbDataReader
        Dim sqlSelect As String = "SELECT ConnectionID FROM Connections WHERE ServerName = '" & Replace(ServerName, "'", "''") & "' AND ConnectionType = '" & Replace(ConnectionType, "'", "''") & "' AND DatabaseName = '" & Replace(DatabaseName, "'", "''") & "'"
        Dim found As Boolean = False

        dr = SQLHelper.GetDataReader(sqlSelect)
        If dr.HasRows Then
            found = True
        End If
        dr.Close()

        Return (found)
    End Function

    ''' <summary>
    ''' Same test without the database name, so any database on that server and connection type
    ''' counts.
    ''' </summary>
    Public Shared Function ExistsInDB(ByVal ConnectionType As String, ByVal ServerName As String) As Boolean
        Dim dr As OleDb.OleDbDataReader
        Dim sqlSelect As String = "SELECT ConnectionID FROM Connections WHERE ServerName = '" & Replace(ServerName, "'", "''") & "' AND ConnectionType = '" & Replace(ConnectionType, "'", "''") & "'"
        Dim found As Boolean = False

        dr = SQLHelper.GetDataReader(sqlSelect)
        If dr.HasRows Then
            found = True
        End If
        dr.Close()

        Return (found)
    End Function

    ''' <summary>
    ''' Matches on server name alone, across every connection type.
    ''' </summary>
    Public Shared Function ExistsInDB(ByVal ServerName As String) As Boolean
        Dim dr As OleDb.OleDbDataReader
        Dim sqlSelect As String = "SELECT ConnectionID FROM Connections WHERE ServerName = '" & Replace(ServerName, "'", "''") & "'"
        Dim found As Boolean = False

        dr = SQLHelper.GetDataReader(sqlSelect)
        If dr.HasRows Then
            found = True
        End If
        dr.Close()

        Return (found)
    End Function

End Class
