' Business object for a security role that loads, caches and writes role data through
' DAL.SiteProvider.GeneralData. Every shared read follows one pattern: build a cache key from its
' arguments, return the cached value when Globals.Settings.Report.EnableCaching is on and the key
' holds something, otherwise call the data layer, map SecurityRoleDetails rows into SecurityRole
' objects and hand the result to CacheData. Write methods call the data layer first and then purge
' cache keys, so later reads of those keys reload from the database. GetAdminRibbonDisplay turns
' the AdminRibbonDisplay bit field into named entries.
Imports Microsoft.VisualBasic
Imports System.Collections.Specialized
Imports System.Data
Imports System.Web
Imports System.Web.Caching
Imports System.ComponentModel
Imports System.Collections.Generic
Imports Dorveno.Common
Imports JalnoNix

<DataObject()> _
Public Class SecurityRole
    Inherits RSBase

#Region " Constructors "

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Positional constructor used by GetSecurityRoleFromSecurityRoleDetails. Its argument order
    ''' matches the SecurityRoleDetails constructor called in UpdateSecurityRole, so a new field has
    ''' to be added to both in the same position.
    ''' </summary>
    Public Sub New(ByVal RoleID As Integer, ByVal Role As String, ByVal Description As String, ByVal IsSuperUser As Boolean, ByVal IsAdministrator As Boolean, ByVal IsPublisher As Boolean, ByVal IsScheduler As Boolean, _
     ByVal AdminRibbonDisplay As Integer)

        Me.ID = RoleID
        Me.Role = Role
        Me.Description = Description
        Me.IsSuperUser = IsSuperUser
        Me.IsAdministrator = IsAdministrator
        Me.IsPublisher = IsPublisher
        Me.IsScheduler = IsScheduler
        Me.AdminRibbonDisplay = AdminRibbonDisplay

    End Sub

#End Region

#Region " Override Methods "
#End Region

#Region " Internal Static Methods "

    ''' <summary>
    ''' A Nothing record maps to Nothing, so callers such as GetSecurityRoleByID pass a missing row
    ''' through as Nothing instead of failing.
    ''' </summary>
    Private Shared Function GetSecurityRoleFromSecurityRoleDetails(ByVal record As SecurityRoleDetails) As SecurityRole
        If IsNothing(record) Then
            Return Nothing
        Else
            Return New SecurityRole(record.ID, record.Role, record.Description, record.IsSuperUser, record.IsAdministrator, record.IsPublisher, record.IsScheduler, _
             record.AdminRibbonDisplay)
        End If

    End Function

    ''' <summary>
    ''' Maps each row in order. A Nothing row becomes a Nothing entry rather than being skipped. A
    ''' Nothing list makes For Each throw NullReferenceException, so the data layer must return at
    ''' least an empty list.
    ''' </summary>
    Private Shared Function GetSecurityRoleListFromSecurityRoleDetailsList(ByVal recordset As List(Of SecurityRoleDetails)) As List(Of SecurityRole)
        Dim _result As List(Of SecurityRole) = New List(Of SecurityRole)

        For Each record As SecurityRoleDetails In recordset
            _result.Add(GetSecurityRoleFromSecurityRoleDetails(record))
        Next

        Return _result

    End Function
#End Region

