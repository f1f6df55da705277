' Defines the abstract data-access contract for a reporting and scheduling application, together
' with the row-mapping code that every concrete provider inherits. One provider object is built on
' demand by reflection from a type name in application settings, then cached in a shared field, so
' every caller of Instance works with the same object and the same connection string. The
' MustOverride members are the queries and writes a concrete provider must supply, grouped by
' record kind. Each Protected Overridable FromReader helper turns the current row of an
' IDataReader into a details object. Each CollectionFromReader helper walks a reader to its end
' and builds a list by calling the matching single-row helper through Me.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Collections.Generic
Imports System


''' <summary>
''' Because the class is MustInherit it is never created directly. Instance builds a derived type
''' instead, and the CType cast there throws InvalidCastException if the configured type does not
''' inherit from this class.
''' </summary>
Public MustInherit Class RSProvider
    Inherits DataAccess
#Region "Single Instance"

    'the only instance of this provider - was named _provider, but is now named _instance
    Private Shared _instance As RSProvider = Nothing

    ''' <summary>
    ''' Creates the provider on first read and returns the cached object on every later read.
    ''' Type.GetType is called on the assembly that holds RSProvider with throwOnError False and
    ''' ignoreCase True. The configured name must therefore name a type in this same assembly,
    ''' though its case may differ. A name that matches nothing yields Nothing instead of a
    ''' type-load exception, so the failure surfaces from Activator.CreateInstance. The shared field
    ''' is set once and never cleared here, so a new ProviderType setting is picked up only when the
    ''' shared state is rebuilt, for example after the application domain restarts.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As RSProvider
        Get
            'if the instance doesn't exist, make it and return it
            If IsNothing(_instance) Then
                'Construct new strategy object.
                _instance = CType(Activator.CreateInstance(GetType(RSProvider).Assembly.GetType(Globals.Settings.rsWeb.ProviderType, False, True)), RSProvider)
            End If
            ' Returns the object whether it was just built or cached, so all callers share one
            ' provider instance and whatever state it holds.
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Activator.CreateInstance(Type) needs a public parameterless constructor, and every derived
    ''' provider runs this one. The connection string is therefore read from the rsWeb settings
    ''' once, at construction. Because the instance is cached, a later change to the setting does
    ''' not reach the existing provider.
    ''' </summary>
    Public Sub New()
        ' ConnectionString is not declared in this class, so it is the member reached through
        ' DataAccess. A subclass constructor that runs after this line can still overwrite it.
        Me.ConnectionString = Globals.Settings.rsWeb.ConnectionString
    End Sub

#End Region
#Region "Requirements"

    ''' <summary>
    ''' Four role kinds passed to GetSecurityRolesByType. Their names match the four Boolean columns
    ''' that GetSecurityRoleFromReader reads (SuperUser, Administrator, Publisher, Scheduler). The
    ''' explicit values 0 to 3 are what an implementation receives if it converts the enum to a
    ''' number, so renumbering them changes that contract.
    ''' </summary>
    Public Enum RoleType
        SuperUser = 0
        Administrator = 1
        Publisher = 2
        Scheduler = 3
    End Enum

    ''' <summary>
    ''' The sole purpose of this method is to provide a way to expose
    ''' proteced methods that are otherwise unavailable.
    ''' </summary>
    Public MustOverride Function GetDataReader(ByVal sql As String) As IDataReader

    ''' <summary>
    ''' The sole purpose of this method is to provide a way to expose
    ''' proteced methods that are otherwise unavailable.
    ''' </summary>
    Public MustOverride Function GetDataSet(ByVal sql As String) As DataSet

    ''' <summary>
    ''' The sole purpose of this method is to provide a way to expose
    ''' proteced methods that are otherwise unavailable.
    ''' </summary>
    Public MustOverride Function GetDataSet(ByVal connectionString As String, ByVal sql As String) As DataSet

    ''' <summary>
    ''' The sole purpose of this method is to provide a way to expose
    ''' proteced methods that are otherwise unavailable.
    ''' </summary>
    Public MustOverride Function GetDataSetOleDb(ByVal connectionString As String, ByVal sql As String) As DataSet

    ''' <summary>
    ''' The sole purpose of this method is to provide a way to expose
    ''' proteced methods that are otherwise unavailable.
    ''' </summary>
    Public MustOverride Function GetDataSetODBC(ByVal connectionString As String, ByVal sql As String) As DataSet

    ''' <summary>
    ''' The sole purpose of this method is to provide a way to expose
    ''' proteced methods that are otherwise unavailable.
    ''' </summary>
    Public MustOverride Function RunNonQuery(ByVal sql As String) As Integer

    ''' <summary>
    ''' The sole purpose of this method is to provide a way to expose
    ''' proteced methods that are otherwise unavailable.
    ''' </summary>
    Public MustOverride Function RunInsert(ByVal sql As String) As Integer

    ''' <summary>
    ''' Takes no arguments and has no summary. What the returned string describes is defined
    ''' entirely by each concrete provider.
    ''' </summary>
    Public MustOverride Function GetDataSource() As String

#End Region

#Region "AlertDetail"

    ''' <summary>
    ''' Alert details belong to a schedule job. They are fetched and bulk-deleted by JobID, and the
    ''' row mapper copies JobID onto each record.
    ''' </summary>
    Public MustOverride Function GetAlertDetailsByJobID(ByVal jobID As Integer) As List(Of AlertDetails)

    ''' <summary>
    ''' Insert returns an Integer while the update and delete methods return a Boolean. What each
    ''' value means is left to the implementing provider.
    ''' </summary>
    Public MustOverride Function InsertAlertDetail(ByVal record As AlertDetails) As Integer
    Public MustOverride Function UpdateAlertDetail(ByVal record As AlertDetails) As Boolean
    Public MustOverride Function DeleteAlertDetailByID(ByVal ID As Integer) As Boolean
    Public MustOverride Function DeleteAlertDetailByJobID(ByVal jobID As Integer) As Boolean

    ''' <summary>
    ''' Maps only the reader's current row, so the caller must already have called Read and got
    ''' True. AlertDetailID and JobID go through CInt with no null check, so those columns must hold
    ''' values or the conversion throws. The three text columns use ToString, which turns DBNull
    ''' into an empty string. The Operator column fills AlertOperator, the same column name that
    ''' GetOperatorFromReader uses for the operator list.
    ''' </summary>
    Protected Overridable Function GetAlertDetailFromReader(ByVal reader As IDataReader) As AlertDetails
        Dim alertDetail As New AlertDetails
        With alertDetail
            .ID = CInt(reader("AlertDetailID"))
            .JobID = CInt(reader("JobID"))
            .SelectionValue = reader("SelectionValue").ToString()
            .ReceiverEmail = reader("ReceiverEmail").ToString()
            .AlertOperator = reader("Operator").ToString()
        End With

        Return alertDetail
    End Function

    ''' <summary>
    ''' Calls Read until it returns False, so it consumes the reader from its current position to
    ''' the end. An empty result gives an empty list, never Nothing. The reader is not closed here;
    ''' the caller still owns it. The single-row mapper is Overridable and is called through Me, so
    ''' a derived provider that overrides it also changes what this loop builds.
    ''' </summary>
    Protected Overridable Function GetAlertDetailCollectionFromReader(ByVal reader As IDataReader) As List(Of AlertDetails)
        Dim alertDetailCollection As New List(Of AlertDetails)
        While reader.Read()
            ' Rows are appended in the order the reader delivers them, so any sort order comes
            ' from the query and not from this code.
            alertDetailCollection.Add(GetAlertDetailFromReader(reader))
        End While

        Return alertDetailCollection
    End Function

#End Region
#Region "DatabaseConnection"

    ''' <summary>
    ''' The optional userID defaults to 0, so a call without an argument reaches the implementation
    ''' as userID 0. How 0 is treated is decided there.
    ''' </summary>
    Public MustOverride Function GetDatabaseConnections(Optional ByVal userID As Integer = 0) As List(Of DataConnectionDetails)
    Public MustOverride Function GetDatabaseConnectionByID(ByVal connectionID As Integer) As DataConnectionDetails
    Public MustOverride Function GetDatabaseConnectionByServerName(ByVal serverName As String) As DataConnectionDetails

    ''' <summary>
    ''' Returns the same details type as the other connection lookups, so results can go through the
    ''' same mapper and be shown in the same way.
    ''' </summary>
    Public MustOverride Function GetPickListConnections() As List(Of DataConnectionDetails)

    ''' <summary>
    ''' Password and connection-string changes have their own narrow update methods, so a caller can
    ''' change one value without sending a full DataConnectionDetails record through
    ''' UpdateDatabaseConnection.
    ''' </summary>
    Public MustOverride Function UpdateDatabaseConnectionPassword(ByVal ConnectionID As Integer, ByVal Password As String) As Boolean
    Public MustOverride Function UpdateDatabaseConnectionString(ByVal ConnectionID As Integer, ByVal ConnectionString As String) As Boolean

    ''' <summary>
    ''' Two overloads: this one matches on connection type and server name, and the next adds a
    ''' database name. Callers can test for a duplicate at either level before inserting.
    ''' </summary>
    Public MustOverride Function DatabaseConnectionExistsInDB(ByVal connectionType As String, ByVal serverName As String) As Boolean
    Public MustOverride Function DatabaseConnectionExistsInDB(ByVal connectionType As String, ByVal serverName As String, ByVal databaseName As String) As Boolean

    ''' <summary>
    ''' Delete takes only the integer key. Links held in other tables, such as report-to-connection
    ''' rows, have their own delete methods, for example
    ''' DeleteReportDatabaseConnectionByConnectionID.
    ''' </summary>
    Public MustOverride Function DeleteDatabaseConnection(ByVal connectionID As Integer) As Boolean
    Public MustOverride Function UpdateDatabaseConnection(ByVal databaseConnection As DataConnectionDetails) As Boolean
    Public MustOverride Function InsertDatabaseConnection(ByVal databaseConnection As DataConnectionDetails) As Integer

    ''' <summary>
    ''' Only ConnectionID and ServerName are read unconditionally. Every other column is tested with
    ''' IsDBNull first, so a NULL text column comes back as an empty string and a NULL UseNewServer
    ''' as False. None of the string properties filled here is left as Nothing, so callers can
    ''' compare or concatenate them without a null check.
    ''' </summary>
    Protected Overridable Function GetDatabaseConnectionFromReader(ByVal reader As IDataReader) As DataConnectionDetails
        Dim databaseConnection As New DataConnectionDetails
        With databaseConnection
            .ID = CInt(reader("ConnectionID"))
            .ServerName = reader("ServerName").ToString()

            ' ToString on DBNull would already give an empty string. The explicit branch states
            ' that default in the code, and the same pattern repeats for each nullable text column
            ' below.
            If (IsDBNull(reader("DatabaseName"))) Then
                .DatabaseName = ""
            Else
                .DatabaseName = reader("DatabaseName").ToString()
            End If

            If (IsDBNull(reader("UserID"))) Then
                .UserID = ""
            Else
                .UserID = reader("UserID").ToString()
            End If

            ' Default password to ""
            If (IsDBNull(reader("Password"))) Then
                .Password = ""
            Else
                .Password = reader("Password").ToString()
            End If

            If (IsDBNull(reader("DatabaseType"))) Then
                .DatabaseType = ""
            Else
                .DatabaseType = reader("DatabaseType").ToString()
            End If

            If (IsDBNull(reader("ConnectionType"))) Then
                .ConnectionType = ""
            Else
                .ConnectionType = reader("ConnectionType").ToString()
            End If

            If (IsDBNull(reader("ConnectString"))) Then
                .ConnectString = ""
            Else
                .ConnectString = reader("ConnectString").ToString()
            End If

            ' CBool cannot convert DBNull, so this branch is what keeps a NULL flag from throwing;
            ' a NULL reads as False.
            If (IsDBNull(reader("UseNewServer"))) Then
                .UseNewServer = False
            Else
                .UseNewServer = CBool(reader("UseNewServer"))
            End If

            ' NewServerName and NewDatabaseName are loaded whatever UseNewServer holds, so a
            ' record can carry replacement names while its flag is False.
            If (IsDBNull(reader("NewServerName"))) Then
                .NewServerName = ""
            Else
                .NewServerName = reader("NewServerName").ToString()
            End If

            If (IsDBNull(reader("NewDatabaseName"))) Then
                .NewDatabaseName = ""
            Else
                .NewDatabaseName = reader("NewDatabaseName").ToString()
            End If

        End With
        ' The returned object is new on each call, so changing it does not affect other records
        ' built from the same reader.
        Return databaseConnection
    End Function

    ''' <summary>
    ''' Uses the same forward-only loop as the other collection helpers. Each connection row is
    ''' mapped once and added in reader order.
    ''' </summary>
    Protected Overridable Function GetDatabaseConnectionCollectionFromReader(ByVal reader As IDataReader) As List(Of DataConnectionDetails)
        Dim databaseConnectionCollection As New List(Of DataConnectionDetails)
        While reader.Read()
            databaseConnectionCollection.Add(GetDatabaseConnectionFromReader(reader))
        End While

        Return databaseConnectionCollection
    End Function

