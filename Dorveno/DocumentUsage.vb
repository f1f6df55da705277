' Records each run of a document in the DocumentUsage table and answers usage questions about it.
' InsertIntoDB stamps a run with the current time. The scalar queries GetTotalRuns and GetLastRun
' read one aggregate row and close their own reader. The list queries return the OleDbDataReader
' unclosed, so the caller must close it. Every list is capped at ten rows, with the newest or most
' frequent first.
Option Strict On
Option Explicit On

Public Class DocumentUsage
    Inherits RSComponentBase

    Public Shared Sub InsertIntoDB(ByVal documentID As Integer, ByVal userID As Integer)
        Dim strSQL As String
        ' The run time is formatted by DBColumnData.FormatDate and placed into the statement as
        ' literal SQL text, so how it is quoted depends on that helper.
        strSQL = String.Format("INSERT INTO DocumentUsage(DocumentID, UserID, RunDate) VALUES ({0}, {1}, {2})", documentID, userID, DBColumnData.FormatDate(Now))

        SQLHelper.ExecuteSQLCommand(strSQL)
    End Sub
    Public Shared Function GetTotalRuns(ByVal documentID As Integer) As Integer
        Dim rsData As OleDb.OleDbDataReader
        Dim strSQL As String
        ' Starts at zero so that a document with no runs, or a null count, returns 0.
        Dim totalRuns As Integer = 0
        strSQL = String.Format("SELECT Count(DocumentID) AS CountOfDocumentID FROM DocumentUsage WHERE DocumentID = {0}", documentID)

        rsData = SQLHelper.GetDataReader(strSQL)

        While rsData.Read
            If Not IsDBNull(rsData("CountOfDocumentID")) Then
                totalRuns = CType(rsData("CountOfDocumentID"), Integer)
            End If
        End While
        rsData.Close()

        Return totalRuns
    End Function
    Public Shared Function GetLastRun(ByVal documentID As Integer) As DateTime
        Dim rsData As OleDb.OleDbDataReader
        Dim strSQL As String
        ' DateTime.MinValue marks a document that has never run. Max over no rows yields a single
        ' NULL row, and the IsDBNull check leaves this value unchanged in that case.
        Dim lastRun As DateTime = DateTime.MinValue

        strSQL = String.Format("SELECT Max(RunDate) AS MaxOfRunDate FROM DocumentUsage WHERE DocumentID = {0} ORDER BY Max(RunDate) DESC", documentID)

        rsData = SQLHelper.GetDataReader(strSQL)

        While rsData.Read
            If Not IsDBNull(rsData("MaxOfRunDate")) Then
                lastRun = CType(rsData("MaxOfRunDate"), DateTime)
            End If
        End While
        rsData.Close()

        Return lastRun
    End Function

    ''' <summary>
    ''' Returns the ten most recent runs together with each runner's name and email. One user can
    ''' appear several times if they ran the document repeatedly.
    ''' </summary>
    Public Shared Function GetLastRunList(ByVal documentID As Integer) As OleDb.OleDbDataReader
        Dim strSQL As String

        strSQL = String.Format("SELECT TOP 10 Users.FirstName, Users.LastName, Users.Email, DocumentUsage.RunDate " + _
                               "FROM DocumentUsage INNER JOIN Users ON DocumentUsage.UserID = Users.UserID " + _
                               "WHERE DocumentID = {0} ORDER BY DocumentUsage.RunDate DESC", documentID)

        Debug.WriteLine(strSQL)
        Return SQLHelper.GetDataReader(strSQL)
      End Function
      ''' <summary>
      ''' Groups runs per user by name and email, ranks by run count, and breaks ties by the latest
      ''' run. For example, a user with 5 runs ranks above one with 3, whatever their dates.
      ''' </summary>
      Public Shared Function GetTopUserList(ByVal documentID As Integer) As OleDb.OleDbDataReader
          Dim strSQL As String

          strSQL = "SELECT TOP 10 Users.FirstName, Users.LastName, Users.Email, Count(RunDate) AS CountOfRunDate, Max(RunDate) AS MaxOfRunDate " + _
                               "FROM DocumentUsage INNER JOIN Users ON DocumentUsage.UserID = Users.UserID " + _
                               "WHERE DocumentID = " + documentID.ToString() + " GROUP BY Users.FirstName, Users.LastName, Users.Email" + _
                               " ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC"

          Debug.WriteLine(strSQL)
          Return SQLHelper.GetDataReader(strSQL)
      End Function

      ''' <summary>
      ''' Lists the user's ten latest runs with report title and type. Repeated runs of the same
      ''' report appear as separate rows.
      ''' </summary>
      Public Shared Function GetLastDocumentsRun(ByVal userID As Integer) As Oledb.OleDbDataReader
          Dim strSQL As String = "SELECT TOP 10 DocumentUsage.RunDate, Reports.Title, Reports.ReportType " + _
                       "FROM DocumentUsage INNER JOIN Reports ON DocumentUsage.DocumentID = Reports.ReportID " + _
                       "WHERE DocumentUsage.UserID = " & userID & _
                       " ORDER BY DocumentUsage.RunDate DESC"
          Debug.WriteLine(strSQL)
          Return SQLHelper.GetDataReader(strSQL)
      End Function

      Public Shared Function GetTopDocumentsByUser(ByVal userID As Integer) As Oledb.OleDbDataReader
          ' Also grouping on DocumentUsage.DocumentID keeps two reports that share a title and
          ' type as separate rows. The ordering follows the same rule as GetTopUserList.
          Dim strSQL As String = "SELECT TOP 10 Reports.Title, Reports.ReportType, Count(DocumentUsage.RunDate) AS CountOfRunDate, Max(DocumentUsage.RunDate) AS MaxOfRunDate " + _
                       "FROM DocumentUsage INNER JOIN Reports ON DocumentUsage.DocumentID = Reports.ReportID " + _
                       "WHERE DocumentUsage.UserID = " + userID.ToString() + " GROUP BY DocumentUsage.DocumentID, Reports.Title, Reports.ReportType" + _
                       " ORDER BY Count(DocumentUsage.RunDate) DESC , Max(DocumentUsage.RunDate) DESC"
          Debug.WriteLine(strSQL)
          Return SQLHelper.GetDataReader(strSQL)
      End Function


  End Class
