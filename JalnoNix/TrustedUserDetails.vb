''' <summary>
''' Holds a system name, a string TrustedSystemUserID and an integer UserID in one record, with the
''' inherited ID and the added and modified audit fields. It is built empty and filled by property,
''' or all at once through the eight-argument constructor.
''' </summary>
Public Class TrustedUserDetails
    Inherits DetailsBase

#Region "Fields"

    Private _SystemName As String
    ''' <summary>
    ''' Kept as a string, unlike the integer UserID below, so it can hold any text with no numeric
    ''' conversion.
    ''' </summary>
    Private _TrustedSystemUserID As String
    Private _UserID As Integer

#End Region

#Region "Properties"

    Public Property SystemName() As String
        Get
            Return _SystemName
        End Get
        Set(ByVal Value As String)
            _SystemName = Value
        End Set
    End Property

    Public Property TrustedSystemUserID() As String
        Get
            Return _TrustedSystemUserID
        End Get
        Set(ByVal Value As String)
            _TrustedSystemUserID = Value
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

#End Region

#Region "Constructors"

    Sub New()

    End Sub

    ''' <summary>
    ''' The record's own key goes to the inherited ID and is separate from userID, which goes to
    ''' UserID. Both are Integer, so swapping the two arguments still compiles.
    ''' </summary>
    Sub New(ByVal ID As Integer, ByVal systemName As String, ByVal trustedSystemUserID As String, ByVal userID As Integer, ByVal addedBy As String, ByVal addedDate As Date, ByVal modifiedBy As String, ByVal modifiedDate As Date)
        Me.ID = ID
        Me.SystemName = systemName
        Me.TrustedSystemUserID = trustedSystemUserID
        Me.UserID = userID
        Me.AddedBy = addedBy
        Me.AddedDate = addedDate
        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate
    End Sub

#End Region

End Class
