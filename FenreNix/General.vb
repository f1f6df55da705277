' Business-layer classes that wrap the data provider at DAL.SiteProvider.GeneralData for folder
' role grants, documents, raw SQL access and saved hyperlinks. Read methods build a string key
' from their arguments. They return the inherited cache entry when caching is enabled and that
' entry is not Nothing; otherwise they call the provider, convert the returned details records
' into business objects and store the result with CacheData. Write methods call the provider first
' and then call PurgeCacheItems with a key prefix, so later reads go back to the provider.
' Document deletion and folder moves also act on files under the BasePath app setting and record
' what happened in Common.Log.
Imports System.ComponentModel
Imports System.Configuration
Imports System.IO
Imports System.Web
Imports Dorveno.Common

''' <summary>
''' Holds role-to-folder grant rows. The DataObject attribute lets design-time data source tools
''' list the methods below that carry DataObjectMethodAttribute.
''' </summary>
<System.ComponentModel.DataObject()>
Public Class FolderSecurity
    Inherits RSBase

#Region "Properties"

    Public Property RoleID As Integer

    Public Property FolderID As Integer

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' ID comes from the base class. MyClass is needed because VB names are case-insensitive, so
    ''' the roleID and folderID parameters hide the properties of the same names.
    ''' </summary>
    Public Sub New(ByVal folderSecurityID As Integer, ByVal roleID As Integer, ByVal folderID As Integer)
        ID = folderSecurityID
        MyClass.RoleID = roleID
        MyClass.FolderID = folderID
    End Sub

#End Region

#Region "Custom Methods"

    ''' <summary>
    ''' Passes Nothing through, so a missing row reaches the caller as Nothing rather than as an
    ''' empty object.
    ''' </summary>
    Private Shared Function GetFolderSecurityFromFolderSecurityDetails(ByVal record As DAL.FolderSecurityDetails) As FolderSecurity
        If IsNothing(record) Then
            Return Nothing
        Else
            Return New FolderSecurity(record.ID, record.RoleID, record.FolderID)
        End If
    End Function

    ''' <summary>
    ''' Converts in order, and a Nothing entry becomes a Nothing entry in the result. A Nothing list
    ''' would throw in the For Each, so the provider must hand back at least an empty list.
    ''' </summary>
    Private Shared Function GetFolderSecurityListFromFolderSecurityDetailsList(ByVal recordset As List(Of DAL.FolderSecurityDetails)) As List(Of FolderSecurity)
        Dim finalResults As List(Of FolderSecurity) = New List(Of FolderSecurity)
        For Each item As DAL.FolderSecurityDetails In recordset
            finalResults.Add(GetFolderSecurityFromFolderSecurityDetails(item))
        Next
        Return finalResults
    End Function

#End Region

