''' <summary>
''' Pairs a document ID and a user ID with a run date, keyed by the inherited ID, with the usual
''' audit fields.
''' </summary>
Public Class DocumentUsageDetails
Inherits DetailsBase

Private _DocumentID As Integer = 0
    Public Property DocumentID() As Integer
        Get
            Return _DocumentID
        End Get
        Set(ByVal Value As Integer)
            _DocumentID = Value
        End Set
    End Property

Private _UserID As Integer = 0
    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing assigns Date's default, DateTime.MinValue, so an unset run date reads as that
    ''' minimum rather than as the creation time used by the base dates.
    ''' </summary>
    Private _RunDate As Date = Nothing
    Public Property RunDate() As Date
        Get
            Return _RunDate
        End Get
        Set(ByVal Value As Date)
            _RunDate = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub ' New

    ''' <summary>
    ''' The audit fields are left at their base defaults.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal documentID As Integer, ByVal userID As Integer, ByVal runDate As Date)
        MyBase.New()
        Me.ID = ID
        Me.DocumentID = documentID
        Me.UserID = userID
        Me.RunDate = runDate
    End Sub

End Class
