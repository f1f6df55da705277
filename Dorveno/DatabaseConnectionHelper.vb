''' <summary>
''' Holds the settings for one database connection as plain read/write properties: an integer index
''' plus type, name, server name, database name and user ID strings. Each property only stores and
''' returns its backing field, with no validation or checking between the values. A new instance
''' starts with index 0 and every string set to an empty string rather than Nothing, so callers can
''' read any property without first testing for Nothing.
''' </summary>
Public Class DatabaseConnectionHelper
    ''' <summary>
    ''' Defaults to 0, so an instance whose index was never set looks the same as one explicitly
    ''' given index 0.
    ''' </summary>
    Private _DatabaseConnectionIndex As Integer = 0
    Private _DatabaseConnectionType As String = ""
    Private _DatabaseConnectionName As String = ""
    Private _DatabaseConnectionServerName As String = ""
    Private _DatabaseConnectionDatabaseName As String = ""
    Private _DatabaseConnectionUserID As String = ""

    Public Property DatabaseConnectionIndex() As Integer
        Get
            Return _DatabaseConnectionIndex
        End Get
        Set(ByVal value As Integer)
            _DatabaseConnectionIndex = value
        End Set
    End Property

    Public Property DatabaseConnectionType() As String
        Get
            Return _DatabaseConnectionType
        End Get
        Set(ByVal value As String)
            _DatabaseConnectionType = value
        End Set
    End Property

    Public Property DatabaseConnectionName() As String
        Get
            Return _DatabaseConnectionName
        End Get
        Set(ByVal value As String)
            _DatabaseConnectionName = value
        End Set
    End Property

    Public Property DatabaseConnectionServerName() As String
        Get
            Return _DatabaseConnectionServerName
        End Get
        Set(ByVal value As String)
            _DatabaseConnectionServerName = value
        End Set
    End Property

    Public Property DatabaseConnectionDatabaseName() As String
        Get
            Return _DatabaseConnectionDatabaseName
        End Get
        Set(ByVal value As String)
            _DatabaseConnectionDatabaseName = value
        End Set
    End Property

    Public Property DatabaseConnectionUserID() As String
        Get
            Return _DatabaseConnectionUserID
        End Get
        Set(ByVal value As String)
            _DatabaseConnectionUserID = value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing itself; all defaults come from the field initializers, which run before this
    ''' body.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
