Imports System.Web

''' <summary>
''' Root of the business objects: the shared cache and the FenreNix settings. Inside a web
''' request the cache is the site's; elsewhere (the scheduler service, tests) it is a process
''' cache of its own, because under Mono System.Web's cache switches a non-default AppDomain to
''' web configuration and the service's app.config could then no longer be read.
''' </summary>
Public MustInherit Class BizObject

    Private Shared ReadOnly _cache As New CacheStore

    Protected Shared ReadOnly Property Settings() As FenreNix
        Get
            Return Globals.Settings
        End Get
    End Property

    Public Shared ReadOnly Property Cache() As CacheStore
        Get
            Return _cache
        End Get
    End Property

    ''' <summary>
    ''' Removes every cached item whose key begins with the prefix (case-insensitive).
    ''' </summary>
    Public Shared Sub PurgeCacheItems(ByVal prefix As String)
        prefix = prefix.ToLower()
        Dim itemsToRemove As New List(Of String)
        Dim enumerator As IDictionaryEnumerator = Cache.GetEnumerator()
        While enumerator.MoveNext()
            If enumerator.Key.ToString().ToLower().StartsWith(prefix) Then
                itemsToRemove.Add(enumerator.Key.ToString())
            End If
        End While
        For Each itemToRemove As String In itemsToRemove
            Cache.Remove(itemToRemove)
        Next
    End Sub

    ''' <summary>
    ''' The members of System.Web.Caching.Cache that the business objects use, with absolute
    ''' expiry (UTC).
    ''' </summary>
    Public Class CacheStore
        Private ReadOnly _items As Hashtable = Hashtable.Synchronized(New Hashtable)
        Private ReadOnly _expiries As Hashtable = Hashtable.Synchronized(New Hashtable)

        Default Public ReadOnly Property Item(ByVal key As String) As Object
            Get
                If HttpContext.Current IsNot Nothing Then
                    Return HttpContext.Current.Cache(key)
                End If
                Dim expiry As Object = _expiries(key)
                If expiry IsNot Nothing AndAlso CDate(expiry) < DateTime.UtcNow Then
                    Remove(key)
                End If
                Return _items(key)
            End Get
        End Property

        Public Sub Insert(ByVal key As String, ByVal value As Object, ByVal dependencies As Caching.CacheDependency,
                          ByVal absoluteExpiration As DateTime, ByVal slidingExpiration As TimeSpan)
            If HttpContext.Current IsNot Nothing Then
                HttpContext.Current.Cache.Insert(key, value, dependencies, absoluteExpiration, slidingExpiration)
                Return
            End If
            _items(key) = value
            _expiries(key) = absoluteExpiration
        End Sub

        Public Sub Remove(ByVal key As String)
            If HttpContext.Current IsNot Nothing Then
                HttpContext.Current.Cache.Remove(key)
                Return
            End If
            _items.Remove(key)
            _expiries.Remove(key)
        End Sub

        Public Function GetEnumerator() As IDictionaryEnumerator
            If HttpContext.Current IsNot Nothing Then
                Return HttpContext.Current.Cache.GetEnumerator()
            End If
            Return New Hashtable(_items).GetEnumerator()
        End Function
    End Class

End Class
