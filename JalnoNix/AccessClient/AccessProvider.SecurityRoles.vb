' Data access for report viewer print mode, security roles, row-level security rules and schedule
' groups, written as overrides of RSProvider members in a partial class over OLE DB. Every method
' follows one pattern: build SQL text, open a fresh OleDbConnection from ConnectionString inside a
' Using block, bind parameters, run the command through the class's ExecuteReader or
' ExecuteNonQuery helper, and map rows with the Get...FromReader helpers. No connection or
' transaction is shared between methods, so changes spread over several calls, such as removing a
' role and then its row rules, are not grouped together. Insert methods read SELECT @@IDENTITY on
' the same still-open connection to return the new key.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Collections.Generic

Namespace AccessClient

  ' logic for RSProvider

  Partial Public Class AccessProvider
    Inherits RSProvider

#Region " Report Viewer Option Methods "

    ''' <summary>
    ''' Reads PrintMode from the ReportViewerOptions row keyed by UserID -1. This is the same row
    ''' that UpdateReportViewerOption writes.
    ''' </summary>
    Public Overrides Function GetReportViewerGlobalPrintMode() As String

      Dim CommandText As String = "SELECT PrintMode " & _
                                  "FROM ReportViewerOptions " & _
                                  "WHERE UserID = -1"

      Using Connection As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connection)
        Command.CommandType = CommandType.Text

        Connection.Open()

        Dim Reader As IDataReader = Me.ExecuteReader(Command)
        Dim printMode As String = ""
        ' Each row read overwrites printMode, so if several rows match, the last one read wins.
        ' With no matching row the result stays "", and a DBNull PrintMode also gives "" because
        ' DBNull.ToString returns an empty string.
        While Reader.Read
          printMode = Reader("PrintMode").ToString
        End While

        Return printMode

      End Using

    End Function

    ''' <summary>
    ''' Writes printMode into the UserID -1 row that GetReportViewerGlobalPrintMode reads. The
    ''' method only updates and never inserts, so if that row is missing, zero rows change and False
    ''' is returned. True means exactly one row changed.
    ''' </summary>
    Public Overrides Function UpdateReportViewerOption(ByVal printMode As String) As Boolean

      Dim CommandText As String = "UPDATE ReportViewerOptions SET PrintMode = @PrintMode " & _
                                  "WHERE UserID = -1"

      Using Connection As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connection)
        Command.CommandType = CommandType.Text

        ' OleDbCommand binds parameters by their position in the Parameters collection, not by
        ' name. The Add calls throughout this class must therefore follow the order in which the
        ' placeholders appear in the SQL text.
        Command.Parameters.Add("@PrintMode", OleDbType.VarChar, 50).Value = printMode

        Connection.Open()

        Dim rowsAffected As Integer = Me.ExecuteNonQuery(Command)

        Return rowsAffected = 1

      End Using

    End Function

#End Region

#Region " SecurityRole Methods "

    ''' <summary>
    ''' Returns every role, ordered by the Role name. Mapping the rows to SecurityRoleDetails is
    ''' left to GetSecurityRoleCollectionFromReader.
    ''' </summary>
    Public Overrides Function GetSecurityRoles() As List(Of SecurityRoleDetails)

      Dim CommandText As String = "SELECT * FROM Roles " & _
                                  "ORDER BY Role "

      Using Connection As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connection)
        Command.CommandType = CommandType.Text

        Connection.Open()

        Dim Reader As IDataReader = Me.ExecuteReader(Command)

        Return Me.GetSecurityRoleCollectionFromReader(Reader)

      End Using

    End Function

    ''' <summary>
    ''' Returns Nothing when no role has this ID. CommandBehavior.SingleRow tells the provider that
    ''' only the first row is needed.
    ''' </summary>
    Public Overrides Function GetSecurityRoleByID(ByVal roleID As Integer) As SecurityRoleDetails

      Dim CommandText As String = "SELECT * " & _
                                  "FROM Roles " & _
                                  "WHERE RoleID = @RoleID"

      Using Connection As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connection)
        Command.CommandType = CommandType.Text

        Command.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

        Connection.Open()

        Dim Reader As IDataReader = Me.ExecuteReader(Command, CommandBehavior.SingleRow)
        If Reader.Read Then
          Return Me.GetSecurityRoleFromReader(Reader)
        Else
          Return Nothing
        End If

      End Using

    End Function

    ''' <summary>
    ''' Chooses one flag filter per RoleType. Flags are compared with -1, the value stored for a set
    ''' Yes/No flag. For example, Publisher yields "SELECT * FROM Roles WHERE Publisher = -1 ". A
    ''' RoleType outside the four cases appends no WHERE clause, so every role comes back. No ORDER
    ''' BY is added in any case, unlike GetSecurityRoles.
    ''' </summary>
    Public Overrides Function GetSecurityRolesByType(ByVal RoleType As RSProvider.RoleType) As List(Of SecurityRoleDetails)

      Dim CommandText As String = "SELECT * FROM Roles "

      Select Case RoleType
        Case RSProvider.RoleType.SuperUser
          CommandText &= "WHERE SuperUser = -1 "
        Case RSProvider.RoleType.Administrator
          CommandText &= "WHERE Administrator = -1 "
        Case RSProvider.RoleType.Publisher
          CommandText &= "WHERE Publisher = -1 "
        Case RSProvider.RoleType.Scheduler
          CommandText &= "WHERE Scheduler = -1 "
      End Select

      Using Connection As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connection)
        Command.CommandType = CommandType.Text

        Connection.Open()

        Dim Reader As IDataReader = Me.ExecuteReader(Command)

        Return Me.GetSecurityRoleCollectionFromReader(Reader)

      End Using

    End Function

    ''' <summary>
    ''' Returns the roles the user holds that also have a FolderSecurity entry for the folder and
    ''' have Administrator set. The first join is parenthesised because the provider's SQL needs
    ''' nested joins grouped that way. There is no DISTINCT, so a role appears once for each
    ''' matching UserRoles-FolderSecurity row pair.
    ''' </summary>
    Public Overrides Function GetAdminRolesByFolder(ByVal UserID As Integer, ByVal FolderID As Integer) As List(Of SecurityRoleDetails)

      Dim CommandText As String = "SELECT Roles.* FROM (Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID) " & _
                                  "INNER JOIN FolderSecurity ON Roles.RoleID = FolderSecurity.RoleID " & _
                                  "WHERE UserRoles.UserID = @UserID And FolderSecurity.FolderID = @FolderID And Roles.Administrator = -1"

      Using connection As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connection)
        command.CommandType = CommandType.Text

        ' Added in the same order as @UserID and @FolderID appear in the WHERE clause, as
        ' positional binding requires.
        command.Parameters.Add("@UserID", OleDbType.Integer).Value = UserID
        command.Parameters.Add("@FolderID", OleDbType.Integer).Value = FolderID

        connection.Open()

        Dim reader As IDataReader = Me.ExecuteReader(command)

        Return Me.GetSecurityRoleCollectionFromReader(reader)

      End Using

    End Function

    ''' <summary>
    ''' Returns only the roles linked directly to the user through UserRoles.RoleID, ordered by Role
    ''' name.
    ''' </summary>
    Public Overrides Function GetAssignedRoles(ByVal UserID As Integer) As List(Of SecurityRoleDetails)

      Dim CommandText As String = "SELECT Roles.* FROM Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID WHERE UserRoles.UserID = @UserID ORDER By Role"

      Using connection As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connection)
        command.CommandType = CommandType.Text

        command.Parameters.Add("@UserID", OleDbType.Integer).Value = UserID

        connection.Open()

        Dim reader As IDataReader = Me.ExecuteReader(command)

        Return Me.GetSecurityRoleCollectionFromReader(reader)

      End Using

    End Function

    ''' <summary>
    ''' Works in two phases. It first loads the user's directly assigned roles, then, for each of
    ''' those with Administrator set, loads the roles that the admin role assigns. adminRoles
    ''' accumulates only the second-phase results and is empty when the user holds no admin role.
    ''' </summary>
    Public Overrides Function GetAssignedAdminRoles(ByVal userID As Integer) As List(Of SecurityRoleDetails)

      Dim adminRoles As New List(Of SecurityRoleDetails)

      Dim commandText As String = "SELECT Roles.* " & _
                                  "FROM Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID " & _
                                  "WHERE UserRoles.UserID = @UserID " & _
                                  "ORDER BY Role"

      Dim roles As List(Of SecurityRoleDetails)

      Using connection As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(commandText, connection)
        command.CommandType = CommandType.Text

        command.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

        connection.Open()

        Dim Reader As IDataReader = Me.ExecuteReader(command)

        ' The first query's rows are fully materialised into roles before the Using block closes
        ' its connection. Later steps work only on this list.
        roles = Me.GetSecurityRoleCollectionFromReader(Reader)

      End Using

      ' Holds the role IDs boxed as Object. CInt unboxes them again when each one is bound as
      ' @RoleID.
      Dim directAdminRoles As New ArrayList

      For Each role As SecurityRoleDetails In roles
        If role.IsAdministrator Then
          directAdminRoles.Add(role.ID)
        End If
      Next

      ' The second query reuses the UserRoles table keyed by role instead of by user. It returns
      ' the roles named in AssignedRoleID, not the admin roles themselves. Example: if the user
      ' holds admin role 3, and UserRoles has rows with RoleID 3 and AssignedRoleIDs 7 and 9, the
      ' result contains roles 7 and 9. AssignedRoleID > 0 skips rows whose AssignedRoleID is not
      ' positive.
      commandText = "SELECT Roles.* " & _
                    "FROM Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.AssignedRoleID " & _
                    "WHERE UserRoles.RoleID = @RoleID And AssignedRoleID > 0 " & _
                    "ORDER BY Role"

      If directAdminRoles.Count > 0 Then
        For Each adminRole As Object In directAdminRoles
          ' A new connection is opened for each admin role. Results are appended in admin-role
          ' order, and only each batch is sorted by Role, so the final list is not sorted as a
          ' whole. A role assigned by two admin roles appears twice.
          Using connection As New OleDbConnection(Me.ConnectionString)
            Dim command As New OleDbCommand(commandText, connection)
            command.CommandType = CommandType.Text

            command.Parameters.Add("@RoleID", OleDbType.Integer).Value = CInt(adminRole)

            connection.Open()

            Dim reader As IDataReader = Me.ExecuteReader(command)
            While reader.Read
              adminRoles.Add(Me.GetSecurityRoleFromReader(reader))
            End While
          End Using
        Next
      End If

      Return adminRoles


    End Function

    ''' <summary>
    ''' Returns True as soon as one Roles row has this exact name, using the database's own text
    ''' comparison. SingleRow limits the read to the first match.
    ''' </summary>
    Public Overrides Function SecurityRoleExistsInDB(ByVal role As String) As Boolean

      Dim CommandText As String = "SELECT * FROM ROLES WHERE Role = @Role"

      Dim exists As Boolean = False

      Using connection As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connection)
        command.CommandType = CommandType.Text

        command.Parameters.Add("@Role", OleDbType.VarChar).Value = role

        connection.Open()

        Dim reader As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
        If reader.Read Then
          exists = True
        End If

        Return exists

      End Using

    End Function

    ''' <summary>
    ''' Retrieves a value that gets for a specific user if they have permissions for administration of a specific folder.
    ''' </summary>
    ''' <param name="UserID">An Integer value indicating the unique identifier for a record in the Users table</param>
    ''' <param name="FolderID">An Integer value indicating the unique identifier for a record in the Folders table</param>
    ''' <returns>If the user has permissions, a value of True is returned. If the user does not have permissions a value of False is retrned.</returns>
    ''' <remarks>
    ''' This user this method to protect against a user trying to expose the name any folder to which they do not have 
    ''' administration permissions.
    ''' </remarks>  
    Public Overrides Function CheckPermissionsForAdmin(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
      ' Returns True when any role the user holds that has FolderSecurity on the folder is a super
      ' user or administrator. The same three-table query is shared with the publish and schedule
      ' checks, which differ only in which flags they accept.
      Dim CommandText As String = "SELECT Roles.SuperUser, Roles.Administrator, Roles.Publisher, Roles.Scheduler " & _
                                  "FROM (Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID) " & _
                                  "INNER JOIN FolderSecurity ON Roles.RoleID = FolderSecurity.RoleID " & _
                                  "WHERE UserRoles.UserID = @UserID And FolderSecurity.FolderID = @FolderID"

      Dim results As Boolean = False

      Using Connection As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connection)
        Command.CommandType = CommandType.Text

        Command.Parameters.Add("@UserID", OleDbType.Integer).Value = UserID
        Command.Parameters.Add("@FolderID", OleDbType.Integer).Value = FolderID

        Connection.Open()

        Dim Reader As IDataReader = Me.ExecuteReader(Command)
        ' The loop stops at the first qualifying row. Example: if the user has two roles on folder
        ' 12, one with only Publisher set and one with Administrator set, the first row fails both
        ' checks and the second sets True. With no rows the result is False.
        While Reader.Read
          If CType(Reader("SuperUser"), Boolean) = True Then
            results = True
            Exit While
          End If
          If CType(Reader("Administrator"), Boolean) = True Then
            results = True
            Exit While
          End If
        End While

        Return results

      End Using
    End Function

    ''' <summary>
    ''' Retrieves a value that indicates if a user has permissions for publishing to a specific folder.
    ''' </summary>
    ''' <param name="UserID">An Integer value indicating the unique identifier for a record in the Users table</param>
    ''' <param name="FolderID">An Integer value indicating the unique identifier for a record in the Folders table</param>
    ''' <returns>If the user has permissions, a value of True is returned. If the user does not have permisions, a value of False is returned.</returns>
    Public Overrides Function CheckPermissionsForPublish(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
      ' Uses the same query as CheckPermissionsForAdmin. The loop below also accepts the Publisher
      ' flag, so super users and administrators can always publish where they can administer.
      Dim CommandText As String = "SELECT Roles.SuperUser, Roles.Administrator, Roles.Publisher, Roles.Scheduler " & _
                                  "FROM (Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID) " & _
                                  "INNER JOIN FolderSecurity ON Roles.RoleID = FolderSecurity.RoleID " & _
                                  "WHERE UserRoles.UserID = @UserID And FolderSecurity.FolderID = @FolderID"

      Dim results As Boolean = False

      Using Connection As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connection)
        Command.CommandType = CommandType.Text

        Command.Parameters.Add("@UserID", OleDbType.Integer).Value = UserID
        Command.Parameters.Add("@FolderID", OleDbType.Integer).Value = FolderID

        Connection.Open()

        Dim Reader As IDataReader = Me.ExecuteReader(Command)
        While Reader.Read
          If CType(Reader("SuperUser"), Boolean) = True Then
            results = True
            Exit While
          End If
          If CType(Reader("Administrator"), Boolean) = True Then
            results = True
            Exit While
          End If
          If CType(Reader("Publisher"), Boolean) = True Then
            results = True
            Exit While
          End If
        End While

        Return results

      End Using
    End Function

    ''' <summary>
    ''' Retrieves a value that indicates if a user has permissions for scheduling at a specific folder.
    ''' </summary>
    ''' <param name="UserID">An Integer value indicating the unique identifier for a record in the Users table</param>
    ''' <param name="FolderID">An Integer value indicating the unique identifier for a record in the Folders table</param>
    ''' <returns>If the user has permissions, a value of True is returned. If the user does not have permisions, a value of False is returned.</returns>
    Public Overrides Function CheckPermissionsForSchedule(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
      ' Uses the same query again, here accepting SuperUser, Administrator or Scheduler. A
      ' Publisher-only role yields False.
      Dim CommandText As String = "SELECT Roles.SuperUser, Roles.Administrator, Roles.Publisher, Roles.Scheduler " & _
                                  "FROM (Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID) " & _
                                  "INNER JOIN FolderSecurity ON Roles.RoleID = FolderSecurity.RoleID " & _
                                  "WHERE UserRoles.UserID = @UserID And FolderSecurity.FolderID = @FolderID"

      Dim results As Boolean = False

      Using Connection As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connection)
        Command.CommandType = CommandType.Text

        Command.Parameters.Add("@UserID", OleDbType.Integer).Value = UserID
        Command.Parameters.Add("@FolderID", OleDbType.Integer).Value = FolderID

        Connection.Open()

        Dim Reader As IDataReader = Me.ExecuteReader(Command)
        While Reader.Read
          If CType(Reader("SuperUser"), Boolean) = True Then
            results = True
            Exit While
          End If
          If CType(Reader("Administrator"), Boolean) = True Then
            results = True
            Exit While
          End If
          If CType(Reader("Scheduler"), Boolean) = True Then
            results = True
            Exit While
          End If
        End While

        Return results

      End Using
    End Function

    ''' <summary>
    ''' Overwrites every editable column of the role identified by securityRole.ID. True is returned
    ''' only when exactly one row changed; an unknown ID gives False.
    ''' </summary>
    Public Overrides Function UpdateSecurityRole(ByVal securityRole As SecurityRoleDetails) As Boolean

      Dim CommandText As String = "UPDATE Roles " & _
                                  "SET Role = @Role, " & _
                                  "Description = @Description, " & _
                                  "SuperUser = @SuperUser, " & _
                                  "Administrator = @Administrator, " & _
                                  "Publisher = @Publisher, " & _
                                  "Scheduler = @Scheduler, " & _
                                  "AdminRibbonDisplay = @AdminRibbonDisplay " & _
                                  "WHERE RoleID = @RoleID"

      Using connect As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connect)
        command.CommandType = CommandType.Text

        command.Parameters.Add("@Role", OleDbType.VarChar).Value = securityRole.Role

        ' A blank or whitespace-only Description is stored as DBNull instead of an empty string.
        ' Trim is called on Description, so it must not be Nothing.
        If securityRole.Description.Trim.Length > 0 Then
          command.Parameters.Add("@Description", OleDbType.VarChar).Value = securityRole.Description
        Else
          command.Parameters.Add("@Description", OleDbType.VarChar).Value = System.DBNull.Value
        End If

        ' Flags are bound as OleDbType.Boolean in the same order as the SET list. @RoleID is bound
        ' last because it comes last, in the WHERE clause.
        command.Parameters.Add("@SuperUser", OleDbType.Boolean).Value = securityRole.IsSuperUser
        command.Parameters.Add("@Administrator", OleDbType.Boolean).Value = securityRole.IsAdministrator
        command.Parameters.Add("@Publisher", OleDbType.Boolean).Value = securityRole.IsPublisher
        command.Parameters.Add("@Scheduler", OleDbType.Boolean).Value = securityRole.IsScheduler
        command.Parameters.Add("@AdminRibbonDisplay", OleDbType.Integer).Value = securityRole.AdminRibbonDisplay
        command.Parameters.Add("@RoleID", OleDbType.Integer).Value = securityRole.ID

        connect.Open()

        Dim recordsAffected As Integer = Me.ExecuteNonQuery(command)

        Return (recordsAffected = 1)

      End Using

    End Function

    ''' <summary>
    ''' Inserts a role and returns its new RoleID. The row count from ExecuteNonQuery is not
    ''' checked; a failed insert surfaces as an exception from the command instead.
    ''' </summary>
    Public Overrides Function InsertSecurityRole(ByVal securityRole As SecurityRoleDetails) As Integer

      Dim CommandText As String = "INSERT INTO Roles " & _
                                  "(Role, Description, SuperUser, Administrator, Publisher, Scheduler, AdminRibbonDisplay) " & _
                                  "VALUES (@Role, @Description, @SuperUser, @Administrator, @Publisher, @Scheduler, @AdminRibbonDisplay)"

      Using connect As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connect)
        command.CommandType = CommandType.Text

        command.Parameters.Add("@Role", OleDbType.VarChar).Value = securityRole.Role

        If securityRole.Description.Trim.Length > 0 Then
          command.Parameters.Add("@Description", OleDbType.VarChar).Value = securityRole.Description
        Else
          command.Parameters.Add("@Description", OleDbType.VarChar).Value = System.DBNull.Value
        End If

        command.Parameters.Add("@SuperUser", OleDbType.Boolean).Value = securityRole.IsSuperUser
        command.Parameters.Add("@Administrator", OleDbType.Boolean).Value = securityRole.IsAdministrator
        command.Parameters.Add("@Publisher", OleDbType.Boolean).Value = securityRole.IsPublisher
        command.Parameters.Add("@Scheduler", OleDbType.Boolean).Value = securityRole.IsScheduler
        command.Parameters.Add("@AdminRibbonDisplay", OleDbType.Integer).Value = securityRole.AdminRibbonDisplay

        connect.Open()

        Me.ExecuteNonQuery(command)

        ' @@IDENTITY reports the last key generated on this connection. It must therefore run on
        ' the same open connection, right after the insert and before the Using block closes it.
        ' Run on a new connection, it would not see this insert.
        Dim idCommand As New OleDbCommand("SELECT @@IDENTITY", connect)
        Return CInt(idCommand.ExecuteScalar)

      End Using

    End Function

    ''' <summary>
    ''' Deletes only the Roles row. Row rules stored under the role are removed separately by
    ''' DeleteRowSecurityByRoleID. True means exactly one role was deleted.
    ''' </summary>
    Public Overrides Function DeleteSecurityRoleByID(ByVal roleID As Integer) As Boolean

      Dim CommandText As String = "DELETE FROM Roles " & _
                                  "WHERE RoleID = @RoleID"

      Using Connect As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connect)
        Command.CommandType = CommandType.Text

        Command.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

        Connect.Open()

        Dim intRowsAffected As Integer = Me.ExecuteNonQuery(Command)

        Return (intRowsAffected = 1)

      End Using

    End Function


