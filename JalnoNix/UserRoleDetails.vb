''' <summary>
''' Holds four integer IDs, a role and a user plus two prefixed Assigned, along with the inherited
''' modifier name and date. All four start at 0 through field initializers, and both constructors
''' set them to 0 again before any caller value arrives.
''' </summary>
Public Class UserRoleDetails
    Inherits DetailsBase

    ''' <summary>
    ''' Zero is already the default for an Integer field, so an unset ID here reads back as 0.
    ''' </summary>
    Private _RoleID As Integer = 0
    Private _UserID As Integer = 0
    Private _AssignedRoleID As Integer = 0
    Private _AssignedUserID As Integer = 0

    Public Property RoleID() As Integer
        Get
            Return _RoleID
        End Get
        Set(ByVal Value As Integer)
            _RoleID = Value
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property

    Public Property AssignedRoleID() As Integer
        Get
            Return _AssignedRoleID
        End Get
        Set(ByVal Value As Integer)
            _AssignedRoleID = Value
        End Set
    End Property

    Public Property AssignedUserID() As Integer
        Get
            Return _AssignedUserID
        End Get
        Set(ByVal Value As Integer)
            _AssignedUserID = Value
        End Set
    End Property

    Sub New()
        Me.RoleID = 0
        Me.UserID = 0
        Me.AssignedRoleID = 0
        Me.AssignedUserID = 0
    End Sub

    ''' <summary>
    ''' The zero assignments below run first and are then replaced, so after construction each ID
    ''' equals its argument. For example, with roleID 5 and userID 0, RoleID reads 5 and UserID
    ''' reads 0.
    ''' </summary>
    Sub New(ByVal roleID As Integer, ByVal userID As Integer, ByVal assignedRoleID As Integer, ByVal assignedUserID As Integer, ByVal modifiedBy As String, ByVal modifiedDate As Date)
        Me.RoleID = 0
        Me.UserID = 0
        Me.AssignedRoleID = 0
        Me.AssignedUserID = 0

        Me.RoleID = roleID
        Me.UserID = userID
        Me.AssignedRoleID = assignedRoleID
        Me.AssignedUserID = assignedUserID

        ' Only the modified fields are set here. The inherited ID and the added fields are set by
        ' neither constructor.
        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate
    End Sub

End Class
