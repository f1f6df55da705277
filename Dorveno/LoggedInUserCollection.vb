' Loads every row of LoggedInUsers into a list of LoggedInUser objects as soon as an instance is
' created, and exposes that list through ICollection and For Each.
Imports System.Data.OleDb

Public Class LoggedInUserCollection
    Implements ICollection

    ''' <summary>
    ''' Created in the constructor before the load runs, because GetAllFromDB fills it through Add.
    ''' </summary>
    Dim m_UserList As ArrayList

#Region " Subs and Functions "

    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        ' Always throws; callers have to enumerate the users instead.
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return m_UserList.Count
        End Get
    End Property

    ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return m_UserList.IsSynchronized
        End Get
    End Property

    ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return m_UserList.SyncRoot
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_UserList.GetEnumerator
    End Function


#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
        m_UserList = New ArrayList

        'Get all the logged in users
        GetAllFromDB()

    End Sub

#End Region

    Private Sub GetAllFromDB()

        ' Rows arrive ordered by StartDate and then UserID, and Add keeps that order in the list.
        Dim sqlstring As String = "SELECT * FROM LoggedInUsers ORDER BY StartDate, UserID"
        Dim dr As OleDbDataReader = SQLHelper.GetDataReader(sqlstring)

        While dr.Read
            ' GetDateTime throws on a null value, so every row must have a StartDate.
            Dim startDate As DateTime = dr.GetDateTime(dr.GetOrdinal("StartDate"))
            Add(dr("SessionId").ToString, dr("UserId").ToString, startDate)
        End While

        dr.Close()

    End Sub

    ''' <summary>
    ''' Public, so callers can append further entries after the constructor's load; no duplicate
    ''' session check is made.
    ''' </summary>
    Public Sub Add(ByVal SessionId As String, ByVal UserId As String, ByVal StartDate As DateTime)
        'Add a row to the collection

        Dim user As New LoggedInUser(SessionId, UserId, StartDate)
        m_UserList.Add(user)

    End Sub

End Class
