' Represents one published report or document: its row in the Reports table, the disk file it
' points to, and the queries that read, save, move and delete both. The ReportId constructor fills
' an instance through GetFromDB and LoadFromDataReader. The long constructor takes every value
' from the caller, and the empty constructor keeps the defaults. FilePath is not a column: it is
' rebuilt by SetFilePath once FolderId and FileName are known. Shared functions check disk
' presence, publication and user permission without building an instance.
Imports System.Configuration
Imports System.Data.OleDb
Imports Crystaldecisions.CrystalReports.Engine
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic

Public Class Report
    Implements IComparable

    ''' <summary>
    ''' Backing field for Title. LoadFromDataReader, UpdateDb and InsertIntoDb read and write it
    ''' directly, so they bypass the file-name fallback in the Title getter.
    ''' </summary>
    Private m_Title As String = ""

#Region " Class Properties "

    Private _FileName As String = ""
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property

    Private _FilePath As String = ""
    Public Property FilePath() As String
        Get
            Return _FilePath
        End Get
        Set(ByVal Value As String)
            _FilePath = Value
        End Set
    End Property

    ''' <summary>
    ''' In VB, comparing a string with Nothing treats "" as equal, so both Nothing and "" fall back
    ''' to FileName, and the fallback is cached in m_Title. Example: with m_Title "" and FileName
    ''' "sales.rpt", reading Title returns "sales.rpt", and a later UpdateDb stores "sales.rpt" as
    ''' the title; without that read it would store the empty string.
    ''' </summary>
    Public Property Title() As String
        Get
            If m_Title = Nothing Then
                m_Title = FileName
            End If

            Return m_Title
        End Get

        Set(ByVal Value As String)
            m_Title = Value
        End Set
    End Property

    Private _Description As String = ""
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Private _FolderId As Integer
    Public Property FolderId() As Integer
        Get
            Return _FolderId
        End Get
        Set(ByVal Value As Integer)
            _FolderId = Value
        End Set
    End Property

    Private _FolderName As String = ""
    Public Property FolderName() As String
        Get
            Return _FolderName
        End Get
        Set(ByVal Value As String)
            _FolderName = Value
        End Set
    End Property

    ''' <summary>
    ''' DeleteFromDb compares this with "Hyperlink" to decide whether there is a disk file to
    ''' remove. Only LoadFromDataReader sets it, so the long constructor leaves it empty.
    ''' </summary>
    Private _ReportType As String = ""
    Public Property ReportType() As String
        Get
            Return _ReportType
        End Get
        Set(ByVal Value As String)
            _ReportType = Value
        End Set
    End Property

    Private _ReportId As Integer
    Public Property ReportId() As Integer
        Get
            Return _ReportId
        End Get
        Set(ByVal Value As Integer)
            _ReportId = Value
        End Set
    End Property

    Private _Author As String = ""
    Public Property Author() As String
        Get
            Return _Author
        End Get
        Set(ByVal Value As String)
            _Author = Value
        End Set
    End Property

    Private _AuthorContact As String = ""
    Public Property AuthorContact() As String
        Get
            Return _AuthorContact
        End Get
        Set(ByVal Value As String)
            _AuthorContact = Value
        End Set
    End Property

    Private _Viewer As String = ""
    Public Property Viewer() As String
        Get
            Return _Viewer
        End Get
        Set(ByVal Value As String)
            _Viewer = Value
        End Set
    End Property

    Private _Active As Boolean = True
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal Value As Boolean)
            _Active = Value
        End Set
    End Property

    Private _ModifiedBy As String
    Public Property ModifiedBy() As String
        Get
            Return _ModifiedBy
        End Get
        Set(ByVal Value As String)
            _ModifiedBy = Value
        End Set
    End Property

    Private _ModifiedDate As DateTime
    Public Property ModifiedDate() As DateTime
        Get
            Return _ModifiedDate
        End Get
        Set(ByVal Value As DateTime)
            _ModifiedDate = Value
        End Set
    End Property

#End Region

