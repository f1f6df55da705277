Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Dorveno.Common
Imports JalnoNix

#Region "User Class"

''' <summary>
''' Represents a User in the Documents Security system
''' </summary>
<DataObject()> _
Public Class User
    Inherits RSBase

#Region "Public Propeties"

    ''' <summary>
    ''' These four role flags and _IsAuthenticated have no setters. Only GetUserByUserName,
    ''' GetUserByID and GetUserByUserNameAndPassword assign them, after reading the user's assigned
    ''' SecurityRole entries. Users built any other way keep the initial False values.
    ''' </summary>
    Private _IsSuperUser As Boolean = False
    Private _IsAdministrator As Boolean = False
    Private _IsPublisher As Boolean = False
    Private _IsScheduler As Boolean = False
    Private _IsAuthenticated As Boolean = False
    Private _UserLogin As String = ""
    Private _FirstName As String = ""
    Private _LastName As String = ""
    Private _Email As String = ""
    Private _Password As String = ""
    Private _WindowsUserID As Boolean = False
    Private _Active As Boolean = True
    ''' <summary>
    ''' In Visual Basic, assigning Nothing to a DateTime gives DateTime.MinValue. A User built with
    ''' the parameterless constructor therefore reports that value as LastLogon.
    ''' </summary>
    Private _LastLogon As DateTime = Nothing
    Private _LogonCount As Integer = 0
    ''' <summary>
    ''' UserID2 to UserID5 are copied between UserDetails and User unchanged. Nothing in this class
    ''' reads them.
    ''' </summary>
    Private _UserID2 As String = ""
    Private _UserID3 As String = ""
    Private _UserID4 As String = ""
    Private _UserID5 As String = ""
    ''' <summary>
    ''' Roles stays Nothing until one of the three single-user lookups assigns it. Users returned by
    ''' GetAllUsers or GetUsersInRole keep Nothing here, so callers must check for Nothing before
    ''' looping over it.
    ''' </summary>
    Private _Roles As List(Of SecurityRole) = Nothing

    Public Property UserLogin() As String
        Get
            Return _UserLogin
        End Get
        Set(value As String)
            _UserLogin = value
        End Set
    End Property

    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(value As String)
            _FirstName = value
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(value As String)
            _LastName = value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(value As String)
            _Email = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(value As String)
            _Password = value
        End Set
    End Property

    Public Property WindowsUserID() As Boolean
        Get
            Return _WindowsUserID
        End Get
        Set(value As Boolean)
            _WindowsUserID = value
        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(value As Boolean)
            _Active = value
        End Set
    End Property

    Public Property LastLogon() As DateTime
        Get
            Return _LastLogon
        End Get
        Set(value As DateTime)
            _LastLogon = value
        End Set
    End Property

    Public Property LogonCount() As Integer
        Get
            Return _LogonCount
        End Get
        Set(value As Integer)
            _LogonCount = value
        End Set
    End Property

    Public Property UserID2() As String
        Get
            Return _UserID2
        End Get
        Set(value As String)
            _UserID2 = value
        End Set
    End Property

    Public Property UserID3() As String
        Get
            Return _UserID3
        End Get
        Set(value As String)
            _UserID3 = value
        End Set
    End Property

    Public Property UserID4() As String
        Get
            Return _UserID4
        End Get
        Set(value As String)
            _UserID4 = value
        End Set
    End Property

    Public Property UserID5() As String
        Get
            Return _UserID5
        End Get
        Set(value As String)
            _UserID5 = value
        End Set
    End Property

    Public Property Roles() As List(Of SecurityRole)
        Get
            Return _Roles
        End Get
        Set(value As List(Of SecurityRole))
            _Roles = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same six-asterisk string whatever Password holds. A bound view can show a
    ''' password column without reading the stored value.
    ''' </summary>
    Public ReadOnly Property PasswordMasked() As String
        Get
            Return "******"
        End Get
    End Property

    ''' <summary>
    ''' Trims first and last names and joins them with one space when both are non-blank. It uses
    ''' whichever one is present, or falls back to UserLogin when both are blank. For example,
    ''' FirstName " Ann " and LastName "" gives "Ann", while two blank names with UserLogin "ann1"
    ''' give "ann1".
    ''' </summary>
    Public ReadOnly Property FullName() As String
        Get
            Dim s As String = ""
            If Me.FirstName.Trim.Length > 0 Then s = Me.FirstName.Trim()
            If Me.LastName.Trim.Length > 0 Then
                If s.Length > 0 Then
                    s = s & " " & Me.LastName.Trim
                Else
                    s = Me.LastName.Trim()
                End If
            End If
            ' The UserLogin fallback is returned exactly as stored, with no trimming.
            If s.Trim.Length = 0 Then s = Me.UserLogin
            Return s
        End Get
    End Property

#End Region

#Region "Public Permissions Settings"
    ''' <summary>
    ''' This reflects the flag as computed at the last lookup. A role granted or removed afterwards
    ''' shows only after the next GetUserBy call.
    ''' </summary>
    Public ReadOnly Property IsSuperUser() As Boolean
        Get
            Return _IsSuperUser
        End Get
    End Property

    Public ReadOnly Property IsAdministrator() As Boolean
        Get
            Return _IsAdministrator
        End Get
    End Property

    Public ReadOnly Property IsPublisher() As Boolean
        Get
            Return _IsPublisher
        End Get
    End Property

    Public ReadOnly Property IsScheduler() As Boolean
        Get
            Return _IsScheduler
        End Get
    End Property

    ''' <summary>
    ''' True only when a single-user lookup found a record whose ID is greater than zero. The
    ''' constructors do not set it.
    ''' </summary>
    Public ReadOnly Property HasBeenAuthenticated() As Boolean
        Get
            Return _IsAuthenticated
        End Get
    End Property

#End Region

#Region "User Constructors"
    ''' <summary>
    ''' Clears the four role flags explicitly, although the field initializers already make them
    ''' False. _IsAuthenticated keeps its initializer value.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _IsSuperUser = False
        _IsAdministrator = False
        _IsScheduler = False
        _IsPublisher = False
    End Sub

    ''' <summary>
    ''' Calls New() first so the role flags start cleared, then copies every column. ID is the
    ''' member inherited from RSBase.
    ''' </summary>
    Public Sub New(userID As Integer, userLogin As String, firstName As String, lastName As String, email As String, password As String, windowsUserID As Boolean, active As Boolean, lastLogon As DateTime, _
               logonCount As Integer, userID2 As String, userID3 As String, userID4 As String, userID5 As String)
        Me.New()

        Me.ID = userID
        Me.UserLogin = userLogin
        Me.FirstName = firstName
        Me.LastName = lastName
        Me.Email = email
        Me.Password = password
        Me.WindowsUserID = windowsUserID
        Me.Active = active
        Me.LastLogon = lastLogon
        Me.LogonCount = logonCount
        Me.UserID2 = userID2
        Me.UserID3 = userID3
        Me.UserID4 = userID4
        Me.UserID5 = userID5
    End Sub
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Converts one DAL row into a User and returns Nothing for a Nothing record, which lets
    ''' lookups report a missing user as Nothing. When the EncryptPasswords setting is on and the
    ''' stored password is non-blank, the password is passed through Crypto.DecryptData first. The
    ''' result is written back onto the incoming record itself before being copied into the User.
    ''' </summary>
    Private Shared Function GetUserFromUserDetails(record As UserDetails) As User
        If IsNothing(record) Then
            Return Nothing
        End If

        Dim encrypt As Boolean = False
        ' The setting is read on every conversion, not once, so a change to it affects every row
        ' converted afterwards. Users already in the cache keep the password they were built with.
        encrypt = Utilities.GetDorvenoConfigBooleanValue("EncryptPasswords", "0")
        If (encrypt = True AndAlso record.Password.Trim.Length > 0) Then
            record.Password = Crypto.DecryptData(record.Password)
        End If


        Return New User(record.ID, _
                        record.UserLogin, _
                        record.FirstName, _
                        record.LastName, _
                        record.Email, _
                        record.Password, _
                        record.WindowsUserID, _
                        record.Active, _
                        record.LastLogon, _
                        record.LogonCount, _
                        record.UserID2, _
                        record.UserID3, _
                        record.UserID4, _
                        record.UserID5)

    End Function

    ''' <summary>
    ''' Converts rows one-to-one and in order. A Nothing row becomes a Nothing entry, so the output
    ''' count always equals the input count.
    ''' </summary>
    Private Shared Function GetUserListFromUserDetailsList(recordset As List(Of UserDetails)) As List(Of User)
        Dim output As New List(Of User)
        For Each record As UserDetails In recordset
            output.Add(User.GetUserFromUserDetails(record))
        Next
        Return output
    End Function

