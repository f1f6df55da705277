' Manages trusted systems, each a SystemName paired with a ReturnURL, through shared DataObject
' methods for select, insert, update and delete. Every method stores and reads data through
' JalnoNix.SiteProvider.GeneralData, and returned TrustedSystemDetails records are mapped into
' TrustedSystems instances. The full list is cached under the key "trustedSystems", and each write
' purges that key so the next GetTrustedSystems call reloads from the provider. Deleting a system
' first deletes its trusted users, so it also purges "trustedUsers", which is the beginning of
' every cache key the TrustedUsers class builds.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel

'-- Class to manage connection to trusted system between Dorveno and key partners.
'--	A trusted system is the connection made for a partner to support single sign on.
' ----------------------------------------------------------------------------------------
<DataObject()> _
Public Class TrustedSystems
    Inherits RSBase

#Region " Properties "
    ''' <summary>
    ''' Neither field here has an initializer, so both properties return Nothing on an instance
    ''' built with New() until they are set.
    ''' </summary>
    Private _SystemName As String
    Public Property SystemName() As String
        Get
            Return _SystemName
        End Get
        Set(ByVal value As String)
            _SystemName = value
        End Set
    End Property


    Private _ReturnURL As String
    Public Property ReturnURL() As String
        Get
            Return _ReturnURL
        End Get
        Set(ByVal value As String)
            _ReturnURL = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the relative link to the trusted-users page for this system, for example
    ''' "TrustedUsers.aspx?SystemName=X" for a system named X. SystemName is appended URL-encoded
    ''' as stored, and a Nothing SystemName leaves the parameter with no value.
    ''' </summary>
    Public ReadOnly Property TrustedUsersHref() As String
        Get
            Dim builder As New System.Text.StringBuilder
            builder.Append("TrustedUsers.aspx?SystemName=")
            ' If(Me.SystemName, "") turns a Nothing SystemName into an empty string before
            ' escaping.
            builder.Append(System.Uri.EscapeDataString(If(Me.SystemName, "")))
            Return builder.ToString()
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
                   ByVal returnURL As String, _
                   ByVal addedBy As String, _
                   ByVal addedDate As DateTime, _
                   ByVal modifiedBy As String, _
                   ByVal modifiedDate As DateTime)
        ' ID and the four audit fields are members inherited from RSBase. This constructor only
        ' copies values and does no lookups or validation.
        Me.ID = ID
        Me.SystemName = systemName
        Me.ReturnURL = returnURL
        Me.AddedBy = addedBy
        Me.AddedDate = addedDate
        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate
    End Sub
#End Region


    ' ----------------------------------------------------------------------------------------
    Private Shared Function GetTrustedSystemsFromTrustedSystemsDetails(ByVal record As JalnoNix.TrustedSystemDetails) As TrustedSystems
        ' A Nothing record maps to Nothing instead of throwing, so callers must check the result.
        If IsNothing(record) Then
            Return Nothing
        End If
        Return New TrustedSystems(record.ID, record.SystemName, record.ReturnURL, record.AddedBy, record.AddedDate, record.ModifiedBy, record.ModifiedDate)
    End Function

    ' ----------------------------------------------------------------------------------------
    Private Shared Function GetTrustedSystemsListFromTrustedSystemsDetailsList(ByVal recordset As List(Of JalnoNix.TrustedSystemDetails)) As List(Of TrustedSystems)
        Dim bizObjectList As New List(Of TrustedSystems)
        ' Records are mapped in order. A Nothing entry in the recordset becomes a Nothing entry in
        ' the result rather than being skipped.
        For Each record As JalnoNix.TrustedSystemDetails In recordset
            bizObjectList.Add(GetTrustedSystemsFromTrustedSystemsDetails(record))
        Next
        Return bizObjectList

    End Function

#Region " Select Methods "
    ' ----------------------------------------------------------------------------------------
    <DataObjectMethod(DataObjectMethodType.Select, True)> _
    Public Shared Function GetTrustedSystems() As List(Of TrustedSystems)
        Dim cacheKey As String = "trustedSystems"

        ' The cache is read only when caching is enabled and an entry exists. In every other case
        ' the list is loaded from the provider, whether caching is off or the key is simply
        ' absent.
        If Settings.Report.EnableCaching AndAlso Not IsNothing(Cache(cacheKey)) Then
            Return CType(Cache(cacheKey), List(Of TrustedSystems))
        Else
            Dim recordset As List(Of JalnoNix.TrustedSystemDetails) = JalnoNix.SiteProvider.GeneralData.GetTrustedSystems()
            Dim bizObjectList As List(Of TrustedSystems) = GetTrustedSystemsListFromTrustedSystemsDetailsList(recordset)

            ' The fresh list goes to CacheData even when EnableCaching is off. A later cache hit
            ' returns what was stored here, cast back to List(Of TrustedSystems).
            CacheData(cacheKey, bizObjectList)

            Return bizObjectList
        End If
    End Function
#End Region

#Region " Delete Methods "
    ' ----------------------------------------------------------------------------------------
    <DataObjectMethod(DataObjectMethodType.Delete, True)> _
    Public Shared Function DeleteTrustedSystemBySystemName(ByVal systemName As String) As Boolean
        '-- Remove all trusted users
        JalnoNix.SiteProvider.GeneralData.DeleteTrustedUserBySystemName(systemName)

        '-- Remove all the trusted system
        Dim retVal As Boolean

        ' Trusted users are removed before their system, and the result of that first call is
        ' discarded. The returned value therefore reflects only the system deletion.
        retVal = JalnoNix.SiteProvider.GeneralData.DeleteTrustedSystemBySystemName(systemName)

        ' Both caches are purged because this system's users were deleted as well. "trustedUsers"
        ' is the beginning of every key TrustedUsers builds, such as "trustedUsers_X" for system
        ' X.
        PurgeCacheItems("trustedSystems")
        PurgeCacheItems("trustedUsers")

        Return retVal
    End Function
#End Region

#Region " Insert Methods "
    ' ----------------------------------------------------------------------------------------
    <DataObjectMethod(DataObjectMethodType.Insert, True)> _
    Public Shared Function InsertTrustedSystem(ByVal systemName As String, _
                                               ByVal returnURL As String) As Integer
        Dim record As JalnoNix.TrustedSystemDetails

        ' The record carries ID 0, empty AddedBy and ModifiedBy, and the current local time in
        ' both date fields. Only systemName and returnURL come from the caller.
        record = New JalnoNix.TrustedSystemDetails(0, _
                                                          systemName, _
                                                          returnURL, _
                                                          "", _
                                                          Now(), _
                                                          "", _
                                                          Now())

        Dim retVal As Integer

        ' The provider's Integer result is returned unchanged.
        retVal = JalnoNix.SiteProvider.GeneralData.InsertTrustedSystem(record)


        ' Purging after the write makes the next GetTrustedSystems call reload, so the new row
        ' shows up even with caching on.
        PurgeCacheItems("trustedSystems")

        Return retVal
    End Function
#End Region

#Region " Update Methods"
    ' ----------------------------------------------------------------------------------------
    <DataObjectMethod(DataObjectMethodType.Update, True)>
    Public Shared Function UpdateTrustedSystem(ByVal systemName As String, ByVal returnURL As String) As Boolean
        Dim record As JalnoNix.TrustedSystemDetails

        ' As with insert, the record carries ID 0 and fresh timestamps. systemName and returnURL
        ' are the only caller-supplied values sent to the provider.
        record = New JalnoNix.TrustedSystemDetails(0, _
                                                          systemName, _
                                                          returnURL, _
                                                          "", _
                                                          Now(), _
                                                          "", _
                                                          Now())

        Dim retVal As Boolean

        retVal = JalnoNix.SiteProvider.GeneralData.UpdateTrustedSystem(record)


        ' Only the systems list is purged. The trusted-user caches are not touched by an update.
        PurgeCacheItems("trustedSystems")

        Return retVal
    End Function
#End Region

    ' ----------------------------------------------------------------------------------------
    Public Shared Function DoesTrustedSystemExists(ByVal systemName As String) As Boolean

        ' Reads the provider directly and bypasses the cache.
        Return JalnoNix.SiteProvider.GeneralData.DoesTrustedSystemExist(systemName)

    End Function

End Class
