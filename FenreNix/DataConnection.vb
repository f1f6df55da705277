' Loads stored database connection definitions and turns them into connection strings for OLE DB
' or ODBC. Reads go through the shared cache: each select builds a key that starts with
' "dataConnection", returns a cached value when caching is enabled and the key is present, and
' otherwise asks SiteProvider.GeneralData and caches the result. Every insert, update and delete
' purges with that same "dataConnection" stem, so later reads fetch fresh rows. BuildConnectString
' and GetProviderType both start from GetDatabaseConnectionByID and branch on ConnectionType and
' DatabaseType.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text
Imports System.Web
Imports Dorveno.Common
Imports JalnoNix

<global.System.ComponentModel.DataObject(True)> _
Public Class DataConnection
    Inherits RSBase
#Region "Variables"
    ''' <summary>
    ''' All string fields start as empty strings, so a DataConnection built with the parameterless
    ''' constructor returns "" rather than Nothing until a value is set.
    ''' </summary>
    Private _ServerName As String = ""
	Private _DatabaseName As String = ""
	Private _UserID As String = ""
	Private _Password As String = ""
	Private _DatabaseType As String = ""
    Private _ConnectionType As String = ""
    Private _ConnectString As String = ""
    ''' <summary>
    ''' UseNewServer, NewServerName and NewDatabaseName are only stored and copied to and from
    ''' DataConnectionDetails in this class; BuildConnectString never reads them.
    ''' </summary>
    Private _UseNewServer As Boolean = False
	Private _NewServerName As String = ""
    Private _NewDatabaseName As String = ""
#End Region

