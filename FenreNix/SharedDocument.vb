' Business object for shared-document records, each linking a document ID to a folder ID along
' with who modified it and when. Reads map DAL.SharedDocumentDetails rows into SharedDocument
' objects and cache each folder's list under "sharedDocument_FolderID" plus the folder ID when
' Globals.Settings.Report.EnableCaching is on. Inserts and deletes write through
' DAL.SiteProvider.GeneralData first and then purge the folder keys, so the next read reloads.
Imports System.ComponentModel
Imports System.Collections.Generic

Imports Dorveno.Common


''' <summary>
''' The business object that is used to retrieve shared document information
''' </summary>
<DataObject()> _
Public Class SharedDocument
    Inherits RSBase

#Region " Constructors "
    Public Sub New()
    End Sub

    Public Sub New(ByVal documentID As Integer, ByVal folderID As Integer, ByVal modifiedBy As String, ByVal modifiedDate As DateTime)

        Me.DocumentID = documentID
        Me.FolderID = folderID
        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate

    End Sub

#End Region

#Region " Override Methods "
#End Region

#Region " Internal Static Methods "
    ''' <summary>
    ''' A Nothing record maps to Nothing, and the list mapper keeps such entries in place rather
    ''' than skipping them.
    ''' </summary>
    Private Shared Function GetSharedDocumentFromSharedDocumentDetails(ByVal record As DAL.SharedDocumentDetails) As SharedDocument
        If IsNothing(record) Then
            Return Nothing
        Else

            Return New SharedDocument(record.DocumentID, record.FolderID, record.ModifiedBy, record.ModifiedDate)

        End If

    End Function

    ''' <summary>
    ''' A Nothing list makes For Each throw NullReferenceException, so GetSharedDocumentsByFolderID
    ''' relies on the data layer returning a list.
    ''' </summary>
    Private Shared Function GetSharedDocumentListFromSharedDocumentDetailsList(ByVal recordset As List(Of DAL.SharedDocumentDetails)) As List(Of SharedDocument)
        Dim _result As List(Of SharedDocument) = New List(Of SharedDocument)

        For Each record As DAL.SharedDocumentDetails In recordset
            _result.Add(GetSharedDocumentFromSharedDocumentDetails(record))
        Next

        Return _result

    End Function
#End Region

#Region " Methods "

    ''' <summary>
    ''' Folder 12 is cached as "sharedDocument_FolderID12". An empty list is not Nothing, so a
    ''' folder with no documents can still be served from the cache.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select, True)> _
    Public Shared Function GetSharedDocumentsByFolderID(ByVal folderID As Integer) As List(Of SharedDocument)
        Dim _result As List(Of SharedDocument)
        Dim _cacheKey As String = "sharedDocument_FolderID" & folderID.ToString

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), List(Of SharedDocument))
        Else
            _result = SharedDocument.GetSharedDocumentListFromSharedDocumentDetailsList(DAL.SiteProvider.GeneralData.GetSharedDocumentByFolderID(folderID))

            CacheData(_cacheKey, _result)
        End If

        Return _result
    End Function

    ''' <summary>
    ''' Builds the DAL record directly from the arguments and returns the data layer's integer
    ''' unchanged.
    ''' </summary>
    Public Shared Function InsertSharedDocument(ByVal documentID As Integer, ByVal folderID As Integer, ByVal modifiedBy As String, ByVal modifiedDate As DateTime) As Integer
        Dim _record As New DAL.SharedDocumentDetails(documentID, folderID, modifiedBy, modifiedDate)
        Dim _result As Integer = DAL.SiteProvider.GeneralData.InsertSharedDocument(_record)

        ' The purge runs only after the insert returns, so nothing is purged if the insert
        ' throws. Folder 12 gives "sharedDocument_FolderID12".
        PurgeCacheItems("sharedDocument_FolderID" & folderID.ToString)

        Return _result

    End Function

    Public Shared Function DeleteSharedDocumentByDocumentID(ByVal documentID As Integer) As Boolean
        Dim _result As Boolean = DAL.SiteProvider.GeneralData.DeleteSharedDocumentByDocumentID(documentID)

        ' The document's folders are not known here, so every cached folder list is purged. As
        ' above, the purge follows the database call.
        PurgeCacheItems("sharedDocument_FolderID")

        Return _result
    End Function

    ''' <summary>
    ''' Purges only this folder's key, the same key GetSharedDocumentsByFolderID fills.
    ''' </summary>
    Public Shared Function DeleteSharedDocumentByFolderID(ByVal folderID As Integer) As Boolean
        Dim _result As Boolean = DAL.SiteProvider.GeneralData.DeleteSharedDocumentByFolderID(folderID)

        PurgeCacheItems("sharedDocument_FolderID" & folderID.ToString)

        Return _result
    End Function
#End Region

#Region " Properties "
    Public Property DocumentID() As Integer

    Public Property FolderID() As Integer

#End Region

End Class
