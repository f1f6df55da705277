''' <summary>
''' Pairs a role ID with a folder ID. Neither constructor sets the inherited ID, so it stays 0 and
''' the pair is the only data filled.
''' </summary>
Public Class FolderSecurityDetails
    Inherits DetailsBase

    Private _RoleID As Integer
    Public Property RoleID() As Integer
        Get
            Return _RoleID
        End Get
        Set(ByVal Value As Integer)
            _RoleID = Value
        End Set
    End Property

    Private _FolderID As Integer
    Public Property FolderID() As Integer
        Get
            Return _FolderID
        End Get
        Set(ByVal Value As Integer)
            _FolderID = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves both IDs at 0.
    ''' </summary>
    Public Sub New()
    End Sub ' New

    Public Sub New(ByVal roleID As Integer, ByVal folderID As Integer)
        Me.RoleID = roleID
        Me.FolderID = folderID
    End Sub

End Class