#End Region
#Region "DocumentFavorite"

    ''' <summary>
    ''' Favorites are listed per user but fetched singly by their own ID. The three delete methods
    ''' cover each key the mapper reads: favorite ID, DocumentID and UserID.
    ''' </summary>
    Public MustOverride Function GetDocumentFavoriteByUserID(ByVal userID As Integer) As List(Of DocumentFavoriteDetails)
    Public MustOverride Function GetDocumentFavoriteByID(ByVal documentFavoriteID As Integer) As DocumentFavoriteDetails

    Public MustOverride Function InsertDocumentFavorite(ByVal documentFavorite As DocumentFavoriteDetails) As Integer
    Public MustOverride Function DeleteDocumentFavoriteByID(ByVal documentFavoriteID As Integer) As Boolean
    Public MustOverride Function DeleteDocumentFavoriteByDocumentID(ByVal documentID As Integer) As Boolean
    Public MustOverride Function DeleteDocumentFavoriteByUserID(ByVal UserID As Integer) As Boolean
    ''' <summary>
    ''' Besides the favorite's own keys, the row must carry document columns (Description, Title,
    ''' ReportType, FolderID, FileName, Active), so the query that feeds it has to return them too.
    ''' ReportType fills DocumentType and Active fills DocumentActive. FolderID and Active are
    ''' converted with no null check and must hold values.
    ''' </summary>
    Protected Overridable Function GetDocumentFavoriteFromReader(ByVal reader As IDataReader) As DocumentFavoriteDetails
        Dim documentFavorite As New DocumentFavoriteDetails
        With documentFavorite
            .ID = CInt(reader("DocumentFavoriteID"))
            .DocumentID = CInt(reader("DocumentID"))
            .UserID = CInt(reader("UserID"))
            ' IIf evaluates both branches before it chooses, so reader("Description").ToString()
            ' runs even when the column is DBNull. That call returns an empty string for DBNull,
            ' so the result is "" either way. CStr turns IIf's Object result back into a String.
            .DocumentDescription = CStr(IIf(IsDBNull(reader("Description")) = True, "", reader("Description").ToString()))
            .DocumentTitle = reader("Title").ToString()
            .DocumentType = reader("ReportType").ToString()
            .FolderID = CInt(reader("FolderID"))
            .FileName = reader("FileName").ToString()
            .DocumentActive = CBool(reader("Active"))
        End With

        Return documentFavorite
    End Function

    ''' <summary>
    ''' Builds the favorites list in reader order. Nothing is filtered out here, so inactive
    ''' documents stay in the list with DocumentActive False.
    ''' </summary>
    Protected Overridable Function GetDocumentFavoriteCollectionFromReader(ByVal reader As IDataReader) As List(Of DocumentFavoriteDetails)
        Dim documentFavoriteCollection As New List(Of DocumentFavoriteDetails)
        While reader.Read()
            documentFavoriteCollection.Add(GetDocumentFavoriteFromReader(reader))
        End While

        Return documentFavoriteCollection
    End Function

#End Region
#Region "DocumentFolder"

    ''' <summary>
    ''' Folders come back either as typed lists or, from GetFoldersDS, as a DataSet. The DataSet
    ''' form does not pass through the row mapper below.
    ''' </summary>
    Public MustOverride Function GetFolders() As List(Of DocumentFolderDetails)
    Public MustOverride Function GetFoldersByRoleID(ByVal roleID As Integer) As List(Of DocumentFolderDetails)
    Public MustOverride Function GetFoldersDS() As DataSet
    ''' <summary>
    ''' The root and shared folders each have a dedicated lookup with no arguments, so how they are
    ''' identified is decided by the implementing provider.
    ''' </summary>
    Public MustOverride Function GetRootFolder() As DocumentFolderDetails
    Public MustOverride Function GetSharedFolder() As DocumentFolderDetails
    Public MustOverride Function GetFolderByID(ByVal FolderID As Integer) As DocumentFolderDetails
    Public MustOverride Function GetFolderByParentID(ByVal ParentID As Integer) As DocumentFolderDetails
    ''' <summary>
    ''' Two child-folder lookups share the same ParentID argument, one plain and one with security
    ''' applied. Both return lists, while GetFolderByParentID returns a single record.
    ''' </summary>
    Public MustOverride Function GetChildFolders(ByVal ParentID As Integer) As List(Of DocumentFolderDetails)
    Public MustOverride Function GetChildFoldersWithSecurity(ByVal ParentID As Integer) As List(Of DocumentFolderDetails)
    Public MustOverride Function DoesFolderExist(ByVal FolderID As Integer) As Boolean
    ''' <summary>
    ''' Answers a yes/no access question for one folder and one user, in parallel with
    ''' IsUserAuthorizedToFolder and the CheckPermissionsFor methods.
    ''' </summary>
    Public MustOverride Function IsAuthorizedFolder(ByVal FolderID As Integer, ByVal UserID As Integer) As Boolean
    Public MustOverride Function InsertDocumentFolder(ByVal documentFolder As DocumentFolderDetails) As Integer
    Public MustOverride Function UpdateDocumentFolder(ByVal documentFolder As DocumentFolderDetails) As Boolean
    Public MustOverride Function DeleteDocumentFolderByID(ByVal documentFolderID As Integer) As Boolean
    ''' <summary>
    ''' A NULL ParentID becomes 0, so callers cannot tell a folder with no parent from one whose
    ''' stored parent is 0. The Folder column fills FolderName. ModifiedBy uses ToString without
    ''' parentheses, which Visual Basic allows. ModifiedDate has no null check and CDate throws on
    ''' DBNull.
    ''' </summary>
    Protected Overridable Function GetDocumentFolderFromReader(ByVal reader As IDataReader) As DocumentFolderDetails
        Dim documentFolder As New DocumentFolderDetails
        With documentFolder
            .ID = CInt(reader("FolderID"))
            ' Example: ParentID NULL makes IIf pick 0, and CInt(0) gives 0. ParentID 7 makes IIf
            ' return the boxed 7, and CInt gives 7. The reader value is fetched in both cases,
            ' because IIf evaluates both arguments.
            .ParentID = CInt(IIf(IsDBNull(reader("ParentID")) = True, 0, reader("ParentID")))
            .FolderName = reader("Folder").ToString()
            .FolderDescription = CStr(IIf(IsDBNull(reader("FolderDescription")) = True, "", reader("FolderDescription").ToString()))
            ' A NULL SharedFolder flag reads as False. Otherwise the stored value goes through
            ' CBool, so a numeric 1 becomes True.
            .SharedFolder = CBool(IIf(IsDBNull(reader("SharedFolder")) = True, False, reader("SharedFolder")))
            .ModifiedBy = reader("ModifiedBy").ToString
            .ModifiedDate = CDate(reader("ModifiedDate"))
        End With

        Return documentFolder
    End Function

    ''' <summary>
    ''' Builds the folder list in reader order. Parent-child structure is not assembled here;
    ''' callers see ParentID on each flat record.
    ''' </summary>
    Protected Overridable Function GetDocumentFolderCollectionFromReader(ByVal reader As IDataReader) As List(Of DocumentFolderDetails)
        Dim documentFolderCollection As New List(Of DocumentFolderDetails)
        While reader.Read()
            documentFolderCollection.Add(GetDocumentFolderFromReader(reader))
        End While

        Return documentFolderCollection
    End Function

#End Region
#Region "DocumentUsage"

    ''' <summary>
    ''' Usage figures come back as a count, a single DateTime or DataSets. Only InsertDocumentUsage
    ''' and the row mapper work with DocumentUsageDetails records.
    ''' </summary>
    Public MustOverride Function GetTotalDocumentRuns(ByVal documentID As Integer) As Integer
    Public MustOverride Function GetDocumentsRunToday() As Integer
    Public MustOverride Function GetLastDateRun(ByVal documentID As Integer) As DateTime
    ''' <summary>
    ''' userID and roleID are both optional and default to 0. An implementation receives 0 for any
    ''' argument the caller leaves out and decides what that means.
    ''' </summary>
    Public MustOverride Function GetLastRunList(ByVal documentID As Integer, Optional ByVal userID As Integer = 0, Optional ByVal roleID As Integer = 0) As DataSet
    Public MustOverride Function GetDocumentUserList(ByVal documentID As Integer, Optional ByVal userID As Integer = 0, Optional ByVal roleID As Integer = 0) As DataSet
    Public MustOverride Function GetDocumentsByUser(ByVal userID As Integer) As DataSet
    Public MustOverride Function GetLastDocumentsRun(ByVal userID As Integer) As DataSet
    Public MustOverride Function GetTopDocuments(ByVal userID As Integer) As DataSet
    Public MustOverride Function InsertDocumentUsage(ByVal documentUsage As DocumentUsageDetails) As Integer
    Public MustOverride Function DeleteDocumentUsageByDocID(ByVal documentID As Integer) As Boolean
    ''' <summary>
    ''' All four columns go through CInt or CDate with no null check, so every usage row must have
    ''' an ID, a document, a user and a run date.
    ''' </summary>
    Protected Overridable Function GetDocumentUsageFromReader(ByVal reader As IDataReader) As DocumentUsageDetails
        Dim documentUsage As New DocumentUsageDetails
        With documentUsage
            .ID = CInt(reader("DocumentUsageID"))
            .DocumentID = CInt(reader("DocumentID"))
            .UserID = CInt(reader("UserID"))
            .RunDate = CDate(reader("RunDate"))
        End With

        Return documentUsage
    End Function

    ''' <summary>
    ''' Turns each usage row into one record in reader order. No totals are computed here; counts
    ''' come from GetTotalDocumentRuns and GetDocumentsRunToday.
    ''' </summary>
    Protected Overridable Function GetDocumentUsageCollectionFromReader(ByVal reader As IDataReader) As List(Of DocumentUsageDetails)
        Dim documentUsageCollection As New List(Of DocumentUsageDetails)
        While reader.Read()
            documentUsageCollection.Add(GetDocumentUsageFromReader(reader))
        End While

        Return documentUsageCollection
    End Function