#Region " Public Methods "

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Loads at once. If no row matches, only ReportId is set and FilePath stays empty, because
    ''' SetFilePath runs only when a row is read.
    ''' </summary>
    Public Sub New(ByVal ReportId As Integer)
        Me.ReportId = ReportId
        GetFromDB(ReportId)
    End Sub

    Public Sub New( _
        ByVal FileName As String, ByVal Title As String, _
        ByVal Description As String, ByVal FolderId As Integer, _
        ByVal ReportId As Integer, ByVal Author As String, _
        ByVal AuthorContact As String, ByVal Viewer As String, _
        ByVal active As Boolean, ByVal modifiedBy As String, _
        ByVal modifiedDate As DateTime)
        Me.FileName = FileName
        Me.Title = Title
        Me.Description = Description
        Me.FolderId = FolderId
        ' Must follow the FileName and FolderId assignments, because SetFilePath reads both;
        ' called earlier, it would build the path from an empty file name and folder 0.
        SetFilePath()
        Me.ReportId = ReportId
        Me.Author = Author
        Me.AuthorContact = AuthorContact
        Me.Viewer = Viewer
        Me.Active = active
        Me.ModifiedBy = modifiedBy
        Me.ModifiedDate = modifiedDate
    End Sub

    ''' <summary>
    ''' Joins the BasePath application setting, a ReportFolders segment, the folder text from
    ''' ReportFolder.GetFullFolderPath and the file name. Example: BasePath C:\Docs, folder text
    ''' Finance\Monthly and FileName sales.rpt give C:\Docs\ReportFolders\Finance\Monthly\sales.rpt.
    ''' ReportExistsOnDisk and UpdateDocumentFolder build the same format on their own, so all three
    ''' must change together.
    ''' </summary>
    Private Sub SetFilePath()
        'Create the file path.
        Me.FilePath = String.Format( _
            "{0}\ReportFolders\{1}\{2}", _
            ConfigurationManager.AppSettings("BasePath"), _
            ReportFolder.GetFullFolderPath(Me.FolderId, False, "\"), _
            Me.FileName _
            )
    End Sub

    ''' <summary>
    ''' Each row read overwrites every field, so with several rows the last one wins and with none
    ''' the instance is left unchanged. Text columns go through ToString, which turns DBNull into an
    ''' empty string. ReportID, FolderID, Active and ModifiedDate are converted directly and so must
    ''' not be null.
    ''' </summary>
    Private Sub LoadFromDataReader(ByVal DataReader As OleDbDataReader)
        Do While (DataReader.Read())
            Me.ReportId = DataReader("ReportID")
            Me.FolderId = DataReader("FolderID")
            Me.FileName = DataReader("FileName").ToString()
            Me.FolderName = DataReader("Folder").ToString()
            SetFilePath()
            m_Title = DataReader("Title").ToString()
            Me.Description = DataReader("Description").ToString()
            Me.ReportType = DataReader("ReportType").ToString()
            Me.Author = DataReader("Author").ToString()
            Me.AuthorContact = DataReader("AuthorContact").ToString()
            Me.Viewer = DataReader("Viewer").ToString()
            Me.Active = DataReader("Active")
            Me.ModifiedBy = DataReader("ModifiedBy").ToString()
            Me.ModifiedDate = DataReader("ModifiedDate")
        Loop
    End Sub

    ''' <summary>
    ''' Orders reports by Title using Comparer.Default, a culture-sensitive comparison, so sorting a
    ''' list of reports sorts them by title. obj must be a Report: another type fails the implicit
    ''' conversion, and Nothing fails when its Title is read.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim OtherReport As Report = obj

        Return Collections.Comparer.Default.Compare(Me.Title, OtherReport.Title)
    End Function

#End Region

#Region " Database Methods "

    ''' <summary>
    ''' The inner join with Folders supplies the Folder column for FolderName. It also means a
    ''' report whose FolderID has no Folders row is not loaded at all. The reader is closed here
    ''' after LoadFromDataReader has read it.
    ''' </summary>
    Public Sub GetFromDB(ByVal ReportId As Integer)
        Dim DataReader As OleDbDataReader
        Dim SQL As String

        SQL = String.Format( _
            "SELECT Reports.*, Folders.Folder " & _
            "FROM Reports INNER JOIN Folders ON Reports.FolderID = Folders.FolderID " & _
            "WHERE ReportID = {0}", ReportId)

        DataReader = SQLHelper.GetDataReader(SQL)

        Me.LoadFromDataReader(DataReader)

        DataReader.Close()
    End Sub

    ''' <summary>
    ''' Rewrites every stored column of the row whose ReportID equals ReportId, with DBColumnData
    ''' formatting the strings, the flag and the date. ReportId is only the key and is never
    ''' changed; FolderName and FilePath are not stored.
    ''' </summary>
    Public Sub UpdateDb()
        Dim SB As New StringBuilder

        SB.Append("UPDATE Reports SET ")
        SB.Append("FolderID = ")
        SB.Append(Me.FolderId)
        SB.Append(", FileName = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.FileName))
        SB.Append(", Title = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.m_Title))
        SB.Append(", Description = ")

        SB.Append(DBColumnData.FormatStringForSQL(Me.Description))
        SB.Append(", ReportType = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.ReportType))

        SB.Append(", Author = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.Author))
        SB.Append(", AuthorContact = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.AuthorContact))
        SB.Append(", Viewer = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.Viewer))
        SB.Append(", Active = ")
        SB.Append(DBColumnData.FormatBoolean(Me.Active))
        SB.Append(", ModifiedBy = ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.ModifiedBy))
        SB.Append(", ModifiedDate = ")
        SB.Append(DBColumnData.FormatDate(Me.ModifiedDate))
        SB.Append(" WHERE ReportID = ")
        SB.Append(Me.ReportId)

        SQLHelper.ExecuteSQLCommand(SB.ToString)

    End Sub

    ''' <summary>
    ''' Uses the same columns as UpdateDb, without ReportID. The value returned by
    ''' SQLHelper.ExecuteInsert replaces ReportId and is returned, so later UpdateDb or DeleteFromDb
    ''' calls on this instance use it as their key.
    ''' </summary>
    Public Function InsertIntoDb() As Integer
        Dim SB As New StringBuilder

        SB.Append("INSERT INTO Reports (FolderID, FileName, Title, Description, ")
        SB.Append("ReportType, Author, AuthorContact, Viewer, Active, ModifiedBy, ModifiedDate) VALUES (")
        SB.Append(Me.FolderId)
        SB.Append(", ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.FileName))
        SB.Append(", ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.m_Title))
        SB.Append(", ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.Description))
        SB.Append(", ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.ReportType))
        SB.Append(", ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.Author))
        SB.Append(", ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.AuthorContact))
        SB.Append(", ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.Viewer))
        SB.Append(", ")
        SB.Append(DBColumnData.FormatBoolean(Me.Active))
        SB.Append(", ")
        SB.Append(DBColumnData.FormatStringForSQL(Me.ModifiedBy))
        SB.Append(", ")
        SB.Append(DBColumnData.FormatDate(Me.ModifiedDate))
        SB.Append(")")

        Me.ReportId = SQLHelper.ExecuteInsert(SB.ToString)

        Return Me.ReportId
    End Function

    ''' <summary>
    ''' Removes the disk file first and the database rows second; if deleting the file throws, the
    ''' database step is skipped and the row stays. Errors from either step go to EVSATOLog entries
    ''' and are swallowed, so the caller gets no exception and no result that tells success from
    ''' failure.
    ''' </summary>
    Public Sub DeleteFromDb()
        Dim ErrorOccurred As Boolean = False


        'First delete the physical file from the disk.
        Try
            ' Hyperlink reports and instances with an empty FilePath have no file to remove. A
            ' file that does not exist is not an error, and the database step still runs.
            If Me.ReportType <> "Hyperlink" AndAlso Me.FilePath IsNot Nothing AndAlso Me.FilePath.Length > 0 Then
                Dim fInfo As New FileInfo(Me.FilePath)

                If fInfo.Exists Then
                    fInfo.Delete()
                    Dim Log As New EVSATOLog
                    Log.WriteComment("Document file deleted from " & Me.FilePath)
                    Log.Close()
                End If
            End If
        Catch ex As Exception
            ErrorOccurred = True
            Dim Log As New EVSATOLog

            Log.WriteEntry("Report.DeleteFromDb", "Error deleting file: ", Me.FilePath)
            Log.WriteEntry("Report.DeleteFromDb", "Exception", ex.Message)

            ' Walks the whole InnerException chain so that each nested message is logged,
            ' outermost first.
            Dim sqlEx As Exception = ex.InnerException

            While sqlEx IsNot Nothing
                Log.WriteEntry("Report.DeleteFromDb", "InnerException", sqlEx.Message)
                sqlEx = sqlEx.InnerException
            End While

            Log.WriteEntry("Report.DeleteFromDb", "StackTrace", ex.StackTrace)
            Log.Close()
        End Try

        Dim SQL As String = ""
        'Now delete the data from the database
        If Not ErrorOccurred Then
            Try

                ' The DynamicParameters, RestrictedReports and schedule-job rows for this ReportID
                ' are removed before the Reports row itself. Any statement that throws jumps to
                ' the Catch, and the statements after it do not run.
                SQL = "DELETE FROM DynamicParameters WHERE ReportID = " & Me.ReportId
                SQLHelper.ExecuteSQLCommand(SQL)

                SQL = "DELETE FROM RestrictedReports WHERE ReportID = " & Me.ReportId
                SQLHelper.ExecuteSQLCommand(SQL)

                SQL = "SELECT JobID FROM ScheduleJobs WHERE ReportID = " & Me.ReportId
                Dim DataReader As OleDbDataReader = SQLHelper.GetDataReader(SQL)

                ' Each JobID is passed to ScheduleJob.DeleteFromDb while this reader is still
                ' open; the reader is closed only after the loop.
                Do While DataReader.Read
                    Dim JobID As Integer = DataReader("JobID")
                    Dim sJob As New ScheduleJob
                    sJob.DeleteFromDb(JobID)
                Loop
                DataReader.Close()

                SQL = "DELETE FROM Reports WHERE ReportID = " & Me.ReportId
                SQLHelper.ExecuteSQLCommand(SQL)

                Dim Log As New EVSATOLog
                Log.WriteComment("Document deleted from the database in location " & Me.FilePath)
                Log.Close()
            Catch ex As Exception
                Dim Log As New EVSATOLog

                Log.WriteEntry("Report.DeleteFromDb", "Error deleting file from the database: ", Me.FilePath)
                Log.WriteEntry("Report.UpdateDocumentFolder", "SQL", SQL)
                Log.WriteEntry("Report.DeleteFromDb", "Exception", ex.Message)

                Dim sqlEx As Exception = ex.InnerException

                While sqlEx IsNot Nothing
                    Log.WriteEntry("Report.DeleteFromDb", "InnerException", sqlEx.Message)
                    sqlEx = sqlEx.InnerException
                End While

                Log.WriteEntry("Report.DeleteFromDb", "StackTrace", ex.StackTrace)
                Log.Close()

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Loads the row first so that ReportType and FilePath are known for the file step. If no row
    ''' matches, FilePath keeps its current value, which is empty on a new instance, so only the
    ''' database deletes run.
    ''' </summary>
    Public Sub DeleteFromDb(ByVal ReportID As Integer)
        Me.ReportId = ReportID
        GetFromDB(ReportID)
        DeleteFromDb()
    End Sub

    ''' <summary>
    ''' Builds the path the way SetFilePath does and reports only whether the file exists, without
    ''' looking at the Reports table.
    ''' </summary>
    Public Shared Function ReportExistsOnDisk(ByVal FolderID As Integer, ByVal FileName As String) As Boolean
        Dim folder As String = ReportFolder.GetFullFolderPath(FolderID, False, "\")
        Dim path As String = String.Format("{0}\ReportFolders\{1}\{2}", ConfigurationManager.AppSettings("BasePath"), folder, FileName)
        Dim File As New IO.FileInfo(path)

        Return File.Exists
    End Function

    ''' <summary>
    ''' True when at least one Reports row has this FolderID and FileName. The disk is not checked;
    ''' ReportExistsOnDisk does that.
    ''' </summary>
    Public Shared Function ReportHasBeenPublished(ByVal FolderID As Integer, ByVal FileName As String) As Boolean
        Dim dr As OleDbDataReader
        Dim Published As Boolean
        Dim SQL As String = ""

        SQL = String.Format("SELECT ReportID FROM Reports WHERE FolderID = {0} AND FileName = {1}", FolderID, DBColumnData.FormatStringForSQL(FileName))
        dr = SQLHelper.GetDataReader(SQL)

        If dr.Read Then
            Published = True
        Else
            Published = False
        End If

        dr.Close()

        Return Published
    End Function

    ''' <summary>
    ''' Moves the file from FolderID's folder to NewFolderID's, then points the Reports row at the
    ''' new folder. If the move throws, the UPDATE never runs, the failure is logged, and Nothing is
    ''' returned, which for an Integer is 0. On success it returns whatever
    ''' SQLHelper.ExecuteSQLCommand returns.
    ''' </summary>
    Public Shared Function UpdateDocumentFolder(ByVal DocumentID As Integer, ByVal FolderID As Integer, ByVal NewFolderID As Integer, ByVal DocName As String) As Integer
        Dim SQL As String = String.Format("UPDATE Reports SET FolderID = {0} WHERE ReportID = {1}", NewFolderID, DocumentID)

        Dim originalPath As String = ""
        Dim newPath As String = ""

        Try

            If Not DocName.StartsWith("http://") AndAlso Not DocName.StartsWith("https://") Then
                originalPath = String.Format("{0}\ReportFolders\{1}\{2}", ConfigurationManager.AppSettings("BasePath"), ReportFolder.GetFullFolderPath(FolderID, False, "\"), DocName)
                newPath = String.Format("{0}\ReportFolders\{1}\{2}", ConfigurationManager.AppSettings("BasePath"), ReportFolder.GetFullFolderPath(NewFolderID, False, "\"), DocName)

                ' File.Move throws when the destination already exists, so a file of the same name
                ' in the target folder is deleted and replaced.
                If File.Exists(newPath) Then
                    File.Delete(newPath)
                End If

                File.Move(originalPath, newPath)
            End If


            Dim Log As New EVSATOLog
            Log.WriteComment(String.Format("Moved document from {0} to {1}", originalPath, newPath))
            Log.Close()


            Return SQLHelper.ExecuteSQLCommand(SQL)
        Catch ex As Exception
            Dim Log As New EVSATOLog

            Log.WriteEntry("Report.UpdateDocumentFolder", "Error moving the document", String.Format("Moving from {0} to {1}", originalPath, newPath))
            Log.WriteEntry("Report.UpdateDocumentFolder", "SQL", SQL)
            Log.WriteEntry("Report.UpdateDocumentFolder", "Exception", ex.Message)

            Dim sqlEx As Exception = ex.InnerException

            While sqlEx IsNot Nothing
                Log.WriteEntry("Report.UpdateDocumentFolder", "InnerException", sqlEx.Message)
                sqlEx = sqlEx.InnerException
            End While

            Log.WriteEntry("Report.UpdateDocumentFolder", "StackTrace", ex.StackTrace)
            Log.Close()

            Return Nothing
        End Try

    End Function

#End Region

#Region " Authorisation Methods "

    ''' <summary>
    ''' True when the user holds any role that has a FolderSecurity row for the report's folder. One
    ''' joined row is enough, and no other FolderSecurity columns are checked. Both IDs are
    ''' Integers, so they enter the SQL as plain numbers.
    ''' </summary>
    Public Shared Function HasPermissiontoRunDocument(ByVal ReportID As Integer, ByVal UserID As Integer) As Boolean
        Dim dr As OleDbDataReader
        Dim SB As New StringBuilder
        Dim HasPerm As Boolean = False

        SB.Append("SELECT Reports.ReportID ")
        SB.Append("FROM (UserRoles INNER JOIN FolderSecurity ON UserRoles.RoleID = FolderSecurity.RoleID) INNER JOIN Reports ON FolderSecurity.FolderID = Reports.FolderID ")
        SB.Append("WHERE (Reports.ReportID = ")
        SB.Append(ReportID)
        SB.Append(") AND (UserRoles.UserID = ")
        SB.Append(UserID)
        SB.Append(")")

        dr = SQLHelper.GetDataReader(SB.ToString)

        If dr.Read Then
            HasPerm = True
        Else
            HasPerm = False
        End If

        dr.Close()

        Return HasPerm
    End Function

#End Region

End Class
