' RowSecurity holds one row-level rule: a role and a folder, plus a table, column, operator and
' value condition. An object is filled either from values passed to the full constructor or from
' one joined database row found by id. UpdateDB, InsertIntoDB and the shared deletes write changes
' back by building SQL text and passing it to SQLHelper. EditHref and DeleteHref build link
' targets from the id, folder, role and two flags. Those flags are never stored in the database,
' so the by-id constructor leaves both False.
Imports System.Text

Public Class RowSecurity

#Region "Properties"

    ''' <summary>
    ''' UpdateDB uses this key to find its row, but InsertIntoDB does not write it or read the new
    ''' key back, so after an insert the field keeps whatever value it had.
    ''' </summary>
    Private m_RSRowId As Integer
    Private m_RoleID As Integer
    ''' <summary>
    ''' Role and Folder are display names taken from the joined Roles and Folders tables; the writes
    ''' store only RoleID and FolderID, so changing a name alone does not change the stored rule.
    ''' </summary>
    Private m_Role As String
    Private m_FolderID As Integer
    Private m_Folder As String
    Private m_Table As String
    Private m_Column As String
    Private m_Operator As String
    Private m_Value As String
    ''' <summary>
    ''' These two flags only shape EditHref and DeleteHref and default to False.
    ''' </summary>
    Private m_UsePopStyleHref As Boolean = False
    Private m_IncludeRoleInEditHref As Boolean = False

    Public Property RSRowId() As Integer
        Get
            Return m_RSRowId
        End Get
        Set(ByVal Value As Integer)
            m_RSRowId = Value
        End Set
    End Property

    Public Property RoleID() As Integer
        Get
            Return m_RoleID
        End Get
        Set(ByVal Value As Integer)
            m_RoleID = Value
        End Set
    End Property

    Public Property Role() As String
        Get
            Return m_Role
        End Get
        Set(ByVal Value As String)
            m_Role = Value
        End Set
    End Property

    Public Property FolderID() As Integer
        Get
            Return m_FolderID
        End Get
        Set(ByVal Value As Integer)
            m_FolderID = Value
        End Set
    End Property

    Public Property Folder() As String
        Get
            Return m_Folder
        End Get
        Set(ByVal Value As String)
            m_Folder = Value
        End Set
    End Property

    Public Property Table() As String
        Get
            Return m_Table
        End Get
        Set(ByVal Value As String)
            m_Table = Value
        End Set
    End Property

    Public Property Column() As String
        Get
            Return m_Column
        End Get
        Set(ByVal Value As String)
            m_Column = Value
        End Set
    End Property

    Public Property RowOperator() As String
        Get
            Return m_Operator
        End Get
        Set(ByVal Value As String)
            m_Operator = Value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return m_Value
        End Get
        Set(ByVal Value As String)
            m_Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Folder is added only when the pop style flag is on, and Role only when the role flag is on;
    ''' Uri.EscapeDataString throws on Nothing, so a flag should not be on while its field is unset.
    ''' </summary>
    Public ReadOnly Property EditHref() As String
        Get
            Dim href As New StringBuilder()

            ' Example: with RSRowId 12, the pop style flag on and the role flag on, this gives
            ' EditRowSecurity.aspx?Mode=C&RSRowId=12&Style=1&Folder=<folder>&Role=<role>, folder and role URL-encoded.
            href.Append("EditRowSecurity.aspx?Mode=C&RSRowId=")
            href.Append(m_RSRowId)
            href.Append("&Style=")

            ' NB - If you use the 0 option ( and the dynamic editrow.asp form) you will need to realise that the RoleId will also need to be passed as with the folder
            '      by this stage I just thought I would leave it how it is and make the other process work.

            If (m_UsePopStyleHref) Then
                href.Append("1")
                href.Append("&Folder=")
                href.Append(Uri.EscapeDataString(m_Folder))
            Else
                href.Append("0")
            End If

            ' The role part does not depend on the style, so with the style flag off and the role
            ' flag on the result is ...&Style=0&Role=<role>, with no Folder.
            If (m_IncludeRoleInEditHref) Then
                href.Append("&Role=")
                href.Append(Uri.EscapeDataString(m_Role))
            End If

            Return href.ToString()

        End Get
    End Property

    Public ReadOnly Property DeleteHref() As String
        Get
            Dim href As New StringBuilder()

            ' confirmDelete receives five quoted strings in this order: folder, role, id, style
            ' ('1' or '0') and role flag ('Y' or 'N'). Example: javascript:confirmDelete('Sales',
            ' 'Admin', '12', '1', 'N'). Folder and role are script-escaped, and % is written as
            ' \u0025 because a javascript: href is percent-decoded before it runs.
            href.Append("javascript:confirmDelete('")
            href.Append(System.Web.HttpUtility.JavaScriptStringEncode(m_Folder).Replace("%", "\u0025"))
            href.Append("', '")
            href.Append(System.Web.HttpUtility.JavaScriptStringEncode(m_Role).Replace("%", "\u0025"))
            href.Append("', '")
            ' The id is an Integer, so it needs no script escaping.
            href.Append(m_RSRowId)
            href.Append("', '")

            If (m_UsePopStyleHref) Then
                href.Append("1")
            Else
                href.Append("0")
            End If

            href.Append("', '")

            If (m_IncludeRoleInEditHref) Then
                href.Append("Y")
            Else
                href.Append("N")
            End If

            href.Append("')")

            Return href.ToString()
        End Get
    End Property

    Public Property UsePopStyleHref() As Boolean
        Get
            Return m_UsePopStyleHref
        End Get
        Set(ByVal Value As Boolean)
            m_UsePopStyleHref = Value
        End Set
    End Property

    Public Property IncludeRoleInEditHref() As Boolean
        Get
            Return m_IncludeRoleInEditHref
        End Get
        Set(ByVal Value As Boolean)
            m_IncludeRoleInEditHref = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Strings stay Nothing and numbers 0 until properties are set, which InsertIntoDB and UpdateDB
    ''' then write as they stand.
    ''' </summary>
    Public Sub New()

    End Sub


    '***********************************************************
    ' New RowSecurity object without taking data from database
    '***********************************************************

    Public Sub New(ByVal RSRowId As Integer, _
                    ByVal RoleID As Integer, _
                    ByVal Role As String, _
                    ByVal FolderID As Integer, _
                    ByVal Folder As String, _
                    ByVal Table As String, _
                    ByVal Column As String, _
                    ByVal RowOperator As String, _
                    ByVal Value As String, _
                    ByVal UsePopStyleHref As Boolean, _
                    ByVal IncludeRoleInEditHref As Boolean)

        ' The flags come from the caller; RowSecurityCollection.Add passes the collection's own
        ' flags here.
        m_RSRowId = RSRowId
        m_RoleID = RoleID
        m_Role = Role
        m_FolderID = FolderID
        m_Folder = Folder
        m_Table = Table
        m_Column = Column
        m_Operator = RowOperator
        m_Value = Value
        m_UsePopStyleHref = UsePopStyleHref
        m_IncludeRoleInEditHref = IncludeRoleInEditHref

    End Sub


    '***********************************************************
    ' New RowSecurity object and fill properties from database
    '***********************************************************

    Public Sub New(ByVal RSRowId As Integer)
        ' The inner joins return no row when the rule's role or folder row is missing, and then
        ' every field keeps its default (RSRowId 0, strings Nothing).
        Dim dr As OleDb.OleDbDataReader
        Dim strSql As New StringBuilder

        strSql.Append("SELECT RowSecurity.*, Roles.Role, Folders.Folder ")
        strSql.Append("FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity ON Roles.RoleID = RowSecurity.RoleID) ")
        strSql.Append("ON Folders.FolderID = RowSecurity.FolderID ")
        strSql.Append("WHERE RSRowID = ")
        strSql.Append(RSRowId)

        dr = SQLHelper.GetDataReader(strSql.ToString)
        LoadFromDataReader(dr)
        dr.Close()
    End Sub


    '**********************************************
    ' Fill object from current row of DataReader
    '**********************************************

    Private Sub LoadFromDataReader(ByVal DataReader As OleDb.OleDbDataReader)
        ' Only the first row is read, which fits a lookup by key.
        If DataReader.Read() Then
            ' GetInt32 needs the column to hold a 32-bit integer; the other numbers convert
            ' implicitly.
            m_RSRowId = DataReader.GetInt32(DataReader.GetOrdinal("RSRowID"))
            m_RoleID = DataReader("RoleID")
            ' Role and Folder are assigned without ToString, so a null there fails the conversion,
            ' while the four condition fields below turn a null into an empty string.
            m_Role = DataReader("Role")
            m_FolderID = DataReader("FolderID")
            m_Folder = DataReader("Folder")
            m_Table = DataReader("Table").ToString
            m_Column = DataReader("Column").ToString
            m_Operator = DataReader("Operator").ToString
            m_Value = DataReader("Value").ToString
        Else
            ' no data - object will be initialised with empty values
        End If
    End Sub


    '********************************************
    ' Update current database entry with data 
    ' from properties in object
    '********************************************

    Public Sub UpdateDB()
        ' Text fields go through DBColumnData.FormatForSQL to become SQL literals, while both IDs
        ' are written as plain numbers.
        Dim strSql As New StringBuilder
        Dim dbCD As New DBColumnData

        strSql.Append("UPDATE RowSecurity SET RoleID = ")
        strSql.Append(m_RoleID)
        strSql.Append(", FolderID = ")
        strSql.Append(m_FolderID)
        ' Table, Column and Value are bracketed so the engine reads them as column names rather
        ' than keywords.
        strSql.Append(", [Table] = ")
        strSql.Append(dbCD.FormatForSQL(m_Table))
        strSql.Append(", [Column] = ")
        strSql.Append(dbCD.FormatForSQL(m_Column))
        strSql.Append(", Operator = ")
        strSql.Append(dbCD.FormatForSQL(m_Operator))
        strSql.Append(", [Value] = ")
        strSql.Append(dbCD.FormatForSQL(m_Value))
        strSql.Append(" WHERE RSRowID = ")
        strSql.Append(m_RSRowId)

        ' The row to change is picked only by RSRowId, so the object must hold the id of an
        ' existing row.
        SQLHelper.ExecuteSQLCommand(strSql.ToString)
    End Sub


    '********************************************
    ' Create a new row in database from object
    '********************************************

    Public Sub InsertIntoDB()
        ' Only the ID columns and the four condition fields are written; Role and Folder names are
        ' not stored here.
        Dim strSql As New StringBuilder
        Dim dbCD As New DBColumnData

        strSql.Append("INSERT INTO RowSecurity(RoleID, FolderID, [Table], ")
        strSql.Append("[Column], Operator, [Value]) VALUES(")
        strSql.Append(m_RoleID)
        strSql.Append(", ")
        strSql.Append(m_FolderID)
        strSql.Append(", ")
        strSql.Append(dbCD.FormatForSQL(m_Table))
        strSql.Append(", ")
        strSql.Append(dbCD.FormatForSQL(m_Column))
        strSql.Append(", ")
        strSql.Append(dbCD.FormatForSQL(m_Operator))
        strSql.Append(", ")
        strSql.Append(dbCD.FormatForSQL(m_Value))
        strSql.Append(")")

        SQLHelper.ExecuteSQLCommand(strSql.ToString)

    End Sub


    '****************************
    ' Delete row from database
    '****************************

    Public Shared Sub DeleteFromDB(ByVal RSRowId As Integer)
        ' Shared, so a rule can be removed by id without loading it first.
        Dim strSql As New StringBuilder

        strSql.Append("DELETE FROM RowSecurity WHERE RSRowID = ")
        strSql.Append(RSRowId)

        SQLHelper.ExecuteSQLCommand(strSql.ToString)
    End Sub

    ''' <summary>
    ''' Removes every rule belonging to the role in one statement.
    ''' </summary>
    Public Shared Sub DeleteFromDBByRole(ByVal RoleID As Integer)
        Dim strSql As New StringBuilder

        strSql.Append("DELETE FROM RowSecurity WHERE RoleID = ")
        strSql.Append(RoleID)

        SQLHelper.ExecuteSQLCommand(strSql.ToString)
    End Sub

End Class
