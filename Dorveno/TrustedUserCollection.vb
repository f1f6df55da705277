' Builds a list of TrustedUser objects for one system from TrustedUsers joined to Users, and
' exposes it through ICollection. The parameterless constructor leaves the list empty, and Add
' appends in-memory items only.
Imports RSCommon

Public Class TrustedUserCollection
    Implements System.Collections.ICollection
    Private m_TrustedUserList As New ArrayList
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return m_TrustedUserList.Count
        End Get
    End Property
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return m_TrustedUserList.IsSynchronized
        End Get
    End Property
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return m_TrustedUserList.SyncRoot
        End Get
    End Property
    Sub New()
    End Sub
    Sub New(ByVal SystemName As String)
        ' Runs the empty parameterless constructor first; the list itself is created by its field
        ' initializer.
        MyClass.New()
        Dim objSB As New System.Text.StringBuilder
        'Form the SQL
        objSB.Append("SELECT TrustedUsers.*, Users.[User] ")
        objSB.Append("FROM TrustedUsers INNER JOIN Users ON TrustedUsers.UserID = Users.UserID ")
        objSB.Append("WHERE SystemName = ")
        objSB.Append(DBColumnData.FormatStringForSQL(SystemName))
        Dim drReader As OleDb.OleDbDataReader
        drReader = SQLHelper.GetDataReader(objSB.ToString)
        ' The Finally block closes the reader even if a conversion fails partway through loading,
        ' though rows added before the failure would already be in the list.
        Try
            LoadFromDataReader(drReader)
        Finally
            drReader.Close()
        End Try
    End Sub
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Throw (New Exception("This method is not supported in this implementation"))
    End Sub
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.ICollection.GetEnumerator
        Return m_TrustedUserList.GetEnumerator
    End Function
    ''' <summary>
    ''' Items added here are not written to the database.
    ''' </summary>
    Public Sub Add(ByVal Id As Integer, ByVal SystemName As String, ByVal TrustedSystemUserId As String, ByVal UserId As Integer, ByVal UserLogin As String)
        Dim objTrustedUser As New TrustedUser(Id, SystemName, TrustedSystemUserId, UserId, UserLogin)
        m_TrustedUserList.Add(objTrustedUser)
    End Sub
    Private Sub LoadFromDataReader(ByVal DataReader As OleDb.OleDbDataReader)
        ' Adds one TrustedUser per row in reader order, with Users.[User] becoming the login. A
        ' system with no mappings leaves Count at 0.
        Do While DataReader.Read()
            Add(CInt(DataReader.Item("ID")), CStr(DataReader.Item("SystemName")), CStr(DataReader.Item("TrustedSystemUserID")), CInt(DataReader.Item("UserID")), CStr(DataReader.Item("User")))
        Loop

    End Sub
End Class
