' Holds one folder as listed: a folder ID, name, description and full path name. The second
' constructor does not set the inherited ID, so ID stays 0 and FolderID is the only key filled.
Imports System

Public Class FolderListDetails
    Inherits DetailsBase

    ''' <summary>
    ''' Kept apart from the inherited ID, which this class never sets.
    ''' </summary>
    Private _FolderID As Integer
    Public Property FolderID() As Integer
        Get
            Return _FolderID
        End Get
        Set(ByVal Value As Integer)
            _FolderID = Value
        End Set
    End Property

    Private _FolderName As String
    Public Property FolderName() As String
        Get
            Return _FolderName
        End Get
        Set(ByVal Value As String)
            _FolderName = Value
        End Set
    End Property

    Private _FolderDescription As String
    Public Property FolderDescription() As String
        Get
            Return _FolderDescription
        End Get
        Set(ByVal Value As String)
            _FolderDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; nothing here builds it from FolderName.
    ''' </summary>
    Private _FullPathFolderName As String
    Public Property FullPathFolderName() As String
        Get
            Return _FullPathFolderName
        End Get
        Set(ByVal Value As String)
            _FullPathFolderName = Value
        End Set
    End Property

    ''' <summary>
    ''' The strings have no initializer, so they read Nothing after this constructor.
    ''' </summary>
    Public Sub New()
    End Sub ' New

    Public Sub New(ByVal folderID As Integer, ByVal folderName As String, ByVal folderDescription As String, ByVal fullPathFolderName As String)
        Me.FolderID = folderID
        Me.FolderName = folderName
        Me.FolderDescription = folderDescription
        Me.FullPathFolderName = fullPathFolderName
    End Sub

End Class
