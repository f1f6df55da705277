Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common


Namespace SqlClient
Partial Public Class SQLProvider
    Inherits RSProvider

#Region "RSProvider Implemented Methods"

#Region "Membership Provider"

#Region "Selects"

    ''' <summary>
    ''' Returns only the UserRoles rows for this role whose AssignedRoleID is above zero, so plain
    ''' membership rows (zero, negative or NULL AssignedRoleID) are left out.
    ''' GetSecurityRoleCollectionFromReader is not used here, because the rows are mapped to
    ''' UserRoleDetails rather than role details.
    ''' </summary>
    Public Overrides Function GetAssignedRolesByRoleID(ByVal roleID As Integer) As List(Of UserRoleDetails)
        Dim commandText As String = "SELECT * FROM UserRoles WHERE AssignedRoleID > 0 AND RoleID = @RoleID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

            connection.Open()

            ' The reader is turned into the list inside the Using block. Once the method returns,
            ' the connection is disposed and the reader could no longer be read.
            Return Me.GetUserRoleCollectionFromReader(Me.ExecuteReader(command))
        End Using
    End Function

    ''' <summary>
    ''' Returns UserRoles rows, not Roles rows: one for each membership this user holds in a role
    ''' whose Administrator flag is 1. Each row keeps its AssignedRoleID and AssignedUserID columns,
    ''' which callers can read to see what that admin row points at.
    ''' </summary>
    Public Overrides Function GetAdminAssignedRolesByUserID(ByVal adminUserID As Integer) As List(Of UserRoleDetails)
        'this will return all the assigned roles that the admin has access to assign to other users.  Should only call
        'this if the current user is in an admin role.
        Dim commandText As String = "SELECT UserRoles.* FROM Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID WHERE (Roles.Administrator=1) And (UserRoles.UserID = @UserID)"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@UserID", SqlDbType.Int).Value = adminUserID

            connection.Open()

            Return Me.GetUserRoleCollectionFromReader(Me.ExecuteReader(command))
        End Using
    End Function

    ''' <summary>
    ''' Uses three queries on three separate connections. It gathers every RoleID the admin holds,
    ''' then every AssignedUserID linked from rows of those roles, then the UserRoles rows of the
    ''' given roleID whose AssignedUserID is in that set. When no assigned users are found it
    ''' returns Nothing rather than an empty list, and DeleteAdminAssignedUsersByRoleID checks for
    ''' that Nothing.
    ''' </summary>
    Public Overrides Function GetAdminAssignedUsersByRoleID(ByVal roleID As Integer, ByVal adminUserID As Integer) As System.Collections.Generic.List(Of UserRoleDetails)
        'this will return all the assigned users that the admin has access to assign to other users.  Should only call
        'this if the current user is in an admin role and is trying to modify the user list for the group that they selected
        'from the admin setup page.  roleid is the role selected on the admin setup page by the admin.
        Dim UserRoleCommandText As String = "SELECT RoleID FROM UserRoles WHERE UserID = @UserID"
        ' Both lists are built as comma-separated text by appending each ID followed by a comma.
        ' The trailing comma is trimmed after each loop.
        Dim roleList As String = ""
        Dim userList As String = ""

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(UserRoleCommandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@UserID", SqlDbType.Int).Value = adminUserID
            connection.Open()
            Dim reader As IDataReader = Me.ExecuteReader(command)
            ' Every role the admin holds is added, not only roles with the Administrator flag. For
            ' example, memberships in roles 3 and 7 build the text "3,7,".
            While reader.Read
                roleList = roleList & reader("RoleID").ToString & ","
            End While
        End Using
        ' Reversing, removing the first character and reversing back drops the trailing comma:
        ' "3,7," becomes ",7,3", then "7,3", then "3,7". The length check comes first because
        ' Remove(0, 1) on an empty string throws.
        If roleList.Trim.Length > 0 Then
            roleList = StrReverse(roleList)
            roleList = roleList.Remove(0, 1)
            roleList = StrReverse(roleList)
        End If

        ' Only rows with AssignedUserID above zero contribute, and there is no DISTINCT. A user
        ' linked from two of the admin's roles therefore appears twice in the list, which does not
        ' change what the later IN filter matches.
        Dim commandText As String = "SELECT AssignedUserID FROM UserRoles WHERE UserRoles.AssignedUserID > 0 AND RoleID IN (" & roleList & ")"
        Using connection2 As New SqlConnection(Me.ConnectionString)
            Dim command2 As New SqlCommand(commandText, connection2)
            command2.CommandType = System.Data.CommandType.Text
            connection2.Open()
            Dim reader2 As IDataReader = Me.ExecuteReader(command2)
            While reader2.Read
                userList = userList & reader2("AssignedUserID").ToString & ","
            End While
        End Using

        ' The same trailing-comma trim as above. If the admin's roles link to no users, the third
        ' query is skipped and control falls through to Return Nothing.
        If userList.Trim.Length > 0 Then
            userList = StrReverse(userList)
            userList = userList.Remove(0, 1)
            userList = StrReverse(userList)

            ' The final filter uses the roleID argument, not the admin's roles. It keeps rows of
            ' that role whose AssignedUserID is one of the users linked from the admin's own
            ' roles.
            Dim commandText2 As String = "SELECT * FROM UserRoles WHERE RoleID = @RoleID AND AssignedUserID IN (" & userList & ")"

            Using connection3 As New SqlConnection(Me.ConnectionString)
                Dim command3 As New SqlCommand(commandText2, connection3)
                command3.CommandType = System.Data.CommandType.Text

                command3.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

                connection3.Open()
                ' The list is built before the Using block disposes connection3, so the caller
                ' gets fully read rows.
                Return Me.GetUserRoleCollectionFromReader(Me.ExecuteReader(command3))
            End Using
        End If

        ' Reached only when userList is empty, meaning no assigned users were found through the
        ' admin's roles.
        Return Nothing

    End Function

#End Region

#Region "Inserts"

    ''' <summary>
    ''' Inserts one UserRoles row and returns the identity value the database generated for it.
    ''' </summary>
    Public Overrides Function InsertUserRole(ByVal userRole As UserRoleDetails) As Integer
        Dim newID As Integer
        Dim commandText As String = "INSERT INTO UserRoles(RoleID, UserID, AssignedRoleID, AssignedUserID, ModifiedBy, ModifiedDate) VALUES " & _
                                    "(@RoleID, @UserID, @AssignedRoleID, @AssignedUserID, @ModifiedBy, @ModifiedDate)"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@RoleID", SqlDbType.Int).Value = userRole.RoleID
            command.Parameters.Add("@UserID", SqlDbType.Int).Value = userRole.UserID
            ' Both assignment columns are written exactly as given. The queries in this class
            ' treat only values above zero as an assignment, so a plain membership row is expected
            ' to carry 0 in them.
            command.Parameters.Add("@AssignedRoleID", SqlDbType.Int).Value = userRole.AssignedRoleID

            command.Parameters.Add("@AssignedUserID", SqlDbType.Int).Value = userRole.AssignedUserID
            command.Parameters.Add("@ModifiedBy", SqlDbType.VarChar).Value = userRole.ModifiedBy
            ' ModifiedDate comes from the object, not from the server clock, so the caller must
            ' set it before calling.
            command.Parameters.Add("@ModifiedDate", SqlDbType.DateTime).Value = userRole.ModifiedDate

            connection.Open()
            Me.ExecuteNonQuery(command)

            ' @@IDENTITY belongs to the session, so it is read on the same still-open connection,
            ' right after the insert. The database returns it as a numeric value, and CType
            ' narrows it to Integer.
            newID = CType(New SqlCommand("SELECT @@IDENTITY", connection).ExecuteScalar, Integer)
        End Using

        Return newID
    End Function

#End Region

#Region "Deletes"

    ''' <summary>
    ''' Deletes by the row's own key, so True means exactly that one row was removed and False means
    ''' no row had this ID.
    ''' </summary>
    Public Overrides Function DeleteUserRoleByID(ByVal userRoleID As Integer) As Boolean
        Dim commandText As String = "DELETE FROM UserRoles WHERE UserRoleID = @UserRoleID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@UserRoleID", SqlDbType.Int).Value = userRoleID

            connection.Open()
            Return (Me.ExecuteNonQuery(command) = 1)
        End Using
    End Function

    ''' <summary>
    ''' Removes every UserRoles row for the role: memberships and assignment rows alike. True when
    ''' at least one row went, False when the role had none.
    ''' </summary>
    Public Overrides Function DeleteUserRoleByRoleID(ByVal roleID As Integer) As Boolean
        Dim commandText As String = "DELETE FROM UserRoles WHERE RoleID = @RoleID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

            connection.Open()
            Return (Me.ExecuteNonQuery(command) > 0)
        End Using
    End Function


    ''' <summary>
    ''' Removes only the role's assignment rows (AssignedRoleID above zero). Membership rows whose
    ''' AssignedRoleID is zero, negative or NULL stay.
    ''' </summary>
    Public Overrides Function DeleteAssignedUserRoleByRoleID(ByVal roleID As Integer) As Boolean
        Dim commandText As String = "DELETE FROM UserRoles WHERE AssignedRoleID > 0 AND RoleID = @RoleID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

            connection.Open()
            Return (Me.ExecuteNonQuery(command) > 0)
        End Using
    End Function

    ''' <summary>
    ''' The same pattern keyed on AssignedUserID: only the role's assigned-user rows are removed,
    ''' and its other rows stay.
    ''' </summary>
    Public Overrides Function DeleteAssignedUsersByRoleID(ByVal roleID As Integer) As Boolean
        Dim commandText As String = "DELETE FROM UserRoles WHERE AssignedUserID > 0 AND RoleID = @RoleID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

            connection.Open()
            Return (Me.ExecuteNonQuery(command) > 0)
        End Using
    End Function

    ''' <summary>
    ''' Deletes exactly the rows that GetAdminAssignedUsersByRoleID returns, one at a time by
    ''' UserRoleID, each on its own connection, so its scope always follows that method's query.
    ''' </summary>
    Public Overrides Function DeleteAdminAssignedUsersByRoleID(ByVal roleID As Integer, ByVal adminUserID As Integer) As Boolean
        'this will delete all the assigned users that the admin has access to.  Should only call
        'this if the current user is in an admin role and is trying to modify the user list for the group that they selected
        'from the admin setup page.  roleid is the role selected on the admin setup page by the admin.
        'To simplify this method, I will call the get method to populate the list of users to delete for this role.  Otherwise,
        'I have to write the query for it here and fuss with it if the get method changes. Plugging in this get into here could create
        'some performance problems if the list if really long, but shouldn't be a problem here..
        Dim assignedUsersList As List(Of UserRoleDetails)
        ' May be Nothing when the admin's roles link to no assigned users. The check below handles
        ' that case.
        assignedUsersList = Me.GetAdminAssignedUsersByRoleID(roleID, adminUserID)

        If assignedUsersList IsNot Nothing Then
            For Each userRole As UserRoleDetails In assignedUsersList
                Dim commandText As String = "DELETE FROM UserRoles WHERE UserRoleID = @UserRoleID"

                Using connection As New SqlConnection(Me.ConnectionString)
                    Dim command As New SqlCommand(commandText, connection)
                    command.CommandType = System.Data.CommandType.Text

                    command.Parameters.Add("@UserRoleID", SqlDbType.Int).Value = userRole.ID

                    connection.Open()
                    ' The affected count is not checked, so a row that is already gone does not
                    ' stop the loop.
                    Me.ExecuteNonQuery(command)
                End Using

            Next
        End If

        ' Always True, even when the list was Nothing or nothing was deleted, so callers cannot
        ' use the result to tell whether rows were removed.
        Return (True)

    End Function

    ''' <summary>
    ''' Removes rows where this user is the member. Rows that only name this user as AssignedUserID
    ''' on another user's row are untouched; DeleteUserRoleByAssignedUserID removes those.
    ''' </summary>
    Public Overrides Function DeleteUserRoleByUserID(ByVal userID As Integer) As Boolean
        Dim commandText As String = "DELETE FROM UserRoles WHERE UserID = @UserID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

            connection.Open()
            Return (Me.ExecuteNonQuery(command) > 0)
        End Using
    End Function

    ''' <summary>
    ''' Counterpart to DeleteUserRoleByUserID. It matches AssignedUserID instead, and returns True
    ''' when at least one row was removed.
    ''' </summary>
    Public Overrides Function DeleteUserRoleByAssignedUserID(ByVal assignedUserID As Integer) As Boolean
        Dim commandText As String = "DELETE FROM UserRoles WHERE AssignedUserID = @AssignedUserID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@AssignedUserID", SqlDbType.Int).Value = assignedUserID

            connection.Open()
            Return (Me.ExecuteNonQuery(command) > 0)
        End Using
    End Function


#End Region

#End Region

#Region "User Provider"

#Region "Selects"

    ''' <summary>
    ''' Returns every user, sorted by login name in ascending order.
    ''' </summary>
    Public Overrides Function GetAllUsers() As List(Of UserDetails)
        Dim commandText As String = "SELECT * FROM Users ORDER BY Users.[User] ASC"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            connection.Open()
            Return Me.GetUserCollectionFromReader(Me.ExecuteReader(command))
        End Using
    End Function


    ''' <summary>
    ''' Works in two steps. It collects every RoleID the user holds as comma-separated text, then
    ''' returns the distinct users named as AssignedUserID on rows of those roles. A user with no
    ''' roles gets an empty list without the second query running.
    ''' </summary>
    Public Overrides Function GetAssignedAdminUsers(ByVal userID As Integer) As List(Of UserDetails)
        Dim UserRoleCommandText As String = "SELECT RoleID FROM UserRoles WHERE UserID = @UserID"
        Dim roleList As String = ""
        Dim commandText As String

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(UserRoleCommandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID
            connection.Open()
            Dim reader As IDataReader = Me.ExecuteReader(command)
            While reader.Read
                ' Builds text such as "2,5," that the block below trims to "2,5".
                roleList = roleList & reader("RoleID").ToString & ","
            End While
        End Using
        If roleList.Trim.Length > 0 Then
            roleList = StrReverse(roleList)
            roleList = roleList.Remove(0, 1)
            roleList = StrReverse(roleList)
        Else
            ' Returning early keeps an empty IN list out of the second query.
            Return New List(Of UserDetails)
        End If
        ' DISTINCT makes a user linked from several of the roles appear once. Only rows with
        ' AssignedUserID above zero can match, and results are ordered by login.
        commandText = "SELECT DISTINCT Users.* FROM Users INNER JOIN UserRoles ON Users.UserID = UserRoles.AssignedUserID WHERE UserRoles.AssignedUserID > 0 AND RoleID IN (" & roleList & ") ORDER BY Users.[User] ASC"

        Using connection2 As New SqlConnection(Me.ConnectionString)
            Dim command2 As New SqlCommand(commandText, connection2)
            command2.CommandType = System.Data.CommandType.Text
            connection2.Open()
            Return Me.GetUserCollectionFromReader(Me.ExecuteReader(command2))
        End Using

    End Function

    ''' <summary>
    ''' Returns the first user whose login equals userName under the column's collation, or Nothing
    ''' when none matches. SingleRow limits the read to one row.
    ''' </summary>
    Public Overrides Function GetUserByUserName(ByVal userName As String) As UserDetails
        Dim commandText As String = "SELECT * FROM Users WHERE [User] = @UserName"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@UserName", SqlDbType.VarChar).Value = userName

            connection.Open()
            Dim reader As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
            If reader.Read Then
                Return Me.GetUserFromReader(reader)
            Else
                Return Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing when no user has this ID.
    ''' </summary>
    Public Overrides Function GetUserByID(ByVal userID As Integer) As UserDetails
        Dim commandText As String = "SELECT * FROM Users WHERE UserID = @UserID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

            connection.Open()
            Dim reader As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
            If reader.Read Then
                Return Me.GetUserFromReader(reader)
            Else
                Return Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' Both values are bound as parameters and compared for plain equality with the stored columns.
    ''' The password must therefore be passed in the same form it was stored in. A mismatch on
    ''' either column gives Nothing.
    ''' </summary>
    Public Overrides Function GetUserByUserNameAndPassword(ByVal userName As String, ByVal password As String) As UserDetails
        Dim commandText As String = "SELECT * FROM Users WHERE [User] = @UserName AND Password = @Password"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@UserName", SqlDbType.VarChar).Value = userName
            command.Parameters.Add("@Password", SqlDbType.VarChar).Value = password

            connection.Open()
            Dim reader As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
            If reader.Read Then
                Return Me.GetUserFromReader(reader)
            Else
                Return Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' Returns one Users row for each matching UserRoles row, with no DISTINCT and no ORDER BY. A
    ''' user holding the role through two rows is returned twice, in no set order.
    ''' </summary>
    Public Overrides Function GetUsersInRole(ByVal roleID As Integer) As List(Of UserDetails)
        Dim commandText As String = "SELECT Users.* FROM Users INNER JOIN UserRoles ON Users.UserID = UserRoles.UserID WHERE UserRoles.RoleID = @RoleID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@RoleID", SqlDbType.Int).Value = roleID

            connection.Open()
            Return Me.GetUserCollectionFromReader(Me.ExecuteReader(command))
        End Using
    End Function
    ''' <summary>
    ''' True when at least one user has this exact login under the column's collation. SingleRow
    ''' limits the read to one row.
    ''' </summary>
    Public Overrides Function UserLoginExistsInDB(ByVal userLogin As String) As Boolean
        Dim commandText As String = "SELECT [User] FROM Users WHERE [User] = @UserLogin"
        Dim retVal As Boolean = False

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@UserLogin", SqlDbType.VarChar).Value = userLogin

            connection.Open()
            If Me.ExecuteReader(command, CommandBehavior.SingleRow).Read Then
                retVal = True
            End If

            Return (retVal)
        End Using
    End Function

    ''' <summary>
    ''' Returns the WindowsUserID bit of the user with this login. An unknown login gives False.
    ''' </summary>
    Public Overrides Function IsWindowsIntegratedSecurityOn(ByVal userLogin As String) As Boolean
        Dim commandText As String = "SELECT WindowsUserID FROM Users WHERE [User] = @UserLogin"
        Dim retVal As Boolean = False

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@UserLogin", SqlDbType.VarChar).Value = userLogin

            connection.Open()
            Dim reader As IDataReader = Me.ExecuteReader(command, CommandBehavior.SingleRow)
            If reader.Read Then
                ' CType to Boolean throws on a DBNull value rather than treating it as False.
                retVal = CType(reader("WindowsUserID"), Boolean)
            End If

            Return (retVal)
        End Using
    End Function

#End Region

#Region "Updates"

    ''' <summary>
    ''' Returns the number of rows changed, not a Boolean: 1 for a known UserID and 0 for an unknown
    ''' one. Every optional text field that is blank or whitespace-only is written as NULL. A field
    ''' that is Nothing throws on Trim.
    ''' </summary>
    Public Overrides Function UpdateUser(ByVal user As UserDetails) As Integer
        Dim commandText As String = "UPDATE Users SET [User] = @User, FirstName = @FirstName, LastName = @LastName, Email = @Email, [Password] = @Password, " & _
                                    "WindowsUserID = @WindowsUserID, Active = @Active, UserID2 = @UserID2, UserID3 = @UserID3, UserID4 = @UserID4, " & _
                                    "UserID5 = @UserID5 WHERE UserID = @UserID"
        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            ' The login is written as given, with no blank-to-NULL rule, unlike the fields that
            ' follow.
            command.Parameters.Add("@User", SqlDbType.VarChar).Value = user.UserLogin

            If user.FirstName.Trim.Length > 0 Then
                command.Parameters.Add("@FirstName", SqlDbType.VarChar).Value = user.FirstName
            Else
                command.Parameters.Add("@FirstName", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If user.LastName.Trim.Length > 0 Then
                command.Parameters.Add("@LastName", SqlDbType.VarChar).Value = user.LastName
            Else
                command.Parameters.Add("@LastName", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If user.Email.Trim.Length > 0 Then
                command.Parameters.Add("@Email", SqlDbType.VarChar).Value = user.Email
            Else
                command.Parameters.Add("@Email", SqlDbType.VarChar).Value = DBNull.Value
            End If

            ' A blank password is stored as NULL, so updating with an empty Password clears the
            ' stored value rather than keeping it.
            If user.Password.Trim.Length > 0 Then
                command.Parameters.Add("@Password", SqlDbType.VarChar).Value = user.Password
            Else
                command.Parameters.Add("@Password", SqlDbType.VarChar).Value = DBNull.Value
            End If

            ' WindowsUserID and Active go to Bit columns, so the object's values are written as 0
            ' or 1.
            command.Parameters.Add("@WindowsUserID", SqlDbType.Bit).Value = user.WindowsUserID
            command.Parameters.Add("@Active", SqlDbType.Bit).Value = user.Active

            ' UserID2 to UserID5 follow the same rule: blank or whitespace-only becomes NULL.
            If user.UserID2.Trim.Length > 0 Then
                command.Parameters.Add("@UserID2", SqlDbType.VarChar).Value = user.UserID2
            Else
                command.Parameters.Add("@UserID2", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If user.UserID3.Trim.Length > 0 Then
                command.Parameters.Add("@UserID3", SqlDbType.VarChar).Value = user.UserID3
            Else
                command.Parameters.Add("@UserID3", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If user.UserID4.Trim.Length > 0 Then
                command.Parameters.Add("@UserID4", SqlDbType.VarChar).Value = user.UserID4
            Else
                command.Parameters.Add("@UserID4", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If user.UserID5.Trim.Length > 0 Then
                command.Parameters.Add("@UserID5", SqlDbType.VarChar).Value = user.UserID5
            Else
                command.Parameters.Add("@UserID5", SqlDbType.VarChar).Value = DBNull.Value
            End If

            command.Parameters.Add("@UserID", SqlDbType.Int).Value = user.ID

            connection.Open()

            Return (Me.ExecuteNonQuery(command))
        End Using

    End Function

#End Region

#Region "Inserts"

    Public Overrides Function InsertUser(ByVal user As UserDetails) As Integer
        Dim newID As Integer
        Dim commandText As String = "INSERT INTO Users ([User], FirstName, LastName, Email, [Password], WindowsUserID, " & _
                                    "Active, UserID2, UserID3, UserID4, UserID5) " & _
                                    " VALUES (@User, @FirstName, @LastName, @Email, @Password, @WindowsUserID, @Active, @UserID2, " & _
                                    "@UserID3, @UserID4, @UserID5)"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            ' The login is inserted as given. This method does not check for duplicates;
            ' UserLoginExistsInDB is the lookup that does.
            command.Parameters.Add("@User", SqlDbType.VarChar).Value = user.UserLogin

            If user.FirstName.Trim.Length > 0 Then
                command.Parameters.Add("@FirstName", SqlDbType.VarChar).Value = user.FirstName
            Else
                command.Parameters.Add("@FirstName", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If user.LastName.Trim.Length > 0 Then
                command.Parameters.Add("@LastName", SqlDbType.VarChar).Value = user.LastName
            Else
                command.Parameters.Add("@LastName", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If user.Email.Trim.Length > 0 Then
                command.Parameters.Add("@Email", SqlDbType.VarChar).Value = user.Email
            Else
                command.Parameters.Add("@Email", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If user.Password.Trim.Length > 0 Then
                command.Parameters.Add("@Password", SqlDbType.VarChar).Value = user.Password
            Else
                command.Parameters.Add("@Password", SqlDbType.VarChar).Value = DBNull.Value
            End If

            command.Parameters.Add("@WindowsUserID", SqlDbType.Bit).Value = user.WindowsUserID
            command.Parameters.Add("@Active", SqlDbType.Bit).Value = user.Active

            If user.UserID2.Trim.Length > 0 Then
                command.Parameters.Add("@UserID2", SqlDbType.VarChar).Value = user.UserID2
            Else
                command.Parameters.Add("@UserID2", SqlDbType.VarChar).Value = DBNull.Value
            End If
            If user.UserID3.Trim.Length > 0 Then
                command.Parameters.Add("@UserID3", SqlDbType.VarChar).Value = user.UserID3
            Else
                command.Parameters.Add("@UserID3", SqlDbType.VarChar).Value = DBNull.Value
            End If

            If user.UserID4.Trim.Length > 0 Then
                command.Parameters.Add("@UserID4", SqlDbType.VarChar).Value = user.UserID4
            Else
                command.Parameters.Add("@UserID4", SqlDbType.VarChar).Value = DBNull.Value
            End If
            If user.UserID5.Trim.Length > 0 Then
                command.Parameters.Add("@UserID5", SqlDbType.VarChar).Value = user.UserID5
            Else
                command.Parameters.Add("@UserID5", SqlDbType.VarChar).Value = DBNull.Value
            End If

            ' The identity read below has to come after this insert and on this same connection,
            ' so the order of these three steps matters.
            connection.Open()
            Me.ExecuteNonQuery(command)

            ' A numeric @@IDENTITY value is narrowed to Integer by CType.
            newID = CType(New SqlCommand("SELECT @@IDENTITY", connection).ExecuteScalar, Integer)
        End Using

        Return newID
    End Function

#End Region

#Region "Deletes"

    ''' <summary>
    ''' True only when exactly one user row was deleted. UserRoles rows for the user are not removed
    ''' here; DeleteUserRoleByUserID and DeleteUserRoleByAssignedUserID handle those.
    ''' </summary>
    Public Overrides Function DeleteUserByID(ByVal userID As Integer) As Boolean
        Dim commandText As String = "DELETE FROM Users WHERE UserID = @UserID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

            connection.Open()
            Return (Me.ExecuteNonQuery(command) = 1)
        End Using
    End Function

#End Region

#Region " Other updates "

    ''' <summary>
    ''' Stamps LastLogon with Now(), the local clock of the machine running this code, not the
    ''' database server's clock. Returns the number of rows changed, so 0 means the UserID was
    ''' unknown.
    ''' </summary>
    Public Overrides Function UpdateUserLastLogon(ByVal userID As Integer) As Integer
        Dim returnVal As Integer

        Dim commandText As String = "UPDATE Users SET LastLogon = @LastLogon WHERE UserID = @UserID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@LastLogon", SqlDbType.DateTime).Value = Now()
            command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

            connection.Open()

            returnVal = (Me.ExecuteNonQuery(command))
        End Using

        Return returnVal
    End Function

    ''' <summary>
    ''' Same update as the overload above, but the caller supplies the timestamp, for example to
    ''' copy a value from elsewhere.
    ''' </summary>
    Public Overrides Function UpdateUserLastLogon(ByVal userID As Integer, ByVal lastLogin As Date) As Integer
        Dim returnVal As Integer

        Dim commandText As String = "UPDATE Users SET LastLogon = @LastLogon WHERE UserID = @UserID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            command.Parameters.Add("@LastLogon", SqlDbType.DateTime).Value = lastLogin
            command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

            connection.Open()

            returnVal = (Me.ExecuteNonQuery(command))
        End Using

        Return returnVal
    End Function


    ''' <summary>
    ''' Writes count + 1, so the caller passes the current count. For example, a count of 4 stores
    ''' 5. Returns the number of rows changed.
    ''' </summary>
    Public Overrides Function UpdateUserLogonCount(ByVal userID As Integer, ByVal count As Integer) As Integer
        Dim returnVal As Integer

        Dim commandText As String = "UPDATE [Users] SET LogonCount = @Count WHERE UserID = @UserID"

        Using connection As New SqlConnection(ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            ' Integer overflow checking in VB makes count = Integer.MaxValue throw
            ' OverflowException before anything is sent.
            command.Parameters.Add("@Count", SqlDbType.Int).Value = count + 1
            command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

            connection.Open()

            returnVal = (ExecuteNonQuery(command))
        End Using

        Return returnVal

    End Function

    ''' <summary>
    ''' Sets only the Password column and returns the rows changed. Unlike UpdateUser, a blank
    ''' password is written as given rather than as NULL.
    ''' </summary>
    Public Overrides Function UpdatePassword(ByVal password As String, ByVal userID As Integer) As Integer
        Dim returnVal As Integer

        Dim commandText As String = "UPDATE Users SET [Password] = @Password WHERE UserID = @UserID"

        Using connection As New SqlConnection(Me.ConnectionString)
            Dim command As New SqlCommand(commandText, connection)
            command.CommandType = System.Data.CommandType.Text

            ' The parameter is declared with size 50, so SqlClient sends at most 50 characters of
            ' a longer value.
            command.Parameters.Add("@Password", SqlDbType.VarChar, 50).Value = password
            command.Parameters.Add("@UserID", SqlDbType.Int).Value = userID

            connection.Open()

            returnVal = (Me.ExecuteNonQuery(command))
        End Using

        Return returnVal
    End Function

#End Region

#End Region

#End Region

End Class
End Namespace