#End Region

#Region "Get Users "

    ''' <summary>
    ''' With an ID greater than zero, returns the users that GetAssignedAdminUsers gives for that
    ''' ID; otherwise it returns every user. The two cases use separate cache keys: ID 7 uses
    ''' "usersAll_7", while ID 0 or a negative ID uses "usersAll". No roles are loaded, so every
    ''' returned user has Roles Nothing and all flags False.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Select], True)> _
    Public Shared Function GetAllUsers(Optional ByVal ID As Integer = 0) As List(Of User)

        Dim cacheKey As String = ""
        If ID > 0 Then
            cacheKey = "usersAll_" & ID
        Else
            cacheKey = "usersAll"
        End If

        ' The cache is read only when EnableCaching is on. The freshly built list is still handed
        ' to RSBase.CacheData further down whatever that setting is.
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return DirectCast(Cache(cacheKey), List(Of User))
        End If

        Dim recordset As List(Of UserDetails) = Nothing

        If ID > 0 Then
            recordset = JalnoNix.SiteProvider.GeneralData.GetAssignedAdminUsers(ID)
        Else
            recordset = JalnoNix.SiteProvider.GeneralData.GetAllUsers()
        End If

        Dim output As List(Of User) = User.GetUserListFromUserDetailsList(recordset)

        ' Add it to the cache
        RSBase.CacheData(cacheKey, output)

        Return output

    End Function

    ''' <summary>
    ''' Looks the user up by login and caches the User under "user_UserName" plus the name, for
    ''' example "user_UserNamejdoe". Whether the row came from the cache or the DAL, the role flags,
    ''' Roles and the authenticated flag are then rebuilt from the current role assignments. Role
    ''' changes therefore show on the next call even while the user row stays cached.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Select], False)> _
    Public Shared Function GetUserByUserName(userName As String) As User

        ' Optimization: Check to see if it exists in the cache first
        Dim cacheKey As String = "user_UserName" & userName


        Dim output As User = Nothing
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            output = DirectCast(Cache(cacheKey), User)
        Else
            ' Query for the data from the DAL
            Dim record As UserDetails = JalnoNix.SiteProvider.GeneralData.GetUserByUserName(userName)

            ' Translate the DAL results (UserDetails) into a User
            '   object instance
            output = User.GetUserFromUserDetails(record)
            ' Add it to the cache
            RSBase.CacheData(cacheKey, output)
        End If

        ' The cached User is the same instance that is changed here, so the flags are cleared
        ' before the loop to drop values left by an earlier call. Each flag then becomes the OR
        ' across all assigned roles. For example, one role with IsPublisher and another with
        ' IsScheduler give those two True and the other two False.
        If Not IsNothing(output) Then
            output._IsSuperUser = False
            output._IsAdministrator = False
            output._IsPublisher = False
            output._IsScheduler = False


            ' Query for the data from the DAL
            Dim userRolesList As List(Of SecurityRole) = SecurityRole.GetAssignedRoles(output.ID)

            For Each roleRecord As SecurityRole In userRolesList
                If roleRecord.IsSuperUser Then output._IsSuperUser = True
                If roleRecord.IsAdministrator Then output._IsAdministrator = True
                If roleRecord.IsPublisher Then output._IsPublisher = True
                If roleRecord.IsScheduler Then output._IsScheduler = True
            Next

            ' The list fetched above is stored as is, so Roles reflects this call's role query.
            output.Roles = userRolesList

            ' Update the user is authenticated flag
            If output.ID > 0 Then
                ' The ID test separates a real row from one whose ID is zero or less. Such a user
                ' is still returned but is not marked authenticated.
                output._IsAuthenticated = True
            End If
        End If

        Return output

    End Function

    ''' <summary>
    ''' Follows the same flow as GetUserByUserName, but keyed by number: ID 42 uses "user_ID42". The
    ''' lastLogon, logon-count and password updates below purge with this same "user_ID" plus ID
    ''' form.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Select], False)> _
   Public Shared Function GetUserByID(userID As Integer) As User

        ' Optimization: Check to see if it exists in the cache first
        Dim cacheKey As String = "user_ID" & userID.ToString()

        Dim output As User = Nothing
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            output = DirectCast(Cache(cacheKey), User)
        Else
            ' Query for the data from the DAL
            Dim record As UserDetails = JalnoNix.SiteProvider.GeneralData.GetUserByID(userID)

            ' Translate the DAL results (UserDetails) into a User
            '   object instance
            output = User.GetUserFromUserDetails(record)

            ' Add it to the cache
            RSBase.CacheData(cacheKey, output)
        End If

        ' The flags are rebuilt here for the same reason as in GetUserByUserName: the cached
        ' object keeps whatever flags an earlier call left on it.
        If Not IsNothing(output) Then
            output._IsSuperUser = False
            output._IsAdministrator = False
            output._IsPublisher = False
            output._IsScheduler = False


            ' Query for the data from the DAL
            Dim userRolesList As List(Of SecurityRole) = SecurityRole.GetAssignedRoles(output.ID)

            ' Each assigned role can only switch a flag on; nothing inside the loop switches one
            ' off.
            For Each roleRecord As SecurityRole In userRolesList
                If roleRecord.IsSuperUser Then output._IsSuperUser = True
                If roleRecord.IsAdministrator Then output._IsAdministrator = True
                If roleRecord.IsPublisher Then output._IsPublisher = True
                If roleRecord.IsScheduler Then output._IsScheduler = True
            Next

            output.Roles = userRolesList

            ' Update the user is authenticated flag
            If output.ID > 0 Then
                output._IsAuthenticated = True
            End If
        End If

        Return output
    End Function

    ''' <summary>
    ''' When EncryptPasswords is on and the password is non-blank, the supplied password is passed
    ''' through Crypto.EncryptData before use. The DAL lookup and the cache key then both use the
    ''' converted form. A blank password is passed on unchanged.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Select], False)> _
    Public Shared Function GetUserByUserNameAndPassword(userName As String, password As String) As User
        Dim encrypt As Boolean = False
        encrypt = Utilities.GetDorvenoConfigBooleanValue("EncryptPasswords", "0")
        If (encrypt = True AndAlso password.Trim.Length > 0) Then
            password = Crypto.EncryptData(password)
        End If


        ' Optimization: Check to see if it exists in the cache first
        Dim cacheKey As String = "user_UserName" & userName & "Password" & password

        Dim output As User
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            output = DirectCast(Cache(cacheKey), User)
        Else
            ' Query for the data from the DAL
            Dim record As UserDetails = JalnoNix.SiteProvider.GeneralData.GetUserByUserNameAndPassword(userName, password)

            ' Translate the DAL results (UserDetails) into a User
            '   object instance
            output = User.GetUserFromUserDetails(record)

            ' Add it to the cache
            RSBase.CacheData(cacheKey, output)
        End If

        ' An unmatched login or password leaves output as Nothing. The role query and the
        ' authenticated flag are then skipped, and Nothing is returned.
        If Not IsNothing(output) Then
            output._IsSuperUser = False
            output._IsAdministrator = False
            output._IsPublisher = False
            output._IsScheduler = False


            ' Query for the data from the DAL
            Dim userRolesList As List(Of SecurityRole) = SecurityRole.GetAssignedRoles(output.ID)

            For Each roleRecord As SecurityRole In userRolesList
                If roleRecord.IsSuperUser Then output._IsSuperUser = True
                If roleRecord.IsAdministrator Then output._IsAdministrator = True
                If roleRecord.IsPublisher Then output._IsPublisher = True
                If roleRecord.IsScheduler Then output._IsScheduler = True
            Next

            output.Roles = userRolesList

            ' Update the user is authenticated flag
            If output.ID > 0 Then
                output._IsAuthenticated = True
            End If
        End If

        'If the trace logging is turned on 
        If Utilities.IsTraceLogOn = True Then
            ' Runs only when trace logging is on. It opens a Dorveno.Common.Log with three empty
            ' strings, writes one end marker and closes it before the result is returned.
            Dim log As New Dorveno.Common.Log("", "", "")
            log.WriteComment("Get User BLL - End")
            log.Close()
        End If

        Return output

    End Function

    ''' <summary>
    ''' Caches per role ID, so role 3 uses "usersInRole_3". The returned users have no roles loaded
    ''' and all four flags False.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Select], False)> _
   Public Shared Function GetUsersInRole(roleID As Integer) As List(Of User)

        ' Optimization: Check to see if it exists in the cache first
        Dim cacheKey As String = "usersInRole_" & roleID
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return DirectCast(Cache(cacheKey), List(Of User))
        End If

        ' Query for the data from the DAL
        Dim output As List(Of User) = User.GetUserListFromUserDetailsList(JalnoNix.SiteProvider.GeneralData.GetUsersInRole(roleID))

        ' Add it to the cache
        RSBase.CacheData(cacheKey, output)

        Return output

    End Function

    ''' <summary>
    ''' Caches the Boolean under "user_Exists_" plus the login. A boxed False is not Nothing, so a
    ''' cached "does not exist" answer is reused just like a cached True.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Select], False)> _
   Public Shared Function DoesUserExist(userLogin As String) As Boolean

        Dim output As Boolean

        ' Optimization: Check to see if it exists in the cache first
        Dim cacheKey As String = "user_Exists_" & userLogin
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            output = CBool(Cache(cacheKey))
        Else

            ' Query for the data from the DAL
            output = JalnoNix.SiteProvider.GeneralData.UserLoginExistsInDB(userLogin)

            ' Add it to the cache
            RSBase.CacheData(cacheKey, output)

        End If
        ' When EnableCaching is off, the DAL is queried on every call.
        Return output

    End Function

