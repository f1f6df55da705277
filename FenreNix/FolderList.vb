' Plain holder for a folder's ID, name, description and full-path name, with no data access or
' caching of its own; values come only through the four-argument constructor or the property
' setters.
Imports Microsoft.VisualBasic
Imports System.ComponentModel

<DataObjectAttribute()>
Public Class FolderList
    Inherits RSBase

#Region "Member Variables"

    Private _FolderID As Integer
    Private _FolderName As String
    Private _FolderDescription As String
    ''' <summary>
    ''' String fields start as Nothing until set.
    ''' </summary>
    Private _FullPathFolderName As String

#End Region

#Region "Properties"
    Public Property FolderID() As Integer
        Get
            Return _FolderID
        End Get
        Set(value As Integer)
            _FolderID = value
        End Set
    End Property

    Public Property FolderName() As String
        Get
            Return _FolderName
        End Get
        Set(value As String)
            _FolderName = value
        End Set
    End Property

    Public Property FolderDescription() As String
        Get
            Return _FolderDescription
        End Get
        Set(value As String)
            _FolderDescription = value
        End Set
    End Property

    Public Property FullPathFolderName() As String
        Get
            Return _FullPathFolderName
        End Get
        Set(value As String)
            _FullPathFolderName = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Fills FolderID rather than the inherited ID, so the base ID is left untouched; each argument
    ''' maps to the property of the same name.
    ''' </summary>
    Public Sub New(ByVal folderID As Integer, ByVal folderName As String, ByVal folderDescription As String, ByVal fullPathFolderName As String)

        Me.FolderID = folderID
        Me.FolderName = folderName
        Me.FolderDescription = folderDescription
        Me.FullPathFolderName = fullPathFolderName

    End Sub

#End Region

End Class
