Option Explicit On

Imports System.Data.OleDb
Imports System.Text
Imports System.Web

''' <summary>
''' Summary description for EVSATOUser.
''' </summary>
Public Class EVSATOUser

#Region "Member Variables"
    ''' <summary>
    ''' Zero until a constructor or load method sets it; the parameterless UpdateDB uses it as its
    ''' WHERE key, so an instance that was never loaded updates the row with UserID 0.
    ''' </summary>
    Private m_UserID As Integer = 0
    Private m_UserLogin As String = ""
    Private m_FirstName As String = ""
    Private m_LastName As String = ""
    Private m_Email As String = ""
    ''' <summary>
    ''' Stays Nothing until a load method or the full constructor assigns it, so reading Roles on a
    ''' bare instance gives Nothing.
    ''' </summary>
    Private m_Roles As EVSATORoleCollection
    Private m_Password As String = ""
    ''' <summary>
    ''' True only after GetUserByID has decrypted the stored password into m_Password. The
    ''' parameterless UpdateDB reads it to decide whether to encrypt m_Password again before
    ''' writing, so this flag and the form held in m_Password must always change together.
    ''' </summary>
    Private m_PasswordDecrypted As Boolean = False
    ''' <summary>
    ''' A Boolean read from the WindowsUserId column, whatever the name suggests, and written back
    ''' through DBColumnData.FormatBoolean on insert and update.
    ''' </summary>
    Private m_WindowsUserID As Boolean = False
    ''' <summary>
    ''' Set only by the IsAuthenticated overloads. GetUserByID and the full constructor leave it
    ''' unchanged.
    ''' </summary>
    Private m_IsAuthenticated As Boolean = False
    ''' <summary>
    ''' The four role flags start False. The load methods only ever raise them to True, based on the
    ''' roles from EVSATORoleCollection.GetAssignedRoles, and the full constructor sets them
    ''' directly.
    ''' </summary>
    Private m_IsSuperUser As Boolean = False
    Private m_IsAdministrator As Boolean = False
    Private m_IsPublisher As Boolean = False
    Private m_IsScheduler As Boolean = False
    ''' <summary>
    ''' Captured from HttpContext.Current when the instance is created. Outside an ASP.NET request
    ''' this is Nothing.
    ''' </summary>
    Private m_HttpContext As HttpContext = HttpContext.Current
    Private m_Active As Boolean = True
    ''' <summary>
    ''' Kept as text. GetUserByID stores "Never Logged In" for a null column, while the
    ''' IsAuthenticated overloads store an empty string.
    ''' </summary>
    Private m_strLastLogon As String = ""
    Private m_intLogonCount As Integer = 0

    ''' <summary>
    ''' Four free-text values. Each load path reads them as text and maps null to an empty string,
    ''' and insert and update send them through DBColumnData.FormatStringForSQL.
    ''' </summary>
    Private m_UserID2 As String = ""
    Private m_UserID3 As String = ""
    Private m_UserID4 As String = ""
    Private m_UserID5 As String = ""

#End Region

#Region "Properties"

    ''' <summary> User ID property </summary>
    Public Property UserID() As Integer
        Get
            Return m_UserID
        End Get
        Set(ByVal value As Integer)
            m_UserID = value
        End Set
    End Property

    ''' <summary> User Login Name property </summary>
    Public Property UserLogin() As String
        Get
            Return m_UserLogin
        End Get
        Set(ByVal value As String)
            m_UserLogin = value
        End Set
    End Property

    ''' <summary>First Name property</summary>
    Public Property FirstName() As String
        Get
            Return m_FirstName
        End Get
        Set(ByVal value As String)
            m_FirstName = value
        End Set
    End Property

    ''' <summary>Last Name property</summary>
    Public Property LastName() As String
        Get
            Return m_LastName
        End Get
        Set(ByVal value As String)
            m_LastName = value
        End Set
    End Property

    ''' <summary>Full Name property</summary>
    Public ReadOnly Property FullName() As String
        Get
            ' Joins the trimmed first and last names with one space and falls back to the login
            ' when both are blank. For example, " Ann " and "Lee" give "Ann Lee", "" and "Lee"
            ' give "Lee", and two blank names give UserLogin, untrimmed.
            Dim strFullName As String = ""
            If FirstName.Trim.Length > 0 Then
                strFullName = FirstName.Trim
            End If
            If LastName.Trim.Length > 0 Then
                If strFullName.Length > 0 Then
                    strFullName &= " " & LastName.Trim
                Else
                    strFullName = LastName.Trim
                End If
            End If
            If strFullName.Trim.Length = 0 Then
                strFullName = UserLogin
            End If
            Return strFullName
        End Get
    End Property

    ''' <summary>Email property</summary>
    Public Property Email() As String
        Get
            Return m_Email
        End Get
        Set(ByVal value As String)
            m_Email = value
        End Set
    End Property

    ''' <summary>Password property</summary>
    Public Property Password() As String
        Get
            ' Holds whatever the last load or setter left. After GetUserByID with encryption on,
            ' that is plain text; otherwise it is the stored column text or the caller's value.
            Return m_Password
        End Get
        Set(ByVal value As String)
            m_Password = value
        End Set
    End Property

    Public ReadOnly Property PasswordMasked() As String
        Get
            ' Always six asterisks, whatever the real password length, so the display reveals
            ' nothing about it.
            Return "******"
        End Get
    End Property

    ''' <summary>Roles property</summary>
    Public Property Roles() As EVSATORoleCollection
        Get
            Return m_Roles
        End Get
        Set(ByVal value As EVSATORoleCollection)
            m_Roles = value
        End Set
    End Property

    ''' <summary>Windows User ID property</summary>
    Public Property WindowsUserID() As Boolean
        Get
            Return m_WindowsUserID
        End Get
        Set(ByVal value As Boolean)
            m_WindowsUserID = value
        End Set
    End Property

    ''' <summary>IsSuperUser property</summary>
    Public ReadOnly Property IsSuperUser() As Boolean
        Get
            ' Read-only. Only role loading in the load methods or the full constructor sets these
            ' flags.
            Return m_IsSuperUser
        End Get
    End Property

    ''' <summary>IsAdministrator property</summary>
    Public ReadOnly Property IsAdministrator() As Boolean
        Get
            Return m_IsAdministrator
        End Get
    End Property

    ''' <summary>IsPublisher property</summary>
    Public ReadOnly Property IsPublisher() As Boolean
        Get
            Return m_IsPublisher
        End Get
    End Property

    ''' <summary>IsScheduler property</summary>
    Public ReadOnly Property IsScheduler() As Boolean
        Get
            Return m_IsScheduler
        End Get
    End Property

    ''' <summary>IsAuthenticated property</summary>
    Public ReadOnly Property HasBeenAuthenticated() As Boolean
        Get
            ' Reflects the last IsAuthenticated lookup: True only when exactly one row matched.
            ' GetUserByID never changes it.
            Return m_IsAuthenticated
        End Get
    End Property

    ''' <summary> Is active property </summary>
    Public Property Active() As Boolean
        Get
            Return m_Active
        End Get
        Set(ByVal value As Boolean)
            m_Active = value
        End Set
    End Property

    ''' <summary> Last logon property </summary>
    Public Property LastLogon() As String
        Get
            Return m_strLastLogon
        End Get
        Set(ByVal value As String)
            m_strLastLogon = value
        End Set
    End Property

    ''' <summary> Logon count property </summary>
    Public Property LogonCount() As Integer
        Get
            Return m_intLogonCount
        End Get
        Set(ByVal value As Integer)
            m_intLogonCount = value
        End Set
    End Property

    ''' <summary>User ID 2 property</summary>
    Public Property UserID2() As String
        Get
            Return m_UserID2
        End Get
        Set(ByVal value As String)
            m_UserID2 = value
        End Set
    End Property


    ''' <summary> User ID 3 property</summary>
    Public Property UserID3() As String
        Get
            Return m_UserID3
        End Get
        Set(ByVal value As String)
            m_UserID3 = value
        End Set
    End Property


    ''' <summary> User ID 4 property</summary>
    Public Property UserID4() As String
        Get
            Return m_UserID4
        End Get
        Set(ByVal value As String)
            m_UserID4 = value
        End Set
    End Property


    ''' <summary> User ID 5 property</summary>
    Public Property UserID5() As String
        Get
            Return m_UserID5
        End Get
        Set(ByVal value As String)
            m_UserID5 = value
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>Constructor</summary>
    Public Sub New()

        ' Every other constructor chains here first, so all flags start False before a loader
        ' raises any of them.
        m_IsSuperUser = False
        m_IsAuthenticated = False
        m_IsAdministrator = False
        m_IsScheduler = False
        m_IsPublisher = False

    End Sub

    ''' <summary>Constructor</summary>
    Public Sub New(ByVal UserId As Integer)

        ' m_UserID is set before the lookup. If no row matches, it keeps this ID and roles are
        ' still fetched for it. The Boolean result is discarded, so callers read
        ' HasBeenAuthenticated instead.
        Me.New()
        m_UserID = UserId
        IsAuthenticated(UserId)

    End Sub

    ''' <summary>Constructor</summary>
    Public Sub New(ByVal UserLogin As String)

        ' Only the login is set first. m_UserID stays 0 unless a matching row replaces it.
        Me.New()
        m_UserLogin = UserLogin
        IsAuthenticated(UserLogin)

    End Sub

    ''' <summary>Constructor</summary>
    Public Sub New(ByVal UserLogin As String, ByVal Password As String)

        ' m_Password is set to the plain argument first and replaced by the stored column text
        ' only if a matching row is read.
        Me.New()
        m_UserLogin = UserLogin
        m_Password = Password
        IsAuthenticated(UserLogin, Password)

    End Sub

    ''' <summary>Constructor</summary>
    Public Sub New(ByVal UserID As Integer, ByVal UserLogin As String, ByVal FirstName As String, ByVal LastName As String, ByVal Email As String, ByVal Password As String, ByVal WindowsUserID As Boolean, ByVal Active As Boolean, ByVal IsSuperUser As Boolean, ByVal IsAdministrator As Boolean, ByVal IsPublisher As Boolean, ByVal IsScheduler As Boolean, ByVal LastLogon As String, ByVal LogonCount As Integer, ByVal UserID2 As String, ByVal UserID3 As String, ByVal UserID4 As String, ByVal UserID5 As String, ByVal Roles As EVSATORoleCollection)

        ' Fills every field from the arguments without touching the database. m_IsAuthenticated
        ' and m_PasswordDecrypted stay False, so UpdateDB writes Password exactly as passed here.
        Me.New()
        m_UserID = UserID
        m_UserLogin = UserLogin
        m_FirstName = FirstName
        m_LastName = LastName
        m_Email = Email
        m_Password = Password
        m_WindowsUserID = WindowsUserID
        m_Active = Active
        m_IsSuperUser = IsSuperUser
        m_IsAdministrator = IsAdministrator
        m_IsPublisher = IsPublisher
        m_IsScheduler = IsScheduler
        m_strLastLogon = LastLogon
        m_intLogonCount = LogonCount
        m_UserID2 = UserID2
        m_UserID3 = UserID3
        m_UserID4 = UserID4
        m_UserID5 = UserID5
        m_Roles = Roles

    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Function to return a user from the database based on UserID
    ''' </summary>
    ''' <param name="UserID">User ID</param>
    Public Function GetUserByID(ByVal UserID As Integer) As Boolean

        ' Build the SQL Query
        Dim strQuery As String = "SELECT Users.* FROM Users WHERE Users.UserID = " & UserID

        ' Execute the DB Query
        Dim oDataReader As OleDbDataReader = SQLHelper.GetDataReader(strQuery)

        ' Get the values from the DataReader
        Dim Found As Boolean = False
        ' Cleared first, so that a null stored password or encryption being off leaves the flag
        ' False and UpdateDB writes m_Password without encrypting it.
        m_PasswordDecrypted = False
        ' Each row read overwrites the fields, so if there are several rows the last one wins. If
        ' there are none, every field keeps its previous value and Found stays False.
        Do While oDataReader.Read
            Found = True
            m_UserID = Convert.ToInt32(oDataReader("UserID"))
            m_UserLogin = oDataReader("User").ToString
            If Not IsDBNull(oDataReader("FirstName")) Then
                m_FirstName = oDataReader("FirstName").ToString
            Else
                m_FirstName = ""
            End If
            If Not IsDBNull(oDataReader("LastName")) Then
                m_LastName = oDataReader("LastName").ToString
            Else
                m_LastName = ""
            End If
            If Not IsDBNull(oDataReader("Email")) Then
                m_Email = oDataReader("Email").ToString
            Else
                m_Email = ""
            End If
            If Not IsDBNull(oDataReader("Password")) Then
                ' With password encryption on, the stored value is decrypted into m_Password and
                ' the flag is raised, so callers see plain text and UpdateDB re-encrypts it on
                ' write. With encryption off, the stored text is kept as it is.
                If Dorveno.RSCommon.IsEncryptPasswordsOn() Then
                    m_Password = Dorveno.Crypto.DecryptData(oDataReader("Password").ToString())
                    m_PasswordDecrypted = True
                Else
                    m_Password = oDataReader("Password").ToString
                End If
            Else
                m_Password = ""
            End If
            ' Only the text columns have null branches. WindowsUserId, Active and LogonCount are
            ' converted directly, so this path expects them to hold values.
            m_WindowsUserID = CBool(oDataReader("WindowsUserId"))
            m_Active = CBool(oDataReader("Active"))

            If Not IsDBNull(oDataReader("LastLogon")) Then
                m_strLastLogon = oDataReader("LastLogon").ToString
            Else
                ' A null LastLogon becomes "Never Logged In" here but an empty string in the
                ' IsAuthenticated overloads. Code that tests LastLogon for emptiness therefore
                ' sees different results depending on how the user was loaded.
                m_strLastLogon = "Never Logged In"
            End If
            m_intLogonCount = Convert.ToInt32(oDataReader("LogonCount"))

            If Not IsDBNull(oDataReader("UserID2")) Then
                m_UserID2 = oDataReader("UserID2").ToString
            Else
                m_UserID2 = ""
            End If
            If Not IsDBNull(oDataReader("UserID3")) Then
                m_UserID3 = oDataReader("UserID3").ToString
            Else
                m_UserID3 = ""
            End If
            If Not IsDBNull(oDataReader("UserID4")) Then
                m_UserID4 = oDataReader("UserID4").ToString
            Else
                m_UserID4 = ""
            End If
            If Not IsDBNull(oDataReader("UserID5")) Then
                m_UserID5 = oDataReader("UserID5").ToString
            Else
                m_UserID5 = ""
            End If
        Loop
        ' Close the DataReader
        oDataReader.Close()

        ' Get array of roles assigned to the user
        Dim Roles As New EVSATORoleCollection
        ' Roles are looked up with the UserID argument, not m_UserID. This runs even when Found is
        ' False, so a missing user still gets whatever collection GetAssignedRoles returns for
        ' that ID.
        Roles.GetAssignedRoles(UserID)

        ' Set the super-user flag
        Dim myRole As EVSATORole
        ' Flags are only raised here, never cleared. A flag already True on this instance stays
        ' True even if the newly loaded roles lack it. For example, loading a user whose roles are
        ' only Publisher and Scheduler leaves IsSuperUser and IsAdministrator as they were before.
        For Each myRole In Roles
            If myRole.IsSuperUser Then m_IsSuperUser = True
            If myRole.IsAdministrator Then m_IsAdministrator = True
            If myRole.IsPublisher Then m_IsPublisher = True
            If myRole.IsScheduler Then m_IsScheduler = True
        Next

        m_Roles = Roles

        ' Found reports only whether the Users row existed. Roles and flags are loaded either way.
        Return Found

    End Function

    ''' <summary>
    ''' Function to Insert into the database
    ''' </summary>
    Public Function InsertIntoDB() As Integer

        'Creates a new StringBuilder object
        Dim sqlBuilder As New System.Text.StringBuilder
        ' UserID, LastLogon and LogonCount are not in the column list, so this statement supplies
        ' no value for them, and roles are not written. The result of SQLHelper.ExecuteInsert is
        ' returned unchanged.
        sqlBuilder.Append("INSERT INTO Users ([User], FirstName, LastName, Email, [Password], WindowsUserId, Active, UserID2, UserID3, UserID4, UserID5) ")
        sqlBuilder.Append("VALUES ('")
        ' The login and password are wrapped in single quotes here, with each embedded quote
        ' doubled by Replace, so O'Neil becomes 'O''Neil'. The other text fields get no quotes
        ' from this builder, so their literal form comes entirely from
        ' DBColumnData.FormatStringForSQL.
        sqlBuilder.Append(Replace(m_UserLogin, "'", "''"))
        sqlBuilder.Append("', ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(m_FirstName))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(m_LastName))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(m_Email))
        sqlBuilder.Append(", '")
        ' The password goes in exactly as held, with no encryption step, unlike the parameterless
        ' UpdateDB. With encryption on, a later login through the password constructor encrypts
        ' the entered text before comparing, so it matches only if the stored text is already in
        ' that encrypted form.
        sqlBuilder.Append(Replace(m_Password, "'", "''"))
        sqlBuilder.Append("', ")
        sqlBuilder.Append(DBColumnData.FormatBoolean(m_WindowsUserID))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatBoolean(Active))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID2))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID3))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID4))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID5))
        sqlBuilder.Append(")")

        Return SQLHelper.ExecuteInsert(sqlBuilder.ToString)

    End Function

    ''' <summary>
    ''' Function to Insert into the database
    ''' </summary>
    ''' <param name="User">Input User Login</param>
    ''' <param name="FirstName">First Name</param>
    ''' <param name="LastName">Last Name</param>
    ''' <param name="Email">Email</param>
    ''' <param name="Password">Password</param>
    ''' <param name="WindowsUserID">Whether the user is using windows authentication or not</param>
    Public Function InsertIntoDB(ByVal User As String, ByVal FirstName As String, ByVal LastName As String, ByVal Email As String, ByVal Password As String, ByVal WindowsUserID As Boolean, ByVal Active As Boolean, ByVal UserID2 As String, ByVal UserID3 As String, ByVal UserID4 As String, ByVal UserID5 As String) As Integer

        'Creates a new StringBuilder object
        Dim sqlBuilder As New System.Text.StringBuilder
        ' Builds the same statement as the parameterless overload, but from the arguments. Nothing
        ' on this instance is read or changed.
        sqlBuilder.Append("INSERT INTO Users ([User], FirstName, LastName, Email, [Password], WindowsUserId, Active, UserID2, UserID3, UserID4, UserID5) ")
        sqlBuilder.Append("VALUES ('")
        sqlBuilder.Append(Replace(User, "'", "''"))
        sqlBuilder.Append("', ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(FirstName))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(LastName))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(Email))
        sqlBuilder.Append(", '")
        sqlBuilder.Append(Replace(Password, "'", "''"))
        sqlBuilder.Append("', ")
        sqlBuilder.Append(DBColumnData.FormatBoolean(WindowsUserID))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatBoolean(Active))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID2))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID3))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID4))
        sqlBuilder.Append(", ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID5))
        sqlBuilder.Append(")")

        Return SQLHelper.ExecuteInsert(sqlBuilder.ToString)

    End Function

    ''' <summary>
    ''' Function to Update the database
    ''' </summary>
    Public Sub UpdateDB()
        'Creates a new StringBuilder object
        Dim sqlBuilder As New System.Text.StringBuilder
        ' Rewrites every editable column of the row whose UserID equals m_UserID. LastLogon,
        ' LogonCount and roles are left untouched.
        sqlBuilder.Append("UPDATE [USERS] SET ")
        sqlBuilder.Append("[User] = '")
        sqlBuilder.Append(Replace(m_UserLogin, "'", "''"))
        sqlBuilder.Append("', FirstName = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(m_FirstName))
        sqlBuilder.Append(", LastName = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(m_LastName))
        sqlBuilder.Append(", Email = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(m_Email))
        sqlBuilder.Append(", [Password] = '")
        ' Encrypts only when m_PasswordDecrypted is True. A user loaded by GetUserByID with
        ' encryption on writes EncryptData of the plain text, while one loaded by a constructor
        ' writes the stored text back unchanged. Quotes are doubled after encryption, so the SQL
        ' literal holds the encrypted text.
        sqlBuilder.Append(Replace(If(m_PasswordDecrypted, Dorveno.Crypto.EncryptData(m_Password), m_Password), "'", "''"))
        sqlBuilder.Append("', [WindowsUserId] = ")
        sqlBuilder.Append(DBColumnData.FormatBoolean(m_WindowsUserID))
        sqlBuilder.Append(", [Active] = ")
        sqlBuilder.Append(DBColumnData.FormatBoolean(m_Active))
        sqlBuilder.Append(", UserID2 = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(m_UserID2))
        sqlBuilder.Append(", UserID3 = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(m_UserID3))
        sqlBuilder.Append(", UserID4 = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(m_UserID4))
        sqlBuilder.Append(", UserID5 = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(m_UserID5))
        sqlBuilder.Append(" WHERE (UserID = ")
        sqlBuilder.Append(m_UserID)
        sqlBuilder.Append(")")

        SQLHelper.ExecuteSQLCommand(sqlBuilder.ToString)

    End Sub

    ''' <summary>
    ''' Function to Update the database
    ''' </summary>
    ''' <param name="UserID">User ID</param>
    ''' <param name="User">User Login</param>
    ''' <param name="FirstName">First Name</param>
    ''' <param name="LastName">Last Name</param>
    ''' <param name="Email">Email</param>
    ''' <param name="Password">Password</param>
    ''' <param name="WindowsUserId">Whether the user is using windows authentication or not</param>
    Public Sub UpdateDB(ByVal UserID As Integer, ByVal User As String, ByVal FirstName As String, ByVal LastName As String, ByVal Email As String, ByVal Password As String, ByVal WindowsUserId As Boolean, ByVal Active As Boolean, ByVal UserID2 As String, ByVal UserID3 As String, ByVal UserID4 As String, ByVal UserID5 As String)

        Dim Values As New DBColumnData

        'Creates a new StringBuilder object
        Dim sqlBuilder As New System.Text.StringBuilder
        ' Builds the same UPDATE as the parameterless overload, but from the arguments. The
        ' password is written exactly as passed, with no encryption branch, and this instance's
        ' fields stay as they were.
        sqlBuilder.Append("UPDATE [USERS] SET ")
        sqlBuilder.Append("[User] = '")
        sqlBuilder.Append(Replace(User, "'", "''"))
        sqlBuilder.Append("', FirstName = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(FirstName))
        sqlBuilder.Append(", LastName = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(LastName))
        sqlBuilder.Append(", Email = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(Email))
        sqlBuilder.Append(", [Password] = '")
        sqlBuilder.Append(Replace(Password, "'", "''"))
        sqlBuilder.Append("', [WindowsUserId] = ")
        sqlBuilder.Append(DBColumnData.FormatBoolean(WindowsUserId))
        sqlBuilder.Append(", [Active] = ")
        sqlBuilder.Append(DBColumnData.FormatBoolean(Active))
        sqlBuilder.Append(", UserID2 = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID2))
        sqlBuilder.Append(", UserID3 = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID3))
        sqlBuilder.Append(", UserID4 = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID4))
        sqlBuilder.Append(", UserID5 = ")
        sqlBuilder.Append(DBColumnData.FormatStringForSQL(UserID5))
        sqlBuilder.Append(" WHERE (UserID = ")
        sqlBuilder.Append(UserID)
        sqlBuilder.Append(")")

        SQLHelper.ExecuteSQLCommand(sqlBuilder.ToString)

    End Sub

    ''' <summary>
    ''' Function to update the Password
    ''' </summary>
    ''' <param name="Password">Password</param>
    ''' <param name="UserID">User ID</param>
    Public Sub UpdatePassword(ByVal Password As String, ByVal UserID As Integer)

        ' Writes Password as given, with quotes doubled and no encryption. The row is chosen by
        ' the UserID argument, not m_UserID, and m_Password on this instance is not changed.
        Dim strSQL As String = "UPDATE [USERS] SET [Password] = '" & Replace(Password, "'", "''") & "' WHERE UserID = " & UserID

        SQLHelper.ExecuteSQLCommand(strSQL)

    End Sub

    ''' <summary>
    ''' Function to Delete from the database
    ''' </summary>
    ''' <param name="UserID">UserID</param>
    Public Shared Sub DeleteFromDB(ByVal UserID As Integer)

        ' Shared, so it needs no loaded instance. Only the Users table is touched here.
        Dim strSQLQuery As String = "DELETE FROM Users WHERE UserID = " & UserID
        SQLHelper.ExecuteSQLCommand(strSQLQuery)

    End Sub

    ''' <summary>
    ''' Function to confirm the existment of the User
    ''' </summary>
    ''' <param name="UserLogin">User Login</param>
    Public Shared Function UserIdExistsInDB(ByVal UserLogin As String) As Boolean

        ' Matches on the login column, not the numeric UserID, and returns True as soon as one row
        ' is read.
        Dim sqlQuery As String = "SELECT [User] FROM Users WHERE [User] = '" & Replace(UserLogin, "'", "''") & "'"
        Dim oDataReader As OleDbDataReader = SQLHelper.GetDataReader(sqlQuery)

        UserIdExistsInDB = False
        If oDataReader.Read() Then
            UserIdExistsInDB = True
        Else
            UserIdExistsInDB = False
        End If
        oDataReader.Close()

    End Function

    ''' <summary>
    ''' Function to determine whether the user is using Windows Authentication
    ''' </summary>
    ''' <param name="UserLogin">User Login</param>
    Public Shared Function IsWindowsIntegratedSecurityOn(ByVal UserLogin As String) As Boolean

        Dim sqlQuery As String = "SELECT WindowsUserId FROM Users WHERE [User] = '" & Replace(UserLogin, "'", "''") & "'"

        Dim oDataReader As OleDbDataReader = SQLHelper.GetDataReader(sqlQuery)

        IsWindowsIntegratedSecurityOn = False
        ' If several rows share the login, each one overwrites the result, so the last row's flag
        ' decides. With no matching row the result stays False.
        Do While oDataReader.Read
            If CBool(oDataReader("WindowsUserId")) Then
                IsWindowsIntegratedSecurityOn = True
            Else
                IsWindowsIntegratedSecurityOn = False
            End If
        Loop
        oDataReader.Close()

    End Function

    ''' <summary>
    ''' Function to set the object properties of the Authenticate calling user from the Database
    ''' </summary>
    ''' <param name="UserID">User ID</param>
    Private Function IsAuthenticated(ByVal UserID As Integer) As Boolean

        'Builds the SQL Query
        Dim strQuery As String = "SELECT Users.* FROM Users WHERE Users.UserID = " & UserID

        'Executes the DB Query
        Dim oDataReader As OleDbDataReader = SQLHelper.GetDataReader(strQuery)

        ' Counts the matching rows. Only exactly one row marks the user authenticated, so zero or
        ' duplicate rows leave HasBeenAuthenticated False, even though a duplicate still overwrote
        ' the fields.
        Dim Count As Integer = 0

        'Gets the values from the DataReader
        Do While oDataReader.Read
            m_UserID = Convert.ToInt32(oDataReader("UserID"))
            m_UserLogin = oDataReader("User").ToString
            If Not IsDBNull(oDataReader("FirstName")) Then
                m_FirstName = oDataReader("FirstName").ToString
            Else
                m_FirstName = ""
            End If
            If Not IsDBNull(oDataReader("LastName")) Then
                m_LastName = oDataReader("LastName").ToString
            Else
                m_LastName = ""
            End If
            If Not IsDBNull(oDataReader("Email")) Then
                m_Email = oDataReader("Email").ToString
            Else
                m_Email = ""
            End If
            If Not IsDBNull(oDataReader("Password")) Then
                ' The password is kept in its stored form, with no decryption, and
                ' m_PasswordDecrypted is not touched, so UpdateDB writes it back unchanged.
                m_Password = oDataReader("Password").ToString
            Else
                m_Password = ""
            End If
            m_WindowsUserID = CBool(oDataReader("WindowsUserId"))
            m_Active = CBool(oDataReader("Active"))

            If Not IsDBNull(oDataReader("LastLogon")) Then
                m_strLastLogon = oDataReader("LastLogon").ToString
            Else
                m_strLastLogon = ""
            End If
            ' LogonCount is converted with no null branch here. Only the password overload maps a
            ' null count to 0.
            m_intLogonCount = Convert.ToInt32(oDataReader("LogonCount"))


            If Not IsDBNull(oDataReader("UserID2")) Then
                m_UserID2 = oDataReader("UserID2").ToString
            Else
                m_UserID2 = ""
            End If
            If Not IsDBNull(oDataReader("UserID3")) Then
                m_UserID3 = oDataReader("UserID3").ToString
            Else
                m_UserID3 = ""
            End If
            If Not IsDBNull(oDataReader("UserID4")) Then
                m_UserID4 = oDataReader("UserID4").ToString
            Else
                m_UserID4 = ""
            End If
            If Not IsDBNull(oDataReader("UserID5")) Then
                m_UserID5 = oDataReader("UserID5").ToString
            Else
                m_UserID5 = ""
            End If
            Count = Count + 1
        Loop

        'Closes the DataReader
        oDataReader.Close()

        'Gets array of roles assigned to the user
        Dim Roles As New EVSATORoleCollection
        ' Uses m_UserID, which is the constructor's ID when no row matched and the row's ID
        ' otherwise, so roles are loaded even when the lookup fails.
        Roles.GetAssignedRoles(m_UserID)

        'Sets the super-user flag
        Dim myRole As EVSATORole
        For Each myRole In Roles
            If myRole.IsSuperUser Then m_IsSuperUser = True
            If myRole.IsAdministrator Then m_IsAdministrator = True
            If myRole.IsPublisher Then m_IsPublisher = True
            If myRole.IsScheduler Then m_IsScheduler = True
        Next

        m_Roles = Roles

        ' Roles and the four flags are already set by this point, so they are filled in even when
        ' the result is False.
        If Count = 1 Then
            m_IsAuthenticated = True
        Else
            m_IsAuthenticated = False
        End If

        Return m_IsAuthenticated

    End Function

    ''' <summary>
    ''' Function to set the object properties of the Authenticated calling user from the database
    ''' </summary>
    ''' <param name="UserLogin">User Login</param>
    Private Function IsAuthenticated(ByVal UserLogin As String) As Boolean

        'Builds the SQL Query
        Dim strSQLQuery As String = String.Format("SELECT Users.* FROM Users WHERE Users.[User] = '{0}'", Replace(UserLogin, "'", "''"))
        'Executes the DB Query
        Dim oDataReader As OleDbDataReader = SQLHelper.GetDataReader(strSQLQuery)

        ' Follows the same steps as the ID overload, keyed on the login with its quotes doubled.
        Dim Count As Integer = 0

        'Gets the values from the DataReader
        Do While oDataReader.Read
            m_UserID = CInt(oDataReader("UserID"))
            m_UserLogin = oDataReader("User").ToString
            If Not IsDBNull(oDataReader("FirstName")) Then
                m_FirstName = oDataReader("FirstName").ToString
            Else
                m_FirstName = ""
            End If
            If Not IsDBNull(oDataReader("LastName")) Then
                m_LastName = oDataReader("LastName").ToString
            Else
                m_LastName = ""
            End If
            If Not IsDBNull(oDataReader("Email")) Then
                m_Email = oDataReader("Email").ToString
            Else
                m_Email = ""
            End If
            If Not IsDBNull(oDataReader("Password")) Then
                m_Password = oDataReader("Password").ToString
            Else
                m_Password = ""
            End If
            m_WindowsUserID = CBool(oDataReader("WindowsUserId"))
            m_Active = CBool(oDataReader("Active"))

            If Not IsDBNull(oDataReader("LastLogon")) Then
                m_strLastLogon = oDataReader("LastLogon").ToString
            Else
                m_strLastLogon = ""
            End If
            m_intLogonCount = Convert.ToInt32(oDataReader("LogonCount"))


            If Not IsDBNull(oDataReader("UserID2")) Then
                m_UserID2 = oDataReader("UserID2").ToString
            Else
                m_UserID2 = ""
            End If
            If Not IsDBNull(oDataReader("UserID3")) Then
                m_UserID3 = oDataReader("UserID3").ToString
            Else
                m_UserID3 = ""
            End If
            If Not IsDBNull(oDataReader("UserID4")) Then
                m_UserID4 = oDataReader("UserID4").ToString
            Else
                m_UserID4 = ""
            End If
            If Not IsDBNull(oDataReader("UserID5")) Then
                m_UserID5 = oDataReader("UserID5").ToString
            Else
                m_UserID5 = ""
            End If
            Count = Count + 1
        Loop

        'Closes the DataReader
        oDataReader.Close()

        'Gets array of roles assigned to the user
        Dim Roles As New EVSATORoleCollection
        ' When no row matches, m_UserID is still 0 from the field initializer, because the login
        ' constructor never sets it, so roles are requested for UserID 0.
        Roles.GetAssignedRoles(m_UserID)

        'Sets the super-user flag
        Dim myRole As EVSATORole
        For Each myRole In Roles
            If myRole.IsSuperUser Then m_IsSuperUser = True
            If myRole.IsAdministrator Then m_IsAdministrator = True
            If myRole.IsPublisher Then m_IsPublisher = True
            If myRole.IsScheduler Then m_IsScheduler = True
        Next

        m_Roles = Roles

        If Count = 1 Then
            m_IsAuthenticated = True
        Else
            m_IsAuthenticated = False
        End If

        Return m_IsAuthenticated

    End Function

    ''' <summary>
    ''' Function to set the object properties of the Authenticated calling user from the database
    ''' </summary>
    ''' <param name="UserLogin">User Login</param>
    ''' <param name="Password">Password</param>
    Private Function IsAuthenticated(ByVal UserLogin As String, ByVal Password As String) As Boolean

        ' With encryption on, the entered password is encrypted first so it can be matched against
        ' the stored column text. This reassigns the parameter, so the final comparison also uses
        ' the encrypted form.
        If Dorveno.RSCommon.IsEncryptPasswordsOn() Then
            Password = Dorveno.Crypto.EncryptData(Password)
        End If

        'Builds the SQL Query
        Dim strSQLQuery As String = "SELECT Users.* FROM Users WHERE Users.[User] = '" & Replace(UserLogin, "'", "''") & "' AND Password = '" & Replace(Password, "'", "''") & "'"

        'Executes the DB Query
        Dim oDataReader As OleDbDataReader = SQLHelper.GetDataReader(strSQLQuery)

        ' The WHERE clause already requires both the login and the password to match, so Count
        ' counts rows for that exact pair.
        Dim Count As Integer = 0

        'Gets the values from the DataReader
        Do While oDataReader.Read
            m_UserID = Convert.ToInt32(oDataReader("UserID"))
            m_UserLogin = oDataReader("User").ToString
            If Not IsDBNull(oDataReader("FirstName")) Then
                m_FirstName = oDataReader("FirstName").ToString
            Else
                m_FirstName = ""
            End If
            If Not IsDBNull(oDataReader("LastName")) Then
                m_LastName = oDataReader("LastName").ToString
            Else
                m_LastName = ""
            End If
            If Not IsDBNull(oDataReader("Email")) Then
                m_Email = oDataReader("Email").ToString
            Else
                m_Email = ""
            End If
            If Not IsDBNull(oDataReader("Password")) Then
                ' m_Password receives the stored column text, which is what the final check
                ' compares the possibly encrypted input against.
                m_Password = oDataReader("Password").ToString
            Else
                m_Password = ""
            End If
            m_WindowsUserID = CBool(oDataReader("WindowsUserId"))
            m_Active = CBool(oDataReader("Active"))

            If Not IsDBNull(oDataReader("LastLogon")) Then
                m_strLastLogon = oDataReader("LastLogon").ToString
            Else
                m_strLastLogon = ""
            End If
            ' Only this overload maps a null LogonCount to 0. The others pass the column straight
            ' to Convert.ToInt32.
            If Not IsDBNull(oDataReader("LogonCount")) Then
                m_intLogonCount = Convert.ToInt32(oDataReader("LogonCount"))
            Else
                m_intLogonCount = 0
            End If

            If Not IsDBNull(oDataReader("UserID2")) Then
                m_UserID2 = oDataReader("UserID2").ToString
            Else
                m_UserID2 = ""
            End If
            If Not IsDBNull(oDataReader("UserID3")) Then
                m_UserID3 = oDataReader("UserID3").ToString
            Else
                m_UserID3 = ""
            End If
            If Not IsDBNull(oDataReader("UserID4")) Then
                m_UserID4 = oDataReader("UserID4").ToString
            Else
                m_UserID4 = ""
            End If
            If Not IsDBNull(oDataReader("UserID5")) Then
                m_UserID5 = oDataReader("UserID5").ToString
            Else
                m_UserID5 = ""
            End If
            Count = Count + 1
        Loop

        'Closes the DataReader
        oDataReader.Close()

        'Gets array of roles assigned to the user
        Dim Roles As New EVSATORoleCollection
        ' Runs whether or not the credentials matched. With no match, m_UserID is still 0 from the
        ' field initializer.
        Roles.GetAssignedRoles(m_UserID)

        'Sets the super-user flag
        Dim myRole As EVSATORole
        For Each myRole In Roles
            If myRole.IsSuperUser Then m_IsSuperUser = True
            If myRole.IsAdministrator Then m_IsAdministrator = True
            If myRole.IsPublisher Then m_IsPublisher = True
            If myRole.IsScheduler Then m_IsScheduler = True
        Next

        m_Roles = Roles

        ' Needs exactly one row and an equal password under VB string comparison, which follows
        ' the project's Option Compare setting rather than the database's matching rules. Both
        ' operands of And are evaluated. With no row, m_Password still holds the constructor's
        ' plain argument, but Count is 0, so the result is False.
        If Count = 1 And Password = m_Password Then
            m_IsAuthenticated = True
        Else
            m_IsAuthenticated = False
        End If

        Return m_IsAuthenticated

    End Function

#End Region

End Class
