' Builds an in-memory table of published reports and documents for display, filled from database
' queries and given ready-made HTML link markup. Each non-default constructor first runs the
' default constructor to create the Documents table and its view. It then calls a BuildSQL
' overload that sets up to three query strings, and then GetFromDB, which runs those queries in
' order and turns each result row into a Documents row. For users who aren't super users, and when
' RSCommon.IsUserSecurityOn is True, the second and third queries add reports granted to the user
' individually, skipping any ReportID already loaded. The Get... and Build... helpers turn each
' row's type, file name and IDs into anchors and image paths.
Imports FenreNix
Imports System.Data
Imports System.Text

Public Class PublishedReportsDataSet

#Region "Member Variables"
    ''' <summary>
    ''' Holds the single Documents table and is handed out as ReportsByFolder, so callers see the
    ''' same rows that GetFromDB appends.
    ''' </summary>
    Private m_DataSet As DataSet
    Private m_DocumentTable As DataTable
    ''' <summary>
    ''' Created once over the Documents table in the default constructor. A DataView tracks rows
    ''' added to its table later, so it also shows rows appended after construction by GetFromDB or
    ''' GetFavoriteDocuments.
    ''' </summary>
    Private m_DocumentDataView As DataView
    ''' <summary>
    ''' Captured from HttpContext.Current at construction. BuildSQL and GetFromDB read the "RSUser"
    ''' session entry through it, so an instance has to be created while a request is current.
    ''' </summary>
    Private m_HttpContext As System.Web.HttpContext

    ' The sql to use based on user roles
    Private _SQL As String
    ' The code below was added to accomodate individual user security
    ' which overrides the user role
    Private _SQL2 As String
    ''' <summary>
    ''' In the folder and search overloads, super users get only _SQL, so _SQL2 and _SQL3 stay
    ''' Nothing on a new instance. GetFromDB reads them only after IsSuperUser = False succeeds
    ''' under AndAlso, so a Nothing string is never trimmed.
    ''' </summary>
    Private _SQL3 As String