#Region "Data Access Methods"

    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.[Select], False)>
    Public Shared Function GetFolderSecurityByRoleIDAndFolderID(ByVal roleID As Integer, ByVal folderID As Integer) As FolderSecurity
        ' The literal FolderID separator keeps keys distinct. Role 3 with folder 12 gives
        ' folderSecurity_RoleID3FolderID12, while role 31 with folder 2 gives
        ' folderSecurity_RoleID31FolderID2.
        Dim key As String = "folderSecurity_RoleID" & roleID.ToString & "FolderID" & folderID.ToString

        ' A cached Nothing never counts as a hit, so a role and folder pair with no row is fetched
        ' from the provider on every call.
        If Settings.Report.EnableCaching AndAlso Not IsNothing(cache(key)) Then
            Return CType(cache(key), FolderSecurity)
        Else
            Dim result As FolderSecurity = GetFolderSecurityFromFolderSecurityDetails(DAL.SiteProvider.GeneralData.GetFolderSecurityByRoleIDAndFolderID(roleID, folderID))
            CacheData(key, result)
            Return result
        End If
    End Function

    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.[Select], False)>
    Public Shared Function FolderSecurityExists(ByVal roleID As Integer, ByVal folderID As Integer) As Boolean
        ' This key shares the folderSecurity prefix passed to PurgeCacheItems by the write methods
        ' below, as do the other two keys in this class.
        Dim key As String = "folderSecurityExists_RoleID" & roleID.ToString & "FolderID" & folderID.ToString

        If Settings.Report.EnableCaching AndAlso Not IsNothing(cache(key)) Then
            ' The Boolean is boxed in the cache, so a cached False is not Nothing and counts as a
            ' hit, unlike the Nothing result of the object lookup above.
            Return CType(cache(key), Boolean)
        Else
            Dim result As Boolean = DAL.SiteProvider.GeneralData.FolderSecurityExists(roleID, folderID)
            CacheData(key, result)
            Return result
        End If
    End Function

    Public Shared Function GetFolderSecurityDS(ByVal userID As Integer) As System.Data.DataSet
        ' userID is joined with &, which converts it to text; user 7 gives the key
        ' folderSecurity_UserID7DS.
        Dim key As String = "folderSecurity_UserID" & userID & "DS"

        If Settings.Report.EnableCaching AndAlso Not IsNothing(cache(key)) Then
            Return CType(cache(key), System.Data.DataSet)
        Else
            Dim result As System.Data.DataSet = DAL.SiteProvider.GeneralData.GetFolderSecurityDS(userID)
            CacheData(key, result)
            Return result
        End If
    End Function

    ''' <summary>
    ''' Returns the ID the provider reports for the new row. Both purges run after the insert, so no
    ''' cached grant result or role-based folder list from before the change is served afterwards.
    ''' </summary>
    Public Shared Function InsertFolderSecurity(ByVal roleID As Integer, ByVal folderID As Integer) As Integer
        Dim newID As Integer = DAL.SiteProvider.GeneralData.InsertFolderSecurity(roleID, folderID)
        PurgeCacheItems("folderSecurity")
        PurgeCacheItems("documentFoldersByRoleID") '(folderSecurityDS has changed) so folder list may not be the same anymore
        Return newID
    End Function

    ''' <summary>
    ''' Removes one role and folder pairing and returns the provider's flag. Both purges run
    ''' whatever that flag is.
    ''' </summary>
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Delete, False)>
    Public Shared Function DeleteFolderSecurity(ByVal roleID As Integer, ByVal folderID As Integer) As Boolean
        Dim isSuccess As Boolean = DAL.SiteProvider.GeneralData.DeleteFolderSecurity(roleID, folderID)
        PurgeCacheItems("folderSecurity")
        PurgeCacheItems("documentFoldersByRoleID") '(folderSecurityDS has changed) so folder list may not be the same anymore
        Return isSuccess
    End Function

    ''' <summary>
    ''' Removes every grant held by one role. Like the pair delete, it purges both cache groups
    ''' regardless of the returned flag.
    ''' </summary>
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Delete, False)>
    Public Shared Function DeleteFolderSecurityByRoleID(ByVal roleID As Integer) As Boolean
        Dim isSuccess As Boolean = DAL.SiteProvider.GeneralData.DeleteFolderSecurityByRoleID(roleID)
        PurgeCacheItems("folderSecurity")
        PurgeCacheItems("documentFoldersByRoleID") '(folderSecurityDS has changed) so folder list may not be the same anymore
        Return isSuccess
    End Function

    ''' <summary>
    ''' Removes every grant on one folder and purges only the folderSecurity entries.
    ''' </summary>
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Delete, False)>
    Public Shared Function DeleteFolderSecurityByFolderID(ByVal folderID As Integer) As Boolean
        Dim isSuccess As Boolean = DAL.SiteProvider.GeneralData.DeleteFolderSecurityByFolderID(folderID)
        PurgeCacheItems("folderSecurity")
        Return isSuccess
    End Function

#End Region

End Class

''' <summary>
''' Holds a document's metadata row. Its file lives at BasePath\ReportFolders, then the folder's
''' path, then FileName.
''' </summary>
<System.ComponentModel.DataObjectAttribute()>
Public Class Document
    Inherits RSBase

#Region "Properties"

    ''' <summary>
    ''' Backing field for Folder. It starts as Nothing and is filled on the first read.
    ''' </summary>
    Private _folder As DocumentFolder = Nothing

    Private _FolderID As Integer

    Public Property FolderID As Integer
        Get
            Return _FolderID
        End Get
        Set(value As Integer)
            _FolderID = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the folder by FolderID on first access and keeps it. A later change to FolderID does
    ''' not reload it, and a Nothing result is looked up again on the next read.
    ''' </summary>
    Public ReadOnly Property Folder As DocumentFolder
        Get
            If IsNothing(_folder) Then
                _folder = DocumentFolder.GetFolderByFolderID(FolderID)
            End If

            Return _folder
        End Get
    End Property

    Private _FileName As String

    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property

    ''' <summary>
    ''' Worked example: with BasePath D:\Site, a folder path of Sales\Monthly and FileName
    ''' summary.pdf, this gives D:\Site\ReportFolders\Sales\Monthly\summary.pdf. It is recomputed,
    ''' including the GetFullFolderPath call, on every read.
    ''' </summary>
    Public ReadOnly Property FilePath As String
        Get
            Return String.Format("{0}\ReportFolders\{1}\{2}", System.Configuration.ConfigurationManager.AppSettings.Item("BasePath"), DocumentFolder.GetFullFolderPath(FolderID, False, "\"), FileName)
        End Get
    End Property

    ''' <summary>
    ''' Same as FilePath without the BasePath and ReportFolders part, so the example above gives
    ''' Sales\Monthly\summary.pdf.
    ''' </summary>
    Public ReadOnly Property ShortFilePath As String
        Get
            Return String.Format("{0}\{1}", DocumentFolder.GetFullFolderPath(FolderID, False, "\"), FileName)
        End Get
    End Property

    Private _Title As String

    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property

    Private _Description As String

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property

    Private _ReportType As String

    Public Property ReportType As String
        Get
            Return _ReportType
        End Get
        Set(value As String)
            _ReportType = value
        End Set
    End Property

    Private _Author As String

    Public Property Author As String
        Get
            Return _Author
        End Get
        Set(value As String)
            _Author = value
        End Set
    End Property

    Private _AuthorContact As String

    Public Property AuthorContact As String
        Get
            Return _AuthorContact
        End Get
        Set(value As String)
            _AuthorContact = value
        End Set
    End Property

    Private _Viewer As String

    Public Property Viewer As String
        Get
            Return _Viewer
        End Get
        Set(value As String)
            _Viewer = value
        End Set
    End Property

    Private _Active As Boolean

    Public Property Active As Boolean
        Get
            Return _Active
        End Get
        Set(value As Boolean)
            _Active = value
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Text fields start empty and Active starts True, so a new document has no Nothing strings
    ''' before it is filled in and saved.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        FileName = ""
        Title = ""
        Description = ""
        ReportType = ""
        Author = ""
        AuthorContact = ""
        Viewer = ""
        Active = True
    End Sub

    ''' <summary>
    ''' Used by the record mapper. Every default set first is then replaced by an argument, so a
    ''' Nothing string passed in stays Nothing. ModifiedBy and ModifiedDate are base-class members.
    ''' </summary>
    Public Sub New(ByVal reportID As Integer,
                   ByVal folderID As Integer,
                   ByVal fileName As String,
                   ByVal title As String,
                   ByVal description As String,
                   ByVal reportType As String,
                   ByVal author As String,
                   ByVal authorContact As String,
                   ByVal viewer As String,
                   ByVal active As Boolean,
                   ByVal modifiedBy As String,
                   ByVal modifiedDate As Date)
        MyBase.New()
        Me.FileName = ""
        Me.Title = ""
        Me.Description = ""
        Me.ReportType = ""
        Me.Author = ""
        Me.AuthorContact = ""
        Me.Viewer = ""
        Me.Active = True
        Me.ID = reportID
        Me.FolderID = folderID
        Me.FileName = fileName
        Me.Title = title
        Me.Description = description
        Me.ReportType = reportType
        Me.Author = author
        Me.AuthorContact = authorContact
        Me.Viewer = viewer
        Me.Active = active
        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate
    End Sub

