''' <summary>
''' Represents a row of the Roles table with four permission flags. It is loaded by role name or
''' RoleID and written back with UpdateDB or InsertIntoDB. The shared CheckPermissionsFor functions
''' join Roles, UserRoles and FolderSecurity to decide whether a user holds, on a given folder, a
''' role whose flags grant admin, publish or schedule rights. Each of them returns True as soon as
''' any joined row qualifies. EditHref and DeleteHref build page links for the role.
''' </summary>
Public Class EVSATORole
    Private _RoleID As Integer
    Private _Role As String = ""
    Private _Description As String = ""
    ''' <summary>
    ''' The flags have no initializer, so they start False, and a lookup that finds no row leaves
    ''' them False.
    ''' </summary>
    Private _IsSuperUser As Boolean
    Private _IsAdministrator As Boolean
    Private _IsPublisher As Boolean
    Private _IsScheduler As Boolean

    Public Property RoleID() As Integer
        Get
            Return _RoleID
        End Get
        Set(ByVal Value As Integer)
            _RoleID = Value
        End Set
    End Property

    Public Property Role() As String
        Get
            Return _Role
        End Get
        Set(ByVal Value As String)
            _Role = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property IsSuperUser() As Boolean
        Get
            Return _IsSuperUser
        End Get
        Set(ByVal Value As Boolean)
            _IsSuperUser = Value
        End Set
    End Property

    Public Property IsAdministrator() As Boolean
        Get
            Return _IsAdministrator
        End Get
        Set(ByVal Value As Boolean)
            _IsAdministrator = Value
        End Set
    End Property

    Public Property IsPublisher() As Boolean
        Get
            Return _IsPublisher
        End Get
        Set(ByVal Value As Boolean)
            _IsPublisher = Value
        End Set
    End Property

    Public Property IsScheduler() As Boolean
        Get
            Return _IsScheduler
        End Get
        Set(ByVal Value As Boolean)
            _IsScheduler = Value
        End Set
    End Property

    Public ReadOnly Property EditHref() As String
        Get
            Dim href As New System.Text.StringBuilder
            ' Example: role Ops gives "EditRole.aspx?Mode=C&Role=Ops".
            href.Append("EditRole.aspx?Mode=C&Role=")
            href.Append(Role)
            Return (href.ToString())
        End Get
    End Property

    ''' <summary>
    ''' The Role name is script-escaped, with % written as \u0025 because a javascript: href is
    ''' percent-decoded before it runs.
    ''' </summary>
    Public ReadOnly Property DeleteHref() As String
        Get
            Dim href As New System.Text.StringBuilder("javascript:confirmDelete('")
            href.Append(System.Web.HttpUtility.JavaScriptStringEncode(Role).Replace("%", "\u0025"))
            href.Append("')")
            Return (href.ToString())
        End Get
    End Property


    Public Sub New()
    End Sub

    Public Sub New(ByVal RoleID As Integer, ByVal Role As String, ByVal Description As String, ByVal IsSuperUser As Boolean, ByVal IsAdministrator As Boolean, ByVal IsPublisher As Boolean, ByVal IsScheduler As Boolean)
        Me.RoleID = RoleID
        Me.Role = Role
        Me.Description = Description
        Me.IsSuperUser = IsSuperUser
        Me.IsAdministrator = IsAdministrator
        Me.IsPublisher = IsPublisher
        Me.IsScheduler = IsScheduler
    End Sub

    ''' <summary>
    ''' Loads by name. If no row matches, every field keeps its default: RoleID 0, empty Role and
    ''' Description, and all flags False.
    ''' </summary>
    Public Sub New(ByVal Role As String)
        GetFromDB(Role)
    End Sub

    ''' <summary>
    ''' Loads by ID, with the same defaults as the name constructor when no row matches.
    ''' </summary>
    Public Sub New(ByVal RoleID As Integer)
        GetFromDB(RoleID)
    End Sub

    Private Sub GetFromDB(ByVal Role As String)
        Dim sqlSelect As String = String.Format("SELECT * FROM Roles WHERE Role = '{0}'", Replace(Role, "'", "''"))
        Dim dr As OleDb.OleDbDataReader

        dr = SQLHelper.GetDataReader(sqlSelect)
        If dr.Read() Then
            Me.RoleID = dr("RoleID")
            ' Role is taken from the argument, not from the row, so it keeps the caller's text
            ' rather than the stored text.
            Me.Role = Role
            ' Description is optional and stays empty when NULL; the Object value is converted to
            ' String by late binding.
            If Not IsDBNull(dr("Description")) Then Me.Description = dr("Description")
            ' These flag columns must be non-NULL, because converting DBNull to Boolean throws.
            Me.IsSuperUser = dr("SuperUser")
            Me.IsAdministrator = dr("Administrator")
            Me.IsPublisher = dr("Publisher")
            Me.IsScheduler = dr("Scheduler")
        End If
        dr.Close()
    End Sub

    Private Sub GetFromDB(ByVal RoleID As Integer)
        Dim sqlSelect As String = "SELECT * FROM Roles WHERE RoleID = " & RoleID
        Dim dr As OleDb.OleDbDataReader

        dr = SQLHelper.GetDataReader(sqlSelect)
        If dr.Read() Then
            Me.RoleID = dr("RoleID")
            ' Unlike the name lookup, the role name here comes from the stored row.
            Me.Role = dr("Role")
            If Not IsDBNull(dr("Description")) Then Me.Description = dr("Description")
            Me.IsSuperUser = dr("SuperUser")
            Me.IsAdministrator = dr("Administrator")
            Me.IsPublisher = dr("Publisher")
            Me.IsScheduler = dr("Scheduler")
        End If
        dr.Close()
    End Sub

    ''' <summary>
    ''' Rewrites the name, the description and all four flags of the row with this RoleID. Role and
    ''' Description go through FormatForSQL on a new DBColumnData instance, while the flags use the
    ''' shared FormatBoolean.
    ''' </summary>
    Public Sub UpdateDB()
        Dim dbData As New DBColumnData
        Dim sqlUpdate As New System.Text.StringBuilder

        sqlUpdate.Append("UPDATE Roles SET ")
        sqlUpdate.Append("Role = ")
        sqlUpdate.Append(dbData.FormatForSQL(Me.Role))
        sqlUpdate.Append(", Description = ")
        sqlUpdate.Append(dbData.FormatForSQL(Me.Description))
        sqlUpdate.Append(", SuperUser = ")
        sqlUpdate.Append(DBColumnData.FormatBoolean(Me.IsSuperUser))
        sqlUpdate.Append(", Administrator = ")
        sqlUpdate.Append(DBColumnData.FormatBoolean(Me.IsAdministrator))
        sqlUpdate.Append(", Publisher = ")
        sqlUpdate.Append(DBColumnData.FormatBoolean(Me.IsPublisher))
        sqlUpdate.Append(", Scheduler = ")
        sqlUpdate.Append(DBColumnData.FormatBoolean(Me.IsScheduler))
        sqlUpdate.Append(" WHERE RoleID = ")
        sqlUpdate.Append(Me.RoleID)

        SQLHelper.ExecuteSQLCommand(sqlUpdate.ToString())
    End Sub

    ''' <summary>
    ''' Returns whatever SQLHelper.ExecuteInsert returns for the statement. RoleID is not sent, and
    ''' this instance's RoleID is not set from the result.
    ''' </summary>
    Public Function InsertIntoDB() As Integer
        Dim sqlInsert As New System.Text.StringBuilder
        sqlInsert.Append("INSERT INTO Roles (Role, Description, SuperUser, Administrator, Publisher, Scheduler)")
        sqlInsert.Append("VALUES(")
        sqlInsert.Append("'")
        sqlInsert.Append(Replace(Me.Role, "'", "''"))
        sqlInsert.Append("', '")
        ' An empty, Nothing or all-space Description is replaced by the role name; for example,
        ' Role Ops with Description "  " stores Ops in both columns. In VB, comparing a String to
        ' Nothing with = is also True for an empty string.
        If Me.Description = Nothing OrElse Me.Description.Trim.Length() = 0 Then
            sqlInsert.Append(Replace(Me.Role, "'", "''"))
        Else
            sqlInsert.Append(Replace(Me.Description, "'", "''"))
        End If
        sqlInsert.Append("', ")
        sqlInsert.Append(DBColumnData.FormatBoolean(Me.IsSuperUser))
        sqlInsert.Append(", ")
        sqlInsert.Append(DBColumnData.FormatBoolean(Me.IsAdministrator))
        sqlInsert.Append(", ")
        sqlInsert.Append(DBColumnData.FormatBoolean(Me.IsPublisher))
        sqlInsert.Append(", ")
        sqlInsert.Append(DBColumnData.FormatBoolean(Me.IsScheduler))
        sqlInsert.Append(")")

        Return SQLHelper.ExecuteInsert(sqlInsert.ToString())
    End Function

    ''' <summary>
    ''' Deletes only the Roles row; UserRoles and FolderSecurity rows that refer to this RoleID are
    ''' not touched here.
    ''' </summary>
    Public Shared Sub DeleteFromDB(ByVal RoleID As Integer)
        Dim sqlDelete As String = "DELETE FROM Roles WHERE RoleID = " & RoleID
        SQLHelper.ExecuteSQLCommand(sqlDelete)
    End Sub

    ''' <summary>
    ''' Reads at most one row to decide, and closes the reader on both branches before returning.
    ''' </summary>
    Public Shared Function RoleExistsInDB(ByVal Role As String) As Boolean
        Dim sqlSelect As String = String.Format("SELECT * FROM ROLES WHERE Role = '{0}'", Replace(Role, "'", "''"))
        Dim dr As OleDb.OleDbDataReader

        dr = SQLHelper.GetDataReader(sqlSelect)
        If dr.Read() Then
            dr.Close()
            Return (True)
        Else
            dr.Close()
            Return (False)
        End If
    End Function

    ''' <summary>
    ''' Same check by ID; the ID is written into the SQL as decimal digits.
    ''' </summary>
    Public Shared Function RoleExistsInDB(ByVal RoleID As Integer) As Boolean
        Dim sqlSelect As String = "SELECT * FROM ROLES WHERE RoleID = " & RoleID
        Dim dr As OleDb.OleDbDataReader

        dr = SQLHelper.GetDataReader(sqlSelect)
        If dr.Read() Then
            dr.Close()
            Return (True)
        Else
            dr.Close()
            Return (False)
        End If
    End Function

    ''' <summary>
    ''' A role counts only if it is both assigned to the user in UserRoles and attached to the
    ''' folder in FolderSecurity; with no such row the result is False. Publisher and Scheduler are
    ''' selected but not examined here.
    ''' </summary>
    Public Shared Function CheckPermissionsForAdmin(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
        'As of 2.0 - EVSATO users with SuperUser & Administrator roles will have full admin access to all metadata
        Dim sqlSelect As String = "SELECT Roles.SuperUser, Roles.Administrator, Roles.Publisher, Roles.Scheduler FROM (Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID) INNER JOIN FolderSecurity ON Roles.RoleID = FolderSecurity.RoleID WHERE UserRoles.UserID = " & UserID & " AND FolderSecurity.FolderID = " & FolderID
        Dim dr As OleDb.OleDbDataReader
        Dim hasPermissions As Boolean

        dr = SQLHelper.GetDataReader(sqlSelect)
        hasPermissions = False
        While dr.Read()
            ' Example: if the user has two roles on folder 7, the first with only Publisher and
            ' the second with Administrator, the first row sets nothing and the second returns
            ' True.
            If dr("SuperUser") Then
                hasPermissions = True
                Exit While
            End If
            If dr("Administrator") Then
                hasPermissions = True
                Exit While
            End If
        End While
        dr.Close()
        Return hasPermissions
    End Function

    ''' <summary>
    ''' Uses the same join as CheckPermissionsForAdmin; Scheduler is selected but not examined.
    ''' </summary>
    Public Shared Function CheckPermissionsForPublish(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
        'As of 2.0 - EVSATO users with SuperUser, Administrator, and Publisher roles will be able to publish reports
        'The primary difference here from the previous Check Permissions function, is that the Scheduler role
        'defines whether or not a schedule allows publishing
        Dim sqlSelect As String = "SELECT Roles.SuperUser, Roles.Administrator, Roles.Publisher, Roles.Scheduler FROM (Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID) INNER JOIN FolderSecurity ON Roles.RoleID = FolderSecurity.RoleID WHERE UserRoles.UserID = " & UserID & " AND FolderSecurity.FolderID = " & FolderID
        Dim dr As OleDb.OleDbDataReader
        Dim hasPermissions As Boolean

        dr = SQLHelper.GetDataReader(sqlSelect)
        hasPermissions = False
        While dr.Read()
            If dr("SuperUser") Then
                hasPermissions = True
                Exit While
            End If
            If dr("Administrator") Then
                hasPermissions = True
                Exit While
            End If
            If dr("Publisher") Then
                hasPermissions = True
                Exit While
            End If
        End While
        dr.Close()
        Return hasPermissions
    End Function

    ''' <summary>
    ''' Publisher alone does not qualify here: a user whose only role on the folder has only
    ''' Publisher set gets False.
    ''' </summary>
    Public Shared Function CheckPermissionsForSchedule(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
        'EVSATO users with SuperUser, Administrator, or Scheduler roles are allowed to schedule reports
        Dim sqlSelect As String = "SELECT Roles.SuperUser, Roles.Administrator, Roles.Publisher, Roles.Scheduler FROM (Roles INNER JOIN UserRoles ON Roles.RoleID = UserRoles.RoleID) INNER JOIN FolderSecurity ON Roles.RoleID = FolderSecurity.RoleID WHERE UserRoles.UserID = " & UserID & " AND FolderSecurity.FolderID = " & FolderID
        Dim dr As OleDb.OleDbDataReader
        Dim hasPermissions As Boolean

        dr = SQLHelper.GetDataReader(sqlSelect)
        hasPermissions = False
        While dr.Read()
            If dr("SuperUser") Then
                hasPermissions = True
                Exit While
            End If
            If dr("Administrator") Then
                hasPermissions = True
                Exit While
            End If
            ' Each flag is tested as a Boolean by late binding, so a NULL flag makes the
            ' conversion throw.
            If dr("Scheduler") Then
                hasPermissions = True
                Exit While
            End If
        End While
        dr.Close()
        Return hasPermissions
    End Function
End Class
