' Loads every row of the TrustedSystems table into an in-memory list of TrustedSystem objects when
' it is constructed, and exposes that list through the ICollection members. Count, SyncRoot,
' IsSynchronized and enumeration all come from the private ArrayList, so they reflect whatever the
' database held at construction time.
Imports RSCommon

Public Class TrustedSystemCollection
    Implements System.Collections.ICollection
    Private m_SystemList As New ArrayList
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Throw (New Exception("This method is not supported in this implementation"))
    End Sub
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return m_SystemList.Count
        End Get
    End Property
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return m_SystemList.IsSynchronized
        End Get
    End Property
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return m_SystemList.SyncRoot
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.ICollection.GetEnumerator
        Return m_SystemList.GetEnumerator
    End Function
    Public Sub New()
        ' The database is read in the constructor, so each new collection runs a fresh query and
        ' takes a new snapshot.
        GetAllFromDB()
    End Sub
    Private Sub GetAllFromDB()
        Dim drReader As OleDb.OleDbDataReader
        drReader = SQLHelper.GetDataReader("SELECT * FROM TrustedSystems")
        Do While drReader.Read
            ' SystemName is read with GetString, which needs a non-null string value, while
            ' ReturnURL goes through ToString, so a null ReturnURL becomes an empty string.
            Add(drReader.GetString(drReader.GetOrdinal("SystemName")), drReader("ReturnURL").ToString)
        Loop
        drReader.Close()
    End Sub
    ''' <summary>
    ''' Adds to the in-memory list only; nothing is written to the database.
    ''' </summary>
    Public Sub Add(ByVal SystemName As String, ByVal ReturnURL As String)
        Dim objTrustedSystem As New TrustedSystem(SystemName, ReturnURL)
        m_SystemList.Add(objTrustedSystem)
    End Sub
End Class