#Region " Methods "
    ''' <summary>
    ''' Saves the current property values, including ID, through the shared UpdateSecurityRole,
    ''' which also purges this role's cached entries.
    ''' </summary>
    Public Function Update() As Boolean
        Return SecurityRole.UpdateSecurityRole(Me.ID, Me.Role, Me.Description, Me.IsSuperUser, Me.IsAdministrator, Me.IsPublisher, Me.IsScheduler, Me.AdminRibbonDisplay)
    End Function

    ''' <summary>
    ''' Ignores ID: InsertSecurityRole always sends 0 as the ID and returns the data layer's
    ''' integer, and this instance's ID is left unchanged.
    ''' </summary>
    Public Function Insert() As integer
        Return SecurityRole.insertSecurityRole(Me.Role, Me.Description, Me.IsSuperUser, Me.IsAdministrator, Me.IsPublisher, Me.IsScheduler, Me.AdminRibbonDisplay)
    End Function

    ''' <summary>
    ''' With an ID above 0, the list comes from GetAssignedAdminRoles(ID) under the key
    ''' "securityRole_" &amp; ID, for example "securityRole_7". With 0 or a negative ID, it is the
    ''' full role list under "securityRole", the same key GetSecurityRolesForGrid uses, so the two
    ''' share one cached list.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.[Select], True)> _
    Public Shared Function GetSecurityRoles(Optional ByVal ID As Integer = 0) As List(Of SecurityRole)
        Dim _result As List(Of SecurityRole)
        Dim _cacheKey As String = ""

        If ID > 0 Then
            _cacheKey = "securityRole_" & CStr(ID)
        Else
            _cacheKey = "securityRole"
        End If

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), List(Of SecurityRole))
        Else
            Dim _record As List(Of SecurityRoleDetails)

            If ID > 0 Then
                _record = DAL.SiteProvider.GeneralData.GetAssignedAdminRoles(ID)
            Else
                _record = DAL.SiteProvider.GeneralData.GetSecurityRoles()
            End If

            _result = GetSecurityRoleListFromSecurityRoleDetailsList(_record)

            CacheData(_cacheKey, _result)
        End If

        Return _result

    End Function

    ''' <summary>
    ''' Always loads the full list. Because it shares the "securityRole" key with
    ''' GetSecurityRoles(0), whichever of the two runs first fills the cache for both.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
    Public Shared Function GetSecurityRolesForGrid() As List(Of SecurityRole)
        Dim _result As List(Of SecurityRole)
        Dim _cacheKey As String = "securityRole"

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), List(Of SecurityRole))
        Else
            _result = GetSecurityRoleListFromSecurityRoleDetailsList(DAL.SiteProvider.GeneralData.GetSecurityRoles())

            CacheData(_cacheKey, _result)
        End If

        Return _result
    End Function

    ''' <summary>
    ''' The key carries an "ID" infix, for example "securityRole_ID7", so it stays apart from
    ''' GetSecurityRoles(7), whose key is "securityRole_7". An unknown role maps to Nothing, which
    ''' the IsNothing check treats as a miss, so such lookups reach the database on every call.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.[Select], False)> _
    Public Shared Function GetSecurityRoleByID(ByVal roleID As Integer) As SecurityRole
        Dim _result As SecurityRole
        Dim _cacheKey As String = "securityRole_ID" & roleID

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), SecurityRole)
        Else
            _result = GetSecurityRoleFromSecurityRoleDetails(DAL.SiteProvider.GeneralData.GetSecurityRoleByID(roleID))

            CacheData(_cacheKey, _result)
        End If

        Return _result
    End Function

    ''' <summary>
    ''' Returns one entry per set bit of the role's AdminRibbonDisplay, highest bit first. Each
    ''' entry's key is the entry name and its value is the bit.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Select, False)> _
    Public Shared Function GetAdminRibbonDisplay(ByVal roleID As Integer) As ListDictionary
        Dim _result As New ListDictionary()
        Dim _cacheKey As String = "ribbonDisplay_RoleID" & roleID.ToString & "Dictionary"

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), ListDictionary)
        Else

            Dim _role As SecurityRole = GetSecurityRoleFromSecurityRoleDetails(DAL.SiteProvider.GeneralData.GetSecurityRoleByID(roleID))
            ' A missing role leaves the value at 0, which yields an empty dictionary.
            Dim _roleDBValue As Integer = 0
            If Not IsNothing(_role) Then _roleDBValue = _role.AdminRibbonDisplay
            ' Starts at the highest known bit, 0x200 (512), and walks down through the ten bits to
            ' 0x1.
            Dim _counter As Integer = &H200

            Do While Not (_counter = &H0)
                ' When the remaining value is at least the counter, that bit's name is added and
                ' its value subtracted, and the counter stays the same for the next pass;
                ' otherwise the counter halves. Example: 517 (0x205) gives 512 Saved File
                ' Locations, leaving 5; 4 Database Connections, leaving 1; then 1 Admin Dashboard,
                ' leaving 0. A value of 1024 or more matches 0x200 twice, and ListDictionary.Add
                ' throws ArgumentException on the duplicate key. A negative value matches nothing.
                If (_roleDBValue >= _counter) Then
                    Dim _itemName As String = ""

                    Select Case _counter
                        Case &H200
                            _itemName = "Saved File Locations"
                            Exit Select
                        Case &H100
                            _itemName = "Trusted Systems"
                            Exit Select
                        Case &H80
                            _itemName = "Row Level Security"
                            Exit Select
                        Case &H40
                            _itemName = "About"
                            Exit Select
                        Case &H20
                            _itemName = "Log Files"
                            Exit Select
                        Case &H10
                            _itemName = "Active Users"
                            Exit Select
                        Case &H8
                            _itemName = "System Setup and Configuration"
                            Exit Select
                        Case &H4
                            _itemName = "Database Connections"
                            Exit Select
                        Case &H2
                            _itemName = "Scheduled Jobs"
                            Exit Select
                        Case &H1
                            _itemName = "Admin Dashboard"
                            Exit Select
                    End Select

                    _roleDBValue = _roleDBValue - _counter
                    _result.Add(_itemName, _counter)
                Else
                    ' At 0x1 the loop ends by setting the counter to 0. The / produces a Double
                    ' that is converted back to Integer, which is exact because every counter
                    ' above 1 is a power of two.
                    If _counter = &H1 Then
                        _counter = &H0
                    Else
                        _counter = _counter / &H2
                    End If
                End If
            Loop

            CacheData(_cacheKey, _result)

        End If
        Return _result

    End Function

    ''' <summary>
    ''' The key uses the enum name, for example "securityRole_TypePublisher", while the numeric enum
    ''' value is what the data layer receives.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.[Select], False)> _
    Public Shared Function GetSecurityRoleByType(ByVal iRoleType As RoleType) As List(Of SecurityRole)
        Dim _result As List(Of SecurityRole)
        Dim _cacheKey As String = "securityRole_Type" & iRoleType.ToString()

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), List(Of SecurityRole))
        Else
            _result = GetSecurityRoleListFromSecurityRoleDetailsList(DAL.SiteProvider.GeneralData.GetSecurityRolesByType(iRoleType))

            CacheData(_cacheKey, _result)
        End If

        Return _result

    End Function

    ''' <summary>
    ''' Results are cached per user and folder pair. For example, user 3 in folder 10 gives
    ''' "securityRole_UserID3_FolderID10".
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.[Select], False)> _
    Public Shared Function GetAdminRolesByFolder(ByVal UserID As Integer, ByVal FolderID As Integer) As List(Of SecurityRole)
        Dim _result As List(Of SecurityRole)
        Dim _cacheKey As String = "securityRole_UserID" & UserID.ToString & "_FolderID" & FolderID

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), List(Of SecurityRole))
        Else
            _result = GetSecurityRoleListFromSecurityRoleDetailsList(DAL.SiteProvider.GeneralData.GetAdminRolesByFolder(UserID, FolderID))

            CacheData(_cacheKey, _result)
        End If

        Return _result

    End Function

    ''' <summary>
    ''' A data-layer exception is logged when tracing is on and becomes a Nothing result instead of
    ''' propagating. The IsNothing check treats Nothing as a miss, so a later call tries the
    ''' database again.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.[Select], False)> _
    Public Shared Function GetAssignedRoles(ByVal UserID As Integer) As List(Of SecurityRole)
        Dim _result As List(Of SecurityRole)
        Dim _cacheKey As String = "securityRoleAssigned_UserID" & UserID.ToString

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), List(Of SecurityRole))
        Else
            Try
                _result = GetSecurityRoleListFromSecurityRoleDetailsList(DAL.SiteProvider.GeneralData.GetAssignedRoles(UserID))
            Catch exp As Exception
                If Utilities.IsTraceLogOn Then Utilities.LogExceptions(exp, "Error from the DAL", "GetAssignedRoles", "", "", "")
                _result = Nothing
            End Try

            CacheData(_cacheKey, _result)

        End If

        Return _result
    End Function

    ''' <summary>
    ''' Keyed as "securityRoleAssignedAdmin_UserID" plus the user ID, apart from
    ''' GetSecurityRoles(ID), even though both read GetAssignedAdminRoles, so each keeps its own
    ''' cached list.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.[Select], False)> _
    Public Shared Function GetAssignedAdminRoles(ByVal UserID As Integer) As List(Of SecurityRole)
        Dim _result As List(Of SecurityRole)
        Dim _cacheKey As String = "securityRoleAssignedAdmin_UserID" & UserID.ToString

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), List(Of SecurityRole))
        Else
            _result = GetSecurityRoleListFromSecurityRoleDetailsList(DAL.SiteProvider.GeneralData.GetAssignedAdminRoles(UserID))
            CacheData(_cacheKey, _result)
        End If

        Return _result
    End Function

    ''' <summary>
    ''' A cached False is stored as a boxed Boolean, not Nothing, so it counts as a hit. The cached
    ''' Object is assigned to the Boolean by implicit conversion. Role names that differ only in
    ''' case get separate keys.
    ''' </summary>
    Public Shared Function RoleExistsInDB(ByVal Role As String) As Boolean
        Dim _result As Boolean
        ' Keyed by role name. For example, "Editors" gives "securityRoleExists_Editors".
        Dim _cacheKey As String = "securityRoleExists_" & Role

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = Cache.Item(_cacheKey)
        Else
            _result = DAL.SiteProvider.GeneralData.SecurityRoleExistsInDB(Role)

            CacheData(_cacheKey, _result)
        End If

        Return _result
    End Function

    ''' <summary>
    ''' A cached False is a real hit, because a boxed Boolean is never Nothing. The Admin, Publish
    ''' and Schedule infixes keep the three permission checks' keys apart for the same user and
    ''' folder.
    ''' </summary>
    Public Shared Function CheckPermissionsForAdmin(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
        Dim _result As Boolean = False
        Dim _cacheKey As String = "securityRole_Admin_UserID" & UserID & "_FolderID" & FolderID

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), Boolean)
        Else
            _result = DAL.SiteProvider.GeneralData.CheckPermissionsForAdmin(UserID, FolderID)
            CacheData(_cacheKey, _result)
        End If

        Return _result
    End Function

    ''' <summary>
    ''' Same caching as CheckPermissionsForAdmin, under the "_Publish_" infix.
    ''' </summary>
    Public Shared Function CheckPermissionsForPublish(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
        Dim _result As Boolean = False
        Dim _cacheKey As String = "securityRole_Publish_UserID" & UserID & "_FolderID" & FolderID

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), Boolean)
        Else
            _result = DAL.SiteProvider.GeneralData.CheckPermissionsForPublish(UserID, FolderID)
            CacheData(_cacheKey, _result)
        End If

        Return _result
    End Function

    ''' <summary>
    ''' Same caching as CheckPermissionsForAdmin, under the "_Schedule_" infix.
    ''' </summary>
    Public Shared Function CheckPermissionsForSchedule(ByVal UserID As Integer, ByVal FolderID As Integer) As Boolean
        Dim _result As Boolean = False
        Dim _cacheKey As String = "securityRole_Schedule_UserID" & UserID & "_FolderID" & FolderID

        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache.Item(_cacheKey)) Then
            _result = CType(Cache.Item(_cacheKey), Boolean)
        Else
            _result = DAL.SiteProvider.GeneralData.CheckPermissionsForSchedule(UserID, FolderID)
            CacheData(_cacheKey, _result)
        End If

        Return _result
    End Function

    ''' <summary>
    ''' Marked as the default update method for data-source controls. It returns the data layer's
    ''' Boolean unchanged.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Update, True)> _
    Public Shared Function UpdateSecurityRole(ByVal id As Integer, ByVal role As String, ByVal description As String, ByVal superUser As Boolean, ByVal administrator As Boolean, ByVal publisher As Boolean, ByVal scheduler As Boolean, ByVal adminRibbonDisplay As Integer) As Boolean
        Dim _securityRole As New SecurityRoleDetails(id, role, description, superUser, administrator, publisher, scheduler, adminRibbonDisplay)

        Dim _result As Boolean = DAL.SiteProvider.GeneralData.UpdateSecurityRole(_securityRole)
        ' These keys match GetSecurityRoleByID, GetAdminRibbonDisplay and the full list shared
        ' by GetSecurityRoles and GetSecurityRolesForGrid. The database write runs first, so
        ' a failed update purges nothing.
        PurgeCacheItems("securityRole_ID" & id.ToString())
        PurgeCacheItems("ribbonDisplay_RoleID" & id.ToString() & "Dictionary")
        PurgeCacheItems("securityRole")

        Return _result
    End Function

    ''' <summary>
    ''' Sends 0 as the ID, returns the data layer's integer, and purges the "securityRole" key that
    ''' holds the full role list.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertSecurityRole(ByVal role As String, ByVal description As String, ByVal superUser As Boolean, ByVal administrator As Boolean, ByVal publisher As Boolean, ByVal scheduler As Boolean, ByVal adminRibbonDisplay As Integer) As Integer
        Dim _securityRole As New SecurityRoleDetails(0, role, description, superUser, administrator, publisher, scheduler, adminRibbonDisplay)

        Dim _result As Integer = DAL.SiteProvider.GeneralData.InsertSecurityRole(_securityRole)
        PurgeCacheItems("securityRole")

        Return _result
    End Function

    ''' <summary>
    ''' Deletes user-role links, folder security and row security that refer to the role before
    ''' deleting the role row. These calls run in sequence, so if one throws, the later steps do not
    ''' run and the role row stays.
    ''' </summary>
    <DataObjectMethodAttribute(DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteSecurityRoleByID(ByVal ID As Integer) As Boolean
        UserRoles.DeleteUserRoleByRoleID(ID)
        FolderSecurity.DeleteFolderSecurityByRoleID(ID)
        RowSecurity.DeleteRowSecurityByRoleID(ID)

        Dim _result As Boolean = DAL.SiteProvider.GeneralData.DeleteSecurityRoleByID(ID)
        PurgeCacheItems("securityRole")

        Return _result
    End Function

#End Region

#Region " Properties "

    Public Property Role() As String
        Get
            Return Me._role
        End Get
        Set(ByVal value As String)
            Me._role = value
        End Set
    End Property
    ''' <summary>
    ''' Role and Description start as empty strings, so a default-constructed role never returns
    ''' Nothing from them unless Nothing is assigned.
    ''' </summary>
    Private _role As String = ""

    Public Property Description() As String
        Get
            Return Me._description
        End Get
        Set(ByVal value As String)
            Me._description = value
        End Set
    End Property
    Private _description As String = ""

    Public Property IsSuperUser() As Boolean
        Get
            Return Me._isSuperUser
        End Get
        Set(ByVal value As Boolean)
            Me._isSuperUser = value
        End Set
    End Property
    Private _isSuperUser As Boolean

    Public Property IsAdministrator() As Boolean
        Get
            Return Me._isAdministrator
        End Get
        Set(ByVal value As Boolean)
            Me._isAdministrator = value
        End Set
    End Property
    Private _isAdministrator As Boolean

    Public Property IsPublisher() As Boolean
        Get
            Return Me._isPublisher
        End Get
        Set(ByVal value As Boolean)
            Me._isPublisher = value
        End Set
    End Property
    Private _isPublisher As Boolean

    Public Property IsScheduler() As Boolean
        Get
            Return Me._isScheduler
        End Get
        Set(ByVal value As Boolean)
            Me._isScheduler = value
        End Set
    End Property
    Private _isScheduler As Boolean

    ''' <summary>
    ''' Bit field decoded by GetAdminRibbonDisplay, where each of bits 0x1 through 0x200 names one
    ''' entry.
    ''' </summary>
    Public Property AdminRibbonDisplay() As Integer
        Get
            Return Me._adminRibbonDisplay
        End Get
        Set(ByVal value As Integer)
            Me._adminRibbonDisplay = value
        End Set
    End Property
    Private _adminRibbonDisplay As Integer

    ''' <summary>
    ''' True only when none of the four flags is set; any of super user, administrator, publisher or
    ''' scheduler makes the role a non-viewer.
    ''' </summary>
    Public ReadOnly Property IsViewer() As Boolean
        Get
            Dim _result As Boolean = True
            If (Me.IsSuperUser = True) Then _result = False
            If (Me.IsAdministrator = True) Then _result = False
            If (Me.IsPublisher = True) Then _result = False
            If (Me.IsScheduler = True) Then _result = False

            Return _result
        End Get
    End Property


    ''' <summary>
    ''' Values 0 to 3 are passed as they are to GetSecurityRolesByType, so renumbering changes what
    ''' the data layer receives.
    ''' </summary>
    Public Enum RoleType
        SuperUser = 0
        Administrator = 1
        Publisher = 2
        Scheduler = 3
    End Enum

#End Region

End Class
