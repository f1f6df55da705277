' Serves user-to-folder permission rows to data-bound pages, sitting between them and
' SiteProvider.GeneralData. Read methods build a key from the user ID, plus the folder ID for the
' single check. When caching is enabled and the key holds a value, they return it. Otherwise they
' load from the data layer, convert details records into UserFolderSecurity objects and hand the
' result to CacheData. Write methods call the data layer first and then call PurgeCacheItems with
' the start of the affected keys, so later reads reload.
Imports System.ComponentModel
Imports System.Web.Caching

Imports JalnoNix

<DataObject()>
Public Class UserFolderSecurity

    Inherits RSBase

#Region "Properties"
    Private _UserID As Int32
    Property UserID() As Int32
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Int32)
            _UserID = Value
        End Set
    End Property


    Private _FolderID As Int32
    Property FolderID() As Int32
        Get
            Return _FolderID
        End Get
        Set(ByVal Value As Int32)
            _FolderID = Value
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New()
    End Sub


    ''' <summary>
    ''' Only the link and modification fields are set here. ID stays 0, and AddedBy and AddedDate
    ''' keep the RSBase defaults of an empty string and the construction time.
    ''' </summary>
    Public Sub New(ByVal UserID As Integer, ByVal FolderID As Integer, ByVal ModifiedBy As String, ByVal ModifiedDate As DateTime)
        Me.UserID = UserID
        Me.FolderID = FolderID

        Me.ModifiedBy = ModifiedBy
        Me.ModifiedDate = ModifiedDate
    End Sub
#End Region

#Region "Private Conversion Methods"
    Private Shared Function GetUserFolderSecurityFromUserFolderSecurityDetails(ByVal record As JalnoNix.UserFolderSecurityDetails) As UserFolderSecurity
        If (IsNothing(record)) Then
            Return Nothing
        Else
            Return New UserFolderSecurity(record.UserID,
                       record.FolderID,
                       record.ModifiedBy,
                       record.ModifiedDate)
        End If
    End Function

    ''' <summary>
    ''' recordset must not be Nothing, since For Each over Nothing throws. An empty recordset gives
    ''' an empty list, which is non-null and so is cached like any other result.
    ''' </summary>
    Private Shared Function GetUserFolderSecurityListFromUserFolderSecurityDetailsList(ByVal recordset As List(Of JalnoNix.UserFolderSecurityDetails)) As List(Of UserFolderSecurity)
        Dim records As List(Of UserFolderSecurity) = New List(Of UserFolderSecurity)()
        For Each record As JalnoNix.UserFolderSecurityDetails In recordset
            records.Add(GetUserFolderSecurityFromUserFolderSecurityDetails(record))
        Next
        Return records
    End Function
#End Region

#Region "Methods"

    ''' <summary>
    ''' For user 5 the key is "userFolderSecurity_User5". The DataSet key and the folder-check key
    ''' append to this same text, so all three start with it and fall under the per-user purge in
    ''' the write methods.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select, True)>
    Public Shared Function GetUserFolderSecurityByUserID(ByVal userID As Integer) As List(Of UserFolderSecurity)
        'Create a cache key for the userFolderSecurity data
        Dim cacheKey As String = "userFolderSecurity_User" & userID.ToString

        'Attempt to load the userFolderSecurity
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), List(Of UserFolderSecurity))
        Else
            Dim records As List(Of UserFolderSecurity) = GetUserFolderSecurityListFromUserFolderSecurityDetailsList(SiteProvider.GeneralData.GetUserFolderSecurityByUserID(userID))
            CacheData(cacheKey, records)
            Return records
        End If
    End Function


    ''' <summary>
    ''' The key for user 5 is "userFolderSecurity_User5DS". This keeps the DataSet apart from the
    ''' list cached under "userFolderSecurity_User5", so each method's cast only ever meets its own
    ''' type.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select)>
    Public Shared Function GetUserFolderSecurityDS(ByVal userID As Integer) As DataSet
        'Create a cache key for the userFolderSecurity data
        Dim cacheKey As String = "userFolderSecurity_User" & userID & "DS"

        'Attempt to load the userFolderSecurity
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), DataSet)
        Else
            Dim records As DataSet = (SiteProvider.GeneralData.GetUserFolderSecurityDS(userID))
            CacheData(cacheKey, records)
            Return records
        End If
    End Function


    ''' <summary>
    ''' The parameters come folder first, but the data-layer call below takes the user first. For
    ''' user 5 and folder 3 the key is "userFolderSecurity_User5_Folder3".
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select)>
    Public Shared Function IsUserAuthorizedToFolder(ByVal folderID As Integer, ByVal userID As Integer) As Boolean
        Dim Result As Boolean = False

        'Create a cache key for the userFolderSecurity data
        Dim cacheKey As String = "userFolderSecurity_User" & userID.ToString & "_Folder" & folderID.ToString

        'Attempt to load the userFolderSecurity
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            ' A cached False is a boxed Boolean, not Nothing. Denials are therefore served from
            ' the cache just like grants until the entry expires.
            Result = CType(Cache(cacheKey), Boolean)
        Else
            Result = SiteProvider.GeneralData.IsUserAuthorizedToFolder(userID, folderID)
            CacheData(cacheKey, Result)
        End If

        Return Result
    End Function


    <DataObjectMethod(DataObjectMethodType.Insert, True)>
    Public Shared Function InsertUserFolderSecurity(ByVal userID As Integer, ByVal folderID As Integer, ByVal userName As String) As Integer

        Dim record As New JalnoNix.UserFolderSecurityDetails(userID, folderID, userName, Now())
        Dim result As Integer = SiteProvider.GeneralData.InsertUserFolderSecurity(record)

        'Invalidate the cache
        PurgeCacheItems("userFolderSecurity_User" & userID.ToString)

        Return result
    End Function

    <DataObjectMethod(DataObjectMethodType.Delete, True)>
    Public Shared Function DeleteUserFolderSecurityByUserIDAndFolderID(ByVal userID As Integer, ByVal folderID As Integer) As Boolean
        Dim result As Boolean = SiteProvider.GeneralData.DeleteUserFolderSecurityByUserIDAndFolderID(userID, folderID)

        'Invalidate the cache
        PurgeCacheItems("userFolderSecurity_User" & userID.ToString)

        Return result
    End Function

    <DataObjectMethod(DataObjectMethodType.Delete)>
    Public Shared Function DeleteUserFolderSecurityByUserID(ByVal userID As Integer) As Boolean
        Dim result As Boolean = SiteProvider.GeneralData.DeleteUserFolderSecurityByUserID(userID)

        'Invalidate the cache
        PurgeCacheItems("userFolderSecurity_User" & userID.ToString)

        Return result
    End Function

    ''' <summary>
    ''' A folder's rows may belong to many users, so no single user key applies. The purge uses the
    ''' bare "userFolderSecurity" start, which begins every key this class builds.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete)>
    Public Shared Function DeleteUserFolderSecurityByFolderID(ByVal folderID As Integer) As Boolean
        Dim result As Boolean = SiteProvider.GeneralData.DeleteUserFolderSecurityByFolderID(folderID)

        'Invalidate the cache
        PurgeCacheItems("userFolderSecurity")

        Return result
    End Function
#End Region

End Class
