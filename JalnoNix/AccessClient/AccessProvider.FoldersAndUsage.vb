' Stores and reads folders, report usage statistics, report favourites and dynamic report
' parameters in an Access database through OLE DB. Each method opens its own OleDbConnection from
' ConnectionString inside a Using block and builds a text command whose values bind by position.
' It then runs the command through the inherited ExecuteNonQuery, ExecuteReader or ExecuteScalar
' helpers, or through an OleDbDataAdapter. Single-record lookups read at most one row and return
' Nothing when none matches, folder lists go through GetDocumentFolderCollectionFromReader, and
' usage reports come back as DataSets. Inserts fetch the new key with SELECT @@IDENTITY on the
' still-open connection, so no call depends on another having run first.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb

Imports Dorveno.Utils
Imports Dorveno.Rules
Imports Dorveno.Rules.Workflow

Namespace AccessClient

  Partial Public Class AccessProvider
    Inherits RSProvider

    ''' <summary>
    ''' Removes every favourite entry for the report. True when at least one row was removed;
    ''' none gives False.
    ''' </summary>
    Public Overrides Function DeleteDocumentFavoriteByDocumentID(ByVal documentID As Int32) As Boolean

      Dim retVal As Boolean

      Dim sqlCommand As String = "DELETE FROM DocumentFavorite WHERE DocumentID = @DocumentID"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        ' OLE DB binds parameters by position, not by name, so every Parameters.Add in this class
        ' must follow the order of the @ placeholders in its SQL text; the names only label the
        ' values.
        mcmd.Parameters.Add("@DocumentID", OleDbType.Integer).Value = documentID

        ' The connection opens just before execution, and End Using closes it even when the
        ' command throws, so no connection outlives a call.
        mcnMain.Open()

        ' ExecuteNonQuery's result is used as the affected-row count; comparing with > 0 rather
        ' than = 1 lets a report with several favourite rows still report success.
        retVal = Me.ExecuteNonQuery(mcmd) > 0
      End Using

      Return retVal
    End Function

