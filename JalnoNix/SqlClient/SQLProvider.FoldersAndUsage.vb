' Reads and writes folder records, folder security, document usage history and dynamic report
' parameters in a SQL Server database, as the SQL Server side of the provider's overridable data
' methods. Each method opens its own connection from ConnectionString inside a Using block and
' builds a parameterized text command. It runs that command through the inherited ExecuteReader,
' ExecuteNonQuery or ExecuteScalar, or fills a DataSet with a SqlDataAdapter. Reader rows are
' turned into detail objects by the FromReader helpers. Methods share no state apart from the
' connection string, so they can be called in any order. The two insert methods read @@IDENTITY on
' the same open connection to return the new key.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient

Imports Dorveno.Objects

#End Region

Namespace SqlClient
    Partial Public Class SQLProvider
        Inherits RSProvider


        ''' <summary>
        ''' Returns every folder, sorted by name only, so the list is flat: children are not grouped
        ''' under their parents. The reader goes straight to the collection helper while the
        ''' connection is still open, because the Using block closes the connection as the Return
        ''' leaves it.
        ''' </summary>
        Public Overrides Function GetFolders() As List(Of DocumentFolderDetails)
            Dim query As String = "SELECT * FROM Folders ORDER BY Folder"
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text
                connection.Open()

                Return GetDocumentFolderCollectionFromReader(Me.ExecuteReader(command))
            End Using
        End Function



        ''' <summary>
        ''' Lists the folders that the given role has a FolderSecurity row for. DISTINCT keeps a
        ''' folder to one entry even if the role has several security rows for it. Sorting by
        ''' ParentID and then by name keeps siblings together, with folders that share a parent
        ''' listed alphabetically.
        ''' </summary>
        Public Overrides Function GetFoldersByRoleID(ByVal roleID As Integer) As List(Of DocumentFolderDetails)
            Dim query As String = "SELECT DISTINCT Folders.* " & _
                                    "FROM Folders INNER JOIN FolderSecurity " & _
                                    "ON Folders.FolderID = FolderSecurity.FolderID " & _
                                    "WHERE FolderSecurity.RoleID = @RoleID " & _
                                    "ORDER BY Folders.ParentID, Folders.Folder"
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text

                command.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

                connection.Open()

                Return GetDocumentFolderCollectionFromReader(Me.ExecuteReader(command))
            End Using
        End Function

        ''' <summary>
        ''' Returns the same rows as GetFolders, but as an untyped DataSet for binding. Fill places
        ''' them in a single table, which gets the adapter's default name "Table" because no table
        ''' name is given.
        ''' </summary>
        Public Overrides Function GetFoldersDS() As DataSet
            Dim query As String = "SELECT * FROM Folders ORDER BY Folder"
            Dim docFolders As New DataSet
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text

                connection.Open()
                Dim da As New SqlDataAdapter(command)
                da.Fill(docFolders)

                Return docFolders
            End Using
        End Function

        ''' <summary>
        ''' Finds the top of the folder tree, which is the folder whose ParentID is NULL.
        ''' InsertDocumentFolder and UpdateDocumentFolder produce that NULL when ParentID is left at
        ''' its default. If several rows match, the first row the server sends back is used, and
        ''' with no ORDER BY that choice is not fixed. Returns Nothing when no root exists.
        ''' </summary>
        Public Overrides Function GetRootFolder() As DocumentFolderDetails
            Dim query As String = "SELECT * FROM Folders WHERE ParentID IS NULL"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                connection.Open()

                ' SingleRow tells the provider that at most one row is wanted, so only the first
                ' match is read.
                Dim rdr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If rdr.Read() Then
                    Return GetDocumentFolderFromReader(rdr)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Returns the first folder flagged SharedFolder = 1, or Nothing if none is flagged. No
        ''' ORDER BY is given, so when several folders carry the flag, which one comes back is up to
        ''' the server.
        ''' </summary>
        Public Overrides Function GetSharedFolder() As DocumentFolderDetails
            Dim query As String = "SELECT * FROM Folders WHERE SharedFolder = 1"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                connection.Open()

                Dim rdr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If rdr.Read() Then
                    Return GetDocumentFolderFromReader(rdr)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Looks up one folder by its key. A missing ID gives Nothing rather than an exception, so
        ''' callers must check the result before using it.
        ''' </summary>
        Public Overrides Function GetFolderByID(ByVal folderID As Integer) As DocumentFolderDetails
            Dim query As String = "SELECT * FROM Folders WHERE FolderID = @FolderID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID

                connection.Open()

                Dim rdr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If rdr.Read() Then
                    Return GetDocumentFolderFromReader(rdr)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Matches FolderID, not ParentID, against the argument. Passing a child folder's ParentID
        ''' therefore returns the parent folder itself. For example, a child with ParentID 4 yields
        ''' the folder whose FolderID is 4. Returns Nothing if no folder has that ID.
        ''' </summary>
        Public Overrides Function GetFolderByParentID(ByVal parentID As Integer) As DocumentFolderDetails
            Dim query As String = "SELECT * FROM Folders WHERE FolderID = @ParentID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                command.Parameters.Add("@ParentID", SqlDbType.Int).Value = parentID

                connection.Open()

                Dim rdr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If rdr.Read() Then
                    Return GetDocumentFolderFromReader(rdr)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Fetches only the key column, since the test is whether any row comes back at all, not
        ''' what the row holds.
        ''' </summary>
        Public Overrides Function DoesFolderExist(ByVal folderID As Integer) As Boolean
            Dim query As String = "SELECT FolderID FROM Folders WHERE FolderID = @FolderID"
            Dim exists As Boolean = False
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID

                connection.Open()

                Dim rdr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If (rdr.Read()) Then
                    exists = True
                End If

                Return exists
            End Using
        End Function

        ''' <summary>
        ''' True when at least one of the user's roles has a FolderSecurity row for the folder. For
        ''' example, a user in roles 2 and 3 that both grant folder 9 produces one row after
        ''' DISTINCT, and the result is True. A user with no roles, or no matching grant, gets
        ''' False.
        ''' </summary>
        Public Overrides Function IsAuthorizedFolder(ByVal folderID As Integer, ByVal userID As Integer) As Boolean
            Dim query As String = "SELECT DISTINCT UserRoles.UserID, FolderSecurity.FolderID " & _
                                "FROM UserRoles INNER JOIN FolderSecurity ON UserRoles.RoleID = FolderSecurity.RoleID " & _
                                "WHERE UserRoles.UserID = @UserID AND FolderSecurity.FolderID = @FolderID"
            Dim exists As Boolean = False
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID

                connection.Open()

                Dim rdr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If (rdr.Read()) Then
                    exists = True
                End If

                Return exists
            End Using
        End Function

        ''' <summary>
        ''' Adds a folder and returns the identity value the database assigned to it. The returned
        ''' Object from ExecuteScalar is converted implicitly to Integer on return.
        ''' </summary>
        Public Overrides Function InsertDocumentFolder(ByVal documentFolder As DocumentFolderDetails) As Integer
            Dim query As String = "INSERT INTO Folders " & _
                                  "(ParentID, Folder, FolderDescription, SharedFolder, ModifiedBy, ModifiedDate) " & _
                                  "VALUES " & _
                                  "(@ParentID, @Folder, @FolderDescription, @SharedFolder, @ModifiedBy, @ModifiedDate)"
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                ' A ParentID equal to its type's default (Nothing, which is 0 for an Integer) is
                ' stored as NULL. This makes the new folder a root that GetRootFolder can find.
                If (documentFolder.ParentID = Nothing) Then
                    command.Parameters.Add("@ParentID", SqlDbType.Int).Value = System.DBNull.Value
                Else
                    command.Parameters.Add("@ParentID", SqlDbType.Int).Value = documentFolder.ParentID
                End If
                command.Parameters.Add("@Folder", SqlDbType.VarChar).Value = documentFolder.FolderName
                ' FolderDescription must not be Nothing, or Trim throws. A blank or
                ' whitespace-only description such as "   " is stored as NULL. Any other text is
                ' stored exactly as given, without trimming: " Notes " stays " Notes ".
                If (documentFolder.FolderDescription.Trim.Length = 0) Then
                    command.Parameters.Add("@FolderDescription", SqlDbType.VarChar).Value = System.DBNull.Value
                Else
                    command.Parameters.Add("@FolderDescription", SqlDbType.VarChar).Value = documentFolder.FolderDescription
                End If

                command.Parameters.Add("@SharedFolder", SqlDbType.Bit).Value = documentFolder.SharedFolder
                command.Parameters.Add("@ModifiedBy", SqlDbType.VarChar).Value = documentFolder.ModifiedBy
                command.Parameters.Add("@ModifiedDate", SqlDbType.DateTime).Value = documentFolder.ModifiedDate

                connection.Open()
                Me.ExecuteNonQuery(command)

                ' This must run on the same connection, while it is still open and after the
                ' insert. @@IDENTITY is scoped to the database session, so a new connection would
                ' not see the key the insert just generated.
                Dim cmdIdentity As New SqlCommand("SELECT @@IDENTITY", connection)
                Return cmdIdentity.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' Returns True only when exactly one row was removed. A nonexistent ID removes 0 rows and
        ''' gives False.
        ''' </summary>
        Public Overrides Function DeleteDocumentFolderByID(ByVal documentFolderID As Integer) As Boolean
            Dim query As String = "DELETE FROM Folders WHERE FolderID = @FolderID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = documentFolderID
                connection.Open()
                Dim rowsAffected As Integer = Me.ExecuteNonQuery(command)
                Return rowsAffected = 1
            End Using
        End Function

        Public Overrides Function UpdateDocumentFolder(ByVal documentFolder As DocumentFolderDetails) As Boolean
            Dim query As String = "UPDATE Folders " & _
                                  "SET Folders.ParentID = @ParentID, " & _
                                  "Folders.Folder = @Folder, " & _
                                  "Folders.FolderDescription = @FolderDescription, " & _
                                  "SharedFolder = @SharedFolder, " & _
                                  "Folders.ModifiedBy = @ModifiedBy, " & _
                                  "Folders.ModifiedDate = @ModifiedDate " & _
                                  "WHERE Folders.FolderID = @FolderID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                command.Parameters.Add("@FolderID", SqlDbType.Int).Value = documentFolder.FolderID
                If (documentFolder.ParentID = Nothing) Then
                    command.Parameters.Add("@ParentID", SqlDbType.Int).Value = System.DBNull.Value
                Else
                    command.Parameters.Add("@ParentID", SqlDbType.Int).Value = documentFolder.ParentID
                End If
                command.Parameters.Add("@Folder", SqlDbType.VarChar).Value = documentFolder.FolderName
                If (documentFolder.FolderDescription.Trim.Length = 0) Then
                    command.Parameters.Add("@FolderDescription", SqlDbType.VarChar).Value = System.DBNull.Value
                Else
                    command.Parameters.Add("@FolderDescription", SqlDbType.VarChar).Value = documentFolder.FolderDescription
                End If
                command.Parameters.Add("@SharedFolder", SqlDbType.Bit).Value = documentFolder.SharedFolder
                command.Parameters.Add("@ModifiedBy", SqlDbType.VarChar).Value = documentFolder.ModifiedBy
                command.Parameters.Add("@ModifiedDate", SqlDbType.DateTime).Value = documentFolder.ModifiedDate
                connection.Open()
                Dim rowsAffected As Integer = Me.ExecuteNonQuery(command)
                Return rowsAffected = 1
            End Using
        End Function

        ''' <summary>
        ''' Lists the direct children of a folder, in the order the server returns them, because
        ''' there is no ORDER BY. Passing 0 does not return the root: roots hold NULL in ParentID,
        ''' and "= NULL" is never true in SQL.
        ''' </summary>
        Public Overrides Function GetChildFolders(ByVal parentID As Integer) As List(Of DocumentFolderDetails)
            Dim query As String = "SELECT * FROM Folders WHERE ParentID = @ParentID"
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@ParentID", SqlDbType.Int).Value = parentID
                connection.Open()
                Dim rdr As IDataReader = Me.ExecuteReader(command)
                Return GetDocumentFolderCollectionFromReader(rdr)
            End Using
        End Function

        ''' <summary>
        ''' Returns the children of a folder that appear in FolderSecurity for a role with at least
        ''' one UserRoles row, sorted by name. No user or role is supplied, so the result is the
        ''' same for every caller. DISTINCT collapses the duplicate rows the joins produce when
        ''' several roles or users reach the same folder.
        ''' </summary>
        Public Overrides Function GetChildFoldersWithSecurity(ByVal parentID As Integer) As List(Of DocumentFolderDetails)
            Dim query As String = "SELECT DISTINCT Folders.* " & _
                                    "FROM (Folders INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID) INNER JOIN UserRoles ON FolderSecurity.RoleID = UserRoles.RoleID " & _
                                    "WHERE Folders.ParentID = @ParentID ORDER BY Folders.Folder"
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@ParentID", SqlDbType.Int).Value = parentID
                connection.Open()
                Dim rdr As IDataReader = Me.ExecuteReader(command)
                Return GetDocumentFolderCollectionFromReader(rdr)
            End Using
        End Function

        ''' <summary>
        ''' Counts the usage rows recorded for the document. COUNT always returns exactly one row,
        ''' so the loop runs once. A document that was never run yields 0, for example, and one with
        ''' three usage rows yields 3. The DBNull check is a guard only, because COUNT never returns
        ''' NULL.
        ''' </summary>
        Public Overrides Function GetTotalDocumentRuns(ByVal documentID As Integer) As Integer
            Dim query As String = "SELECT Count(DocumentID) AS CountOfDocumentID " & _
                                    "FROM DocumentUsage WHERE DocumentID = @DocumentID"
            Dim runs As Integer
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text
                command.Parameters.Add("@DocumentID", SqlDbType.Int).Value = documentID
                connection.Open()
                Dim rdr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
                runs = 0
                While rdr.Read()
                    If Not IsDBNull(rdr("CountOfDocumentID")) Then
                        runs = CInt(rdr("CountOfDocumentID"))
                    End If
                End While
            End Using
            Return runs
        End Function

        Public Overrides Function GetDocumentsRunToday() As Integer
            ' "Today" is measured on this process's local clock. The window includes midnight
            ' and runs up to, but not including, the next midnight. For a call at 14:30 the
            ' window is 00:00:00 of that day up to 00:00:00 of the next day.
            Dim dateParameter As Date = Now.Date
            ' The query is built from concatenated literals. The result is a fixed string with no
            ' user input in it, and the dates are passed as parameters.
            Dim query As String = ""
            ' Assigning Nothing to an Integer sets it to 0.
            Dim documentsRan As Integer = Nothing
            query = "SELECT Count(" + "[" + "DocumentUsageID" + "]" + ") AS DocCount " + "FROM DocumentUsage" + " WHERE RunDate >= @StartDate And RunDate < @EndDate"
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@StartDate", SqlDbType.DateTime).Value = dateParameter
                command.Parameters.Add("@EndDate", SqlDbType.DateTime).Value = dateParameter.AddDays(1)
                connection.Open()
                ' COUNT returns a number even when no rows match, so the result converts to 0
                ' rather than failing. The Object from ExecuteScalar is converted implicitly to
                ' Integer.
                documentsRan = ExecuteScalar(command)
            End Using
            Return documentsRan
        End Function

        Public Overrides Function GetLastRunList(ByVal documentID As Integer, Optional ByVal userID As Integer = Nothing, Optional ByVal roleID As Integer = Nothing) As System.Data.DataSet
            Dim query As String
            If userID > 0 AndAlso roleID = 0 Then
                query = "SELECT Users.FirstName, Users.LastName, Users.Email, DocumentUsage.RunDate " & _
                                  "FROM (DocumentUsage INNER JOIN Users ON DocumentUsage.UserID = Users.UserID) INNER JOIN Reports ON DocumentUsage.DocumentID = Reports.ReportID " & _
                                  "WHERE DocumentUsage.UserID = @UserID AND DocumentUsage.DocumentID = @DocumentID"
            ElseIf userID > 0 AndAlso roleID > 0 Then
                query = "SELECT Users.FirstName, Users.LastName, Users.Email, DocumentUsage.RunDate " & _
                                    "FROM Roles INNER JOIN ((Users INNER JOIN UserRoles ON Users.UserID = UserRoles.AssignedUserID) INNER JOIN DocumentUsage ON Users.UserID = DocumentUsage.UserID) ON Roles.RoleID = UserRoles.RoleID " & _
                                    "WHERE UserRoles.RoleID = @roleID AND DocumentUsage.DocumentID = @DocumentID ORDER BY DocumentUsage.RunDate DESC"
            Else
                query = "SELECT Users.FirstName, Users.LastName, Users.Email, DocumentUsage.RunDate " & _
                                  "FROM DocumentUsage INNER JOIN Users ON DocumentUsage.UserID = Users.UserID " & _
                                  "WHERE DocumentID = @DocumentID ORDER BY DocumentUsage.RunDate DESC"
            End If

            Dim docList As New DataSet
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text
                ' This mirrors the query choice above, so each query gets exactly the parameters
                ' it names. "roleID = Nothing" is the same test as roleID = 0 for an Integer. When
                ' userID is 0 or less, neither branch adds a parameter, which matches the third
                ' query, which only uses @DocumentID.
                If userID > 0 And roleID = Nothing Then
                    command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                ElseIf userID > 0 AndAlso roleID > 0 Then
                    command.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID
                End If
                command.Parameters.Add("@DocumentID", SqlDbType.Int).Value = documentID
                connection.Open()
                Dim da As New SqlDataAdapter(command)
                da.Fill(docList)
            End Using
            Return docList
        End Function

        ''' <summary>
        ''' Summarises a document's usage per user: one row per name and email, with a run count and
        ''' the latest run date. The busiest user comes first, and ties are broken by the most
        ''' recent run. The userID and roleID choices are the same three as in GetLastRunList. Rows
        ''' are grouped by name and email, not by UserID, so two users with identical names and
        ''' email land in one row.
        ''' </summary>
        Public Overrides Function GetDocumentUserList(ByVal documentID As Integer, Optional ByVal userID As Integer = Nothing, Optional ByVal roleID As Integer = Nothing) As System.Data.DataSet
            Dim query As String
            If userID > 0 AndAlso roleID = 0 Then
                query = "SELECT Users.FirstName, Users.LastName, Users.Email, Count(RunDate) AS CountOfRunDate, Max(RunDate) AS MaxOfRunDate " & _
                            "FROM DocumentUsage INNER JOIN Users ON DocumentUsage.UserID = Users.UserID " & _
                            "WHERE DocumentUsage.UserID = @UserID AND DocumentUsage.DocumentID = @DocumentID GROUP BY Users.FirstName, Users.LastName, Users.Email " & _
                            "ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC "
            ElseIf userID > 0 AndAlso roleID > 0 Then
                query = "SELECT Users.FirstName, Users.LastName, Users.Email, Count(RunDate) AS CountOfRunDate, Max(RunDate) AS MaxOfRunDate " & _
                            "FROM Roles INNER JOIN ((Users INNER JOIN UserRoles ON Users.UserID = UserRoles.AssignedUserID) INNER JOIN DocumentUsage ON Users.UserID = DocumentUsage.UserID) ON Roles.RoleID = UserRoles.RoleID " & _
                            "WHERE UserRoles.RoleID = @RoleID AND DocumentUsage.DocumentID = @DocumentID GROUP BY Users.FirstName, Users.LastName, Users.Email " & _
                            "ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC "
            Else
                query = "SELECT Users.FirstName, Users.LastName, Users.Email, Count(RunDate) AS CountOfRunDate, Max(RunDate) AS MaxOfRunDate " & _
                            "FROM DocumentUsage INNER JOIN Users ON DocumentUsage.UserID = Users.UserID " & _
                            "WHERE DocumentID = @DocumentID " & _
                            "GROUP BY Users.FirstName, Users.LastName, Users.Email " & _
                            "ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC"
            End If

            Dim docList As New DataSet
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text
                ' Adds only the parameters the chosen query uses, with the same conditions as the
                ' query choice above.
                If userID > 0 AndAlso roleID = 0 Then
                    command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                ElseIf userID > 0 AndAlso roleID > 0 Then
                    command.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID
                End If
                command.Parameters.Add("@DocumentID", SqlDbType.Int).Value = documentID
                connection.Open()
                Dim da As New SqlDataAdapter(command)
                da.Fill(docList)
            End Using
            Return docList
        End Function

        ''' <summary>
        ''' One row per document the user has run, with its title, type, run count and latest run
        ''' date. The most-run document comes first. Grouping also by DocumentID keeps two reports
        ''' that share a title and type as separate rows.
        ''' </summary>
        Public Overrides Function GetDocumentsByUser(ByVal userID As Integer) As System.Data.DataSet
            Dim query As String = "SELECT Reports.Title, Reports.ReportType, Count(DocumentUsage.RunDate) AS CountOfRunDate, Max(DocumentUsage.RunDate) AS MaxOfRunDate " & _
                                    "FROM DocumentUsage INNER JOIN Reports ON DocumentUsage.DocumentID = Reports.ReportID " & _
                                    "WHERE DocumentUsage.UserID = @UserID " & _
                                    "GROUP BY DocumentUsage.DocumentID, Reports.Title, Reports.ReportType " & _
                                    "ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC"
            Dim docList As New DataSet
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                connection.Open()
                Dim da As New SqlDataAdapter(command)
                da.Fill(docList)
            End Using
            Return docList
        End Function

        ''' <summary>
        ''' Returns every run by the user, newest first, with no limit on the number of rows. A user
        ''' with no runs gets a DataSet whose single table is empty.
        ''' </summary>
        Public Overrides Function GetLastDocumentsRun(ByVal userID As Integer) As System.Data.DataSet
            Dim query As String = "SELECT DocumentUsage.RunDate, Reports.Title, Reports.ReportType " & _
                                    "FROM DocumentUsage INNER JOIN Reports ON DocumentUsage.DocumentID = Reports.ReportID " & _
                                    "WHERE DocumentUsage.UserID = @UserID " & _
                                    "ORDER BY DocumentUsage.RunDate DESC"

            Dim docList As New DataSet
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                connection.Open()
                Dim da As New SqlDataAdapter(command)
                da.Fill(docList)
            End Using
            Return docList
        End Function

        ''' <summary>
        ''' Returns the most recent run date of the document. MAX yields one row, which is NULL when
        ''' the document was never run. In that case the method returns Nothing, which for a Date is
        ''' its minimum value (0001-01-01), not a null reference. The ORDER BY has no effect on a
        ''' single aggregate row.
        ''' </summary>
        Public Overrides Function GetLastDateRun(ByVal documentID As Integer) As Date
            Dim query As String = "SELECT Max(RunDate) AS MaxOfRunDate " & _
                                    "FROM DocumentUsage WHERE DocumentID = @DocumentID " & _
                                    "ORDER BY Max(RunDate) DESC"
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@DocumentID", SqlDbType.Int).Value = documentID
                connection.Open()
                Dim result As Object = Me.ExecuteScalar(command)
                If (Not result Is Nothing) AndAlso (Not IsDBNull(result)) Then
                    Return CDate(result)
                Else : Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Ranks documents by run count and then by latest run. A userID of 0 ranks every document
        ''' in the usage table. Any other value keeps only reports whose FolderID appears in a
        ''' FolderSecurity row for one of that user's roles. For example, a user whose only role
        ''' grants folders 3 and 8 sees only reports filed in those two folders.
        ''' </summary>
        Public Overrides Function GetTopDocuments(ByVal userID As Integer) As System.Data.DataSet
            Dim query As String

            If userID = 0 Then
                query = "SELECT DocumentUsage.DocumentID, Reports.Title, Reports.ReportType, Count(DocumentUsage.RunDate) AS CountOfRunDate, Max(DocumentUsage.RunDate) AS MaxOfRunDate " & _
                                        "FROM DocumentUsage INNER JOIN Reports ON DocumentUsage.DocumentID = Reports.ReportID " & _
                                        "GROUP BY DocumentUsage.DocumentID, Reports.Title, Reports.ReportType " & _
                                        "ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC"
            Else
                query = "SELECT DocumentUsage.DocumentID, Reports.Title, Reports.ReportType, Count(DocumentUsage.RunDate) AS CountOfRunDate, Max(DocumentUsage.RunDate) AS MaxOfRunDate " & _
                                        "FROM DocumentUsage INNER JOIN Reports ON DocumentUsage.DocumentID = Reports.ReportID WHERE Reports.FolderID IN (SELECT FolderSecurity.FolderID FROM (Roles INNER JOIN FolderSecurity On Roles.RoleID = FolderSecurity.RoleID) INNER JOIN UserRoles On Roles.RoleID = UserRoles.RoleID " & _
                                        "WHERE UserRoles.UserID = @UserID) GROUP BY DocumentUsage.DocumentID, Reports.Title, Reports.ReportType " & _
                                        "ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC"
            End If

            Dim docList As New DataSet
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text
                ' @UserID is added only for positive IDs, so callers are expected to pass either 0
                ' or a positive user ID.
                If userID > 0 Then
                    command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
                End If
                connection.Open()
                Dim da As New SqlDataAdapter(command)
                da.Fill(docList)
            End Using
            Return docList
        End Function

        ''' <summary>
        ''' Records one run of a document by a user, with the run time taken from the details
        ''' object. Returns the new row's identity, read the same way and for the same reason as in
        ''' InsertDocumentFolder: on this still-open connection.
        ''' </summary>
        Public Overrides Function InsertDocumentUsage(ByVal documentUsage As DocumentUsageDetails) As Integer
            Dim query As String = "INSERT INTO DocumentUsage(DocumentID, UserID, RunDate) " & _
                                  "VALUES " & _
                                  "(@DocumentID, @UserID, @RunDate)"
            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                command.Parameters.Add("@DocumentID", SqlDbType.Int).Value = documentUsage.DocumentID
                command.Parameters.Add("@UserID", SqlDbType.Int).Value = documentUsage.UserID
                command.Parameters.Add("@RunDate", SqlDbType.DateTime).Value = documentUsage.RunDate

                connection.Open()
                Me.ExecuteNonQuery(command)

                Dim cmdIdentity As New SqlCommand("SELECT @@IDENTITY", connection)
                Return cmdIdentity.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' Removes the whole usage history of a document. Any number of rows may go, so the result
        ''' is True when at least one was deleted. A document with no history returns False even
        ''' though nothing failed.
        ''' </summary>
        Public Overrides Function DeleteDocumentUsageByDocID(ByVal documentID As Integer) As Boolean
            Dim query As String = "DELETE FROM DocumentUsage WHERE DocumentID = @DocumentID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                command.Parameters.Add("@DocumentID", SqlDbType.Int).Value = documentID
                connection.Open()
                Dim rowsAffected As Integer = Me.ExecuteNonQuery(command)
                Return rowsAffected > 0
            End Using
        End Function

        ''' <summary>
        ''' Looks up a report's parameter by its name. When more than one row matches, only the
        ''' first one read is returned, and no match returns Nothing. The name is sent as VarChar
        ''' and compared by the database using the column's own collation.
        ''' </summary>
        Public Overrides Function GetDynameParameterByReportIDAndParameterName(ByVal reportID As Integer, ByVal parameterName As String) As DynamicParameterDetails
            Dim query As String = "SELECT * FROM DynamicParameters WHERE ReportID = @ReportID AND ParameterName = @ParameterName"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID
                command.Parameters.Add("@ParameterName", SqlDbType.VarChar).Value = parameterName

                connection.Open()

                Dim rdr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If rdr.Read() Then
                    Return GetDynamicParameterFromReader(rdr)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Fetches one dynamic parameter by its key, or Nothing when the ID is unknown.
        ''' </summary>
        Public Overrides Function GetDynameParameterByID(ByVal parameterID As Integer) As DynamicParameterDetails
            Dim query As String = "SELECT * FROM DynamicParameters WHERE ParameterID = @ParameterID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)

                command.CommandType = CommandType.Text

                command.Parameters.Add("@ParameterID", SqlDbType.Int).Value = parameterID

                connection.Open()

                Dim rdr As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)

                If rdr.Read() Then
                    Return GetDynamicParameterFromReader(rdr)
                Else
                    Return Nothing
                End If
            End Using
        End Function

        ''' <summary>
        ''' Returns all dynamic parameters of a report, in the order the server returns them,
        ''' because there is no ORDER BY. The reader is handed to the collection helper before the
        ''' Using block closes the connection.
        ''' </summary>
        Public Overrides Function GetDynamicParametersByReportID(ByVal reportID As Integer) As List(Of DynamicParameterDetails)
            Dim query As String = "SELECT * FROM DynamicParameters WHERE ReportID = @ReportID"

            Using connection As New SqlConnection(Me.ConnectionString)
                Dim command As New SqlCommand(query, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@ReportID", SqlDbType.Int).Value = reportID
                connection.Open()
                Dim rdr As IDataReader = Me.ExecuteReader(command)
                Return GetDynamicParameterCollectionFromReader(rdr)
            End Using
        End Function

    End Class
End Namespace