#End Region

#Region " RowSecurity Methods "

    ''' <summary>
    ''' Returns every row rule together with its role name and folder name, ordered by folder and
    ''' then role. The inner joins drop any rule whose RoleID or FolderID has no matching Roles or
    ''' Folders row.
    ''' </summary>
    Public Overrides Function GetRowSecurity() As List(Of RowSecurityDetails)

      Dim CommandText As String = "SELECT RowSecurity.*, Roles.Role, Folders.Folder " & _
                                  "FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity ON Roles.RoleID = RowSecurity.RoleID) ON " & _
                                  "Folders.FolderID = RowSecurity.FolderID " & _
                                  "ORDER BY Folder, Role "

      Using connection As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connection)
        command.CommandType = CommandType.Text

        connection.Open()

        Dim reader As IDataReader = Me.ExecuteReader(command)

        Return Me.GetRowSecurityCollectionFromReader(reader)

      End Using

    End Function

    ''' <summary>
    ''' Retrieves a List of RowSecurity details for specific list of role ids.
    ''' </summary>
    ''' <param name="roleIDArray">A String of Role IDs delimited by commas</param>
    ''' <returns>A List of RowSecurityDetails</returns>
    Public Overrides Function GetRowSecurityByRoleIDs(ByVal roleIDArray As String) As List(Of RowSecurityDetails)

      ' Splits the comma list and keeps only the pieces that parse as integers. Because only these
      ' re-formatted numbers reach the SQL text, the IN list can hold nothing but numeric
      ' literals.
      Dim roleIDs As New List(Of String)
      If roleIDArray IsNot Nothing Then
        For Each idText As String In roleIDArray.Split(","c)
          Dim roleID As Integer
          If Integer.TryParse(idText.Trim, roleID) Then
            roleIDs.Add(roleID.ToString)
          End If
        Next
      End If

      ' An empty or Nothing input, or one with no valid IDs, returns an empty list without
      ' querying. Otherwise the text would contain "IN ()", which is not valid SQL.
      If roleIDs.Count = 0 Then
        Return New List(Of RowSecurityDetails)
      End If

      ' Example: the input "3, x ,7" keeps 3 and 7, giving "WHERE Roles.RoleID IN (3, 7)".
      ' Ordering and joins match GetRowSecurity.
      Dim CommandText As String = "SELECT RowSecurity.*, Roles.Role, Folders.Folder " & _
                                  "FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity ON Roles.RoleID = RowSecurity.RoleID) ON " & _
                                  "Folders.FolderID = RowSecurity.FolderID " & _
                                  "WHERE Roles.RoleID IN (" & String.Join(", ", roleIDs) & ") " & _
                                  "ORDER BY Folder, Role "

      Using connection As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connection)
        command.CommandType = CommandType.Text

        connection.Open()

        Dim reader As IDataReader = Me.ExecuteReader(command)

        Return Me.GetRowSecurityCollectionFromReader(reader)

      End Using

    End Function

    ''' <summary>
    ''' Looks up one rule by its RSRowID, with role and folder names joined in. Returns Nothing when
    ''' no rule matches or when the rule's role or folder row is missing.
    ''' </summary>
    Public Overrides Function GetRowSecurityByID(ByVal rowID As Integer) As RowSecurityDetails

      Dim CommandText As String = "SELECT RowSecurity.*, Roles.Role, Folders.Folder " & _
                                  "FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity ON Roles.RoleID = RowSecurity.RoleID) ON " & _
                                  "Folders.FolderID = RowSecurity.FolderID " & _
                                  "WHERE RSRowID = @RowID "

      Using connection As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connection)
        command.CommandType = CommandType.Text

        command.Parameters.Add("@RowID", OleDbType.Integer).Value = rowID

        connection.Open()

        Dim reader As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
        If reader.Read = True Then
          Return Me.GetRowSecurityFromReader(reader)
        Else
          Return Nothing
        End If

      End Using

    End Function

    ''' <summary>
    ''' Table, Column, Operator and Value are bracketed so they are read as column names rather than
    ''' SQL keywords. Parameters are added in the order of that column list.
    ''' </summary>
    Public Overrides Function InsertRowSecurity(ByVal record As RowSecurityDetails) As Integer

      Dim commandText As String = "INSERT INTO RowSecurity (RoleID, FolderID, [Table], [Column], [Operator], [Value]) " & _
                                  "VALUES (@RoleID, @FolderID, @Table, @Column, @Operator, @Value)"

      Using connection As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(commandText, connection)
        command.CommandType = CommandType.Text

        command.Parameters.Add("@RoleID", OleDbType.Integer).Value = record.RoleID
        command.Parameters.Add("@FolderID", OleDbType.Integer).Value = record.FolderID
        command.Parameters.Add("@Table", OleDbType.VarChar).Value = record.Table
        command.Parameters.Add("@Column", OleDbType.VarChar).Value = record.Column
        command.Parameters.Add("@Operator", OleDbType.VarChar).Value = record.RowOperator
        command.Parameters.Add("@Value", OleDbType.VarChar).Value = record.Value

        connection.Open()

        Me.ExecuteNonQuery(command)

        ' Returns the new RSRowID. As in InsertSecurityRole, @@IDENTITY has to run on the same
        ' connection that performed the insert.
        Dim idCommand As New OleDbCommand("SELECT @@IDENTITY", connection)
        Return CInt(idCommand.ExecuteScalar)

      End Using

    End Function

    Public Overrides Function UpdateRowSecurity(ByVal record As RowSecurityDetails) As Boolean

      Dim CommandText As String = "UPDATE RowSecurity " & _
                                  "SET RoleID = @RoleID, " & _
                                  "FolderID = @FolderID, " & _
                                  "[Table] = @Table, " & _
                                  "[Column] = @Column, " & _
                                  "[Operator] = @Operator, " & _
                                  "[Value] = @Value " & _
                                  "WHERE RSRowID = @RowID"

      Using connect As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connect)
        command.CommandType = CommandType.Text

        command.Parameters.Add("@RoleID", OleDbType.Integer).Value = record.RoleID
        command.Parameters.Add("@FolderID", OleDbType.Integer).Value = record.FolderID
        command.Parameters.Add("@Table", OleDbType.VarChar).Value = record.Table
        command.Parameters.Add("@Column", OleDbType.VarChar).Value = record.Column
        command.Parameters.Add("@Operator", OleDbType.VarChar).Value = record.RowOperator
        command.Parameters.Add("@Value", OleDbType.VarChar).Value = record.Value
        command.Parameters.Add("@RowID", OleDbType.Integer).Value = record.ID

        connect.Open()

        Dim recordsAffected As Integer = Me.ExecuteNonQuery(command)

        Return (recordsAffected = 1)

      End Using

    End Function

    ''' <summary>
    ''' Deletes a single rule by its RSRowID. An ID that does not exist gives False.
    ''' </summary>
    Public Overrides Function DeleteRowSecurityByRowID(ByVal rowID As Integer) As Boolean

      Dim CommandText As String = "DELETE FROM RowSecurity WHERE RSRowID = @RowID"

      Using connect As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connect)
        command.CommandType = CommandType.Text

        command.Parameters.Add("@RowID", OleDbType.Integer).Value = rowID

        connect.Open()

        Dim intRowsAffected As Integer = Me.ExecuteNonQuery(command)

        Return (intRowsAffected = 1)

      End Using

    End Function

    ''' <summary>
    ''' Clears every rule of a role by RoleID, independent of DeleteSecurityRoleByID. Removing a
    ''' role's rules therefore takes a separate call.
    ''' </summary>
    Public Overrides Function DeleteRowSecurityByRoleID(ByVal roleID As Integer) As Boolean

      Dim CommandText As String = "DELETE FROM RowSecurity WHERE RoleID = @RoleID"

      Using connect As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connect)
        command.CommandType = CommandType.Text

        command.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

        connect.Open()

        Dim intRowsAffected As Integer = Me.ExecuteNonQuery(command)

        ' Every rule for the role is deleted. True is returned when at least one row was
        ' removed. Zero rows give False.
        Return (intRowsAffected > 0)

      End Using

    End Function

    ''' <summary>
    ''' Clears every rule attached to a folder, whatever its role. This is the folder-keyed
    ''' counterpart of DeleteRowSecurityByRoleID.
    ''' </summary>
    Public Overrides Function DeleteRowSecurityByFolderID(ByVal folderID As Integer) As Boolean

      Dim CommandText As String = "DELETE FROM RowSecurity WHERE FolderID = @FolderID"

      Using connect As New OleDbConnection(Me.ConnectionString)
        Dim command As New OleDbCommand(CommandText, connect)
        command.CommandType = CommandType.Text

        command.Parameters.Add("@FolderID", OleDbType.Integer).Value = folderID

        connect.Open()

        Dim intRowsAffected As Integer = Me.ExecuteNonQuery(command)

        ' Every rule for the folder is deleted. The result is True when at least one row was
        ' removed.
        Return (intRowsAffected > 0)

      End Using

    End Function

#End Region

#Region " ScheduleGroup Methods "

    ''' <summary>
    ''' Deletes one schedule group by GroupID. True means exactly one row was removed; an unknown ID
    ''' gives False.
    ''' </summary>
    Public Overrides Function DeleteScheduleGroupByID(ByVal groupID As Integer) As Boolean

      Dim CommandText As String = "DELETE FROM ScheduleGroups " & _
                                  "WHERE GroupID = @GroupID"

      Using Connect As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connect)
        Command.CommandType = CommandType.Text

        Command.Parameters.Add("@GroupID", OleDbType.Integer).Value = groupID

        Connect.Open()

        Dim intRowsAffected As Integer = Me.ExecuteNonQuery(Command)

        Return (intRowsAffected = 1)

      End Using

    End Function

    ''' <summary>
    ''' Returns Nothing when no group has this ID. Otherwise the first row is mapped by
    ''' GetScheduleGroupFromReader.
    ''' </summary>
    Public Overrides Function GetScheduleGroupByID(ByVal groupID As Integer) As ScheduleGroupDetails

      Dim CommandText As String = "SELECT * FROM ScheduleGroups " & _
                                  "WHERE GroupID = @GroupID "

      Using Connection As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connection)
        Command.CommandType = CommandType.Text

        Command.Parameters.Add("@GroupID", OleDbType.Integer).Value = groupID

        Connection.Open()

        Dim Reader As IDataReader = Me.ExecuteReader(Command, CommandBehavior.SingleRow)

        If Reader.Read() Then
          Return Me.GetScheduleGroupFromReader(Reader)
        Else
          Return Nothing
        End If

      End Using

    End Function

    ''' <summary>
    ''' Returns every schedule group ordered by GroupDescription, mapped by
    ''' GetScheduleGroupCollectionFromReader.
    ''' </summary>
    Public Overrides Function GetScheduleGroups() As List(Of ScheduleGroupDetails)

      Dim CommandText As String = "SELECT * FROM ScheduleGroups " & _
                                  "ORDER BY GroupDescription "

      Using Connection As New OleDbConnection(Me.ConnectionString)
        Dim Command As New OleDbCommand(CommandText, Connection)
        Command.CommandType = CommandType.Text

        Connection.Open()

        Dim Reader As IDataReader = Me.ExecuteReader(Command)

        Return Me.GetScheduleGroupCollectionFromReader(Reader)

      End Using

    End Function

#End Region

  End Class

End Namespace