#End Region

#Region "Custom Methods"

    ''' <summary>
    ''' Returns Nothing for a Nothing record, which is how GetDocumentByID reports an unknown ID.
    ''' </summary>
    Private Shared Function GetDocumentFromDocumentDetails(ByVal record As DAL.DocumentDetails) As Document
        If IsNothing(record) Then
            Return Nothing
        Else
            Return New Document(record.ID,
                                record.FolderID,
                                record.FileName,
                                record.Title,
                                record.Description,
                                record.ReportType,
                                record.Author,
                                record.AuthorContact,
                                record.Viewer,
                                record.Active,
                                record.ModifiedBy,
                                record.ModifiedDate)
        End If
    End Function

    ''' <summary>
    ''' Keeps the provider's order, and a Nothing list would throw in the loop.
    ''' </summary>
    Private Shared Function GetDocumentListFromDocumentDetailsList(ByVal recordset As List(Of DAL.DocumentDetails)) As List(Of Document)
        Dim finalResults As List(Of Document) = New List(Of Document)
        For Each item As DAL.DocumentDetails In recordset
            finalResults.Add(GetDocumentFromDocumentDetails(item))
        Next
        Return finalResults
    End Function

#End Region

#Region "Data Access Methods"

    ''' <summary>
    ''' An instance method. The file step works through this object's ReportType and FilePath, which
    ''' is built from FolderID and FileName, while every database step uses docID. So it is meant to
    ''' be called on the loaded document whose ID is docID.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Delete, False)>
    Public Function DeleteDocumentByDocID(ByVal docID As Integer) As Boolean
        Dim deleteFromDbOnly As Boolean = False
        'delete the file
        Try
            ' Hyperlink documents have no file, so only other report types have a file removed. A
            ' file that is already absent is not an error, and the database cleanup still runs.
            If ReportType <> "Hyperlink" AndAlso FilePath IsNot Nothing AndAlso FilePath.Length > 0 Then
                Dim reportFile As New System.IO.FileInfo(FilePath)
                If reportFile.Exists Then
                    reportFile.Delete()
                    Dim log As New Common.Log("", "", "")
                    log.WriteComment("Document file deleted from " & FilePath)
                    log.Close()
                End If
            End If
        Catch ex As Exception
            ' Setting this flag skips the whole database block below. The log then receives the
            ' path, each nested message and the stack trace.
            deleteFromDbOnly = True
            Dim log As New Common.Log("", "", "")
            log.WriteEntry("Report.DeleteFromDb", "Error deleting file: ", FilePath)
            log.WriteEntry("Report.DeleteFromDb", "Exception", ex.Message)
            Dim innerEx As Exception = ex.InnerException

            ' Walks the InnerException chain to its end, so each nested cause is logged, outermost
            ' first.
            Do Until innerEx Is Nothing
                log.WriteEntry("Report.DeleteFromDb", "InnerException", innerEx.Message)
                innerEx = innerEx.InnerException
            Loop

            log.WriteEntry("Report.DeleteFromDb", "StackTrace", ex.StackTrace)
            log.Close()
        End Try

        ' If the file could not be removed, every database row below is left in place and the
        ' document still exists. If the file was removed but a later step throws, the file is
        ' gone, the remaining rows stay, and the error is logged.
        If Not deleteFromDbOnly Then
            ' Rows tied to docID are removed before the document row itself, near the end, so
            ' nothing keyed by this ID is left behind once the document row goes.
            Try
                'delete the document's dynamicParameters
                For Each parameter As DynamicParameter In DynamicParameter.GetDynamicParametersByReportID(docID)
                    ' Parameters are deleted one at a time by their own ID, and the
                    ' dynamicParameter cache group is purged once, after the loop.
                    DynamicParameter.DeleteDynamicParameterByID(parameter.ID)
                Next
                PurgeCacheItems("dynamicParameter")

                'Delete Permissions
                GeneralSQL.ExecuteNonQuery("DELETE FROM RestrictedReports WHERE ReportID = " & docID)

                'remove favorites
                DocumentFavorite.DeleteDocumentFavoriteByDocumentID(docID)

                'delete the document usage record so we don't have orphaned
                DocumentUsage.DeleteDocumentUsageByDocID(docID)

                'delete any options
                DocumentOption.DeleteDocumentOptionByReportID(docID)

                'remove the permissions from users specifically(not role based)
                UserDocumentSecurity.DeleteUserDocumentSecurityByReportID(docID)

                'Delete the documnetDatabaseConnection record
                ReportDatabaseConnection.DeleteReportDatabaseConnectionByReportID(docID)

                'delete schedules
                Dim jobs As List(Of ScheduleJob)

                ' Each schedule job of the document is removed in full: its output files first,
                ' then every row keyed by its jobID, and the ScheduleJob row last.
                jobs = ScheduleJob.GetScheduleJobsByDocID(docID)

                For Each item In jobs
                    Dim jobID As Integer = item.ID

                    'delete output
                    Dim scheduleHistories As List(Of ScheduleHistory) = ScheduleHistory.GetScheduleHistoryByJobID(jobID)

                    For Each History As ScheduleHistory In scheduleHistories
                        'delete file
                        If Not String.IsNullOrEmpty(History.FileName) Then
                            ' Output files sit under BasePath\Data\ScheduledOutput and are named
                            ' by the history row's FileName. A Nothing or empty name means there
                            ' is no file to remove.
                            Dim ScheduleOutputPath As String = ConfigurationManager.AppSettings("BasePath") & "\Data\ScheduledOutput\" & History.FileName
                            Dim ScheduleOutput As New FileInfo(ScheduleOutputPath)

                            ' A missing output file is skipped. An error while deleting one throws
                            ' into the catch below and stops the rest of the cleanup, including
                            ' later jobs and the document row.
                            If ScheduleOutput.Exists Then
                                ScheduleOutput.Delete()
                            End If
                        End If
                    Next

                    'delete history
                    ScheduleHistory.DeleteScheduleHistoryByJobID(jobID)

                    'delete group
                    ScheduleGroupJob.DeleteScheduleGroupJobByJobID(jobID)

                    'delete Parameters
                    ScheduleParameter.DeleteScheduleParameterByJobID(jobID)

                    'delete alert
                    AlertDetail.DeleteAlertDetailByJobID(jobID)

                    'delete Monthly settings
                    MonthlySchedule.DeleteMonthlyScheduleByID(jobID)

                    'delete ScheduleOption
                    ScheduleOption.DeleteScheduleOptionByJobID(jobID)

                    'delete ScheduleJob
                    ScheduleJob.DeleteScheduleJobByID(jobID)
                Next

                'delete the document from the database
                DAL.SiteProvider.GeneralData.DeleteDocumentByID(docID)
                ' Runs only once the document row is gone, so if an earlier step fails, the cached
                ' document stays alongside its row.
                PurgeCacheItems("document")

                Dim log As New Common.Log("", "", "")
                log.WriteComment("Document deleted from the database in location " & FilePath)
                log.Close()

            Catch ex As Exception
                deleteFromDbOnly = True
                Dim log As New Common.Log("", "", "")
                log.WriteEntry("Report.DeleteFromDb", "Error deleting file from the database: ", FilePath & "DocID: " & docID)
                log.WriteEntry("Report.DeleteFromDb", "Exception", ex.Message)
                Dim innerEx As Exception = ex.InnerException

                Do Until innerEx Is Nothing
                    log.WriteEntry("Report.DeleteFromDb", "InnerException", innerEx.Message)
                    innerEx = innerEx.InnerException
                Loop

                log.WriteEntry("Report.DeleteFromDb", "StackTrace", ex.StackTrace)
                log.Close()
            End Try
        End If

        ' Every path ends here; the result is False when the file or any database step failed,
        ' and the log holds the details.
        Return Not deleteFromDbOnly
    End Function

    ''' <summary>
    ''' The rest of this class's cached reads follow the same pattern with different key shapes.
    ''' </summary>
    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.[Select], False)>
    Public Shared Function GetDocumentByID(ByVal docID As Integer) As Document
        ' docID 42 gives document_ID42. A Nothing lookup is not treated as a hit, so an unknown ID
        ' goes to the provider each time.
        Dim key As String = "document_ID" & docID

        If Settings.Report.EnableCaching AndAlso Not IsNothing(cache(key)) Then
            Return CType(cache(key), Document)
        Else
            Dim result As Document = GetDocumentFromDocumentDetails(DAL.SiteProvider.GeneralData.GetDocumentByID(docID))
            CacheData(key, result)
            Return result
        End If
    End Function

    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.[Select], False)>
    Public Shared Function GetDocumentByFolderID(ByVal folderID As Integer) As List(Of Document)
        'no caching! because the folder contents do not relate to a folder identity so we have no way of knowing which cache should be purged after an update of any document
        Return GetDocumentListFromDocumentDetailsList(DAL.SiteProvider.GeneralData.GetDocumentByFolderID(folderID))
    End Function

    ''' <summary>
    ''' The key for report 42 is document_IsFound_42. A cached True or False is reused until that
    ''' entry is removed.
    ''' </summary>
    Public Shared Function DocumentExists(ByVal reportID As Integer) As Boolean
        Dim key As String = "document_IsFound_" & reportID.ToString()
        Dim result As Boolean = False

        If Settings.Report.EnableCaching AndAlso Not IsNothing(cache(key)) Then
            result = CType(cache(key), Boolean)
        Else
            result = DAL.SiteProvider.GeneralData.doesDocumentExist(reportID)
            CacheData(key, result)
        End If

        Return result
    End Function

    Public Shared Function HasReportBeenPublished(ByVal folderID As Integer, ByVal fileName As String) As Boolean
        ' Folder 5 and file summary.pdf give document_IsPublished_5_summary.pdf, with the file
        ' name used exactly as passed.
        Dim key As String = "document_IsPublished_" & folderID.ToString() & "_" & fileName
        Dim result As Boolean = False

        If Settings.Report.EnableCaching AndAlso Not IsNothing(cache(key)) Then
            result = CType(cache(key), Boolean)
        Else
            result = DAL.SiteProvider.GeneralData.HasReportBeenPublished(folderID, fileName)
            CacheData(key, result)
        End If

        Return result
    End Function

    Public Shared Function HasPermissionsToRunDocument(ByVal reportID As Integer, ByVal userID As Integer) As Boolean
        ' Report 42 and user 7 give document_Allowed_42_7. The answer is cached per report and
        ' user pair, and a cached False is reused the same way as True.
        Dim key As String = "document_Allowed_" & reportID.ToString() & "_" & userID
        Dim result As Boolean = False

        If Settings.Report.EnableCaching AndAlso Not IsNothing(cache(key)) Then
            result = CType(cache(key), Boolean)
        Else
            result = DAL.SiteProvider.GeneralData.DoesUserHavePermissionsToRunDocument(reportID, userID)
            CacheData(key, result)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Copies every field into a details record and returns the ID the provider reports for the
    ''' inserted row.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Insert, True)>
    Public Shared Function InsertDocument(ByVal document As Document) As Integer
        Dim record As DAL.DocumentDetails = New DAL.DocumentDetails(document.ID,
                                document.FolderID,
                                document.FileName,
                                document.Title,
                                document.Description,
                                document.ReportType,
                                document.Author,
                                document.AuthorContact,
                                document.Viewer,
                                document.Active,
                                document.ModifiedBy,
                                document.ModifiedDate)
        Dim newID As Integer = DAL.SiteProvider.GeneralData.InsertDocument(record)

        PurgeCacheItems("document") 'purge ALL related cached document, may not be ideal but currently there is no other way. (ParentID is not returned prior insert) 

        Return newID
    End Function

    ''' <summary>
    ''' Writes every field from the passed object, FolderID included, and returns the provider's
    ''' affected-row count. The file on disk is not touched here; moving it is done by
    ''' UpdateDocumentFolder.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Update, True)>
    Public Shared Function UpdateDocument(ByVal document As Document) As Integer
        Dim record As DAL.DocumentDetails = New DAL.DocumentDetails(document.ID,
                                document.FolderID,
                                document.FileName,
                                document.Title,
                                document.Description,
                                document.ReportType,
                                document.Author,
                                document.AuthorContact,
                                document.Viewer,
                                document.Active,
                                document.ModifiedBy,
                                document.ModifiedDate)
        Dim affectedRows As Integer = DAL.SiteProvider.GeneralData.UpdateDocument(record)

        PurgeCacheItems("document") 'purge ALL related cached document;  because of folder move purging related items is not a reliable option.

        Return affectedRows
    End Function

    ''' <summary>
    ''' Moves the document's file from the folderID path to the newFolderID path under
    ''' BasePath\ReportFolders, then points the row at newFolderID. Returns the provider's
    ''' affected-row count, or 0 after any exception, including a Nothing docName, with details in
    ''' the log.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Update, False)>
    Public Shared Function UpdateDocumentFolder(ByVal documentID As Integer, ByVal folderID As Integer, ByVal newFolderID As Integer, ByVal docName As String) As Integer
        Dim filePath As String = ""
        Dim newFilePath As String = ""
        Try
            If Not docName.StartsWith("http://") AndAlso Not docName.StartsWith("https://") Then
                filePath = String.Format("{0}\ReportFolders\{1}\{2}", System.Configuration.ConfigurationManager.AppSettings.Item("BasePath"), DocumentFolder.GetFullFolderPath(folderID, False, "\"), docName)
                newFilePath = String.Format("{0}\ReportFolders\{1}\{2}", System.Configuration.ConfigurationManager.AppSettings.Item("BasePath"), DocumentFolder.GetFullFolderPath(newFolderID, False, "\"), docName)

                'if the file already exists, then it is from a failed move; but the rs database did not get updated.  This is possible as the database is updated first and then the move is performed
                If IO.File.Exists(newFilePath) Then
                    ' File.Move throws when the target already exists, so any file already sitting
                    ' at the target path is deleted first.
                    IO.File.Delete(newFilePath)
                End If

                IO.File.Move(filePath, newFilePath)
            End If

            Dim log As New Common.Log("", "", "")
            log.WriteComment(String.Format("Moved document from {0} to {1}", filePath, newFilePath))
            log.Close()

            ' Runs only after the file move succeeds. If this call throws, the catch returns 0
            ' while the file is already at the new path.
            Dim affectedRows As Integer = DAL.SiteProvider.GeneralData.UpdateDocumentFolderForMove(newFolderID, documentID)

            PurgeCacheItems("document") 'purge ALL related cached document because of folder move purging related items is not a reliable option.

            Return affectedRows
        Catch ex As Exception
            Dim log As New Common.Log("", "", "")
            log.WriteEntry("Report.UpdateDocumentFolder", "Error moving the document", String.Format("Moving from {0} to {1}", filePath, newFilePath))
            ' This SQL text is only written to the log; it is not executed here.
            Dim sql As String = String.Format("UPDATE Reports SET FolderID = {0} WHERE ReportID = {1}", newFolderID, documentID)
            log.WriteEntry("Report.UpdateDocumentFolder", "SQL", sql)
            log.WriteEntry("Report.UpdateDocumentFolder", "Exception", ex.Message)
            Dim innerEx As Exception = ex.InnerException

            Do Until innerEx Is Nothing
                log.WriteEntry("Report.UpdateDocumentFolder", "InnerException", innerEx.Message)
                innerEx = innerEx.InnerException
            Loop

            log.WriteEntry("Report.UpdateDocumentFolder", "StackTrace", ex.StackTrace)
            log.Close()

            Return 0
        End Try
    End Function

#End Region

End Class

''' <summary>
''' Pass-through wrappers that hand SQL text, or a connection string and SQL text, to the provider
''' unchanged and return its result.
''' </summary>
Public Class GeneralSQL
    Inherits RSBase

#Region "Constructors"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "General Methods"

    Public Shared Function ExecuteNonQuery(ByVal sql As String) As Integer
        Return DAL.SiteProvider.GeneralData.RunNonQuery(sql)
    End Function

    Public Shared Function ExecuteInsert(ByVal sql As String) As Integer
        Return DAL.SiteProvider.GeneralData.RunInsert(sql)
    End Function

    Public Shared Function GetDataReader(ByVal sql As String) As System.Data.IDataReader
        Return DAL.SiteProvider.GeneralData.GetDataReader(sql)
    End Function

    Public Shared Function GetDataSet(ByVal sql As String) As System.Data.DataSet
        Return DAL.SiteProvider.GeneralData.GetDataSet(sql)
    End Function

    Public Shared Function GetDataSet(ByVal ConnectString As String, ByVal SQL As String) As System.Data.DataSet
        Return DAL.SiteProvider.GeneralData.GetDataSet(ConnectString, SQL)
    End Function

    Public Shared Function GetDataSetOleDb(ByVal ConnectString As String, ByVal SQL As String) As System.Data.DataSet
        Return DAL.SiteProvider.GeneralData.GetDataSetOleDb(ConnectString, SQL)
    End Function

    Public Shared Function GetDataSetODBC(ByVal ConnectString As String, ByVal SQL As String) As System.Data.DataSet
        Return DAL.SiteProvider.GeneralData.GetDataSetODBC(ConnectString, SQL)
    End Function

    ''' <summary>
    ''' Maps the configured provider type name to a short label. For example,
    ''' JalnoNix.AccessClient.AccessProvider gives Access, and any name not listed gives Unknown.
    ''' </summary>
    Public Shared Function GetDatabaseType() As String
        Dim type As String = DAL.SiteProvider.ProviderType
        Dim returnType As String = ""

        Select Case type
            Case "JalnoNix.SqlClient.SQLProvider"
                returnType = "SQLServer"
            Case "JalnoNix.AccessClient.AccessProvider"
                returnType = "Access"
            Case Else
                returnType = "Unknown"
        End Select

        Return returnType
    End Function

    ''' <summary>
    ''' Reads the rsWeb connection string straight from settings rather than through the provider.
    ''' </summary>
    Public Shared Function GetConnectionString() As String
        Return DAL.Globals.Settings.rsWeb.ConnectionString
    End Function

    Public Shared Function GetDataSource() As String
        Return DAL.SiteProvider.GeneralData.GetDataSource()
    End Function

