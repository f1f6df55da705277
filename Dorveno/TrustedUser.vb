' Represents one row of TrustedUsers: a user id on a trusted system mapped to a local user id and
' login. One constructor fills the fields from a joined query, another takes them directly, and
' the shared methods build SQL text with the string values passed through
' DBColumnData.FormatStringForSQL. These shared methods run their statements through SQLHelper and
' work independently of any instance.
Imports RSCommon

Public Class TrustedUser
    Private m_Id As Integer
    Private m_SystemName As String
    Private m_TrustedSystemUserId As String
    Private m_DorvenoUserId As Integer
    Private m_DorvenoUserLogin As String
    Public Property Id() As Integer
        Get
            Return m_Id
        End Get
        Set(ByVal Value As Integer)
            m_Id = Value
        End Set
    End Property
    Public Property SystemName() As String
        Get
            Return m_SystemName
        End Get
        Set(ByVal Value As String)
            m_SystemName = Value
        End Set
    End Property
    Public Property TrustedSystemUserId() As String
        Get
            Return m_TrustedSystemUserId
        End Get
        Set(ByVal Value As String)
            m_TrustedSystemUserId = Value
        End Set
    End Property
    Public Property DorvenoUserId() As Integer
        Get
            Return m_DorvenoUserId
        End Get
        Set(ByVal Value As Integer)
            m_DorvenoUserId = Value
        End Set
    End Property
    Public Property DorvenoUserLogin() As String
        Get
            Return m_DorvenoUserLogin
        End Get
        Set(ByVal Value As String)
            m_DorvenoUserLogin = Value
        End Set
    End Property
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="SystemName">system name</param>
    Public Sub New(ByVal SystemName As String, ByVal TrustedSystemUserId As String)
        ' Looks up the row by system name and trusted-system user id, joined to Users so the login
        ' can be read. If no row matches, every field keeps its default: Id and DorvenoUserId stay
        ' 0 and the strings stay Nothing.
        Dim objSB As New System.Text.StringBuilder
        'Form the SQL
        objSB.Append("SELECT TrustedUsers.*, Users.[User] ")
        objSB.Append("FROM TrustedUsers INNER JOIN Users ON TrustedUsers.UserID = Users.UserID ")
        objSB.Append("WHERE SystemName = ")
        objSB.Append(DBColumnData.FormatStringForSQL(SystemName))
        objSB.Append(" AND TrustedSystemUserID = ")
        objSB.Append(DBColumnData.FormatStringForSQL(TrustedSystemUserId))
        Dim drReader As OleDb.OleDbDataReader
        drReader = SQLHelper.GetDataReader(objSB.ToString)
        ' LoadFromDataReader reads at most the first matching row, so any further matches are
        ' ignored.
        LoadFromDataReader(drReader)
        drReader.Close()
    End Sub
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="SystemName">system name</param>
    Public Sub New(ByVal Id As Integer, ByVal SystemName As String, ByVal TrustedSystemUserId As String, ByVal DorvenoUserId As Integer, ByVal DorvenoUserLogin As String)
        ' Stores the values as given without touching the database; TrustedUserCollection builds
        ' its items this way.
        m_Id = Id
        m_SystemName = SystemName
        m_TrustedSystemUserId = TrustedSystemUserId
        m_DorvenoUserId = DorvenoUserId
        m_DorvenoUserLogin = DorvenoUserLogin
    End Sub
    ''' <summary>
    ''' Loads the values from the supplied datareader
    ''' </summary>
    ''' <param name="DataReader">DataReader</param>
    Private Sub LoadFromDataReader(ByVal DataReader As OleDb.OleDbDataReader)
        ' A single Read call, so only the first row is used; with an empty reader the fields stay
        ' unchanged.
        If DataReader.Read Then
            m_Id = CInt(DataReader.Item("ID"))
            m_SystemName = CStr(DataReader.Item("SystemName"))
            m_TrustedSystemUserId = CStr(DataReader.Item("TrustedSystemUserID"))
            ' The UserID column becomes DorvenoUserId, and the joined Users.[User] column on the
            ' next line becomes DorvenoUserLogin.
            m_DorvenoUserId = CInt(DataReader.Item("UserID"))
            m_DorvenoUserLogin = CStr(DataReader.Item("User"))
        End If
    End Sub
    ''' <summary>
    ''' Updates the database with the supplied values
    ''' </summary>
    Public Shared Sub UpdateDB(ByVal Id As Integer, ByVal UserId As Integer, ByVal TrustedSystemLogin As String)
        ' Finds the row by ID and rewrites UserID and TrustedSystemUserID, leaving SystemName
        ' unchanged. For example, Id 7, UserId 3 and login "abc" give "UPDATE TrustedUsers SET
        ' UserID = 3, TrustedSystemUserID = " followed by the formatted "abc", then " WHERE ID =
        ' 7".
        Dim objSB As New System.Text.StringBuilder
        'Form the sql
        objSB.Append("UPDATE TrustedUsers SET UserID = ")
        ' Integers are appended as their decimal text without formatting, unlike the string
        ' values.
        objSB.Append(UserId)
        objSB.Append(", TrustedSystemUserID = ")
        objSB.Append(DBColumnData.FormatStringForSQL(TrustedSystemLogin))
        objSB.Append(" WHERE ID = ")
        objSB.Append(Id)
        SQLHelper.ExecuteSQLCommand(objSB.ToString)
    End Sub
    ''' <summary>
    ''' Deletes the record with the supplied id from the db
    ''' </summary>
    Public Shared Sub DeleteFromDB(ByVal Id As Integer)
        ' Removes the one row with this ID, whatever system it belongs to.
        Dim objSB As New System.Text.StringBuilder
        'Form the sql
        objSB.Append("DELETE FROM TrustedUsers WHERE ID = ")
        objSB.Append(Id)
        SQLHelper.ExecuteSQLCommand(objSB.ToString)
    End Sub
    ''' <summary>
    ''' Deletes any records with the passed UserId from the db
    ''' </summary>
    ''' <param name="UserId">UserId</param>
    Public Shared Sub DeleteFromDBByUserID(ByVal UserId As Integer)
        ' Removes every mapping held by this local user across all systems, not just one.
        Dim objSB As New System.Text.StringBuilder
        'Form the sql
        objSB.Append("DELETE FROM TrustedUsers WHERE UserID = ")
        objSB.Append(UserId)
        SQLHelper.ExecuteSQLCommand(objSB.ToString)
    End Sub
    ''' <summary>
    ''' Inserts a new record into the database
    ''' </summary>
    ''' <param name="SystemName">system name</param>
    Public Shared Sub InsertIntoDB(ByVal SystemName As String, ByVal TrustedSystemUserId As String, ByVal UserId As Integer)
        ' No ID value is written; only the three mapping columns are supplied.
        Dim objSB As New System.Text.StringBuilder
        'Form the sql
        objSB.Append("INSERT INTO TrustedUsers(SystemName, TrustedSystemUserID, UserID) ")
        objSB.Append("VALUES(")
        objSB.Append(DBColumnData.FormatStringForSQL(SystemName))
        objSB.Append(", ")
        objSB.Append(DBColumnData.FormatStringForSQL(TrustedSystemUserId))
        objSB.Append(", ")
        objSB.Append(UserId)
        objSB.Append(")")
        SQLHelper.ExecuteSQLCommand(objSB.ToString)
    End Sub
    ''' <summary>
    ''' Checks to see if a record exists in the database
    ''' </summary>
    ''' <param name="SystemName">system name</param>
    ''' <returns>true if the record exists; false otherwise</returns>
    Public Shared Function ExistsInDB(ByVal SystemName As String, ByVal TrustedSystemUserId As String, ByVal UserId As Integer) As Boolean
        ' Returns True when at least one row matches all three values. Unlike the lookup
        ' constructor, it also requires the UserID to match, so the same trusted-system user
        ' mapped to a different local user counts as absent.
        Dim objSB As New System.Text.StringBuilder
        'Form the sql
        objSB.Append("SELECT ID FROM TrustedUsers WHERE SystemName = ")
        objSB.Append(DBColumnData.FormatStringForSQL(SystemName))
        objSB.Append(" AND TrustedSystemUserID = ")
        objSB.Append(DBColumnData.FormatStringForSQL(TrustedSystemUserId))
        objSB.Append(" AND UserID = ")
        objSB.Append(UserId)
        Dim drReader As OleDb.OleDbDataReader
        drReader = SQLHelper.GetDataReader(objSB.ToString)
        ExistsInDB = False
        If drReader.Read Then
            ExistsInDB = True
        End If
        drReader.Close()
    End Function
End Class
