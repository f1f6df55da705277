' Maps login-session records between callers and SiteProvider.GeneralData. Each LoggedInUsers
' carries a session ID, a user ID and a start time, and is built from the LoggedInUsersDetails
' rows that the provider returns. GetLoggedInUsers reads the whole set through the RSBase cache
' under one key when Settings.Report.EnableCaching is on. The insert and delete methods write
' through the provider and then call PurgeCacheItems. IsLoggedIn skips the cache and asks the
' provider on every call.
Imports System.Collections.Generic
Imports System.ComponentModel

Imports JalnoNix

#Region "LoggedInUsers"

''' <summary>
''' Represents a LoggedInUsers
''' </summary>
<DataObject()>
Public Class LoggedInUsers
    Inherits RSBase
    '
#Region "Variables and Properties"

    Private _SessionID As String = ""
    Public Property SessionID() As String
        Get
            Return _SessionID
        End Get
        Set(ByVal value As String)
            _SessionID = value
        End Set
    End Property

    Private _UserID As String = ""
    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = value
        End Set
    End Property

    ''' <summary>
    ''' Stays at DateTime's default until set. Rows read back get it from the stored record, and
    ''' InsertLoggedInUser stamps new rows with the server clock (Now) rather than taking a value
    ''' from the caller.
    ''' </summary>
    Private _StartDate As DateTime
    Public Property StartDate() As DateTime
        Get
            Return _StartDate
        End Get
        Set(ByVal value As DateTime)
            _StartDate = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal sessionID As String, ByVal userID As String, ByVal startDate As DateTime)
        Me.SessionID = sessionID
        Me.UserID = userID
        Me.StartDate = startDate
    End Sub

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Returns a LoggedInUsers object filled with the data taken from the LoggedInUsers
    ''' </summary>
    Private Shared Function _
        GetLoggedInUsersFromLoggedInUsersDetails(ByVal record As LoggedInUsersDetails) As LoggedInUsers

        ' A missing record maps to Nothing rather than to an empty object, so the list helper
        ' below passes any Nothing entries through into its result.
        If IsNothing(record) Then
            Return Nothing
        Else
            Return New LoggedInUsers(
                record.SessionID,
                record.UserID,
                record.StartDate)
        End If
    End Function

    ''' <summary>
    ''' Returns a list of LoggedInUsers objects filled with the data taken from the LoggedInUsers
    ''' </summary>
    Private Shared Function _
        GetLoggedInUsersListFromLoggedInUsersDetailsList(ByVal recordset As List(Of LoggedInUsersDetails)) _
        As List(Of LoggedInUsers)
        '
        Dim results As New List(Of LoggedInUsers)
        ' The recordset must not be Nothing, or For Each throws. An empty recordset gives an empty
        ' list.
        For Each r As LoggedInUsersDetails In recordset
            results.Add(GetLoggedInUsersFromLoggedInUsersDetails(r))
        Next r

        Return results
    End Function

    ''' <summary>
    ''' Returns a collection of LoggedInUsers objects.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Select, True)>
    Public Shared Function GetLoggedInUsers() As List(Of LoggedInUsers)
        '
        Dim cacheKey As String = "loggedInUsers"
        '
        If Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            ' Reached only when caching is on and the entry is present. A cached Nothing counts as
            ' a miss, so an absent result falls through to the provider every time.
            Return DirectCast(Cache(cacheKey), List(Of LoggedInUsers))
        Else
            Dim results As List(Of LoggedInUsers) =
                    GetLoggedInUsersListFromLoggedInUsersDetailsList(SiteProvider.GeneralData.GetLoggedInUsers())

            ' The fresh list goes to CacheData even when caching is switched off. What happens to
            ' it then is decided in RSBase.
            CacheData(cacheKey, results)

            Return results
        End If
    End Function

    ''' <summary>
    ''' Inserts a LoggedInUsers to the rs.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Insert, True)>
    Public Shared Function InsertLoggedInUser(ByVal sessionID As String, ByVal userID As String) As Integer
        '
        Dim result As Integer = SiteProvider.GeneralData.InsertLoggedInUser(sessionID, userID, Now)
        '
        PurgeCacheItems("loggedInUsers")
        '
        Return result
    End Function

    ''' <summary>
    ''' Deletes a LoggedInUsers from the rs.
    ''' </summary>
    <DataObjectMethod(DataObjectMethodType.Delete, True)>
    Public Shared Function DeleteLoggedInUserBySessionID(ByVal sessionID As String) As Boolean
        ' The provider's Boolean is returned as it is. The purge after it runs whether or not the
        ' delete reported success.
        Dim result As Boolean = SiteProvider.GeneralData.DeleteLoggedInUserBySessionID(sessionID)

        PurgeCacheItems("loggedInUser")

        Return result
    End Function

    <DataObjectMethod(DataObjectMethodType.Delete, False)>
    Public Shared Function DeleteLoggedInUserByUserName(ByVal userName As String) As Boolean
        Dim result As Boolean = SiteProvider.GeneralData.DeleteLoggedInUserByUserName(userName)

        PurgeCacheItems("loggedInUser")

        Return result
    End Function

    <DataObjectMethod(DataObjectMethodType.Delete, False)>
    Public Shared Function DeleteLoggedInUsersByDate(ByVal loginDate As Date) As Boolean
        Dim result As Boolean = SiteProvider.GeneralData.DeleteLoggedInUsersByDate(loginDate)

        PurgeCacheItems("loggedInUser")

        Return result
    End Function


    ''' <summary>
    ''' Unlike GetLoggedInUsers, this check never consults the cache, so it reflects the store at
    ''' the moment of the call.
    ''' </summary>
    Public Shared Function IsLoggedIn(ByVal sessionID As String) As Boolean
        Return SiteProvider.GeneralData.IsLoggedIn(sessionID)
    End Function

#End Region

End Class

#End Region
