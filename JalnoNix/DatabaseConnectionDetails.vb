''' <summary>
''' Carries the settings for one database connection as a plain data object deriving from
''' DetailsBase, including credentials, a ready connect string and an optional replacement server
''' and database switched by a flag. Callers either fill it through the ten-argument constructor or
''' create it empty and assign properties. Every setter stores its value unchanged, with no
''' validation and no combining of fields.
''' </summary>
Public Class DatabaseConnectionDetails
    Inherits DetailsBase

    ''' <summary>
    ''' Starts at 0, and every string field starts as an empty string. A default-constructed
    ''' instance therefore returns no Nothing from its getters unless a caller assigns Nothing
    ''' explicitly.
    ''' </summary>
    Private _ConnectionID As Integer = 0
    Private _ServerName As String = ""
    Private _DatabaseName As String = ""
    Private _UserId As String = ""
    Private _Password As String = ""
    ''' <summary>
    ''' This is not a constructor parameter, so it keeps its empty default unless it is set through
    ''' the DatabaseType property.
    ''' </summary>
    Private _DatabaseType As String = ""
    Private _ConnectionType As String = ""
    Private _ConnectString As String = ""
    ''' <summary>
    ''' The flag is only stored here. Choosing between the original and new server and database
    ''' names based on it is left to whatever reads this object.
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
    ''' Assigns each argument through its property. The Me qualifier is required because the
    ''' parameters share the property names. Without it, each line would assign a parameter to
    ''' itself and leave the fields at their defaults.
    ''' </summary>
    Public Sub New(ByVal ConnectionID As Integer, ByVal ConnectionType As String, ByVal ServerName As String, ByVal DatabaseName As String, ByVal UserId As String, ByVal Password As String, ByVal ConnectString As String, ByVal UseNewServer As Boolean, ByVal NewServerName As String, ByVal NewDatabaseName As String)

        Me.ConnectionID = ConnectionID
        Me.ConnectionType = ConnectionType
        Me.ServerName = ServerName
        Me.DatabaseName = DatabaseName
        Me.UserId = UserId
        Me.Password = Password
        Me.ConnectString = ConnectString
        Me.UseNewServer = UseNewServer
        Me.NewServerName = NewServerName
        Me.NewDatabaseName = NewDatabaseName

    End Sub


End Class