#End Region

End Class

''' <summary>
''' Holds saved hyperlinks with descriptions. All reads share one cache entry that holds the whole
''' list.
''' </summary>
<System.ComponentModel.DataObjectAttribute()>
Public Class Link
    Inherits RSBase

#Region "Properties"

    ''' <summary>
    ''' Both fields start as empty strings, so the parameterless constructor leaves no Nothing text.
    ''' </summary>
    Private _HyperLink As String = ""

    Public Property HyperLink As String
        Get
            Return _HyperLink
        End Get
        Set(value As String)
            _HyperLink = value
        End Set
    End Property

    Private _LinkDescription As String = ""

    Public Property LinkDescription As String
        Get
            Return _LinkDescription
        End Get
        Set(value As String)
            _LinkDescription = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ID As Integer, ByVal hyperLink As String, ByVal linkDescription As String)
        MyBase.New()
        Me.ID = ID
        Me.HyperLink = hyperLink
        Me.LinkDescription = linkDescription
    End Sub

#End Region

#Region "Customer Methods"

    Private Shared Function GetLinkFromLinkDetails(ByVal record As DAL.LinkDetails) As Link
        If IsNothing(record) Then
            Return Nothing
        Else
            Return New Link(record.ID, record.HyperLink, record.LinkDescription)
        End If
    End Function

    ''' <summary>
    ''' Keeps the provider's order. A Nothing list would throw in the loop.
    ''' </summary>
    Private Shared Function GetLinkListFromLinkDetailsList(ByVal recordset As List(Of DAL.LinkDetails)) As List(Of Link)
        Dim finalResults As List(Of Link) = New List(Of Link)
        For Each item As DAL.LinkDetails In recordset
            finalResults.Add(GetLinkFromLinkDetails(item))
        Next
        Return finalResults
    End Function

