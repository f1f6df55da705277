' Holds an export folder path with its added and modified audit fields, and converts the data
' layer's ExportFolderDetails records into these objects. Reads of the whole list and of one
' folder by ID are served from the shared cache under keys that begin with "exportFolder" when
' caching is enabled; otherwise they are fetched through SiteProvider.GeneralData and then stored.
' Insert, update and delete first write through the data layer and then pass "exportFolder" to
' PurgeCacheItems, so the list and single-folder entries are fetched again afterwards. Write
' timestamps come from the server clock through Now().
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports JalnoNix


''' <summary>
''' This class contains the information about an export folder
''' </summary>
#Region "Class: ExportFolder"
<DataObjectAttribute()>
Public Class ExportFolder
    Inherits RSBase
#Region "Member Variables"
    Private _FolderPath As String
#End Region


#Region "Properties"
    ''' <summary>
    ''' Gets or sets the ExportFolder Path.
    ''' </summary>
    ''' <value>Path of Export Folder</value>
    Public Property FolderPath() As String
        Get
            Return _FolderPath
        End Get
        Set(ByVal Value As String)
            _FolderPath = Value
        End Set
    End Property
#End Region


#Region "Constructor"

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Sets the path and the four audit properties inherited from the base class; the populate
    ''' helper passes the record's fields in this order.
    ''' </summary>
    Public Sub New(ByVal ID As Integer,
                ByVal folderPath As String,
                ByVal addedBy As String,
                ByVal addedDate As Date,
                ByVal modifiedBy As String,
                ByVal modifiedDate As Date)

        MyBase.ID = ID
        Me.FolderPath = folderPath
        Me.AddedBy = addedBy
        Me.AddedDate = addedDate
        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate

    End Sub
#End Region


#Region "Populate Objects"

    ''' <summary>
    ''' A Nothing record yields Nothing, which GetExportFolderByID then returns to its caller.
    ''' </summary>
    Private Shared Function GetExportFolderFromExportFolderDetails(ByVal record As DAL.ExportFolderDetails) As ExportFolder

        If (IsNothing(record)) Then
            Return Nothing
        End If

        Return New ExportFolder(
                record.ID,
                record.FolderPath,
                record.AddedBy,
                record.AddedDate,
                record.ModifiedBy,
                record.ModifiedDate
                )


    End Function

    ''' <summary>
    ''' One object per record, in the data layer's order; an empty list maps to an empty list.
    ''' </summary>
    Private Shared Function GetExportFolderListFromExportFolderDetailsList(ByVal recordset As List(Of DAL.ExportFolderDetails)) As List(Of ExportFolder)

        Dim list As List(Of ExportFolder) = New List(Of ExportFolder)

        For Each item As DAL.ExportFolderDetails In recordset
            list.Add(GetExportFolderFromExportFolderDetails(item))
        Next

        Return list

    End Function

#End Region


#Region "Public Methods"

    ''' <summary>
    ''' Gets list of ExportFolders.
    ''' </summary>
    ''' <returns>Generic List of ExportFolders</returns>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Select, False)>
    Public Shared Function GetExportFolders() As List(Of ExportFolder)

        ' A single key holds the whole list, so a change to any one folder must drop it as well;
        ' each write method below does this.
        Dim key As String = "exportFolder"

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(key)) Then
            Return CType(Cache(key), Generic.List(Of ExportFolder))
        End If

        Dim info As List(Of ExportFolder) = GetExportFolderListFromExportFolderDetailsList(SiteProvider.GeneralData.GetExportFolders())

        CacheData(key, info)

        Return info

    End Function

    ''' <summary>
    ''' Gets ExportFolder by unique ID.
    ''' </summary>
    ''' <returns>ExportFolder</returns>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Select, True)>
    Public Shared Function GetExportFolderByID(ByVal ID As Integer) As ExportFolder

        ' The integer joins straight onto the text: ID 12 gives "exportFolder_ID12", which also
        ' begins with "exportFolder".
        Dim key As String = "exportFolder_ID" & ID

        ' A Nothing cache entry is treated as a miss, so an ID with no folder is looked up again
        ' on every call.
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(key)) Then
            Return CType(Cache(key), ExportFolder)
        End If

        Dim info As ExportFolder = GetExportFolderFromExportFolderDetails(SiteProvider.GeneralData.GetExportFolderByID(ID))

        CacheData(key, info)

        Return info

    End Function

    ''' <summary>
    ''' Insert ExportFolder.
    ''' </summary>
    ''' <param name="folderPath">ExportFolder path.</param>
    ''' <param name="addedBy">User who added the record.</param>
    ''' <param name="modifiedBy">User who modified the record.</param>
    ''' <returns>ExportFolder unique ID.</returns>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Insert, True)>
    Public Shared Function InsertExportFolder(ByVal folderPath As String, ByVal addedBy As String, ByVal modifiedBy As String) As Integer

        ' ID 0 for a new row; AddedDate and ModifiedDate come from two separate Now() calls, and
        ' the data layer's new ID is returned.
        Dim details As DAL.ExportFolderDetails = New DAL.ExportFolderDetails(
            0, folderPath, addedBy, Now(), modifiedBy, Now())

        Dim retVal As Integer = SiteProvider.GeneralData.InsertExportFolder(details)

        PurgeCacheItems("exportFolder")

        Return retVal

    End Function

    ''' <summary>
    ''' Update ExportFolder.
    ''' </summary>
    ''' <param name="ID">ExportFolder unique ID.</param>
    ''' <param name="folderPath">ExportFolder path.</param>
    ''' <param name="modifiedBy">User who modified the record.</param>
    ''' <returns>Boolean.</returns>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Update, True)>
    Public Shared Function UpdateExportFolder(ByVal ID As Integer, ByVal folderPath As String, ByVal modifiedBy As String) As Boolean

        ' Only ID, path and ModifiedBy come from the caller; in these details AddedBy is an empty
        ' string and AddedDate is the current time.
        Dim details As DAL.ExportFolderDetails = New DAL.ExportFolderDetails(
            ID, folderPath, "", Now(), modifiedBy, Now())

        Dim retVal As Boolean = SiteProvider.GeneralData.UpdateExportFolder(details)

        ' Purged after the write, so a stale path is not served from either the list key or the
        ' per-ID key.
        PurgeCacheItems("exportFolder")

        Return retVal

    End Function

    ''' <summary>
    ''' Delete ExportFolder.
    ''' </summary>
    ''' <param name="ID">ExportFolder unique ID.</param>
    ''' <returns>Boolean.</returns>
    <System.ComponentModel.DataObjectMethodAttribute(ComponentModel.DataObjectMethodType.Delete, True)>
    Public Shared Function DeleteExportFolderByID(ByVal ID As Integer) As Boolean

        ' The delete result is returned after the purge, so the cache is cleared whether or not
        ' the delete succeeded.
        Dim retVal As Boolean = SiteProvider.GeneralData.DeleteExportFolderByID(ID)

        PurgeCacheItems("exportFolder")

        Return retVal

    End Function


#End Region

End Class

#End Region