#Region " Class Properties Added by CodeSmith "

    Public Property ServerName() As String
        Get
            Return _ServerName
        End Get
        Set(ByVal value As String)
            _ServerName = value
        End Set
    End Property

    Public Property DatabaseName() As String
        Get
            Return _DatabaseName
        End Get
        Set(ByVal value As String)
            _DatabaseName = value
        End Set
    End Property

    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    Public Property DatabaseType() As String
        Get
            Return _DatabaseType
        End Get
        Set(ByVal value As String)
            _DatabaseType = value
        End Set
    End Property

    Public Property ConnectionType() As String
        Get
            Return _ConnectionType
        End Get
        Set(ByVal value As String)
            _ConnectionType = value
        End Set
    End Property

    Public Property ConnectString() As String
        Get
            Return _ConnectString
        End Get
        Set(ByVal value As String)
            _ConnectString = value
        End Set
    End Property

    Public Property UseNewServer() As Boolean
        Get
            Return _UseNewServer
        End Get
        Set(ByVal value As Boolean)
            _UseNewServer = value
        End Set
    End Property

    Public Property NewServerName() As String
        Get
            Return _NewServerName
        End Get
        Set(ByVal value As String)
            _NewServerName = value
        End Set
    End Property

    Public Property NewDatabaseName() As String
        Get
            Return _NewDatabaseName
        End Get
        Set(ByVal value As String)
            _NewDatabaseName = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Gives a display name that marks raw connection-string entries. For example, ServerName
    ''' "SRV1" with ConnectionType "ConnectString" yields "SRV1 (connection string)", while any
    ''' other ConnectionType yields just "SRV1".
    ''' </summary>
    Public ReadOnly Property DynamicParameterListName() As String
        Get
            Dim name As String
            If ConnectionType = "ConnectString" Then
                name = ServerName & " (connection string)"
            Else
                name = ServerName
            End If
            Return name
        End Get
    End Property

#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ByVal ConnectionID As Integer, ByVal ServerName As String, ByVal DatabaseName As String, ByVal UserID As String, _
                ByVal Password As String, ByVal DatabaseType As String, ByVal ConnectionType As String, ByVal ConnectString As String, ByVal UseNewServer As Boolean, ByVal NewServerName As String, ByVal NewDatabaseName As String)
        Me.ID = ConnectionID
        Me.ServerName = ServerName
        Me.DatabaseName = DatabaseName
        Me.UserID = UserID
        Me.Password = Password
        Me.DatabaseType = DatabaseType
        Me.ConnectionType = ConnectionType
        Me.ConnectString = ConnectString
        Me.UseNewServer = UseNewServer
        Me.NewServerName = NewServerName
        Me.NewDatabaseName = NewDatabaseName
    End Sub

#End Region

#Region " BuildConnectString "

    ''' <summary>
    ''' Returns String.Empty when the ID resolves to no connection, and also when DatabaseType
    ''' matches no Case, because the builder then stays empty. Callers cannot tell these two cases
    ''' apart from the result.
    ''' </summary>
    Public Shared Function BuildConnectString(ByVal connectionID As Integer) As String
        Dim connect As String
        Dim dc As DataConnection

        dc = GetDatabaseConnectionByID(connectionID)
        Dim connString As New StringBuilder
        If dc IsNot Nothing Then
            ' A "ConnectString" entry is used as stored, and DatabaseType is ignored. Under
            ' encryption the whole string is decrypted, not just a password.
            If (dc.ConnectionType = "ConnectString") Then
                ' When the EncryptPasswords setting is on, stored secrets go through
                ' Crypto.DecryptData. Values saved through the update methods must therefore
                ' already be in whichever form this setting expects.
                If Utilities.GetDorvenoConfigBooleanValue("EncryptPasswords", "0") Then
                    connString.Append(Crypto.DecryptData(dc.ConnectString))
                Else
                    connString.Append(dc.ConnectString)
                End If
            Else
                Select Case dc.DatabaseType
                    ' Example with ServerName "db01", DatabaseName "Sales", UserID "rpt" and
                    ' password "p": "Provider=SQLOLEDB.1;Data Source=db01;initial
                    ' catalog=Sales;User ID=rpt;Password=p;".
                    Case "SQLServer"
                        connString.Append("Provider=SQLOLEDB.1;Data Source=")
                        connString.Append(dc.ServerName)
                        connString.Append(";initial catalog=")
                        connString.Append(dc.DatabaseName)
                        connString.Append(";User ID=")
                        connString.Append(dc.UserID)
                        connString.Append(";Password=")
                        If Utilities.GetDorvenoConfigBooleanValue("EncryptPasswords", "0") Then
                            connString.Append(Crypto.DecryptData(dc.Password))
                        Else
                            connString.Append(dc.Password)
                        End If
                        connString.Append(";")

                    ' For Access, DatabaseName is the Data Source, and ServerName and the
                    ' credentials are not used. The provider depends on process bitness: ACE 12.0
                    ' in a 64-bit process, Jet 4.0 otherwise.
                    Case "Access"
                        If Environment.Is64BitProcess Then
                            connString.Append("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=")
                            connString.Append(dc.DatabaseName)
                            connString.Append(";Persist Security Info=False;")
                        Else
                            connString.Append("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=")
                            connString.Append(dc.DatabaseName)
                            connString.Append(";")
                        End If

                    ' For Oracle, ServerName is the Data Source and DatabaseName is not used. Only
                    ' the provider part differs between 64-bit and 32-bit processes.
                    Case "Oracle"
                        If Environment.Is64BitProcess Then
                            connString.Append("Provider=OraOLEDB.Oracle;Data Source=")
                            connString.Append(dc.ServerName)
                            connString.Append(";User ID=")
                            connString.Append(dc.UserID)
                            connString.Append(";Password=")
                            If Utilities.GetDorvenoConfigBooleanValue("EncryptPasswords", "0") Then
                                connString.Append(Crypto.DecryptData(dc.Password))
                            Else
                                connString.Append(dc.Password)
                            End If
                            connString.Append(";")
                        Else
                            connString.Append("Provider=MSDAORA;Driver=Microsoft ODBC for Oracle;Data Source=")
                            connString.Append(dc.ServerName)
                            connString.Append(";User ID=")
                            connString.Append(dc.UserID)
                            connString.Append(";Password=")
                            If Utilities.GetDorvenoConfigBooleanValue("EncryptPasswords", "0") Then
                                connString.Append(Crypto.DecryptData(dc.Password))
                            Else
                                connString.Append(dc.Password)
                            End If
                            connString.Append(";")
                        End If
                    ' For DSN, ServerName holds the DSN name and the keys are the ODBC forms Uid
                    ' and Pwd. Unlike the other branches, nothing is appended after the password.
                    Case "DSN"
                        connString.Append("DSN=")
                        connString.Append(dc.ServerName)
                        connString.Append(";Uid=")
                        connString.Append(dc.UserID)
                        connString.Append(";Pwd=")
                        If Utilities.GetDorvenoConfigBooleanValue("EncryptPasswords", "0") Then
                            connString.Append(Crypto.DecryptData(dc.Password))
                        Else
                            connString.Append(dc.Password)
                        End If
                End Select
            End If
            connect = connString.ToString()
        Else
            connect = String.Empty
        End If
        Return connect
    End Function

