' Represents a user's favorite document together with the document's folder, file and title data,
' and gives cached read access to favorites by favorite ID or by user. Selects check the shared
' cache under keys that start with "documentFavorite" and fall back to SiteProvider.GeneralData,
' caching whatever the provider returns. Insert and delete call the provider and then purge the
' cache entries the change can affect, using either a single user's key or the wider
' "documentFavorite" stem.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports JalnoNix

<DataObject(True)> _
Public Class DocumentFavorite
    Inherits RSBase

#Region "Variables"
    ''' <summary>
    ''' Unlike DataConnection, these fields have no initializers, so the parameterless constructor
    ''' leaves the strings as Nothing and the numbers as 0.
    ''' </summary>
    Private _DocumentID As Integer
    Private _UserID As Integer
    Private _FolderID As Integer
    Private _FileName As String
    Private _DocumentType As String
    Private _DocumentTitle As String
    Private _DocumentDescription As String
    Private _DocumentActive As Boolean
#End Region


#Region " Class Properties Added by CodeSmith "

    Public Property DocumentID() As Integer
        Get
            Return _DocumentID
        End Get
        Set(ByVal value As Integer)
            _DocumentID = value
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal value As Integer)
            _UserID = value
        End Set
    End Property

    Public Property FolderID() As Integer
        Get
            Return _FolderID
        End Get
        Set(ByVal value As Integer)
            _FolderID = value
        End Set
    End Property

    Public Property [FileName]() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

    Public Property DocumentType() As String
        Get
            Return _DocumentType
        End Get
        Set(ByVal value As String)
            _DocumentType = value
        End Set
    End Property

    Public Property DocumentTitle() As String
        Get
            Return _DocumentTitle
        End Get
        Set(ByVal value As String)
            _DocumentTitle = value
        End Set
    End Property

    Public Property DocumentDescription() As String
        Get
            Return _DocumentDescription
        End Get
        Set(ByVal value As String)
            _DocumentDescription = value
        End Set
    End Property

    Public Property DocumentActive() As Boolean
        Get
            Return _DocumentActive
        End Get
        Set(ByVal value As Boolean)
            _DocumentActive = value
        End Set
    End Property

    ''' <summary>
    ''' Worked out on every read from FolderID through DocumentFolder.GetFullFolderPath rather than
    ''' stored, so it follows any change to FolderID.
    ''' </summary>
    Public ReadOnly Property FullFolderPath() As String
        Get
            Return DocumentFolder.GetFullFolderPath(Me.FolderID, False, "/")
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ByVal documentFavoriteID As Integer, ByVal documentID As Integer, ByVal userID As Integer, ByVal folderID As Integer, ByVal fileName As String, _
                   ByVal documentType As String, ByVal documentTitle As String, ByVal documentDescription As String, ByVal documentActive As Boolean)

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

#End Region

#Region " Select Methods "

    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetDocumentFavoriteByID(ByVal documentFavoriteID As Integer) As DocumentFavorite
        ' Key example: favorite ID 12 gives "documentFavorite_ID12". A cache hit is used only when
        ' caching is enabled.
        Dim name As String = "documentFavorite_ID" & documentFavoriteID.ToString()
        Dim record As DocumentFavorite

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(name)) Then
            record = CType(BizObject.Cache(name), DocumentFavorite)
        Else
            record = GetDocumentFavoriteFromDocumentFavoriteDetails(SiteProvider.GeneralData.GetDocumentFavoriteByID(documentFavoriteID))
            CacheData(name, record)
        End If

        Return record
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetDocumentFavoriteByUserID(ByVal userID As Integer) As List(Of DocumentFavorite)
        ' Key example: userID 7 gives "documentFavorite_User7", so each user's favorites list is
        ' cached on its own.
        Dim name As String = "documentFavorite_User" & userID.ToString()
        Dim records As List(Of DocumentFavorite)

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(name)) Then
            records = CType(BizObject.Cache(name), List(Of DocumentFavorite))
        Else
            records = GetDocumentFavoriteListFromDocumentFavoriteDetailsList(SiteProvider.GeneralData.GetDocumentFavoriteByUserID(userID))
            CacheData(name, records)
        End If

        Return records
    End Function

#End Region

#Region " Insert Methods "

    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertDocumentFavorite(ByVal documentID As Integer, ByVal userID As Integer) As Integer
        ' Only documentID and userID come from the caller. The ID is 0, FolderID is 0, the four
        ' strings are empty and DocumentActive is True. The provider's integer result is returned
        ' unchanged.
        Dim record As DocumentFavoriteDetails = New DocumentFavoriteDetails(0, documentID, userID, 0, "", "", "", "", True)
        Dim ret As Integer = SiteProvider.GeneralData.InsertDocumentFavorite(record)

        ' Only this user's list key is purged. Keys by favorite ID are not touched here, since
        ' entries are only added under a favorite ID when that ID is read.
        PurgeCacheItems("documentFavorite_User" & userID.ToString())
        Return ret
    End Function

#End Region

#Region " Delete Methods "

    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteDocumentFavoriteByID(ByVal id As Integer) As Boolean
        Dim ret As Boolean = SiteProvider.GeneralData.DeleteDocumentFavoriteByID(id)

        ' The owning user cannot be known from the favorite ID alone, so the whole
        ' "documentFavorite" stem is purged, covering both per-user lists and per-ID records.
        PurgeCacheItems("documentFavorite")
        Return ret
    End Function

    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteDocumentFavoriteByUserID(ByVal userID As Integer) As Boolean
        Dim ret As Boolean = SiteProvider.GeneralData.DeleteDocumentFavoriteByUserID(userID)

        ' Purges this user's list and, via the "documentFavorite_ID" stem, the single-favorite
        ' entries, since the deleted rows' favorite IDs are not known here.
        PurgeCacheItems("documentFavorite_User" & userID.ToString())
        PurgeCacheItems("documentFavorite_ID")
        Return ret
    End Function

    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteDocumentFavoriteByDocumentID(ByVal documentID As Integer) As Boolean
        Dim ret As Boolean = SiteProvider.GeneralData.DeleteDocumentFavoriteByDocumentID(documentID)

        ' One document can be a favorite of many users, so every favorite cache entry is purged
        ' rather than any one user's list.
        PurgeCacheItems("documentFavorite")
        Return ret
    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Copies each field of the details object into a new DocumentFavorite. A Nothing input gives
    ''' Nothing, which GetDocumentFavoriteByID then caches and returns.
    ''' </summary>
    Private Shared Function GetDocumentFavoriteFromDocumentFavoriteDetails(ByVal record As DocumentFavoriteDetails) As DocumentFavorite
        If IsNothing(record) Then
            Return Nothing
        End If

        Return New DocumentFavorite(record.ID, record.DocumentID, record.UserID, record.FolderID, record.FileName, _
                            record.DocumentType, record.DocumentTitle, record.DocumentDescription, record.DocumentActive)
    End Function

    ''' <summary>
    ''' Converts each element in order, and a Nothing element becomes a Nothing entry. The list
    ''' argument must not be Nothing, since it is enumerated directly.
    ''' </summary>
    Private Shared Function GetDocumentFavoriteListFromDocumentFavoriteDetailsList(ByVal recordset As List(Of DocumentFavoriteDetails)) As List(Of DocumentFavorite)
        Dim recordList As New List(Of DocumentFavorite)

        For Each record As DocumentFavoriteDetails In recordset
            recordList.Add(GetDocumentFavoriteFromDocumentFavoriteDetails(record))
        Next record

        Return recordList
    End Function

#End Region

End Class
