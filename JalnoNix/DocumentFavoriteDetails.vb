''' <summary>
''' Holds one document favorite: a document ID and a user ID, alongside a folder ID, file name,
''' document type, title, description and active flag, with its own key in the inherited ID. The
''' properties are plain storage with no checks, and the second constructor fills all of them in one
''' call.
''' </summary>
Public Class DocumentFavoriteDetails
    Inherits DetailsBase

    Private _DocumentID As Integer
    Public Property DocumentID() As Integer
        Get
            Return _DocumentID
        End Get
        Set(ByVal Value As Integer)
            _DocumentID = Value
        End Set
    End Property

    Private _UserID As Integer
    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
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
    ''' Unlike in DocumentDetails, the string fields here have no initializer, so they read Nothing
    ''' until set.
    ''' </summary>
    Private _FileName As String
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property

    Private _DocumentType As String
    Public Property DocumentType() As String
        Get
            Return _DocumentType
        End Get
        Set(ByVal Value As String)
            _DocumentType = Value
        End Set
    End Property

    Private _DocumentTitle As String
    Public Property DocumentTitle() As String
        Get
            Return _DocumentTitle
        End Get
        Set(ByVal Value As String)
            _DocumentTitle = Value
        End Set
    End Property

    Private _DocumentDescription As String
    Public Property DocumentDescription() As String
        Get
            Return _DocumentDescription
        End Get
        Set(ByVal Value As String)
            _DocumentDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' The Boolean default is False, so a favorite built with the empty constructor reads as
    ''' inactive.
    ''' </summary>
    Private _DocumentActive As Boolean
    Public Property DocumentActive() As Boolean
        Get
            Return _DocumentActive
        End Get
        Set(ByVal Value As Boolean)
            _DocumentActive = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no explicit MyBase.New, but VB calls the Protected parameterless DetailsBase
    ''' constructor implicitly, so the base defaults still apply.
    ''' </summary>
    Public Sub New()
    End Sub ' New

    ''' <summary>
    ''' documentFavoriteID becomes the inherited ID, which is separate from DocumentID, and the
    ''' audit fields stay at their base defaults. Me. marks the properties, since the parameters
    ''' share their names.
    ''' </summary>
    Public Sub New(ByVal documentFavoriteID As Integer, ByVal documentID As Integer, ByVal userID As Integer, ByVal folderID As Integer, ByVal fileName As String, ByVal documentType As String, ByVal documentTitle As String, ByVal documentDescription As String, ByVal documentActive As Boolean)
        Me.ID = documentFavoriteID
        Me.DocumentID = documentID
        Me.UserID = userID
        Me.FolderID = folderID
        Me.FileName = fileName
        Me.DocumentType = documentType
        Me.DocumentTitle = documentTitle
        Me.DocumentDescription = documentDescription
        Me.DocumentActive = documentActive
    End Sub


End Class
