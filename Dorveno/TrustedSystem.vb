Imports RSCommon

''' <summary>
''' One row of the TrustedSystems table: an outside system's name and the address users are sent
''' back to. The shared methods work on the table by name and never read or change an instance.
''' </summary>
Public Class TrustedSystem
    Private m_SystemName As String
    Private m_ReturnURL As String
    ''' <summary>
    ''' Gets/sets the system name
    ''' </summary>
    ''' <value>system name</value>
    ''' <returns>system name</returns>
    Public Property SystemName() As String
        Get
            Return m_SystemName
        End Get
        Set(ByVal Value As String)
            m_SystemName = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets/sets the Return URL
    ''' </summary>
    ''' <value>Return URL</value>
    ''' <returns>Return URL</returns>
    Public Property ReturnURL() As String
        Get
            Return m_ReturnURL
        End Get
        Set(ByVal Value As String)
            m_ReturnURL = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets the href to the TrustedUsers page for this system
    ''' </summary>
    ''' <value>TrustedUsersHref</value>
    Public ReadOnly Property TrustedUsersHref() As String
        Get
            Dim sb As New System.Text.StringBuilder
            sb.Append("TrustedUsers.aspx?SystemName=")
            ' The name is appended with URL encoding. For example, "HR" gives
            ' TrustedUsers.aspx?SystemName=HR.
            sb.Append(System.Uri.EscapeDataString(If(m_SystemName, "")))
            Return sb.ToString
        End Get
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
    ''' <param name="ReturnURL">return url</param>
    Public Sub New(ByVal SystemName As String, ByVal ReturnURL As String)
        m_SystemName = SystemName
        m_ReturnURL = ReturnURL
    End Sub
    ''' <summary>
    ''' Updates the database with the supplied values
    ''' </summary>
    ''' <param name="SystemName">system name</param>
    ''' <param name="ReturnURL">return url</param>
    Public Shared Sub UpdateDB(ByVal SystemName As String, ByVal ReturnURL As String)
        Dim objSB As New System.Text.StringBuilder
        'Form the sql
        objSB.Append("UPDATE TrustedSystems SET ReturnURL = ")
        objSB.Append(DBColumnData.FormatStringForSQL(ReturnURL))
        objSB.Append(" WHERE SystemName = ")
        objSB.Append(DBColumnData.FormatStringForSQL(SystemName))
        ' Rows are matched only by SystemName, so a name not in the table updates nothing. The
        ' name itself cannot be changed here.
        SQLHelper.ExecuteSQLCommand(objSB.ToString)
    End Sub
    ''' <summary>
    ''' Deletes the supplied system name from the db
    ''' </summary>
    ''' <param name="SystemName">system name</param>
    Public Shared Sub DeleteFromDB(ByVal SystemName As String)
        Dim objSB As New System.Text.StringBuilder
        'Form the sql
        objSB.Append("DELETE FROM TrustedSystems WHERE SystemName = ")
        objSB.Append(DBColumnData.FormatStringForSQL(SystemName))
        ' This removes only the TrustedSystems row. The statement leaves this system's
        ' TrustedUsers rows in place.
        SQLHelper.ExecuteSQLCommand(objSB.ToString)
    End Sub
    ''' <summary>
    ''' Inserts a new record into the database
    ''' </summary>
    ''' <param name="SystemName">system name</param>
    ''' <param name="ReturnURL">return url</param>
    Public Shared Sub InsertIntoDB(ByVal SystemName As String, ByVal ReturnURL As String)
        Dim objSB As New System.Text.StringBuilder
        'Form the sql
        objSB.Append("INSERT INTO TrustedSystems(SystemName, ReturnURL) ")
        objSB.Append("VALUES(")
        objSB.Append(DBColumnData.FormatStringForSQL(SystemName))
        objSB.Append(", ")
        objSB.Append(DBColumnData.FormatStringForSQL(ReturnURL))
        objSB.Append(")")
        ' There is no check for an existing name here; ExistsInDB answers that separately.
        SQLHelper.ExecuteSQLCommand(objSB.ToString)
    End Sub
    ''' <summary>
    ''' Checks to see if a record exists in the database
    ''' </summary>
    ''' <param name="SystemName">system name</param>
    ''' <returns>true if the record exists; false otherwise</returns>
    Public Shared Function ExistsInDB(ByVal SystemName As String) As Boolean
        Dim objSB As New System.Text.StringBuilder
        'Form the sql
        objSB.Append("SELECT SystemName FROM TrustedSystems WHERE SystemName = ")
        objSB.Append(DBColumnData.FormatStringForSQL(SystemName))
        Dim drReader As OleDb.OleDbDataReader
        drReader = SQLHelper.GetDataReader(objSB.ToString)
        ExistsInDB = False
        ' Only the first row is tested, so one or several matching rows both give True.
        If drReader.Read Then
            ExistsInDB = True
        End If
        drReader.Close()
    End Function
End Class
