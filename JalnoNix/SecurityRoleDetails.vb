''' <summary>
''' Holds one security role's data as a plain property bag. Its ID lives on the DetailsBase base,
''' while this class adds the role name and description, four independent Boolean permission flags
''' and an integer ribbon display value. Both constructors start Role and Description as empty
''' strings. No setter validates or links values, so any mix of flags can be set.
''' </summary>
Public Class SecurityRoleDetails
    Inherits DetailsBase

#Region " Constructors "
    ''' <summary>
    ''' Leaves every flag False and AdminRibbonDisplay at 0, so a new instance is a role with no
    ''' permissions, an empty name and an empty description.
    ''' </summary>
    Public Sub New()
        Role = ""
        Description = ""
    End Sub
    ''' <summary>
    ''' Fills every property in one call, with RoleID going to the inherited ID. Arguments are
    ''' stored unchanged, so passing Nothing for Role or Description replaces the empty strings
    ''' assigned just before.
    ''' </summary>
    Public Sub New(ByVal RoleID As Integer, ByVal Role As String, ByVal Description As String, ByVal IsSuperUser As Boolean, _
                   ByVal IsAdministrator As Boolean, ByVal IsPublisher As Boolean, ByVal IsScheduler As Boolean, _
                   ByVal AdminRibbonDisplay As Integer)
        Me.Role = ""
        Me.Description = ""
        Me.ID = RoleID
        Me.Role = Role
        Me.Description = Description
        Me.IsSuperUser = IsSuperUser
        Me.IsAdministrator = IsAdministrator
        Me.IsPublisher = IsPublisher
        Me.IsScheduler = IsScheduler
        Me.AdminRibbonDisplay = AdminRibbonDisplay
    End Sub
#End Region

#Region " Private Properties "
    Private _Role As String
    Private _Description As String
    Private _IsSuperUser As Boolean
    Private _IsAdministrator As Boolean
    Private _IsPublisher As Boolean
    Private _IsScheduler As Boolean
    ''' <summary>
    ''' Stored as given with no range check; what its values mean is decided by the code that reads
    ''' it.
    ''' </summary>
    Private _AdminRibbonDisplay As Integer
#End Region

#Region " Public Properties "
    Property Role() As String
        Get
            Return _Role
        End Get
        Set(ByVal Value As String)
            _Role = Value
        End Set
    End Property
    Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property
    Property IsSuperUser() As Boolean
        Get
            Return _IsSuperUser
        End Get
        Set(ByVal Value As Boolean)
            _IsSuperUser = Value
        End Set
    End Property
    Property IsAdministrator() As Boolean
        Get
            Return _IsAdministrator
        End Get
        Set(ByVal Value As Boolean)
            _IsAdministrator = Value
        End Set
    End Property
    Property IsPublisher() As Boolean
        Get
            Return _IsPublisher
        End Get
        Set(ByVal Value As Boolean)
            _IsPublisher = Value
        End Set
    End Property
    Property IsScheduler() As Boolean
        Get
            Return _IsScheduler
        End Get
        Set(ByVal Value As Boolean)
            _IsScheduler = Value
        End Set
    End Property
    Property AdminRibbonDisplay() As Integer
        Get
            Return _AdminRibbonDisplay
        End Get
        Set(ByVal Value As Integer)
            _AdminRibbonDisplay = Value
        End Set
    End Property
#End Region

End Class