#End Region

#Region "Updating Overload for User"

    ''' <summary>
    ''' Copies every persisted property, Password included, into a UserDetails exactly as held on
    ''' the object and returns the DAL's affected-row count. Roles and the role flags are not part
    ''' of the record. Afterwards PurgeCacheItems is called with "user", the same start as the User
    ''' cache keys above.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Update, True)> _
    Public Shared Function UpdateUser(user As User) As Integer
        ' Create an instance of the UserDetailsRecord DAL class
        '   based on the values in the user object
        Dim record As New UserDetails(user.ID, user.UserLogin, _
                                        user.FirstName, _
                                        user.LastName, _
                                        user.Email, _
                                        user.Password, _
                                        user.WindowsUserID, _
                                        user.Active, _
                                        user.LastLogon, _
                                        user.LogonCount, _
                                        user.UserID2, _
                                        user.UserID3, _
                                        user.UserID4, _
                                        user.UserID5)


        ' Call the DAL to update the record
        Dim recordsAffected As Integer = JalnoNix.SiteProvider.GeneralData.UpdateUser(record)
        ' Purge cache items
        BizObject.PurgeCacheItems("user")
        Return recordsAffected

    End Function

    ''' <summary>
    ''' Uses the same property mapping as UpdateUser, passing user.ID as well. The return value is
    ''' whatever the DAL InsertUser gives back, followed by the same "user" purge.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertUser(user As User) As Integer
        ' Create an instance of the UserDetailsRecord DAL class
        '   based on the values in the user object
        Dim record As New UserDetails(user.ID, user.UserLogin, _
                                        user.FirstName, _
                                        user.LastName, _
                                        user.Email, _
                                        user.Password, _
                                        user.WindowsUserID, _
                                        user.Active, _
                                        user.LastLogon, _
                                        user.LogonCount, _
                                        user.UserID2, _
                                        user.UserID3, _
                                        user.UserID4, _
                                        user.UserID5)


        ' Call the DAL to insert the record
        Dim recordsAffected As Integer = JalnoNix.SiteProvider.GeneralData.InsertUser(record)
        ' Purge cache items
        BizObject.PurgeCacheItems("user")
        Return recordsAffected

    End Function

    ''' <summary>
    ''' Loads the user first because LoggedInUsers is cleared by login name, not by ID. If no user
    ''' has that ID, it returns False before anything is deleted. All dependent rows are removed
    ''' before the DAL deletes the user row itself, and the DAL's result is returned.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Delete], True)> _
    Public Shared Function DeleteUserByID(ID As Integer) As Boolean

        ' Get the UserLogin so that we can delete logged in user


        Dim deletedUser As User
        Dim loginName As String


        ' GetUserByID may return a cached instance, and it also re-queries the user's roles before
        ' the deletions begin.
        deletedUser = User.GetUserByID(ID)
        If IsNothing(deletedUser) Then Return False
        loginName = deletedUser.UserLogin

        'delete all references to the user firsts
        DocumentFavorite.DeleteDocumentFavoriteByUserID(ID)

        ' DocumentUsage and RestrictedReports rows are removed by direct statements keyed on the
        ' integer UserID. No helper class is used for those two tables here.
        GeneralSQL.ExecuteNonQuery("DELETE FROM DocumentUsage WHERE UserID = " & ID)

        LoggedInUsers.DeleteLoggedInUserByUserName(loginName)

        GeneralSQL.ExecuteNonQuery("DELETE FROM RestrictedReports WHERE UserID = " & ID)

        TrustedUsers.DeleteTrustedUserByUserID(ID)
        UserDocumentSecurity.DeleteUserDocumentSecurityByUserID(ID)
        UserFolderSecurity.DeleteUserFolderSecurityByUserID(ID)
        UserOption.DeleteUserOptionByUserID(ID)
        ' UserRoles is cleared from both sides: rows deleted by user ID and rows deleted by
        ' assigned user ID.
        UserRoles.DeleteUserRoleByUserID(ID)
        UserRoles.DeleteUserRoleByAssignedUserID(ID)

        ' Call the DAL to delete the record
        Dim deleteOK As Boolean = JalnoNix.SiteProvider.GeneralData.DeleteUserByID(ID)
        ' Purge cache items
        BizObject.PurgeCacheItems("user")
        Return deleteOK

    End Function

    ''' <summary>
    ''' Forwards straight to the DAL, with no caching.
    ''' </summary>
    Public Shared Function IsWindowsIntegratedSecurityOn(UserLogin As String) As Boolean
        Return JalnoNix.SiteProvider.GeneralData.IsWindowsIntegratedSecurityOn(UserLogin)

    End Function

    ''' <summary>
    ''' The DAL sets the last-logon value itself. The purge uses "user_ID" plus this ID rather than
    ''' the whole "user" prefix that UpdateUser passes.
    ''' </summary>
    Public Shared Function UpdateUserLastLogon(UserID As Integer) As Integer
        ' Call the DAL to update the record
        Dim recordsAffected As Integer = JalnoNix.SiteProvider.GeneralData.UpdateUserLastLogon(UserID)
        ' Purge cache items
        BizObject.PurgeCacheItems("user_ID" & UserID)
        Return recordsAffected
    End Function

    ''' <summary>
    ''' Same as the overload above, except the caller supplies the lastLogin time written to the
    ''' DAL.
    ''' </summary>
    Public Shared Function UpdateUserLastLogon(UserID As Integer, lastLogin As DateTime) As Integer
        ' Call the DAL to update the record
        Dim recordsAffected As Integer = JalnoNix.SiteProvider.GeneralData.UpdateUserLastLogon(UserID, lastLogin)
        ' Purge cache items
        BizObject.PurgeCacheItems("user_ID" & UserID)
        Return recordsAffected
    End Function

    ''' <summary>
    ''' The count is written exactly as given, so the caller must compute the new total, for example
    ''' LogonCount + 1.
    ''' </summary>
    Public Shared Function UpdateUserLogonCount(UserID As Integer, count As Integer) As Integer
        ' Call the DAL to update the record
        Dim recordsAffected As Integer = JalnoNix.SiteProvider.GeneralData.UpdateUserLogonCount(UserID, count)
        ' Purge cache items
        BizObject.PurgeCacheItems("user_ID" & UserID)
        Return recordsAffected
    End Function

    ''' <summary>
    ''' Note the argument order: password first, then user ID. The value goes to the DAL unchanged,
    ''' and all "user" cache items are purged afterwards.
    ''' </summary>
    Public Shared Function UpdatePassword(Password As String, UserID As Integer) As Integer
        ' Call the DAL to update the record
        Dim recordsAffected As Integer = JalnoNix.SiteProvider.GeneralData.UpdatePassword(Password, UserID)
        ' Purge cache items
        BizObject.PurgeCacheItems("user")
        Return recordsAffected
    End Function

#End Region



End Class
#End Region

#Region "UserDocumentSecurity Class"
''' <summary>
''' Each instance pairs a UserID with a ReportID. ModifiedBy and ModifiedDate are members inherited
''' from RSBase.
''' </summary>
<DataObject()> _
Public Class UserDocumentSecurity
    Inherits RSBase

#Region "Public Propeties"

#Region "UserDocumentSecurity Properties"
    Private _UserID As Integer
    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(value As Integer)
            _UserID = value
        End Set
    End Property

    Private _ReportID As Integer
    Public Property ReportID() As Integer
        Get
            Return _ReportID
        End Get
        Set(value As Integer)
            _ReportID = value
        End Set
    End Property

#End Region

#End Region

#Region "UserDocumentSecurity Constructors"
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Sets the pair and the inherited audit fields. This is the only constructor that fills
    ''' ModifiedBy and ModifiedDate.
    ''' </summary>
    Public Sub New(UserID As Integer, _
                   ReportID As Integer, _
                   ModifiedBy As String, _
                   ModifiedDate As DateTime)

        ' Set the properties

        Me.UserID = UserID
        Me.ReportID = ReportID

        Me.ModifiedBy = ModifiedBy
        Me.ModifiedDate = ModifiedDate
    End Sub
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Returns Nothing for a Nothing record. Otherwise it copies the four fields into a new
    ''' instance.
    ''' </summary>
    Private Shared Function _
        GetUserDocumentSecurityFromUserDocumentSecurityDetails(record As UserDocumentSecurityDetails _
              ) As UserDocumentSecurity

        ' Validate input
        If IsNothing(record) Then
            Return Nothing
        End If

        Return New UserDocumentSecurity(record.UserID, record.ReportID, record.ModifiedBy(), record.ModifiedDate())

    End Function

    ''' <summary>
    ''' Converts rows one-to-one and in order. A Nothing row yields a Nothing entry.
    ''' </summary>
    Private Shared Function GetUserDocumentSecurityListFromUserDocumentSecurityDetailsList(recordset As List(Of UserDocumentSecurityDetails)) As List(Of UserDocumentSecurity)
        Dim output As New List(Of UserDocumentSecurity)

        For Each record As UserDocumentSecurityDetails In recordset
            output.Add(UserDocumentSecurity.GetUserDocumentSecurityFromUserDocumentSecurityDetails(record))
        Next

        Return output
    End Function