#End Region
#Region "DynamicParameter"

    ''' <summary>
    ''' A dynamic parameter can be looked up by its own ID or by the pair of report ID and parameter
    ''' name. The list form returns all parameters for one report.
    ''' </summary>
    Public MustOverride Function GetDynameParameterByReportIDAndParameterName(ByVal reportID As Integer, ByVal parameterName As String) As DynamicParameterDetails
    Public MustOverride Function GetDynameParameterByID(ByVal parameterID As Integer) As DynamicParameterDetails
    Public MustOverride Function GetDynamicParametersByReportID(ByVal reportID As Integer) As List(Of DynamicParameterDetails)

    Public MustOverride Function InsertDynamicParameter(ByVal dynamicParameter As DynamicParameterDetails) As Integer
    Public MustOverride Function UpdateDynamicParameter(ByVal dynamicParameter As DynamicParameterDetails) As Boolean
    Public MustOverride Function DeleteDynamicParameterByID(ByVal parameterID As Integer) As Boolean

    ''' <summary>
    ''' Takes a raw connection string and SQL text instead of an ID, so the lookup runs against
    ''' whatever database that string names. Its rows must supply the two columns read by
    ''' GetDynamicParameterValuesFromReader.
    ''' </summary>
    Public MustOverride Function GetDynamicParameterValues(ByVal connectionString As String, ByVal SQL As String) As List(Of DynamicParameterValuesDetails)

    ''' <summary>
    ''' ParameterID, ReportID and ConnectionID are converted with CInt and must not be NULL.
    ''' ParameterName and LookupSQL are copied as text, so a NULL becomes an empty string.
    ''' </summary>
    Protected Overridable Function GetDynamicParameterFromReader(ByVal reader As IDataReader) As DynamicParameterDetails
        Dim dynamicParameter As New DynamicParameterDetails
        With dynamicParameter
            .ID = CInt(reader("ParameterID"))
            .ReportID = CInt(reader("ReportID"))
            .ConnectionID = CInt(reader("ConnectionID"))
            .ParameterName = reader("ParameterName").ToString()
            .LookupSQL = reader("LookupSQL").ToString()
        End With

        Return dynamicParameter
    End Function

    ''' <summary>
    ''' Collects the parameter definitions for a report in reader order. Each item keeps its
    ''' LookupSQL text exactly as stored.
    ''' </summary>
    Protected Overridable Function GetDynamicParameterCollectionFromReader(ByVal reader As IDataReader) As List(Of DynamicParameterDetails)
        Dim dynamicParameterCollection As New List(Of DynamicParameterDetails)
        While reader.Read()
            dynamicParameterCollection.Add(GetDynamicParameterFromReader(reader))
        End While

        Return dynamicParameterCollection
    End Function

    ''' <summary>
    ''' The lookup query's result must name its columns exactly ValueColumn and DescriptionColumn,
    ''' because they are read by name. A query that selects other names makes the reader raise its
    ''' unknown-column error here. Both values are kept as strings whatever their database type, so
    ''' a numeric key 42 becomes "42".
    ''' </summary>
    Protected Overridable Function GetDynamicParameterValuesFromReader(ByVal reader As IDataReader) As DynamicParameterValuesDetails
        Dim dynamicParameterValues As New DynamicParameterValuesDetails
        With dynamicParameterValues
            .ValueColumn = reader("ValueColumn").ToString()
            .DescriptionColumn = reader("DescriptionColumn").ToString()
        End With

        Return dynamicParameterValues
    End Function

    ''' <summary>
    ''' Builds the value and description pairs in the order the lookup query returns them, which is
    ''' the order a caller would show them in.
    ''' </summary>
    Protected Overridable Function GetDynamicParameterValuesCollectionFromReader(ByVal reader As IDataReader) As List(Of DynamicParameterValuesDetails)
        Dim dynamicParameterValuesCollection As New List(Of DynamicParameterValuesDetails)
        While reader.Read()
            dynamicParameterValuesCollection.Add(GetDynamicParameterValuesFromReader(reader))
        End While

        Return dynamicParameterValuesCollection
    End Function

#End Region
#Region "ExportFolder"

    ''' <summary>
    ''' Export folders use the generic ID parameter name, and the mapper reads a column literally
    ''' named ID.
    ''' </summary>
    Public MustOverride Function GetExportFolders() As List(Of ExportFolderDetails)
    Public MustOverride Function GetExportFolderByID(ByVal ID As Integer) As ExportFolderDetails

    Public MustOverride Function InsertExportFolder(ByVal record As ExportFolderDetails) As Integer
    Public MustOverride Function UpdateExportFolder(ByVal record As ExportFolderDetails) As Boolean
    Public MustOverride Function DeleteExportFolderByID(ByVal ID As Integer) As Boolean

    ''' <summary>
    ''' ID, AddedDate and ModifiedDate are converted with no null check and must hold values.
    ''' FolderPath and the two user columns are plain text, and DBNull becomes an empty string.
    ''' </summary>
    Protected Overridable Function GetExportFolderFromReader(ByVal reader As IDataReader) As ExportFolderDetails
        Dim exportFolder As New ExportFolderDetails
        With exportFolder
            .ID = CInt(reader("ID"))
            .FolderPath = reader("FolderPath").ToString()
            .AddedBy = reader("AddedBy").ToString()
            .AddedDate = CDate(reader("AddedDate"))
            .ModifiedBy = reader("ModifiedBy").ToString()
            .ModifiedDate = CDate(reader("ModifiedDate"))
        End With

        Return exportFolder
    End Function

    ''' <summary>
    ''' Collects export-folder rows in reader order. Paths are returned as stored, with no check
    ''' that they exist on disk.
    ''' </summary>
    Protected Overridable Function GetExportFolderCollectionFromReader(ByVal reader As IDataReader) As List(Of ExportFolderDetails)
        Dim exportFolderCollection As New List(Of ExportFolderDetails)
        While reader.Read()
            exportFolderCollection.Add(GetExportFolderFromReader(reader))
        End While

        Return exportFolderCollection
    End Function

#End Region
#Region "FolderSecurity"

    ''' <summary>
    ''' Folder security is a role-to-folder link. Inserts and single deletes take the two IDs
    ''' directly instead of a details record, and bulk deletes clear every link for one role or one
    ''' folder.
    ''' </summary>
    Public MustOverride Function GetFolderSecurityDS(ByVal userID As Integer) As DataSet
    Public MustOverride Function GetFolderSecurityByRoleIDAndFolderID(ByVal roleID As Integer, ByVal folderID As Integer) As FolderSecurityDetails
    ''' <summary>
    ''' Checks whether a role-folder pair is already present, so a caller can test before calling
    ''' InsertFolderSecurity.
    ''' </summary>
    Public MustOverride Function FolderSecurityExists(ByVal roleID As Integer, ByVal folderID As Integer) As Boolean
    Public MustOverride Function InsertFolderSecurity(ByVal roleID As Integer, ByVal folderID As Integer) As Integer
    Public MustOverride Function DeleteFolderSecurity(ByVal roleID As Integer, ByVal folderID As Integer) As Boolean
    Public MustOverride Function DeleteFolderSecurityByRoleID(ByVal roleID As Integer) As Boolean
    Public MustOverride Function DeleteFolderSecurityByFolderID(ByVal folderID As Integer) As Boolean
    ''' <summary>
    ''' All three columns are required integers. The record holds only the link and its own key,
    ''' with no folder or role names.
    ''' </summary>
    Protected Overridable Function GetFolderSecurityFromReader(ByVal reader As IDataReader) As FolderSecurityDetails
        Dim folderSecurity As New FolderSecurityDetails
        With folderSecurity
            .ID = CInt(reader("FolderSecurityID"))
            .RoleID = CInt(reader("RoleID"))
            .FolderID = CInt(reader("FolderID"))
        End With

        Return folderSecurity
    End Function

    ''' <summary>
    ''' Returns one record per link row in reader order.
    ''' </summary>
    Protected Overridable Function GetFolderSecurityCollectionFromReader(ByVal reader As IDataReader) As List(Of FolderSecurityDetails)
        Dim folderSecurityCollection As New List(Of FolderSecurityDetails)
        While reader.Read()
            folderSecurityCollection.Add(GetFolderSecurityFromReader(reader))
        End While

        Return folderSecurityCollection
    End Function

#End Region
#Region "Link"

    ''' <summary>
    ''' Links have no get-by-ID method. Insert and update take the hyperlink and description strings
    ''' directly, and update and delete address a link by its integer ID.
    ''' </summary>
    Public MustOverride Function GetLinks() As List(Of LinkDetails)

    Public MustOverride Function InsertLink(ByVal hyperLink As String, ByVal linkDescription As String) As Integer
    Public MustOverride Function UpdateLink(ByVal linkID As Integer, ByVal hyperLink As String, ByVal linkDescription As String) As Boolean
    Public MustOverride Function DeleteLink(ByVal linkID As Integer) As Boolean

    ''' <summary>
    ''' LinkID is the only required column. HyperLink and LinkDescription both fall back to empty
    ''' strings, so a link row with NULL text still maps without error.
    ''' </summary>
    Protected Overridable Function GetLinkFromReader(ByVal reader As IDataReader) As LinkDetails
        Dim link As New LinkDetails
        With link
            .ID = CInt(reader("LinkID"))


            If (IsDBNull(reader("HyperLink"))) Then
                .HyperLink = ""
            Else
                .HyperLink = reader("HyperLink").ToString()
            End If


            If (IsDBNull(reader("LinkDescription"))) Then
                .LinkDescription = ""
            Else
                .LinkDescription = reader("LinkDescription").ToString()
            End If
        End With

        Return link
    End Function

    ''' <summary>
    ''' Builds the link list in reader order.
    ''' </summary>
    Protected Overridable Function GetLinkCollectionFromReader(ByVal reader As IDataReader) As List(Of LinkDetails)
        Dim linkCollection As New List(Of LinkDetails)
        While reader.Read()
            linkCollection.Add(GetLinkFromReader(reader))
        End While

        Return linkCollection
    End Function

#End Region
#Region "LoggedInUsers"

    Public MustOverride Function GetLoggedInUsers() As List(Of LoggedInUsersDetails)

    ''' <summary>
    ''' The user is passed here as a String, while most other tables in this contract use integer
    ''' user IDs. The mapper below likewise reads UserID as text.
    ''' </summary>
    Public MustOverride Function InsertLoggedInUser(ByVal sessionID As String, ByVal userID As String, ByVal startDate As DateTime) As Integer
    Public MustOverride Function DeleteLoggedInUserBySessionID(ByVal sessionID As String) As Boolean
    Public MustOverride Function DeleteLoggedInUserByUserName(ByVal userName As String) As Boolean
    ''' <summary>
    ''' Removes entries by a DateTime, so stale sessions can be cleared in bulk without knowing
    ''' their session IDs.
    ''' </summary>
    Public MustOverride Function DeleteLoggedInUsersByDate(ByVal loginDate As DateTime) As Boolean
    ''' <summary>
    ''' Membership is tested by session ID alone, matching the key used by InsertLoggedInUser and
    ''' DeleteLoggedInUserBySessionID.
    ''' </summary>
    Public MustOverride Function IsLoggedIn(ByVal sessionID As String) As Boolean

    ''' <summary>
    ''' No key column is read and every record gets ID 0, so records are told apart by SessionID.
    ''' StartDate must not be NULL, since CDate on DBNull throws.
    ''' </summary>
    Protected Overridable Function GetLoggedInUsersFromReader(ByVal reader As IDataReader) As LoggedInUsersDetails
        Dim loggedInUsers As New LoggedInUsersDetails
        With loggedInUsers
            .ID = 0
            .SessionID = reader("SessionID").ToString()
            .UserID = reader("UserID").ToString()
            .StartDate = CDate(reader("StartDate"))
        End With

        Return loggedInUsers
    End Function

    ''' <summary>
    ''' Collects the logged-in session rows in reader order.
    ''' </summary>
    Protected Overridable Function GetLoggedInUsersCollectionFromReader(ByVal reader As IDataReader) As List(Of LoggedInUsersDetails)
        Dim loggedInUsersCollection As New List(Of LoggedInUsersDetails)
        While reader.Read()
            loggedInUsersCollection.Add(GetLoggedInUsersFromReader(reader))
        End While

        Return loggedInUsersCollection
    End Function

#End Region
#Region "MonthlySchedule"

    ''' <summary>
    ''' The parameter is named jobID although the method says ByID. The mapper fills ID from the
    ''' JobID column, so a monthly schedule is identified by the job it belongs to.
    ''' </summary>
    Public MustOverride Function GetMonthlyScheduleByID(ByVal jobID As Integer) As MonthlyScheduleDetails
    Public MustOverride Function InsertMonthlySchedule(ByVal record As MonthlyScheduleDetails) As Integer
    Public MustOverride Function UpdateMonthlySchedule(ByVal record As MonthlyScheduleDetails) As Boolean
    Public MustOverride Function DeleteMonthlyScheduleByID(ByVal ID As Integer) As Boolean

    ''' <summary>
    ''' All five columns are required integers. The schedule's ID is the JobID, and the other four
    ''' numbers are copied as stored with no range check.
    ''' </summary>
    Protected Overridable Function GetMonthlyScheduleFromReader(ByVal reader As IDataReader) As MonthlyScheduleDetails
        Dim monthlySchedule As New MonthlyScheduleDetails
        With monthlySchedule
            .ID = CInt(reader("JobID"))
            .MonthlyType = CInt(reader("MonthlyType"))
            .MonthlyDay = CInt(reader("MonthlyDay"))
            .VariableInterval = CInt(reader("VariableInterval"))
            .VariableTarget = CInt(reader("VariableTarget"))
        End With

        Return monthlySchedule
    End Function

    ''' <summary>
    ''' Walks the reader and maps each monthly-schedule row. A lookup by job ID returns a single
    ''' record, so this list form serves any method that reads several rows.
    ''' </summary>
    Protected Overridable Function GetMonthlyScheduleCollectionFromReader(ByVal reader As IDataReader) As List(Of MonthlyScheduleDetails)
        Dim monthlyScheduleCollection As New List(Of MonthlyScheduleDetails)
        While reader.Read()
            monthlyScheduleCollection.Add(GetMonthlyScheduleFromReader(reader))
        End While

        Return monthlyScheduleCollection
    End Function

#End Region
#Region "Operator"

    ''' <summary>
    ''' The alert operators are read-only here: the section declares only this one fetch method.
    ''' </summary>
    Public MustOverride Function GetAlertOperators() As List(Of OperatorDetails)

    ''' <summary>
    ''' Operator is copied as text, and SortOrder must be a non-NULL integer. The list keeps reader
    ''' order, so SortOrder takes effect only if the query sorts by it.
    ''' </summary>
    Protected Overridable Function GetOperatorFromReader(ByVal reader As IDataReader) As OperatorDetails
        Dim operatorvar As New OperatorDetails
        With operatorvar
            .AlertOperator = reader("Operator").ToString()
            .SortOrder = CInt(reader("SortOrder"))
        End With

        Return operatorvar
    End Function

    ''' <summary>
    ''' Builds the operator list in the order the query returned it.
    ''' </summary>
    Protected Overridable Function GetOperatorCollectionFromReader(ByVal reader As IDataReader) As List(Of OperatorDetails)
        Dim operatorCollection As New List(Of OperatorDetails)
        While reader.Read()
            operatorCollection.Add(GetOperatorFromReader(reader))
        End While

        Return operatorCollection
    End Function

#End Region
#Region "ReportConstant"

    ''' <summary>
    ''' The report settings are treated as a single record: the fetch and update methods take no
    ''' key, and the product name also has a direct string lookup.
    ''' </summary>
    Public MustOverride Function GetReportConstant() As ReportConstantDetails
    Public MustOverride Function GetReportConstantProductName() As String
    Public MustOverride Function UpdateReportConstant(ByVal reportConstant As ReportConstantDetails) As Boolean

    ''' <summary>
    ''' Maps one settings row. ID is fixed at 0 because no key column is read. UseRowSecurity and
    ''' UseReportSecurity go through CBool with no null check and must hold values. Every text
    ''' column falls back to an empty string.
    ''' </summary>
    Protected Overridable Function GetReportConstantFromReader(ByVal reader As IDataReader) As ReportConstantDetails
        Dim reportConstant As New ReportConstantDetails
        With reportConstant
            .ID = 0
            ' Row security is switched on or off by this flag; the RowSecurity methods below hold
            ' the individual rules.
            .UseRowSecurity = CBool(reader("UseRowSecurity"))

            If (IsDBNull(reader("CompanyName"))) Then
                .CompanyName = ""
            Else
                .CompanyName = reader("CompanyName").ToString()
            End If


            If (IsDBNull(reader("HelpLine"))) Then
                .HelpLine = ""
            Else
                .HelpLine = reader("HelpLine").ToString()
            End If


            If (IsDBNull(reader("ProductKey"))) Then
                .ProductKey = ""
            Else
                .ProductKey = reader("ProductKey").ToString()
            End If

            ' Read the same way as UseRowSecurity, as a required flag.
            .UseReportSecurity = CBool(reader("UseReportSecurity"))

            If (IsDBNull(reader("ProductName"))) Then
                .ProductName = ""
            Else
                .ProductName = reader("ProductName").ToString()
            End If


            If (IsDBNull(reader("FooterText"))) Then
                .FooterText = ""
            Else
                .FooterText = reader("FooterText").ToString()
            End If


            If (IsDBNull(reader("DefaultStyleSheet"))) Then
                .DefaultStyleSheet = ""
            Else
                .DefaultStyleSheet = reader("DefaultStyleSheet").ToString()
            End If


            If (IsDBNull(reader("ProductVersion"))) Then
                .ProductVersion = ""
            Else
                .ProductVersion = reader("ProductVersion").ToString()
            End If
        End With

        Return reportConstant
    End Function

