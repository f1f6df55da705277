''' <summary>
''' Holds one folder record as plain data: integer folder and parent IDs, a name, a description and
''' a shared flag, plus the modifier name and date inherited from DetailsBase. Callers either fill
''' the properties one by one after the empty constructor or pass every value at once to the
''' seven-argument one.
''' </summary>
Public Class DocumentFolderDetails
    Inherits DetailsBase

    Private _FolderID As Integer
    Private _ParentID As Integer
    Private _FolderName As String
    ''' <summary>
    ''' Starts as an empty string, so FolderDescription returns "" rather than Nothing until it is
    ''' set; the full constructor still stores whatever it is given, Nothing included.
    ''' </summary>
    Private _FolderDescription As String = ""
    Private _SharedFolder As Boolean

    Property FolderID() As Integer
        Get
            Return _FolderID
        End Get
        Set(ByVal Value As Integer)
            _FolderID = Value
        End Set
    End Property

    Property ParentID() As Integer
        Get
            Return _ParentID
        End Get
        Set(ByVal Value As Integer)
            _ParentID = Value
        End Set
    End Property

    Property FolderName() As String
        Get
            Return _FolderName
        End Get
        Set(ByVal Value As String)
            _FolderName = Value
        End Set
    End Property

    Property FolderDescription() As String
        Get
            Return _FolderDescription
        End Get
        Set(ByVal Value As String)
            _FolderDescription = Value
        End Set
    End Property

    Property SharedFolder() As Boolean
        Get
            Return _SharedFolder
        End Get
        Set(ByVal Value As Boolean)
            _SharedFolder = Value
        End Set
    End Property

    Sub New()

    End Sub

    ''' <summary>
    ''' Copies each argument into the property of the same name. The folder's key goes to FolderID,
    ''' not the inherited ID, and AddedBy and AddedDate are not set here.
    ''' </summary>
    Sub New(ByVal FolderID As Integer, ByVal ParentID As Integer, ByVal FolderName As String, ByVal FolderDescription As String, ByVal SharedFolder As Boolean, ByVal ModifiedBy As String, ByVal ModifiedDate As Date)
        Me.FolderID = FolderID
        Me.ParentID = ParentID
        Me.FolderName = FolderName
        Me.FolderDescription = FolderDescription
        Me.SharedFolder = SharedFolder
        Me.ModifiedBy = ModifiedBy
        Me.ModifiedDate = ModifiedDate
    End Sub

End Class
