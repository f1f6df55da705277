' Pairs a document with a folder, and offers shared methods that add, remove and query rows in
' UserDocumentSecurity, which grant a user access to a report. No instance is needed for the
' database methods. Each of them builds its SQL text from integer arguments and passes it to
' SQLHelper.
Imports FenreNix

Public Class SharedDocument
    Inherits RSComponentBase

    Private _DocumentID As Integer = 0
    Public Property DocumentID() As Integer
        Get
            Return Me._DocumentID
        End Get

        Set(ByVal Value As Integer)
            Me._DocumentID = value
        End Set
    End Property

    Private _folderID As Integer = (0)
    Public Property FolderID() As Integer
        Get
            Return Me._folderID
        End Get

        Set(ByVal Value As Integer)
            Me._folderID = Value
        End Set
    End Property


    Public Sub New()

    End Sub
    ''' <summary>
    ''' ModifiedBy and ModifiedDate are not declared here; they are set on members from
    ''' RSComponentBase.
    ''' </summary>
    Public Sub New(ByVal DocumentID As Integer, ByVal FolderID As Integer, ByVal ModifiedBy As String, ByVal ModifiedDate As Date)
        Me._DocumentID = DocumentID
        Me._folderID = FolderID
        Me.ModifiedBy = ModifiedBy
        Me.ModifiedDate = ModifiedDate
    End Sub

#Region "Static DB Methods"
    ' Insert a record into the database. This
    ' is a Shared method so that it can be invoked
    ' without first having to create an instance
    ' of the class
    '-----------------------------------------------------
    Shared Sub InsertIntoDB(ByVal UserID As Integer, ByVal ReportID As Integer)
        Dim SQL As String
        ' The row is stamped with CurrentUser as the modifier and the current time as the date.
        SQL = "INSERT INTO UserDocumentSecurity(UserID, ReportID, ModifiedBy, ModifiedDate) VALUES (" & _
               UserID & ", " & _
               ReportID & ", " & _
               DBColumnData.FormatStringForSQL(CurrentUser) & ", " & _
               DBColumnData.FormatDate(Now) & ")"
        SQLHelper.ExecuteSQLCommand(SQL)
    End Sub

    Shared Sub DeleteFromDB(ByVal UserID As Integer, ByVal ReportID As Integer)
        Dim SQL As String
        SQL = "DELETE FROM UserDocumentSecurity WHERE UserID = " & UserID & " AND ReportID = " & ReportID
        SQLHelper.ExecuteSQLCommand(SQL)
    End Sub

    ''' <summary>
    ''' Removes every report grant for the user, not just one grant.
    ''' </summary>
    Shared Sub DeleteFromDB(ByVal UserID As Integer)
        Dim SQL As String
        SQL = "DELETE FROM UserDocumentSecurity WHERE UserID = " & UserID
        SQLHelper.ExecuteSQLCommand(SQL)
    End Sub

    ''' <summary>
    ''' Removes the grants of every user for the given report.
    ''' </summary>
    Shared Sub DeleteFromDBByReportID(ByVal ReportID As Integer)
        Dim SQL As String
        SQL = "DELETE FROM UserDocumentSecurity WHERE ReportID = " & ReportID
        SQLHelper.ExecuteSQLCommand(SQL)
    End Sub

    Shared Function GetUserDocumentSecurityDS(ByVal UserID As Integer) As DataSet
        ' Return a dataset with all Folders and child files the User has rights to
        Dim SQL As String

        ' The query returns only FolderID and ParentID, one row for each granted report. A folder
        ' appears once for every granted report it holds, because there is no DISTINCT.
        SQL = "SELECT Folders.FolderID, Folders.ParentID " & _
                "FROM Folders INNER JOIN (UserDocumentSecurity INNER JOIN Reports ON UserDocumentSecurity.ReportID = Reports.ReportID) ON Folders.FolderID = Reports.FolderID " & _
                "WHERE UserDocumentSecurity.UserID = " & UserID.ToString
        Return SQLHelper.GetDataset(SQL)
    End Function
#End Region

End Class