#End Region
#Region "ReportDatabaseConnection"

    ''' <summary>
    ''' A report can have several connections, told apart by connectionIndex. The lookup and
    ''' existence check take the pair of report ID and index. Listing by connection ID shows which
    ''' reports use one connection.
    ''' </summary>
    Public MustOverride Function GetReportDatabaseConnectionByConnectionID(ByVal connectionID As Integer) As List(Of ReportDatabaseConnectionDetails)
    Public MustOverride Function GetReportDatabaseConnectionByReportID(ByVal reportID As Integer, ByVal connectionIndex As Integer) As ReportDatabaseConnectionDetails
    Public MustOverride Function DoesReportDatabaseConnectionExist(ByVal reportID As Integer, ByVal connectionIndex As Integer) As Boolean

    Public MustOverride Function InsertReportDatabaseConnection(ByVal reportDatabaseConnection As ReportDatabaseConnectionDetails) As Integer
    ''' <summary>
    ''' Update is keyed by report ID. The record passed in is expected to carry the ReportID and
    ''' ConnectionIndex that locate the row.
    ''' </summary>
    Public MustOverride Function UpdateReportDatabaseConnectionByReportID(ByVal reportDatabaseConnection As ReportDatabaseConnectionDetails) As Boolean
    Public MustOverride Function DeleteReportDatabaseConnectionByReportID(ByVal reportID As Integer) As Boolean
    Public MustOverride Function DeleteReportDatabaseConnectionByConnectionID(ByVal connectionID As Integer) As Boolean

    ''' <summary>
    ''' ID, ReportID, ConnectionID and ConnectionIndex are required integers. The Title column fills
    ''' ReportTitle and may be NULL, which becomes an empty string, so the query that feeds this
    ''' mapper must return the report title next to the link.
    ''' </summary>
    Protected Overridable Function GetReportDatabaseConnectionFromReader(ByVal reader As IDataReader) As ReportDatabaseConnectionDetails
        Dim reportDatabaseConnection As New ReportDatabaseConnectionDetails
        With reportDatabaseConnection
            .ID = CInt(reader("ID"))
            .ReportID = CInt(reader("ReportID"))
            .ConnectionID = CInt(reader("ConnectionID"))
            .ConnectionIndex = CInt(reader("ConnectionIndex"))

            If (IsDBNull(reader("Title"))) Then
                .ReportTitle = ""
            Else
                .ReportTitle = reader("Title").ToString()
            End If
        End With

        Return reportDatabaseConnection
    End Function

    ''' <summary>
    ''' Collects report-connection links in reader order, one per row.
    ''' </summary>
    Protected Overridable Function GetReportDatabaseConnectionCollectionFromReader(ByVal reader As IDataReader) As List(Of ReportDatabaseConnectionDetails)
        Dim reportDatabaseConnectionCollection As New List(Of ReportDatabaseConnectionDetails)
        While reader.Read()
            reportDatabaseConnectionCollection.Add(GetReportDatabaseConnectionFromReader(reader))
        End While

        Return reportDatabaseConnectionCollection
    End Function

#End Region
#Region "DocumentOption"

    ''' <summary>
    ''' The methods here are named for report options but work with DocumentOptionDetails. Options
    ''' are addressed by their own ID, by report, or by the pair of report ID and description.
    ''' </summary>
    Public MustOverride Function GetReportOptionByID(ByVal reportOptionID As Integer) As DocumentOptionDetails
    Public MustOverride Function GetReportOptionsByReportID(ByVal reportID As Integer) As List(Of DocumentOptionDetails)
    ''' <summary>
    ''' Returns only the option's value as a String for a given description, so callers that need
    ''' the full record use GetReportOptionByID instead.
    ''' </summary>
    Public MustOverride Function GetReportOptionValueByReportIDAndDescription(ByVal reportID As Integer, ByVal optionDescription As String) As String

    Public MustOverride Function InsertReportOption(ByVal reportOption As DocumentOptionDetails) As Integer
    Public MustOverride Function UpdateReportOption(ByVal reportOption As DocumentOptionDetails) As Boolean
    Public MustOverride Function DeleteReportOptionByID(ByVal reportOptionID As Integer) As Boolean
    Public MustOverride Function DeleteReportOptionByDocID(ByVal reportID As Integer) As Boolean
    Public MustOverride Function DeleteReportOptionByReportIDAndDescription(ByVal reportID As Integer, ByVal optionDescription As String) As Boolean

    ''' <summary>
    ''' The key comes from the ReportOptionsID column, plural. Description and value fall back to
    ''' empty strings through IIf. Both IIf branches are evaluated, and ToString on DBNull already
    ''' yields "".
    ''' </summary>
    Protected Overridable Function GetDocumentOptionFromReader(ByVal reader As IDataReader) As DocumentOptionDetails
        Dim reportOption As New DocumentOptionDetails
        With reportOption
            .ID = CInt(reader("ReportOptionsID"))
            .ReportID = CInt(reader("ReportID"))
            .OptionDescription = CStr(IIf(IsDBNull(reader("OptionDescription")) = True, "", reader("OptionDescription").ToString()))
            .OptionValue = CStr(IIf(IsDBNull(reader("OptionValue")) = True, "", reader("OptionValue").ToString()))
        End With

        Return reportOption
    End Function

    ''' <summary>
    ''' Builds the option list for a report in reader order.
    ''' </summary>
    Protected Overridable Function GetDocumentOptionCollectionFromReader(ByVal reader As IDataReader) As List(Of DocumentOptionDetails)
        Dim reportOptionCollection As New List(Of DocumentOptionDetails)
        While reader.Read()
            reportOptionCollection.Add(GetDocumentOptionFromReader(reader))
        End While

        Return reportOptionCollection
    End Function

#End Region
#Region "Document"

    ''' <summary>
    ''' The first method's name begins in lower case; Visual Basic is case-insensitive, so callers
    ''' may write it either way.
    ''' </summary>
    Public MustOverride Function doesDocumentExist(ByVal reportID As Integer) As Boolean
    ''' <summary>
    ''' Checks by folder ID and file name, which lets a caller find out whether a file is already
    ''' published before it inserts a document.
    ''' </summary>
    Public MustOverride Function HasReportBeenPublished(ByVal folderID As Integer, ByVal fileName As String) As Boolean
    Public MustOverride Function GetDocumentByID(ByVal docID As Integer) As DocumentDetails
    Public MustOverride Function GetDocumentByFolderID(ByVal folderID As Integer) As List(Of DocumentDetails)
    Public MustOverride Function DoesUserHavePermissionsToRunDocument(ByVal reportID As Integer, ByVal userID As Integer) As Boolean
    Public MustOverride Function InsertDocument(ByVal document As DocumentDetails) As Integer
    ''' <summary>
    ''' Unlike most update methods in this contract, UpdateDocument returns an Integer instead of a
    ''' Boolean, as does UpdateDocumentFolderForMove.
    ''' </summary>
    Public MustOverride Function UpdateDocument(ByVal document As DocumentDetails) As Integer
    ''' <summary>
    ''' The new folder ID comes first and the document ID second; both are Integers, so swapped
    ''' arguments would still compile.
    ''' </summary>
    Public MustOverride Function UpdateDocumentFolderForMove(ByVal newFolderID As Integer, ByVal documentID As Integer) As Integer
    Public MustOverride Function DeleteDocumentByID(ByVal reportID As Integer) As Boolean

    ''' <summary>
    ''' The ReportID column fills ID. ReportID, FolderID, Active and ModifiedDate are converted with
    ''' no null check. The eight text columns use ToString with no explicit branch, so a NULL
    ''' becomes an empty string.
    ''' </summary>
    Protected Overridable Function GetDocumentFromReader(ByVal reader As IDataReader) As DocumentDetails
        Dim document As New DocumentDetails
        With document
            .ID = CInt(reader("ReportID"))
            .FolderID = CInt(reader("FolderID"))
            .FileName = reader("FileName").ToString()
            .Title = reader("Title").ToString()
            .Description = reader("Description").ToString()
            .ReportType = reader("ReportType").ToString()
            .Author = reader("Author").ToString()
            .AuthorContact = reader("AuthorContact").ToString()
            .Viewer = reader("Viewer").ToString()
            .Active = CBool(reader("Active"))
            .ModifiedBy = reader("ModifiedBy").ToString()
            .ModifiedDate = CDate(reader("ModifiedDate"))
        End With

        Return document
    End Function

    ''' <summary>
    ''' Collects document rows in reader order, including any with Active False.
    ''' </summary>
    Protected Overridable Function GetDocumentCollectionFromReader(ByVal reader As IDataReader) As List(Of DocumentDetails)
        Dim documents As New List(Of DocumentDetails)
        While reader.Read()
            documents.Add(GetDocumentFromReader(reader))
        End While

        Return documents
    End Function

#End Region
#Region "ReportViewerOptions"
    ''' <summary>
    ''' A print mode can be read as a global string or per user through the list form. The update
    ''' method takes only a print mode, with no user or ID argument.
    ''' </summary>
    Public MustOverride Function GetReportViewerOptions() As List(Of ReportViewerOptionsDetails)
    Public MustOverride Function GetReportViewerGlobalPrintMode() As String
    Public MustOverride Function UpdateReportViewerOption(ByVal printMode As String) As Boolean
    ''' <summary>
    ''' Each row belongs to one user through UserID. All three columns must be present, and the two
    ''' integer keys must not be NULL.
    ''' </summary>
    Protected Overridable Function GetReportViewerOptionsFromReader(ByVal reader As IDataReader) As ReportViewerOptionsDetails
        Dim reportViewerOptions As New ReportViewerOptionsDetails
        With reportViewerOptions
            .ID = CInt(reader("ReportViewerOptionsID"))
            .UserID = CInt(reader("UserID"))
            .PrintMode = reader("PrintMode").ToString()
        End With

        Return reportViewerOptions
    End Function

    ''' <summary>
    ''' Builds the list of per-user viewer settings in reader order.
    ''' </summary>
    Protected Overridable Function GetReportViewerOptionsCollectionFromReader(ByVal reader As IDataReader) As List(Of ReportViewerOptionsDetails)
        Dim reportViewerOptionsCollection As New List(Of ReportViewerOptionsDetails)
        While reader.Read()
            reportViewerOptionsCollection.Add(GetReportViewerOptionsFromReader(reader))
        End While

        Return reportViewerOptionsCollection
    End Function
