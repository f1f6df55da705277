' Manages role assignment rows, each linking a role and a user to an assigned role and an assigned
' user. Each of the six Get methods builds a key from a role or user ID and returns the cached
' list when caching is on. Otherwise it loads from SiteProvider.GeneralData, converts through
' GetUserRoleListFromUserRoleDetailsList and passes the list to CacheData. Every insert and delete
' calls the data layer and then clears by the broad "user" and "securityRole" starts rather than a
' per-row key, so any role change drops every cached list in this class.
Imports System.ComponentModel

Imports JalnoNix

<DataObject()>
Public Class UserRoles

    Inherits RSBase

#Region "Properties"
    Private _RoleID As Int32 = 0
    Property RoleID() As Int32
        Get
            Return _RoleID
        End Get
        Set(ByVal Value As Int32)
            _RoleID = Value
        End Set
    End Property


    Private _UserID As Int32 = 0
    Property UserID() As Int32
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Int32)
            _UserID = Value
        End Set
    End Property


    Private _AssignedRoleID As Int32 = 0
    Property AssignedRoleID() As Int32
        Get
            Return _AssignedRoleID
        End Get
        Set(ByVal Value As Int32)
            _AssignedRoleID = Value
        End Set
    End Property


    Private _AssignedUserID As Int32 = 0
    Property AssignedUserID() As Int32
        Get
            Return _AssignedUserID
        End Get
        Set(ByVal Value As Int32)
            _AssignedUserID = Value
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' ID is set from userRoleID. All four link arguments are Integers, so a swap in argument order
    ''' would still compile; the order must match the mapping below.
    ''' </summary>
    Public Sub New(ByVal userRoleID As Integer,
                   ByVal roleID As Integer,
                   ByVal userID As Integer,
                   ByVal assignedRoleID As Integer,
                   ByVal assignedUserID As Integer,
                   ByVal modifiedBy As String,
                   ByVal modifiedDate As DateTime)
        ID = userRoleID
        Me.RoleID = roleID
        Me.UserID = userID
        Me.AssignedRoleID = assignedRoleID
        Me.AssignedUserID = assignedUserID

        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Nothing maps to Nothing. Every other record is copied field by field, including its ID.
    ''' </summary>
    Private Shared Function GetUserRoleFromUserRoleDetails(ByVal record As JalnoNix.UserRoleDetails) As UserRoles
        If (IsNothing(record)) Then
            Return Nothing
        Else
            Return New UserRoles(record.ID,
                                 record.RoleID,
                                 record.UserID,
                                 record.AssignedRoleID,
                                 record.AssignedUserID,
                                 record.ModifiedBy,
                                 record.ModifiedDate)
        End If
    End Function

    ''' <summary>
    ''' Unlike the converters in the option and folder classes, this one accepts a Nothing recordset
    ''' and returns an empty list. That empty list is non-null, so CacheData stores it.
    ''' </summary>
    Private Shared Function GetUserRoleListFromUserRoleDetailsList(ByVal recordset As List(Of JalnoNix.UserRoleDetails)) As List(Of UserRoles)
        Dim records As List(Of UserRoles) = New List(Of UserRoles)()
        If (Not IsNothing(recordset)) Then
            For Each record As JalnoNix.UserRoleDetails In recordset
                records.Add(GetUserRoleFromUserRoleDetails(record))
            Next
        End If
        Return records
    End Function
#End Region

#Region "Methods"
    ''' <summary>
    ''' For role 7 the key is "userRole_RoleID7". GetAssignedRolesByRoleID, GetAssignedUsersByRoleID
    ''' and GetAdminAssignedUsersByRoleID append suffixes to this same text, so their keys all begin
    ''' with it while holding different lists.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select)>
    Public Shared Function GetUserRolesByRoleID(ByVal roleID As Integer) As List(Of UserRoles)
        'Create a cache key for the userRole data
        Dim cacheKey As String = "userRole_RoleID" & roleID.ToString

        'Attempt to load the userRole
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), List(Of UserRoles))
        Else
            Dim records As List(Of UserRoles) = GetUserRoleListFromUserRoleDetailsList(SiteProvider.GeneralData.GetUserRolesByRoleID(roleID))
            CacheData(cacheKey, records)
            Return records
        End If
    End Function


    ''' <summary>
    ''' For user 5 the key is "userRole_UserID5". GetAdminAssignedRolesByUserID appends
    ''' "_AdminAssignedRoles" to the same text, so its key for ID 5 begins with this one.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select)>
    Public Shared Function GetUserRolesByUserID(ByVal userID As Integer) As List(Of UserRoles)
        'Create a cache key for the userRole data
        Dim cacheKey As String = "userRole_UserID" & userID.ToString

        'Attempt to load the userRole
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), List(Of UserRoles))
        Else
            Dim records As List(Of UserRoles) = GetUserRoleListFromUserRoleDetailsList(SiteProvider.GeneralData.GetUserRolesByUserID(userID))
            CacheData(cacheKey, records)
            Return records
        End If
    End Function


    ''' <summary>
    ''' Role 7 gives "userRole_RoleID7_AssignedRoles". The suffix keeps this list from colliding
    ''' with the plain role list stored under "userRole_RoleID7".
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select)>
    Public Shared Function GetAssignedRolesByRoleID(ByVal roleID As Integer) As List(Of UserRoles)
        'Create a cache key for the userRole data
        Dim cacheKey As String = "userRole_RoleID" & roleID.ToString & "_AssignedRoles"

        'Attempt to load the userRole
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), List(Of UserRoles))
        Else
            Dim records As List(Of UserRoles) = GetUserRoleListFromUserRoleDetailsList(SiteProvider.GeneralData.GetAssignedRolesByRoleID(roleID))
            CacheData(cacheKey, records)
            Return records
        End If
    End Function


    ''' <summary>
    ''' Role 7 gives "userRole_RoleID7_AssignedUsers". The list comes from its own data-layer query,
    ''' not from filtering GetUserRolesByRoleID.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select)>
    Public Shared Function GetAssignedUsersByRoleID(ByVal roleID As Integer) As List(Of UserRoles)
        'Create a cache key for the userRole data
        Dim cacheKey As String = "userRole_RoleID" & roleID.ToString & "_AssignedUsers"

        'Attempt to load the userRole
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), List(Of UserRoles))
        Else
            Dim records As List(Of UserRoles) = GetUserRoleListFromUserRoleDetailsList(SiteProvider.GeneralData.GetAssignedUsersByRoleID(roleID))
            CacheData(cacheKey, records)
            Return records
        End If
    End Function


    ''' <summary>
    ''' The admin ID goes last in the key, so role 7 and admin 9 give
    ''' "userRole_RoleID7_AdminAssignedUsers9". Each admin ID therefore gets a separate cached list
    ''' for the same role.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select)>
    Public Shared Function GetAdminAssignedUsersByRoleID(ByVal roleID As Integer, ByVal adminUserID As Integer) As List(Of UserRoles)
        'Create a cache key for the userRole data
        Dim cacheKey As String = "userRole_RoleID" & roleID.ToString & "_AdminAssignedUsers" & adminUserID.ToString

        'Attempt to load the userRole
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), List(Of UserRoles))
        Else
            Dim records As List(Of UserRoles) = GetUserRoleListFromUserRoleDetailsList(SiteProvider.GeneralData.GetAdminAssignedUsersByRoleID(roleID, adminUserID))
            CacheData(cacheKey, records)
            Return records
        End If
    End Function


    ''' <summary>
    ''' This list is keyed on the user side: admin 9 gives "userRole_UserID9_AdminAssignedRoles".
    ''' The same ID drives both the key and the data call, so each admin ID has its own cached list.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select)>
    Public Shared Function GetAdminAssignedRolesByUserID(ByVal adminUserID As Integer) As List(Of UserRoles)
        'Create a cache key for the userRole data
        Dim cacheKey As String = "userRole_UserID" & adminUserID.ToString & "_AdminAssignedRoles"

        'Attempt to load the userRole
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), List(Of UserRoles))
        Else
            Dim records As List(Of UserRoles) = GetUserRoleListFromUserRoleDetailsList(SiteProvider.GeneralData.GetAdminAssignedRolesByUserID(adminUserID))
            CacheData(cacheKey, records)
            Return records
        End If
    End Function


    <DataObjectMethod(DataObjectMethodType.Insert, True)>
    Public Shared Function InsertUserRole(ByVal roleID As Integer,
                                          ByVal userID As Integer,
                                          ByVal assignedRoleID As Integer,
                                          ByVal assignedUserID As Integer,
                                          ByVal modifiedBy As String
                                          ) As Integer

        ' Date.Now, which is local time, fills the modified date. modifiedBy is passed in
        ' unchanged from the caller.
        Dim record As New JalnoNix.UserRoleDetails(roleID, userID, assignedRoleID, assignedUserID, modifiedBy, Date.Now)
        ' The purge after the write uses "user". One row touches keys under its role, its user
        ' and the assigned lists, and "user" is the start of all of them. It is also the start
        ' of every userOption_ and userFolderSecurity_ key, so those are dropped as well.
        ' A second purge, "securityRole", drops the cached assigned-role lists and permission checks.
        Dim Result As Integer = SiteProvider.GeneralData.InsertUserRole(record)

        'Invalidate the cache
        PurgeCacheItems("user")
        PurgeCacheItems("securityRole")

        Return Result

    End Function

    ''' <summary>
    ''' Only the row ID is known here, so no role- or user-specific key can be built. The broad
    ''' purge covers whatever keys the removed row appeared under.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete, True)>
    Public Shared Function DeleteUserRoleByID(ByVal userRoleID As Integer) As Boolean
        Dim Result As Boolean = SiteProvider.GeneralData.DeleteUserRoleByID(userRoleID)

        'Invalidate the cache
        PurgeCacheItems("user")
        PurgeCacheItems("securityRole")

        Return Result
    End Function


    ''' <summary>
    ''' This removes the role's rows through the data layer. The next GetUserRolesByRoleID for that
    ''' role then reloads, and a Nothing or empty result becomes an empty list that is cached.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete)>
    Public Shared Function DeleteUserRoleByRoleID(ByVal roleID As Integer) As Boolean
        Dim Result As Boolean = SiteProvider.GeneralData.DeleteUserRoleByRoleID(roleID)

        'Invalidate the cache
        PurgeCacheItems("user")
        PurgeCacheItems("securityRole")

        Return Result
    End Function


    ''' <summary>
    ''' This calls the data layer's DeleteAssignedUserRoleByRoleID, whose word order differs from
    ''' this method's name; search by that name when tracing it.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete)>
    Public Shared Function DeleteUserAssignedRoleByRoleID(ByVal roleID As Integer) As Boolean
        Dim Result As Boolean = SiteProvider.GeneralData.DeleteAssignedUserRoleByRoleID(roleID)

        'Invalidate the cache
        PurgeCacheItems("user")
        PurgeCacheItems("securityRole")

        Return Result
    End Function


    ''' <summary>
    ''' The purges run after the data call whether it returns True or False, so a delete that
    ''' removes nothing still empties the cache.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete)>
    Public Shared Function DeleteAssignedUsersByRoleID(ByVal roleID As Integer) As Boolean
        Dim Result As Boolean = SiteProvider.GeneralData.DeleteAssignedUsersByRoleID(roleID)

        'Invalidate the cache
        PurgeCacheItems("user")
        PurgeCacheItems("securityRole")

        Return Result
    End Function


    ''' <summary>
    ''' Both the role and the admin ID narrow the delete, but the purge is still the broad one.
    ''' Cached lists for other roles and admins are dropped too.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete)>
    Public Shared Function DeleteAdminAssignedUsersByRoleID(ByVal roleID As Integer, ByVal adminUserID As Integer) As Boolean
        Dim Result As Boolean = SiteProvider.GeneralData.DeleteAdminAssignedUsersByRoleID(roleID, adminUserID)

        'Invalidate the cache
        PurgeCacheItems("user")
        PurgeCacheItems("securityRole")

        Return Result
    End Function


    ''' <summary>
    ''' DeleteUserRoleByAssignedUserID is a separate data-layer call, and this method does not
    ''' invoke it.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete)>
    Public Shared Function DeleteUserRoleByUserID(ByVal userID As Integer) As Boolean
        Dim Result As Boolean = SiteProvider.GeneralData.DeleteUserRoleByUserID(userID)

        'Invalidate the cache
        PurgeCacheItems("user")
        PurgeCacheItems("securityRole")

        Return Result
    End Function


    ''' <summary>
    ''' This uses the same purge pair as every other write in this class; a change to the key scheme
    ''' must keep all of them in step.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete)>
    Public Shared Function DeleteUserRoleByAssignedUserID(ByVal assignedUserID As Integer) As Boolean
        Dim Result As Boolean = SiteProvider.GeneralData.DeleteUserRoleByAssignedUserID(assignedUserID)

        'Invalidate the cache
        PurgeCacheItems("user")
        PurgeCacheItems("securityRole")

        Return Result
    End Function
#End Region

End Class
