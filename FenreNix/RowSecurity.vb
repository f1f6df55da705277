' Maps row-security rules between the data layer's RowSecurityDetails records and this bindable
' business class, and offers shared select, insert, update and delete methods marked for
' data-source controls. Reads call SiteProvider.GeneralData, convert each record with the private
' mappers and hand the result to CacheData under a key built from the query. A stored copy is
' returned instead only when report caching is enabled and an entry exists. Every write builds a
' fresh RowSecurityDetails, calls the provider, then calls PurgeCacheItems with the "rowSecurity"
' prefix that every read key begins with.
Imports System.ComponentModel
Imports JalnoNix
<DataObject()> _
Public Class RowSecurity
    Inherits RSBase

#Region "Members"
    Private _RoleID As Integer = 0
    Private _FolderID As Integer = 0
    Private _Table As String = ""
    Private _Column As String = ""
    ''' <summary>
    ''' Table, Column, RowOperator and Value are stored exactly as given, with no checks here, and
    ''' default to an empty string rather than Nothing.
    ''' </summary>
    Private _RowOperator As String = ""
    Private _Value As String = ""
    ''' <summary>
    ''' _Folder and _Role are filled only through the nine-argument constructor; the insert and
    ''' update methods never pass them on, so changing them on an instance is not written back.
    ''' </summary>
    Private _Folder As String = ""
    Private _Role As String = ""
#End Region