#End Region

    ''' <summary>
    ''' Returns the owning DataSet itself, so a change a caller makes to its Documents table is also
    ''' seen through ReportDataView.
    ''' </summary>
    Public ReadOnly Property ReportsByFolder() As DataSet
        Get
            Return m_DataSet
        End Get
    End Property

    ''' <summary>
    ''' Unsorted, unfiltered view of Documents; a caller can set Sort or RowFilter on it without
    ''' reordering the rows in the table.
    ''' </summary>
    Public ReadOnly Property ReportDataView() As DataView
        Get
            Return m_DocumentDataView
        End Get
    End Property

    ''' <summary>
    ''' Defines the Documents schema only and runs no query. The column names added here must match
    ''' the ones GetFromDB writes, because setting a DataRow column by a name the table lacks
    ''' throws.
    ''' </summary>
    Sub New()
        m_HttpContext = System.Web.HttpContext.Current

        m_DataSet = New DataSet("DocumentsByFolder")

        m_DocumentTable = m_DataSet.Tables.Add("Documents")
        m_DocumentTable.Columns.Add("ReportID", System.Type.GetType("System.Int32"))
        m_DocumentTable.Columns.Add("FolderID", System.Type.GetType("System.Int32"))
        m_DocumentTable.Columns.Add("FileName", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("Title", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("TitleHref", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("Description", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("DescriptionTrimmed", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("RunReportHref", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("RunReportImageHref", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("EditHref", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("DeleteHref", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("DocumentImageURL", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("Author", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("AuthorContact", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("DocumentType", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("Viewer", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("RecordLastModified", System.Type.GetType("System.String"))
        ' RecordLastModified is stored as preformatted text, not a date, so sorting the view on it
        ' orders the rows as strings.
        m_DocumentTable.Columns.Add("DisableLiveData", System.Type.GetType("System.Boolean"))
        m_DocumentTable.Columns.Add("FullFolderPath", System.Type.GetType("System.String"))
        m_DocumentTable.Columns.Add("Active", System.Type.GetType("System.Boolean"))

        ' Bound to the table looked up by name, which is the same table m_DocumentTable refers to.
        m_DocumentDataView = New DataView(m_DataSet.Tables("Documents"))
    End Sub

    ''' <summary>
    ''' Loads the reports in one folder that UserID may see. BuildSQL must run before GetFromDB,
    ''' because GetFromDB executes whatever the query fields hold at that moment.
    ''' </summary>
    Sub New(ByVal FolderID As Integer, ByVal UserID As Integer)
        Me.New()
        BuildSQL(FolderID, UserID)
        GetFromDB(UserID)
    End Sub

    ''' <summary>
    ''' Loads one report by ID. The string argument only gives this overload a signature distinct
    ''' from the folder overload, which also takes two Integers.
    ''' </summary>
    Sub New(ByVal DocumentID As Integer, ByVal UserID As Integer, ByVal docType As String)
        Me.New()
        BuildSQL(DocumentID)
        GetFromDB(UserID)
    End Sub

    ''' <summary>
    ''' Searches report titles and descriptions across all folders; the matching rules are in
    ''' BuildSQL(String, Integer).
    ''' </summary>
    Sub New(ByVal SearchText As String, ByVal UserID As Integer)
        Me.New()
        BuildSQL(SearchText, UserID)
        GetFromDB(UserID)
    End Sub

    ''' <summary>
    ''' Replaces the query fields and appends the user's favorite reports to the Documents table.
    ''' Rows already in the table are kept, so call it on an instance made with the parameterless
    ''' constructor to get favorites alone. The inner join on DocumentFavorite returns only
    ''' favorites whose DocumentID matches an existing report.
    ''' </summary>
    Public Sub GetFavoriteDocuments(ByVal userID As Integer)
        'Create the SQL..
        _SQL = "SELECT DISTINCT Reports.ReportID, Reports.FileName, Reports.ReportType, " & _
                    "Reports.Title, Reports.Author, Reports.AuthorContact, " & _
                    "Reports.Description, Reports.Viewer, Reports.Active, " & _
                    "Folders.FolderID, Folders.Folder, " & _
                    "ScheduleJobs.DisableLiveData, " & _
                    "Reports.ModifiedBy, Reports.ModifiedDate " & _
                "FROM DocumentFavorite INNER JOIN ((Reports " & _
                    "INNER JOIN Folders ON Reports.FolderID = Folders.FolderID) " & _
                    "LEFT JOIN ScheduleJobs ON Reports.ReportID = ScheduleJobs.ReportID) " & _
                "ON DocumentFavorite.DocumentID = Reports.ReportID " & _
                "WHERE DocumentFavorite.UserID = " & userID & " " & _
                "ORDER BY Reports.Title ASC"

        ' The code below was added to accomodate individual user security
        ' which overrides the user role
        _SQL2 = ""
        _SQL3 = ""

        ' Because _SQL2 and _SQL3 are empty, GetFromDB runs only the favorites query; userID is
        ' used again there only when no session user exists.
        GetFromDB(userID)


    End Sub

    ''' <summary>
    ''' Chooses the queries for one folder from the user's rights. A super user gets a single
    ''' unfiltered folder query; any other user gets three queries, which GetFromDB merges.
    ''' </summary>
    Private Sub BuildSQL(ByVal FolderID As Integer, ByVal UserID As Integer)
        Dim currentUser As User = Nothing

        'HttpContext.Current.Session will not be initialized when user accesses report viewer from external apps
        If Not m_HttpContext.Session("RSUser") Is Nothing Then
            ' The session entry is cast directly, so whatever is stored under RSUser must be a
            ' FenreNix.User. UserID is used to load the user only when that entry is missing.
            currentUser = CType(m_HttpContext.Session("RSUser"), FenreNix.User)
        Else
            'Pass user ID and manually populate the user object
            currentUser = User.GetUserByID(UserID)
        End If

        ' Super users see every report in the folder, whatever the security tables hold.
        If currentUser.IsSuperUser Then

            ' The LEFT JOIN keeps reports that have no ScheduleJobs row; for those,
            ' DisableLiveData comes back null.
            _SQL = "SELECT DISTINCT Reports.ReportID, Reports.FileName, Reports.ReportType, " & _
                        "Reports.Title, Reports.Author, Reports.AuthorContact, " & _
                        "Reports.Description, Reports.Viewer, Reports.Active, " & _
                        "Folders.FolderID, Folders.Folder, " & _
                        "ScheduleJobs.DisableLiveData, " & _
                        "Reports.ModifiedBy, Reports.ModifiedDate " & _
                    "FROM (Reports " & _
                        "INNER JOIN Folders ON Reports.FolderID = Folders.FolderID) " & _
                        "LEFT JOIN ScheduleJobs ON Reports.ReportID = ScheduleJobs.ReportID " & _
                    "WHERE Folders.FolderID = " & FolderID & " " & _
                    "ORDER BY Reports.Title"

        Else

            ' A report is returned when the user belongs to a role that FolderSecurity links to
            ' the folder. DISTINCT collapses the identical rows produced when several of the
            ' user's roles grant the same folder, since no role column is selected.
            _SQL = "SELECT DISTINCT Reports.ReportID, Reports.FileName, Reports.ReportType, " & _
                        "Reports.Title, Reports.Author, Reports.AuthorContact, " & _
                        "Reports.Description, Reports.Viewer, Reports.Active, " & _
                        "Folders.FolderID, Folders.Folder, " & _
                        "ScheduleJobs.DisableLiveData, " & _
                       "Reports.ModifiedBy, Reports.ModifiedDate " & _
                    "FROM (Reports " & _
                        "LEFT JOIN ScheduleJobs ON Reports.ReportID = ScheduleJobs.ReportID) " & _
                        "INNER JOIN (Folders " & _
                            "INNER JOIN (FolderSecurity INNER JOIN UserRoles ON FolderSecurity.RoleID = UserRoles.RoleID) " & _
                                "ON Folders.FolderID = FolderSecurity.FolderID) " & _
                        "ON Reports.FolderID = Folders.FolderID " & _
                    "WHERE FolderSecurity.FolderID = " & FolderID & " AND UserRoles.UserID  = " & UserID & " " & _
                    "ORDER BY Reports.Title"


            ' The code below was added to accomodate individual user security
            ' which overrides the user role
            _SQL2 = "SELECT Reports.ReportID, Reports.FileName, Reports.ReportType, " & _
                               "Reports.Title, Reports.Author, Reports.AuthorContact, " & _
                               "Reports.Description, Reports.Viewer, Reports.Active, " & _
                               "Folders.FolderID, Folders.Folder, " & _
                               "ScheduleJobs.DisableLiveData, " & _
                               "UserFolderSecurity.UserID, Reports.ModifiedBy, Reports.ModifiedDate " & _
                       "FROM ((Reports " & _
                               "INNER JOIN Folders ON Reports.FolderID = Folders.FolderID) " & _
                               "LEFT JOIN ScheduleJobs ON Reports.ReportID = ScheduleJobs.ReportID) " & _
                               "INNER JOIN UserFolderSecurity ON Folders.FolderID = UserFolderSecurity.FolderID " & _
                       "WHERE UserFolderSecurity.FolderID = " & FolderID & " AND UserFolderSecurity.UserID = " & UserID & " " & _
                       "ORDER BY Reports.Title"

            ' _SQL2 above covers folder grants made to this user alone through UserFolderSecurity.
            ' _SQL3 covers grants on single reports through UserDocumentSecurity, so a user can
            ' see a report even when no role or folder grant covers its folder. GetFromDB runs the
            ' three queries in the order _SQL, _SQL2, _SQL3.
            _SQL3 = "SELECT DISTINCT Reports.ReportID, Reports.FileName, Reports.ReportType, " & _
                                "Reports.Title, Reports.Author, Reports.AuthorContact, " & _
                                "Reports.Description, Reports.Viewer, Reports.Active, " & _
                                "Folders.FolderID, Folders.Folder, " & _
                                "ScheduleJobs.DisableLiveData, " & _
                                "Reports.ModifiedBy, Reports.ModifiedDate " & _
                       "FROM ((Reports " & _
                               "LEFT JOIN ScheduleJobs ON Reports.ReportID = ScheduleJobs.ReportID) " & _
                               "INNER JOIN Folders ON Reports.FolderID = Folders.FolderID) " & _
                               "INNER JOIN UserDocumentSecurity ON Reports.ReportID = UserDocumentSecurity.ReportID " & _
                       "WHERE Reports.FolderID = " & FolderID & " " & _
                       "AND UserDocumentSecurity.UserID = " & UserID & " " & _
                       "ORDER BY Reports.Title"
        End If

    End Sub

    ''' <summary>
    ''' Keyed on ReportID alone. An ID with no Reports row, or one whose FolderID has no Folders row
    ''' (because of the inner join), adds nothing to the table.
    ''' </summary>
    Private Sub BuildSQL(ByVal DocumentID As Integer)
        ' No ORDER BY is needed here, since at most the rows of one report come back.
        _SQL = "SELECT Reports.ReportID, Reports.FileName, Reports.ReportType, " & _
                    "Reports.Title, Reports.Author, Reports.AuthorContact, " & _
                    "Reports.Description, Reports.Viewer, Reports.Active, " & _
                    "Folders.FolderID, Folders.Folder, " & _
                    "ScheduleJobs.DisableLiveData, " & _
                    "Reports.ModifiedBy, Reports.ModifiedDate " & _
                "FROM (Reports " & _
                    "INNER JOIN Folders ON Reports.FolderID = Folders.FolderID) " & _
                    "LEFT JOIN ScheduleJobs ON Reports.ReportID = ScheduleJobs.ReportID " & _
                "WHERE Reports.ReportID = " & DocumentID

        ' The code below was added to accomodate individual user security
        ' which overrides the user role
        _SQL2 = ""
        ' Set to empty rather than left as Nothing, so the Trim.Length checks in GetFromDB see
        ' zero and skip both per-user passes.
        _SQL3 = ""

    End Sub

    ''' <summary>
    ''' Has the same three-query structure as the folder overload, but matches on text over all
    ''' folders instead of on a FolderID.
    ''' </summary>
    Private Sub BuildSQL(ByVal SearchText As String, ByVal UserID As Integer)
        Dim currentUser As User = Nothing

        ' Doubling each quote keeps a quote in the text from closing the SQL literal; "it's"
        ' becomes "it''s", which the database reads back as it's. The characters % and _ are left
        ' as typed and keep their LIKE meaning.
        SearchText = Replace(SearchText, "'", "''")

        'HttpContext.Current.Session will not be initialized when user accesses report viewer from external apps
        If Not m_HttpContext.Session("RSUser") Is Nothing Then
            currentUser = CType(m_HttpContext.Session("RSUser"), FenreNix.User)
        Else
            'Pass user ID and manually populate the user object
            currentUser = User.GetUserByID(UserID)
        End If

        ' For super users the WHERE clause is just the OR of the two LIKE tests, so no grouping is
        ' needed.
        If currentUser.IsSuperUser Then

            _SQL = "SELECT DISTINCT Reports.ReportID, Reports.FileName, Reports.ReportType, " & _
                        "Reports.Title, Reports.Author, Reports.AuthorContact, " & _
                        "Reports.Description, Reports.Viewer, Reports.Active, " & _
                        "Folders.FolderID, Folders.Folder, " & _
                        "ScheduleJobs.DisableLiveData, " & _
                        "Reports.ModifiedBy, Reports.ModifiedDate " & _
                    "FROM (Reports " & _
                        "INNER JOIN Folders ON Reports.FolderID = Folders.FolderID) " & _
                        "LEFT JOIN ScheduleJobs ON Reports.ReportID = ScheduleJobs.ReportID " & _
                    "WHERE Reports.Title LIKE '%" & SearchText & "%' OR Reports.Description LIKE '%" & SearchText & "%' " & _
                    "ORDER BY Reports.Title"

        Else

            ' The parentheses around the OR matter: without them, AND would bind only to the
            ' Description test, and a title match would pass without the UserRoles.UserID
            ' condition.
            _SQL = "SELECT DISTINCT Reports.ReportID, Reports.FileName, Reports.ReportType, " & _
                        "Reports.Title, Reports.Author, Reports.AuthorContact, " & _
                        "Reports.Description, Reports.Viewer, Reports.Active, " & _
                        "Folders.FolderID, Folders.Folder, " & _
                        "ScheduleJobs.DisableLiveData, " & _
                       "Reports.ModifiedBy, Reports.ModifiedDate " & _
                    "FROM (Reports " & _
                        "LEFT JOIN ScheduleJobs ON Reports.ReportID = ScheduleJobs.ReportID) " & _
                        "INNER JOIN (Folders " & _
                            "INNER JOIN (FolderSecurity INNER JOIN UserRoles ON FolderSecurity.RoleID = UserRoles.RoleID) " & _
                                "ON Folders.FolderID = FolderSecurity.FolderID) " & _
                        "ON Reports.FolderID = Folders.FolderID " & _
                    "WHERE (Reports.Title LIKE '%" & SearchText & "%' OR Reports.Description LIKE '%" & SearchText & "%') AND UserRoles.UserID  = " & UserID & " " & _
                    "ORDER BY Reports.Title"


            ' The code below was added to accomodate individual user security
            ' which overrides the user role
            _SQL2 = "SELECT Reports.ReportID, Reports.FileName, Reports.ReportType, " & _
                               "Reports.Title, Reports.Author, Reports.AuthorContact, " & _
                               "Reports.Description, Reports.Viewer, Reports.Active, " & _
                               "Folders.FolderID, Folders.Folder, " & _
                               "ScheduleJobs.DisableLiveData, " & _
                               "UserFolderSecurity.UserID, Reports.ModifiedBy, Reports.ModifiedDate " & _
                       "FROM ((Reports " & _
                               "INNER JOIN Folders ON Reports.FolderID = Folders.FolderID) " & _
                               "LEFT JOIN ScheduleJobs ON Reports.ReportID = ScheduleJobs.ReportID) " & _
                               "INNER JOIN UserFolderSecurity ON Folders.FolderID = UserFolderSecurity.FolderID " & _
                       "WHERE (Reports.Title LIKE '%" & SearchText & "%' OR Reports.Description LIKE '%" & SearchText & "%') AND UserFolderSecurity.UserID = " & UserID & " " & _
                       "ORDER BY Reports.Title"

            ' An empty search text gives '%%', which matches every row whose Title or Description
            ' is not null, so each query then returns all reports the user can reach by that
            ' route.
            _SQL3 = "SELECT DISTINCT Reports.ReportID, Reports.FileName, Reports.ReportType, " & _
                                "Reports.Title, Reports.Author, Reports.AuthorContact, " & _
                                "Reports.Description, Reports.Viewer, Reports.Active, " & _
                                "Folders.FolderID, Folders.Folder, " & _
                                "ScheduleJobs.DisableLiveData, " & _
                                "Reports.ModifiedBy, Reports.ModifiedDate " & _
                       "FROM ((Reports " & _
                                "LEFT JOIN ScheduleJobs ON Reports.ReportID = ScheduleJobs.ReportID) " & _
                                "INNER JOIN Folders ON Reports.FolderID = Folders.FolderID) " & _
                               "INNER JOIN UserDocumentSecurity ON Reports.ReportID = UserDocumentSecurity.ReportID " & _
                       "WHERE (Reports.Title LIKE '%" & SearchText & "%' OR Reports.Description LIKE '%" & SearchText & "%') AND UserDocumentSecurity.UserID = " & UserID & " " & _
                       "ORDER BY Reports.Title"
        End If

    End Sub

    ''' <summary>
    ''' Runs _SQL, then _SQL2 and _SQL3 when their conditions hold, and appends one Documents row
    ''' per report. Rows are appended and never cleared, so repeated calls on one instance
    ''' accumulate.
    ''' </summary>
    Private Sub GetFromDB(ByVal userID As Integer)
        ' Only the first table of the returned DataSet is read.
        Dim ds As DataSet = GeneralSQL.GetDataSet(_SQL)
        Dim newRow As DataRow
        Dim currentUser As User = Nothing

        If Not m_HttpContext.Session("RSUser") Is Nothing Then
            currentUser = TryCast(m_HttpContext.Session("RSUser"), FenreNix.User)
        Else
            'Pass user ID and manually populate the user object
            currentUser = User.GetUserByID(userID)
        End If

        Dim fileName As String = ""
        Dim title As String = ""
        Dim reportID As Integer = 0
        Dim folderID As Integer = 0
        Dim description As String = ""
        Dim descriptionTrimmed As String = ""
        Dim liveDataIsDisabled As Boolean = False
        Dim reportType As String = ""
        Dim author As String = ""
        Dim authorContact As String = ""
        Dim viewer As String = ""
        Dim modifiedBy As String = ""
        Dim modifiedDate As Date
        Dim fullFolderPath As String = ""
        Dim active As Boolean = True

        ' Rows from _SQL are added without the ReportID check that the later passes use.
        For Each row As DataRow In ds.Tables(0).Rows
            newRow = m_DataSet.Tables("Documents").NewRow
            'Static properties
            fileName = row("FileName").ToString
            ' IIf evaluates both arguments, so row("Title").ToString also runs when the value is
            ' null; DBNull.ToString returns an empty string, so the unused branch raises no error.
            title = IIf(IsDBNull(row("Title")), "", row("Title").ToString)
            ' These implicit conversions from Object to Integer need non-null IDs; converting
            ' DBNull to Integer throws.
            reportID = row("ReportID")
            folderID = row("FolderID")
            description = IIf(IsDBNull(row("Description")), "", row("Description").ToString)
            If Not (IsDBNull(row("Description"))) Then
                descriptionTrimmed = row("Description").ToString
                ' A 250-character description keeps characters 0 to 199 and gains "...", giving
                ' 203 characters; a description of exactly 200 characters is kept unchanged.
                If (descriptionTrimmed.Length > 200) Then
                    descriptionTrimmed = descriptionTrimmed.Substring(0, 200) + "..."
                End If
            Else
                descriptionTrimmed = ""
            End If
            reportType = IIf(IsDBNull(row("ReportType")), "", row("ReportType").ToString)
            author = IIf(IsDBNull(row("Author")), "", row("Author").ToString)
            authorContact = IIf(IsDBNull(row("AuthorContact")), "", row("AuthorContact").ToString)
            viewer = IIf(IsDBNull(row("Viewer")), "", row("Viewer").ToString)
            modifiedBy = IIf(IsDBNull(row("ModifiedBy")), "", row("ModifiedBy").ToString)

            ' IIf picks either the fixed string literal or the column value, and the result is
            ' converted implicitly to Date. A null ModifiedDate therefore shows the fallback date
            ' in RecordLastModified instead of failing.
            modifiedDate = IIf(IsDBNull(row("ModifiedDate")), "1/1/1900", row("ModifiedDate"))
            ' GetFullFolderPath is called here and again inside each link helper for Acrobat,
            ' Excel, Word and PowerPoint rows, so one such row makes several calls.
            fullFolderPath = DocumentFolder.GetFullFolderPath(folderID, False, "/")

            If Not (IsDBNull(row("Active"))) Then
                active = CType(row("Active"), Boolean)
            End If

            ' DisableLiveData comes through the LEFT JOIN with ScheduleJobs, so a report with no
            ' schedule job arrives as null and is treated as live data enabled.
            If Not (IsDBNull(row("DisableLiveData"))) Then
                If Convert.ToBoolean(row("DisableLiveData")) = True Then
                    liveDataIsDisabled = True
                Else
                    liveDataIsDisabled = False
                End If
            Else
                liveDataIsDisabled = False
            End If
            newRow("ReportID") = reportID
            newRow("FolderID") = folderID
            newRow("FileName") = fileName
            newRow("Title") = title
            ' The helpers receive values already cleared of nulls. A null ReportType reaches them
            ' as an empty string, matches no Case, and yields empty markup.
            newRow("TitleHref") = Me.GetDocumentTitleHref(reportID, folderID, fileName, liveDataIsDisabled, reportType, title)
            newRow("Description") = description
            newRow("DescriptionTrimmed") = descriptionTrimmed
            newRow("RunReportHref") = Me.GetRunReportHref(reportID, folderID, fileName, liveDataIsDisabled, reportType)
            newRow("RunReportImageHref") = Me.GetRunReportImageHref(reportID, folderID, fileName, liveDataIsDisabled, reportType)
            newRow("DocumentImageURL") = Me.BuildDocumentImageURL(reportType)
            newRow("EditHref") = Me.GetEditHref(reportID)
            newRow("DeleteHref") = Me.GetDeleteHref(reportID, fileName, folderID)
            newRow("Author") = author
            newRow("AuthorContact") = authorContact
            newRow("DocumentType") = reportType
            newRow("Viewer") = viewer
            ' The result reads modifiedBy, then " on ", then the short date and short time, both
            ' formatted for the current culture; a null ModifiedBy gives text that starts with "
            ' on ".
            newRow("RecordLastModified") = modifiedBy & " on " & modifiedDate.ToShortDateString & " " & modifiedDate.ToShortTimeString
            newRow("DisableLiveData") = liveDataIsDisabled
            newRow("FullFolderPath") = fullFolderPath
            newRow("Active") = active
            ' Rows.Add checks each value against the column types set in the default constructor.
            m_DocumentTable.Rows.Add(newRow)
        Next

        ' The code below was added to accomodate individual user security
        ' which overrides the user role
        If currentUser.IsSuperUser = False AndAlso _SQL2.Trim.Length > 0 AndAlso _
            RSCommon.IsUserSecurityOn = True Then

            ' Per-user folder grants are merged only for users who aren't super users, when _SQL2
            ' holds a query and RSCommon.IsUserSecurityOn is True.
            ds = GeneralSQL.GetDataSet(_SQL2)

            For Each row As DataRow In ds.Tables(0).Rows
                reportID = row("ReportID")

                ' The code below was put in to fix a record get added twice
                Dim rowFound As Boolean = False
                ' Linear scan over every row loaded so far, by role and earlier in this pass. For
                ' example, a report returned by both _SQL and _SQL2 is kept once, with the values
                ' from _SQL.
                For Each docRow As DataRow In m_DocumentTable.Rows
                    If CInt(docRow("ReportID")) = reportID Then
                        rowFound = True
                        Exit For
                    End If
                Next

                ' The body repeats the first loop's mapping, so a change to how any column is
                ' filled has to be made in all three loops to keep rows consistent.
                If rowFound = False Then

                    newRow = m_DataSet.Tables("Documents").NewRow
                    'Static properties
                    fileName = row("FileName").ToString
                    title = IIf(IsDBNull(row("Title")), "", row("Title").ToString)
                    folderID = row("FolderID")
                    description = IIf(IsDBNull(row("Description")), "", row("Description").ToString)
                    If Not (IsDBNull(row("Description"))) Then
                        descriptionTrimmed = row("Description").ToString
                        If (descriptionTrimmed.Length > 200) Then
                            descriptionTrimmed = descriptionTrimmed.Substring(0, 200) + "..."
                        End If
                    Else
                        descriptionTrimmed = ""
                    End If
                    reportType = IIf(IsDBNull(row("ReportType")), "", row("ReportType").ToString)
                    author = IIf(IsDBNull(row("Author")), "", row("Author").ToString)
                    authorContact = IIf(IsDBNull(row("AuthorContact")), "", row("AuthorContact").ToString)
                    viewer = IIf(IsDBNull(row("Viewer")), "", row("Viewer").ToString)

                    modifiedBy = IIf(IsDBNull(row("ModifiedBy")), "", row("ModifiedBy").ToString)

                    modifiedDate = IIf(IsDBNull(row("ModifiedDate")), "1/1/1900", row("ModifiedDate"))
                    fullFolderPath = DocumentFolder.GetFullFolderPath(folderID, False, "/")

                    If Not (IsDBNull(row("Active"))) Then
                        active = CType(row("Active"), Boolean)
                    End If

                    If Not (IsDBNull(row("DisableLiveData"))) Then

                        If Convert.ToBoolean(row("DisableLiveData")) = True Then
                            liveDataIsDisabled = True
                        Else
                            liveDataIsDisabled = False
                        End If
                    Else
                        liveDataIsDisabled = False
                    End If
                    newRow("ReportID") = reportID
                    newRow("FolderID") = folderID
                    newRow("FileName") = fileName
                    newRow("Title") = title
                    newRow("TitleHref") = Me.GetDocumentTitleHref(reportID, folderID, fileName, liveDataIsDisabled, reportType, title)
                    newRow("Description") = description
                    newRow("DescriptionTrimmed") = descriptionTrimmed
                    newRow("RunReportHref") = Me.GetRunReportHref(reportID, folderID, fileName, liveDataIsDisabled, reportType)
                    newRow("RunReportImageHref") = Me.GetRunReportImageHref(reportID, folderID, fileName, liveDataIsDisabled, reportType)
                    newRow("EditHref") = Me.GetEditHref(reportID)
                    newRow("DeleteHref") = Me.GetDeleteHref(reportID, fileName, folderID)
                    newRow("DocumentImageURL") = Me.BuildDocumentImageURL(reportType)
                    newRow("Author") = author
                    newRow("AuthorContact") = authorContact
                    newRow("DocumentType") = reportType
                    newRow("Viewer") = viewer
                    newRow("RecordLastModified") = modifiedBy & " on " & modifiedDate.ToShortDateString & " " & modifiedDate.ToShortTimeString

                    newRow("DisableLiveData") = liveDataIsDisabled
                    newRow("FullFolderPath") = fullFolderPath
                    newRow("Active") = active

                    m_DocumentTable.Rows.Add(newRow)
                End If
            Next

        End If

        ' The code below was added to accomodate individual user security
        ' which overrides the user role
        If currentUser.IsSuperUser = False AndAlso _SQL3.Trim.Length > 0 AndAlso _
            RSCommon.IsUserSecurityOn = True Then

            ' Per-document grants are merged last. Because the ReportID check covers all rows so
            ' far, a report also reachable through a role or folder grant keeps its earlier row.
            ds = GeneralSQL.GetDataSet(_SQL3)

            For Each row As DataRow In ds.Tables(0).Rows
                reportID = row("ReportID")

                ' The code below was put in to fix a record get added twice
                Dim rowFound As Boolean = False
                For Each docRow As DataRow In m_DocumentTable.Rows
                    If CInt(docRow("ReportID")) = reportID Then
                        rowFound = True
                        Exit For
                    End If
                Next

                If rowFound = False Then
                    newRow = m_DataSet.Tables("Documents").NewRow
                    'Static properties
                    fileName = row("FileName").ToString
                    title = IIf(IsDBNull(row("Title")), "", row("Title").ToString)
                    folderID = row("FolderID")
                    description = IIf(IsDBNull(row("Description")), "", row("Description").ToString)
                    If Not (IsDBNull(row("Description"))) Then
                        descriptionTrimmed = row("Description").ToString
                        If (descriptionTrimmed.Length > 200) Then
                            descriptionTrimmed = descriptionTrimmed.Substring(0, 200) + "..."
                        End If
                    Else
                        descriptionTrimmed = ""
                    End If
                    reportType = IIf(IsDBNull(row("ReportType")), "", row("ReportType").ToString)
                    author = IIf(IsDBNull(row("Author")), "", row("Author").ToString)
                    authorContact = IIf(IsDBNull(row("AuthorContact")), "", row("AuthorContact").ToString)
                    viewer = IIf(IsDBNull(row("Viewer")), "", row("Viewer").ToString)

                    modifiedBy = IIf(IsDBNull(row("ModifiedBy")), "", row("ModifiedBy").ToString)

                    modifiedDate = IIf(IsDBNull(row("ModifiedDate")), "1/1/1900", row("ModifiedDate"))
                    fullFolderPath = DocumentFolder.GetFullFolderPath(folderID, False, "/")

                    If Not (IsDBNull(row("Active"))) Then
                        active = CType(row("Active"), Boolean)
                    End If

                    If Not (IsDBNull(row("DisableLiveData"))) Then
                        If Convert.ToBoolean(row("DisableLiveData")) = True Then
                            liveDataIsDisabled = True
                        Else
                            liveDataIsDisabled = False
                        End If
                    Else
                        liveDataIsDisabled = False
                    End If
                    newRow("ReportID") = reportID
                    newRow("FolderID") = folderID
                    newRow("FileName") = fileName
                    newRow("Title") = title
                    newRow("TitleHref") = Me.GetDocumentTitleHref(reportID, folderID, fileName, liveDataIsDisabled, reportType, title)
                    newRow("Description") = description
                    newRow("DescriptionTrimmed") = descriptionTrimmed
                    newRow("RunReportHref") = Me.GetRunReportHref(reportID, folderID, fileName, liveDataIsDisabled, reportType)
                    newRow("RunReportImageHref") = Me.GetRunReportImageHref(reportID, folderID, fileName, liveDataIsDisabled, reportType)
                    newRow("EditHref") = Me.GetEditHref(reportID)
                    newRow("DeleteHref") = Me.GetDeleteHref(reportID, fileName, folderID)
                    newRow("DocumentImageURL") = Me.BuildDocumentImageURL(reportType)
                    newRow("Author") = author
                    newRow("AuthorContact") = authorContact
                    newRow("DocumentType") = reportType
                    newRow("Viewer") = viewer
                    newRow("RecordLastModified") = modifiedBy & " on " & modifiedDate.ToShortDateString & " " & modifiedDate.ToShortTimeString

                    newRow("DisableLiveData") = liveDataIsDisabled
                    newRow("FullFolderPath") = fullFolderPath
                    newRow("Active") = active

                    m_DocumentTable.Rows.Add(newRow)
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Builds the run icon link. A Crystal Report with live data enabled links to CRViewer2.aspx by
    ''' ID, file types open their stored file in a new window, and Hyperlink opens FileName as the
    ''' URL. A Crystal Report with live data disabled, and any unlisted type, gives an empty string,
    ''' so no icon appears.
    ''' </summary>
    Private Function GetRunReportImageHref(ByVal DocumentID As Integer, ByVal FolderID As Integer, ByVal FileName As String, ByVal LiveDataIsDisabled As Boolean, ByVal DocumentType As String) As String
        Dim sb As New StringBuilder

        Select Case DocumentType
            Case "Crystal Report"
                If Not LiveDataIsDisabled Then
                    sb.Append("<a href=""")
                    sb.Append("CRViewer2.aspx?DocID=")
                    sb.Append(DocumentID)
                    sb.Append("""><img border=""0"" src=""Images/Run.gif"" class=""runButton""></a>")
                Else
                    sb.Append("")
                End If
            Case "Acrobat", "Excel", "Word", "PowerPoint"
                ' For folder path P and file F the link is ReportFolders/P/F. HtmlAttributeEncode
                ' escapes quotes and ampersands so the value stays inside the href quotes.
                Dim docPath As String = String.Format("ReportFolders/{0}/{1}", DocumentFolder.GetFullFolderPath(FolderID, False, "/"), FileName)
                sb.Append("<a href=""")
                sb.Append(System.Web.HttpUtility.HtmlAttributeEncode(docPath))
                sb.Append(""" target=""_blank"">")
                sb.Append("<img border=""0"" src=""Images/Run.gif"" class=""runButton""></a>")
            ' For this type the FileName column holds the target address itself.
            Case "Hyperlink"
                sb.Append("<a href=""")
                sb.Append(System.Web.HttpUtility.HtmlAttributeEncode(FileName))
                sb.Append(""" target=""_blank""><img border=""0"" src=""Images/Run.gif"" class=""runButton""></a>")
        End Select

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Routes by document type the same way as the icon link, but the anchor text is the
    ''' HTML-encoded title. A Crystal Report with live data disabled shows bold "Live Data Disabled"
    ''' text instead, and an unlisted type gives an empty string, so no title is shown.
    ''' </summary>
    Private Function GetDocumentTitleHref(ByVal DocumentID As Integer, ByVal FolderID As Integer, ByVal FileName As String, ByVal LiveDataIsDisabled As Boolean, ByVal DocumentType As String, ByVal DocumentTitle As String) As String
        Dim sb As New StringBuilder

        Select Case DocumentType
            Case "Crystal Report"
                If Not LiveDataIsDisabled Then
                    sb.Append("<a href=""")
                    sb.Append("CRViewer2.aspx?DocID=")
                    ' The href is built from an Integer, so this branch needs no encoding for the
                    ' link itself.
                    sb.Append(DocumentID)
                    sb.Append(""" class=""")
                    sb.Append("report""")
                    sb.Append(">")
                    sb.Append(System.Web.HttpUtility.HtmlEncode(DocumentTitle))
                    sb.Append("</a>")
                Else
                    sb.Append("<span style=""font-weight:bold"">Live Data Disabled</span>")
                End If
            Case "Acrobat", "Excel", "Word", "PowerPoint"
                Dim docPath As String = String.Format("ReportFolders/{0}/{1}", DocumentFolder.GetFullFolderPath(FolderID, False, "/"), FileName)
                sb.Append("<a href=""")
                sb.Append(System.Web.HttpUtility.HtmlAttributeEncode(docPath))
                sb.Append(""" target=""_blank"">")
                sb.Append(System.Web.HttpUtility.HtmlEncode(DocumentTitle))
                sb.Append("</a>")
            Case "Hyperlink"
                sb.Append("<a href=""")
                sb.Append(System.Web.HttpUtility.HtmlAttributeEncode(FileName))
                sb.Append(""" target=""_blank"">")
                sb.Append(System.Web.HttpUtility.HtmlEncode(DocumentTitle))
                sb.Append("</a>")
        End Select

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Same routing again, with fixed link text per type: Run Report, Open Document or Open
    ''' Webpage. An unlisted type gives an empty string.
    ''' </summary>
    Private Function GetRunReportHref(ByVal DocumentID As Integer, ByVal FolderID As Integer, ByVal FileName As String, ByVal LiveDataIsDisabled As Boolean, ByVal DocumentType As String) As String
        Dim sb As New StringBuilder

        Select Case DocumentType
            Case "Crystal Report"
                If Not LiveDataIsDisabled Then
                    sb.Append("<a href=""")
                    sb.Append("CRViewer2.aspx?DocID=")
                    sb.Append(DocumentID)
                    sb.Append(""">Run Report")
                    sb.Append("</a>")
                Else
                    ' Matches the title column's marker, so a report with live data disabled shows
                    ' the same text in both places.
                    sb.Append("<span style=""font-weight:bold"">Live Data Disabled</span>")
                End If

            Case "Acrobat", "Excel", "Word", "PowerPoint"
                Dim docPath As String = String.Format("ReportFolders/{0}/{1}", DocumentFolder.GetFullFolderPath(FolderID, False, "/"), FileName)
                sb.Append("<a href=""")
                sb.Append(System.Web.HttpUtility.HtmlAttributeEncode(docPath))
                sb.Append(""" target=""_blank"">Open Document</a>")
            Case "Hyperlink"
                sb.Append("<a href=""")
                sb.Append(System.Web.HttpUtility.HtmlAttributeEncode(FileName))
                sb.Append(""" target=""_blank"">Open Webpage</a>")
        End Select

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Returns a bare URL rather than an anchor, unlike the other helpers. ID 42 gives
    ''' EditPublishedReport.aspx?Mode=C&amp;ReportId=42&amp;nodeValue=D42, with the ID placed twice.
    ''' </summary>
    Private Function GetEditHref(ByVal DocumentID As Integer) As String
        Return String.Format("EditPublishedReport.aspx?Mode=C&ReportId={0}&nodeValue=D{0}", DocumentID)
    End Function

    ''' <summary>
    ''' Builds an anchor whose href calls confirmDelete with the file name, the report ID and the
    ''' folder ID prefixed by F. File x, report 42 and folder 7 give confirmDelete('x', '42', 'F7').
    ''' Only the file name is encoded, since the IDs are Integers.
    ''' </summary>
    Private Function GetDeleteHref(ByVal ReportId As Integer, ByVal ReportFile As String, ByVal FolderID As Integer) As String
        Dim sb As New StringBuilder

        sb.Append("<a href=""")
        sb.Append("javascript:confirmDelete('")
        sb.Append(ToScriptUrlArgument(ReportFile))
        sb.Append("', '")
        sb.Append(ReportId)
        sb.Append("', 'F")
        sb.Append(FolderID)
        sb.Append("')""")
        sb.Append(" class=""")
        sb.Append("Schedule""")
        sb.Append(">Delete</a>")

        Return sb.ToString
    End Function

    Private Shared Function ToScriptUrlArgument(ByVal value As String) As String
        Dim jsText As String = System.Web.HttpUtility.JavaScriptStringEncode(value).Replace("%", "\u0025")
        Return System.Web.HttpUtility.HtmlAttributeEncode(jsText)
    End Function

    ''' <summary>
    ''' Maps the same type strings as the link helpers to icon paths, with an empty string for any
    ''' other type. Adding a type means extending all four Select Case blocks.
    ''' </summary>
    Private Function BuildDocumentImageURL(ByVal DocumentType As String) As String
        Dim imgUrl As String = ""
        Select Case DocumentType
            Case "Crystal Report"
                imgUrl = "Images/Crystal.gif"
            Case "Acrobat"
                imgUrl = "Images/Acrobat.gif"
            Case "Excel"
                imgUrl = "Images/Excel.gif"
            Case "Word"
                imgUrl = "Images/Word.gif"
            Case "PowerPoint"
                imgUrl = "Images/PowerPoint.gif"
            Case "Hyperlink"
                imgUrl = "Images/Internet.gif"
        End Select

        Return imgUrl
    End Function

End Class
