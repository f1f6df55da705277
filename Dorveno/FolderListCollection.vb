Option Explicit On 

''' <summary>
''' One folder entry. In hierarchy mode FolderName carries one "..." per level below the top.
''' </summary>
Public Class FolderList
    Private _FolderID As Int32 = 0
    Public Property FolderID() As Int32
        Get
            Return _FolderID
        End Get
        Set(ByVal Value As Int32)
            _FolderID = Value
        End Set
    End Property

    Private _FolderName As String = ""

    Public Property FolderName() As String
        Get
            Return _FolderName
        End Get
        Set(ByVal Value As String)
            _FolderName = Value
        End Set
    End Property

    Private _FolderDescription As String = ""
    Public Property FolderDescription() As String
        Get
            Return _FolderDescription
        End Get
        Set(ByVal Value As String)
            _FolderDescription = Value
        End Set
    End Property

    Private _FullPathFolderName As String = ""
    Public Property FullPathFolderName() As String
        Get
            Return _FullPathFolderName
        End Get
        Set(ByVal Value As String)
            _FullPathFolderName = Value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal FolderID As Int32, ByVal FolderName As String, ByVal FolderDescription As String, ByVal FullPathFolderName As String)

        _FolderID = FolderID
        _FolderName = FolderName
        _FolderDescription = FolderDescription
        _FullPathFolderName = FullPathFolderName
    End Sub
End Class

''' <summary>
''' Folders loaded once by the chosen constructor's query. Entries are kept in load order.
''' </summary>
Public Class FolderListCollection
    Implements ICollection

    Private m_FolderList As ArrayList

    ' This region contains required NEW Interface code
#Region "#Interface"
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return m_FolderList.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return m_FolderList.Count
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return m_FolderList.SyncRoot
        End Get
    End Property

#End Region

    '------------------------------------------------------
    '  BuildFolderHierarchy
    '  This is a public property that sets a flag to  build the folder list
    '  with hierarchy sorted in folders/subfolders or simply just a listing of 
    ' all folders.
    '------------------------------------------------------
    Private _BuildFolderHierarchy As Boolean = True
    Public Property BuildFolderHierarchy() As Boolean
        Get
            Return _BuildFolderHierarchy
        End Get
        Set(ByVal Value As Boolean)
            _BuildFolderHierarchy = Value
        End Set
    End Property

#Region "New Constructors"
    Public Sub New()
        m_FolderList = New ArrayList()
        Dim SQL As String = "SELECT * FROM Folders ORDER BY ParentID, Folder"
        BuildFolderList(SQL)
    End Sub

    ' Base list including all folders but those in folder security.
    Public Sub New(ByVal GetUnauthorizedFolders As Boolean, ByVal RoleID As Integer)
        m_FolderList = New ArrayList()
        Dim SQL As String = "SELECT * FROM Folders " & _
                            "WHERE NOT EXISTS(SELECT FolderSecurityID " & _
                                                "FROM FolderSecurity " & _
                                                "WHERE FolderSecurity.FolderID = Folders.FolderID AND RoleID = " & RoleID & ") " & _
                            "ORDER BY Folders.ParentID, Folders.Folder"

        BuildFolderList(SQL)
    End Sub

    ' Create a list of folders and subfolders based on a RoleID.
    Public Sub New(ByVal RoleID As Integer, ByVal GetByRoleID As Boolean, ByVal UseFolderHierarchy As Boolean)
        m_FolderList = New ArrayList()
        Dim SQL As String = "SELECT DISTINCT Folders.* " & _
                            "FROM Folders INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID " & _
                            "WHERE FolderSecurity.RoleID = " & RoleID & " " & _
                            "ORDER BY Folders.ParentID, Folders.Folder"
        ' Must be set before BuildFolderList, which reads it. The other constructors build with
        ' the default of True.
        BuildFolderHierarchy = UseFolderHierarchy
        BuildFolderList(SQL)
    End Sub

    ' Create a list of folders and subfolders based on a UserID.
    Public Sub New(ByVal UserID As Integer)
        m_FolderList = New ArrayList()
        ' DISTINCT, because several of the user's roles can grant the same folder.
        Dim SQL As String = "SELECT DISTINCT Folders.* " & _
                            "FROM (Folders INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID) INNER JOIN UserRoles ON FolderSecurity.RoleID = UserRoles.RoleID " & _
                            "WHERE UserRoles.UserID = " & UserID & " " & _
                            "ORDER BY Folders.ParentID, Folders.Folder"
        BuildFolderList(SQL)
    End Sub


#End Region


    Public Sub Add(ByVal FolderId As Integer, ByVal FolderName As String, ByVal FolderDescription As String, ByVal FullPathFolderName As String)
        Dim f As New FolderList(FolderId, FolderName, FolderDescription, FullPathFolderName)
        m_FolderList.Add(f)
    End Sub
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        ' Always throws. Callers must enumerate the collection instead.
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_FolderList.GetEnumerator
    End Function

    Private Sub BuildFolderList(ByVal SQL As String)
        Dim ds As DataSet = SQLHelper.GetDataset(SQL)
        ' Tables(0) throws when the query failed, since GetDataset then returns a DataSet with no
        ' tables.
        Dim dt As DataTable = ds.Tables(0)

        Dim fullPath As String = ""
        Dim RootFolderID As Integer


        'If the property BuilFolderHierarchy is set to TRUE then load the root folders first and recursively call LoadChildFolders
        If (Me.BuildFolderHierarchy) Then
            ' The root folder itself is not added, only the folders under it.
            RootFolderID = FenreNix.DocumentFolder.GetRootFolderID

            For Each oRow As DataRow In dt.Select("ParentID = " & RootFolderID, "Folder")
                ' Get the full path name
                fullPath = FenreNix.DocumentFolder.GetFullFolderPath(oRow("FolderID"), True, "/")

                ' Add the root folder with it's full path name
                Me.Add(oRow("FolderID"), oRow("Folder").ToString, oRow("FolderDescription").ToString, fullPath)

                ' Load any child folders
                LoadChildFolders(dt, oRow("FolderID"), "...")
            Next
        Else
            ' otherwise just load every row of the datatable
            For Each row As DataRow In dt.Rows
                ' Get the full path name
                fullPath = FenreNix.DocumentFolder.GetFullFolderPath(row("FolderID"), True, "/")

                ' Add the folder with it's full path name
                Me.Add(row("FolderID"), row("Folder").ToString, row("FolderDescription").ToString, fullPath)
            Next
        End If


    End Sub

    ''' <summary>
    ''' Assumes ParentID links form a tree. A cycle would recurse without end. Recursion depth
    ''' equals folder depth.
    ''' </summary>
    Private Sub LoadChildFolders(ByRef dt As DataTable, ByVal FolderID As Integer, ByVal prefix As String)
        Dim fullPath As String = ""

        ' The child records are selected sorted by Folder
        For Each childRow As DataRow In dt.Select("ParentID = " & FolderID, "Folder")
            ' Get the full path name
            fullPath = FenreNix.DocumentFolder.GetFullFolderPath(childRow("FolderID"), True, "/")
            Add(childRow("FolderID"), prefix & childRow("Folder").ToString, childRow("FolderDescription").ToString, fullPath)
            ' preform the recursive call
            LoadChildFolders(dt, childRow("FolderID"), prefix & "...")
        Next
    End Sub

End Class