#End Region
#Region "SecurityRole"

    Public MustOverride Function GetSecurityRoles() As List(Of SecurityRoleDetails)
    Public MustOverride Function GetSecurityRoleByID(ByVal roleID As Integer) As SecurityRoleDetails
    ''' <summary>
    ''' Takes the RoleType enum declared at the top of this class. The parameter shares the enum's
    ''' name, which Visual Basic resolves by context.
    ''' </summary>
    Public MustOverride Function GetSecurityRolesByType(ByVal RoleType As RoleType) As List(Of SecurityRoleDetails)
    ''' <summary>
    ''' Both arguments are integers, with UserID first and FolderID second, in the same order as the
    ''' CheckPermissionsFor methods below.
    ''' </summary>
    Public MustOverride Function GetAdminRolesByFolder(ByVal UserID As Integer, ByVal FolderID As Integer) As List(Of SecurityRoleDetails)
    Public MustOverride Function GetAssignedRoles(ByVal UserID As Integer) As List(Of SecurityRoleDetails)
    Public MustOverride Function GetAssignedAdminRoles(ByVal UserID As Integer) As List(Of SecurityRoleDetails)

    Public MustOverride Function UpdateSecurityRole(ByVal securityRole As SecurityRoleDetails) As Boolean
    Public MustOverride Function InsertSecurityRole(ByVal securityRole As SecurityRoleDetails) As Integer
    Public MustOverride Function SecurityRoleExistsInDB(ByVal role As String) As Boolean
    ''' <summary>
    ''' The three permission checks match three of the four RoleType kinds (Administrator,
    ''' Publisher, Scheduler). Each takes a user and a folder and returns a single Boolean.
    ''' </summary>
    Public MustOverride Function CheckPermissionsForAdmin(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
    Public MustOverride Function CheckPermissionsForPublish(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
    Public MustOverride Function CheckPermissionsForSchedule(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
    Public MustOverride Function DeleteSecurityRoleByID(ByVal roleID As Integer) As Boolean

    ''' <summary>
    ''' RoleID and Role are read unconditionally. The four role-kind flags go through CBool with no
    ''' null check, so every role row must set all four. Description falls back to "", and a NULL
    ''' AdminRibbonDisplay becomes 0.
    ''' </summary>
    Protected Overridable Function GetSecurityRoleFromReader(ByVal reader As IDataReader) As SecurityRoleDetails
        Dim securityRole As New SecurityRoleDetails
        With securityRole
            .ID = CInt(reader("RoleID"))
            .Role = reader("Role").ToString()

            If Not IsDBNull(reader("Description")) Then
                .Description = reader("Description").ToString()
            Else
                .Description = ""
            End If

            .IsSuperUser = CBool(reader("SuperUser"))
            .IsAdministrator = CBool(reader("Administrator"))
            .IsPublisher = CBool(reader("Publisher"))
            .IsScheduler = CBool(reader("Scheduler"))

            ' AdminRibbonDisplay is converted to an integer when present. The code gives no
            ' meaning to its values beyond storing them.
            If Not IsDBNull(reader("AdminRibbonDisplay")) Then
                .AdminRibbonDisplay = CInt(reader("AdminRibbonDisplay"))
            Else
                .AdminRibbonDisplay = 0
            End If

        End With

        Return securityRole
    End Function

    ''' <summary>
    ''' Builds the role list in reader order, with the four flags already resolved on each record.
    ''' </summary>
    Protected Overridable Function GetSecurityRoleCollectionFromReader(ByVal reader As IDataReader) As List(Of SecurityRoleDetails)
        Dim securityRoleCollection As New List(Of SecurityRoleDetails)
        While reader.Read()
            securityRoleCollection.Add(GetSecurityRoleFromReader(reader))
        End While

        Return securityRoleCollection
    End Function

#End Region
#Region "RowSecurity"

    Public MustOverride Function GetRowSecurity() As List(Of RowSecurityDetails)
    Public MustOverride Function GetRowSecurityByID(ByVal rowID As Integer) As RowSecurityDetails
    ''' <summary>
    ''' Role IDs arrive as one String and not as a list of integers, so the caller and the
    ''' implementation must agree on how that string is formatted.
    ''' </summary>
    Public MustOverride Function GetRowSecurityByRoleIDs(ByVal roleIDArray As String) As List(Of RowSecurityDetails)
    ''' <summary>
    ''' Row-security rules can be deleted by rule, by role or by folder, matching the three integer
    ''' keys the mapper reads.
    ''' </summary>
    Public MustOverride Function InsertRowSecurity(ByVal record As RowSecurityDetails) As Integer
    Public MustOverride Function UpdateRowSecurity(ByVal record As RowSecurityDetails) As Boolean
    Public MustOverride Function DeleteRowSecurityByRowID(ByVal rowID As Integer) As Boolean
    Public MustOverride Function DeleteRowSecurityByRoleID(ByVal roleID As Integer) As Boolean
    Public MustOverride Function DeleteRowSecurityByFolderID(ByVal folderID As Integer) As Boolean
    ''' <summary>
    ''' The key comes from the RSRowID column. Besides the rule fields (Table, Column, Operator,
    ''' Value), the row must carry the Folder and Role names, so the query has to return those text
    ''' columns with the rule. The Operator column fills RowOperator.
    ''' </summary>
    Protected Overridable Function GetRowSecurityFromReader(ByVal reader As IDataReader) As RowSecurityDetails
        Dim rowSecurity As New RowSecurityDetails
        With rowSecurity
            .ID = CInt(reader("RSRowID"))
            .RoleID = CInt(reader("RoleID"))
            .FolderID = CInt(reader("FolderID"))
            .Table = reader("Table").ToString()
            .Column = reader("Column").ToString()
            .RowOperator = reader("Operator").ToString()
            .Value = reader("Value").ToString()
            .Folder = reader("Folder").ToString()
            .Role = reader("Role").ToString()
        End With

        Return rowSecurity
    End Function

    ''' <summary>
    ''' Collects row-security rules in reader order. Nothing here combines or evaluates them.
    ''' </summary>
    Protected Overridable Function GetRowSecurityCollectionFromReader(ByVal reader As IDataReader) As List(Of RowSecurityDetails)
        Dim rowSecurityCollection As New List(Of RowSecurityDetails)
        While reader.Read()
            rowSecurityCollection.Add(GetRowSecurityFromReader(reader))
        End While

        Return rowSecurityCollection
    End Function

#End Region
#Region "ScheduleGroup"

    ''' <summary>
    ''' Groups have their own last-execution and next-run updates, separate from the full
    ''' UpdateScheduleGroup. For UpdateNextRunDateforGroups the date comes before the group ID.
    ''' </summary>
    Public MustOverride Function GetScheduleGroups() As List(Of ScheduleGroupDetails)
    Public MustOverride Function GetScheduleGroupByID(ByVal groupID As Integer) As ScheduleGroupDetails

    Public MustOverride Function InsertScheduleGroup(ByVal record As ScheduleGroupDetails) As Integer
    Public MustOverride Function UpdateScheduleGroup(ByVal record As ScheduleGroupDetails) As Boolean
    Public MustOverride Function UpdateScheduleGroupLastExecutionDate(ByVal ID As Integer, ByVal executionDate As Date) As Boolean
    Public MustOverride Function DeleteScheduleGroupByID(ByVal groupID As Integer) As Boolean
    Public MustOverride Function UpdateNextRunDateforGroups(ByVal nextRunDate As DateTime, ByVal groupID As Integer) As Boolean

    ''' <summary>
    ''' Only GroupID and the flags IsEmailReport, IsOutputMerged and UseEachUserInRole are read
    ''' unconditionally. Most other columns are set only when they are not NULL and have no Else
    ''' branch, so a NULL leaves the property at whatever a new ScheduleGroupDetails starts with.
    ''' The record may therefore carry default values for fields the database leaves empty.
    ''' </summary>
    Protected Overridable Function GetScheduleGroupFromReader(ByVal reader As IDataReader) As ScheduleGroupDetails
        Dim scheduleGroup As New ScheduleGroupDetails
        With scheduleGroup
            .ID = CInt(reader("GroupID"))

            If Not (IsDBNull(reader("GroupDescription"))) Then
                .GroupDescription = reader("GroupDescription").ToString()
            End If

            If Not (IsDBNull(reader("RoleID"))) Then
                .RoleID = CInt(reader("RoleID"))
            End If

            If Not (IsDBNull(reader("FrequencyID"))) Then
                .FrequencyID = CInt(reader("FrequencyID"))
            End If

            If Not (IsDBNull(reader("StartDate"))) Then
                .StartDate = CDate(reader("StartDate"))
            End If

            If Not (IsDBNull(reader("EndDate"))) Then
                .EndDate = CDate(reader("EndDate"))
            End If

            ' The start-time hour, minute and AM/PM are the only optional columns here with
            ' explicit fallbacks: 12, 0 and "AM". A group with no stored start time therefore
            ' reads as 12:00 AM.
            If Not (IsDBNull(reader("StartTimeHour"))) Then
                .StartTimeHour = CInt(reader("StartTimeHour"))
            Else
                .StartTimeHour = 12
            End If

            If Not (IsDBNull(reader("StartTimeMinute"))) Then
                .StartTimeMinute = CInt(reader("StartTimeMinute"))
            Else
                .StartTimeMinute = 0
            End If

            If Not (IsDBNull(reader("StartTimeAmPm"))) Then
                .StartTimeAmPm = reader("StartTimeAmPm").ToString()
            Else
                .StartTimeAmPm = "AM"
            End If

            ' MonthlyType, MonthlyDay, VariableInterval and VariableTarget share the column names
            ' read by GetMonthlyScheduleFromReader. Here they are optional, and NULL leaves the
            ' property unset.
            If Not (IsDBNull(reader("MonthlyType"))) Then
                .MonthlyType = CInt(reader("MonthlyType"))
            End If

            If Not (IsDBNull(reader("MonthlyDay"))) Then
                .MonthlyDay = CInt(reader("MonthlyDay"))
            End If

            If Not (IsDBNull(reader("VariableInterval"))) Then
                .VariableInterval = CInt(reader("VariableInterval"))
            End If

            If Not (IsDBNull(reader("VariableTarget"))) Then
                .VariableTarget = CInt(reader("VariableTarget"))
            End If

            If Not (IsDBNull(reader("LastExecutionDate"))) Then
                .LastExecutionDate = CDate(reader("LastExecutionDate"))
            End If

            ' CBool on DBNull throws, so each group row must set IsEmailReport, along with
            ' IsOutputMerged and UseEachUserInRole below.
            .IsEmailReport = CBool(reader("IsEmailReport"))

            If Not (IsDBNull(reader("SendMailTo"))) Then
                .SendMailTo = reader("SendMailTo").ToString()
            End If

            If Not (IsDBNull(reader("MailFrom"))) Then
                .MailFrom = reader("MailFrom").ToString()
            End If

            If Not (IsDBNull(reader("MailSubject"))) Then
                .MailSubject = reader("MailSubject").ToString()
            End If

            If Not (IsDBNull(reader("MailBody"))) Then
                .MailBody = reader("MailBody").ToString()
            End If

            ' DaysToRun is kept as a raw string. This mapper does not interpret its format.
            If Not (IsDBNull(reader("DaysToRun"))) Then
                .DaysToRun = reader("DaysToRun").ToString()
            End If

            .IsOutputMerged = CBool(reader("IsOutputMerged"))

            .UseEachUserInRole = CBool(reader("UseEachUserInRole"))

            If Not (IsDBNull(reader("NextRunDate"))) Then
                .NextRunDate = CDate(reader("NextRunDate"))
            End If
        End With

        Return scheduleGroup
    End Function

    ''' <summary>
    ''' Builds the group list in reader order, with each group's optional fields resolved as
    ''' described in the mapper.
    ''' </summary>
    Protected Overridable Function GetScheduleGroupCollectionFromReader(ByVal reader As IDataReader) As List(Of ScheduleGroupDetails)
        Dim scheduleGroupCollection As New List(Of ScheduleGroupDetails)
        While reader.Read()
            scheduleGroupCollection.Add(GetScheduleGroupFromReader(reader))
        End While

        Return scheduleGroupCollection
    End Function

#End Region
#Region "ScheduleGroupJob"

    ''' <summary>
    ''' Group-to-job links have no own key. The single fetch takes both group ID and job ID, and the
    ''' deletes clear all links for one group or one job.
    ''' </summary>
    Public MustOverride Function GetScheduleGroupJobsByGroupID(ByVal groupID As Integer) As List(Of ScheduleGroupJobDetails)
    Public MustOverride Function GetScheduleGroupJobByID(ByVal groupID As Integer, ByVal jobID As Integer) As ScheduleGroupJobDetails

    Public MustOverride Function InsertScheduleGroupJob(ByVal record As ScheduleGroupJobDetails) As Integer
    Public MustOverride Function DeleteScheduleGroupJobByGroupID(ByVal groupID As Integer) As Boolean
    Public MustOverride Function DeleteScheduleGroupJobByJobID(ByVal jobID As Integer) As Boolean

    ''' <summary>
    ''' Reads only GroupID and JobID, both required integers. The record is a pure link with no ID
    ''' of its own.
    ''' </summary>
    Protected Overridable Function GetScheduleGroupJobFromReader(ByVal reader As IDataReader) As ScheduleGroupJobDetails
        Dim scheduleGroupJob As New ScheduleGroupJobDetails
        With scheduleGroupJob
            .GroupID = CInt(reader("GroupID"))
            .JobID = CInt(reader("JobID"))
        End With

        Return scheduleGroupJob
    End Function

    ''' <summary>
    ''' Collects the group-job links in reader order, so a caller gets a group's jobs in the order
    ''' the query returns them.
    ''' </summary>
    Protected Overridable Function GetScheduleGroupJobCollectionFromReader(ByVal reader As IDataReader) As List(Of ScheduleGroupJobDetails)
        Dim scheduleGroupJobCollection As New List(Of ScheduleGroupJobDetails)
        While reader.Read()
            scheduleGroupJobCollection.Add(GetScheduleGroupJobFromReader(reader))
        End While

        Return scheduleGroupJobCollection
    End Function

#End Region
#Region "ScheduleHistory"

    ''' <summary>
    ''' History records are keyed by a String HistoryID, while their job link is an integer JobID.
    ''' Several queue and recent-run lookups return the same record type filtered in different ways.
    ''' </summary>
    Public MustOverride Function GetScheduleHistoryByID(ByVal historyID As String) As ScheduleHistoryDetails
    Public MustOverride Function GetScheduleHistoryByJobID(ByVal jobID As Integer) As List(Of ScheduleHistoryDetails)
    Public MustOverride Function GetScheduleHistoryByFilename(ByVal fileName As String) As ScheduleHistoryDetails
    Public MustOverride Function GetFailedScheduleHistory() As List(Of ScheduleHistoryDetails)
    Public MustOverride Function GetScheduleJobQueue() As List(Of ScheduleHistoryDetails)
    Public MustOverride Function GetQueuedJobs() As List(Of ScheduleHistoryDetails)
    Public MustOverride Function GetRunningJobsByJobID(ByVal jobID As Integer) As List(Of ScheduleHistoryDetails)
    Public MustOverride Function GetRecentlyRunJobsByJobID(ByVal jobID As Integer) As List(Of ScheduleHistoryDetails)
    Public MustOverride Function GetQueuedOnDemandJobs() As List(Of ScheduleHistoryDetails)
    Public MustOverride Function GetScheduleLastJobsRun() As List(Of ScheduleHistoryDetails)
    Public MustOverride Function GetScheduleJobsRunToday() As List(Of ScheduleHistoryDetails)

    Public MustOverride Function InsertScheduleHistory(ByVal scheduleHistory As ScheduleHistoryDetails) As Integer
    ''' <summary>
    ''' Takes every queue field as its own argument instead of a details record: history ID, job,
    ''' file type, status, scheduled start time and a deleted flag.
    ''' </summary>
    Public MustOverride Function InsertScheduleHistoryQueue(ByVal historyID As String, ByVal jobID As Integer, ByVal fileType As String, ByVal status As String, ByVal scheduledStartTime As DateTime, ByVal deleted As Boolean) As Integer
    ''' <summary>
    ''' Two overloads share this name, one taking a String history ID and one an Integer job ID.
    ''' Visual Basic picks the overload from the argument's type, so the type of the argument passed
    ''' decides which row is targeted.
    ''' </summary>
    Public MustOverride Function UpdateCurrentInstance(ByVal historyID As String) As Integer
    Public MustOverride Function UpdateCurrentInstance(ByVal jobID As Integer) As Integer
    Public MustOverride Function UpdateScheduleHistoryStatus(ByVal historyID As String, ByVal status As String) As Integer
    ''' <summary>
    ''' Argument order matters: history ID, file name, status, start, end, execution time,
    ''' recipients and message. Several adjacent arguments are Strings, so swapping them would
    ''' compile and store values in the wrong columns.
    ''' </summary>
    Public MustOverride Function UpdateScheduleHistoryOnCompletion(ByVal historyID As String, ByVal fileName As String, ByVal status As String, ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal executionTime As String, ByVal emailedTo As String, ByVal jobMessage As String) As Integer
    ''' <summary>
    ''' Tests by file name only, which lets a caller detect an output file already recorded in
    ''' history.
    ''' </summary>
    Public MustOverride Function CheckForDuplicateHistory(ByVal fileName As String) As Boolean
    Public MustOverride Function DeleteScheduleHistoryByID(ByVal historyID As String) As Boolean
    Public MustOverride Function DeleteScheduleHistoryByJobID(ByVal jobID As Integer) As Boolean

    ''' <summary>
    ''' ID is fixed at 0; HistoryID, a string, is the real key, and JobID must not be NULL. Every
    ''' other column has an explicit fallback. A NULL Status reads as "Success" and a NULL
    ''' CurrentInstance as "N", so any code that filters on those values treats such rows the same
    ''' as rows that store them. The row must also carry FolderID and JobDescription columns.
    ''' </summary>
    Protected Overridable Function GetScheduleHistoryFromReader(ByVal reader As IDataReader) As ScheduleHistoryDetails
        Dim scheduleHistory As New ScheduleHistoryDetails
        With scheduleHistory
            .ID = 0
            .HistoryID = reader("HistoryID").ToString()
            .JobID = CInt(reader("JobID"))

            If (IsDBNull(reader("FileName"))) Then
                .FileName = ""
            Else
                .FileName = reader("FileName").ToString()
            End If


            If (IsDBNull(reader("FileType"))) Then
                .FileType = ""
            Else
                .FileType = reader("FileType").ToString()
            End If


            If (IsDBNull(reader("Status"))) Then
                .Status = "Success"
            Else
                .Status = reader("Status").ToString()
            End If


            If (IsDBNull(reader("StartTime"))) Then
                ' A NULL time is stored as Nothing; what that becomes depends on the property's
                ' declared type. The same holds for EndTime and ScheduledStartTime below.
                .StartTime = Nothing
            Else
                .StartTime = CDate(reader("StartTime"))
            End If


            If (IsDBNull(reader("EndTime"))) Then
                .EndTime = Nothing
            Else
                .EndTime = CDate(reader("EndTime"))
            End If


            If (IsDBNull(reader("ScheduledStartTime"))) Then
                .ScheduledStartTime = Nothing
            Else
                .ScheduledStartTime = CDate(reader("ScheduledStartTime"))
            End If

            If (IsDBNull(reader("ExecutionTime"))) Then
                .ExecutionTime = ""
            Else
                .ExecutionTime = reader("ExecutionTime").ToString()
            End If


            If (IsDBNull(reader("EmailedTo"))) Then
                .EmailedTo = ""
            Else
                .EmailedTo = reader("EmailedTo").ToString()
            End If


            If (IsDBNull(reader("CurrentInstance"))) Then
                .CurrentInstance = "N"
            Else
                .CurrentInstance = reader("CurrentInstance").ToString()
            End If


            If (IsDBNull(reader("JobMessage"))) Then
                .JobMessage = ""
            Else
                .JobMessage = reader("JobMessage").ToString()
            End If

            ' A NULL FolderID becomes 0, so a history row with no folder link reads as folder 0.
            If (IsDBNull(reader("FolderID"))) Then
                .FolderID = 0
            Else
                .FolderID = CInt(reader("FolderID"))
            End If

            If (IsDBNull(reader("JobDescription"))) Then
                .JobDescription = ""
            Else
                .JobDescription = reader("JobDescription").ToString()
            End If

        End With

        Return scheduleHistory
    End Function

    ''' <summary>
    ''' Builds history records in reader order, with defaults already applied to each row.
    ''' </summary>
    Protected Overridable Function GetScheduleHistoryCollectionFromReader(ByVal reader As IDataReader) As List(Of ScheduleHistoryDetails)
        Dim scheduleHistoryCollection As New List(Of ScheduleHistoryDetails)
        While reader.Read()
            scheduleHistoryCollection.Add(GetScheduleHistoryFromReader(reader))
        End While

        Return scheduleHistoryCollection
    End Function

#End Region
#Region "ScheduleJob"

    ''' <summary>
    ''' GetScheduleJobs has two overloads, with no argument and with an Integer userID. ForScheduler
    ''' filters by a start DateTime, and the other lookups filter by document, alert status or job
    ''' ID.
    ''' </summary>
    Public MustOverride Function GetScheduleJobs() As List(Of ScheduleJobDetails)
    Public MustOverride Function GetScheduleJobs(ByVal userID As Integer) As List(Of ScheduleJobDetails)
    Public MustOverride Function GetScheduleJobsForScheduler(ByVal startTime As DateTime) As List(Of ScheduleJobDetails)
    Public MustOverride Function GetScheduleJobsByDocID(ByVal documentID As Integer) As List(Of ScheduleJobDetails)
    Public MustOverride Function GetNonAlertScheduleJobs() As List(Of ScheduleJobDetails)
    Public MustOverride Function GetScheduleJobByID(ByVal jobID As Integer) As ScheduleJobDetails

    Public MustOverride Function InsertScheduleJob(ByVal record As ScheduleJobDetails) As Integer
    Public MustOverride Function UpdateScheduleJob(ByVal record As ScheduleJobDetails) As Boolean
    ''' <summary>
    ''' The date comes first and the job ID second, the reverse of most key-first methods here.
    ''' UpdateLastExecutionDate follows the same order.
    ''' </summary>
    Public MustOverride Function UpdateNextRunDate(ByVal nextRunDate As DateTime, ByVal jobID As Integer) As Boolean
    Public MustOverride Function UpdateLastExecutionDate(ByVal actualRunDate As DateTime, ByVal jobID As Integer) As Boolean
    Public MustOverride Function DeleteScheduleJobByID(ByVal jobID As Integer) As Boolean

    ''' <summary>
    ''' Required columns, with no null check: JobID, ReportID, RoleID, the Boolean flags
    ''' (DisableLiveData, IsEmailReport, IsAlertReport, SaveEmptyAlert, IsUnmanagedReport,
    ''' UseEachUserInRole, UseRoleForEmail, Active), CreatedBy, CreatedDate and ModifiedDate. Of the
    ''' optional columns, only start time and OutputTypeID have explicit fallbacks. The others leave
    ''' the property at its initial value when NULL.
    ''' </summary>
    Protected Overridable Function GetScheduleJobFromReader(ByVal reader As IDataReader) As ScheduleJobDetails
        Dim scheduleJob As New ScheduleJobDetails
        With scheduleJob
            .ID = CInt(reader("JobID"))
            .JobDescription = reader("JobDescription").ToString()
            .ReportID = CInt(reader("ReportID"))
            .RoleID = CInt(reader("RoleID"))

            If Not (IsDBNull(reader("FrequencyID"))) Then
                .FrequencyID = CInt(reader("FrequencyID"))
            End If

            If Not (IsDBNull(reader("StartDate"))) Then
                .StartDate = CDate(reader("StartDate"))
            End If

            If Not (IsDBNull(reader("EndDate"))) Then
                .EndDate = CDate(reader("EndDate"))
            End If

            ' Uses the same 12, 0, "AM" fallback as the schedule group mapper, so a job with no
            ' stored start time also reads as 12:00 AM.
            If Not (IsDBNull(reader("StartTimeHour"))) Then
                .StartTimeHour = CInt(reader("StartTimeHour"))
            Else
                .StartTimeHour = 12
            End If

            If Not (IsDBNull(reader("StartTimeMinute"))) Then
                .StartTimeMinute = CInt(reader("StartTimeMinute"))
            Else
                .StartTimeMinute = 0
            End If

            If Not (IsDBNull(reader("StartTimeAmPm"))) Then
                .StartTimeAmPm = reader("StartTimeAmPm").ToString()
            Else
                .StartTimeAmPm = "AM"
            End If

            If Not (IsDBNull(reader("LastExecutionDate"))) Then
                .LastExecutionDate = CDate(reader("LastExecutionDate"))
            End If

            ' A NULL output type becomes 0, unlike the other optional integers in this mapper,
            ' which stay unset.
            If Not (IsDBNull(reader("OutputTypeID"))) Then
                .OutputTypeID = CInt(reader("OutputTypeID"))
            Else
                .OutputTypeID = 0
            End If

            .DisableLiveData = CBool(reader("DisableLiveData"))

            .IsEmailReport = CBool(reader("IsEmailReport"))

            If Not (IsDBNull(reader("SendMailTo"))) Then
                .SendMailTo = reader("SendMailTo").ToString()
            End If

            If Not (IsDBNull(reader("MailFrom"))) Then
                .MailFrom = reader("MailFrom").ToString()
            End If

            If Not (IsDBNull(reader("MailSubject"))) Then
                .MailSubject = reader("MailSubject").ToString()
            End If


            If Not (IsDBNull(reader("MailBody"))) Then
                .MailBody = reader("MailBody").ToString()
            End If

            ' The alert flag is required. AlertTableColumn, read next, is optional and set only
            ' when present.
            .IsAlertReport = CBool(reader("IsAlertReport"))

            If Not (IsDBNull(reader("AlertTableColumn"))) Then
                .AlertTableColumn = reader("AlertTableColumn").ToString()
            End If

            .SaveEmptyAlert = CBool(reader("SaveEmptyAlert"))

            .IsUnmanagedReport = CBool(reader("IsUnmanagedReport"))

            If Not (IsDBNull(reader("OutputFileName"))) Then
                .OutputFileName = reader("OutputFileName").ToString()
            End If

            ' The FTP host, user, password, folder, file name, port and transfer type are each
            ' optional and independent, so a job can hold any subset of them.
            If Not (IsDBNull(reader("FTPHostName"))) Then
                .FTPHostName = reader("FTPHostName").ToString()
            End If

            If Not (IsDBNull(reader("FTPUserName"))) Then
                .FTPUserName = reader("FTPUserName").ToString()
            End If

            If Not (IsDBNull(reader("FTPPassword"))) Then
                .FTPPassword = reader("FTPPassword").ToString()
            End If

            If Not (IsDBNull(reader("FTPRemoteFolder"))) Then
                .FTPRemoteFolder = reader("FTPRemoteFolder").ToString()
            End If

            If Not (IsDBNull(reader("FTPFileName"))) Then
                .FTPFileName = reader("FTPFileName").ToString()
            End If


            If Not (IsDBNull(reader("FTPPort"))) Then
                .FTPPort = CInt(reader("FTPPort"))
            End If

            If Not (IsDBNull(reader("FTPTransferType"))) Then
                .FTPTransferType = reader("FTPTransferType").ToString()
            End If

            If Not (IsDBNull(reader("PrinterName"))) Then
                .PrinterName = reader("PrinterName").ToString()
            End If

            ' HistoryDuration is an integer and HistoryType a string. Both are copied as stored
            ' and not interpreted here.
            If Not (IsDBNull(reader("HistoryDuration"))) Then
                .HistoryDuration = CInt(reader("HistoryDuration"))
            End If

            If Not (IsDBNull(reader("HistoryType"))) Then
                .HistoryType = reader("HistoryType").ToString()
            End If

            If Not (IsDBNull(reader("DaysToRun"))) Then
                .DaysToRun = reader("DaysToRun").ToString()
            End If

            .UseEachUserInRole = CBool(reader("UseEachUserInRole"))

            .UseRoleForEmail = CBool(reader("UseRoleForEmail"))

            ' HourlyStartTime and HourlyEndTime are integers, not dates, and are set only when
            ' present.
            If Not (IsDBNull(reader("HourlyStartTime"))) Then
                .HourlyStartTime = CInt(reader("HourlyStartTime"))
            End If

            If Not (IsDBNull(reader("HourlyEndTime"))) Then
                .HourlyEndTime = CInt(reader("HourlyEndTime"))
            End If

            If Not (IsDBNull(reader("NextRunDate"))) Then
                .NextRunDate = CDate(reader("NextRunDate"))
            End If

            .Active = CBool(reader("Active"))
            ' CreatedBy is an integer user ID while ModifiedBy is text. The CreatedDate column
            ' fills AddedDate.
            .CreatedBy = CInt(reader("CreatedBy"))
            .AddedDate = CDate(reader("CreatedDate"))
            .ModifiedBy = reader("ModifiedBy").ToString()
            .ModifiedDate = CDate(reader("ModifiedDate"))
        End With

        Return scheduleJob
    End Function

    ''' <summary>
    ''' Builds the job list in reader order.
    ''' </summary>
    Protected Overridable Function GetScheduleJobCollectionFromReader(ByVal reader As IDataReader) As List(Of ScheduleJobDetails)
        Dim scheduleJobCollection As New List(Of ScheduleJobDetails)
        While reader.Read()
            scheduleJobCollection.Add(GetScheduleJobFromReader(reader))
        End While

        Return scheduleJobCollection
    End Function

#End Region
#Region "ScheduleLayout"

    ''' <summary>
    ''' Layouts belong to users. One per user can be marked default through
    ''' UpdateDefaultScheduleLayout, and the grid layout string can be read or replaced alone by
    ''' layout ID.
    ''' </summary>
    Public MustOverride Function GetScheduleLayoutByUserID(ByVal userID As Integer) As List(Of ScheduleLayoutDetails)
    Public MustOverride Function GetDefaultScheduleLayout(ByVal userID As Integer) As ScheduleLayoutDetails
    Public MustOverride Function GetScheduleGridLayout(ByVal ID As Integer) As String

    Public MustOverride Function InsertScheduleLayout(ByVal scheduleLayout As ScheduleLayoutDetails) As Integer
    Public MustOverride Function UpdateScheduleLayout(ByVal scheduleLayout As ScheduleLayoutDetails) As Boolean
    Public MustOverride Function UpdateDefaultScheduleLayout(ByVal ID As Integer, ByVal userID As Integer) As Boolean
    Public MustOverride Function UpdateGridLayout(ByVal ID As Integer, ByVal newGridLayout As String) As Boolean
    Public MustOverride Function DeleteScheduleLayoutByID(ByVal scheduleLayoutID As Integer) As Boolean

    ''' <summary>
    ''' The grid layout is stored and returned as one opaque string. DefaultLayout, AddedDate and
    ''' ModifiedDate are required, and only Description gets an explicit NULL fallback.
    ''' </summary>
    Protected Overridable Function GetScheduleLayoutFromReader(ByVal reader As IDataReader) As ScheduleLayoutDetails
        Dim scheduleLayout As New ScheduleLayoutDetails
        With scheduleLayout
            .ID = CInt(reader("ScheduleLayoutID"))
            .UserID = CInt(reader("UserID"))
            .LayoutName = reader("LayoutName").ToString()
            .GridLayout = reader("GridLayout").ToString()

            If (IsDBNull(reader("Description"))) Then
                .Description = ""
            Else
                .Description = reader("Description").ToString()
            End If

            .DefaultLayout = CBool(reader("DefaultLayout"))

            .AddedBy = reader("AddedBy").ToString()
            .AddedDate = CDate(reader("AddedDate"))
            .ModifiedBy = reader("ModifiedBy").ToString()
            .ModifiedDate = CDate(reader("ModifiedDate"))
        End With

        Return scheduleLayout
    End Function

    ''' <summary>
    ''' Collects a user's layouts in reader order; the default one is marked by its DefaultLayout
    ''' flag and is not moved to the front.
    ''' </summary>
    Protected Overridable Function GetScheduleLayoutCollectionFromReader(ByVal reader As IDataReader) As List(Of ScheduleLayoutDetails)
        Dim scheduleLayoutCollection As New List(Of ScheduleLayoutDetails)
        While reader.Read()
            scheduleLayoutCollection.Add(GetScheduleLayoutFromReader(reader))
        End While

        Return scheduleLayoutCollection
    End Function

#End Region
#Region "ScheduleLog"

    ''' <summary>
    ''' Log entries can be read all at once, by job, or by string history ID. Deletes run by job, by
    ''' history ID, or by a DateTime cutoff.
    ''' </summary>
    Public MustOverride Function GetScheduleLog() As List(Of ScheduleLogDetails)
    Public MustOverride Function GetScheduleLogByJobID(ByVal jobID As Integer) As List(Of ScheduleLogDetails)
    Public MustOverride Function GetScheduleLogByHistoryID(ByVal historyID As String) As List(Of ScheduleLogDetails)
    ''' <summary>
    ''' Returns log records, not history records, for a history ID, so an on-demand queue entry is
    ''' looked up through the log.
    ''' </summary>
    Public MustOverride Function GetQueuedOnDemandJobByHistoryID(ByVal historyID As String) As List(Of ScheduleLogDetails)

    Public MustOverride Function InsertScheduleLog(ByVal scheduleLog As ScheduleLogDetails) As Integer
    Public MustOverride Function DeleteScheduleLogByJobID(ByVal jobID As Integer) As Boolean
    Public MustOverride Function DeleteScheduleLogByHistoryID(ByVal historyID As String) As Boolean
    Public MustOverride Function DeleteScheduleLogByDate(ByVal logDate As DateTime) As Boolean

    ''' <summary>
    ''' ID, JobID and ModifiedDate are required. HistoryID, Status and Notes are text, and a NULL
    ''' becomes an empty string.
    ''' </summary>
    Protected Overridable Function GetScheduleLogFromReader(ByVal reader As IDataReader) As ScheduleLogDetails
        Dim scheduleLog As New ScheduleLogDetails
        With scheduleLog
            .ID = CInt(reader("ID"))
            .JobID = CInt(reader("JobID"))
            .HistoryID = reader("HistoryID").ToString()
            .Status = reader("Status").ToString()
            .Notes = reader("Notes").ToString()
            .ModifiedDate = CDate(reader("ModifiedDate"))
        End With

        Return scheduleLog
    End Function

    ''' <summary>
    ''' Builds log entries in reader order, so chronological order depends on the query.
    ''' </summary>
    Protected Overridable Function GetScheduleLogCollectionFromReader(ByVal reader As IDataReader) As List(Of ScheduleLogDetails)
        Dim scheduleLogCollection As New List(Of ScheduleLogDetails)
        While reader.Read()
            scheduleLogCollection.Add(GetScheduleLogFromReader(reader))
        End While

        Return scheduleLogCollection
    End Function

#End Region
#Region "ScheduleOption"

    ''' <summary>
    ''' Options follow the same key-or-description pattern as report and user options: by ID, by
    ''' job, or by the pair of job ID and description.
    ''' </summary>
    Public MustOverride Function GetScheduleOptionByID(ByVal scheduleOptionID As Integer) As ScheduleOptionDetails
    Public MustOverride Function GetScheduleOptionsByJobID(ByVal jobID As Integer) As List(Of ScheduleOptionDetails)
    Public MustOverride Function GetScheduleOptionValueByJobIDAndDescription(ByVal jobID As Integer, ByVal optionDescription As String) As String

    Public MustOverride Function InsertScheduleOption(ByVal scheduleOption As ScheduleOptionDetails) As Integer
    Public MustOverride Function UpdateScheduleOption(ByVal scheduleOption As ScheduleOptionDetails) As Boolean
    Public MustOverride Function DeleteScheduleOptionByID(ByVal scheduleOptionID As Integer) As Boolean
    Public MustOverride Function DeleteScheduleOptionByJobIDAndDescription(ByVal jobID As Integer, ByVal optionDescription As String) As Boolean
    Public MustOverride Function DeleteScheduleOptionByJobID(ByVal jobID As Integer) As Boolean

    ''' <summary>
    ''' Description and value are read with plain ToString instead of the IIf form used for document
    ''' options. The result for NULL is the same empty string.
    ''' </summary>
    Protected Overridable Function GetScheduleOptionFromReader(ByVal reader As IDataReader) As ScheduleOptionDetails
        Dim scheduleOption As New ScheduleOptionDetails
        With scheduleOption
            .ID = CInt(reader("ScheduleOptionID"))
            .JobID = CInt(reader("JobID"))
            .OptionDescription = reader("OptionDescription").ToString()
            .OptionValue = reader("OptionValue").ToString()
        End With

        Return scheduleOption
    End Function

    ''' <summary>
    ''' Collects a job's options in reader order.
    ''' </summary>
    Protected Overridable Function GetScheduleOptionCollectionFromReader(ByVal reader As IDataReader) As List(Of ScheduleOptionDetails)
        Dim scheduleOptionCollection As New List(Of ScheduleOptionDetails)
        While reader.Read()
            scheduleOptionCollection.Add(GetScheduleOptionFromReader(reader))
        End While

        Return scheduleOptionCollection
    End Function

#End Region
#Region "ScheduleParameter"

    ''' <summary>
    ''' The only writes declared for parameters are insert and delete by job, so changing a job's
    ''' parameters means deleting them all by job and inserting them again.
    ''' </summary>
    Public MustOverride Function GetScheduleParameterByJobID(ByVal jobID As Integer) As List(Of ScheduleParameterDetails)

    Public MustOverride Function InsertScheduleParameter(ByVal scheduleParameter As ScheduleParameterDetails) As Integer
    Public MustOverride Function DeleteScheduleParameterByJobID(ByVal jobID As Integer) As Boolean

    ''' <summary>
    ''' All six columns are required where converted. ParameterValue is text, and IncludeValue and
    ''' DateToken are Boolean flags.
    ''' </summary>
    Protected Overridable Function GetScheduleParameterFromReader(ByVal reader As IDataReader) As ScheduleParameterDetails
        Dim scheduleParameter As New ScheduleParameterDetails
        With scheduleParameter
            .ID = CInt(reader("ParameterID"))
            .JobID = CInt(reader("JobID"))
            .ParameterName = reader("ParameterName").ToString()
            .ParameterValue = reader("ParameterValue").ToString()
            .IncludeValue = CBool(reader("IncludeValue"))
            .DateToken = CBool(reader("DateToken"))
        End With

        Return scheduleParameter
    End Function

    ''' <summary>
    ''' Builds the parameter list for a job in reader order.
    ''' </summary>
    Protected Overridable Function GetScheduleParameterCollectionFromReader(ByVal reader As IDataReader) As List(Of ScheduleParameterDetails)
        Dim scheduleParameterCollection As New List(Of ScheduleParameterDetails)
        While reader.Read()
            scheduleParameterCollection.Add(GetScheduleParameterFromReader(reader))
        End While

        Return scheduleParameterCollection
    End Function

#End Region
#Region "SharedDocument"

    ''' <summary>
    ''' Shared documents are listed by folder and deleted by document or by folder, matching the two
    ''' keys in each record.
    ''' </summary>
    Public MustOverride Function GetSharedDocumentByFolderID(ByVal folderID As Integer) As List(Of SharedDocumentDetails)

    Public MustOverride Function InsertSharedDocument(ByVal sharedDocument As SharedDocumentDetails) As Integer
    Public MustOverride Function DeleteSharedDocumentByDocumentID(ByVal documentID As Integer) As Boolean
    Public MustOverride Function DeleteSharedDocumentByFolderID(ByVal folderID As Integer) As Boolean

    ''' <summary>
    ''' There is no key column. A record is the link of DocumentID and FolderID plus who changed it
    ''' and when, and ModifiedDate must not be NULL.
    ''' </summary>
    Protected Overridable Function GetSharedDocumentFromReader(ByVal reader As IDataReader) As SharedDocumentDetails
        Dim sharedDocument As New SharedDocumentDetails
        With sharedDocument
            .DocumentID = CInt(reader("DocumentID"))
            .FolderID = CInt(reader("FolderID"))
            .ModifiedBy = reader("ModifiedBy").ToString()
            .ModifiedDate = CDate(reader("ModifiedDate"))
        End With

        Return sharedDocument
    End Function

    ''' <summary>
    ''' Collects shared-document links in reader order.
    ''' </summary>
    Protected Overridable Function GetSharedDocumentCollectionFromReader(ByVal reader As IDataReader) As List(Of SharedDocumentDetails)
        Dim sharedDocumentCollection As New List(Of SharedDocumentDetails)
        While reader.Read()
            sharedDocumentCollection.Add(GetSharedDocumentFromReader(reader))
        End While

        Return sharedDocumentCollection
    End Function

#End Region
#Region "TrustedSystem"

    ''' <summary>
    ''' Trusted systems are keyed by the SystemName string: update and delete by name and test
    ''' existence by name, with no integer ID.
    ''' </summary>
    Public MustOverride Function GetTrustedSystems() As List(Of TrustedSystemDetails)

    Public MustOverride Function UpdateTrustedSystem(ByVal trustedSystem As TrustedSystemDetails) As Boolean
    Public MustOverride Function InsertTrustedSystem(ByVal trustedSystem As TrustedSystemDetails) As Integer
    Public MustOverride Function DeleteTrustedSystemBySystemName(ByVal systemName As String) As Boolean
    Public MustOverride Function DoesTrustedSystemExist(ByVal systemName As String) As Boolean

    ''' <summary>
    ''' Reads only two text columns, and NULL becomes an empty string. No ID is set on the record.
    ''' </summary>
    Protected Overridable Function GetTrustedSystemFromReader(ByVal reader As IDataReader) As TrustedSystemDetails
        Dim trustedSystem As New TrustedSystemDetails
        With trustedSystem
            .SystemName = reader("SystemName").ToString()
            .ReturnURL = reader("ReturnURL").ToString()
        End With

        Return trustedSystem
    End Function

    ''' <summary>
    ''' Builds the trusted-system list in reader order.
    ''' </summary>
    Protected Overridable Function GetTrustedSystemCollectionFromReader(ByVal reader As IDataReader) As List(Of TrustedSystemDetails)
        Dim trustedSystemCollection As New List(Of TrustedSystemDetails)
        While reader.Read()
            trustedSystemCollection.Add(GetTrustedSystemFromReader(reader))
        End While

        Return trustedSystemCollection
    End Function

#End Region
#Region "TrustedUser"

    ''' <summary>
    ''' A trusted user links a system name and that system's own user ID string to a local user. The
    ''' single lookup takes both strings.
    ''' </summary>
    Public MustOverride Function GetTrustedUsersBySystemName(ByVal systemName As String) As List(Of TrustedUserDetails)
    Public MustOverride Function GetTrustedUserBySystemNameTrustedSystemUserID(ByVal systemName As String, ByVal trustedSystemUserID As String) As TrustedUserDetails

    Public MustOverride Function UpdateTrustedUser(ByVal trustedUser As TrustedUserDetails) As Boolean
    Public MustOverride Function InsertTrustedUser(ByVal trustedUser As TrustedUserDetails) As Integer
    Public MustOverride Function DeleteTrustedUserByID(ByVal ID As Integer) As Boolean
    Public MustOverride Function DeleteTrustedUserByUserID(ByVal userID As Integer) As Boolean
    Public MustOverride Function DeleteTrustedUserBySystemName(ByVal systemName As String) As Boolean
    ''' <summary>
    ''' Two overloads: this one checks the system and external ID pair, and the next also requires a
    ''' match on the local integer user ID.
    ''' </summary>
    Public MustOverride Function DoesTrustedUserExist(ByVal systemName As String, ByVal trustedSystemUserID As String) As Boolean
    Public MustOverride Function DoesTrustedUserExist(ByVal systemName As String, ByVal trustedSystemUserID As String, ByVal userID As Integer) As Boolean
    ''' <summary>
    ''' ID and UserID are required integers. SystemName and TrustedSystemUserID are text, so an
    ''' external ID such as "00123" keeps its leading zeros.
    ''' </summary>
    Protected Overridable Function GetTrustedUserFromReader(ByVal reader As IDataReader) As TrustedUserDetails
        Dim trustedUser As New TrustedUserDetails
        With trustedUser
            .ID = CInt(reader("ID"))
            .SystemName = reader("SystemName").ToString()
            .TrustedSystemUserID = reader("TrustedSystemUserID").ToString()
            .UserID = CInt(reader("UserID"))
        End With

        Return trustedUser
    End Function

    ''' <summary>
    ''' Collects the trusted-user links in reader order.
    ''' </summary>
    Protected Overridable Function GetTrustedUserCollectionFromReader(ByVal reader As IDataReader) As List(Of TrustedUserDetails)
        Dim trustedUserCollection As New List(Of TrustedUserDetails)
        While reader.Read()
            trustedUserCollection.Add(GetTrustedUserFromReader(reader))
        End While

        Return trustedUserCollection
    End Function

#End Region
#Region "UserDocumentSecurity"

    ''' <summary>
    ''' Per-user document access can be read as a typed list or as a DataSet. The yes/no check takes
    ''' user ID first and report ID second.
    ''' </summary>
    Public MustOverride Function GetUserDocumentSecurityByUserID(ByVal userID As Integer) As List(Of UserDocumentSecurityDetails)
    Public MustOverride Function GetUserDocumentSecurityDS(ByVal userID As Integer) As DataSet
    Public MustOverride Function IsUserAuthorizedToDocument(ByVal UserID As Integer, ByVal reportID As Integer) As Boolean

    Public MustOverride Function InsertUserDocumentSecurity(ByVal userDocumentSecurity As UserDocumentSecurityDetails) As Integer
    Public MustOverride Function DeleteUserDocumentSecurityByUserIDAndReportID(ByVal userID As Integer, ByVal reportID As Integer) As Boolean
    Public MustOverride Function DeleteUserDocumentSecurityByUserID(ByVal userID As Integer) As Boolean
    Public MustOverride Function DeleteUserDocumentSecurityByReportID(ByVal reportID As Integer) As Boolean

    ''' <summary>
    ''' All five columns are read, and ID, UserID, ReportID and ModifiedDate must not be NULL.
    ''' </summary>
    Protected Overridable Function GetUserDocumentSecurityFromReader(ByVal reader As IDataReader) As UserDocumentSecurityDetails
        Dim userDocumentSecurity As New UserDocumentSecurityDetails
        With userDocumentSecurity
            .ID = CInt(reader("UserDocumentSecurityID"))
            .UserID = CInt(reader("UserID"))
            .ReportID = CInt(reader("ReportID"))
            .ModifiedBy = reader("ModifiedBy").ToString()
            .ModifiedDate = CDate(reader("ModifiedDate"))
        End With

        Return userDocumentSecurity
    End Function

    ''' <summary>
    ''' Builds the user's document grants in reader order.
    ''' </summary>
    Protected Overridable Function GetUserDocumentSecurityCollectionFromReader(ByVal reader As IDataReader) As List(Of UserDocumentSecurityDetails)
        Dim userDocumentSecurityCollection As New List(Of UserDocumentSecurityDetails)
        While reader.Read()
            userDocumentSecurityCollection.Add(GetUserDocumentSecurityFromReader(reader))
        End While

        Return userDocumentSecurityCollection
    End Function

#End Region
#Region "UserFolderSecurity"

    ''' <summary>
    ''' Mirrors the document-security methods for folders: list or DataSet, a yes/no check, and
    ''' deletes by pair, by user or by folder.
    ''' </summary>
    Public MustOverride Function GetUserFolderSecurityByUserID(ByVal userID As Integer) As List(Of UserFolderSecurityDetails)
    Public MustOverride Function GetUserFolderSecurityDS(ByVal userID As Integer) As DataSet
    Public MustOverride Function IsUserAuthorizedToFolder(ByVal UserID As Integer, ByVal folderID As Integer) As Boolean

    Public MustOverride Function InsertUserFolderSecurity(ByVal userFolderSecurity As UserFolderSecurityDetails) As Integer
    Public MustOverride Function DeleteUserFolderSecurityByUserIDAndFolderID(ByVal userID As Integer, ByVal folderID As Integer) As Boolean
    Public MustOverride Function DeleteUserFolderSecurityByUserID(ByVal userID As Integer) As Boolean
    Public MustOverride Function DeleteUserFolderSecurityByFolderID(ByVal folderID As Integer) As Boolean

    ''' <summary>
    ''' Same shape as the document-security mapper, with FolderID in place of ReportID.
    ''' </summary>
    Protected Overridable Function GetUserFolderSecurityFromReader(ByVal reader As IDataReader) As UserFolderSecurityDetails
        Dim userFolderSecurity As New UserFolderSecurityDetails
        With userFolderSecurity
            .ID = CInt(reader("UserFolderSecurityID"))
            .UserID = CInt(reader("UserID"))
            .FolderID = CInt(reader("FolderID"))
            .ModifiedBy = reader("ModifiedBy").ToString()
            .ModifiedDate = CDate(reader("ModifiedDate"))
        End With

        Return userFolderSecurity
    End Function

    ''' <summary>
    ''' Builds the user's folder grants in reader order.
    ''' </summary>
    Protected Overridable Function GetUserFolderSecurityCollectionFromReader(ByVal reader As IDataReader) As List(Of UserFolderSecurityDetails)
        Dim userFolderSecurityCollection As New List(Of UserFolderSecurityDetails)
        While reader.Read()
            userFolderSecurityCollection.Add(GetUserFolderSecurityFromReader(reader))
        End While

        Return userFolderSecurityCollection
    End Function

#End Region
#Region "UserOption"

    ''' <summary>
    ''' User options follow the same pattern as report and schedule options: by ID, by user, or by
    ''' the pair of user ID and description.
    ''' </summary>
    Public MustOverride Function GetUserOptionByID(ByVal userOptionID As Integer) As UserOptionDetails
    Public MustOverride Function GetUserOptionsByUserID(ByVal userID As Integer) As List(Of UserOptionDetails)
    Public MustOverride Function GetUserOptionValueByUserIDAndDescription(ByVal userID As Integer, ByVal optionDescription As String) As String

    Public MustOverride Function InsertUserOption(ByVal userOption As UserOptionDetails) As Integer
    Public MustOverride Function UpdateUserOption(ByVal userOption As UserOptionDetails) As Boolean
    Public MustOverride Function DeleteUserOptionByID(ByVal userOptionID As Integer) As Boolean
    Public MustOverride Function DeleteUserOptionByUserID(ByVal userID As Integer) As Boolean
    Public MustOverride Function DeleteUserOptionByUserIDAndDescription(ByVal userID As Integer, ByVal optionDescription As String) As Boolean

    ''' <summary>
    ''' ID and UserID are required. The option text is read with ToString, so NULL becomes an empty
    ''' string.
    ''' </summary>
    Protected Overridable Function GetUserOptionFromReader(ByVal reader As IDataReader) As UserOptionDetails
        Dim userOption As New UserOptionDetails
        With userOption
            .ID = CInt(reader("UserOptionID"))
            .UserID = CInt(reader("UserID"))
            .OptionDescription = reader("OptionDescription").ToString()
            .OptionValue = reader("OptionValue").ToString()
        End With

        Return userOption
    End Function

    ''' <summary>
    ''' Collects a user's options in reader order.
    ''' </summary>
    Protected Overridable Function GetUserOptionCollectionFromReader(ByVal reader As IDataReader) As List(Of UserOptionDetails)
        Dim userOptionCollection As New List(Of UserOptionDetails)
        While reader.Read()
            userOptionCollection.Add(GetUserOptionFromReader(reader))
        End While

        Return userOptionCollection
    End Function

#End Region
#Region "UserRole"

    ''' <summary>
    ''' Role membership can be read by role or by user, by assigned role or user, and filtered by an
    ''' administering user through the adminUserID variants.
    ''' </summary>
    Public MustOverride Function GetUserRolesByRoleID(ByVal roleID As Integer) As List(Of UserRoleDetails)
    Public MustOverride Function GetUserRolesByUserID(ByVal userID As Integer) As List(Of UserRoleDetails)

    Public MustOverride Function GetAssignedRolesByRoleID(ByVal roleID As Integer) As List(Of UserRoleDetails)
    Public MustOverride Function GetAssignedUsersByRoleID(ByVal roleID As Integer) As List(Of UserRoleDetails)

    Public MustOverride Function GetAdminAssignedUsersByRoleID(ByVal roleID As Integer, ByVal adminUserID As Integer) As List(Of UserRoleDetails)

    Public MustOverride Function GetAdminAssignedRolesByUserID(ByVal adminUserID As Integer) As List(Of UserRoleDetails)

    Public MustOverride Function InsertUserRole(ByVal userRole As UserRoleDetails) As Integer
    Public MustOverride Function DeleteUserRoleByID(ByVal userRoleID As Integer) As Boolean
    Public MustOverride Function DeleteUserRoleByRoleID(ByVal roleID As Integer) As Boolean

    ''' <summary>
    ''' Several deletes clear memberships by different columns (role, assigned role, assigned user,
    ''' admin pair), so a caller chooses the one that matches the link to remove.
    ''' </summary>
    Public MustOverride Function DeleteAssignedUserRoleByRoleID(ByVal roleID As Integer) As Boolean
    Public MustOverride Function DeleteAssignedUsersByRoleID(ByVal roleID As Integer) As Boolean

    Public MustOverride Function DeleteAdminAssignedUsersByRoleID(ByVal roleID As Integer, ByVal adminUserID As Integer) As Boolean

    Public MustOverride Function DeleteUserRoleByUserID(ByVal userID As Integer) As Boolean
    Public MustOverride Function DeleteUserRoleByAssignedUserID(ByVal assignedUserID As Integer) As Boolean
    ''' <summary>
    ''' UserRoleID, RoleID, UserID and ModifiedDate are required. A NULL AssignedRoleID or
    ''' AssignedUserID becomes 0, so 0 marks an empty assignment.
    ''' </summary>
    Protected Overridable Function GetUserRoleFromReader(ByVal reader As IDataReader) As UserRoleDetails
        Dim userRole As New UserRoleDetails
        With userRole
            .ID = CInt(reader("UserRoleID"))
            .RoleID = CInt(reader("RoleID"))
            .UserID = CInt(reader("UserID"))

            If (IsDBNull(reader("AssignedRoleID"))) Then
                .AssignedRoleID = 0
            Else
                .AssignedRoleID = CInt(reader("AssignedRoleID"))
            End If

            If (IsDBNull(reader("AssignedUserID"))) Then
                .AssignedUserID = 0
            Else
                .AssignedUserID = CInt(reader("AssignedUserID"))
            End If


            .ModifiedBy = reader("ModifiedBy").ToString()
            .ModifiedDate = CDate(reader("ModifiedDate"))
        End With

        Return userRole
    End Function

    ''' <summary>
    ''' Builds role memberships in reader order, with any missing assignments already set to 0.
    ''' </summary>
    Protected Overridable Function GetUserRoleCollectionFromReader(ByVal reader As IDataReader) As List(Of UserRoleDetails)
        Dim userRoleCollection As New List(Of UserRoleDetails)
        While reader.Read()
            userRoleCollection.Add(GetUserRoleFromReader(reader))
        End While

        Return userRoleCollection
    End Function

#End Region
#Region "User"

    ''' <summary>
    ''' Users can be found by login name, by ID, or by login and password together. Existence and
    ''' Windows-integrated checks take the login string.
    ''' </summary>
    Public MustOverride Function GetAllUsers() As List(Of UserDetails)
    Public MustOverride Function GetAssignedAdminUsers(ByVal userID As Integer) As List(Of UserDetails)
    Public MustOverride Function GetUserByUserName(ByVal userName As String) As UserDetails
    Public MustOverride Function GetUserByID(ByVal userID As Integer) As UserDetails
    Public MustOverride Function GetUserByUserNameAndPassword(ByVal userName As String, ByVal password As String) As UserDetails
    Public MustOverride Function GetUsersInRole(ByVal roleID As Integer) As List(Of UserDetails)
    Public MustOverride Function UserLoginExistsInDB(ByVal userLogin As String) As Boolean
    Public MustOverride Function IsWindowsIntegratedSecurityOn(ByVal userLogin As String) As Boolean

    ''' <summary>
    ''' UpdateUser returns an Integer like InsertUser. The separate last-logon, logon-count and
    ''' password updates change one field each.
    ''' </summary>
    Public MustOverride Function UpdateUser(ByVal user As UserDetails) As Integer
    Public MustOverride Function InsertUser(ByVal user As UserDetails) As Integer
    Public MustOverride Function DeleteUserByID(ByVal userID As Integer) As Boolean
    Public MustOverride Function UpdateUserLastLogon(ByVal userID As Integer) As Integer
    ''' <summary>
    ''' Two overloads: one takes only the user ID and the other also takes an explicit DateTime. The
    ''' one-argument form leaves the timestamp to the implementation.
    ''' </summary>
    Public MustOverride Function UpdateUserLastLogon(ByVal userID As Integer, ByVal lastLogin As DateTime) As Integer
    Public MustOverride Function UpdateUserLogonCount(ByVal userID As Integer, ByVal count As Integer) As Integer
    ''' <summary>
    ''' The password comes first and the user ID second, the reverse of UpdateUserLogonCount.
    ''' </summary>
    Public MustOverride Function UpdatePassword(ByVal password As String, ByVal userID As Integer) As Integer
    ''' <summary>
    ''' The User column fills UserLogin. WindowsUserID is read as a Boolean flag with CBool. UserID,
    ''' WindowsUserID, Active and LogonCount are required, and the name, email, password and UserID2
    ''' to UserID5 columns fall back to empty strings.
    ''' </summary>
    Protected Overridable Function GetUserFromReader(ByVal reader As IDataReader) As UserDetails

        Dim user As New UserDetails
        With user
            .ID = CInt(reader("UserID"))
            .UserLogin = reader("User").ToString()
            If Not (IsDBNull(reader("FirstName"))) Then
                .FirstName = reader("FirstName").ToString()
            Else
                .FirstName = ""
            End If

            If Not (IsDBNull(reader("LastName"))) Then
                .LastName = reader("LastName").ToString()
            Else
                .LastName = ""
            End If

            If Not (IsDBNull(reader("Email"))) Then
                .Email = reader("Email").ToString()
            Else
                .Email = ""
            End If

            If Not (IsDBNull(reader("Password"))) Then
                .Password = reader("Password").ToString
            Else
                .Password = ""
            End If

            .WindowsUserID = CBool(reader("WindowsUserID"))
            .Active = CBool(reader("Active"))

            If Not (IsDBNull(reader("LastLogon"))) Then
                .LastLogon = CDate(reader("LastLogon"))
            Else
                ' A missing last logon is stored as Nothing; what that becomes depends on the
                ' property's declared type.
                .LastLogon = Nothing
            End If

            .LogonCount = CInt(reader("LogonCount"))

            If Not (IsDBNull(reader("UserID2"))) Then
                .UserID2 = reader("UserID2").ToString()
            Else
                .UserID2 = ""
            End If

            If Not (IsDBNull(reader("UserID3"))) Then
                .UserID3 = reader("UserID3").ToString()
            Else
                .UserID3 = ""
            End If

            If Not (IsDBNull(reader("UserID4"))) Then
                .UserID4 = reader("UserID4").ToString()
            Else
                .UserID4 = ""
            End If

            If Not (IsDBNull(reader("UserID5"))) Then
                .UserID5 = reader("UserID5").ToString()
            Else
                .UserID5 = ""
            End If

        End With

        Return user
    End Function

    ''' <summary>
    ''' Builds the user list in reader order, with each user's optional text fields already set to
    ''' empty strings where NULL.
    ''' </summary>
    Protected Overridable Function GetUserCollectionFromReader(ByVal reader As IDataReader) As List(Of UserDetails)
        Dim userCollection As New List(Of UserDetails)
        While reader.Read()
            userCollection.Add(GetUserFromReader(reader))
        End While

        Return userCollection
    End Function

#End Region
End Class
