Imports System.Web.Caching

''' <summary>
''' Base class for the business objects. It holds the shared ID and audit fields plus the
''' caching helpers they all use.
''' </summary>
Public MustInherit Class RSBase
    Inherits BizObject

#Region "Private Members"
    Private _id As Integer = 0
    Private _addedBy As String = ""
    ''' <summary>
    ''' Defaults to construction time in local time, so an object built without dates carries
    ''' the moment it was created.
    ''' </summary>
    Private _addedDate As DateTime = Date.Now

    Private _modifiedBy As String = ""
    Private _modifiedDate As DateTime = Date.Now

#End Region

#Region "Public Methods"
    Protected Sub New()
    End Sub

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Marks ID as primary key and identity, not nullable, for data-bound controls.
    ''' </summary>
    <System.ComponentModel.DataObjectFieldAttribute(True, True, False)>
    Public Property ID() As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property

    ''' <summary>
    ''' The username responsible for creating the record.
    ''' </summary>
    <System.ComponentModel.DataObjectFieldAttribute(False, False, False, 250)>
    Public Property AddedBy() As String
        Get
            Return _addedBy
        End Get
        Set(ByVal value As String)
            _addedBy = value
        End Set
    End Property

    ''' <summary>
    ''' The date and time the record was created, in the site's local time.  
    ''' </summary>
    <System.ComponentModel.DataObjectFieldAttribute(False, False, False)>
    Public Property AddedDate() As DateTime
        Get
            Return _addedDate
        End Get
        Set(ByVal value As DateTime)
            _addedDate = value
        End Set
    End Property

    ''' <summary>
    ''' The username responsible for updating the record.
    ''' </summary>
    <System.ComponentModel.DataObjectFieldAttribute(False, False, False, 250)>
    Public Property ModifiedBy() As String
        Get
            Return _modifiedBy
        End Get
        Set(ByVal value As String)
            _modifiedBy = value
        End Set
    End Property

    ''' <summary>
    ''' The date and time the record was updated, in the site's local time.  
    ''' </summary>
    <System.ComponentModel.DataObjectFieldAttribute(False, False, False)>
    Public Property ModifiedDate() As DateTime
        Get
            Return _modifiedDate
        End Get
        Set(ByVal value As DateTime)
            _modifiedDate = value
        End Set
    End Property
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Inserts an item in the cache when caching is enabled.  
    ''' </summary>
    Protected Shared Sub CacheData(ByVal key As String, ByVal data As Object)
        ' Nothing is never inserted, because Cache.Insert rejects a null value. As a result,
        ' missing records are read from the provider again on each call.
        If Globals.Settings.Report.EnableCaching AndAlso Not IsNothing(data) Then
            Dim cacheDurationInSeconds As Double = Globals.Settings.Report.CacheDuration
            ' The expiry is absolute: 600 seconds puts it ten minutes after insert, regardless
            ' of reads. TimeSpan.Zero equals Cache.NoSlidingExpiration, which is required when
            ' an absolute time is given.
            Dim absoluteExpiration As DateTime = DateTime.UtcNow.AddSeconds(cacheDurationInSeconds)
            Cache.Insert(key, data, Nothing, absoluteExpiration, TimeSpan.Zero)
        End If
    End Sub


    Public Shared Sub PurgeCache(ByVal prefix As String)
        ' Public route to PurgeCacheItems. Callers pass key beginnings as the derived classes
        ' build them, such as "userRole_RoleID5".
        PurgeCacheItems(prefix)
    End Sub

#End Region

End Class
