' Builds the connection string for a parameter's lookup from one row of the Connections table. A
' caller sets ConnectionId, calls GetConnectString, then reads ConnectString and ProviderType,
' which only that method writes. A row whose ConnectionType is ConnectString supplies the whole
' string. Otherwise the string is assembled from the server, database, user and password columns
' according to DatabaseType. When Common.IsEncryptPasswordsOn returns True, the stored secret is
' first passed through Crypto.DecryptData.
Imports System.Data.OleDb

Public Class DynamicParameter


    Public Sub New()

    End Sub

    Public Enum RSProviderTypes
        OLEDB = 0
        ODBC = 1
    End Enum

    Private _ParameterID As Integer = 0
    Private _ReportID As Integer = 0
    Private _ConnectionID As Integer = 0
    Private _ParameterName As String = ""
    Private _LookupSQL As String = ""
    Private _UseCustomLookup As Boolean = False
    Private _ConnectString As String = ""
    ''' <summary>
    ''' Starts as OLEDB, the enum's zero value, and GetConnectString leaves it unchanged for stored
    ''' connect strings and for unrecognised database types.
    ''' </summary>
    Private _ProviderType As RSProviderTypes


    Public Property ConnectionId() As Integer
        Get
            Return _ConnectionID
        End Get
        Set(ByVal Value As Integer)
            _ConnectionID = Value
        End Set
    End Property

    Public ReadOnly Property ProviderType() As RSProviderTypes
        Get
            Return _ProviderType
        End Get
    End Property

    Public ReadOnly Property ConnectString() As String
        Get
            Return _ConnectString
        End Get
    End Property

    Public Sub GetConnectString()

        Dim dr As OleDbDataReader
        Dim SQL As String
        Dim ConnectionString As New System.Text.StringBuilder

        ' If no row has this ConnectionId, neither ConnectString nor ProviderType is changed.
        SQL = "SELECT * FROM Connections WHERE ConnectionID = " & _ConnectionID
        dr = SQLHelper.GetDataReader(SQL)

        If dr.Read Then

            If dr("ConnectionType").ToString = "ConnectString" Then
                '   Decrypt password if flag has been added to webconfig file
                If Common.IsEncryptPasswordsOn() Then
                    ' Here the entire stored string is decrypted, not only a password inside it.
                    _ConnectString = Crypto.DecryptData(dr("ConnectString").ToString)
                Else
                    _ConnectString = dr("ConnectString").ToString
                End If
            Else
                ' A DatabaseType not listed below leaves the builder empty, so ConnectString
                ' becomes an empty string.
                Select Case dr("DatabaseType").ToString
                    Case "SQLServer"
                        '   This is a standard SQL Server database connection

                        ConnectionString.Append("Provider=SQLOLEDB.1;Data Source=")
                        ' Example: server S1, database Sales, user u1 and password p1 give
                        ' Provider=SQLOLEDB.1;Data Source=S1;initial catalog=Sales;User
                        ' ID=u1;Password=p1;.
                        ConnectionString.Append(dr("ServerName").ToString)
                        ConnectionString.Append(";initial catalog=")
                        ConnectionString.Append(dr("DatabaseName").ToString)
                        ConnectionString.Append(";User ID=")
                        ConnectionString.Append(dr("UserID").ToString)
                        ConnectionString.Append(";Password=")
                        '   Decrypt password if flag has been added to webconfig file
                        If Common.IsEncryptPasswordsOn() Then
                            ConnectionString.Append(Crypto.DecryptData(dr("Password").ToString))
                        Else
                            ConnectionString.Append(dr("Password").ToString)
                        End If
                        ConnectionString.Append(";")

                        _ProviderType = RSProviderTypes.OLEDB

                    Case "Access"
                        ConnectionString.Append("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=")
                        ' Access needs only DatabaseName as the data source; no user or password
                        ' is added.
                        ConnectionString.Append(dr("DatabaseName").ToString)
                        ConnectionString.Append(";")

                        _ProviderType = RSProviderTypes.OLEDB

                    Case "Oracle"
                        ConnectionString.Append("Provider=MSDAORA;Driver=Microsoft ODBC for Oracle;Data Source=")
                        ' Oracle takes ServerName as the data source and has no catalog part.
                        ConnectionString.Append(dr("ServerName").ToString)
                        ConnectionString.Append(";User ID=")
                        ConnectionString.Append(dr("UserID").ToString)
                        ConnectionString.Append(";Password=")
                        '   Decrypt password if flag has been added to webconfig file
                        If Common.IsEncryptPasswordsOn() Then
                            ConnectionString.Append(Crypto.DecryptData(dr("Password").ToString))
                        Else
                            ConnectionString.Append(dr("Password").ToString)
                        End If
                        ConnectionString.Append(";")

                        _ProviderType = RSProviderTypes.OLEDB

                    Case "DSN"
                        ' For DSN, ServerName holds the data source name. Unlike the other
                        ' branches, no closing semicolon is appended, and the provider type is
                        ' ODBC.
                        ConnectionString.Append("DSN=")
                        ConnectionString.Append(dr("ServerName").ToString)
                        ConnectionString.Append(";Uid=")
                        ConnectionString.Append(dr("UserID").ToString)
                        ConnectionString.Append(";Pwd=")
                        '   Decrypt password if flag has been added to webconfig file
                        If Common.IsEncryptPasswordsOn() Then
                            ConnectionString.Append(Crypto.DecryptData(dr("Password").ToString))
                        Else
                            ConnectionString.Append(dr("Password").ToString)
                        End If

                        _ProviderType = RSProviderTypes.ODBC
                End Select

                _ConnectString = ConnectionString.ToString
            End If
        End If

        dr.Close()

    End Sub

End Class
