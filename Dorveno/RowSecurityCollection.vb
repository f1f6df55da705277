' RowSecurityCollection keeps RowSecurity objects in an ArrayList and fills it through loaders
' that each run the same joined SELECT with a different filter. Every loader passes its reader to
' LoadFromDataReader, which calls Add once per row. Add stamps each new item with the collection's
' current two href flags, so the flags must be set before loading; later changes do not reach
' items already added. Loaders only append and nothing clears the list, so calling two loaders in
' a row collects both results.
Imports System.Text

Public Class RowSecurityCollection
    Implements IEnumerable, ICollection

#Region "Properties"
    Private m_RowSecurityList As ArrayList
    Private m_UsePopupStyleHref As Boolean = False
    Private m_IncludeRoleInEditHref As Boolean = False

    ''' <summary>
    ''' Each call returns a new typed array, but its items are the same RowSecurity instances held
    ''' in the list.
    ''' </summary>
    Public ReadOnly Property RowSecurityArray() As RowSecurity()
        Get
            Return m_RowSecurityList.ToArray(GetType(RowSecurity))
        End Get
    End Property

    ''' <summary>
    ''' Passed on by Add as each item's UsePopStyleHref.
    ''' </summary>
    Public Property UsePopupStyleHref() As Boolean
        Get
            Return m_UsePopupStyleHref
        End Get
        Set(ByVal Value As Boolean)
            m_UsePopupStyleHref = Value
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

    ' ICollection interface property
    ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return m_RowSecurityList.Count
        End Get
    End Property

    ' ICollection interface property
    ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return m_RowSecurityList.IsSynchronized
        End Get
    End Property

    ' ICollection interface property
    ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return m_RowSecurityList.SyncRoot
        End Get
    End Property
#End Region

    Sub New()
        m_RowSecurityList = New ArrayList() ' Create the array
    End Sub

    Public Sub Add(ByVal RSRowId As Integer, _
                    ByVal RoleID As Integer, _
                    ByVal Role As String, _
                    ByVal FolderID As Integer, _
                    ByVal Folder As String, _
                    ByVal Table As String, _
                    ByVal Column As String, _
                    ByVal RowOperator As String, _
                    ByVal Value As String)
        ' Both flags are read at this moment and copied into the item.
        Dim p As New RowSecurity(RSRowId, RoleID, Role, FolderID, Folder, Table, Column, RowOperator, Value, m_UsePopupStyleHref, m_IncludeRoleInEditHref)

        m_RowSecurityList.Add(p)
    End Sub

    ''' <summary>
    ''' There is no ORDER BY, so rows arrive in whatever order the database returns.
    ''' </summary>
    Public Sub GetFromDB(ByVal RoleID As Integer)
        Dim dr As OleDb.OleDbDataReader
        Dim strSql As New StringBuilder

        strSql.Append("SELECT RowSecurity.*, Roles.Role, Folders.Folder ")
        strSql.Append("FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity ON Roles.RoleID = RowSecurity.RoleID) ")
        strSql.Append("ON Folders.FolderID = RowSecurity.FolderID ")
        strSql.Append("WHERE RowSecurity.RoleID = ")
        strSql.Append(RoleID)

        dr = SQLHelper.GetDataReader(strSql.ToString)
        ' Finally closes the reader even when loading a row throws.
        Try
            LoadFromDataReader(dr)
        Finally
            dr.Close()
        End Try
    End Sub

    ' This one is for getting the records for multiple roles, it takes in a comma seperated list of role id's
    ' that have been put together when iterating through the REQUEST.form collection.
    Public Sub GetFromDB(ByVal RoleIDArray As String)
        Dim dr As OleDb.OleDbDataReader
        Dim strSql As String

        ' An empty string returns without querying and leaves the list as it was.
        If RoleIDArray.Length > 0 Then

            Dim roleIds As New List(Of String)
            ' Each piece is trimmed and parsed, and pieces that are not integers are dropped, so
            ' "3, 7,x, 12" becomes the list 3,7,12 in the query text.
            For Each part As String In RoleIDArray.Split(","c)
                Dim id As Integer
                If Integer.TryParse(part.Trim(), id) Then roleIds.Add(id.ToString())
            Next
            ' Returns when nothing parsed, because an empty IN () list is not valid SQL.
            If roleIds.Count = 0 Then Return

            strSql = "SELECT RowSecurity.*, Roles.Role, Folders.Folder " & _
                     "FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity ON Roles.RoleID = RowSecurity.RoleID) " & _
                     "ON Folders.FolderID = RowSecurity.FolderID " & _
                     "WHERE Roles.RoleID IN (" & String.Join(",", roleIds) & ")"

            dr = SQLHelper.GetDataReader(strSql)
            Try
                LoadFromDataReader(dr)
            Finally
                dr.Close()
            End Try

        End If

    End Sub

    Public Sub GetAllFromDB()
        Dim dr As OleDb.OleDbDataReader
        Dim strSql As New StringBuilder

        strSql.Append("SELECT RowSecurity.*, Roles.Role, Folders.Folder ")
        strSql.Append("FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity ON Roles.RoleID = RowSecurity.RoleID) ")
        strSql.Append("ON Folders.FolderID = RowSecurity.FolderID ")
        ' The only loader besides the folder ones that sorts its rows, here by folder then role.
        strSql.Append("ORDER BY Folder, Role")

        dr = SQLHelper.GetDataReader(strSql.ToString)
        Try
            LoadFromDataReader(dr)
        Finally
            dr.Close()
        End Try
    End Sub

    Public Sub GetByFolder(ByVal Folder As String)
        Dim dr As OleDb.OleDbDataReader
        Dim strSql As New StringBuilder

        strSql.Append("SELECT RowSecurity.*, Roles.Role, Folders.Folder ")
        strSql.Append("FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity ON Roles.RoleID = RowSecurity.RoleID) ")
        strSql.Append("ON Folders.FolderID = RowSecurity.FolderID ")
        strSql.Append("WHERE Folder = '")
        ' Single quotes are doubled, so Sales' Team becomes 'Sales'' Team' inside the literal.
        strSql.Append(Replace(Folder, "'", "''"))
        strSql.Append("' ORDER BY Folder, Role")

        dr = SQLHelper.GetDataReader(strSql.ToString)
        Try
            LoadFromDataReader(dr)
        Finally
            dr.Close()
        End Try
    End Sub

    Public Sub GetByFolderAndRole(ByVal Folder As String, ByVal Role As String)
        Dim dr As OleDb.OleDbDataReader
        Dim strSql As New StringBuilder

        strSql.Append("SELECT RowSecurity.*, Roles.Role, Folders.Folder ")
        strSql.Append("FROM Folders INNER JOIN (Roles INNER JOIN RowSecurity ON Roles.RoleID = RowSecurity.RoleID) ")
        strSql.Append("ON Folders.FolderID = RowSecurity.FolderID ")
        strSql.Append("WHERE Folder = '")
        strSql.Append(Replace(Folder, "'", "''"))
        ' Both the folder and the role name must match for a row to load.
        strSql.Append("' AND Role = '")
        strSql.Append(Replace(Role, "'", "''"))

        strSql.Append("' ORDER BY Folder, Role")

        dr = SQLHelper.GetDataReader(strSql.ToString)
        Try
            LoadFromDataReader(dr)
        Finally
            dr.Close()
        End Try
    End Sub

    ' ICollection interface method
    Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
        ' Anything that relies on ICollection.CopyTo will get this exception; RowSecurityArray
        ' gives an array instead.
        Throw New NotImplementedException("This method is not supported in this implementation")
    End Sub

    ' IEnumerable interface method
    Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Adding items while this enumerator is in use makes the ArrayList enumerator throw
        ' InvalidOperationException.
        Return m_RowSecurityList.GetEnumerator()
    End Function

    ''' <summary>
    ''' Column values are passed as Object and converted to Add's parameter types, so a null in any
    ''' column fails here rather than becoming an empty string.
    ''' </summary>
    Private Sub LoadFromDataReader(ByVal DataReader As OleDb.OleDbDataReader)
        ' Executed while there are still records to read.
        Do While DataReader.Read()
            Add(DataReader("RSRowID"), _
                DataReader("RoleID"), _
                DataReader("Role"), _
                DataReader("FolderID"), _
                DataReader("Folder"), _
                DataReader("Table"), _
                DataReader("Column"), _
                DataReader("Operator"), _
                DataReader("Value"))
        Loop
    End Sub

End Class
