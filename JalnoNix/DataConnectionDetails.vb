''' <summary>
''' Holds the settings of one data connection: server and database names, a login user ID and
''' password, a database type, a connection type, a connect string, and an alternate server and
''' database name next to a UseNewServer flag, plus the inherited ID and audit fields. Every string
''' starts as an empty string and the flag starts as False, so an unset value reads as empty and
''' never as Nothing.
''' </summary>
Public Class DataConnectionDetails
    Inherits DetailsBase

Private _ServerName As String = ""
    Public Property ServerName() As String
        Get
            Return _ServerName
        End Get
        Set(ByVal Value As String)
            _ServerName = Value
        End Set
    End Property

Private _DatabaseName As String = ""
    Public Property DatabaseName() As String
        Get
            Return _DatabaseName
        End Get
        Set(ByVal Value As String)
            _DatabaseName = Value
        End Set
    End Property

Private _UserID As String = ""
    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal Value As String)
            _UserID = Value
        End Set
    End Property

Private _Password As String = ""
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property

Private _DatabaseType As String = ""
    Public Property DatabaseType() As String
        Get
            Return _DatabaseType
        End Get
        Set(ByVal Value As String)
            _DatabaseType = Value
        End Set
    End Property

Private _ConnectionType As String = ""
    Public Property ConnectionType() As String
        Get
            Return _ConnectionType
        End Get
        Set(ByVal Value As String)
            _ConnectionType = Value
        End Set
    End Property

''' <summary>
''' Stored independently of the server, database, user and password fields; nothing here builds it
''' from them or checks it against them.
''' </summary>
Private _ConnectString As String = ""
    Public Property ConnectString() As String
        Get
            Return _ConnectString
        End Get
        Set(ByVal Value As String)
            _ConnectString = Value
        End Set
    End Property

Private _UseNewServer As Boolean = False
    Public Property UseNewServer() As Boolean
        Get
            Return _UseNewServer
        End Get
        Set(ByVal Value As Boolean)
            _UseNewServer = Value
        End Set
    End Property

Private _NewServerName As String = ""
    Public Property NewServerName() As String
        Get
            Return _NewServerName
        End Get
        Set(ByVal Value As String)
            _NewServerName = Value
        End Set
    End Property

Private _NewDatabaseName As String = ""
    Public Property NewDatabaseName() As String
        Get
            Return _NewDatabaseName
        End Get
        Set(ByVal Value As String)
            _NewDatabaseName = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its initializer default and ID at 0.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub ' New

    ''' <summary>
    ''' ConnectionID becomes the inherited ID. Each parameter has the same name as a property, and
    ''' VB names are case-insensitive, so the Me. prefix is what makes each line assign to the
    ''' property. Without it, each parameter would be assigned to itself.
    ''' </summary>
    Public Sub New(ByVal ConnectionID As Integer, ByVal ServerName As String, ByVal DatabaseName As String, ByVal UserID As String, ByVal Password As String, ByVal DatabaseType As String, ByVal ConnectionType As String, ByVal ConnectString As String, ByVal UseNewServer As Boolean, ByVal NewServerName As String, ByVal NewDatabaseName As String)
        MyBase.New()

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

End Class