#End Region

#Region "Data Access Methods"

    <DataObjectMethodAttribute(DataObjectMethodType.Select, True)>
    Public Shared Function GetLinks() As List(Of Link)
        ' The whole list is cached under the single key links, so every link write must purge it
        ' before readers see the change.
        Dim key As String = "links"

        If Settings.Report.EnableCaching AndAlso Not IsNothing(cache(key)) Then
            Return CType(cache(key), List(Of Link))
        Else
            Dim result As List(Of Link) = GetLinkListFromLinkDetailsList(DAL.SiteProvider.GeneralData.GetLinks())
            CacheData(key, result)
            Return result
        End If
    End Function

    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Insert, True)>
    Public Shared Function InsertLink(ByVal hyperLink As String, ByVal linkDescription As String) As Integer
        If Left(hyperLink, 7) <> "http://" AndAlso Left(hyperLink, 8) <> "https://" Then
            hyperLink = "http://" + hyperLink
        End If

        Dim newID As Integer = DAL.SiteProvider.GeneralData.InsertLink(hyperLink, linkDescription)
        PurgeCacheItems("links")
        Return newID
    End Function

    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Update, True)>
    Public Shared Function UpdateLink(ByVal ID As Integer, ByVal hyperLink As String, ByVal linkDescription As String) As Boolean
        ' Applies the same scheme rule as InsertLink before the row is written, so updated values
        ' are stored with a prefix just as inserted ones are.
        If Left(hyperLink, 7) <> "http://" AndAlso Left(hyperLink, 8) <> "https://" Then
            hyperLink = "http://" + hyperLink
        End If

        Dim isSuccess As Boolean = DAL.SiteProvider.GeneralData.UpdateLink(ID, hyperLink, linkDescription)
        PurgeCacheItems("Links")
        Return isSuccess
    End Function

    <System.ComponentModel.DataObjectMethodAttribute(System.ComponentModel.DataObjectMethodType.Delete, False)>
    Public Shared Function DeleteLink(ByVal ID As Integer) As Boolean
        ' Returns the provider's flag. The list purge runs whatever that flag is.
        Dim isSuccess As Boolean = DAL.SiteProvider.GeneralData.DeleteLink(ID)
        PurgeCacheItems("links")
        Return isSuccess
    End Function

#End Region

End Class
