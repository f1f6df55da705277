Imports System.Data.OleDb

Public Class CrystalViewerCollection : Implements ICollection

    ''' <summary>
    ''' Backing list of CrystalViewer objects created by Add; Count, enumeration, IsSynchronized and
    ''' SyncRoot all pass straight through to it.
    ''' </summary>
    Private m_ViewerList As ArrayList = New ArrayList

    Public Sub New()
        ' Default constructor
    End Sub

    ''' <summary>
    ''' Wraps the type string in a new CrystalViewer and appends it, so duplicates and Nothing are
    ''' accepted and kept in insertion order.
    ''' </summary>
    Public Sub Add(ByVal ViewerType As String)
        Dim newViewer As New CrystalViewer(ViewerType)
        m_ViewerList.Add(newViewer)
    End Sub

    ''' <summary>
    ''' Appends one viewer per row of the Viewers table, sorted by the Viewers column; existing
    ''' entries are kept, so a second call adds every row again.
    ''' </summary>
    Public Sub GetAllFromDB()
        Dim sql As String
        Dim dr As OleDbDataReader
        sql = "SELECT * FROM Viewers ORDER BY Viewers"
        dr = SQLHelper.GetDataReader(sql)
        While dr.Read
            Add(dr.Item("Viewers").ToString)
        End While
        dr.Close()
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return m_ViewerList.Count
        End Get
    End Property

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        ' Every call throws, so callers wanting the items must enumerate the collection instead.
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return m_ViewerList.IsSynchronized
        End Get
    End Property

    ''' <summary>
    ''' The ArrayList enumerator yields items in insertion order and fails if the list is changed
    ''' while enumerating.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.ICollection.GetEnumerator
        Return m_ViewerList.GetEnumerator()
    End Function

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return m_ViewerList.SyncRoot
        End Get
    End Property
End Class

Public Class CrystalViewer

    ''' <summary>
    ''' Set only through the constructor or property; Nothing when the parameterless constructor is
    ''' used.
    ''' </summary>
    Private m_ViewerType As String

    Public Sub New()
        ' Default constructor
    End Sub

    Public Sub New(ByVal ViewerType As String)
        m_ViewerType = ViewerType
    End Sub

    Public Property ViewerType() As String
        Get
            Return Me.m_ViewerType
        End Get
        Set(ByVal Value As String)
            Me.m_ViewerType = Value
        End Set
    End Property

End Class