#Region "Properties"
    Public Property RoleID() As Integer
        Get
            Return _RoleID
        End Get
        Set(ByVal Value As Integer)
            _RoleID = Value
        End Set
    End Property
    Public Property FolderID() As Integer
        Get
            Return _FolderID
        End Get
        Set(ByVal Value As Integer)
            _FolderID = Value
        End Set
    End Property
    Public Property Table() As String
        Get
            Return _Table
        End Get
        Set(ByVal Value As String)
            _Table = Value
        End Set
    End Property
    Public Property Column() As String
        Get
            Return _Column
        End Get
        Set(ByVal Value As String)
            _Column = Value
        End Set
    End Property
    Public Property RowOperator() As String
        Get
            Return _RowOperator
        End Get
        Set(ByVal Value As String)
            _RowOperator = Value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal Value As String)
            _Value = Value
        End Set
    End Property
    Public Property Folder() As String
        Get
            Return _Folder
        End Get
        Set(ByVal Value As String)
            _Folder = Value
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
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Leaves every field at its default of 0 or an empty string.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' ID goes through the property inherited from RSBase; the other eight arguments map one to one
    ''' onto this class's properties.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal roleID As Integer, ByVal folderID As Integer, ByVal [table] As String, ByVal [column] As String,
        ByVal rowOperator As String, ByVal [value] As String, ByVal folder As String, ByVal role As String)
        MyBase.New()
        Me.ID = ID
        Me.RoleID = roleID
        Me.FolderID = folderID
        Me.Table = [table]
        Me.Column = [column]
        Me.RowOperator = rowOperator
        Me.Value = [value]
        Me.Folder = folder
        Me.Role = role

    End Sub
#End Region

    ''' <summary>
    ''' A Nothing record yields Nothing rather than an empty object, which is how GetRowSecurityByID
    ''' returns Nothing for a missing row.
    ''' </summary>
    Private Shared Function GetRowSecurityFromRowSecurityDetails(ByVal record As RowSecurityDetails) As RowSecurity
        If IsNothing(record) Then Return Nothing

        Return New RowSecurity(record.ID, record.RoleID, record.FolderID, record.Table, record.Column, record.RowOperator, record.Value, record.Folder, record.Role)

    End Function

    ''' <summary>
    ''' Keeps the provider's order with one entry per record; recordset must not be Nothing, because
    ''' For Each over Nothing throws, and a Nothing item becomes a Nothing entry.
    ''' </summary>
    Private Shared Function GetRowSecurityListFromRowSecurityDetailsList(ByVal recordset As List(Of RowSecurityDetails)) As List(Of RowSecurity)
        Dim bizlist As New List(Of RowSecurity)
        Dim rec As RowSecurityDetails
        For Each rec In recordset
            bizlist.Add(GetRowSecurityFromRowSecurityDetails(rec))
        Next
        Return bizlist
    End Function

    ''' <summary>
    ''' Default select method for data-source controls; the full list of rules is stored under the
    ''' single key "rowSecurity".
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetRowSecurity() As List(Of RowSecurity)
        ' The cache is read only when Globals.Settings.Report.EnableCaching is on, but CacheData
        ' below is called either way.
        Dim key As String = "rowSecurity"

        ' Check cache
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(key)) Then
            Return CType(Cache(key), List(Of RowSecurity))
        End If

        ' If not, get from the database
        Dim bizlist As List(Of RowSecurity) = GetRowSecurityListFromRowSecurityDetailsList(SiteProvider.GeneralData.GetRowSecurity())

        ' Add to cache
        CacheData(key, bizlist)

        Return bizlist
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetRowSecurityByRoleIDs(ByVal roleIDs As String) As List(Of RowSecurity)
        ' roleIDs is appended verbatim, so "3,7" gives "rowSecurity_Roles3,7"; the same roles
        ' written as "7,3" make a different key and a separate cached list.
        Dim key As String = "rowSecurity_Roles" + roleIDs

        ' Check cache
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(key)) Then
            Return CType(Cache(key), List(Of RowSecurity))
        End If

        ' If not, get from the database
        Dim bizlist As List(Of RowSecurity) = GetRowSecurityListFromRowSecurityDetailsList(SiteProvider.GeneralData.GetRowSecurityByRoleIDs(roleIDs))

        ' Add to cache
        CacheData(key, bizlist)

        Return bizlist
    End Function

    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetRowSecurityByID(ByVal rowID As Integer) As RowSecurity
        ' For rowID 42 the key is "rowSecurity_ID42". A missing row gives Nothing, which fails the
        ' IsNothing check on later calls, so that ID goes to the provider every time.
        Dim key As String = "rowSecurity_ID" & rowID

        ' Check cache
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(key)) Then
            Return CType(Cache(key), RowSecurity)
        End If

        ' If not, get from the database
        Dim biz As RowSecurity = GetRowSecurityFromRowSecurityDetails(SiteProvider.GeneralData.GetRowSecurityByID(rowID))

        ' Add to cache
        CacheData(key, biz)

        Return biz
    End Function

    ' Insert Method
    <DataObjectMethod(DataObjectMethodType.Insert, False)> _
    Public Shared Function InsertRowSecurity(ByVal record As RowSecurity) As Integer

        ' ID 0 is passed because the row does not exist yet; the integer returned is whatever the
        ' provider reports.
        Dim det As New RowSecurityDetails(0, record.RoleID, record.FolderID, record.Table, record.Column, record.RowOperator, record.Value)
        Dim toReturn As Integer = SiteProvider.GeneralData.InsertRowSecurity(det)

        ' Empty cache
        PurgeCacheItems("rowSecurity")

        Return toReturn
    End Function

    ''' <summary>
    ''' Default insert method for grid binding; it takes loose field values instead of a RowSecurity
    ''' object but builds the same seven-field details as InsertRowSecurity.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertRowSecurityFromGrid(ByVal RoleID As Integer, ByVal FolderID As Integer, ByVal [Table] As String, ByVal Column As String, ByVal RowOperator As String, ByVal Value As String) As Integer

        Dim det As New RowSecurityDetails(0, RoleID, FolderID, [Table], Column, RowOperator, Value)
        Dim toReturn As Integer = SiteProvider.GeneralData.InsertRowSecurity(det)

        ' Empty cache
        PurgeCacheItems("rowSecurity")

        Return toReturn
    End Function

    ' Update Method
    <DataObjectMethod(DataObjectMethodType.Update, True)> _
    Public Shared Function UpdateRowSecurityFromGrid(ByVal ID As Integer, ByVal RoleID As Integer, ByVal FolderID As Integer, ByVal [Table] As String, ByVal Column As String, ByVal RowOperator As String, ByVal Value As String) As Boolean

        ' Unlike the inserts, the caller's ID is passed so the provider can tell which row to
        ' change.
        Dim det As New RowSecurityDetails(ID, RoleID, FolderID, [Table], Column, RowOperator, Value)
        Dim toReturn As Boolean = SiteProvider.GeneralData.UpdateRowSecurity(det)

        ' Empty cache
        PurgeCacheItems("rowSecurity")

        Return toReturn
    End Function

    ''' <summary>
    ''' Same write as UpdateRowSecurityFromGrid, with the fields read from an object; the Boolean is
    ''' the provider's result.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Update, False)> _
    Public Shared Function UpdateRowSecurity(ByVal record As RowSecurity) As Boolean

        Dim det As New RowSecurityDetails(record.ID, record.RoleID, record.FolderID, record.Table, record.Column, record.RowOperator, record.Value)
        Dim toReturn As Boolean = SiteProvider.GeneralData.UpdateRowSecurity(det)

        ' Empty cache
        PurgeCacheItems("rowSecurity")

        Return toReturn
    End Function

    ' Delete Method
    <DataObjectMethod(DataObjectMethodType.Delete, True)>
    Public Shared Function DeleteRowSecurityByID(ByVal ID As Integer) As Boolean

        ' PurgeCacheItems runs after the provider call whatever it returns, so a False result
        ' still triggers the purge.
        Dim toReturn As Boolean = SiteProvider.GeneralData.DeleteRowSecurityByRowID(ID)

        ' Empty cache
        PurgeCacheItems("rowSecurity")

        Return toReturn
    End Function

    <DataObjectMethod(DataObjectMethodType.Delete, False)>
    Public Shared Function DeleteRowSecurityByRoleID(ByVal roleID As Integer) As Boolean
        ' Deletes by role rather than by rule ID; the prefix passed below is shared by the
        ' role-list and per-ID keys as well.
        Dim toReturn As Boolean = SiteProvider.GeneralData.DeleteRowSecurityByRoleID(roleID)

        ' Empty cache
        PurgeCacheItems("rowSecurity")

        Return toReturn
    End Function

    <DataObjectMethod(DataObjectMethodType.Delete, False)>
    Public Shared Function DeleteRowSecurityByFolderID(ByVal folderID As Integer) As Boolean
        ' Deletes by folder, followed by the same prefix purge as the other writes.
        Dim toReturn As Boolean = SiteProvider.GeneralData.DeleteRowSecurityByFolderID(folderID)

        ' Empty cache
        PurgeCacheItems("rowSecurity")

        Return toReturn
    End Function

End Class
