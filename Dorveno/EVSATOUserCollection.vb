' Loads user records into an in-memory list of EVSATOUser objects and exposes them through
' ICollection and For Each. Each loader builds a SQL string, opens a reader with
' SQLHelper.GetDataReader, and copies each row's columns into local values, using fixed defaults
' for nulls. It then passes those values to Add, which wraps them in an EVSATOUser. Most loaders
' also fetch each user's roles through EVSATORoleCollection.GetAssignedRoles and fold the role
' flags into four access booleans, while GetListOfUsers uses roles only to decide which rows to
' keep. The main reader of each loader is closed in a Finally block.
Imports System.Data.OleDb
Imports System.Text.RegularExpressions

''' <summary>
''' Holds EVSATOUser objects read from the Users table. None of the loaders clears the list first,
''' so calling two of them on one instance gives both result sets together.
''' </summary>
Public Class EVSATOUserCollection
    Implements ICollection

    ''' <summary>
    ''' Backing store for Count, SyncRoot and enumeration; within this class only Add puts entries
    ''' into it, and every entry is an EVSATOUser.
    ''' </summary>
    Private ReadOnly m_UserList As ArrayList = New ArrayList

#Region " ICollection Implementation "

    ''' <summary>
    ''' Always throws, so code holding this as an ICollection cannot copy the users into an array
    ''' and has to enumerate them instead.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return m_UserList.Count
        End Get
    End Property

    ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            ' Reports the ArrayList's own setting; a list created with New ArrayList is not
            ' synchronized, so code sharing an instance across threads must lock SyncRoot itself.
            Return m_UserList.IsSynchronized
        End Get
    End Property

    ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return m_UserList.SyncRoot
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Creates an empty collection; one of the loader methods must be called to fill it.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Loads every user linked to the given role in UserRoles, each with its full role set
    ''' attached. The join yields one row per UserRoles row with this RoleID, and each row is added.
    ''' RoleID is an Integer, so the formatted SQL text can only contain a number there.
    ''' </summary>
    Sub New(ByVal RoleID As Integer)
        Me.New()

        Dim dr As OleDb.OleDbDataReader
        Dim sqlString As String

        sqlString = String.Format("SELECT Users.* FROM Users INNER JOIN UserRoles ON Users.UserID = UserRoles.UserID WHERE UserRoles.RoleID = {0}", RoleID)
        ' The reader stays open through the loop below and is closed only in the Finally block.
        dr = SQLHelper.GetDataReader(sqlString)

        Dim UserID As Integer
        Dim Login As String
        Dim FirstName As String
        Dim LastName As String
        Dim Email As String
        Dim Password As String
        Dim WindowsUserIDBoolean As Boolean
        Dim ActiveBoolean As Boolean
        Dim IsSuperUser As Boolean
        Dim IsAdministrator As Boolean
        Dim IsPublisher As Boolean
        Dim IsScheduler As Boolean
        Dim LastLogonString As String
        Dim LogonCount As Integer

        Dim UserID2 As String
        Dim UserID3 As String
        Dim UserID4 As String
        Dim UserID5 As String

        Dim Roles As EVSATORoleCollection

        ' Finally closes the reader even when a step inside the loop throws, for example when a
        ' CType conversion meets a value it cannot convert.
        Try
        'Continue reading from the datareader until
        'there is nothing left to read
        Do While dr.Read()

            'Assign database values to local variables
            UserID = CType(dr("UserID"), Integer)
            ' DBNull.ToString returns an empty string, so a null login becomes "" without the
            ' explicit IsDBNull test used for the name fields.
            Login = dr("User").ToString

            If Not IsDBNull(dr("FirstName")) Then
                FirstName = dr("FirstName").ToString
            Else
                FirstName = ""
            End If

            If Not IsDBNull(dr("LastName")) Then
                LastName = dr("LastName").ToString
            Else
                LastName = ""
            End If

            If Not IsDBNull(dr("Email")) Then
                Email = dr("Email").ToString
            Else
                Email = ""
            End If

            ' The setting is checked again for every row; when it is on, the stored text goes
            ' through Crypto.DecryptData, otherwise it is used as stored.
            If RSCommon.IsEncryptPasswordsOn() Then
                Password = Crypto.DecryptData(dr("Password").ToString)
            Else
                Password = dr("Password").ToString
            End If

            ' Unlike the text columns, these two casts have no IsDBNull guard, so both columns
            ' must hold a value on every row.
            WindowsUserIDBoolean = CType(dr("WindowsUserId"), Boolean)
            ActiveBoolean = CType(dr("Active"), Boolean)

            If Not IsDBNull(dr("LastLogon")) Then
                LastLogonString = dr("LastLogon").ToString
            Else
                ' A null last logon becomes this display text rather than an empty string.
                LastLogonString = "Never Logged In"
            End If

            If Not IsDBNull(dr("LogonCount")) Then
                ' A null count becomes 0; otherwise Convert.ToInt32 accepts any numeric column
                ' type the provider returns.
                LogonCount = Convert.ToInt32(dr("LogonCount"))
            Else
                LogonCount = 0
            End If

            ' All four alternate ID columns default to an empty string when null.
            If Not IsDBNull(dr("UserID2")) Then
                UserID2 = dr("UserID2").ToString
            Else
                UserID2 = ""
            End If

            If Not IsDBNull(dr("UserID3")) Then
                UserID3 = dr("UserID3").ToString
            Else
                UserID3 = ""
            End If

            If Not IsDBNull(dr("UserID4")) Then
                UserID4 = dr("UserID4").ToString
            Else
                UserID4 = ""
            End If

            If Not IsDBNull(dr("UserID5")) Then
                UserID5 = dr("UserID5").ToString
            Else
                UserID5 = ""
            End If

            'Load the roles collection
            Roles = New EVSATORoleCollection
            ' This issues one extra query per user. The loaded collection is later handed to Add,
            ' so the user object keeps it, and it also drives the flags below.
            Roles.GetAssignedRoles(UserID)

            Dim role As EVSATORole

            'determine access rights
            IsSuperUser = False
            IsAdministrator = False
            IsPublisher = False
            IsScheduler = False
            ' A flag ends True when any assigned role has it. For example, a user with one
            ' publisher role and one scheduler role gets IsPublisher and IsScheduler True and the
            ' other two False. The resets just above are needed because these variables keep their
            ' values from the previous row.
            For Each role In Roles
                If role.IsSuperUser = True Then IsSuperUser = True
                If role.IsAdministrator = True Then IsAdministrator = True
                If role.IsPublisher = True Then IsPublisher = True
                If role.IsScheduler = True Then IsScheduler = True
            Next

            Add(UserID, Login, FirstName, LastName, Email, Password, WindowsUserIDBoolean, ActiveBoolean, IsSuperUser, IsAdministrator, IsPublisher, IsScheduler, LastLogonString, LogonCount, UserID2, UserID3, UserID4, UserID5, Roles)

        Loop
        Finally
        dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the ArrayList's own enumerator, so calling Add while a For Each is running makes the
    ''' enumerator throw on its next step.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_UserList.GetEnumerator
    End Function

    ''' <summary>
    ''' Appends users filtered by an optional login pattern. When AdminUserID is positive, only
    ''' users the admin can manage are added. Unlike the other loaders, every user added here
    ''' carries False for all four role flags and Nothing for Roles. sortOption becomes the ORDER BY
    ''' clause only if it passes the character check below.
    ''' </summary>
    Public Sub GetListOfUsers(Optional ByVal sortOption As String = "", Optional ByVal searchValue As String = "", Optional ByVal AdminUserID As Integer = 0)
        'Get all the users from the database

        'Populate the local  variables
        Dim UserID As Integer
        Dim Login As String
        Dim FirstName As String
        Dim LastName As String
        Dim Email As String
        Dim Password As String
        Dim WindowsUserIDBoolean As Boolean
        Dim ActiveBoolean As Boolean
        Dim IsSuperUser As Boolean
        Dim IsAdministrator As Boolean
        Dim IsPublisher As Boolean
        Dim IsScheduler As Boolean
        Dim LastLogonString As String
        Dim LogonCount As Integer

        Dim UserID2 As String
        Dim UserID3 As String
        Dim UserID4 As String
        Dim UserID5 As String

        Dim sqlstring As String = ""
        Dim dr As OleDb.OleDbDataReader

        'Get the roles assigned to the Admin user
        Dim AdminRoles As EVSATORoleCollection = New EVSATORoleCollection

        ' A positive admin ID switches to the restricted query; zero, the default, and any
        ' negative value list all users.
        If AdminUserID > 0 Then
            ' Kept for the role-overlap test that each row must pass in the read loop.
            AdminRoles.GetAssignedRoles(AdminUserID)

            Dim sqlFolderIDs As String = ""
            ' Selects the folders that have security entries for any of the admin's own roles
            ' flagged as Administrator.
            sqlstring = "SELECT FolderSecurity.FolderID FROM FolderSecurity WHERE FolderSecurity.RoleID IN (SELECT Roles.RoleID FROM UserRoles INNER JOIN Roles ON UserRoles.RoleID = Roles.RoleID WHERE UserRoles.UserID=" & AdminUserID & " AND Roles.Administrator=" & DBColumnData.FormatBoolean(True) & ") "
            dr = SQLHelper.GetDataReader(sqlstring)

            While dr.Read
                ' Builds a comma list with a trailing comma, for example "3,7,".
                sqlFolderIDs &= dr("FolderID").ToString & ","
            End While
            dr.Close()

            If sqlFolderIDs.Length > 0 Then
                ' Removes the trailing comma by reversing, dropping the first character and
                ' reversing back: "3,7," becomes ",7,3", then "7,3", then "3,7".
                sqlFolderIDs = StrReverse(sqlFolderIDs)
                sqlFolderIDs = sqlFolderIDs.Remove(0, 1)
                sqlFolderIDs = StrReverse(sqlFolderIDs)
            End If
            If sqlFolderIDs.Length = 0 Then
                ' With no folders found, the IN list below would be empty and the SQL invalid, so
                ' a single 0 is used instead.
                sqlFolderIDs = "0"
            End If

            'Get the list of users
            sqlstring = "SELECT DISTINCT  Users.* FROM ((Roles INNER JOIN FolderSecurity ON Roles.RoleID = FolderSecurity.RoleID) INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID) INNER JOIN Users ON UserRoles.UserID = Users.UserID WHERE FolderSecurity.FolderID IN (" & sqlFolderIDs & ") AND Roles.SuperUser <> " & DBColumnData.FormatBoolean(True)
            ' The query above keeps users who hold a role that is not a super-user role and has
            ' security on one of the folders. DISTINCT collapses the repeated rows that the joins
            ' produce when a user matches through several roles or folders.
            If searchValue.Trim.Length > 0 Then
                ' Doubling single quotes keeps the search text inside one string literal. Any LIKE
                ' wildcards in it are used as written, so without wildcards only an exact login
                ' matches.
                sqlstring &= String.Format(" AND Users.[User] LIKE '{0}'", Replace(searchValue, "'", "''"))
            End If

        Else
            ' Without an admin ID, all users are selected, and a search value adds the only WHERE
            ' clause.
            sqlstring = "SELECT Users.* FROM Users"
            If searchValue.Trim.Length > 0 Then
                sqlstring &= String.Format(" WHERE [User] LIKE '{0}'", Replace(searchValue, "'", "''"))
            End If
        End If


        ' Only letters, digits, underscores, whitespace, dots, square brackets and commas are
        ' allowed. For example, "Users.[LastName] DESC" passes, while a value containing a quote
        ' or a semicolon falls back to the default order.
        If sortOption.Trim.Length > 0 AndAlso Regex.IsMatch(sortOption, "^[\w\s\.\[\],]+$") Then
            sqlstring &= " ORDER BY " & sortOption
        Else
            sqlstring &= " ORDER BY Users.[User] ASC"
        End If

        ' The admin-branch reader was closed above, so the variable can be reused for the user
        ' query.
        dr = SQLHelper.GetDataReader(sqlstring)

        Try
        UserID = 0
        Login = ""
        FirstName = ""
        LastName = ""
        Email = ""
        Password = ""
        WindowsUserIDBoolean = False
        ' These values are overwritten for every kept row; the role flags stay False for every row
        ' because nothing in the loop sets them.
        ActiveBoolean = True
        IsSuperUser = False
        IsAdministrator = False
        IsPublisher = False
        IsScheduler = False
        LastLogonString = ""
        LogonCount = 0
        UserID2 = ""
        UserID3 = ""
        UserID4 = ""
        UserID5 = ""


        'Continue reading from the datareader until
        'there is nothing left to read
        Do While dr.Read()

            'Assign database values to local variables
            UserID = CType(dr("UserID"), Integer)
            ' The role lookup below runs for every row, including rows that end up skipped.
            Dim gotRight As Boolean = False
            If AdminUserID > 0 Then
                'Get the roles assigned to the User
                Dim UserRoles As New EVSATORoleCollection
                UserRoles.GetAssignedRoles(UserID)

                Dim uRole As EVSATORole
                Dim aRole As EVSATORole
                ' gotRight becomes True once any of the user's roles has the same RoleID as any
                ' admin role. Exit For leaves only the inner loop, so the outer loop keeps
                ' running, but the flag cannot return to False.
                For Each uRole In UserRoles
                    For Each aRole In AdminRoles
                        If uRole.RoleID = aRole.RoleID Then
                            gotRight = True
                            Exit For
                        End If
                    Next
                Next
            Else
                gotRight = True
            End If
            ' Rows failing the overlap test are skipped entirely, so a user outside the admin's
            ' roles is never added even though the SQL returned them.
            If gotRight Then
                Login = dr("User").ToString

                If Not IsDBNull(dr("FirstName")) Then
                    FirstName = dr("FirstName").ToString
                Else
                    FirstName = ""
                End If

                If Not IsDBNull(dr("LastName")) Then
                    LastName = dr("LastName").ToString
                Else
                    LastName = ""
                End If

                If Not IsDBNull(dr("Email")) Then
                    Email = dr("Email").ToString
                Else
                    Email = ""
                End If

                If RSCommon.IsEncryptPasswordsOn() Then
                    Password = Crypto.DecryptData(dr("Password").ToString)
                Else
                    Password = dr("Password").ToString
                End If

                WindowsUserIDBoolean = CType(dr("WindowsUserId"), Boolean)
                ActiveBoolean = CType(dr("Active"), Boolean)

                If Not IsDBNull(dr("LastLogon")) Then
                    LastLogonString = dr("LastLogon").ToString
                Else
                    LastLogonString = "Never Logged In"
                End If

                If Not IsDBNull(dr("LogonCount")) Then
                    LogonCount = Convert.ToInt32(dr("LogonCount"))
                Else
                    LogonCount = 0
                End If

                If Not IsDBNull(dr("UserID2")) Then
                    UserID2 = dr("UserID2").ToString
                Else
                    UserID2 = ""
                End If

                If Not IsDBNull(dr("UserID3")) Then
                    UserID3 = dr("UserID3").ToString
                Else
                    UserID3 = ""
                End If

                If Not IsDBNull(dr("UserID4")) Then
                    UserID4 = dr("UserID4").ToString
                Else
                    UserID4 = ""
                End If

                If Not IsDBNull(dr("UserID5")) Then
                    UserID5 = dr("UserID5").ToString
                Else
                    UserID5 = ""
                End If

                'Put the values into the collection of users
                Add(UserID, Login, FirstName, LastName, Email, Password, WindowsUserIDBoolean, ActiveBoolean, IsSuperUser, IsAdministrator, IsPublisher, IsScheduler, LastLogonString, LogonCount, UserID2, UserID3, UserID4, UserID5, Nothing)
            End If
        Loop
        Finally
        dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Appends the users listed in RestrictedReports for one report, ordered by login, each with
    ''' roles and role flags. reportID is an Integer, so only a number is placed in the SQL.
    ''' </summary>
    Public Sub GetUsersForRestrictedReport(ByVal reportID As Integer)
        'Get all the users from the database

        Dim sqlstring As String
        sqlstring = "SELECT Users.* FROM RestrictedReports INNER JOIN Users ON RestrictedReports.UserID = Users.UserID WHERE RestrictedReports.ReportID = " & reportID & " ORDER BY Users.[User]"

        Dim dr As OleDb.OleDbDataReader
        dr = SQLHelper.GetDataReader(sqlstring)
        ' The Try opens immediately after the reader, and the locals are declared inside it, so
        ' the reader is closed however the loop ends.
        Try

        'Populate the local  variables
        Dim UserID As Integer = 0
        Dim Login As String = ""
        Dim FirstName As String = ""
        Dim LastName As String = ""
        Dim Email As String = ""
        Dim Password As String = ""
        Dim WindowsUserIDBoolean As Boolean = False
        Dim ActiveBoolean As Boolean = True
        Dim IsSuperUser As Boolean = False
        Dim IsAdministrator As Boolean = False
        Dim IsPublisher As Boolean = False
        Dim IsScheduler As Boolean = False
        Dim LastLogonString As String = ""
        Dim LogonCount As Integer = 0

        Dim UserID2 As String = ""
        Dim UserID3 As String = ""
        Dim UserID4 As String = ""
        Dim UserID5 As String = ""


        'Continue reading from the datareader until
        'there is nothing left to read
        Do While dr.Read()

            'Assign database values to local variables
            UserID = CType(dr("UserID"), Integer)
            Login = dr("User").ToString

            If Not IsDBNull(dr("FirstName")) Then
                FirstName = dr("FirstName").ToString
            Else
                FirstName = ""
            End If

            If Not IsDBNull(dr("LastName")) Then
                LastName = dr("LastName").ToString
            Else
                LastName = ""
            End If

            If Not IsDBNull(dr("Email")) Then
                Email = dr("Email").ToString
            Else
                Email = ""
            End If

            If RSCommon.IsEncryptPasswordsOn() Then
                Password = Crypto.DecryptData(dr("Password").ToString)
            Else
                Password = dr("Password").ToString
            End If

            WindowsUserIDBoolean = CType(dr("WindowsUserId"), Boolean)
            ActiveBoolean = CType(dr("Active"), Boolean)

            If Not IsDBNull(dr("LastLogon")) Then
                LastLogonString = dr("LastLogon").ToString
            Else
                LastLogonString = "Never Logged In"
            End If

            If Not IsDBNull(dr("LogonCount")) Then
                LogonCount = Convert.ToInt32(dr("LogonCount"))
            Else
                LogonCount = 0
            End If

            If Not IsDBNull(dr("UserID2")) Then
                UserID2 = dr("UserID2").ToString
            Else
                UserID2 = ""
            End If

            If Not IsDBNull(dr("UserID3")) Then
                UserID3 = dr("UserID3").ToString
            Else
                UserID3 = ""
            End If

            If Not IsDBNull(dr("UserID4")) Then
                UserID4 = dr("UserID4").ToString
            Else
                UserID4 = ""
            End If

            If Not IsDBNull(dr("UserID5")) Then
                UserID5 = dr("UserID5").ToString
            Else
                UserID5 = ""
            End If

            'Load the roles collection
            Dim Roles As EVSATORoleCollection = New EVSATORoleCollection
            ' A new role collection is created per user, so each user object receives its own
            ' roles.
            Roles.GetAssignedRoles(UserID)

            Dim role As EVSATORole

            'determine access rights
            IsSuperUser = False
            IsAdministrator = False
            IsPublisher = False
            IsScheduler = False
            For Each role In Roles
                If role.IsSuperUser = True Then IsSuperUser = True
                If role.IsAdministrator = True Then IsAdministrator = True
                If role.IsPublisher = True Then IsPublisher = True
                If role.IsScheduler = True Then IsScheduler = True
            Next

            'Put the values into the collection of users
            Add(UserID, Login, FirstName, LastName, Email, Password, WindowsUserIDBoolean, ActiveBoolean, IsSuperUser, IsAdministrator, IsPublisher, IsScheduler, LastLogonString, LogonCount, UserID2, UserID3, UserID4, UserID5, Roles)

        Loop
        Finally
        dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Appends every user in the Users table, ordered by login, loading each user's roles and flags
    ''' with one extra query per user.
    ''' </summary>
    Public Sub GetAllFromDB()
        'Get all the users from the database

        Dim sqlstring As String
        sqlstring = "SELECT Users.* FROM Users ORDER BY Users.[User]"
        Dim dr As OleDb.OleDbDataReader
        ' The reader is opened before the Try; only the plain local initialisations run between
        ' opening it and entering the Try.
        dr = SQLHelper.GetDataReader(sqlstring)

        'Populate the local  variables
        Dim UserID As Integer = 0
        Dim Login As String = ""
        Dim FirstName As String = ""
        Dim LastName As String = ""
        Dim Email As String = ""
        Dim Password As String = ""
        Dim WindowsUserIDBoolean As Boolean = False
        Dim ActiveBoolean As Boolean = True
        Dim IsSuperUser As Boolean = False
        Dim IsAdministrator As Boolean = False
        Dim IsPublisher As Boolean = False
        Dim IsScheduler As Boolean = False
        Dim LastLogonString As String = ""
        Dim LogonCount As Integer = 0

        Dim UserID2 As String = ""
        Dim UserID3 As String = ""
        Dim UserID4 As String = ""
        Dim UserID5 As String = ""


        Try
        'Continue reading from the datareader until
        'there is nothing left to read
        Do While dr.Read()

            'Assign database values to local variables
            UserID = CType(dr("UserID"), Integer)
            Login = dr("User").ToString

            If Not IsDBNull(dr("FirstName")) Then
                FirstName = dr("FirstName").ToString
            Else
                FirstName = ""
            End If

            If Not IsDBNull(dr("LastName")) Then
                LastName = dr("LastName").ToString
            Else
                LastName = ""
            End If

            If Not IsDBNull(dr("Email")) Then
                Email = dr("Email").ToString
            Else
                Email = ""
            End If

            If RSCommon.IsEncryptPasswordsOn() Then
                Password = Crypto.DecryptData(dr("Password").ToString)
            Else
                Password = dr("Password").ToString
            End If

            WindowsUserIDBoolean = CType(dr("WindowsUserId"), Boolean)
            ActiveBoolean = CType(dr("Active"), Boolean)

            If Not IsDBNull(dr("LastLogon")) Then
                LastLogonString = dr("LastLogon").ToString
            Else
                LastLogonString = "Never Logged In"
            End If

            If Not IsDBNull(dr("LogonCount")) Then
                LogonCount = Convert.ToInt32(dr("LogonCount"))
            Else
                LogonCount = 0
            End If

            If Not IsDBNull(dr("UserID2")) Then
                UserID2 = dr("UserID2").ToString
            Else
                UserID2 = ""
            End If

            If Not IsDBNull(dr("UserID3")) Then
                UserID3 = dr("UserID3").ToString
            Else
                UserID3 = ""
            End If

            If Not IsDBNull(dr("UserID4")) Then
                UserID4 = dr("UserID4").ToString
            Else
                UserID4 = ""
            End If

            If Not IsDBNull(dr("UserID5")) Then
                UserID5 = dr("UserID5").ToString
            Else
                UserID5 = ""
            End If

            'Load the roles collection
            Dim Roles As EVSATORoleCollection = New EVSATORoleCollection
            Roles.GetAssignedRoles(UserID)

            Dim role As EVSATORole

            'determine access rights
            IsSuperUser = False
            IsAdministrator = False
            IsPublisher = False
            IsScheduler = False
            For Each role In Roles
                If role.IsSuperUser = True Then IsSuperUser = True
                If role.IsAdministrator = True Then IsAdministrator = True
                If role.IsPublisher = True Then IsPublisher = True
                If role.IsScheduler = True Then IsScheduler = True
            Next

            'Put the values into the collection of users
            Add(UserID, Login, FirstName, LastName, Email, Password, WindowsUserIDBoolean, ActiveBoolean, IsSuperUser, IsAdministrator, IsPublisher, IsScheduler, LastLogonString, LogonCount, UserID2, UserID3, UserID4, UserID5, Roles)

        Loop
        Finally
        dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Builds an EVSATOUser from the values exactly as given and appends it at the end. No existing
    ''' entry is checked, so adding the same UserID twice keeps both entries.
    ''' </summary>
    Public Sub Add(ByVal UserID As Integer, ByVal UserLogin As String, ByVal FirstName As String, ByVal LastName As String, ByVal Email As String, ByVal Password As String, ByVal WindowsUserID As Boolean, ByVal Active As Boolean, ByVal IsSuperUser As Boolean, ByVal IsAdministrator As Boolean, ByVal IsPublisher As Boolean, ByVal IsScheduler As Boolean, ByVal LastLogon As String, ByVal LogonCount As Integer, ByVal UserID2 As String, ByVal UserID3 As String, ByVal UseriD4 As String, ByVal UserID5 As String, ByVal Roles As EVSATORoleCollection)
        'Add a row to the collection

        Dim user As New EVSATOUser(UserID, UserLogin, FirstName, LastName, Email, Password, WindowsUserID, Active, IsSuperUser, IsAdministrator, IsPublisher, IsScheduler, LastLogon, LogonCount, UserID2, UserID3, UseriD4, UserID5, Roles)
        m_UserList.Add(user)

    End Sub

End Class
