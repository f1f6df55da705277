Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections.Generic

Namespace AccessClient

    Partial Public Class AccessProvider
        Inherits Global.JalnoNix.RSProvider

#Region " Methods "

#Region " Roles "

#Region " User Roles "

        Public Overrides Function GetUserRolesByRoleID(ByVal roleID As Integer) As List(Of UserRoleDetails)

            Dim sqlQuery As String = "SELECT * FROM UserRoles WHERE RoleID = @RoleID"

            Using cn As New System.Data.OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                ' OLE DB binds parameters by their position in the Parameters collection, not by
                ' name. The order of the Add calls must therefore match the order in which the @
                ' placeholders appear in the SQL. This holds for every command in this class.
                cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

                cn.Open()
                ' The reader is turned into a list before the Using block disposes the connection,
                ' because the Return expression is evaluated first. Any code that keeps the reader
                ' and reads it after End Using would find the connection closed.
                Return GetUserRoleCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' Returns the UserRoles rows whose UserID column equals the given user, so these are the
        ''' role memberships held by that user. Rows that only name this user in AssignedUserID are
        ''' not matched.
        ''' </summary>
        Public Overrides Function GetUserRolesByUserID(ByVal userID As Integer) As List(Of UserRoleDetails)

            Dim sqlQuery As String = "SELECT * FROM UserRoles WHERE UserID = @UserID"

            Using cn As New System.Data.OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                cn.Open()
                Return GetUserRoleCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' Rows with AssignedUserID of zero are excluded. So are rows where it is NULL, because
        ''' NULL &gt; 0 is not true in SQL. For example, role 4 with rows (AssignedUserID 0) and
        ''' (AssignedUserID 12) yields only the second row.
        ''' </summary>
        Public Overrides Function GetAssignedUsersByRoleID(ByVal roleID As Integer) As List(Of UserRoleDetails)

            Dim sqlQuery As String = "SELECT * FROM UserRoles WHERE AssignedUserID > 0 AND RoleID = @RoleID"

            Using cn As New System.Data.OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

                cn.Open()
                Return GetUserRoleCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' This mirrors GetAssignedUsersByRoleID but filters on AssignedRoleID &gt; 0. It therefore
        ''' returns the rows of this role that point at another role rather than at a user.
        ''' </summary>
        Public Overrides Function GetAssignedRolesByRoleID(ByVal roleID As Integer) As List(Of UserRoleDetails)

            Dim sqlQuery As String = "SELECT * FROM UserRoles WHERE AssignedRoleID > 0 AND RoleID = @RoleID"

            Using cn As New System.Data.OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

                cn.Open()
                Return GetUserRoleCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        Public Overrides Function GetAdminAssignedRolesByUserID(adminUserID As Integer) As List(Of UserRoleDetails)

            ' The join keeps only UserRoles rows for this user whose Roles row has Administrator =
            ' -1, which is how the Access engine stores a true yes/no value. Only the UserRoles
            ' columns are selected, so the result has the same shape as the other user-role
            ' queries.
            Dim sqlQuery As String = "SELECT UserRoles.* FROM Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID WHERE (Roles.Administrator=-1) And (UserRoles.UserID = @UserID)"

            Using cn As New System.Data.OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = adminUserID

                cn.Open()
                Return GetUserRoleCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' This method runs three separate queries. First it collects the admin's RoleIDs, then the
        ''' AssignedUserIDs under those roles, then the rows of roleID whose AssignedUserID is in
        ''' that set. For example, admin 5 holding roles 2 and 9 gives "2,9". If users 11 and 14 are
        ''' assigned under those roles, that gives "11,14". The result is the rows of roleID with
        ''' AssignedUserID 11 or 14.
        ''' </summary>
        Public Overrides Function GetAdminAssignedUsersByRoleID(ByVal roleID As Integer, ByVal adminUserID As Integer) As List(Of UserRoleDetails)

            ' this method is complex because an admin role is assigned to an administrator but
            ' as an admin that person can assign users to roles associated with that admin role
            ' but can't assign the admin role to anyone else.  Ugh!  Okay, so we get all the roles that
            ' a user is assigned by getting this list of roles from RoleID column of UserRoles table where UserID = adminUserID param.  Then we get
            ' the list of users from UserRoles table where RoleID in the above role list.  What a mess!  There is
            ' probably an easier way but this SOB works...

            Dim sqlQueryGetAdminRoleList As String = "SELECT RoleID FROM UserRoles WHERE UserID = @UserID"

            ' Both lists are built as comma-separated text with a trailing comma after each ID.
            ' The trailing comma is removed before either list is used in an IN clause.
            Dim roleIDList As String = ""
            Dim assignedUserIDList As String = ""

            Using cn As New System.Data.OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQueryGetAdminRoleList, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = adminUserID

                cn.Open()
                ' The whole reader is consumed inside the Using block, while the connection is
                ' still open.
                Dim result As IDataReader = ExecuteReader(cmd)

                Do While result.Read()
                    roleIDList = roleIDList & result("RoleID").ToString & ","
                Loop

            End Using

            ' The reverse, Remove(0, 1), reverse sequence drops the trailing comma. For example,
            ' "2,9," reversed is ",9,2". Removing the first character gives "9,2", and reversing
            ' again gives "2,9".
            If roleIDList.Trim.Length > 0 Then
                roleIDList = StrReverse(roleIDList)
                roleIDList = roleIDList.Remove(0, 1)
                roleIDList = StrReverse(roleIDList)
            End If

            ' roleIDList will not be empty because only admins will call this method

            Dim sqlQuery As String = "SELECT AssignedUserID FROM UserRoles WHERE UserRoles.AssignedUserID > 0 And RoleID IN (" & roleIDList & ")"

            ' The role IDs are spliced directly into the SQL text because an IN list cannot be
            ' bound as a single OLE DB parameter. The values come from the RoleID column read just
            ' above.
            Using cn As New System.Data.OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cn.Open()
                Dim result As IDataReader = ExecuteReader(cmd)

                ' A user assigned under several of the admin's roles appears more than once in
                ' this list. Repeated values inside IN do not change which rows match.
                Do While result.Read()
                    assignedUserIDList = assignedUserIDList & result("AssignedUserID").ToString & ","
                Loop
            End Using

            ' When no users are assigned under the admin's roles, the method returns Nothing
            ' instead of an empty list. Callers must test for Nothing, as
            ' DeleteAdminAssignedUsersByRoleID does.
            If assignedUserIDList.Trim.Length > 0 Then
                assignedUserIDList = StrReverse(assignedUserIDList)
                assignedUserIDList = assignedUserIDList.Remove(0, 1)
                assignedUserIDList = StrReverse(assignedUserIDList)

                ' Only the RoleID is bound as a parameter here; the assigned-user list is part of
                ' the text. The result is limited to roleID even though the user list was gathered
                ' across all of the admin's roles.
                Dim sqlQuerySelectRoleAndUser As String = "SELECT * FROM UserRoles WHERE RoleID = @RoleID And AssignedUserID IN (" & assignedUserIDList & ")"

                Using cn As New System.Data.OleDb.OleDbConnection(ConnectionString)
                    Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQuerySelectRoleAndUser, cn)
                    cmd.CommandType = CommandType.Text

                    cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

                    cn.Open()

                    Return GetUserRoleCollectionFromReader(ExecuteReader(cmd))
                End Using
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Inserts one UserRoles row and returns the new autonumber key.
        ''' </summary>
        Public Overrides Function InsertUserRole(ByVal userRole As UserRoleDetails) As Integer

            Dim sqlQuery As String = "INSERT INTO UserRoles(RoleID, UserID, AssignedRoleID, AssignedUserID, ModifiedBy, ModifiedDate) VALUES (@RoleID, @UserID, @AssignedRoleID, @AssignedUserID, @ModifiedBy, @ModifiedDate)"

            Using cn As New OleDbConnection(ConnectionString)

                Dim cmd As New OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                ' These Add calls follow the column order of the INSERT statement, as positional
                ' binding requires. ModifiedBy goes as text and ModifiedDate as a date.
                cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = userRole.RoleID
                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userRole.UserID
                cmd.Parameters.Add("@AssignedRoleID", OleDbType.Integer).Value = userRole.AssignedRoleID
                cmd.Parameters.Add("@AssignedUserID", OleDbType.Integer).Value = userRole.AssignedUserID
                cmd.Parameters.Add("@ModifiedBy", OleDbType.VarChar).Value = userRole.ModifiedBy
                cmd.Parameters.Add("@ModifiedDate", OleDbType.Date).Value = userRole.ModifiedDate

                cn.Open()
                ' @@IDENTITY returns the last autonumber generated on this connection. It must
                ' therefore run on the same open connection, straight after the insert and before
                ' the Using block closes it.
                ExecuteNonQuery(cmd)

                ' Get the ID of the inserted row 
                Dim userRoleID As Integer = CType(New OleDbCommand("SELECT @@IDENTITY", cn).ExecuteScalar, Integer)

                Return userRoleID
            End Using

        End Function

        ''' <summary>
        ''' Deletes by the primary key. It returns True only when exactly one row was removed, so a
        ''' missing ID gives False.
        ''' </summary>
        Public Overrides Function DeleteUserRoleByID(ByVal userRoleID As Integer) As Boolean

            Dim sqlQuery As String = "DELETE FROM UserRoles WHERE UserRoleID = @UserRoleID"

            Using cn As New OleDbConnection(ConnectionString)
                Dim cmd As New OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserRoleID", OleDbType.Integer).Value = userRoleID

                cn.Open()
                Dim result As Integer = ExecuteNonQuery(cmd)

                Return (result = 1)
            End Using

        End Function

        ''' <summary>
        ''' Any number of rows may match a role, so success means at least one row was deleted. A
        ''' role with no UserRoles rows gives False even though nothing failed.
        ''' </summary>
        Public Overrides Function DeleteUserRoleByRoleID(ByVal roleID As Integer) As Boolean

            Dim sqlQuery As String = "DELETE FROM UserRoles WHERE RoleID = @RoleID"

            Using cn As New OleDbConnection(ConnectionString)
                Dim cmd As New OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

                cn.Open()
                Dim result As Integer = ExecuteNonQuery(cmd)

                Return (result >= 1)
            End Using

        End Function

        ''' <summary>
        ''' Only rows of this role with a positive AssignedRoleID are removed. Rows that carry only
        ''' an AssignedUserID are left in place.
        ''' </summary>
        Public Overrides Function DeleteAssignedUserRoleByRoleID(ByVal roleID As Integer) As Boolean

            Dim sqlQuery As String = "DELETE FROM UserRoles WHERE AssignedRoleID > 0 AND RoleID = @RoleID"

            Using cn As New OleDbConnection(ConnectionString)
                Dim cmd As New OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

                cn.Open()
                Dim result As Integer = ExecuteNonQuery(cmd)

                Return (result >= 1)
            End Using

        End Function

        ''' <summary>
        ''' This is the counterpart of DeleteAssignedUserRoleByRoleID. It removes the rows of this
        ''' role that assign a user, leaving role-to-role rows alone.
        ''' </summary>
        Public Overrides Function DeleteAssignedUsersByRoleID(ByVal roleID As Integer) As Boolean

            Dim sqlQuery As String = "DELETE FROM UserRoles WHERE AssignedUserID > 0 AND RoleID = @RoleID"

            Using cn As New OleDbConnection(ConnectionString)
                Dim cmd As New OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

                cn.Open()
                Dim result As Integer = ExecuteNonQuery(cmd)

                Return (result >= 1)
            End Using

        End Function

        ''' <summary>
        ''' Deletion is limited to the rows GetAdminAssignedUsersByRoleID reports for this admin.
        ''' Users assigned to the role through roles the admin does not hold are untouched.
        ''' </summary>
        Public Overrides Function DeleteAdminAssignedUsersByRoleID(ByVal roleID As Integer, ByVal adminUserID As Integer) As Boolean

            ' Let's get the assigned users that the admin user can deassign
            Dim assignedUsers As List(Of UserRoleDetails) = GetAdminAssignedUsersByRoleID(roleID, adminUserID)

            ' A Nothing result means no assignable users were found, and the loop is skipped
            ' entirely.
            If assignedUsers IsNot Nothing Then
                For Each userRoleItem As UserRoleDetails In assignedUsers
                    Dim sqlQuery As String = "DELETE FROM UserRoles WHERE UserRoleID = @UserRoleID"

                    ' Each row is deleted with its own connection and command, keyed on the row's
                    ' ID. One failure therefore does not undo the deletes that already ran.
                    Using cn As New OleDbConnection(ConnectionString)
                        Dim cmd As New OleDbCommand(sqlQuery, cn)
                        cmd.CommandType = CommandType.Text

                        cmd.Parameters.Add("@UserRoleID", OleDbType.Integer).Value = userRoleItem.ID

                        cn.Open()
                        ExecuteNonQuery(cmd)
                    End Using

                Next
            End If

            ' The return value is True whenever no exception occurs, including when zero rows were
            ' deleted.
            Return True

        End Function

        ''' <summary>
        ''' This matches the UserID column, the user holding the role. Rows that name the user only
        ''' in AssignedUserID are handled by DeleteUserRoleByAssignedUserID.
        ''' </summary>
        Public Overrides Function DeleteUserRoleByUserID(ByVal userID As Integer) As Boolean

            Dim sqlQuery As String = "DELETE FROM UserRoles WHERE UserID = @UserID"

            Using cn As New OleDbConnection(ConnectionString)
                Dim cmd As New OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                cn.Open()
                Dim result As Integer = ExecuteNonQuery(cmd)

                Return (result >= 1)
            End Using

        End Function

        ''' <summary>
        ''' This removes every row, across all roles, in which this user is the assigned user.
        ''' </summary>
        Public Overrides Function DeleteUserRoleByAssignedUserID(ByVal assignedUserID As Integer) As Boolean

            Dim sqlQuery As String = "DELETE FROM UserRoles WHERE AssignedUserID = @AssignedUserID"

            Using cn As New OleDbConnection(ConnectionString)
                Dim cmd As New OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@AssignedUserID", OleDbType.Integer).Value = assignedUserID

                cn.Open()
                Dim result As Integer = ExecuteNonQuery(cmd)

                Return (result >= 1)
            End Using

        End Function

#End Region

#End Region

#Region " Users "

        ''' <summary>
        ''' [User] is bracketed so the engine reads it as a column name rather than a keyword. The
        ''' same bracketing appears in every query on that column.
        ''' </summary>
        Public Overrides Function GetAllUsers() As List(Of UserDetails)

            Dim sqlQuery As String = "SELECT * FROM Users ORDER BY Users.[User] ASC"

            Using cn As New OleDb.OleDbConnection(ConnectionString)

                Dim cmd As New OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cn.Open()
                Return GetUserCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' Finds the users assigned under any role the given user holds. It uses the same
        ''' comma-list building as GetAdminAssignedUsersByRoleID.
        ''' </summary>
        Public Overrides Function GetAssignedAdminUsers(userID As Integer) As List(Of UserDetails)

            Dim sqlQueryGetAdminRoleList As String = "SELECT RoleID FROM UserRoles WHERE UserID = @UserID"

            Dim roleIDList As String = ""

            Using cn As New System.Data.OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQueryGetAdminRoleList, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                cn.Open()
                Dim result As IDataReader = ExecuteReader(cmd)

                Do While result.Read()
                    roleIDList = roleIDList & result("RoleID").ToString & ","
                Loop

            End Using

            ' Unlike GetAdminAssignedUsersByRoleID, an empty role list returns an empty list here.
            ' This also avoids running a query with an empty IN clause.
            If roleIDList.Trim.Length > 0 Then
                roleIDList = StrReverse(roleIDList)
                roleIDList = roleIDList.Remove(0, 1)
                roleIDList = StrReverse(roleIDList)
            Else
                Return New List(Of UserDetails)
            End If

            ' DISTINCT keeps a user listed once even when several UserRoles rows assign them under
            ' the given roles. The result is sorted by login name.
            Dim sqlQuery As String = "SELECT DISTINCT Users.* FROM Users INNER JOIN UserRoles ON Users.UserID = UserRoles.AssignedUserID WHERE UserRoles.AssignedUserID > 0 AND RoleID IN (" & roleIDList & ") ORDER BY Users.[User] ASC"

            Using cn As New OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cn.Open()
                Return GetUserCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' SingleRow asks the provider for at most one row, so if several users shared a login only
        ''' the first returned would be used. The method returns Nothing when no row matches.
        ''' </summary>
        Public Overrides Function GetUserByUserName(ByVal userName As String) As UserDetails

            Dim sqlQuery As String = "SELECT * FROM Users WHERE [User] = @UserName"

            Using connection As New OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New OleDb.OleDbCommand(sqlQuery, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserName", OleDbType.VarChar).Value = userName

                connection.Open()
                Dim result As IDataReader = ExecuteReader(cmd, CommandBehavior.SingleRow)

                If result.Read() Then
                    Return GetUserFromReader(result)
                Else
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' Looks up by the UserID key and returns Nothing when no such user exists.
        ''' </summary>
        Public Overrides Function GetUserByID(ByVal userID As Integer) As UserDetails

            Dim sqlQuery As String = "SELECT * FROM Users WHERE UserID = @UserID"

            Using connection As New OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New OleDb.OleDbCommand(sqlQuery, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                connection.Open()
                Dim result As IDataReader = ExecuteReader(cmd, CommandBehavior.SingleRow)

                If result.Read() Then
                    Return GetUserFromReader(result)
                Else
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' Both values must match the stored ones as the database compares them. A Nothing result
        ''' does not tell the caller whether the login or the password was wrong.
        ''' </summary>
        Public Overrides Function GetUserByUserNameAndPassword(ByVal userName As String, ByVal password As String) As UserDetails

            Dim sqlQuery As String = "SELECT * FROM Users WHERE [User] = @UserName AND Password = @Password"

            Using connection As New OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New OleDb.OleDbCommand(sqlQuery, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserName", OleDbType.VarChar).Value = userName
                cmd.Parameters.Add("@Password", OleDbType.VarChar).Value = password

                connection.Open()
                Dim result As IDataReader = ExecuteReader(cmd, CommandBehavior.SingleRow)

                If result.Read() Then
                    Return GetUserFromReader(result)
                Else
                    Return Nothing
                End If
            End Using

        End Function

        ''' <summary>
        ''' The join has no DISTINCT, so a user with more than one UserRoles row for this role
        ''' appears once per row.
        ''' </summary>
        Public Overrides Function GetUsersInRole(ByVal roleID As Integer) As List(Of UserDetails)

            Dim sqlQuery As String = "SELECT Users.* FROM Users INNER JOIN UserRoles ON Users.UserID = UserRoles.UserID " & _
                "WHERE UserRoles.RoleID = @RoleID"

            Using cn As New OleDbConnection(ConnectionString)

                Dim cmd As New OleDbCommand(sqlQuery, cn)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@RoleID", OleDbType.Integer).Value = roleID

                cn.Open()
                Return GetUserCollectionFromReader(ExecuteReader(cmd))
            End Using

        End Function

        ''' <summary>
        ''' Only the presence of a row is checked. True means at least one Users row has this login,
        ''' and no other column is read.
        ''' </summary>
        Public Overrides Function UserLoginExistsInDB(ByVal userLogin As String) As Boolean

            Dim sqlQuery As String = "SELECT [User] FROM Users WHERE [User] = @UserLogin"

            Dim result As Boolean = False

            Using connection As New OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New OleDb.OleDbCommand(sqlQuery, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserLogin", OleDbType.VarChar).Value = userLogin

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(cmd, CommandBehavior.SingleRow)
                If reader.Read() Then
                    result = True
                End If
            End Using

            Return result

        End Function

        ''' <summary>
        ''' Returns False when no user has this login. Otherwise the WindowsUserID column is
        ''' converted with CBool and returned.
        ''' </summary>
        Public Overrides Function IsWindowsIntegratedSecurityOn(ByVal userLogin As String) As Boolean

            Dim result As Boolean = False
            Dim sqlQuery As String = "SELECT WindowsUserID FROM Users WHERE [User] = @UserLogin"

            Using connection As New OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New OleDb.OleDbCommand(sqlQuery, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserLogin", OleDbType.VarChar).Value = userLogin

                connection.Open()
                Dim reader As IDataReader = ExecuteReader(cmd, CommandBehavior.SingleRow)
                If reader.Read() Then
                    result = CBool(reader("WindowsUserID"))
                End If

                Return result
            End Using

        End Function

        ''' <summary>
        ''' Overwrites every listed column of the user identified by user.ID, so any field left
        ''' blank on the object is cleared in the table.
        ''' </summary>
        Public Overrides Function UpdateUser(user As UserDetails) As Integer

            Dim sqlQuery As String = "UPDATE Users SET [User] = @User, FirstName = @FirstName, LastName = @LastName, " & _
                "Email = @Email, [Password] = @Password, WindowsUserID = @WindowsUserID, Active = @Active, UserID2 = @UserID2, UserID3 = @UserID3, UserID4 = @UserID4, UserID5 = @UserID5 " & _
                "WHERE UserID = @UserID"

            Using connection As New System.Data.OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQuery, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@User", OleDbType.VarChar).Value = user.UserLogin
                ' A blank or whitespace-only string is stored as NULL rather than as an empty
                ' string. Each of these string properties must be non-Nothing, because Trim is
                ' called on it before the test.
                If user.FirstName.Trim.Length > 0 Then
                    cmd.Parameters.Add("@FirstName", OleDbType.VarChar).Value = user.FirstName
                Else
                    cmd.Parameters.Add("@FirstName", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.LastName.Trim.Length > 0 Then
                    cmd.Parameters.Add("@LastName", OleDbType.VarChar).Value = user.LastName
                Else
                    cmd.Parameters.Add("@LastName", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.Email.Trim.Length > 0 Then
                    cmd.Parameters.Add("@Email", OleDbType.VarChar).Value = user.Email
                Else
                    cmd.Parameters.Add("@Email", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.Password.Trim.Length > 0 Then
                    cmd.Parameters.Add("@Password", OleDbType.VarChar).Value = user.Password
                Else
                    cmd.Parameters.Add("@Password", OleDbType.VarChar).Value = DBNull.Value
                End If
                ' The two flags are bound as OLE DB booleans straight from the object, with no
                ' blank-to-NULL rule.
                cmd.Parameters.Add("@WindowsUserID", OleDbType.Boolean).Value = user.WindowsUserID
                cmd.Parameters.Add("@Active", OleDbType.Boolean).Value = user.Active
                If user.UserID2.Trim.Length > 0 Then
                    cmd.Parameters.Add("@UserID2", OleDbType.VarChar).Value = user.UserID2
                Else
                    cmd.Parameters.Add("@UserID2", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.UserID3.Trim.Length > 0 Then
                    cmd.Parameters.Add("@UserID3", OleDbType.VarChar).Value = user.UserID3
                Else
                    cmd.Parameters.Add("@UserID3", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.UserID4.Trim.Length > 0 Then
                    cmd.Parameters.Add("@UserID4", OleDbType.VarChar).Value = user.UserID4
                Else
                    cmd.Parameters.Add("@UserID4", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.UserID5.Trim.Length > 0 Then
                    cmd.Parameters.Add("@UserID5", OleDbType.VarChar).Value = user.UserID5
                Else
                    cmd.Parameters.Add("@UserID5", OleDbType.VarChar).Value = DBNull.Value
                End If
                ' @UserID is added last because its placeholder sits in the WHERE clause, after
                ' all the SET placeholders.
                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = user.ID

                connection.Open()

                ' Returns the number of rows updated, which is 0 when no user has the given ID.
                Return ExecuteNonQuery(cmd)
            End Using

        End Function

        ''' <summary>
        ''' Applies the same blank-to-NULL rules as UpdateUser. LastLogon is not among the inserted
        ''' columns, so this statement never sets it.
        ''' </summary>
        Public Overrides Function InsertUser(user As UserDetails) As Integer

            Dim sqlQuery As String = "INSERT INTO Users ([User], FirstName, LastName, Email, [Password], WindowsUserID, Active, UserID2, UserID3, UserID4, UserID5) " & _
                " VALUES (@User, @FirstName, @LastName, @Email, @Password, @WindowsUserID, @Active, @UserID2, @UserID3, @UserID4, @UserID5)"

            Using connection As New System.Data.OleDb.OleDbConnection(ConnectionString)

                Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQuery, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@User", OleDbType.VarChar).Value = user.UserLogin
                If user.FirstName.Trim.Length > 0 Then
                    cmd.Parameters.Add("@FirstName", OleDbType.VarChar).Value = user.FirstName
                Else
                    cmd.Parameters.Add("@FirstName", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.LastName.Trim.Length > 0 Then
                    cmd.Parameters.Add("@LastName", OleDbType.VarChar).Value = user.LastName
                Else
                    cmd.Parameters.Add("@LastName", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.Email.Trim.Length > 0 Then
                    cmd.Parameters.Add("@Email", OleDbType.VarChar).Value = user.Email
                Else
                    cmd.Parameters.Add("@Email", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.Password.Trim.Length > 0 Then
                    cmd.Parameters.Add("@Password", OleDbType.VarChar).Value = user.Password
                Else
                    cmd.Parameters.Add("@Password", OleDbType.VarChar).Value = DBNull.Value
                End If
                cmd.Parameters.Add("@WindowsUserID", OleDbType.Boolean).Value = user.WindowsUserID
                cmd.Parameters.Add("@Active", OleDbType.Boolean).Value = user.Active
                If user.UserID2.Trim.Length > 0 Then
                    cmd.Parameters.Add("@UserID2", OleDbType.VarChar).Value = user.UserID2
                Else
                    cmd.Parameters.Add("@UserID2", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.UserID3.Trim.Length > 0 Then
                    cmd.Parameters.Add("@UserID3", OleDbType.VarChar).Value = user.UserID3
                Else
                    cmd.Parameters.Add("@UserID3", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.UserID4.Trim.Length > 0 Then
                    cmd.Parameters.Add("@UserID4", OleDbType.VarChar).Value = user.UserID4
                Else
                    cmd.Parameters.Add("@UserID4", OleDbType.VarChar).Value = DBNull.Value
                End If
                If user.UserID5.Trim.Length > 0 Then
                    cmd.Parameters.Add("@UserID5", OleDbType.VarChar).Value = user.UserID5
                Else
                    cmd.Parameters.Add("@UserID5", OleDbType.VarChar).Value = DBNull.Value
                End If

                ' The identity is read on the same connection right after the insert, for the same
                ' reason as in InsertUserRole.
                connection.Open()
                ExecuteNonQuery(cmd)

                ' Get the ID of the inserted row 
                Dim newID As Integer = CType(New OleDb.OleDbCommand("SELECT @@IDENTITY", connection).ExecuteScalar, Integer)

                Return newID

            End Using

        End Function

        ''' <summary>
        ''' This statement deletes only from Users. UserRoles rows naming this user are removed by
        ''' DeleteUserRoleByUserID and DeleteUserRoleByAssignedUserID. True means exactly one user
        ''' row was removed.
        ''' </summary>
        Public Overrides Function DeleteUserByID(ByVal userID As Integer) As Boolean

            Dim sqlQuery As String = "DELETE FROM Users WHERE UserID = @UserID"

            Using connection As New OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New OleDb.OleDbCommand(sqlQuery, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                connection.Open()
                Dim result As Integer = ExecuteNonQuery(cmd)

                Return (result = 1)
            End Using

        End Function

        ''' <summary>
        ''' Stamps LastLogon with Now(), which is the local clock of the machine running this code,
        ''' not the database's clock. It returns the number of rows updated.
        ''' </summary>
        Public Overrides Function UpdateUserLastLogon(ByVal userID As Integer) As Integer

            Dim sqlQuery As String = "UPDATE Users SET LastLogon = @LastLogon WHERE UserID = @UserID"

            Using connection As New OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New OleDb.OleDbCommand(sqlQuery, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@LastLogon", OleDbType.Date).Value = Now()
                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                connection.Open()

                Return ExecuteNonQuery(cmd)
            End Using

        End Function

        ''' <summary>
        ''' This overload is the same update, but the caller supplies the timestamp. That allows a
        ''' logon time to be recorded that is not the current moment.
        ''' </summary>
        Public Overrides Function UpdateUserLastLogon(ByVal userID As Integer, lastLogin As Date) As Integer

            Dim sqlQuery As String = "UPDATE Users SET LastLogon = @LastLogon WHERE UserID = @UserID"

            Using connection As New System.Data.OleDb.OleDbConnection(ConnectionString)
                Dim cmd As New System.Data.OleDb.OleDbCommand(sqlQuery, connection)
                cmd.CommandType = CommandType.Text

                cmd.Parameters.Add("@LastLogon", OleDbType.Date).Value = lastLogin
                cmd.Parameters.Add("@UserID", OleDbType.Integer).Value = userID

                connection.Open()

                Return ExecuteNonQuery(cmd)
            End Using

        End Function

#End Region

#End Region

    End Class

End Namespace
