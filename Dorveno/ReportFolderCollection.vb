' Builds an in-memory list of ReportFolder objects from the Folders table for the current web
' request. Rows are chosen as root-only, by user, by role or by parent folder, and are filtered
' through role-based folder security when the session's ReportConstant enables it. Each
' constructor or loader runs SQL through SQLHelper.GetDataReader, turns a NULL ParentID into 0 and
' a NULL description into an empty string, and passes each row to an Add overload. Where a loader
' takes its first row, that row becomes the open folder reported by OpenFolder and OpenFolderID.
' For non-administrators, later passes merge in folders granted directly to the user, mapping
' nested folders to their top-level ancestor and skipping names already present.
Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Web.UI
Imports System.Data.OleDb

''' <summary>
''' Wraps one ArrayList of ReportFolder objects; the ICollection members read that list, and only
''' the loaders and the public Add write to it.
''' </summary>
Public Class ReportFolderCollection
    Implements System.Collections.ICollection

    ''' <summary>
    ''' Holds only ReportFolder instances, because FolderExists casts every item to ReportFolder;
    ''' GetChildFolders swaps in a new list, so a SyncRoot or enumerator taken earlier still refers
    ''' to the old one.
    ''' </summary>
    Dim m_FolderList As ArrayList
    ''' <summary>
    ''' Stays Nothing when no loader has read a row, except that the SelectedFolder constructor sets
    ''' it to the caller's value even when no row matches.
    ''' </summary>
    Dim m_OpenFolder As String
    ''' <summary>
    ''' Remains 0 when no row was read or, in the SelectedFolder constructor, when no folder name
    ''' matched.
    ''' </summary>
    Dim m_OpenFolderID As Integer

    ''' <summary>
    ''' Captured once at construction so later calls such as GetChildFolders can reach the session;
    ''' a collection built outside a request gets Nothing here, and those calls then fail.
    ''' </summary>
    Dim m_HttpContext As HttpContext

    Public Overloads ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            ' Counts every stored ReportFolder; the public Add does not check names, so duplicates
            ' added through it are counted too.
            Count = m_FolderList.Count
        End Get
    End Property

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            ' A plain ArrayList reports False, so callers that share this collection across
            ' threads must lock SyncRoot themselves.
            IsSynchronized = m_FolderList.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            SyncRoot = m_FolderList.SyncRoot
        End Get
    End Property

    ''' <summary>
    ''' Set by the loaders that take their first row and by the SelectedFolder constructor; the role
    ''' loaders append without touching it, so it keeps its earlier value.
    ''' </summary>
    ReadOnly Property OpenFolder() As String
        Get
            Return m_OpenFolder
        End Get
    End Property

    ReadOnly Property OpenFolderID() As Integer
        Get
            Return m_OpenFolderID
        End Get
    End Property

    ''' <summary>
    ''' Loads either all folders or only those with a NULL ParentID, with no security filtering;
    ''' rows arrive sorted by name.
    ''' </summary>
    Public Sub New(ByVal OnlyGetRootFolders As Boolean)
        MyBase.New()

        m_HttpContext = HttpContext.Current

        m_FolderList = New ArrayList
        Dim Reader As OleDbDataReader
        Dim Description As String
        Dim FirstRecord As Boolean
        Dim ParentID As Integer
        Dim sSQL As String = ""

        If OnlyGetRootFolders Then
            sSQL = "SELECT * FROM Folders WHERE ParentID IS NULL ORDER BY Folder"
        Else
            sSQL = "SELECT * FROM Folders ORDER BY Folder"
        End If

        ' The data reader is forward-only, so each row's fields are converted before the next Read
        ' call moves past them.
        Reader = SQLHelper.GetDataReader(sSQL)

        FirstRecord = True
        ParentID = 0
        Description = ""

        Do While Reader.Read
            ' A NULL ParentID marks a top-level folder and is stored as 0, which is also the value
            ' that ends GetRootParentFolder's upward walk.
            If IsDBNull(Reader("ParentID")) Then
                ParentID = 0
            Else
                ParentID = CInt(Reader("ParentID"))
            End If

            If IsDBNull(Reader("FolderDescription")) Then
                Description = ""
            Else
                Description = Reader("FolderDescription").ToString
            End If

            ' Only the first row, the alphabetically first folder because of ORDER BY Folder, is
            ' passed True and recorded as the open folder; with no rows OpenFolder stays Nothing
            ' and OpenFolderID stays 0.
            If FirstRecord Then
                ' Five arguments resolve to the public Add overload, which appends without a
                ' duplicate-name check or re-sorting, so the list keeps the query's order.
                Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, True)
                m_OpenFolder = Reader("Folder").ToString
                m_OpenFolderID = CInt(Reader("FolderID"))
                FirstRecord = False
            Else
                Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, False)
            End If
        Loop

        ' Closing releases the reader before the constructor returns; every needed value has
        ' already been converted into ReportFolder objects.
        Reader.Close()
    End Sub

    ''' <summary>
    ''' Builds the folders a user may see: a role-based pass and then, for non-administrators, two
    ''' more passes for report-level and folder-level grants to that user. The session must hold a
    ''' ReportConstant and an EVSATOUser, or the property reads below throw.
    ''' </summary>
    Public Sub New(ByVal UserID As Integer, ByVal GetRootFolders As Boolean)
        MyBase.New()

        m_HttpContext = HttpContext.Current

        m_FolderList = New ArrayList
        Dim Reader As OleDbDataReader
        Dim Description As String
        Dim FirstRecord As Boolean
        Dim rptConst As ReportConstant
        Dim User As EVSATOUser
        Dim ParentID As Integer

        Dim sSQL As String = ""

        ' CType on a missing session item yields Nothing, which makes the
        ' rptConst.UseFolderSecurity read raise a NullReferenceException.
        rptConst = CType(m_HttpContext.Session.Item("ReportConstant"), ReportConstant)
        User = CType(m_HttpContext.Session.Item("User"), EVSATOUser)
        If GetRootFolders Then
            ' With folder security on, a folder is returned when any role of the user has a
            ' FolderSecurity row for it; DISTINCT collapses a folder reached through several roles
            ' into one row.
            If rptConst.UseFolderSecurity Then
                sSQL = "SELECT DISTINCT Folders.* FROM (Folders INNER JOIN FolderSecurity ON " & _
                        "Folders.FolderID = FolderSecurity.FolderID) INNER JOIN UserRoles ON " & _
                        "FolderSecurity.RoleID = UserRoles.RoleID WHERE ParentID IS NULL AND " & _
                        "UserRoles.UserID = " & UserID & " ORDER BY Folders.Folder"
            Else
                sSQL = "SELECT * FROM Folders WHERE ParentID IS NULL ORDER BY Folder"
            End If
        Else
            If rptConst.UseFolderSecurity Then
                ' Without the root restriction, the same role join returns visible folders at
                ' every depth, and each enters the list with its real ParentID.
                sSQL = "SELECT DISTINCT Folders.* FROM (Folders INNER JOIN FolderSecurity ON " & _
                        "Folders.FolderID = FolderSecurity.FolderID) INNER JOIN UserRoles ON " & _
                        "FolderSecurity.RoleID = UserRoles.RoleID WHERE UserRoles.UserID = " & _
                        UserID & " ORDER BY Folders.Folder"
            Else
                sSQL = "SELECT * FROM Folders ORDER BY Folder"
            End If
        End If

        Reader = SQLHelper.GetDataReader(sSQL)

        FirstRecord = True
        ParentID = 0
        Description = ""

        Do While Reader.Read
            If IsDBNull(Reader("ParentID")) Then
                ParentID = 0
            Else
                ParentID = CInt(Reader("ParentID"))
            End If

            If IsDBNull(Reader("FolderDescription")) Then
                Description = ""
            Else
                Description = Reader("FolderDescription").ToString
            End If

            If FirstRecord Then
                Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, True)
                m_OpenFolder = Reader("Folder").ToString
                m_OpenFolderID = CInt(Reader("FolderID"))
                FirstRecord = False
            Else
                Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, False)
            End If
        Loop

        Reader.Close()

        'now look for reports that have specific security
        If Not User.IsAdministrator Then
            ' Administrators skip both extra passes. With root folders requested and security on,
            ' this query lists the folders holding reports granted to this user through
            ' UserDocumentSecurity, at any depth.
            If GetRootFolders Then
                If rptConst.UseFolderSecurity Then
                    sSQL = "SELECT DISTINCT Folders.* FROM (UserDocumentSecurity INNER JOIN Reports ON " & _
                        "UserDocumentSecurity.ReportID = Reports.ReportID) INNER JOIN Folders ON " & _
                        "Reports.FolderID = Folders.FolderID WHERE UserDocumentSecurity.UserID = " & _
                        UserID & " ORDER BY Folders.Folder"
                Else
                    ' With security off, this pass re-reads all top-level folders, and
                    ' FolderExists drops those the role pass already added.
                    sSQL = "SELECT * FROM Folders WHERE ParentID IS NULL ORDER BY Folder"
                End If
            End If

            Reader = SQLHelper.GetDataReader(sSQL)

            'Don't set the ParentID = 0.  The ParentID isn't passed to the top level folder by the
            'datareader.  It is keeping the parentID of the top level folder which is 0 before this
            'loop.
            While Reader.Read
                If IsDBNull(Reader("ParentID")) Then
                    ParentID = 0
                Else
                    ParentID = CInt(Reader("ParentID"))
                End If

                If IsDBNull(Reader("FolderDescription")) Then
                    Description = ""
                Else
                    Description = Reader("FolderDescription").ToString
                End If

                ' A granted folder below the top level is replaced by its topmost ancestor, so a
                ' nested grant still shows a root folder. For example, a row with ParentID 12,
                ' where folder 12 has ParentID 0, adds folder 12 if its name is not yet present.
                If ParentID > 0 Then
                    GetRootParentFolder(ParentID)
                ElseIf Not FolderExists(Reader("Folder").ToString) Then
                    Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, False)
                End If
            End While

            Reader.Close()

            'now look for folders that have specific security
            If GetRootFolders Then
                ' Same shape as the previous pass, but driven by UserFolderSecurity, which grants
                ' folders to the user directly rather than through a report.
                If rptConst.UseFolderSecurity Then
                    sSQL = "SELECT DISTINCT Folders.* FROM UserFolderSecurity INNER JOIN Folders ON " & _
                    "UserFolderSecurity.FolderID = Folders.FolderID WHERE UserFolderSecurity.UserID = " & _
                    UserID & " ORDER BY Folders.Folder"
                Else
                    sSQL = "SELECT * FROM Folders WHERE ParentID IS NULL ORDER BY Folder"
                End If
            End If

            Reader = SQLHelper.GetDataReader(sSQL)

            'Don't set the ParentID = 0.  The ParentID isn't passed to the top level folder by the
            'datareader.  It is keeping the parentID of the top level folder which is 0 before this
            'loop.
            While Reader.Read
                If IsDBNull(Reader("ParentID")) Then
                    ParentID = 0
                Else
                    ParentID = CInt(Reader("ParentID"))
                End If

                If IsDBNull(Reader("FolderDescription")) Then
                    Description = ""
                Else
                    Description = Reader("FolderDescription").ToString
                End If

                If ParentID > 0 Then
                    GetRootParentFolder(ParentID)
                ElseIf Not FolderExists(Reader("Folder").ToString) Then
                    ' OleDbDataReader looks a column up case-sensitively first and then
                    ' case-insensitively, so "FolderId" still finds the FolderID column.
                    Add(CInt(Reader("FolderId")), ParentID, Reader("Folder").ToString, Description, False)
                End If
            End While

            Reader.Close()
        End If

    End Sub

    ''' <summary>
    ''' Loads every folder the user reaches through a role when folder security is on, or all
    ''' folders otherwise, at any depth and without the administrator check or direct-grant passes
    ''' of the two-argument constructor.
    ''' </summary>
    Public Sub New(ByVal UserId As Integer)
        MyBase.New()

        m_HttpContext = HttpContext.Current

        m_FolderList = New ArrayList
        Dim Reader As OleDbDataReader
        Dim Description As String
        Dim FirstRecord As Boolean
        Dim rptConst As ReportConstant = CType(m_HttpContext.Session.Item("ReportConstant"), ReportConstant)
        Dim ParentID As Integer
        Dim sSQL As String
        If rptConst.UseFolderSecurity Then
            sSQL = "SELECT DISTINCT Folders.* FROM (Folders INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID) INNER JOIN UserRoles ON FolderSecurity.RoleID = UserRoles.RoleID WHERE UserRoles.UserID = " & UserId & " ORDER BY Folders.Folder"
        Else
            sSQL = "SELECT * FROM Folders ORDER BY Folder"
        End If

        Reader = SQLHelper.GetDataReader(sSQL)

        FirstRecord = True
        ParentID = 0
        Description = ""

        Do While Reader.Read
            If IsDBNull(Reader("ParentID")) Then
                ParentID = 0
            Else
                ParentID = CInt(Reader("ParentID"))
            End If

            If IsDBNull(Reader("FolderDescription")) Then
                Description = ""
            Else
                Description = Reader("FolderDescription").ToString
            End If

            If FirstRecord Then
                Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, True)
                m_OpenFolder = Reader("Folder").ToString
                m_OpenFolderID = CInt(Reader("FolderID"))
                FirstRecord = False
            Else
                Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, False)
            End If
        Loop

        Reader.Close()
    End Sub

    ''' <summary>
    ''' Loads the same folders as the UserId constructor, but chooses the open folder by name
    ''' instead of taking the first row.
    ''' </summary>
    Public Sub New(ByVal UserId As Integer, ByVal SelectedFolder As String)
        MyBase.New()

        m_HttpContext = HttpContext.Current

        m_FolderList = New ArrayList
        Dim Reader As OleDbDataReader
        Dim Description As String
        Dim rptConst As ReportConstant = CType(m_HttpContext.Session.Item("ReportConstant"), ReportConstant)

        ' Set before any row is read, so OpenFolder echoes the argument even if no folder has that
        ' name.
        m_OpenFolder = SelectedFolder
        Dim ParentID As Integer
        Dim sSQL As String
        If rptConst.UseFolderSecurity Then
            sSQL = "SELECT DISTINCT Folders.* FROM (Folders INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID) INNER JOIN UserRoles ON FolderSecurity.RoleID = UserRoles.RoleID WHERE UserRoles.UserID = " & UserId & " ORDER BY Folders.Folder"
        Else
            sSQL = "SELECT * FROM Folders ORDER BY Folder"
        End If

        Reader = SQLHelper.GetDataReader(sSQL)

        ParentID = 0
        Description = ""

        Do While Reader.Read
            ' Reset for each row, so only rows whose Folder text equals SelectedFolder are passed
            ' True; if several rows share that name, each is flagged and OpenFolderID ends on the
            ' last one read.
            Dim bSelected As Boolean = False
            If Reader("Folder").ToString = SelectedFolder Then
                m_OpenFolderID = CInt(Reader("FolderID"))
                bSelected = True
            End If
            If IsDBNull(Reader("ParentID")) Then
                ParentID = 0
            Else
                ParentID = CInt(Reader("ParentID"))
            End If

            If IsDBNull(Reader("FolderDescription")) Then
                Description = ""
            Else
                Description = Reader("FolderDescription").ToString
            End If

            Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, bSelected)

        Loop

        Reader.Close()
    End Sub

    ''' <summary>
    ''' Creates an empty collection for callers that fill it through GetAllFolders,
    ''' GetRootFoldersByRole, GetByRole, GetUnauthorizedFolders or the public Add.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_HttpContext = HttpContext.Current
        m_FolderList = New ArrayList
    End Sub

    ''' <summary>
    ''' Every call raises an exception, so code that needs a copy must enumerate through
    ''' GetEnumerator instead.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.ICollection.GetEnumerator
        ' Returns the ArrayList's own enumerator, which throws on its next move if the list
        ' changes during enumeration; an enumerator taken before GetChildFolders keeps walking the
        ' replaced list.
        GetEnumerator = m_FolderList.GetEnumerator
    End Function

    ''' <summary>
    ''' Appends every folder, unfiltered, to whatever the list already holds, and overwrites the
    ''' open folder with the first new row even when the list was not empty.
    ''' </summary>
    Public Sub GetAllFolders()
        Dim Reader As OleDbDataReader
        Dim Description As String
        Dim FirstRecord As Boolean
        Dim ParentID As Integer

        Dim sSQL As String
        sSQL = "SELECT * FROM Folders ORDER BY Folder"

        Reader = SQLHelper.GetDataReader(sSQL)

        FirstRecord = True
        Description = ""

        Do While Reader.Read
            If IsDBNull(Reader("FolderDescription")) Then
                Description = ""
            Else
                Description = Reader("FolderDescription").ToString
            End If

            If IsDBNull(Reader("ParentID")) Then
                ParentID = 0
            Else
                ParentID = CInt(Reader("ParentID"))
            End If

            If FirstRecord Then
                Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, True)
                m_OpenFolder = Reader("Folder").ToString
                m_OpenFolderID = CInt(Reader("FolderID"))
                FirstRecord = False
            Else
                Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, False)
            End If
        Loop

        Reader.Close()
    End Sub

    ''' <summary>
    ''' Replaces the list with the direct children of FolderID that the user sees through roles,
    ''' then for non-administrators adds children granted in UserFolderSecurity. ParentID is read
    ''' without a NULL check because the WHERE clause returns only rows whose ParentID equals
    ''' FolderID.
    ''' </summary>
    Public Sub GetChildFolders(ByVal UserID As Integer, ByVal FolderID As Integer)
        ' A new list discards anything loaded earlier, so this call alone defines the collection's
        ' contents.
        m_FolderList = New ArrayList
        Dim Reader As OleDbDataReader
        Dim Description As String
        Dim FirstRecord As Boolean
        Dim rptConst As ReportConstant
        Dim User As EVSATOUser

        Dim sSQL As String = ""

        rptConst = CType(m_HttpContext.Session.Item("ReportConstant"), ReportConstant)
        User = CType(m_HttpContext.Session.Item("User"), EVSATOUser)
        If rptConst.UseFolderSecurity Then
            sSQL = "SELECT DISTINCT Folders.* FROM (Folders INNER JOIN FolderSecurity ON " & _
                "Folders.FolderID = FolderSecurity.FolderID) INNER JOIN UserRoles ON " & _
                "FolderSecurity.RoleID = UserRoles.RoleID WHERE UserRoles.UserID = " & UserID & _
                " AND Folders.ParentID = " & FolderID & " ORDER BY Folders.Folder"
        Else
            sSQL = "SELECT * FROM Folders WHERE Folders.ParentID = " & FolderID & " ORDER BY Folder"
        End If

        Reader = SQLHelper.GetDataReader(sSQL)

        FirstRecord = True
        Description = ""

        Do While Reader.Read
            If IsDBNull(Reader("FolderDescription")) Then
                Description = ""
            Else
                Description = Reader("FolderDescription").ToString
            End If

            If FirstRecord Then
                Add(CInt(Reader("FolderID")), CInt(Reader("ParentID")), Reader("Folder").ToString, Description, True)
                m_OpenFolder = Reader("Folder").ToString
                m_OpenFolderID = CInt(Reader("FolderID"))
                FirstRecord = False
            Else
                Add(CInt(Reader("FolderID")), CInt(Reader("ParentID")), Reader("Folder").ToString, Description, False)
            End If
        Loop

        Reader.Close()

        ' Direct grants are merged by name: a child already returned by the role query is skipped,
        ' and none of these rows becomes the open folder.
        If Not User.IsAdministrator Then
            sSQL = "SELECT DISTINCT Folders.* FROM Folders INNER JOIN UserFolderSecurity " & _
                "ON Folders.FolderID = UserFolderSecurity.FolderID WHERE UserFolderSecurity.UserID = " & UserID & _
                " AND Folders.ParentID = " & FolderID & " ORDER BY Folders.Folder"

            Reader = SQLHelper.GetDataReader(sSQL)

            While Reader.Read
                If IsDBNull(Reader("FolderDescription")) Then
                    Description = ""
                Else
                    Description = Reader("FolderDescription").ToString
                End If

                If Not FolderExists(Reader("Folder").ToString) Then
                    Add(CInt(Reader("FolderID")), CInt(Reader("ParentID")), Reader("Folder").ToString, Description, False)
                End If
            End While

            Reader.Close()
        End If
    End Sub

    ''' <summary>
    ''' Replaces the list with the direct children of FolderID; with folder security on, the joins
    ''' keep only children that have a FolderSecurity row for some role, with no user restriction.
    ''' </summary>
    Public Sub GetChildFolders(ByVal FolderID As Integer)
        m_FolderList = New ArrayList
        Dim Reader As OleDbDataReader
        Dim Description As String
        Dim FirstRecord As Boolean
        Dim rptConst As ReportConstant
        Dim sSQL As String = ""

        rptConst = CType(m_HttpContext.Session.Item("ReportConstant"), ReportConstant)

        If rptConst.UseFolderSecurity Then
            sSQL = "SELECT DISTINCT Folders.* FROM (Folders INNER JOIN FolderSecurity ON " & _
                    "Folders.FolderID = FolderSecurity.FolderID) INNER JOIN UserRoles ON " & _
                    "FolderSecurity.RoleID = UserRoles.RoleID WHERE Folders.ParentID = " & _
                    FolderID & " ORDER BY Folders.Folder"
        Else
            sSQL = "SELECT * FROM Folders WHERE Folders.ParentID = " & FolderID & " ORDER BY Folder"
        End If

        Reader = SQLHelper.GetDataReader(sSQL)

        FirstRecord = True
        Description = ""

        Do While Reader.Read
            If IsDBNull(Reader("FolderDescription")) Then
                Description = ""
            Else
                Description = Reader("FolderDescription").ToString
            End If

            If FirstRecord Then
                Add(CInt(Reader("FolderID")), CInt(Reader("ParentID")), Reader("Folder").ToString, Description, True)
                m_OpenFolder = Reader("Folder").ToString
                m_OpenFolderID = CInt(Reader("FolderID"))
                FirstRecord = False
            Else
                Add(CInt(Reader("FolderID")), CInt(Reader("ParentID")), Reader("Folder").ToString, Description, False)
            End If
        Loop

        Reader.Close()
    End Sub

    ''' <summary>
    ''' Appends the top-level folders assigned to RoleID through FolderSecurity, or all top-level
    ''' folders when security is off, and leaves the open folder unchanged; RoleID is stored on each
    ''' ReportFolder in both cases.
    ''' </summary>
    Public Sub GetRootFoldersByRole(ByVal RoleID As Integer)
        Dim Reader As OleDbDataReader
        Dim Description As String
        Dim FolderID As Integer
        Dim rptConst As ReportConstant
        Dim SharedFolder As Boolean
        Dim ParentID As Integer

        Dim sSQL As String = ""

        rptConst = CType(m_HttpContext.Session.Item("ReportConstant"), ReportConstant)

        If rptConst.UseFolderSecurity Then
            sSQL = "SELECT Folders.* FROM Folders INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID WHERE ParentID IS NULL AND FolderSecurity.RoleID = " & RoleID & " ORDER BY Folders.Folder"
        Else
            sSQL = "SELECT * FROM Folders WHERE ParentID IS NULL ORDER BY Folder"
        End If

        Reader = SQLHelper.GetDataReader(sSQL)

        FolderID = 0
        Dim Folder As String = ""
        Description = ""
        SharedFolder = False

        Do While Reader.Read
            FolderID = CInt(Reader("FolderID"))
            Folder = CStr(Reader("Folder"))
            If IsDBNull(Reader("FolderDescription")) Then
                Description = ""
            Else
                Description = Reader("FolderDescription").ToString
            End If
            If Not IsDBNull(Reader("SharedFolder")) Then
                SharedFolder = CBool(Reader("SharedFolder"))
            End If
            If IsDBNull(Reader("ParentID")) Then
                ParentID = 0
            Else
                ParentID = CInt(Reader("ParentID"))
            End If
            ' Six arguments with an Integer fifth argument select the private RoleId overload,
            ' which skips names already present and re-sorts the list after each insert.
            Add(FolderID, ParentID, Folder, Description, RoleID, SharedFolder)
        Loop

        Reader.Close()
    End Sub

    ''' <summary>
    ''' Same as GetRootFoldersByRole but without the ParentID IS NULL filter, so folders at every
    ''' depth are appended.
    ''' </summary>
    Public Sub GetByRole(ByVal RoleID As Integer)
        Dim Reader As OleDbDataReader
        Dim Description As String
        Dim FolderID As Integer
        Dim rptConst As ReportConstant
        Dim SharedFolder As Boolean
        Dim ParentID As Integer

        Dim sSQL As String = ""

        rptConst = CType(m_HttpContext.Session.Item("ReportConstant"), ReportConstant)

        If rptConst.UseFolderSecurity Then
            sSQL = "SELECT Folders.* FROM Folders INNER JOIN FolderSecurity ON Folders.FolderID = FolderSecurity.FolderID WHERE FolderSecurity.RoleID = " & RoleID & " ORDER BY Folders.Folder"
        Else
            sSQL = "SELECT * FROM Folders ORDER BY Folder"
        End If

        Reader = SQLHelper.GetDataReader(sSQL)

        FolderID = 0
        Dim Folder As String = ""
        Description = ""
        SharedFolder = False

        Do While Reader.Read
            FolderID = CInt(Reader("FolderID"))
            Folder = CStr(Reader("Folder"))
            If IsDBNull(Reader("FolderDescription")) Then
                Description = ""
            Else
                Description = Reader("FolderDescription").ToString
            End If
            If Not IsDBNull(Reader("SharedFolder")) Then
                SharedFolder = CBool(Reader("SharedFolder"))
            End If
            If IsDBNull(Reader("ParentID")) Then
                ParentID = 0
            Else
                ParentID = CInt(Reader("ParentID"))
            End If
            Add(FolderID, ParentID, Folder, Description, RoleID, SharedFolder)
        Loop

        Reader.Close()
    End Sub

    ''' <summary>
    ''' Appends the folders that have no FolderSecurity row for RoleId, whatever the
    ''' UseFolderSecurity setting; the first of them becomes the open folder.
    ''' </summary>
    Public Sub GetUnauthorizedFolders(ByVal RoleId As Integer)
        Dim Reader As OleDbDataReader
        Dim Description As String
        Dim FirstRecord As Boolean
        Dim ParentID As Integer

        Dim sSQL As String
        ' NOT EXISTS is checked per folder, so a folder whose FolderSecurity rows belong only to
        ' other roles is still returned.
        sSQL = "SELECT * FROM Folders WHERE NOT EXISTS(SELECT FolderSecurityID FROM " & _
                "FolderSecurity WHERE FolderSecurity.FolderID = Folders.FolderID AND " & _
                "RoleID = " & RoleId & ") ORDER BY Folder"

        Reader = SQLHelper.GetDataReader(sSQL)

        FirstRecord = True
        Description = ""

        Do While Reader.Read
            If IsDBNull(Reader("FolderDescription")) Then
                Description = ""
            Else
                Description = Reader("FolderDescription").ToString
            End If

            If IsDBNull(Reader("ParentID")) Then
                ParentID = 0
            Else
                ParentID = CInt(Reader("ParentID"))
            End If

            If FirstRecord Then
                Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, True)
                m_OpenFolder = Reader("Folder").ToString
                m_OpenFolderID = CInt(Reader("FolderID"))
                FirstRecord = False
            Else
                Add(CInt(Reader("FolderID")), ParentID, Reader("Folder").ToString, Description, False)
            End If
        Loop

        Reader.Close()
    End Sub

    ''' <summary>
    ''' Appends without a duplicate-name check and without sorting, so this is the only path that
    ''' can put two folders with the same name in the list; the fifth argument goes straight to
    ''' ReportFolder's five-argument constructor.
    ''' </summary>
    Public Sub Add(ByVal FolderId As Integer, ByVal ParentID As Integer, ByVal FolderName As String, ByVal FolderDescription As String, ByVal SharedFolder As Boolean)
        Dim Folder As ReportFolder
        Folder = New ReportFolder(FolderId, ParentID, FolderName, FolderDescription, SharedFolder)
        m_FolderList.Add(Folder)
    End Sub

    ''' <summary>
    ''' Builds the folder before checking for a duplicate name; an accepted folder triggers a full
    ''' ArrayList.Sort, which needs the elements to implement IComparable.
    ''' </summary>
    Private Sub Add(ByVal FolderId As Integer, ByVal ParentID As Integer, ByVal FolderName As String, ByVal FolderDescription As String, ByVal IsSelected As Boolean, ByVal SharedFolder As Boolean)
        Dim Folder As ReportFolder
        Folder = New ReportFolder(FolderId, ParentID, FolderName, FolderDescription, IsSelected, SharedFolder)

        If Not FolderExists(FolderName) Then
            m_FolderList.Add(Folder)
            m_FolderList.Sort()
        End If
    End Sub

    ''' <summary>
    ''' Used by the role loaders; duplicates are judged by name only, so a second folder with the
    ''' same name but a different ID or RoleId is dropped.
    ''' </summary>
    Private Sub Add(ByVal FolderId As Integer, ByVal ParentID As Integer, ByVal FolderName As String, ByVal FolderDescription As String, ByVal RoleId As Integer, ByVal SharedFolder As Boolean)
        Dim Folder As ReportFolder
        Folder = New ReportFolder(FolderId, ParentID, FolderName, FolderDescription, RoleId, SharedFolder)

        If Not FolderExists(FolderName) Then
            m_FolderList.Add(Folder)
            m_FolderList.Sort()
        End If
    End Sub

    ''' <summary>
    ''' Climbs from ParentID to the top-level ancestor and adds it if its name is missing. Callers
    ''' pass only positive IDs; with 0 the loop never runs, Folder stays Nothing, and the FolderName
    ''' read below throws. Example: 7 returns a folder with ParentID 3, 3 returns one with ParentID
    ''' 0, and that last folder is added.
    ''' </summary>
    Private Sub GetRootParentFolder(ByVal ParentID As Integer)
        Dim Folder As ReportFolder = Nothing
        While Not ParentID = 0
            Folder = ReportFolder.GetFolderByParentID(ParentID)
            ParentID = Folder.ParentID
        End While
        ' Added through the public overload with False, so the ancestor never becomes the open
        ' folder.
        If Not FolderExists(Folder.FolderName) Then
            Add(Folder.FolderId, Folder.ParentID, Folder.FolderName, Folder.FolderDescription, False)
        End If
    End Sub

    ''' <summary>
    ''' Scans the list in order, comparing names with the VB = operator; this name test is the
    ''' collection's only duplicate rule, IDs are never compared, and an empty list gives False.
    ''' </summary>
    Private Function FolderExists(ByVal FolderName As String) As Boolean
        Dim bFolderFound As Boolean = False
        For lCount As Integer = 0 To m_FolderList.Count - 1
            Dim CheckFolder As ReportFolder
            CheckFolder = CType(m_FolderList.Item(lCount), ReportFolder)
            If FolderName = CheckFolder.FolderName Then
                bFolderFound = True
                Exit For
            End If
        Next
        Return bFolderFound
    End Function

End Class
