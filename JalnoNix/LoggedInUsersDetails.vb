''' <summary>
''' Holds one logged-in session: a session ID, user ID and start time, with the inherited audit
''' fields. Neither constructor sets the inherited ID.
''' </summary>
Public Class LoggedInUsersDetails
    Inherits DetailsBase

    Private _SessionID As String = ""
    Public Property SessionID() As String
        Get
            Return _SessionID
        End Get
        Set(ByVal Value As String)
            _SessionID = Value
        End Set
    End Property

    ''' <summary>
    ''' A String, as in DataConnectionDetails, while DocumentFavoriteDetails and
    ''' DocumentUsageDetails use Integer for UserID.
    ''' </summary>
    Private _UserID As String = ""
Public Property UserID() as String
Get
Return _UserID
End Get
Set(ByVal Value As String)
_UserID = Value
End Set
End Property

    ''' <summary>
    ''' There is no initializer, so this is DateTime.MinValue until set.
    ''' </summary>
    Private _StartDate As System.DateTime
    Public Property StartDate() As System.DateTime
        Get
            Return _StartDate
        End Get
        Set(ByVal Value As System.DateTime)
            _StartDate = Value
        End Set
    End Property

Public Sub New()
        MyBase.New()
        SessionID = ""
        UserID = ""
End Sub	'New

    ''' <summary>
    ''' StartDate is stored as passed, with no substitution of DateTime.Now.
    ''' </summary>
    Public Sub New(ByVal sessionID As String, ByVal userID As String, ByVal startDate As System.DateTime)
        MyBase.New()
        Me.SessionID = sessionID
        Me.UserID = userID
        Me.StartDate = startDate
    End Sub

End Class
