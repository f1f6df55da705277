' Maps user IDs from a trusted system onto local user IDs (DorvenoUserID) and exposes those
' mappings through shared DataObject methods. Storage goes through
' JalnoNix.SiteProvider.GeneralData, with TrustedUserDetails records converted into TrustedUsers
' instances. Lookups by system, and by system plus external ID, are cached under keys that all
' begin with "trustedUsers", and every insert, update and delete purges "trustedUsers". Reading
' DorvenoUserLogin resolves the local login through User.GetUserByID, and when that user no longer
' exists it deletes the mapping rows for that user ID.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel


'-- Class to manage trusted users that log in from a trusted system.
'--	This facitiliates the single sign on from a key partners' properiatary system
'--	back into Dorveno
' ----------------------------------------------------------------------------------------
<DataObject()> _
Public Class TrustedUsers
    Inherits RSBase

#Region " Properties "
    ''' <summary>
    ''' The fields start as empty strings and 0, so an instance built with New() never returns
    ''' Nothing from these properties unless Nothing is assigned.
    ''' </summary>
    Private _SystemName As String = ""
    Public Property SystemName() As String
        Get
            Return _SystemName
        End Get
        Set(ByVal value As String)
            _SystemName = value
        End Set
    End Property


    Private _TrustedSystemUserID As String = ""
    Public Property TrustedSystemUserID() As String
        Get
            Return _TrustedSystemUserID
        End Get
        Set(ByVal value As String)
            _TrustedSystemUserID = value
        End Set
    End Property


    ''' <summary>
    ''' This is the local user ID that DorvenoUserLogin passes to User.GetUserByID.
    ''' </summary>
    Private _DorvenoUserID As Integer = 0
    Public Property DorvenoUserID() As Integer
        Get
            Return _DorvenoUserID
        End Get
        Set(ByVal value As Integer)
            _DorvenoUserID = value
        End Set
    End Property

    Public ReadOnly Property DorvenoUserLogin() As String
        Get
            Dim retVal As String = Nothing

            ' Each read of this property calls User.GetUserByID. Binding it in a grid therefore
            ' triggers one lookup per row read.
            Dim rsUser As User = User.GetUserByID(DorvenoUserID)

            '-- SEVERE: If the corresponding Dorveno user has been removed
            '--   remove the trusted user record
            If rsUser Is Nothing Then
                ' Deletes every trusted-user row for this DorvenoUserID, not just this instance's
                ' row, and purges the trusted-user caches. The property then returns Nothing, so
                ' merely reading it can remove stored data.
                DeleteTrustedUserByUserID(DorvenoUserID)
            Else
                retVal = rsUser.UserLogin
            End If

            Return retVal
        End Get
    End Property
#End Region

#Region " Constructors "
    ' ----------------------------------------------------------------------------------------
    Public Sub New()

    End Sub

    ' ----------------------------------------------------------------------------------------
    Public Sub New(ByVal ID As Integer, _
                   ByVal systemName As String, _
                   ByVal trustedSystemUserID As String, _
                   ByVal userID As Integer, _
                   ByVal AddedBy As String, _
                   ByVal AddedDate As DateTime, _
                   ByVal ModifiedBy As String, _
                   ByVal ModifiedDate As DateTime)
        ' The userID argument is stored in DorvenoUserID. ID and the audit fields are inherited
        ' from RSBase.
        Me.ID = ID
        Me.SystemName = systemName
        Me.TrustedSystemUserID = trustedSystemUserID
        Me.DorvenoUserID = userID
        Me.AddedBy = AddedBy
        Me.AddedDate = AddedDate
        Me.ModifiedBy = ModifiedBy
        Me.ModifiedDate = ModifiedDate
    End Sub
#End Region


    ' ----------------------------------------------------------------------------------------
    Private Shared Function GetTrustedUsersFromTrustedUsersDetails(ByVal record As JalnoNix.TrustedUserDetails) As TrustedUsers
        ' When the provider returns Nothing for a single lookup, the result passes through here as
        ' Nothing.
        If IsNothing(record) Then
            Return Nothing
        End If

        Return New TrustedUsers(record.ID, _
                                record.SystemName, _
                                record.TrustedSystemUserID, _
                                record.UserID, _
                                record.AddedBy, _
                                record.AddedDate, _
                                record.ModifiedBy, _
                                record.ModifiedDate)
    End Function

    ' ----------------------------------------------------------------------------------------
    Private Shared Function GetTrustedUsersListFromTrustedUsersDetailsList(ByVal recordset As List(Of JalnoNix.TrustedUserDetails)) As List(Of TrustedUsers)
        Dim bizObjectList As New List(Of TrustedUsers)
        For Each record As JalnoNix.TrustedUserDetails In recordset
            ' A Nothing record in the recordset becomes a Nothing entry in the list rather than
            ' being skipped.
            bizObjectList.Add(GetTrustedUsersFromTrustedUsersDetails(record))
        Next
        Return bizObjectList

    End Function
#Region " Select Methods "
    ' ----------------------------------------------------------------------------------------
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetTrustedUsers(ByVal systemName As String) As List(Of TrustedUsers)
        ' With systemName "X" the key is "trustedUsers_X". A Nothing systemName yields
        ' "trustedUsers_", because & treats Nothing as an empty string.
        Dim cacheKey As String = "trustedUsers_" & systemName

        ' The cache is used only when caching is enabled and the key holds a value. Otherwise the
        ' users of this system are loaded from the provider and mapped.
        If Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), List(Of TrustedUsers))
        Else
            Dim recordset As List(Of JalnoNix.TrustedUserDetails) = JalnoNix.SiteProvider.GeneralData.GetTrustedUsersBySystemName(systemName)
            Dim bizObjectList As List(Of TrustedUsers) = GetTrustedUsersListFromTrustedUsersDetailsList(recordset)

            CacheData(cacheKey, bizObjectList)

            Return bizObjectList
        End If
    End Function

    ' ----------------------------------------------------------------------------------------
    <DataObjectMethod(DataObjectMethodType.Select, False)> _
    Public Shared Function GetTrustedUserBySystemNameTrustedSystemUserID(ByVal SystemName As String, _
                                                                         ByVal trustedSystemUserID As String) As TrustedUsers
        ' Keyed by both values: system "X" and external ID "42" give "trustedUsers_X-42". This key
        ' still begins with "trustedUsers", so the shared purges clear it.
        Dim cacheKey As String = "trustedUsers_" & SystemName & "-" & trustedSystemUserID

        If Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), TrustedUsers)
        Else
            Dim record As JalnoNix.TrustedUserDetails = JalnoNix.SiteProvider.GeneralData.GetTrustedUserBySystemNameTrustedSystemUserID(SystemName, trustedSystemUserID)
            Dim bizObject As TrustedUsers = GetTrustedUsersFromTrustedUsersDetails(record)

            ' A Nothing result is still passed to CacheData. The IsNothing check above treats it
            ' as a miss, so a lookup that found no match reaches the provider again on every call.
            CacheData(cacheKey, bizObject)

            Return bizObject
        End If
    End Function
#End Region

#Region " Insert Methods "
    ' ----------------------------------------------------------------------------------------
    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertTrustedUser(ByVal SystemName As String, _
                                             ByVal TrustedSystemUserID As String, _
                                             ByVal DorvenoUserID As Integer) As Integer

        ' The record carries ID 0, empty AddedBy and ModifiedBy, and Now() in both date fields.
        ' Only the three arguments come from the caller.
        Dim record As JalnoNix.TrustedUserDetails = New JalnoNix.TrustedUserDetails(0, SystemName, TrustedSystemUserID, DorvenoUserID, "", Now(), "", Now())

        Dim retVal As Integer

        retVal = JalnoNix.SiteProvider.GeneralData.InsertTrustedUser(record)


        ' Purges "trustedUsers", the beginning shared by both key forms built by the select
        ' methods.
        PurgeCacheItems("trustedUsers")

        Return retVal

    End Function
#End Region

#Region " Update Methods "
    ' ----------------------------------------------------------------------------------------
    <DataObjectMethod(DataObjectMethodType.Update, False)> _
    Public Shared Function UpdateTrustedUserFromGrid(ByVal ID As Integer, _
                                                     ByVal DorvenoUserID As Integer, _
                                                     ByVal TrustedSystemUserID As String) As Boolean

        ' SystemName is sent as an empty string, so ID is the only identifying value in the
        ' record. DorvenoUserID and TrustedSystemUserID carry the new values.
        Dim record As JalnoNix.TrustedUserDetails = New JalnoNix.TrustedUserDetails(ID, "", TrustedSystemUserID, DorvenoUserID, "", Now(), "", Now())

        Dim retVal As Boolean

        retVal = JalnoNix.SiteProvider.GeneralData.UpdateTrustedUser(record)

        PurgeCacheItems("trustedUsers")

        Return retVal

    End Function
#End Region


#Region " Delete Methods "
    ' ----------------------------------------------------------------------------------------
    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteTrustedUserByID(ByVal ID As Integer) As Boolean
        ' Nothing assigned to a Boolean is False, so retVal starts as False before the provider
        ' result replaces it.
        Dim retVal As Boolean = Nothing

        retVal = JalnoNix.SiteProvider.GeneralData.DeleteTrustedUserByID(ID)

        ' Each delete purges the same "trustedUsers" caches, whichever column the row was selected
        ' by.
        PurgeCacheItems("trustedUsers")

        Return retVal
    End Function

    ' ----------------------------------------------------------------------------------------
    <DataObjectMethod(DataObjectMethodType.Delete, False)> _
    Public Shared Function DeleteTrustedUserByUserID(ByVal userID As Integer) As Boolean
        Dim retVal As Boolean = Nothing

        ' Also called from DorvenoUserLogin. Removes rows for this local user ID whatever system
        ' they belong to.
        retVal = JalnoNix.SiteProvider.GeneralData.DeleteTrustedUserByUserID(userID)

        PurgeCacheItems("trustedUsers")

        Return retVal
    End Function

    ' ----------------------------------------------------------------------------------------
    <DataObjectMethod(DataObjectMethodType.Delete, False)> _
    Public Shared Function DeleteTrustedUserBySystemName(ByVal systemName As String) As Boolean
        Dim retVal As Boolean = Nothing

        ' TrustedSystems.DeleteTrustedSystemBySystemName makes this same provider call directly
        ' rather than through this method.
        retVal = JalnoNix.SiteProvider.GeneralData.DeleteTrustedUserBySystemName(systemName)

        PurgeCacheItems("trustedUsers")

        Return retVal
    End Function
#End Region

    ' ----------------------------------------------------------------------------------------
    Public Shared Function DoesTrustedUserExists(ByVal systemName As String, ByVal trustedSystemUserID As String) As Boolean

        ' Bypasses the cache and asks the provider whether a mapping exists for this system and
        ' external ID.
        Return JalnoNix.SiteProvider.GeneralData.DoesTrustedUserExist(systemName, trustedSystemUserID)

    End Function

    ' ----------------------------------------------------------------------------------------
    Public Shared Function DoesTrustedUserExists(ByVal systemName As String, ByVal trustedSystemUserID As String, userID As Integer) As Boolean

        ' This overload also passes the local user ID to the provider check, which decides how the
        ' three values are matched.
        Return JalnoNix.SiteProvider.GeneralData.DoesTrustedUserExist(systemName, trustedSystemUserID, userID)

    End Function


End Class