#End Region


#Region "Get UserDocumentSecurity"

    ''' <summary>
    ''' Caches per user, so user 5 uses "userDocumentSecurity_User5". The insert and delete methods
    ''' below pass that same string to PurgeCacheItems.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Select], True)> _
    Public Shared Function GetUserDocumentSecurityByUserID(userID As Integer) As List(Of UserDocumentSecurity)

        ' Optimization: Check to see if it exists in the cache first
        Dim cacheKey As String = "userDocumentSecurity_User" & userID.ToString()
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return DirectCast(Cache(cacheKey), List(Of UserDocumentSecurity))
        End If

        ' Query for the data from the DAL
        Dim output As List(Of UserDocumentSecurity) = UserDocumentSecurity.GetUserDocumentSecurityListFromUserDocumentSecurityDetailsList(JalnoNix.SiteProvider.GeneralData.GetUserDocumentSecurityByUserID(userID))

        ' Add it to the cache
        RSBase.CacheData(cacheKey, output)

        Return output

    End Function

    ''' <summary>
    ''' Returns the raw DataSet rather than objects. Its key is "userDocumentSecurity_User5DS" for
    ''' user 5, which begins with the same string the insert and delete methods purge.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Select], False)> _
    Public Shared Function GetUserDocumentSecurityDS(userID As Integer) As DataSet

        ' Optimization: Check to see if it exists in the cache first
        Dim cacheKey As String = "userDocumentSecurity_User" & userID & "DS"
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return DirectCast(Cache(cacheKey), DataSet)
        End If

        ' Query for the data from the DAL
        Dim ds As DataSet = JalnoNix.SiteProvider.GeneralData.GetUserDocumentSecurityDS(userID)

        ' Add it to the cache
        RSBase.CacheData(cacheKey, ds)

        Return ds

    End Function

    ''' <summary>
    ''' Takes reportID first but passes userID first to the DAL. The key is built from both, for
    ''' example "userDocumentSecurity_User5_Report9". A cached False is reused just like a True,
    ''' because a boxed False is not Nothing.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Select], False)> _
    Public Shared Function IsUserAuthorizedToDocument(reportID As Integer, userID As Integer) As Boolean
        Dim auth As Boolean = False

        ' Optimization: Check to see if it exists in the cache first
        Dim cacheKey As String = "userDocumentSecurity_User" & userID.ToString() & "_Report" & reportID.ToString()
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CBool(Cache(cacheKey))
        End If

        auth = JalnoNix.SiteProvider.GeneralData.IsUserAuthorizedToDocument(userID, reportID)

        ' Add it to the cache
        RSBase.CacheData(cacheKey, auth)

        Return auth
    End Function

