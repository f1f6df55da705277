' Reads and writes security roles, per-folder row-security rules and schedule groups in a SQL
' Server database for the provider. Each method opens its own SqlConnection from ConnectionString
' inside a Using block, builds a text SqlCommand, binds any inputs as typed parameters, and passes
' the command to the shared ExecuteReader or ExecuteNonQuery helpers. The matching FromReader
' helpers turn readers into detail objects. The permission checks join Roles, UserRoles and
' FolderSecurity, so a user's rights on a folder come only from roles that the user holds and that
' are also granted on that folder. Update and delete methods report success from the affected-row
' count, and the two insert methods return the identity value read on the same connection.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.data
Namespace SqlClient
Partial Public Class SQLProvider
    Inherits RSProvider


#Region " ref Objects "


    ''' <summary>
    ''' Builds the filter by appending one WHERE clause for the requested type; a RoleType value
    ''' that matches no Case leaves the query unfiltered, so every role is returned. For example,
    ''' Publisher yields "Select * FROM Roles WHERE Publisher = 1". Each type is a separate flag
    ''' column compared to 1, so a role with several flags set appears under each of those types.
    ''' </summary>
    Public Overrides Function GetSecurityRolesByType(ByVal RoleType As RoleType) As List(Of SecurityRoleDetails)

        Dim sSQL As String = "Select * FROM Roles "
        Select Case RoleType
            Case Global.JalnoNix.RSProvider.RoleType.SuperUser
                sSQL += "WHERE SuperUser = 1 "
            Case Global.JalnoNix.RSProvider.RoleType.Administrator
                sSQL += "WHERE Administrator = 1 "
            Case Global.JalnoNix.RSProvider.RoleType.Publisher
                sSQL += "WHERE Publisher = 1 "
            Case Global.JalnoNix.RSProvider.RoleType.Scheduler
                sSQL += "WHERE Scheduler = 1 "
        End Select

        ' Return evaluates GetSecurityRoleCollectionFromReader before the Using block disposes the
        ' connection, so the reader is consumed while the connection is still open. The same
        ' pattern recurs in the methods below.
        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text
            DBConnection.Open()
            Return GetSecurityRoleCollectionFromReader(ExecuteReader(DBCommand))

        End Using

    End Function

    Public Overrides Function GetAdminRolesByFolder(ByVal UserID As Integer, ByVal FolderID As Integer) As List(Of SecurityRoleDetails)

        ' Only roles the user holds that are also granted on this folder are returned, and only
        ' where Administrator equals 1.
        Dim sSQL As String = "Select Roles.* FROM (Roles INNER JOIN UserRoles On Roles.RoleID = UserRoles.RoleID) INNER JOIN FolderSecurity On Roles.RoleID = FolderSecurity.RoleID WHERE UserRoles.UserID = @UserID And FolderSecurity.FolderID = @FolderID And Roles.Administrator = 1"

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            ' Both IDs are bound as Int parameters instead of being concatenated into the text, so
            ' the statement text is identical for every call.
            DBCommand.Parameters.Add("@UserID", SqlDbType.Int).Value = UserID
            DBCommand.Parameters.Add("@FolderID", SqlDbType.Int).Value = FolderID

            DBConnection.Open()
            Return GetSecurityRoleCollectionFromReader(ExecuteReader(DBCommand))
        End Using

    End Function

    ''' <summary>
    ''' Returns every role linked to the user through UserRoles, sorted by the Role name, whatever
    ''' flags those roles carry.
    ''' </summary>
    Public Overrides Function GetAssignedRoles(ByVal UserID As Integer) As List(Of SecurityRoleDetails)

        Dim sSQL As String = "Select Roles.* FROM Roles INNER JOIN UserRoles On Roles.RoleID = UserRoles.RoleID WHERE UserRoles.UserID = @UserID ORDER BY Role"

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@UserID", SqlDbType.Int).Value = UserID

            DBConnection.Open()
            Return GetSecurityRoleCollectionFromReader(ExecuteReader(DBCommand))

        End Using

    End Function

    ''' <summary>
    ''' Works in two phases. It first loads the user's roles exactly as GetAssignedRoles does. Then,
    ''' for each of those roles flagged as administrator, it queries the roles that UserRoles links
    ''' to it through AssignedRoleID. The results of every second-phase query are appended in turn,
    ''' so a role reached from two of the user's admin roles appears twice, and the ordering by Role
    ''' holds only within each admin role's block. A user with no administrator role gets an empty
    ''' list.
    ''' </summary>
    Public Overrides Function GetAssignedAdminRoles(ByVal UserID As Integer) As List(Of SecurityRoleDetails)

        Dim assignedAdminList As New List(Of SecurityRoleDetails)
        Dim sSQL As String = "Select Roles.* FROM Roles INNER JOIN UserRoles On Roles.RoleID = UserRoles.RoleID WHERE UserRoles.UserID = @UserID ORDER BY Role"
        Dim assignedRecordsToFind As ArrayList
        Dim assignedRecordRoleId As Object
        Dim sSQL2 As String
        Dim DBCommand As SqlCommand
        Dim roleCollection As List(Of SecurityRoleDetails)
        ' This first connection is closed before the loop starts, so the second phase opens one
        ' fresh connection for each admin role.
        Using DBConnection As New SqlConnection(ConnectionString)

            DBCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@UserID", SqlDbType.Int).Value = UserID

            DBConnection.Open()
            roleCollection = GetSecurityRoleCollectionFromReader(ExecuteReader(DBCommand))
        End Using

        assignedRecordsToFind = New ArrayList
        ' Only the IDs of roles with IsAdministrator set are kept. For example, if the user holds
        ' role 3 (admin) and role 5 (not admin), only 3 is looked up in the second phase.
        For Each role As SecurityRoleDetails In roleCollection
            If role.IsAdministrator Then
                assignedRecordsToFind.Add(role.ID)
            End If
        Next

        ' In this query UserRoles acts as a role-to-role link: rows whose RoleID is the admin role
        ' point through AssignedRoleID at other roles, and the join returns those target roles.
        ' The AssignedRoleID > 0 condition drops rows whose AssignedRoleID is zero, negative or
        ' NULL.
        sSQL2 = "Select Roles.* FROM Roles INNER JOIN UserRoles On Roles.RoleID = UserRoles.AssignedRoleID WHERE UserRoles.RoleID = @RoleID And AssignedRoleID > 0 ORDER BY Role"
        If assignedRecordsToFind.Count > 0 Then
            For Each assignedRecordRoleId In assignedRecordsToFind

                Using DBConnection2 As New SqlConnection(ConnectionString)

                    Dim DBCommand2 As New SqlCommand(sSQL2, DBConnection2)
                    DBCommand2.CommandType = CommandType.Text

                    ' The ArrayList holds the IDs as Object, so each is converted back with CInt
                    ' before it is bound as an Int.
                    DBCommand2.Parameters.Add("@RoleID", SqlDbType.Int).Value = CInt(assignedRecordRoleId)
                    Dim reader As IDataReader
                    DBConnection2.Open()
                    reader = ExecuteReader(DBCommand2)
                    ' Rows are read one at a time with GetSecurityRoleFromReader instead of the
                    ' collection helper, so they can be appended to the single list shared across
                    ' all admin roles.
                    While reader.Read

                        assignedAdminList.Add(GetSecurityRoleFromReader(reader))
                    End While
                End Using

            Next
        End If

        Return assignedAdminList

    End Function

    ''' <summary>
    ''' Tells whether any role row has exactly this name, with case sensitivity following the
    ''' column's collation. SingleRow is passed because only the existence of a first row matters.
    ''' </summary>
    Public Overrides Function SecurityRoleExistsInDB(ByVal role As String) As Boolean

        Dim sSQL As String = "Select * FROM ROLES WHERE Role = @Role"

        Dim boolReturn As Boolean = False

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@Role", SqlDbType.VarChar).Value = role

            DBConnection.Open()

            ' Read returns True only when at least one row exists; the row's columns are never
            ' examined.
            If ExecuteReader(DBCommand, CommandBehavior.SingleRow).Read Then
                boolReturn = True
            End If

            Return boolReturn

        End Using

    End Function

    ''' <summary>
    ''' Reads the flags of every role the user holds that is also granted on the folder. It returns
    ''' True as soon as one of those roles is a super user or an administrator. When no rows match,
    ''' the result stays False.
    ''' </summary>
    Public Overrides Function CheckPermissionsForAdmin(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean

        Dim sSQL As String = "Select Roles.SuperUser, Roles.Administrator, Roles.Publisher, Roles.Scheduler FROM (Roles INNER JOIN UserRoles On Roles.RoleID = UserRoles.RoleID) INNER JOIN FolderSecurity On Roles.RoleID = FolderSecurity.RoleID WHERE UserRoles.UserID = @UserID And FolderSecurity.FolderID = @FolderID"
        Dim canAdmin As Boolean = False

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@UserID", SqlDbType.Int).Value = UserID
            DBCommand.Parameters.Add("@FolderID", SqlDbType.Int).Value = FolderID

            DBConnection.Open()

            Dim rs As IDataReader = ExecuteReader(DBCommand)
            While rs.Read
                ' CBool converts the bit value; a DBNull here would make CBool throw
                ' InvalidCastException, so the flag columns must hold values. For example, a row
                ' with SuperUser 0 and Administrator 1 fails this test, passes the next one and
                ' ends the loop with True.
                If CBool(rs!SuperUser) = True Then
                    canAdmin = True
                    Exit While
                End If
                If CBool(rs!Administrator) = True Then
                    canAdmin = True
                    Exit While
                End If

            End While

            Return canAdmin

        End Using

    End Function

    ''' <summary>
    ''' Uses the same join as CheckPermissionsForAdmin, but a super user, administrator or publisher
    ''' role on the folder is enough, and any one of them ends the loop. For example, a user whose
    ''' only folder role has Publisher 1 gets True, while one whose only role there is a scheduler
    ''' gets False.
    ''' </summary>
    Public Overrides Function CheckPermissionsForPublish(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean

        Dim sSQL As String = "Select Roles.SuperUser, Roles.Administrator, Roles.Publisher, Roles.Scheduler FROM (Roles INNER JOIN UserRoles On Roles.RoleID = UserRoles.RoleID) INNER JOIN FolderSecurity On Roles.RoleID = FolderSecurity.RoleID WHERE UserRoles.UserID = @UserID And FolderSecurity.FolderID = @FolderID"
        Dim canPublish As Boolean = False

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@UserID", SqlDbType.Int).Value = UserID
            DBCommand.Parameters.Add("@FolderID", SqlDbType.Int).Value = FolderID

            DBConnection.Open()

            Dim rs As IDataReader = ExecuteReader(DBCommand)
            While rs.Read
                If CBool(rs!SuperUser) = True Then
                    canPublish = True
                    Exit While
                End If
                If CBool(rs!Administrator) = True Then
                    canPublish = True
                    Exit While
                End If
                If CBool(rs!Publisher) = True Then
                    canPublish = True
                    Exit While
                End If
            End While

            Return canPublish

        End Using

    End Function

    ''' <summary>
    ''' Mirrors CheckPermissionsForPublish with Scheduler in place of Publisher, so a publisher-only
    ''' role does not grant scheduling, while super users and administrators pass both checks.
    ''' </summary>
    Public Overrides Function CheckPermissionsForSchedule(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean


        Dim sSQL As String = "Select Roles.SuperUser, Roles.Administrator, Roles.Publisher, Roles.Scheduler FROM (Roles INNER JOIN UserRoles On Roles.RoleID = UserRoles.RoleID) INNER JOIN FolderSecurity On Roles.RoleID = FolderSecurity.RoleID WHERE UserRoles.UserID = @UserID And FolderSecurity.FolderID = @FolderID"
        Dim canSchedule As Boolean = False

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@UserID", SqlDbType.Int).Value = UserID
            DBCommand.Parameters.Add("@FolderID", SqlDbType.Int).Value = FolderID

            DBConnection.Open()

            Dim rs As IDataReader = ExecuteReader(DBCommand)
            While rs.Read
                If CBool(rs!SuperUser) = True Then
                    canSchedule = True
                    Exit While
                End If
                If CBool(rs!Administrator) = True Then
                    canSchedule = True
                    Exit While
                End If
                If CBool(rs!Scheduler) = True Then
                    canSchedule = True
                    Exit While
                End If

            End While

            Return canSchedule

        End Using

    End Function

    ''' <summary>
    ''' Overwrites every editable column of the role with this ID. It returns True only when exactly
    ''' one row changed, so an unknown ID gives False.
    ''' </summary>
    Public Overrides Function UpdateSecurityRole(ByVal securityRole As SecurityRoleDetails) As Boolean

        Dim sSQL As String = "UPDATE Roles Set Role = @Role, Description = @Description, SuperUser = @SuperUser, Administrator = @Administrator, Publisher = @Publisher, Scheduler = @Scheduler, AdminRibbonDisplay = @AdminRibbonDisplay WHERE RoleID = @RoleID"

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@Role", SqlDbType.VarChar).Value = securityRole.Role
            ' A blank or whitespace-only description is stored as NULL instead of as the blank
            ' text; for example, "  " trims to length 0 and is sent as DBNull. Description must
            ' not be Nothing, because Trim is called on it.
            If securityRole.Description.Trim.Length > 0 Then
                DBCommand.Parameters.Add("@Description", SqlDbType.VarChar).Value = securityRole.Description
            Else
                DBCommand.Parameters.Add("@Description", SqlDbType.VarChar).Value = DBNull.Value
            End If
            DBCommand.Parameters.Add("@SuperUser", SqlDbType.Bit).Value = securityRole.IsSuperUser
            DBCommand.Parameters.Add("@Administrator", SqlDbType.Bit).Value = securityRole.IsAdministrator
            DBCommand.Parameters.Add("@Publisher", SqlDbType.Bit).Value = securityRole.IsPublisher
            DBCommand.Parameters.Add("@Scheduler", SqlDbType.Bit).Value = securityRole.IsScheduler

            DBCommand.Parameters.Add("@AdminRibbonDisplay", SqlDbType.Int).Value = securityRole.AdminRibbonDisplay

            ' RoleID appears only in the WHERE clause, so the update never changes a role's ID.
            DBCommand.Parameters.Add("@RoleID", SqlDbType.Int).Value = securityRole.ID

            DBConnection.Open()
            Return ExecuteNonQuery(DBCommand) = 1
        End Using

    End Function

    ''' <summary>
    ''' Inserts a new role using the same blank-description rule as UpdateSecurityRole and returns
    ''' the identity value the server reports afterwards. The new ID is not written back into the
    ''' passed object; callers take it from the return value.
    ''' </summary>
    Public Overrides Function InsertSecurityRole(ByVal securityRole As SecurityRoleDetails) As Integer

        Dim sSQL As String = "INSERT INTO Roles (Role, Description, SuperUser, Administrator, Publisher, Scheduler, AdminRibbonDisplay) VALUES (@Role, @Description, @SuperUser, @Administrator, @Publisher, @Scheduler, @AdminRibbonDisplay)"

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@Role", SqlDbType.VarChar).Value = securityRole.Role
            If securityRole.Description.Trim.Length > 0 Then
                DBCommand.Parameters.Add("@Description", SqlDbType.VarChar).Value = securityRole.Description
            Else
                DBCommand.Parameters.Add("@Description", SqlDbType.VarChar).Value = DBNull.Value
            End If
            DBCommand.Parameters.Add("@SuperUser", SqlDbType.Bit).Value = securityRole.IsSuperUser
            DBCommand.Parameters.Add("@Administrator", SqlDbType.Bit).Value = securityRole.IsAdministrator
            DBCommand.Parameters.Add("@Publisher", SqlDbType.Bit).Value = securityRole.IsPublisher
            DBCommand.Parameters.Add("@Scheduler", SqlDbType.Bit).Value = securityRole.IsScheduler

            DBCommand.Parameters.Add("@AdminRibbonDisplay", SqlDbType.Int).Value = securityRole.AdminRibbonDisplay

            DBConnection.Open()
            ExecuteNonQuery(DBCommand)
            ' @@IDENTITY is session-scoped, so it is read on the same open connection right after
            ' the insert; on a fresh connection it would not reflect this insert. CInt converts
            ' the numeric value the server returns.
            Return CInt(New SqlCommand("Select @@IDENTITY", DBConnection).ExecuteScalar)

        End Using

    End Function

    ''' <summary>
    ''' Removes only the Roles row and returns True only when exactly one row was deleted. Rows in
    ''' other tables that reference the role are not touched by this statement.
    ''' </summary>
    Public Overrides Function DeleteSecurityRoleByID(ByVal roleID As Integer) As Boolean

        Dim sSQL As String = "DELETE FROM Roles WHERE RoleID = @RoleID"

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

            DBConnection.Open()
            Return ExecuteNonQuery(DBCommand) = 1
        End Using

    End Function

    ''' <summary>
    ''' Returns all row-security rules with their role name and folder name joined in, sorted by
    ''' folder and then role. The inner joins leave out any rule whose role or folder row does not
    ''' exist.
    ''' </summary>
    Public Overrides Function GetRowSecurity() As List(Of RowSecurityDetails)

        Dim sSQL As String = "Select RowSecurity.*, Roles.Role, Folders.Folder FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity On Roles.RoleID = RowSecurity.RoleID) On Folders.FolderID = RowSecurity.FolderID ORDER BY Folder, Role "

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBConnection.Open()
            Return GetRowSecurityCollectionFromReader(ExecuteReader(DBCommand))

        End Using

    End Function

    Public Overrides Function GetRowSecurityByRoleIDs(ByVal roleIDArray As String) As List(Of RowSecurityDetails)

        Dim roleIDParameters As New List(Of String)
        Dim roleIDValues As New List(Of Integer)
        If roleIDArray IsNot Nothing Then
            For Each roleIDText As String In roleIDArray.Split(","c)
                Dim roleIDValue As Integer
                If Integer.TryParse(roleIDText, roleIDValue) Then
                    ' The number in each name is the list count before the Add, so it equals the
                    ' index used when the values are bound below.
                    roleIDParameters.Add("@RoleID" & roleIDParameters.Count.ToString)
                    roleIDValues.Add(roleIDValue)
                End If
            Next
        End If
        ' If no entry was valid, the clause becomes IN (NULL), which matches no row. The query
        ' still runs and returns an empty result, where an empty IN () would be a syntax error.
        If roleIDParameters.Count = 0 Then roleIDParameters.Add("NULL")

        Dim sSQL As String = "Select RowSecurity.*, Roles.Role, Folders.Folder FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity On Roles.RoleID = RowSecurity.RoleID) On Folders.FolderID = RowSecurity.FolderID WHERE Roles.RoleID In (" & String.Join(", ", roleIDParameters) & ") ORDER BY Folder, Role "

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            ' Binds roleIDValues(i) to @RoleIDi. The two lists were filled together, so each name
            ' lines up with its value.
            For index As Integer = 0 To roleIDValues.Count - 1
                DBCommand.Parameters.Add("@RoleID" & index.ToString, SqlDbType.Int).Value = roleIDValues(index)
            Next

            DBConnection.Open()
            Return GetRowSecurityCollectionFromReader(ExecuteReader(DBCommand))

        End Using

    End Function

    ''' <summary>
    ''' Returns the single rule with this RSRowID, joined to its role and folder names. It returns
    ''' Nothing when no row matches, which also happens when the rule's role or folder row is
    ''' missing.
    ''' </summary>
    Public Overrides Function GetRowSecurityByID(ByVal rowID As Integer) As RowSecurityDetails

        Dim sSQL As String = "Select RowSecurity.*, Roles.Role, Folders.Folder FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity On Roles.RoleID = RowSecurity.RoleID) On Folders.FolderID = RowSecurity.FolderID WHERE RSRowID = @RowID "

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@RowID", SqlDbType.Int).Value = rowID

            DBConnection.Open()

            Dim rs As IDataReader = ExecuteReader(DBCommand, CommandBehavior.SingleRow)
            If rs.Read Then Return GetRowSecurityFromReader(rs)
            Return Nothing
        End Using

    End Function

    Public Overrides Function InsertRowSecurity(ByVal record As RowSecurityDetails) As Integer

        Dim sSQL As String = "INSERT INTO RowSecurity (RoleID, FolderID, [Table], [Column], [Operator], [Value]) VALUES (@RoleID, @FolderID, @Table, @Column, @Operator, @Value)"

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@RoleID", SqlDbType.Int).Value = record.RoleID
            DBCommand.Parameters.Add("@FolderID", SqlDbType.Int).Value = record.FolderID
            DBCommand.Parameters.Add("@Table", SqlDbType.VarChar).Value = record.Table
            DBCommand.Parameters.Add("@Column", SqlDbType.VarChar).Value = record.Column
            DBCommand.Parameters.Add("@Operator", SqlDbType.VarChar).Value = record.RowOperator
            DBCommand.Parameters.Add("@Value", SqlDbType.VarChar).Value = record.Value

            DBConnection.Open()
            ExecuteNonQuery(DBCommand)
            Return CInt(New SqlCommand("Select @@IDENTITY", DBConnection).ExecuteScalar)

        End Using

    End Function

    ''' <summary>
    ''' Rewrites every field of the rule identified by record.ID, moving the rule to another role or
    ''' folder if those IDs changed. It returns True only when exactly one row was updated.
    ''' </summary>
    Public Overrides Function UpdateRowSecurity(ByVal record As RowSecurityDetails) As Boolean

        Dim sSQL As String = "UPDATE RowSecurity Set RoleID = @RoleID, FolderID = @FolderID, [Table] = @Table, [Column] = @Column, [Operator] = @Operator, [Value] = @Value WHERE RSRowID = @RowID"

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@RoleID", SqlDbType.Int).Value = record.RoleID
            DBCommand.Parameters.Add("@FolderID", SqlDbType.Int).Value = record.FolderID
            DBCommand.Parameters.Add("@Table", SqlDbType.VarChar).Value = record.Table
            DBCommand.Parameters.Add("@Column", SqlDbType.VarChar).Value = record.Column
            DBCommand.Parameters.Add("@Operator", SqlDbType.VarChar).Value = record.RowOperator
            DBCommand.Parameters.Add("@Value", SqlDbType.VarChar).Value = record.Value
            DBCommand.Parameters.Add("@RowID", SqlDbType.Int).Value = record.ID

            DBConnection.Open()
            Return ExecuteNonQuery(DBCommand) = 1
        End Using

    End Function

    ''' <summary>
    ''' Deletes one rule by its RSRowID and requires exactly one deleted row for True. The role and
    ''' folder variants below treat any positive count as success.
    ''' </summary>
    Public Overrides Function DeleteRowSecurityByRowID(ByVal rowID As Integer) As Boolean

        Dim sSQL As String = "DELETE FROM RowSecurity WHERE RSRowID = @RowID"

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@RowID", SqlDbType.Int).Value = rowID

            DBConnection.Open()
            Return ExecuteNonQuery(DBCommand) = 1
        End Using

    End Function

    ''' <summary>
    ''' A role can have several rules. The result is True when at least one row was deleted, and
    ''' False when the role had none.
    ''' </summary>
    Public Overrides Function DeleteRowSecurityByRoleID(ByVal roleID As Integer) As Boolean

        Dim sSQL As String = "DELETE FROM RowSecurity WHERE RoleID = @RoleID"

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

            DBConnection.Open()
            Return ExecuteNonQuery(DBCommand) > 0
        End Using

    End Function

    ''' <summary>
    ''' Same rule as above: True when at least one rule was removed for the folder.
    ''' </summary>
    Public Overrides Function DeleteRowSecurityByFolderID(ByVal folderID As Integer) As Boolean

        Dim sSQL As String = "DELETE FROM RowSecurity WHERE FolderID = @FolderID"

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@FolderID", SqlDbType.Int).Value = folderID

            DBConnection.Open()
            Return ExecuteNonQuery(DBCommand) > 0
        End Using

    End Function

    ''' <summary>
    ''' Removes the schedule group with this GroupID and returns True only when exactly one row was
    ''' deleted.
    ''' </summary>
    Public Overrides Function DeleteScheduleGroupByID(ByVal groupID As Integer) As Boolean

        Dim sSQL As String = "DELETE FROM ScheduleGroups WHERE GroupID = @GroupID"

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As SqlCommand = New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@GroupID", SqlDbType.Int).Value = groupID

            DBConnection.Open()
            Return ExecuteNonQuery(DBCommand) = 1
        End Using

    End Function

    ''' <summary>
    ''' Returns the matching schedule group built by GetScheduleGroupFromReader, or Nothing when the
    ''' ID is unknown. SingleRow limits the read to the first match.
    ''' </summary>
    Public Overrides Function GetScheduleGroupByID(ByVal groupID As Integer) As ScheduleGroupDetails

        Dim sSQL As String = "Select * FROM ScheduleGroups WHERE GroupID = @GroupID "

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBCommand.Parameters.Add("@GroupID", SqlDbType.Int).Value = groupID

            DBConnection.Open()

            Dim rs As IDataReader = ExecuteReader(DBCommand, CommandBehavior.SingleRow)
            If rs.Read Then Return GetScheduleGroupFromReader(rs)
            Return Nothing
        End Using

    End Function

    ''' <summary>
    ''' Lists every schedule group, sorted by GroupDescription.
    ''' </summary>
    Public Overrides Function GetScheduleGroups() As List(Of ScheduleGroupDetails)

        Dim sSQL As String = "Select * FROM ScheduleGroups ORDER BY GroupDescription "

        Using DBConnection As New SqlConnection(ConnectionString)

            Dim DBCommand As New SqlCommand(sSQL, DBConnection)
            DBCommand.CommandType = CommandType.Text

            DBConnection.Open()
            Return GetScheduleGroupCollectionFromReader(ExecuteReader(DBCommand))

        End Using

    End Function

#End Region

End Class
End Namespace