#End Region

#Region "GetProviderType"

    ''' <summary>
    ''' Classifies the connection by DatabaseType to match the string format BuildConnectString
    ''' produces: DSN strings are ODBC, and the other three types are OLE DB. Any other DatabaseType
    ''' returns "". The connection ID must resolve to a record, since dc is used without a Nothing
    ''' check.
    ''' </summary>
    Public Shared Function GetProviderType(ByVal connectionID As Integer) As String

        Dim providerType As String = ""
        Dim dc As DataConnection = GetDatabaseConnectionByID(connectionID)
        Select Case dc.DatabaseType
            Case "SQLServer", "Access", "Oracle"
                providerType = "OLEDB"
            Case "DSN"
                providerType = "ODBC"
        End Select

        Return providerType

    End Function

#End Region

#Region " Select Methods "

    <DataObjectMethod(DataObjectMethodType.Select, True)> _
     Public Shared Function GetDatabaseConnections(Optional ByVal userID As Integer = 0) As List(Of DataConnection)
        ' The key includes the user ID, so each user's list is cached on its own. The default
        ' userID of 0 gives the key "dataConnection_User0".
        Dim name As String = "dataConnection_User" & userID
        Dim records As List(Of DataConnection)

        ' A cache hit is used only when caching is enabled. Otherwise the provider is queried and
        ' the result is written to the cache under the same key.
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(name)) Then
            records = CType(BizObject.Cache(name), List(Of DataConnection))
        Else
            records = GetDataConnectionListFromDataConnectionDetailsList(SiteProvider.GeneralData.GetDatabaseConnections(userID))
            CacheData(name, records)
        End If

        Return records
    End Function


    <DataObjectMethod(DataObjectMethodType.Select, False)> _
     Public Shared Function GetDatabaseConnectionByID(ByVal connectionID As Integer) As DataConnection
        Dim name As String = "dataConnection_ID" & connectionID
        Dim record As DataConnection

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(name)) Then
            record = CType(BizObject.Cache(name), DataConnection)
        Else
            ' When the provider finds no row, the conversion returns Nothing, and that result is
            ' passed to CacheData like any other.
            record = GetDataConnectionFromDataConnectionDetails(SiteProvider.GeneralData.GetDatabaseConnectionByID(connectionID))
            CacheData(name, record)
        End If

        Return record
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetPickListConnections() As List(Of DataConnection)
        Dim name As String = "dataConnection_PickList"
        Dim records As List(Of DataConnection)

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(name)) Then
            records = CType(BizObject.Cache(name), List(Of DataConnection))
        Else
            records = GetDataConnectionListFromDataConnectionDetailsList(SiteProvider.GeneralData.GetPickListConnections())
            CacheData(name, records)
        End If

        Return records
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)> _
     Public Shared Function DatabaseConnectionExistsInDB(ByVal connectionType As String, ByVal serverName As String) As Boolean
        ' The key joins the arguments with underscores, for example
        ' "dataConnection_Exists_ConnectString_SRV1". Distinct argument pairs whose joined text
        ' comes out the same share a cache entry.
        Dim name As String = "dataConnection_Exists_" & connectionType & "_" & serverName
        Dim exists As Boolean

        ' The cached Boolean is stored boxed, so a cached False is also not Nothing and is reused
        ' just like True.
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(name)) Then
            exists = CType(BizObject.Cache(name), Boolean)
        Else
            exists = SiteProvider.GeneralData.DatabaseConnectionExistsInDB(connectionType, serverName)
            CacheData(name, exists)
        End If

        Return exists
    End Function

    ''' <summary>
    ''' Overload that also matches on DatabaseName and caches under a key with the database name
    ''' appended, kept apart from the two-argument overload's entries.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
     Public Shared Function DatabaseConnectionExistsInDB(ByVal ConnectionType As String, ByVal ServerName As String, ByVal DatabaseName As String) As Boolean
        Dim name As String = "dataConnection_Exists_" & ConnectionType & "_" & ServerName & "_" & DatabaseName
        Dim exists As Boolean

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(name)) Then
            exists = CType(BizObject.Cache(name), Boolean)
        Else
            exists = SiteProvider.GeneralData.DatabaseConnectionExistsInDB(ConnectionType, ServerName, DatabaseName)
            CacheData(name, exists)
        End If

        Return exists
    End Function

#End Region

#Region " Insert Methods "

    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
     Public Shared Function InsertDatabaseConnection(ByVal serverName As String, ByVal databaseName As String, ByVal userID As String, _
                ByVal password As String, ByVal databaseType As String, ByVal connectionType As String, ByVal connectionString As String, ByVal useNewServer As Boolean, ByVal newServerName As String, ByVal newDatabaseName As String) As Integer
        ' The ID is passed as 0 because the row does not exist yet. The integer the provider
        ' returns is handed back unchanged.
        Dim record As DataConnectionDetails = New DataConnectionDetails(0, serverName, databaseName, userID, password, databaseType, connectionType, connectionString, useNewServer, newServerName, newDatabaseName)
        Dim ret As Integer = SiteProvider.GeneralData.InsertDatabaseConnection(record)

        ' "dataConnection" is the common start of every cache key this class builds, so lists,
        ' single records and existence checks are all purged together.
        PurgeCacheItems("dataConnection")
        Return ret
    End Function

#End Region

#Region " Update Methods "

    <DataObjectMethod(DataObjectMethodType.Update, True)> _
     Public Shared Function UpdateDatabaseConnection(ByVal connectionID As Integer, ByVal serverName As String, ByVal databaseName As String, ByVal userID As String, _
                ByVal password As String, ByVal databaseType As String, ByVal connectionType As String, ByVal connectionString As String, ByVal useNewServer As Boolean, ByVal newServerName As String, ByVal newDatabaseName As String) As Boolean
        ' Rebuilds the full record from the arguments, so every column is overwritten, including
        ' the new-server fields. Callers must pass current values for anything they do not mean to
        ' change.
        Dim record As DataConnectionDetails = New DataConnectionDetails(connectionID, serverName, databaseName, userID, password, databaseType, connectionType, connectionString, useNewServer, newServerName, newDatabaseName)
        Dim ret As Boolean = SiteProvider.GeneralData.UpdateDatabaseConnection(record)

        PurgeCacheItems("dataConnection")
        Return ret
    End Function

    <DataObjectMethod(DataObjectMethodType.Update, False)> _
     Public Shared Sub UpdateDatabaseConnectionPassword(ByVal ConnectionID As Integer, ByVal Password As String)
        Call SiteProvider.GeneralData.UpdateDatabaseConnectionPassword(ConnectionID, Password)

        PurgeCacheItems("dataConnection")
    End Sub

    <DataObjectMethod(DataObjectMethodType.Update, False)> _
     Public Shared Sub UpdateDatabaseConnectionString(ByVal ConnectionID As Integer, ByVal ConnectionString As String)
        Call SiteProvider.GeneralData.UpdateDatabaseConnectionString(ConnectionID, ConnectionString)

        PurgeCacheItems("dataConnection")
    End Sub

#End Region

#Region " Delete Methods "

    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
     Public Shared Function DeleteDatabaseConnectionByID(ByVal ID As Integer) As Boolean
        ' Report links for this connection are deleted first, so none are left referring to the
        ' connection ID being removed.
        Call ReportDatabaseConnection.DeleteReportDatabaseConnectionByConnectionID(ID)
        Dim ret As Boolean = SiteProvider.GeneralData.DeleteDatabaseConnection(ID)

        PurgeCacheItems("dataConnection")
        Return ret
    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Maps the provider's details object onto a DataConnection field by field. A Nothing input
    ''' gives Nothing, so a missing row propagates as Nothing to callers such as BuildConnectString.
    ''' </summary>
    Private Shared Function GetDataConnectionFromDataConnectionDetails(ByVal record As DataConnectionDetails) As DataConnection
        If IsNothing(record) Then
            Return Nothing
        End If

        Return New DataConnection(record.ID, record.ServerName, record.DatabaseName, record.UserID, _
                        record.Password, record.DatabaseType, record.ConnectionType, record.ConnectString, record.UseNewServer, record.NewServerName, record.NewDatabaseName)
    End Function

    ''' <summary>
    ''' Each element is converted in order, and a Nothing element becomes a Nothing entry rather
    ''' than being skipped. The list argument itself is enumerated directly and so must not be
    ''' Nothing.
    ''' </summary>
    Private Shared Function GetDataConnectionListFromDataConnectionDetailsList(recordset As List(Of DataConnectionDetails)) As List(Of DataConnection)
        Dim recordList As New List(Of DataConnection)
        For Each record As DataConnectionDetails In recordset
            recordList.Add(GetDataConnectionFromDataConnectionDetails(record))
        Next record

        Return recordList
    End Function

#End Region

End Class