#End Region

#Region "Insert Overload UserDocumentSecurity"
    ''' <summary>
    ''' Stamps the record with userName as the modifier and the current local time from Now. It
    ''' returns the DAL's insert result, then purges that user's document-security keys.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
   Public Shared Function InsertUserDocumentSecurity(userID As Integer, reportID As Integer, userName As String) As Integer
        ' Create an instance of the UserDocumentSecurityDetails DAL class
        '   based on the values passed in
        Dim record As New JalnoNix.UserDocumentSecurityDetails(userID, reportID, userName, Now)

        ' Call the DAL to insert the record
        Dim newID As Integer = JalnoNix.SiteProvider.GeneralData.InsertUserDocumentSecurity(record)

        ' Purge cache items
        BizObject.PurgeCacheItems("userDocumentSecurity_User" & userID.ToString())

        Return newID

    End Function
#End Region

#Region "Delete Overload UserDocumentSecurity"
    ''' <summary>
    ''' Removes one user-report pair and purges only that user's keys.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Delete], True)> _
   Public Shared Function DeleteUserDocumentSecurityByUserIDAndReportID(userID As Integer, reportID As Integer) As Boolean
        ' Call the DAL to delete the record
        Dim deleteOK As Boolean = JalnoNix.SiteProvider.GeneralData.DeleteUserDocumentSecurityByUserIDAndReportID( _
                                        userID, reportID)
        ' Purge cache items
        BizObject.PurgeCacheItems("userDocumentSecurity_User" & userID.ToString())
        Return deleteOK

    End Function

    ''' <summary>
    ''' Removes every report entry for the user. UserDeletion calls this before deleting the user
    ''' row.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Delete], False)> _
   Public Shared Function DeleteUserDocumentSecurityByUserID(userID As Integer) As Boolean
        ' Call the DAL to delete the records
        Dim deleteOK As Boolean = JalnoNix.SiteProvider.GeneralData.DeleteUserDocumentSecurityByUserID( _
                                        userID)
        ' Purge cache items
        BizObject.PurgeCacheItems("userDocumentSecurity_User" & userID.ToString())
        Return deleteOK

    End Function

    ''' <summary>
    ''' Rows for any number of users can be removed here, so the purge uses the broader
    ''' "userDocumentSecurity" start instead of one user's key.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.[Delete], False)> _
   Public Shared Function DeleteUserDocumentSecurityByReportID(reportID As Integer) As Boolean
        ' Call the DAL to delete the records
        Dim deleteOK As Boolean = JalnoNix.SiteProvider.GeneralData.DeleteUserDocumentSecurityByReportID( _
                                        reportID)
        ' Purge cache items
        BizObject.PurgeCacheItems("userDocumentSecurity")
        Return deleteOK

    End Function

#End Region

End Class

#End Region
