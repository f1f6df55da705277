' Represents one link between a schedule group and a job, with the job's description taken from
' the joined ScheduleJobs table. The GetFromDB overloads fill the instance from the database, and
' the constructor that takes a group ID calls the single-argument overload. The shared
' InsertIntoDb and DeleteFromDb write link rows directly and need no instance.
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.Data.OleDb

Public Class ScheduleGroupJob

    Private _JobDescription As String = ""
    Private _GroupID As Integer
    Private _JobID As Integer

    'Properties
    Public Property GroupID() As Integer
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Integer)
            _GroupID = Value
        End Set
    End Property

    Public Property JobID() As Integer
        Get
            Return _JobID
        End Get
        Set(ByVal Value As Integer)
            _JobID = Value
        End Set
    End Property

    Public Property JobDescription() As String
        Get
            Return _JobDescription
        End Get
        Set(ByVal Value As String)
            _JobDescription = Value
        End Set
    End Property

    'Init methods
    Public Sub New()
    End Sub

    Public Sub New(ByVal GroupID As Integer)
        Me.New()
        GetFromDB(GroupID)
    End Sub

    ''' <summary>
    ''' With no matching row the properties keep their current values, and with several rows the
    ''' last row read wins.
    ''' </summary>
    Public Sub GetFromDB(ByVal GroupID As Integer, ByVal JobID As Integer)
        'Used by the Schedule Group Jobs pages
        Dim SQLSelect As String = "SELECT ScheduleGroupJobs.*, ScheduleJobs.JobDescription FROM ScheduleGroupJobs INNER JOIN ScheduleJobs ON ScheduleGroupJobs.JobID = ScheduleJobs.JobID " & _
                                   "WHERE GroupID = " & GroupID & " AND ScheduleGroupJobs.JobID = " & JobID
        Dim rdr As OleDbDataReader = SQLHelper.GetDataReader(SQLSelect)
        While (rdr.Read())
            ' Me. is needed because the parameter named GroupID hides the property; without it the
            ' value would go to the parameter.
            Me.GroupID = rdr.Item("GroupID")
            Me.JobID = rdr.Item("JobID")
            JobDescription = rdr.Item("JobDescription").ToString()
        End While
        rdr.Close()
    End Sub

    ''' <summary>
    ''' Each row overwrites the same three properties, so when a group has several jobs the instance
    ''' ends up holding only the last row read; ScheduleGroupJobCollection.GetFromDB keeps every row
    ''' instead.
    ''' </summary>
    Public Sub GetFromDB(ByVal GroupID As Integer)
        'Used by the Schedule Group Jobs pages
        Dim SQLSelect As String = "SELECT ScheduleGroupJobs.*, ScheduleJobs.JobDescription FROM ScheduleGroupJobs INNER JOIN ScheduleJobs ON ScheduleGroupJobs.JobID = ScheduleJobs.JobID " & _
                                   "WHERE GroupID = " & GroupID
        Dim rdr As OleDbDataReader = SQLHelper.GetDataReader(SQLSelect)
        While (rdr.Read())
            Me.GroupID = rdr.Item("GroupID")
            ' This overload has no JobID parameter, so the bare name already refers to the
            ' property.
            JobID = rdr.Item("JobID")
            JobDescription = rdr.Item("JobDescription").ToString()
        End While
        rdr.Close()
    End Sub

    Public Shared Sub InsertIntoDb(ByVal GroupID As Integer, ByVal JobID As Integer)
        Dim sbSQLInsert As New StringBuilder()
        sbSQLInsert.Append("INSERT INTO ScheduleGroupJobs (GroupID, JobID) VALUES (")
        sbSQLInsert.Append(GroupID)
        sbSQLInsert.Append(", ")
        sbSQLInsert.Append(JobID)
        sbSQLInsert.Append(")")
        SQLHelper.ExecuteSQLCommand(sbSQLInsert.ToString)
    End Sub

    Public Shared Sub DeleteFromDb(ByVal GroupID As Integer)
        Dim SQLDelete As String
        ' Removes every job link of the group in one statement; rows in ScheduleJobs are not
        ' touched.
        SQLDelete = "DELETE FROM ScheduleGroupJobs WHERE GroupID = " & GroupID
        SQLHelper.ExecuteSQLCommand(SQLDelete)
    End Sub

End Class
