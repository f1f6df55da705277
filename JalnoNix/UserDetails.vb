''' <summary>
''' Carries one user account as plain data: login, names, email, password, two flags, logon
''' statistics and four extra string identifiers. Its integer key lives in the inherited ID
''' property, not in a field here. Objects are built either empty and filled by property, or in one
''' call to the fourteen-argument constructor, which sets every field of this class but none of the
''' added or modified audit fields.
''' </summary>
Public Class UserDetails
    Inherits DetailsBase

#Region "Fields"

    Private _UserLogin As String
    Private _FirstName As String
    Private _LastName As String
    Private _Email As String
    ''' <summary>
    ''' Stored and returned exactly as passed, with no transformation in this class.
    ''' </summary>
    Private _Password As String
    ''' <summary>
    ''' A Boolean despite the ID in its name: it holds only True or False, not an identifier.
    ''' </summary>
    Private _WindowsUserID As Boolean
    Private _Active As Boolean
    ''' <summary>
    ''' Date is a value type, so this reads Date.MinValue rather than Nothing until assigned.
    ''' </summary>
    Private _LastLogon As Date
    ''' <summary>
    ''' Starts at 0. Nothing in this class increments it, so callers must set it.
    ''' </summary>
    Private _LogonCount As Integer
    ''' <summary>
    ''' UserID2 to UserID5 are free-form strings, each independent of the integer ID and of one
    ''' another.
    ''' </summary>
    Private _UserID2 As String
    Private _UserID3 As String
    Private _UserID4 As String
    Private _UserID5 As String

#End Region

#Region "Properties"

    Public Property UserLogin() As String
        Get
            Return _UserLogin
        End Get
        Set(ByVal Value As String)
            _UserLogin = Value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal Value As String)
            _FirstName = Value
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal Value As String)
            _LastName = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal Value As String)
            _Email = Value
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

    Public Property WindowsUserID() As Boolean
        Get
            Return _WindowsUserID
        End Get
        Set(ByVal Value As Boolean)
            _WindowsUserID = Value
        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal Value As Boolean)
            _Active = Value
        End Set
    End Property

    Public Property LastLogon() As Date
        Get
            Return _LastLogon
        End Get
        Set(ByVal Value As Date)
            _LastLogon = Value
        End Set
    End Property

    Public Property LogonCount() As Integer
        Get
            Return _LogonCount
        End Get
        Set(ByVal Value As Integer)
            _LogonCount = Value
        End Set
    End Property

    Public Property UserID2() As String
        Get
            Return _UserID2
        End Get
        Set(ByVal Value As String)
            _UserID2 = Value
        End Set
    End Property

    Public Property UserID3() As String
        Get
            Return _UserID3
        End Get
        Set(ByVal Value As String)
            _UserID3 = Value
        End Set
    End Property

    Public Property UserID4() As String
        Get
            Return _UserID4
        End Get
        Set(ByVal Value As String)
            _UserID4 = Value
        End Set
    End Property

    Public Property UserID5() As String
        Get
            Return _UserID5
        End Get
        Set(ByVal Value As String)
            _UserID5 = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    Sub New()

    End Sub

    ''' <summary>
    ''' userID is stored in the inherited ID property, since this class has no UserID property of
    ''' its own.
    ''' </summary>
    Sub New(ByVal userID As Integer, ByVal userLogin As String, ByVal firstName As String, ByVal lastName As String, ByVal email As String, ByVal password As String, ByVal windowsUserID As Boolean, ByVal active As Boolean, ByVal lastLogon As Date, ByVal logonCount As Integer, ByVal userID2 As String, ByVal userID3 As String, ByVal userID4 As String, ByVal userID5 As String)
        ' VB requires this call to be the first statement. It runs the empty constructor, leaving
        ' every field at its default until the assignments below overwrite each one.
        Me.New()
        Me.ID = userID
        Me.UserLogin = userLogin
        Me.FirstName = firstName
        Me.LastName = lastName
        Me.Email = email
        Me.Password = password
        Me.WindowsUserID = windowsUserID
        Me.Active = active
        Me.LastLogon = lastLogon
        Me.LogonCount = logonCount
        Me.UserID2 = userID2
        Me.UserID3 = userID3
        Me.UserID4 = userID4
        Me.UserID5 = userID5
    End Sub

#End Region

End Class
