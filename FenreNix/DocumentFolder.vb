' Keeps report folders as database records and as matching directories under
' BasePath\ReportFolders, and keeps the two in step. Reads follow one cache pattern: when caching
' is enabled and the key holds a value, that value is returned; otherwise SiteProvider.GeneralData
' is queried, its DocumentFolderDetails rows are mapped to DocumentFolder objects, and the result
' is stored with CacheData. A folder's path is rebuilt by walking parent records until an ID of
' zero or less, and GetPath turns that path into a physical directory, with IsUnderReportFolders
' checking each path that insert, update or delete touches. Insert, update and delete change the
' disk first and the database second, then purge the cached folder entries. Deleting is recursive:
' child records go first, then the directory tree in one step, then security rows, documents and
' the folder row.
Imports System.IO
Imports System.Configuration
Imports System.ComponentModel
Imports Dorveno.Common
Imports JalnoNix

''' <summary>
''' ID, ModifiedBy and ModifiedDate are set in the constructor but not declared here; they come
''' through RSBase. DataObject marks the class as a business object for ObjectDataSource-style data
''' binding, and the DataObjectMethod attributes below mark which shared methods serve Select,
''' Insert, Update and Delete.
''' </summary>
<DataObject()> _
Public Class DocumentFolder
    Inherits RSBase

    Private _ReportListImage As String

    ' Methods
    Public Shared Function IsAuthorizedFolder(ByVal folderID As Integer, ByVal userID As Integer) As Boolean
        ' Begin caching
        Dim cacheKey As [String] = "documentFolder_IsAuthorized_" + folderID.ToString() + "_" + userID.ToString()
        ' The cache key carries both IDs, so folder 4 for user 9 is stored under
        ' documentFolder_IsAuthorized_4_9 and never mixes with another user's answer for the same
        ' folder.
        Dim result As Boolean = False
        ' A cached False is still a non-Nothing boxed value, so a negative answer is reused just
        ' like a positive one until the entry is purged.
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), Boolean)
        Else
            result = SiteProvider.GeneralData.IsAuthorizedFolder(folderID, userID)
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result

    End Function

    ''' <summary>
    ''' Checks for the database record only, with its own cache key per ID; it can disagree with
    ''' FolderExistsOnDisk when the directory was removed or never created.
    ''' </summary>
    Public Shared Function FolderExists(ByVal FolderID As Integer) As Boolean
        ' Begin caching
        Dim cacheKey As [String] = "documentFolder_IsFound_" + FolderID.ToString()
        Dim result As Boolean = False
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), Boolean)
        Else
            result = SiteProvider.GeneralData.DoesFolderExist(FolderID)
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result

    End Function

    ''' <summary>
    ''' Checks the disk only, using the path GetPath builds from the current chain of database
    ''' records.
    ''' </summary>
    Public Shared Function FolderExistsOnDisk(ByVal FolderID As Integer) As Boolean
        Dim PhysicalFolder As New DirectoryInfo(GetPath(FolderID))
        Return PhysicalFolder.Exists()
    End Function

    ''' <summary>
    ''' Passes Nothing through, so callers can test for a missing folder with Is Nothing instead of
    ''' catching an error.
    ''' </summary>
    Private Shared Function GetDocumentFolderFromDocumentFolderDetails(record As DocumentFolderDetails) As DocumentFolder
        If IsNothing(record) Then
            Return Nothing
        Else
            Return New DocumentFolder(record.ID _
            , record.ParentID _
            , record.FolderName _
            , record.FolderDescription _
            , record.SharedFolder _
            , record.ModifiedBy _
            , record.ModifiedDate)
        End If
    End Function
    ''' <summary>
    ''' Keeps the order of the rows; an empty recordset gives an empty list, but the recordset
    ''' itself must not be Nothing, because For Each over Nothing throws.
    ''' </summary>
    Private Shared Function GetDocumentFolderListFromDocumentFolderDetailsList(ByVal recordset As List(Of DocumentFolderDetails)) As List(Of DocumentFolder)
        ' Instantiate the list to add to
        Dim newList As New List(Of DocumentFolder)
        Dim record As DocumentFolderDetails
        ' Iterate through the data reader and create list
        For Each record In recordset
            newList.Add(GetDocumentFolderFromDocumentFolderDetails(record))
        Next
        ' Finally, return the list
        Return newList
    End Function

    Public Property ParentID() As Integer
    Public Property FolderName() As String
    ''' <summary>
    ''' Defaults to an empty string, so a folder built with the parameterless constructor never
    ''' carries a Nothing description.
    ''' </summary>
    Public Property FolderDescription() As String = ""
    Public Property SharedFolder() As Boolean
    ''' <summary>
    ''' Computed on every read from the database chain rather than stored, so it follows the
    ''' folder's current parent and names.
    ''' </summary>
    Public ReadOnly Property PhysicalPath() As String
        Get
            Return DocumentFolder.GetPath(ID)
        End Get
    End Property
    ''' <summary>
    ''' Names joined with forward slashes, with the root folder's name stripped; empty when no
    ''' record exists for ID.
    ''' </summary>
    Public ReadOnly Property FullPathFolderName() As String
        Get
            Return DocumentFolder.GetFullFolderPath(ID, False)
        End Get
    End Property

    ''' <summary>
    ''' Builds BasePath\ReportFolders\relative\ with a trailing backslash. With BasePath C:\Base and
    ''' a folder Q1 under Sales under the root, the relative part is Sales\Q1 and the result is
    ''' C:\Base\ReportFolders\Sales\Q1\. BasePath is read from appSettings on every call.
    ''' </summary>
    Private Shared Function GetPath(ByVal FolderID As Integer) As String
        Dim BasePath As String = ConfigurationManager.AppSettings("BasePath")
        Dim FullPath As String = DocumentFolder.GetFullFolderPath(FolderID, False, "\")
        Return String.Format("{0}\ReportFolders\{1}\", BasePath, FullPath)
    End Function

    ''' <summary>
    ''' Path.GetFullPath resolves dot segments first, so C:\Base\ReportFolders\..\Other becomes
    ''' C:\Base\Other and fails the test. The root keeps its trailing backslash, so a sibling such
    ''' as C:\Base\ReportFoldersOld does not match. Case is ignored.
    ''' </summary>
    Private Shared Function IsUnderReportFolders(ByVal candidatePath As String) As Boolean
        Dim BasePath As String = ConfigurationManager.AppSettings("BasePath")
        Dim RootPath As String = Path.GetFullPath(String.Format("{0}\ReportFolders\", BasePath))
        Dim FullCandidate As String = Path.GetFullPath(candidatePath)
        Return FullCandidate.StartsWith(RootPath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Copies a tree recursively and creates destination directories as needed; when the source
    ''' directory does not exist, it does nothing and raises no error.
    ''' </summary>
    Private Shared Sub CopyDirectory(sourcePath As String, destPath As String, overwrite As Boolean)
        Dim sourceDir As New DirectoryInfo(sourcePath)
        Dim destinationDir As New DirectoryInfo(destPath)

        ' Get the each files from the original folder
        If sourceDir.Exists Then
            ' If destination SubDir's folder doesn't exist create it. 
            If Not destinationDir.Exists Then
                destinationDir.Create()
            End If

            ' Get the files from the original folder
            For Each sourceFile As FileInfo In sourceDir.GetFiles
                ' With overwrite True, files already at the destination are replaced; the one
                ' caller in this class passes True.
                If overwrite Then
                    sourceFile.CopyTo(Path.Combine(destinationDir.FullName, sourceFile.Name), True)
                ElseIf Not sourceFile.Exists Then
                    sourceFile.CopyTo(Path.Combine(destinationDir.FullName, sourceFile.Name), False)
                End If
            Next

            ' Copy each subdirectory using recursion. 
            For Each sourceSubDir As DirectoryInfo In sourceDir.GetDirectories
                ' Each subdirectory goes into a directory of the same name under the destination,
                ' and the overwrite flag is passed down every level.
                CopyDirectory((sourceSubDir.FullName), (Path.Combine(destinationDir.FullName, sourceSubDir.Name)), overwrite)
            Next
        End If
    End Sub

    ' Constructors
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Fills every field from a data-layer record; GetDocumentFolderFromDocumentFolderDetails is
    ''' the caller that does this for provider results.
    ''' </summary>
    Public Sub New(ByVal folderID As Integer _
                   , ByVal parentID As Integer _
                   , ByVal folderName As String _
                   , ByVal folderDescription As String _
                   , ByVal sharedFolder As Boolean _
                   , ByVal modifiedBy As String _
                   , ByVal modifiedDate As DateTime)

        Me.ID = folderID
        Me.ParentID = parentID
        Me.FolderName = folderName
        Me.FolderDescription = folderDescription
        Me.SharedFolder = sharedFolder
        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate
    End Sub

    ' Methods
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetFolders() As List(Of DocumentFolder)
        ' Begin caching
        Dim cacheKey As [String] = "documentFolders"
        ' The whole folder list sits under one fixed key, so any insert, update or delete has to
        ' purge it before the next call will reach the database.
        Dim result As List(Of DocumentFolder)
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), List(Of DocumentFolder))
        Else
            result = DocumentFolder.GetDocumentFolderListFromDocumentFolderDetailsList(SiteProvider.GeneralData.GetFolders)
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result
    End Function

    ''' <summary>
    ''' Cached per role, so role 3 is stored under documentFoldersByRoleID3.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetFoldersByRole(ByVal RoleID As Integer) As List(Of DocumentFolder)
        ' Begin caching
        Dim cacheKey As [String] = "documentFoldersByRoleID" + RoleID.ToString()
        Dim result As List(Of DocumentFolder)
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), List(Of DocumentFolder))
        Else
            result = DocumentFolder.GetDocumentFolderListFromDocumentFolderDetailsList(SiteProvider.GeneralData.GetFoldersByRoleID(RoleID))
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result
    End Function

    ''' <summary>
    ''' Returns the provider's DataSet unchanged, with no mapping to DocumentFolder objects.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetFoldersDS() As DataSet
        ' Begin caching
        Dim cacheKey As [String] = "documentFoldersDS"
        Dim result As DataSet
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), DataSet)
        Else
            result = SiteProvider.GeneralData.GetFoldersDS()
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)> _
     Public Shared Function GetRootFolderName() As String
        ' Begin caching
        Dim cacheKey As [String] = "documentFolderRoot"
        Dim result As DocumentFolder
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), DocumentFolder)
        Else
            ' A root record must exist, because result is dereferenced on return without a Nothing
            ' check.
            result = DocumentFolder.GetDocumentFolderFromDocumentFolderDetails(SiteProvider.GeneralData.GetRootFolder)
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result.FolderName
    End Function


    ''' <summary>
    ''' Shares the documentFolderRoot key with GetRootFolderName, so whichever runs first fills the
    ''' cache for the other; both cache the whole DocumentFolder and read different properties from
    ''' it.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
     Public Shared Function GetRootFolderID() As Integer
        ' Begin caching
        Dim cacheKey As [String] = "documentFolderRoot"
        Dim result As DocumentFolder
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), DocumentFolder)
        Else
            result = DocumentFolder.GetDocumentFolderFromDocumentFolderDetails(SiteProvider.GeneralData.GetRootFolder)
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result.ID
    End Function

    ''' <summary>
    ''' The shared folder has its own key, documentFolderShared, and, as with the root, a record
    ''' must exist because result.ID is read without a check.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
     Public Shared Function GetSharedFolderID() As Integer
        ' Begin caching
        Dim cacheKey As [String] = "documentFolderShared"
        Dim result As DocumentFolder
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), DocumentFolder)
        Else
            result = DocumentFolder.GetDocumentFolderFromDocumentFolderDetails(SiteProvider.GeneralData.GetSharedFolder)
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result.ID
    End Function

    ''' <summary>
    ''' Prepends each ancestor's name. For Q1 with ParentID 7, where the record GetFolderByParentID
    ''' returns for 7 is Sales with ParentID 2, and for 2 is Root with ParentID 0, the result is
    ''' Root/Sales/Q1. A ParentID of zero or less returns FolderName alone, and this overload keeps
    ''' the root name.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetFullFolderPath(ByVal FolderName As String, ByVal ParentID As Integer, Optional ByVal SlashType As String = "/") As String
        ' Start with the folder name itself
        Dim FullPath As String = FolderName

        ' Is it a list item?
        If (ParentID > 0) Then
            ' Yes - process the loop
            While (ParentID > 0)
                ' Get the document folder and add to the linked list if found
                Dim df As DocumentFolder = DocumentFolder.GetFolderByParentID(ParentID)
                ' When a link in the chain is missing, every child record under that parent ID is
                ' deleted from the database (directories stay on disk) and an empty path is
                ' returned at once.
                If df Is Nothing Then
                    DocumentFolder.DeleteFromDBByParentID(ParentID)
                    FullPath = ""
                    Return FullPath
                End If

                ' Update the parent ID
                ParentID = df.ParentID

                ' Update the full path
                FullPath = df.FolderName + SlashType + FullPath
            End While
        End If

        ' Return the data
        Return FullPath
    End Function

    ''' <summary>
    ''' Same parent walk as the overload above, followed by an optional strip of the root folder's
    ''' name.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetFullFolderPath(ByVal FolderName As String, ByVal ParentID As Integer, ByVal WithDorvenoPrefix As Boolean, Optional ByVal SlashType As String = "/") As String
        ' Start with the folder name itself
        Dim FullPath As String = FolderName

        ' Is it a list item?
        If (ParentID > 0) Then
            ' Yes - process the loop
            While (ParentID > 0)
                ' Get the document folder and add to the linked list if found
                Dim df As DocumentFolder = DocumentFolder.GetFolderByParentID(ParentID)
                ' Same missing-link handling as the overload above; because of the early return,
                ' the prefix step below does not run.
                If df Is Nothing Then
                    DocumentFolder.DeleteFromDBByParentID(ParentID)
                    FullPath = ""
                    Return FullPath
                End If

                ' Update the parent ID
                ParentID = df.ParentID

                ' Update the full path
                FullPath = df.FolderName + SlashType + FullPath
            End While
        End If

        ' Do we need to remove the Dorveno prefix?
        If WithDorvenoPrefix = False Then
            ' With root name Dorveno, Dorveno/Sales/Q1 loses 8 characters (7 plus the separator)
            ' and becomes Sales/Q1. A path that is exactly Dorveno becomes empty, because Math.Min
            ' caps the start index at 7.
            Dim DorvenoPrefix As String = GetRootFolderName()
            If FullPath.StartsWith(DorvenoPrefix) Then
                FullPath = FullPath.Substring(Math.Min(DorvenoPrefix.Length + 1, FullPath.Length))
            End If
        End If

        ' Return the data
        Return FullPath
    End Function

    ''' <summary>
    ''' Looks the folder up by ID, then hands its name and ParentID to the overload above. An
    ''' unknown ID gives an empty path.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetFullFolderPath(ByVal FolderID As Integer, ByVal WithDorvenoPrefix As Boolean, Optional ByVal SlashType As String = "/") As String
        Dim df As DocumentFolder = DocumentFolder.GetFolderByFolderID(FolderID)
        If df IsNot Nothing Then
            ' A record whose ParentID is its own ID is deleted from the database only
            ' (DeletePhysicalFolder False), and an empty path is returned instead of a walk.
            If df.ID = df.ParentID Then
                Dim FullPath As String = ""
                DeleteFromDB(df.ID, False)
                Return FullPath
            Else
                Return DocumentFolder.GetFullFolderPath(df.FolderName, df.ParentID, WithDorvenoPrefix, SlashType)
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Cached per ID as documentFolder_ID plus the number. A Nothing result fails the IsNothing
    ''' test on later calls, so an unknown ID goes back to the database each time.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
     Public Shared Function GetFolderByFolderID(ByVal folderID As Integer) As DocumentFolder
        ' Begin caching
        Dim cacheKey As [String] = "documentFolder_ID" + folderID.ToString()
        Dim result As DocumentFolder
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), DocumentFolder)
        Else
            result = DocumentFolder.GetDocumentFolderFromDocumentFolderDetails(SiteProvider.GeneralData.GetFolderByID(folderID))
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result
    End Function

    ''' <summary>
    ''' GetFullFolderPath uses this to fetch each ancestor's name and ParentID. Its key,
    ''' documentFolder_ParentID plus the number, stays apart from the child-list keys below because
    ''' of their suffixes.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
     Public Shared Function GetFolderByParentID(ByVal parentID As Integer) As DocumentFolder
        ' Begin caching
        Dim cacheKey As [String] = "documentFolder_ParentID" + parentID.ToString()
        Dim result As DocumentFolder
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), DocumentFolder)
        Else
            result = DocumentFolder.GetDocumentFolderFromDocumentFolderDetails(SiteProvider.GeneralData.GetFolderByParentID(parentID))
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result
    End Function

    ''' <summary>
    ''' The ChildFolders suffix keeps this list apart from the single folder cached for the same
    ''' number by GetFolderByParentID.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
     Public Shared Function GetChildFolders(ByVal parentID As Integer) As List(Of DocumentFolder)
        ' Begin caching
        Dim cacheKey As [String] = "documentFolder_ParentID" + parentID.ToString() + "ChildFolders"
        Dim result As List(Of DocumentFolder)
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), List(Of DocumentFolder))
        Else
            result = DocumentFolder.GetDocumentFolderListFromDocumentFolderDetailsList(SiteProvider.GeneralData.GetChildFolders(parentID))
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result
    End Function

    ''' <summary>
    ''' A separate suffix keeps the security-filtered list and the unfiltered list for one parent
    ''' from overwriting each other.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
     Public Shared Function GetChildFoldersWithSecurity(ByVal parentID As Integer) As List(Of DocumentFolder)
        ' Begin caching
        Dim cacheKey As [String] = "documentFolder_ParentID" + parentID.ToString() + "ChildFoldersWithSecurity"
        Dim result As List(Of DocumentFolder)
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(BizObject.Cache(cacheKey)) Then
            result = CType(BizObject.Cache(cacheKey), List(Of DocumentFolder))
        Else
            result = DocumentFolder.GetDocumentFolderListFromDocumentFolderDetailsList(SiteProvider.GeneralData.GetChildFoldersWithSecurity(parentID))
            CacheData(cacheKey, result)
        End If

        ' Finally return the results
        Return result
    End Function

    ' Insert
    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
     Public Shared Function InsertIntoDB(ByVal FolderName As String, ByVal ParentID As Integer, ByVal FolderDescription As String, ByVal oUser As User) As Integer
        ' Create the path
        Dim BasePath As String = ConfigurationManager.AppSettings("BasePath")
        ' The relative path uses backslashes and drops the root name, so Q1 under Sales gives
        ' Sales\Q1 and NewFolderPath BasePath\ReportFolders\Sales\Q1.
        Dim FullFolderName As String = DocumentFolder.GetFullFolderPath(FolderName, ParentID, False, "\")
        Dim NewFolderPath As String
        NewFolderPath = BasePath & "\ReportFolders\" & FullFolderName
        ' Checked before anything is created, so a name whose dot segments climb out of
        ' ReportFolders leaves neither a directory nor a record behind.
        If Not IsUnderReportFolders(NewFolderPath) Then
            Throw New ArgumentException("Invalid folder name", "FolderName")
        End If

        ' Create the folder path if needed
        If Directory.Exists(NewFolderPath) = False Then
            Directory.CreateDirectory(NewFolderPath)
        End If

        ' Add to the database
        Dim doc As New DocumentFolderDetails(0, ParentID, FolderName, FolderDescription, False, oUser.UserLogin, DateTime.Now)
        ' The record goes in with ID 0 and SharedFolder False, and the provider hands back the new
        ' ID, which is also the return value.
        Dim NewID = SiteProvider.GeneralData.InsertDocumentFolder(doc)
        ' Uses the same documentFolder string that begins every cache key in this class, so cached
        ' lists and lookups are fetched again afterwards.
        BizObject.PurgeCacheItems("documentFolder")

        ' Should we update the security for the current user?
        If oUser.IsAdministrator = True Then
            ' Yes - pull all the roles for the current user
            Dim assignedRoles As List(Of SecurityRole) = SecurityRole.GetAssignedRoles(oUser.ID)

            ' Loop through the roles, where the current user is an administrator, updating the security
            For Each role As SecurityRole In assignedRoles
                ' Only administrator roles that already hold a security entry on the parent get
                ' one on the new folder, so the new folder takes over the parent's grants for
                ' those roles alone.
                If (role.IsAdministrator = True) Then
                    ' Were updating the parent folder (since it didn't exist until the insert)
                    If FolderSecurity.FolderSecurityExists(role.ID, ParentID) Then
                        FolderSecurity.InsertFolderSecurity(role.ID, NewID)
                    End If
                End If
            Next
        End If

        ' Finally return the data
        Return NewID
    End Function


    ' Update
    <DataObjectMethod(DataObjectMethodType.Update, True)> _
  Public Shared Sub UpdateFolder(ByVal FolderID As Integer, ByVal FolderName As String, ByVal ParentID As Integer, ByVal FolderDescription As String, ByVal ModifiedBy As String)
        ' FolderID must exist, because oDocFolder is used without a Nothing check. It holds the
        ' stored parent and name from before this update.
        Dim oDocFolder As DocumentFolder = GetFolderByFolderID(FolderID)
        ' The root is never moved or renamed on disk and keeps its stored parent; in its record
        ' only the name text, description and ModifiedBy change.
        Dim RootID As Integer = GetRootFolderID()
        ' Set when the move fails; it also makes the rename step below skip.
        Dim bFolderUpdateErrors As Boolean = False

        ' Should we move the folder
        If (FolderID <> RootID) Then
            ' Yes - are we moving it?
            If oDocFolder.ParentID <> ParentID Then
                ' Yes - get the old path and new path
                Dim SourcePath As String = ""
                Dim DestPath As String = ""
                Try
                    ' Get the paths
                    SourcePath = String.Format("{0}\ReportFolders\{1}", System.Configuration.ConfigurationManager.AppSettings("BasePath"), DocumentFolder.GetFullFolderPath(oDocFolder.FolderName, oDocFolder.ParentID, False, "\"))
                    DestPath = String.Format("{0}\ReportFolders\{1}", System.Configuration.ConfigurationManager.AppSettings("BasePath"), DocumentFolder.GetFullFolderPath(oDocFolder.FolderName, ParentID, False, "\"))
                    ' A path that resolves outside ReportFolders throws inside the Try, so it
                    ' takes the same revert-and-log path as a failed Directory.Move.
                    If Not IsUnderReportFolders(SourcePath) OrElse Not IsUnderReportFolders(DestPath) Then
                        Throw New ArgumentException("Invalid folder name", "FolderName")
                    End If

                    ' Move the folder
                    Directory.Move(SourcePath, DestPath)

                    ' Make a log entry
                    Dim Logger As New Common.Log("", "", "")
                    Logger.WriteComment(String.Format("Moved folder from {0} to {1}", SourcePath, DestPath))
                    Logger.Close()
                Catch ex As Exception
                    ' Setup the error
                    bFolderUpdateErrors = True
                    ' Keep the stored parent and name matching the directory on disk
                    ParentID = oDocFolder.ParentID
                    ' With ParentID and FolderName reverted, the database update below writes back
                    ' values that match the directory still on disk, so a failed move also cancels
                    ' any rename.
                    FolderName = oDocFolder.FolderName

                    ' Log the error
                    Dim Logger As New Common.Log("", "", "")
                    Logger.WriteEntry("ReportFolder.UpdateFolder", "Error moving the folder", String.Format("Moving from {0} to {1}", SourcePath, DestPath))
                    Logger.WriteEntry("ReportFolder.UpdateFolder", "Exception", ex.Message)
                    ' Walks the whole inner exception chain, writing one entry per nested message.
                    Dim InnerEx As Exception = ex.InnerException
                    While InnerEx IsNot Nothing
                        Logger.WriteEntry("ReportFolder.UpdateFolder", "InnerException", InnerEx.Message)
                        InnerEx = InnerEx.InnerException
                    End While
                    Logger.WriteEntry("ReportFolder.UpdateFolder", "StackTrace", ex.StackTrace)
                    Logger.Close()
                End Try
            End If
        End If

        ' Should we rename the directory
        If bFolderUpdateErrors = False Then
            ' Yes - have we changed the name?
            If oDocFolder.FolderName <> FolderName Then
                ' Yes - are we trying to modify the root folder name?
                If (FolderID <> RootID) Then
                    ' Nope - ready to rename (note moving was handled above)
                    Dim SourcePath As String = ""
                    Dim DestPath As String = ""
                    Try
                        ' Get the paths
                        SourcePath = String.Format("{0}\ReportFolders\{1}", System.Configuration.ConfigurationManager.AppSettings("BasePath"), DocumentFolder.GetFullFolderPath(oDocFolder.FolderName, ParentID, False, "\"))
                        DestPath = String.Format("{0}\ReportFolders\{1}", System.Configuration.ConfigurationManager.AppSettings("BasePath"), DocumentFolder.GetFullFolderPath(FolderName, ParentID, False, "\"))
                        If Not IsUnderReportFolders(SourcePath) OrElse Not IsUnderReportFolders(DestPath) Then
                            Throw New ArgumentException("Invalid folder name", "FolderName")
                        End If

                        ' First we must copy (to not cause security to change)
                        CopyDirectory(SourcePath, DestPath, True)

                        ' Then delete the old folder
                        Dim FolderToDelete As New DirectoryInfo(SourcePath)
                        ' The old folder is deleted only after a full copy, so a failed copy
                        ' leaves the original in place, and the catch then restores the old name.
                        FolderToDelete.Delete(True)

                        ' Make a log entry
                        Dim Logger As New Common.Log("", "", "")
                        Logger.WriteComment(String.Format("Renamed folder from {0} to {1}", SourcePath, DestPath))
                        Logger.Close()
                    Catch ex As Exception
                        ' Keep the stored name matching the directory on disk
                        FolderName = oDocFolder.FolderName

                        ' Log the error
                        Dim Logger As New Common.Log("", "", "")
                        Logger.WriteEntry("ReportFolder.UpdateFolder", "Error renaming the folder", String.Format("Renaming from {0} to {1}", SourcePath, DestPath))
                        Logger.WriteEntry("ReportFolder.UpdateFolder", "Exception", ex.Message)
                        Dim InnerEx As Exception = ex.InnerException
                        While InnerEx IsNot Nothing
                            Logger.WriteEntry("ReportFolder.UpdateFolder", "InnerException", InnerEx.Message)
                            InnerEx = InnerEx.InnerException
                        End While
                        Logger.WriteEntry("ReportFolder.UpdateFolder", "StackTrace", ex.StackTrace)
                        Logger.Close()
                    End Try
                End If
            End If
        End If

        ' Are we saving the root folder
        If (FolderID <> RootID) Then
            ' No - save as normal
            Dim doc As New DocumentFolderDetails(FolderID, ParentID, FolderName, FolderDescription, False, ModifiedBy, DateTime.Now)
            ' Writes whatever values the disk steps left: after a failed move or rename, the old
            ' parent or name is stored, while description, ModifiedBy and ModifiedDate still
            ' change.
            SiteProvider.GeneralData.UpdateDocumentFolder(doc)
            BizObject.PurgeCacheItems("documentFolder")
        Else
            ' Yes - don't change the parent
            Dim doc As New DocumentFolderDetails(FolderID, oDocFolder.ParentID, FolderName, FolderDescription, False, ModifiedBy, DateTime.Now)
            ' The root keeps oDocFolder.ParentID whatever ParentID was passed in.
            SiteProvider.GeneralData.UpdateDocumentFolder(doc)
            BizObject.PurgeCacheItems("documentFolder")
        End If
    End Sub


    ' Delete
    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
     Public Shared Function DeleteFromDB(ByVal folderID As Integer, Optional ByVal DeletePhysicalFolder As Boolean = True) As Integer
        ' Check to see if this folderID is the system folder
        Dim folder As DocumentFolder = DocumentFolder.GetFolderByFolderID(folderID)
        ' The __System folder is never deleted and 98 is returned. Since a parent's loop below
        ' expects 1, a parent that contains __System also stops and returns 0. The folder must
        ' exist, because its name is read without a check.
        If folder.FolderName = "__System" Then
            Return 98
        End If

        'Get the child folders for this parent
        Dim ReportFolders As List(Of DocumentFolder)
        ' Children are read straight from the provider rather than the cache, so the list reflects
        ' the current rows.
        ReportFolders = DocumentFolder.GetDocumentFolderListFromDocumentFolderDetailsList(SiteProvider.GeneralData.GetChildFolders(folderID))
        Dim FolderDeleteErrors As Boolean = False

        'For each folder - this will remove the children anyway but delete has been overloaded to delete folders
        For Each rf As DocumentFolder In ReportFolders
            'If the parentid is not the same as the folder id then we will delete the child folders of this folder
            If rf.ID <> rf.ParentID Then
                ' Children are deleted with DeletePhysicalFolder False, because the recursive
                ' delete of this folder's directory below takes their directories with it. A child
                ' listed as its own parent is skipped, so the recursion cannot loop on it.
                If DocumentFolder.DeleteFromDB(rf.ID, False) <> 1 Then
                    FolderDeleteErrors = True
                End If
            End If
        Next

        ' Delete the physical directory
        If DeletePhysicalFolder = True AndAlso FolderDeleteErrors = False Then
            ' GetPath walks this folder's ancestor records, so it has to run while this folder's
            ' row still exists; the row is deleted only further down.
            Dim FullFolderPath As String = DocumentFolder.GetPath(folderID)
            ' Only a directory that exists and resolves inside ReportFolders is deleted. A missing
            ' directory is not an error, and the database cleanup still runs.
            If Directory.Exists(FullFolderPath) AndAlso IsUnderReportFolders(FullFolderPath) Then
                Try
                    Dim FolderToDelete As New DirectoryInfo(FullFolderPath)
                    FolderToDelete.Delete(True)
                    Dim Logger As New Common.Log("", "", "")
                    Logger.WriteComment("Folder deleted from " & FullFolderPath)
                    Logger.Close()
                Catch ex As Exception
                    ' Update the operation
                    FolderDeleteErrors = True

                    ' Log the error
                    Dim SubEx As String = ""
                    Dim Logger As New Common.Log("", "", "")
                    Logger.WriteComment("DocumentFolder_DeleteFromDB - Error deleting the folder - " + FullFolderPath)
                    Logger.WriteEntry("DocumentFolder_DeleteFromDB", "Error:", ex.Message)
                    Dim InnerEx As Exception = ex.InnerException
                    While InnerEx IsNot Nothing
                        ' Gathers every inner exception into one entry, each with its message and
                        ' source after blank lines.
                        SubEx += String.Format("{0}{0}Inner Exception: {1}{0}{0}Source: {2}", vbNewLine, InnerEx.Message, InnerEx.Source)
                        InnerEx = InnerEx.InnerException
                    End While
                    If SubEx.Trim().Length > 0 Then
                        Logger.WriteEntry("DocumentFolder_DeleteFromDB", "InnerException", SubEx)
                    End If
                    Logger.WriteEntry("DocumentFolder_DeleteFromDB", "StackTrace", ex.StackTrace)
                    Logger.Close()
                End Try
            End If
        End If
        'now remove the folder itself, this dataprovider also deletes all the link between the report and the folder

        Dim SQL As String = ""
        ' Database cleanup runs only when every child and the directory were removed, so any
        ' earlier failure leaves this folder's row and links in place.
        If FolderDeleteErrors = False Then
            Try
                ' Security rows go first, then each document, then the folder row itself; an
                ' exception at any step stops the rest and makes the result 0.
                FolderSecurity.DeleteFolderSecurityByFolderID(folderID)
                UserFolderSecurity.DeleteUserFolderSecurityByFolderID(folderID)
                RowSecurity.DeleteRowSecurityByFolderID(folderID)

                ' Delete the documents
                Dim docs As List(Of Document) = Document.GetDocumentByFolderID(folderID)
                For Each docItem As Document In docs
                    Dim docID As Integer = docItem.ID
                    ' Each document is loaded again by ID and deleted through its own instance
                    ' method.
                    Dim myDoc As Document = Document.GetDocumentByID(docID)
                    myDoc.DeleteDocumentByDocID(docID)
                Next

                ' Delete the folder
                SiteProvider.GeneralData.DeleteDocumentFolderByID(folderID)
                ' Purged only after the row is gone, so no cached list still holds the deleted
                ' folder once this returns 1.
                BizObject.PurgeCacheItems("documentFolder")
                Dim Logger As New Common.Log("", "", "")
                Logger.WriteComment("Folder deleted from database, FolderID: " & folderID)
                Logger.Close()
            Catch ex As Exception
                ' Log the error
                FolderDeleteErrors = True
                Dim Logger As New Common.Log("", "", "")
                Dim SubEx As String = ""
                Logger.WriteEntry("DocumentFolder.DeleteFromDB", "Error deleting folder from the database: ", folderID.ToString())
                Logger.WriteEntry("DocumentFolder.DeleteFromDB", "SQL", SQL)
                Logger.WriteEntry("DocumentFolder.DeleteFromDB", "Exception", ex.Message)
                Dim InnerEx As Exception = ex.InnerException
                While InnerEx IsNot Nothing
                    SubEx += String.Format("{0}{0}Inner Exception: {1}{0}{0}Source: {2}", vbNewLine, InnerEx.Message, InnerEx.Source)
                    InnerEx = InnerEx.InnerException
                End While
                If SubEx.Trim().Length > 0 Then
                    Logger.WriteEntry("DocumentFolder_DeleteFromDB", "InnerException", SubEx)
                End If
                Logger.WriteEntry("DocumentFolder.DeleteFromDB", "StackTrace", ex.StackTrace)
                Logger.Close()
            End Try
        End If

        ' Return the data
        If FolderDeleteErrors = True Then
            ' Returns 0 for a failure in the children, the directory or the database, and 1 only
            ' when all of them were removed.
            Return 0
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Deletes the database records of every direct child of ParentID, and through DeleteFromDB
    ''' their descendants too, while leaving directories on disk. Each result is ignored, so one
    ''' failed child does not stop the others.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete, False)>
    Public Shared Sub DeleteFromDBByParentID(ParentID As Integer)
        'Get the child folders for this parent
        Dim ReportFolders As List(Of DocumentFolder)
        ReportFolders = DocumentFolder.GetDocumentFolderListFromDocumentFolderDetailsList(SiteProvider.GeneralData.GetChildFolders(ParentID))

        'For each folder - this will remove the children anyway but delete has been overloaded to delete folders
        For Each rf As DocumentFolder In ReportFolders
            DocumentFolder.DeleteFromDB(rf.ID, False)
        Next
    End Sub

End Class
