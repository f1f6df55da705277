' Holds a user's favourite documents as an in-memory list of DocumentFavorite objects and fills
' that list from the database. GetFromDB joins each DocumentFavorite row to its Reports row and
' passes every result through Add. Each call therefore adds to what is already held rather than
' replacing it. Enumeration returns the stored objects in the order the reader produced them.
Option Strict On
Option Explicit On 

Imports System.Data.OleDb

Public Class DocumentFavoriteCollection : Implements Collections.ICollection


  ''' <summary>
  ''' Backing list for the collection. Count, SyncRoot, IsSynchronized and enumeration all delegate
  ''' to it, and the shown code only ever appends to it.
  ''' </summary>
  Private ReadOnly _documentFavoriteList As New ArrayList()

  Public ReadOnly Property Count() As Integer Implements Collections.ICollection.Count
    Get
      Return _documentFavoriteList.Count
    End Get
  End Property

  Public ReadOnly Property IsSynchronized() As Boolean Implements Collections.ICollection.IsSynchronized
    Get
      Return _documentFavoriteList.IsSynchronized
    End Get
  End Property

  Public ReadOnly Property SyncRoot() As Object Implements Collections.ICollection.SyncRoot
    Get
      Return _documentFavoriteList.SyncRoot
    End Get
  End Property

  Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements Collections.ICollection.CopyTo
    Throw New Exception("This method is not supported in this implementation")
  End Sub

  Public Function GetEnumerator() As System.Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
    Return _documentFavoriteList.GetEnumerator()
  End Function

  Public Sub Add(ByVal documentFavoriteID As Integer, ByVal documentID As Integer, ByVal userID As Integer, ByVal folderID As Integer, ByVal fileName As String, ByVal documentType As String, ByVal documentTitle As String, ByVal documentDescription As String)
    ' Callers supply raw field values and the collection builds the DocumentFavorite itself.
    ' Duplicate IDs are not checked for, so a repeated ID is simply appended again.
    Dim rDocumentFavorite As New DocumentFavorite(documentFavoriteID, documentID, userID, folderID, fileName, documentType, documentTitle, documentDescription)
    _documentFavoriteList.Add(rDocumentFavorite)
  End Sub

  Public Sub GetFromDB(ByVal userID As Integer)
    Dim rsData As OleDb.OleDbDataReader
    Dim DocumentFavoriteID As Integer = 0
    Dim DocumentID As Integer = 0
    Dim FileName, ReportType, Title, Description As String
    Dim FolderID As Integer = 0

    FileName = ""
    ReportType = ""
    Title = ""
    Description = ""

    Dim strSQL As String
    'Build strSQL to hook to the report table for the title and description and file type
    strSQL = "SELECT DocumentFavorite.*, Reports.FolderID, Reports.FileName, Reports.Title, Reports.Description, Reports.ReportType " + _
             "FROM DocumentFavorite INNER JOIN Reports ON DocumentFavorite.DocumentID = Reports.ReportID " + _
             "WHERE DocumentFavorite.UserID = " & userID

    Debug.WriteLine("DocumentFavoriteCollection " + strSQL)

    rsData = SQLHelper.GetDataReader(strSQL)

    While rsData.Read
      DocumentFavoriteID = CType(rsData("DocumentFavoriteID"), Integer)
      DocumentID = CType(rsData("DocumentID"), Integer)
      FolderID = CType(rsData("FolderID"), Integer)
      FileName = rsData("FileName").ToString
      ReportType = rsData("ReportType").ToString
      Title = rsData("Title").ToString
      ' Description is the one column given an explicit DBNull check here. A null Description
      ' becomes an empty string; the other string columns are read through ToString.
      Description = CType(IIf(IsDBNull(rsData("Description")), "", rsData("Description").ToString), String)

      ' The userID argument is passed on rather than read from the row. The two agree because the
      ' WHERE clause already limits UserID to that value.
      Add(DocumentFavoriteID, DocumentID, userID, FolderID, FileName, ReportType, Title, Description)
    End While

    rsData.Close()
  End Sub

End Class
