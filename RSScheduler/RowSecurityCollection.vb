' Holds the row-security rules loaded for a set of roles and lets callers enumerate them in load
' order. GetFromDB queries the rules of the given roles, joined to their role and folder names.
' LoadFromDataReader passes each row to Add, which keeps only the folder, table, column, operator
' and value as a RowSecurity. Count tells callers whether anything was loaded.
Imports System.Collections
Imports FenreNix

Public Class RowSecurityCollection
  Implements ICollection
  Private m_RowSecurityList As New ArrayList()

  ''' <summary>
  ''' Returns a new typed array of the rules on each call, so replacing entries in it does not
  ''' change the collection.
  ''' </summary>
  Public ReadOnly Property RowSecurityArray() As RowSecurity()
    Get
      Return CType(m_RowSecurityList.ToArray(GetType(RowSecurity)), _
            RowSecurity())
    End Get
  End Property

#Region "ICollection Implementations"
  Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
    Get
      Return m_RowSecurityList.Count
    End Get
  End Property
  Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
    Get
      Return m_RowSecurityList.IsSynchronized
    End Get
  End Property
  Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
    Get
      Return m_RowSecurityList.SyncRoot
    End Get
  End Property
#End Region

#Region "Constructors"
  Public Sub New()
  End Sub
#End Region


  Public Sub Add(ByVal RSRowId As Integer, _
                 ByVal RoleID As Integer, _
                 ByVal Role As String, _
                 ByVal FolderID As Integer, _
                 ByVal Folder As String, _
                 ByVal Table As String, _
                 ByVal Column As String, _
                 ByVal RowOperator As String, _
                 ByVal Value As String)
    ' Rules are kept in the order added, which is the order GetEnumerator returns them.
    Dim NewRowSecurity As New RowSecurity(Folder, Table, Column, RowOperator, Value)
    m_RowSecurityList.Add(NewRowSecurity)
  End Sub
  ''' <summary>
  ''' RoleIDList is placed inside IN ( ), so it must be a comma-separated list of integer IDs. An
  ''' empty string skips the query. Rules are added to any already held, not replacing them.
  ''' </summary>
  Public Sub GetFromDB(ByVal RoleIDList As String)
    If RoleIDList.Length > 0 Then
      Dim Reader As IDataReader
      Reader = GeneralSQL.GetDataReader("SELECT RowSecurity.*, Roles.Role, Folders.Folder FROM Folders INNER JOIN " & _
            "(Roles INNER JOIN RowSecurity ON Roles.RoleID = RowSecurity.RoleID) " & _
            "ON Folders.FolderID = RowSecurity.FolderID " & _
            "WHERE Roles.RoleID IN (" & RoleIDList & ")")
      ' The reader is closed even when loading throws, such as on a failed cast.
      Try
        LoadFromDataReader(Reader)
      Finally
        Reader.Close()
      End Try
    End If
  End Sub

  Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return m_RowSecurityList.GetEnumerator
  End Function

  Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
    ' CopyTo throws, so code that copies through ICollection cannot use this type;
    ' RowSecurityArray gives an array instead.
    Throw New NotImplementedException("This method is not supported in this implementation")
  End Sub

#Region " Private Methods "
  Private Sub LoadFromDataReader(ByVal DataReader As IDataReader)
    Do While DataReader.Read
      ' Each column is cast directly, so a null in any of them fails the cast and stops loading.
      ' Rows read before it stay in the list.
      Add(CType(DataReader("RSRowID"), Integer), _
          CType(DataReader("RoleID"), Integer), _
          CType(DataReader("Role"), String), _
          CType(DataReader("FolderID"), Integer), _
          CType(DataReader("Folder"), String), _
          CType(DataReader("Table"), String), _
          CType(DataReader("Column"), String), _
          CType(DataReader("Operator"), String), _
          CType(DataReader("Value"), String))
    Loop
  End Sub
#End Region
End Class
