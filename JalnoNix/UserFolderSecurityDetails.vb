''' <summary>
''' Pairs one integer UserID with one integer FolderID, plus the inherited modifier name and date,
''' as a single record of data with no checks.
''' </summary>
Public Class UserFolderSecurityDetails
    Inherits DetailsBase

#Region "Fields"

    Private _UserID As Integer
    Private _FolderID As Integer

#End Region

#Region "Properties"

    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property

    Public Property FolderID() As Integer
        Get
            Return _FolderID
        End Get
        Set(ByVal Value As Integer)
            _FolderID = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    Sub New()

    End Sub

    ''' <summary>
    ''' Sets the pair and the modified fields only; the inherited ID and the added fields are left
    ''' untouched.
    ''' </summary>
    Sub New(ByVal UserID As Integer, ByVal FolderID As Integer, ByVal ModifiedBy As String, ByVal ModifiedDate As Date)
        Me.UserID = UserID
        Me.FolderID = FolderID
        Me.ModifiedBy = ModifiedBy
        Me.ModifiedDate = ModifiedDate
    End Sub

#End Region

End Class