#Region "Folders"

    ''' <summary>
    ''' Returns every folder sorted by name only, with no tree ordering; any hierarchy has to be
    ''' rebuilt from each item's ParentID.
    ''' </summary>
    Public Overrides Function GetFolders() As List(Of DocumentFolderDetails)

      Dim retval As List(Of DocumentFolderDetails)
      Dim sqlCommand As String = "SELECT * FROM Folders ORDER BY Folder"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcnMain.Open()

        ' The reader is consumed inside the Using block because disposing the connection ends it;
        ' moving this call below End Using would hand GetDocumentFolderCollectionFromReader a
        ' closed reader.
        retval = Me.GetDocumentFolderCollectionFromReader(Me.ExecuteReader(mcmd))
      End Using

      Return retval
    End Function

    ''' <summary>
    ''' Lists the folders that have at least one FolderSecurity row for the role, sorted by parent
    ''' and then by name, so siblings come out next to each other.
    ''' </summary>
    Public Overrides Function GetFoldersByRoleID(ByVal roleID As Int32) As List(Of DocumentFolderDetails)
      Dim retval As List(Of DocumentFolderDetails)
      ' DISTINCT keeps a folder from appearing twice when FolderSecurity holds more than one row
      ' for the same folder and role.
      Dim sqlCommand As String = "SELECT DISTINCT Folders.* FROM Folders INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID " & _
                                "WHERE FolderSecurity.RoleID = @RoleID ORDER BY Folders.ParentID, Folders.Folder"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

        mcnMain.Open()

        retval = Me.GetDocumentFolderCollectionFromReader(Me.ExecuteReader(mcmd))
      End Using

      Return retval
    End Function

    ''' <summary>
    ''' Returns the same rows and order as GetFolders, but as an untyped DataSet whose single table
    ''' the adapter fills.
    ''' </summary>
    Public Overrides Function GetFoldersDS() As DataSet
      Dim sqlCommand As String = "SELECT * FROM Folders ORDER BY Folder"
      Dim results As DataSet = New DataSet()

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcnMain.Open()

        Dim da As OleDbDataAdapter = New OleDbDataAdapter(mcmd)
        ' Fill finds the connection already open and leaves it open; closing is left to the Using
        ' block.
        da.Fill(results)

        ' Returning from inside Using still disposes the connection before the caller receives the
        ' DataSet. The rows are unaffected, because Fill has already copied them into it.
        Return results

      End Using
    End Function

    ''' <summary>
    ''' The root is the folder whose ParentID is NULL. UpdateDocumentFolder writes a ParentID of 0
    ''' as NULL, which is how a folder becomes the root this query finds.
    ''' </summary>
    Public Overrides Function GetRootFolder() As DocumentFolderDetails

      Dim retval As DocumentFolderDetails
      Dim sqlCommand As String = "SELECT * FROM Folders WHERE ParentID IS NULL"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcnMain.Open()

        ' SingleRow lets the provider stop after the first match. If several folders have a NULL
        ' ParentID, only the first row read is returned.
        Dim dr As IDataReader = Me.ExecuteReader(mcmd, CommandBehavior.SingleRow)

        If dr.Read() Then
          retval = Me.GetDocumentFolderFromReader(dr)
        Else
          ' Nothing tells the caller that no folder qualifies as root.
          retval = Nothing
        End If

      End Using

      Return retval
    End Function

    ''' <summary>
    ''' Access stores a true Yes/No value as -1, so this picks a folder flagged as shared. When more
    ''' than one is flagged, only the first row read is returned.
    ''' </summary>
    Public Overrides Function GetSharedFolder() As DocumentFolderDetails

      Dim retval As DocumentFolderDetails
      Dim sqlCommand As String = "SELECT * FROM Folders WHERE SharedFolder = -1"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcnMain.Open()

        Dim dr As IDataReader = Me.ExecuteReader(mcmd, CommandBehavior.SingleRow)

        If dr.Read() Then
          retval = Me.GetDocumentFolderFromReader(dr)
        Else
          retval = Nothing
        End If

      End Using

      Return retval
    End Function

    ''' <summary>
    ''' Looks up one folder by its key and returns Nothing for an unknown ID, for example one that
    ''' DeleteDocumentFolderByID has already removed.
    ''' </summary>
    Public Overrides Function GetFolderByID(ByVal folderID As Integer) As DocumentFolderDetails

      Dim retVal As DocumentFolderDetails
      Dim sqlCommand As String = "SELECT * FROM Folders WHERE FolderID = @FolderID"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID

        mcnMain.Open()

        Dim dr As IDataReader = Me.ExecuteReader(mcmd, CommandBehavior.SingleRow)

        If dr.Read() Then
          retVal = Me.GetDocumentFolderFromReader(dr)
        Else
          retVal = Nothing
        End If

      End Using

      Return retVal
    End Function

    Public Overrides Function GetFolderByParentID(ByVal parentID As Int32) As DocumentFolderDetails


      Dim retVal As DocumentFolderDetails
      Dim sqlCommand As String = "SELECT * FROM Folders WHERE FolderID = @FolderID"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = parentID

        mcnMain.Open()

        Dim dr As IDataReader = Me.ExecuteReader(mcmd, CommandBehavior.SingleRow)

        If dr.Read() Then
          retVal = Me.GetDocumentFolderFromReader(dr)
        Else
          retVal = Nothing
        End If

      End Using

      Return retVal
    End Function

    ''' <summary>
    ''' Only the key column is selected because the row's contents are never read; finding one row
    ''' is enough to answer True.
    ''' </summary>
    Public Overrides Function DoesFolderExist(ByVal folderID As Int32) As Boolean
      Dim retval As Boolean
      Dim sqlCommand As String = "SELECT FolderID FROM Folders WHERE FolderID = @FolderID"

      ' retval starts False, so when Read finds no row the method falls through to a False result.
      retval = False

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID

        mcnMain.Open()

        Dim dr As IDataReader = Me.ExecuteReader(mcmd, CommandBehavior.SingleRow)

        If dr.Read() Then
          retval = True
        End If

      End Using

      Return retval
    End Function

    ''' <summary>
    ''' A user is authorized when any role assigned to them in UserRoles has a FolderSecurity row
    ''' for the folder. A user with no such role, an unknown user or an unknown folder all give
    ''' False.
    ''' </summary>
    Public Overrides Function IsAuthorizedFolder(ByVal folderID As Int32, ByVal userID As Int32) As Boolean

      Dim retval As Boolean
      Dim sqlCommand As String = "SELECT DISTINCT UserRoles.UserID, FolderSecurity.FolderID FROM UserRoles INNER JOIN FolderSecurity ON UserRoles.RoleID = " & _
                                 "FolderSecurity.RoleID WHERE UserRoles.UserID = @UserID AND FolderSecurity.FolderID = @FolderID"

      retval = False

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        ' UserID is added before FolderID because that is the order of their placeholders in the
        ' WHERE clause.
        mcmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
        mcmd.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID

        mcnMain.Open()

        Dim dr As IDataReader = Me.ExecuteReader(mcmd, CommandBehavior.SingleRow)

        If dr.Read() Then
          retval = True
        End If

      End Using

      Return retval
    End Function

    ''' <summary>
    ''' Inserts one folder row and returns the AutoNumber key the database generated for it.
    ''' </summary>
    Public Overrides Function InsertDocumentFolder(ByVal documentFolder As DocumentFolderDetails) As Int32

      Dim sqlCommand As String = "INSERT INTO Folders (ParentID, Folder, FolderDescription, SharedFolder, ModifiedBy, ModifiedDate) VALUES (@ParentID, @Folder, @FolderDescription, @SharedFolder, @ModifiedBy, @ModifiedDate)"
      Dim retVal As Int32

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text


        mcmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = documentFolder.ParentID
        mcmd.Parameters.Add("@Folder", OleDbType.VarChar).Value = documentFolder.FolderName
        ' FolderDescription must not be Nothing, since Trim is called on it. Blank or
        ' whitespace-only text is stored as NULL, and other text is stored untrimmed: "  " becomes
        ' NULL, while " Sales " is kept as " Sales ".
        If (documentFolder.FolderDescription.Trim.Length = 0) Then
          mcmd.Parameters.Add("@FolderDescription", OleDbType.VarChar).Value = DBNull.Value
        Else
          mcmd.Parameters.Add("@FolderDescription", OleDbType.VarChar).Value = documentFolder.FolderDescription
        End If
        ' OleDbType.Boolean maps to the Access Yes/No column, which stores True as the -1 that
        ' GetSharedFolder filters on.
        mcmd.Parameters.Add("@SharedFolder", OleDbType.Boolean).Value = documentFolder.SharedFolder
        mcmd.Parameters.Add("@ModifiedBy", OleDbType.VarChar).Value = documentFolder.ModifiedBy
        mcmd.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = documentFolder.ModifiedDate

        mcnMain.Open()

        ' The insert must run on mcnMain before the identity query below. Access reports
        ' @@IDENTITY per connection, so a query on a fresh connection would not see this insert's
        ' key.
        Me.ExecuteNonQuery(mcmd)

        'Pull back the identity that was just inserted
        ' Create the command object for the @@IDENTITY
        ' query, using the same connection
        Dim mobjCommand As _
                   OleDbCommand = New OleDbCommand("SELECT @@IDENTITY", mcnMain)

        ' Retrieve the generated key value by executing the
        ' command as a scalar query
        retVal = CInt(mobjCommand.ExecuteScalar())

      End Using

      ' retVal is the key read back from @@IDENTITY: if the AutoNumber counter issued 42 for this
      ' row, 42 is returned.
      Return retVal
    End Function

    ''' <summary>
    ''' Deletes one folder by its key and returns True only when exactly one row was removed, so an
    ''' unknown ID gives False.
    ''' </summary>
    Public Overrides Function DeleteDocumentFolderByID(ByVal documentFolderID As Int32) As Boolean
      Dim retVal As Boolean
      Dim sqlCommand As String = "DELETE FROM Folders WHERE FolderID = @FolderID"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@FolderID", OleDbType.Integer).Value = documentFolderID

        mcnMain.Open()

        retVal = Me.ExecuteNonQuery(mcmd) = 1
      End Using

      Return retVal
    End Function

    ''' <summary>
    ''' Rewrites every editable column of the folder identified by FolderID. Returns True only when
    ''' exactly one row changed, so a FolderID with no matching row gives False.
    ''' </summary>
    Public Overrides Function UpdateDocumentFolder(ByVal documentFolder As DocumentFolderDetails) As Boolean

      Dim retVal As Boolean
      Dim sqlCommand As String = "UPDATE Folders SET Folders.ParentID = @ParentID, Folders.Folder = @Folder, Folders.FolderDescription = @FolderDescription, SharedFolder = @SharedFolder, Folders.ModifiedBy = @ModifiedBy, Folders.ModifiedDate = @ModifiedDate" & _
                                 " WHERE Folders.FolderID = @FolderID"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        ' A ParentID of 0 is stored as NULL, the marker GetRootFolder searches for, so passing 0
        ' makes this folder the root.
        If (documentFolder.ParentID = 0) Then
          mcmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = DBNull.Value
        Else
          mcmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = documentFolder.ParentID
        End If
        mcmd.Parameters.Add("@Folder", OleDbType.VarChar).Value = documentFolder.FolderName
        ' The same rule as on insert applies: a Nothing description throws on Trim, and blank text
        ' is stored as NULL.
        If (documentFolder.FolderDescription.Trim.Length = 0) Then
          mcmd.Parameters.Add("@FolderDescription", OleDbType.VarChar).Value = DBNull.Value
        Else
          mcmd.Parameters.Add("@FolderDescription", OleDbType.VarChar).Value = documentFolder.FolderDescription
        End If
        mcmd.Parameters.Add("@SharedFolder", OleDbType.Boolean).Value = documentFolder.SharedFolder
        mcmd.Parameters.Add("@ModifiedBy", OleDbType.VarChar).Value = documentFolder.ModifiedBy
        mcmd.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = documentFolder.ModifiedDate
        ' FolderID is added last because its placeholder sits in the WHERE clause after every SET
        ' placeholder. Under positional binding, adding it earlier would shift each value into the
        ' wrong column.
        mcmd.Parameters.Add("@FolderID", OleDbType.Integer).Value = documentFolder.FolderID

        mcnMain.Open()

        retVal = Me.ExecuteNonQuery(mcmd) = 1

      End Using

      Return retVal
    End Function

    ''' <summary>
    ''' Returns the direct children of one folder, unsorted because the query has no ORDER BY;
    ''' grandchildren need further calls.
    ''' </summary>
    Public Overrides Function GetChildFolders(ByVal parentID As Integer) As List(Of DocumentFolderDetails)
      Dim retval As List(Of DocumentFolderDetails)
      Dim sqlCommand As String = "SELECT * FROM Folders WHERE ParentID = @ParentID"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = parentID

        mcnMain.Open()

        retval = Me.GetDocumentFolderCollectionFromReader(Me.ExecuteReader(mcmd))
      End Using

      Return retval

    End Function

    ''' <summary>
    ''' Returns children of parentID that have a security row whose role appears in UserRoles,
    ''' sorted by name. DISTINCT collapses the repeated rows the joins produce when several roles or
    ''' users match the same folder.
    ''' </summary>
    Public Overrides Function GetChildFoldersWithSecurity(ByVal parentID As Int32) As List(Of DocumentFolderDetails)
      Dim retval As List(Of DocumentFolderDetails)
      Dim sqlCommand As String = "SELECT DISTINCT Folders.* FROM (Folders INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID) INNER JOIN UserRoles ON " & _
                                "FolderSecurity.RoleID = UserRoles.RoleID WHERE Folders.ParentID = @ParentID ORDER BY Folders.Folder"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = parentID

        mcnMain.Open()

        retval = Me.GetDocumentFolderCollectionFromReader(Me.ExecuteReader(mcmd))
      End Using

      Return retval
    End Function

#End Region

#Region "Document Usage"

    ''' <summary>
    ''' Count over no matching rows yields 0, not DBNull, so a report that never ran returns 0 and
    ''' CInt does not fail.
    ''' </summary>
    Public Overrides Function GetTotalDocumentRuns(ByVal documentID As Int32) As Integer
      Dim retval As Integer
      Dim sqlCommand As String = "SELECT Count(DocumentID) AS CountOfDocumentID FROM DocumentUsage WHERE DocumentID = @DocumentID"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@DocumentID", OleDbType.Integer).Value = documentID

        mcnMain.Open()

        retval = CInt(Me.ExecuteScalar(mcmd))
      End Using

      Return retval
    End Function


    ''' <summary>
    ''' Counts usage rows of every report whose RunDate falls on the current local day.
    ''' </summary>
    Public Overrides Function GetDocumentsRunToday() As Integer

      Dim retval As Integer
      Dim todaysDate As String = Now.ToShortDateString
      Dim sqlCommand As String = ""

      ' Builds an Access date literal as year/month/day without zero padding, from the local
      ' clock. The range runs from midnight up to, but not including, the next midnight, so all
      ' of today's runs are counted.
      todaysDate = Now.Year & "/" & Now.Month & "/" & Now.Day
      ' Now.Date drops the time of day, and AddDays handles rollovers. On the last day of a month
      ' the upper bound moves to day 1 of the next month, and on the last day of the year to month
      ' 1 of the next year.
      Dim nextDay As Date = Now.Date.AddDays(1)
      ' The bounds are spliced into the SQL as #...# literals built only from digits and slashes
      ' of Date parts, so this command carries no parameters.
      sqlCommand = "SELECT Count([DocumentUsageID]) AS DocCount FROM DocumentUsage WHERE RunDate >= #" & todaysDate & "# And RunDate < #" & nextDay.Year & "/" & nextDay.Month & "/" & nextDay.Day & "#"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text


        mcnMain.Open()

        retval = CInt(Me.ExecuteScalar(mcmd))
      End Using

      Return retval
    End Function

    ''' <summary>
    ''' Max over no matching rows returns one row holding DBNull rather than no row, which is why
    ''' the result is checked for DBNull as well as Nothing.
    ''' </summary>
    Public Overrides Function GetLastDateRun(ByVal documentID As Int32) As Date

      Dim retval As Date
      Dim sqlCommand As String = "SELECT Max(RunDate) AS MaxOfRunDate FROM DocumentUsage WHERE DocumentID = @DocumentID ORDER BY Max(RunDate) DESC"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@DocumentID", OleDbType.Integer).Value = documentID

        mcnMain.Open()

        Dim obj As Object = Me.ExecuteScalar(mcmd)

        If Not obj Is Nothing AndAlso Not IsDBNull(obj) Then
          retval = CDate(obj)
        Else
          ' Assigning Nothing to a Date gives its default value, DateTime.MinValue. A report that
          ' never ran therefore comes back as that value instead of raising an error.
          retval = Nothing
        End If

      End Using

      Return retval

    End Function

    ''' <summary>
    ''' Lists individual runs of the report with each runner's name and email; the two optional IDs
    ''' choose one of three queries.
    ''' </summary>
    Public Overrides Function GetLastRunList(ByVal documentID As Int32, Optional ByVal userID As Int32 = 0, Optional ByVal roleID As Int32 = 0) As DataSet

      Dim sqlCommand As String
      Dim results As DataSet = New DataSet()

      ' userID alone restricts the runs to that user. This branch also joins Reports, so only runs
      ' whose DocumentID matches a ReportID are kept, and it sets no sort order.
      If userID > 0 AndAlso roleID = 0 Then
        sqlCommand = "SELECT Users.FirstName, Users.LastName, Users.Email, DocumentUsage.RunDate FROM (DocumentUsage INNER JOIN Users ON DocumentUsage.UserID = Users.UserID) " & _
                             "INNER JOIN Reports ON DocumentUsage.DocumentID = Reports.ReportID WHERE DocumentUsage.UserID = @UserID AND DocumentUsage.DocumentID = @DocumentID"
      ElseIf userID > 0 AndAlso roleID > 0 Then
        ' With both IDs positive, the role decides which users appear, through
        ' UserRoles.AssignedUserID, and runs are listed newest first; userID only selects this
        ' branch.
        sqlCommand = "SELECT Users.FirstName, Users.LastName, Users.Email, DocumentUsage.RunDate FROM Roles INNER JOIN ((Users INNER JOIN UserRoles ON Users.UserID = UserRoles.AssignedUserID) " & _
                                    "INNER JOIN DocumentUsage ON Users.UserID = DocumentUsage.UserID) ON Roles.RoleID = UserRoles.RoleID WHERE UserRoles.RoleID = @RoleID AND DocumentUsage.DocumentID = @DocumentID ORDER BY DocumentUsage.RunDate DESC"
      Else
        ' Every other combination, such as userID 0 with or without a roleID, lists all users'
        ' runs of the report, newest first.
        sqlCommand = "SELECT Users.FirstName, Users.LastName, Users.Email, DocumentUsage.RunDate FROM DocumentUsage INNER JOIN Users ON DocumentUsage.UserID = Users.UserID " & _
                                   "WHERE DocumentID = @DocumentID ORDER BY DocumentUsage.RunDate DESC"
      End If

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        ' These branches mirror the SQL branches above, so each query gets exactly as many values
        ' as it has placeholders. @UserID or @RoleID goes in before @DocumentID because each WHERE
        ' clause names them in that order.
        If userID > 0 And roleID = 0 Then
          mcmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
        ElseIf userID > 0 AndAlso roleID > 0 Then
          mcmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID
        End If

        mcmd.Parameters.Add("@DocumentID", OleDbType.Integer).Value = documentID

        mcnMain.Open()

        Dim da As OleDbDataAdapter = New OleDbDataAdapter(mcmd)
        da.Fill(results)

      End Using

      Return results
    End Function

    ''' <summary>
    ''' Summarizes one row per user, with the number of runs and the latest run, sorted by run count
    ''' and then recency. A user with 5 runs is listed before one with 3, and two users with 3 runs
    ''' each are ordered by whose last run is newer.
    ''' </summary>
    Public Overrides Function GetDocumentUserList(ByVal documentID As Int32, Optional ByVal userID As Int32 = 0, Optional ByVal roleID As Int32 = 0) As DataSet

      Dim sqlCommand As String
      Dim results As DataSet = New DataSet()


      ' The three branches follow the same rules as in GetLastRunList: user only, role when both
      ' IDs are positive, otherwise all users of the report.
      If userID > 0 AndAlso roleID = 0 Then
        sqlCommand = "SELECT Users.FirstName, Users.LastName, Users.Email, Count(RunDate) AS CountOfRunDate, Max(RunDate) AS MaxOfRunDate FROM DocumentUsage INNER JOIN Users ON " & _
                                     "DocumentUsage.UserID = Users.UserID WHERE DocumentUsage.UserID = @UserID AND DocumentUsage.DocumentID = @DocumentID GROUP BY Users.FirstName, Users.LastName, Users.Email ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC "
      ElseIf userID > 0 AndAlso roleID > 0 Then
        sqlCommand = "SELECT Users.FirstName, Users.LastName, Users.Email, Count(RunDate) AS CountOfRunDate, Max(RunDate) AS MaxOfRunDate FROM Roles INNER JOIN ((Users INNER JOIN " & _
                                    "UserRoles ON Users.UserID = UserRoles.AssignedUserID) INNER JOIN DocumentUsage ON Users.UserID = DocumentUsage.UserID) ON Roles.RoleID = UserRoles.RoleID WHERE UserRoles.RoleID = @RoleID AND DocumentUsage.DocumentID = @DocumentID GROUP BY Users.FirstName, Users.LastName, Users.Email ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC "
      Else
        sqlCommand = "SELECT Users.FirstName, Users.LastName, Users.Email, Count(RunDate) AS CountOfRunDate, Max(RunDate) AS MaxOfRunDate FROM DocumentUsage INNER JOIN Users ON " & _
                                  "DocumentUsage.UserID = Users.UserID WHERE DocumentID = @DocumentID GROUP BY Users.FirstName, Users.LastName, Users.Email ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC"
      End If


      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        ' The parameters are added in the same branch order and placeholder order as the queries
        ' above.
        If userID > 0 And roleID = 0 Then
          mcmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
        ElseIf userID > 0 AndAlso roleID > 0 Then
          mcmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID
        End If

        mcmd.Parameters.Add("@DocumentID", OleDbType.Integer).Value = documentID

        mcnMain.Open()

        Dim da As OleDbDataAdapter = New OleDbDataAdapter(mcmd)
        da.Fill(results)

      End Using

      Return results
    End Function

    ''' <summary>
    ''' Summarizes one user's activity per report: title, type, run count and latest run, most-run
    ''' first. Grouping also on DocumentID keeps two reports that share a title and type in separate
    ''' rows.
    ''' </summary>
    Public Overrides Function GetDocumentsByUser(ByVal userID As Int32) As DataSet
      Dim sqlCommand As String = "SELECT Reports.Title, Reports.ReportType, Count(DocumentUsage.RunDate) AS CountOfRunDate, Max(DocumentUsage.RunDate) AS MaxOfRunDate FROM " & _
                                "DocumentUsage INNER JOIN Reports ON DocumentUsage.DocumentID = Reports.ReportID WHERE DocumentUsage.UserID = @UserID GROUP BY DocumentUsage.DocumentID, " & _
                                "Reports.Title, Reports.ReportType ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC"
      Dim results As DataSet = New DataSet()

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

        mcnMain.Open()

        Dim da As OleDbDataAdapter = New OleDbDataAdapter(mcmd)
        da.Fill(results)

      End Using

      Return results
    End Function

    ''' <summary>
    ''' Lists every run by the user, newest first, with the report's title and type. No row limit is
    ''' applied, so the full history is returned.
    ''' </summary>
    Public Overrides Function GetLastDocumentsRun(ByVal userID As Int32) As DataSet

      Dim sqlCommand As String = "SELECT DocumentUsage.RunDate, Reports.Title, Reports.ReportType FROM DocumentUsage INNER JOIN Reports ON DocumentUsage.DocumentID = " & _
                                 "Reports.ReportID WHERE DocumentUsage.UserID = @UserID ORDER BY DocumentUsage.RunDate DESC"
      Dim results As DataSet = New DataSet()

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

        mcnMain.Open()

        Dim da As OleDbDataAdapter = New OleDbDataAdapter(mcmd)
        da.Fill(results)

      End Using

      Return results
    End Function

    ''' <summary>
    ''' Ranks reports by how often they ran across all users, breaking ties by the most recent run.
    ''' </summary>
    Public Overrides Function GetTopDocuments(ByVal userID As Int32) As DataSet
      Dim sqlCommand As String
      Dim results As DataSet = New DataSet()

      ' userID 0 ranks every report. A positive userID keeps only reports whose FolderID is
      ' granted to one of that user's roles, though the counts still include runs by all users.
      If userID = 0 Then
        sqlCommand = "SELECT DocumentUsage.DocumentID, Reports.Title, Reports.ReportType, Count(DocumentUsage.RunDate) AS CountOfRunDate, Max(DocumentUsage.RunDate) AS MaxOfRunDate " & _
                              "FROM DocumentUsage INNER JOIN Reports ON DocumentUsage.DocumentID = Reports.ReportID GROUP BY DocumentUsage.DocumentID, Reports.Title, " & _
                              "Reports.ReportType ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC"
      Else
        sqlCommand = "SELECT DocumentUsage.DocumentID, Reports.Title, Reports.ReportType, Count(DocumentUsage.RunDate) AS CountOfRunDate, Max(DocumentUsage.RunDate) AS MaxOfRunDate " & _
                              "FROM DocumentUsage INNER JOIN Reports ON DocumentUsage.DocumentID = Reports.ReportID WHERE Reports.FolderID IN (SELECT FolderSecurity.FolderID FROM (Roles INNER JOIN FolderSecurity On Roles.RoleID = FolderSecurity.RoleID) " & _
                              "INNER JOIN UserRoles On Roles.RoleID = UserRoles.RoleID WHERE UserRoles.UserID = @UserID) GROUP BY DocumentUsage.DocumentID, Reports.Title, " & _
                              "Reports.ReportType ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC"
      End If

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        ' @UserID is added only for the filtered query, since the unfiltered one has no
        ' placeholder to bind.
        If userID > 0 Then
          mcmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID
        End If

        mcnMain.Open()

        Dim da As OleDbDataAdapter = New OleDbDataAdapter(mcmd)
        da.Fill(results)

      End Using

      Return results
    End Function

    Public Overrides Function InsertDocumentUsage(ByVal documentUsage As DocumentUsageDetails) As Int32
      Dim sqlCommand As String = "INSERT INTO DocumentUsage(DocumentID, UserID, RunDate) VALUES (@DocumentID, @UserID, @RunDate)"
      Dim retVal As Int32

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@DocumentID", OleDbType.Integer).Value = documentUsage.DocumentID
        mcmd.Parameters.Add("@UserID", OleDbType.Integer).Value = documentUsage.UserID
        ' RunDate is stored exactly as supplied, time included, so GetDocumentsRunToday and
        ' GetLastDateRun work on the caller's timestamp rather than the moment of insertion.
        mcmd.Parameters.Add("@RunDate", OleDbType.Date).Value = documentUsage.RunDate

        mcnMain.Open()

        Me.ExecuteNonQuery(mcmd)

        'Pull back the identity that was just inserted
        ' Create the command object for the @@IDENTITY
        ' query, using the same connection
        Dim mobjCommand As _
                   OleDbCommand = New OleDbCommand("SELECT @@IDENTITY", mcnMain)

        ' Retrieve the generated key value by executing the
        ' command as a scalar query
        retVal = CInt(mobjCommand.ExecuteScalar())

      End Using

      Return retVal
    End Function

    ''' <summary>
    ''' Removes all usage rows for the report. True when at least one row was deleted, and
    ''' False for a report that never ran.
    ''' </summary>
    Public Overrides Function DeleteDocumentUsageByDocID(ByVal documentID As Int32) As Boolean
      Dim retVal As Boolean
      Dim sqlCommand As String = "DELETE FROM DocumentUsage WHERE DocumentID = @DocumentID"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@DocumentID", OleDbType.Integer).Value = documentID

        mcnMain.Open()

        retVal = Me.ExecuteNonQuery(mcmd) > 0
      End Using

      Return retVal
    End Function

#End Region

#Region "Dynamic Parameters"

    ''' <summary>
    ''' Finds a report's dynamic parameter by report and name, returning Nothing when none matches.
    ''' ReportID is added before ParameterName to follow their placeholder order. Access compares
    ''' text case-insensitively by default, so "Region" also matches "region".
    ''' </summary>
    Public Overrides Function GetDynameParameterByReportIDAndParameterName(ByVal reportID As Int32, ByVal parameterName As String) As DynamicParameterDetails

      Dim retVal As DynamicParameterDetails
      Dim sqlCommand As String = "SELECT * FROM DynamicParameters WHERE ReportID = @ReportID And ParameterName = @ParameterName"

      Using mcnMain As OleDbConnection = New OleDbConnection(ConnectionString)
        Dim mcmd As OleDbCommand = New OleDbCommand(sqlCommand, mcnMain)
        mcmd.CommandType = CommandType.Text

        mcmd.Parameters.Add("@ReportID", OleDbType.Integer).Value = reportID
        mcmd.Parameters.Add("@ParameterName", OleDbType.VarChar).Value = parameterName

        mcnMain.Open()

        ' If several rows share the same report and name, SingleRow means only the first row read
        ' is turned into the result.
        Dim dr As IDataReader = Me.ExecuteReader(mcmd, CommandBehavior.SingleRow)

        If dr.Read() Then
          retVal = Me.GetDynamicParameterFromReader(dr)
        Else
          retVal = Nothing
        End If

      End Using

      Return retVal
    End Function

#End Region

  End Class
End Namespace
