''' <summary>
''' Holds EVSATOConnection objects in a Hashtable keyed by an upper-cased
''' "ConnectionType_ServerName[_DatabaseName]" string. The table is filled from the Connections
''' table by GetFromDB or GetPickListConnectionsFromDB, both going through Add. Add skips any
''' connection whose key is already present, so the first row read for a key wins and the loading
''' query's order decides which one that is. Lookups upper-case the given key, so they are
''' case-insensitive for a caller that builds the same key. Enumeration follows the Hashtable's own
''' order, not the query order.
''' </summary>
Public Class EVSATOConnectionCollection
    Implements System.Collections.IEnumerable
    Implements System.Collections.ICollection

    Private m_Connections As Hashtable = New Hashtable()
    ''' <summary>
    ''' Holds the key computed by the most recent Add call, whether or not that connection was
    ''' stored. It is shared scratch state, not a value for each item.
    ''' </summary>
    Public Property HashKey() As String

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Upper-cases the key before the lookup. An absent key returns Nothing, because Hashtable's
    ''' indexer returns Nothing for it; a Nothing key throws on ToUpper.
    ''' </summary>
    Default Public ReadOnly Property Connection(ByVal HashKey As String) As EVSATOConnection
        Get
            Return CType(Me.m_Connections.Item(HashKey.ToUpper()), EVSATOConnection)
        End Get
    End Property

    Public ReadOnly Property Contains(ByVal HashKey As String) As Boolean
        Get
            ' Unlike the indexer, a Nothing key gives False instead of throwing.
            If HashKey Is Nothing Then Return (False)
            Return (Me.m_Connections.Contains(HashKey.ToUpper()))
        End Get
    End Property

    Public Sub Add(ByVal ConnectionID As Integer, ByVal ConnectionType As String, ByVal ServerName As String, ByVal DatabaseName As String, ByVal UserId As String, ByVal Password As String)
        Dim connection As EVSATOConnection = New EVSATOConnection(ConnectionID, ConnectionType, ServerName, DatabaseName, UserId, Password)
        ' Trim makes an all-space database name count as empty. For example, type Sql, server Srv1
        ' and database Db give the key "SQL_SRV1_DB"; with database "  " the key is "SQL_SRV1".
        If connection.DatabaseName.Trim.Length > 0 Then
            Me.HashKey = connection.ConnectionType & "_" & connection.ServerName & "_" & connection.DatabaseName
        Else
            Me.HashKey = connection.ConnectionType & "_" & connection.ServerName
        End If
        ' A duplicate key is skipped without replacing the stored entry and without raising
        ' Hashtable's duplicate-key exception.
        If Me.m_Connections.ContainsKey(Me.HashKey.ToUpper()) = False Then Me.m_Connections.Add(Me.HashKey.ToUpper(), connection)
    End Sub

    Public Sub Add(ByVal ConnectionID As Integer, ByVal ConnectionType As String, ByVal ServerName As String, ByVal DatabaseName As String, ByVal UserId As String, ByVal Password As String, ByVal ConnectString As String, ByVal UseNewServer As Boolean, ByVal NewServerName As String, ByVal NewDatabaseName As String)
        Dim connection As EVSATOConnection = New EVSATOConnection(ConnectionID, ConnectionType, ServerName, DatabaseName, UserId, Password, ConnectString, UseNewServer, NewServerName, NewDatabaseName)
        If connection.DatabaseName.Trim.Length > 0 Then
            Me.HashKey = connection.ConnectionType & "_" & connection.ServerName & "_" & connection.DatabaseName
        Else
            Me.HashKey = connection.ConnectionType & "_" & connection.ServerName
        End If
        If Me.m_Connections.ContainsKey(Me.HashKey.ToUpper()) = False Then Me.m_Connections.Add(Me.HashKey.ToUpper(), connection)
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return (Me.m_Connections.Values.GetEnumerator())
    End Function

    ''' <summary>
    ''' Loads every connection and adds it to any entries already held; the collection is not
    ''' cleared first. The four optional columns are NULL-checked, and the rest go through ToString,
    ''' so a NULL there becomes an empty string.
    ''' </summary>
    Public Sub GetFromDB()
        Dim dr As OleDb.OleDbDataReader
        Dim sqlSelect As String = "SELECT * FROM Connections ORDER BY ConnectionType, ServerName"

        dr = SQLHelper.GetDataReader(sqlSelect)
        While dr.Read()
            Dim connectString As String = ""
            Dim useNewServer As Boolean = False
            Dim newDatabaseName As String = ""
            Dim newServerName As String = ""
            If Not IsDBNull(dr("ConnectString")) Then connectString = dr("ConnectString").ToString
            If Not IsDBNull(dr("UseNewServer")) Then useNewServer = dr("UseNewServer")
            If Not IsDBNull(dr("NewServerName")) Then newServerName = dr("NewServerName").ToString
            If Not IsDBNull(dr("NewDatabaseName")) Then newDatabaseName = dr("NewDatabaseName").ToString

            Me.Add(CInt(dr("ConnectionID")), dr("ConnectionType").ToString, dr("ServerName").ToString, dr("DatabaseName").ToString, dr("UserID").ToString, dr("Password").ToString, connectString, useNewServer, newServerName, newDatabaseName)
        End While
        dr.Close()

    End Sub

    ''' <summary>
    ''' Loads only rows whose ConnectionType is not "CrystalReport", using the six-argument Add, so
    ''' ConnectString and the new-server fields stay at their defaults. Rows with a NULL
    ''' ConnectionType are excluded as well, because &lt;&gt; against NULL is not true in SQL.
    ''' </summary>
    Public Sub GetPickListConnectionsFromDB()
        Dim dr As OleDb.OleDbDataReader
        Dim sqlSelect As String = "SELECT * FROM Connections WHERE ConnectionType <> 'CrystalReport' ORDER BY ServerName"

        dr = SQLHelper.GetDataReader(sqlSelect)
        While dr.Read()
            Me.Add(CInt(dr("ConnectionID")), dr("ConnectionType").ToString, dr("ServerName").ToString, dr("DatabaseName").ToString, dr("UserID").ToString, dr("Password").ToString)
        End While
        dr.Close()

    End Sub

#Region " ICollection "

    ''' <summary>
    ''' Always throws, so any code that copies through ICollection.CopyTo fails on this collection;
    ''' enumerate it instead.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Throw (New Exception("This method is not supported in this implementation"))
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return (Me.m_Connections.Count)
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            ' Synchronization follows the inner Hashtable.
            Return (Me.m_Connections.IsSynchronized)
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return (Me.m_Connections.SyncRoot)
        End Get
    End Property

#End Region

End Class
