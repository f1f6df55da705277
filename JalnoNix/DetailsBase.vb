''' <summary>
''' Common base for the record classes: a numeric ID plus who added and last modified the record,
''' and when. The constructor is Protected, so only derived classes create instances. Defaults are
''' set on construction: ID is 0, names are empty, and both dates take DateTime.Now in local time.
''' </summary>
Public MustInherit Class DetailsBase
    Private _id As Integer = 0
    Private _addedBy As String = ""
    ''' <summary>
    ''' Each date is read separately per instance, so AddedDate and ModifiedDate start within
    ''' moments of each other unless a caller overwrites them.
    ''' </summary>
    Private _addedDate As DateTime = DateTime.Now
    Private _modifiedBy As String = ""
    Private _modifiedDate As DateTime = DateTime.Now

    Protected Sub New()
    End Sub ' New

    Public Property ID() As Integer
        Get
            Return _id
        End Get
        Set(ByVal Value As Integer)
            _id = Value
        End Set
    End Property

    Public Property AddedBy() As String
        Get
            Return _addedBy
        End Get
        Set(ByVal Value As String)
            _addedBy = Value
        End Set
    End Property

    Public Property AddedDate() As DateTime
        Get
            Return _addedDate
        End Get
        Set(ByVal Value As DateTime)
            _addedDate = Value
        End Set
    End Property

    Public Property ModifiedBy() As String
        Get
            Return _modifiedBy
        End Get
        Set(ByVal Value As String)
            _modifiedBy = Value
        End Set
    End Property

    Public Property ModifiedDate() As DateTime
        Get
            Return _modifiedDate
        End Get
        Set(ByVal Value As DateTime)
            _modifiedDate = Value
        End Set
    End Property

End Class
